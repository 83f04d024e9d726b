Namespace Gr3D
Partial Public Structure sVector3
    Public Sub New(ByVal inX As Single, ByVal inY As Single, ByVal inZ As Single)
        ' The components are kept in a SharpDX Vector3, which stores single-precision values.
        DxV3 = New SharpDX.Vector3(inX, inY, inZ)
    End Sub
End Structure
End Namespace
