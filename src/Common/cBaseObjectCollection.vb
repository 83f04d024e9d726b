Option Compare Text
Imports ZENLELIX.ZENLELIXCommon


Namespace Common
''' <summary>
''' Represents a non-generic collection of objects accessible by index.
''' Provides behavior appropriate in interactive sessions such as GUI
''' applications and also supports model serialization.
''' </summary>
<cClassID("750d6ab8-3fe5-4fdb-84b3-a57d4a6f44e4")> _
Public Class cBaseObjectCollection
    Inherits System.Collections.CollectionBase

#Region "Constructors and Variables"
    ''' <summary>
    ''' Version written by WriteSelf and the highest version ReadSelf accepts. If the saved layout
    ''' changes, raise this and add a matching case in ReadSelf.
    ''' </summary>
    Private Const s_ClassVersion As Integer = 1

    ''' <summary>
    ''' Default (parameter-less) constructor
    ''' </summary>
    Public Sub New()
    End Sub
    'Base Object properties

    Public Property IDName() As String
        Get
            Return myName
        End Get
        Set(ByVal value As String)
            myName = value
        End Set
    End Property
    Private myName As String


    ''' <summary>
    ''' Gets or sets the Serial Count property for the collection.
    ''' </summary>
    ''' <remarks>This property represents the number of item that have been added
    ''' to the collection, alive or not.</remarks>
    Public Property SerialCount() As Integer
        Get
            Return mySerialCount
        End Get
        Set(ByVal value As Integer)
            mySerialCount = value
        End Set
    End Property
    ''' <summary>
    ''' Protected so derived collections can adjust it without going through the property.
    ''' </summary>
    Protected mySerialCount As Integer

    Public Property ObjectType() As String
        Get
            Return myType
        End Get
        Set(ByVal value As String)
            myType = value
        End Set
    End Property
    Private myType As String

    Public Property Caption() As String
        Get
            Return myCaption
        End Get
        Set(ByVal value As String)
            myCaption = value
        End Set
    End Property
    Private myCaption As String

    ''' <summary>
    ''' Gets or sets the Alive property for the collection.
    ''' </summary>
    ''' <remarks>This sets the collection alive state.  The Alive state of the items
    ''' is not reflected in the Count, but in the AliveCount property.</remarks>
    Public Property Alive() As Boolean
        Get
            Return myAlive
        End Get
        Set(value As Boolean)
            myAlive = value
        End Set
    End Property
    Private myAlive As Boolean = True

    Public Property Description() As String
        Get
            Return myDesc
        End Get
        Set(ByVal value As String)
            myDesc = value
        End Set
    End Property
    Private myDesc As String

    Public Property ClassName() As String
        Get
            Return myClassName
        End Get
        Set(ByVal value As String)
            myClassName = value
        End Set
    End Property
    Private myClassName As String = "BaseCollection"

    Public Property XMLTag() As String
        Get
            Return myXMLTag
        End Get
        Set(ByVal value As String)
            myXMLTag = value
        End Set
    End Property
    Private myXMLTag As String = "BaseCollection"

    Protected m_IncrementCapacity As Integer = 10

#End Region

    ''' <summary>
    ''' Returns the number of items in the collection, alive or dead.
    ''' </summary>
    ''' <returns>An integer representing the number of items in the collection.</returns>
    ''' <remarks>This method simply returns the Count property of the CollectionBase. 
    ''' It does not take into account the Alive property of the items in the collection.  
    ''' Use the AliveCount property to obtain a count of items that are alive.</remarks>
    Public Function Count() As Integer
        ' Shadows the CollectionBase property with a function. Me(i) loops below rely on this
        ' count, dead items included.
        Return MyBase.Count
    End Function

    ''' <summary>
    ''' Returns the number of alive items in the collection.
    ''' </summary>
    ''' <value>The number of items that are alive in the collection.</value>
    ''' <returns>An integer value.</returns>
    ''' <remarks>Each item in the collection has an Alive property.  This count 
    ''' only includes items where the Alive property is True.</remarks>
    Public ReadOnly Property AliveCount() As Integer
        Get
            ' Scans every item on each call, so it costs O(Count). WriteSelf calls it once per
            ' save.
            Dim cnt As Integer = 0
            For i As Integer = 0 To Count - 1
                If Me(i).Alive Then cnt += 1
            Next
            Return cnt
        End Get
    End Property

    ''' <summary>
    ''' Reserved for forward compatibility.
    ''' </summary>
    ''' <param name="stream">IStreamRead object to read from</param>
    ''' <remarks>This method is called by serialization methods of the model to read
    ''' the object state.  Derived classes should not normally override any of the model 
    ''' Read methods.  In this method the object should read all local fields without 
    ''' regard to version.  If a future version will add an element to the file, implement
    ''' this method with a new case that reads values for previously existing fields.</remarks>
    Public Overridable Sub ReadSelf(ByVal stream As IStreamRead)
        ' A stream written by a newer class version is rejected before any item is read, so a
        ' partial load never happens for that case.
        If stream Is Nothing Then Throw New cException(cException.eType.InvalidArg)
        With stream
            .ReadStart()
            Dim ClassVersion As Integer
            .Read("s_ClassVersion", ClassVersion)
            If ClassVersion > s_ClassVersion Then Throw New cException(cException.eType.InvalidVersion)
            If ClassVersion = 1 Then
                Dim cnt As Integer
                .Read("Count", cnt)
                ' A negative count is treated as a corrupt stream.
                If cnt < 0 Then Throw New cException(cException.eType.InvalidArg)
                ' Presizes the list to the saved count, since exactly cnt items follow.
                Me.Capacity = cnt
                Dim o As cBaseObject = Nothing
                For i As Integer = 0 To cnt - 1
                    ' Each item is read into the same variable. ReadObject replaces it with a new
                    ' instance, so no two entries share an object.
                    ReadObject("item", stream, o)
                    ' Goes through this class's Add, so SerialCount grows by one per loaded item
                    ' on top of its current value.
                    Me.Add(o)
                Next i
            Else : Throw New cException(cException.eType.InvalidVersion)
            End If
            .ReadEnd()
        End With
    End Sub

    ''' <summary>
    ''' Virtual method allows versioned write operations.
    ''' </summary>
    ''' <param name="stream">IStreamWrite object to write to</param>
    ''' <remarks>This method is called by serialization methods of the model to write
    ''' the object state.  Derived classes should not normally override any of the model 
    ''' Write methods.  This method is always called indirectly through other Write methods.
    ''' In this method the object writes all of its local fields to the stream and calls 
    ''' WriteEnd.  Note that in this method the current class implementation should write
    ''' its s_ClassVersion field, whereas derived classes should call the base and should 
    ''' not write their own s_ClassVersion field or issue another increment.  The latest
    ''' version number is the one written.</remarks>
    Public Overridable Sub WriteSelf(ByVal stream As IStreamWrite)
        If stream Is Nothing Then Throw New cException(cException.eType.InvalidArg)
        With stream
            .WriteStart(Me.GetType().Name)
            .Write("s_ClassVersion", s_ClassVersion)
            ' Only alive items are saved, and Count is their number so the reader loops exactly
            ' that many times. For example, 5 items with 2 dead gives Count 3 and three "item"
            ' entries. Dead items are dropped on the next load.
            .Write("Count", AliveCount)
            For i As Integer = 0 To Count() - 1
                ' Items are written as cModelBase so each one carries its own type name for
                ' ReadObject to recreate.
                If Me(i).Alive Then .Write("item", CType(Me.Item(i), cModelBase))
            Next i
            .WriteEnd()
        End With
    End Sub

    Public Overridable Sub ReadObject(Of T As cModelBase)(ByVal itemTag As String, ByVal inStream As IStreamRead, ByRef value As T)
        Dim typeName As String = ""
        ' The type name is stored ahead of the object's data. An empty name means no object was
        ' written.
        inStream.Read(itemTag, typeName)
        If typeName = "" Then
            value = Nothing
        Else
            ' Type.GetType only resolves names outside the calling assembly and mscorlib when they
            ' are assembly-qualified. An unresolved name gives Nothing.
            Dim objType As Type = Type.GetType(typeName)
            ' Only types assignable to T are instantiated from the stream.
            If objType Is Nothing OrElse Not GetType(T).IsAssignableFrom(objType) Then
                Throw New cException(cException.eType.InvalidArg)
            End If
            ' Requires the stored type to have a public parameterless constructor.
            value = DirectCast(Activator.CreateInstance(objType), T)
            ' The new instance reads the rest of its own state from the same stream position.
            value.Read(inStream)
        End If
    End Sub


    ''' <summary>
    ''' Creates the xml data in the file for the object.
    ''' </summary>
    ''' <param name="inFile"></param>
    ''' <param name="inTabs"></param>
    ''' <remarks>The calling id must supply the correct number of tabs to line up
    ''' the opening and closing tags.</remarks>
    Public Overridable Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)

    End Sub

    Public Overridable Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String)

    End Sub

    ''' <summary>
    ''' Returns a clone of the collection instance.
    ''' </summary>
    ''' <param name="inCloneMembers">Specifies whether collection members are cloned.</param>
    ''' <returns>A cBaseObjectCollection.</returns>
    ''' <remarks>If inCloneMembers is True, collection members are cloned into the 
    ''' return value.  If inCloneMembers is False, theb return value is an empty clone of
    ''' the collection instance.</remarks>
    Public Overridable Function Clone(Optional ByVal inCloneMembers As Boolean = True) As cBaseObjectCollection
        Dim outCol As cBaseObjectCollection = CType(Activator.CreateInstance(Me.GetType()), cBaseObjectCollection)
        outCol.IDName = IDName
        outCol.Caption = Caption
        outCol.Description = Description
        outCol.ObjectType = ObjectType
        outCol.Alive = Alive
        If inCloneMembers Then
            For i As Integer = 0 To Count() - 1
                outCol.Add(CType(Me(i).Clone, cBaseObject))
            Next
        End If
        Return outCol
    End Function

    ''' <summary>
    ''' Adds an object to the collection.
    ''' </summary>
    ''' <param name="inObj">An object.</param>
    ''' <remarks>This override must be used in place of the CollectionBase.Add method, which has been 
    ''' Shadowed by this method.</remarks>
    Public Overridable Sub Add(ByVal inObj As cBaseObject)
        ' SerialCount counts additions only. Remove, Clear and Purge never lower it.
        List.Add(inObj)
        SerialCount = SerialCount + 1
    End Sub

    ''' <summary>
    ''' Removes an item from the collection at a specific index.
    ''' </summary>
    ''' <param name="Index">An integer index, in the base of zero.</param>
    ''' <remarks>This override must be used in place of the CollectionBase.Remove method, which has been 
    ''' Shadowed by this method.</remarks>
    Public Overridable Sub Remove(ByVal Index As Integer)
        ' Check to see if there is an object at the supplied index.
        If Index > Count() - 1 Or Index < 0 Then
        Else
            ' Out-of-range indexes are ignored without error.
            List.RemoveAt(Index)
        End If
    End Sub

    ''' <summary>
    ''' Gets the item at a specific index in the list.
    ''' </summary>
    ''' <param name="Index">The integer index, in the base of zero.</param>
    ''' <returns>The cBaseObject retrieved.</returns>
    ''' <remarks>This override must be used in place of the CollectionBase.Item method,
    ''' which has been Shadowed by this method.</remarks>
    Default Public Overridable ReadOnly Property Item(ByVal Index As Integer) As cBaseObject
        Get
            Return CType(List.Item(Index), cBaseObject)
        End Get
    End Property

    ''' <summary>
    ''' Inserts an item into the collection at the specified index. 
    ''' </summary>
    ''' <param name="inIndex">The index to insert inObj.</param>
    ''' <param name="inObj">The cBaseObject to insert into the collection.</param>
    ''' <remarks>This overload inserts an item into the collection at the supplied index. 
    ''' Insert places the item before the item currently at that index.</remarks>
    Public Sub Insert(ByVal inIndex As Integer, ByVal inObj As Object)
        List.Insert(inIndex, inObj)
    End Sub

    ''' <summary>
    ''' Returns the index of the first occurence of inObj in the collection.
    ''' </summary>
    ''' <param name="inObj">The object whose zero-based index in the collection is returned.</param>
    ''' <returns>An integer-based index in the range 0 through Count-1 representing
    ''' the location of the object.</returns>
    Public Function IndexOf(ByVal inObj As Object) As Integer
        Return List.IndexOf(inObj)
    End Function

    ''' <summary>
    ''' Checks whether a member of the collection has the same Guid as the passed item.
    ''' </summary>
    ''' <param name="inCap">A cBaseObject.</param>
    ''' <returns>Boolean indicating if inCap is a member of the collection.</returns>
    Public Overridable Function Contains(ByVal inCap As cBaseObject) As Boolean
        For i As Integer = 0 To Count() - 1
            If Me(i).Guid = inCap.Guid Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Removes the first member from the collection with the same Guid as the passed item (if it is found).
    ''' </summary>
    ''' <param name="inItem">A cBaseObject obkect.</param>
    ''' <returns>Boolean indicating if inItem was a member of the collection.</returns>
    Public Overridable Function RemoveItem(ByVal inItem As cBaseObject) As Boolean
        For i As Integer = 0 To Count() - 1
            If Me(i).Guid = inItem.Guid Then
                List.RemoveAt(i)
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Option Compare Text makes this match case-insensitive, so "Pump1" finds "PUMP1". It returns
    ''' the first match, alive or dead.
    ''' </summary>
    Public Overridable Function FindByCaption(ByVal inCap As String) As cBaseObject
        For i As Integer = 0 To Count() - 1
            If Me(i).Caption = inCap Then Return DirectCast(List(i), cBaseObject)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Case-insensitive under Option Compare Text. It returns the first match, including dead
    ''' items.
    ''' </summary>
    Public Overridable Function FindByIDName(ByVal inID As String) As cBaseObject
        For i As Integer = 0 To Count() - 1
            If Me(i).IDName = inID Then Return DirectCast(List(i), cBaseObject)
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Replaces the item at the specified Index with inObj.
    ''' </summary>
    ''' <param name="Index">The integer index, in the base of zero.</param>
    ''' <param name="inObj">The replacing cBaseObject.</param>
    ''' <remarks>This is a safe version of item set.</remarks>
    Public Overridable Sub SetItem(ByVal Index As Integer, ByVal inObj As cBaseObject)
        ' An out-of-range index leaves the collection unchanged.
        If Index >= 0 And Index < Count() Then List.Item(Index) = inObj
    End Sub

    ''' <summary>
    ''' Inserts an item to the collection after the item specified by index.
    ''' </summary>
    ''' <param name="Index">The integer index, in the base of zero.</param>
    ''' <param name="inObj">The cBaseObject to be inserted.</param>
    ''' <remarks>Inserts a member into the collection at position index + 1, 
    ''' or inserts the item at the end if index holds the index to the current last item.</remarks>
    Public Overridable Sub InsertItemAfter(ByVal Index As Integer, ByVal inObj As cBaseObject)
        ' Index = Count - 1 appends at the end. Any other out-of-range index does nothing.
        If Index >= 0 And Index < Count() Then List.Insert(Index + 1, inObj)
    End Sub
    ''' <summary>
    ''' Inserts an item to the collection before the item specified by index.
    ''' </summary>
    ''' <param name="Index">The integer index, in the base of zero.</param>
    ''' <param name="inObj">The cBaseObject to be inserted.</param>
    ''' <remarks>Inserts a member into the collection at position index, 
    ''' or inserts the item at the start if index is zero.</remarks>
    Public Overridable Sub InsertItemBefore(ByVal Index As Integer, ByVal inObj As cBaseObject)
        If Index > 0 And Index < Count() Then
            List.Insert(Index, inObj)
        ElseIf Index = 0 Then
            List.Insert(Index, inObj)
        End If
    End Sub

    ''' <summary>
    ''' Removes a member from the collection.
    ''' </summary>
    ''' <param name="Index">The integer index, in the base of zero.</param>
    ''' <remarks>This is a safe version of RemoveAt.</remarks>
    Public Overridable Sub RemoveItemAt(ByVal Index As Integer)
        ' An out-of-range index leaves the collection unchanged.
        If Index >= 0 And Index < Count() Then List.RemoveAt(Index)
    End Sub

    ''' <summary>
    ''' Returns the collection objects captions as an array of strings.
    ''' </summary>
    ''' <returns>Read only property returns an array of string</returns>
    Public Overridable ReadOnly Property Captions() As String()
        Get
            Dim cnt As Integer = Count()
            ' The array has Count + 1 slots. Captions fill indexes 1 through Count and index 0
            ' stays Nothing, so for 3 items the result is {Nothing, c0, c1, c2}.
            Dim s(cnt) As String
            For i As Integer = 0 To cnt - 1
                s(i + 1) = Me(i).Caption
            Next
            Return s
        End Get
    End Property

    ''' <summary>
    ''' Clears the List
    ''' </summary>
    ''' <remarks>Does not call the normal collection base clear method, as that is shadowed.</remarks>
    Public Sub Clear()
        List.Clear()
    End Sub

    ''' <summary>Removes all dead members from the collection.  See Alive property.</summary>
    Public Sub Purge()
        ' Walks backwards so removing an item does not shift indexes that are still to be visited.
        For i As Integer = Count() - 1 To 0 Step -1
            If Me(i).Alive = False Then Remove(i)
        Next
    End Sub

End Class
End Namespace
