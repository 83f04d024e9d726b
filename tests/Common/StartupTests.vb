''' <summary>Start-up and the Common jobs that rest on it.</summary>
Public Class StartupTests

    Friend Shared Sub StartApp()
        Dim units As New cUnits()
        units.Length = cUnits.eLength.Inch
        units.Force = cUnits.eForce.Kip
        xApp.InitializeApplication(units)
    End Sub

    <Fact>
    Public Sub InitializeApplicationLeavesUsableAppAndFormatsLengths()
        StartApp()
        Assert.True(xApp.IsInitialized)
        Assert.NotNull(xApp.App)
        Assert.NotNull(xApp.App.UndoList)
        Assert.Equal("12.5 in", xApp.FormatValue(12.5, eDataTypes.Length, True))
    End Sub

End Class
