''' <summary>Select, move, delete, clipboard, rotate, align, stack, in-place text, undo and redo,
''' through the viewer on a PictureBox with clicks and keys raised on it.</summary>
Public Class ViewerEditTests
    Inherits ViewerKit

    ''' <summary>
    ''' Reassigned by every Setup call, so within a test that calls Setup more than once, Sel and
    ''' the asserts read the newest model.
    ''' </summary>
    Private myModel As cGraphicModel

    ''' <summary>
    ''' Undo and redo are emptied so counts such as the single undo entry after one drag come only
    ''' from the test's own actions. The model is held at -20..60 by -20..40 before ResetView, so
    ''' the view is reset against those fixed bounds rather than the objects' extent.
    ''' </summary>
    Private Sub Setup(ParamArray inObjs() As cGraphicObject)
        OpenViewer(400, 300, inObjs)
        xApp.App.UndoList.Clear()
        xApp.App.RedoList.Clear()
        myModel = myViewer.GraphicModel
        myModel.UseFixedBounds = True
        myModel.ProjectedBounds = New sBounds2D(-20, -20, 60, 40)
        myViewer.ResetView()
    End Sub

    ''' <summary>
    ''' Press and release at one point in model units, with no move between them, so the viewer sees
    ''' a click and not a drag.
    ''' </summary>
    Private Sub Click(inX As Double, inY As Double)
        Raise(myPic, "OnMouseDown", Args(MouseButtons.Left, 1, inX, inY))
        Raise(myPic, "OnMouseUp", Args(MouseButtons.Left, 1, inX, inY))
    End Sub

    ''' <summary>
    ''' The left button stays down through a move to the midpoint and a move to the end, so the
    ''' viewer gets an intermediate move before the release.
    ''' </summary>
    Private Sub Drag(inX1 As Double, inY1 As Double, inX2 As Double, inY2 As Double)
        Raise(myPic, "OnMouseDown", Args(MouseButtons.Left, 1, inX1, inY1))
        Raise(myPic, "OnMouseMove", Args(MouseButtons.Left, 1, (inX1 + inX2) / 2, (inY1 + inY2) / 2))
        Raise(myPic, "OnMouseMove", Args(MouseButtons.Left, 1, inX2, inY2))
        Raise(myPic, "OnMouseUp", Args(MouseButtons.Left, 1, inX2, inY2))
    End Sub

    ''' <summary>
    ''' Reads the selection of the model opened by the latest Setup.
    ''' </summary>
    Private Function Sel() As cGraphicObjects
        Return myModel.SelectedObjects
    End Function

    <Fact>
    Public Sub ClickSelectsWindowSelectsCtrlAAndEscape()
        ' Rectangles are built around their centre (MinX is -5 for this one), so a spans -5..5 by
        ' -2.5..2.5 and b spans 25..35; Click(5, 1) lands on a's right edge.
        Dim a As New cGrEntRectangle(0, 0, 10, 5)
        Dim b As New cGrEntRectangle(30, 0, 10, 5)
        Setup(a, b)
        Dim raised As Integer = 0
        AddHandler myViewer.ObjectsSelected, Sub(s, l) raised += 1

        Click(5, 1)
        Assert.Equal(1, Sel.Count)
        Assert.Same(a, Sel(0))
        Assert.Equal(1, raised)

        ' (20, 15) is clear of both outlines, so the click empties the selection.
        Click(20, 15)
        Assert.Equal(0, Sel.Count)

        ' a window dragged over empty paper selects what lies fully inside it
        Drag(-10, -10, 50, 10)
        ' The window -10..50 by -10..10 encloses both rectangles; raised goes only from 1 to 2
        ' across the empty click and this drag.
        Assert.Equal(2, Sel.Count)
        Assert.Equal(2, raised)

        Key(Keys.Escape)
        Assert.Equal(0, Sel.Count)
        Assert.False(a.Selected Or b.Selected)

        Key(Keys.A Or Keys.Control)
        Assert.Equal(2, Sel.Count)

        ' choosing the select/edit mode again keeps the selection
        myViewer.DrawMode = GrViewerModes.ObjectEdit
        Assert.Equal(2, Sel.Count)
    End Sub

    ''' <summary>
    ''' a and b share the right edge x = 5 and differ only in height, so one click hits both.
    ''' </summary>
    <Fact>
    Public Sub SeveralHitsOfferTheListAndCancelKeepsNothing()
        Dim a As New cGrEntRectangle(0, 0, 10, 5)
        Dim b As New cGrEntRectangle(0, 0, 10, 8)
        Setup(a, b)
        ' Read by the Idle handler: 0 or more picks that list index, -1 presses cancel.
        Dim pick As Integer = 1
        Dim frm As New frmGRSelectedList()
        Dim failure As Exception = Nothing
        ' the list is answered once the dialog's own message loop is idle; an error closes it with Abort
        Dim answer As EventHandler = Sub(s, e)
                                         ' Application.Idle fires for any message loop, so the
                                         ' handler acts only while the list dialog is on screen.
                                         If Not frm.Visible Then Exit Sub
                                         Try
                                             If pick >= 0 Then
                                                 CType(frm.Controls.Find("lstEnts", True)(0), ListBox).SelectedIndex = pick
                                             Else
                                                 CType(frm.Controls.Find("cmdCancel", True)(0), Button).PerformClick()
                                             End If
                                         Catch ex As Exception
                                             failure = ex
                                             ' Closing with Abort lets the modal list return, so
                                             ' the click ends and the error is rethrown in
                                             ' Finally.
                                             frm.DialogResult = DialogResult.Abort
                                         End Try
                                     End Sub
        AddHandler Application.Idle, answer
        Try
            myViewer.SelectionListForm = frm
            myViewer.AllowMultiSelect = True

            ' both outlines pass through (5, 0): the list is offered and the second entry picked
            Click(5, 0)
            Assert.Equal(1, Sel.Count)
            ' The second list entry is the model's second object, b.
            Assert.Same(myModel.GrObjects(1), Sel(0))

            ' the next click after a pick is skipped by the viewer; the one after opens the list again
            Click(20, 15)
            Click(20, 15)
            Assert.Equal(0, Sel.Count)
            pick = -1
            Click(5, 0)
        Finally
            ' Removed before any rethrow so the handler cannot answer dialogs in later tests.
            RemoveHandler Application.Idle, answer
            If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
        End Try
        Assert.Equal(UserResponseTypes.Cancel, frm.UserResponse)
        Assert.Equal(0, Sel.Count)
    End Sub

    <Fact>
    Public Sub DragMovesArrowNudgesAndUndoRedoBringThemBack()
        Dim a As New cGrEntRectangle(0, 0, 10, 5)
        Setup(a)
        Click(5, 1)
        Dim x0 As Double = a.X0, y0 As Double = a.Y0
        ' Dragging from (5, 1) to (8, 3) should move a by 3 and 2; the check allows 0.2 either
        ' way.
        Drag(5, 1, 8, 3)
        Dim dx As Double = a.X0 - x0, dy As Double = a.Y0 - y0
        Assert.True(Math.Abs(dx - 3) < 0.2 And Math.Abs(dy - 2) < 0.2, dx & "," & dy)
        ' Selecting by click adds no undo entry, so the drag is the only one.
        Assert.Equal(1, xApp.App.UndoList.Count)

        myViewer.UndoOperation()
        Assert.Equal(x0, a.X0, 6)
        Assert.Equal(y0, a.Y0, 6)
        myViewer.RedoOperation()
        Assert.Equal(x0 + dx, a.X0, 6)

        ' arrow keys nudge by half a grid division
        myViewer.SetPaperGrid(2, 2, 1, 1)
        Dim x1 As Double = a.X0
        Key(Keys.Right)
        Assert.Equal(x1 + myViewer.PaperGrid.DivX / 2, a.X0, 6)
        myViewer.UndoOperation()
        Assert.Equal(x1, a.X0, 6)
    End Sub

    <Fact>
    Public Sub ShiftDragOfASizingHandleResizesAndUndoRedoIt()
        Dim ln As New cGrEntLine(0, 0, 10, 0)
        Setup(ln)
        Click(5, 0)
        Assert.Equal(1, Sel.Count)
        myViewer.RefreshDisplay()

        ' Shift is reported held through OnKeyDown, so the drag works a sizing handle instead of
        ' moving the line.
        myViewer.OnKeyDown(myPic, New KeyEventArgs(Keys.ShiftKey Or Keys.Shift))
        ' (10, 0) is the line's second end; taking it to (10, 6) moves only Pt2, and Pt1 stays at
        ' the origin.
        Drag(10, 0, 10, 6)
        myViewer.OnKeyUp(myPic, New KeyEventArgs(Keys.ShiftKey))
        Assert.Equal(0.0, ln.Line.Pt1.X, 6)
        Assert.True(Math.Abs(ln.Line.Pt2.Y - 6) < 0.2, ln.Line.Pt2.Y.ToString)
        Dim y2 As Double = ln.Line.Pt2.Y

        myViewer.UndoOperation()
        Assert.Equal(10.0, ln.Line.Pt2.X, 6)
        Assert.Equal(0.0, ln.Line.Pt2.Y, 6)
        Assert.Equal(0.0, ln.Line.Pt1.Y, 6)
        myViewer.RedoOperation()
        Assert.Equal(y2, ln.Line.Pt2.Y, 6)
        Assert.Equal(0.0, ln.Line.Pt1.Y, 6)

        ' a rectangle's right-hand handle takes that edge to the mouse; the left edge stays
        Dim r As New cGrEntRectangle(0, 0, 10, 4)
        Setup(r)
        Click(5, 1)
        myViewer.RefreshDisplay()
        myViewer.OnKeyDown(myPic, New KeyEventArgs(Keys.ShiftKey Or Keys.Shift))
        Drag(5, 0, 8, 1)
        myViewer.OnKeyUp(myPic, New KeyEventArgs(Keys.ShiftKey))
        Assert.True(Math.Abs(r.Width - 13) < 0.2, r.Width.ToString)
        Assert.Equal(4.0, r.Height, 6)
        Assert.Equal(-5.0, r.ProjectedBounds.MinX, 6)
        myViewer.UndoOperation()
        Assert.Equal(5.0, r.ProjectedBounds.MaxX, 6)
        myViewer.RedoOperation()
        Assert.True(Math.Abs(r.ProjectedBounds.MaxX - 8) < 0.2, r.ProjectedBounds.MaxX.ToString)
    End Sub

    <Fact>
    Public Sub DeleteKeyAndSelectionDeleteRaiseObjectsDeletedAndUndo()
        Dim a As New cGrEntRectangle(0, 0, 10, 5)
        Dim b As New cGrEntRectangle(30, 0, 10, 5)
        Setup(a, b)
        Dim deleted As New List(Of Integer)
        ' Records the size of each deleted list; one object per delete gives {1, 1}.
        AddHandler myViewer.ObjectsDeleted, Sub(l) deleted.Add(l.Count)

        Click(5, 1)
        Key(Keys.Delete)
        Assert.False(a.Alive)
        Click(35, 1)
        myViewer.SelectionDelete()
        Assert.False(b.Alive)
        Assert.Equal(New Integer() {1, 1}, deleted.ToArray)

        ' Undo runs newest first: the first undo revives b, the second a.
        myViewer.UndoOperation()
        Assert.True(b.Alive)
        myViewer.UndoOperation()
        Assert.True(a.Alive)
        myViewer.RedoOperation()
        Assert.False(a.Alive)

        ' with HandleDelete off the key leaves the selection alone
        myViewer.HandleDelete = False
        ' After the redo a is dead again and b alive, so this click selects b for the disabled
        ' Delete key.
        Click(35, 1)
        Key(Keys.Delete)
        Assert.True(b.Alive)
    End Sub

    <Fact>
    Public Sub CutCopyPasteAndUndo()
        Dim a As New cGrEntRectangle(0, 0, 10, 5)
        Setup(a)
        Click(5, 1)
        Assert.Equal(1, Sel.Count)
        Assert.Equal(1, myViewer.SelectionCopy().Count)
        Dim pasted As cGraphicObjects = myViewer.SelectionPaste()
        Assert.Equal(2, myModel.GrObjects.Count)
        Dim p As cGrEntRectangle = myModel.GrObjects(1)
        Assert.Same(p, pasted(0))                               ' the paste returns what it added
        Assert.True(p.Alive)
        Assert.NotSame(a, p)
        ' a's MinX is -5, so the paste lands 0.2 to the right of the original.
        Assert.Equal(-4.8, p.ProjectedBounds.MinX, 6)
        Assert.Equal(10.0, p.Width, 6)
        Assert.Equal(-5.0, a.ProjectedBounds.MinX, 6)

        myViewer.UndoOperation()
        Assert.False(p.Alive)
        myViewer.RedoOperation()
        Assert.True(p.Alive)

        myViewer.SelectionCut()
        Assert.False(a.Alive)
        myViewer.UndoOperation()
        Assert.True(a.Alive)

        ' a line, a text and a circle: a paste of the copy of the copy keeps the kind, the text and the size
        For Each k As cGraphicObject In New cGraphicObject() {New cGrEntLine(0, 0, 10, 0), New cGrEntTextInRect(0, 0, 10, 5, "Hi"), New cGrEntCircleInRect(0, 0, 4)}
            ' A fresh Setup per object keeps the model to the original plus two pastes, so index 2
            ' is the second paste.
            Setup(k)
            Key(Keys.Control Or Keys.A)
            myViewer.SelectionCopy()
            myViewer.SelectionPaste()
            myViewer.SelectionPaste()
            Dim c As cGraphicObject = myModel.GrObjects(2)
            Assert.IsType(k.GetType, c)
            Assert.False(c.Selected)                            ' the paste is not in the selection: no handles
            Assert.Equal(k.Caption, c.Caption)
            ' The second paste still sits 0.2 right and 0.2 up of the original, not 0.4.
            Assert.Equal(k.ProjectedBounds.MinX + 0.2, c.ProjectedBounds.MinX, 6)
            Assert.Equal(k.ProjectedBounds.MaxY + 0.2, c.ProjectedBounds.MaxY, 6)
        Next
    End Sub

    <Fact>
    Public Sub RotateAlignStackAndUndo()
        Dim ln As New cGrEntLine(0, 0, 10, 0)
        Dim b As New cGrEntRectangle(30, 10, 10, 5)
        Setup(ln, b)
        Click(5, 0)
        ' The line from (0, 0) to (10, 0) turns about its midpoint (5, 0), ending vertical at x =
        ' 5 with length 10.
        myViewer.SelectionRotateRight90()
        Assert.Equal(5.0, ln.Line.Pt1.X, 6)
        Assert.Equal(5.0, ln.Line.Pt2.X, 6)
        Assert.Equal(10.0, Math.Abs(ln.Line.Pt2.Y - ln.Line.Pt1.Y), 6)
        myViewer.UndoOperation()
        Assert.Equal(0.0, ln.Line.Pt1.Y, 6)
        Assert.Equal(0.0, ln.Line.Pt2.Y, 6)
        myViewer.RedoOperation()
        Assert.Equal(5.0, ln.Line.Pt2.X, 6)
        ' The redone rotation is undone first, so the left rotation starts from the horizontal
        ' line.
        myViewer.UndoOperation()
        myViewer.SelectionRotateLeft90()
        Assert.Equal(5.0, ln.Line.Pt1.X, 6)
        myViewer.UndoOperation()
        Assert.Equal(0.0, ln.Line.Pt1.Y, 6)

        Key(Keys.A Or Keys.Control)
        Dim bx As Double = b.X0, by As Double = b.Y0
        ' The line's MinX is 0, so aligning left puts b's left edge at 0.
        myViewer.AlignObjects(ObjectAlignTypes.Left)
        Assert.Equal(0.0, b.ProjectedBounds.MinX, 6)
        myViewer.UndoOperation()
        Assert.Equal(bx, b.X0, 6)
        myViewer.AlignObjects(ObjectAlignTypes.Top)
        ' The line's MaxY is 0, so aligning to the top puts b's top edge at 0.
        Assert.Equal(0.0, b.ProjectedBounds.MaxY, 6)
        myViewer.UndoOperation()
        Assert.Equal(by, b.Y0, 6)

        ' b's left edge goes to the line's MaxX 10 plus the gap 1, giving 11; vertically, the
        ' line's MaxY 0 plus 1 gives b's MinY of 1.
        myViewer.StackObjectsHorizontal(1)
        Assert.Equal(11.0, b.ProjectedBounds.MinX, 6)
        myViewer.UndoOperation()
        ' Each alignment and stack is undone and checked against b's starting X0 or Y0, so the
        ' next one starts from the original placement.
        Assert.Equal(bx, b.X0, 6)
        myViewer.StackObjectsVertical(1)
        Assert.Equal(1.0, b.ProjectedBounds.MinY, 6)
        myViewer.UndoOperation()
        Assert.Equal(by, b.Y0, 6)
    End Sub

    <Fact>
    Public Sub DoubleClickOrEnterOpensTheTextBoxAndTheNextClickWritesTheCaption()
        Dim t As New cGrEntTextInRect(0, 0, 10, 5, "Hello")
        Setup(t)
        ' The text box needs a shown parent form, since a WinForms control reports Visible as
        ' False while its parent is hidden.
        Dim frm As New Form()
        Dim tb As New TextBox()
        frm.Controls.Add(myPic)
        frm.Controls.Add(tb)
        tb.Visible = False
        myViewer.TextBox = tb
        frm.Show()
        myViewer.RefreshDisplay()
        Click(5, 2)
        Assert.Equal(1, Sel.Count)

        ' The text rectangle is handed to the viewer before the double-click.
        myViewer.EditTextBox(t.TextBox, t)
        Raise(myPic, "OnDoubleClick", EventArgs.Empty)
        Assert.True(tb.Visible)
        Assert.Equal("Hello", tb.Text)
        tb.Text = "World"
        ' A click on empty paper closes the box and writes its text into the caption.
        Click(20, 15)
        Assert.False(tb.Visible)
        Assert.Equal("World", t.Caption)

        myViewer.EditTextBox(t.TextBox, t)
        ' Enter opens the same box as the double-click does.
        Key(Keys.Enter)
        Assert.True(tb.Visible)
        tb.Text = "Again"
        Click(20, 15)
        Assert.Equal("Again", t.Caption)

        myViewer.ActivateTextBoxEditing(t)
        Assert.True(tb.Visible)
        frm.Close()
    End Sub

End Class
