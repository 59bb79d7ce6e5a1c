' Holds the loaded systems by name, and defines the System object, which owns pages, tags and
' notification addresses and drives runtime polling. Opening a page finds which of its tags no
' open page already reads; on an HMI client it asks the engine to poll them and adds an OPC group.
' Closing a page reverses this for tags no remaining open page uses. Alarm reset runs on its own
' thread and reports through callbacks once all write answers arrive.
Imports System.Collections.Specialized
Imports CalvoRix.Client.Serializer
Imports CalvoRix.Common.Resources
Imports CalvoRix.Client.Access
Imports System.Threading
Imports CalvoRix.Common.Network
Imports CalvoRix.Client.Engine.Engine
Namespace Client.SystemStructure
''' <summary>
''' Keyed by System.Name through a DictionaryBase. Add throws if the name is already present; the
''' indexer getter returns Nothing for an unknown name, and the setter adds or replaces.
''' </summary>
Public Class Systems
    Inherits DictionaryBase
    Public Default Property Item(ByVal Name As String) As System
        Get
            Return CType(Dictionary(Name), System)
        End Get
        Set(ByVal Value As System)
            Dictionary(Name) = Value
        End Set
    End Property

    Public Overloads Sub Add(ByRef value As System)
        Dictionary.Add(value.Name, value)
    End Sub

    Public Overloads Function Contains(ByRef Name As String) As Boolean
        Return Dictionary.Contains(Name)
    End Function

    Public Overloads Sub Remove(ByVal name As String)
        Dictionary.Remove(name)
    End Sub
End Class

