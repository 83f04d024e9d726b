' Handles mouse, wheel, double-click, screen-textbox and keyboard input for the GDI graphic
' viewer. Each press and move turns device pixels into raw projected and snapped projected
' coordinates, which are kept in myCurrMouse.Down and myCurrMouse.Move. MouseDown branches on the
' button and myDrawMode: it selects or starts sizing objects, starts or extends the point track
' myMouseTrack, cancels a draw, or switches to a middle-button pan. MouseMove uses that stored
' press state to pan, draw rubber bands, drag selected objects or preview the shape being drawn,
' and it sends hover moves to the model when no button is held. Double-click ends a continuous
' draw by raising DrawEnded, or starts text editing. Typed characters build up in myKeySeq, which
' ProcessKeyboardCommand reads as a typed point; myContDrawActive, myObjDrawClickCount and
' myMouseTrack carry the draw state from one handler to the next.
Option Compare Text
Option Strict Off
Option Explicit On
Imports ZENLELIX.LorvoLix.Common
Namespace Gr2D
    Partial Public Class cGraphicViewerGDI
        '=== PRIVATE MEMBERS =================================================

        'the following are used for editing in the screen textbox

        '=== END PRIVATE MEMBERS ==============================================

        Private Function MouseDown(ByVal e As MouseEventArgs) As FunctionResponse
            ' With no model the function leaves at once and returns the enum's default value
            ' rather than an explicit response.
            If myModel Is Nothing Then Exit Function
            ' In release builds a runtime error jumps to ErrLabel and the caller gets NotOK; in
            ' other builds errors propagate to the caller.
            If xApp.ForRelease Then On Error GoTo ErrLabel

            ' Snap candidates are rebuilt on every press, before SnapMouseCords runs below.
            GenerateSnapEntities()
            myCurrMouse.Down.Button = e.Button
            myCurrMouse.Down.XDev = e.X
            myCurrMouse.Down.YDev = e.Y
            ' The press is kept in three forms: device pixels, raw projected coordinates for
            ' hit-testing, and snapped projected coordinates in Down.X and Down.Y for drawing.
            myCurrMouse.Down.XRaw = DeviceToProjectedX(e.X)
            myCurrMouse.Down.YRaw = DeviceToProjectedY(e.Y)
            Dim X As Double = DeviceToProjectedX(e.X)
            Dim Y As Double = DeviceToProjectedY(e.Y)
            ' X and Y are handed over to be snapped, and the snapped values, not the raw ones, are
            ' what Down.X and Down.Y receive.
            SnapMouseCords(X, Y)
            myCurrMouse.Down.X = X
            myCurrMouse.Down.Y = Y
            myCurrMouse.Down.Active = True

            ' The pending focus textbox is dropped and the picture takes focus, so key events
            ' after the click go to the viewer.
            myFocusTB = Nothing
            myPic.Focus()

            Dim XRaw As Double, YRaw As Double
            Dim selected As Boolean
            Dim elist As Integer
            Dim selList As sSelectableList
            Dim tempName As String
            Dim i As Integer
            Dim entf As cGraphicObject
            Dim sHandleIndex As Integer
            Dim formtxt As cGrEntTextInRect
            Select Case e.Button
                Case MouseButtons.Left
                    myModelMoveStarted = False
                    'changed May 2012
                    Select Case myDrawMode
                        ' These modes copy the current window into myTempWin and leave at once, so
                        ' none of the selection or draw handling below runs for them.
                        Case GrViewerModes.ZoomAll, GrViewerModes.MovePan, GrViewerModes.ZoomDiagonalBox
                            myTempWin = myCurrWin
                            Exit Function
                        Case GrViewerModes.ZoomIn, GrViewerModes.ZoomOut
                            'do nothing exit

                        Case GrViewerModes.ObjectEdit
                            ' Selection works on the raw, unsnapped press point, so hits land
                            ' where the cursor really is and not on a snapped spot.
                            If myAllowSelect And myModel IsNot Nothing Then

                                XRaw = myCurrMouse.Down.XRaw
                                YRaw = myCurrMouse.Down.YRaw


                                ' Down, current and old positions all start at the press point, so
                                ' any movement MouseMove reports later is measured from this
                                ' press.
                                myMouseMovement.Button = e.Button
                                myMouseMovement.DownX = XRaw
                                myMouseMovement.DownY = YRaw
                                myMouseMovement.X = XRaw
                                myMouseMovement.Y = YRaw
                                myMouseMovement.OldX = XRaw
                                myMouseMovement.OldY = YRaw
                                '======================================
                                'Selection: Selection rules:
                                '   Click over a object
                                '       if no other sleelction pick it up
                                '       if other selections are present, drop all but pickup
                                '   Shift click over a object
                                '       if no other sleelctions pick it up
                                '       if other selection present, toggle it no selection was dropped
                                'check for multi select and no shift, if so bypass shift chaec
                                If Not mySkipSelectByMouse Then


                                    ' The model gets the multi-select permission before any
                                    ' selection call below uses it.
                                    myModel.AllowMultiSelect = myAllowMultiSelect
                                    'Check to see if we are resizing
                                    If (myKeyDown AndAlso myKeyEventArgs.Shift) Or myUseMultiSelctWithoutShift Then
                                        myModel.SelectAtSizingHandles(XRaw, YRaw)
                                        myModelJustMoved = False 'must reset for move start
                                    Else
                                        'first check to see if we are already in a selected state and what we seelct fulfill that
                                        selected = False
                                        'by ocne alrady selected
                                        If myModel.SelectedObjects.Count = 1 Then
                                            If myModel.SelectedObjects(0).SelectAtPoint(XRaw, YRaw) Then
                                                selected = True
                                                RaiseEvent ObjectsSelected(Me, myModel.SelectedObjects)
                                            End If
                                        End If
                                        'already selected exit
                                        If selected Then
                                            'nothing
                                        Else
                                            ' The first SelectAtPoint only finds out whether
                                            ' anything is under the cursor; a press over empty
                                            ' space clears the selection and ends there.
                                            myModel.SelectAtPoint(XRaw, YRaw)
                                            If myModel.NewSelection.Count() = 0 Then
                                                myModel.ClearSelection(False)
                                            Else
                                                ' After clearing, the hit test runs again so
                                                ' NewSelection is built on the cleared state, and
                                                ' its count decides between the single-hit and
                                                ' multi-hit paths.
                                                myModel.ClearSelection(False)
                                                myModel.SelectAtPoint(XRaw, YRaw)
                                                elist = myModel.NewSelection.Count

                                                ' Several overlapping hits go to the list dialog
                                                ' only when multi-select is allowed and a list form
                                                ' exists; otherwise every hit is added to the
                                                ' selection.
                                                If elist > 1 Then
                                                    'multiple selections
                                                    If myAllowMultiSelect And mySelListForm IsNot Nothing Then
                                                        'add captions
                                                        AddCaptionsToSelection(myModel.NewSelection)
                                                        ' The list gets one unselected generic entry per
                                                        ' hit; three hits, for example, give Obj-1, Obj-2
                                                        ' and Obj-3.
                                                        selList = New sSelectableList(0)
                                                        For i = 0 To elist - 1
                                                            tempName = "Obj-" + (i + 1).ToString
                                                            Dim tempItem As New sSelectableItem(tempName, False)
                                                            selList.Add(tempItem)
                                                        Next i
                                                        'show the list for selection

                                                        mySelListForm.EntityList = selList
                                                        mySelListForm.ShowDialog()
                                                        If mySelListForm.UserResponse = UserResponseTypes.OK Then
                                                            selList = mySelListForm.EntityList
                                                            ' List items are read from 1 to elist against
                                                            ' NewSelection entries 0 to elist-1; with three
                                                            ' hits, list items 1, 2 and 3 set entries 0, 1 and
                                                            ' 2.
                                                            For i = 1 To elist
                                                                myModel.NewSelection.Item(i - 1).Selected = selList.Item(i).Selected
                                                            Next i
                                                            ' Down.Active is cleared so the moves that follow
                                                            ' the dialog are not taken as a drag, and the next
                                                            ' press is marked to skip selection.
                                                            myCurrMouse.Down.Active = False
                                                            mySkipSelectByMouse = True
                                                        Else
                                                            ' On any response other than OK every hit is marked
                                                            ' unselected before the selection is updated from
                                                            ' NewSelection.
                                                            For i = 0 To elist - 1
                                                                myModel.NewSelection.Item(i).Selected = False
                                                            Next
                                                        End If
                                                        myModel.UpdateSelectionFromNewSelection()
                                                    Else
                                                        myModel.AddNewSelectionToSelection()
                                                    End If

                                                Else
                                                    'only one
                                                    myModel.AddNewSelectionToSelection()
                                                End If
                                                ' ObjectsSelected is raised after both the
                                                ' single-hit and the multi-hit paths, with the
                                                ' model's full selected list.
                                                RaiseEvent ObjectsSelected(Me, myModel.SelectedObjects)
                                            End If
                                        End If
                                    End If
                                    ' Every press that is not skipped reaches the model together
                                    ' with the current mode, whatever the selection result was.
                                    myModel.OnMouseDown(myMouseMovement, myDrawMode) 'send mdl msg for ctrl pt mod
                                    'this is where we decide if we have a sizing operation in the making
                                    If myModel.SelectedObjects.Count = 1 Then
                                        entf = myModel.SelectedObjects(0)
                                        If entf.SizingHandles.IsAnySelected Then
                                            'this is where we start the resizing
                                            sHandleIndex = entf.SizingHandles.SelectedIndex
                                            mySelHandleMouseDownCords = entf.SizingHandles(sHandleIndex).GetPoint
                                            myTempObjParams = entf.GetSizeParameters
                                        End If
                                    End If
                                Else
                                    mySkipSelectByMouse = False
                                End If

                                ' A pending screen-textbox edit is committed on any ObjectEdit
                                ' press: the text goes to the source object's Caption, that object
                                ' shows its text box again, the edit box is hidden, and both flags
                                ' are cleared so a double-click does not reopen it.
                                If myTextBoxActive Then
                                    If myTextSourceObj IsNot Nothing Then
                                        myTextSourceObj.Caption = myTB.Text
                                        formtxt = myTextSourceObj
                                        formtxt.ShowTextBox = True
                                    End If
                                    myTB.Visible = False
                                    myTextBoxActive = False
                                    myTextBoxActiveForDblClick = False
                                End If

                                ' One redraw covers both the selection changes and the committed
                                ' text.
                                RefreshDisplay()
                            End If

                            '=== DRAW RECTANGE
                            'click once to first point, once to opposite point
                        Case GrViewerModes.DrawDiagonalRectangle
                            ' Each press in this mode starts a new track whose first point is the
                            ' snapped press point.
                            ClearMouseTrack()
                            AddToMouseTrack(myCurrMouse.Down)
                            '=== DRAW POLGON BY MOUSE
                            'not click for points, -1 click last
                        Case GrViewerModes.DrawArbPoly, GrViewerModes.DrawArbPolyline, GrViewerModes.DrawRectangle, _
                          GrViewerModes.DrawAngledRectangle, GrViewerModes.DrawCurve, GrViewerModes.DrawCircle3Point, _
                          GrViewerModes.DrawCircle2Point, GrViewerModes.DrawDimLine3Point, GrViewerModes.DrawDimLine3Point, _
                          GrViewerModes.Draw3PointArc

                            ' Only the first press clears the track and sets the click count to 1;
                            ' later presses just add points until a double-click ends the draw or
                            ' a right-click cancels it.
                            If Not myContDrawActive Then
                                'This is the first point
                                ClearMouseTrack()
                                myContDrawActive = True
                                myObjDrawClickCount = 1
                            End If

                            ' The device overload snaps the click and holds it to the draw constraint.
                            AddToMouseTrack(e.X, e.Y)
                        ' For text and object drawing the first press adds the snapped point
                        ' twice: the first copy stays fixed, and the second is the live end that
                        ' MouseMove rewrites as the cursor moves.
                        Case GrViewerModes.DrawText, GrViewerModes.DrawObject
                            'the ene end mode here is set to ThreeClick
                            If Not myContDrawActive Then
                                'This is the first point
                                myObjDrawClickCount = 0
                                ' The end mode picks how the first press starts the draw; an end
                                ' mode not listed here adds nothing and leaves the draw inactive.
                                Select Case myObjDrawEnd
                                    Case GrDrawEndModes.TwoClick, GrDrawEndModes.Free, GrDrawEndModes.OneClick, _
                                         GrDrawEndModes.TwoEndedByPoints, GrDrawEndModes.SingleClick_PreviewEnd ' pt like single pt objects
                                        'This is the first point
                                        ClearMouseTrack()
                                        AddToMouseTrack(myCurrMouse.Down)
                                        AddToMouseTrack(myCurrMouse.Down)
                                        myObjDrawClickCount += 1
                                        myContDrawActive = True
                                        ' One click places the object and ends the draw.
                                        If myObjDrawEnd = GrDrawEndModes.OneClick Then CheckAndTerminateObjectDraw(e)
                                    ' Unlike the TwoClick group, the ThreeClick and FullAuto
                                    ' branches do not clear the track before adding the first
                                    ' pair.
                                    Case GrDrawEndModes.ThreeClick 'polyline like and text 

                                        AddToMouseTrack(myCurrMouse.Down)
                                        AddToMouseTrack(myCurrMouse.Down)
                                        myObjDrawClickCount += 1
                                        myContDrawActive = True
                                    Case GrDrawEndModes.FullAuto, GrDrawEndModes.NPointsByEnter 'circle type objects

                                        AddToMouseTrack(myCurrMouse.Down)
                                        AddToMouseTrack(myCurrMouse.Down)
                                        myObjDrawClickCount += 1
                                        myContDrawActive = True
                                End Select
                            Else
                                'We already have pts and now checking for drawd end
                                If myObjDrawEnd = GrDrawEndModes.ThreeClick Then
                                    ' In ThreeClick mode, the second click adds a point and the
                                    ' third click ends the draw.
                                    If myObjDrawClickCount < 2 Then
                                        AddToMouseTrack(myCurrMouse.Down)
                                        AddToMouseTrack(myCurrMouse.Down)
                                        myObjDrawClickCount += 1
                                        myContDrawActive = True
                                    Else
                                        ' Counting goes press 1 to count 1, press 2 to count 2,
                                        ' then press 3 raises the count to 3 and hands the draw to
                                        ' CheckAndTerminateObjectDraw.
                                        myObjDrawClickCount += 1
                                        CheckAndTerminateObjectDraw(e)
                                    End If

                                ElseIf myObjDrawEnd = GrDrawEndModes.FullAuto Or myObjDrawEnd = GrDrawEndModes.NPointsByEnter Then
                                    AddToMouseTrack(myCurrMouse.Down)
                                    AddToMouseTrack(myCurrMouse.Down)
                                    myObjDrawClickCount += 1
                                    myContDrawActive = True

                                Else 'GrDrawEndModes.TwoClick
                                    myObjDrawClickCount += 1
                                    CheckAndTerminateObjectDraw(e)
                                End If
                            End If
                    End Select  'close out object draw case 0 in

                Case MouseButtons.Right
                    ' The right button cancels a continuous draw: the points so far are dropped.
                    If myContDrawActive Then
                        myMouseTrack.Clear()
                        myContDrawActive = False
                        RefreshDisplay()
                        RaiseEvent CancelContinuousDrawByRightClick(Me)
                    End If

                Case MouseButtons.Middle

                    ' A middle press in Selecting or ObjectEdit changes to a pan, and
                    ' myModeBeforeMiddlePan keeps the mode it replaced.
                    Select Case DrawMode
                        Case GrViewerModes.Selecting, GrViewerModes.ObjectEdit
                            'change to center mouse pan
                            SetPanCursor()
                            myModeBeforeMiddlePan = myDrawMode
                            myDrawMode = GrViewerModes.MovePan
                    End Select
            End Select


            Return FunctionResponse.OK

