' Defines plate solids (an annular disk, a rectangle, a circular plate and a polygon plate) that
' produce triangle meshes. GetLocalMesh builds each shape about the local origin with its
' thickness along local Z; the disk and circular faces are centred on z = 0. GetGlobalMesh places
' that mesh in three steps: it moves it Offset1 along local Z, turns local Z onto the unit
' direction from Pt1 to Pt2, and then translates it by Pt1. Because of this order, the offset ends
' up along the Pt1–Pt2 axis and the rotation acts about the origin. DirVector returns the same
' unit direction that GetGlobalMesh computes internally.
Option Explicit On
Option Strict Off
Imports System.Runtime.InteropServices
Imports ZENLELIX.LorvoLix.Common
Namespace Gr3D
<Serializable(), StructLayout(LayoutKind.Sequential)> Partial Public Structure sPlateDisk
    Public Params As sParameterInTextSet
    Public InnerD As Double
    Public OuterD As Double
    ''' <summary>
    ''' Thickness at the inner edge; OuterT is the thickness at the outer edge. Both constructors
    ''' set them equal.
    ''' </summary>
    Public InnerT As Double
    Public OuterT As Double
    Public Pt1 As sPoint3D
    Public Pt2 As sPoint3D
    Public Offset1 As Double 'access line is along Pt1/Pt2
    Sub New(ByVal inInnerD As Double, ByVal inOuterD As Double, ByVal inThickness As Double, _
             ByVal inPt1 As sPoint3D, ByVal inPt2 As sPoint3D, _
             ByVal inOffset1 As Double)
        InnerD = inInnerD
        OuterD = inOuterD
        InnerT = inThickness
        OuterT = inThickness
        Pt1 = inPt1
        Pt2 = inPt2
        Offset1 = inOffset1
    End Sub
    ''' <summary>
    ''' Leaves Pt1, Pt2 and Offset1 at their zero defaults, so only the local mesh is positioned
    ''' meaningfully.
    ''' </summary>
    Sub New(ByVal inInnerD As Double, ByVal inOuterD As Double, ByVal inThickness As Double)
        InnerD = inInnerD
        OuterD = inOuterD
        InnerT = inThickness
        OuterT = inThickness

    End Sub
    ''' <summary>
    ''' Unit vector from Pt1 to Pt2, computed in single precision through ToVector3; Pt1 (0,0,0) and
    ''' Pt2 (0,0,10) give (0,0,1).
    ''' </summary>
    Function DirVector() As sVector3
        Dim loDirVect As sVector3
        loDirVect = sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3)
        loDirVect.Normalize()
        Return loDirVect
    End Function

    ''' <summary>
    ''' Example: Offset1 5, Pt1 (1,2,3) and Pt2 (1,2,13). A local point at the origin first moves to
    ''' (0,0,5), is turned onto the axis, and lands 5 units along that axis from Pt1.
    ''' </summary>
    Function GetGlobalMesh(ByVal inMeshPref As cMeshPreferences) As sGMEntities
        Dim loMesh As sGMEntities 'in local c.s.
        Dim loDirVect As sVector3
        Dim loMat As sMatrix
        'Get the mesh in local c.s.
        loMesh = Me.GetLocalMesh(inMeshPref)
        'Do the translation in the new c.s.
        loMesh.Move(0, 0, Me.Offset1)
        'Get the direction vector from pt 1 to pt2
        loDirVect = sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3)
        loDirVect.Normalize()
        loMat = sMatrix.GetMatrixForGlobalZToVector(loDirVect)
        'Transform the object
        loMesh.Transform(loMat)
        'Do the translation in the global c.s.
        loMesh.Move(Pt1.X, Pt1.Y, Pt1.Z)
        Return loMesh
    End Function
    ''' <summary>
    ''' Hoop divisions come from NSphereDivXY. Two faces and two rings together close the annulus.
    ''' </summary>
    Function GetLocalMesh(ByVal inMeshPref As cMeshPreferences) As sGMEntities
        Dim loNDivX As Integer 'rad Div
        Dim loNDivY As Integer 'hooop Div
        loNDivX = 1
        loNDivY = inMeshPref.NSphereDivXY
        Dim loMesh As New sGMEntities(0)

        'Add the faces.
        loMesh.Add(GetDiskFace(Me.InnerD, Me.OuterD, -Me.InnerT / 2, -Me.OuterT / 2, _
                               loNDivY, True, inMeshPref))
        loMesh.Add(GetDiskFace(Me.InnerD, Me.OuterD, Me.InnerT / 2, Me.OuterT / 2, _
                               loNDivY, False, inMeshPref))
        'Add the ring.
        loMesh.Add(GetDiskRing(Me.InnerD, Me.InnerT, 0, _
                               loNDivY, False, inMeshPref))
        loMesh.Add(GetDiskRing(Me.OuterD, Me.OuterT, 0, _
                               loNDivY, True, inMeshPref))
        Return loMesh
    End Function
End Structure
<Serializable(), StructLayout(LayoutKind.Sequential)> Public Structure sPlateRectangle
    Public Params As sParameterInTextSet
    Public Lx As Double
    Public LY As Double
    Public Thickness As Double
    Public Pt1 As sPoint3D
    Public Pt2 As sPoint3D
    Public Offset1 As Double 'access line is along Pt1/Pt2
    Sub New(ByVal inLx As Double, ByVal inLy As Double, ByVal inThickness As Double, _
             ByVal inPt1 As sPoint3D, ByVal inPt2 As sPoint3D, _
             ByVal inOffset1 As Double)
        Lx = inLx
        LY = inLy
        Thickness = inThickness
        Pt1 = inPt1
        Pt2 = inPt2
        Offset1 = inOffset1
    End Sub

    Function DirVector() As sVector3
        Dim loDirVect As sVector3
        loDirVect = sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3)
        loDirVect.Normalize()
        Return loDirVect
    End Function

    ''' <summary>
    ''' Same placement steps as the disk: offset, turn onto the Pt1 to Pt2 direction, then move to
    ''' Pt1.
    ''' </summary>
    Function GetGlobalMesh(ByVal inMeshPref As cMeshPreferences) As sGMEntities
        Dim loMesh As sGMEntities 'in local c.s.
        Dim loDirVect As sVector3
        Dim loMat As sMatrix
        'Get the mesh in local c.s.
        loMesh = Me.GetLocalMesh(inMeshPref)
        'Do the translation in the new c.s.
        loMesh.Move(0, 0, Me.Offset1)
        'Get the direction vector from pt 1 to pt2
        loDirVect = sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3)
        loDirVect.Normalize()
        loMat = sMatrix.GetMatrixForGlobalZToVector(loDirVect)
        'Transform the object
        loMesh.Transform(loMat)
        'Do the translation in the global c.s.
        loMesh.Move(Pt1.X, Pt1.Y, Pt1.Z)
        Return loMesh

    End Function
    Function GetLocalMesh(ByVal inMeshPref As cMeshPreferences) As sGMEntities
        'What kind of output
        Dim loMesh As New sGMEntities(0)

        'Check to avoid making the volume at all
        If Me.Thickness > 0 Then
            Dim loBlock As New sBlock(Me.Lx, Me.LY, Me.Thickness)
            loMesh.Add(loBlock.GetTriangles(True))
        Else
            ' Corners of the Lx by LY rectangle centred on the origin; Lx 4 and LY 2 give x = ±2
            ' and y = ±1.
            Dim loPt1 As New sPoint3D(-Me.Lx / 2, -Me.LY / 2, 0)
            Dim loPt2 As New sPoint3D(Me.Lx / 2, -Me.LY / 2, 0)
            Dim loPt3 As New sPoint3D(Me.Lx / 2, -Me.LY / 2, 0)
            Dim loPt4 As New sPoint3D(-Me.Lx / 2, -Me.LY / 2, 0)

            Dim loPt5 As New sPoint3D(-Me.Lx / 2, Me.LY / 2, 0)
            Dim loPt6 As New sPoint3D(Me.Lx / 2, Me.LY / 2, 0)
            Dim loPt7 As New sPoint3D(Me.Lx / 2, Me.LY / 2, 0)
            Dim loPt8 As New sPoint3D(-Me.Lx / 2, Me.LY / 2, 0)

            ' Every vertex normal of the flat rectangle is set to +Z.
            Dim loNorm As New sPoint3D(0, 0, 1)
            ' The two triangles share the diagonal from (Lx/2, LY/2) to (-Lx/2, -LY/2); with Lx 4
            ' and LY 2 they are (2,1),(2,-1),(-2,-1) and (-2,1),(2,1),(-2,-1).
            Dim loTri1 As New sGMTriangle(loPt7, loPt3, loPt4, _
                                          loPt7, loPt3, loPt4)
            Dim loTri2 As New sGMTriangle(loPt8, loPt7, loPt4, _
                                          loPt8, loPt7, loPt4)

            loTri1.N1 = loNorm
            loTri1.N2 = loNorm
            loTri1.N3 = loNorm
            loTri2.N1 = loNorm
            loTri2.N2 = loNorm
            loTri2.N3 = loNorm

            loMesh.Add(loTri1)
            loMesh.Add(loTri2)
        End If

        ' Items are 1-based. Every item is stamped with the owner ID and type from inMeshPref;
        ' among the GetLocalMesh methods shown, only this one does this.
        For loCtr As Integer = 1 To loMesh.Count
            loMesh.Items(loCtr).ParentID = inMeshPref.ParentID
            loMesh.Items(loCtr).ParentType = inMeshPref.ParentType
        Next
        Return loMesh
    End Function

End Structure
<Serializable(), StructLayout(LayoutKind.Sequential)> Partial Public Structure sPlateCircular
    Public Params As sParameterInTextSet
    Public OuterDia As Double
    Public ThicknessEdge As Double
    Public ThicknessCenter As Double
    Public Pt1 As sPoint3D
    Public Pt2 As sPoint3D
    Public Offset1 As Double 'access line is along Pt1/Pt2
    ''' <summary>
    ''' Division count around the circumference, passed directly to the face and ring builders.
    ''' </summary>
    Public NPoints As Integer 'The number for triangles around.
    Sub New(ByVal inNPoints As Integer, _
            ByVal inOuterD As Double, ByVal inThickness As Double, _
            ByVal inPt1 As sPoint3D, ByVal inPt2 As sPoint3D, _
            ByVal inOffset1 As Double)
        NPoints = inNPoints
        OuterDia = inOuterD
        Me.ThicknessEdge = inThickness
        Me.ThicknessCenter = inThickness
        Pt1 = inPt1
        Pt2 = inPt2
        Offset1 = inOffset1
    End Sub
    ''' <summary>
    ''' Leaves Pt1, Pt2 and Offset1 at their zero defaults.
    ''' </summary>
    Sub New(ByVal inNPoints As Integer, _
            ByVal inOuterD As Double, ByVal inThickness As Double)
        OuterDia = inOuterD
        Me.ThicknessEdge = inThickness
        Me.ThicknessCenter = inThickness
        NPoints = inNPoints
    End Sub
    Function DirVector() As sVector3
        Dim loDirVect As sVector3
        loDirVect = sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3)
        loDirVect.Normalize()
        Return loDirVect
    End Function
    Function GetGlobalMesh(ByVal inMeshPref As cMeshPreferences) As sGMEntities
        Dim loMesh As sGMEntities 'in local c.s.
        Dim loDirVect As sVector3
        Dim loMat As sMatrix
        'Get the mesh in local c.s.
        loMesh = Me.GetLocalMesh(inMeshPref)
        'Do the translation in the new c.s.
        loMesh.Move(0, 0, Me.Offset1)
        'Get the direction vector from pt 1 to pt2
        loDirVect = sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3)
        loDirVect.Normalize()
        loMat = sMatrix.GetMatrixForGlobalZToVector(loDirVect)
        'Transform the object
        loMesh.Transform(loMat)
        'Do the translation in the global c.s.
        loMesh.Move(Pt1.X, Pt1.Y, Pt1.Z)
        Return loMesh
    End Function
    Function GetLocalMesh(ByVal inMeshPref As cMeshPreferences) As sGMEntities
        Dim loDiv As Integer = NPoints
        Dim loMesh As New sGMEntities(0)
        ' Only ThicknessCenter decides whether a solid is built. The faces run from
        ' ±ThicknessCenter/2 at the centre to ±ThicknessEdge/2 at the rim, and the rim ring has
        ' height ThicknessEdge. ThicknessCenter 6 and ThicknessEdge 2 give faces from ±3 to ±1 and
        ' a ring 2 high.
        If Me.ThicknessCenter > 0 Then
            loMesh.Add(GetDiskFace(Me.OuterDia, -Me.ThicknessCenter / 2, -Me.ThicknessEdge / 2, loDiv, True, inMeshPref))
            loMesh.Add(GetDiskFace(Me.OuterDia, Me.ThicknessCenter / 2, Me.ThicknessEdge / 2, loDiv, False, inMeshPref))
            loMesh.Add(GetDiskRing(Me.OuterDia, Me.ThicknessEdge, 0, loDiv, False, inMeshPref))
        Else
            ' With no centre thickness, a single face at z = 0 is produced and ThicknessEdge is
            ' ignored.
            loMesh.Add(GetDiskFace(Me.OuterDia, 0, 0, loDiv, True, inMeshPref))
        End If
        Return loMesh
    End Function
End Structure
<Serializable(), StructLayout(LayoutKind.Sequential)> Partial Public Structure sPlatePolygon
    Public Params As sParameterInTextSet
    Public Points() As sPoint3D
    Public Pt0 As sPoint3D 'center point
    Public ThEdge As Double 'Thickness at the edges
    Public ThCenter As Double 'Thickness at the center
    Public Pt1 As sPoint3D
    Public Pt2 As sPoint3D
    Public Offset1 As Double 'access line is along Pt1/Pt2
    Sub New(ByVal inPts() As sPoint3D, ByVal inPtCenter As sPoint3D, _
            ByVal inThEdge As Double, ByVal inThCenter As Double, _
             ByVal inPt1 As sPoint3D, ByVal inPt2 As sPoint3D, _
             ByVal inOffset1 As Double)
        ' Arrays are reference types, so Points shares the caller's array; later changes to inPts
        ' show through here.
        Points = inPts
        Pt0 = inPtCenter
        ThEdge = inThEdge
        ThCenter = inThCenter
        Pt1 = inPt1
        Pt2 = inPt2
        Offset1 = inOffset1
    End Sub

    Function DirVector() As sVector3
        Dim loDirVect As sVector3
        loDirVect = sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3)
        loDirVect.Normalize()
        Return loDirVect
    End Function

    Function GetGlobalMesh(ByVal inMeshPref As cMeshPreferences) As sGMEntities
        Dim loMesh As sGMEntities 'in local c.s.
        Dim loDirVect As sVector3
        Dim loMat As sMatrix
        'Get the mesh in local c.s.
        loMesh = Me.GetLocalMesh(inMeshPref)
        'Do the translation in the new c.s.
        loMesh.Move(0, 0, Me.Offset1)
        'Get the direction vector from pt 1 to pt2
        loDirVect = sVector3.Subtract(Pt2.ToVector3, Pt1.ToVector3)
        loDirVect.Normalize()
        loMat = sMatrix.GetMatrixForGlobalZToVector(loDirVect)
        'Transform the object
        loMesh.Transform(loMat)
        'Do the translation in the global c.s.
        loMesh.Move(Pt1.X, Pt1.Y, Pt1.Z)
        Return loMesh
    End Function
End Structure
End Namespace
