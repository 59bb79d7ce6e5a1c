Namespace Client.AlarmServer
''' <summary>
''' Collection of the system
''' </summary>
''' <remarks></remarks>
Public Class SystemAllarms
    Inherits CollectionBase

    ''' <summary>
    ''' Linear search; the first system with this name is returned, Nothing when none matches.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Name As String) As SystemAllarm
        Get
            Dim tmp As SystemAllarm
            For Each tmp In Me
                If tmp.Name = Name Then Return tmp
            Next
            Return Nothing
        End Get
    End Property
    'this sub remove the system alarm from the collection
    Public Sub Remove(ByVal name As String)
        ' An unknown name passes Nothing to Remove, which leaves the list unchanged.
        Me.InnerList.Remove(Item(name))
    End Sub

    'this sub add a system alarm to the collection
    Public Sub Add(ByRef value As SystemAllarm)
        ' A system whose name is already present is ignored without error.
        If Me.Contains(value.Name) = False Then
            Me.InnerList.Add(value)
        End If
    End Sub

    'this function return true if the collection already contains the system alarm
    Public Function Contains(ByRef Name As String) As Boolean
        Return Me.InnerList.Contains(Item(Name))
    End Function
End Class
''' <summary>
''' XmlAlarmSystemSerializer stores only part of these fields.
''' </summary>
Public Class AlarmStatus
    Public TagName As String
    'When is True indicate that the sms allarm for this systemhas been send
    Public AlarmSMSNotified As Boolean = False
    'When is True indicate that the email allarm for this systemhas been send
    Public AlarmEmailNotified As Boolean = False
    Public DateEmailNotification As DateTime
    Public Alarm As Boolean = False
    Public DateNotification As DateTime
    Public SMSNotify As Boolean = False
    Public EmailNotify As Boolean = False
    Public System As String = ""
    Public EmailRecipents As String = ""
End Class
Public Class SMSNotifications
    Inherits CollectionBase
    Public Sub Add(ByRef value As SMSNotify)
        Me.InnerList.Add(value)
    End Sub

    Default Public ReadOnly Property Item(ByVal ID As Integer) As SMSNotify
        Get
            Dim tmp As SMSNotify
            For Each tmp In Me
                If tmp.ID = ID Then Return tmp
            Next
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' An ID that is not in the list is ignored.
    ''' </summary>
    Public Sub Remove(ByVal ID As Integer)
        Try
            Me.InnerList.Remove(Item(ID))
        Catch

        End Try
    End Sub

End Class
Public Class SMSNotify
    Public SystemName As String
    Public Description As String
    Public ID As Integer
    Private Shared mIDCounter As Integer
    ''' <summary>
    ''' Each read advances the shared counter, so reading the property uses up an ID. IDs run 1 to
    ''' 99999 and then restart at 1.
    ''' </summary>
    Public Shared ReadOnly Property GetNewID() As Integer
        Get
            mIDCounter += 1
            If mIDCounter = 100000 Then
                mIDCounter = 1
            End If
            Return mIDCounter
        End Get
    End Property
    Public Sub New()
        ID = GetNewID
    End Sub
End Class
Public Class SMSAlarmNotify
    Inherits SMSNotify
    Public Alarm As Boolean
End Class
Public Class Calling
    Public SystemName As String
    Public HourOfCall As DateTime
    Public HourOfEndCall As DateTime
    'Specify the day fo the week 0= all
    Public Day As Integer
    'Specify the month 0= all
    Public month As Integer
End Class
End Namespace
