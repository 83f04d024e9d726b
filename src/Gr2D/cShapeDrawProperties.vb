Option Compare Text
Option Explicit On
Option Strict On
Imports System.ComponentModel
Imports System.Drawing
Imports System.IO


Imports ZENLELIX.ZENLELIXCommon


Namespace Gr2D
  ''' <summary>
  ''' Drawing settings for a 2D shape: line color, width and dash style, fill color, transparency,
  ''' and the filled and outlined flags. They are edited in a property grid and saved through
  ''' WriteSelf and ReadSelf.
  ''' </summary>
  <cClassIDAttribute("1d859f3c-d993-422b-bab0-473c11d90774")>
  <cShapeDrawProperties.cClassTypeTextAttribute("Shape Draw Properties", GetType(Common.cBaseObject), 0, True)>
  <TypeConverter(GetType(cShapeDrawProperties.PropertyNameSorter))>
  Public Class cShapeDrawProperties
    Inherits Common.cBaseObject

    ''' <summary>
    ''' Written into every saved record and checked on load. Files with a higher number are
    ''' rejected, so raise it only together with a new read branch in ReadSelf.
    ''' </summary>
    Private Const s_ClassVersion As Integer = 1
    ''' <summary>
    ''' Shared by every property below so they all appear under one grid category.
    ''' </summary>
    Private Const CategoryParameters As String = "Parameters\4"

    Public Class PropertyNameSorter
      Inherits cPropertyNameSorterBase

      'Use default alphabetical.
      'Use SortOrder for an ordered list of property names. Use "*" to cause alphabetization. 

      Public Sub New()
        SortOrder = New String() {}
      End Sub
    End Class

