Imports ZENLELIX.LorvoLix.Common

Namespace Gr3D
Partial Public Structure sSpring
    ''' <summary>
    ''' The coil as a helix about local +Z: it starts StartL from Pt1, stops EndL short of Pt2 and
    ''' climbs one Pitch per turn.
    ''' </summary>
    Public Function GetLocalMesh(ByVal inMeshPref As cMeshPreferences) As sGMEntities
        Dim tL As Double = Length() - StartL - EndL
        If tL <= 0 OrElse Pitch <= 0 Then Return New sGMEntities(0)
        Dim tCoil As New sHelix(Radius, New sPoint3D(0, 0, 0), New sPoint3D(0, 0, tL), PipeDia, 0, 360 * tL / Pitch)
        Dim tEnts As sGMEntities = tCoil.GetLocalMesh(inMeshPref)
        tEnts.Move(0, 0, StartL)
        Return tEnts
    End Function
End Structure

Partial Public Structure sThickPipe
    ''' <summary>
    ''' The end ring between diameters inD1 (at height inZ1) and inD2 (at inZ2), facing +Z, or -Z
    ''' with inDown.
    ''' </summary>
    Public Function GetDiskFace(ByVal inD1 As Double, ByVal inD2 As Double, ByVal inZ1 As Double, ByVal inZ2 As Double,
                                ByVal inNDiv As Integer, ByVal inDown As Boolean, ByVal inMeshPref As cMeshPreferences) As sGMEntities
        Return mPipingMeshing.MeshAnnulus(inD1 / 2, inZ1, inD2 / 2, inZ2, inNDiv, inDown, inMeshPref)
    End Function
End Structure
End Namespace
