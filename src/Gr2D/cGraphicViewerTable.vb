' Shows a text table in a PictureBox through a graphic viewer, one page of rows and columns at a
' time. SetTable measures the table, picks a scale and how many rows and columns fit, and frames
' the model bounds on the table's top edge. The two scroll bars then move the first shown row or
' column and redraw. SetTable must run before the scroll events, because they use the table it
' creates.
Option Compare Text

Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.ZENLELIXCommon

Namespace Gr2D
<cClassID("ce32c8f4-ca67-4154-8219-5a96bf5f0acd")> _
Public Class cGraphicViewerTable

    Private WithEvents myVSB As VScrollBar
    Private WithEvents myHSB As HScrollBar
    Private myPic As PictureBox
    Private myViewer As cGraphicViewerGDI

    Private myTable As cGrEntTable

    Private myRowTop As Integer
    Private myNRows As Integer

    Private myColLeft As Integer
    Private myNCols As Integer

    Public Sub New(inPic As PictureBox, inVsb As VScrollBar, inHsb As HScrollBar)
        myVSB = inVsb
        myHSB = inHsb
        myPic = inPic
        ' The viewer draws into the given PictureBox, with the grid hidden and moving switched
        ' off.
        myViewer = New cGraphicViewerGDI(inPic)
        With myViewer
            .ViewSettings = New cViewSettings("Table")
            .ShowGrid = False
            .AllowMove = False
        End With
    End Sub

    Public Sub SetTable(inTab As cTextTable, inScaleWidth As Boolean)
        Dim aColW As Double
        myTable = New cGrEntTable(inTab)
        Dim aPicH, aRowsH As Double
        Dim aTotH As Double = 0.0
        Dim aDpi As Integer
        Dim aScale, aPicW, aTotW, aX1, aX2, aY1, aY2 As Double
        Dim i As Integer
        '
        For i = 1 To inTab.NRows
            aTotH += inTab.Rows(i).Height
        Next i
        ' The border is sized to the sums of the row heights and column widths, in the same units
        ' as those heights and widths.
        inTab.Border.Height = aTotH
        aTotW = 0.0
        For i = 1 To inTab.NCols
            aTotW += inTab.Cols(i).Width
        Next i
        inTab.Border.Width = aTotW
        '
        aDpi = 96
        aPicH = myPic.Height / aDpi
        aPicW = myPic.Width / aDpi
        aScale = 1.0
        ' Only narrow tables are enlarged, up to twice their size. Example: a 960-pixel-wide
        ' picture is 10 inches, and a 4-inch table would give 2.5, which is capped at 2.
        If aPicW > aTotW Then aScale = Math.Min(2.0, aPicW / aTotW)
        '
        aRowsH = 0.0
        For i = 1 To inTab.NumbHeaderRows
            aRowsH += inTab.Rows(i).Height
        Next i
        myNRows = 0
        myRowTop = 1
        ' The total starts with the header heights. The body row that first passes the scaled
        ' picture height is still counted, so the last shown row may be cut off.
        For i = inTab.NumbHeaderRows + 1 To inTab.NRows
            aRowsH += inTab.Rows(i).Height
            myNRows += 1
            If aRowsH > aPicH / aScale Then Exit For
        Next i
        ' If only one body row fits, all body rows are shown.
        If myNRows = 1 Then myNRows = inTab.NRows - inTab.NumbHeaderRows
        '
        myNCols = 0
        myColLeft = 1
        For i = 1 To inTab.NCols
            aColW += inTab.Cols(i).Width
            myNCols += 1
            ' Unlike the row loop, the column that overflows is not counted, and widths are not
            ' divided by the scale.
            If aColW > aPicW Then
                myNCols -= 1
                Exit For
            End If
        Next i
        If myNCols = 1 Then myNCols = inTab.NCols
        '
        myTable.SetPartialView(myRowTop, myNRows, myColLeft, myNCols)
        aX1 = 0.0
        ' The model Y axis runs upward, so this window shows the top of the table against the top
        ' of the picture.
        aY1 = inTab.Border.Height - aPicH / aScale
        aX2 = aPicW / aScale
        aY2 = inTab.Border.Height
        ' Text size grows with the same scale as the table.
        xApp.App.CurrentTextSizeInInch = 0.12 * aScale
        myViewer.GraphicModel = New cGraphicModel()
        myViewer.GraphicModel.UseFixedBounds = True
        myViewer.GraphicModel.ProjectedBounds = New sBounds2D(aX1, aY1, aX2, aY2)
        myViewer.GraphicModel.GrObjects.Add(myTable, "")
        myViewer.ResetView(True)
        myViewer.RefreshDisplay()
        '
        myVSB.Minimum = 1
        myVSB.Maximum = inTab.NRows + 2
        myHSB.Minimum = 1
        myHSB.Maximum = inTab.NCols
    End Sub

    Private Sub myVSB_ValueChanged(sender As Object, e As EventArgs) Handles myVSB.ValueChanged
        myRowTop = myVSB.Value
        myTable.SetPartialView(myRowTop, myNRows, myColLeft, myNCols)
        myViewer.RefreshDisplay()
    End Sub

    Private Sub myHSB_ValueChanged(sender As Object, e As EventArgs) Handles myHSB.ValueChanged
        myColLeft = myHSB.Value
        myTable.SetPartialView(myRowTop, myNRows, myColLeft, myNCols)
        myViewer.RefreshDisplay()
    End Sub

    Public Sub RefreshDisplay()
        myViewer.RefreshDisplay()
    End Sub

    Private Sub UpdateBounds()
    End Sub

End Class
End Namespace
