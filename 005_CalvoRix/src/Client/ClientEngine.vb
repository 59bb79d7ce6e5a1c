' Shared engine that links the client's forms to system configuration files, user logins, the TCP
' link to the I/O server, OPC data sources and the mission queue. Forms call its dialog helpers,
' which check the login through Security and then load, save or close a system. Assigning
' OpenSystem is the one place that emits the close event, raises ChangeSystem and runs the
' system's load script. In HMI mode, Initialize must run before any mission or polling work,
' because only it builds the mission list, the message list, their locks, the mission thread and
' the polling timer. Tag values arrive two ways: OPC data-change callbacks look tags up by client
' handle under OPCLocker, and the timer refreshes missions under MissionsLocker. Every member is
' Shared, so all callers share one open system, one login and one server connection.
Option Strict Off
Option Explicit On 

Imports CalvoRix.Client
Imports CalvoRix.Client.UserInterfaces
Imports CalvoRix.Client.SystemStructure
Imports CalvoRix.Client.Templates
Imports CalvoRix.Common.Network
Imports CalvoRix.Common.Resources
Imports System.IO
Imports System.Threading
Imports CalvoRix.Client.Serializer
Imports CalvoRix.Exceptions
Imports CalvoRix.OPC.ClientX
Imports CalvoRix.Client.Access
Imports CalvoRix.Client.Network
Imports CalvoRix.Client.Script

