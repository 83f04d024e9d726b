Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.ZENLELIXCommon
Imports System.Drawing.Printing


Namespace Gr2D
''' <summary>
''' Prints the current model onto a printer page, scaled to fit and centred. A PrintDocument is
''' supplied through the constructor or the property, and Print starts the job. For each page the
''' PrintPage handler stores the page settings, computes the page scale and offsets into the
''' inherited window state, and then has the model draw itself through this viewer. The transforms
''' depend on the stored page settings and the model bounds, so they are rebuilt for every page
''' before drawing.
''' </summary>
<cClassID("4ef88cd9-88bf-4d08-9875-04ea4d4586c0")> _
Public Class cGrPrinterDrawing
    Inherits cGraphicViewerGDI
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Because the field is declared WithEvents, assigning it here also connects the PrintPage
    ''' handler.
    ''' </summary>
    Public Sub New(inPrtDoc As System.Drawing.Printing.PrintDocument)
        myDoc = inPrtDoc
    End Sub


#Region "   CODE SECTION 001: Private Declarations"
    '*******************************************
    '**                CODE START             **
    '*******************************************
    Private myPageSettings As PageSettings
    '

    Public Function SetPaperTransforms() As FunctionResponse
        ' PaperSize is measured in hundredths of an inch and is swapped in landscape, so a
        ' landscape 850 x 1100 sheet gives a width of 1100 and a height of 850.
        Dim aPageHeight As Double
        Dim aPageWidth As Double
        '
        If myPageSettings.Landscape Then
            aPageHeight = myPageSettings.PaperSize.Width
            aPageWidth = myPageSettings.PaperSize.Height
        Else
            aPageWidth = (myPageSettings.PaperSize.Width)
            aPageHeight = myPageSettings.PaperSize.Height
        End If
        '
        Dim aX1 As Double = 0.0F
        Dim aX2 As Double = 0.0F
        Dim aY1 As Double = 0.0F
        Dim aY2 As Double = 0.0F


        ' All margins are zero, so the whole paper is used.
        myCurrWin.Height = aPageHeight
        myCurrWin.Width = (aPageWidth)
        Dim aPageW As Double = myCurrWin.Width - (aX1 + aX2)
        Dim aPageH As Double = myCurrWin.Height - (aY1 + aY2)
        '
        Dim aModelR = aPageW / aPageH
        Dim aDist = myModel.ProjectedBounds
        Dim aMinX = aDist.MinX
        Dim aMinY = aDist.MinY
        Dim aModelW As Double = aDist.MaxX - aDist.MinX
        Dim aModelH As Double = aDist.MaxY - aDist.MinY
        ' This is the model's width-to-height ratio. A model with zero height gives an infinite
        ' ratio and takes the width branch.
        Dim aScale As Double = aModelW / aModelH
        ' A relatively wider model is limited by the page width. Example: a 850 x 1100 page has
        ' ratio 0.77, and a 20 x 10 model has ratio 2, so the scale is 850/20 = 42.5.
        If aScale > aModelR Then
            aPageH = aPageW / aModelR
            myCurrWin.ScaleX = aPageW / aModelW
            myCurrWin.ScaleY = aPageW / aModelW
        Else
            ' A relatively taller model is limited by the page height. For example, a 10 x 20
            ' model has ratio 0.5, which is below 0.77, so the scale is 1100/20 = 55. Both axes
            ' get the same scale, which keeps the model's proportions.
            aPageW = aPageH * aModelR
            myCurrWin.ScaleX = aPageH / aModelH
            myCurrWin.ScaleY = aPageH / aModelH
        End If

        ' Places the model's midpoint at the page centre.
        myCurrWin.OffsetX = aX1 + aPageW * 0.5 - (0.5 * aModelW + aMinX) * myCurrWin.ScaleX
        myCurrWin.OffsetY = aY1 + aPageH * 0.5 - (0.5 * aModelH + aMinY) * myCurrWin.ScaleY
        '

        Dim aInchNum = (aPageWidth / 100.0)
        ' Divides the projected-coordinate span across the full page width by the inch count,
        ' which gives the model units per printed inch.
        xApp.App.CurrentPaperCordForOneInch = (DeviceToProjectedX(CSng(aPageWidth)) - DeviceToProjectedX(0.0F)) / aInchNum
        Dim aTmp = xApp.App.CurrentPaperCordForOneInch
    End Function

    ''' <summary>
    ''' The document must be assigned first. PrintDocument.Print raises PrintPage for each page, and
    ''' OK is returned without any check.
    ''' </summary>
    Public Function Print() As FunctionResponse
        Me.myDoc.Print()
        Return FunctionResponse.OK
    End Function

    Private WithEvents myDoc As System.Drawing.Printing.PrintDocument

    Public Property PrinterDocument As System.Drawing.Printing.PrintDocument
        Get
            Return myDoc
        End Get
        Set(value As Printing.PrintDocument)
            ' Replacing the document moves the WithEvents handler to the new one.
            myDoc = value
        End Set
    End Property
    Private Sub myDoc_PrintPage(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs) Handles myDoc.PrintPage
        Dim g = e.Graphics
        ' This must be stored before SetPaperTransforms, which reads it. Nothing is drawn without
        ' a model.
        myPageSettings = e.PageSettings
        If myModel IsNot Nothing Then
            ' The transforms must be set before Draw2D so the model is drawn with this page's
            ' scale.
            SetPaperTransforms()
            myModel.Draw2D(g, Me)
        End If
    End Sub


    '*****************************************
    '**               CODE END              **
    '*****************************************
#End Region
End Class
End Namespace
