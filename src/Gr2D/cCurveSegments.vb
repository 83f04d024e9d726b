' Keeps a 1-based array of curve segments and exposes it through the 2D graphic-entity collection
' interface and the stream file interface. Slot 0 is never used, so the array's upper bound is the
' segment count, and every loop, resize and reader relies on this. The transforms pass straight
' through to each segment, and the two persistence paths mirror each other: WriteToXML is read
' back by ReadFromXML, and WriteSelf is read back by ReadSelf. XMLTag is shared by both writers.
Imports ZENLELIX.ZENLELIXCommon

Namespace Gr2D

  <ZENLELIX.ZENLELIXCommon.cClassIDAttribute("271c51b6-7f08-449c-a999-da68384ac6c9")> Public Class cCurveSegments
    Implements iGraphicEntities2D, ZENLELIX.ZENLELIXCommon.IFileIO

    Public Function Initialize() As Boolean Implements IFileIO.Initialize
      Return True
    End Function
    
    Public ReadOnly Property CanSkip As Boolean Implements IFileIO.CanSkip
      Get
        Return False
      End Get
    End Property
    
    Public ReadOnly Property ClassID() As String Implements IFileIO.ClassID
      Get
        ' The class ID is the runtime type's full name, the same string WriteSelf passes to
        ' WriteStart.
        Return Me.GetType.ToString
      End Get
    End Property
    
    Public Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) Implements iGraphicEntities2D.Draw2D
    
    End Sub
    
    Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As Common.ClipReturnTypes) Implements iGraphicEntities2D.Clip
    
    End Sub
    
    Public Sub Clip(ByVal inPg As cPolygon2D, ByVal inRetain As Common.ClipReturnTypes) Implements iGraphicEntities2D.Clip
    
    End Sub
    
    Public Sub Clip(ByVal inRect As cRectangle2D, ByVal inRetain As Common.ClipReturnTypes) Implements iGraphicEntities2D.Clip
    
    End Sub
    
    Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.CopyCurrentToPrevious
    
    End Sub
    
    Public Sub FlipAboutAxis(ByVal inAxis As Common.FlipAxisTypes, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutAxis
    
    End Sub
    
    Public Sub FlipAboutLine(ByVal inLine As cLine2D, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutLine
    
    End Sub
    
    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntities2D.Rotate
      ' Segments whose CurveType is None are left untouched, and the same filter is applied in the
      ' other Rotate overload and in Move.
      For i As Integer = 1 To Count()
        If Me.Items(i).CurveType <> Common.CurveTypes.None Then Me.Items(i).Rotate(inAngle)
      Next
    End Sub
    
    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntities2D.Rotate
      For i As Integer = 1 To Count()
        If Me.Items(i).CurveType <> Common.CurveTypes.None Then Me.Items(i).Rotate(inCX, inCY)
      Next
    End Sub
    
    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Scale
      ' Unlike Rotate and Move, Scale does not check CurveType, so segments of type None are
      ' scaled too.
      For i As Integer = 1 To Count()
        Me.Items(i).Scale(inDx, inDy)
      Next
    End Sub
    
    Public Sub ScaleToFitInRectangle(ByVal inRect As cRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntities2D.ScaleToFitInRectangle
    
    End Sub
    
    Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As Common.FunctionResponse Implements iGraphicEntities2D.WriteToGraphicFile
      
    End Function
    
    Public Sub WriteToXML(ByRef inFile As Common.cXMLFile, ByVal inTabs As Integer) Implements iGraphicEntities2D.WriteToXML
      ' An unset tag falls back to "CurveSegments" and is stored back into XMLTag, so later writes
      ' and WriteSelf reuse it.
      If XMLTag = "" Then XMLTag = "CurveSegments"
      Dim lCount As Integer = Count()

      With inFile
        .WriteNodeStart(XMLTag, inTabs)
        ' Count comes before the segments so ReadFromXML can size the array before the first
        ' CurveSegment node arrives.
        .WriteValueLine("Count", lCount, inTabs + 1)
        For i As Integer = 1 To lCount
          Me.Items(i).WriteToXML(inFile, inTabs + 1, "CurveSegment")
        Next
        .WriteNodeEnd(XMLTag, inTabs)
      End With
    End Sub
    
    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntities2D.UpdateBounds
    
    End Sub
    
    Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As Common.FunctionResponse Implements iGraphicEntities2D.ReadFromGraphicFile
      
    End Function
    
    Public Sub ReadFromXML(ByRef inFile As Common.cXMLFile, ByVal inEndTag As String) Implements iGraphicEntities2D.ReadFromXML
      Dim lCount As Integer
      Dim i As Integer
      ' Reads line by line until EOF or the caller's end tag, dispatching on each line's tag text.
      While inFile.EOF = False
        inFile.ReadNextLine()
        Select Case inFile.TagText
          Case ("Count")
            lCount = inFile.ValInteger
            ' Replaces the array, so any segments held before reading are dropped.
            ReDim Me.Items(lCount)
          Case ("CurveSegment")
            i += 1
            ' If more segments arrive than Count announced, or Count never came, the array grows
            ' by 10 slots at a time. For example, with Count 2 the third segment raises the bound
            ' to 12, and the end tag then trims it back to 3.
            If i > lCount Then
              lCount += 10
              ReDim Preserve Me.Items(lCount)
            End If
            Me.Items(i) = New cCurveSegment
            ' The segment consumes lines up to its own closing tag, so this loop resumes after it.
            Me.Items(i).ReadFromXML(inFile, inFile.TagTextEnd)
          Case (inEndTag)
            ' Trims any spare slots added by the growth step, so Count() equals the number of
            ' segments actually read.
            ReDim Preserve Me.Items(i)
            Exit While
        End Select
      End While
    End Sub
    
#Region "   File I/O Methods"

    Friend Sub ReadSelf(stream As ZENLELIX.ZENLELIXCommon.IStreamRead)
      Dim lClassVersion As Integer
      Dim lItemsCount As Integer
      Dim lTempString As String
      Dim i As Integer

      If (stream Is Nothing) Then Throw New cException(cException.eType.ArgumentNullException)

      With stream
        .ReadStart()
        .Read("ClassVersion", lClassVersion)
        ' Only ClassVersion 1 is accepted; zero, negatives and anything newer throw before any
        ' field is read.
        If lClassVersion <= 0 OrElse lClassVersion > 1 Then
          Throw New cException(cException.eType.NotSupportedVersionException)
        End If

        If lClassVersion <= 1 Then
          lItemsCount = 0
          lTempString = ""

          ' Fields are read in the same order WriteSelf writes them: tag, count, then each
          ' segment.
          .Read("XMLTag", Me.XMLTag)
          .Read("ItemsCount", lItemsCount)
          ' The array upper bound becomes the ItemsCount read from the stream, and the loop fills
          ' indices 1 to ItemsCount.
          ReDim Items(lItemsCount)

          For i = 1 To lItemsCount
            Me.Items(i) = New cCurveSegment
            Me.Items(i).ReadSelf(stream)
          Next
        Else
          Throw New cException(cException.eType.NotSupportedVersionException)
        End If
        .ReadEnd()
      End With
    End Sub
    Private Sub IFileIO_ReadSelf(stream As ZENLELIX.ZENLELIXCommon.IStreamRead) Implements ZENLELIX.ZENLELIXCommon.IFileIO.ReadSelf
      Me.ReadSelf(stream)
    End Sub

    Friend Sub WriteSelf(stream As ZENLELIX.ZENLELIXCommon.IStreamWrite)
      Dim i As Integer

      If stream Is Nothing Then Throw New cException(cException.eType.ArgumentNullException)

      With stream
        .WriteStart(Me.GetType.ToString)
        ' The version number written here must stay within the range ReadSelf accepts.
        .Write("ClassVersion", 1)                              'initial version
        .Write("XMLTag", XMLTag)
        .Write("ItemsCount", Count())

        ' Writes the used slots from index 1, so ItemsCount is Count().
        For i = 1 To Count()
          Me.Items(i).WriteSelf(stream)
        Next
        .WriteEnd()
      End With
    End Sub
    Private Sub IFileIO_WriteSelf(stream As ZENLELIX.ZENLELIXCommon.IStreamWrite) Implements ZENLELIX.ZENLELIXCommon.IFileIO.WriteSelf
      Me.WriteSelf(stream)
    End Sub

#End Region

    Public Items() As cCurveSegment
    Public XMLTag As String

    Public Sub New()
      ' Only the unused slot 0 exists, so Count() returns 0.
      ReDim Me.Items(0)
    End Sub
    Public Sub New(ByVal inCount As Integer)

      ' Fills slots 1 to inCount with new segments, leaving slot 0 empty.
      ReDim Me.Items(inCount)
      For i As Integer = 1 To inCount
        Me.Items(i) = New cCurveSegment
      Next

    End Sub

    Public Sub Add(ByVal inLins As cCurveSegments)
      Dim lCount As Integer = inLins.Count
      Dim i As Integer
      Dim lBase As Integer

      lBase = Me.Count
      ' Grows the array to hold both sets. For example, 2 existing plus 3 incoming gives an upper
      ' bound of 5, and the incoming items 1 to 3 land in slots 3 to 5.
      ReDim Preserve Me.Items(lBase + lCount)
      For i = 1 To lCount
        ' Stores the incoming collection's items as they are rather than calling Duplicate on
        ' them.
        Me.Items(lBase + i) = inLins.Items(i)
      Next

    End Sub

    Public Sub Add(ByVal inLin As cCurveSegment)
      Dim i As Integer = Me.Count

      ' Extends the upper bound by one, so the new segment becomes the last item and Count() rises
      ' by one.
      ReDim Preserve Me.Items(i + 1)
      Me.Items(i + 1) = inLin

    End Sub

    Public Function Duplicate() As cCurveSegments
      ' Starts as an empty collection with only slot 0, which is what gets returned when this
      ' collection has no segments.
      Dim retval As New cCurveSegments(0)

      If Me.Count > 0 Then
        ReDim retval.Items(Me.Count)
        For i As Integer = 1 To Me.Count
          ' Each segment is copied through its own Duplicate, so changes to the result do not go
          ' through this collection's items.
          retval.Items(i) = Me.Items(i).Duplicate
        Next
      End If
      Return retval
    End Function

    Public Sub AssignDispTag(inTag As String) Implements iGraphicEntities2D.AssignDispTag

    End Sub

    Public Function Count() As Integer Implements iGraphicEntities2D.Count
      If Me.Items IsNot Nothing Then
        ' Returns the upper bound rather than Length, since slot 0 is unused. Items(0 To 3)
        ' therefore counts as 3 segments.
        Return Me.Items.GetUpperBound(0)
      Else
        Return 0
      End If
    End Function

    Public Function Item(Index As Integer) As iGraphicEntity2D Implements iGraphicEntities2D.Item

    End Function

    Public Sub Move(inDx As Double, inDy As Double) Implements iGraphicEntities2D.Move
      For i As Integer = 1 To Count()
        If Me.Items(i).CurveType <> Common.CurveTypes.None Then Me.Items(i).Move(inDx, inDy)
      Next
    End Sub

    Public Function RemoveDuplicates() As Common.FunctionResponse Implements iGraphicEntities2D.RemoveDuplicates

    End Function

    Public Sub SetItem(Index As Integer, inVal As iGraphicEntity2D) Implements iGraphicEntities2D.SetItem

    End Sub

    Public Sub SetItemArrowProperties(Index As Integer, inAr1 As sArrowHead, inAr2 As sArrowHead) Implements iGraphicEntities2D.SetItemArrowProperties

    End Sub

    Public Sub SetItemDrawProperties(Index As Integer, inProps As sDrawProperties) Implements iGraphicEntities2D.SetItemDrawProperties

    End Sub

    Public Sub SetItemTextProperties(Index As Integer, inProps As sTextProperties) Implements iGraphicEntities2D.SetItemTextProperties

    End Sub

    Public Sub Clear() Implements iGraphicEntities2D.Clear
      ' Drops all segments and leaves only slot 0, the same state New() produces.
      ReDim Me.Items(0)
    End Sub
  End Class
End Namespace
