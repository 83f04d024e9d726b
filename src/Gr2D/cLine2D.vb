' Models a straight 2D segment from Pt1 to Pt2 and provides its geometry queries, splitting,
' transforms, GDI drawing and XML read/write. Most queries build on Length, ToVector and AngleDeg,
' and several use one local frame: translate so Pt1 is at the origin, then rotate by AngleDeg, so
' that the sign of a point's local Y gives its side of the line. Tolerance tests read the shared
' xApp.App.Tol settings, chiefly PointMerge; ExtendToMeet widens PointMerge while it works and
' restores it afterwards. When HasCurve is set, drawing and XML go through CurveSegment, and
' Rotate, Move and Scale also transform CurveSegment whenever its CurveType is not None. Endpoint
' values, flags and tags travel with copies made by Duplicate, which the splitting and offset
' methods use as their starting point.
Imports System.Drawing
Imports SharpDX
Imports ZENLELIX.MathUtil.Geometry

Imports ZENLELIX.LorvoLix.Common

Imports System.Xml
Imports System.Windows.Forms

Imports ZENLELIX.LorvoLix.Common.Resources

Imports ZENLELIX.MathUtil
Imports ZENLELIX.LorvoLix.Gr2D


Namespace Gr2D

    ''' <summary>
    ''' Represents a graphic line entity on the 2D plane (x,y). 
    ''' </summary>
    ''' <remarks></remarks>
    <ZENLELIX.ZENLELIXCommon.cClassIDAttribute("e7e1324a-2bb2-4079-991c-1eede5248b7b")> _
    Partial Public Class cLine2D
        Implements iGraphicEntity2D
        Implements IComparable


        ''' <summary>
        ''' Written to XML only when non-empty, and read back from the IDName tag.
        ''' </summary>
        Public IDName As String ' For specific objects
        Public Pt1 As sPoint2D
        Public Pt2 As sPoint2D
        ''' <summary>
        ''' Supplies visibility, pen and brush for drawing; WriteToXML writes it only when DispTag
        ''' is empty.
        ''' </summary>
        Public DrawProps As sDrawProperties
        ''' <summary>
        ''' Drawn and written to XML only when HasCurve is set, but Rotate, Move and Scale transform
        ''' it whenever its CurveType is not None; Duplicate copies it through its own Duplicate.
        ''' </summary>
        Public CurveSegment As cCurveSegment 'Will be deprecated in favor of HasCurve
        ''' <summary>
        ''' Draw2D draws nothing while this is False; IsAlive reads and writes this field.
        ''' </summary>
        Public Alive As Boolean
        ''' <summary>
        ''' SelectAtPoint overwrites this on every hit test, so a miss clears an earlier selection.
        ''' </summary>
        Public Selected As Boolean
        ''' <summary>
        ''' When non-empty, WriteToXML writes this tag in place of DrawProps.
        ''' </summary>
        Public DispTag As String ' to be used to label object after meshing
        Public LevelZ As Double
        Public Hidden As Boolean
        Public Tag As String ' to be used for mesh layer id
        ''' <summary>
        ''' An empty value is replaced by "Line2D" on both write and read; "/" plus this value also
        ''' ends ReadFromXML.
        ''' </summary>
        Public XMLTag As String ' use to output to xmlentities
        ''' <summary>
        ''' Chooses the drawing path in Draw2D and whether CurveSegment is written to XML.
        ''' </summary>
        Public HasCurve As Boolean
        Public Thickness As Double

#Region " constructors "

        ''' <summary>
        ''' Create a new line entity with no dimensions or location and set as active.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            ' Chains to New(True), so both endpoints keep their default values until they are
            ' assigned.
            Me.New(True)
        End Sub

        ''' <summary>
        ''' The given points are stored as passed, after New(True) has run.
        ''' </summary>
        Public Sub New(inP1 As sPoint2D, inP2 As sPoint2D)
            Me.New(True)
            Me.Pt1 = inP1
            Me.Pt2 = inP2
        End Sub

        ''' <summary>
        ''' Values are read from index 1 to 4 and index 0 is ignored; a shorter array leaves the
        ''' remaining coordinates at their defaults. For example, an array {0, 1, 2} has upper bound
        ''' 2, which gives Pt1 = (1, 2) and leaves Pt2 unset.
        ''' </summary>
        Public Sub New(inVars() As Double)
            Me.New(True)
            Pt1 = New sPoint2D
            Pt2 = New sPoint2D
            Dim n As Double

            n = inVars.GetUpperBound(0)
            If n > 0 Then Pt1.X = inVars(1)
            If n > 1 Then Pt1.Y = inVars(2)
            If n > 2 Then Pt2.X = inVars(3)
            If n > 3 Then Pt2.Y = inVars(4)

        End Sub

        ''' <summary>
        ''' A line from (inX1, inY1) to (inX2, inY2).
        ''' </summary>
        Public Sub New(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double)
            ' Chains to New(True) first and then replaces both endpoints.
            Me.New(True)
            Pt1 = New sPoint2D(inX1, inY1)
            Pt2 = New sPoint2D(inX2, inY2)
        End Sub

#End Region

#Region " iGraphicEntity2D methods "
        '''' <summary>
        '''' Draw the 2D line
        '''' </summary>
        '''' <param name="inPaper">A System.Drawing.Graphics object.</param>
        '''' <param name="inViewer">A cGraphicViewerGDI object</param>
        '''' <remarks></remarks>
        Public Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) Implements iGraphicEntity2D.Draw2D
            ' Both DrawProps.Visible and Alive must be True, or nothing is drawn.
            If Not Me.DrawProps.Visible Or Not Me.Alive Then Exit Sub

            ' A curved line gives its whole drawing to CurveSegment, using the same DrawProps and
            ' Hidden flag, and skips the straight-segment path below.
            If Me.HasCurve Then
                Me.CurveSegment.Draw2D(inPaper, inViewer, Me.DrawProps, Me.Hidden)
                Exit Sub
            End If

            Dim p1F As PointF
            Dim p2F As PointF
            Dim lenPxls As Single
            Dim cPen As Pen

            ' Endpoints are mapped to device pixels by the viewer before the pen is chosen,
            ' because GetPen receives the on-screen length and not the model length.
            p1F = inViewer.ProjectedToDevice(Me.Pt1)
            p2F = inViewer.ProjectedToDevice(Me.Pt2)
            ' For example, device points (0, 0) and (30, 40) give lenPxls = 50.
            lenPxls = Math.Sqrt(Math.Pow(p2F.X - p1F.X, 2) + Math.Pow(p2F.Y - p1F.Y, 2))
            cPen = DrawProps.GetPen(Me.Hidden, lenPxls)
            inPaper.DrawLine(cPen, p1F, p2F)
            ' A new pen is built on each call, so it is disposed here once the line is drawn.
            cPen.Dispose()
        End Sub

        '''' <summary>
        '''' Draw an arrow at the end of the line
        '''' </summary>
        '''' <param name="inPaper">A System.Drawing.Graphics object</param>
        '''' <param name="inViewer">A cGraphicViewerGDI object</param>
        '''' <remarks></remarks>
        Public Sub DrawDirectionArrow(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI)
            ' The triangle head is placed at 75% of the way from Pt1 and rotated by the negated
            ' line angle, so it points along the line; the pen and brush come from DrawProps and
            ' are disposed afterwards.
            Dim arrowUp As New sArrowHead(eArrowHeadTypes.Triangle)
            Dim cBrush As Brush
            Dim cPen As Pen
            cPen = Me.DrawProps.GetPen()
            cBrush = Me.DrawProps.GetBrush()

            arrowUp.ScaleX = 1.5
            arrowUp.ScaleY = 1.5
            arrowUp.Draw2D(inPaper, inViewer, GetPointAtXFraction(0.75), False, -AngleDeg, DrawProps.LineColor, cPen, cBrush)
            cPen.Dispose()
            cBrush.Dispose()
        End Sub

#End Region

