' Holds a two-dimensional double-precision vector with length, squared length, dot product and
' component-wise add, subtract and scale helpers. The shared helpers fill the function's own
' return variable field by field, so Params on every result stays at its default value.
Imports SharpDX
Imports ZENLELIX.LorvoLix.Common

Namespace Gr3D
Public Structure Vector2
    Public X As Double
    Public Y As Double
    Public Params As sParameterInTextSet

    Public Sub New(inX As Double, inY As Double)
        X = inX
        Y = inY

    End Sub
    Public Function Length() As Double
        Return System.Math.Sqrt(X ^ 2 + Y ^ 2)
    End Function
    Public Function LengthSq() As Double
        Return X ^ 2 + Y ^ 2
    End Function
    Public Shared Function LengthSq(inV As Vector2) As Double
        Return inV.X * inV.X + inV.Y * inV.Y
    End Function
    Public Shared Function Dot(inV1 As Vector2, inV2 As Vector2) As Double
        Return inV1.X * inV2.X + inV1.Y * inV2.Y
    End Function
    Public Shared Function Subtract(inV1 As Vector2, inV2 As Vector2) As Vector2
        Subtract.X = inV1.X - inV2.X
        Subtract.Y = inV1.Y - inV2.Y
    End Function
    Public Shared Function Add(inV1 As Vector2, inV2 As Vector2) As Vector2
        Add.X = inV1.X + inV2.X
        Add.Y = inV1.Y + inV2.Y
    End Function
    Public Shared Function Scale(inV As Vector2, inFact As Double) As Vector2
        Scale.X = inV.X * inFact
        Scale.Y = inV.Y * inFact
    End Function
    ''' <summary>
    ''' Divides both components by the length only when that length is positive, so a zero vector
    ''' stays (0, 0) instead of turning into NaN; (3, 4) becomes (0.6, 0.8).
    ''' </summary>
    Public Sub Normalize()
        Dim rr As Double = Length()
        If rr > 0.0 Then
            X /= rr
            Y /= rr
        End If
    End Sub
End Structure
End Namespace
