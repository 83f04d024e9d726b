''' <summary>The DX helpers compiled in with USE_DX_STUFF.</summary>
Public Class DXHelperTests

    <Fact>
    Public Sub AreaForCheckingIsSignedByWinding()
        ' Slot 0 is not a vertex.
        Assert.Equal(-1.0, DX.xMerging.CalculateAreaForChecking({9, 0, 1, 1, 0}, {9, 0, 0, 1, 1}), 9)
        Assert.Equal(2.0, DX.xMerging.CalculateAreaForChecking({9, 0, 0, 2}, {9, 0, 2, 0}), 9)
        Assert.Equal(0.0, DX.xMerging.CalculateAreaForChecking({9.0}, {9.0}))
    End Sub

    <Fact>
    Public Sub MemberFrameTransformsPointsBothWays()
        Dim t(3, 3) As Double
        ' A slanted member and one along global Z; a member shorter than the tolerance is refused.
        For Each m As Double() In {New Double() {1, 2, 3, 4, 6, 3}, New Double() {1, 2, 3, 1, 2, 8}}
            Assert.True(DX.xTransform.FindTMatrix2(m(0), m(1), m(2), m(3), m(4), m(5), 0, t, 0.001))
            Dim x, y, z As Double
            DX.xTransform.TransformPointGlobaltoLocal(m(0), m(1), m(2), t, m(3), m(4), m(5), x, y, z)
            Assert.Equal(5.0, x, 9)
            Assert.Equal(0.0, y, 9)
            Assert.Equal(0.0, z, 9)
            Dim gx, gy, gz As Double
            Dim lx As Double = 1, ly As Double = 2, lz As Double = -3
            DX.xTransform.TransformPointLocaltoGlobal(m(0), m(1), m(2), t, lx, ly, lz, gx, gy, gz)
            DX.xTransform.TransformPointGlobaltoLocal(m(0), m(1), m(2), t, gx, gy, gz, x, y, z)
            Assert.Equal(1.0, x, 9)
            Assert.Equal(2.0, y, 9)
            Assert.Equal(-3.0, z, 9)
            ' Right-handed: Z = X x Y.
            Assert.Equal(t(3, 3), t(1, 1) * t(2, 2) - t(2, 1) * t(1, 2), 9)
        Next
        Assert.False(DX.xTransform.FindTMatrix2(1, 1, 1, 1, 1, 1.0001, 0, t, 0.001))
    End Sub

    <Fact>
    Public Sub LevelMemberKeepsLocalZUp()
        Dim t(3, 3) As Double
        ' As for the axis-aligned members: Z = (0,0,1) and Y = Z x X.
        For Each j As Double() In {New Double() {3, 4}, New Double() {5, 0.01}}
            Assert.True(DX.xTransform.FindTMatrix2(0, 0, 0, j(0), j(1), 0, 0, t, 0.001))
            Assert.Equal(1.0, t(3, 3), 9)
            Assert.Equal(-t(2, 1), t(1, 2), 9)
            Assert.Equal(t(1, 1), t(2, 2), 9)
        Next
    End Sub

End Class
