' Holds area loads, a growable load list, a ribbed area entity and its rib settings. Load and rib
' records are read from XML attribute pair lists, with a default for each missing attribute.
' sGMAreaRibbed keeps its corner points, thickness, loads and two rib sets, and its identity
' fields live in an inner sBaseEnt3D. Moves, mirrors and rotations go to the points. A rotation
' about Z and a scale also update the ribs, and the points can be turned into a 2D polygon for
' drawing.
Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.LorvoLix.Gr2D
Namespace Gr3D

#Region "Area Loads"
  Public Structure sGMAreaLoad
    Public LoadType As String
    Public LoadCase As String
    Public Value As Double

    Public Params As sParameterInTextSet

    ''' <summary>
    ''' Missing attributes fall back to a "Uniform" load of case "Dead" with value 0.0; Params is
    ''' left at its default.
    ''' </summary>
    Public Sub New(ByVal inAttrPairList() As String)
      LoadType = cXMLFile.FindStrAttrFromPairList(inAttrPairList, "LoadType", "Uniform")
      LoadCase = cXMLFile.FindStrAttrFromPairList(inAttrPairList, "LoadCase", "Dead")
      Value = cXMLFile.FindDblAttrFromPairList(inAttrPairList, "Value", 0.0)
    End Sub
  End Structure

  ''' <summary>
  ''' Uses 1-based storage: slot 0 is never filled, entries sit at 1 to Count, and each growth
  ''' leaves 20 spare slots past the count.
  ''' </summary>
  Public Structure sGMAreaLoads
    Public Items() As sGMAreaLoad
    ''' <summary>
    ''' Number of used entries, which is also the index of the last one.
    ''' </summary>
    Private myCount As Int32
    Public Params As sParameterInTextSet
    ''' <summary>
    ''' Count is set to inCount at once, so New(3) reports three default entries at 1 to 3, and
    ''' New(0) is an empty list with upper bound 20.
    ''' </summary>
    Public Sub New(ByVal inCount As Int32)
      ReDim Items(inCount + 20)
      myCount = inCount
    End Sub
    ''' <summary>
    ''' The clone gets its own copy of the array, so adding to or replacing entries in one list does
    ''' not change the other.
    ''' </summary>
    Public Function Clone() As sGMAreaLoads
      Dim xNew As New sGMAreaLoads(myCount)
      ' A default-constructed list has no array; giving it one slot lets Items.Clone run, and the
      ' count stays 0.
      If Items Is Nothing Then
        ReDim Items(0)
      End If
      xNew.Items = Items.Clone
      Return xNew
    End Function
    Public Function Count() As Integer
      Return myCount
    End Function
    ''' <summary>
    ''' The count is raised first and then checked against the upper bound. With a count of 20 and
    ''' an upper bound of 20, the count becomes 21, the array grows to 41 and the load is stored at
    ''' 21.
    ''' </summary>
    Public Sub Add(ByVal inVal As sGMAreaLoad)
      ' A structure made without New has no array, so it is allocated here on first use.
      If Items Is Nothing Then
        ReDim Items(0 + 20)
        myCount = 0
      End If
      myCount = myCount + 1
      If myCount > Items.GetUpperBound(0) Then
        ReDim Preserve Items(myCount + 20)
      End If
      Items(myCount) = inVal
    End Sub
    ''' <summary>
    ''' Appends every entry of inVal after the current ones and grows the array at most once. With 3
    ''' entries plus 5, xStart is 3, the count becomes 8 and the new loads fill 4 to 8.
    ''' </summary>
    Public Sub Add(ByVal inVal As sGMAreaLoads)
      Dim xStart As Int32 = 0
      Dim xCnt As Int32 = 0

      If Items Is Nothing Then
        ReDim Items(0 + 20)
        myCount = 0
      End If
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
        Items(xStart + xI) = inVal(xI)
      Next xI
    End Sub
    ''' <summary>
    ''' Not checked against Count: an index past the upper bound throws, and one between Count and
    ''' the upper bound returns a default load.
    ''' </summary>
    Default Public Property Item(ByVal Index As Integer) As sGMAreaLoad
      Get
        Return Items(Index)
      End Get
      Set(ByVal value As sGMAreaLoad)
        Items(Index) = value
      End Set
    End Property
  End Structure

