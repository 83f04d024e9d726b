''' <summary>
''' A Button preset as "btnOK" with the text "OK" and a 62 by 22 size. These values are reapplied on
''' control creation, overriding any values set in between.
''' </summary>
<ZENLELIXCommon.cClassIDAttribute("dd7a4d65-ee3c-4d96-835f-e8e68226d376")>
Public Class ZENLELIXButtonOK

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Name = "btnOK"
        Text = "OK"
        Width = 62
        Height = 22
    End Sub

    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()

        Name = "btnOK"
        Text = "OK"
        Width = 62
        Height = 22
    End Sub
End Class
