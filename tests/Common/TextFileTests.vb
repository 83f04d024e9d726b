''' <summary>Comma text sheets and items held as text.</summary>
Public Class TextFileTests

    <Fact>
    Public Sub TextArrayReadsSheetsAndWritesThemBack()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "commonjobs_sheet.txt")
        Dim path2 As String = IO.Path.Combine(IO.Path.GetTempPath(), "commonjobs_sheet2.txt")
        Try
            ' A header line, a line of commas only, a row with an empty field, and a row with an
            ' extra fourth field.
            IO.File.WriteAllLines(path, New String() {"a,b,c", ",,", "1,,3", "4,5,6,7"})
            Dim ta As New cTextArray()
            Assert.True(ta.ReadFromFile(path))
            Assert.Equal(3, ta.NRows)                       ' the line of commas is skipped
            Assert.Equal(4, ta.NCols)                       ' taken from the third kept line
            ' Data is addressed by 1-based row and column.
            Assert.Equal("c", ta.Data(1, 3))
            Assert.Equal("0", ta.Data(2, 2))                ' empty field
            Assert.Equal("7", ta.Data(3, 4))

            ' A 3 by 2 sheet holds r·10+c, so row 3, column 2 holds "32", which is checked after
            ' reading it back.
            Dim outSheet As New cTextArray(3, 2)
            For r As Integer = 1 To 3
                For c As Integer = 1 To 2
                    outSheet.Data(r, c) = (r * 10 + c).ToString
                Next
            Next
            outSheet.WriteSheet(path2)
            Dim back As New cTextArray()
            Assert.True(back.ReadFromFile(path2))
            Assert.Equal(3, back.NRows)
            Assert.Equal("32", back.Data(3, 2))
        Finally
            ' Finally removes the temporary files even when an assertion fails.
            IO.File.Delete(path)
            IO.File.Delete(path2)
        End Try

        ' A missing folder makes ReadFromFile return False rather than throw.
        Assert.False(New cTextArray().ReadFromFile(IO.Path.Combine(IO.Path.GetTempPath(), "commonjobs_nofile", "x.txt")))
    End Sub

    Private Shared Function MakeItem() As sObjectDataInText
        Dim item As New sObjectDataInText
        ' Initialize runs before Data is used.
        item.Initialize()
        item.ClassName = "Beam"
        item.Name = "B1"
        item.Version = 2
        item.Data.Name = "Pars"
        ' The arguments are name, value and description.
        item.Data.Add(New sParameterInText("W", "10", "width"))
        item.Data.Add(New sParameterInText("H", "20", ""))
        Return item
    End Function

    <Fact>
    Public Sub ItemsInTextWriteReadAndConvert()
        Dim item As sObjectDataInText = MakeItem()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "commonjobs_items.txt")
        Try
            Using sw As New IO.StreamWriter(path)
                item.WriteInTextFile(sw)
            End Using
            ' Each parameter line repeats the set name, the description is not written, and the
            ' closing line mirrors the opening one.
            Assert.Equal(New String() {"StartClass=Beam Name=B1 Version=2", "Name=Pars W=10", "Name=Pars H=20",
                                       "EndClass=Beam Name=B1 Version=2"}, IO.File.ReadAllLines(path))
        Finally
            IO.File.Delete(path)
        End Try

        Dim stream As New cTagStream()
        ' Casting to IFileIO boxes the structure; Rewind moves back to the start before reading.
        CType(item, IFileIO).WriteSelf(stream)
        stream.Rewind()
        ' ReadSelf fills the boxed copy, which is then unboxed, and the description survives this
        ' route; Data is indexed from 1.
        Dim boxed As IFileIO = New sObjectDataInText()
        boxed.Initialize()
        boxed.ReadSelf(stream)
        Dim copy As sObjectDataInText = CType(boxed, sObjectDataInText)
        Assert.Equal("B1", copy.Name)
        Assert.Equal(2, copy.Version)
        Assert.Equal(2, copy.Data.Count)
        Assert.Equal("width", copy.Data(1).Description)

        Dim badStream As New cTagStream()
        ' A stream holding only a ClassVersion tag makes ReadSelf throw cException.
        badStream.Write("ClassVersion", 2)
        badStream.Rewind()
        Assert.Throws(Of cException)(Sub() boxed.ReadSelf(badStream))

        ' Conversion keeps order, so H is item 2; going back restores the set name, and ToString
        ' joins name=value pairs with ";".
        Dim subSet As sSubParameterInTextSet = xApp.ParaToSub(item.Data)
        Assert.Equal(2, subSet.Count)
        Assert.Equal("H", subSet(2).Name)
        Dim para As sParameterInTextSet = xApp.SubToPara(subSet)
        Assert.Equal("Pars", para.Name)
        Assert.Equal("W=10;H=20", para.ToString)
        Dim empty As New sParameterInTextSet
        empty.Initialize()
        Assert.Equal(0, xApp.SubToPara(xApp.ParaToSub(empty)).Count)
    End Sub

    <Fact>
    Public Sub SubParameterSetNeverFilledWritesAndReadsBack()
        ' The structure is never initialised, yet it writes and reads back its name with zero
        ' items.
        Dim subSet As sSubParameterInTextSet
        subSet.Name = "Pars"
        Dim stream As New cTagStream()
        CType(subSet, IFileIO).WriteSelf(stream)
        stream.Rewind()
        Dim boxed As IFileIO = New sSubParameterInTextSet()
        boxed.ReadSelf(stream)
        Assert.Equal("Pars", CType(boxed, sSubParameterInTextSet).Name)
        Assert.Equal(0, CType(boxed, sSubParameterInTextSet).Count)
    End Sub

End Class
