Imports ZENLELIX.LorvoLix.Common
Imports System
Namespace Gr3D
#Region "3D Base Geometric Items"

    ''' <summary>
    ''' Because this is a Structure, assigning it copies its fields. It also carries IDName and
    ''' Location, which iGeomEntity3D has no property for.
    ''' </summary>
    Public Structure sBaseEnt3D
        ''' <summary>
        ''' The Human-Readable Identifier of the entity.
        ''' </summary>
        Public IDName As String

        ''' <summary>
        ''' A caption that does not have to be unique
        ''' </summary>
        Public Caption As String

        ''' <summary>
        ''' The Character Identifier of the entity.
        ''' </summary>
        Public DisplayTag As String

        ''' <summary>
        ''' The ID string of the parent of this entity
        ''' </summary>
        Public ParentID As String

        ''' <summary>
        ''' String indicating the type of the parent object
        ''' </summary>
        Public ParentType As String

        ''' <summary>
        ''' Type of object
        ''' </summary>
        Public ObjType As eZENLELIXObjectTypes

        ''' <summary>
        ''' Reporting Location
        ''' </summary>
        Public Location As String

        ''' <summary>
        ''' Indicates whether the entity is alive.
        ''' </summary>
        Public IsAlive As Boolean

        ''' <summary>
        ''' Miscellaneous Tag
        ''' </summary>
        Public Tag As String

        Public Params As sParameterInTextSet
    End Structure

    ''' <summary>
    ''' In the standard cubic Hermite form, the curve runs from P1 to P2, leaving along tangent T1
    ''' and arriving along T2. For example, at t = 0.5 the point is (P1+P2)/2 + (T1-T2)/8.
    ''' </summary>
    Public Structure sHermiteCurve
        Public P1 As sPoint3D

        Public P2 As sPoint3D

        Public T1 As sVector3

        Public T2 As sVector3

        Public Params As sParameterInTextSet
    End Structure
#End Region
End Namespace
