Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.LorvoLix.Gr2D
Namespace Gr3D
  ''' <summary>
  ''' Structure which stores the (X,Y,Z) extents of a given building
  ''' </summary>
  ''' <remarks>Structure defines a rectangular box
  ''' Structures includes a public function which enables the user to scale or measure the length of the diagonal within the rectanglar box</remarks>
  Public Structure sBounds3D : Implements IComparable
    ''' <summary>
    ''' Gets or sets the minimum x value of the rectangular box that defines the
    ''' 3-dimensional bounds of the objects.
    ''' </summary>
    Public MinX As Double
    ''' <summary>
    ''' Gets or sets the minimum y value of the rectangular box that defines the
    ''' 3-dimensional bounds of the objects.
    ''' </summary>
    Public MinY As Double
    ''' <summary>
    ''' Gets or sets the minimum z value of the rectangular box that defines the
    ''' 3-dimensional bounds of the objects.
    ''' </summary>
    Public MinZ As Double
    ''' <summary>
    ''' Gets or sets the maximum x value of the rectangular box that defines the
    ''' 3-dimensional bounds of the objects.
    ''' </summary>
    Public MaxX As Double
    ''' <summary>
    ''' Gets or sets the maximum y value of the rectangular box that defines the
    ''' 3-dimensional bounds of the objects.
    ''' </summary>
    Public MaxY As Double
    ''' <summary>
    ''' Gets or sets the maximum z value of the rectangular box that defines the
    ''' 3-dimensional bounds of the objects.
    ''' </summary>
    Public MaxZ As Double
    ''' <summary>
    ''' Gets or sets the overall width of the rectangular box that defines the
    ''' 3-dimensional bounds of the objects in the x direction.
    ''' </summary>
    ''' <remarks>WidthX is equal to MaxX - MinX.</remarks>
    Public WidthX As Double
    ''' <summary>
    ''' Gets or sets the overall width of the rectangular box that defines the
    ''' 3-dimensional bounds of the objects in the y direction.
    ''' </summary>
    ''' <remarks>WidthY is equal to MaxY - MinY.</remarks>
    Public WidthY As Double
    ''' <summary>
    ''' Gets or sets the overall height of the rectangular box that defines the
    ''' 3-dimensional bounds of the objects in the z direction.
    ''' </summary>
    ''' <remarks>HeightZ is equal to MaxZ - MinZ.</remarks>
    Public HeightZ As Double

    Public Params As sParameterInTextSet

    ''' <summary>
    ''' The argument is never read. This gives an empty box: minima start at Single.MaxValue and
    ''' maxima at Single.MinValue, so the first UpdateFromValue or Update replaces every side. Until
    ''' then Min is greater than Max and the widths stay 0.
    ''' </summary>
    Public Sub New(ByVal inDummy As Double)
      MinX = Single.MaxValue
      MinY = Single.MaxValue
      MinZ = Single.MaxValue
      MaxX = Single.MinValue
      MaxY = Single.MinValue
      MaxZ = Single.MinValue
      WidthX = 0.0
      WidthY = 0.0
      HeightZ = 0.0
    End Sub
    Public Sub New(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inZ1 As Double, _
                   ByVal inX2 As Double, ByVal inY2 As Double, ByVal inZ2 As Double)
      MinX = inX1
      MinY = inY1
      MinZ = inZ1
      MaxX = inX2
      MaxY = inY2
      MaxZ = inZ2
      ComputeSize()
    End Sub
    ''' <summary>
    ''' The array is read from index 1 in the order MinX, MinY, MinZ, MaxX, MaxY, MaxZ, and index 0
    ''' is skipped. Values missing from a short array stay 0. WidthX, WidthY and HeightZ stay 0
    ''' until ComputeSize is called.
    ''' </summary>
    Public Sub New(ByVal inVars() As Double)
      Dim xUB As Double = inVars.GetUpperBound(0)
      If xUB > 0 Then MinX = inVars(1)
      If xUB > 1 Then MinY = inVars(2)
      If xUB > 2 Then MinZ = inVars(3)
      If xUB > 3 Then MaxX = inVars(4)
      If xUB > 4 Then MaxY = inVars(5)
      If xUB > 5 Then MaxZ = inVars(6)
    End Sub
    ''' <summary>
    ''' Extends the box so it contains the point. The widths are not refreshed, so call ComputeSize
    ''' before reading them or calling AverageSize or DiagonalLength.
    ''' </summary>
    Public Sub UpdateFromValue(ByVal inX As Double, ByVal inY As Double, ByVal inZ As Double)
      MinX = Math.Min(MinX, inX)
      MaxX = Math.Max(MaxX, inX)
      MinY = Math.Min(MinY, inY)
      MaxY = Math.Max(MaxY, inY)
      MinZ = Math.Min(MinZ, inZ)
      MaxZ = Math.Max(MaxZ, inZ)
    End Sub
    ''' <summary>
    ''' Works like UpdateFromValue but for a whole box. The widths likewise need ComputeSize
    ''' afterwards.
    ''' </summary>
    Public Sub Update(ByVal inBound As sBounds3D)
      MinX = Math.Min(MinX, inBound.MinX)
      MinY = Math.Min(MinY, inBound.MinY)
      MinZ = Math.Min(MinZ, inBound.MinZ)
      MaxX = Math.Max(MaxX, inBound.MaxX)
      MaxY = Math.Max(MaxY, inBound.MaxY)
      MaxZ = Math.Max(MaxZ, inBound.MaxZ)
    End Sub
    ''' <summary>
    ''' Find the mid location of x
    ''' </summary>
    Public Function MidX() As Double
      Return (MaxX + MinX) / 2
    End Function
    ''' <summary>
    ''' Find the mid location of y
    ''' </summary>
    Public Function MidY() As Double
      Return (MaxY + MinY) / 2
    End Function
    ''' <summary>
    ''' Find the mid location of z
    ''' </summary>
    Public Function MidZ() As Double
      Return (MaxZ + MinZ) / 2
    End Function
    ''' <summary>
    ''' Scales the bounds by the given factors
    ''' </summary>
    ''' <param name="inSx"></param>
    ''' <param name="inSy"></param>
    ''' <param name="inSz"></param>
    Public Sub Scale(ByVal inSx As Double, ByVal inSy As Double, ByVal inSz As Double)
      ' Scales about the origin, not about the centre. A negative factor swaps the sides: MinX 2
      ' and MaxX 5 with inSx -1 give MinX -2 and MaxX -5. Min then exceeds Max, while ComputeSize
      ' still reports WidthX 3.
      MinX *= inSx
      MaxX *= inSx
      MinY *= inSy
      MaxY *= inSy
      MinZ *= inSz
      MaxZ *= inSz
      ComputeSize()
    End Sub
    ''' <summary>
    ''' Computes the widths and the height from the minimum and maximum values
    ''' </summary>
    Public Sub ComputeSize()
      ' Abs keeps the widths positive even when Min exceeds Max after a negative scale.
      WidthX = Math.Abs(MaxX - MinX)
      WidthY = Math.Abs(MaxY - MinY)
      HeightZ = Math.Abs(MaxZ - MinZ)
    End Sub
    ''' <summary>
    ''' Find the average length 
    ''' </summary>
    Public Function AverageSize() As Double
      Return (WidthX + WidthY + HeightZ) / 3.0
    End Function
    ''' <summary>
    ''' Find the diagonal
    ''' </summary>
    ''' <remarks>It is a measure of the placed rectanglar box that defines the
    ''' 3-dimensional bounds of the objects.</remarks>
    Public Function DiagonalLength() As Double
      Return Math.Sqrt((WidthX ^ 2) + (WidthY ^ 2) + (HeightZ ^ 2))
    End Function
    ''' <summary>
    ''' With Absolute, each side moves out by the given amount, so WidthX grows by 2 * inDx.
    ''' Otherwise the amount is a fraction of the current width per side: WidthX 10 and inDx 0.1
    ''' move each side by 1, giving 12. Negative amounts shrink the box.
    ''' </summary>
    Public Sub ExpandShrink(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double, Optional ByVal Absolute As Boolean = True)
      If Absolute Then
        MinX = MinX - (inDx)
        MaxX = MaxX + (inDx)
        MinY = MinY - (inDy)
        MaxY = MaxY + (inDy)
        MinZ = MinZ - (inDz)
        MaxZ = MaxZ + (inDz)
      Else
        ' The widths may be stale after Update or UpdateFromValue, and the relative offsets below
        ' are taken from them.
        ComputeSize()
        MinX = MinX - (inDx * WidthX)
        MaxX = MaxX + (inDx * WidthX)
        MinY = MinY - (inDy * WidthY)
        MaxY = MaxY + (inDy * WidthY)
        MinZ = MinZ - (inDz * HeightZ)
        MaxZ = MaxZ + (inDz * HeightZ)
      End If
      ComputeSize()
    End Sub

    ''' <summary>
    ''' The Z extents are dropped.
    ''' </summary>
    Public Function ToBounds2D() As sBounds2D
      Dim xBound As New sBounds2D With {.MinX = MinX, .MaxX = MaxX, .MinY = MinY, .MaxY = MaxY}
      Return xBound
    End Function

    ''' <summary>
    ''' Only the six extents are written, because the widths are derived from them.
    ''' </summary>
    Public Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer, ByVal inTag As String) As Boolean
      inFile.WriteAttributeLine(inTag, inTabs, "MinX", xApp.DblToStr(MinX), "MinY", xApp.DblToStr(MinY), "MinZ", xApp.DblToStr(MinZ), _
                                               "MaxX", xApp.DblToStr(MaxX), "MaxY", xApp.DblToStr(MaxY), "MaxZ", xApp.DblToStr(MaxZ))
    End Function

#Region "IComparable Support"
    ''' <summary>
    ''' Returns ExactMatch only when all six extents are equal by xApp.IsEqual, and None otherwise.
    ''' If obj cannot be cast, the exception is caught and the result is also None.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
      Dim xRes As ObjectCompareResults = ObjectCompareResults.None
      Try
        Dim xVal As sBounds3D = obj
        Dim xPtTol As Double = xApp.App.Tol.PointMerge
        If (xApp.IsEqual(MinX, xVal.MinX) AndAlso xApp.IsEqual(MaxX, xVal.MaxX) AndAlso _
            xApp.IsEqual(MinY, xVal.MinY) AndAlso xApp.IsEqual(MaxY, xVal.MaxY) AndAlso _
            xApp.IsEqual(MinZ, xVal.MinZ) AndAlso xApp.IsEqual(MaxZ, xVal.MaxZ)) Then
          xRes = ObjectCompareResults.ExactMatch
        Else
        End If
      Catch ex As Exception

      End Try
      Return xRes
    End Function
#End Region
  End Structure

End Namespace 'ZENLELIX.LorvoLix.Gr3D
