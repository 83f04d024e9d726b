''' <summary>Greek names, sequence numbers, decimal marks, enum descriptions and colour text.</summary>
Public Class TextTests

    Public Enum Shapes
        <System.ComponentModel.Description("Wide Flange")> WideFlange
        Angle
    End Enum

    <Fact>
    Public Sub TextHelpersConvertAndKeepUnknownInput()
        ' ToGreekCharacter turns a named entity into its Greek letter, lower case for "&gamma;"
        ' and upper case for "&Omega;"; text it does not recognise, such as "&foo;", is returned
        ' unchanged.
        Assert.Equal(ChrW(&H3B3), xApp.ToGreekCharacter("&gamma;"))
        Assert.Equal(ChrW(&H3A9), xApp.ToGreekCharacter("&Omega;"))
        Assert.Equal("&foo;", xApp.ToGreekCharacter("&foo;"))
        ' With 250 as the third argument the number is padded to three digits, so 7 becomes "007";
        ' with 5 it is not padded.
        Assert.Equal("P007", xApp.FormatSeqNumber("P", 7, 250))
        Assert.Equal("P7", xApp.FormatSeqNumber("P", 7, 5))
        ' The expected text is built from the current culture's decimal mark, and the input uses
        ' the other mark, so the call has to swap it under any regional setting.
        Dim dec As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator
        Assert.Equal("2" & dec & "5", xApp.CorrectForRegionalDecimal(If(dec = ".", "2,5", "2.5")))
        ' Empty input comes back empty.
        Assert.Equal("", xApp.CorrectForRegionalDecimal(""))

        ' The Description attribute text is returned when the member has one; otherwise the member
        ' name is returned.
        Assert.Equal("Wide Flange", xApp.GetEnumDescription(Shapes.WideFlange))
        Assert.Equal("Angle", xApp.GetEnumDescription(Shapes.Angle))
        Dim v As System.Enum = Shapes.Angle
        ' Matching ignores case and surrounding spaces, and the matched member is written back
        ' into v.
        Assert.True(xApp.SetEnumFromDescription(v, " wide flange "))
        Assert.Equal(Shapes.WideFlange, CType(v, Shapes))
        Assert.False(xApp.SetEnumFromDescription(v, "Angle"))      ' no description to match
        ' A failed match returns False and leaves v as it was.
        Assert.Equal(Shapes.WideFlange, CType(v, Shapes))
    End Sub

    <Fact>
    Public Sub ColoursRoundTripThroughText()
        Dim c As Color = Color.FromArgb(5, 128, 255)
        Assert.Equal("R005G128B255", xApp.ColorRGBToStr(c))
        Assert.Equal(c.ToArgb(), xApp.StringRGBToColor(xApp.ColorRGBToStr(c)).ToArgb())
        Dim c2 As Color = Color.FromArgb(100, 1, 2, 3)
        Assert.Equal("A100R001G002B003", xApp.ColorARGBToStr(c2))
        Assert.Equal(c2.ToArgb(), xApp.StringRGBToColor(xApp.ColorARGBToStr(c2)).ToArgb())
        Assert.Equal(Color.Black.ToArgb(), xApp.StringRGBToColor("").ToArgb())
        Assert.Equal(Color.Black.ToArgb(), xApp.StringRGBToColor("R300G000B000").ToArgb())
        Assert.Equal(Color.FromArgb(230, 230, 230).ToArgb(), xApp.InvertColor(Color.FromArgb(10, 20, 5)).ToArgb())
        Assert.Equal(Color.FromArgb(245, 235, 50).ToArgb(), xApp.InvertColor(Color.FromArgb(10, 20, 205)).ToArgb())
    End Sub

End Class
