' Holds value types for 2D drawing: text styling, line thickness per side, drawing tolerances, a
' combined 2D transform, and an ordered list of transform steps. sTextProperties turns its fields
' into GDI+ pens, fonts and brushes, and uses its two alignment settings to place text and to
' estimate the box that text covers. It is stored in two ways: as one XML attribute line, or field
' by field through an IFileIO stream, where ReadSelf expects the names, types and order that
' WriteSelf produces. sTransforms2D and sTransformSequence read and write XML nodes through
' cXMLFile, and sTransformSequence keeps its steps from index 1 upward. Line thickness, em size,
' text size and length unit factors all come from xApp.
Imports ZENLELIX.LorvoLix.Common
Imports System.Drawing.Drawing2D
Imports ZENLELIX.ZENLELIXCommon

Namespace Gr2D
''' <summary>
''' Text style as a value type. Assigning it copies the TabWidths array reference, so the copy and
''' the source share their tabs; Clone gives the copy its own array.
''' </summary>
Public Structure sTextProperties
    Implements IFileIO
    Public Color As System.Drawing.Color
    Public FontName As String
    Public Size As Double
    Public VAlign As VerAlignTypes
    Public HAlign As HorAlignTypes
    Public Bold As Boolean
    Public Italic As Boolean
    Public Underline As Boolean
    Public Special As String
    Public FirstTab As Double
    Public Visible As Boolean
    Public AllCaps As Boolean
    ''' <summary>
    ''' The constructors size this differently. The colour/name/size constructor creates one slot at
    ''' index 0. The full constructor creates two slots and puts the first tab at index 1.
    ''' </summary>
    Public TabWidths() As Double
    Public LineSpacing As Double
    Public XMLTag As String
    Public HasLineBelow As Boolean
    Public LineColor As System.Drawing.Color
    Public Params As sParameterInTextSet
    ''' <summary>
    ''' Sets both alignments to FullAuto, sets FirstTab to 20 and creates TabWidths as a single zero
    ''' entry. Special, AllCaps, LineSpacing, XMLTag and Params keep their default values.
    ''' </summary>
    Public Sub New(ByVal inColor As System.Drawing.Color, ByVal inName As String, ByVal inSize As Double)
        Dim i As Integer = 0
        Color = inColor
        FontName = inName
        Size = inSize
        VAlign = VerAlignTypes.FullAuto
        HAlign = HorAlignTypes.FullAuto
        Bold = False
        Italic = False
        Underline = False
        FirstTab = 20
        ReDim TabWidths(i)
        Visible = True
        HasLineBelow = False
        LineColor = System.Drawing.Color.Gray
    End Sub
    ''' <summary>
    ''' inAng is accepted but not stored. The default alignment is Mid vertically and Left
    ''' horizontally. With inFirstTab = 20, TabWidths becomes {0, 20}, because only index 1 is
    ''' assigned.
    ''' </summary>
    Public Sub New(ByVal inColor As System.Drawing.Color, ByVal inFontName As String, ByVal inSize As Double, ByVal inAng As Double, Optional ByVal inVAlign As VerAlignTypes = VerAlignTypes.Mid, Optional ByVal inHAlign As HorAlignTypes = HorAlignTypes.Left, Optional ByVal inBold As Boolean = False, Optional ByVal inAtalic As Boolean = False, Optional ByVal inFirstTab As Double = 20)
        Dim i As Integer = 1
        Color = inColor
        FontName = inFontName
        Size = inSize
        VAlign = inVAlign
        HAlign = inHAlign
        Bold = inBold
        Italic = inAtalic
        FirstTab = inFirstTab
        ReDim TabWidths(i)
        TabWidths(i) = inFirstTab
        Visible = True
        HasLineBelow = False
        LineColor = System.Drawing.Color.Gray
    End Sub
    ''' <summary>
    ''' Reads the same keys that WriteToXML writes. A missing key falls back to Black, "Arial", 10,
    ''' alignment 1 or False. The alignments are read as integers because WriteToXML writes them
    ''' with CStr, which gives the enum's numeric value.
    ''' </summary>
    Public Sub New(ByVal inList() As String)
        Color = cXMLFile.FindRGBAttrFromPairList(inList, "Color", System.Drawing.Color.Black)
        FontName = cXMLFile.FindStrAttrFromPairList(inList, "FontName", "Arial")
        Size = cXMLFile.FindDblAttrFromPairList(inList, "Size", 10)
        VAlign = cXMLFile.FindIntAttrFromPairList(inList, "VAlign", 1)
        HAlign = cXMLFile.FindIntAttrFromPairList(inList, "HAlign", 1)
        Bold = cXMLFile.FindBoolAttrFromPairList(inList, "Bold", False)
        Italic = cXMLFile.FindBoolAttrFromPairList(inList, "Italic", False)
        Underline = cXMLFile.FindBoolAttrFromPairList(inList, "Underline", False)
        Visible = True
    End Sub
    Public Function Clone() As sTextProperties
        With Clone
            Clone.Color = Color
            Clone.FontName = FontName
            Clone.Size = Size
            Clone.VAlign = VAlign
            Clone.HAlign = HAlign
            Clone.Bold = Bold
            Clone.Italic = Italic
            Clone.Underline = Underline
            Clone.Special = Special
            Clone.FirstTab = FirstTab
            Clone.Visible = Visible
            Clone.AllCaps = AllCaps
            Dim i As Integer
            '   sParameterInTextSet is a structure, but its items are an array, so it is cloned
            Clone.Params = Params.Clone
            If Not (TabWidths Is Nothing) Then
                ReDim Clone.TabWidths(TabWidths.Count - 1)
                For i = 0 To TabWidths.Count - 1
                    Clone.TabWidths(i) = TabWidths(i)
                Next
            End If
            Clone.LineSpacing = LineSpacing
            Clone.XMLTag = XMLTag
            Clone.HasLineBelow = HasLineBelow
            Clone.LineColor = LineColor
        End With
    End Function
    ''' <summary>
    ''' Returns a new solid pen on each call. The width is the application's basic line thickness,
    ''' raised to at least 1.
    ''' </summary>
    Public Function GetPen() As Pen
        Dim bt As Single, ret As System.Drawing.Pen
        bt = xApp.GetBasicLineThickness
        If bt < 1 Then bt = 1
        ret = New System.Drawing.Pen(Color, bt)
        ret.DashStyle = Drawing2D.DashStyle.Solid
        Return ret
    End Function
    ''' <summary>
    ''' The em size comes from xApp.GetTextEmSize(Size). If Size is not positive or FontName is
    ''' empty, the method returns Arial 8. It also returns Arial 8 when the Font constructor throws,
    ''' for example for an unknown font or an unusable size.
    ''' </summary>
    Public Function GetFont() As System.Drawing.Font
        Dim s As Double, fact As Double
        Dim style As FontStyle
        fact = 1
        If Size > 0 And FontName <> "" Then
            s = xApp.GetTextEmSize(Size) * fact
            style = FontStyle.Regular
            ' Each later line overrides the ones before it, so every combination of the three
            ' styles ends with all of its styles set.
            If Bold Then style = FontStyle.Bold
            If Italic Then style = FontStyle.Italic
            If Underline Then style = FontStyle.Underline
            If Bold And Underline Then style = FontStyle.Bold Or FontStyle.Underline
            If Bold And Italic Then style = FontStyle.Bold Or FontStyle.Italic
            If Italic And Underline Then style = FontStyle.Italic Or FontStyle.Underline
            If Bold And Italic And Underline Then style = FontStyle.Bold Or FontStyle.Italic Or FontStyle.Underline
            Try
                Return (New System.Drawing.Font(FontName, CSng(s), style))
            Catch ex As Exception
                Return (New System.Drawing.Font("Arial", 8))
            End Try
        Else
            Return (New System.Drawing.Font("Arial", 8))
        End If
    End Function
    ''' <summary>
    ''' Same as GetFont, but scales the em size by inFact. For example, an em size of 12 with inFact
    ''' 0.5 gives a 6-unit font. An inFact of 0 takes the Arial 8 fallback instead of building a
    ''' zero-sized font.
    ''' </summary>
    Public Function GetFont(ByVal inFact As Double) As System.Drawing.Font
        Dim s As Double, fact As Double
        Dim style As FontStyle
        fact = 1
        If Size > 0 And FontName <> "" And inFact <> 0 Then
            s = xApp.GetTextEmSize(Size) * inFact * fact
            style = FontStyle.Regular
            If Bold Then style = FontStyle.Bold
            If Italic Then style = FontStyle.Italic
            If Underline Then style = FontStyle.Underline
            If Bold And Underline Then style = FontStyle.Bold Or FontStyle.Underline
            If Bold And Italic Then style = FontStyle.Bold Or FontStyle.Italic
            If Italic And Underline Then style = FontStyle.Italic Or FontStyle.Underline
            If Bold And Italic And Underline Then style = FontStyle.Bold Or FontStyle.Italic Or FontStyle.Underline
            Try
                Return (New System.Drawing.Font(FontName, CSng(s), style))
            Catch ex As Exception
                Return (New System.Drawing.Font("Arial", 8))
            End Try
        Else
            Return (New System.Drawing.Font("Arial", 8))
        End If
    End Function
    ''' <summary>
    ''' A new SolidBrush is built on every call.
    ''' </summary>
    Public Function GetBrush() As Brush
        GetBrush = New SolidBrush(Color)
    End Function

    ''' <summary>
    ''' Moves the reference point so that text of size inTextSize sits according to HAlign and
    ''' VAlign. For example, a 100×20 text with HAlign Center and VAlign Bottom gives dx = -50 and
    ''' dy = -20, so the reference point (200, 300) becomes (150, 280).
    ''' </summary>
    Public Function GetTextStartPoint(ByVal inRefPt As PointF, ByVal inTextSize As SizeF) As PointF
        Dim l As Single, h As Single
        l = inTextSize.Width : h = inTextSize.Height
        Dim dx As Single, dy As Single
        Select Case HAlign
            Case HorAlignTypes.Center, HorAlignTypes.Mid
                dx = -l / 2
            Case HorAlignTypes.FullAuto, HorAlignTypes.Left
                dx = 0
            Case HorAlignTypes.Right, HorAlignTypes.Justify
                dx = -l
        End Select
        Select Case VAlign
            Case VerAlignTypes.Center, VerAlignTypes.Mid
                dy = -h / 2
            Case VerAlignTypes.Base, VerAlignTypes.Body, VerAlignTypes.Cap, VerAlignTypes.Descend, VerAlignTypes.Top, VerAlignTypes.Ascend
                ' All the top-type and base-type vertical alignments share one small downward
                ' offset of a tenth of the height; for h = 20 this is +2.
                dy = 0.1 * h
            Case VerAlignTypes.FullAuto, VerAlignTypes.Bottom
                dy = -h
        End Select
        Return (New PointF(inRefPt.X + dx, inRefPt.Y + dy))
    End Function

    ''' <summary>
    ''' Fills this instance in place from a pair list, with the same keys and defaults as the
    ''' pair-list constructor. Fields not listed keep their current values. The return value is
    ''' always Nothing.
    ''' </summary>
    Public Function FromAttrPairList(ByVal inList() As String) As Object
        Color = cXMLFile.FindRGBAttrFromPairList(inList, "Color", System.Drawing.Color.Black)
        FontName = cXMLFile.FindStrAttrFromPairList(inList, "FontName", "Arial")
        Size = cXMLFile.FindDblAttrFromPairList(inList, "Size", 10)
        VAlign = cXMLFile.FindIntAttrFromPairList(inList, "VAlign", 1)
        HAlign = cXMLFile.FindIntAttrFromPairList(inList, "HAlign", 1)
        Bold = cXMLFile.FindBoolAttrFromPairList(inList, "Bold", False)
        Italic = cXMLFile.FindBoolAttrFromPairList(inList, "Italic", False)
        Underline = cXMLFile.FindBoolAttrFromPairList(inList, "Underline", False)
        Visible = True
        Return Nothing
    End Function
    ''' <summary>
    ''' Scales the application's current text size by Size / 10, so Size 10 gives exactly that size.
    ''' With a current size of 0.125 inch and Size 20, the result is 0.25.
    ''' </summary>
    Public Function GetTextHeight() As Double
        Return xApp.App.CurrentTextSizeInInch * Size / 10
    End Function
    ''' <summary>
    ''' Estimates the width as one text height per character. For "ABC" with Size 10 and a current
    ''' size of 0.1, the result is 0.3. An empty string gives 0.
    ''' </summary>
    Public Function GetTextWidth(ByVal inText As String) As Double
        Dim l As Integer
        If inText <> "" Then
            l = inText.Length
            Return xApp.App.CurrentTextSizeInInch * Size * l / 10
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Writes only Color through Underline, which are the fields that FromAttrPairList and the
    ''' pair-list constructor read back. If XMLTag is empty it is set to "TextProperties" and stays
    ''' set on this instance.
    ''' </summary>
    Public Function WriteToXML(ByVal inFile As cXMLFile, ByVal inTabs As Integer) As ZENLELIX.LorvoLix.Common.FunctionResponse
        If XMLTag = "" Then XMLTag = "TextProperties"
        inFile.WriteAttributeLine(XMLTag, inTabs, "Color", xApp.ColorARGBToStr(Color), _
            "FontName", FontName, "Size", Size.ToString, _
            "VAlign", CStr(VAlign), "HAlign", CStr(HAlign), "Bold", Bold.ToString, _
            "Italic", Italic.ToString, "Underline", Underline.ToString)
    End Function
    ''' <summary>
    ''' Returns the bounds that text drawn at inRefPt would cover. The bounds first take in the
    ''' reference point, so empty text gives bounds around that point alone.
    ''' </summary>
    Public Function GetTextBounds(ByVal inRefPt As sPoint2D, ByVal inText As String, ByVal inAngle As Double) As sBounds2D
        Dim l As Double, h As Double
        GetTextBounds = New ZENLELIX.LorvoLix.Gr2D.sBounds2D(0)
        inRefPt.UpdateBounds(GetTextBounds)
        If inText <> "" Then
            ' The width is taken as 0.6 of GetTextWidth. For "ABCD" with Size 10 and a current
            ' size of 0.1, this gives l = 0.24 and h = 0.1. With HAlign Right and VAlign Bottom,
            ' that gives dx = -0.24 and dy = -0.1.
            l = GetTextWidth(inText) * 0.6 : h = GetTextHeight()
            Dim dx As Double, dy As Double
            Select Case HAlign
                Case HorAlignTypes.Center, HorAlignTypes.Mid
                    dx = -l / 2
                Case HorAlignTypes.FullAuto, HorAlignTypes.Left
                    dx = 0
                Case HorAlignTypes.Right, HorAlignTypes.Justify
                    dx = -l
            End Select
            Select Case VAlign
                Case VerAlignTypes.Center, VerAlignTypes.Mid
                    dy = -h / 2
                Case VerAlignTypes.Base, VerAlignTypes.Body, VerAlignTypes.Cap, VerAlignTypes.Descend, VerAlignTypes.Top, VerAlignTypes.Ascend
                    dy = 0.1 * h
                Case VerAlignTypes.FullAuto, VerAlignTypes.Bottom
                    dy = -h
            End Select
            ' The rectangle is built at offsets from the origin, so the rotation below turns it
            ' about the reference point once it has been moved there.
            Dim rect As New cRectangle2D(dx, dy, l, h)
            If inAngle = 0 Then
                rect.Move(inRefPt.X, inRefPt.Y)
                rect.UpdateBounds(GetTextBounds)
            Else
                Dim poly As New cPolygon2D(rect)
                poly.Rotate(-inAngle)
                poly.Move(inRefPt.X, inRefPt.Y)
                poly.UpdateBounds(GetTextBounds)
            End If
        End If
    End Function
