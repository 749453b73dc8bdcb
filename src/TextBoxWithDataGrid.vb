' A user control that pairs a text editor with a drop-down grid over a DataTable, so the user can
' either type to autocomplete a row or pick one from the grid. Each key press is checked against
' the numeric and integer rules and then matched as a prefix against the DisplayMember column. A
' match becomes the grid's active row and fills the editor. Selecting a grid row copies its
' display cell and value cell into the editor and ValueFieldValue. When focus leaves the control,
' SetBindObjects pushes cells of the active row into properties of other objects through
' reflection. The HideOnSelect flag, shared by the click, key and show handlers, decides whether a
' selection also closes the grid.
Imports System.Reflection

Partial Public Class TextBoxWithDataGrid

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "Declarations"
    ''' <summary>
    ''' Held as Object, but DisplayMember, the key-press lookup and GetValueOf all cast it to
    ''' DataTable, so other source types raise errors there.
    ''' </summary>
    Private _datasource As Object
    Private _text As String
    Private _displaymember As String
    Private _valuefieldname As String
    ''' <summary>
    ''' Starts as an empty string, so ValueFieldValue reads "" until a row is selected while
    ''' ValueFieldName is set.
    ''' </summary>
    Private _valuefieldvalue As Object = ""
    Private _heightdatagrid As Int32 = 200
    Private _widthdatagrid As Int32 = 200
    Private _widthtextbox As Int32 = 100
    Private _automaticcomboopen As Boolean = False
    Private HideOnSelect As Boolean = True

    Private _isnumeric As Boolean
    Private _isinteger As Boolean
    Private _istextbox As Boolean = False
    Private _uppercase As Boolean = False
    Private _maxlen As Int32 = 100
    Private _donotvalidate As Boolean
    Private _manualbindotherobjects As Boolean
    ''' <summary>
    ''' Stays Nothing until the Load handler creates an empty collection, and that replaces any
    ''' collection assigned before Load; SetBindObjects exits early while it is Nothing.
    ''' </summary>
    Private _bindobjects As BindingObjectCollection

#End Region