#End Region

  ''' <summary>
  ''' Area entity of the 3D model whose identity fields (name, caption, tags, parent, alive flag)
  ''' are stored in myEnt and reached through properties.
  ''' </summary>
  Public Structure sGMAreaRibbed : Implements iGeomEntity3D
    Private myEnt As sBaseEnt3D
    Public Thickness As Double
    Public Loads As sGMAreaLoads
    Public Points As sGMPoints
    Public Ribs1 As sGMAreaRibs
    Public Ribs2 As sGMAreaRibs

    Public Params As sParameterInTextSet
    Public Sub New(ByVal inPg As cPolygon2D)
      FromGraphicEntity2D(inPg)
    End Sub
    ''' <summary>
    ''' Points and loads are copied through their own Clone methods, and the rib sets are copied by
    ''' value since they are structures. The result is boxed as iGeomEntity3D.
    ''' </summary>
    Public Function Clone() As iGeomEntity3D Implements iGeomEntity3D.Clone
      Dim xNew As New sGMAreaRibbed
      xNew.IDName = myEnt.IDName
      xNew.Points = CType(Points.Clone, sGMPoints)
      xNew.Thickness = Thickness
      xNew.Loads = Loads.Clone
      xNew.Location = Location
      xNew.Caption = Caption
      xNew.ObjType = ObjType
      xNew.DisplayTag = DisplayTag
      xNew.Tag = Tag
      xNew.ParentID = ParentID
      xNew.ParentType = ParentType
      xNew.IsAlive = IsAlive
      xNew.Ribs1 = Ribs1
      xNew.Ribs2 = Ribs2
      Return xNew
    End Function

    Public Sub AssignColor(ByVal inClr As Integer) Implements iGeomEntity3D.AssignColor

    End Sub

    Public Property Location As String
      Get
        Return myEnt.Location
      End Get
      Set(ByVal value As String)
        myEnt.Location = value
      End Set
    End Property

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

    Public Property ObjType As eZENLELIXObjectTypes Implements iGeomEntity3D.ObjType
      Get
        Return myEnt.ObjType
      End Get
      Set(ByVal value As eZENLELIXObjectTypes)
        myEnt.ObjType = value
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

    Public Function EntityType() As eGeomEntityTypes Implements iGeomEntity3D.EntityType
      Return eGeomEntityTypes.Area
    End Function

    Public Sub FromGraphicEntity2D(ByVal inEnt As iGraphicEntity2D) Implements iGeomEntity3D.FromGraphicEntity2D
      Dim xEnt As cPolygon2D = inEnt
    End Sub

    ''' <summary>
    ''' Starts from the empty box of sBounds3D(0), whose minimums are Single.MaxValue and maximums
    ''' Single.MinValue, so the first point sets every extent. With no points that inverted box is
    ''' returned.
    ''' </summary>
    Public Function GetBounds() As sBounds3D Implements iGeomEntity3D.GetBounds
      Dim xBnd As New sBounds3D(0)
      Points.UpdateBounds(xBnd)
      Return xBnd
    End Function

    Public Property IDName As String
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

    Public Sub MirrorAboutAxis(ByVal inAxis As eMirrorPlaneTypes) Implements iGeomEntity3D.MirrorAboutAxis
      ' Only the three global planes are handled; a local plane leaves the area unchanged.
      Select Case inAxis
        Case eMirrorPlaneTypes.GlobalXY, eMirrorPlaneTypes.GlobalXZ, eMirrorPlaneTypes.GlobalYZ
          Points.MirrorAboutAxis(inAxis, False)
      End Select
    End Sub

    Public Sub MirrorAboutPlane(ByVal inPlane As sPlane) Implements iGeomEntity3D.MirrorAboutPlane

    End Sub
    ''' <summary>
    ''' Moves the points of the area by the given offsets
    ''' </summary>
    ''' <param name="inDx"></param>
    ''' <param name="inDy"></param>
    ''' <param name="inDz"></param>
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double) Implements iGeomEntity3D.Move
      ' Only the points shift; the ribs hold an angle and spacings rather than positions, so they
      ' need no update.
      Points.Move(inDx, inDy, inDz)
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
    ''' Rotates the area about an axis; a rotation about Z also turns the ribs
    ''' </summary>
    ''' <param name="inAxis">The axis of rotation</param>
    ''' <param name="inAngle">The angle of rotation</param>
    Public Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inAngle As Double) Implements iGeomEntity3D.Rotate
      ' Rib angles follow only rotations about Z, in the units of inAngle, with no wrapping: ribs
      ' at 30 rotated by 15 become 45.
      If inAxis = eAxisDirections.Z Then
        Ribs1.Angle = Ribs1.Angle + inAngle
        Ribs2.Angle = Ribs2.Angle + inAngle

      End If
      Points.Rotate(inAxis, inAngle)
    End Sub

    ''' <summary>
    ''' Rotation about a center moves the points but leaves the rib angles as they were.
    ''' </summary>
    Public Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inCX As Double, ByVal inCY As Double) Implements iGeomEntity3D.Rotate
      Points.Rotate(inAxis, inCX, inCY)
    End Sub

    Public Sub Rotate(ByVal inAngle As Double, ByVal inLine As sLine3D) Implements iGeomEntity3D.Rotate

    End Sub
    ''' <summary>
    ''' Scales the points, and the thickness and ribs by the average factor
    ''' </summary>
    ''' <param name="inSx"></param>
    ''' <param name="inSy"></param>
    ''' <param name="inSz"></param>
    Public Sub Scale(ByVal inSx As Double, ByVal inSy As Double, ByVal inSz As Double) Implements iGeomEntity3D.Scale
      Points.Scale(inSx, inSy, inSz)
      ' One average factor stands in for the three axis factors: scaling by (2, 1, 1.5) gives 1.5,
      ' so a thickness of 0.2 becomes 0.3 and a rib spacing of 0.6 becomes 0.9.
      Dim xAvg As Double = (inSx + inSy + inSz) / 3
      Thickness = Thickness * xAvg
      Ribs1.Scale(xAvg)
      Ribs2.Scale(xAvg)

    End Sub

    Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGeomEntity3D.SelectAtPoint

    End Function
    Public Property Tag As String Implements iGeomEntity3D.Tag
      Get
        Return myEnt.Tag
      End Get
      Set(ByVal value As String)
        myEnt.Tag = value
      End Set
    End Property

    Public Function ToGraphicEnt2D(ByVal inPlane As ViewPlanes) As iGraphicEntity2D Implements iGeomEntity3D.ToGraphicEnt2D
      ' A polygon needs at least three points; with fewer, Nothing is returned, and
      ' sGeomModel.ToView2D skips such entities.
      If Points.Count() > 2 Then
        Dim xPg As New cPolygon2D(Points.Count())
        For Ix As Integer = 1 To Points.Count
          Dim xPt As sGMPoint = Points.GetPoint(Ix)
          ' inPlane is not consulted here; each point's X, Y and Z are passed as they are, at the
          ' same 1-based index as in Points.
          xPg.Points(Ix) = New sPoint2D(xPt.X, xPt.Y, xPt.Z)
        Next Ix
        xPg.DispTag = DisplayTag
        Return xPg
      Else
        Return Nothing
      End If
    End Function

    Public Sub Transform(ByVal inMat As sMatrix) Implements iGeomEntity3D.Transform

    End Sub

    Public Sub UpdateBounds(ByRef inBound As sBounds3D) Implements iGeomEntity3D.UpdateBounds

    End Sub

    Public Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) Implements iGeomEntity3D.WriteToXML

    End Sub