' Only reached through the release-build error handler, because the normal path returns OK above.
ErrLabel:
            Return FunctionResponse.NotOK


        End Function
        'occurs whether or not mouse button is active
        Private Function MouseMove(ByVal e As MouseEventArgs) As FunctionResponse
            Dim delX As Double
            Dim delY As Double
            Dim aHoverMove As sMouseMovement


            ' Same early exit and release-build error handling as MouseDown.
            If myModel Is Nothing Then Exit Function
            If xApp.ForRelease Then On Error GoTo ErrLabel
            'Drawing trace of rubberbands

            myCurrMouse.Move.Button = e.Button
            ' The move record mirrors the press record, with device, raw projected and snapped
            ' projected forms.
            myCurrMouse.Move.XDev = e.X
            myCurrMouse.Move.YDev = e.Y
            myCurrMouse.Move.XRaw = DeviceToProjectedX(e.X)
            myCurrMouse.Move.YRaw = DeviceToProjectedY(e.Y)
            Dim X As Double = DeviceToProjectedX(e.X)
            Dim Y As Double = DeviceToProjectedY(e.Y)
            SnapMouseCords(X, Y)
            ' The preview follows the draw constraint the next click will get.
            If myContDrawActive And GetBasicDrawMode() = BasicDrawModes.DrawPoly And myMouseTrack.Count > 0 Then GetConstraintCords(myMouseTrack(myMouseTrack.Count).X, myMouseTrack(myMouseTrack.Count).Y, X, Y)
            myCurrMouse.Move.X = X
            myCurrMouse.Move.Y = Y
            myCurrMouse.Move.Active = True

            ' In any active draw mode each move redraws, so the preview follows the cursor even
            ' when no button is held.
            If IsDrawModeActive() Then
                RefreshDisplay()
            End If

            ' The flag is cleared on every move and is set again only while selected objects are
            ' being dragged.
            myIsModelMoving = False

            Select Case e.Button
                Case MouseButtons.Left
                    ' Left-button dragging does nothing unless a press was recorded; the list
                    ' dialog clears that record, so a drag after it is ignored.
                    If myCurrMouse.Down.Active Then
                        Select Case myDrawMode
                            Case GrViewerModes.MovePan

                                ' The device drag is turned into a view shift, with X negated and
                                ' Y kept: dragging 10 px right and 4 px down gives -10 and 4,
                                ' which are then converted to projected width and height.
                                delX = -(myCurrMouse.Move.XDev - myCurrMouse.Down.XDev)
                                delY = (myCurrMouse.Move.YDev - myCurrMouse.Down.YDev)
                                'following converts move to ft
                                delX = DeviceToProjectedW(delX)
                                delY = DeviceToProjectedH(delY)
                                If Not AllowHorizontalMove Then delX = 0 'if we do not allow horiz movement force the transform to be orther

                                If Not AllowVerticalMove Then delY = 0 'if we do not allow vert movement force the transform to be orther

                                myViewBounds.Move(delX, delY)

                                ' Moving the press point to the current position makes each event
                                ' apply only the step since the last one; without it every event
                                ' would reapply the whole drag.
                                myCurrMouse.Down.XDev = myCurrMouse.Move.XDev
                                myCurrMouse.Down.YDev = myCurrMouse.Move.YDev
                                RefreshDisplay()
                            ' The display is redrawn first so the previous rubber-band rectangle
                            ' is gone before the new one is drawn.
                            Case GrViewerModes.ZoomDiagonalBox
                                RefreshDisplay()
                                DrawSelectionRectangle()
                            Case GrViewerModes.ZoomAll

                            Case GrViewerModes.ObjectEdit
                                ' A left drag with nothing selected draws a selection rectangle
                                ' instead of moving anything.
                                If myModel.SelectedObjects.Count = 0 Then
                                    RefreshDisplay()
                                    DrawSelectionRectangle()
                                Else


                                    ' Dragging selected objects needs myAllowMove; the snapped and
                                    ' raw positions, snap state, last key and the viewer are
                                    ' passed to the model together.
                                    If myAllowMove Then
                                        myIsModelMoving = True
                                        RefreshDisplay()
                                        myMouseMovement.Button = e.Button
                                        myMouseMovement.X = myCurrMouse.Move.X
                                        myMouseMovement.Y = myCurrMouse.Move.Y
                                        myMouseMovement.XRaw = myCurrMouse.Move.XRaw
                                        myMouseMovement.YRaw = myCurrMouse.Move.YRaw
                                        myMouseMovement.SnapIsOn = mySnapGrid
                                        myMouseMovement.Key = myCurrMouse.Move.Key
                                        myMouseMovement.Viewer = Me

                                        'If we have move on object, make sure move is > some minun
                                        If Math.Abs(myMouseMovement.DeltaX) > App.Tol.MinMouseMove Or Math.Abs(myMouseMovement.DeltaY) > App.Tol.MinMouseMove Then

                                            'Behaviour changed in the movement of objects.
                                            ' Used to be that a object could be move by dragging but only one at a time
                                            ' never move more than one at a time.
                                            'changed to allow single move per the orginal as a work around for .this will only activate
                                            'if only one entity is selected.  If more than one object we will get the all out move.
                                            myModel.OnMouseMove(myMouseMovement, myDrawMode)

                                            If Not myModel.SelectedObjects.Count < 0 Then
                                                myModelJustMoved = True
                                            End If

                                            RefreshDisplay()
                                        End If
                                    End If
                                    ' The old position moves forward on every left-drag event
                                    ' while there is a selection, whether or not the model was
                                    ' moved.
                                    myMouseMovement.OldX = myCurrMouse.Move.X
                                    myMouseMovement.OldY = myCurrMouse.Move.Y
                                End If
                            Case GrViewerModes.ZoomIn, GrViewerModes.ZoomOut

                            Case GrViewerModes.DrawText, GrViewerModes.DrawObject
                                'draw end by mouse
                                Select Case myObjDrawEnd
                                    ' In these end modes the second track point follows the
                                    ' snapped cursor and the two-point preview is drawn.
                                    Case GrDrawEndModes.TwoClick, GrDrawEndModes.Free, GrDrawEndModes.TwoEndedByPoints
                                        ModifyMouseTrackForSnappedCords(2, myCurrMouse.Move.X, myCurrMouse.Move.Y)
                                        DrawObjectbyMouse2Points()
                                    ' ThreeClick and FullAuto move the last track point, the live
                                    ' end added by MouseDown, to the cursor before drawing the
                                    ' N-point preview.
                                    Case GrDrawEndModes.ThreeClick
                                        ModifyMouseTrackForSnappedCords(myMouseTrack.Count, myCurrMouse.Move.X, myCurrMouse.Move.Y)
                                        DrawObjectbyMouseNPoints(False)
                                    Case GrDrawEndModes.FullAuto
                                        ModifyMouseTrackForSnappedCords(myMouseTrack.Count, myCurrMouse.Move.X, myCurrMouse.Move.Y)
                                        DrawObjectbyMouseNPoints(False)
                                End Select
                            Case Else
                                'Do nothing
                        End Select
                    End If


                ' A middle-button drag pans with the same step-by-step arithmetic as the
                ' left-button MovePan case, including the horizontal and vertical limits.
                Case MouseButtons.Middle
                    If myCurrMouse.Down.Active Then
                        delX = -(myCurrMouse.Move.XDev - myCurrMouse.Down.XDev)
                        delY = (myCurrMouse.Move.YDev - myCurrMouse.Down.YDev)
                        'following converts move to ft
                        delX = DeviceToProjectedW(delX)
                        delY = DeviceToProjectedH(delY)
                        If Not AllowHorizontalMove Then delX = 0 'if we do not allow horiz movement force the transform to be orther

                        If Not AllowVerticalMove Then delY = 0 'if we do not allow vert movement force the transform to be orther

                        myViewBounds.Move(delX, delY)

                        myCurrMouse.Down.XDev = myCurrMouse.Move.XDev
                        myCurrMouse.Down.YDev = myCurrMouse.Move.YDev
                        RefreshDisplay()
                    End If
                Case MouseButtons.None
                    ' With no button held during a continuous draw, the preview routine for the
                    ' current mode draws onto myPaper; DrawCircle2Point uses the rectangle
                    ' preview.
                    If myContDrawActive Then

                        Select Case myDrawMode
                            Case GrViewerModes.DrawArbPoly
                                DrawPolylineByMouse(myPaper, True)
                            Case GrViewerModes.DrawRectangle
                                DrawPolygonByMouse(myPaper, True)
                            Case GrViewerModes.DrawArbPolyline
                                DrawPolylineByMouse(myPaper, True)
                            Case GrViewerModes.DrawAngledRectangle
                                DrawPolylineByMouse(myPaper, True)
                            Case GrViewerModes.DrawCurve
                                DrawCurveByMouse(myPaper, True)
                            Case GrViewerModes.DrawCircle2Point
                                DrawRectangleByMouse(myPaper, True)
                            Case GrViewerModes.DrawDimLine3Point

                                DrawDimLine3PointbyMouse(myPaper, True)
                            Case GrViewerModes.Draw3PointArc
                                Draw3PointArcByMouse(myPaper, True)
                        End Select

                        RefreshDrawingTextBoxes()
                    Else
                        ' Outside a draw, the snapped cursor position goes to the model as a hover
                        ' so objects can follow or react to the pointer.
                        myMouseMovement.Viewer = Me
                        aHoverMove.Button = e.Button
                        aHoverMove.X = myCurrMouse.Move.X
                        aHoverMove.Y = myCurrMouse.Move.Y
                        aHoverMove.Viewer = Me
                        'move for text following the cusr with mouse 
                        myModel.OnMouseHover(aHoverMove, myDrawMode)

                        RefreshDrawingTextBoxes()
                    End If
            End Select

            ' Reached on every normal path, including modes that do nothing on a move.
            Return FunctionResponse.OK


