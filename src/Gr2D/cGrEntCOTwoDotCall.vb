Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
Imports System.ComponentModel

Namespace Gr2D

    ''' <summary>
    ''' Grasshopper Callout Entity With Extents and no arrow making it suitable for extent arrows
    ''' </summary>
    <cClassIDAttribute("d16f57bb-7ab7-4d3d-b38c-b6f556f32fb1")> _
    <TypeConverter(GetType(cGrEntCOTwoDotCall.PropertyNameSorter))> _
    Public Class cGrEntCOTwoDotCall
        Inherits cGrEntCOTextPointer

#Region "Constructors"

        ''' <summary>
        ''' Creates a Grasshopper Callout Entity
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            ' Assigns no callout and builds no sizing handles; only the setup in Initialize runs.
            MyBase.New()
            Initialize()
        End Sub


        ''' <summary>
        ''' Creates an instance of a 2-dot call object suitable for specifying a width
        ''' </summary>
        ''' <param name="inCO">The callout to display</param>
        ''' <param name="inAutoDim">Label the callout with its measured width</param>
        Public Sub New(ByVal inCO As cCallOut2D, ByVal inAutoDim As Boolean)
            MyBase.New()
            ' When True, Draw2D overwrites the callout text with the measured length on every
            ' draw.
            myAutoDim = inAutoDim
            Initialize()
            myCO = inCO
            Me.InitializeSizingHandles()
        End Sub


#End Region

        Private Sub Initialize()
            ClassCode = "TwoDotCall"
            ClassName = "GrEntCOTwoDotCall"
            XMLTag = "COTwoDotCall"
            ' The rectangle is hidden and a non-rotatable text overlay is created; Draw2D sets its
            ' caption, location and angle before each selected draw.
            myRect.Visible = False
            myText = New LorvoLix.Gr2D.cGrEntTextInRect(0, 0, "A")
            myText.Rotatable = False
        End Sub

#Region "Object Properties Accessors"