#Region "IComparable Support"
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo

    End Function

#End Region

  End Structure

  ''' <summary>
  ''' One set of ribs on an area. Alive defaults to True and every dimension to 0.0 when it is
  ''' absent from the attribute list.
  ''' </summary>
  Public Structure sGMAreaRibs
    Public Alive As Boolean
    Public Spacing As Double
    Public Depth As Double
    Public TopB As Double
    Public BotB As Double
    Public StartDist As Double
    Public Angle As Double
    Public Params As sParameterInTextSet

    Public Sub New(ByVal inAttrPairList() As String)
      Alive = cXMLFile.FindBoolAttrFromPairList(inAttrPairList, "Alive", True)
      Spacing = cXMLFile.FindDblAttrFromPairList(inAttrPairList, "Spacing", 0.0)
      Depth = cXMLFile.FindDblAttrFromPairList(inAttrPairList, "Depth", 0.0)
      TopB = cXMLFile.FindDblAttrFromPairList(inAttrPairList, "TopB", 0.0)
      BotB = cXMLFile.FindDblAttrFromPairList(inAttrPairList, "BotB", 0.0)
      StartDist = cXMLFile.FindDblAttrFromPairList(inAttrPairList, "StartDist", 0.0)
      Angle = cXMLFile.FindDblAttrFromPairList(inAttrPairList, "Angle", 0.0)
    End Sub
    ''' <summary>
    ''' Scales the rib dimensions by the given factor
    ''' </summary>
    ''' <param name="inS"></param>
    Public Sub Scale(ByVal inS As Double)
      ' Only lengths are scaled; Angle and Alive keep their values.
      Spacing = Spacing * inS
      Depth = Depth * inS
      TopB = TopB * inS
      BotB = BotB * inS
      StartDist = StartDist * inS
    End Sub
  End Structure
End Namespace 'ZENLELIX.LorvoLix.Gr3D
