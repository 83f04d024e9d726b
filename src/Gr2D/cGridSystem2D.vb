' Builds, transforms, draws and persists a 2D grid system made of grid lines, dimension lines and
' additional lines. GenerateLinesForGridLines is the central step: it turns each grid line's Cord
' into local geometry, applies the origin's rotation and translation, and fills CLLocal, CLGlobal
' and CLine. In orthogonal mode it also builds dimension chains; in cylindrical mode it builds arc
' chords as additional lines. Grid lines must be set before generating, and drawing, bounds,
' GetLines and the intersection queries all read the lines that generation last wrote. XML reading
' and writing round-trip the settings, origin, margins and all three collections, while the binary
' stream records only a class version.
Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.LorvoLix.Common.xApp
Imports ZENLELIX.ZENLELIXCommon

Namespace Gr2D

    <cClassIDAttribute("c3eb65fc-e0ac-47d0-88a7-4851c74497fb")> _
    Partial Public Class cGridSystem2D
        Implements iGraphicEntity2D, IFileIO, IComparable

#Region "Variables"

        Public IDName As String
        Public DispTag As String
        Public XMLTag As String

        ''' <summary>
        ''' When True, orthogonal generation widens one margin according to where most bubbles sit,
        ''' and that same test decides which side the dimension chains go on.
        ''' </summary>
        Public AddDimMargin As Boolean
        ''' <summary>
        ''' When True, orthogonal generation builds one dimension per neighbouring pair of primary
        ''' lines, plus an overall dimension when a direction has three or more lines.
        ''' </summary>
        Public AddDimesions As Boolean

        ''' <summary>
        ''' Selects the generator that GenerateLinesForGridLines runs. In the shown code it is set
        ''' by ReadFromXML from the SysType value.
        ''' </summary>
        Private myType As GridSystemTypes
        ''' <summary>
        ''' Grid lines. Each one carries Cord, Direction, GridType and BubbleLoc, plus the CLLocal,
        ''' CLGlobal and CLine geometry that the generators write.
        ''' </summary>
        Private myGLs As cGridLines2D
        ''' <summary>
        ''' Dimension lines. Orthogonal generation replaces this collection every time it runs, and
        ''' SetDimLines can also replace it.
        ''' </summary>
        Private myDLs As cDimLines2D
        ''' <summary>
        ''' Additional lines. Cylindrical generation replaces this collection with chord segments
        ''' every time it runs.
        ''' </summary>
        Private myLins As cLines2D
        ''' <summary>
        ''' Cached bounds. UpdateBounds writes this field and GetBounds returns it.
        ''' </summary>
        Private myBounds As sBounds2D

        ''' <summary>
        ''' When Absolute is True, the values are added as fixed offsets. Otherwise they act as
        ''' fractions of the span. Used by cylindrical generation and UpdateLocalModelBounds.
        ''' </summary>
        Private myMargins As sMargins2D

        ''' <summary>
        ''' Backs the DisplayTag property. It is separate from the public DispTag field.
        ''' </summary>
        Private myDispTag As String
        ''' <summary>
        ''' Rot.Z is applied negated as a rotation and Point as a translation. Scale is used only by
        ''' orthogonal generation.
        ''' </summary>
        Private myOrigin As sOriginPoint

        Private myDrawProps As sDrawProperties
        Private myTextProps As sTextProperties
        ''' <summary>
        ''' GenerateLinesForGridLines replaces a value of 1 with 96 before using it. UpdateBounds
        ''' divides fallback bounds by this value unless it is 0.
        ''' </summary>
        Private myScaleFact As Double

#End Region

#Region "New Methods"

        ''' <summary>
        ''' Delegates to the Boolean constructor overload, passing True.
        ''' </summary>
        Public Sub New()
            Me.New(True)
        End Sub

        Public Sub New(ByVal inCap As String)
            Me.New(True)
        End Sub

#End Region

#Region "Methods"


        ''' <summary>
        ''' Reports success to the IFileIO caller without changing any state.
        ''' </summary>
        Public Function Initialize() As Boolean Implements IFileIO.Initialize
            Initialize = True


        End Function


#Region "Drawing and Updating Methods"

        ''' <summary>
        ''' Renders in a fixed order: grid lines, then additional lines, then dimension lines, so
        ''' the dimensions paint over the others.
        ''' </summary>
        Public Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) Implements iGraphicEntity2D.Draw2D
            'setup
            Dim i1 As Integer
            Dim i2 As Integer
            Dim i3 As Integer
            Dim gl As cGridLine2D
            Dim dl As cDimLine2D
            With Me

                For i1 = 1 To .myGLs.Count
                    ' The system's draw and text properties overwrite each grid line's own
                    ' properties on every draw, so per-line styling set elsewhere does not
                    ' survive.
                    .myGLs.GridLines(i1).DrawProperties = myDrawProps
                    .myGLs.GridLines(i1).TextProperties = myTextProps
                    .myGLs.GridLine(i1).Draw2D(inPaper, inViewer)
                Next i1
                For i1 = 1 To .myLins.Count
                    .myLins.Lines(i1).DrawProperties = myDrawProps
                    .myLins.Lines(i1).TextProperties = myTextProps
                    .myLins.Item(i1).Draw2D(inPaper, inViewer)
                Next

                For i1 = 1 To .myDLs.Count
                    dl = .myDLs.Item(i1)

                    ' Dimension lines take only colour and vertical alignment from the text
                    ' properties. Their arrowheads are filled in the text colour.
                    dl.DrawProps.LineColor = myTextProps.Color
                    dl.DrawProps.FillColor1 = myTextProps.Color
                    dl.DrawProps.Filled = True

                    dl.TextProps.Color = myTextProps.Color
                    dl.TextProps.VAlign = myTextProps.VAlign

                    dl.Draw2D(inPaper, inViewer)
                Next

            End With
        End Sub

        ''' <summary>
        ''' Takes effect on the next GenerateLinesForGridLines or UpdateBounds call. A value of 1 is
        ''' turned into 96 at generation time.
        ''' </summary>
        Public Sub SetScaleFactor(ByVal inFact As Double)
            myScaleFact = inFact
        End Sub


#End Region

#End Region