#Region "Attribute Classes"
    ''' <summary>
    ''' Each attribute class below overrides MyType with this class, so the base resolves texts and
    ''' settings for cShapeDrawProperties and not for another type built on the same base.
    ''' </summary>
    Public Class cDescriptionAttribute
      Inherits cDescriptionAttributeBase

      ''' <summary>
      ''' Create a description for this property.
      ''' </summary>
      ''' <param name="Description"></param>
      ''' <remarks></remarks>
      Public Sub New(Description As String)
        MyBase.New(Description)
      End Sub

      Protected Overrides ReadOnly Property MyType As Type
        Get
          Return GetType(cShapeDrawProperties)
        End Get
      End Property
    End Class

    Public Class cCategoryAttribute
      Inherits cCategoryAttributeBase

      Public Sub New(CategoryData As String)
        MyBase.New(CategoryData)
      End Sub

      Protected Overrides ReadOnly Property MyType As Type
        Get
          Return GetType(cShapeDrawProperties)
        End Get
      End Property

      Public ReadOnly Property Description As String
        Get
          ' The category text is translated through cI18N, using the full type name as context,
          ' e.g. "ZENLELIX.LorvoLix.Gr2D.cShapeDrawProperties".
          Return cI18N.GT(Category, MyType.FullName)
        End Get
      End Property
    End Class

    Public Class cDisplayNameAttribute
      Inherits cDisplayNameAttributeBase

      ''' <summary>
      ''' Create a name for display for this property. (using text tables)
      ''' </summary>
      ''' <param name="DisplayText"></param>
      ''' <remarks></remarks>
      Public Sub New(DisplayText As String)
        MyBase.New(DisplayText)
      End Sub

      Protected Overrides ReadOnly Property MyType As Type
        Get
          Return GetType(cShapeDrawProperties)
        End Get
      End Property
    End Class

    Public Class cUserTableAttribute
      Inherits cUserTableAttributeBase

      ''' <summary>
      ''' Table Definition type for defining development user table fields.
      ''' </summary>
      ''' <param name="DefaultUserFieldName">Default name of field to appear in user table. If null is returned from this function, and other tables that use this data type will use this default name.</param>
      ''' <param name="ShowField">Define if field shoudl show by default in user defined tables</param>
      ''' <remarks></remarks>
      Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
        MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
      End Sub

      Protected Overrides ReadOnly Property MyType As Type
        Get
          Return GetType(cShapeDrawProperties)
        End Get
      End Property
    End Class

    Public Class cClassTypeTextAttribute
      Inherits cClassTypeTextAttributeBase


      ''' <param name="typeText">Text to be displayed as an Object Type for the selected object</param>
      ''' <param name="baseType">Base type used to filter objects of selected type. Use Nothing to omit.</param>
      ''' <param name="sortOrder">Sort order of the text for this class. Note: Duplicate numbers will cause
      '''     the entries to be sorted alphabetically within the numbers.</param>
      ''' <remarks></remarks>
      Public Sub New(typeText As String, Optional baseType As Type = Nothing, Optional sortOrder As Integer = 0, Optional isDefaultType As Boolean = False)
        MyBase.New(typeText, baseType, sortOrder, isDefaultType)
      End Sub

      Protected Overrides ReadOnly Property MyType As Type
        Get
          Return GetType(cShapeDrawProperties)
        End Get
      End Property
    End Class

#End Region

#Region "Constructors"
    Private m_Prop As sDrawProperties

    Public Sub New()
      Me.New(True)
    End Sub

    ''' <summary>
    ''' The base is always built with False, and this class decides itself whether Initialize runs.
    ''' With False, every field keeps its zero value (Color.Empty, width 0, DashStyle.Solid) until
    ''' set.
    ''' </summary>
    Public Sub New(DoInitialize As Boolean)
      MyBase.New(False)
      If DoInitialize Then Initialize()
    End Sub

    ''' <summary>
    ''' Copy constructor used by Clone. The fields are copied before SetContainers and
    ''' CommonToUpdate run, so those steps see the copied state.
    ''' </summary>
    Public Sub New(value As cShapeDrawProperties)
      MyBase.New(False)
      InitializeMeFrom(value)
      SetContainers()
      CommonToUpdate()
    End Sub

    ''' <summary>
    ''' Solid, outlined lines of the given colour and width.
    ''' </summary>
    Public Sub New(inLineColor As Color, inLineWidth As Double)
      Me.New(True)
      m_Prop = New sDrawProperties(inLineColor, inLineWidth)
    End Sub

    ''' <summary>
    ''' Links contained objects to this copy; the properties are held by value, so there is none to link.
    ''' </summary>
    Private Sub SetContainers()
    End Sub

    ''' <summary>
    ''' Updates state derived from the copied values; none is derived here.
    ''' </summary>
    Private Sub CommonToUpdate()
    End Sub


#End Region

#Region "Initialize"
    Private m_InitializeModelDependentItems As Boolean

    Protected Overrides Sub InitializeMeFrom(inValue As cModelBase)
      MyBase.InitializeMeFrom(inValue)
      Dim DoDefault As Boolean = True
      ' True unless a cShapeDrawProperties source passes on its own flag.
      m_InitializeModelDependentItems = True
      If inValue IsNot Nothing Then
        ' A source of any other type falls through to the defaults below, just as Nothing does.
        Dim src = TryCast(inValue, cShapeDrawProperties)
        If src IsNot Nothing Then
          DoDefault = False
          m_InitializeModelDependentItems = src.m_InitializeModelDependentItems
          m_Prop.LineColor = src.m_Prop.LineColor
          m_Prop.LineWidth = src.m_Prop.LineWidth
          m_Prop.LineStyle = src.m_Prop.LineStyle
          m_Prop.FillColor1 = src.m_Prop.FillColor1
          m_Prop.Transparancy = src.m_Prop.Transparancy
          m_Prop.Filled = src.m_Prop.Filled
          m_Prop.Outlined = src.m_Prop.Outlined

        End If
      End If

      If DoDefault Then
        ' Nothing gives Color.Empty, which WriteSelf stores as ARGB 0. Nothing for LineStyle gives
        ' DashStyle.Solid, value 0.
        m_Prop.LineColor = Nothing
        m_Prop.LineWidth = 0
        m_Prop.LineStyle = Nothing
        m_Prop.FillColor1 = Nothing
        m_Prop.Transparancy = 0
        m_Prop.Filled = False
        m_Prop.Outlined = False


      End If
    End Sub


#Region "InitializeModelDependentItems"
    ''' <summary>
    ''' Initialize the class items from the parent original model. This is called when the model is available.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub InitializeModelDependentItems()
      MyBase.InitializeModelDependentItems()

    End Sub
#End Region


#End Region

#Region "Clone, Check and Update"
    Public Overrides Sub CheckSelf()
      MyBase.CheckSelf()

    End Sub

    ''' <summary>
    ''' The copy holds only what InitializeMeFrom copies, plus what the base copies there.
    ''' </summary>
    Public Overrides Function Clone() As cModelBase
      Return New cShapeDrawProperties(Me)
    End Function

