''' <summary>Grid systems, colour scales and contours; drawing styles.</summary>
Public Class GridColourStyleTests

    ''' <summary>An orthogonal plan grid and its 2D view, both drawn; a colour scale by value, index and ID; contour bands over a triangle.</summary>
    <Fact>
    Public Sub GridViewColourScaleAndContours()
        StartupTests.StartApp()
        Dim plan As New cGrGridSystemPlan()
        ' The assertions below pin the layout: the first set is captioned A, B, C and the second
        ' set has a line at 5.
        plan.GenerateOrtho(3, 2, 10, 5)
        Assert.Equal("B", plan(1).GridLines(2).Caption)
        Assert.Equal(5.0, plan(2).GridLines(2).Cord)
        Dim v As sView2D = plan.GenerateView2D()
        ' Three lines each crossed by two give one segment apiece (3*1), and two lines each
        ' crossed by three give two apiece (2*2), so 7 in all.
        Assert.Equal(2 * 2 + 3 * 1, v.Lines.Count)                  ' segments between neighbouring grid lines
        ' The view's line list is indexed from 1, so the loop runs from 1 to Count.
        For i As Integer = 1 To v.Lines.Count
            Assert.NotNull(v.Lines(i))
        Next
        ' Three lines give 2 spans and two lines give 1 span.
        Assert.Equal(2 + 1 + 1 + 1, v.DimLines.Count)              ' spans plus one overall dimension per direction
        ' the plan draws as its view draws
        Dim drawn As Bitmap = DrawOnBitmap(New sBounds2D(-5, -10, 25, 15), Sub(g, vw) plan.Draw2D(g, vw))
        Assert.NotEqual(0, CountInk(drawn))
        ' Both drawings use the same bounds and a 200 by 200 bitmap, so equal ink counts mean the
        ' plan draws as much as its generated view.
        Assert.Equal(CountInk(drawn), CountInk(DrawOnBitmap(New sBounds2D(-5, -10, 25, 15), Sub(g, vw) v.Draw2D(g, vw))))

        Dim cs As New cColorScaleSet(2)
        Assert.Equal(23, cs.Count())
        cs.SetScaleRange(0, 23)
        ' Values below and above the 0 to 23 range each still give a fixed colour rather than
        ' failing.
        Assert.Equal(Color.FromArgb(200, 0, 200).ToArgb, cs.GetColor(-5.0).ToArgb)
        Assert.Equal(Color.FromArgb(0, 0, 187).ToArgb, cs.GetColor(99.0).ToArgb)
        Assert.Equal(Color.FromArgb(255, 0, 85).ToArgb, cs.GetColor(1.5).ToArgb)
        ' An Integer argument looks up by index and a Double by value: the value 1.5 gives the
        ' colour of index 3, and index 0 gives Color.Empty.
        Assert.Equal(cs.GetColor(3).ToArgb, cs.GetColor(1.5).ToArgb)
        Assert.Equal(Color.Empty, cs.GetColor(0))
        ' The IDs line up with indices from 0, so "mid" names index 2; an unknown ID gives
        ' LightGray.
        cs.SetReferenceIDs({"", "low", "mid"})
        Assert.Equal(cs.GetColor(2).ToArgb, cs.GetColor("mid").ToArgb)
        Assert.Equal(Color.LightGray.ToArgb, cs.GetColor("none").ToArgb)

        ' Z holds the value at each corner; the right-angled legs are 10 long, so the triangle's
        ' area is 10*10/2 = 50.
        Dim a As New sPoint2D(0, 0, 0), b As New sPoint2D(10, 0, 10), c As New sPoint2D(0, 10, 10)
        Dim bands() As cPolygon2D = cs.Contourer.MakeContour(a, b, c, 10, 0, 2, cs)
        Dim total As Double = 0
        ' The band array is read from index 1, so element 0 is not summed.
        For i As Integer = 1 To bands.GetUpperBound(0)
            ' Abs keeps the sum independent of each band's point order.
            total += Math.Abs(bands(i).ComputeArea())
        Next
        Assert.True(bands.GetUpperBound(0) > 2, "bands " & bands.GetUpperBound(0))
        Assert.Equal(50.0, total, 6)                                  ' the bands tile the triangle
        ' All three corners hold the value 4, so there is no band boundary to cut along.
        Dim flat() As cPolygon2D = cs.Contourer.MakeContour(New sPoint2D(0, 0, 4), New sPoint2D(1, 0, 4), New sPoint2D(0, 1, 4), 10, 0, 2, cs)
        Assert.Equal(1, flat.GetUpperBound(0))                        ' one value: one triangle
        ' The first point's W carries the colour index of the band's value.
        Assert.Equal(cs.GetColorIndex(4), CInt(flat(1).Points(1).W))
    End Sub

    ''' <summary>sDrawProperties and sTextProperties give pens, brushes and fonts, and come back the same through XML.</summary>
    <Fact>
    Public Sub DrawAndTextPropertiesMakeToolsAndRoundTrip()
        StartupTests.StartApp()
        Dim dp As New sDrawProperties(Color.Red, 2, Color.Blue, True, True)
        dp.LineStyle = Drawing2D.DashStyle.Dash
        dp.Transparancy = 100
        Using pen As Pen = dp.GetPen()
            Assert.Equal(Color.Red.ToArgb, pen.Color.ToArgb)
            ' The pen width is the line width scaled by the application's basic line thickness.
            Assert.Equal(CSng(2 * xApp.GetBasicLineThickness), pen.Width, 4)
            ' A dashed pen's pattern holds a dash and a gap.
            Assert.Equal(2, pen.DashPattern.Length)
        End Using
        ' The structure assignment copies dp, so dp stays dashed for the XML write below and the
        ' read-back can expect Dash.
        Dim solid As sDrawProperties = dp : solid.LineStyle = Drawing2D.DashStyle.Solid
        Assert.Equal(Drawing2D.DashStyle.Solid, solid.GetPen().DashStyle)
        Assert.NotEqual(Drawing2D.DashStyle.Solid, solid.GetPen(True).DashStyle)     ' hidden lines are dashed
        Assert.Equal(Color.Blue.ToArgb, CType(dp.GetBrush(), SolidBrush).Color.ToArgb)
        ' A FillGradient of -1 switches the brush from solid to hatched.
        Dim hatch As sDrawProperties = dp : hatch.FillGradient = -1
        Assert.IsType(Of Drawing2D.HatchBrush)(hatch.GetBrush())

        Dim tp As New sTextProperties(Color.Green, "Arial", 10)
        tp.Bold = True : tp.Underline = True
        Using fnt As Font = tp.GetFont()
            Assert.True(fnt.Bold And fnt.Underline)
        End Using
        ' all3 is a copy, so tp stays non-italic and reads back that way.
        Dim all3 As sTextProperties = tp : all3.Italic = True
        Using fnt As Font = all3.GetFont(2.0)
            Assert.True(fnt.Bold And fnt.Italic And fnt.Underline)
        End Using
        Assert.Equal(Color.Green.ToArgb, CType(tp.GetBrush(), SolidBrush).Color.ToArgb)
        ' A clone keeps the tab widths as they are and its own copy of the parameters.
        Dim tabbed As New sTextProperties(Color.Green, "Arial", 10, 0, , , , , 30)
        tabbed.Params.Add(New sParameterInText("W", "10", "width"))
        Dim tabbedCopy As sTextProperties = tabbed.Clone
        Assert.Equal(tabbed.TabWidths, tabbedCopy.TabWidths)
        ' ToString joins the name and value with "=" and leaves out the description.
        Assert.Equal("W=10", tabbedCopy.Params.ToString)

        Dim f As String = IO.Path.GetTempFileName()
        Dim w As New cXMLFile(f, OpenMode.Output)
        ' Both structures are written at level 0, one element each, in this order.
        dp.WriteToXML(w, 0) : tp.WriteToXML(w, 0)
        w.CloseFile()
        Dim r As New cXMLFile(f, OpenMode.Input)
        Dim dp2 As New sDrawProperties(), tp2 As New sTextProperties()
        ' Each ReadNextLine steps to the next element, so the reads must follow the write order.
        r.ReadNextLine() : dp2.FromAttrPairList(r.AttributesPairString)
        r.ReadNextLine() : tp2.FromAttrPairList(r.AttributesPairString)
        r.CloseFile()
        IO.File.Delete(f)
        Assert.Equal(Color.Red.ToArgb, dp2.LineColor.ToArgb) : Assert.Equal(2.0, dp2.LineWidth)
        Assert.Equal(Drawing2D.DashStyle.Dash, dp2.LineStyle)
        Assert.Equal(Color.Blue.ToArgb, dp2.FillColor1.ToArgb)
        Assert.True(dp2.Filled And dp2.Outlined)
        Assert.Equal(100, dp2.Transparancy)
        Assert.Equal(Color.Green.ToArgb, tp2.Color.ToArgb) : Assert.Equal("Arial", tp2.FontName)
        Assert.Equal(10.0, tp2.Size) : Assert.True(tp2.Bold And tp2.Underline And Not tp2.Italic)
    End Sub

End Class
