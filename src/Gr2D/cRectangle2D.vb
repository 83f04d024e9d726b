' Rectangles here are axis-aligned, held as a corner X1,Y1 plus Width and Height, with the far
' corner, midpoints, edges and diagonal worked out from those four fields on each call.
' cRectangle2D builds, moves, scales, inflates, tests and clips against one rectangle.
' cRectangles2D keeps a 1-based array of them and lays them out in rows, using ComputeSize for a
' group's bounding outline and Move to shift a group to that outline's position. Groups store
' references, not copies, so moving a group moves the same rectangles the parent holds. cTableCol
' and cTableRow fill themselves from a cXMLFile line by line until a closing tag.
Option Compare Text

Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
Imports System.Drawing

Namespace Gr2D
<cClassID("21971465-2b4e-4ac1-b303-5d3a48661ece")> _
Partial Public Class cRectangle2D
    ''' <summary>
    ''' Free label; Duplicate copies it, and the row-layout routines set each group outline's IDName
    ''' to its group number.
    ''' </summary>
    Public IDName As String

    ''' <summary>
    ''' Width and Height are non-negative after the normalizing constructors, but Scale with a
    ''' negative factor or AdjustByMargins can make them negative; nothing renormalizes them
    ''' afterwards.
    ''' </summary>
    Public Width As Double
    Public Height As Double
    ''' <summary>
    ''' X1,Y1 is the low corner; GetX2 and GetY2 add Width and Height to reach the opposite one.
    ''' </summary>
    Public X1 As Double
    Public Y1 As Double

    ''' <summary>
    ''' Passed to the viewer by Draw2D and assigned directly by Duplicate.
    ''' </summary>
    Public DrawProps As sDrawProperties

    ''' <summary>
    ''' Every constructor runs New(True) first and only then sets its own fields.
    ''' </summary>
    Public Sub New()
        Me.New(True)
    End Sub 'New

    ''' <summary>
    ''' Negative sizes are normalized so X1,Y1 stays the low corner. Example: inX1 5 with inW -3
    ''' gives X1 2 and Width 3. A zero size takes the Else branch and leaves the coordinate
    ''' unchanged.
    ''' </summary>
    Public Sub New(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inW As Double, ByVal inH As Double)
        Me.New(True)

        If inW > 0 Then
            X1 = inX1
            Width = inW
        Else
            X1 = inX1 + inW
            Width = System.Math.Abs(inW)
        End If

        If inH > 0 Then
            Y1 = inY1
            Height = inH
        Else
            Y1 = inY1 + inH
            Height = System.Math.Abs(inH)
        End If
    End Sub 'New

    ''' <summary>
    ''' Centres the rectangle on the origin. Example: 4 by 2 gives X1 -2 and Y1 -1. Negative sizes
    ''' are not normalized here.
    ''' </summary>
    Public Sub New(ByVal inW As Double, ByVal inH As Double)
        Me.New(True)
        Height = inH
        Width = inW
        X1 = -inW / 2.0
        Y1 = -inH / 2.0
    End Sub 'New

    ''' <summary>
    ''' Reads the array 1-based: slots 1 to 4 are X1, Y1, Width and Height, and slot 0 is ignored. A
    ''' shorter array sets only what it has, so an upper bound of 2 sets X1 and Y1 and leaves the
    ''' size at its defaults.
    ''' </summary>
    Public Sub New(ByVal inVars() As Double)
        Me.New(True)
        Dim tUB As Double

        tUB = inVars.GetUpperBound(0)

        If tUB > 0 Then X1 = inVars(1)
        If tUB > 1 Then Y1 = inVars(2)
        If tUB > 2 Then Width = inVars(3)
        If tUB > 3 Then Height = inVars(4)
    End Sub 'New

    ''' <summary>
    ''' The corners may come in any order. Example: (4,1) and (1,3) give X1 1, Y1 1, Width 3 and
    ''' Height 2.
    ''' </summary>
    Public Sub New(ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D)
        Me.New(True)
        X1 = System.Math.Min(inPt1.X, inPt2.X)
        Y1 = System.Math.Min(inPt1.Y, inPt2.Y)

        Width = System.Math.Abs(inPt2.X - inPt1.X)
        Height = System.Math.Abs(inPt2.Y - inPt1.Y)
    End Sub 'New

    ''' <summary>
    ''' Hands this rectangle and its DrawProps to the viewer, which does the drawing.
    ''' </summary>
    Public Function Draw2D(ByVal inPaper As Graphics, _
                        ByVal inViewer As cGraphicViewerGDI) As Boolean

        inViewer.DrawRectangle(inPaper, Me, DrawProps)
    End Function

    Public Sub Move(ByVal Dx As Double, ByVal Dy As Double)
        X1 += Dx
        Y1 += Dy
    End Sub 'Move

    ''' <summary>
    ''' Scales about the origin, not about the rectangle's own corner. Example: X1 2 and Width 3
    ''' with Sx 2 give X1 4 and Width 6.
    ''' </summary>
    Public Sub Scale(ByVal Sx As Double, ByVal Sy As Double)
        X1 *= Sx
        Y1 *= Sy
        Width *= Sx
        Height *= Sy
    End Sub

    ''' <summary>
    ''' Writes a single attribute line under inTag at indent inTabs, with keys X1, Y1, W and H.
    ''' </summary>
    Public Function WriteAttributesToXML(ByRef inFile As cXMLFile, _
                            ByVal inTabs As Integer, _
                            ByVal inTag As String) As Boolean

        inFile.WriteAttributeLine(inTag, inTabs, "X1", DblToStr(X1), _
                                     "Y1", DblToStr(Y1), _
                                     "W", DblToStr(Width), _
                                     "H", DblToStr(Height))
        Return True

    End Function

    ''' <summary>
    ''' Widens inB in place so it also encloses this rectangle; inB must already hold meaningful
    ''' bounds.
    ''' </summary>
    Public Sub UpdateBounds(ByRef inB As sBounds2D)
        inB.MinX = System.Math.Min(inB.MinX, X1)
        inB.MinY = System.Math.Min(inB.MinY, Y1)
        inB.MaxX = System.Math.Max(inB.MaxX, GetX2)
        inB.MaxY = System.Math.Max(inB.MaxY, GetY2)
    End Sub 'UpdateBounds


    ''' <summary>
    ''' Builds a fresh rectangle through the parameterless constructor, then copies the label, the
    ''' four numbers and DrawProps.
    ''' </summary>
    Public Function Duplicate() As cRectangle2D
        Dim tRet As New cRectangle2D

        With tRet
            .IDName = IDName
            .Width = Width
            .Height = Height
            .X1 = X1
            .Y1 = Y1
            .DrawProps = DrawProps
        End With

        Return tRet
    End Function

    Public Function GetX2() As Double
        Return X1 + Width
    End Function

    Public Function GetY2() As Double
        Return Y1 + Height
    End Function

    Public Function GetMidX() As Double
        Return X1 + Width / 2.0
    End Function

    Public Function GetMidY() As Double
        Return Y1 + Height / 2.0
    End Function

    Public Function GetMidPoint() As sPoint2D
        Return New sPoint2D(GetMidX, GetMidY)
    End Function

    ''' <summary>
    ''' Edges come in the order: the edge at Y1, the edge at X2, the edge at Y2, the edge at X1.
    ''' Each runs from the lower to the higher coordinate and is stored in slots 1 to 4. All four
    ''' get inDispTag.
    ''' </summary>
    Public Function GetLines(Optional ByVal inDispTag As String = "") As cLines2D
        Dim tRet As cLines2D
        tRet = New cLines2D(4)
        tRet(1) = New cLine2D(X1, Y1, GetX2, Y1)
        tRet(2) = New cLine2D(GetX2, Y1, GetX2, GetY2)
        tRet(3) = New cLine2D(X1, GetY2, GetX2, GetY2)
        tRet(4) = New cLine2D(X1, Y1, X1, GetY2)

        tRet.AssignDispTag(inDispTag)
        Return tRet
    End Function

    Public Function GetDiagonalLine() As cLine2D
        Return New cLine2D(X1, Y1, GetX2, GetY2)
    End Function

    ''' <summary>
    ''' Compares aspect ratios. If the target is relatively wider, it returns this width over the
    ''' target width; otherwise this height over the target height. Example: this 4 by 2 (ratio 2)
    ''' against 10 by 2 (ratio 5) gives 4/10 = 0.4.
    ''' </summary>
    Public Function GetScaleToFit(ByVal inW As Double, ByVal inH As Double) As Double
        Dim tW As Double
        Dim tH As Double
        tW = Me.Width / Me.Height

        tH = inW / inH

        Dim xR As Double

        If tH > tW Then
            xR = Me.Width / inW
        Else
            xR = Me.Height / inH
        End If

        Return xR
    End Function

    ''' <summary>
    ''' Relative mode treats inDx and inDy as fractions of the current size and grows both sides
    ''' equally, so the centre stays put. Example: width 10 with inDx 0.2 gives X1 - 1 and width 12.
    ''' </summary>
    Public Sub Inflate(ByVal inDx As Double, ByVal inDy As Double, Optional ByVal IsRelative As Boolean = True)
        If IsRelative Then
            X1 = X1 - Me.Width * inDx / 2
            Y1 = Y1 - Me.Height * inDy / 2
            Me.Width = Me.Width * (1 + inDx)
            Me.Height = Me.Height * (1 + inDy)
        Else
            ' Absolute: inDx is the total growth, split evenly, as sBounds2D.Inflate does. Example:
            ' width 10 with inDx 2 gives X1 - 1 and width 12.
            X1 = X1 - inDx / 2
            Y1 = Y1 - inDy / 2
            Me.Width = Me.Width + inDx
            Me.Height = Me.Height + inDy
        End If
    End Sub 'Inflate

    ''' <summary>
    ''' Bottom moves the Y1 side and Top the far side. X1 and Y1 are updated before the sizes
    ''' because the relative branch scales margins by the old size. Example: width 100 with Left 0.1
    ''' and Right 0.2 gives X1 + 10 and width 70.
    ''' </summary>
    Public Sub AdjustByMargins(ByVal inMargins As sMargins2D)
        With inMargins
            If .Absolute Then
                X1 = X1 + .Left
                Y1 = Y1 + .Bottom
                Width = Width - (.Left + .Right)
                Height = Height - (.Top + .Bottom)

            Else
                X1 = X1 + .Left * Me.Width
                Y1 = Y1 + .Bottom * Me.Height
                Width = Width - (.Left + .Right) * Me.Width
                Height = Height - (.Top + .Bottom) * Me.Height
            End If
        End With

    End Sub

    ''' <summary>
    ''' The inequalities are strict, so a point on an edge counts as outside. The three overloads
    ''' apply the same test to different point types.
    ''' </summary>
    Public Function CheckPointInside(ByVal inPt As sPoint3Din2D) As Boolean
        If inPt.X > X1 And inPt.X < GetX2() And inPt.Y > Y1 And inPt.Y < GetY2() Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function CheckPointInside(ByVal inPt As sPoint2D) As Boolean
        If inPt.X > X1 And inPt.X < GetX2() And inPt.Y > Y1 And inPt.Y < GetY2() Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function CheckPointInside(ByVal inPt As PointF) As Boolean
        If inPt.X > X1 And inPt.X < GetX2() And inPt.Y > Y1 And inPt.Y < GetY2() Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' True only when this rectangle lies strictly within the box, taking inX1,inY1 as its low
    ''' corner; touching an edge gives False.
    ''' </summary>
    Public Function CheckInsideRectangle(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double) As Boolean
        If X1 > inX1 And Y1 > inY1 And GetX2() < inX2 And GetY2() < inY2 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The result depends on inReturn. Inside cuts each polygon at Y1, Y2, X1 and X2 in turn.
    ''' Outside subtracts this rectangle from each polygon and keeps the source DispTag. None and
    ''' Boundary give an empty collection. All gives a duplicate of the input. Any other value falls
    ''' through and returns the empty tClippedPolys.
    ''' </summary>
    Public Function GetClip(ByVal inPgs As cPolygons2D, ByVal inReturn As ClipReturnTypes) As cPolygons2D
        Dim tClipPG As New cPolygon2D(Me)
        Dim tClippedPolys As New cPolygons2D
        Dim tClippedPoly As New cPolygons2D
        Dim tCnt As Integer

        tCnt = inPgs.Count

        Select Case inReturn
            Case ClipReturnTypes.Inside
                Dim tFirstSplit As cPolygons2D
                Dim fS As cPolygon2D

                '-------------------------------------------ClipInside---------------------
                For i = 1 To inPgs.Count
                    ' Two horizontal cuts at Y1 and Y2, then two vertical cuts at X1 and X2. The
                    ' Boolean differs between the low and the high bound of each pair.
                    fS = inPgs(i).SplitByXRay(Me.Y1, True)
                    fS = fS.SplitByXRay(Me.GetY2, False)
                    fS = fS.SplitByYRay(X1, True)
                    fS = fS.SplitByYRay(Me.GetX2, False)

                    ' Pieces left with fewer than three points are dropped. Survivors are split at
                    ' self-intersections before being added.
                    If fS.Points.Count > 2 Then
                        tFirstSplit = fS.SeperateSelfIntersectionPolygon
                        tClippedPolys.Add(tFirstSplit)
                    End If
                Next
                Return tClippedPolys

            Case ClipReturnTypes.Outside

                For i = 1 To tCnt
                    tClippedPoly = inPgs(i).Subtract(tClipPG)
                    tClippedPoly.AssignDispTag(inPgs(i).DispTag)
                    tClippedPolys.Add(tClippedPoly)
                Next

                Return tClippedPolys

            Case ClipReturnTypes.None, ClipReturnTypes.Boundary
                Return New cPolygons2D(0)
            Case ClipReturnTypes.All
                Return inPgs.Duplicate

        End Select
        Return tClippedPolys
    End Function


    ''' <summary>
    ''' Compares per-axis scale factors, target over this. If the height factor is larger, it
    ''' returns the width ratio; otherwise the height ratio. Example: this 4 by 2 against 10 by 2
    ''' gives factors 2.5 and 1, so 2/2 = 1, where GetScaleToFit gives 0.4 for the same sizes.
    ''' </summary>
    Public Function GetScaleToFit2(ByVal inW As Double, ByVal inH As Double) As Double
        Dim tW As Double
        Dim tH As Double
        tW = inW / Me.Width
        tH = inH / Me.Height

        Dim xR As Double

        If tH > tW Then
            xR = Me.Width / inW
        Else
            xR = Me.Height / inH
        End If

        Return xR
    End Function
