Imports System.Runtime.InteropServices
Imports ZENLELIX.LorvoLix.Common
Namespace Gr3D
''' <summary>
''' A flat infinite Plane
''' </summary>
''' <remarks>Theoritically, unlimited in extent</remarks>
<Serializable(), StructLayout(LayoutKind.Sequential)> _
Public Structure sPlane
    Implements IComparable
    Public Params As sParameterInTextSet
    ''' <summary>
    ''' Point 1 on the plane
    ''' </summary>
    Public Pt1 As sPoint3D
    ''' <summary>
    ''' Plane normal
    ''' </summary>
    Public UnitNormal As sVector3
    ''' <summary>
    ''' Point 2 on the plane
    ''' </summary>
    Public Pt2 As sPoint3D
    ''' <summary>
    ''' Point 3 on the Plane
    ''' </summary>
    Public Pt3 As sPoint3D

    ''' <summary>
    ''' UnitNormal is computed only here. After editing Pt1, Pt2 or Pt3 directly, call ComputeNormal
    ''' again.
    ''' </summary>
    Sub New(ByVal inPt1 As sPoint3D, ByVal inPt2 As sPoint3D, ByVal inPt3 As sPoint3D)
        Pt1 = inPt1
        Pt2 = inPt2
        Pt3 = inPt3
        UnitNormal = ComputeNormal()
    End Sub

    ''' <summary>
    ''' A shift does not turn the plane, so UnitNormal stays valid without recomputing.
    ''' </summary>
    Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double)
        Pt1.Move(inDx, inDy, inDz)
        Pt2.Move(inDx, inDy, inDz)
        Pt3.Move(inDx, inDy, inDz)
    End Sub
    ''' <summary>
    ''' Function to compute the plane normal
    ''' </summary>
    ''' <returns>A unit vector normal to the plane</returns>
    Function ComputeNormal() As sVector3
        Dim loVecA As sVector3
        Dim loVecB As sVector3
        Dim loVecC As sVector3
        ' The normal is (Pt1-Pt2) x (Pt2-Pt3), so its sense follows the point order. Example:
        ' (0,0,0), (1,0,0), (1,1,0) give (0,0,1), and swapping two of the points gives (0,0,-1).
        loVecA = sVector3.Subtract(Pt1.ToVector3, Pt2.ToVector3)
        loVecB = sVector3.Subtract(Pt2.ToVector3, Pt3.ToVector3)
        loVecC = sVector3.Cross(loVecA, loVecB)
        loVecC.Normalize()
        Return loVecC
    End Function
    ''' <summary>
    ''' Implemented IComparable.CompareTo
    ''' </summary>
    ''' <param name="obj">Other object to compare against</param>
    ''' <returns>
    ''' Less than zero         object precedes comparison object in the sort order.
    ''' Zero                   object occurs in the same position in the sort order as the comparison object.
    ''' Greater than zero      object follows comparison object in the sort order.
    ''' </returns>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        ' Only the normals are compared, within xApp.IsEqual. Parallel planes at different
        ' positions give ExactMatch, and reversed normals give None.
        Dim loRet As ObjectCompareResults = ObjectCompareResults.None
        Try
            ' An argument that is not an sPlane throws here; the exception is caught and the
            ' result stays None.
            Dim loA As sPlane = DirectCast(obj, sPlane)
            If (xApp.IsEqual(UnitNormal.X, loA.UnitNormal.X)) AndAlso
                (xApp.IsEqual(UnitNormal.Y, loA.UnitNormal.Y)) AndAlso
                (xApp.IsEqual(UnitNormal.Z, loA.UnitNormal.Z)) Then
                loRet = ObjectCompareResults.ExactMatch
            End If
        Catch
        End Try
        Return loRet
    End Function

End Structure
End Namespace
