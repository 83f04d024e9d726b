Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
Partial Public Class cCircle2D
    ''' <summary>
    ''' With DoInitialize the circle is alive, centred at the origin and drawn black 1 unit wide.
    ''' </summary>
    Public Sub New(ByVal DoInitialize As Boolean)
        If DoInitialize Then
            P0 = New sPoint2D(0, 0)
            DrawProps = New sDrawProperties(Color.Black, 1)
            Alive = True
        End If
    End Sub
End Class
End Namespace
