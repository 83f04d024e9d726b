' Shows a small modal popup beside a DataGridView cell. The popup gives a validation message and
' offers to replace the cell's value with a previous value, a first value or a list entry, or to
' close and keep the current value. The constructor builds the form and its hidden controls once.
' InitializeDisplay then fills and stacks the rows for one cell, places the form and blocks in
' ShowDialog. Key and click handlers close the form and may write a value saved by that call back
' into the stored cell. String comparisons here ignore case under Option Compare Text.
Option Compare Text

Imports ZENLELIX.ZENLELIXCommon
Imports ZENLELIX.LorvoLix.Common
Imports System.Windows.Forms

Namespace UI

    ''' <summary>
    ''' Data Validator
    ''' </summary>
    <cClassID("87605137-f49d-4b7a-a522-fdee14eee4f3")> _
    Public Class cDataValidator

        Private WithEvents myForm As Form
        Private WithEvents myLblMessage As Label
        Private WithEvents myLblDefault As Label
        Private WithEvents myLblPrevious As Label
        Private WithEvents myLblCancel As Label
        Private WithEvents myLblList As Label
        Private WithEvents myCmbList As ComboBox
        ''' <summary>
        ''' These values are set by the latest InitializeDisplay call, and the handlers write their
        ''' ToString into the cell. If one is Nothing, that write throws inside the Try and is
        ''' swallowed, so the cell keeps its value.
        ''' </summary>
        Private myPrevVal As Object
        Private myDefVal As Object
        ''' <summary>
        ''' This is the target cell of the latest call. Handlers set its Value and call RefreshEdit
        ''' on its grid so an open editor shows the new text.
        ''' </summary>
        Private myGridCell As DataGridViewCell
        ''' <summary>
        ''' Created on the first InitializeDisplay call and reused by every later call.
        ''' </summary>
        Private myFont As Font

        ''' <summary>
        ''' Every control starts hidden with fixed colors and no auto-sizing. InitializeDisplay sets
        ''' positions and text and shows each control as needed. The Manual start position lets it
        ''' place the form next to the cell.
        ''' </summary>
        Public Sub New()
            Dim width As Integer = 200

            myLblMessage = New Label()
            With myLblMessage
                .BackColor = Color.LightYellow
                .ForeColor = Color.Black
                .AutoSize = False
                .Visible = False
            End With

            myLblDefault = New Label()
            With myLblDefault
                .BackColor = Color.LightYellow
                .ForeColor = Color.Blue
                .AutoSize = False
                .Visible = False
            End With

            myLblPrevious = New Label()
            With myLblPrevious
                .BackColor = Color.LightYellow
                .ForeColor = Color.Blue
                .AutoSize = False
                .Visible = False
            End With

            myLblList = New Label()
            With myLblList
                .BackColor = Color.LightYellow
                .ForeColor = Color.Blue
                .AutoSize = False
                .Visible = False
            End With

            myCmbList = New ComboBox()
            With myCmbList
                .Visible = False
            End With

            myLblCancel = New Label()
            With myLblCancel
                .BackColor = Color.LightYellow
                .ForeColor = Color.Blue
                .AutoSize = False
                .Visible = False
            End With

            myForm = New Form()
            With myForm
                .BackColor = Color.LightYellow
                .Width = width
                .Height = 100
                .FormBorderStyle = FormBorderStyle.FixedToolWindow
                .SizeGripStyle = SizeGripStyle.Hide
                .ControlBox = False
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
        ''' Initializes the data display object with allowed value options.
        ''' </summary>
        Public Sub InitializeDisplay(ByVal inCell As DataGridViewCell, ByVal inMsg As String, ByVal inPrevVal As Object, ByVal inDefVal As Object, ByVal inList As Object())
            ' Metrics are scaled by the application's current DPI factors. The variable top is a
            ' running Y offset, moved past each visible row so the rows stack in order.
            Dim boarder As Integer = CInt(4 * xApp.CurrDpiScaleY)
            Dim gap As Integer = CInt(3 * xApp.CurrDpiScaleY)
            Dim left As Integer = CInt(6 * xApp.CurrDpiScaleX)
            Dim width As Integer = CInt(200 * xApp.CurrDpiScaleX)
            Dim top As Integer = boarder
            Dim height As Integer = CInt(18 * xApp.CurrDpiScaleY)
            If myFont Is Nothing Then myFont = New Font("Arial", 8)
            Dim pt As Point
            Dim bounds As Rectangle

            myGridCell = inCell
            myPrevVal = inPrevVal
            myDefVal = inDefVal
            ' Optional rows are hidden first because the instance can be reused, and a row shown
            ' for an earlier cell must not linger when its value is now absent.
            myLblPrevious.Visible = False
            myLblDefault.Visible = False
            myLblList.Visible = False
            myCmbList.Visible = False

            With myLblMessage
                .Text = inMsg
                .ForeColor = Color.Red
                .Left = left
                .Top = top
                .Width = width - left
                .Height = CInt(32 * xApp.CurrDpiScaleX)
                top += .Height + (gap * 2)
                .Visible = True
            End With

            If (inPrevVal IsNot Nothing) Then
                With myLblPrevious
                    .Font = myFont
                    .Text = "P - Use Previous value (" & inPrevVal.ToString & ")"
                    .Left = left
                    .Top = top
                    .Width = width - left
                    .Height = height
                    top += .Height + gap
                    .Visible = True
                End With
            End If

            If (inDefVal IsNot Nothing) Then
                ' The first value is offered only when a previous value exists and their text
                ' differs. For example, previous "abc" and first "ABC" compare equal here and hide
                ' this row, and a Nothing previous value hides it too.
                Dim b As Boolean = ((inPrevVal IsNot Nothing) AndAlso (inDefVal.ToString <> inPrevVal.ToString))
                If (b) Then
                    With myLblDefault
                        .Font = myFont
                        .Text = "F - Use First value (" & inDefVal.ToString & ")"
                        .Left = left
                        .Top = top
                        .Width = width - left
                        .Height = height
                        top += .Height + gap
                        .Visible = True
                    End With
                End If
            End If

            If (inList IsNot Nothing) Then
                ' An upper bound above 0 means at least two entries, so a one-item list shows no
                ' list row.
                If (inList.GetUpperBound(0) > 0) Then
                    With myLblList
                        .Font = myFont
                        .Text = "L - List"
                        .Left = left
                        .Top = top + 1
                        .Width = 100
                        .Height = height
                        .Visible = True
                    End With

                    With myCmbList
                        .Items.Clear()
                        .Items.AddRange(inList)
                        ' Selecting index 0 needs a nonempty list, which the check above ensures.
                        .SelectedIndex = 0
                        .Left = left + 100
                        .Top = top
                        .Width = width - .Left - 5
                        .Height = 22
                        .Visible = True
                        top += .Height + gap
                    End With
                End If
            End If

            With myLblCancel
                .Font = myFont
                .Text = "Esc - Close (Keep current value)"
                .Left = left
                .Top = top
                .Width = width - left
                .Height = height
                top += .Height + gap
                .Visible = True
            End With

            ' The popup goes 6 pixels right of the cell's visible rectangle, in screen
            ' coordinates, and is lifted by half the stacked height. For example, top = 120 puts
            ' the form's top 60 pixels above the cell's top edge.
            bounds = inCell.DataGridView.GetCellDisplayRectangle(inCell.ColumnIndex, inCell.RowIndex, False)
            pt = bounds.Location
            pt = inCell.DataGridView.PointToScreen(pt)
            pt.X += bounds.Width + 6
            pt.Y -= CInt(top / 2)

            With myForm
                ' The final running offset plus a small margin leaves room for the last (Esc) row.
                .Height = top + 6
                .Width = width
                .Top = pt.Y
                .Left = pt.X
                ' The call is modal: it does not return until a handler closes the form.
                .ShowDialog()
            End With

        End Sub

        Private Sub myForm_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles myForm.KeyUp
            Dim key As Keys = e.KeyCode

            ' Each handled key closes the popup, which lets ShowDialog return; P and D or F also write that value to the cell.
            Select Case key
                Case Keys.Escape
                    myForm.Close()
                Case Keys.P
                    myForm.Close()
                    Try
                        myGridCell.Value = myPrevVal.ToString
                        myGridCell.DataGridView.RefreshEdit()
                    Catch ex As Exception
                        ' just in case...
                    End Try
                ' D and F both write the first value, even when its row was hidden, as long as a
                ' first value was passed in.
                Case Keys.D, Keys.F
                    myForm.Close()
                    Try
                        myGridCell.Value = myDefVal.ToString
                        myGridCell.DataGridView.RefreshEdit()
                    Catch ex As Exception
                        ' just in case...
                    End Try
            End Select
        End Sub

        ''' <summary>
        ''' Draws a gray separator 2 pixels below the message label, from x = 3 to 6 pixels short of
        ''' the form width, setting the message apart from the option rows.
        ''' </summary>
        Private Sub myForm_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles myForm.Paint
            Dim xA As Integer = 3
            Dim xB As Integer = myForm.Width - 6
            Dim y As Integer = myLblMessage.Top + myLblMessage.Height + 2

            e.Graphics.DrawLine(Pens.DarkGray, xA, y, xB, y)

        End Sub

        ''' <summary>
        ''' Same effect as pressing D or F, but it can only be clicked while the row is visible.
        ''' </summary>
        Private Sub myUseDefault_Click(sender As Object, e As System.EventArgs) Handles myLblDefault.Click
            myForm.Close()
            Try
                myGridCell.Value = myDefVal.ToString
                myGridCell.DataGridView.RefreshEdit()
            Catch ex As Exception
                ' just in case...
            End Try
        End Sub

        Private Sub myUsePrevious_Click(sender As Object, e As System.EventArgs) Handles myLblPrevious.Click
            myForm.Close()
            Try
                myGridCell.Value = myPrevVal.ToString
                myGridCell.DataGridView.RefreshEdit()
            Catch ex As Exception
                ' just in case...
            End Try
        End Sub

        ''' <summary>
        ''' Closes without touching the cell, the same as Escape.
        ''' </summary>
        Private Sub myCancel_Click(sender As Object, e As System.EventArgs) Handles myLblCancel.Click
            myForm.Close()
        End Sub
    End Class
End Namespace
