Option Compare Text
Option Explicit On
Option Strict On
Option Infer Off

Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.LorvoLix.Common.Utils
Imports ZENLELIX.ZENLELIXCommon

Namespace Gr2D

Partial Public Class cGraphicViewerGDI

  ''' <summary>
  ''' Previews a two-point object by taking the last two mouse-track vertices as a reference line,
  ''' resizing the object to it, and drawing it only when it is both visible and alive.
  ''' </summary>
  Private Sub DrawObjectbyMouse2Points(ByVal inPaper As Graphics)
    Dim x1, y1, x2, y2 As Double
    Dim n As Integer
    Dim px1, py1, px2, py2 As Single
    Dim p As sPoint2D
    Dim ca As Color
    ' checks for existence of object to draw
    If myMouseDrawObj IsNot Nothing Then
      ' gets the last two vertices of the mouse track
      n = myMouseTrack.Count
      ' With fewer than two tracked points nothing is drawn. The track is indexed up to Count, so
      ' with three points the line runs from vertex 2 to vertex 3.
      If n >= 2 Then
        p = myMouseTrack(n - 1) : x1 = p.X
        p = myMouseTrack(n) : x2 = p.X
        p = myMouseTrack(n - 1) : y1 = p.Y
        p = myMouseTrack(n) : y2 = p.Y
        ' In OneClick mode the object keeps its current size and is only redrawn.
        If myObjDrawEnd = GrDrawEndModes.OneClick Then
          ' do nothing
        Else
          myMouseDrawObj.SizeByRefLine(x1, y1, x2, y2, True)
        End If
        If myMouseDrawObj.Visible And myMouseDrawObj.Alive Then
          myMouseDrawObj.Draw2D(inPaper, Me)
        End If
        myPen.Color = Color.DarkGray : myPen.DashStyle = Drawing2D.DashStyle.Dash
        px1 = ProjectedToDeviceX(x1) : py1 = ProjectedToDeviceY(y1)
        px2 = ProjectedToDeviceX(x2) : py2 = ProjectedToDeviceY(y2)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Erases the previous preview with RefreshDisplay before redrawing, so the object is resized
  ''' from the track and painted onto myPaper over a fresh display.
  ''' </summary>
  Private Sub DrawObjectbyMouseNPoints(Optional ByVal inRemoveLastPoint As Boolean = False)
    Dim lud As Integer
    If myMouseDrawObj IsNot Nothing Then
      ' erase this line
      RefreshDisplay()
      If inRemoveLastPoint Then
        ' removes point at which mouse was last pressed
        lud = myMouseTrack.Points.GetUpperBound(0)
        ' Trims only when the upper bound exceeds 1, so at least elements 0 and 1 remain; an upper
        ' bound of 4 becomes 3, dropping the last pressed point.
        If lud > 1 Then ReDim Preserve myMouseTrack.Points(lud - 1)
      End If
      myMouseDrawObj.SizeByMousePoints(myMouseTrack)
      myMouseDrawObj.Draw2D(myPaper, Me)
    End If
  End Sub

  ''' <summary>
  ''' Unlike the optional-argument overload, this one neither refreshes nor trims, so the caller
  ''' decides what is erased first.
  ''' </summary>
  Private Sub DrawObjectbyMouseNPoints(ByVal inPaper As Graphics)
    If myMouseDrawObj IsNot Nothing Then
      myMouseDrawObj.SizeByMousePoints(myMouseTrack)
      myMouseDrawObj.Draw2D(inPaper, Me)
    End If
  End Sub

  ''' <summary>
  ''' Same as the previous overload but sizes the object from a caller-supplied track rather than
  ''' myMouseTrack.
  ''' </summary>
  Private Sub DrawObjectbyMouseNPoints(ByVal inPaper As Graphics, ByVal inTrack As sPath2D)
    If myMouseDrawObj IsNot Nothing Then
      myMouseDrawObj.SizeByMousePoints(inTrack)
      myMouseDrawObj.Draw2D(inPaper, Me)
    End If
  End Sub

  ''' <summary>
  ''' Fits the image inside the bounds without distortion: its physical size in inches (pixels
  ''' divided by DPI) is scaled by the smaller of the two box-to-image ratios, then centred. A
  ''' 960x480 image at 96 DPI is 10x5 in; in a 400x300 box the scale is min(40, 60) = 40, giving
  ''' 400x200 drawn 50 px down from the top.
  ''' </summary>
  Public Function DrawImageFitBounds(ByVal inG As Graphics, ByVal inImg As Image, ByVal inBound As sBounds2D) As FunctionResponse
    If inImg Is Nothing Then Exit Function
    Dim drawRec As Rectangle
    Dim OutScale As SizeF
    Dim Scale As Single
    ' Get Sizes and Locations of page and picture
    Dim Xr1 As Single = ProjectedToDeviceX(inBound.MinX)
    Dim Yr1 As Single = ProjectedToDeviceY(inBound.MinY)
    Dim Xr2 As Single = ProjectedToDeviceX(inBound.MaxX)
    Dim Yr2 As Single = ProjectedToDeviceY(inBound.MaxY)
    Dim drawWidth As Single = Xr2 - Xr1
    Dim drawHeight As Single = Yr1 - Yr2

    drawRec = New Rectangle(CInt(Xr1), CInt(Yr2), CInt(drawWidth), CInt(drawHeight))
    OutScale = New SizeF(inImg.Width / inImg.HorizontalResolution, inImg.Height / inImg.VerticalResolution)
    Scale = Math.Min(drawRec.Width / OutScale.Width, drawRec.Height / OutScale.Height)
    OutScale.Width = OutScale.Width * Scale
    OutScale.Height = OutScale.Height * Scale

    ' image is centered and scaled to cover whole rec
    inG.DrawImage(inImg, Xr1 + (drawRec.Width - OutScale.Width) / 2.0!, _
                  Yr2 + (drawRec.Height - OutScale.Height) / 2.0!, _
                  OutScale.Width, OutScale.Height)

  End Function

  ''' <summary>
  ''' Same aspect-preserving fit as DrawImageFitBounds, but against myBasicBounds, with the centred
  ''' image shifted by the PanX/PanY offsets from the draw options.
  ''' </summary>
  Private Function DrawImageFitCenter(ByVal inG As Graphics, ByVal inImg As Image, ByVal inImagOpts As sImageDrawOpts) As FunctionResponse
    If inImg Is Nothing Then Exit Function
    Dim drawRec As Rectangle
    Dim OutScale As SizeF
    Dim Scale As Single

    ' Get Sizes and Locations of page and picture
    Dim Xr1 As Single = ProjectedToDeviceX(myBasicBounds.MinX)
    Dim Yr1 As Single = ProjectedToDeviceY(myBasicBounds.MinY)
    Dim Xr2 As Single = ProjectedToDeviceX(myBasicBounds.MaxX)
    Dim Yr2 As Single = ProjectedToDeviceY(myBasicBounds.MaxY)
    Dim drawWidth As Single = Xr2 - Xr1
    Dim drawHeight As Single = Yr1 - Yr2

    drawRec = New Rectangle(CInt(Xr1), CInt(Yr2), CInt(drawWidth), CInt(drawHeight))
    OutScale = New SizeF(inImg.Width / inImg.HorizontalResolution, inImg.Height / inImg.VerticalResolution)
    Scale = Math.Min(drawRec.Width / OutScale.Width, drawRec.Height / OutScale.Height)
    OutScale.Width = OutScale.Width * Scale
    OutScale.Height = OutScale.Height * Scale

    ' image is centered and scaled to cover whole rec
    Dim ix As Single = drawRec.X + inImagOpts.PanX
    Dim iy As Single = drawRec.Y + inImagOpts.PanY
    inG.DrawImage(inImg, ix + (drawRec.Width - OutScale.Width) / 2.0!, _
                  iy + (drawRec.Height - OutScale.Height) / 2.0!, _
                  OutScale.Width, OutScale.Height)

  End Function

  ''' <summary>
  ''' Draws a snap marker centred on the projected point. The transform is replaced by a
  ''' translate-then-rotate matrix, so the symbol is drawn in device pixels around the origin. The
  ''' angle is negated for the downward device Y axis.
  ''' </summary>
  Private Sub DrawSnapPointSymbol(ByVal inPaper As Graphics, ByVal inSymbolType As eSnapSymbols, _
                                ByVal inX0 As Double, ByVal inY0 As Double, ByVal inSize As Double, ByVal inAngle As Double, _
                                ByVal inDp As sDrawProperties)
    Dim d As Single, d1 As Single, d2 As Single, d4 As Single
    Dim x As Single = ProjectedToDeviceX(inX0)
    Dim y As Single = ProjectedToDeviceY(inY0)
    Dim m As Drawing2D.Matrix = New System.Drawing.Drawing2D.Matrix()
    m.Translate(x, y)
    m.Rotate(CSng(-inAngle))
    ' This overwrites any transform already on inPaper, and ResetTransform below leaves the
    ' identity, so callers must not rely on a transform set before the call.
    inPaper.Transform = m
    ' These settings stay on the shared myPen after the call, so later users of myPen see this
    ' colour, width and dash style.
    myPen.Color = inDp.LineColor
    myPen.Width = CSng(inDp.LineWidth)
    myPen.DashStyle = inDp.LineStyle
    Select Case inSymbolType
      ' A plus sign with half-arm inSize/2; a size of 10 gives arms from -5 to 5 px.
      Case eSnapSymbols._Point, eSnapSymbols.CrossHair
        d = CSng(inSize / 2)
        inPaper.DrawLine(myPen, -d, 0, d, 0)
        inPaper.DrawLine(myPen, 0, -d, 0, d)
      ' A triangle with its base below the point (device +Y) and its apex at (0, -d1) above it.
      Case eSnapSymbols.Against
        d1 = CSng(inSize / 2)
        inPaper.DrawLine(myPen, -d1, d1, d1, d1)
        inPaper.DrawLine(myPen, d1, d1, 0, -d1)
        inPaper.DrawLine(myPen, 0, -d1, -d1, d1)
      ' Two horizontal bars at y = ±d2/2; a size of 10 gives bars at ±2.5 px spanning x from -5 to
      ' 5.
      Case eSnapSymbols.Barrier
        d2 = CSng(inSize / 2)
        inPaper.DrawLine(myPen, -d2, -d2 / 2, d2, -d2 / 2)
        inPaper.DrawLine(myPen, -d2, +d2 / 2, d2, +d2 / 2)
      Case eSnapSymbols._Square
        d4 = CSng(inSize / 2)
        inPaper.DrawLine(myPen, -d4, -d4, d4, -d4)
        inPaper.DrawLine(myPen, d4, -d4, d4, d4)
        inPaper.DrawLine(myPen, d4, d4, -d4, d4)
        inPaper.DrawLine(myPen, -d4, d4, -d4, -d4)
      ' Uses a quarter-size unit: two verticals at x = ±2*d4 joined by crossing diagonals. A size
      ' of 8 gives d4 = 2, so verticals at x = ±4 span y from -2 to 2. Symbol types not listed
      ' draw nothing, but the transform is still reset.
      Case eSnapSymbols._Span
        d4 = CSng(inSize / 4)
        inPaper.DrawLine(myPen, -2 * d4, -d4, -2 * d4, d4)
        inPaper.DrawLine(myPen, -2 * d4, -d4, 2 * d4, d4)
        inPaper.DrawLine(myPen, 2 * d4, -d4, -2 * d4, d4)
        inPaper.DrawLine(myPen, 2 * d4, -d4, 2 * d4, d4)
    End Select
    inPaper.ResetTransform()
    m.Dispose()
  End Sub

  ''' <summary>
  ''' Labels a snap point in the same rotated frame as DrawSnapPointSymbol, placing the text up and
  ''' to the right of the point.
  ''' </summary>
  Private Sub DrawSnapPointText(ByVal inPaper As Graphics, ByVal inSymbolType As eSnapSymbols, _
                                ByVal inText As String, ByVal inX0 As Double, ByVal inY0 As Double, ByVal inAngle As Double, ByVal inTP As sTextProperties)

    Dim m As Drawing2D.Matrix = New Drawing2D.Matrix
    Dim x As Single = ProjectedToDeviceX(inX0)
    Dim y As Single = ProjectedToDeviceY(inY0)

    m.Translate(x, y)
    m.Rotate(CSng(-inAngle))
    inPaper.Transform = m

    Dim pn As Pen = inTP.GetPen
    Dim br As Brush = inTP.GetBrush

    Dim f As Font = inTP.GetFont
    Dim s As SizeF = inPaper.MeasureString(inText & "X", f)
    ' DrawString treats this point as the text's top-left corner; a measured height of 15 gives
    ' (5, -18), so the text ends 3 px above the point and starts 5 px to its right.
    Dim st As PointF = New PointF(5, -s.Height - 3)
    inPaper.DrawString(inText, f, br, st)
    inPaper.ResetTransform()
    pn.Dispose() : br.Dispose() : f.Dispose()
    m.Dispose()
  End Sub

  ''' <summary>
  ''' Draws the line lengthened at both ends by inExtendSize device pixels, converted to a projected
  ''' width; zero-length lines are skipped.
  ''' </summary>
  Private Sub DrawSnapParallelLine(ByVal inPaper As Graphics, ByVal inLine As cLine2D, _
                                    ByVal inExtendSize As Double, ByVal inSymbSize As Double, ByVal inDp As sDrawProperties)
    If inLine.Length > 0 Then
      Dim extn As Double = DeviceToProjectedW(CSng(inExtendSize))
      Dim ln As cLine2D = inLine.Duplicate
      ln.ExpandShrink(extn, extn, False)
      ln.DrawProps = inDp
      ln.Draw2D(inPaper, Me)
    End If
  End Sub

  ''' <summary>
  ''' Like DrawSnapParallelLine, and it also adds an angle symbol sized by the app's current arrow
  ''' size.
  ''' </summary>
  Private Sub DrawSnapAngleLine(ByVal inPaper As Graphics, ByVal inLine As cLine2D, _
                                    ByVal inExtendSize As Double, ByVal inSymbSize As Double, ByVal inDp As sDrawProperties)
    If inLine.Length > 0 Then
      Dim extn As Double = DeviceToProjectedW(CSng(inExtendSize))
      Dim ln As cLine2D = inLine.Duplicate
      ln.ExpandShrink(extn, extn, False)
      ln.DrawProps = inDp
      ln.Draw2D(inPaper, Me)
      ' The angle symbol is measured on the original inLine, not on the extended copy.
      DrawLineAngleSymbol(inPaper, inLine, xApp.App.CurrentArrowSizeInInch, myDrawnObjTextDP, myDrawnObjTextTP)
    End If
  End Sub

  ''' <summary>
  ''' Builds a dimension line labelled with the formatted length. It is first laid along the X axis
  ''' from the origin, then rotated by the negated line angle and moved to inLine.Pt1. A length of
  ''' 2.5 with myDimScale 2 formats the value 5 followed by " in".
  ''' </summary>
  Private Sub DrawDimensionLine(ByVal inPaper As Graphics, ByVal inLine As cLine2D, _
                                    ByVal inExtendSize As Double, ByVal inSymbSize As Double, ByVal inDp As sDrawProperties, ByVal inTp As sTextProperties)
    If inLine.Length > 0 Then
      ' The extension uses a device height converted to projected units, not the width conversion
      ' the snap lines use.
      Dim extn As Double = DeviceToProjectedH(CSng(inExtendSize))
      Dim dlnlen As Double = inLine.Length
      Dim dlnangl As Double = inLine.AngleDeg
      Dim dlntext As String = xApp.FormatValue(dlnlen * myDimScale, eDataTypes.Length) & " in"
      Dim dln As cDimLine2D = New cDimLine2D(dlntext, 0, 0, dlnlen, 0, extn)
      dln.Rotate(-dlnangl)
      dln.Move(inLine.Pt1.X, inLine.Pt1.Y)
      dln.DrawProps = inDp
      dln.TextProps = inTp
      dln.Arrow1.HeadType = eArrowHeadTypes.Simple
      dln.Arrow2.HeadType = eArrowHeadTypes.Simple
      dln.Draw2D(inPaper, Me)
    End If
  End Sub

  ''' <summary>
  ''' Only Return reacts: it records the sending box as focused and processes its entry. Other keys
  ''' are ignored.
  ''' </summary>
  Private Sub DrawTextBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
                  Handles myTBX1Y1.KeyUp, myTBX2Y2.KeyUp, myTBDxDy.KeyUp, myTBLenth.KeyUp, myTBAngle.KeyUp
    Select Case e.KeyCode
      Case Keys.Return
        myFocusTB = CType(sender, System.Windows.Forms.TextBox)
        ProcessDrawTextboxEnter()
      Case Else
    End Select
  End Sub

  Private Sub DrawTextBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
                  Handles myTBX1Y1.Click, myTBX2Y2.Click, myTBDxDy.Click, myTBLenth.Click, myTBAngle.Click
    myFocusTB = CType(sender, System.Windows.Forms.TextBox)
  End Sub

  ''' <summary>
  ''' Selecting all the text on entry lets typing replace the whole value at once.
  ''' </summary>
  Private Sub DrawTextBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) _
                  Handles myTBX1Y1.Enter, myTBX2Y2.Enter, myTBDxDy.Enter, myTBLenth.Enter, myTBAngle.Enter
    myFocusTB = CType(sender, System.Windows.Forms.TextBox)
    myFocusTB.SelectionStart = 0 : myFocusTB.SelectAll()
    myFocusTB.Refresh()
  End Sub

  ''' <summary>
  ''' Draws an "Obj-n" caption at each selected object's projected lower-left corner (MinX, MinY),
  ''' numbering from 1 though the collection index starts at 0. An empty selection gives an upper
  ''' limit of -1, so the loop does not run.
  ''' </summary>
  Private Function AddCaptionsToSelection(ByVal inSel As cGraphicObjects) As FunctionResponse

    Dim nobjs As Integer = inSel.Count - 1

    For i As Integer = 0 To nobjs
      ' An exception on one object is swallowed, so the remaining objects are still captioned.
      Try
        Dim go As cGraphicObject = inSel(i)
        Dim b As sBounds2D = go.ProjectedBounds
        Dim p As sPoint2D = New sPoint2D(b.MinX, b.MinY)
        Dim s As String = "Obj-" & (i + 1).ToString
        ' The caption is only drawn onto myPaper here; this method does not store it anywhere.
        Dim t As New cTextBox(s, p, 0.0#, False)
        With t
          .TextProps.Size = 8
          .TextProps.Color = Color.Black
          .TextProps.VAlign = VerAlignTypes.Top
          .TextProps.HAlign = HorAlignTypes.Left
          .Draw2D(myPaper, Me)
        End With
      Catch ex As Exception
      End Try
    Next i

  End Function

  ''' <summary>
  ''' Maps each end as OffsetX + x*ScaleX and Height - (OffsetY + y*ScaleY), flipping Y. With
  ''' OffsetX 10, ScaleX 2 and x 5, devx is 20; with Height 300, OffsetY 10, ScaleY 2 and y 5, devy
  ''' is 300 - 20 = 280.
  ''' </summary>
  Public Sub DrawLine(ByVal inPaper As Graphics, ByVal inProps As sDrawProperties, _
          ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double)
    If inProps.Visible Then
      Dim p As Pen = inProps.GetPen()
      Dim devx1 As Double = myCurrWin.OffsetX + inX1 * myCurrWin.ScaleX
      Dim devx2 As Double = myCurrWin.OffsetX + inX2 * myCurrWin.ScaleX
      Dim devy1 As Double = myCurrWin.Height - (myCurrWin.OffsetY + inY1 * myCurrWin.ScaleY)
      Dim devy2 As Double = myCurrWin.Height - (myCurrWin.OffsetY + inY2 * myCurrWin.ScaleY)
      inPaper.DrawLine(p, CSng(devx1), CSng(devy1), CSng(devx2), CSng(devy2))
      p.Dispose()
    End If
  End Sub

  ''' <summary>
  ''' Uses the line's own draw properties.
  ''' </summary>
  Public Sub DrawLine(ByVal inPaper As Graphics, ByVal inLine As cLine2D)
    With inLine
      DrawLine(inPaper, .DrawProps, .Pt1.X, .Pt1.Y, .Pt2.X, .Pt2.Y)
    End With
  End Sub

  ''' <summary>
  ''' Draws the rectangle as a four-corner polygon through ProjectedToDevice. It is filled before it
  ''' is outlined so the outline stays on top. With both flags off, nothing is drawn.
  ''' </summary>
  Public Sub DrawRectangle(ByVal inPaper As Graphics, ByVal inProps As sDrawProperties, _
          ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double)
    Dim ra(3) As PointF
    Dim b As Brush
    Dim p As Pen
    If inProps.Visible Then
      With Me
        ra(0) = .ProjectedToDevice(inX1, inY1)
        ra(1) = .ProjectedToDevice(inX2, inY1)
        ra(2) = .ProjectedToDevice(inX2, inY2)
        ra(3) = .ProjectedToDevice(inX1, inY2)
      End With
      If inProps.Filled Then b = inProps.GetBrush() : inPaper.FillPolygon(b, ra) : b.Dispose()
      If inProps.Outlined Then p = inProps.GetPen() : inPaper.DrawPolygon(p, ra) : p.Dispose()
    End If
  End Sub

  ''' <summary>
  ''' The rectangle supplies only coordinates; the drawing properties come from inProps.
  ''' </summary>
  Public Sub DrawRectangle(ByVal inPaper As Graphics, ByVal inRect As cRectangle2D, ByVal inProps As sDrawProperties)
    With inRect
      DrawRectangle(inPaper, inProps, .X1, .Y1, .GetX2, .GetY2)
    End With
  End Sub

  ''' <summary>
  ''' Draws an open curve through the polyline's points, outline only. Points is read from index 1
  ''' up to Count into a 0-based device array.
  ''' </summary>
  Public Sub DrawCurve(ByVal inPaper As Graphics, ByVal inPL As cPolyLine2D, ByVal inCurveType As CurveTypes)
    Dim i As Integer
    Dim pc As Integer = inPL.Points.Count
    If pc < 2 Then Exit Sub
    Dim pa() As PointF
    Dim p As Pen
    If inPL.DrawProps.Visible Then
      With inPL
        ReDim pa(pc - 1)
        For i = 1 To pc
          pa(i - 1) = ProjectedToDevice(.Points(i))
        Next i
        If inPL.DrawProps.Outlined Then
          p = inPL.DrawProps.GetPen
          Select Case inCurveType
            ' A Bezier needs exactly four points; any other count draws nothing. All other curve
            ' types fall through to GDI+'s cardinal spline through every point.
            Case CurveTypes.Bezier4Pt
              If pc = 4 Then inPaper.DrawBezier(p, pa(0), pa(1), pa(2), pa(3))
            Case Else
              inPaper.DrawCurve(p, pa)
          End Select
          p.Dispose()
        End If
      End With
    End If
  End Sub

  ''' <summary>
  ''' Draws a smoothed closed shape through the polygon's points and needs at least three. Like
  ''' DrawRectangle, it fills before outlining.
  ''' </summary>
  Public Sub DrawClosedCurve(ByVal inPaper As Graphics, ByVal inPg As cPolygon2D)
    Dim i As Integer
    Dim pc As Integer = inPg.Points.Count
    If pc < 3 Then Exit Sub
    Dim pa() As PointF
    Dim b As Brush
    Dim p As Pen
    If inPg.DrawProps.Visible Then
      With inPg
        ReDim pa(pc - 1)
        For i = 1 To pc
          pa(i - 1) = ProjectedToDevice(.Points(i))
        Next i
        If inPg.DrawProps.Filled Then
          b = inPg.DrawProps.GetBrush
          inPaper.FillClosedCurve(b, pa)
          b.Dispose()
        End If
        If inPg.DrawProps.Outlined Then
          p = inPg.DrawProps.GetPen
          inPaper.DrawClosedCurve(p, pa)
          p.Dispose()
        End If
      End With
    End If
  End Sub

  ''' <summary>
  ''' Draws text along a line in device pixels under a translate-and-rotate transform. Alignment is
  ''' measured along the line and the vertical offset across it. Empty text draws nothing.
  ''' </summary>
  Public Sub DrawTextAlongLine(ByVal inPaper As Graphics, ByVal inText As String, ByVal inTProps As sTextProperties, ByVal inLine As cLine2D)
    If inText <> "" Then
      Dim b As Brush
      Dim p As Pen, f As Font, s As SizeF, dln As cLine2D
      Dim lineX0, lineY0, lineAng, lineLen, curAng, x, y, textHt, avgcw, textWd, descOfs As Double
      f = inTProps.GetFont() : s = inPaper.MeasureString(inText, f)
      textWd = s.Width : textHt = CDbl(s.Height)
      ' reverses line direction if it will read backwards
      dln = inLine.Duplicate : lineAng = dln.AngleDeg() : curAng = Int(lineAng)
      ' Int floors the angle, then the copy is reversed if the text would read upside down. At
      ' 200° it is reversed, so it runs at 20°; at 100° or -30° it is not.
      If (curAng >= 120 And curAng <= 330) OrElse (curAng >= -250 And curAng <= -60) Then dln.Reverse()
      ' get information from revised line and need average character width near baseline
      lineAng = dln.AngleDeg : dln = DeviceLineFromLine2D(dln)
      s = inPaper.MeasureString("X", f) : avgcw = s.Width : descOfs = 0.25 * s.Height
      lineX0 = dln.Pt1.X : lineY0 = dln.Pt1.Y : lineLen = dln.Length
      ' Offsets are along the line: for a 200 px line and 60 px of text, Center gives 70, Right
      ' 140, Outside -60 (ending at the start point) and After 200. Unlisted alignments leave 0.
      Select Case inTProps.HAlign
        Case HorAlignTypes.Center, HorAlignTypes.Fill
          x = (lineLen - textWd) / 2
        Case HorAlignTypes.Left
          x = 0
        Case HorAlignTypes.Right
          x = lineLen - textWd
        Case HorAlignTypes.Outside
          x = -textWd
        Case HorAlignTypes.After
          x = lineLen
      End Select
      ' Because DrawString places the top of the text box at y, -0.5*height centres the text on
      ' the line, 0 hangs it below, and -height sets it fully above.
      Select Case inTProps.VAlign
        Case VerAlignTypes.Top, VerAlignTypes.Center
          y = -0.5 * textHt
        Case VerAlignTypes.Baseline, VerAlignTypes.Bottom
          y = 0.0
        Case VerAlignTypes.Outside, VerAlignTypes.Over
          y = -textHt
      End Select

      ' Negated because device Y points down, so a counter-clockwise projected angle needs a
      ' clockwise GDI+ rotation.
      lineAng = -lineAng
      Dim m As Drawing2D.Matrix = New Drawing2D.Matrix
      m.Translate(CSng(lineX0), CSng(lineY0))
      m.Rotate(CSng(lineAng))
      ' Saving and restoring the state, with MultiplyTransform composing onto the current
      ' transform, keeps any transform the caller had set.
      Dim iPaperState As System.Drawing.Drawing2D.GraphicsState = inPaper.Save()
      inPaper.MultiplyTransform(m)
      p = inTProps.GetPen() : b = inTProps.GetBrush()
      Dim tp As PointF = New PointF(CSng(x), CSng(y))
      inPaper.DrawString(inText, f, b, tp)
      inPaper.Restore(iPaperState)
      p.Dispose() : b.Dispose() : f.Dispose()
    End If
  End Sub

  Public Sub DrawTextAtPoint(ByVal inPaper As Graphics, ByVal inText As String, ByVal inTProps As sTextProperties, ByVal inPt As sPoint2D)
    If inText <> "" Then
      Dim b As Brush, f As Font, s As SizeF, dp As PointF, sp As PointF
      f = inTProps.GetFont() : b = inTProps.GetBrush()
      s = inPaper.MeasureString(inText, f)
      dp = DevicePointFromPoint2D(inPt)
      ' The text properties turn the anchor point and the measured size into the top-left corner
      ' where the string starts.
      sp = inTProps.GetTextStartPoint(dp, s)
      inPaper.DrawString(inText, f, b, sp)
      b.Dispose() : f.Dispose()
    End If
  End Sub

  ''' <summary>
  ''' Same as the plain overload, but it can first paint a rectangle matching the measured text box
  ''' behind the text, filled and then outlined.
  ''' </summary>
  Public Sub DrawTextAtPoint(ByVal inPaper As Graphics, ByVal inText As String, ByVal inTProps As sTextProperties, ByVal inPt As sPoint2D, ByVal inDrawRect As Boolean, ByVal inDP As sDrawProperties)
    If inText <> "" Then
      Dim b As Brush, f As Font, s As SizeF, dp As PointF, sp As PointF
      Dim r As Rectangle
      Dim rb As Brush, rp As Pen
      f = inTProps.GetFont() : b = inTProps.GetBrush()
      s = inPaper.MeasureString(inText, f)
      dp = DevicePointFromPoint2D(inPt)
      sp = inTProps.GetTextStartPoint(dp, s)
      If inDrawRect Then
        r = New Rectangle(CInt(sp.X), CInt(sp.Y), CInt(s.Width), CInt(s.Height))
        If inDP.Filled Then rb = inDP.GetBrush : inPaper.FillRectangle(rb, r) : rb.Dispose()
        If inDP.Outlined Then rp = inDP.GetPen : inPaper.DrawRectangle(rp, r) : rp.Dispose()
      End If
      inPaper.DrawString(inText, f, b, sp)
      b.Dispose() : f.Dispose()
    End If
  End Sub

  ''' <summary>
  ''' The point's diameter is in projected units and scaled to pixels by ScaleX; a zero diameter
  ''' draws nothing. Dia 0.5 at ScaleX 20 gives a 10 px circle whose box starts 5 px left of and
  ''' above the centre.
  ''' </summary>
  Public Sub DrawPoint(ByVal inPaper As Graphics, ByVal inPt As sPoint2D)
    Dim dia As Double = inPt.Dia * myCurrWin.ScaleX ' view-size circles
    If dia <> 0 Then
      Dim dp As PointF = DevicePointFromPoint2D(inPt)
      dp.X = CSng(dp.X - dia / 2) : dp.Y = CSng(dp.Y - dia / 2)
      If inPt.DrawProps.Filled Then
        Dim br As Brush = inPt.DrawProps.GetBrush
        inPaper.FillEllipse(br, dp.X, dp.Y, CSng(dia), CSng(dia)) : br.Dispose()
      End If
      If inPt.DrawProps.Outlined Then
        Dim p As Pen = inPt.DrawProps.GetPen
        inPaper.DrawEllipse(p, dp.X, dp.Y, CSng(dia), CSng(dia)) : p.Dispose()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Draws the shaft in device pixels, then the head at Pt2, using the segment's angle measured in
  ''' projected coordinates.
  ''' </summary>
  Public Sub DrawArrow(ByRef inPaper As Graphics, ByVal inPen As Pen, ByVal inBrush As Brush, ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D, ByVal inArrow As sArrowHead)
    Dim angd As Double
    Dim dp1 As PointF = ProjectedToDevice(inPt1)
    Dim dp2 As PointF = ProjectedToDevice(inPt2)
    angd = New cLine2D(inPt1, inPt2).AngleDeg
    inPaper.DrawLine(inPen, dp1, dp2)
    inArrow.Draw2D(inPaper, Me, inPt2, True, angd, inPen.Color, inPen, inBrush)
  End Sub

  ''' <summary>
  ''' Draws a two-segment arrow. If Pt2 lies on Pt3 it collapses to one segment, angled from Pt1 to
  ''' Pt2; otherwise the angle comes from the last segment. The head is placed at Pt3 in both cases.
  ''' </summary>
  Public Sub DrawArrow(ByRef inPaper As Graphics, ByVal inPen As Pen, ByVal inBrush As Brush, ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D, ByVal inPt3 As sPoint2D, ByVal inArrow As sArrowHead)
    Dim np As Integer
    Dim angd As Double
    Dim pa() As PointF
    If inPt2.CheckOnPoint(inPt3) Then
      np = 1 : ReDim pa(np)
      pa(0) = ProjectedToDevice(inPt1)
      pa(1) = ProjectedToDevice(inPt2)
      angd = New cLine2D(inPt1, inPt2).AngleDeg
    Else
      np = 2 : ReDim pa(np)
      pa(0) = ProjectedToDevice(inPt1)
      pa(1) = ProjectedToDevice(inPt2)
      pa(2) = ProjectedToDevice(inPt3)
      angd = New cLine2D(inPt2, inPt3).AngleDeg
    End If
    inPaper.DrawLines(inPen, pa)
    ' And binds tighter than Or, so the angle passes through unchanged when it is strictly between
    ' 175 and 185, or exactly 0 or 360. Otherwise it is negated: 178 stays 178, but 90 becomes
    ' -90.
    If angd > 180 - 5 And angd < 180 + 5 Or angd = 360 Or angd = 0 Then
      inArrow.Draw2D(inPaper, Me, inPt3, False, angd, inPen.Color, inPen, inBrush)
    Else
      inArrow.Draw2D(inPaper, Me, inPt3, False, -angd, inPen.Color, inPen, inBrush)
    End If
  End Sub

End Class

End Namespace
