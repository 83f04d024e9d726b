' Models a full ellipse inscribed in a dashed guide rectangle (myRect), with a polygon mesh
' approximating the outline. The rectangle holds size and position; GenerateMesh rebuilds the mesh
' from it after sizing, scaling and each mouse drag, while moves and rotations go to both the
' rectangle and the base entity. The entity shares the rectangle's sizing-handle collection, so
' dragging a handle reshapes the rectangle first and the ellipse after it. After SizeByRefLine the
' rectangle is shown for one draw even when the entity is not selected.
Option Compare Text

Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
''' <summary>
''' Define an ellipse bounded by a rectangle
''' </summary>
<cClassID("4d464cb9-0e4a-4891-894d-b62eff0164ef")>
<TypeConverter(GetType(cGrEntEllipseInRect.PropertyNameSorter))>
Public Class cGrEntEllipseInRect : Inherits cGraphicEntity
#Region "variables"
  'reuse a graphic entity to do the drawing of the bounding rectangle
  Private myRect As cGrEntRectangle
  ''' <summary>
  ''' One-shot flag: set by SizeByRefLine and cleared by the next Draw2D, so the guide rectangle
  ''' shows for exactly one draw after sizing.
  ''' </summary>
  Private myShowRect As Boolean
  Private Const CategoryParameters As String = "Parameters\4"

#End Region

#Region "creation"
  Public Sub New()
    Me.New(True)
  End Sub
  ''' <summary>
  ''' myRect is created only when DoInitialize is True, because Initialize reads it.
  ''' </summary>
  Public Sub New(ByVal DoInitialize As Boolean)
    MyBase.New()
    If DoInitialize Then
      myRect = New cGrEntRectangle(0, 0)
      Initialize()
    End If
  End Sub
  ''' <summary>
  ''' Only the base is built from value; myRect is not assigned here.
  ''' </summary>
  Public Sub New(ByVal value As cGrEntEllipseInRect)
    MyBase.New(value)
  End Sub
  ''' <summary>
  ''' inW and inH size the bounding rectangle, and the mesh is generated at once so the entity can
  ''' be drawn right after construction.
  ''' </summary>
  Public Sub New(ByVal inW As Double, ByVal inH As Double)
    MyBase.New()
    'create the bounding rectangle
    myRect = New cGrEntRectangle(inW, inH)
    Initialize()
    GenerateMesh()
  End Sub
  Public Sub Initialize()
    ClassCode = "Ellipse"
    ClassName = "GrEntEllipseInRect"
    IDName = xApp.GenerateUniqueObjectID(Me)
    XMLTag = "EllipseInRect"
    myRect.SelectedDrawProps = New sDrawProperties(Color.Green, 1, Color.Gray, True, False)
    myRect.DrawProperties = New sDrawProperties(Color.Blue, 1, Color.Gray, True, False)
    myRect.LineStyle = DashStyle.Dash
    ' The rectangle's sizing handles are this entity's, so the viewer finds and drags them.
    SizingHandles = myRect.SizingHandles
  End Sub

  Public Overrides Function Clone() As ZENLELIX.ZENLELIXCommon.cModelBase
    ' Starts from a zero-sized instance, which already has its own rectangle and mesh, and hands
    ' both objects to xApp.CloneObject.
    Dim value As cBaseObject = New cGrEntEllipseInRect(0, 0)
    Dim source As cBaseObject = Me
    xApp.CloneObject(source, value)
    Return value
  End Function
#End Region

#Region "methods"
  Private Sub GenerateMesh()
    Dim aPath As GraphicsPath = New GraphicsPath
    ' The ellipse is laid out centred on the origin: for a 4 by 2 rectangle the path box runs from
    ' (-2, -1) to (2, 1) before multiplying by Tol, which is passed again to cPolygon2D.
    Dim X0 As Double = -1 * (0.5 * myRect.Width)
    Dim Y0 As Double = -1 * (0.5 * myRect.Height)
    Dim Tol As Double = xApp.App.Tol.GDIShapeFactor
    aPath.AddEllipse(CSng(X0 * Tol), CSng(Y0 * Tol), CSng(myRect.Width * Tol), CSng(myRect.Height * Tol))
    Dim aPg As New cPolygon2D(aPath, Tol)
    aPath.Dispose()
    'that's just about the whole job
    'make the polygon, then add to myPgs
    myX0 = myRect.X0
    myY0 = myRect.Y0
    ' Rotating before moving turns the polygon about its centre, then places it at the rectangle's
    ' X0, Y0 held in myX0 and myY0.
    aPg.Rotate(TransformsLocal.Rz)
    aPg.Move(myX0, myY0)
    ' InitializeMesh runs before the new polygon is added; the mesh is rebuilt from myRect on each
    ' call rather than edited.
    InitializeMesh()
    AddToPolygons(aPg)
  End Sub
  Public Overrides Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI)
    MyBase.Draw2D(inPaper, inViewer)
    myRect.Selected = Selected
    ' When Selected and myShowRect are both True the rectangle is drawn twice in one pass.
    If Selected Then myRect.Draw2D(inPaper, inViewer)
    If myShowRect Then myRect.Draw2D(inPaper, inViewer)
    ' Cleared here so the rectangle shown after sizing disappears on the next draw unless the
    ' entity is selected.
    myShowRect = False
  End Sub
  Public Overrides Sub SizeByRefLine(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inX2 As Double, ByVal inY2 As Double, Optional ByVal LockAspect As Boolean = True)
    ' LockAspect is ignored; the rectangle is always sized with its aspect locked before the mesh
    ' is rebuilt.
    myRect.SizeByRefLine(inX1, inY1, inX2, inY2, True)
    GenerateMesh()
    myShowRect = True
  End Sub
  Public Overrides Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean
    'turn off all handles
    myRect.Selected = False
    Dim result As Boolean
    ' IsAnyVisible keeps handles out of hit testing while they are hidden; a handle hit wins over
    ' a hit on the ellipse body.
    If myRect.SizingHandles.IsAnyVisible Then myRect.SizingHandles.SelectAtPoint(inX, inY)
    If Not (myRect.SizingHandles.SelectedHandle Is Nothing) Then
      'turn on this entity
      Selected = True 'this automatically turns on all handles for the polygons
      result = True
    ElseIf MyBase.SelectAtPoint(inX, inY) Then
      'turn on this entity
      Selected = True 'this automatically turns on all handles for the polygons
      result = True
    Else
      ' No hit, so the function returns its default False.
      Exit Function
    End If
    Return result
  End Function
  Public Overrides Sub OnMouseMove(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
    Dim flag As Boolean = False
    ' The rectangle processes the drag first, then any selected handle is pinned to the cursor and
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
    ' Rotations and moves are applied to both the rectangle and the base entity so guide and mesh
    ' move together.
    myRect.RotateZ(Angle)
    MyBase.RotateZ(Angle)
  End Sub
  Public Overrides Sub Scale(ByVal Sx As Double, ByVal Sy As Double, ByVal Sz As Double)
    ' Scaling touches only the rectangle; the mesh is rebuilt from its new size.
    myRect.Scale(Sx, Sy, Sz)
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
    ''' Each nested attribute reports cGrEntEllipseInRect as its owner type, so its base class
    ''' resolves property-grid metadata against this class.
    ''' </summary>
    Protected Overrides ReadOnly Property MyType() As System.Type
      Get
        Return GetType(cGrEntEllipseInRect)
      End Get
    End Property
  End Class
  Public Class cCategoryAttribute : Inherits cCategoryAttributeBase
    Public Sub New(ByVal CategoryData As String)
      MyBase.New(CategoryData)
    End Sub
    Protected Overrides ReadOnly Property MyType() As System.Type
      Get
        Return GetType(cGrEntEllipseInRect)
      End Get
    End Property
  End Class
  Public Class cDisplayNameAttribute : Inherits cDisplayNameAttributeBase
    Public Sub New(ByVal DisplayText As String)
      MyBase.New(DisplayText)
    End Sub
    Protected Overrides ReadOnly Property MyType() As System.Type
      Get
        Return GetType(cGrEntEllipseInRect)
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
        Return GetType(cGrEntEllipseInRect)
      End Get
    End Property
  End Class
#End Region

End Class
End Namespace
