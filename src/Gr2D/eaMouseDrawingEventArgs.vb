' Carries a mouse position for drawing events, taking Single coordinates and exposing them through
' read-only Double properties; MouseClicks keeps no path.
Option Compare Text

Namespace Gr2D
<Global.ZENLELIX.ZENLELIXCommon.cClassIDAttribute("f69494e0-a271-4435-983f-e15981e85536")> _
Public Class eaMouseDrawingEventArgs
    Inherits System.EventArgs

    ''' <summary>
    ''' The Single inputs are widened into the Double fields, so X and Y return the same values.
    ''' </summary>
    Public Sub New(ByVal inX As Single, ByVal inY As Single)
        myX = inX
        myY = inY
    End Sub

    Public Property MouseClicks As sPath2D
        Get
            Return Nothing
        End Get
        Set(value As sPath2D)
        End Set
    End Property

    Private myX As Double
    Public ReadOnly Property X As Double
        Get
            Return myX
        End Get
    End Property
    Private myY As Double

    Public ReadOnly Property Y As Double
        Get
            Return myY
        End Get
    End Property
End Class
End Namespace
