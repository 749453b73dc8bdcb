' A Windows Forms data grid that builds its own display styles from a bound data table: assigning
' the table binds it, derives one column description per data column, turns those descriptions
' into a single table style, and optionally widens each column to fit its longest cell text. The
' column descriptions live in a separate collection that callers can read or replace. The table
' style is rebuilt from that collection on request, so edits to it show only after
' UpdateTableStyle. Column styles must exist before the table style, and the table style before
' any auto-sizing, because sizing looks the style up by the table's name.
Imports System.windows.forms
Imports System.drawing


Public Class DatagridFormatted
    Inherits datagrid
    ''' <summary>
    ''' Bound table; its TableName becomes the table style's mapping name and is used again to find
    ''' that style when sizing columns.
    ''' </summary>
    Private _datatableobject As data.datatable
    Private _autosizecolumns As Boolean
    Private _columnstyles As New columnstylecollection
    ''' <summary>
    ''' Applied as the display format of every DateTime column when column styles are generated;
    ''' changing it later affects only styles generated afterwards.
    ''' </summary>
    Private _dateformat As String = "dd-MMM-yyyy"

    Public Property DataTableObject() As data.datatable
        Get
            Return _datatableobject
        End Get
        Set(ByVal value As data.datatable)
            ' A failure while binding or building styles is shown in a message box instead of
            ' being thrown, and the field keeps the new value even if a later step failed.
            Try
                _datatableobject = value
                ' Assigning Nothing only clears the field; the grid keeps its previous data source
                ' and styles.
                If Not IsNothing(DataTableObject) Then
                    DataSource = _datatableobject
                    CreateColumnStyles()
                    CreateTableStyle()
                    ' Auto-sizing happens here only when the flag was set before the table was
                    ' assigned; setting it afterwards needs an explicit AutoSizeTable call.
                    If AutoSizeColumns Then
                        AutoSizeTable()
                    End If
                End If
            Catch ex As Exception
                Msgbox(ex.ToString)
            End Try
        End Set
    End Property

    Public Property AutoSizeColumns() As Boolean
        Get
            Return _autosizecolumns
        End Get
        Set(ByVal value As Boolean)
            _autosizecolumns = value
        End Set
    End Property

    Public Property DateFormatString() As String
        Get
            Return _dateformat
        End Get
        Set(ByVal value As String)
            _dateformat = value
        End Set
    End Property

    Public Property ColumnStyles() As ColumnStyleCollection
        Get
            Return _columnstyles
        End Get
        Set(ByVal Value As ColumnStyleCollection)
            _columnstyles = Value
        End Set
    End Property


    Public Sub AutoSizeTable()
        Dim i As Integer
        Dim ColCount As Integer

        ' The current DataSource must be a DataTable or this cast fails.
        ColCount = CType(DataSource, data.datatable).Columns.Count

        For i = 0 To ColCount - 1
            AutoSizeCol(i)
        Next
    End Sub

    ''' <summary>
    ''' Both bounds are inclusive, so start 2 and finish 4 sizes three columns.
    ''' </summary>
    Public Sub AutoSizeCols(ByVal start As Integer, ByVal finish As Integer)
        Dim i As Integer

        For i = start To finish
            AutoSizeCol(i)
        Next

    End Sub

    Public Sub AutoSizeCol(ByVal col As Integer)
        'Declarations

        Dim gr As Graphics
        Dim i As Integer
        Dim RowCount As Integer
        Dim maxWidth As Single = 0
        Dim sF As StringFormat
        Dim sz As SizeF


        'Set rowcount
        RowCount = CType(DataSource, data.datatable).DefaultView.Count

        ' Measuring needs the grid's window handle, and only rows in the default view are counted,
        ' so rows hidden by its filter are not measured.
        gr = Graphics.FromHwnd(Handle)

        'Create string format object
        sF = New StringFormat(StringFormat.GenericTypographic)

        'Loop through rows and get width of strings
        For i = 0 To RowCount - 1
            ' Each cell's text is measured in the grid font with typographic formatting inside a
            ' layout width of 500, so longer text wraps rather than widening the result; header
            ' text is not measured.
            sz = gr.MeasureString(Item(i, col).ToString(), Font, 500, sF)
            If sz.Width > maxWidth Then maxWidth = sz.Width
        Next
        'The length of the longest string is now stored
        'So let's set the column styles width to the width of this string
        gr.Dispose()
        sF.Dispose()
        ' The widest measurement becomes the column width, rounded by CType to the nearest
        ' integer, so a longest cell of 87.6 gives 88; an empty view gives width 0.
        TableStyles(DataTableObject.TableName).GridColumnStyles(col).Width = CType(maxWidth, Integer)
    End Sub

    Public Sub CreateColumnStyles()
        If IsNothing(DataTableObject) Then Exit Sub
        Dim Format, editortype As String

        Format = ""
        editortype = ""

        ' Replaces the collection outright, so any styles a caller had set are discarded;
        ' UpdateTableStyle is the path that keeps them.
        ColumnStyles = New ColumnStyleCollection

        'clear previous columnstyles
        ColumnStyles.Clear()

        ' Each column maps to itself with its column name as header; DateTime columns get
        ' DateFormatString, Boolean columns a check box, and all others a text box with an empty
        ' format.
        For a As Integer = 0 To DataTableObject.Columns.Count - 1
            If DataTableObject.Columns(a).DataType.ToString = "System.DateTime" Then
                Format = DateFormatString
            Else
                Format = ""
            End If
            If DataTableObject.Columns(a).DataType.ToString = "System.Boolean" Then
                editortype = "CheckBox"
            Else
                editortype = "TextBox"
            End If

            ColumnStyles.Add(DataTableObject.Columns(a).ColumnName, DataTableObject.Columns(a).ColumnName, Format, editortype)
        Next
    End Sub

    Public Sub CreateTableStyle()
        Dim tablestyle As DataGridTableStyle
        Dim colstyle As DataGridColumnStyle
        Dim a As Integer
        Dim edit As String

        tablestyle = New DataGridTableStyle

        ' Styles are added in collection order, which becomes the grid's column order and the
        ' index AutoSizeCol uses.
        For a = 0 To ColumnStyles.Count - 1
            edit = ColumnStyles(a).EditorType
            ' Only the exact text CheckBox yields a check box column; any other editor type yields
            ' a text column using the stored format.
            Select Case edit
                Case "CheckBox"
                    colstyle = New DataGridBoolColumn
                Case Else
                    colstyle = New DataGridTextBoxColumn
                    CType(colstyle, DataGridTextBoxColumn).Format = ColumnStyles(a).Format
            End Select

            colstyle.MappingName = ColumnStyles(a).MappingName
            colstyle.HeaderText = ColumnStyles(a).HeaderText
            tablestyle.GridColumnStyles.Add(colstyle)

        Next

        ' The grid applies a table style only when its mapping name equals the bound table's name;
        ' clearing first leaves exactly one style.
        tablestyle.MappingName = DataTableObject.TableName
        TableStyles.Clear()
        TableStyles.Add(tablestyle)
    End Sub

    ''' <summary>
    ''' Rebuilds the table style from the current ColumnStyles without regenerating them, so
    ''' headers, formats or editor types changed after binding become visible.
    ''' </summary>
    Public Sub UpdateTableStyle()
        CreateTableStyle()
    End Sub
End Class

''' <summary>
''' Typed list of column descriptions read by CreateTableStyle; the four-string Add builds and
''' stores one entry.
''' </summary>
Public Class ColumnStyleCollection
    Inherits CollectionBase

    Public Default Property Item(ByVal ListIndex As Integer) As ColumnStyleClass
        Get
            Item = CType(List(ListIndex), ColumnStyleClass)
        End Get
        Set(ByVal Value As ColumnStyleClass)
            List(ListIndex) = Value
        End Set
    End Property

    Public Sub Add(ByVal pColumnStyle As ColumnStyleClass)
        List.Add(pColumnStyle)
    End Sub

    Public Sub Add(ByVal pMappingName As String, ByVal pHeaderText As String, ByVal pFormat As String, ByVal pEditorType As String)
        Dim a As New ColumnStyleClass
        a.MappingName = pMappingName
        a.HeaderText = pHeaderText
        a.Format = pFormat
        a.EditorType = pEditorType
        List.Add(a)
    End Sub
End Class

''' <summary>
''' Holds one column's mapping name, header, format and editor type; the editor type starts as
''' TextBox.
''' </summary>
Public Class ColumnStyleClass
    Private _mappingname As String
    Private _headertext As String
    Private _format As String
    Private _editortype As String = "TextBox"

    Public Property MappingName() As String
        Get
            Return _mappingname
        End Get
        Set(ByVal Value As String)
            _mappingname = Value
        End Set
    End Property

    Public Property HeaderText() As String
        Get
            Return _headertext
        End Get
        Set(ByVal Value As String)
            _headertext = Value
        End Set
    End Property

    Public Property Format() As String
        Get
            Return _format
        End Get
        Set(ByVal Value As String)
            _format = Value
        End Set
    End Property

    Public Property EditorType() As String
        Get
            Return _editortype
        End Get
        Set(ByVal Value As String)
            _editortype = Value
        End Set
    End Property
End Class
