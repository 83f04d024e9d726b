' Derives plane normals, collinearity and line angles from points and lines using sVector3
' arithmetic; the collinearity test reuses the angle function together with the tolerance in
' xApp.App.Tol.
Imports SharpDX
Imports ZENLELIX.LorvoLix.Common

Namespace Gr3D
Public Module mVectors3
    ''' <summary>
    ''' Crosses P1 − P2 with P2 − P3, so the normal follows the right-hand rule over the point order
    ''' and swapping two points flips it; collinear points give a zero cross product.
    ''' </summary>
    Function PlaneNormal(inPt1 As sGMPoint, inPt2 As sGMPoint, inPt3 As sGMPoint, Optional NormalizeToUnit As Boolean = True) As sVector3
        Dim v1 As sVector3 = sVector3.Subtract(inPt1.ToVector3(), inPt2.ToVector3)
        Dim v2 As sVector3 = sVector3.Subtract(inPt2.ToVector3, inPt3.ToVector3)
        PlaneNormal = sVector3.Cross(v1, v2)
        If NormalizeToUnit = True Then PlaneNormal.Normalize()
        Return PlaneNormal
    End Function
    Function PlaneNormal(inPt1 As sPoint3D, inPt2 As sPoint3D, inPt3 As sPoint3D, Optional NormalizeToUnit As Boolean = True) As sVector3
        Dim v1 As sVector3 = sVector3.Subtract(inPt1.ToVector3(), inPt2.ToVector3)
        Dim v2 As sVector3 = sVector3.Subtract(inPt2.ToVector3, inPt3.ToVector3)
        PlaneNormal = sVector3.Cross(v1, v2)
        If NormalizeToUnit = True Then PlaneNormal.Normalize()
        Return PlaneNormal
    End Function
    Function CheckThreePointsInLine(inPt1 As sPoint3D, inPt2 As sPoint3D, inPt3 As sPoint3D) As Boolean
        ' Check three points in line
        Dim CosAng As Double
        Dim L1, L2 As sGMLine
        L1 = New sGMLine(inPt1, inPt2, "")
        L2 = New sGMLine(inPt1, inPt3, "")
        CosAng = mVectors3.AngleBetweenLinesIn3D(L1, L2)
        ' The value tested is the angle in radians, accepted when within tolerance of 0 or π;
        ' coincident points also pass, because the angle function returns 0 for them.
        If Math.Abs(CosAng) <= xApp.App.Tol.PointMerge Or Math.Abs(Math.Abs(CosAng) - Math.PI) <= xApp.App.Tol.PointMerge Then
            Return True
        Else
            Return False
        End If
    End Function
    Function AngleBetweenLinesIn3D(inL1 As sGMLine, inL2 As sGMLine, Optional GetAcute As Boolean = False) As Double
        ' Returns the angle in radian between two lines in 3D space - each line Is defined by two points. 
        ' No angle is returned If L1 And/Or L2 have zero length. Returns a value between Pi And 0. 
        Dim s1 As New sVector3(inL1.Pt2.X - inL1.Pt1.X, inL1.Pt2.Y - inL1.Pt1.Y, inL1.Pt2.Z - inL1.Pt1.Z)
        Dim s2 As New sVector3(inL2.Pt2.X - inL2.Pt1.X, inL2.Pt2.Y - inL2.Pt1.Y, inL2.Pt2.Z - inL2.Pt1.Z)
        ' Product of the squared lengths; below 0.0001 the angle is reported as 0, so lengths 0.05
        ' and 0.1 (product 0.000025) count as degenerate.
        Dim p As Double = sVector3.Dot(s1, s1) * sVector3.Dot(s2, s2)
        If p < 0.0001 Then
            Return 0.0
        Else
            Dim d As Double = sVector3.Dot(s1, s2) / Math.Sqrt(p)
            ' Clamping keeps Acos defined when rounding pushes the cosine just past ±1; with
            ' GetAcute an angle of 2π/3 is folded to π/3.
            d = Math.Acos(Math.Max(-1.0, Math.Min(1.0, d)))
            If GetAcute And d > Math.PI / 2 Then Return Math.PI - d Else Return d
        End If

    End Function

End Module
End Namespace
