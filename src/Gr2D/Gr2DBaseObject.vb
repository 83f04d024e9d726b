' Holds the settings for drawing a dimension line and defines base classes for reading and writing
' 2D graphic files. cDimensionLineProperties stores two arrow-head kinds plus a draw-properties
' object and a text-properties object. Copies go through the copy constructor and
' InitializeMeFrom, which call Clone on the two nested objects. Persistence goes through WriteSelf
' and ReadSelf, which must keep the same field order. Nested attribute classes pass
' cDimensionLineProperties as their type to shared base attribute logic. cGraphicFileReader and
' cGraphicFileWriter expose overridable members that return empty or default results, so
' subclasses supply the format-specific reading and writing.
Option Explicit On

Imports System.ComponentModel
Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.ZENLELIXCommon


Namespace Gr2D
    ''' <summary>
    ''' It is anticipated that the methods and their names will change significantly
    ''' as we define them form and implement them.
    ''' </summary>
    <TypeConverter(GetType(cDimensionLineProperties.PropertyNameSorter))>
    <cDimensionLineProperties.cClassTypeText("Dimension Line Properties", GetType(ZENLELIX.LorvoLix.Common.cBaseObject), 0, True)>
    <ZENLELIX.ZENLELIXCommon.cClassIDAttribute("e4b9e60a-347b-4254-9ade-c33f49e1eddb")> Public Class cDimensionLineProperties
        Inherits ZENLELIX.LorvoLix.Common.cBaseObject
        ''' <summary>
        ''' Both arrow kinds are written as enum member names by WriteSelf and parsed back
        ''' case-insensitively by ReadSelf.
        ''' </summary>
        Private m_Arrow1 As ZENLELIX.LorvoLix.Common.eArrowHeadTypes
        Private m_Arrow2 As ZENLELIX.LorvoLix.Common.eArrowHeadTypes
        ''' <summary>
        ''' The constructors, Clone and InitializeMeFrom store results of Clone here, but the
        ''' DrawProps and TextProps setters store the caller's reference as given.
        ''' </summary>
        Private m_DrawProps As cShapeDrawProperties
        Private m_TextProps As cTextProperties
        ''' <summary>
        ''' ReadSelf accepts only a stored version of 1, so a change to the stream layout needs a
        ''' new value here and a matching Case in ReadSelf.
        ''' </summary>
        Private Const s_ClassVersion As Integer = 1
        ''' <summary>
        ''' InitializeMeFrom takes this from the source object, or sets it True when there is
        ''' nothing to copy; it is not written to or read from the stream.
        ''' </summary>
        Private m_InitializeModelDependentItems As Boolean
        Private Const CategoryParameters As String = "Parameters\4"
        ''' <summary>
        ''' Delegates with DoInitialize True, so Initialize runs.
        ''' </summary>
        Public Sub New()
            Me.New(True)
        End Sub
        ''' <summary>
        ''' With no explicit MyBase.New call, the base parameterless constructor runs first; passing
        ''' False skips Initialize.
        ''' </summary>
        Public Sub New(ByVal DoInitialize As Boolean)
            If DoInitialize Then
                Initialize()
            End If
        End Sub
        ''' <summary>
        ''' Clone uses this constructor. The base is built with False, then InitializeMeFrom copies
        ''' the base state and this class's fields from value before the two hook methods run.
        ''' </summary>
        Public Sub New(ByVal value As cDimensionLineProperties)
            MyBase.New(False)
            InitializeMeFrom(value)
            SetContainers()
            CommonToUpdate()
        End Sub

        ''' <summary>
        ''' Links contained objects to this copy; the draw and text properties are cloned in InitializeMeFrom and need no link back.
        ''' </summary>
        Private Sub SetContainers()
        End Sub

        ''' <summary>
        ''' Updates state derived from the copied values; none is derived here.
        ''' </summary>
        Private Sub CommonToUpdate()
        End Sub
        ''' <summary>
        ''' Builds new draw and text objects from the colour, width, name and size values instead of
        ''' taking existing objects.
        ''' </summary>
        Public Sub New(ByVal inLineColor As System.Drawing.Color, ByVal inLineWidth As Double, ByVal inTextColor As System.Drawing.Color, ByVal inTextName As String, ByVal inTextSize As Double)
            m_DrawProps = New cShapeDrawProperties(inLineColor, inLineWidth)
            m_TextProps = New cTextProperties(inTextColor, inTextName, inTextSize)
        End Sub
        ''' <summary>
        ''' Stores the result of Clone on each argument, so neither argument may be Nothing.
        ''' </summary>
        Public Sub New(ByVal inDrawProps As cShapeDrawProperties, ByVal inTextProps As cTextProperties)
            m_DrawProps = inDrawProps.Clone
            m_TextProps = inTextProps.Clone
        End Sub
        ''' <summary>
        ''' Copies the base state first, then this class's fields when inValue is a
        ''' cDimensionLineProperties. When inValue is Nothing or another model type, the arrows
        ''' reset to the enum's zero value and new default draw and text objects are created.
        ''' </summary>
        Protected Overrides Sub InitializeMeFrom(ByVal inValue As ZENLELIXCommon.cModelBase)
            MyBase.InitializeMeFrom(inValue)
            ' This flag is cleared only when a matching source is found, so True here means
            ' nothing was copied and defaults are needed.
            Dim DoneCopying As Boolean = True
            m_InitializeModelDependentItems = True
            If inValue IsNot Nothing Then
                Dim V As cDimensionLineProperties
                V = TryCast(inValue, cDimensionLineProperties)
                If V IsNot Nothing Then
                    DoneCopying = False
                    m_InitializeModelDependentItems = V.m_InitializeModelDependentItems
                    m_Arrow1 = V.m_Arrow1
                    m_Arrow2 = V.m_Arrow2

                    ' Calls Clone on the source's nested objects, so the source must have
                    ' non-Nothing draw and text properties.
                    m_DrawProps = V.m_DrawProps.Clone
                    m_TextProps = V.m_TextProps.Clone
                End If
            End If
            If DoneCopying Then
                ' Assigning Nothing to an enum field gives it the zero value.
                m_Arrow1 = Nothing
                m_Arrow2 = Nothing
            End If
            If DoneCopying Then
                m_DrawProps = New cShapeDrawProperties()
                m_TextProps = New cTextProperties()
            End If
        End Sub
        Protected Overrides Sub InitializeModelDependentItems()
            MyBase.InitializeModelDependentItems()
        End Sub
        Public Overrides Sub CheckSelf()
            MyBase.CheckSelf()
        End Sub
        ''' <summary>
        ''' Builds the copy through the copy constructor and returns it typed as cModelBase; callers
        ''' cast it back to reach the dimension-line properties.
        ''' </summary>
        Public Overrides Function Clone() As ZENLELIXCommon.cModelBase
            Clone = New cDimensionLineProperties(Me)
        End Function


        <cDimensionLineProperties.cCategory(cDimensionLineProperties.CategoryParameters)>
        <cDimensionLineProperties.cDescription("Arrow1")>
        <BrowsableAttribute(True)>
        <cDimensionLineProperties.cDisplayName("Arrow1")>
        <ReadOnlyAttribute(False)>
        Public Property Arrow1() As ZENLELIX.LorvoLix.Common.eArrowHeadTypes
            Get
                Return m_Arrow1
            End Get
            Set
                m_Arrow1 = Value
            End Set
        End Property
        ''' <summary>
        ''' Returning False tells System.ComponentModel tooling, such as the property grid, that the
        ''' value is at its default, so designer serialization does not emit it. The other
        ''' ShouldSerialize functions below do the same, and the stream copy goes through WriteSelf
        ''' and ReadSelf.
        ''' </summary>
        Private Function ShouldSerializeArrow1() As Boolean
            Return False
        End Function
        <cDimensionLineProperties.cCategory(cDimensionLineProperties.CategoryParameters)>
        <cDimensionLineProperties.cDescription("Arrow2")>
        <ReadOnlyAttribute(False)>
        <BrowsableAttribute(True)>
        <cDimensionLineProperties.cDisplayName("Arrow2")>
        Public Property Arrow2() As ZENLELIX.LorvoLix.Common.eArrowHeadTypes
            Get
                Return m_Arrow2
            End Get
            Set
                m_Arrow2 = Value
            End Set
        End Property
        Private Function ShouldSerializeArrow2() As Boolean
            Return False
        End Function

        <ReadOnlyAttribute(False)>
        <BrowsableAttribute(True)>
        <cDimensionLineProperties.cCategory(cDimensionLineProperties.CategoryParameters)>
        <cDimensionLineProperties.cDisplayName("Draw Props")>
        <cDimensionLineProperties.cDescription("Draw Props")>
        Public Property DrawProps() As cShapeDrawProperties
            Get
                Return m_DrawProps
            End Get
            Set
                ' Stores the given reference as is; WriteSelf, ReadSelf and Clone all call members
                ' on it, so it must not be set to Nothing.
                m_DrawProps = Value
            End Set
        End Property
        Private Function ShouldSerializeDrawProps() As Boolean
            Return False
        End Function

        <cDimensionLineProperties.cCategory(cDimensionLineProperties.CategoryParameters)>
        <cDimensionLineProperties.cDescription("Text Props")>
        <BrowsableAttribute(True)>
        <cDimensionLineProperties.cDisplayName("Text Props")>
        <ReadOnlyAttribute(False)>
        Public Property TextProps() As cTextProperties
            Get
                Return m_TextProps
            End Get
            Set
                ' As with DrawProps, the reference is stored as is and must stay non-Nothing for
                ' writing, reading and cloning.
                m_TextProps = Value
            End Set
        End Property
        Private Function ShouldSerializeTextProps() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Reads fields in exactly the order WriteSelf writes them: version, base data, Arrow1
        ''' name, Arrow2 name, draw properties, then text properties.
        ''' </summary>
        Protected Overrides Sub ReadSelf(ByVal stream As ZENLELIXCommon.IStreamRead)
            If stream Is Nothing Then
                Throw New cException(ZENLELIXCommon.cException.eType.ReadNullError)
            End If
            Try
                With stream
                    Dim ClassVersion As Integer
                    .ReadStart()
                    ' The version is read before the base data, so an unsupported layout is
                    ' rejected before anything else is consumed.
                    .Read("s_ClassVersion", ClassVersion)
                    Dim vt As Integer = 0
                    ' vt becomes 1 for any stored version other than 1, for example 0 or 2; that
                    ' nonzero Integer converts to True and the read stops with
                    ' VersionNotSupported.
                    If (ClassVersion > 0 AndAlso ClassVersion <= 1) Then
                        vt = 0
                    Else
                        vt = 1
                    End If
                    If vt Then
                        Throw New cException(cException.eType.VersionNotSupported)
                    End If
                    Select Case ClassVersion
                        ' Only version 1 gets past the check above, so this is the only branch
                        ' reached.
                        Case Is <= 1
                            MyBase.ReadSelf(stream)
                            Dim s As String = ""

                            .Read("m_Arrow1", s)
                            ' Enum.Parse ignores case here, so a stored name that differs only in
                            ' case maps to the same member; a name matching no member makes
                            ' Enum.Parse throw.
                            m_Arrow1 = [Enum].Parse(GetType(ZENLELIX.LorvoLix.Common.eArrowHeadTypes), s, True)
                            .Read("m_Arrow2", s)
                            m_Arrow2 = [Enum].Parse(GetType(ZENLELIX.LorvoLix.Common.eArrowHeadTypes), s, True)

                            ' Reads into the existing objects, so m_DrawProps and m_TextProps must
                            ' already exist when ReadSelf is called.
                            m_DrawProps.Read(stream)
                            m_TextProps.Read(stream)

                        Case Else
                            Throw New cException(cException.eType.VersionNotSupported)
                    End Select
                    .ReadEnd()
                End With
            Catch ex As Exception
                Throw
            End Try
        End Sub
        ''' <summary>
        ''' Writes the type name as the start marker, then the version, base data, both arrow names
        ''' and the two nested objects; ReadSelf must change in step with any change here.
        ''' </summary>
        Protected Overrides Sub WriteSelf(ByVal stream As ZENLELIXCommon.IStreamWrite)
            If stream Is Nothing Then
                Throw New ZENLELIXCommon.cException(ZENLELIXCommon.cException.eType.WriteToNullError)
            End If
            With stream
                .WriteStart(Me.GetType.ToString)
                .Write("s_ClassVersion", s_ClassVersion)
                MyBase.WriteSelf(stream)
                .Write("m_Arrow1", m_Arrow1.ToString)
                .Write("m_Arrow2", m_Arrow2.ToString)
                m_DrawProps.Write(stream)
                m_TextProps.Write(stream)
                .WriteEnd()
            End With
        End Sub
        ''' <summary>
        ''' The empty SortOrder array gives cPropertyNameSorterBase no explicit property names to
        ''' order by.
        ''' </summary>
        Public Class PropertyNameSorter
            Inherits cPropertyNameSorterBase
            Sub New()
                SortOrder = New String() {}
            End Sub
        End Class
        ''' <summary>
        ''' Each nested attribute class overrides MyType to return cDimensionLineProperties, so the
        ''' shared base attribute receives this class as its type.
        ''' </summary>
        Public Class cDescriptionAttribute
            Inherits cDescriptionAttributeBase
            Public Sub New(ByVal Description As String)
                MyBase.New(Description)
            End Sub
            Protected Overrides ReadOnly Property MyType As Type
                Get
                    Return GetType(cDimensionLineProperties)
                End Get
            End Property
        End Class
        Public Class cCategoryAttribute
            Inherits cCategoryAttributeBase
            Public Sub New(ByVal CategoryData As String)
                MyBase.New(CategoryData)
            End Sub
            Protected Overrides ReadOnly Property MyType As Type
                Get
                    Return GetType(cDimensionLineProperties)
                End Get
            End Property
            ''' <summary>
            ''' Passes the category string and this class's full type name to cI18N.GT and returns
            ''' the result.
            ''' </summary>
            Public ReadOnly Property Description As String
                Get
                    Return ZENLELIX.ZENLELIXCommon.cI18N.GT(MyBase.Category, Me.MyType.FullName)
                End Get
            End Property
        End Class
        Public Class cDisplayNameAttribute
            Inherits cDisplayNameAttributeBase
            Public Sub New(ByVal DisplayText As String)
                MyBase.New(DisplayText)
            End Sub
            Protected Overrides ReadOnly Property MyType As Type
                Get
                    Return GetType(cDimensionLineProperties)
                End Get
            End Property
        End Class
        Public Class cUserTableAttribute
            Inherits cUserTableAttributeBase
            Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
                MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
            End Sub
            Protected Overrides ReadOnly Property MyType As System.Type
                Get
                    Return GetType(cDimensionLineProperties)
                End Get
            End Property
        End Class
        ''' <summary>
        ''' The class above applies this attribute with its type text, cBaseObject as the base type,
        ''' sort order 0 and isDefaultType True.
        ''' </summary>
        Public Class cClassTypeTextAttribute
            Inherits cClassTypeTextAttributeBase
            Sub New(ByVal typeText As String,
                     Optional ByVal baseType As System.Type = Nothing,
                     Optional ByVal sortOrder As Integer = 0,
                     Optional ByVal isDefaultType As Boolean = False)
                MyBase.New(typeText, baseType, sortOrder, isDefaultType)
            End Sub
            Protected Overrides ReadOnly Property MyType As Type
                Get
                    Return GetType(cDimensionLineProperties)
                End Get
            End Property
        End Class

    End Class
End Namespace

Namespace Gr2D
    ''' <summary>
    ''' The reader's overridable members return empty results unless a subclass overrides them;
    ''' myFileNo and myFileName are protected so subclasses can use them.
    ''' </summary>
    <ZENLELIX.ZENLELIXCommon.cClassIDAttribute("b2baf799-241d-4cc3-a78f-bbf7a126bf18")> Public Class cGraphicFileReader
        Inherits ZENLELIX.LorvoLix.Common.cBaseObject
        Protected myFileNo As Integer 'Path number
        Protected myFileName As String
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Having no body, this returns the default value of FunctionResponse.
        ''' </summary>
        Public Overridable Function ReadNativeModel(ByVal inFileName As String) As FunctionResponse
        End Function
        Public Overridable Function GetLayerNames() As String()
            ' myNames(0) declares one element, so the result has Length 1 and holds Nothing rather
            ' than being an empty array.
            Dim myNames(0) As String
            Return myNames
        End Function

        ''' <summary>
        ''' Returns Nothing unless overridden, so callers must check the result before using it.
        ''' </summary>
        Public Overridable Function GetView2D() As cGrView2D
            Return Nothing
        End Function
        Public Overridable Function GetEntityNames() As String()
            Dim myNames(0) As String
            Return myNames
        End Function

        Public Overridable Function GetViewOptionsFromLayers() As cViewOptions
            Return Nothing
        End Function
    End Class
End Namespace

Namespace Gr2D

    ''' <summary>
    ''' Each writer member has no statements of its own and returns its return type's default
    ''' (Nothing, False or 0), so a subclass must override every output it needs.
    ''' </summary>
    <ZENLELIX.ZENLELIXCommon.cClassIDAttribute("14127956-69d2-4f85-8cac-93f894075631")> Public Class cGraphicFileWriter

        Public Overridable Function Initialize() As FunctionResponse
        End Function

        Public Overridable Function FinalizeWrite() As FunctionResponse
            'We call this function to indicate that all data has been provided
        End Function


        ''' <summary>
        ''' The point, side and angle are passed ByRef, so an override may change the caller's
        ''' variables.
        ''' </summary>
        Public Overridable Function WriteArrowHead(ByVal inAr As sArrowHead, ByRef InPoint As sPoint2D, ByRef isLeftSide As Boolean,
                                        ByRef inAngle As Double, ByVal inFmt As sDrawProperties) As Boolean
            'Create an arrow and place data in file. 
            'Have a point and a direction.
            'Dimension Line should handle case where we have a symmetrical arrow (Arrow2 = nothing) 
            'The angle provided with isLeft tells use how to draw the arrow. The arrow head origin is 
            'its point. The arrow is long and narrow with the point fat. 
            'The idea is that we put the point on a surface and then push.
        End Function

        Public Overridable Function WriteArrowPointer(ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D, ByVal inPt3 As sPoint2D,
                                                      ByVal inArrow As sArrowHead, ByVal inFmt As sDrawProperties) As FunctionResponse

        End Function

        Public Overridable Function WritePoint2D(ByVal inObj As sPoint2D) As FunctionResponse

            'for model just make a pencil and just move the tip of the pencil to the location. Don't mark the surface.
            'Place it  in the file
        End Function

        Public Overridable Function WriteLine2D(ByVal inObj As cLine2D) As FunctionResponse

            'Essentially draw a line with a pencil
            'Place it  in the file
        End Function

        Public Overridable Function WritePolyline2D(ByVal inObj As cPolyLine2D) As FunctionResponse

        End Function

        Public Overridable Function WritePolygon2D(ByVal inObj As cPolygon2D) As FunctionResponse
            'Draw a polygon with a pencil
        End Function

        Public Overridable Function WriteTextBox2D(ByVal inObj As cTextBox) As FunctionResponse
            'Write the text and any rectangle that is associated with the cTextBox
            'So we specify in the Styles Section in the description that each TextBox has 
            'Text and a rectangle if requested. And that by default there is no rectangle.
        End Function
        Public Overridable Sub WriteDimLine2D(ByVal inObj As cDimLine2D)
            'We put the entire set of information so that if the parser cannot digest the 
            'information provided it can just move on.
        End Sub


        Public Overridable Function WriteRectangle(ByVal inFmt As sDrawProperties, ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double) As FunctionResponse


        End Function

        Public Overridable Function WriteArrow(ByVal inPt1 As sPoint2D, ByVal inPt2 As sPoint2D, ByVal inPt3 As sPoint2D, ByVal inArrow As sArrowHead) As FunctionResponse

        End Function


        Public Overridable Function ComputeTextScaleToFitRectangle(ByVal inText As String, ByVal inTProps As sTextProperties, ByVal inRect As cRectangle2D) As Double

        End Function

        Public Overridable Function WriteCircle2D(ByVal inPt As sPoint2D, ByVal inRadius As Double, ByVal inFmt As sDrawProperties) As FunctionResponse

        End Function
    End Class


End Namespace
