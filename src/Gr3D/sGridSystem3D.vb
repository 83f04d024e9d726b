' Presents a 2D grid system, held in myGS2D, as a 3D geometric entity. Grid queries and the
' supported transforms are passed on to that object, minus the parts a plane cannot take: Move and
' Scale pass only x and y, and Rotate acts only about Z. Caption, tag, object type, parent and
' alive data live in myEnt through the interface properties. The grid system has to be supplied
' through New(inGs2D), because every grid method and transform calls myGS2D.
Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.LorvoLix.Gr2D


Namespace Gr3D
    Public Structure sGridSystem3D
        Implements iGeomEntity3D

        Private myEnt As sBaseEnt3D
        ''' <summary>
        ''' Set only by the constructor; the structure reads its grid lines and coordinates from
        ''' this object and sends its transforms to it.
        ''' </summary>
        Private myGS2D As cGridSystem2D

        Public Params As sParameterInTextSet


        Public Sub New(ByVal inGs2D As cGridSystem2D)
            myGS2D = inGs2D
        End Sub

        Public Function Clone() As iGeomEntity3D Implements iGeomEntity3D.Clone
            Return Nothing
        End Function

        Public Sub AssignColor(ByVal inClr As Integer) Implements iGeomEntity3D.AssignColor

        End Sub


        Public Sub AlignFromLineToOrigin(ByVal inRefLine As sLine3D) Implements iGeomEntity3D.AlignFromLineToOrigin

        End Sub

        Public Sub AlignFromOriginToLine(ByVal inRefLine As sLine3D) Implements iGeomEntity3D.AlignFromOriginToLine

        End Sub

        ''' <summary>
        ''' Returns whatever the 2D system gives for the requested direction, while GetPlanGridLines
        ''' returns that system's GridLines property instead.
        ''' </summary>
        Public Function GetGridLines(ByVal inDir As GridLineDirections) As cGridLines2D
            Return myGS2D.GetGridLines(inDir)
        End Function

        Public Function GetPlanGridLines() As cGridLines2D
            Return myGS2D.GridLines
        End Function

        ''' <summary>
        ''' Coordinates of the grid lines in one direction, as computed by the 2D system.
        ''' </summary>
        Public Function GetGridCords(inDir As GridLineDirections) As Double()
            Return myGS2D.GetGridLineCords(inDir)
        End Function

        Public Property Caption As String Implements iGeomEntity3D.Caption
            Get
                Return myEnt.Caption
            End Get
            Set(ByVal value As String)
                myEnt.Caption = value
            End Set
        End Property

        Public Property ObjType As eZENLELIXObjectTypes Implements iGeomEntity3D.ObjType
            Get
                Return myEnt.ObjType
            End Get
            Set(ByVal value As eZENLELIXObjectTypes)
                myEnt.ObjType = value
            End Set
        End Property

        Public Property DisplayTag As String Implements iGeomEntity3D.DisplayTag
            Get
                Return myEnt.DisplayTag
            End Get
            Set(ByVal value As String)
                myEnt.DisplayTag = value
            End Set
        End Property

        Public Function EntityType() As eGeomEntityTypes Implements iGeomEntity3D.EntityType
            Return eGeomEntityTypes.Point
        End Function

        Public Sub FromGraphicEntity2D(ByVal inEnt As Gr2D.iGraphicEntity2D) Implements iGeomEntity3D.FromGraphicEntity2D

        End Sub

        Public Function GetBounds() As sBounds3D Implements iGeomEntity3D.GetBounds
            Return Nothing
        End Function

        Public Property IDName As String
            Get
                Return myEnt.IDName
            End Get
            Set(ByVal value As String)
                myEnt.IDName = value
            End Set
        End Property

        Public Property IsAlive As Boolean Implements iGeomEntity3D.IsAlive
            Get
                Return myEnt.IsAlive
            End Get
            Set(ByVal value As Boolean)
                myEnt.IsAlive = value
            End Set
        End Property

        Public Sub MirrorAboutAxis(ByVal inAxis As eMirrorPlaneTypes) Implements iGeomEntity3D.MirrorAboutAxis

        End Sub

        Public Sub MirrorAboutPlane(ByVal inPlane As sPlane) Implements iGeomEntity3D.MirrorAboutPlane

        End Sub

        Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double) Implements iGeomEntity3D.Move
            ' The z offset is dropped because the wrapped grid has only x and y.
            myGS2D.Move(inDx, inDy)
        End Sub

        Public Property ParentID As String Implements iGeomEntity3D.ParentID
            Get
                Return myEnt.ParentID
            End Get
            Set(ByVal value As String)
                myEnt.ParentID = value
            End Set
        End Property

        Public Property ParentType As String Implements iGeomEntity3D.ParentType
            Get
                Return myEnt.ParentType
            End Get
            Set(ByVal value As String)
                myEnt.ParentType = value
            End Set
        End Property

        Public Sub ReadFromXML(ByRef inFile As Common.cXMLFile, ByVal inEndTag As String) Implements iGeomEntity3D.ReadFromXML

        End Sub

        Public Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inAngle As Double) Implements iGeomEntity3D.Rotate
            ' Only a turn about Z keeps the grid in its own plane, so turns about X or Y do
            ' nothing. The angle is passed on as given, with no degree conversion here.
            If inAxis = eAxisDirections.Z Then myGS2D.Rotate(inAngle)
        End Sub

        Public Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inCX As Double, ByVal inCY As Double) Implements iGeomEntity3D.Rotate
            ' Same Z-only rule for the cosine and sine form.
            If inAxis = eAxisDirections.Z Then myGS2D.Rotate(inCX, inCY)
        End Sub

        Public Sub Rotate(ByVal inAngle As Double, ByVal inLine As sLine3D) Implements iGeomEntity3D.Rotate

        End Sub

        Public Sub Scale(ByVal inSx As Double, ByVal inSy As Double, ByVal inSz As Double) Implements iGeomEntity3D.Scale
            ' The z factor is dropped, so only the plan dimensions change.
            myGS2D.Scale(inSx, inSy)
        End Sub

        Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGeomEntity3D.SelectAtPoint

        End Function

        Public Property Tag As String Implements iGeomEntity3D.Tag
            Get
                Return myEnt.Tag
            End Get
            Set(ByVal value As String)
                myEnt.Tag = value
            End Set
        End Property

        Public Function ToGraphicEnt2D(ByVal inPlane As Common.ViewPlanes) As Gr2D.iGraphicEntity2D Implements iGeomEntity3D.ToGraphicEnt2D
            ' Returns the wrapped 2D system for every view plane, and inPlane is not read;
            ' sGridSystems3D.GetGridSystems2D relies on this to reach the 2D object.
            Return myGS2D
        End Function

        Public Sub Transform(ByVal inMat As sMatrix) Implements iGeomEntity3D.Transform

        End Sub

        Public Sub UpdateBounds(ByRef inBound As sBounds3D) Implements iGeomEntity3D.UpdateBounds

        End Sub

        Public Sub WriteToXML(ByRef inFile As Common.cXMLFile, ByVal inTabs As Integer) Implements iGeomEntity3D.WriteToXML

        End Sub

        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo

        End Function
    End Structure
End Namespace
