Imports ZENLELIX.LorvoLix.Common
Namespace Gr3D
    ''' <summary>
    ''' A 1-based collection of geometric entities (sGMEntities, sGeomModels, sGridSystems3D,
    ''' sGMPoints). Members that only some collections have stay on those structures.
    ''' </summary>
    Public Interface iGeomEntities3D
        ''' <summary>
        ''' Returning the interface type lets a caller copy any of the implementing collections
        ''' without knowing which structure it holds.
        ''' </summary>
        Function Clone() As iGeomEntities3D
        Sub Add(ByVal inVal As iGeomEntity3D)
        ''' <summary>
        ''' Appends every entity of another collection, so collections can be merged without looping
        ''' over Item.
        ''' </summary>
        Sub Add(ByVal inVal As iGeomEntities3D)
        Sub AssignDispTag(ByVal inTag As String)
        Sub AssignColor(ByVal inClr As Integer)
        Function Count() As Integer
        Function GetEntities(ByVal inType As eGeomEntityTypes) As sGMEntities
        Function GetEntities(ByVal inObjType As String) As sGMEntities
        ''' <summary>
        ''' The start and end indices follow the same 1-based numbering as Item.
        ''' </summary>
        Function GetEntities(ByVal inStartIndex As Integer, ByVal inEndIndex As Integer) As sGMEntities
        Default Property Item(ByVal Index As Integer) As iGeomEntity3D
        Sub MirrorAboutAxis(ByVal inAxis As eMirrorPlaneTypes, ByVal inFlipAsGroup As Boolean)
        Sub MirrorAboutPlane(ByVal inPlane As sPlane, ByVal inFlipAsGroup As Boolean)
        Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double)
        Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String)
        Function RemoveDuplicates() As FunctionResponse
        Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inAngle As Double)
        Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inCX As Double, ByVal inCY As Double)
        ''' <summary>
        ''' Turns the collection about an arbitrary line in space; the angle comes first in this
        ''' overload.
        ''' </summary>
        Sub Rotate(ByVal inAngle As Double, ByVal inLine As sLine3D)
        Sub Scale(ByVal inSx As Double, ByVal inSy As Double, ByVal inSz As Double)
        Sub SetItem(ByVal Index As Integer, ByVal inVal As iGeomEntity3D)
        Property Tag() As String
        Sub Transform(ByVal inMat As sMatrix)
        ''' <summary>
        ''' The bounds are passed ByRef so an implementation can enlarge the caller's running bound
        ''' in place.
        ''' </summary>
        Sub UpdateBounds(ByRef inBound As sBounds3D)
        Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)
    End Interface
End Namespace
