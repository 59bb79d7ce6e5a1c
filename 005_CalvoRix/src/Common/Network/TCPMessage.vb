' Base of every network message. It carries a sequence ID, the runtime class name as Type, the
' sending host's name, the kind of sender, the receiving connection and an optional reply
' callback. Length estimates the serialized size, counting two bytes per character and four per
' integer field, and subclasses add their own fields on top. Details gives a one-line summary for
' logs.
Imports System.Net, System.Net.Sockets, System.Threading
Imports CalvoRix.Common
Imports CalvoRix.Common.Utils
Namespace Common.Network
    Public Class TCPMessage
        Public ID As Integer
        Public Type As String = "" 'ricavato tramite reflection
        Public Node As String = ""
        Public Enum TypeOfClients
            NONE = 0
            CLIENT = 1
            SERVERALLARM = 2
            SERVER = 99
        End Enum
        Public TypeOfClient As TypeOfClients = TypeOfClients.CLIENT
        Public Delegate Sub CallBackDelegate(ByVal TCPRequest As TCPMessage, ByVal TCPResponse As TCPMessage)
        Public Connection As ConnectionBase
        Public CallBack As CallBackDelegate

        Protected Shared mIDCounter As Integer

        ''' <summary>
        ''' Four for ID, two per character of Type and Node, and four for TypeOfClient. Example:
        ''' Type "TCPMission" and a six-letter host name give 4 + 20 + 12 + 4 = 40.
        ''' </summary>
        Overridable Function Length() As Integer
            Return 4 + Type.Length * 2 + Node.Length * 2 + 4
        End Function

        Overridable Function Details() As String
            Details = ID.ToString.PadLeft(5, "0"c) + vbTab + Type + "(" + TypeOfClient.ToString + ")"
        End Function

        ''' <summary>
        ''' Shared by all message classes and separate from the connection counter. It runs 1..99999
        ''' and wraps from 99999 back to 1.
        ''' </summary>
        Protected ReadOnly Property IDCounter() As Integer
            Get
                mIDCounter = mIDCounter + 1
                If mIDCounter = 100000 Then
                    mIDCounter = 1
                End If
                Return mIDCounter
            End Get
        End Property

        Sub New(ByVal TypeofClient As TypeOfClients)
            ID = IDCounter
            Me.TypeOfClient = TypeofClient
            Node = Dns.GetHostName
            ' TypeName gives the actual subclass name, such as "TCPWriteBit", which the receivers
            ' compare as a string.
            Type = TypeName(Me)
        End Sub

    End Class


End Namespace
