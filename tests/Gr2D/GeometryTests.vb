''' <summary>Geometry, and an L-shaped polygon drawn.</summary>
Public Class GeometryTests

    ''' <summary>An L-shaped cPolygon2D: area, centroid and section properties, then drawn onto a Bitmap.</summary>
    <Fact>
    Public Sub PolygonAreaCentroidPropsAndDraw()
        StartupTests.StartApp()
        ' L shape: 4 x 1 foot plus a 1 x 2 leg, counter clockwise, closed by repeating point 1.
        Dim pts() As sPoint2D = {P(0, 0), P(0, 0), P(4, 0), P(4, 1), P(1, 1), P(1, 3), P(0, 3), P(0, 0)}
        Dim pg As New cPolygon2D(pts)
        Assert.Equal(-6.0, pg.ComputeArea(), 6)            ' counter clockwise gives negative area
        Dim c As sPoint2D = pg.Centroid()
        Assert.Equal(1.5, c.X, 4) : Assert.Equal(1.0, c.Y, 4)
        Dim a, x0, y0, ix, iy, ixy As Double
        pg.ComputeBasicgeomProps(a, x0, y0, ix, iy, ixy)
        Assert.Equal(6.0, a, 6)
        Assert.Equal(1.5, x0, 6) : Assert.Equal(1.0, y0, 6)
        ' Ix about centroid: rect 4x1 (y 0.5) + rect 1x2 (y 2)
        Dim ixc As Double = 4.0 / 12.0 + 4.0 * (0.5 - y0) ^ 2 + 1.0 * 8.0 / 12.0 + 2.0 * (2.0 - y0) ^ 2
        Assert.Equal(ixc, ix, 6)
        Dim iyc As Double = 64.0 / 12.0 + 4.0 * (2.0 - x0) ^ 2 + 2.0 / 12.0 + 2.0 * (0.5 - x0) ^ 2
        Assert.Equal(iyc, iy, 6)
        Assert.True(pg.CheckPointInside(P(0.5, 2.5)))
        Assert.False(pg.CheckPointInside(P(2.5, 2.5)))       ' inside the bounds, outside the L

        ' A degenerate (zero area) polygon: centroid at the origin.
        Dim flat As New cPolygon2D(P(1, 1), P(2, 1), P(3, 1))
        Assert.Equal(0.0, flat.Centroid().X)
        Assert.Equal(Math.PI * 25, New sPoint2D(1, 1) With {.Dia = 10}.Area, 9)   ' a point's area from its diameter

        pg.DrawProps.Filled = True
        pg.DrawProps.FillColor1 = Color.Red
        Dim bm As Bitmap = DrawOnBitmap(New sBounds2D(-1, -1, 5, 4), Sub(g, v) pg.Draw2D(g, v))
        Dim v2 As cGraphicViewerGDI = MakeViewer(New sBounds2D(-1, -1, 5, 4), 200, 200)
        Dim inLeg As PointF = v2.ProjectedToDevice(P(0.5, 2.5))
        Dim outL As PointF = v2.ProjectedToDevice(P(2.5, 2.5))
        Assert.Equal(Color.Red.ToArgb, bm.GetPixel(CInt(inLeg.X), CInt(inLeg.Y)).ToArgb)
        Assert.Equal(Color.White.ToArgb, bm.GetPixel(CInt(outL.X), CInt(outL.Y)).ToArgb)

        ' Hatch lines take a head at their far end from the second arrow.
        Dim sq As New cPolygon2D(New cRectangle2D(0, 0, 2, 2))
        Dim aNone As New sArrowHead(eArrowHeadTypes.None), aHead As New sArrowHead(eArrowHeadTypes.Triangle)
        Dim hatch As Func(Of sArrowHead, Integer) = Function(a2) CountInk(DrawOnBitmap(New sBounds2D(-1, -1, 3, 3), Sub(g, v) sq.DrawHatchLines(g, v, New sDrawProperties(Color.Black, 1), New cLine2D(0, 0, 1, 0), 0.5, aHead, a2)))
        Assert.True(hatch(aHead) > hatch(aNone))

        ' A view option's texture fills the polygon drawn with its properties.
        Dim tex As String = IO.Path.GetTempFileName()
        Using aTex As New Bitmap(4, 4)
            Using g As Graphics = Graphics.FromImage(aTex)
                g.Clear(Color.Blue)
            End Using
            aTex.Save(tex, Imaging.ImageFormat.Png)
        End Using
        Dim opt As New sViewOption() With {.DrawProps = New sDrawProperties(Color.Black, 1)}
        opt.AssignObjTexture(opt, tex)
        Dim txd As New cPolygon2D(New cRectangle2D(0, 0, 2, 2)) With {.DrawProps = opt.DrawProps}
        Assert.False(Extent(DrawOnBitmap(New sBounds2D(-1, -1, 3, 3), Sub(g, v) txd.Draw2D(g, v)), Color.Blue).IsEmpty)
        IO.File.Delete(tex)
    End Sub

    ''' <summary>Clip, subtract and add of two overlapping squares; add of two far apart; split by a ray; strip mesh.</summary>
    <Fact>
    Public Sub PolygonClipSubtractAddSplitAndStrips()
        StartupTests.StartApp()
        Dim a As New cPolygon2D(New cRectangle2D(0, 0, 2, 2))
        Dim b As New cPolygon2D(New cRectangle2D(1, 1, 2, 2))
        Assert.Equal(1.0, SumArea(a.ClipPolygon(b)), 6)
        Assert.Equal(3.0, SumArea(a.Subtract(b)), 6)
        Dim u As cPolygons2D = a.Add(b)
        Assert.Equal(7.0, Math.Abs(u(1).ComputeArea()), 6)            ' the outer perimeter comes first
        Dim far As New cPolygon2D(New cRectangle2D(10, 10, 1, 1))
        Assert.Equal(2, a.Add(far).Count)                     ' bounds apart: both kept
        Dim top As cPolygon2D = a.SplitByXRay(0.5, True)
        Assert.Equal(3.0, Math.Abs(top.ComputeArea()), 6)
        Assert.Equal(4.0, SumArea(a.GetStripMesh(0.5)), 6)
        Assert.Equal(2, a.GetStripMesh(0.5).Count)                ' one cut at the middle of a tall gap
        Assert.Equal(3, a.GetStripMesh(New cLines2D(0), {0, 0.5, 1.5}).Count)   ' cut at the given levels
        ' A set clipped by b keeps the part inside b, or the part outside it.
        For Each r As ClipReturnTypes In {ClipReturnTypes.Inside, ClipReturnTypes.Outside}
            Dim aSet As New cPolygons2D()
            aSet.Add(a.Duplicate)
            aSet.Clip(b.Duplicate, r)
            Assert.Equal(If(r = ClipReturnTypes.Inside, 1.0, 3.0), SumArea(aSet), 6)
        Next
        ' A line across the closing edge alone puts its crossing into the outline.
        Dim edged As New cPolygon2D(New cRectangle2D(0, 0, 2, 2)), across As New cLines2D(1)
        across.Lines(1) = New cLine2D(1, -1, 1, 0.5)
        edged.MofifyForLinesIntersection(across)
        Assert.Equal(6, edged.Points.Count)
        Assert.Equal(1.0, edged.Points(5).X, 6)
        Dim cut As New cLine2D(1, -1, 1, 3), cuts As New cLines2D(1)
        cuts.Lines(1) = cut
        a.ClipLines(cuts)
        Assert.Equal("1,-1,1,3", String.Format("{0},{1},{2},{3}", cut.Pt1.X, cut.Pt1.Y, cut.Pt2.X, cut.Pt2.Y))   ' the caller's line is left where it was
    End Sub

    Private Function SumArea(ByVal inPgs As cPolygons2D) As Double
        Dim s As Double = 0
        For i As Integer = 1 To inPgs.Count
            s += Math.Abs(inPgs(i).ComputeArea())
        Next
        Return s
    End Function

    ''' <summary>Lines: length, angle, crossing and parallel checks, offset, extend, divide; polyline offset; lines to closed paths; rectangle packing; arc length.</summary>
    <Fact>
    Public Sub LinesPolylinesPathsPackingAndArcs()
        StartupTests.StartApp()
        Dim l1 As New cLine2D(0, 0, 3, 4)
        Assert.Equal(5.0, l1.Length(), 9)
        Assert.Equal(45.0, New cLine2D(0, 0, 1, 1).AngleDeg(), 9)
        Dim pts() As sPoint2D = Nothing
        Assert.Equal(LineLineChecks.Intersect, New cLine2D(0, 0, 2, 2).CheckIntersectionWithLine(New cLine2D(0, 2, 2, 0), pts))
        Assert.Equal(1.0, pts(1).X, 9) : Assert.Equal(1.0, pts(1).Y, 9)
        Assert.Equal(LineLineChecks.Parallel, New cLine2D(0, 0, 2, 0).CheckIntersectionWithLine(New cLine2D(0, 1, 2, 1)))
        Dim off As cLine2D = New cLine2D(0, 0, 2, 0).GetOffsetLine(1.0)
        Assert.Equal(-1.0, off.Pt1.Y, 9)                     ' right of the direction
        Dim ext As New cLine2D(0, 0, 1, 0)
        Assert.Equal(FunctionResponse.OK, ext.ExtendToMeet(New cLine2D(3, -1, 3, 1)))
        Assert.Equal(3.0, ext.Pt2.X, 9)
        Assert.Equal(FunctionResponse.NotOK, ext.ExtendToMeet(New cLine2D(0, 1, 1, 1)))
        Dim parts() As cLine2D = New cLine2D(0, 0, 10, 0).DivideInEqualParts(4)
        Assert.Equal(5.0, parts(2).Pt2.X, 9)

        Dim pl As New cPolyLine2D(3)
        pl.Points(1) = P(0, 0) : pl.Points(2) = P(2, 0) : pl.Points(3) = P(2, 2)
        Dim opl As cPolyLine2D = pl.GetOffsetPLine(1.0)
        Assert.Equal(3.0, opl.Points(2).X, 9) : Assert.Equal(-1.0, opl.Points(2).Y, 9)
        Assert.Equal(3, opl.Points.Count)

        Dim lins As New cLines2D()
        lins.Add(New cLine2D(0, 0, 2, 0)) : lins.Add(New cLine2D(2, 2, 2, 0))
        lins.Add(New cLine2D(2, 2, 0, 2)) : lins.Add(New cLine2D(0, 0, 0, 2))
        lins.Add(New cLine2D(1, 1, 1, 1))                    ' a line whose ends merge is dropped
        Dim paths As cPolygons2D = lins.GetClosedLinePaths()
        Assert.Equal(1, paths.Count)
        Assert.Equal(4.0, Math.Abs(paths(1).ComputeArea()), 6)

        Dim rs As New cRectangles2D(0)
        rs.Add(New cRectangle2D(0, 0, 4, 4)) : rs.Add(New cRectangle2D(0, 0, 2, 1))
        rs.Add(New cRectangle2D(0, 0, 2, 1)) : rs.Add(New cRectangle2D(0, 0, 3, 3))
        rs.ArrangeCompact(0, 6, 0)
        For i As Integer = 1 To rs.Count
            Assert.True(rs.Items(i).X1 >= 0 And rs.Items(i).X1 + rs.Items(i).Width <= 6, "rect " & i & " x " & rs.Items(i).X1)
            For k As Integer = i + 1 To rs.Count
                Dim ri As cRectangle2D = rs.Items(i), rk As cRectangle2D = rs.Items(k)
                Dim ovx As Boolean = ri.X1 < rk.X1 + rk.Width - 0.000001 And rk.X1 < ri.X1 + ri.Width - 0.000001
                Dim ovy As Boolean = ri.Y1 < rk.Y1 + rk.Height - 0.000001 And rk.Y1 < ri.Y1 + ri.Height - 0.000001
                Assert.False(ovx And ovy, "rects " & i & " and " & k & " overlap")
            Next
        Next

        Dim arc As New cCircularArc(P(0, 0), 2.0, 0.0, 90.0)
        Assert.Equal(Math.PI, arc.GetLength(), 9)
        Assert.Equal(Math.PI / 2, arc.ArcPart(0.25, 0.75).GetLength(), 9)
    End Sub

    ''' <summary>Strips of a shape below zero, double offset corners, a loose line is no closed path, packing, flip about y = x.</summary>
    <Fact>
    Public Sub StripsDoubleOffsetPathsPackingAndFlip()
        StartupTests.StartApp()
        Dim L As New cPolygon2D(New sPoint2D() {P(0, 0), P(0, -20), P(4, -20), P(4, -18), P(2, -18), P(2, -14), P(0, -14)})
        Dim st As cPolygons2D = L.GetStripMesh(1.5)
        Assert.Equal(4, st.Count)
        Assert.Equal(16.0, SumArea(st), 6)

        Dim pl As New cPolyLine2D(3)
        pl.Points(1) = P(0, 0) : pl.Points(2) = P(4, 0) : pl.Points(3) = P(4, 3)
        Dim dpl As cPolyLine2D = pl.GetDoubleOffsetPLine(2.0)
        Assert.Equal(14.0, Math.Abs(New cPolygon2D(dpl.Points.Points).ComputeArea()), 6)

        Dim lins As New cLines2D()
        lins.Add(New cLine2D(0, 0, 2, 0)) : lins.Add(New cLine2D(2, 0, 1, 2)) : lins.Add(New cLine2D(1, 2, 0, 0))
        lins.Add(New cLine2D(5, 0, 7, 0)) : lins.Add(New cLine2D(7, 0, 7, 2))
        lins.Add(New cLine2D(7, 2, 5, 2)) : lins.Add(New cLine2D(5, 2, 5, 0))
        lins.Add(New cLine2D(10, 0, 12, 1))
        Dim paths As cPolygons2D = lins.GetClosedLinePaths()
        Assert.Equal(2, paths.Count)
        Assert.Equal(6.0, SumArea(paths), 6)

        ' A column past the first, and a new group; then a column started by a stacked item.
        For Each whs As Double() In {New Double() {3, 2, 3, 2, 2, 5, 1, 1, 4, 1, 2, 2}, New Double() {2, 2, 1, 1, 1, 2, 1, 1}}
            Dim rs As New cRectangles2D(0)
            For j As Integer = 0 To whs.Length - 1 Step 2
                rs.Add(New cRectangle2D(0, 0, whs(j), whs(j + 1)))
            Next
            rs.ArrangeCompact(0.5, 7, 0.5)
            For i As Integer = 1 To rs.Count
                Dim ri As cRectangle2D = rs.Items(i)
                Assert.True(ri.X1 >= 0 And ri.X1 + ri.Width <= 7, "rect " & i & " x " & ri.X1)
                For k As Integer = i + 1 To rs.Count
                    Dim rk As cRectangle2D = rs.Items(k)
                    Assert.False(ri.X1 < rk.X1 + rk.Width And rk.X1 < ri.X1 + ri.Width And ri.Y1 < rk.Y1 + rk.Height And rk.Y1 < ri.Y1 + ri.Height, "rects " & i & " and " & k & " overlap")
                Next
            Next
        Next

        Dim fl As New cLine2D(3, 4, 1, 0)
        fl.FlipAboutLine(New cLine2D(0, 0, 1, 1))
        Assert.Equal(4.0, fl.Pt1.X, 9) : Assert.Equal(3.0, fl.Pt1.Y, 9)
        Assert.Equal(0.0, fl.Pt2.X, 9) : Assert.Equal(1.0, fl.Pt2.Y, 9)
    End Sub

    ''' <summary>Relative margins are fractions of the box before it grows, on every side; an absolute inflate grows a rectangle evenly.</summary>
    <Fact>
    Public Sub RelativeMarginsGrowTheBoxEvenly()
        StartupTests.StartApp()
        Dim b As New sBounds2D(0, 0, 10, 10)
        b.AdjustByMargins(New sMargins2D(0.1, 0.1, 0.1, 0.1, False))
        Assert.Equal(-1.0, b.MinX, 9) : Assert.Equal(-1.0, b.MinY, 9)
        Assert.Equal(11.0, b.MaxX, 9) : Assert.Equal(11.0, b.MaxY, 9)
        ' A rectangle grown by an absolute amount grows by that amount, evenly.
        Dim rc As New cRectangle2D(0, 0, 10, 10)
        rc.Inflate(2, 2, False)
        Assert.Equal(-1.0, rc.X1, 9) : Assert.Equal(12.0, rc.Width, 9)
        ' Reading a bounds element stops at the end tag it is given, leaving the next element.
        Dim f As String = IO.Path.GetTempFileName()
        IO.File.WriteAllLines(f, {"<Bounds>", "</Bounds>", "<Next>1</Next>"})
        Dim r As New cXMLFile(f, OpenMode.Input)
        r.ReadNextLine()
        b.ReadFromXML(r, "/Bounds")
        r.ReadNextLine()
        Assert.Equal("Next", r.TagText)
        r.CloseFile()
        IO.File.Delete(f)
    End Sub

    ''' <summary>A point pattern line set by count puts that many points on the line.</summary>
    <Fact>
    Public Sub PointPatternLineByCountGivesItsPoints()
        StartupTests.StartApp()
        Dim pp As New sPointPatternLine(3, 1.0)
        Assert.Equal(3, pp.GetPoints(New cLine2D(0, 0, 10, 0)).Count)
    End Sub

End Class
