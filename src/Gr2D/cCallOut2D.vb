' Models a callout on a 2D drawing: a 1-based point list, a caption text box, a text offset and
' two arrow heads, drawn in the style that COType selects. Draw2D renders to the screen through
' GDI+ and the viewer, and WriteToGraphicFile exports through the graphic file writer; each one
' dispatches on COType to one private routine per style. Both extents styles pass their caption to
' a shared text-with-leader helper, which places it using TextOffset as fractions of the reference
' line's length. The draw and export routines leave their Angle, RefPoint, alignment and sometimes
' Alive settings on the shared TextPt, and the N-point pointer routines also leave Arrow1's head
' type changed. Move, Rotate, Scale and the bounds calls touch Points only while PointsGlobal is
' True, and ReadFromXML empties both point lists before it rebuilds them from tagged lines.
Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.ZENLELIXCommon

Namespace Gr2D

    ''' <summary>
    ''' Defines a calloutline on the drawing.
    ''' </summary>
    <cClassIDAttribute("1ce59c9d-3fab-4315-9c6d-cbe757d5951d")> _
        Partial Public Class cCallOut2D
        Implements iGraphicEntity2D, IComparable


    ''' <summary>
    ''' Written to XML under IDName only when it is not empty, and read back from that tag.
    ''' Duplicate copies it, but no drawing, selection or comparison code in this class reads it.
    ''' </summary>
    Public IDName As String
        ''' <summary>
        ''' Insertion point.
        ''' </summary>
        Public MarkPt As sPoint2D

        ''' <summary>
        ''' Text/Tag
        ''' </summary>
        Public TextPt As cTextBox

        ''' <summary>
        ''' Points used to define the centerline of the member.
        ''' These remain in global coordinates and refer may refer
        ''' back to originating points in the project/model file.
        ''' </summary>  
        Public Points As cPoints2D

        ''' <summary>
        ''' Draw2D and WriteToGraphicFile test this against five style values, and SelectAtPoint
        ''' tests only for TwoDotCall. Any value outside those five makes both Draw2D and
        ''' WriteToGraphicFile produce nothing.
        ''' </summary>
        Public COType As CallOutTypes ' Type of callout to draw.

        ''' <summary>
        ''' Passed to the arrow pointer calls for the pointer styles and copied onto the two-dot
        ''' dimension line. The N-point routines set its HeadType to None on the entity itself, so
        ''' WriteToXML later saves ArrowType as None. ArrowStart exposes this field.
        ''' </summary>
        Public Arrow1 As sArrowHead
        ''' <summary>
        ''' In drawing and export, only the two-dot style uses this field, copying it onto its
        ''' dimension line. Otherwise it goes only to XML and to ArrowEnd.
        ''' </summary>
        Public Arrow2 As sArrowHead

        ''' <summary>
        ''' The draw routines build their pen with GetPen and their brush from LineColor or
        ''' GetBrush, and they dispose both before returning. Leader lines and tick lines are given
        ''' this structure directly.
        ''' </summary>
        Public DrawProps As sDrawProperties

        ''' <summary>
        ''' When this is not empty, WriteToXML writes it in place of the draw, text and arrow
        ''' property blocks, so those blocks are not saved.
        ''' </summary>
        Public DispTag As String
        ''' <summary>
        ''' Saved and restored through XML under MembTag, and nothing else in this class reads it.
        ''' </summary>
        Public MembTag As String
        ''' <summary>
        ''' When False, Move, Rotate, Scale and UpdateBounds leave Points untouched, so GetBounds
        ''' returns its starting value. Only a True value is written to XML, so reading a file saved
        ''' with False leaves the field as it was.
        ''' </summary>
        Public PointsGlobal As Boolean  'Flag saying if Points is in local or global coordinates

        ''' <summary>
        ''' Caption position used by the text-with-leader helpers, measured in reference-line
        ''' lengths: X along the line from its first point and Y across it. An X of exactly 0 is
        ''' read as 0.5.
        ''' </summary>
        Public TextOffset As sPoint2D

        ''' <summary>
        ''' When True, the entity is drawn on the screen and appears
        ''' in exports. When False, the entity is ignored.
        ''' </summary>
        Public Alive As Boolean
        ''' <summary>
        ''' Reached through the private Tag1 interface property and saved to XML only when it is not
        ''' empty.
        ''' </summary>
        Public Tag As String
        ''' <summary>
        ''' XML element name. Both WriteToXML and ReadFromXML set it to "Callout" when it is empty,
        ''' and ReadFromXML stops at the matching closing tag.
        ''' </summary>
        Public XMLTag As String
        ''' <summary>
        ''' When True, WriteToXML also saves CaptionPrev, MarkPointPrev and the Point2DPrev list.
        ''' </summary>
        Public Edited As Boolean
        ''' <summary>
        ''' Filled by CopyCurrentToPrevious with shifted points, or by ReadFromXML from Point2DPrev
        ''' lines. Duplicate calls its Duplicate method, so it must be set before Duplicate runs.
        ''' </summary>
        Public PtsPrev As cPoints2D
        ''' <summary>
        ''' Set by CopyCurrentToPrevious from the caption, and saved as CaptionPrev only when Edited
        ''' is True.
        ''' </summary>
        Public TextPrev As String
        ''' <summary>
        ''' Saved and read as MarkPointPrev. CopyCurrentToPrevious does not set it.
        ''' </summary>
        Public MarkPtPrev As sPoint2D
        ''' <summary>
        ''' Copied by Duplicate but never written to or read from XML.
        ''' </summary>
        Public TextOffsetPrev As sPoint2D

        ''' <summary>
        ''' Initializes a new instance of the <see cref="cCallOut2D"/> class.
        ''' </summary>
        Public Sub New()
            ' Every constructor chains to the Boolean constructor first, so any defaults it sets
            ' are in place before the fields below are assigned.
            Me.New(True)
        End Sub

        Public Sub New(ByVal inCap As String)
            Me.New(True)
            ' Replaces any text box the chained constructor set with one that holds the caption.
            TextPt = New cTextBox(inCap, False)
        End Sub

        Public Sub New(ByVal inCap As String, ByVal inPts As cPoints2D)
            Me.New(True)
            ' This constructor also marks the given points as global, so Move, Rotate, Scale and
            ' GetBounds all include them.
            COType = CallOutTypes.MultiPoint
            TextPt = New cTextBox(inCap, False)
            PointsGlobal = True
            Points = inPts
        End Sub

        ''' <summary>
        ''' Duplicates this instance.
        ''' </summary>
        Public Function Duplicate() As cCallOut2D
            ' Calls Duplicate on MarkPt, TextPt, Points, TextOffset, PtsPrev and MarkPtPrev, and
            ' assigns Arrow1, Arrow2, DrawProps and TextOffsetPrev directly. TextPt, Points and
            ' PtsPrev must all be set, because a Duplicate call on Nothing throws.
            Duplicate = New cCallOut2D()
            With Duplicate
                .IDName = IDName
                .MarkPt = MarkPt.Duplicate
                .TextPt = TextPt.Duplicate()
                .Points = Points.Duplicate
                .COType = COType
                .Arrow1 = Arrow1
                .Arrow2 = Arrow2
                .DrawProps = DrawProps
                .DispTag = DispTag
                .MembTag = MembTag
                .PointsGlobal = PointsGlobal
                .TextOffset = TextOffset.Duplicate()
                .Alive = Alive
                .Tag = Tag
                .XMLTag = XMLTag
                .Edited = Edited
                .PtsPrev = PtsPrev.Duplicate()
                .TextPrev = TextPrev
                .MarkPtPrev = MarkPtPrev.Duplicate()
                .TextOffsetPrev = TextOffsetPrev
            End With
        End Function

#Region "Entity definition functions"
        Public Function EntityType() As String Implements iGraphicEntity2D.EntityType
            ' Returns the same string, "5", for every callout whatever its COType.
            Return CStr(5)
        End Function
#End Region

#Region "Draw2D"

        ''' <summary>
        ''' Draws to a GDI+ Graphics object.
        ''' </summary>
        Public Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) Implements iGraphicEntity2D.Draw2D
            ' A callout that is not alive draws nothing. Otherwise exactly one routine runs,
            ' picked by COType.
            If (Me.Alive = True) Then
                If (COType = CallOutTypes.NPointTextPointer) Then
                    DrawNPointTextPointer(inPaper, inViewer)

                ElseIf (COType = CallOutTypes.ExtentsWithDots) Then
                    DrawExtentsWithDots(inPaper, inViewer)

                ElseIf (COType = CallOutTypes.Extents) Then
                    DrawExtents(inPaper, inViewer)

                ElseIf (COType = CallOutTypes.TwoDotCall) Then
                    DrawTwoDotCall(inPaper, inViewer)

                ElseIf (COType = CallOutTypes.TextPointer) Then
                    DrawSimpleTextPointer(inPaper, inViewer)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Draws to a GDI+ Graphics object.
        ''' </summary>
        Private Function DrawSimpleTextPointer(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
            ' Needs more than two points: point 1 anchors the text and starts the pointer, and
            ' points 1 to 3 go to DrawArrow. With two or fewer points nothing is drawn, and points
            ' after the third are not read.
            Dim np As Integer
            np = Points.Count()
            If (np > 2) Then
                Dim ang As Double
                Dim angNDeg As Double
                Dim lp As System.Drawing.Pen
                Dim lb As System.Drawing.Brush
                Dim posHoriz As Boolean
                Dim t As cTextBox
                posHoriz = False
                ' The pen and brush created here are disposed at the end of this block.
                lp = Me.DrawProps.GetPen()
                lb = (New SolidBrush(Me.DrawProps.LineColor))
                Call inViewer.DrawArrow(inPaper, lp, lb, Points.Item(1), Points.Item(2), Points.Item(3), Me.Arrow1)
                ' The text angle comes from the first leg, running from point 1 to point 2.
                ang = (New cLine2D(Points.Item(1), Points.Item(2))).AngleDeg()
                angNDeg = ang
                ' Legs from 120 to 290 degrees get left-aligned text and all other legs get
                ' right-aligned text. For example, a leg at 200 degrees gives left alignment, and
                ' a leg at 300 degrees gives right alignment even though it is still turned below.
                If (angNDeg >= 120.0# And angNDeg <= 290.0#) Then
                    posHoriz = True
                End If
                ' Angles from 120 to 315 degrees are turned by 180, so 200 becomes 20 and 300
                ' becomes 120. Angles from 0 to 120, and any angle outside 0 to 315, pass through
                ' unchanged.
                If (angNDeg >= 0.0# And angNDeg <= 120.0#) Then
                    ' OK, do nothing
                ElseIf (angNDeg >= 120.0# And angNDeg <= 315.0#) Then
                    ang -= 180.0#
                End If
                t = Me.TextPt
                If (Me.Alive = True) Then
                    t.Angle = ang
                    t.RefPoint = Points.Item(1)
                    t.TextProps.AllCaps = False
                    If (posHoriz = True) Then
                        t.TextProps.HAlign = HorAlignTypes.Left
                    Else
                        t.TextProps.HAlign = HorAlignTypes.Right
                    End If
                    ' Angle, RefPoint, AllCaps and HAlign stay set on TextPt after this call,
                    ' because the text box is changed in place.
                    Call t.Draw2D(inPaper, inViewer)
                End If
                t = Nothing
                Call lp.Dispose()
                Call lb.Dispose()
            End If
        End Function

        ''' <summary>
        ''' Draws to a GDI+ Graphics object.
        ''' </summary>
        Private Function DrawNPointTextPointer(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
            ' Uses the same three-point minimum as the simple pointer, and each point from the
            ' fourth on adds one more bend line.
            Dim np As Integer
            np = Points.Count()
            If (np > 2) Then
                Dim lp As System.Drawing.Pen
                Dim lb As System.Drawing.Brush
                Dim myLine As cLine2D
                Dim lineRef As cLine2D
                Dim lineBend As cLine2D
                Dim iVs As Integer
                Dim t As cTextBox
                lp = Me.DrawProps.GetPen()
                lb = (New SolidBrush(Me.DrawProps.LineColor))
                ' Clears the entity's own Arrow1 head before drawing, so every DrawArrow call in
                ' this routine gets no head. The change stays on the entity and is what WriteToXML
                ' saves.
                Me.Arrow1.HeadType = eArrowHeadTypes.None
                Call inViewer.DrawArrow(inPaper, lp, lb, Points.Item(1), Points.Item(2), Points.Item(3), Me.Arrow1)
                If (np > 3) Then
                    ' draw extra bends and bar
                    lineRef = New cLine2D(Me.Points.Item(1), Me.Points.Item(2))
                    ' lineRef is the first leg (points 1 to 2) and lineBend is the second (points
                    ' 2 to 3). Extra bends are copies of the second leg.
                    lineBend = New cLine2D(Me.Points.Item(2), Me.Points.Item(3))
                    ' Each extra point shifts a copy of the 2-to-3 bend by that point's offset
                    ' from point 3, then ExtendToMeet is called with the first leg. For example,
                    ' with point 3 at (10,0) and point 4 at (10,-2), the copy moves down by 2.
                    For iVs = 4 To np
                        myLine = lineBend.Duplicate()
                        myLine.Move(Me.Points.Item(iVs).X - Me.Points.Item(3).X, Me.Points.Item(iVs).Y - Me.Points.Item(3).Y)
                        myLine.ExtendToMeet(lineRef)
                        Call inViewer.DrawArrow(inPaper, lp, lb, myLine.Pt1, myLine.Pt2, Me.Arrow1)
                    Next iVs

                End If
                ' Draw the text
                t = Me.TextPt
                ' Text is left-aligned at point 1. Angle is not set here, so the text keeps
                ' whatever Angle TextPt already holds from earlier calls.
                If (Me.Alive = True) Then
                    t.RefPoint = Me.Points.Item(1)
                    t.TextProps.HAlign = HorAlignTypes.Left
                    t.TextProps.AllCaps = False
                    t.Draw2D(inPaper, inViewer)
                End If
                t = Nothing

                Call lp.Dispose()
                Call lb.Dispose()
            End If
        End Function

        ''' <summary>
        ''' Draws to a GDI+ Graphics object.
        ''' </summary>
        Private Function DrawExtentsWithDots(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
            ' Points 1 and 2 form the extent line, and each point from the third on adds one dot.
            ' With fewer than two points nothing is drawn.
            Dim np As Integer
            np = Points.Count()
            If (np >= 2) Then
                ' Sized np + 1 and filled from index 1 so that it lines up with the 1-based
                ' Points; index 0 stays at its default.
                Dim devPts(np) As System.Drawing.PointF
                For iP As Integer = 1 To np
                    devPts(iP) = inViewer.DevicePointFromPoint2D(Points.Item(iP))
                Next iP
                Dim myLine As cLine2D
                Dim lp As System.Drawing.Pen
                myLine = New cLine2D(Me.Points.Item(1), Me.Points.Item(2))
                ' The angle is negated for the device-space rotation below, and the arrow heads
                ' later receive the same negated value.
                Dim ang As Double = -myLine.AngleDeg()
                Dim dMyLine As cLine2D
                dMyLine = inViewer.DeviceLineFromLine2D(myLine)
                Dim lLen As Double
                lLen = dMyLine.Length()
                ' The matrix moves the origin to the line's device start and turns the x axis onto
                ' the line. The line is then just (0,0) to (len,0), and each dot can be placed by
                ' its distance alone.
                Dim myTx As System.Drawing.Drawing2D.Matrix = New System.Drawing.Drawing2D.Matrix()
                myTx.Translate(CSng(dMyLine.Pt1.X), CSng(dMyLine.Pt1.Y))
                myTx.Rotate(CSng(ang))
                ' The saved state is restored before the arrow heads and text are drawn, so only
                ' the line and the dots use the rotated frame.
                Dim iPaperState As System.Drawing.Drawing2D.GraphicsState = inPaper.Save()
                inPaper.MultiplyTransform(myTx)
                ' now draw the characteristic lines
                lp = Me.DrawProps.GetPen()
                inPaper.DrawLine(lp, 0, 0, CSng(lLen), 0)
                ' Used directly as a device-space dot diameter inside the transformed frame;
                ' DrawTwoDotCall converts the same size before using it.
                Dim De As Single = xApp.GetBasicArrowSize()
                If (np > 2) Then
                    Dim dx As Double
                    Dim cc As System.Drawing.RectangleF
                    For iP As Integer = 3 To np
                        ' Each dot sits on the line at its point's device distance from point 1,
                        ' even when the point lies off the line. For example, device points (0,0)
                        ' and (3,4) give dx = 5, so the dot is centred at (5,0).
                        dx = Math.Sqrt((devPts(1).X - devPts(iP).X) ^ 2 + (devPts(1).Y - devPts(iP).Y) ^ 2)
                        cc = New System.Drawing.RectangleF(CSng(dx - De / 2), -De / 2, De, De)
                        inPaper.DrawEllipse(lp, cc)
                    Next iP
                End If
                inPaper.Restore(iPaperState)
                ' now apply the arrow heads
                Dim lb As System.Drawing.Brush
                ' Both the simple heads and the ticks are placed at the world-space ends
                ' myLine.Pt1 and myLine.Pt2 and use the negated angle. The True and False
                ' arguments tell the first end from the second.
                Dim as1 As sArrowHead
                Dim as2 As sArrowHead
                ' This routine takes its brush from GetBrush, while DrawExtents builds a
                ' SolidBrush from LineColor.
                lb = Me.DrawProps.GetBrush()
                as1 = New sArrowHead(eArrowHeadTypes.Simple, 1.0#, 0.75)
                Call as1.Draw2D(inPaper, inViewer, myLine.Pt1, True, ang, Me.DrawProps.LineColor, lp, lb)
                Call as1.Draw2D(inPaper, inViewer, myLine.Pt2, False, ang, Me.DrawProps.LineColor, lp, lb)
                ' now draw the dimension ticks
                as2 = New sArrowHead(eArrowHeadTypes.Tick, 1.0#, 2.0#)
                ' Ticks are drawn over the simple heads, and the caption and leader follow once
                ' both ends are finished.
                Call as2.Draw2D(inPaper, inViewer, myLine.Pt1, True, ang, Me.DrawProps.LineColor, lp, lb)
                Call as2.Draw2D(inPaper, inViewer, myLine.Pt2, False, ang, Me.DrawProps.LineColor, lp, lb)
                ' now draw the text
                Call DrawTextWithLeader(inPaper, inViewer, myLine)

                lp.Dispose()
                lb.Dispose()
            End If
        End Function

        ''' <summary>
        ''' Draws to a GDI+ Graphics object.
        ''' </summary>
        Private Function DrawExtents(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
            ' Needs exactly two points; any other count draws nothing. ExtentsWithDots, by
            ' contrast, accepts two or more.
            If (Points.Count() = 2) Then
                Dim len As Double
                Dim myLine As cLine2D
                myLine = New cLine2D(Me.Points.Item(1), Me.Points.Item(2))
                Dim ang As Double = -myLine.AngleDeg()
                Dim lp As System.Drawing.Pen
                Dim dMyLine As cLine2D
                dMyLine = inViewer.DeviceLineFromLine2D(myLine)
                len = dMyLine.Length()
                Dim myTx As System.Drawing.Drawing2D.Matrix = New System.Drawing.Drawing2D.Matrix()
                myTx.Translate(CSng(dMyLine.Pt1.X), CSng(dMyLine.Pt1.Y))
                myTx.Rotate(CSng(ang))
                Dim iPaperState As System.Drawing.Drawing2D.GraphicsState = inPaper.Save()
                inPaper.MultiplyTransform(myTx)
                lp = Me.DrawProps.GetPen()
                ' Draws the same rotated-frame line as DrawExtentsWithDots, but without dots. The
                ' state is restored before the text and arrow heads.
                inPaper.DrawLine(lp, 0, 0, CSng(len), 0)
                inPaper.Restore(iPaperState)
                ' now draw the text
                Call DrawTextWithLeader(inPaper, inViewer, myLine)
                ' now apply the arrow heads
                Dim lb As System.Drawing.Brush
                ' Here the caption is drawn before the arrow heads, the reverse of the order in
                ' DrawExtentsWithDots.
                Dim as1 As sArrowHead
                lb = New SolidBrush(Me.DrawProps.LineColor)
                as1 = New sArrowHead(eArrowHeadTypes.Simple, 1.0#, 0.75)
                Call as1.Draw2D(inPaper, inViewer, myLine.Pt1, True, ang, Me.DrawProps.LineColor, lp, lb)
                Call as1.Draw2D(inPaper, inViewer, myLine.Pt2, False, ang, Me.DrawProps.LineColor, lp, lb)

                lp.Dispose()
                lb.Dispose()
            End If
        End Function

        ''' <summary>
        ''' Draws to a GDI+ Graphics object.
        ''' </summary>
        Private Function DrawTwoDotCall(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
            ' do the dimension line

            Dim dl As New cDimLine2D(Me.TextPt.Text, Me.Points.Item(3), Me.Points.Item(4), Me.Points.Item(3))
            ' The dimension line runs from point 3 to point 4 and carries the caption text. Items
            ' 3 and 4 are read without checking the count, so at least four points are required.
            With dl
                .Arrow1 = Arrow1
                .Arrow2 = Arrow2
                ' ShowLeader is switched off on the arrows held by the dimension line.
                .Arrow1.ShowLeader = False
                .Arrow2.ShowLeader = False
                .DrawProps = Me.DrawProps
                ' TextProperties returns TextPt.TextProps, so the dimension text uses the
                ' caption's text settings.
                .TextProps = Me.TextProperties
                .Draw2D(inPaper, inViewer)
                ' Copies the dimension line's drawn rectangle onto TextPt, so the caption's
                ' recorded area matches the dimension text.
                Me.TextPt.DrawnRect = .DrawnRect
            End With

            ' now add the ticks at the ends
            Dim lint As cLine2D
            lint = New cLine2D()
            ' The basic arrow size is passed through DeviceToProjectedH before it is applied to
            ' the drawing-space points below.
            Dim arrowSize As Double = xApp.GetBasicArrowSize()
            arrowSize = inViewer.DeviceToProjectedH(CSng(arrowSize))
            With lint
                .Alive = True
                .DrawProps = Me.DrawProps
                ' The first tick runs from point 1 toward point 3 and is adjusted by ExpandShrink
                ' with -2 and +1 arrow sizes. The same cLine2D is then reused for the tick from
                ' point 2 to point 4.
                .Pt1 = Me.Points.Item(1)
                .Pt2 = Me.Points.Item(3)
                .ExpandShrink(-2 * arrowSize, arrowSize, False)
                .Draw2D(inPaper, inViewer)
                .Pt1 = Points.Item(2)
                .Pt2 = Points.Item(4)
                .ExpandShrink(-2 * arrowSize, arrowSize, False)
                .Draw2D(inPaper, inViewer)
            End With
        End Function

        ''' <summary>
        ''' Draws the text and reference line to the given paper from the reference line.
        ''' </summary>
        Private Function DrawTextWithLeader(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI, _
            ByVal inRefLine As cLine2D) As FunctionResponse
            ' Shared by both extents styles. It works in the reference line's local frame, with
            ' the origin at Pt1 and x along the line, and then maps the result back.
            Dim t As cTextBox
            Dim cp As cLine2D
            Dim ang As Double
            With inRefLine
                ' The two negations cancel, so ang ends up equal to inRefLine.AngleDeg().
                ang = -.AngleDeg()
                ang = -ang
            End With
            Dim textAngC As Double
            Dim textAngCNDeg As Double
            Dim isflipped As Boolean = False
            textAngC = ang
            textAngCNDeg = textAngC
            ' Uses the same 120-to-315 band as the pointer text. A line at 180 degrees gives text
            ' at 0 degrees with isflipped True, which later mirrors the alignments in the leader
            ' cases.
            If (textAngCNDeg >= 0.0# And textAngCNDeg <= 120.0#) Then
                ' OK, do nothing
            ElseIf (textAngCNDeg >= 120.0# And textAngCNDeg <= 315.0#) Then
                textAngC -= 180.0#
                isflipped = True
            End If

            Dim offsetx As Double
            Dim offsety As Double
            Dim blen As Double
            Dim Pts() As sPoint2D
            Dim LineNext As cLine2D

            Dim npLinesNext As Integer
            Dim hasLeader As Boolean
            cp = inRefLine.Duplicate()
            cp.Move(-inRefLine.Pt1.X, -inRefLine.Pt1.Y)
            cp.Rotate(inRefLine.AngleDeg())

            ' get the default adjustment values
            offsetx = Me.TextOffset.X
            ' The default TextOffset of (0,0) therefore puts the caption at mid-line on the line
            ' itself. Because of this rule, the text cannot be placed at exactly X = 0.
            offsety = Me.TextOffset.Y
            If (offsetx = 0.0#) Then
                offsetx = 0.5
            End If
            ' Both offsets are multiplied by this length. For example, with blen 10 and offset
            ' (0.5, 0.2), the text point lands 5 along the line and 2 off it.
            blen = inRefLine.Length()

            ' write the text
            t = Me.TextPt
            ' Tests TextPt.Alive rather than the entity's Alive. When it is False, neither the
            ' leader nor the text is drawn.
            If (t.Alive = True) Then
                t.Angle = textAngC
                t.TextProps.HAlign = HorAlignTypes.Mid
                t.TextProps.VAlign = VerAlignTypes.Top
                t.TextProps.AllCaps = False
                ' Pts is 1-based, and Pts(1) is the text point in local coordinates. Any later
                ' entries trace the leader from the text back to the line.
                hasLeader = False
                ReDim Pts(1)
                Pts(1).X = offsetx * blen
                Pts(1).Y = offsety * blen
                ' A nonzero Y always gives a leader. A zero Y never draws one, and in that case
                ' only positions before the start or beyond the end change the alignment.
                If (offsety <> 0.0#) Then
                    If (offsety > 0.0#) Then
                        ' Between 20% and 80% along the line, the leader drops straight from the
                        ' text to the line. With a positive Y, VAlign stays Top.
                        If (offsetx > 0.2 And offsetx < 0.8) Then
                            ReDim Preserve Pts(2)
                            Pts(2).X = Pts(1).X
                            Pts(2).Y = 0.0#
                        Else
                            ' Outside the 20% to 80% range, a three-point leader runs across to
                            ' the 20% or 80% mark and then down. Pts(3) is set first because
                            ' Pts(2) copies its X. For example, blen 10 and offset (0.1, 0.3) give
                            ' (1,3), (2,3), (2,0), with the text right-aligned.
                            ReDim Preserve Pts(3)
                            t.TextProps.VAlign = VerAlignTypes.Mid
                            If (offsetx <= 0.2) Then
                                Pts(3).X = 0.2 * blen
                                Pts(3).Y = 0.0#
                                t.TextProps.HAlign = HorAlignTypes.Right
                            ElseIf (offsetx >= 0.8) Then
                                Pts(3).X = 0.8 * blen
                                Pts(3).Y = 0.0#
                                t.TextProps.HAlign = HorAlignTypes.Left
                            End If
                            Pts(2).X = Pts(3).X
                            Pts(2).Y = Pts(1).Y
                        End If
                        hasLeader = True
                    Else
                        ' Same layout for text below the line, except that the straight-drop case
                        ' uses VAlign Bot.
                        If (offsetx > 0.2 And offsetx < 0.8) Then
                            ReDim Preserve Pts(2)
                            Pts(2).X = Pts(1).X
                            Pts(2).Y = 0.0#
                            t.TextProps.VAlign = VerAlignTypes.Bot
                        Else
                            ReDim Preserve Pts(3)
                            t.TextProps.VAlign = VerAlignTypes.Mid
                            If (Me.TextOffset.X <= 0.2) Then
                                Pts(3).X = 0.2 * blen
                                Pts(3).Y = 0.0#
                                t.TextProps.HAlign = HorAlignTypes.Right
                            ElseIf (offsetx >= 0.8) Then
                                Pts(3).X = 0.8 * blen
                                Pts(3).Y = 0.0#
                                t.TextProps.HAlign = HorAlignTypes.Left
                            End If
                            Pts(2).X = Pts(3).X
                            Pts(2).Y = Pts(1).Y
                        End If
                        hasLeader = True
                    End If
                Else
                    ' When Y is zero, Pts(2) is only filled for X below 0 or above 1; it is never
                    ' drawn, because hasLeader stays False.
                    ReDim Preserve Pts(2)
                    If (offsetx < 0.0#) Then
                        Pts(2).X = 0.0#
                        t.TextProps.HAlign = HorAlignTypes.Right
                        t.TextProps.VAlign = VerAlignTypes.Mid
                    ElseIf (offsetx > 1.0#) Then
                        Pts(2).X = blen
                        t.TextProps.HAlign = HorAlignTypes.Left
                        t.TextProps.VAlign = VerAlignTypes.Mid
                    End If
                End If
                npLinesNext = Pts.GetUpperBound(0)
                ' Each point is rotated by the negated line angle and then shifted by Pt1, which
                ' reverses AlignFromLineToOrigin's move-then-rotate. Moving first would swing the
                ' points about the drawing origin instead.
                For iP As Integer = 1 To npLinesNext
                    Pts(iP).Rotate(-inRefLine.AngleDeg())
                    Pts(iP).Move(inRefLine.Pt1.X, inRefLine.Pt1.Y)
                Next iP
                ' Leader segments join consecutive points, Pts(1) to Pts(2) and so on, and use the
                ' entity's DrawProps.
                If (hasLeader = True) Then
                    If (npLinesNext > 1) Then
                        For iP As Integer = 1 To npLinesNext - 1
                            LineNext = New cLine2D(Pts(iP), Pts(iP + 1))
                            LineNext.DrawProps = Me.DrawProps
                            LineNext.Draw2D(inPaper, inViewer)
                        Next iP
                    End If
                End If
                ' The alignments are mirrored when the text has been turned by 180 degrees and a
                ' leader exists: Left and Right swap, and Top and Bot swap. End cases without a
                ' leader keep their alignment.
                If (isflipped = True And hasLeader = True) Then
                    If (t.TextProps.HAlign = HorAlignTypes.Left) Then
                        t.TextProps.HAlign = HorAlignTypes.Right
                    ElseIf (t.TextProps.HAlign = HorAlignTypes.Right) Then
                        t.TextProps.HAlign = HorAlignTypes.Left
                    End If
                    If (t.TextProps.VAlign = VerAlignTypes.Bot) Then
                        t.TextProps.VAlign = VerAlignTypes.Top
                    ElseIf (t.TextProps.VAlign = VerAlignTypes.Top) Then
                        t.TextProps.VAlign = VerAlignTypes.Bot
                    End If
                End If
                ' The text is anchored at the mapped Pts(1) after the leader lines have been
                ' drawn.
                t.RefPoint = Pts(1)
                Call t.Draw2D(inPaper, inViewer)
            End If
            t = Nothing
        End Function

#End Region
#Region "iGraphicEntity2D"

        ''' <summary>
        ''' Gets or sets the properties the entity is drawn with when a Draw2D
        ''' call is issued.
        ''' </summary>
        Public Property DrawProperties() As sDrawProperties Implements iGraphicEntity2D.DrawProperties
            Get
                DrawProperties = DrawProps
            End Get
            Set(ByVal Value As sDrawProperties)
                DrawProps = Value
            End Set
        End Property

#Region "Geometric/Movement functions"
        ''' <summary>
        ''' Returns the bounds of the entity.
        ''' </summary>
        Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds
            ' Starts from sBounds2D(0.0) and expands it only with Points. Neither MarkPt nor the
            ' text box contributes, and with PointsGlobal False the starting value comes back
            ' unchanged.
            GetBounds = New sBounds2D(0.0) : UpdateBounds(GetBounds)
        End Function

        ''' <summary>
        ''' Moves entity in X and/or Y directions.
        ''' </summary>
        Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Move
            ' MarkPt always moves with the entity, while Points move only when they are global.
            MarkPt.Move(inDx, inDy)
            If (PointsGlobal = True) Then
                Points.Move(inDx, inDy)
            End If
        End Sub

        ''' <summary>
        ''' Rotates entity about (0,0).
        ''' </summary>
        ''' <param name="inAngle">The angle in degrees.</param>
        Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntity2D.Rotate
            ' Uses the same PointsGlobal rule as Move, with both sets rotated about the origin.
            MarkPt.Rotate(inAngle)
            If (PointsGlobal = True) Then
                Points.Rotate(inAngle)
            End If
        End Sub

        ''' <summary>
        ''' Rotates entity around a fixed center.
        ''' </summary>
        ''' <param name="inCX">The center of rotation.</param>
        Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntity2D.Rotate
            ' Uses the same PointsGlobal rule as Move, and passes both values to MarkPt and Points
            ' unchanged.
            MarkPt.Rotate(inCX, inCY)
            If (PointsGlobal = True) Then
                Points.Rotate(inCX, inCY)
            End If
        End Sub

        ''' <summary>
        ''' Scales the X and Y coordinates of the entity relative to (0,0).
        ''' </summary>
        ''' <param name="inDx">The scale factor in the X direction</param>
        ''' <param name="inDy">The scale factor in the Y direction</param>
        Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Scale
            ' Uses the same PointsGlobal rule as Move, with each axis scaled by its own factor.
            MarkPt.Scale(inDx, inDy)
            If (PointsGlobal = True) Then
                Points.Scale(inDx, inDy)
            End If
        End Sub

        ''' <summary>
        ''' Scale using bounds, and optionally maintain the aspect ratio between x and y.
        ''' This is used to fit the entities into a rectangle.
        ''' </summary>
        ''' <param name="inRect">The rectangle to fit the current entity to.</param>
        ''' <param name="inKeepAspect">True if the aspect ratio is maintained.</param>
        Public Sub ScaleToFitInRectangle(ByVal inRect As cRectangle2D, ByVal inKeepAspect As Boolean) _
            Implements iGraphicEntity2D.ScaleToFitInRectangle

        End Sub

#End Region
#Region "Compare functions"
        ''' <summary>
        ''' Compares the current instance to another instance.
        ''' </summary>
        ''' <param name="obj">A cCallOut2D object.</param>
        ''' <returns> CompareResults value.
        ''' </returns>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
            Dim myCp As cCallOut2D
            Dim cRet As ObjectCompareResults

            ' Returns PartailMatch when xApp.CompareObjectsMatch accepts both MarkPt and TextPt,
            ' and None otherwise. Points and COType are not compared. Any exception, including a
            ' failed cast of obj, is caught and leaves the result at None.
            cRet = ObjectCompareResults.None
            Try
                myCp = CType(obj, cCallOut2D)
                If (xApp.CompareObjectsMatch(Me.MarkPt, myCp.MarkPt, False)) Then
                    If (xApp.CompareObjectsMatch(Me.TextPt, myCp.TextPt, False)) Then
                        cRet = ObjectCompareResults.PartailMatch
                    End If
                End If

            Catch ex As Exception
            End Try
            Return cRet
        End Function

#End Region
#Region "Select functions"
        ''' <summary>
        ''' Returns TRUE if the given location is at the entity.
        ''' </summary>
        ''' <param name="inX">X coordinate</param>
        ''' <param name="inY">Y coordinate</param>
        Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint
            Dim np As Integer
            ' np is the number of segments between consecutive points, one less than the point
            ' count.
            np = Me.Points.Count() - 1
            ' A two-dot call is hit on segments 1–3, 2–4 and 3–4, whatever its number of points.
            If (Me.COType = CallOutTypes.TwoDotCall) Then
                ' Index 0 of calls is left as Nothing so the loop can run from 1 to 3. Items 1 to
                ' 4 are read without checking the count.
                Dim calls As cLine2D()
                ReDim calls(3)
                calls(1) = New cLine2D(Points.Item(1), Me.Points.Item(3))
                calls(2) = New cLine2D(Points.Item(2), Me.Points.Item(4))
                calls(3) = New cLine2D(Points.Item(3), Me.Points.Item(4))
                For iV As Integer = 1 To 3
                    If (calls(iV).SelectAtPoint(inX, inY) = True) Then
                        Return True
                    End If
                Next iV

            Else
                ' multi point
                Dim myLine As cLine2D
                ' With one point or none, np is 0 or less and the loop is skipped, so only the
                ' text box can be hit.
                For iV As Integer = 1 To np
                    myLine = New cLine2D(Me.Points.Item(iV), Me.Points.Item(iV + 1))
                    If (myLine.SelectAtPoint(inX, inY) = True) Then
                        Return True
                    End If
                Next iV
            End If

            ' The text box is tested last, after every line segment.
            If (Me.TextPt.SelectAtPoint(inX, inY)) Then
                Return True
            End If
            Return False
        End Function


        ''' <summary>
        ''' Selects any point if it is wholly within the given outRect.
        ''' </summary>
        ''' <returns> True if success.
        ''' </returns>
        Public Function SelectInRectangle(ByVal inRect As cRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle
            ' Returns True only when every point is inside. With no points, npIn and np are both
            ' 0, so the result is True. The text box is not considered.
            Dim np As Integer
            np = Points.Count()
            Dim npIn As Integer = 0
            Dim pt As sPoint2D
            For iV As Integer = 1 To np
                pt = Points.Item(iV)
                If (pt.SelectInRectangle(inRect) = True) Then
                    npIn += 1
                End If
            Next
            If (npIn = np) Then
                Return True
            End If
            Return False
        End Function

#End Region
        ''' <summary>
        ''' Updates the bounds with the object.
        ''' </summary>
        ''' <param name="inBound">Bounds to expand</param>
        Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds
            ' Only global points widen the bounds; the text box and MarkPt never do.
            If (PointsGlobal = True) Then
                Call Points.UpdateBounds(inBound)
            End If
        End Sub

#End Region
#Region "Align and clip functions"

        ''' <summary>
        ''' Aligns from origin, where the x axis is horizontal, to the line.
        ''' </summary>
        Public Sub AlignFromOriginToLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.AlignFromOriginToLine
            ' Rotates about the origin first and then moves to the line's start, so the order
            ' matters. Both steps follow the PointsGlobal rule of Rotate and Move.
            Call Rotate(-inLine.AngleDeg())
            Call Move(inLine.Pt1.X, inLine.Pt1.Y)
        End Sub

        ''' <summary>
        ''' Aligns to the origin using a point and eve angle.
        ''' </summary>
        Public Sub AlignFromLineToOrigin(ByVal inRefLine As cLine2D) Implements iGraphicEntity2D.AlignFromLineToOrigin
            ' Undoes AlignFromOriginToLine by reversing its steps: it moves back by Pt1 first and
            ' then rotates by the line's angle.
            Call Move(-inRefLine.Pt1.X, -inRefLine.Pt1.Y)
            Call Rotate(inRefLine.AngleDeg())
        End Sub

        ''' <summary>
        ''' Clips the current entity to the given bounds.
        ''' </summary>
        ''' <param name="inBounds">Bounds to clip to.</param>
        Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
        End Sub

        ''' <summary>
        ''' Clips the current entity to the given polygon.
        ''' </summary>
        Public Sub Clip(ByVal inPg As cPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
        End Sub

        ''' <summary>
        ''' Clips the current entity to the given rectangle.
        ''' </summary>
        Public Sub Clip(ByVal inRect As cRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
        End Sub

#End Region
#Region "Interact functions"
        ''' <summary>
        ''' PtsPrev becomes the current points shifted by (inDx, inDy), and TextPrev takes the
        ''' caption. MarkPtPrev, TextOffsetPrev and Edited are left unchanged.
        ''' </summary>
        Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious
            Me.PtsPrev = Me.Points.Duplicate()
            Me.TextPrev = Me.TextPt.Text
            Me.PtsPrev.Move(inDx, inDy)
        End Sub

#End Region
#Region "File in/out"

        ''' <summary>
        ''' Writes the entity to the .XML file.
        ''' </summary>
        ''' <param name="inTabs">Number of tabs to lead with.</param>
        Public Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) Implements iGraphicEntity2D.WriteToXML
            Dim np As Integer
            ' ReadFromXML uses the same default, so a callout written and read with an empty
            ' XMLTag starts and ends at the same element name.
            If (XMLTag = "") Then
                XMLTag = "Callout"
            End If
            np = Me.Points.Count()
            With inFile
                .WriteNodeStart(XMLTag, inTabs)
                ' The type is written by its enum name, and ReadFromXML parses it back with
                ' Enum.Parse.
                .WriteValueLine("CoType", COType.ToString(), inTabs + 1)
                If (TextPt.Text <> "") Then
                    .WriteValueLine("Caption", TextPt.Text, inTabs + 1)
                End If
                If (IDName <> "") Then
                    .WriteValueLine("IDName", IDName, inTabs + 1)
                End If
                ' Only True is written. A callout with PointsGlobal False therefore has no line
                ' for it, and reading leaves the field as it was.
                If (PointsGlobal = True) Then
                    .WriteValueLine("PointsGlobal", PointsGlobal.ToString(), inTabs + 1)
                End If
                If (MembTag <> "") Then
                    .WriteValueLine("MembTag", MembTag, inTabs + 1)
                End If
                If (Tag <> "") Then
                    .WriteValueLine("Tag", Tag, inTabs + 1)
                End If
                ' Only Arrow1's head type is saved here. The full Arrow1 and Arrow2 blocks go out
                ' further down, and only when DispTag is empty.
                .WriteValueLine("ArrowType", Arrow1.HeadType.ToString(), inTabs + 1)
                ' Doubles pass through xApp.DblToStr. ReadFromXML reads them with
                ' FindDblAttrFromPairList, so a missing X or Y comes back as 0.
                .WriteAttributeLine("MarkPoint", inTabs + 1, "X", xApp.DblToStr(MarkPt.X), "Y", xApp.DblToStr(MarkPt.Y))
                .WriteAttributeLine("TextOffset", inTabs + 1, "X", xApp.DblToStr(TextOffset.X), "Y", xApp.DblToStr(TextOffset.Y))
                ' One Point2D line per point, in list order. Reading appends them in the same
                ' order, which rebuilds the 1-based list.
                For iV As Integer = 1 To np
                    .WriteAttributeLine("Point2D", inTabs + 1, "X", xApp.DblToStr(Points.Item(iV).X), _
                                       "Y", xApp.DblToStr(Points.Item(iV).Y))
                Next iV

                If (Edited = True) Then
                    .WriteValueLine("Edited", Edited.ToString(), inTabs + 1)
                    ' Store the callout line previous values
                    .WriteValueLine("CaptionPrev", TextPrev, inTabs + 1)
                    ' The previous-state block is written only when Edited is True. np is reused
                    ' for the PtsPrev count just below.
                    .WriteAttributeLine("MarkPointPrev", inTabs + 1, "X", xApp.DblToStr(MarkPtPrev.X), _
                                       "Y", xApp.DblToStr(MarkPtPrev.Y))
                    np = PtsPrev.Count
                    For iV As Integer = 1 To np
                        .WriteAttributeLine("Point2DPrev", inTabs + 1, "X", xApp.DblToStr(PtsPrev.Item(iV).X), _
                                           "Y", xApp.DblToStr(PtsPrev.Item(iV).Y))
                    Next iV
                End If
                ' A display tag takes the place of the draw, text and arrow property blocks, so
                ' none of the three is written when it is set.
                If (DispTag <> "") Then
                    .WriteValueLine("DispTag", DispTag, inTabs + 1)

                Else
                    DrawProps.WriteToXML(inFile, inTabs + 1)
                    Me.TextPt.TextProps.WriteToXML(inFile, inTabs + 1)
                    Me.Arrow1.WriteToXML("Arrow1", inFile, inTabs + 1)
                    Me.Arrow2.WriteToXML("Arrow2", inFile, inTabs + 1)
                End If
            End With
            inFile.WriteNodeEnd(XMLTag, inTabs)
        End Sub

        ''' <summary>
        ''' Reads what WriteToXML writes, up to inEndTag or the closing tag.
        ''' </summary>
        Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) Implements iGraphicEntity2D.ReadFromXML
            Dim aL() As String
            Dim aTP As sTextProperties
            ' Points and PtsPrev are reset so that the Point2D lines append to empty lists. Every
            ' other field keeps its current value when its tag is absent.
            If (XMLTag = "") Then XMLTag = "Callout"
            If TextPt Is Nothing Then TextPt = New cTextBox
            Points = New cPoints2D(0)
            PtsPrev = New cPoints2D(0)
            ' Reads one line at a time until EOF, inEndTag or the element's closing tag. Tags that
            ' match no case are skipped.
            Do Until inFile.EOF()
                inFile.ReadNextLine()
                Select Case inFile.TagText
                    Case "CoType"
                        ' Enum.Parse throws on a name that is not in CallOutTypes, and nothing in
                        ' this method catches the exception.
                        COType = CType([Enum].Parse(GetType(CallOutTypes), inFile.ValString), CallOutTypes)
                    Case "Caption"
                        TextPt.Text = inFile.ValString
                    Case "IDName"
                        IDName = inFile.ValString
                    Case "PointsGlobal"
                        PointsGlobal = inFile.ValBool
                    Case "MembTag"
                        MembTag = inFile.ValString
                    Case "Tag"
                        Tag = inFile.ValString
                    Case "ArrowType"
                        Arrow1.HeadType = CType([Enum].Parse(GetType(eArrowHeadTypes), inFile.ValString), eArrowHeadTypes)
                    ' The five point tags share one parse of the attribute pairs, and the inner
                    ' Select then routes the point to its field or list.
                    Case "MarkPoint", "TextOffset", "Point2D", "MarkPointPrev", "Point2DPrev"
                        aL = inFile.AttributesPairString
                        Dim aPt As New sPoint2D(cXMLFile.FindDblAttrFromPairList(aL, "X", 0), cXMLFile.FindDblAttrFromPairList(aL, "Y", 0))
                        Select Case inFile.TagText
                            Case "MarkPoint" : MarkPt = aPt
                            Case "TextOffset" : TextOffset = aPt
                            Case "Point2D" : Points.Add(aPt)
                            Case "MarkPointPrev" : MarkPtPrev = aPt
                            Case "Point2DPrev" : PtsPrev.Add(aPt)
                        End Select
                    Case "Edited"
                        Edited = inFile.ValBool
                    Case "CaptionPrev"
                        TextPrev = inFile.ValString
                    Case "DispTag"
                        DispTag = inFile.ValString
                    Case "DrawProperties"
                        DrawProps.FromAttrPairList(inFile.AttributesPairString)
                    Case "TextProperties"
                        ' The text properties are read into a local, updated and assigned back, so
                        ' the update lands on TextPt even if TextProps hands out a copy.
                        aTP = TextPt.TextProps
                        aTP.FromAttrPairList(inFile.AttributesPairString)
                        TextPt.TextProps = aTP
                    Case "Arrow1"
                        Arrow1.FromAttrPairList(inFile.AttributesPairString)
                    Case "Arrow2"
                        Arrow2.FromAttrPairList(inFile.AttributesPairString)
                    ' Either inEndTag or the closing tag ends the read. If inEndTag equals an
                    ' earlier case, such as Tag, that earlier case wins and reading continues.
                    Case inEndTag, "/" & XMLTag
                        Exit Do
                End Select
            Loop
        End Sub

        ''' <summary>
        ''' Assigns the entity based on the reader file.
        ''' </summary>
        Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile
            Return Nothing

        End Function

        ''' <summary>
        ''' Writes this entity to the given file during graphic file export.
        ''' </summary>
        Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile
            ' Uses the same dispatch as Draw2D, and returns Nothing on every path.
            If (Me.Alive = True) Then
                If (COType = CallOutTypes.NPointTextPointer) Then
                    WriteMultiPointToFile(inGRF)

                ElseIf (COType = CallOutTypes.ExtentsWithDots) Then
                    WriteExtentWithDotsToFile(inGRF)

                ElseIf (COType = CallOutTypes.Extents) Then
                    WriteExtentsToFile(inGRF)

                ElseIf (COType = CallOutTypes.TwoDotCall) Then
                    WriteTwoDotCallToFile(inGRF)

                ElseIf (COType = CallOutTypes.TextPointer) Then
                    WriteTextPointerToFile(inGRF)
                End If
            End If
            Return Nothing
        End Function

#Region "Callout type writes"
        ''' <summary>
        ''' Writes a textpointer using a single point.
        ''' </summary>
        Private Function WriteTextPointerToFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse
            Dim np As Integer
            np = Points.Count()
            Dim isFlipped As Boolean = False
            ' Uses the same three-point minimum as DrawSimpleTextPointer, with points 1 to 3 going
            ' to the writer's arrow pointer.
            If (np > 2) Then
                Dim ang As Double
                Dim posHoriz As Boolean
                Dim t As cTextBox

                ' write the arrow
                inGRF.WriteArrowPointer(Points.Item(1), Points.Item(2), Points.Item(3), Arrow1, Me.DrawProps)
                ' write the text
                Dim myRefLine As cLine2D
                myRefLine = New cLine2D(Me.Points.Item(1), Me.Points.Item(2))
                ' The export alignment is chosen with IsAlongPositiveX on the first leg, not with
                ' the 120 and 290 degree bands the screen routine uses.
                posHoriz = myRefLine.IsAlongPositiveX()
                If (posHoriz = True) Then
                    isFlipped = True
                Else
                    isFlipped = False
                    ' Reversing the reference line turns its angle around, so the text angle is
                    ' taken after this choice.
                    myRefLine.Reverse()
                End If

                ang = myRefLine.AngleDeg()
                t = Me.TextPt
                ' Sets TextPt.Alive to True on the entity, and it stays True. Later screen calls
                ' to DrawTextWithLeader check this flag.
                t.Alive = True
                t.Angle = ang
                t.RefPoint = Me.Points.Item(1)
                If (isFlipped = True) Then
                    t.TextProps.HAlign = HorAlignTypes.Right
                Else
                    t.TextProps.HAlign = HorAlignTypes.Left
                End If
                Call t.WriteToGraphicFile(inGRF)
                t = Nothing

            End If
        End Function

        ''' <summary>
        ''' Writes an extend with dots to the given GRF file.
        ''' </summary>
        Private Function WriteExtentWithDotsToFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse
            Dim np As Integer
            Dim ang As Double
            np = Points.Count()
            If (np >= 2) Then
                Dim De As Single
                Dim myLine As cLine2D
                myLine = New cLine2D(Me.Points.Item(1), Me.Points.Item(2))
                ' A line that does not run along positive X is reversed, so Pt1 can end up at
                ' point 2. The arrow heads and ticks are written at the ends in that order.
                If (myLine.IsAlongPositiveX() = False) Then
                    myLine.Reverse()
                End If
                ang = myLine.AngleDeg()

                Call inGRF.WriteLine2D(myLine)
                ' now draw the characteristic lines
                De = xApp.App.CurrentArrowSizeInInch
                If (np > 2) Then
                    For iP As Integer = 3 To np
                        Call inGRF.WriteCircle2D(Me.Points.Item(iP), De / 2, Me.DrawProps)
                    Next iP
                End If
                Dim as1 As sArrowHead
                Dim as2 As sArrowHead
                as1 = New sArrowHead(eArrowHeadTypes.Simple, 1.0#, 0.75)
                Call inGRF.WriteArrowHead(as1, myLine.Pt1, True, ang, Me.DrawProps)
                Call inGRF.WriteArrowHead(as1, myLine.Pt2, False, ang, Me.DrawProps)
                ' now draw the dimension ticks
                as2 = New sArrowHead(eArrowHeadTypes.Tick, 1.0#, 2.0#)
                Call inGRF.WriteArrowHead(as2, myLine.Pt1, True, ang, Me.DrawProps)
                Call inGRF.WriteArrowHead(as2, myLine.Pt2, False, ang, Me.DrawProps)


                ' do the text
                Dim angNDeg As Double
                ' Uses the same 120-to-315 fold as the screen text, applied to the possibly
                ' reversed line's angle.
                angNDeg = ang
                If (angNDeg >= 0.0# And angNDeg <= 120.0#) Then
                    ' OK, do nothing
                ElseIf (angNDeg >= 120.0# And angNDeg <= 315.0#) Then
                    ang -= 180.0#
                End If
                Dim t As cTextBox
                ' WriteTextWithLeaderToFile resets Angle, alignment and RefPoint on TextPt, so
                ' only the Alive = True set here carries through. That flag is what lets the
                ' helper write the caption.
                t = Me.TextPt
                t.Alive = True
                t.Angle = ang
                t.RefPoint = myLine.GetMidPoint()
                t.TextProps.HAlign = HorAlignTypes.Mid
                t.TextProps.VAlign = VerAlignTypes.Top
                t = Nothing

                Dim myDL As cLine2D
                ' The leader routine gets a fresh, unreversed line from point 1 to point 2 and
                ' makes its own flip choice.
                myDL = New cLine2D(Me.Points.Item(1), Me.Points.Item(2))
                Call Me.WriteTextWithLeaderToFile(inGRF, myDL)
            End If
        End Function

        ''' <summary>
        ''' Write extents to graph file.
        ''' </summary>
        Private Function WriteExtentsToFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse
            ' Needs exactly two points, matching DrawExtents.
            If (Me.Points.Count() = 2) Then
                Dim len As Double
                Dim ang As Double
                Dim myLine As cLine2D
                myLine = New cLine2D(Me.Points.Item(1), Me.Points.Item(2))
                ' The angle is used as returned, without the negation the screen routine needs for
                ' its device transform.
                ang = myLine.AngleDeg()
                len = myLine.Length()

                ' write the line
                Call inGRF.WriteLine2D(myLine)

                ' write the text
                Dim t As cTextBox
                ' Only Alive = True survives, because WriteTextWithLeaderToFile then resets the
                ' other settings before it writes the text.
                t = Me.TextPt
                t.Alive = True
                t.Angle = ang
                t.RefPoint = myLine.GetMidPoint()
                t.TextProps.HAlign = HorAlignTypes.Mid
                t.TextProps.VAlign = VerAlignTypes.Top
                t = Nothing
                Call Me.WriteTextWithLeaderToFile(inGRF, myLine)

                ' now apply the arrow heads
                Dim as1 As sArrowHead
                ' The arrow heads are written after the caption, in the same order as on screen.
                as1 = New sArrowHead(eArrowHeadTypes.Simple, 1.0#, 0.75)
                Call inGRF.WriteArrowHead(as1, myLine.Pt1, True, ang, Me.DrawProps)
                Call inGRF.WriteArrowHead(as1, myLine.Pt2, False, ang, Me.DrawProps)
            End If
        End Function

        ''' <summary>
        ''' File counterpart of DrawTextWithLeader. It uses the same offset cases, 20% and 80%
        ''' marks, back-mapping and flip swaps, but sends leader lines and text to the graphic file
        ''' writer.
        ''' </summary>
        Private Function WriteTextWithLeaderToFile(ByVal inGRF As cGraphicFileWriter, ByVal inRefLine As cLine2D) As FunctionResponse
            Dim t As cTextBox
            Dim cp As cLine2D
            Dim ang As Double

            With inRefLine
                ' Used without negation; the screen routine's double negation gives the same
                ' value.
                ang = .AngleDeg()
            End With
            Dim textAngC As Double
            Dim textAngCNDeg As Double
            Dim isflipped As Boolean = False
            textAngC = ang
            textAngCNDeg = textAngC
            If (textAngCNDeg >= 0.0# And textAngCNDeg <= 120.0#) Then
                ' OK, do nothing
            ElseIf (textAngCNDeg >= 120.0# And textAngCNDeg <= 315.0#) Then
                textAngC -= 180.0#
                isflipped = True
            End If
            Dim offsetx As Double
            Dim offsety As Double
            Dim blen As Double
            Dim Pts() As sPoint2D
            Dim LineNext As cLine2D
            Dim npLinesNext As Integer
            Dim hasLeader As Boolean
            cp = inRefLine.Duplicate()
            cp.Move(-inRefLine.Pt1.X, -inRefLine.Pt1.Y)
            cp.Rotate(inRefLine.AngleDeg())
            ' get the default adjustment values
            offsetx = Me.TextOffset.X
            ' Same default as on screen: an X offset of 0 becomes 0.5, and both offsets are scaled
            ' by the line length below.
            offsety = Me.TextOffset.Y
            If (offsetx = 0.0#) Then
                offsetx = 0.5
            End If
            blen = inRefLine.Length()
            Dim as1 As Double
            Dim as2 As Double
            ' as1 and as2 are both 1, so every product below equals the screen routine's plain
            ' offset.
            as1 = 1.0#
            as2 = 1.0#
            ' write the text
            t = Me.TextPt
            ' As on screen, nothing is written when TextPt.Alive is False. The export callers set
            ' it to True just before calling.
            If (t.Alive = True) Then
                t.Angle = textAngC
                t.TextProps.HAlign = HorAlignTypes.Mid
                t.TextProps.VAlign = VerAlignTypes.Top
                t.TextProps.AllCaps = False
                hasLeader = False
                ReDim Pts(1)
                Pts(1).X = as1 * offsetx * blen
                Pts(1).Y = as2 * offsety * blen
                If (offsety <> 0.0#) Then
                    If (offsety > 0.0#) Then
                        If (offsetx > 0.2 And offsetx < 0.8) Then
                            ReDim Preserve Pts(2)
                            Pts(2).X = Pts(1).X
                            Pts(2).Y = 0.0#
                        Else
                            ReDim Preserve Pts(3)
                            t.TextProps.VAlign = VerAlignTypes.Mid
                            If (offsetx <= 0.2) Then
                                Pts(3).X = as1 * 0.2 * blen
                                Pts(3).Y = 0.0#
                                t.TextProps.HAlign = HorAlignTypes.Right
                            ElseIf (offsetx >= 0.8) Then
                                Pts(3).X = as1 * 0.8 * blen
                                Pts(3).Y = 0.0#
                                t.TextProps.HAlign = HorAlignTypes.Left
                            End If
                            Pts(2).X = Pts(3).X
                            Pts(2).Y = Pts(1).Y
                        End If
                        hasLeader = True
                    Else
                        If (offsetx > 0.2 And offsetx < 0.8) Then
                            ReDim Preserve Pts(2)
                            Pts(2).X = as1 * Pts(1).X
                            Pts(2).Y = 0.0#
                            t.TextProps.VAlign = VerAlignTypes.Bot
                        Else
                            ReDim Preserve Pts(3)
                            t.TextProps.VAlign = VerAlignTypes.Mid
                            If (Me.TextOffset.X <= 0.2) Then
                                Pts(3).X = as1 * 0.2 * blen
                                Pts(3).Y = 0.0#
                                t.TextProps.HAlign = HorAlignTypes.Right
                            ElseIf (offsetx >= 0.8) Then
                                Pts(3).X = as1 * 0.8 * blen
                                Pts(3).Y = 0.0#
                                t.TextProps.HAlign = HorAlignTypes.Left
                            End If
                            Pts(2).X = Pts(3).X
                            Pts(2).Y = Pts(1).Y
                        End If
                        hasLeader = True
                    End If
                Else
                    ReDim Preserve Pts(2)
                    If (offsetx < 0.0#) Then
                        Pts(2).X = 0.0#
                        t.TextProps.HAlign = HorAlignTypes.Right
                        t.TextProps.VAlign = VerAlignTypes.Mid
                    ElseIf (offsetx > 1.0#) Then
                        Pts(2).X = blen
                        t.TextProps.HAlign = HorAlignTypes.Left
                        t.TextProps.VAlign = VerAlignTypes.Mid
                    End If
                End If
                ' Rotate first and then move, mapping the local points back onto the reference
                ' line exactly as on screen.
                npLinesNext = Pts.GetUpperBound(0)
                For iP As Integer = 1 To npLinesNext
                    Pts(iP).Rotate(-inRefLine.AngleDeg())
                    Pts(iP).Move(inRefLine.Pt1.X, inRefLine.Pt1.Y)
                Next iP
                If (hasLeader = True) Then
                    If (npLinesNext > 1) Then
                        For iP As Integer = 1 To npLinesNext - 1
                            LineNext = New cLine2D(Pts(iP), Pts(iP + 1))
                            LineNext.DrawProps = Me.DrawProps
                            ' Each leader segment carries the entity's DrawProps into the file.
                            Call LineNext.WriteToGraphicFile(inGRF)
                        Next iP
                    End If
                End If
                ' Same mirroring as on screen: only turned text with a leader swaps Left and
                ' Right, and Top and Bot.
                If (isflipped = True And hasLeader = True) Then
                    If (t.TextProps.HAlign = HorAlignTypes.Left) Then
                        t.TextProps.HAlign = HorAlignTypes.Right
                    ElseIf (t.TextProps.HAlign = HorAlignTypes.Right) Then
                        t.TextProps.HAlign = HorAlignTypes.Left
                    End If
                    If (t.TextProps.VAlign = VerAlignTypes.Bot) Then
                        t.TextProps.VAlign = VerAlignTypes.Top
                    ElseIf (t.TextProps.VAlign = VerAlignTypes.Top) Then
                        t.TextProps.VAlign = VerAlignTypes.Bot
                    End If
                End If
                ' The caption is written at the mapped text point after its leader lines.
                t.RefPoint = Pts(1)
                Call t.WriteToGraphicFile(inGRF)

            End If
            t = Nothing
        End Function

        ''' <summary>
        ''' Export counterpart of DrawNPointTextPointer, with the same three-point minimum and one
        ''' bend per point from the fourth on.
        ''' </summary>
        Private Function WriteMultiPointToFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse
            Dim np As Integer
            np = Points.Count()
            If (np > 2) Then
                Dim myLine As cLine2D
                Dim lineRef As cLine2D
                Dim lineBend As cLine2D
                Dim iVs As Integer
                Dim t As cTextBox

                ' As on screen, this leaves the entity's Arrow1 head set to None.
                Me.Arrow1.HeadType = eArrowHeadTypes.None
                Call inGRF.WriteArrowPointer(Points.Item(1), Points.Item(2), Points.Item(3), Me.Arrow1, Me.DrawProps)
                If (np > 3) Then
                    ' draw extra bends and bar
                    lineRef = New cLine2D(Me.Points.Item(1), Me.Points.Item(2))
                    lineBend = New cLine2D(Me.Points.Item(2), Me.Points.Item(3))
                    For iVs = 4 To np
                        myLine = lineBend.Duplicate()
                        myLine.Move(Me.Points.Item(iVs).X - Me.Points.Item(3).X, Me.Points.Item(iVs).Y - Me.Points.Item(3).Y)
                        ' Each bend copy is shifted but not extended to meet the first leg, and it
                        ' is written with Pt2 repeated as the third point.
                        Call inGRF.WriteArrowPointer(myLine.Pt1, myLine.Pt2, myLine.Pt2, Me.Arrow1, Me.DrawProps)
                    Next iVs
                End If

                ' Draw the text
                t = Me.TextPt
                ' Alive is forced to True and the text is left-aligned at point 1. Angle is not
                ' set, so the text keeps whatever Angle TextPt holds.
                t.Alive = True
                t.RefPoint = Me.Points.Item(1)
                t.TextProps.HAlign = HorAlignTypes.Left
                Call t.WriteToGraphicFile(inGRF)
                t = Nothing
            End If
        End Function

        ''' <summary>
        ''' Export counterpart of DrawTwoDotCall. It reads items 1 to 4 without checking the count,
        ''' so four points are required.
        ''' </summary>
        Private Function WriteTwoDotCallToFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse
            Dim dl As New cDimLine2D(Me.TextPt.Text, Me.Points.Item(3), Me.Points.Item(4), Me.Points.Item(3))
            With dl
                .Arrow1 = Arrow1
                .Arrow2 = Arrow2
                .Arrow1.ShowLeader = False
                .Arrow2.ShowLeader = False
                .DrawProps = Me.DrawProps
                .TextProps = Me.TextProperties
                Me.TextPt.DrawnRect = .DrawnRect
            End With
            inGRF.WriteDimLine2D(dl)

            ' now add the ticks at the ends
            Dim lint As cLine2D
            lint = New cLine2D()
            ' The arrow size in inches is applied to the point coordinates directly, with no
            ' device conversion as on screen.
            Dim arrowSize As Double = xApp.App.CurrentArrowSizeInInch
            With lint
                .Alive = True
                .DrawProps = Me.DrawProps
                .Pt1 = Me.Points.Item(1)
                .Pt2 = Me.Points.Item(3)
                .ExpandShrink(-2 * arrowSize, arrowSize, False)
            End With
            ' The same cLine2D is written once for the 1-to-3 tick, then reassigned and shortened
            ' again for the 2-to-4 tick.
            inGRF.WriteLine2D(lint)
            With lint
                .Pt1 = Me.Points.Item(2)
                .Pt2 = Me.Points.Item(4)
                .ExpandShrink(-2 * arrowSize, arrowSize, False)
            End With
            inGRF.WriteLine2D(lint)
        End Function

#End Region
#End Region
#Region "iGraphicEntity2D Properties"
        ''' <summary>
        ''' Reads and writes TextPt.TextProps, so TextPt must be set first; access while it is
        ''' Nothing throws.
        ''' </summary>
        Public Property TextProperties() As sTextProperties Implements iGraphicEntity2D.TextProperties
            Get
                Return TextPt.TextProps
            End Get
            Set(ByVal Value As sTextProperties)
                TextPt.TextProps = Value
            End Set
        End Property

        ''' <summary>
        ''' When this is set, WriteToXML writes the tag and skips the property blocks.
        ''' </summary>
        Public Property DisplayTag() As String Implements iGraphicEntity2D.DisplayTag
            Get
                Return DispTag
            End Get
            Set(ByVal Value As String)
                DispTag = Value
            End Set
        End Property

        ''' <summary>
        ''' When True, the entity is drawn on the screen an appears
        ''' in exports. When False, the entity is ignored.
        ''' </summary>
        Public Property IsAlive() As Boolean Implements iGraphicEntity2D.IsAlive
            Get
                ' Both Draw2D and WriteToGraphicFile check this flag and do nothing when it is
                ' False.
                Return Alive
            End Get
            Set(ByVal Value As Boolean)
                Alive = Value
            End Set
        End Property

        ''' <summary>
        ''' Flips the entity about a given axis.
        ''' </summary>
        Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis

        End Sub

        ''' <summary>
        ''' Flips along the long axis of the given line.
        ''' </summary>
        Public Sub FlipAboutLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.FlipAboutLine

        End Sub

        ''' <summary>
        ''' Optional label. One string tag associated with an object.
        ''' </summary>
        Private Property Tag1() As String Implements iGraphicEntity2D.Tag
            Get
                ' The interface Tag is implemented privately and forwards to the public Tag field.
                Return Tag
            End Get
            Set(ByVal Value As String)
                Tag = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the entity has been edited from it's original form.
        ''' </summary>
        Private Property Edited1() As Boolean Implements iGraphicEntity2D.Edited
            Get

            End Get
            Set(ByVal value As Boolean)

            End Set
        End Property

        ''' <summary>
        ''' The end arrow maps to Arrow2. Only the two-dot style draws with it.
        ''' </summary>
        Public Property ArrowEnd() As sArrowHead Implements iGraphicEntity2D.ArrowEnd
            Get
                Return Arrow2
            End Get
            Set(ByVal Value As sArrowHead)
                Arrow2 = Value
            End Set
        End Property

        ''' <summary>
        ''' The start arrow maps to Arrow1, which the N-point pointer routines set to no head when
        ''' they draw or export.
        ''' </summary>
        Public Property ArrowStart() As sArrowHead Implements iGraphicEntity2D.ArrowStart
            Get
                Return Arrow1
            End Get
            Set(ByVal Value As sArrowHead)
                Arrow1 = Value
            End Set
        End Property

#End Region

    End Class

End Namespace
