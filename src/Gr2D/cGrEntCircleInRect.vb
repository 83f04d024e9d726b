' Draws a circle inside a dashed helper rectangle of type cGrEntRectangle. The rectangle holds the
' shape's centre, its size and its sizing handles, and Draw2D works out the radius again on every
' call as half the shorter side. Moves, rotations, scaling, mirroring, mouse moves and resizing go
' to the rectangle first and then to the base entity. Draw2D also copies the rectangle's centre
' into myX0 and myY0. SelectInRectangle, UpdateBounds, GetPolygons and WriteToXML read those
' cached values together with myR, so they show the shape as it was at the last draw.
Option Compare Text
Imports System.ComponentModel
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
Namespace Gr2D
'-----------------------------------------------------------------------------------------------------------------------
'-----------------------------------------------------------------------------------------------------------------------
'-----------------------------------------------------------------------------------------------------------------------
<cClassID("2b6f2a43-79a9-4238-a4ad-6c7ac78b9bb7")> _
<TypeConverter(GetType(cGrEntCircleInRect.PropertyNameSorter))> _
Public Class cGrEntCircleInRect : Inherits cGraphicEntity

    Private Const CategoryParameters = "Parameters\4"

    ''' <summary>
    ''' One-shot flag: SizeByRefLine sets it, and Draw2D clears it after drawing the rectangle
    ''' outline once.
    ''' </summary>
    Private myShowRect As Boolean
    ''' <summary>
    ''' Holds the centre (X0, Y0), the width and the height. The code treats X0, Y0 as the circle's
    ''' centre, not as a corner.
    ''' </summary>
    Private myRect As cGrEntRectangle
    ''' <summary>
    ''' Derived radius. Draw2D overwrites it from the rectangle on each draw, so between a resize
    ''' and the next draw it can be stale.
    ''' </summary>
    Private myR As Double

    Public Sub New()
        Me.New(True)
    End Sub
    ''' <summary>
    ''' With DoInitialize False, Initialize is skipped, so the class codes, the ID, the rectangle's
    ''' styles and the shared sizing handles stay unset until the caller runs Initialize.
    ''' </summary>
    Public Sub New(ByVal DoInitialize As Boolean)
        MyBase.New()
        myRect = New cGrEntRectangle(0, 0, 0, 0)
        If DoInitialize Then Initialize()
    End Sub
    ''' <summary>
    ''' Clones the rectangle and points SizingHandles at the clone's handles, so dragging the copy's
    ''' handles does not move the original.
    ''' </summary>
    Public Sub New(ByVal value As cGrEntCircleInRect)
        MyBase.New(value)
        myRect = CType(value.myRect.Clone, cGrEntRectangle) : myR = value.myR : myShowRect = value.myShowRect
        SizingHandles = myRect.SizingHandles
    End Sub

    Public Sub New(ByVal inX As Double, ByVal inY As Double, ByVal inR As Double)
        MyBase.new()
        ' The side is 2 * inR, so Draw2D's Min(width, height) / 2 gives inR back; for example inR
        ' = 3 gives a 6 by 6 rectangle and a radius of 3.
        myRect = New cGrEntRectangle(inX, inY, 2 * inR, 2 * inR)
        myX0 = inX : myY0 = inY
        Initialize()
        ' Set after Initialize, so the radius is known before the first draw.
        myR = inR
    End Sub

    Public Sub Initialize()
        MyBase.Initialize()
        ClassCode = "Circle" : ClassName = "GrEntCircleInRect" : XMLTag = "CircleInRect"
        IDName = xApp.GenerateUniqueObjectID(Me)
        myRect.SelectedDrawProps = New sDrawProperties(System.Drawing.Color.Green, 1)
        myRect.DrawProperties = New sDrawProperties(System.Drawing.Color.Blue, 1)
        myRect.LineStyle = System.Drawing.Drawing2D.DashStyle.Dash
        ' The rectangle's sizing handles are this entity's, so the viewer finds and drags them.
        SizingHandles = myRect.SizingHandles
    End Sub

    Overrides Function Clone() As cModelBase
        ' The copy constructor gives the new instance its own copy of the rectangle.
        Return New cGrEntCircleInRect(Me)
    End Function

    ''' <summary>
    ''' Setting Selected is passed on to the rectangle too, so its selected look and its handles
    ''' follow the circle's state.
    ''' </summary>
    Public Overrides Property Selected() As Boolean
        Get
            Return MyBase.Selected
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Selected = Value
            myRect.Selected = Value
        End Set
    End Property

    ''' <summary>
    ''' The bounds come from the rectangle, not from the circle, and the result is also stored in
    ''' the base property before it is returned.
    ''' </summary>
    Public Overrides Property ProjectedBounds() As sBounds2D
        Get
            Dim myBounds As New sBounds2D(0)
            myRect.UpdateBounds(myBounds, True)
            MyBase.ProjectedBounds = myBounds
            Return myBounds
        End Get
        Set(ByVal Value As sBounds2D)
            MyBase.ProjectedBounds = Value
        End Set
    End Property


    Public Overrides Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI)

        Dim myDrawProps As sDrawProperties
        Dim myPen As System.Drawing.Pen
        Dim myBrush As System.Drawing.Brush
        Dim myEllipseDevice As System.Drawing.RectangleF

        Dim myHeight As Double = myRect.Height
        Dim myWidth As Double = myRect.Width
        Dim myDx As Double = myRect.X0
        Dim myDy As Double = myRect.Y0

        ' Example: width 10 and height 6 give myR = 3, and the circle fits the shorter side.
        myR = Math.Min(myWidth, myHeight) / 2

        ' Circles smaller than the tolerance are not drawn at all, and myX0 and myY0 are not
        ' updated either.
        If myR < xApp.App.Tol.MinLength Then Exit Sub

        ' Example: centre (5, 5) and myR = 3 give a box from (2, 2) to (8, 8) in projected units.
        Dim myX1 As Double = myDx - myR
        Dim myY1 As Double = myDy - myR
        Dim myX2 As Double = myDx + myR
        Dim myY2 As Double = myDy + myR
        myX0 = myRect.X0 : myY0 = myRect.Y0
        With inViewer
            ' The top-left device corner uses X1 and Y2, the larger projected y, and the height is
            ' measured toward Y1. This gives a positive size when the device y axis runs opposite
            ' to projected y.
            myEllipseDevice.X = .ProjectedToDeviceX(myX1)
            myEllipseDevice.Y = .ProjectedToDeviceY(myY2)
            myEllipseDevice.Width = .ProjectedToDeviceX(myX2) - myEllipseDevice.X
            myEllipseDevice.Height = .ProjectedToDeviceY(myY1) - myEllipseDevice.Y
        End With

        myDrawProps = Me.DrawProperties

        myPen = myDrawProps.GetPen

        If myDrawProps.Filled Then
            myBrush = myDrawProps.GetBrush
            inPaper.FillEllipse(myBrush, myEllipseDevice)
            myBrush.Dispose()
        End If
        If myDrawProps.Outlined Then
            inPaper.DrawEllipse(myPen, myEllipseDevice)
        End If
        myPen.Dispose()
        'Draw rect outline if value is set to true
        myRect.Selected = Selected
        ' The outline shows while the entity is selected, or on the first draw after a resize.
        ' Clearing the flag afterwards hides it on later draws.
        If myShowRect Or Selected Then
            myRect.OutLined = True
            myRect.Draw2D(inPaper, inViewer)
            myShowRect = False
        End If
    End Sub

    ''' <summary>
    ''' Both are moved so that the rectangle, which Draw2D reads for the centre, and the base
    ''' position stay together.
    ''' </summary>
    Public Overrides Sub Move(ByVal Dx As Double, ByVal Dy As Double, ByVal Dz As Double)
        myRect.Move(Dx, Dy, Dz)
        MyBase.Move(Dx, Dy, Dz)
    End Sub

    ''' <summary>
    ''' Only the rectangle is resized. The circle's radius and centre follow on the next Draw2D,
    ''' which also shows the outline once.
    ''' </summary>
    Public Overrides Sub SizeByRefLine(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double, Optional ByVal LockAspect As Boolean = True)
        myRect.SizeByRefLine(inX1, inY1, inX2, inY2)
        myShowRect = True
    End Sub

    Public Overrides Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean
        ' Handles are only tested while they are visible. A hit on a handle selects the entity
        ' even when the point lies outside the circle.
        If myRect.SizingHandles.Item(0).Visible Then
            myRect.SizingHandles.SelectAtPoint(inX, inY)
        End If
        If Not myRect.SizingHandles.SelectedHandle Is Nothing Then
            Selected = True
            Return True
        End If
        ' Distance from the rectangle's centre, tested against the radius from the last draw.
        ' Example: centre (0, 0), myR = 3 and a click at (2, 2) give about 2.83, which selects. If
        ' nothing is hit, the function returns its default of False.
        Dim myDist As Double = Math.Sqrt(Math.Pow((inX - myRect.X0), 2) + Math.Pow((inY - myRect.Y0), 2))
        If myDist < myR Then
            Selected = True
            Return True
        End If
    End Function

    Public Overrides Function SelectInRectangle(ByVal inX1 As Double, ByVal inY1 As Double, _
                                              ByVal inX2 As Double, ByVal inY2 As Double) As Boolean
        ' The circle must lie wholly inside the window, which is taken as inX1 <= inX2 and inY1 <=
        ' inY2. Example: centre (5, 5) and myR = 3 need inX1 <= 2 and inX2 >= 8.
        Dim myBounds As New sBounds2D(myX0 - myR, myY0 - myR, myX0 + myR, myY0 + myR)
        If myBounds.MinX >= inX1 And myBounds.MaxX <= inX2 Then
            If myBounds.MinY >= inY1 And myBounds.MaxY <= inY2 Then
                Selected = True : Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Mouse moves go to the rectangle, so handle drags and moves change its size or centre, and
    ''' the circle takes the change on the next draw.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
        myRect.OnMouseMove(inArgs, inDrawMode)
    End Sub

    Public Overrides Sub UpdateBounds(ByRef inBound As sBounds2D, Optional ByVal ReCompute As Boolean = True)
        ' The square around the cached centre and radius is merged into the caller's running
        ' bounds.
        Dim myBounds As New sBounds2D(myX0 - myR, myY0 - myR, myX0 + myR, myY0 + myR)
        inBound.Update(myBounds)
    End Sub
    '-----------------------------------------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------------------------------------
    Public Overrides Function GetPolygons() As cPolygons2D
        ' The circle at the last drawn centre and radius is converted with cCircle2D and
        ' cPolygon2D. The result goes in slot 1 of a one-element cPolygons2D, which is indexed
        ' from 1 here.
        Dim myArc2D As New cCircle2D(myR, myX0, myY0)
        Dim myPoly As New cPolygon2D(myArc2D, 31)
        Dim myPolys2D As New cPolygons2D(1)
        myPolys2D(1) = myPoly
        Return myPolys2D
    End Function
    '-----------------------------------------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Writes Graphic Entity as XML
    ''' </summary>
    ''' <param name="inFile"></param>
    ''' <param name="inTabs"></param>
    ''' <remarks></remarks>
    Public Overrides Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)
        ' The cached centre is copied into the global transform's offsets before TransformsGlobal
        ' is written, so the saved transform carries the position. The radius is not written,
        ' because it comes back from Width and Height.
        myTransGlobal.Dx = myX0 : myTransGlobal.Dy = myY0
        With inFile
            .WriteNodeStart(Me.XMLTag, inTabs)
            .WriteValueLine("Caption", Me.Caption, inTabs + 1)
            .WriteValueLine("Width", myRect.Width, inTabs + 1)
            .WriteValueLine("Height", myRect.Height, inTabs + 1)
            If Me.ZOrder <> 0 Then .WriteValueLine("ZOrder", ZOrder, inTabs + 1)
            Me.DrawProperties.WriteToXML(inFile, inTabs + 1)
            Me.TransformsGlobal.WriteToXML(inFile, inTabs + 1)
            .WriteNodeEnd(Me.XMLTag, inTabs)
        End With
    End Sub
    '-----------------------------------------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub RotateZ(ByVal Angle As Double)
        ' The rectangle is rotated first so that its handles and centre match the base entity's
        ' rotation.
        myRect.RotateZ(Angle)
        MyBase.RotateZ(Angle)
    End Sub
    '-----------------------------------------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub RotateZLocal(ByVal Angle As Double)
        myRect.RotateZLocal(Angle)
        MyBase.RotateZLocal(Angle)
    End Sub
    '-----------------------------------------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub Scale(ByVal Sx As Double, ByVal Sy As Double, ByVal Sz As Double)
        ' Scaling the rectangle changes its width and height, and therefore the radius worked out
        ' at the next draw.
        myRect.Scale(Sx, Sy, Sz)
        MyBase.Scale(Sx, Sy, Sz)
    End Sub
    Public Overrides Sub MirrorXGlobal()
        ' The rectangle holds the centre, so it is mirrored too and both centres go across the x axis.
        myRect.MirrorXGlobal() : myRect.Y0 = -myRect.Y0 : myY0 = -myY0
        MyBase.MirrorXGlobal()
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
    ''' Each nested attribute class only passes its argument to its base and reports
    ''' cGrEntCircleInRect through MyType.
    ''' </summary>
    Public Class cDescriptionAttribute
        Inherits cDescriptionAttributeBase
        Public Sub New(ByVal Description As String)
            MyBase.new(Description)
        End Sub
        Protected Overrides ReadOnly Property MyType() As System.Type
            Get
                Return GetType(cGrEntCircleInRect)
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
                Return GetType(cGrEntCircleInRect)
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
                Return GetType(cGrEntCircleInRect)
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
                Return GetType(cGrEntCircleInRect)
            End Get
        End Property
    End Class
#End Region
End Class
End Namespace
