''' <summary>Validating entered text, and the validator pop-up on a text box.</summary>
Public Class ValidationTests

    <Fact>
    Public Sub ValidateTextGivesResultAndMessage()
        Dim msg As String = Nothing
        ' This overload takes the text itself, returns the result and writes the reason into msg;
        ' empty text fails.
        Assert.False(xApp.ValidateTextBox("", eDataTypes.Length, 0, 10, msg))
        Assert.Equal("Some value must be sepecified.", msg)
        Assert.True(xApp.ValidateTextBox("5", eDataTypes.Integer, 0, 10, msg))
        ' A value that passes clears msg to empty text.
        Assert.Equal("", msg)
        Assert.False(xApp.ValidateTextBox("12", eDataTypes.Integer, 0, 10, msg))
        Assert.Equal("Value should be between '0' and '10'", msg)
        ' The Integer type rejects a fraction even when it lies inside the range.
        Assert.False(xApp.ValidateTextBox("2.5", eDataTypes.Integer, 0, 10, msg))
        Assert.Equal("An integer value is required.", msg)
        Assert.False(xApp.ValidateTextBox("maybe", eDataTypes.Boolean, 0, 0, msg))
        ' YesNo accepts "yes", while Boolean rejected "maybe".
        Assert.True(xApp.ValidateTextBox("yes", eDataTypes.YesNo, 0, 0, msg))
        ' 12 is inside 0 to 254 but outside the first range, 0 to 10, so it fails, and the message
        ' names the second pair.
        Assert.False(xApp.ValidateTextBox("12", eDataTypes.Length, 0, 10, 0, 254, msg))
        Assert.Equal("Value should be between '0' and '254'", msg)
    End Sub

    ''' <summary>Runs inValidate, raising inKey on the validator pop-up once it is showing modally. If raising
    ''' the key fails, the pop-up is closed with Abort and the error is thrown here.</summary>
    Private Shared Function PressOnValidator(ByVal inKey As Keys, ByVal inValidate As Func(Of Boolean)) As Boolean
        ' failure carries an exception out of the timer callback so that it can be rethrown once
        ' the modal pop-up has closed.
        Dim failure As Exception = Nothing
        Using t As New System.Windows.Forms.Timer()
            ' The Tick handler runs on the message loop that the modal validator pumps, so it can
            ' find the pop-up while inValidate is still blocked.
            t.Interval = 50
            AddHandler t.Tick, Sub()
                                   Dim popup As Form = Nothing
                                   ' The pop-up is taken to be the visible form with a
                                   ' FixedToolWindow border; until one shows, the tick returns and
                                   ' waits for the next one.
                                   For Each f As Form In Application.OpenForms
                                       If f.Visible AndAlso f.FormBorderStyle = FormBorderStyle.FixedToolWindow Then popup = f
                                   Next
                                   If popup Is Nothing Then Exit Sub
                                   ' The timer is stopped before the key is raised so that the key
                                   ' is sent only once.
                                   t.Stop()
                                   Try
                                       ' OnKeyUp is protected, so reflection is used to raise the
                                       ' key release on the pop-up.
                                       Dim onKeyUp As Reflection.MethodInfo = GetType(Control).GetMethod("OnKeyUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                       onKeyUp.Invoke(popup, New Object() {New KeyEventArgs(inKey)})
                                   Catch ex As Exception
                                       failure = ex
                                       ' Abort closes the modal dialog so that inValidate returns
                                       ' instead of waiting forever.
                                       popup.DialogResult = DialogResult.Abort
                                   End Try
                               End Sub
            t.Start()
            PressOnValidator = inValidate()
        End Using
        ' ExceptionDispatchInfo rethrows the captured error with its own stack trace.
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Function

    <Fact>
    Public Sub ValidateTextBoxOpensValidatorAndWritesChoiceBack()
        StartupTests.StartApp()
        Dim frm As New Form()
        Dim tb As New TextBox()
        tb.Text = "3"
        frm.Controls.Add(tb)
        ' The text box's current text is stored in its Tag, which starts the history of accepted
        ' values.
        xApp.InitializeFormControlsForValidation(frm)
        Assert.Equal("3", tb.Tag)
        Dim msg As String = Nothing

        tb.Text = "4"
        ' Each accepted value is added to the Tag with "|" between values, which gives "4|6" after
        ' two entries.
        Assert.True(xApp.ValidateTextBox(tb, eDataTypes.Integer, 0, 10, msg))
        tb.Text = "6"
        Assert.True(xApp.ValidateTextBox(tb, eDataTypes.Integer, 0, 10, msg))
        Assert.Equal("4|6", tb.Tag)

        tb.Text = "abc"
        ' Pressing P on the pop-up puts the last accepted value, 6, back into the box, and the
        ' call still returns False.
        Assert.False(PressOnValidator(Keys.P, Function() xApp.ValidateTextBox(tb, eDataTypes.Integer, 0, 10, msg)))
        Assert.Equal("An integer value is required.", msg)
        Assert.Equal("6", tb.Text)

        tb.Text = "99"
        ' Pressing F takes the first value in the history, 4; the range named in the message is
        ' the second pair.
        Assert.False(PressOnValidator(Keys.F, Function() xApp.ValidateTextBox(tb, eDataTypes.Integer, 0, 10, 0, 100, msg)))
        Assert.Equal("Value should be between '0' and '100'", msg)
        Assert.Equal("4", tb.Text)

        tb.Text = "-1"
        ' Escape leaves the entered "-1" in place, and the box's back colour ends up White.
        Assert.False(PressOnValidator(Keys.Escape, Function() xApp.ValidateTextBox(tb, eDataTypes.Integer, 0, 10, msg)))
        Assert.Equal("-1", tb.Text)
        Assert.Equal(Color.White, tb.BackColor)
        frm.Dispose()
    End Sub

End Class
