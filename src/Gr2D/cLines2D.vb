' Holds a set of cLine2D segments in a 1-based array and applies geometry, clipping, sorting, file
' I/O and path-finding to them. Slot 0 is unused, so Count() is the array's upper bound. Many
' operations mark lines dead through Alive and then call Purge, which compacts the array to the
' live, non-null lines; drawing, bounds, graphic-file writing and the per-line XML output skip
' dead lines. The splitting methods cut lines at crossing points, and Clip relies on that so each
' piece lies wholly on one side of a boundary. The path builders either tag endpoints with
' shared-point indices or follow end-to-start matches to chain lines into polygons or polylines,
' and several of them replace or reverse the stored lines as a side effect.
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
Imports SharpDX


Namespace Gr2D

<cClassID("3e2aa8cf-8250-4836-91f0-1fe11789478d")>
Public Class cLines2D : Implements iGraphicEntities2D


    ''' <summary>
    ''' Line storage. Index 0 is never used for a line, so Count() equals the upper bound and every
    ''' loop runs from 1 to Count(). Entries may be Nothing after the default property grows the
    ''' array; Purge drops those.
    ''' </summary>
    Public Lines() As cLine2D
    ''' <summary>
    ''' Element name used by WriteToXML; when left empty it becomes "Lines2D" on the first write.
    ''' ReadFromXML does not read it; it stops at its inEndTag argument or at "/Lines2D".
    ''' </summary>
    Public XMLTag As String

    ''' <summary>
    ''' Creates an empty set with one unused slot, so Count() is 0.
    ''' </summary>
    Sub New()
        ReDim Lines(0)
    End Sub

    ''' <summary>
    ''' Creates inCount fresh lines in slots 1..inCount; inCount = 0 gives an empty set.
    ''' </summary>
    Sub New(ByVal inCount As Integer)
        ReDim Lines(inCount)
        For i As Integer = 1 To inCount
            Lines(i) = New cLine2D
        Next
    End Sub

    ''' <summary>
    ''' Draws only lines whose Alive flag is set, so lines marked dead but not yet purged stay
    ''' invisible.
    ''' </summary>
    Public Sub Draw2D(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI) Implements iGraphicEntities2D.Draw2D
        For i As Integer = 1 To Count()
            If Lines(i).Alive Then Lines(i).Draw2D(inPaper, inViewer)
        Next

    End Sub

    ''' <summary>
    ''' The bounds become a rectangle and then, through the rectangle overload, a polygon, so all
    ''' three overloads end in the polygon clip.
    ''' </summary>
    Public Sub Clip(inBounds As sBounds2D, inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        Dim iRect As cRectangle2D
        iRect = inBounds.ToRectangle()
        Clip(iRect, inRetain)

    End Sub

    ''' <summary>
    ''' For Inside and Outside, the lines are first cut at every crossing with the polygon's edges,
    ''' so each piece lies wholly on one side, and the piece's midpoint then decides the side.
    ''' Example: the line (-5,5)-(5,5) clipped by the square 0..10 is cut at (0,5); the left piece's
    ''' midpoint (-2.5,5) is outside and the right piece's (2.5,5) is inside, so Inside keeps only
    ''' the right piece. None empties the set.
    ''' </summary>
    Public Sub Clip(inPg As cPolygon2D, inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        Select Case inRetain
            Case ClipReturnTypes.Inside, ClipReturnTypes.Outside
                Dim iPt As sPoint2D
                iPt = New sPoint2D
                Dim iLns As cLines2D
                iLns = inPg.GetLines()
                ' This replaces Lines with the cut pieces, which is why Count() is read only
                ' afterwards.
                Me.DevideForLineIntersections(iLns)
                Dim n As Integer
                n = Count()
                For i As Integer = 1 To n
                    ' find middle point of the line
                    iPt = Lines(i).GetMidPoint()
                    Dim ins As Boolean
                    ins = inPg.CheckPointInside(iPt)
                    ' The flag is true exactly when the midpoint's side matches the requested
                    ' side; every line's flag is overwritten here before Purge removes the false
                    ' ones.
                    Lines(i).Alive = (ins = True And inRetain = ClipReturnTypes.Inside) Or (ins = False And inRetain = ClipReturnTypes.Outside)
                Next
                Purge()
            Case ClipReturnTypes.Intersect

            Case ClipReturnTypes.None
                ' Removes all lines, leaving only the unused slot.
                ReDim Lines(0)
        End Select
    End Sub


    Public Sub Clip(inRect As cRectangle2D, inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        Dim iPG As New cPolygon2D(inRect)
        Clip(iPG, inRetain)
    End Sub

    ''' <summary>
    ''' Every line, dead or alive, is flipped on its own; the rotate, move and scale methods below
    ''' also touch every line.
    ''' </summary>
    Public Sub FlipAboutAxis(inAxis As FlipAxisTypes, inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutAxis
        For i As Integer = 1 To Count()
            Lines(i).FlipAboutAxis(inAxis)
        Next
    End Sub

    Public Sub FlipAboutLine(inLine As cLine2D, inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutLine
        For i As Integer = 1 To Count()
            Lines(i).FlipAboutLine(inLine)
        Next
    End Sub

    Public Sub ScaleToFitInRectangle(inRect As cRectangle2D, inKeepAspect As Boolean) Implements iGraphicEntities2D.ScaleToFitInRectangle

    End Sub

    Public Sub Rotate(inAngle As Double) Implements iGraphicEntities2D.Rotate
        For i As Integer = 1 To Count()
            Lines(i).Rotate(inAngle)
        Next
    End Sub
    ''' <summary>
    ''' Passes inCx and inCy unchanged to each line's own two-argument Rotate.
    ''' </summary>
    Public Sub Rotate(inCx As Double, inCy As Double) Implements iGraphicEntities2D.Rotate
        For i As Integer = 1 To Count()
            Lines(i).Rotate(inCx, inCy)
        Next
    End Sub

    Public Sub Move(inDx As Double, inDy As Double) Implements iGraphicEntities2D.Move
        For i As Integer = 1 To Count()
            Lines(i).Move(inDx, inDy)
        Next
    End Sub

    ''' <summary>
    ''' inDx and inDy go unchanged to each line's Scale, so the scaling origin is whatever
    ''' cLine2D.Scale uses.
    ''' </summary>
    Public Sub Scale(inDx As Double, inDy As Double) Implements iGraphicEntities2D.Scale
        For i As Integer = 1 To Count()
            Lines(i).Scale(inDx, inDy)
        Next
    End Sub

    ''' <summary>
    ''' Bubble sort on AngleDeg. changed keeps the position of the last swap, and the next pass
    ''' stops just before it because everything after that point is already in order; the loop ends
    ''' after a pass with no swap. Xor with Descending inverts the comparison. Example: angles
    ''' 30,10,20 swap at 1 (10,30,20) and at 2 (10,20,30), so changed = 2; the next pass compares
    ''' only positions 1 and 2, finds no swap, and stops.
    ''' </summary>
    Public Function SortByAngle(Optional ByRef Descending As Boolean = False) As Boolean
        Dim n As Integer, changed As Integer, stop1 As Integer, loopi As Integer, lin1 As cLine2D
        Dim v1 As Double, v2 As Double
        n = Count()
        changed = n
        Do
            stop1 = changed - 1
            changed = 0
            For loopi = 1 To stop1
                v1 = Lines(loopi).AngleDeg()
                v2 = Lines(loopi + 1).AngleDeg()
                lin1 = Lines(loopi).Duplicate
                If (v1 > v2) Xor Descending Then
                    Lines(loopi) = Lines(loopi + 1).Duplicate
                    Lines(loopi + 1) = lin1
                    changed = loopi
                End If
            Next loopi
        Loop Until changed = 0

    End Function
    Public Function ReadFromGraphicFile(inGRF As cGraphicFileReader) As common.FunctionResponse Implements iGraphicEntities2D.ReadFromGraphicFile

    End Function

    ''' <summary>
    ''' Writes only live lines, each through its own WriteToGraphicFile with the same writer.
    ''' </summary>
    Public Function WriteToGraphicFile(inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntities2D.WriteToGraphicFile
        For i As Integer = 1 To Count()
            If Lines(i).Alive Then Lines(i).WriteToGraphicFile(inGRF)
        Next
    End Function

    ''' <summary>
    ''' Writes a start node, a Count value, each live line's own XML one tab deeper, and then the
    ''' end node.
    ''' </summary>
    Public Sub WriteToXML(ByRef inFile As cXMLFile, inTabs As Integer) Implements iGraphicEntities2D.WriteToXML
        If XMLTag = "" Then XMLTag = "Lines2D"

        Dim N As Integer
        N = Count()

        With inFile
            .WriteNodeStart(XMLTag, inTabs)
            .WriteValueLine("Count", N, inTabs + 1)
            For i As Integer = 1 To N
                If Me.Lines(i).Alive Then Me.Lines(i).WriteToXML(inFile, inTabs + 1)
            Next
            .WriteNodeEnd(XMLTag, inTabs)
        End With
    End Sub

    ''' <summary>
    ''' Reads lines until it meets inEndTag, "/Lines2D" or the end of the file. A Count entry resets
    ''' the array to that size. Each Line2D element fills the next slot, creating a line if the slot
    ''' is empty, and hands the reader to that line until "/Line2D".
    ''' </summary>
    Public Sub ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String) Implements iGraphicEntities2D.ReadFromXML
        Dim ID As Integer, N As Integer
        Do Until inFile.EOF

            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "Caption"

                Case "Count"
                    N = inFile.ValInteger()
                    ReDim Me.Lines(N)
                Case "Line2D"
                    ID = ID + 1
                    ' When Count was absent or too small, the array grows ten slots at a time.
                    ' Example: with no Count entry, the first Line2D makes N = 10, and after three
                    ' lines the end tag trims the array to 3.
                    If ID > N Then
                        N = N + 10
                        ReDim Preserve Me.Lines(N)
                    End If
                    If Me.Lines(ID) Is Nothing Then Me.Lines(ID) = New cLine2D
                    Me.Lines(ID).ReadFromXML(inFile, "/Line2D")
                Case inEndTag, "/Lines2D"
                    ' Trims the unused slots so that Count() matches the number of lines read.
                    If ID < N Then ReDim Preserve Me.Lines(ID)
                    Exit Sub
                Case Else

            End Select

        Loop

    End Sub

    ''' <summary>
    ''' Default property, so a set can be indexed as set(i). Reading outside 1..Count() returns
    ''' Nothing. Writing past the end grows the array: with Count() = 3, setting index 5 leaves slot
    ''' 4 as Nothing. An index of 0 or below is ignored on write.
    ''' </summary>
    Default Public Property Line(Index As Integer) As cLine2D
        Get
            If Index > 0 And Index <= Count() Then
                Return Lines(Index)
            Else
                Return Nothing
            End If
        End Get
        Set(value As cLine2D)
            If Index > 0 And Index <= Count() Then
                Lines(Index) = value
            ElseIf Index > Count() Then
                ReDim Preserve Lines(Index)
                Lines(Index) = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Flat list of X1,Y1,X2,Y2 for every line, dead or alive. Each number is formatted by
    ''' xApp.DblToStr and followed by a comma, so a non-empty result ends in a comma.
    ''' </summary>
    Public ReadOnly Property PointCordList() As String
        Get
            Dim iRes As String
            iRes = ""
            Dim n As Integer
            n = Count()
            For i As Integer = 1 To n
                iRes = iRes & xApp.DblToStr(Lines(i).Pt1.X) & "," & xApp.DblToStr(Lines(i).Pt1.Y) & ","
                iRes = iRes & xApp.DblToStr(Lines(i).Pt2.X) & "," & xApp.DblToStr(Lines(i).Pt2.Y) & ","
            Next
            Return iRes
        End Get
    End Property

    ''' <summary>
    ''' Returns a new set of Count()+1 slots whose entries come from each line's own Duplicate; an
    ''' empty set gives an empty result.
    ''' </summary>
    Public Function Duplicate() As cLines2D
        Duplicate = New cLines2D(0)
        If Count() > 0 Then
            Duplicate.Lines = New cLine2D(Count()) {}
            For i As Integer = 1 To Count()
                Duplicate.Lines(i) = Me.Lines(i).Duplicate()
            Next
        End If
    End Function

    ''' <summary>
    ''' Appends the entries of inLins after the current ones through its default property, so both
    ''' sets then hold the same line objects.
    ''' </summary>
    Public Sub Add(inLins As cLines2D)
        Dim inN As Integer
        inN = inLins.Count()
        If inN > 0 Then
            Dim [iN] As Integer

            Try
                [iN] = Count()
                ReDim Preserve Lines([iN] + inN)
                For i As Integer = 1 To inN
                    Lines([iN] + i) = inLins(i)
                Next
            Catch ex As Exception

            End Try

        End If
    End Sub

    ''' <summary>
    ''' Grows the array by one slot and stores the inLin reference there.
    ''' </summary>
    Public Sub Add(inLin As cLine2D)
        Dim [iN] As Integer
        [iN] = Count()
        ReDim Preserve Lines([iN] + 1)
        Lines([iN] + 1) = inLin
    End Sub

    ''' <summary>
    ''' Builds a grid over 0..inLx by 0..inLy and discards any existing lines. Vertical lines sit at
    ''' X = 0, inSx, 2·inSx, … and horizontal lines at Y = 0, inSy, …, each spanning the full other
    ''' side. A zero or negative spacing or length skips that direction.
    ''' </summary>
    Public Sub MakeGridLines(inLx As Double, inLy As Double, inSx As Double, inSy As Double)
        ReDim Lines(0)
        Dim NX As Integer, NY As Integer, ID As Integer
        If inSx > 0 And inLx > 0 Then
            ' Assigning the quotient to an Integer rounds to the nearest value (ties to even), so
            ' NX can overshoot; the X <= inLx test below drops the extra line. Example: inLx = 11
            ' and inSx = 4 give 2.75, which becomes 3, so X = 0,4,8,12; 12 is skipped, leaving
            ' three lines.
            NX = inLx / inSx
            ReDim Lines(NX + 1)
            For i As Integer = 0 To NX
                Dim X As Double
                X = inSx * i
                If X <= inLx Then
                    ID += 1
                    Lines(ID) = New cLine2D(X, 0, X, inLy)
                End If
            Next
            ' Trims to the lines actually made so that the horizontal pass can append after ID.
            ReDim Preserve Lines(ID)
        End If
        If inSy > 0 And inLy > 0 Then
            NY = inLy / inSy
            ' Preserve keeps the vertical lines already in slots 1..ID.
            ReDim Preserve Lines(ID + NY + 1)
            For i As Integer = 0 To NY
                Dim Y As Double
                Y = inSy * i
                If Y <= inLy Then
                    ID += 1
                    Lines(ID) = New cLine2D(0, Y, inLx, Y)
                End If
            Next
            ReDim Preserve Lines(ID)
        End If
    End Sub

    ''' <summary>
    ''' Marks lines no longer than inTol dead and compacts. Purge also drops any Nothing entries and
    ''' lines already dead.
    ''' </summary>
    Public Sub RemoveSmallLines(inTol As Double)
        For i As Integer = 1 To Count()
            If Lines(i).Length <= inTol Then Lines(i).Alive = False
        Next
        Purge()
    End Sub

    ''' <summary>
    ''' Removes every line that matches another within ten times PointMerge, both lines of the pair
    ''' included, unlike RemoveDuplicate, which keeps the first. The inner loop keeps testing line i
    ''' after it is marked dead, so three matching lines are all removed. Example: with lines A, B
    ''' and C, where only A matches B, just C remains.
    ''' </summary>
    Public Sub RemoveIdenticals()
        For i As Integer = 1 To Count()
            If Lines(i).Alive Then
                Dim n As Integer
                n = Count()
                For j As Integer = i + 1 To n
                    If Lines(j).Alive Then
                        If Lines(i).IsSameAsLine(Lines(j), xApp.App.Tol.PointMerge * 10) Then
                            Lines(j).Alive = False
                            Lines(i).Alive = False
                        End If
                    End If
                Next
            End If
        Next
        Purge()
    End Sub

    ''' <summary>
    ''' Keeps the first of each group of lines matching within PointMerge and marks later matches
    ''' dead. Lines already dead are skipped both as reference and as candidate.
    ''' </summary>
    Public Sub RemoveDuplicate()
        For i As Integer = 1 To Count()
            If Lines(i).Alive Then
                Dim n As Integer
                n = Count()
                For j As Integer = i + 1 To n
                    If Lines(j).Alive Then
                        If Lines(i).IsSameAsLine(Lines(j), xApp.App.Tol.PointMerge) Then
                            Lines(j).Alive = False
                        End If
                    End If
                Next
            End If
        Next
        Purge()

    End Sub

    ''' <summary>
    ''' Starts by marking every existing line Alive, which clears dead marks from earlier calls, and
    ''' then marks lines that fail IsValid dead. Purge runs only when an invalid line or a Nothing
    ''' slot was found, and it removes both.
    ''' </summary>
    Public Function RemoveInvalid() As FunctionResponse
        Dim n As Integer, ic2 As Integer
        n = Count()
        ic2 = 0
        For i As Integer = 1 To n
            If Not Lines(i) Is Nothing Then Lines(i).Alive = True
        Next
        For i As Integer = 1 To n
            If Not Lines(i) Is Nothing Then
                If (Not Lines(i).IsValid) Then
                    Lines(i).Alive = False
                    ic2 = ic2 + 1
                End If
            Else
                ic2 = ic2 + 1
            End If
        Next
        If ic2 > 0 Then Purge()
    End Function

    ''' <summary>
    ''' Rebuilds the array with only the non-null, live lines, in their original order. If none
    ''' survive, the array keeps just the unused slot.
    ''' </summary>
    Public Sub Purge()
        Dim inLins() As cLine2D, ic As Integer
        ReDim inLins(0)
        Try
            If Count() > 0 Then
                ReDim inLins(Count())
                For i As Integer = 1 To Count()
                    If Not Lines(i) Is Nothing Then
                        If Lines(i).Alive Then
                            ic += 1
                            inLins(ic) = Lines(i)
                        End If
                    End If
                Next
                If ic > 0 Then
                    ReDim Preserve inLins(ic)
                Else
                    ReDim inLins(ic)
                End If
            End If
        Catch ex As Exception
            If xApp.ForTesting Then xApp.HandleException(ex, "For Testing", "DevideForSelfIntersections", ExceptionActions.AddToLog)
        End Try
        Lines = inLins
    End Sub

    ''' <summary>
    ''' Collects the X, Y or W values of both endpoints of every line into slots 1..2n and sorts
    ''' those slots in ascending order. Slot 0 stays 0 and is left out of the sort. An unrecognised
    ''' inOrdinate leaves all values at 0. Example: lines with X going 3→1 and 2→5 give slots 1..4 =
    ''' 1,2,3,5.
    ''' </summary>
    Public Function GetUniqueOrdinates(inTol As Double, Optional inOrdinate As String = "X", Optional isSort As Boolean = True) As Double()
        Dim n As Integer
        n = Count()
        Dim iD(n * 2) As Double, ic As Integer, ip As Integer
        Select Case inOrdinate
            Case "X"
                For i As Integer = 1 To n
                    ic = (i - 1) * 2
                    iD(ic + 1) = Lines(i).Pt1.X
                    iD(ic + 2) = Lines(i).Pt2.X
                Next
            Case "Y"
                For i As Integer = 1 To n
                    ic = (i - 1) * 2
                    iD(ic + 1) = Lines(i).Pt1.Y
                    iD(ic + 2) = Lines(i).Pt2.Y
                Next
            Case "W"
                For i As Integer = 1 To n
                    ic = (i - 1) * 2
                    iD(ic + 1) = Lines(i).Pt1.W
                    iD(ic + 2) = Lines(i).Pt2.W
                Next
            Case Else
        End Select
        ip = iD.GetUpperBound(0)
        ' Sort(array, index, length) starts at 1 with length 2n, which equals the upper bound.
        System.Array.Sort(iD, 1, ip)
        Return iD
    End Function

    ''' <summary>
    ''' Places Pt1 and Pt2 of line i in slots 2i-1 and 2i, then lets the point set remove its
    ''' duplicates. GetClosedLinePaths and GetConnectivityPoints tag endpoints with indices into
    ''' this result.
    ''' </summary>
    Public Function GetUniquePoints() As cPoints2D
        Dim n As Integer, ic As Integer
        n = Count()
        GetUniquePoints = New cPoints2D(n * 2)
        For i As Integer = 1 To n
            ic += 2
            GetUniquePoints.Points(ic - 1) = Me.Lines(i).Pt1
            GetUniquePoints.Points(ic) = Me.Lines(i).Pt2
        Next
        GetUniquePoints.RemoveDuplicates()
    End Function

    ''' <summary>
    ''' Chains connected lines into polylines with GetPolylinePaths, which may reverse stored lines.
    ''' It then drops the intermediate points of each polyline and returns the remaining segments as
    ''' lines.
    ''' </summary>
    Public Function GetStraightLines(Optional CheckTag As Boolean = True, Optional CheckHidden As Boolean = True, Optional CheckDispTag As Boolean = True) As cLines2D
        Dim PLines As cPolyLines2D = GetPolylinePaths(CheckTag, CheckHidden, CheckDispTag)
        Dim N As Integer = PLines.Count

        For i As Integer = 1 To N
            PLines.PLines(i).RemoveIntermediatePoints()

        Next

        GetStraightLines = PLines.GetLines

    End Function

    ''' <summary>
    ''' Works in three stages. First it tags each endpoint with the index of the unique point it
    ''' lies on and drops lines whose two ends share a point. It repeats this until a pass drops
    ''' nothing or 100 passes have run, and this replaces Lines. Next, each unique point's Tag
    ''' becomes a space-separated list of the lines touching it. Finally it walks from unvisited
    ''' lines through GetClosedPathConnectivityList and turns each non-empty list of point indices
    ''' into a polygon.
    ''' </summary>
    Public Function GetClosedLinePaths(Optional inCheckLineProps As Boolean = False) As cPolygons2D
        Dim k As Integer, newPaths As Integer
        Dim todo As Integer, nUPts As Integer, N As Integer, i As Integer, ID As Integer
        Dim iRes As New cPolygons2D(0), iNLines As New cLines2D(0)
        Dim flags() As Boolean, conLists() As String, plistarr() As Integer
        Dim iPts As cPoints2D
        ReDim flags(0), conLists(0), plistarr(0)
        N = Count()
        For i = 1 To N
            Me.Lines(i).SetLineDirection()
        Next
        Do
            k += 1
            iPts = GetUniquePoints()
            N = Count()
            nUPts = iPts.Count()
            For i = 1 To N
                With Me.Lines(i)
                    For j As Integer = 1 To nUPts
                        If .Pt1.CheckOnPoint(iPts(j)) Then
                            ' Str gives positive values a leading space (Str(7) is " 7"), so the
                            ' tags compare as equal strings and still convert back with CInt or
                            ' CShort.
                            .Pt1.Tag = Str(j)
                            Exit For
                        End If
                    Next
                    For j As Integer = 1 To nUPts
                        If .Pt2.CheckOnPoint(iPts(j)) Then
                            .Pt2.Tag = Str(j)
                            Exit For
                        End If
                    Next
                    ' A line whose two ends map to the same unique point has zero length at merge
                    ' tolerance and cannot form part of a path.
                    If Not .Pt1.Tag = .Pt2.Tag Then
                        newPaths += 1
                        ReDim Preserve iNLines.Lines(newPaths)
                        iNLines(newPaths) = Me.Lines(i)
                    End If
                End With
            Next
            ' Stops when a pass kept every line. Otherwise the kept lines become the set and the
            ' points are recomputed, because dropping lines can change the unique point list and
            ' its numbering.
            If iNLines.Count() >= Count() Or k > 100 Then Exit Do
            Me.Lines = iNLines.Duplicate.Lines
            newPaths = 0
            ReDim iNLines.Lines(newPaths)
        Loop
        N = iNLines.Count()
        nUPts = iPts.Count()
        For k = 1 To nUPts
            iPts.Points(k).Tag = ""
            For i = 1 To N
                If CInt(iNLines.Lines(i).Pt1.Tag) = k Or CInt(iNLines.Lines(i).Pt2.Tag) = k Then
                    iPts.Points(k).Tag += " " & Str(i)
                End If
            Next
        Next
        N = iNLines.Count()
        ReDim flags(N)
        newPaths = 0
        ' At most 100 walks are started. Each walk flags at least its starting line, and the loop
        ' ends once all lines are flagged.
        For todo = 1 To 100
            Dim ic As Integer
            ic = 0
            For i = 1 To N
                If flags(i) = True Then ic += 1
            Next
            If ic >= N Then Exit For
            For i = 1 To N
                If Not flags(i) Then
                    ID = CShort(iNLines.Lines(i).Pt1.Tag)
                    newPaths += 1
                    ReDim Preserve conLists(newPaths)
                    conLists(newPaths) = Str(ID)
                    ' The walk extends conLists(newPaths) through its ByRef argument; its return
                    ' value is not used.
                    GetClosedPathConnectivityList(conLists(newPaths), i, iNLines, flags, iPts)
                    ' A walk that reaches a point with no other line clears the list, and that
                    ' path is dropped.
                    If conLists(newPaths) = "" Then newPaths -= 1
                    Exit For
                End If
            Next
        Next
        If newPaths > 0 Then
            ReDim Preserve conLists(newPaths)
            ReDim iRes.Polygons(newPaths)
            For i = 1 To newPaths
                ' Each list holds unique-point indices, which map straight to points in iPts.
                plistarr = xApp.ParseListToArray(conLists(i))
                nUPts = UBound(plistarr)
                iRes.Polygons(i) = New cPolygon2D(0)
                iRes.Polygons(i).Points = New cPoints2D(0)
                ReDim iRes.Polygons(i).Points.Points(nUPts)
                For k = 1 To nUPts
                    ID = plistarr(k)
                    iRes.Polygons(i).Points(k) = iPts(ID)
                Next
            Next
        Else
            ReDim iRes.Polygons(newPaths)
        End If
        GetClosedLinePaths = iRes
    End Function

    ''' <summary>
    ''' One step of a closed-path walk. It flags line inLineId and appends Pt1's point if that point
    ''' is not yet listed, otherwise Pt2's. It then measures the turn angle iA2 - iA1 of each other
    ''' line meeting that point against the arriving direction and recurses into iNextID. The walk
    ''' stops when both endpoints are already listed, when the point has no line list or one with
    ''' 200 or more entries, or when the recursion throws. Reaching inLineId = 0 clears the shared
    ''' ByRef list, which discards the whole path.
    ''' </summary>
    Private Function GetClosedPathConnectivityList(ByRef inStartList As String, ByRef inLineId As Integer, ByRef inLins As cLines2D, ByRef inFlag() As Boolean, ByRef inPts As cPoints2D) As String
        Dim iCW As Double, iA1 As Double, iA2 As Double, iRot As Double, ip As Integer, iNextID As Integer
        Dim p0 As Integer, p1 As Integer
        If inStartList = "" Then
            If inStartList.Length > 300 Then
                Return inStartList
            End If
        End If
        If inLineId = 0 Then
            inStartList = ""
            Return inStartList
        End If
        inFlag(inLineId) = True
        p0 = CShort(inLins(inLineId).Pt1.Tag)
        p1 = CShort(inLins(inLineId).Pt2.Tag)
        Dim plistarr() As Integer, iBase As Integer, ip0 As Integer, ip1 As Integer
        plistarr = xApp.ParseListToArray(inStartList)
        For i As Integer = 1 To UBound(plistarr)
            If plistarr(i) = p0 Then ip0 = i
            If plistarr(i) = p1 Then ip1 = i
        Next
        ' Both ends already listed means the walk has come back to a visited point, so the list is
        ' complete.
        If ip0 > 0 And ip1 > 0 Then
            Return inStartList
        ElseIf ip0 = 0 Then
            iBase = p0 : ip = p1
        Else
            iBase = p1 : ip = p0
        End If
        inStartList = inStartList & " " & iBase
        ' Direction from the previous point to the new base point; its angle is the reference for
        ' the turn angles below.
        Dim iL As New cLine2D(inPts(ip), inPts(iBase))
        iA1 = iL.AngleDeg()
        Dim iID As String, iBasePt As sPoint2D
        iBasePt = inPts(iBase)
        iID = Trim(iBasePt.Tag)
        If iID <> "" Then
            plistarr = xApp.ParseListToArray(iID)
            If plistarr.GetUpperBound(0) < 200 Then
                For i As Integer = 1 To UBound(plistarr)
                    If plistarr(i) <> inLineId Then
                        iNextID = plistarr(i)
                        p0 = CShort(inLins(plistarr(i)).Pt1.Tag)
                        p1 = CShort(inLins(plistarr(i)).Pt2.Tag)
                        ' Each candidate is oriented away from the base point before its angle is
                        ' taken, so every angle measures the direction leaving iBase, however the
                        ' line is stored.
                        If p0 = iBase Then
                            ip0 = p0 : ip1 = p1
                        Else
                            ip0 = p1 : ip1 = p0
                        End If
                        iL = New cLine2D(inPts(ip0), inPts(ip1))
                        iA2 = iL.AngleDeg()
                        iRot = iA2 - iA1
                        ' iCW starts at 0, so only turns of zero or more update the running
                        ' maximum.
                        If iRot >= iCW Then iCW = iRot : iNextID = plistarr(i)
                    End If
                Next
                Try
                    GetClosedPathConnectivityList(inStartList, iNextID, inLins, inFlag, inPts)
                Catch ex As Exception
                    Return inStartList
                End Try
            Else
                Return inStartList
            End If
        Else
            Return inStartList
        End If
        ' Reached after the recursion finishes; the result travels through inStartList, not the
        ' return value.
        Return ""
    End Function

    ''' <summary>
    ''' Runs the same tag-and-drop loop as GetClosedLinePaths, optionally after setting every line's
    ''' direction with inIsCw. It returns the unique points, each with a Tag listing the lines that
    ''' meet there, and replaces Lines with iNLines.Duplicate.Lines.
    ''' </summary>
    Public Function GetConnectivityPoints(Optional ByRef inFixDirection As Boolean = True, Optional ByRef inIsCw As Boolean = True) As sPoint2D()
        Dim n As Integer, iPts As New cPoints2D(0), newPaths As Integer
        Dim todo As Integer, nUPts As Integer, i As Integer
        Dim iNLines As New cLines2D(0)
        If inFixDirection Then
            ' This loop uses the array bound directly; with an empty set it runs zero times.
            For i = 1 To Me.Lines.GetUpperBound(0)
                Me.Lines(i).SetLineDirection(inIsCw)
            Next
        End If
        Do
            todo = todo + 1
            iPts = GetUniquePoints()
            n = Count()
            nUPts = iPts.Count()
            For i = 1 To n
                With Me.Lines(i)
                    For k As Integer = 1 To nUPts
                        If .Pt1.CheckOnPoint(iPts(k)) Then
                            .Pt1.Tag = Str(k)
                            Exit For
                        End If
                    Next
                    For k As Integer = 1 To nUPts
                        If .Pt2.CheckOnPoint(iPts(k)) Then
                            .Pt2.Tag = Str(k)
                            Exit For
                        End If
                    Next
                    If Not .Pt1.Tag = .Pt2.Tag Then
                        newPaths = newPaths + 1
                        ReDim Preserve iNLines.Lines(newPaths)
                        iNLines(newPaths) = Me.Lines(i)
                    End If
                End With
            Next
            If iNLines.Count() >= Count() Or todo > 100 Then Exit Do
            Me.Lines = iNLines.Duplicate.Lines
            newPaths = 0
            ReDim iNLines.Lines(newPaths)
        Loop
        n = iNLines.Count()
        nUPts = iPts.Count()
        For k As Integer = 1 To nUPts
            iPts.Points(k).Tag = ""
            For i = 1 To n
                ' CShort parses tags such as " 3" back into point indices.
                If CShort(iNLines(i).Pt1.Tag) = k Or CShort(iNLines(i).Pt2.Tag) = k Then
                    iPts.Points(k).Tag = iPts(k).Tag & " " & Str(i)
                End If
            Next
        Next
        Me.Lines = iNLines.Duplicate.Lines
        For i = 1 To UBound(Me.Lines)
            Me.Lines(i).Pt1.Tag = Me.Lines(i).Pt1.Tag
        Next
        Return iPts.Points
    End Function

    ''' <summary>
    ''' Builds one chain for each line not yet joined, where the next line is always the first
    ''' unjoined line starting at the current line's end (FindPathLineOnRight). Each chain becomes a
    ''' polygon: the start of its first line, then the end of every line. Output stops once it holds
    ''' more than inMaxPaths polygons, so at most inMaxPaths + 1 are returned.
    ''' </summary>
    Public Function GetClosedPaths2(inMaxPaths As Integer) As cPolygons2D
        Dim iNPts As Integer, iNPG As Integer, N As Integer, imSt As String, ia() As Integer
        Dim PG(0) As String, ipt1 As sPoint2D, ipt2 As sPoint2D
        Dim io As Integer
        Dim iJoined() As Boolean
        iNPts = Count()
        ReDim iJoined(iNPts)
        For i As Integer = 1 To iNPts
            If Not iJoined(i) Then
                iJoined(i) = True
                iNPG = iNPG + 1
                ReDim Preserve PG(iNPG)
                imSt = Str(i)
                FindPathLineOnRight(imSt, i, iJoined)
                PG(iNPG) = imSt
            End If
        Next
        Dim iPG2 As New cPolygons2D(iNPG)
        iNPts = 0
        For i As Integer = 1 To iNPG
            imSt = PG(i)
            ia = xApp.ParseListToArray(imSt)
            N = UBound(ia)
            If N > 0 Then
                ipt1 = Lines(ia(1)).Pt1
                ipt2 = Lines(ia(N)).Pt2
                iNPts = iNPts + 1
                iPG2.Polygons(iNPts) = New cPolygon2D(0)
                ' N lines give N + 1 points; for a closed chain the last point repeats the first.
                iPG2.Polygons(iNPts).Points = New cPoints2D(N + 1)
                iPG2.Polygons(iNPts).Points(1) = Lines(ia(1)).Pt1
                For io = 1 To N
                    iPG2.Polygons(iNPts).Points(io + 1) = Lines(ia(io)).Pt2
                Next
                If iNPts > inMaxPaths Then Exit For
            End If
        Next
        ReDim Preserve iPG2.Polygons(iNPts)
        Return iPG2
    End Function

    ''' <summary>
    ''' Like GetClosedPaths2, but where several free lines start at one point,
    ''' FindPathLineOnRightNov2008 chooses by angle instead of taking the first. inTotCount is
    ''' shared by every chain in this call, so once about 1000 steps have been taken, later chains
    ''' stay at their starting line and produce no polygon.
    ''' </summary>
    Public Function GetClosedPathsNov2008(inMaxPaths As Integer) As cPolygons2D
        Dim iNPts As Integer, iNPG As Integer, N As Integer, imSt As String, ia() As String
        Dim PG(0) As String, ipt1 As sPoint2D, ipt2 As sPoint2D
        Dim io As Integer, inTotCount As Integer
        Dim iJoined() As Boolean
        iNPts = Count()
        ReDim iJoined(iNPts)
        For i As Integer = 1 To iNPts
            If Not iJoined(i) Then
                iJoined(i) = True
                iNPG = iNPG + 1
                ReDim Preserve PG(iNPG)
                imSt = Str(i)
                FindPathLineOnRightNov2008(imSt, i, iJoined, inTotCount)
                PG(iNPG) = imSt
            End If
        Next
        Dim iPG2 As New cPolygons2D(iNPG)
        iNPts = 0
        For i As Integer = 1 To iNPG
            imSt = PG(i)
            If Not imSt = "" Then
                ' Chains look like " 1| 4| 9". Split gives a 0-based array, so ia(0) holds the
                ' starting line and ia(1..N) the lines after it. Points therefore begin at the
                ' start of the second line and end at the last line's end, and for a closed chain
                ' the starting line becomes the closing edge. A chain of one line gives N = 0 and
                ' is skipped.
                ia = imSt.Split("|".ToCharArray)
                N = UBound(ia)
                If N > 0 Then
                    ipt1 = Lines(ia(1)).Pt1
                    ipt2 = Lines(ia(N)).Pt2
                    iNPts = iNPts + 1
                    iPG2.Polygons(iNPts) = New cPolygon2D(0)
                    iPG2.Polygons(iNPts).Points = New cPoints2D(N + 1)
                    iPG2.Polygons(iNPts).Points(1) = Lines(ia(1)).Pt1
                    For io = 1 To N
                        iPG2.Polygons(iNPts).Points(io + 1) = Lines(ia(io)).Pt2
                    Next
                    If iNPts > inMaxPaths Then Exit For
                End If
            End If
        Next
        ReDim Preserve iPG2.Polygons(iNPts)
        Return iPG2
    End Function

    ''' <summary>
    ''' Extends the chain from the end of line curIndex. A single candidate is taken directly. With
    ''' several candidates, each one's AngleDeg minus the current line's angle is brought into
    ''' 0..360, and the largest wins. Example: with the current line at 0° and candidates at 90° and
    ''' 270°, the values are 90 and 270, so the 270° line is chosen. Each step adds one to
    ''' inTotCount, and the walk stops once that exceeds 1000.
    ''' </summary>
    Private Overloads Sub FindPathLineOnRightNov2008(ByRef oldConList As String, ByRef curIndex As Integer, ByRef isJoined() As Boolean, ByRef inTotCount As Integer, Optional ByVal CheckTag As Boolean = True, Optional ByVal CheckHidden As Boolean = True, Optional ByVal CheckDispTag As Boolean = True)
        Dim nLns As Integer, i As Integer, j As Integer, Pt1 As sPoint2D, Pt2 As sPoint2D
        nLns = UBound(isJoined)
        Pt1 = Lines(curIndex).Pt1
        Pt2 = Lines(curIndex).Pt2
        Dim ipt As sPoint2D, ls() As Integer, ic As Integer, N2 As Double, ia() As Double, ms() As Integer
        Dim i2 As Integer, ii As Integer
        If inTotCount > 1000 Then Exit Sub
        For i = 1 To nLns
            If Not isJoined(i) Then
                ReDim ls(nLns)
                ipt = Lines(i).Pt1
                ' A step needs a free line whose Pt1 is on the current Pt2. Every free line
                ' leaving that point is then a candidate.
                If Pt2.CheckOnPoint(ipt) Then
                    ic = 0
                    For j = 1 To nLns
                        If Not j = curIndex Then
                            If Not isJoined(j) And Pt2.CheckOnPoint(Me.Lines(j).Pt1) Then
                                ic = ic + 1 : ls(ic) = j
                            End If
                        End If
                    Next
                    If ic = 1 Then
                        oldConList = oldConList & "|" & Str(i)
                        isJoined(i) = True
                        inTotCount = inTotCount + 1
                        FindPathLineOnRightNov2008(oldConList, i, isJoined, inTotCount)
                        Exit Sub
                    ElseIf ic > 1 Then
                        N2 = Me.Lines(curIndex).AngleDeg
                        ReDim ia(ic)
                        ReDim ms(ic)
                        For ii = 1 To ic
                            ia(ii) = Me.Lines(ls(ii)).AngleDeg() - N2
                            ms(ii) = ls(ii)
                            If ia(ii) < 0 Then ia(ii) = 360 + ia(ii)
                        Next
                        inTotCount = inTotCount + 1
                        ' Sorts the relative angles in ascending order and carries the line
                        ' indices along in ms, so ms(ic) is the line with the largest relative
                        ' angle.
                        System.Array.Sort(ia, ms, 1, ic)
                        i2 = ms(ic) : oldConList = oldConList & "|" & Str(i2) : isJoined(i2) = True
                        FindPathLineOnRightNov2008(oldConList, i2, isJoined, inTotCount)
                        Exit Sub
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Simplest chaining: appends the first unjoined line, by index, whose Pt1 lies on the current
    ''' line's Pt2, marks it joined and recurses, stopping when none is found. The list is
    ''' space-separated, and the return value is always "".
    ''' </summary>
    Private Function FindPathLineOnRight(ByRef oldConList As String, ByRef curIndex As Integer, ByRef isJoined() As Boolean, Optional ByVal CheckTag As Boolean = True, Optional ByVal CheckHidden As Boolean = True, Optional ByVal CheckDispTag As Boolean = True) As String
        Dim ipt As sPoint2D, i As Integer
        Dim nLns As Integer, Pt1 As sPoint2D, Pt2 As sPoint2D

        nLns = UBound(isJoined)
        Pt1 = Lines(curIndex).Pt1
        Pt2 = Lines(curIndex).Pt2
        For i = 1 To nLns
            If Not isJoined(i) Then
                ipt = Lines(i).Pt1
                If Pt2.CheckOnPoint(ipt) Then
                    oldConList = oldConList & " " & Str(i)
                    isJoined(i) = True
                    FindPathLineOnRight(oldConList, i, isJoined)
                    Return ""
                End If
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Extends a polyline forward from the current line's Pt2, using lines that touch that point at
    ''' either end. A line met at its Pt2 is reversed in place so that every line in the chain runs
    ''' start to end. Its index is appended and the walk recurses from it; only the first matching
    ''' line is followed.
    ''' </summary>
    Private Sub FindContLineOnRight(ByRef oldConList As String, ByRef curIndex As Integer, ByRef isJoined() As Boolean, Optional ByVal CheckTag As Boolean = True, Optional ByVal CheckHidden As Boolean = True, Optional ByVal CheckDispTag As Boolean = True)
        Dim nLns As Integer, i As Integer, N As Integer, Pt1 As sPoint2D, Pt2 As sPoint2D
        nLns = UBound(isJoined)
        Pt1 = Lines(curIndex).Pt1
        Pt2 = Lines(curIndex).Pt2
        Dim ipt1 As sPoint2D, ipt2 As sPoint2D
        For i = 1 To nLns
            If Not isJoined(i) Then
                ipt1 = Lines(i).Pt1 : ipt2 = Lines(i).Pt2
                If Pt2.CheckOnPoint(ipt1) OrElse Pt2.CheckOnPoint(ipt2) Then
                    N = 0
                    For j As Integer = 1 To nLns
                        If Not (j = curIndex) Then
                            If Pt2.CheckOnPoint(Me.Lines(j).Pt1) Or Pt2.CheckOnPoint(Me.Lines(j).Pt2) Then N = N + 1
                        End If
                    Next
                    If N >= 1 Then
                        If Pt2.CheckOnPoint(ipt2) Then ' this is fix for curves...
                            Me.Lines(i).Reverse
                        End If
                        oldConList = oldConList & " " & Str(i)
                        isJoined(i) = True
                        FindContLineOnRight(oldConList, i, isJoined)
                        Exit For
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirror of FindContLineOnRight working from the current line's Pt1. A line met at its Pt1 is
    ''' reversed so that its Pt2 meets the chain, and its index is put at the front of the list.
    ''' </summary>
    Private Sub FindContLineOnLeft(ByRef oldConList As String, ByRef curIndex As Integer, ByRef isJoined() As Boolean, Optional ByVal CheckTag As Boolean = True, Optional ByVal CheckHidden As Boolean = True, Optional ByVal CheckDispTag As Boolean = True)
        Dim nLns As Integer, i As Integer, N As Integer, Pt1 As sPoint2D, Pt2 As sPoint2D
        nLns = UBound(isJoined)
        Pt1 = Lines(curIndex).Pt1
        Pt2 = Lines(curIndex).Pt2
        Dim ipt1 As sPoint2D, ipt2 As sPoint2D
        For i = 1 To nLns
            If Not isJoined(i) Then
                ipt1 = Lines(i).Pt1 : ipt2 = Lines(i).Pt2
                If Pt1.CheckOnPoint(ipt1) OrElse Pt1.CheckOnPoint(ipt2) Then
                    N = 0
                    For j As Integer = 1 To nLns
                        If Not (j = curIndex) Then
                            If Pt1.CheckOnPoint(Me.Lines(j).Pt2) Or Pt1.CheckOnPoint(Me.Lines(j).Pt1) Then N = N + 1
                        End If
                    Next
                    If N >= 1 Then
                        If Pt1.CheckOnPoint(ipt1) Then ' this is fix for curves...
                            Me.Lines(i).Reverse
                        End If
                        oldConList = Str(i) & " " & oldConList
                        isJoined(i) = True
                        FindContLineOnLeft(oldConList, i, isJoined)
                        Exit For
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds one polyline for each line not yet joined by extending forward and then backward from
    ''' that line. The list of line indices becomes points: the first line's start, then every
    ''' line's end. Each point takes the Tag of the line that ends there, and the first point takes
    ''' the first line's Tag. Lines can be reversed in place along the way.
    ''' </summary>
    Public Function GetPolylinePaths(Optional ByVal CheckTag As Boolean = True, Optional ByVal CheckHidden As Boolean = True, Optional ByVal CheckDispTag As Boolean = True) As cPolyLines2D
        Dim iNPts As Integer, iNPG As Integer, N As Integer, imSt As String, ia() As Integer, Pg(0) As String
        Dim iJoined() As Boolean

        iNPts = Count()
        ReDim iJoined(iNPts)
        For i As Integer = 1 To iNPts
            If Not iJoined(i) Then
                iJoined(i) = True
                iNPG = iNPG + 1
                ReDim Preserve Pg(iNPG)
                imSt = Str(i)
                FindContLineOnRight(imSt, i, iJoined)
                FindContLineOnLeft(imSt, i, iJoined)
                Pg(iNPG) = imSt
            End If
        Next
        Dim iPG As New cPolyLines2D(iNPG)
        For i As Integer = 1 To iNPG
            imSt = Pg(i)
            ia = xApp.ParseListToArray(imSt)
            N = UBound(ia)
            If N > 0 Then
                iPG.PLines(i) = New cPolyLine2D(N + 1)
                iPG.PLines(i).Points = New cPoints2D(N + 1)
                iPG.PLines(i).Points(1) = Lines(ia(1)).Pt1
                iPG.PLines(i).Points.Points(1).Tag = Lines(ia(1)).Tag
                For io As Integer = 1 To N
                    iPG.PLines(i).Points(io + 1) = Lines(ia(io)).Pt2
                    iPG.PLines(i).Points.Points(io + 1).Tag = Lines(ia(io)).Tag
                Next
            End If
        Next
        Return iPG
    End Function

    ''' <summary>
    ''' Returns the X values where lines cross y = 0, in slots 1..count and optionally sorted; slot
    ''' 0 is unused. Lines along X are skipped.
    ''' </summary>
    Public Function GetIntersectionsWithXAxis(Optional inSort As Boolean = True) As Double()
        Dim [iN] As Integer, in1 As Integer
        Dim id() As Double
        [iN] = Count()
        ReDim id([iN])
        in1 = 0
        For i As Integer = 1 To [iN]
            If Not Lines(i).IsAlongX() Then
                ' Half-open test: one end at or below 0 and the other above. (0,-1)-(0,1) and
                ' (0,0)-(0,1) count, but (0,-1)-(0,0) does not, so a path crossing the axis at a
                ' shared vertex is counted once.
                If (Me.Lines(i).Pt1.Y <= 0 And Me.Lines(i).Pt2.Y > 0) _
                 Or (Me.Lines(i).Pt2.Y <= 0 And Me.Lines(i).Pt1.Y > 0) Then
                    in1 = in1 + 1
                    id(in1) = Lines(i).GetXForY(0)
                End If
            End If
        Next
        ReDim Preserve id(in1)
        If inSort Then System.Array.Sort(id, 1, in1)
        Return id
    End Function

    ''' <summary>
    ''' Cuts each line of this set at its crossings with inLines and at any inLines endpoint lying
    ''' on it within PointMerge. Each piece keeps the original line's Tag, LevelZ, Pt1 Tag and Pt1
    ''' Dia. With inCheckZLevel set, only lines at equal LevelZ are compared. inLines itself is not
    ''' modified, and nothing happens if either set is empty.
    ''' </summary>
    Public Sub DevideForLineIntersections(inLines As cLines2D, Optional inCheckZLevel As Boolean = False)
        Dim p(0) As sPoint2D, Ic As Integer
        Dim [iN] As Integer, iM As Integer, iK As Integer
        Dim Pts() As sPoint2D
        [iN] = Count()
        iM = inLines.Count()
        If iM > 0 And [iN] > 0 Then
            Try
                iK = ([iN] + iM) * 3
                ReDim Pts(iK)
                Dim iLNs() As cLine2D
                ReDim iLNs(iK * 12)
                Dim lrv As LineLineChecks
                For i As Integer = 1 To [iN]
                    iK = 0
                    For j As Integer = 1 To iM
                        If (inCheckZLevel AndAlso xApp.IsEqual(Me.Lines(i).LevelZ, inLines(j).LevelZ)) _
                            Or (Not inCheckZLevel) Then
                            ' p receives the crossing point in p(1), or, for overlapping segments,
                            ' every point up to UBound(p).
                            lrv = mVectors.SegmentIntersection2D(Me.Lines(i), inLines(j), p)
                            Select Case lrv
                                Case LineLineChecks.Intersect
                                    iK = iK + 1
                                    Pts(iK) = p(1)
                                Case LineLineChecks.Overlapped
                                    For k As Integer = 1 To UBound(p)
                                        iK = iK + 1
                                        Pts(iK) = p(k)
                                    Next
                                Case Else

                            End Select
                        End If
                    Next
                    For j As Integer = 1 To iM
                        If (inCheckZLevel AndAlso xApp.IsEqual(Me.Lines(i).LevelZ, inLines(j).LevelZ)) _
                         Or (Not inCheckZLevel) Then
                            ' Endpoints of inLines touching the line are added as cut points too,
                            ' so a line touched by another line's end is split there as well.
                            If Me.Lines(i).IsPointOnLine(inLines(j).Pt1, xApp.App.Tol.PointMerge) Then iK = iK + 1 : Pts(iK) = inLines(j).Pt1
                            If Me.Lines(i).IsPointOnLine(inLines(j).Pt2, xApp.App.Tol.PointMerge) Then iK = iK + 1 : Pts(iK) = inLines(j).Pt2
                        End If
                    Next
                    If iK > 0 Then
                        Dim spts() As sPoint2D
                        ReDim spts(iK)
                        For j As Integer = 1 To iK
                            spts(j) = Pts(j)
                        Next
                        Dim nlins() As cLine2D
                        nlins = Me.Lines(i).DivideByPointsOnLine(spts)
                        For j As Integer = 1 To nlins.GetUpperBound(0)
                            Ic = Ic + 1
                            ' Properties are copied from the uncut line onto each piece, so tags
                            ' and levels survive the split.
                            iLNs(Ic) = nlins(j) : iLNs(Ic).Pt1.Dia = Me.Lines(i).Pt1.Dia
                            iLNs(Ic).Pt1.Tag = Me.Lines(i).Pt1.Tag
                            iLNs(Ic).Tag = Me.Lines(i).Tag
                            iLNs(Ic).LevelZ = Me.Lines(i).LevelZ
                        Next
                    Else
                        Ic = Ic + 1
                        iLNs(Ic) = Me.Lines(i)
                    End If
                Next
                ReDim Preserve iLNs(Ic)
                Me.Lines = iLNs
                ' Removes pieces no longer than the merge tolerance, which cutting at nearly
                ' coincident points can produce.
                RemoveSmallLines(xApp.App.Tol.PointMerge)
            Catch ex As Exception
                Dim InT As Integer = 0
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Same cutting as DevideForLineIntersections, but each line is cut against every other line of
    ''' this set. Only pieces passing IsValid are kept, and no properties are copied onto them.
    ''' Buffers are sized up front from six times the line count, and a failure to allocate them
    ''' leaves the set unchanged.
    ''' </summary>
    Public Sub DevideForSelfIntersections(Optional ByVal inCheckZLevel As Boolean = False)
        Dim [iN] As Integer, iM As Integer, iK As Integer, ID As Integer
        [iN] = Count()
        iM = [iN] * 6 : iK = iM
        Dim iLNs() As cLine2D, Pts() As sPoint2D
        Try
            iK = iM
            ReDim Pts(iK)
            ReDim iLNs(iK * 12)
        Catch ex As Exception
            If xApp.ForTesting Then xApp.HandleException(ex, "For Testing", "DevideForSelfIntersections", ExceptionActions.AddToLog)
            Exit Sub
        End Try
        Try
            Dim p(0) As sPoint2D
            Dim lrv As LineLineChecks
            For i As Integer = 1 To [iN]
                iK = 0
                For j As Integer = 1 To [iN]
                    If Not (i = j) Then
                        If (inCheckZLevel AndAlso xApp.IsEqual(Me.Lines(i).LevelZ, Me.Lines(j).LevelZ)) _
                         Or (Not inCheckZLevel) Then
                            lrv = mVectors.SegmentIntersection2D(Me.Lines(i), Me.Lines(j), p)
                            Select Case lrv
                                Case LineLineChecks.Intersect
                                    iK = iK + 1
                                    Pts(iK) = p(1)
                                Case LineLineChecks.Overlapped
                                    For k As Integer = 1 To UBound(p)
                                        iK = iK + 1
                                        Pts(iK) = p(k)
                                    Next
                                Case Else

                            End Select
                        End If
                    End If
                Next
                For j As Integer = 1 To [iN]
                    If Not (i = j) Then
                        If (inCheckZLevel AndAlso xApp.IsEqual(Me.Lines(i).LevelZ, Me.Lines(j).LevelZ)) _
                         Or (Not inCheckZLevel) Then
                            If Me.Lines(i).IsPointOnLine(Me.Lines(j).Pt1, xApp.App.Tol.PointMerge) Then iK = iK + 1 : Pts(iK) = Me.Lines(j).Pt1
                            If Me.Lines(i).IsPointOnLine(Me.Lines(j).Pt2, xApp.App.Tol.PointMerge) Then iK = iK + 1 : Pts(iK) = Me.Lines(j).Pt2
                        End If
                    End If
                Next
                If iK > 0 Then
                    Dim spts() As sPoint2D
                    ReDim spts(iK)
                    For j As Integer = 1 To iK
                        spts(j) = Pts(j)
                    Next
                    Dim nlins() As cLine2D
                    nlins = Me.Lines(i).DivideByPointsOnLine(spts)
                    For j As Integer = 1 To nlins.GetUpperBound(0)
                        If nlins(j).IsValid() Then
                            ID = ID + 1
                            iLNs(ID) = nlins(j)
                        End If
                    Next
                Else
                    ID = ID + 1
                    iLNs(ID) = Me.Lines(i)
                End If
            Next
            ' Lines is replaced only after every line is cut, so an exception before this point
            ' leaves the original set.
            ReDim Preserve iLNs(ID)
            Me.Lines = iLNs
            RemoveSmallLines(xApp.App.Tol.PointMerge)
        Catch ex As Exception
            If xApp.ForTesting Then xApp.HandleException(ex, "For Testing", "DevideForSelfIntersections", ExceptionActions.AddToLog)
        End Try
    End Sub

    ''' <summary>
    ''' Each ordered pair (i, j) is tested, so every crossing is reported twice, once from each
    ''' line; overlaps are not included. Example: two crossing lines give two equal points. The
    ''' result is sized n·n and trimmed to the number found.
    ''' </summary>
    Public Function GetSelfIntersectionPoints(Optional inCheckZLevel As Boolean = False) As cPoints2D
        Dim [iN] As Integer, n As Integer
        [iN] = Count()
        n = [iN] * [iN]
        Dim p(0) As sPoint2D
        Dim iRes As New cPoints2D(n)
        n = 0
        For i As Integer = 1 To [iN]
            For j As Integer = 1 To [iN]
                If Not (i = j) Then
                    If (inCheckZLevel AndAlso xApp.IsEqual(Me.Lines(i).LevelZ, Me.Lines(j).LevelZ)) _
                     Or (Not inCheckZLevel) Then
                        Dim x As LineLineChecks
                        x = mVectors.SegmentIntersection2D(Lines(i), Lines(j), p)
                        If x = LineLineChecks.Intersect Then
                            n = n + 1
                            iRes.Points(n) = p(1)
                        Else

                        End If
                    End If
                End If
            Next
        Next
        ReDim Preserve iRes.Points(n)
        Return iRes
    End Function

    ''' <summary>
    ''' Distributes lines across the Y offsets inY(1..m), in order. For each offset, each unfinished
    ''' line is split with SplitByYOffset. Both or OnLine copies the whole line into the result and
    ''' finishes it. AbvOnly adds iL1 to the result and keeps iL2 as the line for the next offset,
    ''' which changes Me.Lines. BlwOnly leaves the line for later. Lines still unfinished after
    ''' every offset are checked once more against the last offset and added on BlwOnly or Both. The
    ''' result has room for m·n lines and is trimmed to the number added.
    ''' </summary>
    Public Function DevideByYOffsets(ByVal inY() As Double) As cLines2D
        Dim [iN] As Integer, icount As Integer, n As Integer
        [iN] = inY.GetUpperBound(0)
        n = Count()
        Dim iCh() As Boolean = New Boolean(n) {}
        Dim iRes As New cLines2D([iN] * n)
        Dim iL1 As New cLine2D, iL2 As New cLine2D, iL As New cLine2D
        For i As Integer = 1 To [iN]

            For j As Integer = 1 To n
                If Not iCh(j) Then
                    Select Case Me.Lines(j).SplitByYOffset(inY(i), iL1, iL2)
                        Case LineOffsetChecks.Both, LineOffsetChecks.OnLine
                            icount = icount + 1
                            iRes(icount) = Me.Lines(j).Duplicate
                            iCh(j) = True
                        Case LineOffsetChecks.AbvOnly
                            icount = icount + 1
                            iRes(icount) = iL1
                            Me.Lines(j) = iL2
                        Case LineOffsetChecks.BlwOnly
                    End Select

                End If
            Next j
        Next i
        For j As Integer = 1 To n
            If Not iCh(j) Then
                Select Case Me.Lines(j).SplitByYOffset(inY([iN]), iL1, iL2)
                    Case LineOffsetChecks.BlwOnly, LineOffsetChecks.Both
                        icount = icount + 1
                        iRes(icount) = Me.Lines(j).Duplicate
                        iCh(j) = True
                    Case Else
                End Select
            End If
        Next
        ReDim Preserve iRes.Lines(icount)
        Return iRes
    End Function


    ''' <summary>
    ''' Only live lines widen inBound.
    ''' </summary>
    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntities2D.UpdateBounds
        For i As Integer = 1 To Count()
            If Me.Lines(i).Alive Then Me.Lines(i).UpdateBounds(inBound)
        Next
    End Sub

    ''' <summary>
    ''' Interface form of RemoveDuplicate, keeping the first of each group matching at PointMerge;
    ''' it reports OK in every case.
    ''' </summary>
    Public Function RemoveDuplicates() As FunctionResponse Implements iGraphicEntities2D.RemoveDuplicates

        RemoveDuplicate()
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Same bubble sort as SortByAngle, keyed on the X, Y or W of each line's midpoint.
    ''' </summary>
    Public Function SortByMidPOint(Optional ByVal inSortBy As String = "X", Optional ByRef Descending As Boolean = False) As Boolean
        Dim n As Integer, changed As Integer, stop1 As Integer, loopi As Integer, lin1 As cLine2D
        Dim v1 As Double, v2 As Double
        n = Count()
        changed = n
        Do
            stop1 = changed - 1
            changed = 0
            For loopi = 1 To stop1
                Dim p1 As sPoint2D, p2 As sPoint2D
                p1 = Me.Lines(loopi).GetMidPoint()
                p2 = Me.Lines(loopi + 1).GetMidPoint()
                lin1 = Lines(loopi).Duplicate
                Select Case inSortBy
                    Case "X"
                        v1 = p1.X
                        v2 = p2.X
                    Case "Y"
                        v1 = p1.Y
                        v2 = p2.Y
                    Case "W"
                        v1 = p1.W
                        v2 = p2.W
                    Case Else
                End Select

                If (v1 > v2) Xor Descending Then
                    Lines(loopi) = Lines(loopi + 1).Duplicate
                    Lines(loopi + 1) = lin1
                    changed = loopi
                End If
            Next loopi
        Loop Until changed = 0
    End Function

    ''' <summary>
    ''' As SortByMidPOint, but keyed on each line's Pt1.
    ''' </summary>
    Public Function SortByStartPOint(Optional ByVal inSortBy As String = "X", Optional ByRef Descending As Boolean = False) As Boolean
        Dim n As Integer, changed As Integer, stop1 As Integer, loopi As Integer, lin1 As cLine2D
        Dim v1 As Double, v2 As Double
        n = Count()
        changed = n
        Do
            stop1 = changed - 1
            changed = 0
            For loopi = 1 To stop1
                Dim p1 As sPoint2D, p2 As sPoint2D
                p1 = Me.Lines(loopi).Pt1
                p2 = Me.Lines(loopi + 1).Pt1
                lin1 = Lines(loopi).Duplicate
                Select Case inSortBy
                    Case "X"
                        v1 = p1.X
                        v2 = p2.X
                    Case "Y"
                        v1 = p1.Y
                        v2 = p2.Y
                    Case "W"
                        v1 = p1.W
                        v2 = p2.W
                    Case Else
                End Select

                If (v1 > v2) Xor Descending Then
                    Lines(loopi) = Lines(loopi + 1).Duplicate
                    Lines(loopi + 1) = lin1
                    changed = loopi
                End If
            Next loopi
        Loop Until changed = 0
    End Function

    ''' <summary>
    ''' Applies to every line, dead or alive.
    ''' </summary>
    Public Sub SetDrawProps(inVal As sDrawProperties)
        For i As Integer = 1 To Count()
            Lines(i).DrawProps = inVal
        Next
    End Sub

    ''' <summary>
    ''' Exposes Count() under the interface.
    ''' </summary>
    Public Function Count1() As Integer Implements iGraphicEntities2D.Count
        Return Count()
    End Function

    ''' <summary>
    ''' Goes through the default property, so an index outside 1..Count() returns Nothing.
    ''' </summary>
    Public Function Item(Index As Integer) As iGraphicEntity2D Implements iGraphicEntities2D.Item
        Return Me(Index)
    End Function

    ''' <summary>
    ''' No range check here, so Index must lie in 1..Count().
    ''' </summary>
    Public Sub SetItemDrawProperties(Index As Integer, inProps As sDrawProperties) Implements iGraphicEntities2D.SetItemDrawProperties
        Lines(Index).DrawProps = inProps
    End Sub

    Public Sub SetItemTextProperties(Index As Integer, inProps As sTextProperties) Implements iGraphicEntities2D.SetItemTextProperties

    End Sub


    ''' <summary>
    ''' Sets DisplayTag on every line, dead or alive.
    ''' </summary>
    Public Sub AssignDispTag(inTag As String) Implements iGraphicEntities2D.AssignDispTag
        Dim N As Integer
        N = Count()
        For i As Integer = 1 To N
            Lines(i).DisplayTag = inTag
        Next
    End Sub

    ''' <summary>
    ''' Goes through the default property, so an index past Count() grows the array; inVal must be a
    ''' cLine2D or the cast fails.
    ''' </summary>
    Public Sub SetItem(Index As Integer, inVal As iGraphicEntity2D) Implements iGraphicEntities2D.SetItem
        Me(Index) = CType(inVal, cLine2D)
    End Sub

    Public Sub CopyCurrentToPrevious(inDx As Double, inDy As Double) Implements iGraphicEntities2D.CopyCurrentToPrevious

    End Sub

    Public Sub SetItemArrowProperties(Index As Integer, inAr1 As sArrowHead, inAr2 As sArrowHead) Implements iGraphicEntities2D.SetItemArrowProperties

    End Sub

    ''' <summary>
    ''' Leaves the single unused slot, so Count() becomes 0.
    ''' </summary>
    Public Sub Clear() Implements iGraphicEntities2D.Clear
        ReDim Lines(0)
    End Sub

    ''' <summary>
    ''' The upper bound equals the line count because slot 0 is unused; an unallocated array counts
    ''' as 0.
    ''' </summary>
    Public Overloads Function Count() As Integer
        If Not Lines Is Nothing Then
            Return Lines.GetUpperBound(0)
        Else
            Return 0
        End If
    End Function
End Class
End Namespace
