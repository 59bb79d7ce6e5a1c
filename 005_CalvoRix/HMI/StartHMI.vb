' Start of the CalvoRix HMI run-time (the host program no file held): client configuration, the engine
' in HMI mode, the logins, the connection to the data server; then the host window, which opens a system.
Imports CalvoRix.Client

Module StartHMI
    Sub Main()
        Application.EnableVisualStyles()
        ClientEngine.LoadClientConfiguration()
        ClientEngine.Initialize(ClientEngine.TypeOfClientEngine.HMI)
        ClientEngine.LoadSecurity()
        ClientEngine.ConnectToServer()
        Application.Run(New UIHMI)
        ClientEngine.Close()
    End Sub
End Module
