''' <summary>
''' One form that hosts each control of the library over a small table made in code.
''' </summary>
Public Class ExampleForm
    Inherits Form

    ''' <summary>
    ''' Only controls added to validations are checked by Check_Click, so price and code can be left
    ''' empty.
    ''' </summary>
    Private ReadOnly quantity As New TextBoxWithValidationSimple With {.IsNumeric = True, .Name = "quantity"}
    Private ReadOnly paid As New TextBoxWithValidation With {.IsBoolean = True, .Name = "paid"}
    Private ReadOnly product As New ComboBoxWithGrid With {.Name = "product", .Width = 200}
    Private ReadOnly price As New TextBox With {.Name = "price"}
    ''' <summary>
    ''' No Name is set. ValueFieldName picks the Code column as the lookup's value, and the two
    ''' widths size its editor and its drop-down grid separately.
    ''' </summary>
    Private ReadOnly lookup As New TextBoxWithDataGrid With {.ValueFieldName = "Code", .WidthTextBox = 200, .WidthDatagrid = 300}
    Private ReadOnly code As New TextBox With {.Name = "code"}
    Private ReadOnly grid As New DatagridFormatted With {.AutoSizeColumns = True, .Size = New Size(460, 150)}
    Private WithEvents check As New Button With {.Text = "Check"}
    ''' <summary>
    ''' Check_Click walks these entries in the order of the Add calls in New, so the first empty one
    ''' is the one reported.
    ''' </summary>
    Private ReadOnly validations As New ValidationControlCollection

    <STAThread>
    Shared Sub Main()
        Application.Run(New ExampleForm)
    End Sub

    Public Sub New()
        Text = "ControlsWithValidation example"
        ClientSize = New Size(500, 420)
        ' Rows sit 30 pixels apart. Place drops each label by 3 pixels so its text lines up with
        ' the box beside it.
        Place("Quantity", quantity, 10)
        Place("Paid (any key)", paid, 40)
        Place("Product", product, 70)
        Place("Price", price, 100)
        Place("Code", code, 130)
        Place("Look up", lookup, 160)
        grid.Location = New Point(20, 210)
        check.Location = New Point(20, 375)
        Controls.AddRange(New Control() {grid, check})
        ' The lookup grows downwards when its grid opens, to the editor's height plus
        ' HeightDatagrid. It is brought in front of the controls it then covers, such as the grid
        ' at top 210.
        lookup.BringToFront()

        validations.Add(quantity, "Quantity")
        ' Only this entry passes its own message; the other two Add calls give none.
        validations.Add(paid, "Paid", "Say whether it is paid")
        validations.Add(product, "Product")
        ' The handler is added here rather than in ExampleForm_Load, so it is already in place
        ' before the lookup raises Load.
        AddHandler lookup.Load, AddressOf Lookup_Load
    End Sub

    Private Sub Place(ByVal caption As String, ByVal box As Control, ByVal top As Integer)
        Controls.Add(New Label With {.Text = caption, .Location = New Point(20, top + 3), .Width = 100})
        box.Location = New Point(130, top)
        Controls.Add(box)
    End Sub

    Private Shared Function Products() As DataTable
        Dim table As New DataTable("Products")
        table.Columns.Add("Name", GetType(String))
        table.Columns.Add("Code", GetType(Integer))
        table.Columns.Add("Price", GetType(Decimal))
        table.Columns.Add("Added", GetType(DateTime))
        table.Columns.Add("InStock", GetType(Boolean))
        table.Rows.Add("Hammer", 101, 12.5D, New DateTime(2024, 3, 1), True)
        table.Rows.Add("Saw", 102, 18D, New DateTime(2024, 1, 9), False)
        table.Rows.Add("Screwdriver", 103, 4.25D, New DateTime(2023, 12, 25), True)
        table.Rows.Add("Sandpaper", 104, 1.1D, New DateTime(2024, 2, 14), True)
        table.Rows.Add("Wrench", 105, 9.75D, New DateTime(2024, 4, 2), False)
        Return table
    End Function

    ''' <summary>
    ''' The data is set once the form's window exists, as the combo's drop-down needs under Mono.
    ''' Each control gets a table of its own, so their rows move independently.
    ''' </summary>
    Private Sub ExampleForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        product.DataTableObject = Products()
        product.DisplayMember = "Name"
        ' Copies the chosen row's Price into price.Text; the tests show this copy is made when the
        ' combo is left.
        product.BindObjects.Add(price, "Text", "Price")
        lookup.DataSource = Products()
        lookup.DisplayMember = "Name"
        grid.DataTableObject = Products()
    End Sub

    ''' <summary>The control replaces its BindObjects when it loads, so they are added after.</summary>
    Private Sub Lookup_Load(ByVal sender As Object, ByVal e As EventArgs)
        lookup.BindObjects.Add(code, "Text", "Code")
    End Sub

    Private Sub Check_Click(ByVal sender As Object, ByVal e As EventArgs) Handles check.Click
        For Each entry As ValidationControl In validations
            ' Entries whose Validate is off are skipped. A flagged control with empty text stops
            ' the loop after its message, with focus moved to it. The paid box is empty only until
            ' a key toggles it to Yes or No.
            If entry.Validate AndAlso entry.ControlObj.Text = "" Then
                MsgBox(entry.ErrorMessage)
                entry.ControlObj.Focus()
                Exit Sub
            End If
        Next
        MsgBox("All filled in")
    End Sub

End Class
