' Two callout entities wrap a cCallOut2D held in myCO and give it circular sizing handles. When
' mark moving is allowed there is one handle per callout point, and when text moving is allowed
' one more follows at the text reference point. InitializeSizingHandles builds that list, and
' LocateHandles puts the existing handles back onto the callout in the same order, so both must
' see the same flags and point count. Draw2D draws the callout first, then, only while selected,
' the text overlay and the handles on top. The second class also takes mouse drags, writing a
' moved handle back into a callout point or into the text offset.
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
Imports System.ComponentModel


Namespace Gr2D


    ''' <summary>
    ''' Grasshopper Callout Entity With Extents and no arrow making it suitable for extent arrows
    ''' </summary>
    <cClassIDAttribute("ff062a30-28bc-4985-8c52-6357ef9751db")> _
    <TypeConverter(GetType(cGrEntCOExtents.PropertyNameSorter))> _
    Public Class cGrEntCOExtents

        Inherits cGrEntCOTextPointer


#Region "Constructors"

        ''' <summary>
        ''' Builds the handles from the callout with the default flags but does not call
        ''' LocateHandles, since AddNew already places each handle at its point.
        ''' </summary>
        Public Sub New(ByVal inCO As cCallOut2D)
            MyBase.New()
            Initialize()
            myCO = inCO
            InitializeSizingHandles()
        End Sub

        ''' <summary>
        ''' The flags are assigned before InitializeSizingHandles because they decide how many
        ''' handles are created. The myAllowTextMove field initializer has already run after
        ''' MyBase.New, so inMoveText replaces its True default.
        ''' </summary>
        Public Sub New(ByVal inCO As cCallOut2D, ByVal inEditText As Boolean, ByVal inMoveText As Boolean, ByVal inEditMark As Boolean)
            MyBase.New()
            Initialize()
            myCO = inCO
            Me.myAllowTextEdit = inEditText
            Me.myAllowMarkMove = inEditMark
            myAllowTextMove = inMoveText
            InitializeSizingHandles()
            LocateHandles()
        End Sub

#End Region


        Private Sub Initialize()
            ClassCode = "Callout"
            ClassName = "GrEntExtentWithDots"
            XMLTag = "GrEntExtentWithDots"
        End Sub

#Region "Object Properties Accessors"

#End Region

        ''' <summary>
        ''' Create handle objects
        ''' </summary>
        Protected Overrides Sub InitializeSizingHandles()
            ' Clearing first lets the method be rerun after the flags or point count change,
            ' giving a fresh list rather than appending to the old one.
            SizingHandles.Clear()
            Dim SizeOfHandle As Double = xApp.SizingHandleSize
            If myAllowMarkMove Then
                Dim N As Integer = myCO.Points.Count
                Dim p As sPoint2D
                ' Callout points are indexed from 1, so point i becomes handle i - 1; with three
                ' points the mark handles are 0, 1 and 2.
                For i As Integer = 1 To N
                    p = myCO.Points(i)
                    Me.SizingHandles.AddNew(p.X, p.Y, SizeOfHandle, BasicShapeTypes.Circle)
                Next i
            End If
            If myAllowTextMove Then
                ' The text handle comes after every mark handle: at index N, or at 0 when mark
                ' moving is off.
                SizingHandles.AddNew(myCO.TextPt.RefPoint.X, myCO.TextPt.RefPoint.Y, SizeOfHandle, BasicShapeTypes.Circle)
            End If
        End Sub

#Region "Drawing And Location"

        ''' <summary>
        ''' Locate the sizing handles around The Object
        ''' </summary>
        ''' <returns></returns>
        Protected Overrides Function LocateHandles() As FunctionResponse
            ' Only repositions handles and adds none, so it expects the list built by
            ' InitializeSizingHandles with the same flags and the same callout point count.
            Dim n As Integer = myCO.Points.Count
            Dim index As Integer = 0
            Dim p As sPoint2D
            If myAllowMarkMove Then
                For i As Integer = 1 To n
                    p = myCO.Points(i)
                    Me.SizingHandles(i - 1).SetPosition(p.X, p.Y)
                    ' After the loop index equals n, the slot where InitializeSizingHandles put
                    ' the text handle.
                    index = index + 1
                Next i
            End If
            If myAllowTextMove Then
                SizingHandles(index).SetPosition(myCO.TextPt.RefPoint.X, myCO.TextPt.RefPoint.Y)
            End If
        End Function


        ''' <summary>
        ''' Draw the object
        ''' </summary>
        ''' <param name="inPaper"></param>
        ''' <param name="inViewer"></param>
        Public Overrides Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As LorvoLix.Gr2D.cGraphicViewerGDI)
            ' The callout is drawn before the overlay and the handles so they appear on top of it.
            myCO.Draw2D(inPaper, inViewer)
            If Selected Then
                If Me.myAllowTextEdit Or myAllowTextMove Then
                    ' The shared text overlay is pointed at the callout's text on each draw, and
                    ' Editable follows myAllowTextEdit, so a move-only setup shows the box without
                    ' allowing edits.
                    myText.Selected = True
                    myText.Editable = Me.myAllowTextEdit
                    myText.TextBox = Me.myCO.TextPt
                    myText.Draw2D(inPaper, inViewer)
                End If
                ' Handles are relocated on every selected draw so they follow callout points
                ' changed outside this class.
                LocateHandles()
                Me.SizingHandles.SetVisible(True)
                Me.SizingHandles.Draw2D(inPaper, inViewer)
            Else
                ' Hiding rather than clearing keeps the handle list intact for the next selection.
                Me.SizingHandles.SetVisible(False)
            End If
        End Sub


