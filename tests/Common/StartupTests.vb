''' <summary>Start-up and the Common jobs that rest on it.</summary>
Public Class StartupTests

    ''' <summary>
    ''' Each test calls this first, giving an inch and kip start-up.
    ''' </summary>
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
        Assert.NotNull(xApp.WorkUnits)
        ' Present, design code and database units are all expected in kIn and kkip.
        Assert.Equal(cUnits.eLength.kIn, xApp.PresentUnits.Length)
        Assert.Equal(cUnits.eForce.kkip, xApp.DesignCodeUnits.Force)
        Assert.Equal(cUnits.eLength.kIn, xApp.DatabaseUnits.Length)

        ' a later call keeps the object model and its units, and renews App and WorkUnits
        Dim firstApp As cApp = xApp.App, firstWork As cWorkUnitsZENLELIX = xApp.WorkUnits
        Dim mm As New cUnits()
        mm.Length = cUnits.eLength.kmm
        ' The millimetre call leaves present and design units in kIn but renews App and WorkUnits.
        xApp.InitializeApplication(mm)
        Assert.Equal(cUnits.eLength.kIn, xApp.PresentUnits.Length)
        Assert.Equal(cUnits.eLength.kIn, xApp.DesignCodeUnits.Length)
        Assert.NotSame(firstApp, xApp.App)
        Assert.NotSame(firstWork, xApp.WorkUnits)
        ' Restores inch and kip units for the tests that follow.
        StartApp()
    End Sub

End Class
