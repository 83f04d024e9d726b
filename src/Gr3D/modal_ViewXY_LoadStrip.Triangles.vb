Namespace Gr3D
Partial Public Structure sGMPolygon
    ''' <summary>
    ''' Takes the points of a 2D polygon or polyline, in order from index 1; a point's W becomes
    ''' its Z. Any other entity leaves the polygon as it is.
    ''' </summary>
    Public Sub FromGraphicEntity2D(ByVal inEnt As Gr2D.iGraphicEntity2D) Implements iGeomEntity3D.FromGraphicEntity2D
        Dim tPts() As sPoint3D = sGMPath.PointsOf2D(inEnt)
        If tPts Is Nothing Then Return
        Me.Points = tPts
        Me.IsAlive = True
    End Sub
    ''' <summary>
    ''' Splits the polygon Points(1..n) into n - 2 triangles by cutting off ears in its own plane,
    ''' so concave outlines are covered too; a closing point equal to the first is ignored. The
    ''' triangles keep the outline's winding, and their normals are set with UpdateNormals(inUseCW).
    ''' The array is 1-based.
    ''' </summary>
    Public Function GetTriangles(ByVal inUseCW As Boolean) As sGMTriangle()
        Dim tTris(0) As sGMTriangle
        If Me.Points Is Nothing Then Return tTris
        Dim n As Integer = Me.Points.GetUpperBound(0)
        If n > 3 AndAlso Me.Points(n).DistanceFromPoint(Me.Points(1)) = 0 Then n -= 1
        If n < 3 Then Return tTris
        ' Newell's normal of the outline gives the plane and the winding to test ears against.
        Dim nx, ny, nz As Double
        For i As Integer = 1 To n
            Dim a As sPoint3D = Me.Points(i), b As sPoint3D = Me.Points(i Mod n + 1)
            nx += (a.Y - b.Y) * (a.Z + b.Z)
            ny += (a.Z - b.Z) * (a.X + b.X)
            nz += (a.X - b.X) * (a.Y + b.Y)
        Next
        Dim tIdx As New List(Of Integer)
        For i As Integer = 1 To n
            tIdx.Add(i)
        Next
        Dim tCnt As Integer = 0
        ReDim tTris(n - 2)
        Do While tIdx.Count >= 3
            Dim tFound As Boolean = False
            For k As Integer = 0 To tIdx.Count - 1
                Dim p0 As sPoint3D = Me.Points(tIdx((k + tIdx.Count - 1) Mod tIdx.Count))
                Dim p1 As sPoint3D = Me.Points(tIdx(k))
                Dim p2 As sPoint3D = Me.Points(tIdx((k + 1) Mod tIdx.Count))
                Dim tEar As Boolean = (tIdx.Count = 3) OrElse TurnSign(p0, p1, p2, nx, ny, nz) > 0
                If tEar AndAlso tIdx.Count > 3 Then
                    For Each m As Integer In tIdx
                        Dim q As sPoint3D = Me.Points(m)
                        If q.DistanceFromPoint(p0) > 0 AndAlso q.DistanceFromPoint(p1) > 0 AndAlso q.DistanceFromPoint(p2) > 0 AndAlso
                           TurnSign(p0, p1, q, nx, ny, nz) >= 0 AndAlso TurnSign(p1, p2, q, nx, ny, nz) >= 0 AndAlso
                           TurnSign(p2, p0, q, nx, ny, nz) >= 0 Then
                            tEar = False
                            Exit For
                        End If
                    Next
                End If
                ' With no proper ear left (a degenerate outline), the next vertex is cut anyway.
                If tEar OrElse k = tIdx.Count - 1 Then
                    tCnt += 1
                    tTris(tCnt) = New sGMTriangle(p0, p1, p2)
                    tTris(tCnt).UpdateNormals(inUseCW)
                    tIdx.RemoveAt(k)
                    tFound = True
                    Exit For
                End If
            Next
            If Not tFound Then Exit Do
        Loop
        Return tTris
    End Function
    ''' <summary>
    ''' Positive when p0, p1, p2 turn the same way as the outline normal (nx, ny, nz).
    ''' </summary>
    Private Shared Function TurnSign(p0 As sPoint3D, p1 As sPoint3D, p2 As sPoint3D, nx As Double, ny As Double, nz As Double) As Double
        Dim ax As Double = p1.X - p0.X, ay As Double = p1.Y - p0.Y, az As Double = p1.Z - p0.Z
        Dim bx As Double = p2.X - p1.X, by As Double = p2.Y - p1.Y, bz As Double = p2.Z - p1.Z
        Return (ay * bz - az * by) * nx + (az * bx - ax * bz) * ny + (ax * by - ay * bx) * nz
    End Function
End Structure
End Namespace
