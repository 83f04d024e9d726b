''' <summary>The activity log on a message label, a tree and a grid.</summary>
Public Class ActivityLogTests

    <Fact>
    Public Sub ActivitiesShowOnLabelTreeAndGrid()
        ' StartApp resets the shared application, and a fresh cActivityLog replaces any log an
        ' earlier test left in xApp.
        StartupTests.StartApp()
        xApp.ActivityLog = New cActivityLog()
        Dim log As cActivityLog = xApp.ActivityLog
        Dim lbl As New Label()
        log.MessageLabel = lbl
        Dim grid As New UI.ZENLELIXGridEditor()
        grid.AddColumns("Activity", "Status")
        log.DisplayControl = grid

        ' With no activity started, AddToCurrent returns Nothing instead of creating a root
        ' activity.
        Assert.Null(log.AddToCurrent("Hooks", "no current activity"))

        ' Beams is the current activity, so each AddToCurrent below makes a child of Beams, and
        ' Stirrups, Bars and Hooks become siblings.
        Dim beams As cActivity = log.ActivityStart("Beams")
        Assert.Equal("Detailing: Beams", lbl.Text)
        Dim stirrups As cActivity = log.AddToCurrent("Stirrups")
        Assert.Equal("Detailing: Stirrups", lbl.Text)
        Dim bars As cActivity = log.AddToCurrent("Bars", ActivityLogTypes.Warning)
        Assert.Equal(ActivityLogTypes.Warning, bars.ActivityType)
        ' When a description is given, the label reads "Beams:Hooks" instead of the "Detailing: "
        ' form.
        Dim hooks As cActivity = log.AddToCurrent("Hooks", "end hooks")
        Assert.Equal("end hooks", hooks.Description)
        Assert.Equal("Beams:Hooks", lbl.Text)
        ' AddNew puts Leg under Stirrups, one level below it: Beams at 0, Stirrups at 1, Leg at 2.
        Dim leg As cActivity = stirrups.AddNew("Leg")
        Assert.Equal(2, leg.LevelID)

        ' When Stirrups ends OK, the label shows the parent and the child; when Beams ends NotOK,
        ' it shows only "Detailing: Beams".
        stirrups.ChangeStatus(FunctionResponse.OK)
        Assert.Equal("Detailing: Beams - Stirrups", lbl.Text)
        beams.ChangeStatus(FunctionResponse.NotOK)
        Assert.Equal("Detailing: Beams", lbl.Text)

        Dim tree As New TreeView()
        ' Each node's text is "name =status", so an untouched activity shows None, and its Tag
        ' holds the activity object.
        log.PopulateTreeView(tree)
        Assert.Equal(1, tree.Nodes.Count)
        Assert.Equal("Beams =NotOK", tree.Nodes(0).Text)
        Assert.Equal(3, tree.Nodes(0).Nodes.Count)
        Assert.Equal("Stirrups =OK", tree.Nodes(0).Nodes(0).Text)
        Assert.Equal("Leg =None", tree.Nodes(0).Nodes(0).Nodes(0).Text)
        Assert.Same(leg, tree.Nodes(0).Nodes(0).Nodes(0).Tag)

        ' Rows are added as activities are created, indented two spaces per level: Beams 0,
        ' Stirrups 1, Bars 2, Hooks 3 and Leg 4, since Leg was created last.
        Assert.Equal("Beams", grid.ItemVal(0, 0))
        Assert.Equal("  Stirrups", grid.ItemVal(1, 0))
        Assert.Equal("OK", grid.ItemVal(1, 1))
        Assert.Equal(4, leg.RowID)
        Assert.Equal("    Leg", grid.ItemVal(4, 0))

        ' a grid assigned later is filled in tree order, each activity once
        Dim grid2 As New UI.ZENLELIXGridEditor()
        ' With the blank entry row off, Rows.Count counts only activity rows.
        grid2.AllowUserToAddRows = False
        grid2.AddColumns("Activity", "Status")
        log.DisplayControl = grid2
        ' Tree order is Beams, Stirrups, Leg, Bars, Hooks, so Leg moves to row 2 and its RowID
        ' follows.
        log.UpdateGridDisplay()
        Assert.Equal(5, grid2.Rows.Count)
        Assert.Equal("    Leg", grid2.ItemVal(2, 0))
        Assert.Equal("OK", grid2.ItemVal(1, 1))
        Assert.Equal(2, leg.RowID)
    End Sub

    ''' <summary>ChangeStatus shows in the activity's own grid row; UpdateGridDisplay adds no rows twice.</summary>
    <Fact>
    Public Sub GridRowsShowTheStatusOnce()
        StartupTests.StartApp()
        xApp.ActivityLog = New cActivityLog()
        Dim grid As New UI.ZENLELIXGridEditor()
        grid.AllowUserToAddRows = False
        grid.AddColumns("Activity", "Status")
        xApp.ActivityLog.DisplayControl = grid
        xApp.ActivityLog.ActivityStart("Beams")
        Dim bars As cActivity = xApp.ActivityLog.AddToCurrent("Bars")
        ' ActivityStart adds Columns as a second root beside Beams.
        Dim cols As cActivity = xApp.ActivityLog.ActivityStart("Columns")
        bars.ChangeStatus(FunctionResponse.OK)
        cols.ChangeStatus(FunctionResponse.NotOK)
        ' Each activity already got its row when created, so this leaves three rows, not six, and
        ' each status sits in its own row.
        xApp.ActivityLog.UpdateGridDisplay()
        Assert.Equal(3, grid.Rows.Count)
        Assert.Equal("None", grid.ItemVal(0, 1))
        Assert.Equal("OK", grid.ItemVal(1, 1))
        Assert.Equal("NotOK", grid.ItemVal(2, 1))
    End Sub

End Class
