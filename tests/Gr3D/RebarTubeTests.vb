Imports System.Reflection

''' <summary>The rebar tube (DX.modStrRebar.strDXRebar, Friend, so reached by
''' reflection).</summary>
Public Class RebarTubeTests

    <Fact>
    Public Sub RebarTubeGivesVerticesNormalsAndConnectivity()
        ' The type is looked up by its full name in the assembly that holds sBlock. The True
        ' argument makes GetType throw if the name is not found.
        Dim t As Type = GetType(Gr3D.sBlock).Assembly.GetType("ZENLELIX.LorvoLix.DX.modStrRebar+strDXRebar", True)
        ' A straight bar of two points and a bar bent at a right angle.
        For Each pts As Double(,) In {New Double(,) {{0, 0, 0}, {0, 0, 100}}, New Double(,) {{0, 0, 0}, {100, 0, 0}, {100, 100, 0}}}
            Dim n As Integer = pts.GetLength(0)
            ' The structure is boxed once and that box is passed to every Invoke. Initialize,
            ' AddPoint and CreateTrianguleMesh therefore all work on the same instance; an unboxed
            ' value would be copied on each call and lose its state.
            Dim bar As ValueType = CType(Activator.CreateInstance(t), ValueType)
            ' The distance checks below expect vertices 5.0 from each bar point, which matches the
            ' first argument given here.
            t.GetMethod("Initialize").Invoke(bar, New Object() {5.0, 3})
            For i As Integer = 0 To n - 1
                Assert.True(CBool(t.GetMethod("AddPoint").Invoke(bar, New Object() {pts(i, 0), pts(i, 1), pts(i, 2)})))
            Next
            ' CreateTrianguleMesh returns its results through ByRef parameters, which reflection
            ' writes back into this array. Index 0 holds the point count, 1 to 3 the coordinates,
            ' 4 to 6 the normals, 7 the triangle count and 8 the connectivity.
            Dim args As Object() = {0, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 0, Nothing}
            Assert.True(CBool(t.GetMethod("CreateTrianguleMesh").Invoke(bar, args)))
            Dim nPts As Integer = args(0), nTri As Integer = args(7)
            Dim x As Double() = args(1), y As Double() = args(2), z As Double() = args(3)
            Dim nx As Double() = args(4), ny As Double() = args(5), nz As Double() = args(6)
            Dim con As Integer(,) = args(8)
            ' There are 12 vertices per bar point plus 2 more; for example, three points give 38.
            Assert.Equal(n * 12 + 2, nPts)
            ' For example, two points give 48 triangles and three give 72.
            Assert.Equal((n - 1) * 24 + 24, nTri)
            For v As Integer = 1 To n * 12
                ' Vertices 1 to n*12 form rings of 12, one per bar point, so (v - 1) \ 12 picks
                ' the ring; v = 13 falls in ring 1. The two extra vertices are not checked.
                Dim ring As Integer = (v - 1) \ 12
                Assert.Equal(1.0, Math.Sqrt(nx(v) ^ 2 + ny(v) ^ 2 + nz(v) ^ 2), 5)
                Dim d As Double = Math.Sqrt((x(v) - pts(ring, 0)) ^ 2 + (y(v) - pts(ring, 1)) ^ 2 + (z(v) - pts(ring, 2)) ^ 2)
                ' End rings sit exactly 5 from their bar point. A ring at an inner bend may lie
                ' farther out but never closer.
                If ring = 0 OrElse ring = n - 1 Then Assert.Equal(5.0, d, 4) Else Assert.True(d >= 5.0 - 0.0001)
            Next
            For k As Integer = 1 To nTri
                For c As Integer = 1 To 3
                    ' Connectivity is 1-based, so each corner index must lie between 1 and nPts.
                    Assert.InRange(con(k, c), 1, nPts)
                Next
            Next
        Next
    End Sub

    <Fact>
    Public Sub CalculateAngleDXGivesTheDirectionAngle()
        ' CalCulateAngleDX is found by that name on the module type. It is Shared, so it is
        ' invoked with Nothing as the target.
        Dim m As MethodInfo = GetType(Gr3D.sBlock).Assembly.GetType("ZENLELIX.LorvoLix.DX.modStrRebar", True).GetMethod("CalCulateAngleDX")
        ' (-1, -1) gives 5π/4, so the angle runs from 0 to 2π rather than the -3π/4 that
        ' Math.Atan2 would return. (0, 2) gives π/2, and the zero vector gives 0.
        Assert.Equal(5 * Math.PI / 4, CDbl(m.Invoke(Nothing, New Object() {-1.0, -1.0})), 6)
        Assert.Equal(Math.PI / 2, CDbl(m.Invoke(Nothing, New Object() {0.0, 2.0})), 6)
        Assert.Equal(0.0, CDbl(m.Invoke(Nothing, New Object() {0.0, 0.0})), 6)
    End Sub

End Class
