' The alarm server window: what the engine reports (alarms, notifications,
' connection) and the event log window of the library (UIEvents).
Imports CalvoRix.Client
Imports CalvoRix.Common.UserInterfaces

Public Class UIAlarms
    Inherits Form

    Friend lstEvents As New ListBox
    Friend WithEvents btnEvents As New Button

    Public Sub New()
        Text = "CalvoRix.NET Alarms"
        ClientSize = New Size(560, 360)
        lstEvents.SetBounds(8, 8, 544, 304)
        btnEvents.SetBounds(8, 320, 136, 32)
        btnEvents.Text = "Eventi"
        Controls.AddRange(New Control() {lstEvents, btnEvents})
        AddHandler AllarmEngine.EventHappens, AddressOf onEventHappens
    End Sub

    Private Sub onEventHappens(ByVal [Event] As CalvoRix.Common.Network.Event)
        If IsHandleCreated Then BeginInvoke(New Action(Of String)(AddressOf lstEvents.Items.Add), [Event].Date & " " & [Event].Description)
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        RemoveHandler AllarmEngine.EventHappens, AddressOf onEventHappens
        MyBase.OnFormClosed(e)
    End Sub

    Private Sub btnEvents_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEvents.Click
        Dim Events As New UIEvents
        Events.StoreFile = AllarmEngine.AllarmConfiguration.DataServerPath & "\" & CalvoRix.Common.Resources.FileResources.FileName(CalvoRix.Common.Resources.FileResources.FileNames.EventsFile)
        Events.Show(Me)
    End Sub
End Class
