''' <summary>Units, formatting and unit factors on the kip-inch database of StartApp.</summary>
Public Class UnitsTests

    <Fact>
    Public Sub UnitsComboChangesPresentUnitsAndDisplayConversions()
        StartupTests.StartApp()
        Dim combo As New ComboBox()
        ' The handler is what copies a combo selection into xApp.PresentUnits; SetUnitsBoxOld
        ' fills the 16 unit pairs and selects the present kip-inch pair.
        AddHandler combo.SelectedIndexChanged, AddressOf xApp.HandleUnitsCombo_SelectedIndexChanged
        xApp.WorkUnits.SetUnitsBoxOld(combo)
        Assert.Equal(16, combo.Items.Count)
        Assert.Equal("Kip-in", combo.SelectedItem)

        ' Standalone is on only inside the Try, and the Finally turns it off again so later tests
        ' see the default.
        xApp.Standalone = True
        Try
            combo.SelectedIndex = 8                 ' "N-mm", legacy code 9
            Assert.Equal(cUnits.eLength.kmm, xApp.PresentUnits.Length)
            Assert.Equal(cUnits.eForce.kN, xApp.PresentUnits.Force)
            Assert.Equal(9, xApp.WorkUnits.GetOldUnitsIndex(xApp.PresentUnits))
            ' The database holds inches, so 1.0 is shown as 25.4 mm; True appends the unit label.
            Assert.Equal("25.4 mm", xApp.FormatValue(1.0, eDataTypes.Length, True))
            Assert.Equal("mm", xApp.UnitLabel(eDataTypes.Length))
            ' True as the second argument puts the label in brackets.
            Assert.Equal("(N)", xApp.UnitLabel(eDataTypes.Force, True))
            ' 2 in × 25.4 = 50.8 mm, and FromDisplayToDB turns "50.8" back into 2.
            Assert.Equal(50.8, xApp.FromDBToDisplay(2.0, eDataTypes.Length), 9)
            Assert.Equal(2.0, xApp.FromDisplayToDB("50.8", eDataTypes.Length), 9)
            ' Text that does not parse converts to 0.
            Assert.Equal(0.0, xApp.FromDisplayToDB("abc", eDataTypes.Length))
        Finally
            ' Setting the index again fires the handler and restores kip-inch units, as the
            ' asserts after the block check.
            combo.SelectedIndex = 2                 ' back to "Kip-in"
            xApp.Standalone = False
        End Try
        Assert.Equal(cUnits.eLength.kIn, xApp.PresentUnits.Length)
        Assert.Equal("12.5 in", xApp.FormatValue(12.5, eDataTypes.Length, True))

        ' a code outside 1 to 16 leaves the units alone; an unlisted force pairs with the metric kN code
        Dim u As New cUnits(xApp.PresentUnits)
        ' u still maps to code 3 afterwards, the same kip-inch code it had before.
        xApp.WorkUnits.GetNewUnitsfromOld(u, 0)
        Assert.Equal(3, xApp.WorkUnits.GetOldUnitsIndex(u))
        u.Length = cUnits.eLength.kcm
        u.Force = cUnits.eForce.klb
        Assert.Equal(13, xApp.WorkUnits.GetOldUnitsIndex(u))
    End Sub

    <Fact>
    Public Sub FactorsAndUSConversionsUsePowersOfLength()
        StartupTests.StartApp()
        ' The factor converts one of the given unit into database inches: 1 mm = 1/25.4 in and 1
        ' ft = 12 in. Both a unit name and an eLength value are accepted.
        Assert.Equal(1 / 25.4, xApp.LengthFactorUnitToDB("mm"), 12)
        Assert.Equal(12.0, xApp.LengthFactorUnitToDB(cUnits.eLength.ft), 9)
        Assert.Equal(25.0, xApp.LengthFactorUnitToDBApprox("in") * 25.0, 9)
        ' Database force is kips, so 1 lb = 0.001 kip.
        Assert.Equal(0.001, xApp.ForceFactorUnitToDB(cUnits.eForce.klb), 12)
        ' 1 kN/mm2 is 145.04 ksi; 1 psi is 0.001 ksi
        Assert.Equal(145.038, xApp.StressFactorUnitToDB(cUnits.eForce.kkN, cUnits.eLength.kmm), 3)
        ' The stress factor is the force factor divided by the length factor squared, so 1 lb/in²
        ' gives 0.001 ksi.
        Assert.Equal(0.001, xApp.StressFactorUnitToDB(cUnits.eForce.klb, cUnits.eLength.kIn), 12)
        Assert.Equal(1000.0, xApp.StressFactorUnitToDB(), 9)

        ' CalculateUnitsFactors sets the factors that UCFL and the US conversions read, so it runs
        ' first; under kip-inch the length factor is 1.
        xApp.WorkUnits.CalculateUnitsFactors()
        Assert.Equal(1.0, xApp.UCFL())
        ' With a length factor of 1, the cube for section modulus and the fourth power for inertia
        ' leave 2 unchanged, and time takes no length factor.
        Assert.Equal(2.0, xApp.FromUSToDB(2.0, eDataTypes.SectionModulus), 9)
        Assert.Equal(2.0, xApp.FromUSToDB(2.0, eDataTypes.MomentOfInertia), 9)
        Assert.Equal(2.0, xApp.FromDBToUS(2.0, eDataTypes.SectionModulus), 9)
        Assert.Equal(2.0, xApp.FromDBToUS(2.0, eDataTypes.MomentOfInertia), 9)
        Assert.Equal(3.0, xApp.FromDBToUS(3.0, eDataTypes.Time))

        ' AutoFormatValue rounds to three decimals here and shows a tiny value next to zero as "0"
        ' instead of in exponent form.
        Assert.Equal("3.142", xApp.AutoFormatValue(3.14159))
        Assert.Equal("0", xApp.AutoFormatValue(-3.0E-17))
        ' DblToStr rounds to the given number of decimals.
        Assert.Equal("1.23", xApp.DblToStr(1.23456, 2))
    End Sub

End Class
