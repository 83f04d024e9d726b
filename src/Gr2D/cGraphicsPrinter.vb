Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.LorvoLix.Gr2D
Imports System.Drawing.Printing


Namespace Gr2D

<cClassID("cb3a9840-24c4-4012-8e5c-1e33191627ef")> _
Partial Public Class cGraphicsPrinter
    Inherits cGraphicViewerGDI


#Region "private variables"


    Private myReport As cReportOld
    Private myPageSettings As PageSettings
    Private myBorder As cRectangle2D
    Private WithEvents myDoc As PrintDocument
    Private myHeader As cTextBox
    Private myFooter As cTextBox
    
    ''' <summary>
    ''' Counts pages already printed, starting from 1. Zero means no page has started.
    ''' </summary>
    Private myCurrPageID As Integer = 0

#End Region

    Public Sub New()

        myDoc = New PrintDocument
    End Sub
    
    Public Sub New(ByVal inPrtDoc As PrintDocument)

        myDoc = inPrtDoc
    End Sub

#Region "Properties"

    Public Property PrintDoc() As PrintDocument
        Get
            PrintDoc = myDoc
        End Get
        Set(ByVal value As PrintDocument)
            ' Because myDoc is WithEvents, assigning it moves the PrintPage handler to the new
            ' document.
            myDoc = value
        End Set
    End Property

        Public Property Report() As cReportOld
            Get
                Return Me.myReport
            End Get
            Set(ByVal value As cReportOld)
                myReport = value
            End Set
        End Property

    Public Property Header() As cTextBox
        Get
            Return myHeader
        End Get
        Set(ByVal value As cTextBox)
            myHeader = value
        End Set
    End Property
    Public Property Footer() As cTextBox
        Get
            Return myFooter
        End Get
        Set(ByVal value As cTextBox)
            myFooter = value
        End Set
    End Property


#End Region

    Public Function Print() As FunctionResponse

        ' Each job restarts at page one, even if an earlier job stopped partway.
        myCurrPageID = 0
        ' PrintPage is raised once per page until HasMorePages is False.
        myDoc.Print()
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' The page's margin area stands in for the picture box of the viewer: the transforms fit the
    ''' model's projected bounds into it, and the drawing is moved to the margin corner. The border
    ''' is the rectangle of those bounds.
    ''' </summary>
    Private Sub SetPrinterPaper(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        If PicBox Is Nothing Then PicBox = New PictureBox
        PicBox.Size = e.MarginBounds.Size
        If ViewSettings IsNot Nothing Then myModel.GenerateProjectedView(ViewSettings)
        ViewBounds = myModel.ProjectedBounds
        myBorder = New cRectangle2D(ViewBounds.MinX, ViewBounds.MinY, ViewBounds.Width, ViewBounds.Height)
        e.Graphics.TranslateTransform(e.MarginBounds.Left, e.MarginBounds.Top)
    End Sub

    Private Sub myDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles myDoc.PrintPage
        Dim destGraphics As Graphics = e.Graphics
        Dim aFont As New Font("Arial", 40)
        Dim MyBrush As Brush = Brushes.Black
        Dim myPen As New Pen(Color.Red)

        myPageSettings = e.PageSettings

        ' check if printing report?
        If Me.myReport Is Nothing = False Then
            'Yes, print a page
            myCurrPageID += 1

            'if at end of report, then set false 
            If myCurrPageID > myReport.Pages.Count Then
                myCurrPageID = 0 'reset in case we print again
                ' An empty report ends here on the first call, and nothing is drawn.
                e.HasMorePages = False
                Exit Sub
            End If

            'set pageNo
            myReport.Pages.Item(myCurrPageID - 1).HeaderText("PageNo") = myCurrPageID.ToString & " of " & myReport.Pages.Count.ToString

            'set active model
            myModel = Me.myReport.Pages.Item(myCurrPageID - 1)

            'Set transforms and draw digram 
            SetPrinterPaper(e)
            SetPaperTransforms()
            myModel.Draw2D(destGraphics, Me)

            ' With 3 pages, page 3 gives 3 < 3 = False, which ends the job and resets the counter.
            e.HasMorePages = myCurrPageID < myReport.Pages.Count
            If Not e.HasMorePages Then
                myCurrPageID = 0 'reset in case we print again
            End If
            ' Report pages get no border, header or footer.
            Exit Sub

        End If


        'Is there a model?
        If myModel Is Nothing = True Then
            ' HasMorePages is left False here, so the job ends.
            Exit Sub
        End If

        'we are printing a drawing
        SetPrinterPaper(e)
        SetPaperTransforms()
        ' The border is drawn first so the model draws over it.
        myBorder.Draw2D(destGraphics, Me)
        myModel.Draw2D(destGraphics, Me)

        ' Only a header that is Alive is drawn, and the same applies to the footer.
        If myHeader IsNot Nothing AndAlso myHeader.Alive = True Then
            myHeader.Draw2D(destGraphics, Me)
        End If

        If myFooter IsNot Nothing AndAlso myFooter.Alive Then
            myFooter.Draw2D(destGraphics, Me)
        End If

    End Sub

End Class
End Namespace
