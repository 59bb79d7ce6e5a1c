' Shows recent outgoing and incoming TCP messages in two list boxes. TCPMessageSend and
' TCPMessageReceived can run on any thread. Each formats one line and posts it with BeginInvoke to
' a Run method, which trims and appends to its list on the UI thread. Nothing is posted while
' chkUpdate is unchecked.
Option Explicit On
Option Strict On
Imports System.Threading

Namespace Common.UserInterfaces
Partial Public Class UINetworkDebugging

    Public Sub New()
        MyBase.New()

        'Chiamata richiesta da Progettazione Windows Form
        InitializeComponent()

    End Sub

#Region " Delegate per aggiornare form da thread esterno "
    ''' <summary>
    ''' Both delegates are created once per form and reused by every BeginInvoke call.
    ''' </summary>
    Dim ThreadSafeTCPMessageSend As New ThreadSafe(AddressOf RunThreadSafeTCPMessageSend)
    Dim ThreadSafeTCPMessageReceived As New ThreadSafe(AddressOf RunThreadSafeTCPMessageReceived)
    Private Delegate Sub ThreadSafe(ByVal s As String)
#End Region
#Region " ThreadSafe events "
    Public Sub TCPMessageReceived(ByVal TCPMessage As Network.TCPMessage)
        If Me.chkUpdate.Checked = False Then Exit Sub
        Dim Details As String = TCPMessage.Details()
        ' The one-element array makes BeginInvoke pass the line as the delegate's single string
        ' argument.
        Dim o(0) As String
        o(0) = TCPMessage.Connection.ID.ToString & " " & TCPMessage.Node & Chr(9) & "<- " & Details
        Me.BeginInvoke(ThreadSafeTCPMessageReceived, o)
    End Sub
    Public Sub TCPMessageSend(ByVal TCPMessage As Network.TCPMessage)
        If Me.chkUpdate.Checked = False Then Exit Sub
        Dim Details As String = TCPMessage.Details()
        Dim o(0) As String
        o(0) = TCPMessage.Connection.HostName & Chr(9) & "-> " & Details
        Me.BeginInvoke(ThreadSafeTCPMessageSend, o)
    End Sub
    Private Sub RunThreadSafeTCPMessageSend(ByVal s As String)
        ' Once the list holds 31 items, each add first drops the oldest item, so the list stays at
        ' 31.
        If Me.lstTCPSendMessages.Items.Count > 30 Then Me.lstTCPSendMessages.Items.RemoveAt(0)
        Me.lstTCPSendMessages.Items.Add(s)
    End Sub
    Private Sub RunThreadSafeTCPMessageReceived(ByVal s As String)
        If Me.lstTCPReceiveMessages.Items.Count > 30 Then Me.lstTCPReceiveMessages.Items.RemoveAt(0)
        Me.lstTCPReceiveMessages.Items.Add(s)
    End Sub
#End Region

    Private Sub UINetworkDebugging_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

    End Sub
End Class
End Namespace
