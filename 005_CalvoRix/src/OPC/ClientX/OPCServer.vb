Imports Microsoft.Win32.Registry, System.Threading

Namespace OPC.ClientX
''' <summary>
''' The client side of an OPC server. Connect finds the server program by its ProgId through
''' CreateObject (no COM here: CreateObject finds a class of that name; stubs/OPCServer holds one)
''' and the groups read their items from it.
''' </summary>
Public Class OPCServer


    Public OPCGroups As OPCGroups
    Public ClientName As String
    Public ServerName As String
    Friend Server As Object


    Public Sub Connect(ByVal ProgID As String, ByVal Machine As String)
        Server = CreateObject(ProgID, Machine)
        ServerName = ProgID
        OPCGroups = New OPCGroups(Me)
    End Sub

    Public Sub Disconnect()
        Server = Nothing
    End Sub
    Public Sub Dispose()

    End Sub

End Class

End Namespace