#Region " line functions "

        ''' <summary>
        ''' Returns this line as a vector relative to its origin.
        ''' </summary>
        ''' <returns></returns>
        Public Function ToVector() As Vector2
            ' Pt2 minus Pt1; for example, (1, 1) to (4, 5) gives (3, 4), whose length 5 equals
            ' Length().
            Return Vector2.Subtract(Pt2.ToVector2, Pt1.ToVector2)
        End Function

        ''' <summary>
        ''' Get the bounds of the line (independent of tolerance).
        ''' </summary>
        ''' <returns></returns>
        Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds
            ' A fresh bounds value is grown by each endpoint through UpdateBounds; CurveSegment
            ' plays no part in it.
            Dim _bounds As New sBounds2D(0.0)
            UpdateBounds(_bounds)
            Return _bounds
        End Function

        ''' <summary>
        ''' Moves Pt1 backward and Pt2 forward along the line's own direction; negative amounts
        ''' shorten the line instead of lengthening it.
        ''' </summary>
        Public Sub ExpandShrink(inDx1 As Double, inDx2 As Double, Optional isRelative As Boolean = False)
            Dim leng As Double
            Dim dx As Double
            Dim dy As Double

            With Me
                leng = Me.Length
                ' Lines shorter than the merge tolerance are left as they are, which also keeps
                ' the division by leng below away from zero.
                If leng < xApp.App.Tol.PointMerge Then Exit Sub
                dx = .Pt2.X - Pt1.X
                dy = .Pt2.Y - Pt1.Y
                ' Relative mode reads inDx1 and inDx2 as fractions of the current length; for
                ' example, on (0, 0)-(10, 0), values 0.1 and 0.2 give (-1, 0)-(12, 0).
                If isRelative Then
                    .Pt1.X = .Pt1.X - dx * inDx1
                    .Pt2.X = .Pt2.X + dx * inDx2
                    .Pt1.Y = .Pt1.Y - dy * inDx1
                    .Pt2.Y = .Pt2.Y + dy * inDx2
                Else
                    ' Absolute mode scales the direction to unit length, so inDx1 and inDx2 are
                    ' distances; on (0, 0)-(10, 0), values 1 and 2 also give (-1, 0)-(12, 0).
                    .Pt1.X = .Pt1.X - dx * (inDx1 / leng)
                    .Pt2.X = .Pt2.X + dx * (inDx2 / leng)
                    .Pt1.Y = .Pt1.Y - dy * (inDx1 / leng)
                    .Pt2.Y = .Pt2.Y + dy * (inDx2 / leng)
                End If
            End With
        End Sub


        ''' <summary>
        ''' Make a copy of the 2D line and with a specified starting point.
        ''' </summary>
        ''' <param name="inPt1">A sPoint2D structure that specifies the starting point for the line.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetOffsetLine(ByRef inPt1 As sPoint2D) As cLine2D
            ' Returns a translated copy with the same direction and length, starting at inPt1;
            ' inPt1 itself is not changed.
            Dim newE As cLine2D
            Dim v1 As Vector2

            'Copy Me to newE
            newE = Me.Duplicate
            v1 = Me.ToVector
            With newE
                .Pt1 = inPt1
                .Pt2.X = inPt1.X + v1.X
                .Pt2.Y = inPt1.Y + v1.Y
            End With
            Return newE
        End Function

        ''' <summary>
        ''' Make a copy of the 2D line moved normal to itself by inOffset: a positive offset moves it
        ''' to the right of the direction Pt1 to Pt2, a negative one to the left.
        ''' </summary>
        ''' <param name="inOffset">The normal distance to the copy.</param>
        Public Function GetOffsetLine(ByVal inOffset As Double) As cLine2D
            ' The copy keeps every field of this line; a zero-length line is returned unchanged
            ' because it has no normal.
            Dim newE As cLine2D = Me.Duplicate
            Dim L As Double = Length()
            If L = 0 Then Return newE
            ' (nx, ny) is the unit normal (dy, -dx)/L scaled by inOffset. For example, (0, 0)-(10,
            ' 0) with offset 2 gives nx = 0 and ny = -2, which moves the copy to y = -2.
            Dim nx As Double = (Pt2.Y - Pt1.Y) / L * inOffset
            Dim ny As Double = -(Pt2.X - Pt1.X) / L * inOffset
            With newE
                .Pt1.X = Pt1.X + nx : .Pt1.Y = Pt1.Y + ny
                .Pt2.X = Pt2.X + nx : .Pt2.Y = Pt2.Y + ny
            End With
            Return newE
        End Function


        ''' <summary>
        ''' Checks this line against a point in the Y plane and splits it into two lines if
        ''' it straddles that point. 
        ''' </summary>
        ''' <param name="inY">A double that is the Y point used to check and split the line.</param>
        ''' <param name="outLower">A reference to the cLine2D structure that will be filled if 
        ''' it is below the point.</param>
        ''' <param name="outUpper">A reference to the cLine2D structure that will be filled if 
        ''' it is above the point.</param>
        ''' <returns>A LineOffsetCheck enum that is:
        ''' - FullyBelow if both ends of the line are below the point;
        ''' - FullyAbove if both ends of the line are above the point;
        ''' - OnLevel if both ends of the line are on the point or
        ''' - Intersect, in which case outLower and outUpper are filled.</returns>
        ''' <remarks></remarks>
        Public Function SplitByYOffset(ByVal inY As Double, ByRef outLower As cLine2D, ByRef outUpper As cLine2D) As LineOffsetChecks
            ' Each test uses the xApp tolerance comparisons, so ends within tolerance of inY count
            ' as on the level, not below or above it.
            If xApp.IsLess(Pt1.Y, inY) And xApp.IsLess(Pt2.Y, inY) Then
                Return LineOffsetChecks.FullyBelow
            ElseIf xApp.IsGreater(Pt1.Y, inY) And xApp.IsGreater(Pt2.Y, inY) Then
                Return LineOffsetChecks.FullyAbove
            ElseIf xApp.IsEqual(Pt1.Y, inY) And xApp.IsEqual(Pt2.Y, inY, 0) Then
                Return LineOffsetChecks.OnLevel
            ElseIf xApp.IsLess(Pt1.Y, inY) And xApp.IsGreater(Pt2.Y, inY) Or xApp.IsLess(Pt2.Y, inY) And xApp.IsGreater(Pt1.Y, inY) Then
                ' Both halves start as full copies, so tags and draw properties carry over; only
                ' the crossing end changes, taken from GetXForY.
                outUpper = Me.Duplicate
                outLower = Me.Duplicate
                ' For example, (0, 0)-(4, 4) split at inY = 1 gives the crossing (1, 1), with
                ' upper (1, 1)-(4, 4) and lower (0, 0)-(1, 1); the Else branch handles a line that
                ' runs downward.
                If xApp.IsLess(Pt1.Y, inY) And xApp.IsGreater(Pt2.Y, inY) Then
                    outUpper.Pt1.Y = inY
                    outUpper.Pt1.X = Me.GetXForY(inY)
                    outLower.Pt2 = outUpper.Pt1
                Else
                    outUpper.Pt2.Y = inY
                    outUpper.Pt2.X = Me.GetXForY(inY)
                    outLower.Pt1 = outUpper.Pt2
                End If
                Return LineOffsetChecks.Intersect
            End If
        End Function


        Public Function ExtendToMeet(ByVal inLine As cLine2D) As ZENLELIX.LorvoLix.Common.FunctionResponse
            Dim pt As sPoint2D
            ExtendToMeet = FunctionResponse.NotOK
            ' The point-merge tolerance is widened tenfold for the intersection test only; because
            ' exceptions are caught, the reset below always runs.
            xApp.App.Tol.SetPointMerge(xApp.App.Tol.PointMerge * 10)
            Try
                pt = New sPoint2D
                ' The intersection point replaces whichever endpoint is nearer to it, so the far
                ' end stays fixed; any outcome other than Intersect leaves the line unchanged and
                ' returns NotOK.
                Select Case mVectors.RayIntersection2D(Me, inLine, pt)
                    Case LineLineChecks.Intersect
                        If pt.DistanceFromPoint(Me.Pt1) < pt.DistanceFromPoint(Pt2) Then
                            Pt1 = pt
                        Else
                            Pt2 = pt
                        End If
                        ExtendToMeet = FunctionResponse.OK
                    Case Else
                End Select
            Catch ex As Exception

            End Try
            xApp.App.Tol.ReSetPointMerge()
        End Function

        ''' <summary>
        ''' Returns inNParts segments in indices 1 to inNParts, with index 0 left empty. For
        ''' example, (0, 0)-(8, 0) in 4 parts gives 0-2, 2-4, 4-6 and 6-8 along X.
        ''' </summary>
        Public Function DivideInEqualParts(ByVal inNParts As Integer) As cLine2D()
            Dim inc As Integer
            Dim segs() As cLine2D
            Dim v1 As Vector2

            v1 = Me.ToVector
            ReDim segs(inNParts)
            For inc = 1 To inNParts
                segs(inc) = New cLine2D
                ' Each segment runs from fraction (inc-1)/inNParts to inc/inNParts of the vector,
                ' so adjacent segments share exact endpoints.
                segs(inc).Pt1.X = Pt1.X + v1.X * ((inc - 1) / inNParts)
                segs(inc).Pt1.Y = Pt1.Y + v1.Y * ((inc - 1) / inNParts)
                segs(inc).Pt2.X = Pt1.X + v1.X * (inc / inNParts)
                segs(inc).Pt2.Y = Pt1.Y + v1.Y * (inc / inNParts)
            Next
            Return segs

        End Function

        Public Function DivideByPointsOnLine(ByVal inPts() As sPoint2D) As cLine2D()
            Dim inc As Integer
            Dim sorted() As Double
            Dim lenAll As Double
            Dim lenTest1 As Double
            Dim lenTest2 As Double
            Dim segs() As cLine2D
            Dim n As Integer
            Dim newPt As sPoint2D

            Dim cPts As cPoints2D
            Dim nSegs As Integer

            cPts = New cPoints2D
            n = inPts.GetUpperBound(0)
            cPts.Points = inPts
            ' Duplicates are removed before counting, so repeated points do not create zero-length
            ' segments, and the count after removal chooses the case below.
            cPts.RemoveDuplicates()
            inPts = cPts.Points
            'inPoints were not cloned.
            n = inPts.GetUpperBound(0)
            ' Points occupy indices 1 to n, so n is the number of dividing points and the result
            ' holds n+1 segments from index 1.
            Select Case n
                Case 0
                    nSegs = 1
                    ReDim segs(nSegs)
                    ' With no points, the result holds this line itself rather than a copy.
                    segs(nSegs) = Me
                Case 1
                    nSegs = 2
                    ReDim segs(nSegs)
                    ' A single point is used as given and is not moved onto the line.
                    segs(1) = New cLine2D(Pt1, inPts(1))
                    segs(2) = New cLine2D(inPts(1), Pt2)
                Case 2
                    nSegs = 3
                    ReDim segs(nSegs)
                    segs(nSegs) = Me
                    ' With two points, the one nearer Pt1 comes first, so the segments run in
                    ' order from Pt1 to Pt2; segs(3) is assigned again below.
                    lenTest1 = Pt1.DistanceFromPoint(inPts(1))
                    lenTest2 = Pt1.DistanceFromPoint(inPts(2))
                    If lenTest1 < lenTest2 Then
                        segs(1) = New cLine2D(Pt1, inPts(1))
                        segs(2) = New cLine2D(inPts(1), inPts(2))
                        segs(3) = New cLine2D(inPts(2), Pt2)
                    Else
                        segs(1) = New cLine2D(Pt1, inPts(2))
                        segs(2) = New cLine2D(inPts(2), inPts(1))
                        segs(3) = New cLine2D(inPts(1), Pt2)
                    End If

                Case Else
                    ' For three or more points, each point becomes its distance from Pt1 as a
                    ' fraction of the length, and the fractions are sorted.
                    lenAll = Length()
                    ReDim sorted(n)
                    newPt = New sPoint2D()

                    For inc = 1 To n

                        ' For example, on (0, 0)-(10, 0), points (7, 0), (2, 0) and (5, 0) give
                        ' 0.7, 0.2 and 0.5, which sort to 0.2, 0.5 and 0.7, and the segments
                        ' become 0-2, 2-5, 5-7 and 7-10.
                        sorted(inc) = Pt1.DistanceFromPoint(inPts(inc)) / lenAll
                    Next
                    ' Only indices 1 to n are sorted, which keeps the unused slot 0 out of the
                    ' order.
                    Array.Sort(Of Double)(sorted, 1, n)
                    For inc = 1 To n
                        'Get the coordinates
                        inPts(inc).X = Pt1.X + sorted(inc) * (Pt2.X - Pt1.X)
                        inPts(inc).Y = Pt1.Y + sorted(inc) * (Pt2.Y - Pt1.Y)
                    Next
                    ReDim segs(n + 1)
                    'first seg from P1
                    segs(1) = New cLine2D(Pt1, inPts(1))
                    For inc = 1 To (n - 1)
                        segs(inc + 1) = New cLine2D(inPts(inc), inPts(inc + 1))
                    Next
                    segs(n + 1) = New cLine2D(inPts(n), Pt2)
            End Select

            'Set common properties
            If Not segs Is Nothing Then
                For inc = 1 To segs.GetUpperBound(0)
                    segs(inc).LevelZ = Me.LevelZ
                    segs(inc).DispTag = Me.DispTag
                    segs(inc).Hidden = Me.Hidden
                    segs(inc).DispTag = Me.DispTag
                    segs(inc).Tag = Me.Tag
                Next
            End If

            Return segs
        End Function

        ''' <summary>
        ''' Splits a copy of this line at its intersections with inLins, using
        ''' cLines2D.DevideForLineIntersections; an empty inLins gives a one-element list that holds
        ''' a copy.
        ''' </summary>
        Public Shadows Function DevideByLines(ByVal inLins As cLines2D) As cLines2D
            Dim sigs As New cLines2D(0)
            Dim segs As cLines2D
            With Me
                If inLins.Count > 0 Then
                    segs = New cLines2D(0)
                    segs.Add(.Duplicate)
                    segs.DevideForLineIntersections(inLins, False)
                    Return segs
                Else
                    sigs.Add(.Duplicate)
                    Return sigs
                End If
            End With
        End Function

        ''' <summary>
        ''' With isCW True, swaps the ends so that X does not decrease from Pt1 to Pt2; with False,
        ''' so that Y does not decrease. A line already in that order is left unchanged.
        ''' </summary>
        Public Sub SetLineDirection(Optional ByRef isCW As Boolean = True)
            Dim pt As sPoint2D
            If isCW Then
                If Pt2.X - Pt1.X < 0 Then
                    pt = Pt1
                    Pt1 = Pt2
                    Pt2 = pt
                End If
            Else
                If Pt2.Y - Pt1.Y < 0 Then
                    pt = Pt1
                    Pt1 = Pt2
                    Pt2 = pt
                End If
            End If
        End Sub

        Public Sub SetLineDirection(ByVal inPt As sPoint2D, Optional ByRef isCW As Boolean = True)
            Dim pt As sPoint2D
            Dim needsFlip As Boolean

            ' inPt is moved into the line's local frame, with Pt1 at the origin and the line along
            ' local X; the sign of local Y then gives inPt's side, as in CheckPointStatus.
            pt = inPt
            pt.Move(-Pt1.X, -Pt1.Y)
            pt.Rotate(Me.AngleDeg)
            ' With isCW True the ends are swapped when inPt has negative local Y, and with False
            ' when it has positive local Y; a point on the line never causes a swap.
            If isCW Then
                If pt.Y < 0 Then needsFlip = True
            Else
                If pt.Y > 0 Then needsFlip = True
            End If
            If needsFlip Then
                pt = Pt1
                Pt1 = Pt2
                Pt2 = pt
            End If
        End Sub

        Public Overloads Sub FlipAboutAxis(ByVal inAxis As ZENLELIX.LorvoLix.Common.FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis

            Select Case inAxis
                Case FlipAxisTypes.y, FlipAxisTypes.x
                    Me.Pt1.FlipAboutAxis(inAxis)
                    Me.Pt2.FlipAboutAxis(inAxis)
                ' The mid axes flip about the line's own bounding-box centre: the line is moved so
                ' that centre is at the origin, flipped, and moved back.
                Case FlipAxisTypes.midx, FlipAxisTypes.midy
                    Dim inPw As New sBounds2D(0)
                    Me.UpdateBounds(inPw)
                    Me.Move(-inPw.MidX, -inPw.MidY)
                    Me.Pt1.FlipAboutAxis(inAxis)
                    Me.Pt2.FlipAboutAxis(inAxis)
                    Me.Move(inPw.MidX, inPw.MidY)

            End Select


        End Sub

        ''' <summary>
        ''' Each endpoint is mirrored across inLine on its own; CurveSegment is not changed here.
        ''' </summary>
        Public Sub FlipAboutLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.FlipAboutLine
            Me.Pt1.FlipAboutLine(inLine)
            Me.Pt2.FlipAboutLine(inLine)
        End Sub

