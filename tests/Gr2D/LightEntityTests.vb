''' <summary>Lightweight entities draw, select, bound, transform and round-trip through XML.</summary>
Public Class LightEntityTests

    Private Function Square() As cPolygon2D
        Return New cPolygon2D(New cRectangle2D(0, 0, 2, 2))
    End Function

    Private Function Path() As cPolyLine2D
        Dim pl As New cPolyLine2D(3)
        pl.Points(1) = P(0, 0) : pl.Points(2) = P(2, 0) : pl.Points(3) = P(2, 2)
        Return pl
    End Function

    Private Function Dim1() As cDimLine2D
        Dim d As New cDimLine2D(True)
        d.Pt1 = P(0, 0) : d.Pt2 = P(4, 0) : d.Pt3 = P(2, 1) : d.Caption = "4 ft"
        Return d
    End Function

    Private Function Bnd(ByVal inE As iGraphicEntity2D) As String
        Dim b As sBounds2D = inE.GetBounds()
        Return String.Format("{0:0.###},{1:0.###},{2:0.###},{3:0.###}", b.MinX, b.MinY, b.MaxX, b.MaxY)
    End Function

    ''' <summary>Writes inEnt to a cXMLFile and reads it into inBlank.</summary>
    Private Sub WriteAndReadBack(ByVal inEnt As iGraphicEntity2D, ByVal inBlank As iGraphicEntity2D)
        Dim f As String = IO.Path.GetTempFileName()
        Dim w As New cXMLFile(f, OpenMode.Output)
        inEnt.WriteToXML(w, 0)
        w.CloseFile()
        Dim r As New cXMLFile(f, OpenMode.Input)
        inBlank.ReadFromXML(r, "")
        r.CloseFile()
        IO.File.Delete(f)
    End Sub

    ''' <summary>Each entity written to a cXMLFile and read into a blank one gives back the same kind and bounds.</summary>
    <Fact>
    Public Sub WriteToXmlThenReadFromXmlGivesSameEntity()
        StartupTests.StartApp()
        Dim ents() As iGraphicEntity2D = {New cLine2D(1, 2, 3, 5), Square(), Path(), Dim1(), New cCallOut2D("A", New cPoints2D({P(0, 0), P(0, 0), P(3, 1)})), New cTextBox("AB", P(1, 1), 0.0)}
        Dim blanks() As iGraphicEntity2D = {New cLine2D(), New cPolygon2D(), New cPolyLine2D(0), New cDimLine2D(True), New cCallOut2D(), New cTextBox()}
        For i As Integer = 0 To ents.Length - 1
            WriteAndReadBack(ents(i), blanks(i))
            Assert.Equal(ents(i).EntityType(), blanks(i).EntityType())
            Assert.True(Bnd(blanks(i)) <> "0,0,0,0", ents(i).EntityType() & " read back nothing")
            Assert.Equal(Bnd(ents(i)), Bnd(blanks(i)))
        Next
        Dim tagged As cPolygon2D = Square(), taggedBack As New cPolygon2D()
        tagged.Tag = "T"
        WriteAndReadBack(tagged, taggedBack)
        Assert.Equal("T", taggedBack.Tag)
    End Sub

    ''' <summary>Draw, select at a point and in a rectangle, and the transforms, through iGraphicEntity2D.</summary>
    <Fact>
    Public Sub DrawSelectAndTransform()
        StartupTests.StartApp()
        Dim ents() As iGraphicEntity2D = {New cLine2D(0, 0, 2, 2), Square(), Path()}
        Dim picks() As sPoint2D = {P(1, 1), P(1, 1), P(2, 1)}
        For i As Integer = 0 To ents.Length - 1
            Dim e As iGraphicEntity2D = ents(i)
            Dim bm As Bitmap = DrawOnBitmap(New sBounds2D(-1, -1, 3, 3), Sub(g, v) e.Draw2D(g, v))
            Assert.True(CountInk(bm) > 0, e.EntityType() & " drew nothing")
            Assert.True(e.SelectAtPoint(picks(i).X, picks(i).Y), e.EntityType() & " not picked")
            Assert.False(e.SelectAtPoint(-5, 7), e.EntityType() & " picked far away")
            Assert.True(e.SelectInRectangle(New cRectangle2D(-1, -1, 4, 4)), e.EntityType() & " not inside a window around it")
            Assert.False(e.SelectInRectangle(New cRectangle2D(5, 5, 1, 1)), e.EntityType() & " inside a window away")
            e.Move(1, 1)
            Assert.Equal("1,1,3,3", Bnd(e))
            e.Scale(2, 1)
            Assert.Equal("2,1,6,3", Bnd(e))
            e.Rotate(90.0)
            Assert.Equal("1,-6,3,-2", Bnd(e))                  ' a positive angle turns clockwise
            e.FlipAboutAxis(FlipAxisTypes.X)
            Assert.Equal("1,2,3,6", Bnd(e))
            Dim ax As New cLine2D(5, 5, 5, 9)
            e.AlignFromOriginToLine(ax)
            Assert.NotEqual("1,2,3,6", Bnd(e))
            e.AlignFromLineToOrigin(ax)
            Assert.Equal("1,2,3,6", Bnd(e))
        Next
        Dim ln As New cLine2D(0, 0, 2, 2)
        Assert.True(ln.SelectAtPoint(1, 1) And ln.Selected)
        Dim dl As cDimLine2D = Dim1()
        For i As Integer = 1 To 2
            DrawOnBitmap(New sBounds2D(-1, -1, 5, 3), Sub(g, v) dl.Draw2D(g, v))
            Assert.Equal(1.0, dl.Pt3.Y, 6)                     ' the dimension line stays on Pt3's side
        Next
    End Sub

    ''' <summary>A callout made from points draws; a grid line draws, writes, reads and moves before a grid system sets its line, and a model holding such a grid moves.</summary>
    <Fact>
    Public Sub PointsCallOutDrawsAndBareGridLineWorks()
        StartupTests.StartApp()
        Dim co As New cCallOut2D("A", New cPoints2D({P(0, 0), P(0, 0), P(2, 0), P(3, 1)}))
        Assert.True(CountInk(DrawOnBitmap(New sBounds2D(-1, -1, 4, 2), Sub(g, v) co.Draw2D(g, v))) > 0, "callout drew nothing")

        Dim gl As New cGridLine2D("A", GridLineDirections.X, 5)
        DrawOnBitmap(New sBounds2D(-1, -1, 6, 6), Sub(g, v) gl.Draw2D(g, v))
        gl.CLLocal = New cLine2D(1, 2, 3, 4)
        Dim glRead As New cGridLine2D()
        WriteAndReadBack(gl, glRead)
        Assert.Equal(3.0, glRead.CLLocal.Pt2.X)
        Dim gs As New cGridSystem2D()
        gs.GridLines.Add(gl)
        Dim m As New Gr3D.sGeomModel("M")
        m.GridSystems.Add(New Gr3D.sGridSystem3D(gs))
        m.Move(1, 0, 0)
        gl.CLine = New cLine2D(5, 0, 5, 4)
        gl.TextProperties = New sTextProperties(Color.Black, "Arial", 10)
        gl.WriteToGraphicFile(New RecordingWriter())                ' the bubble's extension is for the file only
        gl.Move(2, 3)
        Assert.Equal(7.0, gl.Cord)
        Assert.Equal("7,3,7,7", String.Format("{0},{1},{2},{3}", gl.CLine.Pt1.X, gl.CLine.Pt1.Y, gl.CLine.Pt2.X, gl.CLine.Pt2.Y))
    End Sub

    ''' <summary>Callouts are written to a graphic file as they draw: extents arrows along the model line, the two-dot call's dimension line through point 3; a two-dot call is picked on its segments.</summary>
    <Fact>
    Public Sub CallOutsWriteToAGraphicFileAsTheyDraw()
        StartupTests.StartApp()
        Dim ext As New cCallOut2D("A", New cPoints2D({P(0, 0), P(0, 0), P(2, 2)})) With {.COType = CallOutTypes.Extents}
        Dim w As New RecordingWriter()
        ext.WriteToGraphicFile(w)
        Assert.Equal({45.0, 45.0}, w.ArrowAngles.Select(Function(a) Math.Round(a, 6)))
        Dim two As New cCallOut2D("B", New cPoints2D({P(0, 0), P(0, 2), P(4, 2), P(0, 0), P(4, 0)})) With {.COType = CallOutTypes.TwoDotCall}
        two.WriteToGraphicFile(w)
        Assert.Equal(0.0, w.DimLines(0).Pt3.Y)
        ' A two-dot call with a fifth point is picked on its three segments only.
        Dim five As New cCallOut2D("C", New cPoints2D({P(0, 0), P(0, 2), P(4, 2), P(0, 0), P(4, 0), P(9, 9)})) With {.COType = CallOutTypes.TwoDotCall}
        Assert.False(five.SelectAtPoint(-5, 7))
        Assert.True(five.SelectAtPoint(2, 0))
    End Sub

    ''' <summary>A section cut and a level symbol read back from XML keep their pen and draw.</summary>
    <Fact>
    Public Sub SectionCutAndSymbolDrawAfterXML()
        StartupTests.StartApp()
        Dim dp As New sDrawProperties(Color.Black, 1) With {.Visible = True}
        Dim cut As New sSectionCut2D("A", 0, "V", New cLine2D(0, 1, 3, 1)) With {.DrawProps = dp}
        Dim symb As New sSymbol2D() With {.SymbType = Symbol2DTypes.LevelSymbol, .CLine = New cLine2D(0, 1, 3, 1), .DrawProps = dp, .Caption = "A"}
        Dim ents() As iGraphicEntity2D = {cut, symb}
        Dim blanks() As iGraphicEntity2D = {New sSectionCut2D(), New sSymbol2D()}
        For i As Integer = 0 To ents.Length - 1
            WriteAndReadBack(ents(i), blanks(i))
            Dim e As iGraphicEntity2D = ents(i), back As iGraphicEntity2D = blanks(i)
            Assert.True(CountInk(DrawOnBitmap(New sBounds2D(-1, -1, 4, 3), Sub(g, v) e.Draw2D(g, v))) > 0, e.EntityType() & " drew nothing")
            Assert.True(CountInk(DrawOnBitmap(New sBounds2D(-1, -1, 4, 3), Sub(g, v) back.Draw2D(g, v))) > 0, e.EntityType() & " read back drew nothing")
        Next
        ' A north symbol draws, and read back from XML keeps its text and draws as written.
        Dim north As New sSymbol2D() With {.SymbType = Symbol2DTypes.NorthSymbol, .CLine = New cLine2D(1, 1, 1, 2), .DrawProps = dp, .TextProps = New sTextProperties(Color.Black, "Arial", 10)}
        Dim northInk As Integer = CountInk(DrawOnBitmap(New sBounds2D(-1, -1, 4, 3), Sub(g, v) north.Draw2D(g, v)))
        Assert.True(northInk > 0, "north symbol drew nothing")
        Dim northBack As New sSymbol2D()
        WriteAndReadBack(north, northBack)
        Assert.Equal(northInk, CountInk(DrawOnBitmap(New sBounds2D(-1, -1, 4, 3), Sub(g, v) northBack.Draw2D(g, v))))
    End Sub

    ''' <summary>Grid lines crossed by a line are gathered from a set of grid systems.</summary>
    <Fact>
    Public Sub GridSystemsGiveTheLinesAcrossALine()
        StartupTests.StartApp()
        Dim gss As New cGridSystems2D(1)
        gss.GridSys(1).GridLines.Add(New cGridLine2D("A", GridLineDirections.X, 0))
        gss.GridSys(1).GridLines.Add(New cGridLine2D("B", GridLineDirections.X, 10))
        gss.GridSys(1).GenerateLinesForGridLines()
        Dim gls As cGridLines2D = gss.GetPlanGridLinesAccrossLine(New cLine2D(-5, 0, 15, 0))
        Assert.Equal(3, gls.Count())                                    ' the two crossed lines and a guide line
        Assert.Equal(15.0, gls.GridLines(2).Cord, 6)
    End Sub

    ''' <summary>A path of a line and then an arc (start, middle, end) draws.</summary>
    <Fact>
    Public Sub PathEndingInAnArcDraws()
        StartupTests.StartApp()
        Dim pl As New cPolyLine2D(4)
        pl.Points(1) = P(0, 0) : pl.Points(2) = P(1, 0) : pl.Points(3) = P(2, 1) : pl.Points(4) = P(1, 2)
        pl.Points.Points(2).OnArc = True
        Assert.True(CountInk(DrawOnBitmap(New sBounds2D(-1, -1, 3, 3), Sub(g, v) pl.Draw2D(g, v))) > 0, "path drew nothing")
    End Sub

End Class
