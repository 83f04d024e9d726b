Imports ZENLELIX.ZENLELIXCommon

Namespace Common
''' <summary>
''' Represents a base class from which most of the other objects can inherit.  Provides
''' default implementations to common operations.
''' </summary>
<cClassID("3fa5c1d2-f2c0-4f1e-826e-7f300c92b2c1")> _
Public Class cBaseObject
    Inherits cModelNamed

    Private m_BrowsableAttributesHaveBeenSetToFalseForPropertiesNotInProgram As Boolean = False

#Region "Constructors"
    ''' <summary>
    ''' Default (parameterless) constructor.
    ''' </summary>
    ''' <remarks>This method calls Initialize.</remarks>
    Public Sub New()
        ' Chains to the flag constructor so all construction paths share one base call.
        Me.New(True)
    End Sub

    ''' <summary>
    ''' Constructor that can skip the call to initialize.
    ''' </summary>
    ''' <param name="DoInitialize">Boolean.</param>
    Public Sub New(ByVal DoInitialize As Boolean)
        ' The base is built with False and this class then decides whether to initialize. With
        ' DoInitialize False, class name, IDName, Guid and the other fields stay Nothing.
        MyBase.New(False)
        If DoInitialize Then Me.Initialize()
    End Sub

    ''' <summary>
    ''' Copy constructor.
    ''' </summary>
    ''' <param name="value">Instance to copy from.</param>
    ''' <remarks>Calls the InitializeMeFrom virtual method.</remarks>
    Public Sub New(ByVal value As cBaseObject)
        MyBase.New(False)
        ' This is a virtual call from a constructor, so a derived override runs before the derived
        ' class's field initializers. Values it sets in fields that have initializers get
        ' overwritten afterwards.
        InitializeMeFrom(value)
    End Sub
#End Region

#Region "InitializeMeFrom"
    ''' <summary>
    ''' Virtual Method used to intialize the state of a cBaseObject.
    ''' </summary>
    ''' <param name="value">An instance of inherited class used to intialize the
    ''' base class state.</param>
    ''' <remarks>Note that when overriding this method the base method should always
    ''' be called first, so that the base state is initialized before the derived state.
    ''' If the passed argument value is nothing or not the correct type, the base
    ''' state is initialized with default values.</remarks>
    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        ' The base state is copied first, as derived overrides are expected to do.
        MyBase.InitializeMeFrom(value)
        Dim doInitialize As Boolean = True
        If Not (value Is Nothing) Then
            ' A non-cBaseObject argument is handled like Nothing and falls through to the
            ' defaults.
            Dim thatObject As cBaseObject = TryCast(value, cBaseObject)
            If Not (thatObject Is Nothing) Then
                doInitialize = False

                myClassName = thatObject.myClassName
                myClassCode = thatObject.myClassCode
                myCaption = thatObject.myCaption
                myDesc = thatObject.myDesc
                myXMLTag = thatObject.myXMLTag
                ' Tag is shared by reference. When the source has none, the existing Tag is kept.
                If thatObject.myTag IsNot Nothing Then
                    myTag = thatObject.myTag
                End If
                ' The tree node is cloned because a TreeNode can only belong to one tree at a
                ' time.
                If thatObject.myTreeNode IsNot Nothing Then
                    Me.myTreeNode = CType(thatObject.myTreeNode.Clone, System.Windows.Forms.TreeNode)
                End If
                Me.Alive = thatObject.Alive
                ' The copy keeps the source's IDName, so FindByIDName returns whichever of the two
                ' comes first.
                Me.IDName = thatObject.IDName
                Me.Name = thatObject.Name
                're-create a Guid to represent the copy
                Me.Guid = xApp.NewGUID
            End If
        End If
        ' Caption, Description and Tag are not reset here and keep their current values.
        If doInitialize Then
            myClassCode = "Base"
            myClassName = "BaseObject"
            Me.Alive = True
            Me.IDName = xApp.GenerateUniqueObjectID(Me)
            myXMLTag = "BaseObject"
            Me.Guid = xApp.NewGUID
        End If
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Browsable(False) hides these properties from a PropertyGrid.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property ClassName() As String
        Get
            Return myClassName
        End Get
        Set(ByVal value As String)
            myClassName = value
        End Set
    End Property
    Private myClassName As String

    <System.ComponentModel.Browsable(False)> _
    Public Property ClassCode() As String
        Get
            Return myClassCode
        End Get
        Set(ByVal value As String)
            myClassCode = value
        End Set
    End Property
    Private myClassCode As String

    <System.ComponentModel.Browsable(False)> _
    Public Property XMLTag() As String
        Get
            Return myXMLTag
        End Get
        Set(ByVal value As String)
            myXMLTag = value
        End Set
    End Property
    Private myXMLTag As String

    <System.ComponentModel.Browsable(False)> _
    Public Property Tag() As Object
        Get
            Return myTag
        End Get
        Set(ByVal value As Object)
            myTag = value
        End Set
    End Property
    Private myTag As Object

    <System.ComponentModel.Browsable(False)> _
    Public Property TreeNode() As System.Windows.Forms.TreeNode
        Get
            Return myTreeNode
        End Get
        Set(ByVal value As System.Windows.Forms.TreeNode)
            myTreeNode = value
        End Set
    End Property
    Private myTreeNode As System.Windows.Forms.TreeNode

    <System.ComponentModel.Browsable(False)> _
    Public Overridable Property IDName() As String
        Get
            Return MyBase.Name
        End Get
        Set(ByVal value As String)
            MyBase.Name = value
        End Set
    End Property
 
    <System.ComponentModel.Browsable(False)> _
    Public Overridable Property Caption() As String
        Get
            Return myCaption
        End Get
        Set(ByVal value As String)
            myCaption = value
        End Set
    End Property
    Private myCaption As String

    <System.ComponentModel.Browsable(False)> _
    Public Overridable Property Description() As String
        Get
            Return myDesc
        End Get
        Set(ByVal value As String)
            myDesc = value
        End Set
    End Property
    Private myDesc As String


