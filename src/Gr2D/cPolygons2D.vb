' Holds a 1-based array of cPolygon2D shapes and applies drawing, transforms, XML and graphic-file
' output, clipping and merging across the whole set. Slot 0 is never used, so Count() is the
' array's upper bound. Several edits mark polygons with Alive = False and then call Purge to
' compact the survivors in order. Merging runs in layers: MergeByParts and MergeByBounds split the
' work into smaller groups, MergeOneByOne and MergeOneByOneNew build up outlines and fold in
' holes, and Merge does the geometry. Merge cuts every polygon into strips with GetStripMesh,
' filters the strips by centroid and rebuilds closed outlines from their edges.
Imports ZENLELIX
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common.xApp

Namespace Gr2D
    <cClassID("4e72123b-83e0-4dc4-9d5f-9bdf0ff6baca")>
    Public Class cPolygons2D
        Implements iGraphicEntities2D
        Public IDName As String
        ''' <summary>
        ''' 1-based storage: slot 0 stays empty and Count() returns the upper bound, so three
        ''' polygons live in an array of length four. Clip and the merge methods replace the whole
        ''' array rather than editing it in place.
        ''' </summary>
        Public Polygons() As cPolygon2D
        Public Tag As String
        ''' <summary>
        ''' Element name used by WriteToXML. When it is empty it is set to "Polygons2D" on the first
        ''' write, and Duplicate copies it.
        ''' </summary>
        Public XMLTag As String
        ''' <summary>
        ''' Edge lines kept by Merge after it splits them at self-intersections and removes
        ''' identical ones. MergeOneByOne copies this from its working collection.
        ''' </summary>
        Public TempLins As cLines2D

        ''' <summary>
        ''' Starts empty: a single unused slot 0 gives Count() = 0.
        ''' </summary>
        Public Sub New()
            ReDim Polygons(0)
        End Sub
        ''' <summary>
        ''' Fills slots 1 to inCount with new empty polygons, so New cPolygons2D(3) gives Count() =
        ''' 3. With 0 the result matches the empty constructor.
        ''' </summary>
        Public Sub New(inCount As Integer)
            ReDim Polygons(inCount)
            For i As Integer = 1 To inCount
                Polygons(i) = New cPolygon2D
            Next
        End Sub
        ''' <summary>
        ''' Draws only polygons whose Alive flag is set, in index order.
        ''' </summary>
        Public Sub Draw2D(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI) Implements iGraphicEntities2D.Draw2D
            For i As Integer = 1 To Count()
                If Polygons(i).Alive Then
                    Polygons(i).Draw2D(inPaper, inViewer)
                End If
            Next
        End Sub
        Public Sub ScaleToFitInRectangle(inRect As cRectangle2D, inKeepAspect As Boolean) Implements iGraphicEntities2D.ScaleToFitInRectangle
            Exit Sub
        End Sub
        ''' <summary>
        ''' Passes inAxis to each polygon's own FlipAboutAxis, whether the polygon is alive or not.
        ''' </summary>
        Public Sub FlipAboutAxis(inAxis As LorvoLix.Common.FlipAxisTypes, inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutAxis
            For i As Integer = 1 To Count()
                Polygons(i).FlipAboutAxis(inAxis)
            Next
        End Sub
        Public Sub FlipAboutLine(inLine As cLine2D, inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutLine
            For i As Integer = 1 To Count()
                Polygons(i).FlipAboutLine(inLine)
            Next
        End Sub
        ''' <summary>
        ''' Passes the pair unchanged to every polygon. The single-angle overload below feeds this
        ''' form a cosine and a sine.
        ''' </summary>
        Public Sub Rotate(inCx As Double, inCy As Double) Implements iGraphicEntities2D.Rotate
            For i As Integer = 1 To Count()
                Polygons(i).Rotate(inCx, inCy)
            Next
        End Sub
        ''' <summary>
        ''' Divides inAngle by PI180, then computes its cosine and sine once and hands both to every
        ''' polygon, so no polygon recomputes them.
        ''' </summary>
        Public Sub Rotate(inAngle As Double) Implements iGraphicEntities2D.Rotate
            Dim cx As Double = Math.Cos(inAngle / PI180)
            Dim cy As Double = Math.Sin(inAngle / PI180)
            For i As Integer = 1 To Count()
                Polygons(i).Rotate(cx, cy)
            Next
        End Sub
        ''' <summary>
        ''' Translates all polygons, including ones marked not alive.
        ''' </summary>
        Public Sub Move(inDx As Double, inDy As Double) Implements iGraphicEntities2D.Move
            For i As Integer = 1 To Count()
                Polygons(i).Move(inDx, inDy)
            Next
        End Sub
        ''' <summary>
        ''' Scales every polygon by inDx and inDy through its own Scale.
        ''' </summary>
        Public Sub Scale(inDx As Double, inDy As Double) Implements iGraphicEntities2D.Scale
            For i As Integer = 1 To Count()
                Polygons(i).Scale(inDx, inDy)
            Next
        End Sub

        Public Sub WriteToXML(ByRef inFile As Common.cXMLFile, inTabs As Integer) Implements iGraphicEntities2D.WriteToXML
            ' The default name is stored back into XMLTag, so later writes reuse it.
            If XMLTag = "" Then XMLTag = "Polygons2D"
            Dim N As Integer = Count()
            With inFile
                .WriteNodeStart(XMLTag, inTabs)
                ' Count records every slot, alive or not, while only alive polygons get a
                ' Polygon2D node. When fewer nodes arrive than Count announced, ReadFromXML
                ' shrinks the array at the end tag.
                .WriteValueLine("Count", N, inTabs + 1)
                For i As Integer = 1 To N
                    If Polygons(i).Alive Then Polygons(i).WriteToXML(inFile, inTabs + 1)
                Next
                .WriteNodeEnd(XMLTag, inTabs)
            End With
        End Sub
        ''' <summary>
        ''' Reads Polygon2D nodes until inEndTag or "/Polygons2D". Count must come before the
        ''' nodes, because its ReDim drops anything read so far. More nodes than Count grow the
        ''' array 10 slots at a time, and fewer shrink it at the end tag.
        ''' </summary>
        Public Sub ReadFromXML(ByRef inFile As Common.cXMLFile, inEndTag As String) Implements iGraphicEntities2D.ReadFromXML
            ' i counts the Polygon2D nodes read so far and N is the current upper bound of
            ' Polygons; both start at zero.
            Dim i As Integer, N As Integer
            Dim aTag As String
            Do While Not inFile.EOF()
                inFile.ReadNextLine()
                aTag = inFile.TagText
                If aTag = "Count" Then
                    N = inFile.ValInteger
                    ReDim Polygons(N)
                ElseIf aTag = "Polygon2D" Then
                    i = i + 1
                    ' Growth step: with Count 2, a third node raises N to 12, and the end tag
                    ' later trims the array back to 3.
                    If i > N Then
                        N = N + 10
                        ReDim Preserve Polygons(N)
                    End If

                    ' Slots added by ReDim are Nothing. When no Count tag precedes the nodes, a
                    ' slot can still hold an earlier polygon, and that polygon is read into in
                    ' place.
                    If Polygons(i) Is Nothing Then Polygons(i) = New cPolygon2D
                    ' The polygon reads lines up to its own /Polygon2D end tag, so the next loop
                    ' iteration starts after it.
                    Polygons(i).ReadFromXML(inFile, "/Polygon2D")
                ElseIf aTag = inEndTag OrElse aTag = "/Polygons2D" Then
                    ' Trims unused growth slots. If Count was announced but no nodes followed, i =
                    ' 0 leaves an empty collection.
                    If i < N Then
                        ReDim Preserve Polygons(i)
                    End If

                    Exit Do
                End If
            Loop
            Exit Sub
        End Sub

        Public Function ReadFromGraphicFile(inGRF As cGraphicFileReader) As LorvoLix.Common.FunctionResponse Implements iGraphicEntities2D.ReadFromGraphicFile
            Return Nothing
        End Function
        ''' <summary>
        ''' Writes only alive polygons, in index order, through each polygon's own writer.
        ''' </summary>
        Public Function WriteToGraphicFile(inGRF As LorvoLix.Gr2D.cGraphicFileWriter) As LorvoLix.Common.FunctionResponse Implements iGraphicEntities2D.WriteToGraphicFile
            For i As Integer = 1 To Count()
                If Polygons(i).Alive Then Polygons(i).WriteToGraphicFile(inGRF)
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Puts a "|" after each polygon's point list, so two polygons give "A|B|" and an empty
        ''' collection gives an empty string.
        ''' </summary>
        Public ReadOnly Property PointCordList As String
            Get
                Dim ts As String = ""
                For i As Integer = 1 To Count()
                    ts += Polygons(i).Points.PointCordList & "|"
                Next

                Return ts
            End Get
        End Property
#Region "Edit Functions"
        ''' <summary>
        ''' Converts the bounds to a rectangle and then goes through the rectangle overload, so all
        ''' three overloads end in the polygon version.
        ''' </summary>
        Public Sub Clip(ByVal inBounds As sBounds2D, inRetain As LorvoLix.Common.ClipReturnTypes) Implements iGraphicEntities2D.Clip
            Dim aRect As cRectangle2D = inBounds.ToRectangle()
            Me.Clip(aRect, inRetain)
        End Sub
        ''' <summary>
        ''' None and Both leave the collection unchanged. Inside keeps the pieces inside inPg, and
        ''' Outside and InsideInvert the pieces outside it; each piece carries over its DispTag.
        ''' </summary>
        Public Sub Clip(ByVal inPg As cPolygon2D, ByVal inRetain As LorvoLix.Common.ClipReturnTypes) Implements iGraphicEntities2D.Clip
            ' t gathers the surviving pieces, and bnd holds the pieces produced from one source
            ' polygon.
            Dim t As New cPolygons2D
            Dim bnd As New cPolygons2D
            Dim N As Integer = Count()
            Select Case inRetain
                Case LorvoLix.Common.ClipReturnTypes.None
                Case LorvoLix.Common.ClipReturnTypes.Inside
                    For i As Integer = 1 To N
                        ' ClipPolygon returns a collection because one source polygon can yield
                        ' several pieces or none.
                        bnd = inPg.ClipPolygon(Polygons(i))
                        bnd.AssignDispTag(Polygons(i).DispTag)
                        t.Add(bnd)
                    Next
                    ' Replacing the whole array means the result may hold more or fewer polygons
                    ' than before.
                    Polygons = t.Polygons
                Case LorvoLix.Common.ClipReturnTypes.Outside, LorvoLix.Common.ClipReturnTypes.InsideInvert
                    For i As Integer = 1 To N
                        ' Subtract removes inPg's area from the source polygon, again giving zero
                        ' or more pieces.
                        bnd = Polygons(i).Subtract(inPg)
                        bnd.AssignDispTag(Polygons(i).DispTag)
                        t.Add(bnd)
                    Next
                    Polygons = t.Polygons
                Case LorvoLix.Common.ClipReturnTypes.Both
            End Select
        End Sub
        Public Sub Clip(inRect As cRectangle2D, inRetain As LorvoLix.Common.ClipReturnTypes) Implements iGraphicEntities2D.Clip
            ' Builds a polygon from the rectangle's outline and delegates to the polygon overload.
            Dim bnd As New cPolygon2D(inRect)
            Me.Clip(bnd, inRetain)
        End Sub

        ''' <summary>
        ''' Cuts a wide set into narrower vertical strips before merging, so each MergeOneByOneNew
        ''' call works on a smaller, squarer region. Returns True only when every strip and the
        ''' final joining pass merge successfully.
        ''' </summary>
        Public Function MergeByParts(Optional inMaxAspectRatio As Double = 4.0) As Boolean
            Dim aB As New sBounds2D(0)
            ' Bounds are gathered from alive polygons only, starting from a fresh sBounds2D.
            UpdateBounds(aB)
            If aB.IsValid Then
                ' ar is width over height; a set 10 wide and 1 high gives 10.
                Dim ar As Double = aB.Width / aB.Height
                If ar >= inMaxAspectRatio Then
                    Dim pgs() As cPolygons2D
                    ' Strip count: with width 10, height 1 and ratio 4, N = Ceiling(10 / 4) = 3
                    ' strips, each 3.333 wide, so every strip's aspect ratio stays at or below the
                    ' limit.
                    Dim N As Integer = Math.Ceiling(aB.Width / (inMaxAspectRatio * aB.Height))
                    ReDim pgs(N)
                    Dim Rects As New cRectangles2D(N)
                    Dim w As Double = aB.Width / N
                    Dim h As Double = aB.Height
                    Dim x0 As Double = aB.MinX
                    Dim y0 As Double = aB.MinY
                    For i As Integer = 1 To N
                        ' Every strip spans the full height of the bounds, and the strips step
                        ' left to right from MinX.
                        Dim r As New cRectangle2D(x0, y0, w, h)

                        Rects.Items(i) = r
                        x0 += w
                    Next

                    For i As Integer = 1 To N
                        ' Each strip clips the whole set with Inside, so a polygon crossing a
                        ' strip edge is cut into pieces on both sides.
                        pgs(i) = Rects(i).GetClip(Me, LorvoLix.Common.ClipReturnTypes.Inside)
                        ' Each strip's pieces are shifted by minus its X1 and Y1 corner before
                        ' merging; the same offsets are added back below.
                        pgs(i).Move(-Rects(i).X1, -Rects(i).Y1)
                    Next
                    Dim J As Integer = 0
                    ' Stops at the first strip that fails to merge. J then falls short of N and
                    ' the method returns False without replacing Polygons.
                    For i As Integer = 1 To N
                        If pgs(i).MergeOneByOneNew() Then
                            J += 1
                        Else
                            Exit For
                        End If
                    Next
                    If J = N Then
                        Dim pg0 As New cPolygons2D
                        For i As Integer = 1 To N
                            ' Restores each strip's pieces to their original position before
                            ' pooling them.
                            pgs(i).Move(Rects(i).X1, Rects(i).Y1)
                            pg0.Add(pgs(i))
                        Next

                        ' A final merge joins the pieces across strip boundaries, and Polygons is
                        ' replaced only if it succeeds.
                        If pg0.MergeOneByOneNew() Then
                            Polygons = pg0.Polygons
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                ElseIf ar <= 1.0 / inMaxAspectRatio Then

                Else
                    ' A set that is neither too wide nor too tall merges directly.
                    Return MergeOneByOneNew()
                End If
            Else

            End If
        End Function

        Public Function MergeByBounds() As Boolean
            ' Zero or one polygon needs no merging and is left as is.
            If Count() <= 1 Then
                Return True
            End If

            ' The result is built in a fresh collection and swapped in as a whole array.
            Dim temp As New cPolygons2D(0)
            MergePolygonsByBounds(Me, temp)
            Polygons = temp.Polygons
            Return True
        End Function
        ''' <summary>
        ''' Groups polygons whose bounding boxes overlap the first remaining polygon's box and
        ''' merges each group with MergeOneByOne. It then repeats on the results until a pass leaves
        ''' the count unchanged. It works on a duplicate, so inPgs is not modified.
        ''' </summary>
        Private Sub MergePolygonsByBounds(inPgs As cPolygons2D, ByRef outPgs As cPolygons2D)
            Dim t As cPolygons2D = inPgs.Duplicate
            Dim bunch As New cPolygons2D(0)
            Dim N As Integer = t.Count()
            ' Every polygon starts alive, and a polygon is consumed by setting Alive to False once
            ' it joins a group.
            For i As Integer = 1 To N
                t.Polygons(i).Alive = True
            Next

            Dim k As Integer = 0
            Dim tPG As cPolygons2D
            Do
                k += 1
                ' Caps the number of groups formed in one pass at 1000.
                If k > 1000 Then
                    Exit Do
                End If
                tPG = New cPolygons2D(0)
                ' The first alive polygon seeds the group, and this pass adds only polygons whose
                ' boxes overlap the seed's box. A polygon that overlaps only another member waits
                ' for the next recursion.
                For i As Integer = 1 To N
                    If t(i).Alive Then
                        Dim b1 As New sBounds2D(0)
                        t(i).UpdateBounds(b1)
                        tPG.Add(t(i).Duplicate)
                        t.Polygons(i).Alive = False
                        For j As Integer = 1 To N
                            If t(j).Alive And j <> i Then
                                Dim b2 As New sBounds2D(0)
                                t(j).UpdateBounds(b2)
                                If b1.CheckOverlap(b2) Then
                                    tPG.Add(t(j).Duplicate)
                                    t.Polygons(j).Alive = False
                                End If
                            End If
                        Next

                        Exit For
                    End If
                Next

                ' No alive polygon left means every polygon has been grouped.
                If tPG.Count() = 0 Then
                    Exit Do
                ElseIf tPG.Count() = 1 Then
                    bunch.Add(tPG)
                Else
                    ' Groups of two or more are merged in place before joining the pass result.
                    tPG.MergeOneByOne()
                    bunch.Add(tPG)
                End If
            Loop

            Dim cnt As Integer = bunch.Count
            ' Stops when no group merged anything, for example 5 polygons forming 5 groups of one.
            ' Otherwise the merged groups run through again, because merged outlines have larger
            ' boxes that may now overlap.
            If cnt = N Then
                outPgs = bunch
            Else
                MergePolygonsByBounds(bunch, outPgs)
            End If
        End Sub

        ''' <summary>
        ''' Merges all polygons into outlines by cutting each into strips, keeping the strips that
        ''' lie in solid area and tracing closed paths from their edges. Returns False without
        ''' replacing Polygons when the trace yields 3 * Count() paths or more.
        ''' </summary>
        Public Function Merge() As Boolean
            ' Invalid polygons are removed first so that temp(i) below lines up with Polygons(i)
            ' by index.
            RemoveInvalid()
            For i As Integer = 1 To Count()
                Polygons(i).CheckAndFix()
            Next

            ' temp(i) holds the strips of polygon i, cut along the other polygons' edges and Y
            ' levels.
            Dim temp() As cPolygons2D = GetStripMesh()
            Dim p0 As sPoint2D
            Dim n As Integer = 0
            For i As Integer = 1 To Count()
                ' Strips start dead and are revived only when their centroid falls inside their
                ' own source polygon, which drops strips lying outside that outline.
                For j As Integer = 1 To temp(i).Count()
                    temp(i).Polygons(j).Alive = False
                Next
                For j As Integer = 1 To temp(i).Count()
                    p0 = temp(i).Polygons(j).Centroid()
                    If Polygons(i).CheckPointInside(p0) Then
                        temp(i).Polygons(j).Alive = True
                    End If
                Next

            Next

            ' Strips cut from a hole polygon never survive, so holes only take area away.
            For i As Integer = 1 To Count()
                If Polygons(i).IsHole Then
                    For j As Integer = 1 To temp(i).Count()
                        temp(i).Polygons(j).Alive = False
                    Next
                End If
            Next

            ' Any strip whose centroid lies inside some other hole polygon is removed, which
            ' punches the holes out of the solid polygons.
            For i As Integer = 1 To Count()
                If Me.Polygons(i).IsHole Then
                    For j As Integer = 1 To Count()
                        If i <> j Then
                            For k As Integer = 1 To temp(j).Count()
                                p0 = temp(j).Polygons(k).Centroid()
                                If Polygons(i).CheckPointInside(p0) Then
                                    temp(j).Polygons(k).Alive = False
                                End If
                            Next
                        End If
                    Next
                End If
            Next

            ' n totals every strip as an upper bound for the gathered array. Dead strips are
            ' skipped below and the array is trimmed to n afterwards.
            For i As Integer = 1 To Count()
                n += temp(i).Count()
            Next

            Dim outPg As New cPolygons2D(n)
            n = 0
            For i As Integer = 1 To Count()
                For j As Integer = 1 To temp(i).Count()
                    If temp(i).Polygons(j).Alive Then
                        n += 1
                        outPg.Polygons(n) = temp(i).Polygons(j)
                    End If
                Next
            Next
            If n > 0 Then
                ReDim Preserve outPg.Polygons(n)
            Else
                ' With no survivors the array is reset to a single empty slot 0.
                ReDim outPg.Polygons(n)
            End If
            ' Where polygons overlap, each produces strips for the shared area. A later strip
            ' whose centroid is inside an earlier one is dropped, so only one copy is kept.
            For i As Integer = 1 To n
                For j As Integer = i + 1 To n
                    p0 = outPg.Polygons(j).Centroid
                    If outPg.Polygons(i).CheckPointInside(p0) Then
                        outPg.Polygons(j).Alive = False
                    End If
                Next
            Next

            outPg.Purge()
            n = outPg.Count
            ' A strip stays only if its centroid is inside at least one original polygon; this
            ' loop does not skip hole polygons.
            For i As Integer = 1 To n
                outPg.Polygons(i).Alive = False
                For j As Integer = 1 To Count()
                    p0 = outPg.Polygons(i).Centroid()
                    If Polygons(j).CheckPointInside(p0) Then
                        outPg.Polygons(i).Alive = True
                        Exit For
                    End If
                Next

            Next

            outPg.Purge()
            n = outPg.Count()
            ' Slivers whose absolute area is under the point-merge tolerance are discarded.
            For i As Integer = 1 To n
                Dim tA As Double = outPg.Polygons(i).ComputeArea
                If Math.Abs(tA) < App.Tol.PointMerge Then
                    outPg.Polygons(i).Alive = False
                End If
            Next

            outPg.Purge()
            ' Edges are split where they cross and identical copies are removed before closed
            ' paths are traced from them. The lines are kept in TempLins.
            Dim lin As cLines2D = outPg.GetLines
            lin.DevideForSelfIntersections(False)
            lin.RemoveIdenticals()
            TempLins = lin

            ' 3 * Count() is passed as the path limit, so 4 input polygons allow up to 12 paths,
            ' and reaching that count counts as failure.
            outPg.Polygons = lin.GetClosedPathsNov2008(3 * Count).Polygons
            If outPg.Count < 3 * Count() Then
                Polygons = outPg.Polygons
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Merges overlapping solid polygons group by group, then folds each hole into the outlines
        ''' it touches. Finally it marks solids that sit inside other solids as holes. Always
        ''' returns True.
        ''' </summary>
        Public Function MergeOneByOneNew() As Boolean
            RemoveDuplicates()
            RemoveInvalid()
            Dim N As Integer = Count()
            If N <= 1 Then Return True
            ' Sorts by ComputeArea with the largest first.
            SortByArea(False)
            For i As Integer = 1 To N
                Polygons(i).Alive = True
            Next
            ' Drops any solid that a larger alive solid's CheckInside reports. Holes are skipped
            ' in both roles and kept for the hole pass.
            For i As Integer = 1 To N
                If Not Polygons(i).IsHole Then
                    If Polygons(i).Alive Then
                        For j As Integer = 1 To N
                            If i <> j Then
                                If Not Polygons(j).IsHole Then
                                    If Polygons(i).CheckInside(Polygons(j)) Then
                                        Polygons(j).Alive = False
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Next

            ' After Purge, Polygons still holds the holes and the surviving solids, and the hole
            ' pass below reads holes from it by index.
            Purge()
            Dim ii As Integer = 0
            ' pgs starts as the same array as Polygons. MergeConnectedPolygonGroups returns new
            ' arrays that hold solids only.
            Dim pgs() As cPolygon2D = Polygons
            Dim c0 As Integer
            Dim c1 As Integer
            Do
                ' Repeats the merging of intersecting groups until a pass leaves the count
                ' unchanged, at most 11 passes (ii from 0 to 10).
                If ii > 10 Then Exit Do
                c0 = pgs.GetUpperBound(0)
                pgs = MergeConnectedPolygonGroups(pgs)
                c1 = pgs.GetUpperBound(0)
                If c0 = c1 Then Exit Do
                ii += 1
            Loop

            Dim big As New cPolygon2D(0)
            N = pgs.GetUpperBound(0)
            ' isBlend(i) collects the holes touching merged outline i as "0|j|k", where a bare "0"
            ' means none; holes 3 and 5 give "0|3|5".
            Dim isBlend(N) As String
            For i As Integer = 1 To N
                isBlend(i) = "0"
                For j As Integer = 1 To Count()
                    If Polygons(j).IsHole Then
                        Dim OK As Boolean = False
                        ' A hole counts when it lies inside the outline or crosses it.
                        If pgs(i).CheckInside(Polygons(j)) Then
                            OK = True
                        ElseIf pgs(i).CheckIntersection(Polygons(j)) Then
                            OK = True
                        End If

                        If OK Then
                            isBlend(i) += "|" & j.ToString
                        End If
                    End If
                Next
            Next

            ' x1 is the current last slot of pgs, and the merged hole results are appended after
            ' it.
            Dim x1 As Integer = N
            For i As Integer = 1 To N
                pgs(i).Alive = True
                If isBlend(i) <> "0" Then
                    ' For "0|3|5", cs is {"0","3","5"} and L = 2, so the mini-list holds the
                    ' outline plus holes 3 and 5.
                    Dim cs() As String = isBlend(i).Split("|".ToCharArray)
                    Dim L As Integer = cs.GetUpperBound(0)
                    If L > 0 Then
                        Dim minilist As New cPolygons2D(L + 1)
                        minilist.Polygons(1) = pgs(i).Duplicate
                        For j As Integer = 1 To L
                            Dim id As Integer = CInt(cs(j))
                            minilist.Polygons(j + 1) = Polygons(id).Duplicate
                        Next

                        ' Merge removes the hole areas from the outline by the strip method. The
                        ' resulting pieces are appended and the original outline is disabled.
                        minilist.Merge()
                        L = x1 + minilist.Count
                        ReDim Preserve pgs(L)
                        For j As Integer = 1 To minilist.Count()
                            pgs(x1 + j) = minilist(j)
                        Next

                        x1 = L
                        pgs(i).Alive = False
                    End If
                End If
            Next

            ' Gathers the alive outlines, removing repeated and intermediate points and closing
            ' each one.
            Dim outGroup As New cPolygons2D(x1)
            N = 0
            For i As Integer = 1 To x1
                If pgs(i).Alive Then
                    N += 1
                    pgs(i).Points.RemoveDuplicates()
                    pgs(i).RemoveIntermediatePoints()
                    pgs(i).ClosePolygon()
                    outGroup.Polygons(N) = pgs(i)
                End If
            Next

            ReDim Preserve outGroup.Polygons(N)
            ' Sorts smallest first. Whenever CheckInside of solid i against solid j holds, j is
            ' flagged as a hole.
            outGroup.SortByArea(True)
            For i As Integer = 1 To N
                If Not outGroup.Polygons(i).IsHole Then
                    For j As Integer = 1 To N
                        If i <> j Then
                            If Not outGroup.Polygons(j).IsHole Then
                                If outGroup(i).CheckInside(outGroup(j)) Then
                                    outGroup.Polygons(j).IsHole = True
                                End If
                            End If
                        End If
                    Next
                End If
            Next

            Polygons = outGroup.Polygons
            TempLins = outGroup.TempLins
            Return True
        End Function
        ''' <summary>
        ''' Builds one group per alive solid from the seed plus every other solid that intersects
        ''' it. Each group is merged with Merge, and all merged pieces come back in one 1-based
        ''' array. Holes are left out of the result.
        ''' </summary>
        Private Function MergeConnectedPolygonGroups(inPgs() As cPolygon2D) As cPolygon2D()
            Dim N As Integer = inPgs.GetUpperBound(0)
            Dim isBlend(N) As String
            Dim m As Integer = 0
            Dim j As Integer
            For i As Integer = 1 To N
                If Not inPgs(i).IsHole Then
                    If inPgs(i).Alive Then
                        ' isBlend(i) lists the group as indices; seed 2 meeting 5 and 7 gives
                        ' "2|5|7".
                        isBlend(i) = i.ToString
                        m += 1
                        For j = 1 To N
                            If i <> j Then
                                If Not inPgs(j).IsHole Then
                                    If inPgs(j).CheckIntersection(inPgs(i)) Then
                                        isBlend(i) += "|" & j.ToString()
                                        ' Marking members dead stops them from seeding their own
                                        ' group later, but they can still join another seed's
                                        ' group.
                                        inPgs(j).Alive = False
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Next

            Dim out(m) As cPolygons2D
            For i As Integer = 1 To m
                out(i) = New cPolygons2D
            Next

            m = 0
            For i As Integer = 1 To N
                ' Slots that were never seeded hold Nothing, which the VB string comparison treats
                ' as equal to "".
                If isBlend(i) <> "" Then
                    m += 1
                    Dim cs() As String = isBlend(i).Split("|".ToCharArray)
                    Dim L2 As Integer = cs.GetUpperBound(0)
                    ' Starts at 0 because the seed index is the first element.
                    For j = 0 To L2
                        Dim id As Integer = CInt(cs(j))
                        out(m).Add(inPgs(id).Duplicate)
                    Next

                    out(m).Merge()
                End If
            Next

            Dim outG As New cPolygons2D(0)
            For i As Integer = 1 To m
                outG.Add(out(i))
            Next

            Return outG.Polygons
        End Function

        ''' <summary>
        ''' Folds polygons into a running collection one at a time, largest first and solids before
        ''' holes, calling Merge after each addition. Returns False at the first failed Merge
        ''' without replacing Polygons. A set of one or none returns True unchanged.
        ''' </summary>
        Public Function MergeOneByOne() As Boolean
            Dim N As Integer = Count()
            If N > 1 Then
                SortByArea(False)
                Dim outG As New cPolygons2D(1)
                ' The largest polygon seeds the result whether or not it is a hole, which is why
                ' the loops below start at 2.
                outG(1) = Polygons(1).Duplicate
                For i As Integer = 2 To N
                    Dim qt As Integer = outG.Count
                    Common.xApp.UpdateStatus("Merging Polygon " & i & " of " & N & " with " & qt, LorvoLix.Common.StatusLevelTypes.Warning)
                    If Not Polygons(i).IsHole Then
                        outG.Add(Polygons(i).Duplicate)
                        If Not outG.Merge() Then
                            Return False
                        End If
                    End If
                Next

                ' Holes are added only after every solid is in place, so each hole is merged
                ' against complete outlines.
                For i As Integer = 2 To N
                    Common.xApp.UpdateStatus("Merging Opening " & i & " of " & N, LorvoLix.Common.StatusLevelTypes.Warning)
                    If Polygons(i).IsHole Then
                        outG.Add(Polygons(i).Duplicate)
                        If Not outG.Merge Then
                            Return False
                        End If
                    End If
                Next

                ' Cleans the results by removing repeated and intermediate points and closing each
                ' outline.
                For i As Integer = 1 To outG.Count
                    outG.Polygons(i).Points.RemoveDuplicates()
                    outG.Polygons(i).RemoveIntermediatePoints()
                    outG.Polygons(i).ClosePolygon()
                Next

                Polygons = outG.Polygons
                TempLins = outG.TempLins
            End If
            Return True
        End Function
        ''' <summary>
        ''' Fixes each polygon, then repeatedly joins the first pair with overlapping bounding
        ''' boxes, and finally purges the consumed originals.
        ''' </summary>
        Public Sub Combine()
            Dim n As Integer = 0
            For i As Integer = 1 To Count()
                Polygons(i).CheckAndFix()
            Next

            CombineAlivePolygongs(0)
            Purge()

        End Sub
        ''' <summary>
        ''' Finds the first alive pair (i, j) with overlapping bounds and appends the result of
        ''' Polygons(i).Add on a copy of j. It marks both originals dead, then calls itself again.
        ''' outCount is shared ByRef and counts the calls; past 100 it stops even if pairs remain.
        ''' </summary>
        Private Function CombineAlivePolygongs(ByRef outCount As Integer) As Boolean
            Dim N As Integer = Count()
            Dim cMerged As Boolean = False
            For i As Integer = 1 To N
                If Polygons(i).Alive Then
                    Dim b1 As sBounds2D = Polygons(i).GetBounds
                    ' Only j > i is checked, so each pair is tested once per pass.
                    For j As Integer = i + 1 To N
                        If Polygons(j).Alive Then
                            Dim oK As Boolean = b1.CheckOverlap(Polygons(j).GetBounds)
                            If oK Then
                                ' The combined result is appended beyond N, so it is only
                                ' considered on the next recursive call.
                                Me.Add(Polygons(i).Add(Polygons(j).Duplicate()))
                                Polygons(j).Alive = False
                                cMerged = True
                                Exit For
                            End If
                        End If
                    Next
                End If

                If cMerged Then
                    Polygons(i).Alive = False
                    Exit For
                End If
            Next

            outCount += 1
            If outCount > 100 Then
                Return True
            ElseIf cMerged Then
                CombineAlivePolygongs(outCount)
            Else
                Return True
            End If
        End Function
        ''' <summary>
        ''' Returns an array whose slot i holds the strips of polygon i. A single polygon is cut at
        ''' inStripHeight. With several, each copy is cut along the other polygons' edges that fall
        ''' inside it and at every distinct Y of their vertices.
        ''' </summary>
        Public Function GetStripMesh(Optional inStripHeight As Double = Double.MaxValue) As cPolygons2D()
            Dim aCopy As New cPolygon2D(0)
            Dim others As New cPolygons2D
            Dim lin As New cLines2D
            Dim lins As New cLines2D
            Dim out(0) As cPolygons2D
            Dim N As Integer = Count()
            ReDim out(N)
            Dim k As Integer = 0
            Dim M As New cPolygons2D(0)
            ' An empty set returns an array with only slot 0.
            If N = 0 Then Return out
            If N = 1 Then
                out(1) = Polygons(1).GetStripMesh(inStripHeight)
            Else
                ' others is reused for every i and refilled with copies of all polygons except i.
                ReDim others.Polygons(N - 1)
                For i As Integer = 1 To N
                    aCopy = Polygons(i).Duplicate
                    k = 0
                    For j As Integer = 1 To N
                        If i <> j Then
                            k += 1
                            others(k) = Polygons(j).Duplicate
                        End If
                    Next

                    lins = others.GetLines()
                    lin = aCopy.GetLinesInside(lins)
                    Dim levs() As Double = others.GetUniqueOrdinates("Y", True)
                    out(i) = aCopy.GetStripMesh(lin, levs)
                Next
            End If
            ' Each strip inherits its source polygon's tags, IDs, order, drawing properties, hole
            ' flag, parent and level, and is set alive and closed. The centroid filters in Merge
            ' and GetNetStripMesh then work through Alive.
            For i As Integer = 1 To N
                For j As Integer = 1 To out(i).Count()
                    Dim temp As cPolygon2D = out(i).Polygons(j)
                    temp.Tag = Polygons(i).Tag
                    temp.IDName = Polygons(i).IDName
                    temp.TopOrder = Polygons(i).TopOrder
                    temp.DrawProps = Polygons(i).DrawProps
                    temp.IsHole = Polygons(i).IsHole
                    temp.ParentID = Polygons(i).ParentID
                    temp.LevelZ = Polygons(i).LevelZ
                    temp.Alive = True
                    temp.ClosePolygon()
                    temp = Nothing
                Next
            Next

            Return out
        End Function
        ''' <summary>
        ''' Applies the same strip filters as the first stages of Merge but returns the filtered
        ''' strips as a new collection instead of tracing outlines. Here, Polygons is only changed
        ''' by CheckAndFix.
        ''' </summary>
        Public Function GetNetStripMesh() As cPolygons2D
            For i As Integer = 1 To Count()
                Polygons(i).CheckAndFix()
            Next

            Dim temp() As cPolygons2D = GetStripMesh()
            Dim p0 As sPoint2D
            Dim n As Integer = 0
            For i As Integer = 1 To Count()
                For j As Integer = 1 To temp(i).Count()
                    temp(i).Polygons(j).Alive = False
                Next
                For j As Integer = 1 To temp(i).Count()
                    p0 = temp(i).Polygons(j).Centroid()
                    If Polygons(i).CheckPointInside(p0) Then
                        temp(i).Polygons(j).Alive = True
                    End If
                Next

            Next

            For i As Integer = 1 To Count()
                If Polygons(i).IsHole Then
                    For j As Integer = 1 To temp(i).Count()
                        temp(i).Polygons(j).Alive = False
                    Next
                End If
            Next

            For i As Integer = 1 To Count()
                If Me.Polygons(i).IsHole Then
                    For j As Integer = 1 To Count()
                        If i <> j Then
                            For k As Integer = 1 To temp(j).Count()
                                p0 = temp(j).Polygons(k).Centroid()
                                If Polygons(i).CheckPointInside(p0) Then
                                    temp(j).Polygons(k).Alive = False
                                End If
                            Next
                        End If
                    Next
                End If
            Next

            For i As Integer = 1 To Count()
                n += temp(i).Count()
            Next

            Dim outPg As New cPolygons2D(n)
            n = 0
            For i As Integer = 1 To Count()
                For j As Integer = 1 To temp(i).Count()
                    If temp(i).Polygons(j).Alive Then
                        n += 1
                        outPg.Polygons(n) = temp(i).Polygons(j)
                    End If
                Next
            Next
            If n > 0 Then
                ReDim Preserve outPg.Polygons(n)
            Else
                ReDim outPg.Polygons(n)
            End If
            For i As Integer = 1 To n
                For j As Integer = i + 1 To n
                    p0 = outPg.Polygons(j).Centroid
                    If outPg.Polygons(i).CheckPointInside(p0) Then
                        outPg.Polygons(j).Alive = False
                    End If
                Next
            Next

            outPg.Purge()
            n = outPg.Count
            For i As Integer = 1 To n
                outPg.Polygons(i).Alive = False
                For j As Integer = 1 To Count()
                    p0 = outPg.Polygons(i).Centroid()
                    If Polygons(j).CheckPointInside(p0) Then
                        outPg.Polygons(i).Alive = True
                        Exit For
                    End If
                Next

            Next

            outPg.Purge()
            n = outPg.Count()
            For i As Integer = 1 To n
                Dim tA As Double = outPg.Polygons(i).ComputeArea
                If Math.Abs(tA) < App.Tol.PointMerge Then
                    outPg.Polygons(i).Alive = False
                End If
            Next

            outPg.Purge()
            Return outPg
        End Function
        ''' <summary>
        ''' Joins pairs of stacked four-sided strips whose shared horizontal edge matches within
        ''' inXTol: polygon i is stretched over polygon j and j is purged. Only non-QuadTriangle
        ''' polygons take part, with points 1 and 4 on one Y and points 2 and 3 on another. Their
        ''' two horizontal edges must also differ in length by more than inXTol / 10.
        ''' </summary>
        Public Function CombineStripMeshMatchingOnX(inXTol As Double, Optional MatchLevel As Boolean = True) As LorvoLix.Common.FunctionResponse
            Dim N As Integer = Count()
            Dim areaHold As Double
            ' Polygons with near-zero area are disabled up front and never join.
            For i As Integer = 1 To N
                Polygons(i).Alive = True
                areaHold = Polygons(i).ComputeArea()
                If Math.Abs(areaHold) <= App.Tol.PointMerge Then
                    Polygons(i).Alive = False
                End If
            Next
            Dim levOK As Boolean
            Dim dx0 As Double
            Dim dx1 As Double
            For i As Integer = 1 To N
                If Polygons(i).Alive And Polygons(i).ShapeType <> LorvoLix.Common.BasicShapeTypes.QuadTriangle Then
                    If IsEqual(Polygons(i).Points(1).Y, Polygons(i).Points(4).Y) And IsEqual(Polygons(i).Points(2).Y, Polygons(i).Points(3).Y) Then
                        dx0 = Math.Abs(Polygons(i).Points(4).X - Polygons(i).Points(1).X)
                        dx1 = Math.Abs(Polygons(i).Points(3).X - Polygons(i).Points(2).X)
                        If Math.Abs(dx0 - dx1) > inXTol / 10 Then
                            For j As Integer = 1 To N
                                If j <> i And Polygons(j).Alive And Polygons(j).ShapeType <> LorvoLix.Common.BasicShapeTypes.QuadTriangle Then
                                    ' And binds tighter than Or, so this reads (MatchLevel And
                                    ' equal levels) Or Not MatchLevel: levels must match only when
                                    ' MatchLevel is True.
                                    levOK = MatchLevel And IsEqual(Polygons(i).LevelZ, Polygons(j).LevelZ) Or Not MatchLevel
                                    If levOK Then
                                        If IsEqual(Polygons(j).Points(1).Y, Polygons(j).Points(4).Y) And IsEqual(Polygons(j).Points(2).Y, Polygons(j).Points(3).Y) Then
                                            dx0 = Math.Abs(Polygons(j).Points(4).X - Polygons(j).Points(1).X)
                                            dx1 = Math.Abs(Polygons(j).Points(3).X - Polygons(j).Points(2).X)
                                            If Math.Abs(dx0 - dx1) > inXTol / 10 Then
                                                ' Case 1: i's 2-3 edge sits on j's 1-4 edge, with
                                                ' both ends within inXTol in X. The widths of i's
                                                ' two edges and j's far edge must also agree within
                                                ' inXTol. With inXTol 0.1, widths 2.00, 2.05 and
                                                ' 2.08 pass, and i takes j's points 2 and 3.
                                                If IsEqual(Polygons(i).Points(2).Y, Polygons(j).Points(1).Y) AndAlso IsEqual(Polygons(i).Points(3).Y, Polygons(j).Points(4).Y) Then
                                                    Dim k1 As Double = Math.Abs(Polygons(i).Points(2).X - Polygons(j).Points(1).X)
                                                    Dim k2 As Double = Math.Abs(Polygons(i).Points(3).X - Polygons(j).Points(4).X)
                                                    If k1 <= inXTol And k2 <= inXTol Then
                                                        Dim m1 As Double = Math.Abs(Polygons(j).Points(2).X - Polygons(j).Points(3).X)
                                                        Dim m2 As Double = Math.Abs(Polygons(i).Points(2).X - Polygons(i).Points(3).X)
                                                        Dim m0 As Double = Math.Abs(Polygons(i).Points(1).X - Polygons(i).Points(4).X)
                                                        If Math.Abs(m2 - m0) <= inXTol And Math.Abs(m2 - m1) <= inXTol Then
                                                            Polygons(i).Points(2) = Polygons(j).Points(2)
                                                            Polygons(i).Points(3) = Polygons(j).Points(3)
                                                            Polygons(j).Alive = False
                                                        End If
                                                    End If
                                                End If
                                                ' Case 2: i's 1-4 edge sits on j's 2-3 edge. i takes
                                                ' j's points 1 and 4, and a fifth closing point is
                                                ' kept equal to point 1.
                                                If IsEqual(Polygons(i).Points(1).Y, Polygons(j).Points(2).Y) AndAlso IsEqual(Polygons(i).Points(4).Y, Polygons(j).Points(3).Y) Then
                                                    Dim k1 As Double = Math.Abs(Polygons(i).Points(1).X - Polygons(j).Points(2).X)
                                                    Dim k2 As Double = Math.Abs(Polygons(i).Points(4).X - Polygons(j).Points(3).X)
                                                    If k1 <= inXTol And k2 <= inXTol Then
                                                        Dim m1 As Double = Math.Abs(Polygons(i).Points(2).X - Polygons(i).Points(3).X)
                                                        Dim m2 As Double = Math.Abs(Polygons(i).Points(1).X - Polygons(i).Points(4).X)
                                                        Dim m0 As Double = Math.Abs(Polygons(j).Points(1).X - Polygons(j).Points(4).X)
                                                        If Math.Abs(m2 - m0) <= inXTol And Math.Abs(m2 - m1) <= inXTol Then
                                                            Polygons(i).Points(1) = Polygons(j).Points(1)
                                                            Polygons(i).Points(4) = Polygons(j).Points(4)
                                                            If Polygons(i).Points.Count() = 5 Then Polygons(i).Points(5) = Polygons(j).Points(1)
                                                            Polygons(j).Alive = False
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            Next
            Purge()

        End Function

        ''' <summary>
        ''' Splits inLins at every crossing with this set's edges, so each piece lies wholly inside
        ''' or outside. It then drops each piece whose midpoint lies inside any polygon. inLins
        ''' itself is modified and returned.
        ''' </summary>
        Public Function GetLinesOutside(inLins As cLines2D) As cLines2D
            Dim lin0 As cLines2D
            Dim p0 As New sPoint2D
            lin0 = GetLines()

            inLins.DevideForLineIntersections(lin0, False)
            For i As Integer = 1 To inLins.Count()
                For j As Integer = 1 To Count()
                    p0 = inLins(i).GetMidPoint
                    If Polygons(j).CheckPointInside(p0) Then
                        inLins.Lines(i).Alive = False
                        Exit For
                    End If
                Next
            Next

            inLins.Purge()
            Return inLins
        End Function
        ''' <summary>
        ''' Uses the same split as GetLinesOutside but keeps only the pieces whose midpoint is
        ''' inside some polygon; inLins is modified and returned.
        ''' </summary>
        Public Function GetLinesInside(inLins As cLines2D) As cLines2D
            Dim lin0 As cLines2D
            Dim p0 As New sPoint2D
            lin0 = GetLines()

            inLins.DevideForLineIntersections(lin0, False)
            For i As Integer = 1 To inLins.Count()
                inLins.Lines(i).Alive = False
            Next

            For i As Integer = 1 To inLins.Count()
                For j As Integer = 1 To Count()
                    p0 = inLins(i).GetMidPoint
                    If Polygons(j).CheckPointInside(p0) Then
                        inLins.Lines(i).Alive = True
                        Exit For
                    End If
                Next
            Next

            inLins.Purge()
            Return inLins
        End Function
        ''' <summary>
        ''' Flags a line as Hidden when a solid polygon contains the line's midpoint and its LevelZ
        ''' exceeds the line's by more than 10 times the point-merge tolerance. Splitting first
        ''' makes each piece lie wholly inside or outside; pass False when inLines is already split.
        ''' Lines are flagged, never removed.
        ''' </summary>
        Public Function MarkHiddenLines(inLines As cLines2D, Optional inSplitLines As Boolean = True) As cLines2D
            Dim N As Integer = Count()
            Dim KL As Integer = inLines.Count()
            Dim p0 As sPoint2D
            If inSplitLines Then
                Dim lns As cLines2D = GetLines()
                inLines.DevideForLineIntersections(lns, False)
            End If
            KL = inLines.Count()
            N = Count()
            For k As Integer = 1 To KL
                For i As Integer = 1 To N
                    If Not Polygons(i).IsHole Then
                        If Polygons(i).LevelZ - inLines(k).LevelZ > App.Tol.PointMerge * 10.0 Then
                            p0 = inLines(k).GetMidPoint
                            If Polygons(i).CheckPointInside(p0) Then
                                inLines.Lines(k).Hidden = True
                            End If
                        End If

                    End If
                Next
            Next

            Return inLines
        End Function
        ''' <summary>
        ''' Groups copies of the polygons by LevelZ, treating levels that IsEqual accepts as the
        ''' same. Groups run from the highest level to the lowest, and each group's Tag is its level
        ''' as text. Levels 3, 0, 3 give group 1 (level 3, two polygons) and group 2 (level 0).
        ''' </summary>
        Public Function SeperateByZOffset() As cPolygons2D()
            Dim N As Integer = Count()
            Dim outLevs(0) As Double
            Dim outPgs(0) As cPolygons2D
            Dim found As Boolean
            Dim lev As Double
            Dim I0 As Integer
            If N > 0 Then
                For i As Integer = 1 To N
                    found = False
                    lev = Polygons(i).LevelZ
                    For j As Integer = 1 To I0
                        If IsEqual(lev, outLevs(j)) Then
                            found = True
                            Exit For
                        End If
                    Next

                    If Not found Then
                        I0 += 1
                        ReDim Preserve outLevs(I0)
                        outLevs(I0) = lev
                    End If
                Next

                ' Sorts slots 1 to I0 only, keeping the unused slot 0 out of the order.
                Array.Sort(outLevs, 1, I0)
                Array.Reverse(outLevs, 1, I0)
                ReDim outPgs(I0)
                For i As Integer = 1 To I0
                    outPgs(i) = New cPolygons2D
                    outPgs(i).Tag = outLevs(i).ToString
                    For j As Integer = 1 To N
                        If IsEqual(outLevs(i), Polygons(j).LevelZ) Then
                            outPgs(i).Add(Polygons(j).Duplicate)
                        End If
                    Next
                Next

            End If
            Return outPgs
        End Function
        ''' <summary>
        ''' Returns a copy of the polygon with the largest absolute area, or Nothing when the set is
        ''' empty. Ties keep the first, and if every area is zero polygon 1 is returned.
        ''' </summary>
        Public Function GetLargestAreaPolygon() As cPolygon2D
            Dim N As Integer = Count()
            Dim id As Integer = 1
            Dim Max As Double
            Dim at As Double
            For i As Integer = 1 To N
                at = Polygons(i).ComputeArea()
                at = Math.Abs(at)
                If at > Max Then
                    Max = at
                    id = i
                End If
            Next
            If id > 0 AndAlso id <= N Then
                Return Polygons(id).Duplicate
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' Copies the alive polygons into a new array, keeping their order. If none are alive, or
        ''' the set is empty, the result has only slot 0.
        ''' </summary>
        Public Sub Purge()
            Dim p1(0) As cPolygon2D
            Dim N As Integer = Count()
            If N > 0 Then
                ReDim p1(Count())
                Dim k As Integer
                For i As Integer = 1 To Count()
                    If Polygons(i).Alive Then
                        k += 1
                        p1(k) = Polygons(i)
                    End If
                Next
                If k > 0 Then
                    ReDim Preserve p1(k)
                Else
                    ReDim p1(0)
                End If
            End If
            Polygons = p1
        End Sub


#End Region
        Public Sub SetDrawProperties(inDP As sDrawProperties)
            For i As Integer = 1 To Count()
                Polygons(i).DrawProperties = inDP
            Next
        End Sub
        ''' <summary>
        ''' The interface's Count maps to Count().
        ''' </summary>
        Public Function Count1() As Integer Implements iGraphicEntities2D.Count
            Return Count()
        End Function

        Public Function Item(Index As Integer) As iGraphicEntity2D Implements iGraphicEntities2D.Item
            Return Me(Index)
        End Function
        Public Sub SetItemDrawProperties(Index As Integer, inProps As sDrawProperties) Implements iGraphicEntities2D.SetItemDrawProperties
            Polygons(Index).DrawProps = inProps
        End Sub
        ''' <summary>
        ''' For each alive pair i &lt; j that CompareTo reports as PartailMatch, the earlier polygon
        ''' is marked dead, so of a chain of matching polygons the last survives. The returned
        ''' FunctionResponse is new and unfilled here.
        ''' </summary>
        Public Function RemoveDuplicates() As Common.FunctionResponse Implements iGraphicEntities2D.RemoveDuplicates
            Dim aOut As New LorvoLix.Common.FunctionResponse
            Dim i As Integer
            Dim j As Integer
            Dim N As Integer = Count()
            Dim compRes As Common.ObjectCompareResults
            For i = 1 To N
                Polygons(i).Alive = True
            Next

            For i = 1 To N
                If Polygons(i).Alive Then
                    For j = i + 1 To N
                        If Polygons(j).Alive Then
                            compRes = Polygons(i).CompareTo(Polygons(j))
                            If compRes = LorvoLix.Common.ObjectCompareResults.PartailMatch Then
                                Polygons(i).Alive = False
                            End If
                        End If
                    Next
                End If
            Next

            Purge()
            Return aOut
        End Function
        ''' <summary>
        ''' Marks polygons that fail IsValid as dead and purges only when at least one was found.
        ''' </summary>
        Public Function RemoveInvalid() As Common.FunctionResponse
            Dim aOut As New LorvoLix.Common.FunctionResponse
            Dim i As Integer
            Dim j As Integer = 0
            Dim N As Integer = Count()
            For i = 1 To N
                Polygons(i).Alive = True
            Next

            For i = 1 To N
                If Not Polygons(i).IsValid() Then
                    Polygons(i).Alive = False
                    j += 1
                End If

            Next

            If j > 0 Then Purge()
            Return aOut
        End Function
        Public Sub SetItemTextProperties(Index As Integer, inProps As sTextProperties) Implements iGraphicEntities2D.SetItemTextProperties

        End Sub

        ''' <summary>
        ''' Sets the same DisplayTag on every polygon, alive or not.
        ''' </summary>
        Public Sub AssignDispTag(inTag As String) Implements iGraphicEntities2D.AssignDispTag
            Dim N As Integer = Count()
            For i As Integer = 1 To N
                Polygons(i).DisplayTag = inTag
            Next
        End Sub
        Public Sub SetItem(Index As Integer, inVal As iGraphicEntity2D) Implements iGraphicEntities2D.SetItem
            Me(Index) = inVal
        End Sub
        Public Sub CopyCurrentToPrevious(inDx As Double, inDy As Double) Implements iGraphicEntities2D.CopyCurrentToPrevious

        End Sub
        Public Sub SetItemArrowProperties(Index As Integer, inAr1 As sArrowHead, inAr2 As sArrowHead) Implements iGraphicEntities2D.SetItemArrowProperties

        End Sub
        ''' <summary>
        ''' Sums each polygon's ComputeArea as returned, so any sign those values carry is kept
        ''' rather than made absolute.
        ''' </summary>
        Public Function ComputeArea() As Double
            Dim N As Integer = Count()
            Dim a As Double = 0.0
            For i As Integer = 1 To N
                a += Polygons(i).ComputeArea()
            Next
            Return a
        End Function

        ''' <summary>
        ''' Resets to the empty state of the default constructor.
        ''' </summary>
        Public Sub Clear() Implements iGraphicEntities2D.Clear
            ReDim Polygons(0)
        End Sub
        ''' <summary>
        ''' Returns the upper bound of the 1-based array, so slot 0 is not counted; Nothing counts
        ''' as 0.
        ''' </summary>
        Public Function Count() As Integer
            If Polygons IsNot Nothing Then
                Return Polygons.GetUpperBound(0)
            Else
                Return 0
            End If
        End Function
        ''' <summary>
        ''' Deep-copies each polygon and copies Tag, IDName and XMLTag. TempLins is not copied.
        ''' </summary>
        Public Function Duplicate() As cPolygons2D
            Dim N As Integer = Count()
            Dim out As New cPolygons2D(N)
            For i As Integer = 1 To N
                out.Polygons(i) = Me.Polygons(i).Duplicate
            Next
            out.Tag = Tag
            out.IDName = IDName
            out.XMLTag = XMLTag
            Return out
        End Function
        ''' <summary>
        ''' Out-of-range indexes, including 0, read as Nothing, and writes to them are ignored.
        ''' </summary>
        Default Public Property Polygon(ByVal Index As Integer) As cPolygon2D
            Get
                If Index > 0 And Index <= Count() Then
                    Return Polygons(Index)
                End If

                Return Nothing
            End Get
            Set(ByVal value As cPolygon2D)
                If Index > 0 And Index <= Count() Then
                    Polygons(Index) = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Grows the array by one slot and stores inPg itself, not a copy.
        ''' </summary>
        Public Sub Add(ByVal inPg As cPolygon2D)
            Dim N As Integer = Count() + 1
            ReDim Preserve Polygons(N)
            Polygons(N) = inPg
        End Sub
        ''' <summary>
        ''' Appends the polygons of inPgs by reference after the current last slot.
        ''' </summary>
        Public Sub Add(ByVal inPgs As cPolygons2D)
            Dim N As Integer = inPgs.Count()
            Dim I0 As Integer = Count()
            ReDim Preserve Polygons(I0 + N)
            For i As Integer = 1 To N
                Polygons(I0 + i) = inPgs(i)
            Next
        End Sub
        ''' <summary>
        ''' Inserts at inIndex and shifts later polygons up one: inserting at 2 into three polygons
        ''' moves 3 to 4 and 2 to 3. An index of Count() + 1 appends.
        ''' </summary>
        Public Sub Add(ByVal inPg As cPolygon2D, ByVal inIndex As Integer)
            Dim N As Integer = Count() + 1
            Dim temp As Integer = -1
            ReDim Preserve Polygons(N)
            If inIndex < N Then
                For i As Integer = N To inIndex Step -1
                    Polygons(i) = Polygons(i - 1)
                Next
            End If
            Polygons(inIndex) = inPg
        End Sub
        Public Sub SetDrawProps(inProps As sDrawProperties)
            For i As Integer = 1 To Count()
                Polygons(i).DrawProps = inProps
            Next
        End Sub
        ''' <summary>
        ''' Widens inBound using alive polygons only.
        ''' </summary>
        Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntities2D.UpdateBounds
            For i As Integer = 1 To Count()
                If Polygons(i).Alive Then Polygons(i).UpdateBounds(inBound)
            Next
        End Sub
        ''' <summary>
        ''' Sorts by signed ComputeArea, using Array.Sort over slots 1 to N with the ids carried
        ''' along. Areas 5, 2, 9 give order 2, 1, 3 ascending and 3, 1, 2 descending.
        ''' </summary>
        Public Sub SortByArea(Optional isAssending As Boolean = True)
            Dim N As Integer = Count()
            Dim areas(N) As Double
            Dim ids(N) As Integer
            Dim temp(N) As cPolygon2D
            For i As Integer = 1 To N
                areas(i) = Polygons(i).ComputeArea()
                ids(i) = i
            Next

            Array.Sort(areas, ids, 1, N)
            If isAssending Then
                For i As Integer = 1 To N
                    temp(i) = Polygons(ids(i))
                Next
            Else
                For i As Integer = 1 To N
                    temp(N - i + 1) = Polygons(ids(i))
                Next
            End If

            Polygons = temp
        End Sub

        ''' <summary>
        ''' Gathers every polygon's edge lines into one collection presized to the total point
        ''' count. If a polygon yields more lines than points, the collection grows 10 slots past
        ''' need, and it is trimmed to the exact count at the end.
        ''' </summary>
        Public Function GetLines() As cLines2D
            Dim N As Integer = Count()
            Dim M As Integer
            For i As Integer = 1 To N
                M += Polygons(i).Points.Count
            Next

            Dim out As New cLines2D(M)
            M = 0
            Dim temp As cLines2D
            For i As Integer = 1 To N
                temp = Polygons(i).GetLines()
                For j As Integer = 1 To temp.Count()
                    M += 1
                    If M > out.Count() Then
                        ReDim Preserve out.Lines(M + 10)
                    End If

                    out.Lines(M) = temp(j)
                Next
            Next

            ReDim Preserve out.Lines(M)
            Return out
        End Function
        ''' <summary>
        ''' Concatenates each polygon's unique X or Y values, merged within the point-merge
        ''' tolerance. The combined list is then sorted and de-duplicated when it has more than one
        ''' value.
        ''' </summary>
        Public Function GetUniqueOrdinates(Optional inOrdinate As String = "X", Optional isSort As Boolean = True) As Double()
            Dim N As Integer
            Dim outAll(0) As Double
            Dim temp(0) As Double
            N = Count()
            For i As Integer = 1 To N
                temp = Polygons(i).Points.GetUniqueOrdinates(App.Tol.PointMerge, inOrdinate, isSort)
                outAll = Common.xApp.AddArrays(outAll, temp)
            Next

            N = outAll.GetUpperBound(0)
            If N > 1 Then
                Array.Sort(outAll, 1, N)
                outAll = Common.xApp.RemoveDuplicatesFromArray(outAll, True)
            End If

            Return outAll
        End Function
        ''' <summary>
        ''' Gathers the points of every polygon and then removes repeated ones.
        ''' </summary>
        Public Function GetUniquePoints() As cPoints2D
            Dim out As New cPoints2D
            out = GetPoints()
            out.RemoveDuplicates()
            Return out
        End Function
        Public Function GetPoints() As cPoints2D
            Dim out As New cPoints2D
            Dim N As Integer = Count()
            For i As Integer = 1 To N
                out.Add(Polygons(i).Points)
            Next

            Return out
        End Function
        ''' <summary>
        ''' Splits each polygon with four or more points into triangles (1,2,3) and (1,3,4).
        ''' Polygons with fewer points are skipped and points past the fourth are ignored. Room for
        ''' 10 triangles per polygon is reserved, then trimmed.
        ''' </summary>
        Public Function GetTrianglesFromQuadMesh() As cPolygons2D
            Dim n As Integer
            Dim nT As Integer = Count() * 10
            Dim out As New cPolygons2D(nT)
            For i As Integer = 1 To Count()
                Dim N0 As Integer = Polygons(i).Points.Count
                If N0 >= 4 Then
                    n += 2
                    out.Polygons(n - 1) = New cPolygon2D(Polygons(i).Points(1), Polygons(i).Points(2), Polygons(i).Points(3))
                    out.Polygons(n) = New cPolygon2D(Polygons(i).Points(1), Polygons(i).Points(3), Polygons(i).Points(4))
                End If
            Next

            ReDim Preserve out.Polygons(n)
            Return out
        End Function
    End Class
End Namespace
