Imports CalvoRix.Client

Namespace CalvoRix
    ''' <summary>The alarm server's GSM modem driver against the modem of stubs/CalvoRixDevice on a pseudo-terminal.</summary>
    Public Class GSMModemTests
        <Fact>
        Public Sub InitializesTheModemAndSendsAnSMS()
            Dim Dir As String = Path.Combine(Path.GetTempPath(), "calvorix" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(Dir)
            Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            l.Start()
            Dim Port As Integer = CType(l.LocalEndpoint, Net.IPEndPoint).Port
            l.Stop()
            Dim Modem As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(Path.GetDirectoryName(GetType(GSMModemTests).Assembly.Location), "CalvoRixDevice.exe") & """ modem " & Port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim Socat As Process = Nothing
            Try
                Assert.StartsWith("CalvoRixDevice modem", Modem.StandardOutput.ReadLine())
                Socat = Process.Start(New ProcessStartInfo("socat", "pty,link=" & Dir & "/COM5,raw,echo=0 tcp:127.0.0.1:" & Port) With {.UseShellExecute = False})
                While Not File.Exists(Dir & "/COM5")
                    Threading.Thread.Sleep(100)
                End While
                Environment.SetEnvironmentVariable("CALVORIX_COM5", Dir & "/COM5")
                Dim Gsm As New GSMModemDriver With {.IODevice = New Global.CalvoRix.IO.SerialDevice()}
                Gsm.IODevice.Configure("COM5,19200,n,8,1")
                Gsm.IODevice.Open()
                Assert.True(Gsm.Initialize())
                Assert.True(Gsm.SendSMS("+39333123456", "Allarme T1 alto"))
                Assert.Equal("SMS to +39333123456: Allarme T1 alto", Modem.StandardOutput.ReadLine())
                Gsm.IODevice.Close()
            Finally
                If Socat IsNot Nothing AndAlso Not Socat.HasExited Then Socat.Kill()
                If Not Modem.HasExited Then Modem.Kill()
            End Try
        End Sub
    End Class
End Namespace
