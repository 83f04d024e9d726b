' Draws and stores a dimension line: a measured span from Pt1 to Pt2 with a caption, arrowheads
' and optional leader ticks, placed at an offset given by Pt3. Draw2D picks the drawing path from
' the on-screen distance between Pt1 and Pt3. At zero it draws directly along Pt1–Pt2. Otherwise
' it builds a parallel, zero-offset copy, draws that, and adds the two extension lines. The
' points, the drawing properties and the edit snapshot (Edited and the *Prev fields) are written
' to and read from XML in one tag layout; Move, Rotate, Scale and Flip act on all three points
' together.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.ZENLELIXCommon

Namespace Gr2D

  <cClassIDAttribute("51cb9058-1c2a-4c69-905c-a54ac6881f53")>
  Partial Public Class cDimLine2D
    Implements iGraphicEntity2D

    ' Pt3 is used to define the location of the dimension line and text.
    ' This point can be the same as Pt1 or Pt2 or anywhere in between.

    Public IDName As String
    Public ParentID As String
    Public Caption As String
    Public Pt1 As sPoint2D
    Public Pt2 As sPoint2D
    Public Pt3 As sPoint2D
    ''' <summary>
    ''' Filled only when a caption is drawn: X1/Y1 hold the caption's centre in projected
    ''' coordinates, and Width/Height hold its measured size converted from device units.
    ''' </summary>
    Public DrawnRect As cRectangle2D
    Public Arrow1 As sArrowHead       'Can not be iArrowHead as UDT can not be public in an interface
    Public Arrow2 As sArrowHead
    Public DrawProps As sDrawProperties
    Public TextProps As sTextProperties
    Public MembTag As String
    Public DispTag As String
    ''' <summary>
    ''' Draw2PointDimLine draws nothing unless this is True and Caption is not empty.
    ''' </summary>
    Public Alive As Boolean
    Public Tag As String
    Public XMLTag As String

    Public Edited As Boolean              'Needed by XGraph010 only
    Public Pt1Prev As sPoint2D            'Needed by XGraph010 only
    Public Pt2Prev As sPoint2D            'Needed by XGraph010 only
    Public Pt3Prev As sPoint2D            'Needed by XGraph010 only
    Public CapPrev As String              'Needed by XGraph010 only


    Sub New()
      Me.New(True)
    End Sub

    Sub New(inCap As String)
      Me.New(True)
      Caption = inCap
    End Sub

    Sub New(inCap As String, inPt1 As sPoint2D, inPt2 As sPoint2D, inPt3 As sPoint2D)
      Me.New(inCap)
      Pt1 = inPt1
      Pt2 = inPt2
      Pt3 = inPt3
    End Sub

    ''' <summary>
    ''' Pt3 is set equal to Pt1, so the offset is zero and Draw2D takes the two-point path.
    ''' </summary>
    Sub New(inCap As String, X1 As Double, Y1 As Double, X2 As Double, Y2 As Double)
      Me.New(inCap)
      Pt1.X = X1
      Pt1.Y = Y1
      Pt2.X = X2
      Pt2.Y = Y2
      Pt3 = Pt1
    End Sub


    ''' <summary>
    ''' Pt3 becomes the start of the Pt1–Pt2 line shifted sideways by inOffset, so the dimension is
    ''' drawn parallel to the measured span at that distance.
    ''' </summary>
    Sub New(inCap As String, X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, inOffset As Double)
      Me.New(inCap)
      Pt1.X = X1
      Pt1.Y = Y1
      Pt2.X = X2
      Pt2.Y = Y2

      Dim mm As New cLine2D(Pt1, Pt2)

      mm = mm.GetOffsetLine(inOffset)
      Pt3 = mm.Pt1
    End Sub

    '==================================================================================================
    ' Drawing
    '==================================================================================================

    Public Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) Implements iGraphicEntity2D.Draw2D
      Dim lOffset As Double

      ' The offset is the Pt1–Pt3 distance converted to device height, so the choice between the
      ' two paths follows the current zoom.
      lOffset = inViewer.ProjectedToDeviceH(Pt1.DistanceFromPoint(Pt3))
      If Val(lOffset).Equals(Double.NaN) Then
        Exit Sub
      End If

      ' A zero offset means Pt3 sits on Pt1, so the line is drawn where it is measured; any other
      ' offset needs extension lines back to the measured points.
      If IsEqual(lOffset, 0) Then
        Call Draw2PointDimLine(inPaper, inViewer)
      Else
        Call Draw3PointDimLine(inPaper, inViewer)
      End If
    End Sub

    ''' <summary>
    ''' Overwrites the Pt3 field with the foot of the offset dimension line, so after the first draw
    ''' the stored Pt3 lies on that line.
    ''' </summary>
    Private Sub Draw3PointDimLine(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI)
      Dim A As cDimLine2D
      Dim lArrowHt As Double
      Dim Ldim As cLine2D
      Dim LDimPt2 As sPoint2D
      Dim LOffsetPt As sPoint2D

      Dim lDimLine As New cLine2D(Pt1, Pt2)

      ' Moving the copy of Pt3 into the frame of Pt1–Pt2 (Pt1 at the origin, line along X) turns
      ' its Y into the signed perpendicular distance from the measured line, which is the shift
      ' applied next.
      LOffsetPt = Pt3
      LOffsetPt.AlignFromLineToOrigin(lDimLine)
      lDimLine = lDimLine.GetOffsetLine(-LOffsetPt.Y)
      LDimPt2 = lDimLine.Pt2
      Pt3 = lDimLine.Pt1


      ' A temporary dimension whose Pt1 and Pt3 are the same point has zero offset, so its Draw2D
      ' takes the two-point path; its leaders are turned off because the extension lines drawn
      ' below take their place.
      A = New cDimLine2D(Caption, Pt3, LDimPt2, Pt3)
      With A
        .Arrow1 = Arrow1
        .Arrow2 = Arrow2
        .Arrow1.ShowLeader = False
        .Arrow2.ShowLeader = False
        .DrawProps = DrawProps
        .TextProps = TextProperties
        Call .Draw2D(inPaper, inViewer)
      End With

      Ldim = New cLine2D
      ' The basic arrow size is in device units; it is converted to projected height so the
      ' extension-line adjustments scale with the view.
      lArrowHt = xApp.GetBasicArrowSize()
      lArrowHt = inViewer.DeviceToProjectedH(lArrowHt)

      With Ldim
        .Alive = True
        .DrawProps = DrawProps
        ' The first extension line runs from the measured Pt1 to the dimension line's start, and
        ' the second from Pt2 to the dimension line's end. ExpandShrink adjusts each one by
        ' amounts based on the arrow size before it is drawn.
        .Pt1 = Pt1
        .Pt2 = Pt3

        .ExpandShrink(-2 * lArrowHt, lArrowHt, False)
        .Draw2D(inPaper, inViewer)

        .Pt1 = Pt2
        .Pt2 = LDimPt2
        .ExpandShrink(-2 * lArrowHt, lArrowHt, False)
        .Draw2D(inPaper, inViewer)
      End With

    End Sub

    Private Sub Draw2PointDimLine(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI)
      Dim LineAngle As Double
      Dim LenSeg As Double
      Dim LenTxtDM As Double
      Dim HtTxtDM As Double
      Dim mStr As String
      Dim mDimFont As Font
      Dim X As Double, Y As Double
      Dim I As Integer, K As Integer
      Dim SegFlag() As cLine2D
      Dim TransDimLine As cLine2D
      Dim P1 As sPoint2D, P2 As sPoint2D
      Dim tLine As cLine2D
      Dim Pen As Pen
      Dim tTxtRect As cRectangle2D
      Dim tDevCapRect As SizeF
      Dim DimLine As cLine2D       'A simple line, 2D (X,Y) cartesian model coords.
      Dim SapTextSize As SizeF
      Dim SpacerGap As Double
      Dim Ay As Double
      Dim TxtPos As PointF
      Dim ArrowHead As sArrowHead
      Dim ArrowOut As Boolean
      Dim LeaderEnd As Double
      Dim txMat As System.Drawing.Drawing2D.Matrix
      Dim VAlign As VerAlignTypes
      Dim IntAngle As Double
      Dim Brush As Brush
      Dim NewCenter As sPoint2D

      ' An empty caption or a dead entity draws nothing, leaving DrawnRect unchanged.
      If Caption <> "" And Alive = True Then

        mStr = Caption
        If TextProps.AllCaps Then
          mStr = mStr.ToUpper()
        End If
        mDimFont = TextProps.GetFont()
        ' Caption width and height are measured in device units with the actual font, after any
        ' upper-casing, so the placement below matches what DrawString renders.
        tDevCapRect = inPaper.MeasureString(mStr, mDimFont)
        LenTxtDM = tDevCapRect.Width
        HtTxtDM = tDevCapRect.Height

        DimLine = New cLine2D(Pt1, Pt2)
        LineAngle = DimLine.AngleDeg()


        'Need to localize within the DimLine length evaluation

        P1 = New sPoint2D
        P2 = New sPoint2D
        ' When the truncated angle falls in 100..280 or -280..-30, the ends are swapped so the
        ' line is drawn from P2 toward P1. For example, an angle of 180 is in the first range, so
        ' P1 takes Pt2 and the caption baseline follows the swapped direction.
        IntAngle = Int(LineAngle)
        If (IntAngle >= 100 AndAlso IntAngle <= 280) OrElse (IntAngle >= -280 AndAlso IntAngle <= -30) Then
          P1 = Pt2
          P2 = Pt1
        Else
          P1 = Pt1
          P2 = Pt2
        End If

        DimLine = New cLine2D(P1, P2)
        LineAngle = DimLine.AngleDeg()


        tLine = DimLine.GetOffsetLine(DimLine.Pt1)
        ' From here on, lengths are in device units; LenSeg is the on-screen length of the
        ' dimension line.
        TransDimLine = inViewer.ProjectedToDevice(tLine)

        SapTextSize = inPaper.MeasureString("X", mDimFont)

        SpacerGap = SapTextSize.Width
        ' Ay is a quarter of the height of one "X" in the caption font.
        Ay = 0.25 * SapTextSize.Height
        LenSeg = TransDimLine.Length()

        ' LeaderEnd is the room reserved for arrowheads: three times the arrow's X scale times the
        ' basic arrow size.
        LeaderEnd = 3 * Arrow1.ScaleX * xApp.GetBasicArrowSize()

        ArrowOut = False
        '1.  If the line is long enough text at the selected Halign and Valign pos, then place it there with any interrup.
        '2.  If line is long enough and valign is outbot then place the text at the selected HAlign location in side the line on the 
        '       outbot side even if it is not long enough.
        '3.  If not long enough for the text in the line, use the arrow head length for long enough.
        '4.  If not long enough with the arrowheads, then make it long enough, use top-arrow only in the middle and show the leaders.
        '5.  If valign is OutBot and not long enough then treat it as any other cases using the text length

        VAlign = TextProps.VAlign

        ' X is the caption's left edge, measured along the line from its start. For Left: with
        ' LenSeg 200, caption width 60 and LeaderEnd 30, 90 < 200 gives X = 70, centring the
        ' caption. If even LeaderEnd does not fit and VAlign is not OutBot, ArrowOut is set and
        ' the arrows are drawn pointing in from outside.
        Select Case TextProps.HAlign
          Case HorAlignTypes.Left
            If LenTxtDM + LeaderEnd < LenSeg Then
              X = (LenSeg - LenTxtDM) / 2
              If TextProps.VAlign = VerAlignTypes.OutBot Then
                Y = -(Ay + 0.5 * HtTxtDM)
              End If
            ElseIf TextProps.VAlign = VerAlignTypes.OutBot Then
              X = (LenSeg - LenTxtDM) / 2
              Y = 0.5 * HtTxtDM
            ElseIf LeaderEnd < LenSeg Then
              X = (LenSeg - LenTxtDM) / 2
              VAlign = VerAlignTypes.Top
            Else
              ArrowOut = True
              X = (LenSeg - LenTxtDM) / 2
            End If

          Case HorAlignTypes.Middle
            X = LeaderEnd / 2

          Case HorAlignTypes.Center
            X = (LenSeg - LenTxtDM) / 2

          Case HorAlignTypes.Far
            X = -LenTxtDM

          Case HorAlignTypes.FarOut
            X = LenSeg

          Case HorAlignTypes.Right
            X = LenSeg - LenTxtDM - LeaderEnd

        End Select

        ' Y is the caption's top edge relative to the line, in device units. Negative values lift
        ' the text so it straddles or sits above the line; for example, Middle puts the line
        ' through the text's mid-height.
        Select Case VAlign
          Case VerAlignTypes.Center
            If X > 0 Then
              Y = -0.5 * HtTxtDM
            ElseIf ArrowOut Then
              Y = -HtTxtDM
            Else
              Y = -0.5 * HtTxtDM
            End If

          Case VerAlignTypes.Middle
            Y = -0.5 * HtTxtDM

          Case VerAlignTypes.InBot
            Y = 0.1 * HtTxtDM

          Case VerAlignTypes.OutBot
            Y = 0.5 * HtTxtDM

          Case VerAlignTypes.Top
            Y = -HtTxtDM

          Case VerAlignTypes.OutTop
            Y = -1.5 * HtTxtDM
        End Select

        ' SegFlag(0) is a placeholder; only entries 1 to K are drawn by the loop further down.
        tTxtRect = New cRectangle2D(X, Y, LenTxtDM, HtTxtDM)
        ReDim SegFlag(0)
        SegFlag(0) = New cLine2D(0, 0, 1, 0)

        ' If the caption rectangle spans the line vertically and lies fully between its ends, the
        ' line is split around it. With X 70, width 60 and LenSeg 200, the segments are 0..70 and
        ' 130..200.
        If tTxtRect.Y1 < 0 And tTxtRect.GetY2() > 0 And (tTxtRect.X1 > 0 And tTxtRect.GetX2() < LenSeg) Then
          K = 2
          ReDim SegFlag(K)
          SegFlag(1) = New cLine2D(0, 0, tTxtRect.X1, 0)
          SegFlag(2) = New cLine2D(tTxtRect.GetX2(), 0, LenSeg, 0)
        ElseIf ArrowOut Then
          K = 2
          ReDim SegFlag(K)
          SegFlag(1) = New cLine2D(-LeaderEnd, 0, 0, 0)
          SegFlag(2) = New cLine2D(LenSeg, 0, LenSeg + LeaderEnd, 0)
        Else
          K = 1
          ReDim SegFlag(K)
          SegFlag(K) = New cLine2D(0, 0, LenSeg, 0)
        End If

        ' The negated angle is used for the GDI+ rotation below and is also passed to the
        ' arrowheads, so the whole figure shares one orientation.
        LineAngle = -LineAngle

        txMat = New System.Drawing.Drawing2D.Matrix()
        ' Translating to the line's device start and then rotating lets the segments and caption
        ' use the local coordinates computed above, where the line lies along +X from the origin.
        txMat.Translate(CSng(TransDimLine.Pt1.X), CSng(TransDimLine.Pt1.Y))
        txMat.Rotate(CSng(LineAngle))
        ' The graphics state is saved so that it can be restored before the arrowheads, which are
        ' drawn from P1 and P2 without the local transform.
        Dim iPaperState As System.Drawing.Drawing2D.GraphicsState = inPaper.Save()
        inPaper.MultiplyTransform(txMat)

        Pen = DrawProps.GetPen()
        For I = 1 To K
          inPaper.DrawLine(Pen, SegFlag(I).Pt1F, SegFlag(I).Pt2F)
        Next

        '=================

        Brush = TextProps.GetBrush

        TxtPos = New PointF(CSng(X), CSng(Y))

        If TextProps.Visible Then
          inPaper.DrawString(mStr, mDimFont, Brush, TxtPos)
        End If


        ' The caption centre is taken from local coordinates back to device coordinates: rotated
        ' by the original angle and moved to the line's device start. It is then converted to
        ' projected coordinates for DrawnRect.
        NewCenter = New sPoint2D
        With NewCenter
          .X = TxtPos.X + tDevCapRect.Width / 2
          .Y = TxtPos.Y + tDevCapRect.Height / 2
          .Rotate(-LineAngle)
          .Move(TransDimLine.Pt1.X, TransDimLine.Pt1.Y)
          .X = inViewer.DeviceToProjectedX(.X)
          .Y = inViewer.DeviceToProjectedY(.Y)
        End With
        With DrawnRect
          .X1 = NewCenter.X
          .Y1 = NewCenter.Y
          .Width = inViewer.DeviceToProjectedW(tDevCapRect.Width)
          .Height = inViewer.DeviceToProjectedH(tDevCapRect.Height)
        End With

        inPaper.Restore(iPaperState)

        Brush = New SolidBrush(DrawProps.LineColor)
        ' With ArrowOut, the Boolean flag passed to each arrowhead is the reverse of the normal
        ' case, matching arrows that point in from outside the span.
        If ArrowOut Then
          Arrow1.Draw2D(inPaper, inViewer, P1, False, LineAngle, DrawProps.LineColor, Pen, Brush)
          Arrow2.Draw2D(inPaper, inViewer, P2, True, LineAngle, DrawProps.LineColor, Pen, Brush)
        Else
          Arrow1.Draw2D(inPaper, inViewer, P1, True, LineAngle, DrawProps.LineColor, Pen, Brush)
          Arrow2.Draw2D(inPaper, inViewer, P2, False, LineAngle, DrawProps.LineColor, Pen, Brush)
        End If

        ' Leader ticks are drawn at the original Pt1 and Pt2, not at the swapped P1/P2, and use a
        ' fixed Tick head rather than Arrow1 or Arrow2.
        ArrowHead = New sArrowHead(eArrowHeadTypes.Tick, 1, 2)
        If Arrow1.ShowLeader Then
          ArrowHead.Draw2D(inPaper, inViewer, Pt1, True, LineAngle, DrawProps.LineColor, Pen, Brush)
        End If
        If Arrow2.ShowLeader Then
          ArrowHead.Draw2D(inPaper, inViewer, Pt2, False, LineAngle, DrawProps.LineColor, Pen, Brush)
        End If

        Pen.Dispose()
        Brush.Dispose()
        mDimFont.Dispose()

        txMat.Dispose()

      End If

    End Sub

    Public Property DrawProperties() As sDrawProperties Implements iGraphicEntity2D.DrawProperties
      Get
        Return DrawProps
      End Get
      Set(Value As sDrawProperties)
        DrawProps = Value
      End Set
    End Property
    Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds
      ' The bounds start from a value built with 0.0 and are then widened by all three points, so
      ' Pt3's offset is included.
      GetBounds = New sBounds2D(0.0) : UpdateBounds(GetBounds)
    End Function

    Public Sub Move(inDx As Double, inDy As Double) Implements iGraphicEntity2D.Move
      Pt1.Move(inDx, inDy)
      Pt2.Move(inDx, inDy)
      Pt3.Move(inDx, inDy)
    End Sub

    ''' <summary>
    ''' Rotate, Scale and Move transform all three points alike, keeping Pt3's offset consistent
    ''' with the span.
    ''' </summary>
    Public Sub Rotate(inAngle As Double) Implements iGraphicEntity2D.Rotate
      Pt1.Rotate(inAngle)
      Pt2.Rotate(inAngle)
      Pt3.Rotate(inAngle)
    End Sub

    Public Sub Rotate(inCX As Double, inCY As Double) Implements iGraphicEntity2D.Rotate
      Pt1.Rotate(inCX, inCY)
      Pt2.Rotate(inCX, inCY)
      Pt3.Rotate(inCX, inCY)
    End Sub

    Public Sub Scale(inSx As Double, inSy As Double) Implements iGraphicEntity2D.Scale
      Pt1.Scale(inSx, inSy)
      Pt2.Scale(inSx, inSy)
      Pt3.Scale(inSx, inSy)
    End Sub

    Public Sub ScaleToFitInRectangle(inRect As cRectangle2D, inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle

    End Sub

    Public Function SelectAtPoint(inX As Double, inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint

    End Function

    Public Function SelectInRectangle(inRect As cRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle

    End Function


    ''' <summary>
    ''' Grows the passed-in bounds by each point in turn; the caller owns and seeds the bounds.
    ''' </summary>
    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds
      Call Pt1.UpdateBounds(inBound)
      Call Pt2.UpdateBounds(inBound)
      Call Pt3.UpdateBounds(inBound)
    End Sub

    '==================================================================================================
    ' Needed to make this store and retrieve from a file
    '==================================================================================================
    Public Sub WriteToXML(ByRef inFile As cXMLFile, inTabs As Integer) Implements iGraphicEntity2D.WriteToXML

      ' A blank XMLTag falls back to "DimLine"; ReadFromXML applies the same default, so its
      ' closing-tag check matches what is written here.
      If XMLTag = "" Then
        XMLTag = "DimLine"
      End If

      With inFile

        .WriteNodeStart(XMLTag, inTabs)

        ' Text values are written only when non-empty, and the three points are written every
        ' time.
        If IDName <> "" Then
          .WriteValueLine("IDName", IDName, inTabs + 1)
        End If

        If Caption <> "" Then
          .WriteValueLine("Caption", Caption, inTabs + 1)
        End If

        If MembTag <> "" Then
          .WriteValueLine("MembTag", MembTag, inTabs + 1)
        End If

        If Tag <> "" Then
          .WriteValueLine("Tag", Tag, inTabs + 1)
        End If

        .WriteAttributeLine("Pt1", inTabs + 1, "X", DblToStr(Pt1.X), "Y", DblToStr(Pt1.Y))
        .WriteAttributeLine("Pt2", inTabs + 1, "X", DblToStr(Pt2.X), "Y", DblToStr(Pt2.Y))
        .WriteAttributeLine("Pt3", inTabs + 1, "X", DblToStr(Pt3.X), "Y", DblToStr(Pt3.Y))

        ' When a display tag is set, it is written in place of the drawing, text and arrow
        ' properties.
        If DispTag <> "" Then
          .WriteValueLine("DispTag", DispTag, inTabs + 1)
        Else
          DrawProps.WriteToXML(inFile, inTabs + 1)
          TextProps.WriteToXML(inFile, (inTabs + 1))
          Arrow1.WriteToXML("Arrow1", inFile, inTabs + 1)
          Arrow2.WriteToXML("Arrow2", inFile, inTabs + 1)
        End If

        '' Put this in because of XGraph010 bug
        If Edited Then
          .WriteValueLine("Edited", Edited.ToString(), inTabs + 1)
          .WriteAttributeLine("Pt1Prev", inTabs + 1, "X", DblToStr(Pt1Prev.X), "Y", DblToStr(Pt1Prev.Y))
          .WriteAttributeLine("Pt2Prev", inTabs + 1, "X", DblToStr(Pt2Prev.X), "Y", DblToStr(Pt2Prev.Y))
          .WriteAttributeLine("Pt3Prev", inTabs + 1, "X", DblToStr(Pt3Prev.X), "Y", DblToStr(Pt3Prev.Y))
          .WriteValueLine("CapPrev", CapPrev, inTabs + 1)
        End If

        .WriteNodeEnd(XMLTag, inTabs)

      End With

    End Sub

    ''' <summary>
    ''' Reads what WriteToXML writes, up to inEndTag or the closing tag.
    ''' </summary>
    Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) Implements iGraphicEntity2D.ReadFromXML
      Dim aL() As String
      If XMLTag = "" Then XMLTag = "DimLine"
      ' Reads line by line until the end tag, "/" plus XMLTag, or end of file. Tags it does not
      ' recognise are skipped, and fields without a tag in the file keep their current values.
      Do Until inFile.EOF()
        inFile.ReadNextLine()
        Select Case inFile.TagText
          Case "IDName"
            IDName = inFile.ValString
          Case "Caption"
            Caption = inFile.ValString
          Case "MembTag"
            MembTag = inFile.ValString
          Case "Tag"
            Tag = inFile.ValString
          Case "Pt1", "Pt2", "Pt3", "Pt1Prev", "Pt2Prev", "Pt3Prev"
            aL = inFile.AttributesPairString
            ' A point missing an X or Y attribute gets 0 for that coordinate.
            Dim aPt As New sPoint2D(cXMLFile.FindDblAttrFromPairList(aL, "X", 0), cXMLFile.FindDblAttrFromPairList(aL, "Y", 0))
            Select Case inFile.TagText
              Case "Pt1" : Pt1 = aPt
              Case "Pt2" : Pt2 = aPt
              Case "Pt3" : Pt3 = aPt
              Case "Pt1Prev" : Pt1Prev = aPt
              Case "Pt2Prev" : Pt2Prev = aPt
              Case "Pt3Prev" : Pt3Prev = aPt
            End Select
          Case "DispTag"
            DispTag = inFile.ValString
          Case "DrawProperties"
            DrawProps.FromAttrPairList(inFile.AttributesPairString)
          Case "TextProperties"
            TextProps.FromAttrPairList(inFile.AttributesPairString)
          Case "Arrow1"
            Arrow1.FromAttrPairList(inFile.AttributesPairString)
          Case "Arrow2"
            Arrow2.FromAttrPairList(inFile.AttributesPairString)
          Case "Edited"
            Edited = inFile.ValBool
          Case "CapPrev"
            CapPrev = inFile.ValString
          ' Because Select Case takes the first match, an inEndTag equal to one of the names above
          ' is read as data rather than ending the loop.
          Case inEndTag, "/" & XMLTag
            Exit Do
        End Select
      Loop
    End Sub

    Public Sub Clip(inBounds As sBounds2D, inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    Public Sub Clip(inPg As cPolygon2D, inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    Public Sub Clip(inRect As cRectangle2D, inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub
    '==================================================================================================
    ' Graphic file import and export
    '==================================================================================================

    Public Function WriteToGraphicFile(inDXF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile

      inDXF.WriteDimLine2D(Me)

    End Function

    Public Function ReadFromGraphicFile(inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile

    End Function


    ''' <summary>
    ''' Inverse of AlignFromLineToOrigin: it rotates by the negated line angle and then moves to the
    ''' line's start, undoing the move-then-rotate steps in reverse order.
    ''' </summary>
    Public Sub AlignFromOriginToLine(inLine As cLine2D) Implements iGraphicEntity2D.AlignFromOriginToLine
      Rotate(-inLine.AngleDeg)
      Move(inLine.Pt1.X, inLine.Pt1.Y)
    End Sub

    Public Sub AlignFromLineToOrigin(inRefLine As cLine2D) Implements iGraphicEntity2D.AlignFromLineToOrigin
      Move(-inRefLine.Pt1.X, -inRefLine.Pt1.Y)
      Rotate(inRefLine.AngleDeg)
    End Sub

    Public Property TextProperties() As sTextProperties Implements iGraphicEntity2D.TextProperties
      Get
        Return TextProps
      End Get
      Set(Value As sTextProperties)
        TextProps = Value
      End Set
    End Property

    Public Property DisplayTag As String Implements iGraphicEntity2D.DisplayTag
      Get
        Return DispTag
      End Get
      Set(Value As String)
        DispTag = Value
      End Set
    End Property

    Private Property iGraphicEntity2D_Tag As String Implements iGraphicEntity2D.Tag
      Get
        Return Tag
      End Get
      Set(value As String)
        Tag = value
      End Set
    End Property

    Private Property iGraphicEntity2D_Edited As Boolean Implements iGraphicEntity2D.Edited
      Get
        Return False
      End Get
      Set(value As Boolean)

      End Set
    End Property


    Public Property IsAlive As Boolean Implements iGraphicEntity2D.IsAlive
      Get
        Return Alive
      End Get
      Set(Value As Boolean)
        Alive = Value
      End Set
    End Property

    Sub FlipAboutAxis(inAxis As FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis

      Select Case inAxis
        ' Zero-axis flips apply directly to each point.
        Case Is = FlipAxisTypes.FlipXAtX0, FlipAxisTypes.FlipYAtY0
          Pt1.FlipAboutAxis(inAxis)
          Pt2.FlipAboutAxis(inAxis)
          Pt3.FlipAboutAxis(inAxis)

        ' Centre-axis flips move the bounds centre to the origin, flip there, and move back, so
        ' the entity flips in place.
        Case Is = FlipAxisTypes.FlipXAtXC, FlipAxisTypes.FlipYAtYC
          Dim lBound As New sBounds2D(0.0)

          Call UpdateBounds(lBound)

          Move(-lBound.MidX(), -lBound.MidY())
          Pt1.FlipAboutAxis(inAxis)
          Pt2.FlipAboutAxis(inAxis)
          Pt3.FlipAboutAxis(inAxis)
          Move(lBound.MidX(), lBound.MidY())
      End Select
    End Sub

    Public Sub FlipAboutLine(inLine As cLine2D) Implements iGraphicEntity2D.FlipAboutLine
    End Sub

    ''' <summary>
    ''' ArrowEnd maps to Arrow2 and ArrowStart to Arrow1, the heads drawn at Pt2 and Pt1 in the
    ''' unswapped case.
    ''' </summary>
    Public Property ArrowEnd As sArrowHead Implements iGraphicEntity2D.ArrowEnd
      Get
        Return Arrow2
      End Get
      Set(Value As sArrowHead)
        Arrow2 = Value
      End Set
    End Property

    Public Property ArrowStart As sArrowHead Implements iGraphicEntity2D.ArrowStart
      Get
        Return Arrow1
      End Get
      Set(Value As sArrowHead)
        Arrow1 = Value
      End Set
    End Property

    ''' <summary>
    ''' Bundles the four style values so SetDimLineProperties can copy one dimension's style onto
    ''' another.
    ''' </summary>
    Public Function GetDimLineProperties() As sDimLineProps
      Dim lProp As New sDimLineProps

      lProp.Arrow1 = Arrow1
      lProp.Arrow2 = Arrow2
      lProp.TextProps = TextProps
      lProp.DrawProps = DrawProps
      Return lProp
    End Function

    ''' <summary>
    ''' Points are copied through their Duplicate calls, and every other field is assigned directly.
    ''' </summary>
    Public Function Duplicate() As cDimLine2D
      Dim lNewLine As New cDimLine2D()

      With lNewLine
        .IDName = IDName
        .ParentID = ParentID
        .Caption = Caption
        .Pt1 = Pt1.Duplicate()
        .Pt2 = Pt2.Duplicate()
        .Pt3 = Pt3.Duplicate()
        .DrawnRect = DrawnRect
        .Arrow1 = Arrow1
        .Arrow2 = Arrow2
        .DrawProps = DrawProps
        .TextProps = TextProps
        .MembTag = MembTag
        .DispTag = DispTag
        .Alive = Alive
        .Tag = Tag
        .XMLTag = XMLTag
        .Edited = Edited
        .Pt1Prev = Pt1Prev.Duplicate
        .Pt2Prev = Pt2Prev.Duplicate
        .Pt3Prev = Pt3Prev.Duplicate
        .CapPrev = CapPrev
      End With
      Return lNewLine
    End Function

    Public Sub SetDimLineProperties(inVal As sDimLineProps)
      Arrow1 = inVal.Arrow1
      Arrow2 = inVal.Arrow2
      TextProps = inVal.TextProps
      DrawProps = inVal.DrawProps
    End Sub

    Public Function EntityType() As String Implements iGraphicEntity2D.EntityType

      Return GrEntityTypes.sDimLine2D.ToString()

    End Function

    Public Function CompareTo(obj As Object) As Integer

    End Function

    ''' <summary>
    ''' Snapshots the current points and caption as the previous state, with the points shifted by
    ''' inDx and inDy.
    ''' </summary>
    Public Sub CopyCurrentToPrevious(inDx As Double, inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious
      Pt1Prev = Pt1
      Pt2Prev = Pt2
      Pt3Prev = Pt3
      CapPrev = Caption
      Pt1Prev.Move(inDx, inDy)
      Pt2Prev.Move(inDx, inDy)
      Pt3Prev.Move(inDx, inDy)
    End Sub

  End Class
End Namespace
