Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D

''' <summary>
''' A 1-based collection of iGraphicEntity2D: transforms, I/O and properties applied to every item
''' </summary>
Public Interface iGraphicEntities2D
    Function Count() As Integer
    ''' <summary>
    ''' Index counts from 1, like every index on this collection; SetItem puts inVal at that index.
    ''' </summary>
    Function Item(ByVal Index As Integer) As iGraphicEntity2D
    Sub SetItem(ByVal Index As Integer, ByVal inVal As iGraphicEntity2D)
    Sub Clear()
    ''' <summary>
    ''' Reports its outcome through the returned FunctionResponse rather than by raising, so a
    ''' caller must inspect the result.
    ''' </summary>
    Function RemoveDuplicates() As FunctionResponse
    Sub AssignDispTag(ByVal inTag As String)
    Sub SetItemArrowProperties(ByVal Index As Integer, ByVal inAr1 As sArrowHead, ByVal inAr2 As sArrowHead)
    Sub SetItemDrawProperties(ByVal Index As Integer, ByVal inProps As sDrawProperties)
    Sub SetItemTextProperties(ByVal Index As Integer, ByVal inProps As sTextProperties)
    Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI)
    ''' <summary>
    ''' inBound is ByRef, so the items can change the caller's box in place; one box can thus be
    ''' handed through several sets in turn, as sView2D.ComputeBounds does.
    ''' </summary>
    Sub UpdateBounds(ByRef inBound As sBounds2D)
    Sub Move(ByVal inDx As Double, ByVal inDy As Double)
    Sub Rotate(ByVal inAngle As Double)
    Sub Rotate(ByVal inCX As Double, ByVal inCY As Double)
    Sub Scale(ByVal inDx As Double, ByVal inDy As Double)
    Sub ScaleToFitInRectangle(ByVal inRect As cRectangle2D, ByVal inKeepAspect As Boolean)
    Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes)
    Sub Clip(ByVal inPg As cPolygon2D, ByVal inRetain As ClipReturnTypes)
    Sub Clip(ByVal inRect As cRectangle2D, ByVal inRetain As ClipReturnTypes)
    ''' <summary>
    ''' inFlipAsGroup has no counterpart on iGraphicEntity2D.FlipAboutAxis or FlipAboutLine, so how
    ''' the flag is applied to the items is left to the collection.
    ''' </summary>
    Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes, ByVal inFlipAsGroup As Boolean)
    Sub FlipAboutLine(ByVal inLine As cLine2D, ByVal inFlipAsGroup As Boolean)
    Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double)
    ''' <summary>
    ''' The file reader and writer methods return a FunctionResponse, while the XML pair returns
    ''' nothing.
    ''' </summary>
    Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse
    Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse
    Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)
    Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String)
End Interface

End Namespace
