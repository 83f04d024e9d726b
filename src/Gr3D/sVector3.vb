' Wraps a SharpDX single-precision Vector3 together with a Params value and exposes its components
' as X, Y and Z properties. The shared arithmetic hands the work to SharpDX and wraps the result
' through the constructor, so Params on those results is left at its default.
Imports SharpDX
Imports ZENLELIX.LorvoLix.Common

Namespace Gr3D
Partial Public Structure sVector3
    Public DxV3 As Vector3
    Public Params As sParameterInTextSet
    Public Sub New(inV3 As Vector3)
        DxV3 = inV3
    End Sub
    Public Property X As Single
        Get
            Return Me.DxV3.X
        End Get
        Set(value As Single)
            DxV3.X = value
        End Set
    End Property
    Public Property Y As Single
        Get
            Return Me.DxV3.Y
        End Get
        Set(value As Single)
            DxV3.Y = value
        End Set
    End Property
    Public Property Z As Single
        Get
            Return Me.DxV3.Z
        End Get
        Set(value As Single)
            DxV3.Z = value
        End Set
    End Property
    Public Function ToPoint() As sPoint3D
        Return New sPoint3D(X, Y, Z)
    End Function
    ''' <summary>
    ''' Normalizes a fresh copy built from the components, leaving this vector unchanged.
    ''' </summary>
    Public Function GetNormalized() As sVector3
        Dim vv As New sVector3(X, Y, Z)
        vv.Normalize()
        Return vv
    End Function
    Public Shared Function Subtract(inV1 As sVector3, inV2 As sVector3) As sVector3
        Subtract = New sVector3(Vector3.Subtract(inV1.DxV3, inV2.DxV3))
    End Function
    Public Shared Function Add(inV1 As sVector3, inV2 As sVector3) As sVector3
        Add = New sVector3(Vector3.Add(inV1.DxV3, inV2.DxV3))
    End Function
    Public Shared Function Cross(inV1 As sVector3, inV2 As sVector3) As sVector3
        Cross = New sVector3(Vector3.Cross(inV1.DxV3, inV2.DxV3))
    End Function
    ''' <summary>
    ''' The factor is Single, so a Double argument is narrowed before scaling.
    ''' </summary>
    Public Shared Function Multiply(inV1 As sVector3, inFact As Single) As sVector3
        Multiply = New sVector3(Vector3.Multiply(inV1.DxV3, inFact))
    End Function
    ''' <summary>
    ''' Computed in single precision by SharpDX and only then widened to Double, so the result has
    ''' Single accuracy.
    ''' </summary>
    Public Shared Function Dot(inV1 As sVector3, inV2 As sVector3) As Double
        Dot = Vector3.Dot(inV1.DxV3, inV2.DxV3)
    End Function
    Public Sub Normalize()
        DxV3.Normalize()
    End Sub
    Public Function Length() As Double
        Return DxV3.Length
    End Function
End Structure
End Namespace
