Imports SharpDX

Namespace DX
    Partial Friend Module modStrRebar
        ''' <summary>
        ''' Intersects the ray from inP1 through inP2 with the plane through inPlanePt with normal
        ''' inPlaneN. Returns 1 and sets outHit when the ray meets the plane at or ahead of inP1; 0
        ''' when it runs parallel to the plane or points away from it (outHit is left as it was).
        ''' </summary>
        Public Function Intersect3D_RayPlane(ByVal inP1 As Vector3, ByVal inP2 As Vector3, ByVal inPlaneN As Vector3,
                                             ByVal inPlanePt As Vector3, ByRef outHit As Vector3) As Integer
            Dim tDir As Vector3 = Vector3.Subtract(inP2, inP1)
            Dim tDen As Double = Vector3.Dot(inPlaneN, tDir)
            If Math.Abs(tDen) < 0.0000001 * Math.Max(1.0, tDir.Length() * inPlaneN.Length()) Then Return 0
            Dim tT As Double = Vector3.Dot(inPlaneN, Vector3.Subtract(inPlanePt, inP1)) / tDen
            If tT < 0 Then Return 0
            outHit = Vector3.Add(inP1, Vector3.Multiply(tDir, CSng(tT)))
            Return 1
        End Function
    End Module
End Namespace
