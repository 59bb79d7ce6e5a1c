' Describes one system watched by the alarm server: its name, an ID taken from a shared rolling
' counter at construction, the tags that carry alarms, and file paths built under the configured
' data server path. The Tags setter filters what it is given into the existing mTags collection
' and keeps only tags with Allarm set.
Namespace Client.AlarmServer
    Public Class SystemAllarm
        Public Name As String
        Public Clients As Integer = 0

        Private Shared mIDCounter As Integer
        ''' <summary>
        ''' Reading this property changes state: each read advances the shared counter and restarts
        ''' it at 1 on reaching 100000, so successive IDs run 1, 2 … 99999, 1, and the first
        ''' instance built gets 1.
        ''' </summary>
        Protected Shared ReadOnly Property IDCounter() As Integer
            Get
                mIDCounter += 1
                If mIDCounter = 100000 Then mIDCounter = 1
                Return mIDCounter
            End Get
        End Property

        Public mTags As New CalvoRix.Client.SystemStructure.Tags
        Public ID As Integer
        Public Signalations As CalvoRix.Client.SystemStructure.Signalations

        Public AlarmStatuses As AlarmStatuses


        Public BlackList As String = ""

        Public Sub New()
            ID = IDCounter
        End Sub

        Public Property Tags() As CalvoRix.Client.SystemStructure.Tags
            Get
                Return mTags
            End Get
            Set(value As CalvoRix.Client.SystemStructure.Tags)
                ' Because the collection is cleared first, assigning mTags to itself empties it
                ' before the loop runs.
                mTags.Clear()
                Dim Tag As CalvoRix.Client.SystemStructure.Tag
                For Each Tag In value
                    If Tag.Allarm Then
                        mTags.Add(Tag)
                    End If
                Next
            End Set
        End Property
        ''' <summary>
        ''' Joins the data server path, the systems folder name taken from the resources and the
        ''' system name, with a backslash before the name.
        ''' </summary>
        Public Shared Function ConfigurationURLByName(ByVal name As String) As String
            Return AllarmEngine.AllarmConfiguration.DataServerPath & CalvoRix.Common.Resources.FileResources.PathName(CalvoRix.Common.Resources.FileResources.PathNames.SystemsPath) & "\" & name
        End Function
        Public Shared Function ConfigurationFileByName(ByVal name As String) As String
            Return AllarmEngine.AllarmConfiguration.DataServerPath & "\Systems\" & name & "\" & CalvoRix.Common.Resources.FileResources.FileName(CalvoRix.Common.Resources.FileResources.FileNames.SystemConfigurationFile)
        End Function
        Public Shared Function StatusFileByName(ByVal name As String) As String
            Return AllarmEngine.AllarmConfiguration.DataServerPath & "\Systems\" & name & "\" & CalvoRix.Common.Resources.FileResources.FileName(CalvoRix.Common.Resources.FileResources.FileNames.SystemStatusFile)
        End Function
        Public ReadOnly Property StatusFile() As String
            Get
                Return SystemAllarm.StatusFileByName(Name)
            End Get
        End Property
        Public HTMLReports As List(Of CalvoRix.Client.Reports.HTMLReport)
    End Class
End Namespace
