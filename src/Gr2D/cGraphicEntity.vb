' Holds a 2D drawing entity made of four geometry collections (polygons, polylines, lines and free
' points) and applies every draw, hit test, move, rotate, scale and mirror request to all four in
' turn. The reference point myX0/myY0 is shared state: ProjectedBounds resets it to the centre of
' the current bounds, Move, RotateZ and mouse drags shift it along with the geometry, and
' RotateZLocal turns the geometry about it. Draw2D first writes one set of draw properties into
' all four collections, chosen by ghost and selection state, and then draws them. Snap and bounds
' queries walk the same collections and merge their results.
Option Strict On
Option Explicit On
Option Infer On
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
Imports System.ComponentModel


Namespace Gr2D
<TypeConverter(GetType(cGraphicEntity.PropertyNameSorter)), cClassID("26bcd917-4f66-4c4d-8850-0a7ec25a9b46")> _
Public Class cGraphicEntity
    Inherits cGraphicObject
#Region "Declarations"
    ''' <summary>
    ''' Geometry collections indexed from 1, as every loop here shows; the constructors and
    ''' InitializeMesh make sure none of them is Nothing before any other member runs.
    ''' </summary>
    Protected myPoints As cPoints2D
    Protected myLines As cLines2D
    Protected myPgs As cPolygons2D
    Protected myPLs As cPolyLines2D
    ''' <summary>
    ''' Reference point, used as the centre for RotateZLocal; it only matches the bounds centre
    ''' right after ProjectedBounds is read.
    ''' </summary>
    Protected myX0 As Double
    Protected myY0 As Double
    ''' <summary>
    ''' Draw properties applied to the geometry when the entity is selected without sizing handles;
    ''' Draw2D overwrites its Filled flag with the normal fill setting each time it uses them.
    ''' </summary>
    Protected mySelDrawProps As sDrawProperties
    Protected myScaleFact As Double = 1.0#
    Protected myEditable As Boolean = True
    Private myRefPoint3D As sOriginPoint

    Private myInternalCall As Boolean
    Private Const CategoryParameters As String = "Parameters\4"
#End Region

#Region "New and Initialization Routines"

    ''' <summary>
    ''' New() starts with an empty mesh. The copy constructor copies the base state, then
    ''' duplicates this class's collections and values.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeMesh()
    End Sub
    Public Sub New(ByVal value As cGraphicEntity)
        MyBase.New(CType(value, cGraphicObject))
        ' Collections are duplicated rather than shared, so later edits to the copy leave the
        ' source entity's geometry untouched.
        myPoints = value.myPoints.Duplicate : myLines = value.myLines.Duplicate
        myPgs = value.myPgs.Duplicate : myPLs = value.myPLs.Duplicate
        myX0 = value.myX0 : myY0 = value.myY0 : mySelDrawProps = value.mySelDrawProps.Clone
        myScaleFact = value.myScaleFact : myEditable = value.myEditable : myRefPoint3D = value.myRefPoint3D
    End Sub
    ''' <summary>
    ''' Creates empty point, line, polygon and polyline collections.
    ''' </summary>
    Public Sub InitializeMesh()
        ' Calling this on a live entity discards all of its geometry, because each collection is
        ' replaced with a new empty one.
        myPoints = New cPoints2D(0)
        myLines = New cLines2D(0)
        myPgs = New cPolygons2D(0)
        myPLs = New cPolyLines2D(0)
    End Sub
    Protected Overridable Sub InitializeSizingHandles()
    End Sub

    Protected Overridable Sub SetSizingHandles()

    End Sub
#End Region

#Region "Properties"
    Public Property RefPoint3D() As sOriginPoint
        Get
            Return myRefPoint3D
        End Get
        Set(ByVal value As sOriginPoint)
            myRefPoint3D = value
        End Set
    End Property

    Public Property SelectedDrawProps() As sDrawProperties
        Get
            Return mySelDrawProps
        End Get
        Set(ByVal value As sDrawProperties)
            mySelDrawProps = value
        End Set
    End Property

    Public Overridable Property ScaleFactor() As Double
        Get
            Return myScaleFact
        End Get
        Set(ByVal value As Double)
            myScaleFact = value
        End Set
    End Property


    Public Property Editable() As Boolean
        Get
            Return myEditable
        End Get
        Set(ByVal value As Boolean)
            myEditable = value
        End Set
    End Property
    Public Property X0() As Double
        Get
            Return myX0

        End Get
        Set(ByVal value As Double)
            myX0 = value
        End Set
    End Property
    Public Property Y0() As Double
        Get
            Return myY0
        End Get
        Set(ByVal value As Double)
            myY0 = value
        End Set
    End Property
