' Handles the viewer's keyboard input, panning and zooming, and snapping of drawn coordinates.
' OnKeyUp dispatches on the key code: Delete and the arrow keys change the selection and record an
' undo entry, letters pick a draw-constraint type, and Backspace, Escape and Enter edit, cancel or
' end the mouse track being drawn. Each pan and zoom method rewrites myViewBounds and then
' redraws, and most of them first save the old view in myOldBounds so that ZoomPrevious can swap
' back to it. AddToMouseTrack and ModifyMouseTrack convert device coordinates to model units,
' apply grid snaps, draw constraints and rounding, and then store the point. GenerateSnapEntities
' rebuilds the snap point and line lists and turns snapping off when the lists grow too large.
' Option Compare Text makes the string Select Case on text-box tags case-insensitive.
Option Compare Text

Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
Partial Public Class cGraphicViewerGDI

    '****************************************************
    '    Description   : Begin Property definitions
    '****************************************************
    '****************************************************
    '    Description   : End of Property definitions
    '****************************************************

    '****************************************************
    '    Description   : Begin Private variable definitions
    '****************************************************
    '****************************************************
    '    Description   : End of Private variable definitions
    '****************************************************

    '****************************************************
    '    Description   : Begin Protected variable definitions
    '****************************************************
    '****************************************************
    '    Description   : End of Protected variable definitions
    '****************************************************

    '*************************** Keyboard Events ****************************

    Public Sub OnKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)

        Dim InitJ As Integer
        Dim J As Integer
        Dim LastIndex As Integer
        Dim myKey As Keys

        ' The key-down flag is cleared on every key release, before any key is dispatched, so no
        ' Case below ever sees it set.
        myKeyDown = False
        Dim myDX As Double
        ' Arrow nudges move by half a grid division, for example a DivX of 10 moves the selection
        ' 5 units per key press.
        myDX = myPaperGrid.DivX / 2
        Dim myDY As Double
        myDY = myPaperGrid.DivY / 2
        ' Each branch fills this list with the objects it touched, so the undo entry holds exactly
        ' the affected objects.
        Dim aUndoObjs As New cGraphicObjects
        Dim BasicDrawMode As BasicDrawModes
        Dim i As Integer
        '=================================================================================
        'Handle the arrow keys
        'The settings of the BasicDrawMode and DrawMode variables can be used
        'to decide what to do for each key down
        myKey = e.KeyCode '7/25/2020 replaced e.KeyData on 12/8/2017 to avoid duplication issue
        ' KeyCode carries no modifier bits, so Ctrl is read separately through e.Control: both A
        ' and Ctrl+A reach Case Keys.A.
        Select Case myKey
            Case Keys.Delete
                ' Deleted objects are only flagged as not alive here, and nothing is removed from
                ' the model's collection in this method.
                If myHandleDelete Then
                    If (myModel.SelectedObjects.Count > 0) Then
                        For i = 0 To myModel.SelectedObjects.Count - 1
                            myModel.SelectedObjects(i).Alive = False
                            aUndoObjs.Add(myModel.SelectedObjects(i), "")
                        Next

                        RefreshDisplay()

                        ' The event receives the selection collection itself, which still holds
                        ' the objects just flagged as not alive.
                        RaiseEvent ObjectsDeleted(myModel.SelectedObjects)

                        ' The undo entry is written after the redraw and the event, so it records
                        ' the same list that was just reported.
                        App.UndoList.AddNew("Delete", aUndoObjs, "None")
                    End If
                End If

            Case Keys.Left
                If myModel.SelectedObjects.Count > 0 Then
                    ' The undo entry stores the same offset that was applied, so reversing it
                    ' needs only the negated values.
                    myModel.MoveSelected(-myDX, 0, 0, False)
                    For J = 0 To myModel.SelectedObjects.Count - 1
                        aUndoObjs.Add(myModel.SelectedObjects(J), "")
                    Next
                    App.UndoList.AddNew("Move", aUndoObjs, -myDX, 0)
                    RefreshDisplay()
                End If

            Case Keys.Right
                If myModel.SelectedObjects.Count > 0 Then
                    myModel.MoveSelected(myDX, 0, 0, False)
                    For J = 0 To myModel.SelectedObjects.Count - 1
                        aUndoObjs.Add(myModel.SelectedObjects(J), "")
                    Next
                    App.UndoList.AddNew("Move", aUndoObjs, myDX, 0)
                    RefreshDisplay()
                End If

            Case Keys.Up
                If myModel.SelectedObjects.Count > 0 Then
                    ' Up adds myDY because model Y grows upward; the device-to-model conversion in
                    ' AddToMouseTrack flips the screen's Y axis.
                    myModel.MoveSelected(0, myDY, 0, False)
                    For J = 0 To myModel.SelectedObjects.Count - 1
                        aUndoObjs.Add(myModel.SelectedObjects(J), "")
                    Next
                    App.UndoList.AddNew("Move", aUndoObjs, 0, myDY)
                    RefreshDisplay()
                End If

            Case Keys.Down
                If myModel.SelectedObjects.Count > 0 Then
                    myModel.MoveSelected(0, -myDY, 0, False)
                    For J = 0 To myModel.SelectedObjects.Count - 1
                        aUndoObjs.Add(myModel.SelectedObjects(J), "")
                    Next
                    App.UndoList.AddNew("Move", aUndoObjs, 0, -myDY)
                    RefreshDisplay()
                End If


            ' Numpad plus and minus zoom only while Ctrl is held; without Ctrl these keys do
            ' nothing here.
            Case Keys.Add      'Ctrl + numpad plus: zoom in
                If e.Control Then ZoomIn()

            Case Keys.Subtract
                If e.Control Then ZoomOut() 'Ctrl + numpad minus: zoom out

            Case Keys.A
                ' Ctrl is tested first, so Ctrl+A always selects everything and never switches the
                ' constraint to Angle.
                If e.Control Then
                    myModel.SelectAll()     'Ctrl + A Select All
                    RefreshDisplay()
                ElseIf myDrawConstData.IsActive Then
                    myDrawConstData.DrawType = GrDrawContraintTypes.Angle
                    UpdateDrawControlForm()
                End If

            Case Keys.X
                ' The constraint letters act only while constraint drawing is active. Each one
                ' sets the draw type and refreshes the control form so it shows the matching
                ' input.
                If myDrawConstData.IsActive Then
                    myDrawConstData.DrawType = GrDrawContraintTypes.X
                    UpdateDrawControlForm()
                End If

            Case Keys.Y
                If myDrawConstData.IsActive Then
                    myDrawConstData.DrawType = GrDrawContraintTypes.Y
                    UpdateDrawControlForm()
                End If

            Case Keys.S
                If myDrawConstData.IsActive Then
                    myDrawConstData.DrawType = GrDrawContraintTypes.LengthAndAngle
                    UpdateDrawControlForm()
                End If

            Case Keys.D
                If myDrawConstData.IsActive Then
                    myDrawConstData.DrawType = GrDrawContraintTypes.DxDy
                    UpdateDrawControlForm()
                End If
            Case Keys.L
                If myDrawConstData.IsActive Then
                    myDrawConstData.DrawType = GrDrawContraintTypes.Length
                    UpdateDrawControlForm()
                End If

            Case Keys.Back

                BasicDrawMode = GetBasicDrawMode()
                ' Backspace works only in poly drawing. AddToMouseTrack reads the last point at
                ' Points(Count), so shrinking the upper bound to Count - 1 drops that point; for
                ' example, 4 points keep indices up to 3. A track with one point is left
                ' unchanged.
                If BasicDrawMode = BasicDrawModes.DrawPoly Then
                    Debug.Print("J=" & myMouseTrack.Count)
                    InitJ = myMouseTrack.Count()
                    If InitJ > 1 Then
                        ReDim Preserve myMouseTrack.Points(InitJ - 1)
                        RefreshDisplay()
                    End If
                Else
                End If

            Case Keys.Escape
                myKeySeq = "" ' Esc also drops what was typed, so a point typed next is read
                Select Case GetBasicDrawMode()
                    Case BasicDrawModes.DrawPoly
                        ' A poly with at least two points is reported as ended before it is
                        ' cleared. DrawCancelled is then raised in both cases.
                        J = myMouseTrack.Count
                        If J > 1 Then RaiseEvent DrawEnded(Me, myMouseTrack)
                        myMouseTrack.Clear()
                        RaiseEvent DrawCancelled(Me, DrawMode)
                        myContDrawActive = False

                    Case BasicDrawModes.DrawInactive
                        RaiseEvent DrawCancelled(Me, DrawMode)

                    Case BasicDrawModes.Select
                        ' In select mode, Escape clears the selection and restores the default
                        ' cursor.
                        myModel.ClearSelection(True)
                        RefreshDisplay()
                        SetCursorType(GrCursorTypes.DefaultType)

                    Case BasicDrawModes.DrawNPoints, BasicDrawModes.DrawObject
                        ' The top array slot is dropped only when the upper bound is above 1.
                        ' DrawObjectbyMouseNPoints(True) then runs on what remains, before the
                        ' track is cleared.
                        If Not (myMouseTrack.Points Is Nothing) Then
                            LastIndex = myMouseTrack.Points.GetUpperBound(0)
                            If LastIndex > 1 Then ReDim Preserve myMouseTrack.Points(LastIndex - 1)
                            DrawObjectbyMouseNPoints(True)
                        End If
                        RaiseEvent DrawCancelled(Me, DrawMode)
                        myMouseTrack.Clear()
                        myContDrawActive = False

                    Case Else
                        ' Escape leaves pan mode and returns to object editing; in any other
                        ' unlisted mode it does nothing.
                        If myDrawMode = GrViewerModes.MovePan Then
                            DrawMode = GrViewerModes.ObjectEdit
                        Else
                        End If
                End Select

            Case Keys.Enter, Keys.Return
                ' A focused draw text box means Enter applies the typed value. Otherwise Enter is
                ' a keyboard command: a typed "P x,y" adds its point and the draw goes on, while
                ' an Enter that adds no point ends the current draw.
                If myFocusTB Is Nothing = False Then
                    ProcessDrawTextboxEnter()
                Else
                    ' The count taken before the command tells whether the command added a point.
                    ' For example, with 3 points a typed "P 5,5" makes 4 and drawing goes on,
                    ' while a bare Enter leaves 3 and ends the draw.
                    J = myMouseTrack.Count
                    ProcessKeyboardCommand()
                    If myMouseTrack.Count = J Then ProcessEnterDuringDraw()
                End If

        End Select
        '************************************************

        If myCurrMouse.Move.Active Then
            ' The key stored with an active mouse move is cleared after every key release,
            ' whatever key it was.
            myCurrMouse.Move.Key = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Decides how Enter ends a draw from myDrawMode. The listed shape modes end at once, text and
    ''' object modes use their own ending check, and all other modes go to
    ''' TerminateDrawingUsingEnter.
    ''' </summary>
    Public Sub ProcessEnterDuringDraw()
        'Chek if Enter was processed during a draw otherwise return from this sub

        Select Case myDrawMode
            Case GrViewerModes.DrawPoly,
            GrViewerModes.DrawPoly_NoCont,
            GrViewerModes.DrawPolygon,
            GrViewerModes.DrawBox,
            GrViewerModes.DrawCircle,
            GrViewerModes.DrawCircleCenRad,
            GrViewerModes.Snapshot,
            GrViewerModes.DrawArbPoly, GrViewerModes.DrawArbPolyline, GrViewerModes.DrawRectangle,
            GrViewerModes.DrawAngledRectangle, GrViewerModes.DrawCurve, GrViewerModes.DrawCircle2Point,
            GrViewerModes.DrawCircle3Point, GrViewerModes.DrawDimLine3Point, GrViewerModes.Draw3PointArc

                myContDrawActive = False
                ' DrawEnded is raised before Clear, so handlers still receive the full point list.
                RaiseEvent DrawEnded(Me, myMouseTrack)
                myMouseTrack.Clear()

            Case GrViewerModes.Text, GrViewerModes.DrawText, GrViewerModes.DrawObject
                CheckAndTerminateObjectDrawByEnter()

            Case Else
                ' Outside a draw, Enter on a text armed by EditTextBox starts editing it.
                TerminateDrawingUsingEnter()

        End Select
        Exit Sub
    End Sub

    Private Function TerminateDrawingUsingEnter() As FunctionResponse

        ' A pending double-click text edit takes priority over every draw mode, and no draw state
        ' is changed on that path.
        If (myTextBoxActiveForDblClick And Not (myTextSourceObj Is Nothing)) Then
            StartTextEditing()
            Exit Function
        End If
        Select Case myDrawMode
            Case GrViewerModes.DrawPoly,
            GrViewerModes.DrawPoly_NoCont,
            GrViewerModes.DrawPolygon,
            GrViewerModes.DrawBox,
            GrViewerModes.DrawCircle

                myContDrawActive = False
                RaiseEvent DrawEnded(Me, myMouseTrack)
                myMouseTrack.Clear()
                ' With AutoOff set, the constraint type resets to None once a draw ends, so the
                ' next draw starts unconstrained.
                If myDrawConstData.AutoOff Then
                    myDrawConstData.DrawType = GrDrawContraintTypes.None
                    UpdateDrawControlForm()
                End If
            Case GrViewerModes.Text

            Case Else

        End Select
    End Function

    '*************************** Revolving Event in form ****************************
    Private Function ProcessDrawTextboxEnter() As FunctionResponse
        Dim i As Integer
        Dim cmdStr As String
        Dim myVal As String
        Dim arr() As String
        Dim X1 As Double
        Dim Y1 As Double
        Dim Ang As Double
        Dim Dist As Double
        Dim X2 As Double
        Dim Y2 As Double

        Try
            ' The Tag of the focused box names which value it holds, and the cases below match it.
            cmdStr = myFocusTB.Tag.ToString 'Used for keyboard draw control first letter user input
            myVal = myFocusTB.Text
            If myVal = "" Then Exit Function
            ' "x,y" is split into two numbers with CDbl. A single value goes through Val into X1
            ' and leaves Y1 at 0. Because the test is IndexOf > 0, a comma in the first position
            ' is not read as a pair.
            If (myVal.IndexOf(",") > 0) Then
                arr = myVal.Split(",")
                X1 = CDbl(arr(0))
                Y1 = CDbl(arr(1))
            Else
                X1 = Val(myVal)
            End If

            Select Case cmdStr

                ' X1Y1 overwrites the last point in place. X2Y2 appends a new point at the typed
                ' absolute position.
                Case "X1Y1"
                    i = myMouseTrack.Points.GetUpperBound(0)
                    myMouseTrack.Points(i).X = X1
                    myMouseTrack.Points(i).Y = Y1

                Case "X2Y2"
                    i = myMouseTrack.Points.GetUpperBound(0) + 1
                    ReDim Preserve myMouseTrack.Points(i)
                    myMouseTrack.Points(i).X = X1
                    myMouseTrack.Points(i).Y = Y1

                ' DxDy is relative to the previous point; for example, a last point of (10,5) and
                ' input "3,4" appends (13,9).
                Case "DxDy"
                    i = myMouseTrack.Points.GetUpperBound(0) + 1
                    ReDim Preserve myMouseTrack.Points(i)
                    myMouseTrack.Points(i).X = myMouseTrack.Points(i - 1).X + X1
                    myMouseTrack.Points(i).Y = myMouseTrack.Points(i - 1).Y + Y1

                Case "L"
                    ' The length comes from this box and the angle, in degrees, from the angle
                    ' box. For example, length 10 at 90 degrees appends a point about 0 across and
                    ' 10 up from the last point.
                    Ang = Val(myTBAngle.Text)
                    Ang = DegToRad(Ang)
                    Dist = X1
                    X2 = Dist * Math.Cos(Ang)
                    Y2 = Dist * Math.Sin(Ang)
                    i = myMouseTrack.Points.GetUpperBound(0) + 1
                    ReDim Preserve myMouseTrack.Points(i)
                    myMouseTrack.Points(i).X = myMouseTrack.Points(i - 1).X + X2
                    myMouseTrack.Points(i).Y = myMouseTrack.Points(i - 1).Y + Y2

                Case "Angle"
                    ' The reverse of case L: the typed value is the angle and the length is read
                    ' from the length box.
                    Dist = Val(myTBLenth.Text)
                    Ang = DegToRad(X1)
                    X2 = Dist * Math.Cos(Ang)
                    Y2 = Dist * Math.Sin(Ang)
                    i = myMouseTrack.Points.GetUpperBound(0) + 1
                    ReDim Preserve myMouseTrack.Points(i)
                    myMouseTrack.Points(i).X = myMouseTrack.Points(i - 1).X + X2
                    myMouseTrack.Points(i).Y = myMouseTrack.Points(i - 1).Y + Y2

                Case Else
            End Select

            ' Any exception, such as non-numeric text in a pair, skips the redraw and returns
            ' silently through the empty Catch.
            RefreshDisplay()
        Catch ex As Exception
        End Try
    End Function
    '*************************** End Of Events ****************************

    '*************************** Viewer Control Events ****************************

    Public Sub RotateZ(ByVal inAngle As Double) 'Added 5/13/2011
        myModel.RotateZ(inAngle)
    End Sub

    Public Sub PanLeft(Optional inStep As Double = 0.1)

        ' The step is a fraction of the current view size; the default 0.1 on a 200-wide view
        ' shifts the bounds by 20. myEmptyD is an unassigned Double, so it is 0 and the other axis
        ' does not move.
        inStep = inStep * myViewBounds.Width
        '5/1/2017 Replace code to call Move using sBound2D class structure
        Dim myEmptyD As Double
        myViewBounds.Move(inStep, myEmptyD)
        RefreshDisplay()
    End Sub

    Public Sub PanRight(Optional inStep As Double = 0.1)

        inStep = inStep * myViewBounds.Width
        Dim myEmptyD As Double
        ' PanRight passes a negative X step and PanLeft a positive one. PanUp and PanDown likewise
        ' pass opposite Y signs.
        myViewBounds.Move(-inStep, myEmptyD)
        RefreshDisplay()
    End Sub
    Public Sub PanUp(Optional inStep As Double = 0.1)

        inStep = inStep * myViewBounds.Height
        Dim myEmptyD As Double
        myViewBounds.Move(myEmptyD, -inStep)
        RefreshDisplay()

    End Sub
    Public Sub PanDown(Optional inStep As Double = 0.1)

        inStep = inStep * myViewBounds.Height
        Dim myEmptyD As Double
        myViewBounds.Move(myEmptyD, inStep)
        RefreshDisplay()

    End Sub

    Public Sub ZoomIn(Optional inStep As Double = 0.1)

        ' Zooming in stops once ZoomFact reaches 0.001, and zooming out stops at 20. Each step
        ' multiplies ZoomFact by (1 - 2*step) or (1 + 2*step); with the default 0.1, a factor of
        ' 1.0 becomes 0.8 or 1.2.
        If myCurrWin.ZoomFact > 0.001 Then
            ' The old view is saved before Inflate changes myViewBounds, so ZoomPrevious can
            ' return to it.
            myOldBounds = myViewBounds ' Save old bounds before zoom 12/27/2005
            ' 5/1/2017 replace code to call Inflate in sBounds2D Class Structure
            myViewBounds.Inflate(-inStep, -inStep, True)
            myCurrWin.ZoomFact = myCurrWin.ZoomFact * (1 - 2 * inStep) '5/1/2017
            RefreshDisplay()
        End If

    End Sub


    Public Sub ZoomOut(Optional inStep As Double = 0.1)
        If myCurrWin.ZoomFact < 20 Then
            myOldBounds = myViewBounds
            myViewBounds.Inflate(inStep, inStep, True)
            myCurrWin.ZoomFact = myCurrWin.ZoomFact * (1 + 2 * inStep)
            RefreshDisplay()
        End If
    End Sub

    Public Sub ZoomByPercentage(inPercentage As Double,
                                Optional inRefreshDisplay As Boolean = True)
        If myModel Is Nothing = False Then
            ' The model's bounds are brought up to date first: objects may have moved since the last ResetView.
            myModel.GenerateProjectedView(myViewSettings)
            Dim myProjectedBounds As sBounds2D
            myProjectedBounds = myModel.ProjectedBounds
            If myProjectedBounds.IsValid = True Then
                Dim myMultiplier As Double
                Dim myWidth As Double
                Dim myHeight As Double
                ' The view is the projected extent scaled by 100/percent around its centre. For
                ' example, MinX 0 and width 100 at 200% give width 50, MinX 25 and MaxX 75.
                myMultiplier = 1 / (inPercentage / 100)
                myWidth = myProjectedBounds.Width * myMultiplier
                myHeight = myProjectedBounds.Height * myMultiplier
                Dim myTempBounds As New sBounds2D(0)
                myTempBounds.MinX = myProjectedBounds.MinX + (myProjectedBounds.Width - myWidth) / 2
                myTempBounds.MaxX = myTempBounds.MinX + myWidth
                myTempBounds.MinY = myProjectedBounds.MinY + (myProjectedBounds.Height - myHeight) / 2
                myTempBounds.MaxY = myTempBounds.MinY + myHeight
                myOldBounds = myViewBounds
                myViewBounds = myTempBounds

                ' Passing False sets the new bounds without redrawing, for callers that redraw
                ' later themselves.
                If inRefreshDisplay = True Then RefreshDisplay()
            End If
        End If
    End Sub

    Public Sub ZoomAll()
        If myModel Is Nothing = False Then
            myModel.GenerateProjectedView(myViewSettings)
            Dim myProjectedBounds As sBounds2D
            myProjectedBounds = myModel.ProjectedBounds
            If myProjectedBounds.IsValid = True Then
                ' The model bounds are copied field by field into a new structure, so later
                ' changes to myViewBounds leave the model's ProjectedBounds untouched.
                Dim myTempBounds As New sBounds2D(0)
                myTempBounds.MinX = myProjectedBounds.MinX
                myTempBounds.MaxX = myProjectedBounds.MaxX
                myTempBounds.MaxY = myProjectedBounds.MaxY
                myTempBounds.MinY = myProjectedBounds.MinY
                myOldBounds = myViewBounds
                myViewBounds = myTempBounds
                RefreshDisplay()
            End If
        End If

    End Sub

    Public Sub ZoomWidth()
        If myModel Is Nothing = False Then
            myModel.GenerateProjectedView(myViewSettings)
            Dim myProjectedBounds As sBounds2D
            myProjectedBounds = myModel.ProjectedBounds
            If myProjectedBounds.IsValid = True Then
                ' The height is made the width's share of the area inside the margins, so the width sets the scale.
                myProjectedBounds.Inflate(0, myProjectedBounds.Width * myPic.Height * (1 - myCurrWin.MarTop - myCurrWin.MarBot) / (myPic.Width * (1 - myCurrWin.MarLeft - myCurrWin.MarRight)) - myProjectedBounds.Height, False)
                ' For example, an 800x400 picture with no margins and a 100x20 model needs height
                ' 100*400/800 = 50, so 30 is passed to Inflate for Y. This method does not save
                ' the old view in myOldBounds.
                myViewBounds = myProjectedBounds

                RefreshDisplay()
            End If
        End If
    End Sub

    Public Sub ZoomPrevious()
        'Swap myOldBounds and myViewBounds
        Dim myTempBounds As sBounds2D = myViewBounds
        myViewBounds = myOldBounds
        myOldBounds = myTempBounds
        RefreshDisplay()
    End Sub

    Public Sub ZoomSelection()
        Dim SelectedBounds As sBounds2D
        SelectedBounds = myModel.SelectedBounds
        If SelectedBounds.IsValid Then
            ' The selection extent is applied through the CurrentViewBounds property, not the
            ' field, and only when the selection bounds are valid.
            Me.CurrentViewBounds = SelectedBounds
        End If
    End Sub

    Public Function GetZoomFactor() As Double
        GetZoomFactor = myCurrWin.ZoomFact
    End Function

    Public Sub SetZoomFactor(ByVal inFact As Double)
        myOldBounds = myViewBounds
        ' The factor given is used both as the Inflate amount and as the new ZoomFact, replacing
        ' the earlier factor rather than multiplying it.
        myViewBounds.Inflate(inFact, inFact, True)
        myCurrWin.ZoomFact = inFact
        RefreshDisplay()

    End Sub

    Public Sub RotateModelBasedOnMouseMove()
        Dim myAng As Double
        Dim myWidth As Double
        Dim Refresh As Boolean
        myWidth = myPic.Width()
        Dim myDX As Double
        myDX = myCurrMouse.Move.XDev - myCurrMouse.Down.XDev
        ' The rotation angle is the horizontal drag scaled by myMaxAngZ over the picture width.
        ' For example, with myMaxAngZ of 360 on a 500-wide picture, a 10-pixel drag gives -7.2 and
        ' rotates the model, while a 5-pixel drag gives -3.6 and does not.
        myAng = -myMaxAngZ * (myDX) / myWidth
        If Math.Abs(myAng) > 5 Then

            RotateZ(myAng)
            ' The drag origin is reset only after a rotation, so small moves add up until they
            ' pass the 5-degree threshold.
            myCurrMouse.Down.XDev = myCurrMouse.Move.XDev
            Refresh = True
        End If

        If Refresh = True Then RefreshDisplay()

    End Sub

    Public Sub ClearSnapEntities()
        myDrawSnapParallel = False
        myDrawSnapLine = False
        myDrawSnapPoint = False
        myDrawSnapAngle = False
    End Sub

    Public Function GetSnapedLength(ByVal inL As Double) As Double

        GetSnapedLength = SnapToDivision(inL, mySnapLength)
    End Function

    Public Function GetSnapedAngle(ByVal inVal As Double) As Double

        ' The angle is snapped to 5-degree steps first. A result within 3 of 0, 90, 180, 270 or
        ' 360 is then forced to that value, and 360 becomes 0, so a snapped 360 returns 0.
        Dim myX As Double = 5
        GetSnapedAngle = SnapToDivision(inVal, myX)
        If Math.Abs(GetSnapedAngle) < 3 Then GetSnapedAngle = 0
        If Math.Abs(GetSnapedAngle - 90) < 3 Then GetSnapedAngle = 90
        If Math.Abs(GetSnapedAngle - 180) < 3 Then GetSnapedAngle = 180
        If Math.Abs(GetSnapedAngle - 270) < 3 Then GetSnapedAngle = 270
        If Math.Abs(GetSnapedAngle - 360) < 3 Then GetSnapedAngle = 0
    End Function

    Public Function GetSnapedDeltaAngle(ByVal inVal As Double) As Double

        ' Negative deltas beyond -180 are wrapped to the positive side, so -200 becomes 160 while
        ' -90 stays -90. The value is then snapped to 5-degree steps.
        If inVal < 0 Then
            If Math.Abs(inVal) > 180 Then inVal = 360 + inVal

        End If
        Dim myX As Double = 5
        GetSnapedDeltaAngle = SnapToDivision(inVal, myX)
    End Function

    Public Function GetSnapedLength(ByVal inL As Double, ByVal inDiv As Double) As Double  'inDiv=snap distance
        GetSnapedLength = SnapToDivision(inL, inDiv)
    End Function

    ''' <summary>
    ''' Returns the input unchanged when grid snapping is off. The X and Y snaps use each axis's own
    ''' grid division.
    ''' </summary>
    Public Function SnapXToGrid(ByRef X1 As Double) As Double

        If mySnapGrid Then
            SnapXToGrid = SnapToDivision(X1, myPaperGrid.DivX)
        Else
            SnapXToGrid = X1
        End If

    End Function

    Public Function SnapYToGrid(ByRef Y1 As Double) As Double

        If mySnapGrid Then
            SnapYToGrid = SnapToDivision(Y1, myPaperGrid.DivY)
        Else
            SnapYToGrid = Y1
        End If

    End Function

    ''' <summary>
    ''' These coordinates are already in model units, so they are only rounded; with myNDigits of 2,
    ''' 3.14159 is stored as 3.14.
    ''' </summary>
    Private Sub AddToMouseTrack(ByVal inCord As sMouseCord)
        '4/13/2007
        inCord.X = Math.Round(inCord.X, myNDigits) '4/13/2007
        inCord.Y = Math.Round(inCord.Y, myNDigits) '4/13/2007
        myMouseTrack.AddNew(inCord.X, inCord.Y) 'Revised 5/1/2017
    End Sub

    Private Sub AddToMouseTrack(ByVal inX As Double, ByVal inY As Double)
        'Revised 8/4/2014 Add Snap to grid and constraints
        'Revised 4/13/2007  specify X and Y as X1 and Y1
        '****************************************************
        'Program Name  : AddToMouseTrack          10/12/2005
        'Description   : Adds myCurrMouse cord to myMouseTrack
        'Called By     : ZeroMouseTrack
        'Revision      : 4/13/2007
        '****************************************************
        Dim Index As Integer
        Dim X1, Y1, X2, Y2 As Double
        ' Device coordinates are converted to model units, with Y flipped because screen Y grows
        ' downward. For example, Height 400, OffsetY 0, ScaleY 2 and inY 100 give Y1 = 150.
        X1 = (inX - myCurrWin.OffsetX) / myCurrWin.ScaleX
        Y1 = (-inY + myCurrWin.Height - myCurrWin.OffsetY) / myCurrWin.ScaleY
        SnapMouseCords(X1, Y1)

        ' Constraints are measured from the last stored point, Points(Count), and only when the
        ' track already has points.
        Index = myMouseTrack.Count
        If Index > 0 Then
            X2 = myMouseTrack.Points(Index).X
            Y2 = myMouseTrack.Points(Index).Y
            GetConstraintCords(X2, Y2, X1, Y1)
        End If

        ' Rounding comes last, after snapping and constraints, so the stored values carry at most
        ' myNDigits decimals.
        X1 = Math.Round(X1, myNDigits) '4/13/2007
        Y1 = Math.Round(Y1, myNDigits) '4/13/2007

        myMouseTrack.AddNew(X1, Y1)
    End Sub

    Private Sub ModifyMouseTrack(ByVal Index As Integer, ByVal inX As Double, ByVal inY As Double)
        'Revised 4/13/2007   Added Logic difference between type of event that made the call
        '                    as in OnMouseDown Vs. OnMouseMove

        'Revised 4/13/2007  specify X and Y as X1 and Y1
        '****************************************************
        'Program Name  : ModifyMouseTrack          10/12/2005
        'Called By     : ZeroMouseTrack
        'Revision      : 4/13/2007
        '****************************************************
        Dim X1, Y1, X2, Y2 As Double
        ' Same device-to-model conversion as AddToMouseTrack, but only grid snapping is applied
        ' here, not SnapMouseCords.
        X1 = (inX - myCurrWin.OffsetX) / myCurrWin.ScaleX
        Y1 = (-inY + myCurrWin.Height - myCurrWin.OffsetY) / myCurrWin.ScaleY

        If mySnapGrid Then
            X1 = SnapToDivision(X1, myPaperGrid.DivX)
            Y1 = SnapToDivision(Y1, myPaperGrid.DivY)
        End If

        ' Points are indexed from 1, so constraints are taken from the point before Index only
        ' when a previous point exists.
        If Index > 1 And myMouseTrack.Count > 1 Then
            X2 = myMouseTrack.Points(Index - 1).X
            Y2 = myMouseTrack.Points(Index - 1).Y
            GetConstraintCords(X2, Y2, X1, Y1)
        End If


        ' An index past the end is handed to AddToMouseTrack with the raw device values, which
        ' converts and snaps them again. An existing slot is overwritten without rounding.
        If Index > myMouseTrack.Count Then
            AddToMouseTrack(inX, inY)
        Else
            myMouseTrack.Points(Index).X = X1
            myMouseTrack.Points(Index).Y = Y1
        End If
    End Sub

    ''' <summary>
    ''' Takes model coordinates that are already snapped, and stores or appends them unchanged.
    ''' </summary>
    Private Sub ModifyMouseTrackForSnappedCords(ByVal Index As Integer, ByVal inX As Double, ByVal inY As Double)
        'Added 2/25/2019 version with no snap calculations for input valaues
        If Index > myMouseTrack.Count Then
            myMouseTrack.AddNew(inX, inY)
        Else
            myMouseTrack.Points(Index).X = inX
            myMouseTrack.Points(Index).Y = inY
        End If
    End Sub

    Private Sub GenerateSnapEntities()


        'Revised 7/10/2010 add normals and parallels
        '****************************************************
        'Program Name  : GenerateSnapEntities           7/10/1010
        'Description   : Makes a list of points and line that can be used for snaps
        '****************************************************
        Dim SnapLine As cLine2D

        Dim i As Integer

        ' All three lists are recreated empty on every call, so entries from a previous pass never
        ' remain. Without a model they stay empty.
        mySnapMidPtList = New cPoints2D(0)
        mySnapPtList = New cPoints2D(0)
        mySnapLinList = New cLines2D(0)

        If myModel Is Nothing = True Then Exit Sub

        If mySnapLineMids _
            Or mySnapLines _
            Or mySnapIntersections _
            Or mySnapNormals _
            Or mySnapParallels Then

            ' Model lines are fetched when any line-based snap is on, since mids, intersections,
            ' normals and parallels all use them.
            mySnapLinList = myModel.GetSnapLines()

        End If

        If mySnapPoints Then
            mySnapPtList.Add(myModel.GetSnapPoints())

            ' Track points 1 to Count - 1 are added, so the last track point is left out of the
            ' snap points.
            For i = 1 To myMouseTrack.Count - 1

                mySnapPtList.Add(myMouseTrack(i))
            Next

            ' Going over the limit switches point snapping off and exits, so mids, track lines and
            ' intersections are not built on this pass.
            If mySnapPtList.Count > myMaxSnapPoints Then
                mySnapPoints = False
                RaiseEvent SnapPointsDeactivated(mySnapPtList.Count)
                Exit Sub
            End If
        End If

        If mySnapLineMids Then
            For i = 1 To mySnapLinList.Count
                mySnapMidPtList.Add(mySnapLinList(i).GetMidPoint)

            Next

            SnapLine = New cLine2D

            ' The midpoints of consecutive track segments are added, up to the segment ending at
            ' Count - 1. The one cLine2D is reused for each segment.
            For i = 1 To myMouseTrack.Count - 2

                SnapLine.Pt1 = myMouseTrack(i)
                SnapLine.Pt2 = myMouseTrack(i + 1)

                mySnapMidPtList.Add(SnapLine.GetMidPoint)

            Next
            ' The limit applies to mids and points together, and exceeding it switches point and
            ' mid point snapping off, so the line checks below are reached on the next pass.
            If mySnapMidPtList.Count + mySnapPtList.Count > myMaxSnapPoints Then
                mySnapPoints = False
                mySnapLineMids = False
                RaiseEvent SnapPointsDeactivated(mySnapMidPtList.Count + mySnapPtList.Count)
                Exit Sub
            End If
        End If

        If mySnapLines Then
            ' The line limit is checked against the model lines only, before the track segments
            ' are appended below.
            If mySnapLinList.Count > myMaxSnapLines Then
                RaiseEvent SnapLinesDeactivated(mySnapLinList.Count)
                mySnapLines = False
                Exit Sub
            End If

            ' Unlike the midpoint loop, these segments run up to the last track point.
            For i = 1 To myMouseTrack.Count - 1
                SnapLine = New cLine2D(myMouseTrack(i), myMouseTrack(i + 1))
                mySnapLinList.Add(SnapLine)
            Next
        End If

        If mySnapIntersections Then
            ' Intersections are taken over the combined line list, so they include track segments
            ' when line snapping is on. They are added after the point-limit checks and so are not
            ' counted toward the limit.
            mySnapPtList.Add(mySnapLinList.GetSelfIntersectionPoints(False))

        End If

    End Sub

#Region "Events"
#End Region

End Class
End Namespace
