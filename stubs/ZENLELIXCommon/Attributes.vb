' Stand-in for the maker's common library ZENLELIX.ZENLELIXCommon: attributes, type converters and editors.

Imports System.ComponentModel
Imports System.Drawing.Design

''' <summary>Identifies a class by a fixed GUID string; nothing here reads it.</summary>
<AttributeUsage(AttributeTargets.All, AllowMultiple:=False, Inherited:=False)>
Public Class cClassIDAttribute
    Inherits Attribute

    Public Sub New(ByVal inClassID As String)
    End Sub
End Class

''' <summary>A description whose text goes through cI18N.GT with MyType's full name as context.</summary>
Public Class cDescriptionAttributeBase
    Inherits DescriptionAttribute

    Public Sub New(ByVal inDescription As String)
        MyBase.New(inDescription)
    End Sub

    ''' <summary>The class the text belongs to; derived attributes return their owner class.</summary>
    Protected Overridable ReadOnly Property MyType() As Type
        Get
            Return Me.GetType()
        End Get
    End Property

    Public Overrides ReadOnly Property Description() As String
        Get
            Return cI18N.GT(MyBase.DescriptionValue, MyType.FullName)
        End Get
    End Property
End Class

''' <summary>A category whose text goes through cI18N.GT with MyType's full name as context, without the order mark after a backslash ("Parameters\4" shows "Parameters").</summary>
Public Class cCategoryAttributeBase
    Inherits CategoryAttribute

    Public Sub New(ByVal inCategory As String)
        MyBase.New(inCategory)
    End Sub

    Protected Overridable ReadOnly Property MyType() As Type
        Get
            Return Me.GetType()
        End Get
    End Property

    Protected Overrides Function GetLocalizedString(ByVal value As String) As String
        Return cI18N.GT(value.Split("\"c)(0), MyType.FullName)
    End Function
End Class

''' <summary>A display name whose text goes through cI18N.GT with MyType's full name as context.</summary>
Public Class cDisplayNameAttributeBase
    Inherits DisplayNameAttribute

    Public Sub New(ByVal inDisplayName As String)
        MyBase.New(inDisplayName)
    End Sub

    Protected Overridable ReadOnly Property MyType() As Type
        Get
            Return Me.GetType()
        End Get
    End Property

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Return cI18N.GT(MyBase.DisplayNameValue, MyType.FullName)
        End Get
    End Property
End Class

''' <summary>Marks a property as a column of user tables: default field name, shown or not, repeated at
''' table breaks; nothing here reads them. Derived attributes name their owner class in MyType.</summary>
<AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False)>
Public Class cUserTableAttributeBase
    Inherits Attribute

    Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
    End Sub

    Protected Overridable ReadOnly Property MyType() As Type
        Get
            Return Me.GetType()
        End Get
    End Property
End Class

''' <summary>The text shown as the object type of a class, with an optional base type filter, sort order
''' and default flag; nothing here reads them. Derived attributes name their owner class in MyType.</summary>
<AttributeUsage(AttributeTargets.Class Or AttributeTargets.Struct, AllowMultiple:=False, Inherited:=False)>
Public Class cClassTypeTextAttributeBase
    Inherits Attribute

    Public Sub New(ByVal typeText As String, Optional ByVal baseType As Type = Nothing, Optional ByVal sortOrder As Integer = 0, Optional ByVal isDefaultType As Boolean = False)
    End Sub

    Protected Overridable ReadOnly Property MyType() As Type
        Get
            Return Me.GetType()
        End Get
    End Property
End Class

''' <summary>The unit type of a numeric property; cGlobalConverter and cCalculatorEditor convert by it.</summary>
<AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False)>
Public Class cUnitAttribute
    Inherits Attribute

    Private ReadOnly m_UnitType As cDisplayUnit.eType

    Public Sub New(ByVal inUnitType As cDisplayUnit.eType)
        m_UnitType = inUnitType
    End Sub

    Public ReadOnly Property UnitType() As cDisplayUnit.eType
        Get
            Return m_UnitType
        End Get
    End Property

    ''' <summary>The unit type of the property in context, or Unitless when it has no cUnit attribute.</summary>
    Friend Shared Function UnitTypeOf(ByVal context As ITypeDescriptorContext) As cDisplayUnit.eType
        If context Is Nothing OrElse context.PropertyDescriptor Is Nothing Then Return cDisplayUnit.eType.Unitless
        Dim a As cUnitAttribute = TryCast(context.PropertyDescriptor.Attributes(GetType(cUnitAttribute)), cUnitAttribute)
        If a Is Nothing Then Return cDisplayUnit.eType.Unitless
        Return a.UnitType
    End Function
End Class

''' <summary>
''' Shows an object's properties expanded, in the order given by SortOrder: the names listed come
''' first in that order, the rest follow alphabetically.
''' </summary>
Public Class cPropertyNameSorterBase
    Inherits ExpandableObjectConverter

    Private m_SortOrder As String() = New String() {}

    Public Property SortOrder() As String()
        Get
            Return m_SortOrder
        End Get
        Set(ByVal value As String())
            m_SortOrder = If(value, New String() {})
        End Set
    End Property

    Public Overrides Function GetPropertiesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, ByVal value As Object, ByVal attributes() As Attribute) As PropertyDescriptorCollection
        Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(value, attributes)
        Return props.Sort(m_SortOrder)
    End Function
End Class

''' <summary>
''' Shows a numeric property in the display units named by its cUnit attribute and converts typed
''' text (a number or simple expression) back to database units. Other values use their own converter.
''' </summary>
Public Class cGlobalConverter
    Inherits TypeConverter

    Private Shared Function IsNumeric(ByVal t As Type) As Boolean
        Return t Is GetType(Double) OrElse t Is GetType(Single) OrElse t Is GetType(Decimal) OrElse
               t Is GetType(Integer) OrElse t Is GetType(Long) OrElse t Is GetType(Short)
    End Function

    Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
        If sourceType Is GetType(String) Then Return True
        Return MyBase.CanConvertFrom(context, sourceType)
    End Function

    Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
        If destinationType Is GetType(String) Then Return True
        Return MyBase.CanConvertTo(context, destinationType)
    End Function

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
        If destinationType Is GetType(String) AndAlso value IsNot Nothing Then
            If IsNumeric(value.GetType()) Then
                Return cDisplayUnit.GetDisplayValue(Convert.ToDouble(value), cUnitAttribute.UnitTypeOf(context))
            End If
            Return TypeDescriptor.GetConverter(value.GetType()).ConvertTo(context, culture, value, destinationType)
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object) As Object
        Dim text As String = TryCast(value, String)
        If text Is Nothing Then Return MyBase.ConvertFrom(context, culture, value)
        Dim target As Type = GetType(Double)
        If context IsNot Nothing AndAlso context.PropertyDescriptor IsNot Nothing Then target = context.PropertyDescriptor.PropertyType
        If Not IsNumeric(target) Then Return TypeDescriptor.GetConverter(target).ConvertFrom(context, culture, value)
        Dim shown As Double
        If Not xMath.TryEvaluate(text, shown) Then Throw New FormatException("'" & text & "' is not a number.")
        Dim perUnit As Double = cDisplayUnit.GetValueInDisplayUnits(1.0, cUnitAttribute.UnitTypeOf(context))
        Dim dbValue As Double = If(perUnit = 0, shown, shown / perUnit)
        Return Convert.ChangeType(dbValue, target, Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Overrides Function GetPropertiesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return False
    End Function
End Class

''' <summary>Shows a Boolean as Yes/No and reads Yes/No (or True/False) back.</summary>
Public Class cYesNoTypeConverter
    Inherits BooleanConverter

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
        If destinationType Is GetType(String) AndAlso TypeOf value Is Boolean Then
            Return If(CBool(value), cI18N.GT("Yes", GetType(cYesNoTypeConverter).FullName), cI18N.GT("No", GetType(cYesNoTypeConverter).FullName))
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object) As Object
        Dim text As String = TryCast(value, String)
        If text IsNot Nothing Then
            Dim t As String = text.Trim()
            If String.Equals(t, cI18N.GT("Yes", GetType(cYesNoTypeConverter).FullName), StringComparison.CurrentCultureIgnoreCase) OrElse
               String.Equals(t, "Yes", StringComparison.OrdinalIgnoreCase) Then Return True
            If String.Equals(t, cI18N.GT("No", GetType(cYesNoTypeConverter).FullName), StringComparison.CurrentCultureIgnoreCase) OrElse
               String.Equals(t, "No", StringComparison.OrdinalIgnoreCase) Then Return False
        End If
        Return MyBase.ConvertFrom(context, culture, value)
    End Function
