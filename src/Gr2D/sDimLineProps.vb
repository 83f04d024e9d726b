' Bundles the two arrowheads, the drawing properties and the text properties used together. The
' constructor sets all four and leaves Params at its default.
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
Public Structure sDimLineProps
    Public Arrow1 As sArrowHead
    Public Arrow2 As sArrowHead
    Public DrawProps As sDrawProperties
    Public TextProps As sTextProperties
    Public Params As sParameterInTextSet
    Public Sub New(ByVal inDP As sDrawProperties, ByVal inTP As sTextProperties, _
                   ByVal inAr1 As sArrowHead, ByVal inAr2 As sArrowHead)
        Arrow1 = inAr1
        Arrow2 = inAr2
        DrawProps = inDP
        TextProps = inTP
    End Sub
End Structure
End Namespace
