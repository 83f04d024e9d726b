' Represents one labelled grid line of a 2D drawing: a caption, an axis direction and a single
' coordinate Cord, plus the cLine2D that is actually drawn and written. Draw2D hands the stored
' draw properties to CLine and, when there is a caption, draws a bubble holding the caption at the
' chosen end of CLine through a rotated GDI+ transform. WriteToGraphicFile does the same for a
' graphic file, but sizes the marker from text metrics instead of device measurements. WriteToXML
' and ReadFromXML are a matched pair over the same tag names, and Duplicate deep-copies the points
' and component lines so clones can move independently.
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace Gr2D

  <cClassID("d76fe40f-fdf0-458b-9b00-8f7c797766d3")> _
  Public Class cGridLine2D
    Implements iGraphicEntity2D, IFileIO, IComparable

#Region " Member Vars:"

    'Attributes:  For Storage----------------------------------------------
    Public IDName As String
    Public Caption As String                               'Caption
    Public Direction As GridLineDirections                 'Direction
    Public GridType As GridLineTypes = GridLineTypes.Primary
    Public BubbleLoc As GridBubleLocations = GridBubleLocations.AtStart
    Public BubbleType As BasicShapeTypes = BasicShapeTypes.Circle
    ''' <summary>
    ''' Upper limit for the on-screen bubble; DrawGridMarker compares the text-based bubble size
    ''' against it after projection.
    ''' </summary>
    Public BubbleSize As Double = 24.0
    ''' <summary>
    ''' The single position of the line: an x value for an X line and a y value otherwise, as
    ''' GetRayLine and Move read it.
    ''' </summary>
    Public Cord As Double                                  'Cord Loc
    ''' <summary>
    ''' StartPt and EndPt are stored, duplicated and saved to XML, but drawing and graphic-file
    ''' output use CLine instead.
    ''' </summary>
    Public StartPt As sPoint2D
    Public EndPt As sPoint2D
    Public Snap As Boolean = True
    Public Glue As Boolean = False
    Public Selctable As Boolean = True
    Public Selected As Boolean
    Public Deletable As Boolean = True
    Public Alive As Boolean = True

    'Components-------------------------------------------------------------
    Public CLine As New cLine2D
    ''' <summary>
    ''' CLLocal and CLGlobal are kept, duplicated and saved alongside CLine; nothing else in this
    ''' class reads them.
    ''' </summary>
    Public CLLocal As New cLine2D
    Public CLGlobal As New cLine2D

    'Bookkeeping------------------------------------------------------------
    Public Tag As String

#End Region 'Member Vars:

#Region " Property Vars:"

    ''' <summary>
    ''' Line styling handed to CLine before each draw or write; WriteToGraphicFile also sets its
    ''' layer.
    ''' </summary>
    Dim myDrawProps As sDrawProperties
    ''' <summary>
    ''' Caption styling: font, colour, pen and the AllCaps flag, used by both marker routines.
    ''' </summary>
    Dim myTextProps As sTextProperties

#End Region ' Property Vars

#Region " Constructors:"
    ''' <summary>
    ''' Every constructor goes through New(Boolean), so StartPt and EndPt always exist after
    ''' construction.
    ''' </summary>
    Public Sub New()
      Me.New(True)
    End Sub
    Public Sub New(ByVal inDoInitialize As Boolean)
      StartPt = New sPoint2D
      EndPt = New sPoint2D
    End Sub
    ''' <summary>
    ''' Sets caption, direction and coordinate; GridType keeps its Primary default.
    ''' </summary>
    Public Sub New(ByVal inCap As String, ByVal inDir As GridLineDirections, ByVal inCord As Double)
      Me.New(True)
      Caption = inCap
      Direction = inDir
      Cord = inCord
    End Sub
    Public Sub New(ByVal inCap As String, ByVal inDir As GridLineDirections, ByVal inCord As Double, ByVal inType As GridLineTypes)
      Me.New(True)
      Caption = inCap
      Direction = inDir
      Cord = inCord
      GridType = inType
    End Sub
#End Region ' Constructors:

