Imports System.Drawing.Printing

''' <summary>
''' Printing, metafile, table viewer and report pages. Printing goes to Mono's print
''' preview: a PrintDocument whose PrintController is a PreviewPrintController. Mono reads paper and
''' margins from an installed (CUPS) printer even for a preview, so one must be installed.
''' </summary>
Public Class PrintingTests

    ''' <summary>A model holding one filled 4 x 2 rectangle centred at (5, 3).</summary>
    Private Function RectangleModel() As cGraphicModel
        Dim aModel As New cGraphicModel()
        ' Centred at (5, 3), 4 wide and 2 high, the rectangle spans x 3 to 7 and y 2 to 4.
        ' ProjectedBounds is set to exactly that range.
        Dim aRect As New cGrEntRectangle(5, 3, 4, 2)
        ' The blue fill set here is the colour that IsBlue and the Extent checks look for.
        aRect.DrawProperties = New sDrawProperties(Color.Black, 2, Color.Blue, True, True)
        aModel.GrObjects.Add(aRect, "")
        aModel.ProjectedBounds = New sBounds2D(3, 2, 7, 4)
        Return aModel
    End Function

    Private Function PreviewDoc() As PrintDocument
        Dim aDoc As New PrintDocument()
        ' A PreviewPrintController renders each page to an image instead of a printer, and
        ' PreviewPages reads those images back.
        aDoc.PrintController = New PreviewPrintController()
        Return aDoc
    End Function

    Private Function PreviewPages(inDoc As PrintDocument) As PreviewPageInfo()
        Return CType(inDoc.PrintController, PreviewPrintController).GetPreviewPageInfo()
    End Function

    Private Function IsBlue(inImage As Image, inX As Integer, inY As Integer) As Boolean
        ' This is an exact ARGB match, so anti-aliased edge pixels do not count. Probes are
        ' therefore placed 5 pixels away from any edge.
        Return CType(inImage, Bitmap).GetPixel(inX, inY).ToArgb = Color.Blue.ToArgb
    End Function

    ''' <summary>
    ''' Left and Top are included and Right and Bottom are excluded.
    ''' </summary>
    Private Function RedIn(inImage As Image, inRect As Rectangle) As Integer
        Dim n As Integer = 0
        For x As Integer = inRect.Left To inRect.Right - 1
            For y As Integer = inRect.Top To inRect.Bottom - 1
                Dim c As Color = CType(inImage, Bitmap).GetPixel(x, y)
                ' Text is anti-aliased, so any pixel that is mostly red counts: R above 150 with G
                ' and B below 100.
                If c.R > 150 And c.G < 100 And c.B < 100 Then n += 1
            Next
        Next
        Return n
    End Function

    ''' <summary>
    ''' Only A's size is walked, so B must be at least as large as A.
    ''' </summary>
    Private Function Differences(inA As Image, inB As Image) As Integer
        Dim aA As Bitmap = CType(inA, Bitmap), aB As Bitmap = CType(inB, Bitmap)
        Dim n As Integer = 0
        For x As Integer = 0 To aA.Width - 1
            For y As Integer = 0 To aA.Height - 1
                If aA.GetPixel(x, y).ToArgb <> aB.GetPixel(x, y).ToArgb Then n += 1
            Next
        Next
        Return n
    End Function

    <Fact>
    Public Sub PrintViewFitsModelToPage()
        StartupTests.StartApp()
        Dim aPrinter As New cGraphicsPrinter()
        aPrinter.PrintDoc = PreviewDoc()
        aPrinter.GraphicModel = RectangleModel()
        aPrinter.ViewSettings = New cViewSettings("Print")
        aPrinter.Header = New cTextBox("Header", New sPoint2D(5, 4.5), 0)
        aPrinter.Header.TextProps = New sTextProperties(Color.Red, "Arial", 20)
        aPrinter.Footer = New cTextBox("Footer", New sPoint2D(5, 1.5), 0)
        aPrinter.Footer.TextProps = New sTextProperties(Color.Red, "Arial", 20)
        Assert.Equal(FunctionResponse.OK, aPrinter.Print())
        Dim aPages() As PreviewPageInfo = PreviewPages(aPrinter.PrintDoc)
        Assert.Equal(1, aPages.Length)
        ' the rectangle fills the width inside the page margins and is centred on their height
        Dim aPage As PageSettings = aPrinter.PrintDoc.DefaultPageSettings
        ' Margin and paper-size values are used directly as pixel coordinates in the preview
        ' image. aLeft and aRight are the x limits of the printable area.
        Dim aLeft As Integer = aPage.Margins.Left, aRight As Integer = aPage.PaperSize.Width - aPage.Margins.Right
        Dim aMidY As Integer = (aPage.Margins.Top + aPage.PaperSize.Height - aPage.Margins.Bottom) \ 2
        ' The 4 by 2 model is wider than the printable area's shape, so width limits the scale.
        ' The rectangle reaches both side margins: 5 pixels inside each must be blue, 5 outside
        ' must not, and just below the top margin at mid-width is clear because the rectangle is
        ' centred vertically.
        Assert.True(IsBlue(aPages(0).Image, aLeft + 5, aMidY) And IsBlue(aPages(0).Image, aRight - 5, aMidY))
        Assert.False(IsBlue(aPages(0).Image, aLeft - 5, aMidY) Or IsBlue(aPages(0).Image, aRight + 5, aMidY) Or IsBlue(aPages(0).Image, (aLeft + aRight) \ 2, aPage.Margins.Top + 5))
        ' header and footer stand above-right of their points inside the margins, not an inch up and left
        For Each aText As cTextBox In {aPrinter.Header, aPrinter.Footer}
            ' ProjectedToDevice gives a position measured from the margins, so the left and top
            ' margins are added. The 150 by 45 probe begins 40 above the point to catch text drawn
            ' upward and to the right.
            Dim aAt As PointF = aPrinter.ProjectedToDevice(aText.RefPoint)
            Assert.True(RedIn(aPages(0).Image, New Rectangle(CInt(aAt.X) + aLeft, CInt(aAt.Y) + aPage.Margins.Top - 40, 150, 45)) > 100)
        Next

        ' cGrPrinterDrawing takes its document in the constructor, not through a property.
        Dim aDrawing As New cGrPrinterDrawing(PreviewDoc())
        aDrawing.GraphicModel = RectangleModel()
        Assert.Equal(FunctionResponse.OK, aDrawing.Print())
        aPages = PreviewPages(aDrawing.PrinterDocument)
        Assert.Equal(1, aPages.Length)
        ' this one fills the whole paper width
        Assert.True(IsBlue(aPages(0).Image, 5, aMidY) And IsBlue(aPages(0).Image, aPage.PaperSize.Width - 5, aMidY))
    End Sub

    ''' <summary>A dimension line and a grid plan drawn first leave the printer's margin for what follows.</summary>
    <Fact>
    Public Sub WhatPrintsAfterADimensionLineAndAGridPlanStaysInTheMargins()
        StartupTests.StartApp()
        Dim aModel As New cGraphicModel()
        Dim aDim As New cGrEntDimLine(New sPoint2D(0, 6), New sPoint2D(20, 6), New sPoint2D(0, 7), "20")
        aDim.DrawProperties = New sDrawProperties(Color.Black, 1)
        aDim.TextProperties = New sTextProperties(Color.Black, "Arial", 0)
        aModel.GrObjects.Add(aDim, "")
        Dim aPlan As New cGrGridSystemPlan()
        ' The rectangle added next is 20 by 4 and centred at (10, 2), so it shares the model's
        ' extent with the dimension line and the plan.
        aPlan.GenerateOrtho(3, 2, 10, 7)
        aModel.GrObjects.Add(aPlan, "")
        Dim aRect As New cGrEntRectangle(10, 2, 20, 4)
        aRect.DrawProperties = New sDrawProperties(Color.Black, 2, Color.Blue, True, True)
        aModel.GrObjects.Add(aRect, "")
        Dim aPrinter As New cGraphicsPrinter(PreviewDoc())
        aPrinter.GraphicModel = aModel
        aPrinter.ViewSettings = New cViewSettings("Print")
        Assert.Equal(FunctionResponse.OK, aPrinter.Print())
        ' aBox is the bounding box of the exactly blue pixels, which belong to the rectangle's
        ' fill only.
        Dim aBox As Rectangle = Extent(CType(PreviewPages(aPrinter.PrintDoc)(0).Image, Bitmap), Function(c) c.ToArgb = Color.Blue.ToArgb)
        Dim aPage As PageSettings = aPrinter.PrintDoc.DefaultPageSettings
        Assert.False(aBox.IsEmpty)
        ' Only the box's left and top edges are checked against the margins.
        Assert.InRange(aBox.Left, aPage.Margins.Left, aPage.PaperSize.Width - aPage.Margins.Right)
        Assert.InRange(aBox.Top, aPage.Margins.Top, aPage.PaperSize.Height - aPage.Margins.Bottom)
    End Sub

    <Fact>
    Public Sub PrintReportNumbersPagesNofM()
        StartupTests.StartApp()
        ' Both pages hold the same text at the same place.
        Dim aReport As New cReportOld()
        For i As Integer = 1 To 2
            Dim aPage As New cReportPageOld(8.5, 11, New sMargins2D(0.5, 0.5, 0.5, 0.5), ReportPageStyles.CalcReport)
            Dim aText As New cTextBox("Page text", New sPoint2D(4, 6), 0)
            aText.TextProps = New sTextProperties(Color.Black, "Arial", 20)
            aPage.AddToAnnotations(aText)
            aReport.Pages.Add(aPage)
        Next
        Dim aPrinter As New cGraphicsPrinter(PreviewDoc())
        aPrinter.Report = aReport
        Assert.Equal(FunctionResponse.OK, aPrinter.Print())
        Dim aPages() As PreviewPageInfo = PreviewPages(aPrinter.PrintDoc)
        Assert.Equal(2, aPages.Length)
        ' HeaderText("PageNo") holds "n of m" once printing has run.
        Assert.Equal("1 of 2", aReport.Pages(0).HeaderText("PageNo"))
        Assert.Equal("2 of 2", aReport.Pages(1).HeaderText("PageNo"))
        ' the pages differ only in the page number drawn in their title block
        Assert.NotEqual(0, Differences(aPages(0).Image, aPages(1).Image))
    End Sub

    <Fact>
    Public Sub MetafileWriterFitsModelTo600By800()
        StartupTests.StartApp()
        ' A fixed file in the temp folder is deleted before the test and again in Finally. A file
        ' left from an earlier run therefore cannot satisfy the exists check, and none is left
        ' behind.
        Dim aFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "LorvoLixPrintingTests.emf")
        If IO.File.Exists(aFile) Then IO.File.Delete(aFile)
        Try
            Dim aWriter As New cGraphicsMetaFileWriter()
            aWriter.GraphicModel = RectangleModel()
            Assert.Equal(FunctionResponse.OK, aWriter.WriteFile(aFile))
            Assert.True(IO.File.Exists(aFile))
            ' the 4 x 2 model spans the page width and is centred on its height
            Assert.Equal(0.0F, aWriter.ProjectedToDeviceX(3), 3)
            Assert.Equal(600.0F, aWriter.ProjectedToDeviceX(7), 3)
            Assert.Equal(400.0F, aWriter.ProjectedToDeviceY(3), 3)
        Finally
            IO.File.Delete(aFile)
        End Try
    End Sub

    ''' <summary>What the picture box shows, got by raising its Paint the way Windows does.</summary>
    Private Function Painted(inPic As PictureBox) As Bitmap
        ' The bitmap matches the picture box's size and starts white, so only what the paint code
        ' draws counts as ink.
        Dim aBm As New Bitmap(inPic.Width, inPic.Height)
        Using aGr As Graphics = Graphics.FromImage(aBm)
            aGr.Clear(Color.White)
            ' OnPaint is protected on Control, so it is called through reflection with a
            ' PaintEventArgs over the bitmap's Graphics. The control's Paint handlers then draw
            ' onto the bitmap without a window on screen.
            GetType(Control).GetMethod("OnPaint", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(inPic, New Object() {New PaintEventArgs(aGr, New Rectangle(0, 0, inPic.Width, inPic.Height))})
        End Using
        Return aBm
    End Function

    <Fact>
    Public Sub TableViewerShowsTableAndScrolls()
        StartupTests.StartApp()
        Dim aTab As New cTextTable(0, 0, 3, 6, 30, 3, True, True, True, "")
        ' All 30 rows and 3 columns get distinct text, so scrolling always changes what is shown.
        For r As Integer = 1 To 30
            For c As Integer = 1 To 3
                aTab.CellText(r, c) = "R" & r & "C" & c
            Next
        Next
        Dim aPic As New PictureBox()
        aPic.Width = 300 : aPic.Height = 200
        Dim aVsb As New VScrollBar(), aHsb As New HScrollBar()
        Dim aViewer As New cGraphicViewerTable(aPic, aVsb, aHsb)
        aViewer.SetTable(aTab, True)
        Dim aFirst As Bitmap = Painted(aPic)
        Assert.NotEqual(0, Gr2DKit.CountInk(aFirst))
        ' With 30 rows and 3 columns the scroll maxima are expected to be 32 and 3 after SetTable.
        Assert.Equal(32, aVsb.Maximum)
        Assert.Equal(3, aHsb.Maximum)
        ' Each scroll is followed by a fresh paint, and the two Differences checks compare each
        ' picture with the one before it.
        aVsb.Value = 10
        Dim aDown As Bitmap = Painted(aPic)
        aHsb.Value = 2
        Dim aRight As Bitmap = Painted(aPic)
        Assert.NotEqual(0, Differences(aFirst, aDown))
        Assert.NotEqual(0, Differences(aDown, aRight))
    End Sub

    <Fact>
    Public Sub ReportPagesLayOutViewsAndDrawPageByPage()
        StartupTests.StartApp()
        Dim aReport As New cReportOld()
        For i As Integer = 1 To 2
            Dim aPage As New cReportPageOld(8.5, 11, New sMargins2D(0.5, 0.5, 0.5, 0.5), ReportPageStyles.CalcReport)
            Dim aView As New cGrView2D()
            aView.View2D = New sView2D("View " & i)
            ' The rectangle's width is i, so the two pages draw differently.
            Dim aRect As New cGrEntRectangle(4, 6, i, 1)
            aRect.DrawProperties = New sDrawProperties(Color.Black, 2, Color.Blue, True, True)
            aView.DrawnEntities.Add(aRect)
            aPage.GrViews.Add(aView, "")
            aReport.Pages.Add(aPage)
        Next
        Dim aBounds As New sBounds2D(0, 0, 8.5, 11)
        ' No page is current before FirstPage, so drawing here gives no ink.
        Dim aNone As Bitmap = Gr2DKit.DrawOnBitmap(aBounds, Sub(g, v) aReport.Draw2D(g, v))
        aReport.FirstPage()
        Dim aFirst As Bitmap = Gr2DKit.DrawOnBitmap(aBounds, Sub(g, v) aReport.Draw2D(g, v))
        ' NextPage moves Draw2D on to the second page.
        aReport.NextPage()
        Dim aSecond As Bitmap = Gr2DKit.DrawOnBitmap(aBounds, Sub(g, v) aReport.Draw2D(g, v))
        Assert.Equal(0, Gr2DKit.CountInk(aNone))
        Assert.NotEqual(0, Gr2DKit.CountInk(aFirst))
        Assert.NotEqual(0, Differences(aFirst, aSecond))

        ' views made at the origin are centred on the page's client area and stacked 0.5 apart
        Dim aViews As New cGrViews2D()
        For i As Integer = 1 To 2
            Dim aView As New cGrView2D()
            aView.View2D = New sView2D("Stack " & i)
            ' Each rectangle is centred at (i, 0.5) and measures 2i by 1.
            aView.DrawnEntities.Add(New cGrEntRectangle(i, 0.5, 2 * i, 1))
            ' ComputeBounds is called before CenterViews so that ProjectedBounds exists for it to
            ' read and move.
            aView.ComputeBounds()
            aViews.Add(aView)
        Next
        aReport.Pages(0).CenterViews(aViews)
        Dim aArea As cRectangle2D = aReport.Pages(0).ClientArea
        Dim aLow As sBounds2D = aViews(0).ProjectedBounds, aHigh As sBounds2D = aViews(1).ProjectedBounds
        ' The views are sorted by MinY because the tests do not assume which one CenterViews
        ' stacks lower.
        If aLow.MinY > aHigh.MinY Then aLow = aViews(1).ProjectedBounds : aHigh = aViews(0).ProjectedBounds
        Assert.Equal(aArea.X1 + aArea.Width / 2, aLow.MidX, 6)
        Assert.Equal(aArea.X1 + aArea.Width / 2, aHigh.MidX, 6)
        Assert.Equal(0.5, aHigh.MinY - aLow.MaxY, 6)
        Assert.Equal(aArea.Y1 + aArea.Height / 2, (aLow.MinY + aHigh.MaxY) / 2, 6)
        ' A view away from the origin is centred on the client area too, alone or in a set.
        aViews(0).Move(3, 2, 0)
        aReport.Pages(0).CenterView(aViews(0))
        Assert.Equal(aArea.X1 + aArea.Width / 2, aViews(0).ProjectedBounds.MidX, 6)
        Assert.Equal(aArea.Y1 + aArea.Height / 2, aViews(0).ProjectedBounds.MidY, 6)
        ' Both views are shifted again so the set starts away from the origin before CenterViews.
        aViews(0).Move(3, 2, 0) : aViews(1).Move(3, 2, 0)
        aReport.Pages(0).CenterViews(aViews)
        Assert.Equal(aArea.X1 + aArea.Width / 2, aViews(1).ProjectedBounds.MidX, 6)
    End Sub

    <Fact>
    Public Sub ReportWithNoPagesTurnsToNoPage()
        StartupTests.StartApp()
        Dim aReport As New cReportOld()
        ' Both calls return Nothing when there are no pages.
        Assert.Null(aReport.NextPage())
        Assert.Null(aReport.PreviousPage())
    End Sub

End Class
