''' <summary>
''' A numeric text box paired with a button that opens a shared calculator dialog. OldValue holds
''' the reference value, set by the host and never changed by the control itself. Key presses are
''' filtered to numeric characters, and every text change is compared numerically with OldValue to
''' raise ValueChanged. Losing focus, including after Enter, raises UpdateFinished when the text
''' differs from OldValue, first reverting non-numeric text. UnitType is only passed on to the
''' calculator.
''' </summary>
<ZENLELIXCommon.cClassIDAttribute("9ae81d6f-9267-4807-81c4-d2ba451aeda3")>
Public Class CalculatorControl

#Region "Events"
    Public Event ValueChanged(sender As Object, value As String)
    Public Event UpdateFinished(ByVal inValue As Double)
#End Region
#Region "Declarations"
    Private _value As String
    Private _size As Size

    Private _unitType As ZENLELIXCommon.cDisplayUnit.eType
#End Region

#Region "Accessors"

    Public WriteOnly Property UnitType As ZENLELIXCommon.cDisplayUnit.eType
        Set(ByVal value As ZENLELIXCommon.cDisplayUnit.eType)
            _unitType = value
        End Set
    End Property

    Public Property OldValue() As String
        Get
            Return _value
        End Get
        Set(ByVal value As String)
            _value = value
            ' Writing the text raises TextChanged, so CheckValueChange runs against the new
            ' OldValue and finds no numeric difference.
            txtValue.Text = _value
            txtValue.Select()
        End Set
    End Property

    Public Property ControlSize() As Size
        Get
            Return _size
        End Get
        Set(ByVal value As Size)
            _size = value
            Me.Size = _size
            ' The button takes a third of the width and the box the rest; for width 100, the
            ' button gets 33.33 rounded to 33 and the box gets 66.67 rounded to 67, keeping the
            ' total at 100.
            Dim ButtonWidth As Double = _size.Width / 3
            txtValue.Width = _size.Width - ButtonWidth
            txtValue.Height = _size.Height
            btnShowCalc.Width = ButtonWidth
            btnShowCalc.Height = _size.Height
        End Set
    End Property

#End Region

#Region "Events"

    Private Sub ucCalCtrl_Load(sender As Object, e As EventArgs) Handles Me.Load
        txtValue.Select()
        txtValue.Focus()
    End Sub

    Private Sub btnShowCalc_Click(sender As Object, e As EventArgs) Handles btnShowCalc.Click
        ' The calculator is seeded with the current value and unit through shared settings, and
        ' CalculatorResult is read back after ShowCalculator returns.
        ZENLELIXCommon.xApplication.Calculator.Settings.CalculatorInput = ZENLELIXCommon.xMath.CDblX((OldValue))
        ZENLELIXCommon.xApplication.Calculator.Settings.CalculatorResult = OldValue
        ZENLELIXCommon.xApplication.Calculator.Settings.CalculatorUnitType = _unitType
        ZENLELIXCommon.xApplication.Calculator.ShowCalculator()
        Dim retValue As String = ZENLELIXCommon.xApplication.Calculator.Settings.CalculatorResult
        ' Assigning the result raises TextChanged, which routes it through CheckValueChange like
        ' typed input.
        txtValue.Text = retValue
    End Sub

    Private Sub txtValue_TextChanged(sender As Object, e As EventArgs) Handles txtValue.TextChanged
        CheckValueChange(OldValue, txtValue.Text)
    End Sub


#End Region

#Region "Methods"

    Private Sub CheckValueChange(ByVal Value As String, ByVal retValu As String)

        Dim previousValue As Double
        ' If OldValue does not parse, TryParse leaves previousValue at 0, which then becomes the
        ' fallback value.
        Double.TryParse(Value, previousValue)

        Dim value1 As Double
        If Double.TryParse(retValu, value1) Then

            ' The comparison is numeric, so with OldValue "5" the text "5.0" raises nothing, while
            ' "7" raises ValueChanged with "7".
            If previousValue <> value1 Then

                txtValue.Text = retValu

                RaiseEvent ValueChanged(Me, retValu)
            End If

        ElseIf retValu <> "-" AndAlso retValu <> "." Then
            txtValue.Text = previousValue
            RaiseEvent ValueChanged(Me, previousValue)

        End If
    End Sub

    Private Sub txtValue_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtValue.KeyPress
        ' Only control keys, digits, "." and "-" get through.
        If Not Char.IsControl(e.KeyChar) AndAlso Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar <> "."c AndAlso e.KeyChar <> "-" Then
            e.Handled = True
        End If

        ' A second decimal point is rejected once the text already contains one.
        If e.KeyChar = "."c AndAlso (TryCast(sender, TextBox).Text.IndexOf("."c) > -1) Then
            e.Handled = True
        End If
    End Sub

    Private Sub txtValue_KeyDown(sender As Object, e As KeyEventArgs) Handles txtValue.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Moving focus away makes the box lose focus, which commits the value through
            ' UpdateFinished.
            Parent.Focus()
        End If
    End Sub

    Private Sub CalculatorControl_LostFocus(sender As Object, e As System.EventArgs) Handles txtValue.LostFocus
        RaiseUpdateFinishedEvent()
    End Sub

    ''' <summary>
    ''' Raises UpdateFinished whenever the user finishes updating the Value
    '''  And moves on from the control.
    ''' </summary>
    Private Sub RaiseUpdateFinishedEvent()
        ' This is a string comparison, so "5.0" against OldValue "5" counts as a change here even
        ' though ValueChanged stayed silent.
        If OldValue <> txtValue.Text Then
            If Not IsNumeric(txtValue.Text) Then
                txtValue.Text = OldValue
            End If

            ' The String text is implicitly converted to the Double parameter.
            RaiseEvent UpdateFinished(txtValue.Text)
        End If
    End Sub
#End Region
End Class
