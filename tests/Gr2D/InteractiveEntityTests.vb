''' <summary>Issue 14 job 3: the interactive cGrEnt… objects: sizing, handles, transforms, selection, snap points, drawing.</summary>
Public Class InteractiveEntityTests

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

End Class
