' Implements a runtime properties dialog for a plant icon. The shared GetForm factory picks a
' dialog subclass by the icon's type and links the icon, and linking sets the title, the
' description and the button layout. The dialog switches between view and modify modes, and
' subclasses supply the data-entry hooks and the values shown. Read and write results arrive as
' ClientMission callbacks, which are queued onto the form's thread through the ThreadSafe
' delegates. A good write broadcasts a modify event and returns to view mode. Closing unhooks the
' icon so that later results are dropped.
Imports System.ComponentModel
Imports CalvoRix.Common.Resources
Imports CalvoRix.Client.SystemStructure
Imports CalvoRix.Common.Network


Namespace Client.UserInterfaces
Public Class UIRunTimeIconProperties

   
#Region " Event-Delegate Declarations "
    'Event declarations ----------------------------------------
    Public Event ChartRequest(ByVal icon As Icon)

    'Delegates declarations-------------------------------------
    'ReadOK
    Protected Delegate Sub ThreadSafe(ByVal Mission As CalvoRix.Common.Network.ClientMission)
    ''' <summary>
    ''' The delegates are bound once per instance to overridable handlers, so BeginInvoke reaches a
    ''' subclass's override of the RunThreadSafe method.
    ''' </summary>
    Private ThreadSafeReadOK As ThreadSafe = AddressOf RunThreadSafeReadOk
    Private ThreadSafeReadTimeout As ThreadSafe = AddressOf RunThreadSafeReadTimeout
    ''' <summary>
    ''' Holds the linked icon. It is Nothing before IconLinked is set and again after Closing, and
    ''' the callback methods test it to drop results that arrive late.
    ''' </summary>
    Private mIconLinked As CalvoRix.Client.SystemStructure.Icon

    'WandleOK
    Protected ThreadSafeWriteOK As ThreadSafe = AddressOf RunThreadSafeWriteOk
    Protected ThreadSafeWriteTimeout As ThreadSafe = AddressOf RunThreadSafeWriteTimeout

#End Region

