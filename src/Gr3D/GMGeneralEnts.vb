Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.LorvoLix.Gr2D
Namespace Gr3D
  ''' <summary>
  ''' Stucture that generalizes another model...
  ''' </summary>
  Public Structure sGeomModel : Implements iGeomEntity3D
    ''' <summary>
    ''' Caption, DisplayTag, IsAlive, ParentID and ParentType are kept in myEnt. The object type is
    ''' kept separately in myObjType, so ObjType never reads myEnt.
    ''' </summary>
    Private myEnt As sBaseEnt3D
    Private myObjType As eZENLELIXObjectTypes
    ''' <summary>
    ''' A string that contains the ID Name of the model.
    ''' </summary>
    Public IDName As String
    ''' <summary>
    ''' If the model has grid systems, define them in "GridSystems".
    ''' </summary>
    Public GridSystems As sGridSystems3D
    ''' <summary>
    ''' Defines all graphical entities in the model, such as lines, polygons and solids.
    ''' </summary>
    Public Entities As sGMEntities
    ''' <summary>
    ''' Defines sub-models in the model, to include other, smaller models that
    ''' are located inside a larger model.
    ''' </summary>
    Public SubModels As sGeomModels
    ''' <summary>
    ''' Area to add the assembly parameters that may be parsed and read into the code.
    ''' </summary>
    Public Params As sParameterInTextSet
    ''' <summary>
    ''' Projects the areas, lines and dimension lines of the model onto a 2D view.
    ''' </summary>
    ''' <param name="inPlane">The view plane to project onto.</param>
    Public Function ToView2D(ByVal inPlane As ViewPlanes) As sView2D
      ' The view is named from IDName and the plane name, joined by a hyphen.
      Dim xName As String = IDName & "-" & inPlane.ToString
      Dim xV2D As New sView2D(xName)
      Dim xCnt As Integer = Entities.Count()
      For Ix As Integer = 1 To xCnt
        ' Only areas, lines and dimension lines are projected. Other entity types are skipped, and
        ' sub-models are not projected here. An entity with no 2D form (Nothing) is left out.
        If Entities(Ix).ToGraphicEnt2D(inPlane) Is Nothing Then Continue For
        Select Case Entities(Ix).EntityType
          Case eGeomEntityTypes.Area
            xV2D.Areas.Add(TryCast(Entities(Ix).ToGraphicEnt2D(inPlane), cPolygon2D))
          Case eGeomEntityTypes.Line
            xV2D.Lines.Add(TryCast(Entities(Ix).ToGraphicEnt2D(inPlane), cLine2D))
          Case eGeomEntityTypes.DimLine
            xV2D.DimLines.Add(TryCast(Entities(Ix).ToGraphicEnt2D(inPlane), cDimLine2D))
        End Select
      Next Ix
      Return xV2D
    End Function
    ''' <summary>
    ''' Returns the entities of the given entity type.
    ''' </summary>
    ''' <param name="inType">The entity type to find</param>
    ''' <returns>sGMEntities</returns>
    Public Function GetEntities(ByVal inType As eGeomEntityTypes) As sGMEntities
      ' The list is 1-based. The result is a new list, which is empty when nothing matches.
      Dim xTot As Integer = Entities.Count
      Dim xFound As New sGMEntities(0)
      For x As Integer = 1 To xTot
        If Entities.Item(x).EntityType = inType Then
          xFound.Add(Entities.Item(x))
        End If
      Next x
      Return xFound
    End Function
    ''' <summary>
    ''' Returns an empty set of entities.
    ''' </summary>
    ''' <param name="inObjType">Object type</param>
    ''' <returns>sGMEntities</returns>
    Public Function GetEntities(ByVal inObjType As String) As sGMEntities
      Return Nothing
    End Function
    Public Function Clone() As iGeomEntity3D Implements iGeomEntity3D.Clone
      Return Nothing
    End Function
    ''' <summary>
    ''' Assigns the color to all entities and sub-models
    ''' </summary>
    ''' <param name="inClr">Color integer index</param>
    Public Sub AssignColor(ByVal inClr As Integer) Implements iGeomEntity3D.AssignColor
      Entities.AssignColor(inClr)
      SubModels.AssignColor(inClr)
    End Sub
    Public Sub AlignFromLineToOrigin(ByVal inRefLine As sLine3D) Implements iGeomEntity3D.AlignFromLineToOrigin

    End Sub
    Public Sub AlignFromOriginToLine(ByVal inRefLine As sLine3D) Implements iGeomEntity3D.AlignFromOriginToLine

    End Sub
    Public Property Caption As String Implements iGeomEntity3D.Caption
      Get
        Return myEnt.Caption
      End Get
      Set(ByVal value As String)
        myEnt.Caption = value
      End Set
    End Property

    Public Property DisplayTag As String Implements iGeomEntity3D.DisplayTag
      Get
        Return myEnt.DisplayTag
      End Get
      Set(ByVal value As String)
        myEnt.DisplayTag = value
      End Set
    End Property
    ''' <summary>
    ''' Gets or sets the object type.
    ''' </summary>
    ''' <value>ObjType</value>
    ''' <returns>ObjType</returns>
    Public Property ObjType As eZENLELIXObjectTypes Implements iGeomEntity3D.ObjType
      Get
        Return myObjType
      End Get
      Set(ByVal value As eZENLELIXObjectTypes)
        myObjType = value
      End Set
    End Property

    Public Function EntityType() As eGeomEntityTypes Implements iGeomEntity3D.EntityType
      Return eGeomEntityTypes.Model
    End Function
    Public Sub FromGraphicEntity2D(ByVal inEnt As iGraphicEntity2D) Implements iGeomEntity3D.FromGraphicEntity2D

    End Sub
    ''' <summary>
    ''' Returns the bounds of all sub-models and entities of the model
    ''' </summary>
    Public Function GetBounds() As sBounds3D Implements iGeomEntity3D.GetBounds
      ' Starts from the empty box of sBounds3D(0). A model with no sub-models and no entities
      ' returns that box unchanged, with Min above Max. The widths are not computed here.
      Dim xBnd As New sBounds3D(0)
      Dim xI1 As Integer = 0
      Dim xI2 As Integer = 0

      For xI1 = 1 To SubModels.Count
        Me.SubModels(xI1).UpdateBounds(xBnd)

      Next xI1

      For xI2 = 1 To Entities.Count
        Me.Entities(xI2).UpdateBounds(xBnd)
      Next xI2
      Return xBnd
    End Function

    Private Property EntityIDName As String
      Get
        Return myEnt.IDName
      End Get
      Set(ByVal value As String)
        myEnt.IDName = value
      End Set
    End Property

    Public Property IsAlive As Boolean Implements iGeomEntity3D.IsAlive
      Get
        Return myEnt.IsAlive
      End Get
      Set(ByVal value As Boolean)
        myEnt.IsAlive = value
      End Set
    End Property
    ''' <summary>
    ''' Mirrors the model about a global plane, or about a local plane through its bounds
    ''' </summary>
    ''' <param name="inAxis">The mirror plane</param>
    Public Sub MirrorAboutAxis(ByVal inAxis As eMirrorPlaneTypes) Implements iGeomEntity3D.MirrorAboutAxis
      ' For a local plane, the model is moved so that the point (MaxX, MidY, MidZ) of its current
      ' bounds sits at the origin. It is then mirrored about a global plane there and moved back
      ' by the same amounts. The X reference is MaxX, not MidX.
      Dim xMin As sBounds3D
      Select Case inAxis
        Case eMirrorPlaneTypes.GlobalXY, eMirrorPlaneTypes.GlobalXZ, eMirrorPlaneTypes.GlobalYZ
          SubModels.MirrorAboutAxis(inAxis, False)
          Entities.MirrorAboutAxis(inAxis, False)
        Case eMirrorPlaneTypes.LocalXY, eMirrorPlaneTypes.LocalXZ, eMirrorPlaneTypes.LocalYZ
          xMin = GetBounds()
          Move(-xMin.MaxX, -xMin.MidY, -xMin.MidZ)
          ' Each local plane is applied through the global plane named in its case below.
          Select Case inAxis
            Case eMirrorPlaneTypes.LocalXY
              SubModels.MirrorAboutAxis(eMirrorPlaneTypes.GlobalXY, False)
              Entities.MirrorAboutAxis(eMirrorPlaneTypes.GlobalXY, False)
            Case eMirrorPlaneTypes.LocalYZ
              SubModels.MirrorAboutAxis(eMirrorPlaneTypes.GlobalYZ, False)
              Entities.MirrorAboutAxis(eMirrorPlaneTypes.GlobalYZ, False)
            Case eMirrorPlaneTypes.LocalXZ
              SubModels.MirrorAboutAxis(eMirrorPlaneTypes.GlobalXZ, False)
              Entities.MirrorAboutAxis(eMirrorPlaneTypes.GlobalXZ, False)
          End Select
          ' Uses the bounds taken before mirroring, so the reference point returns to where it
          ' was.
          Move(xMin.MaxX, xMin.MidY, xMin.MidZ)
      End Select
    End Sub
    Public Sub MirrorAboutPlane(ByVal inPlane As sPlane) Implements iGeomEntity3D.MirrorAboutPlane

    End Sub

    ''' <summary>
    ''' Grid systems move with the entities and sub-models so the grid keeps its place relative to
    ''' them.
    ''' </summary>
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double) Implements iGeomEntity3D.Move
      Entities.Move(inDx, inDy, inDz)
      SubModels.Move(inDx, inDy, inDz)
      GridSystems.Move(inDx, inDy, inDz)

    End Sub

    Public Property ParentID As String Implements iGeomEntity3D.ParentID
      Get
        Return myEnt.ParentID
      End Get
      Set(ByVal value As String)
        myEnt.ParentID = value
      End Set
    End Property

    Public Property ParentType As String Implements iGeomEntity3D.ParentType
      Get
        Return myEnt.ParentType
      End Get
      Set(ByVal value As String)
        myEnt.ParentType = value
      End Set
    End Property

    Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) Implements iGeomEntity3D.ReadFromXML

    End Sub

    ''' <summary>
    ''' Grid systems turn with the model.
    ''' </summary>
    Public Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inAngle As Double) Implements iGeomEntity3D.Rotate
      Entities.Rotate(inAxis, inAngle)
      SubModels.Rotate(inAxis, inAngle)
      GridSystems.Rotate(inAxis, inAngle)
    End Sub

    Public Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inCX As Double, ByVal inCY As Double) Implements iGeomEntity3D.Rotate
      Entities.Rotate(inAxis, inCX, inCY)
      SubModels.Rotate(inAxis, inCX, inCY)
      GridSystems.Rotate(inAxis, inCX, inCY)
    End Sub

    Public Sub Rotate(ByVal inAngle As Double, ByVal inLine As sLine3D) Implements iGeomEntity3D.Rotate
      Entities.Rotate(inAngle, inLine)
      SubModels.Rotate(inAngle, inLine)
    End Sub

    ''' <summary>
    ''' Grid systems scale with the model so their spacing stays in step with the entities.
    ''' </summary>
    Public Sub Scale(ByVal inSx As Double, ByVal inSy As Double, ByVal inSz As Double) Implements iGeomEntity3D.Scale
      Entities.Scale(inSx, inSy, inSz)
      SubModels.Scale(inSx, inSy, inSz)
      GridSystems.Scale(inSx, inSy, inSz)
    End Sub

    Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGeomEntity3D.SelectAtPoint

    End Function

    Public Property Tag As String Implements iGeomEntity3D.Tag
      Get

      End Get
      Set(ByVal value As String)

      End Set
    End Property
    Public Function ToGraphicEnt2D(ByVal inPlane As ViewPlanes) As iGraphicEntity2D Implements iGeomEntity3D.ToGraphicEnt2D

    End Function
    Public Sub Transform(ByVal inMat As sMatrix) Implements iGeomEntity3D.Transform
      Entities.Transform(inMat)
      SubModels.Transform(inMat)
    End Sub
    ''' <summary>
    ''' Extends the given bounds by those of all sub-models and entities of the model
    ''' </summary>
    ''' <param name="inBound"></param>
    Public Sub UpdateBounds(ByRef inBound As sBounds3D) Implements iGeomEntity3D.UpdateBounds
      ' Extends the caller's box in place and never resets it. Pass sBounds3D(0), or a box that
      ' should be added to. The widths are not refreshed.
      Dim xI1 As Integer = 0
      Dim xI2 As Integer = 0

      For xI1 = 1 To SubModels.Count
        Me.SubModels(xI1).UpdateBounds(inBound)

      Next xI1

      For xI2 = 1 To Entities.Count
        Me.Entities(xI2).UpdateBounds(inBound)
      Next xI2

    End Sub
    Public Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) Implements iGeomEntity3D.WriteToXML

    End Sub
#Region "IComparable Support"
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo

    End Function

#End Region


  End Structure
  ''' <summary>
  ''' A list of geometry models.
  ''' </summary>
  Public Structure sGeomModels : Implements iGeomEntities3D
    ''' <summary>
    ''' Items is 1-based: index 0 is unused and slots 1 to Count hold the models. Slots past Count
    ''' are spare capacity.
    ''' </summary>
    Public Items() As sGeomModel
