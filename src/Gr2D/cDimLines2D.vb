' Holds a one-based array of 2D dimension lines and applies each drawing, transform, bounds and
' save operation to every element in turn. Slot 0 is never used, so the array's upper bound is the
' element count, and Count() reads it that way. The default property and both Add overloads grow
' the array with ReDim Preserve. WriteToXML and ReadFromXML use a matching layout: a Count value
' line followed by one DimLine node per live entry.
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.ZENLELIXCommon.SaveData
Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.LorvoLix.Gr2D

Namespace Gr2D
    <cClassID("8a2732ff-f43c-4d66-a3d6-f8ee0673fd01")> _
    Public Class cDimLines2D
        Implements iGraphicEntities2D

        ''' <summary>
        ''' Count() is this array's upper bound, so an array of upper bound 3 holds entries 1 to 3.
        ''' </summary>
        Public DimLines() As cDimLine2D 'index begins at 1
        ''' <summary>
        ''' An empty tag is replaced by "DimLines" the first time WriteToXML runs, and the
        ''' replacement stays on this object.
        ''' </summary>
        Public XMLTag As String 'Tag to be used when writing to XML file

        ''' <summary>
        ''' Leaves only the unused slot 0, so Count() is 0.
        ''' </summary>
        Public Sub New()
            ReDim DimLines(0)
        End Sub

        ''' <summary>
        ''' Each of slots 1 to inCount gets a new cDimLine2D, so the loops below can call into every
        ''' slot straight away.
        ''' </summary>
        Public Sub New(ByVal inCount As Integer)
            ReDim DimLines(inCount)
            For I As Integer = 1 To inCount
                DimLines(I) = New cDimLine2D
            Next I
        End Sub

        ''' <summary>
        ''' Only Alive entries are drawn, while Move, Rotate, Scale and the other loops act on every
        ''' entry, whether Alive or not.
        ''' </summary>
        Public Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As ZENLELIX.LorvoLix.Gr2D.cGraphicViewerGDI) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntities2D.Draw2D
            For I As Integer = 1 To Count()
                'Call the draw routine of each dimensionLine
                If DimLines(I).Alive Then
                    DimLines(I).Draw2D(inPaper, inViewer)
                End If
            Next I
        End Sub

        ''' <summary>
        ''' The loops from here on call each slot without a Nothing check, so every slot 1 to
        ''' Count() must hold an object.
        ''' </summary>
        Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntities2D.Move

            'Move each dimensionline
            For I As Integer = 1 To Count()
                DimLines(I).Move(inDx, inDy)
            Next I
        End Sub

        Public Sub Rotate(ByVal inAngle As Double) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntities2D.Rotate

            'Rotate each dimensionline featured in the collection.
            For I As Integer = 1 To Count()
                DimLines(I).Rotate(inAngle)
            Next I
        End Sub

        Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntities2D.Rotate

            'Rotate each dimensionline of Me about a given point
            For I As Integer = 1 To Count()
                DimLines(I).Rotate(inCX, inCY)
            Next I
        End Sub

        Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntities2D.Scale

            'Scale the dimension line

            For I As Integer = 1 To Count()
                DimLines(I).Scale(inDx, inDy)
            Next I
        End Sub

        ''' <summary>
        ''' inBound is passed ByRef through every entry, so each one can widen the bounds left by
        ''' the entries before it.
        ''' </summary>
        Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntities2D.UpdateBounds

            'Load the current bounds with the contents of this dimensionline.
            For I As Integer = 1 To Count()
                DimLines(I).UpdateBounds(inBound)
            Next I
        End Sub

        Public Sub Clip(ByVal inBounds As ZENLELIX.LorvoLix.Gr2D.sBounds2D, ByVal inRetain As ZENLELIX.LorvoLix.Common.ClipReturnTypes) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntities2D.Clip

            'Clip the dimline to within the supplied extends.

        End Sub

        Public Sub Clip(ByVal inPg As ZENLELIX.LorvoLix.Gr2D.cPolygon2D, ByVal inRetain As ZENLELIX.LorvoLix.Common.ClipReturnTypes) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntities2D.Clip

            'Clip DimensionLine to supplied polygon


        End Sub

        Public Sub Clip(ByVal inRect As ZENLELIX.LorvoLix.Gr2D.cRectangle2D, ByVal inRetain As ZENLELIX.LorvoLix.Common.ClipReturnTypes) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntities2D.Clip


        End Sub

        ''' <summary>
        ''' Only inAxis is passed to each entry.
        ''' </summary>
        Public Sub FlipAboutAxis(ByVal inAxis As ZENLELIX.LorvoLix.Common.FlipAxisTypes, ByVal inFlipAsGroup As Boolean) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntities2D.FlipAboutAxis

            'flip each dimension of the collection about the axis
            For I As Integer = 1 To Count
                DimLines(I).FlipAboutAxis(inAxis)
            Next I
        End Sub

        Public Sub FlipAboutLine(ByVal inLine As ZENLELIX.LorvoLix.Gr2D.cLine2D, ByVal inFlipAsGroup As Boolean) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntities2D.FlipAboutLine

            'Flip the dimension line about the supplied line

        End Sub

        Public Sub ScaleToFitInRectangle(ByVal inRect As ZENLELIX.LorvoLix.Gr2D.cRectangle2D, ByVal inKeepAspect As Boolean) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntities2D.ScaleToFitInRectangle

            'Scale the dimension line to fit into a given extents
        End Sub

        ''' <summary>
        ''' Index goes straight into the array with no range check, so an index above Count() raises
        ''' an error here.
        ''' </summary>
        Public Sub SetItemDrawProperties(ByVal Index As Integer, ByVal inProps As sDrawProperties) Implements iGraphicEntities2D.SetItemDrawProperties
            'Set the draw properties
            DimLines(Index).DrawProps = inProps

        End Sub

        ''' <summary>
        ''' The Count written includes entries that are not Alive, while only Alive ones are written
        ''' as nodes. ReadFromXML therefore trims the array to the number of nodes it actually
        ''' reads.
        ''' </summary>
        Public Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) Implements iGraphicEntities2D.WriteToXML
            If XMLTag = "" Then
                XMLTag = "DimLines" 'set a default value if none is found
            End If

            'write to XML file in order to save. 
            Dim iCnt As Integer = Count()
            With inFile
                .WriteNodeStart(XMLTag, inTabs)
                .WriteValueLine("Count", iCnt, inTabs + 1)

                'Start looping the dimensionline array and write each dimension.
                For i As Integer = 1 To iCnt
                    If DimLines(i).Alive Then
                        DimLines(i).WriteToXML(inFile, inTabs + 1)
                    End If
                Next i
                .WriteNodeEnd(XMLTag, inTabs)
            End With 'inFile
        End Sub

        ''' <summary>
        ''' Reads lines until inEndTag or "/DimLines" is met, or until the file ends. Lines with
        ''' other tags, including "Caption", are passed over.
        ''' </summary>
        Public Sub ReadFromXML(ByRef inFile As LorvoLix.Common.cXMLFile, ByVal inEndTag As String) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntities2D.ReadFromXML
            Dim i As Integer
            Dim iCnt As Integer
            While Not (inFile.EOF())
                inFile.ReadNextLine()
                Select Case inFile.TagText
                    Case "Caption"
                    Case "Count"
                        iCnt = inFile.ValInteger
                        ' Discards any entries already held and sizes the array to the stored
                        ' count.
                        ReDim DimLines(iCnt)
                    Case "DimLine"
                        i = i + 1
                        ' When more DimLine nodes arrive than Count announced, the array grows ten
                        ' slots at a time. For example, with Count 2, the third node grows the
                        ' array to 12 slots.
                        If i > iCnt Then
                            iCnt = iCnt + 10
                            ReDim Preserve DimLines(iCnt)
                        End If
                        ' Each entry reads its own lines up to "/DimLine", so this loop resumes
                        ' after that node.
                        DimLines(i) = New cDimLine2D("")
                        DimLines(i).ReadFromXML(inFile, "/DimLine")
                    Case inEndTag, "/DimLines"
                        'End Load of Data Template
                        If i < iCnt Then
                            ReDim Preserve DimLines(i)
                        End If
                        Exit Sub 'Return to Reading Routine.
                End Select


            End While
        End Sub

        Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As ZENLELIX.LorvoLix.Common.FunctionResponse Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntities2D.ReadFromGraphicFile

            'Not definite yet.
        End Function

        Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As ZENLELIX.LorvoLix.Common.FunctionResponse Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntities2D.WriteToGraphicFile
            'Write individual dimensionlines.

            For I As Integer = 1 To Count()
                If DimLines(I).Alive Then
                    DimLines(I).WriteToGraphicFile(inGRF)
                End If
            Next I
        End Function

        ''' <summary>
        ''' Indexes 1 to Count() return the stored entry. Any other index returns Nothing instead of
        ''' raising an error.
        ''' </summary>
        Default Public Property DimLine(ByVal Index As Integer) As cDimLine2D
            Get
                If Index > 0 And Index <= Count() Then
                    DimLine = DimLines(Index)
                Else
                    DimLine = Nothing
                End If

            End Get
            Set(ByVal value As cDimLine2D)
                If Index > 0 And Index <= Count() Then
                    DimLines(Index) = value
                ElseIf Index > Count() Then
                    ReDim Preserve DimLines(Index)
                    DimLines(Index) = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Entries are taken through inLins' default property without calling Duplicate, so the
        ''' appended slots hold whatever that property returns.
        ''' </summary>
        Public Sub Add(ByVal inLins As cDimLines2D)
            'Adds another collection ot this dimline collection
            Dim anAddCnt As Integer = inLins.Count()
            Dim iCnt As Integer = Count()

            ' Grows the array once for the whole batch. For example, 3 entries plus 2 gives upper
            ' bound 5, and the new entries land in slots 4 and 5.
            ReDim Preserve DimLines(iCnt + anAddCnt)

            For AddI As Integer = 1 To anAddCnt
                DimLines(iCnt + AddI) = inLins(AddI)
            Next AddI
        End Sub

        Public Sub Add(ByVal inLin As cDimLine2D)

            Dim iCnt As Integer = Count()
            ' Appends after the current last slot, so Count() rises by exactly one.
            ReDim Preserve DimLines(iCnt + 1)

            DimLines(iCnt + 1) = inLin
        End Sub

        ''' <summary>
        ''' Builds a new collection and calls Duplicate on each entry, so every slot 1 to the upper
        ''' bound must hold an object.
        ''' </summary>
        Public Function Duplicate() As cDimLines2D

            Dim anHi As Integer
            Dim aExOb As New cDimLines2D(0)

            'Duplicate dimline should be ok too.
            If Not (DimLines Is Nothing) Then
                anHi = DimLines.GetUpperBound(0)
                ' Sizes the copy to the same upper bound before filling it, so both collections
                ' report the same Count().
                ReDim aExOb.DimLines(anHi)
                For i As Integer = 1 To anHi
                    aExOb.DimLines(i) = DimLines(i).Duplicate()
                Next i
                'We can assign the tag directly like this
                aExOb.XMLTag = XMLTag

            End If

            Return aExOb

        End Function

        ''' <summary>
        ''' If the array has been set to Nothing, this recreates the empty one-slot array. Every
        ''' method that loops to Count() therefore never sees Nothing here.
        ''' </summary>
        Public Function Count() As Integer Implements iGraphicEntities2D.Count
            If Not (DimLines Is Nothing) Then
                Count = DimLines.GetUpperBound(0)
            Else
                ReDim DimLines(0)
                Count = 0
            End If

        End Function

        ''' <summary>
        ''' Goes through the default property, so an out-of-range index returns Nothing.
        ''' </summary>
        Public Function Item(ByVal Index As Integer) As ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntities2D.Item
            Return Me(Index)
        End Function

        Public Function RemoveDuplicates() As ZENLELIX.LorvoLix.Common.FunctionResponse Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntities2D.RemoveDuplicates

            'Does not have to do anything for now since no management of other data.

            RemoveDuplicates = FunctionResponse.OK
        End Function

        ''' <summary>
        ''' Like SetItemDrawProperties, this indexes the array directly with no range check.
        ''' </summary>
        Public Sub SetItemTextProperties(ByVal Index As Integer, ByVal inProps As sTextProperties) Implements iGraphicEntities2D.SetItemTextProperties
            DimLines(Index).TextProps = inProps

        End Sub

        ''' <summary>
        ''' Every entry gets the same tag, whether it is Alive or not.
        ''' </summary>
        Public Sub AssignDispTag(ByVal inTag As String) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntities2D.AssignDispTag

            'Assign the same disptag to all those in this collection
            Dim anHi As Integer = Count()

            For I As Integer = 1 To anHi
                DimLines(I).DisplayTag = inTag
            Next I

        End Sub

        ''' <summary>
        ''' Goes through the default property setter, so an index past the end grows the array.
        ''' </summary>
        Public Sub SetItem(ByVal index As Integer, ByVal inVal As ZENLELIX.LorvoLix.Gr2D.iGraphicEntity2D) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntities2D.SetItem
            Me(index) = inVal
        End Sub

        Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements ZENLELIX.LorvoLix.Gr2D.iGraphicEntities2D.CopyCurrentToPrevious


        End Sub


        ''' <summary>
        ''' Any error is caught and discarded, so a bad index or an empty slot leaves the collection
        ''' as it was. If the error is raised on the second assignment, Arrow1 has already been set.
        ''' </summary>
        Public Sub SetItemArrowProperties(ByVal Index As Integer, ByVal inAr1 As ZENLELIX.LorvoLix.Gr2D.sArrowHead, ByVal inAr2 As ZENLELIX.LorvoLix.Gr2D.sArrowHead) Implements iGraphicEntities2D.SetItemArrowProperties
            Try
                DimLines(Index).Arrow1 = inAr1
                DimLines(Index).Arrow2 = inAr2
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Drops every entry and keeps the unused slot 0, which is the same state as the
        ''' parameterless constructor.
        ''' </summary>
        Public Sub Clear() Implements iGraphicEntities2D.Clear
            ReDim DimLines(0)

        End Sub

    End Class


End Namespace
