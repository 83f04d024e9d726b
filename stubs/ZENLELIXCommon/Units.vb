' Stand-in for the maker's common library ZENLELIX.ZENLELIXCommon: units, display units and maths helpers.

''' <summary>
''' A set of length, force and temperature units. The enums carry each unit under the spellings
''' the callers use (k-prefixed, short and long), with equal values for the same unit.
''' </summary>
Public Class cUnits

    ''' <summary>
    ''' Length units. Codes: inch 1, foot 2, micron 3, mm 4, cm 5, m 6. The declaration order within
    ''' a code makes ToString give Inch, ft, micron, mm, cm, m.
    ''' </summary>
    Public Enum eLength
        kIn = 1
        [In] = 1
        Inch = 1
        ft = 2
        kFt = 2
        micron = 3
        mm = 4
        kmm = 4
        cm = 5
        kcm = 5
        m = 6
        km = 6
    End Enum

    ''' <summary>
    ''' Force units. Codes: lb 1, kip 2, N 3, kN 4, kgf 5, tonne-force 6. The declaration order
    ''' within a code makes ToString give Kip and N (cApp writes "N-mm" from these names).
    ''' </summary>
    Public Enum eForce
        klb = 1
        Kip = 2
        kkip = 2
        N = 3
        kN = 3
        kkN = 4
        kkgf = 5
        kton = 6
    End Enum

    ''' <summary>Temperature units. Codes: Fahrenheit 1, Celsius 2.</summary>
    Public Enum eTemperature
        kF = 1
        kC = 2
    End Enum

    ''' <summary>
    ''' Conversion factors: how many of the given unit make one base unit (inch, pound-force,
    ''' Fahrenheit degree). A value in unit A becomes unit B by multiplying with Factor(B) / Factor(A).
    ''' </summary>
    Public NotInheritable Class Factor
        Private Sub New()
        End Sub

        Public Shared Function Length(ByVal inUnit As eLength) As Double
            Select Case inUnit
                Case eLength.kIn : Return 1.0
                Case eLength.kFt : Return 1.0 / 12.0
                Case eLength.micron : Return 25400.0
                Case eLength.kmm : Return 25.4
                Case eLength.kcm : Return 2.54
                Case eLength.km : Return 0.0254
                Case Else : Return 1.0
            End Select
        End Function

        Public Shared Function Force(ByVal inUnit As eForce) As Double
            Select Case inUnit
                Case eForce.klb : Return 1.0
                Case eForce.kkip : Return 0.001
                Case eForce.kN : Return LbfInNewtons
                Case eForce.kkN : Return LbfInNewtons / 1000.0
                Case eForce.kkgf : Return LbfInNewtons / KgfInNewtons
                Case eForce.kton : Return LbfInNewtons / KgfInNewtons / 1000.0
                Case Else : Return 1.0
            End Select
        End Function

        ''' <summary>Size of a temperature step: one Fahrenheit degree is 5/9 of a Celsius degree.</summary>
        Public Shared Function Temperature(ByVal inUnit As eTemperature) As Double
            Select Case inUnit
                Case eTemperature.kC : Return 5.0 / 9.0
                Case Else : Return 1.0
            End Select
        End Function

        ''' <summary>
        ''' A typical template length in the given unit: 48 in, 4 ft, and one metre in the metric
        ''' units (1e6 micron, 1000 mm, 100 cm, 1 m).
        ''' </summary>
        Public Shared Function TemplateLengths(ByVal inUnit As eLength) As Double
            Select Case inUnit
                Case eLength.kIn : Return 48
                Case eLength.kFt : Return 4
                Case eLength.micron : Return 1000000
                Case eLength.kmm : Return 1000
                Case eLength.kcm : Return 100
                Case eLength.km : Return 1
                Case Else : Return 48
            End Select
        End Function

        Private Const LbfInNewtons As Double = 4.4482216152605
        Private Const KgfInNewtons As Double = 9.80665
    End Class

    Private m_Length As eLength
    Private m_Force As eForce
    Private m_Temperature As eTemperature

    Public Sub New()
        Initialize()
    End Sub

    ''' <summary>Copies the units of inUnits; Nothing gives the defaults.</summary>
    Public Sub New(ByVal inUnits As cUnits)
        If inUnits Is Nothing Then
            Initialize()
        Else
            m_Length = inUnits.m_Length
            m_Force = inUnits.m_Force
            m_Temperature = inUnits.m_Temperature
        End If
    End Sub

    ''' <summary>Resets to kip, inch and Fahrenheit.</summary>
    Public Sub Initialize()
        m_Length = eLength.kIn
        m_Force = eForce.kkip
        m_Temperature = eTemperature.kF
    End Sub

    Public Function Clone() As cUnits
        Return New cUnits(Me)
    End Function

    Public Property Length() As eLength
        Get
            Return m_Length
        End Get
        Set(ByVal value As eLength)
            m_Length = value
        End Set
    End Property

    Public Property Force() As eForce
        Get
            Return m_Force
        End Get
        Set(ByVal value As eForce)
            m_Force = value
        End Set
    End Property

    Public Property Temperature() As eTemperature
        Get
            Return m_Temperature
        End Get
        Set(ByVal value As eTemperature)
            m_Temperature = value
        End Set
    End Property

    Friend Shared Function LengthName(ByVal inUnit As eLength) As String
        Select Case inUnit
            Case eLength.kIn : Return "in"
            Case eLength.kFt : Return "ft"
            Case eLength.micron : Return "micron"
            Case eLength.kmm : Return "mm"
            Case eLength.kcm : Return "cm"
            Case eLength.km : Return "m"
            Case Else : Return "in"
        End Select
    End Function

    Friend Shared Function ForceName(ByVal inUnit As eForce) As String
        Select Case inUnit
            Case eForce.klb : Return "lb"
            Case eForce.kkip : Return "kip"
            Case eForce.kN : Return "N"
            Case eForce.kkN : Return "kN"
            Case eForce.kkgf : Return "kgf"
            Case eForce.kton : Return "tonf"
            Case Else : Return "kip"
        End Select
    End Function

