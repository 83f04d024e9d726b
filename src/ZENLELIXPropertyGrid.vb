' Overrides Tab in this property grid so it selects the next item under the same parent, wrapping
' from the last sibling to the first, and reports the key as handled.
<ZENLELIX.ZENLELIXCommon.cClassID("0ee834a9-d70f-4e47-8683-78e43af2c8a2")> _
Partial Public Class ZENLELIXPropertyGrid
    Inherits System.Windows.Forms.PropertyGrid

    Private Const WM_KEYDOWN As Integer = &H100
    Private Const VK_TAB As Integer = &H9

    Protected Overrides Function ProcessKeyPreview(ByRef m As System.Windows.Forms.Message) As Boolean
        If m.Msg = WM_KEYDOWN Then
            If m.WParam = VK_TAB Then
                Dim itm As GridItem = Me.SelectedGridItem
                ' With no selection, or a selected item that has no parent, Tab keeps its default
                ' behavior.
                If itm Is Nothing OrElse itm.Parent Is Nothing Then Return MyBase.ProcessKeyPreview(m)
                Dim parItm As GridItem = itm.Parent
                Dim i As Integer
                For i = 0 To parItm.GridItems.Count - 1
                    If parItm.GridItems(i).Equals(itm) = True Then
                        i += 1
                        ' For example, with 4 siblings and index 3 selected, i becomes 4 and wraps
                        ' to 0.
                        If i > (parItm.GridItems.Count - 1) Then i = 0
                        Exit For
                    End If
                Next
                parItm.GridItems(i).Select()
                Return True
            End If
        End If
        Return MyBase.ProcessKeyPreview(m)
    End Function
End Class
