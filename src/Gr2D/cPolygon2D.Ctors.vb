Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
Partial Public Class cPolygon2D
    ''' <summary>
    ''' With DoInitialize the polygon is alive, has no points or curve segments yet and is drawn
    ''' black 1 unit wide.
    ''' </summary>
    Public Sub New(ByVal DoInitialize As Boolean)
        If DoInitialize Then
            IDName = "" : DispTag = "" : Tag = "" : XMLTag = ""
            Points = New cPoints2D(0)
            CurveSegments = New cCurveSegments(0)
            DrawProps = New sDrawProperties(Color.Black, 1)
            Alive = True
        End If
    End Sub
End Class
End Namespace
