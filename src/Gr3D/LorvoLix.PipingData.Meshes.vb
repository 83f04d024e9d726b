Imports ZENLELIX.LorvoLix.Common

Namespace Gr3D
Partial Public Structure sPipeBend
    ''' <summary>
    ''' The bent pipe about local Z: its centre line is the arc of radius BendRadius from StartAng
    ''' to EndAng, measured as GetLocalPath does (point (BendRadius, 0, 0) turned by RotateAboutZ),
    ''' in inNCurveDiv steps, with inNXSDiv divisions round the section.
    ''' </summary>
    Public Function GetLocalMesh(ByVal inMeshPref As cMeshPreferences, ByVal inNCurveDiv As Integer, ByVal inNXSDiv As Integer) As sGMEntities
        Dim nS As Integer = Math.Max(1, inNCurveDiv)
        Dim C(nS + 1), U(nS + 1), V(nS + 1) As sPoint3D
        Dim R(nS + 1) As Double
        For i As Integer = 1 To nS + 1
            U(i) = BendRadialDir(StartAng + (EndAng - StartAng) * (i - 1) / nS)
            C(i) = New sPoint3D(BendRadius * U(i).X, BendRadius * U(i).Y, 0)
            V(i) = New sPoint3D(0, 0, 1)
            R(i) = PipeDia / 2
        Next
        Return mPipingMeshing.MeshSweptCircle(C, U, V, R, 0, 360, inNXSDiv, False, inMeshPref)
    End Function
    ''' <summary>
    ''' The same bend with one ring per extrusion station: a station is a length along the arc, or
    ''' a fraction of the arc when normalised. Each ring is scaled by Scale2 (radially) and Scale3
    ''' (along Z) and shifted by Offset2 and Offset3 in those directions; inTDiv divisions round.
    ''' </summary>
    Public Function GetLocalMesh(ByVal inMeshPref As cMeshPreferences, ByVal inExtParams As sExtrudeParams, ByVal inTDiv As Integer) As sGMEntities
        Dim nS As Integer = inExtParams.NPoints
        If nS < 2 Then Return GetLocalMesh(inMeshPref, 8, inTDiv)
        Dim nT As Integer = Math.Max(3, inTDiv)
        Dim tArcL As Double = BendRadius * Math.Abs(EndAng - StartAng) * Math.PI / 180
        Dim Pts(nS, nT + 1), Nrm(nS, nT + 1) As sPoint3D
        For i As Integer = 1 To nS
            With inExtParams.Points(i)
                Dim tF As Double = If(inExtParams.IsNormalized, .Station, If(tArcL > 0, .Station / tArcL, 0))
                Dim tU As sPoint3D = BendRadialDir(StartAng + (EndAng - StartAng) * tF)
                For j As Integer = 1 To nT + 1
                    Dim f As Double = 2 * Math.PI * (j - 1) / nT
                    Dim tR As Double = BendRadius + .Offset2 + PipeDia / 2 * .Scale2 * Math.Cos(f)
                    Pts(i, j) = New sPoint3D(tR * tU.X, tR * tU.Y, .Offset3 + PipeDia / 2 * .Scale3 * Math.Sin(f))
                    Nrm(i, j) = New sPoint3D(.Scale3 * Math.Cos(f) * tU.X, .Scale3 * Math.Cos(f) * tU.Y, .Scale2 * Math.Sin(f))
                    Nrm(i, j).Normalize()
                Next
            End With
        Next
        Return mPipingMeshing.MeshPointGrid(Pts, Nrm, inMeshPref)
    End Function
    ''' <summary>
    ''' The unit vector from the bend centre at angle inAng (degrees), as GetLocalPath turns it.
    ''' </summary>
    Private Function BendRadialDir(ByVal inAng As Double) As sPoint3D
        Dim tU As New sPoint3D(1, 0, 0)
        tU.RotateAboutZ(inAng)
        Return tU
    End Function
End Structure
End Namespace
