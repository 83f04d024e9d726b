' Tracks the top-level activities and the one currently in progress, and mirrors them into an
' optional grid and an optional status label. ActivityStart creates a level-0 activity and makes
' it current; the AddToCurrent overloads attach children beneath the current activity through
' cActivity.AddNew, which in turn calls back into AddRow. AddRow and UpdateActivityStatusDisplay
' are the only places that write grid cells: column 0 holds the indented caption and column 1 the
' status. UpdateGridDisplay clears the grid and has every top-level activity re-add itself and its
' subtree. Rows only appear after DisplayControl is set and the grid has columns.
Option Compare Text
Imports ZENLELIX.LorvoLix.UI


Namespace Common
<ZENLELIX.ZENLELIXCommon.cClassID("d3bb9ee9-1b22-4b3d-9704-7d8462b817f8")> _
Public Class cActivityLog

    Private myActs As New cActivities
    Private myCurrAct As cActivity
    ''' <summary>
    ''' Index of the last row added; AddRow returns it unchanged when no row can be added, so such
    ''' activities share the previous row index.
    ''' </summary>
    Private myCurrRow As Integer
    Private myForm As Form
    Private myGrid As ZENLELIXGridEditor
    Private myMessageLabel As Label

    Public Property LogForm() As Form
        Get
            Return myForm
        End Get
        Set(ByVal inVal As Form)
            myForm = inVal
        End Set
    End Property

    Public Property MessageLabel() As Label
        Get
            Return myMessageLabel
        End Get
        Set(ByVal inVal As Label)
            myMessageLabel = inVal
        End Set
    End Property
    Public Property DisplayControl() As ZENLELIXGridEditor
        Get
            Return myGrid
        End Get
        Set(ByVal inVal As ZENLELIXGridEditor)
            myGrid = inVal
            With myGrid
            End With
            ' A newly assigned grid starts the row counter again at 0.
            myCurrRow = 0
        End Set
    End Property
    Public Function ActivityStart(ByVal inCap As String) As cActivity
        myCurrAct = myActs.AddNew(inCap)
        myCurrAct.LevelID = 0
        ' The root's row is recorded so later status changes can update its cell.
        myCurrAct.RowID = AddRow(myCurrAct)
        If Not (myMessageLabel Is Nothing) Then
            myMessageLabel.Text = "Detailing: " + inCap
            myMessageLabel.Refresh()
        End If
        Return myCurrAct
    End Function

    Public Function AddToCurrent(ByVal inCap As String) As cActivity
        If Not (myCurrAct Is Nothing) Then
            Dim lAct As cActivity
            lAct = myCurrAct.AddNew(inCap)
            If Not (myMessageLabel Is Nothing) Then
                myMessageLabel.Text = "Detailing: " + inCap
                myMessageLabel.Refresh()
            End If
            Return lAct
        Else
            ' This parent is not put into myActs, so it and its children are left out of
            ' PopulateTreeView and of grid rebuilds; its LevelID stays 0, so the child gets level
            ' 1.
            myCurrAct = New cActivity("New Activity")
            Dim lAct As cActivity
            lAct = myCurrAct.AddNew(inCap)
            If Not (myMessageLabel Is Nothing) Then
                ' In this branch the label reads "Caption:child" instead of the "Detailing:" form.
                myMessageLabel.Text = myCurrAct.Caption + ":" + inCap
                myMessageLabel.Refresh()
            End If
            Return lAct
        End If
    End Function

    ''' <summary>
    ''' The new activity takes inType. A current activity must already exist, otherwise this
    ''' throws a NullReferenceException.
    ''' </summary>
    Public Function AddToCurrent(ByVal inCap As String, ByVal inType As ActivityLogTypes) As cActivity
        If Not (myMessageLabel Is Nothing) Then
            myMessageLabel.Text = "Detailing: " + inCap
            myMessageLabel.Refresh()
        End If
        Dim lAct As cActivity = myCurrAct.AddNew(inCap)
        ' The type is assigned after AddNew, so the grid row for the new child has already been
        ' added by then.
        lAct.ActivityType = inType
        Return lAct
    End Function

    Public Function AddToCurrent(ByVal inCap As String, ByVal inDesc As String) As cActivity
        If Not (myCurrAct Is Nothing) Then
            Dim lAct As cActivity
            lAct = myCurrAct.AddNew(inCap, inDesc)
            If Not (myMessageLabel Is Nothing) Then
                myMessageLabel.Text = myCurrAct.Caption + ":" + inCap
                myMessageLabel.Refresh()
            End If
            Return lAct
        Else
            ' Unlike the caption-only overload, no parent is created here; callers get Nothing
            ' when no activity is current.
            Return Nothing
        End If
    End Function

    Public Property CurrentActivity() As cActivity
        Get
            Return myCurrAct
        End Get
        Set(ByVal inVal As cActivity)
            myCurrAct = inVal
        End Set
    End Property
    Public Sub PopulateTreeView(ByVal inTree As TreeView)
        Dim I As Integer
        Dim lNode As TreeNode
        For I = 0 To myActs.Count - 1
            lNode = inTree.Nodes.Add(myActs(I).Caption + " =" + myActs(I).Status.ToString)
            lNode.Tag = myActs(I)
            lNode.Expand()
            myActs(I).PopulateTreeViewNode(lNode)
        Next
    End Sub
    Public Function UpdateGridDisplay() As FunctionResponse
        Dim I As Integer
        ' The rows are cleared before the rebuild so that each activity's re-added row index
        ' matches its new position.
        If Not (myGrid Is Nothing) Then myGrid.Rows.Clear()
        For I = 0 To myActs.Count - 1
            myActs(I).UpdateGridDisplay()
        Next
    End Function
    Public Function AddRow(ByVal inAct As cActivity) As Integer
        If Not (myGrid Is Nothing) AndAlso myGrid.ColumnCount > 0 Then
            ' Column 0 indents the caption by two spaces per level, e.g. LevelID 2 gives four
            ' leading spaces; column 1 is the status text. The returned index becomes the
            ' activity's RowID.
            myCurrRow = myGrid.Rows.Add(Space(2 * inAct.LevelID) + inAct.Caption, inAct.Status.ToString)
        End If
        Return myCurrRow
    End Function
    Public Sub UpdateActivityStatusDisplay(ByVal inAct As cActivity)
        ' Column 1 is the status column written by AddRow; the row is found through the RowID
        ' recorded when the activity was added.
        If Not (myGrid Is Nothing) Then myGrid.ItemVal(inAct.RowID, 1) = inAct.Status.ToString
        ' The label is reached through the global xApp.ActivityLog, not through this instance's
        ' own field.
        If Not (xApp.ActivityLog.MessageLabel Is Nothing) Then
            Dim lString As String
            If Not (xApp.ActivityLog.CurrentActivity Is Nothing) Then
                lString = xApp.ActivityLog.CurrentActivity.Caption
                ' The comparison ignores case under Option Compare Text. When the activity is the
                ' current one, the prefix is dropped: current "Load" with inAct "Load" gives
                ' "Detailing: Load", and a child "Read" gives "Detailing: Load - Read".
                If lString = inAct.Caption Then
                    lString = ""
                Else
                    lString = lString + " - "
                End If
                xApp.ActivityLog.MessageLabel.Text = "Detailing: " + lString + inAct.Caption
            Else
                xApp.ActivityLog.MessageLabel.Text = "Detailing: " + inAct.Caption
            End If
            xApp.ActivityLog.MessageLabel.Refresh()
        End If
    End Sub

End Class
End Namespace
