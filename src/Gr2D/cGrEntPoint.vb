' Represents a single point entity. The point lives in slot 1 of the base class's myPoints
' collection, and its diameter sets the size of the hit box. Draw2D caches the point into myX0 and
' myY0, and SelectAtPoint and SelectInRectangle test against those cached values. A selected point
' with a caption also gets a top-aligned text box. WriteToXML writes the caption, Point2D, Dia and
' optional tags in that order. ReadFromXML builds a local point from those lines and assigns it
' only when the end tag arrives.
Option Compare Text
Imports System.ComponentModel
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
Namespace Gr2D
'-----------------------------------------------------------------------------------------------------------------------
<cClassID("ad777f2b-56ae-4e06-a9d6-650245818e7d")> _
<TypeConverter(GetType(cGrEntPoint.PropertyNameSorter))> _
Public Class cGrEntPoint : Inherits cGraphicEntity

    Private Const CategoryParameters = "Parameters\4"

    Overrides Function Clone() As cModelBase
        Return New cGrEntPoint(Me)
    End Function

    Public Sub New()
        Me.New(True)
    End Sub
    Public Sub New(ByVal DoInitialize As Boolean)
        MyBase.New()
        If DoInitialize Then Initialize()
    End Sub
    ''' <summary>
    ''' The class adds no fields of its own; the point is kept in the base's myPoints.
    ''' </summary>
    Public Sub New(ByVal value As cGrEntPoint)
        MyBase.New(value)
    End Sub
    Public Sub New(ByVal inPt As sPoint2D)
        MyBase.new()
        Point2D = inPt
        Initialize()
    End Sub

    ''' <summary>
    ''' The getter reads slot 1 with no check, so it needs a point to have been set or loaded first.
    ''' The setter creates a one-element collection when it is empty.
    ''' </summary>
    Public Property Point2D() As sPoint2D
        Get
            Return myPoints(1)
        End Get
        Set(ByVal Value As sPoint2D)
            If myPoints.Count = 0 Then myPoints = New cPoints2d(1)
            myPoints(1) = Value
        End Set
    End Property

    Public Overrides Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI)
        MyBase.Draw2D(inPaper, inViewer)

        ' Cached here for the selection tests, so a point changed after the last draw is
        ' hit-tested at its old spot.
        myX0 = myPoints(1).X : myY0 = myPoints(1).Y
        If Selected Then
            ' Because of Option Compare Text, string comparisons in this file, including tag
            ' matching in ReadFromXML, ignore case.
            If Me.Caption <> "" Then
                'Draw caption box at reference point
                Dim myText As New cTextBox(Caption, False)
                myText.RefPoint = myPoints(1)
                myText.TextProps = Me.myTextProps
                ' The caption box is aligned with its top at the reference point.
                myText.TextProps.VAlign = VerAlignTypes.Top
                myText.Draw2D(inPaper, inViewer)
            End If
        End If
    End Sub

    Public Overrides Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean
        ' The hit box is a square with a side of Dia. Example: centre (10, 10) and Dia = 4 accept
        ' clicks from 8 to 12 on both axes, so (11.5, 8.2) selects.
        Dim myHalf As Double = myPoints(1).Dia / 2
        If inX >= myX0 - myHalf And inX <= myX0 + myHalf And _
            inY >= myY0 - myHalf And inY <= myY0 + myHalf Then
            Me.Selected = True
            Return True
        Else
            Return False
        End If
    End Function

    Public Overrides Function SelectInRectangle(ByVal inX1 As Double, ByVal inY1 As Double, _
                                              ByVal inX2 As Double, ByVal inY2 As Double) As Boolean
        ' The lower edges are exclusive and the upper edges inclusive, so a point lying exactly on
        ' inX1 or inY1 is not selected. A miss returns the default of False.
        If myX0 > inX1 And myX0 <= inX2 And _
            myY0 > inY1 And myY0 <= inY2 Then
            Selected = True
            Return Selected
        End If
    End Function

    Public Overrides Sub OnMouseMove(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
        ' Moves only while selected. inArgs works out the x and y deltas relative to the point's
        ' current coordinates, and z is not moved.
        If Selected Then MyBase.Move(inArgs.DeltaX(myPoints(1).X), inArgs.DeltaY(myPoints(1).Y), 0)
    End Sub

    ''' <summary>
    ''' Writes Graphic Entity as XML
    ''' </summary>
    ''' <param name="inFile"></param>
    ''' <param name="inTabs"></param>
    ''' <remarks></remarks>
    Public Overrides Sub WriteToXML(ByRef inFile As ZENLELIX.LorvoLix.Common.cXMLFile, ByVal inTabs As Integer)
        With inFile
            .WriteNodeStart(Me.XMLTag, inTabs)
            .WriteValueLine("Caption", Me.Caption, inTabs + 1)
            ' X and Y are written as attributes of one Point2D line, and Dia on its own line after
            ' it. ReadFromXML depends on this order.
            .WriteAttributeLine("Point2D", inTabs + 1, _
                ("X"), xApp.DblToStr(Point2D.X), ("Y"), xApp.DblToStr(Point2D.Y))
            .WriteValueLine("Dia", xApp.DblToStr(Point2D.Dia), inTabs + 1)
            ' ZOrder and DispTag are written only when they differ from 0 and an empty string.
            If ZOrder <> 0 Then .WriteValueLine("ZOrder", ZOrder, inTabs + 1)
            If DisplayTag <> "" Then .WriteValueLine("DispTag", DisplayTag, inTabs + 1)
            'Write DrawProperties
            Me.DrawProperties.WriteToXML(inFile, inTabs + 1)
            .WriteNodeEnd(Me.XMLTag, inTabs)
        End With
    End Sub

    Public Overrides Sub ReadFromXML(ByRef inFile As ZENLELIX.LorvoLix.Common.cXMLFile, ByVal inEndTag As String)
        Dim myPoint2D As New sPoint2D
        Dim myTag As String
        Do Until inFile.EOF
            inFile.ReadNextLine()
            myTag = inFile.TagText
            Select Case myTag
                Case "Caption"
                    Caption = inFile.ValString
                Case "Point2D"
                    ' A Point2D line builds a new point, so a Dia read before it would be lost.
                    ' Dia has to follow, as WriteToXML writes it.
                    myPoint2D = New sPoint2D(inFile.AttributesDouble(","))
                Case "Dia"
                    myPoint2D.Dia = inFile.ValDouble
                Case "LevelID"
                    LevelID = inFile.ValString
                Case "ZOrder"
                    ZOrder = inFile.ValInteger
                Case "DispTag"
                    DisplayTag = inFile.ValString
                Case "DrawProperties"
                    DrawProperties = New sDrawProperties(inFile.AttributesString(","))
                ' The point is assigned only here. If the file ends before either end tag, Point2D
                ' keeps its previous value. Unknown tags are skipped.
                Case inEndTag, "/" & XMLTag
                    Point2D = myPoint2D
                    Exit Do
            End Select
        Loop
    End Sub

#Region "Category Property Sorting Classes"
    '-----------------------------------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------------------------------
    ' Property Sorting Classes
    '-----------------------------------------------------------------------------------------------------------------
    Public Class PropertyNameSorter
        Inherits cPropertyNameSorterBase
    End Class

    ''' <summary>
    ''' Each nested attribute class only passes its argument to its base and reports cGrEntPoint
    ''' through MyType.
    ''' </summary>
    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase
        Public Sub New(ByVal Description As String)
            MyBase.new(Description)
        End Sub
        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cGrEntPoint)
            End Get
        End Property
    End Class '-------------------------------------------------------------------------------------------------

    Public Class cCategoryAttribute
        Inherits cCategoryAttributeBase
        Public Sub New(ByVal CategoryData As String)
            MyBase.new(CategoryData)
        End Sub
        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cGrEntPoint)
            End Get
        End Property
    End Class '-------------------------------------------------------------------------------------------------

    Public Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase
        Public Sub New(ByVal DisplayText As String)
            MyBase.new(DisplayText)
        End Sub
        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cGrEntPoint)
            End Get
        End Property
    End Class '-------------------------------------------------------------------------------------------------

    Public Class cUserTableAttribute
        Inherits cUserTableAttributeBase
        Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub
        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cGrEntPoint)
            End Get
        End Property
    End Class
#End Region

End Class
End Namespace
