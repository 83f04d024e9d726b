' Builds a triangle mesh for a bar of constant radius swept along a 3D polyline. Points are
' collected into 1-based arrays of strDXRebar with Initialize and AddPoint. CreateTrianguleMesh
' then makes one ring of RingVertexCount vertices per point plus a fan cap at each end, and
' returns vertices, per-vertex normals and 1-based triangle rows through ByRef arrays. The two end
' rings are circles laid out by CreatePointAroundCenter in a FindTMatrix frame. Each inner ring is
' the previous ring pushed along its segment onto a plane taken from the FindTMatrix2 corner
' frame, so rings have to be built in point order. Two module-level helpers turn a 2D difference
' into an angle and project a point onto a plane.
Imports SharpDX
Imports ZENLELIX.LorvoLix.API


Namespace DX
    Partial Friend Module modStrRebar

        ''' <summary>
        ''' Vertices per ring around the bar. The cap triangle count 24 in CreateTrianguleMesh
        ''' equals 2 * RingVertexCount, so the two must change together.
        ''' </summary>
        Public Const RingVertexCount As Integer = 12

        ''' <summary>
        ''' Returns the direction of (xDiff, yDiff) in radians, from 0 up to but not including 2 pi,
        ''' counter-clockwise from +X. The two zero tests run one after the other, so (0, 0) first
        ''' gets pi / 2 and then 0 from the yDiff test, and 0 is returned. The ByRef arguments are
        ''' only read.
        ''' </summary>
        Public Function CalCulateAngleDX(ByRef xDiff As Double, ByRef yDiff As Double) As Double
            Dim x3 As Double
            Dim pi As Double = Math.Atan(1) * 4
            If xDiff = 0 Then
                If yDiff >= 0 Then
                    x3 = pi / 2
                Else
                    x3 = 3 * pi / 2
                End If
            End If

            If yDiff = 0 Then
                If xDiff >= 0 Then
                    x3 = 0
                Else
                    x3 = pi
                End If
            End If

            ' Off the axes, Atan gives only the reference angle, and the signs choose the
            ' quadrant. Example: (-1, 1) gives Atan(-1) = -pi / 4, so the result is pi - pi / 4 =
            ' 3 pi / 4.
            If xDiff <> 0 And yDiff <> 0 Then
                x3 = Math.Atan(yDiff / xDiff)
                If xDiff > 0 And yDiff > 0 Then
                    x3 = Math.Abs(x3)
                End If
                If xDiff < 0 And yDiff > 0 Then
                    x3 = pi - Math.Abs(x3)
                End If

                If xDiff < 0 And yDiff < 0 Then
                    x3 = pi + Math.Abs(x3)
                End If

                If xDiff > 0 And yDiff < 0 Then
                    x3 = 2 * pi - Math.Abs(x3)
                End If
            End If
            Return x3
        End Function

        ''' <summary>
        ''' Returns the foot of the perpendicular from Point onto the plane through PlanePoint with
        ''' normal PlaneNormal. The normal need not be unit length because t1 is divided by its
        ''' squared length. Example: normal (0, 0, 2), plane point at the origin and Point (1, 1, 3)
        ''' give t1 = -6 / 4 = -1.5 and the result (1, 1, 0).
        ''' </summary>
        Private Function FindPointAtIntersectionOfPlane(ByVal PlaneNormal As Vector3, ByVal PlanePoint As Vector3, ByVal Point As Vector3) As Vector3
            Dim d As Double
            Dim t1 As Double
            Dim pointonplane As New Vector3(0, 0, 0)
            Dim lineVector As New Vector3(0, 0, 0)
            Dim lineLength As Double

            lineVector.X = Point.X - PlanePoint.X
            lineVector.Y = Point.Y - PlanePoint.Y
            lineVector.Z = Point.Z - PlanePoint.Z
            lineLength = lineVector.Length()
            If lineLength <> 0 Then

            End If
            t1 = -Vector3.Dot(PlaneNormal, lineVector)

            ' A zero normal makes d zero, so t1 and the returned coordinates are not finite
            ' numbers.
            d = Vector3.Dot(PlaneNormal, PlaneNormal)
            t1 = t1 / d

            pointonplane.X = Point.X + t1 * PlaneNormal.X
            pointonplane.Y = Point.Y + t1 * PlaneNormal.Y
            pointonplane.Z = Point.Z + t1 * PlaneNormal.Z

            Return pointonplane

        End Function

        ''' <summary>
        ''' Holds one bar: a polyline in x, y and z (1-based, element 0 unused), the radius of its
        ''' round section and a colour code clr stored as given. numPnts is the highest used index,
        ''' so each array has numPnts + 1 elements.
        ''' </summary>
        Public Structure strDXRebar

            Public numPnts As Integer
            Public radius As Double
            Public x() As Double
            Public y() As Double
            Public z() As Double
            Public clr As Integer
            ''' <summary>
            ''' Must run before AddPoint, because it creates the arrays that AddPoint grows; calling
            ''' it again drops every point.
            ''' </summary>
            Public Sub Initialize(ByVal Radius1 As Double, ByVal inclr As Integer)
                numPnts = 0
                ReDim x(0)
                ReDim y(0)
                ReDim z(0)
                radius = Radius1
                clr = inclr
            End Sub

            ''' <summary>
            ''' Appends at index numPnts + 1 after growing all three arrays by one element. ReDim
            ''' Preserve copies them on each call, so adding n points costs work in proportion to n
            ''' squared. Always returns True.
            ''' </summary>
            Public Function AddPoint(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double) As Boolean
                numPnts = numPnts + 1
                ReDim Preserve x(numPnts)
                ReDim Preserve y(numPnts)
                ReDim Preserve z(numPnts)
                x(numPnts) = x1
                y(numPnts) = y1
                z(numPnts) = z1
                Return True
            End Function

            ''' <summary>
            ''' Measures the turn at (x2, y2, z2) as the angle between the unit directions of the
            ''' incoming and outgoing legs, then returns one over the sine of half that angle.
            ''' Example: a right-angle bend gives Acos(0) = pi / 2, half of that is pi / 4, and 1 /
            ''' Sin(pi / 4) is about 1.414.
            ''' </summary>
            Private Function getRadiusMultiplier(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, ByVal x3 As Double, ByVal y3 As Double, ByVal z3 As Double) As Double
                Dim theta As Double
                Dim mult As Double = 1.0
                Dim len1 As Double

                Dim v1 As New Vector3(x2 - x1, y2 - y1, z2 - z1)
                Dim v2 As New Vector3(x3 - x2, y3 - y2, z3 - z2)
                len1 = v1.Length()
                v1.X = v1.X / len1
                v1.Y = v1.Y / len1
                v1.Z = v1.Z / len1
                len1 = v2.Length()
                v2.X = v2.X / len1
                v2.Y = v2.Y / len1
                v2.Z = v2.Z / len1
                theta = Vector3.Dot(v1, v2)
                mult = Math.Acos(theta) / 2

                If mult <> 0 Then
                    mult = Math.Abs(1 / Math.Sin(mult))
                End If
                Return mult
            End Function

            ''' <summary>
            ''' Needs at least two points; with one, x(I + 1) at the first ring is out of range. The
            ''' mesh comes back through the ByRef arguments.
            ''' </summary>
            Public Function CreateTrianguleMesh(ByRef NumberPoints As Integer, ByRef outX() As Double, ByRef outy() As Double, ByRef outZ() As Double, ByRef nx() As Double, ByRef ny() As Double, ByRef nz() As Double, ByRef NumberTriangles As Integer, ByRef Connectivity(,) As Integer) As Boolean
                ' There is one ring of RingVertexCount vertices per bar point, then the start cap centre at
                ' NumberPoints - 1 and the end cap centre at NumberPoints. All arrays are 1-based.
                ' Example: 3 points give 3 * 12 + 2 = 38 vertices.
                NumberPoints = numPnts * RingVertexCount + 2
                ReDim outX(NumberPoints)
                ReDim outy(NumberPoints)
                ReDim outZ(NumberPoints)
                ReDim nx(NumberPoints)
                ReDim ny(NumberPoints)
                ReDim nz(NumberPoints)
                ' There are two triangles per ring vertex per segment, plus one fan of RingVertexCount
                ' triangles per cap; the 24 here and in the final count equals 2 * RingVertexCount. Example: 3
                ' points give 2 * 12 * 2 + 24 = 72.
                NumberTriangles = (numPnts - 1) * RingVertexCount * 2 + 24
                ReDim Connectivity(NumberTriangles, 3)
                Dim I As Integer
                Dim adjust As Double
                Dim outnx(), outny(), outnz() As Double
                Dim TMAtrix(,) As Double
                Dim multR As Double
                Dim norm1 As New Vector3(0, 0, 0)
                Dim norm2 As New Vector3(0, 0, 0)

                Dim foundit As Boolean = False
                Dim RayV1 As Vector3
                Dim RayV2 As Vector3
                Dim InV1 As Vector3
                Dim InV2 As Vector3
                Dim V1 As Vector3
                Dim V2 As Vector3
                Dim IntPoint As Vector3
                Dim TR As Double
                Dim TI As Double
                Dim TJ As Double
                Dim idx As Integer
                Dim adjust2 As Double
                Dim NR As Double
                Dim NI As Double
                Dim NJ As Double
                Dim i1 As Integer = 1
                Dim i2 As Integer
                ' Finds the first three consecutive points that are not collinear and keeps the
                ' unit normal of their plane in norm1, which every frame below receives as its
                ' shared reference vector. For a straight bar or two points nothing is found,
                ' norm1 stays zero, and the frames fall back to their axis choices.
                For I = i1 To numPnts - 2
                    V1 = New Vector3(x(I) - x(I + 1), y(I) - y(I + 1), z(I) - z(I + 1))
                    V2 = New Vector3(x(I + 2) - x(I + 1), y(I + 2) - y(I + 1), z(I + 2) - z(I + 1))
                    norm1 = Vector3.Cross(V1, V2)
                    If norm1.Length() > 0 Then
                        norm1.Normalize()
                        foundit = True
                    End If
                    If foundit = True Then Exit For
                Next
                ' Counts only side triangles, which fill rows 1 to (numPnts - 1) * 2 * RingVertexCount. Cap
                ' rows follow those and are indexed directly.
                NumberTriangles = 0

                ' Rings are built in point order because each inner ring is derived from the ring
                ' of the point before it, which must already be stored in outX, outy and outZ.
                For I = 1 To numPnts
                    ReDim outnx(0)
                    ReDim outny(0)
                    ReDim outnz(0)

                    If I > 1 And I < numPnts Then
                        TMAtrix = FindTMatrix2(x(I - 1), y(I - 1), z(I - 1), x(I), y(I), z(I), x(I + 1), y(I + 1), z(I + 1), norm1)
                        InV1 = New Vector3(TMAtrix(1, 3), TMAtrix(2, 3), TMAtrix(3, 3))
                        InV2 = New Vector3(x(I), y(I), z(I))

                        adjust = Math.Sqrt((x(I) - x(I - 1)) ^ 2 + (y(I) - y(I - 1)) ^ 2 + (z(I) - z(I - 1)) ^ 2)
                        If adjust > 0 Then
                            TR = (x(I) - x(I - 1)) / adjust
                            TI = (y(I) - y(I - 1)) / adjust
                            TJ = (z(I) - z(I - 1)) / adjust
                        End If

                        ReDim outnx(RingVertexCount)
                        ReDim outny(RingVertexCount)
                        ReDim outnz(RingVertexCount)
                        For i2 = 1 To RingVertexCount
                            idx = RingVertexCount * (I - 2) + i2
                            RayV1 = New Vector3(outX(idx), outy(idx), outZ(idx))
                            RayV2 = New Vector3(outX(idx) + TR * adjust, outy(idx) + TI * adjust, outZ(idx) + TJ * adjust)
                            IntPoint = New Vector3(0, 0, 0)

                            If Intersect3D_RayPlane(RayV1, RayV2, InV1, InV2, IntPoint) = 1 Then
                                outnx(i2) = IntPoint.X
                                outny(i2) = IntPoint.Y
                                outnz(i2) = IntPoint.Z
                            Else
                                outnx(i2) = RayV2.X
                                outny(i2) = RayV2.Y
                                outnz(i2) = RayV2.Z
                            End If
                        Next
                    ElseIf I = 1 Then
                        multR = 1

                        ' The first ring is a full circle around point 1 in the frame of the first
                        ' segment. The last ring, below, is likewise a fresh circle in the frame
                        ' of the last segment, not a projection. multR is 1 in both cases, so the
                        ' radius is used unchanged.
                        TMAtrix = FindTMatrix(x(I), y(I), z(I), x(I + 1), y(I + 1), z(I + 1), norm1)
                        CreatePointAroundCenter(x(I), y(I), z(I), TMAtrix, radius * multR, RingVertexCount, outnx, outny, outnz)
                    ElseIf I = numPnts Then
                        multR = 1
                        TMAtrix = FindTMatrix(x(I - 1), y(I - 1), z(I - 1), x(I), y(I), z(I), norm1)
                        CreatePointAroundCenter(x(I), y(I), z(I), TMAtrix, radius * multR, RingVertexCount, outnx, outny, outnz)

                    End If

                    ' Copies the ring into slots from RingVertexCount * (I - 1) + 1 onward, so I =
                    ' 2 fills slots 13 to 24. Each vertex gets a unit normal pointing from its
                    ' centre point out to the vertex. A vertex lying on the centre, as with a zero
                    ' radius, keeps a zero normal, and the two cap centre slots never get one.
                    For i2 = 1 To RingVertexCount
                        outX(RingVertexCount * (I - 1) + i2) = outnx(i2)
                        outy(RingVertexCount * (I - 1) + i2) = outny(i2)
                        outZ(RingVertexCount * (I - 1) + i2) = outnz(i2)
                        adjust2 = Math.Sqrt((outnx(i2) - x(I)) ^ 2 + (outny(i2) - y(I)) ^ 2 + (outnz(i2) - z(I)) ^ 2)
                        If adjust2 > 0 Then
                            NR = (outnx(i2) - x(I)) / adjust2
                            NI = (outny(i2) - y(I)) / adjust2
                            NJ = (outnz(i2) - z(I)) / adjust2
                            nx(RingVertexCount * (I - 1) + i2) = NR
                            ny(RingVertexCount * (I - 1) + i2) = NI
                            nz(RingVertexCount * (I - 1) + i2) = NJ
                        End If
                    Next
                    ' The last point starts no segment, so only numPnts - 1 bands of side
                    ' triangles are made.
                    If I <> numPnts Then
                        For i2 = 1 To RingVertexCount
                            NumberTriangles = NumberTriangles + 1
                            ' Vertex i2 forms a quad with vertex i2 of the next ring, split into
                            ' two triangles, and i2 + 1 wraps to 1 past RingVertexCount. Example: I = 1, i2 =
                            ' 12 gives (12, 1, 24) and (1, 13, 24) in column order 1, 2, 3.
                            Connectivity(NumberTriangles, 1) = i2 + (I - 1) * RingVertexCount
                            Connectivity(NumberTriangles, 2) = i2 + 1 + (I - 1) * RingVertexCount
                            If i2 + 1 > RingVertexCount Then Connectivity(NumberTriangles, 2) = 1 + (I - 1) * RingVertexCount
                            Connectivity(NumberTriangles, 3) = i2 + I * RingVertexCount
                            NumberTriangles = NumberTriangles + 1
                            Connectivity(NumberTriangles, 3) = i2 + I * RingVertexCount
                            Connectivity(NumberTriangles, 2) = i2 + 1 + I * RingVertexCount
                            If i2 + 1 > RingVertexCount Then Connectivity(NumberTriangles, 2) = 1 + I * RingVertexCount
                            Connectivity(NumberTriangles, 1) = i2 + 1 + (I - 1) * RingVertexCount
                            If i2 + 1 > RingVertexCount Then Connectivity(NumberTriangles, 1) = 1 + (I - 1) * RingVertexCount
                        Next
                    End If
                    ' Start cap: point 1 is stored at NumberPoints - 1, and a fan joins it to ring
                    ' 1 in the rows after all side rows. Example: with 3 points the fan fills rows
                    ' 49 to 60, and i2 = 1 gives (2, 1, 37).
                    If I = 1 Then
                        If numPnts = 2 Then I = I
                        outX(NumberPoints - 1) = x(I)
                        outy(NumberPoints - 1) = y(I)
                        outZ(NumberPoints - 1) = z(I)
                        For i2 = 1 To RingVertexCount
                            Connectivity((numPnts - 1) * RingVertexCount * 2 + i2, 3) = NumberPoints - 1
                            Connectivity((numPnts - 1) * RingVertexCount * 2 + i2, 2) = i2 + (I - 1) * RingVertexCount
                            If i2 <> RingVertexCount Then
                                Connectivity((numPnts - 1) * RingVertexCount * 2 + i2, 1) = i2 + 1 + (I - 1) * RingVertexCount
                            Else
                                Connectivity((numPnts - 1) * RingVertexCount * 2 + i2, 1) = 1 + (I - 1) * RingVertexCount
                            End If
                        Next
                    End If
                    ' End cap: the last point goes to NumberPoints, and its fan fills the
                    ' RingVertexCount rows after the start cap. The centre sits in column 1
                    ' instead of 3, so the winding runs opposite to the start cap. Example: with 3
                    ' points, row 61 is (38, 25, 26).
                    If I = numPnts Then
                        outX(NumberPoints) = x(I)
                        outy(NumberPoints) = y(I)
                        outZ(NumberPoints) = z(I)
                        For i2 = 1 To RingVertexCount
                            Connectivity((numPnts - 1) * RingVertexCount * 2 + RingVertexCount + i2, 1) = NumberPoints
                            Connectivity((numPnts - 1) * RingVertexCount * 2 + RingVertexCount + i2, 2) = i2 + (I - 1) * RingVertexCount
                            If i2 <> RingVertexCount Then
                                Connectivity((numPnts - 1) * RingVertexCount * 2 + RingVertexCount + i2, 3) = i2 + 1 + (I - 1) * RingVertexCount
                            Else
                                Connectivity((numPnts - 1) * RingVertexCount * 2 + RingVertexCount + i2, 3) = 1 + (I - 1) * RingVertexCount
                            End If
                        Next
                    End If
                Next
                ' Adds the 24 cap rows back to the side-row count, so the result again equals the
                ' value sized at the top. Example: 3 points give 48 + 24 = 72.
                NumberTriangles = NumberTriangles + 24
                Dim i_max As Integer = 5000
                For I = 1 To NumberPoints
                    If (outX(I) > i_max Or outy(I) > i_max Or outZ(I) > i_max) Then
                        I = I
                    End If
                Next
                Return True

            End Function

            ''' <summary>
            ''' Places NumberPoints points evenly on a circle of the given radius in the local XY
            ''' plane, starting at angle 0, and maps them to world space through T. Local X becomes
            ''' column 1 of T and local Y becomes column 2; column 3 has no effect because local z
            ''' is 0. Example: 12 points step by 30 degrees, so point 1 sits at centre + radius
            ''' times column 1 and point 4 at centre + radius times column 2.
            ''' </summary>
            Private Function CreatePointAroundCenter(ByVal Cenx As Double, ByVal cenY As Double, ByVal cenz As Double, ByVal T(,) As Double, ByVal radius As Double, ByVal NumberPoints As Integer, ByRef outx() As Double, ByRef outy() As Double, ByRef outz() As Double) As Boolean
                ReDim outx(NumberPoints)
                ReDim outy(NumberPoints)
                ReDim outz(NumberPoints)

                Dim angle As Double
                Dim I As Integer
                Dim tempX(NumberPoints) As Double
                Dim tempy(NumberPoints) As Double
                Dim tempz(NumberPoints) As Double

                angle = 2 * Math.PI / NumberPoints
                For I = 1 To NumberPoints
                    tempX(I) = radius * Math.Cos(angle * (I - 1))
                    tempy(I) = radius * Math.Sin(angle * (I - 1))
                    tempz(I) = 0
                Next
                For I = 1 To NumberPoints
                    outx(I) = Cenx + tempX(I) * T(1, 1) + tempy(I) * T(1, 2) + tempz(I) * T(1, 3)
                    outy(I) = cenY + tempX(I) * T(2, 1) + tempy(I) * T(2, 2) + tempz(I) * T(2, 3)
                    outz(I) = cenz + tempX(I) * T(3, 1) + tempy(I) * T(3, 2) + tempz(I) * T(3, 3)
                Next
                Return True
            End Function

            ''' <summary>
            ''' Builds a 1-based 3-by-3 frame for the segment from point 1 to point 2. Column 3 is
            ''' the unit segment direction, column 1 is a unit vector across the segment, and column
            ''' 2 completes the set. A zero-length segment, or a reference vector parallel to the
            ''' segment, gives the identity instead.
            ''' </summary>
            Private Function FindTMatrix(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, ByVal Inplane As Vector3) As Double(,)
                Dim T(3, 3) As Double
                Dim I, J As Integer
                For I = 1 To 3
                    For J = 1 To 3
                        T(I, J) = 0
                    Next
                Next
                Dim v1 As New Vector3(x2 - x1, y2 - y1, z2 - z1)
                Dim L1 As Double = v1.Length()
                If L1 = 0 Then
                    T(1, 1) = 1
                    T(2, 2) = 1
                    T(3, 3) = 1
                    Return T
                End If
                Dim v2 As Vector3
                ' The reference vector comes from fixed axis tests on the coordinates, then from
                ' Inplane if it is non-zero, else from Z. It is then flipped to face the same way
                ' as Inplane, which does nothing when Inplane is zero. Example: from (0, 0, 0) to
                ' (1, 0, 0) with a zero Inplane, no test matches, Z is taken, column 1 is (0, -1,
                ' 0) and column 2 is (0, 0, -1).
                If x1 = x2 And y1 <> y2 And z1 < z2 Then
                    v2 = New Vector3(1, 0, 0)
                ElseIf y1 = y2 And x1 <> x2 And z1 <> z2 Then
                    v2 = New Vector3(0, 1, 0)
                ElseIf z1 = z2 And x1 <> x2 And y1 <> y2 Then
                    v2 = New Vector3(0, 0, 1)
                ElseIf Inplane.Length() > 0 Then
                    v2 = Inplane
                Else
                    v2 = New Vector3(0, 0, 1)
                End If
                If Vector3.Dot(v2, Inplane) < 0 Then v2 = -v2

                Dim v3 As Vector3 = Vector3.Cross(v1, v2)
                Dim L2 As Double = v3.Length()

                If L2 = 0 Then
                    T(1, 1) = 1
                    T(2, 2) = 1
                    T(3, 3) = 1
                    Return T
                End If
                v3.X = v3.X / L2
                v3.Y = v3.Y / L2
                v3.Z = v3.Z / L2
                Dim v1p As New Vector3(v1.X / L1, v1.Y / L1, v1.Z / L1)
                Dim v2p As New Vector3(v3.X, v3.Y, v3.Z)
                Dim v3p As Vector3 = Vector3.Cross(v1p, v2p)
                L1 = v3p.Length()
                v3p.X = v3p.X / L1
                v3p.Y = v3p.Y / L1
                v3p.Z = v3p.Z / L1
                T(1, 1) = v2p.X
                T(1, 2) = v3p.X
                T(1, 3) = v1p.X
                T(2, 1) = v2p.Y
                T(2, 2) = v3p.Y
                T(2, 3) = v1p.Y
                T(3, 1) = v2p.Z
                T(3, 2) = v3p.Z
                T(3, 3) = v1p.Z
                Return T

            End Function

            ''' <summary>
            ''' Builds a frame at corner point 2 between the legs to points 1 and 3. Column 1 is the
            ''' unit bisector of the corner, column 3 is the cross product of the bisector and a
            ''' reference vector, and column 2 is the unit cross of columns 3 and 1. Example: (0, 0,
            ''' 0), (1, 0, 0), (1, 1, 0) give bisector (-0.707, 0.707, 0); all z are equal, so Z is
            ''' the reference, and column 3 is (0.707, 0.707, 0), perpendicular to both.
            ''' </summary>
            Private Function FindTMatrix2(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, ByVal x3 As Double, ByVal y3 As Double, ByVal z3 As Double, ByVal inplane As Vector3) As Double(,)
                Dim T(3, 3) As Double
                Dim I, J As Integer
                For I = 1 To 3
                    For J = 1 To 3
                        T(I, J) = 0
                    Next
                Next
                Dim L1 As Double = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2 + (z2 - z1) ^ 2)
                Dim L2 As Double = Math.Sqrt((x2 - x3) ^ 2 + (y2 - y3) ^ 2 + (z2 - z3) ^ 2)
                ' Both neighbours are moved to unit distance from point 2, so the bisector weighs
                ' the two legs equally whatever their lengths. The axis tests below then compare
                ' these moved coordinates.
                If L1 > 0 And L2 > 0 Then
                    x1 = x2 - (x2 - x1) / L1
                    y1 = y2 - (y2 - y1) / L1
                    z1 = z2 - (z2 - z1) / L1
                    x3 = x2 - (x2 - x3) / L2
                    y3 = y2 - (y2 - y3) / L2
                    z3 = z2 - (z2 - z3) / L2
                End If
                Dim v2p As New Vector3((x1 + x3) / 2 - x2, (y1 + y3) / 2 - y2, (z1 + z3) / 2 - z2)
                Dim LM As Double = v2p.Length()

                ' With both legs non-zero, a zero bisector means the legs point exactly opposite
                ' ways, a straight run, so the leg direction is used instead.
                If LM = 0 Then
                    v2p = New Vector3(x2 - x1, y2 - y1, z2 - z1)
                    v2p = Vector3.Normalize(v2p)
                Else
                    v2p.X = v2p.X / LM
                    v2p.Y = v2p.Y / LM
                    v2p.Z = v2p.Z / LM
                End If
                Dim v2 As Vector3
                If x1 = x2 And x2 = x3 Then
                    v2 = New Vector3(1, 0, 0)
                ElseIf y1 = y2 And y2 = y3 Then
                    v2 = New Vector3(0, 1, 0)
                ElseIf z1 = z2 And z2 = z3 Then
                    v2 = New Vector3(0, 0, 1)
                ElseIf inplane.Length() > 0 Then
                    v2 = inplane
                Else
                    v2 = New Vector3(0, 0, 1)
                End If
                Dim v3 As Vector3 = Vector3.Cross(v2p, v2)
                LM = v3.Length()
                ' A reference vector parallel to the bisector leaves no cross direction, so the
                ' identity is returned.
                If LM = 0 Then
                    T(1, 1) = 1
                    T(2, 2) = 1
                    T(3, 3) = 1
                    Return T
                End If
                Dim v1 As New Vector3(v3.X, v3.Y, v3.Z)
                Dim v2p_p As New Vector3(v2p.X, v2p.Y, v2p.Z)
                Dim v3p As Vector3 = Vector3.Cross(v1, v2p_p)
                L1 = v3p.Length()
                v3p.X = v3p.X / L1
                v3p.Y = v3p.Y / L1
                v3p.Z = v3p.Z / L1
                T(1, 1) = v2p_p.X
                T(1, 2) = v3p.X
                T(1, 3) = v1.X
                T(2, 1) = v2p_p.Y
                T(2, 2) = v3p.Y
                T(2, 3) = v1.Y
                T(3, 1) = v2p_p.Z
                T(3, 2) = v3p.Z
                T(3, 3) = v1.Z
                Return T

            End Function


        End Structure

    End Module
End Namespace
