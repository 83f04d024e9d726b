' Sets up a form for editing 3D display settings: one material ("Main Material") with four colour
' channels, and four lights, each with its own colour channels. The m_Internal flag separates
' changes made by code from changes made by the user. Load fills the lists, refreshes the view and
' copies values into the controls, all with the flag raised. When the user moves sliders, ticks
' the check box or edits the text boxes, ReadDataFromControls runs; when the user picks a
' different light or colour, UpdateLightItem runs. The two toolbar buttons switch the mouse tool
' both in xApp.App and on this form.
Imports ZENLELIX.LorvoLix.Gr3D
Imports ZENLELIX.LorvoLix.Common

<Global.ZENLELIX.ZENLELIXCommon.cClassID("243323ee-12be-4a0e-ae55-10f84c6530a8")> _
Public Class fEdit3DSettings
    ''' <summary>
    ''' Lists the same four channels, in the same order, as the strings loaded into cboEnvItem and
    ''' cboLightColor.
    ''' </summary>
    Enum eColorTypes
        Ambient
        Diffuse
        Specular
        Emmisive
    End Enum

    Private myModel As cGeometricModel
    Private orthoView As Int32 = 0
    Private aperAngle As Double

    Private myModelDisp As New cDisplaySettings
    ''' <summary>
    ''' While True, every change handler below returns at once, so controls filled by code do not
    ''' trigger a read-back and a refresh.
    ''' </summary>
    Private m_Internal As Boolean = False
    ''' <summary>
    ''' Starts as Camera; only the toolbar handlers change it afterwards.
    ''' </summary>
    Private myCurrentMouseTool As DX.MouseToolTypes = DX.MouseToolTypes.Camera

    Private Sub fEdit3DSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Setting SelectedIndex inside InitializeForm raises SelectedIndexChanged, so the flag
        ' must already be True before that call.
        m_Internal = True
        InitializeForm()
        Refresh3DModelView()
        UpdateControls()
        m_Internal = False
    End Sub

    Private Sub InitializeForm()
        cboEnv.Items.Clear()
        cboEnv.Items.AddRange(New String() {"Main Material"})
        cboEnv.SelectedIndex = 0

        cboEnvItem.Items.Clear()
        cboEnvItem.Items.AddRange(New String() {"Ambient", "Diffuse", "Specular", "Emmisive"})
        cboEnvItem.SelectedIndex = 0

        cboLight.Items.Clear()
        cboLight.Items.AddRange(New String() {"Ambient1", "Ambient2", "Point1", "Point2"})
        cboLight.SelectedIndex = 0


        cboLightColor.Items.Clear()
        cboLightColor.Items.AddRange(New String() {"Ambient", "Diffuse", "Specular", "Emmisive"})
        cboLightColor.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Clears m_Internal on exit even if the caller had set it; in Load this is harmless only
    ''' because UpdateControls is the last step before the flag is cleared anyway.
    ''' </summary>
    Private Sub UpdateControls()
        m_Internal = True
        UpdateEnvironItem()
        UpdateLightItem()
        m_Internal = False
    End Sub

    Private Sub UpdateEnvironItem()
      
    End Sub

    Private Sub UpdateLightItem()
       
    End Sub

    ''' <summary>
    ''' Reads the light values first, then the environment values, and refreshes the view once after
    ''' both.
    ''' </summary>
    Private Sub ReadDataFromControls()
        ReadLightItem()
        ReadEnvironItem()
        Refresh3DModelView()
    End Sub

    Private Sub ReadEnvironItem()

    End Sub

    Private Sub ReadLightItem()
       
    End Sub

    Private Sub Refresh3DModelView()
        
    End Sub

    Private Sub UpdateModelAndView()
      

    End Sub

    Public Sub RefreshView(ByVal inRest As Boolean)
        Refresh3DModelView()
    End Sub

    Private Sub picStack3D_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pic3D.MouseDown
        
    End Sub

    ''' <summary>
    ''' Gives the picture box focus on hover so that it receives MouseWheel events, which WinForms
    ''' sends to the focused control.
    ''' </summary>
    Private Sub picStack3D_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pic3D.MouseEnter
        pic3D.Focus()
    End Sub

    Private Sub picMod3D_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pic3D.MouseMove
       
    End Sub

    Private Sub picStack3D_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pic3D.MouseUp
        
    End Sub

    Public Sub Load3D()
       
    End Sub

    Private Sub picMod3D_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pic3D.MouseWheel
        
    End Sub

    Private Sub picMod3D_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pic3D.MouseClick

    End Sub

    Private Sub picStack3D_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pic3D.Paint

    End Sub
    ''' <summary>
    ''' Changing which light or colour is selected only loads that item into the controls; it writes
    ''' nothing back.
    ''' </summary>
    Private Sub cboLight_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLight.SelectedIndexChanged
        If m_Internal Then Exit Sub
        UpdateLightItem()
    End Sub

    Private Sub cboLightColor_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLightColor.SelectedIndexChanged
        If m_Internal Then Exit Sub
        UpdateLightItem()
    End Sub

    ''' <summary>
    ''' One handler serves the R, G and B sliders; any of them triggers a full read and refresh.
    ''' </summary>
    Private Sub sldLightR_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sldLightR.Scroll, sldLightB.Scroll, sldLightG.Scroll
        If m_Internal Then Exit Sub
        ReadDataFromControls()
    End Sub

    Private Sub chkLight_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLight.CheckedChanged
        If m_Internal Then Exit Sub
        ReadDataFromControls()
    End Sub

    ''' <summary>
    ''' Shared by six text boxes, so each keystroke in any of them triggers a full read and refresh.
    ''' </summary>
    Private Sub txtPosition_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDirection.TextChanged, txtFallOff.TextChanged, txtInAngle.TextChanged, txtOutAngle.TextChanged, txtPosition.TextChanged, txtRange.TextChanged
        If m_Internal Then Exit Sub
        ReadDataFromControls()
    End Sub

    Private Sub sldEnvR_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sldEnvR.Scroll, sldEnvB.Scroll, sldEnvG.Scroll
        If m_Internal Then Exit Sub
        ReadDataFromControls()
    End Sub

    Private Sub tsCamera_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsCamera.Click
        ' Saves the app-wide tool before overwriting it. The string name on xApp.App and the local
        ' enum value are set together so the two stay in step.
        xApp.App.PreviousTool = xApp.App.CurrentMouseTool
        xApp.App.CurrentMouseTool = "Camera"
        myCurrentMouseTool = DX.MouseToolTypes.Camera
    End Sub

    Private Sub tsSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsSelect.Click
        xApp.App.PreviousTool = xApp.App.CurrentMouseTool
        xApp.App.CurrentMouseTool = "Pointer"
        myCurrentMouseTool = DX.MouseToolTypes.Pointer
    End Sub
End Class
