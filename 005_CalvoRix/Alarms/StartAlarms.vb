' Start of the CalvoRix alarm server: alarm configuration, the engine,
' the connection to the data server (started first when it does not answer), then the window. The
' systems open as the data server reports them opened (AllarmEngine.onEventReceived, SYSTEMOPEN).
Imports CalvoRix.Client

Module StartAlarms
    Sub Main()
        Application.EnableVisualStyles()
        AllarmEngine.LoadAllarmConfiguration()
        AllarmEngine.Initialize()
        Dim Window As New UIAlarms
        Try
            AllarmEngine.ConnectToServer()
        Catch ex As Global.CalvoRix.Exceptions.NotResolveServerException
            AllarmEngine.StartServer()
            Threading.Thread.Sleep(3000)
            AllarmEngine.ConnectToServer()
        End Try
        Application.Run(Window)
        AllarmEngine.Close()
    End Sub
End Module
