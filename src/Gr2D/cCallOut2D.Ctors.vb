Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
Partial Public Class cCallOut2D
    ''' <summary>
    ''' With DoInitialize the callout is alive, has an empty text and no points, and is drawn black
    ''' 1 unit wide with simple arrow heads.
    ''' </summary>
    Public Sub New(ByVal DoInitialize As Boolean)
        If DoInitialize Then
            IDName = "" : DispTag = "" : MembTag = "" : Tag = "" : XMLTag = ""
            TextPt = New cTextBox
            Points = New cPoints2D(0)
            PtsPrev = New cPoints2D(0)
            DrawProps = New sDrawProperties(Color.Black, 1)
            Arrow1 = New sArrowHead(eArrowHeadTypes.Simple)
            Arrow2 = New sArrowHead(eArrowHeadTypes.Simple)
            Alive = True
        End If
    End Sub

    ''' <summary>
    ''' Makes this a two-dot call: dots at inPt1 and inPt2, a dimension line from inPt3 to inPt4
    ''' carrying inText, and ticks joining the dots to it. The points are global.
    ''' </summary>
    Public Sub MakeTwoDotCall(ByVal inText As String, ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D, ByVal inPt3 As sPoint2D, ByVal inPt4 As sPoint2D)
        COType = CallOutTypes.TwoDotCall
        If TextPt Is Nothing Then TextPt = New cTextBox
        TextPt.Text = inText
        Points = New cPoints2D(0)
        Points.Add(inPt1)
        Points.Add(inPt2)
        Points.Add(inPt3)
        Points.Add(inPt4)
        PointsGlobal = True
        MarkPt = inPt1
    End Sub
End Class
End Namespace
