''' <summary>The library's dialogs, shown modal as the example host shows them.</summary>
Public Class DialogsTests

    ''' <summary>Shows inForm modal; once it is up, runs inAction and clicks the button inButton (Abort if that leaves
    ''' it open). An error in either is thrown here once the dialog has closed.</summary>
    Private Shared Function ShowAndClick(ByVal inForm As Form, ByVal inButton As String, Optional ByVal inAction As Action = Nothing) As DialogResult
        Dim failure As Exception = Nothing
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   t.Stop()
                                   Try
                                       If inAction IsNot Nothing Then inAction()
                                       CType(inForm.Controls.Find(inButton, True)(0), Button).PerformClick()
                                   Catch ex As Exception
                                       failure = ex
                                   End Try
                                   ' A button that sets no result, or a failed action, would leave the dialog open.
                                   If inForm.DialogResult = DialogResult.None Then inForm.DialogResult = DialogResult.Abort
                               End Sub
            t.Start()
            ShowAndClick = inForm.ShowDialog()
        End Using
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Function

    <Fact>
    Public Sub Edit3DSettingsFillsCombosSetsMouseToolAndClosesWithOKOrCancel()
        StartupTests.StartApp()
        Using f As New fEdit3DSettings()
            Dim counts As New List(Of Integer)
            Dim tools As New List(Of String)
            Assert.Equal(DialogResult.OK, ShowAndClick(f, "btnOK",
                Sub()
                    For Each aName As String In New String() {"cboEnv", "cboEnvItem", "cboLight", "cboLightColor"}
                        counts.Add(CType(f.Controls.Find(aName, True)(0), ComboBox).Items.Count)
                    Next
                    Dim bar As ToolStrip = CType(f.Controls.Find("ToolStrip1", True)(0), ToolStrip)
                    bar.Items("tsSelect").PerformClick()
                    tools.Add(xApp.App.CurrentMouseTool)
                    bar.Items("tsCamera").PerformClick()
                    tools.Add(xApp.App.CurrentMouseTool)
                    tools.Add(xApp.App.PreviousTool)
                End Sub))
            Assert.Equal(New Integer() {1, 4, 4, 4}, counts)
            Assert.Equal(New String() {"Pointer", "Camera", "Pointer"}, tools)
            Assert.Equal(DialogResult.Cancel, ShowAndClick(f, "btnCancel"))
        End Using
    End Sub

    <Fact>
    Public Sub ShapeParamEditorClosesWithOKOrCancel()
        Using f As New fXSShapeParamEdior()
            Assert.Equal(DialogResult.OK, ShowAndClick(f, "cmdOK"))
            Assert.Equal(DialogResult.Cancel, ShowAndClick(f, "cmdCancel"))
        End Using
    End Sub

End Class
