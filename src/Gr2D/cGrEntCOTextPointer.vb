' Wraps a cCallOut2D as an editable graphic entity. It puts circular sizing handles on the
' callout's points, turns mouse drags into point edits or whole-callout moves, and draws a
' cGrEntTextInRect editor whose TextChanged event copies typed text back into the callout.
' myAllowTextEdit controls whether that editor is drawn, and myAllowMarkMove controls how many
' handles exist and whether the callout can be moved or rotated. Members that read myCO need it
' assigned first, either through a constructor that takes a callout or through Callout2D. Handle
' positions are synced from myCO.Points by LocateHandles after each geometry change.
Option Compare Text
Imports System.ComponentModel
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
Namespace Gr2D
''' <summary>
''' The property grid gets its converter from the nested PropertyNameSorter, which adds nothing to
''' cPropertyNameSorterBase.
''' </summary>
<TypeConverter(GetType(cGrEntCOTextPointer.PropertyNameSorter))>
<cClassID("8bf0fbc5-0a80-4633-a491-e729241ee0db")>
Public Class cGrEntCOTextPointer
    Inherits cGraphicEntity
    ''' <summary>
    ''' Stored and exposed through AutoDimension only; no other code in this class reads it.
    ''' </summary>
    Protected myAutoDim As Boolean = False
    Protected myDimType As eDataTypes = eDataTypes.Length


    ''' <summary>
    ''' The wrapped callout holds the geometry, text box, arrows and display tag that most members
    ''' delegate to.
    ''' </summary>
    Protected myCO As cCallOut2D
    ''' <summary>
    ''' Declared WithEvents so myText_TextChanged receives the editor's TextChanged event.
    ''' </summary>
    Protected WithEvents myText As cGrEntTextInRect
    ''' <summary>
    ''' Hidden by Initialize; OnMouseMove routes drags to it only while it is visible.
    ''' </summary>
    Protected myRect As New cGrEntRectangle
    Protected myAllowTextEdit As Boolean = True
    Protected myAllowMarkMove As Boolean = True

    Private Const CategoryParameters = "Parameters\4"

    ''' <summary>
    ''' Builds a blank instance with the parameterless constructor and lets xApp.CloneObject copy
    ''' state into it; both are typed as cBaseObject to match that call.
    ''' </summary>
    Public Overrides Function Clone() As ZENLELIXCommon.cModelBase
        Dim newMe As cBaseObject = New cGrEntCOTextPointer
        Dim meBase As cBaseObject = Me
        xApp.CloneObject(meBase, newMe)
        Return newMe
    End Function

    Public Sub New()
        MyBase.New()
        Initialize()
    End Sub
    Public Sub New(ByVal inCO As cCallOut2D)
        MyBase.New()
        ' Initialize must run first because it creates myText, which is given the text box a few
        ' lines below.
        Initialize()
        myCO = inCO
        myCO.Points = inCO.Points.Duplicate
        myCO.PtsPrev = inCO.PtsPrev.Duplicate
        DrawProperties = inCO.DrawProperties
        Dim ct As cTextBox = myCO.TextPt
        ' The text box takes the callout's text properties before myText receives it, so the
        ' editor starts with the callout's settings.
        ct.TextProps = myCO.TextProperties()
        myText.TextBox = ct
        ' Runs last because handle count and positions depend on myCO.Points and myAllowMarkMove.
        InitializeSizingHandles()

    End Sub


    Public Sub New(ByVal inCO As cCallOut2D, ByVal inEditText As Boolean, ByVal inEditMark As Boolean)
        MyBase.New()
        Initialize()
        myCO = inCO
        myCO.Points = inCO.Points.Duplicate
        myCO.PtsPrev = inCO.PtsPrev.Duplicate
        DrawProperties = inCO.DrawProperties
        Dim ct As cTextBox = myCO.TextPt
        ct.TextProps = myCO.TextProperties()
        myText.TextBox = ct
        ' The flags are set before InitializeSizingHandles, since myAllowMarkMove decides whether
        ' every point or only two get handles.
        myAllowTextEdit = inEditText
        myAllowMarkMove = inEditMark
        InitializeSizingHandles()
    End Sub

    ''' <summary>
    ''' Sets the identity strings (XMLTag is also the element name in WriteToXML and ReadFromXML)
    ''' and creates a non-rotatable text editor at the origin with placeholder text; it never
    ''' touches myCO.
    ''' </summary>
    Private Sub Initialize()
        Me.ClassCode = "TextPointer"
        Me.ClassName = "GrEntCOTextPointer"
        Me.XMLTag = "COTextPointer"
        myRect.Visible = False
        myText = New cGrEntTextInRect(0, 0, "A")
        myText.Rotatable = False

    End Sub

    Public Property Callout2D() As cCallOut2D
        Get
            Return myCO
        End Get
        Set(ByVal value As cCallOut2D)
            myCO = value
            ' Rewires the editor to the new callout's text box; unlike the constructors, the
            ' setter does not rebuild the sizing handles.
            Dim ct As cTextBox = myCO.TextPt
            ct.TextProps = myCO.TextProperties()
            myText.TextBox = ct
        End Set
    End Property

    Public Property AutoDimension() As Boolean
        Get
            Return myAutoDim
        End Get
        Set(ByVal value As Boolean)
            myAutoDim = value
        End Set
    End Property

    Public Property DimensionType() As eDataTypes
        Get
            Return myDimType
        End Get
        Set(ByVal value As eDataTypes)
            myDimType = value
        End Set
    End Property

    Public Overrides Property TextProperties() As sTextProperties
        Get
            Return myCO.TextPt.TextProps
        End Get
        Set(value As sTextProperties)
            myCO.TextPt.TextProps = value
            ' Changing text properties also resets the callout's DispTag to an empty string.
            myCO.DispTag = ""
        End Set
    End Property

    Public Overrides Property DisplayTag() As String
        Get
            Return myCO.DisplayTag
        End Get
        Set(value As String)
            myCO.DisplayTag = value
        End Set
    End Property

    ''' <summary>
    ''' Gives each callout point a circular handle when marks can move, otherwise only points 1 and
    ''' 2. For example, 3 points with myAllowMarkMove False yield 2 handles. The False branch needs
    ''' at least two points. Handle index i (0-based) pairs with Points(i + 1).
    ''' </summary>
    Protected Overrides Sub InitializeSizingHandles()
        SizingHandles.Clear()
        Dim myHSize As Double = xApp.SizingHandleSize
        Dim myPt As sPoint2D
        Dim myInd As Integer

        Dim myCount As Integer
        myCount = myCO.Points.Count
        If myAllowMarkMove Then
            For myInd = 1 To myCount
                myPt = myCO.Points(myInd)
                Call SizingHandles.AddNew(myPt.X, myPt.Y, myHSize, BasicShapeTypes.Circle)
            Next
        Else
            For myInd = 1 To 2
                myPt = myCO.Points(myInd)
                Call SizingHandles.AddNew(myPt.X, myPt.Y, myHSize, BasicShapeTypes.Circle)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Walks the callout points that have a handle; with myAllowMarkMove False only the first
    ''' two points have one.
    ''' </summary>
    Protected Overridable Function LocateHandles() As FunctionResponse
        'Locate the sizing handles
        Dim myCount As Integer
        Dim myInd As Integer
        Dim myPt As sPoint2D

        ' Taking the smaller count keeps the loop inside both lists. With 3 points and 2 handles,
        ' only the first two handles are repositioned.
        myCount = Math.Min(myCO.Points.Count, SizingHandles.Count)
        For myInd = 1 To myCount
            myPt = myCO.Points(myInd)
            SizingHandles(myInd - 1).SetPosition(myPt.X, myPt.Y)
        Next

    End Function

#Region " Edit Functions"

    ''' <summary>
    ''' Maps the reference line onto the first three points, with the elbow at (inX1, inY2). For
    ''' example, (0,0) to (10,5) gives point 1 (10,5), point 2 (0,5) and point 3 (0,0). At least
    ''' three points must exist.
    ''' </summary>
    Public Overrides Sub SizeByRefLine(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double, Optional ByVal LockAspect As Boolean = True)
        Dim myPts As cPoints2D = myCO.Points
        With myPts
            .Points(1).X = inX2
            .Points(1).Y = inY2
            .Points(2).X = inX1
            .Points(2).Y = inY2
            .Points(3).X = inX1
            .Points(3).Y = inY1
        End With
        Call LocateHandles()
    End Sub

    Public Overrides Sub OnMouseMove(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
        Dim myAccX As Double
        Dim myAccY As Double
        ' All handle moves use snapped coordinates, so dragged points land on the snap grid.
        myAccX = inArgs.SnapX(inArgs.X)
        myAccY = inArgs.SnapY(inArgs.Y)

        'check to see if anything is visible (selection mode)
        If myRect.Visible Then
            Call myRect.OnMouseMove(inArgs, inDrawMode)
            FitInRectangle(myRect.ToRectangle2D, False)
            Exit Sub
            'check to see if any are selected (sizing mode)
        Else
            Dim i As Integer
            Dim myHandleNum As Integer
            Dim anySelected As Boolean = False
            ' Only the first selected handle moves. myHandleNum is 1-based so it can index
            ' myCO.Points directly.
            For i = 0 To SizingHandles.Count - 1
                If SizingHandles(i).Selected Then
                    SizingHandles(i).SetPosition(myAccX, myAccY)
                    anySelected = True
                    myHandleNum = i + 1
                    Exit For
                End If
            Next

            If anySelected Then
                ' With two handles, holding X copies the other handle's Y onto the dragged one
                ' (horizontal line) and holding Y copies its X (vertical line). For example,
                ' dragging handle 1 with X held while handle 2 sits at (4,7) forces Y = 7.
                If SizingHandles.Count = 2 Then
                    Dim myPt As sPoint2D
                    Select Case myHandleNum
                        Case 1
                            myPt = SizingHandles.Item(1).GetPoint
                        Case 2
                            myPt = SizingHandles.Item(0).GetPoint
                    End Select
                    Select Case inArgs.Key
                        Case Windows.Forms.Keys.X
                            SizingHandles.Item(myHandleNum - 1).Y0 = myPt.Y
                        Case Windows.Forms.Keys.Y
                            SizingHandles.Item(myHandleNum - 1).X0 = myPt.X
                    End Select
                End If
                ' Writes the handle position back into the callout point so the drawn callout
                ' follows the handle.
                myCO.Points.Points(myHandleNum).X = SizingHandles.Item(myHandleNum - 1).X0
                myCO.Points.Points(myHandleNum).Y = SizingHandles.Item(myHandleNum - 1).Y0
            Else
                'check to see if the entire rectangle is selected (move and rotate mode)
                If Selected Then
                    If myAllowMarkMove Then
                        myCO.Move(inArgs.DeltaX, inArgs.DeltaY)
                        Call LocateHandles()
                    End If
                End If
            End If
        End If
    End Sub

#End Region

#Region " Draw Functions"

    Public Overrides Sub Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI)

        ' Draws the callout first, then the text editor over it, then the handles on top. The
        ' editor's text box is reassigned on every draw so it tracks myCO.TextPt.
        If Selected Then
            myCO.TextPt.Alive = myText.ShowTextBox
            myCO.Draw2D(inPaper, inViewer)
            If myAllowTextEdit Then
                myText.Selected = True
                myText.TextBox = myCO.TextPt
                myText.Draw2D(inPaper, inViewer)
            End If
            SizingHandles.SetVisible(True)
            SizingHandles.Draw2D(inPaper, inViewer)
        Else
            SizingHandles.SetVisible(False)
            myCO.Draw2D(inPaper, inViewer)
        End If
    End Sub

    Public Overrides Function SelectInRectangle(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double) As Boolean

        ' Builds the rectangle from corner and size, so the width or height is negative when inX2
        ' < inX1 or inY2 < inY1. On a miss the function returns False and leaves Selected
        ' unchanged.
        Dim myRect2D As New cRectangle2D(inX1, inY1, inX2 - inX1, inY2 - inY1)
        If myCO.SelectInRectangle(myRect2D) Then
            Selected = True
            SelectInRectangle = True
        Else
        End If
    End Function

    ''' <summary>
    ''' Visible handles are tested first, then the callout body. If neither is hit, it returns False
    ''' by default and Selected is left as it was.
    ''' </summary>
    Public Overrides Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean
        'check to see if sizing handles are visible
        If SizingHandles.IsAnyVisible Then
            SizingHandles.SelectAtPoint(inX, inY)
        End If
        If SizingHandles.IsAnySelected Then
            Selected = True
            Return True
        Else
            If myCO.SelectAtPoint(inX, inY) Then
                Selected = True
                Return True
            Else
            End If
        End If

    End Function

