' Builds a browser tree of cGenTreeItem nodes whose children sit in cGenTreeItems collections, and
' copies it into a Windows Forms TreeView. Children are added through AddSubItem or
' AddObjectReference, and PopulateTreeView then walks the roots recursively, tagging each TreeNode
' with its item. The file also holds plain flag holders for item visibility, and cOperation, which
' pairs an ID and type with its own list of target objects and parameters. cOperations collects
' the operations.
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
Imports System.Windows.Forms

Namespace Common

''' <summary>
''' A browser tree item. Its children live in myNodes, and Parent is a back reference that
''' AddSubItem and AddObjectReference fill in for the items they add.
''' </summary>
<cClassID("cb2e0935-a23b-4b5d-bf9f-1df6c3c96264")> _
Public Class cGenTreeItem
    Inherits cBaseObject


    'Note: parent or sub tree items should be kept seperate (not in a collection)
    'Rather,  a reference from the schema object model should be the true parent
    'unless there is a different situation, such as a 3D view or long section
    'I don't like this, but sometimes it's the only way to create a proper tree structure

    Dim myNodes As New cGenTreeItems
    ''' <summary>
    ''' This is set by the four-argument constructor or through the Parent property.
    ''' </summary>
    Dim myParent As cGenTreeItem
    Dim mySelected As Boolean = False
    ''' <summary>
    ''' Copied to TreeNode.Checked, so nodes appear checked unless this is changed.
    ''' </summary>
    Dim myChecked As Boolean = True
    Dim myShowInTree As Boolean = True
    Dim myShowInTable As Boolean = True
    Private myItemType As String
    ''' <summary>
    ''' Stays empty unless the item was created through AddObjectReference on its parent.
    ''' </summary>
    Private myRefObjID As String = ""

    Public Sub New(ByVal inID As String, ByVal inCap As String)
        MyBase.New()
        IDName = inID
        Caption = inCap
    End Sub

    Public Sub New(ByVal inID As String, ByVal inCap As String, ByVal inType As String, ByVal inParent As cGenTreeItem)
        MyBase.New()
        IDName = inID
        Caption = inCap
        myItemType = inType
        myParent = inParent
    End Sub

    Public Sub AddObjectReference(ByVal inID As String, ByVal inCap As String, ByVal inObjID As String, ByVal inObjLibID As String, ByVal inDesc As String, ByVal inType As String)

        AddSubItem(inID, inCap, inDesc, inType)
        ' AddSubItem appends, so the last entry is the item just created. Nothing else may add to
        ' myNodes between the two steps.
        myNodes(myNodes.Count - 1).myRefObjID = inObjID

    End Sub

    Public Sub AddSubItem(ByVal inID As String, ByVal inCap As String, ByVal inDesc As String, ByVal inType As String)
        ' Add returns its argument, which lets the new child's Description be set in the same
        ' statement. Passing Me makes this item the child's parent.
        myNodes.Add(New cGenTreeItem(inID, inCap, inType, Me)).Description = inDesc
    End Sub

    Public Function GetRefObjID() As String

        Return myRefObjID

    End Function

    Public Property LibItemType As String
        Get
            Return ""
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property Parent As cGenTreeItem
        Get
            Return myParent
        End Get
        Set(value As cGenTreeItem)
            myParent = value
        End Set
    End Property

    Public Property Selected As Boolean
        Get
            Return mySelected
        End Get
        Set(value As Boolean)
            mySelected = value
        End Set
    End Property

    Public Property ShowInTree As Boolean
        Get
            Return myShowInTree
        End Get
        Set(value As Boolean)
            myShowInTree = value
        End Set
    End Property

    Public Property ShowInTable As Boolean
        Get
            Return myShowInTable
        End Get
        Set(value As Boolean)
            myShowInTable = value
        End Set
    End Property

    ''' <summary>
    ''' Fills the given node from this item, then adds a subnode for each child that is alive and
    ''' has ShowInTree set, and recurses into it. A hidden or dead child drops its whole subtree
    ''' from the view. The Tag holds the item so tree event handlers can get back to it.
    ''' </summary>
    Public Sub PopulateTreeViewNode(ByVal inNode As TreeNode)

        Dim iCount As Integer
        Dim subNode As TreeNode

        With inNode
            .Text = Caption
            .Tag = Me
            .Checked = myChecked
        End With

        'Recursive call to enumerate subnodes
        For iCount = 0 To myNodes.Count - 1 Step 1
            If myNodes(iCount).Alive And myNodes(iCount).ShowInTree Then
                subNode = inNode.Nodes.Add(myNodes(iCount).Caption)
                subNode.Tag = myNodes(iCount)
                myNodes(iCount).PopulateTreeViewNode(subNode)
            End If
        Next

    End Sub

