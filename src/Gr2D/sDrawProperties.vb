' Holds the pen and fill settings for a 2D object and turns them into GDI+ pens and brushes.
' Values come in through the constructors, a positional string array, an XML attribute pair list
' or an IFileIO stream. They go out through WriteToXML or WriteSelf. Every GetPen overload scales
' LineWidth with GetDeviceLineThickness and then passes the pen to AdjustPenDashPattern, which
' sizes dashes from the application's basic arrow size. ReadSelf must read fields in exactly the
' order WriteSelf writes them, and each pen or brush returned is a new object that belongs to the
' caller.
Imports System.Drawing.Drawing2D
Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.ZENLELIXCommon

Namespace Gr2D
''' <summary>
''' Drawing properties for use with 2D objects
''' </summary>
''' <remarks>
'''  Some of the property items could be combined.  For instance,
'''  LineWidth is no longer independant in the code. ItIs equated with the PenWidth fof a pen
''' </remarks>
Public Structure sDrawProperties
    Implements ZENLELIX.ZENLELIXCommon.IFileIO
  'Drawing components
    Public LineColor As Color       'Outline color
    ''' <summary>
    ''' GetDeviceLineThickness multiplies this by xApp.GetBasicLineThickness to get the pen width.
    ''' </summary>
    Public LineWidth As Double      'Width of line in drawing device units
    Public LineStyle As Drawing.Drawing2D.DashStyle   'Dash style option
    Public FillColor1 As Color      'Primary fill color
    Public FillColor2 As Color      'Secondary fill color
    ''' <summary>
    ''' GetBrush treats -1 as a horizontal hatch of LineColor on white; any other value gives a
    ''' solid FillColor1 brush.
    ''' </summary>
    Public FillGradient As Integer  'Type of gradient fill
    Public Transparancy As Integer  'level of transparancy (0-255)
    Public Filled As Boolean        'Use filling
    Public Outlined As Boolean      'Is it outlined (needed for text only?)
    ''' <summary>
    ''' Every constructor and FromAttrPairList set this to "General"; only ReadSelf and Clone carry
    ''' another value.
    ''' </summary>
    Public Layer As String          'Target layer for object(CNCViewer,Block,ModelSpace, etc)  'To be depricated
    Public Visible As Boolean       'Visible indicates whether or not it should apear on screen.  This should be taken care of by Layer
    Public TextureFile As String    'Filename if a texture bitmap file should be used for drawing
    Public Textured As Boolean      'Is the object textured
    Public XMLTag As String
    ''' <summary>
    ''' Saved as text by WriteSelf and rebuilt with UpdateTextString in ReadSelf.
    ''' </summary>
    Public Params As sParameterInTextSet


    ''' <summary>
    ''' FillColor2 and FillGradient keep their default values, so GetBrush gives a solid FillColor1
    ''' brush.
    ''' </summary>
    Public Sub New(ByVal inLineColor As Color, ByVal inLineWidth As Double, ByVal inFillColor As Color, Optional ByVal isOutlined As Boolean = True, Optional ByVal isFilled As Boolean = False)
        Me.LineColor = inLineColor
        Me.LineWidth = inLineWidth
        Me.LineStyle = DashStyle.Solid
        Me.FillColor1 = inFillColor
        Me.Filled = isFilled
        Me.Outlined = isOutlined
        Me.Transparancy = 255
        Me.Layer = "General"
        Me.Visible = True

    End Sub

    ''' <summary>
    ''' FillColor1 is not set here and keeps the default Color value.
    ''' </summary>
    Public Sub New(ByVal inLineColor As Color, ByVal inLineWidth As Double)
        Me.LineColor = inLineColor
        Me.LineWidth = inLineWidth
        Me.LineStyle = DashStyle.Solid
        Me.Filled = False
        Me.Outlined = True
        Me.Visible = True
        Me.Layer = "General"
        Me.Transparancy = 255
    End Sub

    Public Sub New(ByVal inLineColor As Color)
        Me.LineColor = inLineColor
        Me.LineWidth = 1
        Me.LineStyle = DashStyle.Solid
        Me.Filled = False
        Me.Outlined = True
        Me.Visible = True
        Me.Layer = "General"
        Me.Transparancy = 255
    End Sub

    ''' <summary>
    ''' Element 0 is skipped, and element i is read only when the upper bound is at least i. For
    ''' example, five elements (upper bound 4) set LineColor, LineWidth, LineStyle and FillColor1,
    ''' while Outlined, Filled and Transparancy keep their defaults of False, False and 0, unlike
    ''' the other constructors.
    ''' </summary>
    Sub New(ByVal inAttrList() As String)
        Dim aMaxVar As Integer
        aMaxVar = inAttrList.GetUpperBound(0)

        If aMaxVar > 0 Then Me.LineColor = xApp.StringRGBToColor(inAttrList(1))
        ' The text is passed through CorrectForRegionalDecimal before CDbl, because CDbl parses
        ' with the current culture.
        If aMaxVar > 1 Then Me.LineWidth = CDbl(xApp.CorrectForRegionalDecimal(inAttrList(2)))
        ' The number is the DashStyle value, for example 0 is Solid and 1 is Dash.
        If aMaxVar > 2 Then Me.LineStyle = CInt(inAttrList(3))
        If aMaxVar > 3 Then Me.FillColor1 = xApp.StringRGBToColor(inAttrList(4))
        If aMaxVar > 4 Then Me.Outlined = Boolean.Parse(inAttrList(5))
        If aMaxVar > 5 Then Me.Filled = Boolean.Parse(inAttrList(6))
        ' CDbl gives a Double, which is rounded back to Integer on assignment.
        If aMaxVar > 6 Then Me.Transparancy = CDbl(inAttrList(7))
        If aMaxVar > 7 Then Me.TextureFile = inAttrList(8)
        If aMaxVar > 8 Then Me.Textured = Boolean.Parse(inAttrList(9))
        Me.Visible = True
        Me.Layer = "General"
    End Sub

    ''' <summary>
    ''' Builds a new value field by field with an object initializer; the copied fields are value
    ''' types or strings.
    ''' </summary>
    Public Function Clone() As sDrawProperties

        Return New sDrawProperties With _
               {.LineColor = LineColor, _
               .LineWidth = LineWidth, _
               .LineStyle = LineStyle, _
               .FillColor1 = FillColor1, _
               .FillColor2 = FillColor2, _
               .FillGradient = FillGradient, _
               .Transparancy = Transparancy, _
               .Filled = Filled, _
               .Outlined = Outlined, _
               .Layer = Layer, _
               .Visible = Visible, _
               .TextureFile = TextureFile, _
               .Textured = Textured, _
               .XMLTag = XMLTag _
               }

    End Function

    ''' <summary>
    ''' FillColor2, FillGradient, XMLTag and Params are not read here and keep their prior values.
    ''' A missing LineStyle gives 1, which is DashStyle.Dash, not Solid.
    ''' </summary>
    Public Sub FromAttrPairList(ByVal inList() As String)
        Me.LineColor = cXMLFile.FindRGBAttrFromPairList(inList, "LineColor", Color.Black)
        Me.FillColor1 = cXMLFile.FindRGBAttrFromPairList(inList, "FillColor", Color.White)
        Me.LineWidth = cXMLFile.FindDblAttrFromPairList(inList, "LineWidth", 1.0)
        Me.LineStyle = cXMLFile.FindIntAttrFromPairList(inList, "LineStyle", 1)
        ' The Outlined setting is looked up under the key "OutLined".
        Me.Outlined = cXMLFile.FindBoolAttrFromPairList(inList, "OutLined", True)
        Me.Filled = cXMLFile.FindBoolAttrFromPairList(inList, "Filled", False)
        Me.TextureFile = cXMLFile.FindStrAttrFromPairList(inList, "TextureFile", "")
        Me.Textured = cXMLFile.FindBoolAttrFromPairList(inList, "Textured", False)
        ' The attribute key is spelled "Transparency", matching WriteToXML, although the field is
        ' spelled differently.
        Me.Transparancy = cXMLFile.FindIntAttrFromPairList(inList, "Transparency", 255)

        Me.Visible = True
        Me.Layer = "General"
    End Sub

    Public Function WriteToXML(ByVal inFile As ZENLELIX.LorvoLix.Common.cXMLFile, ByVal inTabs As Integer) As ZENLELIX.LorvoLix.Common.FunctionResponse
        ' The default tag is stored back into XMLTag, so it stays set on this value after the
        ' write.
        If Me.XMLTag = "" Then Me.XMLTag = "DrawProperties"
        ' The attribute names match those FillFromAttrPairList reads, except that Outlined is
        ' written as "Outlined"; LineStyle is written as its integer value, and colours go through
        ' xApp.ColorARGBToStr.
        inFile.WriteAttributeLine(Me.XMLTag, inTabs, _
                           "LineColor", xApp.ColorARGBToStr(LineColor), _
                           "LineWidth", LineWidth.ToString, _
                           "LineStyle", CStr(CInt(LineStyle)), _
                           "FillColor", xApp.ColorARGBToStr(FillColor1), _
                           "Outlined", Outlined.ToString, _
                           "Filled", Filled.ToString, _
                           "Transparency", Transparancy.ToString, _
                           "TextureFile", TextureFile, _
                           "Textured", Textured.ToString)
    End Function

    ''' <summary>
    ''' Stores inTag in XMLTag for good before delegating, so later calls to the two-argument
    ''' overload reuse it.
    ''' </summary>
    Public Function WriteToXML(ByVal inFile As ZENLELIX.LorvoLix.Common.cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) As ZENLELIX.LorvoLix.Common.FunctionResponse
        Me.XMLTag = inTag
        WriteToXML(inFile, inTabs)
    End Function
    Public Sub InvertColors()
        ' Only LineColor and FillColor1 are inverted; FillColor2 is left as it is.
        Me.LineColor = xApp.InvertColor(Me.LineColor)
        Me.FillColor1 = xApp.InvertColor(Me.FillColor1)
    End Sub

    Public Function GetDeviceLineThickness() As Single
        ' For example, a LineWidth of 2 with a basic thickness of 0.5 gives a pen width of 1.0.
        GetDeviceLineThickness = CSng(Me.LineWidth * xApp.GetBasicLineThickness)
        If xApp.App.OutputDevice = OutputDevices.GDIPlus Then
        End If

    End Function
    Public Function GetPen() As Pen
        Dim aPen As Pen
        Dim aWidth As Single = GetDeviceLineThickness()
        aPen = New Pen(Me.LineColor, aWidth)
        aPen.DashStyle = Me.LineStyle
        ' A length of 0 never meets the short-line test in AdjustPenDashPattern, so the dash
        ' pattern follows the spacing rule.
        AdjustPenDashPattern(aPen, CSng(0.0))
        Return aPen
    End Function

    Public Function GetPen(ByVal isHidden As Boolean) As Pen
        Dim aPen As Pen
        Dim aWidth As Single = GetDeviceLineThickness()
        aPen = New Pen(Me.LineColor, aWidth)
        If isHidden Then
            ' A hidden line is always dashed, whatever LineStyle holds.
            aPen.DashStyle = DashStyle.Dash
        Else
            aPen.DashStyle = Me.LineStyle
        End If
        AdjustPenDashPattern(aPen, CSng(0.0))
        Return aPen
    End Function

    Public Function GetPen(ByVal isHidden As Boolean, ByVal inlength As Single) As Pen
        Dim aPen As Pen
        Dim aWidth As Single = GetDeviceLineThickness()
        aPen = New Pen(Me.LineColor, aWidth)
        If isHidden Then
            aPen.DashStyle = DashStyle.Dash
        Else
            aPen.DashStyle = Me.LineStyle
        End If
        ' Passing the real length lets a dashed line that is too short for two full spacings get a
        ' pattern that fits it.
        AdjustPenDashPattern(aPen, inlength)
        Return aPen
    End Function

    ''' <summary>
    ''' GDI+ measures dash pattern entries in multiples of pen width, so each entry is divided by
    ''' the width to keep dashes at a steady device size. For example, an arrow size of 5 and a
    ''' width of 2 give a spacing of 4*5/2 = 10 and a Dash pattern of {2.5, 2.5}, which is 5 device
    ''' units per dash and gap.
    ''' </summary>
    Private Sub AdjustPenDashPattern(ByRef inPen As Pen, ByVal inLength As Single)
        Dim aDashSpacing As Single
        Dim aWidth As Double = inPen.Width
        ' Widths below 1 count as 1, so a zero-width pen causes no division by zero and thin pens
        ' don't get oversized patterns.
        If aWidth < 1 Then aWidth = 1

        'Adjust the dash pattern to zoom level
        Dim aArrowSize As Double = xApp.GetBasicArrowSize
        aDashSpacing = 4 * aArrowSize / aWidth  'Spacing equal to 2 arrow spacings, modified for the current screen setting
        ' The clamp keeps the spacing between 2 and 200 pen widths at any zoom.
        If aDashSpacing < 2 Then aDashSpacing = 2
        If aDashSpacing > 200 Then aDashSpacing = 200
        Select Case inPen.DashStyle
            ' Solid, Dot and Custom keep the pattern GDI+ gives for the DashStyle already set.
            Case DashStyle.Solid

            Case DashStyle.Dash
                ' For example, a width of 2, a spacing of 10 and a length of 30 give 30 > 2 and 30
                ' < 40, so each entry is 0.2*30/2 = 3, that is 6 device units, and five dashes and
                ' gaps span the line.
                If inLength > aWidth And inLength < 2 * aDashSpacing * aWidth Then
                    inPen.DashPattern = {CSng(0.2 * inLength / aWidth), CSng(0.2 * inLength / aWidth)}
                Else
                    inPen.DashPattern = {CSng(0.25 * aDashSpacing), CSng(0.25 * aDashSpacing)}
                End If
            Case DashStyle.DashDot
                ' The pattern is a dash one spacing long, then a gap, a short dash and a gap, each
                ' a quarter of the spacing.
                inPen.DashPattern = {CSng(aDashSpacing), CSng(0.25 * aDashSpacing), CSng(0.25 * aDashSpacing), CSng(0.25 * aDashSpacing)}

            Case DashStyle.DashDotDot
                ' The pattern is one long dash of the full spacing followed by short entries of a
                ' fifth of the spacing each.
                inPen.DashPattern = {CSng(aDashSpacing), CSng(0.2 * aDashSpacing), CSng(0.2 * aDashSpacing), CSng(0.2 * aDashSpacing), CSng(0.2 * aDashSpacing)}

            Case DashStyle.Dot

            Case DashStyle.Custom

        End Select

    End Sub

    Public Function GetBrush() As Brush
        Dim aBrush As Brush = New SolidBrush(Me.FillColor1)
        ' The solid brush already made is disposed before it is replaced, so it does not linger
        ' until finalisation.
        If Me.FillGradient = -1 Then aBrush.Dispose() : aBrush = New Drawing.Drawing2D.HatchBrush(Drawing.Drawing2D.HatchStyle.Horizontal, LineColor, Color.White)
        Return aBrush
    End Function

    ''' <summary>
    ''' Returns Nothing when no file is named or the image cannot be loaded as a Bitmap. Errors are
    ''' swallowed, so callers must check for Nothing.
    ''' </summary>
    Public Function GetTextureBrush() As TextureBrush
        If Me.TextureFile <> "" Then
            Try
                Dim aBitmap As Bitmap
                aBitmap = Image.FromFile(Me.TextureFile, True)
                Dim aTextureBrush As TextureBrush = New TextureBrush(aBitmap)
                aBitmap.Dispose()
                ' Tile repeats the image to cover the whole filled area.
                aTextureBrush.WrapMode = Drawing.Drawing2D.WrapMode.Tile
                Return aTextureBrush
            Catch e As Exception

            End Try
        End If
        Return Nothing
    End Function

