''' <summary>Tolerant comparisons, angles, rounding, 1-based lists and equations.</summary>
Public Class MathsTests

    <Fact>
    Public Sub ComparisonsAnglesAndRounding()
        StartupTests.StartApp()
        ' A negative tolerance makes even identical values compare unequal.
        Assert.True(xApp.IsEqual(1.0, 1.005))              ' within PointMerge (0.01 in)
        Assert.False(xApp.IsEqual(1.0, 1.02))
        Assert.False(xApp.IsEqual(1.0, 1.0, -0.1))
        Assert.True(xApp.IsLess(1.0, 2.0))
        Assert.False(xApp.IsGreater(1.0, 2.0))
        Assert.False(xApp.IsEven(-3))
        ' Angles fall in 0 to 2π: (-1,1) gives 3π/4, (0,-2) gives 3π/2, and a zero vector gives 0.
        Assert.Equal(3 * Math.PI / 4, xApp.CalculateAngle2D(-1.0, 1.0), 12)
        Assert.Equal(3 * Math.PI / 2, xApp.CalculateAngle2D(0.0, -2.0), 12)
        Assert.Equal(0.0, xApp.CalculateAngle2D(0.0, 0.0))
        ' Atn3(-1, 0) gives the same 3π/2 as the (0, -2) vector above, so its arguments come in
        ' the other order.
        Assert.Equal(3 * Math.PI / 2, xApp.Atn3(-1.0, 0.0), 12)
        Assert.Equal(Math.PI, xApp.DegToRad(180.0), 12)
        ' SnapToDivision rounds to the nearest multiple: 7.3/2 = 3.65 goes to 4, giving 8, and
        ' 6.9/2 = 3.45 goes to 3, giving 6.
        Assert.Equal(8.0, xApp.SnapToDivision(7.3, 2.0))
        Assert.Equal(6.0, xApp.SnapToDivision(6.9, 2.0))
        ' HigherRound keeps two significant figures, with halves going up: 1250 becomes 1300 and
        ' 1234 becomes 1200.
        Assert.Equal(1300.0, xApp.HigherRound(1250.0, 2.0))
        Assert.Equal(1200.0, xApp.HigherRound(1234.0, 2.0))
        ' Linear interpolation: 5 + (25-5)·4/10 = 13. The limited form clamps to 25 above x = 10
        ' and to 5 below x = 0.
        Assert.Equal(13.0, xApp.Interpolate(0.0, 10.0, 5.0, 25.0, 4.0))
        Assert.Equal(25.0, xApp.InterpolateWithLimit(0.0, 10.0, 5.0, 25.0, 12.0))
        Assert.Equal(5.0, xApp.InterpolateWithLimit(0.0, 10.0, 5.0, 25.0, -1.0))
    End Sub

    <Fact>
    Public Sub OneBasedListsRoundTrip()
        StartupTests.StartApp()
        ' Results are 1-based with a 0 placeholder; a space separates items, a slash gives an
        ' inclusive range (3/6 gives 3,4,5,6), and a minus leaves only the placeholder.
        Assert.Equal(New Integer() {0, 1, 3, 4, 5, 6}, xApp.ParseListToArray("1 3/6"))
        Assert.Equal(New Integer() {0, 1, 2, 3, 5}, xApp.ParseListToArray("1/3,5"))      ' a comma ends the range
        Assert.Equal(New Integer() {0}, xApp.ParseListToArray("1 -3"))       ' rejected character
        ' Four equal steps from 0 to 10 give five values 2.5 apart.
        Assert.Equal(New Double() {0, 0, 2.5, 5, 7.5, 10}, xApp.GenerateRegularInterval(0, 10, 4))
        ' The second array's items from index 1 onward are appended to the first.
        Assert.Equal(New Double() {0, 1, 2, 3}, xApp.AddArrays(New Double() {0, 1, 2}, New Double() {0, 3}))
        ' 1.005 is within tolerance of 1, so it is dropped.
        Assert.Equal(New Double() {0, 1, 2}, xApp.RemoveDuplicatesFromArray(New Double() {0, 1, 1.005, 2}))
        Assert.Equal(New Double() {0, 5}, xApp.RemoveDuplicatesFromArray(New Double() {0, 5}))     ' one item
        ' Parsing fills from index 1, ConvertArrayToList skips index 0, and an empty string gives
        ' only the placeholder.
        Dim ar() As Double = xApp.GetDblArrayFromList("1.5,2,3", ",")
        Assert.Equal(New Double() {0, 1.5, 2, 3}, ar)
        Assert.Equal("1.5,2,3", xApp.ConvertArrayToList(ar, ","))
        Assert.Equal(New Double() {0}, xApp.GetDblArrayFromList("", ","))
    End Sub

    <Fact>
    Public Sub EquationsGiveTheirValues()
        StartupTests.StartApp()
        Dim lhs As String = Nothing, rhs As String = Nothing
        ' The line is split at the separator and both sides are trimmed; with no separator,
        ' everything goes to lhs and rhs is empty.
        xApp.ParseTextLine(" F1 = 20*3 ", "=", lhs, rhs)
        Assert.Equal("F1", lhs)
        Assert.Equal("20*3", rhs)
        xApp.ParseTextLine("abc", "=", lhs, rhs)
        Assert.Equal("abc", lhs)
        Assert.Equal("", rhs)

        Dim exp As String = Nothing, index As Integer
        ' The index comes from the digits after the left side's letter.
        xApp.ExpresionAndIndexFromEquation("F12 = X1*2 + (3+1)*B2", exp, index)
        Assert.Equal(12, index)
        Assert.Equal("X1*2 + (3+1)*B2", exp)

        Dim B() As Double = {0, 0, 10}, H() As Double = {0}, X() As Double = {0, 5}, Y() As Double = {0}
        ' Variables take letter and index: X1 = 5 and B2 = 10, so 5·2 + 4·10 = 50. Multiplication
        ' binds before addition, and an unbalanced bracket yields 0.
        Assert.Equal(50.0, xApp.ConvertExpressionToValue(B, H, X, Y, exp))
        Assert.Equal(7.0, xApp.ConvertExpressionToValue(B, H, X, Y, "1+2*3"))
        Assert.Equal(0.0, xApp.ConvertExpressionToValue(B, H, X, Y, "2)+1"))   ' unbalanced bracket
    End Sub

    ''' <summary>A variable's negative value keeps its sign before and after an operator.</summary>
    <Fact>
    Public Sub ExpressionsWithANegativeVariable()
        StartupTests.StartApp()
        Dim B() As Double = {0}, H() As Double = {0}, X() As Double = {0, 3.5, -2}, Y() As Double = {0}
        ' With X2 = -2: -6+10 = 4, 10-2 = 8, 3.5+2 = 5.5, and 10+6 = 16.
        Assert.Equal(4.0, xApp.ConvertExpressionToValue(B, H, X, Y, "X2*3+10"))
        Assert.Equal(8.0, xApp.ConvertExpressionToValue(B, H, X, Y, "10+X2"))
        Assert.Equal(5.5, xApp.ConvertExpressionToValue(B, H, X, Y, "X1-X2"))
        Assert.Equal(16.0, xApp.ConvertExpressionToValue(B, H, X, Y, "10-(X2*3)"))
        ' A two-digit index reads both digits.
        Dim X12(12) As Double
        ' X2 is set to 1, so a result of 7 shows that X12 was read, not X1 followed by a digit.
        X12(12) = 7 : X12(2) = 1
        Assert.Equal(7.0, xApp.ConvertExpressionToValue(B, H, X12, Y, "X12"))
    End Sub

End Class
