''' <summary>The interactive cGrEnt… objects: sizing, handles, transforms, selection, snap points, drawing.</summary>
Public Class InteractiveEntityTests
    Inherits ViewerKit

    Private Function Bnd(ByVal inE As cGraphicEntity) As String
        Dim b As New sBounds2D(0.0)
        inE.UpdateBounds(b)
        Return String.Format("{0:0.###},{1:0.###},{2:0.###},{3:0.###}", b.MinX, b.MinY, b.MaxX, b.MaxY)
    End Function

    ''' <summary>A cGrEntLine: drawn, picked, its end handle dragged, resized by a reference line, moved, turned, scaled and mirrored.</summary>
    <Fact>
    Public Sub LineSizesByHandlesAndTransforms()
        StartupTests.StartApp()
        Dim ln As New cGrEntLine(0, 0, 4, 0)
        ln.DrawProperties = New sDrawProperties(Color.Black, 1)      ' the default properties are the viewer helper's case
        Dim bm As Bitmap = DrawOnBitmap(New sBounds2D(-1, -3, 5, 3), Sub(g, v) ln.Draw2D(g, v))
        Assert.True(CountInk(bm) > 0)
        Assert.False(ln.SelectAtPoint(2, 2))
        Assert.True(ln.SelectAtPoint(2, 0))
        Assert.True(ln.Selected)
        Assert.Equal(2, ln.GetSnapPoints().Count)
        Assert.Equal(1, ln.GetSnapLines().Count)

        ' the selected line shows its handles on the next draw; a click on the end handle then drags that end
        DrawOnBitmap(New sBounds2D(-1, -3, 5, 3), Sub(g, v) ln.Draw2D(g, v))
        Assert.True(ln.SizingHandles.IsAnyVisible())
        Assert.True(ln.SelectAtPoint(4, 0))
        Assert.Equal(1, ln.SizingHandles.SelectedIndex())
        Dim mm As New sMouseMovement()
        mm.X = 4 : mm.Y = 2
        ln.OnMouseMove(mm, GrViewerModes.ObjectEdit)
        Assert.Equal("0,0,4,2", Bnd(ln))

        ln.SizeByRefLine(0, 0, 2, 0)
        Assert.Equal("0,0,2,0", Bnd(ln))
        ln.Move(1, 1, 0)
        Assert.Equal("1,1,3,1", Bnd(ln))
        ln.Scale(2, 2, 1)
        Assert.Equal("2,2,6,2", Bnd(ln))
        ln.RotateZ(90)
        Assert.Equal(90.0, ln.TransformsGlobal.Rz, 9)
        Assert.Equal("2,-6,2,-2", Bnd(ln))                        ' a positive angle turns clockwise, as sPoint2D.Rotate does
        ln.MirrorXGlobal()
        Assert.Equal("2,2,2,6", Bnd(ln))                          ' flipped about the x axis, as FlipAxisTypes.X is
        Assert.Equal(4, ln.TransformHistory.Count())               ' move, scale, rotate, mirror
        Assert.Equal(4, New cGrEntLine(ln).TransformHistory.Count())
    End Sub

    ''' <summary>A cGrEntPolygon and a cGrEntCircleInRect: picked inside when filled, on the outline only when not, and sized by a reference line.</summary>
    <Fact>
    Public Sub ShapesSelectAndSize()
        StartupTests.StartApp()
        Dim pg As New cGrEntPolygon({P(0, 0), P(0, 0), P(4, 0), P(4, 2), P(0, 2)})
        Assert.False(pg.SelectAtPoint(2, 1))                      ' unfilled: the middle is not on it
        Assert.False(pg.Selected)
        Assert.True(pg.SelectAtPoint(0, 1))                       ' the closing edge of an open point list
        Assert.True(pg.Selected)
        Assert.True(pg.SelectInRectangle(-1, -1, 5, 3))
        Assert.False(pg.SelectInRectangle(1, -1, 5, 3))
        Dim dp As sDrawProperties = pg.DrawProperties
        dp.Filled = True : pg.DrawProperties = dp
        DrawOnBitmap(New sBounds2D(-1, -1, 5, 3), Sub(g, v) pg.Draw2D(g, v))
        Assert.True(pg.SelectAtPoint(2, 1))

        Dim c As New cGrEntCircleInRect(0, 0, 1)
        c.DrawProperties = New sDrawProperties(Color.Black, 1)
        c.SizeByRefLine(0, 0, 4, 4)                                   ' the circle follows its rectangle on the next draw
        Dim bm As Bitmap = DrawOnBitmap(New sBounds2D(-1, -1, 5, 5), Sub(g, v) c.Draw2D(g, v))
        Assert.True(CountInk(bm) > 0)
        Assert.Equal("0,0,4,4", Bnd(c))
        Assert.False(c.SelectAtPoint(0.2, 0.2))                       ' a corner of the box is outside the circle
        Assert.True(c.SelectAtPoint(2, 3))
        Assert.Equal(0, c.GetSnapPoints().Count)

        ' A turned rectangle fitted into a box twice its own box is twice its size, at 45 degrees too.
        For Each aAng As Double In {30.0, 45.0, 120.0}
            Dim r As New cGrEntRectangle(0, 0, 4, 2)
            r.SetTransformsLocal(0, 0, aAng, 1, 1)
            r.GenerateMesh()
            Dim b As sBounds2D = r.ProjectedBounds
            r.FitInRectangle(New cRectangle2D(b.MinX, b.MinY, 2 * b.Width, 2 * b.Height))
            Assert.Equal(8.0, r.Width, 4) : Assert.Equal(4.0, r.Height, 4)
        Next
    End Sub

    ''' <summary>A cGrEntTextInRect, as the host's Draw > Text makes it, draws its text inside its rectangle.</summary>
    <Fact>
    Public Sub TextInRectDrawsItsTextInItsRectangle()
        StartupTests.StartApp()
        Dim t As New cGrEntTextInRect(0, 0, 4, 2, "Hello")
        Dim bm As Bitmap = DrawOnBitmap(New sBounds2D(-2, -2, 6, 6), Sub(g, v) t.Draw2D(g, v))
        Dim inside As Integer = CountInk(bm.Clone(New Rectangle(50, 100, 100, 50), bm.PixelFormat))
        Assert.True(inside > 0)
        Assert.Equal(inside, CountInk(bm))
    End Sub

    ''' <summary>A viewer over the given entities showing -20,-20 to 60,40, drawn once.</summary>
    Private Sub Show(ParamArray inEnts() As cGraphicEntity)
        For Each aEnt As cGraphicEntity In inEnts
            If aEnt.DrawProperties.LineColor.IsEmpty Then aEnt.DrawProperties = New sDrawProperties(Color.Black, 1)
        Next
        OpenViewer(400, 300, inEnts)
        myViewer.GraphicModel.UseFixedBounds = True
        myViewer.GraphicModel.ProjectedBounds = New sBounds2D(-20, -20, 60, 40)
        myViewer.ResetView()
        myViewer.RefreshDisplay()
    End Sub

    ''' <summary>Picked in the viewer, each entity shows the handles its code makes, and a
    ''' Shift-drag of its last handle resizes it (the text's one handle turns it).</summary>
    <Fact>
    Public Sub EachEntityShowsItsHandlesAndResizesByThemInTheViewer()
        StartupTests.StartApp()
        Dim pg As New cGrEntPolygon({P(0, 0), P(0, 0), P(8, 0), P(8, 4), P(0, 4)})
        Dim pl As New cGrEntPolyLine({P(0, 0), P(0, 0), P(8, 0), P(8, 4)})
        pg.ShowNodes = True : pl.ShowNodes = True                 ' the default shows the bounding box instead
        Dim c As New cGrEntCircleInRect(0, 0, 0)
        c.SizeByRefLine(0, 0, 8, 4)
        Dim el As New cGrEntEllipseInRect(0, 0)
        el.SizeByRefLine(0, 0, 8, 4)
        Dim t As New cGrEntTextInRect(0, 0, 8, 4, "Text")
        Dim ents() As cGraphicEntity = {pg, pl, New cGrEntCircleByLine(4, 2, 6, 2), c, el, New cGrEntDimLine(P(0, 0), P(8, 0), P(4, 2), "8"), t}
        Dim picks() As sPoint2D = {P(4, 0), P(4, 0), P(4, 2), P(4, 2), P(0, 2), P(4, 0), P(4, 2)}
        For i As Integer = 0 To ents.Length - 1
            Dim e As cGraphicEntity = ents(i)
            Show(e)
            ClickAt(picks(i).X, picks(i).Y)
            myViewer.RefreshDisplay()
            Dim h As cGRSizingHandle = e.SizingHandles(e.SizingHandles.Count - 1)
            Assert.True(h.Visible, e.GetType.Name)
            Dim before As String = Bnd(e) & t.Angle
            myViewer.OnKeyDown(myPic, New KeyEventArgs(Keys.ShiftKey Or Keys.Shift))
            Raise(myPic, "OnMouseDown", Args(MouseButtons.Left, 1, h.X0, h.Y0))
            Raise(myPic, "OnMouseMove", Args(MouseButtons.Left, 1, h.X0 + 2, h.Y0 + 1))
            Raise(myPic, "OnMouseUp", Args(MouseButtons.Left, 1, h.X0, h.Y0))
            myViewer.OnKeyUp(myPic, New KeyEventArgs(Keys.ShiftKey))
            myViewer.RefreshDisplay()
            Assert.True(e.Selected, e.GetType.Name)
            Assert.NotEqual(before, Bnd(e) & t.Angle)
        Next
        Assert.Equal(8, New cPolygon2D(New cCircle2D(1), 8).Points.Count)   ' round handles are drawn from it
    End Sub

    ''' <summary>A cGrEntCircleInRect mirrored about the x axis goes across it.</summary>
    <Fact>
    Public Sub CircleInRectMirrorsAboutX()
        StartupTests.StartApp()
        Dim c As New cGrEntCircleInRect(0, 0, 0)
        c.SizeByRefLine(1, 1, 5, 5)
        Show(c)
        Assert.Equal("1,1,5,5", Bnd(c))
        c.MirrorXGlobal()
        myViewer.RefreshDisplay()
        Assert.Equal("1,-5,5,-1", Bnd(c))
        Assert.True(c.SelectAtPoint(3, -3))
    End Sub

    ''' <summary>A line drawn right to left with its caption shown keeps its end points.</summary>
    <Fact>
    Public Sub LineCaptionLeavesTheLineDirection()
        StartupTests.StartApp()
        Dim ln As New cGrEntLine(4, 0, 0, 0)
        ln.Caption = "A" : ln.ShowCaption = True
        ln.TextProperties = New sTextProperties(Color.Black, "Arial", 0)
        DrawOnBitmap(New sBounds2D(-1, -3, 5, 3), Sub(g, v) ln.Draw2D(g, v))
        Assert.Equal(4.0, ln.Line.Pt1.X)
        Assert.Equal(0.0, ln.Line.Pt2.X)
    End Sub

    ''' <summary>A cGrEntCurveGeneral is picked on its curve, drawn or not.</summary>
    <Fact>
    Public Sub CurveIsPickedOnItsCurve()
        StartupTests.StartApp()
        Dim cv As New cGrEntCurveGeneral({P(0, 0), P(1, -0.5), P(2, -1.8), P(3, -0.5), P(4, -1.8)}, CurveTypes.Cardinal)
        Assert.True(cv.SelectAtPoint(2, -1.8))
        Assert.False(cv.SelectAtPoint(2, 0))
        Show(cv)
        cv.Selected = False
        ClickAt(3, -0.5)
        Assert.True(cv.Selected)
    End Sub

    ''' <summary>A cGrEntDimLine from 3 points, as the host's Draw > Dimension line makes it, is
    ''' picked on the dimension line drawn at its offset.</summary>
    <Fact>
    Public Sub DimLineIsPickedOnItsDrawnLine()
        StartupTests.StartApp()
        Dim d As New cGrEntDimLine(P(0, 0), P(6, 0), P(3, 2), "6")
        Show(d)
        ClickAt(5, 2)
        Assert.Same(d, myViewer.GraphicModel.SelectedObjects(0))
        d.Selected = False
        Assert.False(d.SelectAtPoint(5, 1))
    End Sub

    ''' <summary>A cGrEntCircleInRect made from a centre and a radius keeps that radius when drawn.</summary>
    <Fact>
    Public Sub CircleInRectKeepsItsRadiusWhenDrawn()
        StartupTests.StartApp()
        Dim c As New cGrEntCircleInRect(1, 2, 3)
        c.DrawProperties = New sDrawProperties(Color.Black, 1)
        DrawOnBitmap(New sBounds2D(-3, -2, 5, 6), Sub(g, v) c.Draw2D(g, v))
        Assert.Equal("-2,-1,4,5", Bnd(c))
    End Sub

    ''' <summary>A cGrEntEllipseCutY sits on the rectangle it is made from.</summary>
    <Fact>
    Public Sub EllipseCutYSitsOnItsRectangle()
        StartupTests.StartApp()
        Dim e As New cGrEntEllipseCutY(10, 5, 4, 2, 0)
        Dim b As New sBounds2D(0.0)
        e.UpdateBounds(b)
        Assert.Equal(10.0, b.MinX, 2)
        Assert.Equal(5.0, (b.MinY + b.MaxY) / 2, 2)
    End Sub

End Class
