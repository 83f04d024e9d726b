''' <summary>
''' Snaps while drawing: through the viewer on a PictureBox with clicks raised on it, a
''' click near the place a snap names lands on it.
''' </summary>
Public Class ViewerSnapTests
    Inherits ViewerKit

    Private myPath As sPath2D

    ''' <summary>A viewer over a model holding the given objects, in the polyline draw mode.</summary>
    Private Function NewViewer(ParamArray inObjs() As cGraphicObject) As cGraphicViewerGDI
        OpenViewer(400, 300, inObjs)
        myViewer.ResetView()
        AddHandler myViewer.DrawEnded, Sub(s As cGraphicViewerGDI, p As sPath2D) myPath = p.Duplicate
        myViewer.DrawMode = GrViewerModes.DrawArbPolyline
        Return myViewer
    End Function

    ''' <summary>Counts the red pixels of the snap symbol in a box around a projected point.</summary>
    Private Function RedPixelsAround(inImage As Bitmap, inX As Double, inY As Double, inHalf As Integer) As Integer
        Dim aX As Integer = CInt(Math.Round(myViewer.ProjectedToDeviceX(inX)))
        Dim aY As Integer = CInt(Math.Round(myViewer.ProjectedToDeviceY(inY)))
        Dim n As Integer
        For i As Integer = aX - inHalf To aX + inHalf
            For j As Integer = aY - inHalf To aY + inHalf
                Dim c As Color = inImage.GetPixel(i, j)
                If c.R > 200 And c.G < 80 And c.B < 80 Then n += 1
            Next
        Next
        Return n
    End Function

    ' 40 pixels to a unit and a snap distance of 10 pixels (0.25) on the 400 x 300 box: the
    ' offsets below (0.1 to 0.15) lie inside it.

    <Fact>
    Public Sub SnapGridClickLandsOnGridNode()
        Dim v As cGraphicViewerGDI = NewViewer(New cGrEntRectangle(5, 2.5, 10, 5))
        v.SetPaperGrid(0.5, 0.5, 10, 10)
        v.SnapGrid = True
        ClickAt(1.1, 2.4)
        DoubleClickAt(3.35, 1.9)
        AssertPoint(1.0, 2.5, myPath(1))
        AssertPoint(3.5, 2.0, myPath(2))
        Assert.Equal(3.5, v.SnapXToGrid(3.35), 6)
        Assert.Equal(2.0, v.SnapYToGrid(1.9), 6)
        v.SnapGrid = False
        Assert.Equal(3.35, v.SnapXToGrid(3.35), 6)
    End Sub

    <Fact>
    Public Sub SnapPointsAndMidsLandOnThemAndShowTheSymbol()
        Dim v As cGraphicViewerGDI = NewViewer(New cGrEntRectangle(5, 2.5, 10, 5))
        v.SnapPoints = True
        v.SnapLineMids = True
        ClickAt(9.9, 4.9)           'a corner
        DoubleClickAt(5.1, 0.1)     'the mid-point of the bottom edge
        AssertPoint(10, 5, myPath(1))
        AssertPoint(5, 0, myPath(2))

        ' the symbol shows where the moving mouse snapped, and only with ShowSnaps
        Raise(myPic, "OnMouseMove", Args(MouseButtons.None, 0, 5.15, 4.85))
        Assert.Equal(0, RedPixelsAround(v.DrawnImage, 5, 5, 6))
        v.ShowSnaps = True
        Raise(myPic, "OnMouseMove", Args(MouseButtons.None, 0, 5.15, 4.85))
        Dim aImage As Bitmap = v.DrawnImage
        Assert.True(RedPixelsAround(aImage, 5, 5, 6) > 10)
        Assert.True(RedPixelsAround(aImage, 5 - 5 / 40.0, 5, 1) > 0)   'the left side of the square, 5 pixels off

        ' a snap distance set by the host holds after a refresh: 0.14 off is now too far
        v.SnapDistance = 0.1
        v.RefreshDisplay()
        ClickAt(9.9, 4.9)
        DoubleClickAt(5.05, 0.05)
        Assert.True(myPath(1).DistanceFromPoint(New sPoint2D(10, 5)) > 0.05)
        AssertPoint(5, 0, myPath(2))
    End Sub

    <Fact>
    Public Sub SnapLinesIntersectionsAndNormalsLandOnTheirPoints()
        Dim v As cGraphicViewerGDI = NewViewer(New cGrEntRectangle(5, 2.5, 10, 5), New cGrEntRectangle(7, 4.5, 2, 5))
        ClickAt(2, 2)
        v.SnapLines = True
        ClickAt(3, 4.9)             'the nearest point on the top edge
        v.SnapLines = False
        v.SnapNormals = True
        ClickAt(4.4, 0.1)           'the foot of the normal from (3, 5) to the bottom edge
        v.SnapNormals = False
        v.SnapIntersections = True
        DoubleClickAt(6.1, 5.1)     'the top edge crossing the second rectangle
        AssertPoint(2, 2, myPath(1))
        AssertPoint(3, 5, myPath(2))
        AssertPoint(3, 0, myPath(3))
        AssertPoint(6, 5, myPath(4))
    End Sub

    <Fact>
    Public Sub SnapAnglesAndLengthHoldTheNextPoint()
        Dim v As cGraphicViewerGDI = NewViewer(New cGrEntRectangle(5, 2.5, 10, 5))
        v.DrawConstraint = GrDrawContraintTypes.Angle
        v.SnapAngles = True
        v.SnapLength = 1.0
        ClickAt(1, 1)
        DoubleClickAt(3.9, 4.0)     'near 45 degrees, 4.2 long
        AssertPoint(1, 1, myPath(1))
        Assert.Equal(1 + 4 / Math.Sqrt(2), myPath(2).X, 2)
        Assert.Equal(1 + 4 / Math.Sqrt(2), myPath(2).Y, 2)

        v.SnapLength = 0.5
        Assert.Equal(4.5, v.GetSnapedLength(4.3), 6)
        Assert.Equal(90, v.GetSnapedAngle(88.0), 6)
        Assert.Equal(0, v.GetSnapedAngle(358.0), 6)
        Assert.Equal(90, v.GetSnapedDeltaAngle(-271.0), 6)
    End Sub

    <Fact>
    Public Sub SnapsSwitchOffPastTheirCandidateLimits()
        Dim aRects As New List(Of cGraphicObject)
        For i As Integer = 0 To 125
            aRects.Add(New cGrEntRectangle(i * 2, 0, 1, 1))     'five points and four lines each
        Next
        Dim v As cGraphicViewerGDI = NewViewer(aRects.ToArray)
        Dim aPoints As New List(Of Integer), aLines As New List(Of Integer)
        AddHandler v.SnapPointsDeactivated, Sub(n As Integer) aPoints.Add(n)
        AddHandler v.SnapLinesDeactivated, Sub(n As Integer) aLines.Add(n)
        v.SnapPoints = True         '630 points
        v.SnapLineMids = True       '504 mid points
        v.SnapLines = True          '504 lines
        Assert.Equal(New Integer() {630, 504}, aPoints.ToArray)
        Assert.Equal(New Integer() {504}, aLines.ToArray)
        Assert.False(v.SnapPoints Or v.SnapLineMids Or v.SnapLines)
        DoubleClickAt(0.4, 0.4)     'near a corner, no longer snapped
        Assert.True(myPath(1).DistanceFromPoint(New sPoint2D(0.5, 0.5)) > 0.05)
        Assert.Equal(2, aPoints.Count)

        ' at the limit itself (100 rectangles, 500 points) point snapping stays on
        v = NewViewer(aRects.GetRange(0, 100).ToArray)
        v.SnapPoints = True
        Assert.True(v.SnapPoints)
    End Sub

End Class
