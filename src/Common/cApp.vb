' Holds application-wide state: the open model file's details, folder paths, drawing scale and
' size settings, display objects and the undo/redo operation lists. Persistence is split into
' WriteSelf and ReadSelf, which must keep the same field order: class version, base-class data,
' then three unit names. On reading, if the stored database units differ from the current model's,
' the object model is replaced with one built on the stored units and the application's unit
' objects are rebuilt from it. RemoveFromUndo and RemoveFromRedo move a single operation from one
' list to the other.
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Gr2D
Imports ZENLELIX.LorvoLix.Gr3D
Imports ZENLELIX.LorvoLix.UI
Imports ZENLELIX.LorvoLix.Reports

Namespace Common
<ZENLELIX.ZENLELIXCommon.cClassID("03be7418-8d75-448d-a21f-aec986dad12d")> _
Partial Public Class cApp
    Inherits cBaseObject

    ''' <summary>
    ''' Written by WriteSelf; ReadSelf rejects a stored version that is 0 or less or greater than
    ''' this value.
    ''' </summary>
    Const s_ClassVersion As Int32 = 1

    Public ReportLogoFile As String
    Private m_InitializeModelDependentItems As Boolean

    Public ModelOpen As Boolean
    Public ModelFileOpened As Boolean
    Public ModelFileName As String
    Public ModelFileTitle As String
    Public ModelFileExt As String
    Public ModelName As String
    Public ModelFileNumber As Integer
    Public ModelFileBackUpName As String
    Public ModelHasChanged As Boolean
    Public FromExitingModel As Boolean
    Public ModelLocked As Boolean
    Private mInitialized As Boolean
    Public SummaryReport As Boolean

    Private mTempCurrentPaperCordForOneInch As Double
    Private mTempCurrentTextSizeInInch As Double
    Private mTempCurrentArrowSizeInInch As Double
    Private mTempCurrentLineThicknessInInch As Double

    Public PrefUnits As sDetPrefUnits
    Public CordFactorForDx As Double
    Public MeshTriangleCount As Integer


    Public CurrentMouseTool As String
    Public PreviousTool As String

    Public DisplayOpts3D As cDisplaySettings

    Public CurrentDrawScale As Double
    Public CurrentPaperCordForOneInch As Double
    Public CurrentTextSizeInInch As Double
    Public CurrentArrowSizeInInch As Double
    Public CurrentLineThicknessInInch As Double
    Public CurrentTextOffset As Double
    Public CurrDimLineProps As sDimLineProps
    Public MaximumArrowSizeFactor As Double
    Public MaximumLineThicknessFactor As Double
    Public MaximumTextSizeFactor As Double

    Public Tol As sTolerences
    '
    Public AppPath As String
    Public TempPath As String
    Public DataPath As String
    Public ImagesPath As String
    Public HelpPath As String
    Public ResurcePath As String
    '
    Public UndoList As cOperations
    Public RedoList As cOperations

    Public DisplayForm As iInteractiveDisplayForm
    Public GraphicViewer As ZENLELIX.LorvoLix.Gr2D.cGraphicViewerGDI
    Public GraphicsPaper As System.Drawing.Graphics
    Public OutputDevice As OutputDevices
    Public ViewSettings As cViewSettings
    Public ColorScale As cColorScaleSet
    Public ItemsVisible As cItemVisibility
    Public ViewOptions As cViewOptions


    Public Sub New()
        ' The parameterless form delegates to the Boolean overload with True.
        Me.New(True)
    End Sub
    Public Sub New(ByVal inName As String)
        Me.New()
        Me.Name = inName
    End Sub
    Protected Overrides Sub InitializeModelDependentItems()
        MyBase.InitializeModelDependentItems()
    End Sub
    Public Overrides Sub CheckSelf()
        MyBase.CheckSelf()
    End Sub
    Public Overrides Function Clone() As cModelBase
        Return New cApp(Me)
    End Function
    Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
        Dim lDatabaseUnitName As String = "kip-inch"
        Dim lUnits As String = "kip-inch"
        Dim lDesignCodeName = "ACI 318-08"
        Dim ClassVersion As Int32

        If stream Is Nothing Then Throw New cException(cException.eType.NullPassedAsArgument)

        With stream
            .ReadStart()
            ' The version must be read and checked before any other field, because it decides
            ' whether the remaining layout can be read at all.
            .Read("s_ClassVersion", ClassVersion)
            If ClassVersion <= 0 OrElse ClassVersion > s_ClassVersion Then
                Throw New cException(cException.eType.IncompatibleVersion)
            ElseIf ClassVersion <= 1 Then
                Call MyBase.ReadSelf(stream)
                .Read("DatabaseUnitName", lDatabaseUnitName)
                .Read("PresentUnitName", lUnits)
                .Read("DesignCodeUnitName", lDesignCodeName)


                Dim lReadInUnits As cUnits
                Dim lAppUnits As cUnits

                ' Both start from the current model's DatabaseUnits; lReadInUnits stays as that
                ' baseline, while lAppUnits is then given the length and force named in the file.
                lReadInUnits = New cUnits(CType(xApplication.ObjectModel, cModel).DatabaseUnits)
                lAppUnits = New cUnits(CType(xApplication.ObjectModel, cModel).DatabaseUnits)

                ' Only the exact name "N-mm" selects newtons and millimetres; every other name,
                ' including the default, selects kips and inches.
                Select Case lDatabaseUnitName
                    Case "N-mm"
                        lAppUnits.Length = cUnits.eLength.Mm
                        lAppUnits.Force = cUnits.eForce.N
                    Case Else
                        lAppUnits.Length = cUnits.eLength.Inch
                        lAppUnits.Force = cUnits.eForce.Kip
                End Select

                ' Temperature is never changed on lAppUnits, so in practice only a length or force
                ' difference triggers the switch, e.g. a kip-inch model reading "N-mm" (Inch vs
                ' Mm).
                If lReadInUnits.Length <> lAppUnits.Length _
                    Or lReadInUnits.Force <> lAppUnits.Force _
                    Or lReadInUnits.Temperature <> lAppUnits.Temperature Then
                    ' The new object model is installed first, because the present and database
                    ' units on the next lines are built from it, and the unit factors are
                    ' recalculated last.
                    xApplication.ProgramControl.SetNewObjectModel(lAppUnits)
                    xApp.PresentUnits = New cUnits(CType(xApplication.ObjectModel, cModel).DatabaseUnits)
                    xApp.DatabaseUnits = New cUnits(CType(xApplication.ObjectModel, cModel).DatabaseUnits)
                    xApp.WorkUnits.CalculateUnitsFactors()
                End If

            Else
                Throw New cException(cException.eType.IncompatibleVersion)
            End If
            .ReadEnd()
        End With

    End Sub
    Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
        Dim lDatabaseUnitName As String
        Dim lUnits As String

        If stream Is Nothing Then Throw New cException(cException.eType.NullPassedAsArgument)

        With stream
            ' The start marker carries the runtime type name.
            .WriteStart(Me.GetType.ToString)
            .Write("s_ClassVersion", s_ClassVersion)
            MyBase.WriteSelf(stream)

            lDatabaseUnitName = xApp.DatabaseUnits.Force.ToString & "-" & xApp.DatabaseUnits.Length.ToString
            ' The present-unit name is also derived from DatabaseUnits, so both stored names are
            ' the same, e.g. "Kip-Inch".
            lUnits = xApp.DatabaseUnits.Force.ToString & "-" & xApp.DatabaseUnits.Length.ToString
            .Write("DatabaseUnitName", lDatabaseUnitName)
            .Write("PresentUnitName", lUnits)
            ' A fixed text keeps the third field in the layout that ReadSelf expects.
            .Write("DesignCodeUnitName", "Not Used")
            .WriteEnd()
        End With

    End Sub

    Public Sub RemoveFromUndo(inIndex As Integer)
        ' The operation is read by index and appended to the end of RedoList before it is removed,
        ' so it must be fetched while inIndex still points at it.
        Me.RedoList.Add(Me.UndoList(inIndex))
        Me.UndoList.Remove(inIndex)
    End Sub

    Public Sub RemoveFromRedo(inIndex As Integer)
        ' Mirrors RemoveFromUndo: the operation goes to the end of UndoList, then leaves RedoList.
        Me.UndoList.Add(Me.RedoList(inIndex))
        Me.RedoList.Remove(inIndex)
    End Sub

End Class
End Namespace