End Class

<cClassID("b3ab18bc-e84d-4523-bac2-86d9229507e1")> _
Public Class cRectangles2D

    Public IDName As String
    ''' <summary>
    ''' Slot 0 exists but is never filled; Count returns the upper bound, so live items are 1 to
    ''' Count.
    ''' </summary>
    Public Items() As cRectangle2D
    ''' <summary>
    ''' The bounding rectangle of Items. Move recomputes it; direct edits to items leave it stale.
    ''' </summary>
    Public Outline As cRectangle2D

    ''' <summary>
    ''' New(3) allocates slots 0 to 3 and fills 1 to 3 with default rectangles. New(0) gives an
    ''' empty collection with Count 0.
    ''' </summary>
    Public Sub New(ByVal inCount As Integer)
        Dim i As Integer

        ReDim Items(inCount)

        For i = 1 To inCount
            Items(i) = New cRectangle2D
        Next
    End Sub

    ''' <summary>
    ''' Recomputing Outline after the shift keeps it in step with the items.
    ''' </summary>
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double)
        For i = 1 To Me.Count
            Items(i).Move(inDx, inDy)
        Next

        Outline = ComputeSize()
    End Sub 'Move

    ''' <summary>
    ''' Get returns Nothing outside 1 to Count. Set past Count grows the array, leaving any skipped
    ''' slots Nothing (Count 2, set 5 leaves 3 and 4 empty). Set at 0 or below is ignored.
    ''' </summary>
    Default Public Property Item(ByVal Index As Integer) As cRectangle2D
        Get
            If Index > 0 And Index <= Me.Count() Then

                Return Items(Index)
            Else
                Return Nothing
            End If

        End Get
        Set(ByVal value As cRectangle2D)
            If Index > 0 And Index <= Me.Count Then

                Items(Index) = value

            ElseIf Index > Me.Count Then
                ReDim Preserve Items(Index)
                Items(Index) = value
            End If
        End Set
    End Property

    Function Count() As Integer
        If Not Items Is Nothing Then

            Return Items.GetUpperBound(0)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Stores the reference itself, so the same rectangle can sit in several collections at once.
    ''' </summary>
    Public Sub Add(ByVal inItem As cRectangle2D)
        Dim tCount As Integer

        tCount = Me.Count()
        ReDim Preserve Items(tCount + 1)

        Items(tCount + 1) = inItem

    End Sub

    ''' <summary>
    ''' Lays items in one row from X 0 with gap inDx. Items with zero or negative width take no
    ''' space and add no gap. Each item is then placed vertically against the tallest height tH.
    ''' Example: heights 2 and 4 with Mid give Y1 1 and 0.
    ''' </summary>
    Public Sub ArrangeAlongWidth(ByVal inDx As Double, ByVal inAlign As ZENLELIX.LorvoLix.Common.VerAlignTypes)
        Dim tCnt As Integer
        tCnt = Me.Count()
        Dim tX As Double
        Dim tH As Double
        Dim i As Integer

        tX = 0
        For i = 1 To tCnt
            Items(i).X1 = tX
            If Items(i).Width > 0 Then
                tX += Items(i).Width + inDx
            End If
        Next
        tH = 0
        For i = 1 To tCnt
            tH = System.Math.Max(tH, Items(i).Height)
        Next

        For i = 1 To tCnt
            Select Case inAlign
                Case ZENLELIX.LorvoLix.Common.VerAlignTypes.Bot
                    Items(i).Y1 = 0
                Case ZENLELIX.LorvoLix.Common.VerAlignTypes.Top
                    ' Top puts the item's far edge at 0. Under puts it at tH, and Over starts the
                    ' item at tH.
                    Items(i).Y1 = -Items(i).Height
                Case ZENLELIX.LorvoLix.Common.VerAlignTypes.Mid, ZENLELIX.LorvoLix.Common.VerAlignTypes.Auto
                    Items(i).Y1 = (tH - Items(i).Height) / 2
                Case ZENLELIX.LorvoLix.Common.VerAlignTypes.Under
                    Items(i).Y1 = tH - Items(i).Height
                Case ZENLELIX.LorvoLix.Common.VerAlignTypes.Over
                    Items(i).Y1 = tH
            End Select
        Next
    End Sub


    ''' <summary>
    ''' Runs in five passes: split into groups, lay out each group, place the group outlines, move
    ''' the groups, then copy positions back.
    ''' </summary>
    Public Sub ArrangeAlongWidth(ByVal inDx As Double, ByVal inMaxWidth As Double, ByVal inDy As Double, ByVal inAlign As ZENLELIX.LorvoLix.Common.VerAlignTypes)
        'Put new lines when reach Max width


        Dim tCnt As Integer

        tCnt = Me.Count()
        Dim tGps As cRectangles2D()
        Dim tGpCnt As Integer
        Dim tStX As Double
        Dim tY As Double
        Dim tCr As Boolean
        Dim tW As Double

        tW = 0
        tGpCnt = 1

        ReDim tGps(tGpCnt)
        tGps(tGpCnt) = New cRectangles2D(0)

        ' Greedy split: the running width counts each item plus the gap after it. Example: max 10,
        ' gap 1, widths 4,4,4 give totals 5, 9 then 14, so the groups are [4,4] and [4]. If the
        ' first item alone exceeds inMaxWidth, group 1 stays empty and that item opens group 2.
        For i = 1 To tCnt
            tW += Items(i).Width

            If tW <= inMaxWidth Then
                tGps(tGpCnt).Add(Items(i))

                tW += inDx

            Else
                tGpCnt += 1
                ReDim Preserve tGps(tGpCnt)
                tGps(tGpCnt) = New cRectangles2D(0)
                tGps(tGpCnt).Add(Items(i))
                tW = Items(i).Width + inDx
            End If
        Next

        '--------------Arrange Each Group
        For i = 1 To tGpCnt
            ' Each group becomes a bottom-aligned row starting at X 0, and its Outline is taken
            ' from that local layout.
            tGps(i).ArrangeAlongWidth(inDx, ZENLELIX.LorvoLix.Common.VerAlignTypes.Bot)
            tGps(i).Outline = tGps(i).ComputeSize()
            tGps(i).Outline.IDName = i.ToString
        Next

        tStX = 0
        tY = 0

        ' Every visit subtracts the group's height from tY, so rows go towards negative Y,
        ' including a group placed beside the previous one. When a group does not fit, the Else
        ' branch undoes that subtraction, adds the inDy gap and starts a new line. Decrementing i
        ' revisits the same group, and tCr forces it to be placed even if it is still too wide.
        For i = 1 To tGpCnt
            tY -= tGps(i).Outline.Height

            If tStX + tGps(i).Outline.Width + inDx <= inMaxWidth Or tCr Then
                tGps(i).Outline.X1 = tStX
                tGps(i).Outline.Y1 = tY
                If tGps(i).Outline.Width > 0 Then

                    tStX += tGps(i).Outline.Width + inDx
                End If

                tCr = False
            Else
                tStX = 0
                tY += tGps(i).Outline.Height - inDy
                i -= 1

                tCr = True

            End If

        Next

        ' Move shifts a group's items, which are the same instances as in Items, by the outline
        ' position. Move also recomputes each group's Outline.
        For i = 1 To tGpCnt
            tGps(i).Move(tGps(i).Outline.X1, tGps(i).Outline.Y1)
        Next

        ' Groups hold items in their original order, so the running counter lines each group
        ' member up with its slot in Items.
        tCnt = 0
        For i = 1 To tGpCnt
            For k = 1 To tGps(i).Count
                tCnt += 1
                Items(tCnt).X1 = tGps(i).Items(k).X1
                Items(tCnt).Y1 = tGps(i).Items(k).Y1
            Next
        Next

    End Sub

    ''' <summary>
    ''' The first item's height tH1 sets the column height. Following items stack upward in a column
    ''' until the next one would reach tH1, then start a new column at the group's right edge plus
    ''' inDx. An item that does not fit in inMaxWidth opens a new group at (0,0). Example: max 20,
    ''' gap 1, dy 0, A 5 by 10, then B, C and D each 3 by 4. B goes to (6,0) and C to (6,4). D would
    ''' reach 12, which is at least 10, so it goes to (10,0).
    ''' </summary>
    Public Sub ArrangeCompact(ByVal inDx As Double, ByVal inMaxWidth As Double, ByVal inDy As Double)
        Dim tCr As Boolean
        Dim tCnt As Integer
        Dim tGpCnt As Integer
        Dim tRowH As Double
        Dim tX As Double
        Dim tY As Double

        Dim tGps As cRectangles2D()
        Dim tH1 As Double

        tY = 0
        tX = 0
        tGpCnt = 1

        ReDim tGps(tGpCnt)
        tGps(tGpCnt) = New cRectangles2D(0)

        tCnt = Me.Count()
        ' An empty collection returns here, before Items(1) is read.
        If tCnt = 0 Then Exit Sub

        tH1 = Items(1).Height

        Items(1).X1 = tX
        Items(1).Y1 = tY
        tGps(tGpCnt).Add(Items(1))

        tX += Items(1).Width + inDx

        For i = 2 To tCnt
            If tY = 0 Then
                If tX + Items(i).Width <= inMaxWidth Then
                    Items(i).X1 = tX
                    Items(i).Y1 = tY
                    tGps(tGpCnt).Add(Items(i))
                    tY += Items(i).Height + inDy
                Else
                    tGpCnt += 1
                    ReDim Preserve tGps(tGpCnt)
                    tGps(tGpCnt) = New cRectangles2D(0)
                    Items(i).X1 = 0
                    Items(i).Y1 = 0
                    tGps(tGpCnt).Add(Items(i))
                    tX = Items(i).Width + inDx
                End If

            Else
                If tY + Items(i).Height + inDy >= tH1 Then
                    tY = 0
                    tX = tGps(tGpCnt).ComputeSize().GetX2 + inDx
                    If tX + Items(i).Width <= inMaxWidth Then
                        Items(i).X1 = tX
                        Items(i).Y1 = tY
                        tGps(tGpCnt).Add(Items(i))
                        tY += Items(i).Height + inDy
                    Else
                        tGpCnt += 1
                        ReDim Preserve tGps(tGpCnt)
                        tGps(tGpCnt) = New cRectangles2D(0)
                        Items(i).X1 = 0
                        Items(i).Y1 = 0
                        tGps(tGpCnt).Add(Items(i))
                        tX = Items(i).Width + inDx
                        ' Only this branch takes a new column height from the item that opens a
                        ' group. The wrap at tY 0 keeps the old tH1.
                        tH1 = Me.Item(i).Height
                    End If
                Else
                    If tX + Items(i).Width <= inMaxWidth Then
                        Items(i).X1 = tX
                        Items(i).Y1 = tY
                        tGps(tGpCnt).Add(Items(i))
                        tY += Items(i).Height + inDy
                    Else
                        tGpCnt += 1
                        ReDim Preserve tGps(tGpCnt)
                        tGps(tGpCnt) = New cRectangles2D(0)
                        Items(i).X1 = 0
                        Items(i).Y1 = 0
                        tGps(tGpCnt).Add(Items(i))
                        tX = Items(i).Width + inDx

                    End If
                End If
            End If
        Next

        '--------------Arrange Each Group
        For i = 1 To tGpCnt
            ' Group contents keep their compact positions here; unlike ArrangeAlongWidth, they are
            ' not re-laid as rows.
            tGps(i).Outline = tGps(i).ComputeSize()
            tGps(i).Outline.IDName = i.ToString
        Next

        tX = 0
        tY = 0

        ' Same outline placement as ArrangeAlongWidth: stack downward, wrap with inDy, and revisit
        ' a group that does not fit.
        For i = 1 To tGpCnt
            tY -= tGps(i).Outline.Height

            If tX + tGps(i).Outline.Width + inDx <= inMaxWidth Or tCr Then
                tGps(i).Outline.X1 = tX
                tGps(i).Outline.Y1 = tY
                If tGps(i).Outline.Width > 0 Then

                    tX += tGps(i).Outline.Width + inDx
                End If

                tCr = False
            Else
                tX = 0
                tY += tGps(i).Outline.Height - inDy
                i -= 1
                tCr = True
            End If

        Next

        For i = 1 To tGpCnt
            tGps(i).Move(tGps(i).Outline.X1, tGps(i).Outline.Y1)
        Next

        tCnt = 0
        For i = 1 To tGpCnt
            For k = 1 To tGps(i).Count
                tCnt += 1
                Items(tCnt).X1 = tGps(i).Items(k).X1
                Items(tCnt).Y1 = tGps(i).Items(k).Y1
            Next
        Next

    End Sub

    ''' <summary>
    ''' Returns groups in slots 1 onward, some possibly empty. Items with Y1 at or above the
    ''' threshold are skipped, and nothing more is grouped once the group count reaches 200.
    ''' </summary>
    Public Function GetGroupsForHeight(ByVal inMaxHeight As Double) As cRectangles2D()
        Dim i As Integer
        Dim xGroups As cRectangles2D()
        Dim xCount As Integer = 1
        ReDim xGroups(xCount)
        xGroups(xCount) = New cRectangles2D(0)
        Dim xCountOfElem As Integer
        xCountOfElem = Me.Count()

        Dim xCompareHeight As Double = inMaxHeight
        Dim xDY As Double = 0.0
        Dim xOverLap As Boolean = False
        Dim xMaxOneGroup As Integer = 200

        For i = 1 To xCountOfElem
            If Items(i).Y1 < 3.4028234663852886E+37 And xCount < xMaxOneGroup Then
                If i > 1 Then
                    xDY += Math.Abs(Items(i).Y1 - Items(i - 1).Y1)
                End If

                ' A new group starts when |Y1| passes inMaxHeight times the group number, or when
                ' the accumulated Y steps pass inMaxHeight and the last step did not split.
                ' Example: max 10 with Y1 values 0, -4 and -12: the third item splits and,
                ' revisited, joins group 2 because 12 is not above 20.
                If Math.Abs(Items(i).Y1) > xCompareHeight * xCount Or (xDY > inMaxHeight And xOverLap = False) Then
                    xCount += 1
                    ReDim Preserve xGroups(xCount)
                    xGroups(xCount) = New cRectangles2D(0)
                    ' Decrementing i revisits this item, which the next pass adds to the new group
                    ' unless |Y1| still exceeds the raised limit.
                    i -= 1
                    xDY = 0
                    xOverLap = True
                Else
                    xGroups(xCount).Add(Items(i))
                    xOverLap = False
                End If
            End If
        Next

        Return xGroups
    End Function

    ''' <summary>
    ''' Takes the min X1 and Y1 and the max X2 and Y2 over all items, starting from sBounds2D(0). An
    ''' empty collection yields a zero rectangle at the origin.
    ''' </summary>
    Public Function ComputeSize() As cRectangle2D
        Dim tB As New sBounds2D(0)
        Dim i As Integer
        Dim tCnt As Integer

        tCnt = Me.Count()
        If tCnt > 0 Then
            For i = 1 To Me.Count
                tB.MinX = System.Math.Min(tB.MinX, Items(i).X1)
                tB.MinY = System.Math.Min(tB.MinY, Items(i).Y1)

                tB.MaxX = System.Math.Max(tB.MaxX, Items(i).GetX2)
                tB.MaxY = System.Math.Max(tB.MaxY, Items(i).GetY2)
            Next

        Else
            tB = New sBounds2D(0, 0, 0, 0)
        End If

        Return tB.ToRectangle()

    End Function
End Class

<cClassID("2bfb25d2-d96b-46e2-8188-186122ba254e")> _
Public Class cTableCol


    ''' <summary>
    ''' Set from the Attributes line by ReadFromXML, with 1 when the attribute is absent.
    ''' </summary>
    Public ColID As Integer

    Public Width As Double

    Public Align As ZENLELIX.LorvoLix.Common.HorAlignTypes

    Public Caption As New sCellItem

    Public FillColor As System.Drawing.Color
    Public Transparancy As Integer
    Public Filled As Boolean
    Public NoLine As Boolean

    Public Tag As String

    Public Visible As Boolean = True

    Public Sub New()
        Me.New(True)
    End Sub

    Public Sub New(ByVal inDoInitialize As Boolean)

    End Sub

    Public Sub New(ByVal inWidth As Double)
        Me.New(True)
        Width = inWidth
    End Sub


    ''' <summary>
    ''' Reads lines until EOF, "/TableColumn" or inEndTag. With Option Compare Text, these tag cases
    ''' match in any letter case. Missing attributes fall back to the defaults given in each call.
    ''' </summary>
    Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String)
        Dim tA() As String

        While inFile.EOF = False

            inFile.ReadNextLine()
            Select Case inFile.TagText

                Case "Attributes"
                    tA = inFile.AttributesPairString(",")

                    ColID = cXMLFile.FindIntAttrFromPairList(tA, "ColID", 1)
                    Width = cXMLFile.FindDblAttrFromPairList(tA, "Width", 1)
                    ' Enum.Parse raises an exception for text that names no member of
                    ' HorAlignTypes, and by default it matches case-sensitively.
                    Align = System.Enum.Parse(GetType(ZENLELIX.LorvoLix.Common.HorAlignTypes), cXMLFile.FindStrAttrFromPairList(tA, "Align", "FullAuto"))
                    Filled = cXMLFile.FindBoolAttrFromPairList(tA, "Filled", False)
                    NoLine = cXMLFile.FindBoolAttrFromPairList(tA, "NoLine", False)
                    Visible = cXMLFile.FindBoolAttrFromPairList(tA, "Visible", True)
                Case "Cation"
                    ' Hands the reader to Caption, which consumes lines up to "/Caption" before
                    ' this loop resumes.
                    Caption.ReadFromXML(inFile, "/Caption")


                ' inEndTag lets a caller stop the loop at its own closing tag.
                Case "/TableColumn", inEndTag
                    Exit While

            End Select
        End While
    End Sub