Public Class System
    Implements IDisposable

    Public Name As String
    Public Description As String
    Public TelephoneNumber As String
    Public Pages As Pages
    Public OpenPages As Pages
    Public Tags As Tags
    Public Signalations As Signalations
    Public ExtemporaneousTags As New StringCollection()
    Public EventLoadSystem As String
    Public BlackPLCList As String
    Public ShowHMIStatusBar As Boolean = True
    Public ShowHMIToolBar As Boolean = True

    ''' <summary>
    ''' The copy returned is whatever DeserializeSystem rebuilds from this system's XML; the object
    ''' created first is replaced by that result.
    ''' </summary>
    Public Overridable Function Clone() As System
        Dim doc As New Global.System.Xml.XmlDocument
        Dim sys As New System
        sys.Name = Name
        sys.Description = Description
        Dim node As Global.System.Xml.XmlNode = CalvoRix.Client.Serializer.XmlSystemSerializer.SerializeSystem(doc, Me)
        sys = CalvoRix.Client.Serializer.XmlSystemSerializer.DeserializeSystem(node.OuterXml, True)
        Return sys
    End Function

    ''' <summary>
    ''' Only the names in each icon's SourceTags change; the Tag objects themselves are not touched
    ''' here.
    ''' </summary>
    Public Overridable Sub ChangeTagNameInIcons(ByVal OldName As String, ByVal NewName As String)
        Dim page As Page
        Dim icon As Icon
        For Each page In Me.Pages
            For Each icon In page.Icons
                For i As Integer = 0 To icon.SourceTags.Count - 1
                    If icon.SourceTags(i) = OldName Then icon.SourceTags(i) = NewName
                Next
            Next
        Next
    End Sub

    Public Sub New()
        Me.Pages = New Pages()
        Me.Tags = New Tags()
        Me.Signalations = New Signalations()
        OpenPages = New Pages()
        BlackPLCList = ""
    End Sub

    ''' <summary>
    ''' Union of the tag names read by every open page, each name listed once.
    ''' </summary>
    Public Function GetOpenTags() As StringCollection
        Dim page As Page
        Dim col As New StringCollection
        For Each page In OpenPages
            Dim icol As StringCollection = page.GetTags()
            Dim i As String
            For Each i In icol
                If Not col.Contains(i) Then col.Add(i)
            Next
        Next
        Return col
    End Function


    ''' <summary>
    ''' BlackPLCList is a comma-separated list of hexadecimal codes, so "0A,1F" adds 10 and 31 to
    ''' the engine's black list. A non-empty list adds to the existing entries without clearing
    ''' them; only an empty or missing list clears it. A part that is not valid hex makes
    ''' Convert.ToInt16 throw.
    ''' </summary>
    Public Sub FillBlackList()
        If Not BlackPLCList Is Nothing And BlackPLCList <> "" Then
            Dim names() As String = BlackPLCList.Split(","c)
            For i As Integer = 0 To names.Length - 1
                ClientEngine.BlackList.Add(Convert.ToInt16(names(i), 16))
            Next
        Else
            ClientEngine.BlackList.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Searches the pages of ClientEngine.OpenSystem, not necessarily this system. It returns the
    ''' first icon whose main tag has the given tag's name and skips icons without a main tag.
    ''' </summary>
    Public Function GetIcon(ByVal tag As Tag) As Icon
        For Each page As Page In ClientEngine.OpenSystem.Pages
            For Each icon As Icon In page.Icons
                Dim t As Tag = icon.GetMainTag
                If Not t Is Nothing Then
                    If icon.GetMainTag.Name = tag.Name Then Return icon
                End If
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Collects each distinct channel, as a string, of the tags that have a source and are not OPC
    ''' items.
    ''' </summary>
    Public Function GetChannelList() As StringCollection
        Dim ch As New StringCollection
        For Each t As Tag In Me.Tags
            If t.HasSource And Not t.IsOPCItem AndAlso Not ch.Contains(t.Source.Channel.ToString) Then ch.Add(t.Source.Channel.ToString)
        Next
        Return ch
    End Function

    Public ReadOnly Property ConfigurationURL() As String
        Get
            Return ConfigurationURLByName(Name)
        End Get
    End Property

    Public ReadOnly Property ConfigurationFile() As String
        Get
            Return ConfigurationFileByName(Name)
        End Get
    End Property

    Public Shared ReadOnly Property PagesPath() As String
        Get
            Return ClientEngine.ClientConfiguration.DataServerPath + FileResources.PathName(FileResources.PathNames.PagesPath)
        End Get
    End Property

    ''' <summary>
    ''' Plain concatenation: no separator is added between DataServerPath and the systems path name,
    ''' so each part must carry its own.
    ''' </summary>
    Public Shared Function ConfigurationURLByName(ByVal name As String) As String
        Return ClientEngine.ClientConfiguration.DataServerPath + FileResources.PathName(FileResources.PathNames.SystemsPath) + "\" + name
    End Function

    ''' <summary>
    ''' Unlike ConfigurationURLByName, this uses the literal folder "\Systems\" rather than the
    ''' configured systems path name, followed by the system name and the configuration file name.
    ''' </summary>
    Public Shared Function ConfigurationFileByName(ByVal name As String) As String
        Return ClientEngine.ClientConfiguration.DataServerPath + "\Systems\" + name + "\" + FileResources.FileName(FileResources.FileNames.SystemConfigurationFile)
    End Function

    ''' <summary>
    ''' Assumes pagename exists in Pages; Item returns Nothing otherwise, and the following GetTags
    ''' call then fails.
    ''' </summary>
    Public Function OpenPage(ByVal pagename As String) As Page
        Dim page As Page = Me.Pages.Item(pagename)
        Dim s As String
        Dim col As New StringCollection
        ' Open tags are gathered before this page joins OpenPages. In the other order every tag of
        ' the page would look already open, and no polling mission would be created.
        Dim opentags As StringCollection = GetOpenTags()
        Dim pagetags As StringCollection = page.GetTags
        For Each s In pagetags
            If Not opentags.Contains(s) Then
                col.Add(s)
            End If
        Next
        Me.OpenPages.Add(page)
        ' Missions and the OPC group are created only on an HMI client; other client types just
        ' record the page as open.
        If ClientEngine.Type = ClientEngine.TypeOfClientEngine.HMI Then
            CreatePollingMissions(col)
            ClientEngine.AddPageOPCGroup(page, Me.Tags)
        End If
        Return page
    End Function

    ''' <summary>
    ''' Skips names not found in Tags, tags without a source and OPC items. A tag whose
    ''' CreatePollingMission returns Nothing adds no mission.
    ''' </summary>
    Public Sub CreatePollingMissions(ByVal TagsName As StringCollection)
        Dim mission As ClientMission
        Dim tag As Tag
        For Each s As String In TagsName
            tag = Me.Tags(s)
            If Not tag Is Nothing AndAlso tag.HasSource AndAlso Not tag.IsOPCItem Then
                mission = tag.CreatePollingMission()
                If Not mission Is Nothing Then
                    mission.ToUpdate = True
                    mission.Polling = True
                    ClientEngine.AddMission(mission)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Names listed here keep their missions when GarbagePollingMissions runs, though their
    ''' InvalidSource flag is still set. The same name can be added more than once.
    ''' </summary>
    Public Sub AppendExtemporaneousTag(ByVal Tag As Tag)
        ExtemporaneousTags.Add(Tag.Name)
    End Sub

    ''' <summary>
    ''' Any exception from the removal is swallowed. StringCollection.Remove drops only the first
    ''' occurrence of the name.
    ''' </summary>
    Public Sub RemoveExtemporaneousTag(ByVal TagName As String)
        Try
            ExtemporaneousTags.Remove(TagName)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Every named tag is marked InvalidSource, so its icons show empty text, but only
    ''' non-extemporaneous tags have their missions removed. Each name must exist in Tags, or
    ''' setting InvalidSource fails on Nothing.
    ''' </summary>
    Public Sub GarbagePollingMissions(ByVal TagsName As StringCollection)
        Dim runtimetag As Tag
        Dim col As New StringCollection
        For Each s As String In TagsName
            Me.Tags(s).InvalidSource = True
            If Not ExtemporaneousTags.Contains(s) Then col.Add(s)
        Next
        ClientEngine.RemoveMissions(col)

        For Each s As String In TagsName
            runtimetag = Me.Tags(s)
        Next
    End Sub

    ''' <summary>
    ''' Unknown page names are ignored. The page leaves OpenPages before the check, so only the
    ''' pages still open count; a tag read by this page and by one still open keeps its mission.
    ''' </summary>
    Public Sub ClosePage(ByVal pagename As String)
        Dim page As Page
        Dim tagName As String
        Dim pagetags As StringCollection
        Dim pagestocheck As StringCollection = New StringCollection()
        page = Me.OpenPages.Item(pagename)
        If page Is Nothing Then Return
        Me.OpenPages.Remove(pagename)
        pagetags = page.GetTags()
        Dim must_garbage As Boolean
        For Each tagName In pagetags
            must_garbage = True
            For Each openPage As Page In Me.OpenPages
                If openPage.GetTags.Contains(tagName) Then
                    must_garbage = False
                    Exit For
                End If
            Next
            If must_garbage Then pagestocheck.Add(tagName)
        Next
        ' Icons are disposed before the missions are removed and the OPC group is dropped. The
        ' page object itself stays in Pages.
        page.Dispose()
        GarbagePollingMissions(pagestocheck)

        ClientEngine.RemovePageOPCGroup(page)
    End Sub


    Public Delegate Sub CallBack()
    Private mOKCallBackResetAlarms As CallBack
    Private mFailedCallBackResetAlarms As CallBack
    ''' <summary>
    ''' Counters shared by the reset thread and the mission callbacks: mOKAnswerWaited is the number
    ''' of writes sent, and mOKAnswer the number of successful answers so far.
    ''' </summary>
    Private mOKAnswer As Integer
    Private mOKAnswerWaited As Integer
    ''' <summary>
    ''' Returns at once. The outcome arrives later through the callbacks, invoked from the reset
    ''' thread or from the mission answer handlers.
    ''' </summary>
    Public Sub BeginResetAlarms(ByVal OKCallBackResetAlarms As CallBack, ByVal FailedCallBackResetAlarms As CallBack)
        mOKCallBackResetAlarms = OKCallBackResetAlarms
        mFailedCallBackResetAlarms = FailedCallBackResetAlarms
        mOKAnswer = 0
        mOKAnswerWaited = 0
        Dim th As New Thread(AddressOf ResetAlarmPolling)
        th.Name = "Reset Alarms Thread"
        th.Start()
    End Sub

    ''' <summary>
    ''' Counts the alarm digital tags first, so the target is fixed before any answer can arrive;
    ''' with none, success is reported at once. Each write sets the alarm bit to False when
    ''' ThrowAllarm is 1 and to True otherwise. Three alarm tags, for example, mean success only
    ''' after the third valid answer.
    ''' </summary>
    Private Sub ResetAlarmPolling()
        Dim tag As Tag
        For Each tag In Me.Tags
            If tag.Allarm AndAlso TypeOf tag Is DigitalTag Then
                mOKAnswerWaited = mOKAnswerWaited + 1
            End If
        Next
        If mOKAnswerWaited = 0 Then
            mOKCallBackResetAlarms.Invoke()
            Return
        End If
        For Each tag In Me.Tags
            If tag.Allarm AndAlso TypeOf tag Is DigitalTag Then
                Dim DigTag As DigitalTag = CType(tag, DigitalTag)
                ClientEngine.SendWriteBitMission(DigTag, DigTag.NumberOfBit, CBool(IIf(DigTag.ThrowAllarm = 1, False, True)), AddressOf AlarmResetOk, AddressOf AlarmResetFailed)
                Thread.Sleep(100)   'To give a chance to the data-server to do his work and to reply to the client
            End If
        Next
    End Sub

    ''' <summary>
    ''' An answer flagged Invalid counts as a failure. Failure is reported for each failed answer,
    ''' so the failed callback can run more than once in a single reset.
    ''' </summary>
    Private Sub AlarmResetOk(ByVal c As ClientMission)
        If c.Invalid Then
            mFailedCallBackResetAlarms.Invoke()
        Else
            mOKAnswer = mOKAnswer + 1
            If mOKAnswer = mOKAnswerWaited Then
                'this system session finished! call back
                mOKCallBackResetAlarms.Invoke()
            End If
        End If
    End Sub
    Private Sub AlarmResetFailed(ByVal c As ClientMission)
        mFailedCallBackResetAlarms.Invoke()
        Return
    End Sub

