' Start of the CalvoRix Configurator: client configuration,
' ClientEngine in its Configurator role, the logins, then the main window.
Imports CalvoRix.Client

Module StartConfigurator
    Sub Main()
        Application.EnableVisualStyles()
        ClientEngine.LoadClientConfiguration()
        ClientEngine.Initialize(ClientEngine.TypeOfClientEngine.Configurator)
        ClientEngine.LoadSecurity()
        Application.Run(New UIConfigurator)
        ClientEngine.Close()
    End Sub
End Module