End Class

''' <summary>
''' A modal property editor that opens the application calculator on the value (in display units,
''' by the property's cUnit attribute) and returns the result in database units.
''' </summary>
Public Class cCalculatorEditor
    Inherits UITypeEditor

    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function

    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
        Dim unitType As cDisplayUnit.eType = cUnitAttribute.UnitTypeOf(context)
        Dim dbValue As Double = 0
        If value IsNot Nothing Then
            Try
                dbValue = Convert.ToDouble(value)
            Catch ex As Exception
                Return value
            End Try
        End If
        Dim shown As Double = cDisplayUnit.GetValueInDisplayUnits(dbValue, unitType)
        Dim settings As cCalculatorSettings = xApplication.Calculator.Settings
        settings.CalculatorInput = shown
        settings.CalculatorResult = shown.ToString("R", Globalization.CultureInfo.CurrentCulture)
        settings.CalculatorUnitType = unitType
        If Not xApplication.Calculator.ShowCalculator() Then Return value

        Dim result As Double
        If Not xMath.TryEvaluate(settings.CalculatorResult, result) Then Return value
        Dim perUnit As Double = cDisplayUnit.GetValueInDisplayUnits(1.0, unitType)
        Dim newDb As Double = If(perUnit = 0, result, result / perUnit)
        If value Is Nothing Then Return newDb
        Return Convert.ChangeType(newDb, value.GetType(), Globalization.CultureInfo.InvariantCulture)
    End Function
End Class
