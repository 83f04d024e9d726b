Option Compare Text

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
''' <summary>
''' a closed curve is represented by a single polygon; the polygon is created
''' from the points that define the closed curve, and inherits all properties
''' of the Polygon.
''' It is approximated by linear segments for hit test, and other
''' operations. Drawing is done via DrawClosedCurve
''' </summary>
<cClassID("96ada493-4cdd-4a42-bb41-416acbab8606")>
Public Class cGrEntCurveClosed : Inherits cGrEntPolygon
#Region "class variables"
  Private myShowPG As Boolean
  Private myViewer As cGraphicViewerGDI
#End Region
#Region "properties"
#End Region

#Region "creation&deletion"
  ''' <summary>
  ''' A closed curve built with no points has no polygon yet, so handles are only sized once a point
  ''' array is given.
  ''' </summary>
  Public Sub New()
    MyClass.New(True)
  End Sub
  Public Sub New(ByVal DoInitialize As Boolean)
    MyBase.New()
    If DoInitialize Then Initialize()
  End Sub
  Public Sub New(ByVal value As cGrEntCurveClosed)
    MyBase.New(value)
  End Sub
  ''' <summary>
  ''' The points become the one polygon at index 1; Initialize must follow so there is one handle
  ''' per point.
  ''' </summary>
  Public Sub New(ByVal inPts() As sPoint2D)
    MyBase.New()
    'create the polygon, and add it to the entity list
    Dim aPg As New cPolygon2D(inPts)
    AddToPolygons(aPg)
    Initialize()
  End Sub
  ''' <summary>
  ''' assign initial values
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub Initialize()
    ClassCode = "ClosedCurve"
    ClassName = "GrEntCurveClosed"
    XMLTag = "ClosedCurve"
    IDName = xApp.GenerateUniqueObjectID(Me)
    If myPgs.Count > 0 Then InitializeSizingHandles()
  End Sub

  Public Overrides Function Clone() As ZENLELIX.ZENLELIXCommon.cModelBase
    Dim value As cBaseObject = New cGrEntCurveClosed
    Dim source As cBaseObject = Me
    xApp.CloneObject(source, value)
    Return value
  End Function
#End Region

#Region "methods"
  ''' <summary>
  ''' make sure that number of handles matches number of points
  ''' </summary>
  ''' <remarks></remarks>
  Protected Overloads Overrides Sub InitializeSizingHandles()
    ' One circular handle per point of the first polygon, in point order; they stay hidden until
    ' Draw2D places them on the points.
    Dim pts As cPoints2D = myPgs(1).Points
    'make all handles invisible
    SizingHandles.Clear()
    For i As Integer = 1 To pts.Count
      SizingHandles.AddNew(0, 0, xApp.SizingHandleSize, BasicShapeTypes.Circle)
    Next i
    SizingHandles.SetVisible(False)
  End Sub

  Private Sub GenerateMesh()
  End Sub

  Public Overrides Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI)
    'call polygon and viewer to draw points
    'then the SizingHandles to mark where they are
    Dim Pg As cPolygon2D = myPgs(1)
    If Selected Then Pg.DrawProps = SelectedDrawProps Else Pg.DrawProps = DrawProperties
    Try
      For i As Integer = 1 To Pg.Points.Count
        ' Handles are zero-based and points one-based, so handle i - 1 sits on point i.
        SizingHandles(i - 1).SetPosition(Pg.Points(i).X, Pg.Points(i).Y)
        SizingHandles(i - 1).Visible = True
      Next i
    Catch ex As Exception
      'this takes care of non equal number of points and handles
    End Try
    ' Whatever was chosen above, the curve itself is drawn with DrawProperties.
    Pg.DrawProps = DrawProperties
    ' The smooth curve passes through the polygon's points; the straight-segment polygon appears
    ' only as a dashed guide when selected with ShowNodes on.
    inViewer.DrawClosedCurve(inPaper, Pg)
    If Selected Then
      If ShowNodes Then
        Pg.DrawProps.LineStyle = DashStyle.Dash
        Pg.Draw2D(inPaper, inViewer)
        SizingHandles.Draw2D(inPaper, inViewer)
      End If
    End If
    myViewer = inViewer
  End Sub

  Public Overrides Function GetSnapPoints() As ZENLELIX.LorvoLix.Gr2D.cPoints2D
    ' Empty collections mean a closed curve offers no snap points or snap lines.
    Return New cPoints2D(0)
  End Function
  Public Overrides Function GetSnapLines() As ZENLELIX.LorvoLix.Gr2D.cLines2D
    Return New cLines2D(0)
  End Function

#End Region

End Class
End Namespace