Namespace Client
Public Class ClientEngine

    'Events raised by the ClientEngine
    Public Shared Event MessageReceived(ByVal TCPMessage As TCPMessage)
    Public Shared Event MessageSent(ByVal TCPMessage As TCPMessage)
    ''' <summary>
    ''' Raised only from the OpenSystem setter, with the previously open system (Nothing on the
    ''' first open) and the new one (Nothing when a system is closed).
    ''' </summary>
    Public Shared Event ChangeSystem(ByRef ClosedSystem As SystemStructure.System, ByRef OpenSystem As SystemStructure.System)
    Public Shared Event SystemModified(ByRef System As SystemStructure.System)
    ''' <summary>
    ''' Carries events to local listeners. These include login and logout, OPC connect and
    ''' disconnect, system close, server connect and disconnect, and events received from the
    ''' server.
    ''' </summary>
    Public Shared Event EventHappens(ByVal [Event] As [Event])
    Public Shared Event ServerConnected(ByVal Server As Network.Server)
    Public Shared Event ServerDisconnected()
    Public Shared Event UserLogin(ByVal username As String)
    Public Shared Event UserLogout(ByVal username As String)

    ''' <summary>
    ''' Callback type for the open-system replies; onEventReceived invokes the assigned instance
    ''' with the event's Argument string.
    ''' </summary>
    Public Delegate Sub OpenSystemDelegate(ByVal name As String)

    'Delegate to execute the callback function after the reduntant control system 
    'opened the system
    Public Shared CannotOpenSystem As OpenSystemDelegate
    ''' <summary>
    ''' Both delegates stay Nothing until a caller assigns them. onEventReceived checks for Nothing
    ''' before invoking, so with no delegate assigned the reply is simply dropped.
    ''' </summary>
    Public Shared CanOpenSystem As OpenSystemDelegate

    'The icon for copy
    Public Shared CopyIcon As SystemStructure.Icon
    'The tags to copy or cut
    Public Shared CopyTags As New Tags
    'The script engine
    Public Shared SysCodeEngine As New SysCode
    'The list of OPCServer of the client
    Public Shared OPCServers As New Hashtable
    'The list of OPCServer keys of the client
    Public Shared OPCServersKey As New ArrayList
    'The list of tags of the client corresponding to opc items
    Public Shared OPCTagItems As New Hashtable
    'The client id for opc protocol , client handle
    Private Shared j As Integer
    'The list of the connected computer in the plant
    Public Shared BlackList As New List(Of Integer)
    'The system opened by the client
    Private Shared mOpenSystem As SystemStructure.System
    'The system opened before the actual system
    Public Shared PreOpenSystem As SystemStructure.System

    'The application update tag polling
    Public Shared WithEvents mPollingTagTimer As System.Windows.Forms.Timer

    'The client configuration file
    Public Shared ClientConfiguration As ClientConfiguration
    ''' <summary>
    ''' Set once by Initialize. HMI turns on missions, OPC and polling, and Configurator turns on
    ''' the save prompt and shows every page in the menu. ServerAllarm falls into neither branch in
    ''' the Select and menu code here.
    ''' </summary>
    Public Shared Type As TypeOfClientEngine
    'Table if locker
    Public Shared MissionsLocker As New ReaderWriterLock
    ''' <summary>
    ''' Guards mMessages. Initialize hands this list to the mission thread and ConnectToServer hands
    ''' it to the TCP client, each with this same lock.
    ''' </summary>
    Public Shared MessagesLocker As New ReaderWriterLock
    ''' <summary>
    ''' Keeps AddPageOPCGroup, which writes OPCTagItems and the server collections, apart from
    ''' OPCDataChange, which reads OPCTagItems from OPC callbacks.
    ''' </summary>
    Public Shared OPCLocker As New ReaderWriterLock

    ''' <summary>
    ''' Created by ConnectToServer. The send methods go through Connected, which checks this for
    ''' Nothing before asking the client.
    ''' </summary>
    Protected Shared mTCPClient As TCPIPClient
    ''' <summary>
    ''' Built only by Initialize in HMI mode. AddMission, RemoveMissions and UpdateAllTags use it
    ''' only while holding the MissionsLocker writer lock.
    ''' </summary>
    Protected Shared mMissions As Missions
    Protected Shared mMessages As ListMessages
    ''' <summary>
    ''' Started by Initialize with the mission list and both locks. CloseSystem clears it, and Close
    ''' also stops it and waits for it to end.
    ''' </summary>
    Protected Shared mMissionThread As MissionThread

    ''' <summary>
    ''' Declared WithEvents, so Security_UserLogin and Security_UserLogout follow whichever object
    ''' LoadSecurity assigns here. An object that has been replaced no longer drives those handlers.
    ''' </summary>
    Public Shared WithEvents Security As Security

    ''' <summary>
    ''' Designer path. It first closes the current system, which in Configurator mode may ask to
    ''' save, and then requires a Level2 login before the open dialog. Exceptions from
    ''' LoadSystem(name) reach the caller unchanged.
    ''' </summary>
    Public Shared Sub LoadSystem(ByRef owner As System.Windows.Forms.IWin32Window)
        'Load system in design mode
        If DataServerExists() Then
            Dim UIOpenSystem As New UIOpenSystem
            'Close the system already open
            CloseSystem(owner)
            If Login(owner, Security.LevelOfSecurity.Level2) Then
                If UIOpenSystem.ShowDialog(owner, UIOpenSystem.Mode.OPENDESIGNER) = Windows.Forms.DialogResult.OK Then
                    'Load the new system
                    LoadSystem(UIOpenSystem.SystemName)
                End If
            End If
        Else
            Messages.ShowMessageDialog(owner, Messages.MessageNames.DataServerPathNotFound)
        End If
    End Sub
    ''' <summary>
    ''' HMI path. After a Level2 login the user picks a system and a number. LoadSystemAndWait only
    ''' reads the file into PreOpenSystem and notifies the server, and OK is returned once that call
    ''' finishes without throwing.
    ''' </summary>
    Public Shared Function OpenSystemAndWait(ByRef owner As System.Windows.Forms.IWin32Window) As System.Windows.Forms.DialogResult
        'Load system in hmi mode
        If DataServerExists() Then
            Dim UIOpenSystem As New UIOpenSystem
            If Login(owner, Security.LevelOfSecurity.Level2) Then
                If UIOpenSystem.ShowDialog(owner, UIOpenSystem.Mode.OPENHMI) = Windows.Forms.DialogResult.OK Then
                    'Load the selected system
                    LoadSystemAndWait(UIOpenSystem.SystemName, UIOpenSystem.SystemNumber)
                    Return Windows.Forms.DialogResult.OK
                End If
            End If
        Else
            Messages.ShowMessageDialog(owner, Messages.MessageNames.DataServerPathNotFound)
            Return Windows.Forms.DialogResult.Cancel
        End If
    End Function
    ''' <summary>
    ''' Opens a system by name and keeps the number stored in its file. With OpenLoginRequested off,
    ''' no login is asked for. A missing data server path shows a message and returns False.
    ''' </summary>
    Public Shared Function OpenSystemAndWait(ByRef owner As System.Windows.Forms.IWin32Window, ByVal name As String) As Boolean
        If DataServerExists() Then
            Dim UIOpenSystem As New UIOpenSystem
            If ClientConfiguration.OpenLoginRequested Then
                If Login(owner, Security.LevelOfSecurity.Level2) Then
                    'Load the selected system
                    LoadSystemAndWait(name, "NOCHANGE")
                    Return True
                End If
            Else
                LoadSystemAndWait(name, "NOCHANGE")
                Return True
            End If
        Else
            Messages.ShowMessageDialog(owner, Messages.MessageNames.DataServerPathNotFound)
            Return False
        End If
    End Function
    ''' <summary>
    ''' The prompt and the close run only when Type is Configurator; in any other mode this overload
    ''' leaves the system open. If IsSystemModified or SaveSystem throws one of the two caught
    ''' exceptions, a message is shown and CloseSystem() is never reached, so the system stays open.
    ''' </summary>
    Public Shared Sub CloseSystem(ByRef owner As System.Windows.Forms.IWin32Window)
        'Close the system and close also the connection to server and MMs.
        If OpenSystem IsNot Nothing Then
            'Ask to the user for save the system
            If Type = TypeOfClientEngine.Configurator Then
                Try
                    If ClientEngine.IsSystemModified Then
                        If Questions.ShowQuestionDialog(owner, Questions.QuestionNames.SaveSystem) = Windows.Forms.DialogResult.Yes Then
                            SaveSystem()
                        End If
                    End If
                    CloseSystem()
                Catch ex As Exceptions.SystemNotExistsException
                    Messages.ShowMessageDialog(owner, Messages.MessageNames.SystemNotExists)
                Catch ex As UnauthorizedAccessException
                    Messages.ShowMessageDialog(owner, Messages.MessageNames.AccessToDataServerNotPermitted)
                Finally
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Levels are compared as numbers. Any minlevel above 2 is refused at once. A current login
    ''' that IsValidLevel accepts is reused with no dialog, and otherwise ReLogin asks for
    ''' credentials.
    ''' </summary>
    Public Shared Function Login(ByRef owner As System.Windows.Forms.IWin32Window, ByVal minlevel As Security.LevelOfSecurity) As Boolean
        'Verify if the user could do operation
        'with the minimum of lev

        If minlevel > 2 Then
            Return False
        Else
            If Security.CurrentLogin IsNot Nothing Then
                If Security.CurrentLogin.IsValidLevel(minlevel) Then
                    Return True
                Else
                    Return ReLogin(owner, minlevel)
                End If
            Else
                Return ReLogin(owner, minlevel)
            End If
        End If
    End Function
    ''' <summary>
    ''' Loops on one dialog until it ends one of two ways. Cancel returns False; OK with credentials
    ''' that Security.Login accepts returns True. Rejected or unknown credentials show a message and
    ''' reopen the dialog, and so does any other dialog result.
    ''' </summary>
    Public Shared Function ReLogin(ByRef owner As System.Windows.Forms.IWin32Window, ByVal minlevel As Security.LevelOfSecurity) As Boolean
        Dim SelectedLevel As System.Windows.Forms.DialogResult
        Dim uilogin As New UILogin
        Dim ReturnValue As Boolean = False

Label_01:
        uilogin.Text = StringResources.LoginLevelAccept(minlevel)
        SelectedLevel = uilogin.ShowDialog(owner)
        If SelectedLevel = Windows.Forms.DialogResult.Cancel Then
        ElseIf SelectedLevel = Windows.Forms.DialogResult.OK Then
            Try
                Security.MinSecurityLevel = minlevel
                Security.Login(uilogin.UserName, uilogin.Password)
                ReturnValue = True
            Catch ex As UnauthorizedAccessException
                Messages.ShowMessageDialog(owner, Messages.MessageNames.UserUnhautorized)
                GoTo Label_01
            Catch ex As UnknowUserException
                Messages.ShowMessageDialog(owner, Messages.MessageNames.UserUnknown)
                GoTo Label_01
            End Try
        Else
            GoTo Label_01
        End If
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Same retry loop as ReLogin, but it goes through Security.DeveloperLogin and sets no minimum
    ''' level before the call.
    ''' </summary>
    Public Shared Function ReLoginDeveloper(ByRef owner As System.Windows.Forms.IWin32Window) As Boolean
        Dim SelectedLevel As System.Windows.Forms.DialogResult
        Dim uilogin As New UILogin
        Dim ReturnValue As Boolean = False

Label_01:
        uilogin.Text = StringResources.LoginLevelAccept(-1)
        SelectedLevel = uilogin.ShowDialog(owner)
        If SelectedLevel = Windows.Forms.DialogResult.Cancel Then
        ElseIf SelectedLevel = Windows.Forms.DialogResult.OK Then
            Try
                Security.DeveloperLogin(uilogin.UserName, uilogin.Password)
                ReturnValue = True
            Catch ex As UnauthorizedAccessException
                Messages.ShowMessageDialog(owner, Messages.MessageNames.UserUnhautorized)
                GoTo Label_01
            Catch ex As UnknowUserException
                Messages.ShowMessageDialog(owner, Messages.MessageNames.UserUnknown)
                GoTo Label_01
            End Try
        Else
            GoTo Label_01
        End If
        Return ReturnValue
    End Function
    '
    Public Shared Function ModifyLoginProperties(ByVal owner As System.Windows.Forms.IWin32Window, ByVal username As String) As Login
        ' The caller must pass Login at the edited user's own level. If the current login fails
        ' IsValidLevel for that level, the login dialog appears before any editing; a refused
        ' login returns Nothing.
        Dim Login As Login = Security.Logins(username)
        If ClientEngine.Login(owner, Login.Level) Then
            Dim UserOldName As String
            Dim UILoginProperties As UILoginProperties
            Dim Selection As Windows.Forms.DialogResult
            UILoginProperties = New UILoginProperties
            'Modify the old user property
Label_07:
            ' Each retry rereads the login by the original username and refills the dialog from
            ' the stored values. After a rejected rename, the user therefore starts again from the
            ' saved data.
            UserOldName = username
            Login = Security.Logins(username)
            If Login.IsDefault Then
                UILoginProperties.cmbAutoLogout.Enabled = False
            End If
            UILoginProperties.MaxLevelShow = Login.Level
            UILoginProperties.CopyToUI(Login)
            Selection = UILoginProperties.ShowDialog(owner, UIProperties.OperationType.ModifyOperation)
            If Selection = Windows.Forms.DialogResult.Cancel Then
                'Do nothing
                Login = Nothing
            ElseIf Selection = Windows.Forms.DialogResult.OK Then
                'Verify if the new user already exists
                If UILoginProperties.txtName.Text <> UserOldName Then
                    ' A rename to a name already in Security.Logins shows a message and reopens
                    ' the dialog. Keeping the same name skips the check. In both accepted cases
                    ' the changes go into the existing Login object through CopyToObject.
                    If Security.Logins.Contains(UILoginProperties.txtName.Text) Then
                        'The user already exists
                        Messages.ShowMessageDialog(owner, Messages.MessageNames.LoginAlreadyExists)
                        GoTo Label_07
                    Else
                        'The user new name not exists
                        'Replace the login with the new value
                        UILoginProperties.CopyToObject(Login)
                    End If
                Else
                    UILoginProperties.CopyToObject(Login)
                End If
            Else
                ' Any result other than OK or Cancel reopens the dialog.
                GoTo Label_07
            End If
            ' Returns the edited login, or Nothing when the dialog was cancelled.
            Return Login
        Else
            Return Nothing
        End If
    End Function
    '
    Public Shared Function ModifyDeveloperLoginProperties(ByVal owner As System.Windows.Forms.IWin32Window, ByVal username As String) As Login
        ' Unlike ModifyLoginProperties, this asks for no login and opens the dialog only once. A
        ' clashing new name shows a message and returns the login unchanged. Cancel returns
        ' Nothing, and any other result also returns the login unchanged.
        Dim Login As Login = Security.Logins(username)
        Dim UserOldName As String
        'Modify the old user property
        Dim UIDeveloperLoginProperties As New UIDeveloperLoginProperties
        UserOldName = Login.UserName
        UIDeveloperLoginProperties.CopyToUI(Login)
        Dim selection As Windows.Forms.DialogResult = UIDeveloperLoginProperties.ShowDialog(owner, UIProperties.OperationType.ModifyOperation)
        If selection = Windows.Forms.DialogResult.Cancel Then
            'Do nothing
            Login = Nothing
        ElseIf selection = Windows.Forms.DialogResult.OK Then
            If UIDeveloperLoginProperties.txtName.Text <> UserOldName Then
                'Verify if the new user already exists
                If Security.Logins.Contains(UIDeveloperLoginProperties.txtName.Text) Then
                    'The user already exists
                    Messages.ShowMessageDialog(owner, Messages.MessageNames.LoginAlreadyExists)
                Else
                    'The user new name not exists
                    'Replace the login with the new value
                    UIDeveloperLoginProperties.CopyToObject(Login)
                End If
            Else
                UIDeveloperLoginProperties.CopyToObject(Login)
            End If
        Else
        End If
        Return Login
    End Function

    '
    Public Shared Function CreateNewLogin(ByVal owner As System.Windows.Forms.IWin32Window) As Login
        ' A Level2 login passes this gate but is refused at the first check below. Otherwise
        ' MaxLevelShow depends on the current level: level 1 gives Level2 and level 0 gives
        ' Level1.
        If Login(owner, Security.LevelOfSecurity.Level2) Then
            'Create New User
            Dim UILoginProperties As UILoginProperties
            Dim selection As Windows.Forms.DialogResult
            Dim newuser As Login = Nothing
            UILoginProperties = New UILoginProperties
' Retry point. After a duplicate name, a fresh Login is created and the dialog reopens, so nothing
' from the rejected attempt reaches Security.Logins.
Label_01:
            If Security.CurrentLogin.Level = Security.LevelOfSecurity.Level2 Then
                Messages.ShowMessageDialog(owner, Messages.MessageNames.UserUnhautorized)
            Else
                newuser = New Login
                If Security.CurrentLogin.Level > 0 Then
                    UILoginProperties.MaxLevelShow = Security.LevelOfSecurity.Level2
                Else
                    UILoginProperties.MaxLevelShow = Security.LevelOfSecurity.Level1
                End If
                UILoginProperties.CopyToUI(newuser)
                selection = UILoginProperties.ShowDialog(owner, UIProperties.OperationType.ModifyOperation)
                If selection = Windows.Forms.DialogResult.Cancel Then
                    'Do nothing
                    newuser = Nothing
                ElseIf selection = Windows.Forms.DialogResult.OK Then
                    ' The new login is filled from the dialog and added only after OK with a name
                    ' not yet present. Cancel or any other result returns Nothing.
                    If Security.Logins.Contains(UILoginProperties.txtName.Text) Then
                        'There is already a user whit the same name
                        Messages.ShowMessageDialog(owner, Messages.MessageNames.LoginAlreadyExists)
                        GoTo Label_01
                    Else
                        'Add the object
                        UILoginProperties.CopyToObject(newuser)
                        Security.Logins.Add(newuser)
                    End If
                Else
                    'Error condition 
                    newuser = Nothing
                End If
            End If
            Return newuser
        Else
            Return Nothing
        End If
    End Function
    Public Shared Function CreateNewDeveloperLogin(ByVal owner As System.Windows.Forms.IWin32Window) As Login
        Dim newuser As Login = Nothing
        Dim UIDeveloperLoginProperties As UIDeveloperLoginProperties
        ' Demands a developer login every time, even when one is already active. If that login is
        ' cancelled, Nothing is returned.
        If ReLoginDeveloper(owner) Then
            UIDeveloperLoginProperties = New UIDeveloperLoginProperties
            newuser = New Login
' Each retry resets Developer and Level on the same object before CopyToUI refills the dialog from
' it.
Label_01:
            newuser.Developer = True
            newuser.Level = Security.LevelOfSecurity.Developer
            UIDeveloperLoginProperties.CopyToUI(newuser)
            ' Opened with no owner window, unlike the other dialogs here.
            If UIDeveloperLoginProperties.ShowDialog() = Windows.Forms.DialogResult.OK Then
                If Security.Logins.Contains(UIDeveloperLoginProperties.txtName.Text) Then
                    Messages.ShowMessageDialog(owner, Messages.MessageNames.LoginAlreadyExists)
                    GoTo Label_01
                Else
                    'Add the object
                    UIDeveloperLoginProperties.CopyToObject(newuser)
                    Security.Logins.Add(newuser)
                End If
            Else
                'Error condition 
                newuser = Nothing
            End If
        End If
        Return newuser
    End Function
    '
    Public Shared Function DeleteDeveloperLogin(ByRef owner As System.Windows.Forms.IWin32Window, ByVal username As String) As System.Windows.Forms.DialogResult
        ' Refuses the MaxAuthorizzation level and the default login, and otherwise deletes after
        ' confirmation. Unlike DeleteLogin(owner, username), it does not compare levels with the
        ' current user. MsgBoxResult values are returned as DialogResult through the implicit
        ' conversion that Option Strict Off allows.
        Dim Login As Login = Security.Logins(username)
        If Login.Level = Security.LevelOfSecurity.MaxAuthorizzation Then
            'The user can't be cancelled
            Messages.ShowMessageDialog(owner, Messages.MessageNames.CannotDeleteAdministrator)
            Return MsgBoxResult.No
        ElseIf Login.IsDefault Then
            'The user can't be cancelled because is the default user
            Messages.ShowMessageDialog(owner, Messages.MessageNames.CannotDeleteDefaultLogin)
            Return MsgBoxResult.No
        Else
            'Ask to the user if he really want cancel the user
            If Questions.ShowQuestionDialog(owner, Questions.QuestionNames.DeleteLogin) = MsgBoxResult.Yes Then
                'Delete the user
                DeleteLogin(username)
                Return MsgBoxResult.Yes
            Else
                Return MsgBoxResult.No
            End If
        End If
    End Function
    '
    Public Shared Function DeleteLogin(ByRef owner As System.Windows.Forms.IWin32Window, ByVal username As String) As System.Windows.Forms.DialogResult
        Dim Login As Login = Security.Logins(username)
        If Login.Level = Security.LevelOfSecurity.MaxAuthorizzation Then
            'The user can't be cancelled
            Messages.ShowMessageDialog(owner, Messages.MessageNames.CannotDeleteAdministrator)
            Return MsgBoxResult.No
        ElseIf Login.IsDefault Then
            'The user can't be cancelled because is the default user
            Messages.ShowMessageDialog(owner, Messages.MessageNames.CannotDeleteDefaultLogin)
            Return MsgBoxResult.No
        Else
            'Check the level of security
            If Security.CurrentLogin.Level >= Login.Level Then
                Messages.ShowMessageDialog(owner, Messages.MessageNames.UserUnhautorized)
                Return MsgBoxResult.No
            End If
            'Ask to the user if he really want cancel the user
            If Questions.ShowQuestionDialog(owner, Questions.QuestionNames.DeleteLogin) = MsgBoxResult.Yes Then
                'Delete the user
                DeleteLogin(username)
                Return MsgBoxResult.Yes
            Else
                Return MsgBoxResult.No
            End If
        End If
    End Function
    ''' <summary>
    ''' Each call wraps the page from OpenSystem.OpenPage in a new run-time form. A system has to be
    ''' open, because OpenSystem is dereferenced with no check.
    ''' </summary>
    Public Shared Function GetRunTimeUIPage(ByVal pagename As String) As UIRunTimePage
        'Return the pages that already open 
        Dim page As New UIRunTimePage
        page.Page = OpenSystem.OpenPage(pagename)
        Return page
    End Function
    Public Shared Function GetDesignTimeUIPage(ByVal pagename As String) As UIDesignTimePage
        'Return the pages that already open 
        Dim page As New UIDesignTimePage
        page.Page = OpenSystem.OpenPage(pagename)
        Return page
    End Function
    ''' <summary>
    ''' Does nothing when no system is open.
    ''' </summary>
    Public Shared Sub CloseUIPage(ByVal pagename As String)
        'Close the UIPage that are open in the engine
        If OpenSystem IsNot Nothing Then
            OpenSystem.ClosePage(pagename)
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the menu from scratch on each call. HMI lists only RunTimeVisible pages,
    ''' Configurator lists every page, and any other Type leaves the menu empty. Every item shares
    ''' the one Click handler and is told apart only by its text, which is the page name. With no
    ''' open system, the menu is left as it was.
    ''' </summary>
    Public Shared Sub FillPagesMenù(ByVal Menù As System.Windows.Forms.MenuItem, ByVal Handler As System.EventHandler)
        'Fill the user menu with the list of pages
        If OpenSystem IsNot Nothing Then
            Menù.MenuItems.Clear()
            Dim Page As SystemStructure.Page
            Dim MenùItem As System.Windows.Forms.MenuItem
            For Each Page In OpenSystem.Pages
                'In Configurator mode all page are accessible
                If ClientEngine.Type = TypeOfClientEngine.HMI Then
                    If Page.RunTimeVisible Then
                        MenùItem = New System.Windows.Forms.MenuItem(Page.Name)
                        Menù.MenuItems.Add(MenùItem)
                        AddHandler MenùItem.Click, Handler
                    End If
                End If
                If ClientEngine.Type = TypeOfClientEngine.Configurator Then
                    MenùItem = New System.Windows.Forms.MenuItem(Page.Name)
                    Menù.MenuItems.Add(MenùItem)
                    AddHandler MenùItem.Click, Handler
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Picker mode hides add and delete and shows Cancel. TagSelected receives the chosen tag on OK
    ''' and Nothing otherwise, and only OK or Cancel is returned.
    ''' </summary>
    Public Shared Function ShowTags(ByRef owner As System.Windows.Forms.IWin32Window, ByRef TagSelected As SystemStructure.Tag, ByVal Filter As System.Collections.Specialized.StringCollection) As System.Windows.Forms.DialogResult
        Dim UITagsList As UITagsList = New UITagsList
        UITagsList.OpenAs = UITagsList.OpenType.AssociateToIcon
        UITagsList.Filter = Filter
        'Show the Tags List
        UITagsList.btnCancel.Visible = True
        UITagsList.btnAdd.Visible = False
        UITagsList.btnDelete.Visible = False
        UITagsList.Tags = OpenSystem.Tags
        If UITagsList.ShowDialog(owner) = Windows.Forms.DialogResult.OK Then
            TagSelected = UITagsList.TagSelected
            Return Windows.Forms.DialogResult.OK
        Else
            TagSelected = Nothing
            Return Windows.Forms.DialogResult.Cancel
        End If
    End Function
    ''' <summary>
    ''' Management mode shows add and delete, hides Cancel, and returns the dialog result as it is.
    ''' </summary>
    Public Shared Function ShowTags(ByRef owner As System.Windows.Forms.IWin32Window) As System.Windows.Forms.DialogResult
        Dim UITagsList As UITagsList = New UITagsList
        UITagsList.OpenAs = UITagsList.OpenType.Normal
        UITagsList.btnCancel.Visible = False
        UITagsList.btnAdd.Visible = True
        UITagsList.btnDelete.Visible = True
        UITagsList.Tags = OpenSystem.Tags
        Return UITagsList.ShowDialog(owner)
    End Function

    ''' <summary>
    ''' Closes the system while the connection is still up, because the close and OPC disconnect
    ''' events are sent only while Connected is true. The thread is stopped last.
    ''' </summary>
    Public Shared Sub Close()
        'Code all the thing that must be deallocated in the client module
        If OpenSystem IsNot Nothing Then
            'Remove the mission before close the system
            CloseSystem()
        End If
        System.Threading.Thread.Sleep(250)
        If Not (mTCPClient Is Nothing) Then
            ' Logging out here, before the disconnect, lets the logout event produced by
            ' Security_UserLogout still go to the server. The second Logout below covers the case
            ' where no TCP client was ever created.
            Security.Logout()
            mTCPClient.DisconnectToServer()
            mTCPClient.Close()
        End If
        'Ending the threads
        If Not (mMissionThread Is Nothing) Then
            mMissionThread.Clear()
            mMissionThread.Stop()
            mMissionThread.Join()
        End If
        If Security IsNot Nothing Then
            Security.Logout()
        End If
    End Sub
    ''' <summary>
    ''' Only the HMI branch does any work. Configurator and ServerAllarm leave mMissions, mMessages
    ''' and the mission thread as Nothing, so AddMission, UpdateAllTags and ConnectToServer's
    ''' message list depend on an HMI initialization.
    ''' </summary>
    Public Shared Sub Initialize(ByVal TypeOfUse As TypeOfClientEngine)
        'Code all the thing used to initialize the client module
        ClientEngine.Type = TypeOfUse
        Select Case ClientEngine.Type
            Case TypeOfClientEngine.Configurator
            Case TypeOfClientEngine.HMI
                ' Assigning the WithEvents field connects its Tick event to
                ' mPollingTagTimer_Elapsed. The 250 ms interval gives about four polling passes
                ' per second.
                mPollingTagTimer = New System.Windows.Forms.Timer
                mPollingTagTimer.Interval = 250

                'Create the locker
                MissionsLocker = New ReaderWriterLock
                ' Both lockers are replaced before the thread and TCP client receive them, so
                ' every user of mMissions and mMessages shares the instances made here.
                MessagesLocker = New ReaderWriterLock
                'Create the collection of objects
                mMissions = New Missions
                mMessages = New ListMessages
                'Create the thread that manage the missions
                mMissionThread = New MissionThread(20)
                mMissionThread.SetThreadName("Mission Thread")
                mMissionThread.SetMissionsLocker(mMissions, MissionsLocker)
                mMissionThread.SetMessagesLocker(mMessages, MessagesLocker)
                'Start the thread
                mMissionThread.Start()
                'Start the polling for tag updating
                mPollingTagTimer.Start()
        End Select
    End Sub

#Region "System"
    Public Enum TypeOfClientEngine
        HMI = 0
        Configurator = 1
        ServerAllarm = 2
    End Enum
    ''' <summary>
    ''' Built by plain string concatenation, with no separator added between the two parts.
    ''' </summary>
    Public Shared Function IconsPath() As String
        Return ClientConfiguration.DataServerPath & FileResources.PathName(FileResources.PathNames.IconsPath)
    End Function
    ''' <summary>
    ''' First resets the process-wide current directory to the application folder, so a relative
    ''' DataServerPath is resolved from there. This also changes the current directory for every
    ''' later relative path.
    ''' </summary>
    Public Shared Function DataServerExists() As Boolean
        'Check if the path is a dataserver existing path
        Directory.SetCurrentDirectory(Application.StartupPath)
        Dim dir As New DirectoryInfo(ClientConfiguration.DataServerPath)
        Return dir.Exists
    End Function
    ''' <summary>
    ''' Returns an empty string when nobody is logged in, and the event builders use that value as
    ''' UserName.
    ''' </summary>
    Public Shared Function CurrentLoginUserName() As String
        If Security.CurrentLogin IsNot Nothing Then
            Return Security.CurrentLogin.UserName
        End If
        Return ""
    End Function
#End Region

#Region "Login" 
    ''' <summary>
    ''' Reads the binary security file from the data server folder. An access error becomes
    ''' AccessToDataServerNotPermittedException. Any other failure, including a missing file, shows
    ''' a debug box and continues with a new Security object. Assigning Security also rewires its
    ''' WithEvents handlers.
    ''' </summary>
    Public Shared Sub LoadSecurity()
        Dim myStreamWriter As FileStream = Nothing
        Try
            myStreamWriter = New FileStream(ClientConfiguration.DataServerPath & FileResources.FileName(FileResources.FileNames.SecurityFile), FileMode.Open)
            Dim XmlUserSerializer As New BinarySecuritySerializer()
            Security = XmlUserSerializer.Deserialize(myStreamWriter)
        Catch ex As UnauthorizedAccessException
            Throw New AccessToDataServerNotPermittedException
        Catch ex As Exception
            MessageBox.Show("DEBUG:Login CORROTTE " & vbCrLf & ex.Message)
            ' With no logins read, every login is refused as an unknown user.
            Security = New Security
        Finally
            If myStreamWriter IsNot Nothing Then
                myStreamWriter.Close()
            End If
            myStreamWriter = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' FileMode.Create truncates any existing security file before writing. Finally closes the
    ''' stream even when serialization throws.
    ''' </summary>
    Public Shared Sub SaveSecurity()
        Dim myStreamWriter As New FileStream(ClientConfiguration.DataServerPath & FileResources.FileName(FileResources.FileNames.SecurityFile), FileMode.Create)
        Try
            Dim XmlUserSerializer As New BinarySecuritySerializer()
            XmlUserSerializer.Serialize(myStreamWriter, Security)
        Finally
            myStreamWriter.Close()
        End Try
    End Sub
    '
    Public Shared Function DeleteLogin(ByVal username As String) As Windows.Forms.DialogResult
        Security.Logins.Remove(username)
    End Function
    '
    Private Shared Sub Security_UserLogin(ByVal username As String) Handles Security.UserLogin
        RaiseEvent UserLogin(username)
        Dim [evnt] As [Event] = CreateLoginEvent(username, ClientEngine.Name)
        [evnt].Notify = [Event].NotifyType.LOGIN
        [evnt].UserName = username
        RaiseEvent EventHappens([evnt])
        SendEventToServer([evnt])
    End Sub
    ''' <summary>
    ''' Mirror of the login handler: a LOGOUT event is raised locally and sent to the server when
    ''' connected.
    ''' </summary>
    Private Shared Sub Security_UserLogout(ByVal username As String) Handles Security.UserLogout
        RaiseEvent UserLogout(username)
        Dim [evnt] As [Event] = CreateLogoutEvent(username, ClientEngine.Name)
        [evnt].Notify = [Event].NotifyType.LOGOUT
        [evnt].UserName = username
        RaiseEvent EventHappens([evnt])
        SendEventToServer([evnt])
    End Sub
#End Region

#Region "TCPIPClient"

    ''' <summary>
    ''' Assigned as the TCP client's MessageReceived callback in ConnectToServer. It re-raises each
    ''' message as the shared MessageReceived event.
    ''' </summary>
    Public Shared Sub onMessageReceived(ByVal TCPMessage As TCPMessage)
        RaiseEvent MessageReceived(TCPMessage)
    End Sub
    ''' <summary>
    ''' Sound is cleared only after SendEventToAll has built and sent the message, so local
    ''' listeners receive the event with Sound set to False.
    ''' </summary>
    Public Shared Sub SendEventToAllAndMe(ByVal newEvent As [Event])
        SendEventToAll(newEvent)
        newEvent.Sound = False
        RaiseEvent EventHappens(newEvent)
    End Sub
    ''' <summary>
    ''' Drops the event silently while disconnected. BroadCast True addresses the message to the
    ''' other clients as well as the server, while SendEventToServer sets it to False.
    ''' </summary>
    Public Shared Sub SendEventToAll(ByVal newEvent As [Event])
        'Send the message to all client and the server
        If Not (Connected) Then
            Exit Sub
        End If
        Dim TCPEvent As TCPEvent
        TCPEvent = newEvent.CreateTCPMessage()
        TCPEvent.BroadCast = True
        TCPEvent.Connection = mTCPClient.ServerConnection
        mTCPClient.SendMessage(TCPEvent)
    End Sub
    Public Shared Sub SendEventToServer(ByVal newEvent As [Event])
        If Not (Connected) Then
            Exit Sub
        End If
        Dim TCPEvent As TCPEvent
        TCPEvent = newEvent.CreateTCPMessage()
        TCPEvent.BroadCast = False
        TCPEvent.Connection = mTCPClient.ServerConnection
        mTCPClient.SendMessage(TCPEvent)
    End Sub
#End Region

#Region "Events"

    ''' <summary>
    ''' Needs a Server that is not Nothing, because its DNS name goes into the description;
    ''' OnServerConnected checks this before calling.
    ''' </summary>
    Private Shared Function CreateConnectToServerEvent(ByVal Server As Network.Server) As [Event]
        Dim [evnt] As [Event]
        [evnt] = New [Event]([Event].EventGroup.OTHERS)
        [evnt].Type = [Event].TypeOfEvent.INFO
        [evnt].Date = Now()

        [evnt].Description = StringResources.StringEvent(StringResources.StringEvents.ConnectToServer) & " " & Server.DNS
        [evnt].Node = ClientEngine.Name
        [evnt].UserName = ClientEngine.CurrentLoginUserName

        Return [evnt]
    End Function
    Private Shared Function CreateDisconnectToServerEvent() As [Event]
        Dim [evnt] As [Event]
        [evnt] = New [Event]([Event].EventGroup.OTHERS)
        [evnt].Type = [Event].TypeOfEvent.INFO
        [evnt].Date = Now()

        [evnt].Description = StringResources.StringEvent(StringResources.StringEvents.DisconnectToServer)
        [evnt].Node = ClientEngine.Name
        [evnt].UserName = ClientEngine.CurrentLoginUserName
        Return [evnt]

    End Function
    ''' <summary>
    ''' Node is passed in rather than read here, and the handlers pass ClientEngine.Name. The LOGIN
    ''' group is shared with CreateLogoutEvent.
    ''' </summary>
    Private Shared Function CreateLoginEvent(ByVal UserName As String, ByVal Node As String) As [Event]
        Dim [evnt] As [Event]
        [evnt] = New [Event]([Event].EventGroup.LOGIN)
        [evnt].Type = [Event].TypeOfEvent.INFO
        [evnt].Date = Now()

        [evnt].Description = StringResources.StringEvent(StringResources.StringEvents.Login) & " " & UserName
        [evnt].Node = Node
        [evnt].UserName = UserName

        Return [evnt]

    End Function
    Private Shared Function CreateLogoutEvent(ByVal UserName As String, ByVal Node As String) As [Event]
        Dim [evnt] As [Event]
        [evnt] = New [Event]([Event].EventGroup.LOGIN)
        [evnt].Type = [Event].TypeOfEvent.INFO
        [evnt].Date = Now()

        [evnt].Description = StringResources.StringEvent(StringResources.StringEvents.Logout) & " " & UserName
        [evnt].Node = Node
        [evnt].UserName = UserName

        Return [evnt]

    End Function
    ''' <summary>
    ''' Argument starts with the system number and then lists each channel. For example,
    ''' TelephoneNumber "42" with channels "A" and "B" gives
    ''' "&lt;Number:42&gt;&lt;CH:A&gt;&lt;CH:B&gt;".
    ''' </summary>
    Private Shared Function CreateBeginOpenSystemEvent(ByVal System As SystemStructure.System, ByVal Node As String) As [Event]
        Dim [evnt] As [Event]
        [evnt] = New [Event]([Event].EventGroup.NONE)
        [evnt].Type = [Event].TypeOfEvent.INFO
        [evnt].Date = Now()
        [evnt].Notify = [Event].NotifyType.SYSTEMOPEN
        [evnt].Description = StringResources.StringEvent(StringResources.StringEvents.OpenSystem) & " " & System.Name
        [evnt].Node = Node
        'Add the system names
        Dim channel As String
        Dim listsystem As Specialized.StringCollection
        listsystem = System.GetChannelList
        [evnt].Argument = "<Number:" & System.TelephoneNumber & ">"
        For Each channel In listsystem
            [evnt].Argument = [evnt].Argument & "<CH:" & channel & ">"
        Next
        'Add the system names
        [evnt].SystemName = System.Name
        [evnt].UserName = ClientEngine.CurrentLoginUserName
        Return [evnt]
    End Function
    ''' <summary>
    ''' Public so other code can log a change to a tag as a WARNING. It reads OpenSystem.Name, so a
    ''' system has to be open.
    ''' </summary>
    Public Shared Function CreateModifyEvent(ByVal Tag As SystemStructure.Tag) As [Event]
        Dim [evnt] As [Event]
        [evnt] = New [Event]([Event].EventGroup.MODIFY)
        [evnt].Type = [Event].TypeOfEvent.WARNING
        [evnt].Date = Now()
        [evnt].Description = StringResources.StringEvent(StringResources.StringEvents.Modify) & " (" & Tag.Name & ") " & Tag.ModifyString
        [evnt].Node = ClientEngine.Name
        [evnt].SystemName = OpenSystem.Name
        [evnt].UserName = CurrentLoginUserName
        Return [evnt]
    End Function
    ''' <summary>
    ''' Argument lists only the channels, with no number; with no channels it stays "".
    ''' </summary>
    Private Shared Function CreateCloseSystemEvent(ByVal System As SystemStructure.System, ByVal Node As String) As [Event]
        Dim [evnt] As [Event]
        [evnt] = New [Event]([Event].EventGroup.OTHERS)
        [evnt].Type = [Event].TypeOfEvent.INFO
        [evnt].Date = Now()
        [evnt].Notify = [Event].NotifyType.SYSTEMCLOSE
        [evnt].SystemName = System.Name
        [evnt].Description = StringResources.StringEvent(StringResources.StringEvents.CloseSystem) & " " & System.Name
        'Add the system names
        Dim channel As String
        Dim listsystem As Specialized.StringCollection
        listsystem = System.GetChannelList
        [evnt].Argument = ""
        For Each channel In listsystem
            [evnt].Argument = [evnt].Argument & "<CH:" & channel & ">"
        Next
        'Add the system names
        [evnt].Node = Node
        [evnt].UserName = ClientEngine.CurrentLoginUserName
        Return [evnt]
    End Function
    ''' <summary>
    ''' All four OPC builders use the COMMUNICATION group. Successful connect and disconnect are
    ''' INFO, and failures are WARNING.
    ''' </summary>
    Private Shared Function CreateOPCConnectEvent(ByVal OPCServer As String, ByVal Node As String) As [Event]
        Dim [evnt] As [Event]
        [evnt] = New [Event]([Event].EventGroup.COMMUNICATION)
        [evnt].Type = [Event].TypeOfEvent.INFO
        [evnt].Date = Now()

        [evnt].Description = StringResources.StringEvent(StringResources.StringEvents.OPCConnectServer) & " " & OPCServer
        [evnt].Argument = ""
        [evnt].Node = Node
        [evnt].UserName = CurrentLoginUserName
        Return [evnt]
    End Function
    Private Shared Function CreateOPCCannotConnectEvent(ByVal OPCServer As String, ByVal Node As String) As [Event]
        Dim [evnt] As [Event]
        [evnt] = New [Event]([Event].EventGroup.COMMUNICATION)
        [evnt].Type = [Event].TypeOfEvent.WARNING
        [evnt].Date = Now()

        [evnt].Description = StringResources.StringEvent(StringResources.StringEvents.OPCCannotConnectServer) & " " & OPCServer
        [evnt].Argument = ""
        [evnt].Node = Node
        [evnt].UserName = CurrentLoginUserName

        Return [evnt]
    End Function
    Private Shared Function CreateOPCDisconnectEvent(ByVal OPCServer As String, ByVal Node As String) As [Event]
        Dim [evnt] As [Event]
        [evnt] = New [Event]([Event].EventGroup.COMMUNICATION)
        [evnt].Type = [Event].TypeOfEvent.INFO
        [evnt].Date = Now()

        [evnt].Description = StringResources.StringEvent(StringResources.StringEvents.OPCDisconnectServer) & " " & OPCServer
        [evnt].Argument = ""
        [evnt].Node = Node
        [evnt].UserName = CurrentLoginUserName

        Return [evnt]
    End Function
    Private Shared Function CreateOPCCannotDisconnectEvent(ByVal OPCServer As String, ByVal Node As String) As [Event]
        Dim [evnt] As [Event]
        [evnt] = New [Event]([Event].EventGroup.COMMUNICATION)
        [evnt].Type = [Event].TypeOfEvent.WARNING
        [evnt].Date = Now()

        [evnt].Description = StringResources.StringEvent(StringResources.StringEvents.OPCCannotDisconnectServer) & " " & OPCServer
        [evnt].Argument = ""
        [evnt].Node = Node
        [evnt].UserName = CurrentLoginUserName

        Return [evnt]
    End Function
#End Region

#Region "OPCClient"

    ''' <summary>
    ''' Walks the servers by index through OPCServersKey, because the Hashtable has no order.
    ''' AddPageOPCGroup and CloseSystem fill and clear the two collections together. On each server,
    ''' the group named after the page is unsubscribed, removed and unhooked from OPCDataChange.
    ''' </summary>
    Public Shared Sub RemovePageOPCGroup(ByVal page As SystemStructure.Page)
        Dim i As Integer
        Dim OPCGroup As OPCGroup
        Dim OPCServer As OPCServer
        For i = 0 To ClientEngine.OPCServers.Count - 1
            OPCServer = ClientEngine.OPCServers(ClientEngine.OPCServersKey(i))
            OPCGroup = OPCServer.OPCGroups.Item(page.Name)
            If OPCGroup IsNot Nothing Then
                OPCGroup.IsSubscribed = False
                OPCServer.OPCGroups.Remove(page.Name)
                RemoveHandler OPCGroup.DataChange, AddressOf OPCDataChange
            End If
        Next
    End Sub
    ''' <summary>
    ''' Waits for the writer lock with timeout -1, meaning no limit. That keeps OPCDataChange from
    ''' reading OPCTagItems while handles are being added.
    ''' </summary>
    Public Shared Sub AddPageOPCGroup(ByVal page As Page, ByVal Tags As Tags)
        Dim i As Integer
        'Add the tag for thi page into the OPCClient
        'Verify if the counter need to be resetted
        OPCLocker.AcquireWriterLock(-1)
        Try
        ' The handle counter restarts only at entry. For example, j = 100001 on entry becomes 0,
        ' but a call that starts at 99999 keeps counting past 100000 until the next call.
        If j > 100000 Then j = 0
        Dim tagname As String
        Dim OPCGroup As OPCGroup
        Dim OPCServer As OPCServer
        Dim source As OPCSource
        Dim tag As Tag
        Dim [event] As [Event]
        ' Walks every tag named by the page; only tags that are OPC items get wired here.
        For Each tagname In page.GetTags
            'Add the connessione to the tag
            tag = Tags(tagname)
            If tag.IsOPCItem Then
                'Verify if is already present the server to which connect my item
                source = New OPCSource
                ' OPCSource splits the tag's item string into Machine, Server and Item. Servers
                ' are keyed as Machine & "\" & Server, so machine "PLC01" with server "Srv.1"
                ' gives the key "PLC01\Srv.1".
                source.Parse(tag.OPCItem)
                OPCServer = Nothing
                OPCGroup = Nothing
                'VErify if the group alredy exists
                If OPCServers.Contains(source.Machine & "\" & source.Server) Then
                    OPCServer = OPCServers(source.Machine & "\" & source.Server)
                    OPCGroup = Nothing
                    ' Searches the groups from index 1 to Count for one named after the page. This
                    ' way each server holds at most one group per page.
                    For i = 1 To OPCServer.OPCGroups.Count
                        If OPCServer.OPCGroups.Item(i).Name = page.Name Then
                            OPCGroup = OPCServer.OPCGroups.Item(i)
                            Exit For
                        End If
                    Next
                    If OPCGroup Is Nothing Then
                        'Add the group
                        OPCGroup = OPCServer.OPCGroups.Add(page.Name)
                        OPCGroup.DeadBand = 0.01
                        AddHandler OPCGroup.DataChange, AddressOf OPCDataChange
                    End If
                Else
                    ' The new server is recorded in both collections before Connect. A failed
                    ' connection therefore still leaves its entry, OPCGroup stays Nothing, and the
                    ' tag below gets no handle. A connect or cannot-connect event is raised
                    ' locally and sent to the server.
                    OPCServer = New OPCServer
                    ClientEngine.OPCServers.Add(source.Machine & "\" & source.Server, OPCServer)
                    ClientEngine.OPCServersKey.Add(source.Machine & "\" & source.Server)
                    Try
                        OPCServer.ClientName = "CalvoRix.HMI"
                        OPCServer.Connect(source.Server, source.Machine)
                        OPCServer.ClientName = "CalvoRix.HMI"
                        [event] = CreateOPCConnectEvent(source.Server, ClientEngine.Name)
                        RaiseEvent EventHappens([event])
                        SendEventToServer([event])
                        OPCGroup = OPCServer.OPCGroups.Add(page.Name)
                        OPCGroup.DeadBand = 0.01
                        AddHandler OPCGroup.DataChange, AddressOf OPCDataChange
                    Catch
                        [event] = CreateOPCCannotConnectEvent(source.Server, ClientEngine.Name)
                        RaiseEvent EventHappens([event])
                        SendEventToServer([event])
                    End Try
                End If
                ' Gives the tag the current handle and maps it back in OPCTagItems. For example,
                ' with j = 7 the item is added with handle 7, OPCItemClientHandle becomes 7,
                ' OPCTagItems(7) holds the tag, and j moves on to 8.
                If OPCGroup IsNot Nothing Then
                    OPCGroup.OPCItems.AddItem(source.Item, j)
                    tag.OPCItemClientHandle = j
                    OPCTagItems.Add(j, tag)
                    j = j + 1
                    OPCGroup.IsSubscribed = True
                End If
            End If
        Next
        Finally
            OPCLocker.ReleaseWriterLock()
        End Try
    End Sub
    Private Shared Sub OPCServerShutDown(ByVal reason As String)
        'The OPCserver catch a shutdown, try to reconnect
    End Sub
    ''' <summary>
    ''' OPC groups call this with parallel arrays that share the index i. The reader lock lets
    ''' several callbacks run together while shutting out AddPageOPCGroup.
    ''' </summary>
    Private Shared Sub OPCDataChange(ByVal TransactionID As Integer, ByVal NumItems As Integer, ByRef ClientHandles As System.Array, ByRef ItemValues As System.Array, ByRef Qualities As System.Array, ByRef TimeStamps As System.Array)
        OPCLocker.AcquireReaderLock(-1)
        Dim tag As Tag
        Dim NumTag As NumericTag
        Dim DigitalTag As DigitalTag
        For i As Integer = LBound(ClientHandles) To UBound(ClientHandles)
            ' A handle that is not in OPCTagItems yields Nothing from the Hashtable and is
            ' skipped.
            tag = OPCTagItems(ClientHandles(i))
            If tag IsNot Nothing Then
                If TypeOf tag Is NumericTag Then
                    NumTag = tag
                    NumTag.GetOPC(ItemValues(i), Qualities(i), TimeStamps(i))
                End If
                ' Digital tags map the raw value to a Boolean: 0 becomes False and any other
                ' value, such as 1 or 255, becomes True. A tag that is neither numeric nor digital
                ' receives nothing.
                If TypeOf tag Is DigitalTag Then
                    DigitalTag = tag
                    DigitalTag.GetOPC(IIf(ItemValues(i) = 0, False, True), Qualities(i), TimeStamps(i))
                End If
            End If
        Next
        OPCLocker.ReleaseReaderLock()
    End Sub
#End Region

#Region "Mission"
    ''' <summary>
    ''' Marks the mission ToUpdate and queues it in mMissions, which the mission thread and
    ''' UpdateAllTags read.
    ''' </summary>
    Public Shared Sub SendMission(ByVal m As ClientMission)
        m.ToUpdate = True
        AddMission(m)
    End Sub
    ''' <summary>
    ''' Built from the tag's Source with callbacks for success and timeout. The tag is attached so
    ''' RemoveMissions can find the mission by tag name.
    ''' </summary>
    Public Shared Sub SendWriteBufferMission(ByVal Tag As SystemStructure.Tag, ByVal Buffer() As Byte, ByVal OkCallBack As ClientMission.OkCallBack, ByVal TimeoutCallBack As ClientMission.TimeOutCallBack)
        Dim m As New WriteBufferMission(Tag.Source, Buffer, OkCallBack, TimeoutCallBack)
        m.Tag = Tag
        m.ToUpdate = True
        AddMission(m)
    End Sub
    Public Shared Sub SendWriteBitMission(ByVal Tag As SystemStructure.Tag, ByVal NumberOfBit As Byte, ByVal BitStatus As Boolean, ByVal OkCallBack As ClientMission.OkCallBack, ByVal TimeoutCallBack As ClientMission.TimeOutCallBack)
        Dim m As New WriteBitMission(Tag.Source, NumberOfBit, BitStatus, OkCallBack, TimeoutCallBack)
        m.Tag = Tag
        m.ToUpdate = True
        AddMission(m)
    End Sub

    ''' <summary>
    ''' Blocks with no limit until it holds the writer lock. It depends on mMissions, which exists
    ''' only after an HMI Initialize.
    ''' </summary>
    Public Shared Sub AddMission(ByVal Mission As Mission)
        'Add the tag for this page into the MMClient
        MissionsLocker.AcquireWriterLock(-1)
        mMissions.Add(Mission)
        MissionsLocker.ReleaseWriterLock()
    End Sub
    ''' <summary>
    ''' Returns at once in Configurator mode, where mMissions is never created. Each name is
    ''' compared with every mission's tag, and missions with no tag are skipped. Matches are only
    ''' flagged ToGarbage, so mMissions is not changed while it is enumerated.
    ''' </summary>
    Public Shared Sub RemoveMissions(ByVal TagsName As Specialized.StringCollection)
        If Type = TypeOfClientEngine.Configurator Then Exit Sub
        'Add the tag for this page into the MMClient
        MissionsLocker.AcquireWriterLock(-1)
        Dim Mission As ClientMission
        For Each tagname As String In TagsName
            For Each Mission In mMissions
                If Not (Mission.Tag Is Nothing) Then
                    If CType(Mission.Tag, SystemStructure.Tag).Name = tagname Then
                        Mission.ToGarbage = True
                    End If
                End If
            Next
        Next
        MissionsLocker.ReleaseWriterLock()
    End Sub
#End Region

#Region "Server"
    ''' <summary>
    ''' True only when a TCP client exists and reports itself connected. The send methods check
    ''' this, so while it is False, events and messages are dropped without error.
    ''' </summary>
    Public Shared ReadOnly Property Connected() As Boolean
        Get
            Return (Not (mTCPClient Is Nothing)) AndAlso (mTCPClient.Connected)
        End Get
    End Property
    ''' <summary>
    ''' The host name is used as the Node field of the events built here.
    ''' </summary>
    Public Shared Function Name() As String
        Return System.Net.Dns.GetHostName()
    End Function
    ''' <summary>
    ''' Steps run in this order: the client is built from the configured port and IP, given the
    ''' message list and its lock, started, given its four callbacks, and only then connected. If
    ''' the server name cannot be resolved, the client is closed and the exception is thrown again.
    ''' </summary>
    Public Shared Sub ConnectToServer()
        Try
            mTCPClient = New TCPIPClient(ClientConfiguration.IOServerListenPort, ClientConfiguration.IOServerIP)
            mTCPClient.SetMessagesLocker(mMessages, MessagesLocker)
            mTCPClient.Start()
            'Redirect tcpip event
            mTCPClient.MessageReceived = New TCPIPBase.TCPMessageReceivedDelegate(AddressOf onMessageReceived)
            mTCPClient.ServerConnected = New TCPIPClient.ConnectionDelegate(AddressOf OnServerConnected)
            mTCPClient.EventReceived = New TCPIPBase.EventDelegate(AddressOf onEventReceived)
            mTCPClient.ServerDisconnected = New TCPIPClient.DisconnectionDelegate(AddressOf OnServerDisconnected)
            mTCPClient.ConnectToServer()
        Catch ex As NotResolveServerException
            mTCPClient.Close()
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Raises the disconnect event only locally. Unlike OnServerDisconnected, it does not raise
    ''' ServerDisconnected.
    ''' </summary>
    Public Shared Sub DisconnectToServer()
        mTCPClient.DisconnectToServer()
        RaiseEvent EventHappens(CreateDisconnectToServerEvent())
    End Sub
    ''' <summary>
    ''' Callback for a lost server. It disconnects this side too, raises ServerDisconnected and logs
    ''' a local info event.
    ''' </summary>
    Private Shared Sub OnServerDisconnected()
        mTCPClient.DisconnectToServer()
        RaiseEvent ServerDisconnected()
        RaiseEvent EventHappens(CreateDisconnectToServerEvent())
    End Sub
    ''' <summary>
    ''' A server of Nothing still raises ServerConnected, but it produces no info event, because
    ''' that event reads the server's DNS name.
    ''' </summary>
    Private Shared Sub OnServerConnected(ByVal server As Network.Server)
        If server IsNot Nothing Then
            RaiseEvent ServerConnected(server)
            RaiseEvent EventHappens(CreateConnectToServerEvent(server))
        Else
            RaiseEvent ServerConnected(server)
        End If
    End Sub
    ''' <summary>
    ''' COMINITIALIZED and COMINITIALIZEDFAILED are passed with their Argument to CanOpenSystem or
    ''' CannotOpenSystem and are not raised as EventHappens. Every other notification, COMBREAK
    ''' included, goes to local listeners.
    ''' </summary>
    Public Shared Sub onEventReceived(ByVal [Event] As [Event])
        Dim ConnectionID As Integer = [Event].ConnectionID
        Select Case [Event].Notify
            Case [Event].NotifyType.COMINITIALIZED
                If CanOpenSystem IsNot Nothing Then
                    CanOpenSystem([Event].Argument)
                End If
            Case [Event].NotifyType.COMINITIALIZEDFAILED
                If CannotOpenSystem IsNot Nothing Then
                    CannotOpenSystem([Event].Argument)
                End If
            Case [Event].NotifyType.COMBREAK
                RaiseEvent EventHappens([Event])
            Case Else
                RaiseEvent EventHappens([Event])
        End Select

    End Sub
    'Sends the event that releases the links between this system and the IOServer
    Public Shared Sub BreakCommunication()
        ' Built from PreOpenSystem, so a system must first have been read by LoadSystemAndWait.
        ' The Argument lists only channels, for example "<CH:A><CH:B>", and the event goes to the
        ' server only.
        Dim channel As String
        Dim listsystem As Specialized.StringCollection
        Dim [event] As New [Event]([Event].EventGroup.NONE)

        [event].Notify = [Event].NotifyType.COMBREAK
        [event].SystemName = PreOpenSystem.Name
        [event].Broadcast = False
        [event].Date = Now
        [event].Node = Name()
        'Add the system names
        listsystem = PreOpenSystem.GetChannelList
        [event].Argument = ""
        For Each channel In listsystem
            [event].Argument = [event].Argument & "<CH:" & channel & ">"
        Next
        'Add the system names
        'Send the cancel event for liberate the connection
        SendEventToServer([event])
    End Sub
    ''' <summary>
    ''' MessageSent is raised only after the message has been handed to the TCP client. While
    ''' disconnected, nothing is sent and no event is raised.
    ''' </summary>
    Public Shared Sub SendMessage(ByVal Message As TCPMessage)
        If Connected Then
            Message.Connection = mTCPClient.ServerConnection
            mTCPClient.SendMessage(Message)
            RaiseEvent MessageSent(Message)
        End If
    End Sub

#End Region

#Region "Systems"

    Public Shared Sub CloseSystem()
        ' Clearing OpenSystem first makes the setter emit the close event and ChangeSystem before
        ' any OPC teardown. With no system open, the method returns at once.
        If OpenSystem IsNot Nothing Then
            OpenSystem = Nothing
        Else
            Exit Sub
        End If
        If Type = TypeOfClientEngine.HMI Then
            'Close the connection with
            mMissionThread.Clear()
            Dim i As Integer
            Dim OPCServer As OPCServer
            Dim OPCServerName As String
            Dim [event] As [Event]
            ' Disconnects and disposes each OPC server in key order and reports each one. A
            ' failure is logged as cannot-disconnect and the loop goes on to the next server.
            For i = 0 To ClientEngine.OPCServers.Count - 1
                OPCServer = ClientEngine.OPCServers(ClientEngine.OPCServersKey(i))
                OPCServerName = OPCServer.ServerName
                Try
                    OPCServer.OPCGroups.RemoveAll()
                    OPCServer.Disconnect()
                    OPCServer.Dispose()
                    [event] = CreateOPCDisconnectEvent(OPCServerName, ClientEngine.Name)
                    RaiseEvent EventHappens([event])
                    SendEventToServer([event])
                Catch
                    [event] = CreateOPCCannotDisconnectEvent(OPCServerName, ClientEngine.Name)
                    RaiseEvent EventHappens([event])
                    SendEventToServer([event])
                End Try
            Next
            ' All three OPC collections are emptied together, so no keys or client handles outlive
            ' the system.
            ClientEngine.OPCServers.Clear()
            ClientEngine.OPCServersKey.Clear()
            ClientEngine.OPCTagItems.Clear()
        End If
        System.GC.Collect()
    End Sub
    Public Shared Property OpenSystem() As SystemStructure.System
        Get
            Return mOpenSystem
        End Get
        Set(ByVal value As SystemStructure.System)
            ' The Static local keeps the previous system across setter calls. Assigning the same
            ' reference again exits before any event. For example, with A open, assigning B raises
            ' and broadcasts a close event for A, raises ChangeSystem(A, B) and, in HMI mode, runs
            ' B's EventLoadSystem script. Assigning Nothing then gives a close event for B,
            ' ChangeSystem(B, Nothing) and no script.
            Static LastOpenSystem As SystemStructure.System
            If value Is mOpenSystem Then
                Exit Property
            End If
            mOpenSystem = value
            If LastOpenSystem IsNot Nothing Then
                'Close System
                Dim [cevnt] As [Event]
                [cevnt] = CreateCloseSystemEvent(LastOpenSystem, ClientEngine.Name)
                RaiseEvent EventHappens([cevnt])
                SendEventToAll([cevnt])
            End If
            RaiseEvent ChangeSystem(LastOpenSystem, mOpenSystem)
            If mOpenSystem IsNot Nothing Then
                If ClientEngine.Type = TypeOfClientEngine.HMI Then
                    ClientEngine.SysCodeEngine.Execute(mOpenSystem.EventLoadSystem)
                End If
            End If
            ' Remembers the value now returned by the getter, for the next change.
            LastOpenSystem = OpenSystem
        End Set
    End Property
    ''' <summary>
    ''' The names are the folder names under the systems path. A missing folder gives an empty
    ''' collection, not an error.
    ''' </summary>
    Public Shared Function LoadSystemNames() As Specialized.StringCollection
        Dim dir As DirectoryInfo
        dir = New DirectoryInfo(ClientConfiguration.DataServerPath & FileResources.PathName(FileResources.PathNames.SystemsPath))
        Dim names As New Specialized.StringCollection
        If dir.Exists Then
            Dim mDir As DirectoryInfo
            For Each mDir In dir.GetDirectories("*.*")
                names.Add(mDir.Name)
            Next
        End If
        Return names
    End Function
    ''' <summary>
    ''' Finds unsaved changes by serializing the open system to a temporary "&lt;Name&gt;Copy" file
    ''' in the application folder. That file is read back, deleted and compared byte by byte with
    ''' the saved file, so any difference in the serialized output counts as modified.
    ''' </summary>
    Public Shared Function IsSystemModified() As Boolean
        'Compare the saved configuration file with the serialized open system
        Dim mystreamreader As FileStream = Nothing
        Dim mystreamwriter As FileStream = Nothing
        Try
            Dim XmlSystemSerializer As New XmlSystemSerializer

            ' Needs an open system. A missing saved file becomes SystemNotExistsException, which
            ' CloseSystem(owner) turns into a message.
            mystreamreader = New FileStream(SystemStructure.System.ConfigurationFileByName(OpenSystem.Name), FileMode.Open, FileAccess.Read, FileShare.Read)
            Dim bytesof1(mystreamreader.Length - 1) As Byte
            mystreamreader.Read(bytesof1, 0, mystreamreader.Length)

            'Save the file into a copy
            mystreamwriter = New FileStream(Application.StartupPath() & "\" & OpenSystem.Name & "Copy", FileMode.Create, FileAccess.Write, FileShare.Read)
            XmlSystemSerializer.Serialize(mystreamwriter, OpenSystem)
            mystreamwriter.Close()

            mystreamwriter = New FileStream(Application.StartupPath() & "\" & OpenSystem.Name & "Copy", FileMode.Open)
            Dim bytesof2(mystreamwriter.Length - 1) As Byte
            mystreamwriter.Read(bytesof2, 0, mystreamwriter.Length)
            mystreamwriter.Close()
            'Delete the file
            Dim info As New FileInfo(Application.StartupPath() & "\" & OpenSystem.Name & "Copy")
            info.Delete()

            ' Lengths are compared first. For example, 1200 bytes against 1201 gives True with no
            ' loop, while equal lengths return True at the first byte that differs.
            If (bytesof1.Length = bytesof2.Length) Then
                Dim i As Integer
                For i = 0 To bytesof1.Length - 1
                    If bytesof1(i) <> bytesof2(i) Then Return True
                Next
                Return False
            Else
                Return True
            End If
        Catch ex As FileNotFoundException
            Throw New SystemNotExistsException
        Catch ex As UnauthorizedAccessException
            Throw ex
        Finally
            If mystreamreader IsNot Nothing Then
                mystreamreader.Close()
            End If
            If mystreamwriter IsNot Nothing Then
                mystreamwriter.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Reads the system into PreOpenSystem only; OpenSystem is left as it is and ChangeSystem is
    ''' not raised. A missing folder or file becomes SystemNotExistsException, an access error is
    ''' thrown again, and any other failure becomes SystemCorruptsException.
    ''' </summary>
    Public Shared Sub LoadSystemAndWait(ByVal name As String, Optional ByVal newNumber As String = "NOCHANGE")

        'The objects
        Dim urlname As String = SystemStructure.System.ConfigurationURLByName(name)
        Dim System As SystemStructure.System = Nothing
        'Verify if the url of system exists
        Dim dir As New DirectoryInfo(urlname)
        If Not (dir.Exists) Then
            Throw New SystemNotExistsException()
        End If
        Dim mystream As FileStream = Nothing
        Try
            mystream = New FileStream(SystemStructure.System.ConfigurationFileByName(name), FileMode.Open, FileAccess.Read, FileShare.Read)
            'Deserialize the system into the syc file
            Dim XmlSystemDeserializer As New XmlSystemSerializer

            PreOpenSystem = XmlSystemDeserializer.Deserialize(mystream, True)
            ' "NOCHANGE" keeps the number stored in the file; any other value replaces
            ' TelephoneNumber before it goes into the event.
            If newNumber <> "NOCHANGE" Then PreOpenSystem.TelephoneNumber = newNumber
            'Notify the event
            If Type = TypeOfClientEngine.HMI Then
                ' In HMI mode, the begin-open event carries the number and channels to the server,
                ' and it is dropped silently while disconnected. The COMINITIALIZED notifications
                ' handled in onEventReceived are what reach CanOpenSystem and CannotOpenSystem.
                Dim [event] As [Event] = CreateBeginOpenSystemEvent(PreOpenSystem, ClientEngine.Name)
                SendEventToServer([event])
            End If
        Catch ex As FileNotFoundException
            Throw New SystemNotExistsException()
        Catch ex As UnauthorizedAccessException
            Throw ex
        Catch ex As Exception
            Throw New SystemCorruptsException()
        Finally
            If mystream IsNot Nothing Then
                mystream.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Design-mode load. A missing folder or file becomes SystemNotExistsException and an access
    ''' error is thrown again. Any other exception in the Try becomes SystemCorruptsException,
    ''' including one from the OpenSystem setter, its handlers or FillBlackList.
    ''' </summary>
    Public Shared Sub LoadSystem(ByVal name As String)
        'The objects
        Dim urlname As String = SystemStructure.System.ConfigurationURLByName(name)
        Dim XmlSystemSerializer As XmlSystemSerializer
        Dim system As SystemStructure.System
        'Verify if the url of system exists
        Dim dir As New DirectoryInfo(urlname)
        If Not (dir.Exists) Then
            Throw New SystemNotExistsException()
        End If
        'Load the file
        Dim FileStream As FileStream = Nothing
        Try
            FileStream = New FileStream(SystemStructure.System.ConfigurationFileByName(name), FileMode.Open, FileAccess.Read, FileShare.Read)

            'Deserialize the system into the syc file
            XmlSystemSerializer = New XmlSystemSerializer
            system = XmlSystemSerializer.Deserialize(FileStream, True)

            ' Forces the system's Name to the requested folder name, so a system moved by
            ' MoveSystem opens under its new name.
            If system.Name <> name Then
                system.Name = name
            End If
            ' Goes through the setter, which closes the previous system's event trail and raises
            ' ChangeSystem before FillBlackList runs.
            OpenSystem = system
            OpenSystem.FillBlackList()
            system = Nothing
        Catch ex As FileNotFoundException
            Throw New SystemNotExistsException()
        Catch ex As UnauthorizedAccessException
            Throw ex
        Catch ex As Exception
            Throw New SystemCorruptsException()
        Finally
            If FileStream IsNot Nothing Then
                FileStream.Close()
            End If
            FileStream = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Reads only the system header for display and leaves OpenSystem untouched. A name stored in
    ''' the file is replaced by the requested name.
    ''' </summary>
    Public Shared Function GetSystem(ByVal name As String) As SystemStructure.System
        'The objects
        Dim urlname As String = SystemStructure.System.ConfigurationURLByName(name)
        Dim XmlSystemSerializer As XmlSystemSerializer
        Dim system As SystemStructure.System
        'Verify if the url of system exists
        Dim dir As New DirectoryInfo(urlname)
        If Not (dir.Exists) Then
            Throw New SystemNotExistsException()
        End If
        'Load the file
        Dim FileStream As FileStream = Nothing
        Try
            FileStream = New FileStream(SystemStructure.System.ConfigurationFileByName(name), FileMode.Open, FileAccess.Read, FileShare.Read)

            'Deserialize the system into the syc file
            XmlSystemSerializer = New XmlSystemSerializer
            Dim mytext As String
            Dim myStreamReader As New StreamReader(FileStream)
            Dim content As String = ""
            ' Only the part of the file before the "<Pages>" (or, with no page, "<Pages />") line is read, and the root is closed
            ' by hand. DeserializeRoot therefore gets the system header without pages. Lines are
            ' trimmed and joined with no separator.
            mytext = myStreamReader.ReadLine.Trim
            ' For example, the lines "<System>", "  <Name>X</Name>" and "<Pages>" give
            ' "<System><Name>X</Name></System>". If the file ends first, ReadLine returns Nothing,
            ' Trim throws, and the result is SystemCorruptsException.
            While mytext <> "<Pages>" AndAlso mytext <> "<Pages />"
                content = content & mytext
                mytext = myStreamReader.ReadLine.Trim
            End While
            content = content & "</System>"
            system = XmlSystemSerializer.DeserializeRoot(content, False)
            myStreamReader.Close()
            FileStream.Close()
            If system.Name <> name Then
                system.Name = name
            End If
        Catch ex As FileNotFoundException
            Throw New SystemNotExistsException()
        Catch ex As UnauthorizedAccessException
            Throw ex
        Catch ex As Exception
            Throw New SystemCorruptsException()
        Finally
            If FileStream IsNot Nothing Then
                FileStream.Close()
            End If
            FileStream = Nothing
        End Try
        Return system
    End Function

    ''' <summary>
    ''' Saves the open system; nothing is written when none is open.
    ''' </summary>
    Public Shared Sub SaveSystem()
        SaveSystem(OpenSystem)
    End Sub
    ''' <summary>
    ''' Creates the system and pages folders when they are missing. Only access errors are caught,
    ''' and they are thrown again; other errors propagate as they are.
    ''' </summary>
    Public Shared Sub SaveSystem(ByRef systemtosave As SystemStructure.System)
        Dim XmlSystemSerializer As XmlSystemSerializer
        If systemtosave Is Nothing Then Exit Sub
        'Verify if the url of system exists
        Dim dirsystem As New DirectoryInfo(systemtosave.ConfigurationURL)
        Dim dirpageurl As New DirectoryInfo(SystemStructure.System.PagesPath)
        If Not (dirsystem.Exists) Then dirsystem.Create()
        If Not (dirpageurl.Exists) Then dirpageurl.Create()
        Dim mystream As FileStream = Nothing
        Try
            'Save the system into the syc file
            Dim file As FileInfo
            ' Serializes to ConfigurationFile plus "$" first and copies that over the real file
            ' only when this succeeds. If serialization throws, the saved configuration is left
            ' untouched.
            mystream = New FileStream(systemtosave.ConfigurationFile & "$", FileMode.Create)
            XmlSystemSerializer = New XmlSystemSerializer
            XmlSystemSerializer.Serialize(mystream, systemtosave)
            file = New FileInfo(systemtosave.ConfigurationFile & "$")
            'Rename the file
            file.CopyTo(systemtosave.ConfigurationFile, True)
            mystream.Close()
            file.Delete()

        Catch ex As UnauthorizedAccessException
            Throw ex
        Finally
            If mystream IsNot Nothing Then
                mystream.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Renames the system folder, and any failure gives False. LoadSystem and GetSystem reset the
    ''' Name to the requested folder name, so a moved system reads back under the new name.
    ''' </summary>
    Public Shared Function MoveSystem(ByVal oldname As String, ByVal newname As String) As Boolean
        Dim dirold As New DirectoryInfo(SystemStructure.System.ConfigurationURLByName(oldname))
        Dim dirnew As New DirectoryInfo(SystemStructure.System.ConfigurationURLByName(newname))
        Try
            dirold.MoveTo(dirnew.FullName)
            Return True
        Catch
            Return False
        End Try
    End Function
    Public Shared Function SaveSystemAs(ByVal newname As String) As Boolean

        'Se il system non esiste copio i file.
        If Not (ClientEngine.SystemExists(newname)) Then
            'Modifico temporanamente il nome
            Dim oldname As String = mOpenSystem.Name
            ' Renames mOpenSystem directly, bypassing the setter, so no close or ChangeSystem
            ' events fire. SaveSystem then writes to the paths the system reports under the new
            ' name.
            mOpenSystem.Name = newname
            Try
                SaveSystem()
            Finally
                'Riassegno il vecchio nome
                mOpenSystem.Name = oldname
            End Try
            ' The old name is restored even if the save throws, so later plain saves go back to
            ' the old location. False means a configuration file with the new name already exists,
            ' and nothing was written.
            Return True
        Else
            Return False
        End If
    End Function
    Public Shared Sub DeleteSystem(ByVal name As String)
        Try
            Dim urlname As String = SystemStructure.System.ConfigurationURLByName(name)
            Dim dir As New DirectoryInfo(urlname)
            ' An open system with this name is closed through the setter first, emitting its close
            ' event, before its folder and all contents are deleted.
            If Not (OpenSystem Is Nothing) AndAlso OpenSystem.Name = name Then
                OpenSystem = Nothing
            End If
            If dir.Exists Then
                dir.Delete(True)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Checks the configuration file, while LoadSystem checks the folder. A folder without its file
    ''' therefore counts here as not existing.
    ''' </summary>
    Public Shared Function SystemExists(ByVal name As String) As Boolean
        Dim file As New FileInfo(SystemStructure.System.ConfigurationFileByName(name))
        Return file.Exists
    End Function

#End Region

#Region "Configuration"

    ''' <summary>
    ''' Opens the configuration file name as given, relative to the current directory. A missing
    ''' file is replaced by the default configuration, which is also saved. Other errors propagate
    ''' and leave ClientConfiguration as it was.
    ''' </summary>
    Public Shared Sub LoadClientConfiguration()
        Dim mystream As FileStream = Nothing
        Try
            mystream = New FileStream(FileResources.FileName(FileResources.FileNames.ClientConfigurationFile), FileMode.Open, FileAccess.Read, FileShare.Read)
            Dim XmlClientConfiguration As New XmlClientConfigurationSerializer
            ClientConfiguration = XmlClientConfiguration.Deserialize(mystream)
        Catch ex As FileNotFoundException
            CreateDefaultClientConfigurationFile()
        Finally
            If mystream IsNot Nothing Then
                mystream.Close()
            End If
        End Try
    End Sub
    Public Shared Sub SaveClientConfiguration()
        Dim mystream As New FileStream(FileResources.FileName(FileResources.FileNames.ClientConfigurationFile), FileMode.Create, FileAccess.Write, FileShare.Read)
        Try
            Dim XmlUserSerializer As New XmlClientConfigurationSerializer
            XmlUserSerializer.Serialize(mystream, ClientConfiguration)
        Finally
            mystream.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Default values are data server and I/O server paths from resources, port 13, host
    ''' "localhost" and an empty net password. They are written at once, so the next start finds a
    ''' file.
    ''' </summary>
    Private Shared Sub CreateDefaultClientConfigurationFile()
        ClientConfiguration = New ClientConfiguration
        ClientConfiguration.DataServerPath = FileResources.PathName(FileResources.PathNames.DataServerDefaultPath)
        ClientConfiguration.IOServerListenPort = 13
        ClientConfiguration.IOServerIP = "localhost"
        ClientConfiguration.IOServerPath = FileResources.PathName(FileResources.PathNames.IOServerDefaultPath)
        ClientConfiguration.NetPassword = ""
        SaveClientConfiguration()
    End Sub

#End Region

#Region "UIPage"

    ''' <summary>
    ''' Binds each page's icons to the open system's tag table; a system has to be open.
    ''' </summary>
    Public Shared Sub LinkTagToIcons()
        Dim page As SystemStructure.Page
        For Each page In OpenSystem.Pages
            page.LinkTagsToIcons(OpenSystem.Tags)
        Next
    End Sub
    ''' <summary>
    ''' Removes the page by name; no dialog result is set.
    ''' </summary>
    Public Shared Function DeletePage(ByVal pagename As String) As Windows.Forms.DialogResult
        OpenSystem.Pages.Remove(pagename)
    End Function
#End Region

#Region "Icon"

    ''' <summary>
    ''' Merges a dropped icon's tags into the open system. A new name is added as it is, and the
    ''' same name with the same type reuses the existing tag and discards the dropped one. The same
    ''' name with a different type renames the dropped tag to the first free suffix and adds it.
    ''' </summary>
    Public Shared Sub AddIconDropped(ByRef IconDragDrop As SystemStructure.IconDragAndDrop, ByVal UIPage As UserInterfaces.UIPage, ByVal x As Integer, ByVal y As Integer)
        Dim tag As SystemStructure.Tag
        Dim tagselected As SystemStructure.Tag
        Dim tags As SystemStructure.Tags = IconDragDrop.Tags
        Dim icon As SystemStructure.Icon = IconDragDrop.Icon
        Dim tagname As String
        Dim renamed As New Hashtable
        For Each tagname In icon.SourceTags
            tag = tags(tagname)
            If tag IsNot Nothing Then
                'Aggiungo il tag se non esiste.
                If Not OpenSystem.Tags.Contains(tag.Name) Then
                    OpenSystem.Tags.Add(tag)
                Else
                    tagselected = OpenSystem.Tags(tag.Name)
                    If TypeName(tag) <> TypeName(tagselected) Then
                        'Rinomino il tag
                        Dim tagname2 As String = tag.Name
                        ' For example, if "Level" exists as a NumericTag and a DigitalTag "Level"
                        ' is dropped, the loop tries "Level_1" and then "Level_2" if that is
                        ' taken. The chosen name is recorded as renamed("Level").
                        Dim i As Integer = 1
                        While OpenSystem.Tags.Contains(tagname)
                            tagname = tagname2 & "_" & i.ToString.Trim
                            tag.Name = tagname
                            i = i + 1
                        End While
                        'Aggiungo al tag ad alla pagina
                        OpenSystem.Tags.Add(tag)
                        renamed(tagname2) = tag.Name
                    End If
                End If
            End If
        Next
        ' The second pass rewrites the icon's source tag names through renamed, so the icon points
        ' at the renamed tags. It is then placed at the drop point and bound to the open system's
        ' tags.
        For i As Integer = 0 To icon.SourceTags.Count - 1
            If renamed.Contains(icon.SourceTags(i)) Then icon.SourceTags(i) = renamed(icon.SourceTags(i))
        Next
        icon.Location.X = x
        icon.Location.Y = y
        icon.Tags = OpenSystem.Tags
    End Sub
    ''' <summary>
    ''' Results come back through ByRef. Icon becomes a clone, and Tags becomes a new collection
    ''' holding clones of the template tags the icon names. Names missing from the template are
    ''' skipped, and a failing Add is ignored.
    ''' </summary>
    Public Shared Sub CreateCopyIcon(ByRef Template As TemplateS.Template, ByVal IconToCopy As SystemStructure.Icon, ByRef Icon As SystemStructure.Icon, ByRef Tags As SystemStructure.Tags)
        Tags = New Tags
        Icon = IconToCopy.Clone
        Dim tagname As String
        Dim tag As Tag
        Dim sourcetag As Tag
        For Each tagname In Icon.SourceTags
            sourcetag = Template.Tags(tagname)
            If sourcetag IsNot Nothing Then
                tag = sourcetag.Clone
                'Aggiungo il tag se non esiste.
                Try
                    Tags.Add(tag)
                Catch ex As Exception

                End Try
            End If
        Next
    End Sub
#End Region

#Region "Tags"

    ''' <summary>
    ''' Tags with no source get no mission and no OPC value, so their linked UI is refreshed
    ''' directly after each mission pass.
    ''' </summary>
    Public Shared Sub UpdateAllUnsourceTags()
        If OpenSystem Is Nothing Then
            Exit Sub
        End If
        For Each tag As Tag In OpenSystem.Tags
            If Not (tag.HasSource) Then
                tag.UpdateLinkedUI()
            End If
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Tick handler wired through WithEvents; it fires every 250 ms once Initialize has run in HMI
    ''' mode.
    ''' </summary>
    Private Shared Sub mPollingTagTimer_Elapsed(ByVal sender As Object, ByVal e As System.EventArgs) Handles mPollingTagTimer.Tick
        UpdateAllTags()
    End Sub
    ''' <summary>
    ''' The timer is stopped for the whole pass and restarted at the end, so ticks do not stack when
    ''' a pass takes longer than the interval. The mission writer lock is held across the loop.
    ''' </summary>
    Private Shared Sub UpdateAllTags()
        mPollingTagTimer.Stop()
        MissionsLocker.AcquireWriterLock(-1)
        For Each m As ClientMission In mMissions
            'L'aggiornamento avviene solo se il tag esiste, se l'aggiornamento da tag  abilitato, se la richiesta precedente  stata completata.
            If m.Tag IsNot Nothing And m.UpdateData And m.Responsed Then
                ' UpdateData is cleared before GetMission, so each mission refreshes its tag once.
                ' It does not refresh again until UpdateData becomes true once more.
                m.UpdateData = False
                CType(m.Tag, SystemStructure.Tag).GetMission(m)
            End If
        Next
        MissionsLocker.ReleaseWriterLock()
        UpdateAllUnsourceTags()
        mPollingTagTimer.Start()
    End Sub
End Class
End Namespace
