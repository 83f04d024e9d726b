Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports ZENLELIX.LorvoLix.Common
Namespace Gr3D
<Serializable(), StructLayout(LayoutKind.Sequential)> Partial Public Structure sRingGenXS
    Public Params As sParameterInTextSet
    Private RingRad As Double 'radius of the ring
    Private XSPts() As sPoint3D 'local points of the ring cross-section
    Private NPoints As Integer 'the number of points/lines that the arc create - will affect the nubmer of finite elements
    Private Ang1 As Double 'start angle of the ring segment.
    Private Ang2 As Double 'stop angle of the ring segment.
    Sub New(ByVal inRingRad As Double, _
            ByVal inXYPts() As sPoint3D, _
            ByVal inStartAang As Double, _
            ByVal inEndAng As Double, _
            ByVal inNDiv As Integer)
        RingRad = inRingRad
        XSPts = inXYPts
        Ang1 = inStartAang
        Ang2 = inEndAng
        NPoints = inNDiv
    End Sub
    Function GetGlobalMesh(ByVal inMeshPref As cMeshPreferences, _
                           ByVal inPt1 As sPoint3D, _
                           ByVal inPt2 As sPoint3D, _
                           ByVal inOffset As Double, _
                           Optional ByVal inFlip As Boolean = False) As sGMEntities
        Dim loMesh As sGMEntities 'in local c.s.
        Dim loDirVect As sVector3
        Dim loMat As sMatrix
        'Get the mesh in local c.s.
        loMesh = Me.GetLocalMesh(inMeshPref)
        ' Flipping is a half turn about local Y. It is done before the offset so the offset still
        ' pushes the mesh along local +Z.
        If inFlip = True Then
            loMesh.Transform(sMatrix.RotationY(Math.PI))
        End If
        'Do the translation in the new c.s.
        loMesh.Move(0, 0, inOffset)
        ' inPt1 and inPt2 must differ because the direction comes from their difference. ToVector3
        ' takes that difference in single precision.
        loDirVect = sVector3.Subtract(inPt2.ToVector3, inPt1.ToVector3)
        loDirVect.Normalize()
        loMat = sMatrix.GetMatrixForGlobalZToVector(loDirVect)
        'Transform the object
        loMesh.Transform(loMat)
        'Do the translation in the global c.s.
        loMesh.Move(inPt1.X, inPt1.Y, inPt1.Z)
        Return loMesh
    End Function
End Structure
End Namespace
