' Holds the text formatting of a 2D drawing item (colour, font name, size, vertical and horizontal
' alignment, and bold, italic, underline, visible and all-caps flags) as a model object edited
' through a property grid. Every value lives in the single record m_Prop, and each public property
' reads or writes one of its fields directly, with no checks or conversion. The nested attribute
' classes tie categories, display names, descriptions and table and type texts to this class, and
' PropertyNameSorter sets the grid order. Copies go through Clone, the copy constructor and
' InitializeMeFrom, while persistence goes through WriteSelf and ReadSelf, which must agree on
' keys and order.
Option Compare Text
Option Explicit On
Option Strict On
Imports System.ComponentModel
Imports System.Drawing
Imports System.IO


Imports ZENLELIX.ZENLELIXCommon


Namespace Gr2D

  ''' <summary>
  ''' The class ID and type text registered here identify this type to the shared base object
  ''' machinery; the type text is listed under the cBaseObject filter with sort order 0 and marked
  ''' as a default type.
  ''' </summary>
  <cClassIDAttribute("c7de880f-1304-4dbc-a329-b9ba3de3eb79")>
  <cTextProperties.cClassTypeTextAttribute("Text Properties", GetType(Common.cBaseObject), 0, True)>
  <TypeConverter(GetType(cTextProperties.PropertyNameSorter))>
  Public Class cTextProperties
    Inherits Common.cBaseObject

    ''' <summary>
    ''' Written ahead of the data by WriteSelf and checked by ReadSelf; raising it requires a
    ''' matching branch in ReadSelf, or files of the new version are refused.
    ''' </summary>
    Private Const s_ClassVersion As Integer = 1
    Private Const CategoryParameters As String = "Parameters\4"

    Public Class PropertyNameSorter
      Inherits cPropertyNameSorterBase

      'Use default alphabetical.
      'Use SortOrder for an ordered list of property names. Use "*" to cause alphabetization. 

      Public Sub New()
        ' An empty SortOrder leaves the property grid to its default alphabetical order of
        ' property names.
        SortOrder = New String() {}
      End Sub
    End Class

#Region "Attribute Classes"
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

      ''' <summary>
      ''' Each nested attribute class overrides MyType with this class, so the shared base attribute
      ''' code is handed the owning type rather than guessing it.
      ''' </summary>
      Protected Overrides ReadOnly Property MyType As Type
        Get
          Return GetType(cTextProperties)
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
          Return GetType(cTextProperties)
        End Get
      End Property

      Public ReadOnly Property Description As String
        Get
          ' Translates the category text through cI18N, passing the full name of this class as the
          ' lookup context.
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
          Return GetType(cTextProperties)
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
          Return GetType(cTextProperties)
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
          Return GetType(cTextProperties)
        End Get
      End Property
    End Class

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Backing store for every property; the copy constructor, InitializeMeFrom, ReadSelf and
    ''' WriteSelf all work field by field on this record.
    ''' </summary>
    Private m_Prop As sTextProperties

    Public Sub New()
      Me.New(True)
    End Sub

    ''' <summary>
    ''' Passing False skips Initialize, leaving the fields at their type defaults until the caller
    ''' fills them, for example by reading from a stream.
    ''' </summary>
    Public Sub New(DoInitialize As Boolean)
      If DoInitialize Then Initialize()
    End Sub

    Public Sub New(value As cTextProperties)
      MyBase.New(False)
      ' Builds a full copy of value through InitializeMeFrom; a Nothing argument falls through to
      ' the defaults there instead of failing.
      InitializeMeFrom(value)
      SetContainers()
      CommonToUpdate()
    End Sub

    ''' <summary>
    ''' Text of the given colour, font and size.
    ''' </summary>
    Public Sub New(inColor As Color, inFontName As String, inSize As Double)
      Me.New(True)
      ' Replaces the record set up by Initialize, so colour, font name and size come from the
      ' arguments and every other field from the sTextProperties constructor.
      m_Prop = New sTextProperties(inColor, inFontName, inSize)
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
      ' A fresh or default object starts with this flag True; only a copy from another
      ' cTextProperties takes the source's value.
      m_InitializeModelDependentItems = True
      If inValue IsNot Nothing Then
        ' TryCast yields Nothing for a model object of any other type, so such input is treated
        ' like Nothing and gets the defaults below.
        Dim src = TryCast(inValue, cTextProperties)
        If src IsNot Nothing Then
          DoDefault = False
          m_InitializeModelDependentItems = src.m_InitializeModelDependentItems
          m_Prop.Color = src.m_Prop.Color
          m_Prop.FontName = src.m_Prop.FontName
          m_Prop.Size = src.m_Prop.Size
          m_Prop.VAlign = src.m_Prop.VAlign
          m_Prop.HAlign = src.m_Prop.HAlign
          m_Prop.Bold = src.m_Prop.Bold
          m_Prop.Italic = src.m_Prop.Italic
          m_Prop.Underline = src.m_Prop.Underline
          m_Prop.Visible = src.m_Prop.Visible
          m_Prop.AllCaps = src.m_Prop.AllCaps


        End If
      End If

      ' Defaults give an empty colour, an empty font name, size 0, the zero value of both
      ' alignment enums and all flags False, so a default text is not visible.
      If DoDefault Then
        m_Prop.Color = Nothing
        m_Prop.FontName = ""
        m_Prop.Size = 0
        m_Prop.VAlign = Nothing
        m_Prop.HAlign = Nothing
        m_Prop.Bold = False
        m_Prop.Italic = False
        m_Prop.Underline = False
        m_Prop.Visible = False
        m_Prop.AllCaps = False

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
    ''' Goes through the copy constructor, so the clone gets its own copies of all ten fields and
    ''' the source's model-dependent flag.
    ''' </summary>
    Public Overrides Function Clone() As cModelBase
      Return New cTextProperties(Me)
    End Function

#End Region

#Region "Properties"

    <[ReadOnly](False), Browsable(True)>
    <cCategory(CategoryParameters)>
    <cDisplayName("Color")>
    <cDescription("Color")>
    Public Property Color() As Color
      Get
        Return m_Prop.Color
      End Get
      Set(value As Color)
        m_Prop.Color = value
      End Set
    End Property

    ''' <summary>
    ''' Each ShouldSerialize method returning False tells the designer and property grid that the
    ''' value is never to be persisted by them or shown as changed; saving is left to WriteSelf.
    ''' </summary>
    Private Function ShouldSerializeColor() As Boolean
      Return False
    End Function

    <cCategory(CategoryParameters),
     cDisplayName("Font Name"),
     cDescription("Font Name"), cUnit(cDisplayUnit.eType.Percent),
     [ReadOnly](False),
     Browsable(True)>
    Public Property FontName() As String
      Get
        Return m_Prop.FontName
      End Get
      Set(value As String)
        m_Prop.FontName = value
      End Set
    End Property

    Private Function ShouldSerializeFontName() As Boolean
      Return False
    End Function


    <cCategory(CategoryParameters),
     cDisplayName("Size"),
     cDescription("Size"), cUnit(cDisplayUnit.eType.Length),
     [ReadOnly](False), Editor(GetType(Global.ZENLELIX.ZENLELIXCommon.cCalculatorEditor), GetType(Drawing.Design.UITypeEditor)),
     Browsable(True)>
    <TypeConverter(GetType(cGlobalConverter))>
    Public Property Size() As Double
      Get
        Return m_Prop.Size
      End Get
      Set(value As Double)
        m_Prop.Size = value
      End Set
    End Property

    Private Function ShouldSerializeSize() As Boolean
      Return False
    End Function


    <cCategory(CategoryParameters),
     cDisplayName("V Align"),
     cDescription("V Align"),
     [ReadOnly](False),
     Browsable(True)>
    Public Property VAlign() As Common.VerAlignTypes
      Get
        Return m_Prop.VAlign
      End Get
      Set(value As Common.VerAlignTypes)
        m_Prop.VAlign = value
      End Set
    End Property

    Private Function ShouldSerializeVAlign() As Boolean
      Return False
    End Function


    <cCategory(CategoryParameters),
     cDisplayName("H Align"),
     cDescription("H Align"),
     [ReadOnly](False),
     Browsable(True)>
    Public Property HAlign() As Common.HorAlignTypes
      Get
        Return m_Prop.HAlign
      End Get
      Set(value As Common.HorAlignTypes)
        m_Prop.HAlign = value
      End Set
    End Property

    Private Function ShouldSerializeHAlign() As Boolean
      Return False
    End Function

    <cCategory(CategoryParameters)>
    <cDisplayName("Bold")>
    <cDescription("Bold")>
    <cUnit(cDisplayUnit.eType.NoUnit)>
    <[ReadOnly](False), Browsable(True)>
    <TypeConverter(GetType(cYesNoTypeConverter))>
    Public Property Bold() As Boolean
      Get
        Return m_Prop.Bold
      End Get
      Set(value As Boolean)
        m_Prop.Bold = value
      End Set
    End Property

    Private Function ShouldSerializeBold() As Boolean
      Return False
    End Function

    <cCategory(CategoryParameters),
     cDisplayName("Italic"),
     cDescription("Italic"), cUnit(cDisplayUnit.eType.NoUnit),
     [ReadOnly](False), Browsable(True)>
    <System.ComponentModel.TypeConverter(GetType(cYesNoTypeConverter))>
    Public Property Italic() As Boolean
      Get
        Return m_Prop.Italic
      End Get
      Set(value As Boolean)
        m_Prop.Italic = value
      End Set
    End Property

    Private Function ShouldSerializeItalic() As Boolean
      Return False
    End Function

    <cCategory(CategoryParameters),
     cDisplayName("Underline"),
     cDescription("Underline"), cUnit(cDisplayUnit.eType.NoUnit),
     [ReadOnly](False), Browsable(True)>
    <System.ComponentModel.TypeConverter(GetType(cYesNoTypeConverter))>
    Public Property Underline() As Boolean
      Get
        Return m_Prop.Underline
      End Get
      Set(value As Boolean)
        m_Prop.Underline = value
      End Set
    End Property

    Private Function ShouldSerializeUnderline() As Boolean
      Return False
    End Function


    <cCategory(CategoryParameters),
     cDisplayName("Visible"),
     cDescription("Visible"), cUnit(cDisplayUnit.eType.NoUnit),
     [ReadOnly](False), Browsable(True)>
    <System.ComponentModel.TypeConverter(GetType(cYesNoTypeConverter))>
    Public Property Visible() As Boolean
      Get
        Return m_Prop.Visible
      End Get
      Set(value As Boolean)
        m_Prop.Visible = value
      End Set
    End Property

    Private Function ShouldSerializeVisible() As Boolean
      Return False
    End Function
    <cCategory(CategoryParameters),
     cDisplayName("All Caps"),
     cDescription("All Caps"), cUnit(cDisplayUnit.eType.NoUnit),
     [ReadOnly](False), Browsable(True)>
    <System.ComponentModel.TypeConverter(GetType(cYesNoTypeConverter))>
    Public Property AllCaps() As Boolean
      Get
        Return m_Prop.AllCaps
      End Get
      Set(value As Boolean)
        m_Prop.AllCaps = value
      End Set
    End Property

    Private Function ShouldSerializeAllCaps() As Boolean
      Return False
    End Function

#End Region

#Region "Read Write"
    Protected Overrides Sub ReadSelf(stream As IStreamRead)
      ' A missing stream is reported as a cException of type InValidParameters1 before anything is
      ' read.
      If stream Is Nothing Then Throw New cException(cException.eType.InValidParameters1)

      Try
        Dim I As IStreamRead = stream
        ' ReadStart and ReadEnd bracket this object's section, matching WriteStart and WriteEnd in
        ' WriteSelf.
        I.ReadStart()

        Dim fileVersion As Integer

        ' version number
        I.Read("s_ClassVersion", fileVersion)

        ' Only version 1 is accepted: a stored value of 0, a negative one or 2 all raise
        ' FileVersionError3.
        If fileVersion <= 0 OrElse fileVersion > s_ClassVersion Then Throw New cException(cException.eType.FileVersionError3)
        If fileVersion <= 1 Then
          ' The base data comes right after the version number and before the fields, the same
          ' order WriteSelf uses; swapping either side shifts every later key.
          MyBase.ReadSelf(stream)
          m_Prop.Color = Common.xApp.ToColor(stream, "m_Color")
          I.Read("m_FontName", m_Prop.FontName)
          I.Read("m_Size", m_Prop.Size)
          ' Alignments are stored by enum name; Enum.Parse ignores case, so "top" and "Top" both
          ' match, but an empty or unknown name throws.
          Dim cVAlign As String = ""
          I.Read("m_VAlign", cVAlign)
          m_Prop.VAlign = CType([Enum].Parse(GetType(Common.VerAlignTypes),
                                                          cVAlign, True), Common.VerAlignTypes)
          ' The same string buffer is reused for the horizontal alignment, which is parsed against
          ' HorAlignTypes instead.
          I.Read("m_HAlign", cVAlign)
          m_Prop.HAlign = CType([Enum].Parse(GetType(Common.HorAlignTypes),
                                                        cVAlign, True), Common.HorAlignTypes)
          I.Read("m_Bold", m_Prop.Bold)
          I.Read("m_Italic", m_Prop.Italic)
          I.Read("m_Underline", m_Prop.Underline)
          I.Read("m_Visible", m_Prop.Visible)
          I.Read("m_AllCaps", m_Prop.AllCaps)
        Else
          Throw New cException(cException.eType.FileVersionError3)
        End If
        I.ReadEnd()
        I = Nothing

      Catch ex As Exception
        ' Rethrows unchanged, so version errors and parse failures reach the caller with their
        ' original stack trace.
        Throw

      End Try


    End Sub


    Protected Overrides Sub WriteSelf(stream As IStreamWrite)
      ' Same Nothing check as ReadSelf, raising InValidParameters1.
      If stream Is Nothing Then Throw New cException(cException.eType.InValidParameters1)

      Dim I As IStreamWrite = stream
      ' The section is tagged with the full runtime type name, so a derived class writes its own
      ' type name here.
      I.WriteStart(Me.GetType.ToString)
      ' version number
      I.Write("s_ClassVersion", s_ClassVersion)
      ' Base data is written between the version number and the fields, matching the read order in
      ' ReadSelf.
      MyBase.WriteSelf(stream)
      ' Colours are written as their ARGB integer and read back by xApp.ToColor under the same
      ' key.
      I.Write("m_Color", m_Prop.Color.ToArgb)
      I.Write("m_FontName", m_Prop.FontName)
      I.Write("m_Size", m_Prop.Size)
      ' Enum values are written by name with ToString, which ReadSelf turns back through
      ' Enum.Parse.
      I.Write("m_VAlign", m_Prop.VAlign.ToString)
      I.Write("m_HAlign", m_Prop.HAlign.ToString)
      I.Write("m_Bold", m_Prop.Bold)
      I.Write("m_Italic", m_Prop.Italic)
      I.Write("m_Underline", m_Prop.Underline)
      I.Write("m_Visible", m_Prop.Visible)
      I.Write("m_AllCaps", m_Prop.AllCaps)
      ' Closes the section opened by WriteStart; the key list above must stay in step with
      ' ReadSelf, field for field.
      I.WriteEnd()
      I = Nothing
    End Sub

#End Region

  End Class

End Namespace
