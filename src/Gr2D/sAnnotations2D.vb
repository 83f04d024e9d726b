Imports System.Drawing
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
'''<summary>
'''Defines an array of cannotations
'''</summary>
<cClassID("4af933f3-19a4-4a6b-a244-7e4a17db9b80")> _
Public Class sAnnotations2D : Implements iGraphicEntities2D
  ''' <summary>
  ''' Items is used from index 1. Slot 0 is never drawn, moved or written, and Count returns the
  ''' upper bound, not the length.
  ''' </summary>
  Public Items() As iGraphicEntity2D
  Public XMLTag As String

  Public Sub New(ByVal inCount As Integer)
    ' This gives slots 0 to inCount, all Nothing until set. The loops here call into Items(i)
    ' without a null check, so every slot from 1 to Count must be filled before drawing, moving or
    ' saving.
    ReDim Items(inCount)
  End Sub
  '''<summary>
  ''' Draws the object to a Graphics object
  '''</summary>
  Public Sub Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) Implements iGraphicEntities2D.Draw2D
    Dim iItem As Int32
    For iItem = 1 To Count()
      ' Only live items are drawn, while the transforms and UpdateBounds also act on dead items.
      If Items(iItem).IsAlive Then Items(iItem).Draw2D(inPaper, inViewer)
    Next
  End Sub
  '''<summary>
  ''' Rotates the object an angle about the origin.
  '''</summary>
  '''<param name="inAngle"></param>
  Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntities2D.Rotate
    Dim iItem As Int32
    For iItem = 1 To Count()
      Items(iItem).Rotate(inAngle)
    Next
  End Sub
  '''<summary>
  ''' Moves the object a displacement of dX,dY
  '''</summary>
  '''<param name="inDx"></param>
  '''<param name="inDy"></param>
  Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Move
    Dim iItem As Int32
    For iItem = 1 To Count()
      Items(iItem).Move(inDx, inDy)
    Next
  End Sub
  '''<summary>
  ''' Rotates about a point 
  '''</summary>
  ''' <param name="inCX"></param>
  ''' <param name="inCY"></param>
  Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntities2D.Rotate
    Dim iItem As Int32
    For iItem = 1 To Count()
      Items(iItem).Rotate(inCX, inCY)
    Next
  End Sub
  '''<summary>
  ''' Scales the object by factors inDx and inDy about an origin of 0,0 in X and Y
  '''</summary>
  '''<param name="inDx"></param>
  '''<param name="inDy"></param>
  Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.Scale
    Dim iItem As Int32
    For iItem = 1 To Count()
      Items(iItem).Scale(inDx, inDy)
    Next
  End Sub
  '''<summary>
  ''' Scales the object to fit just inside of a rectangle.
  '''</summary>
  '''<param name="inRect"></param>
  '''<param name="inKeepAspect"></param>
  Public Sub ScaleToFitInRectangle(ByVal inRect As cRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntities2D.ScaleToFitInRectangle

  End Sub


  '''<summary>
  ''' Clips the object a bounding rectangle.
  '''</summary>
  '''<param name="inBounds"></param>
  Public Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
  End Sub
  '''<summary>
  ''' Clips the object by a polygon.
  '''</summary>
  '''<param name="inPg"></param>
  Public Sub Clip(ByVal inPg As cPolygon2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
  End Sub
  '''<summary>
  ''' Sub to Clip the object by a rectangle
  '''</summary>
  '''<param name="inRect">Rectangle to clip by</param>
  Public Sub Clip(ByVal inRect As cRectangle2D, ByVal inRetain As ClipReturnTypes) Implements iGraphicEntities2D.Clip
  End Sub
  '''<summary>
  ''' Flips the object about an axis of x,y or z
  '''</summary>
  '''<param name="inAxis"></param>
  Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutAxis
  End Sub
  '''<summary>
  ''' Flips about an axis that isn't X,Y or Z.
  '''</summary>
  '''<param name="inLine"></param>
  Public Sub FlipAboutLine(ByVal inLine As cLine2D, ByVal inFlipAsGroup As Boolean) Implements iGraphicEntities2D.FlipAboutLine
  End Sub
  '''<summary>
  ''' Reads the array fromm a cXMLFile.
  '''</summary>
  '''<param name="inFile"></param>
  Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) Implements iGraphicEntities2D.ReadFromXML
    Dim lCount As Int32
    ' Starts with only slot 0, so Count is 0 until an item is read.
    ReDim Items(lCount)
    While Not inFile.EOF()
      inFile.ReadNextLine()
      Select Case inFile.TagText
        Case Is = "Caption" ' Not Used
        Case Is = "Count"
          ' The stored count value is ignored. This ReDim has no Preserve, so items read before
          ' the Count tag are dropped while lCount keeps rising. The tag must therefore come
          ' before any items.
          ReDim Items(lCount)
        Case Is = "Callout"
          lCount += 1
          ' The lower bound is always 0, so the array is regrown on each item and holds 10 spare
          ' empty slots. For example, after 3 items the upper bound is 13.
          If lCount > Items.GetLowerBound(0) Then
            ReDim Preserve Items(lCount + 10)
          End If
          Items(lCount) = New cCallOut2D()
          Items(lCount).ReadFromXML(inFile, "/Callout")
        Case Is = "TextBox"
          lCount += 1
          If lCount > Items.GetLowerBound(0) Then
            ReDim Preserve Items(lCount + 10)
          End If
          Items(lCount) = New cTextBox("A", False)
          Items(lCount).ReadFromXML(inFile, "/TextBox")
        Case Is = "Symbol2D"
          lCount += 1
          If lCount > Items.GetLowerBound(0) Then
            ReDim Preserve Items(lCount + 10)
          End If
          Items(lCount) = New sSymbol2D()
          Items(lCount).ReadFromXML(inFile, "/Symbol2D")
        Case Is = "SectionCut2D"
          lCount += 1
          If lCount > Items.GetLowerBound(0) Then
            ReDim Preserve Items(lCount + 10)
          End If
          Items(lCount) = New sSectionCut2D()
          Items(lCount).ReadFromXML(inFile, "/SectionCut2D")
        ' Trims the spare slots. If the file ends before either end tag, the trim never runs and
        ' Count includes the empty slots.
        Case Is = "/Annotations2D", inEndTag
          ReDim Preserve Items(lCount)  'Redim the array to the final size.
          Exit While
      End Select
    End While
  End Sub
  '''<summary>
  ''' Writes the object to a cXMLFile.
  '''</summary>
  '''<param name="inFile"></param>
  '''<param name="inTabs"></param>
  Public Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Int32) Implements iGraphicEntities2D.WriteToXML
    ' Sets XMLTag on the object itself, so later writes keep using the default.
    If XMLTag = "" Then XMLTag = "Annotations2D"
    With inFile
      Dim lCount As Int32 = Count()
      .WriteNodeStart(XMLTag, inTabs)
      ' The count includes dead items, which are not written, so it can exceed the number of items
      ' in the file. ReadFromXML does not rely on it.
      .WriteValueLine("Count", lCount, inTabs + 1)
      Dim iItem As Int32
      For iItem = 1 To lCount
        If Items(iItem).IsAlive Then Items(iItem).WriteToXML(inFile, inTabs + 1)
      Next
      .WriteNodeEnd(XMLTag, inTabs)
    End With
  End Sub
  '''<summary>
  ''' Reads the annotation array from a binary cGraphicFileReader
  '''</summary>
  '''<param name="inGRF"></param>
  '''<returns></returns>
  Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As ZENLELIX.LorvoLix.Common.FunctionResponse Implements iGraphicEntities2D.ReadFromGraphicFile

  End Function
  '''<summary>
  ''' Writes the annotation array to a binary cGraphicFileWriter
  '''</summary>
  '''<param name="inGRF"></param>
  '''<returns></returns>
  Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As ZENLELIX.LorvoLix.Common.FunctionResponse Implements iGraphicEntities2D.WriteToGraphicFile
    Dim iPts As Int32
    For iPts = 1 To Count()
      If Items(iPts).IsAlive Then Items(iPts).WriteToGraphicFile(inGRF)
    Next
  End Function
  '''<summary>
  ''' Sets the drawing properties for an individual item to those
  ''' specified in the argument.
  '''</summary>
  '''<param name="Index">Index of the item to c\assign</param>
  '''<param name="inProps">Properties to assign to the entity</param>
  Public Sub SetItemDrawProperties(ByVal Index As Integer, ByVal inProps As sDrawProperties) Implements iGraphicEntities2D.SetItemDrawProperties
    ' There is no bounds check. An index above Count throws, and index 0 hits the unused slot.
    Items(Index).DrawProperties = inProps
  End Sub
  '''<summary>
  ''' Removes references that reference to the same 
  ''' item more than once.  Needed for drawing order.
  ''' Leaves the total reference count the same.
  '''</summary>
  Public Function RemoveDuplicates() As ZENLELIX.LorvoLix.Common.FunctionResponse Implements iGraphicEntities2D.RemoveDuplicates
    Return FunctionResponse.OK
  End Function
  '''<summary>
  ''' Sub to update the bounds structure for a set of hosts.
  '''</summary>
  '''<param name="inBound">Bounds vector to update</param>
  Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntities2D.UpdateBounds
    Dim iItem As Int32
    For iItem = 1 To Count()
      ' Only live items widen the bounds, as in Draw2D.
      If Items(iItem).IsAlive Then Items(iItem).UpdateBounds(inBound)
    Next
  End Sub
  '''<summary>
  ''' Reports the number of annotations 
  '''</summary>
  Public Function Count() As Int32 Implements iGraphicEntities2D.Count
    If Items Is Nothing Then
      Return 0
    Else
      ' After Clear this is 0, since only slot 0 remains.
      Return Items.GetUpperBound(0)
    End If
  End Function
  '''<summary>
  ''' Adds a set of annotations
  '''</summary>
  Public Sub Add(ByVal inAns As iGraphicEntities2D)
    Dim lNnew As Int32 = inAns.Count()
    Dim lStart As Int32 = Count()
    ' ReDim Preserve also works when Items is Nothing and creates the array.
    ReDim Preserve Items(lStart + lNnew)
    Dim iItem As Int32
    For iItem = 1 To lNnew
      Items(lStart + iItem) = inAns.Item(iItem)
    Next
  End Sub
  '''<summary>
  '''Adds a single item.
  '''</summary>
  '''<param name="inAns"></param>
  Public Sub Add(ByVal inAns As iGraphicEntity2D)
    Dim iStart As Int32 = Count()
    ReDim Preserve Items(iStart + 1)
    Items(iStart + 1) = inAns
  End Sub
  '''<summary>
  ''' Adds text to the drawing at a specified location.
  '''</summary>
  '''<param name="inTxt">Text to add to the drawing</param>
  '''<param name="inRefPt">Reference location for the text</param>
  '''<param name="inAng">Angle in Degrees</param>
  Public Sub AddNewPointText(ByVal inTxt As String, ByVal inRefPt As sPoint2D, ByVal inAng As Double, ByVal inDispTag As String)
    Dim lText As New cTextBox(inTxt, False)
    With lText
      .RefPoint = inRefPt : .Angle = inAng : .DispTag = inDispTag
    End With
    ' The cast selects the single-item Add overload.
    Add(CType(lText, iGraphicEntity2D))
  End Sub
  '''<summary>
  ''' Reports the specifed item from the Element array
  '''</summary>
  '''<param name="Index">Index of the item to report </param>
  Public Function Item(ByVal Index As Integer) As iGraphicEntity2D Implements iGraphicEntities2D.Item
    ' Only the upper end is checked. Index 0 returns the unused slot, and a negative index throws.
    If Index > Count() Then
      Return Nothing
    Else
      Return Items(Index)
    End If
  End Function
  '''<summary>
  ''' Subr to Set the drawing properties for an individual item to those
  ''' specified in the Drawprops argument.
  '''</summary>
  ''' <param name="Index">Index of the item to assign</param>
  ''' <param name="inProps">Text properties to assign to the entity</param>
  Public Sub SetItemTextProperties(ByVal Index As Integer, ByVal inProps As sTextProperties) Implements iGraphicEntities2D.SetItemTextProperties
    Items(Index).TextProperties = inProps
  End Sub
  '''<summary>
  ''' Subt to assign a name to a text add.
  '''</summary>
  '''<param name="inTag">Tag to assign</param>
  Public Sub AssignDispTag(ByVal inTag As String) Implements iGraphicEntities2D.AssignDispTag
    Dim NItems As Int32 = Count
    Dim iItem As Int32
    For iItem = 1 To NItems
      Items(iItem).DisplayTag = inTag
    Next
  End Sub
  '''<summary>
  ''' Sets the specified text element in the array
  '''</summary>
  ''' <param name="Index">Index to set</param>
  ''' <param name="inVal">Value to setitem to</param>
  Public Sub SetItem(ByVal Index As Integer, ByVal inVal As iGraphicEntity2D) Implements iGraphicEntities2D.SetItem
    ' Out-of-range indexes, including 0, are ignored without error.
    If Index > 0 And Index <= Count() Then Items(Index) = inVal
  End Sub
  '''<summary>
  ''' Copies the current labels to Previous labels and sets the delta
  ''' of change.
  '''</summary>
  Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntities2D.CopyCurrentToPrevious
    Dim NItems As Int32 = Count()
    Dim iItem As Int32
    For iItem = 1 To NItems
      Items(iItem).CopyCurrentToPrevious(inDx, inDy)
    Next
  End Sub
  '''<summary>
  ''' Sets the arrow parameters to Arrow 1 and Arrow 2.
  '''</summary>
  '''<param name="inAr1"></param>
  '''<param name="inAr2"></param>
  Public Sub SetItemArrowProperties(ByVal Index As Integer, ByVal inAr1 As sArrowHead, ByVal inAr2 As sArrowHead) Implements iGraphicEntities2D.SetItemArrowProperties
    Dim NItems As Int32 = Count()
    Dim iItem As Int32 = Index
    ' Applies the arrows to the item at Index only.
    If iItem <= NItems Then
      Items(iItem).ArrowStart = inAr1
      Items(iItem).ArrowEnd = inAr2
      iItem += 1
    End If
  End Sub
  '''<summary>
  ''' Clears the array of entities. Previous items are lost.
  '''</summary>
  Public Sub Clear() Implements iGraphicEntities2D.Clear
    ' Keeps slot 0 so that Items is not Nothing and Count returns 0.
    ReDim Items(0)
  End Sub
End Class
End Namespace
