Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
Partial Public Class cRectangle2D
    ''' <summary>
    ''' With DoInitialize the rectangle is drawn black 1 unit wide.
    ''' </summary>
    Public Sub New(ByVal DoInitialize As Boolean)
        If DoInitialize Then
            IDName = ""
            DrawProps = New sDrawProperties(Color.Black, 1)
        End If
    End Sub
End Class
End Namespace
