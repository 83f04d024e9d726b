''' <summary>Text boxes, text tables and equation boxes.</summary>
Public Class TextTableEquationTests

    ''' <summary>Bounds of the ink on a bitmap.</summary>
    Private Function InkBox(ByVal inBm As Bitmap) As Rectangle
        Dim x0 As Integer = inBm.Width, y0 As Integer = inBm.Height, x1 As Integer = -1, y1 As Integer = -1
        For x As Integer = 0 To inBm.Width - 1
            For y As Integer = 0 To inBm.Height - 1
                If inBm.GetPixel(x, y).ToArgb <> Color.White.ToArgb Then x0 = Math.Min(x0, x) : y0 = Math.Min(y0, y) : x1 = Math.Max(x1, x) : y1 = Math.Max(y1, y)
            Next
        Next
        Return New Rectangle(x0, y0, x1 - x0 + 1, y1 - y0 + 1)
    End Function

    ''' <summary>cTextBox wraps to its width, draws each wrapped line of a label, replaces Greek entities, draws sub/superscripts and fits text in its rectangle; cEquationBox lays out its pieces side by side and draws a square root.</summary>
    <Fact>
    Public Sub TextBoxWrapsAndEquationDraws()
        StartupTests.StartApp()
        Dim words As String = "one two three four five six seven eight"
        Dim narrow As New cTextBox(words, P(0, 0), 0.0, 0.6)
        Dim wide As New cTextBox(words, P(0, 0), 0.0, 50.0)
        narrow.FitInRect = True : wide.FitInRect = True
        Assert.True(narrow.NumberofLines > 2, "lines " & narrow.NumberofLines)
        Assert.Equal(1, wide.NumberofLines)
        Assert.True(narrow.Height > wide.Height)
        Assert.Equal("α = 2", New cTextBox("&alpha; = 2").Text)

        Dim tb1 As New cTextBox("H2O", P(1, 1), 0.0), tb2 As New cTextBox("H_2O", P(1, 1), 0.0)
        tb1.TextProps = New sTextProperties(Color.Black, "Arial", 10) : tb2.TextProps = tb1.TextProps
        ' A label given a width draws every line it wraps to.
        Dim lbl As New cTextBox("one two three", P(0.2, 2), 0.0, 0.3) With {.TextProps = tb1.TextProps}, one As New cTextBox("one", P(0.2, 2), 0.0, 0.3) With {.TextProps = tb1.TextProps}
        Assert.True(InkBox(DrawOnBitmap(New sBounds2D(0, -1, 4, 3), Sub(g, v) lbl.Draw2D(g, v))).Height > 2 * InkBox(DrawOnBitmap(New sBounds2D(0, -1, 4, 3), Sub(g, v) one.Draw2D(g, v))).Height)
        ' Text given after a draw is wrapped again to the viewer on the next draw.
        Dim later As New cTextBox("x", P(0, 0), 0.0) With {.TextProps = tb1.TextProps, .FitInRect = True, .Rectangle = New cRectangle2D(1, 0.5, 1.5, 1.5)}
        Dim first As New cTextBox(words, P(0, 0), 0.0) With {.TextProps = tb1.TextProps, .FitInRect = True, .Rectangle = New cRectangle2D(1, 0.5, 1.5, 1.5)}
        DrawOnBitmap(New sBounds2D(0, -1, 4, 3), Sub(g, v) later.Draw2D(g, v))
        later.Text = first.Text
        DrawOnBitmap(New sBounds2D(0, -1, 4, 3), Sub(g, v) later.Draw2D(g, v))
        DrawOnBitmap(New sBounds2D(0, -1, 4, 3), Sub(g, v) first.Draw2D(g, v))
        Assert.Equal(first.NumberofLines, later.NumberofLines)
        Dim plain As Bitmap = DrawOnBitmap(New sBounds2D(0, -1, 4, 3), Sub(g, v) tb1.Draw2D(g, v))
        Dim script As Bitmap = DrawOnBitmap(New sBounds2D(0, -1, 4, 3), Sub(g, v) tb2.Draw2D(g, v))
        Assert.True(CountInk(plain) > 0)
        Assert.NotEqual(CountInk(plain), CountInk(script))         ' the 2 is drawn smaller as a subscript
        ' A copy draws as its original: scripts ignored, the left bound and the page-wide line below kept.
        Dim below As sTextProperties = tb1.TextProps
        below.HasLineBelow = True : below.LineColor = Color.Black
        Dim raw As New cTextBox("H_2O", P(1, 1), 0.0, True) With {.TextProps = below, .LeftBound = 2, .PageWidth = 1.5}
        Dim rawCopy As cTextBox = raw.Duplicate
        Dim rawInk As Bitmap = DrawOnBitmap(New sBounds2D(0, -1, 4, 3), Sub(g, v) raw.Draw2D(g, v))
        Dim copyInk As Bitmap = DrawOnBitmap(New sBounds2D(0, -1, 4, 3), Sub(g, v) rawCopy.Draw2D(g, v))
        Assert.Equal(CountInk(rawInk), CountInk(copyInk)) : Assert.Equal(InkBox(rawInk), InkBox(copyInk))

        Dim eq1 As New cEquationBox("a = b/c", P(1, 1), 0.0), eq2 As New cEquationBox("", P(1, 1), 0.0)
        eq1.TextProps = tb1.TextProps : eq2.TextProps = tb1.TextProps
        Dim eq As Bitmap = DrawOnBitmap(New sBounds2D(0, -1, 4, 3), Sub(g, v) eq1.Draw2D(g, v))
        Assert.True(CountInk(eq) > 0)
        Dim blank As Bitmap = DrawOnBitmap(New sBounds2D(0, -1, 4, 3), Sub(g, v) eq2.Draw2D(g, v))
        Assert.Equal(0, CountInk(blank))
        Dim eqX As New cEquationBox("x", P(1, 1), 0.0), eqLong As New cEquationBox("x^2 + y_1 = z", P(1, 1), 0.0), eqRoot As New cEquationBox("sqrt(x+1)", P(1, 1), 0.0)
        eqX.TextProps = tb1.TextProps : eqLong.TextProps = tb1.TextProps : eqRoot.TextProps = tb1.TextProps
        Dim wX As Integer = InkBox(DrawOnBitmap(New sBounds2D(0, -1, 4, 3), Sub(g, v) eqX.Draw2D(g, v))).Width
        Assert.True(InkBox(DrawOnBitmap(New sBounds2D(0, -1, 4, 3), Sub(g, v) eqLong.Draw2D(g, v))).Width > 3 * wX)
        Assert.True(InkBox(DrawOnBitmap(New sBounds2D(0, -1, 4, 3), Sub(g, v) eqRoot.Draw2D(g, v))).Width > 3 * wX)

        ' the rectangle (1, 0.5, 1.5 x 1.5) is pixels 50 to 125 each way
        Dim fit As New cTextBox("Fit me", P(0, 0), 0.0)
        fit.TextProps = tb1.TextProps : fit.FitInRect = True : fit.Rectangle = New cRectangle2D(1, 0.5, 1.5, 1.5)
        Dim fitInk As Rectangle = InkBox(DrawOnBitmap(New sBounds2D(0, -1, 4, 3), Sub(g, v) fit.Draw2D(g, v)))
        Assert.True(fitInk.Width > 0 And New Rectangle(50, 50, 76, 76).Contains(fitInk), fitInk.ToString)
        ' AllCaps draws the text in capitals, in a rectangle and at a point.
        Dim caps As sTextProperties = tb1.TextProps
        caps.AllCaps = True
        For Each inRect As Boolean In {True, False}
            Dim lower As New cTextBox("fit me", P(1, 1), 0.0) With {.TextProps = caps, .FitInRect = inRect, .Rectangle = New cRectangle2D(1, 0.5, 1.5, 1.5)}
            Dim upper As New cTextBox("FIT ME", P(1, 1), 0.0) With {.TextProps = tb1.TextProps, .FitInRect = inRect, .Rectangle = New cRectangle2D(1, 0.5, 1.5, 1.5)}
            Assert.Equal(CountInk(DrawOnBitmap(New sBounds2D(0, -1, 4, 3), Sub(g, v) upper.Draw2D(g, v))), CountInk(DrawOnBitmap(New sBounds2D(0, -1, 4, 3), Sub(g, v) lower.Draw2D(g, v))))
        Next
    End Sub

    ''' <summary>cTextTable: columns, cell text, merged cells, split by height, text and CSV output, a DataGridView with the cells' text and drawing.</summary>
    <Fact>
    Public Sub TextTableFillsMergesSplitsAndWrites()
        StartupTests.StartApp()
        Dim t As New cTextTable(0, 0, 6, 4, 4, 3, True, True, True, "1111")
        t.DefineColumn(1, 2, "Name", HorAlignTypes.Left)
        t.DefineColumn(9, 2, "None", HorAlignTypes.Left)               ' past the last column: ignored
        For r As Integer = 1 To 4
            t.CellText(r, 1) = "R" & r : t.CellText(r, 2) = CStr(r * 10) : t.CellText(r, 3) = ""
        Next
        Assert.Equal("R3", t.CellText(3, 1))
        t.MergeCells(1, 2, 1, 2)
        Assert.Equal(2, t.Cells(1, 1).NRows) : Assert.Equal(2, t.Cells(1, 1).NCols)
        Assert.Equal(1, t.Cells(2, 2).NRows) : Assert.Equal(1, t.Cells(2, 2).NCols)
        t.AutoMergeRowCells()
        Assert.Equal(2, t.Cells(4, 2).NCols)                             ' column 3 is blank

        Dim parts As cTextTables = t.SplitByHeight(2.5)
        Assert.Equal(2, parts.Count)
        Assert.Equal(1, parts.Tables(2).NRows)                         ' the boundary row is in the first part only
        Assert.Equal("R4", parts.Tables(2).CellText(1, 1))
        Assert.Equal(1, t.SplitByHeight(10).Count)
        Assert.Equal(2, t.SplitEquallyInHeight(2).Count)
        Assert.Equal(4, t.NRows)                                        ' the row repeated for the split is not kept
        ' Nine rows in three parts: each row lands in one part, the later parts under a copy of row 1.
        Dim t9 As New cTextTable(0, 0, 6, 9, 9, 1, True, True, True, "1111")
        For r As Integer = 1 To 9
            t9.CellText(r, 1) = "R" & r
        Next
        Dim seen As New List(Of String)
        Dim thirds As cTextTables = t9.SplitEquallyInHeight(3)
        For i As Integer = 1 To 3
            For r As Integer = If(i = 1, 1, 2) To thirds.Tables(i).NRows
                If thirds.Tables(i).CellText(r, 1) <> "" Then seen.Add(thirds.Tables(i).CellText(r, 1))
            Next
        Next
        Assert.Equal(Enumerable.Range(1, 9).Select(Function(r) "R" & r), seen)
        ' A bottom portion with its header repeated keeps every row of its range.
        t9.NumbHeaderRows = 1
        Dim tail As cTextTable = t9.ExtractPortionByRows(8, 9, True)
        Assert.Equal("R1 R8 R9", String.Join(" ", Enumerable.Range(1, tail.NRows).Select(Function(r) tail.CellText(r, 1))))
        ' A split that leaves one row or one column after the first part still gives it a part.
        Dim byTop As cTextTables = t9.GetPortionsByTopHeight(8.5, False)
        Assert.Equal(2, byTop.Count) : Assert.Equal("R9", byTop.Tables(2).CellText(1, 1))
        Dim byLeft As cTextTables = t.ExtractPortionByLeftWidth(t.Cols(1).Width + t.Cols(2).Width + 0.5, False)
        Assert.Equal(2, byLeft.Count) : Assert.Equal(1, byLeft.Tables(2).NCols)

        Dim f As String = IO.Path.GetTempFileName()
        t.Caption = "T1"
        t.WriteToTextFile(f, ";")
        Dim lines() As String = IO.File.ReadAllLines(f)
        Assert.Equal("T1", lines(0))
        Assert.Equal("R2;20;", lines(2))
        Dim ts As New cTextTables(0)
        ts.Add(t)
        ts.SaveInCSVFile(f, False)
        Assert.Equal("R1,10,", IO.File.ReadAllLines(f)(0))
        IO.File.Delete(f)

        Dim grid As New DataGridView()
        grid.Width = 600
        t.UpdateGridDisplay(grid)
        Assert.Equal(5, grid.RowCount)
        Assert.Equal(3, grid.ColumnCount)
        Assert.Equal(300, grid.Columns(0).Width)                        ' 2 of 4 units
        Assert.Equal("R1", grid(0, 1).Value)
        Assert.Equal("40", grid(1, 4).Value)

        Dim bm As Bitmap = DrawOnBitmap(New sBounds2D(-1, -1, 7, 5), Sub(g, v) t.Draw2D(g, v))
        Assert.True(CountInk(bm) > 0)
        ' Trimming a table whose last row has text keeps that row and its cells.
        t.TrimRowsWrapContent()
        Assert.Equal("R4", t.CellText(4, 1))
        t.TrimAllToWrapContent()
        Assert.Equal("40", t.CellText(4, 2))
        t.CellText(1, 3) = "x"                                          ' now the last column has text too
        t.TrimAllToWrapContent()
        Assert.Equal("x", t.CellText(1, 3))
    End Sub

    ''' <summary>A copy of an equation box draws the same equation.</summary>
    <Fact>
    Public Sub EquationCopyDrawsTheEquation()
        StartupTests.StartApp()
        Dim eq As New cEquationBox("a = b/c", P(1, 1), 0.0)
        eq.TextProps = New sTextProperties(Color.Black, "Arial", 10)
        Dim copy As cEquationBox = eq.Duplicate()
        Dim ink As Integer = CountInk(DrawOnBitmap(New sBounds2D(0, -1, 4, 3), Sub(g, v) eq.Draw2D(g, v)))
        Assert.True(ink > 0)
        Assert.Equal(ink, CountInk(DrawOnBitmap(New sBounds2D(0, -1, 4, 3), Sub(g, v) copy.Draw2D(g, v))))
    End Sub

End Class
