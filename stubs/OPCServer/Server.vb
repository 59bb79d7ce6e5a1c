' Stand-in for an OPC DA server program (005's OPC client reached it over COM, which can't be had here).
' Its full name is the ProgId a tag names (OPCItem "machine\OPCSimulation.Server\item"): CreateObject
' finds it by that name. It holds item values, shared by every connection: Write sets one, Read answers
' it with the good quality (&HC0) and its time; an item never written reads with bad quality (0).
Namespace OPCSimulation
    Public Class Server
        Private Shared Items As New Dictionary(Of String, KeyValuePair(Of Object, Date))

        Public Sub Read(ByVal ItemID As String, ByRef Value As Object, ByRef Quality As Integer, ByRef TimeStamp As Date)
            SyncLock Items
                If Items.ContainsKey(ItemID) Then
                    Value = Items(ItemID).Key
                    TimeStamp = Items(ItemID).Value
                    Quality = &HC0
                Else
                    Value = Nothing
                    TimeStamp = Date.Now
                    Quality = 0
                End If
            End SyncLock
        End Sub

        Public Sub Write(ByVal ItemID As String, ByVal Value As Object)
            SyncLock Items
                Items(ItemID) = New KeyValuePair(Of Object, Date)(Value, Date.Now)
            End SyncLock
        End Sub
    End Class
End Namespace