#End Region

#Region "Properties"

    <cCategory(CategoryParameters),
     cDisplayName("Line Color"),
     cDescription("Line Color"),
     [ReadOnly](False),
     Browsable(True)>
    Public Property LineColor() As Color
      Get
        Return m_Prop.LineColor
      End Get
      Set(value As Color)
        m_Prop.LineColor = value
      End Set
    End Property

    ''' <summary>
    ''' Returning False keeps the grid from showing this value in bold as changed and keeps
    ''' designers from serializing it. File storage goes through WriteSelf. The same holds for each
    ''' ShouldSerialize function below.
    ''' </summary>
    Private Function ShouldSerializeLineColor() As Boolean
      Return False
    End Function

    ''' <summary>
    ''' Shown with a length unit and edited with the calculator editor, but m_LineWidth is written
    ''' as the Double held here.
    ''' </summary>
    <cCategory(CategoryParameters),
     cDisplayName("Line Width"),
     cDescription("Line Width"), cUnit(cDisplayUnit.eType.Length),
     [ReadOnly](False), Editor(GetType(Global.ZENLELIX.ZENLELIXCommon.cCalculatorEditor), GetType(Drawing.Design.UITypeEditor)),
     Browsable(True)>
    <TypeConverter(GetType(cGlobalConverter))>
    Public Property LineWidth() As Double
      Get
        Return m_Prop.LineWidth
      End Get
      Set(value As Double)
        m_Prop.LineWidth = value
      End Set
    End Property

    Private Function ShouldSerializeLineWidth() As Boolean
      Return False
    End Function

    <cCategory(CategoryParameters),
     cDisplayName("Line Style"),
     cDescription("Line Style"),
     [ReadOnly](False),
     Browsable(True)>
    Public Property LineStyle() As Drawing2D.DashStyle
      Get
        Return m_Prop.LineStyle
      End Get
      Set(value As Drawing2D.DashStyle)
        m_Prop.LineStyle = value
      End Set
    End Property

    Private Function ShouldSerializeLineStyle() As Boolean
      Return False
    End Function

    <cCategory(CategoryParameters),
     cDisplayName("Fill Color"),
     cDescription("Fill Color"), [ReadOnly](False), Browsable(True)>
    Public Property FillColor() As Color
      Get
        Return m_Prop.FillColor1
      End Get
      Set(value As Color)
        m_Prop.FillColor1 = value
      End Set
    End Property

    Private Function ShouldSerializeFillColor() As Boolean
      Return False
    End Function

    ''' <summary>
    ''' Transparency
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <cCategory(CategoryParameters),
     cDisplayName("Transparancy"),
     cDescription("Transparancy"), cUnit(cDisplayUnit.eType.Percent),
     [ReadOnly](False), Browsable(True)>
    Public Property Transparancy() As Integer
      Get
        Return m_Prop.Transparancy
      End Get
      Set(value As Integer)
        m_Prop.Transparancy = value
      End Set
    End Property


    Private Function ShouldSerializeTransparancy() As Boolean
      Return False
    End Function

    <cCategory(CategoryParameters),
     cDisplayName("Filled"),
     cDescription("Filled"), cUnit(cDisplayUnit.eType.NoUnit),
     [ReadOnly](False), Browsable(True)>
    <System.ComponentModel.TypeConverter(GetType(cYesNoTypeConverter))>
    Public Property Filled() As Boolean
      Get
        Return m_Prop.Filled
      End Get
      Set(value As Boolean)
        m_Prop.Filled = value
      End Set
    End Property

    Private Function ShouldSerializeFilled() As Boolean
      Return False
    End Function


    <cCategory(CategoryParameters),
     cDisplayName("Outlined"),
     cDescription("Outlined"), cUnit(cDisplayUnit.eType.NoUnit),
     [ReadOnly](False), Browsable(True)>
    <System.ComponentModel.TypeConverter(GetType(cYesNoTypeConverter))>
    Public Property Outlined() As Boolean
      Get
        Return m_Prop.Outlined
      End Get
      Set(value As Boolean)
        m_Prop.Outlined = value
      End Set
    End Property

    Private Function ShouldSerializeOutlined() As Boolean
      Return False
    End Function

#End Region

#Region "Read Write"
    Protected Overrides Sub ReadSelf(stream As IStreamRead)
      If stream Is Nothing Then Throw New cException(cException.eType.InValidParameters1)

      Try
        Dim I As IStreamRead = stream
        I.ReadStart()

        Dim fileVersion As Integer

        ' version number
        I.Read("s_ClassVersion", fileVersion)

        ' Rejects 0 and negative numbers as well as versions newer than this class can read.
        If fileVersion <= 0 OrElse fileVersion > s_ClassVersion Then Throw New cException(cException.eType.FileVersionError3)
        ' Version 1 layout. Fields must be read in the same order and under the same names that
        ' WriteSelf uses.
        If fileVersion <= 1 Then
          ' The base data sits after the version number and before this class's own fields, as
          ' WriteSelf writes it.
          MyBase.ReadSelf(stream)
          m_Prop.LineColor = Common.xApp.ToColor(stream, "m_LineColor")
          I.Read("m_LineWidth", m_Prop.LineWidth)
          Dim cLineStyle As String = ""
          I.Read("m_LineStyle", cLineStyle)
          ' The dash style is stored by name, not by number, and parsed ignoring case, so "dash"
          ' and "Dash" both load as DashStyle.Dash.
          m_Prop.LineStyle = CType([Enum].Parse(GetType(Drawing2D.DashStyle),
                                                          cLineStyle, True), Drawing2D.DashStyle)

          m_Prop.FillColor1 = Common.xApp.ToColor(stream, "m_FillColor")
          I.Read("m_Transparancy", m_Prop.Transparancy)
          I.Read("m_Filled", m_Prop.Filled)
          I.Read("m_Outlined", m_Prop.Outlined)

        Else
          Throw New cException(cException.eType.FileVersionError3)
        End If
        I.ReadEnd()
        I = Nothing

      Catch ex As Exception
        Throw
      End Try


    End Sub


    Protected Overrides Sub WriteSelf(stream As IStreamWrite)
      If stream Is Nothing Then Throw New cException(cException.eType.InValidParameters1)

      Dim I As IStreamWrite = stream
      ' The start marker carries the runtime type name, so a subclass writes its own type name
      ' here.
      I.WriteStart(Me.GetType.ToString)
      ' version number
      I.Write("s_ClassVersion", s_ClassVersion)
      ' Order is version, then base data, then own fields. ReadSelf depends on this exact order.
      MyBase.WriteSelf(stream)
      ' Colors are written as their 32-bit ARGB integer; for example, opaque red becomes
      ' &HFFFF0000.
      I.Write("m_LineColor", m_Prop.LineColor.ToArgb)
      I.Write("m_LineWidth", m_Prop.LineWidth)
      I.Write("m_LineStyle", m_Prop.LineStyle.ToString)
      I.Write("m_FillColor", m_Prop.FillColor1.ToArgb)
      I.Write("m_Transparancy", m_Prop.Transparancy)
      I.Write("m_Filled", m_Prop.Filled)
      I.Write("m_Outlined", m_Prop.Outlined)


      I.WriteEnd()
      I = Nothing
    End Sub

#End Region

  End Class

End Namespace
