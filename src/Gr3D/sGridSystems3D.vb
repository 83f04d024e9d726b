' Keeps a growable 1-based list of grid systems behind the collection interface. Items holds the
' values and myCount the number in use; slot 0 is never read, and each resize adds 20 spare slots
' so that most calls to Add need no new array. Add accepts a single entity or a whole collection
' and casts each one back to sGridSystem3D. Move, Rotate, Scale and UpdateBounds loop over items 1
' to Count, and GetGridSystems2D turns the list into a 2D grid collection.
Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.LorvoLix.Gr2D


Namespace Gr3D
    Public Structure sGridSystems3D
        Implements iGeomEntities3D

        Public Items() As sGridSystem3D
        Public Params As sParameterInTextSet

        ''' <summary>
        ''' Number of slots in use; Items(1) to Items(myCount) are the live entries.
        ''' </summary>
        Private myCount As Integer
        'FROM ICloneable

        Public Sub New(ByVal inCount As Integer)
            ' The first inCount slots count as in use even though they hold default values. New(3)
            ' gives Items(0 To 23) with a Count of 3, and the next Add fills slot 4.
            ReDim Items(inCount + 20)
            myCount = inCount
        End Sub

        Public Function Clone() As iGeomEntities3D Implements iGeomEntities3D.Clone
            Dim asReturn As sGridSystems3D
            asReturn = New sGridSystems3D(myCount)
            ' Array.Clone copies the structure values into a new array, so resizing or reassigning
            ' items in the copy leaves this list alone. The result is returned boxed as
            ' iGeomEntities3D.
            If Items IsNot Nothing Then asReturn.Items = Items.Clone
            Return asReturn
        End Function

        'FROM IGeomEntities
        Public Sub Add(ByVal inVal As iGeomEntity3D) Implements iGeomEntities3D.Add
            ' Creates the array on first use, for a list made without the constructor.
            If Items Is Nothing Then
                ReDim Items(20)
                myCount = 0
            End If
            ' Count goes up first, and the array grows only when the new count passes the upper
            ' bound. With Items(0 To 20) and 20 in use, the 21st Add resizes to Items(0 To 41).
            ' The CType that follows unboxes inVal and throws InvalidCastException for any other
            ' entity type.
            myCount += 1
            'Check if resize is needed
            If myCount > Items.GetUpperBound(0) Then ReDim Preserve Items(myCount + 20)
            'assign
            Items(myCount) = CType(inVal, sGridSystem3D)
        End Sub

        Public Sub Add(ByVal inVal As iGeomEntities3D) Implements iGeomEntities3D.Add
            Dim k As Integer
            Dim tCN As Integer
            If Items Is Nothing Then
                ReDim Items(20)
                myCount = 0
            End If
            ' A Nothing collection adds no items, but by this point Items already exists.
            If inVal Is Nothing Then Exit Sub
            tCN = inVal.Count
            k = myCount
            ' Room for all incoming items is reserved at once, so at most one resize happens. With
            ' 5 in use and 3 incoming, the new items land in slots 6, 7 and 8.
            myCount += tCN
            'Check if resize is needed
            If myCount > Items.GetUpperBound(0) Then ReDim Preserve Items(myCount + 20)
            'assign
            For i As Integer = 1 To tCN
                ' inVal(i) reads the source collection's default indexed property, using the same
                ' 1-based indices.
                Items(k + i) = CType(inVal(i), sGridSystem3D)
            Next
        End Sub

        Public Sub AssignDispTag(ByVal inTag As String) Implements iGeomEntities3D.AssignDispTag

        End Sub

        Public Sub AssignColor(ByVal inClr As Integer) Implements iGeomEntities3D.AssignColor

        End Sub

        Public Function Count() As Integer Implements iGeomEntities3D.Count
            Return myCount
        End Function

        Public Function GetGridSystems2D() As cGridSystems2D
            ' Builds a 2D collection of the same count and stores, at each matching index, the
            ' Duplicate of the grid system that the item returns for the XY view.
            Dim asReturn As New cGridSystems2D(Me.Count)
            For i As Integer = 1 To Me.Count()
                asReturn.GridSys(i) = CType(Me.Items(i).ToGraphicEnt2D(ViewPlanes.XY), cGridSystem2D).Duplicate
            Next
            Return asReturn
        End Function

        Public Function GetEntities(ByVal inType As eGeomEntityTypes) As sGMEntities Implements iGeomEntities3D.GetEntities

        End Function

        Public Function GetEntities(ByVal inObjType As String) As sGMEntities Implements iGeomEntities3D.GetEntities

        End Function

        Public Function GetEntities(ByVal inStartIndex As Integer, ByVal inEndIndex As Integer) As sGMEntities Implements iGeomEntities3D.GetEntities

        End Function

        Public Property Item(ByVal Index As Integer) As iGeomEntity3D Implements iGeomEntities3D.Item
            Get
                ' Returning the structure as iGeomEntity3D boxes a copy, so changes made through
                ' the result do not reach Items; use the setter or SetPoint to store them.
                Return Me.Items(Index)
            End Get
            Set(ByVal value As iGeomEntity3D)
                Items(Index) = CType(value, sGridSystem3D)
            End Set
        End Property

        ''' <summary>
        ''' Returns a copy of the stored value, checked only by the array's own bounds.
        ''' </summary>
        Public Function GetPoint(ByVal Index As Integer) As sGridSystem3D
            Return Items(Index)
        End Function

        Public Sub SetPoint(ByVal Index As Integer, ByVal inVal As sGridSystem3D)
            Items(Index) = inVal
        End Sub

        Public Sub MirrorAboutAxis(ByVal inAxis As eMirrorPlaneTypes, ByVal inFlipAsGroup As Boolean) Implements iGeomEntities3D.MirrorAboutAxis

        End Sub

        Public Sub MirrorAboutPlane(ByVal inPlane As sPlane, ByVal inFlipAsGroup As Boolean) Implements iGeomEntities3D.MirrorAboutPlane

        End Sub

        Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double) Implements iGeomEntities3D.Move
            For i As Integer = 1 To Me.Count
                ' Calling through the array element changes the stored structure in place, whereas
                ' working on a value read through Item would not.
                Me.Items(i).Move(inDx, inDy, inDz)
            Next
        End Sub

        Public Sub ReadFromXML(ByRef inFile As Common.cXMLFile, ByVal inEndTag As String) Implements iGeomEntities3D.ReadFromXML

        End Sub

        Public Function RemoveDuplicates() As FunctionResponse Implements iGeomEntities3D.RemoveDuplicates

        End Function

        Public Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inAngle As Double) Implements iGeomEntities3D.Rotate
            For i As Integer = 1 To Me.Count
                ' The angle is passed to each item unchanged, and each item ignores every axis but
                ' Z.
                Me.Items(i).Rotate(inAxis, inAngle)
            Next
        End Sub

        Public Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inCX As Double, ByVal inCY As Double) Implements iGeomEntities3D.Rotate

        End Sub

        Public Sub Rotate(ByVal inAngle As Double, ByVal inLine As sLine3D) Implements iGeomEntities3D.Rotate

        End Sub

        Public Sub Scale(ByVal inSx As Double, ByVal inSy As Double, ByVal inSz As Double) Implements iGeomEntities3D.Scale
            For i As Integer = 1 To Me.Count
                Me.Items(i).Scale(inSx, inSy, inSz)
            Next
        End Sub

        Public Sub SetItem(ByVal Index As Integer, ByVal inVal As iGeomEntity3D) Implements iGeomEntities3D.SetItem

        End Sub

        Public Property Tag As String Implements iGeomEntities3D.Tag
            Get

            End Get
            Set(ByVal value As String)

            End Set
        End Property

        Public Sub Transform(ByVal inMat As sMatrix) Implements iGeomEntities3D.Transform

        End Sub

        Public Sub UpdateBounds(ByRef inBound As sBounds3D) Implements iGeomEntities3D.UpdateBounds
            ' A list never filled has no array, so there is nothing to add to the bounds.
            If Items Is Nothing Then Exit Sub
            For i As Integer = 1 To Me.Count
                Me.Items(i).UpdateBounds(inBound)
            Next
        End Sub


        Public Sub WriteToXML(ByRef inFile As Common.cXMLFile, ByVal inTabs As Integer) Implements iGeomEntities3D.WriteToXML

        End Sub

    End Structure
End Namespace
