' Stand-in for the maker's common library ZENLELIX.ZENLELIXCommon: application state, program control and calculator.

Imports System.Windows.Forms

''' <summary>Application-wide state: the open object models, the current one, program control and the calculator.</summary>
Public NotInheritable Class xApplication

    Private Sub New()
    End Sub

    Private Shared s_Calculator As cCalculator

    ''' <summary>The open object models; Nothing until InitializeApplication.</summary>
    Public Shared Property ObjectModels() As cObjectModels

    Public Shared Property CurrentObjectModelIndex() As Integer

    ''' <summary>Creates and replaces object models; the application may set its own derived class.</summary>
    Public Shared Property ProgramControl() As cProgramControl

    ''' <summary>The current object model, or Nothing when there is none.</summary>
    Public Shared ReadOnly Property ObjectModel() As cObjectModel
        Get
            If ObjectModels Is Nothing Then Return Nothing
            If CurrentObjectModelIndex < 0 OrElse CurrentObjectModelIndex >= ObjectModels.Count Then Return Nothing
            Return ObjectModels(CurrentObjectModelIndex)
        End Get
    End Property

    Public Shared ReadOnly Property Calculator() As cCalculator
        Get
            If s_Calculator Is Nothing Then s_Calculator = New cCalculator
            Return s_Calculator
        End Get
    End Property

    ''' <summary>Creates the (empty) model list and a program control if none was set.</summary>
    Public Shared Sub InitializeApplication()
        ObjectModels = New cObjectModels
        CurrentObjectModelIndex = -1
        If ProgramControl Is Nothing Then ProgramControl = New cProgramControl
    End Sub

End Class

''' <summary>Creates a new object model and makes it the only and current one.</summary>
Public Class cProgramControl

    Public Overridable Sub SetNewObjectModel()
        SetNewObjectModel(Nothing)
    End Sub

    ''' <summary>As SetNewObjectModel, the new model using desiredDatabaseUnits (Nothing: default units).</summary>
    Public Overridable Sub SetNewObjectModel(ByVal desiredDatabaseUnits As cUnits)
        Dim om As New cObjectModel(False, desiredDatabaseUnits)
        om.Initialize()
        om.Alive = True
        om.CurrentDisplayUnitSet.InitializeDisplayUnitSet()
        If xApplication.ObjectModels Is Nothing Then xApplication.ObjectModels = New cObjectModels
        xApplication.ObjectModels.Clear()
        xApplication.CurrentObjectModelIndex = xApplication.ObjectModels.Add(om)
    End Sub

End Class

''' <summary>Values passed to and from the calculator.</summary>
Public Class cCalculatorSettings
    ''' <summary>The starting value.</summary>
    Public Property CalculatorInput() As Double
    ''' <summary>The text shown on opening and, after OK, the result.</summary>
    Public Property CalculatorResult() As String = ""
    ''' <summary>The unit type whose display unit label is shown.</summary>
    Public Property CalculatorUnitType() As cDisplayUnit.eType = cDisplayUnit.eType.Unitless
End Class

''' <summary>
''' A small modal calculator: a text box taking a number or an arithmetic expression
''' (+ - * / ^ and parentheses). OK puts the value in Settings.CalculatorResult.
''' </summary>
Public Class cCalculator

    Public ReadOnly Property Settings() As cCalculatorSettings = New cCalculatorSettings

    ''' <summary>Shows the dialog; True when closed with OK and a valid value.</summary>
    Public Function ShowCalculator() As Boolean
        Using f As New fCalculator(Settings)
            Return f.ShowDialog() = DialogResult.OK
        End Using
    End Function

    Private Class fCalculator
        Inherits Form

        Private ReadOnly m_Settings As cCalculatorSettings
        Private ReadOnly txtInput As New TextBox
        Private ReadOnly lblResult As New Label
        Private ReadOnly btnOK As New Button
        Private ReadOnly btnCancel As New Button

        Public Sub New(ByVal inSettings As cCalculatorSettings)
            m_Settings = inSettings
            Text = cI18N.GT("Calculator", GetType(cCalculator).FullName)
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Drawing.Size(280, 96)

            Dim unitLabel As String = ""
            Dim shown As String = cDisplayUnit.GetDisplayValue(1.0, inSettings.CalculatorUnitType, True)
            Dim space As Integer = shown.IndexOf(" "c)
            If space >= 0 Then unitLabel = shown.Substring(space + 1)

            txtInput.SetBounds(12, 12, 256 - If(unitLabel = "", 0, 60), 20)
            If String.IsNullOrEmpty(inSettings.CalculatorResult) Then
                txtInput.Text = inSettings.CalculatorInput.ToString("R", Globalization.CultureInfo.CurrentCulture)
            Else
                txtInput.Text = inSettings.CalculatorResult
            End If
            Controls.Add(txtInput)
            If unitLabel <> "" Then
                Dim lblUnit As New Label With {.Text = unitLabel, .AutoSize = True}
                lblUnit.Location = New Drawing.Point(txtInput.Right + 6, 15)
                Controls.Add(lblUnit)
            End If

            lblResult.SetBounds(12, 40, 256, 18)
            Controls.Add(lblResult)

            btnOK.Text = cI18N.GT("OK", GetType(cCalculator).FullName)
            btnOK.SetBounds(112, 64, 75, 23)
            btnCancel.Text = cI18N.GT("Cancel", GetType(cCalculator).FullName)
            btnCancel.SetBounds(193, 64, 75, 23)
            btnCancel.DialogResult = DialogResult.Cancel
            Controls.Add(btnOK)
            Controls.Add(btnCancel)
            AcceptButton = btnOK
            CancelButton = btnCancel

            AddHandler txtInput.TextChanged, AddressOf ShowResult
            AddHandler btnOK.Click, AddressOf OkClick
            ShowResult(Nothing, EventArgs.Empty)
        End Sub

        Private Sub ShowResult(ByVal sender As Object, ByVal e As EventArgs)
            Dim v As Double
            If xMath.TryEvaluate(txtInput.Text, v) Then
                lblResult.Text = "= " & v.ToString("R", Globalization.CultureInfo.CurrentCulture)
                btnOK.Enabled = True
            Else
                lblResult.Text = cI18N.GT("Not a number", GetType(cCalculator).FullName)
                btnOK.Enabled = False
            End If
        End Sub

        Private Sub OkClick(ByVal sender As Object, ByVal e As EventArgs)
            Dim v As Double
            If Not xMath.TryEvaluate(txtInput.Text, v) Then Return
            m_Settings.CalculatorResult = v.ToString("R", Globalization.CultureInfo.CurrentCulture)
            DialogResult = DialogResult.OK
            Close()
        End Sub
    End Class

End Class
