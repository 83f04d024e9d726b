Namespace UI

Partial Public Class frmGRDrawControls
    Inherits System.Windows.Forms.Form

    Friend WithEvents flxMain As System.Windows.Forms.DataGridView
    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      If disposing Then
        If Not (components Is Nothing) Then
          components.Dispose()
        End If
      End If
      MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
      Me.flxMain = New System.Windows.Forms.DataGridView
      CType(Me.flxMain, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.SuspendLayout()
      '
      'frmGRDrawControls
      '
      Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
      Me.ClientSize = New System.Drawing.Size(264, 110)
      Me.Controls.Add(Me.flxMain)
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
      Me.KeyPreview = True
      Me.Name = "frmGRDrawControls"
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
      Me.Text = " Drawing Controls"
      Me.TopMost = True
      CType(Me.flxMain, System.ComponentModel.ISupportInitialize).EndInit()
      Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