#Region "Geometry Methods"

        ''' <summary>
        ''' Appending does not create geometry. The new line has no generated lines until
        ''' GenerateLinesForGridLines runs again.
        ''' </summary>
        Public Sub AddToGridLines(ByVal inGL As cGridLine2D)
            myGLs.Add(inGL)
        End Sub

        ''' <summary>
        ''' Collects matches into slots 1..cnt of a result sized for every line, then trims it,
        ''' keeping the 1-based layout with slot 0 unused. For example, with five lines whose second
        ''' and fourth are X-direction, asking for X returns those two in slots 1 and 2.
        ''' </summary>
        Public Function GetGridLines(ByVal inDir As GridLineDirections) As cGridLines2D
            'returns a cGridlines2D that contains all of the gridlines of the specified direction.
            Dim tGLs As cGridLines2D
            Dim cnt As Integer
            Dim i1 As Integer

            tGLs = New cGridLines2D(myGLs.Count)

            cnt = 0
            For i1 = 1 To myGLs.Count
                If myGLs.GridLine(i1).Direction = inDir Then
                    cnt += 1
                    tGLs.GridLine(cnt) = myGLs.GridLine(i1)
                End If
            Next

            ' When nothing matches, cnt is 0 and the array keeps only slot 0.
            ReDim Preserve tGLs.GridLines(cnt)

            Return tGLs

        End Function

        ''' <summary>
        ''' Tests each line's CLGlobal, so the result depends on the most recent generation. Every
        ''' direction and grid type is considered.
        ''' </summary>
        Public Function GetPlanGridLinesInBounds(ByVal inB As sBounds2D) As cGridLines2D
            'returns a cGridlines2D that contains all of the plan gridlines within or intersecting the specified Bounds
            Dim rGL As cGridLines2D
            Dim i1 As Integer

            rGL = New cGridLines2D

            For i1 = 1 To myGLs.Count
                If inB.CheckLineIntersectsOrInside(myGLs.GridLine(i1).CLGlobal) = True Then
                    rGL.Add(myGLs.GridLine(i1))
                End If
            Next

            ' An empty result is given a one-element array holding only slot 0.
            If rGL.Count = 0 Then ReDim rGL.GridLines(0)

            Return rGL

        End Function

        ''' <summary>
        ''' Converts plan grids into stations along inLine. Every Primary grid line whose global
        ''' line crosses inLine becomes a new X-direction line with the same caption, and its Cord
        ''' is the distance from inLine.Pt1 to the crossing. For example, a line from (0,0) to
        ''' (10,0) crossed by a grid at x=4 yields an X line with Cord 4, bubble at end.
        ''' </summary>
        Public Function GetPlanGridLinesAccrossLine(ByVal inLine As cLine2D) As cGridLines2D
            'returns a cGridlines2D that contains all of the plan gridlines used as grids for a bay line.
            Dim tG1 As cGridLine2D
            Dim pts(0) As sPoint2D
            Dim i1 As Integer
            Dim i2 As Integer
            Dim cnt As Integer
            Dim numG As Integer
            Dim dx As Double
            Dim rGL As cGridLines2D
            Dim rng As Double
            Dim tOP As Double


            numG = myGLs.Count
            cnt = 0
            rGL = New cGridLines2D(numG * 2)

            For i1 = 1 To numG
                If myGLs.GridLine(i1).GridType = GridLineTypes.Primary Then
                    If inLine.CheckIntersectionWithLine(myGLs(i1).CLGlobal, pts) = LineLineChecks.Intersect Then
                        ' The intersection point is read from pts(1), which
                        ' CheckIntersectionWithLine fills when it reports Intersect.
                        tOP = inLine.Pt1.DistanceFromPoint(pts(1))
                        cnt += 1
                        rGL(cnt) = New cGridLine2D(myGLs.GridLine(i1).Caption, GridLineDirections.X, tOP)
                        rGL.GridLines(cnt).BubbleLoc = GridBubleLocations.AtEnd
                    End If
                End If
            Next

            ' A single unnamed Y-direction Guide line at Cord 0 is appended, but only when at
            ' least one station was found, giving the stations a common baseline.
            If cnt > 0 Then
                cnt += 1
                rGL(cnt) = New cGridLine2D("", GridLineDirections.Y, 0)
                rGL.GridLines(cnt).GridType = GridLineTypes.Guide
            End If

            ' Trims to the lines actually created. With no crossings the result keeps only slot 0.
            ReDim Preserve rGL.GridLines(cnt)

            Return rGL

        End Function

        ''' <summary>
        ''' Slots 1..numG hold each grid line's CLine in collection order, and the additional lines
        ''' follow. The result reflects the last generation and any later Move or Scale.
        ''' </summary>
        Public Function GetLines() As cLines2D
            ' Retuns all the lines associated with the grid system.  Including Crickets and additional line
            Dim numG As Integer
            Dim i1 As Integer
            Dim i2 As Integer
            Dim t1Ls As cLines2D

            numG = GridLines.Count
            t1Ls = New cLines2D(numG)
            For i1 = 1 To numG
                t1Ls(i1) = GridLines(i1).CLine
            Next
            For i1 = 1 To myLins.Count
                t1Ls.Add(myLins(i1))
            Next
            Return t1Ls

        End Function


        ''' <summary>
        ''' Uses the same filter-and-trim pattern as GetGridLines but returns Cords, 1-based and in
        ''' collection order, not sorted. For example, X lines with Cords 30, 0 and 10 give the
        ''' array {unused, 30, 0, 10}.
        ''' </summary>
        Public Function GetGridLineCords(ByVal inDir As GridLineDirections) As Double()
            'returns a Double() that contains all of the Cords specified direction.
            Dim tGLs() As Double
            Dim numG As Integer
            Dim i1 As Integer
            Dim cnt As Integer

            numG = myGLs.Count
            ReDim tGLs(numG)

            cnt = 0
            For i1 = 1 To myGLs.Count
                If myGLs.GridLine(i1).Direction = inDir Then
                    cnt += 1
                    tGLs(cnt) = myGLs.GridLine(i1).Cord
                End If
            Next

            ReDim Preserve tGLs(cnt)

            Return tGLs

        End Function



        ''' <summary>
        ''' Replaces the additional-line collection. The next cylindrical generation replaces it
        ''' again.
        ''' </summary>
        Public Sub SetAddinalLines(ByVal inLins As cLines2D)
            myLins = inLins
        End Sub

        ''' <summary>
        ''' Replaces the dimension lines. The next orthogonal generation rebuilds them.
        ''' </summary>
        Public Sub SetDimLines(ByVal inGLs As cDimLines2D)
            myDLs = inGLs
        End Sub


        ''' <summary>
        ''' Each Primary X line becomes a vertical segment and each Primary Y line a horizontal
        ''' segment, both spanning the model bounds plus margins. Each segment is scaled by the
        ''' origin scale and stored as CLLocal, then rotated by -Rot.Z, moved to the origin point,
        ''' and stored as CLGlobal. Sorted Cords then drive the dimension chains, and CLine is
        ''' finally set from CLGlobal.
        ''' </summary>
        Private Function GenerateLinesForOrthoSystem(ByVal inMargin As Double) As FunctionResponse
            Dim i1 As Integer
            Dim i2 As Integer
            Dim i3 As Integer
            Dim cY As Double
            Dim LocTheta As Double
            Dim tlb As Boolean
            Dim tB As sBounds2D
            Dim numLX As Integer
            Dim numLY As Integer
            Dim numL As Integer
            Dim tOrigX As Double
            Dim t1 As Integer
            Dim t2 As Integer
            Dim x1 As Double
            Dim x2 As Double
            Dim y1 As Double
            Dim y2 As Double
            Dim tl1 As cLine2D
            Dim tdl As cDimLine2D
            Dim tMargins As sMargins2D
            Dim rtx As Boolean
            Dim rty As Boolean
            Dim TranX As Double
            Dim TranY As Double
            Dim X As Double
            Dim Y As Double
            Dim far As System.IO.FileAccess
            Dim doAdd As Boolean
            Dim Xs() As Double
            Dim Ys() As Double
            Dim tScalX As Double
            Dim tScalY As Double
            Dim tXCnt As Integer
            Dim tYCnt As Integer


            '  Calculate the model bounds
            tB = New sBounds2D(0.0#)
            ' UpdateLocalModelBounds already adds myMargins, so the inMargin offsets below stack
            ' on top of those margins.
            UpdateLocalModelBounds(tB)

            ' A width or height beyond this threshold is replaced by a 0..1 span so the line
            ' endpoints stay finite.
            If tB.Width > 3.4028234663852886E+37 Then
                tB.MinX = 0
                tB.MaxX = 1
            End If

            If tB.Height > 3.4028234663852886E+37 Then
                tB.MinY = 0
                tB.MaxY = 1
            End If


            ' The default is an absolute margin of inMargin on all four sides. AddDimMargin may
            ' enlarge one side of each axis below.
            tMargins = New sMargins2D(inMargin, inMargin, inMargin, inMargin, True)

            ' Check to see if margins need to be doubled
            numLX = 0
            numLY = 0
            t1 = 0
            t2 = 0

            ' Counts bubble positions per direction. X lines at start go to numLX and at end to
            ' t2; Y lines at start go to numLY and at end to t1. Other bubble locations are not
            ' counted.
            For i3 = 1 To myGLs.Count
                Select Case myGLs.GridLine(i3).Direction
                    Case GridLineDirections.X
                        Select Case myGLs.GridLine(i3).BubbleLoc
                            Case GridBubleLocations.AtStart
                                numLX += 1
                            Case GridBubleLocations.AtEnd
                                t2 += 1
                        End Select
                    Case GridLineDirections.Y
                        Select Case myGLs.GridLine(i3).BubbleLoc
                            Case GridBubleLocations.AtStart
                                numLY += 1
                            Case GridBubleLocations.AtEnd
                                t1 += 1
                        End Select
                End Select
            Next
            rtx = True
            rty = True
            ' For example, three Y lines all bubbled AtStart give numLY=3 > t1=0, so the left
            ' margin doubles and rtx stays True. Ties, including zero counts, take the Else
            ' branch: a fourfold right margin and rtx False.
            If AddDimMargin = True Then
                If numLY > t1 Then
                    tMargins.Left = 2.0# * inMargin
                    rtx = True
                Else
                    tMargins.Right = 4.0# * inMargin
                    rtx = False
                End If

                If numLX > t2 Then
                    tMargins.Bottom = 2.0# * inMargin
                    rty = True
                Else
                    tMargins.Top = 4.0# * inMargin
                    rty = False
                End If
            End If

            ' Orthogonal generation applies the origin scale first, then rotation, then
            ' translation, for grid lines and dimensions alike.
            LocTheta = -myOrigin.Rot.Z
            TranX = myOrigin.Point.X
            TranY = myOrigin.Point.Y
            tScalX = myOrigin.Scale.X
            tScalY = myOrigin.Scale.Y

            ' These extents give every grid line the full width or height of the bounds plus
            ' margins.
            x1 = tB.MinX - tMargins.Left
            y1 = tB.MinY - tMargins.Bottom
            x2 = tB.MaxX + tMargins.Right
            y2 = tB.MaxY + tMargins.Top

            ' The Cords of primary lines are collected from index 1, so slot 0 stays unused, as in
            ' the collections.
            ReDim Xs(200)
            ReDim Ys(200)


            ' A zero scale would collapse every line to a point, so it is treated as 1.
            If tScalX = 0 Then tScalX = 1
            If tScalY = 0 Then tScalY = 1

            tXCnt = 0
            tYCnt = 0
            For i3 = 1 To myGLs.Count
                Select Case myGLs.GridLine(i3).Direction
                    Case GridLineDirections.X
                        X = myGLs.GridLine(i3).Cord
                        Select Case myGLs.GridLine(i3).GridType
                            Case GridLineTypes.Primary
                                tl1 = New cLine2D(X, y1, X, y2)

                                tl1.Scale(tScalX, tScalY)

                                'Set the local line
                                myGLs.GridLines(i3).CLLocal = tl1.Duplicate

                                If LocTheta <> 0 Then
                                    tl1.Rotate(LocTheta)
                                End If

                                tl1.Move(TranX, TranY)
                                myGLs.GridLines(i3).CLGlobal = tl1

                                tXCnt += 1
                                Xs(tXCnt) = myGLs.GridLine(i3).Cord


                            ' Guide lines receive no geometry here and take no part in the
                            ' dimension chains.
                            Case GridLineTypes.Guide

                        End Select
                    Case GridLineDirections.Y
                        Y = myGLs.GridLine(i3).Cord
                        Select Case myGLs.GridLine(i3).GridType
                            Case GridLineTypes.Primary
                                tl1 = New cLine2D(x1, Y, x2, Y)

                                tl1.Scale(tScalX, tScalY)

                                'Set the local line
                                myGLs.GridLines(i3).CLLocal = tl1.Duplicate

                                If LocTheta <> 0 Then
                                    tl1.Rotate(LocTheta)
                                End If

                                tl1.Move(TranX, TranY)
                                myGLs.GridLines(i3).CLGlobal = tl1

                                tYCnt += 1
                                Ys(tYCnt) = myGLs.GridLine(i3).Cord



                            Case GridLineTypes.Guide

                        End Select
                End Select
            Next

            ReDim Preserve Xs(tXCnt)
            ReDim Preserve Ys(tYCnt)

            ' Array.Sort(array, index, length) sorts only slots 1..tXCnt, leaving slot 0 alone.
            ' For example, Cords 30, 0, 10 become 0, 10, 30.
            Array.Sort(Xs, 1, tXCnt)

            Array.Sort(Ys, 1, tYCnt)


            ' The capacity matches the worst case: (tXCnt-1) pair dimensions plus one overall, and
            ' the same for Y, totalling tXCnt+tYCnt.
            myDLs = New cDimLines2D(tXCnt + tYCnt)
            numL = 0
            If AddDimesions = True Then

                ' Horizontal dimensions are placed at the bottom of the bounds when rty is True,
                ' or inMargin above the top otherwise.
                For i3 = 1 To tXCnt - 1
                    x1 = Xs(i3)
                    x2 = Xs(i3 + 1)
                    If rty = True Then
                        y1 = tB.MinY
                    Else
                        y1 = tB.MaxY + inMargin
                    End If

                    ' GetDimensionLine returns an empty caption for spans at or below ten times
                    ' the point-merge tolerance, such as two lines at the same Cord. Those are
                    ' skipped and numL counts only real dimensions.
                    tdl = GetDimensionLine(x1, y1, x2, y1)
                    If tdl.Caption <> "" Then
                        numL += 1
                        ' Dimensions get the same scale, rotation and translation as the grid
                        ' lines so they stay aligned with them.
                        tdl.Scale(tScalX, tScalY)

                        If LocTheta <> 0 Then
                            tdl.Rotate(LocTheta)
                        End If

                        tdl.Move(TranX, TranY)
                        myDLs(numL) = tdl
                    End If
                Next


                ' The overall dimension appears only with three or more lines, since with two the
                ' single pair dimension already spans the whole chain. For example, with inMargin
                ' 10 and MinY 0 it sits at y=-12.5.
                If tXCnt > 2 Then
                    x1 = Xs(1)
                    x2 = Xs(tXCnt)
                    If rty = True Then
                        y1 = tB.MinY - (inMargin * 1.25)
                    Else
                        y1 = tB.MaxY + (inMargin * 2.25)
                    End If
                    tdl = GetDimensionLine(x1, y1, x2, y1)
                    If tdl.Caption <> "" Then
                        numL += 1
                        tdl.Scale(tScalX, tScalY)

                        If LocTheta <> 0 Then
                            tdl.Rotate(LocTheta)
                        End If

                        tdl.Move(TranX, TranY)
                        myDLs(numL) = tdl
                    End If

                End If


                ' Vertical dimensions sit at MinX when rtx is True, or inMargin beyond MaxX
                ' otherwise, mirroring the horizontal chain.
                For i3 = 1 To tYCnt - 1
                    y1 = Ys(i3)
                    y2 = Ys(i3 + 1)
                    If rtx = True Then
                        x1 = tB.MinX
                    Else
                        x1 = tB.MaxX + inMargin
                    End If

                    tdl = GetDimensionLine(x1, y1, x1, y2)
                    If tdl.Caption <> "" Then
                        numL += 1
                        tdl.Scale(tScalX, tScalY)


                        If LocTheta <> 0 Then
                            tdl.Rotate(LocTheta)
                        End If

                        tdl.Move(TranX, TranY)
                        myDLs(numL) = tdl
                    End If
                Next


                If tYCnt > 2 Then
                    y1 = Ys(1)
                    y2 = Ys(tYCnt)
                    If rtx = True Then
                        x1 = tB.MinX - (inMargin * 1.25)
                    Else
                        x1 = tB.MaxX + (inMargin * 2.25)
                    End If
                    tdl = GetDimensionLine(x1, y1, x1, y2)
                    If tdl.Caption <> "" Then
                        numL += 1
                        tdl.Scale(tScalX, tScalY)

                        If LocTheta <> 0 Then
                            tdl.Rotate(LocTheta)
                        End If

                        tdl.Move(TranX, TranY)
                        myDLs(numL) = tdl
                    End If

                End If


            End If

            ' Trims the dimension collection to the dimensions actually created. With AddDimesions
            ' False, only slot 0 remains.
            ReDim Preserve myDLs.DimLines(numL)


            ' CLine is taken from CLGlobal for every line. Move, Scale, GetLines and UpdateBounds
            ' work on CLine.
            For i3 = 1 To myGLs.Count
                tl1 = myGLs.GridLine(i3).CLGlobal
                myGLs.GridLines(i3).CLine = tl1

            Next

        End Function

        ''' <summary>
        ''' Public entry point for regeneration. It derives the margin, then dispatches on the
        ''' system type. Any other type leaves the lines as they are.
        ''' </summary>
        Public Sub GenerateLinesForGridLines()
            Dim tagg As Double

            ' The replacement is stored in the field, so later calls and UpdateBounds also see 96.
            If myScaleFact = 1 Then myScaleFact = 96

            ' For example, a current text size of 0.125 inch with factor 96 gives a margin of 2 ×
            ' 0.125 × 96 = 24.
            tagg = 2 * App.CurrentTextSizeInInch * myScaleFact

            Select Case myType
                Case GridSystemTypes.Orthogonal
                    GenerateLinesForOrthoSystem(tagg)
                Case GridSystemTypes.Cylindrical
                    GenerateLinesForCylidrical()
            End Select

        End Sub

        ''' <summary>
        ''' R-direction Cords are used as radii and T-direction Cords as angles in degrees. T lines
        ''' become radial segments between the extended minimum and maximum radius. Each R line
        ''' becomes straight chords between consecutive sorted angles: one chord goes into its
        ''' CLLocal and the rest into myLins. Every result is then rotated and translated, with no
        ''' scaling.
        ''' </summary>
        Private Function GenerateLinesForCylidrical() As FunctionResponse
            '  Create the lines in the local model
            Dim numG As Integer
            Dim tXs() As Double
            Dim Lct As Double
            Dim Lct1 As Double
            Dim Lct2 As Double
            Dim locTheta As Double
            Dim TranX As Double
            Dim TranY As Double
            Dim tMinR As Double
            Dim tMaxR As Double
            Dim i1 As Integer
            Dim i2 As Integer
            Dim tXCnt As Integer
            Dim c1 As Double
            Dim c2 As Double
            Dim tBC As Double
            Dim tmpl As cLine2D
            Dim th1 As Double
            Dim th2 As Double
            Dim s1 As Double
            Dim s2 As Double
            Dim tInd As Integer
            Dim tL1 As cLine2D

            ' Only do anything if this is a circular grid
            If Me.SystemType <> GridSystemTypes.Cylindrical Then Exit Function
            ' Get an array of Ts and Min and Max R from the gridlines.

            numG = myGLs.Count
            ' These sentinels let the first R-direction Cord set both the minimum and the maximum.
            tMinR = 10000000
            tMaxR = -10000000
            ReDim tXs(numG)
            tXCnt = 0

            For i1 = 1 To numG
                If myGLs.GridLine(i1).Direction = GridLineDirections.R Then
                    tMinR = Math.Min(tMinR, myGLs.GridLine(i1).Cord)
                    tMaxR = Math.Max(tMaxR, myGLs.GridLine(i1).Cord)
                ElseIf myGLs.GridLine(i1).Direction = GridLineDirections.T Then
                    tXCnt += 1
                    tXs(tXCnt) = myGLs.GridLine(i1).Cord
                End If
            Next

            ReDim Preserve tXs(tXCnt)
            ' Angles are sorted ascending in slots 1..tXCnt so that neighbouring slots define
            ' consecutive chords.
            Array.Sort(tXs, 1, tXCnt)

            ' In relative mode the maximum is extended using the span already widened by the new
            ' minimum. For example, radii 10..20 with both margins at 0.1 give 9 and 20 + 11 × 0.1
            ' = 21.1.
            If myMargins.Absolute = True Then
                tMinR = tMinR - myMargins.Left
                tMaxR = tMaxR + myMargins.Right
            Else
                tMinR = tMinR - (tMaxR - tMinR) * myMargins.Left
                tMaxR = tMaxR + (tMaxR - tMinR) * myMargins.Right
            End If

            ' create the theta lines
            For i2 = 1 To numG
                If myGLs.GridLine(i2).Direction = GridLineDirections.T Then
                    ' For example, Cord 90 with radii 9 to 21.1 places the line from (0, 9) to (0,
                    ' 21.1).
                    Lct = DegToRad(myGLs.GridLine(i2).Cord)

                    myGLs.GridLines(i2).CLLocal.Pt1.X = tMinR * Math.Cos(Lct)
                    myGLs.GridLines(i2).CLLocal.Pt1.Y = tMinR * Math.Sin(Lct)
                    myGLs.GridLines(i2).CLLocal.Pt2.X = tMaxR * Math.Cos(Lct)
                    myGLs.GridLines(i2).CLLocal.Pt2.Y = tMaxR * Math.Sin(Lct)
                    myGLs.GridLines(i2).CLLocal.Alive = True
                End If
            Next

            ' Create the Radial Lines
            myLins = New cLines2D(0)
            For i1 = 1 To numG
                If myGLs.GridLine(i1).Direction = GridLineDirections.R Then
                    ' With the bubble at start, the line's own CLLocal is the chord across the
                    ' first two angles, extended at its start by the left margin. For example,
                    ' angles 0, 45 and 90 at radius 10 give (10,0)-(7.07,7.07), and
                    ' (7.07,7.07)-(0,10) goes into myLins.
                    If myGLs.GridLines(i1).BubbleLoc = GridBubleLocations.AtStart Then
                        ' At least two T angles are needed to form a chord. Otherwise the R line's
                        ' CLLocal is left as it was.
                        If tXCnt > 1 Then
                            c1 = DegToRad(tXs(1))
                            c2 = DegToRad(tXs(2))
                            tBC = myGLs.GridLines(i1).Cord
                            myGLs.GridLines(i1).CLLocal.Pt1.X = tBC * Math.Cos(c1)
                            myGLs.GridLines(i1).CLLocal.Pt1.Y = tBC * Math.Sin(c1)
                            myGLs.GridLines(i1).CLLocal.Pt2.X = tBC * Math.Cos(c2)
                            myGLs.GridLines(i1).CLLocal.Pt2.Y = tBC * Math.Sin(c2)
                            myGLs.GridLines(i1).CLLocal.ExpandShrink(myMargins.Left, 0, False)
                            myGLs.GridLines(i1).CLLocal.Alive = True

                            ' Create additional Radial lines if specd
                            For tInd = 2 To tXCnt - 1


                                c1 = DegToRad(tXs(tInd))
                                c2 = DegToRad(tXs(tInd + 1))
                                tmpl = New cLine2D(0, 0, 0, 0)
                                tmpl.Pt1.X = tBC * Math.Cos(c1)
                                tmpl.Pt1.Y = tBC * Math.Sin(c1)
                                tmpl.Pt2.X = tBC * Math.Cos(c2)
                                tmpl.Pt2.Y = tBC * Math.Sin(c2)
                                ' The IDName records the index of the R line that owns this chord.
                                tmpl.IDName = i1.ToString
                                tmpl.Alive = True
                                myLins.Add(tmpl)
                            Next
                        End If

                    Else     ' Bubble at end
                        If tXCnt > 1 Then
                            tBC = myGLs.GridLines(i1).Cord

                            ' Create additional Radial lines if specd
                            For tInd = 1 To tXCnt - 2


                                c1 = DegToRad(tXs(tInd))
                                c2 = DegToRad(tXs(tInd + 1))
                                tmpl = New cLine2D(0, 0, 0, 0)
                                tmpl.Pt1.X = tBC * Math.Cos(c1)
                                tmpl.Pt1.Y = tBC * Math.Sin(c1)
                                tmpl.Pt2.X = tBC * Math.Cos(c2)
                                tmpl.Pt2.Y = tBC * Math.Sin(c2)
                                tmpl.IDName = i1.ToString
                                tmpl.Alive = True
                                myLins.Add(tmpl)
                            Next

                            c1 = DegToRad(tXs(tXCnt - 1))
                            c2 = DegToRad(tXs(tXCnt))
                            myGLs.GridLines(i1).CLLocal.Pt1.X = tBC * Math.Cos(c1)
                            myGLs.GridLines(i1).CLLocal.Pt1.Y = tBC * Math.Sin(c1)
                            myGLs.GridLines(i1).CLLocal.Pt2.X = tBC * Math.Cos(c2)
                            myGLs.GridLines(i1).CLLocal.Pt2.Y = tBC * Math.Sin(c2)
                            myGLs.GridLines(i1).CLLocal.ExpandShrink(0, myMargins.Right, False)
                            myGLs.GridLines(i1).CLLocal.Alive = True

                        End If
                    End If
                End If
            Next

            ' Update the global lines
            locTheta = -myOrigin.Rot.Z

            TranX = myOrigin.Point.X
            TranY = myOrigin.Point.Y
            For i2 = 1 To numG
                ' Every grid line is transformed, including any of a direction the steps above did
                ' not touch, using whatever CLLocal it holds.
                tL1 = myGLs.GridLines(i2).CLLocal.Duplicate

                If locTheta <> 0 Then
                    tL1.Rotate(locTheta)
                End If

                tL1.Move(TranX, TranY)
                myGLs.GridLines(i2).CLGlobal = tL1
                myGLs.GridLines(i2).CLine = tL1

            Next

            ' Update the global AddLines
            For i2 = 1 To myLins.Count
                If locTheta <> 0 Then
                    myLins(i2).Rotate(locTheta)
                End If

                myLins.Lines(i2).Move(TranX, TranY)

            Next

        End Function

        ''' <summary>
        ''' Applies rotate-then-move. AlignFromLineToOrigin runs the inverse steps in the reverse
        ''' order.
        ''' </summary>
        Public Sub AlignFromOriginToLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.AlignFromOriginToLine
            Me.Rotate(-inLine.AngleDeg)
            Me.Move(inLine.Pt1.X, inLine.Pt1.Y)
        End Sub

        Public Sub AlignFromLineToOrigin(ByVal inRefLine As cLine2D) Implements iGraphicEntity2D.AlignFromLineToOrigin
            Me.Move(-inRefLine.Pt1.X, -inRefLine.Pt1.Y)
            Me.Rotate(inRefLine.AngleDeg)
        End Sub

        ''' <summary>
        ''' Shifts only CLine and the dimension and additional lines. CLLocal, CLGlobal and myOrigin
        ''' are untouched, so the next GenerateLinesForGridLines rebuilds from the origin and drops
        ''' this move.
        ''' </summary>
        Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements Gr2D.iGraphicEntity2D.Move
            Dim i2 As Integer
            Dim i3 As Integer
            Dim i4 As Integer

            For i2 = 1 To myGLs.Count
                myGLs.GridLines(i2).CLine.Move(inDx, inDy)
            Next
            For i3 = 1 To myDLs.Count
                myDLs.DimLines(i3).Move(inDx, inDy)
            Next
            For i4 = 1 To myLins.Count
                myLins.Lines(i4).Move(inDx, inDy)
            Next
        End Sub

        Public Sub Clip(ByVal inBounds As ZENLELIX.LorvoLix.Gr2D.sBounds2D, ByVal inRetain As ZENLELIX.LorvoLix.Common.ClipReturnTypes) Implements Gr2D.iGraphicEntity2D.Clip

        End Sub

        Public Sub Clip1(ByVal inPg As cPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

        End Sub

        Public Sub Clip2(ByVal inRect As cRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip

        End Sub

        Public Sub FlipAboutAxis(ByVal inAxis As ZENLELIX.LorvoLix.Common.FlipAxisTypes) Implements Gr2D.iGraphicEntity2D.FlipAboutAxis

        End Sub

        Public Sub FlipAboutLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.FlipAboutLine

        End Sub


        Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious

        End Sub

        Public Sub Rotate(ByVal inAngle As Double) Implements Gr2D.iGraphicEntity2D.Rotate

        End Sub

        Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntity2D.Rotate

        End Sub

        ''' <summary>
        ''' Like Move, this changes only CLine and the dimension and additional lines, so
        ''' regeneration discards the scaling.
        ''' </summary>
        Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements Gr2D.iGraphicEntity2D.Scale
            Dim i2 As Integer
            Dim i3 As Integer
            Dim i4 As Integer

            For i2 = 1 To myGLs.Count
                myGLs.GridLines(i2).CLine.Scale(inDx, inDy)
            Next
            For i3 = 1 To myDLs.Count
                myDLs.DimLines(i3).Scale(inDx, inDy)
            Next
            For i4 = 1 To myLins.Count
                myLins.Lines(i4).Scale(inDx, inDy)
            Next
        End Sub

        Public Sub ScaleToFitInRectangle(ByVal inRect As ZENLELIX.LorvoLix.Gr2D.cRectangle2D, ByVal inKeepAspect As Boolean) Implements Gr2D.iGraphicEntity2D.ScaleToFitInRectangle

        End Sub

        Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements Gr2D.iGraphicEntity2D.SelectAtPoint

        End Function

        Public Function SelectInRectangle(ByVal inRect As ZENLELIX.LorvoLix.Gr2D.cRectangle2D) As Boolean Implements Gr2D.iGraphicEntity2D.SelectInRectangle

        End Function

        ''' <summary>
        ''' Mirrors Draw2D: it overwrites the line properties the same way and writes in the same
        ''' grid, additional, dimension order.
        ''' </summary>
        Public Function WriteToGraphicFile(ByVal inGRF As ZENLELIX.LorvoLix.Gr2D.cGraphicFileWriter) As ZENLELIX.LorvoLix.Common.FunctionResponse Implements Gr2D.iGraphicEntity2D.WriteToGraphicFile
            'setup
            Dim i1 As Integer
            Dim i2 As Integer
            Dim i3 As Integer
            Dim gl As cGridLine2D
            Dim dl As cDimLine2D
            With Me

                For i1 = 1 To .myGLs.Count
                    .myGLs.GridLines(i1).DrawProperties = myDrawProps
                    .myGLs.GridLines(i1).TextProperties = myTextProps
                    .myGLs.GridLine(i1).WriteToGraphicFile(inGRF)
                Next i1
                For i1 = 1 To .myLins.Count
                    .myLins.Lines(i1).DrawProperties = myDrawProps
                    .myLins.Lines(i1).TextProperties = myTextProps
                    .myLins.Item(i1).WriteToGraphicFile(inGRF)
                Next

                For i1 = 1 To .myDLs.Count
                    dl = .myDLs.Item(i1)

                    dl.DrawProps.LineColor = myTextProps.Color
                    dl.DrawProps.FillColor1 = myTextProps.Color
                    dl.DrawProps.Filled = True

                    dl.TextProps.Color = myTextProps.Color
                    dl.TextProps.VAlign = myTextProps.VAlign
                    dl.WriteToGraphicFile(inGRF)
                Next

            End With
        End Function

        Public Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) Implements iGraphicEntity2D.WriteToXML
            ' The default tag is stored in XMLTag, so ReadFromXML looks for the matching closing
            ' tag.
            If XMLTag = "" Then XMLTag = "GridSystem2D"
            With inFile
                .WriteNodeStart(XMLTag, inTabs)
                ' Element names here must match the cases in ReadFromXML for a round trip.
                .WriteValueLine("AddDimMargin", AddDimMargin, inTabs + 1)
                .WriteValueLine("AddDimesions", AddDimesions.ToString, inTabs + 1)
                .WriteValueLine("ScaleFactor", DblToStr(myScaleFact), inTabs + 1)
                .WriteValueLine("SysType", SystemType.ToString, inTabs + 1)
                myOrigin.Point.WriteToXML(inFile, inTabs + 1, "Translation")
                myOrigin.Rot.WriteToXML(inFile, inTabs + 1, "Rotation")
                myMargins.WriteAttributesToXML(inFile, inTabs + 1, "Margins")
                myGLs.WriteToXML(inFile, inTabs + 1)
                myDLs.WriteToXML(inFile, inTabs + 1)
                myLins.WriteToXML(inFile, inTabs + 1)
                .WriteNodeEnd(XMLTag, inTabs)
            End With

        End Sub

        ''' <summary>
        ''' Reads what WriteToXML writes, up to inEndTag or the closing tag.
        ''' </summary>
        Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) Implements iGraphicEntity2D.ReadFromXML
            Dim aL() As String
            If XMLTag = "" Then XMLTag = "GridSystem2D"
            ' Unknown tags are skipped. Each child collection reads up to its own closing tag via
            ' TagTextEnd before this loop resumes. Reading does not regenerate any geometry.
            Do Until inFile.EOF()
                inFile.ReadNextLine()
                Select Case inFile.TagText
                    Case "AddDimMargin"
                        AddDimMargin = inFile.ValBool
                    Case "AddDimesions"
                        AddDimesions = inFile.ValBool
                    Case "ScaleFactor"
                        myScaleFact = inFile.ValDouble
                    Case "SysType"
                        ' Enum.Parse throws if the stored name is not a GridSystemTypes member.
                        myType = CType([Enum].Parse(GetType(GridSystemTypes), inFile.ValString), GridSystemTypes)
                    Case "Translation"
                        aL = inFile.AttributesPairString
                        ' A missing X, Y or Z attribute reads as 0.
                        myOrigin.Point = New sPoint3Din2D(cXMLFile.FindDblAttrFromPairList(aL, "X", 0), cXMLFile.FindDblAttrFromPairList(aL, "Y", 0), cXMLFile.FindDblAttrFromPairList(aL, "Z", 0))
                    Case "Rotation"
                        aL = inFile.AttributesPairString
                        myOrigin.Rot = New sPoint3Din2D(cXMLFile.FindDblAttrFromPairList(aL, "X", 0), cXMLFile.FindDblAttrFromPairList(aL, "Y", 0), cXMLFile.FindDblAttrFromPairList(aL, "Z", 0))
                    Case "Margins"
                        aL = inFile.AttributesPairString
                        ' Argument order is Top, Left, Bot, Right, then Absolute, which defaults
                        ' to True when absent.
                        myMargins = New sMargins2D(cXMLFile.FindDblAttrFromPairList(aL, "Top", 0), cXMLFile.FindDblAttrFromPairList(aL, "Left", 0), _
                                                   cXMLFile.FindDblAttrFromPairList(aL, "Bot", 0), cXMLFile.FindDblAttrFromPairList(aL, "Right", 0), _
                                                   cXMLFile.FindBoolAttrFromPairList(aL, "Absolute", True))
                    Case "GridLines2D"
                        myGLs.ReadFromXML(inFile, inFile.TagTextEnd)
                    Case "DimLines"
                        myDLs.ReadFromXML(inFile, inFile.TagTextEnd)
                    Case "Lines2D"
                        myLins.ReadFromXML(inFile, inFile.TagTextEnd)
                    ' Stops at either the caller's end tag or this system's own closing tag.
                    Case inEndTag, "/" & XMLTag
                        Exit Do
                End Select
            Loop
        End Sub



        ''' <summary>
        ''' Works like GetDimensionLine, but multiplies the length by myScaleFact before the
        ''' tolerance test and the caption, uses Pt2 as the third point, and writes the dimension
        ''' straight to the file.
        ''' </summary>
        Private Function WriteDimensionToGrFile(ByVal inGRF As ZENLELIX.LorvoLix.Gr2D.cGraphicFileWriter, ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double) As ZENLELIX.LorvoLix.Common.FunctionResponse
            Dim dim1 As cLine2D

            dim1 = New cLine2D(inX1, inY1, inX2, inY2)
            Dim tl = dim1.Length * myScaleFact
            If tl > xApp.App.Tol.PointMerge * 10 Then

                Dim tDim = New cDimLine2D(xApp.FormatValue(tl, eDataTypes.Length), dim1.Pt1, dim1.Pt2, dim1.Pt2)

                tDim.DrawProps.LineColor = myTextProps.Color
                tDim.DrawProps.FillColor1 = myTextProps.Color
                tDim.DrawProps.Filled = True

                tDim.TextProps.Color = myTextProps.Color
                tDim.TextProps.VAlign = myTextProps.VAlign
                inGRF.WriteDimLine2D(tDim)

            End If
        End Function

        Public Function ReadFromGraphicFile(ByVal inGRF As ZENLELIX.LorvoLix.Gr2D.cGraphicFileReader) As ZENLELIX.LorvoLix.Common.FunctionResponse Implements Gr2D.iGraphicEntity2D.ReadFromGraphicFile

        End Function

        Friend Sub ReadSelf(ByVal stream As IStreamRead) Implements IFileIO.ReadSelf
            Dim lClassVersion As Integer
            Dim dum1 As Integer
            Dim dum2 As String

            ' exit if stream not valid
            If stream Is Nothing Then
                ' A missing stream is rejected before anything is read.
                Throw New cException(cException.eType.InvalidDataStream)
            End If

            With stream
                .ReadStart()
                'variables
                .Read("ClassVersion", lClassVersion)
                ' check for version mismatch
                If lClassVersion <= 0 OrElse lClassVersion > 1 Then
                    Throw New cException(cException.eType.StreamVersionMismatch)
                End If

                ' read data
                If lClassVersion <= 1 Then

                    dum1 = 0
                    dum2 = ""
                Else
                    Throw New cException(cException.eType.StreamVersionMismatch)

                End If
                .ReadEnd()
            End With
        End Sub

        ''' <summary>
        ''' Writes the runtime type name and class version 1, the same values that ClassID and
        ''' ReadSelf expect.
        ''' </summary>
        Friend Sub WriteSelf(ByVal stream As ZENLELIXCommon.IStreamWrite) Implements IFileIO.WriteSelf
            If stream Is Nothing Then
                Throw New cException(cException.eType.InvalidDataStream)
            End If
            With stream
                .WriteStart(Me.GetType.ToString)

                .Write("ClassVersion", 1)

                .WriteEnd()
            End With
        End Sub

        ''' <summary>
        ''' Replaces the grid-line collection. Nothing is generated until GenerateLinesForGridLines
        ''' runs.
        ''' </summary>
        Public Sub SetGridLines(ByVal inGLs As cGridLines2D)
            myGLs = inGLs

        End Sub

#End Region


#Region "Properties"

        '-----------------------------Draw Props-----------------
        Public Property DrawProperties() As sDrawProperties Implements Gr2D.iGraphicEntity2D.DrawProperties
            Get
                Return myDrawProps
            End Get
            Set(ByVal Value As sDrawProperties)
                myDrawProps = Value
            End Set
        End Property

        Public Property TextProperties() As sTextProperties Implements iGraphicEntity2D.TextProperties
            Get
                Return myTextProps
            End Get
            Set(ByVal Value As sTextProperties)
                myTextProps = Value
            End Set
        End Property


        Public Property DisplayTag() As String Implements Gr2D.iGraphicEntity2D.DisplayTag
            Get
                Return myDispTag
            End Get
            Set(ByVal Value As String)
                myDispTag = Value
            End Set
        End Property


        Public Property Origin() As sOriginPoint
            Get
                Return myOrigin
            End Get
            Set(ByVal value As sOriginPoint)
                myOrigin = value
            End Set
        End Property

        Public ReadOnly Property SystemType() As GridSystemTypes
            Get
                Return myType
            End Get
        End Property

        Public ReadOnly Property GridLines() As cGridLines2D
            Get
                Return myGLs
            End Get
        End Property

        Public ReadOnly Property DimLines() As cDimLines2D
            Get
                Return myDLs
            End Get
        End Property


#End Region

#Region "iGraphicEntity2D Procedures"

        Public Property Tag() As String Implements Gr2D.iGraphicEntity2D.Tag
            Get
                Return ""
            End Get
            Set(ByVal Value As String)

            End Set
        End Property

        Public Property Edited() As Boolean Implements Gr2D.iGraphicEntity2D.Edited
            Get

            End Get
            Set(ByVal Value As Boolean)

            End Set
        End Property

        Public Property ArrowEnd() As sArrowHead Implements Gr2D.iGraphicEntity2D.ArrowEnd
            Get
                Return Nothing
            End Get
            Set(ByVal Value As sArrowHead)

            End Set
        End Property

        Public Property ArrowStart() As sArrowHead Implements Gr2D.iGraphicEntity2D.ArrowStart
            Get
                Return Nothing
            End Get
            Set(ByVal Value As sArrowHead)

            End Set
        End Property

        Public Property IsAlive() As Boolean Implements Gr2D.iGraphicEntity2D.IsAlive
            Get

            End Get
            Set(ByVal Value As Boolean)

            End Set
        End Property

        Public ReadOnly Property CanSkip() As Boolean Implements IFileIO.CanSkip
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Uses the same runtime type name that WriteSelf passes to WriteStart.
        ''' </summary>
        Public ReadOnly Property ClassID() As String Implements IFileIO.ClassID
            Get
                Return Me.GetType.ToString

            End Get
        End Property

        ''' <summary>
        ''' Builds the copy from the grid lines, margins, type and scale factor, then copies the
        ''' origin, both flags, and the dimension and additional lines.
        ''' </summary>
        Public Function Duplicate() As cGridSystem2D
            Duplicate = New cGridSystem2D(myGLs.Duplicate, myMargins, myType, myScaleFact)
            With Duplicate
                .Origin = Origin
                .AddDimesions = AddDimesions
                .AddDimMargin = AddDimMargin
                .SetDimLines(myDLs.Duplicate)
                .SetAddinalLines(myLins.Duplicate)
            End With
        End Function

        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo

        End Function

        ''' <summary>
        ''' Dimensions longer than ten times the point-merge tolerance get a formatted length
        ''' caption, with Pt1 as the third point, and are coloured as in Draw2D. Shorter ones return
        ''' an empty caption, which callers use as a skip signal. For example, with a tolerance of
        ''' 0.001, lengths of 0.01 or less are rejected.
        ''' </summary>
        Private Function GetDimensionLine(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double) As cDimLine2D
            Dim dim1 As cLine2D
            Dim tl As Double

            dim1 = New cLine2D(inX1, inY1, inX2, inY2)

            tl = dim1.Length

            If tl > xApp.App.Tol.PointMerge * 10 Then

                Dim tF As String = xApp.FormatValue(tl, eDataTypes.Length)

                Dim tDim As New cDimLine2D(tF, dim1.Pt1, dim1.Pt2, dim1.Pt1)

                tDim.DrawProps.LineColor = myTextProps.Color
                tDim.DrawProps.FillColor1 = myTextProps.Color
                tDim.DrawProps.Filled = True

                tDim.TextProps.Color = myTextProps.Color
                tDim.TextProps.VAlign = myTextProps.VAlign

                Return tDim
            Else
                Return New cDimLine2D("")
            End If
        End Function

        ''' <summary>
        ''' Returns the value cached by the last UpdateBounds call.
        ''' </summary>
        Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds
            Return myBounds
        End Function

        ''' <summary>
        ''' Bounds come from Cords: X Cords give the X span, Y Cords give the Y span, and
        ''' A-direction lines add their CLine bounds. Other directions are ignored. For example, X
        ''' Cords 0, 6 and 12 with absolute margins of 1 give MinX -1 and MaxX 13. The result is
        ''' merged into inBound.
        ''' </summary>
        Private Sub UpdateLocalModelBounds(ByRef inBound As sBounds2D)
            ' Updates the bounds of Grid system 
            Dim tGridLine As cGridLine2D
            Dim tB As sBounds2D

            Dim i1 As Integer
            Dim tmax As Double
            Dim numLS As Integer

            numLS = myGLs.Count
            tB = New sBounds2D(0.0#)
            tmax = 1000000.0#

            For i1 = 1 To numLS
                ' Cords at or beyond ±1,000,000 are ignored.
                If myGLs.GridLine(i1).Cord > -tmax And myGLs.GridLine(i1).Cord < tmax Then
                    Select Case myGLs.GridLine(i1).Direction
                        Case GridLineDirections.X
                            tB.MinX = Math.Min(tB.MinX, myGLs.GridLine(i1).Cord)
                            tB.MaxX = Math.Max(tB.MaxX, myGLs.GridLine(i1).Cord)
                        Case GridLineDirections.Y
                            tB.MinY = Math.Min(tB.MinY, myGLs.GridLine(i1).Cord)
                            tB.MaxY = Math.Max(tB.MaxY, myGLs.GridLine(i1).Cord)
                        Case GridLineDirections.A
                            myGLs.GridLine(i1).CLine.UpdateBounds(tB)
                    End Select

                End If

            Next

            ' An oversize span falls back to the caller's bounds for that axis.
            If tB.Width > 3.4028234663852886E+37 Then
                tB.MinX = inBound.MinX
                tB.MaxX = inBound.MaxX
            End If

            If tB.Height > 3.4028234663852886E+37 Then
                tB.MinY = inBound.MinY
                tB.MaxY = inBound.MaxY
            End If

            If myMargins.Absolute = True Then
                tB.MinX = tB.MinX - myMargins.Left
                tB.MinY = tB.MinY - myMargins.Bottom
                tB.MaxX = tB.MaxX + myMargins.Right
                tB.MaxY = tB.MaxY + myMargins.Top

            Else
                tB.AdjustByMargins(myMargins)
            End If
            inBound.Update(tB)

        End Sub


        ''' <summary>
        ''' Does nothing when there are no grid lines. Otherwise it measures the generated lines,
        ''' skipping zero-length ones, caches the result and merges it into inBound.
        ''' </summary>
        Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds
            Dim i2 As Integer
            Dim i3 As Integer
            Dim tGridLine As cGridLine2D
            Dim tB As sBounds2D

            Dim i1 As Integer
            Dim tmax As Double
            Dim numLS As Integer

            numLS = myGLs.Count
            If numLS > 0 Then
                tB = New sBounds2D(0.0#)

                For i2 = 1 To myGLs.Count
                    If myGLs(i2).CLine.Length > 0 Then myGLs(i2).CLine.UpdateBounds(tB)

                Next
                For i3 = 1 To myLins.Count
                    If myLins(i3).Length > 0 Then myLins(i3).UpdateBounds(tB)

                Next

                'If we did not get any bounds from the lines then we need to use the bounds of the gridline system
                If tB.IsValid = False Then
                    UpdateLocalModelBounds(tB)
                    If myScaleFact <> 0 Then
                        tB.Scale(1 / myScaleFact, 1 / myScaleFact)
                    Else
                        i1 = 1
                    End If
                End If

                myBounds = tB
                inBound.Update(tB)
            End If

        End Sub


#End Region

        ''' <summary>
        ''' CType of an enum value to String yields the member's numeric value as text, not its
        ''' name.
        ''' </summary>
        Public Function EntityType() As String Implements iGraphicEntity2D.EntityType
            Return CType(Enums.eWMFEntityTypes.GridSystems2D, String)
        End Function

    End Class


End Namespace
