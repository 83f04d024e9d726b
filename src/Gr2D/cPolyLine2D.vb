' A 2D polyline entity keeps its vertices in a 1-based cPoints2D collection and works with them in
' several ways: it draws itself through a GDI viewer, transforms and reshapes its points, joins
' with other polylines, and measures or samples positions along its length. It persists through
' three routes, and each keeps its own field order: a tagged XML form, a graphic file writer, and
' a versioned stream whose ReadSelf and WriteSelf mirror each other. The GetDoubleOffsetPLine
' builders produce new closed outline polylines. As a side effect, they also write Tag strings on
' this polyline's own points that map each source vertex to its outline indices. The DummyLineID
' array that those builders fill is read later by GetLines, which leaves out the marked connecting
' segments.
Option Strict Off
Option Explicit On
Imports ZENLELIX.LorvoLix.Common.StringFunctions
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
<ZENLELIX.ZENLELIXCommon.cClassIDAttribute("1a6d9d79-5bf9-4553-a0c5-6f87750866b4")> _
Partial Public Class cPolyLine2D
    Implements iGraphicEntity2D
    Implements IComparable
    Implements ZENLELIXCommon.IStreamReadWrite


    ''' <summary>
    ''' Written to XML only when non-empty, and carried through the stream methods.
    ''' </summary>
    Public IDName As String
    Public ParentID As String
    ''' <summary>
    ''' Vertex storage; every loop in this class runs from index 1 to Count, so slot 0 of the inner
    ''' array is never treated as a vertex.
    ''' </summary>
    Public Points As cPoints2D
    Public TopOrder As Integer
    ''' <summary>
    ''' When non-empty, WriteToXML writes this instead of the draw properties; DisplayTag reads and
    ''' writes it.
    ''' </summary>
    Public DispTag As String
    Public LevelZ As Double
    Public Hidden As Boolean
    ''' <summary>
    ''' Draw2D draws only when this and DrawProps.Visible are both true; ReadFromXML sets it when it
    ''' reaches the closing tag.
    ''' </summary>
    Public Alive As Boolean
    Public DrawProps As sDrawProperties
    ''' <summary>
    ''' Segment indices that GetLines leaves out, read from entry 1 upward; the offset builders fill
    ''' entries 1 and 2 and leave entry 0 unused.
    ''' </summary>
    Public DummyLineID() As Integer
    ''' <summary>
    ''' On outlines made by GetDoubleOffsetPLine this holds the index of the last point of the
    ''' forward (left) side.
    ''' </summary>
    Public Tag As String
    ''' <summary>
    ''' Node name used by WriteToXML, which sets it to "Polyline2D" when it is empty.
    ''' </summary>
    Public XMLTag As String
    Public Thickness As Double

    Sub New()
        Me.New(True)
    End Sub
    ''' <summary>
    ''' Creates a polyline whose collection is sized for inNPoint points.
    ''' </summary>
    Sub New(ByVal inNPoint As Integer)
        Me.New(True)
        Points = New cPoints2D(inNPoint)
    End Sub
    ''' <summary>
    ''' Copies entries 1 through the upper bound of inPts to keep the 1-based layout, so inPts(0) is
    ''' not read; an array with upper bound 3 gives three vertices.
    ''' </summary>
    Sub New(ByVal inPts() As sPoint2D)
        Me.New(True)
        Dim mN As Integer
        mN = inPts.GetUpperBound(0)
        ReDim Points.Points(mN)
        For mI As Integer = 1 To mN
            Points(mI) = inPts(mI)
        Next   'mI 
    End Sub

    Sub New(ByVal inP As Drawing2D.GraphicsPath, Optional ByVal inFactor As Double = 1)
        Me.New(True)
        Dim mI, mN As Integer
        Dim mPts() As PointF
        ' Flatten replaces the curves in the caller's GraphicsPath with straight segments, so
        ' PathPoints afterwards lists only line vertices; the caller's path object is changed by
        ' this call.
        inP.Flatten()
        mPts = inP.PathPoints()
        mN = mPts.GetUpperBound(0)
        ' Path points are 0-based and vertices are 1-based, so path point k lands at vertex k+1.
        ' Each coordinate is divided by inFactor, so with inFactor 10 a path point (25, 40)
        ' becomes (2.5, 4).
        ReDim Points.Points(mN + 1)
        For mI = 0 To mN
            Points.Points(mI + 1).X = mPts(mI).X / inFactor
            Points.Points(mI + 1).Y = mPts(mI).Y / inFactor
        Next mI
    End Sub
    ''' <summary>
    ''' Builds a two-vertex polyline from the line's endpoints; CheckAndAdd(cLine2D) uses this so
    ''' that it can reuse the polyline join logic.
    ''' </summary>
    Sub New(ByVal inLin As cLine2D)
        Me.New(True)
        Dim mN As Integer
        mN = 2
        ReDim Points.Points(mN)
        Points(1) = inLin.Pt1
        Points(2) = inLin.Pt2
    End Sub
    ''' <summary>
    ''' Builds a two-vertex polyline from raw coordinates, written to slots 1 and 2.
    ''' </summary>
    Sub New(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double)
        Me.New(True)
        Dim mN As Integer
        mN = 2
        ReDim Points.Points(mN)
        Points.Points(1) = New sPoint2D(inX1, inY1)
        Points.Points(2) = New sPoint2D(inX2, inY2)
    End Sub


    ''' <summary>
    ''' Draws only when the entity is visible and alive and has at least two points. A first pass
    ''' looks for any vertex flagged OnArc. Without one, every vertex is projected to device
    ''' coordinates and drawn in a single DrawLines call; with one, straight runs and arcs are drawn
    ''' piece by piece.
    ''' </summary>
    Public Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) Implements iGraphicEntity2D.Draw2D
        Dim mPen As System.Drawing.Pen
        Dim mI, mNP As Integer
        Dim mPts() As PointF

        If DrawProps.Visible And Alive Then
            mPen = DrawProps.GetPen
            mNP = Points.Count()
            If mNP > 1 Then
                Dim mCA As cCircularArc
                Dim mThereIsCurve As Boolean = False

                ''first check whterthere is still an arc in it
                Dim L1 As Integer
                For L1 = 1 To mNP
                    If Points.Points(L1).OnArc Then
                        mThereIsCurve = True
                        Exit For
                    End If
                Next L1

                ' A vertex flagged OnArc starts a three-point arc made of itself and the two
                ' vertices after it. The straight run collected so far is first extended to that
                ' vertex and drawn, and a new run then starts at the arc's third vertex. mNPPL
                ' counts the points in the current run.
                If mThereIsCurve Then
                    Dim mNPPL As Integer = 0
                    ReDim mPts(mNP)
                    For mI = 1 To mNP Step 1
                        If Points.Points(mI).OnArc Then
                            If mNPPL > 0 Then
                                mNPPL = mNPPL + 1
                                mPts(mNPPL - 1) = inViewer.ProjectedToDevice(Points.Points(mI))
                                ReDim Preserve mPts(mNPPL - 1)
                                inPaper.DrawLines(mPen, mPts)
                            End If
                            mNPPL = 1
                            ReDim mPts(mNP)
                            mPts(mNPPL - 1) = inViewer.ProjectedToDevice(Points.Points(mI + 2))
                            ' The arc is given vertex mI, then mI+2, then mI+1 in that order; it
                            ' builds its geometry and draws with this polyline's draw properties.
                            mCA = New cCircularArc(Points.Points(mI), Points.Points(mI + 2), Points.Points(mI + 1))
                            mCA.GenerateArcData()
                            mCA.Drawprops = DrawProps
                            mCA.Draw2D(inPaper, inViewer)
                            ' Adding 2 here, plus the For step, skips the vertices the arc used.
                            ' For vertices 1 to 5 with vertex 2 on an arc, 1-2 is drawn as a line,
                            ' 2-3-4 as the arc and 4-5 as a line; this needs mI+2 to be no more
                            ' than Count.
                            mI = mI + 2
                        Else
                            mNPPL = mNPPL + 1
                            mPts(mNPPL - 1) = inViewer.ProjectedToDevice(Points.Points(mI))
                        End If
                    Next mI
                    ' Draws the final straight run, but only if it holds at least two points.
                    If mNPPL > 1 Then
                        ReDim Preserve mPts(mNPPL - 1)
                        inPaper.DrawLines(mPen, mPts)
                    End If
                Else

                    ReDim mPts(mNP - 1)
                    For mI = 1 To mNP
                        mPts(mI - 1) = inViewer.ProjectedToDevice(Points.Points(mI))
                    Next mI

                    inPaper.DrawLines(mPen, mPts)

                End If

            End If
            ' The pen from GetPen is created inside the visibility check and disposed here for
            ' every call that got past it.
            mPen.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Draws a triangle arrowhead at 1.5 scale, three quarters of the way along the last segment,
    ''' passing the negated segment angle. It needs at least two points. The pen and brush are
    ''' created for each call and disposed at the end.
    ''' </summary>
    Public Sub DrawDirectionArrow(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI)
        Dim ii As Integer
        Dim mPen As System.Drawing.Pen
        Dim mBrush As System.Drawing.Brush
        Dim mLn As cLine2D
        Dim mArrowHead As sArrowHead
        ii = Points.Count
        If ii > 1 Then
            mArrowHead = New sArrowHead(eArrowHeadTypes.Triangle)

            mPen = DrawProps.GetPen
            mBrush = DrawProps.GetBrush

            mArrowHead.ScaleX = 1.5
            mArrowHead.ScaleY = 1.5
            mLn = New cLine2D(Points(ii - 1), Points(ii))
            mArrowHead.Draw2D(inPaper, inViewer, mLn.GetPointAtXFraction(0.75), False, -mLn.AngleDeg, DrawProps.LineColor, mPen, mBrush)
            mPen.Dispose()
            mBrush.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Rotates and then moves, the reverse of AlignFromLineToOrigin, so calling the two methods
    ''' with the same line brings the points back where they were.
    ''' </summary>
    Public Sub AlignFromOriginToLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.AlignFromOriginToLine
        Rotate(-inLine.AngleDeg)
        Move(inLine.Pt1.X, inLine.Pt1.Y)
    End Sub
    ''' <summary>
    ''' Moves the line's start to the origin before rotating by the line's angle; this order mirrors
    ''' AlignFromOriginToLine, which undoes it.
    ''' </summary>
    Public Sub AlignFromLineToOrigin(ByVal inRefLine As cLine2D) Implements iGraphicEntity2D.AlignFromLineToOrigin

        Move(-inRefLine.Pt1.X, -inRefLine.Pt1.Y)
        Rotate(inRefLine.AngleDeg)
    End Sub

    Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub


    Public Sub Clip(ByVal inPg As cPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
    End Sub

    Public Sub Clip(ByVal inRect As cRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
    End Sub
    Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis
        Points.FlipAboutAxis(inAxis, True)
    End Sub

    Public Sub FlipAboutLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.FlipAboutLine
        Points.FlipAboutLine(inLine, True)
    End Sub
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Move
        Points.Move(inDx, inDy)
    End Sub
    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntity2D.Rotate
        Points.Rotate(inAngle)
    End Sub
    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntity2D.Rotate
        Points.Rotate(inCX, inCY)
    End Sub
    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Scale
        Points.Scale(inDx, inDy)
    End Sub
    Public Sub MirrorAboutX()
        Points.MirrorAboutX()
    End Sub
    Public Sub MirrorAboutY()
        Points.MirrorAboutY()
    End Sub
    ''' <summary>
    ''' The bounds cover both this polyline and the trapezoid's RefOrigin, and that combined box is
    ''' shifted to (0,0). The box is scaled to BotWidth by Height. Each x is then narrowed linearly
    ''' with height by the taper BotWidth − TopWidth and slid sideways by TopOffset·y/Height, and
    ''' the original shift is undone.
    ''' </summary>
    Public Sub FitInTrapezoid(ByVal inTrep As cTrapezoid2D)
        Dim mB As New sBounds2D(0D)
        UpdateBounds(mB)

        inTrep.RefOrigin.UpdateBounds(mB)
        Move(-mB.MinX, -mB.MinY)


        'first scale it to trep size
        Dim mSx, mSy As Double
        ' A zero width or height in the combined bounds makes these Double divisions give infinite
        ' or NaN scale factors.
        mSx = inTrep.BotWidth / mB.Width
        mSy = inTrep.Height / mB.Height
        Scale(mSx, mSy)

        ' now align with trep by if taper reduce as you go up
        Dim mDeltaWidth As Double = inTrep.BotWidth - inTrep.TopWidth
        Dim mDelX As Double
        Dim mX, mY As Double
        Dim mI As Integer

        For mI = 1 To Points.Count
            mX = Points(mI).X
            mY = Points(mI).Y
            mDelX = mDeltaWidth * (mX / inTrep.BotWidth)
            ' With BotWidth 10, TopWidth 6, Height 5: the point (10,5) gives mDelX 4 and x = 10 −
            ' (4/5)·5 = 6, while (0,5) stays at 0. Points with y = 0 are not moved, so the bottom
            ' keeps width 10 and the top narrows to 6.
            Points.Points(mI).X = mX - (mDelX / inTrep.Height) * mY
        Next

        ' now add in top offset

        Dim mOS As Double = inTrep.TopOffset / inTrep.Height
        For mI = 1 To Points.Count
            mX = Points(mI).X
            mY = Points(mI).Y
            ' With TopOffset 2 and Height 5, mOS is 0.4, so the top points from the example above
            ' move from 6 and 0 to 8 and 2: the top spans 2 to 8.
            Points.Points(mI).X = mX + mOS * mY


        Next

        ' Moves back by the original minimum corner, so the fitted shape stays anchored where the
        ' combined bounds began.
        Move(mB.MinX, mB.MinY)
    End Sub
    ''' <summary>
    ''' Applies the same taper and top offset as FitInTrapezoid but without the initial scaling, so
    ''' only the x coordinates change, in proportion to height above the combined minimum.
    ''' </summary>
    Public Sub AlignWithTrapezoid(ByVal inTrep As cTrapezoid2D)
        Dim mB As New sBounds2D(0D)
        UpdateBounds(mB)
        inTrep.RefOrigin.UpdateBounds(mB)
        Move(-mB.MinX, -mB.MinY)


        ' now align with trep by if taper reduce as you go up
        Dim mDeltaWidth As Double = inTrep.BotWidth - inTrep.TopWidth
        Dim mDelX As Double
        Dim mX, mY As Double
        Dim mI As Integer

        For mI = 1 To Points.Count
            mX = Points(mI).X
            mY = Points(mI).Y
            mDelX = mDeltaWidth * (mX / inTrep.BotWidth)
            Points.Points(mI).X = mX - (mDelX / inTrep.Height) * mY
        Next

        ' now add in top offset

        Dim mOS As Double = inTrep.TopOffset / inTrep.Height
        For mI = 1 To Points.Count
            mX = Points(mI).X
            mY = Points(mI).Y
            Points.Points(mI).X = mX + mOS * mY


        Next

        Move(mB.MinX, mB.MinY)

    End Sub

    Public Sub ScaleToFitInRectangle(ByVal inRect As cRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle

    End Sub
    ''' <summary>
    ''' Builds a cLine2D for each segment from i to i+1, uses its hit test and stops at the first
    ''' hit; with fewer than two points there are no segments, and the result is False.
    ''' </summary>
    Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint
        Dim mI, mN As Integer
        Dim mL As cLine2D

        mN = Points.Count() - 1
        For mI = 1 To mN
            mL = New cLine2D(Points(mI), Points(mI + 1))
            If mL.SelectAtPoint(inX, inY) Then
                Return True
            End If
        Next
        SelectAtPoint = False
    End Function
    ''' <summary>
    ''' True only when the whole bounding box lies inside the rectangle, edges included; a partial
    ''' overlap leaves the default False.
    ''' </summary>
    Public Function SelectInRectangle(ByVal inRect As cRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle
        Dim mB As New sBounds2D(0D)
        UpdateBounds(mB)
        If mB.MinX >= inRect.X1 And mB.MaxX <= inRect.GetX2 Then
            If mB.MinY >= inRect.Y1 And mB.MaxY <= inRect.GetY2 Then
                SelectInRectangle = True
            End If
        End If
    End Function
    Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile

    End Function
    ''' <summary>
    ''' Reads one line at a time until end of file or a closing tag. Tags that are not listed, such
    ''' as IDName or Tag, are passed over. If end of file comes before the closing tag, Alive keeps
    ''' its previous value.
    ''' </summary>
    Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) Implements iGraphicEntity2D.ReadFromXML
        Dim mTg As String
        Dim mN, mI As Integer

        Do While Not inFile.EOF
            inFile.ReadNextLine()
            mTg = inFile.TagText()
            Select Case mTg

                Case "DispTag"
                    DispTag = inFile.ValString

                Case "PointCount"
                    mN = inFile.ValInteger
                    ' PointCount must come before any Point2D line, because this allocates the
                    ' collection that Point2D lines then fill.
                    Points = New cPoints2D(mN)

                Case "Point2D"
                    ' Each Point2D line fills the next slot, starting from 1, in file order.
                    mI = mI + 1
                    Points(mI) = New sPoint2D(inFile.AttributesDouble) 'first next line is point
                Case "DrawProperties"
                    ' Goes through the DrawProperties setter, which stores the value in DrawProps.
                    DrawProperties = New sDrawProperties(inFile.AttributesString)
                Case "/Polyline2D", inEndTag
                    Alive = True
                    Exit Do
            End Select

        Loop
    End Sub
    ''' <summary>
    ''' Hands the whole entity to the writer, which decides how to store it.
    ''' </summary>
    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile
        inGRF.WritePolyline2D(Me)
    End Function
    ''' <summary>
    ''' Writes a node named by XMLTag: the point count first, then one X/Y attribute line per point,
    ''' which is the order ReadFromXML depends on.
    ''' </summary>
    Public Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) Implements iGraphicEntity2D.WriteToXML
        Dim mN, mI As Integer

        ' Setting the default here also changes the field, so later writes use "Polyline2D" too.
        If XMLTag = "" Then XMLTag = "Polyline2D"
        mN = Points.Count
        With inFile
            .WriteNodeStart(XMLTag, inTabs)

            If IDName <> "" Then
                .WriteValueLine("IDName", IDName, inTabs + 1)
            End If
            .WriteValueLine("PointCount", mN, inTabs + 1)

            With inFile
                For mI = 1 To mN
                    .WriteAttributeLine("Point2D", inTabs + 1,
                        New String() {"X", xApp.DblToStr(Points(mI).X),
                        "Y", xApp.DblToStr(Points(mI).Y)})
                Next mI
            End With

            ' DispTag and draw properties are alternatives: a non-empty DispTag is written and the
            ' draw properties are not.
            If DispTag <> "" Then
                .WriteValueLine("DispTag", DispTag, inTabs + 1)
            Else
                DrawProps.WriteToXML(inFile, inTabs + 1)
            End If


            If Tag <> "" Then
                .WriteValueLine("Tag", Tag, inTabs + 1)
            End If
            .WriteNodeEnd(XMLTag, inTabs)

        End With
    End Sub

    ''' <summary>
    ''' Reads fields in exactly the order WriteSelf writes them; changing one side without the other
    ''' breaks every stored stream. A null stream raises ptr_progerr.
    ''' </summary>
    Public Sub ReadSelf(stream As ZENLELIXCommon.IStreamRead) Implements ZENLELIXCommon.IStreamReadWrite.ReadSelf
        If (stream Is (Nothing)) Then Throw New ZENLELIXCommon.cException(ZENLELIXCommon.cException.eType.ptr_progerr)

        With stream
            .ReadStart()

            Dim version As Integer
            .Read("ClassVersion", version)
            ' Only ClassVersion 1 passes this check; 0, negative or higher versions raise
            ' svcversion before any field is read.
            If Not (0 < version AndAlso version <= 1) Then Throw New ZENLELIXCommon.cException(ZENLELIXCommon.cException.eType.svcversion)

            If version <= 1 Then
                Dim k As Integer = 0
                Dim temp As String = ""
                .Read("IDName", IDName)
                .Read("ParentID", ParentID)
                ' Points and DrawProps read their own sections from the same stream, so they must
                ' stay at the same positions as in WriteSelf.
                Points.ReadSelf(stream)
                .Read("TopOrder", TopOrder)
                .Read("DispTag", DispTag)
                .Read("LevelZ", LevelZ)
                .Read("Hidden", Hidden)
                .Read("Alive", Alive)
                DrawProps.ReadSelf(stream)
                .Read("Tag", Tag)
                .Read("XMLTag", XMLTag)
                .Read("Thickness", Thickness)
                ' A stored count of zero sets DummyLineID to Nothing, matching WriteSelf, which
                ' writes 0 for Nothing. Otherwise entries 0 to count − 1 are read under their
                ' indexed names.
                .Read("DummyLineIDCount", k)
                If k > 0 Then
                    ReDim DummyLineID(k - 1)
                Else
                    DummyLineID = Nothing
                End If
                For i1 As Integer = 0 To k - 1
                    .Read("DummyLineID(" + CStr(i1) + ")", DummyLineID(i1))
                Next i1
            Else
                Throw New ZENLELIXCommon.cException(ZENLELIXCommon.cException.eType.svcversion)
            End If
        End With

        stream.ReadEnd()
    End Sub

    ''' <summary>
    ''' Starts the record with the runtime type name and version 1, then writes fields in the order
    ''' ReadSelf reads them; a null stream raises ptr_progerr.
    ''' </summary>
    Public Sub WriteSelf(stream As ZENLELIXCommon.IStreamWrite) Implements ZENLELIXCommon.IStreamReadWrite.WriteSelf
        If (stream Is Nothing) Then Throw New ZENLELIXCommon.cException(ZENLELIXCommon.cException.eType.ptr_progerr)

        With stream
            .WriteStart(Me.GetType.ToString)
            .Write("ClassVersion", 1)
            .Write("IDName", IDName)
            .Write("ParentID", ParentID)
            Points.WriteSelf(stream)
            .Write("TopOrder", TopOrder)
            .Write("DispTag", DispTag)
            .Write("LevelZ", LevelZ)
            .Write("Hidden", Hidden)
            .Write("Alive", Alive)
            DrawProps.WriteSelf(stream)
            .Write("Tag", Tag)
            .Write("XMLTag", XMLTag)
            .Write("Thickness", Thickness)
            If DummyLineID Is Nothing Then
                .Write("DummyLineIDCount", 0)
            Else
                ' Every slot is written, slot 0 included, so the entries 1 and 2 set by the offset
                ' builders keep their positions after a round trip.
                .Write("DummyLineIDCount", DummyLineID.Length)
                For i1 As Integer = 0 To DummyLineID.Length - 1
                    .Write("DummyLineID(" & i1 & ")", DummyLineID(i1))
                Next i1
            End If
        End With

        stream.WriteEnd()
    End Sub

    ''' <summary>
    ''' The coordinate list text comes from the point collection.
    ''' </summary>
    Public ReadOnly Property PointCordList() As String
        Get
            Return Points.PointCordList
        End Get
    End Property
    ''' <summary>
    ''' Interface access to the DrawProps field; ReadFromXML assigns through this setter.
    ''' </summary>
    Public Property DrawProperties As sDrawProperties Implements iGraphicEntity2D.DrawProperties
        Get
            DrawProperties = DrawProps
        End Get
        Set(ByVal Value As sDrawProperties)
            DrawProps = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns new default text properties on every read and ignores assigned values; the polyline
    ''' stores no text settings.
    ''' </summary>
    Public Property TextProperties As sTextProperties Implements iGraphicEntity2D.TextProperties
        Get
            Return New sTextProperties
        End Get
        Set(ByVal Value As sTextProperties)
        End Set
    End Property

    ''' <summary>
    ''' Wraps the Alive field for the interface.
    ''' </summary>
    Public Property IsAlive() As Boolean Implements iGraphicEntity2D.IsAlive
        Get
            IsAlive = Alive
        End Get
        Set(ByVal Value As Boolean)
            Alive = Value
        End Set
    End Property

    ''' <summary>
    ''' The private interface member maps iGraphicEntity2D.Tag onto the public Tag field, so both
    ''' names share one value.
    ''' </summary>
    Private Property iGraphicEntity2D_Tag As String Implements iGraphicEntity2D.Tag
        Get
            Return Tag
        End Get
        Set(ByVal Value As String)
            Tag = Value
        End Set
    End Property

    Public Property Edited() As Boolean Implements iGraphicEntity2D.Edited
        Get

        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property
    Public Property ArrowEnd() As sArrowHead Implements iGraphicEntity2D.ArrowEnd
        Get

        End Get
        Set(ByVal Value As sArrowHead)

        End Set
    End Property

    Public Property ArrowStart() As sArrowHead Implements iGraphicEntity2D.ArrowStart
        Get

        End Get
        Set(ByVal Value As sArrowHead)

        End Set
    End Property

    ''' <summary>
    ''' Widens the given bounds to include every point. Callers start with a new sBounds2D and may
    ''' fold in other entities too, as FitInTrapezoid does with RefOrigin.
    ''' </summary>
    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds
        Points.UpdateBounds(inBound)
    End Sub
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim mPG As cPolygon2D
        Dim mCCR As ObjectCompareResults = ObjectCompareResults.None


        Try
            mPG = DirectCast(obj, cPolygon2D)
        Catch mEX As System.Exception
        End Try

    End Function
    ''' <summary>
    ''' The type name is the name of the GrEntityTypes enum member.
    ''' </summary>
    Public Function EntityType() As String Implements iGraphicEntity2D.EntityType
        Return GrEntityTypes.sPolyline2D.ToString
    End Function
    Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious
    End Sub
    ''' <summary>
    ''' Starts from a new bounds value and folds in all points through UpdateBounds.
    ''' </summary>
    Public Function GetBounds() As sBounds2D Implements LorvoLix.Gr2D.iGraphicEntity2D.GetBounds
        GetBounds = New sBounds2D(0.0)
        UpdateBounds(GetBounds)
    End Function
    ''' <summary>
    ''' Inserts inPL's points at inIndex through Points.Add, but only when inIndex is at most the
    ''' current count; a larger index leaves this polyline unchanged.
    ''' </summary>
    Public Function Add(ByVal inPL As cPolyLine2D, ByVal inIndex As Integer) As FunctionResponse
        If inIndex <= Points.Count Then

            Points.Add(inPL.Points, inIndex)

        End If
    End Function
    ''' <summary>
    ''' Joins inPL onto this polyline when an endpoint of each coincides by CheckOnPoint, keeping
    ''' the shared point once, so the result has Count + inPL.Count − 1 points. The cases are tried
    ''' in the order start-start, start-end, end-start, end-end, and inPL is reversed where needed
    ''' so the chain stays continuous. When no ends meet, it returns NotOK and leaves the polyline
    ''' unchanged.
    ''' </summary>
    Public Function CheckAndAdd(ByVal inPL As cPolyLine2D) As FunctionResponse
        Dim mOriLastPoint, mNewLastPoint, mI, mJ As Integer
        Dim mNewNPts As Integer
        mOriLastPoint = Points.Count
        mNewNPts = inPL.Points.Count
        mNewLastPoint = mOriLastPoint + mNewNPts - 1

        CheckAndAdd = FunctionResponse.NotOK
        ' For start-to-start, existing points shift right by inPL.Count − 1, and then inPL is
        ' written reversed into the front. Joining p,q,r with p,s,t, the shift gives ?,?,p,q,r and
        ' the reversed copy gives t,s,p,q,r.
        If Points.Points(1).CheckOnPoint(inPL.Points(1)) Then
            ReDim Preserve Points.Points(mNewLastPoint)
            mJ = mOriLastPoint
            For mI = mNewLastPoint To mNewNPts Step -1
                Points.Points(mI) = Points.Points(mJ)
                mJ = mJ - 1
            Next

            mJ = 0

            For mI = mNewNPts To 1 Step -1
                mJ = mJ + 1
                Points.Points(mJ) = inPL.Points(mI)
            Next mI

            CheckAndAdd = FunctionResponse.OK
        ElseIf Points.Points(1).CheckOnPoint(inPL.Points(mNewNPts)) Then

            ReDim Preserve Points.Points(mNewLastPoint)

            mJ = mOriLastPoint
            For mI = mNewLastPoint To mNewNPts Step -1
                Points.Points(mI) = Points.Points(mJ)
                mJ = mJ - 1
            Next

            For mI = 1 To mNewNPts
                Points.Points(mI) = inPL.Points(mI)

            Next mI
            CheckAndAdd = FunctionResponse.OK
        ElseIf Points.Points(mOriLastPoint).CheckOnPoint(inPL.Points(1)) Then
            ReDim Preserve Points.Points(mNewLastPoint)

            For mI = 2 To mNewNPts

                mOriLastPoint = mOriLastPoint + 1
                Points.Points(mOriLastPoint) = inPL.Points(mI)
            Next mI
            CheckAndAdd = FunctionResponse.OK

        ElseIf Points.Points(mOriLastPoint).CheckOnPoint(inPL.Points(mNewNPts)) Then
            ReDim Preserve Points.Points(mNewLastPoint)

            For mI = mNewNPts - 1 To 1 Step -1

                mOriLastPoint = mOriLastPoint + 1
                Points.Points(mOriLastPoint) = inPL.Points(mI)
            Next mI

            CheckAndAdd = FunctionResponse.OK

        End If
    End Function
    ''' <summary>
    ''' Wraps the line as a two-point polyline so that the same four join cases apply.
    ''' </summary>
    Public Function CheckAndAdd(ByVal inLine As cLine2D) As FunctionResponse
        Dim mPL As New cPolyLine2D(inLine)
        Return CheckAndAdd(mPL)
    End Function
    ''' <summary>
    ''' Copies every field into a new polyline. Points comes from its own Duplicate, and DummyLineID
    ''' is cloned into a new array, so changing the copy's array does not touch this one.
    ''' </summary>
    Public Function Duplicate() As cPolyLine2D
        Duplicate = New cPolyLine2D()
        With Duplicate
            .IDName = IDName
            .ParentID = ParentID
            .TopOrder = TopOrder
            .DispTag = DispTag
            .LevelZ = LevelZ
            .Hidden = Hidden
            .Alive = Alive
            .DrawProps = DrawProps
            .Tag = Tag
            .XMLTag = XMLTag
            .Points = Points.Duplicate
            If Not DummyLineID Is Nothing Then Duplicate.DummyLineID = DummyLineID.Clone
            .Thickness = Thickness
        End With
    End Function
    Public Sub Reverse()
        Points.Reverse()
    End Sub
    ''' <summary>
    ''' Returns the centre of the bounding box, not the point halfway along the length.
    ''' </summary>
    Public Function GetMidPoint() As sPoint2D
        Dim mB As New sBounds2D(1D)
        UpdateBounds(mB)
        GetMidPoint = New sPoint2D(mB.MidX, mB.MidY)
    End Function
    ''' <summary>
    ''' Returns the plain average of the vertex coordinates, so a repeated closing point counts
    ''' twice. The closed square (0,0),(2,0),(2,2),(0,2),(0,0) gives (4/5, 4/5) = (0.8, 0.8), not
    ''' (1, 1).
    ''' </summary>
    Public Function Centroid() As sPoint2D
        Dim mX, mY As Double
        Dim mI, mN As Integer
        mN = Points.Count
        If mN > 0 Then
            mX = 0 : mY = 0

            For mI = 1 To mN
                mX = mX + Points(mI).X
                mY = mY + Points(mI).Y
            Next mI
            Centroid = New sPoint2D(mX / mN, mY / mN)
        Else
            ' A polyline with no points returns (0,0) rather than dividing by zero.
            Centroid = New sPoint2D(0D, 0D)
        End If
    End Function
    ''' <summary>
    ''' Sums the straight distances between consecutive vertices; with fewer than two points the
    ''' loop does not run and the result is 0.
    ''' </summary>
    Public Function Length() As Double
        Dim mI As Integer
        Dim mLength As Double
        For mI = 1 To Points.Count - 1
            mLength = mLength + Points(mI).DistanceFromPoint(Points(mI + 1))
        Next mI
        Length = mLength
    End Function


    ''' <summary>
    ''' Edge inIndex runs from vertex inIndex to vertex inIndex+1, so a four-point polyline has
    ''' edges 1 to 3; an index of Count or more returns 0.
    ''' </summary>
    Public Function GetEdgeLength(ByVal inIndex As Integer) As Double
        If inIndex < Points.Count Then
            Return Points(inIndex).DistanceFromPoint(Points(inIndex + 1))
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Closed means more than two points, with the first and last within the PointMerge tolerance;
    ''' a two-point polyline whose ends coincide is not closed.
    ''' </summary>
    Public Function IsClosed() As Boolean
        Dim mN As Integer
        mN = Points.Count()
        If mN > 2 Then
            If Points(1).DistanceFromPoint(Points(mN)) <= xApp.App.Tol.PointMerge Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Offsets each segment by inOffset and places each interior vertex at the ray intersection of
    ''' the two neighbouring offset segments. When they do not intersect, it uses the end of the
    ''' first offset segment instead. For closed input, the first vertex comes from the first and
    ''' last offset segments, and the last vertex copies the first.
    ''' </summary>
    Public Function GetOffsetPLine(ByRef inOffset As Double) As cPolyLine2D
        Dim mRetPLine As cPolyLine2D
        Dim mInt As New sPoint2D
        Dim mL1, mL2 As cLine2D
        Dim mI, mN As Integer

        ' RemoveDuplicates works on this polyline's own Points, so this call can shorten the
        ' original before the offset is built.
        Points.RemoveDuplicates()
        mN = Points.Count()

        ' With one point or none, this polyline of that size is returned and none of its points
        ' are set.
        mRetPLine = New cPolyLine2D(mN)
        If mN > 2 Then
            For mI = 1 To mN - 2
                mL1 = New cLine2D(Points(mI), Points(mI + 1))
                mL2 = New cLine2D(Points(mI + 1), Points(mI + 2))
                mL1 = mL1.GetOffsetLine(inOffset)
                mL2 = mL2.GetOffsetLine(inOffset)
                If RayIntersection2D(mL1, mL2, mInt) = LineLineChecks.Intersect Then
                    mRetPLine.Points.Points(mI + 1) = mInt
                Else
                    mRetPLine.Points.Points(mI + 1) = mL1.Pt2
                End If
                If mI = 1 Then

                    ' The closure test repeats IsClosed's tolerance check but also accepts two
                    ' points, though this branch needs at least three.
                    If Points(1).DistanceFromPoint(Points(mN)) <= xApp.App.Tol.PointMerge Then
                        mL2 = New cLine2D(Points(mN - 1), Points(mN))
                        mL2 = mL2.GetOffsetLine(inOffset)
                        If RayIntersection2D(mL1, mL2, mInt) = LineLineChecks.Intersect Then
                            mRetPLine.Points.Points(1) = mInt
                        Else
                            mRetPLine.Points.Points(1) = mL1.Pt1
                        End If
                    Else
                        mRetPLine.Points.Points(1) = mL1.Pt1
                    End If
                End If
                If mI = mN - 2 Then
                    If Points(1).DistanceFromPoint(Points(mN)) <= xApp.App.Tol.PointMerge Then
                        ' On a closed source, the last vertex copies the first, so the offset
                        ' outline stays closed exactly.
                        mRetPLine.Points.Points(mN) = mRetPLine.Points.Points(1)
                    Else
                        mRetPLine.Points.Points(mN) = mL2.Pt2
                    End If
                End If
            Next
        ElseIf mN = 2 Then
            mL1 = New cLine2D(Points(1), Points(2))
            mL1 = mL1.GetOffsetLine(inOffset)
            mRetPLine = New cPolyLine2D(2)
            mRetPLine.Points.Points(1) = mL1.Pt1
            mRetPLine.Points.Points(2) = mL1.Pt2
        End If
        Return mRetPLine
    End Function

    ''' <summary>
    ''' Builds a width array with one entry per segment at indices 1 to N − 1, leaving index 0
    ''' unused, so its upper bound equals N − 1 as the array overload requires. For N = 4 this gives
    ''' mWidth(3) with entries 1 to 3. With fewer than two points it returns an empty polyline.
    ''' </summary>
    Public Function GetDoubleOffsetPLine(ByRef inWidth As Double) As cPolyLine2D
        Dim mWidth() As Double
        Dim mI, mN As Integer
        mN = Points.Count()

        If mN > 1 Then
            ReDim mWidth(mN - 1)
            For mI = 1 To mN - 1

                mWidth(mI) = inWidth
            Next mI
            Return GetDoubleOffsetPLine(mWidth)
        Else
            Return New cPolyLine2D(0)
        End If
    End Function
    ''' <summary>
    ''' For each interior vertex, builds a ray from that vertex to the midpoint of the Pt1 ends of
    ''' its two adjacent edges, after each edge has gone through ExpandShrink(-1, 0, False). With at
    ''' least three points this gives Count − 2 rays, stored from index 1.
    ''' </summary>
    Public Function GetBisectorRays() As cLines2D
        Dim mK As Integer
        Dim mI As Integer
        Dim mL1 As New cLine2D
        Dim mL2 As New cLine2D
        Dim mMidL As New cLine2D
        Dim mRetLines As New cLines2D
        Dim mN As Integer
        mN = Points.Count()

        If mN > 2 Then
            mRetLines = New cLines2D(mN - 2) 'first dont include first and last
            For mI = 2 To mN - 1
                mL1.Pt1 = Points(mI)
                mL1.Pt2 = Points(mI - 1)
                mL1.ExpandShrink(-1, 0, False)
                mL2.Pt1 = Points(mI)
                mL2.Pt2 = Points(mI + 1)
                mL2.ExpandShrink(-1, 0, False)
                mMidL.Pt1 = mL1.Pt1
                mMidL.Pt2 = mL2.Pt1
                mK = mK + 1
                mRetLines.Lines(mK).Pt1 = Points(mI)
                mRetLines.Lines(mK).Pt2 = mMidL.GetMidPoint

            Next
            ' A closed polyline gets one more ray at the last vertex, built from its first and
            ' last edges, and the collection grows by one slot if it is full.
            If IsClosed() Then
                mL1.Pt1 = Points(1)
                mL1.Pt2 = Points(2)
                mL1.ExpandShrink(-1, 0, False)
                mL2.Pt1 = Points(mN)
                mL2.Pt2 = Points(mN - 1)
                mL2.ExpandShrink(-1, 0, False)
                mMidL.Pt1 = mL1.Pt1
                mMidL.Pt2 = mL2.Pt1
                mK = mK + 1
                If mK > mRetLines.Count Then
                    ReDim Preserve mRetLines.Lines(mK)
                    mRetLines.Lines(mK) = New cLine2D
                End If
                mRetLines.Lines(mK).Pt1 = Points(mN)
                mRetLines.Lines(mK).Pt2 = mMidL.GetMidPoint
            End If
        End If
        Return mRetLines
    End Function
    ''' <summary>
    ''' Builds a closed outline around the polyline with separate left and right widths per segment,
    ''' each used in full rather than halved. Both arrays need upper bound Count − 1, with entries
    ''' from index 1; otherwise an empty polyline is returned. The forward pass along the left side
    ''' fills indices 1 to mPLUppre, the backward pass along the right side follows, and the last
    ''' point repeats the first. Each source point's Tag collects the outline indices made for it,
    ''' joined by "|".
    ''' </summary>
    Public Function GetDoubleOffsetPLine(ByRef inWidthL() As Double, ByRef inWidthR() As Double) As cPolyLine2D
        Dim mI, mN, mWidthNL, mWidthNR, mCaseNo As Integer
        mN = Points.Count()
        mWidthNL = inWidthL.GetUpperBound(0)
        mWidthNR = inWidthR.GetUpperBound(0)
        Dim mLine1, mLine2, mLine1P, mLine2P As cLine2D

        GetDoubleOffsetPLine = New cPolyLine2D(0)
        Dim mInt As sPoint2D
        mInt = Nothing
        If mWidthNL = mWidthNR And mWidthNL = mN - 1 Then
            GetDoubleOffsetPLine = New cPolyLine2D(mN * 2 * 2)
            ' For two points, the outline is the segment offset by the left width, then the
            ' reversed segment offset by the right width, closed by repeating the first point:
            ' five points. The Tags "1|4" and "2|3" map each end to its two outline corners.
            If mN = 2 Then
                mLine1 = New cLine2D(Points(1), Points(2))
                mLine2 = New cLine2D(Points(2), Points(1))
                mLine1 = mLine1.GetOffsetLine(inWidthL(1))
                mLine2 = mLine2.GetOffsetLine(inWidthR(1))
                GetDoubleOffsetPLine = New cPolyLine2D(5)

                GetDoubleOffsetPLine.Points(1) = mLine1.Pt1
                GetDoubleOffsetPLine.Points(2) = mLine1.Pt2
                GetDoubleOffsetPLine.Points(3) = mLine2.Pt1
                GetDoubleOffsetPLine.Points(4) = mLine2.Pt2
                GetDoubleOffsetPLine.Points(5) = mLine1.Pt1
                Points.Points(1).Tag = "1|4"
                Points.Points(2).Tag = "2|3"

            Else
                Dim mPLUppre As Integer
                Dim mPLU As Integer = 1
                ' The forward pass visits corners 2 to N − 1, offsetting segment mI and mI+1 by
                ' their own left widths; mPLU grows by one or two per corner, depending on how the
                ' offset rays meet.
                For mI = 1 To mN - 2
                    mLine1P = New cLine2D(Points(mI), Points(mI + 1))
                    mLine2P = New cLine2D(Points(mI + 1), Points(mI + 2))
                    mLine1 = mLine1P.GetOffsetLine(inWidthL(mI))

                    mLine2 = mLine2P.GetOffsetLine(inWidthL(mI + 1))

                    If mI = 1 Then

                        GetDoubleOffsetPLine.Points(mI) = mLine1.Pt1
                        Points.Points(mI).Tag = mPLU.ToString


                    End If

                    mCaseNo = RayIntersection2D(mLine1, mLine2, mInt)
                    Select Case mCaseNo
                        ' Intersect: the offset rays cross at the corner. With equal widths,
                        ' the vertex goes where the corner's bisector ray meets the offset line,
                        ' so one point is added.
                        Case LineLineChecks.Parallel, LineLineChecks.Intersect ' special check
                            Dim mBisectLine As cLine2D = GetBisectorRay(mLine1P.Pt1, mLine1P.Pt2, mLine2P.Pt2)
                            ' Widths within 100 × PointMerge of each other count as equal and take
                            ' the bisector path; with unequal widths, the two offset segments are
                            ' intersected with each other.
                            If xApp.IsEqual(inWidthL(mI), inWidthL(mI + 1), xApp.App.Tol.PointMerge * 100) Then

                                RayIntersection2D(mLine1, mBisectLine, mInt)
                                mPLU = mPLU + 1
                                GetDoubleOffsetPLine.Points(mPLU) = mInt
                                Points.Points(mI + 1).Tag = mPLU.ToString
                            Else
                                RayIntersection2D(mLine1, mLine2, mInt)
                                mPLU = mPLU + 1
                                GetDoubleOffsetPLine.Points(mPLU) = mInt
                                Points.Points(mI + 1).Tag = mPLU.ToString
                            End If

                        ' When the offset rays do not meet or lie on one line, equal widths reuse
                        ' the end of the first offset segment as a single point. Unequal widths
                        ' add the end of the first and the start of the second, which makes a
                        ' two-point step, and the Tag lists both indices, for example "4|5".
                        Case LineLineChecks.NoIntersect, LineLineChecks.OnLine

                            If xApp.IsEqual(inWidthL(mI), inWidthL(mI + 1), xApp.App.Tol.PointMerge * 100) Then
                                mPLU = mPLU + 1
                                GetDoubleOffsetPLine.Points(mPLU) = mLine1.Pt2
                                Points.Points(mI + 1).Tag = mPLU.ToString
                            Else
                                mPLU = mPLU + 2
                                GetDoubleOffsetPLine.Points(mPLU - 1) = mLine1.Pt2
                                GetDoubleOffsetPLine.Points(mPLU) = mLine2.Pt1
                                Points.Points(mI + 1).Tag = (mPLU - 1).ToString + "|" + mPLU.ToString

                            End If
                    End Select
                    ' After the last corner, the end of the final offset segment finishes the
                    ' forward side, so with equal widths and no steps an N-point source gives
                    ' mPLUppre = N.
                    If mI = mN - 2 Then
                        mPLU = mPLU + 1

                        GetDoubleOffsetPLine.Points(mPLU) = mLine2.Pt2
                        Points.Points(mI + 2).Tag = mPLU.ToString

                    End If


                Next mI
                ' mPLUppre marks the last index of the forward side and is stored as the outline's
                ' Tag.
                mPLUppre = mPLU
                GetDoubleOffsetPLine.Tag = mPLUppre.ToString

                ' The backward pass walks from the last vertex to the first using the right widths
                ' and appends to each source Tag, so each vertex lists its left index, then its
                ' right one. For N = 3 with equal widths, the end vertex becomes "3|4", the middle
                ' "2|5" and the start "1|6".
                For mI = mN To 3 Step -1
                    mLine1P = New cLine2D(Points(mI), Points(mI - 1))
                    mLine2P = New cLine2D(Points(mI - 1), Points(mI - 2))
                    mLine1 = mLine1P.GetOffsetLine(inWidthR(mI - 1))
                    mLine2 = mLine2P.GetOffsetLine(inWidthR(mI - 2))

                    If mI = mN Then

                        mPLU = mPLU + 1
                        GetDoubleOffsetPLine.Points(mPLU) = mLine1.Pt1
                        Points.Points(mI).Tag = Points(mI).Tag + "|" + mPLU.ToString

                    End If
                    mCaseNo = RayIntersection2D(mLine1, mLine2, mInt)
                    Select Case mCaseNo
                        Case LineLineChecks.Parallel, LineLineChecks.Intersect
                            Dim mBisectLine As cLine2D = GetBisectorRay(mLine1P.Pt1, mLine1P.Pt2, mLine2P.Pt2)
                            If xApp.IsEqual(inWidthR(mI - 1), inWidthR(mI - 2), xApp.App.Tol.PointMerge * 100) Then

                                RayIntersection2D(mLine1, mBisectLine, mInt)

                                mPLU = mPLU + 1
                                GetDoubleOffsetPLine.Points(mPLU) = mInt
                                Points.Points(mI - 1).Tag = Points(mI - 1).Tag + "|" + mPLU.ToString
                            Else
                                RayIntersection2D(mLine1, mLine2, mInt)

                                mPLU = mPLU + 1
                                GetDoubleOffsetPLine.Points(mPLU) = mInt
                                Points.Points(mI - 1).Tag = Points(mI - 1).Tag + "|" + mPLU.ToString
                            End If
                        Case LineLineChecks.NoIntersect, LineLineChecks.OnLine
                            If xApp.IsEqual(inWidthR(mI - 1), inWidthR(mI - 2), xApp.App.Tol.PointMerge * 100) Then
                                mPLU = mPLU + 1
                                GetDoubleOffsetPLine.Points(mPLU) = mLine1.Pt2
                                Points.Points(mI - 1).Tag = Points(mI - 1).Tag + "|" + mPLU.ToString
                            Else
                                mPLU = mPLU + 2
                                GetDoubleOffsetPLine.Points(mPLU - 1) = mLine1.Pt2
                                GetDoubleOffsetPLine.Points(mPLU) = mLine2.Pt1

                                Points.Points(mI - 1).Tag = Points(mI - 1).Tag + "|" + (mPLU - 1).ToString + "|" + mPLU.ToString
                            End If
                    End Select
                    If mI = 3 Then
                        mPLU = mPLU + 1
                        GetDoubleOffsetPLine.Points(mPLU) = mLine2.Pt2
                        Points.Points(mI - 2).Tag = Points(mI - 2).Tag + "|" + mPLU.ToString

                    End If

                Next mI

                ' The closing point copies point 1, and ReDim Preserve trims the array, which was
                ' allocated with room for 4N, to the points actually used. With equal widths and
                ' no steps this is 2N + 1 points, so 7 for N = 3.
                mPLU = mPLU + 1

                GetDoubleOffsetPLine.Points(mPLU) = GetDoubleOffsetPLine.Points(1)
                ReDim Preserve GetDoubleOffsetPLine.Points.Points(mPLU)


                ' When the source's first and last points coincide, the open ends are replaced by
                ' the joins between the last and first offset segments on each side. DummyLineID
                ' then records segment mPLUppre, which links the end of the left side to the start
                ' of the right, and segment mPLU − 1, the final closing segment, so GetLines
                ' leaves both out.
                If Points(1).CheckOnPoint(Points(mN)) Then
                    mLine1 = New cLine2D(Points(mN - 1), Points(mN))
                    mLine2 = New cLine2D(Points(1), Points(2))
                    mLine1 = mLine1.GetOffsetLine(inWidthL(mN - 1))
                    mLine2 = mLine2.GetOffsetLine(inWidthL(1))
                    mCaseNo = RayIntersection2D(mLine1, mLine2, mInt)
                    Select Case mCaseNo
                        Case LineLineChecks.Parallel, LineLineChecks.Intersect
                            GetDoubleOffsetPLine.Points(1) = mInt
                            GetDoubleOffsetPLine.Points(mPLUppre) = mInt
                        Case LineLineChecks.NoIntersect, LineLineChecks.OnLine
                            GetDoubleOffsetPLine.Points(1) = mLine2.Pt1
                            GetDoubleOffsetPLine.Points(mPLUppre) = mLine1.Pt2
                    End Select

                    mLine1 = New cLine2D(Points(2), Points(1))
                    mLine2 = New cLine2D(Points(mN), Points(mN - 1))
                    mLine1 = mLine1.GetOffsetLine(inWidthR(1))
                    mLine2 = mLine2.GetOffsetLine(inWidthR(mN - 1))
                    mCaseNo = RayIntersection2D(mLine1, mLine2, mInt)

                    Select Case mCaseNo
                        Case LineLineChecks.Parallel, LineLineChecks.Intersect
                            GetDoubleOffsetPLine.Points(mPLUppre + 1) = mInt
                            GetDoubleOffsetPLine.Points(mPLU) = mInt
                            GetDoubleOffsetPLine.Points(mPLU - 1) = mInt

                        Case LineLineChecks.NoIntersect, LineLineChecks.OnLine
                            GetDoubleOffsetPLine.Points(mPLU - 1) = mLine1.Pt2
                            GetDoubleOffsetPLine.Points(mPLU) = mLine1.Pt2
                            GetDoubleOffsetPLine.Points(mPLUppre + 1) = mLine1.Pt2
                    End Select
                    ReDim GetDoubleOffsetPLine.DummyLineID(2)
                    GetDoubleOffsetPLine.DummyLineID(1) = mPLUppre
                    GetDoubleOffsetPLine.DummyLineID(2) = mPLU - 1

                End If
            End If


        End If
    End Function

    ''' <summary>
    ''' Works like the two-array overload, but with one width per segment split evenly, so each side
    ''' is offset by half: a width of 2 puts the outline 1 unit either side of the centre line. The
    ''' array's upper bound must be Count − 1, with entries from index 1.
    ''' </summary>
    Public Function GetDoubleOffsetPLine(ByRef inWidth() As Double) As cPolyLine2D
        Dim mI, mN, mWidthN, mCaseNo As Integer
        mN = Points.Count()
        mWidthN = inWidth.GetUpperBound(0)
        Dim mLine1, mLine2, mLine1P, mLine2P As cLine2D
        Dim mInt As sPoint2D
        mInt = Nothing
        GetDoubleOffsetPLine = New cPolyLine2D(0)
        If mWidthN = mN - 1 Then
            GetDoubleOffsetPLine = New cPolyLine2D(mN * 2 * 2)
            ' For two points, the outline has five points, each side offset by half the width, and
            ' the Tags map each end to its two corners as in the other overload.
            If mN = 2 Then
                mLine1 = New cLine2D(Points(1), Points(2))
                mLine2 = New cLine2D(Points(2), Points(1))
                mLine1 = mLine1.GetOffsetLine(inWidth(1) / 2)
                mLine2 = mLine2.GetOffsetLine(inWidth(1) / 2)
                GetDoubleOffsetPLine = New cPolyLine2D(5)
                GetDoubleOffsetPLine.Points(1) = mLine1.Pt1
                GetDoubleOffsetPLine.Points(2) = mLine1.Pt2
                GetDoubleOffsetPLine.Points(3) = mLine2.Pt1
                GetDoubleOffsetPLine.Points(4) = mLine2.Pt2
                GetDoubleOffsetPLine.Points(5) = mLine1.Pt1
                Points.Points(1).Tag = "1|4"
                Points.Points(2).Tag = "2|3"
            Else
                Dim mPLUppre As Integer
                Dim mPLU As Integer = 1
                For mI = 1 To mN - 2
                    mLine1P = New cLine2D(Points(mI), Points(mI + 1))
                    mLine2P = New cLine2D(Points(mI + 1), Points(mI + 2))
                    ' Each offset segment uses half of its own width, so neighbouring segments can
                    ' sit at different distances from the centre line.
                    mLine1 = mLine1P.GetOffsetLine(inWidth(mI) / 2)
                    mLine2 = mLine2P.GetOffsetLine(inWidth(mI + 1) / 2)

                    If mI = 1 Then

                        GetDoubleOffsetPLine.Points(mI) = mLine1.Pt1
                        Points.Points(mI).Tag = mPLU.ToString

                    End If
                    mCaseNo = RayIntersection2D(mLine1, mLine2, mInt)
                    Select Case mCaseNo
                        Case LineLineChecks.Parallel, LineLineChecks.Intersect ' special check
                            Dim mBisectLine As cLine2D = GetBisectorRay(mLine1P.Pt1, mLine1P.Pt2, mLine2P.Pt2)
                            ' Widths within 100 × PointMerge of each other take the bisector path,
                            ' which adds one point at the corner; otherwise the two offset
                            ' segments themselves are intersected.
                            If xApp.IsEqual(inWidth(mI), inWidth(mI + 1), xApp.App.Tol.PointMerge * 100) Then

                                RayIntersection2D(mLine1, mBisectLine, mInt)
                                mPLU = mPLU + 1
                                GetDoubleOffsetPLine.Points(mPLU) = mInt
                                Points.Points(mI + 1).Tag = mPLU.ToString
                            Else
                                RayIntersection2D(mLine1, mLine2, mInt)
                                mPLU = mPLU + 1
                                GetDoubleOffsetPLine.Points(mPLU) = mInt
                                Points.Points(mI + 1).Tag = mPLU.ToString
                            End If

                        Case LineLineChecks.NoIntersect, LineLineChecks.OnLine

                            If xApp.IsEqual(inWidth(mI), inWidth(mI + 1), xApp.App.Tol.PointMerge * 100) Then
                                mPLU = mPLU + 1
                                GetDoubleOffsetPLine.Points(mPLU) = mLine1.Pt2
                                Points.Points(mI + 1).Tag = mPLU.ToString
                            Else
                                mPLU = mPLU + 2
                                GetDoubleOffsetPLine.Points(mPLU - 1) = mLine1.Pt2
                                GetDoubleOffsetPLine.Points(mPLU) = mLine2.Pt1
                                Points.Points(mI + 1).Tag = (mPLU - 1).ToString + "|" + mPLU.ToString

                            End If
                    End Select
                    ' The end of the final offset segment finishes the left side; mPLUppre,
                    ' recorded just after this loop, is the index of that last point.
                    If mI = mN - 2 Then
                        mPLU = mPLU + 1

                        GetDoubleOffsetPLine.Points(mPLU) = mLine2.Pt2
                        Points.Points(mI + 2).Tag = mPLU.ToString

                    End If


                Next mI
                mPLUppre = mPLU
                GetDoubleOffsetPLine.Tag = mPLUppre.ToString

                For mI = mN To 3 Step -1
                    mLine1P = New cLine2D(Points(mI), Points(mI - 1))
                    mLine2P = New cLine2D(Points(mI - 1), Points(mI - 2))
                    mLine1 = mLine1P.GetOffsetLine(inWidth(mI - 1) / 2)
                    mLine2 = mLine2P.GetOffsetLine(inWidth(mI - 2) / 2)

                    If mI = mN Then

                        mPLU = mPLU + 1
                        GetDoubleOffsetPLine.Points(mPLU) = mLine1.Pt1
                        Points.Points(mI).Tag = Points(mI).Tag + "|" + mPLU.ToString

                    End If
                    ' The right side is built in reverse vertex order, and each new index is
                    ' appended to the source point's Tag after a "|".
                    mCaseNo = RayIntersection2D(mLine1, mLine2, mInt)
                    Select Case mCaseNo
                        Case LineLineChecks.Parallel, LineLineChecks.Intersect
                            Dim mBisectLine As cLine2D = GetBisectorRay(mLine1P.Pt1, mLine1P.Pt2, mLine2P.Pt2)
                            If xApp.IsEqual(inWidth(mI - 1), inWidth(mI - 2), xApp.App.Tol.PointMerge * 100) Then


                                RayIntersection2D(mLine1, mBisectLine, mInt)

                                mPLU = mPLU + 1
                                GetDoubleOffsetPLine.Points(mPLU) = mInt
                                Points.Points(mI - 1).Tag = Points(mI - 1).Tag + "|" + mPLU.ToString
                            Else
                                RayIntersection2D(mLine1, mLine2, mInt)

                                mPLU = mPLU + 1
                                GetDoubleOffsetPLine.Points(mPLU) = mInt
                                Points.Points(mI - 1).Tag = Points(mI - 1).Tag + "|" + mPLU.ToString
                            End If
                        Case LineLineChecks.NoIntersect, LineLineChecks.OnLine
                            If xApp.IsEqual(inWidth(mI - 1), inWidth(mI - 2), xApp.App.Tol.PointMerge * 100) Then
                                mPLU = mPLU + 1
                                GetDoubleOffsetPLine.Points(mPLU) = mLine1.Pt2
                                Points.Points(mI - 1).Tag = Points(mI - 1).Tag + "|" + mPLU.ToString
                            Else
                                mPLU = mPLU + 2
                                GetDoubleOffsetPLine.Points(mPLU - 1) = mLine1.Pt2
                                GetDoubleOffsetPLine.Points(mPLU) = mLine2.Pt1
                                Points.Points(mI - 1).Tag = Points(mI - 1).Tag + "|" + (mPLU - 1).ToString + "|" + mPLU.ToString
                            End If
                    End Select
                    If mI = 3 Then
                        mPLU = mPLU + 1
                        GetDoubleOffsetPLine.Points(mPLU) = mLine2.Pt2
                        Points.Points(mI - 2).Tag = Points(mI - 2).Tag + "|" + mPLU.ToString

                    End If

                Next mI

                mPLU = mPLU + 1

                ' The outline closes on its first point, and the array is trimmed to the points
                ' used.
                GetDoubleOffsetPLine.Points(mPLU) = GetDoubleOffsetPLine.Points(1)
                ReDim Preserve GetDoubleOffsetPLine.Points.Points(mPLU)

                ' For a closed source, the ends are rejoined on both sides, and the two connecting
                ' segments are recorded in DummyLineID entries 1 and 2 so GetLines can leave them
                ' out.
                If Points(1).CheckOnPoint(Points(mN)) Then
                    mLine1 = New cLine2D(Points(mN - 1), Points(mN))
                    mLine2 = New cLine2D(Points(1), Points(2))
                    mLine1 = mLine1.GetOffsetLine(inWidth(mN - 1) / 2)
                    mLine2 = mLine2.GetOffsetLine(inWidth(1) / 2)
                    mCaseNo = RayIntersection2D(mLine1, mLine2, mInt)
                    Select Case mCaseNo
                        Case LineLineChecks.Parallel, LineLineChecks.Intersect
                            GetDoubleOffsetPLine.Points(1) = mInt
                            GetDoubleOffsetPLine.Points(mPLUppre) = mInt
                        Case LineLineChecks.NoIntersect, LineLineChecks.OnLine
                            GetDoubleOffsetPLine.Points(1) = mLine2.Pt1
                            GetDoubleOffsetPLine.Points(mPLUppre) = mLine1.Pt2
                    End Select

                    mLine1 = New cLine2D(Points(2), Points(1))
                    mLine2 = New cLine2D(Points(mN), Points(mN - 1))
                    mLine1 = mLine1.GetOffsetLine(inWidth(1) / 2)
                    mLine2 = mLine2.GetOffsetLine(inWidth(mN - 1) / 2)
                    mCaseNo = RayIntersection2D(mLine1, mLine2, mInt)

                    Select Case mCaseNo
                        Case LineLineChecks.Parallel, LineLineChecks.Intersect
                            GetDoubleOffsetPLine.Points(mPLUppre + 1) = mInt
                            GetDoubleOffsetPLine.Points(mPLU) = mInt
                            GetDoubleOffsetPLine.Points(mPLU - 1) = mInt
                        Case LineLineChecks.NoIntersect, LineLineChecks.OnLine
                            GetDoubleOffsetPLine.Points(mPLU - 1) = mLine1.Pt2
                            GetDoubleOffsetPLine.Points(mPLU) = mLine1.Pt2
                            GetDoubleOffsetPLine.Points(mPLUppre + 1) = mLine1.Pt2
                    End Select
                    ReDim GetDoubleOffsetPLine.DummyLineID(2)
                    GetDoubleOffsetPLine.DummyLineID(1) = mPLUppre
                    GetDoubleOffsetPLine.DummyLineID(2) = mPLU - 1

                End If
            End If


        End If
    End Function
    ''' <summary>
    ''' Builds one cLine2D for each segment i, from vertex i to i+1, carrying the polyline's level,
    ''' display tag, hidden flag and Tag. When DummyLineID is present, segments whose index matches
    ''' any of its entries from 1 upward are marked not alive, and Purge is then called on the
    ''' collection; entry 0 is never checked.
    ''' </summary>
    Public Function GetLines() As cLines2D
        Dim mI, mN As Integer
        mN = Points.Count - 1
        Dim mLines As New cLines2D(mN)
        Dim mNDumm As Integer
        Dim mJ As Integer
        If Not DummyLineID Is Nothing Then
            mNDumm = DummyLineID.GetUpperBound(0) 'one for direction and 1 for dummy element
        Else
            mNDumm = 0
        End If

        For mI = 1 To mN
            mLines(mI) = New cLine2D(Points(mI), Points(mI + 1))
            With mLines.Lines(mI)
                .LevelZ = LevelZ
                .DispTag = DispTag
                .Hidden = Hidden
                .Tag = Tag
            End With

            For mJ = 1 To mNDumm
                If DummyLineID(mJ) = mI Then
                    mLines.Lines(mI).Alive = False
                End If
            Next mJ
        Next mI
        If mNDumm > 0 Then
            mLines.Purge()
        End If
        Return mLines
    End Function
    ''' <summary>
    ''' The target spacing is the total length divided by inNPoints, and each segment gets CInt(its
    ''' length / spacing) points, capped so the running total never exceeds inNPoints. Length 10
    ''' with 4 points gives spacing 2.5: a 6-long segment gets CInt(2.4) = 2 and a 4-long one gets
    ''' CInt(1.6) = 2, for a total of 4. CInt rounds halves to even, so a share of 2.5 becomes 2.
    ''' </summary>
    Public Function GetPointsAlongBoundary(ByVal inNPoints As Integer, Optional ByVal inOmitCorners As Boolean = False) As cPoints2D


        Dim mLength As Double = Length()
        ' Length sums all vertex gaps, while GetLines can leave out dummy segments, so on an
        ' outline the spacing is worked out over more length than is sampled.
        Dim mLines As cLines2D = GetLines()
        Dim mNPto As Integer = inNPoints
        Dim mNPtoThisLine As Integer
        Dim mPts As New cPoints2D
        Dim mPtf As Integer
        Dim mSpacing As Double
        Dim mLineLength As Double
        Dim mNLine As Integer
        mSpacing = mLength / mNPto
        mNLine = mLines.Count
        For i As Integer = 1 To mNLine
            mLineLength = mLines(i).Length
            mNPtoThisLine = CInt(mLineLength / mSpacing)
            If mPtf + mNPtoThisLine > inNPoints Then
                mNPtoThisLine = inNPoints - mPtf
            End If
            If mNPtoThisLine > 0 Then
                mPts.Add(mLines(i).GetPointsAlongLength(mNPtoThisLine, False))

            End If
            mPtf = mPtf + mNPtoThisLine
        Next

        Return mPts


    End Function


    ''' <summary>
    ''' Gives each segment CInt(length / inSpacing) points on its own, so a 7-long segment with
    ''' spacing 2 gets CInt(3.5) = 4. A segment no longer than half the spacing gets none.
    ''' </summary>
    Public Function GetPointsAlongBoundary(ByVal inSpacing As Double, Optional ByVal inOmitCorners As Boolean = False) As cPoints2D


        Dim mLength As Double = Length()
        Dim mLines As cLines2D = GetLines()
        Dim mPts As New cPoints2D(0)
        Dim mNPtoThisLine As Integer
        Dim mCum As Integer
        Dim mLineLength As Double
        Dim mNLine As Integer

        mNLine = mLines.Count
        For i As Integer = 1 To mNLine
            mLineLength = mLines(i).Length
            mNPtoThisLine = CInt(mLineLength / inSpacing)
            If mNPtoThisLine > 0 Then
                mPts.Add(mLines(i).GetPointsAlongLength(mNPtoThisLine, False))

            End If
            mCum = mCum + mNPtoThisLine
        Next

        Return mPts


    End Function


    ''' <summary>
    ''' Walks the segments, adding up their length, and at the first segment whose hit test accepts
    ''' inPt returns the length so far plus inPt's distance from that segment's start. For
    ''' (0,0),(3,0),(3,4) and inPt (3,2), hitting only the second segment, the result is 3 + 2 = 5.
    ''' </summary>
    Public Function GetDistAtPoint(ByVal inPt As sPoint2D) As Double
        Dim mN, mI As Integer

        ' Single.MinValue is returned when no segment is hit or there are fewer than two points.
        Dim mDist As Double = Single.MinValue
        mN = Points.Count

        If mN > 1 Then

            Dim mL As New cLine2D
            Dim mLength As Double = 0
            Dim mXP, mYP, mX, mY As Double
            Dim mSg As sPoint2D


            mSg = Points(1)
            mXP = mSg.X
            mSg = Points(1)
            mYP = mSg.Y

            For mI = 2 To mN
                mL.Pt1 = Points(mI - 1)
                mL.Pt2 = Points(mI)
                If mL.SelectAtPoint(inPt.X, inPt.Y) Then
                    mDist = mLength + inPt.DistanceFromPoint(Points(mI - 1))
                    Exit For
                End If
                mSg = Points(mI)
                mX = mSg.X
                mSg = Points(mI)
                mY = mSg.Y
                mLength = mLength + Math.Sqrt((mX - mXP) ^ 2 + (mY - mYP) ^ 2)

                mXP = mX
                mYP = mY
            Next


        End If

        Return mDist
    End Function

    ''' <summary>
    ''' Interpolates linearly along the segment whose cumulative range holds inDist, allowing a
    ''' 0.001 tolerance at both ends; on (0,0),(10,0), a distance of 4 gives (4,0). The first
    ''' matching segment wins, so a distance that falls exactly on a vertex is taken from the
    ''' earlier segment.
    ''' </summary>
    Public Function GetPointAtDistance(ByVal inDist As Double) As sPoint2D
        Dim mI As Integer

        If Points.Count > 1 Then
            Dim mTol As Double = 0.001
            Dim mL, mX1, mY1, mX2, mY2 As Double
            Dim mDist As Double
            mX1 = Points(1).X
            mY1 = Points(1).Y
            mL = 0
            For mI = 2 To Points.Count
                mX2 = Points(mI).X
                mY2 = Points(mI).Y
                mDist = Math.Sqrt((mX2 - mX1) ^ 2 + (mY2 - mY1) ^ 2)
                ' A segment of 0.001 or less is skipped without moving the start point, so the
                ' next segment is measured from the last vertex that was kept.
                If mDist > mTol Then
                    Dim mL2 As Double = mL + mDist
                    If inDist >= mL - mTol And inDist <= mL2 + mTol Then
                        Return New sPoint2D(0.0, 0.0) With {.X = mX1 + (mX2 - mX1) * (inDist - mL) / mDist,
                                                           .Y = mY1 + (mY2 - mY1) * (inDist - mL) / mDist}

                    End If
                    mX1 = mX2
                    mY1 = mY2
                    mL = mL2

                End If
            Next


        End If

        ' Out-of-range distances, or fewer than two points, return (Single.MinValue,
        ' Single.MinValue).
        Return New sPoint2D(Single.MinValue, Single.MinValue)

    End Function
    ''' <summary>
    ''' Returns the index of the first segment whose line contains inPt more than PointMerge away
    ''' from both of its ends.
    ''' </summary>
    Public Function GetLineIDContainingPoint(ByVal inPt As sPoint2D) As Integer
        Dim mN, mI As Integer

        mN = Points.Count
        Dim mL As New cLine2D


        For mI = 1 To mN - 1
            mL.Pt1 = Points(mI)
            mL.Pt2 = Points(mI + 1)
            If mL.CheckPointIsOnMe(inPt) Then
                If inPt.DistanceFromPoint(Points(mI)) > xApp.App.Tol.PointMerge And inPt.DistanceFromPoint(Points(mI + 1)) > xApp.App.Tol.PointMerge Then
                    Return mI
                End If
            End If


        Next

        ' A point at a vertex, or off the polyline, returns Nothing, which is 0 for an Integer
        ' result.
        Return Nothing

    End Function

    ''' <summary>
    ''' Removes vertices that lie on a straight run. From anchor mI, each later vertex mJ is marked
    ''' dead when the unit direction from the anchor to mJ equals the direction to mJ+1; the first
    ''' vertex that breaks the run becomes the new anchor. For (0,0),(1,0),(2,0),(2,1), vertex 2 is
    ''' marked and vertex 3 becomes the anchor, leaving (0,0),(2,0),(2,1) after Purge. The first and
    ''' last vertices are never candidates.
    ''' </summary>
    Public Sub RemoveIntermediatePoints()

        Dim mV1, mV2 As SharpDX.Vector2
        Dim mI, mN, mJ As Integer
        mN = Points.Count
        ' All vertices are marked alive first, so only marks made in this pass reach Purge.
        For mI = 1 To mN

            Points.Points(mI).Alive = True
        Next mI

        mI = 1
        Dim mCycles As Integer = 0
        Do
            For mJ = mI + 1 To mN - 1
                ' Coordinates are converted to Single for the SharpDX vectors, so the collinearity
                ' test works at float precision.
                mV1 = SharpDX.Vector2.Subtract(New SharpDX.Vector2(CSng(Points(mJ).X), CSng(Points(mJ).Y)), New SharpDX.Vector2(CSng(Points(mI).X), CSng(Points(mI).Y)))
                mV2 = SharpDX.Vector2.Subtract(New SharpDX.Vector2(CSng(Points(mJ + 1).X), CSng(Points(mJ + 1).Y)), New SharpDX.Vector2(CSng(Points(mI).X), CSng(Points(mI).Y)))
                mV1.Normalize()
                mV2.Normalize()
                If xApp.IsEqual(mV1.X, mV2.X) AndAlso xApp.IsEqual(mV1.Y, mV2.Y) Then
                    Points.Points(mJ).Alive = False
                Else
                    mI = mJ
                    Exit For
                End If
            Next
            mCycles = mCycles + 1
            ' mCycles limits the outer loop to N + 1 passes, which ends it once an inner pass
            ' finds no new anchor and mI stops moving.
            If mCycles > mN Or mI > mN - 1 Then
                Exit Do
            End If

        Loop

        Points.Purge()

    End Sub
    ''' <summary>
    ''' Interface access to DispTag.
    ''' </summary>
    Property DisplayTag() As String Implements LorvoLix.Gr2D.iGraphicEntity2D.DisplayTag

        Get
            Return DispTag
        End Get
        Set(ByVal Value As String)
            DispTag = Value

        End Set
    End Property
End Class
End Namespace