End Class

<cClassID("c8114d32-144b-477f-ad9f-d67ce222d96d")> _
Public Class cTableRow

    Public RowID As Integer

    Public Height As Double

    Public Align As ZENLELIX.LorvoLix.Common.VerAlignTypes

    Public Caption As New sCellItem

    Public FillColor As System.Drawing.Color
    Public Transparancy As Integer
    Public Filled As Boolean
    Public NoLine As Boolean

    Public Tag As String

    Public Sub New()
        Me.New(True)
    End Sub

    Public Sub New(ByVal inDoInitialize As Boolean)

    End Sub

    Public Sub New(ByVal inHeight As Double)
        Me.New(True)
        Height = inHeight
    End Sub


    ''' <summary>
    ''' Works like the column reader, but fills RowID, Height and a vertical Align, and stops at
    ''' "/TableRow" or inEndTag.
    ''' </summary>
    Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String)
        Dim tA() As String

        While inFile.EOF = False

            inFile.ReadNextLine()
            Select Case inFile.TagText

                Case "Attributes"
                    tA = inFile.AttributesPairString(",")

                    RowID = cXMLFile.FindIntAttrFromPairList(tA, "RowID", 1)
                    Height = cXMLFile.FindDblAttrFromPairList(tA, "Height", 1)
                    ' Enum.Parse raises an exception for text that names no member of
                    ' VerAlignTypes.
                    Align = System.Enum.Parse(GetType(ZENLELIX.LorvoLix.Common.VerAlignTypes), cXMLFile.FindStrAttrFromPairList(tA, "Align", "FullAuto"))
                    Filled = cXMLFile.FindBoolAttrFromPairList(tA, "Filled", False)
                    NoLine = cXMLFile.FindBoolAttrFromPairList(tA, "NoLine", False)
                Case "Cation"
                    Caption.ReadFromXML(inFile, "/Caption")


                Case "/TableRow", inEndTag
                    Exit While

            End Select
        End While
    End Sub

End Class


End Namespace