#End Region

#Region "Overrides"
    ''' <summary>
    ''' Reading this property has side effects: it rebuilds the bounds from all geometry, stores
    ''' them in the base class, and moves X0/Y0 to the box centre; e.g. MinX 2, MaxX 6, MinY 1, MaxY
    ''' 3 gives X0 = 4, Y0 = 2.
    ''' </summary>
    Public Overrides Property ProjectedBounds() As sBounds2D
        Get
            Dim myBnds As New sBounds2D(0)
            ' UpdateBounds widens the box it is passed by each primitive in turn, so the result
            ' covers polygons, polylines, lines and points together.
            UpdateBounds(myBnds)
            MyBase.ProjectedBounds = myBnds
            myX0 = (myBnds.MinX + myBnds.MaxX) / 2
            myY0 = (myBnds.MinY + myBnds.MaxY) / 2
            Return myBnds
        End Get
        Set(ByVal value As sBounds2D)
            MyBase.ProjectedBounds = value
        End Set
    End Property

#End Region

#Region "Methods"


    ''' <summary>
    ''' Chooses the draw properties first, then draws lines, polygons, polylines and points in that
    ''' order, so points end up on top; the properties chosen stay set on the collections after the
    ''' call.
    ''' </summary>
    Public Overrides Sub Draw2D(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI)
        ' Ghost state takes priority over selection: a ghosted entity is drawn light gray whether
        ' or not it is selected.
        Select Case Ghost
            Case True
                Dim ghostProps As New sDrawProperties(System.Drawing.Color.LightGray,
                                                      1, System.Drawing.Color.LightGray, True, False)
                myPgs.SetDrawProps(ghostProps)
                myLines.SetDrawProps(ghostProps)
                myPLs.SetDrawProps(ghostProps)
                myPoints.SetDrawProps(ghostProps)
            Case Else
                If Selected Then
                    ' With sizing handles present (Sizeable, or more than one handle) the geometry
                    ' keeps its normal look; otherwise selection is shown by switching to
                    ' SelectedDrawProps. Both operands are evaluated because Or does not
                    ' short-circuit.
                    If Sizeable Or SizingHandles.Count > 1 Then
                        myPgs.SetDrawProps(DrawProperties)
                        myLines.SetDrawProps(DrawProperties)
                        myPLs.SetDrawProps(DrawProperties)
                        myPoints.SetDrawProps(DrawProperties)
                    Else

                        ' part or all of the object is selected
                        mySelDrawProps.Filled = myDrawProps.Filled  ' keep the fill setting of the original draw props
                        myPgs.SetDrawProps(SelectedDrawProps)
                        myLines.SetDrawProps(SelectedDrawProps)
                        myPLs.SetDrawProps(SelectedDrawProps)
                        myPoints.SetDrawProps(SelectedDrawProps)

                    End If
                Else
                    myPgs.SetDrawProps(DrawProperties)
                    myLines.SetDrawProps(DrawProperties)
                    myPLs.SetDrawProps(DrawProperties)
                    myPoints.SetDrawProps(DrawProperties)
                End If

        End Select
        myLines.Draw2D(inPaper, inViewer)
        myPgs.Draw2D(inPaper, inViewer)
        myPLs.Draw2D(inPaper, inViewer)
        myPoints.Draw2D(inPaper, inViewer)
    End Sub

    ''' <summary>
    ''' Tests polygons first, then polylines, lines and points, and stops at the first hit, which
    ''' sets Selected; a miss returns False but leaves Selected as it was.
    ''' </summary>
    Public Overrides Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean
        For myIndex As Integer = 1 To myPgs.Count
            ' A filled polygon is hit anywhere inside; an unfilled one is tested edge by edge
            ' below.
            If myPgs(myIndex).DrawProps.Filled Then
                If myPgs(myIndex).SelectAtPoint(inX, inY) Then
                    Selected = True
                    Return True
                End If
            Else
                ' An unfilled polygon is hit only on its outline, closing edge included.
                For myInd As Integer = 1 To myPgs(myIndex).Points.Count
                    ' The Mod wraps the last vertex back to the first: with 4 points, myInd = 4
                    ' gives 4 Mod 4 + 1 = 1, producing the closing edge from point 4 to point 1.
                    Dim myLine As New cLine2D(myPgs(myIndex).Points(myInd), myPgs(myIndex).Points(myInd Mod myPgs(myIndex).Points.Count + 1))
                    If myLine.SelectAtPoint(inX, inY) Then Selected = True : Return True
                Next
            End If

        Next
        For myIndex As Integer = 1 To myPLs.Count
            If myPLs(myIndex).SelectAtPoint(inX, inY) Then
                Selected = True
                Return True
            End If

        Next

        For myIndex As Integer = 1 To myLines.Count
            If myLines(myIndex).SelectAtPoint(inX, inY) Then
                Selected = True
                Return True
            End If

        Next
        For myIndex As Integer = 1 To myPoints.Count
            Dim myPt As sPoint2D = myPoints(myIndex)
            If myPt.SelectAtPoint(inX, inY) Then
                Selected = True
                Return True
            End If

        Next
        Return False
    End Function
    ''' <summary>
    ''' Selects only when the whole bounding box lies inside the rectangle, so a partly covered
    ''' entity is not picked; the test expects inX1 &lt;= inX2 and inY1 &lt;= inY2.
    ''' </summary>
    Public Overrides Function SelectInRectangle(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double) As Boolean
        Dim selBnds As New sBounds2D(0)
        ' Bounds are computed into a local box here, so unlike ProjectedBounds this does not
        ' change X0/Y0 or the stored bounds.
        UpdateBounds(selBnds)
        If selBnds.MinX >= inX1 And selBnds.MaxX <= inX2 Then
            If selBnds.MinY >= inY1 And selBnds.MaxY <= inY2 Then
                Selected = True
                Return True

            End If
        End If
        Return False
    End Function
    Public Overrides Sub OnMouseDown(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
    End Sub

    ''' <summary>
    ''' Drags a selected entity by the mouse delta, keeping X0/Y0 in step with the geometry; unlike
    ''' Move, it does not call the base class.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
        If Selected Then
            myPgs.Move(inArgs.DeltaX, inArgs.DeltaY)
            myPLs.Move(inArgs.DeltaX, inArgs.DeltaY)
            myLines.Move(inArgs.DeltaX, inArgs.DeltaY)
            myPoints.Move(inArgs.DeltaX, inArgs.DeltaY)
            myX0 += inArgs.DeltaX
            myY0 += inArgs.DeltaY

        End If
    End Sub

    Public Overrides Sub OnMouseUp(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
    End Sub
    Public Overridable Function GetArrowStart() As sArrowHead

    End Function
    Public Overridable Function GetArrowEnd() As sArrowHead

    End Function

    Public Overridable Sub SetArrowStart(inVal As sArrowHead)

    End Sub
    Public Overridable Sub SetArrowEnd(inVal As sArrowHead)

    End Sub
    Public Overridable Sub ReverseDirection()

    End Sub

    ''' <summary>
    ''' The Add overloads append to the live collections; nothing here checks for duplicates or
    ''' refreshes the bounds or X0/Y0.
    ''' </summary>
    Public Overloads Sub AddToPoints(ByVal inPts As cPoints2D)
        myPoints.Add(inPts)
    End Sub
    Public Overloads Sub AddToPoints(ByVal inPt As sPoint2D)
        myPoints.Add(inPt)
    End Sub
    Public Overloads Sub AddToLines(ByVal inLins As cLines2D)
        myLines.Add(inLins)
    End Sub
    Public Overloads Sub AddToLines(ByVal inLin As cLine2D)
        myLines.Add(inLin)
    End Sub
    Public Overloads Sub AddToPolygons(ByVal inPgs As cPolygons2D)
        myPgs.Add(inPgs)
    End Sub
    Public Overloads Sub AddToPolygons(ByVal inPg As cPolygon2D)
        myPgs.Add(inPg)
    End Sub
    Public Overloads Sub AddToPolylines(ByVal inPls As cPolyLines2D)
        myPLs.Add(inPls)
    End Sub
    Public Overloads Sub AddToPolylines(ByVal inPL As cPolyLine2D)
        myPLs.Add(inPL)
    End Sub
    Public Overridable Sub Offset(ByVal inOffset As Double)
        For myIndex As Integer = 1 To myPgs.Count
        Next
        For myIndex As Integer = 1 To myPLs.Count
        Next
        For myIndex As Integer = 1 To myLines.Count
            ' Each line is replaced by the line that GetOffsetLine returns for the given distance.
            myLines.Lines(myIndex) = myLines.Lines(myIndex).GetOffsetLine(inOffset)
        Next
    End Sub
    Public Overridable Sub Offset(ByVal inOffset As Double, inPt As sPoint2D)
        For myIndex As Integer = 1 To myPgs.Count
        Next
        For myIndex As Integer = 1 To myPLs.Count
        Next
        For myIndex As Integer = 1 To myLines.Count
            myLines.Lines(myIndex) = myLines.Lines(myIndex).GetOffsetLine(inOffset)
        Next
    End Sub
    ''' <summary>
    ''' Rotates by the global Rz angle (degrees converted to radians) about the origin and only then
    ''' translates by Dx, Dy; doing the move first would swing the translation around the origin as
    ''' well. X0/Y0 are not changed here.
    ''' </summary>
    Public Overridable Sub ApplyGlobalTransforms()
        Dim myTr As sTransforms2D = MyBase.TransformsGlobal

        Dim myAngle As Double = xApp.DegToRad(myTr.Rz)
        Dim myCosZ As Double = Math.Cos(myAngle)
        Dim mySinZ As Double = Math.Sin(myAngle)
        myPoints.Rotate(myCosZ, mySinZ)
        myPgs.Rotate(myCosZ, mySinZ)
        myPLs.Rotate(myCosZ, mySinZ)
        myLines.Rotate(myCosZ, mySinZ)
        myPoints.Move(myTr.Dx, myTr.Dy)
        myPgs.Move(myTr.Dx, myTr.Dy)
        myPLs.Move(myTr.Dx, myTr.Dy)
        myLines.Move(myTr.Dx, myTr.Dy)
    End Sub
    ''' <summary>
    ''' Stamps each polygon with this entity's IDName before returning it; the returned object is
    ''' the entity's own collection, so edits made to it change this entity.
    ''' </summary>
    Public Overridable Function GetPolygons() As cPolygons2D
        For myIndex As Integer = 1 To myPgs.Count
            myPgs.Polygons(myIndex).ParentID = Me.IDName
        Next
        Return myPgs
    End Function

    Public Overridable Function GetPolylines() As cPolyLines2D
        Return myPLs
    End Function

    Public Overridable Function GetLines() As cLines2D
        Return myLines
    End Function

    Public Overridable Function GetPoints() As cPoints2D
        Return myPoints
    End Function

    Public Overrides Function UpdateEditorGrid() As FunctionResponse
    End Function

    ''' <summary>
    ''' Turns everything about the global origin, not about X0/Y0. The same cosine and sine are used
    ''' for every collection, so the collections keep their shape relative to each other; e.g. 90
    ''' degrees gives cos 0 and sin 1.
    ''' </summary>
    Public Overrides Sub RotateZ(ByVal Angle As Double)
        MyBase.RotateZ(Angle)
        Dim myCosZ As Double = Math.Cos(xApp.DegToRad(Angle))
        Dim mySinZ As Double = Math.Sin(xApp.DegToRad(Angle))

        myPgs.Rotate(myCosZ, mySinZ)

        myPLs.Rotate(myCosZ, mySinZ)

        myLines.Rotate(myCosZ, mySinZ)

        myPoints.Rotate(myCosZ, mySinZ)


        ' Sizing handles are indexed from 0, unlike the geometry collections, and each handle is
        ' turned about its own local centre.
        For myIndex As Integer = 0 To SizingHandles.Count - 1
            SizingHandles(myIndex).RotateZLocal(Angle)
        Next
        ' The reference point is rotated by the same angle so that it keeps its place relative to
        ' the geometry.
        Dim myPt As New sPoint2D(myX0, myY0)
        myPt.Rotate(Angle)
        myX0 = myPt.X
        myY0 = myPt.Y
    End Sub

    ''' <summary>
    ''' Scales the geometry in X and Y only; Sz reaches just the base class, and X0/Y0 are not
    ''' scaled, so they can stay off the new centre until ProjectedBounds is read again.
    ''' </summary>
    Public Overrides Sub Scale(ByVal Sx As Double, ByVal Sy As Double, ByVal Sz As Double)
        MyBase.Scale(Sx, Sy, Sz)
        myPgs.Scale(Sx, Sy)
        myPLs.Scale(Sx, Sy)
        myLines.Scale(Sx, Sy)

        myPoints.Scale(Sx, Sy)

    End Sub


    ''' <summary>
    ''' Keeps base state, the reference point and all four collections moved by the same Dx, Dy; Dz
    ''' only reaches the base class.
    ''' </summary>
    Public Overrides Sub Move(ByVal Dx As Double, ByVal Dy As Double, ByVal Dz As Double)
        MyBase.Move(Dx, Dy, Dz)
        myX0 += Dx
        myY0 += Dy
        myPgs.Move(Dx, Dy)
        myPLs.Move(Dx, Dy)
        myLines.Move(Dx, Dy)
        myPoints.Move(Dx, Dy)
    End Sub

    ''' <summary>
    ''' Rotation about the reference point: the geometry is moved so X0/Y0 sits at the origin,
    ''' rotated, then moved back. E.g. with X0/Y0 = (5, 5), a point at (6, 5) stays at distance 1
    ''' from (5, 5) whatever the angle. All three steps must run in this order.
    ''' </summary>
    Public Overrides Sub RotateZLocal(ByVal Angle As Double)
        MyBase.RotateZLocal(Angle)
        myPgs.Move(-myX0, -myY0)
        myPLs.Move(-myX0, -myY0)
        myLines.Move(-myX0, -myY0)
        myPoints.Move(-myX0, -myY0)
        Dim myCosZ As Double = Math.Cos(xApp.DegToRad(Angle))
        Dim mySinZ As Double = Math.Sin(xApp.DegToRad(Angle))
        myPgs.Rotate(myCosZ, mySinZ)
        myPLs.Rotate(myCosZ, mySinZ)
        myLines.Rotate(myCosZ, mySinZ)
        myPoints.Rotate(myCosZ, mySinZ)
        myPgs.Move(myX0, myY0)
        myPLs.Move(myX0, myY0)
        myLines.Move(myX0, myY0)
        myPoints.Move(myX0, myY0)
        For myIndex As Integer = 0 To SizingHandles.Count - 1
            SizingHandles(myIndex).RotateZLocal(Angle)
        Next
    End Sub

    ''' <summary>
    ''' Each mirror first updates the base class, then flips all four collections about the same
    ''' axis so they stay consistent with one another.
    ''' </summary>
    Public Overrides Sub MirrorXLocal()
        MyBase.MirrorXLocal()
        myPgs.FlipAboutAxis(FlipAxisTypes.LocalX, False)
        myPLs.FlipAboutAxis(FlipAxisTypes.LocalX, False)
        myLines.FlipAboutAxis(FlipAxisTypes.LocalX, False)
        myPoints.FlipAboutAxis(FlipAxisTypes.LocalX, False)
    End Sub
    Public Overrides Sub MirrorYLocal()
        MyBase.MirrorYLocal()
        myPgs.FlipAboutAxis(FlipAxisTypes.LocalY, False)
        myPLs.FlipAboutAxis(FlipAxisTypes.LocalY, False)
        myLines.FlipAboutAxis(FlipAxisTypes.LocalY, False)
        myPoints.FlipAboutAxis(FlipAxisTypes.LocalY, False)
    End Sub
    Public Overrides Sub MirrorXGlobal()
        MyBase.MirrorXGlobal()
        myPgs.FlipAboutAxis(FlipAxisTypes.GlobalX, False)
        myPLs.FlipAboutAxis(FlipAxisTypes.GlobalX, False)
        myLines.FlipAboutAxis(FlipAxisTypes.GlobalX, False)
        myPoints.FlipAboutAxis(FlipAxisTypes.GlobalX, False)
    End Sub
    Public Overrides Sub MirrorYGlobal()
        MyBase.MirrorYGlobal()
        myPgs.FlipAboutAxis(FlipAxisTypes.GlobalY, False)
        myPLs.FlipAboutAxis(FlipAxisTypes.GlobalY, False)
        myLines.FlipAboutAxis(FlipAxisTypes.GlobalY, False)
        myPoints.FlipAboutAxis(FlipAxisTypes.GlobalY, False)
    End Sub
    ''' <summary>
    ''' Unlike the axis flips, FlipAboutLine is passed True as its second argument.
    ''' </summary>
    Public Overrides Sub MirrorAboutLine(ByVal inLine As cLine2D)
        MyBase.MirrorAboutLine(inLine)
        myPgs.FlipAboutLine(inLine, True)
        myPLs.FlipAboutLine(inLine, True)
        myLines.FlipAboutLine(inLine, True)
        myPoints.FlipAboutLine(inLine, True)
    End Sub
    ''' <summary>
    ''' Only widens the bounds passed in and never resets them, so the caller supplies the starting
    ''' box; passing one box to several entities gives their combined extent.
    ''' </summary>
    Public Overridable Sub UpdateBounds(ByRef inBound As sBounds2D, Optional ByVal ReCompute As Boolean = True)
        For myIndex As Integer = 1 To myPgs.Count
            myPgs.Polygons(myIndex).UpdateBounds(inBound)
        Next

        For myIndex As Integer = 1 To myPLs.Count
            myPLs.PLines(myIndex).UpdateBounds(inBound)
        Next

        For myIndex As Integer = 1 To myLines.Count
            myLines.Lines(myIndex).UpdateBounds(inBound)
        Next

        For myIndex As Integer = 1 To myPoints.Count
            myPoints.Points(myIndex).UpdateBounds(inBound)
        Next

    End Sub
    ''' <summary>
    ''' Collects polygon and polyline vertices, both ends of each line, and the free points into a
    ''' new collection; a vertex shared by two primitives appears once for each.
    ''' </summary>
    Public Overrides Function GetSnapPoints() As cPoints2D
        Dim mySnapEndPts As New cPoints2D
        'Get the snap points from the polygons
        For pgIndex As Integer = 1 To myPgs.Count
            mySnapEndPts.Add(myPgs.Polygons(pgIndex).Points)
        Next
        'Get the snap points from the polyLines
        For plIndex As Integer = 1 To myPLs.Count
            mySnapEndPts.Add(myPLs.PLines(plIndex).Points)
        Next
        'Get the begin and end points from the mesh lines
        For linIndex As Integer = 1 To myLines.Count
            mySnapEndPts.Add(myLines.Lines(linIndex).Pt1)
            mySnapEndPts.Add(myLines.Lines(linIndex).Pt2)
        Next
        'Get the snap points from the mesh
        For myIndex As Integer = 1 To myPoints.Count
            mySnapEndPts.Add(myPoints(myIndex))
        Next
        Return mySnapEndPts
    End Function

    ''' <summary>
    ''' Builds new snap lines from polygon edges, polyline segments and the stand-alone lines; free
    ''' points add no lines.
    ''' </summary>
    Public Overrides Function GetSnapLines() As cLines2D
        Dim mySnapLines As New cLines2D
        'Get the snap lines from the polygons
        For pgIndex As Integer = 1 To myPgs.Count
            mySnapLines.Add(myPgs.Polygons(pgIndex).GetLines)
        Next
        'Get the snap lines from the polyLines
        For plIndex As Integer = 1 To myPLs.Count
            mySnapLines.Add(myPLs.PLines(plIndex).GetLines)
        Next
        'Get the mesh lines
        For linIndex As Integer = 1 To myLines.Count
            mySnapLines.Add(myLines.Lines(linIndex))
        Next
        Return mySnapLines
    End Function
#End Region

#Region "Attributes"

    ''' <summary>
    ''' Nested attribute types pass their arguments to the shared base classes and report
    ''' cGraphicEntity through MyType.
    ''' </summary>
    Public Class PropertyNameSorter
        Inherits cPropertyNameSorterBase

    End Class

    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase

        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub

        ''' <summary>
        ''' Ties this description attribute to cGraphicEntity so the base class can resolve it
        ''' against this type.
        ''' </summary>
        Protected Overrides ReadOnly Property MyType As Type
            Get
                Return GetType(cGraphicEntity)
            End Get
        End Property
    End Class

    Public Class cCategoryAttribute
        Inherits cCategoryAttributeBase

        Public Sub New(ByVal CategoryData As String)
            MyBase.New(CategoryData)
        End Sub

        Protected Overrides ReadOnly Property MyType As Type
            Get
                Return GetType(cGraphicEntity)
            End Get
        End Property
    End Class

    Public Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase

        Public Sub New(ByVal DisplayText As String)
            MyBase.New(DisplayText)
        End Sub

        Protected Overrides ReadOnly Property MyType As Type
            Get
                Return GetType(cGraphicEntity)
            End Get
        End Property
    End Class

    Public Class cUserTableAttribute
        Inherits cUserTableAttributeBase
        Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean,
                       Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub

        Protected Overrides ReadOnly Property MyType As Type
            Get
                Return GetType(cGraphicEntity)
            End Get
        End Property
    End Class
#End Region

End Class

End Namespace 'ZENLELIX.LorvoLix.Gr2D
