Imports System.IO
Imports System.Xml
Imports System.Windows.Forms
Imports System.Drawing
Imports ZENLELIX.LorvoLix.Common
Namespace Gr3D
#Region "Base Geometric Entities"
    ''' <summary>
    ''' Every entity must also implement IComparable.CompareTo, so a list of entities can be sorted
    ''' without a separate comparer. The Move, Scale, Rotate, Mirror, Align and Transform members
    ''' are Subs that return nothing, so they change the entity itself; take a Clone first to keep
    ''' the original. UpdateBounds takes its bounds ByRef so that the caller's bounds are updated in
    ''' place. This lets one sBounds3D be passed through many entities in turn. SelectAtPoint
    ''' receives only X and Y, so no Z value takes part in the hit test.
    ''' </summary>
    Public Interface iGeomEntity3D
        Inherits IComparable

        ''' <summary>
        ''' The Human-Readable Identifier of the entity.
        ''' </summary>
        Property Caption() As String

        ''' <summary>
        ''' The Character Identifier of the entity.
        ''' </summary>
        Property DisplayTag() As String

        ''' <summary>
        ''' The ID string of the parent of this entity
        ''' </summary>
        Property ParentID() As String

        ''' <summary>
        ''' The Parent Type as a string
        ''' </summary>
        Property ParentType() As String

        ''' <summary>
        ''' Type of object
        ''' </summary>
        Property ObjType() As eZENLELIXObjectTypes

        ''' <summary>
        ''' Indicates whether the entity is still in existance.
        ''' </summary>
        Property IsAlive() As Boolean

        ''' <summary>
        ''' This property is used to store simple data in an entity that can be used
        ''' by external software
        ''' </summary>
        Property Tag() As String

        ''' <summary>
        ''' Move this item
        ''' </summary>
        ''' <param name="inDx">Delta X</param>
        ''' <param name="inDy">Delta Y</param>
        ''' <param name="inDz">Deltat Z</param>
        ''' <remarks></remarks>
        Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double)

        ''' <summary>
        ''' Scale this item
        ''' </summary>
        ''' <param name="inSx">Delta X</param>
        ''' <param name="inSy">Delta Y</param>
        ''' <param name="inSz">Deltat Z</param>
        ''' <remarks></remarks>
        Sub Scale(ByVal inSx As Double, ByVal inSy As Double, ByVal inSz As Double)

        ''' <summary>
        ''' Rotate this item about an axis
        ''' </summary>
        ''' <param name="inAxis">the axis of rotation</param>
        ''' <param name="inAngle">the angle of rotation (in radians)</param>
        ''' <remarks></remarks>
        Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inAngle As Double)

        ''' <summary>
        ''' Rotate this item about an axis
        ''' </summary>
        ''' <param name="inAxis">the axis of rotation</param>
        ''' <param name="inCX">Center X about which rotation will occur</param>
        ''' <param name="inCY">Center Y about which rotation will occur</param>
        ''' <remarks></remarks>
        Sub Rotate(ByVal inAxis As eAxisDirections, ByVal inCX As Double, ByVal inCY As Double)

        ''' <summary>
        ''' Rotate about an infinite line
        ''' </summary>
        ''' <param name="inAngle">Angle of rotation in radians</param>
        ''' <param name="inLine">Line about which rotation will occur</param>
        Sub Rotate(ByVal inAngle As Double, ByVal inLine As sLine3D)

        ''' <summary>
        ''' Mirror about one of the global axes (X about Y-Z plane, Y about X-Z plane, Z about X-Y plane
        ''' </summary>
        ''' <param name="inAxis">The axis to mirror about</param>
        ''' <remarks></remarks>
        Sub MirrorAboutAxis(ByVal inAxis As eMirrorPlaneTypes)

        ''' <summary>
        ''' Mirror about an arbitrary plane
        ''' </summary>
        ''' <param name="inPlane">The plane about which to mirror</param>
        ''' <remarks></remarks>
        Sub MirrorAboutPlane(ByVal inPlane As sPlane)

        ''' <summary>
        ''' Move the object from the Global Origin to a line. The X-Axis of the object will simply align with the
        ''' X-Axis of the line, the Y and Z with similar vectors of the line. This is usually a preliminary step
        ''' in creating objects
        ''' </summary>
        ''' <param name="inRefLine">The line to align with</param>
        ''' <remarks></remarks>
        Sub AlignFromOriginToLine(ByVal inRefLine As sLine3D)

        ''' <summary>
        ''' Move the object from a reference line to the Global Origin
        ''' </summary>
        ''' <param name="inRefLine">The line to align from</param>
        ''' <remarks></remarks>
        Sub AlignFromLineToOrigin(ByVal inRefLine As sLine3D)

        ''' <summary>
        ''' Transform this vector
        ''' </summary>
        ''' <param name="inMat">Transformation Matrix</param>
        Sub Transform(ByVal inMat As sMatrix)

        ''' <summary>
        ''' Convert a two dimensional entity to this type
        ''' </summary>
        ''' <param name="inEnt"></param>
        ''' <remarks></remarks>
        Sub FromGraphicEntity2D(ByVal inEnt As Gr2D.iGraphicEntity2D)

        ''' <summary>
        ''' Update the Bounding rectangle given a set of bounds
        ''' </summary>
        ''' <param name="inBound">Bounds to be Updated</param>
        ''' <remarks></remarks>
        Sub UpdateBounds(ByRef inBound As sBounds3D)

        ''' <summary>
        ''' Assign an Integer Color to this item
        ''' </summary>
        ''' <param name="inClr"></param>
        ''' <remarks></remarks>
        Sub AssignColor(ByVal inClr As Integer)

        ''' <summary>
        ''' Clone this object
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function Clone() As iGeomEntity3D

#Region "Input/Output"
        ''' <summary>
        ''' Write this object to a simple XML format, suitable for interfaces with MathCAD or Excel
        ''' </summary>
        ''' <param name="inFile">File Object for writing</param>
        ''' <param name="inTabs"></param>
        ''' <remarks></remarks>
        Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)

        ''' <summary>
        ''' Initialize the item from an XML file
        ''' </summary>
        ''' <param name="inEndTag"></param>
        ''' <remarks></remarks>
        Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String)
#End Region

        ''' <summary>
        ''' Get the bounds of this object
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetBounds() As sBounds3D

        ''' <summary>
        ''' Determine if the object is at the given point
        ''' </summary>
        ''' <param name="inX"></param>
        ''' <param name="inY"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean

        ''' <summary>
        ''' This is separate from the ObjType property. EntityType returns the geometric kind as an
        ''' eGeomEntityTypes value, while ObjType holds an eZENLELIXObjectTypes value. The two can be
        ''' read independently.
        ''' </summary>
        Function EntityType() As eGeomEntityTypes

        ''' <summary>
        ''' This is the reverse of FromGraphicEntity2D. The chosen ViewPlanes value decides which
        ''' view the 2D entity is built for, so the same entity can give different results for
        ''' different planes.
        ''' </summary>
        Function ToGraphicEnt2D(ByVal inPlane As ZENLELIX.LorvoLix.Common.ViewPlanes) As Gr2D.iGraphicEntity2D
    End Interface

#End Region
End Namespace
