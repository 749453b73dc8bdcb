''' <summary>
''' A shown form that holds the controls under test, and the small table they show.
''' </summary>
Public Class FormHost
    Implements IDisposable

    Public ReadOnly Form As New Form With {.Width = 600, .Height = 400}

    Public Sub New(ByVal ParamArray controls As Control())
        Form.Controls.AddRange(controls)
        Form.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>Rows out of name order, so a sort by Name shows: apple, car, carton, pear.</summary>
    Public Shared Function Products() As DataTable
        Dim table As New DataTable("Products")
        table.Columns.Add("Name", GetType(String))
        table.Columns.Add("Code", GetType(Integer))
        table.Columns.Add("Price", GetType(Decimal))
        table.Columns.Add("Added", GetType(DateTime))
        table.Columns.Add("InStock", GetType(Boolean))
        table.Rows.Add("carton", 30, 2.5D, New DateTime(2024, 3, 1), True)
        table.Rows.Add("pear", 40, 0.75D, New DateTime(2024, 1, 9), False)
        table.Rows.Add("car", 10, 9000D, New DateTime(2023, 12, 25), True)
        table.Rows.Add("apple", 20, 0.5D, New DateTime(2024, 2, 14), False)
        Return table
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Close()
        Form.Dispose()
    End Sub

End Class
