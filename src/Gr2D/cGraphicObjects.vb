Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.ZENLELIXCommon
Namespace Gr2D
''' <summary>
''' cGraphicObjects is a collection of cGraphicObject
''' </summary>
''' <remarks></remarks>
<ZENLELIXCommon.cClassIDAttribute("31c6483c-f95b-458f-8eee-537f5f7db890")> Public Class cGraphicObjects
    Inherits cBaseObjectCollection
    ''' <summary>
    ''' Adds an object to the collection
    ''' </summary>
    ''' <param name="inObj"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Add(ByVal inObj As cGraphicObject, Optional ByVal inKey As String = "")
        ' MyBase.Add runs first, so Count already includes the new object and the first object
        ' added gets IDName "1" and ZOrder 1. Neither value is checked for uniqueness. Adding
        ' three objects gives IDs 1, 2 and 3; after removing index 0 and adding another, Count is
        ' 3 again, so a second "3" appears.
        MyBase.Add(inObj)
        If inObj.IDName = "" Then inObj.IDName = Me.Count
        ' A ZOrder of 0 counts as unset. An object deliberately placed at ZOrder 0 is moved to the
        ' current Count when it is added.
        If inObj.ZOrder = 0 Then inObj.ZOrder = Me.Count
    End Sub
    ''' <summary>
    ''' Adds a list of objects to this collection
    ''' </summary>
    ''' <param name="inList"></param>
    ''' <remarks></remarks>
    Public Overloads Sub AddRange(ByVal inList As cGraphicObjects)
        'there is no check carried out if y is already in this item
        For i As Integer = 0 To inList.Count - 1 Step 1
            ' The upper bound of a VB For loop is evaluated once. Passing this collection to its
            ' own AddRange therefore adds each existing entry once and does not loop forever.
            ' Entries keep any IDName and ZOrder they already have.
            Me.Add(inList(i))
        Next
    End Sub

    ''' <summary>
    ''' Removes the object at Index from Me list
    ''' </summary>
    ''' <param name="Index">Ordinal number of the object to be removed</param>
    Public Sub Remove(ByVal Index As Integer)
        ' An index out of range is ignored without any error.
        If Index > Me.Count - 1 Or Index < 0 Then Exit Sub
        Me.RemoveAt(Index)
    End Sub
    Default Public Shadows ReadOnly Property Item(ByVal Index As Integer) As cGraphicObject
        Get
            ' An element that is not a cGraphicObject fails the conversion here.
            Return MyBase.Item(Index)
        End Get
    End Property
    ''' <summary>
    ''' Selects any object that intersects with the inputted x,y point (global coordinates)
    ''' </summary>
    ''' <param name="inXp">Global x coordinate of the mouse cursor location used to test for a "hit" </param>
    ''' <param name="inYp">Global y coordinate of the mouse cursor location used to test for a "hit" </param>
    ''' <remarks>If the object is hit then that object's "Selected" property will be checked as True; therefore, initialize each object to Selected=False before using this method</remarks>
    Public Sub SelectAtPoint(ByVal inXp As Double, ByVal inYp As Double)
        For i As Integer = 0 To Count - 1
            ' Every alive, visible object under the point is selected, not only the topmost one.
            ' Earlier selections are not cleared.
            If Me(i).Alive AndAlso Me(i).Visible Then
                Me(i).SelectAtPoint(inXp, inYp)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Selects all alive objects in this list
    ''' </summary>
    ''' <remarks>Sets the "Selected" property of all currently alive objects to True</remarks>
    Public Sub SelectAll()
        For i As Integer = 0 To Count - 1
            ' Dead objects are skipped and keep their current Selected state.
            If Me(i).Alive Then
                Me(i).Selected = True
            End If
        Next
    End Sub
    Public Sub SetVisible(ByVal isVisible As Boolean)
        For i As Integer = 0 To Count - 1
            ' Visibility changes only on alive objects. Dead ones keep their flag.
            If Me(i).Alive Then
                Me(i).Visible = isVisible
            End If
        Next
    End Sub
    ''' <summary>
    ''' Clears all currently selected entities in this collection
    ''' </summary>
    ''' <remarks>Sets the "Selected" property of all currently alive entities to False</remarks>
    Public Sub ClearSelected()
        For i As Integer = 0 To Count - 1
            ' Dead objects keep their Selected state. A dead object that was selected stays
            ' selected.
            If Me(i).Alive Then
                Me(i).Selected = False
            End If
        Next
    End Sub
    ''' <summary>
    ''' Translates all objects in Me by a translation distance in the global x, y and z directions
    ''' </summary>
    ''' <param name="inDx">Translation distance in the x-direction (global)</param>
    ''' <param name="inDy">Translation distance in the y-direction (global)</param>
    ''' <param name="inDz">Translation distance in the z-direction (global)</param>
    ''' <remarks></remarks>
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double)
        For i As Integer = 0 To Count - 1
            ' All objects are moved, including dead and hidden ones, and each records a history
            ' step.
            Me(i).Move(inDx, inDy, inDz)
        Next
    End Sub
    ''' <summary>
    ''' Scales all objects in Me by a scale factor in the global x, y and z directions
    ''' </summary>
    ''' <param name="inDx">Scale factor in the x-direction (global)</param>
    ''' <param name="inDy">Scale factor in the y-direction (global)</param>
    ''' <param name="inDz">Scale factor in the z-direction (global)</param>
    ''' <remarks></remarks>
    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double)
        For i As Integer = 0 To Count - 1
            ' Scaling applies to every object, alive or not, and multiplies its global scale.
            Me(i).Scale(inDx, inDy, inDz)
        Next
    End Sub
    ''' <summary>
    ''' Rotates all objects in me through an angle about the global z-axis
    ''' </summary>
    ''' <param name="inAngle">Angle to rotate objects through about the global z-axis</param>
    ''' <remarks></remarks>
    Public Sub RotateZ(ByVal inAngle As Double)
        For i As Integer = 0 To Count - 1
            ' Rotation applies to every object and adds the angle to both its local and global Rz.
            Me(i).RotateZ(inAngle)
        Next
    End Sub
    Public Overridable Function Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        ' Objects are drawn in collection order. ZOrder is not consulted here.
        For i As Integer = 0 To Count - 1
            ' And evaluates both conditions. Only alive, visible objects are drawn.
            If Me(i).Alive And Me(i).Visible Then Me(i).Draw2D(inPaper, inViewer)
        Next
    End Function
    ''' <summary>
    ''' Returns all objects in this collection with the inputted class name
    ''' </summary>
    ''' <param name="inClass">Type of object to search for; the .Classname property of each object is used to make this determination</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function GetObjectsByClass(ByVal inClass As String) As cGraphicObjects
        Dim outList As New cGraphicObjects

        For i As Integer = 0 To Count - 1
            If Me(i).Alive Then
                ' Class names are compared as plain strings against ClassName.
                If Me(i).ClassName = inClass Then
                    ' Adding to outList goes through Add. Any matching object whose IDName is
                    ' empty or whose ZOrder is 0 is changed in place, even though only a filtered
                    ' list was asked for.
                    outList.Add(Me(i))
                End If
            End If
        Next
        Return outList
    End Function
End Class
End Namespace
