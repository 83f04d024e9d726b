Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
Partial Public Class cGraphicObject
    ''' <summary>
    ''' Constructor that can skip the call to Initialize.
    ''' </summary>
    Public Sub New(ByVal DoInitialize As Boolean)
        MyBase.New(False)
        If DoInitialize Then Me.Initialize()
    End Sub

    ''' <summary>
    ''' Copy constructor; calls the InitializeMeFrom virtual method.
    ''' </summary>
    Public Sub New(ByVal value As cGraphicObject)
        MyBase.New(False)
        InitializeMeFrom(value)
    End Sub
End Class
End Namespace
