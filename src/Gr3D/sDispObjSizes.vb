Imports ZENLELIX.LorvoLix.Common

Namespace Gr3D
Public Structure sDispObjSizes
    Public AxisLength As Double
    Public PointSymbSize As Double
    Public PointTextOffset As Double        ' Offset to node label
    Public SegmentTextOffset As Double      ' Offset to line label
    Public ShrinkLength As Double           ' Length of the shrink region at start or end of line
    Public PointExtension As Double         ' Added to pointRadius to form extension for node and line labels
    Public ShrinkOffset As Double           ' this is our shrink at start or end of line at each end
    Public SlectedPipeDiaFactor As Double
    Public Params As sParameterInTextSet
    Public Function ComputeShrink(inL As Double) As Double
        ' Compute the actual shrink
        Dim res As Double = 0.0#
        ' Each end gets at most a quarter of the length, so both ends together never take more
        ' than half. With ShrinkOffset 5, length 30 gives 5 and length 12 gives 3.
        If inL > Me.ShrinkOffset * 4 Then
            res = ShrinkOffset
        Else
            Return inL / 4
        End If
        Return res
    End Function
End Structure
End Namespace
