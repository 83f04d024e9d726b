Imports ZENLELIX.LorvoLix.Common

Namespace Gr3D
Partial Public Structure sRingGenXS
    ''' <summary>
    ''' Sweeps the cross-section XSPts(1..n) (X outward from the ring radius, Y along local Z)
    ''' about local Z from Ang1 to Ang2 in NPoints steps. Each side of the section gives its own
    ''' band, with the side's normal pointing out of the section.
    ''' </summary>
    Function GetLocalMesh(ByVal inMeshPref As cMeshPreferences) As sGMEntities
        Dim loMesh As New sGMEntities(0)
        If XSPts Is Nothing Then Return loMesh
        Dim n As Integer = XSPts.GetUpperBound(0)
        If n < 2 Then Return loMesh
        Dim loDiv As Integer = If(NPoints > 0, NPoints, inMeshPref.GetNCurveDiv(Math.Abs(Ang2 - Ang1)))
        ' The sign of the section's area tells which side of each edge is outside.
        Dim loArea As Double = 0
        For i As Integer = 1 To n
            Dim j As Integer = i Mod n + 1
            loArea += XSPts(i).X * XSPts(j).Y - XSPts(j).X * XSPts(i).Y
        Next
        Dim loSg As Double = If(loArea >= 0, 1.0, -1.0)
        ' The section is closed from its last point back to its first.
        For i As Integer = 1 To n
            Dim j As Integer = i Mod n + 1
            Dim dR As Double = XSPts(j).X - XSPts(i).X, dZ As Double = XSPts(j).Y - XSPts(i).Y
            If dR = 0 And dZ = 0 Then Continue For
            Dim loR() As Double = {0, RingRad + XSPts(i).X, RingRad + XSPts(j).X}
            Dim loZ() As Double = {0, XSPts(i).Y, XSPts(j).Y}
            Dim loNR() As Double = {0, loSg * dZ, loSg * dZ}
            Dim loNZ() As Double = {0, -loSg * dR, -loSg * dR}
            loMesh.Add(mPipingMeshing.MeshRevolvedProfile(loR, loZ, loNR, loNZ, Ang1, Ang2, loDiv, inMeshPref))
        Next
        Return loMesh
    End Function
End Structure
End Namespace