#End Region


#Region "Property Information"

        ''' <summary>
        ''' Named by the TypeConverter attribute on the class; all its behaviour comes from the
        ''' base.
        ''' </summary>
        Public Class PropertyNameSorter : Inherits cPropertyNameSorterBase
        End Class

        ''' <summary>
        ''' Each nested attribute differs from its base only by returning this entity type from
        ''' MyType, which ties the attribute to cGrEntCOExtents.
        ''' </summary>
        Public Class cDescriptionAttribute : Inherits cDescriptionAttributeBase
            Protected Overrides ReadOnly Property MyType() As System.Type
                Get
                    Return GetType(cGrEntCOExtents)
                End Get
            End Property
            Public Sub New(ByVal Description As String)
                MyBase.New(Description)
            End Sub
        End Class

        Public Class cCategoryAttribute : Inherits cCategoryAttributeBase
            Protected Overrides ReadOnly Property MyType() As System.Type
                Get
                    Return GetType(cGrEntCOExtents)
                End Get
            End Property
            Public Sub New(ByVal CategoryData As String)
                MyBase.New(CategoryData)
            End Sub
        End Class

        Public Class cDisplayNameAttribute : Inherits cDisplayNameAttributeBase
            Protected Overrides ReadOnly Property MyType() As System.Type
                Get
                    Return GetType(cGrEntCOExtents)
                End Get
            End Property
            Public Sub New(ByVal DisplayText As String)
                MyBase.New(DisplayText)
            End Sub
        End Class

        Public Class cUserTableAttribute : Inherits cUserTableAttributeBase
            Protected Overrides ReadOnly Property MyType() As System.Type
                Get
                    Return GetType(cGrEntCOExtents)
                End Get
            End Property
            Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
                MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
            End Sub
        End Class

        Private Const CategoryParameters As String = "Parameters\4"

