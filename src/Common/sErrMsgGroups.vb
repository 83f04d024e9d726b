Namespace Common
''' <summary>
''' The system error messages recorded while running (xApp.ErrorMessages).
''' </summary>
''' <remarks></remarks>
Public Structure sErrMsgGroups
    Public Messages As List(Of String)
End Structure
End Namespace
