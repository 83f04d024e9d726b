' Builds 3D pipe meshes from 2D polylines. GetPipeMeshForPLine2D splits a polyline at its arc
' points, sends straight runs to GetPipeMeshForPoints2D and each arc to GetPipeMeshForArc2D, and
' gathers every piece into one sGMEntities. Straight pieces are meshed along X, then rotated and
' moved onto each 2D segment. AddLineToArrays and AddTrinagleToArrays fill parallel vertex, colour
' and normal arrays at a running index that the caller passes by reference.
Option Compare Text
Imports ZENLELIX.ZENLELIXCommon.xApp
Imports ZENLELIX.LorvoLix.Common.xApp
Imports ZENLELIX.LorvoLix.Gr2D
Imports SharpDX
Imports System.Drawing


Namespace Gr3D
    Public Module mDXSupport
        Public Function GetPipeMeshForPLine2D(ByVal inPL As cPolyLine2D, ByVal inDia As Double, ByVal inDS As cDisplaySettings) As sGMEntities
            ' Point lists are 1-based: loops run from 1 to Count, and the point arrays are sized
            ' to Count with slot 0 unused, which is also how GetPipeMeshForPoints2D reads them.
            Dim CPts As Integer = inPL.Points.Count
            Dim tGM As New sGMEntities(0)
            Dim tPts(0) As sPoint2D
            Dim tHasArc As Boolean
            ' A polyline with fewer than two points returns an empty collection.
            If CPts > 1 Then
                tHasArc = False
                For I = 1 To CPts
                    If inPL.Points.Points(I).OnArc Then
                        tHasArc = True
                        Exit For
                    End If
                Next
                ' An OnArc point at X2 starts an arc through X2+1 that ends at X2+2, so two points
                ' must follow it. The pending straight run gets the arc start appended and is
                ' meshed, and the arc end becomes point 1 of the next run. Moving X2 forward by 2
                ' skips the arc's points. Example: P1..P5 with P2 on an arc gives run P1–P2, arc
                ' P2–P4 through P3, then run P4–P5.
                If tHasArc Then
                    Dim X1, X2 As Integer
                    X1 = 0
                    ReDim tPts(CPts)
                    For X2 = 1 To CPts
                        If inPL.Points.Points(X2).OnArc Then
                            If X1 > 0 Then
                                X1 = X1 + 1
                                tPts(X1) = inPL.Points.Points(X2)
                                ReDim Preserve tPts(X1)
                                tGM.Add(GetPipeMeshForPoints2D(tPts, inDia, inDS))
                            End If
                            X1 = 1
                            ReDim tPts(CPts)
                            tPts(X1) = inPL.Points.Points(X2 + 2)
                            Dim tArc As New cCircularArc(inPL.Points.Points(X2), inPL.Points.Points(X2 + 2), inPL.Points.Points(X2 + 1))
                            tArc.GenerateArcData()
                            tGM.Add(GetPipeMeshForArc2D(tArc, inDia, inDS))
                            X2 = X2 + 2
                        Else
                            X1 = X1 + 1
                            tPts(X1) = inPL.Points.Points(X2)
                        End If
                    Next
                    ' ReDim Preserve trims the array so its upper bound equals the point count. If
                    ' an arc ends on the last point, the run holds one point and adds no mesh.
                    If X1 > 0 Then
                        ReDim Preserve tPts(X1)
                        tGM.Add(GetPipeMeshForPoints2D(tPts, inDia, inDS))
                    End If
                Else
                    'no arcs in pipe
                    ReDim tPts(CPts)
                    For X = 1 To CPts
                        tPts(X) = inPL.Points.Points(X)
                    Next
                    tGM.Add(GetPipeMeshForPoints2D(tPts, inDia, inDS))
                End If
            End If
            Return tGM
        End Function
        Public Function GetPipeMeshForArc2D(ByVal inArc As cCircularArc, ByVal inDia As Double, ByVal inDS As cDisplaySettings) As sGMEntities
            ' Uses one segment per 22.5 degrees of sweep, with a minimum of 3. Example: 90° gives
            ' 4, while 45° gives 2, which is raised to 3.
            Dim tSegs As Integer = Math.Max(3, CInt(inArc.SweepAngle / 22.5))
            Dim tPipe As sGMEntities = GetCurvedPipeMeshinXY(inDia, inArc.Radius, inArc.C0.X, inArc.C0.Y, inArc.StartAngle, inArc.StartAngle + inArc.SweepAngle, tSegs, inDS.MeshPrefs)
            ' After generation, the mesh is moved by the arc centre.
            tPipe.Move(inArc.C0.X, inArc.C0.Y, 0)
            Return tPipe
        End Function
        ''' <summary>
        ''' Reads points 1 to the upper bound and meshes each consecutive pair, so at least two
        ''' points are needed. Each piece is built along X with the segment's length, rotated about
        ''' Z by minus the segment angle, then moved to its first point.
        ''' </summary>
        Public Function GetPipeMeshForPoints2D(ByVal inPts() As sPoint2D, ByVal inDia As Double, ByVal inDS As cDisplaySettings) As sGMEntities
            Dim CPts As Integer = inPts.GetUpperBound(0)
            Dim tGM As New sGMEntities(0)

            If CPts > 1 Then
                For X = 1 To CPts - 1
                    Dim tL1 As New cLine2D(inPts(X), inPts(X + 1))
                    Dim tPipe As sGMEntities = GetPipeMeshAlongX(tL1.Length, 0, 0, inDia, inDS.MeshPrefs)
                    tPipe.Transform(sMatrix.RotationZ(-tL1.AngleRad))
                    tPipe.Move(tL1.Pt1.X, tL1.Pt1.Y, 0)
                    tGM.Add(tPipe)
                Next
            End If
            Return tGM
        End Function
        Public Sub AddTriangleMeshToDXModel(ByVal inMod As Object, ByVal inMesh As sGMTriangleMesh, ByVal inClr As Integer, ByVal inUseMetalic As Boolean)
        End Sub
        Public Sub AddTrianglesToDXModelMesh(ByVal inMod As Object, ByVal tTris As sGMEntities, ByVal inClr As Integer, ByVal inUsePointColor As Boolean, ByVal inUseMetalic As Boolean)


        End Sub
        Public Sub AddQuadsToDXModelMesh(ByVal inMod As Object, ByVal tQuads As sGMEntities, ByVal inClr As Integer, ByVal inUsePointColor As Boolean, ByVal inUseMetalic As Boolean)
        End Sub
        Public Sub AddQuadsOutlineToDXModelMesh(ByVal inMod As Object, ByVal tQuads As sGMEntities, ByVal inClr As Integer, ByVal inUsePointColor As Boolean, ByVal inUseMetalic As Boolean)
        End Sub
        Public Sub AddTrianglesToDXModelMesh(ByVal inMod As Object, ByVal tTris As sGMEntities, ByVal inParentID As String, ByVal inClr As Integer, ByVal inUsePointColor As Boolean, ByVal inUseMetalic As Boolean)
        End Sub
        Public Sub AddTrianglesToDXModel(ByVal inMod As Object, ByVal tTris As sGMEntities, ByVal inClr As Integer, ByVal inUsePointColor As Boolean, ByVal inUseMetalic As Boolean)
        End Sub
        Public Sub AddTrianglesToDXModel(ByVal inMod As Object, ByVal tTris As sGMEntities, ByVal inParentID As String, ByVal inClr As Integer, ByVal inUsePointColor As Boolean, ByVal inUseMetalic As Boolean)
        End Sub
        Public Sub AddTrianglesToDXModel(ByVal inMod As Object, ByVal inUseMetalic As Boolean, ByVal inCount As Integer, ByRef tClr() As Integer, ByRef tX() As Single, ByRef ty() As Single, ByRef tz() As Single, ByRef tNX() As Single, ByRef tNy() As Single, ByRef tNz() As Single)
        End Sub
        Public Sub AddTrianglesToDXModel(ByVal inMod As Object, ByVal inUseMetalic As Boolean, ByVal inTexImage As Bitmap, ByVal inCount As Integer, ByRef tClr() As Integer, ByRef tX() As Single, ByRef ty() As Single, ByRef tz() As Single, ByRef tNX() As Single, ByRef tNy() As Single, ByRef tNz() As Single)
        End Sub

        Public Sub AddLinesToDXModel(ByVal inMod As Object, ByVal inLins As sGMEntities, ByVal inClr As Integer, ByVal inUsePointColor As Boolean, ByVal inUseMetalic As Boolean)
        End Sub
        Public Sub AddLinesToDXModel(ByVal inMod As Object, ByVal inUseMetalic As Boolean, ByVal inCount As Integer, ByRef tClr() As Integer, ByRef tX() As Single, ByRef ty() As Single, ByRef tz() As Single)

        End Sub
        ''' <summary>
        ''' Writes two vertices at K1 and K1+1 with the same colour, then advances K1 by 2.
        ''' Coordinates are multiplied by the reciprocal of App.CordFactorForDx, which divides them
        ''' by it. Example: K1 = 0 fills slots 0 and 1 and returns K1 = 2; the arrays must already
        ''' reach K1+1.
        ''' </summary>
        Public Sub AddLineToArrays(ByVal tTri As sGMLine, ByVal inColor As Integer, ByRef K1 As Integer, ByRef tClr() As Integer, ByRef tX() As Single, ByRef ty() As Single, ByRef tz() As Single)
            Dim tCF As Double = 1.0 / App.CordFactorForDx
            tX(K1) = CSng(tTri.Pt1.X * tCF)
            ty(K1) = CSng(tTri.Pt1.Y * tCF)
            tz(K1) = CSng(tTri.Pt1.Z * tCF)
            tX(K1 + 1) = CSng(tTri.Pt2.X * tCF)
            ty(K1 + 1) = CSng(tTri.Pt2.Y * tCF)
            tz(K1 + 1) = CSng(tTri.Pt2.Z * tCF)
            tClr(K1) = inColor
            tClr(K1 + 1) = inColor
            K1 = K1 + 2
        End Sub
        Public Sub AddTextsToDXModel(ByVal inMod As Object, ByVal inUseMetalic As Boolean, ByVal inCount As Integer, ByVal inTxt() As String, ByVal inSize() As Single, ByVal inAng() As Single, ByRef tClr() As Integer, ByRef tX1() As Single, ByRef tY1() As Single, ByRef tZ1() As Single, ByRef tX2() As Single, ByRef tY2() As Single, ByRef tZ2() As Single)

        End Sub
        ''' <summary>
        ''' Writes three vertices and normals at K1 to K1+2 and advances K1 by 3. Example: K1 = 6
        ''' fills slots 6 to 8 and returns 9. Unlike the line helper, it does not scale coordinates.
        ''' </summary>
        Public Sub AddTrinagleToArrays(ByVal tTri As sGMTriangle, ByVal inColor As Integer, ByRef K1 As Integer, ByRef tClr() As Integer, ByRef tX() As Single, ByRef ty() As Single, ByRef tz() As Single, ByRef tNX() As Single, ByRef tNy() As Single, ByRef tNz() As Single, Optional ByVal inUsePointColor As Boolean = False)
            tX(K1) = CSng(tTri.Pt1.X)
            ty(K1) = CSng(tTri.Pt1.Y)
            tz(K1) = CSng(tTri.Pt1.Z)
            tX(K1 + 1) = CSng(tTri.Pt2.X)
            ty(K1 + 1) = CSng(tTri.Pt2.Y)
            tz(K1 + 1) = CSng(tTri.Pt2.Z)
            tX(K1 + 2) = CSng(tTri.Pt3.X)
            ty(K1 + 2) = CSng(tTri.Pt3.Y)
            tz(K1 + 2) = CSng(tTri.Pt3.Z)
            ' Takes each vertex's own colour when inUsePointColor is set; otherwise all three
            ' vertices get inColor.
            If inUsePointColor Then
                tClr(K1) = tTri.Pt1.Color
                tClr(K1 + 1) = tTri.Pt2.Color
                tClr(K1 + 2) = tTri.Pt3.Color
            Else
                tClr(K1) = inColor
                tClr(K1 + 1) = inColor
                tClr(K1 + 2) = inColor
            End If
            ' Normals are converted to Single through SharpDX vectors and copied into the arrays
            ' per vertex, without normalising.
            Dim tV1 As New SharpDX.Vector3(CSng(tTri.N1.X), CSng(tTri.N1.Y), CSng(tTri.N1.Z))
            Dim tV2 As New SharpDX.Vector3(CSng(tTri.N2.X), CSng(tTri.N2.Y), CSng(tTri.N2.Z))
            Dim tV3 As New SharpDX.Vector3(CSng(tTri.N3.X), CSng(tTri.N3.Y), CSng(tTri.N3.Z))
            tNX(K1) = tV1.X
            tNy(K1) = tV1.Y
            tNz(K1) = tV1.Z
            tNX(K1 + 1) = tV2.X
            tNy(K1 + 1) = tV2.Y
            tNz(K1 + 1) = tV2.Z
            tNX(K1 + 2) = tV3.X
            tNy(K1 + 2) = tV3.Y
            tNz(K1 + 2) = tV3.Z
            K1 = K1 + 3
        End Sub
    End Module
End Namespace