#Region "Editing"


        ''' <summary>
        ''' Locates relative to the Ref, when sizing is being lock
        ''' </summary>
        Public Overrides Sub SizeByRefLine(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double, Optional ByVal LockAspect As Boolean = True)
            ' Puts the dots on the horizontal at inY1 and the base line at inY2 across the same X
            ' span. For example, (0,0) to (10,5) gives point 1 (0,0), point 2 (10,0), point 3
            ' (0,5) and point 4 (10,5).
            With myCO.Points
                .Points(1).X = inX1
                .Points(1).Y = inY1
                .Points(2).X = inX2
                .Points(2).Y = inY1
                .Points(3).X = inX1
                .Points(3).Y = inY2
                .Points(4).X = inX2
                .Points(4).Y = inY2
            End With
            LocateHandles()
        End Sub

        Public Overrides Sub Move(ByVal Dx As Double, ByVal Dy As Double, ByVal Dz As Double)
            ' Only X and Y are applied to the callout, and the handles are relocated so they stay
            ' on the moved points.
            myCO.Move(Dx, Dy)
            LocateHandles()
        End Sub

#End Region

#End Region

#Region "Drawing And Location"

        ''' <summary>
        ''' Respond to Mouse Move
        ''' </summary>
        ''' <param name="inArgs"></param>
        ''' <param name="inDrawMode"></param>
        ''' <remarks></remarks>
        Public Overrides Sub OnMouseMove(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)

            'Determine a Right or Left Shift for the End Points
            Dim y1 As Double = myCO.Points(3).DistanceFromPoint(myCO.Points(1))
            ' Both distances are measured before the base call, so they hold the offsets the dots
            ' had before this drag step.
            Dim y2 As Double = myCO.Points(4).DistanceFromPoint(myCO.Points(2))

            'Handle Standard Actions
            Call MyBase.OnMouseMove(inArgs, inDrawMode)

            'Check The Index
            Dim r As Integer = Me.SizingHandles.SelectedIndex
            If r >= 0 Then
                With myCO.Points
                    Dim ln As New cLine2D(.Points(3), .Points(4))
                    ' Only handle index 0 re-measures y1 from the dragged positions. Any other
                    ' handle keeps the old distance, so dragging the base line carries the dot
                    ' along at its previous offset.
                    If r = 0 Then
                        y1 = myCO.Points(3).DistanceFromPoint(myCO.Points(1))
                    End If
                    Select Case ln.CheckPointStatus(.Points(1))
                        Case PointLineChecks.RightHand
                            y1 = -y1
                        Case PointLineChecks.OnLine, PointLineChecks.OnCollinear
                            y1 = xApp.App.Tol.PointMerge * 100
                    End Select
                    .Points(1) = ln.GetNomalPoint(0, y1)
                    ' Same rule for y2 with handle index 1, and point 2 then uses parameter 1 of
                    ' the same line.
                    If r = 1 Then
                        y2 = myCO.Points(4).DistanceFromPoint(myCO.Points(2))
                    End If
                    Select Case ln.CheckPointStatus(.Points(2))
                        Case PointLineChecks.RightHand
                            y2 = -y2
                        Case PointLineChecks.OnLine, PointLineChecks.OnCollinear
                            y2 = xApp.App.Tol.PointMerge * 100
                    End Select
                    .Points(2) = ln.GetNomalPoint(1, y2)
                End With
                LocateHandles()
            End If
        End Sub

        ''' <summary>
        ''' Draw the object
        ''' </summary>
        ''' <param name="inPaper"></param>
        ''' <param name="inViewer"></param>
        Public Overrides Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As LorvoLix.Gr2D.cGraphicViewerGDI)
            Dim xyz As New cLine2D(Me.myCO.Points(3), Me.myCO.Points(4))
            If myAutoDim Then
                ' For example, a length of 25 with myScaleFact 2 passes 50 to FormatValue with
                ' myDimType.
                Dim dbm As Double = xyz.Length * myScaleFact
                myCO.TextPt.Text = xApp.FormatValue(dbm, myDimType)
            End If
            If Selected Then
                ' While selected, the callout's own text is hidden and the overlay shows it
                ' instead. The overlay sits at the horizontal middle and the Y1 edge of the text's
                ' drawn rectangle, rotated to the line's angle.
                myCO.TextPt.Alive = Me.myText.ShowTextBox
                myCO.TextPt.TextProps.Visible = False
                myCO.Draw2D(inPaper, inViewer)
                myText.Selected = True
                myText.Caption = Me.myCO.TextPt.Text
                myText.TextProperties = Me.TextProperties
                myText.Location = New sPoint2D(myCO.TextPt.DrawnRect.GetMidX, myCO.TextPt.DrawnRect.Y1)
                myText.Angle = xyz.AngleDeg
                Me.myText.Draw2D(inPaper, inViewer)
                ' Handles are not relocated here; their positions come from the LocateHandles
                ' calls in Move, SizeByRefLine and OnMouseMove.
                Me.SizingHandles.SetVisible(True)
                Me.SizingHandles.Draw2D(inPaper, inViewer)
            Else
                ' Unselected drawing restores the callout's text and pushes this entity's draw and
                ' text properties onto the callout before drawing it.
                myCO.TextPt.TextProps.Visible = True
                myCO.DrawProperties = DrawProperties
                myCO.TextProperties = Me.TextProperties
                myCO.Draw2D(inPaper, inViewer)
                Me.SizingHandles.SetVisible(False)
            End If
        End Sub

#End Region

#Region "Property Information"

        Public Class PropertyNameSorter : Inherits cPropertyNameSorterBase
        End Class

        ''' <summary>
        ''' The nested attributes return cGrEntCOTwoDotCall from MyType, tying each base attribute
        ''' to this entity.
        ''' </summary>
        Public Class cDescriptionAttribute : Inherits cDescriptionAttributeBase
            Protected Overrides ReadOnly Property MyType() As System.Type
                Get
                    Return GetType(cGrEntCOTwoDotCall)
                End Get
            End Property
            Public Sub New(ByVal Description As String)
                MyBase.New(Description)
            End Sub
        End Class

        Public Class cCategoryAttribute : Inherits cCategoryAttributeBase
            Protected Overrides ReadOnly Property MyType() As System.Type
                Get
                    Return GetType(cGrEntCOTwoDotCall)
                End Get
            End Property
            Public Sub New(ByVal CategoryData As String)
                MyBase.New(CategoryData)
            End Sub
        End Class

        Public Class cDisplayNameAttribute : Inherits cDisplayNameAttributeBase
            Protected Overrides ReadOnly Property MyType() As System.Type
                Get
                    Return GetType(cGrEntCOTwoDotCall)
                End Get
            End Property
            Public Sub New(ByVal DisplayText As String)
                MyBase.New(DisplayText)
            End Sub
        End Class

        Public Class cUserTableAttribute : Inherits cUserTableAttributeBase
            Protected Overrides ReadOnly Property MyType() As System.Type
                Get
                    Return GetType(cGrEntCOTwoDotCall)
                End Get
            End Property
            Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean, Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
                MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
            End Sub
        End Class

        Private Const CategoryParameters As String = "Parameters\4"

#End Region

    End Class

End Namespace
