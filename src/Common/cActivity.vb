' Models one node in a tree of activities: each activity owns a list of child activities and
' records its depth and the grid row it occupies in the application's activity log. AddNew creates
' a child one level deeper, has xApp.ActivityLog add a row for it, keeps the returned row index
' and updates the log's message label. ChangeStatus relies on that stored row so the log can
' rewrite the status cell later. UpdateGridDisplay and PopulateTreeViewNode walk the subtree
' depth-first, parent before children, to rebuild the grid rows or fill a TreeView.
Option Compare Text

Namespace Common
<ZENLELIX.ZENLELIXCommon.cClassID("d8a39bb8-d28c-4689-9426-2b6cda52fee3")> _
Public Class cActivity
    Inherits cBaseObject

    Private myStatus As FunctionResponse = FunctionResponse.None
    Private myType As ActivityLogTypes = ActivityLogTypes.Wait
    ''' <summary>
    ''' Child activities; each one is created through AddNew and may hold children of its own.
    ''' </summary>
    Private myActs As New cActivities
    Private myRowID As Integer
    Private myLevelID As Integer

    Public Sub New(ByVal inCap As String)
        Caption = inCap
    End Sub

    Public Function AddNew(ByVal inCap As String) As cActivity
        Dim lAct As cActivity
        lAct = myActs.AddNew(inCap)
        ' Depth is set before AddRow because AddRow indents the caption by LevelID; for example, a
        ' root at 0 gives children at 1 and grandchildren at 2.
        lAct.LevelID = LevelID + 1
        ' The returned row index is what UpdateActivityStatusDisplay later uses to find this
        ' child's status cell.
        lAct.RowID = xApp.ActivityLog.AddRow(lAct)
        If Not (xApp.ActivityLog.MessageLabel Is Nothing) Then
            xApp.ActivityLog.MessageLabel.Text = "Detailing: " + Caption + " - " + inCap
            xApp.ActivityLog.MessageLabel.Refresh()
        End If
        Return lAct
    End Function

    Public Function AddNew(ByVal inCap As String, ByVal inDesc As String) As cActivity
        Dim lAct As cActivity
        lAct = myActs.AddNew(inCap, inDesc)
        lAct.LevelID = LevelID + 1
        lAct.RowID = xApp.ActivityLog.AddRow(lAct)
        If Not (xApp.ActivityLog.MessageLabel Is Nothing) Then
            xApp.ActivityLog.MessageLabel.Text = "Detailing: " + Caption + " - " + inCap
            xApp.ActivityLog.MessageLabel.Refresh()
        End If
        Return lAct
    End Function

    Public Property LevelID() As Integer
        Get
            Return myLevelID
        End Get
        Set(ByVal inVal As Integer)
            myLevelID = inVal
        End Set
    End Property

    Public Property RowID() As Integer
        Get
            Return myRowID
        End Get
        Set(ByVal inVal As Integer)
            myRowID = inVal
        End Set
    End Property

    Public Property Status() As FunctionResponse
        Get
            Return myStatus
        End Get
        Set(ByVal inVal As FunctionResponse)
            myStatus = inVal
        End Set
    End Property

    Public Property ActivityType() As ActivityLogTypes
        Get
            Return myType
        End Get
        Set(ByVal inVal As ActivityLogTypes)
            myType = inVal
        End Set
    End Property

    Public Sub ChangeStatus(ByVal inVal As FunctionResponse)
        myStatus = inVal
        ' The stored status must be set first because the log reads inAct.Status to fill the grid
        ' cell and the label.
        xApp.ActivityLog.UpdateActivityStatusDisplay(Me)
    End Sub

    Public Function UpdateGridDisplay() As FunctionResponse
        Dim I As Integer
        ' A new row is added and RowID refreshed because the log clears the grid before a rebuild,
        ' so old row indexes no longer apply; children follow their parent, giving pre-order rows.
        myRowID = xApp.ActivityLog.AddRow(Me)
        For I = 0 To myActs.Count - 1
            myActs(I).UpdateGridDisplay()
        Next
    End Function

    Public Sub PopulateTreeViewNode(ByVal inNode As TreeNode)
        Dim I As Integer
        Dim lNode As TreeNode
        For I = 0 To myActs.Count - 1
            ' Node text has the form "Caption =Status", e.g. "Load =None".
            lNode = inNode.Nodes.Add(myActs(I).Caption + " =" + myActs(I).Status.ToString)
            ' The Tag lets code that handles a selected node get back to its activity.
            lNode.Tag = myActs(I)
            lNode.Expand()
            myActs(I).PopulateTreeViewNode(lNode)
        Next
    End Sub

End Class
End Namespace
