' Applies edit actions to the selected objects of a 2D GDI graphic viewer, such as 90-degree
' rotation and deletion, and reverses or reapplies recorded operations from the application-wide
' undo and redo lists. It also holds setup helpers for draw text boxes, margins, the paper grid
' and cursors. Each edit action changes objects in myModel's selection, pushes one cOperation onto
' xApp.App.UndoList carrying an operation name, the affected objects and parameters, then
' refreshes the display. UndoOperation and RedoOperation take only the last entry of their list
' and dispatch on its name. A mouse draw starts in SetDrawObjectMode; the mouse and Enter handlers
' decide when it ends and raise DrawEnded, which AddDrawnObjectToModel handles to put the drawn
' object into the model.
Option Compare Text

Imports ZENLELIX.ZENLELIXCommon.GeneralUtilities
Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.LorvoLix.UI

Namespace Gr2D

Partial Public Class cGraphicViewerGDI

#Region " Events "

#End Region

#Region " Controls "


#End Region

#Region " Rectangles, points and values for mouse operations etc. "

    'Object for drawing using mouse

#End Region

#Region " Drawing Objects and Entities "

    'Default Window

#End Region

    ''' <summary>
    ''' Turns every selected object 90 degrees about its own local Z axis, using a negative angle
    ''' (-90). All the objects go into one undo entry, so a single undo reverses the whole batch.
    ''' </summary>
    Public Sub SelectionRotateLeft90()
        Dim aSelCount As Integer = myModel.SelectedObjects.Count
        Dim rot As Double = -90
        Dim i As Integer

        ' With an empty selection nothing rotates and no undo entry is recorded.
        If aSelCount > 0 Then
            Dim moveobjs As New cGraphicObjects

            For i = 0 To aSelCount - 1
                myModel.SelectedObjects()(i).RotateZLocal(rot)
                moveobjs.Add(myModel.SelectedObjects()(i), "")
            Next i

            ' The angle is the entry's only parameter. UndoOperation rotates by its negation, so
            ' -90 stored here is undone by +90, and RedoOperation reapplies -90.
            xApp.App.UndoList.AddNew("Rotate", moveobjs, rot)

            RefreshDisplay()
        End If
        Return
    End Sub

    ''' <summary>
    ''' Mirror of SelectionRotateLeft90 with +90 degrees. Its undo rotates each object by -90 and
    ''' its redo rotates it by +90 again.
    ''' </summary>
    Public Sub SelectionRotateRight90()
        Dim aSelCount As Integer = myModel.SelectedObjects.Count
        Dim rot As Double = 90
        Dim i As Integer

        If aSelCount > 0 Then
            Dim moveobjs As New cGraphicObjects

            For i = 0 To aSelCount - 1
                myModel.SelectedObjects()(i).RotateZLocal(rot)
                moveobjs.Add(myModel.SelectedObjects()(i), "")
            Next i

            xApp.App.UndoList.AddNew("Rotate", moveobjs, rot)

            RefreshDisplay()
        End If
        Return
    End Sub
    ''' <summary>
    ''' Removes an object by setting Alive to False rather than taking it out of the model. This
    ''' lets undo bring the same object back by setting Alive True again.
    ''' </summary>
    Public Sub SelectionDelete()
        'Delete objects that can be deleted and are selected.

        Dim aSelCount As Integer = myModel.SelectedObjects.Count
        Dim numdeleted As Integer = 0
        Dim i As Integer

        If aSelCount > 0 Then
            For i = 0 To aSelCount - 1
                ' Objects whose Deletable is False keep Alive unchanged and are not counted.
                If myModel.SelectedObjects()(i).Deletable Then
                    myModel.SelectedObjects()(i).Alive = False
                    numdeleted += 1
                End If
            Next i

            ' If nothing in the selection was deletable, no refresh, undo entry or ObjectsDeleted
            ' event happens.
            If numdeleted > 0 Then
                RefreshDisplay()

                ' The undo entry and the event both get the whole selection collection, not only
                ' the objects counted in numdeleted.
                xApp.App.UndoList.AddNew("Delete", myModel.SelectedObjects(), "None")
                RaiseEvent ObjectsDeleted(myModel.SelectedObjects)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reverses the last entry of xApp.App.UndoList and returns OK only when a known operation name
    ''' was reversed without an exception. On an empty list, an unknown name, or an exception, it
    ''' returns NotOK and leaves the entry in the list.
    ''' </summary>
    Public Function UndoOperation() As FunctionResponse
        Dim il As Integer = xApp.App.UndoList.Count - 1
        Dim Response As FunctionResponse = FunctionResponse.NotOK
        ' Only the Resized case clears this flag, because it removes its own entry from UndoList
        ' directly.
        Dim RemoveFromUndo As Boolean = True
        If il >= 0 Then
            ' The empty Catch swallows any exception from the reversal, such as a wrong parameter
            ' type. Response is then still NotOK, so neither the refresh nor the removal below
            ' runs.
            Try
                Dim UndoOp As cOperation = xApp.App.UndoList(il)
                ' Option Compare Text makes this Select Case compare names without regard to case,
                ' so an entry named "delete" also matches "Delete".
                Select Case UndoOp.IDName
                    Case "Delete"
                        For i As Integer = 0 To UndoOp.TargetObjets.Count - 1
                            UndoOp.TargetObjets(i).Alive = True
                        Next
                        Response = FunctionResponse.OK
                    Case "Move"  ' do reverse move
                        ' Parameters holds up to three scalar offsets. Any missing one stays 0.
                        ' For example, Parameters {5, -2} gives last = 1, so mx = 5, my = -2, mz =
                        ' 0, and each object moves by (-5, 2, 0).
                        Dim last As Integer = UndoOp.Parameters.GetUpperBound(0)
                        Dim mx, my, mz As Double

                        If last > -1 Then mx = UndoOp.Parameters(0)
                        If last > 0 Then my = UndoOp.Parameters(1)
                        If last > 1 Then mz = UndoOp.Parameters(2)

                        For i As Integer = 0 To UndoOp.TargetObjets.Count - 1
                            CType(UndoOp.TargetObjets(i), cGraphicObject).Move(-mx, -my, -mz)
                        Next
                        Response = FunctionResponse.OK
                    Case "Rotate"  ' do reverse move
                        Dim rot As Double
                        For i As Integer = 0 To UndoOp.TargetObjets.Count - 1
                            Dim obj As cGraphicObject = UndoOp.TargetObjets(i)
                            ' Parameters(0) is the angle that was applied. Rotating by its
                            ' negation about the same local axis brings each object back.
                            rot = UndoOp.Parameters(0)
                            obj.RotateZLocal(-rot)
                        Next
                        Response = FunctionResponse.OK
                    Case "MoveHandleTo"  ' do reverse move of handle
                        Dim last As Integer = UndoOp.Parameters.GetUpperBound(0)
                        ' mx is an Integer, so the first stored parameter is converted to a whole
                        ' number before MoveHandleTo receives it. The stored values are passed
                        ' unchanged, not negated.
                        Dim mx As Integer
                        Dim my, mz As Double

                        If last > -1 Then mx = UndoOp.Parameters(0)
                        If last > 0 Then my = UndoOp.Parameters(1)
                        If last > 1 Then mz = UndoOp.Parameters(2)

                        For i As Integer = 0 To UndoOp.TargetObjets.Count - 1
                            CType(UndoOp.TargetObjets(i), cGraphicObject).MoveHandleTo(mx, my, mz)
                        Next
                        Response = FunctionResponse.OK
                    Case "Resized"  ' redo resize 
                        ' A resize entry is handled only with exactly one target. With any other
                        ' count Response stays NotOK and the entry remains in the list.
                        If UndoOp.TargetObjets.Count = 1 Then
                            Dim last As Integer = UndoOp.Parameters.GetUpperBound(0)
                            Dim oldparms As New List(Of Object)
                            Dim newparms As List(Of Object)
                            If last > -1 Then oldparms = UndoOp.Parameters(0)
                            Dim obj As cGraphicObject = UndoOp.TargetObjets(0)
                            ' The current size is captured before the old one is restored, so the
                            ' redo entry can bring it back. For example, after resizing A to B the
                            ' undo entry holds A: undo pushes B to RedoList and sets A, and redo
                            ' later pushes A to UndoList and sets B.
                            newparms = obj.GetSizeParameters
                            xApp.App.RedoList.AddNew("Resized", UndoOp.TargetObjets, newparms)
                            obj.SetSizeParameters(oldparms)
                            Response = FunctionResponse.OK
                            ' The entry is removed here directly. RemoveFromUndo is set False so
                            ' that the generic removal after the Select is skipped for this case.
                            xApp.App.UndoList.Remove(il)
                            RemoveFromUndo = False
                        End If
                    ' Cut is reversed like Delete, by making the target objects alive again.
                    Case "Cut"
                        For i As Integer = 0 To UndoOp.TargetObjets.Count - 1
                            UndoOp.TargetObjets(i).Alive = True
                        Next
                        Response = FunctionResponse.OK
                    ' Undoing a paste hides the pasted objects through Alive instead of removing
                    ' them from the model.
                    Case "Paste"
                        For i As Integer = 0 To UndoOp.TargetObjets.Count - 1
                            UndoOp.TargetObjets(i).Alive = False
                        Next
                        Response = FunctionResponse.OK
                    Case "Align"  ' do reverse move
                        ' For alignment each object has its own offset. Parameters holds up to
                        ' three arrays (x, y, z) indexed in the same order as TargetObjets, and
                        ' each must have at least Count elements.
                        Dim last As Integer = UndoOp.TargetObjets.Count - 1
                        Dim x() As Double
                        Dim y() As Double
                        Dim z() As Double
                        Dim jl As Integer = UndoOp.Parameters.GetUpperBound(0)

                        If jl > -1 Then
                            x = UndoOp.Parameters(0)
                        Else
                            ' A missing axis array is replaced by a zero-filled array of Count
                            ' elements, so objects are not moved on that axis.
                            ReDim x(last)
                        End If
                        If jl > 0 Then
                            y = UndoOp.Parameters(1)
                        Else
                            ReDim y(last)
                        End If
                        If jl > 1 Then
                            z = UndoOp.Parameters(2)
                        Else
                            ReDim z(last)
                        End If
                        For i As Integer = 0 To last
                            Dim obj As cGraphicObject = UndoOp.TargetObjets(i)
                            obj.Move(-x(i), -y(i), -z(i))
                        Next
                        Response = FunctionResponse.OK
                    Case "Stack Vertical"  ' do reverse move
                        ' Same scheme as Align, but with only a per-object y offset array; x and z
                        ' are not moved.
                        Dim last As Integer = UndoOp.TargetObjets.Count - 1
                        Dim y() As Double
                        Dim jl As Integer = UndoOp.Parameters.GetUpperBound(0)

                        If jl > -1 Then
                            y = UndoOp.Parameters(0)
                        Else
                            ReDim y(last)
                        End If
                        For i As Integer = 0 To last
                            Dim obj As cGraphicObject = UndoOp.TargetObjets(i)
                            obj.Move(0, -y(i), 0)
                        Next
                        Response = FunctionResponse.OK
                    Case "Stack Horizontal"
                        ' Same scheme as Align, but with only a per-object x offset array; y and z
                        ' are not moved.
                        Dim last As Integer = UndoOp.TargetObjets.Count - 1
                        Dim x() As Double
                        Dim jl As Integer = UndoOp.Parameters.GetUpperBound(0)
                        If jl > -1 Then
                            x = UndoOp.Parameters(0)
                        Else
                            ReDim x(last)
                        End If
                        For i As Integer = 0 To last
                            Dim obj As cGraphicObject = UndoOp.TargetObjets(i)
                            obj.Move(-x(i), 0, 0)
                        Next
                        Response = FunctionResponse.OK

                End Select

            Catch
            End Try

            ' The display is refreshed and the entry removed only after a successful reversal. The
            ' entry is removed through xApp.App.RemoveFromUndo unless the case already took it out
            ' itself.
            If Response = FunctionResponse.OK Then
                RefreshDisplay()
                If RemoveFromUndo Then
                    xApp.App.RemoveFromUndo(il)
                End If
            End If
        End If
        Return Response
    End Function
    ''' <summary>
    ''' Reapplies the last entry of xApp.App.RedoList, mirroring UndoOperation case by case with
    ''' positive offsets and angles. It returns NotOK and keeps the entry when the list is empty,
    ''' the name is unknown, or an exception is swallowed.
    ''' </summary>
    Public Function RedoOperation() As FunctionResponse
        Dim il As Integer = xApp.App.RedoList.Count - 1
        Dim Response As FunctionResponse = FunctionResponse.NotOK
        Dim RemoveFromRedo As Boolean = True
        If il >= 0 Then
            Try
                Dim RedoOp As cOperation = xApp.App.RedoList(il)
                Select Case RedoOp.IDName
                    Case "Delete"
                        For i As Integer = 0 To RedoOp.TargetObjets.Count - 1
                            ' Redoing a delete marks the recorded objects dead again. Whether each
                            ' object is Deletable is not checked here.
                            RedoOp.TargetObjets(i).Alive = False
                        Next
                        Response = FunctionResponse.OK
                    Case "Move"  ' do forward move
                        Dim last As Integer = RedoOp.Parameters.GetUpperBound(0)
                        Dim mx, my, mz As Double

                        ' Missing offsets default to 0 as in undo. For example, Parameters {5, -2}
                        ' moves each object by (5, -2, 0).
                        If last > -1 Then mx = RedoOp.Parameters(0)
                        If last > 0 Then my = RedoOp.Parameters(1)
                        If last > 1 Then mz = RedoOp.Parameters(2)

                        For i As Integer = 0 To RedoOp.TargetObjets.Count - 1
                            CType(RedoOp.TargetObjets(i), cGraphicObject).Move(mx, my, mz)
                        Next
                        Response = FunctionResponse.OK
                    Case "Rotate"  ' do forward rotate
                        For i As Integer = 0 To RedoOp.TargetObjets.Count - 1
                            ' The stored angle is applied as is: an entry from
                            ' SelectionRotateLeft90 rotates each object by -90 again.
                            CType(RedoOp.TargetObjets(i), cGraphicObject).RotateZLocal(RedoOp.Parameters(0))
                        Next
                        Response = FunctionResponse.OK
                    Case "MoveHandleTo"  ' do forward move of handle
                        Dim last As Integer = RedoOp.Parameters.GetUpperBound(0)
                        ' As in undo, the first parameter is converted to an Integer before
                        ' MoveHandleTo gets it.
                        Dim mx As Integer
                        Dim my, mz As Double

                        If last > -1 Then mx = RedoOp.Parameters(0)
                        If last > 0 Then my = RedoOp.Parameters(1)
                        If last > 1 Then mz = RedoOp.Parameters(2)

                        For i As Integer = 0 To RedoOp.TargetObjets.Count - 1
                            CType(RedoOp.TargetObjets(i), cGraphicObject).MoveHandleTo(mx, my, mz)
                        Next
                        Response = FunctionResponse.OK
                    Case "Resized"  ' redo resize 
                        If RedoOp.TargetObjets.Count = 1 Then
                            Dim last As Integer = RedoOp.Parameters.GetUpperBound(0)
                            Dim oldparms As List(Of Object)
                            Dim newparms As New List(Of Object)
                            ' newparms keeps an empty list when the entry has no parameters.
                            ' SetSizeParameters then receives that empty list.
                            If last > -1 Then newparms = RedoOp.Parameters(0)
                            Dim obj As cGraphicObject = RedoOp.TargetObjets(0)
                            ' The size in effect now (the pre-resize size restored by undo) goes
                            ' back onto UndoList before the redone size is applied. Each undo/redo
                            ' of a resize therefore moves one entry from one list to the other.
                            oldparms = obj.GetSizeParameters
                            xApp.App.UndoList.AddNew("Resized", RedoOp.TargetObjets, oldparms)
                            obj.SetSizeParameters(newparms)
                            Response = FunctionResponse.OK
                            xApp.App.RedoList.Remove(il)
                            ' As in undo, the entry was removed directly above, so the generic
                            ' removal below is skipped.
                            RemoveFromRedo = False
                        End If
                    Case "Cut"
                        For i As Integer = 0 To RedoOp.TargetObjets.Count - 1
                            RedoOp.TargetObjets(i).Alive = False
                        Next
                        Response = FunctionResponse.OK
                    Case "Paste"
                        For i As Integer = 0 To RedoOp.TargetObjets.Count - 1
                            ' Redoing a paste makes the pasted objects visible again.
                            RedoOp.TargetObjets(i).Alive = True
                        Next
                        Response = FunctionResponse.OK
                    Case "Align"  ' do forward move
                        Dim last As Integer = RedoOp.TargetObjets.Count - 1
                        Dim x() As Double
                        Dim y() As Double
                        Dim z() As Double
                        Dim jl As Integer = RedoOp.Parameters.GetUpperBound(0)
                        If jl > -1 Then
                            x = RedoOp.Parameters(0)
                        Else
                            ' A missing axis array becomes zero-filled with one element per
                            ' target, so that axis is not moved.
                            ReDim x(last)
                        End If
                        If jl > 0 Then
                            y = RedoOp.Parameters(1)
                        Else
                            ReDim y(last)
                        End If
                        If jl > 1 Then
                            z = RedoOp.Parameters(2)
                        Else
                            ReDim z(last)
                        End If
                        For i As Integer = 0 To last
                            Dim obj As cGraphicObject = RedoOp.TargetObjets(i)
                            obj.Move(x(i), y(i), z(i))
                        Next
                        Response = FunctionResponse.OK
                    Case "Stack Vertical"  ' do forward move
                        Dim last As Integer = RedoOp.TargetObjets.Count - 1
                        Dim y() As Double
                        Dim jl As Integer = RedoOp.Parameters.GetUpperBound(0)
                        If jl > -1 Then
                            y = RedoOp.Parameters(0)
                        Else
                            ReDim y(last)
                        End If
                        For i As Integer = 0 To last
                            Dim obj As cGraphicObject = RedoOp.TargetObjets(i)
                            ' Objects move by their own recorded y offset; x and z stay fixed.
                            obj.Move(0, y(i), 0)
                        Next
                        Response = FunctionResponse.OK
                    Case "Stack Horizontal"
                        Dim last As Integer = RedoOp.TargetObjets.Count - 1
                        Dim x() As Double
                        Dim jl As Integer = RedoOp.Parameters.GetUpperBound(0)
                        If jl > -1 Then
                            x = RedoOp.Parameters(0)
                        Else
                            ReDim x(last)
                        End If
                        For i As Integer = 0 To last
                            Dim obj As cGraphicObject = RedoOp.TargetObjets(i)
                            ' Objects move by their own recorded x offset; y and z stay fixed.
                            obj.Move(x(i), 0, 0)
                        Next
                        Response = FunctionResponse.OK

                End Select

            Catch
            End Try

            ' As in undo, a refresh and the removal of the entry happen only after a successful
            ' reapply.
            If Response = FunctionResponse.OK Then
                RefreshDisplay()
                If RemoveFromRedo Then
                    xApp.App.RemoveFromRedo(il)
                End If
            End If
        End If
        Return Response
    End Function