#Region "Properties"

    Public Property BindObjects() As BindingObjectCollection
        Get
            Return _bindobjects
        End Get
        Set(ByVal Value As BindingObjectCollection)
            _bindobjects = Value
        End Set
    End Property

    Public Property DataSource() As Object
        Get
            Return _datasource
        End Get
        Set(ByVal Value As Object)
            Try
                ' The grid is bound straight to the new source, and any binding error is shown in
                ' a message box instead of being passed to the caller.
                _datasource = Value
                UltraGrid1.DataSource = _datasource
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
        End Set
    End Property
    Public Property AutomaticComboOpen() As Boolean
        Get
            Return _automaticcomboopen
        End Get
        Set(ByVal Value As Boolean)
            _automaticcomboopen = Value
        End Set
    End Property
    Public Property ManuallyBindObjects() As Boolean
        Get
            Return _manualbindotherobjects
        End Get
        Set(ByVal Value As Boolean)
            _manualbindotherobjects = Value
        End Set
    End Property
    Public Property IsTextBox() As Boolean
        Get
            Return (_istextbox)
        End Get
        Set(ByVal Value As Boolean)
            _istextbox = Value
        End Set
    End Property

    Public Property MaxLen() As Int32

        Get
            Return (_maxlen)
        End Get
        Set(ByVal Value As Int32)
            _maxlen = Value
            ' Unlike the flags below, this value reaches the editor at once.
            UltraTextBox1.MaxLength = _maxlen
        End Set
    End Property

    Public Property UpperCase() As Boolean
        Get
            Return (_uppercase)
        End Get
        Set(ByVal Value As Boolean)
            ' Read only in the Load handler, so changing it after load leaves the editor's casing
            ' as it was.
            _uppercase = Value
        End Set
    End Property

    Public Property TextValue() As String
        Get
            Return _text
        End Get
        Set(ByVal Value As String)
            _text = Value
        End Set
    End Property
    Public Property DisplayMember() As String
        Get
            Return _displaymember
        End Get
        Set(ByVal Value As String)
            ' Setting the name also sorts the source table's default view by that column, the same
            ' sort the key-press lookup applies before it uses a view index as a grid row index.
            Try
                _displaymember = Value
                If Not IsNothing(DataSource) Then
                    Dim dt As DataTable = DataSource
                    ' Reads the value just stored, so assigning Nothing leaves the existing sort
                    ' unchanged.
                    If Not IsNothing(DisplayMember) Then
                        dt.DefaultView.Sort = _displaymember
                    End If
                End If
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
        End Set
    End Property
    Public Property ValueFieldName() As String
        Get
            Return _valuefieldname
        End Get
        Set(ByVal Value As String)
            _valuefieldname = Value
        End Set
    End Property
    Public Property ValueFieldValue() As Object
        Get
            Return _valuefieldvalue
        End Get
        Set(ByVal Value As Object)
            _valuefieldvalue = Value
        End Set
    End Property

    Public Property WidthDatagrid() As Int32
        Get
            Return _widthdatagrid
        End Get
        Set(ByVal Value As Int32)
            Try
                _widthdatagrid = Value
                ' Widths below 50 become 60: for example, 40 gives 60 while 55 stays 55. The panel
                ' and the whole control take the result, and errors are rethrown.
                If _widthdatagrid < 50 Then
                    _widthdatagrid = 60
                End If
                Panel1.Width = _widthdatagrid
                Me.Width = Panel1.Width
            Catch
                Throw
            End Try
        End Set
    End Property
    Public Property HeightDatagrid() As Int32
        Get
            Return _heightdatagrid
        End Get
        Set(ByVal Value As Int32)
            ' Only stored here; it takes effect when Form_Resize runs, which turns values below 50
            ' into 100.
            _heightdatagrid = Value
        End Set
    End Property
    Public Property WidthTextBox() As Int32
        Get
            Return _widthtextbox
        End Get
        Set(ByVal Value As Int32)
            _widthtextbox = Value
            ' Same clamp as the grid width, for example 30 becomes 60; the button is repositioned
            ' only by Form_Resize.
            If _widthtextbox < 50 Then
                _widthtextbox = 60
            End If
            UltraTextBox1.Width = _widthtextbox
        End Set
    End Property
    Public Property DoNotValidate() As Boolean
        Get
            Return (_donotvalidate)
        End Get
        Set(ByVal Value As Boolean)
            _donotvalidate = Value
        End Set
    End Property

    Public Property IsNumeric() As Boolean
        Get
            Return (_isnumeric)
        End Get
        Set(ByVal Value As Boolean)
            _isnumeric = Value
        End Set
    End Property

    Public Property IsInteger() As Boolean
        Get
            Return (_isinteger)
        End Get
        Set(ByVal Value As Boolean)
            _isinteger = Value
        End Set
    End Property
    ''' <summary>
    ''' Exposes the inner grid so callers can configure columns and appearance directly.
    ''' </summary>
    Public ReadOnly Property UltraGrid() As Infragistics.Win.UltraWinGrid.UltraGrid
        Get
            UltraGrid = UltraGrid1
        End Get
    End Property


#End Region

#Region "Forms routines"

    Private Sub cmdShowHide_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdShowHide.Click
        Try

            ' Focus goes back to the editor first, so typing continues there whether the grid
            ' opens or closes.
            UltraTextBox1.Select()
            UltraTextBox1.Focus()

            If UltraGrid1.Visible = True Then
                HideDatagrid()
            Else
                ShowDatagrid()
            End If
        Catch
            Throw
        End Try
    End Sub

    Private Sub TextBoxWithDataGrid_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


        Try
            ' Form_Resize has no Handles clause and is called only here, so the layout is computed
            ' once, at load.
            Form_Resize(Nothing, Nothing)
            ' The control starts collapsed to the editor's height.
            HideDatagrid()
            If UpperCase = True Then UltraTextBox1.CharacterCasing = CharacterCasing.Upper
            If IsTextBox = True Then cmdShowHide.Visible = False
            BindObjects = New BindingObjectCollection
        Catch
            Throw
        End Try
    End Sub

    Private Sub UltraTextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraTextBox1.KeyDown
        Try
            ' A Down press that opens the grid leaves HideOnSelect True through ShowDatagrid, so
            ' the next selection change closes it again; a Down press with the grid already open
            ' leaves it False.
            HideOnSelect = False
            If e.KeyCode = Keys.Down Then
                If UltraGrid1.Visible = False Then
                    ShowDatagrid()
                    HideOnSelect = True
                End If
                UltraGrid1.Focus()
                If Not IsNothing(UltraGrid1.ActiveRow) Then
                    ' Marking the active row selected can raise AfterSelectChange, which copies
                    ' that row into the editor.
                    UltraGrid1.ActiveRow.Selected = True
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub Ultragrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyDown

    End Sub

    Private Sub UltraGrid1_AfterSelectChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange
        Try

            If Not IsNothing(DisplayMember) Then
                ' Writing the editor text also updates the control's Text through the TextChanged
                ' handler. When ValueFieldName is Nothing, ValueFieldValue keeps its previous
                ' value.
                UltraTextBox1.Text = UltraGrid1.ActiveRow.Cells(DisplayMember).Value.ToString
                If Not IsNothing(ValueFieldName) Then
                    ValueFieldValue = UltraGrid1.ActiveRow.Cells(ValueFieldName).Value
                End If
            End If
            ' HideOnSelect is True after a click or after ShowDatagrid, and then a selection closes
            ' the grid. The keyboard handlers clear it so that moving through rows keeps the grid
            ' open. It is reset to True for the next change.
            If HideOnSelect = True Then
                HideDatagrid()
            End If
            HideOnSelect = True
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The editor goes at the top left, and the grid at the top of Panel1, which sits just under
    ''' the editor, so ShowDatagrid and HideDatagrid can reveal or hide the grid by changing only
    ''' the control's height.
    ''' </summary>
    Private Sub Form_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            UltraTextBox1.Top = 0
            UltraTextBox1.Left = 0

            ' The button sits inside the editor's right edge rather than beside it.
            cmdShowHide.Left = UltraTextBox1.Width - cmdShowHide.Width
            ' The button is centred vertically: an editor 20 high and a button 16 high give a top
            ' of 2.
            cmdShowHide.Top = CInt((UltraTextBox1.Height - cmdShowHide.Height) / 2)

            ' Heights below 50 become 100, for example 30 gives 100.
            If _heightdatagrid < 50 Then
                _heightdatagrid = 100
            End If
            UltraGrid1.Height = _heightdatagrid
            UltraGrid1.Width = _widthdatagrid
            UltraGrid1.Left = 0
            UltraGrid1.Top = 0
            ' With the default height of 200 and an editor 20 high this gives 220, although Load
            ' then collapses the control to 20.
            Me.Height = UltraGrid1.Height + UltraTextBox1.Height

            ' The wider of the two sets the width: an editor of 100 and a grid of 200 give 200,
            ' while an editor of 250 widens the grid to 250.
            If UltraTextBox1.Width > UltraGrid1.Width Then
                Me.Width = UltraTextBox1.Width
                UltraGrid1.Width = UltraTextBox1.Width
            Else
                Me.Width = UltraGrid1.Width
            End If

            Panel1.Height = UltraGrid1.Height
            Panel1.Width = UltraGrid1.Width
            Panel1.Top = UltraTextBox1.Height
            Panel1.Left = 0

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    Private Sub UltraTextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles UltraTextBox1.KeyPress
        Try

            ' DoNotValidate skips both the character rules and the autocomplete lookup below.
            If DoNotValidate = True Then Exit Sub
            ' Character code 8 passes through untouched and never triggers a lookup.
            If Asc(e.KeyChar) = 8 Then Exit Sub
            Select Case (Asc(e.KeyChar))
                ' The listed codes are rejected in every mode, before the numeric or integer rules
                ' run.
                Case 26, 33 To 35, 37 To 39, 42 To 44, 47, 60 To 63, 91 To 94, 123 To 126
                    e.Handled = True
                    Exit Sub
            End Select

            ' Numeric mode accepts digits, one ".", and one "-" only at caret position 0. It reads
            ' Me.Text, which the TextChanged handlers keep equal to the editor text.
            If IsNumeric = True Then
                If Char.IsDigit(e.KeyChar) = True Then
                    e.Handled = False
                ElseIf e.KeyChar.ToString = "." Or e.KeyChar.ToString = "-" Then
                    If InStr(Me.Text, ".", CompareMethod.Text) > 0 And (e.KeyChar.ToString = ".") Then e.Handled = True
                    If InStr(Me.Text, "-", CompareMethod.Text) > 0 And (e.KeyChar.ToString = "-") Then e.Handled = True
                    If ((e.KeyChar.ToString = "-") And (UltraTextBox1.SelectionStart <> 0)) Then e.Handled = True
                Else
                    e.Handled = True
                End If

            End If
            ' If both flags are set, both rule sets apply, so "." is rejected by the integer rule
            ' even though the numeric rule allowed it.
            If IsInteger = True Then
                If Char.IsDigit(e.KeyChar) = False Then
                    If e.KeyChar.ToString <> "-" Then
                        e.Handled = True
                    Else
                        If InStr(Me.Text, "-", CompareMethod.Text) > 0 And (e.KeyChar.ToString = "-") Then e.Handled = True
                        If ((e.KeyChar.ToString = "-") And (UltraTextBox1.SelectionStart <> 0)) Then e.Handled = True
                    End If
                End If
            End If

            ' The lookup runs only when a source is set and the key was accepted.
            If IsNothing(DataSource) Or e.Handled Then
                Exit Sub
            End If

            If AutomaticComboOpen = True Then
                ShowDatagrid()
            End If
            Dim dt As DataTable = DataSource
            Dim dt2 As DataTable = dt.Copy

            ' An empty or unset DisplayMember falls back to the first column.
            If Trim(DisplayMember) = "" Then
                If dt.Columns.Count > 0 Then
                    ' Assigning through the property also sorts the source's own view by this
                    ' first column.
                    DisplayMember = dt.Columns(0).ColumnName
                End If
            End If
            dt2.DefaultView.Sort = DisplayMember
            ' The prefix is the editor text up to the caret plus the typed key. For example, with
            ' text "cab", the caret at 2 and "r" typed, rows are filtered on "car%". Brackets and
            ' wildcards are bracketed and quotes doubled, so each matches as itself. The filter is
            ' set on a copy so the grid's own view stays unfiltered.
            dt2.DefaultView.RowFilter = DisplayMember & " like '" & Replace(System.Text.RegularExpressions.Regex.Replace(Mid(Mid(UltraTextBox1.Text, 1, UltraTextBox1.SelectionStart) _
                                & e.KeyChar.ToString, 1, UltraTextBox1.SelectionStart + 1), "[\[\]*%]", "[$0]"), "'", "''") & "%'"
            Dim k As Int32
            ' k stays -1 when no row matches the prefix, which leaves the grid and the editor as
            ' they were.
            k = -1
            If dt2.DefaultView.Count > 0 Then
                dt.DefaultView.Sort = DisplayMember
                ' Find looks up, in the source's sorted view, the display value of the first
                ' filtered row. For rows apple, carrot and cart with prefix "car", the filtered
                ' view starts with carrot and Find returns 1.
                k = dt.DefaultView.Find(dt2.DefaultView(0).Item(DisplayMember).ToString)
            End If
            If k >= 0 Then
                ' The view index is used directly as the grid row index, so this depends on the
                ' grid listing rows in the same order as the source's sorted default view.
                UltraGrid1.ActiveRow = UltraGrid1.Rows(k)
                Dim ss As Int32
                ' After typing "car" and matching carrot, the editor shows "carrot" with the caret
                ' at 3 and "rot" selected, so the next key replaces the completion.
                ss = UltraTextBox1.SelectionStart + 1
                UltraTextBox1.Text = dt.DefaultView(k).Item(DisplayMember).ToString
                UltraTextBox1.SelectionStart = ss
                UltraTextBox1.SelectionLength = Len(UltraTextBox1.Text)
                ' The typed character is already in the new text, so the editor must not insert it
                ' again.
                e.Handled = True
            End If


        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    Private Sub UltraGrid1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.Click
        ' A mouse click re-arms closing, so a clicked row closes the grid.
        HideOnSelect = True
    End Sub

    Private Sub UltraTextBox1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraTextBox1.KeyUp
        ' Escape is handled on key up, after KeyDown and KeyPress have run.
        If e.KeyCode = Keys.Escape Then
            HideDatagrid()
        End If
    End Sub

    Private Sub Form_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave
        HideDatagrid()
        ' Leaving the control closes the grid and, unless binding is manual, copies the active row
        ' into the bound objects.
        If ManuallyBindObjects = False Then
            SetBindObjects()
        End If
    End Sub

    Private Sub UltraTextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraTextBox1.TextChanged
        ' This handler and the two below keep the control's Text and the editor text equal in both
        ' directions.
        Me.Text = UltraTextBox1.Text
    End Sub

    Private Sub TextBoxWithDataGrid_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.TextChanged
        UltraTextBox1.Text = Me.Text
    End Sub

    Private Sub UltraTextBox1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraTextBox1.ValueChanged
        Me.Text = UltraTextBox1.Text
    End Sub

    Private Sub UltraGrid1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyUp
        Try
            ' Keys pressed in the grid clear HideOnSelect, so arrow navigation keeps the grid
            ' open. Enter, Escape and Tab close it and return focus to the editor.
            HideOnSelect = False
            If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Escape Or e.KeyCode = Keys.Tab Then
                HideDatagrid()
                UltraTextBox1.Select()
                UltraTextBox1.Focus()
            End If

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

