' Adds per-column editing rules to a Windows Forms data grid: columns or rows that refuse editing,
' columns whose cells are picked from a drop-down list, and numeric columns held to a range. The
' rule tables are arrays that leave slot 0 unused. The Set methods fill them, and the grid's event
' overrides and handlers read them. A mouse-down in a combo column lays one shared ComboBox over
' the cell, and closing its list writes the choice back into the remembered cell. Validation
' checks the edited text against the column's limits, cancels on failure and passes a message and
' the cell's "first|latest" Tag history to a cDataValidator.
Option Compare Text
Option Strict On
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
Imports System.Windows.Forms
Imports System.Drawing

Namespace UI
    <cClassID("73cfea1d-2c70-4d43-af5d-a9f0b7f4d6e4")> Public Class ZENLELIXGridEditor
        ''' <summary>
        ''' When True, HandleExtendLastColumn stretches the last column to fill the client width
        ''' whenever the grid resizes or its columns change.
        ''' </summary>
        Private myExtendLastCol As Boolean = False
        ''' <summary>
        ''' Re-entry guard for HandleExtendLastColumn, whose own width change raises
        ''' OnColumnWidthChanged again.
        ''' </summary>
        Private myInternal As Boolean = False
        ''' <summary>
        ''' Column indexes locked against editing, read from slot 1 upward in OnCellBeginEdit; slot
        ''' 0 is never checked.
        ''' </summary>
        Private myNonEditableCols() As Integer
        Private myNonEditableRows() As Integer
        ''' <summary>
        ''' Combo and limit tables both keep slot 0 unused, and the Set methods keep at most one
        ''' entry per column.
        ''' </summary>
        Private myColCombo() As sComboList
        Private myColLimits() As sLimitList
        Private myHitTest As HitTestInfo
        Private myMergedCellRanges As sCellRanges
        Private myStyle As ZENLELIXGridEditorStyles = ZENLELIXGridEditorStyles.Normal
        ''' <summary>
        ''' Created on the first click in a combo column and reused for every later one.
        ''' </summary>
        Private WithEvents myCombo As ComboBox
        ''' <summary>
        ''' The cell the combo was last laid over; DropDownClosed writes the chosen text into it.
        ''' </summary>
        Private myOldCell As DataGridViewCell
        Private myDataValidator As cDataValidator
        Private myOldCellVal As Object
        Public Sub New()
            InitializeComponent()
            ' Starting with only the unused slot 0 lets the 1-based loops find nothing until a Set
            ' method runs, and GetUpperBound never meets Nothing.
            ReDim myColCombo(0)
            ReDim myColLimits(0)
        End Sub
        ''' <summary>
        ''' Numerical and Normal build the same two-column layout. For example, a grid 224 wide gets
        ''' two columns of (224 - 24) / 2 = 100.
        ''' </summary>
        Public Sub InitializeStyle(ByVal inStyle As ZENLELIXGridEditorStyles)
            Select Case inStyle
                Case ZENLELIXGridEditorStyles.Numerical, ZENLELIXGridEditorStyles.Normal
                    Me.ColumnCount = 2
                    Me.RowHeadersWidth = 20
                    Me.ColumnHeadersVisible = False
                    Me.Columns(0).Name = "Col1"
                    Me.Columns(1).Name = "Col2"
                    Me.Columns(0).Width = CInt(((Me.Width - 24) / 2))
                    Me.Columns(1).Width = CInt(((Me.Width - 24) / 2))
                    Me.ExtendLastColumn = True
                    Me.AllowUserToAddRows = False
                    Me.AllowUserToDeleteRows = False
                    Me.AllowUserToOrderColumns = False
                    ' Upper bound 1 leaves slot 0 unused, and slot 1 holds column 0, the only
                    ' locked column.
                    ReDim myNonEditableCols(1)
                    myNonEditableCols(1) = 0 'make the first column disabled
                ' These styles leave the grid unchanged.
                Case ZENLELIXGridEditorStyles.ReadOnly
                Case ZENLELIXGridEditorStyles.NoRows
                Case ZENLELIXGridEditorStyles.NoColumnsOrRows
            End Select
        End Sub
        ''' <summary>
        ''' Each name is the grid's Name plus the column count at that moment. In a grid named "G"
        ''' that already has 2 columns, adding "A" creates column "G2" with header text "A".
        ''' </summary>
        Public Sub AddColumns(ByVal ParamArray inList() As String)
            For vIndex As Integer = 0 To inList.Count - 1
                ' Names are the grid's Name plus the new column's position, so a second call
                ' names its columns apart from the first.
                Me.Columns.Add(Me.Name & Me.ColumnCount.ToString, inList(vIndex))
            Next
        End Sub
        ''' <summary>
        ''' Gives every column the same width; a call with one Integer argument resolves to this
        ''' overload.
        ''' </summary>
        Public Sub SetColumnWidths(ByVal inWidth As Integer)
            For vIndex As Integer = 0 To Me.ColumnCount - 1
                If vIndex >= Me.ColumnCount Then Exit For
                Me.Columns(vIndex).Width = inWidth
            Next
        End Sub
        ''' <summary>
        ''' Widths apply to columns in order, and widths beyond the last column are ignored.
        ''' </summary>
        Public Sub SetColumnWidths(ByVal ParamArray inWidths() As Integer)
            For vIndex As Integer = 0 To inWidths.Count - 1
                If vIndex >= Me.ColumnCount Then Exit For
                Me.Columns(vIndex).Width = inWidths(vIndex)
            Next
        End Sub
        ''' <summary>
        ''' Copies inColIds into the locked-column table from index 1 on, so index 0 of the input is
        ''' skipped. For example, {0, 2, 3} locks columns 2 and 3 against editing in
        ''' OnCellBeginEdit.
        ''' </summary>
        Public Sub SetEditableColumns(ByVal inColIds() As Integer)
            Dim vMaxIndex As Integer = inColIds.GetUpperBound(0)
            ReDim myNonEditableCols(vMaxIndex)
            For vIndex As Integer = 1 To vMaxIndex
                myNonEditableCols(vIndex) = inColIds(vIndex)
            Next
        End Sub
        ''' <summary>
        ''' Both resets drop back to the single unused slot, removing every column's rule.
        ''' </summary>
        Public Sub RestColComboList()
            ReDim myColCombo(0)
        End Sub
        Public Sub RestColDataLimits()
            ReDim myColLimits(0)
        End Sub

        ''' <summary>
        ''' Replaces the list of an existing entry for the column, or appends a new slot. A first
        ''' call for column 3 grows the table from bound 0 to bound 1.
        ''' </summary>
        Public Sub SetColComboList(ByVal inColID As Integer, ByVal inList() As String)
            Dim vMax As Integer = myColCombo.GetUpperBound(0)
            Dim vFound As Boolean = False

            For vS As Integer = 1 To vMax
                If myColCombo(vS).ColID = inColID Then
                    myColCombo(vS).List = inList
                    vFound = True
                End If
            Next

            If vFound = False Then
                vMax += 1
                ReDim Preserve myColCombo(vMax)
                myColCombo(vMax).ColID = inColID
                myColCombo(vMax).List = inList
            End If
        End Sub
        ''' <summary>
        ''' Same update-or-append scheme as SetColComboList; CellValidating applies these bounds
        ''' through the numeric Val path.
        ''' </summary>
        Public Sub SetColDataLimits(ByVal inColID As Integer, ByVal inMinVal As Double, ByVal inMaxVal As Double)
            Dim vMax As Integer = myColLimits.GetUpperBound(0)
            Dim vFound As Boolean = False

            For vS As Integer = 1 To vMax
                If myColLimits(vS).ColID = inColID Then
                    myColLimits(vS).MinVal = inMinVal
                    myColLimits(vS).MaxVal = inMaxVal
                    vFound = True
                End If
            Next

            If vFound = False Then
                vMax += 1
                ReDim Preserve myColLimits(vMax)
                myColLimits(vMax).ColID = inColID
                myColLimits(vMax).MinVal = inMinVal
                myColLimits(vMax).MaxVal = inMaxVal
            End If
        End Sub

        ''' <summary>
        ''' Setting this does not resize anything by itself; the stretch happens on the next resize,
        ''' column add or width change.
        ''' </summary>
        Public Property ExtendLastColumn() As Boolean
            Get
                Return myExtendLastCol
            End Get
            Set(ByVal inValue As Boolean)
                myExtendLastCol = inValue
            End Set
        End Property
        Public Sub ClearMergeRanges()
        End Sub

        Public Sub AddToMergeRanges(ByVal inRow1 As Integer, ByVal inCol1 As Integer, ByVal inRow2 As Integer, ByVal inCol2 As Integer)
        End Sub

        Private Structure sCellRange
            Sub New(ByVal inRow1 As Integer, ByVal inCol1 As Integer, ByVal inRow2 As Integer, ByVal inCol2 As Integer)
                Col1 = inCol1
                Col2 = inCol2
                Row1 = inRow1
                Row2 = inRow2
            End Sub
            Public Col1 As Integer
            Public Col2 As Integer
            Public Row1 As Integer
            Public Row2 As Integer
        End Structure
        Private Structure sCellRanges
            Public Items() As sCellRange
        End Structure
        Public Property ComboList() As String
            Get
                Return ""
            End Get
            Set(ByVal value As String)
            End Set
        End Property
        ''' <summary>
        ''' Default property taking row first, then column, the reverse of the base Item(column,
        ''' row). An index out of range reads as "".
        ''' </summary>
        Default Public Property ItemVal(ByVal inRow As Integer, ByVal inCol As Integer) As Object
            Get
                Dim vColName As String
                Try
                    vColName = Me.Columns(inCol).Name
                    Return Item(vColName, inRow).Value
                Catch ex As Exception
                    Return ""
                End Try
            End Get
            Set(ByVal value As Object)
                ' A bad row or column makes the write a silent no-op.
                Try
                    Dim vColName As String = Me.Columns(inCol).Name
                    Item(vColName, inRow).Value = value
                Catch ex As Exception
                End Try
            End Set
        End Property
        Public Property Row() As Integer
            Get
                ' With no current row, CurrentRow.Index throws and 0 is returned, so 0 can mean
                ' either the first row or no row.
                Try
                    Return CurrentRow.Index
                Catch ex As Exception
                    Return 0
                End Try
            End Get
            Set(ByVal value As Integer)
            End Set
        End Property
        Public Property Col() As Integer
            Get
            End Get
            Set(ByVal value As Integer)
            End Set
        End Property

        Public Function DeleteSelection() As Boolean
            Return False
        End Function
        Public Function SaveGrid(ByVal inFile As String, ByVal inSep As String) As Boolean
        End Function

        ''' <summary>
        ''' Resizing, adding a column and changing a column's width all re-run the last-column
        ''' stretch.
        ''' </summary>
        Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
            MyBase.OnResize(e)
            HandleExtendLastColumn()

        End Sub
        Protected Overrides Sub OnColumnAdded(ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs)
            MyBase.OnColumnAdded(e)
            HandleExtendLastColumn()
        End Sub
        Protected Overrides Sub OnColumnWidthChanged(ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs)
            MyBase.OnColumnWidthChanged(e)
            HandleExtendLastColumn()
        End Sub
        ''' <summary>
        ''' Records the value at edit start, then cancels the edit for locked columns or rows before
        ''' the base call, so the CellBeginEdit event is not raised for them.
        ''' </summary>
        Protected Overrides Sub OnCellBeginEdit(ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
            myOldCellVal = Item(e.ColumnIndex, e.RowIndex).Value
            ' The Tag is seeded as "old|old" only when empty, so a cell's history survives later
            ' edits.
            If Item(e.ColumnIndex, e.RowIndex).Tag Is Nothing Then Item(e.ColumnIndex, e.RowIndex).Tag = CStr(myOldCellVal) & "|" & CStr(myOldCellVal)

            Dim vIndex As Integer
            If Not myNonEditableCols Is Nothing Then
                For vIndex = 1 To myNonEditableCols.GetUpperBound(0)
                    If myNonEditableCols(vIndex) = e.ColumnIndex Then
                        e.Cancel = True
                        Exit Sub
                    End If
                Next
            End If
            If Not myNonEditableRows Is Nothing Then
                For vIndex = 1 To myNonEditableRows.GetUpperBound(0)
                    If myNonEditableRows(vIndex) = e.RowIndex Then
                        e.Cancel = True
                        Exit Sub
                    End If
                Next
            End If
            MyBase.OnCellBeginEdit(e)
        End Sub
        ''' <summary>
        ''' The last column gets the client width minus 2, the visible row-header width and every
        ''' other column's width, with a floor of 10. For example, a client width of 300, row
        ''' headers of 20 and one other column of 100 leave 300 - 122 = 178.
        ''' </summary>
        Private Sub HandleExtendLastColumn()
            If Me.myExtendLastCol = True And Me.myInternal = False And Me.ColumnCount > 0 Then
                ' Setting the last column's width below raises OnColumnWidthChanged, which calls
                ' back here; the flag makes that nested call do nothing.
                Me.myInternal = True
                Dim vSize As Integer
                Dim vCliSize As Size
                Dim vWidth As Integer
                Dim vIndex As Integer

                vSize = 2
                If RowHeadersVisible Then vSize += RowHeadersWidth

                For vIndex = 0 To ColumnCount - 2
                    vSize += Columns(vIndex).Width
                Next

                vCliSize = Me.ClientSize
                vWidth = vCliSize.Width - vSize
                If vWidth > 10 Then
                    Columns(Me.ColumnCount - 1).Width = vWidth
                Else
                    Columns(Me.ColumnCount - 1).Width = 10
                End If
                myInternal = False
            End If
        End Sub

        ''' <summary>
        ''' Returning without the base call means CellPainting handlers attached to this grid are
        ''' not invoked.
        ''' </summary>
        Protected Overrides Sub OnCellPainting(ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs)
            Return
        End Sub
        ''' <summary>
        ''' Runs for each limit entry matching the column; any exception is swallowed and leaves the
        ''' edit accepted.
        ''' </summary>
        Private Sub ZENLELIXGridEditor_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles Me.CellValidating
            Dim vCol As Integer = e.ColumnIndex
            Dim vRow As Integer = e.RowIndex
            Try
                Dim vMax As Integer = myColLimits.GetUpperBound(0)
                Dim vFound As Boolean = False
                For vS As Integer = 1 To vMax
                    If myColLimits(vS).ColID = vCol Then
                        Dim vCell As DataGridViewCell = Item(vCol, vRow)
                        Dim vErrMsg As String = ""
                        ' GenNumber falls to the Case Else branch of GetValidationMessage, which
                        ' reads the text with Val.
                        If ValidateCell(vCell, eDataTypes.GenNumber, myColLimits(vS).MinVal, myColLimits(vS).MaxVal, vErrMsg) = False Then
                            ' Cancelling validation keeps the user in the cell until the value
                            ' passes.
                            e.Cancel = True

                        End If
                        vFound = True
                    End If
                Next
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Clicking a column that has a combo list shows the drop-down over the clicked cell. On a
        ''' header row the index is -1, Item throws and the catch shows nothing.
        ''' </summary>
        Private Sub ZENLELIXGridEditor_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
            Dim vRow As Integer
            Dim vCol As Integer
            Dim vMax As Integer
            Dim vFound As Boolean
            Try
                myHitTest = Me.HitTest(e.X, e.Y)

                If Not myHitTest Is Nothing Then
                    vRow = myHitTest.RowIndex
                    vCol = myHitTest.ColumnIndex

                    vMax = myColCombo.GetUpperBound(0)
                    vFound = False

                    For vS As Integer = 1 To vMax
                        If myColCombo(vS).ColID = vCol Then
                            If myCombo Is Nothing Then
                                myCombo = New ComboBox()

                                ' DropDownList allows only listed items to be chosen, not typed
                                ' text.
                                myCombo.DropDownStyle = ComboBoxStyle.DropDownList
                                Me.Controls.Add(myCombo)
                            Else
                                ' Clearing the items resets the selection, so a cell whose value
                                ' matches no item shows nothing selected.
                                myCombo.Items.Clear()
                            End If
                            Dim vCell As DataGridViewCell = Item(vCol, vRow)
                            myCombo.Items.AddRange(myColCombo(vS).List)
                            ' A Nothing value becomes "" so ToString below cannot fail.
                            If vCell.Value Is Nothing Then vCell.Value = ""
                            Dim vCellValue As String = vCell.Value.ToString
                            For vIndex As Integer = 0 To myCombo.Items.Count - 1
                                If myCombo.Items(vIndex).ToString = vCellValue Then
                                    myCombo.SelectedIndex = vIndex
                                    Exit For
                                End If
                            Next

                            ' With cutOverflow False the rectangle spans the whole cell even when
                            ' it is partly scrolled out of view.
                            Dim vRect As Rectangle = Me.GetCellDisplayRectangle(vCol, vRow, False)
                            myCombo.Location = New Point(vRect.X, vRect.Y)
                            myCombo.Size = New Size(vRect.Width, vRect.Height)

                            myCombo.BringToFront()
                            myOldCell = vCell
                            myCombo.Show()

                            vFound = True

                        End If
                    Next
                End If

            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' When nothing is selected, SelectedIndex is -1, the item lookup throws and the cell keeps
        ''' its value.
        ''' </summary>
        Private Sub myCombo_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles myCombo.DropDownClosed
            Try
                myCombo.Hide()
                Dim vStr As String = myCombo.Items.Item(myCombo.SelectedIndex).ToString
                myOldCell.Value = vStr
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Losing focus hides the combo without writing a value, so the cell is changed only by
        ''' closing the list.
        ''' </summary>
        Private Sub myCombo_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles myCombo.LostFocus
            myCombo.Hide()
        End Sub
        Private Structure sComboList
            Public ColID As Integer
            Public List() As String
        End Structure
        Private Structure sLimitList
            Public ColID As Integer
            Public MaxVal As Double
            Public MinVal As Double
        End Structure

        ''' <summary>
        ''' Checks EditedFormattedValue, the text being typed and not yet committed, and returns
        ''' True only when no message results.
        ''' </summary>
        Private Function ValidateCell(ByRef inCell As DataGridViewCell, ByVal inDataType As eDataTypes, ByVal inMinVal As Double, ByVal inMaxVal As Double, ByRef outErrMsg As String) As Boolean
            Dim vMsg As String

            vMsg = GetValidationMessage(inCell.EditedFormattedValue.ToString, inDataType, inMinVal, inMaxVal)
            ActivateValidattionDialog(inCell, vMsg)
            Return vMsg = ""
        End Function
        ''' <summary>
        ''' Produces "" for acceptable text, otherwise a message; a failure only for empty text
        ''' comes before the type checks.
        ''' </summary>
        Private Shared Function GetValidationMessage(ByVal inVal As String, ByVal inDataType As eDataTypes, ByVal inMinVal As Double, ByVal inMaxVal As Double) As String
            Dim vMsg As String = ""
            Dim vVal As String = inVal
            Dim vValN As Double
            Dim vValS As Double


            If vVal.Length = 0 Then
                vMsg = "Some value must be sepecified."
                Return vMsg
            End If

            Select Case inDataType
                Case eDataTypes.GenString
                Case eDataTypes.IntNumber
                    Try
                        ' Integer.Parse rejects "12.5", giving the integer message; "7" with
                        ' limits 1 to 5 parses but gets the range message.
                        vValN = Integer.Parse(vVal)
                        If vValN < inMinVal Or vValN > inMaxVal Then
                            vMsg = "Value should be between '" & inMinVal.ToString & "' and '" & inMaxVal.ToString & "'"
                        End If

                    Catch ex As Exception
                        vMsg = "An integer value is required."
                    End Try
                Case eDataTypes.CheckBoxTF
                    ' Option Compare Text makes these comparisons case-insensitive, so "true" and
                    ' "YES" are accepted.
                    If vVal <> "True" And vVal <> "False" Then vMsg = "Value should be either 'True' or 'False'"
                Case eDataTypes.CheckBoxYN
                    If (vVal <> "Yes") And (vVal <> "No") Then vMsg = "Value should be either 'Yes' or 'No'"

                Case Else
                    Try
                        ' Val reads only the leading number, so "12abc" is 12 and "abc" is 0,
                        ' which is then range-checked.
                        vValS = Val(vVal)
                        If vValS < inMinVal Or vValS > inMaxVal Then
                            vMsg = "Value should be between '" & inMinVal.ToString & "' and '" & inMaxVal.ToString & "'"
                        End If

                    Catch ex As Exception
                        vMsg = "A numerical value is required."
                    End Try

            End Select
            Return vMsg
        End Function

        ''' <summary>
        ''' The Tag holds "first|latest" text. A passing value keeps the first part and replaces the
        ''' latest; a tag that does not split into exactly two parts is reset to the current text
        ''' twice. Text containing "|" therefore breaks the pairing.
        ''' </summary>
        Private Function ActivateValidattionDialog(ByVal inTb As DataGridViewCell, ByVal inMsg As String) As Boolean
            Dim vOldVal As String = inTb.EditedFormattedValue.ToString
            If inMsg = "" Then
                If inTb.Tag Is Nothing Then
                    inTb.Tag = vOldVal & "|" & vOldVal
                Else
                    Dim vTag As String = inTb.Tag.ToString
                    If vTag <> "" Then
                        Dim vStr() As String = vTag.Split("|".ToCharArray)
                        If vStr.GetUpperBound(0) = 1 Then
                            inTb.Tag = vStr(0) & "|" & vOldVal
                        Else
                            inTb.Tag = vOldVal & "|" & vOldVal
                        End If
                    End If
                End If
            Else
                ' On failure the tag is seeded if needed, and the validator is created once and
                ' reused for later failures.
                If inTb.Tag Is Nothing Then inTb.Tag = vOldVal & "|" & vOldVal
                If myDataValidator Is Nothing Then myDataValidator = New cDataValidator
                Try
                    Dim vOValue As Object = Nothing
                    Dim vNValue As Object = Nothing

                    Dim vTag As String = inTb.Tag.ToString
                    If vTag <> "" Then
                        Dim vStr() As String = vTag.Split("|".ToCharArray)
                        ' From two parts, the second goes to the third InitializeDisplay argument
                        ' and the first to the fourth; a single part fills only the third.
                        If vStr.GetUpperBound(0) = 1 Then
                            vNValue = vStr(0)
                            vOValue = vStr(1)
                        ElseIf vStr.GetUpperBound(0) = 0 Then
                            vOValue = vStr(0)
                        End If
                    End If

                    ' An exception here returns False; otherwise the function ends with the
                    ' default False, which ValidateCell does not use.
                    myDataValidator.InitializeDisplay(inTb, inMsg, vOValue, vNValue, Nothing)
                Catch ex As Exception
                    Return False
                End Try
            End If


        End Function
    End Class
End Namespace
