Namespace Gr3D
Partial Public Structure sGMLine
    Public Sub New(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inZ1 As Double,
                   ByVal inX2 As Double, ByVal inY2 As Double, ByVal inZ2 As Double, ByVal inDispTag As String)
        ' Builds both end points from the six coordinates and passes them with the tag to the
        ' point-based constructor.
        Me.New(New sPoint3D(inX1, inY1, inZ1), New sPoint3D(inX2, inY2, inZ2), inDispTag)
    End Sub
End Structure
End Namespace