End Class

''' <summary>
''' The display units of an object model: values are held in the model's database units and shown
''' in these.
''' </summary>
Public Class cDisplayUnitSet

    Private m_Model As cModel
    Private m_Units As New cUnits

    Public Sub New(ByVal inModel As cModel)
        m_Model = inModel
    End Sub

    ''' <summary>Display units start equal to the model's database units.</summary>
    Public Sub InitializeDisplayUnitSet()
        If m_Model IsNot Nothing AndAlso m_Model.DatabaseUnits IsNot Nothing Then
            m_Units = New cUnits(m_Model.DatabaseUnits)
        Else
            m_Units = New cUnits
        End If
    End Sub

    Public Property Units() As cUnits
        Get
            Return m_Units
        End Get
        Set(ByVal value As cUnits)
            m_Units = New cUnits(value)
        End Set
    End Property

End Class

''' <summary>
''' Converts values between database units and the current display units by quantity type.
''' </summary>
Public NotInheritable Class cDisplayUnit

    Private Sub New()
    End Sub

    Public Enum eType
        Unitless = 0
        NoUnit
        Percent
        Degrees
        LENGTH
        DRAWINGPOINT
        AREA
        SECTMOD
        INERTIA
        AREAPERLEN
        AREAPERLENperLEN_Concrete
        ACCEL
        FORCE
        FORCEPERLEN
        FORCExLEN
        FORCExLENperLEN
        PRESS
        UnitWeight
        SUBREAC
        SUBREACperAREA
        Force_PerLengthPerAccel
        Mass_PerLength
        SEC
        SMALL_SEC
    End Enum

    Public Enum eDefaultUnitsSetType
        kDefaultDisplayUnitsForAnalysis = 1
    End Enum

    ''' <summary>Force and length exponents of a quantity type, and its label pattern.</summary>
    Private Shared Sub Dimensions(ByVal inType As eType, ByRef outF As Integer, ByRef outL As Integer, ByRef outLabel As String)
        outF = 0 : outL = 0 : outLabel = ""
        Select Case inType
            Case eType.Percent : outLabel = "%"
            Case eType.Degrees : outLabel = "deg"
            Case eType.SEC, eType.SMALL_SEC : outLabel = "sec"
            Case eType.LENGTH, eType.DRAWINGPOINT : outL = 1 : outLabel = "{L}"
            Case eType.AREA : outL = 2 : outLabel = "{L}^2"
            Case eType.SECTMOD : outL = 3 : outLabel = "{L}^3"
            Case eType.INERTIA : outL = 4 : outLabel = "{L}^4"
            Case eType.AREAPERLEN : outL = 1 : outLabel = "{L}^2/{L}"
            Case eType.AREAPERLENperLEN_Concrete : outLabel = "{L}^2/{L}/{L}"
            Case eType.ACCEL : outL = 1 : outLabel = "{L}/sec^2"
            Case eType.FORCE : outF = 1 : outLabel = "{F}"
            Case eType.FORCEPERLEN : outF = 1 : outL = -1 : outLabel = "{F}/{L}"
            Case eType.FORCExLEN : outF = 1 : outL = 1 : outLabel = "{F}-{L}"
            Case eType.FORCExLENperLEN : outF = 1 : outLabel = "{F}-{L}/{L}"
            Case eType.PRESS : outF = 1 : outL = -2 : outLabel = "{F}/{L}^2"
            Case eType.UnitWeight : outF = 1 : outL = -3 : outLabel = "{F}/{L}^3"
            Case eType.SUBREAC : outF = 1 : outL = -2 : outLabel = "{F}/{L}/{L}"
            Case eType.SUBREACperAREA : outF = 1 : outL = -3 : outLabel = "{F}/{L}/{L}^2"
            Case eType.Force_PerLengthPerAccel, eType.Mass_PerLength : outF = 1 : outL = -2 : outLabel = "{F}-sec^2/{L}^2"
        End Select
    End Sub

    Private Shared Function DatabaseUnits() As cUnits
        Dim om As cObjectModel = xApplication.ObjectModel
        If om IsNot Nothing AndAlso om.DatabaseUnits IsNot Nothing Then Return om.DatabaseUnits
        Return New cUnits
    End Function

    Private Shared Function DisplayUnits() As cUnits
        Dim om As cObjectModel = xApplication.ObjectModel
        If om IsNot Nothing AndAlso om.CurrentDisplayUnitSet IsNot Nothing AndAlso om.CurrentDisplayUnitSet.Units IsNot Nothing Then
            Return om.CurrentDisplayUnitSet.Units
        End If
        Return DatabaseUnits()
    End Function

    ''' <summary>Converts inValue, held in database units, to the current display units.</summary>
    Public Shared Function GetValueInDisplayUnits(ByVal inValue As Double, ByVal inType As eType) As Double
        Dim f, l As Integer
        Dim label As String = ""
        Dimensions(inType, f, l, label)
        Dim db As cUnits = DatabaseUnits()
        Dim disp As cUnits = DisplayUnits()
        Dim lf As Double = cUnits.Factor.Length(disp.Length) / cUnits.Factor.Length(db.Length)
        Dim ff As Double = cUnits.Factor.Force(disp.Force) / cUnits.Factor.Force(db.Force)
        Return inValue * Math.Pow(lf, l) * Math.Pow(ff, f)
    End Function

    ''' <summary>
    ''' Formats inValue (database units) in the current display units; with inShowUnits the unit
    ''' label follows after one space, e.g. "25.4 mm".
    ''' </summary>
    Public Shared Function GetDisplayValue(ByVal inValue As Double, ByVal inType As eType, Optional ByVal inShowUnits As Boolean = False) As String
        Dim f, l As Integer
        Dim label As String = ""
        Dimensions(inType, f, l, label)
        Dim text As String = GetValueInDisplayUnits(inValue, inType).ToString("0.####")
        If inShowUnits AndAlso label <> "" Then
            Dim disp As cUnits = DisplayUnits()
            text &= " " & label.Replace("{L}", cUnits.LengthName(disp.Length)).Replace("{F}", cUnits.ForceName(disp.Force))
        End If
        Return text
    End Function

    ''' <summary>Sets the current display units of the current object model.</summary>
    Public Shared Sub UpdateCurrentUnitsToDefaults(ByVal inSetType As eDefaultUnitsSetType, ByVal inLength As cUnits.eLength, ByVal inForce As cUnits.eForce, ByVal inTemperature As cUnits.eTemperature)
        Dim om As cObjectModel = xApplication.ObjectModel
        If om Is Nothing OrElse om.CurrentDisplayUnitSet Is Nothing Then Return
        Dim u As New cUnits
        u.Length = inLength
        u.Force = inForce
        u.Temperature = inTemperature
        om.CurrentDisplayUnitSet.Units = u
    End Sub

End Class

''' <summary>Text lookup for the user interface. There is no translation table: text is returned as given.</summary>
Public NotInheritable Class cI18N
    Private Sub New()
    End Sub

    Public Shared Function GT(ByVal inText As String, ByVal inContext As String) As String
        Return inText
    End Function
