' Start of the CalvoRix HMI run time: client configuration,
' ClientEngine in its HMI role, the logins, then the main window, which connects to the data server
' and opens a system.
Imports CalvoRix.Client

Module StartHMI
    Sub Main()
        Application.EnableVisualStyles()
        ClientEngine.LoadClientConfiguration()
        ClientEngine.Initialize(ClientEngine.TypeOfClientEngine.HMI)
        ClientEngine.LoadSecurity()
        Application.Run(New UIHMI)
        ClientEngine.Close()
    End Sub
End Module
