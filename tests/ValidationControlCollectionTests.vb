Imports ControlsWithValidation

''' <summary>
''' Tests of ValidationControlCollection, each building a fresh list from the same three text boxes,
''' of which only city holds text. The tests check what the list itself does: the default message
''' built from a display name or, failing that, the control's Name; Nothing being skipped; lookup by
''' Name ignoring case; unknown controls; and removing duplicates.
''' </summary>
Public Class ValidationControlCollectionTests

    Private ReadOnly surname As New TextBox With {.Name = "txtSurname"}
    Private ReadOnly city As New TextBox With {.Name = "txtCity", .Text = "Leeds"}
    Private ReadOnly phone As New TextBox With {.Name = "txtPhone"}

    ''' <summary>
    ''' The caller's part: walk the list and report the first entry whose control is empty.
    ''' </summary>
    <Fact>
    Public Sub FirstEmptyControlGivesItsMessage()
        Dim list As New ValidationControlCollection
        list.Add(city, "City")
        list.Add(surname, "Surname")
        list.Add(phone, "Phone", "A phone number is needed")
        Dim message As String = Nothing
        For Each entry As ValidationControl In list
            ' City holds "Leeds" and is passed over, so surname is the first empty entry and the
            ' loop stops before reaching phone.
            If entry.Validate AndAlso entry.ControlObj.Text = "" Then
                message = entry.ErrorMessage
                Exit For
            End If
        Next
        Assert.Equal("Please enter Surname", message)
        ' Index 2 is phone, the third entry added, whose own message replaces the "Please enter"
        ' default.
        Assert.Equal("A phone number is needed", list(2).ErrorMessage)
    End Sub

    <Fact>
    Public Sub AddWithoutDisplayNameUsesTheControlName()
        Dim list As New ValidationControlCollection
        list.Add(surname)
        Assert.Equal("txtSurname", list(0).DisplayName)
        Assert.Equal("Please enter txtSurname", list(0).ErrorMessage)
    End Sub

    <Fact>
    Public Sub NothingIsIgnored()
        Dim list As New ValidationControlCollection
        list.Add(Nothing)
        list.Add(Nothing, "Surname")
        list.Add(Nothing, "Surname", "message")
        list.Add(CType(Nothing, ValidationControl))
        list.Remove(Nothing)
        Assert.Equal(0, list.Count)
        ' A Nothing key gives Nothing here, whereas an unknown control gives a fresh entry.
        Assert.Null(list.Item(CObj(Nothing)))
    End Sub

    <Fact>
    Public Sub ItemFindsTheControlByNameIgnoringCase()
        Dim list As New ValidationControlCollection
        list.Add(city, "City")
        list.Add(surname, "Surname")
        ' A Label of another type but with the same name still finds surname's entry, so lookup
        ' compares names and not references.
        Dim sameName As New Label With {.Name = "TXTSURNAME"}
        Assert.Same(surname, list.Item(CObj(sameName)).ControlObj)
        Assert.Equal(1, list.GetIndex("txtsurname"))
        Assert.Equal(-1, list.GetIndex("txtPhone"))
    End Sub

    <Fact>
    Public Sub UnknownControlGivesANewEntryThatIsNotAdded()
        Dim list As New ValidationControlCollection
        list.Add(city, "City")
        Dim entry As ValidationControl = list.Item(CObj(phone))
        Assert.Null(entry.ControlObj)
        Assert.True(entry.Validate)
        ' Assigning to an unknown control's slot leaves Count at 1, so setting an item never adds
        ' one.
        list.Item(CObj(phone)) = New ValidationControl
        Assert.Equal(1, list.Count)
    End Sub

    <Fact>
    Public Sub RemoveTakesOnlyTheFirstMatch()
        Dim list As New ValidationControlCollection
        list.Add(surname, "first")
        list.Add(city, "City")
        list.Add(surname, "second")
        list.Remove(phone)
        Assert.Equal(3, list.Count)
        ' Only the earlier "first" entry goes, leaving city and "second", the latter now found at
        ' index 1.
        list.Remove(surname)
        Assert.Equal(2, list.Count)
        Assert.Equal("second", list(list.GetIndex("txtSurname")).DisplayName)
    End Sub

End Class
