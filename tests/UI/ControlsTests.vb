Imports System.Reflection

''' <summary>The library's controls, each on a form under a display.</summary>
Public Class ControlsTests

    Private Shared Sub Raise(ByVal inCtl As Control, ByVal inWhat As String, ByVal inArgs As Object)
        ' The protected On method is looked up with a single parameter of exactly the runtime type
        ' of inArgs, such as KeyEventArgs for OnKeyDown. If no method matches, GetMethod returns
        ' Nothing and Invoke throws.
        inCtl.GetType().GetMethod(inWhat, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Type() {inArgs.GetType()}, Nothing).Invoke(inCtl, New Object() {inArgs})
    End Sub

    ''' <summary>Runs inOpen, which opens a modal window, and inAction once from a timer while it is open. If
    ''' inAction fails, the window is closed with Abort and the error is thrown here.</summary>
    Private Shared Sub WhileModal(ByVal inOpen As Action, ByVal inAction As Action)
        Dim failure As Exception = Nothing
        ' A forms Timer ticks on the UI thread through the message loop, which the modal window
        ' keeps running. Stop is called first so the action runs only once.
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   t.Stop()
                                   Try
                                       inAction()
                                   Catch ex As Exception
                                       failure = ex
                                       ' Setting DialogResult on the last open form closes the
                                       ' modal window, so inOpen returns instead of hanging the
                                       ' test.
                                       Application.OpenForms.Cast(Of Form)().Last().DialogResult = DialogResult.Abort
                                   End Try
                               End Sub
            t.Start()
            inOpen()
        End Using
        ' ExceptionDispatchInfo throws the captured exception again with its original stack trace,
        ' so an assert that fails inside the window fails the test here.
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    <Fact>
    Public Sub CalculatorControlTakesTypedValueOnEnterAndTheCalculatorResult()
        StartupTests.StartApp()
        Using host As New Form()
            Dim calc As New CalculatorControl()
            Dim changes As New List(Of String)
            Dim finished As New List(Of Double)
            ' ValueChanged hands over the value as a string, while UpdateFinished hands over a
            ' Double.
            AddHandler calc.ValueChanged, Sub(s, v) changes.Add(v)
            AddHandler calc.UpdateFinished, Sub(v) finished.Add(v)
            host.Controls.Add(calc)
            host.Show()
            calc.UnitType = cDisplayUnit.eType.LENGTH
            ' OldValue is the value the calculator window later shows in its input box.
            calc.OldValue = "2.5"
            ' Find searches all nested controls for the name txtValue.
            Dim txt As TextBox = CType(calc.Controls.Find("txtValue", True)(0), TextBox)
            txt.Focus()
            txt.Text = "4"
            ' Enter is sent through the protected OnKeyDown, and DoEvents then lets queued
            ' messages run before the checks.
            Raise(txt, "OnKeyDown", New KeyEventArgs(Keys.Enter))
            Application.DoEvents()
            Assert.Equal(New String() {"4"}, changes)
            Assert.Equal(New Double() {4.0}, finished)

            ' "..." opens the calculator on the value; its result replaces it.
            changes.Clear()
            Dim shownInput As String = Nothing
            ' The click opens the calculator modally. The action reads the input box, types "2*3"
            ' and presses OK.
            WhileModal(Sub() CType(calc.Controls.Find("btnShowCalc", True)(0), Button).PerformClick(),
                       Sub()
                           Dim f As Form = Application.OpenForms.Cast(Of Form)().Last()
                           Dim input As TextBox = f.Controls.OfType(Of TextBox)().First()
                           shownInput = input.Text
                           input.Text = "2*3"
                           f.Controls.OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
                       End Sub)
            Assert.Equal("2.5", shownInput)
            ' The result 6 replaces the text and raises exactly one ValueChanged.
            Assert.Equal("6", txt.Text)
            Assert.Equal(New String() {"6"}, changes)
        End Using
    End Sub

    <Fact>
    Public Sub PropertyGridShowsNamedSortedPropertiesAndTabWraps()
        StartupTests.StartApp()
        Using host As New Form()
            Dim grid As New ZENLELIXPropertyGrid With {.Dock = DockStyle.Fill}
            host.Controls.Add(grid)
            host.Show()
            grid.SelectedObject = New cShapeDrawProperties()
            Application.DoEvents()
            Dim cat As GridItem = grid.SelectedGridItem.Parent
            Assert.Equal("Parameters", cat.Label)
            Dim labels As String() = cat.GridItems.Cast(Of GridItem)().Select(Function(g) g.Label).ToArray()
            ' The labels are sorted alphabetically and spelled as the properties give them,
            ' "Transparancy" included.
            Assert.Equal(New String() {"Fill Color", "Filled", "Line Color", "Line Style", "Line Width", "Outlined", "Transparancy"}, labels)
            ' Item 4 is "Line Width", and its description is expected to equal its label.
            Assert.Equal("Line Width", cat.GridItems(4).PropertyDescriptor.Description)

            Dim keyPreview As MethodInfo = grid.GetType().GetMethod("ProcessKeyPreview", BindingFlags.NonPublic Or BindingFlags.Instance)
            ' &H100 is the Windows key-down message, so this message carries a Tab key press
            ' addressed to the grid.
            Dim tab As Object() = {Message.Create(grid.Handle, &H100, New IntPtr(Keys.Tab), IntPtr.Zero)}
            ' Item 5 is "Outlined". Tab moves on to "Transparancy" and is reported as handled; a
            ' second Tab on the last item wraps to "Fill Color".
            cat.GridItems(5).Select()
            Assert.True(CBool(keyPreview.Invoke(grid, tab)))
            Assert.Equal("Transparancy", grid.SelectedGridItem.Label)
            keyPreview.Invoke(grid, tab)
            Assert.Equal("Fill Color", grid.SelectedGridItem.Label)
        End Using
    End Sub

    <Fact>
    Public Sub ComboBoxDrawsEachItemsImageAndText()
        Using host As New Form(), icon As New Bitmap(16, 16), canvas As New Bitmap(120, 18)
            Using g As Graphics = Graphics.FromImage(icon)
                g.Clear(Color.Red)
            End Using
            Dim images As New ImageList With {.ImageSize = New Size(16, 16)}
            images.Images.Add(icon)
            Dim cbo As New UI.ZENLELIXComboBox With {.ImageList = images}
            cbo.Items.AddRange(New Object() {"Red", "Plain"})
            host.Controls.Add(cbo)
            host.Show()
            Using g As Graphics = Graphics.FromImage(canvas)
                g.Clear(Color.White)
                ' Item 0, "Red", is drawn into a 120 by 18 rectangle on the canvas.
                Raise(cbo, "OnDrawItem", New DrawItemEventArgs(g, cbo.Font, New Rectangle(0, 0, 120, 18), 0, DrawItemState.None))
            End Using
            ' Pixel (8, 8) is the centre of the 16 by 16 icon, so the image must be drawn at the
            ' left edge.
            Assert.Equal(Color.Red.ToArgb(), canvas.GetPixel(8, 8).ToArgb())
            Dim inked As Boolean = False
            ' Some ink between x = 19 and x = 60, right of the icon, shows that the text was drawn
            ' too.
            For x As Integer = 19 To 60
                For y As Integer = 0 To 17
                    If canvas.GetPixel(x, y).ToArgb() <> Color.White.ToArgb() Then inked = True
                Next
            Next
            Assert.True(inked)
        End Using
    End Sub

    <Fact>
    Public Sub GridEditorLocksListsAndLimitsColumns()
        StartupTests.StartApp()
        Using host As New Form With {.Width = 400, .Height = 300}
            Dim grid As New UI.ZENLELIXGridEditor With {.Width = 300, .Height = 200}
            host.Controls.Add(grid)
            host.Show()
            grid.InitializeStyle(UI.ZENLELIXGridEditorStyles.Normal)
            grid.AddColumns("Unit")
            grid.SetColumnWidths(80, 60)
            grid.SetEditableColumns(New Integer() {0, 0})
            grid.SetColComboList(2, New String() {"in", "mm"})
            grid.SetColDataLimits(1, 0, 100)
            grid.Rows.Add("Length", "5", "in")
            Application.DoEvents()
            ' The last column takes whatever width is left after a 2-pixel allowance, a 20-pixel
            ' row header and the two set widths. For example, a client width of 296 leaves 134.
            Assert.Equal(grid.ClientSize.Width - (2 + 20 + 80 + 60), grid.Columns(2).Width)

            ' The name column is locked.
            grid.CurrentCell = grid.Rows(0).Cells(0)
            Assert.False(grid.BeginEdit(True))

            ' The drop-down over the unit column writes the chosen item into the cell.
            Dim r As Rectangle = grid.GetCellDisplayRectangle(2, 0, False)
            ' A mouse-down 5 pixels inside the unit cell makes the grid add a ComboBox as a child
            ' control, which is picked up next.
            Raise(grid, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, r.X + 5, r.Y + 5, 0))
            Dim cbo As ComboBox = grid.Controls.OfType(Of ComboBox)().First()
            cbo.SelectedIndex = 1
            ' Closing the drop-down writes the selected item into the cell.
            Raise(cbo, "OnDropDownClosed", EventArgs.Empty)
            Assert.Equal("mm", grid.ItemVal(0, 2))

            ' A value outside the limits is refused; P on the validator puts back the previous one.
            Dim message As String = Nothing
            grid.CurrentCell = grid.Rows(0).Cells(1)
            Assert.True(grid.BeginEdit(True))
            grid.EditingControl.Text = "500"
            ' Ending the edit with 500 opens a modal message and returns False. The action reads
            ' the message text from the window's first control and sends P through OnKeyUp.
            WhileModal(Sub() Assert.False(grid.EndEdit()),
                       Sub()
                           Dim f As Form = Application.OpenForms.Cast(Of Form)().Last()
                           message = f.Controls(0).Text
                           Raise(f, "OnKeyUp", New KeyEventArgs(Keys.P))
                       End Sub)
            Assert.Equal("Value should be between '0' and '100'", message)
            Assert.Equal("5", grid.EditingControl.Text)
            grid.EditingControl.Text = "50"
            Assert.True(grid.EndEdit())
            Assert.Equal("50", grid.ItemVal(0, 1))
            ' A second AddColumns gives its columns their own cells.
            grid.AddColumns("Note")
            grid.ItemVal(0, 3) = "n"
            Assert.Equal("mm", grid.ItemVal(0, 2))
            ' A grid resized before it has columns still stretches the last one it gets.
            Dim bare As New UI.ZENLELIXGridEditor With {.Width = 200, .Height = 100}
            host.Controls.Add(bare)
            bare.ExtendLastColumn = True
            bare.Width = 250
            bare.AddColumns("A")
            Assert.Equal(bare.ClientSize.Width - (2 + bare.RowHeadersWidth), bare.Columns(0).Width)
        End Using
    End Sub

    <Fact>
    Public Sub ButtonOKIsNamedBtnOK()
        Using host As New Form()
            Dim btn As New ZENLELIXButtonOK With {.Text = "Go"}
            host.Controls.Add(btn)
            host.Show()
            ' The Controls indexer looks controls up by Name, so the button must have named itself
            ' btnOK.
            Assert.Same(btn, host.Controls("btnOK"))
            ' The initializer set Text to "Go", yet the button shows "OK", and its size is fixed
            ' at 62 by 22.
            Assert.Equal("OK", btn.Text)
            Assert.Equal(New Size(62, 22), btn.Size)
        End Using
    End Sub

End Class
