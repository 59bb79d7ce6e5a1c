' Disconnect message that adds only a parameterless callback to the base message and keeps the
' base Length.
Imports System.Net, System.Net.Sockets, System.Threading
Imports CalvoRix.Common
Imports CalvoRix.Common.Utils

Namespace Common.Network

    Public Class TCPDisconnect
        Inherits TCPMessage
        Public Delegate Sub CallBackDelegate()
        Public CallBack As CallBackDelegate
        Sub New(ByVal TypeofClient As TypeOfClients)
            MyBase.new(TypeofClient)
        End Sub
    End Class

End Namespace