#Region " Miscelaneous Methods "
    ''' <summary>
    ''' Stores five text boxes used while drawing and marks them with fixed Tag strings naming the
    ''' value each shows. None of the arguments may be Nothing, because setting Tag on Nothing
    ''' throws.
    ''' </summary>
    Public Sub SetDrawTextBoxes(ByVal inTB1 As System.Windows.Forms.TextBox,
                                ByVal inTB2 As System.Windows.Forms.TextBox,
                                ByVal inTBDx As System.Windows.Forms.TextBox,
                                ByVal inTBL As System.Windows.Forms.TextBox,
                                ByVal inTBAngle As System.Windows.Forms.TextBox)
        myTBX1Y1 = inTB1
        myTBX2Y2 = inTB2
        myTBDxDy = inTBDx
        myTBLenth = inTBL
        myTBAngle = inTBAngle

        myTBX1Y1.Tag = "X1Y1"
        myTBX2Y2.Tag = "X2Y2"
        myTBDxDy.Tag = "DxDy"
        myTBLenth.Tag = "L"
        myTBAngle.Tag = "Angle"

        ' Set last, so the flag turns on only after all five boxes are stored and tagged.
        myUseDrawTBs = True
    End Sub

    ''' <summary>
    ''' Passes the text, arrow and line sizes straight to the view settings object.
    ''' </summary>
    Public Sub SetBasicSizes(ByVal inTextSize As Double, ByVal inArrowSize As Double, ByVal inLineWidth As Double)
        myViewSettings.SetBasicSizes(inTextSize, inArrowSize, inLineWidth)
    End Sub
    ''' <summary>
    ''' The parameters come in top, left, bottom, right order. Each margin is written to both the
    ''' current and the default window, so going back to the default window keeps the same margins.
    ''' </summary>
    Public Sub SetMargins(ByVal inTop As Double, ByVal inLeft As Double, ByVal inBot As Double, ByVal inRight As Double)
        myCurrWin.MarLeft = inLeft
        myCurrWin.MarBot = inBot
        myCurrWin.MarRight = inRight
        myCurrWin.MarTop = inTop

        myDefWin.MarLeft = inLeft
        myDefWin.MarBot = inBot
        myDefWin.MarRight = inRight
        myDefWin.MarTop = inTop
    End Sub
    ''' <summary>
    ''' Sets the spacing and the number of small divisions per axis on the paper grid. The grid is
    ''' not redrawn here.
    ''' </summary>
    Public Sub SetPaperGrid(ByVal inDx As Double, ByVal inDy As Double, ByVal inNSmallX As Integer, ByVal inNSmallY As Integer)
        With myPaperGrid
            .DivX = inDx
            .DivY = inDy
            .NDivX = inNSmallX
            .NDivY = inNSmallY
        End With
    End Sub

    'with AutoAddToModel the object goes into the model when its draw ends
    Private myAutoAddDrawObj As Boolean

    ''' <summary>
    ''' Handles the viewer's own DrawEnded event. It adds the drawn object to the model only if
    ''' auto-add was requested in SetDrawObjectMode, the viewer is still in object-draw mode, and an
    ''' object is being drawn.
    ''' </summary>
    Private Sub AddDrawnObjectToModel(ByVal Sender As cGraphicViewerGDI, ByVal Path As sPath2D) Handles Me.DrawEnded
        ' The operator is And, not AndAlso, so all three conditions are evaluated. None of them
        ' dereferences myMouseDrawObj, so this does not throw when it is Nothing.
        If myAutoAddDrawObj And myDrawMode = GrViewerModes.DrawObject And myMouseDrawObj IsNot Nothing Then
            myModel.GrObjects.Add(myMouseDrawObj)
            ' added once, so later clicks don't size it
            myMouseDrawObj = Nothing
            ' The auto-add flag is cleared along with the object. A later draw adds its object
            ' only if SetDrawObjectMode asks for it again.
            myAutoAddDrawObj = False
            RefreshDisplay()
        End If
    End Sub

    ''' <summary>
    ''' Sets up drawing of inObj by mouse. It clears the selection, stores the object, the end mode
    ''' and the auto-add flag, switches to object-draw mode and restarts the click count. The return
    ''' value is never assigned, so it is always the enum's default value.
    ''' </summary>
    Public Function SetDrawObjectMode(ByVal inObj As cGraphicObject, ByVal inEndMode As GrDrawEndModes, Optional ByVal AutoAddToModel As Boolean = False) As FunctionResponse
        Dim ResponseVal As FunctionResponse
        myModel.ClearSelection(False) ' erase selected objects
        myMouseDrawObj = inObj
        myAutoAddDrawObj = AutoAddToModel
        myDrawMode = GrViewerModes.DrawObject
        myObjDrawEnd = inEndMode
        ' The count restarts at zero, so the click thresholds in CheckAndTerminateObjectDraw (1, 2
        ' or 3) count from this call.
        myObjDrawClickCount = 0
        ' Both branches set the DrawPlus cursor, so the draw scheme does not change the cursor
        ' here.
        If Me.myUseZENLELIXDrawScheme Then
            Me.SetCursorType(GrCursorTypes.DrawPlus)
        Else
            Me.SetCursorType(GrCursorTypes.DrawPlus)
        End If
        Return ResponseVal
    End Function

