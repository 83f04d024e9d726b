' Defines 3D geometry value types: a growable collection of points, a strip built from segments
' with width values at each end, a polygon carrying a thickness and loads, and a text item
' wrapping a 2D text box. Their arrays are 1-based, leaving slot 0 unused, and each move, rotate,
' scale or mirror loops from 1 and calls the same operation on every stored element in place. The
' strip and polygon keep their caption, tags, type and parent data in a private sBaseEnt3D and
' forward properties to it. These are structures, so a transform only sticks when called on the
' variable or array element itself, not on a copy.
Imports ZENLELIX.LorvoLix.Common
Namespace Gr3D
''' <summary>
''' Point collection with 1-based indexing; Count, not the array length, marks how many slots are in
''' use.
''' </summary>
Public Structure sGMPoints
    Implements iGeomEntities3D
    ''' <summary>
    ''' Slot 0 is never used; slots above Count hold default points left by the spare capacity.
    ''' </summary>
    Public Items() As sGMPoint
    ''' <summary>
    ''' Number of used slots, 1 to myCount; Count returns it and every loop here stops at it.
    ''' </summary>
    Private myCount As Integer
    Public Params As sParameterInTextSet
    ''' <summary>
    ''' Counts inCount default points as already present and leaves 20 spare slots. For example
    ''' New(0) gives upper bound 20 and Count 0, so the first Add lands in slot 1; New(5) gives
    ''' Count 5, so the next Add lands in slot 6.
    ''' </summary>
    Public Sub New(ByVal inCount As Integer)
        ReDim Items(inCount + 20)
        myCount = inCount
    End Sub
    ''' <summary>
    ''' Builds a collection with the same count, then swaps in a copy of the item array, so the copy
    ''' keeps the source's upper bound; Params is not carried over.
    ''' </summary>
    Public Function Clone() As iGeomEntities3D Implements iGeomEntities3D.Clone
        Return New sGMPoints(myCount) With {.Items = Items.Clone}
    End Function
    ''' <summary>
    ''' Raises the count first, then grows when needed. For example with upper bound 20 and count
    ''' 20, the count becomes 21, which is above 20, so the array is resized to 41 with its contents
    ''' kept, and the value goes into slot 21. The value is converted to sGMPoint when stored, so it
    ''' is expected to hold one.
    ''' </summary>
    Public Sub Add(ByVal inVal As iGeomEntity3D) Implements iGeomEntities3D.Add
        myCount = myCount + 1
        If myCount > Items.GetUpperBound(0) Then ReDim Preserve Items(myCount + 20)
        Items(myCount) = inVal
    End Sub
    ''' <summary>
    ''' Appends every entity of another collection, read by its own 1-based Item from 1 to its
    ''' Count, after the current last slot. For example count 3 plus two items fills slots 4 and 5
    ''' and leaves count 5. The array grows at most once, before the copy; Nothing or an empty
    ''' collection leaves this one unchanged.
    ''' </summary>
    Public Sub Add(ByVal inVal As iGeomEntities3D) Implements iGeomEntities3D.Add
        If inVal IsNot Nothing Then
            Dim bc As Integer = inVal.Count
            Dim s As Integer = myCount
            myCount += bc
            If myCount > Items.GetUpperBound(0) Then ReDim Preserve Items(myCount + 20)
            For i As Integer = 1 To bc
                Items(s + i) = inVal(i)
            Next i
        End If
    End Sub
    Public Sub AssignColor(ByVal inClr As Integer) Implements iGeomEntities3D.AssignColor

    End Sub
    Public Sub AssignDispTag(ByVal inTag As String) Implements iGeomEntities3D.AssignDispTag
    End Sub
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
    ''' Raw slot access with no check against Count: an index above Count but within the array
    ''' returns a default point, and one past the upper bound throws IndexOutOfRangeException.
    ''' </summary>
    Public Property Item(ByVal Index As Integer) As iGeomEntity3D Implements iGeomEntities3D.Item
        Get
            Return Items(Index)
        End Get
        Set(ByVal value As iGeomEntity3D)
            Items(Index) = value
        End Set
    End Property
    ''' <summary>
    ''' Typed version of Item with the same index rules; it returns the stored sGMPoint without
    ''' converting through the interface.
    ''' </summary>
    Public Function GetPoint(ByVal Index As Integer) As sGMPoint
        Return Items(Index)
    End Function
    Public Sub SetPoint(ByVal Index As Integer, ByVal inVal As sGMPoint)
        Items(Index) = inVal
    End Sub
    ''' <summary>
    ''' When inFlipAsGroup is True it returns with nothing changed; only the per-point mirror is
    ''' carried out.
    ''' </summary>
    Public Sub MirrorAboutAxis(ByVal inAxis As eMirrorPlaneTypes, ByVal inFlipAsGroup As Boolean) Implements iGeomEntities3D.MirrorAboutAxis
        If inFlipAsGroup Then Return
        ' Calling through the array element lets each point's method update the stored point in
        ' place.
        For i As Integer = 1 To Me.Count
            Items(i).MirrorAboutAxis(inAxis)
        Next i
    End Sub

    Public Sub MirrorAboutPlane(ByVal inPlane As sPlane, ByVal inFlipAsGroup As Boolean) Implements iGeomEntities3D.MirrorAboutPlane
    End Sub

    ''' <summary>
    ''' Shifts every used point by the same offsets; slot 0 and spare slots are skipped.
    ''' </summary>
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double) Implements iGeomEntities3D.Move
        For i As Integer = 1 To Me.Count
            Items(i).Move(inDx, inDy, inDz)
        Next i
    End Sub

    Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) Implements iGeomEntities3D.ReadFromXML
    End Sub

    Public Function RemoveDuplicates() As FunctionResponse Implements iGeomEntities3D.RemoveDuplicates
    End Function

    Public Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inAngle As Double) Implements iGeomEntities3D.Rotate
        For i As Integer = 1 To Me.Count
            Items(i).Rotate(inAxis, inAngle)
        Next i
    End Sub

    Public Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inCX As Double, ByVal inCY As Double) Implements iGeomEntities3D.Rotate
        For i As Integer = 1 To Me.Count
            Items(i).Rotate(inAxis, inCX, inCY)
        Next i
    End Sub

    Public Sub Rotate(ByVal inAngle As Double, ByVal inLine As sLine3D) Implements iGeomEntities3D.Rotate
    End Sub

    ''' <summary>
    ''' Each axis factor goes to every point unchanged, so scaling here can differ between axes.
    ''' </summary>
    Public Sub Scale(ByVal inSx As Double, ByVal inSy As Double, ByVal inSz As Double) Implements iGeomEntities3D.Scale
        For i As Integer = 1 To Me.Count
            Items(i).Scale(inSx, inSy, inSz)
        Next i
    End Sub

    Public Sub SetItem(ByVal Index As Integer, ByVal inVal As iGeomEntity3D) Implements iGeomEntities3D.SetItem

    End Sub

    ''' <summary>
    ''' Always reads as Nothing, and a value that is set is discarded.
    ''' </summary>
    Public Property Tag As String Implements iGeomEntities3D.Tag
        Get
            Return Nothing
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Sub Transform(ByVal inMat As sMatrix) Implements iGeomEntities3D.Transform

    End Sub

    ''' <summary>
    ''' A default-constructed sGMPoints has no array, hence the guard; otherwise the ByRef bounds
    ''' are widened by each used point in turn.
    ''' </summary>
    Public Sub UpdateBounds(ByRef inBound As sBounds3D) Implements iGeomEntities3D.UpdateBounds
        If Items Is Nothing Then Return
        For i As Integer = 1 To Me.Count
            Items(i).UpdateBounds(inBound)
        Next i
    End Sub

    Public Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) Implements iGeomEntities3D.WriteToXML
    End Sub
End Structure

''' <summary>
''' One piece of a strip, running from StartPt to EndPt, with two width values stored at each end.
''' </summary>
Public Structure sGMStripSegment
    Public StartPt As sGMPoint
    Public StartWL As Double
    Public StartWR As Double
    Public EndPt As sGMPoint
    Public EndWL As Double
    Public EndWR As Double
    Public Params As sParameterInTextSet
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double)
        StartPt.Move(inDx, inDy, inDz)
        EndPt.Move(inDx, inDy, inDz)
    End Sub
    Public Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inAngle As Double)
        StartPt.Rotate(inAxis, inAngle)
        EndPt.Rotate(inAxis, inAngle)
    End Sub
    Public Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inCX As Double, ByVal inCY As Double)
        StartPt.Rotate(inAxis, inCX, inCY)
        EndPt.Rotate(inAxis, inCX, inCY)
    End Sub
    ''' <summary>
    ''' Takes one factor for all three axes and applies it to both end points and to all four
    ''' widths. For example inS = 2 turns a StartWL of 0.5 into 1.0.
    ''' </summary>
    Public Sub Scale(ByVal inS As Double)
        StartPt.Scale(inS, inS, inS)
        EndPt.Scale(inS, inS, inS)
        StartWL *= inS
        StartWR *= inS
        EndWL *= inS
        EndWR *= inS
    End Sub
