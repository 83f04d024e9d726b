''' <summary>The entity model and its 2D views.</summary>
Public Class GeomModelTests

    Private Shared Function Pt(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Gr3D.sPoint3D
        Return New Gr3D.sPoint3D(x, y, z)
    End Function

    <Fact>
    Public Sub ModelHoldsEntitiesAndMovesScalesMirrorsAndChainsLines()
        StartupTests.StartApp()
        Dim m As New Gr3D.sGeomModel("M")
        m.Entities.Add(New Gr3D.sGMPoint(1, 2, 3))
        m.Entities.Add(New Gr3D.sGMLine(Pt(0, 0, 0), Pt(4, 0, 0), "A"))
        ' The middle line runs backwards: the chain must flip it.
        m.Entities.Add(New Gr3D.sGMLine(Pt(4, 3, 0), Pt(4, 0, 0), "A"))
        m.Entities.Add(New Gr3D.sGMLine(Pt(4, 3, 0), Pt(0, 3, 0), "A"))
        m.Entities.Add(New Gr3D.sGMLine(Pt(10, 10, 0), Pt(11, 10, 0), "B"))
        m.Entities.Add(New Gr3D.sGMPolygon(Pt(0, 0, -1), Pt(1, 0, -1), Pt(1, 1, -1), Pt(0, 1, -1)))
        m.Entities.Add(New Gr3D.sGMTriangle(Pt(0, 0, 0), Pt(1, 0, 0), Pt(0, 1, 0)))
        ' The type filter counts the four lines and puts the polygon under Area, while the single
        ' triangle is not counted as a TriangleMesh.
        Assert.Equal(7, m.Entities.Count())
        Assert.Equal(4, m.GetEntities(Gr3D.eGeomEntityTypes.Line).Count())
        Assert.Equal(1, m.GetEntities(Gr3D.eGeomEntityTypes.Area).Count())
        Assert.Equal(0, m.GetEntities(Gr3D.eGeomEntityTypes.TriangleMesh).Count())

        ' The bounds take in every entity: max X 11 and max Y 10 come from line B, and min Z -1
        ' comes from the polygon.
        Dim b As Gr3D.sBounds3D = m.GetBounds()
        Assert.Equal(11.0, CDbl(b.MaxX), 6)
        Assert.Equal(10.0, CDbl(b.MaxY), 6)
        Assert.Equal(-1.0, CDbl(b.MinZ), 6)

        ' The three connected lines tagged "A" chain into one path, and the separate line B forms
        ' the second.
        Dim paths As Gr3D.sGMEntities = m.Entities.GetPathFromLines()
        Assert.Equal(2, paths.Count())
        Dim p1 As Gr3D.sGMPath = paths(1)
        ' The chained path fills slots 1 to 4 with (0,0,0), (4,0,0), (4,3,0), (0,3,0), with the
        ' middle line's ends taken in reverse.
        Assert.Equal(4, p1.Points.GetUpperBound(0))
        Assert.Equal(0.0, p1.Points(1).X + p1.Points(1).Y)
        Assert.Equal(3.0, p1.Points(3).Y)
        Assert.Equal(0.0, p1.Points(4).X)

        ' Entity 2, from (0,0,0) to (4,0,0), moves to (1,0,0)-(5,0,0) and then scales to
        ' (2,0,0)-(10,0,0), so the scale acts about the origin.
        m.Move(1, 0, 0)
        m.Scale(2, 2, 2)
        m.AssignColor(5)
        Dim l As Gr3D.sGMLine = m.Entities(2)
        Assert.Equal(2.0, l.Pt1.X)
        Assert.Equal(10.0, l.Pt2.X)
        Assert.Equal(5, l.Pt2.Color)
        ' About the Y axis (GlobalY_IE_XZ_Plane): X and Z change sign.
        m.MirrorAboutAxis(Gr3D.eMirrorPlaneTypes.GlobalXZ)
        ' Entity 4 started at (4,3,0), moved to (5,3,0) and scaled to (10,6,0); the GlobalXZ
        ' mirror turns X to -10 and leaves Y at 6.
        l = m.Entities(4)
        Assert.Equal(-10.0, l.Pt1.X)
        Assert.Equal(6.0, l.Pt1.Y)

        ' A vertical unit line laid along another line.
        Dim s As New Gr3D.sGMEntities(0)
        s.Add(New Gr3D.sGMLine(Pt(0, 0, 0), Pt(0, 0, 1), ""))
        ' Aligning the unit vertical line with the segment from (1,1,1) to (3,1,1) puts its end
        ' one unit along +X from the segment start, at (2,1,1).
        s.AlignWithLine(Pt(1, 1, 1), Pt(3, 1, 1))
        l = s(1)
        Assert.Equal(2.0, l.Pt2.X, 5)
        Assert.Equal(1.0, l.Pt2.Z, 5)
    End Sub

    <Fact>
    Public Sub ModelProjectsToView2DAndGridsTo2D()
        StartupTests.StartApp()
        Dim m As New Gr3D.sGeomModel("M")
        m.Entities.Add(New Gr3D.sGMLine(Pt(0, 0, 0), Pt(1, 5, 2), "L"))
        m.Entities.Add(New Gr3D.sGMPolygon(Pt(0, 0, 0), Pt(1, 0, 0), Pt(1, 1, 0), Pt(0, 1, 0)))
        m.Entities.Add(New Gr3D.sGMDimLine("D", 0, 0, 3, 0))
        ' Not projected: too few points for an area, and a point.
        m.Entities.Add(New Gr3D.sGMPolygon(2))
        m.Entities.Add(New Gr3D.sGMPoint(1, 1, 1))
        ' The XZ view takes X as its horizontal and Z as its vertical, so the end (1,5,2) becomes
        ' (1,2); the caption is the model name plus "-XZ".
        Dim v As sView2D = m.ToView2D(ViewPlanes.XZ)
        Assert.Equal("M-XZ", v.Caption.MainText)
        Assert.Equal(1, v.Lines.Count())
        Assert.Equal(1.0, v.Lines(1).Pt2.X)
        Assert.Equal(2.0, v.Lines(1).Pt2.Y)
        Assert.Equal("L", v.Lines(1).DispTag)
        Assert.Equal(1, v.DimLines.Count())
        Assert.Equal(1, v.Areas.Count())
        ' The ZVIEW keeps Y as its vertical, so the same end shows Y 5.
        Dim top As sView2D = m.ToView2D(ViewPlanes.ZVIEW)
        Assert.Equal(5.0, top.Lines(1).Pt2.Y)

        Dim gs As New cGridSystem2D()
        gs.AddDimesions = True
        gs.GridLines.Add(New cGridLine2D("A", GridLineDirections.X, 5))     ' a line as its own constructor makes it
        Dim g As New Gr3D.sGridSystems3D(0)
        g.Add(New Gr3D.sGridSystem3D(gs))
        g.Add(New Gr3D.sGridSystem3D(New cGridSystem2D()))
        ' Each 3D grid system converts to a new 2D object whose grid lines are new objects too;
        ' AddDimesions and the coordinate 5 carry over.
        Dim g2 As cGridSystems2D = g.GetGridSystems2D()
        Assert.Equal(2, g2.Count())
        Assert.NotSame(gs, g2.GridSys(1))
        Assert.True(g2.GridSys(1).AddDimesions)
        Assert.False(g2.GridSys(2).AddDimesions)
        Assert.NotSame(gs.GridLines(1), g2.GridSys(1).GridLines(1))
        Assert.Equal(5.0, g2.GridSys(1).GridLines(1).Cord)
    End Sub

    ''' <summary>Every entity of the model has all its points at (x, y, z).</summary>
    Private Shared Sub AssertAllAt(ByVal m As Gr3D.sGeomModel, ByVal x As Double, ByVal y As Double, ByVal z As Double)
        ' Passes only when min and max bounds both equal the given value on each axis, to 4
        ' decimals, which means every point of every entity sits at that one location.
        Dim b As Gr3D.sBounds3D = m.GetBounds()
        For Each v As Double() In {New Double() {x, b.MinX, b.MaxX}, New Double() {y, b.MinY, b.MaxY}, New Double() {z, b.MinZ, b.MaxZ}}
            Assert.Equal(v(0), v(1), 4)
            Assert.Equal(v(0), v(2), 4)
        Next
    End Sub

    <Fact>
    Public Sub RotateMirrorTransformAndColourReachEveryEntity()
        StartupTests.StartApp()
        ' Every entity starts with all its points at (1,0,1), and those that take normals get
        ' (0,0,1).
        Dim p As Gr3D.sPoint3D = Pt(1, 0, 1), n As Gr3D.sPoint3D = Pt(0, 0, 1)
        Dim m As New Gr3D.sGeomModel("M")
        m.Entities.Add(New Gr3D.sGMTriangleMesh({p, p}, {n, n}, New Integer(1, 3) {}))
        m.Entities.Add(New Gr3D.sGMTriangle(p, p, p, n, n, n))
        m.Entities.Add(New Gr3D.sGMLine(p, p, ""))
        m.Entities.Add(New Gr3D.sGMPath(1) With {.Points = {p, p}})
        m.Entities.Add(New Gr3D.sGMPolygon(p, p, p, p))
        ' A quarter turn about Z: half in degrees, half as its cosine and sine.
        m.Rotate(Gr3D.eAxisDirections.Z, 45)
        ' The second overload takes the cosine and sine of 45 degrees, so the two calls add up to
        ' a quarter turn that takes (1,0,1) to (0,-1,1).
        m.Rotate(Gr3D.eAxisDirections.Z, Math.Sqrt(0.5), Math.Sqrt(0.5))
        AssertAllAt(m, 0, -1, 1)
        ' A quarter turn (degrees, right hand) about the line y = 5, z = 0 along +X.
        m.Rotate(90, New Gr3D.sLine3D(Pt(0, 5, 0), Pt(1, 5, 0)))
        AssertAllAt(m, 0, 4, -6)
        ' The GlobalYZ mirror changes the signs of Y and Z here: (0,4,-6) becomes (0,-4,6); the
        ' translation then gives (1,-2,9).
        m.MirrorAboutAxis(Gr3D.eMirrorPlaneTypes.GlobalYZ)
        AssertAllAt(m, 0, -4, 6)
        m.Transform(Gr3D.sMatrix.Translation(1, 2, 3))
        AssertAllAt(m, 1, -2, 9)
        ' The normals turned and mirrored with the points; the translation left them alone.
        Dim t As Gr3D.sGMTriangle = m.Entities(2)
        Dim mesh As Gr3D.sGMTriangleMesh = m.Entities(1)
        For Each q As Gr3D.sPoint3D In {t.N3, mesh.Normals(1)}
            Assert.Equal(0.0, q.X, 4)
            Assert.Equal(1.0, q.Y, 4)
            Assert.Equal(0.0, q.Z, 4)
        Next
        ' A mesh made without normals transforms its points and gives no normals.
        Dim bare As New Gr3D.sGMTriangleMesh({p, p}, New Integer(1, 3) {})
        ' The mesh built without normals still moves its points: (1,0,1) becomes (2,0,1).
        bare.Transform(Gr3D.sMatrix.Translation(1, 0, 0))
        Assert.Equal(2.0, bare.Points(1).X, 4)
        Dim nx() As Single = Nothing, ny() As Single = Nothing, nz() As Single = Nothing
        bare.GetNormals(nx, ny, nz)
        Assert.Null(nx)
        ' Colour reaches the points of a path, not only whole entities.
        m.AssignColor(5)
        Dim path As Gr3D.sGMPath = m.Entities(4)
        Assert.Equal(5, path.Points(1).Color)

        ' A local plane mirrors as its global plane would about the point (MaxX, MidY, MidZ).
        For Each aPlane As Gr3D.eMirrorPlaneTypes() In {New Gr3D.eMirrorPlaneTypes() {Gr3D.eMirrorPlaneTypes.LocalXY, Gr3D.eMirrorPlaneTypes.GlobalXY}, New Gr3D.eMirrorPlaneTypes() {Gr3D.eMirrorPlaneTypes.LocalXZ, Gr3D.eMirrorPlaneTypes.GlobalXZ}}
            Dim loc As New Gr3D.sGeomModel("L"), glob As New Gr3D.sGeomModel("G")
            loc.Entities.Add(New Gr3D.sGMLine(Pt(0, 0, 0), Pt(2, 2, 2), ""))
            glob.Entities.Add(New Gr3D.sGMLine(Pt(-2, -1, -1), Pt(0, 1, 1), ""))
            loc.MirrorAboutAxis(aPlane(0))
            glob.MirrorAboutAxis(aPlane(1))
            glob.Move(2, 1, 1)
            Dim a As Gr3D.sGMLine = loc.Entities(1), b As Gr3D.sGMLine = glob.Entities(1)
            Assert.Equal({b.Pt1.X, b.Pt1.Y, b.Pt1.Z}, {a.Pt1.X, a.Pt1.Y, a.Pt1.Z})
        Next
    End Sub

    ''' <summary>Clones of a text, a dimension line and a mesh made without normals are copies of their own; the mesh's keeps its colour and parent.</summary>
    <Fact>
    Public Sub ClonesChangeWithoutTheirOriginals()
        StartupTests.StartApp()
        Dim t As New Gr3D.sGMText("T")
        Dim tc As Gr3D.sGMText = t.Clone()
        tc.Caption = "U"
        Assert.Equal("T", t.Caption)
        ' The object type is set from a raw integer only to check that the clone carries it over.
        Dim d As New Gr3D.sGMDimLine("D", 0, 0, 3, 0) With {.ObjType = CType(2, Gr3D.eZENLELIXObjectTypes)}
        Dim dc As Gr3D.sGMDimLine = d.Clone()
        ' Moving the clone leaves the original's 2D points where they were.
        dc.Move(1, 1, 0)
        Assert.Equal(0.0, d.DL2D.Pt1.X)
        Assert.Equal(d.ObjType, dc.ObjType)
        ' The clone keeps point values, colour, and the parent type and ID passed to the
        ' constructor.
        Dim mesh As New Gr3D.sGMTriangleMesh({Pt(0, 0, 0), Pt(1, 0, 0)}, New Integer(1, 3) {}, "Wall", "W1") With {.Color = 5}
        Dim mc As Gr3D.sGMTriangleMesh = mesh.Clone()
        Assert.Equal(1.0, mc.Points(1).X)
        Assert.Equal("5 Wall W1", mc.Color & " " & mc.ParentType & " " & mc.ParentID)
    End Sub

    <Fact>
    Public Sub TextIsNotTakenForADimensionLine()
        StartupTests.StartApp()
        Dim m As New Gr3D.sGeomModel("M")
        m.Entities.Add(New Gr3D.sGMDimLine("D", 0, 0, 3, 0))
        m.Entities.Add(New Gr3D.sGMText("T"))
        ' Only the dimension line counts as DimLine, and only it appears among the XZ view's
        ' dimension lines.
        Assert.Equal(1, m.GetEntities(Gr3D.eGeomEntityTypes.DimLine).Count())
        ' The last argument sets an offset of 1. For Pt1 (0,0) to Pt2 (3,0), running along +X, the
        ' third point lands at Y -1.
        Assert.Equal(-1.0, New Gr3D.sGMDimLine("D", 0, 0, 3, 0, 1).DL2D.Pt3.Y, 9)   ' offset to the right of Pt1 to Pt2
        Assert.Equal(1, m.ToView2D(ViewPlanes.XZ).DimLines.Count())
    End Sub

    <Fact>
    Public Sub ViewsProjectLinesAndWallsOntoTheirPlane()
        StartupTests.StartApp()
        Dim m As New Gr3D.sGeomModel("M")
        m.Entities.Add(New Gr3D.sGMLine(Pt(1, 2, 3), Pt(4, 6, 8), "L"))
        m.Entities.Add(New Gr3D.sGMPolygon(Pt(0, 2, 0), Pt(4, 2, 0), Pt(4, 2, 3), Pt(0, 2, 3)))
        Dim xy As sView2D = m.ToView2D(ViewPlanes.XY)
        ' The XY view keeps X and Y and drops Z: (1,2,3)-(4,6,8) becomes (1,2)-(4,6).
        Assert.Equal({1.0, 2.0, 4.0, 6.0}, {xy.Lines(1).Pt1.X, xy.Lines(1).Pt1.Y, xy.Lines(1).Pt2.X, xy.Lines(1).Pt2.Y})
        Dim wall As cPolygon2D = m.ToView2D(ViewPlanes.XZ).Areas(1)
        For i As Integer = 1 To 4
            ' The wall lies in the plane Y = 2, so the XZ view maps its corners (x, z) to (0,0),
            ' (4,0), (4,3), (0,3).
            Assert.Equal({0.0, 4.0, 4.0, 0.0}(i - 1), wall.Points(i).X)
            Assert.Equal({0.0, 0.0, 3.0, 3.0}(i - 1), wall.Points(i).Y)
        Next
    End Sub

End Class
