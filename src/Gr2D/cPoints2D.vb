' Keeps an ordered list of 2D points in a 1-based array whose slot 0 is never used, so the array's
' upper bound is the point count and an empty list is a one-slot array. Whole-set operations such
' as drawing, moving, scaling, rotating and flipping loop from 1 to Count and pass the work to
' each sPoint2D. Group flips first move the set so that the local axis or line passes through the
' origin, flip it, then undo the move. The list is saved in two ways: as XML, with a Count line
' and one node per point, and as a versioned stream holding the tag, the count and X/Y pairs. The
' duplicate-removal methods mark points through their Alive flag and then call Purge, which keeps
' only the live points, so Alive must be set on every point before Purge runs.
#Region "IMPORTS"
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
#End Region
Namespace Gr2D
    <cClassID("10825a5d-9c11-4fa8-92e6-595fd8132444")>
    Public Class cPoints2D : Implements iGraphicEntities2D, IComparable, IFileIO
#Region "VARIABLES"
        ''' <summary>
        ''' 1-based storage; element 0 is a placeholder that every loop skips, so GetUpperBound(0)
        ''' is the point count used throughout.
        ''' </summary>
        Public Points() As sPoint2D
        ''' <summary>
        ''' Node name used by the XML methods, which put in "Points2D" when it is empty; the stream
        ''' form also saves it.
        ''' </summary>
        Public XMLTag As String
#End Region
#Region "CONSTRUCTORS"
        ''' <summary>
        ''' An empty list is just the placeholder slot, giving Count = 0.
        ''' </summary>
        Public Sub New()
            ReDim Points(0)
        End Sub
        ''' <summary>
        ''' Gives inCount usable slots 1..inCount, each reset to the default point value.
        ''' </summary>
        Public Sub New(ByVal inCount As Integer)
            ReDim Points(inCount)
            For i As Integer = 1 To inCount
                Points(i) = Nothing
            Next
        End Sub
        ''' <summary>
        ''' inPts is read as 1-based, like this class: its element 0 is skipped and its upper bound
        ''' becomes Count.
        ''' </summary>
        Public Sub New(ByVal inPts() As sPoint2D)
            Dim j As Integer = inPts.GetUpperBound(0)
            ReDim Points(j)
            For i As Integer = 1 To j
                Points(i) = inPts(i)
            Next
        End Sub
        ''' <summary>
        ''' Row i gives point i, with column 1 as X and column 2 as Y; row 0 and column 0 are not
        ''' read, which matches the array GetArray returns.
        ''' </summary>
        Public Sub New(ByVal inCords(,) As Double)
            Dim j As Integer = inCords.GetUpperBound(0)
            ReDim Points(j)
            For i As Integer = 1 To j
                Points(i).X = inCords(i, 1)
                Points(i).Y = inCords(i, 2)
            Next
        End Sub
