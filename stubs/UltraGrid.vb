' Stand-in for the third-party Infragistics WinForms controls, which can't be had here: the grid
' is a WinForms DataGridView, read-only with single full-row selection, that shows its DataSource
' in the order of the bound view and raises AfterSelectChange when a click, a key or code changes
' the selected row.
Namespace Infragistics.Win.UltraWinGrid

    Public Enum AllowAddNew
        No
    End Enum

    Public Enum CellClickAction
        RowSelect
    End Enum

    Public Enum ColumnAutoSizeMode
        AllRowsInBand
    End Enum

    Public Enum HeaderClickAction
        SortMulti
    End Enum

    Public Enum SelectType
        None
        [Single]
    End Enum

    Public Enum ScrollBounds
        ScrollToLastItem
    End Enum

    Public Enum ScrollStyle
        Immediate
    End Enum

    Public Enum TabNavigation
        NextControl
    End Enum

    Public Enum ViewStyle
        SingleBand
    End Enum

    Public Class UltraGridOverride
        Public Property AllowAddNew As AllowAddNew
        Public Property AllowDelete As DefaultableBoolean
        Public Property AllowUpdate As DefaultableBoolean
        Public Property CellAppearance As Appearance
        Public Property CellClickAction As CellClickAction
        Public Property ColumnAutoSizeMode As ColumnAutoSizeMode
        Public Property HeaderClickAction As HeaderClickAction
        Public Property RowAppearance As Appearance
        Public Property RowSelectors As DefaultableBoolean
        Public Property SelectTypeCell As SelectType
        Public Property SelectTypeCol As SelectType
        Public Property SelectTypeRow As SelectType
    End Class

    Public Class UltraGridLayout
        Public Property Appearance As Appearance
        Public Property Override As New UltraGridOverride
        Public Property ScrollBounds As ScrollBounds
        Public Property ScrollStyle As ScrollStyle
        Public Property TabNavigation As TabNavigation
        Public Property ViewStyle As ViewStyle
    End Class

    ''' <summary>
    ''' Carries no data in this stub, unlike Infragistics, whose AfterSelectChangeEventArgs also
    ''' tells the type of object that was selected.
    ''' </summary>
    Public Class AfterSelectChangeEventArgs
        Inherits EventArgs
    End Class

    Public Class UltraGridCell
        Private ReadOnly _cell As DataGridViewCell

        Friend Sub New(ByVal cell As DataGridViewCell)
            _cell = cell
        End Sub

        ''' <summary>
        ''' Read-only in this stub; an Infragistics cell's Value can also be set.
        ''' </summary>
        Public ReadOnly Property Value As Object
            Get
                Return _cell.Value
            End Get
        End Property
    End Class

    Public Class UltraGridRow
        Friend ReadOnly Row As DataGridViewRow

        Friend Sub New(ByVal row As DataGridViewRow)
            Me.Row = row
        End Sub

        Private ReadOnly Property Grid As UltraGrid
            Get
                Return CType(Row.DataGridView, UltraGrid)
            End Get
        End Property

        Public ReadOnly Property Cells(ByVal columnName As String) As UltraGridCell
            Get
                Return New UltraGridCell(Row.Cells(columnName))
            End Get
        End Property

        Public ReadOnly Property Activated As Boolean
            Get
                Return Grid.CurrentRow Is Row
            End Get
        End Property

        ''' <summary>
        ''' Selecting a row clears the others, as the grid selects one row at a time.
        ''' </summary>
        Public Property Selected As Boolean
            Get
                Return Row.Selected
            End Get
            Set(ByVal value As Boolean)
                Dim before As Integer = Grid.SelectedIndex()
                If value Then Grid.ClearSelection()
                Row.Selected = value
                Grid.RaiseIfChanged(before)
            End Set
        End Property
    End Class

    Public Class UltraGrid
        Inherits DataGridView

        Public Event AfterSelectChange As EventHandler(Of AfterSelectChangeEventArgs)

        ''' <summary>
        ''' Nothing reads this layout, so the read-only, selection, sorting and appearance settings
        ''' put on it change nothing here, whereas Infragistics applies them to the grid. This
        ''' grid's behaviour comes only from the settings made in New.
        ''' </summary>
        Public Property DisplayLayout As New UltraGridLayout

        Public Sub New()
            Me.ReadOnly = True
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            RowHeadersVisible = False
            MultiSelect = False
            SelectionMode = DataGridViewSelectionMode.FullRowSelect
        End Sub

        Public Shadows ReadOnly Property Rows(ByVal index As Integer) As UltraGridRow
            Get
                Return New UltraGridRow(MyBase.Rows(index))
            End Get
        End Property

        ''' <summary>
        ''' Making a row active moves the current cell to it, which is no change of selection.
        ''' </summary>
        Public Property ActiveRow As UltraGridRow
            Get
                If CurrentRow Is Nothing Then Return Nothing
                Return New UltraGridRow(CurrentRow)
            End Get
            Set(ByVal value As UltraGridRow)
                If value Is Nothing Then
                    CurrentCell = Nothing
                Else
                    CurrentCell = value.Row.Cells(If(CurrentCell Is Nothing, 0, CurrentCell.ColumnIndex))
                End If
            End Set
        End Property

        Friend Function SelectedIndex() As Integer
            If SelectedRows.Count = 0 Then Return -1
            Return SelectedRows(0).Index
        End Function

        Friend Sub RaiseIfChanged(ByVal before As Integer)
            If SelectedIndex() <> before Then RaiseEvent AfterSelectChange(Me, New AfterSelectChangeEventArgs())
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            Dim before As Integer = SelectedIndex()
            MyBase.OnMouseDown(e)
            RaiseIfChanged(before)
        End Sub

        ''' <summary>
        ''' Enter moves no row and changes no selection: the control that holds the grid acts on
        ''' its KeyUp.
        ''' </summary>
        Protected Overrides Function ProcessDataGridViewKey(ByVal e As KeyEventArgs) As Boolean
            If e.KeyCode = Keys.Enter Then Return True
            Dim before As Integer = SelectedIndex()
            ProcessDataGridViewKey = MyBase.ProcessDataGridViewKey(e)
            RaiseIfChanged(before)
        End Function

    End Class

End Namespace