#Region " Functions:"
    Public Function Initialize() As Boolean Implements IFileIO.Initialize
      Return True
    End Function
    ''' <summary>
    ''' CLine is an empty line at the origin until a grid system sets it.
    ''' </summary>
    Public Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) Implements iGraphicEntity2D.Draw2D
      Dim MyPen As Pen = myDrawProps.GetPen
      ' CLine is restyled from this line's properties on every draw, so a change made through
      ' DrawProperties shows on the next paint.
      CLine.DrawProperties = myDrawProps

      CLine.Draw2D(inPaper, inViewer)

      ' An empty caption draws the line alone with no bubble.
      If Caption <> "" Then DrawGridMarker(inPaper, inViewer)

    End Sub
    Private Sub DrawGridMarker(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI)

      Dim Radius As Single, Bubble2D As Drawing2D.Matrix
      Dim ptInDevice As PointF, dx As Double, CapText As String = Caption, stringSize As SizeF
      Dim myPen As Pen, myFont As Font

      ' AllCaps changes only the text drawn, not the stored Caption.
      If myTextProps.AllCaps Then CapText = CapText.ToUpper()

      myPen = myTextProps.GetPen
      Dim MyBrush As New SolidBrush(myTextProps.Color)
      myFont = myTextProps.GetFont

      ' Measured in the Graphics object's units, so the bubble is sized to the string as it will
      ' be rendered.
      stringSize = inPaper.MeasureString(CapText, myFont)

      ' The line angle in degrees, used both to rotate the bubble frame and to choose which way
      ' the text faces.
      dx = CLine.AngleDeg

      Dim drawScale As Double = Math.Max(xApp.App.CurrentDrawScale, 1.0)
      ' Radius is really the bubble's diameter, because the ellipse below spans -Radius/2 to
      ' +Radius/2; it is 1.1 times the longer text side, so a 20 by 12 string gives 22.
      Radius = 1.1 * Math.Max(stringSize.Width, stringSize.Height)
      ' The size is scaled by the draw scale, which is at least 1, and converted by the viewer; if
      ' it exceeds BubbleSize, Radius is recomputed from BubbleSize divided by the draw scale, so
      ' long captions cannot grow the bubble past that cap.
      Dim deviceRadius As Double = inViewer.DeviceToProjectedW(CSng(Radius * drawScale))
      If deviceRadius > Me.BubbleSize Then
        Radius = inViewer.ProjectedToDeviceW(CSng(Me.BubbleSize / drawScale))
      End If
      Bubble2D = New Drawing2D.Matrix
      Dim locX As Single, locY As Single, offset As Single
      Dim Flip As Double
      ' Picks the end point, an offset that moves the bubble centre half a diameter past that end
      ' along the line, and Flip, the sign of the text's extra 90 degree turn.
      Select Case BubbleLoc
        Case GridBubleLocations.AtStart
          ptInDevice = inViewer.ProjectedToDevice(CLine.Pt1)
          locX = -Radius / 2
          locY = -Radius / 2
          offset = -Radius / 2

          'Readable Side
          Select Case dx
            ' At the start, angles 0 to 30 keep Flip 1 and 31 to 150 give -1; values in the gaps,
            ' such as 30.5, and anything above 150 fall to Case Else.
            Case 0.0 To 30.0
              Flip = 1
            Case 31 To 150
              Flip = -1
            Case Else
              Flip = 1
          End Select

        Case GridBubleLocations.AtEnd
          ptInDevice = inViewer.ProjectedToDevice(CLine.Pt2)
          locX = -Radius / 2
          locY = -Radius / 2
          offset = Radius / 2
          'Readable Side
          Select Case dx
            ' At the end, 0 to 150 give -1 while 151 to 190, negative angles and anything else
            ' give 1.
            Case 0.0 To 150
              Flip = -1
            Case 151 To 190
              Flip = 1
            Case Else
              Flip = 1
          End Select
        Case GridBubleLocations.None

        Case Else

      End Select
      ' Matrix calls prepend by default, so a local point is first shifted by offset along x, then
      ' rotated by -dx, then moved to the end point, which places the bubble on the line's axis
      ' just beyond that end.
      Bubble2D.Translate(ptInDevice.X, ptInDevice.Y)
      Bubble2D.Rotate(CSng(-dx))
      Bubble2D.Translate(offset, 0)
      Dim iPaperState As System.Drawing.Drawing2D.GraphicsState = inPaper.Save()
      inPaper.MultiplyTransform(Bubble2D)
      ' Drawn with the text pen and centred on the transformed origin, which is the bubble centre.
      inPaper.DrawEllipse(myPen, locX, locY, Radius, Radius)

      ' Restore clears only the Graphics. Bubble2D keeps its translate and rotate, so the
      ' text rotation is added on top and the text stays centred on the bubble.
      inPaper.Restore(iPaperState)
      ' Turns the text 90 degrees one way or the other from the line direction, about the bubble
      ' centre.
      Bubble2D.Rotate(CSng(-90.0 * Flip))
      iPaperState = inPaper.Save()
      inPaper.MultiplyTransform(Bubble2D)
      ' Centres the string on the bubble centre.
      locX = -stringSize.Width / 2
      locY = -stringSize.Height / 2
      inPaper.DrawString(CapText, myFont, MyBrush, locX, locY)

      inPaper.Restore(iPaperState)

      ' The pen, font and brush are disposed once both the bubble and the text have been drawn.
      myPen.Dispose()
      myFont.Dispose()
      MyBrush.Dispose()

    End Sub

    ''' <summary>
    ''' An X line gives a segment at x = Cord from y = 0 to y = 100000, for example
    ''' (12,0)-(12,100000) for Cord 12; a Y line gives the same along x at y = Cord; any other
    ''' direction gives Nothing.
    ''' </summary>
    Public Function GetRayLine() As cLine2D
      Select Case Direction
        Case GridLineDirections.X
          Return New cLine2D(Cord, 0, Cord, 100000)
        Case GridLineDirections.Y
          Return New cLine2D(0, Cord, 100000, Cord)
      End Select
      Return Nothing
    End Function
    Public Function Duplicate() As cGridLine2D
      ' MemberwiseClone copies the fields as they stand; the points and each non-null line are
      ' then replaced by their own Duplicate, so moving the copy does not move the original's
      ' CLine.
      Duplicate = CType(Me.MemberwiseClone, cGridLine2D)
      Duplicate.StartPt = StartPt.Duplicate
      Duplicate.EndPt = EndPt.Duplicate
      If CLine IsNot Nothing Then Duplicate.CLine = CLine.Duplicate
      If CLGlobal IsNot Nothing Then Duplicate.CLGlobal = CLGlobal.Duplicate
      If CLLocal IsNot Nothing Then Duplicate.CLLocal = CLLocal.Duplicate
    End Function
