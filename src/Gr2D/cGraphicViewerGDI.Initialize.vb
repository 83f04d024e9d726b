Option Compare Text
Option Strict Off
Option Explicit On

Imports ZENLELIX.LorvoLix.Common
Imports System.Drawing.Drawing2D

Namespace Gr2D

Partial Public Class cGraphicViewerGDI

    'mode to go back to when a middle button pan started from select/edit ends
    Private myModeBeforeMiddlePan As GrViewerModes?

#Region "Initialize"

    ''' <summary>
    ''' Sets up what the rest of the viewer expects after construction: the double buffer and its
    ''' Graphics, pens and brush, the cursors, the default window with a zoom factor of 1, the paper
    ''' grid, the mouse track, the snap and temporary lists and the draw properties of previews and
    ''' snap symbols. The buffer is as large as the whole screen area, so any picture box fits.
    ''' </summary>
    Private Sub Initialize()

        'double buffer
        Dim aSize As Size = SystemInformation.VirtualScreen.Size
        myBM = New Bitmap(Math.Max(aSize.Width, 1), Math.Max(aSize.Height, 1))
        myGrBM = Graphics.FromImage(myBM)
        myDoubleBuffer = True
        myBackColor = Color.White

        'pens and brush
        myPen = New Pen(Color.Black, 1)
        myBrush = New SolidBrush(Color.Black)

        'cursors: one slot for each cursor type
        Dim aTypes As Array = [Enum].GetValues(GetType(GrCursorTypes))
        ReDim myCursors(aTypes.Length - 1)
        For Each aType As GrCursorTypes In aTypes
            AddCursor(aType, aType.ToString & ".cur")
        Next
        myZoomCur = myCursors(GrCursorTypes.Zoom)

        'default window: no margins, unit scale and zoom factor 1
        myDefWin = New sViewWindow
        myDefWin.ScaleX = 1.0
        myDefWin.ScaleY = 1.0
        myDefWin.ZoomFact = 1.0
        myCurrWin = myDefWin
        myTempWin = myDefWin
        myViewBounds = New sBounds2D(0)
        myBasicBounds = myViewBounds
        myOldBounds = myViewBounds
        myImageDrawOpts.ZoomFactor = 1.0

        'paper grid, one unit with 10 sub divisions
        myPaperGrid = New cPaperGrid()
        SetPaperGrid(1.0, 1.0, 10, 10)

        'lists
        myMouseTrack.Clear()
        myTempObjList = New cGraphicObjects
        mySnapPtList = New cPoints2D(0)
        mySnapMidPtList = New cPoints2D(0)
        mySnapLinList = New cLines2D(0)
        myKeySeq = ""

        'modes
        myDrawMode = GrViewerModes.ObjectEdit
        myObjDrawEnd = GrDrawEndModes.FullAuto
        myDrawConstData.DrawType = GrDrawContraintTypes.None

        'draw properties of the previews and the snap symbols
        myLastDrawnLineProps = New sDrawProperties(Color.Black, 1)
        myCurrentDrawnLineProps = New sDrawProperties(Color.Black, 1)
        myPrevDrawnLineProps = New sDrawProperties(Color.Black, 1)
        myDrawnObjTextDP = New sDrawProperties(Color.DarkGray, 1, Color.LightCyan, False, True)
        myDrawnObjTextTP = New sTextProperties(Color.Blue, "Arial", 0)
        mySnapSymbDP = New sDrawProperties(Color.Red, 1)
        mySnapParallelDP = New sDrawProperties(Color.Green, 1)
        mySnapParallelDP.LineStyle = DashStyle.Dash
        mySnapSymbTP = New sTextProperties(Color.Red, "Arial", 0)
        mySnapSymbType = eSnapSymbols.CrossHair
        mySnapSymbSize = 10

    End Sub

#End Region