#End Region

#Region "Public functions"
    Public Sub SetBindObjects()
        Dim i As Int32

        Try
            ' With an active row whose display cell equals the editor text, each binding gets its
            ' BindColumnName cell. With no active row, each binding gets DBNull. An active row
            ' whose text differs leaves every binding untouched.
            If Not IsNothing(UltraGrid1.ActiveRow) Then
                If UltraGrid1.ActiveRow.Cells(DisplayMember).Value.ToString = UltraTextBox1.Text Then
                    If IsNothing(BindObjects) Then
                        Exit Sub
                    End If
                    For i = 0 To BindObjects.Count - 1 'Do until textbox value is in datagrid column
                        Dim b As BindingObjectClass
                        b = BindObjects(i)
                        ' A binding without an object ends the whole loop, so later bindings are
                        ' not updated.
                        If IsNothing(b.ObjectInstance) Then Exit Sub
                        b.PropertyValue = UltraGrid1.ActiveRow.Cells(b.BindColumnName).Value
                        ' The value is recorded on the binding before it is applied, and the
                        ' result of SetProperty is ignored.
                        SetProperty(b.ObjectInstance, b.PropertyName, b.PropertyValue)
                        b = Nothing
                    Next
                End If
            Else
                If IsNothing(BindObjects) Then
                    Exit Sub
                End If
                For i = 0 To BindObjects.Count - 1 'Do until textbox value is in datagrid column
                    Dim b As BindingObjectClass
                    b = BindObjects(i)
                    ' Same early exit as above, so bindings after a missing object keep their
                    ' values.
                    If IsNothing(b.ObjectInstance) Then Exit Sub
                    b.PropertyValue = DBNull.Value
                    SetProperty(b.ObjectInstance, b.PropertyName, b.PropertyValue)
                    b = Nothing
                Next
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

