' The data server window: the clients connected and refused, the events, the
' devices (a double click opens the device's own dialog, Device.GetConfigurationForm, and saves the
' configuration) and the network debugging window.
Imports CalvoRix.Server
Imports CalvoRix.Common.UserInterfaces

Public Class UIServer
    Inherits Form

    Friend lvwClients As New ListView
    Friend lstEvents As New ListBox
    Friend lstDevices As New ListBox
    Friend WithEvents btnNetwork As New Button
    Private mDebugging As UINetworkDebugging

    Public Sub New()
        Text = "CalvoRix.NET Data Server - " & ServerEngine.ServerConfiguration.ServerIP & ":" & ServerEngine.ServerConfiguration.ListenPort
        ClientSize = New Size(640, 420)
        lvwClients.SetBounds(8, 8, 624, 160)
        lvwClients.View = View.Details
        lvwClients.FullRowSelect = True
        For Each c As String In New String() {"ID", "Host", "Utente", "Connesso", "Stato"}
            lvwClients.Columns.Add(c, 120)
        Next
        lstEvents.SetBounds(8, 176, 624, 140)
        lstDevices.SetBounds(8, 324, 480, 88)
        btnNetwork.SetBounds(496, 324, 136, 32)
        btnNetwork.Text = "Debug rete"
        For Each Device As CalvoRix.IO.Device In ServerEngine.ServerConfiguration.Devices
            lstDevices.Items.Add(Device.Name)
        Next
        Controls.AddRange(New Control() {lvwClients, lstEvents, lstDevices, btnNetwork})
        AddHandler lstDevices.DoubleClick, AddressOf lstDevices_DoubleClick
        AddHandler ServerEngine.ClientConnected, AddressOf onClientConnected
        AddHandler ServerEngine.ClientDisconnected, AddressOf onClientDisconnected
        AddHandler ServerEngine.EventReceived, AddressOf onEventReceived
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        RemoveHandler ServerEngine.ClientConnected, AddressOf onClientConnected
        RemoveHandler ServerEngine.ClientDisconnected, AddressOf onClientDisconnected
        RemoveHandler ServerEngine.EventReceived, AddressOf onEventReceived
        If mDebugging IsNot Nothing Then
            RemoveHandler ServerEngine.MessageReceived, AddressOf mDebugging.TCPMessageReceived
            RemoveHandler ServerEngine.MessageSent, AddressOf mDebugging.TCPMessageSend
            mDebugging.Dispose()
        End If
        MyBase.OnFormClosed(e)
    End Sub

    Private Sub onClientConnected(ByVal Client As CalvoRix.Server.Network.Client)
        BeginInvoke(New Action(Of CalvoRix.Server.Network.Client, String)(AddressOf ShowClient), Client, "Connesso")
    End Sub

    Private Sub onClientDisconnected(ByVal Client As CalvoRix.Server.Network.Client)
        BeginInvoke(New Action(Of CalvoRix.Server.Network.Client, String)(AddressOf ShowClient), Client, IIf(Client.Refused, "Rifiutato", "Disconnesso"))
    End Sub

    Private Sub ShowClient(ByVal Client As CalvoRix.Server.Network.Client, ByVal State As String)
        Dim Key As String = Client.ID.ToString
        If lvwClients.Items.ContainsKey(Key) Then lvwClients.Items.RemoveByKey(Key)
        Dim Item As ListViewItem = lvwClients.Items.Add(Key, Key, -1)
        Item.SubItems.AddRange(New String() {Client.DNS, Client.CurrentUserName, Client.DateOfConnection.ToString, State})
    End Sub

    Private Sub onEventReceived(ByVal [Event] As CalvoRix.Common.Network.Event)
        ServerEngine.AddEventToStore([Event])
        BeginInvoke(New Action(Of String)(AddressOf lstEvents.Items.Add), [Event].Date & " " & [Event].Description)
    End Sub

    Private Sub lstDevices_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        If lstDevices.SelectedItem Is Nothing Then Exit Sub
        Dim Device As CalvoRix.IO.Device = ServerEngine.ServerConfiguration.Devices(CStr(lstDevices.SelectedItem))
        Dim Form As CalvoRix.IO.UserInterfaces.UIDevicesProperties = Device.GetConfigurationForm()
        If Form Is Nothing Then Exit Sub
        Form.Devices = ServerEngine.ServerConfiguration.Devices
        Form.Drivers = ServerEngine.ServerConfiguration.Drivers
        Form.Device = Device
        If Form.ShowDialog(Me) = DialogResult.OK Then
            lstDevices.Items(lstDevices.SelectedIndex) = Device.Name
            ServerEngine.SaveServerConfiguration()
        End If
    End Sub

    Private Sub btnNetwork_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNetwork.Click
        If mDebugging Is Nothing Then
            mDebugging = New UINetworkDebugging
            AddHandler ServerEngine.MessageReceived, AddressOf mDebugging.TCPMessageReceived
            AddHandler ServerEngine.MessageSent, AddressOf mDebugging.TCPMessageSend
            AddHandler mDebugging.FormClosing, Sub(s As Object, a As FormClosingEventArgs)
                                                   a.Cancel = True
                                                   mDebugging.Hide()
                                               End Sub
        End If
        mDebugging.Show()
    End Sub
End Class