#End Region

        ''' <summary>
        ''' Defaults to True, so the one-argument constructor always adds a text handle; the
        ''' four-argument constructor overwrites it.
        ''' </summary>
        Private myAllowTextMove As Boolean = True

    End Class


    ''' <summary>
    ''' Grasshopper Callout Entity With Extents and no arrow making it suitable for extent arrows
    ''' </summary>
    <cClassIDAttribute("cdb62d79-137c-46d4-a1ff-573e36a48064")> _
    <TypeConverter(GetType(cGrEntCOExtentWithDots.PropertyNameSorter))> _
    Public Class cGrEntCOExtentWithDots

        Inherits cGrEntCOTextPointer

#Region "Constructors"

        ''' <summary>
        ''' Builds the handles at the current callout points with the default flags.
        ''' </summary>
        Public Sub New(ByVal inCO As cCallOut2D)
            MyBase.New()
            Initialize()
            myCO = inCO
            InitializeSizingHandles()
        End Sub

        Public Sub New(ByVal inCO As cCallOut2D, ByVal inEditText As Boolean, ByVal inMoveText As Boolean, ByVal inEditMark As Boolean)
            MyBase.New()
            Initialize()
            myCO = inCO
            Me.myAllowTextEdit = inEditText
            Me.myAllowMarkMove = inEditMark
            myAllowTextMove = inMoveText
            ' InitializeSizingHandles must run before LocateHandles, which only repositions
            ' handles that already exist.
            InitializeSizingHandles()
            LocateHandles()
        End Sub

#End Region


        Private Sub Initialize()
            ClassCode = "Callout"
            ClassName = "GrEntExtentWithDots"
            XMLTag = "GrEntExtentWithDots"
        End Sub

#Region "Object Properties Accessors"

