' Binds a 2D graphic viewer to a WinForms picture box and exposes its settings, and renders the
' model into an off-screen bitmap that is then copied to the screen. Setting PicBox creates the
' screen Graphics. ResetView projects the model and sets the view bounds. RefreshDisplay calls
' SetPaperTransforms to fit those bounds to the device and then draws the background image, grid,
' model and local objects through myGrBM. It copies myBM to the picture box and publishes the
' buffer and viewer on xApp.App. Several setters also regenerate snap entities or redraw, so the
' order in which a host sets properties affects what it sees.
Option Compare Text

#Region "Imports"

Option Strict Off
Option Explicit On

Imports System.Drawing.Printing
Imports System.IO
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
Imports ZENLELIX.LorvoLix.Common.Functions
Imports ZENLELIX.LorvoLix.UI
Imports System.Windows.Forms


#End Region 'Imports

Namespace Gr2D

Partial Public Class cGraphicViewerGDI

#Region "Events"

#End Region 'Events

#Region "Private members"

#End Region 'Private members

#Region "Constructor"

    ''' <summary>
    ''' Looks up the cursor for inCursor in the application resources; if that throws for any
    ''' reason, the slot gets the default arrow, so every requested cursor type still ends up with a
    ''' usable entry.
    ''' </summary>
    Private Sub AddCursor(inCursor As GrCursorTypes, inFile As String)

        Try
            Me.myCursors(inCursor) = xApp.GetCursorFromResources(inCursor)
        Catch ex As Exception
            Me.myCursors(inCursor) = Cursors.Default
        End Try

    End Sub


#End Region 'Constructor

#Region "Public Properties"


#Region "Devices"

    Public Property PicBox As PictureBox
        Get
            Return myPic
        End Get
        Set(value As PictureBox)
            ' A Nothing value is stored but leaves myPaper and the back buffer untouched, so the
            ' previous screen Graphics stays in myPaper until the next refresh.
            myPic = value
            If myPic IsNot Nothing Then
                ' The old screen Graphics belongs to the previous control and is disposed before a
                ' new one is made for this control.
                If myPaper IsNot Nothing Then myPaper.Dispose()
                myPaper = myPic.CreateGraphics
                ' Clearing the back buffer to the control's colour keeps the last frame from the
                ' old control from showing until the first refresh.
                myGrBM.Clear(myPic.BackColor)
            End If
        End Set
    End Property

    Public Property TextBox As TextBox
        Get
            Return myTB
        End Get
        Set(value As TextBox)
            myTB = value
        End Set
    End Property

    Public Property ComboBox1 As ComboBox
        Get
            Return myComboBox1
        End Get
        Set(value As ComboBox)
            myComboBox1 = value
        End Set
    End Property
    Public Property ComboBox2 As ComboBox
        Get
            Return myComboBox2
        End Get
        Set(value As ComboBox)
            myComboBox2 = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only view of the screen Graphics; RefreshDisplay and ClearDisplay replace and dispose
    ''' it on each call, so callers should not keep the returned object.
    ''' </summary>
    Public ReadOnly Property Paper As Graphics
        Get
            Return myPaper
        End Get
    End Property

#End Region 'Devices

#Region "Settings"



    Public Property SkipTextBoxEvents As Boolean
        Get
            Return mySkipTBEvents
        End Get
        Set(value As Boolean)
            mySkipTBEvents = value
        End Set
    End Property

    Public Property DimensionScale As Double
        Get
            Return myDimScale
        End Get
        Set(value As Double)
            myDimScale = value
        End Set
    End Property

    Public Property SnapLength As Double
        Get
            Return mySnapLength
        End Get
        Set(value As Double)
            mySnapLength = value
        End Set
    End Property


    Public Property BackImage As Image
        Get
            Return myBackImage
        End Get
        Set(value As Image)
            myBackImage = value
        End Set
    End Property


    Public Property DrawControlForm As frmGRDrawControls
        Get
            Return myDrawDataForm
        End Get
        Set(value As frmGRDrawControls)
            myDrawDataForm = value
            ' DrawConstraint reads and writes through this cached DrawData, so the form must be
            ' assigned before DrawConstraint is used, and the value must not be Nothing or reading
            ' DrawData fails here.
            myDrawConstData = myDrawDataForm.DrawData
        End Set
    End Property
    Public Property SelectionListForm As frmGRSelectedList
        Get
            Return mySelListForm
        End Get
        Set(value As frmGRSelectedList)
            mySelListForm = value
        End Set
    End Property
    Public Property AllowMultiSelect As Boolean
        Get
            Return myAllowMultiSelect
        End Get
        Set(value As Boolean)
            myAllowMultiSelect = value
        End Set
    End Property

    Public Property HandleDelete As Boolean
        Get
            Return myHandleDelete
        End Get
        Set(value As Boolean)
            myHandleDelete = value
        End Set
    End Property

    Public Property HandleMouseWheel As Boolean
        Get
            Return myHandleMouseWheel
        End Get
        Set(value As Boolean)
            myHandleMouseWheel = value
        End Set
    End Property


    Public Property ViewSettings As cViewSettings
        Get
            Return myViewSettings
        End Get
        Set(value As cViewSettings)
            myViewSettings = value
        End Set
    End Property

    Public Property GraphicModel As cGraphicModel
        Get
            Return myModel
        End Get
        Set(value As cGraphicModel)
            myModel = value
        End Set
    End Property

    Public Property ObjectDrawEndMode As GrDrawEndModes
        Get
            Return myObjDrawEnd
        End Get
        Set(value As GrDrawEndModes)
            myObjDrawEnd = value
        End Set
    End Property


    ''' <summary>
    ''' Unlike ViewBounds, this setter checks the new bounds and redraws at once.
    ''' </summary>
    Public Property CurrentViewBounds As sBounds2D
        Get
            Return myViewBounds
        End Get
        Set(value As sBounds2D)
            Try
                ' Bounds with zero or negative width or height are ignored silently; for example a
                ' 0 x 50 box leaves the current view and myOldBounds unchanged.
                If value.Width > 0.0 And value.Height > 0.0 Then
                    ' The outgoing bounds are kept before they are replaced, so the previous view
                    ' can be restored.
                    myOldBounds = myViewBounds
                    myViewBounds = value
                    Me.RefreshDisplay()
                End If
            Catch ex As Exception

            End Try
        End Set
    End Property

    Public Property DrawMode As GrViewerModes
        Get
            Return myDrawMode
        End Get
        Set(value As GrViewerModes)

            ' Switching mode cancels any interaction in progress: the mouse track, the down and
            ' move states and continuous drawing are reset. The draw end mode goes back to
            ' FullAuto, so ObjectDrawEndMode must be set after DrawMode.
            myDrawMode = value
            myMouseTrack.Clear()
            myCurrMouse.Down.Active = False
            myCurrMouse.Move.Active = False
            myContDrawActive = False
            myObjDrawEnd = GrDrawEndModes.FullAuto

            ' Snap entities are rebuilt for the new mode before any cursor or selection work.
            Me.GenerateSnapEntities()

            Select Case myDrawMode
                Case GrViewerModes.Pan, GrViewerModes.MovePan
                    Me.SetPanCursor()
                Case GrViewerModes.ZoomWindow, GrViewerModes.ZoomDiagonalBox
                    Me.SetZoomWindowCursor()
                Case GrViewerModes.DrawPoint
                    Me.myPic.Cursor = Cursors.Cross
                Case GrViewerModes.DrawLine, GrViewerModes.DrawLineStrip, GrViewerModes.DrawFlex2Line
                    Me.myPic.Cursor = Cursors.Cross
                Case GrViewerModes.Split
                    Me.myPic.Cursor = Cursors.Cross
                Case GrViewerModes.MVCopy
                    Me.myPic.Cursor = Cursors.Cross
                Case GrViewerModes.Rectangle
                    Me.myPic.Cursor = Cursors.Cross
                Case GrViewerModes.CreePolyline
                    Me.myPic.Cursor = Cursors.Cross
                Case GrViewerModes.Circle3Pie
                    Me.myPic.Cursor = Cursors.Cross
                Case GrViewerModes.Circle2Tangent, GrViewerModes.Circle3Tangent
                    Me.myPic.Cursor = Cursors.Cross

                Case Else
                    myPic.Cursor = Cursors.Default
            End Select

            ' Navigation, selection, move, copy and edit modes keep the current selection; every
            ' other mode (the drawing modes) clears it without raising selection events and
            ' redraws so the highlight disappears.
            Select Case value
                Case GrViewerModes.Normal, GrViewerModes.SelectObjects, GrViewerModes.MoveObjects, _
                     GrViewerModes.CopyObjects, GrViewerModes.ZoomIn, GrViewerModes.Pan, _
                     GrViewerModes.ZoomOut, GrViewerModes.ObjectEdit
                    'Do Nothing
                Case Else
                    myModel.ClearSelection(False)
                    Me.RefreshDisplay()
            End Select

            ' With the ZENLELIX scheme the crosshair is replaced by the default cursor. Pan,
            ' zoom-window and other cursors are kept.
            If myUseZENLELIXDrawScheme Then
                If myPic.Cursor = Cursors.Cross Then myPic.Cursor = Cursors.Default
            End If

        End Set
    End Property

    ''' <summary>
    ''' Builds the pan cursor from cursor bytes stored in the resources, read through a memory
    ''' stream.
    ''' </summary>
    Private Sub SetPanCursor()

        Dim MyImage1 As Byte() = My.Resources.Imove2
        Dim MyStream1 As New System.IO.MemoryStream(MyImage1)
        myPic.Cursor = New Cursor(MyStream1)

    End Sub

    ''' <summary>
    ''' Builds the zoom-window cursor the same way as SetPanCursor, from a different resource.
    ''' </summary>
    Private Sub SetZoomWindowCursor()

        Dim MyImage1 As Byte() = My.Resources.mag
        Dim MyStream1 As New System.IO.MemoryStream(MyImage1)
        myPic.Cursor = New Cursor(MyStream1)

    End Sub
    ''' <summary>
    ''' Passes straight through to the DrawData taken from DrawControlForm; it needs that form to
    ''' have been assigned.
    ''' </summary>
    Public Property DrawConstraint As GrDrawContraintTypes
        Get
            Return myDrawConstData.DrawType
        End Get
        Set(value As GrDrawContraintTypes)
            myDrawConstData.DrawType = value
        End Set
    End Property

#End Region 'Settings

#Region "Display Settings"

    Public Property BackColor As Color
        Get
            Return myBackColor
        End Get
        Set(value As Color)
            myBackColor = value
        End Set
    End Property

    Public Property ShowGrid As Boolean
        Get
            Return myShowGrid
        End Get
        Set(value As Boolean)
            myShowGrid = value
        End Set
    End Property
    Public Property ShowSnaps As Boolean
        Get
            Return myShowSnaps
        End Get
        Set(value As Boolean)
            myShowSnaps = value
        End Set
    End Property
    Public Property SignificantDigits As Integer
        Get
            Return myNDigits
        End Get
        Set(value As Integer)
            myNDigits = value
        End Set
    End Property
    Public Property ShowBackImage As Boolean
        Get
            Return myShowImage
        End Get
        Set(value As Boolean)
            myShowImage = value
        End Set
    End Property
    Public Property SnapGrid As Boolean
        Get
            Return mySnapGrid
        End Get
        Set(value As Boolean)
            mySnapGrid = value
            ' The snap flags from here through SnapNormals each rebuild the snap entities as soon
            ' as they change; SnapAngles below only stores its flag.
            Me.GenerateSnapEntities()
        End Set
    End Property

    Public Property SnapPoints As Boolean
        Get
            Return mySnapPoints
        End Get
        Set(value As Boolean)
            mySnapPoints = value
            Me.GenerateSnapEntities()
        End Set
    End Property

    Public Property SnapLineMids As Boolean
        Get
            Return mySnapLineMids
        End Get
        Set(value As Boolean)
            mySnapLineMids = value
            Me.GenerateSnapEntities()
        End Set
    End Property

    Public Property SnapLines As Boolean
        Get
            Return mySnapLines
        End Get
        Set(value As Boolean)
            mySnapLines = value
            Me.GenerateSnapEntities()
        End Set
    End Property

    Public Property SnapIntersections As Boolean
        Get
            Return mySnapIntersections
        End Get
        Set(value As Boolean)
            mySnapIntersections = value
            Me.GenerateSnapEntities()
        End Set
    End Property


    Public Property SnapNormals As Boolean
        Get
            Return mySnapNormals
        End Get
        Set(value As Boolean)
            mySnapNormals = value
            Me.GenerateSnapEntities()
        End Set
    End Property


    Public Property SnapAngles As Boolean
        Get
            Return mySnapAngles
        End Get
        Set(value As Boolean)
            mySnapAngles = value
        End Set
    End Property


    Public Property SnapDistance As Double
        Get
            Return mySnapDist
        End Get
        Set(value As Double)
            ' A distance set by the host is kept; only an automatic distance is recomputed on refresh.
            mySnapDist = value
            myAutoSnapDist = False
        End Set
    End Property

    Public Property AllowSelect As Boolean
        Get
            Return myAllowSelect
        End Get
        Set(value As Boolean)
            myAllowSelect = value
        End Set
    End Property


    Public Property ShowHover As Boolean
        Get
            Return myShowHover
        End Get
        Set(value As Boolean)
            myShowHover = value
        End Set
    End Property

    Public Property ShowSelObjectCords As Boolean
        Get
            Return myShowSelCords
        End Get
        Set(value As Boolean)
            myShowSelCords = value
        End Set
    End Property


    Public Property AutoPanOff As Boolean
        Get
            Return myAutoPanOff
        End Get
        Set(value As Boolean)
            myAutoPanOff = value
        End Set
    End Property

    Public Property AllowMove As Boolean
        Get
            Return myAllowMove
        End Get
        Set(value As Boolean)
            myAllowMove = value
        End Set
    End Property

    ''' <summary>
    ''' Draws a fresh frame into a new bitmap the size of the picture box and copies it to the
    ''' screen. The layers go in order: background colour, back image, grid, model, then in-progress
    ''' objects only while a draw mode is active. Without a model, or if any step throws, it returns
    ''' the last image cached in myImage.
    ''' </summary>
    Public ReadOnly Property DrawnImage As Bitmap
        Get
            If Me.myModel IsNot Nothing Then
                Try
                    Dim aGr As Graphics = Me.myPic.CreateGraphics
                    Dim aBM As New Bitmap(Me.myPic.Width, Me.myPic.Height, aGr)
                    Dim aBMgr As Graphics = Graphics.FromImage(aBM)


                    aBMgr.Clear(Me.myBackColor)

                    If myShowImage Then
                        If Not Me.myBackImage Is Nothing Then
                            ' The back image is scaled against the current zoom: a window ZoomFact
                            ' of 2 gives an image ZoomFactor of 0.5.
                            myImageDrawOpts.ZoomFactor = 1.0 / Me.myCurrWin.ZoomFact
                            DrawImageFitCenter(aBMgr, myBackImage, Me.myImageDrawOpts)
                        End If
                    End If

                    If Me.myShowGrid And Me.myPaperGrid IsNot Nothing Then
                        Me.myPaperGrid.Draw2D(aBMgr, Me)
                    End If

                    Me.myModel.Draw2D(aBMgr, Me)


                    If Me.IsDrawModeActive Then
                        Me.DrawLocalObjects(aBMgr)
                    End If


                    aGr.DrawImageUnscaled(aBM, 0, 0)
                    aBMgr.Dispose()
                    ' The new bitmap becomes the cached image that later calls return when they
                    ' cannot render.
                    Me.myImage = aBM
                Catch ex As Exception

                End Try
            End If

            Return Me.myImage

        End Get
    End Property

    Public Property PaperGrid As cPaperGrid
        Get
            Return myPaperGrid
        End Get
        Set(value As cPaperGrid)
            myPaperGrid = value
        End Set
    End Property

    Public Property PicHasMousePointer As Boolean
        Get
            Return myPicHasMousePointer
        End Get
        Set(value As Boolean)
            myPicHasMousePointer = value
        End Set
    End Property

#End Region 'Display Settings

#Region "Mouse and Drawing"

    Public ReadOnly Property MousTrack As sPath2D
        Get
            Return myMouseTrack
        End Get
    End Property

    Public Property AllowHorizontalMove As Boolean = True

    Public Property AllowVerticalMove As Boolean = True

    Public Property AllowMouseWheelMove As Boolean

#End Region  'Mouse and Drawing

#End Region  'Public Properties


#Region "Public Methods"

    ''' <summary>
    ''' Sets the bounds without validating or redrawing; the new bounds take effect on the next
    ''' RefreshDisplay or SetPaperTransforms.
    ''' </summary>
    Public Property ViewBounds As sBounds2D
        Get
            Return myViewBounds
        End Get
        Set(value As sBounds2D)
            myViewBounds = value
        End Set
    End Property

    Public Function ResetView(Optional inResetBounds As Boolean = True) As FunctionResponse
        ' The default window settings replace the current ones before BeforeResetView fires, so
        ' handlers see and can adjust the reset window.
        myCurrWin = myDefWin

        RaiseEvent BeforeResetView(Me, myCurrWin)


        If Not Me.myModel Is Nothing Then
            ' If projection does not return OK, the bounds and the display stay unchanged, but
            ' AfterResetView is still raised.
            If Me.myModel.GenerateProjectedView(Me.myViewSettings) = FunctionResponse.OK Then
                If inResetBounds Then
                    ' With inResetBounds the view fits the whole projected model, and that fit is
                    ' also stored as the basic bounds. With False the current zoom and pan are
                    ' kept over the new projection.
                    Me.myViewBounds = Me.myModel.ProjectedBounds
                    Me.myBasicBounds = Me.myViewBounds
                End If
                ' Empty or degenerate bounds, such as a model with nothing to project, skip the
                ' redraw because SetPaperTransforms would divide by a zero width.
                If Me.myViewBounds.IsValid And Me.myViewBounds.Width > 0 Then
                    Me.RefreshDisplay()
                End If
            End If
            RaiseEvent AfterResetView(Me, myCurrWin)
        Else
            ' Without a model the screen and the back buffer are both blanked to the control
            ' colour, and neither reset event is raised.
            Try
                Dim aGr As Graphics = Me.myPic.CreateGraphics
                aGr.Clear(myPic.BackColor)
                myGrBM.Clear(myPic.BackColor)
            Catch ex As Exception

            End Try
        End If

    End Function
    Public Function RefreshDisplay() As FunctionResponse

        Try

            If Not Me.myModel Is Nothing Then

                ' A refresh requested while myDrawBusy is True draws nothing, but AfterRefreshView
                ' below is still raised.
                If Not Me.myDrawBusy Then

                    xApp.App.OutputDevice = ZENLELIX.LorvoLix.Common.OutputDevices.GDIPlus

                    ' Invalid or zero-width bounds leave through Exit Function before
                    ' BeforeRefreshView, which also skips AfterRefreshView.
                    If Not Me.myViewBounds.IsValid Or Me.myViewBounds.Width = 0.0 Then
                        Exit Function
                    End If

                    RaiseEvent BeforeRefreshView(Me, myCurrWin)

                    ' Only positive sizes from the view settings replace the global text, arrow
                    ' and line sizes; zero or negative values keep whatever xApp.App already
                    ' holds.
                    If myViewSettings.TextSizeInInch > 0 Then
                        xApp.App.CurrentTextSizeInInch = myViewSettings.TextSizeInInch
                    End If

                    If myViewSettings.ArrowSizeInInch > 0 Then
                        xApp.App.CurrentArrowSizeInInch = myViewSettings.ArrowSizeInInch
                    End If

                    If myViewSettings.LineThicknessInInch > 0 Then
                        xApp.App.CurrentLineThicknessInInch = myViewSettings.LineThicknessInInch
                    End If

                    xApp.App.ViewSettings = myViewSettings

                    myDrawBusy = False

                    ' Scale and offset must be recomputed from the current control size and bounds
                    ' before anything is drawn, because all drawing below maps projected
                    ' coordinates through them.
                    Me.SetPaperTransforms()

                    If Me.myDoubleBuffer Then

                        Dim aGr As Graphics = Me.myPic.CreateGraphics

                        myGrBM.Clear(myPic.BackColor)

                        ' The alternate scheme trades compositing quality for speed while keeping
                        ' anti-aliased lines and text; otherwise only high-quality smoothing is
                        ' set.
                        If Me.myUseZENLELIXDrawScheme Then

                            myGrBM.InterpolationMode = Drawing2D.InterpolationMode.Bilinear
                            myGrBM.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                            myGrBM.PixelOffsetMode = Drawing2D.PixelOffsetMode.None
                            myGrBM.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
                            myGrBM.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias

                        Else
                            myGrBM.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                        End If


                        If myShowImage Then

                            If Not Me.myBackImage Is Nothing Then
                                myImageDrawOpts.ZoomFactor = 1.0 / Me.myCurrWin.ZoomFact
                                DrawImageFitCenter(myGrBM, myBackImage, Me.myImageDrawOpts)
                            End If

                        End If

                        ' The grid is drawn only when shown and assigned; its extent was set by
                        ' SetPaperTransforms just above.
                        If Me.myShowGrid And Me.myPaperGrid IsNot Nothing Then
                            Me.myPaperGrid.Draw2D(myGrBM, Me)
                        End If

                        Me.myModel.Draw2D(myGrBM, Me)

                        ' Local objects are drawn on every refresh here, unlike in DrawnImage,
                        ' where they are drawn only while a draw mode is active; special symbols
                        ' go on top of everything else.
                        Me.DrawLocalObjects(myGrBM)
                        Me.DarwSpecialSymbols(myGrBM)

                        xApp.App.GraphicsPaper = myGrBM
                        xApp.App.GraphicViewer = Me

                        ' The finished frame in myBM is copied to the screen in one call; drawing
                        ' directly on the control would show each layer as it is drawn.
                        aGr.DrawImageUnscaled(myBM, 0, 0)

                        ' myPaper is replaced by a new Graphics on every refresh, and the one before
                        ' it is disposed.
                        If myPaper IsNot Nothing Then myPaper.Dispose()
                        myPaper = aGr
                        myImage = myBM

                        xApp.App.GraphicsPaper = myGrBM
                        xApp.App.GraphicViewer = Me

                    Else

                    End If

                    Me.myDrawBusy = False

                End If

                RaiseEvent AfterRefreshView(Me, myCurrWin, myGrBM)

            End If

        Catch ex As Exception
            ' Drawing errors are shown and logged only in non-release builds; in release builds a
            ' failed refresh is ignored.
            If Not xApp.ForRelease Then
                xApp.HandleException(ex, "RefreshView", "Error in Draw Refresh", ExceptionActions.ShowMessageAndLog)
            End If
        End Try


    End Function

    ''' <summary>
    ''' Fits myViewBounds into the picture box minus its margins with one uniform scale, taken from
    ''' the tighter axis, and centres the bounds in that area. For example, an 800x600 box with 0.05
    ''' margins gives 720x540 (ratio 1.33); bounds of 100x50 (ratio 2) give scale 720/100 = 7.2,
    ''' OffsetX = 40+360-50*7.2 = 40 and OffsetY = 30+270-25*7.2 = 120, so the bounds centre lands
    ''' at device (400, 300).
    ''' </summary>
    Public Function SetPaperTransforms() As FunctionResponse

        ' Margins are stored as fractions of the control size and are turned into device units
        ' here.
        Dim aLRmarg As Double = myCurrWin.MarLeft * myPic.Width
        Dim aRRmarg As Double = myCurrWin.MarRight * myPic.Width
        Dim aBRmarg As Double = myCurrWin.MarBot * myPic.Height
        Dim aTRmarg As Double = myCurrWin.MarTop * myPic.Height

        myCurrWin.Height = myPic.Height
        myCurrWin.Width = myPic.Width

        Dim aTotWDev As Double = myPic.Width - (aLRmarg + aRRmarg)
        Dim aTotHDev As Double = myPic.Height - (aBRmarg + aTRmarg)

        Dim aViewDevARatio As Double = aTotWDev / aTotHDev

        Dim aTotWProj As Double = myViewBounds.MaxX - myViewBounds.MinX
        Dim aTotHProj As Double = myViewBounds.MaxY - myViewBounds.MinY

        Dim aProjARatio As Double = aTotWProj / aTotHProj

        Dim aWinMinX As Double = myViewBounds.MinX
        Dim aWinMinY As Double = myViewBounds.MinY

        If aProjARatio > aViewDevARatio Then
            aTotHDev = aTotWDev / aViewDevARatio
            myCurrWin.ScaleX = aTotWDev / aTotWProj
            myCurrWin.ScaleY = aTotWDev / aTotWProj
        Else
            aTotWDev = aTotHDev * aViewDevARatio

            myCurrWin.ScaleX = aTotHDev / aTotHProj
            myCurrWin.ScaleY = aTotHDev / aTotHProj
        End If

        myCurrWin.OffsetX = aLRmarg + aTotWDev * 0.5 - (0.5 * aTotWProj + aWinMinX) * myCurrWin.ScaleX
        myCurrWin.OffsetY = aBRmarg + aTotHDev * 0.5 - (0.5 * aTotHProj + aWinMinY) * myCurrWin.ScaleY

        ' The grid gets a region padded past the visible device area (from -100 to size+200 device
        ' units), so lines still cover the edges while panning.
        Dim aMinProjX As Double = Me.DeviceToProjectedX(0.0)
        Dim aMaxProjY As Double = Me.DeviceToProjectedY(-100.0)
        Dim aMaxProjX As Double = Me.DeviceToProjectedX(myPic.Width + 200)
        Dim aMinProjY As Double = Me.DeviceToProjectedY(myPic.Height + 200)

        If Me.myShowGrid And Me.myPaperGrid IsNot Nothing Then
            Me.myPaperGrid.Define(aMinProjX, aMinProjY, aMaxProjX, aMaxProjY)
        End If

        ' Treats 100 device units as one inch: an 800-wide box counts as 8 inches, and the
        ' projected width of the box is divided by 8.
        Dim aCurrPaper As Double = myPic.Width / 100
        xApp.App.CurrentPaperCordForOneInch = (DeviceToProjectedX(myPic.Width) - DeviceToProjectedX(0.0)) / aCurrPaper


        ' The sizing handle, the mouse pick tolerance and the automatic snap distance are fixed at
        ' 8, 4 and 10 device units and converted to projected lengths, so they keep the same
        ' on-screen size at any zoom.
        aTotWProj = DeviceToProjectedH(8.0)
        xApp.SizingHandleSize = aTotWProj
        xApp.App.Tol.MousePickModel = Me.DeviceToProjectedH(4)

        ' A snap distance set through SnapDistance turns myAutoSnapDist off and is not overwritten
        ' here.
        If Me.myAutoSnapDist Then
            Me.mySnapDist = Me.DeviceToProjectedH(10.0)
        End If

    End Function

    ''' <summary>
    ''' Does the same transform and buffer work as RefreshDisplay but draws nothing, so the screen
    ''' shows a blank back buffer; no refresh events are raised.
    ''' </summary>
    Public Sub ClearDisplay()

        If Me.myModel Is Nothing Then
            Exit Sub
        End If

        If Not Me.myDrawBusy Then

            Me.SetPaperTransforms()

            If Me.myDoubleBuffer Then

                Dim aGr As Graphics = Me.myPic.CreateGraphics


                myGrBM.Clear(myPic.BackColor)

                aGr.DrawImageUnscaled(myBM, 0, 0)

                If myPaper IsNot Nothing Then myPaper.Dispose()
                myPaper = aGr
                myImage = myBM


                xApp.App.GraphicsPaper = myGrBM
                xApp.App.GraphicViewer = Me

            Else

            End If

            Me.myDrawBusy = False

        End If
    End Sub
    Public Property DrawBusy As Boolean
        Get
            Return myDrawBusy
        End Get
        Set(value As Boolean)
            myDrawBusy = value
        End Set
    End Property

