Imports System.Drawing.Drawing2D
Imports System.Math
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D

''' <summary>
''' Provides a 2D graphical display based on GDI graphics.
''' </summary>
Partial Public Class cGraphicViewerGDI

#Region "Attributes"


#End Region

#Region "Viewer Variables"

#End Region

#Region "General Drawing Functions"

    ''' <summary>
    ''' Draws a line end marker of the given type at the given point.
    ''' </summary>
    Sub DrawLineMarker(ByRef inPaper As Graphics,
                                 ByRef inType As DimMarkerTypes,
                                 ByRef InPoint As sPoint2D,
                                 ByRef inWid As Double,
                                 ByRef inHt As Double,
                                 ByRef isLeftSide As Boolean,
                                 ByRef inAngle As Double,
                                 ByRef inColor As Color)

        Dim cnt As Int32, idx As Int32
        Dim mTemp As cLines2D
        Dim mPoints As cPoints2D
        Dim mColor As Color
        Dim M As Matrix
        Dim T As PointF
        Dim mType As DimMarkerTypes

        ' Both arrays use 1-based slots and slot 0 is never drawn. With cnt still 0, a type that
        ' sets no geometry (7, 8 or any other value) leaves one unused slot, and nothing is drawn.
        mTemp = New cLines2D(cnt)
        mPoints = New cPoints2D(cnt)

        ' FullAuto has no shape of its own and is drawn as a filled simple arrow. Only mType picks
        ' the shape; the ArrowTriangle test further down still reads inType.
        If inType = DimMarkerTypes.FullAuto Then
            mType = DimMarkerTypes.ArrowSimpleFilled
        Else
            mType = inType
        End If

        ' Shapes are built in local marker coordinates with the tip at the origin. Points left
        ' unassigned keep their default (0,0), so that tip is shared by both arrow strokes or is
        ' the middle polygon vertex.
        Select Case mType
            Case 0
                '----Backslash
                cnt = 1
                mTemp = New cLines2D(cnt)
                With mTemp.Lines(cnt)
                    .Pt1.Y = -0.5 * inHt
                    .Pt2.Y = 0.5 * inHt
                End With
            Case 1
                '----Slash
                cnt = 1
                mTemp = New cLines2D(cnt)
                With mTemp.Lines(cnt)
                    .Pt1.Y = -0.5 * inHt
                    .Pt2.Y = 0.5 * inWid
                End With
            Case 2
                '----Dot
                cnt = 1
                mTemp = New cLines2D(cnt)
                With mTemp.Lines(cnt)
                    If isLeftSide Then
                        .Pt1.Y = -0.5 * inHt
                        .Pt1.X = 0.5 * inWid
                        .Pt2.Y = 0.5 * inHt
                        .Pt2.X = -0.5 * inWid
                    Else
                        .Pt1.Y = -0.5 * inHt
                        .Pt1.X = -0.5 * inWid
                        .Pt2.Y = 0.5 * inHt
                        .Pt2.X = 0.5 * inWid
                    End If
                End With
            Case 3
                '----Dot Right
                cnt = 1
                mTemp = New cLines2D(cnt)
                With mTemp.Lines(cnt)
                    If isLeftSide Then
                        .Pt1.Y = 0.5 * inHt
                        .Pt1.X = 0.5 * inWid
                    Else
                        .Pt2.Y = -0.5 * inHt
                        .Pt2.X = -0.5 * inWid
                    End If
                End With
            Case 4
                '----Simple Arrow
                cnt = 2
                mTemp = New cLines2D(cnt)
                ' Example with inWid = 10 and inHt = 4 on the left side: the strokes are
                ' (10,-2)-(0,0) and (0,0)-(10,2). The right side mirrors this to X = -10.
                If isLeftSide Then
                    With mTemp.Lines(1)
                        .Pt1.Y = -0.5 * inHt
                        .Pt1.X = inWid
                    End With
                    With mTemp.Lines(2)
                        .Pt2.Y = 0.5 * inHt
                        .Pt2.X = inWid
                    End With
                Else
                    With mTemp.Lines(1)
                        .Pt1.Y = -0.5 * inHt
                        .Pt1.X = -inWid
                    End With
                    With mTemp.Lines(2)
                        .Pt2.Y = 0.5 * inHt
                        .Pt2.X = -inWid
                    End With
                End If
                ' Only a caller passing ArrowTriangle gets the third segment, which joins the two
                ' open ends. ReDim Preserve keeps strokes 1 and 2 that were just set.
                If inType = DimMarkerTypes.ArrowTriangle Then
                    cnt = 3
                    ReDim Preserve mTemp.Lines(cnt)
                    mTemp.Lines(cnt) = New cLine2D
                    mTemp.Lines(3).Pt1 = mTemp.Lines(1).Pt1
                    mTemp.Lines(3).Pt2 = mTemp.Lines(2).Pt2
                End If
            Case 6
                '---- open simple arrow
                cnt = 2
                mTemp = New cLines2D(cnt)
                If isLeftSide Then
                    With mTemp.Lines(1)
                        .Pt1.Y = -0.5 * inHt
                        .Pt2.Y = -0.5 * inHt
                        .Pt2.X = inWid
                    End With
                    With mTemp.Lines(2)
                        .Pt1.Y = 0.5 * inHt
                        .Pt2.Y = 0.5 * inHt
                        .Pt2.X = inWid
                    End With
                Else
                    With mTemp.Lines(1)
                        .Pt1.Y = -0.5 * inHt
                        .Pt2.Y = -0.5 * inHt
                        .Pt2.X = -inWid
                    End With
                    With mTemp.Lines(2)
                        .Pt1.Y = 0.5 * inHt
                        .Pt2.Y = 0.5 * inHt
                        .Pt2.X = -inWid
                    End With
                End If
            Case 7
                '----Open Simple Arrow
            Case 8
                '----Spline arrow pointer
            Case 9
                '----Spline Triangle Point Marker - Filled
                cnt = 3
                ' Points(2) stays at (0,0) and is the tip of the triangle. Points 1 and 3 form the
                ' base at ±inHt/2.
                ReDim mPoints.Points(cnt)
                If isLeftSide Then
                    With mPoints.Points(1)
                        .Y = -0.5 * inHt
                        .X = inWid
                    End With
                    With mPoints.Points(3)
                        .Y = 0.5 * inHt
                        .X = inWid
                    End With
                Else
                    With mPoints.Points(1)
                        .Y = -0.5 * inHt
                        .X = -inWid
                    End With
                    With mPoints.Points(3)
                        .Y = 0.5 * inHt
                        .X = -inWid
                    End With
                End If
                mColor = inColor
            Case 10
                '----Simple Arrow - Half
                cnt = 2
                mTemp = New cLines2D(cnt)
                If isLeftSide Then
                    With mTemp.Lines(1)
                        .Pt1.Y = -0.5 * inHt
                        .Pt1.X = inWid * 0.5
                    End With
                    With mTemp.Lines(2)
                        .Pt2.Y = 0.5 * inHt
                        .Pt2.X = inWid * 0.5
                    End With
                Else
                    With mTemp.Lines(1)
                        .Pt1.Y = -0.5 * inHt
                        .Pt1.X = -inWid * 0.5
                    End With
                    With mTemp.Lines(2)
                        .Pt2.Y = 0.5 * inHt
                        .Pt2.X = -inWid * 0.5
                    End With
                End If
            Case 11
                '----Triangle Point Marker - Filled - Half
                cnt = 3
                ReDim mPoints.Points(cnt)
                If isLeftSide Then
                    With mPoints.Points(1)
                        .Y = -0.5 * inHt
                        .X = inWid * 0.5
                    End With
                    With mPoints.Points(3)
                        .Y = 0.5 * inHt
                        .X = inWid * 0.5
                    End With
                Else
                    With mPoints.Points(1)
                        .Y = -0.5 * inHt
                        .X = -inWid * 0.5
                    End With
                    With mPoints.Points(3)
                        .Y = 0.5 * inHt
                        .X = -inWid * 0.5
                    End With
                End If
                mColor = inColor
            Case 5
                '----Triangle Point Marker - Hollow
                cnt = 3
                ReDim mPoints.Points(cnt)
                If isLeftSide Then
                    With mPoints.Points(1)
                        .Y = -0.5 * inHt
                        .X = inWid
                    End With
                    With mPoints.Points(3)
                        .Y = 0.5 * inHt
                        .X = inWid
                    End With
                Else
                    With mPoints.Points(1)
                        .Y = -0.5 * inHt
                        .X = -inWid
                    End With
                    With mPoints.Points(3)
                        .Y = 0.5 * inHt
                        .X = -inWid
                    End With
                End If
                mColor = Color.White
            Case 12
                '----Triangle Point Marker - Hollow - Half
                cnt = 3
                ReDim mPoints.Points(cnt)
                If isLeftSide Then
                    With mPoints.Points(1)
                        .Y = -0.5 * inHt
                        .X = inWid * 0.5
                    End With
                    With mPoints.Points(3)
                        .Y = 0.5 * inHt
                        .X = inWid * 0.5
                    End With
                Else
                    With mPoints.Points(1)
                        .Y = -0.5 * inHt
                        .X = -inWid * 0.5
                    End With
                    With mPoints.Points(3)
                        .Y = 0.5 * inHt
                        .X = -inWid * 0.5
                    End With
                End If
                mColor = Color.White
        End Select

        ' The local shape is placed at the device position of InPoint. Matrix.Translate and Rotate
        ' prepend by default, so each point is first rotated by inAngle degrees about the tip and
        ' then moved to T.
        T = DevicePointFromPoint2D(InPoint)
        M = New Matrix
        M.Translate(T.X, T.Y)

        M.Rotate(inAngle)
        ' The marker's frame goes on top of the paper's own and is taken off again at the end.
        Dim iPaperState As GraphicsState = inPaper.Save()
        inPaper.MultiplyTransform(M)

        'Draw Lines
        cnt = UBound(mTemp.Lines)
        For idx = 1 To cnt
            With mTemp.Lines(idx)
                inPaper.DrawLine(myPen, .Pt1F, .Pt2F)
            End With
        Next idx

        'Draw Points
        myBrush = New SolidBrush(mColor)
        ' The polygon is drawn only when a triangle case has resized Points beyond slot 0.
        If UBound(mPoints.Points) > 0 Then
            inPaper.FillPolygon(myBrush, mPoints.PointsF)
            inPaper.DrawPolygon(myPen, mPoints.PointsF)
        End If

        If mType = DimMarkerTypes.MarkCircle Then
        End If
        inPaper.Restore(iPaperState)

        Exit Sub

    End Sub

    ''' <summary>
    ''' Draws the specified 'Inline' angle symbol at the end of the given input line.
    ''' The second assumes that the given angle is measured between the two given lines at the point of first line.
    ''' </summary>
    ''' <param name="inPaper">The Graphics object defining the page for rendering.</param>
    ''' <param name="inLine">The line object (one or two required)</param>
    ''' <param name="inDx">Typical size to be used in sizing the symbol (default X width)</param>
    ''' <param name="inDP">Drawing properties of arc and lines</param>
    ''' <param name="inTP">Text properties of the angle text</param>
    Overloads Sub DrawLineAngleSymbol(ByRef inPaper As Graphics,
                                      inLine As cLine2D,
                                      inDx As Double,
                                      inDP As sDrawProperties,
                                      inTP As sTextProperties)

        Dim A As Double
        Dim mArc As cCircularArc
        Dim mLine As cLine2D
        Dim mText As cTextBox

        'Process
        '------------------------------------------
        A = inLine.AngleDeg

        ' Angles in (5, 180] sweep the arc forward from 0 to A. Angles in (180, 355] sweep
        ' backward by 360 - A. Angles within 5 degrees of 0 or 360, and values outside 0 to 355,
        ' draw nothing.
        If A > 5 And A <= 180 Then

            'Draw the arc in GSA
            mArc = New cCircularArc(inLine.Pt1, inDx * 3, 0, A)
            mArc.Drawprops = inDP
            mArc.Draw2D(inPaper, Me)

            'Draw an extension of the line
            mLine = New cLine2D(inLine.Pt1.X, inLine.Pt1.Y, inLine.Pt1.X + inDx * 6, inLine.Pt1.Y)
            mLine.DrawProps = inDP
            mLine.Draw2D(inPaper, Me)

            'Draw the text at half angle
            mLine = New cLine2D(0, 0, inDx * 5, 0)
            ' Example: A = 90 gives a rotation of -45, and the text angle becomes 135. The label
            ' is rounded to one decimal, so 47.26 shows as "47.3".
            mLine.Rotate(-A / 2)
            mLine.Move(inLine.Pt1.X, inLine.Pt1.Y)
            mText = New cTextBox(CStr(Math.Round(A, 1)), mLine.Pt2, 0, False)
            mText.Angle = 90 + A / 2
            mText.TextProps = inTP
            mText.Draw2D(inPaper, Me)

        ElseIf A > 180 And A <= 355 Then

            'Draw the arc in GSA
            mArc = New cCircularArc(inLine.Pt1, inDx * 3, 0, -(360 - A))
            mArc.Drawprops = inDP
            mArc.Draw2D(inPaper, Me)

            'Draw an extension of the line
            mLine = New cLine2D(inLine.Pt1.X, inLine.Pt1.Y, inLine.Pt1.X + inDx * 6, inLine.Pt1.Y)
            mLine.DrawProps = inDP
            mLine.Draw2D(inPaper, Me)

            'Draw the text at half angle
            mLine = New cLine2D(0, 0, inDx * 5, 0)
            mLine.Rotate((360 - A) / 2)
            mLine.Move(inLine.Pt1.X, inLine.Pt1.Y)
            mText = New cTextBox(CStr(Math.Round(A, 1)), mLine.Pt2, 0, False)
            mText.Angle = 90 + (360 - A) / 2
            mText.TextProps = inTP
            mText.Draw2D(inPaper, Me)

        End If

    End Sub

    ''' <summary>
    ''' Draws the specified 'Inline' angle symbol at the end of the given input line.
    ''' The second assumes that the given angle is measured between the two given lines at the point of first line.
    ''' </summary>
    ''' <param name="inPaper">The Graphics object defining the page for rendering.</param>
    ''' <param name="inLine1">The primary line object.</param>
    ''' <param name="inLine2">The Secondary line object, whose start point will assumed to be the 'Inline' point.</param>
    ''' <param name="inDx">Typical size to be used in sizing the symbol (default X width)</param>
    ''' <param name="inDP">Drawing properties of arc and lines</param>
    ''' <param name="inTP">Text properties of the angle text</param>
    Overloads Sub DrawLineAngleSymbol(ByRef inPaper As Graphics,
                                         inLine1 As cLine2D,
                                         inLine2 As cLine2D,
                                         inDx As Double,
                                         inDP As sDrawProperties,
                                         inTP As sTextProperties)

    End Sub


#End Region

#Region "General Text Functions"


    ''' <summary>
    ''' Start displaying a text box in the window at the location of the given text box object.
    ''' </summary>
    ''' <param name="inText">The text box to be displayed (reference!!!).</param>
    ''' <param name="inTextBox">The gGraphicView object containing an attached text box.</param>
    Public Sub EditTextBox(ByRef inText As cTextBox, inTextBox As cGraphicObject)

        ' Only the source object is recorded and the flag raised here. The edit box is laid out
        ' and shown by StartTextEditing, which reads myTextSourceObj.
        myTextSourceObj = inTextBox
        myTextBoxActiveForDblClick = True

    End Sub

    ''' <summary>
    ''' Activate the text edit box for a text box.
    ''' </summary>
    Private Function StartTextEditing() As FunctionResponse
        ' myTextSourceObj must convert to cGrEntTextInRect. This conversion and the coordinate
        ' lookups run outside the Try, so an object of another type throws to the caller.
        Dim mGV As cGrEntTextInRect = myTextSourceObj
        Dim mText As cTextBox = mGV.TextBox
        Dim X As Double, Y As Double
        X = mText.RefPoint.X
        Y = mText.RefPoint.Y
        X = ProjectedToDeviceX(X)
        Y = ProjectedToDeviceY(Y)

        ' The flag is set before the Try, so it stays True even if laying out the edit box fails
        ' and the exception is swallowed.
        myTextBoxActive = True

        Try

            Dim mPtF As PointF = New PointF(X, Y)
            Dim mFont As Font = mText.TextProps.GetFont
            Dim mSize As SizeF = myPaper.MeasureString(mText.Text, mFont)
            ' Eight X's in the same font give the minimum width, so short or empty text still
            ' leaves room to type. 4 pixels are added as margin.
            Dim mTextSizeMin As SizeF = myPaper.MeasureString("XXXXXXXX", mFont)
            Dim mPtAdjusted As PointF = mText.TextProps.GetTextStartPoint(mPtF, mSize)

            With myTB
                If mText.FitInRect Then
                    ' mPtAdjusted is relative to the picture box. Adding myPic's Left and Top
                    ' places myTB in the coordinates of the shared parent.
                    .Left = CInt(mPtAdjusted.X) + myPic.Left
                    .Top = CInt(mPtAdjusted.Y) + myPic.Top
                    .Width = Max(mSize.Width, mTextSizeMin.Width) + 4
                    .Height = mSize.Height
                Else
                    .Left = CInt(mPtAdjusted.X) + myPic.Left
                    .Top = CInt(mPtAdjusted.Y) + myPic.Top
                    .Width = Max(mSize.Width, mTextSizeMin.Width) + 4
                    .Height = mSize.Height
                End If
                .Text = mText.Text
                .Font = mFont
                .Visible = True
                .Focus()
            End With

            ' The object's own text display is switched off only after the edit box is placed. An
            ' earlier exception leaves it unchanged.
            mGV.ShowTextBox = False

        Catch ex As Exception

        End Try

    End Function

#End Region

#Region "Front End View Transformations"

    ''' <summary>
    ''' Transform a given projected 2D position into the current display device position.
    ''' </summary>
    Function ProjectedToDevice(inPt As sPoint2D) As PointF

        Dim pt As PointF
        ' Device X = OffsetX + x × ScaleX. Example: OffsetX = 50, ScaleX = 2, x = 10 gives 70.
        pt.X = myCurrWin.OffsetX + inPt.X * myCurrWin.ScaleX

        'Y-axis in device coordinate is flipped.
        pt.Y = myCurrWin.OffsetY + inPt.Y * myCurrWin.ScaleY
        ' Device Y = Height - (OffsetY + y × ScaleY). Example: Height = 400, OffsetY = 20, ScaleY
        ' = 2, y = 10 gives 360. Model Y grows upward and screen Y grows downward.
        pt.Y = myCurrWin.Height - pt.Y

        Return pt

    End Function

    ''' <summary>
    ''' Transform a given projected 2D position into the current display device position
    ''' </summary>
    Function ProjectedToDevice(inX As Double, inY As Double) As PointF

        Dim pt As PointF
        pt.X = myCurrWin.OffsetX + inX * myCurrWin.ScaleX

        'Y-axis in device coordinate is flipped.
        pt.Y = myCurrWin.OffsetY + inY * myCurrWin.ScaleY
        pt.Y = myCurrWin.Height - pt.Y

        Return pt

    End Function

    ''' <summary>
    ''' Transform a given projected 'X' into the current display device X .
    ''' </summary>
    Function ProjectedToDeviceX(inX As Double) As Single

        ' The Double result is narrowed to Single, so very large coordinates lose precision.
        Return myCurrWin.OffsetX + inX * myCurrWin.ScaleX

    End Function

    ''' <summary>
    ''' Transform a given projected 'Y' into the current display device Y.
    ''' </summary>
    Function ProjectedToDeviceY(inY As Double) As Single

        Dim pY As Single
        pY = myCurrWin.OffsetY + inY * myCurrWin.ScaleY

        'Y-axis is flipped
        pY = myCurrWin.Height - pY
        Return pY

    End Function

    ''' <summary>
    ''' Transform a given Devices x into the current project X.
    ''' </summary>
    Function DeviceToProjectedX(inX As Single) As Double

        Return (inX - myCurrWin.OffsetX) / myCurrWin.ScaleX

    End Function

    ''' <summary>
    ''' Transform a given device 'Y' into the current project Y.
    ''' </summary>
    Function DeviceToProjectedY(inY As Single) As Double

        ' This inverts ProjectedToDeviceY: (400 - 360 - 20) / 2 = 10 in the example above. A zero
        ' scale divides by zero and yields Infinity or NaN, not an exception.
        Return (-inY + myCurrWin.Height - myCurrWin.OffsetY) / myCurrWin.ScaleY

    End Function

    ''' <summary>
    ''' Transform a given device width into the project width.
    ''' </summary>
    Function DeviceToProjectedW(inW As Single) As Double

        ' Sizes get no offset and no flip, so a positive model height stays positive on screen.
        Return inW / myCurrWin.ScaleX

    End Function

    ''' <summary>
    ''' Transform a given device 'H' into the current Projected H value.
    ''' </summary>
    Function DeviceToProjectedH(inH As Single) As Double

        Return inH / myCurrWin.ScaleY

    End Function

    ''' <summary>
    ''' Transform a projected to device 'H' measure
    ''' </summary>
    Function ProjectedToDeviceH(inH As Double) As Single

        Return inH * myCurrWin.ScaleY

    End Function

    ''' <summary>
    ''' Transform a given projected width into a device width from the current window scale.
    ''' </summary>
    Function ProjectedToDeviceW(inW As Double) As Single

        Return inW * myCurrWin.ScaleX

    End Function

    ''' <summary>
    ''' Returns the Device Rectangle for a given projected Rectangle2D
    ''' </summary>
    ''' <remarks>The returned RectangleF object defines the device rectangle that envelopes the 
    ''' specifed projected rectangle. The area of the device rectangle depends on the orientation
    ''' of the projected rectangle.</remarks>
    Function DeviceRectFromRect2D(inRect As cRectangle2D) As RectangleF

        ' X1 and Y1 are taken as the lower-left corner. After the flip, mY2 is the top edge on
        ' screen, so the rectangle starts at (mX1, mY2) and its height is positive for a positive
        ' model height.
        Dim mX1 As Double = myCurrWin.OffsetX + inRect.X1 * myCurrWin.ScaleX
        Dim mY1 As Double = myCurrWin.Height - (myCurrWin.OffsetY + inRect.Y1 * myCurrWin.ScaleY)
        Dim mX2 As Double = mX1 + inRect.Width * myCurrWin.ScaleX
        Dim mY2 As Double = mY1 - inRect.Height * myCurrWin.ScaleY
        Dim mRect As RectangleF
        mRect = New RectangleF(mX1, mY2, mX2 - mX1, mY1 - mY2)

        Return mRect

    End Function

    ''' <summary>
    ''' Convert a given projected 2D line to the equivalent device 
    ''' line with the device transformation parameters established.
    ''' </summary>
    ''' <param name="inLine">The Line to convert.</param>
    ''' <returns>The transformed line object.</returns>
    Function DeviceLineFromLine2D(inLine As cLine2D) As cLine2D

        Dim Line As New cLine2D
        With inLine
            Line.Pt1F = DevicePointFromPoint2D(inLine.Pt1)
            Line.Pt2F = DevicePointFromPoint2D(inLine.Pt2)
        End With
        Return Line

    End Function

    ''' <summary>
    ''' Convert the given 2D projected point into the device coordinates 
    ''' with the device transformation established.
    ''' </summary>
    ''' <param name="inPt">The Point to transform.</param>
    ''' <returns>The transformed point w.r.t the device.</returns>
    Function DevicePointFromPoint2D(inPt As sPoint2D) As PointF

        Dim T As New PointF
        T.X = myCurrWin.OffsetX + inPt.X * myCurrWin.ScaleX
        T.Y = myCurrWin.Height - CSng(myCurrWin.OffsetY + inPt.Y * myCurrWin.ScaleY)
        Return T

    End Function

    ''' <summary>
    ''' Convert a given projected set of points to an 
    ''' equivalent set of devices points in the current device 
    ''' specifications.
    ''' </summary>
    Function DevicePointsFromPoints2D(inPoints As sPoint2D()) As PointF()

        Dim mX As Int32
        Dim mOut() As PointF
        Dim mCnt As Int32 = inPoints.GetUpperBound(0)
        ' The input is 1-based with slot 0 ignored, and the output is 0-based. Input with upper
        ' bound 3 gives three device points. Upper bound 0 gives an empty array.
        ReDim mOut(mCnt - 1)
        For mX = 0 To mCnt - 1
            mOut(mX) = DevicePointFromPoint2D(inPoints(mX + 1))
        Next
        Return mOut

    End Function

    ''' <summary>
    ''' Converts a given set of device points into equivalent set of projected points.
    ''' </summary>
    ''' <param name="inPts">The Points To Convert.</param>
    ''' <returns>The equivalent of the points collection.</returns>
    Function ProjectedPointsFromDevicePoints(inPts As PointF()) As sPoint2D()

        Dim mX As Int32
        ' This is the reverse mapping: 0-based device points become 1-based model points, and slot
        ' 0 keeps its default value.
        Dim mPts(inPts.GetUpperBound(0) + 1) As sPoint2D
        Dim mCnt As Int32 = inPts.GetUpperBound(0)
        For mX = 0 To mCnt
            mPts(mX + 1).X = DeviceToProjectedX(inPts(mX).X)
            mPts(mX + 1).Y = DeviceToProjectedY(inPts(mX).Y)
        Next
        Return mPts

    End Function

    ''' <summary>
    ''' Convert A Device Point to Projected Point
    ''' </summary>
    Function ProjectedPointFromDevicePoint(inPt As PointF) As sPoint2D

        Dim mPt As New sPoint2D
        mPt.X = DeviceToProjectedX(inPt.X)
        mPt.Y = DeviceToProjectedY(inPt.Y)

        Return mPt

    End Function

