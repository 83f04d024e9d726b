Imports ZENLELIX.LorvoLix.Common

Namespace Gr3D
Partial Public Structure sCone
    ''' <summary>
    ''' The cone side along local +Z, Rad1 at z = 0 and Rad2 at the far end (Length less both
    ''' offsets). inReverse turns the normals toward the axis, for an inner surface.
    ''' </summary>
    Public Function GetLocalMesh(ByVal inMeshPref As cMeshPreferences, ByVal inReverse As Boolean) As sGMEntities
        Return mPipingMeshing.MeshConeAlongZ(Rad1, Rad2, Length() - Offset1 - Offset2, inMeshPref.NPipeXSDiv, inMeshPref.NLineDiv, inReverse, inMeshPref)
    End Function
End Structure

Partial Public Structure sCylinder
    ''' <summary>
    ''' The cylinder side along local +Z, Length less both offsets long. A division count of 0
    ''' takes NPipeXSDiv round and NLineDiv along from inMeshPref.
    ''' </summary>
    Public Function GetLocalMesh(ByVal inMeshPref As cMeshPreferences, ByVal inTDiv As Integer, ByVal inLDiv As Integer) As sGMEntities
        If inTDiv <= 0 Then inTDiv = inMeshPref.NPipeXSDiv
        If inLDiv <= 0 Then inLDiv = inMeshPref.NLineDiv
        Return mPipingMeshing.MeshConeAlongZ(Radius, Radius, Length() - Offset1 - Offset2, inTDiv, inLDiv, False, inMeshPref)
    End Function
    ''' <summary>
    ''' One ring per extrusion station along local +Z (a normalised station is a fraction of the
    ''' length). Each ring is scaled by Scale2 along X and Scale3 along Y and shifted by Offset2
    ''' and Offset3.
    ''' </summary>
    Public Function GetLocalMesh(ByVal inMeshPref As cMeshPreferences, ByVal inExtParams As sExtrudeParams) As sGMEntities
        Dim nS As Integer = inExtParams.NPoints
        If nS < 2 Then Return GetLocalMesh(inMeshPref, 0, 0)
        Dim tL As Double = Length() - Offset1 - Offset2
        Dim nT As Integer = Math.Max(3, inMeshPref.NPipeXSDiv)
        Dim Pts(nS, nT + 1), Nrm(nS, nT + 1) As sPoint3D
        For i As Integer = 1 To nS
            With inExtParams.Points(i)
                Dim tZ As Double = If(inExtParams.IsNormalized, .Station * tL, .Station)
                For j As Integer = 1 To nT + 1
                    Dim f As Double = 2 * Math.PI * (j - 1) / nT
                    Pts(i, j) = New sPoint3D(Radius * .Scale2 * Math.Cos(f) + .Offset2, Radius * .Scale3 * Math.Sin(f) + .Offset3, tZ)
                    Nrm(i, j) = New sPoint3D(.Scale3 * Math.Cos(f), .Scale2 * Math.Sin(f), 0)
                    Nrm(i, j).Normalize()
                Next
            End With
        Next
        Return mPipingMeshing.MeshPointGrid(Pts, Nrm, inMeshPref)
    End Function
End Structure
End Namespace
