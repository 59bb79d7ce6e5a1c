' Manages user logins held in memory and checked by security level, plus licence limits kept in
' the local machine registry. Security looks up accounts in its Logins collection and checks
' password and level through each Login. On success it makes that account the CurrentLogin, raises
' UserLogin and UserLogout, and, if the account asks for it, starts a WinForms timer whose tick
' either swaps in the default login or logs out. ResetTime must be called on user activity to
' postpone that tick. License turns a key string into client and tag limits, and reads and writes
' those limits, the registration name and the date under HKLM\SOFTWARE.
#Region "Imports..."
Imports System.Security
Imports CalvoRix.Exceptions
Imports CalvoRix.Library
Imports Microsoft.Win32
Imports System.Windows.Forms
Imports System.ComponentModel
Imports CalvoRix.Client.Access
#End Region

Namespace Client.Access
    Public Class Security
        ''' <summary>
        ''' Smaller numbers carry more authority: Developer (-1) outranks Level0, which outranks
        ''' Level2. The Max and Min aliases share the values 0 and 2.
        ''' </summary>
        Enum LevelOfSecurity As Integer
            Developer = -1
            MaxAuthorizzation = 0
            Level0 = 0
            Level1 = 1
            Level2 = 2
            MinAuthorizzation = 2
        End Enum
        ''' <summary>
        ''' Created only for logins with a positive AutoLogOut, and Nothing while no such login is
        ''' active, which ResetTime and Logout both check.
        ''' </summary>
        Private mTimer As Timer
        Dim mLogins As New Logins
        Public CurrentLogin As Login
        ''' <summary>
        ''' Threshold an account must meet in Login; TimeElapsed overwrites it with the default
        ''' login's level.
        ''' </summary>
        Public MinSecurityLevel As LevelOfSecurity = LevelOfSecurity.Level2
        ''' <summary>
        ''' Compared by Authorized with the registry ID value.
        ''' </summary>
        Public ID As Integer = 0
        Public Event UserLogin(ByVal username As String)
        Public Event UserLogout(ByVal username As String)
        Public ReadOnly Property Logins() As Logins
            Get
                Return mLogins
            End Get
        End Property
        Public Function Authorized() As Boolean
            Dim Key1 As RegistryKey
            Dim Key2 As RegistryKey
            ' SOFTWARE is opened for writing, though the subkey below is only read; a missing
            ' subkey makes the method return False.
            Key1 = Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
            Key2 = Key1.OpenSubKey("board32", False)
            If Not Key2 Is Nothing Then  'Verifico che la key esista
                ' A missing ID value reads as 0, so with ID left at 0 an existing key without that
                ' value counts as authorized.
                If CInt(Key2.GetValue("ID", 0)) = ID Then Return True Else Return False
            End If
            Return False
        End Function
        ''' <summary>
        ''' Restarting the timer starts its interval over, so calling this on user activity
        ''' postpones the auto-logout; without an active timer it does nothing.
        ''' </summary>
        Public Sub ResetTime()
            If mTimer Is Nothing Then Exit Sub
            mTimer.Stop()
            mTimer.Start()
        End Sub
        Public Sub Logout()
            If CurrentLogin Is Nothing Then Exit Sub
            ' The event is raised before the login is cleared, so handlers can still read
            ' CurrentLogin.
            RaiseEvent UserLogout(CurrentLogin.UserName)
            CurrentLogin.Logout()

            CurrentLogin = Nothing
            ' Disposing drops the pending tick so a later login can install a fresh timer with its
            ' own interval.
            If Not mTimer Is Nothing Then mTimer.Dispose()
            mTimer = Nothing
        End Sub
        ''' <summary>
        ''' Tick handler for auto-logout: if a default login exists it replaces the current user,
        ''' otherwise the session simply ends.
        ''' </summary>
        Private Sub TimeElapsed(ByVal sender As Object, ByVal e As EventArgs)
            Dim l As Login = DefaultLogin
            'Se ci sono login di default, carica quello
            If l Is Nothing Then
                Logout()
                Exit Sub
            End If
            ' Setting the threshold to the default's own level lets IsValidLevel pass, since a
            ' level always satisfies itself: a Level2 default sets MinSecurityLevel to 2, and 2 >=
            ' 2.
            MinSecurityLevel = l.Level
            ' Login calls Logout first, which disposes the very timer that raised this tick before
            ' a new one is built.
            Login(l.UserName, l.Password)
        End Sub
        ''' <summary>
        ''' The username lookup and the password comparison both ignore case. A wrong name or a
        ''' wrong password gives the same UnknowUserException, and developer accounts must use
        ''' DeveloperLogin.
        ''' </summary>
        Public Sub Login(ByVal username As String, ByVal password As String)
            If mLogins.Contains(username) = True Then
                Dim l As Login = mLogins(username)
                ' A developer account is reported here just like a name that does not exist.
                If l.Developer = True Then Throw New UnknowUserException
                If l.Password.ToUpper = password.ToUpper Then
                    ' Passes when MinSecurityLevel is numerically at least the account level. With
                    ' a threshold of Level1 (1), a Level0 user passes (1 >= 0), but a Level2 user
                    ' fails (1 >= 2) and gets UnauthorizedAccessException.
                    If l.IsValidLevel(MinSecurityLevel) = True Then
                        ' The previous session is closed first, firing UserLogout and disposing
                        ' its timer, before the new account becomes current.
                        Logout()
                        CurrentLogin = l
                        l.Login()
                        If l.AutoLogOut.TotalMilliseconds > 0 Then
                            mTimer = New Timer
                            AddHandler mTimer.Tick, AddressOf TimeElapsed
                            ' CInt throws if the span exceeds Integer milliseconds; 30 minutes
                            ' gives 1,800,000.
                            mTimer.Interval = CInt(l.AutoLogOut.TotalMilliseconds)
                            mTimer.Start()
                        End If
                        ResetTime()
                        RaiseEvent UserLogin(CurrentLogin.UserName)
                    Else
                        Throw New UnauthorizedAccessException
                    End If
                Else
                    Throw New UnknowUserException
                End If
            Else
                Throw New UnknowUserException
            End If
        End Sub
        ''' <summary>
        ''' Same flow as Login, but only for accounts flagged Developer, with a case-sensitive
        ''' password compare and no security level check.
        ''' </summary>
        Public Sub DeveloperLogin(ByVal username As String, ByVal password As String)
            If mLogins.Contains(username) = True Then
                Dim l As Login = mLogins(username)
                If l.Developer = True Then
                    If l.Password = password Then
                        Logout()
                        CurrentLogin = l
                        l.Login()
                        If l.AutoLogOut.TotalMilliseconds > 0 Then
                            mTimer = New Timer
                            AddHandler mTimer.Tick, AddressOf TimeElapsed
                            mTimer.Interval = CInt(l.AutoLogOut.TotalMilliseconds)
                            mTimer.Start()
                        End If
                        ResetTime()
                        RaiseEvent UserLogin(CurrentLogin.UserName)
                    Else
                        Throw New UnknowUserException
                    End If
                Else
                    Throw New UnknowUserException
                End If
            Else
                Throw New UnknowUserException
            End If
        End Sub
        ''' <summary>
        ''' Counts the accounts in Logins whose Developer flag is set; an empty collection gives 0.
        ''' </summary>
        Public Function CountDeveloperLogins() As Integer
            Dim i As Integer = 0
            Dim l As Login
            For Each l In Logins
                If l.Developer = True Then i += 1
            Next
            Return i
        End Function
        ''' <summary>
        ''' Clears the flag on every account, then sets it on the one whose name matches exactly,
        ''' case included. An unmatched name leaves no default at all.
        ''' </summary>
        Public Sub SetDefaultLogin(ByVal username As String)
            Dim l As Login, lo As Login = Nothing
            For Each l In Logins
                If l.IsDefault = True Then l.IsDefault = False
                If l.UserName = username Then lo = l
            Next
            If Not lo Is Nothing Then lo.IsDefault = True
        End Sub
        ''' <summary>
        ''' Returns the first flagged account, or Nothing; TimeElapsed uses Nothing to choose a
        ''' plain logout.
        ''' </summary>
        Public ReadOnly Property DefaultLogin() As Login
            Get
                Dim l As Login
                For Each l In Logins
                    If l.IsDefault = True Then Return l
                Next
                Return Nothing
            End Get
        End Property
    End Class

#Region "PLC Access"
    ''' <summary>
    ''' Holds accounts keyed by username, compared without case, so Add rejects 'Admin' if 'ADMIN'
    ''' is already present.
    ''' </summary>
    Public Class Logins
        Inherits CollectionBase
        ''' <summary>
        ''' A linear scan that yields Nothing rather than throwing when no name matches.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal username As String) As Login
            Get
                Dim ll As Login
                For Each ll In Me.InnerList
                    If ll.UserName.ToUpper = username.ToUpper Then Return ll
                Next
                Return Nothing
            End Get
        End Property
        Public Sub Remove(ByVal username As String)
            ' An unknown name yields Nothing, which the underlying list does not find, so nothing
            ' is removed.
            InnerList.Remove(Me(username))
        End Sub
        Public Sub Add(ByRef value As Login)
            If Contains(value.UserName) = False Then InnerList.Add(value) Else Throw New LoginAlreadyExistsException
        End Sub
        Public Function Contains(ByRef Name As String) As Boolean
            Dim b As Login
            For Each b In Me.InnerList
                If b.UserName.ToUpper = Name.ToUpper Then Return True
            Next
            Return False
        End Function
    End Class
    Public Class Login
        Public UserName As String
        Private mDeveloper As Boolean = False
        Public Password As String
        ''' <summary>
        ''' Defaults to the least privileged level; setting Developer to True overrides it with -1.
        ''' </summary>
        Public Level As Security.LevelOfSecurity = Security.LevelOfSecurity.Level2
        ''' <summary>
        ''' A zero span, the default, means Security installs no auto-logout timer.
        ''' </summary>
        Public AutoLogOut As TimeSpan
        Public LastLoginDate, LastLogoutDate As Date
        Private mIsDefault As Boolean
        Public Property Developer() As Boolean
            Set(ByVal value As Boolean)
                mDeveloper = value
                ' Clearing the flag later does not restore the earlier level, so the account keeps
                ' Developer authority.
                If value = True Then Level = Security.LevelOfSecurity.Developer
            End Set
            Get
                Return mDeveloper
            End Get
        End Property
        Public Property IsDefault() As Boolean
            Get
                Return mIsDefault
            End Get
            Set(ByVal value As Boolean)
                mIsDefault = value
            End Set
        End Property
        ''' <summary>
        ''' Only stamps the time; Security decides which account is current.
        ''' </summary>
        Public Sub Login()
            LastLoginDate = Date.Now
        End Sub
        Public Sub Logout()
            LastLogoutDate = Date.Now
        End Sub
        ''' <summary>
        ''' True when the given threshold is numerically greater than or equal to this account's
        ''' level, meaning the account is at least as privileged as required.
        ''' </summary>
        Public Function IsValidLevel(ByVal Level As Security.LevelOfSecurity) As Boolean
            If Level >= Me.Level Then Return True
            Return False
        End Function
        ''' <summary>
        ''' True when this account's number exceeds the given level, meaning it is less privileged:
        ''' Level2 against Level1 gives 2 &gt; 1.
        ''' </summary>
        Public Function IsGreaterLevel(ByVal Level As Security.LevelOfSecurity) As Boolean
            If Me.Level > Level Then Return True
            Return False
        End Function
    End Class