#Region "Declarations"

    Protected mTrend As Trend

    Protected Const WRITINGTIMEOUT As Integer = 3000
    Protected Enum TypeOfStatus
        View
        Modify
    End Enum
    'In che stato di lavoro è il dialog

    Protected mStatus As TypeOfStatus = TypeOfStatus.View

    'Serve a condizionare la visualizzazione della maschera, in particolare dei pulsanti
    Protected mDetailsMode As Boolean = False
    Protected mUIDetails As UIIconDetails

    Protected mMessage As String
    Protected mTitle As String
    Protected mMessageFont As New System.Drawing.Font("Arial", 10, System.Drawing.FontStyle.Regular)
    Protected mTitleFont As New System.Drawing.Font("Arial", 12, System.Drawing.FontStyle.Bold)
    Protected mfrmResourceLocker As New System.Threading.ReaderWriterLock
    Protected mInvalidData As Boolean = True

    ''' <summary>
    ''' IconLinked creates a new progress window each time it is set and Closing disposes it.
    ''' ShowMessage, CloseMessage and ShowMessageDialog therefore need an icon to have been linked
    ''' first.
    ''' </summary>
    Protected UIProgress As UIWritingProgress

#End Region

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The handler is attached after InitializeComponent because panButtons exists only from
        ' that point.
        AddHandler panButtons.Paint, AddressOf PaintMe

        'Add any initialization after the InitializeComponent() call

    End Sub
    Private Sub PaintMe(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim Rect As New System.Drawing.RectangleF(0, 0, panButtons.Width, panButtons.Height)
        ' The gradient runs at 45 degrees from light gray (245) to a darker gray (205) across the
        ' whole panel.
        Dim lgBrush As New System.Drawing.Drawing2D.LinearGradientBrush( _
                                     Rect, Color.FromArgb(245, 245, 245), _
                                     Color.FromArgb(205, 205, 205), _
                                     45, False)
        e.Graphics.FillRectangle(lgBrush, Rect)

        ' DrawRectangle covers width+1 by height+1 pixels, so the size is cut by one. On a 100x40
        ' panel the border runs from (0,0) to (99,39) and stays inside the visible area.
        Dim rc As New Rectangle(0, 0, panButtons.Width - 1, panButtons.Height - 1)
        e.Graphics.DrawRectangle(Pens.CornflowerBlue, rc)
        lgBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Called at the end of the IconLinked setter, and subclasses override it for type-specific
    ''' layout. Modify is shown only when the icon has a main tag that is writable.
    ''' </summary>
    Public Overridable Sub InitializeLayout()

        If Not IconLinked Is Nothing Then
            'relizzazioni particolari
            btnModify.Visible = Not IconLinked.GetMainTag Is Nothing AndAlso IconLinked.GetMainTag.WriteTag
            btnDetails.Visible = True

        End If

    End Sub
    'Factory
    Public Shared Function GetForm(ByVal Icon As Icon) As UIRunTimeIconProperties
        ' The type tests run in the written order and the first match returns. An unknown icon
        ' type or a Nothing icon gives Nothing, so callers must check the result.
        If Not Icon Is Nothing Then

            If TypeOf (Icon) Is CalvoRix.Client.SystemStructure.AnalogIcon Then
                Dim UI As New UIRunTimeAnalogIconProperties
                UI.IconLinked = Icon
                Return UI
            End If

            If TypeOf (Icon) Is CalvoRix.Client.SystemStructure.ModuloIcon Then
                Dim UI As New UIRunTimeModuloIconProperties
                UI.IconLinked = Icon
                Return UI
            End If

            If TypeOf (Icon) Is CalvoRix.Client.SystemStructure.DataLoggerIcon Then
                Dim UI As New UIRunTimeDataLoggerIconProperties
                UI.IconLinked = Icon
                ' Tags is assigned after IconLinked, so it is not yet set while the setter runs
                ' InitializeLayout.
                UI.Tags = ClientEngine.OpenSystem.Tags
                Return UI
            End If

            If TypeOf (Icon) Is CalvoRix.Client.SystemStructure.OnOffProgramIcon Then
                Dim UI As New UIRunTimeOnOffProgramIconProperties
                ' Mode is copied before IconLinked so that the setter's InitializeLayout can
                ' already use it. If the main tag is Nothing, reading Mode throws, and a tag of
                ' another class makes CType throw.
                UI.Mode = CType(Icon.GetMainTag, CalvoRix.Client.SystemStructure.OnOffProgramTag).Mode
                UI.IconLinked = Icon
                Return UI
            End If

            If TypeOf (Icon) Is CalvoRix.Client.SystemStructure.DigitalIcon Then
                Dim UI As New UIRunTimeDigitalIconProperties
                UI.IconLinked = Icon
                Return UI
            End If

            If TypeOf (Icon) Is CalvoRix.Client.SystemStructure.ClockIcon Then
                Dim UI As New UIRunTimeClockIconProperties
                UI.IconLinked = Icon
                Return UI
            End If

            If TypeOf (Icon) Is CalvoRix.Client.SystemStructure.CompensatorIcon Then
                Dim UI As New UIRunTimeCompensatorIconProperties
                UI.IconLinked = Icon
                Return UI
            End If

            If TypeOf (Icon) Is CalvoRix.Client.SystemStructure.PIDIcon Then
                Dim UI As New UIRunTimePIDIconProperties
                UI.IconLinked = Icon
                ' Here the type is set after IconLinked, so the setter's InitializeLayout runs
                ' before the type is set.
                UI.PIDType = CType(Icon.GetMainTag, CalvoRix.Client.SystemStructure.PIDTag).Type
                Return UI

            End If

            If TypeOf (Icon) Is CalvoRix.Client.SystemStructure.RegOnOffIcon Then
                Dim UI As New UIRunTimeRegOnOffIconProperties
                UI.IconLinked = Icon
                UI.RegOnOffType = CType(Icon.GetMainTag, CalvoRix.Client.SystemStructure.RegOnOffTag).Type
                Return UI
            End If


            Return Nothing


        Else
            Return Nothing
        End If


    End Function
    ''' <summary>
    ''' The setter installs this as the icon's update callback. The base version ignores the tag and
    ''' repaints the whole form.
    ''' </summary>
    Public Overridable Sub IconUpdated(ByVal Tag As Tag)
        Me.Refresh()
    End Sub

    Public Overridable Property IconLinked() As Icon
        Get
            Return mIconLinked
        End Get
        Set(ByVal NewIcon As Icon)
            ' The order of steps matters: new progress window, store the icon, hook the update
            ' callback, title, description, then layout. A Nothing icon throws when the callback
            ' is assigned. The callback is assigned rather than added, so the last dialog linked
            ' to an icon is the one that receives its updates.
            UIProgress = New UIWritingProgress
            mIconLinked = NewIcon

            mIconLinked.onUpdateIconData = AddressOf IconUpdated
            'Titolo della maschera
            If mIconLinked.Name <> "" Then
                Me.Text = mIconLinked.Name
            Else
                Me.Text = StringResources.StringName(StringResources.StringNames.DefaultIconTitle)
            End If
            'Riquadro descrizioni
            txtDescription.Text = mIconLinked.Description
            InitializeLayout()
        End Set


    End Property
    ''' <summary>
    ''' The base version always reports valid data, and subclasses override it with their own
    ''' checks.
    ''' </summary>
    Public Overridable Function InvalidData() As Boolean
        Return False

    End Function
#End Region

#Region "Funzioni di appoggio al gestore degli eventi (panOK)"
    'Funzioni di appoggio al gestore degli eventi (panOK---------------------------------------------------------------
    Protected Overridable Sub ReadOk(ByVal Mission As ClientMission)
        Dim NewMission(0) As ClientMission
        NewMission(0) = Mission
        ' The result may arrive off the UI thread. BeginInvoke queues the handler on the form's
        ' thread without waiting. The one-element array is the argument list for the delegate's
        ' single parameter. BeginInvoke needs the form's handle to exist: Closing sets mIconLinked
        ' to Nothing, and a result that arrives after it is dropped, here and below.
        If mIconLinked Is Nothing Then Exit Sub
        Me.BeginInvoke(ThreadSafeReadOK, NewMission)
    End Sub

    ''' <summary>
    ''' Follows the same pattern as ReadOk and queues the timeout handler on the form's thread.
    ''' </summary>
    Protected Overridable Sub ReadTimeout(ByVal Mission As ClientMission)
        Dim NewMission(0) As ClientMission
        NewMission(0) = Mission
        If mIconLinked Is Nothing Then Exit Sub
        Me.BeginInvoke(ThreadSafeReadTimeout, NewMission)
    End Sub

    Protected Overridable Sub WriteTimeout(ByVal Mission As ClientMission)
        Dim NewMission(0) As ClientMission
        NewMission(0) = Mission
        If mIconLinked Is Nothing Then Exit Sub
        Me.BeginInvoke(ThreadSafeWriteTimeout, NewMission)
    End Sub

    ''' <summary>
    ''' Ignores its arguments and sends a new, default ClientMission through the write-OK path, so
    ''' RunThreadSafeWriteOk reads Invalid and Tag from that fresh object.
    ''' </summary>
    Protected Sub OPCAsyncWriteCompleteOPC(ByVal tID As Integer, ByVal NumItems As Integer, ByRef ch As Array, ByRef e As Array)

        Dim NewMission(0) As ClientMission
        Dim Mission As New CalvoRix.Common.Network.ClientMission()
        NewMission(0) = Mission
        Me.BeginInvoke(ThreadSafeWriteOK, NewMission)

    End Sub
    Protected Overridable Sub WriteOk(ByVal Mission As ClientMission)
        Dim NewMission(0) As ClientMission
        NewMission(0) = Mission
        If mIconLinked Is Nothing Then Exit Sub
        Me.BeginInvoke(ThreadSafeWriteOK, NewMission)
    End Sub
    ''' <summary>
    ''' A finished read only returns the dialog to view mode, and subclasses override this to show
    ''' the values read.
    ''' </summary>
    Protected Overridable Sub RunThreadSafeReadOk(ByVal Mission As ClientMission)

        SetToViewMode()

    End Sub

    Protected Overridable Sub RunThreadSafeReadTimeout(ByVal Mission As ClientMission)
        ' Only shows the error and leaves the mode unchanged, so the user can write again or
        ' cancel.
        ShowMessageDialog(StringResources.StringName(StringResources.StringNames.DataReading), StringResources.StringName(StringResources.StringNames.ReadTimeout), MessageBoxIcon.Error)
    End Sub
    Protected Overridable Sub RunThreadSafeWriteTimeout(ByVal Mission As ClientMission)
        'Il risultato è comunque già disponibile dopo il timeot di scrittura
        ShowMessageDialog(StringResources.StringName(StringResources.StringNames.DataModify), StringResources.StringName(StringResources.StringNames.WriteTimeout), MessageBoxIcon.Error)
        ' After a write timeout the dialog returns to view mode, unlike after a read timeout.
        SetToViewMode()
    End Sub
    Protected Overridable Sub RunThreadSafeWriteOk(ByVal Mission As ClientMission)

        ' A rejected write leaves the dialog in modify mode so the entry can be corrected and sent
        ' again. A good write first sends a modify event for the mission's tag to all clients
        ' including this one, then confirms and returns to view mode.
        If Mission.Invalid Then
            ShowMessageDialog(StringResources.StringName(StringResources.StringNames.DataModify), StringResources.StringName(StringResources.StringNames.WriteFailed), MessageBoxIcon.Information)
        Else
            'se il dato è salvato correttamente
            ClientEngine.SendEventToAllAndMe(ClientEngine.CreateModifyEvent(Mission.Tag))
            ShowMessageDialog(StringResources.StringName(StringResources.StringNames.DataModify), StringResources.StringName(StringResources.StringNames.WriteOk), MessageBoxIcon.Information)
            SetToViewMode()
        End If
    End Sub

    Protected Overridable Sub btnExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExit.Click
        ' Closing raises the Closing handler below, which unlinks the icon.
        Call Me.Close()
    End Sub
    Private Sub btnAdvanced_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDetails.Click
        ' Visualizza i dettagli della proprietà dell'icona
        Me.Opacity = 0.9
        Me.Invalidate()

        'Visualizza la sottomaschera dei dettagli
        mUIDetails = New UIIconDetails()
        mUIDetails.txtDetails.Text = IconLinked.Details
        mUIDetails.txtDetails.SelectionStart = 0
        mDetailsMode = True
        mUIDetails.TopMost = True
        mUIDetails.ShowDialog(Me)


        Me.Opacity = 1.0
        Me.Invalidate()

        'messo per il problema che setto un colore alla finestra nella showdialog => ce un hide mediante e dopo quindi lo setto a False e aggiungo questa linea che lo setta a true quando chiudo la sottomaschera dettagli!
        mDetailsMode = False
        mUIDetails.Dispose()

    End Sub


    ''' <summary>
    ''' Enables or disables the whole panel, so every button on it changes together.
    ''' </summary>
    Protected Overridable WriteOnly Property ButtonsEnabled() As Boolean
        Set(ByVal Value As Boolean)

            panButtons.Enabled = Value
        End Set

    End Property

    Protected Overridable Sub btnModify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModify.Click
        ' The connection is checked first and the login after it. Modify mode is entered only if
        ' no login is needed or the login succeeds.
        If Not ClientEngine.Connected Then
            Messages.ShowMessageDialog(Me, Messages.MessageNames.ServerNotConnected)
            Exit Sub
        End If

        'Se è richiesto il logon allora lo predispongo
        If LoginRequestOK() Then


            SetToModifyMode()

        End If
    End Sub

    Protected Overridable Sub onCancel(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        SetToViewMode()
    End Sub
#End Region

#Region " DataEntryMode "

    Protected Overridable Sub EnableDataEntry()

    End Sub
    Protected Overridable Sub DisableDataEntry()

    End Sub

    ''' <summary>
    ''' Swaps the view buttons for Cancel and Write, then calls the subclass hook to open the input
    ''' fields.
    ''' </summary>
    Protected Overridable Sub SetToModifyMode()
        btnExit.Visible = False
        btnModify.Visible = False
        btnDetails.Visible = False

        btnCancel.Visible = True
        btnWrite.Visible = True
        mStatus = TypeOfStatus.Modify
        EnableDataEntry()


    End Sub

    Protected Overridable Sub SetToViewMode()

        ' The DesignMode guard keeps the designer, which has no linked icon, from failing. At
        ' runtime an icon must be linked. Without a main tag, only Cancel, Write and Details are
        ' hidden, and mStatus and data entry stay unchanged.
        If Not Me.DesignMode Then
            btnExit.Visible = True

            Dim MainTag As CalvoRix.Client.SystemStructure.Tag = Me.IconLinked.GetMainTag
            If Not MainTag Is Nothing Then
                ' se è scrivibile puoi modificare
                If MainTag.WriteTag Then
                    btnModify.Visible = True
                Else
                    btnModify.Visible = False
                End If
                btnDetails.Visible = True

                btnCancel.Visible = False
                btnWrite.Visible = False
                mStatus = TypeOfStatus.View
                DisableDataEntry()
            Else
                btnCancel.Visible = False
                btnWrite.Visible = False
                btnDetails.Visible = False
            End If
        End If

    End Sub


#End Region

#Region "Message Control"

    ''' <summary>
    ''' Hides the progress window and returns to view mode.
    ''' </summary>
    Protected Overridable Sub onCloseMessage(ByVal sender As Object, ByVal e As System.EventArgs)
        CloseMessage()
        SetToViewMode()
    End Sub

    Protected Sub ShowMessage(ByVal Title As String, ByVal msg As String)
        ' Shows the progress window without blocking, on top, with its animation running.
        ' CloseMessage only hides it, so it can be shown again.
        UIProgress.ParentWindow = Me
        UIProgress.Text = Title
        UIProgress.lblDescription.Text = msg

        'Modificato mettendo come mittente this in modo che possa provvedere alla sua chiusura

        UIProgress.picAnimation.Visible = True
        UIProgress.Visible = True
        UIProgress.TopMost = True

    End Sub
    Protected Sub ShowMessageDialog(ByVal Title As String, ByVal msg As String, ByVal Icon As MessageBoxIcon)
        ' The progress window is hidden first so that it does not stay on top of the message box.
        CloseMessage()
        MessageBox.Show(Me, msg, Title, MessageBoxButtons.OK, Icon)
    End Sub
    Protected Sub CloseMessage()
        UIProgress.Visible = False
    End Sub


