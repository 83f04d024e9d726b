' Builds and holds a page or drawing title block made of several cGrEntTable sub-tables, laid out
' by one of the PageTitleBlockStyles. The styled constructor first records the border and local
' transform. It then dispatches on the style to a layout routine, which adds tables to myTables in
' layout units, stretches them through per-table local transforms so the layout spans the
' requested width and height, and places the block's global transform at the origin. Drawing, file
' writing and view building all walk myTables and hand each table the block's global transform
' first. Named cells are reached through GetTableForID, which DrawingCaption and DrawingNo use to
' read and write text.
Imports ZENLELIX.LorvoLix.Common
Imports System.Drawing
Namespace Gr2D
''' <summary>
''' A class to hold the stuff of a title block
''' </summary>
''' <remarks></remarks>
  <ZENLELIX.ZENLELIXCommon.cClassIDAttribute("8d790370-2f03-4ca9-8639-642326d32d9f")> Public Class cGrEntTitleBlock
    Inherits cGraphicEntity

    ''' <summary>
    ''' Outer rectangle of the block, filled from the origin, width and height given to the geometry
    ''' constructors; exposed read-only through Border.
    ''' </summary>
    Private myBorder As cRectangle2D
    ''' <summary>
    ''' Border draw properties, created with default values when the block is initialized.
    ''' </summary>
    Private myBorderFmt As sDrawProperties
    ''' <summary>
    ''' Sub-tables making up the block, in the order the layout routine added them; the draw, write,
    ''' view and lookup routines all iterate this collection by index.
    ''' </summary>
    Private myTables As cGrEntTables
    ''' <summary>
    ''' Layout chosen by the styled constructor; DrawingNo reads it to pick which row of the DrgNo
    ''' table holds the number.
    ''' </summary>
    Private myStyle As PageTitleBlockStyles

#Region "Constructor / Destructor"
    ''' <summary>
    ''' The parameterless form always initializes the tables, border and border format.
    ''' </summary>
    Public Sub New()
      Me.New(True)
    End Sub

    ''' <summary>
    ''' When DoInitialize is False, the table collection, border and border format stay Nothing, so
    ''' Tables must be assigned before drawing, writing, building a view or using the cell
    ''' properties.
    ''' </summary>
    Public Sub New(ByVal DoInitialize As Boolean)
      MyBase.New()
      If DoInitialize Then
        myTables = New cGrEntTables
        myBorder = New cRectangle2D
        myBorderFmt = New sDrawProperties
      End If
    End Sub

    ''' <summary>
    ''' Records the requested rectangle on the border and places the block's local transform at that
    ''' origin with unit scale; no tables are added here, so the block starts empty.
    ''' </summary>
    Public Sub New(ByVal inX0 As Double, ByVal inY0 As Double, ByVal inW As Double, ByVal inH As Double)
      Me.New(True)
      With myBorder
        .X1 = inX0
        .Y1 = inY0
        .Width = inW
        .Height = inH
      End With
      Me.SetTransformsLocal(inX0, inY0, 0.0, 1.0, 1.0)
    End Sub

    ''' <summary>
    ''' Builds a complete title block: the geometry constructor runs first so the border and local
    ''' transform exist, then the style selects a layout routine that fills Tables. inAllCap is
    ''' passed on to UseAllCapText of the tables that set it.
    ''' </summary>
    Public Sub New(ByVal inX0 As Double, ByVal inY0 As Double, ByVal inW As Double, ByVal inH As Double, ByVal inStyle As PageTitleBlockStyles, ByVal inAllCap As Boolean)
      Me.New(inX0, inY0, inW, inH)
      myStyle = inStyle
      Select Case inStyle
        Case PageTitleBlockStyles.ReportCalcPageHeader
          MakeReportCalculationPageHeader(inX0, inY0, inW, inH, inAllCap)

        Case PageTitleBlockStyles.ReportCalcPageFooter
          MakeReportCalculationPageFooter(inX0, inY0, inW, inH, inAllCap)

        Case PageTitleBlockStyles.ReportCalcPageHeaderSimple
          MakeReportCalculationPageHeaderSimple(inX0, inY0, inW, inH, inAllCap)

        Case PageTitleBlockStyles.ReportNormalPageHeader
          MakeReportNormalPageHeader(inX0, inY0, inW, inH, inAllCap)

        Case PageTitleBlockStyles.ReportNormalPageFooter
          MakeReportNormalPageFooter(inX0, inY0, inW, inH, inAllCap)

        Case PageTitleBlockStyles.DrawingTitlebottom
          MakeDrawingTitleBottom(inX0, inY0, inW, inH, inAllCap)

        Case PageTitleBlockStyles.DrawingTitleRight
          MakeDrawingTitleRight(inX0, inY0, inW, inH, inAllCap)

        Case PageTitleBlockStyles.DrawingTitleRightFull
          MakeDrawingTitleRightFull(inX0, inY0, inW, inH, inAllCap)

        Case PageTitleBlockStyles.ViewTitlebottom
          MakeViewTitleBottom(inX0, inY0, inW, inH, inAllCap)

        ' Any unlisted style falls back to the normal page header layout, and the stored style
        ' becomes ReportPageHeader instead of the value passed in, so Style reports
        ' ReportPageHeader for these blocks.
        Case Else
          MakeReportNormalPageHeader(inX0, inY0, inW, inH, inAllCap)
          myStyle = PageTitleBlockStyles.ReportPageHeader
      End Select
    End Sub
#End Region

