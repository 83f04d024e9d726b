' Value holder for one list entry: its text, an optional tag, a selection flag and parameters; the
' two-argument constructor leaves Tag as Nothing.
Namespace Gr2D
Public Structure sSelectableItem
    Public Value As String
    Public Tag As String
    Public Selected As Boolean
    Public Params As ZENLELIX.LorvoLix.Common.sParameterInTextSet
    Public Sub New(ByVal inVal As String, ByVal inSelected As Boolean)
        Value = inVal
        Selected = inSelected
    End Sub
    Public Sub New(ByVal inVal As String, ByVal inSelected As Boolean, ByVal inTag As String)
        Value = inVal
        Selected = inSelected
        Tag = inTag
    End Sub

End Structure
End Namespace
