Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.LorvoLix.Gr2D
Imports System.IO

Namespace Gr2D
<cClassID("a3cce9fc-1231-4b2d-bc2b-97a47b2e4dee")> _
Public Class cGraphicsMetaFileWriter
    Inherits cGraphicViewerGDI

#Region "private variables"


        Private myReport As cReportOld
        Private myPic As PictureBox
#End Region

    
        ''' <summary>
        ''' The picture box size is the device page that SetPaperTransforms fits into; its margins
        ''' are fractions of these 600 by 800 units.
        ''' </summary>
        Public Sub New()
            myPic = New PictureBox()
            myPic.Width = 600
            myPic.Height = 800
        End Sub


        Public Function SetPaperTransforms() As FunctionResponse
            ' Purpose: Sets fit model to fit bounds in current window
            ' Note model projected bounds must be set before call to this method

            Dim myBounds As sBounds2D
            Dim MF As Double
            Dim [OF] As Double
            Dim BW, BH As Double

            Dim MinX As Double
            Dim MinY As Double
            Dim W As Double
            Dim H As Double
            Dim MW As Double
            Dim MH As Double
            Dim AR As Double
            Dim PH, PW, PAR As Double
            PW = myPic.Width
            PH = myPic.Height

            ' Margins are fractions of the page size, e.g. MarLeft 0.1 with PW 600 gives 60 units.
            MF = myCurrWin.MarLeft * PW
            [OF] = myCurrWin.MarRight * PW
            BW = myCurrWin.MarBot * PH
            BH = myCurrWin.MarTop * PH
            myCurrWin.Height = PH
            myCurrWin.Width = PW

            W = myCurrWin.Width - (MF + [OF])
            H = myCurrWin.Height - (BW + BH)
            ' With 0.1 margins all round, W = 480 and H = 640, so PAR = 0.75.
            PAR = W / H   '  W = Memory wndw.Width

            ' set min and max from model bounds
            myBounds = myModel.ProjectedBounds
            MinX = myBounds.MinX
            MinY = myBounds.MinY
            MW = myBounds.MaxX - myBounds.MinX
            MH = myBounds.MaxY - myBounds.MinY

            'compute the model aspect ratio and compare it to the window's 
            AR = MW / MH
            ' Both axes get the same scale so shapes keep their proportions. For example, a 100 by
            ' 50 model (AR 2) on PAR 0.75 fits the width, giving a scale of 480 / 100 = 4.8.
            If AR > PAR Then
                ' model is wider than window so map based on x
                H = W / PAR
                myCurrWin.ScaleX = W / MW
                myCurrWin.ScaleY = W / MW
            Else
                W = H * PAR
                myCurrWin.ScaleX = H / MH
                myCurrWin.ScaleY = H / MH
            End If

            'set offset for projected model
            myCurrWin.OffsetX = MF + (W / 2) - ((MW / 2) + MinX) * myCurrWin.ScaleX
            ' Together with OffsetX, this places the model centre at the middle of the area inside
            ' the margins.
            myCurrWin.OffsetY = BW + (H / 2) - ((MH / 2) + MinY) * myCurrWin.ScaleY

            ' Calculate Pixels/Per Inch to change cord measures from 
            ' Pixels to Inches,Feet
            Dim PWInches As Double = PW / 100  'because this is 100 percent printout
            ' Dividing by PW / 100 treats every 100 device units as one inch, e.g. 6 inches for PW
            ' 600.
            xApp.App.CurrentPaperCordForOneInch = (DeviceToProjectedX(PW) - DeviceToProjectedX(0)) / PWInches

        End Function


        Public Function WriteFile(ByVal inFileName As String) As FunctionResponse

            'Purpose:  writes this pageView as an EMF file
            Return WriteEMF(inFileName)
        End Function

    Private Function WriteEMF(ByVal inFileName As String) As FunctionResponse
        'Purpose:  writes this pageView as an EMF file

        Try
            Dim grfx As System.Drawing.Graphics = myPic.CreateGraphics
            Dim oldHdc As IntPtr = grfx.GetHdc()
            ' The metafile takes the picture box's screen context as its reference device, so it
            ' must be created while the hdc is held.
            Dim myMetaFile As Drawing.Imaging.Metafile = Nothing
            Try
                myMetaFile = New Drawing.Imaging.Metafile(inFileName, oldHdc)
            Finally
                ' The handle is released before the Graphics is disposed.
                grfx.ReleaseHdc(oldHdc)
                grfx.Dispose()
            End Try

            Try

            ' When a report is set, only its first page is written, and it replaces the current
            ' model.
            If myReport Is Nothing = False Then
                'write the file itself !
                myModel = myReport.Pages(0)


            End If

            grfx = Graphics.FromImage(myMetaFile)


            ' With no model, an empty metafile is still written and OK is returned.
            If myModel Is Nothing = False Then
                SetPaperTransforms()
                myModel.Draw2D(grfx, Me)
            End If


            Finally
            ' The drawing Graphics is disposed before the metafile so its records are finished in
            ' the file.
                grfx.Dispose()
                myMetaFile.Dispose()
            End Try

            Return FunctionResponse.OK
        Catch ex As Exception
            ' Any failure is reported only as NotOK.
            Return FunctionResponse.NotOK
        End Try


    End Function


        Public Property Report() As cReportOld
            Get
                Return Me.myReport
            End Get
            Set(ByVal value As cReportOld)
                myReport = value
            End Set
        End Property
    End Class
End Namespace
