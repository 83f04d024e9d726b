Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.LorvoLix.Gr2D

<cClassID("d3ccd202-2da1-49de-a91f-fd7cc88006ac")> _
Partial Public Class frmGRSelectedList

    Private myEnts As sSelectableList
    ''' <summary>
    ''' Set back to Cancel with each new EntityList and stays Cancel unless an entry is picked, so
    ''' closing through Cancel or the title bar reports Cancel.
    ''' </summary>
    Private myResp As UserResponseTypes = UserResponseTypes.Cancel

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

  Public ReadOnly Property UserResponse() As UserResponseTypes
    Get
      Return myResp
    End Get
  End Property

  Public Property EntityList() As sSelectableList
    Get
      Return myEnts
    End Get
    Set(ByVal Value As sSelectableList)
      ' Assigning refills the list with nothing selected.
      myEnts = Value
      UpdateEntityDisplay()
      ' Each new list starts as Cancel, so an earlier pick does not answer this one.
      myResp = UserResponseTypes.Cancel
    End Set
  End Property


  Private Function UpdateEntityDisplay() As FunctionResponse

    lstEnts.Items.Clear()
    lstEnts.Items.AddRange(myEnts.Values(True))
    lstEnts.SelectedIndex = -1

  End Function


  Private Sub lstEnts_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstEnts.SelectedIndexChanged
    Dim i As Integer

    ' ListBox indices start at 0 and myEnts.Items at 1. Every flag is rewritten, so earlier
    ' selections are cleared.
    For i = 0 To lstEnts.Items.Count - 1
      myEnts.Items(i + 1).Selected = lstEnts.GetSelected(i)
    Next

    ' Any selection change ends the dialog at once with OK.
    myResp = UserResponseTypes.OK
    Me.Close()

  End Sub

  Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
    Me.Close()
  End Sub

End Class
