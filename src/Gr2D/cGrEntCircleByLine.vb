' Defines three 2D graphic entities that draw themselves through a GDI viewer, answer point and
' rectangle hit tests, supply snap geometry and write themselves to XML. cGrEntCircleByLine treats
' its inherited reference line as a radius: the first point is the centre and the line length is
' the radius, drawn either as an ellipse or as a regular polygon with myNSides sides inscribed in
' that circle. cGrEntCurveGeneral and cGrEntCurveBezier4 keep their control points in the
' inherited polyline myPL, hand them to the viewer's DrawCurve, and rebuild the curve as a
' flattened GDI path when a point hit test is needed. Draw2D holds state that other methods read:
' the circle's myR is refreshed there, and the Bezier entity's device conversions use the viewer
' cached there, so a draw has to come before hit tests or polygon generation on them.
Option Compare Text

Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
''' <summary>
''' Registers the nested PropertyNameSorter as this type's component-model converter, so property
''' presentation for this entity goes through cPropertyNameSorterBase.
''' </summary>
<System.ComponentModel.TypeConverter(GetType(cGrEntCircleByLine.PropertyNameSorter))>
<cClassIDAttribute("454dd679-af5b-45b5-ac8f-9644dc1d7a80")>
Public Class cGrEntCircleByLine
    Inherits cGrEntLine

    ''' <summary>
    ''' Empty subclass whose only job is to give this entity its own sorter type for the
    ''' TypeConverter attribute above.
    ''' </summary>
    Public Class PropertyNameSorter
        Inherits cPropertyNameSorterBase
    End Class

    ''' <summary>
    ''' Each of the nested attribute classes forwards its text to its base and overrides MyType to
    ''' return cGrEntCircleByLine, which is how the base attribute learns which entity it belongs
    ''' to.
    ''' </summary>
    Public Class cDescriptionAttribute 'The constructor is passed the description string.
        Inherits cDescriptionAttributeBase
        Public Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub
        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cGrEntCircleByLine)
            End Get
        End Property
    End Class

    Public Class cCategoryAttribute 'The constructor is passed the description string.
        Inherits cCategoryAttributeBase
        Public Sub New(ByVal CategoryData As String)
            MyBase.New(CategoryData)
        End Sub
        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cGrEntCircleByLine)
            End Get
        End Property
    End Class

    Public Class cDisplayNameAttribute 'The constructor is passed the description string.
        Inherits cDisplayNameAttributeBase
        Public Sub New(ByVal DisplayText As String)
            MyBase.New(DisplayText)
        End Sub
        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cGrEntCircleByLine)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Passes the default field name and the show flag through, and RepeatFieldAtTableBreaks
    ''' defaults to False when omitted.
    ''' </summary>
    Public Class cUserTableAttribute
        Inherits ZENLELIXCommon.cUserTableAttributeBase
        Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub
        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cGrEntCircleByLine)
            End Get
        End Property
    End Class

    '********************************************************************************
    Private myShowLine As Boolean
    ''' <summary>
    ''' When True, drawing, hit testing, bounds and snap geometry all use a regular polygon of
    ''' myNSides sides inscribed in the circle instead of the circle itself.
    ''' </summary>
    Private myMakePolygon As Boolean
    Private myNSides As Integer
    ''' <summary>
    ''' Radius cache taken from the reference line length in Draw2D; SelectAtPoint, GetCircle,
    ''' GetPolygons and the snap methods read it, so they see the length as of the last draw.
    ''' </summary>
    Private myR As Double
    Private Const CategoryParameters As String = "Parameters\4"

    '*******************************************************************************
    '
    'Initialization and Cloning

    Public Sub New()
        ' The default constructor always initializes, which generates a new unique ID.
        Me.New(True)

    End Sub
    ''' <summary>
    ''' Passing False skips Initialize, so class codes, XML tag and ID are left to whoever fills the
    ''' object afterwards.
    ''' </summary>
    Public Sub New(ByVal DoInitialize As Boolean)
        If DoInitialize Then Initialize()

    End Sub

    Public Sub New(ByVal value As cGrEntCircleByLine)
        MyBase.New(value)
    End Sub

    Public Sub New(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double)
        MyBase.New(inX1, inY1, inX2, inY2)
        Initialize()
    End Sub
    ''' <summary>
    ''' The polygon flags are set before Initialize; Initialize only touches identity strings, so
    ''' they survive it.
    ''' </summary>
    Public Sub New(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double, ByVal inNSides As Integer)
        MyBase.New(inX1, inY1, inX2, inY2)
        myMakePolygon = True
        myNSides = inNSides
        Initialize()
    End Sub
    '
    'Initialization and Cloning
    '*******************************************************************************

    Public Sub Initialize()
        ' The base is initialized first so the identity strings set next replace whatever the base
        ' assigned; XMLTag is the node name WriteToXML writes.
        MyBase.Initialize()

        ClassCode = "Circle"
        ClassName = "GrEntCircleByLine"
        XMLTag = "CircleByLine"
        IDName = xApp.GenerateUniqueObjectID(Me)
    End Sub

    'must have this function in each derived class
    Public Overrides Function Clone() As cModelBase
        ' Clone builds a fully initialized blank entity and then lets xApp.CloneObject copy this
        ' object's state into it.
        Dim outVal As cBaseObject = New cGrEntCircleByLine()
        xApp.CloneObject(Me, outVal)
        Return outVal
    End Function

    'This entity card stores it's own x0, y0, and angle values and a Bound 2D
    'Any sub class has to keep these things fully updated up demand
    '
    'the base class graphic entity class does not have this problem
    'so this class should be inherited of some proxy class with these items defined
    Public Overrides Property Alive() As Boolean
        Get
            Return MyBase.Alive
        End Get
        Set(ByVal value As Boolean)
            MyBase.Alive = value
        End Set
    End Property
    ''' <summary>
    ''' The getter ignores any stored bounds and recomputes them from the reference line; the setter
    ''' only forwards to the base.
    ''' </summary>
    Public Overrides Property ProjectedBounds() As sBounds2D
        Get
            Dim rad As Double = Line.Length
            Dim outVal As New sBounds2D(0.0)


            Dim x0 As Double = Line.Pt1.X
            Dim y0 As Double = Line.Pt1.Y

            ' Polygon case builds the inscribed polygon at the origin, moves it to the centre and
            ' lets it grow outVal to its own extent, so the bounds hug the vertices rather than
            ' the full circle.
            If (myMakePolygon) Then
                Dim xcir As New cCircle2D(myR)
                Dim xpoly As cPolygon2D = New cPolygon2D(xcir, myNSides)
                xpoly.Move(x0, y0)
                xpoly.UpdateBounds(outVal)

            Else
                ' Circle case uses the live line length, e.g. Pt1 (2,3) and Pt2 (5,7) give rad 5
                ' and bounds (-3,-2) to (7,8).
                outVal = New sBounds2D(x0 - rad, y0 - rad, x0 + rad, y0 + rad)
            End If


            Return outVal
        End Get
        Set(ByVal value As sBounds2D)
            MyBase.ProjectedBounds = value
        End Set
    End Property

    'Property for accessing the pattern definition for the point pattern
    Public Overrides Property PointPattern() As sPointPatternPolyline
        Get
            ' Backed directly by the myPointPattern field, which Draw2D and AssignPointScale also
            ' use.
            Return myPointPattern
        End Get
        Set(ByVal value As sPointPatternPolyline)
            myPointPattern = value
        End Set
    End Property

    'this property allows access to the drawing properties of this object
    Public Overrides Property DrawProperties() As sDrawProperties
        Get
            Return MyBase.DrawProperties
        End Get
        Set(ByVal value As sDrawProperties)
            MyBase.DrawProperties = value
        End Set
    End Property

    '********************************************************************************
    'Drawing Routine
    Public Overrides Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI)
        ' The ellipse is described by its bounding square, converted corner by corner from
        ' projected to device coordinates.
        Dim x0, y0 As Double 'local to global coord
        Dim mypen As System.Drawing.Pen
        Dim bounds As New System.Drawing.RectangleF


        'ProjectedBounds
        myR = myLin.Length
        x0 = myLin.Pt1.X
        y0 = myLin.Pt1.Y

        ' Corners of the bounding square, e.g. centre (0,0) and myR 5 give (-5,-5) and (5,5)
        ' before device conversion.
        Dim x1 As Double = x0 - myR : Dim y1 As Double = y0 - myR
        Dim x2 As Double = x0 + myR : Dim y2 As Double = y0 + myR
        With inViewer
            bounds.X = .ProjectedToDeviceX(x1)
            bounds.Y = .ProjectedToDeviceY(y1)
            bounds.Width = .ProjectedToDeviceX(x2) - bounds.X
            bounds.Height = .ProjectedToDeviceY(y2) - bounds.Y
        End With

        'make the draw properties
        Dim tdrp As sDrawProperties = MyBase.DrawProperties
        ' This pen is disposed at the end of the method, and it is replaced once if the dashed
        ' circle is drawn.
        mypen = tdrp.GetPen


        ' Both are created up front so pgn exists for the point-pattern code below even when the
        ' polygon branch does not run.
        Dim cir As New cCircle2D(1.0)
        Dim pgn As New cPolygon2D()
        ' Polygon mode hands drawing to a temporary cPolygon2D that carries this entity's draw
        ' properties, so fill and outline rules come from the polygon.
        If (myMakePolygon) Then
            cir = New cCircle2D(myR)
            pgn = New cPolygon2D(cir, myNSides)
            pgn.Move(x0, y0)
            pgn.DrawProps = tdrp
            pgn.Draw2D(inPaper, inViewer)
        Else
            ' Circle mode fills first and outlines second so the outline stays on top; the brush
            ' is disposed right after use.
            If (tdrp.Filled) Then
                Dim mybrush As System.Drawing.Brush = tdrp.GetBrush
                inPaper.FillEllipse(mybrush, bounds)
                mybrush.Dispose()
            End If

            If (tdrp.Outlined) Then
                inPaper.DrawEllipse(mypen, bounds)
            End If
        End If
        ' The base line draw shows the reference radius while selected or just after
        ' SizeByRefLine; clearing myShowLine makes the sizing case last one redraw only.
        If (myShowLine Or Selected) Then
            MyBase.Draw2D(inPaper, inViewer)
            myShowLine = False

            ' With a polygon, the circumscribing circle is also shown as an unfilled dashed
            ' outline; the old pen is disposed before the dashed one replaces it.
            If (myMakePolygon) Then
                tdrp.Filled = False
                tdrp.LineStyle = System.Drawing.Drawing2D.DashStyle.Dash
                mypen.Dispose()
                mypen = tdrp.GetPen
                inPaper.DrawEllipse(mypen, bounds)
            End If
        End If
        mypen.Dispose()

        'draw the pattern
        If myPointPattern.Alive Then
            ' Pattern points are generated from the polygon built above, so they only appear in
            ' polygon mode.
            If myMakePolygon Then
                Dim pts2d As cPoints2D = myPointPattern.GeneratePoints(pgn)
                pts2d.Draw2D(inPaper, inViewer)
            Else

            End If
        End If

    End Sub

    ''' <summary>
    ''' LockAspect is always passed as True whatever the caller gave, and myShowLine makes the next
    ''' Draw2D show the reference line.
    ''' </summary>
    Public Overrides Sub SizeByRefLine(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double, Optional ByVal LockAspect As Boolean = True)
        MyBase.SizeByRefLine(inX1, inY1, inX2, inY2, True)
        myShowLine = True
    End Sub


    '******************************************************************************8

    Public Overrides Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean
        'select test
        'nominal select test so arc can be selected 
        If SizingHandles(0).Visible Then
            ' Handles are tested first, only once they have been made visible, and a handle hit
            ' counts as selecting the entity.
            SizingHandles.SelectAtPoint(inX, inY)
        End If
        If SizingHandles.SelectedHandle IsNot Nothing Then
            Selected = True
            Return True
        End If

        ' Distance from the centre must be strictly less than myR, e.g. centre (0,0), myR 5 and
        ' point (3,4) give dist 5, which is not selected.
        Dim dx As Double = inX - myLin.Pt1.X
        Dim dy As Double = inY - myLin.Pt1.Y
        Dim dist As Double = Math.Sqrt(dx ^ 2 + dy ^ 2)

        If dist < myR Then
            ' The polygon lies inside the circle, so in polygon mode a point inside the circle
            ' must also pass the polygon's own hit test.
            If myMakePolygon Then
                Dim x0 As Double = myLin.Pt1.X
                Dim y0 As Double = myLin.Pt1.Y
                Dim xcir As New cCircle2D(myR)
                Dim xpoly As cPolygon2D = New cPolygon2D(xcir, myNSides)
                xpoly.Move(x0, y0)
                If xpoly.SelectAtPoint(inX, inY) Then
                    Selected = True
                    Return True
                Else

                End If

            Else
                Selected = True
                Return True
            End If

        Else

        End If

        Return False

    End Function


    Public Overrides Function SelectInRectangle(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double) As Boolean
        ' Selects only when the whole bounds lie inside the rectangle, which assumes inX1 <= inX2
        ' and inY1 <= inY2; e.g. bounds (-3,-2)-(7,8) fit in (-5,-5)-(10,10) but not in
        ' (0,0)-(10,10).
        Dim ltbound As sBounds2D = ProjectedBounds

        If ltbound.MinX >= inX1 And ltbound.MaxX <= inX2 Then
            If ltbound.MinY >= inY1 And ltbound.MaxY <= inY2 Then
                Selected = True
                Return True
            End If
        End If

        Return False
    End Function


    '*******************************************************************************


    Public Overrides Sub OnMouseMove(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
        ' No behaviour of its own; mouse handling is entirely the base line's.
        MyBase.OnMouseMove(inArgs, inDrawMode)
    End Sub

    '*******************************************************************************

    'return the entity as a circle
    Public Function GetCircle() As cCircle2D
        ' Built from the cached myR and the centre point, so it reflects the line length as of the
        ' last Draw2D.
        Return New cCircle2D(myR, myLin.Pt1.X, myLin.Pt1.Y)
    End Function

    Public Overrides Sub AssignPointScale(ByVal inScale As Double)
        ' The scale goes straight into the pattern's DiaScale, which GeneratePoints in Draw2D then
        ' works with.
        myPointPattern.DiaScale = inScale
    End Sub
    ''' <summary>
    ''' Both branches fall through, so the result is always an empty point collection.
    ''' </summary>
    Public Overrides Function GetPointsFromPointPattern() As cPoints2D
        If myMakePolygon Then

        Else

        End If

        Return New cPoints2D(0)
    End Function


    '*******************************************************************************
    '
    'Generation of Secondary information "drawing information"
    Public Overrides Function GetLines() As cLines2D

        ' Returns an empty collection, so this entity contributes no plain lines.
        Return New cLines2D(0)
    End Function

    ''' <summary>
    ''' Always a one-element collection (index 1): the myNSides polygon, or a 32-sided approximation
    ''' of the circle, built at the origin and then moved to the centre.
    ''' </summary>
    Public Overrides Function GetPolygons() As cPolygons2D
        Dim outVal As New cPolygons2D(1)
        Dim x0 As Double = myLin.Pt1.X
        Dim y0 As Double = myLin.Pt1.Y
        Dim xcir As New cCircle2D(myR)


        If myMakePolygon Then
            outVal(1) = New cPolygon2D(xcir, myNSides)
        Else
            outVal(1) = New cPolygon2D(xcir, 32)
        End If
        outVal.Move(x0, y0)

        Return outVal

    End Function
    '
    '*******************************************************************************

    Public Overrides Function GetSnapLines() As cLines2D
        ' Snap lines are the polygon's edges in polygon mode; a plain circle offers none.
        If myMakePolygon Then
            Dim x0, y0 As Double
            Dim xcir As cCircle2D
            Dim xpolys As New cPolygons2D(1)

            xcir = New cCircle2D(myR)
            x0 = myLin.Pt1.X
            y0 = myLin.Pt1.Y

            xpolys(1) = New cPolygon2D(xcir, myNSides)
            xpolys.Move(x0, y0)
            Return xpolys.GetLines
        Else
            Return New cLines2D(0)
        End If

    End Function

    ''' <summary>
    ''' Polygon mode snaps to each vertex plus the centre, which is appended after the vertices; a
    ''' plain circle offers no snap points.
    ''' </summary>
    Public Overrides Function GetSnapPoints() As cPoints2D
        If myMakePolygon Then
            Dim x0, y0 As Double
            Dim xcir As cCircle2D
            Dim xpolys As New cPolygons2D(1)

            xcir = New cCircle2D(myR)
            x0 = myLin.Pt1.X
            y0 = myLin.Pt1.Y

            xpolys(1) = New cPolygon2D(xcir, myNSides)
            xpolys.Move(x0, y0)

            Dim outVal As cPoints2D = xpolys(1).Points
            outVal.Add(myLin.Pt1)
            Return outVal
        Else
            Dim outVal As New cPoints2D(0)
            Return outVal
        End If

    End Function

    '*******************************************************************************

    '
    Public Overrides Function InsertPoint(ByVal inPt As sPoint2D) As Boolean

    End Function
    Public Overrides Function RemovePoint(ByVal inPt As sPoint2D) As Boolean

    End Function


    ''' <summary>
    ''' ReCompute has no effect here; the entity's bounds always come from ProjectedBounds and are
    ''' merged into the caller's accumulator.
    ''' </summary>
    Public Overrides Sub UpdateBounds(ByRef inBound As sBounds2D, Optional ByVal ReCompute As Boolean = True)
        Dim ltbound As sBounds2D = ProjectedBounds
        inBound.Update(ltbound)
    End Sub
    '
    '*******************************************************************************

    Public Overrides Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)
        ' This class adds items at end of sketch base objects
        'For every new property add code here!
        myTransGlobal.Dx = myX0
        ' The global translation is set from myX0 and myY0 so the transforms written at the end of
        ' the node carry the current origin.
        myTransGlobal.Dy = myY0
        Dim lineglobal As cLine2D = Line 'local to global coord

        With inFile
            .WriteNodeStart(XMLTag, inTabs)
            .WriteValueLine("Caption", Caption, inTabs + 1)
            ' Line endpoints are written through xApp.DblToStr; NSides is written only in polygon
            ' mode and ZOrder only when non-zero, so their absence means a circle and a zero
            ' order.
            .WriteAttributeLine("Line2D", inTabs + 1, "X1", xApp.DblToStr(lineglobal.Pt1.X), "Y1", xApp.DblToStr(lineglobal.Pt1.Y), _
                                "X2", xApp.DblToStr(lineglobal.Pt2.X), "Y2", xApp.DblToStr(lineglobal.Pt2.Y))
            If myMakePolygon Then .WriteValueLine("NSides", CDbl(myNSides), inTabs + 1)
            If ZOrder <> 0 Then .WriteValueLine("ZOrder", CDbl(ZOrder), inTabs + 1)

            Dim ls As sDrawProperties = DrawProperties
            ' Draw properties and transforms are written as child nodes before the element is
            ' closed.
            ls.WriteToXML(inFile, inTabs + 1)

            Dim tr As sTransforms2D = TransformsGlobal
            tr.WriteToXML(inFile, inTabs + 1)
            .WriteNodeEnd(XMLTag, inTabs)
        End With

    End Sub