#Region "Enum's, Constants, and Variables"
#End Region

#Region "Constructors"

#End Region

#Region "Component Interface"
    ''' <summary>
    ''' Has nothing to prepare and always reports success.
    ''' </summary>
    Public Function Initialize() As Boolean Implements IFileIO.Initialize
        Return True
    End Function

    ''' <summary>
    ''' Always False, so the stream layer cannot skip this object.
    ''' </summary>
    Public ReadOnly Property CanSkip() As Boolean Implements IFileIO.CanSkip
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Uses the runtime type name as the class identifier.
    ''' </summary>
    Public ReadOnly Property ClassID() As String Implements IFileIO.ClassID
        Get
            Return Me.GetType.ToString
        End Get
    End Property

    '
    ' Read the stream data that belongs to this object
    '
    Friend Sub ReadSelf(ByVal stream As IStreamRead) Implements IFileIO.ReadSelf
        Dim classVersion As Integer
        Dim intVal As Integer
        Dim i As Integer
        Dim strVal As String

        If stream Is Nothing Then Throw New cException(cException.eType.InvalidStream)

        ' Any failure below, including a bad class version or an unknown enum name, is passed on.
        Try
            With stream
                .Read("ClassVersion", classVersion)

                ' Only class version 1 is accepted; 0, negative numbers and anything above 1 throw
                ' InvalidClassVersion.
                If classVersion <= 0 OrElse classVersion > 1 Then Throw New cException(cException.eType.InvalidClassVersion)
                If classVersion <= 1 Then
                    intVal = 0
                    strVal = ""

                    ' The colour was stored as a packed ARGB integer (Color.ToArgb), so FromArgb
                    ' restores alpha as well as RGB.
                    .Read("Color", intVal)
                    Color = System.Drawing.Color.FromArgb(intVal)

                    .Read("FontName", FontName)
                    .Read("Size", Size)
                    .Read("VAlign", strVal)
                    ' The alignments were written as enum names; they are parsed ignoring case,
                    ' and an unknown name throws.
                    VAlign = System.Enum.Parse(GetType(VerAlignTypes), strVal, True)
                    .Read("HAlign", strVal)
                    HAlign = System.Enum.Parse(GetType(HorAlignTypes), strVal, True)
                    .Read("Bold", Bold)
                    .Read("Italic", Italic)
                    .Read("Underline", Underline)
                    .Read("Special", Special)
                    .Read("FirstTab", FirstTab)
                    .Read("Visible", Visible)
                    .Read("AllCaps", AllCaps)
                    .Read("LineSpacing", LineSpacing)
                    .Read("XMLTag", XMLTag)
                    .Read("HasLineBelow", HasLineBelow)
                    ' intVal is reused here for the line colour's ARGB value.
                    .Read("LineColor", intVal)
                    LineColor = System.Drawing.Color.FromArgb(intVal)
                    ' Params is rebuilt from the text form that WriteSelf stored using
                    ' Params.ToString.
                    .Read("Params", strVal)
                    Params.UpdateTextString(strVal)

                    ' When the count is 0, ReDim TabWidths(-1) leaves an empty array and the loop
                    ' below does not run.
                    .Read("TabWidthsCount", intVal)
                    ' ReDim takes an upper bound, so intVal - 1 gives the intVal slots WriteSelf wrote.
                    ReDim TabWidths(intVal - 1)

                    For i = 0 To intVal - 1
                        .Read("TabWidths(" & i & ")", TabWidths(i))
                    Next

                Else
                    Throw New cException(cException.eType.InvalidClassVersion)
                End If
            End With
        Catch e As Exception
            Throw
        End Try

    End Sub

    '
    ' Write the stream data that belongs to this object
    '
    Friend Sub WriteSelf(ByVal stream As IStreamWrite) Implements IFileIO.WriteSelf
        ' Each field written here must keep its name and position, because ReadSelf reads them
        ' back in this same order.
        Dim i As Integer

        If stream Is Nothing Then Throw New cException(cException.eType.InvalidStream)

        With stream
            ' Must stay equal to the single version that ReadSelf accepts.
            .Write("ClassVersion", 1)

            .Write("Color", Color.ToArgb)
            .Write("FontName", FontName)
            .Write("Size", Size)
            ' The alignments are written by name rather than by number. Renaming an enum member
            ' would make files that were already saved fail in ReadSelf.
            .Write("VAlign", VAlign.ToString)
            .Write("HAlign", HAlign.ToString)
            .Write("Bold", Bold)
            .Write("Italic", Italic)
            .Write("Underline", Underline)
            .Write("Special", Special)
            .Write("FirstTab", FirstTab)
            .Write("Visible", Visible)
            .Write("AllCaps", AllCaps)
            .Write("LineSpacing", LineSpacing)
            .Write("XMLTag", XMLTag)
            .Write("HasLineBelow", HasLineBelow)
            .Write("LineColor", LineColor.ToArgb)

            .Write("Params", Params.ToString)

            ' The element count is written, not the upper bound. For example, {0, 20} writes 2
            ' here, followed by the entries TabWidths(0) and TabWidths(1).
            .Write("TabWidthsCount", TabWidths.Length)

            For i = 0 To TabWidths.Length - 1
                .Write("TabWidths(" & i & ")", TabWidths(i))
            Next
        End With
    End Sub

#End Region

#Region "Methods"

#End Region

#Region "Properties"

#End Region

End Structure
''' <summary>
''' Gives a line's thickness on each side. For example, LeftTh 0.5 and RightTh 1.5 give a
''' TotalThickness of 2.0.
''' </summary>
Public Structure sThickLineDrawData
    Public LeftTh As Double
    Public RightTh As Double
    Public ShowThWhileDraw As Boolean
    Public Params As sParameterInTextSet
    Public Sub New(ByVal inTL As Double, ByVal inTR As Double)
        LeftTh = inTL : RightTh = inTR
    End Sub
    Public Function TotalThickness() As Double
        Return LeftTh + RightTh
    End Function
End Structure
''' <summary>
''' Holds the limits used for picking, merging, snapping and geometric checks. Values tied to model
''' length are derived from the factor for inches, so they follow the database length unit.
''' </summary>
Public Structure sTolerences
    Public MousePickDevice As Double
    Public PointMerge As Double
    Public MousePickModel As Double
    Public DoubleDigits As Integer
    Public GDIShapeFactor As Double
    Public MinDx As Double
    Public MinDy As Double
    Public MinLength As Double
    Public MinMouseMove As Double
    Public LineIntersect As Double
    Public BigDouble As Double
    Public SmallDouble As Double
    Public Params As sParameterInTextSet
    ''' <summary>
    ''' Keeps the PointMerge value that ReSetPointMerge restores. A second SetPointMerge before a
    ''' reset saves the temporary value in place of the original.
    ''' </summary>
    Private myTempPointMerge As Double
    ''' <summary>
    ''' inDef is not used. If the factor for inches is 1, MousePickModel is 0.1 and both PointMerge
    ''' and MinLength are 0.01. SmallDouble is left at 0.
    ''' </summary>
    Public Sub New(ByVal inDef As Double)
        MousePickDevice = 8 ' in Pixels
        MousePickModel = xApp.LengthFactorUnitToDB("Inch") * 0.1 ' In Model Length Units inches
        PointMerge = xApp.LengthFactorUnitToDB("Inch") * 0.01 ' In Model Length units
        DoubleDigits = 5
        GDIShapeFactor = 30 ' To avoid 32 bit overflow on GDI+ routines
        MinDx = 0.01
        MinDy = 0.01
        MinLength = xApp.LengthFactorUnitToDB("Inch") * 0.01
        MinMouseMove = 0.001
        LineIntersect = 0.01
        ' The largest Single value, so this limit stays within the range of the single-precision
        ' GDI+ calls.
        BigDouble = Single.MaxValue
    End Sub

    ' The following two routines are being used to try to change and reset the point merge
    '  tolerance to the 'Snap' distance.
    Public Sub SetPointMerge(ByVal inTol As Double)
        ' Because this is a structure, the change and the later reset affect only the variable
        ' they are called on, not copies of it.
        myTempPointMerge = PointMerge
        PointMerge = inTol
    End Sub
    Public Sub ReSetPointMerge()
        PointMerge = myTempPointMerge
    End Sub
End Structure
''' <summary>
''' Holds translation, scale, rotation about Z, a normal and a Z offset.
''' </summary>
Public Structure sTransforms2D
    ' To allow different behavior based on operation order, we combine them all into this structure
    Public Dx As Double
    Public Dy As Double
    Public Sx As Double
    Public Sy As Double
    Public Rz As Double 'Rotation follows 3D right hand rule.. +Rz = CCW
    Public Nx As Double
    Public Ny As Double
    Public Nz As Double
    Public ZOffset As Double
    Public XMLTag As String
    Public Params As sParameterInTextSet
    ''' <summary>
    ''' inDummy is not used. It only allows a constructor that sets identity values. A structure
    ''' created without this constructor has Sx, Sy and Nz equal to 0, so IsDefault reports False
    ''' for it.
    ''' </summary>
    Public Sub New(ByVal inDummy As Double)
        Dx = 0
        Dy = 0
        Sx = 1
        Sy = 1
        Rz = 0
        Nx = 0
        Ny = 0
        Nz = 1
        ZOffset = 0
    End Sub
    ''' <summary>
    ''' Copies the numeric fields and XMLTag into a new value.
    ''' </summary>
    Public Function Clone() As sTransforms2D
        Clone = New sTransforms2D With _
            {.Dx = Dx, .Dy = Dy, .Sx = Sx, .Sy = Sy, .Rz = Rz, _
           .Nx = Nx, .Ny = Ny, .Nz = Nz, .ZOffset = ZOffset, .XMLTag = XMLTag}

    End Function
    ''' <summary>
    ''' Adds translations and rotations, and multiplies scales; the normal and ZOffset are left
    ''' unchanged. For example, Dx 2 and Sx 2 combined with Dx 3 and Sx 0.5 give Dx 5 and Sx 1.
    ''' </summary>
    Public Sub Accumilate(ByVal inTrans As sTransforms2D)
        Dx += inTrans.Dx
        Dy += inTrans.Dy
        Sx *= inTrans.Sx
        Sy *= inTrans.Sy
        Rz += inTrans.Rz
    End Sub
    ''' <summary>
    ''' Tests for the identity values that the constructor sets; ZOffset is not checked.
    ''' </summary>
    Public Function IsDefault() As Boolean
        If Dx = 0 And Dy = 0 And Sx = 1 And Sy = 1 And Rz = 0 And Nx = 0 And Ny = 0 And Nz = 1 Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Reads child lines until inEndTag or "/Transformation" is met. The rotation is taken from the
    ''' Z component of the Rotation line, and Nz is always set to 1.
    ''' </summary>
    Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String)
        Dim Trans As New sPoint3Din2D, Rot As New sPoint3Din2D, Scale As New sPoint3Din2D, Norm As New sPoint3Din2D
        Do Until inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "Translation"
                    Trans = New sPoint3Din2D(inFile.AttributesDouble(","))
                Case "Rotation"
                    Rot = New sPoint3Din2D(inFile.AttributesDouble(","))
                Case "Scaling"
                    Scale = New sPoint3Din2D(inFile.AttributesDouble(","))
                Case "Normal"
                    Norm = New sPoint3Din2D(inFile.AttributesDouble(","))
                Case inEndTag, "/Transformation"
                    Exit Do
            End Select
        Loop
        Dx = Trans.X
        Dy = Trans.Y
        Sx = Scale.X
        Sy = Scale.Y
        Rz = Rot.Z
        Nx = Norm.X : Ny = Norm.Y : Nz = 1
        ' A file with no Scaling line leaves the scale at 0, which would collapse geometry, so a
        ' scale of 0 on either axis is reset to 1.
        If Sx = 0 Then Sx = 1
        If Sy = 0 Then Sy = 1
    End Sub
    ''' <summary>
    ''' If XMLTag is empty it is set to "Transformation". The children are written in the order
    ''' Translation, Scaling, Rotation, Normal, inside that node.
    ''' </summary>
    Public Function WriteToXML(ByVal inFile As cXMLFile, ByVal inTabs As Integer) As Common.FunctionResponse
        If XMLTag = "" Then XMLTag = "Transformation"
        inFile.WriteNodeStart(XMLTag, inTabs)
        WriteTranslationToXML(inFile, inTabs + 1)
        WriteScalingToXML(inFile, inTabs + 1)
        WriteRotationToXML(inFile, inTabs + 1)
        WriteNormalToXML(inFile, inTabs + 1)
        inFile.WriteNodeEnd(XMLTag, inTabs)
    End Function
    Public Function WriteTranslationToXML(ByVal inFile As cXMLFile, ByVal inTabs As Integer) As Common.FunctionResponse
        inFile.WriteAttributeLine("Translation", inTabs, _
                                  "Dx", xApp.DblToStr(Dx), "Dy", xApp.DblToStr(Dy), _
                                  "ZOffset", xApp.DblToStr(ZOffset))

    End Function
    Public Function WriteScalingToXML(ByVal inFile As cXMLFile, ByVal inTabs As Integer) As Common.FunctionResponse
        inFile.WriteAttributeLine("Scaling", inTabs + 1, _
                                  "Sx", xApp.DblToStr(Sx), "Sy", xApp.DblToStr(Sy))

    End Function
    Public Function WriteRotationToXML(ByVal inFile As cXMLFile, ByVal inTabs As Integer) As Common.FunctionResponse
        inFile.WriteAttributeLine("Rotation", inTabs + 1, _
                                  "Rz", xApp.DblToStr(Rz))

    End Function
    Public Function WriteNormalToXML(ByVal inFile As cXMLFile, ByVal inTabs As Integer) As Common.FunctionResponse
        inFile.WriteAttributeLine("Normal", inTabs + 1, _
                                  "Nx", xApp.DblToStr(Nx), "Ny", xApp.DblToStr(Ny), "Nz", xApp.DblToStr(Nz))

    End Function

End Structure
''' <summary>
''' Index 0 of Steps is not used for a step, so the upper bound of Steps is the number of steps.
''' </summary>
Public Structure sTransformSequence
    Public Steps() As sTransformStep
    Public XMLTag As String
    Public Params As sParameterInTextSet
    ''' <summary>
    ''' Creates inCount + 1 slots, so New(3) reports a Count of 3 for three empty steps.
    ''' </summary>
    Public Sub New(ByVal inCount As Integer)
        ReDim Steps(inCount)
        XMLTag = "TransformSequence"
    End Sub
    Public Function Clone() As sTransformSequence
        With Clone
            If Not (Steps Is Nothing) Then
                ' The copy has the same upper bound as the source; slot 0 is copied along with
                ' the steps.
                ReDim .Steps(Steps.GetUpperBound(0))
                For i As Integer = 0 To Steps.Count - 1
                    .Steps(i) = Steps(i).Clone
                Next
            End If
            .XMLTag = XMLTag
        End With
    End Function
    ''' <summary>
    ''' Returns the upper bound of Steps as the number of steps. When Steps is Nothing, it first
    ''' allocates the single unused slot through Clear and then returns 0.
    ''' </summary>
    Public Function Count() As Integer
        If Not (Steps Is Nothing) Then
            Return Steps.GetUpperBound(0)
        Else
            Clear()
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Leaves only slot 0, so Count becomes 0.
    ''' </summary>
    Public Sub Clear()
        ReDim Steps(0)
    End Sub
    ''' <summary>
    ''' Appends a step of type inType ("Move", "Rotate", "Scale", "Mirror") in the coordinate system
    ''' inCordSystem ("Global" or "Local") with the values inX, inY and inZ, at index Count() + 1.
    ''' </summary>
    Public Sub AddStep(ByVal inType As String, ByVal inCordSystem As String, ByVal inX As Double, ByVal inY As Double, ByVal inZ As Double)
        ' With Count 2, n is 3, and ReDim Preserve grows the array to upper bound 3 while keeping
        ' steps 1 and 2.
        Dim n As Integer = Count() + 1
        ReDim Preserve Steps(n)
        Steps(n).TransType = inType
        Steps(n).CordSystem = inCordSystem
        Steps(n).Value = New sPoint3Din2D(inX, inY, inZ)
    End Sub
    Public Sub Compress()
        If Not (Steps Is Nothing) Then
            Dim l As Integer = Steps.GetUpperBound(0)
            Dim i As Integer
            For i = 1 To l
            Next
        End If
    End Sub
    ''' <summary>
    ''' Always writes the fixed tag "TransformSequence", not XMLTag. It writes steps 1 through Count
    ''' and always returns OK.
    ''' </summary>
    Public Function WriteToXML(ByVal inFile As cXMLFile, ByVal inTabs As Integer) As Common.FunctionResponse
        inFile.WriteNodeStart("TransformSequence", inTabs)
        For i As Integer = 1 To Count()
            Steps(i).WriteToXML(inFile, inTabs + 1)
        Next
        inFile.WriteNodeEnd("TransformSequence", inTabs)
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Starts with 100 free slots. When a step index passes the upper bound, the array grows to
    ''' that index plus 100. For 150 steps, it grows to 201 at step 101, and at the end tag it is
    ''' cut back to 150.
    ''' </summary>
    Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String)
        Dim i As Integer = 100
        ReDim Steps(i)
        i = 0
        Do Until inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "TransformStep"
                    i += 1
                    If i > Steps.GetUpperBound(0) Then ReDim Preserve Steps(i + 100)
                    ' Each step reads its own lines up to "/TransformStep" before this loop
                    ' continues.
                    Steps(i).ReadFromXML(inFile, "/TransformStep")
                Case inEndTag, "/TransformSequence"
                    ReDim Preserve Steps(i)
                    Exit Do
            End Select
        Loop

    End Sub

End Structure

End Namespace
