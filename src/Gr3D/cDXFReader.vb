' Reads a text DXF drawing, made of alternating group-code and value lines, into one array of
' records per type, and builds geometry from them on request. Option Compare Text makes every
' string = and Select Case here ignore case, so section and entity names match in any case.
' ReadNativeModel opens the file, looks for the LAYER table and then the ENTITIES section, and
' hands control to ReadLayers and ReadEntities, which dispatch to one reader per entity type. All
' readers share the file number and the current line in myExp, and they advance only through
' ReadNextLine. An entity reader normally stops on the group 0 line that ends its record, so the
' next reader picks up from there. GetGeometricMode, GetLayerNames and GetEntityNames only give
' results after ReadNativeModel has run.
Option Compare Text

Imports System.Drawing
Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.LorvoLix.Gr2D
Imports ZENLELIX.LorvoLix.Gr3D
Imports ZENLELIX.ZENLELIXCommon

Namespace Gr3D
<cClassID("03d18479-8aab-4972-9394-654a1a0bf9d4")> Public Class cDXFReader
    Inherits cGraphicFileReader

    ''' <summary>
    ''' Holds the line last read by ReadNextLine, including the leading space it adds. Every reader
    ''' tests and consumes it, so the readers must follow the order of lines in the file.
    ''' </summary>
    Private myExp As String = ""
    ''' <summary>
    ''' Set when ReadNativeModel finishes. Until then, GetGeometricMode returns an empty model.
    ''' </summary>
    Private myModelAvailable As Boolean = False
    ''' <summary>
    ''' Counts every line read and is reported as the current line in FileReadProgress.
    ''' </summary>
    Private myCounter As Integer = 0
    ''' <summary>
    ''' Counts the lines read since the last progress event and is reset when the event fires.
    ''' </summary>
    Private myLineProgCounter As Integer
    ''' <summary>
    ''' The progress total is estimated from the file size, so the current line can run past it.
    ''' </summary>
    Private myLinesEstimate As Integer
    Private myLineCountStep As Integer

    ''' <summary>
    ''' Each count equals the upper bound of its array below, because a reader increments the count
    ''' and then does ReDim Preserve to it.
    ''' </summary>
    Private myLayerCount As Integer = 0
    Private myPointCount As Integer = 0
    Private myLineCount As Integer = 0
    Private myPLineCount As Integer = 0
    Private myCircleCount As Integer = 0
    Private my3DFaceCount As Integer = 0
    Private myMTextCount As Integer = 0

    ''' <summary>
    ''' Slot 0 of each array is an unused placeholder, and records start at 1.
    ''' </summary>
    Private dxfLayers() As sDxfLayer
    Private dxfPoints() As sDXFPoint
    Private dxfLines() As sDxfLine
    Private dxfPLines() As sDxfPLine
    Private dxfCircles() As sDXFCircle
    Private dxfMTexts() As sDXFMText
    Private dxfTDFaces() As sDxfTDFace
    ''' <summary>
    ''' Indexed by DXF color number. ReadLayers looks up a layer's group 62 value here.
    ''' </summary>
    Private dxfColors() As Color

    Private Structure sDXFPoint
        Public X, Y, Z As Double
        Public Color As Integer
        Public Layer As String
        Public No As Integer
        Public Handle As String
        Public Function ToPoint3D() As sPoint3D
            Return New sPoint3D(X, Y, Z)
        End Function
    End Structure

    Private Structure sDxfLine
        Public Pt1, Pt2 As sDXFPoint
        Public Layer, Handle As String
        Public No, Color As Integer
        ''' <summary>
        ''' Builds the line from both end points and tags it with the layer name, trimmed of the
        ''' space that ReadNextLine adds.
        ''' </summary>
        Public Function ToLine3D() As sGMLine
            Return New sGMLine(Pt1.ToPoint3D, Pt2.ToPoint3D, "") With {.Tag = Trim(Layer)}
        End Function
    End Structure

    Private Structure sDxfPLine
        Public Pts() As sDXFPoint
        Public Layer, Handle As String
        Public No As Integer
        Public Closed As Boolean
        Public Color As Integer
        ''' <summary>
        ''' Pts must be set, which ReadPLine does on group 90 or the first group 10. Slot 0 is
        ''' skipped: three vertices give Pts(0 To 3), a path created with 3, and Points(1) to
        ''' Points(3) filled. The tag keeps the stored layer name, leading space included.
        ''' </summary>
        Public Function ToGMath() As sGMPath
            Dim n As Integer = Pts.GetUpperBound(0)
            Dim myPoly As New sGMPath(n)
            For i As Integer = 1 To n
                myPoly.Points(i) = Pts(i).ToPoint3D
            Next
            myPoly.Tag = Layer
            Return myPoly
        End Function
    End Structure

    Private Structure sDXFCircle
        Public Center As sDXFPoint
        Public Rad As Double
        Public Layer, Handle As String
        Public No As Integer
        ''' <summary>
        ''' Only the radius and Center.X and Center.Y reach the 2D circle; Center.Z is dropped.
        ''' </summary>
        Public Function ToCircle2D() As cCircle2D
            Return New cCircle2D(Rad, Center.X, Center.Y)
        End Function
        Public Function ToPolygon(ByVal inPtCount As Integer) As cPolygon2D
            Dim C2D As cCircle2D = ToCircle2D()
            Dim p As New cPolygon2D(inPtCount)
            ' Samples inPtCount points from the circle to form the outline, which is left
            ' unfilled.
            p.Points = C2D.GetPoints(inPtCount, True, True)
            p.DrawProps.Filled = False
            Return p
        End Function
    End Structure

    ''' <summary>
    ''' CurrentLine is myCounter and TotalLines is the size-based estimate, so the ratio can go
    ''' above one near the end.
    ''' </summary>
    Public Event FileReadProgress(ByVal CurrentLine As Integer, ByVal TotalLines As Integer)

    Private Structure sDXFMText
        Public RefPt As sDXFPoint
        Public Angle, Size As Double
        Public Text As String
        Public Layer As String
        Public RectW, RectH As Double
        Public Align As Double
    End Structure

    Private Structure sDxfLayer
        Public Name, Handle As String
        Public Color As Color
        ''' <summary>
        ''' Holds the raw group 62 number, which is kept even when no color lookup was made.
        ''' </summary>
        Public ColorID As Integer
    End Structure

    Private Structure sDxfTDFace
        Public Pt1, Pt2, pt3, pt4 As sDXFPoint
        Public Layer, Handle As String
        Public No, Color As Integer
    End Structure

    ''' <summary>
    ''' Each array starts with a single unused slot 0, so GetUpperBound works before anything is
    ''' read. The counters start again at 0, so one reader can read file after file.
    ''' </summary>
    Private Function Initialize() As FunctionResponse
        Dim low As Integer = 0
        myCounter = 0 : myLayerCount = 0 : myPointCount = 0 : myLineCount = 0
        myPLineCount = 0 : myCircleCount = 0 : my3DFaceCount = 0 : myMTextCount = 0
        ReDim dxfLayers(low)
        ReDim dxfPoints(low)
        ReDim dxfLines(low)
        ReDim dxfPLines(low)
        ReDim dxfCircles(low)
        ReDim dxfMTexts(low)
        ReDim dxfTDFaces(low)
        Call InitializeACADColors()
    End Function

    Public Overrides Function ReadNativeModel(ByVal inFileName As String) As FunctionResponse
        Call Initialize()
        myFileName = inFileName
        ' FreeFile gives an unused file number. Every reader reads through this number via
        ' myFileNo.
        myFileNo = FreeFile()
        FileOpen(myFileNo, inFileName, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1)
        Dim ln As Long = FileLen(inFileName)
        ' Assumes about 25 bytes per line and rounds the Double quotient to Integer. 50,000 bytes
        ' give 2,000 lines and a step of 20; 1,000 bytes give 40 lines and a step of 0.
        myLinesEstimate = ln / 25
        myLineCountStep = myLinesEstimate / 100
        myLineProgCounter = 0

        ' Skips the group code and value after TABLE to reach the table name. It stops after the
        ' first LAYER table, or reads the ENTITIES section when that comes first (a file without
        ' tables).
        Do While Not EOF(myFileNo)
            Call ReadNextLine()
            ' ReadEntities starts on the ENTITIES line itself, which matches none of its cases,
            ' and then reads on.
            If myExp = "ENTITIES" Or myExp = " ENTITIES" Then ReadEntities() : Exit Do
            If myExp = "TABLE" Or myExp = " TABLE" Then
                ReadNextLine()
                ReadNextLine()
                If myExp = "LAYER" Or myExp = " LAYER" Then
                    ReadNextLine()
                    ' ReadLayers returns at ENDTAB or at end of file. The scan then goes to the
                    ' second loop without looking for more tables.
                    ReadLayers()
                    Exit Do
                End If
            End If
        Loop

        ' Picks up where the layer scan stopped.
        Do Until EOF(myFileNo)
            Call ReadNextLine()
            ' A SECTION line is followed by group code 2 and the section name, so two reads put
            ' myExp on the name.
            If myExp = "SECTION" Or myExp = " SECTION" Then
                Call ReadNextLine()
                Call ReadNextLine()
                If myExp = "ENTITIES" Or myExp = " ENTITIES" Then
                    ' Any further ENTITIES section is read as well, and its entities add to the
                    ' same arrays.
                    Call ReadEntities()
                End If
            End If
        Loop

        FileClose(myFileNo)
        ' Set even when no layer or entity was found.
        myModelAvailable = True
        Return FunctionResponse.OK
    End Function

    Private Function ReadEntities() As FunctionResponse
        ' Each pass checks the current line as an entity name. A matched reader consumes its
        ' record and stops on the closing group 0, and the ReadNextLine at the bottom moves onto
        ' the next entity's name.
        Do While Not EOF(myFileNo)
            ' Trim removes the space that ReadNextLine adds.
            Select Case myExp.Trim
                Case "ENDSEC"
                    Exit Do
                ' POINT and 3DFACE match but read nothing. Their data lines are passed over one by
                ' one, like those of any unknown entity.
                Case "POINT"
                Case "LWPOLYLINE"
                    Call ReadPLine()
                Case "LINE"
                    Call ReadLine()
                Case "CIRCLE"
                    Call ReadCircle()
                Case "MTEXT"
                    Call ReadMText()
                Case "3DFACE"
            End Select
            Call ReadNextLine()
        Loop
    End Function

    Public Overrides Function GetLayerNames() As String()
        ' The array is sized myLayerCount + 1 with slot 0 left Nothing: two layers give arr(0 To
        ' 2), with names in 1 and 2.
        Dim arr(myLayerCount) As String
        For i As Integer = 1 To myLayerCount
            arr(i) = Trim(dxfLayers(i).Name)
        Next
        Return arr
    End Function

    Public Overrides Function GetEntityNames() As String()
        Dim low As Integer = 0
        ' Starts with one Nothing slot at 0, so callers read names from index 1. When nothing was
        ' read, only that slot is returned.
        Dim myList(low) As String

        If myPointCount > 0 Then AddToList(myList, "Points")
        If myLineCount > 0 Then AddToList(myList, "Lines")
        If myPLineCount > 0 Then AddToList(myList, "Polylines")
        ' Circles and 3D faces are listed together under one name.
        If (myCircleCount + my3DFaceCount) > 0 Then AddToList(myList, "Polygon Faces")
        If myMTextCount > 0 Then AddToList(myList, "Text Items")
        Return myList
    End Function

    ''' <summary>
    ''' ByRef lets the grown array replace the caller's. Each call copies the array into one more
    ''' slot.
    ''' </summary>
    Private Sub AddToList(ByRef inList() As String, ByVal inVal As String)
        Dim n As Integer = inList.GetUpperBound(0) + 1
        ReDim Preserve inList(n)
        inList(n) = inVal
    End Sub

    ''' <summary>
    ''' Linear search from index 1 that skips slot 0, with the comparison ignoring case. An array
    ''' holding only slot 0 gives False.
    ''' </summary>
    Private Function CheckItemExits(ByVal inLayer As String, ByVal inLayers() As String) As Boolean
        Dim n As Integer = inLayers.GetUpperBound(0)
        Dim myBool As Boolean = False
        For i As Integer = 1 To n
            If inLayer = inLayers(i) Then
                myBool = True
                Exit For
            End If
        Next
        Return myBool
    End Function

    Public Overrides Function GetGeometricMode() As sGeomModel
        Dim myModel As New sGeomModel
        If myModelAvailable Then
            ' The model is named after the file name without its folder.
            Dim FileName As String = IO.Path.GetFileName(myFileName)
            myModel = New sGeomModel(FileName)

            ' Only lines become entities. Positions 1 through myLineCount are filled from the
            ' matching records.
            Dim gmLines As New sGMEntities(myLineCount)
            For i As Integer = 1 To myLineCount
                gmLines(i) = dxfLines(i).ToLine3D
            Next
            myModel.Entities = gmLines
        Else

        End If

        ' Returns the default model when no file has been read.
        Return myModel
    End Function

    ''' <summary>
    ''' Names are compared as stored, with the leading space that ReadNextLine adds, so the caller
    ''' must pass the name in that form. Case is ignored.
    ''' </summary>
    Private Function GetDrawPeopsFromLayer(ByVal inLayerName As String) As sDrawProperties
        Dim n As Integer = dxfLayers.GetUpperBound(0)
        Dim myDrawP As New sDrawProperties(Color.Black, 1)

        For i As Integer = 1 To n
            If dxfLayers(i).Name = inLayerName Then
                myDrawP.LineColor = dxfLayers(i).Color
                ' A pure white layer is drawn black whatever its alpha; for example, a layer color
                ' of 255,255,255 becomes Color.Black.
                If myDrawP.LineColor.R = &HFF And myDrawP.LineColor.G = &HFF And myDrawP.LineColor.B = &HFF Then
                    myDrawP.LineColor = Color.Black
                End If
                Return myDrawP
            End If
        Next
        ' An unknown layer gives Nothing, not the black default built above.
        Return Nothing
    End Function

    ''' <summary>
    ''' Every line gets one leading space, so " 0" matches a raw line "0" and "  0" matches " 0". A
    ''' group code right-justified to three places, as CAD programs write it ("  0", " 10"), loses one
    ''' leading space first. Stored handles and layers keep the added space.
    ''' </summary>
    Private Function ReadNextLine() As String
        myCounter += 1
        ' LineInput throws at end of file, which ReadLayers catches.
        myExp = LineInput(myFileNo)
        If myExp.Length = 3 AndAlso myExp.StartsWith(" ") Then myExp = myExp.Substring(1)
        myExp = " " & myExp
        myLineProgCounter += 1
        ' With a step of 20, the counter reaches 21 before the event fires, so events come every
        ' 21 lines. With a step of 0, every line fires one.
        If myLineProgCounter > myLineCountStep Then
            RaiseEvent FileReadProgress(myCounter, myLinesEstimate)
            myLineProgCounter = 0
        End If
        ' Returning myExp lets a caller store a value line in one statement.
        Return myExp
    End Function

    ''' <summary>
    ''' Called with myExp on the line after the table name, and stops at ENDTAB. Each LAYER record
    ''' collects groups 5, 2 and 62 until the next group code 0.
    ''' </summary>
    Private Sub ReadLayers()
        Do Until EOF(myFileNo)
            If myExp.Trim = "ENDTAB" Then Exit Sub
            If myExp.Trim = "LAYER" Then
                Dim myCol As Integer
                myLayerCount += 1
                ReDim Preserve dxfLayers(myLayerCount)
                While Not EOF(myFileNo)
                    Call ReadNextLine()
                    If myExp = " 0" Or myExp = "  0" Then Exit While
                    If myExp = " 5" Or myExp = "  5" Then dxfLayers(myLayerCount).Handle = ReadNextLine()
                    If myExp = " 2" Or myExp = "  2" Then dxfLayers(myLayerCount).Name = ReadNextLine()
                    If myExp = " 62" Or myExp = "  62" Then
                        Call ReadNextLine()
                        ' CType accepts the leading space but throws on a value that is not a
                        ' whole number.
                        myCol = CType(myExp, Integer)
                        dxfLayers(myLayerCount).ColorID = myCol
                        ' If the color number is above the table's range, or there is no table,
                        ' Color keeps its default while ColorID still holds the number.
                        If dxfColors IsNot Nothing AndAlso myCol <= dxfColors.GetUpperBound(0) Then
                            ' Zero and negative numbers, for example -3, fall back to entry 2.
                            If myCol > 0 Then
                                dxfLayers(myLayerCount).Color = dxfColors(myCol)
                            Else
                                dxfLayers(myLayerCount).Color = dxfColors(2)
                            End If
                        End If
                    End If
                End While
            End If
            ' After a record, this read moves from its closing group 0 onto the next record's type
            ' name. It also throws when the inner loop stopped at end of file, and the catch ends
            ' the scan there.
            Try
                Call ReadNextLine()
            Catch ex As Exception
                Exit Sub
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Reads one POINT record into the next dxfPoints slot and advances the caller's counter
    ''' through ByRef. The loop runs while File1 has lines.
    ''' </summary>
    Private Sub ReadPoint(ByRef File1 As Integer, ByRef file2 As Integer, ByRef pointCounter As Integer, ByRef Counter As Integer)
        pointCounter += 1
        ReDim Preserve dxfPoints(pointCounter)
        dxfPoints(pointCounter).No = pointCounter
        While Not EOF(File1)
            Call ReadNextLine()
            If myExp = " 0" Or myExp = "  0" Then Exit While
            If myExp = " 5" Or myExp = "  5" Then dxfPoints(pointCounter).Handle = ReadNextLine()
            If myExp = " 8" Or myExp = "  8" Then dxfPoints(pointCounter).Layer = ReadNextLine()
            If myExp = " 62" Or myExp = "  62" Then
                Call ReadNextLine()
                dxfPoints(pointCounter).Color = CType(myExp, Integer)
            End If
            If myExp = " 10" Or myExp = "  10" Then
                Call ReadNextLine()
                ' Val reads the number with a period as decimal separator in any locale and skips
                ' spaces, so " 12.5" gives 12.5. Text that does not start with a number gives 0.
                dxfPoints(pointCounter).X = Val(myExp)
            End If
            If myExp = " 20" Or myExp = "  20" Then
                Call ReadNextLine()
                dxfPoints(pointCounter).Y = Val(myExp)
            End If
            If myExp = " 30" Or myExp = "  30" Then
                Call ReadNextLine()
                dxfPoints(pointCounter).Z = Val(myExp)
            End If
        End While
    End Sub

    ''' <summary>
    ''' Reads one LINE record: codes 10, 20 and 30 give the start point, and 11, 21 and 31 give the
    ''' end point. Missing codes leave 0. For example, raw lines " 10", "1.5", " 20", "2" make the
    ''' start point (1.5, 2, 0).
    ''' </summary>
    Private Sub ReadLine()
        myLineCount += 1
        ReDim Preserve dxfLines(myLineCount)
        dxfLines(myLineCount).No = myLineCount
        While Not EOF(myFileNo)
            Call ReadNextLine()
            If myExp = " 0" Or myExp = "  0" Then Exit While
            If myExp = " 5" Or myExp = "  5" Then dxfLines(myLineCount).Handle = ReadNextLine()
            If myExp = " 8" Or myExp = "  8" Then dxfLines(myLineCount).Layer = ReadNextLine()
            If myExp = " 62" Or myExp = "  62" Then
                Call ReadNextLine()
                dxfLines(myLineCount).Color = CType(myExp, Integer)
            End If
            If myExp = " 10" Or myExp = "  10" Then
                Call ReadNextLine()
                dxfLines(myLineCount).Pt1.X = Val(myExp)
            End If
            If myExp = " 20" Or myExp = "  20" Then
                Call ReadNextLine()
                dxfLines(myLineCount).Pt1.Y = Val(myExp)
            End If
            If myExp = " 30" Or myExp = "  30" Then
                Call ReadNextLine()
                dxfLines(myLineCount).Pt1.Z = Val(myExp)
            End If
            If myExp = " 11" Or myExp = "  11" Then
                Call ReadNextLine()
                dxfLines(myLineCount).Pt2.X = Val(myExp)
            End If
            If myExp = " 21" Or myExp = "  21" Then
                Call ReadNextLine()
                dxfLines(myLineCount).Pt2.Y = Val(myExp)
            End If
            If myExp = " 31" Or myExp = "  31" Then
                Call ReadNextLine()
                dxfLines(myLineCount).Pt2.Z = Val(myExp)
            End If
        End While
    End Sub

    ''' <summary>
    ''' Reads one LWPOLYLINE record. Group 70 sets Closed, group 90 resets the vertex array, and
    ''' each group 10 adds a vertex whose Y must come on the very next group 20.
    ''' </summary>
    Private Sub ReadPLine()
        myPLineCount += 1
        Dim ind As Integer = myPLineCount
        ReDim Preserve dxfPLines(ind)
        dxfPLines(ind).No = ind
        Dim n As Integer
        Dim flags As Integer
        Dim count As Integer

        While Not EOF(myFileNo)
            Call ReadNextLine()

            Select Case myExp
                Case " 0", "  0"
                    Exit While

                Case "  8"
                    dxfPLines(ind).Layer = ReadNextLine()

                Case " 70"
                    ' Only a flag value of exactly 1 closes the path. A value such as 129, which
                    ' has other bits set too, leaves Closed False.
                    flags = CType(ReadNextLine(), Integer)
                    If flags = 1 Then dxfPLines(ind).Closed = True

                Case " 90"
                    count = CType(ReadNextLine(), Integer)
                    ' Pts restarts with a single unused slot 0 and then grows one vertex at a
                    ' time.
                    ReDim dxfPLines(ind).Pts(0)

                Case " 10"
                    ' n counts the vertices in this record. The array grows only when n passes its
                    ' bound, so vertices fill slots 1, 2, 3 in order.
                    n += 1
                    If dxfPLines(ind).Pts Is Nothing OrElse n > dxfPLines(ind).Pts.GetUpperBound(0) Then
                        ReDim Preserve dxfPLines(ind).Pts(n)
                    End If
                    ' The value string is converted to Double implicitly. No Z is read, so
                    ' vertices lie at Z 0.
                    dxfPLines(ind).Pts(n).X = ReadNextLine()
                    ' If the line after the X value is not group 20, the record ends here with
                    ' myExp on that line, and ReadEntities scans on from it.
                    If ReadNextLine() = " 20" Then
                        dxfPLines(ind).Pts(n).Y = ReadNextLine()
                    Else : Exit While
                    End If

            End Select

        End While
    End Sub

    ''' <summary>
    ''' Reads one CIRCLE record: groups 10, 20 and 30 give the center and group 40 the radius. Each
    ''' value string is converted to Double implicitly, and handle and color are not read.
    ''' </summary>
    Private Sub ReadCircle()
        myCircleCount += 1
        Dim i = myCircleCount
        ReDim Preserve dxfCircles(i)
        dxfCircles(i).No = i

        While Not EOF(myFileNo)
            Call ReadNextLine()

            Select Case myExp
                Case " 0", "  0"
                    Exit While

                Case "  8"
                    dxfCircles(i).Layer = ReadNextLine()

                Case " 10"
                    dxfCircles(i).Center.X = ReadNextLine()

                Case " 20"
                    dxfCircles(i).Center.Y = ReadNextLine()

                Case " 30"
                    dxfCircles(i).Center.Z = ReadNextLine()

                Case " 40"
                    dxfCircles(i).Rad = ReadNextLine()

            End Select

        End While
    End Sub

    ''' <summary>
    ''' Reads one MTEXT record: group 1 gives the text, 8 the layer, 10, 20 and 30 RefPt, 40 Size,
    ''' 50 Angle, 41 RectW, and 71 Align, stored as a Double.
    ''' </summary>
    Private Sub ReadMText()
        myMTextCount += 1
        Dim n As Integer = myMTextCount
        ReDim Preserve dxfMTexts(n)

        While Not EOF(myFileNo)
            Call ReadNextLine()

            Select Case myExp
                Case " 0", "  0", "0"
                    Exit While

                Case "  1", "1"
                    dxfMTexts(n).Text = ReadNextLine()

                Case "  8", "8"
                    dxfMTexts(n).Layer = ReadNextLine()

                Case " 10", "10"
                    dxfMTexts(n).RefPt.X = ReadNextLine()

                Case " 20", "20"
                    dxfMTexts(n).RefPt.Y = ReadNextLine()

                Case " 30", "30"
                    dxfMTexts(n).RefPt.Z = ReadNextLine()

                Case " 40", "40"
                    dxfMTexts(n).Size = ReadNextLine()

                Case " 50", "50"
                    dxfMTexts(n).Angle = ReadNextLine()

                Case " 41", "41"
                    dxfMTexts(n).RectW = ReadNextLine()

                Case " 71", "71"
                    dxfMTexts(n).Align = ReadNextLine()

            End Select

        End While
    End Sub

    ''' <summary>
    ''' Follows the same pattern as ReadPoint for a four-corner face. Codes 10 to 13 set X of
    ''' corners 1 to 4, 20 to 23 set Y, and 30 to 33 set Z, so " 12" fills pt3.X.
    ''' </summary>
    Private Sub Read3DFace(ByRef File1 As Integer, ByRef file2 As Integer, ByRef tDFaceCounter As Integer, _
        ByRef Counter As Integer)

        ' Advances the caller's counter through ByRef before growing the array to that size.
        tDFaceCounter += 1
        ReDim Preserve dxfTDFaces(tDFaceCounter)
        dxfTDFaces(tDFaceCounter).No = tDFaceCounter

        While Not EOF(File1)
            Call ReadNextLine()

            If myExp = " 0" Or myExp = "  0" Then Exit While

            If myExp = " 5" Or myExp = "  5" Then dxfTDFaces(tDFaceCounter).Handle = ReadNextLine()

            If myExp = " 8" Or myExp = "  8" Then dxfTDFaces(tDFaceCounter).Layer = ReadNextLine()

            If myExp = " 62" Or myExp = "  62" Then
                Call ReadNextLine()
                dxfTDFaces(tDFaceCounter).Color = CType(myExp, Integer)
            End If

            If myExp = " 10" Or myExp = "  10" Then
                Call ReadNextLine()
                dxfTDFaces(tDFaceCounter).Pt1.X = Val(myExp)
            End If

            If myExp = " 20" Or myExp = "  20" Then
                Call ReadNextLine()
                dxfTDFaces(tDFaceCounter).Pt1.Y = Val(myExp)
            End If

            If myExp = " 30" Or myExp = "  30" Then
                Call ReadNextLine()
                dxfTDFaces(tDFaceCounter).Pt1.Z = Val(myExp)
            End If

            If myExp = " 11" Or myExp = "  11" Then
                Call ReadNextLine()
                dxfTDFaces(tDFaceCounter).Pt2.X = Val(myExp)
            End If

            If myExp = " 21" Or myExp = "  21" Then
                Call ReadNextLine()
                dxfTDFaces(tDFaceCounter).Pt2.Y = Val(myExp)
            End If

            If myExp = " 31" Or myExp = "  31" Then
                Call ReadNextLine()
                dxfTDFaces(tDFaceCounter).Pt2.Z = Val(myExp)
            End If

            If myExp = " 12" Or myExp = "  12" Then
                Call ReadNextLine()
                dxfTDFaces(tDFaceCounter).pt3.X = Val(myExp)
            End If

            If myExp = " 22" Or myExp = "  22" Then
                Call ReadNextLine()
                dxfTDFaces(tDFaceCounter).pt3.Y = Val(myExp)
            End If

            If myExp = " 32" Or myExp = "  32" Then
                Call ReadNextLine()
                dxfTDFaces(tDFaceCounter).pt3.Z = Val(myExp)
            End If

            If myExp = " 13" Or myExp = "  13" Then
                Call ReadNextLine()
                dxfTDFaces(tDFaceCounter).pt4.X = Val(myExp)
            End If

            If myExp = " 23" Or myExp = "  23" Then
                Call ReadNextLine()
                dxfTDFaces(tDFaceCounter).pt4.Y = Val(myExp)
            End If

            If myExp = " 33" Or myExp = "  33" Then
                Call ReadNextLine()
                dxfTDFaces(tDFaceCounter).pt4.Z = Val(myExp)
            End If
        End While
    End Sub

    Private Function InitializeACADColors() As FunctionResponse
    End Function
End Class
End Namespace
