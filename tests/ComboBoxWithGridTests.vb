Imports ControlsWithValidation

''' <summary>
''' xUnit makes a new instance for each test, so every test gets its own combo, shown form and
''' table, and Dispose closes that form afterwards.
''' </summary>
Public Class ComboBoxWithGridTests
    Implements IDisposable

    Private ReadOnly combo As New ComboBoxWithGrid With {.Width = 150}
    ''' <summary>
    ''' Field initializers run in order, so the combo is already on a shown form before any test
    ''' binds data to it.
    ''' </summary>
    Private ReadOnly host As New FormHost(combo)
    ''' <summary>
    ''' A fresh table per test, so tests that add columns, rows or deletions leave the others
    ''' untouched.
    ''' </summary>
    Private ReadOnly table As DataTable = FormHost.Products()

    ''' <summary>The data is set once the form is shown, and the grid is sorted by Name.</summary>
    Private Sub Bind()
        combo.DataTableObject = table
        combo.DisplayMember = "Name"
    End Sub

    ''' <summary>The drop-down opens in steps on a timer, up to HeightGrid.</summary>
    Private Sub WaitForTheGridToGrow()
        Dim waited As Stopwatch = Stopwatch.StartNew()
        ' The 5-second cap ends the loop if the grid never reaches HeightGrid, leaving the
        ' following assertions to report it.
        Do While combo.Grid.Height < combo.HeightGrid AndAlso waited.ElapsedMilliseconds < 5000
            Application.DoEvents()
        Loop
    End Sub

    Private Function CurrentName() As String
        ' Column 0 is Name, so this reads the name of the grid's current row.
        Return combo.Grid.Item(combo.Grid.CurrentRowIndex, 0).ToString()
    End Function

    <Fact>
    Public Sub TypingAPrefixCompletesFromTheFirstMatchInNameOrder()
        Bind()
        ' In Name order the rows are apple, car, carton, pear. "c" completes to car, the first
        ' match, with the caret after the typed letter and "ar" selected so the next key replaces
        ' it.
        TypeIn(combo, "c")
        Assert.Equal("car", combo.Text)
        Assert.Equal(1, combo.SelectionStart)
        Assert.Equal("ar", combo.SelectedText)
        TypeIn(combo, "art")
        Assert.Equal("carton", combo.Text)
        Assert.Equal("on", combo.SelectedText)
        Assert.Equal("carton", CurrentName())
        ' No name starts with "cartx", so the typed text is kept as it is and nothing is
        ' completed.
        TypeIn(combo, "x")
        Assert.Equal("cartx", combo.Text)
        ' A bracket before the caret is matched as itself.
        combo.Text = "["
        combo.SelectionStart = 1
        TypeIn(combo, "c")
        Assert.Equal("[c", combo.Text)
    End Sub

    <Fact>
    Public Sub WithoutADisplayMemberTheFirstColumnIsShown()
        ' With no DisplayMember set, completion still uses the first column, Name.
        combo.DataTableObject = table
        TypeIn(combo, "c")
        Assert.Equal("car", combo.Text)
        combo.DisplayMember = Nothing
        combo.Text = "pear"
        combo.SearchMatchingValue()
        Assert.Equal("pear", combo.SelectedValue)
    End Sub

    <Fact>
    Public Sub EnabledAndVisibleCanBeSetBeforeTheComboHasAParent()
        ' Both properties are set while the combo has no parent; once it is added, its grid is
        ' expected to be disabled as well.
        Dim other As New ComboBoxWithGrid With {.Enabled = False, .Visible = False}
        host.Form.Controls.Add(other)
        Assert.False(other.Grid.Enabled)
    End Sub

    <Fact>
    Public Sub WithoutItsArrowBitmapTheComboStillGetsItsGrid()
        Dim folder As String = Environment.CurrentDirectory
        ' Construction runs with the current directory moved to a temp folder, and Finally
        ' restores it so later tests see the original folder.
        Environment.CurrentDirectory = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "NoArrowBitmap")).FullName
        Try
            Dim other As New ComboBoxWithGrid
            host.Form.Controls.Add(other)
            Assert.NotNull(other.Grid)
        Finally
            Environment.CurrentDirectory = folder
        End Try
    End Sub

    <Fact>
    Public Sub DownAndUpMoveTheRowAndOpenTheDropDown()
        Bind()
        ' From no current row, Down opens the grid on apple. Two more reach carton, whose six
        ' letters are then fully selected. Up at the first row stays on apple.
        KeyDown(combo, Keys.Down)
        Assert.Equal("apple", combo.Text)
        Assert.True(combo.Grid.Visible)
        KeyDown(combo, Keys.Down)
        KeyDown(combo, Keys.Down)
        Assert.Equal("carton", combo.Text)
        Assert.Equal("carton", CurrentName())
        Assert.Equal(6, combo.SelectionLength)
        KeyDown(combo, Keys.Up)
        Assert.Equal("car", combo.Text)
        KeyDown(combo, Keys.Up)
        KeyDown(combo, Keys.Up)
        Assert.Equal("apple", combo.Text)
        Assert.True(combo.Grid.Visible)
    End Sub

    <Fact>
    Public Sub DropDownGrowsToItsHeightAndTheArrowTogglesIt()
        Bind()
        combo.HeightGrid = 60
        ' The arrow is expected to be the form's only PictureBox, so it sits on the form rather
        ' than inside the combo.
        Dim arrow As Control = host.Form.Controls.OfType(Of PictureBox)().Single()
        Click(arrow)
        Assert.True(combo.Grid.Visible)
        WaitForTheGridToGrow()
        ' The short sleep and a further DoEvents let a last timer step land before the height is
        ' checked. The grid must end at exactly 60 and start at the combo's bottom edge.
        Threading.Thread.Sleep(50)
        Application.DoEvents()
        Assert.Equal(60, combo.Grid.Height)
        Assert.Equal(combo.Bottom, combo.Grid.Top)
        Click(arrow)
        Assert.False(combo.Grid.Visible)
    End Sub

    <Fact>
    Public Sub ClickingARowOfTheOpenDropDownChoosesIt()
        Bind()
        combo.Focus()
        TypeIn(combo, "c")
        combo.ShowGrid()
        WaitForTheGridToGrow()
        ' Under Mono a click first makes the grid the form's active control, then gives it the mouse.
        combo.Grid.Select()
        ' Row 3 in Name order is pear. The click lands 2 pixels inside its first cell.
        Dim pear As Drawing.Rectangle = combo.Grid.GetCellBounds(3, 0)
        ClickAt(combo.Grid, New Drawing.Point(pear.X + 2, pear.Y + 2))
        Assert.Equal("pear", combo.Text)
        Assert.Equal("pear", combo.SelectedValue)
        Assert.False(combo.Grid.Visible)
    End Sub

    <Theory>
    <InlineData(Keys.Enter)>
    <InlineData(Keys.Tab)>
    <InlineData(Keys.Escape)>
    Public Sub EnterTabAndEscapeCloseTheDropDown(ByVal key As System.Windows.Forms.Keys)
        Bind()
        ' "p" completes to pear with "ear" selected. Each closing key must leave the caret at 4,
        ' the end of the text, with nothing selected.
        TypeIn(combo, "p")
        combo.ShowGrid()
        KeyUp(combo, key)
        Assert.False(combo.Grid.Visible)
        Assert.Equal(4, combo.SelectionStart)
        Assert.Equal(0, combo.SelectionLength)
    End Sub

    <Fact>
    Public Sub LeaveCopiesTheRowIntoTheBoundObjects()
        ' A Note column whose values are empty strings, checked against a box holding "kept": the
        ' test expects that box to stay unchanged on Leave.
        table.Columns.Add("Note", GetType(String)).DefaultValue = ""
        For Each row As DataRow In table.Rows
            row("Note") = ""
        Next
        Bind()
        Dim price As New TextBox, code As New NumericUpDown With {.Maximum = 100}
        Dim stock As New CheckBox, note As New TextBox With {.Text = "kept"}
        combo.BindObjects.Add(price, "Text", "Price")
        combo.BindObjects.Add(code, "Value", "Code")
        combo.BindObjects.Add(stock, "Checked", "InStock")
        combo.BindObjects.Add(note, "Text", "Note")
        ' "car" is car's full name, so Leave copies Price 9000, Code 10 (taken by the
        ' NumericUpDown as a decimal) and InStock True.
        TypeIn(combo, "car")
        Leave(combo)
        Assert.Equal(9000D.ToString(), price.Text)
        Assert.Equal(10D, code.Value)
        Assert.True(stock.Checked)
        Assert.Equal("kept", note.Text)
        ' Text that is not the current row's name copies nothing.
        price.Text = ""
        ' "ca" is only a prefix of car, so Leave copies nothing and price stays empty.
        combo.Text = "ca"
        Leave(combo)
        Assert.Equal("", price.Text)
        ' Trailing blanks, as in fixed-width columns, are not shown and still match.
        table.Rows.Add("plum  ", 50, 1.25D, New DateTime(2024, 6, 1), False, "")
        combo.Text = ""
        TypeIn(combo, "pl")
        Leave(combo)
        Assert.Equal(1.25D.ToString(), price.Text)
    End Sub

    <Fact>
    Public Sub ManuallyBoundObjectsWaitForSetBindObjects()
        Bind()
        Dim price As New TextBox
        combo.BindObjects.Add(price, "Text", "Price")
        ' With manual binding, Leave on pear copies nothing. Only SetBindObjects writes its price,
        ' 0.75.
        combo.ManuallyBindObjects = True
        TypeIn(combo, "pe")
        Leave(combo)
        Assert.Equal("", price.Text)
        combo.SetBindObjects()
        Assert.Equal(0.75D.ToString(), price.Text)
    End Sub

    <Fact>
    Public Sub SearchMatchingValueSelectsTheExactMatchOnly()
        ' Before any data is bound, SelectedValue is an empty string.
        Assert.Equal("", combo.SelectedValue)
        Bind()
        ' "pea" matches no name exactly, so SelectedValue stays apple, the first row in Name
        ' order. "pear" then selects pear, whose Code comes back as the string "40".
        combo.Text = "pea"
        combo.SearchMatchingValue()
        Assert.Equal("apple", combo.SelectedValue)
        combo.Text = "pear"
        combo.SearchMatchingValue()
        Assert.Equal("pear", combo.SelectedValue)
        Assert.Equal("40", combo.GetValueOf("Code"))
        combo.DisplayMember = Nothing
        ' Once DisplayMember is cleared, GetValueOf finds no row and gives an empty string.
        Assert.Equal("", combo.GetValueOf("Code"))
    End Sub

    <Fact>
    Public Sub ColumnStylesFollowTheColumnTypes()
        ' Set before binding, so the Added column's style takes this format. Price keeps an empty
        ' one, and the Boolean column gets a check-box style.
        combo.DateFormatString = "yyyy-MM-dd"
        Bind()
        Dim styles As GridColumnStylesCollection = combo.Grid.TableStyles("Products").GridColumnStyles
        Assert.Equal({"Name", "Code", "Price", "Added", "InStock"}, styles.Cast(Of DataGridColumnStyle).Select(Function(s) s.HeaderText))
        Assert.Equal("yyyy-MM-dd", CType(styles("Added"), DataGridTextBoxColumn).Format)
        Assert.Equal("", CType(styles("Price"), DataGridTextBoxColumn).Format)
        Assert.IsType(Of DataGridBoolColumn)(styles("InStock"))
    End Sub

    <Fact>
    Public Sub SpareWidthIsSpreadOverTheColumns()
        ' A deleted row is in the table but not in the grid.
        table.AcceptChanges()
        ' AcceptChanges first, so Delete marks apple's row as deleted instead of removing a new
        ' row.
        table.Rows(3).Delete()
        Bind()
        Dim styles As GridColumnStylesCollection = combo.Grid.TableStyles(0).GridColumnStyles
        Dim before As Integer() = styles.Cast(Of DataGridColumnStyle).Select(Function(s) s.Width).ToArray()
        Assert.All(before, Sub(w) Assert.True(w > 0))
        ' Moving the combo relays the grid. Each column must grow by the same amount, and the
        ' total width must fall within 3 pixels of 277, that is 274 to 280.
        combo.Left += 5
        Dim grown As Integer() = styles.Cast(Of DataGridColumnStyle).Select(Function(s, i) s.Width - before(i)).ToArray()
        Assert.All(grown, Sub(d) Assert.Equal(grown(0), d))
        Assert.InRange(before.Sum() + grown.Sum(), 300 - 23 - 3, 300 - 23 + 3)
        Assert.False(combo.Grid.Visible)
        ' The move leaves the grid hidden and keeps it aligned with the combo's left edge.
        Assert.Equal(combo.Left, combo.Grid.Left)
    End Sub

    <Fact>
    Public Sub KeyRulesApplyBeforeCompletion()
        Bind()
        combo.IsNumeric = True
        ' "-1a.2.-!" gives "-1.2": "a", the second point, a minus after the start and "!" are
        ' refused. With IsInteger the point is refused too, so "-3.4" gives "-34".
        TypeIn(combo, "-1a.2.-!")
        Assert.Equal("-1.2", combo.Text)
        combo.Text = ""
        combo.IsNumeric = False
        combo.IsInteger = True
        TypeIn(combo, "-3.4")
        Assert.Equal("-34", combo.Text)
        combo.IsInteger = False
        ' Press is True for a key the box refuses. DoNotValidate lets both "*" and a letter
        ' through.
        Assert.True(Press(combo, "*"c))
        combo.DoNotValidate = True
        Assert.False(Press(combo, "*"c))
        Assert.False(Press(combo, "c"c))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        host.Dispose()
    End Sub

End Class
