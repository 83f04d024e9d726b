' Axis-aligned 2D box stored as MinX, MinY, MaxX, MaxY, with Y growing upward: a Bottom margin
' lowers MinY and a Top margin raises MaxY. Near and Far hold a depth range. A box can be built up
' by starting from the inverted box of the dummy constructor, merging others in with Update, and
' checking the result with IsValid. Other methods widen, shrink, move or scale the box in place,
' or sort a point into one of nine regions. Width and Height take absolute differences, so an
' inverted box still reports positive sizes.
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
Public Structure sBounds2D
    Public MinX As Double
    Public MinY As Double
    Public MaxX As Double
    Public MaxY As Double
    ''' <summary>
    ''' Depth uses Near and Far, but no constructor sets them, so they start at 0 unless assigned.
    ''' </summary>
    Public Near As Double
    Public Far As Double
    Public Params As sParameterInTextSet
    ''' <summary>
    ''' Min starts at Single.MaxValue and Max at Single.MinValue, so the first Update takes the
    ''' other box's edges outright. inDummy is not used.
    ''' </summary>
    Public Sub New(ByVal inDummy As Double)
        MinX = Single.MaxValue : MinY = Single.MaxValue
        MaxX = Single.MinValue : MaxY = Single.MinValue
    End Sub
    Public Sub New(ByVal inX1 As Double, ByVal inY1 As Double, _
              ByVal inX2 As Double, ByVal inY2 As Double)
        MinX = inX1 : MinY = inY1
        MaxX = inX2 : MaxY = inY2
    End Sub
    ''' <summary>
    ''' The array is read from index 1: elements 1 to 4 are MinX, MinY, MaxX, MaxY. Any value
    ''' missing from a short array stays 0.
    ''' </summary>
    Public Sub New(ByVal inVars() As Double)
        Dim up As Double
        up = inVars.GetUpperBound(0)
        If up > 0 Then MinX = inVars(1)
        If up > 1 Then MinY = inVars(2)
        If up > 2 Then MaxX = inVars(3)
        If up > 3 Then MaxY = inVars(4)
    End Sub
    Public Sub New(ByVal inRect As cRectangle2D)
        With inRect
            MinX = .X1 : MinY = .Y1
            MaxX = .GetX2() : MaxY = .GetY2()
        End With

    End Sub
    ''' <summary>
    ''' Copies coordinates and depth only, so the copy's Params is left at its default.
    ''' </summary>
    Public Function Clone() As sBounds2D
        Dim rBounds As sBounds2D
        With rBounds
            .MinX = MinX : .MinY = MinY
            .MaxX = MaxX : .MaxY = MaxY
            .Near = Near : .Far = Far
        End With
        Return rBounds
    End Function
    Public Function Width() As Double
        Return Math.Abs(MaxX - MinX)
    End Function
    Public Function Height() As Double
        Return Math.Abs(MaxY - MinY)
    End Function

    Public Function Depth() As Double
        Return Math.Abs(Near - Far)
    End Function
    Public Function MidX() As Double
        Return (MaxX + MinX) / 2
    End Function
    Public Function MidY() As Double
        Return (MaxY + MinY) / 2
    End Function
    Public Function GetMidPoint() As sPoint2D
        Dim rPt As New sPoint2D(MidX(), MidY())
        Return rPt
    End Function
    Public Function GetLines() As cLines2D
        Dim rLines As New cLines2D(4)
        ' Edges run from (MinX,MinY) up, across the top, down and back along the bottom, closing
        ' the loop as Lines(1) to Lines(4).
        rLines.Lines(1) = New cLine2D(MinX, MinY, MinX, MaxY)
        rLines.Lines(2) = New cLine2D(MinX, MaxY, MaxX, MaxY)
        rLines.Lines(3) = New cLine2D(MaxX, MaxY, MaxX, MinY)
        rLines.Lines(4) = New cLine2D(MaxX, MinY, MinX, MinY)
        Return rLines
    End Function
    Public Function ToPolygon() As cPolygon2D
        Return New cPolygon2D(New cRectangle2D(MinX, MinY, Width(), Height()))
    End Function
    ''' <summary>
    ''' Relative example: width 10 and inMar 0.1 widen each side by 1, giving width 12. Width and
    ''' height are read before any edge moves.
    ''' </summary>
    Public Sub AdjustByMargin(ByVal inMar As Double, _
                 Optional ByVal inAbsolute As Boolean = True)
        Dim fx As Double, fy As Double
        If inAbsolute = True Then
            MinX -= inMar : MinY -= inMar
            MaxX += inMar : MaxY += inMar
        Else
            fx = Width()
            fy = Height()
            MinX -= inMar * fx : MinY -= inMar * fy
            MaxX += inMar * fx : MaxY += inMar * fy
        End If
    End Sub
    Public Function AverageSize() As Double
        Return (Width() + Height()) / 2
    End Function
    Public Function MinSize() As Double
        Return Math.Min(Width(), Height())
    End Function
    Public Function MaxSize() As Double
        Return Math.Max(Width(), Height())
    End Function
    Public Function ToRectangle() As cRectangle2D
        Return New cRectangle2D(MinX, MinY, Width(), Height())
    End Function
    ''' <summary>
    ''' Edges count as inside. Any point outside returns the default False.
    ''' </summary>
    Public Function CheckPointInside(ByVal inPt As sPoint2D) As Boolean
        If inPt.X >= MinX And inPt.X <= MaxX Then
            If inPt.Y >= MinY And inPt.Y <= MaxY Then Return True
        End If
    End Function
    Public Function CheckLineIntersectsOrInside(ByVal inLin As cLine2D) As Boolean
        Dim lLins As cLines2D = GetLines()
        For I As Integer = 1 To lLins.Count()
            If inLin.CheckIntersectionWithLine(lLins(I)) = LineLineChecks.Intersect Then
                Return True
            End If
        Next
        ' No edge crossing was reported, so the midpoint decides, which covers a segment lying
        ' wholly inside the box.
        Return CheckPointInside(inLin.GetMidPoint())

    End Function
    'Returns the status of a point with respect to the Surrounding Box
    Public Function CheckPointStatus(ByVal inPt As sPoint2D, _
                        ByVal inIgnoreMidX As Boolean, _
                        ByVal inIgnoreMidY As Boolean) As BoxAlignTypes
        ' A point outside the box stays None.
        Dim rAlign As BoxAlignTypes = BoxAlignTypes.None
        If CheckPointInside(inPt) = True Then
            Dim MidP As sPoint2D = GetMidPoint()
            Dim dx As Double, dy As Double
            ' An ignore flag doubles the band to half the size, so every point falls on one side
            ' and the middle row or column is never chosen.
            If inIgnoreMidY Then
                dy = 0.5 * Height()
            Else
                dy = 0.25 * Height()
            End If
            If inIgnoreMidX Then dx = 0.5 * Width() Else dx = 0.25 * Width()
            ' Example: box 0..100 by 0..40 and point (10,20) give dx 25 and dy 10, which is
            ' MidLeft. With inIgnoreMidY, dy becomes 20 and the same point is BotLeft, because
            ' this overload compares with <=.
            If inPt.X - MinX <= dx Then
                If inPt.Y - MinY <= dy Then
                    rAlign = BoxAlignTypes.BotLeft
                ElseIf MaxY - inPt.Y <= dy Then
                    rAlign = BoxAlignTypes.TopLeft
                Else
                    rAlign = BoxAlignTypes.MidLeft
                End If
            ElseIf MaxX - inPt.X <= dx Then
                If inPt.Y - MinY <= dy Then
                    rAlign = BoxAlignTypes.BotRight
                ElseIf MaxY - inPt.Y <= dy Then
                    rAlign = BoxAlignTypes.TopRight
                Else
                    rAlign = BoxAlignTypes.MidRight
                End If
            Else
                If inPt.Y - MinY <= dy Then
                    rAlign = BoxAlignTypes.BotMid
                ElseIf MaxY - inPt.Y <= dy Then
                    rAlign = BoxAlignTypes.TopMid
                Else
                    rAlign = BoxAlignTypes.MidMid
                End If
            End If
        End If
        Return rAlign
    End Function
    'Returns the status of a point with respect to the Surrounding Box
    Public Function CheckPointStatus(ByVal inPt As sPoint2D) As BoxAlignTypes
        Dim rAlign As BoxAlignTypes = BoxAlignTypes.None
        If CheckPointInside(inPt) = True Then
            Dim MidP As sPoint2D = GetMidPoint()
            Dim dx As Double, dy As Double

            dy = 0.25 * Height()
            dx = 0.25 * Width()

            ' Uses a strict < with quarter bands, so a point exactly a quarter in (X-MinX = 25 on
            ' width 100) falls in the middle column. The other overload puts it on the left.
            If inPt.X - MinX < dx Then
                If inPt.Y - MinY < dy Then
                    rAlign = BoxAlignTypes.BotLeft
                ElseIf MaxY - inPt.Y < dy Then
                    rAlign = BoxAlignTypes.TopLeft
                Else
                    rAlign = BoxAlignTypes.MidLeft
                End If
            ElseIf MaxX - inPt.X < dx Then
                If inPt.Y - MinY < dy Then
                    rAlign = BoxAlignTypes.BotRight
                ElseIf MaxY - inPt.Y < dy Then
                    rAlign = BoxAlignTypes.TopRight
                Else
                    rAlign = BoxAlignTypes.MidRight
                End If
            Else
                If inPt.Y - MinY < dy Then
                    rAlign = BoxAlignTypes.BotMid
                ElseIf MaxY - inPt.Y < dy Then
                    rAlign = BoxAlignTypes.TopMid
                Else
                    rAlign = BoxAlignTypes.MidMid
                End If
            End If
        End If
        Return rAlign
    End Function
    Public Function CheckOverlap(ByVal inBound As sBounds2D) As Boolean
        ' The boxes are separate only when one lies wholly past the other on an axis. Touching
        ' edges count as overlap.
        Dim rBool As Boolean = True
        With inBound
            If .MinX > MaxX Or .MinY > MaxY _
            Or .MaxX < MinX Or .MaxY < MinY Then
                rBool = False
            End If
        End With
        Return rBool
    End Function
    Public Function FindAlignment(ByVal inPt As sPoint2D) _
                                                    As BoxAlignTypes
        Dim rtype As BoxAlignTypes
        Dim aInner As sBounds2D = Me
        ' Shrinks the copy by 15% of width and height on each side, so a 0..100 box gives inner
        ' 15..85.
        aInner.Inflate(-0.3, -0.3)
        ' Points outside the outer box are still classified by the side of the inner box they lie
        ' on.
        If inPt.X <= aInner.MinX Then
            If inPt.Y <= aInner.MinY Then
                rtype = BoxAlignTypes.BotLeft
            ElseIf inPt.Y > aInner.MinY And inPt.Y < aInner.MaxY Then
                rtype = BoxAlignTypes.MidLeft
            ElseIf inPt.Y >= aInner.MaxY Then
                rtype = BoxAlignTypes.TopLeft
            End If
        ElseIf inPt.X > aInner.MinX And inPt.X < aInner.MaxX Then
            If inPt.Y <= aInner.MinY Then
                rtype = BoxAlignTypes.BotMid
            ElseIf inPt.Y > aInner.MinY And inPt.Y < aInner.MaxY Then
                rtype = BoxAlignTypes.MidMid
            ElseIf inPt.Y >= aInner.MaxY Then
                rtype = BoxAlignTypes.TopMid
            End If
        ElseIf inPt.X >= aInner.MaxX Then
            If inPt.Y <= aInner.MinY Then
                rtype = BoxAlignTypes.BotRight
            ElseIf inPt.Y > aInner.MinY And inPt.Y < aInner.MaxY Then
                rtype = BoxAlignTypes.MidRight
            ElseIf inPt.Y >= aInner.MaxY Then
                rtype = BoxAlignTypes.TopRight
            End If
        End If
        Return rtype
    End Function
    ''' <summary>
    ''' Grows this box to the union of both. An inverted empty box on either side contributes
    ''' nothing.
    ''' </summary>
    Public Sub Update(ByVal inBound As sBounds2D)
        MinX = Math.Min(MinX, inBound.MinX)
        MinY = Math.Min(MinY, inBound.MinY)
        MaxX = Math.Max(MaxX, inBound.MaxX)
        MaxY = Math.Max(MaxY, inBound.MaxY)
    End Sub
    Public Sub Inflate(ByVal inDx As Double, ByVal inDy As Double, _
                      Optional ByVal IsRelative As Boolean = True)
        Dim DWidth As Double = Width()
        Dim dheight As Double = Height()
        ' Relative: inDx is a fraction of the width split over both sides, so 0.3 on width 100
        ' moves each side 15. Absolute: inDx is the total change, half per side.
        If IsRelative Then
            MinX -= DWidth * inDx / 2 : MinY -= dheight * inDy / 2
            MaxX += DWidth * inDx / 2 : MaxY += dheight * inDy / 2
        Else
            MinX -= inDx / 2 : MinY -= inDy / 2
            MaxX += inDx / 2 : MaxY += inDy / 2
        End If
    End Sub

    Public Function IsValid() As Boolean
        ' An untouched dummy-constructed box has width |Single.MinValue - Single.MaxValue|, about
        ' twice Single.MaxValue, so it is invalid until Update gives it real edges.
        Return Width() < Single.MaxValue And Height() < Single.MaxValue
    End Function

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double)
        MinX += inDx : MaxX += inDx : MinY += inDy : MaxY += inDy
    End Sub
    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double)
        ' Scales about the origin, not the centre. A negative factor leaves Min above Max.
        MinX *= inDx : MaxX *= inDx : MinY *= inDy : MaxY *= inDy
    End Sub
    Public Sub AdjustByMargins(ByVal inMar As sMargins2D)
        If inMar.Absolute = True Then
            ' Absolute margins are given per side. Left and Bottom push the minimum edges out;
            ' Right and Top push the maximum edges out.
            MinX -= inMar.Left : MinY -= inMar.Bottom
            MaxX += inMar.Right : MaxY += inMar.Top
        Else
            ' All margins use Width() and Height() taken before the box is widened.
            Dim fx As Double = Width(), fy As Double = Height()
            MinX -= inMar.Left * fx
            MinY -= inMar.Bottom * fy
            MaxX += inMar.Right * fx
            MaxY += inMar.Top * fy
        End If
    End Sub
    Public Function WriteAttributesToXML(ByRef inFile As cXMLFile, _
                                         ByVal inTabs As Integer, ByVal inTag As String) As Boolean
        With inFile
            ' Writes the four edges as X1, Y1 (minimum) and X2, Y2 (maximum). Near and Far are not
            ' written.
            .WriteAttributeLine(inTag, inTabs, _
                                "X1", xApp.DblToStr(MinX), "Y1", xApp.DblToStr(MinY), _
                                "X2", xApp.DblToStr(MaxX), "Y2", xApp.DblToStr(MaxY))
        End With
    End Function
    Public Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)

    End Sub
    ''' <summary>
    ''' Moves the reader forward line by line until inEndTag or end of file.
    ''' </summary>
    Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String)
        Dim ltag As String
        Do Until inFile.EOF()

            inFile.ReadNextLine()
            ltag = inFile.TagText
            Select Case ltag
                Case "Caption"

                Case inEndTag
                    Exit Sub
                Case Else

            End Select

        Loop

    End Sub

End Structure

End Namespace
