Imports CalvoRix.Client
Imports CalvoRix.Client.Access
Imports CalvoRix.Client.SystemStructure
Imports CalvoRix.Client.UserInterfaces
Imports CalvoRix.Server
Imports ServerFixture = Embedded.VBTests.CalvoRix.DataServerFixture

Namespace CalvoRixHMI
    ''' <summary>
    ''' The HMI run-time as StartHMI runs it (client configuration, Initialize(HMI), LoadSecurity,
    ''' ConnectToServer, the host window) against the data server of the data-server tests, with a system
    ''' "Prova": tag T1 (two bytes at 16 on channel 1), page Home with an analog icon on it, page Second.
    ''' The licence check (no key here) drops every client it reaches: LetIn lists the client as acceptance
    ''' would and keeps its request from that check (the server then answers it as refused).
    ''' </summary>
    Public Class HMIFixture
        Implements IDisposable

        Public Server As New ServerFixture
        Public Host As Global.CalvoRixHMI.UIHMI

        Public Sub New()
            ClientEngine.ClientConfiguration = New ClientConfiguration With {.DataServerPath = ServerEngine.ServerConfiguration.DataServerPath, _
                .IOServerIP = "127.0.0.1", .IOServerListenPort = Server.Port, .NetPassword = ServerFixture.PASSWORD, .OpenLoginRequested = False}
            ClientEngine.Security = New Security
            ClientEngine.Security.Logins.Add(New Login With {.UserName = "operatore", .Password = "op", .Level = Security.LevelOfSecurity.Level1, .AutoLogOut = TimeSpan.FromSeconds(1)})
            ClientEngine.SaveSecurity()
            Dim Sys As New SystemStructure.System With {.Name = "Prova"}
            Dim T1 As New NumericTag With {.Name = "T1", .Source = New Global.CalvoRix.Common.Network.Source With {.Channel = 1, .FromAddress = 16, .ToAddress = 17}}
            Sys.Tags.Add(T1)
            Dim Home As New Page With {.Name = "Home"}
            Dim Icon As New AnalogIcon With {.Name = "A1", .SourceTags = New Specialized.StringCollection, .Font = New Font("Arial", 8), .Location = New Point(10, 10), .Size = New Size(80, 30)}
            Icon.SourceTags.Add("T1")
            Home.Icons.Add(Icon)
            Sys.Pages.Add(Home)
            Sys.Pages.Add(New Page With {.Name = "Second"})
            ClientEngine.SaveSystem(Sys)

            ClientEngine.Initialize(ClientEngine.TypeOfClientEngine.HMI)
            ClientEngine.LoadSecurity()
            AddHandler ServerEngine.MessageReceived, AddressOf LetIn
            ClientEngine.ConnectToServer()
            Host = New Global.CalvoRixHMI.UIHMI
            Dim h As IntPtr = Host.Handle
        End Sub

        Private Shared Sub LetIn(ByVal Message As Global.CalvoRix.Common.Network.TCPMessage)
            If TypeOf Message Is Global.CalvoRix.Common.Network.TCPConnectionRequest Then
                Message.Connection.ID = Global.CalvoRix.Server.Network.Client.GetNewID
                CType(Message, Global.CalvoRix.Common.Network.TCPConnectionRequest).Password = Nothing
            Else
                ServerFixture.Accept(Message)
            End If
        End Sub

        Public Shared Function WaitFor(ByVal Condition As Func(Of Boolean), Optional ByVal Seconds As Integer = 10) As Boolean
            Dim Limit As Date = Now.AddSeconds(Seconds)
            While Now < Limit
                Application.DoEvents()
                If Condition() Then Return True
                Threading.Thread.Sleep(20)
            End While
            Return Condition()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            RemoveHandler ServerEngine.MessageReceived, AddressOf LetIn
            Host.Dispose()
            ClientEngine.Close()
            Server.Dispose()
        End Sub
    End Class

    Public Class HMITests
        Implements IClassFixture(Of HMIFixture)

        Private F As HMIFixture

        Public Sub New(ByVal Fixture As HMIFixture)
            F = Fixture
            If ClientEngine.OpenSystem Is Nothing Then
                F.Host.OpenSystem("Prova")
                Assert.True(HMIFixture.WaitFor(Function() F.Host.MdiChildren.Length > 0))
            End If
        End Sub

        <Fact>
        Public Sub OpensTheSystemAndTheHomePageShowsTheLiveTagValue()
            Dim Home As UIRunTimePage = F.Host.MdiChildren(0)
            Assert.Equal("Home", Home.Page.Name)
            Assert.Equal(New String() {"Home", "Second"}, F.Host.Menu.MenuItems(1).MenuItems.Cast(Of MenuItem).Select(Function(m) m.Text).ToArray())
            Dim T1 As NumericTag = ClientEngine.OpenSystem.Tags("T1")
            Dim Written As Boolean
            ClientEngine.SendWriteBufferMission(T1, New Byte() {&H34, &H12}, Sub(m) Written = True, Nothing)
            Assert.True(HMIFixture.WaitFor(Function() Written AndAlso Not T1.InvalidSource AndAlso T1.Value = &H1234))
        End Sub
    End Class
End Namespace