#End Region
#Region "License Setup"
    Public Class License
        ''' <summary>
        ''' Matches the key, ignoring case, against a fixed list and stores that entry's limits in
        ''' the registry. Any other string changes nothing and returns False.
        ''' </summary>
        Shared Function SetLicense(ByVal s As String) As Boolean
            Select Case s.ToUpper
                Case "1567-1234-7886-23CD"
                    ' MaxClients must be written before MaxTags, because its setter creates the
                    ' registry key that the MaxTags setter only opens.
                    MaxClients = 1
                    MaxTags = 20
                    Return True
                Case "1932-FGAD-8743-235T"
                    MaxClients = 1
                    MaxTags = 1000
                    Return True
                Case "5432-FGA4-A743-935B"
                    MaxClients = 1
                    MaxTags = 1000
                    Return True
                Case "2F7A-CE34-FF86-63CD"
                    MaxClients = 2
                    MaxTags = 1000
                    Return True
                Case "3D34-992E-FWH6-FFCD"
                    MaxClients = 3
                    MaxTags = 1000
                    Return True
                Case "5934-FFED-ABF4-ZZ8I"
                    MaxClients = 5
                    MaxTags = 1000
                    Return True
                Case "QWER-TYUI-OPAS-DFG"
                    MaxClients = 15
                    MaxTags = 100000
                    Return True
            End Select
            Return False
        End Function

        Shared Property Registername() As String
            Set(ByVal value As String)
                Dim Key1, Key2 As RegistryKey
                Key1 = Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
                ' The subkey is opened, not created, so it must already exist for the write to
                ' succeed.
                Key2 = Key1.OpenSubKey("CalvoRix.NET", True)
                Key2.SetValue("Reg", value)
                Key2.Close()
                Key1.Close()
            End Set
            Get
                Dim Key1, Key2 As RegistryKey
                Key1 = Registry.LocalMachine.OpenSubKey("SOFTWARE", False)
                Key2 = Key1.OpenSubKey("CalvoRix.NET", False)
                ' A missing value reads as the literal fallback string rather than failing.
                Return CStr(Key2.GetValue("Reg", "Sconosciuto"))
            End Get
        End Property

        Shared Property RegisterDate() As Date
            Set(ByVal value As Date)
                Dim Key1, Key2 As RegistryKey
                Key1 = Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
                Key2 = Key1.OpenSubKey("CalvoRix.NET", True)
                ' Stored as long date text, so the time of day is lost, and the getter parses it
                ' back with the current culture.
                Key2.SetValue("Date", value.ToLongDateString)
                Key2.Close()
                Key1.Close()
            End Set
            Get
                Dim Key1, Key2 As RegistryKey
                Key1 = Registry.LocalMachine.OpenSubKey("SOFTWARE", False)
                Key2 = Key1.OpenSubKey("CalvoRix.NET", False)
                ' A missing value falls back to the current moment, which goes through CStr and
                ' Date.Parse just like a stored value.
                Return Date.Parse(CStr(Key2.GetValue("Date", Now)))
            End Get
        End Property

        Shared Property MaxClients() As Integer
            Set(ByVal value As Integer)
                Dim Key1, Key2 As RegistryKey
                Key1 = Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
                ' CreateSubKey opens the key or makes it, so this is the only licence setter that
                ' works before the key exists.
                Key2 = Key1.CreateSubKey("board32")
                Key2.SetValue("address32", value)
                Key2.Close()
                Key1.Close()
            End Set
            Get
                Dim Key1, Key2 As RegistryKey
                Key1 = Registry.LocalMachine.OpenSubKey("SOFTWARE", False)
                Key2 = Key1.OpenSubKey("board32", False)
                ' A missing value reads as 0 clients.
                Return CInt(Key2.GetValue("address32", 0))
            End Get
        End Property

        Shared Property MaxTags() As Integer
            Set(ByVal value As Integer)
                Dim Key1, Key2 As RegistryKey
                Key1 = Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
                Key2 = Key1.OpenSubKey("board32", True)
                Key2.SetValue("memory32", value)
                Key2.Close()
                Key1.Close()
            End Set
            Get
                Dim Key1, Key2 As RegistryKey
                Key1 = Registry.LocalMachine.OpenSubKey("SOFTWARE", False)
                Key2 = Key1.OpenSubKey("board32", False)
                ' A missing value reads as 10 tags.
                Return CInt(Key2.GetValue("memory32", 10))
            End Get
        End Property
    End Class
#End Region
End Namespace
