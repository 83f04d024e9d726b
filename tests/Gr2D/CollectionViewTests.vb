''' <summary>The 1-based collections and the sView2D scene.</summary>
Public Class CollectionViewTests

    ''' <summary>A view holding each kind of entity: move, bounds, snap points, a copy through XML, layers switched by display tag and type, and drawing.</summary>
    <Fact>
    Public Sub ViewMovesFiltersDrawsAndCopiesItsEntities()
        StartupTests.StartApp()
        ' sView2D keeps separate 1-based collections for lines, points, areas, polylines,
        ' dimension lines, annotations and tables.
        Dim v As New sView2D("Plan")
        Dim ln As New cLine2D(0, 0, 4, 0) : ln.DispTag = "A"
        ' sPoint2D is a structure, so DispTag is set before Add; a change made after Add would not
        ' reach the stored copy.
        Dim pt As sPoint2D = P(4, 3) : pt.DispTag = "B"
        v.Lines.Add(ln) : v.Lines.Add(New cLine2D(0, 3, 4, 3))
        v.Points.Add(pt)
        v.Areas.Add(New cPolygon2D(New cRectangle2D(0, 0, 1, 1)))
        Dim pl As New cPolyLine2D(3)
        ' Polyline points are indexed from 1.
        pl.Points(1) = P(0, 1) : pl.Points(2) = P(1, 1) : pl.Points(3) = P(1, 2)
        v.Plines.Add(pl)
        Dim dl As New cDimLine2D(True)
        dl.Pt1 = P(0, 0) : dl.Pt2 = P(4, 0) : dl.Pt3 = P(4, -1) : dl.Caption = "4"
        v.DimLines.Add(dl)
        v.Annotations.Add(New cTextBox("Note", P(2, 2), 0.0))
        v.Tables.Add(New cTextTable(0, 0, 2, 1, 1, 2, True, True, True, "1111"))
        v.UpdateEntitiesList()
        Assert.Equal(2, v.Lines.Count)
        ' Item(1) is the first line added, the one from (0, 0) to (4, 0).
        Assert.Equal(4.0, CType(v.Lines.Item(1), cLine2D).Pt2.X)

        v.Move(1, 2)
        ' MinX 1 comes from the lines that started at x = 0. MinY 1 comes from the dimension
        ' offset point (4, -1), now at (5, 1). The max corner comes from the moved point at (5,
        ' 5).
        v.ComputeBounds()
        Assert.Equal(1.0, v.Bounds.MinX, 9) : Assert.Equal(1.0, v.Bounds.MinY, 9)      ' the dimension line's offset point
        Assert.Equal(5.0, v.Bounds.MaxX, 9) : Assert.Equal(5.0, v.Bounds.MaxY, 9)
        Assert.Equal(5.0, v.Points(1).X, 9)

        Assert.True(v.GetSnapPoints().Count >= 5)
        ' The count is 2 lines, plus 4 edges of the square area, plus 2 segments of the
        ' three-point polyline.
        Assert.Equal(2 + 4 + 2, v.GetSnapLines().Count)             ' lines, area edges, polyline segments

        ' The copy keeps the count of every collection, the dimension caption and the moved
        ' coordinates.
        Dim copy As sView2D = v.Duplicate()
        Assert.Equal(2, copy.Lines.Count)
        Assert.Equal(1, copy.Points.Count)
        Assert.Equal(1, copy.Areas.Count)
        Assert.Equal(1, copy.Plines.Count) : Assert.Equal(1, copy.DimLines.Count)
        Assert.Equal(1, copy.Annotations.Count) : Assert.Equal(1, copy.Tables.Count)
        Assert.Equal("4", copy.DimLines(1).Caption)
        Assert.Equal(5.0, copy.Points(1).X, 9)

        ' The list is read from index 1, so the empty first entry does not switch on untagged
        ' entities: the second line has no tag and goes off.
        v.SetAliveForLayers({"", "A"})                         ' only the first line's layer stays on
        Assert.True(v.Lines(1).Alive)
        Assert.False(v.Lines(2).Alive)
        Assert.False(v.Points(1).Alive)                       ' a value-type item is switched too
        ' Only entities tagged "B" are switched on here, which brings the point back.
        v.SetAliveForDispTag("B", True)
        Assert.True(v.Points(1).Alive)
        ' Only the area's entity type is listed from index 1, so the point is switched off again.
        v.SetAliveForEntityTypes({"", v.Areas(1).EntityType()})
        Assert.True(v.Areas(1).Alive)
        Assert.False(v.Points(1).Alive)

        ' The view is drawn into a 6 by 6 world box, and CountInk checks that some pixels were
        ' drawn.
        Dim bm As Bitmap = DrawOnBitmap(New sBounds2D(0, 0, 6, 6), Sub(g, vw) v.Draw2D(g, vw))
        Assert.True(CountInk(bm) > 0)
    End Sub

    ''' <summary>cPolygons2D and cLines2D: transforms on every item, bounds, SetItem, RemoveDuplicates and XML.</summary>
    <Fact>
    Public Sub CollectionsTransformEveryItemAndRoundTrip()
        StartupTests.StartApp()
        ' The collection starts empty, and items are added at 1 and up.
        Dim pgs As New cPolygons2D(0)
        pgs.Add(New cPolygon2D(New cRectangle2D(0, 0, 1, 1)))
        pgs.Add(New cPolygon2D(New cRectangle2D(2, 0, 1, 1)))
        Dim lins As New cLines2D(0)
        lins.Add(New cLine2D(0, 0, 1, 0)) : lins.Add(New cLine2D(0, 0, 1, 0)) : lins.Add(New cLine2D(0, 1, 1, 1))
        Dim cols() As iGraphicEntities2D = {pgs, lins}
        For Each c As iGraphicEntities2D In cols
            ' Move runs before Scale, and the scale is about the origin: the square (0,0)-(1,1)
            ' goes to (1,1)-(2,2) and then (2,2)-(4,4); the square (2,0)-(3,1) ends at
            ' (6,2)-(8,4). That gives MinX 2, MaxX 8 and MaxY 4.
            c.Move(1, 1)
            c.Scale(2, 2)
        Next
        ' UpdateBounds grows b over the items; MinX ends at 2, not 0, so a box made from 0.0 does
        ' not count the origin as a point.
        Dim b As New sBounds2D(0.0)
        pgs.UpdateBounds(b)
        Assert.Equal(2.0, b.MinX, 9) : Assert.Equal(8.0, b.MaxX, 9) : Assert.Equal(4.0, b.MaxY, 9)
        ' The two identical lines collapse to one, leaving 2 of the 3.
        Assert.Equal(FunctionResponse.OK, lins.RemoveDuplicates())
        Assert.Equal(2, lins.Count)
        ' SetItem replaces the line at a 1-based index; the new line was added after the scaling
        ' and keeps its coordinates.
        lins.SetItem(2, New cLine2D(9, 9, 9, 10))
        Assert.Equal(9.0, lins(2).Pt1.X)

        Dim f As String = IO.Path.GetTempFileName()
        Dim w As New cXMLFile(f, OpenMode.Output)
        ' Both collections go into one file in turn, and each ReadFromXML reads only its own part,
        ' so the second read starts where the first stopped.
        pgs.WriteToXML(w, 0) : lins.WriteToXML(w, 0)
        w.CloseFile()
        Dim r As New cXMLFile(f, OpenMode.Input)
        Dim pgs2 As New cPolygons2D(0), lins2 As New cLines2D(0)
        pgs2.ReadFromXML(r, "") : lins2.ReadFromXML(r, "")
        r.CloseFile()
        IO.File.Delete(f)
        Assert.Equal(2, pgs2.Count)
        b = New sBounds2D(0.0) : pgs2.UpdateBounds(b)
        Assert.Equal(8.0, b.MaxX, 9)
        Assert.Equal(2, lins2.Count)
        Assert.Equal(10.0, lins2(2).Pt2.Y, 9)
    End Sub

    ''' <summary>A polygon with a curve segment reads its curve back from XML.</summary>
    <Fact>
    Public Sub CurvedPolygonRoundTripsThroughXML()
        StartupTests.StartApp()
        Dim pg As New cPolygon2D(New cRectangle2D(0, 0, 2, 2))
        ' The curve segment is given three points and reads back as a circular curve.
        pg.CurveSegments.Add(New cCurveSegment(P(0, 0), P(1, 1), P(2, 0)))
        Dim f As String = IO.Path.GetTempFileName()
        Dim w As New cXMLFile(f, OpenMode.Output)
        pg.WriteToXML(w, 0)
        w.CloseFile()
        Dim r As New cXMLFile(f, OpenMode.Input)
        ' pg2 starts as a different rectangle, so the curve count shows that ReadFromXML replaced
        ' its contents.
        Dim pg2 As New cPolygon2D(New cRectangle2D(5, 5, 1, 1))
        pg2.ReadFromXML(r, "")
        r.CloseFile()
        IO.File.Delete(f)
        Assert.Equal(1, pg2.CurveSegments.Count)
        Assert.Equal(CurveTypes.Circular, pg2.CurveSegments.Items(1).CurveType)
    End Sub

    ''' <summary>sSelectableList: Add with the duplicate check on a new list adds a value once.</summary>
    <Fact>
    Public Sub SelectableListAddsAValueOnceWithDuplicateCheck()
        StartupTests.StartApp()
        Dim lst As New sSelectableList
        ' With True as the last argument Add checks for duplicates, so the second "a" is not
        ' added.
        lst.Add("a", True, "", True)
        lst.Add("a", True, "", True)
        Assert.Equal(1, lst.Count())
    End Sub

End Class
