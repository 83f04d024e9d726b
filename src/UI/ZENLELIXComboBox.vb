' A ComboBox that owner-draws each item with the ImageList image at the same index. Assigning a
' non-null ImageList switches the box to variable owner-draw and sizes the items from the image
' height, while assigning Nothing is ignored. For 16x16 images, ItemHeight becomes 18, MeasureItem
' reports 17, and text starts at x 19.
Namespace UI
<ZENLELIXCommon.cClassIDAttribute("01987acb-4219-46ba-86d4-fbe3de70a500")> _
Public Class ZENLELIXComboBox
    Inherits ComboBox
    Private myIML As ImageList
#Region " Public Properties And Functions "
    Public Sub New()
        myShowImages = True
    End Sub
    Private myShowImages As Boolean
    Public Property ImageList() As ImageList
        Get
            Return myIML
        End Get
        Set(ByVal Value As ImageList)
            If Not (Value Is Nothing) Then
                myIML = Value
                Me.DrawMode = DrawMode.OwnerDrawVariable
                ' The extra two pixels leave a small gap between stacked images.
                Me.ItemHeight = myIML.ImageSize.Height + 2
            End If
        End Set
    End Property

#End Region
#Region " Private Events And Functions "
    Private Sub ZENLELIXComboBox_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles Me.DrawItem
        e.DrawBackground()
        ' With images present, the text is shifted right past the image width plus 3 pixels.
        If (e.Index <> -1) And (Not (myIML Is Nothing)) Then
            Dim thefont As Font = e.Font
            Dim txt As String = Items(e.Index).ToString
            Dim xpos As Integer = myIML.ImageSize.Width + 3
            e.Graphics.DrawString(txt, thefont, Brushes.Black, xpos, e.Bounds.Top)
            ' Items beyond the image count still draw their text, just without an image.
            If e.Index <= (myIML.Images.Count - 1) Then
                e.Graphics.DrawImage(myIML.Images(e.Index), e.Bounds.Left, e.Bounds.Top)
            End If
        ElseIf e.Index <> -1 Then
            Dim thefont As Font = e.Font
            Dim txt As String = Items(e.Index).ToString
            Dim xpos As Integer = 1
            e.Graphics.DrawString(txt, thefont, Brushes.Black, xpos, e.Bounds.Top)
        End If
        e.DrawFocusRectangle()
    End Sub
    Private Sub ZENLELIXComboBox_MeasureItem(ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles Me.MeasureItem
        If Not (myIML Is Nothing) Then
            e.ItemHeight = myIML.ImageSize.Height + 1
            e.ItemWidth = myIML.ImageSize.Width
        End If
    End Sub
#End Region
End Class
End Namespace
