' Defines two drawable 2D entities: a single straight line and a polyline. Each stores its
' geometry at index 1 of a mesh collection held by the cGraphicEntity base, reached through a
' protected accessor that creates the mesh when it is missing. Sizing handles mirror the line's
' end points or the polyline's vertices. Draw2D positions and shows them, SelectAtPoint picks one,
' and OnMouseMove either writes the dragged handle back into the geometry or moves the whole
' entity. WriteToXML writes the caption, the points, the optional fields and the draw properties
' under the entity's XMLTag.
Option Compare Text

Imports System.Drawing.Drawing2D
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.LorvoLix.Gr2D

Namespace Gr2D

  ''' <summary>
  ''' A single segment kept as myLines(1), with two circular sizing handles: handle 0 tracks Pt1 and
  ''' handle 1 tracks Pt2.
  ''' </summary>
  <cClassID("7a33e4e9-d89d-4ea8-9185-e918537e7a6b")> _
  Public Class cGrEntLine
    Inherits cGraphicEntity
    Implements IPointPattern

    ''' <summary>
    ''' Its Alive flag decides whether the pattern is written to XML. For a line,
    ''' GetPointsFromPointPattern ignores the pattern.
    ''' </summary>
    Protected myPointPattern As sPointPatternPolyline

#Region "Constructors"
    Sub New()
      MyClass.New(True)
    End Sub
    ''' <summary>
    ''' Passing False skips Initialize, so ClassCode, XMLTag, IDName and the sizing handles stay
    ''' unset until the caller sets them.
    ''' </summary>
    Sub New(DoInitialize As Boolean)
      MyBase.New()

      If DoInitialize Then Initialize()

    End Sub
    ''' <summary>
    ''' The base copy constructor copies the shared entity state, and the point pattern is assigned
    ''' across here.
    ''' </summary>
    Sub New(value As cGrEntLine)
      MyBase.New(value)
      myPointPattern = value.myPointPattern
    End Sub
    ''' <summary>
    ''' The line is set through the myLin setter, which builds the mesh first, and only then does
    ''' Initialize run. The same order holds in the two constructors below.
    ''' </summary>
    Sub New(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double)
      MyBase.New()

      myLin = New cLine2D(X1, Y1, X2, Y2)

      Initialize()

    End Sub
    Sub New(inPt1 As sPoint2D, inPt2 As sPoint2D)
      MyBase.New()

      myLin = New cLine2D(inPt1, inPt2)

      Initialize()

    End Sub
    Sub New(inLin As cLine2D)
      MyBase.New()

      myLin = inLin

      Initialize()

    End Sub
    ''' <summary>
    ''' Each call draws a fresh unique ID from xApp and rebuilds the two handles, so calling it
    ''' again on a live entity changes its IDName.
    ''' </summary>
    Public Sub Initialize()
      MyBase.Initialize()

      ClassCode = "Line"
      ClassName = "GREntLine"
      XMLTag = "Line2D"
      IDName = xApp.GenerateUniqueObjectID(Me)

      InitializeSizingHandles()

    End Sub
    Public Overrides Function Clone() As cModelBase
      ' The copy constructor copies the base state, the line and the point pattern.
      Return New cGrEntLine(Me)
    End Function
