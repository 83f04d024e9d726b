' Holds the display options for a 3D view: mesh preferences, visibility flags, result settings and
' symbol sizes that depend on the database length unit. The constructor sets every default and
' keeps the starting mesh preferences in a private field. SetMeshPref swaps in one of five preset
' meshes, and ReSetMeshPref puts back the preferences saved by the constructor.
' GetObjectDisplayProps builds a fresh line and fill colour option on each call.
Imports System.Drawing
Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common

Namespace Gr3D

    <cClassIDAttribute("e0dfb5ec-dace-4eab-97c1-2318164fadd1")> _
    Public Class cDisplaySettings

        ''' <summary>
        ''' Per-object-type display options, sized to 26 slots in the constructor.
        ''' </summary>
        Private myObjTypeSettings() As cObjDisplayOpt
        Public DisplayedItem As ViewDisplayItemTypes = ViewDisplayItemTypes.None
        Public SelectionOption As ViewSelectionOptions = ViewSelectionOptions.All
        Public ModelViewType As ModelViewTypes = ModelViewTypes.Rendered
        Public ResultDisplayType As ResultDisplayTypes = ResultDisplayTypes.None
        Public VisibleEnities As cViewItemsShowHide
        Public MeshPrefs As cMeshPreferences
        Public Results As cResultDisplaySettings
        Private myMeshPrefBackup As cMeshPreferences

        Public UseDevelopedCords As Boolean
        Public UsePointColors As Boolean
        Public UseDXMesh As Boolean
        Public ShowColorScale As Boolean
        Public AutoAssignBend As Boolean
        Public AutoAssignReducer As Boolean
        Public Sizes As sDispObjSizes
        Public ShowConcrete As Boolean
        Public ShowAxis As Boolean
        Public ShowHRebars As Boolean
        Public ShowVRebars As Boolean
        Public ShowHoopBars As Boolean
        Public ShowGround As Boolean
        Public ShowMultiWidows As Boolean


        Public Sub New()
            MeshPrefs = New cMeshPreferences(0)
            MeshPrefs.MeshEtityType = eMeshEnitityTypes.Triangles
            ' Only the constructor assigns this field, so ReSetMeshPref always returns to the
            ' triangle-mesh preferences made just above, whatever SetMeshPref chose later.
            myMeshPrefBackup = MeshPrefs
            UseDevelopedCords = False
            UsePointColors = True
            UseDXMesh = True
            VisibleEnities = New cViewItemsShowHide
            Results = New cResultDisplaySettings
            DisplayedItem = ViewDisplayItemTypes.ObjectType
            ShowColorScale = False
            AutoAssignBend = True
            AutoAssignReducer = True
            ShowMultiWidows = False
            ShowConcrete = True
            ShowVRebars = False
            ShowHoopBars = False
            ShowGround = True
            ' Meters and centimeters get small symbol sizes, and all other units get larger ones.
            ' For example, the axis length is 12 in meters but 300 in any other unit.
            ' SlectedPipeDiaFactor is 1 in both cases.
            Select Case xApp.DBLengthUnit
                Case eLengthUnitType.Meters, eLengthUnitType.Centimeters
                    Sizes.ShrinkOffset = 3
                    Sizes.AxisLength = 12
                    Sizes.PointSymbSize = 2
                    Sizes.PointTextOffset = 3
                    Sizes.SegmentTextOffset = 3
                    Sizes.SlectedPipeDiaFactor = 1
                Case Else
                    Sizes.ShrinkOffset = 75
                    Sizes.AxisLength = 300
                    Sizes.PointSymbSize = 30
                    Sizes.PointTextOffset = 75
                    Sizes.SegmentTextOffset = 75
                    Sizes.SlectedPipeDiaFactor = 1
            End Select
            ' ReDim with an upper bound of 25 gives indices 0 to 25, so 26 elements.
            ReDim myObjTypeSettings(25)
            Dim myClr As Color
            myClr = Color.SteelBlue
            myClr = Color.FromArgb(255, 85, 150, 210)

        End Sub


        ''' <summary>
        ''' Each listed level replaces MeshPrefs with a new preset whose first argument rises from 8
        ''' (VeryCoarse) to 32 (Finest). A level not listed leaves MeshPrefs unchanged.
        ''' </summary>
        Public Sub SetMeshPref(ByVal inMeshLevel As MeshLevels)
            Select Case inMeshLevel
                Case MeshLevels.Coarse
                    MeshPrefs = New cMeshPreferences(12, 1, 24, 12, 24)
                Case MeshLevels.VeryFine
                    MeshPrefs = New cMeshPreferences(24, 2, 48, 24, 48)
                Case MeshLevels.Fine
                    MeshPrefs = New cMeshPreferences(16, 1, 36, 16, 36)
                Case MeshLevels.VeryCoarse
                    MeshPrefs = New cMeshPreferences(8, 1, 8, 8, 8)
                Case MeshLevels.Finest
                    MeshPrefs = New cMeshPreferences(32, 4, 64, 32, 64)
            End Select
        End Sub

        Public Sub ReSetMeshPref()
            MeshPrefs = myMeshPrefBackup
        End Sub

        ''' <summary>
        ''' Only fills in the two colours. The result is not stored in myObjTypeSettings.
        ''' </summary>
        Public Function GetObjectDisplayProps(ByVal inLineClr As Color, ByVal inFillClr As Color) As cObjDisplayOpt
            Dim myOpt As New cObjDisplayOpt
            myOpt.FillColor = inFillClr
            myOpt.LineColor = inLineClr
            Return myOpt
        End Function


        Public Sub AssignMaterial(ByVal inMod As Object, ByVal inObjType As Integer)
        End Sub

    End Class



End Namespace
