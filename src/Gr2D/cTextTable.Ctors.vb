Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D
Partial Public Class cTextTable
    ''' <summary>
    ''' With DoInitialize the table is alive, has no rows or columns, a zero border at the origin,
    ''' identity transforms and black 1 unit border and grid lines.
    ''' </summary>
    Public Sub New(ByVal DoInitialize As Boolean)
        If DoInitialize Then
            IDName = "" : Caption = "" : BorderCode = "" : MembTag = ""
            Border = New cRectangle2D(0, 0, 0, 0)
            ReDim Rows(0) : ReDim Cols(0) : ReDim Cells(0, 0)
            Rows(0) = New cTableRow : Cols(0) = New cTableCol
            BorderFmt = New sDrawProperties(Color.Black, 1)
            VGridFmt = New sDrawProperties(Color.Black, 1)
            HGridFmt = New sDrawProperties(Color.Black, 1)
            TransGlobal = New sTransforms2D(0)
            TransLocal = New sTransforms2D(0)
            CellViews = New sCellViews2D(0)
            Alive = True
        End If
    End Sub

    ''' <summary>
    ''' A table of inNRows by inNCols equal rows and columns filling the rectangle (inX1, inY1,
    ''' inW, inH). inBorder, inVGrid and inHGrid say whether the border, the vertical and the
    ''' horizontal grid lines are drawn; inBorderCode is kept as BorderCode.
    ''' </summary>
    Public Sub New(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inW As Double, ByVal inH As Double, _
                   ByVal inNRows As Integer, ByVal inNCols As Integer, _
                   ByVal inBorder As Boolean, ByVal inVGrid As Boolean, ByVal inHGrid As Boolean, ByVal inBorderCode As String)
        Me.New(True)
        Border = New cRectangle2D(inX1, inY1, inW, inH)
        ReDim Rows(inNRows) : ReDim Cols(inNCols) : ReDim Cells(inNRows, inNCols)
        For LR As Integer = 0 To inNRows
            Rows(LR) = New cTableRow(1.0)
            Rows(LR).RowID = LR
        Next
        For LC As Integer = 0 To inNCols
            Cols(LC) = New cTableCol(1.0)
            Cols(LC).ColID = LC
        Next
        For LR As Integer = 0 To inNRows
            For LC As Integer = 0 To inNCols
                Cells(LR, LC) = New sCellItem(True)
                Cells(LR, LC).RowID = LR : Cells(LR, LC).ColID = LC
            Next
        Next
        BorderFmt.Outlined = inBorder
        VGridFmt.Outlined = inVGrid
        HGridFmt.Outlined = inHGrid
        BorderCode = inBorderCode
    End Sub
End Class
End Namespace
