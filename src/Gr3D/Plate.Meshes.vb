Imports ZENLELIX.LorvoLix.Common

Namespace Gr3D
Partial Public Structure sPlateDisk
    ''' <summary>
    ''' A face of the disk: the ring from inInnerD (at height inZInner) to inOuterD (at inZOuter),
    ''' facing -Z with inDown, else +Z.
    ''' </summary>
    Function GetDiskFace(ByVal inInnerD As Double, ByVal inOuterD As Double, ByVal inZInner As Double, ByVal inZOuter As Double,
                         ByVal inNDiv As Integer, ByVal inDown As Boolean, ByVal inMeshPref As cMeshPreferences) As sGMEntities
        Return mPipingMeshing.MeshAnnulus(inInnerD / 2, inZInner, inOuterD / 2, inZOuter, inNDiv, inDown, inMeshPref)
    End Function
    ''' <summary>
    ''' An edge of the disk: the band of diameter inD and height inT centred on inZ, facing away
    ''' from the axis with inOutward (the rim), else toward it (the hole).
    ''' </summary>
    Function GetDiskRing(ByVal inD As Double, ByVal inT As Double, ByVal inZ As Double,
                         ByVal inNDiv As Integer, ByVal inOutward As Boolean, ByVal inMeshPref As cMeshPreferences) As sGMEntities
        Return mPipingMeshing.MeshBand(inD / 2, inZ - inT / 2, inZ + inT / 2, inNDiv, Not inOutward, inMeshPref)
    End Function
End Structure

Partial Public Structure sPlateCircular
    ''' <summary>
    ''' A face of the plate: from the centre at height inZCenter to the rim of diameter inD at
    ''' inZEdge, facing -Z with inDown, else +Z.
    ''' </summary>
    Function GetDiskFace(ByVal inD As Double, ByVal inZCenter As Double, ByVal inZEdge As Double,
                         ByVal inNDiv As Integer, ByVal inDown As Boolean, ByVal inMeshPref As cMeshPreferences) As sGMEntities
        Return mPipingMeshing.MeshAnnulus(0, inZCenter, inD / 2, inZEdge, inNDiv, inDown, inMeshPref)
    End Function
    ''' <summary>
    ''' The rim: a band of diameter inD and height inT centred on inZ, facing outward, or toward
    ''' the axis with inInward.
    ''' </summary>
    Function GetDiskRing(ByVal inD As Double, ByVal inT As Double, ByVal inZ As Double,
                         ByVal inNDiv As Integer, ByVal inInward As Boolean, ByVal inMeshPref As cMeshPreferences) As sGMEntities
        Return mPipingMeshing.MeshBand(inD / 2, inZ - inT / 2, inZ + inT / 2, inNDiv, inInward, inMeshPref)
    End Function
End Structure

Partial Public Structure sPlatePolygon
    ''' <summary>
    ''' Points(1..n) outline the plate in the local XY plane about Pt0. The top and bottom faces
    ''' run from ThCenter / 2 at Pt0 to ThEdge / 2 at the outline, closed by the edge walls. With
    ''' no thickness at all only one face is made.
    ''' </summary>
    Function GetLocalMesh(ByVal inMeshPref As cMeshPreferences) As sGMEntities
        Dim loMesh As New sGMEntities(0)
        If Points Is Nothing Then Return loMesh
        Dim n As Integer = Points.GetUpperBound(0)
        Dim loUp As New sPoint3D(0, 0, 1)
        Dim loDn As New sPoint3D(0, 0, -1)
        Dim loSides As Integer = If(ThEdge = 0 And ThCenter = 0, 1, 2)
        For s As Integer = 1 To loSides
            Dim loSg As Double = If(s = 1, 1.0, -1.0)
            Dim loC As New sPoint3D(Pt0.X, Pt0.Y, loSg * ThCenter / 2)
            For i As Integer = 1 To n
                Dim loP1 As New sPoint3D(Points(i).X, Points(i).Y, loSg * ThEdge / 2)
                Dim loP2 As New sPoint3D(Points(i Mod n + 1).X, Points(i Mod n + 1).Y, loSg * ThEdge / 2)
                mPipingMeshing.AddFlatTriangle(loMesh, loC, loP1, loP2, If(s = 1, loUp, loDn), inMeshPref)
            Next
        Next
        If ThEdge > 0 Then
            For i As Integer = 1 To n
                Dim loA As sPoint3D = Points(i), loB As sPoint3D = Points(i Mod n + 1)
                ' The wall faces away from the centre point.
                Dim loOut As New sPoint3D((loA.X + loB.X) / 2 - Pt0.X, (loA.Y + loB.Y) / 2 - Pt0.Y, 0)
                Dim loA1 As New sPoint3D(loA.X, loA.Y, -ThEdge / 2), loA2 As New sPoint3D(loA.X, loA.Y, ThEdge / 2)
                Dim loB1 As New sPoint3D(loB.X, loB.Y, -ThEdge / 2), loB2 As New sPoint3D(loB.X, loB.Y, ThEdge / 2)
                mPipingMeshing.AddFlatTriangle(loMesh, loA1, loB1, loB2, loOut, inMeshPref)
                mPipingMeshing.AddFlatTriangle(loMesh, loA1, loB2, loA2, loOut, inMeshPref)
            Next
        End If
        Return loMesh
    End Function
End Structure
End Namespace
