Namespace Common
''' <summary>
''' The form the application shows its interactive graphics in (cApp.DisplayForm).
''' </summary>
''' <remarks></remarks>
Public Interface iInteractiveDisplayForm
End Interface
End Namespace
