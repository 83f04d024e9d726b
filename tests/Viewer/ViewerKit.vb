''' <summary>
''' Shared set-up for the viewer tests: a viewer on a PictureBox, with mouse and key events raised on
''' it the way real ones arrive. Public because the public test classes inherit it.
''' </summary>
Public MustInherit Class ViewerKit

    Protected myPic As PictureBox
    Protected myViewer As cGraphicViewerGDI

    ''' <summary>A viewer on a new inW x inH PictureBox over a model holding the given objects.</summary>
    Protected Function OpenViewer(inW As Integer, inH As Integer, ParamArray inObjs() As cGraphicObject) As cGraphicViewerGDI
        StartupTests.StartApp()
        myPic = New PictureBox()
        myPic.Width = inW : myPic.Height = inH
        myViewer = New cGraphicViewerGDI(myPic)
        Dim aModel As New cGraphicModel()
        For Each aObj As cGraphicObject In inObjs
            aModel.GrObjects.Add(aObj, "")
        Next
        myViewer.GraphicModel = aModel
        myViewer.ViewSettings = New cViewSettings(1)
        Return myViewer
    End Function

    ''' <summary>Raises an event of a control through its protected On... method (e.g. "OnMouseDown").</summary>
    Protected Shared Sub Raise(inTarget As Control, inName As String, inArgs As EventArgs)
        GetType(Control).GetMethod(inName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(inTarget, New Object() {inArgs})
    End Sub

    ''' <summary>Mouse event arguments at a device point.</summary>
    Protected Shared Function Mouse(inButton As MouseButtons, inX As Integer, inY As Integer, Optional inDelta As Integer = 0) As MouseEventArgs
        Return New MouseEventArgs(inButton, 1, inX, inY, inDelta)
    End Function

    ''' <summary>Mouse event arguments at a projected point.</summary>
    Protected Function Args(inButton As MouseButtons, inClicks As Integer, inX As Double, inY As Double) As MouseEventArgs
        Return New MouseEventArgs(inButton, inClicks, CInt(Math.Round(myViewer.ProjectedToDeviceX(inX))), CInt(Math.Round(myViewer.ProjectedToDeviceY(inY))), 0)
    End Function

    ''' <summary>Moves to and clicks at a projected point.</summary>
    Protected Sub ClickAt(inX As Double, inY As Double, Optional inButton As MouseButtons = MouseButtons.Left)
        Raise(myPic, "OnMouseMove", Args(MouseButtons.None, 0, inX, inY))
        Raise(myPic, "OnMouseDown", Args(inButton, 1, inX, inY))
        Raise(myPic, "OnMouseUp", Args(inButton, 1, inX, inY))
    End Sub

    ''' <summary>Double-clicks at a projected point the way Windows reports it.</summary>
    Protected Sub DoubleClickAt(inX As Double, inY As Double)
        ClickAt(inX, inY)
        Raise(myPic, "OnMouseDown", Args(MouseButtons.Left, 2, inX, inY))
        Raise(myPic, "OnDoubleClick", EventArgs.Empty)
        Raise(myPic, "OnMouseUp", Args(MouseButtons.Left, 1, inX, inY))
    End Sub

    Protected Sub Key(inKey As Keys)
        myViewer.OnKeyDown(myPic, New KeyEventArgs(inKey))
        myViewer.OnKeyUp(myPic, New KeyEventArgs(inKey))
    End Sub

    Protected Shared Sub AssertPoint(inX As Double, inY As Double, inPt As sPoint2D, Optional inDigits As Integer = 6)
        Assert.Equal(inX, inPt.X, inDigits)
        Assert.Equal(inY, inPt.Y, inDigits)
    End Sub

End Class
