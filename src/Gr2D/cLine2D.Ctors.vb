Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
Partial Public Class cLine2D
    ''' <summary>
    ''' With DoInitialize the line is alive, runs from the origin to the origin, is drawn black 1
    ''' unit wide and has an empty (CurveTypes.None) curve segment, which Move, Rotate and Scale read.
    ''' </summary>
    Public Sub New(ByVal DoInitialize As Boolean)
        If DoInitialize Then
            IDName = "" : DispTag = "" : Tag = "" : XMLTag = ""
            Pt1 = New sPoint2D(0, 0)
            Pt2 = New sPoint2D(0, 0)
            DrawProps = New sDrawProperties(Color.Black, 1)
            CurveSegment = New cCurveSegment
            Alive = True
        End If
    End Sub
End Class
End Namespace
