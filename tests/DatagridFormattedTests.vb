Imports System.Drawing
Imports ControlsWithValidation

Public Class DatagridFormattedTests

    <Fact>
    Public Sub SettingTheTableBuildsItsStyle()
        Dim grid As New DatagridFormatted
        ' Using disposes the host, and with it the form, at the end of the block.
        Using New FormHost(grid)
            grid.DataTableObject = FormHost.Products()
            Dim style As DataGridTableStyle = grid.TableStyles(0)
            ' The table style takes the table's name as its MappingName. With no format given,
            ' dates show as "dd-MMM-yyyy", text columns get an empty format, and the Boolean
            ' column gets a check-box style.
            Assert.Equal("Products", style.MappingName)
            Dim columns As GridColumnStylesCollection = style.GridColumnStyles
            Assert.Equal({"Name", "Code", "Price", "Added", "InStock"}, columns.Cast(Of DataGridColumnStyle).Select(Function(s) s.HeaderText))
            Assert.Equal("dd-MMM-yyyy", CType(columns("Added"), DataGridTextBoxColumn).Format)
            Assert.Equal("", CType(columns("Name"), DataGridTextBoxColumn).Format)
            Assert.IsType(Of DataGridBoolColumn)(columns("InStock"))
        End Using
    End Sub

    <Fact>
    Public Sub AutoSizeColumnsFitsEachColumnToItsWidestText()
        Dim grid As New DatagridFormatted With {.AutoSizeColumns = True}
        Dim table As DataTable = FormHost.Products()
        ' A deleted row is in the table but not in the grid.
        table.AcceptChanges()
        ' Row 3 is apple. With it deleted, the widths are expected to fit "carton" and "9000",
        ' measured with the grid's font and GenericTypographic and rounded by CInt.
        table.Rows(3).Delete()
        Using New FormHost(grid)
            grid.DataTableObject = table
            Dim columns As GridColumnStylesCollection = grid.TableStyles(0).GridColumnStyles
            Using g As Graphics = grid.CreateGraphics()
                Dim measure = Function(text As String) CInt(g.MeasureString(text, grid.Font, 500, StringFormat.GenericTypographic).Width)
                Assert.Equal(measure("carton"), columns("Name").Width)
                Assert.Equal(measure("9000"), columns("Price").Width)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub EditedColumnStylesTakeEffectOnUpdate()
        Dim grid As New DatagridFormatted
        Using New FormHost(grid)
            grid.DataTableObject = FormHost.Products()
            ' Edits to ColumnStyles show only after UpdateTableStyle. EditorType "CheckBox" turns
            ' Code into a Boolean column, and the update replaces the style rather than adding a
            ' second one.
            grid.ColumnStyles(0).HeaderText = "Product"
            grid.ColumnStyles(1).EditorType = "CheckBox"
            grid.ColumnStyles(2).Format = "0.00"
            grid.UpdateTableStyle()
            Dim columns As GridColumnStylesCollection = grid.TableStyles(0).GridColumnStyles
            Assert.Equal("Product", columns("Name").HeaderText)
            Assert.IsType(Of DataGridBoolColumn)(columns("Code"))
            Assert.Equal("0.00", CType(columns("Price"), DataGridTextBoxColumn).Format)
            Assert.Equal(1, grid.TableStyles.Count)
        End Using
    End Sub

End Class
