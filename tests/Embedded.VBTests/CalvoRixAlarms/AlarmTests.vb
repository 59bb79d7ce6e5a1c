Imports CalvoRix.Client
Imports CalvoRix.Client.SystemStructure
Imports CalvoRix.Server
Imports ServerFixture = Embedded.VBTests.CalvoRix.DataServerFixture

Namespace CalvoRixAlarms
    ''' <summary>
    ''' The alarm server as StartAlarms runs it (configuration with the GSM modem of stubs/CalvoRixDevice on
    ''' COM5, Initialize, ConnectToServer, OpenSystem) against the data server of the data-server tests.
    ''' The licence check drops every client: its requests are taken as acceptance would (ServerFixture.Accept).
    ''' </summary>
    Public Class AlarmTests
        Implements IClassFixture(Of ServerFixture)

        Private F As ServerFixture

        Public Sub New(ByVal Fixture As ServerFixture)
            F = Fixture
        End Sub

        Private Shared Function WaitFor(ByVal Condition As Func(Of Boolean), ByVal Seconds As Integer) As Boolean
            Dim Limit As Date = Now.AddSeconds(Seconds)
            While Now < Limit AndAlso Not Condition()
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            End While
            Return Condition()
        End Function

        <Fact>
        Public Sub RaisesAnAlarmFromTheTagsValueSavesItsStatusListsItInTheEventLogSendsAnSMSWritesTheHTMLReportAndClearsItWhenTheValueReenters()
            Dim Dir As String = ServerEngine.ServerConfiguration.DataServerPath
            Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            l.Start()
            Dim Port As Integer = CType(l.LocalEndpoint, Net.IPEndPoint).Port
            l.Stop()
            Dim Modem As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(Path.GetDirectoryName(GetType(AlarmTests).Assembly.Location), "CalvoRixDevice.exe") & """ modem " & Port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim Socat As Process = Nothing
            AddHandler ServerEngine.MessageReceived, AddressOf ServerFixture.Accept
            Try
                Modem.StandardOutput.ReadLine()
                Socat = Process.Start(New ProcessStartInfo("socat", "pty,link=" & Dir & "/COM5,raw,echo=0 tcp:127.0.0.1:" & Port) With {.UseShellExecute = False})
                While Not File.Exists(Dir & "/COM5")
                    Threading.Thread.Sleep(100)
                End While
                Environment.SetEnvironmentVariable("CALVORIX_COM5", Dir & "/COM5")

                AllarmEngine.AllarmConfiguration = New AlarmServer.AllarmConfiguration With {.IOServerIP = "127.0.0.1", .IOServerListenPort = F.Port, _
                    .NetPassword = ServerFixture.PASSWORD, .DataServerPath = Dir, .GSMEnabled = True, .GSMConfiguration = "COM5,19200,n,8,1", _
                    .GSMStartTime = New Date(2000, 1, 1, 0, 0, 0), .GSMStopTime = New Date(2000, 1, 1, 23, 59, 0)}
                AllarmEngine.Initialize()
                Dim Sys As New SystemStructure.System With {.Name = "Allarmi"}
                Dim T1 As New NumericTag With {.Name = "T1", .Description = "Caldaia", .Allarm = True, .SMSAllarm = True, .MinValue = 0, .MaxValue = 1000, _
                    .AllarmThresholdMinValue = 0, .AllarmThresholdMaxValue = 100, .Source = New Global.CalvoRix.Common.Network.Source With {.Channel = 1, .FromAddress = 24, .ToAddress = 25}}
                T1.WriteTag = True
                Sys.Tags.Add(T1)
                Sys.Signalations.Add(New Signalation With {.Address = "3331234567", .Alarm = True})
                ClientEngine.SaveSystem(Sys)
                Directory.CreateDirectory(Dir & "/Reports")
                File.WriteAllText(Sys.ConfigurationURL & "/Rapporto.htm", "<html><title>R</title><syscupdatetime>1</syscupdatetime><syscwebfile>r.htm</syscwebfile>T1=<sysctag><source>T1</source></sysctag></html>")
                AllarmEngine.ConnectToServer()
                Assert.True(WaitFor(Function() ServerEngine.IsServerAllarmConnect(), 10))
                Dim Hmi As New Global.Embedded.VBTests.CalvoRix.TestClient(F.Port)
                Hmi.Send(Of Global.CalvoRix.Common.Network.TCPEvent)(New Global.CalvoRix.Common.Network.Event(Global.CalvoRix.Common.Network.Event.EventGroup.OTHERS) With {.Notify = Global.CalvoRix.Common.Network.Event.NotifyType.SYSTEMOPEN, .SystemName = "Allarmi", .Argument = "<CH:1>"}.CreateTCPMessage())
                Assert.True(WaitFor(Function() AllarmEngine.UpdatingSystems("Allarmi") IsNot Nothing, 10))
                Dim Opened As AlarmServer.SystemAllarm = AllarmEngine.UpdatingSystems("Allarmi")
                Assert.True(WaitFor(Function() File.Exists(AlarmServer.SystemAllarm.StatusFileByName("Allarmi")), 10))

                AllarmEngine.SendWriteBufferMission(Opened.Tags("T1"), New Byte() {44, 1}, Nothing, Nothing)
                Assert.True(WaitFor(Function() Opened.Tags("T1").AlarmStatus, 10))
                Assert.True(WaitFor(Function() AllarmEngine.LoadSystemStatus("Allarmi")("T1").Alarm, 10))
                Dim Log As New Global.CalvoRix.Common.UserInterfaces.UIEvents ' the event log window lists the alarm in red
                Assert.True(WaitFor(Function()
                                        Log.StoreFile = Dir & "\" & Global.CalvoRix.Common.Resources.FileResources.FileName(Global.CalvoRix.Common.Resources.FileResources.FileNames.EventsFile)
                                        Return CType(Log.Controls.Find("lswEvents", True)(0), ListView).Items.Cast(Of ListViewItem)().Any(Function(i) i.ForeColor = Color.Red AndAlso i.Text.EndsWith("(T1)"))
                                    End Function, 10))
                Log.Dispose()
                Dim Sms As Threading.Tasks.Task(Of String) = Modem.StandardOutput.ReadLineAsync()
                Assert.True(WaitFor(Function() Sms.IsCompleted, 15))
                Assert.StartsWith("SMS to 3331234567: ", Sms.Result)
                Assert.True(WaitFor(Function() File.Exists(Dir & "/Reports/r.htm") AndAlso File.ReadAllText(Dir & "/Reports/r.htm").Contains("T1=300"), 15))
                AllarmEngine.SendWriteBufferMission(Opened.Tags("T1"), New Byte() {50, 0}, Nothing, Nothing)
                Assert.True(WaitFor(Function() Not AllarmEngine.LoadSystemStatus("Allarmi")("T1").Alarm, 10))
            Finally
                RemoveHandler ServerEngine.MessageReceived, AddressOf ServerFixture.Accept
                AllarmEngine.Close()
                WaitFor(Function() Not ServerEngine.IsServerAllarmConnect(), 10)
                For Each t As String In New String() {"mTimer", "mAlarmTimer", "mSMSSchedulerTimer"} ' the program ends here; the test run goes on
                    CType(GetType(AllarmEngine).GetProperty(t, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), Timer).Stop()
                Next
                If Socat IsNot Nothing AndAlso Not Socat.HasExited Then Socat.Kill()
                If Not Modem.HasExited Then Modem.Kill()
            End Try
        End Sub

        ''' <summary>
        ''' An alarm found in a polling pass while the network thread opens a system (it holds the systems'
        ''' lock and then adds the system's polling missions): the pass waits for that open, and the open
        ''' gets the missions' lock.
        ''' </summary>
        <Fact>
        Public Sub AnAlarmFoundWhileASystemIsOpeningLetsTheOpenAddItsPollingMissions()
            Dim Missions As Reflection.FieldInfo = GetType(AllarmEngine).GetField("mMissions", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
            Dim Tick As Reflection.PropertyInfo = GetType(AllarmEngine).GetProperty("mTimer", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
            Dim Before As Object() = {Missions.GetValue(Nothing), Tick.GetValue(Nothing), AllarmEngine.UpdatingSystems, AllarmEngine.MissionsLocker, AllarmEngine.SystemLocker}
            Missions.SetValue(Nothing, New Global.CalvoRix.Common.Network.Missions)
            Tick.SetValue(Nothing, New Timer)
            AllarmEngine.UpdatingSystems = New AlarmServer.SystemAllarms
            AllarmEngine.MissionsLocker = New Threading.ReaderWriterLock
            AllarmEngine.SystemLocker = New Threading.ReaderWriterLock
            Try
                Dim D1 As New DigitalTag With {.Name = "D1", .Description = "Porta", .Allarm = True, .ThrowAllarm = 1}
                Dim Polling As New Global.CalvoRix.Client.Network.ReadBufferMission(New Global.CalvoRix.Common.Network.Source With {.Channel = 1, .FromAddress = 20, .ToAddress = 20}, Nothing, Nothing)
                Polling.Tag = D1
                Polling.Buffer = New Byte() {1}
                Polling.Invalid = False
                Polling.Responsed = True
                Polling.UpdateData = True
                AllarmEngine.AddMission(Polling)
                Dim Opening As New Threading.ManualResetEvent(False), Added As Boolean = False
                Dim Network As New Threading.Thread(Sub()
                                                        AllarmEngine.SystemLocker.AcquireWriterLock(-1)
                                                        Opening.Set()
                                                        Threading.Thread.Sleep(500)
                                                        Try
                                                            AllarmEngine.MissionsLocker.AcquireWriterLock(5000)
                                                            Added = True
                                                            AllarmEngine.MissionsLocker.ReleaseWriterLock()
                                                        Catch ex As ApplicationException
                                                        End Try
                                                        AllarmEngine.SystemLocker.ReleaseWriterLock()
                                                    End Sub)
                Network.Start()
                Opening.WaitOne()
                GetType(AllarmEngine).GetMethod("UpdateAllTags", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, Nothing)
                Network.Join()
                Assert.True(Added)
                Assert.True(D1.AlarmStatus)
            Finally
                CType(Tick.GetValue(Nothing), Timer).Stop()
                Missions.SetValue(Nothing, Before(0))
                Tick.SetValue(Nothing, Before(1))
                AllarmEngine.UpdatingSystems = Before(2)
                AllarmEngine.MissionsLocker = Before(3)
                AllarmEngine.SystemLocker = Before(4)
            End Try
        End Sub

        ''' <summary>A report's read of a digital tag that gets no answer times out after the 5 s tick has released the report.</summary>
        <Fact>
        Public Sub AReportReadThatTimesOutAfterItsReportWasReleasedIsDropped()
            Dim Report As Reflection.FieldInfo = GetType(AllarmEngine).GetField("UpdatingReport", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
            Dim Before As Object = Report.GetValue(Nothing)
            Report.SetValue(Nothing, Nothing)
            Try
                Dim D1 As New DigitalTag With {.Name = "D1", .Source = New Global.CalvoRix.Common.Network.Source With {.Channel = 1, .FromAddress = 20, .ToAddress = 20}}
                Dim Read As Global.CalvoRix.Common.Network.ClientMission = D1.CreateReadMission(Nothing, Nothing)
                GetType(AllarmEngine).GetMethod("ReadTimeout", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, New Object() {Read})
            Finally
                Report.SetValue(Nothing, Before)
            End Try
        End Sub

        ''' <summary>
        ''' Two open systems with a report each, both due in the same 5 s tick: the reads of each tick
        ''' answer before the next one, and each report is filled.
        ''' </summary>
        <Fact>
        Public Sub ReportsOfTwoOpenSystemsDueInTheSameTickAreEachFilledOnceTheirReadsAnswer()
            Dim Missions As Reflection.FieldInfo = GetType(AllarmEngine).GetField("mMissions", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
            Dim Report As Reflection.FieldInfo = GetType(AllarmEngine).GetField("UpdatingReport", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
            Dim Before As Object() = {Missions.GetValue(Nothing), Report.GetValue(Nothing)}
            Dim Queue As New Global.CalvoRix.Common.Network.Missions
            Missions.SetValue(Nothing, Queue)
            Report.SetValue(Nothing, Nothing)
            Try
                Dim Dir As String = Path.Combine(Path.GetTempPath(), "calvorix" & Guid.NewGuid().ToString("N"))
                Directory.CreateDirectory(Dir)
                Dim Systems As New List(Of AlarmServer.SystemAllarm)
                For Each Name As String In New String() {"D1", "D2"}
                    Dim Plant As New SystemStructure.System With {.Name = "Impianto" & Name}
                    Plant.Tags.Add(New DigitalTag With {.Name = Name, .Source = New Global.CalvoRix.Common.Network.Source With {.Channel = 1, .FromAddress = 20, .ToAddress = 20}})
                    File.WriteAllText(Path.Combine(Dir, Name & ".htm"), "<html><title>" & Name & "</title>" & Name & "=<sysctag><source>" & Name & "</source></sysctag></html>")
                    Systems.Add(New AlarmServer.SystemAllarm With {.Name = Plant.Name, .HTMLReports = New List(Of Global.CalvoRix.Client.Reports.HTMLReport) From {
                        Global.CalvoRix.Client.Reports.HTMLReport.LoadReport(Path.Combine(Dir, Name & ".htm"), Plant)}})
                Next
                For Tick As Integer = 1 To 3
                    For Each s As AlarmServer.SystemAllarm In Systems
                        AllarmEngine.ManageReport(s)
                    Next
                    While Queue.Count > 0
                        Dim Read As Global.CalvoRix.Common.Network.ClientMission = CType(Queue.GetAt(0), Global.CalvoRix.Common.Network.ClientMission)
                        Queue.Remove(Read)
                        Read.Invalid = False
                        Read.InvokeOkCallBack()
                    End While
                Next
                Assert.All(Systems, Sub(s) Assert.Contains("=False<", s.HTMLReports(0).FilledHtml))
            Finally
                Missions.SetValue(Nothing, Before(0))
                Report.SetValue(Nothing, Before(1))
            End Try
        End Sub
    End Class
End Namespace