End Structure
''' <summary>
''' Strip entity made of 1-based segments; its metadata properties all forward to myEnt.
''' </summary>
Public Structure sGMStrip
    Implements iGeomEntity3D
    ''' <summary>
    ''' Holds the caption, tags, type, parent and alive state that the properties below read and
    ''' write.
    ''' </summary>
    Private myEnt As sBaseEnt3D
    ''' <summary>
    ''' Slot 0 is never visited; every loop runs from 1 to the upper bound.
    ''' </summary>
    Public Segmnets() As sGMStripSegment
    Public Supports() As Double
    Public Params As sParameterInTextSet
    ''' <summary>
    ''' Allocates slots 0 to inSegs, so segments 1 to inSegs start as default segments.
    ''' </summary>
    Public Sub New(ByVal inSegs As Integer)
        ReDim Segmnets(inSegs)
    End Sub
    ''' <summary>
    ''' The copy gets IDName, Location and a copy of the segment array; Supports, Params and the
    ''' other myEnt fields start at their defaults.
    ''' </summary>
    Public Function Clone() As iGeomEntity3D Implements iGeomEntity3D.Clone
        Return New sGMStrip With {.IDName = Me.myEnt.IDName, .Segmnets = Me.Segmnets.Clone, .Location = Me.Location}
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
    ''' <summary>
    ''' Reported as an area entity, the same kind as sGMPolygon.
    ''' </summary>
    Public Function EntityType() As eGeomEntityTypes Implements iGeomEntity3D.EntityType
        Return eGeomEntityTypes.Area
    End Function
    Public Sub FromGraphicEntity2D(ByVal inEnt As Gr2D.iGraphicEntity2D) Implements iGeomEntity3D.FromGraphicEntity2D
        If inEnt.EntityType = GrEntityTypes.sPolygon2D.ToString Then

        End If
    End Sub
    Public Function GetBounds() As sBounds3D Implements iGeomEntity3D.GetBounds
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
    End Sub

    Public Sub MirrorAboutPlane(ByVal inPlane As sPlane) Implements iGeomEntity3D.MirrorAboutPlane
    End Sub

    ''' <summary>
    ''' Indexing the array directly lets each segment structure change in place; copying it into a
    ''' local first would leave the stored segment unchanged.
    ''' </summary>
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double) Implements iGeomEntity3D.Move
        If Me.Segmnets Is Nothing Then Return
        For i As Integer = 1 To Me.Segmnets.GetUpperBound(0)
            Me.Segmnets(i).Move(inDx, inDy, inDz)
        Next i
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

    Public Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inAngle As Double) Implements iGeomEntity3D.Rotate
        If Me.Segmnets Is Nothing Then Return
        For i As Integer = 1 To Me.Segmnets.GetUpperBound(0)
            Me.Segmnets(i).Rotate(inAxis, inAngle)
        Next i
    End Sub

    Public Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inCX As Double, ByVal inCY As Double) Implements iGeomEntity3D.Rotate
        If Me.Segmnets Is Nothing Then Return
        For i As Integer = 1 To Me.Segmnets.GetUpperBound(0)
            Me.Segmnets(i).Rotate(inAxis, inCX, inCY)
        Next i
    End Sub

    Public Sub Rotate(ByVal inAngle As Double, ByVal inLine As sLine3D) Implements iGeomEntity3D.Rotate
    End Sub

    ''' <summary>
    ''' Segments take only one factor, so the three axis factors are averaged. For example (2, 2, 2)
    ''' gives 2, and (1, 1, 4) also gives 2, so a non-uniform request becomes uniform.
    ''' </summary>
    Public Sub Scale(ByVal inSx As Double, ByVal inSy As Double, ByVal inSz As Double) Implements iGeomEntity3D.Scale
        If Segmnets Is Nothing Then Return
        Dim z As Double = (inSx + inSy + inSz) / 3
        For i As Integer = 1 To Segmnets.GetUpperBound(0)
            Segmnets(i).Scale(z)
        Next i
    End Sub
    Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGeomEntity3D.SelectAtPoint
    End Function
    Public Property Tag() As String Implements iGeomEntity3D.Tag
        Get
            Return myEnt.Tag
        End Get
        Set(ByVal value As String)
            myEnt.Tag = value
        End Set
    End Property

    ''' <summary>
    ''' No 2D form is produced for a strip; callers get Nothing.
    ''' </summary>
    Public Function ToGraphicEnt2D(ByVal inPlane As ViewPlanes) As Gr2D.iGraphicEntity2D Implements iGeomEntity3D.ToGraphicEnt2D
        Return Nothing
    End Function
    Public Sub Transform(ByVal inMat As sMatrix) Implements iGeomEntity3D.Transform
    End Sub
    Public Sub UpdateBounds(ByRef inBound As sBounds3D) Implements iGeomEntity3D.UpdateBounds
    End Sub
    Public Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) Implements iGeomEntity3D.WriteToXML
    End Sub
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
    End Function
End Structure

Partial Public Structure sGMPolygon
    Implements iGeomEntity3D
    ''' <summary>
    ''' Shared store for the metadata properties; Clone copies each of them across one by one.
    ''' </summary>
    Private myEnt As sBaseEnt3D
    Public Thickness As Double
    Public Loads As sGMAreaLoads
    ''' <summary>
    ''' Corner points at slots 1 and up; slot 0 is left out by every loop except AssignColor.
    ''' </summary>
    Public Points() As sPoint3D
    Public ParamID As String
    Public Tag1 As String
    Public Tag2 As String
    Public Tag3 As String
    Public Tag4 As String
    Public Params As sParameterInTextSet
    ''' <summary>
    ''' Allocates slots 0 to inCount, giving inCount default corners at 1 and up.
    ''' </summary>
    Public Sub New(ByVal inCount As Integer)
        ReDim Me.Points(inCount)
    End Sub
    ''' <summary>
    ''' Fills the polygon from the 2D polygon through FromGraphicEntity2D.
    ''' </summary>
    Public Sub New(ByVal inPg As ZENLELIX.LorvoLix.Gr2D.cPolygon2D)
        Me.FromGraphicEntity2D(inPg)
    End Sub
    ''' <summary>
    ''' Places the four corners in slots 1 to 4, leaving slot 0 empty.
    ''' </summary>
    Public Sub New(ByVal inP1 As sPoint3D, ByVal inP2 As sPoint3D, ByVal inP3 As sPoint3D, ByVal inP4 As sPoint3D)
        ReDim Points(4)
        Points(1) = inP1
        Points(2) = inP2
        Points(3) = inP3
        Points(4) = inP4
    End Sub
    ''' <summary>
    ''' A Nothing point array stays Nothing in the copy; the points and loads are copied, while
    ''' Params is not carried over.
    ''' </summary>
    Public Function Clone() As iGeomEntity3D Implements iGeomEntity3D.Clone
        Return New sGMPolygon With {.IDName = Me.IDName, .Caption = Me.Caption, .Points = Me.Points?.Clone, .Thickness = Me.Thickness,
        .Loads = Me.Loads.Clone, .Location = Me.Location, .ObjType = Me.ObjType, .DisplayTag = Me.DisplayTag, .Tag = Me.Tag, .Tag1 = Me.Tag1,
        .Tag2 = Me.Tag2, .Tag3 = Me.Tag3, .Tag4 = Me.Tag4, .IsAlive = Me.IsAlive, .ParentID = Me.ParentID, .ParentType = Me.ParentType,
        .ParamID = Me.ParamID}
    End Function
    ''' <summary>
    ''' Runs from 0 to Count - 1, which covers every slot, slot 0 included.
    ''' </summary>
    Public Sub AssignColor(ByVal inClr As Integer) Implements iGeomEntity3D.AssignColor
        If Me.Points Is Nothing Then Return
        For i As Integer = 0 To Me.Points.Count - 1
            Me.Points(i).Color = inClr
        Next i
    End Sub
    Public Property Location As String
        Get
            Return myEnt.Location
        End Get
        Set(ByVal value As String)
            myEnt.Location = value
        End Set
    End Property
    ''' <summary>
    ''' Wraps the triangles from GetTriangles into an entity list, taking them from index 1 onward.
    ''' </summary>
    Public Function GetTriangleEntities(ByVal inUseCW As Boolean) As sGMEntities
        Dim xEs As New sGMEntities(0)
        Dim xTris() As sGMTriangle = Me.GetTriangles(inUseCW)
        For i As Integer = 1 To xTris.GetUpperBound(0)
            xEs.Add(xTris(i))
        Next i
        Return xEs
    End Function
    ''' <summary>
    ''' Joins each point to the next one, so four points give three lines, 1-2, 2-3 and 3-4; no line
    ''' is added from the last point back to the first, and a Nothing array gives an empty list.
    ''' </summary>
    Public Function GetEdgeLines() As sGMEntities
        Dim r As New sGMEntities(0)
        Dim iL As sGMLine
        If Me.Points Is Nothing Then Return r
        For i As Integer = 1 To Me.Points.GetUpperBound(0) - 1
            iL = New sGMLine(Me.Points(i), Me.Points(i + 1), "")
            r.Add(iL)
        Next i
        Return r
    End Function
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
    ''' <summary>
    ''' Starts from sBounds3D(0) and widens it by each corner; with no points that starting value is
    ''' returned as is.
    ''' </summary>
    Public Function GetBounds() As sBounds3D Implements iGeomEntity3D.GetBounds
        Dim r As New sBounds3D(0)
        If Me.Points Is Nothing Then Return r
        For i As Integer = 1 To Me.Points.GetUpperBound(0)
            Me.Points(i).UpdateBounds(r)
        Next i
        Return r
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

    ''' <summary>
    ''' Only the three listed mirror types change the points; any other value returns with the
    ''' polygon untouched.
    ''' </summary>
    Public Sub MirrorAboutAxis(ByVal inAxis As eMirrorPlaneTypes) Implements iGeomEntity3D.MirrorAboutAxis
        Select Case inAxis
            Case eMirrorPlaneTypes.XY_ABOUTZAXIS, eMirrorPlaneTypes.YZ_ABOUTXAXIS, eMirrorPlaneTypes.XZ_ABOUTYAXIS
                If Me.Points Is Nothing Then Return
                For i As Integer = 1 To Me.Points.GetUpperBound(0)
                    Me.Points(i).MirrorAboutAxis(inAxis)
                Next i
        End Select
    End Sub
    Public Sub MirrorAboutPlane(ByVal inPlane As sPlane) Implements iGeomEntity3D.MirrorAboutPlane
    End Sub
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double) Implements iGeomEntity3D.Move
        If Me.Points Is Nothing Then Return
        For i As Integer = 1 To Me.Points.GetUpperBound(0)
            Me.Points(i).Move(inDx, inDy, inDz)
        Next i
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
    Public Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inAngle As Double) Implements iGeomEntity3D.Rotate
        If Me.Points Is Nothing Then Return
        For i As Integer = 1 To Me.Points.GetUpperBound(0)
            Me.Points(i).Rotate(inAxis, inAngle)
        Next i
    End Sub
    Public Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inCX As Double, ByVal inCY As Double) Implements iGeomEntity3D.Rotate
        If Me.Points Is Nothing Then Return
        For i As Integer = 1 To Me.Points.GetUpperBound(0)
            Me.Points(i).Rotate(inAxis, inCX, inCY)
        Next i
    End Sub
    Public Sub Rotate(ByVal inAngle As Double, ByVal inLine As sLine3D) Implements iGeomEntity3D.Rotate
        If Me.Points Is Nothing Then Return
        For i As Integer = 1 To Me.Points.GetUpperBound(0)
            Me.Points(i).Rotate(inAngle, inLine)
        Next i
    End Sub
    ''' <summary>
    ''' Points take each axis factor separately, but Thickness is a single value and is multiplied
    ''' by their average. For example (1, 1, 4) scales Thickness by 2. This happens even when there
    ''' are no points.
    ''' </summary>
    Public Sub Scale(ByVal inSx As Double, ByVal inSy As Double, ByVal inSz As Double) Implements iGeomEntity3D.Scale
        If Me.Points IsNot Nothing Then
            For i As Integer = 1 To Me.Points.GetUpperBound(0)
                Me.Points(i).Scale(inSx, inSy, inSz)
            Next i
        End If
        Dim z As Double = (inSx + inSy + inSz) / 3
        Me.Thickness *= z

    End Sub
    Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGeomEntity3D.SelectAtPoint
    End Function
    Public Property Tag() As String Implements iGeomEntity3D.Tag
        Get
            Return myEnt.Tag
        End Get
        Set(ByVal value As String)
            myEnt.Tag = value
        End Set
    End Property
    ''' <summary>
    ''' Needs an upper bound above 2, meaning at least three corners in slots 1 to 3; otherwise, or
    ''' with no points, it returns Nothing.
    ''' </summary>
    Public Function ToGraphicEnt2D(ByVal inPlane As Common.ViewPlanes) As Gr2D.iGraphicEntity2D Implements iGeomEntity3D.ToGraphicEnt2D
        If Me.Points Is Nothing = False Then
            Dim lC As Integer = Me.Points.GetUpperBound(0)
            If lC > 2 Then
                Dim r As New Gr2D.cPolygon2D(lC)
                ' Each point is projected onto inPlane as sGMPoint projects it.
                For i As Integer = 1 To lC
                    r.Points(i) = New sGMPoint(Me.Points(i)).ToGraphicEnt2D(inPlane)
                Next i
                ' The display tag is passed on so the 2D copy shows with the same tag.
                r.DispTag = Me.DisplayTag
                Return r
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Applies the same matrix to every corner in place.
    ''' </summary>
    Public Sub Transform(ByVal inMat As sMatrix) Implements iGeomEntity3D.Transform
        If Me.Points Is Nothing Then Return
        Dim lCnt As Integer = Me.Points.GetUpperBound(0)
        For i As Integer = 1 To lCnt
            Me.Points(i).Transform(inMat)
        Next i
    End Sub
    ''' <summary>
    ''' Folds this polygon's own bounds into the caller's bounds.
    ''' </summary>
    Public Sub UpdateBounds(ByRef inBound As sBounds3D) Implements iGeomEntity3D.UpdateBounds
        inBound.Update(GetBounds())
    End Sub
    Public Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) Implements iGeomEntity3D.WriteToXML

    End Sub
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
    End Function
End Structure

''' <summary>
''' Text entity whose content, position and display tag all live in a 2D text box.
''' </summary>
Public Structure sGMText
    Implements iGeomEntity3D
    ''' <summary>
    ''' Apart from Txt2D and Params, this is the only state the structure keeps.
    ''' </summary>
    Private myObjType As eZENLELIXObjectTypes
    Public Txt2D As Gr2D.cTextBox
    Public Params As sParameterInTextSet
    ''' <summary>
    ''' Creates the text box holding inTxt.
    ''' </summary>
    Public Sub New(ByVal inTxt As String)
        Me.Txt2D = New Gr2D.cTextBox(inTxt, False)
    End Sub
    Public Sub New(ByVal inTxt As String, ByVal inPt As sGMPoint, ByVal inAngle As Double)
        Me.Txt2D = New Gr2D.cTextBox(inTxt, False)
    End Sub
    Public Function Clone() As iGeomEntity3D Implements iGeomEntity3D.Clone
        ' Only a copy of Txt2D is carried over; ObjType and Params start at their defaults in the copy.
        Return New sGMText With {.Txt2D = Me.Txt2D?.Duplicate}
    End Function
    Public Sub AssignColor(ByVal inClr As Integer) Implements iGeomEntity3D.AssignColor
    End Sub
    Public Sub AlignFromLineToOrigin(ByVal inRefLine As sLine3D) Implements iGeomEntity3D.AlignFromLineToOrigin
    End Sub
    Public Sub AlignFromOriginToLine(ByVal inRefLine As sLine3D) Implements iGeomEntity3D.AlignFromOriginToLine
    End Sub
    ''' <summary>
    ''' Reads and writes the text box directly, so Txt2D must be set; in a default-constructed
    ''' sGMText it is Nothing.
    ''' </summary>
    Public Property Caption() As String Implements iGeomEntity3D.Caption
        Get
            Return Txt2D.Text
        End Get
        Set(ByVal value As String)
            Txt2D.Text = value
        End Set
    End Property
    Public Property ObjType() As eZENLELIXObjectTypes Implements iGeomEntity3D.ObjType
        Get
            Return Me.myObjType
        End Get
        Set(ByVal value As eZENLELIXObjectTypes)
            Me.myObjType = value
        End Set
    End Property
    Public Property DisplayTag As String Implements iGeomEntity3D.DisplayTag
        Get
            Return Me.Txt2D.DisplayTag
        End Get
        Set(ByVal value As String)
            Me.Txt2D.DisplayTag = value
        End Set
    End Property
    Public Function EntityType() As eGeomEntityTypes Implements iGeomEntity3D.EntityType
        Return eGeomEntityTypes.Text
    End Function
    Public Sub FromGraphicEntity2D(ByVal inEnt As Gr2D.iGraphicEntity2D) Implements iGeomEntity3D.FromGraphicEntity2D
    End Sub
    Public Function GetBounds() As sBounds3D Implements iGeomEntity3D.GetBounds
    End Function
    ''' <summary>
    ''' IDName, IsAlive, ParentID, ParentType and Tag hold nothing: their getters return fixed
    ''' values and their setters discard the value.
    ''' </summary>
    Public Property IDName As String
        Get
            Return Nothing
        End Get
        Set(ByVal value As String)
        End Set
    End Property
    Public Property IsAlive As Boolean Implements iGeomEntity3D.IsAlive
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Sub MirrorAboutAxis(ByVal inAxis As eMirrorPlaneTypes) Implements iGeomEntity3D.MirrorAboutAxis
    End Sub
    Public Sub MirrorAboutPlane(ByVal inPlane As sPlane) Implements iGeomEntity3D.MirrorAboutPlane
    End Sub
    ''' <summary>
    ''' Only the X and Y offsets reach the text box; inDz has no effect.
    ''' </summary>
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double) Implements iGeomEntity3D.Move
        Me.Txt2D.Move(inDx, inDy)
    End Sub
    Public Property ParentID As String Implements iGeomEntity3D.ParentID
        Get
            Return Nothing
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Property ParentType As String Implements iGeomEntity3D.ParentType
        Get
            Return Nothing
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) Implements iGeomEntity3D.ReadFromXML
    End Sub
    ''' <summary>
    ''' Only the angle is passed on; inAxis does not change how the text turns.
    ''' </summary>
    Public Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inAngle As Double) Implements iGeomEntity3D.Rotate
        Txt2D.Rotate(inAngle)
    End Sub

    Public Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inCX As Double, ByVal inCY As Double) Implements iGeomEntity3D.Rotate
    End Sub

    Public Sub Rotate(ByVal inAngle As Double, ByVal inLine As sLine3D) Implements iGeomEntity3D.Rotate
    End Sub

    ''' <summary>
    ''' Only the X and Y factors reach the text box; inSz is dropped.
    ''' </summary>
    Public Sub Scale(ByVal inSx As Double, ByVal inSy As Double, ByVal inSz As Double) Implements iGeomEntity3D.Scale
        Txt2D.Scale(inSx, inSy)
    End Sub

    Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGeomEntity3D.SelectAtPoint
    End Function
    Public Property Tag() As String Implements iGeomEntity3D.Tag
        Get
            Return Nothing
        End Get
        Set(ByVal value As String)
        End Set
    End Property
    ''' <summary>
    ''' Returns the same text box object, not a copy, so changes made to the result also change this
    ''' text.
    ''' </summary>
    Public Function ToGraphicEnt2D(ByVal inPlane As ViewPlanes) As Gr2D.iGraphicEntity2D Implements iGeomEntity3D.ToGraphicEnt2D
        Return Txt2D
    End Function

    Public Sub Transform(ByVal inMat As sMatrix) Implements iGeomEntity3D.Transform
    End Sub

    Public Sub UpdateBounds(ByRef inBound As sBounds3D) Implements iGeomEntity3D.UpdateBounds
    End Sub

    Public Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) Implements iGeomEntity3D.WriteToXML

    End Sub
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
    End Function
End Structure

End Namespace