#End Region

    ''' <summary>
    ''' The getter reads index 1, so the mesh must already hold a line.
    ''' </summary>
    Protected Property myLin() As cLine2D
      Get
        Return myLines(1)
      End Get
      Set(value As cLine2D)
        ' The mesh is created on first use (the constructors from points set the line before
        ' Initialize). An empty collection is replaced by one of size 1, so index 1 exists before it is
        ' assigned. Unlike the Line setter, this setter also marks the line Alive.
        If myLines Is Nothing Then InitializeMesh()
        If myLines.Count = 0 Then myLines = New cLines2D(1)
        myLines(1) = value
        myLines.Lines(1).Alive = True
      End Set
    End Property
    ''' <summary>
    ''' This setter only resizes an empty collection. It does not create the mesh when myLines is
    ''' Nothing.
    ''' </summary>
    Public Property Line() As cLine2D
      Get
        Return myLines(1)
      End Get
      Set(value As cLine2D)
        If myLines.Count = 0 Then myLines = New cLines2D(1)
        myLines(1) = value
      End Set
    End Property
    Public Overridable Property PointPattern() As sPointPatternPolyline Implements IPointPattern.PointPattern
      Get
        Return myPointPattern
      End Get
      Set(value As sPointPatternPolyline)
        myPointPattern = value
      End Set
    End Property
    ''' <summary>
    ''' Shadows the base property so the IPointPattern contract is met, and passes every read and
    ''' write to the base.
    ''' </summary>
    Public Overridable Shadows Property DrawProperties() As sDrawProperties Implements IPointPattern.DrawProperties
      Get
        Return MyBase.DrawProperties
      End Get
      Set(value As sDrawProperties)
        MyBase.DrawProperties = value
      End Set
    End Property
    Public Overridable Shadows Property Alive() As Boolean Implements IPointPattern.Alive
      Get
        Return MyBase.Alive
      End Get
      Set(value As Boolean)
        MyBase.Alive = value
      End Set
    End Property

    ''' <summary>
    ''' The base draws the line first. The handles and the direction arrow are added only while the
    ''' entity is both Selected and Sizeable. Otherwise the handles are hidden, which also turns off
    ''' handle hit-testing in SelectAtPoint.
    ''' </summary>
    Public Overrides Sub Draw2D(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI)

      Dim inLin As cLine2D = myLin
      MyBase.Draw2D(inPaper, inViewer)

      If Selected And Sizeable Then
        Dim myL As cLine2D = myLin
        SizingHandles(0).SetPosition(myL.Pt1.X, myL.Pt1.Y)
        SizingHandles(1).SetPosition(myL.Pt2.X, myL.Pt2.Y)
        myL = Nothing

        SizingHandles.SetVisible(True)
        SizingHandles.Draw2D(inPaper, inViewer)

        inLin.DrawDirectionArrow(inPaper, inViewer)
      Else
        SizingHandles.SetVisible(False)
      End If

      'Draw caption
      If ShowCaption Then inViewer.DrawTextAlongLine(inPaper:=inPaper, inText:=Caption, inTProps:=myTextProps, inLine:=inLin)

      ' The reference point is reset to the midpoint on every draw. For example, (0,0)-(4,2) gives
      ' myX0 = 2 and myY0 = 1.
      Dim x As cLine2D = myLin
      myX0 = (x.Pt1.X + x.Pt2.X) / 2
      myY0 = (x.Pt1.Y + x.Pt2.Y) / 2
      x = Nothing


    End Sub
    ''' <summary>
    ''' Both handles start at the origin. Draw2D moves them onto the end points before they are
    ''' shown.
    ''' </summary>
    Protected Overrides Sub InitializeSizingHandles()

      SizingHandles.Clear()
      SizingHandles.AddNew(0, 0, xApp.SizingHandleSize, BasicShapeTypes.Circle)
      SizingHandles.AddNew(0, 0, xApp.SizingHandleSize, BasicShapeTypes.Circle)

      SizingHandles.SetVisible(False)

    End Sub
    ''' <summary>
    ''' A selected handle drags its own end point to the mouse position. If both handles are
    ''' selected, both end points land on the same spot. When no handle moved, a selected line moves
    ''' as a whole.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
      Dim myL As cLine2D = myLin
      Dim didMove As Boolean = False

      If SizingHandles(0).Selected Then
        SizingHandles(0).SetPosition(inArgs.X, inArgs.Y)
        myL.Pt1.X = inArgs.X
        myL.Pt1.Y = inArgs.Y
        didMove = True
      End If
      If SizingHandles(1).Selected Then
        SizingHandles(1).SetPosition(inArgs.X, inArgs.Y)
        myL.Pt2.X = inArgs.X
        myL.Pt2.Y = inArgs.Y
        didMove = True
      End If

      ' Writing back through the setter also marks the line Alive.
      myLin = myL

      If Selected And Not didMove Then
        Dim X0 As Double = myL.Pt1.X
        Dim Y0 As Double = myL.Pt1.Y
        ' Pt1 is passed as the reference coordinate for DeltaX and DeltaY. The z offset is always
        ' 0.
        MyBase.Move(inArgs.DeltaX(X0), inArgs.DeltaY(Y0), 0)
      End If

    End Sub
    ''' <summary>
    ''' The end points, one x, y pair per sizing handle: Pt1 then Pt2.
    ''' </summary>
    Public Overrides Function GetSizeParameters() As List(Of Object)
      ' The order is Pt1.X, Pt1.Y, Pt2.X, Pt2.Y. SetSizeParameters reads back the same order.
      Return New List(Of Object) From {myLin.Pt1.X, myLin.Pt1.Y, myLin.Pt2.X, myLin.Pt2.Y}
    End Function
    Public Overrides Function SetSizeParameters(inObjects As List(Of Object)) As Boolean
      ' A Nothing list or one with fewer than four entries leaves the line unchanged and returns
      ' False. Entries beyond the fourth are ignored.
      If inObjects Is Nothing OrElse inObjects.Count < 4 Then Return False
      myLin = New cLine2D(CDbl(inObjects(0)), CDbl(inObjects(1)), CDbl(inObjects(2)), CDbl(inObjects(3)))
      Return True
    End Function
    ''' <summary>
    ''' Handles are tested only while visible, that is, after a selected draw. A handle hit wins
    ''' over a hit on the line body. If neither is hit, the function falls through and returns
    ''' False.
    ''' </summary>
    Public Overrides Function SelectAtPoint(inX As Double, inY As Double) As Boolean

      If SizingHandles.IsAnyVisible() Then SizingHandles.SelectAtPoint(inX, inY)

      If SizingHandles.IsAnySelected Then
        Selected = True
        Return True
      ElseIf MyBase.SelectAtPoint(inX, inY) Then
        Selected = True
        Return True
      Else

      End If

    End Function
    ''' <summary>
    ''' The line is replaced by the two given points. LockAspect plays no part.
    ''' </summary>
    Public Overrides Sub SizeByRefLine(inX1 As Double, inY1 As Double, inX2 As Double, inY2 As Double, Optional LockAspect As Boolean = True)
      Dim inLin As New cLine2D
      With inLin
        .Pt1.X = inX1
        .Pt1.Y = inY1
        .Pt2.X = inX2
        .Pt2.Y = inY2
      End With
      myLin = inLin
    End Sub
    ''' <summary>
    ''' Stretches the line to span the rectangle while keeping its direction. For example, line
    ''' (5,0)-(1,3) in a rectangle with X1=10, X2=20, Y1=0 and Y2=8 becomes (20,0)-(10,8). Equal
    ''' coordinates take the Else branch.
    ''' </summary>
    Public Overrides Sub FitInRectangle(inRect As cRectangle2D, Optional KeepAspectRatio As Boolean = True)

      Dim inLin As cLine2D = myLin
      With inRect

        If inLin.Pt1.X < inLin.Pt2.X Then
          inLin.Pt1.X = .X1
          inLin.Pt2.X = .GetX2
        Else
          inLin.Pt2.X = .X1
          inLin.Pt1.X = .GetX2
        End If

        If inLin.Pt1.Y < inLin.Pt2.Y Then
          inLin.Pt1.Y = .Y1
          inLin.Pt2.Y = .GetY2
        Else
          inLin.Pt2.Y = .Y1
          inLin.Pt1.Y = .GetY2
        End If

      End With

      myLin = inLin

    End Sub

    ''' <summary>
    ''' The line is replaced by the offset copy that GetOffsetLine returns.
    ''' </summary>
    Public Overrides Sub Offset(inOffset As Double)

      myLin = myLin.GetOffsetLine(inOffset)

    End Sub
    ''' <summary>
    ''' The side of the line that inPt lies on sets the sign: Right gives +|inOffset| and Left gives
    ''' -|inOffset|, so the sign the caller passes does not matter. Any other status leaves the line
    ''' unchanged.
    ''' </summary>
    Public Overrides Sub Offset(inOffset As Double, inPt As sPoint2D)

      Select Case myLin.CheckPointStatus(inPt)
        Case PointLineChecks.Right : myLin = myLin.GetOffsetLine(Math.Abs(inOffset))
        Case PointLineChecks.Left : myLin = myLin.GetOffsetLine(-Math.Abs(inOffset))
      End Select

    End Sub
    ''' <summary>
    ''' The line is reversed in place, then reassigned through myLin so that it is also marked
    ''' Alive.
    ''' </summary>
    Public Overrides Sub ReverseDirection()

      myLines.Lines(1).Reverse()
      myLin = myLines(1)

    End Sub

    Public Overrides Function GetLines() As cLines2D
      Return myLines

    End Function

    Public Overrides Function UpdateEditorGrid() As FunctionResponse

    End Function
    ''' <summary>
    ''' Optional elements are written only when they differ from their defaults: a non-empty
    ''' LevelID, a non-zero ZOrder, a non-empty DisplayTag and an Alive point pattern.
    ''' </summary>
    Public Overrides Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)

      With inFile

        .WriteNodeStart(XMLTag, inTabs)

        'Write out line data
        .WriteValueLine("Caption", Caption, inTabs + 1)
        .WriteAttributeLine("Pt1", inTabs + 1, "X", myLin.Pt1.X.ToString, "Y", myLin.Pt1.Y.ToString)
        .WriteAttributeLine("Pt2", inTabs + 1, "X", myLin.Pt2.X.ToString, "Y", myLin.Pt2.Y.ToString)

        'Write level id
        If LevelID <> "" Then .WriteValueLine("LevelID", LevelID, inTabs + 1)
        If ZOrder <> 0 Then .WriteValueLine("ZOrder", ZOrder, inTabs + 1)
        If DisplayTag <> "" Then .WriteValueLine("DispTag", DisplayTag, inTabs + 1)
        If myPointPattern.Alive Then myPointPattern.WriteToXML(inFile, inTabs + 1, "PointPattern")

        'Draw Props
        Dim myProps As sDrawProperties = MyBase.DrawProperties
        myProps.WriteToXML(inFile, inTabs + 1)

        .WriteNodeEnd(XMLTag, inTabs)

      End With

    End Sub

    Public Overridable Sub AssignPointScale(ByVal inScale As Double) Implements IPointPattern.AssignPointScale
      myPointPattern.DiaScale = inScale
    End Sub

    ''' <summary>
    ''' A line returns an empty point collection whatever its pattern holds.
    ''' </summary>
    Public Overridable Function GetPointsFromPointPattern() As cPoints2D Implements IPointPattern.GetPointsFromPointPattern
      Return New cPoints2D(0)
    End Function

    ''' <summary>
    ''' This does nothing and returns False.
    ''' </summary>
    Public Overridable Function InsertPoint(inPt As sPoint2D) As Boolean Implements IPointPattern.InsertPoint

    End Function

    ''' <summary>
    ''' This does nothing and returns False.
    ''' </summary>
    Public Overridable Function RemovePoint(inPt As sPoint2D) As Boolean Implements IPointPattern.RemovePoint

    End Function

  End Class

  ''' <summary>
  ''' A polyline kept as myPLs(1), with one sizing handle per vertex. A hidden rectangle entity
  ''' serves as a dashed bounding frame when the polyline is selected without ShowNodes, and
  ''' dragging that frame rescales the polyline.
  ''' </summary>
  <cClassID("bf3a3704-fa02-482c-956c-ebeac11dec05")> _
  Public Class cGrEntPolyLine
    Inherits cGraphicEntity
    Implements IPointPattern

