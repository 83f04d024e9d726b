''' <summary>Every shape meshes into triangles or
''' quads whose normals have length 1, and finer mesh levels give more triangles.</summary>
Public Class MeshShapesTests

    Private Shared Function Pt(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Gr3D.sPoint3D
        Return New Gr3D.sPoint3D(x, y, z)
    End Function

    ''' <summary>Empty when the mesh is sound, else what is wrong with it.</summary>
    Friend Shared Function MeshFaults(ByVal inName As String, ByVal inEnts As Gr3D.sGMEntities) As String
        ' An empty entity list is reported as a fault rather than passing, so a shape that meshes
        ' to nothing fails every test that calls this.
        If inEnts.Count() = 0 Then Return inName & ": empty; "
        Dim badLen, tris As Integer
        ' Entities are indexed from 1 to Count. Only triangles are inspected and counted, so quads
        ' or other entity kinds pass unchecked and are left out of the reported total.
        For i As Integer = 1 To inEnts.Count()
            If TypeOf inEnts(i) Is Gr3D.sGMTriangle Then
                Dim t As Gr3D.sGMTriangle = inEnts(i)
                tris += 1
                ' Each triangle carries three vertex normals. A normal is bad when its distance
                ' from the origin differs from 1 by more than 0.001; for example, length 1.0005
                ' passes and 1.002 fails.
                For Each n As Gr3D.sPoint3D In {t.N1, t.N2, t.N3}
                    If Math.Abs(n.DistanceFromPoint(New Gr3D.sPoint3D(0, 0, 0)) - 1) > 0.001 Then badLen += 1
                Next
            End If
        Next
        ' The empty string means the mesh is sound. Callers can therefore concatenate the results
        ' for many shapes and compare the whole string with "" in a single assert that names every
        ' failing shape.
        If badLen = 0 Then Return ""
        ' For example, two triangles with one bad normal give "name: 1 of 6 normals not unit; ".
        Return inName & ": " & badLen & " of " & 3 * tris & " normals not unit; "
    End Function

    <Fact>
    Public Sub BlockMeshesIntoTwelveTrianglesWithUnitNormals()
        ' A box has six faces. Split into two triangles each they give 12, and kept as one quad
        ' each they give 6.
        Dim blk As New Gr3D.sBlock(2, 4, 6)
        ' The Boolean passed to GetTriangles is tried both ways, and each way must give the same
        ' count and unit normals.
        For Each cw As Boolean In {False, True}
            Dim tris As Gr3D.sGMEntities = blk.GetTriangles(cw)
            Assert.Equal(12, tris.Count())
            Assert.Equal("", MeshFaults("block", tris))
        Next
        Assert.Equal(6, blk.GetQuads(False).Count())
    End Sub

    <Fact>
    Public Sub EveryShapeMeshesWithUnitNormals()
        StartupTests.StartApp()
        Dim pref As New Gr3D.cMeshPreferences()
        Dim o As Gr3D.sPoint3D = Pt(0, 0, 0)
        ' o and up are passed together to most constructors below as two points on the Z axis, 100
        ' apart.
        Dim up As Gr3D.sPoint3D = Pt(0, 0, 100)
        ' Faults from every shape are appended here, so one failing shape does not hide the
        ' others.
        Dim faults As String = ""
        faults &= MeshFaults("plate", New Gr3D.sPlateRectangle(40, 20, 2, o, up, 0).GetGlobalMesh(pref))
        faults &= MeshFaults("disk", New Gr3D.sPlateDisk(10, 40, 2, o, up, 0).GetGlobalMesh(pref))
        faults &= MeshFaults("circular", New Gr3D.sPlateCircular(12, 40, 2, o, up, 0).GetGlobalMesh(pref))
        faults &= MeshFaults("polygon", New Gr3D.sPlatePolygon({o, Pt(0, 0, 0), Pt(20, 0, 0), Pt(20, 10, 0), Pt(0, 10, 0)}, Pt(10, 5, 0), 2, 2, o, up, 0).GetGlobalMesh(pref))
        faults &= MeshFaults("arrow", New Gr3D.sArrow(4, 10, 20, o, up, 0, 0).GetGlobalMesh(pref))
        faults &= MeshFaults("cylinder", New Gr3D.sCylinder(5, o, up).GetGlobalMesh(pref))
        faults &= MeshFaults("cone", New Gr3D.sCone(5, 10, o, up).GetGlobalMesh(pref))
        faults &= MeshFaults("spring", New Gr3D.sSpring(20, 10, 10, 10, 4, o, up).GetGlobalMesh(pref))
        ' Some shapes are checked in local coordinates through GetLocalMesh rather than placed
        ' with GetGlobalMesh.
        faults &= MeshFaults("dome", New Gr3D.sSphericalDome(40, 0, 90).GetLocalMesh(pref))
        faults &= MeshFaults("sph.pedestal", New Gr3D.sSphericalPedestal With {.H1 = 20, .W1 = 10, .Ang1 = 30, .T1 = 2, .T2 = 2, .R1 = 5, .R2 = 40, .R3 = 10}.GetLocalMesh(pref))
        faults &= MeshFaults("cyl.pedestal", New Gr3D.sCylinricalPedestal With {.R1 = 5, .W1 = 20, .H1 = 30, .WX2 = 40, .LY2 = 40, .T1 = 2, .T2 = 2}.GetLocalMesh(pref))
        faults &= MeshFaults("wheel", New Gr3D.sWheel(100, o, up, 4, 6, 8, 4).GetGlobalMesh(pref))
        faults &= MeshFaults("helix", New Gr3D.sHelix(20, o, up, 4, 0, 720).GetGlobalMesh(pref))
        faults &= MeshFaults("thick pipe", New Gr3D.sThickPipe(8, 8, 10, 10, o, up).GetLocalMesh(pref))
        ' The ring takes its placement points in GetGlobalMesh rather than in its constructor.
        faults &= MeshFaults("ring", New Gr3D.sRingGenXS(50, {o, Pt(-2, -2, 0), Pt(2, -2, 0), Pt(2, 2, 0), Pt(-2, 2, 0)}, 0, 180, 8).GetGlobalMesh(pref, o, up, 0))
        faults &= MeshFaults("frame", New Gr3D.sFrameMember({New Gr3D.sLine3D(), New Gr3D.sLine3D(Pt(-5, -5, 0), Pt(5, -5, 0)), New Gr3D.sLine3D(Pt(5, -5, 0), Pt(5, 5, 0))}, o, up).GetGlobalMesh(pref))
        Assert.Equal("", faults)

        ' Each finer level gives a cylinder more triangles; a level reset gives the default back.
        Dim disp As New Gr3D.cDisplaySettings()
        ' last starts at 0, so the coarsest level only has to produce at least one triangle.
        Dim last As Integer = 0
        ' The levels are listed from coarsest to finest, and the counts must rise strictly. Two
        ' levels that give the same count fail, and the failure message names the level.
        For Each lvl As Gr3D.MeshLevels In {Gr3D.MeshLevels.VeryCoarse, Gr3D.MeshLevels.Coarse, Gr3D.MeshLevels.Fine, Gr3D.MeshLevels.VeryFine, Gr3D.MeshLevels.Finest}
            disp.SetMeshPref(lvl)
            ' A new cylinder is meshed each round from disp.MeshPrefs, which SetMeshPref has just
            ' changed.
            Dim n As Integer = New Gr3D.sCylinder(5, o, up).GetGlobalMesh(disp.MeshPrefs).Count()
            Assert.True(n > last, lvl.ToString)
            last = n
        Next
        disp.ReSetMeshPref()
        Assert.Equal(32, disp.MeshPrefs.NCurveDiv)
    End Sub

    <Fact>
    Public Sub ThickPipeEndRingsFaceOutOfTheSolid()
        StartupTests.StartApp()
        ' The pipe runs from z = 0 to z = 10, so its two end rings lie on those planes.
        Dim ents As Gr3D.sGMEntities = New Gr3D.sThickPipe(3, 3, 4, 4, Pt(0, 0, 0), Pt(0, 0, 10)).GetLocalMesh(New Gr3D.cMeshPreferences())
        Dim ends As Integer = 0
        For i As Integer = 1 To ents.Count()
            Dim t As Gr3D.sGMTriangle = ents(i)
            ' The ring at z = 0 faces -Z, the one at z = 10 faces +Z.
            For Each z As Double In {0.0, 10.0}
                ' A triangle counts as an end-ring triangle only when all three vertex Z values
                ' equal 0 or 10 exactly. This is an exact Double comparison, so end vertices must
                ' land on those values with no rounding.
                If t.Pt1.Z = z AndAlso t.Pt2.Z = z AndAlso t.Pt3.Z = z Then
                    ends += 1
                    ' Only N1's Z component is checked, to 6 decimal places.
                    Assert.Equal(If(z = 0, -1.0, 1.0), t.N1.Z, 6)
                End If
            Next
        Next
        ' At least six triangles must lie on the two end planes together; the test does not check
        ' how they split between the two ends.
        Assert.True(ends >= 6)
    End Sub

End Class
