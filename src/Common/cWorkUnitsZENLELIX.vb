' Keeps the unit tables and conversion factors for a model and formats values for display. A
' sixteen-entry table of legacy force-length unit pairs is translated to and from unit objects by
' GetOldUnitsIndex and GetNewUnitsfromOld, and SetUnitsBoxOld uses the first of these to preselect
' a combo box. CalculateUnitsFactors must run before ConvertFromDBToUS or ConvertFromUSToDB,
' because those read the ToDb fields it fills, and those fields are zero until then. Display
' formatting and the display/database conversions map the caller's eDataTypes through Get_eType
' before handing the value to cDisplayUnit.
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.ZENLELIXCommon.cUnits.eLength
Imports ZENLELIX.ZENLELIXCommon.cUnits.eForce
Imports ZENLELIX.ZENLELIXCommon.cUnits.eTemperature

Namespace Common
<ZENLELIX.ZENLELIXCommon.cClassIDAttribute("ef7dd8ac-6f5a-4a22-a858-16c1b8f7af3e")> _
Public Class cWorkUnitsZENLELIX

    ''' <summary>
    ''' Highest legacy index. The name tables are sized to it, so valid indices run 0 to 16, and
    ''' slot 0 stays empty because every table here starts at 1.
    ''' </summary>
    Friend Const MAXOLDUNITS As Short = 16

    ''' <summary>
    ''' These ratios are filled by CalculateUnitsFactors from the design-code units over the
    ''' database units, and they stay zero until that method runs.
    ''' </summary>
    Friend ANI As Double
    Friend ANP As Double
    Friend ANF As Double
    Friend ANM As Double

    ''' <summary>
    ''' Parallel tables indexed 1 to 16: entry n of OldUnitsNames is the combined label whose force
    ''' and length parts sit at entry n of ForceUnitName and LengthUnitName.
    ''' </summary>
    Friend OldUnitsNames(MAXOLDUNITS) As String
    Friend ForceUnitName(MAXOLDUNITS) As String
    Friend LengthUnitName(MAXOLDUNITS) As String
    Friend TemplateLengths(6) As Integer

    Friend DBUnitless As String
    Friend DBAngles As String
    Friend DBTextField As String
    Friend DBTextIn As String
    Friend DBFrequency As String
    Friend DBSec As String

    Friend GettingUnitsOnly As Boolean
    ''' <summary>
    ''' Multipliers from the values handled by ConvertFromUSToDB into database units, derived in
    ''' CalculateUnitsFactors from the database length and force factors; they are zero until then.
    ''' </summary>
    Friend ToDbL As Double
    Friend ToDbA As Double
    Friend ToDbF As Double
    Friend ToDbS As Double
    Friend ToDbM As Double

    ''' <summary>
    ''' Only the label tables and template lengths are filled here, so CalculateUnitsFactors must
    ''' still be called before any ToDb field or ratio is used.
    ''' </summary>
    Public Sub New()
        Call InitializeUnits()
        Call InitializeTemplateLengths()
    End Sub


    Friend Sub InitializeUnits()

        ' This index order is what GetOldUnitsIndex returns, what GetNewUnitsfromOld accepts and
        ' what SetUnitsBoxOld relies on for combo positions, so reordering entries breaks all
        ' three.
        OldUnitsNames(1) = "lb-in"
        OldUnitsNames(2) = "lb-ft"
        OldUnitsNames(3) = "Kip-in"
        OldUnitsNames(4) = "Kip-ft"
        OldUnitsNames(5) = "KN-mm"
        OldUnitsNames(6) = "KN-m"
        OldUnitsNames(7) = "Kgf-mm"
        OldUnitsNames(8) = "Kgf-m"
        OldUnitsNames(9) = "N-mm"
        OldUnitsNames(10) = "N-m"
        OldUnitsNames(11) = "Ton-mm"
        OldUnitsNames(12) = "Ton-m"
        OldUnitsNames(13) = "KN-cm"
        OldUnitsNames(14) = "Kgf-cm"
        OldUnitsNames(15) = "N-cm"
        OldUnitsNames(16) = "Ton-cm"

        ' Force half of each legacy pair; for example index 14 gives Kgf here and cm in
        ' LengthUnitName, which together match Kgf-cm.
        ForceUnitName(1) = "LB"
        ForceUnitName(2) = "LB"
        ForceUnitName(3) = "Kip"
        ForceUnitName(4) = "Kip"
        ForceUnitName(5) = "KN"
        ForceUnitName(6) = "KN"
        ForceUnitName(7) = "Kgf"
        ForceUnitName(8) = "Kgf"
        ForceUnitName(9) = "N"
        ForceUnitName(10) = "N"
        ForceUnitName(11) = "Ton"
        ForceUnitName(12) = "Ton"
        ForceUnitName(13) = "KN"
        ForceUnitName(14) = "Kgf"
        ForceUnitName(15) = "N"
        ForceUnitName(16) = "Ton"

        LengthUnitName(1) = "IN"
        LengthUnitName(2) = "FT"
        LengthUnitName(3) = "IN"
        LengthUnitName(4) = "FT"
        LengthUnitName(5) = "mm"
        LengthUnitName(6) = "m"
        LengthUnitName(7) = "mm"
        LengthUnitName(8) = "m"
        LengthUnitName(9) = "mm"
        LengthUnitName(10) = "m"
        LengthUnitName(11) = "mm"
        LengthUnitName(12) = "m"
        LengthUnitName(13) = "cm"
        LengthUnitName(14) = "cm"
        LengthUnitName(15) = "cm"
        LengthUnitName(16) = "cm"

        DBUnitless = "Unitless"
        DBAngles = "Degrees"
        DBTextIn = "Text"
        DBFrequency = "Cyc/sec"
        DBSec = "Sec"

        Call InitializeTemplateLengths()

    End Sub

    Friend Sub InitializeTemplateLengths()

        TemplateLengths(1) = 48
        TemplateLengths(2) = 4
        TemplateLengths(3) = 1000000
        TemplateLengths(4) = 1000
        TemplateLengths(5) = 100
        TemplateLengths(6) = 1

    End Sub


    Public Sub CalculateUnitsFactors()

        Dim a As Double
        Dim L As Double
        Dim F As Double
        Dim T As Double

        ' In standalone runs the present units are reset to the analysis display defaults before
        ' the factors are computed.
        If xApp.Standalone Then
            ZENLELIX.ZENLELIXCommon.cDisplayUnit.UpdateCurrentUnitsToDefaults( _
                    ZENLELIX.ZENLELIXCommon.cDisplayUnit.eDefaultUnitsSetType.kDefaultDisplayUnitsForAnalysis, _
                    xApp.PresentUnits.Length, _
                    xApp.PresentUnits.Force, _
                    xApp.PresentUnits.Temperature)
        End If

        'NOTE: Must get the length factor for DB so that UNITS get set correctly in templates
        ANI = ZENLELIX.ZENLELIXCommon.cUnits.Factor.Length(xApp.DesignCodeUnits.Length) _
            / ZENLELIX.ZENLELIXCommon.cUnits.Factor.Length(CType(ZENLELIX.ZENLELIXCommon.xApplication.ObjectModel, ZENLELIX.ZENLELIXCommon.cModel).DatabaseUnits.Length)
        ANP = ZENLELIX.ZENLELIXCommon.cUnits.Factor.Force(xApp.DesignCodeUnits.Force) _
            / ZENLELIX.ZENLELIXCommon.cUnits.Factor.Force(CType(ZENLELIX.ZENLELIXCommon.xApplication.ObjectModel, ZENLELIX.ZENLELIXCommon.cModel).DatabaseUnits.Force)
        ' Dividing by ANI squared turns the plain force ratio into a force-per-area ratio; for
        ' example a force ratio of 1000 and an ANI of 10 give an ANP of 10.
        ANP = ANP / (ANI * ANI)
        ANF = ZENLELIX.ZENLELIXCommon.cUnits.Factor.Force(xApp.DesignCodeUnits.Force) _
            / ZENLELIX.ZENLELIXCommon.cUnits.Factor.Force(CType(ZENLELIX.ZENLELIXCommon.xApplication.ObjectModel, ZENLELIX.ZENLELIXCommon.cModel).DatabaseUnits.Force)

        ' The moment ratio is the force ratio times the length ratio; for example an ANF of 2 and
        ' an ANI of 3 give an ANM of 6.
        ANM = ANF * ANI

        ' These are factors of the database units alone, used for the ToDb multipliers below.
        L = ZENLELIX.ZENLELIXCommon.cUnits.Factor.Length(CType(ZENLELIX.ZENLELIXCommon.xApplication.ObjectModel, ZENLELIX.ZENLELIXCommon.cModel).DatabaseUnits.Length)
        F = ZENLELIX.ZENLELIXCommon.cUnits.Factor.Force(CType(ZENLELIX.ZENLELIXCommon.xApplication.ObjectModel, ZENLELIX.ZENLELIXCommon.cModel).DatabaseUnits.Force)
        T = ZENLELIX.ZENLELIXCommon.cUnits.Factor.Temperature(CType(ZENLELIX.ZENLELIXCommon.xApplication.ObjectModel, ZENLELIX.ZENLELIXCommon.cModel).DatabaseUnits.Temperature)
        a = ZENLELIX.ZENLELIXCommon.cUnits.Factor.TemplateLengths(CType(ZENLELIX.ZENLELIXCommon.xApplication.ObjectModel, ZENLELIX.ZENLELIXCommon.cModel).DatabaseUnits.Length)

        ' Area scales by length squared, force by F times 1000, stress by force over area and
        ' moment by force times length; for example an L of 2 and an F of 3 give ToDbA 4, ToDbF
        ' 3000, ToDbS 750 and ToDbM 6000.
        ToDbL = L
        ToDbA = L * L
        ToDbF = F * 1000
        ToDbS = ToDbF / (L * L)
        ToDbM = ToDbF * L

    End Sub

    Public Sub SetUnitsBoxOld(ByRef UnitsBox As System.Windows.Forms.ComboBox)

        Dim n As Integer

        ' Items are added in index order, so combo position n-1 holds OldUnitsNames(n), which is
        ' why the selected index subtracts one.
        UnitsBox.Items.Clear()
        For n = 1 To MAXOLDUNITS
            UnitsBox.Items.Add(OldUnitsNames(n))
        Next
        UnitsBox.SelectedIndex = GetOldUnitsIndex(xApp.PresentUnits) - 1

    End Sub

    ''' <summary>
    ''' Picks the legacy index from length and force only, ignoring temperature. In each length
    ''' branch the final Else catches any force not tested, so inch or foot with any non-klb force
    ''' maps to the Kip entry, and the metric lengths fall back to their KN entry. A length matching
    ''' no branch keeps the default of 1. For example, kcm with kkgf returns 14.
    ''' </summary>
    Public Function GetOldUnitsIndex(ByRef CurrentUnits As ZENLELIX.ZENLELIXCommon.cUnits) As Integer

        Dim u As Integer

        u = 1
        If CurrentUnits.Length = ZENLELIX.ZENLELIXCommon.cUnits.eLength.kIn Then
            If CurrentUnits.Force = ZENLELIX.ZENLELIXCommon.cUnits.eForce.klb Then
                u = 1
            Else
                u = 3
            End If
        ElseIf CurrentUnits.Length = ZENLELIX.ZENLELIXCommon.cUnits.eLength.kFt Then
            If CurrentUnits.Force = ZENLELIX.ZENLELIXCommon.cUnits.eForce.klb Then
                u = 2
            Else
                u = 4
            End If
        ElseIf CurrentUnits.Length = ZENLELIX.ZENLELIXCommon.cUnits.eLength.kmm Then
            If CurrentUnits.Force = ZENLELIX.ZENLELIXCommon.cUnits.eForce.kN Then
                u = 9
            ElseIf CurrentUnits.Force = ZENLELIX.ZENLELIXCommon.cUnits.eForce.kkgf Then
                u = 7
            ElseIf CurrentUnits.Force = ZENLELIX.ZENLELIXCommon.cUnits.eForce.kton Then
                u = 11
            Else
                u = 5
            End If
        ElseIf CurrentUnits.Length = ZENLELIX.ZENLELIXCommon.cUnits.eLength.km Then
            If CurrentUnits.Force = ZENLELIX.ZENLELIXCommon.cUnits.eForce.kN Then
                u = 10
            ElseIf CurrentUnits.Force = ZENLELIX.ZENLELIXCommon.cUnits.eForce.kkgf Then
                u = 8
            ElseIf CurrentUnits.Force = ZENLELIX.ZENLELIXCommon.cUnits.eForce.kton Then
                u = 12
            Else
                u = 6
            End If
        ElseIf CurrentUnits.Length = ZENLELIX.ZENLELIXCommon.cUnits.eLength.kcm Then
            If CurrentUnits.Force = ZENLELIX.ZENLELIXCommon.cUnits.eForce.kN Then
                u = 15
            ElseIf CurrentUnits.Force = ZENLELIX.ZENLELIXCommon.cUnits.eForce.kkgf Then
                u = 14
            ElseIf CurrentUnits.Force = ZENLELIX.ZENLELIXCommon.cUnits.eForce.kton Then
                u = 16
            Else
                u = 13
            End If
        End If

        GetOldUnitsIndex = u

    End Function

    ''' <summary>
    ''' Reverse of GetOldUnitsIndex for indices 1 to 16, so passing the result back to
    ''' GetOldUnitsIndex returns the same index. The US pairs 1 to 4 get kF and the metric pairs get
    ''' kC. Any other index leaves CurrentUnits unchanged.
    ''' </summary>
    Public Sub GetNewUnitsfromOld(ByRef CurrentUnits As ZENLELIX.ZENLELIXCommon.cUnits, ByVal oldunits As Long)

        With CurrentUnits
            Select Case oldunits
                Case 1 : .Length = kIn : .Force = klb : .Temperature = kF
                Case 2 : .Length = kFt : .Force = klb : .Temperature = kF
                Case 3 : .Length = kIn : .Force = kkip : .Temperature = kF
                Case 4 : .Length = kFt : .Force = kkip : .Temperature = kF
                Case 5 : .Length = kmm : .Force = kkN : .Temperature = kC
                Case 6 : .Length = km : .Force = kkN : .Temperature = kC
                Case 7 : .Length = kmm : .Force = kkgf : .Temperature = kC
                Case 8 : .Length = km : .Force = kkgf : .Temperature = kC
                Case 9 : .Length = kmm : .Force = kN : .Temperature = kC
                Case 10 : .Length = km : .Force = kN : .Temperature = kC
                Case 11 : .Length = kmm : .Force = kton : .Temperature = kC
                Case 12 : .Length = km : .Force = kton : .Temperature = kC

                Case 13 : .Length = kcm : .Force = kkN : .Temperature = kC
                Case 14 : .Length = kcm : .Force = kkgf : .Temperature = kC
                Case 15 : .Length = kcm : .Force = kN : .Temperature = kC
                Case 16 : .Length = kcm : .Force = kton : .Temperature = kC

            End Select
        End With

    End Sub
    ''' <summary>
    ''' GenNumber skips unit conversion and is only rounded. Every other type is mapped by
    ''' Get_eType, then converted and formatted by cDisplayUnit. ConvUnitAndFormat and FormatValue
    ''' repeat this body, and all three are Overridable.
    ''' </summary>
    Public Overridable Function ConvertUnitAndFormatNumber(ByVal inVal As Double, ByVal inItemType As eDataTypes) As String

        If (inItemType = eDataTypes.GenNumber) Then
            Return FormatGenNumber(inVal)
        Else
            Return ZENLELIX.ZENLELIXCommon.cDisplayUnit.GetDisplayValue(inVal, Get_eType(inItemType))
        End If

    End Function

    ''' <summary>
    ''' This overload uses the same routing but passes inShowUnits on to cDisplayUnit; GenNumber
    ''' values ignore that flag.
    ''' </summary>
    Public Overridable Function ConvertUnitAndFormatNumber(ByVal inVal As Double, ByVal inItemType As eDataTypes, ByVal inShowUnits As Boolean) As String
        If (inItemType = eDataTypes.GenNumber) Then
            Return FormatGenNumber(inVal)
        Else
            Return ZENLELIX.ZENLELIXCommon.cDisplayUnit.GetDisplayValue(inVal, Get_eType(inItemType), inShowUnits)
        End If

    End Function

    Public Overridable Function ConvUnitAndFormat(ByVal inVal As Double, ByVal inItemType As eDataTypes) As String

        If (inItemType = eDataTypes.GenNumber) Then
            Return FormatGenNumber(inVal)
        Else
            Return ZENLELIX.ZENLELIXCommon.cDisplayUnit.GetDisplayValue(inVal, Get_eType(inItemType))
        End If

    End Function

    Public Overridable Function FormatValue(ByVal inVal As Double, ByVal inItemType As eDataTypes) As String

        If (inItemType = eDataTypes.GenNumber) Then
            Return FormatGenNumber(inVal)
        Else
            Return ZENLELIX.ZENLELIXCommon.cDisplayUnit.GetDisplayValue(inVal, Get_eType(inItemType))
        End If

    End Function

    ''' <summary>
    ''' Keeps up to four decimals and drops trailing zeros, using the current culture's separator;
    ''' 3.14159 gives 3.1416 and 2.0 gives 2.
    ''' </summary>
    Private Function FormatGenNumber(ByVal inVal As Double) As String
        Return inVal.ToString("0.####")
    End Function

    Public Overridable Function FormatDrawingScale(ByVal inScaleFact As Double) As String
        Return ""
    End Function

    Public Overridable Function UnitLabel(ByVal inItemType As eDataTypes) As String
        ' Formats the value 1 with units and keeps the text after the single space, so "1 in"
        ' yields "in". Text with no space, or with more than one space, yields an empty string.
        ' The Try covers only the split, so an exception from GetDisplayValue still reaches the
        ' caller.
        Dim tempUnitLabel As String = ZENLELIX.ZENLELIXCommon.cDisplayUnit.GetDisplayValue(1.0, Get_eType(inItemType), True)
        Try
            Dim strArray() As String = tempUnitLabel.Split(" ")
            If strArray.Count() = 2 Then
                Return strArray(1)
            End If
        Catch ex As Exception
            ' eat the error here
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' An empty label still yields "()" when parentheses are requested.
    ''' </summary>
    Public Overridable Function UnitLabel(ByVal inItemType As eDataTypes, ByVal inShowParenthesis As Boolean) As String
        If inShowParenthesis Then
            Return "(" + UnitLabel(inItemType) + ")"
        End If
        Return UnitLabel(inItemType)
    End Function

    ''' <summary>
    ''' Maps the raw numeric database length code. Codes 1, 2, 4, 5 and 6 have entries, and 3 or any
    ''' other value falls back to Inch. DiplayLengthUnit applies the same table to the present
    ''' units.
    ''' </summary>
    Public ReadOnly Property DBLengthUnit() As eLengthUnitType
        Get
            Select Case (CType(ZENLELIX.ZENLELIXCommon.xApplication.ObjectModel, ZENLELIX.ZENLELIXCommon.cModel).DatabaseUnits.Length)
                Case 1
                    Return eLengthUnitType.Inch
                Case 2
                    Return eLengthUnitType.Foot
                Case 4
                    Return eLengthUnitType.Millimeter
                Case 5
                    Return eLengthUnitType.Centimeter
                Case 6
                    Return eLengthUnitType.Meter
                Case Else
                    Return eLengthUnitType.Inch
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Codes 1 to 6 map directly. With no Case Else, any other code makes the getter return the
    ''' default value of eForceUnitType.
    ''' </summary>
    Public ReadOnly Property DBForceUnit() As eForceUnitType
        Get
            Select Case (CType(ZENLELIX.ZENLELIXCommon.xApplication.ObjectModel, ZENLELIX.ZENLELIXCommon.cModel).DatabaseUnits.Force)
                Case 1
                    Return eForceUnitType.lb
                Case 2
                    Return eForceUnitType.kip
                Case 3
                    Return eForceUnitType.N
                Case 4
                    Return eForceUnitType.kN
                Case 5
                    Return eForceUnitType.kgf
                Case 6
                    Return eForceUnitType.tonf
            End Select
        End Get
    End Property

    Public ReadOnly Property DiplayLengthUnit() As eLengthUnitType
        Get
            Select Case (xApp.PresentUnits.Length)
                Case 1
                    Return eLengthUnitType.Inch
                Case 2
                    Return eLengthUnitType.Foot
                Case 4
                    Return eLengthUnitType.Millimeter
                Case 5
                    Return eLengthUnitType.Centimeter
                Case 6
                    Return eLengthUnitType.Meter
                Case Else
                    Return eLengthUnitType.Inch
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Every eDataTypes value not listed maps to Unitless, and GenNumber, AcceptableRatio,
    ''' NonDimensional and TimeScale do so explicitly. Several data types share one display type:
    ''' AreaPerLength, RebarSpacing, Section and Distance all become LENGTH, and Ordinate and Point
    ''' both become DRAWINGPOINT.
    ''' </summary>
    Private Function Get_eType(ByVal inType As eDataTypes) As ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType

        Dim ToType As ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType

        ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.Unitless

        Select Case (inType)

            Case eDataTypes.Acceleration
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.ACCEL

            Case eDataTypes.Area
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.AREA

            Case eDataTypes.AreaInchLoad
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.AREA

            Case eDataTypes.AreaPerLength
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.LENGTH

            Case eDataTypes.Seismic
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.ACCEL

            Case eDataTypes.TimeSmall
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.SMALL_SEC

            Case eDataTypes.ForceInchLoad
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.FORCExLENperLEN

            Case eDataTypes.InitStressInchLoad
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.FORCExLENperLEN

            Case eDataTypes.Ordinate
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.DRAWINGPOINT

            Case eDataTypes.Time
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.SEC

            Case eDataTypes.AcceptableRatio
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.Unitless

            Case eDataTypes.Force
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.FORCE

            Case eDataTypes.ForcePerLength
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.FORCEPERLEN

            Case eDataTypes.MomentPerWidth
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.FORCExLENperLEN

            Case eDataTypes.LinearElasticMass
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.Force_PerLengthPerAccel

            Case eDataTypes.NonDimensional
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.Unitless

            Case eDataTypes.Point
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.DRAWINGPOINT

            Case eDataTypes.Length
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.LENGTH

            Case eDataTypes.SectionModulus
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.SECTMOD

            Case eDataTypes.MomentOfInertia
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.INERTIA

            Case eDataTypes.ForceSubgradeRxn
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.SUBREAC

            Case eDataTypes.Moment
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.FORCExLEN

            Case eDataTypes.GenNumber
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.Unitless

            Case eDataTypes.MassPerLength
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.Mass_PerLength

            Case eDataTypes.AreaPerLengthLoad
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.AREAPERLEN

            Case eDataTypes.AreaPerLenPerLen
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.AREAPERLENperLEN_Concrete

            Case eDataTypes.RebarSpacing
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.LENGTH

            Case eDataTypes.Section
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.LENGTH

            Case eDataTypes.ForceSubgradeRxnPerArea
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.SUBREACperAREA

            Case eDataTypes.TimeScale
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.Unitless

            Case eDataTypes.ForcePerLengthLoad
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.PRESS

            Case eDataTypes.Rotation
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.Degrees

            Case eDataTypes.UnitWeight
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.UnitWeight

            Case eDataTypes.Distance
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.LENGTH

            Case eDataTypes.ComponentUPR
                ToType = ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.UnitWeight
        End Select

        Return ToType

    End Function

    ''' <summary>
    ''' Asks cDisplayUnit how one database unit reads in display units, then divides by that. For
    ''' example, if 1 reads as 25.4, an input of 50.8 returns 2. A zero factor gives an infinite or
    ''' NaN Double rather than an exception, and inVal is ByRef but is not changed.
    ''' </summary>
    Public Function ConvertFromDisplayToDB(ByRef inVal As Double, ByVal inType As eDataTypes) As Double

        Dim DBValInDisplay As Double
        Dim outval As Double

        DBValInDisplay = ZENLELIX.ZENLELIXCommon.cDisplayUnit.GetValueInDisplayUnits(1.0, Get_eType(inType))
        outval = inVal / DBValInDisplay

        Return outval

    End Function

    ''' <summary>
    ''' Inverse of ConvertFromDisplayToDB: the database value goes straight to cDisplayUnit for
    ''' scaling.
    ''' </summary>
    Public Function ConvertFromDBToDisplay(ByRef inVal As Double, ByVal inType As eDataTypes) As Double

        Return ZENLELIX.ZENLELIXCommon.cDisplayUnit.GetValueInDisplayUnits(inVal, Get_eType(inType))

    End Function


    ''' <summary>
    ''' Divides by the ToDb factor for the type, so CalculateUnitsFactors must have run first; while
    ''' the factors are zero the Double result is infinite or NaN. Types without a case pass through
    ''' unchanged.
    ''' </summary>
    Public Function ConvertFromDBToUS(ByRef inVal As Double, ByVal inType As eDataTypes) As Double

        Dim outVal As Double

        outVal = inVal

        Select Case inType

            Case eDataTypes.Area
                outVal = inVal / Me.ToDbA

            Case eDataTypes.Force
                outVal = inVal / Me.ToDbF

            Case eDataTypes.Length
                outVal = inVal / Me.ToDbL


            Case eDataTypes.SectionModulus
                ' Exponent binds tighter than division, so this is inVal divided by ToDbL cubed;
                ' with a ToDbL of 2, a value of 16 gives 2.
                outVal = inVal / Me.ToDbL ^ 3

            Case eDataTypes.MomentOfInertia
                outVal = inVal / Me.ToDbL ^ 4

            Case eDataTypes.Moment
                outVal = inVal / Me.ToDbM

            Case eDataTypes.AreaPerLengthLoad
                outVal = inVal / Me.ToDbA

            Case eDataTypes.Section
                outVal = inVal / Me.ToDbL

            Case eDataTypes.ForcePerLengthLoad
                outVal = inVal / Me.ToDbS

        End Select

        Return outVal

    End Function


    ''' <summary>
    ''' Multiplies by the same factors that ConvertFromDBToUS divides by, so the two undo each other
    ''' for the types both handle. Ordinate, AreaPerLenPerLen, RebarSpacing and Distance are scaled
    ''' here but pass through ConvertFromDBToUS unchanged. Time, Rotation and unlisted types are
    ''' returned as given.
    ''' </summary>
    Public Function ConvertFromUSToDB(ByRef inVal As Double, ByVal inType As eDataTypes) As Double

        Dim outVal As Double

        outVal = inVal

        Select Case inType

            Case eDataTypes.Area
                outVal = inVal * Me.ToDbA

            Case eDataTypes.Force
                outVal = inVal * Me.ToDbF

            Case eDataTypes.Length
                outVal = inVal * Me.ToDbL

            Case eDataTypes.SectionModulus
                outVal = inVal * Me.ToDbL ^ 3

            Case eDataTypes.MomentOfInertia
                outVal = inVal * Me.ToDbL ^ 4

            Case eDataTypes.Moment
                outVal = inVal * Me.ToDbM

            Case eDataTypes.AreaPerLengthLoad
                outVal = inVal * Me.ToDbA

            Case eDataTypes.Section
                outVal = inVal * Me.ToDbL

            Case eDataTypes.ForcePerLengthLoad
                outVal = inVal * Me.ToDbS

            Case eDataTypes.Ordinate
                outVal = inVal * Me.ToDbL

            Case eDataTypes.Time

            Case eDataTypes.AreaPerLenPerLen
                outVal = inVal * Me.ToDbL

            Case eDataTypes.RebarSpacing
                outVal = inVal * Me.ToDbL

            Case eDataTypes.Rotation

            Case eDataTypes.Distance
                outVal = inVal * Me.ToDbL

        End Select

        Return outVal

    End Function

End Class
End Namespace
