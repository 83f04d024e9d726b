Imports ZENLELIX.LorvoLix.Gr2D

Namespace Common
Partial Public Class cApp

    ''' <summary>
    ''' Constructor that can skip the call to initialize. With inDoInitialize True the application
    ''' state gets its starting values: tolerances, empty undo and redo lists, the screen as output
    ''' device, paths and the size caps. The paper sizes per inch are set by
    ''' xApp.InitializeApplication from xApp's starting values.
    ''' </summary>
    ''' <param name="inDoInitialize">Boolean.</param>
    Public Sub New(ByVal inDoInitialize As Boolean)
        MyBase.New(inDoInitialize)
        If inDoInitialize Then
            Tol = New sTolerences(0)
            UndoList = New cOperations
            RedoList = New cOperations
            OutputDevice = OutputDevices.GDIPlus
            AppPath = AppDomain.CurrentDomain.BaseDirectory
            ResurcePath = AppPath
            TempPath = System.IO.Path.GetTempPath()
            CurrentDrawScale = 1.0
            CordFactorForDx = 1.0
            ' Size-10 text is capped at the largest font size Windows can draw, and lines at
            ' MaxLineThickness times the size-10 text; an arrow at the size-10 text.
            MaximumTextSizeFactor = xApp.MaxFontSize / 10.0
            MaximumLineThicknessFactor = xApp.MaxLineThickness
            MaximumArrowSizeFactor = 1.0
        End If
    End Sub

    ''' <summary>
    ''' Copy constructor. The base state is copied by cBaseObject, then every field of the
    ''' application; objects (lists, viewer, settings) are shared with the source.
    ''' </summary>
    ''' <param name="value">Instance to copy from.</param>
    Public Sub New(ByVal value As cApp)
        MyBase.New(value)
        If value Is Nothing Then Exit Sub
        ReportLogoFile = value.ReportLogoFile
        m_InitializeModelDependentItems = value.m_InitializeModelDependentItems
        ModelOpen = value.ModelOpen
        ModelFileOpened = value.ModelFileOpened
        ModelFileName = value.ModelFileName
        ModelFileTitle = value.ModelFileTitle
        ModelFileExt = value.ModelFileExt
        ModelName = value.ModelName
        ModelFileNumber = value.ModelFileNumber
        ModelFileBackUpName = value.ModelFileBackUpName
        ModelHasChanged = value.ModelHasChanged
        FromExitingModel = value.FromExitingModel
        ModelLocked = value.ModelLocked
        mInitialized = value.mInitialized
        SummaryReport = value.SummaryReport
        mTempCurrentPaperCordForOneInch = value.mTempCurrentPaperCordForOneInch
        mTempCurrentTextSizeInInch = value.mTempCurrentTextSizeInInch
        mTempCurrentArrowSizeInInch = value.mTempCurrentArrowSizeInInch
        mTempCurrentLineThicknessInInch = value.mTempCurrentLineThicknessInInch
        PrefUnits = value.PrefUnits
        CordFactorForDx = value.CordFactorForDx
        MeshTriangleCount = value.MeshTriangleCount
        CurrentMouseTool = value.CurrentMouseTool
        PreviousTool = value.PreviousTool
        DisplayOpts3D = value.DisplayOpts3D
        CurrentDrawScale = value.CurrentDrawScale
        CurrentPaperCordForOneInch = value.CurrentPaperCordForOneInch
        CurrentTextSizeInInch = value.CurrentTextSizeInInch
        CurrentArrowSizeInInch = value.CurrentArrowSizeInInch
        CurrentLineThicknessInInch = value.CurrentLineThicknessInInch
        CurrentTextOffset = value.CurrentTextOffset
        CurrDimLineProps = value.CurrDimLineProps
        MaximumArrowSizeFactor = value.MaximumArrowSizeFactor
        MaximumLineThicknessFactor = value.MaximumLineThicknessFactor
        MaximumTextSizeFactor = value.MaximumTextSizeFactor
        Tol = value.Tol
        AppPath = value.AppPath
        TempPath = value.TempPath
        DataPath = value.DataPath
        ImagesPath = value.ImagesPath
        HelpPath = value.HelpPath
        ResurcePath = value.ResurcePath
        UndoList = value.UndoList
        RedoList = value.RedoList
        DisplayForm = value.DisplayForm
        GraphicViewer = value.GraphicViewer
        GraphicsPaper = value.GraphicsPaper
        OutputDevice = value.OutputDevice
        ViewSettings = value.ViewSettings
        ColorScale = value.ColorScale
        ItemsVisible = value.ItemsVisible
        ViewOptions = value.ViewOptions
    End Sub

End Class
End Namespace
