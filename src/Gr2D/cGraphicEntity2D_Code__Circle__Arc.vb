' Models a circle and a circular arc as 2D drawing entities that render into a GDI+ Graphics
' through a cGraphicViewerGDI, which maps world coordinates to device pixels. Both classes draw by
' projecting the world-space square around their centre and letting GDI+ trace the ellipse or arc
' inside it. An arc is held as centre, radius, start angle and sweep in degrees. It can be built
' from three points, whose circumcentre and angles are worked out on construction, or it can be
' given those values directly. Point and line sampling turn the curve into polylines, and the arc
' serialises itself field by field through a versioned stream whose read order must mirror its
' write order.
Imports System.Drawing
Imports System.Math
Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.ZENLELIXCommon

Namespace Gr2D
'-----------------------------------------------------------------------------
'    ## ####    ## #### ###### ##      ######
'   ##  ##  ##  ##  ##  ##     ##      ##
'   ##  ## ##   ##  ##  ####   ##      ####
'   ##  ####    ##  ##  ##     ##      ##
'    ## ## ##  #### ## ####### ####### ######
'-----------------------------------------------------------------------------

<cClassIDAttribute("cd4840ce-87ca-486c-8359-e5edeabb953d")>
Partial Public Class cCircle2D
    Implements iGraphicEntity2D, IComparable

    ''' <summary>
    ''' Centre of the circle; Draw2D and GetPoints measure everything from it.
    ''' </summary>
    Public P0 As sPoint2D
    ''' <summary>
    ''' Radius in the same world units as P0; the drawn bounding square is P0 plus or minus Rad on
    ''' each axis.
    ''' </summary>
    Public Rad As Double

    Public DrawProps As sDrawProperties
    ''' <summary>
    ''' Exposed through IsAlive and copied by Duplicate.
    ''' </summary>
    Public Alive As Boolean

    ''' <summary>
    ''' Each of these constructors first chains to the Boolean overload with True, then sets only
    ''' the geometry it was given.
    ''' </summary>
    Public Sub New()
        Me.New(True)
    End Sub
    Public Sub New(ByVal inR As Double)
        Me.New(True)
        Rad = inR
    End Sub
    ''' <summary>
    ''' A circle of radius inR centred at (inX0, inY0).
    ''' </summary>
    Public Sub New(ByVal inR As Double, ByVal inX0 As Double, ByVal inY0 As Double)
        Me.New(True)
        Rad = inR
        P0 = New sPoint2D(inX0, inY0)
    End Sub
    ''' <summary>
    ''' Builds the world bounding square of the circle and projects two opposite corners; with P0 =
    ''' (5, 2) and Rad = 3 the square runs X 2..8 and Y -1..5. The upper world edge BY2 becomes the
    ''' rectangle's top, so Height is the device Y of the lower edge minus that top, which is
    ''' positive when the viewer maps larger world Y to smaller device Y. The fill is painted before
    ''' the outline so the outline stays visible on top.
    ''' </summary>
    Public Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) Implements iGraphicEntity2D.Draw2D
        Dim myGDIPen As System.Drawing.Pen = DrawProps.GetPen
        Dim myGDIBrush As System.Drawing.Brush
        Dim DrawnRect As System.Drawing.RectangleF

        Dim BX1 As Double = P0.X - Rad
        Dim BX2 As Double = P0.X + Rad
        Dim BY2 As Double = P0.Y + Rad
        Dim BY1 As Double = P0.Y - Rad

        With inViewer
            DrawnRect.X = .ProjectedToDeviceX(BX1)
            DrawnRect.Y = .ProjectedToDeviceY(BY2)
            DrawnRect.Width = .ProjectedToDeviceX(BX2) - DrawnRect.X
            DrawnRect.Height = .ProjectedToDeviceY(BY1) - DrawnRect.Y
        End With
        ' The brush is needed only when Filled is set, so it is created and disposed inside this
        ' branch; the pen was created up front and is disposed after both branches whether or not
        ' it was used.
        If DrawProps.Filled Then
            myGDIBrush = DrawProps.GetBrush
            inPaper.FillEllipse(myGDIBrush, DrawnRect)
            myGDIBrush.Dispose()
        End If
        If DrawProps.Outlined Then
            inPaper.DrawEllipse(myGDIPen, DrawnRect)
        End If
        myGDIPen.Dispose()

    End Sub
    ''' <summary>
    ''' Builds a new circle through the parameterless constructor and assigns each geometry, drawing
    ''' and liveness field from this one.
    ''' </summary>
    Public Function Duplicate() As cCircle2D
        Dim dup As New cCircle2D
        With dup
            .P0 = Me.P0
            .Rad = Me.Rad
            .DrawProps = Me.DrawProps
            .Alive = Me.Alive
        End With

        Duplicate = dup
    End Function
    ''' <summary>
    ''' Rotates by the negated line angle first and then moves to the line's first point;
    ''' AlignFromLineToOrigin applies the opposite move and then the opposite rotation, and that
    ''' reversed order is what makes the two calls inverse.
    ''' </summary>
    Sub AlignFromOriginToLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.AlignFromOriginToLine
        Rotate(-inLine.AngleDeg)
        Move(inLine.Pt1.X, inLine.Pt1.Y)
    End Sub
    Sub AlignFromLineToOrigin(ByVal inRefLine As cLine2D) Implements iGraphicEntity2D.AlignFromLineToOrigin
        Move(-inRefLine.Pt1.X, -inRefLine.Pt1.Y)
        Rotate(inRefLine.AngleDeg)

    End Sub
    Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis

    End Sub
    Sub FlipAboutLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.FlipAboutLine

    End Sub
    Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds

    End Sub
    ''' <summary>
    ''' Samples inNPoints points from inStartAng to inEndAng inclusive, both in degrees and passed
    ''' through xApp.DegToRad before Cos and Sin. A request for fewer than three points is raised to
    ''' three. With start 0, end 90 and 4 points, DeltaAng is 30 and the points fall at 0, 30, 60
    ''' and 90 degrees. The collection is filled from index 1, and an end angle below the start
    ''' gives a negative step that walks the circle clockwise.
    ''' </summary>
    Function GetPoints(ByVal inStartAng As Double, ByVal inEndAng As Double, Optional ByVal inNPoints As Integer = 16) As cPoints2D
        Dim DeltaAng As Double
        Dim A1 As Double
        Dim X As Double
        Dim Y As Double
        Dim I As Integer
        Dim Pts As cPoints2D

        If inNPoints < 3 Then inNPoints = 3
        DeltaAng = (inEndAng - inStartAng) / (inNPoints - 1)
        Pts = New cPoints2D(inNPoints)

        For I = 1 To inNPoints
            A1 = xApp.DegToRad(inStartAng + DeltaAng * (I - 1))
            X = P0.X + Rad * Cos(A1)
            Y = P0.Y + Rad * Sin(A1)
            Pts(I) = New sPoint2D(X, Y)
        Next I

        GetPoints = Pts

    End Function
    Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
    End Function

    Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ZENLELIX.LorvoLix.Common.ClipReturnTypes) Implements iGraphicEntity2D.Clip
    End Sub
    Sub Clip1(ByVal inPg As cPolygon2D, ByVal inRetain As ZENLELIX.LorvoLix.Common.ClipReturnTypes) Implements iGraphicEntity2D.Clip
    End Sub
    Sub Clip2(ByVal inRect As cRectangle2D, ByVal inRetain As ZENLELIX.LorvoLix.Common.ClipReturnTypes) Implements iGraphicEntity2D.Clip
    End Sub
    Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds
    End Function
    Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Move
    End Sub
    Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntity2D.Rotate
    End Sub
    Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntity2D.Rotate
    End Sub

    Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Scale
    End Sub
    Sub ScaleToFitInRectangle(ByVal inRect As cRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle
    End Sub
    Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint
    End Function
    Function SelectInRectangle(ByVal inRect As cRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle
    End Function
    Property DisplayTag() As String Implements iGraphicEntity2D.DisplayTag
        Get
            Return ""

        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Property DrawProperties() As sDrawProperties Implements iGraphicEntity2D.DrawProperties
        Get

        End Get
        Set(ByVal Value As sDrawProperties)

        End Set
    End Property
    Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile
    End Function
    Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) Implements iGraphicEntity2D.ReadFromXML
    End Sub

    Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile
    End Function

    Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) Implements iGraphicEntity2D.WriteToXML
    End Sub

    Property TextProperties() As sTextProperties Implements iGraphicEntity2D.TextProperties
        Get

        End Get
        Set(ByVal Value As sTextProperties)

        End Set
    End Property
    Property IsAlive() As Boolean Implements iGraphicEntity2D.IsAlive
        Get
            Return Alive
        End Get
        Set(ByVal Value As Boolean)
            Alive = Value
        End Set
    End Property

    Property Tag() As String Implements iGraphicEntity2D.Tag
        Get
            Return ""
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Property Edited() As Boolean Implements iGraphicEntity2D.Edited
        Get

        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    Property ArrowEnd() As sArrowHead Implements iGraphicEntity2D.ArrowEnd
        Get

        End Get
        Set(ByVal Value As sArrowHead)

        End Set
    End Property
    Property ArrowStart() As sArrowHead Implements iGraphicEntity2D.ArrowStart
        Get

        End Get
        Set(ByVal Value As sArrowHead)

        End Set
    End Property
    Function EntityType() As String Implements iGraphicEntity2D.EntityType
        EntityType = CStr(4)
    End Function
    Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious
    End Sub