#Region "Mouse up"

    ''' <summary>
    ''' Ends what the press and the drag started: the zoom box, a click zoom, the pan, the window
    ''' selection, the move or the resize of the selection (recorded for undo). The press is then
    ''' no longer active.
    ''' </summary>
    Private Function MouseUp(ByVal e As MouseEventArgs) As FunctionResponse
        Dim aX1 As Double, aY1 As Double, aX2 As Double, aY2 As Double
        Dim aBox As sBounds2D
        Dim aObjs As cGraphicObjects
        Dim i As Integer

        If myModel Is Nothing Then Exit Function
        If xApp.ForRelease Then On Error GoTo ErrLabel

        myCurrMouse.Up.Button = e.Button
        myCurrMouse.Up.XDev = e.X
        myCurrMouse.Up.YDev = e.Y
        myCurrMouse.Up.XRaw = DeviceToProjectedX(e.X)
        myCurrMouse.Up.YRaw = DeviceToProjectedY(e.Y)
        Dim X As Double = myCurrMouse.Up.XRaw
        Dim Y As Double = myCurrMouse.Up.YRaw
        SnapMouseCords(X, Y)
        myCurrMouse.Up.X = X
        myCurrMouse.Up.Y = Y
        myCurrMouse.Up.Active = True

        ' the box dragged with the mouse, in projected units
        aX1 = Math.Min(myCurrMouse.Down.XRaw, myCurrMouse.Up.XRaw)
        aY1 = Math.Min(myCurrMouse.Down.YRaw, myCurrMouse.Up.YRaw)
        aX2 = Math.Max(myCurrMouse.Down.XRaw, myCurrMouse.Up.XRaw)
        aY2 = Math.Max(myCurrMouse.Down.YRaw, myCurrMouse.Up.YRaw)
        Dim isBox As Boolean = Math.Abs(myCurrMouse.Up.XDev - myCurrMouse.Down.XDev) > 3 And _
                               Math.Abs(myCurrMouse.Up.YDev - myCurrMouse.Down.YDev) > 3

        Select Case e.Button
            Case MouseButtons.Left
                If myCurrMouse.Down.Active Then
                    Select Case myDrawMode
                        Case GrViewerModes.ZoomDiagonalBox, GrViewerModes.ZoomWindow
                            If isBox Then
                                aBox = New sBounds2D(aX1, aY1, aX2, aY2)
                                If myViewBounds.Width > 0 Then
                                    myCurrWin.ZoomFact = myCurrWin.ZoomFact * aBox.Width / myViewBounds.Width
                                End If
                                Me.CurrentViewBounds = aBox
                            Else
                                RefreshDisplay()
                            End If
                        Case GrViewerModes.ZoomIn
                            ZoomIn()
                        Case GrViewerModes.ZoomOut
                            ZoomOut()
                        Case GrViewerModes.ZoomAll
                            ZoomAll()
                        Case GrViewerModes.MovePan, GrViewerModes.Pan
                            RefreshDisplay()
                        Case GrViewerModes.DrawText, GrViewerModes.DrawObject
                            ' TwoEndedByPoints: the press and the release are the two ends
                            If myObjDrawEnd = GrDrawEndModes.TwoEndedByPoints Then CheckAndTerminateObjectDraw(e)
                        Case GrViewerModes.ObjectEdit
                            If myModelJustMoved And myModel.SelectedObjects.Count > 0 Then
                                aObjs = New cGraphicObjects
                                For i = 0 To myModel.SelectedObjects.Count - 1
                                    aObjs.Add(myModel.SelectedObjects()(i), "")
                                Next
                                If myTempObjParams IsNot Nothing And myModel.SelectedObjects.Count = 1 Then
                                    ' a sizing handle was dragged: the size before it is kept
                                    xApp.App.UndoList.AddNew("Resized", aObjs, CType(myTempObjParams, List(Of Object)))
                                Else
                                    xApp.App.UndoList.AddNew("Move", aObjs, _
                                        myMouseMovement.X - myMouseMovement.DownX, myMouseMovement.Y - myMouseMovement.DownY)
                                End If
                                RaiseEvent UndoUpdated()
                                RaiseEvent MouseMoveEnded(Me, e)
                                RefreshDisplay()
                            ElseIf myModel.SelectedObjects.Count = 0 And isBox And myAllowSelect Then
                                ' window selection: objects lying fully in the box
                                myModel.AllowMultiSelect = myAllowMultiSelect
                                For i = 0 To myModel.GrObjects.Count - 1
                                    If myModel.GrObjects(i).Alive And myModel.GrObjects(i).Visible Then
                                        myModel.GrObjects(i).SelectInRectangle(aX1, aY1, aX2, aY2)
                                    End If
                                Next
                                myModel.UpdateSelectedObjectsList()
                                If myModel.SelectedObjects.Count > 0 Then
                                    RaiseEvent ObjectsSelected(Me, myModel.SelectedObjects)
                                End If
                                RefreshDisplay()
                            Else
                                ' clears the selection rectangle
                                RefreshDisplay()
                            End If
                    End Select
                End If

            Case MouseButtons.Middle
                ' a middle button pan started from select or edit goes back to that mode
                If myModeBeforeMiddlePan.HasValue Then
                    myDrawMode = myModeBeforeMiddlePan.Value
                    myModeBeforeMiddlePan = Nothing
                    SetCursorType(GrCursorTypes.Normal)
                End If
        End Select

        myModelJustMoved = False
        myIsModelMoving = False
        myTempObjParams = Nothing
        myCurrMouse.Down.Active = False
        myCurrMouse.Up.Active = False

        Return FunctionResponse.OK

ErrLabel:
        myCurrMouse.Down.Active = False
        Return FunctionResponse.NotOK

    End Function

#End Region

#Region "Snaps"

    ''' <summary>
    ''' Applies the active snaps to a projected point, first match wins: points (nodes,
    ''' intersections and track points), line mid points, normals to lines, the nearest point on a
    ''' line, and last the grid. The snap symbol flags are set for DrawLocalObjects.
    ''' </summary>
    Private Sub SnapMouseCords(ByRef X As Double, ByRef Y As Double)
        Dim aPt As New sPoint2D(X, Y)
        Dim aBest As Double
        Dim aDist As Double
        Dim aFound As Boolean
        Dim i As Integer

        ClearSnapEntities()

        ' points, then mid points: the nearest within the snap distance. The point list also
        ' holds the line crossings when intersections are on.
        aBest = mySnapDist
        If (mySnapPoints Or mySnapIntersections) And mySnapPtList IsNot Nothing Then
            For i = 1 To mySnapPtList.Count
                aDist = aPt.DistanceFromPoint(mySnapPtList(i))
                If aDist <= aBest Then
                    aBest = aDist
                    mySnapPoint = mySnapPtList(i)
                    aFound = True
                End If
            Next
        End If
        If Not aFound And mySnapLineMids And mySnapMidPtList IsNot Nothing Then
            For i = 1 To mySnapMidPtList.Count
                aDist = aPt.DistanceFromPoint(mySnapMidPtList(i))
                If aDist <= aBest Then
                    aBest = aDist
                    mySnapPoint = mySnapMidPtList(i)
                    aFound = True
                End If
            Next
        End If
        If aFound Then
            X = mySnapPoint.X
            Y = mySnapPoint.Y
            myDrawSnapPoint = True
            mySnapSymbType = eSnapSymbols._Square
            Exit Sub
        End If

        If mySnapLinList IsNot Nothing Then
            If mySnapNormals Then
                If SnapCordsToLineNormals(X, Y) Then Exit Sub
            End If
            If mySnapLines Then
                If SnapCordsToLines(X, Y) Then Exit Sub
            End If
            If mySnapParallels And myContDrawActive And myMouseTrack.Count > 0 Then
                If SnapLineForParallelToLines(myMouseTrack(myMouseTrack.Count).X, myMouseTrack(myMouseTrack.Count).Y, X, Y) Then Exit Sub
            End If
        End If

        If mySnapGrid And myPaperGrid IsNot Nothing Then
            X = SnapXToGrid(X)
            Y = SnapYToGrid(Y)
        End If

    End Sub