#End Region

#Region "Public methods"

    Public Sub HideDatagrid()
        Try
            UltraGrid1.Visible = False
            ' Only the height changes; the panel stays in the layout but is cut off below the
            ' editor.
            Me.Height = UltraTextBox1.Height
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Public Sub ShowDatagrid()
        Try
            ' Opening the grid arms HideOnSelect, so the next selection closes it.
            HideOnSelect = True
            UltraGrid1.Visible = True
            Me.Height = UltraTextBox1.Height + Panel1.Height
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Public Function GetValueOf(ByVal ColumnName As String) As Object
        Try
            ' Returns the cell only when the active row is activated, and "" otherwise; with no
            ' active row the resulting error is also turned into "".
            If UltraGrid1.ActiveRow.Activated = True Then
                GetValueOf = UltraGrid1.ActiveRow.Cells(ColumnName).Value
            Else
                GetValueOf = ""
            End If
        Catch ex As Exception
            GetValueOf = ""
        End Try

    End Function

    Public Function GetValueOf(ByVal InputColumnName As String, ByVal InputColumnValue As Object, ByVal IsValue As Boolean) As Object

        ' The output column defaults to DisplayMember.
        Return GetValueOf(InputColumnName, InputColumnValue, IsValue, Me.DisplayMember)

    End Function

    Public Function GetValueOf(ByVal InputColumnName As String, ByVal InputColumnValue As Object, ByVal IsValue As Boolean, ByVal OutputColumnName As String) As Object

        ' Declared as String, so the cell value is converted to text, and "" comes back when no
        ' row matches or no source is set.
        Dim o As String = ""
        Try
            If IsNothing(Me.DataSource) = False Then
                Dim dt As DataTable = DataSource
                Dim v As String = InputColumnValue.ToString
                ' Text values are quoted with single quotes doubled, as in Name='O''Brien'. With
                ' IsValue set, the value is inserted bare, as in ID=5, for numeric columns.
                If IsValue = False Then v = Replace(v, "'", "''")
                dt.DefaultView.RowFilter = InputColumnName & "=" & IIf(IsValue = True, "", "'") & v & IIf(IsValue = True, "", "'")
                If dt.DefaultView.Count > 0 Then
                    o = dt.DefaultView.Item(0).Item(OutputColumnName)
                End If
                ' The filter is placed on the source's own default view, so it is cleared here and
                ' in the error path to avoid leaving the grid's rows filtered.
                dt.DefaultView.RowFilter = Nothing
            End If
        Catch ex As Exception
            If TypeOf DataSource Is DataTable Then CType(DataSource, DataTable).DefaultView.RowFilter = Nothing
            Return ""
        End Try
        Return o
    End Function

    ''' <summary>
    ''' Finds a public property by name on the object's runtime type, converts the value to that
    ''' property's type and assigns it: "5" going to an Int32 property becomes 5. It returns False,
    ''' without raising an error, for a missing property or a failed conversion or assignment.
    ''' </summary>
    Public Function SetProperty(ByVal obj As Object, ByVal propertyName As String, ByVal val As Object) As Boolean

        Try
            'Reflect the property on the <<obj>> object...   

            Dim pi As PropertyInfo = obj.GetType().GetProperty(propertyName)

            'Check that the property exists...   
            If pi Is Nothing Then
                Return False
            End If

            'Convert the new value to the correct class type...   
            val = Convert.ChangeType(val, pi.PropertyType)

            'Set the new value into the property...   
            pi.SetValue(obj, val, Nothing)

            'All OK, return True...   
            Return True
        Catch
            'Something went wrong... return False...   
            Return False
        End Try


    End Function
#End Region

End Class