#End Region

#Region " iTransformable2D "

        Public Sub Rotate(ByVal inCx As Double, ByVal inCy As Double) Implements iGraphicEntity2D.Rotate
            With Me
                .Pt1.Rotate(inCx, inCy)
                .Pt2.Rotate(inCx, inCy)
                ' The curve is transformed together with the endpoints only when its type is not
                ' None, so that it stays attached to them; Rotate, Move and Scale below follow the
                ' same rule.
                If Not .CurveSegment.CurveType = CurveTypes.None Then .CurveSegment.Rotate(inCx, inCy)
            End With
        End Sub

        Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntity2D.Rotate
            With Me
                .Pt1.Rotate(inAngle)
                .Pt2.Rotate(inAngle)
                If Not .CurveSegment.CurveType = CurveTypes.None Then .CurveSegment.Rotate(inAngle)
            End With
        End Sub

        Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Move
            With Me
                .Pt1.Move(inDx, inDy)
                .Pt2.Move(inDx, inDy)
                If Not .CurveSegment.CurveType = CurveTypes.None Then .CurveSegment.Move(inDx, inDy)
            End With
        End Sub

        Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Scale
            With Me
                .Pt1.Scale(inDx, inDy)
                .Pt2.Scale(inDx, inDy)
                If Not .CurveSegment.CurveType = CurveTypes.None Then .CurveSegment.Scale(inDx, inDy)
            End With
        End Sub

        Public Sub ScaleToFitInRectangle(ByVal inRect As cRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle
        End Sub

        ''' <summary>
        ''' Selected only when both endpoints lie inside inRect; a line that only crosses the
        ''' rectangle is not selected.
        ''' </summary>
        Public Function SelectInRectangle(ByVal inRect As cRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle
            Return inRect.CheckPointInside(Pt1) And inRect.CheckPointInside(Pt2)
        End Function
#End Region

#Region " iMoldable2D "

        Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ZENLELIX.LorvoLix.Common.ClipReturnTypes) Implements iGraphicEntity2D.Clip
        End Sub

        Public Sub Clip(ByVal inPg As cPolygon2D, ByVal inRetain As ZENLELIX.LorvoLix.Common.ClipReturnTypes) Implements iGraphicEntity2D.Clip
        End Sub

        Public Sub Clip(ByVal inRect As cRectangle2D, ByVal inRetain As ZENLELIX.LorvoLix.Common.ClipReturnTypes) Implements iGraphicEntity2D.Clip
        End Sub

#End Region

#Region " iInteractive2D "

        Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint
            Dim lenTest As Double
            ' The hit test measures distance to the finite segment, not to its extension, and
            ' compares it with the MousePickModel tolerance.
            lenTest = mVectors.PointDistFromLineSegment2D(New sPoint2D With {.X = inX, .Y = inY}, Pt1, Pt2)
            If lenTest <= ZENLELIX.LorvoLix.Common.xApp.App.Tol.MousePickModel Then
                Me.Selected = True
                Return True
            Else
                Me.Selected = False
                Return False
            End If
        End Function

#End Region

#Region " iInteractive "

        ''' <summary>
        ''' Only the two endpoints grow the bounds; the bounds are passed ByRef and accumulate
        ''' across calls.
        ''' </summary>
        Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds
            Me.Pt1.UpdateBounds(inBound)
            Me.Pt2.UpdateBounds(inBound)
        End Sub

#End Region

#Region " Read write to graphic file "

        Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As ZENLELIX.LorvoLix.Common.FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile
        End Function

        Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As ZENLELIX.LorvoLix.Common.FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile
            inGRF.WriteLine2D(Me)
        End Function

#End Region

#Region " iEntity "
        ''' <summary>
        ''' Write a cLine2D node to XML and add its nodes
        ''' as child nodes of the input node
        ''' </summary>
        ''' <param name="inFile">A reference to the cXMLFile object</param>
        ''' <param name="inTabs">An integer specifying the indentation of the node in the file.</param>
        Public Sub WriteToXML(ByRef inFile As ZENLELIX.LorvoLix.Common.cXMLFile, ByVal inTabs As Integer) Implements iGraphicEntity2D.WriteToXML
            Dim fl As cXMLFile

            ' An empty XMLTag is set to "Line2D" here, and this changes the field for later reads.
            If XMLTag = "" Then XMLTag = "Line2D"
            With inFile
                fl = inFile
                fl.WriteNodeStart(XMLTag, inTabs)
                If Not Me.IDName = "" Then
                    ' Optional values are written only when set, so ReadFromXML leaves those
                    ' fields unchanged when their tags are absent.
                    fl.WriteValueLine("IDName", Me.IDName, inTabs + 1)
                End If
                ' Endpoints are written as attribute lines with X and Y, the form that ReadFromXML
                ' parses for the Pt1 and Pt2 tags.
                fl.WriteAttributeLine("Pt1", inTabs + 1, _
                                      "X", xApp.DblToStr(Me.Pt1.X), _
                                      "Y", xApp.DblToStr(Me.Pt1.Y))
                fl.WriteAttributeLine("Pt2", inTabs + 1, _
                                      "X", xApp.DblToStr(Me.Pt2.X), _
                                      "Y", xApp.DblToStr(Me.Pt2.Y))

                ' Hidden is written only when True, and HasCurve only together with its
                ' CurveSegment node.
                If Me.Hidden Then fl.WriteValueLine("Hidden", Me.Hidden.ToString, inTabs + 1)

                If Me.HasCurve Then
                    fl.WriteValueLine("HasCurve", Me.HasCurve.ToString, inTabs + 1)
                    Me.CurveSegment.WriteToXML(inFile, inTabs + 1, "CurveSegment")
                End If

                ' A non-empty DispTag is written in place of the draw properties, so such a line
                ' is read back without DrawProperties.
                If Me.DispTag <> "" Then
                    fl.WriteValueLine("DispTag", Me.DispTag, inTabs + 1)
                Else
                    Me.DrawProps.WriteToXML(inFile, inTabs + 1)
                End If
                If Me.Tag <> "" Then fl.WriteValueLine("Tag", Me.Tag, inTabs + 1)
                fl.WriteNodeEnd(XMLTag, inTabs)
            End With
        End Sub

        Public Function WriteToXML(ByRef inFile As ZENLELIX.LorvoLix.Common.cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) As Boolean
            With inFile
                ' Writes a compact single attribute line with X1, Y1, X2 and Y2 under inTag;
                ' ReadFromXML reads Pt1 and Pt2 tags rather than this form.
                inFile.WriteAttributeLine(inTag, inTabs, _
                                   "X1", xApp.DblToStr(Pt1.X), _
                                   "Y1", xApp.DblToStr(Pt1.Y), _
                                   "X2", xApp.DblToStr(Pt2.X), _
                                   "Y2", xApp.DblToStr(Pt2.Y))
            End With

        End Function

        ''' <summary>
        ''' Reads what WriteToXML(inFile, inTabs) writes, up to inEndTag or the closing tag.
        ''' </summary>
        Public Sub ReadFromXML(ByRef inFile As ZENLELIX.LorvoLix.Common.cXMLFile, ByVal inEndTag As String) Implements iGraphicEntity2D.ReadFromXML
            Dim aL() As String
            If XMLTag = "" Then XMLTag = "Line2D"
            ' Reads line by line until the end tag or end of file; tags not listed below are
            ' skipped.
            Do Until inFile.EOF()
                inFile.ReadNextLine()
                Select Case inFile.TagText
                    Case "IDName"
                        IDName = inFile.ValString
                    Case "Pt1"
                        aL = inFile.AttributesPairString
                        ' A missing X or Y attribute is read as 0.
                        Pt1 = New sPoint2D(cXMLFile.FindDblAttrFromPairList(aL, "X", 0), cXMLFile.FindDblAttrFromPairList(aL, "Y", 0))
                    Case "Pt2"
                        aL = inFile.AttributesPairString
                        Pt2 = New sPoint2D(cXMLFile.FindDblAttrFromPairList(aL, "X", 0), cXMLFile.FindDblAttrFromPairList(aL, "Y", 0))
                    Case "Hidden"
                        Hidden = inFile.ValBool
                    Case "HasCurve"
                        HasCurve = inFile.ValBool
                    Case "CurveSegment"
                        CurveSegment = New cCurveSegment
                        ' The nested reader reads up to "/CurveSegment", so the lines of the curve
                        ' do not reach this loop.
                        CurveSegment.ReadFromXML(inFile, "/CurveSegment")
                    Case "DispTag"
                        DispTag = inFile.ValString
                    Case "DrawProperties"
                        ' Only the draw properties' attributes are applied; other fields keep
                        ' their current values.
                        DrawProps.FromAttrPairList(inFile.AttributesPairString)
                    Case "Tag"
                        Tag = inFile.ValString
                    ' Stops at either the caller's end tag or the closing tag of this entity,
                    ' whichever comes first.
                    Case inEndTag, "/" & XMLTag
                        Exit Do
                End Select
            Loop
        End Sub

#End Region


#Region " should depreciate "

        ''' <summary>
        ''' Get or set whether the entity is alive
        ''' </summary>
        ''' <value>A boolean value.</value>
        ''' <returns>True or false</returns>
        ''' <remarks>A spent entity will no longer respond to methods and will only participate
        ''' </remarks>
        Public Property IsAlive() As Boolean Implements iGraphicEntity2D.IsAlive
            Get
                Return Alive
            End Get
            Set(ByVal Value As Boolean)
                Alive = Value
            End Set
        End Property

        Private Property Tag1() As String Implements iGraphicEntity2D.Tag
            Get
                Return Me.Tag
            End Get
            Set(ByVal value As String)
                Tag = value
            End Set
        End Property
        Public Property Edited() As Boolean Implements iGraphicEntity2D.Edited
            Get
                ' Returning Nothing as a Boolean gives False, and the setter discards its value.
                Return Nothing
            End Get
            Set(ByVal Value As Boolean)

            End Set
        End Property

        Public Property TextProperties() As sTextProperties Implements iGraphicEntity2D.TextProperties
            Get
                ' Always returns the default sTextProperties value, and the setter discards its
                ' value.
                Return Nothing
            End Get
            Set(ByVal Value As sTextProperties)

            End Set
        End Property

        Public Property ArrowEnd() As sArrowHead Implements iGraphicEntity2D.ArrowEnd
            Get
                With Me
                End With
            End Get
            Set(ByVal Value As sArrowHead)
                With Me
                End With
            End Set
        End Property

        Public Property ArrowStart() As sArrowHead Implements iGraphicEntity2D.ArrowStart
            Get
                With Me
                End With
            End Get
            Set(ByVal Value As sArrowHead)
                With Me
                End With
            End Set
        End Property

        '''' <summary>
        '''' Get graphic vertices as a sPoint2D
        '''' This should be deprecated
        '''' </summary>
        '''' <value>A PointF object</value>
        '''' <returns>A PointF object</returns>
        '''' <remarks>PointF and PointD structures define the point position as single and double values in the
        '''' graphic coordinate framework. This should be deprecated
        '''' </remarks>
        Public Property Pt1F() As PointF
            Get
                With Me
                    ' Reads and writes the single-precision form of the endpoint through
                    ' sPoint2D.PtF.
                    Return .Pt1.PtF
                End With
            End Get
            Set(ByVal value As PointF)
                With Me
                    .Pt1.PtF = value
                End With
            End Set
        End Property

        Public Property Pt2F() As PointF
            Get
                With Me
                    Return .Pt2.PtF
                End With
            End Get
            Set(ByVal value As PointF)
                With Me
                    .Pt2.PtF = value
                End With
            End Set
        End Property

        ''' <summary>
        ''' Get or set the display tag
        ''' </summary>
        ''' <value>A string value that is used as a display tag.</value>
        ''' <returns>A string value that is used as a display tag.</returns>
        ''' <remarks>Can be used to display the ID along with the object.</remarks>
        Public Property DisplayTag() As String Implements iGraphicEntity2D.DisplayTag
            Get
                Return DispTag
            End Get
            Set(ByVal Value As String)
                DispTag = Value
            End Set
        End Property

        Public Property DrawProperties() As sDrawProperties Implements iGraphicEntity2D.DrawProperties
            Get
                Return DrawProps
            End Get
            Set(value As sDrawProperties)
                DrawProps = value
            End Set
        End Property

        Public ReadOnly Property PointCordList() As String
            Get
                Dim astring As String = ""
                With Me
                    ' Produces "x1,y1,x2,y2," with a trailing comma, for example "0,0,10,0," for
                    ' (0, 0)-(10, 0).
                    astring = astring & xApp.DblToStr(.Pt1.X) & "," & xApp.DblToStr(.Pt1.Y) & "," & _
                                        xApp.DblToStr(.Pt2.X) & "," & xApp.DblToStr(.Pt2.Y) & ","
                End With


                Return astring
            End Get
        End Property

        Public Overrides Function ToString() As String
            With Me
                ' For example, (0, 0)-(10, 5) gives " X1 = 0  Y1 = 0   X2 = 10  Y2 = 5", with
                ' number formatting left to xApp.DblToStr.
                Return " X1 = " & xApp.DblToStr(Me.Pt1.X) & "  Y1 = " & xApp.DblToStr(Me.Pt1.Y) & "   X2 = " & _
                         xApp.DblToStr(Me.Pt2.X) & "  Y2 = " & xApp.DblToStr(Me.Pt2.Y)
            End With
        End Function


#End Region

#Region " other "

        Public Sub AlignFromOriginToLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.AlignFromOriginToLine
            ' Places a shape built at the origin along +X onto inLine: it is rotated to inLine's
            ' angle first and then moved to inLine.Pt1.
            Me.Rotate(-inLine.AngleDeg)
            Me.Move(inLine.Pt1.X, inLine.Pt1.Y)
        End Sub
        Public Sub AlignFromLineToOrigin(ByVal inRefLine As cLine2D) Implements iGraphicEntity2D.AlignFromLineToOrigin
            ' The inverse of AlignFromOriginToLine, in reverse order: the move comes first and the
            ' rotation undoes inLine's angle.
            Me.Move(-inRefLine.Pt1.X, -inRefLine.Pt1.Y)
            'Referenced line has its orientation
            Me.Rotate(inRefLine.AngleDeg)
        End Sub
#End Region

#Region "IComparable"

        ''' <summary>
        ''' Tests for a geometric match rather than giving an order: it returns PartailMatch when
        ''' the endpoints coincide within PointMerge in either direction, and None otherwise or when
        ''' obj is not a cLine2D.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            'compare with a tolerance
            Dim lineTo As cLine2D
            Dim tol As Double
            Dim test1 As Boolean
            Dim test2 As Boolean

            CompareTo = ZENLELIX.LorvoLix.Common.ObjectCompareResults.None
            Try
                lineTo = DirectCast(obj, cLine2D)
                tol = xApp.App.Tol.PointMerge
                ' test1 matches ends as given and test2 matches them reversed, so a line and its
                ' reverse count as the same.
                test1 = Me.Pt1.DistanceFromPoint(lineTo.Pt1) <= tol AndAlso Me.Pt2.DistanceFromPoint(lineTo.Pt2) <= tol
                test2 = Me.Pt1.DistanceFromPoint(lineTo.Pt2) <= tol AndAlso Me.Pt2.DistanceFromPoint(lineTo.Pt1) <= tol
                If test1 OrElse test2 Then
                    CompareTo = ZENLELIX.LorvoLix.Common.ObjectCompareResults.PartailMatch
                Else

                End If
            Catch ex As Exception
            End Try

        End Function


#End Region

        ''' <summary>
        ''' Get the type of the class through an enum
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function EntityType() As String Implements iGraphicEntity2D.EntityType
            ' Reports the sLine2D entity type name as a string.
            Return ZENLELIX.LorvoLix.Common.GrEntityTypes.sLine2D.ToString
        End Function
        Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious

        End Sub

        ''' <summary>
        ''' Returns a copy of this entity
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Duplicate() As cLine2D
            Dim outLine As cLine2D
            ' The endpoints and CurveSegment are copied through their own Duplicate methods; the
            ' other fields are assigned directly.
            outLine = New cLine2D(True)
            With outLine
                .IDName = IDName
                .Pt1 = Me.Pt1.Duplicate
                .Pt2 = Me.Pt2.Duplicate
                .DrawProps = Me.DrawProps    'to be deprecated for DrawProperties
                .Alive = Me.Alive
                .Selected = Me.Selected
                .DispTag = Me.DispTag
                .LevelZ = Me.LevelZ
                .Hidden = Me.Hidden
                .Tag = Me.Tag
                .XMLTag = Me.XMLTag
                .HasCurve = Me.HasCurve
                .Thickness = Me.Thickness
                .CurveSegment = Me.CurveSegment.Duplicate
            End With
            Return outLine
        End Function

        ''' <summary>
        ''' Returns the midpoint of this line segment
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetMidPoint() As sPoint2D
            ' For example, (0, 0)-(10, 4) gives (5, 2).
            Return New sPoint2D((Pt1.X + Pt2.X) / 2, (Pt1.Y + Pt2.Y) / 2)
        End Function

        ''' <summary>
        ''' Returns the quarter point on this line segment
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetQuarterPoint() As sPoint2D
            ' The point a quarter of the way from Pt1; for example, (0, 0)-(8, 4) gives (2, 1).
            Return New sPoint2D(Pt1.X + (Pt2.X - Pt1.X) / 4, _
                                    Pt1.Y + (Pt2.Y - Pt1.Y) / 4)
        End Function

        ''' <summary>
        ''' Returns a point in the line at the length fraction inDX
        ''' </summary>
        ''' <param name="inDX">A double specifying the fraction from the beginning of the line</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetPointAtXFraction(ByVal inDX As Double) As sPoint2D
            ' Linear interpolation from Pt1: 0 gives Pt1 and 1 gives Pt2, while values outside 0
            ' to 1 give points on the extension beyond the ends.
            Return New sPoint2D(Pt1.X + (Pt2.X - Pt1.X) * inDX, _
                                Pt1.Y + (Pt2.Y - Pt1.Y) * inDX)
        End Function

        Public Function GetPointAtDistanceFromP1(ByVal inL1 As Double) As sPoint2D
            Dim tLen As Double
            Dim den As Double
            Dim pt As sPoint2D

            ' The distance becomes a fraction of the length; for example, on (0, 0)-(10, 0), inL1
            ' = 3 gives (3, 0). A zero-length line returns (0, 0) rather than Pt1.
            tLen = Me.Length
            If tLen > 0 Then
                den = inL1 / tLen
                pt = New sPoint2D(Pt1.X + (Pt2.X - Pt1.X) * den, _
                                    Pt1.Y + (Pt2.Y - Pt1.Y) * den)
                Return pt
            Else
                Return New sPoint2D(0, 0)
            End If
        End Function
        ''' <summary>
        ''' Returns a specified number of equally spaced points along the line.
        ''' </summary>
        ''' <param name="inNPoints">An integer specifying the number of points.</param>
        ''' <returns>A cPoints2D object that contains the point coordinates.</returns>
        ''' <remarks></remarks>
        Public Function GetPointsAlongLength(ByVal inNPoints As Integer, Optional ByVal inOmitCorners As Boolean = False) As cPoints2D
            Dim inc As Integer
            Dim d As Double
            Dim n As Integer
            Dim tLen As Double
            Dim pts As cPoints2D

            tLen = Me.Length
            n = inNPoints
            pts = New cPoints2D(n)
            If inOmitCorners Then
                n = 0
            Else
                n = 2
            End If

            ' Points sit at k/(inNPoints+1) for k from 1 to inNPoints, so the ends are never
            ' included; for example, 3 points fall at fractions 0.25, 0.5 and 0.75.
            d = 1 / (inNPoints + 1)
            For inc = 1 To inNPoints

                pts(inc) = GetPointAtXFraction(d * inc)

            Next

            Return pts

        End Function
        ''' <summary>
        ''' Returns the points that divide the line into equal segments no longer than inDivL
        ''' </summary>
        ''' <param name="inDivL"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetPointsAlongLength(ByVal inDivL As Double, Optional ByVal inOmitCorners As Boolean = False) As cPoints2D
            Dim inc As Integer
            Dim d As Double
            Dim n As Integer
            Dim nDiv As Integer
            Dim radD As Double
            Dim pts As cPoints2D

            pts = New cPoints2D(0)

            'Number of divisions is first calculated
            nDiv = Math.Ceiling(Length() / inDivL)
            n = nDiv - 1
            ' When ends are omitted, only the n interior points are returned, so a line no longer
            ' than inDivL gives an empty set.
            If inOmitCorners Then
                If n > 0 Then
                    pts = New cPoints2D(n)
                    d = 1 / nDiv
                    For inc = 1 To n
                        pts(inc) = GetPointAtXFraction(d * inc)
                    Next

                End If
            Else
                ' With the ends kept, Pt1 is at index 1, the interior points follow, and Pt2 is at
                ' n+2, so the example above returns 5 points.
                pts = New cPoints2D(n + 2)
                pts(1) = Pt1
                If n > 0 Then
                    radD = 1 / nDiv
                    For inc = 1 To n
                        pts(inc + 1) = GetPointAtXFraction(radD * inc)
                    Next
                End If
                pts(n + 2) = Pt2

            End If
            Return pts
        End Function

        Public Function GetCurveExpandedPLine() As cPolyLine2D
            Dim pl As New cPolyLine2D(0)
            If Me.HasCurve Then
            End If
            Return pl
        End Function

        ''' <summary>
        ''' Returns a point at a specific distance normal to the line passing at a
        ''' specific fraction of its length. 
        ''' </summary>
        ''' <param name="inFraction">The length fraction of the line</param>
        ''' <param name="inDist">The distance normal to the line where the point will be placed.</param>
        ''' <returns></returns>
        ''' <remarks>This is a generalized function that can be used to replace functions that get
        ''' points normal to the line in certain fractions of its length.</remarks>
        Public Function GetNomalPoint(ByVal inFraction As Double, ByVal inDist As Double) As sPoint2D
            ' The point is built in the local frame, at inFraction of the length along X and
            ' inDist along Y, and is then rotated back and moved to Pt1. A positive inDist lands
            ' on the side CheckPointStatus calls LeftOfRay.
            Dim pt As New sPoint2D(inFraction * Length, inDist)
            Dim angDeg As Double
            angDeg = Me.AngleDeg
            pt.Rotate(-angDeg)
            pt.Move(Pt1.X, Pt1.Y)
            Return pt
        End Function

        ''' <summary>
        ''' Returns the point normal to this line closest to a given point (or the projection of inPt to the line).
        ''' </summary>
        ''' <param name="inPt">The point that is projected to the line.</param>
        ''' <returns></returns>
        ''' <remarks>This function does not consider the points of intersections with the line's extension</remarks>
        Public Function GetNormalProjectionPoint(ByVal inPt As sPoint2D) As sPoint2D
            Dim pt As sPoint2D
            Dim angDeg As Double
            angDeg = AngleDeg()

            ' Moves inPt into the local frame, drops its Y to land on the line, and maps it back.
            ' Local X is not clamped, so a point past either end projects onto the extension.
            inPt.Move(-Pt1.X, -Pt1.Y)
            inPt.Rotate(angDeg)
            pt = New sPoint2D(inPt.X, 0.0)
            pt.Rotate(-angDeg)
            pt.Move(Pt1.X, Pt1.Y)

            Return pt
        End Function
        Public Function GetProjectionOfPointOnLine(ByVal inPt As sPoint2D, ByVal inP1ToP2 As Boolean) As sPoint2D
            Dim len As Double
            Dim u As Double

            'Length of base vector
            len = Length()

            ' Both branches give the foot of the perpendicular on the line through Pt1 and Pt2;
            ' inP1ToP2 only chooses whether Pt1 or Pt2 is the base of the vectors.
            If inP1ToP2 Then
                Dim l1Vec As Vector2
                Dim ptVec As Vector2

                'The vector of the link
                l1Vec = Vector2.Subtract(Pt2.ToVector2, Pt1.ToVector2)
                'The vector to the point from the start of the line
                ptVec = Vector2.Subtract(inPt.ToVector2, Pt1.ToVector2)
                'tolerance
                Dim lenTest As Double
                Dim tolDist As Double

                lenTest = l1Vec.Length
                tolDist = lenTest / len
                If tolDist <= 0.05 Then lenTest = len * 0.05

                ' u is the projected length as a fraction of the line vector; for example, line
                ' (0, 0)-(10, 0) and point (3, 4) give u = 30/100 = 0.3, and the result (3, 0).
                u = Vector2.Dot(l1Vec, ptVec) / (lenTest ^ 2)

                Dim vMid As Vector2
                Dim vVec As Vector2
                vMid = Vector2.Scale(l1Vec, u)
                vMid = Vector2.Add(vMid, Pt1.ToVector2)
                vVec = Vector2.Subtract(vMid, Pt1.ToVector2)

                Return New sPoint2D(vMid.X, vMid.Y)

            Else
                Dim l1Vec As Vector2
                Dim ptVec As Vector2

                'The vector of the link
                l1Vec = Vector2.Subtract(Pt1.ToVector2, Pt2.ToVector2)
                'The vector to the point from the end of the line
                ptVec = Vector2.Subtract(inPt.ToVector2, Pt2.ToVector2)
                'tolerance
                Dim lenTest As Double
                Dim tolDist As Double

                lenTest = l1Vec.Length
                tolDist = lenTest / len
                If tolDist <= 0.05 Then lenTest = len * 0.05

                ' In this branch u is measured from Pt2 toward Pt1, so the same example gives u =
                ' 70/100 = 0.7 and again (3, 0).
                u = Vector2.Dot(l1Vec, ptVec) / (lenTest ^ 2)
                Dim vMid As Vector2
                Dim vVec As Vector2
                vMid = Vector2.Scale(l1Vec, u)
                vMid = Vector2.Add(vMid, Pt2.ToVector2)
                vVec = Vector2.Subtract(vMid, Pt2.ToVector2)

                Return New sPoint2D(vMid.X, vMid.Y)

            End If
        End Function

        ''' <summary>
        ''' Returns the lowest x coordinate
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function LowerX() As Double
            ' The smallest and largest endpoint coordinates are the same as the line's bounding
            ' box.
            Return Math.Min(Pt1.X, Pt2.X)
        End Function

        Public Function HigherX() As Double
            Return Math.Max(Pt1.X, Pt2.X)
        End Function

        Public Function LowerY() As Double
            Return Math.Min(Pt1.Y, Pt2.Y)
        End Function

        Public Function HigherY() As Double
            Return Math.Max(Pt1.Y, Pt2.Y)
        End Function

        ''' <summary>
        ''' Get the angle between the line and the x axis in degrees
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function AngleDeg() As Double
            ' The degree form of AngleRad, which the local-frame methods use with sPoint2D.Rotate.
            Return xApp.RadToDeg(AngleRad)
        End Function

        ''' <summary>
        ''' Get the angle between the line and the x axis in radians
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function AngleRad() As Double
            ' The angle comes from the direction vector Pt2 minus Pt1, so reversing the line
            ' changes it by a half turn.
            Return xApp.CalculateAngle2D(Pt2.X - Pt1.X, Pt2.Y - Pt1.Y)
        End Function

        Public Function Slope() As Double
            Dim dy As Double
            Dim dx As Double
            dy = Pt2.Y - Pt1.Y
            dx = Pt2.X - Pt1.X
            ' A line that is vertical within ten times the merge tolerance returns 100000 in place
            ' of an infinite slope; for example, (0, 0)-(2, 6) returns 3.
            If Math.Abs(dx) <= xApp.App.Tol.PointMerge * 10 Then
                Return 100000
            Else
                Return dy / dx
            End If
        End Function

        Public Sub Reverse()
            Dim pt As sPoint2D
            ' Swaps the endpoints; CurveSegment is not changed.
            pt = Pt2
            Pt2 = Pt1
            Pt1 = pt
        End Sub
        Public Function AngleToLineCCW(ByVal inLin As cLine2D) As Double
            Dim angA As Double
            Dim angB As Double

            angA = Me.AngleDeg
            angB = inLin.AngleDeg
            ' The difference of the two angles plus 180, wrapped once into 0 to 360; for example,
            ' angles 0 and 90 give 270.
            AngleToLineCCW = angB - angA + 180
            If AngleToLineCCW < 0 Then AngleToLineCCW = AngleToLineCCW + 360
            If AngleToLineCCW > 360 Then AngleToLineCCW = AngleToLineCCW - 360

        End Function

        Public Function AngleToLineDeflected(ByVal inLin As cLine2D) As Double
            Dim angA As Double
            Dim angB As Double

            angA = Me.AngleDeg
            angB = inLin.AngleDeg
            ' A plain difference of angles, with 180 subtracted when it exceeds 180; for example,
            ' 0 and 270 give 90, and 0 and 90 give 90.
            AngleToLineDeflected = angB - angA
            If AngleToLineDeflected > 180 Then AngleToLineDeflected = AngleToLineDeflected - 180

        End Function
        ''' <summary>
        ''' Get the length of the line in frame units.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Length() As Double
            ' Euclidean distance between the endpoints; for example, (0, 0)-(3, 4) gives 5.
            Return Math.Sqrt((Pt2.X - Pt1.X) ^ 2 + (Pt2.Y - Pt1.Y) ^ 2)
        End Function

        Public Function GetXForY(ByRef inY As Double) As Double
            ' Do the tolerance
            Dim dy As Double
            Dim dx As Double
            dy = Pt2.Y - Pt1.Y
            dx = Pt2.X - Pt1.X

            ' A line that is horizontal within PointMerge has no single X for a given Y, so Pt1.X
            ' is returned; otherwise, for example, (0, 0)-(4, 2) at y = 1 gives x = 2.
            If Math.Abs(dy) <= xApp.App.Tol.PointMerge Then
                Return Pt1.X
            Else
                Return Pt1.X + dx / dy * (inY - Pt1.Y)
            End If
        End Function


        Public Function GetDx() As Double
            Return Me.Pt2.X - Me.Pt1.X
        End Function
        Public Function GetDy() As Double
            Return Me.Pt2.Y - Me.Pt1.Y
        End Function

        Public Function IsRightAngle(ByVal inTol As Double) As Boolean
            Dim aDeg As Double
            Dim res As Boolean = False
            ' Tests whether the absolute angle is within inTol of 0, 90, 180, 270 or 360, so the
            ' line is parallel to an axis in either direction; for example, -90 counts as 90.
            aDeg = Math.Abs(Me.AngleDeg)

            If aDeg >= -inTol AndAlso aDeg <= inTol Then
                res = True
            ElseIf aDeg >= (90 - inTol) AndAlso aDeg <= (90 + inTol) Then
                res = True
            ElseIf aDeg >= (180 - inTol) AndAlso aDeg <= (180 + inTol) Then
                res = True
            ElseIf aDeg >= (270 - inTol) AndAlso aDeg <= (270 + inTol) Then
                res = True
            ElseIf aDeg >= (360 - inTol) AndAlso aDeg <= (360 + inTol) Then
                res = True
            End If
            Return res
        End Function

        Public Function IsAlongX() As Boolean
            ' Horizontal within the xApp equality tolerance on Y.
            If xApp.IsEqual(Pt1.Y, Pt2.Y) Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Function IsAlongPositiveX() As Boolean
            'Returns true if the angle between the line and the positive x-direction
            'is between -90 and 90 deg
            With Me
                ' A positive dx is accepted before the tolerance test, so even a very small
                ' positive dx counts; a dx within PointMerge of zero counts only when the line
                ' runs upward or not at all in Y.
                If (.Pt2.X - .Pt1.X) > 0 Then
                    Return True
                ElseIf Math.Abs(.Pt2.X - .Pt1.X) < xApp.App.Tol.PointMerge Then
                    If (.Pt2.Y - .Pt1.Y) >= 0 Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End With
        End Function
        Public Function IsAlongY() As Boolean
            ' Vertical within the xApp equality tolerance on X.
            If xApp.IsEqual(Pt1.X, Pt2.X) Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Function IsSameAsLine(ByVal inLin As cLine2D, ByVal inTol As Double) As Boolean
            Dim pt As sPoint2D
            pt = New sPoint2D
            With Me
                ' The endpoints must match in the same or reversed order, through
                ' sPoint2D.CheckOnPoint; inTol is not used.
                If .Pt1.CheckOnPoint(inLin.Pt1) Then
                    If .Pt2.CheckOnPoint(inLin.Pt2) Then
                        Return True
                    Else
                        Return False
                    End If
                ElseIf .Pt1.CheckOnPoint(inLin.Pt2) Then
                    If .Pt2.CheckOnPoint(inLin.Pt1) Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End With
        End Function

        Public Function IsParallelToLine(ByVal inLin As cLine2D, ByVal inTol As Double) As Boolean
            Dim pts(0) As sPoint2D
            ' Parallel is decided by the status that SegmentIntersection2D returns, and pts is
            ' only its output buffer.
            Select Case SegmentIntersection2D(Me, inLin, pts)
                Case LineLineChecks.Parallel
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        Public Function IsNormalToLine(ByVal inLin As cLine2D, ByVal inTol As Double) As Boolean
        End Function

        Public Function IsSameRayAsLine(ByVal inLin As cLine2D) As Boolean
            Dim inPt As sPoint2D
            inPt = New sPoint2D
            ' True only when mVectors.RayIntersection2D reports SameRay.
            Select Case mVectors.RayIntersection2D(Me, inLin, inPt)
                Case LineLineChecks.SameRay
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        Public Function IsPointOnLine(ByVal inPt As sPoint2D, ByVal inTol As Double) As Boolean
            Dim distLine As Double

            ' Measures distance to the finite segment, so points on the extension beyond either
            ' end are rejected.
            distLine = mVectors.PointDistFromLineSegment2D(inPt, Pt1, Pt2)
            If distLine <= inTol Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Function IsValid() As Boolean
            With Me
                ' Requires both endpoints to be valid and the length to be strictly positive, so a
                ' degenerate line is invalid.
                If .Pt1.IsValid And .Pt2.IsValid Then
                    If Me.Length > 0 Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End With
        End Function

        Public Function IsCwWrtPoint(ByVal inP As sPoint2D) As Boolean
            Dim l1 As cLine2D
            Dim angRad As Double
            l1 = Me.Duplicate
            l1.Move(-inP.X, -inP.Y)
            ' The line is moved so inP is at the origin and rotated by the angle of the direction
            ' from inP to Pt1, which puts Pt1 on local +X. A Pt2 below local X means the line
            ' turns clockwise about inP.
            angRad = New cLine2D(0, 0, l1.Pt1.X, l1.Pt1.Y).AngleDeg
            l1.Rotate(angRad)
            If l1.Pt2.Y < 0.0 Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Function CheckPointStatus(ByVal inPt As sPoint2D) As PointLineChecks
            Dim lineDist As Double
            Dim pt As sPoint2D

            ' Tests run from the most specific to the least: endpoints, then the segment, then the
            ' infinite ray with side. On (0, 0)-(10, 0), (5, 0) is OnLine, (15, 0) is OnRay and
            ' (5, -1) is RightOfRay.
            If inPt.DistanceFromPoint(Pt1) <= xApp.App.Tol.PointMerge Then
                Return PointLineChecks.OnPt1
            ElseIf inPt.DistanceFromPoint(Pt2) <= xApp.App.Tol.PointMerge Then
                Return PointLineChecks.OnPt2
            Else

                lineDist = mVectors.PointDistFromLineSegment2D(inPt, Pt1, Pt2)
                If lineDist <= xApp.App.Tol.PointMerge Then
                    Return PointLineChecks.OnLine
                Else

                    ' The local frame, with Pt1 at the origin and the line along +X, gives the
                    ' side of the ray from the sign of local Y, using the same tolerance for
                    ' OnRay.
                    pt = inPt
                    pt.Move(-Pt1.X, -Pt1.Y)
                    pt.Rotate(Me.AngleDeg)
                    If Math.Abs(pt.Y) <= xApp.App.Tol.PointMerge Then
                        Return PointLineChecks.OnRay
                    ElseIf pt.Y < 0 Then
                        Return PointLineChecks.RightOfRay
                    Else
                        Return PointLineChecks.LeftOfRay
                    End If

                End If
            End If
        End Function

        Public Function CheckLineIsOnMe(ByVal inLine As cLine2D) As Boolean
            Dim lchk1 As PointLineChecks
            Dim lchk2 As PointLineChecks

            lchk1 = CheckPointStatus(inLine.Pt1)
            lchk2 = CheckPointStatus(inLine.Pt2)
            ' Both of inLine's ends must lie on this segment, counting its endpoints, so a line
            ' that runs past either end is rejected.
            If (lchk1 = PointLineChecks.OnPt1 Or lchk1 = PointLineChecks.OnLine Or lchk1 = PointLineChecks.OnPt2) And _
                (lchk2 = PointLineChecks.OnPt1 Or lchk2 = PointLineChecks.OnLine Or lchk2 = PointLineChecks.OnPt2) Then
                Return True
            Else
                Return False
            End If

        End Function

        Public Function CheckPointIsOnMe(ByVal inPt As sPoint2D) As Boolean
            Dim lchk1 As PointLineChecks

            lchk1 = CheckPointStatus(inPt)
            ' True for either endpoint or any point on the segment within PointMerge; points on
            ' the extension are rejected.
            If (lchk1 = PointLineChecks.OnPt1 Or lchk1 = PointLineChecks.OnLine Or lchk1 = PointLineChecks.OnPt2) Then
                Return True
            Else
                Return False
            End If

        End Function
        ''' <summary>
        ''' Return intersection checks
        ''' </summary>
        ''' <param name="inLin">A cLine2D object.</param>
        ''' <param name="outPt">A reference to an array of sPoint2D structures. Feed to return the points of intersection</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CheckIntersectionWithLine(ByVal inLin As cLine2D, ByRef outPt() As sPoint2D) As LineLineChecks
            Return SegmentIntersection2D(Me, inLin, outPt)
        End Function
        Public Function CheckIntersectionWithLine(ByVal inLin As cLine2D) As LineLineChecks
            Dim int() As sPoint2D
            ' A one-slot buffer lets SegmentIntersection2D run when the caller needs only the
            ' status; the points are discarded.
            ReDim int(0)

            Return SegmentIntersection2D(Me, inLin, int)

        End Function


    End Class

End Namespace
