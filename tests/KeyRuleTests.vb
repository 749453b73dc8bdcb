Imports ControlsWithValidation

''' <summary>
''' The key rules that TextBoxWithValidationSimple and TextBoxWithValidation both apply.
''' </summary>
Public Class KeyRuleTests

    ''' <summary>
    ''' Activator builds either class by its Type, so each Theory runs once for each box.
    ''' </summary>
    Private Shared Function NewBox(ByVal kind As Type) As TextBoxBase
        Return CType(Activator.CreateInstance(kind), TextBoxBase)
    End Function

    <Theory>
    <InlineData(GetType(TextBoxWithValidationSimple))>
    <InlineData(GetType(TextBoxWithValidation))>
    Public Sub NumericBoxTakesANumberAndNothingElse(ByVal kind As Type)
        ' Declared as Object, so IsNumeric, Text and the other members are reached by late binding
        ' on either class.
        Dim box As Object = NewBox(kind)
        box.IsNumeric = True
        ' "-12a.5.-x" gives "-12.5": the letters, the second point and a minus after the start are
        ' refused.
        TypeIn(box, "-12a.5.-x")
        Assert.Equal("-12.5", box.Text)
    End Sub

    <Theory>
    <InlineData(GetType(TextBoxWithValidationSimple))>
    <InlineData(GetType(TextBoxWithValidation))>
    Public Sub MinusOnlyAtTheStartAndOnlyOnce(ByVal kind As Type)
        Dim box As Object = NewBox(kind)
        box.IsNumeric = True
        TypeIn(box, "5-")
        Assert.Equal("5", box.Text)
        box.SelectionStart = 0
        ' At caret 0, a minus is taken while the text has none. Once the text starts with "-",
        ' another one is refused.
        Assert.False(Press(box, "-"c))
        box.Text = "-5"
        box.SelectionStart = 0
        Assert.True(Press(box, "-"c))
    End Sub

    <Theory>
    <InlineData(GetType(TextBoxWithValidationSimple))>
    <InlineData(GetType(TextBoxWithValidation))>
    Public Sub IntegerBoxRefusesThePoint(ByVal kind As Type)
        Dim box As Object = NewBox(kind)
        ' IsInteger allows the minus and digits but refuses the point and letters. Adding
        ' IsNumeric still leaves the point refused, so "3.4" gives "34".
        box.IsInteger = True
        TypeIn(box, "-1.2a")
        Assert.Equal("-12", box.Text)
        box.Text = ""
        box.IsNumeric = True
        TypeIn(box, "3.4")
        Assert.Equal("34", box.Text)
    End Sub

    <Theory>
    <InlineData(GetType(TextBoxWithValidationSimple))>
    <InlineData(GetType(TextBoxWithValidation))>
    Public Sub YesNoBoxTogglesOnAnyKeyButBackspace(ByVal kind As Type)
        Dim box As Object = NewBox(kind)
        box.IsBoolean = True
        ' From empty, any key toggles to Yes and the next to No. Backspace passes through
        ' unhandled, and a blocked code is refused without toggling.
        Assert.True(Press(box, "x"c))
        Assert.Equal("Yes", box.Text)
        Assert.True(box.BooleanValue)
        Assert.True(Press(box, "1"c))
        Assert.Equal("No", box.Text)
        Assert.False(box.BooleanValue)
        Assert.False(Press(box, ChrW(8)))
        Assert.Equal("No", box.Text)
        ' A blocked code is refused and does not toggle either.
        Assert.True(Press(box, "!"c))
        Assert.Equal("No", box.Text)
    End Sub

    <Theory>
    <InlineData(GetType(TextBoxWithValidationSimple))>
    <InlineData(GetType(TextBoxWithValidation))>
    Public Sub BlockedCodesAreRefusedUnlessValidationIsOff(ByVal kind As Type)
        Dim box As Object = NewBox(kind)
        ' Each listed punctuation mark and code 26 must be refused, and the message names the
        ' failing code.
        For Each key As Char In "!""#%&'*+,/<=>?[\]^{|}~" & ChrW(26)
            Assert.True(Press(box, key), "code " & AscW(key))
        Next
        ' With no type flag, letters, digits, space and the other characters here are all
        ' accepted.
        TypeIn(box, "Ab 1-(@.$")
        Assert.Equal("Ab 1-(@.$", box.Text)
        ' DoNotValidate overrides both the blocked codes and IsNumeric.
        box.DoNotValidate = True
        box.IsNumeric = True
        Assert.False(Press(box, "!"c))
        Assert.False(Press(box, "a"c))
    End Sub

    <Fact>
    Public Sub EnterPassesTheSimpleBoxWithoutToggling()
        ' Enter is not handled by the simple box and leaves "No" as it was.
        Dim box As New TextBoxWithValidationSimple With {.IsBoolean = True, .Text = "No"}
        Assert.False(Press(box, ChrW(13)))
        Assert.Equal("No", box.Text)
    End Sub

End Class
