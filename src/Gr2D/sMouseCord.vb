Namespace Gr2D
''' <summary>
''' One mouse position seen by the viewer: device pixels, the projected position as moved (Raw)
''' and the projected position after snaps (X, Y)
''' </summary>
Public Structure sMouseCord
    Public Button As Windows.Forms.MouseButtons
    Public XDev As Single
    Public YDev As Single
    Public XRaw As Double
    Public YRaw As Double
    Public X As Double
    Public Y As Double
    Public Active As Boolean
    Public Key As Windows.Forms.Keys
End Structure
End Namespace
