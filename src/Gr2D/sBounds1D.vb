Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D

  Public Structure sBounds1D
    Public Min As Double
    Public Max As Double
    Public Params As sParameterInTextSet

    ''' <summary>
    ''' inDef is ignored. Because Min &gt; Max, the first UpdateFromValue sets both to that value.
    ''' Until then GetInterval is negative.
    ''' </summary>
    Public Sub New(ByVal inDef As Double)
      Min = Single.MaxValue
      Max = Single.MinValue
    End Sub

    Public Sub New(ByVal inMin As Double, ByVal inMax As Double)
      Min = inMin
      Max = inMax
    End Sub

    ''' <summary>
    ''' Returns the interval length
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetInterval() As Double
      Return (Max - Min)
    End Function

    ''' <summary>
    ''' Updates the Bounds from the value
    ''' </summary>
    ''' <param name="inVal"></param>
    ''' <remarks></remarks>
    Public Sub UpdateFromValue(ByVal inVal As Double)
      ' A default structure starts at Min = Max = 0, so 0 stays inside the bounds. Updating with 5
      ' and 2 after New(0.0) gives 2..5 with interval 3.
      Min = Math.Min(Min, inVal)
      Max = Math.Max(Max, inVal)
    End Sub

    ''' <summary>
    ''' Updates the Bounds from the Array. Min and max values are checked against bounds
    ''' </summary>
    ''' <param name="inArray"></param>
    ''' <remarks></remarks>
    Public Sub UpdateFromValue(ByVal inArray() As Double)
      If inArray Is Nothing Then Exit Sub
      Dim i As Integer
      ' Slot 0 is skipped, and a Nothing array is ignored.
      For i = 1 To inArray.GetUpperBound(0)
        UpdateFromValue(inArray(i))
      Next i
    End Sub
  End Structure

  End Namespace
