Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
Partial Public Class cDimLine2D
    ''' <summary>
    ''' With DoInitialize the dimension line is alive, has no caption, and is drawn black 1 unit
    ''' wide with tick arrow heads.
    ''' </summary>
    Public Sub New(ByVal DoInitialize As Boolean)
        If DoInitialize Then
            IDName = "" : Caption = "" : DispTag = "" : MembTag = "" : Tag = "" : XMLTag = ""
            DrawProps = New sDrawProperties(Color.Black, 1)
            Arrow1 = New sArrowHead(eArrowHeadTypes.Tick)
            Arrow2 = New sArrowHead(eArrowHeadTypes.Tick)
            DrawnRect = New cRectangle2D(True)
            Alive = True
        End If
    End Sub
End Class
End Namespace
