''' <summary>Object collections and the undo and redo lists.</summary>
Public Class CollectionUndoTests

    ''' <summary>
    ''' The IDName is derived from the caption, so the same object can be found either way.
    ''' </summary>
    Private Shared Function Obj(ByVal inCap As String) As cBaseObject
        Dim o As New cBaseObject()
        o.Caption = inCap
        o.IDName = "id" & inCap
        Return o
    End Function

    <Fact>
    Public Sub CollectionFindsInsertsRemovesPurgesAndClones()
        StartupTests.StartApp()
        Dim a As cBaseObject = Obj("A"), b As cBaseObject = Obj("B"), c As cBaseObject = Obj("C")
        Dim col As New cBaseObjectCollection()
        col.Add(a)
        col.Add(c)
        ' B goes in before index 1, between A and C.
        col.InsertItemBefore(1, b)
        col.InsertItemAfter(5, Obj("X"))                      ' out of range: nothing added
        ' Captions is 1-based, with Nothing at index 0.
        Assert.Equal(New String() {Nothing, "A", "B", "C"}, col.Captions)
        ' The lookup ignores case: "b" finds "B".
        Assert.Same(b, col.FindByCaption("b"))
        Assert.Same(c, col.FindByIDName("idC"))
        Assert.Null(col.FindByIDName("none"))
        Dim d As New cBaseObject(), e As New cBaseObject()
        col.Add(d)
        col.Add(e)
        ' Objects left without a name get distinct generated IDNames, so e is found, not d.
        Assert.Same(e, col.FindByIDName(e.IDName))               ' generated IDs differ
        ' Removing index 4 before 3 keeps the lower index pointing at d, which leaves A, B, C.
        col.RemoveItemAt(4)
        col.RemoveItemAt(3)

        Assert.True(col.Contains(b))
        Assert.Equal(3, col.Count)
        ' Contains compares references, so a new object with equal caption and ID is not found.
        Assert.False(col.Contains(Obj("B")))
        Assert.True(col.RemoveItem(b))
        Assert.Equal(2, col.Count)
        Assert.False(col.RemoveItem(b))
        ' An index outside the list is ignored.
        col.Remove(7)
        Assert.Equal(2, col.Count)

        ' AliveCount leaves out items marked dead, and Purge removes them, so only C stays.
        a.Alive = False
        Assert.Equal(1, col.AliveCount)
        col.Purge()
        Assert.Equal(1, col.Count)
        col.Insert(0, b)
        Assert.Same(b, col(0))

        col.Caption = "Members"
        ' Clone copies the caption and makes new item objects; Clone(False) copies no items.
        Dim copy As cBaseObjectCollection = col.Clone()
        Assert.Equal("Members", copy.Caption)
        Assert.Equal(New String() {Nothing, "B", "C"}, copy.Captions)
        Assert.NotSame(b, copy(0))
        Assert.Equal(0, col.Clone(False).Count)
    End Sub

    <Fact>
    Public Sub OperationsMoveBetweenUndoAndRedo()
        StartupTests.StartApp()
        Dim app As cApp = xApp.App
        Dim a As cBaseObject = Obj("A")
        Dim col As New cBaseObjectCollection()
        col.Add(a)
        col.Add(Obj("B"))

        ' Parameters are indexed from 0, so the second value, 2.0, is at index 1.
        Dim op1 As cOperation = app.UndoList.AddNew("Move", a, 1.0, 2.0)
        Assert.Equal("Move", op1.IDName)
        Assert.Same(a, op1.TargetObjets(0))
        Assert.Equal(2.0, op1.Parameters(1))
        ' A collection target adds each of its members, here two, and the middle argument becomes
        ' OperationType.
        Dim op2 As cOperation = app.UndoList.AddNew("Del", "Delete", col)
        Assert.Equal("Delete", op2.OperationType)
        Assert.Equal(2, op2.TargetObjets.Count)
        ' An empty name takes the operation's position, here "3".
        Dim op3 As cOperation = app.UndoList.Add(New cOperation("", col))
        Assert.Equal("3", op3.IDName)

        ' RemoveFromUndo moves op2 to the redo list, and RemoveFromRedo moves it back to the end
        ' of the undo list; an out-of-range Remove changes nothing.
        app.RemoveFromUndo(1)
        Assert.Equal(2, app.UndoList.Count)
        Assert.Same(op2, app.RedoList(0))
        app.RemoveFromRedo(0)
        Assert.Equal(0, app.RedoList.Count)
        Assert.Same(op2, app.UndoList(2))
        app.UndoList.Remove(9)
        Assert.Equal(3, app.UndoList.Count)
    End Sub

End Class
