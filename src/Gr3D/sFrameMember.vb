' Stores a frame member as cross-section lines plus two end points and places its mesh in world
' space. The local mesh is shifted by Offset1 along Z, rotated so Z follows Pt1 to Pt2, and then
' moved to Pt1.
Option Explicit On

Imports ZENLELIX.LorvoLix.Common

Namespace Gr3D

Partial Public Structure sFrameMember
    Public XSLins() As sLine3D
    Public NLines As Integer

    Public Pt1 As sPoint3D
    Public Pt2 As sPoint3D
    Public Offset1 As Double
    Public Offset2 As Double

    Public Params As sParameterInTextSet

    Public Sub New(ByVal inLins() As sLine3D, ByVal inPt1 As sPoint3D, ByVal inPt2 As sPoint3D)
        XSLins = inLins
        Pt1 = inPt1
        Pt2 = inPt2
        ' NLines is the upper bound, so the section lines are expected in slots 1 to NLines with
        ' slot 0 not counted.
        NLines = inLins.GetUpperBound(0)
    End Sub

    Public Sub New(ByVal inLins() As sLine3D, ByVal inPt1 As sPoint3D, ByVal inPt2 As sPoint3D, ByVal inOffset1 As Double, ByVal inOffset2 As Double)
        XSLins = inLins
        Pt1 = inPt1
        Pt2 = inPt2
        Offset1 = inOffset1
        Offset2 = inOffset2
        NLines = inLins.GetUpperBound(0)
    End Sub

    Public Function DirVector() As sVector3
        DirVector = sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3)
        DirVector.Normalize()
    End Function

    Public Function Length() As Double
        Length = sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3).Length
    End Function

    Public Function GetGlobalMesh(ByVal inMeshPref As cMeshPreferences) As sGMEntities

        Dim lMesh As sGMEntities = GetLocalMesh(inMeshPref)
        ' The offset shift comes before the rotation so that it runs along the member axis.
        lMesh.Move(0, 0, Offset1)
        Dim tMat As sMatrix = sMatrix.GetMatrixForGlobalZToVector(DirVector)
        Dim tMatJaldavo As sMatrix = sMatrix.GetMatrixForGlobalZToVectorJaldavo(DirVector)
        lMesh.Transform(tMat)
        lMesh.Move(Pt1.X, Pt1.Y, Pt1.Z)
        GetGlobalMesh = lMesh
    End Function

End Structure

End Namespace
