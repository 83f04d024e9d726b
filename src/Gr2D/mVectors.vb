Option Explicit On

Imports SharpDX
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
    Public Module mVectors

#Region "Angle Calculation Routines"

  ''' <summary>
  '''     Calculates the angle between two lines (in Radians)
  ''' </summary>
  ''' <param name="inL1">Line 1</param>
  ''' <param name="inL2">Line 2</param>
  ''' <returns>Double</returns>
  ''' <remarks></remarks>
  Public Function AngleBetweenLinesIn2D(ByVal inL1 As cLine2D, ByVal inL2 As cLine2D, Optional ByVal GetAcute As Boolean = False) As Double
    Dim v1 As Vector2 = inL1.ToVector()
    Dim v2 As Vector2 = inL2.ToVector()
    Dim lnglen1 As Double = v1.Length
    Dim lnglen2 As Double = v2.Length
    ' A zero-length line returns 0 instead of dividing by zero.
    If lnglen1 * lnglen2 > App.Tol.PointMerge Then

      Dim CalcVal As Double = Vector2.Dot(v1, v2) / (lnglen1 * lnglen2)
      ' A cosine within 5 decimals of -1 is taken as exactly pi, so Acos never sees a value
      ' rounded just below -1.
      If Math.Round(CalcVal, 5) = -1 Then
        CalcVal = Math.PI
      Else
        CalcVal = Math.Acos(Math.Min(CalcVal, 1.0))
      End If
      ' With GetAcute the result is in 0..pi/2; otherwise it is in 0..pi.
      If GetAcute And CalcVal > (Math.PI / 2) Then
        Return Math.PI - CalcVal
      Else
        Return CalcVal
      End If
    Else
      Return 0
    End If

  End Function

#End Region

    Public Function PointDistFromLineSegment2D(ByVal inPt As System.Drawing.PointF, ByVal inPt1 As System.Drawing.PointF, ByVal inPt2 As System.Drawing.PointF) As Double
        Dim v1 As New Vector2(inPt.X, inPt.Y)
        Dim v2 As New Vector2(inPt2.X, inPt2.Y)
        v2 = Vector2.Subtract(v2, New Vector2(inPt1.X, inPt1.Y))
        Dim v3 As Vector2 = Vector2.Subtract(v1, New Vector2(inPt1.X, inPt1.Y))
        Dim c1 As Double = Vector2.Dot(v2, v3)
        Dim c2 As Double = Vector2.Dot(v2, v2)
        Dim Dist As Double
        ' Strict bounds mean a projection landing exactly on an end point returns Double.MaxValue.
        ' The sPoint2D overload includes the end points.
        If (c1 > 0) And (c1 < c2) Then
            ' Squared perpendicular distance. For point (1,1) and segment (0,0)-(2,0): c1=2 and
            ' c2=4, so 2 - 4/4 = 1, giving distance 1.
            Dist = Vector2.Dot(v3, v3) - (c1 * c1) / c2
            Dist = Math.Abs(Dist)
            Dist = Math.Sqrt(Dist)
        Else
            Dist = Double.MaxValue
        End If
        Return Dist
    End Function

    ''' <summary>
    ''' Calculates the distance from inPt to the line segement between inPt1 and inPt2
    ''' </summary>
    ''' <param name="inPt"></param>
    ''' <param name="inPt1"></param>
    ''' <param name="inPt2"></param>
    ''' <returns>Double.MaxValue if the point is outside the line segment</returns>
    ''' <remarks></remarks>
    Public Function PointDistFromLineSegment2D(ByVal inPt As sPoint2D, ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D) As Double
        Dim v1 As New Vector2Double(inPt.X, inPt.Y)
        Dim v2 As New Vector2Double(inPt2.X, inPt2.Y)
        v2 = Vector2Double.Subtract(v2, New Vector2Double(inPt1.X, inPt1.Y))
        Dim v3 As Vector2Double = Vector2Double.Subtract(v1, New Vector2Double(inPt1.X, inPt1.Y))
        Dim c1 As Double = Vector2Double.Dot(v2, v3)
        Dim c2 As Double = Vector2Double.Dot(v2, v2)
        Dim Dist As Double
        If (c1 >= 0) And (c1 <= c2) Then
            Dist = Vector2Double.Dot(v3, v3) - (c1 * c1) / c2
            ' Rounding can leave a tiny negative value, and Abs keeps Sqrt from returning NaN.
            Dist = Math.Abs(Dist)
            Dist = Math.Sqrt(Dist)
        Else
            Dist = Double.MaxValue
        End If
        Return Dist
    End Function

    Public Function PointDistFromRay2D(ByVal inPt As sPoint2D, ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D) As Double
        Dim v1 As New Vector2(inPt.X, inPt.Y)
        Dim v2 As New Vector2(inPt2.X, inPt2.Y)
        v2 = Vector2.Subtract(v2, New Vector2(inPt1.X, inPt1.Y))
        Dim v3 As Vector2 = Vector2.Subtract(v1, New Vector2(inPt1.X, inPt1.Y))
        Dim c1 As Double = Vector2.Dot(v2, v3)
        Dim c2 As Double = Vector2.Dot(v2, v2)
        Dim Dist As Double
        ' There is no test on c1, so this is the distance to the whole line through the two
        ' points, including points behind inPt1.
        Dist = Vector2.Dot(v3, v3) - (c1 * c1) / c2
        Dist = Math.Abs(Dist)
        Dist = Math.Sqrt(Dist)
        Return Dist
    End Function
    ''' <summary>
    ''' Both intervals must be ordered low to high. outW is 1-based and holds the returned count of
    ''' values. For example, U=[0,5] and V=[3,8] return 2 with outW(1)=3 and outW(2)=5.
    ''' </summary>
    Private Function IntervalIntersection2D(ByVal inU0 As Double, ByVal inU1 As Double, ByVal inV0 As Double, ByVal inV1 As Double, ByRef outW() As Double) As Integer
        Dim MaxCount As Integer
    Dim MyRet() As Double
    If inU1 < inV0 Or inU0 > inV1 Then
      'U0,U1 -----  V0,V1 ''//Segments U and V are disjoint (essentially non-overlapping)
      MaxCount = 0
      ReDim MyRet(MaxCount)
      outW = MyRet
      Return 0
    ElseIf inU1 > inV0 Then
      If inU0 < inV1 Then
        MaxCount = 2
        ReDim MyRet(MaxCount)
        If inU0 < inV0 Then
          MyRet(1) = inV0
        Else
          MyRet(1) = inU0
        End If
        If inU1 > inV1 Then
          MyRet(2) = inV1
        Else
          MyRet(2) = inU1

        End If
        outW = MyRet
        Return 2
      Else
        '//u.e0 == v.e1  -- segments ---u1---v0-- intersect at one point u1 = v0 = w
        MaxCount = 1
        ReDim MyRet(MaxCount)
        MyRet(1) = inU0
        outW = MyRet
        Return 1
      End If
    Else
      '//u.e1 == v.e0  -- segments ---v1---u0--   intersect at one point v1 = u0 = w
      MaxCount = 1
      ReDim MyRet(MaxCount)
      MyRet(1) = inU1
      outW = MyRet
      Return 1
    End If
  End Function


    ''' <summary>
    ''' Intersects the segments inL0 and inL1. outPts is 1-based and holds the crossing point, or the
    ''' two ends of the shared part when collinear segments overlap.
    ''' </summary>
    ''' <returns>Intersect (one point), Overlapped (two points), Parallel (parallel and apart) or
    ''' NoIntersect (the lines cross outside a segment, or collinear segments do not meet).</returns>
    Public Function SegmentIntersection2D(ByVal inL0 As cLine2D, ByVal inL1 As cLine2D, ByRef outPts() As sPoint2D) As LineLineChecks
        Return LineIntersection2D(inL0, inL1, True, outPts)
    End Function

    ''' <summary>
    ''' Intersects the unbounded lines through inL0 and inL1; outPt gets the meeting point.
    ''' </summary>
    ''' <returns>Intersect, Parallel (parallel and apart) or SameRay (both on one line; outPt is
    ''' left as it was).</returns>
    Public Function RayIntersection2D(ByVal inL0 As cLine2D, ByVal inL1 As cLine2D, ByRef outPt As sPoint2D) As LineLineChecks
        Dim tPts() As sPoint2D = Nothing
        RayIntersection2D = LineIntersection2D(inL0, inL1, False, tPts)
        If RayIntersection2D = LineLineChecks.Intersect Then outPt = tPts(1)
    End Function

    ''' <summary>
    ''' The work of SegmentIntersection2D (inSegments) and RayIntersection2D (not inSegments).
    ''' </summary>
    Private Function LineIntersection2D(ByVal inL0 As cLine2D, ByVal inL1 As cLine2D, ByVal inSegments As Boolean, ByRef outPts() As sPoint2D) As LineLineChecks
        Const SqrEps As Double = 0.000001
        Const ParTol As Double = 0.000000001
        Dim P0 As sPoint2D = inL0.Pt1
        Dim D0x As Double = inL0.Pt2.X - P0.X, D0y As Double = inL0.Pt2.Y - P0.Y
        Dim D1x As Double = inL1.Pt2.X - inL1.Pt1.X, D1y As Double = inL1.Pt2.Y - inL1.Pt1.Y
        Dim Ex As Double = inL1.Pt1.X - P0.X, Ey As Double = inL1.Pt1.Y - P0.Y
        Dim SqrLen0 As Double = D0x * D0x + D0y * D0y
        Dim SqrLen1 As Double = D1x * D1x + D1y * D1y
        If inSegments And (SqrLen0 = 0 Or SqrLen1 = 0) Then Return LineLineChecks.NoIntersect
        Dim aCross As Double = D0x * D1y - D0y * D1x
        If SqrLen0 > 0 And SqrLen1 > 0 And aCross * aCross > SqrEps * SqrLen0 * SqrLen1 Then
            'the lines cross: for segments the point must lie on both
            Dim s As Double = (Ex * D1y - Ey * D1x) / aCross
            Dim t As Double = (Ex * D0y - Ey * D0x) / aCross
            If inSegments And (s < -ParTol Or s > 1 + ParTol Or t < -ParTol Or t > 1 + ParTol) Then Return LineLineChecks.NoIntersect
            ReDim outPts(1)
            outPts(1) = New sPoint2D(P0.X + s * D0x, P0.Y + s * D0y)
            Return LineLineChecks.Intersect
        End If
        'parallel: apart, or on one line
        Dim SqrLenE As Double = Ex * Ex + Ey * Ey
        aCross = Ex * D0y - Ey * D0x
        If aCross * aCross > SqrEps * SqrLen0 * SqrLenE Then Return LineLineChecks.Parallel
        If Not inSegments Then Return LineLineChecks.SameRay
        Dim s0 As Double = (D0x * Ex + D0y * Ey) / SqrLen0
        Dim s1 As Double = s0 + (D0x * D1x + D0y * D1y) / SqrLen0
        Dim W() As Double = Nothing
        Dim n As Integer = IntervalIntersection2D(0, 1, Math.Min(s0, s1), Math.Max(s0, s1), W)
        If n = 0 Then Return LineLineChecks.NoIntersect
        ReDim outPts(n)
        For i As Integer = 1 To n
            outPts(i) = New sPoint2D(P0.X + W(i) * D0x, P0.Y + W(i) * D0y)
        Next
        If n = 2 Then Return LineLineChecks.Overlapped
        Return LineLineChecks.Intersect
    End Function

    Public Function CheckThreePointsColinear2D(ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D, ByVal inPt3 As sPoint2D) As Boolean
        Dim v1 As Vector2 = Vector2.Subtract(inPt2.ToVector2, inPt1.ToVector2)
        Dim v2 As Vector2 = Vector2.Subtract(inPt3.ToVector2, inPt1.ToVector2)
        ' Because directions from inPt1 are compared, this is True only when inPt2 and inPt3 lie
        ' on the same side of inPt1. If inPt1 lies between them, it returns False.
        v1.Normalize()
        v2.Normalize()
        If IsEqual(v1.X, v2.X) AndAlso IsEqual(v1.Y, v2.Y) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Creates a ray starting at P0 that is a bissectrice of the angle between inPR and inPL
    ''' </summary>
    ''' <param name="inPL"></param>
    ''' <param name="inPR"></param>
    ''' <param name="inP0"></param>
    ''' <returns>Returns a null line if any two points are identical</returns>
    ''' <remarks></remarks>
    Public Function GetBisectorRay(ByVal inPL As sPoint2D, ByVal inP0 As sPoint2D, ByVal inPR As sPoint2D) As cLine2D
        Dim outRay As New cLine2D  'Return a null lline
        If CheckThreePointsColinear2D(inPL, inP0, inPR) Then
            'Colinear so rotate 90 degrees and return
            Dim ln1 As New cLine2D(inP0, inPL)
            Dim ln2 As New cLine2D(inP0, inPR)
            ' The same angle means inPL and inPR lie on the same side of inP0, so the bisector
            ' runs along that side.
            If IsEqual(ln1.AngleDeg, ln2.AngleDeg) Then
                outRay = New cLine2D(inP0, inPR)
            Else
                outRay = New cLine2D(inP0, inPR)
                ' Moving to the origin first makes the rotation turn about inP0.
                outRay.Move(-inP0.X, -inP0.Y)
                outRay.Rotate(-90)
                outRay.Move(inP0.X, inP0.Y)
            End If
        Else
            Dim Ln1 As New cLine2D(inP0, inPL)
            Dim ln2 As New cLine2D(inP0, inPR)
            ' Both arms are cut by the same ExpD, so their new start points sit equally far from
            ' inP0 and their midpoint lies on the bisector. For arms 10 and 40, ExpD = 1.
            Dim ExpD As Double = Math.Min(Ln1.Length, ln2.Length) / 10.0
            Ln1.ExpandShrink(-ExpD, 0, False)
            ln2.ExpandShrink(-ExpD, 0, False)
            Dim bsln As New cLine2D
            bsln.Pt1 = Ln1.Pt1
            bsln.Pt2 = ln2.Pt1
            outRay.Pt1 = inP0
            outRay.Pt2 = bsln.GetMidPoint
        End If
        Return outRay
    End Function
  End Module
End Namespace
