' Shows a cTextTable as a selectable graphic entity and lets one of its cells be edited in place.
' Draw2D and WriteToGraphicFile both hand the entity's transforms to the table, let it render,
' then copy back the column and row line coordinates it computed. SelectAtPoint and
' GetRectFromTableCells work only from these cached coordinates, so no cell can be picked before
' the first draw or write. The picked cell (myCurRow, myCurCol) is the one whose box the editor
' myText shows while the table is selected, and whose text is replaced when the editor raises
' TextChanged. cGrEntTables holds many tables, drawing the alive ones and naming unnamed ones by
' position.
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
    <cClassIDAttribute("8350b4a5-40a7-430b-92e8-0b8d6e68b23c")> _
    Public Class cGrEntTable : Inherits cGraphicEntity

        Private myTable As cTextTable
        ''' <summary>
        ''' Line coordinates cached after each draw or write: myColX(m) is the left line of column m
        ''' and myRowY(i) the top line of row i, with Y falling down the table, as SelectAtPoint
        ''' tests inY below myRowY(i) and above myRowY(i + 1).
        ''' </summary>
        Private myColX() As Double
        Private myRowY() As Double

        ''' <summary>
        ''' The cell being edited, counted from 1; 0 means none has been picked, which also stops
        ''' pending text from being written.
        ''' </summary>
        Private myCurRow As Integer
        ''' <summary>
        ''' Pending text: when non-empty, it is written to the current cell before each new pick and
        ''' whenever Selected is set.
        ''' </summary>
        Private myCurCol As Integer, myCurrText As String

        ''' <summary>
        ''' When False, a selected table does not draw the editor.
        ''' </summary>
        Private myAllowTextEdit As Boolean = True
        ''' <summary>
        ''' Declared WithEvents so that myText_TextChanged receives the editor's text for the
        ''' current cell.
        ''' </summary>
        Private WithEvents myText As cGrEntTextInRect

        ''' <summary>
        ''' Views are fitted over cell ranges on each draw and write.
        ''' </summary>
        Private myViews As cGrViews2D
        Protected myAllCap As Boolean = False ' Default FALSE - the user can choose all caps or what is specified in the template.

        Public Sub New()

            Me.New(True)

        End Sub

        Public Sub New(ByVal DoInitialize As Boolean)

            MyBase.New()

            If DoInitialize Then
                ' The caches get one element each, so SelectAtPoint's loops find no cell until the
                ' table has been drawn.
                InitializeState()
            End If

        End Sub

        Public Sub New(ByVal inTab As cTextTable)
            Me.New(True)
            Me.myTable = inTab
            ' The entity takes the table's transforms; Draw2D later assigns the entity's
            ' transforms back to the table, keeping them in step.
            Me.myTransGlobal = inTab.TransGlobal
            Me.myTransLocal = inTab.TransLocal
        End Sub

        Public Sub New(ByVal inRows As Integer, ByVal inCols As Integer)

            Me.New(True)

            With Me.myTable
                ' ReDim gives indices 0 to inRows and 0 to inCols, while the formatting and
                ' picking code here addresses rows and columns from 1.
                ReDim .Rows(inRows)
                ReDim .Cols(inCols)
                .Alive = True
            End With

            ' Replaces the view collection made by InitializeState with a new, empty one.
            Me.myViews = New cGrViews2D

        End Sub

        ''' <summary>
        ''' A table entity on a new cTextTable of inRows by inCols cells filling (inX0, inY0, inW, inH);
        ''' inBorder, inVGrid and inHGrid switch the border and grid lines, inAllCap shows the text in capitals.
        ''' </summary>
        Public Sub New(ByVal inX0 As Double, ByVal inY0 As Double, ByVal inW As Double, ByVal inH As Double,
                       ByVal inRows As Integer, ByVal inCols As Integer,
                       ByVal inBorder As Boolean, ByVal inVGrid As Boolean, ByVal inHGrid As Boolean,
                       ByVal inBorderCode As String, ByVal inAllCap As Boolean)
            Me.New(New cTextTable(inX0, inY0, inW, inH, inRows, inCols, inBorder, inVGrid, inHGrid, inBorderCode))
            Me.myAllCap = inAllCap
            ' The entity keeps its own copy, which SetColumnFormat, SetRowFormat and CellFormat
            ' apply to the cells they touch later.
            Me.myTable.AllCap = inAllCap
        End Sub

        Private Function InitializeState() As FunctionResponse
            myTable = New cTextTable

            myViews = New cGrViews2D

            ' The editor starts as placeholder text at the origin, cannot be rotated, and takes
            ' the current cell's box on every draw.
            myText = New cGrEntTextInRect(0, 0, "A")
            myText.Rotatable = False

            ReDim myColX(0)
            ReDim myRowY(0)

        End Function

        Public Overrides Sub Draw2D(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI)
            ' The editor is drawn before the table, in the current cell's box; with no cell
            ' picked, that box is cell (0, 0).
            If Me.Selected Then
                If Me.myAllowTextEdit Then
                    Me.myText.Selected = True
                    Me.myText.TextBox = Me.myTable.GetCellTextBox(myCurRow, myCurCol)
                    Me.myText.Draw2D(inPaper, inViewer)
                End If
            End If

            With Me.myTable
                ' The table draws with the entity's current transforms; the line coordinates it
                ' produced are then cached for picking and for the views below.
                .TransGlobal = Me.TransformsGlobal
                .TransLocal = Me.TransformsLocal
                .Draw2D(inPaper, inViewer)

                Me.myColX = .ColXCords
                Me.myRowY = .RowYCords
            End With

            ' Views are fitted after the table is drawn so that they use this draw's coordinates;
            ' each is scaled, keeping its aspect, to its cell range minus its margins, then drawn.
            Dim n As Integer = Me.myViews.Count
            For i As Integer = 0 To n - 1
                Dim aView As cGrView2DCell = CType(Me.myViews(i), cGrView2DCell)
                With aView
                    Dim aR As cRectangle2D = Me.GetRectFromTableCells(.RowStart, .RowEnd, .ColStart, .ColEnd)

                    aR.AdjustByMargins(.Margins)
                    Me.myViews(i).ScaleToFitRectangle(aR, True)

                    Me.myViews(i).Draw2D(inPaper, inViewer)

                End With

            Next

        End Sub
        Public Sub SetPartialView(ByVal inRowTop As Integer, ByVal inNRow As Integer, ByVal inColLeft As Integer, ByVal inNCol As Integer)
            Me.myTable.SetPartialView(inRowTop, inNRow, inColLeft, inNCol)
        End Sub

        Public Overloads Sub SetIDName(ByVal inVal As String)
            ' Keeps the table's IDName equal to the entity's.
            Me.myTable.IDName = inVal
            MyBase.IDName = inVal
        End Sub
        Public Sub DefineColumn(ByVal inID As Integer, ByVal inW As Double, ByVal inCap As String, Optional ByVal inAlign As HorAlignTypes = HorAlignTypes.Mid)
            ' A column index beyond the upper bound is ignored; index 0 is accepted.
            Dim nCols As Integer = Me.myTable.Cols.GetUpperBound(0)
            With Me.myTable
                If inID <= nCols Then
                    .Cols(inID).Align = inAlign
                    .Cols(inID).Width = inW
                    .Cols(inID).Caption.Text = inCap
                Else
                End If
            End With

        End Sub
        ''' <summary>
        ''' Sets the height, vertical alignment and fill of row inID and the texts of its cells, from
        ''' column 1 on. A row beyond the last row is ignored, and texts beyond the last column are dropped.
        ''' </summary>
        Public Sub DefineRow(ByVal inID As Integer, ByVal inH As Double, ByVal inAlign As VerAlignTypes, ByVal inFilled As Boolean, ByVal ParamArray inTexts() As String)
            Dim nRows As Integer = Me.myTable.Rows.GetUpperBound(0)
            Dim nCols As Integer = Me.myTable.Cols.GetUpperBound(0)
            With Me.myTable
                If inID <= nRows Then
                    .Rows(inID).Height = inH
                    .Rows(inID).Align = inAlign
                    .Rows(inID).Filled = inFilled
                    ' Example: DefineRow(2, 5, VerAlignTypes.Mid, False, "a", "b") puts "a" in
                    ' cell (2, 1) and "b" in cell (2, 2).
                    For iC As Integer = 0 To inTexts.GetUpperBound(0)
                        If iC + 1 <= nCols Then .Cells(inID, iC + 1).Text = inTexts(iC)
                    Next
                End If
            End With
        End Sub
        Public Function AddNewCellView(ByVal inRow1 As Integer, ByVal inRow2 As Integer,
                                        ByVal inCol1 As Integer, ByVal inCol2 As Integer) As cGrView2DCell
            ' The view is only stored here; Draw2D and WriteToGraphicFile place it inside its cell
            ' range each time they run.
            Dim aView As cGrView2DCell = New cGrView2DCell(inRow1, inRow2, inCol1, inCol2)
            Me.myViews.Add(aView)
            Return aView
        End Function

        Public Sub SetBorderFormat(ByVal LineColor As System.Drawing.Color, ByVal FillColor As System.Drawing.Color,
                                   Optional Outlined As Boolean = True, Optional LineWidth As Double = 1,
                                   Optional Filled As Boolean = False, Optional Transparency As Integer = 0)
            With Me.myTable
                .BorderFmt.Filled = Filled
                .BorderFmt.FillColor1 = FillColor
                .BorderFmt.LineColor = LineColor
                .BorderFmt.LineWidth = LineWidth
                .BorderFmt.Outlined = Outlined
                .BorderFmt.Transparancy = Transparency
            End With
        End Sub

        Public Sub SetVGridFormat(ByVal LineColor As System.Drawing.Color,
                                   Optional Outlined As Boolean = True, Optional LineWidth As Double = 1,
                                   Optional LineStyle As System.Drawing.Drawing2D.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid)
            With Me.myTable
                .VGridFmt.LineColor = LineColor
                .VGridFmt.LineWidth = LineWidth
                .VGridFmt.Outlined = Outlined
                .VGridFmt.LineStyle = LineStyle
                ' Outlined also sets Visible, so Outlined = False hides the vertical grid.
                .VGridFmt.Visible = Outlined
            End With
        End Sub
        Public Sub SetHGridFormat(ByVal LineColor As System.Drawing.Color,
                                   Optional Outlined As Boolean = True, Optional LineWidth As Double = 1,
                                   Optional LineStyle As System.Drawing.Drawing2D.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid)
            With Me.myTable
                .HGridFmt.LineColor = LineColor
                .HGridFmt.LineWidth = LineWidth
                .HGridFmt.Outlined = Outlined
                .HGridFmt.LineStyle = LineStyle
                ' As for the vertical grid, Outlined = False hides the horizontal grid.
                .HGridFmt.Visible = Outlined
            End With

        End Sub

        Public Sub SetColumnFormat(ByVal inID As Integer, ByVal TextColor As System.Drawing.Color, ByVal FillColor As System.Drawing.Color,
                                   Optional FontSize As Double = 8, Optional IsBold As Boolean = False, Optional IsItalic As Boolean = False,
                                   Optional Alignment As HorAlignTypes = HorAlignTypes.Left, Optional Filled As Boolean = False, Optional Transparency As Integer = 0)
            Dim nRows As Integer = Me.myTable.Rows.GetUpperBound(0)

            ' Alignment, fill and transparency go on the column record, but the horizontal
            ' alignment is not copied to the cells' HAlign, which SetColumnAlignment does.
            With Me.myTable.Cols(inID)
                .Align = Alignment
                .FillColor = FillColor
                .Filled = Filled
                .Transparancy = Transparency
            End With

            ' Text formats go on the cells of rows 1 to the last, so row 0 keeps its own.
            For i As Integer = 1 To nRows
                With Me.myTable.Cells(i, inID)
                    .TextFmt.Bold = IsBold
                    .TextFmt.Italic = IsItalic
                    .TextFmt.Size = FontSize
                    .TextFmt.Color = TextColor
                    ' AllCaps follows the entity's flag rather than an argument.
                    .TextFmt.AllCaps = Me.myAllCap
                End With
            Next
        End Sub

        Public Sub SetRowFormat(ByVal inID As Integer, ByVal TextColor As System.Drawing.Color, ByVal FillColor As System.Drawing.Color,
                                   Optional FontSize As Double = 8, Optional IsBold As Boolean = False, Optional IsItalic As Boolean = False,
                                   Optional Alignment As VerAlignTypes = VerAlignTypes.Mid, Optional Filled As Boolean = False, Optional Transparency As Integer = 0)
            Dim nCols As Integer = Me.myTable.Cols.GetUpperBound(0)

            With Me.myTable.Rows(inID)
                .Align = Alignment
                .FillColor = FillColor
                .Filled = Filled
                .Transparancy = Transparency
            End With

            ' Text formats go on the cells of columns 1 to the last of this row, and AllCaps again
            ' follows the entity's flag.
            For i As Integer = 1 To nCols
                With Me.myTable.Cells(inID, i)
                    .TextFmt.Bold = IsBold
                    .TextFmt.Italic = IsItalic
                    .TextFmt.Size = FontSize
                    .TextFmt.Color = TextColor
                    .TextFmt.AllCaps = Me.myAllCap
                End With
            Next
        End Sub


        Public Function SetColumnAlignment(ByVal inID As Integer, ByVal inAlign As HorAlignTypes) As FunctionResponse
            Dim nRows As Integer = Me.myTable.Rows.GetUpperBound(0)
            Dim i As Integer
            ' The alignment is set on the column record and on the HAlign of its cells in rows 1
            ' to the last.
            With Me.myTable.Cols(inID)
                .Align = inAlign
            End With
            For i = 1 To nRows
                With Me.myTable.Cells(i, inID)
                    .TextFmt.HAlign = inAlign
                End With
            Next
        End Function

        Public Sub SetCellImage(ByVal inFile As String, ByVal inRow1 As Integer, ByVal inRow2 As Integer, ByVal inCol1 As Integer, ByVal inCol2 As Integer)
            ' Images go into the table's own CellViews and are drawn by the table, unlike the
            ' views added with AddNewCellView.
            Dim sCellView As sCellView2D = New sCellView2D(inRow1, inRow2, inCol1, inCol2, inFile)
            Me.myTable.CellViews.Add(sCellView)
        End Sub
        Public Overrides Sub Move(Dx As Double, Dy As Double, Dz As Double)
            MyBase.Move(Dx, Dy, Dz)
            ' The table keeps its own coordinates, so it is moved as well; only Dx and Dy reach
            ' it.
            Me.myTable.Move(Dx, Dy)
        End Sub
        Public Overrides Function SelectAtPoint(inX As Double, inY As Double) As Boolean

            ' New(False) leaves both caches Nothing, and then no cell can be picked.
            If Me.myRowY Is Nothing Or Me.myColX Is Nothing Then
                Return False
            End If
            Dim nRows As Integer = Me.myRowY.GetUpperBound(0)
            Dim nCols As Integer = Me.myColX.GetUpperBound(0)
            Dim Picked As Boolean = False

            ' Pending text is written to the previous cell before a new cell is picked.
            If myCurRow > 0 And myCurCol > 0 And myCurrText <> "" Then
                myTable(myCurRow, myCurCol) = myCurrText
            End If

            ' Rows 1 to nRows − 1 and columns 1 to nCols − 1 are tested between their line and the
            ' next; strict comparisons mean a point on a grid line picks nothing. Example:
            ' myRowY(1..3) = 100, 90, 80 and myColX(1..3) = 0, 30, 60 make (40, 95) pick row 1,
            ' column 2.
            For i As Integer = 1 To nRows - 1
                If inY < myRowY(i) And inY > myRowY(i + 1) Then
                    For m As Integer = 1 To nCols - 1
                        If inX > myColX(m) And inX < myColX(m + 1) Then
                            Picked = True
                            ' A miss leaves myCurRow and myCurCol at the previous cell.
                            myCurRow = i
                            myCurCol = m
                            ' Exit For leaves only the column loop; the Picked test below ends the
                            ' row loop.
                            Exit For
                        End If
                    Next

                    If Picked Then Exit For
                End If
            Next

            ' Setting Selected runs the overriding setter, which writes the pending text once
            ' more.
            Me.Selected = Picked
            Return Picked
        End Function
        ''' <summary>
        ''' Indices are line indices: the box runs from column line inC1 to column line inC2, and Y1
        ''' takes row line inR2 as the lower one. With the coordinates above, (1, 3, 1, 3) gives X1
        ''' = 0, width 60, Y1 = 80 and height 20.
        ''' </summary>
        Private Function GetRectFromTableCells(ByVal inR1 As Integer, ByVal inR2 As Integer, ByVal inC1 As Integer, ByVal inC2 As Integer) As cRectangle2D
            Dim aRect As cRectangle2D = New cRectangle2D()

            With aRect
                .X1 = Me.myColX(inC1)
                .Width = Me.myColX(inC2) - Me.myColX(inC1)

                .Y1 = Me.myRowY(inR2)
                .Height = Math.Abs(Me.myRowY(inR1) - Me.myRowY(inR2))
            End With
            Return aRect

        End Function
        Public Overrides Function SelectInRectangle(inX1 As Double, inY1 As Double, inX2 As Double, inY2 As Double) As Boolean
            ' A selection rectangle never picks a table.
            Return False
        End Function
        Private Sub myText_TextChanged(ByVal Source As cGraphicEntity, ByVal outText As String) Handles myText.TextChanged
            ' Empty editor text is not written, so the current cell keeps its text.
            If outText <> "" Then
                myTable(myCurRow, myCurCol) = outText
            End If

        End Sub

        Public Overrides Function WriteToGraphicFile(ByVal inGRFile As cGraphicFileWriter) As FunctionResponse
            ' Same order as Draw2D: transforms to the table, the table's output, the coordinate
            ' cache, then the views fitted and written.
            With Me.myTable
                .TransGlobal = Me.TransformsGlobal
                .TransLocal = Me.TransformsLocal
                .WriteToGraphicFile(inGRFile)
                Me.myColX = .ColXCords
                Me.myRowY = .RowYCords
            End With

            Dim n As Integer = Me.myViews.Count
            For i As Integer = 0 To n - 1
                Dim aView As cGrView2DCell = CType(Me.myViews(i), cGrView2DCell)
                With aView
                    Dim aR As cRectangle2D = Me.GetRectFromTableCells(.RowStart, .RowEnd, .ColStart, .ColEnd)

                    aR.AdjustByMargins(.Margins)
                    Me.myViews(i).ScaleToFitRectangle(aR, True)
                    Me.myViews(i).WriteToGraphicFile(inGRFile)
                End With
            Next
        End Function
        ''' <summary>
        ''' AllCapital and UseAllCapText share one flag; changing it leaves existing cells alone and
        ''' only affects formats set afterwards.
        ''' </summary>
        Public Property AllCapital() As Boolean
            Get
                Return Me.myAllCap
            End Get
            Set(ByVal value As Boolean)
                Me.myAllCap = value
            End Set
        End Property
        Public Property UseAllCapText As Boolean
            Get
                Return Me.myAllCap
            End Get
            Set(value As Boolean)
                Me.myAllCap = value
            End Set
        End Property

        Public Property TextTable As cTextTable
            Get
                ' The table's caption is refreshed from the entity's on every read, while the
                ' setter copies the caption the other way.
                With Me.myTable
                    .Caption = Me.Caption
                    Return myTable
                End With

            End Get
            Set(ByVal value As cTextTable)
                myTable = value
                Me.Caption = Me.myTable.Caption
            End Set
        End Property

        Public Overrides Property ProjectedBounds() As sBounds2D
            Get
                ' The bounds are recomputed from the table on every read and stored in the base as
                ' well.
                Dim aBnds As sBounds2D = New sBounds2D(0)
                Me.myTable.UpdateBounds(aBnds)
                MyBase.ProjectedBounds = aBnds
                Return aBnds
            End Get
            Set(ByVal value As sBounds2D)
                'This routine sets the Projected View Bounds
                MyBase.ProjectedBounds = value
            End Set
        End Property

        Public Property HeaderLines() As Integer
            Get
                Return Me.myTable.NumbHeaderRows
            End Get
            Set(ByVal Value As Integer)
                Me.myTable.NumbHeaderRows = Value
            End Set
        End Property

        ''' <summary>
        ''' The text of the cell at (inRow, inCol). The string overload reads and writes by cell IDName.
        ''' </summary>
        Default Public Property CellText(ByVal inRow As Integer, ByVal inCol As Integer) As String
            Get
                Return Me.myTable.Cells(inRow, inCol).Text
            End Get
            Set(ByVal Value As String)
                Me.myTable.Cells(inRow, inCol).Text = Value
            End Set
        End Property
        Default Public Property CellText(ByVal inIDName As String) As String
            Get
                Return myTable(inIDName)
            End Get
            Set(ByVal Value As String)
                myTable(inIDName) = Value
            End Set
        End Property
        Public Property CellIDName(ByVal inRow As Integer, ByVal inCol As Integer) As String
            Get
                Return Me.myTable.Cells(inRow, inCol).IDName
            End Get
            Set(ByVal Value As String)
                Me.myTable.Cells(inRow, inCol).IDName = Value
            End Set
        End Property

        Public Property CellFormat(ByVal inRow As Integer, ByVal inCol As Integer) As sTextProperties
            Get
                Return Me.myTable.Cells(inRow, inCol).TextFmt
            End Get
            Set(ByVal Value As sTextProperties)
                Me.myTable.Cells(inRow, inCol).TextFmt = Value
                ' The AllCaps of the assigned format is overridden by the entity's flag.
                Me.myTable.Cells(inRow, inCol).TextFmt.AllCaps = Me.myAllCap
            End Set
        End Property
        Public Property BorderFormat() As sDrawProperties
            Get
                Return Me.myTable.BorderFmt
            End Get
            Set(ByVal Value As sDrawProperties)
                Me.myTable.BorderFmt = Value
            End Set
        End Property

        Public Overrides Property Selected As Boolean
            Get
                Return MyBase.Selected
            End Get
            Set(value As Boolean)
                MyBase.Selected = value

                ' Pending text is written whenever the selection state is set, whether the table
                ' is being selected or deselected.
                If myCurRow > 0 And myCurCol > 0 And myCurrText <> "" Then
                    myTable(myCurRow, myCurCol) = myCurrText
                End If
            End Set
        End Property
    End Class

    <cClassIDAttribute("f348728f-11a3-4daf-bc61-7ad2c7dd7568")>
    Public Class cGrEntTables : Inherits cBaseObjectCollection

        Public Sub New()
            MyBase.New()
        End Sub

        Public Function Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
            For i As Integer = 0 To Me.Count() - 1
                ' Only alive tables are drawn; the function returns the default False.
                If Me.Item(i).Alive Then Me.Item(i).Draw2D(inPaper, inViewer)
            Next

        End Function

        Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As cGrEntTable
            Get
                Return CType(MyBase.Item(Index), cGrEntTable)
            End Get
        End Property

        Public Overloads Sub Add(ByVal inObj As cGrEntTable)
            Call MyBase.Add(inObj)

            ' An unnamed table is named by the count after adding, which is its 1-based position,
            ' such as "3" for the third table.
            If inObj.IDName = "" Then
                inObj.IDName = CStr(Me.Count)
            End If
        End Sub

        Public Function AddNew(ByVal inX0 As Double, ByVal inY0 As Double, ByVal inW As Double, ByVal inH As Double, ByVal inRows As Integer, ByVal inCols As Integer) As cGrEntTable
            ' Border and both grids are on, the border code is "1111" and capitals are off.
            Dim aObj As cGrEntTable = New cGrEntTable(inX0, inY0, inW, inH, inRows, inCols, True, True, True, "1111", False)
            Me.Add(aObj)
            Return aObj
        End Function

        Public Function AddNew(ByVal inX0 As Double, ByVal inY0 As Double, ByVal inW As Double, ByVal inH As Double, ByVal inRows As Integer, ByVal inCols As Integer, ByVal inHeadLines As Integer) As cGrEntTable
            Dim aObj As cGrEntTable = New cGrEntTable(inX0, inY0, inW, inH, inRows, inCols, True, True, True, "1111", False)

            ' The header count is set before the table joins the collection.
            aObj.HeaderLines = inHeadLines
            Me.Add(aObj)

            Return aObj
        End Function

        Public Overloads Sub Remove(ByVal Index As Integer)
            ' An out-of-range index is ignored instead of raising an error.
            If Index > Me.Count() - 1 Or Index < 0 Then Exit Sub
            MyBase.RemoveAt(Index)
        End Sub
    End Class

End Namespace
