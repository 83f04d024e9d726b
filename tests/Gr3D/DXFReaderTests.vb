''' <summary>Reading an ASCII DXF as CAD programs write it (group codes
''' right-justified to three places).</summary>
Public Class DXFReaderTests

    ''' <summary>Group code and value pairs into DXF text, each code right-justified to three places.</summary>
    Private Shared Function Dxf(ByVal ParamArray inPairs() As String) As String
        Dim sb As New System.Text.StringBuilder()
        ' Pairs are read two at a time, so the list must hold code, value, code, value; each code
        ' is left-padded to width three, e.g. "0" becomes "  0" and "10" becomes " 10", and a CRLF
        ' follows both the code and the value.
        For i As Integer = 0 To inPairs.Length - 1 Step 2
            sb.Append(inPairs(i).PadLeft(3)).Append(vbCrLf).Append(inPairs(i + 1)).Append(vbCrLf)
        Next
        Return sb.ToString()
    End Function

    Private Shared Function Layer(ByVal inName As String, ByVal inColor As Integer) As String()
        ' One LAYER table entry: name under code 2, flags under 70 as zero, colour under 62
        ' right-justified to six places, and linetype under 6.
        Return {"0", "LAYER", "2", inName, "70", "     0", "62", inColor.ToString.PadLeft(6), "6", "CONTINUOUS"}
    End Function

    Private Shared Function Line(ByVal inLayer As String, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As String()
        ' One LINE entity on the given layer, with its start at codes 10/20/30 and its end at
        ' 11/21/31, both at Z 0. The "0.0###" format always gives at least one decimal, so 0 is
        ' written "0.0" and 120.5 is written "120.5".
        Return {"0", "LINE", "8", inLayer, "10", x1.ToString("0.0###"), "20", y1.ToString("0.0###"), "30", "0.0", "11", x2.ToString("0.0###"), "21", y2.ToString("0.0###"), "31", "0.0"}
    End Function

    Private Shared Function Drawing(ByVal ParamArray inEntities()() As String) As String
        ' The drawing has a TABLES section whose LAYER table holds layer "0" (colour 7) and
        ' "WALLS" (colour 1). An ENTITIES section follows with the given entity arrays in their
        ' order, and the text ends with ENDSEC and EOF.
        Dim all As New List(Of String) From {"0", "SECTION", "2", "TABLES", "0", "TABLE", "2", "LAYER", "70", "     2"}
        all.AddRange(Layer("0", 7))
        all.AddRange(Layer("WALLS", 1))
        all.AddRange({"0", "ENDTAB", "0", "ENDSEC", "0", "SECTION", "2", "ENTITIES"})
        For Each e As String() In inEntities
            all.AddRange(e)
        Next
        all.AddRange({"0", "ENDSEC", "0", "EOF"})
        Return Dxf(all.ToArray())
    End Function

    Private Shared Function Read(ByVal inText As String, ByRef outProgress As Integer) As Gr3D.cDXFReader
        ' Writes the text to a temporary file and reads it with a new reader, which is returned.
        ' The number of FileReadProgress events comes back through outProgress. The file is
        ' deleted even when the OK assertion fails.
        Dim path As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(path, inText)
        Dim rd As New Gr3D.cDXFReader()
        Dim calls As Integer = 0
        ' The lambda captures the local counter, so every progress event raised during the read
        ' increments it.
        AddHandler rd.FileReadProgress, Sub(cur As Integer, tot As Integer) calls += 1
        Try
            Assert.Equal(FunctionResponse.OK, rd.ReadNativeModel(path))
        Finally
            IO.File.Delete(path)
        End Try
        outProgress = calls
        Return rd
    End Function

    <Fact>
    Public Sub ReadsLayersAndLinesOfAnAsciiDxf()
        StartupTests.StartApp()
        Dim progress As Integer
        ' Two lines on different layers and one circle; the circle adds no entity to the geometric
        ' model checked below.
        Dim text As String = Drawing(Line("WALLS", 0, 0, 120.5, 0), Line("0", 120.5, 0, 120.5, 80),
                                     {"0", "CIRCLE", "8", "WALLS", "10", "5.0", "20", "5.0", "30", "0.0", "40", "2.5"})
        Dim rd As Gr3D.cDXFReader = Read(text, progress)
        Assert.True(progress > 0)
        ' Both name lists hold Nothing in slot 0, and the names follow from slot 1 in table order.
        Assert.Equal({Nothing, "0", "WALLS"}, rd.GetLayerNames())
        Assert.Equal({Nothing, "Lines", "Polygon Faces"}, rd.GetEntityNames())
        Dim m As Gr3D.sGeomModel = rd.GetGeometricMode()
        Assert.Equal(2, m.Entities.Count())
        ' Model entities are indexed from 1 in file order.
        Dim l1 As Gr3D.sGMLine = m.Entities(1)
        Dim l2 As Gr3D.sGMLine = m.Entities(2)
        Assert.Equal("WALLS", l1.Tag)
        Assert.Equal(120.5, l1.Pt2.X)
        Assert.Equal("0", l2.Tag)
        Assert.Equal(80.0, l2.Pt2.Y)
        ' The same reader reads a second file afresh.
        Dim again As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(again, text)
        ' A second read into the same reader must give the same names and counts, not doubled
        ' ones, so the earlier results are replaced.
        rd.ReadNativeModel(again)
        IO.File.Delete(again)
        Assert.Equal({Nothing, "0", "WALLS"}, rd.GetLayerNames())
        Assert.Equal(2, rd.GetGeometricMode().Entities.Count())
    End Sub

    <Fact>
    Public Sub DxfWithoutLinesGivesAnEmptyModel()
        StartupTests.StartApp()
        Dim progress As Integer
        Dim rd As Gr3D.cDXFReader = Read(Drawing({"0", "CIRCLE", "8", "0", "10", "5.0", "20", "5.0", "30", "0.0", "40", "2.5"}), progress)
        ' With no lines in the file, the entity list still names "Polygon Faces" but the model
        ' holds no entity.
        Assert.Equal({Nothing, "Polygon Faces"}, rd.GetEntityNames())
        Assert.Equal(0, rd.GetGeometricMode().Entities.Count())
        ' Nothing read yet: the empty default model.
        Assert.Null(New Gr3D.cDXFReader().GetGeometricMode().IDName)
    End Sub

    <Fact>
    Public Sub DxfWithoutTablesReadsItsLines()
        StartupTests.StartApp()
        ' The file has only an ENTITIES section and no TABLES section; its lines on layer "0" are
        ' still read.
        Dim all As New List(Of String) From {"0", "SECTION", "2", "ENTITIES"}
        all.AddRange(Line("0", 0, 0, 5, 0))
        all.AddRange(Line("0", 5, 0, 5, 4))
        all.AddRange({"0", "ENDSEC", "0", "EOF"})
        Dim progress As Integer
        Dim m As Gr3D.sGeomModel = Read(Dxf(all.ToArray()), progress).GetGeometricMode()
        Assert.Equal(2, m.Entities.Count())
        Dim l2 As Gr3D.sGMLine = m.Entities(2)
        Assert.Equal(4.0, l2.Pt2.Y)
    End Sub

End Class
