' Holds two drawing helpers: cLineDrawProperties, a serializable set of line color, width and dash
' style shown in a property grid, and cPaperGrid, a graphic object that paints graph-paper lines
' and axes. cLineDrawProperties copies through InitializeMeFrom and Clone, and its ReadSelf and
' WriteSelf must keep the same field order and version number. cPaperGrid keeps extents,
' sub-division spacing and sub-division counts set by its constructor, Define or properties.
' Draw2D snaps copies of the extents with GetGridComponents, builds zigzag polylines with
' GridLine2DCords and maps them to device points through the viewer, drawing sub lines, then major
' lines, then the axes.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Namespace Gr2D
  ''' <summary>
  ''' Registers the type through the nested cClassTypeTextAttribute with the text "Line Draw
  ''' Properties", base type cBaseObject, sort order 0 and the default flag set.
  ''' </summary>
  <cLineDrawProperties.cClassTypeText("Line Draw Properties", GetType(LorvoLix.Common.cBaseObject), 0, True)>
  <ZENLELIX.ZENLELIXCommon.cClassID("1ae14fce-b0b3-4d43-898d-e59dfebc1b5b")>
  <TypeConverter(GetType(cLineDrawProperties.PropertyNameSorter))> Public Class cLineDrawProperties
    Inherits LorvoLix.Common.cBaseObject

    '' ****************************************************************************************
    '' Line Properties
    '' ****************************************************************************************

    Private m_Prop As sDrawProperties


    ''' <summary>
    ''' Version that WriteSelf writes and the upper bound that ReadSelf accepts; streams with
    ''' versions 1 up to this value are read.
    ''' </summary>
    Private Const s_ClassVersion As Integer = 1

    ''' <summary>
    ''' Parameterless construction runs Initialize through New(True).
    ''' </summary>
    Public Sub New()
      Me.New(True)
    End Sub
    ''' <summary>
    ''' With False, Initialize is skipped and the line values keep their defaults until set.
    ''' </summary>
    Public Sub New(DoInitialize As Boolean)
      MyBase.New(False)
      If DoInitialize = True Then
        Initialize()
      End If
    End Sub
    ''' <summary>
    ''' Copy constructor used by Clone: it copies the three line values and the flag from value
    ''' through InitializeMeFrom, then runs the two update hooks in that order.
    ''' </summary>
    Public Sub New(value As cLineDrawProperties)
      MyBase.New(False)
      InitializeMeFrom(value)
      SetContainers()
      CommonToUpdate()
    End Sub

    ''' <summary>
    ''' Links contained objects to this copy; the properties are held by value, so there is none to link.
    ''' </summary>
    Private Sub SetContainers()
    End Sub

    ''' <summary>
    ''' Updates state derived from the copied values; none is derived here.
    ''' </summary>
    Private Sub CommonToUpdate()
    End Sub

    ''' <summary>
    ''' Copied from the source in InitializeMeFrom, and set True when the source is not a
    ''' cLineDrawProperties.
    ''' </summary>
    Private m_InitializeModelDependentItems As Boolean
    ''' <summary>
    ''' The base copy runs first, then this class's fields. Values are copied only when inValue is a
    ''' cLineDrawProperties. For Nothing or another type they reset: the color to the empty Color
    ''' default, the width to 0 and the style to 0, which is DashStyle.Solid.
    ''' </summary>
    Protected Overrides Sub InitializeMeFrom(inValue As ZENLELIX.ZENLELIXCommon.cModelBase)
      MyBase.InitializeMeFrom(inValue)
      Dim blnNew As Boolean = True
      Me.m_InitializeModelDependentItems = True

      If inValue IsNot Nothing Then
        Dim item As cLineDrawProperties
        item = TryCast(inValue, cLineDrawProperties)
        If item IsNot Nothing Then
          blnNew = False
          m_InitializeModelDependentItems = item.m_InitializeModelDependentItems
          m_Prop.LineColor = item.m_Prop.LineColor
          m_Prop.LineWidth = item.m_Prop.LineWidth
          m_Prop.LineStyle = item.m_Prop.LineStyle
        End If
      End If

      If blnNew = True Then
        m_Prop.LineColor = Nothing
        m_Prop.LineWidth = 0
        m_Prop.LineStyle = Nothing
      End If
    End Sub
    Protected Overrides Sub InitializeModelDependentItems()
      MyBase.InitializeModelDependentItems()
    End Sub
    Public Overrides Sub CheckSelf()
      MyBase.CheckSelf()
    End Sub
    Public Overrides Function Clone() As ZENLELIX.ZENLELIXCommon.cModelBase
      Return New cLineDrawProperties(Me)
    End Function

    ''' <summary>
    ''' Shared category for all three browsable properties.
    ''' </summary>
    Private Const CategoryParameters As String = "Parameters\4"

    <cDisplayName("Line Color")>
    <cCategory(CategoryParameters)>
    <cDescription("Line Color")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property LineColor As Drawing.Color
      Get
        Return m_Prop.LineColor
      End Get
      Set(value As Drawing.Color)
        m_Prop.LineColor = value
      End Set
    End Property
    ''' <summary>
    ''' Returning False tells the designer serializer to skip LineColor and the property grid to
    ''' show it as unmodified; WriteSelf stores the value instead.
    ''' </summary>
    Private Function ShouldSerializeLineColor() As Boolean
      Return False
    End Function


    ''' <summary>
    ''' Shown as a length through cGlobalConverter and edited with cCalculatorEditor. The setter
    ''' does no range check, so zero or negative widths are stored as given.
    ''' </summary>
    <cCategory(CategoryParameters)>
    <cDisplayName("Line Width")>
    <cDescription("Line Width")>
    <ZENLELIX.ZENLELIXCommon.cUnit(ZENLELIX.ZENLELIXCommon.cDisplayUnit.eType.Length)>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(ZENLELIX.ZENLELIXCommon.cGlobalConverter))>
    <Editor(GetType(ZENLELIX.ZENLELIXCommon.cCalculatorEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property LineWidth As Double
      Get
        Return m_Prop.LineWidth
      End Get
      Set(value As Double)
        m_Prop.LineWidth = value
      End Set
    End Property
    ''' <summary>
    ''' Same designer convention as for LineColor.
    ''' </summary>
    Private Function ShouldSerializeLineWidth() As Boolean
      Return False
    End Function

    <cDisplayName("Line Style")>
    <cDescription("Line Style")>
    <cCategory(CategoryParameters)>
    <Browsable(True)>
    <[ReadOnly](False)>
    Public Property LineStyle As System.Drawing.Drawing2D.DashStyle
      Get
        Return m_Prop.LineStyle
      End Get
      Set(value As System.Drawing.Drawing2D.DashStyle)
        m_Prop.LineStyle = value
      End Set
    End Property
    ''' <summary>
    ''' Same designer convention as for LineColor.
    ''' </summary>
    Private Function ShouldSerializeLineStyle() As Boolean
      Return False
    End Function

    Protected Overrides Sub ReadSelf(stream As ZENLELIX.ZENLELIXCommon.IStreamRead)
      ' Reads in the order WriteSelf writes: version, base data, color, width, style. Any change
      ' to one method must be made in the other.
      If stream Is Nothing Then Throw New ZENLELIX.ZENLELIXCommon.cException(ZENLELIX.ZENLELIXCommon.cException.eType.NullStream)
      ' Every exception, including the version check, is passed on to the caller. After a failed read,
      ' fields read so far hold the new values, the rest keep their old ones, and ReadEnd is not
      ' reached.
      Try
        With stream
          Dim version As Integer
          .ReadStart()
          .Read("s_ClassVersion", version)
          ' While s_ClassVersion is 1, only version 1 passes; 0, negative and newer versions raise
          ' VersionRead before any field is touched.
          If (version <= 0 OrElse version > s_ClassVersion) Then Throw New ZENLELIX.ZENLELIXCommon.cException(ZENLELIX.ZENLELIXCommon.cException.eType.VersionRead)

          If version <= 1 Then
            MyBase.ReadSelf(stream)
            ' The color was written as an ARGB integer, and xApp.ToColor reads it back under the
            ' same key.
            m_Prop.LineColor = LorvoLix.Common.xApp.ToColor(stream, "m_LineColor")

            .Read("m_LineWidth", m_Prop.LineWidth)

            Dim LS1 As String = ""
            .Read("m_LineStyle", LS1)
            ' The style is stored by enum name and parsed without regard to case. A name that is
            ' not in DashStyle makes Enum.Parse throw, and the color and width already read stay
            ' updated.
            m_Prop.LineStyle = [Enum].Parse(GetType(DashStyle), LS1, True)
          Else
            Throw New ZENLELIX.ZENLELIXCommon.cException(ZENLELIX.ZENLELIXCommon.cException.eType.VersionRead)
          End If

          .ReadEnd()
        End With
      Catch ex As Exception
        Throw
      End Try
    End Sub
    Protected Overrides Sub WriteSelf(stream As ZENLELIX.ZENLELIXCommon.IStreamWrite)
      If stream Is Nothing Then Throw New ZENLELIX.ZENLELIXCommon.cException(ZENLELIX.ZENLELIXCommon.cException.eType.NullStream)
      With stream
        ' The header carries the runtime type name, so a subclass writes its own name here.
        .WriteStart(Me.GetType.ToString())
        .Write("s_ClassVersion", s_ClassVersion)

        MyBase.WriteSelf(stream)
        ' ToArgb keeps the alpha channel along with the RGB values.
        .Write("m_LineColor", Me.m_Prop.LineColor.ToArgb())
        .Write("m_LineWidth", Me.m_Prop.LineWidth)
        ' Written as the enum name, for example "Dash", which ReadSelf parses back.
        .Write("m_LineStyle", m_Prop.LineStyle.ToString)

        .WriteEnd()
      End With
    End Sub

    ''' <summary>
    ''' Supplies an empty SortOrder to the base sorter named in the class's TypeConverter attribute.
    ''' </summary>
    Public Class PropertyNameSorter
      Inherits ZENLELIX.ZENLELIXCommon.cPropertyNameSorterBase
      Public Sub New()
        SortOrder = New String() {}
      End Sub
    End Class

    ''' <summary>
    ''' Each nested attribute passes its text to its base class and reports cLineDrawProperties as
    ''' MyType, which ties that text to this type.
    ''' </summary>
    Public Class cDescriptionAttribute
      Inherits ZENLELIX.ZENLELIXCommon.cDescriptionAttributeBase
      Public Sub New(Description As String)
        MyBase.New(Description)
      End Sub
      Protected Overrides ReadOnly Property MyType() As Type
        Get
          Return GetType(cLineDrawProperties)
        End Get
      End Property
    End Class
    Public Class cCategoryAttribute
      Inherits ZENLELIX.ZENLELIXCommon.cCategoryAttributeBase
      Public Sub New(CategoryData As String)
        MyBase.New(CategoryData)
      End Sub
      Protected Overrides ReadOnly Property MyType() As Type
        Get
          Return GetType(cLineDrawProperties)
        End Get
      End Property
      ''' <summary>
      ''' Looks up the category text through cI18N.GT, passing this type's full name as the second
      ''' argument.
      ''' </summary>
      Public ReadOnly Property Description() As String
        Get
          Return ZENLELIXCommon.cI18N.GT(Category, MyType.FullName)
        End Get
      End Property
    End Class
    Public Class cDisplayNameAttribute
      Inherits ZENLELIX.ZENLELIXCommon.cDisplayNameAttributeBase
      Public Sub New(DisplayText As String)
        MyBase.New(DisplayText)
      End Sub
      Protected Overrides ReadOnly Property MyType() As Type
        Get
          Return GetType(cLineDrawProperties)
        End Get
      End Property
    End Class
    Public Class cUserTableAttribute
      Inherits ZENLELIX.ZENLELIXCommon.cUserTableAttributeBase
      Public Sub New(DefaultUserFieldName As String, ShowField As Boolean, Optional RepeatFieldAtTableBreaks As Boolean = False)
        MyBase.New(DefaultUserFieldName, ShowField, RepeatFieldAtTableBreaks)
      End Sub
      Protected Overrides ReadOnly Property MyType() As Type
        Get
          Return GetType(cLineDrawProperties)
        End Get
      End Property
    End Class
    Public Class cClassTypeTextAttribute
      Inherits ZENLELIX.ZENLELIXCommon.cClassTypeTextAttributeBase
      Public Sub New(typeText As String, Optional baseType As Type = Nothing, Optional sortOrder As Integer = 0, Optional isDefaultType As Boolean = False)
        MyBase.New(typeText, baseType, sortOrder, isDefaultType)
      End Sub
      Protected Overrides ReadOnly Property MyType() As Type
        Get
          Return GetType(cLineDrawProperties)
        End Get
      End Property
    End Class

  End Class

  ''' <summary>
  ''' Draws sub-division lines, major lines and the two axes over a rectangular extent given in
  ''' projected coordinates.
  ''' </summary>
  <ZENLELIX.ZENLELIXCommon.cClassID("fb3ee695-012c-4050-a3a4-e76e6aa89001")>
  Public Class cPaperGrid
    Inherits cGraphicObject

    ''' <summary>
    ''' Corners of the grid extent in projected units. Draw2D snaps local copies of these values,
    ''' and the axes use the fields as they are.
    ''' </summary>
    Private Dim myX11, myY11, myX22, myY22 As Double
    ''' <summary>
    ''' Spacing of the sub-division lines along X and Y.
    ''' </summary>
    Private Dim myDivX, myDivY As Double
    ''' <summary>
    ''' Number of sub-divisions in each major division; the major spacing is the sub spacing times
    ''' this count.
    ''' </summary>
    Private Dim myNDivY As Integer
    Private Dim myNDivX As Integer
    ''' <summary>
    ''' nHDsub and nVDSub are copied from the sub-division counts at the start of each Draw2D.
    ''' </summary>
    Private nHDMain, nHDsub As Integer
    Private nVDMain, nVDSub As Integer
    ''' <summary>
    ''' Count limits for the sub lines. Above a limit, the sub lines in that direction are skipped,
    ''' but the major lines are still drawn.
    ''' </summary>
    Private Dim myMaxNDivX As Integer = 500
    Private Dim myMaxNDivY As Integer = 500

    ''' <summary>
    ''' Default grey scheme, the same values that SetGraeyColorScheme restores; colors ending in 1
    ''' draw major lines and axes, colors ending in 2 draw sub lines.
    ''' </summary>
    Private Dim myClrX1 As Drawing.Color = Drawing.Color.FromArgb(255, 180, 180, 180)
    Private Dim myClrX2 As Drawing.Color = Drawing.Color.FromArgb(255, 220, 220, 220)
    Private Dim myClrY1 As Drawing.Color = Drawing.Color.FromArgb(255, 180, 180, 180)
    Private Dim myClrY2 As Drawing.Color = Drawing.Color.FromArgb(255, 220, 220, 220)


    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Division values are stored as given; a zero spacing or count later makes Draw2D fail inside
    ''' its Try.
    ''' </summary>
    Public Sub New(x11 As Double, y11 As Double, X22 As Double, Y22 As Double, _
                   xdivS As Double, nxSDivInB As Integer, ydivS As Double, nySDivInB As Integer)
      MyBase.New()
      myX11 = x11
      myY11 = y11
      myX22 = X22
      myY22 = Y22
      myDivX = xdivS
      myNDivX = nxSDivInB
      myDivY = ydivS
      myNDivY = nySDivInB
    End Sub

    Overloads Overrides Sub Draw2D(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI)
      Dim A_PtsFLines(0) As PointF
      Dim A_Pts2D(0) As sPoint2D
      Dim divSmaj As Double
      Dim nXPosS, nXPosB, nXNegS, nXNegB As Integer
      Dim nYPosS, nYPosB, nYNegS, nYNegB As Integer

      nHDsub = myNDivX : nVDSub = myNDivY

      Dim W1, H1, W2, H2 As Double
      W1 = myX11 : H1 = myY11
      W2 = myX22 : H2 = myY22
      Try
        ' A zero-size extent is widened by one unit so that the snapped extent is not empty.
        If W2 - W1 = 0.0 Then W2 = W1 + 1.0
        If H2 - H1 = 0.0 Then H2 = H1 + 1.0

        ' Both calls take W1, W2, H1 and H2 ByRef and overwrite them with the snapped extents,
        ' which the sub and major lines below start from.
        Call GetGridComponents(W1, W2, myDivX, myNDivX, nXPosS, nXPosB, nXNegS, nXNegB) 'vertical lines
        Call GetGridComponents(H1, H2, myDivY, myNDivY, nYPosS, nYPosB, nYNegS, nYNegB) '' horizontal lines

        Using myPen As System.Drawing.Pen = New Drawing.Pen(Color.Gray, 0.5)
        Dim Length As Double

        'Sub
        If nXPosS + nXNegS < myMaxNDivY Then
          ' Vertical sub lines use the Y sub color. They are drawn only under the count limit and
          ' when nHDsub exceeds 1, because with one sub-division they would fall on the same
          ' spacing as the major lines.
          myPen.Color = myClrY2
          If nHDsub > 1 Then
            Length = myY22 - myY11
            ' Length runs from |myY11| up past the last major line. With myY11=-2, nYPosB=3,
            ' myDivY=1, nVDSub=5 it is 2+15=17.
            Length = Math.Abs(myY11) + nYPosB * myDivY * nVDSub

            ' W1 and H1 are now the snapped lower corner, so one polyline covers all nXPosS +
            ' nXNegS divisions.
            A_Pts2D = GridLine2DCords(W1, H1, "Y", nXPosS + nXNegS, myDivX, Length)
            A_PtsFLines = ConvertPoints2DToDevicePoints(A_Pts2D, inViewer)
            inPaper.DrawLines(myPen, A_PtsFLines)

          End If
        End If
        ' The same applies to the horizontal sub lines, whose count is checked against myMaxNDivX.
        If nYPosS + nYNegS < myMaxNDivX Then
          myPen.Color = myClrX2
          If nVDSub > 1 Then
            ' The horizontal length runs from |myX11| past the last major column, mirroring the
            ' vertical length above.
            Length = Math.Abs(myX11) + nXPosB * myDivX * nHDsub

            A_Pts2D = GridLine2DCords(W1, H1, "X", nYPosS + nYNegS, myDivY, Length)
            A_PtsFLines = ConvertPoints2DToDevicePoints(A_Pts2D, inViewer)
            inPaper.DrawLines(myPen, A_PtsFLines)
          End If
        End If

        'Major 
        myPen.Color = myClrY1
        ' Major X spacing: with myDivX=1 and 5 sub-divisions it is 5, so X1 starts at -nXNegB*5.
        divSmaj = myDivX * nHDsub
        Dim X1 As Double = -nXNegB * divSmaj
        Length = myY22 - myY11
        Length = Math.Abs(myY11) + nYPosB * myDivY * nVDSub
        A_Pts2D = GridLine2DCords(X1, H1, "Y", nXNegB + nXPosB, divSmaj, Length)
        A_PtsFLines = ConvertPoints2DToDevicePoints(A_Pts2D, inViewer)
        inPaper.DrawLines(myPen, A_PtsFLines)

        myPen.Color = myClrX1
        Dim Y1 As Double
        divSmaj = myDivY * nVDSub
        Y1 = -nYNegB * divSmaj
        Length = Math.Abs(myX11) + nXPosB * myDivX * nHDsub
        ' Horizontal major lines start at the snapped sub extent W1 on X and at the major-aligned
        ' Y1 on Y.
        A_Pts2D = GridLine2DCords(W1, Y1, "X", nYNegB + nYPosB, divSmaj, Length)
        A_PtsFLines = ConvertPoints2DToDevicePoints(A_Pts2D, inViewer)
        inPaper.DrawLines(myPen, A_PtsFLines)

        'Axis
        myPen.Color = myClrY1
        ' The axes reuse the major Y color at width 2 and take the unsnapped fields, so they span
        ' exactly the defined extent.
        myPen.Width = 2

        W1 = inViewer.ProjectedToDeviceX(myX11) : H1 = inViewer.ProjectedToDeviceY(myY11)
        W2 = inViewer.ProjectedToDeviceX(myX22) : H2 = inViewer.ProjectedToDeviceY(myY22)
        ' Device position of the projected origin; the axes pass through it even when it lies
        ' outside the extent.
        Dim X2 As Double = inViewer.ProjectedToDeviceX(0.0)
        Y1 = inViewer.ProjectedToDeviceY(0.0)
        inPaper.DrawLine(myPen, CSng(X2), CSng(H1), CSng(X2), CSng(H2))
        inPaper.DrawLine(myPen, CSng(W1), CSng(Y1), CSng(W2), CSng(Y1))
        End Using

      Catch ex As Exception
        ' A failure, such as an overflow from zero spacing, stops drawing at that point. It is
        ' shown and logged only while xApp.ForRelease is False; otherwise it is swallowed.
        If LorvoLix.Common.xApp.ForRelease = False Then LorvoLix.Common.xApp.HandleException(ex, "RefreshView", "Error in Draw Grid", LorvoLix.Common.ExceptionActions.ShowMessageAndLog)
      End Try

    End Sub
    ''' <summary>
    ''' GridLine2DCords never fills slot 0 of its output, so points 1..upb map to 0..upb-1; an input
    ''' holding only slot 0 yields an empty array.
    ''' </summary>
    Private Function ConvertPoints2DToDevicePoints(inPts() As sPoint2D, inViewer As cGraphicViewerGDI) As PointF()
      Dim upb As Integer = inPts.GetUpperBound(0)
      Dim i As Integer
      Dim Pts(upb - 1) As PointF
      For i = 1 To upb
        Pts(i - 1) = inViewer.ProjectedToDevice(inPts(i))
      Next
      Return Pts
    End Function
    ''' <summary>
    ''' Counts sub and major divisions on each side of zero and snaps X1 and X2 to multiples of
    ''' divS. CInt rounds to nearest (half to even), so the +1 makes each count reach past the end.
    ''' Example: X1=-2.3, X2=7, divS=1, nSDivInB=5 gives npS=8, nnS=3, npB=CInt(1.6)+1=3,
    ''' nnB=CInt(0.6)+1=2, then X1=-3 and X2=8.
    ''' </summary>
    Sub GetGridComponents(ByRef X1 As Double, ByRef X2 As Double, ByRef divS As Double, ByRef nSDivInB As Integer, _
                              ByRef npS As Integer, ByRef npB As Integer, ByRef nnS As Integer, ByRef nnB As Integer)
      Dim posx As Double
      Dim negX As Double
      ' A side the range does not reach gets zero counts; for example, X1 at or above 0 gives no
      ' negative divisions.
      If X1 < 0.0 Then
        negX = Math.Abs(X1)
      Else
        negX = 0.0
      End If
      If X2 > 0.0 Then
        posx = Math.Abs(X2)
      Else
        posx = 0.0
      End If

      If posx = 0.0 Then
        npS = 0
      Else
        ' A divS of 0 makes posx/divS infinite, and CInt then throws OverflowException.
        npS = CInt(posx / divS) + 1
      End If
      If negX = 0.0 Then
        nnS = 0
      Else
        nnS = CInt(negX / divS) + 1
      End If
      If npS = 0 Then
        npB = 0
      Else
        ' The division is floating-point, so an nSDivInB of 0 also overflows CInt.
        npB = CInt(npS / nSDivInB) + 1
      End If
      If nnS = 0 Then
        nnB = 0
      Else
        nnB = CInt(nnS / nSDivInB) + 1
      End If

      ' The snapped ends are multiples of divS; when both inputs lie on one side of zero, the
      ' other end becomes 0.
      X1 = -nnS * divS
      X2 = npS * divS

    End Sub
    ''' <summary>
    ''' Builds one serpentine polyline. Direction "Y" gives vertical lines at x01 + k*div joined
    ''' alternately at top and bottom; "X" gives the horizontal counterpart; any other value returns
    ''' only slot 0. Example "Y" with x01=0, y01=0, nDiv=3, div=1, dist=10:
    ''' (0,0),(0,10),(1,10),(1,0),(2,0),(2,10),(3,10),(3,0), giving lines at x=0..3. K takes odd
    ''' values only, so for an even nDiv the last K is nDiv-1.
    ''' </summary>
    Function GridLine2DCords(x01 As Double, y01 As Double, Direction As String, nDiv As Integer, div As Double, dist As Double) As sPoint2D()
      Dim Pt(0) As sPoint2D
      Dim J As Integer = 0
      Dim I, JJ, K As Integer
      Select Case Direction
        Case "X"
          For K = 1 To nDiv Step 2
            ' The array grows by four points per pass, and slot 0 stays a default point that the
            ' converter drops.
            ReDim Preserve Pt(J + 4)
            For JJ = J + 1 To J + 4
              Pt(JJ) = New sPoint2D
            Next
            J += 1 : Pt(J).X = x01 : Pt(J).Y = y01 + (K - 1) * div
            J += 1 : Pt(J).X = x01 + dist : Pt(J).Y = y01 + (K - 1) * div
            J += 1 : Pt(J).X = x01 + dist : Pt(J).Y = y01 + K * div
            J += 1 : Pt(J).X = x01 : Pt(J).Y = y01 + K * div
          Next

        Case "Y"
          For K = 1 To nDiv Step 2
            ReDim Preserve Pt(J + 4)
            For I = J + 1 To J + 4
              Pt(I) = New sPoint2D
            Next
            J += 1 : Pt(J).X = x01 + (K - 1) * div : Pt(J).Y = y01
            J += 1 : Pt(J).X = x01 + (K - 1) * div : Pt(J).Y = y01 + dist
            J += 1 : Pt(J).X = x01 + K * div : Pt(J).Y = y01 + dist
            J += 1 : Pt(J).X = x01 + K * div : Pt(J).Y = y01
          Next

      End Select
      Return Pt
    End Function

    ''' <summary>
    ''' Sets the extent and the divisions together; Draw2D reads all of them on its next call.
    ''' </summary>
    Public Sub Define(x11 As Double, y11 As Double, X22 As Double, Y22 As Double, _
                  xdivS As Double, nxSDivInB As Integer, ydivS As Double, nySDivInB As Integer)
      myX11 = x11
      myY11 = y11
      myX22 = X22
      myY22 = Y22
      myDivX = xdivS
      myNDivX = nxSDivInB
      myDivY = ydivS
      myNDivY = nySDivInB
    End Sub
    ''' <summary>
    ''' Changes only the extent and keeps the current spacing and counts.
    ''' </summary>
    Public Sub Define(x11 As Double, y11 As Double, X22 As Double, Y22 As Double)
      myX11 = x11
      myY11 = y11
      myX22 = X22
      myY22 = Y22
    End Sub
    Public Property DivX As Double
      Set(value As Double)
        myDivX = value
      End Set
      Get
        Return myDivX
      End Get
    End Property
    Public Property DivY As Double
      Set(value As Double)
        myDivY = value
      End Set
      Get
        Return myDivY
      End Get
    End Property
    Public Property NDivX As Integer
      Set(value As Integer)
        myNDivX = value
      End Set
      Get
        Return myNDivX
      End Get
    End Property
    Public Property NDivY As Integer
      Set(value As Integer)
        myNDivY = value
      End Set
      Get
        Return myNDivY
      End Get
    End Property

    Public Property ColorYMain As Drawing.Color
      Set(value As Drawing.Color)
        myClrY1 = value
      End Set
      Get
        Return myClrY1
      End Get
    End Property
    Public Property ColorYSub As Drawing.Color
      Set(value As Drawing.Color)
        myClrY2 = value
      End Set
      Get
        Return myClrY2
      End Get
    End Property
    Public Property ColorXMain As Drawing.Color
      Set(value As Drawing.Color)
        myClrX1 = value
      End Set
      Get
        Return myClrX1
      End Get
    End Property
    Public Property ColorXSub As Drawing.Color
      Set(value As Drawing.Color)
        myClrX2 = value
      End Set
      Get
        Return myClrX2
      End Get
    End Property

    ''' <summary>
    ''' Alpha 50 makes all four line colors translucent and identical, so major and sub lines share
    ''' one color.
    ''' </summary>
    Public Sub SetZENLELIXCyanColorScheme()
      myClrX1 = Drawing.Color.FromArgb(50, 0, 128, 255)
      myClrX2 = Drawing.Color.FromArgb(50, 0, 128, 255)
      myClrY1 = Drawing.Color.FromArgb(50, 0, 128, 255)
      myClrY2 = Drawing.Color.FromArgb(50, 0, 128, 255)
    End Sub

    ''' <summary>
    ''' Restores the field defaults.
    ''' </summary>
    Public Sub SetGraeyColorScheme()
      myClrX1 = Drawing.Color.FromArgb(255, 180, 180, 180)
      myClrX2 = Drawing.Color.FromArgb(255, 220, 220, 220)
      myClrY1 = Drawing.Color.FromArgb(255, 180, 180, 180)
      myClrY2 = Drawing.Color.FromArgb(255, 220, 220, 220)
    End Sub
  End Class

End Namespace
