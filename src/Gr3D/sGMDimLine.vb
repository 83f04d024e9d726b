' Wraps a 2D dimension line so it can sit among 3D geometry entities, keeping it in DL2D and
' routing most members to it. The constructors build DL2D from a caption and one of three inputs:
' plain coordinates, coordinates with an offset, or three sGMPoint values taken through the XY
' view plane. Caption, DisplayTag, IDName, IsAlive and ParentID read and write DL2D directly.
' ObjType is kept in this structure's own field instead. Transforms are mapped onto the 2D
' object's operations, and any part with no 2D counterpart is dropped, such as a Z offset, a Z
' scale or a rotation axis.
Namespace Gr3D
Public Structure sGMDimLine
    Implements iGeomEntity3D

    Public Params As Common.sParameterInTextSet
    ''' <summary>
    ''' Kept outside DL2D, so Clone has to copy it separately, and ObjType reads and writes it here.
    ''' </summary>
    Private myObjType As eZENLELIXObjectTypes
    ''' <summary>
    ''' Every delegating member goes through this, so it must be set by a constructor or by Clone
    ''' before the entity is used.
    ''' </summary>
    Public DL2D As Gr2D.cDimLine2D

#Region " Constructors "
    Public Sub New(ByVal inCap As String)
        DL2D = New Gr2D.cDimLine2D(inCap)
    End Sub
    Public Sub New(ByVal inCap As String, ByVal inPt1 As sGMPoint, ByVal inPt2 As sGMPoint, ByVal inPt3 As sGMPoint)
        ' Each point goes through its own ToGraphicEnt2D with the XY view plane, and the three 2D
        ' results become the defining points of the dimension line.
        DL2D = New Gr2D.cDimLine2D(inCap, inPt1.ToGraphicEnt2D(Common.ViewPlanes.XY), inPt2.ToGraphicEnt2D(Common.ViewPlanes.XY), inPt3.ToGraphicEnt2D(Common.ViewPlanes.XY))
    End Sub
    Public Sub New(ByVal inCap As String, ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double)
        DL2D = New Gr2D.cDimLine2D(inCap, X1, Y1, X2, Y2)
    End Sub
    Public Sub New(ByVal inCap As String, ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal inOffset As Double)
        DL2D = New Gr2D.cDimLine2D(inCap, X1, Y1, X2, Y2, inOffset)
    End Sub


#End Region
    ''' <summary>
    ''' Starts from the default structure and gives it DL2D.Duplicate rather than the same DL2D. It
    ''' then copies the object type, which lives outside DL2D.
    ''' </summary>
    Public Function Clone() As iGeomEntity3D Implements iGeomEntity3D.Clone
        Dim tmp As New sGMDimLine
        tmp.DL2D = DL2D.Duplicate
        tmp.myObjType = myObjType
        Return tmp
    End Function

    Public Sub AssignColor(inClr As Integer) Implements iGeomEntity3D.AssignColor
        'no color 
    End Sub

    Public Sub AlignFromLineToOrigin(inRefLine As sLine3D) Implements iGeomEntity3D.AlignFromLineToOrigin
        'not implemented
    End Sub

    Public Sub AlignFromOriginToLine(inRefLine As sLine3D) Implements iGeomEntity3D.AlignFromOriginToLine
        'not implemented
    End Sub

    Public Property Caption() As String Implements iGeomEntity3D.Caption
        Get

            Return DL2D.Caption
        End Get
        Set(value As String)


            DL2D.Caption = value
        End Set
    End Property

    Public Property ObjType() As eZENLELIXObjectTypes Implements iGeomEntity3D.ObjType
        Get
            Return myObjType
        End Get
        Set(value As eZENLELIXObjectTypes)
            myObjType = value
        End Set
    End Property

    Public Property DisplayTag As String Implements iGeomEntity3D.DisplayTag
        Get
            Return DL2D.DisplayTag
        End Get
        Set(value As String)
            DL2D.DisplayTag = Value
        End Set
    End Property

    Public Function EntityType() As eGeomEntityTypes Implements iGeomEntity3D.EntityType


        Return eGeomEntityTypes.DimLine
    End Function

    Public Sub FromGraphicEntity2D(inEnt As Gr2D.iGraphicEntity2D) Implements iGeomEntity3D.FromGraphicEntity2D

        Return
    End Sub

    Public Function GetBounds() As sBounds3D Implements iGeomEntity3D.GetBounds
        'for DL2D no bounds considered
        Return Nothing
    End Function

    ''' <summary>
    ''' Not mapped to the interface, but like the other metadata it is stored on DL2D.
    ''' </summary>
    Public Property IDName As String
        Get
            Return DL2D.IDName
        End Get
        Set(value As String)
            DL2D.IDName = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to DL2D.Alive, so the alive state lives in the 2D object and not in this structure.
    ''' </summary>
    Public Property IsAlive As Boolean Implements iGeomEntity3D.IsAlive
        Get
            Return DL2D.Alive
        End Get
        Set(value As Boolean)
            DL2D.Alive = value
        End Set
    End Property
    ''' <summary>
    ''' Only the X and Y cases reach DL2D, as flips about the global X and Y axes. Mirroring through
    ''' the XY plane and the Plane case leave the dimension line unchanged.
    ''' </summary>
    Public Sub MirrorAboutAxis(inAxis As eMirrorPlaneTypes) Implements iGeomEntity3D.MirrorAboutAxis
        Select Case inAxis
            Case eMirrorPlaneTypes.GlobalX_IE_YZ_Plane
                DL2D.FlipAboutAxis(Common.FlipAxisTypes.GlobalX)
            Case eMirrorPlaneTypes.GlobalY_IE_XZ_Plane
                DL2D.FlipAboutAxis(Common.FlipAxisTypes.GlobalY)
            Case eMirrorPlaneTypes.GlobalZ_IE_XY_Plane
            Case eMirrorPlaneTypes.Plane
                'do nothing here if ismirrorplane
        End Select
    End Sub

    Public Sub MirrorAboutPlane(inPlane As sPlane) Implements iGeomEntity3D.MirrorAboutPlane
        'not implemented

    End Sub

    ''' <summary>
    ''' Only the X and Y offsets are passed on, so inDz has no effect on the 2D dimension line.
    ''' </summary>
    Public Sub Move(inDx As Double, inDy As Double, inDz As Double) Implements iGeomEntity3D.Move
        DL2D.Move(inDx, inDy)
    End Sub

    Public Property ParentID As String Implements iGeomEntity3D.ParentID
        Get
            Return DL2D.ParentID
        End Get
        Set(value As String)
            DL2D.ParentID = value

        End Set
    End Property
    ''' <summary>
    ''' Nothing is stored here: reading gives Nothing and a written value is discarded, the same as
    ''' Tag below.
    ''' </summary>
    Public Property ParentType As String Implements iGeomEntity3D.ParentType
        Get
            Return Nothing
        End Get
        Set(value As String)
            'do nothing
        End Set
    End Property

    Public Sub ReadFromXML(ByRef inFile As Common.cXMLFile, inEndTag As String) Implements iGeomEntity3D.ReadFromXML


    End Sub

    ''' <summary>
    ''' inAxis is not read, and the angle is handed straight to DL2D.Rotate whatever axis is asked
    ''' for.
    ''' </summary>
    Public Sub Rotate(inAxis As eAxisDirections, inAngle As Double) Implements iGeomEntity3D.Rotate
        DL2D.Rotate(inAngle)
    End Sub

    Public Sub Rotate(inAxis As eAxisDirections, inCX As Double, inCY As Double) Implements iGeomEntity3D.Rotate
        'little difficult. need to assume a plane in which this is being rotated
    End Sub

    Public Sub Rotate(inAngle As Double, inLine As sLine3D) Implements iGeomEntity3D.Rotate
    End Sub

    ''' <summary>
    ''' inSz is dropped because DL2D takes only two scale factors.
    ''' </summary>
    Public Sub Scale(inSx As Double, inSy As Double, inSz As Double) Implements iGeomEntity3D.Scale
        DL2D.Scale(inSx, inSy)
    End Sub
    Public Function SelectAtPoint(inX As Double, inY As Double) As Boolean Implements iGeomEntity3D.SelectAtPoint
    End Function

    Public Property Tag As String Implements iGeomEntity3D.Tag
        Get
            Return Nothing
        End Get
        Set(value As String)
            'do nothing
        End Set
    End Property

    ''' <summary>
    ''' inPlane is ignored, and the stored DL2D is returned as it is rather than a Duplicate.
    ''' </summary>
    Public Function ToGraphicEnt2D(inPlane As Common.ViewPlanes) As Gr2D.iGraphicEntity2D Implements iGeomEntity3D.ToGraphicEnt2D
        Return DL2D
    End Function

    Public Sub Transform(inMat As sMatrix) Implements iGeomEntity3D.Transform

    End Sub

    Public Sub UpdateBounds(ByRef inBound As sBounds3D) Implements iGeomEntity3D.UpdateBounds
        'no bounds defined
    End Sub
    Public Sub WriteToXML(ByRef inFile As Common.cXMLFile, inTabs As Integer) Implements iGeomEntity3D.WriteToXML

    End Sub

    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        'do nothing

    End Function
End Structure
End Namespace
