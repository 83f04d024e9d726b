''' <summary>Shared set-up for the Gr2D tests: a viewer mapped onto a bitmap, ink counting and the extent of a colour.</summary>
Friend Module Gr2DKit

    ''' <summary>A viewer on a PictureBox of the bitmap's size, whose window shows inBounds.</summary>
    Friend Function MakeViewer(ByVal inBounds As sBounds2D, ByVal inW As Integer, ByVal inH As Integer) As cGraphicViewerGDI
        StartupTests.StartApp()
        Dim pic As New PictureBox()
        pic.Width = inW : pic.Height = inH
        Dim v As New cGraphicViewerGDI(pic)
        v.ViewBounds = inBounds
        v.SetPaperTransforms()
        Return v
    End Function

    ''' <summary>Pixels of the bitmap that are not white.</summary>
    Friend Function CountInk(ByVal inBm As Bitmap) As Integer
        Dim n As Integer = 0
        For x As Integer = 0 To inBm.Width - 1
            For y As Integer = 0 To inBm.Height - 1
                If inBm.GetPixel(x, y).ToArgb <> Color.White.ToArgb Then n += 1
            Next
        Next
        Return n
    End Function

    ''' <summary>The box around the pixels that are mostly the given colour (Empty if none).</summary>
    Friend Function Extent(inBM As Bitmap, inColor As Color) As Rectangle
        Return Extent(inBM, Function(c) Math.Abs(CInt(c.R) - inColor.R) < 100 And Math.Abs(CInt(c.G) - inColor.G) < 100 And Math.Abs(CInt(c.B) - inColor.B) < 100)
    End Function

    Friend Function Extent(inBM As Bitmap, inIs As Func(Of Color, Boolean)) As Rectangle
        Dim x1 As Integer = Integer.MaxValue, y1 As Integer = Integer.MaxValue, x2 As Integer = -1, y2 As Integer = -1
        For x As Integer = 0 To inBM.Width - 1
            For y As Integer = 0 To inBM.Height - 1
                If inIs(inBM.GetPixel(x, y)) Then
                    x1 = Math.Min(x1, x) : y1 = Math.Min(y1, y) : x2 = Math.Max(x2, x) : y2 = Math.Max(y2, y)
                End If
            Next
        Next
        If x2 < 0 Then Return Rectangle.Empty
        Return Rectangle.FromLTRB(x1, y1, x2 + 1, y2 + 1)
    End Function

    ''' <summary>Draws inDraw onto a new white bitmap through a viewer that shows inBounds; returns the bitmap.</summary>
    Friend Function DrawOnBitmap(ByVal inBounds As sBounds2D, ByVal inDraw As Action(Of Graphics, cGraphicViewerGDI)) As Bitmap
        Dim bm As New Bitmap(200, 200)
        Dim v As cGraphicViewerGDI = MakeViewer(inBounds, bm.Width, bm.Height)
        Using g As Graphics = Graphics.FromImage(bm)
            g.Clear(Color.White)
            inDraw(g, v)
        End Using
        Return bm
    End Function

    Friend Function P(ByVal inX As Double, ByVal inY As Double) As sPoint2D
        Return New sPoint2D(inX, inY)
    End Function

    ''' <summary>A graphic file writer that keeps the arrow angles and dimension lines it is given.</summary>
    Friend Class RecordingWriter
        Inherits cGraphicFileWriter
        Public ArrowAngles As New List(Of Double)
        Public DimLines As New List(Of cDimLine2D)
        Public Overrides Function WriteArrowHead(ByVal inAr As sArrowHead, ByRef InPoint As sPoint2D, ByRef isLeftSide As Boolean, ByRef inAngle As Double, ByVal inFmt As sDrawProperties) As Boolean
            ArrowAngles.Add(inAngle)
            Return True
        End Function
        Public Overrides Sub WriteDimLine2D(ByVal inObj As cDimLine2D)
            DimLines.Add(inObj)
        End Sub
    End Class

End Module
