''' <summary>
''' The viewer's show, zoom, pan and rotate jobs, through cGraphicViewerGDI on a PictureBox.
''' One rectangle 10 x 5 centred on the origin, in a 400 x 300 box with 10% margins, fills
''' 320 x 160 px (40..360, 70..230) after ResetView.
''' </summary>
Public Class ViewerShowZoomPanTests
    Inherits ViewerKit

    Private Shared ReadOnly EntColor As Color = Color.Blue

    ''' <summary>A viewer on a new picture box, showing one rectangle as the host sets it up.</summary>
    Private Function NewViewer(ByRef outPic As PictureBox, ByRef outRect As cGrEntRectangle) As cGraphicViewerGDI
        outPic = OpenViewer(400, 300).PicBox
        ' Owners of a cGrEntRectangle give it its draw properties (as cGrEntCircleInRect does).
        outRect = New cGrEntRectangle(0, 0, 10, 5)
        outRect.DrawProperties = New sDrawProperties(EntColor, 1)
        myViewer.GraphicModel.GrObjects.Add(outRect, "")
        myViewer.SetMargins(0.1, 0.1, 0.1, 0.1)
        myViewer.ResetView()
        Return myViewer
    End Function

    ''' <summary>Grid lines are grey, darker than the white paper and the grey control colour.</summary>
    Private Shared Function IsGrid(c As Color) As Boolean
        Return c.R = c.G And c.G = c.B And c.R < 230
    End Function

    Private Shared Sub AssertNear(inExpected As Integer, inActual As Integer, Optional inTol As Integer = 3)
        Assert.True(Math.Abs(inActual - inExpected) <= inTol, "expected " & inExpected & ", shown " & inActual)
    End Sub

    Private Shared Sub AssertShown(inExpected As Rectangle, inShown As Rectangle)
        Assert.True(inExpected = inShown, "expected " & inExpected.ToString & ", shown " & inShown.ToString)
    End Sub

    ''' <summary>What the screen shows: the picture box painted into a bitmap through its Paint event.</summary>
    Private Shared Function Screen(inPic As PictureBox) As Bitmap
        Dim aBM As New Bitmap(inPic.Width, inPic.Height)
        Using aGr As Graphics = Graphics.FromImage(aBM)
            Raise(inPic, "OnPaint", New PaintEventArgs(aGr, New Rectangle(0, 0, inPic.Width, inPic.Height)))
        End Using
        Return aBM
    End Function

    ''' <summary>A model with one of the library's entities, ResetView, and its pixels in DrawnImage.</summary>
    <Fact>
    Public Sub ResetViewDrawsTheModelEntityIntoDrawnImage()
        Dim aViewer As cGraphicViewerGDI = OpenViewer(100, 50)   ' a new PictureBox's own size
        Dim aRect As New cGrEntRectangle(0, 0, 10, 5)
        aRect.DrawProperties = New sDrawProperties(EntColor, 1)
        aViewer.GraphicModel.GrObjects.Add(aRect, "")
        aViewer.ResetView()
        Assert.False(Extent(aViewer.DrawnImage, EntColor).IsEmpty)
    End Sub

    <Fact>
    Public Sub ShowFitsTheModelRedrawsAndDrawsGridAndBackImage()
        Dim aPic As PictureBox = Nothing, aRect As cGrEntRectangle = Nothing
        Dim aViewer As cGraphicViewerGDI = NewViewer(aPic, aRect)

        ' ResetView fits the 10 x 5 model into the 320 x 240 area inside the margins, centred
        Dim aExt As Rectangle = Extent(aViewer.DrawnImage, EntColor)
        AssertNear(40, aExt.Left) : AssertNear(360, aExt.Right)
        AssertNear(70, aExt.Top) : AssertNear(230, aExt.Bottom)
        Assert.Equal(aExt, Extent(Screen(aPic), EntColor))

        ' RefreshDisplay redraws the screen after the model changed: 2.5 units right = 80 px
        aRect.Move(2.5, 0, 0)
        aViewer.RefreshDisplay()
        AssertNear(aExt.Left + 80, Extent(Screen(aPic), EntColor).Left)
        AssertNear(aExt.Left + 80, Extent(aViewer.DrawnImage, EntColor).Left)

        ' the paper grid shows only with ShowGrid
        Assert.True(Extent(aViewer.DrawnImage, AddressOf IsGrid).IsEmpty)
        aViewer.ShowGrid = True
        aViewer.RefreshDisplay()
        Assert.False(Extent(aViewer.DrawnImage, AddressOf IsGrid).IsEmpty)
        Assert.False(Extent(Screen(aPic), AddressOf IsGrid).IsEmpty)
        ' with no paper grid the model still draws and clears
        Dim aGrid As cPaperGrid = aViewer.PaperGrid
        aViewer.PaperGrid = Nothing
        aViewer.ClearDisplay()
        aViewer.RefreshDisplay()
        Assert.False(Extent(aViewer.DrawnImage, EntColor).IsEmpty)
        aViewer.PaperGrid = aGrid
        aViewer.ShowGrid = False

        ' the back image is drawn behind the model, over the model's reset bounds
        Dim aImg As New Bitmap(100, 50)
        aImg.SetResolution(96, 96) ' as an image loaded from a file has (Mono leaves a new one at 0)
        Using aGr As Graphics = Graphics.FromImage(aImg)
            aGr.Clear(Color.Red)
        End Using
        aViewer.BackImage = aImg
        aViewer.ShowBackImage = True
        aViewer.RefreshDisplay()
        Dim aShown As Bitmap = aViewer.DrawnImage
        Dim aRed As Rectangle = Extent(aShown, Color.Red)
        AssertNear(40, aRed.Left) : AssertNear(360, aRed.Right)
        AssertNear(70, aRed.Top) : AssertNear(230, aRed.Bottom)
        ' the moved rectangle's left edge (x = 120) is drawn over the red image
        Dim aEdge As Color = aShown.GetPixel(Extent(aShown, EntColor).Left, 150)
        Assert.True(aEdge.B > 150 And aEdge.R < 100, aEdge.ToString)
        Assert.False(Extent(Screen(aPic), Color.Red).IsEmpty)
        ' A refresh lets go of the screen Graphics that the one before it made.
        aViewer.RefreshDisplay()
        Dim aOld As Graphics = aViewer.Paper
        aViewer.RefreshDisplay()
        Assert.ThrowsAny(Of Exception)(Sub() aOld.Clear(Color.White))
    End Sub

    <Fact>
    Public Sub ZoomCommandsChangeTheShownSizeAndZoomAllBringsItBack()
        Dim aPic As PictureBox = Nothing, aRect As cGrEntRectangle = Nothing
        Dim aViewer As cGraphicViewerGDI = NewViewer(aPic, aRect)
        Dim aFit As Rectangle = Extent(aViewer.DrawnImage, EntColor)

        aViewer.ZoomIn()
        Dim aIn As Rectangle = Extent(Screen(aPic), EntColor)
        Assert.True(aIn.Width > aFit.Width + 20, aIn.ToString)
        aViewer.ZoomOut()
        aViewer.ZoomOut()
        Assert.True(Extent(Screen(aPic), EntColor).Width < aFit.Width - 20, "out " & Extent(Screen(aPic), EntColor).ToString)

        aViewer.ZoomAll()
        AssertShown(aFit, Extent(Screen(aPic), EntColor))

        ' 50 % shows the model half as large, ZoomWidth fits it again
        aViewer.ZoomByPercentage(50)
        AssertNear(160, Extent(Screen(aPic), EntColor).Width)
        aViewer.ZoomWidth()
        AssertShown(aFit, Extent(Screen(aPic), EntColor))

        ' ZoomSelection fits the selection, ZoomPrevious goes back to the view before it
        aViewer.ZoomByPercentage(50)
        aViewer.GraphicModel.SelectAll()
        aViewer.ZoomSelection()
        AssertShown(aFit, Extent(Screen(aPic), EntColor))
        aViewer.ZoomPrevious()
        AssertNear(160, Extent(Screen(aPic), EntColor).Width)

        ' ZoomAll fits the model where it is now, after a move
        aRect.Move(30, 0, 0)
        aViewer.ZoomAll()
        AssertShown(aFit, Extent(Screen(aPic), EntColor))
    End Sub

    ''' <summary>ZoomWidth fits the width where the model's height would limit the fit.</summary>
    <Fact>
    Public Sub ZoomWidthFitsTheWidthOfATallModel()
        Dim aPic As PictureBox = Nothing, aRect As cGrEntRectangle = Nothing
        Dim aViewer As cGraphicViewerGDI = NewViewer(aPic, aRect)
        ' stood on end the rectangle is 5 wide and 10 high: its width fills the 320 px inside the margins
        aViewer.RotateZ(90)
        aViewer.ZoomWidth()
        Dim aExt As Rectangle = Extent(Screen(aPic), EntColor)
        AssertNear(40, aExt.Left) : AssertNear(360, aExt.Right)
    End Sub

    <Fact>
    Public Sub ZoomWindowBoxAndWheelByMouse()
        Dim aPic As PictureBox = Nothing, aRect As cGrEntRectangle = Nothing
        Dim aViewer As cGraphicViewerGDI = NewViewer(aPic, aRect)
        Dim aFit As Rectangle = Extent(aViewer.DrawnImage, EntColor)

        ' a box dragged from the model's top left corner to its centre fills the view
        aViewer.DrawMode = GrViewerModes.ZoomDiagonalBox
        Raise(aPic, "OnMouseDown", Mouse(MouseButtons.Left, 40, 70))
        Raise(aPic, "OnMouseMove", Mouse(MouseButtons.Left, 120, 110))
        Raise(aPic, "OnMouseMove", Mouse(MouseButtons.Left, 200, 150))
        Raise(aPic, "OnMouseUp", Mouse(MouseButtons.Left, 200, 150))
        Dim aBox As Rectangle = Extent(Screen(aPic), EntColor)
        AssertNear(40, aBox.Left) : AssertNear(70, aBox.Top)
        Assert.Equal(aPic.Width, aBox.Right) : Assert.Equal(aPic.Height, aBox.Bottom)

        ' wheel forward zooms in, back zooms out (the pointer is in the box)
        aViewer.DrawMode = GrViewerModes.ObjectEdit
        aViewer.ZoomAll()
        Raise(aPic, "OnMouseEnter", EventArgs.Empty)
        Raise(aPic, "OnMouseWheel", Mouse(MouseButtons.None, 200, 150, 120))
        Assert.True(Extent(Screen(aPic), EntColor).Width > aFit.Width + 20, "wheel in " & Extent(Screen(aPic), EntColor).ToString)
        Raise(aPic, "OnMouseWheel", Mouse(MouseButtons.None, 200, 150, -120))
        Raise(aPic, "OnMouseWheel", Mouse(MouseButtons.None, 200, 150, -120))
        Assert.True(Extent(Screen(aPic), EntColor).Width < aFit.Width - 20, "out " & Extent(Screen(aPic), EntColor).ToString)
    End Sub

    <Fact>
    Public Sub PanCommandsMoveTheShownModel()
        Dim aPic As PictureBox = Nothing, aRect As cGrEntRectangle = Nothing
        Dim aViewer As cGraphicViewerGDI = NewViewer(aPic, aRect)
        Dim aFit As Rectangle = Extent(aViewer.DrawnImage, EntColor)

        ' each step is a tenth of the view: 1 of 10 units wide, 0.5 of 5 high = 32 px and 16 px
        aViewer.PanLeft()
        Dim aLeft As Rectangle = Extent(Screen(aPic), EntColor)
        AssertNear(aFit.Left - 32, aLeft.Left) : AssertNear(aFit.Top, aLeft.Top)
        aViewer.PanRight()
        AssertShown(aFit, Extent(Screen(aPic), EntColor))
        aViewer.PanUp()
        Dim aUp As Rectangle = Extent(Screen(aPic), EntColor)
        AssertNear(aFit.Left, aUp.Left) : AssertNear(aFit.Top - 16, aUp.Top)
        aViewer.PanDown()
        AssertShown(aFit, Extent(Screen(aPic), EntColor))
    End Sub

    <Fact>
    Public Sub DragPanInPanModeAndWithMiddleButton()
        Dim aPic As PictureBox = Nothing, aRect As cGrEntRectangle = Nothing
        Dim aViewer As cGraphicViewerGDI = NewViewer(aPic, aRect)
        Dim aFit As Rectangle = Extent(aViewer.DrawnImage, EntColor)

        ' in the pan mode a left drag moves the model with the mouse
        aViewer.DrawMode = GrViewerModes.MovePan
        Raise(aPic, "OnMouseDown", Mouse(MouseButtons.Left, 100, 100))
        Raise(aPic, "OnMouseMove", Mouse(MouseButtons.Left, 120, 110))
        Raise(aPic, "OnMouseMove", Mouse(MouseButtons.Left, 130, 120))
        Raise(aPic, "OnMouseUp", Mouse(MouseButtons.Left, 130, 120))
        Dim aDrag As Rectangle = Extent(Screen(aPic), EntColor)
        AssertNear(aFit.Left + 30, aDrag.Left) : AssertNear(aFit.Top + 20, aDrag.Top)

        ' Esc leaves the pan mode
        aViewer.OnKeyUp(aPic, New KeyEventArgs(Keys.Escape))
        Assert.Equal(GrViewerModes.ObjectEdit, aViewer.DrawMode)

        ' a middle button drag pans from the edit mode and returns to it
        Raise(aPic, "OnMouseDown", Mouse(MouseButtons.Middle, 130, 120))
        Raise(aPic, "OnMouseMove", Mouse(MouseButtons.Middle, 100, 100))
        Raise(aPic, "OnMouseUp", Mouse(MouseButtons.Middle, 100, 100))
        AssertShown(aFit, Extent(Screen(aPic), EntColor))
        Assert.Equal(GrViewerModes.ObjectEdit, aViewer.DrawMode)
    End Sub

    <Fact>
    Public Sub RotateZTurnsTheShownModel()
        Dim aPic As PictureBox = Nothing, aRect As cGrEntRectangle = Nothing
        Dim aViewer As cGraphicViewerGDI = NewViewer(aPic, aRect)

        ' a quarter turn stands the 10 x 5 rectangle on end: 160 px wide, 320 px would be high,
        ' so it is fitted again by ResetView to 120 x 240
        aViewer.RotateZ(90)
        aViewer.RefreshDisplay()
        Dim aTurned As Rectangle = Extent(Screen(aPic), EntColor)
        AssertNear(160, aTurned.Width) : AssertNear(120, aTurned.Left)
        aViewer.ResetView()
        Dim aFit As Rectangle = Extent(Screen(aPic), EntColor)
        AssertNear(120, aFit.Width) : AssertNear(240, aFit.Height)
    End Sub

End Class
