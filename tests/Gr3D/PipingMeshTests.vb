''' <summary>Pipe bends, clamps, hangers, crosses and tees, and a pipe along a
''' 2D polyline with an arc.</summary>
Public Class PipingMeshTests

    Private Shared Function Pt(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Gr3D.sPoint3D
        Return New Gr3D.sPoint3D(x, y, z)
    End Function

    ''' <summary>
    ''' The bounds start from sBounds3D(0.0) and are handed to UpdateBounds, which fills them from
    ''' the entities. The tests only compare extremes such as MinY, MaxY and MaxZ.
    ''' </summary>
    Private Shared Function Bounds(ByVal inEnts As Gr3D.sGMEntities) As Gr3D.sBounds3D
        Dim b As New Gr3D.sBounds3D(0.0)
        inEnts.UpdateBounds(b)
        Return b
    End Function

    <Fact>
    Public Sub PipingPartsMeshWithUnitNormals()
        StartupTests.StartApp()
        Dim pref As New Gr3D.cMeshPreferences()
        Dim bend As New Gr3D.sPipeBend(10, 100, 0, 90)
        ' The legs from (0, 500, 0) to the origin and on to (500, 0, 0) meet at a right angle. For
        ' these legs the bend's start point is expected 100 from the corner.
        Assert.Equal(100.0, bend.GetStartPointDistance(Pt(0, 500, 0), Pt(0, 0, 0), Pt(500, 0, 0)), 6)
        ' Legs in line: no bend.
        Assert.Equal(0.0, bend.GetStartPointDistance(Pt(-500, 0, 0), Pt(0, 0, 0), Pt(500, 0, 0)))
        Dim path As Gr3D.sGMPath = bend.GetLocalPath(pref)
        ' The path's upper bound is 9, and points 1 and 9 are read as its two ends. Both must lie
        ' 100 from the corner at the origin.
        Assert.Equal(9, path.Points.GetUpperBound(0))
        Assert.Equal(100.0, path.Points(1).DistanceFromPoint(Pt(0, 0, 0)), 6)
        Assert.Equal(100.0, path.Points(9).DistanceFromPoint(Pt(0, 0, 0)), 6)

        Dim faults As String = ""
        ' The bend is meshed with the same three points used for the distance check.
        faults &= MeshShapesTests.MeshFaults("bend", bend.GetGlobalMesh(Pt(0, 500, 0), Pt(0, 0, 0), Pt(500, 0, 0), pref))
        faults &= MeshShapesTests.MeshFaults("clamp", New Gr3D.sPipeClamp(100, 40, 5, 30, 10, Pt(0, 0, 0), Pt(0, 0, 100)).GetGlobalMesh(pref))
        faults &= MeshShapesTests.MeshFaults("half clamp", New Gr3D.sPipeHalfClamp(100, 40, 5, 20, 30).GetLocalMesh(pref))
        faults &= MeshShapesTests.MeshFaults("rod", New Gr3D.sHangerRod(10, Pt(0, 0, 0), Pt(0, 0, 500), Pt(100, 0, 0), 0).GetGlobalMesh(pref))
        faults &= MeshShapesTests.MeshFaults("spring", New Gr3D.sHangerSpring(10, 100, 60, 100, 150, 40, 5, Pt(0, 0, 0), Pt(0, 0, 800), Pt(100, 0, 0)).GetGlobalMesh(pref))
        faults &= MeshShapesTests.MeshFaults("const spring", New Gr3D.sHangerSpringConstant(10, 100, 120, 10, 300, 40, 5, Pt(0, 0, 0), Pt(0, 0, 800), Pt(100, 0, 0), Pt(100, 0, 50)).GetGlobalMesh(pref))
        ' The cross and tee meshes take their leg lengths as extra arguments to GetLocalMesh.
        faults &= MeshShapesTests.MeshFaults("cross", New Gr3D.sPipeCross(100, 150).GetLocalMesh(pref, 300, 300, 300))
        faults &= MeshShapesTests.MeshFaults("cross uneq", New Gr3D.sPipeCrossUnEqual(100, 60, 150).GetLocalMesh(pref, 300, 300))
        faults &= MeshShapesTests.MeshFaults("tee uneq", New Gr3D.sPipeTeeUnEqual(100, 60, 150).GetLocalMesh(pref, 300, 300, 300))
        Assert.Equal("", faults)

        ' A rigid hanger meshes the same each time it is asked.
        Dim rigid As New Gr3D.sHangerRigid(10, 100, 40, 5, Pt(0, 0, 0), Pt(0, 0, 600), Pt(100, 0, 0))
        ' The same hanger is meshed twice and the two top heights are compared. This catches a
        ' first GetGlobalMesh call that changes state and shifts the second result.
        Dim first As Gr3D.sGMEntities = rigid.GetGlobalMesh(pref)
        Assert.Equal("", MeshShapesTests.MeshFaults("rigid", first))
        Assert.Equal(Bounds(first).MaxZ, Bounds(rigid.GetGlobalMesh(pref)).MaxZ)
    End Sub

    <Fact>
    Public Sub HangersRaisedBy1000MeshAsHighAgain()
        StartupTests.StartApp()
        Dim pref As New Gr3D.cMeshPreferences()
        ' The rod runs up to Pt2 whatever the pipe's elevation.
        Dim lowC As Gr3D.sBounds3D = Bounds(New Gr3D.sHangerSpringConstant(10, 100, 120, 10, 300, 40, 5, Pt(0, 0, 0), Pt(0, 0, 800), Pt(100, 0, 0), Pt(100, 0, 50)).GetGlobalMesh(pref))
        ' Every point from the low hanger is raised by 1000 in Z.
        Dim highC As Gr3D.sBounds3D = Bounds(New Gr3D.sHangerSpringConstant(10, 100, 120, 10, 300, 40, 5, Pt(0, 0, 1000), Pt(0, 0, 1800), Pt(100, 0, 1000), Pt(100, 0, 1050)).GetGlobalMesh(pref))
        ' The top must rise by exactly 1000, to 3 decimals, and not stay at a fixed height. MaxZ
        ' is converted with CDbl before the sum.
        Assert.Equal(CDbl(lowC.MaxZ) + 1000, CDbl(highC.MaxZ), 3)
        Dim lowR As Gr3D.sBounds3D = Bounds(New Gr3D.sHangerRigid(10, 100, 40, 5, Pt(0, 0, 0), Pt(0, 0, 600), Pt(100, 0, 0)).GetGlobalMesh(pref))
        Dim highR As Gr3D.sBounds3D = Bounds(New Gr3D.sHangerRigid(10, 100, 40, 5, Pt(0, 0, 1000), Pt(0, 0, 1600), Pt(100, 0, 1000)).GetGlobalMesh(pref))
        Assert.Equal(CDbl(lowR.MaxZ) + 1000, CDbl(highR.MaxZ), 3)
    End Sub

    <Fact>
    Public Sub PipeAlongPolyLineWithArcFollowsEveryLeg()
        StartupTests.StartApp()
        ' The display settings supply the mesh preferences used by GetPipeMeshForPLine2D.
        Dim ds As New Gr3D.cDisplaySettings()
        ' A half circle from (0, 0) through (50, 50) to (100, 0), then a leg down to (100, -100).
        Dim pl As New cPolyLine2D(True)
        pl.Points.Add(New sPoint2D(0, 0) With {.OnArc = True})
        pl.Points.Add(New sPoint2D(50, 50))
        pl.Points.Add(New sPoint2D(100, 0))
        pl.Points.Add(New sPoint2D(100, -100))
        ' The pipe size passed is 10.
        Dim b As Gr3D.sBounds3D = Bounds(Gr3D.mDXSupport.GetPipeMeshForPLine2D(pl, 10, ds))
        ' MinY stays at -100, the end of the last leg, so the pipe does not reach past its end
        ' point in Y. Both checks use 0 decimal places.
        Assert.Equal(-100.0, CDbl(b.MinY), 0)
        ' 55 is the arc's top at y = 50 plus 5, half the pipe size of 10.
        Assert.Equal(55.0, CDbl(b.MaxY), 0)

        ' Straight legs only: one pipe per leg; a single point gives nothing.
        Dim sl As New cPolyLine2D(True)
        sl.Points.Add(New sPoint2D(0, 0))
        sl.Points.Add(New sPoint2D(100, 0))
        ' One straight leg gives the entity count of a single pipe.
        Dim one As Integer = Gr3D.mDXSupport.GetPipeMeshForPLine2D(sl, 10, ds).Count()
        sl.Points.Add(New sPoint2D(100, 100))
        Assert.True(one > 0)
        ' A second leg of equal length must exactly double the count. Each straight leg therefore
        ' adds the same number of entities, and nothing is added at the joint.
        Assert.Equal(2 * one, Gr3D.mDXSupport.GetPipeMeshForPLine2D(sl, 10, ds).Count())
        Dim dot As New cPolyLine2D(True)
        dot.Points.Add(New sPoint2D(5, 5))
        ' A single point has no leg, so the mesh is empty.
        Assert.Equal(0, Gr3D.mDXSupport.GetPipeMeshForPLine2D(dot, 10, ds).Count())
    End Sub

End Class
