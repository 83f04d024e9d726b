''' <summary>cXMLFile write and read back, cXMLArray in memory and on disk, CloneObject.</summary>
Public Class XmlFileTests

    <Fact>
    Public Sub XMLFileWritesAndReadsBackValuesAndAttributes()
        StartupTests.StartApp()
        ' A fixed name in the temp folder is used, and the Finally block deletes the file even
        ' when an assert fails.
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "commonjobs_xmlfile.xml")
        Try
            Dim outFile As New cXMLFile(path, OpenMode.Output)
            Assert.True(outFile.IsFileOpen)
            ' The number argument on the node and value lines is the indent level.
            outFile.WriteHeaderLine("Model")
            outFile.WriteNodeStart("Model", 0)
            outFile.WriteValueLine("Name", "Beam 1", 1)
            outFile.WriteValueLine("Width", 12.5, 1)
            outFile.WriteValueLine("Ok", CObj(True), 1)
            outFile.WriteValueLine("Colour", xApp.ColorRGBToStr(Color.FromArgb(1, 2, 3)), 1)
            ' After the name and indent, the attribute line takes alternating attribute names and
            ' values.
            outFile.WriteAttributeLine("Pt", 1, "x", "1.5", "y", "2")
            ' A single comma-separated string becomes one value per item, without names.
            outFile.WriteAttributeLine("List", 1, "a,b,c")
            outFile.WriteNodeEnd("Model", 0)
            outFile.CloseFile()

            Dim inFile As New cXMLFile(path, OpenMode.Input)
            Dim progress As Integer = 0
            ' The handler only counts events; RaiseProgressEvents is turned on so that reading
            ' calls it at least once.
            AddHandler inFile.FileReadProgress, Sub(tot, cur, pc, line) progress += 1
            inFile.RaiseProgressEvents = True
            Dim name As String = "", width As Double, ok As Boolean, col As Color, pt() As Double = Nothing
            Dim pairs() As String = Nothing, list() As String = Nothing, ended As Boolean = False
            ' Each ReadNextLine moves one line on. TagText names the element, and a closing tag
            ' shows as "/Model".
            Do Until inFile.EOF
                inFile.ReadNextLine()
                Select Case inFile.TagText
                    Case "Name" : name = inFile.ValString
                    Case "Width" : width = inFile.ValDouble
                    Case "Ok" : ok = inFile.ValBool
                    Case "Colour" : col = inFile.ValRGBColor
                    ' AttributesDouble returns the values and AttributesPairString returns name
                    ' and value pairs, which the Find helpers search.
                    Case "Pt" : pt = inFile.AttributesDouble() : pairs = inFile.AttributesPairString()
                    Case "List" : list = inFile.AttributesString()
                    Case "/Model" : ended = True
                End Select
            Loop
            inFile.CloseFile()

            Assert.Equal("Beam 1", name)
            Assert.Equal(12.5, width)
            Assert.True(ok)
            Assert.Equal(Color.FromArgb(1, 2, 3).ToArgb(), col.ToArgb())
            ' The arrays are 1-based: slot 0 holds 0 and the two values start at 1.
            Assert.Equal(New Double() {0, 1.5, 2}, pt)
            Assert.Equal(2.0, cXMLFile.FindDblAttrFromPairList(pairs, "y", 0.0))
            ' A name that is not in the pairs returns the default passed in.
            Assert.Equal("none", cXMLFile.FindStrAttrFromPairList(pairs, "z", "none"))
            ' The string form leaves slot 0 as Nothing.
            Assert.Equal(New String() {Nothing, "a", "b", "c"}, list)
            Assert.True(ended)
            Assert.True(progress > 0)

            ' Under a decimal comma a written fraction reads back whole, and a transform sequence reports its write.
            Dim aCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
            ' German culture makes the comma the decimal mark; the Finally block puts the thread's
            ' original culture back for later tests.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Try
                outFile = New cXMLFile(path, OpenMode.Output)
                ' This overload takes parallel arrays of names and values, 1-based with slot 0
                ' unused.
                outFile.WriteAttributeLine("Pt", 1, New String() {"", "x"}, New Double() {0, 1.5})
                Dim aSeq As New Gr2D.sTransformSequence(0)
                aSeq.AddStep("Move", "Global", 1, 2, 0)
                Assert.Equal(FunctionResponse.OK, aSeq.WriteToXML(outFile, 1))
                outFile.CloseFile()
                inFile = New cXMLFile(path, OpenMode.Input)
                inFile.ReadNextLine()
                ' 1.5 written under the comma culture reads back as 1.5, so writing and reading
                ' use the same mark.
                Assert.Equal(1.5, cXMLFile.FindDblAttrFromPairList(inFile.AttributesPairString(), "x", 0.0))
                inFile.CloseFile()
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = aCulture
            End Try
        Finally
            IO.File.Delete(path)
        End Try

        ' a file that cannot be opened reports closed and reads nothing
        Dim missing As New cXMLFile(IO.Path.Combine(IO.Path.GetTempPath(), "commonjobs_nofile", "x.xml"), OpenMode.Input)
        Assert.False(missing.IsFileOpen)
        Assert.True(missing.EOF)
        Assert.Equal("", missing.ReadNextLine())
        ' A value read from a file that never opened falls back to 0.
        Assert.Equal(0, missing.ValInteger)
    End Sub

    <Fact>
    Public Sub XMLArrayReadsWhatItWroteInMemoryAndOnDisk()
        StartupTests.StartApp()
        ' cXMLArray writes the same kind of lines into a string array in memory instead of into a
        ' file.
        Dim xa As New cXMLArray()
        xa.WriteNodeStart("Model", 0)
        xa.WriteValueLine("Count", 7.0, 1)
        xa.WriteNodeEnd("Model", 0)
        xa.CloseArray()
        ' Three lines were written, so an upper bound of 3 means the lines sit at 1 to 3 and slot
        ' 0 is unused.
        Assert.Equal(3, xa.GetArray().GetUpperBound(0))
        ' Reading starts from the first line only after GotoBegining rewinds past what was
        ' written.
        xa.GotoBegining()
        Dim count As Double = 0, lines As Integer = 0
        Do Until xa.EOF
            xa.ReadNextLine()
            lines += 1
            If xa.TagText = "Count" Then count = xa.ValDouble
        Loop
        Assert.Equal(3, lines)
        Assert.Equal(7.0, count)
        Assert.Equal("", xa.ReadNextLine())          ' past the end

        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "commonjobs_xmlarray.xml")
        Try
            ' Saving and reading back give an array equal element by element.
            xa.SaveToFile(path)
            Dim xb As New cXMLArray()
            xb.ReadFromFile(path)
            Assert.Equal(xa.GetArray(), xb.GetArray())

            ' SetArray replaces the contents; only slot 1 is read, so a single ReadNextLine
            ' reaches EOF.
            xb.SetArray(New String() {Nothing, "<a>5</a>"})
            Assert.False(xb.EOF)
            xb.ReadNextLine()
            Assert.Equal(5, xb.ValInteger)
            Assert.True(xb.EOF)
            Assert.Equal("", xb.ReadNextLine())
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub CloneObjectCopiesThroughTempXMLFile()
        StartupTests.StartApp()
        Dim src As New Gr2D.cGrEntPoint(New Gr2D.sPoint2D(3.0, 4.0))
        src.Caption = "P1"
        Dim dst As cBaseObject = New Gr2D.cGrEntPoint()
        ' dst is an existing object of the same type, and CloneObject fills it from src's data.
        Assert.Equal(FunctionResponse.OK, xApp.CloneObject(CType(src, cBaseObject), dst))
        Dim p As Gr2D.cGrEntPoint = CType(dst, Gr2D.cGrEntPoint)
        Assert.Equal("P1", p.Caption)
        Assert.Equal(3.0, p.Point2D.X)
        Assert.Equal(4.0, p.Point2D.Y)
        ' dst stays a separate object from src.
        Assert.NotSame(src, dst)
    End Sub

End Class