#Region "Declarations"

    ''' <summary>
    ''' Created by Initialize with dashed BlueViolet selected-draw properties. Draw2D sets it
    ''' visible again only when it is shown as the frame.
    ''' </summary>
    Private myRect As cGrEntRectangle
    Protected myPointPattern As sPointPatternPolyline

#End Region
#Region "Constructors"
    Sub New()
      MyClass.New(True)
    End Sub
    Sub New(DoInitialize As Boolean)
      MyBase.New()

      If DoInitialize Then Initialize()

    End Sub
    Sub New(value As cGrEntPolyLine)
      MyBase.New(value)
    End Sub
    ''' <summary>
    ''' The input points are copied into a cPoints2D and their duplicates are removed before the
    ''' polyline is built. The centroid becomes the reference point before Initialize runs.
    ''' </summary>
    Sub New(inPts As sPoint2D())
      MyBase.New()

      Dim myCPt As New cPoints2D
      With myCPt
        .Points = inPts
        .RemoveDuplicates()
      End With

      myPL = New cPolyLine2D(myCPt.Points)
      myX0 = myPL.Centroid.X
      myY0 = myPL.Centroid.Y

      Initialize()

    End Sub
    Sub New(inPL As cPolyLine2D)
      MyBase.New()

      myPL = inPL
      myX0 = myPL.Centroid.X
      myY0 = myPL.Centroid.Y

      Initialize()

    End Sub
    Public Sub Initialize()

      myRect = New cGrEntRectangle(0, 0)
      myRect.Visible = False

      Dim myProps = New sDrawProperties(System.Drawing.Color.BlueViolet, 1)
      myProps.LineStyle = Drawing2D.DashStyle.Dash
      myRect.SelectedDrawProps = myProps

      ClassCode = "Polyline"
      ClassName = "GrEntPolyLine"
      IDName = xApp.GenerateUniqueObjectID(Me)
      XMLTag = "Polyline2D"

      ' Handles are built only when the mesh already holds a polyline. Otherwise they wait until
      ' PLine is set.
      If myPLs.Count > 0 Then InitializeSizingHandles()

    End Sub
    ''' <summary>
    ''' Starts from an empty polyline entity and lets xApp.CloneObject copy the state across.
    ''' </summary>
    Public Overrides Function Clone() As cModelBase
      Dim inPLine As cBaseObject = New cGrEntPolyLine()
      xApp.CloneObject(Me, inPLine)
      Return inPLine
    End Function

#End Region
#Region "Properties"

    ''' <summary>
    ''' Unlike the protected myPL setter, this one rebuilds the handles, so their count matches the
    ''' new vertex count.
    ''' </summary>
    Public Property PLine() As cPolyLine2D
      Get
        Return myPL
      End Get
      Set(value As cPolyLine2D)
        myPL = value
        InitializeSizingHandles()
      End Set
    End Property
    Protected Property myPL() As cPolyLine2D
      Get
        Return myPLs(1)
      End Get
      Set(value As cPolyLine2D)
        If myPLs Is Nothing Then InitializeMesh()
        If myPLs.Count = 0 Then myPLs = New cPolyLines2D(1)
        myPLs(1) = value
      End Set
    End Property
    ''' <summary>
    ''' Each read recomputes the bounds from the vertices, starting from sBounds2D(0), and stores
    ''' them in the base as well.
    ''' </summary>
    Public Overrides Property ProjectedBounds() As sBounds2D
      Get
        Dim inBounds As New sBounds2D(0)
        myPL.UpdateBounds(inBounds)
        MyBase.ProjectedBounds = inBounds
        Return inBounds
      End Get
      Set(value As sBounds2D)
        MyBase.ProjectedBounds = value

      End Set
    End Property
    Public Property PointPattern() As sPointPatternPolyline Implements IPointPattern.PointPattern
      Get
        Return myPointPattern
      End Get
      Set(value As sPointPatternPolyline)
        myPointPattern = value
      End Set
    End Property
    Public Shadows Property DrawProperties() As sDrawProperties Implements IPointPattern.DrawProperties
      Get
        Return MyBase.DrawProperties
      End Get
      Set(value As sDrawProperties)
        MyBase.DrawProperties = value
      End Set
    End Property
    Public Shadows Property Alive() As Boolean Implements IPointPattern.Alive
      Get
        Return MyBase.Alive
      End Get
      Set(value As Boolean)
        MyBase.Alive = value
      End Set
    End Property

#End Region
#Region "Drawing / Selection"

    ''' <summary>
    ''' Handle x-1 belongs to vertex x, because the handles are 0-based and the points are 1-based.
    ''' </summary>
    Protected Overrides Sub InitializeSizingHandles()

      SizingHandles.Clear()

      For x = 1 To myPL.Points.Count
        SizingHandles.AddNew(0, 0, xApp.SizingHandleSize, Common.BasicShapeTypes.Circle)
      Next

      SizingHandles.SetVisible(False)

    End Sub
    ''' <summary>
    ''' Ghost mode draws only in light gray, with no handles, frame or point pattern. DrawProps is
    ''' set on the polyline object itself, so the props last used stay on it after the draw.
    ''' </summary>
    Public Overrides Sub Draw2D(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI)
      Dim myPL As cPolyLine2D = Me.myPL
      ' The frame is hidden at the start of each draw. SelectAtPoint and OnMouseMove therefore see
      ' it visible only if the latest draw showed it.
      myRect.Visible = False

      If Ghost Then
        Dim myProps As New sDrawProperties(System.Drawing.Color.LightGray, 1, System.Drawing.Color.LightGray, True, False)
        myPL.DrawProps = myProps
        myPL.Draw2D(inPaper, inViewer)
      Else

        If Selected Then

          'Set polyline drawing props
          myPL.DrawProps = SelectedDrawProps
          myPL.Draw2D(inPaper, inViewer)

          If ShowNodes Then
            For x As Integer = 1 To myPL.Points.Count
              SizingHandles(x - 1).SetPosition(myPL.Points(x).X, myPL.Points(x).Y)
              SizingHandles(x - 1).Visible = True
            Next
            SizingHandles.Draw2D(inPaper, inViewer)
          Else
            Dim inBoundsa As sBounds2D = Me.ProjectedBounds
            With myRect
              .FromBounds2D(inBoundsa)
              .Selected = True
              .Visible = True
              .Filled = False
              .LineStyle = DashStyle.Dash
              .Draw2D(inPaper, inViewer)
            End With
          End If

          myPL.DrawDirectionArrow(inPaper, inViewer)

        Else
          myPL.DrawProps = DrawProperties
          myPL.Draw2D(inPaper, inViewer)
          myRect.Selected = False

        End If

        ' Pattern points are generated from the current vertices on every draw and are not kept.
        If myPointPattern.Alive Then
          Dim pPts = myPointPattern.GeneratePoints(myPL)
          pPts.Draw2D(inPaper, inViewer)
        End If

      End If

    End Sub
    ''' <summary>
    ''' Scales the bounds about their midpoint and then centres them on the rectangle. For example,
    ''' bounds 10x5 with midpoint (5,2.5) and a 20x5 rectangle centred at (50,50) give xScale 2 and
    ''' yScale 1: the polyline moves to the origin, is scaled, then moves to (50,50). When both
    ''' scales equal 1, it is only translated.
    ''' </summary>
    Public Overrides Sub FitInRectangle(inRect As cRectangle2D, Optional LockAspect As Boolean = True)

      Dim inBounds As sBounds2D = ProjectedBounds
      Dim xScale As Double, yScale As Double

      If inBounds.Width > 0 Then xScale = inRect.Width / inBounds.Width
      If inBounds.Height > 0 Then yScale = inRect.Height / inBounds.Height

      Dim MidX = inRect.GetMidX
      Dim MidY = inRect.GetMidY
      Dim myPL As cPolyLine2D = Me.myPL

      If Not IsEqual(xScale, 1) Or Not IsEqual(yScale, 1) Then
        myPL.Move(-inBounds.MidX, -inBounds.MidY)
        myPL.Scale(xScale, yScale)
        myPL.Move(MidX, MidY)
      Else : myPL.Move(MidX - inBounds.MidX, MidY - inBounds.MidY)
      End If

    End Sub
    ''' <summary>
    ''' Hit-testing runs in this order: the frame, then the vertex handles, then the polyline body.
    ''' With no hit, the function returns False.
    ''' </summary>
    Public Overrides Function SelectAtPoint(inX As Double, inY As Double) As Boolean

      'Check the rect first
      If myRect.Visible Then
        If myRect.SelectAtPoint(inX, inY) Then
          Selected = True
          SelectAtPoint = True
          Exit Function
        End If
      End If

      If SizingHandles.IsAnyVisible() Then SizingHandles.SelectAtPoint(inX, inY)

      If SizingHandles.SelectedHandle IsNot Nothing Then
        Selected = True
        Return True
      ElseIf myPL.SelectAtPoint(inX, inY) Then
        Selected = True
        SelectAtPoint = True
      Else

      End If

    End Function
    ''' <summary>
    ''' Selects only when the whole bounding box lies inside the box, so a partial overlap does not
    ''' select. The comparisons assume inX1 &lt;= inX2 and inY1 &lt;= inY2.
    ''' </summary>
    Public Overrides Function SelectInRectangle(inX1 As Double, inY1 As Double, inX2 As Double, inY2 As Double) As Boolean

      Dim inBounds As New sBounds2D(0)
      myPL.UpdateBounds(inBounds)

      With inBounds
        If .MinX >= inX1 And .MaxX <= inX2 Then
          If .MinY >= inY1 And .MaxY <= inY2 Then
            Selected = True
            SelectInRectangle = True
          Else
          End If
        Else
        End If
      End With

    End Function
    Public Overrides Sub OnMouseMove(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)

      ' While the frame is shown, the frame takes the mouse move and the polyline is refitted to
      ' it without locking the aspect.
      If myRect.Visible Then
        myRect.OnMouseMove(inArgs, inDrawMode)
        Me.FitInRectangle(myRect.ToRectangle2D, False)

      Else

        Dim movedHandle As Integer
        Dim didMove As Boolean = False

        ' Only the first selected handle is moved, because Exit For stops the search. movedHandle
        ' is the 1-based index of its vertex.
        For x As Integer = 0 To SizingHandles.Count - 1
          If SizingHandles(x).Selected Then
            SizingHandles(x).SetPosition(inArgs.X, inArgs.Y)
            didMove = True : movedHandle = x + 1
            Exit For
          End If
        Next

        If didMove Then
          ' The vertex takes the handle's new X0 and Y0, so the handle and the vertex stay
          ' together.
          myPL.Points.Points(movedHandle).X = Me.SizingHandles.Item(movedHandle - 1).X0
          myPL.Points.Points(movedHandle).Y = Me.SizingHandles.Item(movedHandle - 1).Y0
        End If
        If Selected And Not didMove Then myPL.Move(inArgs.DeltaX, inArgs.DeltaY)

      End If

    End Sub

    ''' <summary>
    ''' Reversed in place. The vertex count stays the same, so the handle list still fits.
    ''' </summary>
    Public Overrides Sub ReverseDirection()
      myPLs.PLines(1).Reverse()
    End Sub
    ''' <summary>
    ''' The polyline is replaced by the copy that GetOffsetPLine returns.
    ''' </summary>
    Public Overrides Sub Offset(ByVal inOffset As Double)
      myPL = myPL.GetOffsetPLine(inOffset)
    End Sub
    ''' <summary>
    ''' Finds the segment nearest to inPt, keeping the first one on a tie, and uses the side of that
    ''' segment to choose the offset sign. Segments 10^6 or more away are never chosen, and then
    ''' nothing changes.
    ''' </summary>
    Public Overrides Sub Offset(inOffset As Double, inPt As sPoint2D)

      Dim myLines = myPL.GetLines

      Dim inDist = 10 ^ 6
      Dim myCnt = 0

      For x = 1 To myLines.Count
        Dim myDist = inPt.DistanceFromLine(myLines(x))
        If myDist < inDist Then inDist = myDist : myCnt = x
      Next

      If myCnt > 0 Then

        Select Case myLines(myCnt).CheckPointStatus(inPt)
          Case PointLineChecks.Right : myPL = myPL.GetOffsetPLine(Math.Abs(inOffset))
          Case PointLineChecks.Left : myPL = myPL.GetOffsetPLine(-Math.Abs(inOffset))
        End Select

      End If


    End Sub

#End Region
#Region "Input / Output"

    ''' <summary>
    ''' Nothing is written for a polyline with no vertices. Each vertex becomes its own Point2D
    ''' element, formatted by xApp.DblToStr.
    ''' </summary>
    Public Overrides Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)

      Dim myCnt = myPL.Points.Count

      If myCnt > 0 Then

        With inFile

          .WriteNodeStart(XMLTag, inTabs)

          'Write out Points
          .WriteValueLine("Caption", Caption, inTabs + 1)
          For x As Integer = 1 To myCnt
            .WriteAttributeLine("Point2D", inTabs + 1, "X", xApp.DblToStr(myPL.Points(x).X), _
                                  "Y", xApp.DblToStr(myPL.Points(x).Y))
          Next

          If ZOrder <> 0 Then .WriteValueLine("ZOrder", ZOrder, inTabs + 1)
          If DisplayTag <> "" Then .WriteValueLine("DispTag", DisplayTag, inTabs + 1)
          If myPointPattern.Alive Then myPointPattern.WriteToXML(inFile, inTabs + 1, "PointPattern")

          'Draw Props
          Dim myProps As sDrawProperties = MyBase.DrawProperties
          myProps.WriteToXML(inFile, inTabs + 1)

          .WriteNodeEnd(XMLTag, inTabs)

        End With

      End If

    End Sub

#End Region

    ''' <summary>
    ''' Each segment becomes a separate new cGrEntLine, added with an empty key and carrying its own
    ''' unique ID. The polyline itself is not changed.
    ''' </summary>
    Public Function ConvertToLines() As cGraphicEntities

      Dim inLin As cGrEntLine
      Dim myLines = myPL.GetLines()
      Dim inCnt = myLines.Count

      Dim myLinear = New cGraphicEntities

      For x = 1 To inCnt
        inLin = New cGrEntLine(myLines(x).Pt1.X, myLines(x).Pt1.Y, myLines(x).Pt2.X, myLines(x).Pt2.Y)
        myLinear.Add(inLin, "")
      Next

      Return myLinear

    End Function

    Public Sub AssignPointScale(inScale As Double) Implements IPointPattern.AssignPointScale

      myPointPattern.DiaScale = inScale

    End Sub
    ''' <summary>
    ''' The pattern places its points along the current polyline.
    ''' </summary>
    Public Function GetPointsFromPointPattern() As cPoints2D Implements IPointPattern.GetPointsFromPointPattern

      Return myPointPattern.GeneratePoints(myPL)

    End Function
    ''' <summary>
    ''' Segment x runs from vertex x to vertex x+1. The first segment within the MousePickModel
    ''' tolerance of inPt receives the new point at index x. After a hit the handles are rebuilt to
    ''' the new count and True is returned. With no hit, the function returns False.
    ''' </summary>
    Public Function InsertPoint(inPt As sPoint2D) As Boolean Implements IPointPattern.InsertPoint

      Dim inCnt = myPL.Points.Count - 1 '1 less so line always has a next
      Dim inLine As cLine2D
      Dim inDist As Double
      Dim gotHit As Boolean = False

      For x As Integer = 1 To inCnt

        inLine = New cLine2D(myPL.Points(x), myPL.Points(x + 1))
        inDist = inPt.DistanceFromLine(inLine)

        If inDist <= xApp.App.Tol.MousePickModel Then
          myPLs.PLines(1).Points.InsertPoint(inPt, x)
          gotHit = True
          Exit For
        End If

      Next

      If gotHit Then InitializeSizingHandles() : Return True

    End Function
    ''' <summary>
    ''' Removal is allowed only when the polyline has at least four vertices. For example, 4 points
    ''' give inCnt 3 &gt; 2 and removal can proceed, but 3 points give inCnt 2 and nothing is
    ''' removed. The first vertex within tolerance is removed, and the handles are rebuilt.
    ''' </summary>
    Public Function RemovePoint(inPt As sPoint2D) As Boolean Implements IPointPattern.RemovePoint

      Dim inCnt = myPL.Points.Count - 1 '1 less so line always has a next
      Dim gotHit As Boolean = False

      If inCnt > 2 Then

        Dim inDist As Double

        For x As Integer = 1 To myPL.Points.Count

          inDist = inPt.DistanceFromPoint(myPL.Points(x))

          If inDist <= xApp.App.Tol.MousePickModel Then
            myPLs.PLines(1).Points.RemovePoint(x)
            gotHit = True
            Exit For
          End If

        Next

        If gotHit Then InitializeSizingHandles() : Return True

      End If

    End Function

  End Class

End Namespace
