' Holds a path as an array of sPoint2D used from index 1, with index 0 left unused. Count is the
' array's upper bound, which equals the number of points, and Add grows the array by one with
' ReDim Preserve.
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
Public Structure sPath2D

    Public Points() As sPoint2D
    Public Params As sParameterInTextSet

    ''' <summary>
    ''' A path with no array, or with only element 0 after Clear, counts as 0 points.
    ''' </summary>
    Public Function Count() As Integer

        If Not Me.Points Is Nothing Then
            Return Points.GetUpperBound(0)
        Else
            Return 0
        End If

    End Function

    Default Public Property Item(ByVal inID As Integer) As sPoint2D
        Get
            ' An index above Count skips the Return, so the getter gives the default sPoint2D
            ' instead of throwing.
            If Not inID > Me.Count Then
                Return Me.Points(inID)
            End If
        End Get
        Set(ByVal value As sPoint2D)
            Me.Points(inID) = value
        End Set

    End Property

    Public Sub Clear()
        ' Element 0 is allocated so that the next Add writes at index 1.
        Me.Points = New sPoint2D(0) {}
    End Sub

    Public Function Duplicate() As sPath2D
        Dim aPath As sPath2D = Me
        ' A plain structure copy would share the Points array; Clone gives the duplicate its own
        ' array.
        If Not Me.Points Is Nothing Then aPath.Points = Me.Points.Clone
        Return aPath
    End Function

    Public Function AddNew(ByVal inX As Double, ByVal inY As Double) As sPoint2D
        Dim aPt As New sPoint2D(inX, inY)
        Add(aPt)
        Return aPt
    End Function

    Public Function AddNew(ByVal inX As Single, ByVal inY As Single) As sPoint2D
        Dim aPt As New sPoint2D(CType(inX, Double), CType(inY, Double))
        Add(aPt)
        Return aPt
    End Function

    Public Sub Add(ByVal inPt As sPoint2D)
        ' Works on an empty path too: Count is 0, so the array is made with upper bound 1.
        Dim aNumber As Integer = Me.Count() + 1
        ReDim Preserve Me.Points(aNumber)
        Me.Points(aNumber) = inPt
    End Sub

    Public Sub AddPoints(ByVal inPts() As sPoint2D)
        Dim aStartPt As Integer
        ' Element 0 of inPts is skipped. For example, a path of 3 points plus an array with upper
        ' bound 2 grows to upper bound 5, with the new points at 4 and 5.
        Dim aPts As Integer = inPts.GetUpperBound(0)
        If Me.Points Is Nothing Then
            ReDim Me.Points(aPts)
            aStartPt = 0
        Else
            aStartPt = Me.Points.GetUpperBound(0)
            ReDim Preserve Me.Points(aStartPt + aPts)
        End If

        For ii As Integer = 1 To aPts
            Me.Points(aStartPt + ii) = inPts(ii)
        Next ii

    End Sub

    Public Function Length() As Double
        Dim aLength As Double = 0
        ' Sums the distances between neighbouring points 1..Count, so fewer than two points give
        ' 0.
        For ii As Integer = 1 To Me.Count() - 1
            aLength += Me.Points(ii).DistanceFromPoint(Me.Points(ii + 1))
        Next ii

        Return aLength
    End Function

    Public Sub MergeClosePoints(ByVal inTol As Double)
        ' The points go through a cPoints2D so its duplicate removal can be used, and its array
        ' then replaces this path's array.
        Dim aPts As New cPoints2D
        For ii As Integer = 1 To Me.Count()
            aPts.Add(Me.Points(ii))
        Next ii

        aPts.RemoveDuplicatesWithoutCloseCheck(inTol)
        Me.Points = aPts.Points
    End Sub

End Structure

End Namespace
