' Holds the viewer's private enums, structures and event delegate types, plus helpers that read
' viewer state. GetBasicDrawMode sorts the detailed viewer mode into a few categories, and
' IsDrawModeActive tests whether an interactive drawing mode is set. FormatLength turns a model
' length into display text using the viewer's digit count and dimension scale.
Option Compare Text
Option Explicit On
Option Strict On

Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.ZENLELIXCommon

Imports System.Drawing

Imports SharpDX

Namespace Gr2D
Partial Public Class cGraphicViewerGDI

#Region "CODE SECTION 007: Private Declarations"
    '*****************************************
    '**               CODE START            **
    '*****************************************

    Private Enum BasicDrawModes
        None
        [Selection]
        ''' <summary>
        ''' Select is an alias with the same value as Selection (1), so the two compare equal.
        ''' DrawInactive continues from that value as 2.
        ''' </summary>
        [Select] = [Selection]
        DrawInactive
        DrawNPoints
        DrawLine
        DrawPoly
        DrawObject
        ZoomPan
    End Enum
    Private Enum MouseEventTypes
        Up
        Down
        Move
        Hover
        Click
    End Enum

    ''' <summary>
    ''' Keeps separate records for the pointer's down, move and up events, so a drag can be measured
    ''' from the down point.
    ''' </summary>
    Private Structure sCurrentMouse
        Dim Down As sMouseCord
        Dim Move As sMouseCord
        Dim Up As sMouseCord
    End Structure
    Private Structure sImageDrawOpts
        Public ZoomFactor As Single
        Public DrawWin As cRectangle2D
        Public PanX As Single
        Public PanY As Single
    End Structure
    ''' <summary>
    ''' A public structure, so handlers receive it by value and changes they make do not reach the
    ''' viewer.
    ''' </summary>
    Public Structure sViewWindow
        Public ScaleX As Double
        Public ScaleY As Double
        Public OffsetX As Double
        Public OffsetY As Double
        Public MarLeft As Double
        Public MarRight As Double
        Public MarTop As Double
        Public MarBot As Double
        Public Width As Double
        Public Height As Double
        Public ZoomFact As Double
    End Structure

    ''' <summary>
    ''' Delegate signatures for the viewer's events. Parameters named "out" are still passed ByVal.
    ''' </summary>
    Public Delegate Sub AfterRefreshViewEventHandler(Sender As cGraphicViewerGDI, outCurrentWindow As sViewWindow, outPaper As System.Drawing.Graphics)
    Public Delegate Sub AfterResetViewEventHandler(Sender As cGraphicViewerGDI, outCurrentWindow As sViewWindow)
    Public Delegate Sub BeforeRefreshViewEventHandler(Sender As cGraphicViewerGDI, outCurrentWindow As sViewWindow)
    Public Delegate Sub BeforeResetViewEventHandler(Sender As cGraphicViewerGDI, outCurrentWindow As sViewWindow)
    Public Delegate Sub CancelContinuousDrawByRightClickEventHandler(Sender As cGraphicViewerGDI)
    Public Delegate Sub DrawCancelledEventHandler(Sender As cGraphicViewerGDI, DrawMode As GrViewerModes)
    Public Delegate Sub DrawEndedEventHandler(Sender As cGraphicViewerGDI, Path As sPath2D)
    Public Delegate Sub DrawMouseDownEventHandler(Sender As cGraphicViewerGDI, e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub HoverSelectedEventHandler(Sender As cGraphicViewerGDI, SelList As cGraphicObjects)
    Public Delegate Sub KeyPressedEventHandler(outKeySeq As String)
    Public Delegate Sub MouseMoveEndedEventHandler(Sender As cGraphicViewerGDI, e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub ObjectsDeletedEventHandler(DelObjs As cGraphicObjects)
    Public Delegate Sub ObjectsSelectedEventHandler(Sender As cGraphicViewerGDI, SelList As cGraphicObjects)
    Public Delegate Sub SnapLinesDeactivatedEventHandler(LineCount As Integer)
    Public Delegate Sub SnapPointsDeactivatedEventHandler(PointCount As Integer)
    Public Delegate Sub TextEditedEventHandler(Sender As cGraphicViewerGDI, SourceID As String, outText As String)
    Public Delegate Sub UndoUpdatedEventHandler()

    ''' <summary>
    ''' Each line-, polygon-, zoom/pan- or object-drawing mode maps to its category, and any mode
    ''' not listed falls back to Selection.
    ''' </summary>
    Private Function GetBasicDrawMode() As BasicDrawModes
        Select Case myDrawMode
            Case GrViewerModes.DrawPolygon, GrViewerModes.DrawRectangle,
                 GrViewerModes.DrawFixedPolygon, GrViewerModes.DrawPie, GrViewerModes.DrawRegularPolygon,
                 GrViewerModes.DrawArbPoly, GrViewerModes.DrawArbPolyline, GrViewerModes.DrawAngledRectangle,
                 GrViewerModes.DrawCurve, GrViewerModes.DrawCircle2Point, GrViewerModes.DrawCircle3Point,
                 GrViewerModes.DrawDimLine3Point, GrViewerModes.Draw3PointArc
                Return BasicDrawModes.DrawPoly
            Case GrViewerModes.DrawLine, GrViewerModes.DrawLineList, GrViewerModes.DrawPolyLine
                Return BasicDrawModes.DrawLine
            Case GrViewerModes.Pan, GrViewerModes.MovePan, GrViewerModes.ZoomA, GrViewerModes.ZoomIn, GrViewerModes.ZoomWindow, GrViewerModes.ZoomOut
                Return BasicDrawModes.ZoomPan
            Case GrViewerModes.DrawObject, GrViewerModes.DrawText
                Return BasicDrawModes.DrawObject
            Case Else
                Return BasicDrawModes.Selection
        End Select
    End Function
    Private Function IsModelMoveActive() As Boolean
        Return myIsModelMoving
    End Function
    ''' <summary>
    ''' This list differs from GetBasicDrawMode. DrawTextBox counts as active here but maps to
    ''' Selection there, while DrawObject and DrawText map to DrawObject there but are not active
    ''' here.
    ''' </summary>
    Private Function IsDrawModeActive() As Boolean
        Select Case myDrawMode
            Case GrViewerModes.DrawPie, GrViewerModes.DrawPolygon,
                GrViewerModes.DrawPolyLine, GrViewerModes.DrawLine, GrViewerModes.DrawLineList,
                 GrViewerModes.DrawFixedPolygon, GrViewerModes.DrawRegularPolygon, GrViewerModes.DrawRectangle,
                 GrViewerModes.DrawTextBox,
                 GrViewerModes.DrawArbPoly, GrViewerModes.DrawArbPolyline, GrViewerModes.DrawAngledRectangle,
                 GrViewerModes.DrawCurve, GrViewerModes.DrawCircle2Point, GrViewerModes.DrawCircle3Point,
                 GrViewerModes.DrawDimLine3Point, GrViewerModes.Draw3PointArc
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Applies myDimScale before formatting. Example: 1.5 with scale 12 and one digit gives "18.0".
    ''' </summary>
    Private Function FormatLength(inL As Double) As String
        Dim aFormat As String
        Select Case myNDigits
            Case 0
                aFormat = "####0"
            Case 1
                aFormat = "####0.0"
            Case 2
                aFormat = "####0.00"
            Case 3
                ' Three digits shows two or three decimals. Any other value, including a negative
                ' one, shows two to four.
                aFormat = "###0.00#"
            Case Else
                aFormat = "###0.00##"
        End Select
        Return Format(inL * myDimScale, aFormat)
    End Function
    Private Sub ClearMouseTrack()
        myMouseTrack = Nothing
    End Sub
    '*****************************************
    '**               CODE END              **
    '*****************************************
#End Region

End Class
End Namespace