#Region "Constructors"


    Private myCount As Integer

    ''' <summary>
    ''' Constructor for the structure
    ''' </summary>
    ''' <param name="inCount">Number of items to add</param>
    Public Sub New(ByVal inCount As Integer)
      ' Count starts at inCount, so slots 1 to inCount count as present even though they hold
      ' default models. Use 0 for an empty list. Items must be allocated by this constructor
      ' before Add is called, because Add reads its upper bound.
      ReDim Items(inCount + 20)
      myCount = inCount
    End Sub
#End Region
    Public Params As sParameterInTextSet

#Region "IGeomEntities3D Implementation"


    Public Function Clone() As iGeomEntities3D Implements iGeomEntities3D.Clone

    End Function
    ''' <summary>
    ''' Adds the given model to the end of the list
    ''' </summary>
    ''' <param name="inVal">The model to add</param>
    Public Sub Add(ByVal inVal As iGeomEntity3D) Implements iGeomEntities3D.Add
      ' The array grows with 20 spare slots. At upper bound 20, adding the 21st item resizes Items
      ' to upper bound 41.
      myCount = myCount + 1
      If myCount > Items.GetUpperBound(0) Then
        ReDim Preserve Items(myCount + 20)
      End If
      ' inVal must hold an sGeomModel; any other implementation fails the conversion.
      Items(myCount) = inVal
    End Sub
    ''' <summary>
    ''' Appends items 1 to Count of the other list after the current ones and grows the array once
    ''' for the whole batch. Example: with 5 items, upper bound 25 and 30 incoming, Items is resized
    ''' to upper bound 55 and the new items land in slots 6 to 35. A list of Nothing is ignored.
    ''' </summary>
    Public Sub Add(ByVal inVal As iGeomEntities3D) Implements iGeomEntities3D.Add
      If inVal IsNot Nothing Then
        Dim xStart As Int32 = 0
        Dim xCnt As Int32 = 0
        xCnt = inVal.Count

        xStart = myCount 'Preserve the original amount
        myCount = myCount + xCnt
        If myCount > Items.GetUpperBound(0) Then 'Have to expand
          ReDim Preserve Items(myCount + 20)
        End If
        Dim xI As Integer = 0
        Dim xUB As Integer = 0
        xUB = xCnt

        For xI = 1 To xUB
          Items(xStart + xI) = inVal.Item(xI)
        Next xI
      End If
    End Sub
    Public Sub AssignDispTag(ByVal inTag As String) Implements iGeomEntities3D.AssignDispTag

    End Sub
    ''' <summary>
    ''' Assign Display Color
    ''' </summary>
    ''' <param name="inClr">color...</param>
    Public Sub AssignColor(ByVal inClr As Integer) Implements iGeomEntities3D.AssignColor
      Dim xUpper As Int32, xI As Int32
      xUpper = Count()
      For xI = 1 To xUpper
        Items(xI).AssignColor(inClr)
      Next xI
    End Sub
    ''' <summary>
    ''' The number of used slots, not the length of Items.
    ''' </summary>
    Public Function Count() As Integer Implements iGeomEntities3D.Count
      Return myCount
    End Function
    Public Function GetEntities(ByVal inType As eGeomEntityTypes) As sGMEntities Implements iGeomEntities3D.GetEntities

    End Function
    Public Function GetEntities(ByVal inObjType As String) As sGMEntities Implements iGeomEntities3D.GetEntities

    End Function
    Public Function GetEntities(ByVal inStartIndex As Integer, ByVal inEndIndex As Integer) As sGMEntities Implements iGeomEntities3D.GetEntities

    End Function
    ''' <summary>
    ''' Gets or sets the model at the given index
    ''' </summary>
    ''' <param name="Index">The index of the model</param>
    ''' <value>iGeomEntity3D</value>
    ''' <returns>iGeomEntity3D</returns>
    Default Public Property Item(ByVal Index As Integer) As iGeomEntity3D Implements iGeomEntities3D.Item
      Get
        Return Items(Index)
      End Get
      Set(ByVal value As iGeomEntity3D)
        Items(Index) = value
      End Set
    End Property
    ''' <summary>
    ''' Mirrors each model about the given plane
    ''' </summary>
    ''' <param name="inAxis">The mirror plane</param>
    ''' <param name="inFlipAsGroup">Ignored</param>
    Public Sub MirrorAboutAxis(ByVal inAxis As eMirrorPlaneTypes, ByVal inFlipAsGroup As Boolean) Implements iGeomEntities3D.MirrorAboutAxis
      ' With a local plane, each model flips about its own bounds, not about the bounds of the
      ' whole list.
      Dim xUpper As Int32, xI As Int32
      xUpper = Count()
      For xI = 1 To xUpper
        Items(xI).MirrorAboutAxis(inAxis)
      Next xI
    End Sub
    Public Sub MirrorAboutPlane(ByVal inPlane As sPlane, ByVal inFlipAsGroup As Boolean) Implements iGeomEntities3D.MirrorAboutPlane

    End Sub
    ''' <summary>
    ''' Moves each model by the given offsets
    ''' </summary>
    ''' <param name="inDx">Offset in the x direction</param>
    ''' <param name="inDy">Offset in the y direction</param>
    ''' <param name="inDz">Offset in the z direction</param>
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double) Implements iGeomEntities3D.Move
      Dim xUpper As Int32, xI As Int32
      xUpper = Count()
      For xI = 1 To xUpper
        Items(xI).Move(inDx, inDy, inDz)
      Next xI
    End Sub
    Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) Implements iGeomEntities3D.ReadFromXML

    End Sub

    Public Function RemoveDuplicates() As FunctionResponse Implements iGeomEntities3D.RemoveDuplicates

    End Function

    Public Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inAngle As Double) Implements iGeomEntities3D.Rotate
      Dim xUpper As Int32, xI As Int32
      xUpper = Count()
      For xI = 1 To xUpper
        Items(xI).Rotate(inAxis, inAngle)
      Next xI
    End Sub

    Public Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inCX As Double, ByVal inCY As Double) Implements iGeomEntities3D.Rotate
      Dim xUpper As Int32, xI As Int32
      xUpper = Count()
      For xI = 1 To xUpper
        Items(xI).Rotate(inAxis, inCX, inCY)
      Next xI
    End Sub

    Public Sub Rotate(ByVal inAngle As Double, ByVal inLine As sLine3D) Implements iGeomEntities3D.Rotate
      Dim xUpper As Int32, xI As Int32
      xUpper = Count()
      For xI = 1 To xUpper
        Items(xI).Rotate(inAngle, inLine)
      Next xI
    End Sub

    Public Sub Scale(ByVal inSx As Double, ByVal inSy As Double, ByVal inSz As Double) Implements iGeomEntities3D.Scale
      Dim xUpper As Int32, xI As Int32
      xUpper = Count()
      For xI = 1 To xUpper
        Items(xI).Scale(inSx, inSy, inSz)
      Next xI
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
      Dim xUpper As Int32, xI As Int32
      xUpper = Count()
      For xI = 1 To xUpper
        Items(xI).Transform(inMat)
      Next xI
    End Sub
    ''' <summary>
    ''' Extends inBound in place with every model, in the same way as sGeomModel.UpdateBounds.
    ''' </summary>
    Public Sub UpdateBounds(ByRef inBound As sBounds3D) Implements iGeomEntities3D.UpdateBounds
      Dim xUpper As Int32, xI As Int32
      xUpper = Count()
      For xI = 1 To xUpper
        Items(xI).UpdateBounds(inBound)
      Next xI
    End Sub
    Public Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) Implements iGeomEntities3D.WriteToXML

    End Sub
#End Region
  End Structure
End Namespace 'ZENLELIX.LorvoLix.Gr3D
