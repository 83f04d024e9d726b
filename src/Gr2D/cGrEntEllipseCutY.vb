' Models an elliptical arc whose sweep grows or shrinks with a cut offset, held as a dashed guide
' rectangle (myRect) plus a polygon mesh approximating the arc. Size and position live in myRect
' and the cut in myCutX. GenerateMesh rebuilds the polygon from these after sizing, scaling and
' each mouse drag, while moves and rotations are forwarded to both the rectangle and the base
' entity. Selection checks the rectangle's handles before the body, and the nested attribute
' classes tie property-grid metadata to this type.
Option Compare Text

Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
''' <summary>
''' Define an ellipse by a rectangle, and a chop in the Y direction
''' </summary>
<cClassID("b0d04226-d704-4acc-a77a-0ca2e35a623d")>
<TypeConverter(GetType(cGrEntEllipseCutY.PropertyNameSorter))>
Public Class cGrEntEllipseCutY : Inherits cGraphicEntity
#Region "variables"
  'reuse a graphic entity to do the drawing of the chop
  Private myRect As cGrEntRectangle
  ''' <summary>
  ''' Cut offset stored as a fraction of the rectangle width; the five-argument constructor divides
  ''' the absolute cut by the width, so a cut of 1 on a width of 4 is stored as 0.25.
  ''' </summary>
  Private myCutX As Double  'range from -0.5 to 0.5
  Private Const CategoryParameters As String = "Parameters\4"
#End Region

#Region "creation"
  Public Sub New()
    Me.New(True)
  End Sub
  ''' <summary>
  ''' The rectangle is created whether or not Initialize runs, so GenerateMesh and Draw2D have a
  ''' myRect to read even when initialization is left to the caller.
  ''' </summary>
  Public Sub New(ByVal DoInitialize As Boolean)
    MyBase.New()
    myRect = New cGrEntRectangle(0, 0)
    If DoInitialize Then Initialize()
  End Sub
  ''' <summary>
  ''' Only the base is built from value; myRect is not assigned here.
  ''' </summary>
  Public Sub New(ByVal value As cGrEntEllipseCutY)
    MyBase.New(value)
  End Sub
  ''' <summary>
  ''' Builds the guide rectangle at (inX0, inY0) with size inW by inH, converts the absolute cut to
  ''' a width fraction, then generates the mesh; with inW zero the Double division gives infinity or
  ''' NaN rather than an exception.
  ''' </summary>
  Public Sub New(ByVal inX0 As Double, ByVal inY0 As Double, ByVal inW As Double, ByVal inH As Double, ByVal inCutX As Double)
    MyBase.New()
    myRect = New cGrEntRectangle(inX0, inY0, inW, inH)
    myCutX = inCutX / inW
    Initialize()
    GenerateMesh()
    'the mesh is already positioned so the origin is at the location of the cutrect
  End Sub
  Public Sub Initialize()
    ClassCode = "Ellipse"
    ClassName = "GrEntEllipseCutY"
    XMLTag = "EllipseCutY"
    IDName = xApp.GenerateUniqueObjectID(Me)
    myRect.SelectedDrawProps = New sDrawProperties(Color.Green, 1, Color.Gray, True, False)
    myRect.DrawProperties = New sDrawProperties(Color.Blue, 1, Color.Gray, True, False)
    myRect.LineStyle = DashStyle.Dash
  End Sub
  Public Overrides Function Clone() As ZENLELIX.ZENLELIXCommon.cModelBase
    ' Passes the cut back as an absolute length, myCutX times Width, which the constructor divides
    ' by Width again, so 0.25 on a width of 4 goes out as 1 and comes back as 0.25.
    Dim value As cBaseObject = New cGrEntEllipseCutY(myRect.X0, myRect.Y0, myRect.Width, myRect.Height, myCutX * myRect.Width)
    Dim source As cBaseObject = Me
    xApp.CloneObject(source, value)
    Return value
  End Function
#End Region

#Region "methods"
  Private Function GenerateMesh() As Boolean
    '**use graphicspath to do the work of ellipses
    Dim arr(0) As sPoint2D
    Dim aPath As GraphicsPath = New GraphicsPath
    Dim H As Double = myRect.Height
    Dim W As Double = myRect.Width
    Dim Tol As Double = xApp.App.Tol.GDIShapeFactor
    'adjust startangle and sweep angle for CutX
    Dim R As Double = (H + W) / 4
    Dim ang As Double
    Dim StartAngle As Double
    Dim SweepAngle As Double
    Dim X0 As Double = -1 * (0.5 * W)
    Dim Y0 As Double = -1 * (0.5 * H)
    If myCutX = 0 Then
      'center of start is at 9 o'clock position, and sweep angle is 180, center at 6 o'clock, sweep angle 180
      StartAngle = 270
      SweepAngle = 180
    ElseIf myCutX < 0 Then
      ' A negative cut widens the arc: asin(1 / 1.5) is about 41.8, so StartAngle becomes about
      ' 228.2 and SweepAngle about 263.6. If the cut length exceeds R, Math.Asin returns NaN and
      ' both angles become NaN.
      ang = System.Math.Asin(System.Math.Abs(myCutX * W) / R) * xApp.PI180
      StartAngle = 270 - ang
      SweepAngle = 180 + 2 * ang
    Else
      ' A positive cut narrows the arc symmetrically about 270: with the same numbers StartAngle
      ' is about 311.8 and SweepAngle about 96.4.
      ang = System.Math.Asin(System.Math.Abs(myCutX * W) / R) * xApp.PI180
      StartAngle = 270 + ang
      SweepAngle = 180 - 2 * ang
    End If
    ' The arc is laid out centred on the origin with every coordinate multiplied by Tol, and the
    ' same Tol is handed to the cPolygon2D constructor.
    aPath.AddArc(CSng(X0 * Tol), CSng(Y0 * Tol), CSng(W * Tol), CSng(H * Tol), CSng(StartAngle), CSng(SweepAngle))
    'that's just about the whole job
    'make the polygon, then add to myPgs
    myY0 = myRect.Y0
    myX0 = myRect.X0
    Dim aPg As New cPolygon2D(aPath, Tol)
    aPath.Dispose()
    ' Rotating by the local Rz before the move turns the polygon about its centre, then places it
    ' at the rectangle's X0, Y0.
    aPg.Rotate(TransformsLocal.Rz)
    aPg.Move(myX0, myY0)
    ' InitializeMesh runs before the new polygon is added; every size change calls GenerateMesh,
    ' so the mesh is rebuilt from myRect rather than edited.
    InitializeMesh()
    AddToPolygons(aPg)
    Return False
  End Function
  Public Overrides Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI)
    MyBase.Draw2D(inPaper, inViewer)
    ' The origin is re-read from myRect on each draw, keeping myX0 and myY0 in step after the
    ' rectangle has moved.
    myX0 = myRect.X0
    myY0 = myRect.Y0
    myRect.Selected = Selected
    ' The dashed guide rectangle is drawn only while the entity is selected.
    If Selected Then myRect.Draw2D(inPaper, inViewer)
  End Sub
  Public Overrides Sub SizeByRefLine(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double, Optional ByVal LockAspect As Boolean = True)
    ' LockAspect is ignored; the rectangle is always sized with its aspect locked, then the mesh
    ' follows.
    myRect.SizeByRefLine(inX1, inY1, inX2, inY2, True)
    GenerateMesh()
  End Sub
  Public Overrides Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean
    'turn off all handles
    myRect.Selected = False
    Dim result As Boolean
    ' Handle hits take priority over hits on the arc; only the visibility of handle 0 decides
    ' whether the handles are tested.
    If myRect.SizingHandles(0).Visible Then myRect.SizingHandles.SelectAtPoint(inX, inY)
    If Not (myRect.SizingHandles.SelectedHandle Is Nothing) Then
      'turn on this entity
      Selected = True 'this automatically turns on all handles for the polygons
      result = True
    ElseIf MyBase.SelectAtPoint(inX, inY) Then
      'turn on this entity
      Selected = True 'this automatically turns on all handles for the polygons
      result = True
    Else
      ' Neither a handle nor the body was hit, so the function returns its default False.
      Exit Function
    End If
    Return result
  End Function
  Public Overrides Sub OnMouseMove(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
    Dim flag As Boolean = False
    ' The rectangle processes the drag first; any selected handle is then pinned to the cursor and
    ' the mesh regenerated on every move.
    myRect.OnMouseMove(inArgs, inDrawMode)
    For i As Integer = 0 To myRect.SizingHandles.Count - 1
      If myRect.SizingHandles(i).Selected Then
        myRect.SizingHandles(i).SetPosition(inArgs.X, inArgs.Y)
        flag = True
      End If
    Next i
    GenerateMesh()
  End Sub
  Public Overrides Sub WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer)
    'write out the items to the file; be sure to call at the end of the child class
    myTransGlobal.Dx = myX0
    myTransGlobal.Dy = myY0
    With inFile
      .WriteNodeStart(XMLTag, inTabs)
      .WriteValueLine("Caption", Caption, inTabs + 1)
      .WriteValueLine("Width", myRect.Width, inTabs + 1)
      .WriteValueLine("Height", myRect.Height, inTabs + 1)
      ' CutX is written as the stored width fraction, not the absolute length the five-argument
      ' constructor takes.
      .WriteValueLine("CutX", myCutX, inTabs + 1)
      If ZOrder <> 0 Then
        .WriteValueLine("ZOrder", CDbl(ZOrder), inTabs + 1)
      End If
      DrawProperties.WriteToXML(inFile, inTabs + 1)
      TransformsGlobal.WriteToXML(inFile, inTabs + 1)
      .WriteNodeEnd(XMLTag, inTabs)
    End With
  End Sub
#End Region

#Region "transformations"
  Public Overrides Sub RotateZ(ByVal Angle As Double)
    ' Rotations and moves go to both the rectangle and the base entity so the guide and the mesh
    ' stay together.
    myRect.RotateZ(Angle)
    MyBase.RotateZ(Angle)
  End Sub
  Public Overrides Sub Scale(ByVal Sx As Double, ByVal Sy As Double, ByVal Sz As Double)
    myRect.Scale(Sx, Sy, Sz)
    ' Scaling changes only the rectangle; the mesh is regenerated from its new size rather than
    ' scaled.
    GenerateMesh()
  End Sub
  Public Overrides Sub Move(ByVal Dx As Double, ByVal Dy As Double, ByVal Dz As Double)
    myRect.Move(Dx, Dy, Dz)
    MyBase.Move(Dx, Dy, Dz)
  End Sub
  Public Overrides Sub RotateZLocal(ByVal Angle As Double)
    myRect.RotateZLocal(Angle)
    MyBase.RotateZLocal(Angle)
  End Sub
#End Region
#Region "Properties Explorer cEntity using PropertyGrid"
  Public Class PropertyNameSorter : Inherits cPropertyNameSorterBase
  End Class
  Public Class cDescriptionAttribute : Inherits cDescriptionAttributeBase
    Public Sub New(ByVal Description As String)
      MyBase.New(Description)
    End Sub
    ''' <summary>
    ''' Each nested attribute reports cGrEntEllipseCutY as its owner type, so its base class
    ''' resolves descriptions, categories, display names and table fields against this class.
    ''' </summary>
    Protected Overrides ReadOnly Property MyType() As System.Type
      Get
        Return GetType(cGrEntEllipseCutY)
      End Get
    End Property
  End Class
  Public Class cCategoryAttribute : Inherits cCategoryAttributeBase
    Public Sub New(ByVal CategoryData As String)
      MyBase.New(CategoryData)
    End Sub
    Protected Overrides ReadOnly Property MyType() As System.Type
      Get
        Return GetType(cGrEntEllipseCutY)
      End Get
    End Property
  End Class
  Public Class cDisplayNameAttribute : Inherits cDisplayNameAttributeBase
    Public Sub New(ByVal DisplayText As String)
      MyBase.New(DisplayText)
    End Sub
    Protected Overrides ReadOnly Property MyType() As System.Type
      Get
        Return GetType(cGrEntEllipseCutY)
      End Get
    End Property
  End Class
  Public Class cUserTableAttribute : Inherits cUserTableAttributeBase
    Public Sub New(ByVal DefaultUserFieldName As String, ByVal ShowField As Boolean _
                   , Optional ByVal RepeatFieldAtTableBreaks As Boolean = False)
      MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
    End Sub
    Protected Overrides ReadOnly Property MyType() As System.Type
      Get
        Return GetType(cGrEntEllipseCutY)
      End Get
    End Property
  End Class
#End Region

End Class
End Namespace