#Region "IDisposable Members"

    ''' <summary>
    ''' Disposes every icon of every page, then empties and drops Pages and Tags. Both fields are
    ''' Nothing afterwards, so methods that walk them cannot be used on this object; OpenPages and
    ''' Signalations are left as they are.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dim icon As Icon
        Dim page As Page
        For Each page In Me.Pages
            For Each icon In page.Icons
                icon.Dispose()
                icon = Nothing
            Next
            page.Icons = Nothing
            page = Nothing
        Next
        Me.Pages.Clear()
        Me.Pages = Nothing

        Dim tag As Tag
        For Each tag In Me.Tags
            tag = Nothing
        Next
        Me.Tags.Clear()
        Me.Tags = Nothing
        GC.Collect()
    End Sub

#End Region
End Class

#Region "Tags"
''' <summary>
''' Looks names up with a plain = comparison, without the uppercasing that Pages uses. Add rejects a
''' name already present with TagAlreadyExistsException.
''' </summary>
Public Class Tags
    Inherits CollectionBase

    Default Public Overloads ReadOnly Property Item(ByVal Name As String) As Tag
        Get
            Dim tag As Tag
            For Each tag In Me.InnerList
                If tag.Name = Name Then Return tag
            Next
            Return Nothing
        End Get
    End Property

    Public Overloads Sub Remove(ByVal name As String)
        Me.InnerList.Remove(Me.Item(name))
    End Sub

    ''' <summary>
    ''' Same scheme as page names: "(1)Nuovo Tag", "(2)Nuovo Tag" and so on, until a free name is
    ''' found.
    ''' </summary>
    Public Function GetNewName() As String
        Dim i As Integer
        Dim DefaultName As String = "Nuovo Tag"
        i = 1
        While Me.Contains("(" + (i.ToString()).Trim() + ")" + DefaultName)
            i += 1
        End While
        Return "(" + (i.ToString()).Trim() + ")" + DefaultName
    End Function

    Public Overloads Sub Add(ByRef value As Tag)
        If Not Me.Contains(value.Name) Then
            InnerList.Add(value)
        Else
            Throw New Global.CalvoRix.Exceptions.TagAlreadyExistsException(value.Name)
        End If
    End Sub

    Public Overloads Function Contains(ByRef Name As String) As Boolean
        Return Me.InnerList.Contains(Item(Name))
    End Function
End Class
#End Region


End Namespace