ErrLabel:
            Return FunctionResponse.NotOK


        End Function
        '==============================================================================================================================================
        Private Sub myPic_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles myPic.MouseWheel
            'multiplier is just to accumlate msgs
            Dim basefact As Double
            Dim delX As Double, delY As Double
            Dim XW1 As Double, YW1 As Double
            Dim Xnew As Double, Ynew As Double


            'was either losting focus or double calls , the mouse wheels was seen in two control even though only one was generating it
            If Not myPicHasMousePointer Then Exit Sub

            If Not myHandleMouseWheel Then Exit Sub


            ' Each wheel event zooms by a fixed 0.1 step, whatever the size of its delta.
            basefact = 0.1
            ' A positive delta zooms in and stops once ZoomFact is 0.001 or less; each step
            ' multiplies ZoomFact by 0.8, so 1 becomes 0.8.
            If e.Delta > 0 Then
                If Not myCurrWin.ZoomFact > 0.001 Then Exit Sub
                'working in px
                XW1 = DeviceToProjectedX(e.X)
                YW1 = DeviceToProjectedY(e.Y)
                ' The projected offset from the window centre to the cursor is scaled by 0.1; a
                ' cursor 100 units right of centre gives a shift of 10.
                Xnew = DeviceToProjectedX(myCurrWin.Width / 2)
                Ynew = DeviceToProjectedY(myCurrWin.Height / 2)

                'working in ft
                delX = (XW1 - Xnew) * basefact
                delY = (YW1 - Ynew) * basefact
                ' The bounds before the zoom are kept in myOldBounds.
                myOldBounds = myViewBounds


                myViewBounds.Inflate(-basefact, -basefact, True)

                ' When wheel movement is allowed, zooming in shifts the view toward the cursor by
                ' the scaled offset.
                If AllowMouseWheelMove Then myViewBounds.Move(delX, delY)

                myCurrWin.ZoomFact = myCurrWin.ZoomFact * (1 - 2 * basefact)
                RefreshDisplay()
            Else
                ' Zooming out stops once ZoomFact is 20 or more; each step multiplies ZoomFact by
                ' 1.2, so 1 becomes 1.2.
                If Not myCurrWin.ZoomFact < 20 Then Exit Sub
                'working in px
                XW1 = DeviceToProjectedX(e.X)
                YW1 = DeviceToProjectedY(e.Y)
                Xnew = DeviceToProjectedX(myCurrWin.Width / 2)
                Ynew = DeviceToProjectedY(myCurrWin.Height / 2)

                'working in ft
                delX = (XW1 - Xnew) * basefact
                delY = (YW1 - Ynew) * basefact

                myOldBounds = myViewBounds
                myViewBounds.Inflate(basefact, basefact, True)

                ' Zooming out shifts the view the opposite way to zooming in, by the same scaled
                ' offset.
                If AllowMouseWheelMove Then myViewBounds.Move(-delX, -delY)

                myCurrWin.ZoomFact = myCurrWin.ZoomFact * (1 + 2 * basefact)
                RefreshDisplay()
            End If

        End Sub

        Private Sub myPic_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles myPic.DoubleClick
            'Select
            If myTextBoxActiveForDblClick And myTextSourceObj IsNot Nothing Then
                StartTextEditing()
                'make sure that objects act on it
                myModel.OnDoubleClick(myMouseMovement, myDrawMode)
            Else
                Select Case myDrawMode
                    Case GrViewerModes.MovePan, GrViewerModes.ZoomDiagonalBox

                    Case GrViewerModes.ZoomAll

                    Case GrViewerModes.ObjectEdit
                        If myModel IsNot Nothing Then myModel.OnDoubleClick(myMouseMovement, myDrawMode)
                    Case GrViewerModes.ZoomIn, GrViewerModes.ZoomOut

                    Case GrViewerModes.DrawArbPoly, GrViewerModes.DrawRectangle, GrViewerModes.DrawArbPolyline, _
                         GrViewerModes.DrawCurve, GrViewerModes.DrawAngledRectangle, GrViewerModes.DrawDimLine3Point, GrViewerModes.Draw3PointArc, _
                          GrViewerModes.DrawCircle2Point, GrViewerModes.DrawCircle3Point
                        ' A double-click ends these continuous draws; DrawEnded gets the track
                        ' before it is cleared, so handlers must take what they need during the
                        ' event.
                        myContDrawActive = False
                        RaiseEvent DrawEnded(Me, myMouseTrack)
                        myMouseTrack.Clear()
                        ' With auto-off set, the draw constraint goes back to none after each
                        ' finished shape and the draw control form is updated.
                        If myDrawConstData.AutoOff Then 'set to AUTO RESET
                            myDrawConstData.DrawType = GrDrawContraintTypes.None 'reset to no constraint
                            UpdateDrawControlForm() 'send msg
                        End If

                    Case GrViewerModes.DrawText, GrViewerModes.DrawObject
                        'do nothing, the textbox is already updated and the trackbox has all but last pint which will come from being sent .2
                        ModifyMouseTrackForSnappedCords(myMouseTrack.Count, myCurrMouse.Move.X, myCurrMouse.Move.Y)
                        DrawObjectbyMouseNPoints(False)
                        'now buid the test 
                        myContDrawActive = False
                        RaiseEvent DrawEnded(Me, myMouseTrack)
                        myMouseTrack.Clear()
                End Select
            End If
        End Sub


        Private Sub myTB_TextChanged(sender As Object, e As EventArgs) Handles myTB.TextChanged
            Try
                ' While mySkipTBEvents is set the box is not resized.
                If mySkipTBEvents Then Exit Sub
                'this code is to resize the TB as you type
                Dim tb1 As System.Windows.Forms.TextBox = myTB
                Dim tb2 As System.Windows.Forms.TextBox = sender
                Dim s1 As String
                Dim tempsz As SizeF, testsz As SizeF
                s1 = tb2.Text
                ' Empty text falls back to the selected text; if both are empty the size is left
                ' as it is.
                If s1 = "" Then s1 = tb2.SelectedText
                If Not s1 = "" Then
                    tempsz = myPaper.MeasureString(s1, tb1.Font)
                    ' The width is never less than ten X characters plus 4 px; text measuring 30
                    ' against a 70-wide test string gives 74.
                    testsz = myPaper.MeasureString("XXXXXXXXXX", tb1.Font)
                    tb1.Width = Math.Max(tempsz.Width, testsz.Width) + 4 'helps prevent flickering
                    tb1.Height = tempsz.Height
                End If
                tb1 = Nothing
            Catch ex As Exception
                ' Any failure while sizing is swallowed, and myCalledInternal is cleared.
                myCalledInternal = False
            End Try

        End Sub

        Private Sub myDrawDataForm_DataChanged(ByVal sender As Object, ByVal e As sDrawConstraintData) Handles myDrawDataForm.DataChanged
            ' The form's data replaces the whole constraint record that the draw code uses.
            myDrawConstData = e
        End Sub

        Private Sub ProcessKeyboardCommand()
            Dim cntm As Integer, mpos As Integer
            Dim barray() As String
            Dim tempx As Double, tempy As Double
            Dim mkey As String, mkeyletter As String
            Dim lArr() As Char = {","}

            ' A missing or empty sequence returns without clearing it and without raising
            ' KeyPressed.
            If myKeySeq Is Nothing Then Exit Sub
            If Not myKeySeq.Length > 0 Then Exit Sub


            ' Only the first character picks the command; under Option Compare Text the case
            ' labels match either case anyway.
            mkey = myKeySeq.Substring(0, 1)
            mkeyletter = myKeySeq.Substring(0, 1)
            Select Case mkeyletter
                'command
                Case "P", "p"
                    'us a comma str to split
                    barray = myKeySeq.Split(lArr)
                    cntm = barray.GetUpperBound(0)
                    ' At least one comma is needed; parts after the second are ignored, and with
                    ' no comma the sequence is just cleared.
                    If cntm > 0 Then
                        mpos = barray(0).Length - 1
                        ' The text parts become Double through implicit conversion under Option
                        ' Strict Off, so each part must be numeric text.
                        tempx = barray(0).Substring(1, mpos)
                        tempy = barray(1)
                        ' Typed projected values are turned into device pixels because this
                        ' AddToMouseTrack overload takes device coordinates and snaps and
                        ' constrains them like a click.
                        tempx = ProjectedToDeviceX(tempx)
                        tempy = ProjectedToDeviceY(tempy)
                        AddToMouseTrack(tempx, tempy)
                        ' A typed first point starts the draw, so the next click adds to it.
                        If IsDrawModeActive() Then myContDrawActive = True

                        RefreshDisplay()
                        ' Only these two modes draw a preview of the typed point here.
                        Select Case myDrawMode
                            Case GrViewerModes.DrawArbPolyline
                                DrawPolylineByMouse(myPaper, True)

                            Case GrViewerModes.DrawRectangle
                                DrawPolylineByMouse(myPaper, True)
                        End Select
                    End If

            End Select
            ' After any non-empty sequence has been processed it is cleared, and KeyPressed is
            ' raised with the empty string.
            myKeySeq = ""
            RaiseEvent KeyPressed(myKeySeq)
        End Sub
        Public Sub OnKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
            ' The flag and key arguments stay stored for MouseDown's Shift test.
            myKeyDown = True
            myKeyEventArgs = e
            ' The key is recorded on the move record only after a move has been seen, and
            ' MouseMove passes it on to the model when dragging.
            If myCurrMouse.Move.Active Then
                myCurrMouse.Move.Key = e.KeyCode
            End If
        End Sub

        Public Sub OnKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
            ' Backspace, line feed and Enter are ignored here; any other character is appended to
            ' myKeySeq, which is reported through KeyPressed but not processed by this method.
            Select Case e.KeyChar
                Case ChrW(System.Windows.Forms.Keys.Back)

                Case ChrW(System.Windows.Forms.Keys.LineFeed)

                Case ChrW(System.Windows.Forms.Keys.Enter)

                Case Else
                    myKeySeq = myKeySeq + e.KeyChar
                    RaiseEvent KeyPressed(myKeySeq)
            End Select
        End Sub


    End Class
End Namespace
