' A window that lists network events from an events store in a list view, one row per event.
' Setting StoreFile opens the store and fills the file combo with a default entry plus the store's
' backup file names. It then selects the first entry, and that selection change picks the file and
' loads the rows. Each filter menu item sets the group filter and reloads; the toolbar's update
' button reloads with the current settings. StoreFile must be set before any reload, because every
' load reads through mEventsStore.
Imports CalvoRix.Common.Resources
Imports CalvoRix.Utility

Namespace Common.UserInterfaces
Public Class UIEvents
    Inherits System.Windows.Forms.Form

#Region "Tipi membri"
    ''' <summary>
    ''' Each value is used as ImageIndex on a list row, so it must match a position in the image
    ''' list shown by lswEvents.
    ''' </summary>
    Private Enum EventsImages
        GreenLed = 0
        YellowLed = 1
        RedLed = 2
        OrangeLed = 3
    End Enum
#End Region '///////////////////////////////////////////////////////////////

#Region "Membri privati"
    ' Riferimento all'insieme di eventi
    Private mEventsStore As Network.EventsStore
    ' Filtro di visualizzazione degli eventi
    Private mFilter As Network.Event.EventGroup = Network.Event.EventGroup.ALLGROUPS
    ''' <summary>
    ''' Path handed to Read: the store's own file, or a backup in the same directory.
    ''' </summary>
    Private mFileName As String
#End Region '///////////////////////////////////////////////////////////////

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Proprietà"
    Public WriteOnly Property StoreFile() As String
        Set(ByVal value As String)
            mEventsStore = New Network.EventsStore(value)

            Dim sName As String

            cmbFiles.Items.Clear()
            cmbFiles.Items.Add(StringResources.StringName(StringResources.StringNames.EventsDefaultFile))

            ' Set before SelectedIndex is changed below; the combo's change handler then
            ' overwrites it with the file that entry stands for.
            mFileName = value

            Dim oFiles As Collections.Specialized.StringCollection = mEventsStore.GetBackupFilesName()
            ' Aggiunta degli archivi di backup
            For Each sName In oFiles
                ' Backup names equal to the events file resource name are left out; entry 0
                ' already maps to the store's own file in cmbFiles_SelectedIndexChanged.
                If sName <> FileResources.FileName(FileResources.FileNames.EventsFile) Then cmbFiles.Items.Add(sName)
            Next

            ' After Clear the index is -1, so setting 0 raises SelectedIndexChanged, which sets
            ' mFileName and fills the list.
            cmbFiles.SelectedIndex = 0
        End Set
    End Property
#End Region '///////////////////////////////////////////////////////////////

#Region "Metodi privati"
    ''' <summary>
    ''' Builds one row: the description with control characters removed, then colour and LED by
    ''' type, then date/time, node and user columns. Events of type NONE leave before anything is
    ''' inserted. Each row goes in at index 0, so rows appear in reverse read order: events A, B, C
    ''' show as C, B, A.
    ''' </summary>
    Private Sub AddEvent(ByVal EventToAdd As Network.Event)
        Dim lvItm As New ListViewItem()
        Dim itmSub As ListViewItem.ListViewSubItem

        ' Descrizione dell'evento
        lvItm.Text = StringConverter.DeleteControlChars(EventToAdd.Description)

        Select Case EventToAdd.Type
            Case Network.Event.TypeOfEvent.NONE
                Exit Sub
            Case Network.Event.TypeOfEvent.ALARM
                lvItm.ForeColor = Color.Red
                lvItm.ImageIndex = EventsImages.RedLed
            Case Network.Event.TypeOfEvent.INFO
                lvItm.ForeColor = Color.LightGreen
                lvItm.ImageIndex = EventsImages.GreenLed
            Case Network.Event.TypeOfEvent.WARNINGINFO
                lvItm.ForeColor = Color.LightBlue
                lvItm.ImageIndex = EventsImages.OrangeLed
            Case Network.Event.TypeOfEvent.WARNING
                lvItm.ForeColor = Color.Yellow
                lvItm.ImageIndex = EventsImages.YellowLed
        End Select

        ' Data e Ora
        itmSub = New ListViewItem.ListViewSubItem()
        ' Date and time formats follow the current culture.
        itmSub.Text = EventToAdd.Date.ToShortDateString() & " " & EventToAdd.Date.ToLongTimeString()
        lvItm.SubItems.Add(itmSub)
        ' Nome del nodo
        itmSub = New ListViewItem.ListViewSubItem()
        itmSub.Text = EventToAdd.Node
        lvItm.SubItems.Add(itmSub)
        ' Nome dell'utente
        itmSub = New ListViewItem.ListViewSubItem()
        itmSub.Text = EventToAdd.UserName
        lvItm.SubItems.Add(itmSub)

        lvItm.Selected = False

        ' Aggiunta ai controlli grafici
        lswEvents.Items.Insert(0, lvItm)
    End Sub

    Private Sub FillWithEvents()
        Dim oEvent As Network.Event
        Dim oEvents As Network.Events

        ' Reads only events of the selected group from the selected file. If the store returns
        ' Nothing, the rows from the previous load stay on screen.
        oEvents = mEventsStore.Read(mFilter, mFileName)
        If oEvents Is Nothing Then Exit Sub

        ' Clearing happens only after a successful read, so a failed read never blanks the list.
        lswEvents.Items.Clear()
        lswEvents.Refresh()

        For Each oEvent In oEvents
            AddEvent(oEvent)
        Next '///////////////////////////////////////////////////////////////
    End Sub

    Private Sub UIEvents_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub UIEvents_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

    End Sub

    ''' <summary>
    ''' Only the update button is handled; clicks on any other toolbar button do nothing.
    ''' </summary>
    Private Sub tlb_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tlb.ButtonClick
        If e.Button Is tlbbUpdate Then
            FillWithEvents()
        End If
    End Sub

    ''' <summary>
    ''' Unchecks every filter item so that each click handler can then check just its own item.
    ''' </summary>
    Private Sub UnCheckAllFilterMenu()
        Dim oItem As MenuItem

        For Each oItem In mnuFilters.MenuItems
            oItem.Checked = False
        Next
    End Sub

    ''' <summary>
    ''' The filter handlers share one pattern: check own item, set mFilter, reload with the current
    ''' file.
    ''' </summary>
    Private Sub mnuAllGroups_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAllGroups.Click
        UnCheckAllFilterMenu()
        mnuAllGroups.Checked = True

        mFilter = Network.Event.EventGroup.ALLGROUPS
        FillWithEvents()
    End Sub

    Private Sub mnuAlarm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAlarm.Click
        UnCheckAllFilterMenu()
        mnuAlarm.Checked = True

        mFilter = Network.Event.EventGroup.ALARM
        FillWithEvents()
    End Sub

    Private Sub mnuLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLogin.Click
        UnCheckAllFilterMenu()
        mnuLogin.Checked = True

        mFilter = Network.Event.EventGroup.LOGIN
        FillWithEvents()
    End Sub

    Private Sub mnuModify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuModify.Click
        UnCheckAllFilterMenu()
        mnuModify.Checked = True

        mFilter = Network.Event.EventGroup.MODIFY
        FillWithEvents()
    End Sub

    Private Sub mnuOthers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOthers.Click
        UnCheckAllFilterMenu()
        mnuOthers.Checked = True

        mFilter = Network.Event.EventGroup.OTHERS
        FillWithEvents()
    End Sub

    Private Sub mnuCommunication_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCommunication.Click
        UnCheckAllFilterMenu()
        mnuCommunication.Checked = True

        mFilter = Network.Event.EventGroup.COMMUNICATION
        FillWithEvents()
    End Sub

    Private Sub cmbFiles_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbFiles.SelectedIndexChanged
        ' Entry 0 is the default entry added first by StoreFile.
        If cmbFiles.SelectedIndex = 0 Then
            mFileName = mEventsStore.FileName
        Else
            Dim oFile As New Global.System.IO.FileInfo(mEventsStore.FileName)

            ' Backups are looked up beside the store file. For example, directory "D:\Log" and
            ' entry "old.bak" give "D:\Log\old.bak".
            mFileName = oFile.DirectoryName & "\" & cmbFiles.Text
        End If

        FillWithEvents()
    End Sub
#End Region '///////////////////////////////////////////////////////////////
End Class
End Namespace
