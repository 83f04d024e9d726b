' Shows a small tool window beside a text box that holds invalid input, offering to restore a
' previous value or a first value, or to close and keep the current text. The constructor builds
' the form and its hidden labels and combo box once. InitializeDisplay then shows only the rows
' that apply, stacking them downward with a running vertical offset, and opens the form modally.
' The key and click handlers close the form, may write the chosen value into the stored text box,
' and reset its background from the highlight colour to white.
Option Compare Text

Namespace Common
<ZENLELIX.ZENLELIXCommon.cClassID("bf1913d4-9d97-4e0c-9d13-684a759a91ea")> _
Public Class cDataValidator
    ''' <summary>
    ''' WithEvents on the form and labels is what lets the Handles clauses below bind the KeyUp,
    ''' Paint and Click handlers.
    ''' </summary>
    Private WithEvents myForm As Form
    Private WithEvents myLblMessage As Label
    Private WithEvents myLblDefault As Label
    Private WithEvents myLblPrevious As Label
    Private WithEvents myLblCancel As Label
    Private WithEvents myLblList As Label
    Private WithEvents myCmbList As ComboBox

    ''' <summary>
    ''' Previous and first values are kept here for the handlers; either may be Nothing.
    ''' </summary>
    Private myPrevVal As Object
    Private myDefVal As Object

    Private myTextBox As TextBox

    ''' <summary>
    ''' Holds the font currently assigned to the labels, so the next InitializeDisplay call can
    ''' dispose it once the replacement is in place.
    ''' </summary>
    Private myFont As Font

    ''' <summary>
    ''' Every child control starts hidden; InitializeDisplay decides which to show and where.
    ''' </summary>
    Public Sub New()
        Dim vbWidth As Integer = 200
        myLblMessage = New Label()
        With myLblMessage
            .BackColor = System.Drawing.Color.LightYellow
            .ForeColor = System.Drawing.Color.Black
            .AutoSize = False
            .Visible = False
        End With
        myLblDefault = New Label()
        With myLblDefault
            .BackColor = System.Drawing.Color.LightYellow
            .ForeColor = System.Drawing.Color.Blue
            .AutoSize = False
            .Visible = False
        End With
        myLblPrevious = New Label()
        With myLblPrevious
            .BackColor = System.Drawing.Color.LightYellow
            .ForeColor = System.Drawing.Color.Blue
            .AutoSize = False
            .Visible = False
        End With
        myLblList = New Label()
        With myLblList
            .BackColor = System.Drawing.Color.LightYellow
            .ForeColor = System.Drawing.Color.Blue
            .AutoSize = False
            .Visible = False
        End With
        myCmbList = New ComboBox()
        With myCmbList
            .Visible = False
        End With

        myLblCancel = New Label()
        With myLblCancel
            .BackColor = System.Drawing.Color.LightYellow
            .ForeColor = System.Drawing.Color.Blue
            .AutoSize = False
            .Visible = False
        End With

        myForm = New Form()
        With myForm
            .BackColor = System.Drawing.Color.LightYellow
            .Width = vbWidth
            .Height = 100
            .FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
            .SizeGripStyle = SizeGripStyle.Hide
            .ControlBox = False
            ' Manual start position is required for the Top and Left set in InitializeDisplay to
            ' take effect.
            .StartPosition = FormStartPosition.Manual
            .SuspendLayout()
            .Controls.Add(myLblMessage)
            .Controls.Add(myLblDefault)
            .Controls.Add(myLblPrevious)
            .Controls.Add(myCmbList)
            .Controls.Add(myLblList)
            .Controls.Add(myLblCancel)
            .ResumeLayout()
        End With
    End Sub
    ''' <summary>
    ''' Intializes the Validator and displays it on the screen.
    ''' </summary>
    ''' <param name="inTb">The textbox that has invalid data in it.</param>
    ''' <param name="inMsg">A message about the validation error</param>
    ''' <param name="inPrevVal">The previous value found in the line item.</param>
    ''' <param name="inDefVal">The Defaukt value for the line item.</param>
    ''' <param name="inList">The values offered in the list.</param>
    Public Sub InitializeDisplay(ByVal inTb As TextBox, ByVal inMsg As String, ByVal inPrevVal As Object, ByVal inDefVal As Object, ByVal inList As Object())
        ' Layout values are scaled by the current DPI factors; with a scale of 1.5, vbWidth
        ' becomes 300 and itemHeight 27.
        Dim vbTop As Integer = 3 * xApp.CurrDpiScaleY
        Dim vbLeft As Integer = 6 * xApp.CurrDpiScaleX
        Dim vbWidth As Integer = 200 * xApp.CurrDpiScaleX
        Dim itemHeight As Integer = 18 * xApp.CurrDpiScaleY
        ' vbPos is the running top offset: each row that is shown is placed at vbPos and then
        ' advances it, and the final value sizes the form.
        Dim vbPos As Integer = 4 * xApp.CurrDpiScaleY

        myTextBox = inTb
        myPrevVal = inPrevVal
        myDefVal = inDefVal
        ' Optional rows are hidden first so that rows shown by an earlier call do not remain
        ' visible.
        myLblPrevious.Visible = False
        myLblDefault.Visible = False
        myLblList.Visible = False
        myCmbList.Visible = False

        Dim boldFont As New Font(inTb.Font, FontStyle.Regular)
        ' The old font is disposed only after every label has been switched to the new one, so no
        ' label is left referring to a disposed font.
        Dim oldFont As Font = myFont
        myFont = boldFont
        myLblPrevious.Font = boldFont
        myLblDefault.Font = boldFont
        myLblList.Font = boldFont
        myLblCancel.Font = boldFont
        If Not oldFont Is Nothing Then oldFont.Dispose()
        ' The salmon highlight stays until a handler resets it; if the stored value is Nothing,
        ' its ToString throws, the empty Catch swallows it and the highlight remains.
        myTextBox.BackColor = System.Drawing.Color.LightSalmon
        With myLblMessage
            .Text = inMsg
            .ForeColor = System.Drawing.Color.Red
            .Left = vbLeft
            .Top = vbPos
            .Width = vbWidth - (vbLeft)
            .Height = 32 * xApp.CurrDpiScaleX
            ' The message row advances by two gaps instead of one, leaving room for the separator
            ' line that the Paint handler draws 2 pixels below it.
            vbPos = vbPos + .Height + (vbTop * 2)
            .Visible = True
        End With
        If Not inPrevVal Is Nothing Then
            With myLblPrevious
                .Text = "P - Use Previous value (" + inPrevVal.ToString + ")"
                .Left = vbLeft
                .Top = vbPos
                .Width = vbWidth - (vbLeft)
                .Height = itemHeight
                vbPos = vbPos + .Height + vbTop
                .Visible = True
            End With

        End If
        If Not inDefVal Is Nothing Then
            ' The first-value row appears only when both values exist and their strings differ;
            ' with previous "5" and first "5" it stays hidden, and with no previous value it is
            ' hidden even if a first value exists.
            If Not inPrevVal Is Nothing AndAlso inDefVal.ToString <> inPrevVal.ToString Then
                With myLblDefault
                    .Text = "F - Use First value (" + inDefVal.ToString + ")"
                    .Left = vbLeft
                    .Top = vbPos
                    .Width = vbWidth - (vbLeft)
                    .Height = itemHeight
                    vbPos = vbPos + .Height + vbTop
                    .Visible = True
                End With

            End If
        End If
        If Not inList Is Nothing Then
            ' An upper bound above zero means at least two entries; a one-item array (bound 0) and
            ' an empty array (bound -1) both skip the list row.
            If inList.GetUpperBound(0) > 0 Then
                With myLblList
                    .Text = "L - List"
                    .Left = vbLeft
                    .Top = vbPos + 1
                    .Width = 100
                    .Height = itemHeight
                    .Visible = True
                End With
                With myCmbList
                    .Items.Clear()
                    .Items.AddRange(inList)
                    .SelectedIndex = 0
                    .Left = vbLeft + 100
                    .Top = vbPos
                    ' The combo box starts 100 pixels right of the label column and stretches to 5
                    ' pixels short of the form width.
                    .Width = vbWidth - .Left - 5
                    .Height = 22
                    .Visible = True
                    vbPos = vbPos + .Height + vbTop
                End With
            End If
        End If
        With myLblCancel
            .Text = "Esc - Close (Keep current value)"
            .Left = vbLeft
            .Top = vbPos
            .Width = vbWidth - (vbLeft)
            .Height = itemHeight
            vbPos = vbPos + .Height + vbTop
            .Visible = True
        End With

        ' The text box location is relative to its parent, so it is converted to screen
        ' coordinates before the form is placed; this requires inTb to have a parent.
        Dim tbpoint As Point = inTb.Location
        tbpoint = inTb.Parent.PointToScreen(tbpoint)
        ' The form sits 6 pixels right of the text box and is raised by half its content height,
        ' so with vbPos 120 it moves up 60 and is centred on the box's top edge.
        tbpoint.X = tbpoint.X + inTb.Width + 6
        tbpoint.Y = tbpoint.Y - CInt(vbPos / 2)

        With myForm
            .Height = vbPos + 6
            .Width = vbWidth
            .Top = tbpoint.Y
            .Left = tbpoint.X
            ' ShowDialog blocks until a handler closes the form; focus then returns to the text
            ' box.
            .ShowDialog()
            myTextBox.Focus()
        End With
    End Sub

    ''' <summary>
    ''' Escape keeps the current text, P restores the previous value, and either D or F restores the
    ''' first value; other keys do nothing.
    ''' </summary>
    Private Sub myForm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles myForm.KeyUp
        Select Case e.KeyCode
            Case Keys.Escape
                myForm.Close()
                myTextBox.Focus()
                myTextBox.BackColor = System.Drawing.Color.White
            Case Keys.P
                myForm.Close()
                Try
                    myTextBox.Text = myPrevVal.ToString
                    myTextBox.BackColor = System.Drawing.Color.White
                Catch ex As Exception

                End Try

            Case Keys.D, Keys.F
                myForm.Close()
                Try
                    myTextBox.Text = myDefVal.ToString
                    myTextBox.BackColor = System.Drawing.Color.White
                Catch ex As Exception

                End Try
        End Select
    End Sub

    Private Sub myForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles myForm.Paint

        ' The separator runs from x 3 to 6 pixels short of the form width, just below the message
        ' label.
        Dim xFrom As Integer = 3
        Dim xTo As Integer = myForm.Width - 6
        Dim y As Integer = myLblMessage.Top + myLblMessage.Height + 2
        e.Graphics.DrawLine(Pens.DarkGray, xFrom, y, xTo, y)

    End Sub

    Private Sub myUseDefault_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles myLblDefault.Click
        myForm.Close()
        Try
            myTextBox.Text = myDefVal.ToString
            myTextBox.BackColor = System.Drawing.Color.White
        Catch ex As Exception
        End Try

    End Sub

    Private Sub myUsePrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles myLblPrevious.Click
        myForm.Close()
        Try
            myTextBox.Text = myPrevVal.ToString
            myTextBox.BackColor = System.Drawing.Color.White
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Closes without changing the text, matching the Escape key.
    ''' </summary>
    Private Sub myCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles myLblCancel.Click
        myForm.Close()
        myTextBox.BackColor = System.Drawing.Color.White
    End Sub


End Class
End Namespace