#End Region

#Region "Conversion Functions"

    ''' <summary>
    ''' Convert a given projected 2D line to the equivalent device 
    ''' line with the device transformation parameters established.
    ''' </summary>
    ''' <param name="inLine">The Line to convert.</param>
    ''' <returns>The transformed line object.</returns>
    Public Function ProjectedToDevice(inLine As cLine2D) As cLine2D

        Dim Line As New cLine2D
        With inLine
            Line.Pt1F = ProjectedToDevice(inLine.Pt1)
            Line.Pt2F = ProjectedToDevice(inLine.Pt2)
        End With
        Return Line

    End Function

    ''' <summary>
    ''' Returns the Projected Point from the device Point inPt.
    ''' </summary>
    Function GetProjectedPoint(inPt As PointF) As sPoint2D

        Dim mPt As New sPoint2D
        mPt.X = DeviceToProjectedX(inPt.X)
        mPt.Y = DeviceToProjectedY(inPt.Y)

        Return mPt

    End Function

    ''' <summary>
    ''' Returns the Projected Points from the device points inPts.
    ''' </summary>
    Function GetProjectedPoints(inPt As PointF()) As sPoint2D()

        Dim mPt() As sPoint2D, N As Int32, M As Int32
        N = inPt.GetUpperBound(0)
        ' Unlike ProjectedPointsFromDevicePoints, this keeps the same indices. Input slot 0 is
        ' skipped and output slot 0 stays at its default.
        ReDim mPt(N)
        For M = 1 To N
            mPt(M) = GetProjectedPoint(inPt(M))
        Next M
        Return mPt

    End Function

