Imports System.Drawing
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D

  <ZENLELIX.ZENLELIXCommon.cClassID("28b2ca1f-635c-442b-bc75-d528335a582b")> _
  Partial Public Class cPolygon2D : Implements iGraphicEntity2D, IComparable

#Region "PUBLIC Variable Declarations______________________________________"

    Public IDName As String                   'user given name
    Public ParentID As String
    ''' <summary>
    ''' Points is 1-based, with slot 0 unused. Closed outlines repeat the first point at the end.
    ''' </summary>
    Public Points As cPoints2D                'points defining the shape
    Public CurveSegments As cCurveSegments
    Public TopOrder As Integer
    Public DispTag As String
    Public IsHole As Boolean                  'set for holes
    Public Alive As Boolean
    Public Selected As Boolean
    Public DrawProps As sDrawProperties       'Draw Properties
    Public LevelZ As Double                   'average z for the polygon
    Public ShowOutlines As Boolean
    Public ShapeType As BasicShapeTypes
    Public Tag As String
    Public XMLTag As String
    Public Factor1 As Double                 'Factor used for a purpose
    Public Factor2 As Double                 'Factor used for a purpose
    '

#End Region

#Region "BEGIN CONSTRUCTOR CODE _______________________________________________"
    '
    'Purpose: This Constructor generates an empty shape
    '
    Public Sub New()
      Me.New(True)

    End Sub
    '
    'Purpose: Initialize a cPolygon2D with the given number of points.
    '
    Public Sub New(ByVal inNPoint As Integer)
      '
      Me.New(True)
      '
      Points = New cPoints2D(inNPoint)
      '
    End Sub
    '
    Public Sub New(ByVal inRect As cRectangle2D)

      Me.New(True)
      With inRect
        ' Five points, the last repeating the first, close the outline. With GetX2 > X1 and GetY2
        ' > Y1, this order gives a positive ComputeArea, which CheckAndFix keeps.
        Points = New cPoints2D(5)
        Points(1) = New sPoint2D(.X1, .Y1)
        Points(2) = New sPoint2D(.X1, .GetY2)
        Points(3) = New sPoint2D(.GetX2, .GetY2)
        Points(4) = New sPoint2D(.GetX2, .Y1)
        Points(5) = New sPoint2D(.X1, .Y1)
      End With

    End Sub
    '
    '
    Public Sub New(ByVal inCirc As cCircle2D, Optional ByVal inNPt As Integer = 15)

      Me.New(True)
      Points = inCirc.GetPoints(0, 360 - 360 / inNPt, inNPt)

    End Sub
    '
    Public Sub New(ByVal inPts() As sPoint2D)

      Me.New(True)
      Dim HI As Integer = inPts.GetUpperBound(0)
      ' Points is 1-based, so inPts(0) is not copied; the new array keeps the same upper bound.
      ReDim Points.Points(HI)
      For I As Integer = 1 To HI
        Points(I) = inPts(I)
      Next I

    End Sub
    '
    Public Sub New(ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D, ByVal inPt3 As sPoint2D)

      Me.New(True)
      Dim N As Integer = 4
      ' Four points, the last repeating the first, close the triangle.
      ReDim Points.Points(N)
      Points(1) = inPt1
      Points(2) = inPt2
      Points(3) = inPt3
      Points(4) = inPt1

    End Sub
    '
    '
    '
    Public Sub New(ByVal inP As System.Drawing.Drawing2D.GraphicsPath, Optional inFactor As Double = 1.0)

      Me.New(True)
      Dim I As Integer
      Dim J As Integer
      Dim PPts() As System.Drawing.PointF

      ' These calls change the caller's path: the figure is closed and curves become line
      ' segments, so PathPoints holds only vertices.
      inP.CloseFigure()
      inP.Flatten()

      PPts = inP.PathPoints
      J = PPts.GetUpperBound(0)
      ReDim Points.Points(J + 1)
      For I = 0 To J
        ' Dividing by inFactor maps path units back; with inFactor 1000, a path X of 2500 becomes
        ' 2.5.
        Points.Points(I + 1).X = PPts(I).X / inFactor
        Points.Points(I + 1).Y = PPts(I).Y / inFactor
      Next I

    End Sub
    '
#End Region

#Region "Public Constructors"
    '
    Public Sub MakeFromLineAlongX(ByVal inLine As cLine2D, ByVal inYBelow As Double, ByVal inYAbove As Double, Optional ByVal inIsHole As Boolean = False)

      ' Only the X of the line's points is used; the Y limits come from inYBelow and inYAbove.
      Points = New cPoints2D(5)

      With inLine
        Points(1) = New sPoint2D(.Pt1.X, inYBelow, .Pt1.W)
        Points(2) = New sPoint2D(.Pt1.X, inYAbove, .Pt1.W)
        Points(3) = New sPoint2D(.Pt2.X, inYAbove, .Pt2.W)
        Points(4) = New sPoint2D(.Pt2.X, inYBelow, .Pt2.W)
        Points(5) = New sPoint2D(.Pt1.X, inYBelow, .Pt1.W)
      End With

      ' LevelZ is the mean W of the ends; W 2 and 4 give 3.
      LevelZ = (inLine.Pt1.W + inLine.Pt2.W) / 2

      IsHole = inIsHole
      Alive = True

    End Sub
    '
    'Purpose: Add Points by sweeping a line both above and below
    '         to generate a polygon
    '
    Public Sub MakeFromLine(ByVal inLine As cLine2D, ByVal inYBelow As Double, ByVal inYAbove As Double, _
                           Optional ByVal inIsHole As Boolean = False)
      Dim Angle As Double = inLine.AngleDeg
      Dim Lgth As Double = inLine.Length()

      ' The rectangle is built in the line's own frame, with X from 0 to the length and Y from
      ' inYBelow to inYAbove. It is then rotated and moved onto the line, as AlignFromOriginToLine
      ' does.
      Points = New cPoints2D(5)

      With inLine
        'For a polygon line pt1 is defined as Location of the line with button
        'line being origin are in length direction.
        Points(1) = New sPoint2D(0.0, inYBelow, .Pt1.W)
        Points(2) = New sPoint2D(0.0, inYAbove, .Pt1.W)
        Points(3) = New sPoint2D(Lgth, inYAbove, .Pt2.W)
        Points(4) = New sPoint2D(Lgth, inYBelow, .Pt2.W)
        Points(5) = New sPoint2D(0.0, inYBelow, .Pt1.W)
      End With

      IsHole = inIsHole
      Points.Rotate(-Angle)
      Points.Move(inLine.Pt1.X, inLine.Pt1.Y)
      Alive = True
    End Sub
    '
    '
    Public Sub MakeFromLine(ByVal inLine As cLine2D, ByVal inYBelow As Double, ByVal inYAbove As Double, _
                            ByVal inStartOffset As Double, ByVal inEndOffset As Double, _
                            Optional ByVal inIsHole As Boolean = False)
      Dim Angle As Double = inLine.AngleDeg
      Dim Lgth As Double = inLine.Length()

      Points = New cPoints2D(5)
      '
      With inLine
        'For a polygon line pt1 is defined as Location of the line with button
        'line being origin are in length direction.
        Points(1) = New sPoint2D(inStartOffset, inYBelow, .Pt1.W)
        Points(2) = New sPoint2D(inStartOffset, inYAbove, .Pt1.W)
        ' The offsets trim the ends: length 10 with offsets 1 and 2 gives X from 1 to 8 before
        ' rotation.
        Points(3) = New sPoint2D(Lgth - inEndOffset, inYAbove, .Pt2.W)
        Points(4) = New sPoint2D(Lgth - inEndOffset, inYBelow, .Pt2.W)
        Points(5) = New sPoint2D(inStartOffset, inYBelow, .Pt1.W)
      End With

      IsHole = inIsHole
      Points.Rotate(-Angle)
      Points.Move(inLine.Pt1.X, inLine.Pt1.Y)
      Alive = True
    End Sub
#End Region
    '
#Region "PUBLIC Method Declarations"
    '

#Region "Set Data Methods" '___________________________________________________
    '
    'Clips the shape by another polygon returning the intersecting area.
    '
    '
    Public Function ClipPolygon(ByVal inPg As cPolygon2D) As cPolygons2D
      '
      Dim I As Integer
      Dim N As Integer
      Dim N1 As Integer
      Dim N2 As Integer
      Dim Pg As cPolygons2D
      Dim P As sPoint2D
      Dim pgArray() As cPolygons2D
      Dim Lines As cLines2D

      ' CheckAndFix changes both this polygon and inPg in place: it cleans their points, closes
      ' them and may reverse their order.
      CheckAndFix()
      inPg.CheckAndFix()

      Pg = New cPolygons2D()
      Pg.Add(Duplicate)
      Pg.Add(inPg.Duplicate)

      ' With no height limit, strips are cut only at the vertex levels of the two shapes. Each
      ' piece is a trapezoid or triangle, so its centroid lies inside it.
      pgArray = Pg.GetStripMesh(Double.MaxValue)
      N1 = pgArray(2).Count
      '
      For I = 1 To N1
        pgArray(2).Polygons(I).Alive = False
        P = pgArray(2).Polygons(I).Centroid
        ' A piece is kept only when its centroid is inside both shapes, which makes the kept
        ' pieces the overlap.
        If Me.CheckPointInside(P) And inPg.CheckPointInside(P) Then pgArray(2).Polygons(I).Alive = True
      Next I

      N2 = N1
      ' The array is sized for every piece and trimmed once the kept count is known.
      Pg = New cPolygons2D(N2)
      N2 = 0
      For I = 1 To N1
        If pgArray(2).Polygons(I).Alive Then
          N2 = N2 + 1
          Pg.Polygons(N2) = pgArray(2).Polygons(I)
        End If
      Next I

      ReDim Preserve Pg.Polygons(N2)
      ' The kept pieces are joined back into outlines through their edge lines, split where they
      ' cross and with identical lines removed.
      Lines = Pg.GetLines
      Lines.DevideForSelfIntersections(False)
      Lines.RemoveIdenticals()
      Pg.Polygons = Lines.GetClosedPathsNov2008(100).Polygons

      For I = 1 To Pg.Count
        Pg.Polygons(I).RemoveIntermediatePoints()
        ' Each result piece takes inPg's attributes, not this polygon's.
        Pg.Polygons(I).CopyAttributesFrom(inPg)
      Next I

      ClipPolygon = Pg

    End Function
    '
    '
    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntity2D.Rotate

      ' A zero angle leaves the points untouched.
      If Not inAngle = 0 Then
        Dim Cos As Double = Math.Cos(inAngle / PI180)
        Dim Sin As Double = Math.Sin(inAngle / PI180)
        Points.Rotate(Cos, Sin)
        CurveSegments.Rotate(Cos, Sin)
      End If
    End Sub
    '
    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntity2D.Rotate

      ' These two values reach the same overload that Rotate(inAngle) gives its cosine and sine,
      ' so callers pass a cosine and sine pair here, as ClipLine does.
      Points.Rotate(inCX, inCY)
      CurveSegments.Rotate(inCX, inCY)
    End Sub
    '
    '
    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Scale

      ' Scaling is about the origin, so a shape away from the origin also moves.
      Points.Scale(inDx, inDy)
      CurveSegments.Scale(inDx, inDy)

    End Sub
    '
    '''Purpose: Scales the group of shapes so that each item in the group fits within the 
    ''''         the supplied rectangle.
    '''Inputs:   inRect - Rectangle to which shapes are scaled
    ''''         inKeepAspect - Keep Aspect Ratio OR Scale independently in X & Y to 
    ''''                        exactly fit bounds
    '''Outputs:  None
    '''Calls:    GetBounds, Scale, Move, Width, MidX, MidY
    '''Called By: Various
    ''''Assumptions: None
    ''''
    Public Sub ScaleToFitInRectangle(ByVal inRect As cRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle
      '
      Dim B As New sBounds2D(0.0)
      Dim dX As Double
      Dim dY As Double
      '
      '---Get the Bounds to figure a scale factor
      UpdateBounds(B)

      If inKeepAspect Then
        '
      Else
        If (B.Width > 0) Then
          dX = inRect.Width / B.Width
        End If
        If (B.Height > 0) Then
          dY = inRect.Height / B.Height

        End If
        '
        Dim MidX As Double = inRect.GetMidX
        Dim MidY As Double = inRect.GetMidY
        ' Scale works about the origin, so the bounds centre is moved there first, then scaled,
        ' then moved to the rectangle centre. Bounds 2 wide and 1 high fitted to a 10 by 10
        ' rectangle scale by 5 in X and 10 in Y.
        If Not IsEqual(dX, 1) Or Not IsEqual(dY, 1) Then
          '-> First move to zero center
          Me.Move(-B.MidX, -B.MidY)
          '-> Scale
          Me.Scale(dX, dY)
          '-> Move to center of Rectangle
          Me.Move(MidX, MidY)
        Else
          '-> Same size, just move
          Me.Move(MidX - B.MidX, MidY - B.MidY)
        End If
      End If

    End Sub
    '
    '-----SELECTION METHODS  ICOMMANDABLE ###################################
    '###
    '--Mouse Look
    Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint
      '
      If CheckPointInside(New sPoint2D(inX, inY)) Then
        ' A hit sets Selected, but a miss never clears it; on a miss the result is False.
        Selected = True
        SelectAtPoint = True
      End If
    End Function
    '
    Public Function SelectInRectangle(ByVal inRect As cRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle
      Dim B As sBounds2D = GetBounds()
      Return inRect.CheckPointInside(New sPoint2D(B.MinX, B.MinY)) And inRect.CheckPointInside(New sPoint2D(B.MaxX, B.MaxY))
    End Function
    '
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Move

      ' Points and CurveSegments move together, because Draw2D draws from CurveSegments whenever
      ' HasCurves is True.
      Points.Move(inDx, inDy)
      CurveSegments.Move(inDx, inDy)

    End Sub
    '
    Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub
    '
    Public Sub Clip(ByVal inPg As cPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub
    '
    Public Sub Clip(ByVal inRect As cRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

    End Sub
    '
    '
#End Region '_________________________________________________________________
    '
#Region "Graphical Methods" '___________________________________________________
    '
    'Purpose: Draws grid lines on a polygon, either horizontal or vertical
    '         Does not project in 2D
    '
    Public Sub DrawHatchLines(ByVal inDir As cLine2D, ByVal inSpacing As Double)


    End Sub
    '
    Public Sub DrawHatchLines(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI, ByVal inDrawProps As sDrawProperties _
                              , ByVal inDir As cLine2D, ByVal inSpacing As Double _
                              , ByVal inArrow1 As sArrowHead, ByVal inArrow2 As sArrowHead)

      Dim Arw As sArrowHead
      Dim Lins As cLines2D
      Dim L As cLine2D
      Dim Pen As Pen
      Dim Brush As Brush

      Dim Angle As Double = inDir.AngleDeg
      '
      Dim X0 As Double = inDir.Pt1.X
      Dim Y0 As Double = inDir.Pt1.Y
      Dim Pg As cPolygon2D = Me.Duplicate
      Dim B As New sBounds2D(0.0)

      ' A copy is moved so inDir.Pt1 is the origin and turned by the line angle. The grid is then
      ' built along the axes from its bounds and turned and moved back.
      Pg.Move(-X0, -Y0)
      Pg.Rotate(Angle)
      Pg.UpdateBounds(B)
      Lins = New cLines2D()
      Lins.MakeGridLines(B.Width, B.Height, inSpacing, 0.0)

      Lins.Rotate(-Angle)
      Lins.Move(X0, Y0)
      Pen = inDrawProps.GetPen()
      Brush = inDrawProps.GetBrush()
      For I As Integer = 1 To Lins.Count
        Lins.Lines(I).DrawProps = inDrawProps
        Lins.Item(I).Draw2D(inPaper, inViewer)
        If (inArrow1.HeadType <> eArrowHeadTypes.None) Then
          inArrow1.Draw2D(inPaper, inViewer, Lins.Lines(I).Pt1, True, 90.0 + Angle, inDrawProps.LineColor, Pen, Brush)
        End If
        If (inArrow2.HeadType <> eArrowHeadTypes.None) Then
          inArrow2.Draw2D(inPaper, inViewer, Lins.Lines(I).Pt2, True, 270.0 + Angle, inDrawProps.LineColor, Pen, Brush)
        End If
      Next

    End Sub

    '
    ' Draws polygon ussing the 2D
    '
    Public Sub Draw2D(ByVal inPaper As System.Drawing.Graphics _
                      , ByVal inViewer As cGraphicViewerGDI) Implements iGraphicEntity2D.Draw2D

      Dim StripPath As System.Drawing.Drawing2D.GraphicsPath
      Dim pts As cPoints2D
      Dim PFs() As System.Drawing.PointF


      Dim N As Integer
      Dim I As Integer
      '
      If (DrawProps.Visible And Alive) Then
        '
        If (HasCurves()) Then
          ' HasCurves is False when every segment is Linear, so such shapes take the Points branch
          ' below.
          StripPath = New System.Drawing.Drawing2D.GraphicsPath
          '
          For I = 1 To CurveSegments.Count()
            pts = CurveSegments.Items(I).GetBasePoints()
            Select Case CurveSegments.Items(I).CurveType
              Case CurveTypes.Linear
                StripPath.AddLine(inViewer.ProjectedToDevice(pts.Points(1)) _
                                  , inViewer.ProjectedToDevice(pts.Points(2)))

              Case CurveTypes.CubicBezierSegs
                ReDim PFs(pts.Count - 1)
                For N = 1 To pts.Count
                  PFs(N - 1) = inViewer.ProjectedToDevice(pts.Points(N))
                Next N
                StripPath.AddCurve(PFs)

              Case CurveTypes.ArcSegment
                Dim Arc As cCircularArc = CurveSegments.Items(I).GetArc()
                Dim R As System.Drawing.RectangleF
                R = Arc.GetRectangleF(inViewer, CurveSegments.Items(I).Offset)
                ' GDI+ AddArc angles run clockwise, so both angles are negated.
                StripPath.AddArc(R, -Arc.StartAngle, -Arc.SweepAngle)

              Case CurveTypes.Polyline
                ReDim PFs(pts.Count - 1)
                For N = 1 To pts.Count
                  PFs(N - 1) = inViewer.ProjectedToDevice(pts.Points(N))
                Next N
                StripPath.AddLines(PFs)

            End Select
          Next I

          ' Fill, texture and outline are drawn in that order, so the outline paints over both
          ' fills. An exception from GDI+ in any step is dropped, and the brush or pen is still
          ' disposed.
          If (DrawProps.Filled) Then
            Dim Brush As System.Drawing.Brush = DrawProps.GetBrush()
            Try
              inPaper.FillPath(Brush, StripPath)
            Catch ex As Exception

            End Try
            Brush.Dispose()
          End If


          If (DrawProps.TextureFile <> "") Then
            If (DrawProps.Textured) Then
              Dim TxBrush As System.Drawing.TextureBrush = DrawProps.GetTextureBrush()
              Try
                inPaper.FillPath(TxBrush, StripPath)
              Catch ex As Exception

              End Try
              TxBrush.Dispose()
            End If
          End If


          If (DrawProps.Outlined) Then
            Dim Pen As System.Drawing.Pen = DrawProps.GetPen()
            Try
              inPaper.DrawPath(Pen, StripPath)
            Catch ex As Exception

            End Try
            Pen.Dispose()
          End If

        Else
          Dim J As Integer = Points.Count()
          ' Without curves the outline is drawn from Points, and only when there are at least
          ' three points.
          If (J > 2) Then
            ReDim PFs(J - 1)
            For I = 1 To J
              PFs(I - 1) = inViewer.ProjectedToDevice(Points(I))
            Next I
            '
            If (DrawProps.Filled) Then
              Dim Brush As System.Drawing.Brush = DrawProps.GetBrush()
              Try
                inPaper.FillPolygon(Brush, PFs)
              Catch ex As Exception

              End Try
              Brush.Dispose()
            End If
            '
            '
            If (DrawProps.TextureFile <> "") Then
              If (DrawProps.Textured) Then
                Dim TxBrush As System.Drawing.TextureBrush = DrawProps.GetTextureBrush()
                Try
                  inPaper.FillPolygon(TxBrush, PFs)
                Catch ex As Exception

                End Try
                TxBrush.Dispose()
              End If
            End If
            '
            If (DrawProps.Outlined) Then
              Dim Pen As System.Drawing.Pen = DrawProps.GetPen()
              Try
                inPaper.DrawPolygon(Pen, PFs)
              Catch ex As Exception

              End Try
              Pen.Dispose()
            End If

          End If
        End If
      End If

    End Sub
    '
    '
    Public Sub DrawDirectionArrow(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI)

      Dim N As Integer = Points.Count()
      If N > 1 Then
        Dim Arrow As New sArrowHead(eArrowHeadTypes.Triangle)
        Dim Pen As Pen = DrawProps.GetPen()
        Dim Brush As Brush = DrawProps.GetBrush()
        Arrow.ScaleX = 1.5
        Arrow.ScaleY = 1.5
        Dim L As New cLine2D(Points(N - 1), Points(N))
        ' The arrow sits three quarters of the way along the last edge, from point N - 1 to point
        ' N, and points along it.
        Arrow.Draw2D(inPaper, inViewer, L.GetPointAtXFraction(0.75), False, -L.AngleDeg, DrawProps.LineColor, Pen, Brush)
        Pen.Dispose()
        Brush.Dispose()
      End If
    End Sub
    '
    '
    Public Function ClipLines(ByVal inLines As cLines2D) As cLines2D

      Dim I As Integer
      Dim N As Integer
      Dim L As cLines2D


      L = New cLines2D()
      N = inLines.Count()
      For I = 1 To N
        L.Add(Me.ClipLine(inLines(I)))
      Next I

      ClipLines = L

    End Function
    '
    '-------------------------------------------------------------------------------
    Public Function ClipLine(ByVal inLine As cLine2D) As cLines2D
      '
      Dim Cos As Double
      Dim Sin As Double
      Dim XInt As Double
      Dim Y0 As Double
      Dim AngleDeg As Double
      Dim NInt As Integer
      Dim I As Integer
      Dim N As Integer
      Dim K As Integer
      Dim Flag As Boolean
      Dim P As sPoint2D
      Dim P1 As sPoint2D
      Dim P2 As sPoint2D

      Dim L As cLine2D
      Dim Lins As cLines2D
      Dim Ints As cPoints2D
      Dim Pg2 As cPolygon2D

      'INTENT:........Clips an open or closed polygon by a line that is
      '               coincident with the polygon at one end.
      '
      'ASSUMES: Line may be due X or any arbitrary angle.
      '         Polygon is defined counter clockwise from the left with the
      '         exception that holes are defined clockwise from the left.
      '         It is assumed that line Pt1 is "attached" to the polygon. Vector from
      '         Pt1 to Pt2 defines the normal to the part of the polygon
      '         to be retained.
      'INPUT:     poly......plane polygon as a string of pts
      '         outpoly....working holder
      '         line.......line used to clip the polygon
      '                Pt1 is taken to be coincident with the polygon
      'OUTPUT:   poly......output is stored in the clipped polygon
      '
      'Test case: 1 poly When line angle > poly angle
      '           2 poly When line angle > 0 <poly angle
      '-------------------------------------------------------------------------------
      Pg2 = New cPolygon2D(0)
      L = inLine.Duplicate
      Ints = New cPoints2D(0)
      Lins = New cLines2D(0)
      Pg2 = Me.Duplicate
      XInt = inLine.Pt1.X
      Y0 = inLine.Pt1.Y
      AngleDeg = inLine.AngleDeg
      xApp.DirectionCosinesForAngle(AngleDeg, Cos, Sin)

      'Rotate the line and polygon so that the line is along x
      L.Move(-XInt, -Y0)
      ' The polygon copy is moved so inLine.Pt1 is the origin and rotated so the line lies along
      ' the positive X axis; every test below works in that frame.
      Pg2.Move(-XInt, -Y0)
      If Not AngleDeg = 0.0 Then
        L.Rotate(Cos, Sin)
        Pg2.Rotate(Cos, Sin)
      End If

      'Find the intersection of all segments with X axis greater than
      'zero then sort along Y direction from small to large.
      'QUESTION: If the line and polygon end at the line pt 1, do we need
      'to add this pt to the intersection list. - has not been done
      Ints = Pg2.IntersectionOnXAxis()
      'N.B. The first segment is assumed to start at pt1
      'for each intramural pt, if past Y is positive and pt
      'in loop is one where the next pt is zero, skip it.

      Ints.SortByCordinate("X", False)
      N = Ints.Count
      ' With fewer than two crossings there is no span to keep, so an empty set is returned.
      If N < 2 Then
        NInt = 0
        Lins.Lines = New cLine2D(NInt) {}
        ClipLine = Lins
        Return ClipLine
      End If
      ' A span from an "Up" crossing to the next "Dn" crossing is a candidate. Reversing the point
      ' order swaps the tags, so the orientation decides which spans are found.
      For I = 1 To N - 1
        P = Ints(I)
        P1 = Ints(I + 1)
        'NOTE: Count number of alternating pts from up to down. Number must be even,
        'If past pt is up and current pt is down then any point that stays down 
        'is OK as long as one pt on the next segment starts on the dline.
        'If past pt is up and current pt is down Count number of intervening pts
        'to see whether this is an even number
        If P.Tag = "Up" And P1.Tag = "Dn" Then
          Flag = False
          ' The span is skipped when a polygon edge lies on the axis with both ends matching the
          ' pair within PointMerge, since that span is an edge, not interior.
          For K = 1 To Pg2.Points.Count - 1
            P2 = Pg2.Points(K)
            If IsEqual(P2.Y, 0.0, xApp.App.Tol.PointMerge) And IsEqual(Pg2.Points(K + 1).Y, 0.0, xApp.App.Tol.PointMerge) Then
              If ((IsEqual(Ints(I).X, Pg2.Points(K).X, xApp.App.Tol.PointMerge) And IsEqual(Ints(I + 1).X, Pg2.Points(K + 1).X, xApp.App.Tol.PointMerge)) _
                  Or (IsEqual(Ints(I).X, Pg2.Points(K + 1).X, xApp.App.Tol.PointMerge) And IsEqual(Ints(I + 1).X, Pg2.Points(K).X, xApp.App.Tol.PointMerge))) Then
                Flag = True
                Exit For
              End If
            End If
          Next K
          If Not Flag Then
            P1 = Ints(I)
            P2 = Ints(I + 1)
            If P1.X <= 0.0 And P2.X >= 0.0 Or P1.X >= 0.0 And P2.X <= L.Pt2.X _
                Or P1.X >= 0.0 And P1.X <= L.Pt2.X Then
              NInt = NInt + 1
              ReDim Preserve Lins.Lines(NInt)
              Lins.Lines(NInt) = New cLine2D()
              ' The span is trimmed to the line: it starts at the larger of L.Pt1.X and the first
              ' crossing, and ends at the smaller of L.Pt2.X and the second.
              If L.Pt1.X < Ints(I).X Then
                Lins.Lines(NInt).Pt1 = Ints(I)
              Else
                Lins.Lines(NInt).Pt1 = L.Pt1
              End If
              If L.Pt2.X > Ints(I + 1).X Then
                Lins.Lines(NInt).Pt2 = Ints(I + 1)
              Else
                Lins.Lines(NInt).Pt2 = L.Pt2
              End If
            End If
          End If
        End If
      Next I
      '
      'Rotate resulting pts back to original orientation for output
      If (Not AngleDeg = 0.0) Then
        ' The spans are rotated by the opposite angle and moved back by the same offsets,
        ' reversing the steps at the start.
        Dim RAngleDeg As Double = -AngleDeg
        xApp.DirectionCosinesForAngle(RAngleDeg, Cos, Sin)
        Lins.Rotate(Cos, Sin)

      End If
      'Move by supplied deltas to return to original position
      Lins.Move(XInt, Y0)

      ClipLine = Lins

    End Function
    '
#End Region '_________________________________________________________________
    '
#Region "PUBLIC FileIO Methods" '_________________________________________________
    '
    Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis

      Points.FlipAboutAxis(inAxis, True)

    End Sub
    '
    Public Sub FlipAboutLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.FlipAboutLine

      Points.FlipAboutLine(inLine, True)

    End Sub
    '
    Public Sub AlignFromOriginToLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.AlignFromOriginToLine
      '
      'INTENT:........Rotate and move points to align points on the reference line
      '               such that 1 pt on the reference lineis at 0,0pt and 2 pt
      '               is at 0,reference line length.
      'ASSUMES:       Assumes points defined in the local ref frame are being aligned 
      '               to the curret project axes.
      '-------------------------------------------------------------------------------
      Rotate(-inLine.AngleDeg)
      ' Rotating before moving keeps the origin fixed during the rotation, so a shape built at the
      ' origin is mapped onto the line.
      Move(inLine.Pt1.X, inLine.Pt1.Y)

    End Sub
    '
    '
    Public Sub AlignFromLineToOrigin(ByVal inRefLine As cLine2D) Implements iGraphicEntity2D.AlignFromLineToOrigin
      '
      'INTENT:        Rotate and move points from the given reference doordinates to
      '               the reference line
      'NOTE:          Shear shape is not moved back to reference line. thus calcs
      '               will give while functions.
      'ASSUMES:       Assumes points defined in the local ref frame are being aligned 
      '               to the curret project axes.
      '(revisions) 04.12.06 Adding Method
      '-------------------------------------------------------------------------------
      'Move by supplied deltas to align with reference
      'Rotate to align with reference line

      Move(-inRefLine.Pt1.X, -inRefLine.Pt1.Y)
      ' This is the reverse of AlignFromOriginToLine: move first, then rotate, since rotation is
      ' about the origin.
      Rotate(inRefLine.AngleDeg)

    End Sub
    '
    Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) Implements iGraphicEntity2D.ReadFromXML
      Dim Tag As String
      Dim K As Integer
      Dim N As Integer

      ' Reading runs until the end tag or the end of file, and unknown tags are skipped. Alive is
      ' set only when the end tag is reached.
      While Not inFile.EOF
        inFile.ReadNextLine()
        Tag = inFile.TagText
        If Tag = "IDName" Then
          IDName = inFile.ValString
        ElseIf Tag = "DispTag" Then
          DispTag = inFile.ValString
        ElseIf Tag = "PointCount" Or Tag = "Count" Then
          N = inFile.ValInteger
          ' PointCount must come before the Point2D entries, since it replaces Points and K does
          ' not restart.
          Points = New cPoints2D(N)
        ElseIf Tag = "Point2D" Then
          K += 1
          ' Point2D entries fill Points from index 1 in file order.
          Points(K) = New sPoint2D(inFile.AttributesDouble(","))
        ElseIf Tag = "CurveSegments" Then
          CurveSegments.ReadFromXML(inFile, inFile.TagTextEnd)
        ElseIf Tag = "DrawProperties" Then
          DrawProperties = New sDrawProperties(inFile.AttributesString(","))
        ElseIf Tag = "Tag" Then
          Me.Tag = inFile.ValString
        ElseIf Tag = "/Polygon2D" Or Tag = inEndTag Then
          Alive = True
          Return
        End If
      End While

    End Sub
    '
    '##############################################
    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile

      inGRF.WritePolygon2D(Me)
      Return Nothing

    End Function
    '
    Public Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) Implements iGraphicEntity2D.WriteToXML

      Dim N As Integer
      Dim ND As Integer
      ' An empty XMLTag is set to "Polygon2D" on this object and stays set after writing.
      If XMLTag = "" Then XMLTag = "Polygon2D"
      ND = Points.Count
      With inFile
        .WriteNodeStart(XMLTag, inTabs)
        If Not IDName = "" Then .WriteValueLine("IDName", IDName, inTabs + 1)
        .WriteValueLine("PointCount", ND, inTabs + 1)
        For N = 1 To ND
          ' Only X and Y are written; W is not.
          .WriteAttributeLine("Point2D", inTabs + 1, "X", DblToStr(Points(N).X), "Y", DblToStr(Points(N).Y))
        Next
        If HasCurves() Then CurveSegments.WriteToXML(inFile, inTabs + 1)
        ' Draw properties are written only when DispTag is empty.
        If Not DispTag = "" Then .WriteValueLine("DispTag", DispTag, inTabs + 1) Else DrawProps.WriteToXML(inFile, inTabs + 1)
        If Not Tag = "" Then .WriteValueLine("Tag", Tag, inTabs + 1)
        .WriteNodeEnd(XMLTag, inTabs)

      End With

    End Sub
    '
    Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile

      Return Nothing

    End Function
    '
    'Purpose: Overriden function to read the member variables of the class
    '         from the stream object. It is assumed that stream has been
    '         primed to feed the variables.
    '
    Public Sub ReadSelf(ByVal stream As ZENLELIX.ZENLELIXCommon.IStreamRead)
      '
      Dim ClassVersion As Integer
      '
      'Check for valid stream
      If stream Is Nothing Then

        Throw New ZENLELIX.ZENLELIXCommon.cException _
           (ZENLELIX.ZENLELIXCommon.cException.eType.InValidStream)

      End If

      ' Fields are read in exactly the order WriteSelf writes them, so a change to one method
      ' needs the same change in the other.
      With stream
        '
        .ReadStart()
        'First variable should always be the version no for the class.
        'Version no will help enusre backward compatibility of the class
        .Read("ClassVersion", ClassVersion)
        ' Only version 1 is accepted. A new version needs this check widened along with a branch
        ' below.
        If ClassVersion <= 0 OrElse ClassVersion > 1 Then

          Throw New ZENLELIX.ZENLELIXCommon.cException _
             (ZENLELIX.ZENLELIXCommon.cException.eType.InValidStreamVersion)

        End If
        '
        If ClassVersion <= 1 Then

          Dim ShapeTypeStr As String = ""
          Dim I As Integer = 0

          '
          .Read("IDName", IDName)
          .Read("ParentID", ParentID)
          Points.ReadSelf(stream)
          CurveSegments.ReadSelf(stream)
          .Read("TopOrder", TopOrder)
          .Read("DispTag", DispTag)
          .Read("IsHole", IsHole)
          .Read("Alive", Alive)
          .Read("Selected", Selected)
          DrawProps.ReadSelf(stream)
          .Read("LevelZ", LevelZ)
          .Read("ShowOutlines", ShowOutlines)
          .Read("ShapeType", ShapeTypeStr)
          ' ShapeType is stored by name, so renumbering the enum does not break saved streams. A
          ' name that does not parse raises no error.
          [Enum].TryParse(Of BasicShapeTypes)(ShapeTypeStr, ShapeType)
          .Read("Tag", Tag)
          .Read("XMLTag", XMLTag)
          .Read("Factor1", Factor1)
          .Read("Factor2", Factor2)
        Else

          Throw New ZENLELIX.ZENLELIXCommon.cException _
             (ZENLELIX.ZENLELIXCommon.cException.eType.InValidStreamVersion)

        End If

        .ReadEnd()

      End With

    End Sub
    '
    'Purpose: Overriden function to write the member variables of the class
    '         into the stream object. It is assumed that stream has been
    '         primed to save the variables.
    '
    Public Sub WriteSelf(ByVal stream As ZENLELIX.ZENLELIXCommon.IStreamWrite)

      'Check for valid stream
      If stream Is Nothing Then

        Throw New ZENLELIX.ZENLELIXCommon.cException _
           (ZENLELIX.ZENLELIXCommon.cException.eType.InValidStream)

      End If

      ' Any new field goes at the same place here and in ReadSelf, with the written version raised
      ' to one ReadSelf accepts.
      With stream

        'Enter a ClassStart nesting level for the class
        .WriteStart(Me.GetType.ToString)

        '=============================================================================
        'When saving this is the only place I will update while changes are made
        'Version No will be incremented as the class's capabilities are expanded.
        'This will help in the interpretation of saved streams.
        '=============================================================================
        .Write("ClassVersion", 1)

        '==============================================================================
        'Dont save anything that is decided by the audience.
        '=============================================================================
        .Write("IDName", IDName)
        .Write("ParentID", ParentID)
        Points.WriteSelf(stream)
        CurveSegments.WriteSelf(stream)
        .Write("TopOrder", TopOrder)
        .Write("DispTag", DispTag)
        .Write("IsHole", IsHole)
        .Write("Alive", Alive)
        .Write("Selected", Selected)
        DrawProps.WriteSelf(stream)
        .Write("LevelZ", LevelZ)
        .Write("ShowOutlines", ShowOutlines)
        .Write("ShapeType", ShapeType.ToString)
        .Write("Tag", Tag)
        .Write("XMLTag", XMLTag)
        .Write("Factor1", Factor1)
        .Write("Factor2", Factor2)
        '
        'Enter a class end marker
        .WriteEnd()

      End With

    End Sub
    '
#End Region '_________________________________________________________________
    '
#Region "PUBLIC ACESSOR Method Declarations"
    '
#Region "IGraphicEntity2D Methods"
    '
    Public Property TextProperties As sTextProperties Implements iGraphicEntity2D.TextProperties
      '
      Get
        Return Nothing
      End Get
      Set(Value As sTextProperties)

      End Set
    End Property
    '
    ''---Property to display, Set and Get, as all IGraphicEntity2D - 1
    Property DisplayTag() As String Implements iGraphicEntity2D.DisplayTag
      Get
        Return Me.DispTag
      End Get
      Set(ByVal Value As String)
        Me.DispTag = Value
      End Set
    End Property

    Property DrawProperties() As sDrawProperties Implements iGraphicEntity2D.DrawProperties
      Get
        Return Me.DrawProps
      End Get
      Set(ByVal Value As sDrawProperties)
        Me.DrawProps = Value
      End Set
    End Property

    Private Property Tag1() As String Implements iGraphicEntity2D.Tag
      Get
        Return Me.Tag
      End Get
      Set(ByVal Value As String)
        Me.Tag = Value
      End Set
    End Property

    '---Property IsEdited, Get  - 1
    Property Edited() As Boolean Implements iGraphicEntity2D.Edited
      Get
      End Get
      Set(ByVal Value As Boolean)
      End Set
    End Property

    Public Property ArrowEnd As sArrowHead Implements iGraphicEntity2D.ArrowEnd
      Get
        Return Nothing
      End Get
      Set(Value As sArrowHead)

      End Set
    End Property
    '

    Public Property ArrowStart As sArrowHead Implements iGraphicEntity2D.ArrowStart
      Get
        Return Nothing
      End Get
      Set(Value As sArrowHead)

      End Set
    End Property

#End Region '_____________________________________________
    '
#Region "IGraphicEntity2D Selection Methods - 1"
    '
#End Region '_________________________________________________________________
    '
#Region "NEW METHODS"
    '
    'Purpose: Returns the external polygons after clipping by the given rectangle.
    '           Logic:
    '               Starts from the bottom of the polygon and go in the clocwise
    '                direction of the boundary points.
    '               Clip by the given rectangle using all four sides of the rectangle
    '       Ref: Sutherland Hodgman algorithm for polygon clipping
    Public Function ClipByrectangle(inRect As cRectangle2D) As cPolygons2D
      ' Four cuts run one after another, each on the previous result, keeping the side toward the
      ' rectangle: above Y1, below Y2, right of X1, left of X2.
      Dim Pg As cPolygon2D = SplitByXRay(inRect.Y1, True)
      Pg = Pg.SplitByXRay(inRect.GetY2, False)
      Pg = Pg.SplitByYRay(inRect.X1, True)
      Pg = Pg.SplitByYRay(inRect.GetX2, False)

      ' With a concave shape the cuts can leave parts joined by edges running along the rectangle.
      ' Separating the self-touching outline returns those parts as separate polygons.
      ClipByrectangle = Pg.SeperateSelfIntersectionPolygon()

    End Function
    '
    '
    Public Function SplitByXRay(inY As Double, inReturnAbove As Boolean) As cPolygon2D
      Dim P1 As New cPolygon2D(0)
      Dim I As Integer
      Dim N As Integer = Points.Count
      Dim T As Double
      Dim K As Integer
      Dim dx As Double
      Dim dy As Double
      Dim P2 As sPoint2D
      Dim dx2 As Double
      Dim dy2 As Double
      Dim P4 As sPoint2D
      Dim X As Double
      Dim Y As Double
      Dim P5 As sPoint2D
      Dim dx1 As Double
      Dim dy1 As Double
      Dim P6 As sPoint2D

      ' Each edge adds at most its start point and one crossing, so 2N slots are enough. Slot 0
      ' stays unused.
      Dim Pts(N * 2) As sPoint2D
      K = 0
      If inReturnAbove Then
        ' The test level is moved 2 × PointMerge below inY, so points lying on the ray count as
        ' kept and create no extra crossings. With inY 10 and PointMerge 0.001 the test is against
        ' 9.998, yet crossings are placed exactly at 10.
        Y = inY - xApp.App.Tol.PointMerge * 2.0
        ' The last point is skipped because it repeats the first in a closed outline; ClosePolygon
        ' adds it back at the end.
        For I = 1 To N - 1
          If Points.Points(I).Y >= Y Then
            K = K + 1
            Pts(K) = Points.Points(I)
            If (Points.Points(I + 1).Y < Y) Then
              dx = Points.Points(I + 1).X - Points.Points(I).X
              dy = Points.Points(I).Y - Points.Points(I + 1).Y
              P2 = New sPoint2D(Points.Points(I).X, inY)
              ' Crossing X by linear interpolation. Edge (0,20) to (10,0) with inY 10 gives dx 10,
              ' dy 20 and X = 0 + 10 × 10 / 20 = 5. dy cannot be zero here, because the two ends
              ' lie on opposite sides of the test level.
              P2.X = Points.Points(I).X + (Points.Points(I).Y - inY) * dx / dy
              K = K + 1
              Pts(K) = P2
            End If
          ElseIf (Points.Points(I + 1).Y > Y) Then
            dx1 = Points.Points(I + 1).X - Points.Points(I).X
            dy1 = Points.Points(I + 1).Y - Points.Points(I).Y
            P4 = New sPoint2D(Points.Points(I).X, inY)
            ' The edge enters the kept side, so only the crossing is added here; its end point is
            ' added on the next pass.
            P4.X = Points.Points(I + 1).X - (Points.Points(I + 1).Y - inY) * dx1 / dy1
            K = K + 1
            Pts(K) = P4
          End If
        Next I
        ReDim Preserve Pts(K)
        P1.Points.Points = Pts
        P1.ClosePolygon()

      Else
        ' This mirrors the branch above: the level moves 2 × PointMerge above inY, and points at
        ' or below it are kept.
        Y = inY + xApp.App.Tol.PointMerge * 2.0
        For I = 1 To N - 1
          If Points.Points(I).Y <= Y Then
            K = K + 1
            Pts(K) = Points.Points(I)
            If (Points.Points(I + 1).Y > Y) Then
              dx = Points.Points(I + 1).X - Points.Points(I).X
              dy = Points.Points(I).Y - Points.Points(I + 1).Y
              P2 = New sPoint2D(Points.Points(I).X, inY)
              P2.X = Points.Points(I).X + (Points.Points(I).Y - inY) * dx / dy
              K = K + 1
              Pts(K) = P2
            End If
          ElseIf (Points.Points(I + 1).Y < Y) Then
            dx2 = Points.Points(I + 1).X - Points.Points(I).X
            dy2 = Points.Points(I + 1).Y - Points.Points(I).Y
            P5 = New sPoint2D(Points.Points(I).X, inY)
            P5.X = Points.Points(I + 1).X - (Points.Points(I + 1).Y - inY) * dx2 / dy2
            K = K + 1
            Pts(K) = P5
          End If
        Next I

        ReDim Preserve Pts(K)
        P1.Points.Points = Pts
        P1.ClosePolygon()
      End If

      SplitByXRay = P1

    End Function
    '
    Public Function SplitByYRay(inX As Double, inReturnRight As Boolean) As cPolygon2D
      Dim P1 As New cPolygon2D(0)
      Dim I As Integer
      Dim N As Integer = Points.Count
      Dim T As Double
      Dim K As Integer
      Dim dx As Double
      Dim dy As Double
      Dim P2 As sPoint2D
      Dim dx2 As Double
      Dim dy2 As Double
      Dim P4 As sPoint2D
      Dim X As Double
      Dim P5 As sPoint2D
      Dim dx1 As Double
      Dim dy1 As Double
      Dim P6 As sPoint2D

      ' Same layout as SplitByXRay with X and Y exchanged: at most 2N points, with slot 0 unused.
      Dim Pts(N * 2) As sPoint2D
      K = 0
      If inReturnRight Then
        ' The test level is moved 2 × PointMerge left of inX, so points on the ray count as kept;
        ' crossings are placed exactly at inX.
        X = inX - xApp.App.Tol.PointMerge * 2.0
        For I = 1 To N - 1
          If Points.Points(I).X >= X Then
            K = K + 1
            Pts(K) = Points.Points(I)
            If (Points.Points(I + 1).X < X) Then
              dx = Points.Points(I).X - Points.Points(I + 1).X
              dy = Points.Points(I).Y - Points.Points(I + 1).Y
              P2 = New sPoint2D(inX, Points.Points(I).Y)
              ' Crossing Y is interpolated from the next point. Edge (20,0) to (0,10) with inX 10
              ' gives dx 20, dy -10 and Y = 10 + (10 - 0) × (-10) / 20 = 5.
              P2.Y = Points.Points(I + 1).Y + (inX - Points.Points(I + 1).X) * dy / dx
              K = K + 1
              Pts(K) = P2
            End If
          ElseIf (Points.Points(I + 1).X > X) Then
            dx1 = Points.Points(I + 1).X - Points.Points(I).X
            dy1 = Points.Points(I + 1).Y - Points.Points(I).Y
            P4 = New sPoint2D(inX, Points.Points(I).Y)
            P4.Y = Points.Points(I).Y + (inX - Points.Points(I).X) * dy1 / dx1
            K = K + 1
            Pts(K) = P4
          End If
        Next I
        ReDim Preserve Pts(K)
        P1.Points.Points = Pts
        P1.ClosePolygon()
      Else
        X = inX + xApp.App.Tol.PointMerge * 2.0
        For I = 1 To N - 1
          If Points.Points(I).X <= X Then
            K = K + 1
            Pts(K) = Points.Points(I)
            If (Points.Points(I + 1).X > X) Then
              dx = Points.Points(I + 1).X - Points.Points(I).X
              dy = Points.Points(I + 1).Y - Points.Points(I).Y
              P2 = New sPoint2D(inX, Points.Points(I).Y)
              P2.Y = Points.Points(I).Y + (inX - Points.Points(I).X) * dy / dx
              K = K + 1
              Pts(K) = P2
            End If
          ElseIf (Points.Points(I + 1).X < X) Then
            dx2 = Points.Points(I).X - Points.Points(I + 1).X
            dy2 = Points.Points(I).Y - Points.Points(I + 1).Y
            P5 = New sPoint2D(inX, Points.Points(I).Y)
            P5.Y = Points.Points(I + 1).Y + (inX - Points.Points(I + 1).X) * dy2 / dx2
            K = K + 1
            Pts(K) = P5
          End If
        Next I
        ReDim Preserve Pts(K)
        P1.Points.Points = Pts
        P1.ClosePolygon()
      End If

      SplitByYRay = P1

    End Function
    '
    Public Function SeperateSelfIntersectionPolygon() As cPolygons2D
      Dim Pgs1 As New cPolygons2D(0)
      Dim I As Integer
      Dim Pgs As cPolygons2D

      ' These calls change this polygon's own points before any splitting.
      Me.RemoveIntermediatePoints()
      Me.Points.RemoveDuplicates()

      Pgs = SeperateAndAddPolygon(Me)
      '
      I = 0
      ' Each pass keeps the first piece and splits the second again, until a pass returns a single
      ' piece.
      While True
        Pgs1.Add(Pgs(1))
        If Pgs.Count = 1 Then Exit While
        If Pgs.Count = 2 Then Pgs = SeperateAndAddPolygon(Pgs(2))
        I = I + 1
        ' The loop stops after 101 passes, so at most 101 pieces are collected.
        If I > 100 Then Exit While
      End While

      SeperateSelfIntersectionPolygon = Pgs1

    End Function
    '
    '
    Private Function SeperateAndAddPolygon(inPg As cPolygon2D) As cPolygons2D
      Dim J As Integer
      Dim K As Integer
      Dim K1 As Integer
      Dim Pgs As New cPolygons2D(0)
      Dim I1 As Integer = 0
      Dim J1 As Integer = 0
      Dim Flag As Boolean = False
      Dim Len As Integer = inPg.Points.Count
      Dim L As cLine2D
      Dim L1 As cLine2D
      Dim Lns() As sPoint2D

      For I As Integer = 1 To inPg.Points.Count - 1
        L = New cLine2D(inPg.Points(I), inPg.Points(I + 1))
        For J = I + 2 To inPg.Points.Count - 1
          If J < Len Then
            L1 = New cLine2D(inPg.Points(J), inPg.Points(J + 1))
            ' The split point is either the end of edge I, when it lies on edge J, or the crossing
            ' of the two edges, which then replaces L.Pt2. Edges meeting at a shared end point are
            ' not treated as crossing.
            If L1.CheckPointStatus(L.Pt2) = PointLineChecks.OnLine Then
              Flag = True
            ElseIf Not (L.Pt1.CheckOnPoint(L1.Pt2) Or L.Pt1.CheckOnPoint(L1.Pt1)) Then
              If Not (L1.CheckPointStatus(L.Pt1) = PointLineChecks.OnPt1 Or L1.CheckPointStatus(L.Pt2) = PointLineChecks.OnPt1) Then
                If L.CheckIntersectionWithLine(L1, Lns) = LineLineChecks.Intersect Then
                  L.Pt2 = Lns(1)
                  Flag = True
                End If
              End If
            End If
            If Flag Then
              ' J1 is the first point after edge J. Only the first split found is handled here;
              ' the caller splits the remaining piece again.
              J1 = J + 1
              Exit For
            End If
          End If
        Next
        If Flag Then
          '
          Pgs.Polygons = New cPolygon2D(2) {}
          Pgs.Polygons(1) = inPg.Duplicate()
          I1 = 0
          For K = 1 To I + 1
            I1 += 1
            Pgs.Polygons(1).Points.Points(I1) = inPg.Points(K)
          Next
          Pgs.Polygons(1).Points.Points(I1) = L.Pt2
          For K = J1 To Len
            I1 += 1
            Pgs.Polygons(1).Points.Points(I1) = inPg.Points(K)
          Next K
          ReDim Preserve Pgs.Polygons(1).Points.Points(I1)
          Pgs.Polygons(1).Points.RemoveDuplicatesWithoutCloseCheck(xApp.App.Tol.PointMerge)
          ' A piece left with fewer than three points is marked not alive before Purge runs.
          If Pgs.Polygons(1).Points.Count < 3 Then Pgs.Polygons(1).Alive = False

          Pgs.Polygons(2) = inPg.Duplicate
          I1 = 0
          For K1 = I + 1 To J1
            I1 += 1
            Pgs.Polygons(2).Points.Points(I1) = inPg.Points(K1)
          Next
          Pgs.Polygons(2).Points.Points(1) = L.Pt2
          Pgs.Polygons(2).Points.Points(I1) = L.Pt2
          ReDim Preserve Pgs.Polygons(2).Points.Points(I1)
          Pgs.Polygons(2).Points.RemoveDuplicatesWithoutCloseCheck(xApp.App.Tol.PointMerge)
          If Pgs.Polygons(2).Points.Count < 3 Then Pgs.Polygons(2).Alive = False

          Pgs.Purge()
          Exit For
        End If
      Next

      ' When no split is found the result is a single copy of the input.
      If Flag = False Then
        Pgs.Polygons = New cPolygon2D(1) {}
        Pgs.Polygons(1) = inPg.Duplicate()
      End If

      SeperateAndAddPolygon = Pgs

    End Function
    '
    ''
    'Purpose: Will return the segments of lines that are outside
    '           the polygon.  The polygon edge is also considered part of
    '           the polygon.
    Public Function GetLinesOutside(inLins As cLines2D) As cLines2D
      Dim P As sPoint2D
      Dim I As Integer
      Dim Lns As cLines2D

      P = New sPoint2D()

      Lns = GetLines()
      ' inLins itself is split, filtered and returned, so the caller's set is changed.
      inLins.DevideForLineIntersections(Lns, False)

      For I = 1 To inLins.Count
        ' After the split each piece lies fully inside or outside, so its midpoint decides.
        P = inLins(I).GetMidPoint
        If CheckPointInside(P) Then inLins.Lines(I).Alive = False
      Next

      inLins.Purge()

      Return inLins
    End Function
    '
    'Purpose: Will return the segments of lines that are inside
    '           the polygon.
    '
    Public Function GetLinesInside(inLine As cLine2D) As cLines2D
      Dim Lns As New cLines2D(1)
      Lns(1) = inLine
      Return GetLinesInside(Lns)
    End Function
    '
    Public Function GetLinesInside(inLins As cLines2D) As cLines2D
      Dim P As sPoint2D
      Dim I As Integer
      Dim Lns As cLines2D

      P = New sPoint2D()

      Lns = GetLines()
      inLins.DevideForLineIntersections(Lns, False)

      For I = 1 To inLins.Count
        ' All pieces start not alive, and only those with an inside midpoint are revived before
        ' Purge.
        inLins.Lines(I).Alive = False
      Next

      For I = 1 To inLins.Count
        P = inLins(I).GetMidPoint
        If CheckPointInside(P) Then inLins.Lines(I).Alive = True
      Next

      inLins.Purge()

      Return inLins
    End Function
    '
    'Purpose: Returns the polygons removing the region coved by inPg.
    '
    Public Function Subtract(inPg As cPolygon2D) As cPolygons2D
      Dim I As Integer
      Dim N As Integer
      Dim N1 As Integer
      Dim Pg As cPolygons2D
      Dim P As sPoint2D
      Dim Pgs() As cPolygons2D
      Dim Lines As cLines2D
      Dim N2 As Integer

      ' As in ClipPolygon, both shapes are cleaned and oriented in place.
      CheckAndFix()
      inPg.CheckAndFix()

      Pg = New cPolygons2D()
      Pg.Add(Duplicate)
      Pg.Add(inPg.Duplicate)

      Pgs = Pg.GetStripMesh(Double.MaxValue)
      N1 = Pgs(1).Count
      '
      For I = 1 To N1
        P = Pgs(1).Polygons(I).Centroid
        ' Pieces of this shape whose centroid lies inside inPg are dropped; the rest form the
        ' difference.
        If inPg.CheckPointInside(P) Then Pgs(1).Polygons(I).Alive = False
      Next I

      N2 = 0
      Pg = New cPolygons2D(N2)
      For I = 1 To N1
        If Pgs(1).Polygons(I).Alive Then
          Pg.Add(Pgs(1).Polygons(I))
        End If
      Next I

      Lines = Pg.GetLines
      Lines.DevideForSelfIntersections(False)
      Lines.RemoveIdenticals()
      ' Unlike ClipPolygon, the result takes no attributes from either shape.
      Pg.Polygons = Lines.GetClosedLinePaths(False).Polygons

      For I = 1 To Pg.Count
        Pg.Polygons(I).RemoveIntermediatePoints()
      Next I

      Subtract = Pg

    End Function
    '
    'Purpose: Add two polygons returning a polygon or polygons.
    '           A.add(b) returns the outermost perimeter.
    '
    Public Function Add(inPg As cPolygon2D) As cPolygons2D

      Dim I As Integer
      Dim J As Integer
      Dim K As Integer
      Dim L1 As Integer
      Dim J1 As Integer
      Dim Lins As cLines2D
      Dim Lins1 As cLines2D
      Dim Lins2 As cLines2D
      Dim Pg As cPolygon2D
      Dim Pgs As cPolygons2D
      Dim B As sBounds2D
      B = GetBounds()
      ' Only the bounding boxes are compared, so overlapping boxes around disjoint shapes still go
      ' through the merge.
      If (B.CheckOverlap(inPg.GetBounds())) Then

        Pg = Duplicate()
        Pgs = New cPolygons2D(0)    'used to return final result

        Lins1 = Pg.GetLines()
        L1 = Lins1.Count
        For J = 1 To L1
          ' Lines from this shape are named "1", and lines from inPg "2".
          Lins1.Lines(J).IDName = "1"
        Next J

        Lins = inPg.GetLines()
        J1 = Lins.Count
        For J = 1 To Lins.Count
          Lins.Lines(J).IDName = "2"
        Next J

        ' Sized for both sets of lines and filled from index 1, with this shape's lines first.
        Lins2 = New cLines2D(L1 + J1)

        For K = 1 To L1
          Lins2.Lines(K) = Lins1.Lines(K)
        Next


        For J = 1 To J1
          Lins2.Lines(L1 + J) = Lins.Lines(J)
        Next J

        Lins2.DevideForSelfIntersections(False)
        Lins2.RemoveIdenticals()
        Pgs = Lins2.GetClosedPathsNov2008(100)
        For J = 1 To Pgs.Count
          Pgs.Polygons(J).ClosePolygon()
        Next 'J

        Add = Pgs
      Else
        'error just return this and other.
        Pgs = New cPolygons2D(2)
        ' When the boxes do not overlap, the result holds a copy of this shape and inPg itself,
        ' not a copy. Later changes to that entry therefore change the caller's polygon.
        Pgs.Polygons(1) = Me.Duplicate
        Pgs.Polygons(2) = inPg
        Add = Pgs
      End If

    End Function
    '
    '
    Public Sub MofifyForLinesIntersection(ByVal inLines As cLines2D)
      'Create a line with each segment and check for line intersection with peer
      'polygon lines and insert the point of intersection at an apepropriate place.
      Dim K As Integer
      Dim J As Integer
      Dim Pts() As sPoint2D
      Dim L As cLine2D
      Dim N_p As Integer
      Dim N_pj As Integer

      N_p = Points.Count
      N_pj = inLines.Count
      ReDim Pts(0)
      If N_p > 0 And N_pj > 0 Then
        K = 1
        ' A While loop is used because N_p grows with each inserted point and the bound is read
        ' again each pass; a For loop would fix it at entry. K steps past each inserted point,
        ' as the edge it ends was tested whole.
        While (K < N_p)
          L = New cLine2D(Points(K), Points(K + 1))
          For J = 1 To N_pj
            If mVectors.SegmentIntersection2D(L, inLines(J), Pts) = LineLineChecks.Intersect Then
              Points.InsertPoint(Pts(1), K)
              N_p += 1
              K += 1
            End If
          Next J
          K += 1
        End While
      End If

    End Sub
    '
    Public Function IntersectionOnXAxis(Optional ByRef inX1 As Double = Double.MinValue, _
                                         Optional ByRef inX2 As Double = Double.MaxValue) As cPoints2D
      'Find the interctions of the polygon with X axis. All element of X ordinate of the polygon
      'is assumed to be positive.
      Dim Y As Double
      Dim X As Double
      Dim J As Integer
      Dim I As Integer
      Dim B As Double
      Dim U As sPoint2D
      Dim L As cLine2D
      Dim N As Integer
      Dim Ints As New cPoints2D(0)
      L = New cLine2D()

      N = Points.Count()

      ' Y is never assigned, so the crossings are with the line y = 0.
      For I = 1 To N - 1
        If (Points(I).Y >= Y And Points(I + 1).Y <= Y) _
                Or (Points(I + 1).Y >= Y And Points(I).Y <= Y) Then
          L.Pt1 = Points(I)
          L.Pt2 = Points(I + 1)
          B = L.Pt2.Y - L.Pt1.Y
          ' An edge within PointMerge of horizontal adds no crossing, whatever the X range.
          If Math.Abs(B) <= xApp.App.Tol.PointMerge Then
            If Not inX1 = inX2 Then
              If Points(I).X >= inX1 And Points(I).X <= inX2 Then
              End If
              If Points(I + 1).X >= inX1 And Points(I + 1).X <= inX2 Then
              End If
            Else

            End If
          Else
            X = L.GetXForY(0.0)
            ' The range filter applies only when inX1 and inX2 differ; with the defaults every
            ' crossing passes.
            If Not inX1 = inX2 Then
              If X >= inX1 And X <= inX2 Then
                J += 1
                ReDim Preserve Ints.Points(J)
                Ints(J) = New sPoint2D(X, 0.0)
                ' The tag records the edge direction: "Up" when it rises through the axis, "Dn"
                ' otherwise. ClipLine pairs spans by these tags.
                If Points(I).Y < Points(I + 1).Y Then
                  Ints.Points(J).Tag = "Up"
                Else
                  Ints.Points(J).Tag = "Dn"
                End If
              End If
            Else
              J += 1
              ReDim Preserve Ints.Points(J)
              Ints(J) = New sPoint2D(X, 0.0)
              If Points(I).Y < Points(I + 1).Y Then
                Ints.Points(J).Tag = "Up"
              Else
                Ints.Points(J).Tag = "Dn"
              End If
            End If
          End If
        End If
      Next I

      ' A crossing exactly at a vertex is found by both edges that meet there, before
      ' RemoveDuplicates runs on the list.
      Ints.RemoveDuplicates()
      IntersectionOnXAxis = Ints

    End Function
    '
    Public Sub UpdateBounds1(ByRef inBound As sBounds2D)

      Points.UpdateBounds(inBound)

    End Sub
    '
    'Purpose: Returns the bounds of the polygon.
    Private Sub IGraphicEntity2D_UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds
      Me.UpdateBounds1(inBound)
    End Sub

    Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds
      '
      Dim B As New sBounds2D(0.0)
      '
      UpdateBounds(B)
      '
      GetBounds = B

    End Function
    '
#End Region '_________________________________________________________________
    '
#Region "Property Declarations"
    '
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo

      Const Tol As Double = 0.001

      Dim R As Boolean = True
      Dim N As Integer
      Dim A As cPolygon2D
      Dim S As sPoint2D
      Dim T As ObjectCompareResults = ObjectCompareResults.None

      Try
        ' A Nothing argument, or one that is not a cPolygon2D, raises an exception inside the Try
        ' and returns None. Only a Points comparison result of 2 gives PartailMatch.
        A = CType(obj, cPolygon2D)

        If (A.Points.CompareTo(Points) = 2) Then
          T = ObjectCompareResults.PartailMatch
        Else

        End If

      Catch ex As Exception
      End Try
      Return T
    End Function
    '
    '--Property returning unique string for the class type
    Public Function EntityType() As String Implements iGraphicEntity2D.EntityType
      Return ZENLELIX.LorvoLix.Common.GrEntityTypes.sPolygon2D.ToString
    End Function


    '---Property IsAlive, Get and Set - 1
    Property IsAlive() As Boolean Implements iGraphicEntity2D.IsAlive
      Get
        Return Me.Alive
      End Get
      Set(ByVal Value As Boolean)
        Me.Alive = Value
      End Set
    End Property

    ''---Sub Copy Current to Prev - 2
    Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious

      'Nothing to Copy
    End Sub

    Public Sub UpdateBounds(ByRef inBound As sBounds2D)
      '
      'INTENT:       Combine the input bounds with the bounding rectangle
      '                 for this cPolygon2D object.
      '
      'ASSUMES:      this Polygon is in same coordinate systemen as inBound
      'INPUT         inBound  input bounds
      'OUTPUT        input Updated bounds
      '
      Points.UpdateBounds(inBound)

    End Sub
    '
    Public Function HasCurves() As Boolean

      Dim I As Integer
      Dim R As Boolean = False
      If CurveSegments.Count() > 0 Then
        For I = 1 To CurveSegments.Count()
          ' Only a non-Linear segment counts as a curve.
          If Not CurveSegments.Items(I).CurveType = CurveTypes.Linear Then
            R = True
            Exit For
          End If
        Next I

      End If

      Return R

    End Function
    '
    Public Function Centroid() As sPoint2D

      'INTENT:....... To determine the approximate centroid and area of closed polygon.
      'ASSUMES:      Polygon is defined by points (see below) in the
      '              counter clockwise direction. Point subscripts are increasing in
      '              the counter clockwise direction.
      'Input: poly - closed polygon each line segment goes from ith pt to i+1th pt
      '              last pt to first pt.
      'Output: xc  - x pt of polygon centroid
      '        yc  - y pt of polygon centroid

      Dim I As Integer
      Dim N As Integer
      Dim A1 As Single
      Dim Ax As Single
      Dim Ay As Single
      Dim A2 As Single
      Dim X1 As Single
      Dim Y1 As Single
      Dim X2 As Single
      Dim Y2 As Single
      Dim X3 As Single
      Dim Y3 As Single
      Dim Sx As Single
      Dim Sy As Single
      Dim MomX As Double
      Dim MomY As Double
      '
      '-------------------------------------------------------------------------------
      N = Points.Count()
      ' Area and moments both change sign with the point order, so the centroid does not depend on
      ' orientation. The sums are kept in Single.
      For I = 1 To N
        If I < N Then

          X1 = CSng(Points(I).X)
          Y1 = CSng(Points(I).Y)
          X2 = CSng(Points(I + 1).X)
          Y2 = CSng(Points(I + 1).Y)
        Else

          X1 = CSng(Points(I).X)
          Y1 = CSng(Points(I).Y)
          X2 = CSng(Points(1).X)
          Y2 = CSng(Points(1).Y)
        End If


        Y3 = Y1 - Y2
        X3 = X2 - X1
        A1 = Y2 * X3
        Ax = X1 * Y3
        Ay = X3 * Y3 / 2.0F
        A2 = A2 + A1 + Ay
        MomX = Ax * X1 / 2.0F + Ay * (X1 + X3 / 3.0F)
        MomY = A1 * Y2 / 2.0F + Ay * (Y2 + Y3 / 3.0F)
        Sx = CSng(Sx + MomX)
        Sy = CSng(Sy + MomY)
      Next I
      ' A shape with zero area returns the origin rather than dividing by zero.
      If (A2 <> 0.0F) Then
        Centroid = New sPoint2D(CDbl(Sx / A2), CDbl(Sy / A2))
      Else
        Centroid = New sPoint2D(0.0R, 0.0R)
      End If
    End Function
    '
    '
    Public Sub ComputeBasicgeomProps(ByRef outAx As Double, ByRef outX0 As Double _
                      , ByRef outY0 As Double, ByRef outIx As Double _
                      , ByRef outIy As Double, ByRef outIxy As Double)
      'NOTE: This function assumes a processing done so that each segment is a
      'ray form the point to origin. Take same sign as angle.
      '
      'INTENT:        Compute cross-sectional properties of shape about origin
      '               inX0, inY0, and (as output) outAx, outIx, outIy, outIxy.
      'INPUT:         inX0, inY0...coordinates of origin of coordinate system
      '                            about which inertias are resolved.
      '               figure........cross-sectional shape.
      'OUTPUT:        outIx........inertia about x-axis
      '               outIy........inertia about y-axis
      '               outIxy.......product inertia pt
      '               outAx..........total cross sectional area
      '               outX0, outY0....coordinates of centroid
      'Test case: Integration
      '-------------------------------------------------------------------------------

      Dim SumIx As Double = 0.0
      Dim SumIy As Double = 0.0
      Dim SumIxy As Double = 0.0
      Dim SumX0 As Double = 0.0
      Dim SumY0 As Double = 0.0

      Dim Area As Double = ComputeArea()
      ' Reverse changes this polygon's point order in place, so the area summed below is not
      ' negative.
      If Area < 0.0 Then Reverse()

      Area = 0.0
      For J As Integer = 1 To Points.Count()
        Dim I As Integer = J
        Dim X1 As Double
        Dim X2 As Double
        Dim Y1 As Double
        Dim Y2 As Double

        If I < Points.Count() Then
          X1 = Points(I).X
          Y1 = Points(I).Y
          X2 = Points(I + 1).X
          Y2 = Points(I + 1).Y
        Else
          X1 = Points(I).X
          Y1 = Points(I).Y
          X2 = Points(1).X
          Y2 = Points(1).Y
        End If

        'Line: x = xx + (x2 - xx)(y - y1) / (y2 - y1)
        'Area: A = A + (y2 - y1)(x2 - xx)/2 + (y2 - y1)(xx - x1)
        'Ix: Ix = Ix + (x2 - xx)(y2 - y1)3/36 + (y2-y1)(x2 - xx)(yc- y1)2/2
        '   + (y2 - y1)(xx - x1)3/12 + (y2 - y1)*(xx -x1)2*(yc - y1)/2
        'Iy: Iy = Iy + (x2 - xx)3*(y2 - y1)/12 + (x2 - xx)(y2 - y1)*(xx+ (x2 - xx)/2)2/2
        '    + (y2 - y1)(xx - x1)*(xx -x1)2
        'In terms of six variables and combined for reduced roundoff error
        Dim D As Double = X2 - X1
        ' D, E and F are the edge's dx, start height and dy. H is the rectangle under the edge
        ' down to y = 0 and G the triangle above it, so G + H equals the edge term of ComputeArea.
        Dim E As Double = Y1
        Dim F As Double = Y2 - Y1
        Dim G As Double = 0.5 * D * F
        Dim H As Double = D * E
        Dim Ix As Double 'component
        Dim Iy As Double
        Dim Ixy As Double
        Dim X0 As Double
        Dim Y0 As Double

        ' X0 and Y0 are first moments of those two parts; Ix, Iy and Ixy are their second moments
        ' about the origin.
        X0 = (X1 + 2.0 * D / 3.0) * G + (X1 + D / 2.0) * H 'Component
        Y0 = (Y1 + F / 3.0) * G + (E / 2.0) * H 'Component
        Iy = E * D ^ 3.0 / 12.0 + H * (X1 + D / 2.0) ^ 2.0 'Component
        Iy = Iy + F * D ^ 3.0 / 36.0 + G * (2.0 * D / 3.0 + X1) ^ 2
        Ix = D * E ^ 3.0 / 12.0 + H * (E / 2.0) ^ 2.0 'component
        Ix = Ix + D * F ^ 3.0 / 36.0 + G * (F / 3.0 + E) ^ 2 'component
        Ixy = D * E * (D / 2.0 + X1) * (E / 2.0) 'component
        Ixy = Ixy + 1.0 / 72.0 * D ^ 2.0 * F ^ 2.0 + G * (F / 3.0 + E) * (2.0 * D / 3.0 + X1) 'Component

        Area += G + H
        SumIx += Ix
        SumIy += Iy
        SumIxy += Ixy
        SumY0 += Y0
        SumX0 += X0
      Next J

      ' With zero area, outX0 and outY0 keep the values the caller passed in, and those values are
      ' used in the shift below.
      If Not Area = 0.0 Then
        'Depends on if is poly closed and oriented counterclockwise
        outX0 = SumX0 / Area
        outY0 = SumY0 / Area
      End If

      ' This is a parallel axis shift from the origin to the centroid. For the unit square (0,0)
      ' to (1,1), Ix about the origin is 1/3, the area is 1 and centroid Y is 0.5, giving 1/3 -
      ' 0.25 = 1/12.
      SumIx = SumIx - Area * outY0 ^ 2.0
      SumIy = SumIy - Area * outX0 ^ 2.0
      SumIxy = SumIxy - Area * outY0 * outX0

      outAx = Area
      outIx = SumIx
      outIy = SumIy
      outIxy = SumIxy

    End Sub

    '
#End Region '_________________________________________________________________
    '
    '
#Region "PUBLIC Method Declarations - Type Helper"
    'INTENT:........Determines if the polygon is triangular (points = 4 or 5)
    '               or is quadrilateral.
    'ASSUMES:      Polygon is defined using an arbitrary number Of points where
    '              each line Of the polygon can be defined by prising the point string
    '              Forming the polygon in an ordered sequence. Polygons With holes
    '              are handled specially by putting a marker in the hole segmants.
    '
    Public Function CheckQuadIsTriangle() As Boolean

      'biaxial element: cPoly with 4 or 5 sides.
      Dim N As Integer = Points.Count()
      ' A closed triangle has 4 points and a closed quadrilateral has 5.
      If N <> 4 And N <> 5 Then
        Return False
      End If
      '
      For I As Integer = 1 To 3
        If Points(I).DistanceFromPoint(Points(I + 1)) <= xApp.App.Tol.PointMerge Then
          Return True
        End If
      Next I
      ' For a closed 4-point triangle, point 4 repeats point 1, so this test returns True.
      If Points(1).DistanceFromPoint(Points(4)) <= xApp.App.Tol.PointMerge Then
        Return True
      End If
      Return False

    End Function
    '
    '
    Public Function CheckInside(ByVal inPG As cPolygon2D) As Boolean
      '
      Dim i As Integer
      ' Only the vertices of inPG are tested; an inPG with no points returns True.
      Dim NP As Integer = inPG.Points.Count
      '

      For i = 1 To NP
        If Not CheckPointInside(inPG.Points(i)) Then Return False
      Next i

      Return True

    End Function

    ''
    ''-------------------------------------------------------------------------------
    Public Sub Reverse()
      '
      'Chages direction.
      '
      Points.Reverse()

    End Sub
    '
#End Region '_________________________________________________________________
    '
#Region "PUBLIC Method Declarations - QA\QC Helper"
    '
    'Purpose: To check if any of the functions that deal with coordinates
    '         are violating the condition that the points should close at the 
    '         same point and that the points should have a clockwise 
    '         orientation.
    '         
    Public Sub CheckAndFix()

      ' Duplicates and points along straight runs are removed before closing, and the orientation
      ' is checked last on the cleaned outline.
      Points.RemoveDuplicates()
      RemoveIntermediatePoints()
      ClosePolygon()

      Dim Ar As Double = Me.ComputeArea()

      ' Afterwards ComputeArea is not negative: the triangle (0,0),(2,0),(1,1), with area -1, is
      ' reversed.
      If Ar < 0.0 Then
        Points.Reverse()
      End If

    End Sub
    '
    Public Function IsValid() As Boolean
      '
      Dim I As Integer
      Dim N As Integer

      IsValid = True

      N = Points.Count()
      ' Fewer than three points, or any NaN or infinite coordinate, makes the shape invalid.
      If N < 3 Then
        Return False
      End If
      '
      For I = 1 To N
        '-> Check for not a number
        If Double.IsNaN(Points.Points(I).X) Or _
           Double.IsNegativeInfinity(Points.Points(I).X) Or _
           Double.IsPositiveInfinity(Points.Points(I).X) Then
          Return False
        End If
        If Double.IsNaN(Points.Points(I).Y) Or _
           Double.IsNegativeInfinity(Points.Points(I).Y) Or _
           Double.IsPositiveInfinity(Points.Points(I).Y) Then
          Return False
        End If
      Next I

      Return True

    End Function
    '
    '-------------------------------------------------------------------------------
    '
    Public Function ClosePolygon() As Boolean
      '
      'INTENT:........Makes the polygon closed if its not
      'ASSUMES:       Generally ComputeAreas is cycled et at end of an
      '               operation such as union or cut etc.
      'INPUT:          Polygon Points
      'OUTPUT:        Polygon Points Adjusted as neccesary
      '-------------------------------------------------------------------------------
      Dim LastPt As Integer
      '
      LastPt = Points.Count
      ' Lists of two or fewer points are left open. A copy of the first point is appended when the
      ' last point differs from it within CheckOnPoint's tolerance.
      If LastPt > 2 Then
        If Not Points(1).CheckOnPoint(Points(LastPt)) Then
          LastPt = LastPt + 1
          ReDim Preserve Points.Points(LastPt)
          Points.Points(LastPt) = Points(1)
        End If
      End If

    End Function
#End Region '_________________________________________________________________
    '
#Region "PUBLIC Method Declarations - QC and Check Helper"
    '
    'Purpose: Determines if a point is inside or on the edge of a polygon.
    '         Nov 2008
    '
    Public Function CheckPointInside(ByVal inPt As sPoint2D) As Boolean
      '
      'INTENT: This function determines if a point is inside this closed polygon
      '        beginning with the polygon's first point and continuing in 
      '        counterclockwise direction.
      'ASSUMES:\\ The polygon is closed at the same pt. The points are defined
      '        in the counter clockwise direction with the highest pt subscript
      '        going in that same direction. The function returns effectively
      '        thrue if the inpt is on an edge of the polyygon.
      '
      Dim X1 As Double
      Dim Y1 As Double
      Dim N As Integer
      Dim I As Integer

      Dim BB As sBounds2D
      Dim ScaleFactor As Double
      Dim Pth As New System.Drawing.Drawing2D.GraphicsPath()
      Dim PPts() As System.Drawing.PointF
      N = Points.Count
      BB = New sBounds2D(0.0)
      UpdateBounds(BB)

      ' A shape thinner than 100 × PointMerge in either direction is tested against its bounding
      ' box instead of its outline.
      If BB.Width < (xApp.App.Tol.PointMerge * 100) Or BB.Height < (xApp.App.Tol.PointMerge * 100) Then
        'degenerate polygon with no breadth
        Return BB.CheckPointInside(inPt)

      Else
        ' Points are shifted to the box corner and scaled so width plus height is about 1000, held
        ' between 1 and 1000, because the path works in Single precision. A 200 by 300 shape
        ' scales by 2, a 5000 by 5000 shape stays at 1, and a 0.1 by 0.1 shape is capped at 1000.
        ScaleFactor = 1000.0 / (BB.Width + BB.Height)
        ScaleFactor = Math.Max(ScaleFactor, 1.0)
        If ScaleFactor > 1000 Then ScaleFactor = 1000
        '
        If N > 2 Then
          ReDim PPts(N - 1)

          For I = 1 To N
            PPts(I - 1).X = CSng((Points(I).X - BB.MinX) * ScaleFactor)
            PPts(I - 1).Y = CSng((Points(I).Y - BB.MinY) * ScaleFactor)
          Next

          Pth.Reset()
          ' The path uses the GDI+ default alternate fill mode, so regions covered twice by a
          ' self-overlapping outline test as outside.
          Pth.AddPolygon(PPts)
          Return Pth.IsVisible(CSng((inPt.X - BB.MinX) * ScaleFactor), CSng((inPt.Y - BB.MinY) * ScaleFactor))

        Else
          Return False

        End If

      End If

    End Function
    '
    '-------------------------------------------------------------------------------
    '
    Public Function CheckPointOnBoundary(ByVal inPoint As sPoint2D) As Boolean
      '
      Dim L As cLines2D
      Dim N As Integer
      Dim I As Integer

      ' GetLines may close this polygon. The distance tolerance is 2 × PointMerge.
      L = GetLines()
      N = L.Count
      CheckPointOnBoundary = False

      For I = 1 To N
        If L(I).IsPointOnLine(inPoint, xApp.App.Tol.PointMerge * 2.0) Then
          '-> Point is on line
          CheckPointOnBoundary = True
          Exit For
        End If
      Next I

    End Function
    '
    Public Function CheckPointOnPoints(inPoint As sPoint2D) As Boolean
      '
      '---All the logic is put in the Points object
      '
      Return Points.CheckPointOnPoints(inPoint)
      '
    End Function
    '
    '-------------------------------------------------------------------------------
    'Takes a closed polygon (Imports system.drawing)
    '
    '
    Public Function CheckPointInside2(ByVal inPoint As sPoint2D) As Boolean
      Dim C As Double
      Dim J As sPoint2D
      Dim K As Integer
      Dim X1 As Double
      Dim Y1 As Double
      Dim X2 As Double
      Dim Y2 As Double
      Dim Px As Double
      Dim Py As Double
      Dim Xi As Double
      Dim XY As String
      Dim L As Integer
      Dim NInt As Integer
      Dim Flag As Integer
      Dim Dx As Double
      Dim Dy As Double
      Dim Pts As New cPoints2D()
      Dim CPts As cPoints2D = New cPoints2D()
      Dim B As Boolean

      K = Points.Count
      L = K
      C = inPoint.Y
      ' Fewer than three points enclose nothing.
      If K <= 2 Then Return False
      For I As Integer = 1 To K
        If Not I = K Then
          X1 = CSng(Points(I).X)
          Y1 = CSng(Points(I).Y)
          X2 = CSng(Points(I + 1).X)
          Y2 = CSng(Points(I + 1).Y)
        Else
          X1 = CSng(Points(K).X)
          Y1 = CSng(Points(K).Y)
          X2 = CSng(Points(1).X)
          Y2 = CSng(Points(1).Y)
        End If
        Dx = X2 - X1
        Dy = Y2 - Y1
        Px = inPoint.X - X1
        Py = inPoint.Y - Y1

        'Check for several possible conditions
        '    in which the point is on a boundary line
        '    returning True if the point is on a boundary.
        If I = K Then
          ' A point within CheckOnPoint tolerance of a vertex counts as inside and is tagged
          ' "Boundary".
          If Points(K).CheckOnPoint(inPoint) Or Points(1).CheckOnPoint(inPoint) Then
            inPoint.Tag = "Boundary"
            Return True
          End If
        Else
          '
          If Points(I).CheckOnPoint(inPoint) Or Points(I + 1).CheckOnPoint(inPoint) Then
            inPoint.Tag = "Boundary"
            Return True
          End If
        End If

        'Is the X or Y of the point somewhere between the Xs or Ys
        '       of this line? Then it may be on the boundary.
        If (X1 <= inPoint.X And inPoint.X <= X2) Or (X1 >= inPoint.X And inPoint.X >= X2) Then
          If (Y1 <= inPoint.Y And inPoint.Y <= Y2) Or (Y1 >= inPoint.Y And inPoint.Y >= Y2) Then
            If Not Dx = 0 And Not Px = 0 Then
              ' Inside the edge's box, collinearity is judged by comparing slopes with an absolute
              ' tolerance of 0.00001.
              If Math.Abs(Dy / Dx - Py / Px) < 0.00001 Then
                inPoint.Tag = "Boundary"
                Return True
              End If
            End If
            If Not Dy = 0 And Not Py = 0 Then
              If Math.Abs(Dx / Dy - Px / Py) < 0.00001 Then
                inPoint.Tag = "Boundary"
                Return True
              End If
            End If
          End If
        End If

        'Does a horizontal ray from the point intersect this line segment?
        'This is True if this line segment goes
        '       from below the point to above it or goes from
        '       above the point to below it.
        If Not Dy = 0 Then
          ' Only crossings strictly to the right of the point are counted, each tagged by the edge
          ' direction.
          If (Y1 <= inPoint.Y And inPoint.Y <= Y2) Or (Y1 >= inPoint.Y And inPoint.Y >= Y2) Then
            Xi = X1 + (X2 - X1) / (Y2 - Y1) * (C - Y1)
            If Xi > inPoint.X Then
              NInt = NInt + 1
              ReDim Preserve Pts.Points(NInt)
              Pts.Points(NInt).X = Xi
              Pts.Points(NInt).Y = C
              If Dy > 0.0 Then
                Pts.Points(NInt).Tag = "up"
              ElseIf Dy < 0.0 Then
                Pts.Points(NInt).Tag = "down"
              ElseIf Dy = 0.0 Then
                If Dx > 0.0 Then
                  Pts.Points(NInt).Tag = "up"
                Else
                  Pts.Points(NInt).Tag = "down"
                End If
              End If
            End If
          End If
        End If
      Next I

      If NInt > 0 Then
        Flag = 1
        ReDim CPts.Points(Flag)

        'Get rid of multiple pts of intersection
        CPts(Flag) = Pts(1)
        CPts.Points(1).Tag = Pts(1).Tag
        For J1 As Integer = 2 To NInt
          B = False
          For J2 As Integer = 1 To Flag
            ' Crossings at the same place with the same tag are counted once.
            If CPts(J2).CheckOnPoint(Pts(J1)) And CPts(J2).Tag = Pts(J1).Tag Then
              B = True
            End If
          Next J2
          If Not B Then
            Flag = Flag + 1
            ReDim Preserve CPts.Points(Flag)
            CPts(Flag) = Pts(J1)
            CPts.Points(Flag).Tag = Pts(J1).Tag
          End If
        Next J1
      End If

      'Returns the relationship between the coord lists for the point.
      '     False if the point is outside the boundary.
      'Any integer in the list comes from an odd number of
      '     boundary lines, the point is inside the boundary.
      'Assume the point is outside, then check.
      '     ONLY IF THERE ARE MORE THAN 2 POINTS THE NEXT CHECK IS DONE

      If Flag <= 1 Then
        ' NInt becomes the number of runs of equal tags in the list, and an odd count means
        ' inside. One crossing gives 1, so the point is inside; "up","up","down" gives 2, so it is
        ' outside.
        NInt = Flag
      Else
        J = CPts(1)
        XY = J.Tag
        NInt = 1

        For K = 2 To Flag
          J = CPts(K)
          If (J.Tag <> XY) Then
            NInt = NInt + 1
            J = CPts(K)
            XY = J.Tag
          End If
        Next K
      End If

      'Since the number are paired and end to end of array points
      'inside. The even number of matches, is automatically counted
      'The odd number implies counting from one end (even) and two
      'from the other  (odd) so we match only in one pair.
      If NInt / 2 = Int(NInt / 2) Then   'even number
        Return False
      Else      'odd number
        Return True
      End If

    End Function
    '
    '
#End Region '

    Public Sub RemoveIntermediatePoints()
      Dim I As Integer
      Dim J As Integer
      Dim Nj As Integer

      Dim N As Integer = Points.Count
      For I = 1 To N
        Points.Points(I).Alive = True
      Next I

      I = 1
      While (True)
        For J = I + 1 To N - 1
          Dim v As Vector2
          Dim v1 As Vector2
          v = Vector2.Subtract(Points(J).ToVector2, Points(I).ToVector2)
          v1 = Vector2.Subtract(Points(J + 1).ToVector2, Points(I).ToVector2)
          v.Normalize()
          v1.Normalize()
          If IsEqual(v.X, v1.X, 0.00001) AndAlso IsEqual(v.Y, v1.Y, 0.00001) Then
            Points.Points(J).Alive = False
          Else
            I = J
            Exit For
          End If
        Next
        Nj = Nj + 1
        ' The pass count is capped at N + 1, so the loop ends even when an anchor has no following
        ' point to advance to.
        If Nj > N Or I > N - 1 Then Exit While
      End While

      ' Points are only marked in the loop and removed here, so the indexes stay valid while
      ' scanning.
      Points.Purge()

    End Sub
    '
#Region "PUBLIC Method Declarations - Utility Methods"
    '
    Public Function Duplicate() As cPolygon2D
      '
      Dim NewPolygon As New cPolygon2D(0)
      '
      With NewPolygon
        ' Points and CurveSegments are duplicated, so moving the copy does not move this polygon.
        .IDName = IDName
        .ParentID = ParentID
        .TopOrder = TopOrder
        .DispTag = DispTag
        .IsHole = IsHole
        .Alive = Alive
        .Selected = Selected
        .DrawProps = DrawProps
        .LevelZ = LevelZ
        .ShowOutlines = ShowOutlines
        .ShapeType = ShapeType
        .Tag = Tag
        .XMLTag = XMLTag
        .Points = Points.Duplicate()
        .CurveSegments = CurveSegments.Duplicate()
        .Factor1 = Factor1
        .Factor2 = Factor2
      End With
      '
      Duplicate = NewPolygon
      '
    End Function
    '
    '
    Public Sub CopyAttributesFrom(ByVal inPg As cPolygon2D)

      ' Geometry, IDName, ShapeType, Factor1 and Factor2 are not copied, so the receiver keeps its
      ' own shape and name.
      With inPg
        ParentID = .ParentID
        TopOrder = .TopOrder
        DispTag = .DisplayTag
        IsHole = .IsHole
        Alive = .Alive
        Selected = .Selected
        DrawProps = .DrawProps
        LevelZ = .LevelZ
        ShowOutlines = .ShowOutlines
        Tag = .Tag
        XMLTag = .XMLTag
      End With

    End Sub
    '
    Public Function ComputeArea() As Double
      '
      Dim I As Integer
      Dim X1 As Double
      Dim Y1 As Double
      Dim X2 As Double
      Dim Y2 As Double
      Dim W1 As Double
      Dim W2 As Double
      Dim W3 As Double
      Dim N As Integer

      'TEST CASE: Triangle 0,0 2,0 1,1

      N = Points.Count
      ' Each edge adds the signed area under it, (X2 - X1)(Y1 + Y2)/2. The triangle
      ' (0,0),(2,0),(1,1) gives 0 - 0.5 - 0.5 = -1: with Y up, counter clockwise points give a
      ' negative area and clockwise points a positive one.
      For I = 1 To N - 1
        X1 = Points(I).X
        Y1 = Points(I).Y
        X2 = Points(I + 1).X
        Y2 = Points(I + 1).Y
        W1 = Y2 - Y1
        W2 = Y1
        W3 = X2 - X1
        '-> Product of triangle and the parallelagram red
        ComputeArea += 0.5 * W3 * W1 + W3 * W2
      Next I
      '
      '-> Get the last pt
      X1 = Points(N).X
      ' The closing edge adds nothing when the outline already repeats its first point, so open
      ' and closed point lists give the same area.
      Y1 = Points(N).Y
      X2 = Points(1).X
      Y2 = Points(1).Y
      W1 = Y2 - Y1
      W2 = Y1
      W3 = X2 - X1
      ComputeArea += 0.5 * W3 * W1 + W3 * W2

    End Function
    '
    '
    '-------------------------------------------------------------------------------
    Public Sub Expand(ByRef inOffset As Double)
      'INTENT:   Moves polygon lines away from the centroid by the given offset. 
      'Input: Offset - Distance that the polygon boundary is expanded
      '       poly - Polygon that is expanded
      'Output: poly - Polygon that is expanded
      '
      Dim I As Integer
      Dim L1 As cLine2D
      Dim L2 As cLine2D
      Dim Pt As sPoint2D
      Dim N As Integer
      Dim Pts() As sPoint2D

      Pt = New sPoint2D()

      N = Points.Count
      ReDim Pts(N)

      ' Each inner vertex moves to where the two offset edges meeting at it cross. When they do
      ' not cross, the end of the first offset edge is used.
      For I = 1 To N - 2
        'Line 1
        L1 = New cLine2D(Points(I), Points(I + 1))
        L2 = New cLine2D(Points(I + 1), Points(I + 2))

        L1 = L1.GetOffsetLine(inOffset)
        L2 = L2.GetOffsetLine(inOffset)

        If mVectors.RayIntersection2D(L1, L2, Pt) = LineLineChecks.Intersect Then
          Pts(I + 1) = Pt
        Else
          Pts(I + 1) = L1.Pt2
        End If

      Next I

      'First and last points
      L1 = New cLine2D(Points(1), Points(2))
      L2 = New cLine2D(Points(N - 1), Points(N))
      L1 = L1.GetOffsetLine(inOffset)
      L2 = L2.GetOffsetLine(inOffset)

      ' The first and last points get the same value so the outline stays closed, which assumes
      ' the last point repeats the first. The side each edge moves to follows GetOffsetLine for
      ' the point order.
      If mVectors.RayIntersection2D(L1, L2, Pt) = LineLineChecks.Intersect Then
        Pts(1) = Pt
        Pts(N) = Pt
      Else
        Pts(1) = L1.Pt1
        Pts(N) = L1.Pt1
      End If

      Points.Points = Pts

    End Sub
    '
    Public Function CheckIntersection(inPg As cPolygon2D) As Boolean
      'Purpose: Gets lines and checks for line intersection.
      Dim I As Integer
      Dim J As Integer
      Dim Pts(0) As sPoint2D
      Dim Lns1 As cLines2D
      Dim Lns2 As cLines2D
      Dim N1 As Integer
      Dim N2 As Integer

      Lns1 = GetLines()
      Lns2 = inPg.GetLines
      N1 = Lns1.Count
      N2 = Lns2.Count
      ' The search stops at the first crossing pair; with none, the result is False.
      For I = 1 To N1
        For J = 1 To N2
          If mVectors.SegmentIntersection2D(Lns1(I), Lns2(J), Pts) = LineLineChecks.Intersect Then
            Return True
          End If
        Next
      Next

    End Function
    '
    Public Function GetLines() As cLines2D
      '
      Dim I As Integer
      Dim N As Integer
      Dim Lines As cLines2D
      '
      ClosePolygon()
      ' ClosePolygon above may append a point to this polygon. A closed square of 5 points gives 4
      ' lines.
      N = Points.Count - 1
      Lines = New cLines2D(N)
      For I = 1 To N
        Lines(I) = New cLine2D(Points(I), Points(I + 1))
        Lines.Lines(I).LevelZ = LevelZ
        Lines.Lines(I).Tag = Tag
      Next I

      GetLines = Lines

    End Function
    '
    '
    Public Function GetStripMesh(Optional inMaxStripHeight As Double = Double.MaxValue) As cPolygons2D
      Dim Lins As New cLines2D(0)
      Return GetStripMesh(Lins, inMaxStripHeight)
    End Function
    '
    Public Function GetStripMesh(ByVal inLins As cLines2D, Optional inMaxStripHeight As Double = Double.MaxValue) As cPolygons2D
      'Purpose: Splits the polygon into strips aligned with USE
      '
      'INTENT:....... Determine the section of a polygon turning the segment
      'approximately parallel to the X axis and are within inStripHeight. The
      'polygon is
      ' divided into four sided polygons at points of side change.
      'INPUT:....... Poly - closed polygon to be divided into stripsU -
      'holder array of ordinates used to divide polygon StripsV - array of
      'x ordinates used to divide polygon inStripHeight - maximum height to
      'which Poly is divided
      'ASSUMES:..... No input lines or angles are 90 degrees.
      'OUTPUT:...... Poly - polygon divided into four sided polygons NumPolys -
      'the number of four sided Poly's NumStrips - the number of strips used
      'a  - constant (slope) of lines starting at the cutting x coordinate .
      '     using the y = ax + b equation of a line. . If x = a*y + b cose
      '     used then we should call a1. b  - constant (y-intercept) resolving
      'the x method call
      '       for the constants side line constants [x = a*y + b form]
      'Revisions:
      '             Added code for y devision of strips.  Good when outlines have curve to them.
      '             Additional code for adding inLins to Poly and devide them into strips.
      '             this is needed for the voronoi where the strips are left out and centers
      '             line up with polygon vertexes.
      'Cases:       Without inLins polygon with holes
      '             Polygon with holes has holes facing Up, Down or both directions.
      '             Polygon with curves

      Dim Len As Double
      Dim X As Double

      Dim Pgs As cPolygons2D
      Dim Pg1 As cPolygons2D

      Dim I As Integer
      Dim J As Integer
      Dim M As Integer
      Dim N As Integer
      Dim NP As Integer

      Dim Lins1 As cLines2D
      Dim Lins2 As cLines2D
      Dim L1 As Integer
      Dim Pts() As sPoint2D

      Dim L2 As Integer
      Dim K As Integer

      Dim U() As Double

      '------Initialize stuff
      U = Points.GetUniqueOrdinates(xApp.App.Tol.PointMerge, "Y", True)
      ' The Y ordinates of inLins become extra cut levels alongside the vertex ordinates.
      Dim V() As Double = inLins.GetUniqueOrdinates(xApp.App.Tol.PointMerge, "Y", True)
      '
      '---Add and filter over all ordinates
      U = xApp.AddArrays(U, V)
      M = U.GetUpperBound(0)
      ' Slot 0 is unused, so only elements 1 to M are sorted.
      Array.Sort(U, 1, M)
      U = xApp.RemoveDuplicatesFromArray(U, True)

      Try

        '
        '------Add interior strip lines if size exceeds max strip height
        M = U.GetUpperBound(0)
        J = CInt((U(M) - U(1)) / inMaxStripHeight)
        If J > 1 Then
          '
          '---Resize array for maximum potential additional ordinates
          ReDim V(J)
          J = 0
          For I = 1 To M - 1
            ' Each gap taller than inMaxStripHeight gets one midpoint ordinate only. A gap of 30
            ' with a maximum of 10 becomes two gaps of 15, so a strip can still exceed the
            ' maximum.
            If U(I + 1) - U(I) > inMaxStripHeight Then
              J = J + 1
              V(J) = U(I) + (U(I + 1) - U(I)) / 2.0
            End If
          Next I
          '
          '---Resize array for actual number of additional ordinates added
          ReDim Preserve V(J)
          '---Add new ordinates
          U = xApp.AddArrays(U, V)
          '---Sort new array
          M = U.GetUpperBound(0)
          Array.Sort(U, 1, M)

        End If
        '
        Pgs = New cPolygons2D()
        '
        '------Devide Lines
        Lins1 = GetLines()
        Lins1.Add(inLins)

        ' Every line is cut at every ordinate in U, so each piece spans at most one strip.
        Lins1 = Lins1.DevideByYOffsets(U)
        Lins1.RemoveDuplicate()
        '
        '------For each strip, find all lines
        M = U.GetUpperBound(0)
        N = Lins1.Count()
        NP = 4
        '
        Pgs = New cPolygons2D(N)
        For I = 1 To M - 1

          J = 0
          Lins2 = New cLines2D(N)

          For K = 1 To N
            ' Pieces along X lie on a strip boundary and are never taken as strip sides.
            If Not Lins1(K).IsAlongX Then
              Dim TempPoint As sPoint2D = Lins1(K).GetMidPoint

              Dim lineHeight As Double = TempPoint.Y
              If IsGreater(lineHeight, U(I)) And IsLess(lineHeight, U(I + 1)) Then
                J = J + 1
                Lins2(J) = Lins1(K).Duplicate
              End If
            End If
          Next K


          '        '------Handle case of more that two segmants in strip
          If J > 1 Then
            ReDim Preserve Lins2.Lines(J)
            Lins2.SortByMidPOint("X", False)
            '
            '---Find pts on segments, order them then add polys
            Dim Pts1() As sPoint2D
            ' Every neighbouring pair of sides in the strip becomes a piece. This includes pairs
            ' that span a gap outside the shape or across a hole, which is why ClipPolygon and
            ' Subtract keep or drop pieces by testing their centroids.
            For L1 = 1 To J - 1
              ReDim Pts1(NP)

              ' Each side is ordered so the quad runs: bottom of the left side, top of the left
              ' side, top of the right side, bottom of the right side. This is the same order as
              ' the rectangle constructor, which gives a positive ComputeArea.
              If IsEqual(Lins2(L1).Pt1.Y, U(I), xApp.App.Tol.PointMerge) Then
                Pts1(1) = Lins2(L1).Pt1
                Pts1(2) = Lins2(L1).Pt2
              Else
                Pts1(1) = Lins2(L1).Pt2
                Pts1(2) = Lins2(L1).Pt1
              End If
              If IsEqual(Lins2(L1 + 1).Pt1.Y, U(I), xApp.App.Tol.PointMerge) Then
                Pts1(3) = Lins2(L1 + 1).Pt2
                Pts1(4) = Lins2(L1 + 1).Pt1
              Else
                Pts1(3) = Lins2(L1 + 1).Pt1
                Pts1(4) = Lins2(L1 + 1).Pt2
              End If

              '              '---Create polys
              L2 = L2 + 1
              Pgs(L2) = New cPolygon2D(Pts1)



              ' When two neighbouring corners coincide the piece is a triangle; otherwise it is a
              ' trapezoid.
              If Pts1(1).CheckOnPoint(Pts1(2)) OrElse Pts1(2).CheckOnPoint(Pts1(3)) OrElse _
                Pts1(3).CheckOnPoint(Pts1(4)) OrElse Pts1(4).CheckOnPoint(Pts1(1)) Then
                Pgs.Polygons(L2).ShapeType = BasicShapeTypes.QuadTriangle
              Else
                Pgs.Polygons(L2).ShapeType = BasicShapeTypes.Trapezoid
              End If

            Next L1
          End If

        Next I
        '
        ReDim Preserve Pgs.Polygons(L2)
        GetStripMesh = Pgs

      Catch ex As Exception

        '------Execption, turn debug ON to throw execption to IDE.
        If ForTesting Then
          HandleException(ex, "For Testing", "GetStripMesh", ExceptionActions.AddToLog)
        End If

        '------Return self
        Pg1 = New cPolygons2D(1)
        ' On any exception the result is a one-item set holding a copy of this polygon, so callers
        ' always get at least one polygon back.
        Pg1.Polygons(1) = Me.Duplicate
        GetStripMesh = Pg1

      End Try

    End Function
    Public Function GetStripMesh(ByVal inLins As cLines2D, ByVal inStripY() As Double) As cPolygons2D
      ' The strip levels join inLins as lines along X, as in the overload below.
      Dim Lins As New cLines2D(0)
      Lins.Add(inLins)
      For I As Integer = 1 To inStripY.GetUpperBound(0)
        Lins.Add(New cLine2D(0, inStripY(I), 10, inStripY(I)))
      Next I
      Return GetStripMesh(Lins, Double.MaxValue)
    End Function
    Public Function GetStripMesh(ByVal inStripY() As Double) As cPolygons2D
      '
      'INTENT:....... Determine the section of a polygon turning the segment
      'approximately parallel to the X axis and are within inStripHeight. The
      'polygon is
      ' divided into four sided polygons at points of side change.
      'INPUT:....... Poly - closed polygon to be divided into stripsU -
      'holder array of ordinates used to divide polygon StripsV - array of
      'x ordinates used to divide polygon inStripHeight - maximum height to
      'which Poly is divided
      'ASSUMES:..... No input lines or angles are 90 degrees.
      'OUTPUT:...... Poly - polygon divided into four sided polygons NumPolys -
      'the number of four sided Poly's NumStrips - the number of strips used
      'a  - constant (slope) of lines starting at the cutting x coordinate .
      '     using the y = ax + b equation of a line. . If x = a*y + b cose
      '     used then we should call a1. b  - constant (y-intercept) resolving
      'the x method call


      Dim I As Integer
      Dim inLins As cLines2D


      inLins = New cLines2D()
      For I = 1 To inStripY.GetUpperBound(0)
        ' Only the Y of each line is used, as a cut level. Being along X, the line never becomes a
        ' strip side, so the 0 to 10 span has no effect.
        inLins.Add(New cLine2D(0, inStripY(I), 10, inStripY(I)))
      Next I


      Return GetStripMesh(inLins, Double.MaxValue)


    End Function
#End Region '_________________________________________________________________
    '
#End Region
    '
#End Region
    '
  End Class 'END CLASS DEFINITION cPolygon2D

End Namespace
