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
    ''' "Prova" opened at start: page Home with icons on tags T1 (two bytes at 16 on channel 1), D1 (bit 3 at
    ''' 20) and the PID P1 (parameters at 64); page Second; page Misure with one icon; page OPC with tags of
    ''' the OPC server stand-in; page Caldaia with an icon on T2 (two bytes at 24), a tag no other page shows.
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
            ClientEngine.Security.Logins.Add(New Login With {.UserName = "operatore", .Password = "op", .Level = Security.LevelOfSecurity.Level1})
            ClientEngine.SaveSecurity()
            Dim Sys As New SystemStructure.System With {.Name = "Prova"}
            Dim T1 As New NumericTag With {.Name = "T1", .Source = New Global.CalvoRix.Common.Network.Source With {.Channel = 1, .FromAddress = 16, .ToAddress = 17}}
            T1.WriteTag = True
            T1.PasswordRequired = False
            Sys.Tags.Add(T1)
            Dim D1 As New DigitalTag With {.Name = "D1", .NumberOfBit = 3, .PasswordRequired = False, .Source = New Global.CalvoRix.Common.Network.Source With {.Channel = 1, .FromAddress = 20, .ToAddress = 20}}
            D1.WriteTag = True
            Sys.Tags.Add(D1)
            Dim Home As New Page With {.Name = "Home"}
            Dim Icon As New AnalogIcon With {.Name = "A1", .Selectable = True, .SourceTags = New Specialized.StringCollection, .Font = New Font("Arial", 8), .Location = New Point(10, 10), .Size = New Size(80, 30)}
            Icon.SourceTags.Add("T1")
            Home.Icons.Add(Icon)
            Dim DIcon As New DigitalIcon With {.Name = "D1", .SourceTags = New Specialized.StringCollection, .Font = New Font("Arial", 8), .Location = New Point(10, 50), .Size = New Size(30, 30)}
            DIcon.SourceTags.Add("D1")
            Home.Icons.Add(DIcon)
            Dim P1 As New PICPIDTag With {.Name = "P1", .PasswordRequired = False, .ProgramBufferAddress = 64, .Type = PIDTag.PIDType.PID, .Source = New Global.CalvoRix.Common.Network.Source With {.Channel = 1, .FromAddress = 40, .ToAddress = 41}}
            P1.Formula = New Global.CalvoRix.Lib.Formula("ME")
            P1.InvFormula = New Global.CalvoRix.Lib.Formula("ME")
            P1.WriteTag = True
            Sys.Tags.Add(P1)
            Dim PIcon As New PIDIcon With {.Name = "P1", .Selectable = True, .Format = "{0:#0}", .SourceTags = New Specialized.StringCollection From {"P1"}, .Font = New Font("Arial", 8)}
            Home.Icons.Add(PIcon)
            Dim C1 As New PICCompensatorTag With {.Name = "C1", .PasswordRequired = False, .ProgramBufferAddress = 96, .Formula = New Global.CalvoRix.Lib.Formula("ME"), .InvFormula = New Global.CalvoRix.Lib.Formula("ME"), .Source = New Global.CalvoRix.Common.Network.Source With {.Channel = 1, .FromAddress = 44, .ToAddress = 45}}
            C1.WriteTag = True
            Sys.Tags.Add(C1)
            Dim R1 As New PICRegOnOffTag With {.Name = "R1", .PasswordRequired = False, .ProgramBufferAddress = 128, .Formula = New Global.CalvoRix.Lib.Formula("ME"), .InvFormula = New Global.CalvoRix.Lib.Formula("ME"), .Source = New Global.CalvoRix.Common.Network.Source With {.Channel = 1, .FromAddress = 48, .ToAddress = 49}}
            R1.WriteTag = True
            Sys.Tags.Add(R1)
            Home.Icons.Add(New RegOnOffIcon With {.Name = "R1", .Format = "{0:#0}", .SourceTags = New Specialized.StringCollection From {"R1"}, .Font = New Font("Arial", 8)})
            Dim W1 As New PICOnOffProgramTag With {.Name = "W1", .PasswordRequired = False, .ProgramBufferAddress = 160, .Source = New Global.CalvoRix.Common.Network.Source With {.Channel = 1, .FromAddress = 52, .ToAddress = 52}}
            W1.WriteTag = True
            Sys.Tags.Add(W1)
            Home.Icons.Add(New OnOffProgramIcon With {.Name = "W1", .SourceTags = New Specialized.StringCollection From {"W1"}, .Font = New Font("Arial", 8)})
            Dim K1 As New PICClockTag With {.Name = "K1", .PasswordRequired = False}
            K1.WriteTag = True
            Sys.Tags.Add(K1)
            Home.Icons.Add(New ClockIcon With {.Name = "K1", .SourceTags = New Specialized.StringCollection From {"K1"}, .Font = New Font("Arial", 8)})
            Home.Icons.Add(New CompensatorIcon With {.Name = "C1", .Format = "{0:#0}", .OutFormat = "{0:#0}", .SourceTags = New Specialized.StringCollection From {"C1"}, .Font = New Font("Arial", 8)})
            Sys.Pages.Add(Home)
            Sys.Pages.Add(New Page With {.Name = "Second"})
            Dim Sizes As New Page With {.Name = "Misure"}
            Sizes.Icons.Add(New DigitalIcon With {.Name = "D2", .SourceTags = New Specialized.StringCollection, .Font = New Font("Arial", 8), .Location = New Point(117, 40), .Size = New Size(100, 30)})
            Sys.Pages.Add(Sizes)
            Dim OPCPage As New Page With {.Name = "OPC"}
            For Each n As String In New String() {"O1", "O2", "O3"}
                Dim t As Tag = If(n = "O2", CType(New DigitalTag, Tag), New NumericTag)
                t.Name = n
                t.IsOPCItem = True
                t.OPCItem = "localhost\OPCSimulation.Server\Bucket." & n
                Sys.Tags.Add(t)
                Dim i As Icon = If(n = "O2", CType(New DigitalIcon, Icon), New AnalogIcon)
                i.Name = n
                i.SourceTags = New Specialized.StringCollection From {n}
                i.Font = New Font("Arial", 8)
                OPCPage.Icons.Add(i)
            Next
            Sys.Pages.Add(OPCPage)
            Dim T2 As New NumericTag With {.Name = "T2", .Source = New Global.CalvoRix.Common.Network.Source With {.Channel = 1, .FromAddress = 24, .ToAddress = 25}}
            Sys.Tags.Add(T2)
            Dim Boiler As New Page With {.Name = "Caldaia"}
            Boiler.Icons.Add(New AnalogIcon With {.Name = "A2", .SourceTags = New Specialized.StringCollection From {"T2"}, .Font = New Font("Arial", 8)})
            Sys.Pages.Add(Boiler)
            ClientEngine.SaveSystem(Sys)

            ClientEngine.Initialize(ClientEngine.TypeOfClientEngine.HMI)
            ClientEngine.LoadSecurity()
            AddHandler ServerEngine.MessageReceived, AddressOf LetIn
            ClientEngine.ConnectToServer()
            Host = New Global.CalvoRixHMI.UIHMI
            Dim h As IntPtr = Host.Handle
            Host.OpenSystem("Prova")
            If Not WaitFor(Function() Host.MdiChildren.Length > 0) Then Throw New TimeoutException("system Prova not opened")
        End Sub

        ''' <summary>The windows' own message boxes (write done, errors) are answered as a user would: closed.</summary>
        Private WithEvents Dismiss As New Timer With {.Interval = 200, .Enabled = True}

        Private Sub Dismiss_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Dismiss.Tick
            For Each w As Form In Application.OpenForms.Cast(Of Form).ToArray()
                If w.GetType().Name = "MessageBoxForm" Then w.Close()
            Next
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
            Dismiss.Dispose()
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
        End Sub


        Private Shared Function Find(ByVal Win As Control, ByVal Name As String) As Control
            Return Win.Controls.Find(Name, True)(0)
        End Function

        Private Shared Sub Click(ByVal Win As Control, ByVal Name As String)
            CType(Find(Win, Name), Button).PerformClick()
            Application.DoEvents()
        End Sub

        Private Function HomeIcon(ByVal Name As String) As Icon
            Return CType(F.Host.MdiChildren(0), UIRunTimePage).Page.Icons(Name)
        End Function

        <Fact>
        Public Sub LogsInAndOutThroughTheHostsMenu()
            ClientEngine.Security.Login("operatore", "op")
            Assert.Equal("operatore", ClientEngine.CurrentLoginUserName())
            F.Host.Menu.MenuItems(0).MenuItems(2).PerformClick()
            Assert.Null(ClientEngine.Security.CurrentLogin)
        End Sub

        ''' <summary>The page as the host's OpenPage makes and shows it, on its own: the fixture's host window is never shown, nor are its pages.</summary>
        <Fact>
        Public Sub ThePageShowsItsIconsAtTheirSavedSizeAndPlace()
            Dim Page As UIRunTimePage = ClientEngine.GetRunTimeUIPage("Misure")
            Page.Show()
            Dim Shown As Rectangle = Page.Page.Icons("D2").UI.Bounds
            Page.Close()
            Assert.Equal(New Rectangle(117, 40, 100, 30), Shown)
        End Sub

        <Fact>
        Public Sub ThePageScriptOpensAPageThroughSysCode()
            ClientEngine.SysCodeEngine.Execute("OPENPAGE(Second)")
            Assert.Contains(F.Host.MdiChildren, Function(w) TypeOf w Is UIRunTimePage AndAlso CType(w, UIRunTimePage).Page.Name = "Second")
        End Sub

        ''' <summary>A closed page window stops the polling of the tags only it shows (T2 no longer follows the device); the page opens again, and asked once more stays one window.</summary>
        <Fact>
        Public Sub AClosedPageIsNoLongerPolledAndOpensAgain()
            Dim T2 As NumericTag = ClientEngine.OpenSystem.Tags("T2")
            F.Host.OpenPage("Caldaia")
            ClientEngine.SendWriteBufferMission(T2, New Byte() {5, 0}, Nothing, Nothing)
            Assert.True(HMIFixture.WaitFor(Function() T2.Value = 5))
            ' The fixture's host is never shown, so its pages have no window until asked: this one gets its window, as a page on screen has.
            Dim Page As Form = F.Host.MdiChildren.Single(Function(w) w.Text = "Caldaia")
            Dim Handle As IntPtr = Page.Handle
            Page.Close()
            ClientEngine.SendWriteBufferMission(T2, New Byte() {9, 0}, Nothing, Nothing)
            Assert.False(HMIFixture.WaitFor(Function() T2.Value = 9, 3))
            F.Host.OpenPage("Caldaia")
            Assert.True(HMIFixture.WaitFor(Function() T2.Value = 9))
            F.Host.OpenPage("Caldaia")
            Assert.Single(F.Host.MdiChildren, Function(w) w.Text = "Caldaia")
        End Sub

        <Fact>
        Public Sub OpeningASystemClosesThePagesOfTheOneOpenBefore()
            Dim Before As SystemStructure.System = ClientEngine.OpenSystem
            F.Host.OpenSystem("Prova")
            Assert.True(HMIFixture.WaitFor(Function() ClientEngine.OpenSystem IsNot Before))
            Assert.Equal({ClientEngine.OpenSystem.Pages("Home")}, F.Host.MdiChildren.OfType(Of UIRunTimePage).Select(Function(w) w.Page))
        End Sub

        <Fact>
        Public Sub TheAnalogAndDigitalIconWindowsWriteTheirTags()
            Dim Analog As UIRunTimeIconProperties = UIRunTimeIconProperties.GetForm(HomeIcon("A1"))
            Analog.Show()
            Click(Analog, "btnModify")
            CType(Find(Analog, "txtValue"), Global.CalvoRix.Lib.CalvoRixDigitalNumber).Value = 300
            Click(Analog, "btnWrite")
            Dim T1 As NumericTag = ClientEngine.OpenSystem.Tags("T1")
            Assert.True(HMIFixture.WaitFor(Function() T1.Value = 300))
            Analog.Close()

            Dim Digital As UIRunTimeIconProperties = UIRunTimeIconProperties.GetForm(HomeIcon("D1"))
            Digital.Show()
            Dim D1 As DigitalTag = ClientEngine.OpenSystem.Tags("D1")
            Dim Before As Boolean = D1.Value
            Click(Digital, "btnModify")
            If Not Before Then Click(Digital, "btnModifyStatus")
            Click(Digital, "btnWrite")
            Assert.True(HMIFixture.WaitFor(Function() D1.Value <> Before))
            Digital.Close()
        End Sub

        ''' <summary>A digital icon may show a numeric tag (T1): its window's Write goes through without an error.</summary>
        <Fact>
        Public Sub TheDigitalIconWindowOfANumericTagWrites()
            Dim Icon As New DigitalIcon With {.Name = "D3", .SourceTags = New Specialized.StringCollection From {"T1"}, .Font = New Font("Arial", 8), .Tags = ClientEngine.OpenSystem.Tags}
            Dim Win As UIRunTimeIconProperties = UIRunTimeIconProperties.GetForm(Icon)
            Win.Show()
            Click(Win, "btnModify")
            Click(Win, "btnWrite")
            Win.Close()
        End Sub

        <Fact>
        Public Sub OPCTagsOfAnOpenPageTakeTheServersValuesAndQuality()
            Dim Sim As New Global.OPCSimulation.Server
            Sim.Write("Bucket.O1", 42.5)
            Sim.Write("Bucket.O2", True)
            F.Host.OpenPage("OPC")
            Dim O1 As NumericTag = ClientEngine.OpenSystem.Tags("O1"), O2 As DigitalTag = ClientEngine.OpenSystem.Tags("O2")
            Assert.True(HMIFixture.WaitFor(Function() Not O1.InvalidSource AndAlso O1.Value = 42.5 AndAlso Not O2.InvalidSource AndAlso O2.Value))
            Assert.True(ClientEngine.OpenSystem.Tags("O3").InvalidSource)
        End Sub

        <Fact>
        Public Sub TheGraphButtonOfAnIconWindowOpensATrendOfItsTag()
            Dim Home As UIRunTimePage = F.Host.MdiChildren(0)
            Home.GetType().GetMethod("MouseLeftOnIcon", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Home, New Object() {HomeIcon("A1")})
            Dim Win As Form = Application.OpenForms.Cast(Of Form).Single(Function(w) TypeOf w Is UIRunTimeAnalogIconProperties)
            Click(Win, "btnGraph")
            Dim Chart As Global.CalvoRix.Common.UserInterfaces.UIChart = F.Host.MdiChildren.OfType(Of Global.CalvoRix.Common.UserInterfaces.UIChart).Single()
            Dim Track As Global.CalvoRix.Lib.Track = Chart.Trend.tracks.ItembyID(0)
            Assert.Equal("T1", Track.Tag)
            ClientEngine.SendWriteBufferMission(ClientEngine.OpenSystem.Tags("T1"), New Byte() {7, 0}, Nothing, Nothing)
            Assert.True(HMIFixture.WaitFor(Function() Track.Count > 0 AndAlso Track.Item(Track.Count - 1).Y = 7))
            Chart.Close()
            Win.Close()
        End Sub

        ' Closing the trend of a tag the open page shows leaves the tag polled.
        <Fact>
        Public Sub ATagStillUpdatesOnItsPageAfterItsTrendIsClosed()
            Dim Home As UIRunTimePage = F.Host.MdiChildren(0)
            Home.GetType().GetMethod("MouseLeftOnIcon", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Home, New Object() {HomeIcon("A1")})
            Dim Win As Form = Application.OpenForms.Cast(Of Form).Single(Function(w) TypeOf w Is UIRunTimeAnalogIconProperties)
            Click(Win, "btnGraph")
            Dim Chart As Form = F.Host.MdiChildren.OfType(Of Global.CalvoRix.Common.UserInterfaces.UIChart).Single()
            Dim Handle As IntPtr = Chart.Handle
            Chart.Close()
            Win.Close()
            Dim T1 As NumericTag = ClientEngine.OpenSystem.Tags("T1")
            ClientEngine.SendWriteBufferMission(T1, New Byte() {11, 0}, Nothing, Nothing)
            Assert.True(HMIFixture.WaitFor(Function() Not T1.InvalidSource AndAlso T1.Value = 11))
        End Sub

        ''' <summary>The trend's print button prints its chart on the default printer: the PDF file printer .ci/run sets up (cups-pdf, into ~/PDF).</summary>
        <Fact>
        Public Sub TheTrendWindowPrintsItsChartOnThePrinter()
            Dim Home As UIRunTimePage = F.Host.MdiChildren(0)
            Home.GetType().GetMethod("MouseLeftOnIcon", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Home, New Object() {HomeIcon("A1")})
            Dim Win As Form = Application.OpenForms.Cast(Of Form).Single(Function(w) TypeOf w Is UIRunTimeAnalogIconProperties)
            Click(Win, "btnGraph")
            Dim Chart As Form = F.Host.MdiChildren.OfType(Of Global.CalvoRix.Common.UserInterfaces.UIChart).Single()
            Dim Pdfs As String = If(Environment.GetEnvironmentVariable("PDF_FOLDER"), IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")), Start As Date = Now.AddSeconds(-1)
            Dim Answer As New Timer With {.Interval = 200}
            AddHandler Answer.Tick, Sub()
                                        Dim Dialog As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(w) w.GetType().Name = "DialogForm" AndAlso w.Text = "Print")
                                        If Dialog IsNot Nothing Then Dialog.Controls.OfType(Of Button).Single(Function(b) b.Text = "OK").PerformClick()
                                    End Sub
            Answer.Start()
            Dim Bar As ToolBar = Find(Chart, "tlb")
            GetType(ToolBar).GetMethod("OnButtonClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Bar, New Object() {New ToolBarButtonClickEventArgs(Bar.Buttons.Cast(Of ToolBarButton).Single(Function(b) b.ToolTipText = "Stampa"))})
            Answer.Dispose()
            Chart.Close()
            Win.Close()
            Assert.True(HMIFixture.WaitFor(Function() IO.Directory.Exists(Pdfs) AndAlso IO.Directory.GetFiles(Pdfs, "*.pdf").Any(Function(f) IO.File.GetLastWriteTime(f) >= Start), 30))
        End Sub

        <Fact>
        Public Sub TheEventLogListsALoginTheDataServerStored()
            ClientEngine.Security.Login("operatore", "op")
            ClientEngine.Security.Logout()
            Threading.Thread.Sleep(1000)
            F.Host.Menu.MenuItems(0).MenuItems(3).PerformClick()
            Dim Events As Form = F.Host.MdiChildren.Single(Function(w) TypeOf w Is Global.CalvoRix.Common.UserInterfaces.UIEvents)
            Dim List As ListView = Find(Events, "lswEvents")
            Assert.Contains(List.Items.Cast(Of ListViewItem), Function(i) i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Any(Function(s) s.Text = "operatore"))
            Events.Close()
        End Sub

        <Fact>
        Public Sub TheDetailsWindowShowsTheTagAndFollowsItsValue()
            Dim T1 As NumericTag = ClientEngine.OpenSystem.Tags("T1")
            ClientEngine.SendWriteBufferMission(T1, New Byte() {&H34, &H12}, Nothing, Nothing)
            Dim Win As UIRunTimeIconProperties = UIRunTimeIconProperties.GetForm(HomeIcon("A1"))
            Win.Show()
            Assert.True(HMIFixture.WaitFor(Function() T1.Value = &H1234))
            Dim Shown As New List(Of String)
            Dim Watch As New Timer With {.Interval = 100}
            AddHandler Watch.Tick, Sub()
                                       Dim Details As Form = Application.OpenForms.OfType(Of UIIconDetails)().FirstOrDefault()
                                       If Details Is Nothing Then Return
                                       Shown.Add(Find(Details, "txtDetails").Text)
                                       If Shown.Count = 1 Then ClientEngine.SendWriteBufferMission(T1, New Byte() {7, 0}, Nothing, Nothing)
                                       If Shown.Last().Contains("Dec:" & vbTab & vbTab & "7" & vbCrLf) OrElse Shown.Count > 100 Then Details.Close()
                                   End Sub
            Watch.Start()
            Click(Win, "btnDetails")
            Watch.Dispose()
            Win.Close()
            Assert.Contains("Tag:" & vbTab & "T1", Shown.First())
            Assert.Contains("Dec:" & vbTab & vbTab & "4660" & vbCrLf, Shown.First())
            Assert.Contains("Dec:" & vbTab & vbTab & "7" & vbCrLf, Shown.Last())
        End Sub

        ''' <summary>Opens the icon's window, waits for its read, writes Values (box name, value) and reads them back in a new window.</summary>
        Private Sub WritesAndReadsBack(ByVal IconName As String, ByVal Values As Dictionary(Of String, Double))
            Dim Win As UIRunTimeIconProperties = UIRunTimeIconProperties.GetForm(HomeIcon(IconName))
            Win.Show()
            Dim First As Control = Find(Win, Values.Keys.First())
            Assert.True(HMIFixture.WaitFor(Function() First.Text <> ""))
            Click(Win, "btnModify")
            For Each v In Values
                CObj(Find(Win, v.Key)).Value = v.Value
            Next
            Click(Win, "btnWrite")
            HMIFixture.WaitFor(Function() False, 2)
            Win.Close()
            Win = UIRunTimeIconProperties.GetForm(HomeIcon(IconName))
            Win.Show()
            Dim Read As Control = Find(Win, Values.Keys.First())
            Assert.True(HMIFixture.WaitFor(Function() Read.Text <> "" AndAlso Values.All(Function(v) CObj(Find(Win, v.Key)).Value = v.Value)), IconName)
            Win.Close()
        End Sub

        <Fact>
        Public Sub TheClockWindowShowsTheControllersClockAndSetsIt()
            ClientEngine.SendWriteBufferMission(ClientEngine.OpenSystem.Tags("K1"), New Byte() {&H30, &H12, &H15, &H6, 26, 0}, Nothing, Nothing)
            Dim Win As UIRunTimeIconProperties = UIRunTimeIconProperties.GetForm(HomeIcon("K1"))
            Win.Show()
            Dim Hours As Object = Find(Win, "txtHours"), Days As Object = Find(Win, "txtDays"), Year As Object = Find(Win, "txtYear")
            Assert.True(HMIFixture.WaitFor(Function() Hours.Value = 12 AndAlso Days.Value = 15 AndAlso Year.Value = 2026))
            Dim Events As New List(Of String)
            Dim Handler As ClientEngine.EventHappensEventHandler = Sub(ev) Events.Add(ev.Description)
            AddHandler ClientEngine.EventHappens, Handler
            Click(Win, "btnModify")
            Hours.Value = 9
            Click(Win, "btnWrite")
            Assert.True(HMIFixture.WaitFor(Function() Events.Any(Function(d) d.Contains("(K1)") AndAlso d.Contains("09:30"))))
            RemoveHandler ClientEngine.EventHappens, Handler
            Win.Close()
        End Sub

        <Fact>
        Public Sub TheOnOffProgramWindowReadsAndWritesItsProgram()
            Dim Win As UIRunTimeIconProperties = UIRunTimeIconProperties.GetForm(HomeIcon("W1"))
            Win.Show()
            HMIFixture.WaitFor(Function() False, 2)
            Click(Win, "btnModify")
            CType(Find(Win, "rdbMan"), RadioButton).Checked = True
            CType(Find(Win, "chkOutput"), CheckBox).Checked = True
            Click(Win, "btnWrite")
            HMIFixture.WaitFor(Function() False, 2)
            Win.Close()
            Win = UIRunTimeIconProperties.GetForm(HomeIcon("W1"))
            Win.Show()
            Assert.True(HMIFixture.WaitFor(Function() CType(Find(Win, "rdbMan"), RadioButton).Checked AndAlso CType(Find(Win, "chkOutput"), CheckBox).Checked))
            Win.Close()
        End Sub

        ''' <summary>The program window is closed before the read it sends on opening is answered: the answer is dropped and the tags keep updating.</summary>
        <Fact>
        Public Sub AnIconWindowClosedBeforeItsReadIsAnsweredLeavesTheTagsUpdating()
            Dim Win As UIRunTimeIconProperties = UIRunTimeIconProperties.GetForm(HomeIcon("W1"))
            Win.Show()
            Win.Close()
            HMIFixture.WaitFor(Function() False, 10)
            Dim T1 As NumericTag = ClientEngine.OpenSystem.Tags("T1")
            ClientEngine.SendWriteBufferMission(T1, New Byte() {12, 0}, Nothing, Nothing)
            Assert.True(HMIFixture.WaitFor(Function() Not T1.InvalidSource AndAlso T1.Value = 12))
        End Sub

        ''' <summary>The first write of the program goes to a line with no controller and times out; Modify and Write pressed again send the same program.</summary>
        <Fact>
        Public Sub TheOnOffProgramWindowSendsTheProgramAgainAfterItsWriteTimedOut()
            Dim Writes As Integer = 0
            Dim Lost As ServerEngine.MessageReceivedEventHandler = Sub(m)
                                                                      If TypeOf m Is Global.CalvoRix.Common.Network.TCPWriteBuffer Then
                                                                          Dim w As Global.CalvoRix.Common.Network.TCPWriteBuffer = CType(m, Global.CalvoRix.Common.Network.TCPWriteBuffer)
                                                                          Dim Src As Global.CalvoRix.Common.Network.Source = Global.CalvoRix.Common.Network.Source.Parse(w.Source)
                                                                          If Src.FromAddress < 160 Then Return
                                                                          Writes += 1
                                                                          If Writes = 1 Then
                                                                              Src.Channel = 9
                                                                              w.Source = Src.ToString
                                                                          End If
                                                                      End If
                                                                  End Sub
            AddHandler ServerEngine.MessageReceived, Lost
            Dim Win As UIRunTimeIconProperties = UIRunTimeIconProperties.GetForm(HomeIcon("W1"))
            Try
                Win.Show()
                HMIFixture.WaitFor(Function() False, 2)
                Click(Win, "btnModify")
                Dim Manual As Boolean = Not CType(Find(Win, "rdbMan"), RadioButton).Checked
                CType(Find(Win, If(Manual, "rdbMan", "rdbAuto")), RadioButton).Checked = True
                Click(Win, "btnWrite")
                Assert.True(HMIFixture.WaitFor(Function() Not Find(Win, "btnWrite").Visible, 40))
                Click(Win, "btnModify")
                Click(Win, "btnWrite")
                Assert.True(HMIFixture.WaitFor(Function() Writes = 2))
                HMIFixture.WaitFor(Function() False, 2)
                Win.Close()
                Win = UIRunTimeIconProperties.GetForm(HomeIcon("W1"))
                Win.Show()
                Assert.True(HMIFixture.WaitFor(Function() CType(Find(Win, "rdbMan"), RadioButton).Checked = Manual AndAlso CType(Find(Win, "rdbAuto"), RadioButton).Checked <> Manual))
            Finally
                RemoveHandler ServerEngine.MessageReceived, Lost
                Win.Close()
            End Try
        End Sub

        <Fact>
        Public Sub ThePIDCompensatorAndRegOnOffWindowsReadAndWriteTheirParameters()
            WritesAndReadsBack("P1", New Dictionary(Of String, Double) From {{"txtSetpoint", 21}, {"txtBp", 5}, {"txtMaxOutput", 100}})
            WritesAndReadsBack("C1", New Dictionary(Of String, Double) From {{"txtBasePoint", 18}, {"txtDeltaDX", 100}, {"txtDeltaSX", 50}, {"txtA", 50}})
            WritesAndReadsBack("R1", New Dictionary(Of String, Double) From {{"txtSetpoint", 22}, {"txtXdz1", 40}, {"txtDx1", 60}})
        End Sub

        ''' <summary>The RegOnOff window of a PIC controller (R1) keeps polling past its sixth tick (1 s each) with no error in its timer.</summary>
        <Fact>
        Public Sub TheRegOnOffWindowOfAPICControllerPollsWithoutErrors()
            Dim Win As UIRunTimeIconProperties = UIRunTimeIconProperties.GetForm(HomeIcon("R1"))
            Win.Show()
            Try
                HMIFixture.WaitFor(Function() False, 8)
            Finally
                Win.Close()
            End Try
        End Sub
    End Class
End Namespace
