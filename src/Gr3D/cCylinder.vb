' Places cone and cylinder meshes in world space. Each takes its local mesh, shifts it by Offset1
' along local Z, rotates global Z onto the Pt1-to-Pt2 direction, and finally translates it to Pt1.
' The order matters: moving before rotating would send the offset off-axis, and rotating after the
' move to Pt1 would swing the solid about the origin. The cylinder's extrusion overload first adds
' a quarter turn about Z so that the extrusion's axes line up with the cylinder's.
Option Explicit On

Imports ZENLELIX.LorvoLix.Gr2D
Imports ZENLELIX.LorvoLix.Common

Namespace Gr3D

Partial Public Structure sCone
    Public Rad1 As Double
    Public Rad2 As Double
    Public Pt1 As sPoint3D
    Public Pt2 As sPoint3D
    Public Offset1 As Double
    Public Offset2 As Double

    Public Params As sParameterInTextSet

    Public Sub New(ByVal inRad1 As Double, ByVal inRad2 As Double, ByVal inPt1 As sPoint3D, ByVal inPt2 As sPoint3D)
        Rad1 = inRad1
        Rad2 = inRad2
        Pt1 = inPt1
        Pt2 = inPt2
    End Sub
    Public Sub New(ByVal inRad1 As Double, ByVal inRad2 As Double, ByVal inPt1 As sPoint3D, ByVal inPt2 As sPoint3D, ByVal inOffset1 As Double, ByVal inOffset2 As Double)
        Rad1 = inRad1
        Rad2 = inRad2
        Pt1 = inPt1
        Pt2 = inPt2
        Offset1 = inOffset1
        Offset2 = inOffset2
    End Sub

    ''' <summary>
    ''' Unit vector from Pt1 towards Pt2, used as the axis that local Z is turned onto in
    ''' GetGlobalMesh.
    ''' </summary>
    Public Function DirVector() As sVector3
        DirVector = sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3)
        DirVector.Normalize()
    End Function

    ''' <summary>
    ''' Distance between Pt1 and Pt2, which is the full axis length before any offsets.
    ''' </summary>
    Public Function Length() As Double
        Length = sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3).Length
    End Function

    Public Function GetGlobalMesh(ByVal inMeshPref As cMeshPreferences) As sGMEntities

        Dim lMesh As sGMEntities = GetLocalMesh(inMeshPref, False)
        lMesh.Move(0, 0, Offset1)
        Dim tMat As sMatrix = sMatrix.GetMatrixForGlobalZToVector(DirVector)
        lMesh.Transform(tMat)
        lMesh.Move(Pt1.X, Pt1.Y, Pt1.Z)
        GetGlobalMesh = lMesh
    End Function

End Structure


Partial Public Structure sCylinder
    Public Radius As Double
    Public Pt1 As sPoint3D
    Public Pt2 As sPoint3D
    Public Offset1 As Double
    Public Offset2 As Double

    Public Params As sParameterInTextSet

    Public Sub New(ByVal inRad As Double, ByVal inPt1 As sPoint3D, ByVal inPt2 As sPoint3D)
        Radius = inRad
        Pt1 = inPt1
        Pt2 = inPt2
    End Sub

    Public Sub New(ByVal inRad As Double, ByVal inPt1 As sPoint3D, ByVal inPt2 As sPoint3D, ByVal inOffset1 As Double, ByVal inOffset2 As Double)
        Radius = inRad
        Pt1 = inPt1
        Pt2 = inPt2
        Offset1 = inOffset1
        Offset2 = inOffset2
    End Sub
    Public Function DirVector() As sVector3
        DirVector = sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3)
        DirVector.Normalize()
    End Function

    Public Function Length() As Double
        Length = sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3).Length
    End Function

    ''' <summary>
    ''' The optional division counts are passed straight to GetLocalMesh, and both default to 0.
    ''' </summary>
    Public Function GetGlobalMesh(ByVal inMeshPref As cMeshPreferences, Optional ByVal inTdiv As Integer = 0, Optional ByVal inLDiv As Integer = 0) As sGMEntities
        Dim lMesh As sGMEntities = GetLocalMesh(inMeshPref, inTdiv, inLDiv)
        lMesh.Move(0, 0, Offset1)
        Dim tMat As sMatrix = sMatrix.GetMatrixForGlobalZToVector(DirVector)
        lMesh.Transform(tMat)
        lMesh.Move(Pt1.X, Pt1.Y, Pt1.Z)
        GetGlobalMesh = lMesh
    End Function

    Public Function GetGlobalMesh(ByVal inMeshPref As cMeshPreferences, ByVal inExtParams As sExtrudeParams) As sGMEntities
        Dim lMesh As sGMEntities = GetLocalMesh(inMeshPref, inExtParams)
        Dim dirCos As sVector3 = DirVector()
        ' the XYZ matix nodes are in the order of Station, Y, Z  for GMextrusuion, whereas for the cylinder in GetLocalMesh, they are in the order of X, y, Z
        ' we need to rotate the matrix by 90 degrees abotu Z axis
        Dim arrayDir As sMatrix = sMatrix.RotationZ(Math.PI / 2)
        ' The quarter turn is applied to the raw local mesh, before the Offset1 shift and the axis
        ' alignment. That way it turns the section about the cylinder's own axis rather than about
        ' a world axis.
        lMesh.Transform(arrayDir)

        lMesh.Move(0, 0, Offset1)
        Dim tMat As sMatrix = sMatrix.GetMatrixForGlobalZToVector(dirCos)
        lMesh.Transform(tMat)
        lMesh.Move(Pt1.X, Pt1.Y, Pt1.Z)
        GetGlobalMesh = lMesh
    End Function


End Structure

End Namespace
