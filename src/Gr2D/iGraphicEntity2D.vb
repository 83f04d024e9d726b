Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D

''' <summary>
''' A lightweight 2D entity: drawn, transformed, hit-tested, clipped and saved through these members
''' </summary>
Public Interface iGraphicEntity2D
    Property TextProperties() As sTextProperties
    Property DrawProperties() As sDrawProperties
    Property IsAlive() As Boolean
    Property Edited() As Boolean
    Property ArrowStart() As sArrowHead
    Property ArrowEnd() As sArrowHead
    Property DisplayTag() As String
    Property Tag() As String
    ''' <summary>
    ''' The kind is given as text, not as an enum, so callers compare it by string.
    ''' </summary>
    Function EntityType() As String
    ''' <summary>
    ''' GetBounds returns the entity's own box, while UpdateBounds takes the caller's box ByRef and
    ''' can change it in place, so several entities can share one box.
    ''' </summary>
    Function GetBounds() As sBounds2D
    Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean
    Function SelectInRectangle(ByVal inRect As cRectangle2D) As Boolean
    ''' <summary>
    ''' Both file methods report through FunctionResponse; the XML pair below has no result to
    ''' check.
    ''' </summary>
    Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As FunctionResponse
    Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As FunctionResponse
    Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI)
    Sub UpdateBounds(ByRef inBound As sBounds2D)
    Sub Move(ByVal inDx As Double, ByVal inDy As Double)
    Sub Rotate(ByVal inAngle As Double)
    ''' <summary>
    ''' The two Rotate overloads differ only in their parameters: one angle, or the pair inCX, inCY.
    ''' </summary>
    Sub Rotate(ByVal inCX As Double, ByVal inCY As Double)
    Sub Scale(ByVal inDx As Double, ByVal inDy As Double)
    Sub ScaleToFitInRectangle(ByVal inRect As cRectangle2D, ByVal inKeepAspect As Boolean)
    Sub Clip(ByVal inBounds As sBounds2D, ByVal inRetain As ClipReturnTypes)
    Sub Clip(ByVal inPg As cPolygon2D, ByVal inRetain As ClipReturnTypes)
    Sub Clip(ByVal inRect As cRectangle2D, ByVal inRetain As ClipReturnTypes)
    Sub AlignFromOriginToLine(ByVal inLine As cLine2D)
    Sub AlignFromLineToOrigin(ByVal inRefLine As cLine2D)
    ''' <summary>
    ''' Unlike the collection's flips, these take no group flag, so each call acts on this one
    ''' entity.
    ''' </summary>
    Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes)
    Sub FlipAboutLine(ByVal inLine As cLine2D)
    Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double)
    Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)
    Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String)
End Interface

End Namespace