End Class
'-----------------------------------------------------------------------------
'     ##   ###### ## 
'    ####    ##  ####
'   ##  ##   ##  ##  ##
'   ######   ##  ######
'   ##  ##   ##  ##  ##
'   ##  ## ######## ##
'-----------------------------------------------------------------------------

<cClassIDAttribute("1958d375-0cdf-4e95-b4fe-cb07505fa042")>
Partial Public Class cCircularArc
    Implements iGraphicEntity2D, IComparable
    Implements IFileIO

    Public P0 As sPoint2D
    Public P1 As sPoint2D 'Starting point (Global Coordinate)
    Public P2 As sPoint2D 'Ending point (Global Coordinate)
    Public P3 As sPoint2D 'Point on the arc between the ends (Global Coordinate)
    Public P4 As sPoint2D
    Public C0 As sPoint2D 'Center of circle (Global Coordinate)
    ''' <summary>
    ''' Radius of the arc's circle; set from the three points by FindCircle or passed in directly.
    ''' </summary>
    Public Radius As Double
    ''' <summary>
    ''' Both angles are in degrees, since GetPoints converts them with PI / 180; a positive sweep
    ''' increases the angle, that is, runs counterclockwise in world coordinates, and the sign
    ''' matters because Reverse and GenerateArcDataOlD flip it to set direction.
    ''' </summary>
    Public StartAngle As Double 'starting angle of arc (Global Coordinate)
    Public SweepAngle As Double 'swept angle of arc (Global Coordinate)
    Public SegXBefore As Double 'Length (in x-axis) of line (segment) before arc
    Public SegXAfter As Double 'Length (in x-axis) of line (segment) after arc
    ''' <summary>
    ''' Pen settings used by Draw2D and exposed through DrawProperties; serialised after the scalar
    ''' fields.
    ''' </summary>
    Public Drawprops As sDrawProperties
    Public Sub New()
        Me.New(True)
    End Sub
    ''' <summary>
    ''' Builds the arc through three points: P1 start, P2 end, P3 a point between them. C0 is reset
    ''' before GenerateArcDataOlD works out the centre, Radius, StartAngle and SweepAngle so that
    ''' the arc runs from P1 to P2 passing P3.
    ''' </summary>
    Public Sub New(ByVal inP1 As sPoint2D, ByVal inP2 As sPoint2D, ByVal inP3 As sPoint2D)

        Me.New(True)
        P1 = inP1 : P2 = inP2 : P3 = inP3
        C0 = Nothing
        GenerateArcDataOlD()

    End Sub
    ''' <summary>
    ''' Takes the circle and angles directly; P1, P2 and P3 are not derived here, so methods that
    ''' read them, such as GetPoints(Double), see whatever values they already hold.
    ''' </summary>
    Public Sub New(ByVal inC0 As sPoint2D, ByVal inRad As Double, ByVal inStartAng As Double, ByVal inSweepAng As Double)

        Me.New(True)
        C0 = inC0
        Radius = inRad
        StartAngle = inStartAng
        SweepAngle = inSweepAng

    End Sub

    Function Initialize() As Boolean Implements IFileIO.Initialize
        Return True
    End Function

    ''' <summary>
    ''' Projects the world square around C0 into an integer device Rectangle, the same way the
    ''' circle does, and draws only the swept part. GDI+ measures arc angles clockwise on screen, so
    ''' both angles are negated to keep a counterclockwise world arc in the right place after the
    ''' vertical flip.
    ''' </summary>
    Sub Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) Implements iGraphicEntity2D.Draw2D

        Dim DrawnRect As Rectangle
        Dim Drawprops As sDrawProperties
        Dim myGDIPen As System.Drawing.Pen
        Dim BX1 As Double, BY1 As Double
        Dim BX2 As Double, BY2 As Double
        BX1 = C0.X - Radius
        BY2 = C0.Y + Radius
        BX2 = C0.X + Radius
        BY1 = C0.Y - Radius
        With inViewer
            DrawnRect.X = .ProjectedToDeviceX(BX1)
            DrawnRect.Y = .ProjectedToDeviceY(BY2)
            DrawnRect.Width = CInt(.ProjectedToDeviceX(BX2) - DrawnRect.X)
            DrawnRect.Height = CInt(.ProjectedToDeviceY(BY1) - DrawnRect.Y)
        End With

        ' The local Drawprops shadows the field of the same name; Me.Drawprops is copied into it
        ' before the pen is taken.
        Drawprops = Me.Drawprops
        myGDIPen = Drawprops.GetPen

        ' Any drawing exception is caught here, so a failing arc does not abort the caller's
        ' redraw; it is reported only when xApp.ForTesting is set. The pen is disposed after the
        ' Try in both cases.
        Try
            inPaper.DrawArc(myGDIPen, DrawnRect, CSng(-Me.StartAngle), CSng(-Me.SweepAngle))

        Catch ex As Exception
            If xApp.ForTesting Then
                xApp.HandleException(ex, "A", "Error in ArcDraw", ExceptionActions.ShowMessageAndLog)
            End If
        End Try
        myGDIPen.Dispose()

    End Sub
    ''' <summary>
    ''' Finds the circle through A, B and C by intersecting the perpendicular bisectors of AB and
    ''' BC. (ax2, ay2) and (bx2, by2) are the chord midpoints, and the d-values are the chord
    ''' directions with Y negated. The shared denominator is the cross product of AB and BC. With A
    ''' = (1, 0), B = (0, 1), C = (-1, 0) the denominator is 2 and both numerators are 0, so the
    ''' centre is (0, 0) and the radius, the distance back to A, is 1.
    ''' </summary>
    Private Sub FindCircle(ByVal ax As Double, ByVal ay As Double, _
                              ByVal bx As Double, ByVal by As Double, _
                              ByVal cx As Double, ByVal cy As Double, _
                              ByRef ox As Double, ByRef oy As Double, _
                              ByRef outRadius As Double)

        Dim dax, dbx, dcx, day, dby, dcy As Double

        Dim ax2, ay2, bx2, by2, cx2, cy2 As Double

        ax2 = (bx + ax) / 2
        ay2 = (by + ay) / 2

        dax = (bx - ax)
        day = -(by - ay)
        bx2 = (cx + bx) / 2
        by2 = (cy + by) / 2

        dbx = (cx - bx)
        dby = -(cy - by)

        ' Collinear or coincident points make the cross product zero and the bisectors parallel;
        ' instead of dividing by zero the routine reports the first point as centre and a radius
        ' of 0.
        If (day * dbx - dax * dby = 0) Then
            ox = ax
            oy = ay
            outRadius = 0
            Exit Sub
        End If

        ox = (ay2 * day * dby + bx2 * day * dbx - _
                      ax2 * dax * dby - by2 * day * dby) / (day * dbx - dax * dby)

        oy = (ax2 * dax * dbx + by2 * dax * dby - _
                      ay2 * day * dbx - bx2 * dax * dbx) / (dax * dby - day * dbx)

        dcx = ox - ax
        dcy = oy - ay

        outRadius = Sqrt(dcx * dcx + dcy * dcy)

    End Sub
    ''' <summary>
    ''' Returns the direction of (xDiff, yDiff) in radians from 0 up to 2π, measured
    ''' counterclockwise from +X. Axis directions are handled first because Atan would divide by
    ''' zero when xDiff is 0. For (0, 0) the second block overrides the first and the result is 0.
    ''' </summary>
    Private Function CalCulateAngle2(ByVal xDiff As Double, ByVal yDiff As Double) As Double
        Dim PI As Double = System.Math.PI
        If xDiff = 0 Then
            If yDiff >= 0 Then
                CalCulateAngle2 = PI / 2
            Else
                CalCulateAngle2 = PI / 2 * 3
            End If
        End If
        If yDiff = 0 Then
            If xDiff >= 0 Then
                CalCulateAngle2 = 0
            Else
                CalCulateAngle2 = PI
            End If
        End If

        ' Off the axes, Atan gives only the reference angle; its magnitude is placed in the right
        ' quadrant, so (-1, -1) gives π/4 and then π + π/4 = 5π/4.
        If Not xDiff = 0 And Not yDiff = 0 Then
            CalCulateAngle2 = Atan(yDiff / xDiff)
            If xDiff > 0 And yDiff > 0 Then CalCulateAngle2 = Abs(CalCulateAngle2)
            If xDiff < 0 And yDiff > 0 Then CalCulateAngle2 = PI - Abs(CalCulateAngle2)
            If xDiff < 0 And yDiff < 0 Then CalCulateAngle2 = PI + Abs(CalCulateAngle2)
            If xDiff > 0 And yDiff < 0 Then CalCulateAngle2 = 2 * PI - Abs(CalCulateAngle2)
        End If
    End Function
    ''' <summary>
    ''' Samples the arc with chords roughly inDL long and returns P1, the interior points and P2 in
    ''' order from index 1. The division count is capped at one per about 3 degrees of sweep, and at
    ''' least two divisions are used. With Radius 10, SweepAngle 90 and inDL 2: ArcLen is 15.708,
    ''' NDiv rounds to 8 and the tolerance test raises it to 9, the 3-degree cap is 30 so 9
    ''' divisions remain, DAng is 10, and 8 interior points plus the two ends give 10 points.
    ''' </summary>
    Function GetPoints(ByVal inDL As Double) As cPoints2D
        Dim PI As Double = System.Math.PI
        Dim ArcLen As Double
        Dim DAng As Double
        Dim CAng As Double
        Dim I As Integer
        Dim NDiv As Integer
        Dim MinDiv As Integer
        Dim MaxDiv As Integer
        Dim Pts As cPoints2D
        Dim NPts As Integer = 0
        Dim A1 As Double
        Dim NewAng As Double
        Dim Ang1 As Double
        'Arc length
        ArcLen = Radius * Abs(SweepAngle) * PI / 180

        ' ArcLen is in world units, so inDL is a world length too; with a positive inDL a zero
        ' sweep also returns the empty collection here.
        If ArcLen < inDL Then
            GetPoints = (New cPoints2D(0))
            Exit Function
        End If

        MinDiv = 2
        NDiv = CInt(ArcLen / inDL)
        If Abs(ArcLen - MinDiv * inDL) > 0.1 Then
            NDiv += 1
        End If
        MaxDiv = CInt(Abs(SweepAngle / 3))

        If MaxDiv < MinDiv Then MaxDiv = MinDiv
        If MaxDiv > NDiv Then MaxDiv = NDiv
        DAng = SweepAngle / (MaxDiv)

        ' From here MaxDiv counts interior points only, one fewer than the divisions; the ends are
        ' supplied later from P1 and P2.
        MaxDiv = MaxDiv - 1

        NPts = MaxDiv + 2

        Pts = New cPoints2D(MaxDiv)
        I = 0

        CAng = StartAngle + DAng

        ' The loop variable only counts steps; each point is recomputed from StartAngle + DAng *
        ' I, so rounding in A1 does not shift the positions. A negative DAng makes the For loop
        ' count down, so clockwise arcs follow the same path.
        For A1 = CAng To (StartAngle + SweepAngle - DAng) Step DAng
            I = I + 1
            NewAng = StartAngle + DAng * I

            If I <= MaxDiv Then
                Pts.Points(I).X = C0.X + Radius * Cos(NewAng * PI / 180)
                Pts.Points(I).Y = C0.Y + Radius * Sin(NewAng * PI / 180)
            Else
                Exit For
            End If

        Next A1

        ' Floating-point accumulation can end the loop one step short; the last interior point,
        ' one DAng before the end, is then computed directly. Any other shortfall leaves NPts at
        ' the number actually filled.
        If I <> MaxDiv Then
            If I = MaxDiv - 1 Then
                I = I + 1
                Ang1 = StartAngle + SweepAngle - DAng
                Pts.Points(I).X = C0.X + Radius * Cos(Ang1 * PI / 180)
                Pts.Points(I).Y = C0.Y + Radius * Sin(Ang1 * PI / 180)
            End If
            NPts = I
        Else
            NPts = MaxDiv

        End If
        NPts = NPts + 2

        ' Grows the array by two and shifts the interior points up one slot, working from the top
        ' down so none is overwritten, which frees index 1 and index NPts for the stored
        ' endpoints. The ends come from P1 and P2 rather than from the angles, so they must agree
        ' with StartAngle and SweepAngle.
        ReDim Preserve Pts.Points(NPts)
        For I = (NPts - 2) To 1 Step -1
            Pts.Points(I + 1) = Pts.Points(I)
        Next I
        Pts.Points(1) = P1
        Pts.Points(NPts) = P2

        GetPoints = (Pts)
    End Function
    ''' <summary>
    ''' Returns exactly inNPts evenly spaced points. Each excluded end adds one division, so the
    ''' spacing shrinks while the count stays the same. With 3 points over 0 to 90 degrees,
    ''' including both ends gives 0, 45 and 90; excluding both gives four divisions of 22.5 and
    ''' points at 22.5, 45 and 67.5. A request for fewer than 2 points returns an empty collection.
    ''' </summary>
    Function GetPoints(ByVal inNPts As Integer, ByVal inInclStart As Boolean, ByVal inInclEnd As Boolean) As cPoints2D
        Dim ArcLen As Double
        Dim DAng As Double
        Dim I As Integer
        Dim NDiv As Integer
        Dim Pts As cPoints2D
        Dim NewAng As Double
        Dim StrIncl As Integer = 0
        Dim EndIncl As Integer = 0
        Dim IncrementI As Integer
        If inNPts < 2 Then
            Return (New cPoints2D(0))
        End If

        ArcLen = Radius * Abs(SweepAngle) * Math.PI / 180

        Pts = New cPoints2D(inNPts)
        NDiv = inNPts - 1
        If Not inInclStart Then StrIncl = 1
        If Not inInclEnd Then EndIncl = 1
        NDiv = NDiv + StrIncl + EndIncl
        DAng = SweepAngle / NDiv
        Pts = New cPoints2D(inNPts)
        I = 0
        For IncrementI = StrIncl To NDiv - EndIncl
            I = I + 1
            NewAng = StartAngle + DAng * IncrementI

            Pts.Points(I).X = C0.X + Radius * Cos(NewAng * Math.PI / 180)
            Pts.Points(I).Y = C0.Y + Radius * Sin(NewAng * Math.PI / 180)

        Next IncrementI

        GetPoints = (Pts)
    End Function
    ''' <summary>
    ''' Joins inNLines + 1 points, both ends included, into consecutive chords, so 4 lines come from
    ''' 5 points and the first chord starts at the arc's start angle.
    ''' </summary>
    Function GetLines(ByVal inNLines As Integer) As cLines2D

        Dim PTS As cPoints2D
        Dim Lns As cLines2D
        Dim I, NL As Integer
        PTS = GetPoints(inNLines + 1, True, True)
        NL = PTS.Count - 1
        Lns = New cLines2D(NL)

        For I = 1 To (NL)
            Lns.Lines(I) = New cLine2D(PTS.Item(I), PTS.Item(I + 1))
        Next I

        GetLines = (Lns)
    End Function
    ''' <summary>
    ''' Builds an arc about the origin in its own frame, starting at angle 0 and sweeping inAngle
    ''' degrees in inNDiv equal steps. The results sit at indices 1 to inNDiv + 1 and are flagged
    ''' OnArc. With inR 2, inAngle 90 and inNDiv 2 the points are (2, 0), about (1.414, 1.414), and
    ''' (0, 2).
    ''' </summary>
    Shared Function GenPoints(ByVal inR As Double, ByVal inAngle As Double, ByVal inNDiv As Integer) As sPoint2D()


        Dim I As Integer
        Dim A1 As Double, DA As Double

        Dim MyPoints() As sPoint2D

        ReDim MyPoints(inNDiv + 1)

        DA = inAngle / inNDiv

        For I = 1 To inNDiv + 1
            A1 = xApp.DegToRad((I - 1) * DA)
            MyPoints(I).X = inR * Cos(A1)
            MyPoints(I).Y = inR * Sin(A1)
            MyPoints(I).OnArc = True
        Next I

        GenPoints = MyPoints

    End Function
    ''' <summary>
    ''' Builds the same arc as the three-argument overload, with an extra straight point before it
    ''' when inDL1 is positive and after it when inDL2 is positive. The array is sized first and
    ''' cleared, then NP is reused as the write index. With inNDiv 4 and both lengths positive there
    ''' are 7 points: the lead-in, five arc points and the lead-out.
    ''' </summary>
    Shared Function GenPoints(ByVal inR As Double, ByVal inAngle As Double, ByVal inDL1 As Double, ByVal inDL2 As Double, ByVal inNDiv As Integer) As sPoint2D()

        Dim I As Integer
        Dim A1 As Double, DA As Double
        Dim ArcL As Double
        Dim MyPoints() As sPoint2D
        Dim NP As Integer
        NP = inNDiv + 1
        If inDL1 > 0 Then NP = NP + 1
        If inDL2 > 0 Then NP = NP + 1

        ReDim MyPoints(NP)
        For I = 1 To NP
            MyPoints(I) = Nothing
        Next I

        DA = inAngle / inNDiv

        NP = 0
        ' The arc starts at (inR, 0), where the direction of increasing angle is +Y, so (inR,
        ' -inDL1) lies on the start tangent inDL1 behind the start; it is not flagged OnArc.
        If inDL1 > 0 Then
            NP = NP + 1
            With MyPoints(NP)
                .X = inR
                .Y = -inDL1
            End With
        End If

        For I = 1 To inNDiv + 1
            NP = NP + 1
            A1 = xApp.DegToRad((I - 1) * DA)
            With MyPoints(NP)
                .X = inR * Cos(A1)
                .Y = inR * Sin(A1)
                .OnArc = True
            End With
        Next I

        ' ArcL is inNDiv * DA, which equals inAngle in degrees; the point (inR, inDL2), inDL2
        ' ahead of the start along the start tangent, is passed to sPoint2D.Rotate with the
        ' negated total angle.
        If inDL2 > 0 Then
            NP = NP + 1
            ArcL = (inNDiv * DA)
            With MyPoints(NP)
                .X = inR
                .Y = inDL2
                .Rotate(-ArcL)
            End With
        End If

        GenPoints = MyPoints
    End Function
    Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ZENLELIX.LorvoLix.Common.ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    Sub Clip(ByVal inPg As cPolygon2D, ByVal inRetain As ZENLELIX.LorvoLix.Common.ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    Sub Clip(ByVal inRect As cRectangle2D, ByVal inRetain As ZENLELIX.LorvoLix.Common.ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub

    Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis

    End Sub

    Sub FlipAboutLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.FlipAboutLine

    End Sub
    Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds

    End Function
    Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds

    End Sub

    ''' <summary>
    ''' Same pairing as the circle: this call rotates and then moves, the reverse call moves and
    ''' then rotates, so the two align calls undo each other.
    ''' </summary>
    Sub AlignFromOriginToLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.AlignFromOriginToLine
        Rotate(-inLine.AngleDeg)
        Move(inLine.Pt1.X, inLine.Pt1.Y)
    End Sub
    Sub AlignFromLineToOrigin(ByVal inRefLine As cLine2D) Implements iGraphicEntity2D.AlignFromLineToOrigin
        Move(-inRefLine.Pt1.X, -inRefLine.Pt1.Y)
        Rotate(inRefLine.AngleDeg)

    End Sub

    Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile

    End Function
    Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) Implements iGraphicEntity2D.WriteToXML

    End Sub
    Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile

    End Function
    Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) Implements iGraphicEntity2D.ReadFromXML

    End Sub

    Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Move

    End Sub

    Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntity2D.Rotate
    End Sub
    Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntity2D.Rotate

    End Sub
    Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Scale
    End Sub
    Sub ScaleToFitInRectangle(ByVal inRect As cRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle

    End Sub
    Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint

    End Function
    Function SelectInRectangle(ByVal inRect As cRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle

    End Function
    ''' <summary>
    ''' Returns the device rectangle of a concentric circle whose radius is Radius + inOffset, with
    ''' inOffset added in world units before projection. Height goes through Abs, so it is positive
    ''' whichever way the viewer orients Y. A combined radius of zero or less returns an all-zero
    ''' RectangleF, for example Radius 5 with inOffset -6.
    ''' </summary>
    Function GetRectangleF(ByVal inViewer As cGraphicViewerGDI, ByVal inOffset As Double) As RectangleF

        'Displayed rectangle is offset from true rectangle.
        'Determine pixel offset, add or subract from corner points

        Dim RadPlusOffset As Double = Radius + inOffset
        Dim rectF = New RectangleF()
        If RadPlusOffset > 0 Then
            Dim CX As Double
            Dim CY As Double
            CX = Me.C0.X
            CY = Me.C0.Y
            Dim X1 As Double
            Dim Y1 As Double
            X1 = CX - RadPlusOffset
            Y1 = CY + RadPlusOffset
            Dim X2 As Double
            Dim Y2 As Double
            X2 = CX + RadPlusOffset
            Y2 = CY - RadPlusOffset
            With inViewer
                rectF.X = .ProjectedToDeviceX(X1)
                rectF.Y = .ProjectedToDeviceY(Y1)
                rectF.Width = .ProjectedToDeviceX(X2) - rectF.X
                rectF.Height = Math.Abs(.ProjectedToDeviceY(Y2) - rectF.Y)
            End With

        End If

        Return rectF
    End Function
    Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious

    End Sub
    ''' <summary>
    ''' Works out the centre, radius and angles from P1, P2 and P3 in a frame centred on C0 and
    ''' turned by the start point's angle A0, so the end and middle angles A1 and A2 are measured
    ''' relative to the start. The three-point constructor calls GenerateArcDataOlD instead.
    ''' </summary>
    Sub GenerateArcData()
        ' FindCircle writes straight into C0 and Radius, so the translation below uses the new
        ' centre.
        FindCircle(Me.P1.X, Me.P1.Y, Me.P2.X, Me.P2.Y, Me.P3.X, Me.P3.Y,
                    Me.C0.X, Me.C0.Y, Me.Radius)
        Dim P(3) As sPoint2D
        P(1) = Me.P1
        P(2) = Me.P2
        P(3) = Me.P3
        Dim I As Integer
        For I = 1 To 3
            P(I).Move(-Me.C0.X, -Me.C0.Y)
        Next I
        Dim A0 As Double
        Dim A1 As Double
        Dim A2 As Double
        Dim CosA0 As Double
        Dim SinA0 As Double
        ' The result of xApp.CalculateAngle2D is used as radians: it feeds Cos and Sin directly
        ' and goes through RadToDeg afterwards.
        A0 = xApp.CalculateAngle2D(P(1).X, P(1).Y)
        CosA0 = Cos(A0)
        SinA0 = Sin(A0)
        For I = 1 To 3
            P(I).Rotate(CosA0, SinA0)
        Next I
        A0 = xApp.RadToDeg(A0)
        A1 = xApp.RadToDeg(xApp.CalculateAngle2D(P(2).X, P(2).Y))
        A2 = xApp.RadToDeg(xApp.CalculateAngle2D(P(3).X, P(3).Y))
        ' When the relative end angle A1 is below the relative middle angle A2, the sweep becomes
        ' 360 - A1 and the start moves back from A0 by that amount; otherwise the sweep is A1 and
        ' the start is A0.
        If A1 < A2 Then
            A1 = 360 - A1
            Me.SweepAngle = A1
            Me.StartAngle = A0 - A1
        Else
            Me.SweepAngle = A1
            Me.StartAngle = A0
        End If
    End Sub
    ''' <summary>
    ''' Keeps the same points but runs them the other way: start 30 with sweep 60 becomes start 90
    ''' with sweep -60.
    ''' </summary>
    Sub Reverse()
        Me.StartAngle += Me.SweepAngle
        Me.SweepAngle = -Me.SweepAngle
    End Sub
    ''' <summary>
    ''' Takes each point's angle about the centre and mirrors it as 360 minus the counterclockwise
    ''' angle. The angles are sorted so that Angle1 is the smaller, and Flip records whether the
    ''' sort or a wrap through 0 swapped the order of P1 and P2. Where Angle3 falls decides between
    ''' the direct span and the wrapped span. The result is mirrored back, and reversed if Flip is
    ''' set, so the arc runs from P1 to P2.
    ''' </summary>
    Sub GenerateArcDataOlD()

        Dim X1, Y1, X2, Y2, X3, Y3 As Double
        Dim Angle1, Angle2, Angle3, TempAngle As Double
        Dim CX, CY As Double

        Dim Flip As Boolean
        X1 = Me.P1.X : Y1 = Me.P1.Y
        X2 = Me.P2.X : Y2 = Me.P2.Y
        X3 = Me.P3.X : Y3 = Me.P3.Y


        FindCircle(X1, Y1, X2, Y2, X3, Y3, CX, CY, Me.Radius)
        Angle1 = 360 - CalCulateAngle2(X1 - CX, Y1 - CY) * 180 / PI
        Angle2 = 360 - CalCulateAngle2(X2 - CX, Y2 - CY) * 180 / PI
        Angle3 = 360 - CalCulateAngle2(X3 - CX, Y3 - CY) * 180 / PI
        If Angle2 < Angle1 Then
            TempAngle = Angle2 : Angle2 = Angle1 : Angle1 = TempAngle
            Flip = True
        End If

        ' Angle3 outside both ends means the arc through P3 crosses 0 degrees, so it starts at the
        ' larger angle and sweeps 360 - Angle2 + Angle1, which also swaps which point it starts
        ' from.
        If Angle3 > Angle1 And Angle3 > Angle2 Then
            Me.StartAngle = Angle2
            Me.SweepAngle = 360 - Angle2 + Angle1
            Flip = Not Flip
        Else
            If Angle3 < Angle1 And Angle3 < Angle2 Then
                Me.StartAngle = Angle2
                Me.SweepAngle = 360 - Angle2 + Angle1
                Flip = Not Flip
            Else
                Me.StartAngle = Angle1
                Me.SweepAngle = Angle2 - Angle1
            End If
        End If
        ' With centre (0, 0), P1 = (1, 0), P2 = (-1, 0) and P3 = (0, 1), the mirrored angles are
        ' 360, 180 and 270. The sort swaps them to 180 and 360 and sets Flip, and 270 lies
        ' between, giving start 180 and sweep 180. Mirroring gives start 180 and sweep -180, and
        ' the flip yields start 0 and sweep 180, passing P3 at 90.
        Me.StartAngle = 360 - Me.StartAngle
        Me.SweepAngle = -Me.SweepAngle
        If Flip Then
            Me.StartAngle = Me.StartAngle + Me.SweepAngle
            Me.SweepAngle = -Me.SweepAngle
        End If
        ' C0 is set only here because FindCircle wrote the centre to locals; collinear input
        ' leaves C0 at P1 with Radius 0.
        Me.C0.X = CX
        Me.C0.Y = CY

    End Sub
    ''' <summary>
    ''' Reads the layout written by WriteSelf: a ClassVersion, then each point, the scalars and
    ''' Drawprops, using the same keys in the same order. Only version 1 passes the check; any other
    ''' value, including 0 or a negative, raises an Incompatible exception before any geometry is
    ''' read.
    ''' </summary>
    Friend Sub ReadSelf(ByVal stream As ZENLELIXCommon.IStreamRead) Implements ZENLELIXCommon.IFileIO.ReadSelf
        If stream Is Nothing Then
            Throw New ZENLELIXCommon.cException(cException.eType.FileIONothing)
        End If
        Dim tmp As Integer

        Dim st As ZENLELIXCommon.IStreamRead = stream

        st.ReadStart()
        st.Read("ClassVersion", tmp)

        Dim compat As Integer
        If tmp > 0 AndAlso tmp <= 1 Then
            compat = cException.eCompatibility.Upward
        Else
            compat = cException.eCompatibility.Tooold
        End If
        If compat <> cException.eCompatibility.Upward Then
            Throw New ZENLELIXCommon.cException(cException.eType.Incompatible)
        End If

        If tmp <= 1 Then
            Dim extclassid As Integer = 0
            Dim extclassname As String = ""
            'Read other data.
            st.Read("P0.X", P0.X)
            st.Read("P0.Y", P0.Y)

            st.Read("P1.X", P1.X)
            st.Read("P1.Y", P1.Y)

            st.Read("P2.X", P2.X)
            st.Read("P2.Y", P2.Y)

            st.Read("P3.X", P3.X)
            st.Read("P3.Y", P3.Y)

            st.Read("P4.X", P4.X)
            st.Read("P4.Y", P4.Y)

            st.Read("C0.X", C0.X)
            st.Read("C0.Y", C0.Y)
            st.Read("Radius", Radius)
            st.Read("StartAngle", StartAngle)
            st.Read("SweepAngle", SweepAngle)
            st.Read("SegXBefore", SegXBefore)
            st.Read("SegXAfter", SegXAfter)
            ' Drawprops reads its own block from the same stream, so it must stay between the last
            ' scalar and ReadEnd, matching WriteSelf.
            Drawprops.ReadSelf(stream)

        Else
            Throw New ZENLELIXCommon.cException(cException.eType.Incompatible)
        End If
        st.ReadEnd()

        st = Nothing

    End Sub
    ''' <summary>
    ''' Writes the type name as the block header, ClassVersion 1, and then the fields in the exact
    ''' order ReadSelf expects; adding or reordering a field needs the same change in ReadSelf and a
    ''' version value that ReadSelf accepts.
    ''' </summary>
    Friend Sub WriteSelf(ByVal stream As ZENLELIXCommon.IStreamWrite) Implements ZENLELIXCommon.IFileIO.WriteSelf
        If stream Is Nothing Then
            Throw New ZENLELIXCommon.cException(cException.eType.FileIONothing)
        End If

        Dim st As ZENLELIXCommon.IStreamWrite = stream

        st.WriteStart(Me.GetType.ToString)
        st.Write("ClassVersion", 1)


        st.Write("P0.X", P0.X)
        st.Write("P0.Y", P0.Y)

        st.Write("P1.X", P1.X)
        st.Write("P1.Y", P1.Y)

        st.Write("P2.X", P2.X)
        st.Write("P2.Y", P2.Y)

        st.Write("P3.X", P3.X)
        st.Write("P3.Y", P3.Y)

        st.Write("P4.X", P4.X)
        st.Write("P4.Y", P4.Y)

        st.Write("C0.X", C0.X)
        st.Write("C0.Y", C0.Y)
        st.Write("Radius", Radius)
        st.Write("StartAngle", StartAngle)
        st.Write("SweepAngle", SweepAngle)
        st.Write("SegXBefore", SegXBefore)
        st.Write("SegXAfter", SegXAfter)
        Drawprops.WriteSelf(stream)
        st.WriteEnd()

        st = Nothing

    End Sub
    Property ArrowEnd() As sArrowHead Implements iGraphicEntity2D.ArrowEnd
        Get

        End Get
        Set(ByVal value As sArrowHead)

        End Set
    End Property
    Property ArrowStart() As sArrowHead Implements iGraphicEntity2D.ArrowStart
        Get

        End Get
        Set(ByVal value As sArrowHead)

        End Set
    End Property
    Property DisplayTag() As String Implements iGraphicEntity2D.DisplayTag

        Get
            Return ""
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    ''' <summary>
    ''' Wraps the same Drawprops field that Draw2D copies for its pen.
    ''' </summary>
    Property DrawProperties() As sDrawProperties Implements iGraphicEntity2D.DrawProperties
        Get
            Return Drawprops
        End Get
        Set(ByVal value As sDrawProperties)
            Drawprops = value
        End Set
    End Property

    Property Edited() As Boolean Implements iGraphicEntity2D.Edited
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Property IsAlive() As Boolean Implements iGraphicEntity2D.IsAlive
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Property Tag() As String Implements iGraphicEntity2D.Tag
        Get
            Return ""

        End Get
        Set(ByVal value As String)

        End Set
    End Property
    Property TextProperties() As sTextProperties Implements iGraphicEntity2D.TextProperties
        Get

        End Get
        Set(ByVal value As sTextProperties)

        End Set
    End Property
    Public ReadOnly Property CanSkip As Boolean Implements IFileIO.CanSkip
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Matches the header that WriteSelf passes to WriteStart.
    ''' </summary>
    Public ReadOnly Property ClassID As String Implements IFileIO.ClassID
        Get
            Return Me.GetType.ToString
        End Get
    End Property

    ''' <summary>
    ''' Copies the points through their Duplicate methods and assigns the scalars and Drawprops, so
    ''' every serialised field carries over to the new arc.
    ''' </summary>
    Public Function Duplicate() As cCircularArc
        Dim dup As New cCircularArc
        With dup
            .P0 = Me.P0.Duplicate
            .P1 = Me.P1.Duplicate
            .P2 = Me.P2.Duplicate
            .P3 = Me.P3.Duplicate
            .P4 = Me.P4.Duplicate

            .C0 = Me.C0.Duplicate

            .Radius = Me.Radius
            .StartAngle = Me.StartAngle
            .SweepAngle = Me.SweepAngle

            .SegXBefore = Me.SegXBefore
            .SegXAfter = Me.SegXAfter

            .Drawprops = Me.Drawprops


        End With

        Duplicate = dup
    End Function
    Public Function EntityType() As String Implements iGraphicEntity2D.EntityType
        EntityType = ""
    End Function
    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo

    End Function
    ''' <summary>
    ''' Absolute arc length in world units; Radius 2 with SweepAngle -90 gives π.
    ''' </summary>
    Public Function GetLength() As Double
        Return Abs(Radius * SweepAngle * Math.PI / 180)
    End Function
    ''' <summary>
    ''' Cuts out the piece between two fractions of the sweep, measured from StartAngle in the arc's
    ''' own direction. With StartAngle 10 and SweepAngle 100, fractions 0.25 and 0.75 give start 35
    ''' and sweep 50. The piece shares C0 and Radius and is built by the direct constructor, so its
    ''' endpoint fields are not derived.
    ''' </summary>
    Public Function ArcPart(ByVal inRelstart As Double, ByVal inRelEnd As Double) As cCircularArc
        Dim StartAng As Double = StartAngle + SweepAngle * inRelstart
        Dim Sweep As Double = SweepAngle * (inRelEnd - inRelstart)
        Dim Arc As New cCircularArc(C0, Radius, StartAng, Sweep)
        ArcPart = Arc
    End Function
End Class
End Namespace