#End Region

#Region " Properties "

    ''' <summary>
    ''' All arrow settings live on the wrapped callout.
    ''' </summary>
    Public Overrides Sub SetArrowEnd(ByVal inVal As sArrowHead)
        myCO.ArrowEnd = inVal
    End Sub
    Public Overrides Sub SetArrowStart(ByVal inVal As sArrowHead)
        myCO.ArrowStart = inVal
    End Sub

    Public Overrides Function GetArrowEnd() As sArrowHead
        Return myCO.ArrowEnd
    End Function

    Public Overrides Function GetArrowStart() As sArrowHead
        Return myCO.ArrowStart
    End Function


#End Region

#Region " Transformations "

    ''' <summary>
    ''' Dz is ignored because the callout is 2D. When myAllowMarkMove is False the call does
    ''' nothing.
    ''' </summary>
    Public Overrides Sub Move(ByVal Dx As Double, ByVal Dy As Double, ByVal Dz As Double)
        If myAllowMarkMove Then
            myCO.Move(Dx, Dy)
            LocateHandles()
        End If
    End Sub

    Public Overrides Sub RotateZ(ByVal Angle As Double)
        If myAllowMarkMove Then
            myCO.Rotate(Angle)
            LocateHandles()
        End If
    End Sub
    ''' <summary>
    ''' Rotates about the callout's first point by moving that point to the origin, rotating and
    ''' moving back. With point 1 at (5,2), it shifts by (-5,-2), rotates, then shifts by (5,2), so
    ''' point 1 stays fixed. Any exception is caught and dropped, leaving the callout as far as it
    ''' got.
    ''' </summary>
    Public Overrides Sub RotateZLocal(ByVal Angle As Double)
        Try
            If myAllowMarkMove Then
                Dim myX0 As Double = myCO.Points(1).X
                Dim myY0 As Double = myCO.Points(1).Y
                myCO.Move(-myX0, -myY0)
                myCO.Rotate(Angle)
                myCO.Move(myX0, myY0)
                LocateHandles()
            End If
        Catch ex As Exception

        End Try


    End Sub


#End Region

#Region " Mirror rectangle text "

    Private Sub myText_TextChanged(Source As cGraphicEntity, outText As String) Handles myText.TextChanged
        ' Each edit in the on-screen editor is copied into the callout's own text box.
        myCO.TextPt.Text = outText
    End Sub

#End Region


#Region " Read from and write to xml "

    Public Overrides Sub WriteToXML(ByRef inFile As cXMLFile, inTabs As Integer)
        inFile.WriteNodeStart(XMLTag, inTabs)
        ' Forces the child element name to "Callout" so ReadFromXML's Case "Callout" recognizes it
        ' on reload.
        myCO.XMLTag = "Callout"
        myCO.WriteToXML(inFile, inTabs + 1)
        DrawProperties.WriteToXML(inFile, inTabs + 1)
        inFile.WriteNodeEnd(XMLTag, inTabs)
    End Sub

    Public Overrides Sub ReadFromXML(ByRef inFile As cXMLFile, inEndTag As String)
        ' Reads lines until the end tag, then rebuilds the handles from the loaded points. If EOF
        ' comes first, it returns without rebuilding the handles.
        Do Until inFile.EOF() '<-- Check for end of file
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "Callout"
                    myCO.ReadFromXML(inFile, inFile.TagTextEnd)
                Case "DrawProperties"
                    ' Draw properties are rebuilt from the element's attributes joined by commas.
                    DrawProperties = New sDrawProperties(inFile.AttributesString(","))
                Case inEndTag, "/" & XMLTag
                    InitializeSizingHandles()
                    Exit Sub
            End Select
        Loop
    End Sub

#End Region


#Region " PropertyGrid specific code "

    Public Class PropertyNameSorter
        Inherits cPropertyNameSorterBase
    End Class

    ''' <summary>
    ''' Each nested attribute class passes its argument to its base and names this class through
    ''' MyType.
    ''' </summary>
    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase
        Public Sub New(Description As String)
            MyBase.New(Description)
        End Sub
        Protected Overrides ReadOnly Property MyType As Type
            Get
                Return GetType(cGrEntCOTextPointer)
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
                Return GetType(cGrEntCOTextPointer)
            End Get
        End Property
    End Class

    Public Class cDisplayNameAttribute
        Inherits cDisplayNameAttributeBase
        Public Sub New(DisplayText As String)
            MyBase.New(DisplayText)
        End Sub
        Protected Overrides ReadOnly Property MyType As Type
            Get
                Return GetType(cGrEntCOTextPointer)
            End Get
        End Property
    End Class

    Public Class cUserTableAttribute
        Inherits cUserTableAttributeBase
        Public Sub New(DefaultUserFieldName As String, ShowField As Boolean, Optional RepeatFieldAtTableBreaks As Boolean = False)
            MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
        End Sub
        Protected Overrides ReadOnly Property MyType As Type
            Get
                Return GetType(cGrEntCOTextPointer)
            End Get
        End Property
    End Class

#End Region


End Class
End Namespace
