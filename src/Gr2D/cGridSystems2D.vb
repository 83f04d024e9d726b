' Holds a set of grid systems in an array used from index 1, with slot 0 left empty, and passes
' drawing, moving, scaling, bounds, display tags and file output on to each element in turn. It
' meets the same entity-collection contract as other 2D groups, so callers can treat the whole set
' as one entity, while rotation, flipping and clipping requests leave the grids unchanged. Saving
' to XML wraps each element's own output in a GridSystems2D node. Reading back appends new
' elements after any already held, until that node or the caller's end tag closes. The stream pair
' writes and checks a class version number around the start and end markers.
Namespace Gr2D
<ZENLELIXCommon.cClassID("1d0bc2bd-b1c7-4b9d-b180-4768b584bd4a")> _
Public Class cGridSystems2D

  Implements iGraphicEntities2D
  Implements ZENLELIXCommon.IFileIO

  ''' <summary>
  ''' Elements sit at indices 1 through the upper bound; the constructor, Add and XML reading never
  ''' fill index 0, so the upper bound equals the element count.
  ''' </summary>
  Public GridSys() As cGridSystem2D
  Public Sub New(ByVal inCount As Int32)
    ' ReDim to inCount gives inCount+1 slots, for example 0..3 for inCount 3, so the loop fills
    ' 1..3 and Count reports 3.
    ReDim GridSys(inCount)
    For lp As Integer = 1 To inCount
      GridSys(lp) = New cGridSystem2D
    Next
  End Sub

  Public Shadows Function Initialize() As Boolean Implements ZENLELIXCommon.IFileIO.Initialize
    Return True
  End Function

  Public ReadOnly Property CanSkip() As Boolean Implements ZENLELIXCommon.IFileIO.CanSkip
    Get
      Return False
    End Get
  End Property

  Public ReadOnly Property ClassID() As String Implements ZENLELIXCommon.IFileIO.ClassID
    Get
      Return Me.GetType.ToString
    End Get
  End Property

  Public Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) Implements iGraphicEntities2D.Draw2D
    For lp As Integer = 1 To Count()
      GridSys(lp).Draw2D(inPaper, inViewer)
    Next
  End Sub

  Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Move
    For lp As Integer = 1 To Count()
      GridSys(lp).Move(inDx, inDy)
    Next
  End Sub

  ''' <summary>
  ''' inBound is passed by reference through every element, so each one can widen the same bounds in
  ''' turn and the caller gets the combined extent.
  ''' </summary>
  Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntities2D.UpdateBounds
    For lp As Integer = 1 To Count()
      GridSys(lp).UpdateBounds(inBound)
    Next
  End Sub

  Public Sub AssignDispTag(ByVal inTag As String) Implements iGraphicEntities2D.AssignDispTag
    For lp As Integer = 1 To Count()
      GridSys(lp).DisplayTag = inTag
    Next
  End Sub

  Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As Common.ClipReturnTypes) Implements iGraphicEntities2D.Clip
    'do nothing
  End Sub

  Public Sub Clip(ByVal inPg As cPolygon2D, ByVal inRetain As Common.ClipReturnTypes) Implements iGraphicEntities2D.Clip
    'do nothing
  End Sub

  Public Sub Clip(ByVal inRect As cRectangle2D, ByVal inRetain As Common.ClipReturnTypes) Implements iGraphicEntities2D.Clip
    'do nothing
  End Sub

  Public Sub FlipAboutAxis(ByVal inAxis As Common.FlipAxisTypes, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutAxis
    'do nothing
  End Sub

  Public Sub FlipAboutLine(ByVal inLine As cLine2D, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutLine
    'do nothing
  End Sub

  Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntities2D.Rotate
    'do nothing
  End Sub

  Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntities2D.Rotate
    'do nothing
  End Sub

  Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Scale
    For lp As Integer = 1 To Count()
      GridSys(lp).Scale(inDx, inDy)
    Next
  End Sub

  Public Sub ScaleToFitInRectangle(ByVal inRect As cRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntities2D.ScaleToFitInRectangle
    'do nothing
  End Sub

  Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As Common.FunctionResponse Implements iGraphicEntities2D.WriteToGraphicFile
    For lp As Integer = 1 To Count()
      GridSys(lp).WriteToGraphicFile(inGRF)
    Next
  End Function

  Public Sub WriteToXML(ByRef inFile As Common.cXMLFile, ByVal inTabs As Int32) Implements iGraphicEntities2D.WriteToXML
    ' This node name must match the closing tag ReadFromXML stops at, or reading would run on to
    ' inEndTag or the end of the file.
    inFile.WriteNodeStart("GridSystems2D", inTabs)

    For lp As Integer = 1 To Count()
      GridSys(lp).WriteToXML(inFile, inTabs + 1)
    Next

    inFile.WriteNodeEnd("GridSystems2D", inTabs)
  End Sub

  Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As Common.FunctionResponse Implements iGraphicEntities2D.ReadFromGraphicFile
  End Function

  Public Sub ReadFromXML(ByRef inFile As Common.cXMLFile, ByVal inEndTag As String) Implements iGraphicEntities2D.ReadFromXML
    ' Starting from the current count makes reading append; with 2 grids held, the first
    ' GridSystem2D tag read goes into index 3.
    Dim li_Temp As Integer = Count()

    Do Until inFile.EOF
      inFile.ReadNextLine()

      Select Case inFile.TagText
        Case "GridSystem2D"
          li_Temp += 1
          ReDim Preserve GridSys(li_Temp)
          ' Each element starts from fixed default margins of 0.05 on every side and an ortho grid
          ' type, then its own reader is handed the file and the matching closing tag, such as
          ' /GridSystem2D, to stop at.
          GridSys(li_Temp) = New cGridSystem2D(New sMargins2D(0.05, 0.05, 0.05, 0.05, False), Common.GridSystemTypes.Ortho, 48)
          GridSys(li_Temp).ReadFromXML(inFile, "/" & inFile.TagText)

        ' Either the collection's own closing tag or the caller's end tag ends the loop; any other
        ' tag is passed over.
        Case "/GridSystems2D", inEndTag
          Exit Do

      End Select
    Loop
  End Sub


  Friend Sub ReadSelf(ByVal stream As ZENLELIXCommon.IStreamRead) Implements ZENLELIXCommon.IFileIO.ReadSelf

    If stream Is Nothing Then
      Throw New ZENLELIXCommon.cException(ZENLELIXCommon.cException.eType.Stream_Null_Dev)
    End If

    With stream

      .ReadStart()

      Dim lVersion As Int32
      .Read("ClassVersion", lVersion)

      ' Only version 1 passes; zero, negative or higher values throw before any further data is
      ' read.
      If lVersion <= 0 OrElse lVersion > 1 Then
        Throw New ZENLELIXCommon.cException(ZENLELIXCommon.cException.eType.Stream_UnknownClassVersion)
      End If

      'read version 1.0

      If lVersion <= 1 Then

        Dim lCount As Int32 = 0
        Dim lTag As String = ""


      Else
        Throw New ZENLELIXCommon.cException(ZENLELIXCommon.cException.eType.Stream_UnknownClassVersion)
      End If

      ' ReadEnd pairs with the ReadStart above, so the stream is left after this object's block.
      .ReadEnd()

    End With
  End Sub

  Friend Sub WriteSelf(ByVal stream As ZENLELIXCommon.IStreamWrite) Implements ZENLELIXCommon.IFileIO.WriteSelf
    If stream Is Nothing Then
      Throw New ZENLELIXCommon.cException(ZENLELIXCommon.cException.eType.Stream_Null_Dev)
    End If

    With stream

      ' The type name written as the start marker is the same string that ClassID returns.
      .WriteStart(Me.GetType.ToString)

      .Write("ClassVersion", 1)

      .WriteEnd()

    End With
  End Sub

  Public Shadows Function Count() As Integer Implements iGraphicEntities2D.Count
    ' The upper bound is used rather than the length because slot 0 is unused; after Clear the
    ' array holds only slot 0, which gives 0.
    If GridSys Is Nothing Then Return 0 Else Return GridSys.GetUpperBound(0)
  End Function

  Public Sub Add(ByVal inGS As cGridSystems2D)
    Dim li_Old As Integer = Count()
    Dim li_New As Integer = inGS.Count

    ' The array grows once to old plus new; the copied entries are references to the same grid
    ' objects, so a change made through either collection shows in both.
    ReDim Preserve GridSys(li_Old + li_New)
    For lp As Integer = 1 To li_New
      GridSys(li_Old + lp) = inGS.GridSys(lp)
    Next

  End Sub

  Public Function GetPlanGridLinesAccrossLine(ByVal inLine As cLine2D) As cGridLines2D
    Dim li_ct As Integer = Count()

    ' The first grid's result becomes the returned object and later grids' lines are added onto
    ' it, so the result merges the lines of all grids.
    For lp As Integer = 1 To li_ct
      If lp = 1 Then
        GetPlanGridLinesAccrossLine = GridSys(lp).GetPlanGridLinesAccrossLine(inLine)
      Else
        GetPlanGridLinesAccrossLine.Add(GridSys(lp).GetPlanGridLinesAccrossLine(inLine))
      End If
    Next

  End Function

  Public Function Item(ByVal Index As Int32) As iGraphicEntity2D Implements iGraphicEntities2D.Item
    ' An out-of-range index, including 0, returns a new default grid instead of failing, and that
    ' grid is not stored in the collection.
    If Index <= Count() And Index > 0 Then
      Return GridSys(Index)
    Else
      Return New cGridSystem2D
    End If
  End Function

  Public Sub SetItemDrawProperties(ByVal Index As Int32, ByVal inProps As sDrawProperties) Implements iGraphicEntities2D.SetItemDrawProperties
    ' There is no range check here, unlike Item, so Index must lie within 1 to Count.
    GridSys(Index).DrawProperties = inProps
  End Sub

  Public Sub SetItemTextProperties(ByVal Index As Int32, ByVal inProps As sTextProperties) Implements iGraphicEntities2D.SetItemTextProperties
    GridSys(Index).TextProperties = inProps
  End Sub

  Public Function RemoveDuplicates() As ZENLELIX.LorvoLix.Common.FunctionResponse Implements iGraphicEntities2D.RemoveDuplicates
    Return ZENLELIX.LorvoLix.Common.FunctionResponse.OK
  End Function

  Public Overloads Sub SetItem(ByVal Index As Int32, ByVal inVal As iGraphicEntity2D) Implements iGraphicEntities2D.SetItem
    ' The array is not grown here, so Index must already lie within the current upper bound.
    GridSys(Index) = inVal
  End Sub

  Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.CopyCurrentToPrevious

  End Sub

  Public Sub SetItemArrowProperties(ByVal Index As Integer, ByVal inAr1 As sArrowHead, ByVal inAr2 As sArrowHead) Implements iGraphicEntities2D.SetItemArrowProperties

  End Sub

  Public Overloads Sub Clear() Implements iGraphicEntities2D.Clear
    ' Only slot 0 remains, so Count returns 0 and the next Add or XML read starts filling again at
    ' index 1.
    ReDim GridSys(0)
  End Sub

End Class
End Namespace
