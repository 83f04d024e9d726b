Imports System.Windows.Forms
Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fEdit3DSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fEdit3DSettings))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tsSelect = New System.Windows.Forms.ToolStripButton()
        Me.tsCamera = New System.Windows.Forms.ToolStripButton()
        Me.tsZoomIn = New System.Windows.Forms.ToolStripButton()
        Me.tsZoomOut = New System.Windows.Forms.ToolStripButton()
        Me.tsPan = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsReset = New System.Windows.Forms.ToolStripButton()
        Me.pic3D = New System.Windows.Forms.PictureBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cboObjItem = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.picObj = New System.Windows.Forms.PictureBox()
        Me.sldObjB = New System.Windows.Forms.TrackBar()
        Me.sldObjG = New System.Windows.Forms.TrackBar()
        Me.sldObjR = New System.Windows.Forms.TrackBar()
        Me.cboObject = New System.Windows.Forms.ComboBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cboEnvItem = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.picEnv = New System.Windows.Forms.PictureBox()
        Me.sldEnvB = New System.Windows.Forms.TrackBar()
        Me.sldEnvG = New System.Windows.Forms.TrackBar()
        Me.sldEnvR = New System.Windows.Forms.TrackBar()
        Me.cboEnv = New System.Windows.Forms.ComboBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.txtFallOff = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtOutAngle = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtInAngle = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtRange = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtDirection = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtPosition = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.cboLight = New System.Windows.Forms.ComboBox()
        Me.chkLight = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.picLightColor = New System.Windows.Forms.PictureBox()
        Me.sldLightB = New System.Windows.Forms.TrackBar()
        Me.sldLightG = New System.Windows.Forms.TrackBar()
        Me.sldLightR = New System.Windows.Forms.TrackBar()
        Me.cboLightColor = New System.Windows.Forms.ComboBox()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.pic3D, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.picObj, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sldObjB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sldObjG, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sldObjR, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        CType(Me.picEnv, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sldEnvB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sldEnvG, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sldEnvR, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        CType(Me.picLightColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sldLightB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sldLightG, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sldLightR, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ToolStrip1.AutoSize = False
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsSelect, Me.tsCamera, Me.tsZoomIn, Me.tsZoomOut, Me.tsPan, Me.ToolStripSeparator1, Me.tsReset})
        Me.ToolStrip1.Location = New System.Drawing.Point(444, 9)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(310, 25)
        Me.ToolStrip1.TabIndex = 15
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tsSelect
        '
        Me.tsSelect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsSelect.Image = CType(resources.GetObject("tsSelect.Image"), System.Drawing.Image)
        Me.tsSelect.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsSelect.Name = "tsSelect"
        Me.tsSelect.Size = New System.Drawing.Size(23, 22)
        Me.tsSelect.Text = "ToolStripButton1"
        '
        'tsCamera
        '
        Me.tsCamera.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsCamera.Image = CType(resources.GetObject("tsCamera.Image"), System.Drawing.Image)
        Me.tsCamera.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsCamera.Name = "tsCamera"
        Me.tsCamera.Size = New System.Drawing.Size(23, 22)
        Me.tsCamera.Text = "ToolStripButton2"
        '
        'tsZoomIn
        '
        Me.tsZoomIn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsZoomIn.Image = CType(resources.GetObject("tsZoomIn.Image"), System.Drawing.Image)
        Me.tsZoomIn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsZoomIn.Name = "tsZoomIn"
        Me.tsZoomIn.Size = New System.Drawing.Size(23, 22)
        Me.tsZoomIn.Text = "ToolStripButton1"
        '
        'tsZoomOut
        '
        Me.tsZoomOut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsZoomOut.Image = CType(resources.GetObject("tsZoomOut.Image"), System.Drawing.Image)
        Me.tsZoomOut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsZoomOut.Name = "tsZoomOut"
        Me.tsZoomOut.Size = New System.Drawing.Size(23, 22)
        Me.tsZoomOut.Text = "ToolStripButton2"
        '
        'tsPan
        '
        Me.tsPan.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsPan.Image = CType(resources.GetObject("tsPan.Image"), System.Drawing.Image)
        Me.tsPan.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsPan.Name = "tsPan"
        Me.tsPan.Size = New System.Drawing.Size(23, 22)
        Me.tsPan.Text = "ToolStripButton3"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'tsReset
        '
        Me.tsReset.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsReset.Image = CType(resources.GetObject("tsReset.Image"), System.Drawing.Image)
        Me.tsReset.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsReset.Name = "tsReset"
        Me.tsReset.Size = New System.Drawing.Size(23, 22)
        Me.tsReset.Text = "ToolStripButton4"
        '
        'pic3D
        '
        Me.pic3D.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pic3D.BackColor = System.Drawing.Color.White
        Me.pic3D.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pic3D.Location = New System.Drawing.Point(445, 41)
        Me.pic3D.Name = "pic3D"
        Me.pic3D.Size = New System.Drawing.Size(309, 376)
        Me.pic3D.TabIndex = 16
        Me.pic3D.TabStop = False
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(355, 394)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 18
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(274, 394)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 17
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnSave.Location = New System.Drawing.Point(12, 394)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 23)
        Me.btnSave.TabIndex = 17
        Me.btnSave.Text = "Save..."
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cboObjItem)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.picObj)
        Me.GroupBox1.Controls.Add(Me.sldObjB)
        Me.GroupBox1.Controls.Add(Me.sldObjG)
        Me.GroupBox1.Controls.Add(Me.sldObjR)
        Me.GroupBox1.Controls.Add(Me.cboObject)
        Me.GroupBox1.Location = New System.Drawing.Point(11, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(209, 166)
        Me.GroupBox1.TabIndex = 19
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Object "
        '
        'cboObjItem
        '
        Me.cboObjItem.FormattingEnabled = True
        Me.cboObjItem.Location = New System.Drawing.Point(16, 49)
        Me.cboObjItem.Name = "cboObjItem"
        Me.cboObjItem.Size = New System.Drawing.Size(122, 21)
        Me.cboObjItem.TabIndex = 8
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(13, 132)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(28, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Blue"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 107)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(36, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Green"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 83)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(27, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Red"
        '
        'picObj
        '
        Me.picObj.Location = New System.Drawing.Point(144, 49)
        Me.picObj.Name = "picObj"
        Me.picObj.Size = New System.Drawing.Size(48, 21)
        Me.picObj.TabIndex = 4
        Me.picObj.TabStop = False
        '
        'sldObjB
        '
        Me.sldObjB.AutoSize = False
        Me.sldObjB.Location = New System.Drawing.Point(58, 132)
        Me.sldObjB.Maximum = 255
        Me.sldObjB.Name = "sldObjB"
        Me.sldObjB.Size = New System.Drawing.Size(134, 28)
        Me.sldObjB.TabIndex = 3
        Me.sldObjB.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'sldObjG
        '
        Me.sldObjG.AutoSize = False
        Me.sldObjG.Location = New System.Drawing.Point(58, 107)
        Me.sldObjG.Maximum = 255
        Me.sldObjG.Name = "sldObjG"
        Me.sldObjG.Size = New System.Drawing.Size(134, 28)
        Me.sldObjG.TabIndex = 2
        Me.sldObjG.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'sldObjR
        '
        Me.sldObjR.AutoSize = False
        Me.sldObjR.Location = New System.Drawing.Point(58, 83)
        Me.sldObjR.Maximum = 255
        Me.sldObjR.Name = "sldObjR"
        Me.sldObjR.Size = New System.Drawing.Size(134, 28)
        Me.sldObjR.TabIndex = 1
        Me.sldObjR.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'cboObject
        '
        Me.cboObject.FormattingEnabled = True
        Me.cboObject.Location = New System.Drawing.Point(16, 22)
        Me.cboObject.Name = "cboObject"
        Me.cboObject.Size = New System.Drawing.Size(176, 21)
        Me.cboObject.TabIndex = 0
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cboEnvItem)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.picEnv)
        Me.GroupBox2.Controls.Add(Me.sldEnvB)
        Me.GroupBox2.Controls.Add(Me.sldEnvG)
        Me.GroupBox2.Controls.Add(Me.sldEnvR)
        Me.GroupBox2.Controls.Add(Me.cboEnv)
        Me.GroupBox2.Location = New System.Drawing.Point(228, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(209, 166)
        Me.GroupBox2.TabIndex = 22
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Environment"
        '
        'cboEnvItem
        '
        Me.cboEnvItem.FormattingEnabled = True
        Me.cboEnvItem.Location = New System.Drawing.Point(16, 49)
        Me.cboEnvItem.Name = "cboEnvItem"
        Me.cboEnvItem.Size = New System.Drawing.Size(122, 21)
        Me.cboEnvItem.TabIndex = 9
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(13, 132)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(28, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Blue"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(13, 107)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(36, 13)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "Green"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(13, 83)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(27, 13)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "Red"
        '
        'picEnv
        '
        Me.picEnv.Location = New System.Drawing.Point(144, 49)
        Me.picEnv.Name = "picEnv"
        Me.picEnv.Size = New System.Drawing.Size(48, 21)
        Me.picEnv.TabIndex = 4
        Me.picEnv.TabStop = False
        '
        'sldEnvB
        '
        Me.sldEnvB.AutoSize = False
        Me.sldEnvB.Location = New System.Drawing.Point(58, 132)
        Me.sldEnvB.Maximum = 255
        Me.sldEnvB.Name = "sldEnvB"
        Me.sldEnvB.Size = New System.Drawing.Size(134, 28)
        Me.sldEnvB.TabIndex = 3
        Me.sldEnvB.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'sldEnvG
        '
        Me.sldEnvG.AutoSize = False
        Me.sldEnvG.Location = New System.Drawing.Point(58, 107)
        Me.sldEnvG.Maximum = 255
        Me.sldEnvG.Name = "sldEnvG"
        Me.sldEnvG.Size = New System.Drawing.Size(134, 28)
        Me.sldEnvG.TabIndex = 2
        Me.sldEnvG.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'sldEnvR
        '
        Me.sldEnvR.AutoSize = False
        Me.sldEnvR.Location = New System.Drawing.Point(58, 83)
        Me.sldEnvR.Maximum = 255
        Me.sldEnvR.Name = "sldEnvR"
        Me.sldEnvR.Size = New System.Drawing.Size(134, 28)
        Me.sldEnvR.TabIndex = 1
        Me.sldEnvR.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'cboEnv
        '
        Me.cboEnv.FormattingEnabled = True
        Me.cboEnv.Location = New System.Drawing.Point(16, 22)
        Me.cboEnv.Name = "cboEnv"
        Me.cboEnv.Size = New System.Drawing.Size(122, 21)
        Me.cboEnv.TabIndex = 0
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.txtFallOff)
        Me.GroupBox3.Controls.Add(Me.Label15)
        Me.GroupBox3.Controls.Add(Me.txtOutAngle)
        Me.GroupBox3.Controls.Add(Me.Label14)
        Me.GroupBox3.Controls.Add(Me.txtInAngle)
        Me.GroupBox3.Controls.Add(Me.Label13)
        Me.GroupBox3.Controls.Add(Me.txtRange)
        Me.GroupBox3.Controls.Add(Me.Label12)
        Me.GroupBox3.Controls.Add(Me.txtDirection)
        Me.GroupBox3.Controls.Add(Me.Label11)
        Me.GroupBox3.Controls.Add(Me.txtPosition)
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Controls.Add(Me.cboLight)
        Me.GroupBox3.Controls.Add(Me.chkLight)
        Me.GroupBox3.Controls.Add(Me.Label7)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.picLightColor)
        Me.GroupBox3.Controls.Add(Me.sldLightB)
        Me.GroupBox3.Controls.Add(Me.sldLightG)
        Me.GroupBox3.Controls.Add(Me.sldLightR)
        Me.GroupBox3.Controls.Add(Me.cboLightColor)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 184)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(425, 186)
        Me.GroupBox3.TabIndex = 23
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Light"
        '
        'txtFallOff
        '
        Me.txtFallOff.Location = New System.Drawing.Point(308, 151)
        Me.txtFallOff.Name = "txtFallOff"
        Me.txtFallOff.Size = New System.Drawing.Size(100, 20)
        Me.txtFallOff.TabIndex = 11
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(213, 154)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(40, 13)
        Me.Label15.TabIndex = 10
        Me.Label15.Text = "Fall Off"
        '
        'txtOutAngle
        '
        Me.txtOutAngle.Location = New System.Drawing.Point(308, 125)
        Me.txtOutAngle.Name = "txtOutAngle"
        Me.txtOutAngle.Size = New System.Drawing.Size(100, 20)
        Me.txtOutAngle.TabIndex = 11
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(213, 128)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(66, 13)
        Me.Label14.TabIndex = 10
        Me.Label14.Text = "Outter Angle"
        '
        'txtInAngle
        '
        Me.txtInAngle.Location = New System.Drawing.Point(308, 99)
        Me.txtInAngle.Name = "txtInAngle"
        Me.txtInAngle.Size = New System.Drawing.Size(100, 20)
        Me.txtInAngle.TabIndex = 11
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(213, 102)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(61, 13)
        Me.Label13.TabIndex = 10
        Me.Label13.Text = "Inner Angle"
        '
        'txtRange
        '
        Me.txtRange.Location = New System.Drawing.Point(308, 74)
        Me.txtRange.Name = "txtRange"
        Me.txtRange.Size = New System.Drawing.Size(100, 20)
        Me.txtRange.TabIndex = 11
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(213, 77)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(39, 13)
        Me.Label12.TabIndex = 10
        Me.Label12.Text = "Range"
        '
        'txtDirection
        '
        Me.txtDirection.Location = New System.Drawing.Point(308, 50)
        Me.txtDirection.Name = "txtDirection"
        Me.txtDirection.Size = New System.Drawing.Size(100, 20)
        Me.txtDirection.TabIndex = 11
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(213, 53)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(85, 13)
        Me.Label11.TabIndex = 10
        Me.Label11.Text = "Direction (x, y, z)"
        '
        'txtPosition
        '
        Me.txtPosition.Location = New System.Drawing.Point(308, 24)
        Me.txtPosition.Name = "txtPosition"
        Me.txtPosition.Size = New System.Drawing.Size(100, 20)
        Me.txtPosition.TabIndex = 11
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(213, 27)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(86, 13)
        Me.Label10.TabIndex = 10
        Me.Label10.Text = "Position (X, Y, Z)"
        '
        'cboLight
        '
        Me.cboLight.FormattingEnabled = True
        Me.cboLight.Location = New System.Drawing.Point(15, 19)
        Me.cboLight.Name = "cboLight"
        Me.cboLight.Size = New System.Drawing.Size(122, 21)
        Me.cboLight.TabIndex = 9
        '
        'chkLight
        '
        Me.chkLight.AutoSize = True
        Me.chkLight.Location = New System.Drawing.Point(143, 19)
        Me.chkLight.Name = "chkLight"
        Me.chkLight.Size = New System.Drawing.Size(40, 17)
        Me.chkLight.TabIndex = 8
        Me.chkLight.Text = "On"
        Me.chkLight.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 130)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(28, 13)
        Me.Label7.TabIndex = 7
        Me.Label7.Text = "Blue"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 105)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(36, 13)
        Me.Label8.TabIndex = 6
        Me.Label8.Text = "Green"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 81)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(27, 13)
        Me.Label9.TabIndex = 5
        Me.Label9.Text = "Red"
        '
        'picLightColor
        '
        Me.picLightColor.Location = New System.Drawing.Point(143, 54)
        Me.picLightColor.Name = "picLightColor"
        Me.picLightColor.Size = New System.Drawing.Size(48, 21)
        Me.picLightColor.TabIndex = 4
        Me.picLightColor.TabStop = False
        '
        'sldLightB
        '
        Me.sldLightB.AutoSize = False
        Me.sldLightB.Location = New System.Drawing.Point(57, 130)
        Me.sldLightB.Maximum = 255
        Me.sldLightB.Name = "sldLightB"
        Me.sldLightB.Size = New System.Drawing.Size(134, 28)
        Me.sldLightB.TabIndex = 3
        Me.sldLightB.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'sldLightG
        '
        Me.sldLightG.AutoSize = False
        Me.sldLightG.Location = New System.Drawing.Point(57, 105)
        Me.sldLightG.Maximum = 255
        Me.sldLightG.Name = "sldLightG"
        Me.sldLightG.Size = New System.Drawing.Size(134, 28)
        Me.sldLightG.TabIndex = 2
        Me.sldLightG.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'sldLightR
        '
        Me.sldLightR.AutoSize = False
        Me.sldLightR.Location = New System.Drawing.Point(57, 81)
        Me.sldLightR.Maximum = 255
        Me.sldLightR.Name = "sldLightR"
        Me.sldLightR.Size = New System.Drawing.Size(134, 28)
        Me.sldLightR.TabIndex = 1
        Me.sldLightR.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'cboLightColor
        '
        Me.cboLightColor.FormattingEnabled = True
        Me.cboLightColor.Location = New System.Drawing.Point(15, 54)
        Me.cboLightColor.Name = "cboLightColor"
        Me.cboLightColor.Size = New System.Drawing.Size(122, 21)
        Me.cboLightColor.TabIndex = 0
        '
        'fEdit3DSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(763, 429)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.pic3D)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "fEdit3DSettings"
        Me.Text = "3D  Viw Setings"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.pic3D, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.picObj, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sldObjB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sldObjG, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sldObjR, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.picEnv, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sldEnvB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sldEnvG, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sldEnvR, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.picLightColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sldLightB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sldLightG, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sldLightR, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tsSelect As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsCamera As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsZoomIn As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsZoomOut As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsPan As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsReset As System.Windows.Forms.ToolStripButton
    Friend WithEvents pic3D As System.Windows.Forms.PictureBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents picObj As System.Windows.Forms.PictureBox
    Friend WithEvents sldObjB As System.Windows.Forms.TrackBar
    Friend WithEvents sldObjG As System.Windows.Forms.TrackBar
    Friend WithEvents sldObjR As System.Windows.Forms.TrackBar
    Friend WithEvents cboObject As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents picEnv As System.Windows.Forms.PictureBox
    Friend WithEvents sldEnvB As System.Windows.Forms.TrackBar
    Friend WithEvents sldEnvG As System.Windows.Forms.TrackBar
    Friend WithEvents sldEnvR As System.Windows.Forms.TrackBar
    Friend WithEvents cboEnv As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents chkLight As System.Windows.Forms.CheckBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents picLightColor As System.Windows.Forms.PictureBox
    Friend WithEvents sldLightB As System.Windows.Forms.TrackBar
    Friend WithEvents sldLightG As System.Windows.Forms.TrackBar
    Friend WithEvents sldLightR As System.Windows.Forms.TrackBar
    Friend WithEvents cboLightColor As System.Windows.Forms.ComboBox
    Friend WithEvents txtFallOff As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtOutAngle As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtInAngle As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtRange As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtDirection As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtPosition As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cboLight As System.Windows.Forms.ComboBox
    Friend WithEvents cboObjItem As System.Windows.Forms.ComboBox
    Friend WithEvents cboEnvItem As System.Windows.Forms.ComboBox
End Class
