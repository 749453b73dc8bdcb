' Attaches a drop-down DataGrid and a small arrow picture box to this text control's parent
' container and keeps the typed text in step with a row of DataTableObject. Each key press
' searches a sorted copy of the table for values that begin with what was typed, selects the
' matching grid row and completes the text. Arrow keys, clicks and grid focus move or copy rows,
' and Enter, Tab, Escape or a parent click close the grid. On Leave, SetBindObjects can copy
' columns of the current row into properties of other objects through reflection. The grid and
' arrow exist only after Parent is set, and members that read Grid depend on that.
Option Strict Off
Imports System.ComponentModel
Imports System.Reflection

Public Class ComboBoxWithGrid

    ''' <summary>
    ''' Backing field for the drop-down grid. ParentChanged creates it and adds it to the parent's
    ''' Controls, not to this control's, and ControlRemoved sets it back to Nothing.
    ''' </summary>
    Private _grid As DataGrid
    Public Property [Grid]() As DataGrid
        Get
            Return _grid
        End Get
        Set(ByVal Value As DataGrid)
            _grid = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the BindObjects list is made here. The grid and arrow wait until a parent exists to
    ''' hold them.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        BindObjects = New BindingObjectCollection()

    End Sub

    ''' <summary>
    ''' Picture box used as the drop-down arrow. ResizeMove sets it to 15 by 15 and places it inside
    ''' the right edge of the text box.
    ''' </summary>
    Dim _cmdok As PictureBox
    ''' <summary>
    ''' Final height that Timer1_Tick grows the grid to. With the default of 100 and a step of 10
    ''' px, the grid opens in 10 ticks.
    ''' </summary>
    Dim _heightgrid As Integer = 100
    Public Property [HeightGrid]() As Integer
        Get
            Return _heightgrid
        End Get
        Set(ByVal Value As Integer)
            _heightgrid = Value
        End Set
    End Property
    Dim _selectedvalue As String
    ''' <summary>
    ''' The getter does not read _selectedvalue. It returns the right-trimmed DisplayMember cell of
    ''' the grid's current row, or "" when there is no table, no display member or no current row.
    ''' </summary>
    Public Property [SelectedValue]() As String
        Get
            If IsNothing(DisplayMember) Or IsNothing(DataTableObject) Then
                Return ""
            End If
            If Grid.CurrentRowIndex < 0 Then
                Return ""
            End If
            Dim objx As Object = Grid.Item(Grid.CurrentRowIndex, DataTableObject.Columns(DisplayMember).Ordinal)
            Return RTrim(objx.ToString())
        End Get
        Set(ByVal Value As String)
            _selectedvalue = Value
        End Set
    End Property

    ''' <summary>
    ''' Width given to the grid by ResizeMove. ResizeMove also widens the columns so that together
    ''' they fill this width.
    ''' </summary>
    Dim _widthgrid As Integer = 300
    Public Property [WidthGrid]() As Integer
        Get
            Return _widthgrid
        End Get
        Set(ByVal Value As Integer)
            _widthgrid = Value
        End Set
    End Property
    ''' <summary>
    ''' Targets that SetBindObjects fills from the current row. The constructor creates an empty
    ''' list.
    ''' </summary>
    Dim _bindobjects As BindingObjectCollection
    Public Property [BindObjects]() As BindingObjectCollection
        Get
            Return _bindobjects
        End Get
        Set(ByVal Value As BindingObjectCollection)
            _bindobjects = Value
        End Set
    End Property
    Dim _datatable As System.Data.DataTable
    ''' <summary>
    ''' The setter needs Grid to exist, so a table must be assigned after the control has a parent.
    ''' It clears the old binding, binds the new table, builds ColumnStyles from the column types
    ''' and then a single table style, and optionally sizes the columns to their content. Errors
    ''' appear in a message box and are not rethrown. Setting Nothing leaves the grid bound to the
    ''' previous table. A grid bound to a DataTable shows its DefaultView, so grid row numbers are
    ''' default-view positions.
    ''' </summary>
    Public Property [DataTableObject]() As System.Data.DataTable
        Get
            Return _datatable
        End Get
        Set(ByVal Value As System.Data.DataTable)
            Try
                _datatable = Value
                If IsNothing(DataTableObject) = False Then
                    Grid.DataSource = Nothing
                    Grid.DataSource = _datatable
                    CreateColumnStyles()
                    CreateTableStyle()
                    If AutoSizeColumns = True Then
                        AutoSizeTable()
                    End If
                End If
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' When True, the DataTableObject setter measures the header and cell text of every column to
    ''' set its width.
    ''' </summary>
    Dim _autosizecolumns As Boolean = True
    Public Property [AutoSizeColumns]() As Boolean
        Get
            Return _autosizecolumns
        End Get
        Set(ByVal Value As Boolean)
            _autosizecolumns = Value
        End Set
    End Property
    ''' <summary>
    ''' Format applied to DateTime columns by CreateColumnStyles. A change takes effect only when
    ''' the column styles are built again, for example by assigning the table again.
    ''' </summary>
    Public Property DateFormatString() As String
        Get
            Return _dateformat
        End Get
        Set(ByVal Value As String)
            _dateformat = Value
        End Set
    End Property
    ''' <summary>
    ''' Replaced with a new collection each time CreateColumnStyles runs, so entries added earlier
    ''' are lost when a table is assigned.
    ''' </summary>
    Dim _columnstyles As New ColumnStyleCollection
    Public Property [ColumnStyles]() As ColumnStyleCollection
        Get
            Return _columnstyles
        End Get
        Set(ByVal Value As ColumnStyleCollection)
            _columnstyles = Value
        End Set
    End Property
    Dim _automaticcomboopen As Boolean
    ''' <summary>
    ''' When True, any KeyDown opens the grid before the key is handled.
    ''' </summary>
    Public Property [AutomaticComboOpen]() As Boolean
        Get
            Return _automaticcomboopen
        End Get
        Set(ByVal Value As Boolean)
            _automaticcomboopen = Value
        End Set
    End Property
    Dim _manualbindotherobjects As Boolean
    ''' <summary>
    ''' When True, Leave does not call SetBindObjects, and the caller must call it.
    ''' </summary>
    Public Property [ManuallyBindObjects]() As Boolean
        Get
            Return _manualbindotherobjects
        End Get
        Set(ByVal Value As Boolean)
            _manualbindotherobjects = Value
        End Set
    End Property
    Dim _displaymember As String
    Dim _dateformat As String = "dd-MMM-yyyy"
    ''' <summary>
    ''' Column that is shown as the text, searched while typing and used for every Find. The setter
    ''' also sorts the bound table's default view by it, which DefaultView.Find needs and which sets
    ''' the row order the grid shows. An unknown column name shows a message box, but the field
    ''' keeps the new name.
    ''' </summary>
    Public Property [DisplayMember]() As String
        Get
            Return _displaymember
        End Get
        Set(ByVal Value As String)
            Try
                _displaymember = Value
                If IsNothing(DataTableObject) = False Then
                    If IsNothing(DisplayMember) = False Then
                        DataTableObject.DefaultView.Sort = _displaymember
                    End If
                End If
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Runs each time the control gets a non-Nothing parent. It builds a new hidden, read-only grid
    ''' and a new arrow on that parent, wires their events, and routes clicks on the parent and its
    ''' own parent to close the grid. ResizeMove then places them.
    ''' </summary>
    Private Sub ComboBoxWithGrid_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ParentChanged
        If IsNothing(Parent) = False Then
            Grid = New DataGrid
            _grid.TabStop = False
            _grid.Name = "grid"
            HideGrid()
            Make_ReadOnly_Grid()
            Parent.Controls.Add(_grid)

            _cmdok = New PictureBox
            Try
                ' The relative path is resolved against the current working directory. The second
                ' path is tried only if that load throws. Where neither exists the arrow is blank.
                _cmdok.Image = System.Drawing.Bitmap.FromFile("ArrowForComboBox.bmp")
            Catch
                Try
                    _cmdok.Image = System.Drawing.Bitmap.FromFile("C:\ArrowForComboBox.bmp")
                Catch
                End Try
            End Try
            Parent.Controls.Add(_cmdok)

            ' The arrow comes forward first and the grid second, so an open grid lies above both
            ' the arrow and the text box.
            _cmdok.BringToFront()
            _grid.BringToFront()

            AddHandler _grid.GotFocus, AddressOf Grid_GotFocus
            AddHandler _cmdok.Click, AddressOf cmdOk_Click
            AddHandler _grid.MouseUp, AddressOf Grid_MouseUp
            AddHandler _cmdok.MouseUp, AddressOf cmdOK_MouseUp
            AddHandler _cmdok.MouseDown, AddressOf cmdOK_MouseDown
            AddHandler Parent.Click, AddressOf Parent_Form_Click
            If IsNothing(Parent.Parent) = False Then
                AddHandler Parent.Parent.Click, AddressOf Parent_Form_Click
            End If
            ' Called directly so that a control disabled before it had a parent passes that state
            ' to the new grid and arrow.
            ComboBoxWithGrid_EnabledChanged(Me, e)
        End If
        ResizeMove()
    End Sub
    ''' <summary>
    ''' Moves the arrow one pixel down and right while pressed. MouseUp undoes it, so the pair
    ''' leaves the arrow where it was.
    ''' </summary>
    Private Sub cmdOK_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        _cmdok.Left = _cmdok.Left + 1
        _cmdok.Top = _cmdok.Top + 1
    End Sub
    Private Sub cmdOK_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        _cmdok.Left = _cmdok.Left - 1
        _cmdok.Top = _cmdok.Top - 1
    End Sub
    ''' <summary>
    ''' Keeps the whole row selected whenever the current cell moves. A negative index means there
    ''' is no current row.
    ''' </summary>
    Private Sub Grid_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Grid.CurrentRowIndex < 0 Then Exit Sub
        Grid.Select(Grid.CurrentRowIndex)
    End Sub

    ''' <summary>
    ''' A click in the grid closes it first, then copies the clicked row's display value into Text
    ''' (a DBNull becomes empty), returns focus here and puts the caret at the end.
    ''' </summary>
    Private Sub Grid_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        HideGrid()
        If Grid.CurrentRowIndex < 0 Then Exit Sub
        If IsNothing(DisplayMember) Then Exit Sub
        Dim obj As Object = Grid.Item(Grid.CurrentRowIndex, DataTableObject.Columns(DisplayMember).Ordinal)
        obj = IIf(IsDBNull(obj) = True, "", obj.ToString)
        Text = RTrim(obj)
        Me.Select()
        If Len(Text) > 0 Then
            SelectionStart = Len(Text)
            SelectionLength = 0
        End If
    End Sub
    ''' <summary>
    ''' A resize reruns ResizeMove, which also closes the grid.
    ''' </summary>
    Private Sub ComboBoxWithGrid_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ResizeMove()
    End Sub
    ''' <summary>
    ''' A move reruns ResizeMove, so the grid stays under the text box and closes.
    ''' </summary>
    Private Sub ComboBoxWithGrid_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Move
        ResizeMove()
    End Sub
    ''' <summary>
    ''' The arrow toggles the grid. Before a parent exists Grid is Nothing and the click does
    ''' nothing.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If IsNothing(Grid) = False Then
            If _grid.Visible = True Then
                HideGrid()
            Else
                ShowGrid()
            End If
        End If
    End Sub
    ''' <summary>
    ''' A click on the parent or grandparent closes the grid and drops any selection, leaving the
    ''' caret after the last character.
    ''' </summary>
    Private Sub Parent_Form_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        HideGrid()
        If Len(Text) > 0 Then
            SelectionStart = Len(Text)
            SelectionLength = 0
        End If

    End Sub
    ''' <summary>
    ''' Animation timer that Animate_Grid creates anew each time. Each tick adds 10 px until the
    ''' height reaches HeightGrid. With a HeightGrid of 95 it stops at 100, because the check comes
    ''' after the step.
    ''' </summary>
    Dim Timer1 As Timer
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        _grid.Height = _grid.Height + 10
        If _grid.Height >= HeightGrid Then
            Timer1.Enabled = False
            Timer1 = Nothing
        End If
    End Sub
    Dim _donotvalidate As Boolean
    ''' <summary>
    ''' When True, KeyPress lets every key through as typed, with no character rules and no search.
    ''' </summary>
    Public Property [DoNotValidate]() As Boolean
        Get
            Return _donotvalidate
        End Get
        Set(ByVal Value As Boolean)
            _donotvalidate = Value
        End Set
    End Property
    Dim _isnumeric As Boolean
    Dim _isinteger As Boolean
    ''' <summary>
    ''' When True, only digits, one "." and one "-" at position 0 are accepted.
    ''' </summary>
    Public Property [IsNumeric]() As Boolean
        Get
            Return _isnumeric
        End Get
        Set(ByVal Value As Boolean)
            _isnumeric = Value
        End Set
    End Property
    ''' <summary>
    ''' When True, only digits and one leading "-" are accepted. These checks run after the
    ''' IsNumeric ones, so a key refused by either stays refused.
    ''' </summary>
    Public Property [IsInteger]() As Boolean
        Get
            Return _isinteger
        End Get
        Set(ByVal Value As Boolean)
            _isinteger = Value
        End Set
    End Property
    ''' <summary>
    ''' The checks run in order: DoNotValidate, backspace (code 8) passes untouched, a fixed set of
    ''' character codes is refused whatever the settings, then the numeric and integer rules, and
    ''' last the search and completion.
    ''' </summary>
    Private Sub ComboBoxWithGrid_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Try

            If DoNotValidate = True Then Exit Sub ', find not search the data table object and show the actual value of the character typed.
            If Asc(e.KeyChar) = 8 Then Exit Sub

            Select Case Asc(e.KeyChar)
                Case 26, 33 To 35, 37 To 39, 42 To 44, 47, 60 To 63, 91 To 94, 123 To 126 : e.Handled = True : Exit Sub
            End Select

            If IsNumeric = True Then
                If Char.IsDigit(e.KeyChar) = True Then
                    e.Handled = False
                ElseIf e.KeyChar.ToString = "." Or e.KeyChar.ToString = "-" Then
                    ' Both checks look at the whole Text, including any selected part the key
                    ' would replace. With "1.5" fully selected, a typed "." is still refused.
                    If InStr(Text, ".", CompareMethod.Text) > 0 And e.KeyChar = "." Then e.Handled = True
                    If InStr(Text, "-", CompareMethod.Text) > 0 And e.KeyChar = "-" Then e.Handled = True
                    ' A minus sign is allowed only with the caret at the start.
                    If e.KeyChar = "-" And SelectionStart <> 0 Then e.Handled = True
                Else
                    e.Handled = True
                End If
            End If
            If IsInteger = True Then
                If Char.IsDigit(e.KeyChar) = False Then
                    If e.KeyChar.ToString <> "-" Then
                        e.Handled = True
                    Else
                        If InStr(Text, "-", CompareMethod.Text) > 0 And e.KeyChar = "-" Then e.Handled = True
                        If e.KeyChar = "-" And SelectionStart <> 0 Then e.Handled = True
                    End If
                End If
            End If
            ' When there is no table, or the key was refused above, processing stops and the key
            ' is handled by the default behaviour.
            If IsNothing(DataTableObject) Or e.Handled Then Exit Sub

            ' The filter is set on a copy so that the bound default view, and with it the grid,
            ' keeps showing every row in its sort order.
            Dim datatabletemp As System.Data.DataTable = DataTableObject.Copy
            ' Trim turns Nothing into "", so an unset DisplayMember also falls back to the first
            ' column. Assigning it through the property sorts the bound view as well.
            If Trim(DisplayMember) = "" Then
                If DataTableObject.Columns.Count > 0 Then DisplayMember = DataTableObject.Columns.Item(0).ColumnName
            End If
            ' Sorting the copy makes its first filtered row the lowest value that matches.
            datatabletemp.DefaultView.Sort = DisplayMember
            ' The filter takes the text up to the caret plus the key being typed, so the match
            ' runs on what the user has actually entered and not on the completion already shown
            ' after the caret. Brackets and wildcards are bracketed and single quotes doubled, so
            ' each matches as itself. For example, Text "abc", caret at 2 and key "x" give
            ' DisplayMember like 'abx%'.
            datatabletemp.DefaultView.RowFilter = DisplayMember & " like '" & Replace(System.Text.RegularExpressions.Regex.Replace(Mid(Mid(Text, 1, SelectionStart) & e.KeyChar.ToString, 1, SelectionStart + 1), "[\[\]*%]", "[$0]"), "'", "''") & "%'"
            ' Position of the match in the bound default view, or -1 when nothing matches.
            Dim indexx As Integer = -1
            If datatabletemp.DefaultView.Count > 0 Then
                DataTableObject.DefaultView.Sort = DisplayMember
                ' The bound view is sorted by the same column, so Find returns the default-view
                ' position, which equals the grid row. Matching follows the table's CaseSensitive
                ' setting. With duplicate values, Find returns one of the matching rows.
                indexx = DataTableObject.DefaultView.Find(datatabletemp.DefaultView(0).Item(DisplayMember).ToString)
            End If
            ' With no match the key is left unhandled, so it is typed normally and the grid row
            ' stays as it was.
            If indexx >= 0 Then
                If Grid.CurrentRowIndex >= 0 Then Grid.UnSelect(Grid.CurrentRowIndex)
                Grid.Select(indexx)
                Grid.CurrentRowIndex = indexx
                ' The caret goes just past the typed character and the rest of the completion is
                ' selected, so the next key replaces it. With Text "ab", caret 2, key "c" and
                ' match "abcdef", Text becomes "abcdef" and the selection runs from position 3 to
                ' the end.
                Dim caretposition As Integer = SelectionStart + 1


                Dim obj As Object = DataTableObject.DefaultView(indexx).Item(DisplayMember).ToString
                obj = IIf(IsDBNull(obj) = True, "", obj.ToString)
                Text = RTrim(obj)
                SelectionStart = caretposition
                SelectionLength = Len(Text)
                ' Text already holds the typed character, so it is marked handled to stop it being
                ' inserted again over the selection.
                e.Handled = True
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Down with no current row only opens the grid. Otherwise the row moves down only while the
    ''' grid is visible, so the first Down on a closed grid keeps the row and opens the grid. On the
    ''' last row it stays put. Text takes the row's value fully selected, so typing replaces it.
    ''' </summary>
    Private Sub ComboBoxWithGrid_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If AutomaticComboOpen = True Then ShowGrid()
        If e.KeyCode = Keys.Down Then
            If Grid.CurrentRowIndex < 0 Then ShowGrid() : Exit Sub
            ' Uses the table's row count as the last grid row, which needs DataTableObject to be
            ' set whenever a current row exists.
            If Grid.CurrentRowIndex < DataTableObject.Rows.Count - 1 Then
                If Grid.CurrentRowIndex >= 0 Then Grid.UnSelect(Grid.CurrentRowIndex)
                If _grid.Visible = True Then
                    Grid.CurrentRowIndex = Grid.CurrentRowIndex + 1
                End If
                Grid.Select(Grid.CurrentRowIndex)
            End If
            If IsNothing(DisplayMember) = False Then
                Dim obj As Object = Grid.Item(Grid.CurrentRowIndex, DataTableObject.Columns(DisplayMember).Ordinal)
                obj = IIf(IsDBNull(obj) = True, "", obj.ToString)
                Text = RTrim(obj)
            End If
            If Len(Text) > 0 Then
                SelectionStart = 0
                SelectionLength = Len(Text)
            End If
            ShowGrid()
        End If
        ' Up does nothing without a current row. On the top row it only opens the grid. Otherwise
        ' it moves one row up and copies that value, selected, into Text.
        If e.KeyCode = Keys.Up Then
            If Grid.CurrentRowIndex < 0 Then Exit Sub
            If Grid.CurrentRowIndex > 0 Then
                If Grid.CurrentRowIndex >= 0 Then Grid.UnSelect(Grid.CurrentRowIndex)
                Grid.CurrentRowIndex = Grid.CurrentRowIndex - 1
                Grid.Select(Grid.CurrentRowIndex)
                If IsNothing(DisplayMember) = False Then
                    Dim obj As Object = Grid.Item(Grid.CurrentRowIndex, DataTableObject.Columns(DisplayMember).Ordinal)
                    obj = IIf(IsDBNull(obj) = True, "", obj.ToString)
                    Text = RTrim(obj)
                End If
                If Len(Text) > 0 Then
                    SelectionStart = 0
                    SelectionLength = Len(Text)
                End If
            End If
            ShowGrid()
        End If
    End Sub
    ''' <summary>
    ''' Enter, Tab and Escape close the grid on key release and put the caret at the end of the
    ''' text.
    ''' </summary>
    Private Sub ComboBoxWithGrid_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Tab Or e.KeyCode = Keys.Escape Then
            HideGrid()
            If Len(Text) > 0 Then
                SelectionStart = Len(Text)
                SelectionLength = 0
            End If
        End If
    End Sub
    Private Sub ComboBoxWithGrid_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave
        ' When focus moved into the grid, it is left open. Under Mono, Leave comes before the grid
        ' holds the focus, while the container's ActiveControl already is the grid.
        ' Grid_GotFocus then copies the row into Text and returns focus here.
        If _grid.ContainsFocus = False AndAlso GetContainerControl().ActiveControl IsNot _grid Then HideGrid()
        ' Bound objects are updated when focus leaves, unless the caller has chosen to do it by
        ' hand.
        If ManuallyBindObjects = False Then
            SetBindObjects()
        End If
    End Sub
    ''' <summary>
    ''' The grid never keeps focus. Getting it copies the current row's display value into Text and
    ''' hands focus straight back to the text box.
    ''' </summary>
    Private Sub Grid_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If Grid.CurrentRowIndex >= 0 Then
            If IsNothing(DisplayMember) = False Then
                Dim obj As Object = Grid.Item(Grid.CurrentRowIndex, DataTableObject.Columns(DisplayMember).Ordinal)
                obj = IIf(IsDBNull(obj) = True, "", obj.ToString)
                Text = RTrim(obj)
                Me.Select()
                If Len(Text) > 0 Then
                    SelectionStart = Len(Text)
                    SelectionLength = 0
                End If
            End If
        End If
        Me.Select()
        Me.Focus()
    End Sub
    Private Sub ComboBoxWithGrid_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.EnabledChanged
        ' The grid and the arrow are separate controls on the parent, so they must follow Enabled
        ' by hand, from the time the parent is set.
        If IsNothing(_grid) Then Exit Sub
        _grid.Enabled = Me.Enabled
        _cmdok.Enabled = Me.Enabled
    End Sub
    ''' <summary>
    ''' Reads any column of the grid's current row by name and right-trims it. It needs
    ''' DisplayMember to be set, even though that column is not the one read. An unknown column
    ''' shows a message box and the function returns Nothing.
    ''' </summary>
    Public Function GetValueOf(ByVal ColumnName As String) As Object
        Try
            If IsNothing(DisplayMember) = False And IsNothing(DataTableObject) = False Then
                If Grid.CurrentRowIndex >= 0 Then
                    Dim obj As Object = Grid.Item(Grid.CurrentRowIndex, DataTableObject.Columns(ColumnName).Ordinal)
                    GetValueOf = RTrim(obj.ToString)
                Else
                    GetValueOf = ""
                End If
            Else
                GetValueOf = ""
            End If
        Catch ex As Exception
            MsgBox("Possible Cause -> Column Name not found : " & ColumnName & vbCrLf & vbCrLf & ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Places the grid just under the text box at WidthGrid wide and closes it. It then spreads any
    ''' width left over beyond 23 px among the columns wider than 0. With WidthGrid 300 and columns
    ''' of 80 and 100, the spare width is 97 and 97 / 2 = 48.5 rounds to even as 48, giving 128 and
    ''' 148. Column i of table style 0 must match table column i, as CreateTableStyle builds it.
    ''' </summary>
    Public Sub ResizeMove()
        If IsNothing(_grid) = False Then
            _grid.Top = Me.Height + Me.Top
            _grid.Left = Me.Left
            _grid.Height = 0
            _grid.Width = WidthGrid
            _grid.Visible = False
            If IsNothing(DataTableObject) = False Then
                If IsNothing(Grid.TableStyles) = False Then
                    Dim totalwidth As Integer = 0
                    For i As Integer = 0 To DataTableObject.Columns.Count - 1
                        totalwidth = totalwidth + Grid.TableStyles(0).GridColumnStyles(i).Width
                    Next
                    Dim cellboundarywidth As Integer = 23
                    If totalwidth < WidthGrid - cellboundarywidth Then
                        Dim columncount As Integer = 0
                        For i As Integer = 0 To DataTableObject.Columns.Count - 1
                            If Grid.TableStyles(0).GridColumnStyles(i).Width > 0 Then
                                columncount = columncount + 1
                            End If
                        Next
                        Dim increaseby As Integer = (WidthGrid - totalwidth - cellboundarywidth) / columncount
                        For i As Integer = 0 To DataTableObject.Columns.Count - 1
                            If Grid.TableStyles(0).GridColumnStyles(i).Width > 0 Then
                                Grid.TableStyles(0).GridColumnStyles(i).Width = Grid.TableStyles(0).GridColumnStyles(i).Width + increaseby
                            End If
                        Next
                    End If
                End If
            End If
        End If
        ' Keeps the arrow 3 px below the top and 2 px inside the right edge, with the grid above
        ' it.
        If IsNothing(_cmdok) = False Then
            _cmdok.Height = 15
            _cmdok.Width = 15
            _cmdok.Top = Me.Top + 3
            _cmdok.Left = Me.Left + Me.Width - _cmdok.Width - 2
            _cmdok.Text = "..."
            _cmdok.Visible = True
            _cmdok.BringToFront()
            _grid.BringToFront()
        End If
    End Sub
    ''' <summary>
    ''' Focuses the text box, shows the grid at height 0 and starts a new 1 ms timer that grows it.
    ''' Any timer still running is stopped first, so two timers do not grow the grid at once.
    ''' </summary>
    Public Sub Animate_Grid()
        Me.Select()
        Me.Focus()
        _grid.Height = 0
        _grid.Visible = True
        If IsNothing(Timer1) = False Then Timer1.Enabled = False
        Timer1 = New Timer : Timer1.Interval = 1
        Timer1.Enabled = True
        AddHandler Timer1.Tick, AddressOf Timer1_Tick
    End Sub
    ''' <summary>
    ''' Makes the grid read-only without row headers or caption, and hooks CurrentCellChanged so the
    ''' whole row stays selected.
    ''' </summary>
    Public Sub Make_ReadOnly_Grid()
        Grid.ReadOnly = True
        Grid.RowHeadersVisible = False
        Grid.BorderStyle = BorderStyle.Fixed3D
        Grid.CaptionVisible = False
        AddHandler _grid.CurrentCellChanged, AddressOf Grid_CurrentCellChanged
    End Sub
    ''' <summary>
    ''' Animates only when the grid is hidden, so repeated calls while typing do not restart the
    ''' growth from zero.
    ''' </summary>
    Public Sub ShowGrid()
        If _grid.Visible = False Then
            Animate_Grid()
            _grid.BringToFront()
        End If
    End Sub
    ''' <summary>
    ''' Height goes back to 0 so the next show grows from nothing. Before the grid exists this does
    ''' nothing.
    ''' </summary>
    Public Sub HideGrid()
        If IsNothing(Grid) = False Then
            _grid.Visible = False
            _grid.Height = 0
        End If
    End Sub
    ''' <summary>
    ''' Copies values only while Text still equals the trimmed display value of the current row, so
    ''' edited text that matches no row changes nothing. For each entry, the BindColumnName cell is
    ''' stored in PropertyValue and passed to SetProperty unless it reads as "" (which includes
    ''' DBNull). An entry with no ObjectInstance ends the loop, and the entries after it are
    ''' skipped.
    ''' </summary>
    Public Sub SetBindObjects()
        Try
            If IsNothing(DataTableObject) Or IsNothing(BindObjects) Then Exit Sub
            If Grid.CurrentRowIndex >= 0 Then
                If RTrim(Grid.Item(Grid.CurrentRowIndex, DataTableObject.Columns(DisplayMember).Ordinal).ToString) = Text Then
                    For loopx As Integer = 0 To BindObjects.Count - 1
                        Dim objx As BindingObjectClass = BindObjects.Item(loopx)
                        If IsNothing(objx.ObjectInstance) Then
                            Exit Sub
                        End If
                        Try
                            objx.PropertyValue = Grid.Item(Grid.CurrentRowIndex, DataTableObject.Columns(objx.BindColumnName).Ordinal)
                        Catch ex As Exception
                            MsgBox(ex.ToString & vbCrLf & "Possible cause : Following Field Name not found." & vbCrLf & objx.BindColumnName)
                        End Try
                        If objx.PropertyValue.ToString <> "" Then SetProperty(objx.ObjectInstance, objx.PropertyName, objx.PropertyValue)
                        objx = Nothing
                    Next
                Else
                    'do nothing
                End If
            Else
                'do nothing
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Finds a public property by name through reflection, converts the value to that property's
    ''' type with Convert.ChangeType and assigns it. An Int32 of 5 bound to a String property is
    ''' written as "5". A missing property, a failed conversion or a failed set returns False and
    ''' throws nothing.
    ''' </summary>
    Function SetProperty(ByVal obj As Object, ByVal propertyName As String, ByVal val As Object) As Boolean
        Try
            Dim theType As Type = obj.GetType()
            Dim theProp As PropertyInfo = theType.GetProperty(propertyName)
            If theProp Is Nothing Then
                Return False
            End If
            val = Convert.ChangeType(val, theProp.PropertyType)
            theProp.SetValue(obj, val, Nothing)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sizes every column of the grid's data source to its content.
    ''' </summary>
    Public Sub AutoSizeTable()
        Dim a As Integer
        Dim numColumns As Integer = CType(Grid.DataSource, DataTable).Columns.Count
        For a = 0 To numColumns - 1 Step 1
            AutoSizeCol(a)
        Next
    End Sub
    ''' <summary>
    ''' Both bounds are included, so (0, 2) sizes three columns.
    ''' </summary>
    Public Sub AutoSizeCols(ByVal start As Integer, ByVal finish As Integer)
        Dim a As Integer
        For a = start To finish
            AutoSizeCol(a)
        Next
    End Sub
    ''' <summary>
    ''' Width becomes the widest of the header text and every cell, measured in the grid font with
    ''' typographic formatting. The 500 px layout width wraps longer text, so a column measures at
    ''' most about 500. The style is found by the table name that CreateTableStyle maps, and the
    ''' Single width is rounded to an Integer.
    ''' </summary>
    Public Sub AutoSizeCol(ByVal col As Integer)
        Dim longest As Single = 0
        Dim numRows As Integer
        Dim a As Integer
        numRows = CType(Grid.DataSource, DataTable).DefaultView.Count
        Dim g As Graphics = Graphics.FromHwnd(Grid.Handle)
        Dim sf As StringFormat = New StringFormat(StringFormat.GenericTypographic)
        a = 0
        Dim textsize As SizeF = g.MeasureString(DataTableObject.Columns(col).ColumnName, Grid.Font, 500, sf)
        If textsize.Width > longest Then longest = textsize.Width
        Do Until a = numRows
            textsize = g.MeasureString(Grid.Item(a, col).ToString, Grid.Font, 500, sf)
            If textsize.Width > longest Then longest = textsize.Width
            a += 1
        Loop
        g.Dispose()
        sf.Dispose()
        Grid.TableStyles(DataTableObject.TableName).GridColumnStyles(col).Width() = longest
    End Sub
    ''' <summary>
    ''' Builds one style per table column in column order, with header and mapping both set to the
    ''' column name. DateTime columns take DateFormatString and Boolean columns use a CheckBox
    ''' editor. Keeping the column order lets ResizeMove match style i to column i.
    ''' </summary>
    Public Sub CreateColumnStyles()
        Dim format As String = "" : Dim editortype As String = ""
        If IsNothing(DataTableObject) = True Then Exit Sub
        ColumnStyles = New ColumnStyleCollection()
        ColumnStyles.Clear()
        For loop_x As Integer = 0 To DataTableObject.Columns.Count - 1
            If DataTableObject.Columns.Item(loop_x).DataType.ToString = "System.DateTime" Then
                format = DateFormatString
            Else
                format = ""
            End If
            If DataTableObject.Columns.Item(loop_x).DataType.ToString = "System.Boolean" Then
                editortype = "CheckBox"
            Else
                editortype = "TextBox"
            End If
            ColumnStyles.Add(DataTableObject.Columns.Item(loop_x).ColumnName, DataTableObject.Columns.Item(loop_x).ColumnName, format, editortype)
        Next
    End Sub
    ''' <summary>
    ''' Builds a single table style from ColumnStyles, using a bool column for CheckBox entries and
    ''' a formatted text column for the rest. Its mapping name is the table name, so the grid
    ''' applies it to that table. It replaces any earlier styles.
    ''' </summary>
    Public Sub CreateTableStyle()
        Dim comboboxtablestyle As New DataGridTableStyle
        For i As Integer = 0 To ColumnStyles.Count - 1
            Dim editortype As String = ColumnStyles.Item(i).EditorType
            Dim col As DataGridColumnStyle
            If editortype = "CheckBox" Then
                col = New DataGridBoolColumn
            Else
                col = New DataGridTextBoxColumn
                CType(col, DataGridTextBoxColumn).Format = ColumnStyles.Item(i).Format
            End If
            col.MappingName = ColumnStyles.Item(i).MappingName
            col.HeaderText = ColumnStyles.Item(i).HeaderText
            comboboxtablestyle.GridColumnStyles.Add(col)
        Next
        comboboxtablestyle.MappingName = DataTableObject.TableName
        comboboxtablestyle.RowHeadersVisible = False
        Grid.TableStyles.Clear()
        Grid.TableStyles.Add(comboboxtablestyle)
    End Sub
    ''' <summary>
    ''' Rebuilds the table style from the current ColumnStyles. The new column styles start at
    ''' default widths, so widths set earlier by AutoSizeTable are not kept.
    ''' </summary>
    Public Sub UpdateTableStyle()
        CreateTableStyle()
    End Sub

    ''' <summary>
    ''' The arrow follows this control's visibility. The grid is only ever hidden here, never shown.
    ''' </summary>
    Private Sub ComboBoxWithGrid_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        ResizeMove()
        If IsNothing(_cmdok) Then Exit Sub
        _cmdok.Visible = Me.Visible
        If _grid.Visible = True Then
            _grid.Visible = Me.Visible
        End If
    End Sub

    ''' <summary>
    ''' Hides the grid and arrow, removes them from the parent and drops both references. Errors
    ''' such as having no parent are ignored.
    ''' </summary>
    Private Sub ComboBoxWithGrid_ControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles MyBase.ControlRemoved
        Try
            _cmdok.Visible = False
            _grid.Visible = False
            Parent.Controls.Remove(_cmdok)
            Parent.Controls.Remove(_grid)
            _cmdok = Nothing : _grid = Nothing
        Catch
        End Try
    End Sub

    Private Sub ComboBoxWithGrid_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.TextChanged

    End Sub

    Private Sub ComboBoxWithGrid_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Validated

    End Sub
    ''' <summary>
    ''' Selects the row whose display value equals the whole Text, with quotes doubled so they match
    ''' as themselves, using the same copy-filter-then-Find steps as KeyPress. On a match, Text
    ''' takes the stored value right-trimmed. With no match the grid row and Text stay unchanged.
    ''' </summary>
    Public Sub SearchMatchingValue()
        Try
            If IsNothing(DataTableObject) Then Exit Sub

            Dim datatabletemp As System.Data.DataTable = DataTableObject.Copy
            If Trim(DisplayMember) = "" Then
                If DataTableObject.Columns.Count > 0 Then DisplayMember = DataTableObject.Columns.Item(0).ColumnName
            End If
            datatabletemp.DefaultView.RowFilter = DisplayMember & " = '" & Replace(Text, "'", "''") & "'"
            Dim indexx As Integer = -1
            If datatabletemp.DefaultView.Count > 0 Then
                DataTableObject.DefaultView.Sort = DisplayMember
                indexx = DataTableObject.DefaultView.Find(datatabletemp.DefaultView(0).Item(DisplayMember).ToString)
            End If
            If indexx >= 0 Then
                If Grid.CurrentRowIndex >= 0 Then Grid.UnSelect(Grid.CurrentRowIndex)
                Grid.Select(indexx)
                Grid.CurrentRowIndex = indexx
                ' As in KeyPress, the selection starts one past the old caret and runs to the end
                ' of the text.
                Dim caretposition As Integer = SelectionStart + 1


                Dim obj As Object = DataTableObject.DefaultView(indexx).Item(DisplayMember).ToString
                obj = IIf(IsDBNull(obj) = True, "", obj.ToString)
                Text = RTrim(obj)
                SelectionStart = caretposition
                SelectionLength = Len(Text)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub


End Class
