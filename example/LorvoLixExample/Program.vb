''' <summary>
''' Starts the library the way it expects before any graphics class is used, then runs the main form.
''' </summary>
Module Program

    <STAThread>
    Sub Main()
        Dim units As New cUnits()
        units.Length = cUnits.eLength.Inch
        units.Force = cUnits.eForce.Kip
        xApp.InitializeApplication(units)

        Application.EnableVisualStyles()
        Application.Run(New MainForm())
    End Sub

End Module