#End Region

#Region "Load form"

    ''' <summary>
    ''' The callback is cleared before the link, which needs the icon still present. After this,
    ''' ReadOk, ReadTimeout, WriteOk and WriteTimeout exit at their mIconLinked check.
    ''' </summary>
    Private Sub UIRunTimeIconProperties_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Not Me.DesignMode Then
            ' Ho inserito questo codice, perchè la modulo, ad esempio può venire
            ' chiamata, proprio da una DataLoggerForm, che gli invia le richieste di
            ' modifica tramite Modulo.UpdateIconData() il quale perde il focus;
            ' purtroppo la form può essere ancora attiva, e quindi deve sapere a chi
            ' mandare la richiesta
            'quindi faccio su azzerare la delegazione onUpdateIconData! per gestire l'errore che può implicare allo stato attuale!!!
            mUIDetails = Nothing
            mIconLinked.onUpdateIconData = Nothing
            mIconLinked = Nothing
            If Not UIProgress Is Nothing Then UIProgress.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Load runs after GetForm has linked the icon, so SetToViewMode can read its main tag.
    ''' </summary>
    Protected Overridable Sub LoadForm(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Not Me.DesignMode Then

            SetToViewMode()
            Dim myicon As Icon = Me.IconLinked

            myicon = Nothing
        End If
    End Sub
    ''' <summary>
    ''' With no main tag, or a tag without a password, this returns True. Otherwise it returns the
    ''' result of ClientEngine.Login at the tag's modify level.
    ''' </summary>
    Protected Overloads Function LoginRequestOK() As Boolean
        ' Verifica se è richiesta la password per modificare il tag corrente
        Dim Tag As Tag


        Tag = IconLinked.GetMainTag()

        If Tag Is Nothing Then
            Return True
        End If

        If Tag.PasswordRequired Then
            Return ClientEngine.Login(Me, Tag.LoginModifyLevel)
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Same rules as LoginRequestOK, but calls ClientEngine.ReLogin instead of Login.
    ''' </summary>
    Protected Overloads Function ReLoginRequestOK() As Boolean
        ' Verifica se è richiesta la password per modificare il tag corrente
        Dim Tag As Tag


        Tag = IconLinked.GetMainTag()
        If Tag Is Nothing Then
            Return True
        End If

        If Tag.PasswordRequired Then
            Return ClientEngine.ReLogin(Me, Tag.LoginModifyLevel)
        Else
            Return True
        End If
    End Function

#End Region

    Private Sub btnGraph_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGraph.Click
        ' The icon is passed to listeners first. Setting DialogResult then closes the form when it
        ' is shown modally.
        RaiseEvent ChartRequest(Me.IconLinked)
        Me.DialogResult = DialogResult.OK
    End Sub

  
    Private Sub btnKeyboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnKeyboard.Click
        ' GetProcessesByName returns an empty array when the on-screen keyboard is not running,
        ' and UBound is then -1. Only in that case is osk.exe started, minimized.
        Dim Processes As Process() = Process.GetProcessesByName("osk")
        Dim P As Process

        If UBound(Processes) = -1 Then
            P = New Process
            With P
                .StartInfo.FileName = "osk.exe"
                .StartInfo.WorkingDirectory = Application.StartupPath
                .StartInfo.WindowStyle = ProcessWindowStyle.Minimized
                .Start()
            End With
            ' Disposing the Process objects frees their handles and does not stop the processes.
            P.Dispose()
        End If
        For Each Running As Process In Processes
            Running.Dispose()
        Next


    End Sub
End Class
End Namespace
