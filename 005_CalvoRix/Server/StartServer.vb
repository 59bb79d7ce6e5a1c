' Start of the CalvoRix data server: load the server configuration,
' initialise the engine, listen for clients, start the devices, show the server window; close at exit.
Imports CalvoRix.Server

Module StartServer
    Sub Main()
        Application.EnableVisualStyles()
        ServerEngine.LoadServerConfiguration()
        ServerEngine.Initialize()
        ServerEngine.Listen()
        ServerEngine.InitDevices()
        Application.Run(New UIServer)
        ServerEngine.Close()
    End Sub
End Module