#End Region 'Public Methods

#Region "Private methods"


    ''' <summary>
    ''' Updates the status width and height, the cursor position and the drawing text boxes from the
    ''' current mouse state; it does nothing until a move position is active.
    ''' </summary>
    Private Sub RefreshDrawingTextBoxes()

        Dim aX1 As Double
        Dim aY1 As Double
        Dim aX2 As Double
        Dim aY2 As Double

        If myCurrMouse.Move.Active Then

            aX2 = myCurrMouse.Move.X
            aY2 = myCurrMouse.Move.Y

            If myCurrMouse.Down.Active Then
                aX1 = myCurrMouse.Down.X
                aY1 = myCurrMouse.Down.Y

                ' During a drag the status shows the absolute extent from the press point, scaled
                ' by DimensionScale; for example, a move of (-3, 4) at scale 2 shows 6 by 8.
                xApp.UpdateWHCordStatus(Math.Abs(aX2 - aX1) * Me.myDimScale, Math.Abs(aY2 - aY1) * Me.myDimScale)

                Me.RefreshDrawingTextBoxes(aX1, aY1, aX2, aY2)

            Else
                xApp.UpdateWHCordStatus(0.0, 0.0)
                ' During continuous drawing the text boxes measure from a point in the mouse track
                ' instead of a press point.
                If myContDrawActive Then
                    'Here we are going to put the last point


                    Dim aCurrMove As Integer = Me.myMouseTrack.Count
                    If aCurrMove > 0 Then

                        Select Case Me.myDrawMode

                            ' The mouse track is indexed from 1. DrawObject measures from the
                            ' first tracked point; every other mode measures from the last one.
                            Case GrViewerModes.DrawObject
                                aX1 = Me.myMouseTrack.Item(1).X
                                aY1 = Me.myMouseTrack.Item(1).Y

                            Case Else

                                aX1 = Me.myMouseTrack.Item(aCurrMove).X
                                aY1 = Me.myMouseTrack.Item(aCurrMove).Y

                        End Select

                    Else
                        ' With an empty track the start equals the current point, which gives a
                        ' zero-length segment.
                        aX1 = aX2
                        aY1 = aY2
                    End If

                    Me.RefreshDrawingTextBoxes(aX1, aY1, aX2, aY2)
                Else
                    Me.RefreshDrawingTextBoxes(aX2, aY2, aX2, aY2)
                End If
            End If
            xApp.UpdateXYCordStatus(aX2 * Me.myDimScale, aY2 * Me.myDimScale)
        End If


    End Sub

    ''' <summary>
    ''' Fills the drawing text boxes with the start point, end point, delta, length and angle of the
    ''' segment. Refresh repaints each box at once, so values keep up with mouse moves before the
    ''' message loop repaints.
    ''' </summary>
    Private Sub RefreshDrawingTextBoxes(inX1 As Double, inY1 As Double, inX2 As Double, inY2 As Double)

        If Me.myUseDrawTBs Then

            Dim dx As Double = inX2 - inX1
            Dim dy As Double = inY2 - inY1

            ' Example: from (0,0) to (3,4) gives delta 3,4 and length 5.
            Dim aLen As Double = Math.Sqrt(dx ^ 2 + dy ^ 2)
            Dim aAng As Double

            Me.myTBX1Y1.Text = Me.FormatLength(inX1) & "," & Me.FormatLength(inY1)
            Me.myTBX1Y1.Refresh()

            ' Segments shorter than the model's minimum length tolerance show zero delta, length
            ' and angle, and copy the start text into the end box, because an angle from a
            ' near-zero segment has no meaning.
            If aLen >= xApp.App.Tol.MinLength Then
                Dim aLine As New cLine2D(inX1, inY1, inX2, inY2)
                aAng = aLine.AngleDeg
                Me.myTBX2Y2.Text = Me.FormatLength(inX2) & "," & Me.FormatLength(inY2)
                Me.myTBDxDy.Text = Me.FormatLength(dx) & "," & Me.FormatLength(dy)
                Me.myTBLenth.Text = Me.FormatLength(aLen)
                ' The angle is shown in degrees with one decimal place.
                Me.myTBAngle.Text = Format(aAng, "##0.0")

                Me.myTBX2Y2.Refresh()
                Me.myTBDxDy.Refresh()
                Me.myTBLenth.Refresh()
                Me.myTBAngle.Refresh()

            Else
                Me.myTBX2Y2.Text = Me.myTBX1Y1.Text
                Me.myTBDxDy.Text = "0,0"
                Me.myTBLenth.Text = "0.0"
                Me.myTBAngle.Text = "0.0"

                Me.myTBX2Y2.Refresh()
                Me.myTBDxDy.Refresh()
                Me.myTBLenth.Refresh()
                Me.myTBAngle.Refresh()

            End If
        End If

    End Sub

#End Region 'Private methods

#Region "EventHandlers"

    ''' <summary>
    ''' Entering or leaving the picture box changes the pointer flag and redraws, so the frame
    ''' reflects whether the pointer is over the view.
    ''' </summary>
    Private Sub myPic_MouseEnter(sender As Object, e As EventArgs) Handles myPic.MouseEnter
        myPicHasMousePointer = True
        Me.RefreshDisplay()

    End Sub

    Private Sub myPic_MouseLeave(sender As Object, e As EventArgs) Handles myPic.MouseLeave
        myPicHasMousePointer = False
        Me.RefreshDisplay()
    End Sub


    ''' <summary>
    ''' A repaint copies the last rendered back buffer through the paint Graphics and does not
    ''' redraw the model.
    ''' </summary>
    Private Sub OnPaint(sender As Object, e As PaintEventArgs) Handles myPic.Paint

        myPaper.Dispose()
        Dim aGr As Graphics = e.Graphics
        aGr.DrawImageUnscaled(myBM, 0, 0)


    End Sub

    Private Sub MouseDown(sender As Object, e As MouseEventArgs) Handles myPic.MouseDown

        ' The pointer flag is set on press as well as on enter, in case the press arrives without
        ' an enter event.
        myPicHasMousePointer = True
        ' The handlers forward the event arguments to overloads of the same name, which do the
        ' mode-specific work.
        MouseDown(e)

    End Sub

    Private Sub MouseMove(sender As Object, e As MouseEventArgs) Handles myPic.MouseMove

        MouseMove(e)

    End Sub

    Private Sub MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles myPic.MouseUp

        MouseUp(e)

    End Sub

#End Region 'EventHandlers

End Class

End Namespace 'ZENLELIX.LorvoLix.Gr2D