End Class


<cClassID("f81d7b2c-af63-4f6b-b5a9-90951270caaf")> _
Public Class cGenTreeItems
    Inherits cBaseObjectCollection


    ''' <summary>
    ''' Only root items are added here, and each root fills its own subtree. Nodes already in the
    ''' tree are left in place and the new roots are appended after them.
    ''' </summary>
    Public Sub PopulateTreeView(ByVal inTree As TreeView)


        Dim iCount As Integer


        For iCount = 0 To Me.Count - 1 Step 1
            If Item(iCount).Alive And Item(iCount).ShowInTree Then
                Item(iCount).PopulateTreeViewNode(inTree.Nodes.Add(Item(iCount).Caption))
            End If
        Next

    End Sub

    Public Shadows Function Add(ByVal inObj As cGenTreeItem, Optional ByVal inKey As String = "") As cGenTreeItem

        ' The item itself is returned, so callers can chain property sets on it.
        MyBase.Add(inObj)
        Return inObj

    End Function

    Public Shadows Sub Remove(ByVal Index As Integer)

        ' An out-of-range index is ignored instead of throwing. For example, with Count 3, Index 3
        ' or -1 does nothing.
        If Index > Me.Count - 1 Or Index < 0 Then
            Exit Sub
        End If

        Me.RemoveAt(Index)

    End Sub

    Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As cGenTreeItem
        Get
            ' The cast throws if the underlying list holds an object that is not a cGenTreeItem.
            Return CType(MyBase.Item(Index), cGenTreeItem)
        End Get
    End Property


End Class


<cClassID("71b0fd9a-45ad-47cc-96f0-5dd7a9ce4515")> _
Public Class cItemVisibility
    Public VBars As Boolean
    Public HBars As Boolean
    Public Hoops As Boolean
    Public RebarCalls As Boolean
    Public ShowDoubleLine As Boolean

    ''' <summary>
    ''' Bar and hoop flags start on and rebar calls off. ShowDoubleLine keeps its default of False.
    ''' </summary>
    Sub New(ByVal inDef As Double)

        VBars = True
        HBars = True
        Hoops = True
        RebarCalls = False

    End Sub

End Class


<cClassID("20dfc1d2-ebcf-4b5c-a642-f919da72d384")> _
Public Class cItemVisible
    Public Visible As Boolean
    Public Fill As Boolean
    Public Outline As Boolean
    Public LengthDim As Boolean
    Public ThickDim As Boolean
    Public Label As Boolean
    Public CLine As Boolean

    ''' <summary>
    ''' All seven flags start from the same value, so an item is either fully shown or fully hidden.
    ''' </summary>
    Sub New(ByVal inDef As Boolean)

        Visible = inDef
        Fill = inDef
        LengthDim = inDef
        Label = inDef
        ThickDim = inDef
        CLine = inDef
        Outline = inDef

    End Sub

    ''' <summary>
    ''' Sets the same seven flags as the constructor, so they always switch together.
    ''' </summary>
    Sub SetVisible(ByVal inVal As Boolean)


        Visible = inVal
        Fill = inVal
        LengthDim = inVal
        Label = inVal
        ThickDim = inVal
        CLine = inVal
        Outline = inVal


    End Sub

End Class


<cClassID("ef048c32-1642-4f7a-9da6-b7ea58157774")> _
Public Class cOperation
    Inherits cBaseObject

    Dim myOpType As String
    Dim myObjects As New cBaseObjectCollection
    ''' <summary>
    ''' Holds the ParamArray array exactly as it was passed in.
    ''' </summary>
    Dim myParams() As Object

    Sub New(ByVal inID As String, ByVal inObjs As cBaseObjectCollection, ParamArray inParam() As Object)
        MyBase.New()

        IDName = inID

        Dim iCount As Integer
        ' The targets are added one by one to this operation's own collection. Later adds or
        ' removes on the caller's collection therefore don't change it, but the objects themselves
        ' are shared.
        For iCount = 0 To inObjs.Count - 1 Step 1
            myObjects.Add(inObjs(iCount))
        Next

        myParams = inParam

    End Sub

    ''' <summary>
    ''' Same as the first constructor but also records the operation type, which the first one
    ''' leaves as Nothing.
    ''' </summary>
    Sub New(ByVal inID As String, ByVal inType As String, ByVal inObjs As cBaseObjectCollection, ParamArray inParam() As Object)
        MyBase.New()

        IDName = inID
        myOpType = inType

        Dim iCount As Integer
        For iCount = 0 To inObjs.Count - 1 Step 1
            myObjects.Add(inObjs(iCount))
        Next

        myParams = inParam

    End Sub

    Public Property OperationType As String
        Get
            Return myOpType
        End Get
        Set(value As String)
            myOpType = value
        End Set
    End Property

    Public Property TargetObjets As cBaseObjectCollection
        Get
            Return myObjects
        End Get
        Set(value As cBaseObjectCollection)

            ' The setter appends to the existing targets instead of replacing them. For example,
            ' with 2 targets, assigning a collection of 3 gives 5.
            Dim iCount As Integer
            For iCount = 0 To value.Count - 1 Step 1
                myObjects.Add(value(iCount))
            Next
        End Set
    End Property

    Public Property Parameters As Object()
        Get
            Return myParams
        End Get
        Set(value As Object())
            myParams = value
        End Set
    End Property