#Region "  Save / Restore  "

    Public Function Initialize() As Boolean Implements ZENLELIXCommon.IFileIO.Initialize
        Return True
    End Function

    ''' <summary>
    ''' Returning False tells the IFileIO reader that this object cannot be skipped.
    ''' </summary>
    Public ReadOnly Property CanSkip() As Boolean Implements ZENLELIXCommon.IFileIO.CanSkip
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' This is the namespace-qualified type name, so renaming or moving the structure changes the
    ''' stored ID.
    ''' </summary>
    Public ReadOnly Property ClassID() As String Implements ZENLELIXCommon.IFileIO.ClassID
        Get
            Return Me.GetType.ToString
        End Get
    End Property

    ''' <summary>
    ''' Only ClassVersion 1 is accepted, and fields are read in the order WriteSelf writes them. Any
    ''' error inside the Try, including a bad version, is passed on to the caller, as is a Nothing
    ''' stream.
    ''' </summary>
    Friend Sub ReadSelf(ByVal stream As IStreamRead) Implements ZENLELIXCommon.IFileIO.ReadSelf

        Dim version As Integer
        If stream Is Nothing Then Throw New ZENLELIXCommon.cException(cException.eType.NothingError)
        Try
            With stream
                .Read("ClassVersion", version)
                ' Only version 1 passes this test.
                If Not (version > 0 AndAlso version <= 1) Then Throw New ZENLELIXCommon.cException(ZENLELIXCommon.cException.eType.ReadError)
                If version <= 1 Then
                    Dim val As Integer
                    Dim sval As String = ""
                    .Read("LineColor", val)
                    ' Colours are stored as ARGB integers, so alpha comes back along with RGB.
                    Me.LineColor = Color.FromArgb(val)
                    .Read("LineWidth", Me.LineWidth)
                    .Read("LineStyle", sval)
                    ' LineStyle is stored as the enum name and parsed ignoring case; a name that
                    ' is not a DashStyle member throws.
                    Me.LineStyle = CType(System.Enum.Parse(GetType(System.Drawing.Drawing2D.DashStyle), sval, True), System.Drawing.Drawing2D.DashStyle)
                    .Read("FillColor1", val)
                    Me.FillColor1 = Color.FromArgb(val)
                    .Read("FillColor2", val)
                    Me.FillColor2 = Color.FromArgb(val)
                    .Read("FillGradient", Me.FillGradient)
                    .Read("Transparancy", Me.Transparancy)
                    .Read("Filled", Me.Filled)
                    .Read("Outlined", Me.Outlined)
                    .Read("Layer", Me.Layer)
                    .Read("Visible", Me.Visible)
                    .Read("TextureFile", Me.TextureFile)
                    .Read("Textured", Me.Textured)
                    .Read("XMLTag", Me.XMLTag)
                    .Read("Params", sval)
                    Params.UpdateTextString(sval)
                Else
                    Throw New ZENLELIXCommon.cException(ZENLELIXCommon.cException.eType.ReadError)
                End If
            End With
        Catch ex As Exception
            Throw
        End Try

    End Sub

    Friend Sub WriteSelf(ByVal stream As ZENLELIXCommon.IStreamWrite) Implements ZENLELIXCommon.IFileIO.WriteSelf

        If stream Is Nothing Then Throw New ZENLELIXCommon.cException(cException.eType.NothingError)
        With stream
            ' The version comes first; changing the order or the set of fields needs a new version
            ' and a matching branch in ReadSelf.
            .Write("ClassVersion", 1)
            .Write("LineColor", Me.LineColor.ToArgb)
            .Write("LineWidth", Me.LineWidth)
            ' The enum name is written rather than its number; ReadSelf parses it back by name.
            .Write("LineStyle", Me.LineStyle.ToString)
            .Write("FillColor1", Me.FillColor1.ToArgb)
            .Write("FillColor2", Me.FillColor2.ToArgb)
            .Write("FillGradient", Me.FillGradient)
            .Write("Transparancy", Me.Transparancy)
            .Write("Filled", Me.Filled)
            .Write("Outlined", Me.Outlined)
            .Write("Layer", Me.Layer)
            .Write("Visible", Me.Visible)
            .Write("TextureFile", Me.TextureFile)
            .Write("Textured", Me.Textured)
            .Write("XMLTag", Me.XMLTag)
            .Write("Params", Me.Params.ToString)
        End With

    End Sub

#End Region

End Structure
End Namespace
