Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.LorvoLix.Gr2D

Namespace UI

<cClassID("0e503905-f893-4f2e-9bfb-84006eafbda9")> _
Partial Public Class frmGRDrawControls

    Private myUserResp As UserResponseTypes
    Public myDrawData As sDrawConstraintData
    Public EntityType As String
    Public EntityCaption As String
    Private myList As String
    Private myIsInitialized As Boolean = False
    Private myCalledInternal As Boolean = False

    ''' <summary>
    ''' The form is a top-most sizable tool window centred on screen. KeyPreview lets the form see
    ''' keys before the grid.
    ''' </summary>
    Public Sub New()
      MyBase.New()
      InitializeComponent()
    End Sub

    ''' <summary>
    ''' Passes the constraint data itself as the event argument.
    ''' </summary>
    Public Event DataChanged(ByVal sender As Object, ByVal e As sDrawConstraintData)

    Private Sub FormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

   End Sub

   Public Property DrawData() As sDrawConstraintData
      Get
         Return myDrawData
      End Get
      Set(ByVal Value As sDrawConstraintData)
         ' Every assignment runs UpdateDisplay, even if the value is unchanged.
         myDrawData = Value
         UpdateDisplay()
      End Set
   End Property

   Public ReadOnly Property UserResponse() As UserResponseTypes
      Get
         Return myUserResp
      End Get
   End Property

   Private Function InitializeData() As FunctionResponse

      Return Nothing

   End Function

   Function UpdateDisplay() As FunctionResponse

      Return Nothing

   End Function

   Function UpdateObject() As FunctionResponse

      Return Nothing

   End Function

   Private Sub flxMain_BeforeEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridView)

   End Sub

   Private Sub flxMain_AfterEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridView)

   End Sub

End Class
End Namespace