End Class

''' <summary>Small maths helpers.</summary>
Public NotInheritable Class xMath
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Converts text to a Double: a plain number (current or invariant culture) or a simple
    ''' arithmetic expression with + - * / ^ and parentheses. Text that is neither gives 0.
    ''' </summary>
    Public Shared Function CDblX(ByVal inText As String) As Double
        Dim result As Double
        If TryEvaluate(inText, result) Then Return result
        Return 0
    End Function

    ''' <summary>Evaluates a number or simple arithmetic expression; False if it cannot.</summary>
    Public Shared Function TryEvaluate(ByVal inText As String, ByRef outValue As Double) As Boolean
        outValue = 0
        If inText Is Nothing Then Return False
        Dim s As String = inText.Trim()
        If s = "" Then Return False
        If Double.TryParse(s, Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands, Globalization.CultureInfo.CurrentCulture, outValue) Then Return True
        If Double.TryParse(s, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, outValue) Then Return True
        Try
            Dim p As New ExpressionParser(s)
            outValue = p.Parse()
            Return Not (Double.IsNaN(outValue) OrElse Double.IsInfinity(outValue))
        Catch ex As FormatException
            outValue = 0
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills outV(1..3) with the unit vector from (xi, yi, zi) to (xj, yj, zj) and outLength with
    ''' its length. Returns False, leaving outV at zero, when the points coincide.
    ''' </summary>
    Public Shared Function Vector(ByRef outV As Double(), ByRef outLength As Double,
                                  ByVal xi As Double, ByVal yi As Double, ByVal zi As Double,
                                  ByVal xj As Double, ByVal yj As Double, ByVal zj As Double) As Boolean
        If outV Is Nothing OrElse outV.Length < 4 Then ReDim outV(3)
        Dim dx As Double = xj - xi, dy As Double = yj - yi, dz As Double = zj - zi
        outLength = Math.Sqrt(dx * dx + dy * dy + dz * dz)
        If outLength = 0 Then
            outV(1) = 0 : outV(2) = 0 : outV(3) = 0
            Return False
        End If
        outV(1) = dx / outLength
        outV(2) = dy / outLength
        outV(3) = dz / outLength
        Return True
    End Function

    ''' <summary>
    ''' outC(1..3) = unit vector of inA x inB (1-based arrays). On entry ioTol is the smallest
    ''' magnitude accepted; on return it holds the magnitude of the cross product. Returns False,
    ''' with outC at zero, when the magnitude is below the tolerance.
    ''' </summary>
    Public Shared Function CrossProduct(ByVal inA As Double(), ByVal inB As Double(), ByRef outC As Double(), ByRef ioTol As Double) As Boolean
        If outC Is Nothing OrElse outC.Length < 4 Then ReDim outC(3)
        Dim cx As Double = inA(2) * inB(3) - inA(3) * inB(2)
        Dim cy As Double = inA(3) * inB(1) - inA(1) * inB(3)
        Dim cz As Double = inA(1) * inB(2) - inA(2) * inB(1)
        Dim mag As Double = Math.Sqrt(cx * cx + cy * cy + cz * cz)
        Dim tol As Double = ioTol
        ioTol = mag
        If mag <= tol OrElse mag = 0 Then
            outC(1) = 0 : outC(2) = 0 : outC(3) = 0
            Return False
        End If
        outC(1) = cx / mag
        outC(2) = cy / mag
        outC(3) = cz / mag
        Return True
    End Function

    ''' <summary>Recursive-descent parser for + - * / ^, unary signs and parentheses.</summary>
    Private Class ExpressionParser
        Private ReadOnly m_Text As String
        Private m_Pos As Integer

        Public Sub New(ByVal inText As String)
            m_Text = inText
        End Sub

        Public Function Parse() As Double
            Dim v As Double = ParseSum()
            SkipSpaces()
            If m_Pos <> m_Text.Length Then Throw New FormatException("Unexpected '" & m_Text.Substring(m_Pos) & "'")
            Return v
        End Function

        Private Sub SkipSpaces()
            While m_Pos < m_Text.Length AndAlso Char.IsWhiteSpace(m_Text(m_Pos))
                m_Pos += 1
            End While
        End Sub

        Private Function Peek() As Char
            SkipSpaces()
            If m_Pos < m_Text.Length Then Return m_Text(m_Pos)
            Return ChrW(0)
        End Function

        Private Function ParseSum() As Double
            Dim v As Double = ParseProduct()
            Do
                Dim c As Char = Peek()
                If c = "+"c Then
                    m_Pos += 1 : v += ParseProduct()
                ElseIf c = "-"c Then
                    m_Pos += 1 : v -= ParseProduct()
                Else
                    Return v
                End If
            Loop
        End Function

        Private Function ParseProduct() As Double
            Dim v As Double = ParseUnary()
            Do
                Dim c As Char = Peek()
                If c = "*"c Then
                    m_Pos += 1 : v *= ParseUnary()
                ElseIf c = "/"c Then
                    m_Pos += 1 : v /= ParseUnary()
                Else
                    Return v
                End If
            Loop
        End Function

        Private Function ParseUnary() As Double
            Dim c As Char = Peek()
            If c = "-"c Then
                m_Pos += 1 : Return -ParseUnary()
            ElseIf c = "+"c Then
                m_Pos += 1 : Return ParseUnary()
            End If
            Return ParsePower()
        End Function

        Private Function ParsePower() As Double
            Dim b As Double = ParseAtom()
            If Peek() = "^"c Then
                m_Pos += 1
                Return Math.Pow(b, ParseUnary())
            End If
            Return b
        End Function

        Private Function ParseAtom() As Double
            Dim c As Char = Peek()
            If c = "("c Then
                m_Pos += 1
                Dim inner As Double = ParseSum()
                If Peek() <> ")"c Then Throw New FormatException("Missing ')'")
                m_Pos += 1
                Return inner
            End If
            Dim start As Integer = m_Pos
            While m_Pos < m_Text.Length AndAlso (Char.IsDigit(m_Text(m_Pos)) OrElse m_Text(m_Pos) = "."c)
                m_Pos += 1
            End While
            ' Exponent part, e.g. 1.5e-3.
            If m_Pos > start AndAlso m_Pos < m_Text.Length AndAlso (m_Text(m_Pos) = "e"c OrElse m_Text(m_Pos) = "E"c) Then
                Dim save As Integer = m_Pos
                m_Pos += 1
                If m_Pos < m_Text.Length AndAlso (m_Text(m_Pos) = "+"c OrElse m_Text(m_Pos) = "-"c) Then m_Pos += 1
                Dim digits As Integer = m_Pos
                While m_Pos < m_Text.Length AndAlso Char.IsDigit(m_Text(m_Pos))
                    m_Pos += 1
                End While
                If m_Pos = digits Then m_Pos = save
            End If
            Dim v As Double
            If m_Pos = start OrElse Not Double.TryParse(m_Text.Substring(start, m_Pos - start), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, v) Then
                Throw New FormatException("Number expected at position " & start)
            End If
            Return v
        End Function
    End Class

End Class
