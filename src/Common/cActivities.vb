' Keeps an ordered, index-addressed list of cActivity objects on top of CollectionBase. Items come
' in either wrapped (Add) or created from a caption and optional description (AddNew). AliveCount
' walks the list on each call to count the items whose Alive flag is set.
Option Compare Text

Namespace Common
<ZENLELIX.ZENLELIXCommon.cClassID("d0c538a4-c94b-4e1c-bcef-add4a571c8ca")> _
Public Class cActivities
    Inherits System.Collections.CollectionBase
    Public ReadOnly Property AliveCount() As Integer
        Get
            Dim I As Integer
            Dim lCnt As Integer
            lCnt = 0
            For I = 0 To Count - 1
                If Me.Item(I).Alive Then lCnt = lCnt + 1
            Next
            Return lCnt
        End Get
    End Property
    Public Function Add(ByVal inObj As cActivity, Optional ByVal inKey As String = "") As cActivity

        If inKey = "" Then inKey = inObj.IDName
        List.Add(inObj)
        ' The key is replaced by the item's 1-based position at the moment of adding, e.g. the
        ' third item added gets "3"; later removals do not renumber the remaining items.
        inObj.IDName = CStr(List.Count())
        Return inObj
    End Function
    Public Function AddNew(ByVal inCap As String) As cActivity

        Dim lAct As cActivity
        lAct = New cActivity(inCap)
        List.Add(lAct)
        Return lAct
    End Function
    Public Function AddNew(ByVal inCap As String, ByVal inDesc As String) As cActivity
        Dim lAct As cActivity
        lAct = New cActivity(inCap)
        lAct.Description = inDesc
        List.Add(lAct)
        Return lAct
    End Function

    Public Sub Remove(ByVal Index As Integer)
        ' An index outside 0..Count-1 is ignored silently instead of raising an error.
        If Index > Count - 1 Or Index < 0 Then
            Exit Sub
        End If
        List.RemoveAt(Index)
    End Sub

    Public Default ReadOnly Property Item(ByVal Index As Integer) As cActivity
        Get
            Return CType(List.Item(Index), cActivity)
        End Get
    End Property

End Class
End Namespace
