' Wraps an equation box in a graphic entity so it can be drawn, moved, rotated, scaled, selected
' by rectangle and saved with the rest of the drawing. Nearly every property and operation
' forwards to the single cEquationBox held in myEqnBox. That box owns the text, reference point,
' angle, script settings and text properties, so it must exist before most members are used. The
' base class keeps its own copy of text properties, which the Text setter copies into each
' replacement box and the Font setter refreshes. The nested attribute classes bind the property
' grid's category, display name and description attributes to this type.
Imports System.ComponentModel
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D

    <cClassID("cb2acba2-6ae1-4d28-8a0a-79e6aa07fb44")>
    <System.ComponentModel.TypeConverter(GetType(cGrEntEquationInRect.PropertyNameSorter))>
    Public Class cGrEntEquationInRect
        Inherits cGraphicEntity
        Private myShowRect As Boolean
        ''' <summary>
        ''' Holds the text, location, angle and script layout for this entity. The parameterless
        ''' constructor leaves it Nothing, and members such as NumberofLines, Location and Draw2D
        ''' use it without a check. A box must therefore be supplied through the other constructor,
        ''' TextBox or Text first.
        ''' </summary>
        Private myEqnBox As cEquationBox
        Private myShowTB As Boolean = True
        Private myRotatble As Boolean = True
        ''' <summary>
        ''' Fallback location, read only by the Text setter when no equation box exists yet.
        ''' </summary>
        Private myPoint As sPoint2D
        Private myView As cGraphicViewerGDI
        Private myPG As cPolygon2D

        Public Event TextChanged(ByVal Source As cGraphicEntity, ByVal outText As String)
        Public Sub New()
            MyBase.New()
            Initialize()
        End Sub

        ''' <summary>
        ''' Initialize runs first and installs default text properties on the base, which are then
        ''' replaced by the supplied box's. This order decides which properties the Text setter
        ''' later copies.
        ''' </summary>
        Public Sub New(ByVal inTxt As cEquationBox)
            MyBase.new()
            Initialize()
            myEqnBox = inTxt
            MyBase.TextProperties = myEqnBox.TextProperties
        End Sub
        Sub Initialize()
            Me.ClassCode = "TextInRectangle"
            Me.ClassName = "GrEntTextInRect"
            ' Each new instance, including those made by Clone, gets its own generated ID here.
            Me.IDName = xApp.GenerateUniqueObjectID(Me)
            Me.XMLTag = "TextInRectangle"

            Dim oDP As New sDrawProperties(Color.DarkGray, 2)
            MyBase.DrawProperties = oDP

            Dim oTP As New sTextProperties(Color.Black, "Times New Roman", 12, 0, VerAlignTypes.Mid, HorAlignTypes.Left, False, True)
            MyBase.TextProperties = oTP
            ' Overridden below as empty, so this entity gets no sizing handles.
            InitializeSizingHandles()

        End Sub
        Public Overrides Function Clone() As cModelBase
            ' Starts from a fully initialized default instance and lets xApp.CloneObject copy this
            ' object's state onto it.
            Dim NewItem As cBaseObject = New cGrEntEquationInRect
            Dim LocalMe As cBaseObject = Me
            xApp.CloneObject(LocalMe, NewItem)
            Return NewItem
        End Function
        <System.ComponentModel.Browsable(True)>
        Public ReadOnly Property NumberofLines As Integer
            Get
                Return myEqnBox.NumberofLines
            End Get
        End Property
        <System.ComponentModel.Browsable(False)>
        Public ReadOnly Property MathXML As String
            Get
                Return myEqnBox.MathXML
            End Get
        End Property
        <System.ComponentModel.Browsable(False)>
        Public Property TextBox As cEquationBox
            Get
                Return myEqnBox
            End Get
            Set(value As cEquationBox)
                myEqnBox = value
            End Set
        End Property
        <System.ComponentModel.Browsable(False)>
        Public Overrides Property ProjectedBounds() As sBounds2D
            Get
                ' Bounds are rebuilt from the equation box's reference point alone on every read,
                ' and the result is stored on the base before being returned.
                Dim myBDs As New sBounds2D(0.0)
                myEqnBox.RefPoint.UpdateBounds(myBDs)
                MyBase.ProjectedBounds = myBDs
                Return myBDs
            End Get
            Set(value As sBounds2D)
                MyBase.ProjectedBounds = value
            End Set
        End Property
        <System.ComponentModel.Browsable(False)>
        Public Overrides Property TextProperties() As sTextProperties
            Get
                Return myEqnBox.TextProps
            End Get
            Set(value As sTextProperties)
                ' Writes only to the box, not to MyBase.TextProperties. A later Text assignment
                ' copies the base's properties into its new box, so this value is not carried
                ' over. DispTag is reset with every change, as the section line entity also does.
                myEqnBox.TextProps = value
                myEqnBox.DispTag = ""
            End Set
        End Property
        <System.ComponentModel.Browsable(False)>
        Public Property Rotatable As Boolean
            Get
                Return myRotatble
            End Get
            Set(value As Boolean)
                myRotatble = value
            End Set
        End Property
        <System.ComponentModel.Browsable(False)>
        Public Property Location As sPoint2D
            Get
                Return myEqnBox.RefPoint
            End Get
            Set(value As sPoint2D)
                myEqnBox.RefPoint = value
            End Set

        End Property
        <System.ComponentModel.Browsable(False)>
        Public Property ShowTextBox As Boolean
            Get
                Return myShowTB
            End Get
            Set(value As Boolean)
                myShowTB = value

            End Set
        End Property
        <System.ComponentModel.Browsable(False)>
        Public Property Angle As Double
            Get
                Return myEqnBox.Angle
            End Get
            Set(value As Double)
                myEqnBox.Angle = value

            End Set
        End Property
        <System.ComponentModel.Browsable(False)>
        Public Overrides Property Caption As String
            Get
                Return myEqnBox.Text
            End Get
            Set(value As String)
                myEqnBox.Text = value
                ' Raised after the box is updated, carrying the new value; assigning the Text
                ' property replaces the box instead and raises no event.
                RaiseEvent TextChanged(Me, value)
            End Set
        End Property
        Public Overrides Property DisplayTag As String
            Get
                Return myEqnBox.DisplayTag
            End Get

            Set(value As String)
                myEqnBox.DisplayTag = value
            End Set
        End Property
        'BOC Name=Text; Supported=True; BrowsableAttr=True; ReadOnlyAttr=False; DisplayNameAttr=Text
        Private Const CategoryParameters As String = "Parameters" & "\" & "4"
        ''' <summary>
        ''' The c-prefixed attribute names resolve to the nested classes at the end of this type,
        ''' since Visual Basic appends Attribute when looking up an attribute name.
        ''' </summary>
        <cCategory(CategoryParameters), cDisplayName("Text"), cDescription("Equation in script format")>
        <Browsable(True), [ReadOnly](False)>
        Public Property Text As String
            Get
                Return myEqnBox.Text
            End Get
            Set(ByVal Value As String)
                ' Replaces the whole equation box rather than editing it. The new box takes the
                ' old box's location and angle; with no old box it sits at myPoint with angle 0.
                ' Script ratio and positions are shared by all boxes. The base text properties are
                ' copied back in.
                Dim oldBox As cEquationBox = myEqnBox
                myEqnBox = New cEquationBox(Value, If(oldBox Is Nothing, myPoint, oldBox.RefPoint), 0.0)
                ' The base's properties are used rather than the old box's. They stay in step with
                ' the box only through the constructor, Initialize and the Font setter.
                myEqnBox.TextProps = MyBase.TextProperties
                If oldBox IsNot Nothing Then myEqnBox.Angle = oldBox.Angle
            End Set
        End Property
        'EOC

        'BOC Name=ScriptSizeRatio; Supported=True; BrowsableAttr=True; ReadOnlyAttr=False; DisplayNameAttr=Script Size Ratio
        <cCategory(CategoryParameters), cDisplayName("Script Size Ratio"), cDescription("Script size relative to the size of the base"), Browsable(True), [ReadOnly](False)>
        Public Property ScriptSizeRatio As Double
            Get
                Return myEqnBox.ScriptSizeRatio
            End Get

            Set(value As Double)
                myEqnBox.ScriptSizeRatio = value
            End Set
        End Property
        'EOC


        'BOC Name=Font; Supported=True; BrowsableAttr=True; ReadOnlyAttr=False; DisplayNameAttr=Font
        <cCategory(CategoryParameters), cDisplayName("Font"), cDescription("Font"), Browsable(True), [ReadOnly](False)>
        Public Property Font As Font
            Get
                Return myEqnBox.TextProperties.GetFont
            End Get
            Set(ByVal Value As Font)
                ' Color and both alignments are kept from the current properties. Only the family,
                ' size, bold and italic flags are taken from the chosen Font, so its underline and
                ' strikeout settings are dropped.
                Dim myColor As Color = myEqnBox.TextProperties.Color
                Dim myVertAl As VerAlignTypes = myEqnBox.TextProperties.VAlign
                Dim myHorAl As HorAlignTypes = myEqnBox.TextProperties.HAlign
                myEqnBox.TextProperties = New sTextProperties(myColor, Value.FontFamily.Name, Value.Size, 0.0, myVertAl, myHorAl, Value.Bold, Value.Italic)
                ' Mirrored to the base so that replacing the text later keeps this font.
                MyBase.TextProperties = myEqnBox.TextProperties
            End Set
        End Property
        'EOC

        <cCategory(CategoryParameters), cDisplayName("Superscript Position"),
            cDescription("Superscript position with respect to the top of the base going downward. " &
                         "A value of 1 is equal to the height of the base."),
            Browsable(True), [ReadOnly](False)>
        Public Property SuperscriptPosition As Double
            Get
                Return myEqnBox.SuperScriptPosition
            End Get
            Set(value As Double)
                myEqnBox.SuperScriptPosition = value
            End Set
        End Property

        <cCategory(CategoryParameters), cDisplayName("Subscript Position"),
             cDescription("Subscript position with respect to the top base going downward. " &
                          "A value of 1 is equal to the height of the base."),
             Browsable(True), [ReadOnly](False)>
        Public Property SubscriptPosition As Double
            Get
                Return myEqnBox.SubScriptPosition
            End Get
            Set(value As Double)
                myEqnBox.SubScriptPosition = value
            End Set
        End Property

        ''' <summary>
        ''' Left empty, so no sizing handles exist and the entity cannot be resized by handle.
        ''' </summary>
        Protected Overrides Sub InitializeSizingHandles()
        End Sub
        Public Overrides Sub Move(ByVal Dx As Double, ByVal Dy As Double, ByVal Dz As Double)
            myEqnBox.RefPoint.Move(Dx, Dy)
            MyBase.Move(Dx, Dy, Dz)
        End Sub
        ''' <summary>
        ''' Resizing by a reference line is ignored; the equation keeps its size.
        ''' </summary>
        Public Overrides Sub SizeByRefLine(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double, Optional ByVal LockAspect As Boolean = True)
        End Sub
        Public Overrides Function SelectAtPoint(inX As Double, ByVal inY As Double) As Boolean
            ' Point picks never select this entity; only a rectangle through SelectInRectangle
            ' can.
            Return False
        End Function
        Public Overrides Function SelectInRectangle(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double) As Boolean
            ' The two corners become an origin plus width and height: corners (1, 2) and (4, 6)
            ' give a rectangle at (1, 2), 3 wide and 4 high. A hit sets Selected, but a miss
            ' leaves it unchanged.
            If myEqnBox.SelectInRectangle(New cRectangle2D(inX1, inY1, inX2 - inX1, inY2 - inY1)) Then
                Selected = True
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Mouse moves are ignored and not passed to the base.
        ''' </summary>
        Public Overrides Sub OnMouseMove(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)

        End Sub
        Public Overrides Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI)
            myEqnBox.Draw2D(inPaper, inViewer)
        End Sub
        Public Overloads Overrides Sub RotateZ(ByVal Angle As Double)
            ' The box turns opposite in sign to the base rotation. With the box at 30 and Angle
            ' 10, the box ends at 20 while the base rotates by +10.
            myEqnBox.Angle -= Angle
            MyBase.RotateZ(Angle)
        End Sub
        ''' <summary>
        ''' Behaves the same as RotateZ, including the call to the base's RotateZ rather than
        ''' RotateZLocal.
        ''' </summary>
        Public Overrides Sub RotateZLocal(ByVal Angle As Double)
            myEqnBox.Angle -= Angle
            MyBase.RotateZ(Angle)
        End Sub
        Public Overloads Overrides Sub Scale(ByVal Sx As Double, ByVal Sy As Double, ByVal Sz As Double)
            ' Only the reference point is scaled; font size and script settings are left as they
            ' are.
            myEqnBox.RefPoint.Scale(Sx, Sy)
            MyBase.Scale(Sx, Sy, Sz)
        End Sub
        Public Overrides Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)
            ' The box's tag is forced each time, so its nested node is always named TextBox
            ' whatever tag it held.
            myEqnBox.XMLTag = "TextBox"
            With inFile
                .WriteNodeStart(XMLTag, inTabs)
                myEqnBox.WriteToXML(inFile, inTabs + 1)
                ' ZOrder is written only when nonzero, so a reader must treat a missing ZOrder as
                ' 0. No entity state is saved beyond the box's own output and ZOrder.
                If ZOrder <> 0 Then .WriteValueLine("ZOrder", ZOrder, inTabs + 1)
                .WriteNodeEnd(XMLTag, inTabs)
            End With
        End Sub

#Region "Nested Classes: PropertySorter, cDescription, cDisplayName, cCategory"
        ''' <summary>
        ''' Supplies the TypeConverter named on the class; all behavior comes from
        ''' cPropertyNameSorterBase.
        ''' </summary>
        Public Class PropertyNameSorter
            Inherits cPropertyNameSorterBase
        End Class
        Public Class cDescriptionAttribute
            Inherits cDescriptionAttributeBase
            Public Sub New(ByVal Description As String)
                MyBase.New(Description)
            End Sub
            ''' <summary>
            ''' Each nested attribute class reports this entity's type through MyType, alongside the
            ''' string passed to its base constructor.
            ''' </summary>
            Protected Overrides ReadOnly Property MyType As System.Type
                Get
                    Return GetType(cGrEntEquationInRect)
                End Get
            End Property
        End Class
        Public Class cCategoryAttribute
            Inherits cCategoryAttributeBase
            Public Sub New(ByVal CategoryData As String)
                MyBase.New(CategoryData)
            End Sub
            Protected Overrides ReadOnly Property MyType As System.Type
                Get
                    Return GetType(cGrEntEquationInRect)
                End Get
            End Property
        End Class
        Public Class cDisplayNameAttribute
            Inherits cDisplayNameAttributeBase
            Public Sub New(ByVal DisplayText As String)
                MyBase.New(DisplayText)
            End Sub
            Protected Overrides ReadOnly Property MyType As System.Type
                Get
                    Return GetType(cGrEntEquationInRect)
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
                    Return GetType(cGrEntEquationInRect)
                End Get
            End Property
        End Class
#End Region
    End Class

End Namespace
