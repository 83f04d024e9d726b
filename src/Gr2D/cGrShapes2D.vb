' A typed collection of shapes, used by cGRShape2D for its sub-shapes. The indexer casts each
' stored object back to cGRShape2D, and Add and Remove wrap the base collection with ID assignment
' and a range check.
Option Compare Text
Imports ZENLELIX.ZENLELIXCommon

Namespace Gr2D
''' <summary>
''' A collection class whose members are cGRShape2D objects.
''' </summary>
''' <remarks></remarks>
<cClassIDAttribute("117bfe97-fb9d-44e2-8ba9-e05075f5e973")> _
Public Class cGrShapes2D
    Inherits cGraphicObjects

    Public Sub New()
        MyBase.New()
    End Sub

    'SUBS____________________________________________________________________________
    Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As cGRShape2D
        Get
            Return CType(MyBase.Item(Index), cGRShape2D)
        End Get
    End Property
    ''' <summary>
    ''' The shape is stored first and then, if it has no ID, given the count after the add, which is
    ''' its one-based position. The base always gets an empty key.
    ''' </summary>
    Overloads Function Add(ByVal inObj As cGRShape2D, Optional ByVal inKey As String = "") As cGRShape2D
        If inKey = "" Then inKey = inObj.IDName
        MyBase.Add(inObj, "")
        If inObj.IDName = "" Then inObj.IDName = Count()
        'Return the item
        Return inObj
    End Function
    Public Overloads Sub Remove(ByVal Index As Integer)
        ' Out-of-range indexes are ignored without error.
        If Index > Me.Count - 1 Or Index < 0 Then Exit Sub
        Me.RemoveAt(Index)
    End Sub
End Class

End Namespace