#End Region

#Region "  Edit text boxes      "

    ''' <summary>
    ''' The active flag and the source object are set before StartTextEditing runs.
    ''' </summary>
    Public Sub ActivateTextBoxEditing(ByVal inTB As cGrEntTextInRect)
        myTextBoxActive = True
        myTextSourceObj = inTB
        StartTextEditing()
    End Sub


    ''' <summary>
    ''' Maps a cursor kind onto the picture control. Stock WinForms cursors are used for drag,
    ''' default, draw, wait and the line and rectangle kinds, and the custom table myCursors,
    ''' indexed by the enum value, for the others. Pan goes through SetPanCursor, and any unlisted
    ''' value leaves the cursor as it is.
    ''' </summary>
    Public Sub SetCursorType(ByVal inCursorType As GrCursorTypes)
        Select Case inCursorType
            Case GrCursorTypes.DragObject
                myPic.Cursor = Cursors.SizeAll
            Case GrCursorTypes.Normal, GrCursorTypes.DefaultType
                myPic.Cursor = Cursors.Default
            Case GrCursorTypes.DrawObject
                ' Under the ZENLELIX scheme an arrow is shown instead of a cross.
                If Me.myUseZENLELIXDrawScheme Then
                    myPic.Cursor = Cursors.Arrow
                Else
                    myPic.Cursor = Cursors.Cross
                End If
            Case GrCursorTypes.PicEdge
                myPic.Cursor = myCursors(inCursorType)
            Case GrCursorTypes.Zoom
                myPic.Cursor = myCursors(inCursorType)
            Case GrCursorTypes.Pan
                SetPanCursor()
            Case GrCursorTypes.GetPoint
                myPic.Cursor = myCursors(inCursorType)
            Case GrCursorTypes.GetPointContinuous
                myPic.Cursor = myCursors(inCursorType)
            Case GrCursorTypes.GetObject
                myPic.Cursor = myCursors(inCursorType)
            Case GrCursorTypes.DrawPlus
                myPic.Cursor = myCursors(inCursorType)
            Case GrCursorTypes.Wait
                myPic.Cursor = Cursors.WaitCursor
            Case GrCursorTypes.ZoomAll
                myPic.Cursor = myCursors(inCursorType)
            Case GrCursorTypes.DrawLine,
                 GrCursorTypes.DrawRectangle
                myPic.Cursor = Cursors.Default

        End Select

    End Sub

#End Region

#Region "Mouse Events"

    ''' <summary>
    ''' Called on a mouse click while a continuous draw runs. Based on the end mode and the click
    ''' count so far, it updates the tracked points, redraws the preview and decides whether the
    ''' draw ends. Each ending raises DrawEnded with the track, clears the track afterwards and
    ''' stops the continuous draw. No return value is set.
    ''' </summary>
    Private Function CheckAndTerminateObjectDraw(ByVal e As MouseEventArgs) As FunctionResponse
        If myContDrawActive Then
            Dim EndMode As GrDrawEndModes = CType(myObjDrawEnd, GrDrawEndModes)
            Select Case EndMode
                Case GrDrawEndModes.TwoEndedByPoints
                    ' Point 2 of the track follows the current click, and in this mode the draw
                    ' ends on click 1.
                    ModifyMouseTrack(2, e.X, e.Y)
                    DrawObjectbyMouse2Points()
                    If myObjDrawClickCount = 1 Then
                        RaiseEvent DrawEnded(Me, myMouseTrack) ' raise on first click
                        myMouseTrack.Clear()
                        myContDrawActive = False
                    End If
                Case GrDrawEndModes.SingleClick_PreviewEnd, GrDrawEndModes.TwoClick, GrDrawEndModes.Free, GrDrawEndModes.OneClick
                    ModifyMouseTrack(2, e.X, e.Y)
                    DrawObjectbyMouse2Points()
                    ' In single-click and OneClick mode the draw ends on click 1, otherwise on
                    ' click 2. In both cases point 2 follows the mouse first.
                    If myUseSingleMouseClickForObjectDraw Or EndMode = GrDrawEndModes.OneClick Then
                        If myObjDrawClickCount = 1 Then
                            RaiseEvent DrawEnded(Me, myMouseTrack)
                            myMouseTrack.Clear()
                            myContDrawActive = False
                        End If
                    Else
                        If myObjDrawClickCount = 2 Then
                            RaiseEvent DrawEnded(Me, myMouseTrack)
                            myMouseTrack.Clear()
                            myContDrawActive = False
                        End If
                    End If
                Case GrDrawEndModes.ThreeClick
                    ' The click after the third point ends the draw with the points so far.
                    ModifyMouseTrackForSnappedCords(myMouseTrack.Count, myCurrMouse.Move.X, myCurrMouse.Move.Y)
                    DrawObjectbyMouseNPoints(False)
                    RaiseEvent DrawEnded(Me, myMouseTrack)
                    myMouseTrack.Clear()
                    myContDrawActive = False
                Case GrDrawEndModes.NPoints_PreviewEnd
                    ' Nothing happens before the third click. On it, point 3 is set from the click
                    ' and the draw ends.
                    If myObjDrawClickCount = 3 Then
                        ModifyMouseTrack(3, e.X, e.Y)
                        DrawObjectbyMouseNPoints(False)
                        If myObjDrawClickCount = 3 Then
                            RaiseEvent DrawEnded(Me, myMouseTrack)
                            myMouseTrack.Clear()
                            myContDrawActive = False
                        End If
                    End If
            End Select
        End If
    End Function
    ''' <summary>
    ''' Handles Enter during a draw. Free N-point drawing finishes with the snapped mouse position
    ''' as the final point, two-point modes cancel the draw, and any other mode ignores Enter.
    ''' </summary>
    Private Function CheckAndTerminateObjectDrawByEnter()
        Dim EndMode As GrDrawEndModes = CType(myObjDrawEnd, GrDrawEndModes)
        Select Case EndMode
            Case GrDrawEndModes.NPointsByEnter
                ModifyMouseTrackForSnappedCords(myMouseTrack.Count, myCurrMouse.Move.X, myCurrMouse.Move.Y)
                DrawObjectbyMouseNPoints(False)
                ' Here the active flag is cleared before DrawEnded is raised, so handlers already
                ' see the draw as stopped. The track is still full while they run.
                myContDrawActive = False
                RaiseEvent DrawEnded(Me, myMouseTrack)
                myMouseTrack.Clear()
            Case GrDrawEndModes.SingleClick_PreviewEnd, GrDrawEndModes.TwoEndedByPoints
                ' For two-point modes, Enter does not finish the draw. It cancels it as the right
                ' button does and raises the same event.
                myMouseTrack.Clear()
                myContDrawActive = False
                RaiseEvent CancelContinuousDrawByRightClick(Me)
        End Select
    End Function

#End Region

#Region "      Draw Data Form"

    ''' <summary>
    ''' Pushes the current draw constraint data into the draw data form when one is attached;
    ''' without a form it does nothing. No return value is set.
    ''' </summary>
    Private Function UpdateDrawControlForm() As FunctionResponse
        If myDrawDataForm IsNot Nothing Then
            myDrawDataForm.DrawData = myDrawConstData
        End If
    End Function

#End Region

End Class

End Namespace