#Region "Overriden Methods"
    ''' <summary>
    ''' Draws only tables whose Alive flag is True. Each table's place inside the block comes from
    ''' its own local transform, set by the layout routine, while the block's current global
    ''' transform is copied onto it just before drawing, so moving the block moves every table
    ''' together.
    ''' </summary>
    Public Overrides Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI)
      Dim aTab As Integer
      For aTab = 0 To Me.myTables.Count - 1 Step 1
        If (Me.myTables(aTab).Alive = True) Then
          Me.myTables(aTab).TransformsGlobal = MyBase.TransformsGlobal
          Me.myTables(aTab).Draw2D(inPaper, inViewer)
        End If
      Next aTab
    End Sub

    ''' <summary>
    ''' Tall right-hand strip laid out on a grid 4.5 units wide and 30 units high. Every inner table
    ''' is 4.5 - 2 * 0.08 = 4.34 units wide and inset 0.08 from the left. Tables are stacked
    ''' top-down by advancing aY by each height, with the 0.08 gap added only after the caption,
    ''' project, revision and user fields.
    ''' </summary>
    Private Sub MakeDrawingTitleRightFull(ByVal inX0 As Double, ByVal inY0 As Double, ByVal inW As Double, ByVal inH As Double, ByVal inAllCap As Boolean)
      Dim aScale As Double = 1.0
      ' divisions in paper in inches
      Dim xDivs As Double = 6.0
      Dim aTab As cGrEntTable
      Dim aW As Double
      aScale = 30.0 : xDivs = 4.5
      ' aW and aH stretch the 4.5 by 30 grid onto inW by inH, and every table's local transform
      ' uses them; for inW = 2.25 and inH = 15 both come to 0.5, so the grid maps to 2.25 by 15.
      aW = inW / xDivs : Dim aH As Double = inH / aScale
      Dim xT As Double = 0.08, yT As Double = 0.08
      Dim aTW As Double = xDivs - 2.0 * xT, aY As Double
      aY = yT
      ' Border Entity
      aTab = Me.Tables.AddNew(0.0, 0.0, xDivs, 30.0, 1, 1, 0)
      ' The border table spans the whole 4.5 by 30 grid at the grid origin with no inset, and has
      ' line width 2 while the inner fields use 1.
      With aTab
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 2)
        .SetTransformsLocal(0, 0, 0, aW, aH)
        .SetIDName("Border")
      End With
      ' Scale Field
      aTab = Me.Tables.AddNew(0.0, 0.0, aTW, 0.3, 1, 2, 0)
      With aTab
        .CellText(1, 1) = "Scale"
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 1)
        .SetTransformsLocal(xT, aY, 0, aW, aH)
        .SetIDName("Scale")
      End With
      ' The scale, drawing number and project-number fields are stacked with no gap between them:
      ' aY goes 0.08, 0.38, 1.08 and then 2.33.
      aY = aY + 0.3
      ' Drawing No
      aTab = Me.Tables.AddNew(0.0, 0.0, aTW, 0.7, 1, 1, 0)
      With aTab
        .DefineColumn(1, 1, "")
        .DefineRow(1, 1, VerAlignTypes.Mid, False, "")
        .SetRowFormat(1, Drawing.Color.Black, Drawing.Color.White, 30.0, True)
        ' Its single cell carries the largest size value in this layout, 30.0.
        .CellIDName(1, 1) = "Drawing No."
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 1)
        .SetTransformsLocal(xT, aY, 0, aW, aH)
        .SetIDName("DrgNo")
      End With
      aY = aY + 0.7
      ' Revision Date Sign Field
      aTab = Me.Tables.AddNew(0.0, 0.0, aTW, 1.25, 4, 2, 0)
      ' Four label rows in column 1 with named value cells in column 2, so callers can find each
      ' value by its cell ID rather than by position.
      With aTab
        .UseAllCapText = inAllCap
        .DefineRow(1, 0.5, VerAlignTypes.Mid, False, "Project Number", "")
        .DefineRow(2, 0.5, VerAlignTypes.Mid, False, "Date", "")
        .DefineRow(3, 0.5, VerAlignTypes.Mid, False, "Drawn By", "")
        .DefineRow(4, 0.5, VerAlignTypes.Mid, False, "Checked By", "")
        .SetRowFormat(1, Drawing.Color.Black, Drawing.Color.White, 12.0)
        .SetRowFormat(2, Drawing.Color.Black, Drawing.Color.White, 12.0)
        .SetRowFormat(3, Drawing.Color.Black, Drawing.Color.White, 12.0)
        .SetRowFormat(4, Drawing.Color.Black, Drawing.Color.White, 12.0)
        .CellIDName(1, 2) = "ProjNo"
        .CellIDName(2, 2) = "Date"
        .CellIDName(3, 2) = "Drawn"
        .CellIDName(4, 2) = "Checked"
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 1)
        .SetTransformsLocal(xT, aY, 0, aW, aH)
        .SetIDName("ProjNo")
      End With
      aY = aY + 1.25
      ' Drawing Caption Field 
      aTab = Me.Tables.AddNew(0.0, 0.0, aTW, 1.5, 1, 1, 0)
      With aTab
        .UseAllCapText = inAllCap
        .DefineColumn(1, 1, "")
        .DefineRow(1, 1, VerAlignTypes.Top, False, "")
        .SetRowFormat(1, Drawing.Color.Black, Drawing.Color.White, 20.0)
        .CellIDName(1, 1) = "Drawing"
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 1)
        .SetTransformsLocal(xT, aY, 0, aW, aH)
        .SetIDName("Title")
      End With
      ' From here each field is followed by the 0.08 gap: aY goes from 2.33 to 3.91, then 5.74,
      ' 12.32 and 25.40.
      aY = aY + 1.5 + yT
      ' Project Caption field
      aTab = Me.Tables.AddNew(0.0, 0.0, aTW, 1.75, 1, 1, 0)
      With aTab
        .UseAllCapText = inAllCap
        .DefineColumn(1, 1, "")
        .DefineRow(1, 1, VerAlignTypes.Bottom, False, "")
        .SetRowFormat(1, Drawing.Color.Black, Drawing.Color.White, 24.0)
        .CellIDName(1, 1) = "Project"
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 1)
        .SetTransformsLocal(xT, aY, 0, aW, aH)
        .SetIDName("Project")
      End With
      aY = aY + 1.75 + yT
      ' Revision Field
      aTab = Me.Tables.AddNew(0.0, 0.0, aTW, 6.5, 32, 3, 1)
      ' Revision log of 32 rows and 3 columns whose widths 0.75, 2.5 and 0.75 add up to 4.0; row 1
      ' holds the headings.
      With aTab
        .UseAllCapText = inAllCap
        .DefineColumn(1, 0.75, "No")
        .DefineColumn(2, 2.5, "Description")
        .DefineColumn(3, 0.75, "Date")
        .DefineRow(1, 1.5, VerAlignTypes.Mid, True, "No", "Description", "Date")
        .SetRowFormat(1, Drawing.Color.Black, Drawing.Color.White, 12.0)
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 1)
        .SetTransformsLocal(xT, aY, 0, aW, aH)
        .SetIDName("Revisions")
      End With
      aY = aY + 6.5 + yT
      ' User Field
      aTab = Me.Tables.AddNew(0.0, 0.0, aTW, 13.0, 1, 1, 0)
      With aTab
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 1)
        .SetTransformsLocal(xT, aY, 0, aW, aH)
        .SetIDName("User")
      End With
      aY = aY + 13.0 + yT
      ' Logo Field
      aTab = Me.Tables.AddNew(0.0, 0.0, aTW, aScale - aY - yT, 2, 1, 0)
      ' The logo takes what remains of the 30-unit height after the last gap: 30 - 25.40 - 0.08 =
      ' 4.52 units, so the stack ends 0.08 above the bottom of the border table.
      With aTab
        ' Logo text is never upper-cased, whatever inAllCap says.
        .UseAllCapText = False
        .DefineColumn(1, 1.0, " ")
        .DefineRow(1, 2.5, VerAlignTypes.Mid, False, " ")
        .DefineRow(2, 0.5, VerAlignTypes.Mid, False, "www.titleblock.example")
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 1)
        .SetTransformsLocal(xT, aY, 0, aW, aH)
        .SetIDName("Logo")
      End With
      ' The block's global transform sits at the requested origin with unit scale; all stretching
      ' lives in the tables' local transforms.
      Me.SetTransformsGlobal(inX0, inY0, 0.0, 1.0, 1.0)
    End Sub

    ''' <summary>
    ''' Six bands, each a 6 by 1 table, stacked at y = 0 to 5 on a 6 by 6 grid: drawing number,
    ''' logo, client and consultant, title, project, and revisions. Each band's AddNew position and
    ''' its local transform offset use the same y value.
    ''' </summary>
    Private Sub MakeDrawingTitleRight(ByVal inX0 As Double, ByVal inY0 As Double, ByVal inW As Double, ByVal inH As Double, ByVal inAllCap As Boolean)
      Dim aTab As cGrEntTable
      Dim aScale As Double = 1.0
      Dim xDivs As Double = 6.0
      aScale = 6.0 : xDivs = 6.0
      ' The height is capped at 12 before scaling, so each band is at most 2 high; for inH = 18
      ' the cap gives aH = 12 / 6 = 2. The cap changes only this local copy, not the border
      ' recorded by the constructor.
      If inH > 12.0 Then inH = 12
      Dim aW As Double = inW / xDivs, aH As Double = inH / aScale
      ' Revision Date Sign Field
      aTab = Me.Tables.AddNew(0.0, 0.0, 6.0, 1.0, 4, 3, 0)
      With aTab
        .UseAllCapText = inAllCap
        .DefineRow(1, 0.5, VerAlignTypes.Mid, False, "Drawing No.", "Designed", "NA")
        .DefineRow(2, 0.5, VerAlignTypes.Mid, False, " ", "Drawn", "UH")
        .DefineRow(3, 0.5, VerAlignTypes.Mid, False, "Date", "Checked", "IS")
        .DefineRow(4, 0.5, VerAlignTypes.Mid, False, " ", "Approved", "AH")
        .SetRowFormat(1, Drawing.Color.Black, Drawing.Color.White, 10.0)
        .SetRowFormat(2, Drawing.Color.Black, Drawing.Color.White, 10.0)
        .SetRowFormat(3, Drawing.Color.Black, Drawing.Color.White, 10.0)
        .SetRowFormat(4, Drawing.Color.Black, Drawing.Color.White, 10.0)
        ' Only the value cells beside or below the labels carry IDs, so lookups by cell ID never
        ' land on label text.
        .CellIDName(2, 1) = "Drawing No."
        .CellIDName(4, 1) = "Date"
        .CellIDName(1, 3) = "Designed"
        .CellIDName(2, 3) = "Drawn"
        .CellIDName(3, 3) = "Checked"
        .CellIDName(4, 3) = "Approved"
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 2)
        .SetTransformsLocal(0.0, 0.0, 0, aW, aH)
        .SetIDName("DrgNo")
      End With


      ' Logo
      aTab = Me.Tables.AddNew(0.0, 1.0, 6.0, 1.0, 1, 1, 0)
      With aTab
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 2)
        .SetTransformsLocal(0.0, 1.0, 0, aW, aH)
        .SetIDName("Logo")
        .UseAllCapText = inAllCap
      End With

      ' Consultant
      aTab = Me.Tables.AddNew(0.0, 2.0, 6.0, 1.0, 4, 1, 0)
      With aTab
        .UseAllCapText = inAllCap
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 2)
        ' Rows 1 and 3 are headings; the named values sit in rows 2 and 4, which get the larger
        ' size value 16.
        .DefineRow(1, 0.5, VerAlignTypes.Mid, True, "Client")
        .DefineRow(3, 0.5, VerAlignTypes.Mid, True, "Consultant")
        .CellText(2, 1) = "Example Engineering Ltd."
        .CellText(4, 1) = "Example Engineering Ltd."
        .CellIDName(2, 1) = "Client"
        .CellIDName(4, 1) = "Consultant"
        .SetRowFormat(2, Drawing.Color.Black, Drawing.Color.White, 16.0)
        .SetRowFormat(4, Drawing.Color.Black, Drawing.Color.White, 16.0)
        .SetTransformsLocal(0.0, 2.0, 0, aW, aH)
        .SetIDName("Consultant")
      End With

      ' Drawing Title
      aTab = Me.Tables.AddNew(0.0, 3.0, 6.0, 1.0, 4, 1, 0)
      With aTab
        .UseAllCapText = inAllCap
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 2)
        .DefineRow(1, 0.5, VerAlignTypes.Mid, True, "Title")
        .DefineRow(3, 0.5, VerAlignTypes.Mid, True, "Drawing")
        .CellIDName(2, 1) = "Title"
        .CellIDName(4, 1) = "Drawing"
        .SetRowFormat(2, Drawing.Color.Black, Drawing.Color.White, 12.0)
        .SetRowFormat(4, Drawing.Color.Black, Drawing.Color.White, 12.0)
        .SetTransformsLocal(0.0, 3.0, 0, aW, aH)
        .SetIDName("Title")
      End With

      ' Project
      aTab = Me.Tables.AddNew(0.0, 4.0, 6.0, 1.0, 4, 1, 0)
      With aTab
        .UseAllCapText = inAllCap
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 2)
        .DefineRow(1, 0.5, VerAlignTypes.Mid, True, "Project")
        .DefineRow(3, 0.5, VerAlignTypes.Mid, True, "Structure")
        .CellText(2, 1) = "ZENLELIX Detailer "
        .CellText(4, 1) = "Slab and Beams"
        .CellIDName(2, 1) = "Project"
        .CellIDName(4, 1) = "Structure"
        .SetRowFormat(2, Drawing.Color.Black, Drawing.Color.White, 16.0)
        .SetRowFormat(4, Drawing.Color.Black, Drawing.Color.White, 16.0)
        .SetTransformsLocal(0.0, 4.0, 0, aW, aH)
        .SetIDName("Project")
      End With

      ' Revision Field
      aTab = Me.Tables.AddNew(0.0, 5.0, 6.0, 1.0, 7, 5, 1)
      ' Revision band with 7 rows and 5 columns; the widths 0.2, 0.2, 1.2, 0.3 and 0.3 add up to
      ' 2.2 units, with the last three columns left-aligned.
      With aTab
        .UseAllCapText = inAllCap
        .DefineColumn(1, 0.2, "Sr. No")
        .DefineColumn(2, 0.2, "ID")
        .DefineColumn(3, 1.2, "Revision", HorAlignTypes.Left)
        .DefineColumn(4, 0.3, "Date", HorAlignTypes.Left)
        .DefineColumn(5, 0.3, "Sign", HorAlignTypes.Left)
        .DefineRow(1, 1.0, VerAlignTypes.Mid, True, "Sr. No", "ID", "Revision", "Date", "Sign")
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 2)
        .SetTransformsLocal(0.0, 5.0, 0, aW, aH)
        .SetIDName("Revisions")
      End With

      Me.SetTransformsGlobal(inX0, inY0, 0.0, 1.0, 1.0)
    End Sub

    ''' <summary>
    ''' Lays six tables, each 2 units wide and 1 high, side by side along x at 0, 2, 4, 6, 8 and 10,
    ''' filling a 12 by 1 grid. The horizontal scale is inW / 12 and the vertical scale is inH, so
    ''' for inW = 24 and inH = 1.5 each table is 4 wide and 1.5 high.
    ''' </summary>
    Private Sub MakeDrawingTitleBottom(ByVal inX0 As Double, ByVal inY0 As Double, ByVal inW As Double, ByVal inH As Double, ByVal inAllCap As Boolean)
      Dim aTab As cGrEntTable
      Dim aScale As Double = 1.0
      Dim xDivs As Double = 6.0
      aScale = 1.0
      xDivs = 12.0
      ' Logo
      aTab = Me.Tables.AddNew(0.0, 0.0, 2.0, 1.0, 1, 1, 0)
      With aTab
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 2)
        .SetTransformsLocal(0.0, 0.0, 0, inW / xDivs, inH / aScale)
        .SetIDName("Logo")
        .UseAllCapText = inAllCap
      End With


      aTab = Me.Tables.AddNew(2.0, 0.0, 2.0, 1.0, 7, 5, 1)
      ' The revision table sits in the second slot with the same column widths and headings as in
      ' the right-hand layout.
      With aTab
        .UseAllCapText = inAllCap
        .DefineColumn(1, 0.2, "Sr. No")
        .DefineColumn(2, 0.2, "ID")
        .DefineColumn(3, 1.2, "Revision", HorAlignTypes.Left)
        .DefineColumn(4, 0.3, "Date", HorAlignTypes.Left)
        .DefineColumn(5, 0.3, "Sign", HorAlignTypes.Left)
        .DefineRow(1, 1.0, VerAlignTypes.Mid, True, "Sr. No", "ID", "Revision", "Date", "Sign")
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 2)
        .SetTransformsLocal(2.0, 0.0, 0.0, inW / xDivs, inH / aScale)
        .SetIDName("Revisions")
      End With

      ' Consultant
      aTab = Me.Tables.AddNew(4.0, 0.0, 2.0, 1.0, 4, 1, 0)
      With aTab
        .UseAllCapText = inAllCap
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 2)
        .DefineRow(1, 0.5, VerAlignTypes.Mid, True, "Client")
        .DefineRow(3, 0.5, VerAlignTypes.Mid, True, "Consultant")
        .CellText(2, 1) = "Example Engineering Ltd."
        .CellText(4, 1) = "Example Engineering Ltd."
        .CellIDName(2, 1) = "Client"
        .CellIDName(4, 1) = "Consultant"
        .SetRowFormat(2, Drawing.Color.Black, Drawing.Color.White, 16.0)
        .SetRowFormat(4, Drawing.Color.Black, Drawing.Color.White, 16.0)
        .SetTransformsLocal(4.0, 0.0, 0, inW / xDivs, inH / aScale)
        .SetIDName("Consultant")
      End With

      ' Project
      aTab = Me.Tables.AddNew(6.0, 0.0, 2.0, 1.0, 4, 1, 0)
      With aTab
        .UseAllCapText = inAllCap
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 2)
        .DefineRow(1, 0.5, VerAlignTypes.Mid, True, "Project")
        .DefineRow(3, 0.5, VerAlignTypes.Mid, True, "Structure")
        .CellText(2, 1) = "ZENLELIX Detailer "
        .CellText(4, 1) = "Slab and Beams"
        .CellIDName(2, 1) = "Project"
        .CellIDName(4, 1) = "Structure"
        .SetRowFormat(2, Drawing.Color.Black, Drawing.Color.White, 16.0)
        .SetRowFormat(4, Drawing.Color.Black, Drawing.Color.White, 16.0)
        .SetTransformsLocal(6.0, 0.0, 0, inW / xDivs, inH / aScale)
        .SetIDName("Project")
      End With

      ' Drawing Title
      aTab = Me.Tables.AddNew(8.0, 0.0, 2.0, 1.0, 4, 1, 0)
      With aTab
        .UseAllCapText = inAllCap
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 2)
        .DefineRow(1, 0.5, VerAlignTypes.Mid, True, "Title")
        .DefineRow(3, 0.5, VerAlignTypes.Mid, True, "Drawing")
        .CellIDName(2, 1) = "Title"
        .CellIDName(4, 1) = "Drawing"
        .SetRowFormat(2, Drawing.Color.Black, Drawing.Color.White, 12.0)
        .SetRowFormat(4, Drawing.Color.Black, Drawing.Color.White, 12.0)
        .SetTransformsLocal(8.0, 0.0, 0, inW / xDivs, inH / aScale)
        .SetIDName("Title")
      End With

      ' Revision Date Sign Field
      aTab = Me.Tables.AddNew(10.0, 0.0, 2.0, 1.0, 4, 3, 0)
      ' Same drawing-number table as the right-hand layout, with ID DrgNo, so DrawingNo uses its
      ' row 2 here as well.
      With aTab
        .UseAllCapText = inAllCap
        .DefineRow(1, 0.5, VerAlignTypes.Mid, False, "Drawing No.", "Designed", "NA")
        .DefineRow(2, 0.5, VerAlignTypes.Mid, False, " ", "Drawn", "UH")
        .DefineRow(3, 0.5, VerAlignTypes.Mid, False, "Date", "Checked", "IS")
        .DefineRow(4, 0.5, VerAlignTypes.Mid, False, " ", "Approved", "AH")
        .SetRowFormat(1, Drawing.Color.Black, Drawing.Color.White, 10.0)
        .SetRowFormat(2, Drawing.Color.Black, Drawing.Color.White, 10.0)
        .SetRowFormat(3, Drawing.Color.Black, Drawing.Color.White, 10.0)
        .SetRowFormat(4, Drawing.Color.Black, Drawing.Color.White, 10.0)
        .CellIDName(2, 1) = "Drawing No."
        .CellIDName(4, 1) = "Date"
        .CellIDName(1, 3) = "Designed"
        .CellIDName(2, 3) = "Drawn"
        .CellIDName(3, 3) = "Checked"
        .CellIDName(4, 3) = "Approved"
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 2)
        .SetTransformsLocal(10.0, 0.0, 0, inW / xDivs, inH / aScale)
        .SetIDName("DrgNo")
      End With

      Me.SetTransformsGlobal(inX0, inY0, 0.0, 1.0, 1.0)
    End Sub

    ''' <summary>
    ''' Builds a view from every table, whatever its Alive flag, unlike Draw2D. Each table's
    ''' TextTable receives both the block's global transform and the table's local transform, so the
    ''' view can place it without the block. The entity list is refreshed once, after all tables are
    ''' added.
    ''' </summary>
    Public Function GetView2D() As sView2D
      ' Note: As all the tables have transforms wrt block, we need to convert to Global transform
      Dim aRet As New sView2D("")
      Dim aInx As Integer
      For aInx = 0 To Me.myTables.Count - 1 Step 1
        Dim aTab As cTextTable = Me.myTables(aInx).TextTable
        aTab.TransGlobal = Me.TransformsGlobal
        aTab.TransLocal = Me.myTables(aInx).TransformsLocal
        aRet.Tables.Add(aTab)
      Next aInx
      aRet.UpdateEntitiesList()
      Return aRet
    End Function

    ''' <summary>
    ''' Wraps GetView2D in a graphic view whose base line thickness, symbol height and text height
    ''' come from the application's current settings, with a scale factor of 1, and marks it
    ''' current.
    ''' </summary>
    Public Function GetGrView2D() As cGrView2D
      Dim aRet As New cGrView2D
      aRet.View2D = Me.GetView2D
      With aRet
        .BasicLineTh = xApp.App.CurrentLineThicknessInInch
        .BasicSymbH = xApp.App.CurrentArrowSizeInInch
        .BasicTextH = xApp.App.CurrentTextSizeInInch
        .ScaleFactor = 1.0
        .IsCurrent = True
      End With
      Return aRet
    End Function

    ''' <summary>
    ''' Writes each table whose Alive flag is True, first giving it the block's global transform, in
    ''' the same way and order as Draw2D.
    ''' </summary>
    Public Overrides Function WriteToGraphicFile(ByVal inGRFile As cGraphicFileWriter) As ZENLELIX.LorvoLix.Common.FunctionResponse
      Dim aRet As ZENLELIX.LorvoLix.Common.FunctionResponse

      Dim aTab As Integer
      For aTab = 0 To Me.myTables.Count - 1 Step 1
        If (Me.myTables(aTab).Alive = True) Then
          Me.myTables(aTab).TransformsGlobal = MyBase.TransformsGlobal
          Me.myTables(aTab).WriteToGraphicFile(inGRFile)
        End If
      Next aTab

      Return aRet
    End Function
#End Region

    ''' <summary>
    ''' Reports the layout stored by the styled constructor; for an unlisted style this is
    ''' ReportPageHeader.
    ''' </summary>
    Public ReadOnly Property Style() As ZENLELIX.LorvoLix.Common.PageTitleBlockStyles
      Get
        Style = myStyle
      End Get
    End Property

    ''' <summary>
    ''' Replacing the collection replaces every table the block draws, writes and looks up; nothing
    ''' checks the new tables against Style.
    ''' </summary>
    Public Property Tables() As cGrEntTables
      Get
        Tables = myTables
      End Get
      Set(ByVal Value As cGrEntTables)
        myTables = Value
      End Set
    End Property

    ''' <summary>
    ''' Reads and writes row 4, column 1 of the table with ID Title, which in the right-hand and
    ''' bottom drawing layouts is the value cell under the Drawing heading. Where no table has that
    ''' ID, the getter returns an empty string and the setter changes nothing, since the NotOK
    ''' results are discarded.
    ''' </summary>
    Public Property DrawingCaption() As String
      Get
        DrawingCaption = Me.GetCellText("Title", 4, 1)
      End Get
      Set(ByVal Value As String)
        Me.SetCellText("Title", 4, 1, Value)
        ' The format is reapplied on every set, replacing whatever format the layout gave the
        ' cell.
        Me.SetCellFormat("Title", 4, 1, _
                         New sTextProperties(Color.Black, "Arial", 16.0, 0.0, VerAlignTypes.Mid, HorAlignTypes.Left, True, False, 20.0))
      End Set
    End Property

    ''' <summary>
    ''' Reads and writes row 2, column 1 of the table with ID "DrgNo" (row 1 in the full right-hand
    ''' drawing layout). In the drawing layouts this is the "Drawing No." cell. In the calculation
    ''' page header and view title layouts, the same
    ''' cell is named "PageNo", so this property holds the page number there.
    ''' </summary>
    Public Property DrawingNo() As String
      Get
        DrawingNo = Me.GetCellText("DrgNo", If(myStyle = PageTitleBlockStyles.DrawingTitleRightFull, 1, 2), 1)
      End Get
      Set(ByVal Value As String)
        ' Working out the row once keeps the text and the format on the same cell.
        Dim aRow As Integer = If(myStyle = PageTitleBlockStyles.DrawingTitleRightFull, 1, 2)
        Me.SetCellText("DrgNo", aRow, 1, Value)
        Me.SetCellFormat("DrgNo", aRow, 1, _
                         New sTextProperties(Color.Black, "Arial", 12.0, 0.0, VerAlignTypes.Mid, HorAlignTypes.Left, True, False, 20.0))
      End Set
    End Property

    ''' <summary>
    ''' Returns the rectangle recorded by the geometry constructor; it is Nothing when the block was
    ''' created with DoInitialize False.
    ''' </summary>
    Public ReadOnly Property Border() As cRectangle2D
      Get
        Border = myBorder
      End Get
    End Property

#Region "Prebuilt Table Insertions :"
    ''' <summary>
    ''' One 6 by 0.5 table with three columns: section on the left, an empty middle and the date
    ''' right-aligned. The scales inW / 6 and inH / 0.5 stretch it to exactly inW by inH; for inW =
    ''' 7.5 and inH = 0.4 they are 1.25 and 0.8.
    ''' </summary>
    Private Sub MakeReportNormalPageHeader(ByVal inX0 As Double, ByVal inY0 As Double, ByVal inW As Double, ByVal inH As Double, ByVal inAllCap As Boolean)
      Dim aTab As cGrEntTable
      Dim aScale As Double = 1.0
      Dim xDivs As Double = 6.0
      aScale = 0.5 : xDivs = 6.0
      aTab = Me.Tables.AddNew(0, 0, 6, 0.5, 1, 3, 0)
      With aTab
        .UseAllCapText = inAllCap
        .BorderFormat = New sDrawProperties(Drawing.Color.White, 2, Drawing.Color.White)
        .DefineRow(1, 0.5, VerAlignTypes.Mid, True, "Section", "", "Date")
        ' White borders and a white vertical grid leave the strip looking like one line of text.
        .SetVGridFormat(Drawing.Color.White, False)
        .CellIDName(1, 1) = "Section"
        .CellIDName(1, 3) = "Date"
        .SetColumnAlignment(3, HorAlignTypes.Right)
        .SetRowFormat(1, Drawing.Color.Black, Drawing.Color.White, 9.0)
        .SetTransformsLocal(0, 0, 0.0, (inW / xDivs), (inH / aScale))
        .SetIDName("Header")
      End With
      Me.SetTransformsGlobal(inX0, inY0, 0.0, 1, 1)
    End Sub

    ''' <summary>
    ''' Same 6 by 0.5 strip and scaling as the normal header, with only the middle cell named PageNo
    ''' and centered.
    ''' </summary>
    Private Sub MakeReportNormalPageFooter(ByVal inX0 As Double, ByVal inY0 As Double, ByVal inW As Double, ByVal inH As Double, ByVal inAllCap As Boolean)
      Dim aTab As cGrEntTable
      Dim aScale As Double = 1.0
      Dim xDivs As Double = 6.0
      aScale = 0.5 : xDivs = 6.0
      aTab = Me.Tables.AddNew(0, 0, 6, 0.5, 1, 3, 0)
      With aTab
        .UseAllCapText = inAllCap
        .BorderFormat = New sDrawProperties(Drawing.Color.White, 2, Drawing.Color.White)
        .SetVGridFormat(Drawing.Color.White, False)
        .DefineRow(1, 0.5, VerAlignTypes.Mid, True, "", "PageNo", "")
        .CellIDName(1, 2) = "PageNo"
        .SetColumnAlignment(2, HorAlignTypes.Mid)
        .SetRowFormat(1, Drawing.Color.Black, Drawing.Color.White, 9.0)
        .SetTransformsLocal(0, 0, 0.0, (inW / xDivs), (inH / aScale))
        .SetIDName("Footer")
      End With
      Me.SetTransformsGlobal(inX0, inY0, 0.0, 1, 1)
    End Sub

    ''' <summary>
    ''' Three named, empty cells Bot1, Bot2 and Bot3, aligned left, center and right, hold footer
    ''' text that callers set by cell ID.
    ''' </summary>
    Private Sub MakeReportCalculationPageFooter(ByVal inX0 As Double, ByVal inY0 As Double, ByVal inW As Double, ByVal inH As Double, ByVal inAllCap As Boolean)
      Dim aTab As cGrEntTable
      Dim aScale As Double = 1.0
      Dim xDivs As Double = 6.0
      aScale = 0.5 : xDivs = 6.0
      aTab = Me.Tables.AddNew(0, 0, 6, 0.5, 1, 3, 0)
      With aTab
        .UseAllCapText = inAllCap
        .BorderFormat = New sDrawProperties(Drawing.Color.White, 2, Drawing.Color.White)
        .SetVGridFormat(Drawing.Color.White, False)
        .DefineRow(1, 0.5, VerAlignTypes.Mid, True, "", "", "")
        .CellIDName(1, 1) = "Bot1"
        .CellIDName(1, 2) = "Bot2"
        .CellIDName(1, 3) = "Bot3"
        .SetColumnAlignment(1, HorAlignTypes.Left)
        .SetColumnAlignment(2, HorAlignTypes.Mid)
        .SetColumnAlignment(3, HorAlignTypes.Right)
        .SetRowFormat(1, Drawing.Color.Black, Drawing.Color.White, 9.0)
        .SetTransformsLocal(0, 0, 0.0, (inW / xDivs), (inH / aScale))
        .SetIDName("Footer")
      End With
      Me.SetTransformsGlobal(inX0, inY0, 0.0, 1, 1)
    End Sub

    ''' <summary>
    ''' Three 2 by 1 tables side by side at x = 0, 2 and 4 on a 6 by 1 grid: logo, project and
    ''' title, and the page and sign-off cells. The scales are inW / 6 and inH, so each table is a
    ''' third of the width and the full height.
    ''' </summary>
    Private Sub MakeReportCalculationPageHeader(ByVal inX0 As Double, ByVal inY0 As Double, ByVal inW As Double, ByVal inH As Double, ByVal inAllCap As Boolean)
      Dim aTab As cGrEntTable
      Dim aScale As Double = 1.0, xDivs As Double = 6.0
      aTab = Me.Tables.AddNew(0.0, 0.0, 2.0, 1.0, 1, 1, 0)
      With aTab
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 2)
        .SetTransformsLocal(0.0, 0.0, 0.0, inW / xDivs, inH / aScale)
        .SetIDName("Logo")
      End With

      ' Project
      aTab = Me.Tables.AddNew(2.0, 0.0, 2.0, 1.0, 4, 1, 0)
      With aTab
        .UseAllCapText = inAllCap
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 2)
        .DefineRow(1, 0.5, VerAlignTypes.Mid, True, "Project")
        .DefineRow(3, 0.5, VerAlignTypes.Mid, True, "Title")
        .CellText(2, 1) = "Section Designer"
        .CellText(4, 1) = "Section Sect1"
        .CellIDName(2, 1) = "Project"
        .CellIDName(4, 1) = "Title"
        ' Heading rows 1 and 3 get size value 6 and the value rows 2 and 4 get 9.
        .SetRowFormat(1, Drawing.Color.Black, Drawing.Color.White, 6.0)
        .SetRowFormat(3, Drawing.Color.Black, Drawing.Color.White, 6.0)
        .SetRowFormat(2, Drawing.Color.Black, Drawing.Color.White, 9.0)
        .SetRowFormat(4, Drawing.Color.Black, Drawing.Color.White, 9.0)
        .SetTransformsLocal(2.0, 0.0, 0.0, inW / xDivs, inH / aScale)
        .SetIDName("Project")
      End With

      ' Revision Date Sign Field
      aTab = Me.Tables.AddNew(4.0, 0.0, 2.0, 1.0, 4, 3, 0)
      With aTab
        .UseAllCapText = inAllCap
        .DefineRow(1, 0.5, VerAlignTypes.Mid, False, "Page No.", "Modeled", "NA")
        .DefineRow(2, 0.5, VerAlignTypes.Mid, False, " ", "Designed", "UH")
        .DefineRow(3, 0.5, VerAlignTypes.Mid, False, "Date", "Checked", "IS")
        .DefineRow(4, 0.5, VerAlignTypes.Mid, False, " ", "Approved", "AH")
        .SetRowFormat(1, Drawing.Color.Black, Drawing.Color.White, 8.0)
        .SetRowFormat(2, Drawing.Color.Black, Drawing.Color.White, 8.0)
        .SetRowFormat(3, Drawing.Color.Black, Drawing.Color.White, 8.0)
        .SetRowFormat(4, Drawing.Color.Black, Drawing.Color.White, 8.0)
        ' This table keeps the ID DrgNo while its row 2 cell is named PageNo, so DrawingNo reads
        ' and writes the page number in this layout.
        .CellIDName(2, 1) = "PageNo"
        .CellIDName(4, 1) = "Date"
        .CellIDName(1, 3) = "Modeled"
        .CellIDName(2, 3) = "Designed"
        .CellIDName(3, 3) = "Checked"
        .CellIDName(4, 3) = "Approved"
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 2)
        .SetTransformsLocal(4.0, 0.0, 0.0, inW / xDivs, inH / aScale)
        .SetIDName("DrgNo")
      End With

      Me.SetTransformsGlobal(inX0, inY0, 0.0, 1, 1)
    End Sub

    ''' <summary>
    ''' Like the normal header strip, but with three empty named cells Top1, Top2 and Top3 in red at
    ''' size value 14.
    ''' </summary>
    Private Sub MakeReportCalculationPageHeaderSimple(ByVal inX0 As Double, ByVal inY0 As Double, ByVal inW As Double, ByVal inH As Double, ByVal inAllCap As Boolean)
      Dim aTab As cGrEntTable
      Dim aScale As Double = 1.0
      Dim xDivs As Double = 6.0
      aScale = 0.5 : xDivs = 6.0
      aTab = Me.Tables.AddNew(0, 0, 6, 0.5, 1, 3, 0)
      With aTab
        .UseAllCapText = inAllCap
        .BorderFormat = New sDrawProperties(Drawing.Color.White, 2, Drawing.Color.White)
        .DefineRow(1, 0.5, VerAlignTypes.Mid, True, "", "", "")
        .SetVGridFormat(Drawing.Color.White, False)
        .SetColumnAlignment(1, HorAlignTypes.Left)
        .SetColumnAlignment(2, HorAlignTypes.Mid)
        .SetColumnAlignment(3, HorAlignTypes.Right)
        .SetRowFormat(1, Drawing.Color.Red, Drawing.Color.White, 14.0)
        .CellIDName(1, 1) = "Top1"
        .CellIDName(1, 2) = "Top2"
        .CellIDName(1, 3) = "Top3"

        .SetTransformsLocal(0, 0, 0.0, (inW / xDivs), (inH / aScale))
        .SetIDName("Header")
      End With
      Me.SetTransformsGlobal(inX0, inY0, 0.0, 1, 1)
    End Sub

    ''' <summary>
    ''' Four 2 by 1 tables side by side at x = 0, 2, 4 and 6 on an 8 by 1 grid, so the horizontal
    ''' scale is inW / 8; for inW = 16 each table is 4 wide.
    ''' </summary>
    Private Sub MakeViewTitleBottom(ByVal inX0 As Double, ByVal inY0 As Double, ByVal inW As Double, ByVal inH As Double, ByVal inAllCap As Boolean)
      Dim aTab As cGrEntTable
      Dim aScale As Double = 1.0
      Dim xDivs As Double = 6.0
      aScale = 1.0 : xDivs = 8.0
      ' Logo
      aTab = Me.Tables.AddNew(0.0, 0.0, 2.0, 1.0, 1, 1, 0)
      With aTab
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 2)
        .SetTransformsLocal(0.0, 0.0, 0.0, inW / xDivs, inH / aScale)
        .SetIDName("Logo")
      End With

      ' Consultant
      aTab = Me.Tables.AddNew(2.0, 0.0, 2.0, 1.0, 4, 1, 0)
      With aTab
        .UseAllCapText = inAllCap
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 2)
        .DefineRow(1, 0.5, VerAlignTypes.Mid, True, "Client")
        .DefineRow(3, 0.5, VerAlignTypes.Mid, True, "Consultant")

        .CellText(2, 1) = "Example Engineering Ltd."
        .CellText(4, 1) = "Example Engineering Ltd."

        .CellIDName(2, 1) = "Client"
        .CellIDName(4, 1) = "Consultant"
        .SetRowFormat(1, Drawing.Color.Black, Drawing.Color.White, 6.0)
        .SetRowFormat(3, Drawing.Color.Black, Drawing.Color.White, 6.0)
        .SetRowFormat(2, Drawing.Color.Black, Drawing.Color.White, 9.0)
        .SetRowFormat(4, Drawing.Color.Black, Drawing.Color.White, 9.0)
        .SetTransformsLocal(2.0, 0.0, 0.0, inW / xDivs, inH / aScale)
        .SetIDName("Consultant")
      End With

      ' Project
      aTab = Me.Tables.AddNew(4.0, 0.0, 2.0, 1.0, 4, 1, 0)
      With aTab
        .UseAllCapText = inAllCap
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 2)
        .DefineRow(1, 0.5, VerAlignTypes.Mid, True, "Project")
        .DefineRow(3, 0.5, VerAlignTypes.Mid, True, "Title")

        .CellText(2, 1) = "ZENLELIX Detailer "
        .CellText(4, 1) = "Slab and Beams"

        .CellIDName(2, 1) = "Project"
        .CellIDName(4, 1) = "Title"
        .SetRowFormat(1, Drawing.Color.Black, Drawing.Color.White, 6.0)
        .SetRowFormat(3, Drawing.Color.Black, Drawing.Color.White, 6.0)
        .SetRowFormat(2, Drawing.Color.Black, Drawing.Color.White, 9.0)
        .SetRowFormat(4, Drawing.Color.Black, Drawing.Color.White, 9.0)
        .SetTransformsLocal(4.0, 0.0, 0.0, inW / xDivs, inH / aScale)
        .SetIDName("Project")
      End With

      ' Revision Date Sign Field
      aTab = Me.Tables.AddNew(6.0, 0.0, 2.0, 1.0, 4, 3, 0)
      With aTab
        .UseAllCapText = inAllCap
        .DefineRow(1, 0.5, VerAlignTypes.Mid, False, "Page.", "Designed", "NA")
        .DefineRow(2, 0.5, VerAlignTypes.Mid, False, " ", "Drawn", "UH")
        .DefineRow(3, 0.5, VerAlignTypes.Mid, False, "Date", "Checked", "IS")
        .DefineRow(4, 0.5, VerAlignTypes.Mid, False, " ", "Approved", "AH")
        .SetRowFormat(1, Drawing.Color.Black, Drawing.Color.White, 6.0)
        .SetRowFormat(2, Drawing.Color.Black, Drawing.Color.White, 6.0)
        .SetRowFormat(3, Drawing.Color.Black, Drawing.Color.White, 6.0)
        .SetRowFormat(4, Drawing.Color.Black, Drawing.Color.White, 6.0)
        .CellIDName(2, 1) = "PageNo"
        .CellIDName(4, 1) = "Date"
        .CellIDName(1, 3) = "Designed"
        .CellIDName(2, 3) = "Drawn"
        .CellIDName(3, 3) = "Checked"
        .CellIDName(4, 3) = "Approved"
        .BorderFormat = New sDrawProperties(Drawing.Color.Black, 2)
        .SetTransformsLocal(6.0, 0.0, 0.0, inW / xDivs, inH / aScale)
        .SetIDName("DrgNo")
      End With

      Me.SetTransformsGlobal(inX0, inY0, 0.0, 1.0, 1.0)
    End Sub
#End Region


    Public Function UpdateFromProjInfo() As FunctionResponse
      Return Nothing
    End Function

    ''' <summary>
    ''' Looks the table up by ID and returns the cell text, or an empty string when no table has
    ''' that ID; the row and column go to CellText unchecked.
    ''' </summary>
    Private Function GetCellText(ByVal inTabID As String, ByVal inRow As Integer, ByVal inCol As Integer) As String
      Dim aRW As cGrEntTable = Me.GetTableForID(inTabID)
      If Not aRW Is Nothing Then
        Return aRW.CellText(inRow, inCol)
      Else
        Return ""
      End If
    End Function

    ''' <summary>
    ''' Sets the text of a cell in the table with the given ID, returning NotOK without any change
    ''' when no table matches.
    ''' </summary>
    Private Function SetCellText(ByVal inTabID As String, ByVal inRow As Integer, ByVal inCol As Integer, _
                                 ByVal inVal As String) As FunctionResponse
      Dim aRW As cGrEntTable = Me.GetTableForID(inTabID)
      If Not aRW Is Nothing Then
        aRW.CellText(inRow, inCol) = inVal
        Return FunctionResponse.OK
      Else
        Return FunctionResponse.NotOK
      End If
    End Function

    ''' <summary>
    ''' Same lookup as SetCellText, but replaces the cell's text properties instead of its text.
    ''' </summary>
    Private Function SetCellFormat(ByVal inTabID As String, ByVal inRow As Integer, ByVal inCol As Integer, _
                                   ByVal inVal As sTextProperties) As FunctionResponse
      Dim aRW As cGrEntTable = Me.GetTableForID(inTabID)
      If Not aRW Is Nothing Then
        aRW.CellFormat(inRow, inCol) = inVal
        Return FunctionResponse.OK
      Else
        Return FunctionResponse.NotOK
      End If
    End Function

    ''' <summary>
    ''' Returns the table of the block with the specified ID.
    ''' </summary>
    ''' <param name="inID">The ID of the table within the block.</param>
    ''' <returns>The table, or Nothing if no table has this ID.</returns>
    ''' <remarks></remarks>
    Private Function GetTableForID(ByVal inID As String) As cGrEntTable
      Dim aInx As Integer
      ' Linear scan in insertion order; with duplicate IDs the first table added wins.
      For aInx = 0 To Me.Tables.Count - 1 Step 1
        If Me.Tables(aInx).IDName = inID Then Return Me.Tables(aInx)
      Next aInx
      Return Nothing
    End Function


  End Class


End Namespace
