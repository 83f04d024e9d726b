' Represents a straight 3D line segment by its two endpoints, plus a cross-section and a base
' entity that holds the caption, tags, IDs, object type and alive state. Geometric operations act
' on both endpoints through sPoint3D's own methods, so the line follows whatever each point does.
' Scale also resizes XSection. Helpers measure the segment, interpolate points and single
' coordinates along it, stretch or shrink its ends, and swap its direction. sGMEntities uses that
' swap to orient lines head to tail when it builds paths.
Namespace Gr3D
Public Structure sGMLine
    Implements iGeomEntity3D

    ''' <summary>
    ''' Holds the metadata behind Caption, DisplayTag, IDName, ObjType, Location, ParentID,
    ''' ParentType, Tag and IsAlive, which all read and write it directly.
    ''' </summary>
    Private myEnt As sBaseEnt3D
    Public Pt1 As sPoint3D
    Public Pt2 As sPoint3D
    Public XSection As sGMLineSection
    Public Params As Common.sParameterInTextSet

    ''' <summary>
    ''' Every constructor marks the line alive. This one takes the endpoints of an sLine3D as they
    ''' are.
    ''' </summary>
    Public Sub New(ByVal inLine As sLine3D)
        Pt1 = inLine.Pt1
        Pt2 = inLine.Pt2
        IsAlive = True
    End Sub
    Public Sub New(ByVal inP1 As sPoint3D, ByVal inP2 As sPoint3D, Optional inDispTag As String = "")
        Pt1 = inP1
        Pt2 = inP2
        IsAlive = True
        DisplayTag = inDispTag
    End Sub
    ''' <summary>
    ''' Both endpoints receive inClr, since a line's color is held on its points; AssignColor sets
    ''' the same fields.
    ''' </summary>
    Public Sub New(ByVal inP1 As sPoint3D, ByVal inP2 As sPoint3D, inClr As Integer)
        Pt1 = inP1
        Pt2 = inP2
        Pt1.Color = inClr
        Pt2.Color = inClr
        IsAlive = True
    End Sub
    ''' <summary>
    ''' The endpoints go through the two-point constructor, which sets IsAlive. XSection is then
    ''' cloned, and each metadata property is copied one by one.
    ''' </summary>
    Public Function Clone() As iGeomEntity3D Implements iGeomEntity3D.Clone
        Dim tmp As New sGMLine(Pt1, Pt2)
        tmp.XSection = XSection.Clone
        tmp.Tag = Tag
        tmp.ObjType = ObjType
        tmp.DisplayTag = DisplayTag
        tmp.Location = Location
        tmp.Caption = Caption
        tmp.IDName = IDName
        tmp.ParentID = ParentID
        tmp.ParentType = ParentType
        tmp.Params = Params
        Return tmp

    End Function

    Public Sub AssignColor(inClr As Integer) Implements iGeomEntity3D.AssignColor

        Pt1.Color = inClr
        Pt2.Color = inClr

    End Sub
    ''' <summary>
    ''' Euclidean distance between the endpoints. For (0,0,0) to (3,4,0) it is 5.
    ''' </summary>
    Public Function GetLength() As Double
        Return Math.Sqrt((Math.Pow(Pt2.X - Pt1.X, 2) + Math.Pow(Pt2.Y - Pt1.Y, 2) + Math.Pow(Pt2.Z - Pt1.Z, 2)))

    End Function
    ''' <summary>
    ''' Interpolates linearly from Pt1 by the fraction inDX of the segment on each axis. A value of
    ''' 0 gives Pt1, 1 gives Pt2 and 0.5 gives the midpoint, while values outside 0 to 1 extend
    ''' beyond the ends.
    ''' </summary>
    Public Function GetPointAtXFraction(inDX As Double) As sPoint3D
        Dim ts As New sPoint3D(Pt1.X + ((Pt2.X - Pt1.X) * inDX), Pt1.Y + ((Pt2.Y - Pt1.Y) * inDX), Pt1.Z + ((Pt2.Z - Pt1.Z) * inDX))
        Return ts
    End Function
    Public Sub ExpandShrink(ByVal inDx1 As Double, ByVal inDx2 As Double, Optional isRelative As Boolean = False)
        'dx1 and dx2 represents fraction if isrelative and distance by default length of the line 
        'if not relative then performs step operation
        Dim L, Dx, Dy, DZ As Double
        ' Direction and length are taken before either end moves, so Pt2 is stepped along the
        ' original segment rather than one already changed at Pt1.
        L = GetLength()
        Dx = Pt2.X - Pt1.X
        Dy = Pt2.Y - Pt1.Y
        DZ = Pt2.Z - Pt1.Z
        ' Relative mode moves each end by a fraction of the whole segment. For (0,0,0) to
        ' (10,0,0), inDx1 = 0.1 and inDx2 = 0.2 give (-1,0,0) to (12,0,0), and negative values
        ' shrink the line instead.
        If isRelative Then
            Pt1.X -= (Dx * inDx1)
            Pt1.Y -= (Dy * inDx1)
            Pt1.Z -= (DZ * inDx1)

            Pt2.X += (Dx * inDx2)
            Pt2.Y += (Dy * inDx2)
            Pt2.Z += (DZ * inDx2)
        Else
            ' Absolute mode turns each distance into a fraction by dividing by L, so the segment
            ' must have nonzero length. With the same line, inDx1 = 2 and inDx2 = 3 give (-2,0,0)
            ' to (13,0,0).
            Pt1.X -= (Dx * (inDx1 / L))
            Pt1.Y -= (Dy * (inDx1 / L))
            Pt1.Z -= (DZ * (inDx1 / L))

            Pt2.X += (Dx * (inDx2 / L))
            Pt2.Y += (Dy * (inDx2 / L))
            Pt2.Z += (DZ * (inDx2 / L))

        End If
    End Sub
    Public Sub AlignFromLineToOrigin(inRefLine As sLine3D) Implements iGeomEntity3D.AlignFromLineToOrigin
        'in process 


    End Sub

    Public Sub AlignFromOriginToLine(inRefLine As sLine3D) Implements iGeomEntity3D.AlignFromOriginToLine
        'in process 

    End Sub


    Public Property Location() As String
        Get
            Return myEnt.Location
        End Get
        Set(Value As String)
            myEnt.Location = Value

        End Set
    End Property

    Public Property Caption() As String Implements iGeomEntity3D.Caption
        Get

            Return myEnt.Caption
        End Get
        Set(value As String)


            myEnt.Caption = value
        End Set
    End Property
    Public Property ObjType() As eZENLELIXObjectTypes Implements iGeomEntity3D.ObjType
        Get
            Return myEnt.ObjType
        End Get
        Set(value As eZENLELIXObjectTypes)
            myEnt.ObjType = value
        End Set
    End Property
    Public Property DisplayTag As String Implements iGeomEntity3D.DisplayTag
        Get

            Return myEnt.DisplayTag
        End Get
        Set(value As String)

            myEnt.DisplayTag = value
        End Set
    End Property

    Public Function EntityType() As eGeomEntityTypes Implements iGeomEntity3D.EntityType


        Return eGeomEntityTypes.Line
    End Function

    Public Sub FromGraphicEntity2D(inEnt As Gr2D.iGraphicEntity2D) Implements iGeomEntity3D.FromGraphicEntity2D

    End Sub

    Public Function GetBounds() As sBounds3D Implements iGeomEntity3D.GetBounds
        Return Nothing
    End Function

    Public Property IDName As String
        Get
            Return myEnt.IDName
        End Get
        Set(value As String)
            myEnt.IDName = Value
        End Set
    End Property


    Public Property IsAlive As Boolean Implements iGeomEntity3D.IsAlive
        Get

            Return myEnt.IsAlive

        End Get
        Set(value As Boolean)
            myEnt.IsAlive = value
        End Set
    End Property
    ''' <summary>
    ''' Each of the three global cases mirrors both endpoints through sPoint3D's MirrorAboutAxis,
    ''' while the Plane case leaves the line as it is.
    ''' </summary>
    Public Sub MirrorAboutAxis(inAxis As eMirrorPlaneTypes) Implements iGeomEntity3D.MirrorAboutAxis
        Select Case inAxis
            Case eMirrorPlaneTypes.GlobalX_IE_YZ_Plane, eMirrorPlaneTypes.GlobalY_IE_XZ_Plane, eMirrorPlaneTypes.GlobalZ_IE_XY_Plane
                Pt1.MirrorAboutAxis(inAxis)
                Pt2.MirrorAboutAxis(inAxis)
            Case eMirrorPlaneTypes.Plane
                'do nothing here if ismirrorplane
        End Select
    End Sub

    Public Sub MirrorAboutPlane(inPlane As sPlane) Implements iGeomEntity3D.MirrorAboutPlane
        'not implemented

    End Sub

    Public Sub Move(inDx As Double, inDy As Double, inDz As Double) Implements iGeomEntity3D.Move
        Pt1.Move(inDx, inDy, inDz)
        Pt2.Move(inDx, inDy, inDz)
    End Sub


    Public Property ParentID As String Implements iGeomEntity3D.ParentID
        Get
            Return myEnt.ParentID
        End Get
        Set(value As String)
            myEnt.ParentID = value
        End Set
    End Property

    Public Property ParentType As String Implements iGeomEntity3D.ParentType
        Get
            Return myEnt.ParentType
        End Get
        Set(value As String)
            myEnt.ParentType = value
        End Set
    End Property


    Public Sub ReadFromXML(ByRef inFile As Common.cXMLFile, inEndTag As String) Implements iGeomEntity3D.ReadFromXML


    End Sub

    Public Sub Rotate(inAxis As eAxisDirections, inAngle As Double) Implements iGeomEntity3D.Rotate
        Pt1.Rotate(inAxis, inAngle)
        Pt2.Rotate(inAxis, inAngle)
    End Sub

    Public Sub Rotate(inAxis As eAxisDirections, inCX As Double, inCY As Double) Implements iGeomEntity3D.Rotate
        Pt1.Rotate(inAxis, inCX, inCY)
        Pt2.Rotate(inAxis, inCX, inCY)
    End Sub

    Public Sub Rotate(inAngle As Double, inLine As sLine3D) Implements iGeomEntity3D.Rotate
        Pt1.Rotate(inAngle, inLine)
        Pt2.Rotate(inAngle, inLine)
    End Sub

    Public Sub Scale(inSx As Double, inSy As Double, inSz As Double) Implements iGeomEntity3D.Scale
        Pt1.Scale(inSx, inSy, inSz)
        Pt2.Scale(inSx, inSy, inSz)
        Dim tScale As Double
        ' The endpoints take the per-axis factors, but the cross-section gets their mean. For
        ' example, factors 1, 2 and 3 scale XSection by 2.
        tScale = (inSx + inSy + inSz) / 3
        'update xsection width here

        XSection.Scale(tScale)

    End Sub
    Public Function SelectAtPoint(inX As Double, inY As Double) As Boolean Implements iGeomEntity3D.SelectAtPoint
    End Function

    Public Property Tag As String Implements iGeomEntity3D.Tag
        Get
            Return myEnt.Tag
        End Get
        Set(value As String)
            myEnt.Tag = value
        End Set
    End Property
    ''' <summary>
    ''' Each endpoint is projected into inPlane through a temporary sGMPoint, and the display tag is
    ''' carried over to the 2D line's DispTag.
    ''' </summary>
    Public Function ToGraphicEnt2D(inPlane As Common.ViewPlanes) As Gr2D.iGraphicEntity2D Implements iGeomEntity3D.ToGraphicEnt2D
        Dim tLn As New Gr2D.cLine2D(New sGMPoint(Pt1.X, Pt1.Y, Pt1.Z).ToGraphicEnt2D(inPlane), New sGMPoint(Pt2.X, Pt2.Y, Pt2.Z).ToGraphicEnt2D(inPlane))
        tLn.DispTag = DisplayTag
        Return tLn
    End Function
    Public Sub Transform(inMat As sMatrix) Implements iGeomEntity3D.Transform
        Pt1.Transform(inMat)
        Pt2.Transform(inMat)
    End Sub
    Public Sub UpdateBounds(ByRef inBound As sBounds3D) Implements iGeomEntity3D.UpdateBounds
        Pt1.UpdateBounds(inBound)
        Pt2.UpdateBounds(inBound)
    End Sub
    Public Sub WriteToXML(ByRef inFile As Common.cXMLFile, inTabs As Integer) Implements iGeomEntity3D.WriteToXML

    End Sub

    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        'do nothing

    End Function
    ''' <summary>
    ''' Swaps the endpoints together with their colors, so the direction reverses while the segment
    ''' covers the same ground.
    ''' </summary>
    Public Sub Reverse()
        Dim Pa As sPoint3D
        Pa = Pt2
        Dim Pb As sPoint3D
        Pb = Pt1
        Pt1 = Pa
        Pt2 = Pb

    End Sub
    ''' <summary>
    ''' Solves for X at a given Y along the segment. For (0,0) to (4,2), inY = 1 gives 0 + (4/2)(1 -
    ''' 0) = 2. When the Y change is within the PointMerge tolerance, Pt1.X is returned instead of
    ''' dividing. inY is ByRef but only read.
    ''' </summary>
    Public Function GetXForY(ByRef inY As Double) As Double

        Dim dy, dx, tX As Double
        dy = Pt2.Y - Pt1.Y
        dx = Pt2.X - Pt1.X
        If Math.Abs(dy) <= Common.xApp.App.Tol.PointMerge Then Return Pt1.X
        tX = Pt1.X + ((dx / dy) * (inY - Pt1.Y))

        Return tX
    End Function
    ''' <summary>
    ''' Uses the same scheme with the roles swapped: Y at a given X, falling back to Pt1.Y when the
    ''' X change is within tolerance.
    ''' </summary>
    Public Function GetYForX(ByRef inX As Double) As Double

        Dim dy, dx, tY As Double
        dy = Pt2.Y - Pt1.Y
        dx = Pt2.X - Pt1.X
        If Math.Abs(dx) <= Common.xApp.App.Tol.PointMerge Then Return Pt1.Y
        tY = Pt1.Y + ((dy / dx) * (inX - Pt1.X))

        Return tY
    End Function
    ''' <summary>
    ''' Z at a given Y along the segment, falling back to Pt1.Z when the Y change is within
    ''' tolerance.
    ''' </summary>
    Public Function GetZForY(ByRef inY As Double) As Double

        Dim dy, dz, tZ As Double
        dy = Pt2.Y - Pt1.Y
        dz = Pt2.Z - Pt1.Z
        If Math.Abs(dy) <= Common.xApp.App.Tol.PointMerge Then Return Pt1.Z
        tZ = Pt1.Z + ((dz / dy) * (inY - Pt1.Y))

        Return tZ
    End Function
    ''' <summary>
    ''' Z at a given X, falling back to Pt1.Z when the X change is within tolerance.
    ''' </summary>
    Public Function GetZForX(ByRef inX As Double) As Double

        Dim dx, dz, tZ As Double
        dx = Pt2.X - Pt1.X
        dz = Pt2.Z - Pt1.Z
        If Math.Abs(dx) <= Common.xApp.App.Tol.PointMerge Then Return Pt1.Z
        tZ = Pt1.Z + ((dz / dx) * (inX - Pt1.X))

        Return tZ
    End Function
    ''' <summary>
    ''' X at a given Z, falling back to Pt1.X when the Z change is within tolerance.
    ''' </summary>
    Public Function GetXForZ(ByRef inZ As Double) As Double

        Dim dx, dz, tX As Double
        dx = Pt2.X - Pt1.X
        dz = Pt2.Z - Pt1.Z
        If Math.Abs(dz) <= Common.xApp.App.Tol.PointMerge Then Return Pt1.X
        tX = Pt1.X + ((dx / dz) * (inZ - Pt1.Z))

        Return tX
    End Function

End Structure
End Namespace
