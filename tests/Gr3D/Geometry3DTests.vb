''' <summary>Points, lines, matrices, bounds and the vector helpers.</summary>
Public Class Geometry3DTests

    Private Shared Sub AssertPoint(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal p As Gr3D.sPoint3D)
        ' Each coordinate is compared to 4 decimal places.
        Assert.Equal(x, p.X, 4)
        Assert.Equal(y, p.Y, 4)
        Assert.Equal(z, p.Z, 4)
    End Sub

    <Fact>
    Public Sub PointsLinesAndMatricesMoveRotateScaleAndTransform()
        StartupTests.StartApp()
        Dim p As New Gr3D.sPoint3D(0, 1, 0)
        ' (0,1,0) turned 90 degrees about X is (0,0,1); moved by (1,2,3) it is (1,2,4); scaled by
        ' 2 it is (2,4,8).
        p.Rotate(Gr3D.eAxisDirections.X, 90)
        AssertPoint(0, 0, 1, p)
        p.Move(1, 2, 3)
        p.Scale(2, 2, 2)
        AssertPoint(2, 4, 8, p)
        ' A model point turns about X and Y by an angle in degrees, as about Z.
        Dim gp As New Gr3D.sGMPoint(0, 1, 0)
        gp.Rotate(Gr3D.eAxisDirections.X, 90)
        AssertPoint(0, 0, 1, New Gr3D.sPoint3D(gp.X, gp.Y, gp.Z))
        ' After the turn about X the point is (0,0,1), and 90 degrees about Y takes it to (1,0,0).
        gp.Rotate(Gr3D.eAxisDirections.Y, 90)
        AssertPoint(1, 0, 0, New Gr3D.sPoint3D(gp.X, gp.Y, gp.Z))

        ' A joggle with no flat points at the end ramps to the full offset at the last point.
        Dim pl As New Gr3D.sGMPLine(4, New Gr3D.sPoint3D(0, 0, 5), New Gr3D.sPoint3D(1, 0, 5), New Gr3D.sPoint3D(2, 0, 5), New Gr3D.sPoint3D(3, 0, 5))
        ' All four points start at Z 5. The asserts show Z is set, not added: 0 at the first point
        ' and 3 at the last.
        pl.AddJoggleZOffset(3, 1, 0)
        Assert.Equal(0.0, pl.Points.Points(1).Z)
        Assert.Equal(3.0, pl.Points.Points(4).Z)

        Dim l As New Gr3D.sLine3D(New Gr3D.sPoint3D(0, 0, 0), New Gr3D.sPoint3D(4, 0, 0))
        ' Parts are indexed from 1, with each part's end at 2 and then at 4.
        Dim parts() As Gr3D.sLine3D = l.Divide(2)
        AssertPoint(2, 0, 0, parts(1).Pt2)
        AssertPoint(4, 0, 0, parts(2).Pt2)
        Dim onPt As Gr3D.sPoint3D
        ' The ByRef argument returns the point found on the line.
        Assert.True(l.IsPointOnLineApprox(New Gr3D.sPoint3D(1, 0, 0), 0.001, onPt))
        AssertPoint(1, 0, 0, onPt)
        Assert.False(l.IsPointOnLineApprox(New Gr3D.sPoint3D(1, 1, 0), 0.001, onPt))

        ' Built up in place: scale, then turn a quarter about Z, then move.
        Dim m As New Gr3D.sMatrix()
        m.Scale(2, 2, 2)
        m.RotateZ(Math.PI / 2)
        m.Translate(10, 0, 0)
        Dim q As New Gr3D.sPoint3D(1, 0, 0)
        q.Transform(m)
        Dim r As New Gr3D.sPoint3D(1, 0, 0)
        ' The in-place calls must equal the product Scaling × RotationZ × Translation. The point
        ' (1,0,0) scales to (2,0,0), and the quarter turn moves it to |Y| = 2. If the translation
        ' came first, |Y| would be 12.
        r.Transform(Gr3D.sMatrix.Multiply(Gr3D.sMatrix.Multiply(Gr3D.sMatrix.Scaling(2, 2, 2), Gr3D.sMatrix.RotationZ(Math.PI / 2)), Gr3D.sMatrix.Translation(10, 0, 0)))
        AssertPoint(r.X, r.Y, r.Z, q)
        Assert.Equal(2.0, Math.Abs(q.Y), 4)
        Dim mp As New Gr3D.sPoint3D(1, 2, 3)
        ' Mirroring in the XZ plane changes only the sign of Y.
        mp.Transform(Gr3D.sMatrix.Mirroring(Gr3D.eMirrorPlaneTypes.XZ))
        AssertPoint(1, -2, 3, mp)

        ' Global Z onto a direction and back, for a slanted and a straight-down direction.
        For Each v As Gr3D.sVector3 In {New Gr3D.sVector3(1, 0, 0), New Gr3D.sVector3(0, 0, -1)}
            Dim z As New Gr3D.sPoint3D(0, 0, 1)
            ' Global Z mapped by this matrix lands on the direction itself, and the reverse matrix
            ' brings it back to (0,0,1).
            z.Transform(Gr3D.sMatrix.GetMatrixForGlobalZToVector(v))
            AssertPoint(v.X, v.Y, v.Z, z)
            z.W = 0
            z.Transform(Gr3D.sMatrix.GetMatrixForVectorToGlobalZ(v))
            AssertPoint(0, 0, 1, z)
            ' The alternate builder turns Z onto the direction too, and keeps X a unit vector.
            Dim za As New Gr3D.sPoint3D(0, 0, 1), xa As New Gr3D.sPoint3D(1, 0, 0)
            Dim alternate As Gr3D.sMatrix = Gr3D.sMatrix.GetMatrixForGlobalZToVectorJaldavo(v)
            za.Transform(alternate)
            xa.Transform(alternate)
            AssertPoint(v.X, v.Y, v.Z, za)
            Assert.Equal(1.0, Math.Sqrt(xa.X ^ 2 + xa.Y ^ 2 + xa.Z ^ 2), 4)
        Next
    End Sub

    <Fact>
    Public Sub BoundsAndVectorHelpers()
        StartupTests.StartApp()
        Dim b As New Gr3D.sBounds3D(0.0)
        ' Bounds from (1,2,3) and (4,6,3) span 3 by 4 by 0, so the diagonal is 5.
        b.UpdateFromValue(1, 2, 3)
        b.UpdateFromValue(4, 6, 3)
        b.ComputeSize()
        Assert.Equal(5.0, b.DiagonalLength(), 6)
        ' The X width of 3 grows by 0.5 × 3 on each side: MinX goes from 1 to -0.5 and the width
        ' becomes 6.
        b.ExpandShrink(0.5, 0, 0, False)
        Assert.Equal(6.0, b.WidthX, 6)
        Dim b2 As sBounds2D = b.ToBounds2D()
        Assert.Equal(-0.5, CDbl(b2.MinX), 6)

        ' The points (0,0,0), (1,0,0), (1,1,0) run counterclockwise in the XY plane, giving the
        ' normal +Z.
        Dim n As Gr3D.sVector3 = Gr3D.mVectors3.PlaneNormal(New Gr3D.sPoint3D(0, 0, 0), New Gr3D.sPoint3D(1, 0, 0), New Gr3D.sPoint3D(1, 1, 0))
        Assert.Equal(1.0, CDbl(n.Z), 6)
        ' All three points lie in the plane X = 0, so the normal is along X; only its size is
        ' checked, not its sign.
        Dim pl As New Gr3D.sPlane(New Gr3D.sPoint3D(0, 0, 0), New Gr3D.sPoint3D(0, 1, 0), New Gr3D.sPoint3D(0, 1, 1))
        Assert.Equal(1.0, Math.Abs(CDbl(pl.ComputeNormal().X)), 6)
        Assert.True(Gr3D.mVectors3.CheckThreePointsInLine(New Gr3D.sPoint3D(0, 0, 0), New Gr3D.sPoint3D(1, 1, 1), New Gr3D.sPoint3D(3, 3, 3)))
        Assert.False(Gr3D.mVectors3.CheckThreePointsInLine(New Gr3D.sPoint3D(0, 0, 0), New Gr3D.sPoint3D(1, 0, 0), New Gr3D.sPoint3D(1, 1, 0)))
        Dim l1 As New Gr3D.sGMLine(New Gr3D.sPoint3D(0, 0, 0), New Gr3D.sPoint3D(1, 0, 0), "")
        Dim l2 As New Gr3D.sGMLine(New Gr3D.sPoint3D(0, 0, 0), New Gr3D.sPoint3D(-1, 1, 0), "")
        ' (1,0,0) and (-1,1,0) are 135 degrees apart; with the flag set, the acute angle of 45
        ' degrees is returned.
        Assert.Equal(3 * Math.PI / 4, Gr3D.mVectors3.AngleBetweenLinesIn3D(l1, l2), 5)
        Assert.Equal(Math.PI / 4, Gr3D.mVectors3.AngleBetweenLinesIn3D(l1, l2, True), 5)
        ' A zero-length line gives no angle.
        Assert.Equal(0.0, Gr3D.mVectors3.AngleBetweenLinesIn3D(l1, New Gr3D.sGMLine(New Gr3D.sPoint3D(2, 2, 2), New Gr3D.sPoint3D(2, 2, 2), "")))
    End Sub

End Class