#End Region

#Region "Local objects"

    ''' <summary>
    ''' Draws what belongs to the viewer rather than to the model: temporary objects, hovered
    ''' objects, the object or path being drawn by mouse, and the snap symbols and lines.
    ''' </summary>
    Private Sub DrawLocalObjects(ByVal inPaper As Graphics)
        Dim i As Integer
        Dim aPts() As PointF

        If myTempObjList IsNot Nothing Then
            For i = 0 To myTempObjList.Count - 1
                If myTempObjList(i).Visible Then myTempObjList(i).Draw2D(inPaper, Me)
            Next
        End If

        If myShowHover And myHoverList IsNot Nothing Then
            For i = 0 To myHoverList.Count - 1
                If myHoverList(i).Visible Then myHoverList(i).Draw2D(inPaper, Me)
            Next
        End If

        ' the object or path being drawn, without the rubber band to the mouse
        If myContDrawActive Then
            If myMouseDrawObj IsNot Nothing Then
                If myMouseDrawObj.Visible And myMouseDrawObj.Alive Then myMouseDrawObj.Draw2D(inPaper, Me)
            ElseIf myMouseTrack.Count > 1 Then
                aPts = DevicePointsFromPoints2D(myMouseTrack.Points)
                myPen.Color = myCurrentDrawnLineProps.LineColor
                myPen.Width = CSng(myCurrentDrawnLineProps.LineWidth)
                myPen.DashStyle = DashStyle.Solid
                inPaper.DrawLines(myPen, aPts)
            End If
        End If

        If myShowSnaps Then
            If myDrawSnapLine And mySnapLine IsNot Nothing Then
                DrawSnapParallelLine(inPaper, mySnapLine, 20, mySnapSymbSize, mySnapSymbDP)
            End If
            If myDrawSnapParallel And mySnapParallelLine IsNot Nothing Then
                DrawSnapParallelLine(inPaper, mySnapParallelLine, 20, mySnapSymbSize, mySnapParallelDP)
            End If
            If myDrawSnapAngle And mySnapAlongAngleLine IsNot Nothing Then
                DrawSnapAngleLine(inPaper, mySnapAlongAngleLine, 20, mySnapSymbSize, mySnapParallelDP)
            End If
            If myDrawSnapPoint Then
                DrawSnapPointSymbol(inPaper, mySnapSymbType, mySnapPoint.X, mySnapPoint.Y, mySnapSymbSize, 0, mySnapSymbDP)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Preview of a curve drawn by mouse: a curve through the track points and, with isAddPoint,
    ''' the mouse point, over the light dashed polygon of the points, with the length of the last
    ''' segment.
    ''' </summary>
    Private Sub DrawCurveByMouse(ByVal inPaper As Graphics, Optional ByVal isAddPoint As Boolean = True)
        Dim aPts() As PointF
        Dim myLim As Integer
        Dim myText As String
        Dim myDrProps As sDrawProperties
        Dim myLn As cLine2D
        Dim myTextProps As sTextProperties

        If myMouseTrack.Count < 1 Then Exit Sub
        aPts = DevicePointsFromPoints2D(myMouseTrack.Points)
        myLim = aPts.GetUpperBound(0)
        If isAddPoint Then
            myLim = myLim + 1
            ReDim Preserve aPts(myLim)
            aPts(myLim).X = ProjectedToDeviceX(myCurrMouse.Move.X)
            aPts(myLim).Y = ProjectedToDeviceY(myCurrMouse.Move.Y)
        End If
        If myLim > 0 Then
            myPen.Color = Color.LightGray
            myPen.Width = 1
            myPen.DashStyle = DashStyle.Dash
            inPaper.DrawLines(myPen, aPts)
            myPen.Color = myCurrentDrawnLineProps.LineColor
            myPen.Width = CSng(myCurrentDrawnLineProps.LineWidth)
            myPen.DashStyle = DashStyle.Solid
            inPaper.DrawCurve(myPen, aPts)
            myTextProps = New sTextProperties(Color.Blue, "Arial", 0)
            myDrProps = New sDrawProperties(Color.Black, 1, Color.LightCyan, False, True)
            myLn = New cLine2D(ProjectedPointFromDevicePoint(aPts(myLim - 1)), ProjectedPointFromDevicePoint(aPts(myLim)))
            myText = "L=" & xApp.FormatValue(myLn.Length * myDimScale, eDataTypes.Length)
            DrawTextAtPoint(inPaper, myText, myTextProps, myLn.GetMidPoint(), True, myDrProps)
        End If

    End Sub

#End Region

End Class

End Namespace
