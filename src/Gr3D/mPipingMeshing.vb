' Builds point paths along lines and arcs, then turns pairs of paths, or a grid of points, into
' quad or triangle meshes. Arrays are 1-based: index 0 is allocated but left at its default, loops
' start at 1, and UBound gives the count of useful entries. GenerateRegularInterval makes 0-to-1
' parameter lists and the PathFrom functions map them onto edges. GenPointsInRegionFromBoundary
' fills the region between four edges, GenerateMeshFromPointArray triangulates that grid, and
' CalculateDivLForMeshSize turns a target mesh size into division counts.
Imports ZENLELIX.LorvoLix.Common

Namespace Gr3D
Public Module mPipingMeshing
    ''' <summary>
    ''' With isCCW the corners go 1, 2, 4, 3, otherwise 1, 3, 4, 2, which is the same loop walked
    ''' the other way, so 1 and 4 are always opposite corners.
    ''' </summary>
    Function GenerateMeshFrom4Points(inPt1 As sPoint3D, inPt2 As sPoint3D, inPt3 As sPoint3D, inPt4 As sPoint3D, Optional isCCW As Boolean = True) As sGMPolygon
        Dim poly As New sGMPolygon(4)
        If isCCW = True Then
            poly.Points(1) = inPt1
            poly.Points(2) = inPt2
            poly.Points(3) = inPt4
            poly.Points(4) = inPt3
        Else
            poly.Points(1) = inPt1
            poly.Points(2) = inPt3
            poly.Points(3) = inPt4
            poly.Points(4) = inPt2
        End If

        Return poly
    End Function

    ''' <summary>
    ''' Samples inNdiv + 1 points, at indices 1 to inNdiv + 1, on a circle of radius inR from
    ''' inStartAng to inEndAng in degrees; inR = 2, 0 to 90 and inNdiv = 2 give (2, 0), (1.414,
    ''' 1.414), (0, 2). The unused axis stays 0, and inNdiv = 0 yields an infinite or NaN step
    ''' rather than an error.
    ''' </summary>
    Function GenPathCircleArcXY(inR As Double, inStartAng As Double, inEndAng As Double, inNdiv As Integer) As sPoint3D()
        Dim Path(inNdiv + 1) As sPoint3D
        Dim dTheta As Double = (inEndAng - inStartAng) / inNdiv
        Dim n As Integer
        Dim ti As Double
        For n = 1 To inNdiv + 1
            ti = inStartAng + (n - 1) * dTheta
            ti = DegToRad(ti)
            Path(n).X = inR * Math.Cos(ti)
            Path(n).Y = inR * Math.Sin(ti)
        Next
        Return Path
    End Function
    ''' <summary>
    ''' Same sampling, with the sine term written to Z.
    ''' </summary>
    Function GenPathCircleArcXZ(inR As Double, inStartAng As Double, inEndAng As Double, inNdiv As Integer) As sPoint3D()
        Dim Path(inNdiv + 1) As sPoint3D
        Dim dTheta As Double = (inEndAng - inStartAng) / inNdiv
        Dim n As Integer
        Dim ti As Double
        For n = 1 To inNdiv + 1
            ti = inStartAng + (n - 1) * dTheta
            ti = DegToRad(ti)
            Path(n).X = inR * Math.Cos(ti)
            Path(n).Z = inR * Math.Sin(ti)
        Next
        Return Path
    End Function
    ''' <summary>
    ''' Same sampling, with the cosine term in Y and the sine term in Z.
    ''' </summary>
    Function GenPathCircleArcYZ(inR As Double, inStartAng As Double, inEndAng As Double, inNdiv As Integer) As sPoint3D()
        Dim Path(inNdiv + 1) As sPoint3D
        Dim dTheta As Double = (inEndAng - inStartAng) / inNdiv
        Dim n As Integer
        Dim ti As Double
        For n = 1 To inNdiv + 1
            ti = inStartAng + (n - 1) * dTheta
            ti = DegToRad(ti)
            Path(n).Y = inR * Math.Cos(ti)
            Path(n).Z = inR * Math.Sin(ti)
        Next
        Return Path
    End Function
    ''' <summary>
    ''' Gives inNdiv + 1 evenly spaced points, the first at inP1 and the last at inP2.
    ''' </summary>
    Function GetPathLinear(inP1 As sPoint3D, inP2 As sPoint3D, inNdiv As Integer) As sPoint3D()
        Dim inLin As New sGMLine(inP1, inP2, "")
        Dim Length As Double = inLin.GetLength()
        Dim div As Double() = GenerateRegularInterval(0, 1, inNdiv)
        Dim Path As sPoint3D() = PathFromLineUsingUnitInterval(inLin, div)
        Return Path
    End Function
    ''' <summary>
    ''' Each entry t becomes Pt1 + t·(Pt2 − Pt1); for (0,0,0)–(10,0,0) and entries 0, 0.5, 1 the X
    ''' values are 0, 5, 10, and entries outside 0 to 1 extend past the ends.
    ''' </summary>
    Function PathFromLineUsingUnitInterval(inLin As sGMLine, inDiv As Double()) As sPoint3D()
        Dim nDiv As Integer = UBound(inDiv)
        Dim Path(nDiv) As sPoint3D
        Dim dx, dy, dz As Double
        dx = inLin.Pt2.X - inLin.Pt1.X
        dy = inLin.Pt2.Y - inLin.Pt1.Y
        dz = inLin.Pt2.Z - inLin.Pt1.Z
        Dim u As Integer
        For u = 1 To nDiv
            Path(u).X = inLin.Pt1.X + dx * inDiv(u)
            Path(u).Y = inLin.Pt1.Y + dy * inDiv(u)
            Path(u).Z = inLin.Pt1.Z + dz * inDiv(u)
        Next
        Return Path
    End Function

    ''' <summary>
    ''' These Double-to-Integer assignments round to nearest with ties to even, so 10 / 3 gives 3; a
    ''' zero mesh size makes the quotient infinite and the conversion throws OverflowException.
    ''' </summary>
    Function CalculateDivLForMeshSize(inL As Double, inMeshSize As Double, inMinDiv As Integer, Optional MultipleOf As Integer = 1) As Integer
        Dim nDiv As Integer = inL / inMeshSize
        CalculateDivLForMeshSize = nDiv / MultipleOf
        ' Rounds up to a multiple of MultipleOf: 5 / 2 = 2.5 is stored as 2, which is below 2.5,
        ' so the result is 3 × 2 = 6, while 4 / 2 stays 4.
        If CalculateDivLForMeshSize < (nDiv / MultipleOf) Then
            CalculateDivLForMeshSize = (CalculateDivLForMeshSize + 1) * MultipleOf
        Else
            CalculateDivLForMeshSize = (CalculateDivLForMeshSize) * MultipleOf
        End If
        ' The minimum is applied last, so it need not be a multiple of MultipleOf.
        If CalculateDivLForMeshSize < inMinDiv Then
            CalculateDivLForMeshSize = inMinDiv
        End If
    End Function
    ''' <summary>
    ''' Arc length is the radius times the span in radians: inR = 100 over 90 degrees is about
    ''' 157.08, which with mesh size 20 gives 7.85, rounded to 8.
    ''' </summary>
    Function CalculateDivTForMeshSize(inR As Double, inT1 As Double, inT2 As Double, inMeshSize As Double, inMinDiv As Integer, Optional MultipleOf As Integer = 1) As Integer
        Dim L As Double = inR * (DegToRad(System.Math.Abs(inT2 - inT1)))
        Return CalculateDivLForMeshSize(L, inMeshSize, inMinDiv, MultipleOf)
    End Function
    ''' <summary>
    ''' Inputs 0, 1, 4 give 0, 0.25, 0.5, 0.75, 1 at indices 1 to 5.
    ''' </summary>
    Function GenerateRegularInterval(inT1 As Double, inT2 As Double, inNdiv As Integer) As Double()
        Dim resDiv(inNdiv + 1) As Double
        Dim dT As Double = (inT2 - inT1) / inNdiv
        Dim ndi As Integer
        For ndi = 1 To inNdiv + 1
            resDiv(ndi) = inT1 + (ndi - 1) * dT
        Next
        Return resDiv
    End Function
    Function ConvertPointsToLines(InPoints() As sPoint3D) As sGMLine()
        Dim num As Integer = UBound(InPoints)
        Dim Lines(num - 1) As sGMLine
        Dim lncou As Integer
        For lncou = 1 To num - 1
            Lines(lncou).Pt1 = InPoints(lncou)
            Lines(lncou).Pt2 = InPoints(lncou + 1)
        Next
        Return Lines
    End Function

    '   1)ExtrudeLineToAreaMeshInPolarZ
    Function ExtrudeLineToAreaMeshInPolarZ(inLin As sGMLine, inStartAng As Double, inEndAng As Double, inDTheta As Double, inMeshType As eMeshEnitityTypes, isWindingPositive As Boolean, inAutoNormal As Boolean) As sGMEntities
        ' The step count is rounded, so the actual step can differ from inDTheta: 0 to 90 with 20
        ' gives 4.5, stored as 4, so the steps are 22.5 degrees.
        Dim NumDivT As Integer = (inEndAng - inStartAng) / inDTheta
        ' Each endpoint is swept about the Z axis at its own radius and Z, starting at inStartAng
        ' whatever the endpoint's own angle is.
        Dim R1 As Double = Math.Sqrt(inLin.Pt1.X ^ 2 + inLin.Pt1.Y ^ 2)
        Dim Path1 As sPoint3D() = GenPathCircleArcXY(R1, inStartAng, inEndAng, NumDivT)
        Dim i As Integer
        For i = 1 To UBound(Path1)
            Path1(i).Z = inLin.Pt1.Z
        Next
        Dim R2 As Double = Math.Sqrt(inLin.Pt2.X ^ 2 + inLin.Pt2.Y ^ 2)
        Dim Path2() As sPoint3D = GenPathCircleArcXY(R2, inStartAng, inEndAng, NumDivT)
        For i = 1 To UBound(Path2)
            Path2(i).Z = inLin.Pt2.Z
        Next
        ' Form the Mesh
        Select Case inMeshType
            ' Every type other than Triangles gives quads, and inAutoNormal only matters for
            ' triangles.
            Case eMeshEnitityTypes.Triangles
                Return MakeTrianglesFromTwoPaths(Path1, Path2, isWindingPositive, inAutoNormal)
            Case Else
                Return MakeQuadsFromTwoPaths(Path1, Path2, isWindingPositive)
        End Select
    End Function
    ''' <summary>
    ''' One quad per pair of neighbouring points; the count comes from inPath1, so inPath2 needs at
    ''' least as many points, and clearing isWindingPositive reverses each quad's vertex order.
    ''' </summary>
    Function MakeQuadsFromTwoPaths(inPath1() As sPoint3D, inPath2() As sPoint3D, Optional isWindingPositive As Boolean = True) As sGMEntities
        Dim ents As New sGMEntities(0)
        Dim nUDiv As Integer = UBound(inPath1)
        Dim nvert As Integer = 4
        Dim i As Integer
        If isWindingPositive = True Then
            For i = 1 To nUDiv - 1
                Dim quad As New sGMPolygon(nvert)
                quad.Points(1) = inPath1(i)
                quad.Points(2) = inPath1(i + 1)
                quad.Points(3) = inPath2(i + 1)
                quad.Points(4) = inPath2(i)
                ents.Add(quad)

            Next
        Else
            For i = 1 To nUDiv - 1
                Dim quad As New sGMPolygon(nvert)
                quad.Points(1) = inPath1(i + 1)
                quad.Points(2) = inPath1(i)
                quad.Points(3) = inPath2(i)
                quad.Points(4) = inPath2(i + 1)
                ents.Add(quad)
            Next
        End If
        Return ents
    End Function
    ''' <summary>
    ''' Each strip cell becomes two triangles sharing the diagonal inPath1(i)–inPath2(i + 1), 2·(n −
    ''' 1) in all for n-point paths; the negative winding keeps that diagonal and reverses each
    ''' triangle's vertex order.
    ''' </summary>
    Function MakeTrianglesFromTwoPaths(inPath1() As sPoint3D, inPath2() As sPoint3D, isWindingPositive As Boolean, inAutoNormal As Boolean) As sGMEntities
        Dim ents As New sGMEntities(0)
        Dim nUDiv As Integer = UBound(inPath1)
        Dim nvert As Integer = 4
        Dim i As Integer
        If isWindingPositive = True Then
            For i = 1 To nUDiv - 1
                Dim tri1 As New sGMTriangle(inPath2(i + 1), inPath1(i + 1), inPath1(i))
                Dim tri2 As New sGMTriangle(inPath2(i), inPath2(i + 1), inPath1(i))
                If inAutoNormal = True Then
                    tri1.UpdateNormals(True)
                    tri2.UpdateNormals(True)
                End If
                ents.Add(tri1)
                ents.Add(tri2)
            Next
        Else
            For i = 1 To nUDiv - 1
                Dim tri1 As New sGMTriangle(inPath1(i), inPath1(i + 1), inPath2(i + 1))
                Dim tri2 As New sGMTriangle(inPath1(i), inPath2(i + 1), inPath2(i))
                If inAutoNormal = True Then
                    tri1.UpdateNormals(True)
                    tri2.UpdateNormals(True)
                End If
                ents.Add(tri1)
                ents.Add(tri2)
            Next
        End If
        Return ents
    End Function

    Function DegToRad(inAng As Double) As Double
        Return inAng / (180 / Math.PI)
    End Function
    Function RadToDeg(inAng As Double) As Double
        Return inAng * (180 / Math.PI)
    End Function

#Region "xFormer Meshing"

    ''' <summary>
    ''' Meshes a rectangle of width inW and height inH, centred vertically on inShiftY, whose left
    ''' side is replaced by an arc of radius inArcR about the origin. The bottom line, top line, arc
    ''' and right side meet at shared corners, as the boundary interpolation needs.
    ''' </summary>
    Function MeshRectangleCutByArcShifted(inW As Double, inH As Double, inArcR As Double, inShiftY As Double, inMeshSize As Double, Optional inDispTag As String = "") As sGMEntities
        Dim Lin As sGMLine
        Dim NumDivX As Integer = CalculateDivLForMeshSize(inW - 0.75 * inArcR, inMeshSize, 2, 1)
        Dim NumDivY As Integer = CalculateDivLForMeshSize(inH, inMeshSize, 2, 1)
        Dim div1() As Double = GenerateRegularInterval(0, 1.0#, NumDivX)
        Dim div2() As Double = GenerateRegularInterval(0, 1.0#, NumDivY)
        ' X1 is where the bottom edge meets the arc, and it is NaN when |LinP1| exceeds inArcR;
        ' inH = 4, inShiftY = 0 and inArcR = 5 give LinP1 = −2 and X1 = √21 ≈ 4.58.
        Dim LinP1 As Double = inShiftY - inH / 2
        Dim Ang1 As Double
        Dim X1 As Double = Math.Sqrt(inArcR ^ 2 - LinP1 ^ 2)
        Dim Y2 As Double = inShiftY + inH / 2
        ' Capping at the radius keeps the square root below non-negative; at the cap X2 is 0.
        If Y2 > inArcR Then Y2 = inArcR
        Dim X2 As Double = Math.Sqrt(inArcR ^ 2 - Y2 ^ 2)
        Dim Ang2 As Double
        Lin = New sGMLine(X1, LinP1, 0, inW, LinP1, 0, "")
        Dim path1() As sPoint3D = PathFromLineUsingUnitInterval(Lin, div1)
        Lin = New sGMLine(X2, Y2, 0, inW, Y2, 0, "")
        Dim path3() As sPoint3D = PathFromLineUsingUnitInterval(Lin, div1)
        ' Angles are multiplied by xApp.PI180 here and divided by it in
        ' PathFromArcUsingUnitInterval, so the arc runs exactly from (X1, LinP1) to (X2, Y2).
        Ang1 = Math.Atan(LinP1 / X1) * xApp.PI180
        Ang2 = Math.Atan(Y2 / X2) * xApp.PI180
        Dim path2() As sPoint3D = PathFromArcUsingUnitInterval(inArcR, inArcR, Ang1, Ang2, div2)
        ' path linear
        Lin = New sGMLine(inW, LinP1, 0, inW, Y2, 0, "")
        Dim path4() As sPoint3D = PathFromLineUsingUnitInterval(Lin, div2)
        ' Gen Points
        Dim Pts(,) As sPoint3D = GenPointsInRegionFromBoundary(path1, path3, path2, path4, div1, div2)
        ' Make Mesh
        Dim ents As sGMEntities = GenerateMeshFromPointArray(Pts, True, inDispTag)
        Return ents
    End Function

    ''' <summary>
    ''' Four 0-to-90 quarter meshes, rotated 0, 90, 180 and 270 degrees about Z, form the ring, and
    ''' then the whole set turns half a turn about Y. inDivT / 4 rounds to nearest with ties to
    ''' even, so inDivT = 10 gives 2 divisions per quarter, 8 in all.
    ''' </summary>
    Function MeshCircleWithCircleHole(inR1 As Double, inR2 As Double, inDivT As Integer, inDivR As Integer, Optional inDispTag As String = "", Optional CloseHole As Boolean = False) As sGMEntities
        Dim ents As New sGMEntities(0)
        Dim StartAng As Double = 45
        Dim angDiv As Integer
        Dim ents1 As sGMEntities
        angDiv = inDivT / 4
        ents1 = MeshCircleSegment(inR1, inR2, 0, 90, angDiv, inDivR, inDispTag)
        ents.Add(ents1)
        ents1 = MeshCircleSegment(inR1, inR2, 0, 90, angDiv, inDivR, inDispTag)
        ents1.Transform(sMatrix.RotationZ(Math.PI / 2))
        ents.Add(ents1)
        ents1 = MeshCircleSegment(inR1, inR2, 0, 90, angDiv, inDivR, inDispTag)
        ents1.Transform(sMatrix.RotationZ(Math.PI))
        ents.Add(ents1)
        ents1 = MeshCircleSegment(inR1, inR2, 0, 90, angDiv, inDivR, inDispTag)
        ents1.Transform(sMatrix.RotationZ(3 * Math.PI / 2))
        ents.Add(ents1)
        Dim t As sMatrix = sMatrix.RotationY(Math.PI)
        ents.Transform(t)

        If CloseHole = True Then
        End If

        Return ents
    End Function

    ''' <summary>
    ''' Each cell (i, j)–(i + 1, j + 1) is split along that diagonal into two triangles, so nU by nV
    ''' points give 2·(nU − 1)·(nV − 1) triangles, 8 for 3 by 3. The 0-by-0 array from mismatched
    ''' boundaries gives an empty set, and isCCW False reverses each triangle's vertex order.
    ''' </summary>
    Function GenerateMeshFromPointArray(inPts(,) As sPoint3D, Optional isCCW As Boolean = True, Optional inDispTag As String = "") As sGMEntities
        Dim ent As New sGMEntities(0)
        Dim nU As Integer = UBound(inPts, 1)
        Dim nV As Integer = UBound(inPts, 2)
        Dim i, j As Integer
        For i = 1 To nU - 1
            For j = 1 To nV - 1
                Dim t1 As sGMTriangle
                Dim t2 As sGMTriangle
                If isCCW = True Then
                    t1 = New sGMTriangle(inPts(i, j), inPts(i + 1, j), inPts(i + 1, j + 1))
                    t2 = New sGMTriangle(inPts(i, j), inPts(i + 1, j + 1), inPts(i, j + 1))
                Else
                    t1 = New sGMTriangle(inPts(i + 1, j + 1), inPts(i + 1, j), inPts(i, j))
                    t2 = New sGMTriangle(inPts(i, j + 1), inPts(i + 1, j + 1), inPts(i, j))
                End If
                t1.UpdateNormals(True)
                t2.UpdateNormals(True)
                ent.Add(t1)
                ent.Add(t2)
            Next
        Next
        Return ent
    End Function
    ''' <summary>
    ''' Entry t maps to the angle inT1 + t·(inT2 − inT1), turned into radians by dividing by
    ''' xApp.PI180, on an ellipse with radii inRx and inRy; Z stays 0.
    ''' </summary>
    Function PathFromArcUsingUnitInterval(inRx As Double, inRy As Double, inT1 As Double, inT2 As Double, inDiv As Double()) As sPoint3D()
        Dim nDiv As Integer = UBound(inDiv)
        Dim Path(nDiv) As sPoint3D
        Dim DT As Double
        Dim Ti As Double
        DT = inT2 - inT1
        Dim u As Integer
        For u = 1 To nDiv
            Ti = inT1 + DT * inDiv(u)
            Ti /= xApp.PI180
            Path(u).X = inRx * Math.Cos(Ti)
            Path(u).Y = inRy * Math.Sin(Ti)
        Next
        Return Path
    End Function
    ''' <summary>
    ''' Coons interpolation: inP12 and inP34 are the edges at V = 0 and V = 1, and inP13 and inP24
    ''' are those at U = 0 and U = 1. Path lengths must match the interval lists or a 0-by-0 array
    ''' is returned. Corners are read from inP12(1), inP24(1), inP34(1) and inP24(NumV), so the
    ''' edges must share their corners.
    ''' </summary>
    Function GenPointsInRegionFromBoundary(inP12() As sPoint3D, inP34() As sPoint3D, inP13() As sPoint3D, inP24() As sPoint3D, inUDiv As Double(), inVDiv As Double()) As sPoint3D(,)
        Dim NumU As Integer = UBound(inUDiv)    ' Number of U intervals
        Dim NumV As Integer = UBound(inVDiv)
        Dim i, j As Integer
        Dim PointsIn(,) As sPoint3D
        If UBound(inP12) = NumU And UBound(inP34) = NumU And
            UBound(inP13) = NumV And UBound(inP24) = NumV Then
            ReDim PointsIn(NumU, NumV)
            For i = 1 To NumU
                For j = 1 To NumV
                    PointsIn(i, j).X = InterpolatePointInRegionFromBoudary(inVDiv(j), inUDiv(i), inP12(i).X, inP34(i).X, inP13(j).X, inP24(j).X, inP12(1).X, inP24(1).X, inP34(1).X, inP24(NumV).X)
                    PointsIn(i, j).Y = InterpolatePointInRegionFromBoudary(inVDiv(j), inUDiv(i), inP12(i).Y, inP34(i).Y, inP13(j).Y, inP24(j).Y, inP12(1).Y, inP24(1).Y, inP34(1).Y, inP24(NumV).Y)
                    PointsIn(i, j).Z = InterpolatePointInRegionFromBoudary(inVDiv(j), inUDiv(i), inP12(i).Z, inP34(i).Z, inP13(j).Z, inP24(j).Z, inP12(1).Z, inP24(1).Z, inP34(1).Z, inP24(NumV).Z)
                Next
            Next
        Else
            i = 0
            ReDim PointsIn(i, i)
        End If
        Return PointsIn
    End Function
    ''' <summary>
    ''' Adds both edge blends and subtracts the bilinear corner blend so that corners are not
    ''' counted twice; at u = 0, v = 0 this leaves inP12 + inP13 − inP1, the shared corner.
    ''' </summary>
    Function InterpolatePointInRegionFromBoudary(inV As Double, inU As Double, inP12 As Double, inP34 As Double, inP13 As Double, inP24 As Double, inP1 As Double, inP2 As Double, inP3 As Double, inP4 As Double) As Double
        InterpolatePointInRegionFromBoudary = (1 - inV) * inP12 + inV * inP34 + (1 - inU) * inP13 + inU * inP24
        InterpolatePointInRegionFromBoudary = InterpolatePointInRegionFromBoudary -
                (1 - inU) * (1 - inV) * inP1 - (1 - inU) * inV * inP3 - inU * inV * inP4 - inU * (1 - inV) * inP2
    End Function

    ' General Circle Mesh
    Function MeshCircleSegment(inR1 As Double, inR2 As Double, inT1 As Double, inT2 As Double, inDivT As Integer, inDivR As Integer, Optional inDispTag As String = "") As sGMEntities
        ' Arcs at inR1 and inR2 and the radial lines joining their first and last points bound an
        ' annular sector, with U running outward over inDivR intervals and V along the angle over
        ' inDivT.
        Dim Lin As New sGMLine
        Dim DivR() As Double = GenerateRegularInterval(0, 1.0#, inDivR)
        Dim DivT() As Double = GenerateRegularInterval(0, 1.0#, inDivT)
        Dim pathT0() As sPoint3D = PathFromArcUsingUnitInterval(inR1, inR1, inT1, inT2, DivT)
        Dim pathT1() As sPoint3D = PathFromArcUsingUnitInterval(inR2, inR2, inT1, inT2, DivT)
        Dim nD As Integer = UBound(pathT0)
        Lin.Pt1 = pathT0(1)
        Lin.Pt2 = pathT1(1)
        Dim pathT3() As sPoint3D = PathFromLineUsingUnitInterval(Lin, DivR)
        Lin.Pt1 = pathT0(nD)
        Lin.Pt2 = pathT1(nD)
        Dim pathT4() As sPoint3D = PathFromLineUsingUnitInterval(Lin, DivR)
        Dim Pts(,) As sPoint3D = GenPointsInRegionFromBoundary(pathT3, pathT4, pathT0, pathT1, DivR, DivT)
        Dim ents As sGMEntities = GenerateMeshFromPointArray(Pts, True, inDispTag)
        Return ents
    End Function

#End Region

End Module
End Namespace
