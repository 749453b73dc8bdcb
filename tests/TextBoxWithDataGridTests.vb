Imports System.Drawing
Imports ControlsWithValidation

''' <summary>
''' The host is made only in Show, so a test can apply settings to the box before it is shown and
''' loads.
''' </summary>
Public Class TextBoxWithDataGridTests
    Implements IDisposable

    Private ReadOnly box As New TextBoxWithDataGrid With {.Top = 10, .Left = 10}
    Private host As FormHost
    Private ReadOnly table As DataTable = FormHost.Products()

    ''' <summary>The editor that the user types into.</summary>
    Private ReadOnly Property Editor As TextBoxBase
        Get
            ' The editor is found by its child name; the cast holds because the editor derives
            ' from TextBox.
            Return CType(box.Controls("UltraTextBox1"), TextBoxBase)
        End Get
    End Property

    Private Sub Show()
        host = New FormHost(box)
        ' Data is set only after the form is shown, then DoEvents lets the binding settle.
        box.DataSource = table
        box.DisplayMember = "Name"
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub TypingAPrefixCompletesAndActivatesThatRow()
        Show()
        TypeIn(Editor, "c")
        Assert.Equal("car", Editor.Text)
        Assert.Equal("ar", Editor.SelectedText)
        TypeIn(Editor, "art")
        Assert.Equal("carton", Editor.Text)
        Assert.Equal("on", Editor.SelectedText)
        ' Completion also makes carton the grid's active row, and box.Text follows the editor.
        Assert.Equal("carton", box.UltraGrid.ActiveRow.Cells("Name").Value)
        Assert.Equal("carton", box.Text)
        ' A quote or bracket before the caret is matched as itself.
        table.Rows.Add("O'Brien", 50, 1D, New DateTime(2024, 5, 5), False)
        Editor.Text = ""
        ' The row added after binding still takes part. "O" completes to O'Brien, the caret is
        ' moved to its end, and "s" is simply appended.
        TypeIn(Editor, "O")
        Editor.SelectionStart = 7
        TypeIn(Editor, "s")
        Assert.Equal("O'Briens", Editor.Text)
        Editor.Text = "["
        Editor.SelectionStart = 1
        TypeIn(Editor, "c")
        Assert.Equal("[c", Editor.Text)
        ' Without a display member the first column is used.
        box.DisplayMember = Nothing
        Editor.Text = ""
        TypeIn(Editor, "p")
        Assert.Equal("pear", Editor.Text)
    End Sub

    <Fact>
    Public Sub ClickingARowCopiesItAndClosesTheGrid()
        box.ValueFieldName = "Code"
        Show()
        box.ShowDatagrid()
        ' Column 0 of displayed row 3 is pear, so the grid shows the rows in Name order.
        ' ValueFieldValue is pear's Code, 40.
        Dim cell As Rectangle = box.UltraGrid.GetCellDisplayRectangle(0, 3, False)
        ClickAt(box.UltraGrid, New Point(cell.X + 2, cell.Y + 2))
        Assert.Equal("pear", Editor.Text)
        Assert.Equal(40, box.ValueFieldValue)
        Assert.False(box.UltraGrid.Visible)
    End Sub

    <Fact>
    Public Sub EnterInTheGridKeepsTheRowMovedTo()
        box.ValueFieldName = "Code"
        Show()
        TypeIn(Editor, "c")
        ' Down in the editor opens the grid and focuses it, so its KeyUp and later keys go to the grid.
        KeyDown(Editor, Keys.Down)
        KeyUp(box.UltraGrid, Keys.Down)
        KeyDown(box.UltraGrid, Keys.Down)
        KeyUp(box.UltraGrid, Keys.Down)
        ' One Down inside the grid moves from car to carton. Enter keeps that row, sets the value
        ' 30 and closes the grid.
        Assert.Equal("carton", Editor.Text)
        KeyDown(box.UltraGrid, Keys.Enter)
        KeyUp(box.UltraGrid, Keys.Enter)
        Assert.Equal("carton", Editor.Text)
        Assert.Equal(30, box.ValueFieldValue)
        Assert.False(box.UltraGrid.Visible)
    End Sub

    <Fact>
    Public Sub TheArrowTogglesTheGridAndTheHeight()
        Show()
        Dim arrow As Control = box.Controls("cmdShowHide")
        ' Closed, the box is exactly the editor's height; open, it adds HeightDatagrid.
        Assert.Equal(Editor.Height, box.Height)
        Click(arrow)
        Assert.True(box.UltraGrid.Visible)
        Assert.Equal(Editor.Height + box.HeightDatagrid, box.Height)
        Click(arrow)
        Assert.False(box.UltraGrid.Visible)
        Assert.Equal(Editor.Height, box.Height)
    End Sub

    <Fact>
    Public Sub LeaveCopiesTheActiveRowIntoTheBoundObjects()
        Show()
        Dim price As New TextBox, code As New NumericUpDown With {.Maximum = 100}
        box.BindObjects.Add(price, "Text", "Price")
        box.BindObjects.Add(code, "Value", "Code")
        TypeIn(Editor, "pe")
        ' Leave copies pear's Price 0.75 and Code 40, while "pea" matches no row's name and copies
        ' nothing.
        Leave(box)
        Assert.Equal(0.75D.ToString(), price.Text)
        Assert.Equal(40D, code.Value)
        ' Text that is not the active row's name copies nothing.
        price.Text = "x"
        Editor.Text = "pea"
        Leave(box)
        Assert.Equal("x", price.Text)
        ' With no active row every bound property is given DBNull.
        box.UltraGrid.ActiveRow = Nothing
        Leave(box)
        ' With no active row, DBNull clears the price text. BindObjects(1) records DBNull as its
        ' PropertyValue even though the NumericUpDown keeps 40.
        Assert.Equal("", price.Text)
        Assert.Same(DBNull.Value, box.BindObjects(1).PropertyValue)
        Assert.Equal(40D, code.Value)
    End Sub

    <Fact>
    Public Sub GetValueOfReadsTheActiveRowOrLooksARowUp()
        table.Rows.Add("O'Brien", 50, 1D, New DateTime(2024, 5, 5), False)
        Show()
        TypeIn(Editor, "pe")
        ' With one argument, GetValueOf reads the active row, and an unknown column gives "". With
        ' no active row it also gives "".
        Assert.Equal(0.75D, box.GetValueOf("Price"))
        Assert.Equal("", box.GetValueOf("NoSuchColumn"))
        box.UltraGrid.ActiveRow = Nothing
        Assert.Equal("", box.GetValueOf("Price"))
        ' With more arguments it finds a row: O'Brien by Name returns its Code "50". With True, 40
        ' finds pear by Code, and with no return column named the Name comes back; no match or an
        ' unknown column gives "".
        Assert.Equal("50", box.GetValueOf("Name", "O'Brien", False, "Code"))
        Assert.Equal("pear", box.GetValueOf("Code", 40, True))
        Assert.Equal("", box.GetValueOf("Code", 99, True))
        Assert.Equal("", box.GetValueOf("Code", 40, True, "NoSuchColumn"))
        ' Afterwards the default view has no RowFilter and the grid still shows all 5 rows.
        Assert.Equal("", table.DefaultView.RowFilter)
        Assert.Equal(5, box.UltraGrid.RowCount)
    End Sub

    <Fact>
    Public Sub SettingsAreAppliedWithTheirMinimumsAtLoad()
        ' Settings made before Show take effect on load. The test expects widths below 60 to
        ' become 60 and a grid height of 20 to become 100; MaxLen 5 and upper case are kept, and
        ' IsTextBox hides the arrow.
        box.MaxLen = 5
        box.WidthTextBox = 30
        box.WidthDatagrid = 40
        box.HeightDatagrid = 20
        box.UpperCase = True
        box.IsTextBox = True
        Show()
        Assert.Equal(5, Editor.MaxLength)
        Assert.Equal(60, Editor.Width)
        Assert.Equal(New Size(60, 100), box.UltraGrid.Size)
        Assert.Equal(60, box.Width)
        Assert.Equal(CharacterCasing.Upper, CType(Editor, TextBox).CharacterCasing)
        Assert.False(box.Controls("cmdShowHide").Visible)
    End Sub

    <Fact>
    Public Sub KeyRulesApplyBeforeCompletion()
        Show()
        box.IsNumeric = True
        TypeIn(Editor, "-1a.2.-!")
        Assert.Equal("-1.2", Editor.Text)
        Editor.Text = ""
        box.IsNumeric = False
        box.IsInteger = True
        TypeIn(Editor, "-3.4")
        Assert.Equal("-34", Editor.Text)
        ' Under IsInteger, Backspace still passes through unhandled.
        Assert.False(Press(Editor, ChrW(8)))
        box.IsInteger = False
        Assert.True(Press(Editor, "*"c))
        box.DoNotValidate = True
        Assert.False(Press(Editor, "*"c))
        Assert.False(Press(Editor, "c"c))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' host is only made by Show, so it is checked before disposing.
        If host IsNot Nothing Then host.Dispose()
    End Sub

End Class
