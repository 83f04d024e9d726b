Option Compare Text
Imports System.Runtime.CompilerServices
Imports System.Drawing
Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.ZENLELIXCommon
Imports System.Drawing.Printing
Imports System.IO

Namespace Gr2D

    ''' <summary>Represents a Table of Text</summary>
    ''' <remarks>A Table is treated as 2D graphic entity and can be drawn and it implements the iGraphicEntity2D interface. A Table consists of Rows, Columns and Cells.
    ''' Any Cell can have the font formatting and can contain any text. Columns may have titles which may be documented in cCaption objects in the Caption array.<br/> 
    ''' Row(0) and Col(o) may be used for data summaries and totals. Rows are numbered 0...NRows and Cols from 0..Ncols<br/> 
    ''' Calculation of Total spaces may be done with or without grid lines</remarks>
    <cClassID("c90e8540-9770-42c0-b0af-58590b9f8bba")> Partial Public Class cTextTable
        Implements iGraphicEntity2D, IComparable
        ''' <summary>Name of table for ID management</summary>
        Public IDName As String
        ''' <summary>Caption for the table</summary>
        Public Caption As String
        ''' <summary>Table border bounds in 2D</summary>
        Public Border As cRectangle2D
        ''' <summary>Number of rows in the table (from 0...NRows)</summary>
        ''' <remarks>Ensure that the array is dimmed as Tbl.Rows(0 to NRows) 
        ''' Row - 0 is usually an average. Row = 1... NRows is for table data, 
        ''' Cols variable is no of columns (from 1..NCols) for data, Col = 0 for Subtotals</remarks>
        Public Rows As cTableRow()
        ''' <summary>Number of columns in the table </summary>
        ''' <remarks>Ensure that the array is dimmed as Tbl.Cols(0 to NCols) 
        ''' Row - 0 is usually an average. Row = 1...NRows is for table data, 
        ''' Cols variable is no of columns (from 1..NCols) for data, Col = 0 for Subtotals</remarks>
        Public Cols As cTableCol()
        ''' <summary>All the cells indexed by row reference and column reference</summary>
        ''' <remarks> Any cell may plot text, a calculated equation with variables or an image. Any cell may be merged to cover additional cells</remarks>
        Public Cells(,) As sCellItem
        ''' <summary>Draw properties for the table border</summary>
        Public BorderFmt As sDrawProperties
        ''' <summary>Draw properties of the Vertical Grid lines</summary>
        Public VGridFmt As sDrawProperties
        ''' <summary>Draw properties of horizontal grid lines</summary>
        Public HGridFmt As sDrawProperties
        ''' <summary>Use a code number to indicate Table layout (0000 to HHHH to ...)</summary>
        ''' <remarks>It is intended to use for User defined tables</remarks>
        Public BorderCode As String 'Use for User defined Tables
        ''' <summary>Number of Rows taken to be Header rows</summary>
        ''' <remarks>This is used when splitting long tables</remarks>
        Public NumbHeaderRows As Integer
        ''' <summary>Number of columns to be take as Row Headers</summary>
        Public NumbHeaderCols As Integer
        ''' <summary>Indicates if the Table is using the preset style </summary>
        Public UseStyle As Boolean
        ''' <summary> True if the text in the table is to be scaled to fit within the table Cells</summary>
        ''' <remarks>False if the font size of the text is to be maintained independent of the table size</remarks>
        Public ScaleFontToFit As Boolean
        ''' <summary> Tag used when generating output for a whole member</summary>
        ''' <remarks>It usually contains the member name + Section name + special tag for the table</remarks>
        Public MembTag As String
        ''' <summary>Text is All caps - illustrating only </summary>
        Public AllCap As Boolean
        ''' <summary>Indicates if the Table is alive or has been deleted</summary>
        Public Alive As Boolean
        ''' <summary>Indicates that the drawing should not be scaled on paper</summary>
        Public DoNotScaleOnPage As Boolean
        ''' <summary>Global Transform for the table </summary>
        ''' <remarks>This is mainly used for translating (Dx, Dy) or scaling the table</remarks>
        Public TransGlobal As sTransforms2D 'Applied after the transformation determined by the
        ''' <summary>Local Transformation for the table</summary>
        ''' <remarks>It is in addition to the Global Transform</remarks>
        Public TransLocal As sTransforms2D '    'positions of the points and cells
        ''' <summary>An array of Shape Object for views to be displayed in the table Cells</summary>
        Public CellViews As sCellViews2D

        'Temporary / Intermediary Local variables for computation and display:
        ''' <summary>Indicates if partialview is to be used</summary>
        ''' <remarks>It is used for displaying a partial view of the table when it is too big to fit on screen</remarks>
        Public UsePartialView As Boolean
        Public ViewRowTop As Integer
        Public ViewNRows As Integer
        Public ViewColLeft As Integer
        Public ViewNCols As Integer
        ''' <summary>
        ''' X of each vertical grid line, from index 1 (left edge) to NCols + 1 (right edge). Stays
        ''' Nothing until GenerateRowColCords runs, which only happens from Draw2D,
        ''' WriteToGraphicFile or UpdateBounds.
        ''' </summary>
        Private myColX As Double()
        ''' <summary>
        ''' Y of each horizontal grid line, from index 1 (top edge) to NRows + 1 (bottom edge),
        ''' falling as the index rises. Filled at the same time as myColX.
        ''' </summary>
        Private myRowY As Double()

        ''' <summary>Constructs a new instance of cTextTable class</summary>
        Public Sub New()
            Me.New(True)
        End Sub

        ''' <summary>Constructs and initializes a new instance of cTextTable class from another instance</summary>
        ''' <param name="value">The instance of cTextTable class to initialize the new object from</param>
        Public Sub New(ByVal value As cTextTable)
            InitializeMeFrom(value)
        End Sub

        ''' <summary>Clones a cTextTable class from this instance</summary>
        ''' <returns></returns>
        Public Function Clone() As cTextTable
            ' The copy's arrays come from Array.Clone, which is shallow: any reference-type
            ' element is shared with this table.
            Dim CText As cTextTable = New cTextTable(Me)
            Return CText
        End Function

        ''' <summary>Initializes from members of another instance of the cTextTable object</summary>
        ''' <param name="value">The instance of cTextTable to copy members from</param>
        Protected Sub InitializeMeFrom(ByVal value As cTextTable)
            Dim Initialized As Boolean = True
            If (Not (value Is Nothing)) Then
                Dim lTextTable As cTextTable = TryCast(value, cTextTable)
                If (Not (lTextTable) Is Nothing) Then
                    Initialized = False
                    With lTextTable
                        IDName = .IDName
                        Caption = .Caption
                        Border = .Border
                        ' Rows, Cols and Cells must already exist, or calling Clone on them
                        ' throws. myColX and myRowY are not copied, so the copy has no grid
                        ' coordinates until it is drawn, exported or bounded.
                        Rows = CType(.Rows.Clone(), cTableRow())
                        Cols = CType(.Cols.Clone(), cTableCol())
                        Cells = CType(.Cells.Clone(), sCellItem(,))
                        BorderFmt = .BorderFmt
                        VGridFmt = .VGridFmt
                        HGridFmt = .HGridFmt
                        BorderCode = .BorderCode
                        NumbHeaderRows = .NumbHeaderRows
                        NumbHeaderCols = .NumbHeaderCols
                        UseStyle = .UseStyle
                        ScaleFontToFit = .ScaleFontToFit
                        MembTag = .MembTag
                        AllCap = .AllCap
                        Alive = .Alive
                        TransGlobal = .TransGlobal
                        TransLocal = .TransLocal
                        CellViews = .CellViews
                        UsePartialView = .UsePartialView
                        ViewRowTop = .ViewRowTop
                        ViewNRows = .ViewNRows
                        ViewColLeft = .ViewColLeft
                        ViewNCols = .ViewNCols
                        DoNotScaleOnPage = .DoNotScaleOnPage
                    End With
                End If
            End If
            If (Initialized) Then
            End If
        End Sub

        ''' <summary>Gets/Sets the text in the cell of the table identified by the string IDName </summary>
        ''' <param name="inIDName">The name to identify the Cell</param>
        ''' <remarks>If the cell IDName does not match in the table, it returns an empty string</remarks>
        Default Public Property CellText(ByVal inIDName As String) As String
            Get
                ' Option Compare Text makes these string comparisons case-insensitive, so IDName
                ' lookup ignores case, and a Nothing Text or IDName compares equal to "". Only
                ' rows and columns from 1 upward are searched, and the first match in row order
                ' wins. A duplicated IDName therefore reaches only its first cell.
                If inIDName <> "" Then
                    For LR = 1 To NRows
                        For LC = 1 To NCols
                            If Cells(LR, LC).IDName = inIDName Then
                                Return Cells(LR, LC).Text
                            End If
                        Next
                    Next
                End If
                Return ""
            End Get
            Set(ByVal value As String)
                ' An empty or unmatched name changes nothing and raises no error.
                If inIDName <> "" Then
                    For LR = 1 To NRows
                        For LC = 1 To NCols
                            If Cells(LR, LC).IDName = inIDName Then
                                Cells(LR, LC).Text = value
                                Return
                            End If
                        Next
                    Next
                End If
            End Set
        End Property

        ''' <summary>Gets/Sets the text format of a Cell identified by the Cell name (IDName) as sTextProperties</summary>
        ''' <param name="inIDName">The name to identify the Cell</param>
        ''' <remarks>If the cell IDName does not match in the table, it returns an empty string. This only returns/sets the formatting of the Cell
        ''' and not the content of the cell</remarks>
        Public Property CellFormat(ByVal inIDName As String) As sTextProperties
            Get
                ' Same search rules as CellText: case-insensitive, rows and columns from 1, first
                ' match wins.
                If inIDName <> "" Then
                    For LR = 1 To NRows
                        For LC = 1 To NCols
                            If Cells(LR, LC).IDName = inIDName Then
                                Return Cells(LR, LC).TextFmt
                            End If
                        Next
                    Next
                End If
                ' An empty or unmatched name returns Nothing rather than raising an error.
                Return Nothing
            End Get
            Set(ByVal value As sTextProperties)
                If inIDName <> "" Then
                    For LR = 1 To NRows
                        For LC = 1 To NCols
                            If Cells(LR, LC).IDName = inIDName Then
                                Cells(LR, LC).TextFmt = value
                                Return
                            End If
                        Next
                    Next
                End If
            End Set
        End Property

        ''' <summary>Gets/Sets the text format of a Cell identified by the row and column of the cell (return sTextProperties)</summary>
        ''' <param name="inRow">The row ID for the Cell to be fetched (row=1... NRows)</param>
        ''' <param name="inCol">The column ID for the Cell to be fetched (row=1... NCols)</param>
        ''' <remarks>It only assigns the Text Format of the Cell and not the content of the cell. The row or column are base 1 ie 1... Row or Columns (and not 0... Rows No of Rows)</remarks>
        Public Property CellFormat(ByVal inRow As Integer, ByVal inCol As Integer) As sTextProperties
            Get
                Return Cells(inRow, inCol).TextFmt
            End Get
            Set(ByVal value As sTextProperties)
                ' AllCaps in the assigned format is always replaced by the table's AllCap on the
                ' next line.
                Cells(inRow, inCol).TextFmt = value
                Cells(inRow, inCol).TextFmt.AllCaps = AllCap
            End Set
        End Property

        ''' <summary>Gets/Sets the draw color/style properties for the table border</summary>
        ''' <remarks></remarks>
        Public Property BorderFormat() As sDrawProperties
            Get
                Return Me.BorderFmt
            End Get
            Set(ByVal value As sDrawProperties)
                Me.BorderFmt = value
            End Set
        End Property

        ''' <summary>Sets/Gets the height of all the rows of the table to the same value</summary>
        ''' <param name="inHeight">The row height to be set for each row (inHeight is the height)</param>
        Public Sub SetRowHeight(ByVal inHeight As Double)
            ' Rows.Count - 1 equals the upper bound, so rows 1 to NRows change while row 0 keeps
            ' its height.
            For LR As Integer = 1 To Rows.Count - 1
                Rows(LR).Height = inHeight
            Next
        End Sub

        ''' <summary>Changes the width of all Columns of the table to be equally sized</summary>
        ''' <param name="inWidth"> The value</param>
        ''' <remarks></remarks>
        Public Sub SetColumnWidth(ByVal inWidth As Double)
            ' Cols.Count - 1 equals the upper bound, so columns 1 to NCols change while column 0
            ' keeps its width.
            For LC As Integer = 1 To Cols.Count - 1
                Cols(LC).Width = inWidth
            Next
        End Sub

        ''' <summary>Defines a column of the table</summary>
        ''' <param name="inID">The ID of the column (column ID from 1... NCols)</param>
        ''' <param name="inW">Width of the column </param>
        ''' <param name="inCap">The Caption for the head of the column</param>
        ''' <param name="inAlign">The position of the column Caption</param>
        Public Sub DefineColumn(ByVal inID As Integer, ByVal inW As Double, ByVal inCap As String, ByVal inAlign As HorAlignTypes)
            'Col 0 is just to be used as row titles
            If inID <= Cols.GetUpperBound(0) Then
                ' A column number above the upper bound is ignored without error.
                Cols(inID).Align = inAlign
                Cols(inID).Width = inW
                Cols(inID).Caption.Text = inCap
            End If
        End Sub

        ''' <summary>Get a text box for the cell centered in the cell space in the table</summary>
        ''' <param name="inRow">ID of t he row of the cell</param>
        ''' <param name="inCol">ID of the the Column of the table</param>
        ''' <returns>The cTextBox object with the text formatting and content of the table cell</returns>
        ''' <remarks>It is used to get the text box of the Cell and can be used to manipulate the content and draw it wherever necessary</remarks>
        Public Function GetCellTextBox(ByVal inRow As Integer, ByVal inCol As Integer) As cTextBox
            ' The position comes from the grid coordinates of the last GenerateRowColCords call,
            ' so the table must have been drawn, exported or bounded first. The centre is the
            ' midpoint between the cell's two grid lines in each direction. A row or column past
            ' the table returns an empty text box.
            If inRow <= NRows And inCol <= NCols Then
                Dim CenterX As Double = (myColX(inCol) + myColX(inCol + 1)) / 2
                Dim CenterY As Double = (myRowY(inRow) + myRowY(inRow + 1)) / 2
                Dim CellTextLoc As sPoint2D = New sPoint2D(CenterX, CenterY)
                Dim CellTextBox As cTextBox = New cTextBox(Cells(inRow, inCol).Text, CellTextLoc, 0)
                CellTextBox.TextProps = Cells(inRow, inCol).TextFmt
                CellTextBox.FitInRect = True

                CellTextBox.Rectangle = New cRectangle2D(myColX(inCol), myRowY(inRow), myColX(inCol + 1) - myColX(inCol), myRowY(inRow + 1) - myRowY(inRow))
                Return CellTextBox
            Else
                Return New cTextBox()
            End If
        End Function

        ''' <summary>Returns the cell Text given the row and column ID</summary>
        ''' <param name="inRow">ID of row (from 1..NRows)</param>
        ''' <param name="inCol">ID of the column (from 1..Ncols)</param>
        ''' <remarks>This is the most common way of accessing values in the table.</remarks>
        Default Public Property CellText(inRow As Integer, inCol As Integer) As String
            Get
                Return Cells(inRow, inCol).Text
            End Get
            Set(value As String)
                Cells(inRow, inCol).Text = value
            End Set
        End Property

        ''' <summary>Sets the visibility or invisibility (not drawn) of the Grids and the border</summary>
        Public Sub SetBorderAndGridVisibility(ByVal inBorder As Boolean, ByVal inVerticalGrid As Boolean, ByVal inHorizontalGrid As Boolean)
            ' The border is hidden through Outlined, not Visible. WriteToGraphicFile tests
            ' BorderFmt.Visible, which this method leaves unchanged.
            VGridFmt.Visible = inVerticalGrid
            HGridFmt.Visible = inHorizontalGrid
            Me.BorderFmt.Outlined = inBorder
        End Sub

        ''' <summary>Sets the Color, style, fill color for the table border</summary>
        ''' <param name="LineColor">Color of the border</param>
        ''' <param name="FillColor">Fill color if the drawing is filled</param>
        ''' <param name="Outlined">Outlined - True / False</param>
        ''' <param name="LineWidth">Width of the line</param>
        ''' <param name="Filled">Indicates if the table is filled or not</param>
        ''' <param name="Transparency">Transperency of the shape</param>
        Public Sub SetBorderFormat(ByVal LineColor As Color, ByVal FillColor As Color, Optional ByVal Outlined As Boolean = True,
                                   Optional ByVal LineWidth As Double = 1.0, Optional ByVal Filled As Boolean = False, Optional ByVal Transparency As Integer = 0)
            BorderFmt.Filled = Filled
            BorderFmt.FillColor1 = FillColor
            BorderFmt.LineColor = LineColor
            BorderFmt.LineWidth = LineWidth
            BorderFmt.Outlined = Outlined
            BorderFmt.Transparancy = Transparency
        End Sub

        ''' <summary>Sets the line color, width and style of the Vertical Grid Lines</summary>
        Public Sub SetVGridFormat(ByVal LineColor As Color, Optional ByVal Outlined As Boolean = True,
                                   Optional ByVal LineWidth As Double = 1.0, Optional ByVal LineStyle As System.Drawing.Drawing2D.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid)
            VGridFmt.LineColor = LineColor
            VGridFmt.LineWidth = LineWidth
            VGridFmt.Outlined = Outlined
            VGridFmt.LineStyle = LineStyle
            ' Visible follows Outlined, so passing Outlined = False also hides the vertical grid
            ' lines.
            VGridFmt.Visible = Outlined
        End Sub

        ''' <summary>Sets the line color, width and style of the horixontal grid lines</summary>
        Public Sub SetHGridFormat(ByVal LineColor As Color, Optional ByVal Outlined As Boolean = True,
                                   Optional ByVal LineWidth As Double = 1.0, Optional ByVal LineStyle As System.Drawing.Drawing2D.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid)
            HGridFmt.LineColor = LineColor
            HGridFmt.LineWidth = LineWidth
            HGridFmt.Outlined = Outlined
            HGridFmt.LineStyle = LineStyle
            ' Visible follows Outlined, so passing Outlined = False also hides the horizontal grid
            ' lines.
            HGridFmt.Visible = Outlined
        End Sub

        ''' <summary>Set the Text Format like for all cells in the Column (base on ID = 0... NCols-1)</summary>
        Public Sub SetColumnFormat(ByVal inID As Integer, ByVal TextColor As Color, ByVal FillColor As Color, Optional ByVal FontSize As Double = 8,
                                   Optional ByVal IsBold As Boolean = False, Optional ByVal IsItalic As Boolean = False, Optional ByVal Alignment As HorAlignTypes = HorAlignTypes.Left,
                                   Optional ByVal Filled As Boolean = False, Optional ByVal Transparency As Integer = 0)
            Dim LR As Integer
            ' Only rows 1 to the last row are formatted, and row 0 keeps its cell formats. The
            ' alignment is stored on the column and copied into each cell at draw time.
            Dim LastRowID As Integer = Rows.GetUpperBound(0)
            With Cols(inID)
                .Align = Alignment
                .FillColor = FillColor
                .Filled = Filled
                .Transparancy = Transparency
            End With
            For LR = 1 To LastRowID
                With Cells(LR, inID)
                    .TextFmt.Bold = IsBold
                    .TextFmt.Italic = IsItalic
                    .TextFmt.Size = FontSize
                    .TextFmt.Color = TextColor
                    .TextFmt.AllCaps = AllCap
                End With
            Next
        End Sub

        ''' <summary>Sets the text properties like for all cells in the row (Row from 0... Rows-1)</summary>
        Public Sub SetRowFormat(ByVal inID As Integer, ByVal TextColor As Color, ByVal FillColor As Color, Optional ByVal FontSize As Double = 8,
                               Optional ByVal IsBold As Boolean = False, Optional ByVal IsItalic As Boolean = False, Optional ByVal Alignment As VerAlignTypes = VerAlignTypes.Mid,
                               Optional ByVal Filled As Boolean = False, Optional ByVal Transparency As Integer = 0)
            Dim LC As Integer
            ' Only columns 1 to the last column are formatted, and column 0 keeps its cell
            ' formats. The vertical alignment is stored on the row and copied into each cell at
            ' draw time.
            Dim lastColID As Integer = Cols.GetUpperBound(0)
            With Rows(inID)
                .Align = Alignment
                .FillColor = FillColor
                .Filled = Filled
                .Transparancy = Transparency
            End With
            For LC = 1 To lastColID
                With Cells(inID, LC)
                    .TextFmt.Bold = IsBold
                    .TextFmt.Italic = IsItalic
                    .TextFmt.Size = FontSize
                    .TextFmt.Color = TextColor
                    .TextFmt.AllCaps = AllCap
                End With
            Next
        End Sub

        ''' <summary>Sets the row alignment </summary>
        Public Sub SetRowAlignment(ByVal inID As Integer, ByVal Alignment As Common.VerAlignTypes)
            Dim LC As Integer
            Dim lastColID As Integer = Cols.GetUpperBound(0)
            ' Draw2D overwrites each cell's VAlign from the row's Align on every draw, which is
            ' why the row is set here as well as the cells.
            With Rows(inID)
                .Align = Alignment
            End With
            For LC = 1 To lastColID
                With Cells(inID, LC)
                    .TextFmt.VAlign = Alignment
                End With
            Next
        End Sub

        ''' <summary>Assigns an image to be displayed in the table cell or between specified table cells (row range and column range)</summary>
        ''' <param name="inFile">Name of the image file (with path) with the image</param>
        ''' <param name="inRow1">Top row for the view range of image</param>
        ''' <param name="inRow2">Bottom row for the view range of the image</param>
        ''' <param name="inCol1">Left Column for the view range of the image</param>
        ''' <param name="inCol2">Right Column of the view range of the image</param>
        ''' <remarks></remarks>
        Public Sub SetCellImage(ByVal inFile As String, ByVal inRow1 As Integer, ByVal inRow2 As Integer,
                                 ByVal inCol1 As Integer, ByVal inCol2 As Integer)
            ' Row2 and Col2 are used as grid lines when drawing, so a view of cell (r, c) alone
            ' takes r, r + 1, c and c + 1.
            Dim lView1 As New sCellView2D(inRow1, inRow2, inCol1, inCol2, inFile)
            Me.CellViews.Add(lView1)
        End Sub

        ''' <summary>Analyzes the cell data and merges cells which contain continuous multiline text (to be wrapped in the cell)</summary>
        Public Sub AutoMergeRowCells()
            ' A cell's span becomes 2 when the cell to its right is blank after trimming, and 3
            ' when the one after that is blank too. The span of 3 is only tried while LC + 2 is
            ' below NCols. Spans are only ever set here, never reduced. With NCols = 5 and a row
            ' of "A", "", "", "B", "C", cell 1 gets a span of 3 and cell 2 a span of 2.
            For LR As Integer = 1 To NRows
                For LC As Integer = 1 To NCols - 1
                    Dim LText As String = Cells(LR, LC + 1).Text
                    If LText <> "" Then LText = LText.Trim
                    If LText = "" Then
                        Cells(LR, LC).NCols = 2
                        If LC < NCols - 2 Then
                            Dim LText2 As String = Cells(LR, LC + 2).Text
                            If LText2 <> "" Then LText2 = LText2.Trim
                            If LText2 = "" Then Cells(LR, LC).NCols = 3
                        End If
                    End If
                Next
            Next
        End Sub

        ''' <summary>Merges a block of cells into one cell (merging cells)</summary>
        ''' <param name="inRow1">The starting row of the range of rows of cells to be merged</param>
        ''' <param name="inNRow">The ending row of the range of rows of cells to be merged</param>
        ''' <param name="inCol1">The starting column of the range of cells to be merged</param>
        ''' <param name="inNCol">The ending column of the range of columns of cells to be merged</param>
        Public Sub MergeCells(ByVal inRow1 As Integer, ByVal inNRow As Integer, ByVal inCol1 As Integer, ByVal inNCol As Integer)
            ' inNRow and inNCol are counts, not end indices. Every cell in the block stores how
            ' many rows and columns remain from it to the block's bottom-right corner. Merging 2
            ' rows and 3 columns from (2, 3) gives (2, 3) a span of 2 by 3, (2, 5) a span of 2 by
            ' 1 and (3, 5) a span of 1 by 1. Draw2D depends on this to suppress grid lines inside
            ' the block.
            Dim LR, lRowSpan, LC, lColSpan As Integer
            For LR = inRow1 To inRow1 + inNRow - 1
                lRowSpan = inRow1 + inNRow - LR
                For LC = inCol1 To inCol1 + inNCol - 1
                    lColSpan = inCol1 + inNCol - LC
                    Cells(LR, LC).NRows = lRowSpan
                    Cells(LR, LC).NCols = lColSpan
                Next
            Next
        End Sub

        ''' <summary>Sets a table to adjust the right hand size of columns to wrap to the content of text in the cells</summary>
        ''' <returns></returns>
        ''' <remarks>This computation is done in model units. Ensure that you set the app.Fact1D to reflect all the screen to model factor in App.Initialize</remarks>
        Public Function TrimRowsWrapContent() As FunctionResponse
            Dim LastTextRow As Integer
            Dim LastRowID As Integer = Rows.GetUpperBound(0)
            Dim LastColumn As Integer = Cols.GetUpperBound(0)
            'First find the bottom most row with some text
            For LR As Integer = 1 To LastRowID
                For LC As Integer = 1 To LastColumn
                    If Cells(LR, LC).Text <> "" Then LastTextRow = LR
                Next
            Next
            ' LastTextRow is the last row holding any text, plus one extra row kept below it when the
            ' table has one. A table with no text at all keeps one row.
            LastTextRow = Math.Min(LastTextRow + 1, LastRowID)
            ReDim Preserve Rows(LastTextRow)
            ' Only indices from 1 are copied, so row 0 and column 0 of the new cell array start
            ' empty.
            Dim TmpCells(LastTextRow, LastColumn) As sCellItem
            For LR As Integer = 1 To LastTextRow
                For LC As Integer = 1 To LastColumn
                    TmpCells(LR, LC) = Cells(LR, LC)
                    'Also check if some cells expand into the trimmed space
                    If TmpCells(LR, LC).RowID + TmpCells(LR, LC).NRows > LastTextRow Then
                        TmpCells(LR, LC).NRows = LastTextRow - TmpCells(LR, LC).RowID
                    End If
                Next
            Next
            Cells = TmpCells
            'Set the Table border
            Dim ltotalheight As Double = 0
            For LR As Integer = 1 To LastTextRow
                ltotalheight += Rows(LR).Height
            Next
            ' Border.Height becomes the sum of the kept row heights, which makes the row scaling
            ' factor in GenerateRowColCords exactly 1.
            Border.Height = ltotalheight
        End Function

        ''' <summary>Trims both rows and columns of a table to the wrap to the content of text in the cells</summary>
        ''' <returns></returns>
        ''' <remarks>This computation is done in model units. Ensure that you set the app.Fact1D to generate all the screen to model factor in App.Initialize</remarks>
        Public Function TrimAllToWrapContent() As FunctionResponse
            Dim LastRow, LastColumn As Integer
            Dim LastRowID As Integer = Rows.GetUpperBound(0)
            Dim LastColID As Integer = Cols.GetUpperBound(0)
            For LR As Integer = 1 To LastRowID
                For LC As Integer = 1 To LastColID
                    If Cells(LR, LC).Text <> "" Then LastRow = LR
                Next
            Next
            For LC As Integer = 1 To LastColID
                For LR As Integer = 1 To LastRowID
                    If Cells(LR, LC).Text <> "" Then LastColumn = LC
                Next
            Next
            ' Both limits keep one empty row and one empty column beyond the last text, where the
            ' table has them. A table with no text keeps one of each. Row 0 and column 0 of the new
            ' cell array start empty.
            LastColumn = Math.Min(LastColumn + 1, LastColID)
            LastRow = Math.Min(LastRow + 1, LastRowID)

            ReDim Preserve Cols(LastColumn)
            ReDim Preserve Rows(LastRow)
            Dim TmpCells(LastRow, LastColumn) As sCellItem
            For LR As Integer = 1 To LastRow
                For LC As Integer = 1 To LastColumn
                    TmpCells(LR, LC) = Cells(LR, LC)
                    'Also check if some cells expand into the trimmed space
                    If TmpCells(LR, LC).ColID + TmpCells(LR, LC).NCols > LastColumn Then
                        TmpCells(LR, LC).NCols = LastColumn - TmpCells(LR, LC).ColID
                    End If
                    If TmpCells(LR, LC).RowID + TmpCells(LR, LC).NRows > LastRow Then
                        TmpCells(LR, LC).NRows = LastRow - TmpCells(LR, LC).RowID
                    End If
                Next
            Next
            Cells = TmpCells
            'Set the Table border
            Dim ltotalheight As Double = 0
            For LR As Integer = 1 To LastRow
                ltotalheight += Rows(LR).Height
            Next
            Dim ltotalwidth As Double = 0
            For LC As Integer = 1 To LastColumn
                ltotalwidth += Cols(LC).Width
            Next
            ' Border becomes the sum of the kept widths and heights, so both scaling factors
            ' become exactly 1.
            Border.Width = ltotalwidth
            Border.Height = ltotalheight
        End Function

        ''' <summary>Updates a datagrid so that it can display the table content and formatting as non-functional control</summary>
        ''' <param name="inGrid"></param>
        Public Sub UpdateGridDisplay(ByVal inGrid As System.Windows.Forms.DataGridView)
            Dim LC As Integer
            Dim lastrowID As Integer = Rows.GetUpperBound(0)
            Dim lastcolumnID As Integer = Cols.GetUpperBound(0)
            Dim lWidth As Double
            With inGrid
                .SelectAll()
                .ClearSelection()
                ' The grid gets one row per table row, including row 0. Grid column LC - 1 shows
                ' table column LC. The grid is for display only, so it has no new-row line.
                .AllowUserToAddRows = False
                .RowCount = lastrowID + 1
                .ColumnCount = lastcolumnID
                .Columns(0).DefaultCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.BottomRight
                .Columns(0).Width = 50
                .Rows(0).Height = 24
            End With
            For LC = 1 To lastcolumnID
                lWidth += Cols(LC).Width
            Next
            ' Grid widths are spread in proportion to the table's column widths. A 600-pixel grid
            ' with widths 1, 2 and 3 gives 100, 200 and 300 pixels. The loop below replaces the
            ' 50-pixel width set on column 0.
            Dim gridFactor As Double = inGrid.Width / lWidth
            For LC = 1 To lastcolumnID
                inGrid.Columns(LC - 1).Width = CInt(Cols(LC).Width * gridFactor)
                For LR As Integer = 0 To lastrowID
                    inGrid(LC - 1, LR).Value = Cells(LR, LC).Text
                Next
            Next
        End Sub

        ''' <summary>Duplicated in cTextTables with cTextTable - keep current</summary>
        ''' <param name="inRow1"></param>
        ''' <param name="inRow2"></param>
        ''' <param name="inCol1"></param>
        ''' <param name="inCol2"></param>
        ''' <param name="inView"></param>
        ''' <param name="inMar"></param>
        Public Sub AddCellView(ByVal inRow1 As Integer, ByVal inRow2 As Integer, ByVal inCol1 As Integer, ByVal inCol2 As Integer, ByVal inView As sView2D, ByVal inMar As sMargins2D)
            Dim lView As New sCellView2D(inRow1, inRow2, inCol1, inCol2, inView)
            lView.Margins = inMar
            Me.CellViews.Add(lView)
        End Sub

        ''' <summary>Gets the X position/co-ordinate array for all the vertical grid lines/columns</summary>
        Public ReadOnly Property ColXCords As Double()
            Get
                Return myColX
            End Get
        End Property

        ''' <summary>Gets the Y position/co-ordinate array for all the horizontal grid lines/rows</summary>
        Public ReadOnly Property RowYCords As Double()
            Get
                Return myRowY
            End Get
        End Property

        ''' <summary>Gets/Sets the absolute number of columns in the table (column reference is 0...Ncols)</summary>
        Public Property NCols() As Integer
            Get
                ' Reading NCols while Cols is Nothing creates a one-element array, so this getter
                ' has a side effect and returns 0.
                If Not Cols Is Nothing Then
                    Return Cols.GetUpperBound(0)
                Else
                    Cols = New cTableCol(0) {}
                    Return 0
                End If
            End Get
            Set(ByVal value As Integer)
                ' Only Cols is resized, keeping its existing entries. Cells is not resized and
                ' must be enlarged separately before the new columns are used.
                ReDim Preserve Cols(value)
            End Set
        End Property

        ''' <summary>Gets/Sets the absolute number of rows in the table  (Row reference is 0... NRows)</summary>
        Public Property NRows() As Integer
            Get
                ' Reading NRows while Rows is Nothing creates a one-element array, so this getter
                ' has a side effect and returns 0.
                If Not Rows Is Nothing Then
                    Return Rows.GetUpperBound(0)
                Else
                    Rows = New cTableRow(0) {}
                    Return 0
                End If
            End Get
            Set(ByVal value As Integer)
                ' Only Rows is resized, keeping its existing entries. Cells is not resized and
                ' must be enlarged separately before the new rows are used.
                ReDim Preserve Rows(value)
            End Set
        End Property

        ''' <summary>Splits a table into multiple tables by Rows retaining the specified height (Not commented)</summary>
        ''' <param name="inHeight">The height to be retained in the split table by row division</param>
        ''' <returns>Returns the array of all split tables as cTextTables</returns>
        ''' <remarks></remarks>
        Public Function SplitByHeight(ByVal inHeight As Double) As cTextTables
            Dim lHeight As Double
            Dim LRet As New cTextTables(0)
            lHeight = Me.Border.Height
            If lHeight > inHeight Then
                ' Parts are numbered from 1, and Tables(0) stays unused. With six rows of height
                ' 1, a Border.Height of 12 and an inHeight of 5, compfact is 2 and two parts are
                ' made, holding rows 1-3 and 4-6; the third slot is dropped when the rows run out.
                Dim NewTabCount As Integer = CInt(Math.Ceiling(lHeight / inHeight))
                ReDim LRet.Tables(NewTabCount)
                Dim StartRow As Integer = 1
                Dim LastRow As Integer = 1
                Dim hactual As Double
                'First get a compression factor
                Dim totalrowht As Double = 0
                For LR As Integer = 1 To NRows
                    totalrowht += Rows(LR).Height
                Next
                ' Heights are scaled as in drawing, so the split points match the table as drawn.
                Dim compfact As Double = Border.Height / totalrowht
                Dim LNew As Integer
                For LNew = 1 To NewTabCount
                    If StartRow > NRows Then
                        ReDim Preserve LRet.Tables(LNew - 1)
                        Exit For
                    End If
                    'Get the last row for the table by height
                    hactual = 0
                    For LR As Integer = StartRow To NRows
                        hactual += Rows(LR).Height * compfact
                        ' The row that crosses inHeight stays in the current part.
                        If hactual > inHeight Then
                            LastRow = LR
                            Exit For
                        End If
                    Next
                    'and generate the table
                    If LastRow < StartRow Then LastRow = Me.NRows
                    ' Each part's height is the scaled height of its own rows, including the
                    ' crossing row.
                    Dim LNewTable As New cTextTable(0, 0, Me.Border.Width, hactual, LastRow - StartRow + 1, Me.NCols, Me.BorderFmt.Outlined, True, True, "1111")
                    Dim LNewRow As Integer = 0
                    For LR As Integer = StartRow To LastRow
                        LNewRow += 1
                        For LC As Integer = 1 To NCols
                            LNewTable.Cells(LNewRow, LC) = Me.Cells(LR, LC)
                        Next
                        LNewTable.Rows(LNewRow) = Rows(LR)
                    Next
                    ' The next part starts after LastRow, so the boundary row is in this part only.
                    StartRow = LastRow + 1
                    For LC As Integer = 1 To NCols
                        LNewTable.Cols(LC) = Me.Cols(LC)
                    Next
                    'Insert in the array
                    LRet.Tables(LNew) = LNewTable
                Next
            Else
                ' A table that already fits comes back as a single clone in Tables(1).
                ReDim LRet.Tables(1)
                LRet.Tables(1) = Me.Clone()
            End If
            Return LRet
        End Function

        ''' <summary>Splits the table into equal parts (vertically) by the number of parts specified</summary>
        ''' <param name="inNos">Number of parts to divide the table (into)</param>
        ''' <returns>The Array of split Tables as cTextTables</returns>
        ''' <remarks></remarks>
        Public Function SplitEquallyInHeight(ByVal inNos As Integer) As cTextTables
            Dim lHeight As Double
            Dim LRet As New cTextTables(0)
            lHeight = Me.Border.Height
            If inNos > 1 Then
                Dim ltotrows As Integer = NRows
                'If the number of rows is even, repeat the last row so that the table can be balanced out
                If ZENLELIX.LorvoLix.Common.xApp.IsEven(ltotrows) Then
                    NRows += 1
                    ReDim Preserve Rows(NRows)
                    Me.Rows(NRows) = Me.Rows(NRows - 1)
                End If
                'Redim the table
                ReDim LRet.Tables(inNos)
                Dim StartRow As Integer = 1
                Dim LastRow As Integer = 1
                ' Each part after the first repeats row 1 as its header, so it holds one source
                ' row fewer. With NRows = 9 and inNos = 3, NRowsEach is 4 and the parts take
                ' rows 1-4, 5-7 and 8-9.
                Dim NRowsEach As Integer = CInt(Math.Ceiling((NRows - 1) / inNos)) + 1
                ' Every part gets an equal share of the border height, whatever the heights of its
                ' own rows.
                Dim HEach As Double = lHeight / inNos
                For LNew As Integer = 1 To inNos
                    StartRow = (LNew - 1) * NRowsEach + 1
                    LastRow = LNew * NRowsEach
                    If LNew > 2 Then
                        StartRow -= (LNew - 2)
                        LastRow -= (LNew - 2)
                    End If
                    Dim LNewTable As New cTextTable(0, 0, Me.Border.Width, HEach, LastRow - StartRow + 1, Me.NCols, Me.BorderFmt.Outlined, True, True, "1111")
                    Dim LNewRow As Integer = 0
                    LastRow = Math.Min(LastRow, NRows)
                    ' Every part after the first starts with a copy of row 1 as a header. Only the
                    ' first part keeps the caption.
                    If LNew > 1 Then
                        LNewRow += 1
                        For LC As Integer = 1 To NCols
                            LNewTable.Cells(LNewRow, LC) = Me.Cells(1, LC)
                        Next
                        LNewTable.Rows(LNewRow) = Me.Rows(1)
                    Else
                        LNewTable.Caption = Caption
                    End If
                    Dim BotRowID As Integer = Cells.GetUpperBound(0)
                    For LR As Integer = StartRow To LastRow
                        LNewRow += 1
                        ' The first check keeps writes within the new table's rows. The second
                        ' skips source rows that exist in Rows but not in Cells, leaving those
                        ' cells empty.
                        If LNewRow <= LNewTable.NRows Then
                            If LR <= BotRowID Then
                                For LC As Integer = 1 To NCols
                                    LNewTable.Cells(LNewRow, LC) = Me.Cells(LR, LC)
                                Next
                            End If
                            LNewTable.Rows(LNewRow) = Rows(LR)
                        End If
                    Next

                    For LC As Integer = 1 To NCols
                        LNewTable.Cols(LC) = Cols(LC)
                    Next

                    'Copy the views
                    Dim LV As Integer
                    If CellViews.Count > 0 Then
                        For LV = 1 To CellViews.Count
                            ' Only views lying within the part's rows are carried over, with Row1
                            ' strictly after StartRow. They are renumbered so that StartRow
                            ' becomes row 1.
                            If CellViews(LV).Row1 > StartRow And CellViews(LV).Row2 <= LastRow Then
                                Dim lView As sCellView2D = CellViews(LV)
                                lView.Row1 -= StartRow - 1
                                lView.Row2 -= StartRow - 1
                                LNewTable.CellViews.Add(lView)
                            End If
                        Next
                    End If
                    'Insert in the array
                    LRet.Tables(LNew) = LNewTable
                Next
                ' The repeated row was only for the split; this table keeps its own rows.
                NRows = ltotrows
            Else
                ReDim LRet.Tables(1)
                LRet.Tables(1) = Me.Clone()
            End If
            Return LRet
        End Function

        ''' <summary>Splits the table into two for presentation</summary>
        ''' <param name="inHTop">The split height of the top portion of the table</param>
        ''' <param name="inRepeatHeader">True if the header rows are to be repeated in the split portion</param>
        ''' <returns>An array of the split table portions as cTextTables variable</returns>
        ''' <remarks>This takes into consideration the relative height of cells rather than the text heights in each cell</remarks>
        Public Function SplitIntoTwoByHeight(ByVal inHTop As Double, ByVal inRepeatHeader As Boolean) As cTextTables
            'Get the height accomplished
            Dim totalht As Double = 0
            For LR As Integer = 1 To NRows
                totalht += Rows(LR).Height
            Next
            ' Heights are scaled as in drawing. The row that crosses inHTop goes into the top
            ' part.
            Dim compfact As Double = Border.Height / totalht
            Dim achievedht As Double = 0
            Dim LastRow As Integer = NRows
            For LR As Integer = 1 To NRows
                achievedht += Rows(LR).Height * compfact
                If achievedht > inHTop Then
                    LastRow = LR
                    Exit For
                End If
            Next
            Dim lRet As New cTextTables(0)
            Dim lSection As cTextTable = Me.ExtractPortionByRows(1, LastRow, False)
            ' The top part's border is forced to inHTop and the bottom part gets the rest. A
            ' Border.Height of 20 with an inHTop of 8 gives 8 and 12. Each part's rows are
            ' rescaled to fill those heights when drawn.
            lSection.Border.Height = inHTop
            lRet.Add(lSection)
            If LastRow < Me.NRows Then
                Dim lSection2 As cTextTable = Me.ExtractPortionByRows(LastRow + 1, Me.NRows, inRepeatHeader)
                lSection2.Border.Height = Border.Height - inHTop
                lRet.Add(lSection2)
            End If
            Return lRet
        End Function

        ''' <summary>Extracts a Portion of a table based on the specified row range from the larger table</summary>
        ''' <param name="inRow1">The Row from the original table to use as the starting row in the portion extraction (row to row)</param>
        ''' <param name="inRow2">The Row from the original table to use as the ending row in the portion extraction (row to row)</param>
        ''' <param name="inAddHeader">True if the Header is to be added as the first few rows of the new table </param>
        ''' <returns>The cTextTable object for the portion extracted</returns>
        ''' <remarks></remarks>
        Public Function ExtractPortionByRows(ByVal inRow1 As Integer, ByVal inRow2 As Integer, ByVal inAddHeader As Boolean) As cTextTable
            Dim LNewRow As Integer
            Dim LRowOrig, LColOrig As Integer
            Dim totalhtorig As Double = 0
            ' Header rows repeated at the top are counted with the range.
            Dim LHeadRows As Integer = If(inAddHeader = True And inRow1 > 1, NumbHeaderRows, 0)
            For LR As Integer = 1 To LHeadRows
                totalhtorig += Rows(LR).Height
            Next
            For LR As Integer = inRow1 To inRow2
                totalhtorig += Rows(LR).Height
            Next
            ' The new table is sized for the header rows and inRow1 to inRow2, and its height is
            ' the unscaled sum of those rows.
            Dim LMini As New cTextTable(0, 0, Me.Border.Width, totalhtorig, LHeadRows + inRow2 - inRow1 + 1, Me.NCols, Me.BorderFmt.Outlined, True, True, "1111")
            LNewRow = 0
            'if there are header lines
            If LHeadRows > 0 Then
                For LRowOrig = 1 To LHeadRows
                    LNewRow += 1
                    For LColOrig = 1 To NCols
                        LMini.Cells(LNewRow, LColOrig) = Cells(LRowOrig, LColOrig)
                    Next
                    LMini.Rows(LNewRow) = Rows(LRowOrig)
                Next
            Else
                LMini.Caption = Caption
            End If
            Dim LastRowID As Integer = Cells.GetUpperBound(0)
            For LRowOrig = inRow1 To inRow2
                LNewRow += 1
                ' The first check keeps writes within the new table's rows. The second skips
                ' source rows that have a Rows entry but no Cells row.
                If LNewRow <= LMini.NRows Then
                    If LRowOrig <= LastRowID Then
                        For LColOrig = 1 To NCols
                            LMini.Cells(LNewRow, LColOrig) = Cells(LRowOrig, LColOrig)
                        Next
                    End If
                    LMini.Rows(LNewRow) = Rows(LRowOrig)
                End If
            Next
            For LColOrig = 1 To Me.NCols
                LMini.Cols(LColOrig) = Cols(LColOrig)
            Next
            Dim LV, LNewViews As Integer
            LNewViews = 0
            'Copy the views
            For LV = 1 To CellViews.Count
                ' Only views lying wholly inside inRow1 to inRow2 are copied, renumbered from
                ' inRow1. A view from row 12 with an inRow1 of 10 starts at row 3.
                If CellViews(LV).Row1 >= inRow1 And CellViews(LV).Row2 <= inRow2 Then
                    LNewViews += 1
                    LMini.CellViews.Add(CellViews(LV))
                    LMini.CellViews.Items(LNewViews).Row1 = CellViews(LV).Row1 - inRow1 + 1
                    LMini.CellViews.Items(LNewViews).Row2 = CellViews(LV).Row2 - inRow1 + 1
                End If
            Next
            ' The part inherits the header count and formats, so it draws like the source and can
            ' be split again.
            LMini.NumbHeaderRows = NumbHeaderRows
            LMini.BorderFormat = BorderFormat
            LMini.VGridFmt = VGridFmt
            LMini.HGridFmt = HGridFmt
            LMini.BorderCode = BorderCode
            LMini.MembTag = MembTag
            LMini.UseStyle = UseStyle
            LMini.AllCap = AllCap
            Return LMini
        End Function

        ''' <summary>Gets Portions of the table Row for given height on Paper</summary>
        ''' <param name="inHTop">The height to be retained in first part of the new tables</param>
        ''' <param name="inRepeatHeader">Indicates if the header rows are to be repeated in succeeding portions</param>
        ''' <returns>An array of Tables for split portions in the table</returns>
        ''' <remarks>This function analyzes the table and when it reaches the maximum height, then goes to the preceding row and splits the portion there.
        ''' Other than the computation if any row heights are larger than the specified inHtop, then these rows are entirely taken in the split table</remarks>
        Public Function GetPortionsByTopHeight(ByVal inHTop As Double, ByVal inRepeatHeader As Boolean) As cTextTables
            'Get the last row up to ht = Inhtop
            Dim LHT As Double = 0
            Dim LastRow As Integer = 1
            Dim LLast As Integer = NRows
            For LR As Integer = 1 To NRows
                LHT += Rows(LR).Height
                If LHT > inHTop Then
                    LLast = LR - 1
                    Exit For
                End If
            Next
            ' Unscaled row heights are used. The first part ends before the row that crosses
            ' inHTop, but always holds at least rows 1 and 2.
            If LLast <= LastRow Then LLast = LastRow + 1
            'Get the portion
            Dim LRetv As New cTextTables(0)
            Dim LPart As cTextTable = Me.GetPortionByRows(1, LLast, False)
            LRetv.Add(LPart)
            If LLast + 1 <= NRows Then
                Dim LSection As cTextTable = Me.GetPortionByRows(LLast + 1, NRows, inRepeatHeader)
                LRetv.Add(LSection)
            End If
            Return LRetv
        End Function

        ''' <summary>Extract a portion of the table based on the rows specified</summary>
        ''' <param name="inRow1">The Row from the original table to use as the starting row in the portion extraction (row to row)</param>
        ''' <param name="inRow2">The Row from the original table to use as the ending row in the portion extraction (row to row)</param>
        ''' <param name="inAddHeader">True if the Header is to be used as the row headers in the extracted portion of the table</param>
        ''' <returns>The cTextTable object for the portion extracted </returns>
        Public Function GetPortionByRows(ByVal inRow1 As Integer, ByVal inRow2 As Integer, ByVal inAddHeader As Boolean) As cTextTable
            Dim LHeight As Double = 0   'Height of rows to extract from inRow1 to inRow2
            Dim LHeaderHt As Double = 0 'Height of header rows extracted (if inAddHeader = True)
            Dim NHHRows As Integer = 0  'Number of header rows added
            Dim LNewViews As Integer
            Dim LCell As Integer
            Dim LRowInOrig, LColInOrig As Integer
            Dim LNewRow As Integer
            Dim LViews As Integer

            'Next check if we are adding header lines
            If inAddHeader = True Then
                For LR = 1 To NumbHeaderRows
                    LHeaderHt += Rows(LR).Height
                Next
                NHHRows = NumbHeaderRows
                ' When headers are repeated, a range starting inside the header is moved to begin
                ' after it, so header rows are not copied twice.
                If inRow1 <= NumbHeaderRows Then inRow1 = NumbHeaderRows + 1
            End If
            'Row range extract
            If inRow2 > Me.NRows Then inRow2 = NRows
            ' inRow2 is clamped to NRows before the heights are summed.
            For LR As Integer = inRow1 To inRow2
                LHeight += Rows(LR).Height
            Next

            ' The row count and height include the header rows, so the headers and the whole range
            ' both fit.
            Dim LMini As New cTextTable(0, 0, Me.Border.Width, LHeight + LHeaderHt, inRow2 - inRow1 + 1 + NHHRows, Me.NCols, Me.BorderFmt.Outlined, True, True, "1111")

            'Do the extract
            LCell = Cells.GetUpperBound(0)
            LNewRow = 0
            'Add Header rows rows
            If inAddHeader = True Then
                For LRowInOrig = 1 To NumbHeaderRows
                    LNewRow += 1
                    'Copy the column headers etc
                    LMini.Rows(LNewRow) = Rows(LRowInOrig)
                    For LColInOrig = 1 To NCols
                        LMini.Cells(LNewRow, LColInOrig) = Cells(LRowInOrig, LColInOrig)
                    Next
                Next
            Else
                LMini.Caption = Caption
            End If
            For LRowInOrig = inRow1 To inRow2
                LNewRow += 1
                If LNewRow <= LMini.NRows Then
                    ' Rows with no Cells entry keep the new table's defaults, row height included.
                    If LRowInOrig <= LCell Then
                        LMini.Rows(LNewRow) = Rows(LRowInOrig)
                        For LColInOrig = 1 To NCols
                            LMini.Cells(LNewRow, LColInOrig) = Cells(LRowInOrig, LColInOrig)
                        Next
                    End If
                End If
            Next
            'Copy the views
            LNewViews = 0
            For LViews = 1 To CellViews.Count
                ' Views are renumbered relative to inRow1, after any move past the header.
                If CellViews(LViews).Row1 >= inRow1 And CellViews(LViews).Row2 <= inRow2 Then
                    LNewViews += 1
                    LMini.CellViews.Add(CellViews(LViews))
                    LMini.CellViews.Items(LNewViews).Row1 = CellViews(LViews).Row1 - inRow1 + 1
                    LMini.CellViews.Items(LNewViews).Row2 = CellViews(LViews).Row2 - inRow1 + 1
                End If
            Next
            For LColInOrig = 1 To NCols
                LMini.Cols(LColInOrig) = Cols(LColInOrig)
            Next
            LMini.NumbHeaderRows = NumbHeaderRows
            LMini.BorderFormat = BorderFormat
            LMini.VGridFmt = VGridFmt
            LMini.HGridFmt = HGridFmt
            LMini.BorderCode = BorderCode
            LMini.MembTag = MembTag
            LMini.UseStyle = UseStyle
            LMini.AllCap = AllCap
            Return LMini
        End Function

        ''' <summary>Defines a rectangular portion on the table to be used for partial view in the viewer</summary>
        ''' <param name="inRowTop">Portion starting row </param>
        ''' <param name="inNRow">Ending row for the partial view</param>
        ''' <param name="inColLeft">Starting column for the partial view</param>
        ''' <param name="inNCol">Ending column for the partial view</param>
        ''' <remarks>Sets the table to show only a portion of the table </remarks>
        Public Sub SetPartialView(ByVal inRowTop As Integer, ByVal inNRow As Integer, ByVal inColLeft As Integer, ByVal inNCol As Integer)
            Me.UsePartialView = True
            Me.ViewRowTop = inRowTop
            Me.ViewNRows = inNRow
            Me.ViewColLeft = inColLeft
            Me.ViewNCols = inNCol
        End Sub

        ''' <summary>Splits a table into parts based on the maximum height specified </summary>
        ''' <param name="inMaxHeight">Max height for the portion of the table</param>
        ''' <param name="inRepeatHeader">Flag to indicate if the header portions of the table are to be repeated in the succeeding portions.</param>
        ''' <returns></returns>
        ''' <remarks>The portions are with the maximum height. If any row height is greater than the inMaxHeight then it is included entirely in the portion being split. The  header portions on the Table are determined based on the value set in NumbHeaderRows</remarks>
        Public Function GetPortionsByMaxHeight(ByVal inMaxHeight As Double, ByVal inRepeatHeader As Boolean) As cTextTables
            Dim LHeight As Double = 0
            Dim LHeaderHt As Double = 0
            Dim LHeaderRows As Integer = 0
            Dim LSeg1, LSeg2 As Integer
            Dim LRetpages As New cTextTables(0)
            Dim LPart As cTextTable
            Dim LSection As cTextTable
            ' When headers are repeated, every page's height budget starts with the header height,
            ' and body rows begin after the header.
            If inRepeatHeader = True Then
                For LR As Integer = 1 To NumbHeaderRows
                    LHeaderHt += Rows(LR).Height
                Next
                LHeaderRows = NumbHeaderRows
            End If
            LHeight = LHeaderHt
            LSeg1 = LHeaderRows + 1
            LSeg2 = LHeaderRows + 2
            For LR As Integer = LHeaderRows + 1 To NRows
                LHeight += Rows(LR).Height
                ' The row that pushes past inMaxHeight stays on the current page, so a page can
                ' exceed the limit by that row. With a limit of 10 and four rows of height 4, the
                ' pages are rows 1-3 (height 12) and row 4.
                If LHeight > inMaxHeight Then
                    LSeg2 = LR
                    LPart = Me.GetPortionByRows(LSeg1, LSeg2, inRepeatHeader)
                    LRetpages.Add(LPart)
                    LHeight = LHeaderHt
                    LSeg1 = LR + 1
                End If
            Next
            'Get the last portion
            If LSeg2 < NRows Then
                ' The remaining rows form the last page. No extra page is added when the last
                ' split already ended at NRows.
                LSeg2 = NRows
                LSection = Me.GetPortionByRows(LSeg1, LSeg2, inRepeatHeader)
                LRetpages.Add(LSection)
            End If
            Return LRetpages
        End Function

        ''' <summary>Splits the table vertically upto the width specified by the parameter inLeftWidth and retains that width in the first table</summary>
        ''' <param name="inLeftWidth">The width of split of the table from left</param>
        ''' <param name="inRepeatHeader">Boolean flag to indicate if the headers are to be repeated</param>
        ''' <returns>The array of tables that have been split as cTextTable object array</returns>
        ''' <remarks>It works on the basis of the relative widths. The NumbHeaderCols variable is used to specify how many of the left columns are considered as headers</remarks>
        Public Function ExtractPortionByLeftWidth(ByVal inLeftWidth As Double, ByVal inRepeatHeader As Boolean) As cTextTables
            Dim LFirstCol As Integer
            Dim LLastCol As Integer
            Dim LSection As cTextTable
            Dim ltotal As Double = 0
            LFirstCol = 1
            LLastCol = NCols
            For LC As Integer = 1 To NCols
                ltotal += Cols(LC).Width
                If ltotal > inLeftWidth Then
                    LLastCol = LC - 1
                    Exit For
                End If
            Next
            ' Unscaled widths are used. The first part ends before the column that crosses
            ' inLeftWidth, but always holds at least columns 1 and 2.
            If LLastCol <= LFirstCol Then LLastCol = LFirstCol + 1
            'Get the portion of the table
            Dim LRet As New cTextTables(0)
            Dim LPart As cTextTable = Me.ExtractPortionByColumns(1, LLastCol, False)
            LRet.Add(LPart)
            If LLastCol + 1 <= NCols Then
                LSection = Me.ExtractPortionByColumns(LLastCol + 1, NCols, inRepeatHeader)
                LRet.Add(LSection)
            End If
            Return LRet
        End Function

        ''' <summary>Generates multiple portions of a table when the width is given</summary>
        ''' <param name="inWidth">Max Width of each portion of the table</param>
        ''' <param name="inRepeatHeader">True if the header rows are to be repeated in all the succeeding portions</param>
        ''' <returns>Returns the array of the split portions of the table</returns>
        ''' <remarks>This computation is done in model units. Ensure that you set the app.Fact1D to generate all the screen to model factor in App.Initialize
        ''' Method gets a number of tables (cTextTables) the width of which depends on the widths of columns and if they are within the Maximum width speciified. 
        ''' If the column width itself is greater than the inWidth, then it will be contained entirely within the table portion divided</remarks>
        Public Function ExtractPortionsByWidth(ByVal inWidth As Double, ByVal inRepeatHeader As Boolean) As cTextTables
            Dim LFirstCol, LLastCol As Integer
            Dim LNHCols As Integer = 0 'Number of header columns which are repeated
            Dim LRet As New cTextTables(0)
            Dim LSection As cTextTable
            Dim ltot, lHeadWidth As Double
            lHeadWidth = 0
            ltot = 0
            LNHCols = 0
            If inRepeatHeader = True Then
                For LC As Integer = 1 To NumbHeaderCols
                    lHeadWidth += Cols(LC).Width
                Next
                LNHCols = NumbHeaderCols
            End If
            ltot = lHeadWidth
            LFirstCol = LNHCols + 1
            LLastCol = LNHCols + 2
            For LC As Integer = LNHCols + 1 To NCols
                ltot += Cols(LC).Width
                ' The column that pushes past inWidth stays in the current part, and the budget
                ' restarts at the header width. With a limit of 10 and four columns of width 4,
                ' the parts are columns 1-3 and column 4.
                If ltot > inWidth Then
                    LLastCol = LC
                    'Copy to the mini table
                    LSection = Me.ExtractPortionByColumns(LFirstCol, LLastCol, inRepeatHeader)
                    LRet.Add(LSection)
                    ltot = lHeadWidth
                    LFirstCol = LC + 1
                End If
            Next
            'Get the last portion
            If LLastCol < NCols Then
                ' The remaining columns form the last part. No extra part is added when the last
                ' split already ended at NCols.
                LLastCol = NCols
                'Copy to the mini table
                LSection = Me.ExtractPortionByColumns(LFirstCol, LLastCol, inRepeatHeader)
                LRet.Add(LSection)
            End If
            Return LRet
        End Function

        ''' <summary>Gets  a section of the table after dividing vertically by column</summary>
        ''' <param name="inCol1">Starting Col1 in the Original Table</param>
        ''' <param name="inCol2">Starting Col2 in the Original Table</param>
        ''' <param name="inRepeatHeader">Indicates if the header portion of the table is to be shown</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ExtractPortionByColumns(ByVal inCol1 As Integer, ByVal inCol2 As Integer, ByVal inRepeatHeader As Boolean) As cTextTable
            Dim LColInOrig, LRowInOrig, LNCols As Integer
            Dim LSection As cTextTable
            Dim lsectwid As Double = 0
            Dim LViews As Integer
            For LC As Integer = inCol1 To inCol2
                lsectwid += Cols(LC).Width
            Next
            LNCols = inCol2 - inCol1 + 1
            If inRepeatHeader = True Then LNCols += NumbHeaderCols
            ' The border width covers only inCol1 to inCol2. Repeated header columns add no width,
            ' so when drawn all columns are scaled down to fit lsectwid. All rows and the full
            ' border height are kept.
            LSection = New cTextTable(0, 0, lsectwid, Me.Border.Height, NRows, LNCols, Me.BorderFmt.Outlined, True, True, "1111")
            For LL As Integer = 1 To NRows
                LSection.Rows(LL) = Rows(LL)
            Next

            LColInOrig = 0
            ' Header columns are placed first and the range follows. LColInOrig ends as the
            ' section's total column count.
            If inRepeatHeader = True Then
                For LC As Integer = 1 To Me.NumbHeaderCols
                    LColInOrig += 1
                    LSection.Cols(LColInOrig) = Cols(LC)
                    For LR As Integer = 1 To Me.NRows
                        LSection.Cells(LR, LColInOrig) = Cells(LR, LC)
                    Next LR
                Next LC
            End If

            For LC As Integer = inCol1 To inCol2
                LColInOrig += 1
                LSection.Cols(LColInOrig) = Cols(LC)
                For LR As Integer = 1 To Me.NRows
                    LSection.Cells(LR, LColInOrig) = Cells(LR, LC)
                Next LR
            Next LC

            For LC As Integer = 1 To LColInOrig
                For LR As Integer = 1 To NRows
                    ' Spans are cut back so that no cell runs past the section's last column.
                    If LSection.Cells(LR, LC).NCols + LC > LColInOrig Then LSection.Cells(LR, LC).NCols = LColInOrig - LC
                Next
            Next

            'Copy the views
            LRowInOrig = 0
            For LViews = 1 To CellViews.Count
                ' Only views lying wholly inside the column range are copied, with columns
                ' renumbered from inCol1.
                If CellViews(LViews).Col1 >= inCol1 And CellViews(LViews).Col2 <= inCol2 Then
                    LRowInOrig += 1
                    LSection.CellViews.Add(CellViews(LViews))
                    LSection.CellViews.Items(LRowInOrig).Col1 = CellViews(LViews).Col1 - inCol1 + 1
                    LSection.CellViews.Items(LRowInOrig).Col2 = CellViews(LViews).Col2 - inCol1 + 1
                End If
            Next
            LSection.NumbHeaderRows = NumbHeaderRows
            LSection.BorderFormat = BorderFormat
            LSection.VGridFmt = VGridFmt
            LSection.HGridFmt = HGridFmt
            LSection.BorderCode = BorderCode
            LSection.MembTag = MembTag
            LSection.UseStyle = UseStyle
            LSection.AllCap = AllCap
            LSection.NumbHeaderCols = NumbHeaderCols
            Return LSection
        End Function

        ''' <summary>Draws the entire table in the List of paper coordinates</summary>
        ''' <param name="inPaper">Graphics object </param>
        ''' <param name="inViewer">Viewer object to draw the 2D table</param>
        Public Sub Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) Implements iGraphicEntity2D.Draw2D
            Dim LR, LC As Integer
            Dim R1 As Gr2D.cRectangle2D
            Dim LX1, LX2, LY1, LY2 As Double
            Dim lDraw As sDrawProperties
            ' Painting order matters: row fills, column fills, border rectangles, grid lines, cell
            ' fills with text, equations, cell views and finally images. Each later stage paints
            ' over the earlier ones. Each stage has its own Try, so a failure in one still lets
            ' the later stages draw.
            If Alive = False Then Exit Sub
            ' A partial view (SetPartialView) draws the header rows and ViewNRows rows from
            ' ViewRowTop as a table of their own, top edge on this table's top edge, shifted left
            ' by the widths of the columns before ViewColLeft.
            If UsePartialView Then
                Dim aPart As cTextTable = GetPortionByRows(ViewRowTop, ViewRowTop + ViewNRows - 1, True)
                aPart.TransGlobal = TransGlobal
                aPart.TransLocal = TransLocal
                aPart.TransLocal.Dy += Border.Height - aPart.Border.Height
                For LC = 1 To Math.Min(ViewColLeft, NCols + 1) - 1
                    aPart.TransLocal.Dx -= Cols(LC).Width
                Next
                aPart.Draw2D(inPaper, inViewer)
                Exit Sub
            End If
            'Compute if not created
            GenerateRowColCords()
            ' Coordinates are regenerated on every draw, so changes to Rows, Cols, Border or the
            ' transforms show up without any separate refresh.
            Dim lastRowID As Integer = Rows.GetUpperBound(0)
            Dim lastColID As Integer = Cols.GetUpperBound(0)
            ' A table with no rows beyond its header rows draws nothing at all, not even its
            ' caption or border.
            If lastRowID - NumbHeaderRows <= 0 Then Exit Sub
            'Draw the border etc.
            Try
                LX1 = myColX(1)
                LX2 = myColX(lastColID + 1)
                'Write the caption
                If Caption <> "" Then
                    ' Y grows upwards, so adding a quarter of the first row's height places the
                    ' caption above the top edge. Rows(1).Height is used here without the row
                    ' scaling factor.
                    Dim LL As New Gr2D.sPoint2D((LX1 + LX2) / 2, myRowY(1) + Rows(1).Height * 0.25)
                    Dim LText As New cTextBox(Caption, LL, 0)
                    LText.TextProperties = New sTextProperties(System.Drawing.Color.Black, "Arial", 15, 0, VerAlignTypes.Top, HorAlignTypes.Mid, True, False, 20)
                    LText.TextProps.AllCaps = AllCap
                    LText.Draw2D(inPaper, inViewer)
                End If
                'Draw the BackGround
                'Draw the rows
                For LR = 1 To lastRowID
                    If Rows(LR).Filled = True Then
                        LY1 = myRowY(LR)
                        LY2 = myRowY(LR + 1)
                        lDraw = New sDrawProperties(Me.Rows(LR).FillColor, 1, Me.Rows(LR).FillColor, False, True)
                        lDraw.Transparancy = Me.Rows(LR).Transparancy
                        inViewer.DrawRectangle(inPaper, lDraw, LX1, LY1, LX2, LY2)
                    End If
                Next
                LY1 = myRowY(1)
                LY2 = myRowY(lastRowID + 1)
                For LC = 1 To lastColID
                    ' Hidden columns get no fill, while row fills always span the full table
                    ' width.
                    If Cols(LC).Filled = True And Cols(LC).Visible = True Then
                        LX1 = myColX(LC)
                        LX2 = myColX(LC + 1)
                        lDraw = New Gr2D.sDrawProperties(Me.Cols(LC).FillColor, 1, Me.Cols(LC).FillColor, False, True)
                        lDraw.Transparancy = Me.Cols(LC).Transparancy
                        inViewer.DrawRectangle(inPaper, lDraw, LX1, LY1, LX2, LY2)
                    End If
                Next
                'For the Header Line Rows
                If NumbHeaderRows > 0 Then
                    LX1 = myColX(1)
                    LX2 = myColX(lastColID + 1)
                    LY1 = myRowY(NumbHeaderRows + 1)
                    LY2 = myRowY(1)
                    inViewer.DrawRectangle(inPaper, Me.BorderFmt, LX1, LY1, LX2, LY2)
                End If
                LX1 = myColX(1)
                LX2 = myColX(lastColID + 1)
                LY1 = myRowY(lastRowID + 1)
                LY2 = myRowY(NumbHeaderRows + 1)
                inViewer.DrawRectangle(inPaper, Me.BorderFmt, LX1, LY1, LX2, LY2)
                LX1 = myColX(1)
                LX2 = myColX(lastColID + 1)
                For LR = 2 To lastRowID
                    If Rows(LR - 1).NoLine = False Then
                        LY1 = myRowY(LR)
                        For LC = 1 To lastColID
                            ' The line under row LR - 1 is drawn only in columns where that cell
                            ' spans at most one row, so no line cuts through a vertical merge. The
                            ' last row of a merge has a span of 1 and keeps its lower line. NoLine
                            ' on row LR - 1 removes the whole line.
                            If Cells(LR - 1, LC).NRows <= 1 Then inViewer.DrawLine(inPaper, HGridFmt, myColX(LC), LY1, myColX(LC + 1), LY1)
                        Next
                    End If
                Next LR
                LY1 = myRowY(lastRowID + 1)
                LY2 = myRowY(1)
                For LC = 2 To lastColID
                    If Cols(LC - 1).NoLine = False Then
                        LX1 = myColX(LC)
                        For LR = 1 To lastRowID
                            ' The same rule applies vertically. The line to the right of column LC
                            ' - 1 is drawn, row by row, only where that cell spans at most one
                            ' column. NoLine on column LC - 1 removes the whole line.
                            If Cells(LR, LC - 1).NCols <= 1 Then inViewer.DrawLine(inPaper, VGridFmt, LX1, myRowY(LR), LX1, myRowY(LR + 1))
                        Next LR
                    End If
                Next LC
            Catch ex As Exception
                If xApp.ForRelease = False Then xApp.HandleException(ex, "cTable.Draw2D", "Error in Table Draw - Border etc.", ExceptionActions.ShowMessageAndLog)
            End Try
            'Get the scale factor
            Dim sfact As Double = 1.0R
            ' sfact starts at 1 and only ever takes smaller values, so fitting can shrink text but
            ' never enlarge it. One factor is shared by every cell so that all text keeps the same
            ' relative size. If one cell fits at 0.8 and another at 0.6, all text is drawn at 0.6.
            Dim allcaps As Boolean = AllCap
            Try
                If ScaleFontToFit = True Then
                    For LR = 1 To lastRowID
                        If Rows(LR).Height > 0 Then
                            For LC = 1 To lastColID
                                If Cols(LC).Width > 0 And Cols(LC).Visible = True Then
                                    If Not Cells(LR, LC).Text Is Nothing AndAlso Cells(LR, LC).Text <> "" Then
                                        Dim numbRows As Integer = Math.Max(Cells(LR, LC).NRows, 1)
                                        Dim numbColumns As Integer = Math.Max(Cells(LR, LC).NCols, 1)
                                        R1 = GetRectFromTableCells(LR, LR + numbRows, LC, LC + numbColumns)
                                        ' The 0.05 model-unit inset keeps text off the grid lines.
                                        ' It matches the inset used in the text-drawing pass, so
                                        ' the measured fit holds when the text is drawn.
                                        R1.Inflate(-0.05, -0.05, True)
                                        ' Alignment is taken from the column (horizontal) and the
                                        ' row (vertical) and written into the cell's own format on
                                        ' every draw, replacing any alignment set directly on the
                                        ' cell. AllCaps is likewise forced to the table's AllCap.
                                        Cells(LR, LC).TextFmt.HAlign = Cols(LC).Align
                                        Cells(LR, LC).TextFmt.VAlign = Rows(LR).Align
                                        Cells(LR, LC).TextFmt.AllCaps = allcaps
                                        Dim lScale As Double = ComputeFontScaleToFit(inPaper, inViewer, Cells(LR, LC).Text, Cells(LR, LC).TextFmt, R1)
                                        ' Ratios of 0.001 or less are ignored, so one degenerate
                                        ' measurement cannot shrink the whole table's text to
                                        ' nothing.
                                        If lScale > 0.001 Then
                                            sfact = Math.Min(lScale, sfact)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                Else
                    sfact = 1.0
                End If
            Catch ex As Exception
                If xApp.ForRelease = False Then xApp.HandleException(ex, "cTable.Draw2D", "Error in Table Draw - Font Scaling", ExceptionActions.ShowMessageAndLog)
                sfact = 1.0
            End Try

            'Draw the text
            Try
                For LR = 1 To lastRowID
                    If Rows(LR).Height > 0 Then
                        For LC = 1 To lastColID
                            If Cols(LC).Width > 0 And Cols(LC).Visible = True Then
                                If Not Cells(LR, LC).Text Is Nothing AndAlso Cells(LR, LC).Text <> "" Then
                                    ' A span of 0 counts as 1, so a cell that was never merged
                                    ' still covers its own row and column.
                                    Dim numbRows As Integer = Math.Max(Cells(LR, LC).NRows, 1)
                                    Dim numbColumns As Integer = Math.Max(Cells(LR, LC).NCols, 1)
                                    R1 = GetRectFromTableCells(LR, LR + numbRows, LC, LC + numbColumns)

                                    'Print the borderformat if filled
                                    If Cells(LR, LC).BorderFmt.Filled = True Then
                                        ' A cell's own fill is painted under its text and over the
                                        ' row and column fills.
                                        R1.DrawProps = Cells(LR, LC).BorderFmt
                                        R1.Draw2D(inPaper, inViewer)
                                    End If

                                    R1.Inflate(-0.05, -0.05, True)
                                    Cells(LR, LC).TextFmt.HAlign = Cols(LC).Align
                                    Cells(LR, LC).TextFmt.VAlign = Rows(LR).Align
                                    Cells(LR, LC).TextFmt.AllCaps = allcaps
                                    DrawTextInRectangle(inPaper, inViewer, Cells(LR, LC).Text, Cells(LR, LC).TextFmt, R1, sfact)
                                End If
                            End If
                        Next
                    End If
                Next
            Catch ex As Exception
                If xApp.ForRelease = False Then xApp.HandleException(ex, "cTable.Draw2D", "Error in Table Draw - Body Text", ExceptionActions.ShowMessageAndLog)
            End Try
            'Draw with Equations
            Try
                For LR = 1 To lastRowID
                    If Rows(LR).Height > 0 Then
                        For LC = 1 To lastColID
                            If Cols(LC).Width > 0 And Cols(LC).Visible = True Then
                                If Not Cells(LR, LC).EquationScript Is Nothing AndAlso Cells(LR, LC).EquationScript <> "" Then
                                    Dim numbRows As Integer = Math.Max(Cells(LR, LC).NRows, 1)
                                    Dim numbColumns As Integer = Math.Max(Cells(LR, LC).NCols, 1)
                                    R1 = GetRectFromTableCells(LR, LR + numbRows, LC, LC + numbColumns)
                                    'Print the borderformat if filled
                                    If Cells(LR, LC).BorderFmt.Filled = True Then
                                        R1.DrawProps = Cells(LR, LC).BorderFmt
                                        R1.Draw2D(inPaper, inViewer)
                                    End If

                                    R1.Inflate(-0.05, -0.05, True)
                                    Cells(LR, LC).TextFmt.HAlign = Cols(LC).Align
                                    Cells(LR, LC).TextFmt.VAlign = Rows(LR).Align
                                    ' Equations are drawn in their own pass after all the text, so
                                    ' a cell holding both text and an equation shows the equation
                                    ' on top.
                                    Cells(LR, LC).Equation.UpdateParameters(R1.X1, R1.GetY2, Cells(LR, LC).TextFmt)
                                    Cells(LR, LC).Equation.Draw2D(inPaper, inViewer)
                                End If
                            End If
                        Next
                    End If
                Next
            Catch ex As Exception
                If xApp.ForRelease = False Then xApp.HandleException(ex, "cTable.Draw2D", "Error in Table Draw - Body Text", ExceptionActions.ShowMessageAndLog)
            End Try
            'Draw the cellview
            Dim lCellViewCount As Integer = Me.CellViews.Count
            Try
                ' A view with a ScaleX of zero is taken as unset and gets 1 written back into the
                ' stored view before it is fitted.
                For LR = 1 To lCellViewCount
                    With Me.CellViews(LR)
                        'Get the view margins
                        If Me.CellViews.Items(LR).View2D.ScaleX = 0 Then Me.CellViews.Items(LR).View2D.ScaleX = 1
                        ' Row2 and Col2 of a cell view are grid lines, not rows or columns. A view
                        ' over cell (3, 2) alone needs Row1 = 3, Row2 = 4, Col1 = 2 and Col2 = 3.
                        R1 = GetRectFromTableCells(.Row1, .Row2, .Col1, .Col2)
                        R1.AdjustByMargins(.Margins)
                        ' Views whose rectangle after margins is no larger than the minimum length
                        ' tolerance are skipped, so nothing is fitted into a zero-sized area.
                        If R1.Width > xApp.App.Tol.MinLength And R1.Height > xApp.App.Tol.MinLength Then
                            Me.CellViews.Items(LR).ScaleToFitRectangle(R1, True)
                            Me.CellViews(LR).DrawImage(R1, inPaper, inViewer, True)
                            Me.CellViews(LR).Draw2D(inPaper, inViewer)
                            ' When the view's first row suppresses its grid line, the view's top
                            ' and bottom edges are drawn with the horizontal grid format, so the
                            ' view still appears framed.
                            If Rows(.Row1).NoLine = True Then
                                LX1 = myColX(.Col1)
                                LX2 = myColX(.Col2)
                                LY1 = myRowY(.Row1)
                                LY2 = myRowY(.Row2)
                                Call inViewer.DrawLine(inPaper, HGridFmt, LX1, LY1, LX2, LY1)
                                Call inViewer.DrawLine(inPaper, HGridFmt, LX1, LY2, LX2, LY2)
                            End If
                        End If
                    End With
                Next
            Catch ex As Exception
                If xApp.ForRelease = False Then xApp.HandleException(ex, "cTable.Draw2D", "Error in Table Draw - Cell Views", ExceptionActions.ShowMessageAndLog)
            End Try

            'Draw the cell images
            Dim lImage As Image
            Try
                For LR = 1 To lastRowID
                    If Rows(LR).Height > 0 Then
                        For LC = 1 To lastColID
                            If Cols(LC).Width > 0 And Cols(LC).Visible = True Then
                                ' An image already held in the cell takes precedence over
                                ' ImageFile. An image that exists only as a file is loaded again
                                ' on every draw and is not stored back in the cell. A missing or
                                ' unreadable file throws, which ends the whole image pass for the
                                ' remaining cells.
                                lImage = Cells(LR, LC).Image
                                If lImage Is Nothing Then
                                    If Cells(LR, LC).ImageFile <> "" Then
                                        lImage = System.Drawing.Image.FromFile(Cells(LR, LC).ImageFile)
                                    End If
                                End If
                                If Not lImage Is Nothing Then
                                    Dim numbRows As Integer = Math.Max(Cells(LR, LC).NRows, 1)
                                    Dim numbColumns As Integer = Math.Max(Cells(LR, LC).NCols, 1)
                                    R1 = GetRectFromTableCells(LR, LR + numbRows, LC, LC + numbColumns)
                                    Dim lAlign As HorAlignTypes = Cells(LR, LC).TextFmt.HAlign
                                    ' Centred images get an inset of 0.1 on every side. Left- or
                                    ' right-aligned images get only 0.01 horizontally, so they can
                                    ' sit close to the grid line.
                                    If lAlign = HorAlignTypes.Mid Then
                                        R1.Inflate(-0.1, -0.1, True)
                                    Else
                                        R1.Inflate(-0.01, -0.1, True)
                                    End If

                                    Dim Xs As Single = inViewer.ProjectedToDeviceX(R1.X1)
                                    Dim Ys As Single = inViewer.ProjectedToDeviceY(R1.Y1)
                                    Dim XsW As Single = inViewer.ProjectedToDeviceW(R1.Width)
                                    Dim YsW As Single = inViewer.ProjectedToDeviceH(R1.Height)
                                    ' Right-aligned images keep a gap of 0.2 model units from the
                                    ' right grid line, converted here to device units.
                                    Dim VertBorder As Single = inViewer.ProjectedToDeviceH(0.2)  '0.2 model unit

                                    Dim lXDraw As Single
                                    Dim lYDraw As Single
                                    Dim lWDraw As Single
                                    Dim lHDraw As Single
                                    Dim FactorMultX As Double = XsW / lImage.Width
                                    Dim FactorMultY As Double = YsW / lImage.Height
                                    Dim FactorMult As Double
                                    ' Taking the smaller ratio keeps the image's aspect ratio and
                                    ' keeps it inside the cell. A 400 by 100 image in a 200 by 100
                                    ' device area gives ratios 0.5 and 1, so it is drawn at 200 by
                                    ' 50.
                                    If FactorMultX < FactorMultY Then
                                        FactorMult = FactorMultX
                                    Else
                                        FactorMult = FactorMultY
                                    End If
                                    lWDraw = CSng(lImage.Width * FactorMult)
                                    lHDraw = CSng(lImage.Height * FactorMult)
                                    ' Ys - YsW is taken as the top of the area on the device, and
                                    ' adding half the spare height centres the image vertically.
                                    ' Horizontally the image is centred unless the cell's
                                    ' alignment is Left or Right.
                                    lYDraw = CSng(Ys - YsW + 0.5 * (YsW - lHDraw))
                                    lXDraw = CSng(Xs + 0.5 * (XsW - lWDraw))
                                    Select Case Cells(LR, LC).TextFmt.HAlign
                                        Case HorAlignTypes.Left
                                            lXDraw = Xs
                                        Case HorAlignTypes.Right
                                            lXDraw = Xs + XsW - lWDraw - VertBorder
                                    End Select

                                    inPaper.DrawImage(lImage, lXDraw, lYDraw, lWDraw, lHDraw)
                                    If Cells(LR, LC).Image Is Nothing Then lImage.Dispose()
                                End If
                            End If
                        Next
                    End If
                Next
            Catch ex As Exception
                If xApp.ForRelease = False Then xApp.HandleException(ex, "cTable.Draw2D", "Error in Table Draw - Cell Images", ExceptionActions.ShowMessageAndLog)
            End Try

        End Sub

        ''' <summary>Computes the scaling factor to be used to fit the text within the rectangle</summary>
        ''' <param name="inText">String to be shown within the Rectangle within the text properties defined</param>
        ''' <param name="inTProps">Text properties - font, color, size etc. used to display the text</param>
        ''' <param name="inRect">Rectangle in which the text is to be shown</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function ComputeFontScaleToFit(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI,
                      ByVal inText As String, ByVal inTProps As sTextProperties, ByVal inRect As cRectangle2D) As Double
            Dim lstr As String = inText
            Dim lfont As Font = inTProps.GetFont()
            Dim lFontType As System.Drawing.FontStyle = FontStyle.Regular
            If inTProps.Bold = True Then lFontType = FontStyle.Bold
            If inTProps.Italic = True Then lFontType = FontStyle.Italic
            If inTProps.Underline = True Then lFontType = FontStyle.Underline
            If inTProps.Bold = True And inTProps.Italic = True Then lFontType = FontStyle.Bold Or FontStyle.Italic
            If inTProps.Bold = True And inTProps.Italic = True And inTProps.Underline = True Then lFontType = FontStyle.Bold Or FontStyle.Italic Or FontStyle.Underline
            If inTProps.Italic = True And inTProps.Underline = True Then lFontType = FontStyle.Italic Or FontStyle.Underline
            'Now get the correct font size
            If inTProps.AllCaps = True Then
                lstr = lstr.ToUpper
            End If
            Dim lDevRect As RectangleF = inViewer.DeviceRectFromRect2D(inRect)
            Dim lBrush As System.Drawing.Brush = New System.Drawing.SolidBrush(inTProps.Color)
            Dim lFormat As New StringFormat
            'Set the tab option
            If Not inTProps.TabWidths Is Nothing Then
                ' TabWidths(0) is ignored; element i + 1 becomes tab stop i, so TabWidths(0 To 3)
                ' yields three stops. FirstTab is the offset before the first stop.
                Dim nTabs As Integer = inTProps.TabWidths.GetUpperBound(0) - 1
                Dim lTabs(nTabs) As Single
                For LT As Integer = 0 To nTabs
                    lTabs(LT) = CSng(inTProps.TabWidths(LT + 1))
                Next
                lFormat.SetTabStops(CSng(inTProps.FirstTab), lTabs)
            Else
            End If
            ' Unrecognised alignments fall back to centred vertically and to left horizontally, in
            ' both measuring and drawing, so the measured fit matches what is drawn.
            Select Case inTProps.VAlign
                Case ZENLELIX.LorvoLix.Common.VerAlignTypes.Mid
                    lFormat.LineAlignment = StringAlignment.Center
                Case ZENLELIX.LorvoLix.Common.VerAlignTypes.Top  'TopLeft
                    lFormat.LineAlignment = StringAlignment.Near
                Case ZENLELIX.LorvoLix.Common.VerAlignTypes.Bot 'BottomCenter
                    lFormat.LineAlignment = StringAlignment.Far
                Case Else
                    lFormat.LineAlignment = StringAlignment.Center
            End Select
            Select Case inTProps.HAlign
                Case ZENLELIX.LorvoLix.Common.HorAlignTypes.Mid  '(MidCenter/BottomCenter)
                    lFormat.Alignment = StringAlignment.Center
                Case ZENLELIX.LorvoLix.Common.HorAlignTypes.Left   'CenterMid
                    lFormat.Alignment = StringAlignment.Near
                Case ZENLELIX.LorvoLix.Common.HorAlignTypes.Right   'TopMid
                    lFormat.Alignment = StringAlignment.Far
                Case Else
                    lFormat.Alignment = StringAlignment.Near
            End Select
            Dim sizef As New SizeF(lDevRect.Width, lDevRect.Height)
            ' Given a layout size, MeasureString wraps the text to that width and measures the
            ' wrapped result. The ratio of area to measured size drops below 1 when the text
            ' overflows. An area 100 wide and 20 high with text measuring 125 by 40 gives min(0.8,
            ' 0.5) = 0.5.
            sizef = inPaper.MeasureString(lstr, lfont, sizef, lFormat)
            ' Abs keeps the factor positive even if the device rectangle comes back with a
            ' negative width or height.
            Dim widthfact As Double = Math.Abs(lDevRect.Width / sizef.Width)
            Dim heightFact As Double = Math.Abs(lDevRect.Height / sizef.Height)
            'AllDone
            lfont.Dispose()
            lBrush.Dispose()
            Return Math.Min(widthfact, heightFact)
        End Function

        ''' <summary>Draws the text within the rectangle given the text, text properties, and font scale</summary>
        ''' <param name="inText">Text to be shown in the Rectangle</param>
        ''' <param name="inTProps">Text Properties - font color, style, size etc.</param>
        ''' <param name="inRect">Rectangle in which the Text is to be displayed</param>
        ''' <param name="inFact">Scaling factor of font - to fit on screen</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function DrawTextInRectangle(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI,
                      ByVal inText As String, ByVal inTProps As sTextProperties,
                      ByVal inRect As cRectangle2D, ByVal inFact As Double) As Double
            Dim lstr As String
            ' The font is built already multiplied by inFact. The layout rectangle keeps its size
            ' while the text shrinks to fit inside it.
            Dim lfont As Font = inTProps.GetFont(inFact)
            Dim lFontType As System.Drawing.FontStyle = FontStyle.Regular
            If inTProps.Bold = True Then lFontType = FontStyle.Bold
            If inTProps.Italic = True Then lFontType = FontStyle.Italic
            If inTProps.Underline = True Then lFontType = FontStyle.Underline
            If inTProps.Bold = True And inTProps.Italic = True Then lFontType = FontStyle.Bold Or FontStyle.Italic
            If inTProps.Bold = True And inTProps.Italic = True And inTProps.Underline = True Then lFontType = FontStyle.Bold Or FontStyle.Italic Or FontStyle.Underline
            If inTProps.Italic = True And inTProps.Underline = True Then lFontType = FontStyle.Italic Or FontStyle.Underline
            'Now get the correct font size
            Dim lDevRect As RectangleF = inViewer.DeviceRectFromRect2D(inRect)
            Dim lBrush As System.Drawing.Brush = New System.Drawing.SolidBrush(inTProps.Color)
            Dim lFormat As New StringFormat
            'Set the tab option
            If Not inTProps.TabWidths Is Nothing Then
                Dim nTabs As Integer = inTProps.TabWidths.GetUpperBound(0) - 1
                Dim lTabs(nTabs) As Single
                For LT As Integer = 0 To nTabs
                    lTabs(LT) = CSng(inTProps.TabWidths(LT + 1))
                Next
                lFormat.SetTabStops(CSng(inTProps.FirstTab), lTabs)
            Else
            End If

            Select Case inTProps.VAlign
                Case ZENLELIX.LorvoLix.Common.VerAlignTypes.Mid
                    lFormat.LineAlignment = StringAlignment.Center
                Case ZENLELIX.LorvoLix.Common.VerAlignTypes.Top  'TopLeft
                    lFormat.LineAlignment = StringAlignment.Near
                Case ZENLELIX.LorvoLix.Common.VerAlignTypes.Bot 'BottomCenter
                    lFormat.LineAlignment = StringAlignment.Far
                Case Else
                    lFormat.LineAlignment = StringAlignment.Center
            End Select
            Select Case inTProps.HAlign
                Case ZENLELIX.LorvoLix.Common.HorAlignTypes.Mid  '(MidCenter/BottomCenter)
                    lFormat.Alignment = StringAlignment.Center
                Case ZENLELIX.LorvoLix.Common.HorAlignTypes.Left   'CenterMid
                    lFormat.Alignment = StringAlignment.Near
                Case ZENLELIX.LorvoLix.Common.HorAlignTypes.Right   'TopMid
                    lFormat.Alignment = StringAlignment.Far
                Case Else
                    lFormat.Alignment = StringAlignment.Near
            End Select
            'Write the string
            lstr = inText
            If inTProps.AllCaps = True Then
                lstr = lstr.ToUpper
            End If
            ' A drawing failure for this cell is swallowed, so one bad cell does not stop the rest
            ' of the table. The brush and font are still released below.
            Try
                inPaper.DrawString(lstr, lfont, lBrush, lDevRect, lFormat)
            Catch ex As Exception
            End Try

            'All done, KillBrush, Pens etc.
            lBrush.Dispose()
            lfont.Dispose()

        End Function

        ''' <summary>Generates Cot-ordinates for vertical grid lines and horizontal grid lines</summary>
        ''' <returns></returns>
        ''' <remarks>Cords are World Cords and Not paper cords and start at Border.X1, ....</remarks>
        Private Function GenerateRowColCords() As FunctionResponse
            Dim LR, LC As Integer
            Dim lrowH, lcolW As Double
            Dim compfact As Double
            Try
                ' Both grid arrays are rebuilt from scratch on every call, so they always follow
                ' the current Rows, Cols, Border and transforms. Index 0 of each is never assigned
                ' and stays 0.
                Dim LLastRowID As Integer = UBound(Rows, 1)
                Dim LLastColID As Integer = UBound(Cols, 1)
                ' A scale of zero is taken as unset and replaced by 1; otherwise every grid line
                ' would collapse onto the origin. The replacement is written back into TransGlobal
                ' and TransLocal.
                If TransGlobal.Sx = 0 Then TransGlobal.Sx = 1
                If TransGlobal.Sy = 0 Then TransGlobal.Sy = 1
                If TransLocal.Sx = 0 Then TransLocal.Sx = 1
                If TransLocal.Sy = 0 Then TransLocal.Sy = 1
                ReDim myRowY(LLastRowID + 1)
                ReDim myColX(LLastColID + 1)
                For LR = 1 To LLastRowID
                    lrowH += Rows(LR).Height
                Next
                ' Row heights act as relative weights. compfact stretches them so that together
                ' they fill Border.Height exactly. With heights 2, 3 and 5 and a Border.Height of
                ' 20, compfact is 2 and the grid lines fall at Y = 20, 16, 10 and 0. If every
                ' height is zero, the Double division gives an infinite or NaN factor and does not
                ' raise an error.
                compfact = Me.Border.Height / lrowH
                lrowH = Border.Height
                myRowY(1) = lrowH
                For LR = 1 To LLastRowID - 1
                    lrowH -= Rows(LR).Height * compfact
                    myRowY(LR + 1) = lrowH
                Next
                ' The bottom line is set to exactly 0 rather than the last running value, so
                ' rounding in the repeated subtraction never leaves a sliver under the last row.
                myRowY(LLastRowID + 1) = 0.0R
                For LC = 1 To LLastColID
                    ' Only visible columns share out Border.Width, and a hidden column ends up
                    ' with zero width.
                    If Cols(LC).Visible = True Then lcolW += Cols(LC).Width
                Next
                ' With widths 1, 2 and 1, column 2 hidden and a Border.Width of 4, LFact is 2 and
                ' the lines fall at X = 0, 2, 2 and 4. The last line is always Border.Width,
                ' whatever the last column's Visible flag.
                Dim LFact As Double = Border.Width / lcolW
                lcolW = 0.0R
                myColX(1) = lcolW
                For LC = 1 To LLastColID - 1
                    If Cols(LC).Visible = True Then
                        lcolW += Cols(LC).Width * LFact
                        myColX(LC + 1) = lcolW
                    Else
                        ' A hidden column repeats the previous X, so its two grid lines coincide
                        ' and the columns after it keep their places.
                        myColX(LC + 1) = myColX(LC)
                    End If
                Next
                myColX(LLastColID + 1) = Border.Width
                'Now for the local transforms
                For LR = 1 To LLastRowID + 1
                    ' Each transform translates and then scales, so X becomes (X + Dx) * Sx and
                    ' the offset is scaled too. The local transform is applied first and the
                    ' global one second. Coordinates start at 0, not at Border.X1, so the table's
                    ' place on the drawing comes only from these offsets.
                    myRowY(LR) += TransLocal.Dy
                    myRowY(LR) *= TransLocal.Sy
                Next
                For LC = 1 To LLastColID + 1
                    myColX(LC) += TransLocal.Dx
                    myColX(LC) *= TransLocal.Sx
                Next LC
                'Now for the global transforms
                For LR = 1 To LLastRowID + 1
                    myRowY(LR) += TransGlobal.Dy
                    myRowY(LR) *= TransGlobal.Sy
                Next
                For LC = 1 To LLastColID + 1
                    myColX(LC) += TransGlobal.Dx
                    myColX(LC) *= TransGlobal.Sx
                Next LC
            Catch ex As Exception
                ' Outside release builds the error is shown and logged. In release builds it is
                ' swallowed, and the grid arrays may be left partly filled.
                If xApp.ForRelease = False Then xApp.HandleException(ex, "cTable.GenerateRowColCords", "Error in Table GenerateRowColCords", ExceptionActions.ShowMessageAndLog)
            End Try
        End Function

        ''' <summary>Writes the text in the table to a Text file as CSV or with a separator of choice</summary>
        ''' <param name="inFile">The full file name including path for the comma separated or tab delimited table to be exported</param>
        ''' <param name="inSep">The separator to be used in the file</param>
        ''' <returns></returns>
        ''' <remarks>When using insertions with comma as the seprator set the InSep to two semi colons ";;" Otherwise note that other control characters cannot be used. In code, desitable values to be used as vbtab, vbcrlf etc.</remarks>
        Public Function WriteToTextFile(ByRef inFile As String, ByVal inSep As String) As Boolean
            Dim ch, LC, LR, LastRow, LastCol As Integer
            Dim Line1 As String
            ' FreeFile gives an unused file number. Output mode replaces any existing file.
            ch = FreeFile()
            FileOpen(ch, inFile, OpenMode.Output)
            LastRow = Me.Rows.GetUpperBound(0)
            LastCol = Me.Cols.GetUpperBound(0)
            ' The caption is always the first line, even when it is empty.
            Print(ch, Caption & vbCrLf)
            For LR = 1 To LastRow
                Line1 = ""
                ' Row 0 and column 0 are left out. Cell text is written without quoting, and
                ' separators inside a cell are not escaped.
                For LC = 1 To LastCol - 1
                    Line1 &= Cells(LR, LC).Text & inSep
                Next
                Line1 &= Cells(LR, LastCol).Text & vbCrLf
                Print(ch, Line1)
            Next
            FileClose(ch)
        End Function

        ''' <summary>Gets/Sets properties of the line (draw color, width etc.) </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property DrawProperties() As sDrawProperties Implements iGraphicEntity2D.DrawProperties
            Get
                Return Nothing
            End Get
            Set(ByVal Value As sDrawProperties)
            End Set
        End Property

        ''' <summary>Returns the Top, Left and Bottom, Right Bounds in a 2D sense (as sBounds2D object)</summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds
            Return Nothing
        End Function

        ''' <summary>Move the table by the dx, an dy</summary>
        Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Move
            ' The position is held in TransGlobal and applied when coordinates are regenerated.
            ' Border moves as well, so UpdateBounds sees the new place before the first draw.
            Me.TransGlobal.Dx += inDx
            Me.TransGlobal.Dy += inDy
            Me.Border.Move(inDx, inDy)

        End Sub

        ''' <summary>Rotate the table by the specified angle about the origin.</summary>
        Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntity2D.Rotate
        End Sub

        ''' <summary>Rotate the table with the rotation center as (0,0)</summary>
        Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntity2D.Rotate
        End Sub

        ''' <summary>Scales the table about the origin in x, y</summary>
        Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.Scale
            Dim RowCount As Integer
            Dim LR, LC As Integer
            Dim lLastColID As Integer
            ' Both factors must be non-zero, or nothing is changed.
            If Not inDx = 0 And Not inDy = 0 Then
                Me.Border.Scale(inDx, inDy)
                ' Scaling the offset keeps the scaling about the origin: a table at Dx = 10 scaled
                ' by 2 moves to 20. Row heights and column widths scale with the border, so their
                ' proportions stay the same.
                Me.TransGlobal.Dx *= inDx
                Me.TransGlobal.Dy *= inDy
                'Resize the row heights
                If Not Rows Is Nothing Then
                    RowCount = Rows.GetUpperBound(0)
                    For LR = 1 To RowCount
                        Rows(LR).Height = Rows(LR).Height * inDy
                    Next
                End If
                'Resize the column widths
                If Not Cols Is Nothing Then
                    lLastColID = Cols.GetUpperBound(0)
                    For LC = 1 To lLastColID
                        Cols(LC).Width = Cols(LC).Width * inDx
                    Next
                End If
            End If
        End Sub

        ''' <summary>Defines the window limits for the text table </summary>
        ''' <param name="inRect">Rectangle in which the table is to be fit </param>
        ''' <param name="inKeepAspect">True to retain the aspect ratio of the border otherwise the aspect changed to fit the given rectangle</param>
        Public Sub ScaleToFitInRectangle(ByVal inRect As cRectangle2D, ByVal inKeepAspect As Boolean) Implements iGraphicEntity2D.ScaleToFitInRectangle
        End Sub

        'The properties relating to a table which apply to sub-elements of the table
        ''' <summary>Find if the table is internally selected at the given point with tolerances</summary>
        ''' <param name="inX">Click point X</param>
        ''' <param name="inY">Click point Y</param>
        ''' <returns>Returns Trus if the table is near the point (x,Y)</returns>
        ''' <remarks></remarks>
        Public Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint
            Return Nothing
        End Function

        ''' <summary>Define the shape selected if the shape lies entirely within the specified rectangle</summary>
        ''' <param name="inRect">Selection rectangle</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SelectInRectangle(ByVal inRect As cRectangle2D) As Boolean Implements iGraphicEntity2D.SelectInRectangle
            Return Nothing
        End Function

        ''' <summary>Compare the tolerance between the objects for sorting and Compare operations</summary>
        ''' <param name="obj">The object being compared to this instance.</param>
        ''' <returns>Returns a value that indicates their relative order</returns>
        ''' <remarks></remarks>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            Return Nothing
        End Function

        ''' <summary>Gets/Sets the text properties of a table</summary>
        ''' <remarks></remarks>
        Public Property TextProperties() As sTextProperties Implements iGraphicEntity2D.TextProperties
            Get
                Return Nothing
            End Get
            Set(ByVal Value As sTextProperties)
            End Set
        End Property

        'Saving, retreiving properties etc
        ''' <summary>Update a 2D bound with max and min X and Y co-ordinates from the table co-ordinates</summary>
        ''' <param name="inBound">Table co-ordinates are updated in the bounds object</param>
        ''' <remarks></remarks>
        Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds
            ' Once coordinates exist they are regenerated from the current state. Before that,
            ' only Border is used. Either way the bounds only ever grow.
            If Not myColX Is Nothing AndAlso Not myRowY Is Nothing Then
                GenerateRowColCords()
                Dim lXD As New Gr2D.sBounds1D(0)
                lXD.UpdateFromValue(myColX)
                Dim lYD As New Gr2D.sBounds1D(0)
                lYD.UpdateFromValue(myRowY)
                inBound.MinX = Math.Min(lXD.Min, inBound.MinX)
                inBound.MinY = Math.Min(lYD.Min, inBound.MinY)
                inBound.MaxX = Math.Max(lXD.Max, inBound.MaxX)
                inBound.MaxY = Math.Max(lYD.Max, inBound.MaxY)
            Else
                inBound.MinX = Math.Min(Border.X1, inBound.MinX)
                inBound.MinY = Math.Min(Border.Y1, inBound.MinY)
                inBound.MaxX = Math.Max(Border.GetX2, inBound.MaxX)
                inBound.MaxY = Math.Max(Border.GetY2, inBound.MaxY)
            End If
        End Sub

        ''' <summary>Write the table to the XML file, converts the table to an XML text file</summary>
        ''' <param name="inFile">The cXMLfile that stores the XML file</param>
        ''' <param name="inTabs">Tabulation/Indent levels in the written XML file</param>
        ''' <remarks> Writes a TextTable node with the table values, the border, the formats, the columns, the rows, the cells with text and the cell views</remarks>
        Public Sub WriteToXML(ByRef inFile As Common.cXMLFile, ByVal inTabs As Integer) Implements iGraphicEntity2D.WriteToXML
            ' inTabs is lowered by one and each level below adds one back, so the TextTable node
            ' sits at the caller's level and its children one level deeper.
            inTabs -= 1
            Dim LC, LastCol, LR, LastRow As Integer
            Dim LS() As String
            ' Nothing is written when Rows or Cols is Nothing.
            If Me.Cols Is Nothing Or Me.Rows Is Nothing Then Exit Sub
            inFile.WriteNodeStart("TextTable", inTabs + 1)
            inFile.WriteValueLine("IDName", Me.IDName, inTabs + 2)
            inFile.WriteValueLine("Caption", Me.Caption, inTabs + 2)
            inFile.WriteValueLine("NCols", CDbl(UBound(Me.Cols, 1)), inTabs + 2)
            inFile.WriteValueLine("NRows", CDbl(UBound(Me.Rows, 1)), inTabs + 2)
            inFile.WriteValueLine("HeaderLines", CDbl(Me.NumbHeaderRows), inTabs + 2)
            ' Optional values are written only when they differ from their defaults. A reader must
            ' assume the default when a value is absent.
            If Me.UseStyle = True Then inFile.WriteValueLine("UseStyle", Me.UseStyle.ToString, inTabs + 2)
            If Me.BorderCode <> "" Then inFile.WriteValueLine("BorderCode", Me.BorderCode, inTabs + 2)
            If Me.ScaleFontToFit = True Then inFile.WriteValueLine("ScaleFontToFit", Me.ScaleFontToFit.ToString, inTabs + 2)
            If Me.MembTag <> "" Then inFile.WriteValueLine("MembTag", Me.MembTag, inTabs + 2)
            inFile.WriteAttributeLine("Border", inTabs + 2, "X1", xApp.DblToStr(Me.Border.X1), "Y1", xApp.DblToStr(Me.Border.Y1), "Width", xApp.DblToStr(Me.Border.Width), "Height", xApp.DblToStr(Me.Border.Height))
            Me.BorderFmt.WriteToXML(inFile, inTabs + 2, "BorderFormat")
            Me.VGridFmt.WriteToXML(inFile, inTabs + 2, "VGridFormat")
            Me.HGridFmt.WriteToXML(inFile, inTabs + 2, "HGridFormat")
            If Me.TransGlobal.IsDefault() = False Then
                ' The tag is set on this table's own transform field before writing, and it stays
                ' set afterwards.
                TransGlobal.XMLTag = "TransGlobal"
                TransGlobal.WriteToXML(inFile, inTabs + 2)
            End If
            If Me.TransLocal.IsDefault() = False Then
                TransLocal.XMLTag = "TransLocal"
                TransLocal.WriteToXML(inFile, inTabs + 2)
            End If
            'Write the columns
            LastCol = Cols.GetUpperBound(0)
            For LC = 1 To LastCol
                inFile.WriteNodeStart("TableColumn", inTabs + 2)
                inFile.WriteAttributeLine("Attributes", inTabs + 3, "ColID", CStr(LC), "Width", xApp.DblToStr(Cols(LC).Width), "Align", Cols(LC).Align.ToString, "Filled", Cols(LC).Filled.ToString, "NoLine", Cols(LC).NoLine.ToString)
                inFile.WriteNodeEnd("TableColumn", inTabs + 2)
            Next LC
            'Write the rows
            LastRow = Rows.GetUpperBound(0)
            For LR = 1 To LastRow
                inFile.WriteNodeStart("TableRow", inTabs + 2)
                inFile.WriteAttributeLine("Attributes", inTabs + 3, "RowID", CStr(LR), "Height", xApp.DblToStr(Rows(LR).Height), "Align", Rows(LR).Align.ToString, "Filled", Rows(LR).Filled.ToString, "NoLine", Rows(LR).NoLine.ToString)
                inFile.WriteNodeEnd("TableRow", inTabs + 2)
            Next LR
            For LR = 1 To LastRow
                For LC = 1 To LastCol
                    With Me.Cells(LR, LC)
                        ' Cells with no text, image file or equation are left out, and their
                        ' formats are lost with them. Spans are written only when a cell is
                        ' merged.
                        If Not .Text = "" Or Not .ImageFile = "" Or Not .EquationScript = "" Then
                            inFile.WriteNodeStart("CellText", inTabs + 2)
                            inFile.WriteValueLine("Text", .Text, inTabs + 3)
                            inFile.WriteValueLine("EqnText", .EquationScript, inTabs + 3)
                            If Not .IDName = "" Then inFile.WriteValueLine("IDName", .IDName, inTabs + 3)
                            If Not .ImageFile = "" Then inFile.WriteValueLine("ImageFile", .ImageFile, inTabs + 3)

                            If .NCols > 1 Or .NRows > 1 Then
                                inFile.WriteAttributeLine("Attributes", inTabs + 3, "RowID", CStr(LR), "ColID", CStr(LC), "NRows", CStr(.NRows), "NCols", CStr(.NCols))
                            Else
                                inFile.WriteAttributeLine("Attributes", inTabs + 3, "RowID", CStr(LR), "ColID", CStr(LC))
                            End If
                            inFile.WriteAttributeLine("Format", inTabs + 3, "Color", xApp.ColorRGBToStr(.TextFmt.Color), "Bold", CStr(.TextFmt.Bold), "Italic", CStr(.TextFmt.Italic), "Size", CStr(.TextFmt.Size), "Underline", CStr(.TextFmt.Underline))
                            inFile.WriteNodeEnd("CellText", inTabs + 2)
                        End If
                    End With
                Next LC
            Next LR
            LastCol = Me.CellViews.Count
            For LC = 1 To LastCol
                Dim LV As sCellView2D
                LV = CellViews(LC)
                LV.WriteToXML(inFile, inTabs + 2)
            Next LC
            inFile.WriteNodeEnd("TextTable", inTabs + 1)
        End Sub

        ''' <summary>
        ''' Reads what WriteToXML writes: sizes, formats and transforms, then the columns, rows and
        ''' cell texts, up to inEndTag or "/TextTable".
        ''' </summary>
        Public Sub ReadFromXML(ByRef inFile As Common.cXMLFile, ByVal inEndTag As String) Implements iGraphicEntity2D.ReadFromXML
            Dim aL() As String
            Dim NC As Integer = 0, NR As Integer = 0
            Dim CurrNode As String = ""
            Dim CellText As String = "", CellEqn As String = "", CellID As String = "", CellImage As String = ""
            Dim CellR As Integer = 0, CellC As Integer = 0, CellNR As Integer = 1, CellNC As Integer = 1
            Dim CellFmt As New sTextProperties
            Dim HasFmt As Boolean = False
            Do Until inFile.EOF()
                inFile.ReadNextLine()
                Select Case inFile.TagText
                    Case "IDName"
                        If CurrNode = "CellText" Then CellID = inFile.ValString Else IDName = inFile.ValString
                    Case "Caption"
                        Caption = inFile.ValString
                    Case "NCols", "NRows"
                        If inFile.TagText = "NCols" Then NC = inFile.ValInteger Else NR = inFile.ValInteger
                        ReDim Cols(NC) : ReDim Rows(NR) : ReDim Cells(NR, NC)
                        For i As Integer = 0 To NC : Cols(i) = New cTableCol : Next
                        For i As Integer = 0 To NR : Rows(i) = New cTableRow : Next
                    Case "HeaderLines"
                        NumbHeaderRows = inFile.ValInteger
                    Case "UseStyle"
                        UseStyle = inFile.ValBool
                    Case "BorderCode"
                        BorderCode = inFile.ValString
                    Case "ScaleFontToFit"
                        ScaleFontToFit = inFile.ValBool
                    Case "MembTag"
                        MembTag = inFile.ValString
                    Case "Border"
                        aL = inFile.AttributesPairString
                        Border = New cRectangle2D(cXMLFile.FindDblAttrFromPairList(aL, "X1", 0), cXMLFile.FindDblAttrFromPairList(aL, "Y1", 0), _
                                                  cXMLFile.FindDblAttrFromPairList(aL, "Width", 0), cXMLFile.FindDblAttrFromPairList(aL, "Height", 0))
                    Case "BorderFormat"
                        BorderFmt.FromAttrPairList(inFile.AttributesPairString)
                    Case "VGridFormat"
                        VGridFmt.FromAttrPairList(inFile.AttributesPairString)
                    Case "HGridFormat"
                        HGridFmt.FromAttrPairList(inFile.AttributesPairString)
                    Case "TransGlobal"
                        TransGlobal.ReadFromXML(inFile, "/TransGlobal")
                        TransGlobal.XMLTag = "TransGlobal"
                    Case "TransLocal"
                        TransLocal.ReadFromXML(inFile, "/TransLocal")
                        TransLocal.XMLTag = "TransLocal"
                    Case "TableColumn", "TableRow"
                        CurrNode = inFile.TagText
                    Case "CellText"
                        CurrNode = "CellText"
                        CellText = "" : CellEqn = "" : CellID = "" : CellImage = ""
                        CellR = 0 : CellC = 0 : CellNR = 1 : CellNC = 1 : HasFmt = False
                    Case "Text"
                        CellText = inFile.ValString
                    Case "EqnText"
                        CellEqn = inFile.ValString
                    Case "ImageFile"
                        CellImage = inFile.ValString
                    Case "Attributes"
                        aL = inFile.AttributesPairString
                        Select Case CurrNode
                            Case "TableColumn"
                                Dim LC As Integer = cXMLFile.FindIntAttrFromPairList(aL, "ColID", 0)
                                If LC > 0 And LC <= NC Then
                                    Cols(LC).ColID = LC
                                    Cols(LC).Width = cXMLFile.FindDblAttrFromPairList(aL, "Width", 0)
                                    Cols(LC).Align = CType([Enum].Parse(GetType(HorAlignTypes), cXMLFile.FindStrAttrFromPairList(aL, "Align", Cols(LC).Align.ToString)), HorAlignTypes)
                                    Cols(LC).Filled = cXMLFile.FindBoolAttrFromPairList(aL, "Filled", False)
                                    Cols(LC).NoLine = cXMLFile.FindBoolAttrFromPairList(aL, "NoLine", False)
                                End If
                            Case "TableRow"
                                Dim LR As Integer = cXMLFile.FindIntAttrFromPairList(aL, "RowID", 0)
                                If LR > 0 And LR <= NR Then
                                    Rows(LR).RowID = LR
                                    Rows(LR).Height = cXMLFile.FindDblAttrFromPairList(aL, "Height", 0)
                                    Rows(LR).Align = CType([Enum].Parse(GetType(VerAlignTypes), cXMLFile.FindStrAttrFromPairList(aL, "Align", Rows(LR).Align.ToString)), VerAlignTypes)
                                    Rows(LR).Filled = cXMLFile.FindBoolAttrFromPairList(aL, "Filled", False)
                                    Rows(LR).NoLine = cXMLFile.FindBoolAttrFromPairList(aL, "NoLine", False)
                                End If
                            Case "CellText"
                                CellR = cXMLFile.FindIntAttrFromPairList(aL, "RowID", 0)
                                CellC = cXMLFile.FindIntAttrFromPairList(aL, "ColID", 0)
                                CellNR = cXMLFile.FindIntAttrFromPairList(aL, "NRows", 1)
                                CellNC = cXMLFile.FindIntAttrFromPairList(aL, "NCols", 1)
                        End Select
                    Case "Format"
                        aL = inFile.AttributesPairString
                        HasFmt = True
                        CellFmt.Color = cXMLFile.FindRGBAttrFromPairList(aL, "Color", Color.Black)
                        CellFmt.Bold = cXMLFile.FindBoolAttrFromPairList(aL, "Bold", False)
                        CellFmt.Italic = cXMLFile.FindBoolAttrFromPairList(aL, "Italic", False)
                        CellFmt.Size = cXMLFile.FindDblAttrFromPairList(aL, "Size", 10)
                        CellFmt.Underline = cXMLFile.FindBoolAttrFromPairList(aL, "Underline", False)
                    Case "/CellText"
                        If CellR > 0 And CellR <= NR And CellC > 0 And CellC <= NC Then
                            With Cells(CellR, CellC)
                                .Text = CellText
                                .EquationScript = CellEqn
                                .IDName = CellID
                                .ImageFile = CellImage
                                .NRows = CellNR
                                .NCols = CellNC
                                If HasFmt Then
                                    Dim aF As sTextProperties = .TextFmt
                                    aF.Color = CellFmt.Color : aF.Bold = CellFmt.Bold : aF.Italic = CellFmt.Italic
                                    aF.Size = CellFmt.Size : aF.Underline = CellFmt.Underline
                                    .TextFmt = aF
                                End If
                            End With
                        End If
                        CurrNode = ""
                    Case "/TableColumn", "/TableRow"
                        CurrNode = ""
                    Case "CellView"
                        Dim aCV As New sCellView2D
                        aCV.ReadFromXML(inFile, "/CellView")
                        CellViews.Add(aCV)
                    Case inEndTag, "/TextTable"
                        Exit Do
                End Select
            Loop
        End Sub


        ''' <summary>Gets a cell rectangle in paper cordinates from the given cell in the table. inC1 and inC2 are columns, inR1, inR2 are rows</summary>
        Private Function GetRectFromTableCells(ByVal inR1 As Integer, ByVal inR2 As Integer, ByVal inC1 As Integer, ByVal inC2 As Integer) As cRectangle2D
            'Returns the rectangle to fit the contents in column c, row R in the table
            Dim lV As New cRectangle2D
            ' inR2 and inC2 are grid-line numbers one past the last row or column covered. A cell
            ' at (LR, LC) with spans NRows and NCols therefore runs from line LR to LR + NRows and
            ' from line LC to LC + NCols. For example, cell (2, 3) merged over two columns spans X
            ' from myColX(3) to myColX(5).
            With lV
                'Get the X position
                .X1 = myColX(inC1)
                ' A right edge past the last grid line is clamped to the table's right edge. Rows
                ' get no such clamp, so inR2 must not exceed NRows + 1.
                If myColX.Length - 1 < inC2 Then
                    .Width = myColX(myColX.Length - 1) - myColX(inC1)
                Else
                    .Width = myColX(inC2) - myColX(inC1)
                End If
                ' Because Y falls downwards, the lower line inR2 supplies the rectangle's Y1, its
                ' bottom edge, and the height is taken as an absolute difference.
                .Y1 = myRowY(inR2)
                .Height = Math.Abs(myRowY(inR1) - myRowY(inR2))
            End With
            Return lV
        End Function

        ''' <summary>Provides a tag which can be used to display if the object is under the mousepoint for GraphicViewer use. Not implemented</summary>
        Public Property DisplayTag() As String Implements iGraphicEntity2D.DisplayTag
            Get
                Return ""
            End Get
            Set(ByVal Value As String)

            End Set
        End Property

        ''' <summary>Aligns the graphic shape by this reference line (moves it such that inreference line is aligned thru the origin by axis)</summary>
        ''' <param name="inLine">Refernece line by which to align</param>
        ''' <remarks></remarks>
        Public Sub AlignFromOriginToLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.AlignFromOriginToLine
            Rotate(-inLine.AngleDeg())
            Move(inLine.Pt1.X, inLine.Pt1.Y)
        End Sub

        ''' <summary>Aligns the graphic shape to the given line by this reference line, (moves it such that the given line is aligned to the reference line by axis)</summary>
        ''' <param name="inRefLine">Reference line by which to align to</param>
        ''' <remarks></remarks>
        Public Sub AlignFromLineToOrigin(ByVal inRefLine As cLine2D) Implements iGraphicEntity2D.AlignFromLineToOrigin
            Move(-inRefLine.Pt1.X, -inRefLine.Pt1.Y)
            Rotate(inRefLine.AngleDeg())
        End Sub

        ''' <summary>ID is NCols, String1 is NRows</summary>
        Public Function ReadFromGraphicFile(ByVal inGRF As cGraphicFileReader) As Common.FunctionResponse Implements iGraphicEntity2D.ReadFromGraphicFile
        End Function

        ''' <summary>ID is NCols, String1 is NRows</summary>
        Public Function WriteToGraphicFile(ByVal inGRF As cGraphicFileWriter) As Common.FunctionResponse Implements iGraphicEntity2D.WriteToGraphicFile
            Dim LR, LC, LastCol, LastRow As Integer
            Dim LL As cLine2D
            Dim ldrawp As New sDrawProperties
            'Compute if not created
            GenerateRowColCords()
            ' Coordinates are regenerated first, so the export matches the current layout and
            ' transforms.
            LastRow = UBound(Rows, 1)
            LastCol = UBound(Cols, 1)
            Dim LX1, LX2 As Double
            'Draw the border etc.
            LX1 = myColX(1)
            LX2 = myColX(LastCol + 1)

            Dim y1 As Double
            Dim y2 As Double
            For LR = 1 To LastRow
                If Rows(LR).Filled = True Then
                    y1 = myRowY(LR)
                    y2 = myRowY(LR + 1)
                    'Use existing sdraw props, only filled and filled color changing
                    ldrawp = New sDrawProperties(Me.Rows(LR).FillColor, 1, Me.Rows(LR).FillColor, False, True)
                    ldrawp.Transparancy = Rows(LR).Transparancy
                    inGRF.WriteRectangle(ldrawp, LX1, y1, LX2, y2)
                End If
            Next LR
            'Now columns
            y1 = myRowY(1)
            y2 = myRowY(LastRow + 1)
            For LC = 1 To LastCol
                If Cols(LC).Filled = True Then
                    LX1 = myColX(LC)
                    LX2 = myColX(LC + 1)
                    ldrawp = New sDrawProperties(Me.Cols(LC).FillColor, 1, Me.Cols(LC).FillColor, False, True)
                    ldrawp.Transparancy = Cols(LC).Transparancy
                    inGRF.WriteRectangle(ldrawp, LX1, y1, LX2, y2)
                End If
            Next LC

            'If there are header lines
            If Me.NumbHeaderRows > 0 Then
                LX1 = myColX(1)
                LX2 = myColX(LastCol + 1)
                y1 = myRowY(Me.NumbHeaderRows + 1)
                y2 = myRowY(1)
                ' Border rectangles are written only when BorderFmt.Visible is set, which Draw2D
                ' does not test.
                If BorderFmt.Visible = True Then inGRF.WriteRectangle(BorderFmt, LX1, y1, LX2, y2)
            End If
            LX1 = myColX(1)
            LX2 = myColX(LastCol + 1)
            y1 = myRowY(LastRow + 1)
            y2 = myRowY(Me.NumbHeaderRows + 1)
            If BorderFmt.Visible = True Then inGRF.WriteRectangle(BorderFmt, LX1, y1, LX2, y2)
            LX1 = myColX(1)
            LX2 = myColX(LastCol + 1)
            For LR = 2 To LastRow
                If Rows(LR - 1).NoLine = False Then
                    y1 = myRowY(LR)
                    ' Grid lines are written across the full width or height, regardless of merged
                    ' cells, unlike Draw2D.
                    LL = New cLine2D(LX1, y1, LX2, y1)
                    LL.DrawProps = HGridFmt
                    inGRF.WriteLine2D(LL)
                End If
            Next LR
            y1 = myRowY(LastRow + 1)
            y2 = myRowY(1)
            For LC = 2 To LastCol
                If Cols(LC - 1).NoLine = False Then
                    LX1 = myColX(LC)
                    LL = New cLine2D(LX1, y1, LX1, y2)
                    LL.DrawProps = HGridFmt
                    inGRF.WriteLine2D(LL)
                End If
            Next LC
            'Get the scale factor
            Dim sfact As Double = 1.0R
            ' ScaleFontToFit is forced on while the factor is computed and restored afterwards, so
            ' exported text always shares one shrink factor, whatever the setting.
            Dim lMakeFontSmaller As Boolean = ScaleFontToFit
            ScaleFontToFit = True
            If ScaleFontToFit = True Then
                For LR = 1 To LastRow
                    If Rows(LR).Height > 0 Then
                        For LC = 1 To LastCol
                            If Cols(LC).Width > 0 Then
                                If Cells(LR, LC).Text <> "" Then
                                    Dim numbRows As Integer = Math.Max(Cells(LR, LC).NRows, 1)
                                    Dim numbColumns As Integer = Math.Max(Cells(LR, LC).NCols, 1)
                                    Dim lRectang As cRectangle2D = GetRectFromTableCells(LR, LR + numbRows, LC, LC + numbColumns)
                                    ' The inset here is 0.1, against 0.05 when drawing on screen.
                                    lRectang.Inflate(-0.1, -0.1, True)
                                    Me.Cells(LR, LC).TextFmt.HAlign = Me.Cols(LC).Align
                                    Me.Cells(LR, LC).TextFmt.VAlign = Me.Rows(LR).Align
                                    Dim lScale As Double = inGRF.ComputeTextScaleToFitRectangle(Me.Cells(LR, LC).Text, Me.Cells(LR, LC).TextFmt, lRectang)
                                    If lScale > 0.001 Then
                                        sfact = Math.Min(lScale, sfact)
                                    End If
                                End If
                            End If
                        Next LC
                    End If
                Next LR
            Else
                sfact = 1.0R
            End If
            ScaleFontToFit = lMakeFontSmaller
            ' One text box is reused for every cell, and every field it uses is set again for each
            ' cell.
            Dim lTextBox As New cTextBox("", False)

            For LR = 1 To LastRow
                If Rows(LR).Height > 0 Then
                    For LC = 1 To LastCol
                        If Cols(LC).Width > 0 Then
                            If Cells(LR, LC).Text <> "" Then
                                Dim numbRows As Integer = Math.Max(Cells(LR, LC).NRows, 1)
                                Dim numbColumns As Integer = Math.Max(Cells(LR, LC).NCols, 1)
                                Dim lRectang As cRectangle2D = GetRectFromTableCells(LR, LR + numbRows, LC, LC + numbColumns)
                                lRectang.Inflate(-0.1, -0.1, True)
                                'Now write the text
                                Me.Cells(LR, LC).TextFmt.HAlign = Me.Cols(LC).Align
                                Me.Cells(LR, LC).TextFmt.VAlign = Me.Rows(LR).Align
                                ' Left overrides the column alignment for the export. It stays in
                                ' the stored cell format until Draw2D resets it from the column.
                                Me.Cells(LR, LC).TextFmt.HAlign = ZENLELIX.LorvoLix.Common.HorAlignTypes.Left
                                lTextBox.Text = Me.Cells(LR, LC).Text
                                lTextBox.TextProps = Me.Cells(LR, LC).TextFmt
                                ' With a size of 10, an sfact of 0.5 and a CurrentTextSizeInInch
                                ' of 1, the written size is 0.8 * 10 * 0.5 * 1 / 10 = 0.4.
                                lTextBox.TextProps.Size = 0.8 * lTextBox.TextProps.Size * sfact * xApp.App.CurrentTextSizeInInch / 10.0R
                                lTextBox.Rectangle = lRectang
                                lTextBox.FitInRect = True
                                inGRF.WriteTextBox2D(lTextBox)
                            End If
                        End If
                    Next LC
                End If
            Next LR
        End Function

        ''' <summary>Clip all the points on this shape IF they are outside the bounds specified </summary>
        Public Sub Clip(ByVal inBounds As Gr2D.sBounds2D, ByVal inRetain As Common.ClipReturnTypes) Implements iGraphicEntity2D.Clip
        End Sub

        ''' <summary>Clip all the points on this shape IF they are outside the polygon specified, return the inside of the polygon</summary>
        ''' <param name="inPg">Clipping Polygon shape</param>
        ''' <param name="inRetain">Type of clipped shape elements to return as SectOnly or NoSect</param>
        ''' <remarks></remarks>
        Public Sub Clip1(ByVal inPg As cPolygon2D, ByVal inRetain As Common.ClipReturnTypes) Implements iGraphicEntity2D.Clip

        End Sub

        ''' <summary>Clip all the points on this shape IF they are outside the rectangle specified, return the entities inside the rectangle</summary>
        ''' <param name="inRect">Clipping rectangle</param>
        ''' <param name="inRetain">Type of clipped shape elements to return as SectOnly or NoSect </param>
        ''' <remarks></remarks>
        Public Sub Clip2(ByVal inRect As cRectangle2D, ByVal inRetain As Common.ClipReturnTypes) Implements iGraphicEntity2D.Clip

        End Sub

        ''' <summary>Entity type reference: "12" for Table</summary>
        Public Function EntityType() As String Implements iGraphicEntity2D.EntityType
            Return CStr(12)
        End Function

        ''' <summary>Return True if the Interface object is not empty.</summary>
        Public Property IsAlive As Boolean Implements iGraphicEntity2D.IsAlive
            Get
                Return Nothing
            End Get
            Set(ByVal Value As Boolean)
            End Set
        End Property

        ''' <summary>Flips the entity about the major X or Y axis</summary>
        ''' <param name="inAxis">Major axis about which the entity is to be flipped (X, Y axis)</param>
        ''' <remarks>It flips the shape from one side of the axis to another</remarks>
        Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes) Implements iGraphicEntity2D.FlipAboutAxis

        End Sub

        ''' <summary>Flips the shape about a line</summary>
        ''' <param name="inLine">Reference line about which the shape is to be flipped</param>
        ''' <remarks>It mirrors the shape from one side of the axis to another</remarks>
        Public Sub FlipAboutLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.FlipAboutLine

        End Sub

        ''' <summary>Tag String</summary>
        ''' <remarks></remarks>
        Public Property Tag As String Implements iGraphicEntity2D.Tag
            Get
                Return ""
            End Get
            Set(ByVal Value As String)
            End Set
        End Property

        ''' <summary>Flag to indicate that the object has been edited by reshaping</summary>
        ''' <remarks></remarks>
        Public Property Edited() As Boolean Implements iGraphicEntity2D.Edited
            Get
                Return Nothing
            End Get
            Set(ByVal Value As Boolean)
            End Set
        End Property

        ''' <summary>Copies the current shape to the previous shape parameters to keep track of current changes</summary>
        Public Sub CopyCurrentToPrevious(ByVal inDx As Double, ByVal inDy As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious

        End Sub

        ''' <summary>Returns the Arrowhead for the end point of the shape</summary>
        ''' <remarks></remarks>
        Public Property ArrowEnd As sArrowHead Implements iGraphicEntity2D.ArrowEnd
            Get
                Return Nothing
            End Get
            Set(ByVal Value As sArrowHead)
            End Set
        End Property

        ''' <summary>Returns the Arrowhead for the starting point of the line shape</summary>
        ''' <remarks></remarks>
        Public Property ArrowStart As sArrowHead Implements iGraphicEntity2D.ArrowStart
            Get
                Return Nothing
            End Get
            Set(ByVal Value As sArrowHead)
            End Set
        End Property

    End Class

End Namespace
