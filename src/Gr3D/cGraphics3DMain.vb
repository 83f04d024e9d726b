' Holds an empty cGraphics3DMain class and cObjDisplayOpt, a field bag of fill and line colors
' with an integer text color and size.
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
Imports System.Drawing

Namespace Gr3D
    <cClassID("7a557add-1c78-4b6f-8703-f6fbf6bd37f9")>
    Public Class cGraphics3DMain

    End Class

#Region "DisplayOptions"
    <cClassID("0b066d3e-816d-4992-ab25-469d9a802f41")>
    Public Class cObjDisplayOpt
        Inherits cBaseObject

        Public FillColor As Color
        Public LineColor As Color
        Public TextColor As Integer
        Public TextSiz As Integer

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal inFill As Color, ByVal inLine As Color)
            FillColor = inFill
            LineColor = inLine
            ' The two-color constructor fills the text fields with fixed defaults; the
            ' parameterless one leaves them 0.
            TextColor = 150
            TextSiz = 8
        End Sub

        Public Overrides Function Clone() As cModelBase
            ' Cloning yields Nothing, so callers get no object back.
            Return Nothing
        End Function
    End Class

#End Region


End Namespace
