Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
Partial Public Class cCircularArc
    ''' <summary>
    ''' With DoInitialize the arc is drawn black 1 unit wide.
    ''' </summary>
    Public Sub New(ByVal DoInitialize As Boolean)
        If DoInitialize Then
            Drawprops = New sDrawProperties(Color.Black, 1)
        End If
    End Sub
End Class
End Namespace
