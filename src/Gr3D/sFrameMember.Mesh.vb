Imports ZENLELIX.LorvoLix.Common

Namespace Gr3D
Partial Public Structure sFrameMember
    ''' <summary>
    ''' Each cross-section line XSLins(1..NLines), drawn in the local XY plane, is extruded along
    ''' local +Z over Length less both offsets, in NLineDiv steps. The plate faces the right-hand
    ''' side of its line.
    ''' </summary>
    Public Function GetLocalMesh(ByVal inMeshPref As cMeshPreferences) As sGMEntities
        Dim lMesh As New sGMEntities(0)
        Dim tL As Double = Length() - Offset1 - Offset2
        Dim nL As Integer = Math.Max(1, inMeshPref.NLineDiv)
        For k As Integer = 1 To NLines
            Dim tA As sPoint3D = XSLins(k).Pt1, tB As sPoint3D = XSLins(k).Pt2
            Dim tN As New sPoint3D(tB.Y - tA.Y, -(tB.X - tA.X), 0)
            If tN.X = 0 And tN.Y = 0 Then Continue For
            tN.Normalize()
            Dim Pts(nL + 1, 2), Nrm(nL + 1, 2) As sPoint3D
            For i As Integer = 1 To nL + 1
                Dim tZ As Double = tL * (i - 1) / nL
                Pts(i, 1) = New sPoint3D(tA.X, tA.Y, tZ)
                Pts(i, 2) = New sPoint3D(tB.X, tB.Y, tZ)
                Nrm(i, 1) = tN
                Nrm(i, 2) = tN
            Next
            lMesh.Add(mPipingMeshing.MeshPointGrid(Pts, Nrm, inMeshPref))
        Next
        Return lMesh
    End Function
End Structure
End Namespace