#End Region
#Region "FUNCTIONS"

        Public Function Initialize() As Boolean Implements IFileIO.Initialize
            Return True
        End Function

        ''' <summary>
        ''' Each point's IDName is rebuilt from its position by Str, which adds a leading space for
        ''' positive numbers (Str(3) is " 3"), so labels follow the current order.
        ''' </summary>
        Public Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) Implements iGraphicEntities2D.Draw2D
            For i As Integer = 1 To Count()
                Me.Points(i).IDName = Str(i)
                Points(i).Draw2D(inPaper, inViewer)
            Next
        End Sub
        Public Sub FlipAboutX()
            For i As Integer = 1 To Count()
                Points(i).FlipAboutX()
            Next
        End Sub
        Public Sub FlipAboutY()
            For i As Integer = 1 To Count()
                Points(i).FlipAboutY()
            Next
        End Sub
        ''' <summary>
        ''' Cosine and sine are worked out once, from inRz divided by xApp.PI180, and passed to
        ''' every point's two-argument Rotate; a zero angle returns straight away.
        ''' </summary>
        Public Sub Rotate(ByVal inRz As Double) Implements iGraphicEntities2D.Rotate
            If inRz = 0.0# Then Exit Sub
            Dim cx As Double = Math.Cos(inRz / xApp.PI180)
            Dim cy As Double = Math.Sin(inRz / xApp.PI180)
            For i As Integer = 1 To Count()
                Points(i).Rotate(cx, cy)
            Next
        End Sub
        ''' <summary>
        ''' Takes the cosine and sine already worked out, so the same rotation can be applied
        ''' without recomputing them.
        ''' </summary>
        Public Sub Rotate(ByVal inCx As Double, ByVal inCy As Double) Implements iGraphicEntities2D.Rotate
            For i As Integer = 1 To Count()
                Points(i).Rotate(inCx, inCy)
            Next
        End Sub
        Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Move
            For i As Integer = 1 To Count()
                Points(i).Move(inDx, inDy)
            Next
        End Sub
        Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Scale
            For i As Integer = 1 To Count()
                Points(i).Scale(inDx, inDy)
            Next
        End Sub
        Public Sub MirrorAboutX()
            For i As Integer = 1 To Count()
                Points(i).MirrorAboutX()
            Next
        End Sub
        Public Sub MirrorAboutY()
            For i As Integer = 1 To Count()
                Points(i).MirrorAboutY()
            Next
        End Sub
        ''' <summary>
        ''' Global axes flip each point in place. Local axes flip about the centre of the bounding
        ''' box: for X spanning 2..6, MidX is 4, so the points move to -2..2, are flipped, and are
        ''' moved back by 4. Any other axis value leaves the points unchanged.
        ''' </summary>
        Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutAxis
            Select Case inAxis
                Case FlipAxisTypes.GlobalY, FlipAxisTypes.GlobalX
                    For i As Integer = 1 To Count()
                        Me.Points(i).FlipAboutAxis(inAxis)
                    Next
                Case FlipAxisTypes.LocalX, FlipAxisTypes.LocalY
                    Dim b As New sBounds2D(0)
                    ' UpdateBounds fills b by reference from every point, so b must be fresh here.
                    UpdateBounds(b)
                    Me.Move(-b.MidX, -b.MidY)
                    For i As Integer = 1 To Count()
                        Me.Points(i).FlipAboutAxis(inAxis)
                    Next
                    Me.Move(b.MidX, b.MidY)
            End Select
        End Sub
        ''' <summary>
        ''' For a group flip, the line's first point is moved to the origin, the set is rotated by
        ''' the line's angle, flipped about global X, rotated back by the negative angle, and only
        ''' then moved back; the rotations turn about the origin, so the steps must be undone in
        ''' reverse order. Otherwise each point reflects itself through its own FlipAboutLine.
        ''' </summary>
        Public Sub FlipAboutLine(ByVal inLine As cLine2D, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutLine
            If inFlipAsGroup Then
                Dim ang As Double = inLine.AngleDeg()
                Me.Move(-inLine.Pt1.X, -inLine.Pt1.Y)
                Me.Rotate(ang)
                For i As Integer = 1 To Count()
                    Me.Points(i).FlipAboutAxis(FlipAxisTypes.GlobalX)
                Next
                Me.Rotate(-ang)
                Me.Move(inLine.Pt1.X, inLine.Pt1.Y)
            Else
                For i As Integer = 1 To Count()
                    Points(i).FlipAboutLine(inLine)
                Next
            End If
        End Sub
        Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse Implements iGraphicEntities2D.ReadFromGraphicFile
            Return Nothing
        End Function
        Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse Implements iGraphicEntities2D.WriteToGraphicFile
            Dim resp As FunctionResponse
            ' Points are renumbered exactly as in Draw2D before each writes its own record, so
            ' file IDs match the displayed labels.
            For i As Integer = 1 To Count()
                Me.Points(i).IDName = Str(i)
                Me.Points(i).WriteToGraphicFile(inGRF)
            Next
            Return resp
        End Function
        ''' <summary>
        ''' Writes a start node, a Count value line, each point's own node one tab deeper, and the
        ''' end node; ReadFromXML reads this back and skips the Count line.
        ''' </summary>
        Public Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) Implements iGraphicEntities2D.WriteToXML
            If Me.XMLTag = "" Then Me.XMLTag = "Points2D"
            Dim n As Integer = Count()
            Dim x As cXMLFile = inFile
            x.WriteNodeStart(Me.XMLTag, inTabs)
            x.WriteValueLine("Count", n, inTabs + 1)
            For i As Integer = 1 To n
                Points(i).WriteToXML(inFile, inTabs + 1)
            Next
            x.WriteNodeEnd(Me.XMLTag, inTabs)
            x = Nothing
        End Sub

        ''' <summary>
        ''' Reads what WriteToXML writes: every node other than Count is a point, read by the point itself.
        ''' </summary>
        Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) Implements iGraphicEntities2D.ReadFromXML
            If Me.XMLTag = "" Then Me.XMLTag = "Points2D"
            ' Clearing first makes a read replace the current points instead of adding to them.
            Me.Clear()
            Do Until inFile.EOF()
                inFile.ReadNextLine()
                Dim lTag As String = inFile.TagText
                ' Reading stops at the caller's end tag, at this list's own closing tag, or at end
                ' of file, whichever comes first.
                If lTag = inEndTag Or lTag = "/" & Me.XMLTag Then Exit Do
                ' The count is not taken from the Count line; it becomes the number of point nodes
                ' read, each added through Add.
                If lTag <> "" And lTag <> "Count" And Not lTag.StartsWith("/") Then
                    Dim aPt As New sPoint2D(0, 0)
                    aPt.XMLTag = lTag
                    ' The point reads lines up to its own closing tag, given by TagTextEnd, so the
                    ' outer loop picks up after that point's node.
                    aPt.ReadFromXML(inFile, inFile.TagTextEnd)
                    Me.Add(aPt)
                End If
            Loop
        End Sub
        Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        End Sub
        Public Sub Clip(ByVal inPg As cPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        End Sub
        Public Sub Clip(ByVal inRect As cRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        End Sub

        Public Sub ScaleToFitInRectangle(ByVal inRect As cRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntities2D.ScaleToFitInRectangle
        End Sub
#Region "IO"
        ''' <summary>
        ''' The read order must match WriteSelf exactly: ClassVersion, XMLTag, PointsCount, then X
        ''' and Y for each point. Only ClassVersion 1 is accepted.
        ''' </summary>
        Friend Sub ReadSelf(ByVal stream As IStreamRead) Implements IFileIO.ReadSelf
            'If stream is nothing, throw an nullreference exception 
            If stream Is Nothing Then Throw New cException(cException.eType.NullReference)
            Dim _version As Integer
            'always start reading with this line to begin the block 
            With stream
                .ReadStart()
                'always read the class version first
                .Read("ClassVersion", _version)
                'check the version of the class, and throw an exception if a version mismatch occurs 
                If _version <= 0 OrElse _version > 1 Then Throw New cException(cException.eType.VersionNotSupported)
                If _version <= 1 Then
                    Dim inCount As Integer = 0
                    Dim inPtType As String = ""
                    .Read("XMLTag", Me.XMLTag)
                    .Read("PointsCount", inCount)
                    ' The array is rebuilt at the stored size, so only X and Y come back and every
                    ' other point property keeps its default value.
                    ReDim Points(inCount)
                    For i As Integer = 1 To inCount
                        .Read("P.X", Points(i).X)
                        .Read("P.Y", Points(i).Y)
                    Next
                Else
                    Throw New cException(cException.eType.VersionNotSupported)
                End If
                .ReadEnd()
            End With
        End Sub
        ''' <summary>
        ''' Writes layout version 1. Only the tag, the count and the coordinates are kept, not draw
        ''' properties, W or other point data.
        ''' </summary>
        Friend Sub WriteSelf(ByVal stream As IStreamWrite) Implements IFileIO.WriteSelf
            'If stream is nothing, throw an nullreference exception 
            If stream Is Nothing Then Throw New cException(cException.eType.NullReference)
            'start writing the class 
            With stream
                .WriteStart(Me.GetType.ToString)
                'the first information to write is the version number 
                .Write("ClassVersion", 1)
                .Write("XMLTag", Me.XMLTag)
                .Write("PointsCount", Me.Count)
                For i As Integer = 1 To Count()
                    .Write("P.X", Points(i).X)
                    .Write("P.Y", Points(i).Y)
                Next
                .WriteEnd()
            End With
        End Sub
#End Region
#End Region
#Region "PROPERTIES"
        ''' <summary>
        ''' The getter returns the default point for any index outside 1..Count. The setter grows
        ''' the array when Index is past the end: with Count 3, setting Item(5) makes slot 4 a
        ''' default point. An Index of 0 or below is ignored.
        ''' </summary>
        Default Public Property Item(ByVal Index As Integer) As sPoint2D
            Get
                If Index > 0 And Index <= Count() Then
                    Return Me.Points(Index)
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As sPoint2D)
                If Index > 0 And Index <= Count() Then
                    Me.Points(Index) = value
                ElseIf Index > Count() Then
                    ReDim Preserve Me.Points(Index)
                    Me.Points(Index) = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gives "x1,y1,x2,y2," with a trailing comma, each number formatted by xApp.DblToStr; an
        ''' empty list gives "".
        ''' </summary>
        Public ReadOnly Property PointCordList() As String
            Get
                Dim out As String = ""
                For i As Integer = 1 To Me.Count()
                    out &= xApp.DblToStr(Me.Points(i).X) & "," & xApp.DblToStr(Me.Points(i).Y) & ","
                Next
                Return out
            End Get
        End Property

        Public ReadOnly Property CanSkip() As Boolean Implements IFileIO.CanSkip
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' The runtime type name, the same text WriteSelf passes to WriteStart.
        ''' </summary>
        Public ReadOnly Property ClassID As String Implements IFileIO.ClassID
            Get
                Return Me.GetType.ToString
            End Get
        End Property

        ''' <summary>
        ''' Same bounds rule as the Item getter, but the point is returned through the entity
        ''' interface.
        ''' </summary>
        Public Function Item1(ByVal Index As Integer) As iGraphicEntity2D Implements iGraphicEntities2D.Item
            If Index > 0 And Index <= Count() Then
                Return Me.Points(Index)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Runs the tolerance-based RemoveDuplicates and always reports OK.
        ''' </summary>
        Public Function RemoveDuplicates2() As FunctionResponse Implements iGraphicEntities2D.RemoveDuplicates
            Me.RemoveDuplicates()
            Return FunctionResponse.OK
        End Function
#End Region
#Region "OTHER GRAPHIC ENTITY FUNCTIONS"
        Public Sub SetItemDrawProperties(ByVal Index As Integer, ByVal inProps As sDrawProperties) Implements iGraphicEntities2D.SetItemDrawProperties
            ' There is no bounds check, so an index past the array's end throws
            ' IndexOutOfRangeException.
            Me.Points(Index).DrawProps = inProps
        End Sub
        Public Sub SetItemTextProperties(ByVal Index As Integer, ByVal inProps As sTextProperties) Implements iGraphicEntities2D.SetItemTextProperties
        End Sub
        Public Sub AssignDispTag(ByVal inTag As String) Implements iGraphicEntities2D.AssignDispTag
            For i As Integer = 1 To Count()
                Points(i).DisplayTag = inTag
            Next
        End Sub
        ''' <summary>
        ''' Returns PartailMatch only when obj is a cPoints2D with the same count and each point
        ''' lies within xApp.App.Tol.PointMerge of the point at the same position; otherwise it
        ''' returns None. Order matters, so the same points in a different order give None. A failed
        ''' cast is caught, which also gives None.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            Dim r As ObjectCompareResults = ObjectCompareResults.None
            Try
                Dim p As cPoints2D = CType(obj, cPoints2D)
                Dim n As Integer = Me.Count()
                If p.Count() = n Then
                    Dim x2 As Boolean = True
                    For i As Integer = 1 To n
                        Dim cp As sPoint2D = CType(p.Item(i), sPoint2D)
                        If cp.DistanceFromPoint(Me.Points(i)) > xApp.App.Tol.PointMerge Then x2 = False : Exit For
                    Next
                    If x2 Then r = ObjectCompareResults.PartailMatch
                End If
            Catch ex As Exception
            End Try
            Return r
        End Function

        Public Sub SetItem(ByVal Index As Integer, ByVal inVal As iGraphicEntity2D) Implements iGraphicEntities2D.SetItem
            ' Goes through the default property, so an index past the end grows the list.
            Me(Index) = CType(inVal, sPoint2D)
        End Sub
        Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.CopyCurrentToPrevious
        End Sub
        Public Sub SetItemArrowProperties(ByVal Index As Integer, ByVal inAr1 As sArrowHead, ByVal inAr2 As sArrowHead) Implements iGraphicEntities2D.SetItemArrowProperties
        End Sub
#End Region
#Region "PUBLIC FUNCTIONS"
        ''' <summary>
        ''' Maps the set into the trapezoid. The bounds cover the points and the trapezoid's
        ''' RefOrigin; the set is moved so its minimum corner sits at the origin and is scaled to
        ''' BotWidth by Height. Then it is sheared. With BotWidth 10, TopWidth 6, Height 5 and
        ''' TopOffset 2, point (10,5) becomes 10-(4/5)*5=6, then 6+0.4*5=8, and point (0,5) goes to
        ''' 2, while points with y=0 stay put. With zero width or height, Double division gives
        ''' infinite or NaN factors.
        ''' </summary>
        Public Sub FitInTrapezoid(ByVal inTrep As cTrapezoid2D)
            Dim b As New sBounds2D(0)
            UpdateBounds(b)
            inTrep.RefOrigin.UpdateBounds(b)
            Me.Move(-b.MinX, -b.MinY)
            Me.Scale(inTrep.BotWidth / b.Width(), inTrep.Height / b.Height)
            Dim dwdx = inTrep.BotWidth - inTrep.TopWidth
            For i As Integer = 1 To Me.Count
                Dim x As Double = Points(i).X
                Dim y As Double = Points(i).Y
                Dim dw As Double = dwdx * (x / inTrep.BotWidth)
                Points(i).X = x - (dw / inTrep.Height) * y
            Next
            Dim dxdy = inTrep.TopOffset / inTrep.Height
            For i As Integer = 1 To Me.Count
                Dim x As Double = Points(i).X
                Dim y As Double = Points(i).Y
                Points(i).X = x + dxdy * y
            Next
        End Sub
        Public Sub Clear() Implements iGraphicEntities2D.Clear
            ' Back to the placeholder slot only, so Count is 0.
            ReDim Points(0)
        End Sub
        ''' <summary>
        ''' Each point is copied with its own Duplicate and the XMLTag is carried over; an array of
        ''' Nothing gives an empty list.
        ''' </summary>
        Public Function Duplicate() As cPoints2D
            Dim out As New cPoints2D(0)
            If Points IsNot Nothing Then
                ReDim out.Points(Me.Count())
                For i As Integer = 1 To Me.Count()
                    out.Points(i) = Me.Points(i).Duplicate
                Next
                out.XMLTag = Me.XMLTag
            Else
                ReDim out.Points(0)
            End If
            Return out
        End Function
        ''' <summary>
        ''' Grows the array by one slot on every call, so adding n points one at a time copies the
        ''' array n times.
        ''' </summary>
        Public Sub Add(ByVal inPg As sPoint2D)
            Dim u As Integer = Me.Count() + 1
            ReDim Preserve Points(u)
            Points(u) = inPg
        End Sub
        Public Sub Add(ByVal inPgs As cPoints2D)
            ' The source count is read before resizing, and the points are read through inPgs's
            ' default Item and placed after the current last point.
            Dim cpt As Integer = inPgs.Count()
            Dim c As Integer = Me.Count()
            ReDim Preserve Points(c + cpt)
            For i As Integer = 1 To cpt
                Points(c + i) = inPgs(i)
            Next
        End Sub
        ''' <summary>
        ''' Puts inPts after position inIndex. For A,B,C with two new points X1,X2 at inIndex 1, the
        ''' back loop moves C, B and A to slots 5, 4 and 3, then slots 2 and 3 are overwritten,
        ''' giving A,X1,X2,B,C. When inIndex equals Count, nothing shifts and the points are
        ''' appended.
        ''' </summary>
        Public Sub Add(ByVal inPts As cPoints2D, ByVal inIndex As Integer)
            Dim ispts As Integer = inPts.Count()
            Dim ia As Integer = Me.Count()
            Dim ic As Integer = ia + ispts
            Dim di As Integer = -1
            ReDim Preserve Points(ic)
            If inIndex < ia Then
                For j As Integer = ia To inIndex Step -1
                    di += 1
                    Points(ic - di) = Points(j)
                Next
            End If
            For j As Integer = 1 To ispts
                Points(inIndex + j) = inPts(j)
            Next
        End Sub
        Public Function Count() As Integer Implements iGraphicEntities2D.Count
            ' The upper bound is the count because slot 0 is not a point; an array of Nothing
            ' counts as 0.
            If Me.Points IsNot Nothing Then Return Me.Points.GetUpperBound(0) Else Return 0
        End Function
        ''' <summary>
        ''' Stops at the first point whose CheckOnPoint accepts inPoint; the matching rule belongs
        ''' to sPoint2D.
        ''' </summary>
        Public Function CheckPointOnPoints(ByVal inPoint As sPoint2D) As Boolean
            Dim n As Integer = Count()
            Dim isget As Boolean = False
            For i As Integer = 1 To n
                If Points(i).CheckOnPoint(inPoint) Then
                    isget = True : Exit For
                End If
            Next
            Return isget
        End Function
        ''' <summary>
        ''' Converts to the zero-based PointF array that GDI+ calls take, so point i lands at index
        ''' i-1; an empty list gives a zero-length array.
        ''' </summary>
        Public Function PointsF() As PointF()
            Dim n As Integer = Me.Count()
            Dim pf(n - 1) As PointF
            For i As Integer = 1 To n
                pf(i - 1) = Me.Points(i).PtF
            Next
            Return pf
        End Function
        ''' <summary>
        ''' Passes the same bounds to each point in turn, so the caller supplies the starting bounds
        ''' and gets back the combined result.
        ''' </summary>
        Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntities2D.UpdateBounds
            If Points IsNot Nothing Then
                For i As Integer = 1 To Points.GetUpperBound(0)
                    Points(i).UpdateBounds(inBound)
                Next
            End If
        End Sub
        Public Sub SetDrawProps(ByVal inVal As sDrawProperties)
            For i As Integer = 1 To Count()
                Points(i).DrawProps = inVal
            Next
        End Sub
        Public Sub SetPointDia(ByVal inDia As Double)
            For i As Integer = 1 To Count()
                Points(i).Dia = inDia
            Next
        End Sub
        Public Sub AssignW(ByVal inW As Double)
            For i As Integer = 1 To Count()
                Points(i).W = inW
            Next
        End Sub
        ''' <summary>
        ''' Slots from the new end down to inAfterIndex+1 each take their left neighbour, then the
        ''' new point fills the gap. For A,B,C with inAfterIndex 1 this gives A,inPt,B,C, and
        ''' inAfterIndex 0 puts the point first.
        ''' </summary>
        Public Sub InsertPoint(ByVal inPt As sPoint2D, ByVal inAfterIndex As Integer)
            Dim n As Integer = Me.Count() + 1
            ReDim Preserve Points(n)
            For i As Integer = n To inAfterIndex + 1 Step -1
                Me.Points(i) = Me.Points(i - 1)
            Next
            Me.Points(inAfterIndex + 1) = inPt
        End Sub
        ''' <summary>
        ''' Shifts the later points left over inIndex and shrinks the array by one, so removing
        ''' index 2 from A,B,C leaves A,C. An index past Count does nothing.
        ''' </summary>
        Public Sub RemovePoint(ByVal inIndex As Integer)
            Dim n As Integer = Me.Count()
            If inIndex <= n Then
                For i As Integer = inIndex To n - 1
                    Me.Points(i) = Me.Points(i + 1)
                Next
                ReDim Preserve Me.Points(n - 1)
            End If
        End Sub
        ''' <summary>
        ''' An empty list returns Nothing, which becomes 0 as a Double.
        ''' </summary>
        Public Function AverageX() As Double
            Dim n As Integer = Me.Count()
            If n > 0 Then
                Dim tot As Double
                For i As Integer = 1 To Me.Count()
                    tot += Me.Points(i).X
                Next
                Return tot / n
            Else
                Return Nothing
            End If
        End Function
        Public Function AverageY() As Double
            Dim n As Integer = Me.Count()
            If n > 0 Then
                Dim tot As Double
                For i As Integer = 1 To Me.Count()
                    tot += Me.Points(i).Y
                Next
                Return tot / n
            Else
                Return Nothing
            End If
        End Function
        Public Function XForMaxY() As Double
        End Function
        Public Function XForMinY() As Double
        End Function
        Public Function YForMaxX() As Double
        End Function
        Public Function YForMinX() As Double
        End Function
        ''' <summary>
        ''' Returns the index of the smallest X; the strict comparison keeps the first of any tied
        ''' points. An empty list returns 0, and the search starts from Single.MaxValue.
        ''' </summary>
        Public Function GetLeftBotPointIndex() As Integer
            Dim farx As Double = Single.MaxValue
            For i As Integer = 1 To Me.Count()
                If Points(i).X < farx Then
                    farx = Points(i).X : GetLeftBotPointIndex = i
                End If
            Next
        End Function
        ''' <summary>
        ''' A bubble sort that repeats passes until one makes no swap (c stays 0). Equal keys are
        ''' never swapped, and Xor with Descending reverses the test: with o=5 and o1=3 in ascending
        ''' order the pair is swapped. Any other inSortBy leaves o and o1 at 0, so no swaps happen.
        ''' </summary>
        Public Sub SortByCordinate(Optional ByRef inSortBy As String = "X", Optional ByRef Descending As Boolean = False)
            Dim n As Integer = Me.Count()
            Dim c As Integer = 1
            Do Until c = 0
                Dim tot As Integer = n - 1
                c = 0
                For j As Integer = 1 To tot
                    Dim p1 As sPoint2D = Me.Points(j).Duplicate()
                    Dim o As Double, o1 As Double
                    Select Case inSortBy
                        Case "X"
                            o = p1.X : o1 = Me.Points(j + 1).X
                        Case "Y"
                            o = p1.Y : o1 = Me.Points(j + 1).Y
                        Case "W"
                            o = p1.W : o1 = Me.Points(j + 1).W
                        Case Else
                    End Select
                    If o <> o1 AndAlso ((o > o1) Xor Descending) Then
                        Me.Points(j) = Me.Points(j + 1).Duplicate
                        Me.Points(j + 1) = p1.Duplicate : c = j
                    End If
                Next
            Loop
        End Sub
        ''' <summary>
        ''' Builds a new array of the same size with the order reversed; slot 0 of the new array
        ''' holds the default point.
        ''' </summary>
        Public Sub Reverse()
            Dim n As Integer = Count()
            Dim tmp(n) As sPoint2D
            For i As Integer = 1 To n
                tmp(n - i + 1) = Points(i)
            Next
            Points = tmp
        End Sub
        Public Function GetUniqueOrdinates(inTol As Double, Optional inOrdinate As String = "X", Optional ByVal isSort As Boolean = True) As Double()
            Dim n As Integer = Count()
            Dim Ords(n) As Double
            Select Case inOrdinate
                Case "X"
                    For i = 1 To n
                        Ords(i) = Points(i).X
                    Next
                Case "Y"
                    For i = 1 To n
                        Ords(i) = Points(i).Y
                    Next
                Case "W"
                    For i = 1 To n
                        Ords(i) = Points(i).W
                    Next
                Case Else
            End Select
            ' Only indexes 1..n are sorted, so the unused slot 0 stays where it is before the
            ' array goes to xApp.RemoveDuplicatesFromArray.
            Array.Sort(Ords, 1, n)
            Ords = xApp.RemoveDuplicatesFromArray(Ords, True)
            Return Ords
        End Function
        ''' <summary>
        ''' Uses the same layout the two-dimensional constructor reads: row i holds X in column 1
        ''' and Y in column 2.
        ''' </summary>
        Public Function GetArray() As Double(,)
            Dim n = Count()
            Dim Ords(n, 2) As Double
            For i = 1 To n
                Ords(i, 1) = Points(i).X : Ords(i, 2) = Points(i).Y
            Next
            Return Ords
        End Function
        Public Function GetUniquePoints(inTol As Double) As cPoints2D
            ' Works on a copy, so this list keeps all of its points.
            Dim p As cPoints2D = Me.Duplicate()
            p.RemoveDuplicatesWithoutCloseCheck(inTol)
            Return p
        End Function
        ''' <summary>
        ''' Only runs for more than two points. Each live point is compared with the next three
        ''' (point 1 with points 2 to 4), so matching points farther apart survive. Of a matching
        ''' pair the one with the larger W is dropped, and on a tie the later one is dropped. If the
        ''' first and last points matched before the purge, a copy of the first point is added at
        ''' the end when they no longer match, so the shape stays closed.
        ''' </summary>
        Public Sub RemoveDuplicates()
            Dim n = Count()
            If n > 2 Then
                Dim ClosedPoly As Boolean
                If Points(1).DistanceFromPoint(Points(n)) <= xApp.App.Tol.PointMerge Then ClosedPoly = True
                For i As Integer = 1 To n
                    Points(i).Alive = True
                Next
                Dim ti As Integer
                For i As Integer = 1 To n
                    If Points(i).Alive Then
                        ti = i + 3 : If ti > n Then ti = n
                        For j As Integer = i + 1 To ti
                            If Points(j).Alive Then
                                If Points(i).CheckOnPoint(Points(j)) Then
                                    If Points(i).W <= Points(j).W Then Points(j).Alive = False Else Points(i).Alive = False
                                End If
                            End If
                        Next
                    End If
                Next
                Purge()
                If ClosedPoly Then
                    n = Count()
                    If Points(1).DistanceFromPoint(Points(n)) > xApp.App.Tol.PointMerge Then ReDim Preserve Points(n + 1) : Points(n + 1) = Points(1)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Every pair is checked. A live earlier point removes each later point within inTol, and a
        ''' point that is already removed cannot remove others.
        ''' </summary>
        Public Sub RemoveDuplicatesWithoutCloseCheck(ByVal inTol As Double)
            Dim n As Integer = Count()
            For i As Integer = 1 To n
                Points(i).Alive = True
            Next
            Dim d As Double
            For i As Integer = 1 To n
                If Points(i).Alive Then
                    For j As Integer = i + 1 To n
                        If Points(j).Alive Then
                            d = Points(j).DistanceFromPoint(Points(i))
                            If d <= inTol Then Points(j).Alive = False
                        End If
                    Next
                End If
            Next
            Purge()
        End Sub
        ''' <summary>
        ''' Only neighbours are compared, and only from a live point. For A, B near A, and C near B
        ''' but not A, B is dropped; the step from B is then skipped, so C is kept.
        ''' </summary>
        Public Sub RemoveDuplicateAdjacantPoints(inTol As Double)
            Dim n As Integer = Count()
            Dim d As Double
            For i As Integer = 1 To n
                Points(i).Alive = True
            Next
            For i As Integer = 1 To n - 1
                If Points(i).Alive Then
                    d = Points(i + 1).DistanceFromPoint(Points(i))
                    If d <= inTol Then
                        Points(i + 1).Alive = False
                    End If
                End If
            Next
            Purge()
        End Sub
        ''' <summary>
        ''' Each live point from 1 to n-1 removes the later points within inTol, but only up to n-1,
        ''' so the last point is never marked and always survives.
        ''' </summary>
        Public Sub RemoveNearbyPoints(inTol As Double)
            Dim n As Integer = Count()
            Dim d As Double
            For i As Integer = 1 To n
                Points(i).Alive = True
            Next
            For i As Integer = 1 To n - 1
                If Points(i).Alive Then
                    For j As Integer = i + 1 To n - 1
                        d = Points(j).DistanceFromPoint(Points(i))
                        If d <= inTol Then
                            Points(j).Alive = False
                        End If
                    Next
                End If
            Next
            Purge()
        End Sub
        ''' <summary>
        ''' Copies each live point, through its Duplicate, into a new array and trims that array to
        ''' the live count. Alive must have been set on every point first, as each duplicate-removal
        ''' method does.
        ''' </summary>
        Public Sub Purge()
            Dim c As Integer
            Dim pts(0) As sPoint2D
            Dim n As Integer = Me.Count()
            ReDim pts(n)
            For i As Integer = 1 To Me.Count()
                If Points(i).Alive Then
                    c += 1 : pts(c) = Points(i).Duplicate()
                End If
            Next
            ReDim Preserve pts(c)
            Points = pts
        End Sub
#End Region
    End Class
End Namespace