End Class

<cClassID("4ff9c799-520b-47db-b213-5c8d27bdf1cc")> _
Public Class cOperations
    Inherits cBaseObjectCollection

    Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Wraps the single object in a one-item collection. Passing inParam to a ParamArray hands on
    ''' the same array rather than nesting it. Like the other AddNew overloads, this skips Add
    ''' below, so an empty IDName is not filled in.
    ''' </summary>
    Public Overloads Function AddNew(ByVal inID As String, ByVal inObject As cBaseObject, ParamArray inParam() As Object) As cOperation

        Dim retOp As cOperation
        Dim aObj As New cBaseObjectCollection

        aObj.Add(inObject)
        retOp = New cOperation(inID, aObj, inParam)
        Me.List.Add(retOp)

        Return retOp

    End Function

    Public Overloads Function AddNew(ByVal inID As String, ByVal inObjs As cBaseObjectCollection, ParamArray inParam() As Object) As cOperation

        Dim retOp As cOperation = New cOperation(inID, inObjs, inParam)
        MyBase.Add(retOp)

        Return retOp

    End Function

    Public Overloads Function AddNew(ByVal inID As String, ByVal inType As String, ByVal inObjs As cBaseObjectCollection, ParamArray inParam() As Object) As cOperation

        Dim retOp As cOperation = New cOperation(inID, inType, inObjs, inParam)
        MyBase.Add(retOp)
        Return retOp

    End Function

    Public Shadows Function Add(ByVal inObj As cOperation, Optional ByVal inKey As String = "") As cOperation

        Dim retOp As cOperation = inObj

        If inKey = "" Then
            inKey = inObj.IDName
        End If

        MyBase.Add(inObj)

        ' An empty IDName becomes the count after adding, which is the item's 1-based position.
        ' For example, added to a list of 2, it is named "3".
        If inObj.IDName = "" Then
            inObj.IDName = CStr(MyBase.Count)
        End If

        Return retOp

    End Function

    Public Shadows Sub Remove(ByVal Index As Integer)

        ' As in cGenTreeItems, an out-of-range index is silently ignored.
        If Index > Me.Count - 1 Or Index < 0 Then
            Exit Sub
        End If

        Me.RemoveAt(Index)

    End Sub

    Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As cOperation
        Get

            ' The cast throws if the list holds something other than a cOperation, which
            ' Me.List.Add in AddNew does not prevent for other callers.
            Return CType(MyBase.Item(Index), cOperation)

        End Get


    End Property

End Class

End Namespace
