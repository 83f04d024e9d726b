''' <summary>Tree nodes for objects and for general tree items with sub-items and references.</summary>
Public Class TreeViewTests

    <Fact>
    Public Sub TreeItemsPopulateTreeWithSubItemsAndReferences()
        StartupTests.StartApp()
        Dim tree As New TreeView()
        Dim top As TreeNode = tree.Nodes.Add("top")
        Dim obj As New cBaseObject()
        ' AddToTreeNode adds a child under top with key "k1", sets its text and tag, and stores
        ' the new node on the cBaseObject so the object and the node point at each other.
        Dim n1 As TreeNode = xApp.AddToTreeNode(top, "k1", "Beam B1", obj)
        Assert.Same(n1, top.Nodes("k1"))
        Assert.Equal("Beam B1", n1.Text)
        Assert.Same(obj, n1.Tag)
        Assert.Same(n1, obj.TreeNode)
        ' A tag that is not a cBaseObject, here a plain string, is still stored as the node's Tag.
        Assert.Equal("plain", xApp.AddToTreeNode(top, "k2", "Note", "plain").Tag)

        Dim items As New cGenTreeItems()
        Dim model As cGenTreeItem = items.Add(New cGenTreeItem("M", "Model"))
        model.AddSubItem("B", "Beams", "all beams", "Folder")
        model.AddObjectReference("R1", "B1 ref", "Obj-17", "Lib-2", "ref to B1", "Beam")
        items.Add(New cGenTreeItem("H", "Hidden")).ShowInTree = False
        items.Add(New cGenTreeItem("D", "Dead")).Alive = False

        Dim tree2 As New TreeView()
        ' Nodes are built from the items, with sub-items and object references as child nodes in
        ' the order they were added, and each node is tagged with its cGenTreeItem.
        items.PopulateTreeView(tree2)
        Assert.Equal(1, tree2.Nodes.Count)
        Assert.Equal("Model", tree2.Nodes(0).Text)
        Assert.Same(model, tree2.Nodes(0).Tag)
        Assert.Equal(2, tree2.Nodes(0).Nodes.Count)
        Dim beams As cGenTreeItem = CType(tree2.Nodes(0).Nodes(0).Tag, cGenTreeItem)
        Assert.Equal("Beams", tree2.Nodes(0).Nodes(0).Text)
        Assert.Equal("all beams", beams.Description)
        Assert.Same(model, beams.Parent)
        ' A plain sub-item has no referenced object and returns empty text; the reference item
        ' returns its "Obj-17".
        Assert.Equal("", beams.GetRefObjID())
        Dim ref As cGenTreeItem = CType(tree2.Nodes(0).Nodes(1).Tag, cGenTreeItem)
        Assert.Equal("B1 ref", tree2.Nodes(0).Nodes(1).Text)
        Assert.Equal("Obj-17", ref.GetRefObjID())
        ' The node for the object reference comes out checked.
        Assert.True(tree2.Nodes(0).Nodes(1).Checked)
    End Sub

End Class