#End Region
#Region " Geometric Functions:"

    Public Function EntityType() As String Implements iGraphicEntity2D.EntityType
      Return CStr(8)

    End Function

    Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious

    End Sub
    Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds
      GetBounds = New sBounds2D

    End Function

    ''' <summary>
    ''' A grid line has one coordinate, so only the offset along its own axis moves it. An X line
    ''' takes inDx and every other direction takes inDy. The line it draws, CLine, moves by both.
    ''' </summary>
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Move
      If Me.Direction = GridLineDirections.X Then
        Me.Cord = Me.Cord + inDx
      Else
        Me.Cord = Me.Cord + inDy
      End If
      CLine.Move(inDx, inDy)

    End Sub

    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntity2D.Rotate

    End Sub

    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntity2D.Rotate

    End Sub

    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Scale
      Dim i As Integer = 0 'no scale
    End Sub

    Public Sub ScaleToFitInRectangle(ByVal inRect As cRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle

    End Sub

    Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint

    End Function

    Public Function SelectInRectangle(ByVal inRect As cRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle

    End Function

    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds

    End Sub


    ''' <summary>
    ''' Calls Rotate and then Move by Pt1, the reverse order of AlignFromLineToOrigin, so running
    ''' one after the other brings Cord and CLine back to where they started.
    ''' </summary>
    Public Sub AlignFromOriginToLine(ByVal inLine As ZENLELIX.LorvoLix.Gr2D.cLine2D) Implements iGraphicEntity2D.AlignFromOriginToLine

      Rotate(-inLine.AngleDeg())

      Move(inLine.Pt1.X, inLine.Pt1.Y)
    End Sub

    Public Sub AlignFromLineToOrigin(ByVal inRefLine As ZENLELIX.LorvoLix.Gr2D.cLine2D) Implements iGraphicEntity2D.AlignFromLineToOrigin

      Move(-inRefLine.Pt1.X, -inRefLine.Pt1.Y)

      Rotate(inRefLine.AngleDeg())

    End Sub

    Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    Public Sub Clip1(ByVal inPg As cPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    Public Sub Clip2(ByVal inRect As cRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
      Return Nothing
    End Function

    Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis

    End Sub

    Public Sub FlipAboutLine(ByVal inLine As ZENLELIX.LorvoLix.Gr2D.cLine2D) Implements iGraphicEntity2D.FlipAboutLine

    End Sub


    Public Property ArrowEnd() As ZENLELIX.LorvoLix.Gr2D.sArrowHead Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.ArrowEnd
      Get
        Return Nothing
      End Get
      Set(ByVal Value As ZENLELIX.LorvoLix.Gr2D.sArrowHead)

      End Set
    End Property

    Public Property ArrowStart() As ZENLELIX.LorvoLix.Gr2D.sArrowHead Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.ArrowStart
      Get
        Return Nothing
      End Get
      Set(ByVal Value As ZENLELIX.LorvoLix.Gr2D.sArrowHead)

      End Set
    End Property

    Public Function ReadFromGraphicFile(ByVal inGRF As ZENLELIX.LorvoLix.Gr2D.cGraphicFileReader) As ZENLELIX.LorvoLix.Common.FunctionResponse Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.ReadFromGraphicFile

    End Function
    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile

      ' The layer name is set on this line's own draw properties, so it stays set for later draws
      ' and writes.
      myDrawProps.Layer = "GridLines"
      CLine.DrawProps = myDrawProps
      CLine.WriteToGraphicFile(inGRF)
      ' The marker is written only when there is a caption.
      If Me.Caption <> "" Then WriteGridMarkerToGraphicFile(inGRF)

    End Function



    ''' <summary>
    ''' Writes the scalar fields as value lines one level in, the points as X/Y attribute lines, and
    ''' then each component line under its own XMLTag, which ReadFromXML matches by name.
    ''' </summary>
    Public Sub WriteToXML(ByRef inFile As ZENLELIX.LorvoLix.Common.cXMLFile, ByVal inTabs As Integer) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.WriteToXML
      Dim xfile As ZENLELIX.LorvoLix.Common.cXMLFile
      Dim atts() As String

      xfile = inFile
      xfile.WriteNodeStart("GridLine2D", inTabs)

      ' IDName is omitted when empty.
      If IDName <> "" Then xfile.WriteValueLine("IDName", IDName, inTabs + 1)

      xfile.WriteValueLine("Caption", Caption, inTabs + 1)
      xfile.WriteValueLine("Direction", Direction.ToString, inTabs + 1)

      xfile.WriteValueLine("Cord", xApp.DblToStr(Cord), inTabs + 1)

      xfile.WriteValueLine("BubbleSize", xApp.DblToStr(Me.BubbleSize), inTabs + 1)
      xfile.WriteValueLine("BubbleLoc", Me.BubbleLoc.ToString, inTabs + 1)

      xfile.WriteValueLine("GridType", GridType.ToString, inTabs + 1)

      ReDim atts(3)
      atts(0) = "X" : atts(1) = xApp.DblToStr(StartPt.X)
      atts(2) = "Y" : atts(3) = xApp.DblToStr(StartPt.Y)
      xfile.WriteAttributeLine("StartPt", inTabs + 1, atts)
      ReDim atts(3)
      atts(0) = "X" : atts(1) = xApp.DblToStr(EndPt.X)
      atts(2) = "Y" : atts(3) = xApp.DblToStr(EndPt.Y)
      xfile.WriteAttributeLine("EndPt", inTabs + 1, atts)

      CLine.XMLTag = "CLine" : CLine.WriteToXML(inFile, inTabs)
      CLLocal.XMLTag = "CLLocal" : CLLocal.WriteToXML(inFile, inTabs)
      CLGlobal.XMLTag = "CLGlobal" : CLGlobal.WriteToXML(inFile, inTabs)

      ' Each flag line is written only when its flag is True.
      If Snap = True Then xfile.WriteValueLine("Snap", Snap.ToString, inTabs + 1)
      If Glue = True Then xfile.WriteValueLine("Glue", Glue.ToString, inTabs + 1)
      If Selctable = True Then xfile.WriteValueLine("Selctable", Selctable.ToString, inTabs + 1)
      If Deletable = True Then xfile.WriteValueLine("Deletable", Deletable.ToString, inTabs + 1)

      xfile.WriteNodeEnd("GridLine2D", inTabs)

      xfile = Nothing

    End Sub

    ''' <summary>
    ''' Reads what WriteToXML writes, up to inEndTag or "/GridLine2D".
    ''' </summary>
    Public Sub ReadFromXML(ByRef inFile As ZENLELIX.LorvoLix.Common.cXMLFile, ByVal inEndTag As String) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D.ReadFromXML
      Dim aL() As String
      ' Reads one line per pass and dispatches on its tag; unknown tags are skipped, and the loop
      ' also stops at end of file.
      Do Until inFile.EOF()
        inFile.ReadNextLine()
        Select Case inFile.TagText
          Case "IDName"
            IDName = inFile.ValString
          Case "Caption"
            Caption = inFile.ValString
          Case "Direction"
            ' Enum.Parse throws if the stored name is not a member of the enum.
            Direction = CType([Enum].Parse(GetType(GridLineDirections), inFile.ValString), GridLineDirections)
          Case "Cord"
            Cord = inFile.ValDouble
          Case "BubbleSize"
            BubbleSize = inFile.ValDouble
          Case "BubbleLoc"
            BubbleLoc = CType([Enum].Parse(GetType(GridBubleLocations), inFile.ValString), GridBubleLocations)
          Case "GridType"
            GridType = CType([Enum].Parse(GetType(GridLineTypes), inFile.ValString), GridLineTypes)
          Case "StartPt"
            aL = inFile.AttributesPairString
            ' A missing X or Y attribute defaults to 0.
            StartPt = New sPoint2D(cXMLFile.FindDblAttrFromPairList(aL, "X", 0), cXMLFile.FindDblAttrFromPairList(aL, "Y", 0))
          Case "EndPt"
            aL = inFile.AttributesPairString
            EndPt = New sPoint2D(cXMLFile.FindDblAttrFromPairList(aL, "X", 0), cXMLFile.FindDblAttrFromPairList(aL, "Y", 0))
          Case "CLine"
            ' Only CLine is recreated when null; CLLocal and CLGlobal are used as they are, and
            ' each child reads up to its own closing tag before this loop continues.
            If CLine Is Nothing Then CLine = New cLine2D
            CLine.XMLTag = "CLine" : CLine.ReadFromXML(inFile, "/CLine")
          Case "CLLocal"
            CLLocal.XMLTag = "CLLocal" : CLLocal.ReadFromXML(inFile, "/CLLocal")
          Case "CLGlobal"
            CLGlobal.XMLTag = "CLGlobal" : CLGlobal.ReadFromXML(inFile, "/CLGlobal")
          Case "Snap"
            Snap = inFile.ValBool
          Case "Glue"
            Glue = inFile.ValBool
          Case "Selctable"
            Selctable = inFile.ValBool
          Case "Deletable"
            Deletable = inFile.ValBool
          ' inEndTag lets a caller stop on a closing tag other than the default one.
          Case inEndTag, "/GridLine2D"
            Exit Do
        End Select
      Loop
    End Sub

#End Region 'Geometric Functions:


#Region " Local Functions:"
    ''' <summary>
    ''' Sizes the marker from text metrics: CircleRad is 1.5 times the larger of text height and
    ''' width, and a copy of the line is lengthened by half of that at the bubble end. For example,
    ''' height 2 and width 6 give CircleRad 9 and a spacing of 4.5, so a circle of radius 4.5 is
    ''' centred 4.5 past the end and touches it.
    ''' </summary>
    Private Sub WriteGridMarkerToGraphicFile(ByVal inGRF As cGraphicFileWriter)

      Dim CapText As String = Caption

      If myTextProps.AllCaps Then CapText = CapText.ToUpper()

      Dim drawProps As sDrawProperties
      Dim h As Double = myTextProps.GetTextHeight
      Dim w As Double = myTextProps.GetTextWidth(CapText)
      Dim CircleRad As Double = 1.5 * Math.Max(h, w), ExtnSpacing As Double = CircleRad / 2

      ' Works on a copy so that CLine itself keeps its length.
      Dim ExtnLine As cLine2D = CLine.Duplicate
      Dim ExtnPt As sPoint2D

      ' The spacing goes in ExpandShrink's first argument for the start and its second for the
      ' end, and the marker point is taken from that same end.
      Select Case BubbleLoc
        Case GridBubleLocations.AtStart
          ExtnLine.ExpandShrink(ExtnSpacing, 0, False)
          ExtnPt = ExtnLine.Pt1
        Case GridBubleLocations.AtEnd
          ExtnLine.ExpandShrink(0, ExtnSpacing, False)
          ExtnPt = ExtnLine.Pt2
        Case GridBubleLocations.None
        Case Else
      End Select

      ' The text is written unrotated, whereas the screen marker turns with the line.
      Dim CDeg As Double = 0.0
      Dim tString As New cTextBox(CapText, ExtnPt, CDeg, False)
      tString.TextProps = Me.myTextProps
      inGRF.WriteTextBox2D(tString)

      ' The circle uses the draw properties with LineStyle set to solid, so the bubble outline is
      ' solid even when the grid line is dashed.
      drawProps = myDrawProps
      drawProps.LineStyle = Drawing2D.DashStyle.Solid

      inGRF.WriteCircle2D(ExtnPt, CircleRad / 2, drawProps)

    End Sub


    ''' <summary>
    ''' Version checks: the first test rejects values of 0 or less and values above
    ''' CUR_CLASS_VERSION, and the branch rejects anything above 1, so version 1 is the only one
    ''' read; only the start marker, the version and the end marker are read.
    ''' </summary>
    Friend Sub ReadSelf(ByVal stream As IStreamRead) Implements IFileIO.ReadSelf

      If stream Is Nothing Then Throw New cException(cException.eType.ArguementNullException)
      With stream


        .ReadStart()

        Dim ClassVersion As Integer
        .Read("ClassVersion", ClassVersion)
        If ClassVersion <= 0 OrElse ClassVersion > CUR_CLASS_VERSION Then Throw New cException(cException.eType.BadClassVersion)

        If ClassVersion <= 1 Then
          Dim i As Integer = 0
          Dim str As String = ""
        Else
          Throw New cException(cException.eType.BadClassVersion)
        End If

        .ReadEnd()
      End With
    End Sub


    ''' <summary>
    ''' Writes the runtime type name as the start marker, followed by the version, which is what
    ''' ReadSelf expects.
    ''' </summary>
    Friend Sub WriteSelf(ByVal stream As IStreamWrite) Implements IFileIO.WriteSelf
      If stream Is Nothing Then Throw New cException(cException.eType.ArguementNullException)
      With stream
        .WriteStart(Me.GetType.ToString)
        .Write("ClassVersion", CUR_CLASS_VERSION)

        .WriteEnd()
      End With
    End Sub

    Private Const CUR_CLASS_VERSION As Integer = 1


#End Region 'Local Functions:


#Region "iGraphicEntity2D"

    Public Property DrawProperties() As sDrawProperties Implements iGraphicEntity2D.DrawProperties
      Get
        Return myDrawProps
      End Get
      Set(ByVal Value As sDrawProperties)
        myDrawProps = Value
      End Set
    End Property

    Public Property IsAlive() As Boolean Implements iGraphicEntity2D.IsAlive
      Get
        Return Alive
      End Get
      Set(ByVal Value As Boolean)
        Alive = Value
      End Set
    End Property

    ''' <summary>
    ''' Exposes the public Tag field through the interface under a private name.
    ''' </summary>
    Private Property iGraphicEntity2D_Tag() As String Implements iGraphicEntity2D.Tag
      Get
        Return Me.Tag
      End Get
      Set(ByVal Value As String)
        Me.Tag = Value
      End Set
    End Property

    Public Property Edited() As Boolean Implements iGraphicEntity2D.Edited
      Get

      End Get
      Set(ByVal Value As Boolean)

      End Set
    End Property

    Public Property DisplayTag() As String Implements iGraphicEntity2D.DisplayTag
      Get
        Return ""
      End Get
      Set(ByVal Value As String)

      End Set
    End Property

    Public Property TextProperties() As sTextProperties Implements iGraphicEntity2D.TextProperties
      Get
        Return myTextProps
      End Get
      Set(ByVal Value As sTextProperties)
        myTextProps = Value
      End Set
    End Property

    Public ReadOnly Property CanSkip() As Boolean Implements IFileIO.CanSkip
      Get
        Return False
      End Get
    End Property

    ''' <summary>
    ''' Returns the runtime type name, not the GUID in the cClassID attribute.
    ''' </summary>
    Public ReadOnly Property ClassID() As String Implements IFileIO.ClassID
      Get

        Return Me.GetType.ToString

      End Get
    End Property

#End Region 'iGraphicEntity2D

  End Class

End Namespace
