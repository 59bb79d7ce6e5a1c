' Gives a data logger a blocking Read over the client network. Read builds an inclusive address
' range from the tag's source, sends a one-shot ReadBufferMission through ClientEngine, then polls
' a shared flag every 100 ms. The flag is set under a Monitor lock by OkCallBack or FailCallBack,
' which also store the finished mission. FailCallBack marks that mission invalid. Read returns
' True and the mission's buffer only when it is not invalid.
Imports System.Threading
Imports DataLoggers
Imports CalvoRix.Client.SystemStructure
Imports CalvoRix.Client.Network
Imports CalvoRix.Common.Network

Namespace Client.UserInterfaces
    Public Class ClientCom
        Implements IDataLoggerCom
        Private mtag As Tag
        Public mmission As ReadBufferMission
        Private mendread As Boolean
        Public Function Read(ByVal code As Integer, ByVal address As Integer, _
                             ByVal len As Integer, ByRef buffer() As Byte) As Boolean Implements IDataLoggerCom.Read
            Dim s As New Common.Network.Source
            s.Channel = mtag.Source.Channel
            s.Header = mtag.Source.Header
            s.FromAddress = address
            ' ToAddress is inclusive, so address 100 with len 4 reads 100 to 103.
            s.ToAddress = address + len - 1

            ReDim buffer(len - 1)
            Dim mission As New ReadBufferMission
            mission.Source = s.ToString
            mission.Buffer = buffer
            mission.Ok = AddressOf OkCallBack
            mission.TimeOut = AddressOf FailCallBack
            mission.Tag = mtag
            mission.Polling = False
            ' Both fields are cleared before sending so that a previous read's result is not
            ' picked up.
            mendread = False
            mmission = Nothing
            ClientEngine.SendMission(mission)
            Dim endread As Boolean = False
            ' The calling thread blocks here until one of the callbacks sets mendread.
            While endread = False
                Monitor.Enter(Me)
                endread = mendread
                Monitor.Exit(Me)
                Threading.Thread.Sleep(100)
            End While
            If mmission.Invalid = False Then
                buffer = mmission.Buffer
                Read = True
            Else
                Read = False
            End If
        End Function
        Public Sub New(ByVal t As Tag)
            mtag = t
        End Sub
        Public Sub OkCallBack(ByVal ClientMission As ClientMission)
            Monitor.Enter(Me)
            mendread = True
            mmission = ClientMission
            Monitor.Exit(Me)
        End Sub
        Public Sub FailCallBack(ByVal ClientMission As ClientMission)
            Monitor.Enter(Me)
            mendread = True
            mmission = ClientMission
            ' A timeout forces Invalid so that Read returns False.
            mmission.Invalid = True
            Monitor.Exit(Me)
        End Sub
    End Class
End Namespace
