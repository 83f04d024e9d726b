' Mouse-driven preview and snapping for the GDI viewer, working in projected coordinates and
' converting to device pixels only to draw. GetConstraintCords and the three Snap functions take
' the anchor and cursor coordinates and adjust the moving point ByRef. Along the way they set
' shared flags and geometry: myDrawSnapAngle, mySnapAlongAngleLine, myDrawSnapLine, mySnapLine,
' myDrawSnapPoint, mySnapPoint and myDrawSnapParallel. The Draw subs build rubber-band previews
' from the clicked points in myMouseTrack plus the current myCurrMouse.Move position. They share
' the class-level myPen and change its color, width and dash style, so each preview inherits
' whatever pen settings it does not reset itself.
Imports ZENLELIX.LorvoLix.xApp80.Tools
Imports ZENLELIX.LorvoLix.xApp80.Tools.Computations
Imports ZENLELIX.LorvoLix.xApp80.Tools.Conversions
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
Imports System.Drawing.Drawing2D
Imports ZENLELIX.LorvoLix.Common.xApp

Namespace Gr2D
Partial Public Class cGraphicViewerGDI
   'private data variables

   'these variables are set at the beginning of the drawing process and will remain the same throughout the
   'drawing process until someone close the drawing operation. It is to be used in forward or backward dim display
   ''these data fields are needed for drawing dimlines in polyline obj for example

   'these are the special symbols drawn during modes like locked objects, etc

   Private Function GetConstraintCords(ByVal inX1 As Double, inY1 As Double, ByRef inX2 As Double, ByRef inY2 As Double) As FunctionResponse
      ' Moves the cursor end (inX2, inY2) according to myDrawConstData.DrawType, with (inX1, inY1)
      ' as the fixed anchor. It returns OK when a constraint was applied and Cancelled for None.
      ' Every other path returns NotOK, including Case Else and any guard against a too-short
      ' drag. Values typed into the constraint data are divided by myDimScale to get model units,
      ' which matches the L= label below that multiplies by it.
      Dim Dx As Double
      Dim Dy As Double
      Dim DistSqr As Double
      Dim DistAlongLine As Double
      Dim myGetPointResp As FunctionResponse
      Dim AngSlope As Double
      Dim TanAng As Double
      Dim myAngleRad As Double
      Dim myObjAng As Double

      GetConstraintCords = FunctionResponse.NotOK
      ' Cleared on every call so that only an angle snap made in this call leaves the flag set for
      ' the preview code.
      myDrawSnapAngle = False
      Dy = inY2 - inY1
      Dx = inX2 - inX1
      ' A near-zero Dx gets a huge slope instead of a division by zero. For example, Dx = 0 and Dy
      ' = 5 give 100000, which lands in the 90 degree band and sets inX2 = inX1.
      If Math.Abs(Dx) <= App.Tol.MinDx Then
         AngSlope = 100000
      Else
         ' The slope is unsigned. The snapped point takes its quadrant from Math.Sign of the
         ' original Dx and Dy instead.
         AngSlope = Math.Abs(Dy / Dx)
      End If
      DistSqr = Dx ^ 2 + Dy ^ 2 'square dist
      Dim myDist As Double = Math.Sqrt(DistSqr) ''distance
      Select Case myDrawConstData.DrawType
         Case GrDrawContraintTypes.None
            GetConstraintCords = FunctionResponse.Cancelled
         Case GrDrawContraintTypes.Angle
            myGetPointResp = FunctionResponse.NotOK
            If mySnapAngles Then
               TanAng = AngSlope
               ' The first band that holds the slope wins. Slopes in the gaps (0.05 to 0.47, 0.7
               ' to 0.8, 1.2 to 1.45, 2.1 to 10) leave the point unsnapped and the response NotOK.
               Select Case True
                  Case 0 <= TanAng AndAlso TanAng <= 0.05 '180
                     inY2 = inY1
                     myGetPointResp = FunctionResponse.OK
                  Case 0.47 <= TanAng AndAlso TanAng <= 0.7   'at 30 deg
                     If myDist > App.Tol.MinLength Then
                        ' 0.866 and 0.5 are cos and sin of 30 degrees, so the length is kept and
                        ' the direction is forced. For anchor (0,0) and mouse (-10,5): slope 0.5,
                        ' length 11.18, end (-9.68, 5.59).
                        inX2 = inX1 + Math.Sign(Dx) * myDist * 0.866
                        inY2 = inY1 + Math.Sign(Dy) * myDist * 0.5
                        myGetPointResp = FunctionResponse.OK
                     End If
                  Case 0.8 <= TanAng AndAlso TanAng <= 1.2 'at 45 deg
                     If myDist > App.Tol.MinLength Then
                        ' 0.707 is cos and sin of 45 degrees, applied with the signs of the
                        ' original deltas.
                        inX2 = inX1 + Math.Sign(Dx) * myDist * 0.707
                        inY2 = inY1 + Math.Sign(Dy) * myDist * 0.707
                        myGetPointResp = FunctionResponse.OK
                     End If
                  Case 1.45 <= TanAng AndAlso TanAng <= 2.1 'at 60 deg
                     If myDist > App.Tol.MinLength Then
                        inX2 = inX1 + Math.Sign(Dx) * myDist * 0.5
                        inY2 = inY1 + Math.Sign(Dy) * myDist * 0.866
                        myGetPointResp = FunctionResponse.OK
                     End If
                  Case 10 <= TanAng AndAlso TanAng <= 100000 'at 90 deg
                     inX2 = inX1
                     myGetPointResp = FunctionResponse.OK
                  Case Else
               End Select
            End If
            ' Deltas and length are recomputed from the possibly snapped end. This length step
            ' runs whether or not an angle band matched, and also when mySnapAngles is off.
            Dy = inY2 - inY1
            Dx = inX2 - inX1
            myDist = Math.Sqrt(Dx ^ 2 + Dy ^ 2) ''distance
            ' The length becomes whatever xApp.SnapToDivision returns for mySnapLength, and the
            ' end is scaled along its own direction. If it returned 10 for a length of 12.5, both
            ' deltas would shrink by 0.8.
            DistAlongLine = xApp.SnapToDivision(myDist, mySnapLength)
            ' Guards the division. A drag shorter than MinLength keeps its end unchanged.
            If myDist > App.Tol.MinLength Then
               inX2 = inX1 + Dx * (DistAlongLine / myDist)
               inY2 = inY1 + Dy * (DistAlongLine / myDist)
            End If
            ' Only a matched angle band records the snap line, sets the flag and returns OK.
            ' Otherwise the length-adjusted end is still written back, but the result stays NotOK.
            If myGetPointResp = FunctionResponse.OK Then
               mySnapAlongAngleLine = New cLine2D(inX1, inY1, inX2, inY2)
               myDrawSnapAngle = True
               GetConstraintCords = FunctionResponse.OK
            End If
         Case GrDrawContraintTypes.Vertical
            ' Holds X, so the result runs along the Y axis. Horizontal below holds Y instead.
            inX2 = inX1
            GetConstraintCords = FunctionResponse.OK
         Case GrDrawContraintTypes.Horizontal
            inY2 = inY1
            GetConstraintCords = FunctionResponse.OK
         Case GrDrawContraintTypes.X
            ' The X typed in the constraint data (displayed units), Y from the mouse.
            inX2 = myDrawConstData.X2 / myDimScale
            GetConstraintCords = FunctionResponse.OK
         Case GrDrawContraintTypes.Y
            inY2 = myDrawConstData.Y2 / myDimScale
            GetConstraintCords = FunctionResponse.OK
         Case GrDrawContraintTypes.VH
            ' The larger motion wins: Dx = -10, Dy = 2 holds Y, while Dx = 2, Dy = -10 holds X.
            If Math.Abs(Dy) < Math.Abs(Dx) Then
               inY2 = inY1
            Else
               inX2 = inX1
            End If
            GetConstraintCords = FunctionResponse.OK

         ' Forces a 45 degree direction in the cursor's quadrant at the cursor's distance. Below
         ' MinLength the end is not changed.
         Case GrDrawContraintTypes.AbsAngle45
            If myDist > App.Tol.MinLength Then
               inX2 = inX1 + Math.Sign(Dx) * myDist * 0.707
               inY2 = inY1 + Math.Sign(Dy) * myDist * 0.707
               GetConstraintCords = FunctionResponse.OK
            End If
         Case GrDrawContraintTypes.DeltaConstraints, GrDrawContraintTypes.DxDy
            ' The typed offsets are measured from the anchor in displayed units, so the mouse
            ' position has no effect here.
            inX2 = inX1 + myDrawConstData.Dx / myDimScale
            inY2 = inY1 + myDrawConstData.Dy / myDimScale
            GetConstraintCords = FunctionResponse.OK
         ' The angle comes from the constraint and the length from the mouse. With Angle 90 and a
         ' drag length of 5, the end becomes (inX1, inY1 + 5).
         Case GrDrawContraintTypes.AngleAndLength
            If myDist > App.Tol.MinLength Then
               myAngleRad = DegToRad(myDrawConstData.Angle)
               inX2 = inX1 + (Math.Cos(myAngleRad) * myDist)
               inY2 = inY1 + (Math.Sin(myAngleRad) * myDist)
               GetConstraintCords = FunctionResponse.OK
            End If
         ' The direction comes from the mouse and the length from the constraint. For Dx 3, Dy 4,
         ' Length 10 and scale 1, the end becomes anchor + (6, 8).
         Case GrDrawContraintTypes.LengthDifferenceAndAngle, GrDrawContraintTypes.Length
            If myDist > App.Tol.MinLength Then
               inX2 = inX1 + ((Dx / myDist) * myDrawConstData.Length / myDimScale)
               inY2 = inY1 + ((Dy / myDist) * myDrawConstData.Length / myDimScale)
               GetConstraintCords = FunctionResponse.OK
            End If
         ' Angle and length both come from the constraint, so no MinLength guard is needed: the
         ' mouse direction is never divided.
         Case GrDrawContraintTypes.LengthAndAbsAngle, GrDrawContraintTypes.LengthAndAngle 'length and obj angle   -obsolete
            myObjAng = DegToRad(myDrawConstData.Angle)
            inX2 = inX1 + Math.Cos(myObjAng) * myDrawConstData.Length / myDimScale
            inY2 = inY1 + Math.Sin(myObjAng) * myDrawConstData.Length / myDimScale
            GetConstraintCords = FunctionResponse.OK
         Case Else
      End Select

   End Function

   ''' <summary>
   ''' Moves the given point onto the first snap line in mySnapLinList that lies within mySnapDist,
   ''' using its normal projection. On a hit it records the line and point for highlighting and
   ''' returns True. Otherwise it returns False.
   ''' </summary>
   Private Function SnapCordsToLines(ByRef inX1 As Double, ByRef inY1 As Double) As Boolean
      Dim CheckPt As sPoint2D
      Dim i As Integer
      Dim myDist As Double
      Dim myRes As Boolean

      ''only snap if not in selection mode
      If myDrawMode <> GrViewerModes.SelectGen Or IsModelMoveActive() Then
         ' Reset before the search so a highlight from the previous move disappears when no line
         ' is near. In plain selection mode without a model move, these flags keep their previous
         ' values.
         myDrawSnapLine = False
         myDrawSnapPoint = False
         Try
            CheckPt = New sPoint2D(inX1, inY1)
            ' The list is 1-based, and the first line within range wins rather than the nearest,
            ' so list order decides between overlapping candidates.
            For i = 1 To mySnapLinList.Count()
               myDist = CheckPt.DistanceFromLine(mySnapLinList(i))
               If myDist <= mySnapDist Then
                  ' Replaces the cursor by its foot of perpendicular on the line. For the line y =
                  ' 0 and cursor (4, 0.2), the point becomes (4, 0).
                  CheckPt = mySnapLinList(i).GetNormalProjectionPoint(CheckPt)
                  myDrawSnapLine = True
                  mySnapLine = mySnapLinList(i)
                  ' Styles the matched line red at width 1 for the snap highlight.
                  mySnapLine.DrawProps.LineColor = System.Drawing.Color.Red
                  mySnapLine.DrawProps.LineWidth = 1
                  inX1 = CheckPt.X
                  inY1 = CheckPt.Y
                  myDrawSnapPoint = True
                  mySnapPoint = CheckPt
                  mySnapSymbType = eSnapSymbols.Point
                  myRes = True
                  Exit For
               End If

            Next
         Catch ex As Exception

         End Try

      End If
      Return myRes
   End Function

   ''' <summary>
   ''' Uses the same nearness test on the cursor, but projects the previous clicked point instead of
   ''' the cursor. The new segment from that point is therefore normal to the snap line.
   ''' </summary>
   Private Function SnapCordsToLineNormals(ByRef inX1 As Double, ByRef inY1 As Double) As Boolean
      Dim CheckPt As sPoint2D
      Dim PrevPt As sPoint2D
      Dim i As Integer
      Dim myDist As Double
      Dim myRes As Boolean
      Dim myPrevPtCount As Integer

      ''only snap if not in selection mode
      If myDrawMode <> GrViewerModes.SelectGen Or IsModelMoveActive() Then
         ' Needs at least one clicked point. With an empty track the flags are left untouched and
         ' the function returns False.
         myPrevPtCount = myMouseTrack.Count()
         If myPrevPtCount > 0 Then
            myDrawSnapLine = False
            myDrawSnapPoint = False
            Try
               CheckPt = New sPoint2D(inX1, inY1)
               For i = 1 To mySnapLinList.Count()
                  myDist = CheckPt.DistanceFromLine(mySnapLinList(i))   ''use reg dist - as in snap do the math
                  If myDist <= mySnapDist Then
                     PrevPt = myMouseTrack.Item(myPrevPtCount) ''use prev pt
                     ' Example: previous point (2,5), snap line along the X axis, cursor (7, 0.1)
                     ' within range. The result is (2,0), so the segment (2,5)-(2,0) stands
                     ' perpendicular to the line.
                     CheckPt = mySnapLinList(i).GetNormalProjectionPoint(PrevPt)
                     myDrawSnapLine = True
                     mySnapLine = mySnapLinList(i)
                     mySnapLine.DrawProps.LineColor = System.Drawing.Color.Red
                     mySnapLine.DrawProps.LineWidth = 1
                     inX1 = CheckPt.X
                     inY1 = CheckPt.Y
                     myDrawSnapPoint = True
                     mySnapPoint = CheckPt
                     mySnapSymbType = eSnapSymbols.Point
                     myRes = True
                     Exit For
                  End If
               Next
            Catch ex As Exception
            End Try
         End If
      End If
      Return myRes
   End Function

   ''' <summary>
   ''' Only while continuously drawing polygons, objects or lines: if the rubber line from the
   ''' anchor to the cursor tests Parallel to a snap line, the end is rotated onto that line's angle
   ''' at the same length. The length is then adjusted by SnapToDivision, as in GetConstraintCords.
   ''' </summary>
   Private Function SnapLineForParallelToLines(ByVal inX1 As Double, ByVal inY1 As Double, ByRef inX2 As Double, ByRef inY2 As Double) As Boolean
      Dim AngRef As Double
      Dim i As Integer
      Dim WithCheckLine As cLine2D
      Dim myIntRes As LineLineChecks
      ' Local variable; assignments to it here do not change the class-level mySnapLine set by the
      ' other snap functions.
      Dim mySnapLine As cLine2D
      Dim dy1 As Double
      Dim dy2 As Double
      Dim dx1 As Double
      Dim dx2 As Double
      Dim myAngle1 As Double
      Dim UseOppSide As Boolean '
      Dim myRes As Boolean

      ' Cleared even when the mode check fails, so a parallel indicator never survives a mode
      ' change.
      myDrawSnapParallel = False
      If myDrawMode = GrViewerModes.DrawPolygon Or myDrawMode = GrViewerModes.DrawObject Or myDrawMode = GrViewerModes.DrawLine Then
         If myContDrawActive Then
            Try
               For i = 1 To mySnapLinList.Count()
                  ' Inputs only change after a match, which is followed by Exit For, so this line
                  ' is the same on every iteration.
                  WithCheckLine = New cLine2D(inX1, inY1, inX2, inY2)
                  AngRef = WithCheckLine.AngleDeg
                  myIntRes = WithCheckLine.CheckIntersectionWithLine(mySnapLinList(i))
                  If myIntRes = LineLineChecks.Parallel Then
                     myAngle1 = mySnapLinList(i).AngleDeg
                     mySnapLine = mySnapLinList(i)
                     UseOppSide = False
                     dx1 = inX2 - inX1
                     dx2 = mySnapLinList(i).Pt2.X - mySnapLinList(i).Pt1.X
                     dy1 = inY2 - inY1
                     dy2 = mySnapLinList(i).Pt2.Y - mySnapLinList(i).Pt1.Y
                     ' Direction test: for a vertical snap line compare the signs of dy, otherwise
                     ' the signs of dx. Opposite signs build the result at angle + 180 so the end
                     ' stays on the cursor's side.
                     If IsEqual(dx2, 0) Then
                        If Math.Sign(dy1) <> Math.Sign(dy2) Then
                           UseOppSide = True
                        End If
                     Else
                        If Math.Sign(dx1) <> Math.Sign(dx2) Then
                           UseOppSide = True
                        End If
                     End If
                     myDrawSnapParallel = True
                     mySnapParallelLine = New cLine2D(0, 0, Math.Sqrt(((inX2 - inX1) ^ 2) + (inY2 - inY1) ^ 2), 0)
                     mySnapParallelLine.Rotate(-myAngle1)
                     mySnapParallelLine.Move(inX1, inY1)
                     If UseOppSide Then
                        ' A horizontal segment of the current rubber length starts at the origin,
                        ' is rotated by the negated angle and then moved to the anchor. Its Pt2
                        ' becomes the new end.
                        mySnapParallelLine = New cLine2D(0, 0, Math.Sqrt(((inX2 - inX1) ^ 2) + (inY2 - inY1) ^ 2), 0)
                        mySnapParallelLine.Rotate(-(myAngle1 + 180))
                        mySnapParallelLine.Move(inX1, inY1)
                        inX2 = mySnapParallelLine.Pt2.X
                        inY2 = mySnapParallelLine.Pt2.Y
                     Else
                        mySnapParallelLine = New cLine2D(0, 0, Math.Sqrt(((inX2 - inX1) ^ 2) + (inY2 - inY1) ^ 2), 0)
                        mySnapParallelLine.Rotate(-myAngle1)
                        mySnapParallelLine.Move(inX1, inY1)
                        inX2 = mySnapParallelLine.Pt2.X
                        inY2 = mySnapParallelLine.Pt2.Y
                     End If
                     ' The same length step as in GetConstraintCords, with the same guard against
                     ' a zero length.
                     Dim myNewDy As Double = inY2 - inY1
                     Dim myNewDx As Double = inX2 - inX1
                     Dim mydist As Double = Math.Sqrt((myNewDx ^ 2) + (myNewDy ^ 2)) ''distance
                     Dim myComp As Double = xApp.SnapToDivision(mydist, mySnapLength)
                     If mydist > App.Tol.MinLength Then
                        inX2 = inX1 + myNewDx * (myComp / mydist)
                        inY2 = inY1 + myNewDy * (myComp / mydist)
                     End If
                     ' Stops at the first parallel line found and leaves myDrawSnapParallel and
                     ' mySnapParallelLine for the preview.
                     myRes = True
                     Exit For
                  End If
                  ''that was easy!
               Next
            Catch ex As Exception
            End Try
         End If
      End If
      Return myRes
   End Function


   ''' <summary>
   ''' Draws a padlock near the (MaxX, MaxY) corner of the projected bounds of each selected object
   ''' that is not Moveable, only when myShowLockSymbol is set and the bounds are valid.
   ''' </summary>
   Private Sub DarwSpecialSymbols(ByVal inPaper As Graphics)
      Dim i As Integer
      Dim myObj As cGraphicObject
      Dim myBnd As sBounds2D
      Dim myBrush As SolidBrush
      Dim myPen As Pen
      Dim myPt As sPoint2D
      Dim myX As Single
      Dim myY As Single

      ' SelectedObjects is indexed from 0, unlike the 1-based snap list and mouse track.
      For i = 0 To myModel.SelectedObjects.Count() - 1
         myObj = myModel.SelectedObjects()(i)
         If Not myObj.Moveable And myShowLockSymbol Then
            myPen = New Pen(Color.DarkRed, 1)
            myBrush = New SolidBrush(Color.LightSalmon)
            myBnd = myObj.ProjectedBounds
            myPt = New sPoint2D(myBnd.MaxX, myBnd.MaxY)
            If myBnd.IsValid Then
               ' Device offsets of 6 and 8 pixels place the 12 by 12 lock body around the corner
               ' point.
               myX = ProjectedToDeviceX(myBnd.MaxX) - 6
               myY = ProjectedToDeviceY(myBnd.MaxY) - 8
               ' The ellipse is drawn before the filled rectangle, which covers its lower part and
               ' leaves only the upper arc visible as the shackle.
               inPaper.DrawEllipse(myPen, myX + 2, myY - 4, 8, 10)

               inPaper.FillRectangle(myBrush, myX, myY, 12, 12)
               inPaper.DrawRectangle(myPen, myX, myY, 12, 12)
            End If
         End If
      Next
   End Sub

   Private Sub DrawLineByMouse()
      Dim myPt1X As Single
      Dim myPt1Y As Single
      Dim myPt2X As Single
      Dim myPt2Y As Single

      ' Both ends go through projected-to-device conversion, so the preview follows the current
      ' zoom and pan.
      myPt1X = ProjectedToDeviceX(myCurrMouse.Down.X)
      myPt1Y = ProjectedToDeviceY(myCurrMouse.Down.Y)
      myPt2X = ProjectedToDeviceX(myCurrMouse.Move.X)
      myPt2Y = ProjectedToDeviceY(myCurrMouse.Move.Y)

      myPaper.DrawLine(Pens.Black, myPt1X, myPt1Y, myPt2X, myPt2Y)

      ' The angle symbol takes the projected coordinates rather than the device ones computed
      ' above.
      DrawLineAngleSymbol(myPaper, New cLine2D(myCurrMouse.Down.X, myCurrMouse.Down.Y, myCurrMouse.Move.X, myCurrMouse.Move.Y), xApp.App.CurrentArrowSizeInInch,
             New sDrawProperties(Color.DarkGray, 1), New sTextProperties(Color.Blue, "Arial", 0))
   End Sub

   ''' <summary>
   ''' Draws the dashed drag box directly in device coordinates (XDev/YDev), so no conversion is
   ''' needed.
   ''' </summary>
   Private Sub DrawSelectionRectangle()
      ''draws the selection box based on the mouse
      Dim myPen As Pen
      Dim myX As Double
      Dim myY As Double
      Dim myWidth As Double
      Dim myHeight As Double

      myPen = New Pen(Color.Black)
      myPen.DashStyle = DashStyle.Dash
      ' A dash of 8 with a gap of 1, in units scaled by the pen width.
      myPen.DashPattern = New Single() {8, 1}

      ' Min and Abs make any drag direction work. Down (100,50) and move (40,80) give x 40, y 50,
      ' width 60, height 30.
      myX = Math.Min(myCurrMouse.Down.XDev, myCurrMouse.Move.XDev)
      myY = Math.Min(myCurrMouse.Down.YDev, myCurrMouse.Move.YDev)
      myWidth = Math.Abs(myCurrMouse.Down.XDev - myCurrMouse.Move.XDev)
      myHeight = Math.Abs(myCurrMouse.Down.YDev - myCurrMouse.Move.YDev)
      ' A box with zero width or height, such as a plain click, is not drawn.
      If myHeight > 0 And myWidth > 0 Then
         Try
            myPaper.DrawRectangle(myPen, CSng(myX), CSng(myY), CSng(myWidth), CSng(myHeight))
         Catch ex As Exception
         End Try
      End If
   End Sub

   ''' <summary>
   ''' Expects at least one clicked point: both myPointsPF(1) and myMouseTrack.Item(Count) rely on
   ''' it. The array holds every clicked point followed by the cursor.
   ''' </summary>
   Private Sub DrawPolygonByMouse(ByVal inPaper As Graphics, ByVal isAddPoint As Boolean)
      Dim myPointsPF() As PointF
      Dim i As Integer
      Dim myCount As Integer
      Dim MyPt1 As sPoint2D
      Dim MyPt2 As sPoint2D
      Dim myLn As cLine2D

      myCount = myMouseTrack.Count() + 1
      ReDim myPointsPF(myCount - 1)
      For i = 1 To myMouseTrack.Count()
         myPointsPF(i - 1) = DevicePointFromPoint2D(myMouseTrack.Item(i))
      Next
      myPointsPF(myCount - 1) = DevicePointFromPoint2D(New sPoint2D(myCurrMouse.Move.X, myCurrMouse.Move.Y))
      ' With two or more clicked points, all edges are drawn with the previous-line style. The
      ' edge to the cursor is then redrawn on top in the current style, and the closing edge back
      ' to the first point uses the last-line style.
      If myCount > 2 Then
         myPen.Color = myPrevDrawnLineProps.LineColor
         myPen.Width = myPrevDrawnLineProps.LineWidth
         myPen.DashStyle = myPrevDrawnLineProps.LineStyle
         For i = 0 To myCount - 2
            inPaper.DrawLine(myPen, myPointsPF(i).X, myPointsPF(i).Y, myPointsPF(i + 1).X, myPointsPF(i + 1).Y)
         Next
         myPen.Color = myCurrentDrawnLineProps.LineColor
         myPen.Width = myCurrentDrawnLineProps.LineWidth
         myPen.DashStyle = myCurrentDrawnLineProps.LineStyle
         inPaper.DrawLine(myPen, myPointsPF(myCount - 2).X, myPointsPF(myCount - 2).Y, myPointsPF(myCount - 1).X, myPointsPF(myCount - 1).Y)
         myPen.Color = myLastDrawnLineProps.LineColor
         myPen.Width = myLastDrawnLineProps.LineWidth
         myPen.DashStyle = myLastDrawnLineProps.LineStyle
         inPaper.DrawLine(myPen, myPointsPF(myCount - 1).X, myPointsPF(myCount - 1).Y, myPointsPF(0).X, myPointsPF(0).Y)
      Else
         myPen.Color = myLastDrawnLineProps.LineColor
         myPen.Width = myLastDrawnLineProps.LineWidth
         myPen.DashStyle = myLastDrawnLineProps.LineStyle

         inPaper.DrawLine(myPen, myPointsPF(0).X, myPointsPF(0).Y, myPointsPF(1).X, myPointsPF(1).Y)
      End If
      MyPt1 = myMouseTrack.Item(myMouseTrack.Count)
      MyPt2 = New sPoint2D(myCurrMouse.Move.X, myCurrMouse.Move.Y)
      myLn = New cLine2D(MyPt1, MyPt2)

      ' The angle symbol is left out while an angle snap from GetConstraintCords is active.
      If Not myDrawSnapAngle Then
         DrawLineAngleSymbol(inPaper, myLn, xApp.App.CurrentArrowSizeInInch, myDrawnObjTextDP, myDrawnObjTextTP)
      End If
      DrawDimensionLine(inPaper, myLn, 15, 5, myDrawnObjTextDP, myDrawnObjTextTP)
   End Sub

   ''' <summary>
   ''' Draws the clicked polyline, adding the cursor as a final vertex when isAddPoint is set. The
   ''' last segment is labelled with its length and angle.
   ''' </summary>
   Private Sub DrawPolylineByMouse(ByVal inPaper As Graphics, Optional ByVal isAddPoint As Boolean = True)
      Dim myPointsPF() As PointF
      Dim myLim As Integer
      Dim myText As String
      Dim myDrProps As sDrawProperties
      Dim myLen As Double
      Dim myLn As cLine2D
      Dim myTextProps As sTextProperties

      myPointsPF = DevicePointsFromPoints2D(myMouseTrack.Points)
      ' GetUpperBound is -1 for an empty array, so with no points and no cursor vertex the test
      ' below skips all drawing.
      myLim = myPointsPF.GetUpperBound(0)
      ' Only the dash style is reset. The color and width come from whatever last set myPen, such
      ' as DrawObjectbyMouse2Points.
      myPen.DashStyle = DashStyle.Solid
      If isAddPoint Then
         myLim = myLim + 1
         ReDim Preserve myPointsPF(myLim)
         myPointsPF(myLim).X = ProjectedToDeviceX(myCurrMouse.Move.X)
         myPointsPF(myLim).Y = ProjectedToDeviceY(myCurrMouse.Move.Y)
      End If
      ' myLim > 0 means at least two vertices, which is needed to form the last segment.
      If myLim > 0 Then
         inPaper.DrawLines(myPen, myPointsPF)
         myTextProps = New sTextProperties(Color.Blue, "Arial", 0)
         myDrProps = New sDrawProperties(Color.Black, 1, Color.LightCyan, False, True)
         ' The segment goes back from device to projected coordinates so the label shows a model
         ' length.
         myLn = New cLine2D(ProjectedPointFromDevicePoint(myPointsPF(myLim - 1)), ProjectedPointFromDevicePoint(myPointsPF(myLim)))
         myLen = myLn.Length
         ' Multiplied by myDimScale for display. A length of 2.5 with scale 100 gives L= followed
         ' by the formatted 250.
         myText = "L=" & xApp.FormatValue(myLen * myDimScale, eDataTypes.Length)
         DrawTextAtPoint(inPaper, myText, myTextProps, myLn.GetMidPoint(), True, myDrProps)
         DrawLineAngleSymbol(inPaper, myLn, xApp.App.CurrentArrowSizeInInch, myDrProps, myTextProps)
      End If

   End Sub

   ''' <summary>
   ''' Draws an axis-aligned rectangle only when exactly two vertices exist (clicked corner plus
   ''' cursor, or two clicked points). With more vertices nothing is drawn.
   ''' </summary>
   Private Sub DrawRectangleByMouse(ByVal inPaper As Graphics, Optional ByVal isAddPoint As Boolean = True)
      Dim myPointsPF() As PointF
      Dim myLim As Integer
      myPointsPF = DevicePointsFromPoints2D(myMouseTrack.Points)
      myLim = myPointsPF.GetUpperBound(0)
      myPen.DashStyle = DashStyle.Solid

      If isAddPoint Then
         myLim = myLim + 1
         ReDim Preserve myPointsPF(myLim)
         myPointsPF(myLim).X = ProjectedToDeviceX(myCurrMouse.Move.X)
         myPointsPF(myLim).Y = ProjectedToDeviceY(myCurrMouse.Move.Y)

      End If

      Dim myX As Double
      Dim myY As Double
      Dim myWidth As Double
      Dim myHeight As Double
      ' Uses the same min/abs normalisation and zero-size skip as DrawSelectionRectangle, but on
      ' converted device points.
      If myLim = 1 Then
         myX = Math.Min(myPointsPF(1).X, myPointsPF(0).X)
         myY = Math.Min(myPointsPF(1).Y, myPointsPF(0).Y)
         myWidth = Math.Abs(myPointsPF(1).X - myPointsPF(0).X)
         myHeight = Math.Abs(myPointsPF(1).Y - myPointsPF(0).Y)
         If myHeight > 0 And myWidth > 0 Then
            Try
               inPaper.DrawRectangle(myPen, CSng(myX), CSng(myY), CSng(myWidth), CSng(myHeight))
            Catch ex As Exception
            End Try
         End If
      End If


   End Sub

   ''' <summary>
   ''' With two vertices, dimensions the radius from the first point to the second. With three or
   ''' more, it also draws an arc centred on the first point whose radius is the first segment's
   ''' length. Vertices after the third are ignored.
   ''' </summary>
   Private Sub Draw3PointArcByMouse(ByVal inPaper As Graphics, Optional ByVal isAddPoint As Boolean = True)
      Dim myPoints() As PointF
      Dim myLim As Integer
      Dim mySegLen As Double
      Dim myDrProps As sDrawProperties
      Dim myTextProps As sTextProperties
      Dim Ln As cLine2D
      Dim myTxt As String
      Dim myDimLine As cDimLine2D
      Dim myAngle As Double
      Dim myArc As cCircularArc
      Dim StartAngle As Double
      Dim EndLine As cLine2D
      Dim TempLine As cLine2D
      Dim Pt As sPoint2D
      Dim DimTextNo As String

      myPoints = DevicePointsFromPoints2D(myMouseTrack.Points)
      myLim = myPoints.GetUpperBound(0)
      myPen.DashStyle = DashStyle.Solid

      If isAddPoint Then
         myLim = myLim + 1
         ReDim Preserve myPoints(myLim)
         myPoints(myLim).X = ProjectedToDeviceX(myCurrMouse.Move.X)
         myPoints(myLim).Y = ProjectedToDeviceY(myCurrMouse.Move.Y)
      End If
      If myLim > 0 Then
         mySegLen = DeviceToProjectedW(10)
         myDrProps = New sDrawProperties(Color.Black, 1, Color.DarkGray, False, True)
         myTextProps = New sTextProperties(Color.Blue, "Arial", 0)

         If myLim = 1 Then
            Ln = New cLine2D(ProjectedPointFromDevicePoint(myPoints(0)), ProjectedPointFromDevicePoint(myPoints(1)))
            myTxt = xApp.FormatValue(Ln.Length * myDimScale, eDataTypes.Length)
            myDimLine = New cDimLine2D(myTxt, Ln.Pt1, Ln.Pt2, Ln.Pt1)
            myDimLine.DrawProps = myDrProps
            myDimLine.TextProps = myTextProps
            myDimLine.Draw2D(inPaper, Me)
         Else ''more than 2 points
            Ln = New cLine2D(ProjectedPointFromDevicePoint(myPoints(0)), ProjectedPointFromDevicePoint(myPoints(1)))  ''ln
            TempLine = New cLine2D(Ln.Pt1, Ln.Pt2)
            Pt = ProjectedPointFromDevicePoint(myPoints(2))

            TempLine.AlignFromLineToOrigin(Ln)
            ' After Pt.AlignFromLineToOrigin(Ln), the angle of the segment from the origin to Pt
            ' is taken as myAngle for the arc.
            Pt.AlignFromLineToOrigin(Ln)
            StartAngle = Ln.AngleDeg
            EndLine = New cLine2D(0, 0, Pt.X, Pt.Y)
            myAngle = EndLine.AngleDeg
            ' The arc is built from the first point, the first segment's length, the first
            ' segment's angle and myAngle.
            myArc = New cCircularArc(Ln.Pt1, Ln.Length, StartAngle, myAngle)
            myArc.Drawprops = myDrProps
            myArc.Draw2D(inPaper, Me)
            DimTextNo = xApp.FormatValue(Ln.Length * myDimScale, eDataTypes.Length)
            myDimLine = New cDimLine2D(DimTextNo, Ln.Pt1, Ln.Pt2, Ln.Pt1)
            myDimLine.DrawProps = myDrProps
            myDimLine.TextProps = myTextProps
            myDimLine.Draw2D(inPaper, Me)

         End If
      End If

   End Sub

   ''' <summary>
   ''' Dimension-line preview: with two vertices the dimension sits on the measured line, and a
   ''' third vertex sets the offset point passed to cDimLine2D.
   ''' </summary>
   Private Sub DrawDimLine3PointbyMouse(ByVal inPaper As Graphics, Optional ByVal isAddPoint As Boolean = True)
      Dim myPoints() As PointF
      Dim myLim As Integer
      Dim mySegLen As Double
      Dim myDrProps As sDrawProperties
      Dim myTextProps As sTextProperties
      Dim Pt1 As sPoint2D
      Dim Pt2 As sPoint2D
      Dim Ln As cLine2D
      Dim myTxt As String
      Dim myDimLine As cDimLine2D
      Dim myAngle As Double

      myPoints = DevicePointsFromPoints2D(myMouseTrack.Points)
      myLim = myPoints.GetUpperBound(0)
      myPen.DashStyle = DashStyle.Solid

      If isAddPoint Then
         myLim = myLim + 1
         ReDim Preserve myPoints(myLim)
         myPoints(myLim).X = ProjectedToDeviceX(myCurrMouse.Move.X)
         myPoints(myLim).Y = ProjectedToDeviceY(myCurrMouse.Move.Y)

      End If
      If myLim > 0 Then
         mySegLen = DeviceToProjectedW(10)
         myDrProps = New sDrawProperties(Color.Black, 1, Color.LightCyan, False, True)
         myTextProps = New sTextProperties(Color.Blue, "Arial", 0)

         ' The third argument repeats Pt1 because no offset vertex exists yet.
         If myLim = 1 Then
            Ln = New cLine2D(ProjectedPointFromDevicePoint(myPoints(0)), ProjectedPointFromDevicePoint(myPoints(1)))
            myTxt = xApp.FormatValue(Ln.Length * myDimScale, eDataTypes.Length)
            myDimLine = New cDimLine2D(myTxt, Ln.Pt1, Ln.Pt2, Ln.Pt1)
            myDimLine.DrawProps = myDrProps
            myDimLine.TextProps = myTextProps
            myDimLine.Draw2D(inPaper, Me)
         Else ''more than 2 points
            Ln = New cLine2D(ProjectedPointFromDevicePoint(myPoints(0)), ProjectedPointFromDevicePoint(myPoints(1)))  ''ln
            Pt2 = ProjectedPointFromDevicePoint(myPoints(2))
            Pt1 = Ln.Pt1
            myAngle = Ln.AngleDeg
            ' Pt2 is shifted so Pt1 is the origin, rotated by the line angle, its X zeroed, then
            ' rotated and shifted back. The dimension text is still the length of the first two
            ' points.
            Pt2.Move(-Pt1.X, -Pt1.Y) 'vector move pt2 to  to zero
            Pt2.Rotate(myAngle)   'vector rotate to align with line1
            Pt2.X = 0   'remove x vector really keep only angle
            Pt2.Rotate(-myAngle)  'bring back
            Pt2.Move(Pt1.X, Pt1.Y)  'bring back

            myTxt = xApp.FormatValue(Ln.Length * myDimScale, eDataTypes.Length)
            myDimLine = New cDimLine2D(myTxt, Ln.Pt1, Ln.Pt2, Pt2)
            myDimLine.DrawProps = myDrProps
            myDimLine.TextProps = myTextProps
            myDimLine.Draw2D(inPaper, Me)
         End If
      End If

   End Sub


   ''' <summary>
   ''' Sizes myMouseDrawObj from the last two clicked points unless the object ends on one click.
   ''' Nothing happens without an object or with fewer than two points.
   ''' </summary>
   Private Sub DrawObjectbyMouse2Points()
      Dim Pt1X As Double
      Dim Pt2X As Double
      Dim Pt1Y As Double
      Dim Pt2Y As Double
      Dim myCount As Integer

      If Not myMouseDrawObj Is Nothing Then
         myCount = myMouseTrack.Count()
         If myCount >= 2 Then
            ' myMouseTrack is indexed from 1, so Count - 1 and Count are the last two clicked
            ' points.
            Pt1X = myMouseTrack(myCount - 1).X
            Pt2X = myMouseTrack(myCount).X
            Pt1Y = myMouseTrack(myCount - 1).Y
            Pt2Y = myMouseTrack(myCount).Y
            If myObjDrawEnd = GrDrawEndModes.OneClick Then
            Else
               myMouseDrawObj.SizeByRefLine(Pt1X, Pt1Y, Pt2X, Pt2Y, True)
            End If
            ' These pen settings persist on the shared myPen for later previews that do not reset
            ' them.
            myPen.Color = Color.DarkGray
            myPen.DashStyle = DashStyle.Dash
            Dim myX1 As Single = ProjectedToDeviceX(Pt1X)
            Dim myY1 As Single = ProjectedToDeviceY(Pt1Y)
            Dim myX2 As Single = ProjectedToDeviceX(Pt2X)
            Dim myY2 As Single = ProjectedToDeviceY(Pt2Y)
         End If
      End If

   End Sub

End Class
End Namespace
