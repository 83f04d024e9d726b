' Stores drawing callouts that pair a callout annotation with polylines, dot points and dimension
' lines, in a collection that keeps them in a 1-based array and passes each drawing, transform,
' clipping and file operation on to its items. Slot 0 of Items is never filled, so Count is the
' array's upper bound and every loop runs from 1 to Count. Each item forwards the same operations
' to its four parts in a fixed order, and maps its display tag, draw properties and text
' properties onto the callout. Items marked dead through Alive are skipped by Draw2D, WriteToXML
' and UpdateBounds until Purge or RemoveDuplicates compacts them away. XML is written as a
' "RebarCalls" node of "RebarCall" children, and ReadFromXML reads back those same child tags.
Imports System.Drawing
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D

    ''' <summary>
    ''' Represents a collection of cLineDotCalls.
    ''' </summary>
    <cClassID("6721296e-a97e-4c96-a9b1-2808fa43f991")> _
    Public Class cLineDotCalls
        Implements iGraphicEntities2D

        'member variables
        Public Items() As ZENLELIX.LorvoLix.Gr2D.cLineDotCall
        'constructors
        Public Sub New(ByVal inCount As Integer)
            ' Allocates inCount+1 slots so that items 1 to inCount exist and slot 0 stays Nothing;
            ' for inCount 3 the upper bound is 3 and Count returns 3, while inCount 0 leaves only
            ' the unused slot and a Count of 0.
            ReDim Items(inCount)
            For nL As Integer = 1 To inCount
                Items(nL) = New cLineDotCall
            Next nL
        End Sub
        'methods
        Public Sub Draw2D(ByVal inPaper As Graphics, ByVal inViewer As ZENLELIX.LorvoLix.Gr2D.cGraphicViewerGDI) Implements iGraphicEntities2D.Draw2D
            ' Dead items (Alive False) are skipped, so items marked by RemoveDuplicates disappear
            ' from the display but stay in the array until Purge runs.
            For nL As Integer = 1 To Count()
                If Items(nL).Alive Then
                    Items(nL).Draw2D(inPaper, inViewer)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Unlike Draw2D, Move, both Rotate overloads and Scale do not check Alive, so dead items
        ''' are transformed along with live ones.
        ''' </summary>
        Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Move
            For nL As Integer = 1 To Count()
                Items(nL).Move(inDx, inDy)
            Next
        End Sub
        Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntities2D.Rotate
            For nL As Integer = 1 To Count()
                Items(nL).Rotate(inAngle)
            Next
        End Sub
        Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntities2D.Rotate
            For nL As Integer = 1 To Count()
                Items(nL).Rotate(inCX, inCY)
            Next
        End Sub
        Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Scale
            For nL As Integer = 1 To Count()
                Items(nL).Scale(inDx, inDy)
            Next
        End Sub
        Public Sub ScaleToFitInRectangle(ByVal inRect As cRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntities2D.ScaleToFitInRectangle
        End Sub
        Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutAxis
        End Sub
        Public Sub FlipAboutLine(ByVal inLine As cLine2D, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutLine
        End Sub
        Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
        End Sub
        ''' <summary>
        ''' Each item trims the first and last segments of its own polylines against inPg; see
        ''' cLineDotCall.Clip for the rule.
        ''' </summary>
        Public Sub Clip(ByVal inPg As cPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
            For nL As Integer = 1 To Count()
                Items(nL).Clip(inPg, inRetain)
            Next
        End Sub
        Public Sub Clip(ByVal inRect As cRectangle2D, ByVal inRetain As ZENLELIX.LorvoLix.Common.ClipReturnTypes) Implements iGraphicEntities2D.Clip
        End Sub
        Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As ZENLELIX.LorvoLix.Common.FunctionResponse Implements iGraphicEntities2D.ReadFromGraphicFile
        End Function
        Public Sub ReadFromXML(ByRef inFile As ZENLELIX.LorvoLix.Common.cXMLFile, ByVal inEndTag As String) Implements iGraphicEntities2D.ReadFromXML
            ' Reading starts from a fresh array with upper bound 100, discarding whatever the
            ' collection held before; kChunkSize only sets that first capacity.
            Const kChunkSize As Integer = 100
            ReDim Items(kChunkSize)
            Dim nCnt As Integer = 0
            Dim aNew As cLineDotCall
            ' Lines are consumed one at a time until inEndTag or end of file; any tag other than
            ' "RebarCall" or inEndTag is read past without effect.
            Do While Not inFile.EOF
                inFile.ReadNextLine()
                Select Case inFile.TagText
                    Case "RebarCall"
                        aNew = New cLineDotCall()
                        ' The item reads its own children up to "/RebarCall", so when control
                        ' returns here the file cursor is already past that closing tag.
                        aNew.ReadFromXML(inFile, "/" & inFile.TagText)
                        nCnt += 1
                        ' Growth example: the 101st call makes nCnt 101, which exceeds the upper
                        ' bound 100, so the array is resized to upper bound 121, leaving room for
                        ' twenty more before the next resize.
                        If nCnt > Items.GetUpperBound(0) Then ReDim Preserve Items(nCnt + 20)
                        Items(nCnt) = aNew
                    Case inEndTag
                        ' Trims the spare capacity so that Count equals the number of calls read;
                        ' after 3 calls the upper bound becomes 3.
                        ReDim Preserve Items(nCnt)
                        Exit Do
                End Select
            Loop
        End Sub
        Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As ZENLELIX.LorvoLix.Common.FunctionResponse Implements iGraphicEntities2D.WriteToGraphicFile
            ' Every stored item is written here regardless of Alive, whereas WriteToXML skips dead
            ' ones.
            For nL As Integer = 1 To Count()
                Items(nL).WriteToGraphicFile(inGRF)
            Next nL
        End Function
        Public Sub WriteToXML(ByRef inFile As ZENLELIX.LorvoLix.Common.cXMLFile, ByVal inTabs As Integer) Implements iGraphicEntities2D.WriteToXML
            ' Wraps the items in a "RebarCalls" node; each live item writes its own "RebarCall"
            ' node one tab deeper, which is the tag ReadFromXML looks for.
            inFile.WriteNodeStart("RebarCalls", inTabs)
            For nL As Integer = 1 To Count()
                With Items(nL)
                    If .IsAlive Then
                        Items(nL).WriteToXML(inFile, inTabs + 1)
                    End If
                End With
            Next nL
            inFile.WriteNodeEnd("RebarCalls", inTabs)
        End Sub

        ''' <summary>
        ''' Default property, so callers can write calls(i); valid indexes are 1 to Count, and index
        ''' 0 or anything past Count reads as Nothing.
        ''' </summary>
        Default Public Property Element(ByVal Index As Integer) As cLineDotCall
            Get
                If Index > 0 And Index <= Count() Then
                    Return Items(Index)
                Else
                    Return Nothing
                End If
            End Get
            Set(value As cLineDotCall)
                ' An out-of-range write is dropped silently and does not grow the array; Add is
                ' the way to append.
                If Index > 0 And Index <= Count() Then
                    Items(Index) = value
                End If
            End Set
        End Property
        Public Sub Add(ByVal inCall As cLineDotCall)
            ' The new item goes at Count()+1; when Items is Nothing, Count is 0 and ReDim Preserve
            ' creates the array with the item at index 1.
            Dim nC As Integer = Count() + 1
            Try
                ReDim Preserve Items(nC)
                Items(nC) = inCall
            Catch exc As Exception
                If xApp.ForTesting Then
                    xApp.HandleException(exc, "For Testing", "Add to LineDotCalls", ExceptionActions.AddToLog)
                End If
            End Try
        End Sub
        Public Sub Add(ByVal inCalls As cLineDotCalls)
            ' Appends the same cLineDotCall references that inCalls holds, so both collections
            ' share those objects and a change made through one is visible through the other.
            Dim nNewCnt As Integer = inCalls.Count
            Dim nL As Integer
            Dim nO As Integer
            If nNewCnt > 0 Then
                nO = Count()
                Try
                    ' Example: with 2 items here and 3 in inCalls, the array grows to upper bound
                    ' 5, and slots 3 to 5 receive inCalls(1) to inCalls(3).
                    ReDim Preserve Items(nO + nNewCnt)
                    For nL = 1 To nNewCnt
                        Items(nO + nL) = inCalls(nL)
                    Next nL
                Catch exc As Exception
                    If xApp.ForTesting Then
                        xApp.HandleException(exc, "For Testing", "LineDotCalls", ExceptionActions.AddToLog)
                    End If
                End Try
            End If
        End Sub
        Public Sub AssignDispTag(ByVal inTag As String) Implements iGraphicEntities2D.AssignDispTag
        End Sub

        ''' <summary>
        ''' Makes two passes over the items. The first looks up draw properties and the callout's
        ''' arrowheads, and the second looks up text properties, each from the view options for GDI+
        ''' output and keyed by display tags. Any part whose tag is empty keeps its current
        ''' properties.
        ''' </summary>
        Public Sub AssignPropsFromDisplayTag()
            'use the DisplayTag to look
            'up the appropriate DrawProperties in the ViewOpts.xml datafile
            For nI As Integer = 1 To Count()
                Dim aTag1 As String = Items(nI).DisplayTag

                Dim aPls As cPolyLines2D = Items(nI).Lines
                'Update the properties for each of the PolyLines
                For nJ As Integer = 1 To aPls.Count
                    If aPls.PLines(nJ).DispTag <> "" Then
                        aPls.PLines(nJ).DrawProps = xApp.GetDrawPropertiesFromViewOpts(aPls.PLines(nJ).DispTag, OutputDevices.GDIPlus)
                    End If
                Next nJ
                aPls = Nothing

                'update properties on callout & its leaders
                If Items(nI).CallOut.DisplayTag <> "" Then
                    Items(nI).CallOut.DrawProperties = xApp.GetDrawPropertiesFromViewOpts(Items(nI).CallOut.DisplayTag, OutputDevices.GDIPlus)
                    ' aTag1 is the item's DisplayTag, which the item reads from CallOut.DispTag,
                    ' so both arrowheads are keyed by that callout tag.
                    Items(nI).CallOut.ArrowStart = xApp.GetArrow1PropsFromViewOpts(aTag1)
                    Items(nI).CallOut.ArrowEnd = xApp.GetArrow2PropsFromViewOpts(aTag1)
                End If

                'Update the properties for each of the bar characteristic text
                With Items(nI).Dots
                    ' Dots with an empty DispTag keep their existing draw properties.
                    For nT = 1 To .Count
                        If .Points(nT).DispTag <> "" Then
                            .Points(nT).DrawProps = xApp.GetDrawPropertiesFromViewOpts(.Points(nT).DispTag, OutputDevices.GDIPlus)
                        End If
                    Next nT
                End With

            Next nI

            ' The second pass walks the polylines, the callout and the dots again, this time to
            ' assign text properties from the same tags.
            For nI As Integer = 1 To Count()
                Dim aPls = Items(nI).Lines
                'Update the properties for each of the PolyLines
                For nJ As Integer = 1 To aPls.Count
                    If aPls.PLines(nJ).DispTag <> "" Then
                        aPls.PLines(nJ).TextProperties = xApp.GetTextPropertiesFromViewOpts(aPls.PLines(nJ).DispTag, OutputDevices.GDIPlus)
                    End If
                Next nJ
                aPls = Nothing

                'update properties on callout & its leaders
                If Items(nI).CallOut.DisplayTag <> "" Then
                    ' Only the callout's text properties are set here; the item's own
                    ' TextProperties setter, which also updates the dimension lines, is not used.
                    Items(nI).CallOut.TextProperties = xApp.GetTextPropertiesFromViewOpts(Items(nI).CallOut.DisplayTag, OutputDevices.GDIPlus)
                End If

                'Update the properties for each of the bar characteristic text
                With Items(nI).Dots
                    For nT = 1 To .Count
                        If .Points(nT).DispTag <> "" Then
                            .Points(nT).TextProperties = xApp.GetTextPropertiesFromViewOpts(.Points(nT).DispTag, OutputDevices.GDIPlus)
                        End If
                    Next nT
                End With

            Next nI
        End Sub

        ''' <summary>
        ''' Every item is revived first, so Alive flags left from earlier runs do not hide an item
        ''' from comparison. Each live item then marks every later match as dead, so the first
        ''' occurrence in array order survives.
        ''' </summary>
        Public Function RemoveDuplicates() As FunctionResponse Implements iGraphicEntities2D.RemoveDuplicates
            Dim nCnt As Integer = Count()
            Dim nNumDups As Integer = 0

            For nI As Integer = 1 To nCnt
                Items(nI).Alive = True
            Next nI

            For nI As Integer = 1 To nCnt
                If Items(nI).Alive Then
                    For nJ As Integer = (nI + 1) To nCnt
                        ' The comparison is pairwise, so its cost grows with the square of Count;
                        ' whether two items match is decided entirely by xApp.CompareObjectsMatch
                        ' on the whole item.
                        If xApp.CompareObjectsMatch(Items(nI), Items(nJ)) Then
                            Items(nJ).Alive = False
                            nNumDups += 1
                        End If
                    Next nJ
                End If
            Next nI

            If nNumDups > 0 Then
                'make a new array of the remaining calls
                Dim aLins(nCnt - nNumDups) As cLineDotCall
                ' nNumDups is reused from here on as the write index into the new array.
                nNumDups = 0
                For nI As Integer = 1 To nCnt
                    If Items(nI).Alive Then
                        nNumDups += 1
                        aLins(nNumDups) = Items(nI)
                    End If
                Next
                Items = aLins
                ' OK signals that items were removed. None means nothing matched, and Items is
                ' unchanged except that every item is now alive.
                Return FunctionResponse.OK
            Else
                Return FunctionResponse.None
            End If
        End Function
        ''' <summary>
        ''' Rebuilds Items from the live items only, keeping their order; for 5 items with items 2
        ''' and 4 dead, the result has upper bound 3 and holds old items 1, 3 and 5.
        ''' </summary>
        Public Sub Purge()
            Dim nC As Integer
            Dim nL As Integer
            Dim aIts(0) As cLineDotCall

            If Count() > 0 Then
                ReDim aIts(Count())

                For nL = 1 To Count()
                    If Items(nL).Alive Then
                        nC += 1
                        aIts(nC) = Items(nL)
                    End If
                Next nL

                ' When there are no live items, or the collection was empty to begin with, Items
                ' becomes a single unused slot and Count returns 0.
                If nC > 0 Then
                    ReDim Preserve aIts(nC)
                Else
                    ReDim aIts(nC)
                End If
            End If
            Items = aIts
        End Sub
        ''' <summary>
        ''' Index goes straight into Items without the range check that Element applies, so it must
        ''' lie between 1 and Count; the value lands on the item's callout through its
        ''' DrawProperties property.
        ''' </summary>
        Public Sub SetItemDrawProperties(ByVal Index As Integer, ByVal inProps As sDrawProperties) Implements iGraphicEntities2D.SetItemDrawProperties
            Items(Index).DrawProperties = inProps
        End Sub
        ''' <summary>
        ''' The same index precondition applies; the item's TextProperties setter copies the value
        ''' to the callout and to every dimension line.
        ''' </summary>
        Public Sub SetItemTextProperties(ByVal Index As Integer, ByVal inProps As sTextProperties) Implements iGraphicEntities2D.SetItemTextProperties
            Items(Index).TextProperties = inProps
        End Sub
        ''' <summary>
        ''' Only live items widen inBound, so dead items do not affect the extents.
        ''' </summary>
        Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntities2D.UpdateBounds
            For nL As Integer = 1 To Count()
                If Items(nL).Alive Then Items(nL).UpdateBounds(inBound)
            Next nL
        End Sub
        ''' <summary>
        ''' The upper bound equals the item count because slot 0 is never filled; a Nothing array
        ''' counts as 0.
        ''' </summary>
        Public Function Count() As Integer Implements iGraphicEntities2D.Count
            If Items IsNot Nothing Then
                Count = Items.GetUpperBound(0)
            Else
                Count = 0
            End If
        End Function
        ''' <summary>
        ''' Goes through the default property, so an out-of-range index returns Nothing rather than
        ''' throwing.
        ''' </summary>
        Public Function Item(ByVal Index As Integer) As iGraphicEntity2D Implements iGraphicEntities2D.Item
            Item = Me(Index)
        End Function
        Public Sub Clear() Implements iGraphicEntities2D.Clear
            ' Leaves only the unused slot 0, so Count becomes 0 and the next Add starts again at
            ' index 1.
            ReDim Items(0)
        End Sub
        Public Sub SetItem(ByVal Index As Integer, inVal As iGraphicEntity2D) Implements iGraphicEntities2D.SetItem
            ' inVal is converted to cLineDotCall when it is assigned through the default property,
            ' so passing another entity type fails that conversion at run time; an out-of-range
            ' index is ignored.
            Me(Index) = inVal
        End Sub
        Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.CopyCurrentToPrevious
        End Sub
        Public Sub SetItemArrowProperties(ByVal Index As Integer, ByVal inAr1 As sArrowHead, ByVal inAr2 As sArrowHead) Implements iGraphicEntities2D.SetItemArrowProperties
        End Sub

    End Class

    ''' <summary>
    ''' Represents a cLineDotCall.
    ''' </summary>
    <cClassID("904d50be-33b4-4f77-8623-0ebe3dd436e6")> _
    Public Class cLineDotCall
        Implements iGraphicEntity2D, IComparable

        'member variables
        Public CallOut As New cCallOut2D
        ''' <summary>
        ''' Each part is created by its field initializer, so none of them is Nothing after
        ''' construction unless a constructor or caller replaces it.
        ''' </summary>
        Public Lines As New cPolyLines2D
        Public Dots As New cPoints2D
        Public DimLines As New cDimLines2D
        Public LevelID As String
        ''' <summary>
        ''' Alive starts True. The collection's Draw2D, WriteToXML, UpdateBounds and Purge read it,
        ''' and RemoveDuplicates may clear it.
        ''' </summary>
        Public Alive As Boolean = True
        Public ParentTag As String
        'constructors
        Public Sub New()
            ' Delegates to New(Boolean), which has no body; the field initializers run in that
            ' constructor, so every part exists once construction finishes.
            Me.New(True)
        End Sub
        Public Sub New(ByVal inDoInitialize As Boolean)
        End Sub
        Public Sub New(ByVal inAnnot As cCallOut2D, ByVal inPlins As cPolyLines2D)
            Me.New(True)
            ' The callout passed in is stored by reference, replacing the one created by the
            ' initializer, while inPlins is added into the item's own fresh Lines collection.
            CallOut = inAnnot
            Lines.Add(inPlins)
        End Sub
        Public Sub New(ByVal inAnnot As cCallOut2D, ByVal inDots As cPoints2D)
            Me.New(True)
            CallOut = inAnnot
            ' Dots follow the same pattern: the callout is stored as given and the points are
            ' added to the new Dots collection.
            Dots.Add(inDots)
        End Sub
        'methods
        Public Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As ZENLELIX.LorvoLix.Gr2D.cGraphicViewerGDI) Implements iGraphicEntity2D.Draw2D
            ' Parts are painted in this order, so dots and dimension lines are drawn over the
            ' lines and the callout where they overlap.
            CallOut.Draw2D(inPaper, inViewer)
            Lines.Draw2D(inPaper, inViewer)
            Dots.Draw2D(inPaper, inViewer)
            DimLines.Draw2D(inPaper, inViewer)
        End Sub
        Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As ZENLELIX.LorvoLix.Common.FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile
            CallOut.WriteToGraphicFile(inGRF)
            Lines.WriteToGraphicFile(inGRF)
            Dim nL As Integer
            Dim nR As Double
            For nL = 1 To Dots.Count
                ' Dots are written as circles of radius Dia/2, so a dot with Dia 0.25 gets radius
                ' 0.125. When Dia is 0, the radius falls back to half the application's current
                ' arrow size, so an arrow size of 0.1 gives 0.05.
                nR = Dots(nL).Dia / 2
                If nR = 0 Then
                    nR = xApp.App.CurrentArrowSizeInInch / 2
                End If
                inGRF.WriteCircle2D(Dots(nL), nR, Dots(nL).DrawProps)
            Next
            DimLines.WriteToGraphicFile(inGRF)
        End Function
        Public Sub WriteToXML(ByRef inFile As ZENLELIX.LorvoLix.Common.cXMLFile, ByVal inTabs As Integer) Implements iGraphicEntity2D.WriteToXML
            ' Sets the child node names to exactly the tags that ReadFromXML dispatches on;
            ' DimLines is written under its own XMLTag, and ReadFromXML recognises it only as
            ' "DimLines".
            CallOut.XMLTag = "Callout"
            Lines.XMLTag = "Lines"
            Dots.XMLTag = "Dots"
            inFile.WriteNodeStart("RebarCall", inTabs)
            ' ParentTag is the only plain field written; LevelID and Alive are not stored, and
            ' reading sets Alive back to True.
            inFile.WriteValueLine("ParentTag", ParentTag, inTabs + 1)
            CallOut.WriteToXML(inFile, inTabs + 1)
            Lines.WriteToXML(inFile, inTabs + 1)
            Dots.WriteToXML(inFile, inTabs + 1)
            DimLines.WriteToXML(inFile, inTabs + 1)
            inFile.WriteNodeEnd("RebarCall", inTabs)
        End Sub
        Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
        End Sub
        ''' <summary>
        ''' Only the two end segments of each polyline are adjusted, by replacing an end point with
        ''' an end of the piece returned by inPg.ClipLine. Interior vertices, dots, the callout and
        ''' dimension lines are left as they are.
        ''' </summary>
        Public Sub Clip(ByVal inPg As cPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
            Dim aBdr As New sBounds2D(0)
            inPg.UpdateBounds(aBdr)
            'Check the points of the polylines
            For iI As Integer = 1 To Lines.Count
                Dim nPtCount As Integer = Lines(iI).Points.Count
                ' Polylines with fewer than two points are skipped; with exactly two points, the
                ' start and end checks both look at the same single segment.
                If nPtCount > 1 Then
                    Dim bS As Boolean = inPg.CheckPointInside(Lines(iI).Points(1))
                    Dim bE As Boolean = inPg.CheckPointInside(Lines(iI).Points(2))
                    'check for the first line segment
                    If Not bS And bE Then
                        Dim aLn1 As New cLine2D(Lines(iI).Points(1), Lines(iI).Points(2))
                        Dim aLns1 As cLines2D = inPg.ClipLine(aLn1)
                        If aLns1.Count = 1 Then
                            'determine which end of aLns1(1) to assign to the first point
                            If Lines(iI).Points(2).CheckOnPoint(aLns1(1).Pt2) Then
                                Lines.PLines(iI).Points.Points(1) = aLns1(1).Pt1
                            Else
                                Lines.PLines(iI).Points.Points(1) = aLns1(1).Pt2
                            End If
                        End If
                    End If
                    'check for the last line segment
                    bS = inPg.CheckPointInside(Lines(iI).Points(nPtCount - 1))
                    bE = inPg.CheckPointInside(Lines(iI).Points(nPtCount))
                    ' This mirrors the start case: the last point moves only when the
                    ' second-to-last point is inside and the last point is outside.
                    If bS And Not bE Then
                        Dim aLn1 As New cLine2D(Lines(iI).Points(nPtCount - 1), Lines(iI).Points(nPtCount))
                        Dim aLns1 As cLines2D = inPg.ClipLine(aLn1)
                        If aLns1.Count = 1 Then
                            'determine which end of aLns1(1) to assign to the last point
                            If Lines(iI).Points(nPtCount - 1).CheckOnPoint(aLns1(1).Pt1) Then
                                Lines.PLines(iI).Points.Points(nPtCount) = aLns1(1).Pt2
                            Else
                                Lines.PLines(iI).Points.Points(nPtCount) = aLns1(1).Pt1
                            End If
                        End If
                    End If
                End If
            Next iI
        End Sub
        Public Sub Clip(ByVal inRect As cRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
        End Sub
        Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis
        End Sub
        Public Sub FlipAboutLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.FlipAboutLine
        End Sub
        ''' <summary>
        ''' Starts from sBounds2D(0) and takes in lines, dots and dimension lines; unlike
        ''' UpdateBounds, it does not include the callout.
        ''' </summary>
        Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds
            Dim aBound As New sBounds2D(0)
            Lines.UpdateBounds(aBound)
            Dots.UpdateBounds(aBound)
            DimLines.UpdateBounds(aBound)
            Return aBound
        End Function
        ''' <summary>
        ''' Every transform is passed to all four parts in the same order, so the callout keeps its
        ''' position relative to the geometry it annotates.
        ''' </summary>
        Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Move
            CallOut.Move(inDx, inDy)
            Lines.Move(inDx, inDy)
            Dots.Move(inDx, inDy)
            DimLines.Move(inDx, inDy)
        End Sub
        Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntity2D.Rotate
            CallOut.Rotate(inAngle)
            Lines.Rotate(inAngle)
            Dots.Rotate(inAngle)
            DimLines.Rotate(inAngle)
        End Sub
        Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntity2D.Rotate
            CallOut.Rotate(inCX, inCY)
            Lines.Rotate(inCX, inCY)
            Dots.Rotate(inCX, inCY)
            DimLines.Rotate(inCX, inCY)
        End Sub
        Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Scale
            CallOut.Scale(inDx, inDy)
            Lines.Scale(inDx, inDy)
            Dots.Scale(inDx, inDy)
            DimLines.Scale(inDx, inDy)
        End Sub
        Public Sub ScaleToFitInRectangle(ByVal inRect As cRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle
        End Sub
        ''' <summary>
        ''' Returns True on the first hit, testing the callout, then the polylines, dots and
        ''' dimension lines; when nothing is hit, the function ends without a Return and yields
        ''' False.
        ''' </summary>
        Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint
            If CallOut.SelectAtPoint(inX, inY) Then
                Return True
            End If
            For nL As Integer = 1 To Lines.Count
                If Lines(nL).SelectAtPoint(inX, inY) Then
                    Return True
                End If
            Next
            Dim aDot As sPoint2D
            For nL As Integer = 1 To Dots.Count
                aDot = Dots(nL)
                If aDot.SelectAtPoint(inX, inY) Then
                    Return True
                End If
            Next
            For nL As Integer = 1 To DimLines.Count
                If DimLines(nL).SelectAtPoint(inX, inY) Then
                    Return True
                End If
            Next
        End Function
        Public Function SelectInRectangle(ByVal inRect As cRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle
        End Function
        ''' <summary>
        ''' Unlike GetBounds, this includes the callout, and it extends the bound passed in rather
        ''' than starting a new one.
        ''' </summary>
        Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds
            Lines.UpdateBounds(inBound)
            Dots.UpdateBounds(inBound)
            CallOut.UpdateBounds(inBound)
            DimLines.UpdateBounds(inBound)
        End Sub
        ''' <summary>
        ''' Rotates by the negative of the line angle and then translates to the line's start;
        ''' AlignFromLineToOrigin applies the opposite translation and rotation in reverse order.
        ''' The order matters because rotation and translation do not commute in general.
        ''' </summary>
        Public Sub AlignFromOriginToLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.AlignFromOriginToLine
            Rotate(-inLine.AngleDeg)
            Move(inLine.Pt1.X, inLine.Pt1.Y)
        End Sub
        Public Sub AlignFromLineToOrigin(ByVal inRefLine As cLine2D) Implements iGraphicEntity2D.AlignFromLineToOrigin
            Move(-inRefLine.Pt1.X, -inRefLine.Pt1.Y)
            Rotate(inRefLine.AngleDeg)
        End Sub
        Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As ZENLELIX.LorvoLix.Common.FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile
            Return Nothing
        End Function
        ''' <summary>
        ''' Each known child tag hands the file cursor to that part, which reads up to its own
        ''' closing tag; unknown tags are skipped, and reaching inEndTag marks the item alive.
        ''' </summary>
        Public Sub ReadFromXML(ByRef inFile As ZENLELIX.LorvoLix.Common.cXMLFile, ByVal inEndTag As String) Implements iGraphicEntity2D.ReadFromXML
            Do While Not inFile.EOF
                inFile.ReadNextLine()
                Select Case inFile.TagText
                    Case "ParentTag" : ParentTag = inFile.ValString
                    Case "Callout" : CallOut.ReadFromXML(inFile, "/Callout")
                    Case "Lines" : Lines.ReadFromXML(inFile, "/Lines")
                    Case "Dots" : Dots.ReadFromXML(inFile, "/Dots")
                    Case "DimLines" : DimLines.ReadFromXML(inFile, "/DimLines")
                    Case inEndTag : Alive = True : Exit Do
                End Select
            Loop
        End Sub
        ''' <summary>
        ''' Reads come from the callout only, but a write also reaches every dimension line;
        ''' polylines and dots keep their own text properties.
        ''' </summary>
        Public Property TextProperties As sTextProperties Implements iGraphicEntity2D.TextProperties
            Get
                Return CallOut.TextProperties
            End Get
            Set(value As sTextProperties)
                CallOut.TextProperties = value
                For nJ As Integer = 1 To DimLines.Count()
                    DimLines(nJ).TextProperties = value
                Next nJ
            End Set
        End Property
        ''' <summary>
        ''' The item holds no arrowheads: reads return Nothing and writes are discarded, and
        ''' AssignPropsFromDisplayTag sets arrowheads on the callout instead.
        ''' </summary>
        Public Property ArrowEnd As sArrowHead Implements iGraphicEntity2D.ArrowEnd
            Get
                Return Nothing
            End Get
            Set(Value As sArrowHead)
            End Set
        End Property
        Public Property ArrowStart As sArrowHead Implements iGraphicEntity2D.ArrowStart
            Get
                Return Nothing
            End Get
            Set(Value As sArrowHead)
            End Set
        End Property
        ''' <summary>
        ''' Draw properties and DisplayTag both live on the callout, so setting them on the item
        ''' affects only the callout.
        ''' </summary>
        Public Property DrawProperties As sDrawProperties Implements iGraphicEntity2D.DrawProperties
            Get
                Return CallOut.DrawProps
            End Get
            Set(value As sDrawProperties)
                CallOut.DrawProps = value
            End Set
        End Property
        Public Property DisplayTag As String Implements iGraphicEntity2D.DisplayTag
            Get
                Return CallOut.DispTag
            End Get
            Set(value As String)
                CallOut.DispTag = value
            End Set
        End Property
        ''' <summary>
        ''' Starts from a new item whose parts already exist and lets xApp.CloneObject fill it from
        ''' this one.
        ''' </summary>
        Public Function Duplicate() As cLineDotCall
            Dim nNew As New cLineDotCall
            xApp.CloneObject(Me, nNew)
            Return nNew
        End Function
        ''' <summary>
        ''' Returns PartailMatch when the callouts match and None otherwise, including when obj is
        ''' not a cLineDotCall, because the failed cast is caught and ignored. It gives no ordering,
        ''' and RemoveDuplicates compares items through xApp.CompareObjectsMatch rather than this
        ''' method.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            Dim nRes As ObjectCompareResults = ObjectCompareResults.None
            Try
                Dim aOther As cLineDotCall = DirectCast(obj, cLineDotCall)
                If xApp.CompareObjectsMatch(Me.CallOut, aOther.CallOut) Then
                    nRes = ObjectCompareResults.PartailMatch
                End If
            Catch exc As Exception
            End Try
            Return nRes
        End Function
        Public Function EntityType() As String Implements iGraphicEntity2D.EntityType
            Return GraphicEntityTypes.LineDotCallout
        End Function
        ''' <summary>
        ''' Wraps the public Alive field, so both names read and write the same flag.
        ''' </summary>
        Public Property IsAlive As Boolean Implements iGraphicEntity2D.IsAlive
            Get
                Return Alive
            End Get
            Set(Value As Boolean)
                Alive = Value
            End Set
        End Property
        Public Property Tag As String Implements iGraphicEntity2D.Tag
            Get
                Return ""
            End Get
            Set(Value As String)
            End Set
        End Property
        Public Property Edited As Boolean Implements iGraphicEntity2D.Edited
            Get
                Return False
            End Get
            Set(Value As Boolean)
            End Set
        End Property
        Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious
        End Sub
    End Class
End Namespace
