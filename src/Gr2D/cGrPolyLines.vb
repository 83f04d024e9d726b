' Defines three drawable 2D entities: a polygon entity that keeps its shape as item 1 of the
' inherited polygon collection, a polyline drawn as two offset copies of its centre line, and a
' polyline whose interior corners are rounded with arcs. The polygon entity pairs its shape with a
' hidden frame rectangle and one sizing handle per stored point. Draw2D decides which of these is
' visible, SelectAtPoint tests them in turn, and OnMouseMove then resizes through the frame, drags
' one vertex or moves the whole entity. The two polyline classes rebuild their derived geometry
' from the base polyline: the double one after each mouse move, the fillet one on every draw.
Option Compare Text

Namespace Gr2D
<ZENLELIX.ZENLELIXCommon.cClassID("6362c775-318a-4477-9690-8ca7f1347b76")>
Public Class cGrEntPolygon
    Inherits cGraphicEntity
    Implements ZENLELIX.LorvoLix.Common.IPointPattern

    ''' <summary>
    ''' Frame around the projected bounds, shown only while the polygon is selected and nodes are
    ''' hidden; its Visible flag decides how OnMouseMove and SelectAtPoint treat the mouse.
    ''' </summary>
    Private myRect As cGrEntRectangle
    ''' <summary>
    ''' Drawn and written to XML only while its Alive flag is set.
    ''' </summary>
    Private myPointPattern As sPointPatternPolyline

    Public Sub New()
        Me.New(True)
    End Sub

    ''' <summary>
    ''' With DoInitialize False, Initialize is skipped and myRect stays Nothing, yet ScaleFactor,
    ''' Draw2D, SelectAtPoint and OnMouseMove all use it.
    ''' </summary>
    Public Sub New(ByVal DoInitialize As Boolean)
        If DoInitialize Then Initialize()
    End Sub

    Public Sub New(ByVal value As cGrEntPolygon)
        MyBase.New(value)
    End Sub

    ''' <summary>
    ''' The order matters: the origin is set at the cleaned polygon's centroid before
    ''' InitializeMesh, and the polygon is added before InitializeSizingHandles, which reads
    ''' MyPgs(1) to size the handle list.
    ''' </summary>
    Public Sub New(ByVal inPts As sPoint2D())
        Initialize()
        Dim myPg As New cPolygon2D(inPts)
        myPg.Points.RemoveDuplicates()
        myX0 = myPg.Centroid.X : myY0 = myPg.Centroid.Y
        InitializeMesh()
        Me.AddToPolygons(myPg)
        InitializeSizingHandles()
    End Sub
    Public Sub New(ByVal inPg As cPolygon2D)
        Initialize()

        ' Duplicates are removed from the passed polygon's own point list before it is added.
        inPg.Points.RemoveDuplicates()
        myX0 = inPg.Centroid.X : myY0 = inPg.Centroid.Y
        InitializeMesh()
        Me.AddToPolygons(inPg)
        InitializeSizingHandles()
    End Sub
    ''' <summary>
    ''' Nodes start hidden, so a freshly selected polygon shows the frame rectangle rather than
    ''' vertex handles.
    ''' </summary>
    Private Sub Initialize()
        myRect = New cGrEntRectangle(0, 0)
        myRect.Visible = False
        ShowNodes = False
        ClassCode = "Polygon"
        ClassName = "GrEntPolygon"
        IDName = Common.xApp.GenerateUniqueObjectID(Me)
        XMLTag = "Polygon2D"

    End Sub
    ''' <summary>
    ''' The parameterless constructor runs Initialize, so the clone gets its own frame rectangle and
    ''' a new ID before CloneObject copies state onto it.
    ''' </summary>
    Public Overrides Function Clone() As ZENLELIX.ZENLELIXCommon.cModelBase
        Dim temp As Common.cBaseObject = New cGrEntPolygon
        ZENLELIX.LorvoLix.Common.xApp.CloneObject(Me, temp)

        Return temp
    End Function
    ''' <summary>
    ''' The setter rebuilds the handles because the new polygon may have a different point count.
    ''' </summary>
    Public Property Polygon() As cPolygon2D
        Get
            Return MyPgs(1)
        End Get
        Set(ByVal value As cPolygon2D)
            MyPgs(1) = value
            InitializeSizingHandles()
        End Set
    End Property
    Public Property PointPattern() As sPointPatternPolyline Implements Common.IPointPattern.PointPattern
        Get
            Return myPointPattern
        End Get
        Set(ByVal value As sPointPatternPolyline)
            myPointPattern = value
        End Set
    End Property
    ''' <summary>
    ''' These Shadows members forward to the base so the interface reads and writes the same values
    ''' as the base class.
    ''' </summary>
    Public Shadows Property DrawProperties() As sDrawProperties Implements Common.IPointPattern.DrawProperties
        Get
            Return MyBase.DrawProperties
        End Get
        Set(ByVal value As sDrawProperties)
            MyBase.DrawProperties = value
        End Set
    End Property
    Public Shadows Property Alive() As Boolean Implements Common.IPointPattern.Alive
        Get
            Return MyBase.Alive
        End Get
        Set(ByVal value As Boolean)
            MyBase.Alive = value
        End Set
    End Property
    Public Overrides Property Deletable As Boolean
        Get

        End Get
        Set(value As Boolean)

        End Set
    End Property
    Public Overrides Property ScaleFactor As Double
        Get
            Return MyBase.ScaleFactor
        End Get
        Set(value As Double)
            MyBase.ScaleFactor = value
            ' Keeps the frame drawn at the same scale as the entity.
            myRect.ScaleFactor = value
        End Set
    End Property
    ''' <summary>
    ''' for this object 
    ''' if drawing selected the polyline into the paper
    ''' then draw the polygon channel into the paper
    ''' </summary>
    ''' <param name="inPaper"></param>
    ''' <remarks></remarks>
    Public Overrides Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As ZENLELIX.LorvoLix.Gr2D.cGraphicViewerGDI)
        ' Hidden at the start of every draw and shown again below only when selected without
        ' nodes, so its Visible flag always reflects the last draw.
        myRect.Visible = False
        MyBase.Draw2D(inPaper, inViewer)
        If Selected Then
            If ShowNodes Then
                ' Relies on the handle list holding at least numPts entries, which
                ' InitializeSizingHandles keeps true after construction and after each point
                ' insertion or removal.
                Dim numPts As Integer = MyPgs.Polygons(1).Points.Count
                ' Handle i - 1 is placed on point i, for every point: an open point list has a last corner too.
                For i As Integer = 1 To numPts
                    Me.SizingHandles(i - 1).SetPosition(MyPgs.Polygons(1).Points(i).X, MyPgs.Polygons(1).Points(i).Y)
                    SizingHandles(i - 1).Visible = True
                Next
                SizingHandles.Draw2D(inPaper, inViewer)
            Else
                With myRect
                    ' Refitted on every draw, so the frame follows moves and vertex edits.
                    .FromBounds2D(ProjectedBounds)
                    .Selected = True
                    .Visible = True
                    .Draw2D(inPaper, inViewer)
                End With
            End If
            Me.MyPgs(1).DrawDirectionArrow(inPaper, inViewer)
        End If
        If myPointPattern.Alive Then
            ' Pattern points are regenerated from the polygon on each draw, so they follow any
            ' edit without caching.
            Dim myPts As cPoints2D = myPointPattern.GeneratePoints(MyPgs.Polygons(1))
            myPts.Draw2D(inPaper, inViewer)
        End If
    End Sub
    ''' <summary>
    ''' Handle i - 1 belongs to point i; all handles start at the origin and hidden, and Draw2D
    ''' positions and shows them.
    ''' </summary>
    Private Sub InitializeSizingHandles()
        SizingHandles.Clear()
        Dim myPg As cPolygon2D = MyPgs(1)
        Dim numPts As Integer = myPg.Points.Count
        For i As Integer = 1 To numPts
            SizingHandles.AddNew(0, 0, Common.xApp.SizingHandleSize, Common.BasicShapeTypes.Circle)
        Next
        SizingHandles.SetVisible(False)
    End Sub
    ''' <summary>
    ''' Tests in priority order: the frame rectangle, then the handles (only when handle 0 was made
    ''' visible by the last draw), then the base shape. A miss returns False and leaves Selected
    ''' unchanged.
    ''' </summary>
    Public Overrides Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean
        If myRect.Visible Then If myRect.SelectAtPoint(inX, inY) Then Selected = True : Return True
        If SizingHandles(0).Visible Then SizingHandles.SelectAtPoint(inX, inY)
        If Not SizingHandles.SelectedHandle Is Nothing Then
            Selected = True
            Return True
        Else
            If MyBase.SelectAtPoint(inX, inY) Then
                Selected = True : Return True
            Else

            End If
        End If

    End Function
    Public Overrides Sub OnMouseMove(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)

        ' While the frame is showing, the drag reshapes the rectangle, and the polygon is then
        ' refitted to it without locking the aspect.
        If myRect.Visible Then
            myRect.OnMouseMove(inArgs, inDrawMode)
            FitInRectangle(myRect.ToRectangle2D, False)
        Else
            Dim movedHandle As Boolean = False
            If SizingHandles.IsAnyVisible Then
                Dim myI0 As Integer
                ' Only the first selected handle moves; myI0 is declared outside the loop so it
                ' still holds that handle's index after Exit For.
                For myI0 = 0 To SizingHandles.Count - 1
                    If SizingHandles(myI0).Selected = True Then
                        SizingHandles(myI0).SetPosition(inArgs.X, inArgs.Y)
                        movedHandle = True
                        Exit For
                    End If
                Next
                If movedHandle Then
                    'selected handle number
                    Dim mySHI As Integer = myI0 + 1
                    Dim numVerts As Integer = MyPgs(1).Points.Count
                    ' Handle index is zero-based and point index one-based; this guard skips
                    ' handles beyond the stored points.
                    If mySHI <= numVerts Then

                        Dim moveFirst As Boolean = False
                        ' The closure test is made before the point moves. When the first and last
                        ' stored points coincide, dragging either one copies it onto its twin,
                        ' e.g. with five stored points and P1 = P5, dragging handle 0 updates P1
                        ' and then P5.
                        If MyPgs.Polygons(1).Points(1).CheckOnPoint(MyPgs.Polygons(1).Points(numVerts)) Then
                            moveFirst = True
                        End If
                        MyPgs.Polygons(1).Points.Points(mySHI).X = Me.SizingHandles(mySHI - 1).X0
                        MyPgs.Polygons(1).Points.Points(mySHI).Y = Me.SizingHandles(mySHI - 1).Y0
                        If moveFirst Then
                            If mySHI = 1 Then
                                MyPgs.Polygons(1).Points.Points(numVerts) = MyPgs(1).Points(mySHI)
                            End If
                            If mySHI = numVerts Then
                                MyPgs.Polygons(1).Points.Points(1) = MyPgs(1).Points(mySHI)
                            End If
                        End If

                    End If
                End If
            End If

            ' Whole-entity moves happen only when no handle was dragged this time.
            If Selected And Not movedHandle Then MyBase.Move(inArgs.DeltaX, inArgs.DeltaY, 0)

        End If

    End Sub
    ''' <summary>
    ''' fits self into rectangle
    ''' </summary>
    ''' <param name="inRect"></param>
    ''' <param name="LockAspect"></param>
    ''' <remarks></remarks>
    Public Overrides Sub FitInRectangle(inRect As cRectangle2D, Optional LockAspect As Boolean = True)
        ' Works in three steps: move the bounds centre to the origin, scale, then move to the
        ' rectangle's centre. Example: bounds 10 by 20 centred at (5, 10) and a 20 by 20 rectangle
        ' at (0, 0) give factors 2 and 1.
        Dim myBnds As sBounds2D = ProjectedBounds
        ' These locals hide the inherited myX0 and myY0 origin fields, so the entity origin is not
        ' updated here.
        Dim myXScl, myYScl, myX0, myY0 As Double
        ' A zero width or height leaves that factor at 0, which collapses nothing because every
        ' point already lies on the centre in that axis.
        If myBnds.Width > 0 Then myXScl = inRect.Width / myBnds.Width
        If myBnds.Height > 0 Then myYScl = inRect.Height / myBnds.Height
        myX0 = inRect.GetMidX
        myY0 = inRect.GetMidY
        With myPgs.Polygons(1)
            ' When both factors are 1 within tolerance, one translation does the whole job.
            If Not Common.xApp.IsEqual(myXScl, 1) Or Not Common.xApp.IsEqual(myYScl, 1) Then
                .Move(-myBnds.MidX, -myBnds.MidY)
                .Scale(myXScl, myYScl)
                .Move(myX0, myY0)
            Else
                .Move(myX0 - myBnds.MidX, myY0 - myBnds.MidY)

            End If
        End With
    End Sub

    Public Overrides Sub ReverseDirection()
        myPgs.Polygons(1).Reverse()
    End Sub

    Public Overrides Sub Offset(inOffset As Double)
        myPgs.Polygons(1).Expand(inOffset)
    End Sub

    ''' <summary>
    ''' The sign of inOffset is ignored: a reference point inside the polygon shrinks it by the
    ''' magnitude, one outside grows it.
    ''' </summary>
    Public Overrides Sub Offset(inOffset As Double, inPt As sPoint2D)
        If myPgs(1).CheckPointInside(inPt) Then
            myPgs.Polygons(1).Expand(-Math.Abs(inOffset))
        Else
            myPgs.Polygons(1).Expand(Math.Abs(inOffset))
        End If
    End Sub

    Public Overrides Sub WriteToXML(ByRef inFile As Common.cXMLFile, ByVal inTabs As Integer)
        Dim pg As cPolygon2D = myPgs.Item(1)
        Dim nPts As Integer = pg.Points.Count
        ' A polygon without points writes nothing at all.
        If nPts > 0 Then
            With inFile
                .WriteNodeStart(XMLTag, inTabs)
                .WriteValueLine("Caption", Caption, inTabs + 1)

                For pI As Integer = 1 To nPts
                    .WriteAttributeLine("Point2D", inTabs + 1, "X", Common.xApp.DblToStr(pg.Points.Item(pI).X), "Y", Common.xApp.DblToStr(pg.Points.Item(pI).Y))
                Next
                ' ZOrder and DispTag are written only when they differ from their defaults.
                If ZOrder <> 0 Then .WriteValueLine("ZOrder", ZOrder, inTabs + 1)
                If DisplayTag <> "" Then .WriteValueLine("DispTag", DisplayTag, inTabs + 1)
                If myPointPattern.Alive Then myPointPattern.WriteToXML(inFile, inTabs + 1, "PointPattern")
                DrawProperties.WriteToXML(inFile, inTabs + 1)
                .WriteNodeEnd(XMLTag, inTabs)

            End With

        End If

    End Sub

    Public Function InsertPoint(inPt As sPoint2D) As Boolean Implements Common.IPointPattern.InsertPoint

        ' Count - 1 is the number of segments between consecutive stored points; a closing edge
        ' exists only if the last point repeats the first.
        Dim numPts As Integer = myPgs(1).Points.Count - 1
        Dim At1 As cLine2D
        Dim myDist As Double
        Dim didInsert As Boolean = False
        ' Inserts at the first segment within pick tolerance, passing its start index; e.g. with
        ' four points, a click near the segment from point 2 to point 3 passes 2. Handles are then
        ' rebuilt for the new count.
        For pI As Integer = 1 To numPts
            At1 = New cLine2D(myPgs(1).Points(pI), myPgs(1).Points(pI + 1))
            myDist = inPt.DistanceFromLine(At1)
            If myDist <= Common.xApp.App.Tol.MousePickModel Then
                myPgs.Polygons(1).Points.InsertPoint(inPt, pI)
                didInsert = True
                Exit For
            End If
        Next
        If didInsert Then
            Me.InitializeSizingHandles()
            Return True
        Else

            Return False
        End If

    End Function
    Public Function RemovePoint(inPt As sPoint2D) As Boolean Implements Common.IPointPattern.RemovePoint

        Dim didRemove As Boolean = False
        ' The last stored point is left out both as a candidate and in the count, so a square
        ' stored as five points gives 4 and can lose a point, while a triangle stored as four
        ' gives 3 and is refused.
        Dim numPts As Integer = myPgs(1).Points.Count - 1
        Dim myDist As Double
        If numPts > 3 Then
            For pI As Integer = 1 To numPts
                myDist = inPt.DistanceFromPoint(myPgs(1).Points(pI))
                If myDist <= Common.xApp.App.Tol.MousePickModel Then
                    myPgs.Polygons(1).Points.RemovePoint(pI)
                    didRemove = True
                    Exit For
                End If
            Next
            If didRemove Then
                Me.InitializeSizingHandles()
                Return True
            Else

                Return False
            End If
        Else

            Return False
        End If

    End Function
    ''' <summary>
    ''' this object has a fixed pt scale for display and printing.
    ''' the given scale is assigned as the dia scale of the point pattern.
    ''' </summary>
    ''' <param name="inScale"></param>
    Public Sub AssignPointScale(inScale As Double) Implements Common.IPointPattern.AssignPointScale
        ' Only stored on the pattern; it takes effect at the next GeneratePoints.
        myPointPattern.DiaScale = inScale
    End Sub

    Public Function GetPointsFromPointPattern() As cPoints2D Implements Common.IPointPattern.GetPointsFromPointPattern
        Return myPointPattern.GeneratePoints(Me.myPgs(1))
    End Function
End Class
''' <summary>
''' this object is intended to extend the basic polyline object.
''' the resulting polyline has a double border
''' </summary>
<ZENLELIX.ZENLELIXCommon.cClassID("f404b0cc-c485-47d9-ba1b-e910975a2cda")>
Public Class cGrEntPolyLineDouble
    Inherits cGrEntPolyLine

    ''' <summary>
    ''' Offset distances of the two border lines on either side of the centre line.
    ''' </summary>
    Private myWLeft As Double
    Private myWRight As Double

    ''' <summary>
    ''' Holds the two offset lines; only the point-and-width constructor creates it, yet
    ''' GenerateMesh, Draw2D and SelectAtPoint all use it.
    ''' </summary>
    Private myPLins As cPolyLines2D
    Private myShowCL As Boolean
    Public Sub New()
        Me.New(True)
    End Sub

    Public Sub New(ByVal DoInitialize As Boolean)
        If DoInitialize Then Initialize()
    End Sub

    Public Sub New(ByVal value As cGrEntPolyLineDouble)
        MyBase.New(value)
    End Sub
    Public Sub New(ByVal inPts As sPoint2D(), ByVal inWidL As Double, ByVal inWidR As Double)
        ' The base constructor stores the points first because GenerateMesh offsets myPL.
        MyBase.New(inPts)
        Initialize()
        myWLeft = inWidL
        myWRight = inWidR
        myPLins = New cPolyLines2D(2)
        GenerateMesh()

    End Sub
    Public Sub Initialize()
        ClassCode = "Polyline"
        ClassName = "GrEntPolyLineDouble"
        IDName = Common.xApp.GenerateUniqueObjectID(Me)
        XMLTag = "Polyline2D"
    End Sub
    Public Overrides Function Clone() As ZENLELIX.ZENLELIXCommon.cModelBase
        Dim temp As New cGrEntPolyLineDouble(Me)
        Return temp
    End Function
    Private Function GenerateMesh() As Boolean
        myPLins.PLines(1) = myPL.GetOffsetPLine(myWLeft)
        ' The right border uses the negated width so it lies on the opposite side from the left
        ' one.
        myPLins.PLines(2) = myPL.GetOffsetPLine(-myWRight)

    End Function
    Public Overrides Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As ZENLELIX.LorvoLix.Gr2D.cGraphicViewerGDI)
        ' myShowCL is cleared after one draw, so unless the entity is selected the centre line
        ' appears only on the next draw.
        If myShowCL Or Selected Then
            MyBase.Draw2D(inPaper, inViewer)
            myShowCL = False
        End If
        If Selected Then
            myPLins.SetDrawProps(SelectedDrawProps)
        Else
            myPLins.SetDrawProps(DrawProperties)
        End If
        myPLins.Draw2D(inPaper, inViewer)
    End Sub

    ''' <summary>
    ''' Handles win first; the centre line is tested only while myShowCL is set, and the offset
    ''' lines are tried in order until one hits.
    ''' </summary>
    Public Overrides Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean

        If SizingHandles(0).Visible Then
            SizingHandles.SelectAtPoint(inX, inY)
        End If
        If Not SizingHandles.SelectedHandle Is Nothing Then
            Selected = True
            Return True
        Else
            Dim selPg As Boolean = False
            If myShowCL Then selPg = MyBase.SelectAtPoint(inX, inY)
            Dim selOffs As Boolean = False
            For i As Integer = 1 To myPLins.Count
                selOffs = myPLins(i).SelectAtPoint(inX, inY)
                If selOffs Then Exit For
            Next
            If selPg Or selOffs Then
                Selected = True
                Return True
            Else

            End If

        End If

    End Function

    Public Overrides Sub OnMouseMove(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
        MyBase.OnMouseMove(inArgs, inDrawMode)
        ' Runs after the base has moved points or handles, so the borders follow the edited centre
        ' line.
        GenerateMesh()

    End Sub
End Class
''' <summary>
''' this object is intended to extend the basic polyline object.
''' the resulting polyline can be "fillet-ed" with arcs
''' </summary>
<ZENLELIX.ZENLELIXCommon.cClassID("574001ac-ac3c-4bf0-beb2-a6966013086a")>
Public Class cGrEntPolyLineFillets
    Inherits cGrEntPolyLine


    ''' <summary>
    ''' Output line with rounded corners, rebuilt from myPL each time GenerateMesh runs.
    ''' </summary>
    Private myGenPL As cPolyLine2D

    Public Sub New()
        Me.New(True)
    End Sub

    Public Sub New(ByVal DoInitialize As Boolean)
        If DoInitialize Then Initialize()
    End Sub

    Public Sub New(ByVal value As cGrEntPolyLineFillets)
        MyBase.New(value)
    End Sub
    Public Sub New(ByVal inPts As sPoint2D())
        MyBase.New(inPts)
        Initialize()
        GenerateMesh()
    End Sub
    Public Sub Initialize()
        ClassCode = "Polyline"
        ClassName = "GrEntPolyLineFillets"
        IDName = Common.xApp.GenerateUniqueObjectID(Me)
        XMLTag = "Polyline2DFillets"
    End Sub
    Public Overrides Function Clone() As ZENLELIX.ZENLELIXCommon.cModelBase
        Dim temp As New cGrEntPolyLineFillets(Me)
        Return temp
    End Function
    Public Overrides Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI)
        GenerateMesh()
        myGenPL.Draw2D(inPaper, inViewer)
    End Sub
    ''' <summary>
    ''' End points are copied unchanged; each interior point's Dia serves as its fillet radius. With
    ''' two or fewer points the output stays empty and nothing is drawn.
    ''' </summary>
    Private Function GenerateMesh() As Boolean

        Dim numPts As Integer = myPL.Points.Count
        myGenPL = New cPolyLine2D(0)
        If numPts > 2 Then
            myGenPL.Points.Add(myPL.Points(1))
            For pI As Integer = 2 To numPts - 1
                Dim radV As Double = myPL.Points(pI).Dia
                Dim myPts As New cPoints2D()
                Dim At1 As New cLine2D(myPL.Points(pI - 1), myPL.Points(pI))
                Dim At2 As New cLine2D(myPL.Points(pI), myPL.Points(pI + 1))
                Dim ang As Double = At1.AngleDeg
                'set up plane of attack
                Dim x0, y0 As Double
                ' Moves the incoming segment's start to the origin and rotates by its angle; the
                ' arc points are later rotated by -ang and moved back by (x0, y0) into drawing
                ' coordinates.
                x0 = At1.Pt1.X : y0 = At1.Pt1.Y
                If radV > 0 Then
                    At1.Move(-x0, -y0) : At2.Move(-x0, -y0)
                    At1.Rotate(ang) : At2.Rotate(ang)
                    Dim sub0 As Double
                    Dim offVal As Double
                    ' In this frame the outgoing segment's angle measures the turn at the corner.
                    sub0 = At2.AngleDeg
                    Dim L1 As Double
                    Dim L2 As Double
                    L1 = At1.Length : L2 = At2.Length
                    Dim ang0 As Integer
                    ang0 = CInt(sub0)
                    ' Only turns of 10 to 170 degrees (rounded to whole degrees) get an arc; every
                    ' other turn leaves myPts empty and falls back to the plain corner below.
                    If ang0 >= 10 And ang0 <= 170 Then
                        Dim halfA As Double
                        halfA = sub0 / 2
                        ' Tangent length from the corner to where the arc touches each segment,
                        ' e.g. radius 2 at a 90 degree turn gives halfA 45 and offVal 2.
                        offVal = radV * Math.Tan(Common.xApp.DegToRad(halfA))
                        Dim cDiv As Double
                        cDiv = halfA
                        ' Picks the angular step in degrees from the half angle, e.g. halfA 45
                        ' hits the second branch first and gets 8.
                        If cDiv < 30 Then
                            cDiv = 5
                        ElseIf cDiv >= 30 And cDiv <= 45 Then
                            cDiv = 8
                        ElseIf cDiv >= 45 And cDiv <= 90 Then
                            cDiv = 10
                        ElseIf cDiv > 90 Then
                            cDiv = 15
                        End If

                        ' The arc is built only when both tangent points fit inside their
                        ' segments; otherwise the corner stays sharp.
                        If offVal < L1 And offVal < L2 Then
                            ' Centre at (L1 - offVal, radV) starting at 270 degrees, so the arc
                            ' begins at (L1 - offVal, 0); e.g. L1 10, radius 2, 90 degree turn
                            ' gives centre (8, 2) and sweep 270 to 315.
                            myPts = MakeArc(L1 - offVal, radV, radV, 270, 270 + halfA, cDiv)
                            myPts.Rotate(-ang)
                            myPts.Move(x0, y0)
                        Else
                        End If
                    ElseIf ang0 >= 190 And ang0 <= 350 Then
                    Else

                    End If
                Else
                    ' A zero or negative radius keeps the corner point as it is.
                    myPts = New cPoints2D(1)
                    myPts(1) = myPL.Points(pI)

                End If

                ' Corners that produce no points keep the corner as a single point.
                If myPts.Count > 0 Then
                    myGenPL.Points.Add(myPts)
                Else
                    myGenPL.Points.Add(myPL.Points(pI))
                End If


            Next
            myGenPL.Points.Add(myPL.Points(numPts))
        End If

    End Function
    Public Overrides Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean

    End Function
    Public Overrides Function SelectInRectangle(inX1 As Double, inY1 As Double, inX2 As Double, inY2 As Double) As Boolean

    End Function
    ''' <summary>
    ''' Divides the sweep into CInt(sweep / inDT) equal steps, at least 3, and emits points from
    ''' inT1 up to one step short of inT2; e.g. 270 to 315 with step 8 gives 6 points at 7.5 degree
    ''' spacing, the last at 307.5.
    ''' </summary>
    Private Function MakeArc(ByVal inX0 As Double, ByVal inY0 As Double, ByVal inR As Double, ByVal inT1 As Double, ByVal inT2 As Double, ByVal inDT As Double) As cPoints2D
        Dim numPts As Integer = CInt((inT2 - inT1) / inDT)
        If numPts < 3 Then numPts = 3
        Dim myT2 As Double = (inT2 - inT1) / numPts
        Dim myRetPts As New cPoints2D(numPts)

        For pI As Integer = 1 To numPts
            Dim myT1 As Double = inT1 + (pI - 1) * myT2
            myT1 = Common.xApp.DegToRad(myT1)
            Dim myX0 As Double = inX0 + Math.Cos(myT1) * inR
            Dim myY0 As Double = inY0 + Math.Sin(myT1) * inR
            myRetPts(pI) = New sPoint2D(myX0, myY0)
        Next

        Return myRetPts
    End Function
End Class
End Namespace