#End Region

#Region "General Edit Functions"

    ''' <summary>
    ''' AlignObjects
    ''' </summary>
    Function AlignObjects(inAlign As ObjectAlignTypes) As FunctionResponse

        Dim theX As Double, theY As Double, fBnds As New sBounds2D(0)
        Dim tBnds As New sBounds2D(0), sBnds As New sBounds2D(0)
        ' numObjects is Count - 1, so alignment needs at least two selected objects.
        Dim numObjects As Int32 = myModel.SelectedObjects.Count - 1
        Dim m As Int32
        Dim H() As Double, I() As Double

        If numObjects > 0 Then

            ReDim H(numObjects)
            ReDim I(numObjects)
            ' The first selected object is the reference, so its own offset is always zero.
            tBnds = myModel.SelectedObjects(0).ProjectedBounds
            For m = 0 To numObjects
                fBnds.Update(myModel.SelectedObjects(m).ProjectedBounds)
            Next

            For m = 0 To numObjects
                sBnds = myModel.SelectedObjects(m).ProjectedBounds
                theX = 0
                theY = 0
                Select Case inAlign
                    Case ObjectAlignTypes.Top
                        ' Example for Top: reference MaxY 10 and object MaxY 7 give a move of +3
                        ' in Y.
                        theY = (tBnds.MaxY) - (sBnds.MaxY)
                    Case ObjectAlignTypes.Bottom
                        theY = (tBnds.MinY) - (sBnds.MinY)
                    Case ObjectAlignTypes.Center
                        theX = ((tBnds.MinX + tBnds.MaxX) / 2) - (sBnds.MinX + sBnds.MaxX) / 2
                    Case ObjectAlignTypes.Middle
                        theY = ((tBnds.MinY + tBnds.MaxY) / 2) - (sBnds.MinY + sBnds.MaxY) / 2
                    Case ObjectAlignTypes.Right
                        theX = (tBnds.MaxX) - (sBnds.MaxX)
                    Case ObjectAlignTypes.Left
                        theX = (tBnds.MinX) - (sBnds.MinX)
                End Select
                myModel.SelectedObjects(m).Move(theX, theY, 0)
                H(m) = theX
                I(m) = theY
            Next
            RefreshDisplay()
            xApp.App.UndoList.AddNew("Align", myModel.SelectedObjects, H, I)
        End If
    End Function

    ''' <summary>
    ''' Cut the selected objects and place them in the clipboard
    ''' </summary>
    Function SelectionCut() As cGraphicObjects

        Dim D As cGraphicObject
        Dim mCnt As Int32 = myModel.SelectedObjects.Count
        Dim m As Int32
        Dim itemsCut As Int32 = 0

        If mCnt > 0 Then
            ' The clipboard is cleared only when something is selected. If nothing in the
            ' selection is deletable, it ends up empty and Nothing is returned.
            myClipObjects.Clear()
            For m = 0 To mCnt - 1
                D = myModel.SelectedObjects(m).Clone
                If D.Deletable Then
                    myClipObjects.Add(D, "")
                    ' Cut objects are marked not alive rather than removed from the model. Undo
                    ' receives the whole selection.
                    myModel.SelectedObjects(m).Alive = False
                    itemsCut += 1
                End If
            Next m

            If itemsCut > 0 Then
                RefreshDisplay()
                xApp.App.UndoList.AddNew("Cut", myModel.SelectedObjects, "None")
                Return myClipObjects
            Else
                'Do nothing
            End If

        Else
            'No selection
        End If
    End Function

    ''' <summary>
    ''' Copy the selected objects to the clipboard
    ''' </summary>
    Function SelectionCopy() As cGraphicObjects

        Dim m As Int32
        Dim mCnt As Int32 = myModel.SelectedObjects.Count
        Dim mObj As cGraphicObject

        If mCnt > 0 Then
            ' With no selection the clipboard keeps its previous contents and Nothing is returned.
            myClipObjects.Clear()
            For m = 0 To mCnt - 1
                mObj = myModel.SelectedObjects(m).Clone
                myClipObjects.Add(mObj, "")
            Next m
            Return myClipObjects
        Else
            'No selection
        End If

    End Function

    ''' <summary>
    ''' Paste the selected objects from the clipboard.
    ''' </summary>
    Function SelectionPaste(Optional inRefresh As Boolean = True) As cGraphicObjects

        Dim mPaste As Int32 = myClipObjects.Count
        Dim m As Int32, D As cGraphicObject
        Dim mX As New cGraphicObjects

        If mPaste > 0 Then
            For m = 0 To mPaste - 1
                ' Each paste adds fresh clones, so pasting twice adds two sets. Both land 0.2
                ' model units from the clipboard copies, not 0.2 from each other.
                D = myClipObjects(m).Clone
                ' The copy was taken from a selected object; it is not in the selection, so it
                ' shows no handles.
                D.Selected = False
                D.Move(0.2, 0.2, 0)
                myModel.GrObjects.Add(D, "")
                mX.Add(D, "")
            Next
            ' Passing False lets a caller paste several times and refresh once. The return value
            ' is the new objects held in mX.
            xApp.App.UndoList.AddNew("Paste", mX, "None")
            If inRefresh Then RefreshDisplay()
            Return mX
        End If

    End Function

    ''' <summary>
    ''' Move the selected objects by this offset.
    ''' </summary>
    Function SelectionMove(inDx As Double, inDy As Double) As FunctionResponse

        Dim mCnt As Int32 = myModel.SelectedObjects.Count

        Dim m As Int32

        If mCnt > 0 Then
            Dim mObjs As New cGraphicObjects
            For m = 0 To mCnt - 1
                myModel.SelectedObjects(m).Move(inDx, inDy, 0)
                mObjs.Add(myModel.SelectedObjects(m), "")
            Next
            ' A single dx, dy pair is recorded for the whole set.
            xApp.App.UndoList.AddNew("Move", mObjs, inDx, inDy)
            RefreshDisplay()
        End If

    End Function

    ''' <summary>
    ''' Stack selected objects vertically with constant gaps
    ''' </summary>
    ''' <param name="inGap">Gap to stack</param>
    Sub StackObjectsVertical(ByVal inGap As Double)

        Dim mNumObjects As Int32 = myModel.SelectedObjects.Count - 1
        Dim m As Int32
        Dim mCur As Int32
        Dim mID() As Integer
        Dim mMin(), mMax(), mHgt(), nMoves() As Double
        Dim nMove As Double
        Dim mBnd As New sBounds2D(0)
        Dim mNext As Double
        Dim mObj As New cGraphicObjects

        ' Stacking needs at least two selected objects. The object with the lowest MinY stays in
        ' place.
        If mNumObjects > 0 Then
            ReDim mMin(mNumObjects)
            ReDim mMax(mNumObjects)
            ReDim mID(mNumObjects)
            ReDim mHgt(mNumObjects)
            ReDim nMoves(mNumObjects)
            For m = 0 To mNumObjects
                mBnd = myModel.SelectedObjects(m).ProjectedBounds
                mMin(m) = mBnd.MinY
                ' mMax holds MinY, not MaxY. It is not sorted with mMin, so it is always read
                ' through the original index taken from mID.
                mMax(m) = mBnd.MinY
                mHgt(m) = mBnd.Height
                [mID](m) = m
            Next
            ' mID is sorted along with mMin as its keys, so mID lists the original indices in
            ' ascending MinY order.
            Array.Sort(mMin, mID)
            mCur = mID(0)
            ' Example with gap 1 and MinY/height values A 0/2, B 5/1, C 3/4: the order is A, C, B.
            ' mNext starts at 3, C moves 0, mNext becomes 8, B moves 3.
            mNext = mMax(mCur) + mHgt(mCur) + inGap
            For m = 1 To mNumObjects
                '---- ID of the current object
                mCur = mID(m)
                '---- Amount of movement calculated as per the min position of the shorter object
                nMove = mNext - mMax(mCur)
                '---- Move the object by this amount only in Y direction
                myModel.SelectedObjects(mCur).Move(0, nMove, 0)
                mNext += mHgt(mCur) + inGap
                mObj.Add(myModel.SelectedObjects(mCur), "")
                ' nMoves(m - 1) lines up with the m-th object added to mObj. The last slot of
                ' nMoves stays 0.
                nMoves(m - 1) = nMove
            Next
            RefreshDisplay()
            xApp.App.UndoList.AddNew("Stack Vertical", mObj, nMoves)
        End If

    End Sub

    ''' <summary>
    ''' Stack selected objects horizontally with constant gaps
    ''' </summary>
    ''' <param name="inGap">Gap to stack</param>
    Sub StackObjectsHorizontal(ByVal inGap As Double)

        Dim mNumObjects As Int32 = myModel.SelectedObjects.Count - 1
        Dim m As Int32
        Dim mCur As Int32
        Dim mID() As Int32
        Dim mMin(), mMax(), mWidth(), nMoves() As Double
        Dim nMove As Double
        Dim mBnd As New sBounds2D(0)
        Dim mNext As Double
        Dim mObj As New cGraphicObjects

        ' This works the same as the vertical stack, using MinX and widths. The object with the
        ' lowest MinX stays in place.
        If mNumObjects > 0 Then
            ReDim mMin(mNumObjects)
            ReDim mMax(mNumObjects)
            ReDim mID(mNumObjects)
            ReDim mWidth(mNumObjects)
            ReDim nMoves(mNumObjects)
            For m = 0 To mNumObjects
                mBnd = myModel.SelectedObjects(m).ProjectedBounds
                mMin(m) = mBnd.MinX
                mMax(m) = mBnd.MinX
                mWidth(m) = mBnd.Width
                [mID](m) = m
            Next
            ' mID gives the original indices in ascending MinX order. mMax and mWidth are read
            ' through those indices.
            Array.Sort(mMin, mID)
            mCur = mID(0)
            mNext = mMax(mCur) + mWidth(mCur) + inGap
            For m = 1 To mNumObjects
                '---- ID of the current object
                mCur = mID(m)
                '---- Amount of movement calculated as per the min position of the shorter object
                nMove = mNext - mMax(mCur)
                '---- Move the object by this amount only in X direction
                myModel.SelectedObjects(mCur).Move(nMove, 0, 0)
                mNext += mWidth(mCur) + inGap
                mObj.Add(myModel.SelectedObjects(mCur), "")
                nMoves(m - 1) = nMove
            Next
            RefreshDisplay()
            xApp.App.UndoList.AddNew("Stack Horizontal", mObj, nMoves)
        End If

    End Sub

#End Region

End Class


End Namespace