#End Region

#Region "public Methods"

    ''' <summary>
    ''' Writes the oject data to the file with all members included.
    ''' </summary>
    ''' <param name="inFile">Selected XML File.</param>
    ''' <param name="inTabs">Integer.</param>
    ''' <remarks>Calling func must supply the current number of tabs so that the opening and
    ''' closing parts of the record line up correctly in the file.</remarks>
    Public Overridable Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)

    End Sub

    Public Overridable Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String)

    End Sub

    Public Overridable Sub UpdateTreeView(ByVal inNode As System.Windows.Forms.TreeNode)

    End Sub

    ''' <summary>
    ''' Method used to create temp treenode for context menu
    ''' </summary>
    ''' <param name="inNode"></param>
    Public Overridable Sub UpdateTreeNodeTemp(ByVal inNode As System.Windows.Forms.TreeNode)

    End Sub

    Public Overridable Function GetParametersInTextData() As sParameterInTextSet
        ' The default returns Nothing, so callers must handle a missing parameter set.
        Return Nothing
    End Function
    Public Overridable Sub UpdateFromParametersInTextData(ByVal inData As sParameterInTextSet)

    End Sub

#End Region

#Region "Protected functions"


    ''' <summary>
    ''' Converts an Enum value to a String.
    ''' </summary>
    ''' <param name="inVal">Any Enum.</param>
    ''' <returns>A String</returns>
    Protected Overridable Function FVL(ByVal inVal As System.Enum) As String
        Return inVal.ToString
    End Function

    ''' <summary>
    ''' Overloaded method that performs data formatting.
    ''' </summary>
    ''' <param name="inVal">The value to format.</param>
    ''' <param name="inType">The enum by which to type the data.</param>
    ''' <returns>A String.</returns>
    ''' <remarks><paramref name="inVal">inVal</paramref>
    ''' is converted to the units based on <paramref name="inType">inType</paramref> 
    ''' and formatted according to Option Decimal Places settings.  Abreviated util
    ''' call that includes the unit label in the formatted result.  
    ''' </remarks>
    Protected Overridable Function FVL(ByVal inVal As Double, ByVal inType As eDataTypes) As String
        Return xApp.FormatValue(inVal, inType, True)
    End Function

    ''' <summary>
    ''' Overloaded method that performs data formatting.
    ''' </summary>
    ''' <param name="inVal">The value to format.</param>
    ''' <param name="inType">The enum by which to type the data.</param>
    ''' <returns>A String.</returns>
    ''' <remarks><paramref name="inVal">inVal</paramref>
    ''' is converted to the units based on <paramref name="inType">inType</paramref> 
    ''' and formatted according to Option Decimal Places settings.  Abreviated util
    ''' call that excludes the unit label in the formatted result.</remarks>
    Protected Overridable Function FV(ByVal inVal As Double, ByVal inType As eDataTypes) As String
        Return xApp.FormatValue(inVal, inType)
    End Function

    ''' <summary>
    ''' Overloaded method that performs data formatting.
    ''' </summary>
    ''' <param name="inVal">The value to format.</param>
    ''' <returns>A String.</returns>
    ''' <remarks><paramref name="inVal">inVal</paramref>
    ''' is converted to Yes or No.  
    ''' </remarks>
    Protected Overridable Function FV(ByVal inVal As Boolean) As String
        If inVal Then
            ' Fixed English "Yes"/"No", independent of units or culture.
            Return "Yes"
        Else
            Return "No"
        End If
    End Function

    ''' <summary>
    ''' Converts an Enum value to a String.
    ''' </summary>
    ''' <param name="inVal">Any Enum.</param>
    ''' <returns>A String.</returns>
    Protected Overridable Function FV(ByVal inVal As System.Enum) As String
        ' Enum.ToString gives the member name, or the number for a value with no defined member.
        Return inVal.ToString
    End Function

    ''' <summary>
    ''' Overloaded method that returns the label identifier of a data type.
    ''' </summary>
    ''' <param name="inType">The data type to get the unit label of </param>
    ''' <returns>A String.</returns>
    ''' <remarks>Calls xApp.UnitLabel.</remarks>
    Protected Overridable Function UL(ByVal inType As eDataTypes) As String
        Return xApp.UnitLabel(inType)
    End Function

    ''' <summary>
    ''' Returns a cBaseObject
    ''' </summary>
    ''' <returns>If used by derived types, will return a derived type instance 
    ''' equal to the current passed value.</returns>
    ''' <remarks>If an implementation is not provided by these types, then this
    ''' type is instantiated and returned.</remarks>
    Public Overrides Function Clone() As cModelBase
        ' Derived classes that do not override Clone get a plain cBaseObject with only the base
        ' state copied.
        Return New cBaseObject(Me)
    End Function

#End Region

End Class
End Namespace