End Class

''' <summary>
''' Entity for a free-form curve through a point list, drawn by the viewer in the style given by
''' myCurveType.
''' </summary>
<cClassIDAttribute("89b5d525-0b7e-45e4-b7c0-b3e92ca4f37a")>
Public Class cGrEntCurveGeneral
    Inherits cGrEntPolyLine

    ''' <summary>
    ''' Passed to the viewer's DrawCurve on every draw and written to XML as its numeric value.
    ''' </summary>
    Private myCurveType As CurveTypes
    Private myShowPLine As Boolean
    ''' <summary>
    ''' Holds the last viewer passed to Draw2D.
    ''' </summary>
    Private myViewer As cGraphicViewerGDI

    Public Sub New()
        ' The default constructor always initializes the object.
        Me.New(True)
    End Sub

    Public Sub New(ByVal DoInitialize As Boolean)
        ' Passing False skips Initialize.
        If DoInitialize Then Initialize()
    End Sub

    Public Sub New(ByVal value As cGrEntCurveGeneral)
        ' Copy constructor forwards entirely to the base.
        MyBase.New(value)
    End Sub

    ''' <summary>
    ''' The base is built without initializing, duplicate points are removed before the polyline is
    ''' made, and the curve type is assigned after Initialize so the value passed in is the one
    ''' kept.
    ''' </summary>
    Public Sub New(ByVal inPts As sPoint2D(), ByVal inCurveType As CurveTypes)
        MyBase.New(False)
        Dim pts As New cPoints2D()
        pts.Points = inPts
        pts.RemoveDuplicates()
        myPL = New cPolyLine2D(pts.Points)
        Initialize()
        myCurveType = inCurveType
    End Sub

    Public Overrides Function Clone() As cModelBase
        ' Clone builds an initialized blank curve and lets xApp.CloneObject copy this object's
        ' state into it.
        Dim outVal As cBaseObject = New cGrEntCurveGeneral()
        xApp.CloneObject(Me, outVal)
        Return outVal
    End Function

    ''' <summary>
    ''' One circular handle per point, created at the origin and hidden; Draw2D later positions them
    ''' and shows them, handle i-1 matching point i.
    ''' </summary>
    Protected Overrides Sub InitializeSizingHandles()
        SizingHandles.Clear()
        For virt As Integer = 1 To myPL.Points.Count
            SizingHandles.AddNew(0.0, 0.0, xApp.SizingHandleSize, BasicShapeTypes.Circle)
        Next
        SizingHandles.SetVisible(False)
    End Sub

    Private Sub GenerateMesh()

    End Sub


    ''' <summary>
    ''' Every draw moves the handles onto the points, draws the curve through the viewer, overlays
    ''' the straight polyline and the handles when selected, then records the centroid and the
    ''' viewer.
    ''' </summary>
    Public Overrides Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI)
        Dim pl As cPolyLine2D = myPL

        For i As Integer = 1 To myPL.Points.Count
            SizingHandles.Item(i - 1).SetPosition(myPL.Points(i).X, myPL.Points(i).Y)
            SizingHandles.Item(i - 1).Visible = True
        Next

        pl.DrawProps = DrawProperties
        inViewer.DrawCurve(inPaper, pl, myCurveType)

        If Selected Then
            pl.DrawProps = SelectedDrawProps
            pl.Draw2D(inPaper, inViewer)
            SizingHandles.Draw2D(inPaper, inViewer)
        End If

        ' The centroid of the control points becomes the entity origin myX0/myY0.
        Dim cx As sPoint2D = pl.Centroid
        myX0 = cx.X
        myY0 = cx.Y

        myViewer = inViewer
    End Sub


    Public Overrides Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean
        Dim dpts As Integer
        Dim gpath As System.Drawing.Drawing2D.GraphicsPath
        Dim pl As cPolyLine2D
        Dim pts() As System.Drawing.PointF

        'nominal select test so arc can be selected 
        If SizingHandles(0).Visible Then
            SizingHandles.SelectAtPoint(inX, inY)
        End If
        If SizingHandles.SelectedHandle IsNot Nothing Then
            Selected = True
            Return True

        Else
            dpts = myPL.Points.Count
            ' The path is built in projected units scaled by GDIShapeFactor, as the ellipse builds
            ' its own, so no viewer is needed; the polyline flattens it and scales it back.
            ReDim pts(dpts - 1)
            For i As Integer = 1 To dpts
                ' Points are scaled by GDIShapeFactor before the single-precision conversion that
                ' GDI PointF needs.
                pts(i - 1) = New System.Drawing.PointF(CSng(myPL.Points(i).X * xApp.App.Tol.GDIShapeFactor), CSng(myPL.Points(i).Y * xApp.App.Tol.GDIShapeFactor))
            Next
            gpath = New System.Drawing.Drawing2D.GraphicsPath
            gpath.AddCurve(pts)
            pl = New cPolyLine2D(gpath, xApp.App.Tol.GDIShapeFactor)
            gpath.Dispose()
            'if the selection box cuts into the curve at all then the select is true
            If pl.SelectAtPoint(inX, inY) Then
                Selected = True
                Return True
            Else

            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Nothing at all is written when there are no points; otherwise the curve type, each point in
    ''' order and optional ZOrder precede the draw properties, and no transforms are written.
    ''' </summary>
    Public Overrides Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)
        'fills the output xml sheet for this class with the entity data
        Dim nElems As Integer = myPL.Points.Count
        If nElems > 0 Then
            With inFile
                .WriteNodeStart(XMLTag, inTabs)
                .WriteValueLine("Caption", Caption, inTabs + 1)
                ' CStr of the enum writes its underlying numeric value.
                .WriteValueLine("CurveType", CStr(myCurveType), inTabs + 1)
                For i As Integer = 1 To nElems
                    .WriteAttributeLine("Point2D", inTabs + 1, "X", xApp.DblToStr(myPL.Points(i).X), "Y", xApp.DblToStr(myPL.Points(i).Y))
                Next
                If ZOrder <> 0 Then .WriteValueLine("ZOrder", CDbl(ZOrder), inTabs + 1)

                Dim ls As sDrawProperties = DrawProperties
                ls.WriteToXML(inFile, inTabs + 1)

                .WriteNodeEnd(XMLTag, inTabs)
            End With
        End If

    End Sub

    ''' <summary>
    ''' Snaps to the first and last points only when there are at least two; with fewer the result
    ''' is empty.
    ''' </summary>
    Public Overrides Function GetSnapPoints() As cPoints2D
        Dim dpts As Integer = myPL.Points.Count
        If dpts > 1 Then
            Dim outVal As New cPoints2D(2)
            outVal(1) = myPL.Points(1)
            outVal(2) = myPL.Points(dpts)
            Return outVal
        Else
            Return New cPoints2D(0)
        End If

    End Function
    ''' <summary>
    ''' Returns an empty collection, so the curve offers no snap lines.
    ''' </summary>
    Public Overrides Function GetSnapLines() As cLines2D
        Return New cLines2D(0)
    End Function

End Class

''' <summary>
''' Entity for a cubic Bezier curve given by its control points in myPL.
''' </summary>
<cClassIDAttribute("cb96dafb-e40e-4790-ac6c-f429a3ce126e")>
Public Class cGrEntCurveBezier4
    Inherits cGrEntPolyLine

    Private myCurveType As CurveTypes
    Private myShowPLine As Boolean
    ''' <summary>
    ''' Cached by Draw2D; SelectAtPoint and GetPolylines convert through it, so at least one draw
    ''' must happen before they run.
    ''' </summary>
    Private myViewer As cGraphicViewerGDI

    Public Sub New()
        ' The default constructor always initializes the object.
        Me.New(True)
    End Sub

    Public Sub New(ByVal DoInitialize As Boolean)
        ' Passing False skips Initialize.
        If DoInitialize Then Initialize()
    End Sub

    Public Sub New(ByVal value As cGrEntCurveBezier4)
        ' Copy constructor forwards entirely to the base.
        MyBase.New(value)
    End Sub

    Public Sub New(ByVal inPts As sPoint2D())
        ' Arrays longer than five elements are cut to indices 0 to 4, e.g. seven points (upper
        ' bound 6) keep the first five.
        If inPts.GetUpperBound(0) > 4 Then
            ReDim Preserve inPts(4)
        End If
        myPL = New cPolyLine2D(inPts)
        Initialize()
    End Sub

    Public Overrides Function Clone() As cModelBase
        ' Clone builds an initialized blank curve and lets xApp.CloneObject copy this object's
        ' state into it.
        Dim outVal As cBaseObject = New cGrEntCurveBezier4()
        xApp.CloneObject(Me, outVal)
        Return outVal
    End Function

    ''' <summary>
    ''' One hidden circular handle per control point; Draw2D positions and shows them.
    ''' </summary>
    Protected Overrides Sub InitializeSizingHandles()
        SizingHandles.Clear()
        For virt As Integer = 1 To myPL.Points.Count
            SizingHandles.AddNew(0.0, 0.0, xApp.SizingHandleSize, BasicShapeTypes.Circle)
        Next
        SizingHandles.SetVisible(False)
    End Sub

    Private Sub GenerateMesh()

    End Sub


    ''' <summary>
    ''' Same flow as the general curve: place the handles, draw through the viewer, overlay the
    ''' control polyline and handles when selected, then store the centroid and the viewer.
    ''' </summary>
    Public Overrides Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI)
        Dim pl As cPolyLine2D = myPL
        For i As Integer = 1 To pl.Points.Count
            SizingHandles.Item(i - 1).SetPosition(myPL.Points(i).X, myPL.Points(i).Y)
            SizingHandles.Item(i - 1).Visible = True
        Next

        pl.DrawProps = DrawProperties
        inViewer.DrawCurve(inPaper, pl, myCurveType)

        If Selected Then
            pl.DrawProps = SelectedDrawProps
            pl.Draw2D(inPaper, inViewer)
            SizingHandles.Draw2D(inPaper, inViewer)
        End If

        ' The centroid of the control points becomes the entity origin myX0/myY0.
        myX0 = pl.Centroid.X
        myY0 = pl.Centroid.Y

        myViewer = inViewer
    End Sub


    ''' <summary>
    ''' Tests handles first; otherwise it rebuilds the Bezier in device space, flattens it into
    ''' segments, converts back to projected points and hit-tests the resulting polyline.
    ''' </summary>
    Public Overrides Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean
        Dim dpts As Integer
        Dim gpath As System.Drawing.Drawing2D.GraphicsPath
        Dim pl As cPolyLine2D
        Dim pts() As System.Drawing.PointF
        Dim ptsg() As sPoint2D

        'nominal select test so arc can be selected 
        If SizingHandles(0).Visible Then
            SizingHandles.SelectAtPoint(inX, inY)
        End If
        If SizingHandles.SelectedHandle IsNot Nothing Then
            Selected = True
            Return True
        Else
            dpts = myPL.Points.Count
            ' Only exactly four points form a cubic Bezier; any other count is not selected unless
            ' a handle was hit.
            If dpts = 4 Then
                ReDim pts(dpts - 1)
                'load the points in device coordinates
                For i As Integer = 1 To dpts
                    pts(i - 1) = myViewer.ProjectedToDevice(myPL.Points(i))
                Next

                gpath = New System.Drawing.Drawing2D.GraphicsPath
                gpath.AddBezier(pts(0), pts(1), pts(2), pts(3))
                ' Flatten replaces the curve with short line segments, so PathPoints afterwards
                ' are points on the curve, not control points.
                gpath.Flatten()

                'convert to curve
                pts = gpath.PathPoints
                gpath.Dispose()
                ptsg = myViewer.GetProjectedPoints(pts)


                pl = New cPolyLine2D(ptsg)
                If pl.SelectAtPoint(inX, inY) Then
                    Selected = True
                    Return True
                Else

                End If
            Else

            End If


        End If
        Return False


    End Function

    Public Overrides Function SelectInRectangle(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double) As Boolean

        Dim outVal As New sBounds2D(0.0)

        ' The accumulator is grown by the control points rather than the curve; a Bezier lies
        ' inside the hull of its control points, so enclosing them encloses the curve.
        myPL.UpdateBounds(outVal)

        If outVal.MinX >= inX1 And outVal.MaxX <= inX2 Then
            If outVal.MinY >= inY1 And outVal.MaxY <= inY2 Then
                Selected = True
                Return True
            Else

            End If
        Else

        End If

        Return False


    End Function

    Public Overrides Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)
        ' XML writing is the base polyline's.
        MyBase.WriteToXML(inFile, inTabs)

    End Sub

    Public Overrides Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String)
        ' XML reading is the base polyline's.
        MyBase.ReadFromXML(inFile, inEndTag)

    End Sub

    ''' <summary>
    ''' For a four-point Bezier, the first and last control points are the curve's endpoints, so
    ''' these are the snap points.
    ''' </summary>
    Public Overrides Function GetSnapPoints() As cPoints2D
        Dim dpts As Integer = myPL.Points.Count
        If dpts > 1 Then
            Dim outVal As New cPoints2D(2)
            outVal(1) = myPL.Points(1)
            outVal(2) = myPL.Points(dpts)
            Return outVal
        Else
            Return New cPoints2D(0)
        End If

    End Function
    ''' <summary>
    ''' Returns an empty collection, so the curve offers no snap lines.
    ''' </summary>
    Public Overrides Function GetSnapLines() As cLines2D
        Return New cLines2D(0)
    End Function

    ''' <summary>
    ''' Flattens the Bezier exactly as SelectAtPoint does and returns it as a one-element
    ''' collection; it reads pts(0) to pts(3), so it needs at least four points and a viewer cached
    ''' by an earlier Draw2D.
    ''' </summary>
    Public Overrides Function GetPolylines() As cPolyLines2D
        Dim dpts As Integer = myPL.Points.Count
        Dim pts(dpts - 1) As System.Drawing.PointF
        Dim ptsg() As sPoint2D

        'load the points in device coordinates
        For i As Integer = 1 To dpts
            pts(i - 1) = myViewer.ProjectedToDevice(myPL.Points(i))
        Next

        Dim gpath As New System.Drawing.Drawing2D.GraphicsPath
        gpath.AddBezier(pts(0), pts(1), pts(2), pts(3))

        gpath.Flatten()
        pts = gpath.PathPoints
        gpath.Dispose()
        ptsg = myViewer.GetProjectedPoints(pts)

        Dim outVal As New cPolyLines2D(1)
        outVal(1) = New cPolyLine2D(ptsg)
        Return outVal

    End Function

    Public Overrides Function GetPolygons() As cPolygons2D
        Dim outval As New cPolygons2D(1)
        Dim lines As cPolyLines2D = GetPolylines()
        ' The flattened curve's point array becomes the polygon outline, so the polygon is the
        ' area bounded by the curve.
        outval(1) = New cPolygon2D(lines(1).Points.Points)
        Return outval
    End Function

End Class

End Namespace
