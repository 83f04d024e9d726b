Namespace Common
''' <summary>
''' Expression evaluator of the application (xApp.ExpEvaluator), created by InitializeApplication.
''' </summary>
''' <remarks></remarks>
Public Class CExpression
End Class
End Namespace