#End Region

        ''' <summary>
        ''' Create handle objects
        ''' </summary>
        Protected Overrides Sub InitializeSizingHandles()
            SizingHandles.Clear()
            Dim SizeOfHandle As Double = xApp.SizingHandleSize
            If myAllowMarkMove Then
                Dim N As Integer = myCO.Points.Count
                Dim p As sPoint2D
                For i As Integer = 1 To N
                    p = myCO.Points(i)
                    Me.SizingHandles.AddNew(p.X, p.Y, SizeOfHandle, BasicShapeTypes.Circle)
                Next i
            End If
            If myAllowTextMove Then
                SizingHandles.AddNew(myCO.TextPt.RefPoint.X, myCO.TextPt.RefPoint.Y, SizeOfHandle, BasicShapeTypes.Circle)
            End If
        End Sub

#Region "Drawing And Location"

        ''' <summary>
        ''' Locate the sizing handles around The Object
        ''' </summary>
        ''' <returns></returns>
        Protected Overrides Function LocateHandles() As FunctionResponse
            Dim n As Integer = myCO.Points.Count
            Dim index As Integer = 0
            Dim p As sPoint2D
            If myAllowMarkMove Then
                For i As Integer = 1 To n
                    p = myCO.Points(i)
                    Me.SizingHandles(i - 1).SetPosition(p.X, p.Y)
                    index = index + 1
                Next i
            End If
            If myAllowTextMove Then
                SizingHandles(index).SetPosition(myCO.TextPt.RefPoint.X, myCO.TextPt.RefPoint.Y)
            End If
        End Function

        ''' <summary>
        ''' Respond to Mouse Move
        ''' </summary>
        ''' <param name="inArgs"></param>
        ''' <param name="inDrawMode"></param>
        Public Overrides Sub OnMouseMove(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
            Dim index As Integer
            Dim SelHandle As Boolean = False
            ' The pointer is passed through SnapX and SnapY first, so a dragged handle and the
            ' callout point copied from it get the snapped coordinates.
            Dim x As Double = inArgs.SnapX(inArgs.X)
            Dim Y As Double = inArgs.SnapY(inArgs.Y)
            ' Only the first selected handle is moved. index is kept 1-based so it can be compared
            ' directly with the 1-based callout point count.
            For i As Integer = 0 To Me.SizingHandles.Count - 1
                If Me.SizingHandles(i).Selected Then
                    Me.SizingHandles(i).SetPosition(x, Y)
                    SelHandle = True
                    index = i + 1
                    Exit For
                End If
            Next
            If SelHandle Then
                ' The text handle sits at 1-based index n + 1, so it fails the point-count test
                ' and drops to the text branch. For example, with two points, handle 3 is the text
                ' handle.
                If myAllowMarkMove And index <= myCO.Points.Count Then
                    ' Mark handle index - 1 belongs to callout point index.
                    myCO.Points(index) = SizingHandles(index - 1).GetPoint
                ElseIf myAllowTextMove Then
                    Dim ref As sPoint2D = SizingHandles(index - 1).GetPoint
                    ' The text offset is taken in the frame of the line from point 1 to point 2:
                    ' translated so point 1 is the origin, rotated by the line's angle, and
                    ' divided by its length. For example, points (0,0) and (10,0) with the handle
                    ' at (5,2) give angle 0 and offset (0.5, 0.2). This needs two callout points a
                    ' nonzero distance apart.
                    Dim Ln As cLine2D = New cLine2D(Me.myCO.Points(1), Me.myCO.Points(2))
                    Dim l As Double = Ln.AngleDeg
                    Dim ExRef As Double = Ln.Length
                    ref.Move(-Ln.Pt1.X, -Ln.Pt1.Y)
                    ref.Rotate(l)
                    Me.myCO.TextOffset.X = ref.X / ExRef
                    Me.myCO.TextOffset.Y = ref.Y / ExRef
                End If
            ElseIf Me.Selected Then
                ' With no handle grabbed, a selected entity is dragged whole by the mouse delta,
                ' but only when mark moving is allowed. The handles are then relocated to match.
                If myAllowMarkMove Then
                    myCO.Move(inArgs.DeltaX, inArgs.DeltaY)
                    LocateHandles()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Draw the object
        ''' </summary>
        ''' <param name="inPaper"></param>
        ''' <param name="inViewer"></param>
        Public Overrides Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As LorvoLix.Gr2D.cGraphicViewerGDI)
            ' Same drawing order as cGrEntCOExtents: callout first, then the overlay and handles
            ' only while selected.
            myCO.Draw2D(inPaper, inViewer)
            If Selected Then
                If Me.myAllowTextEdit Or myAllowTextMove Then
                    myText.Selected = True
                    myText.Editable = Me.myAllowTextEdit
                    myText.TextBox = Me.myCO.TextPt
                    myText.Draw2D(inPaper, inViewer)
                End If
                LocateHandles()
                Me.SizingHandles.SetVisible(True)
                Me.SizingHandles.Draw2D(inPaper, inViewer)
            Else
                Me.SizingHandles.SetVisible(False)
            End If
        End Sub

#End Region


#Region "Property Information"

        Public Class PropertyNameSorter : Inherits cPropertyNameSorterBase
        End Class

        ''' <summary>
        ''' The nested attributes return cGrEntCOExtentWithDots from MyType, tying each base
        ''' attribute to this type.
        ''' </summary>
        Public Class cDescriptionAttribute : Inherits cDescriptionAttributeBase
            Protected Overrides ReadOnly Property MyType() As System.Type
                Get
                    Return GetType(cGrEntCOExtentWithDots)
                End Get
            End Property
            Public Sub New(ByVal Description As String)
                MyBase.New(Description)
            End Sub
        End Class

        Public Class cCategoryAttribute : Inherits cCategoryAttributeBase
            Protected Overrides ReadOnly Property MyType() As System.Type
                Get
                    Return GetType(cGrEntCOExtentWithDots)
                End Get
            End Property
            Public Sub New(ByVal CategoryData As String)
                MyBase.New(CategoryData)
            End Sub
        End Class

        Public Class cDisplayNameAttribute : Inherits cDisplayNameAttributeBase
            Protected Overrides ReadOnly Property MyType() As System.Type
                Get
                    Return GetType(cGrEntCOExtentWithDots)
                End Get
            End Property
            Public Sub New(ByVal DisplayText As String)
                MyBase.New(DisplayText)
            End Sub
        End Class

        Public Class cUserTableAttribute : Inherits cUserTableAttributeBase
            Protected Overrides ReadOnly Property MyType() As System.Type
                Get
                    Return GetType(cGrEntCOExtentWithDots)
                End Get
            End Property
            Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
                MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
            End Sub
        End Class

        Private Const CategoryParameters As String = "Parameters\4"

#End Region

        ''' <summary>
        ''' Read by InitializeSizingHandles, LocateHandles, OnMouseMove and Draw2D; it stays True
        ''' unless the four-argument constructor sets it.
        ''' </summary>
        Private myAllowTextMove As Boolean = True

    End Class

End Namespace
