' Holds grid plan objects and builds a view from them. The typed Item property casts the base
' collection's entries. AddNew and Add give each new entry an IDName, and Remove ignores indices
' outside the collection.
Option Compare Text
Option Explicit On
Option Strict On

Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.ZENLELIXCommon

Namespace Gr2D
<cClassID("cbf71b84-0d1c-48c8-b660-bfb815e87276")> _
Public Class cGrGridSystemsPlan
    Inherits ZENLELIX.LorvoLix.Common.cBaseObjectCollection
    Public Sub New()
        MyBase.New()
    End Sub

#Region "CODE SECTION 001: PUBilC CODE"
    '*****************************************
    '**               CODE START            **
    '*****************************************
    Public Function GenerateView2D(inZ0 As Double) As cGrView2D
        Dim aN As Integer = Me.Count()
        Dim aView As New cGrView2D
        ' An empty collection gives an empty view. Otherwise only the first plan is drawn.
        If aN = 0 Then Return aView
        aView.View2D = Me.Item(0).GenerateView2D()
        Return aView
    End Function
    Default Overloads ReadOnly Property Item(Index As Integer) As cGrGridSystemPlan
        Get
            Return CType(MyBase.Item(Index), cGrGridSystemPlan)
        End Get
    End Property
    Function AddNew(Optional inKey As String = "") As cGrGridSystemPlan
        Dim aObj As New cGrGridSystemPlan
        If inKey = "" Then
            inKey = CStr(Me.Count() + 1)
        End If
        ' Without a key, IDName becomes the count after adding. After a Remove, a new entry can repeat an
        ' existing name: remove one of three, add, and "3" appears twice.
        MyBase.Add(aObj)
        aObj.IDName = inKey
        Return aObj
    End Function
    Public Overloads Sub Add(inObj As cGrGridSystemPlan)
        ' The name is set after adding, so it equals the new count: adding to two plans gives "3".
        ' Any name the object already had is overwritten.
        MyBase.Add(inObj)
        inObj.IDName = CStr(Me.Count())
    End Sub

    Public Overloads Sub Remove(Index As Integer)
        ' Indices are 0-based. Out-of-range values return silently instead of raising.
        If (Index > Me.Count - 1) Or Index < 0 Then Exit Sub
        RemoveAt(Index)
    End Sub
#End Region

End Class
End Namespace
