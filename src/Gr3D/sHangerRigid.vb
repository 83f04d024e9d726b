' Builds a rigid hanger mesh directly in world coordinates: a pipe clamp at Pt1 facing Pt3, and a
' rod that starts at a point offset from the clamp. GetGlobalMesh returns that mesh unchanged
' because GetLocalMesh already applies every rotation and translation. GetLocalMesh moves Pt2
' while it runs and puts it back at the end.
Option Explicit On

Imports ZENLELIX.LorvoLix.Gr2D
Imports ZENLELIX.LorvoLix.Gr3D
Imports ZENLELIX.LorvoLix.Common

Namespace Gr3D
Public Structure sHangerRigid
    Public PipeDia As Double
    Public RodDia As Double
    Public ClampWidth As Double
    Public ClampTh As Double
    Public Pt1 As sPoint3D
    Public Pt2 As sPoint3D
    Public Pt3 As sPoint3D
    Public Offset1 As Double
    Public Offset2 As Double

    Public Params As sParameterInTextSet

    Public Sub New(ByVal inRodDia As Double, ByVal inPipeDia As Double, ByVal inClampW As Double, ByVal inClampT As Double, ByVal inPt1 As sPoint3D, ByVal inPt2 As sPoint3D, ByVal inPt3 As sPoint3D)
        RodDia = inRodDia
        Pt1 = inPt1
        Pt2 = inPt2
        Pt3 = inPt3
        PipeDia = inPipeDia
        ClampWidth = inClampW
        ClampTh = inClampT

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
        GetGlobalMesh = lMesh
    End Function
    Function GetLocalMesh(ByVal inMeshPref As cMeshPreferences) As sGMEntities
        Dim rodextra As Double
        ' The extra rod length at the clamp is three quarters of the clamp width, so ClampWidth 40
        ' gives 30.
        rodextra = ClampWidth * 0.75
        GetLocalMesh = New sGMEntities(0)
        Dim dh As Double = New cLine2D(Pt1.ToPoint2D, Pt3.ToPoint2D).AngleRad()
        Dim hpp As Double = Me.Length() - (Offset1 + Offset2 + PipeDia / 2)
        Dim rodXform As sMatrix = sMatrix.RotationZ(-dh)

        Dim rodDirVec As sVector3 = sVector3.Subtract(Pt3.ToVector3, Pt1.ToVector3)
        rodDirVec.Normalize()
        Dim clamp1 As New sPipeClamp(PipeDia, ClampWidth, ClampTh, rodextra, 0, New sPoint3D(0, 0, 0), New sPoint3D(0, 0, 100))
        Dim clampLM As sGMEntities = clamp1.GetLocalMesh(inMeshPref)

        ' The rod joint sits out from the clamp centre along local Y, by the pipe radius plus the
        ' clamp thickness plus half of rodextra. It gets the same rotation and translation as the
        ' clamp, so the two stay together.
        Dim midPt As sPoint3D = New sPoint3D(0, PipeDia / 2 + rodextra / 2 + ClampTh, 0)
        Dim xMat1 As sMatrix = sMatrix.GetMatrixForGlobalZToVector(rodDirVec)
        midPt.Transform(xMat1)
        clampLM.Transform(xMat1)
        clampLM.Move(Pt1.X, Pt1.Y, Pt1.Z)
        midPt.Move(Pt1.X, Pt1.Y, Pt1.Z)
        GetLocalMesh.Add(clampLM)
        Dim Pt2Save As sPoint3D = Pt2
        ' Lowers Pt2 by midPt's height above Pt1 plus the pipe radius plus a quarter of the rod
        ' diameter before the rod is built.
        Pt2.Move(0, 0, -(midPt.Z - Pt1.Z + PipeDia / 2 + RodDia / 4))
        Dim hanger1 As New sHangerRod(RodDia, Pt1, Pt2, Pt3, 0)
        Dim hangerLM As sGMEntities = hanger1.GetLocalMesh(inMeshPref)
        ' The rod mesh is first turned about Z by minus the plan angle from Pt1 to Pt3. It is then
        ' aligned with DirVector, which at this point uses the lowered Pt2, and finally moved to
        ' the joint point.
        hangerLM.Transform(rodXform)
        hangerLM.Transform(sMatrix.GetMatrixForGlobalZToVector(DirVector))
        hangerLM.Move(midPt.X, midPt.Y, midPt.Z)
        GetLocalMesh.Add(hangerLM)
        ' Pt2 is a field of this instance, so restoring it stops the temporary lowering from
        ' lasting after the mesh is built.
        Pt2 = Pt2Save

    End Function

End Structure

End Namespace
