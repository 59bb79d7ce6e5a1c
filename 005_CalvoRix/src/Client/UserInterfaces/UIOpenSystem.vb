' A modal dialog lists the stored systems so the user can pick one to open or delete. ShowDialog
' sets the caption, button visibility and telephone-field editability from the requested mode. It
' then fills the list with each system that loads, except the one already open, and shows the
' form. Selecting an item fills the description and telephone boxes. Open stores the chosen name
' and telephone text in public fields for the caller, while Delete confirms and removes the system
' through ClientEngine. Closing disposes the system object held by each list item.
Imports CalvoRix.Common.Resources

Namespace Client.UserInterfaces
Public Class UIOpenSystem

    Public Sub New()
        MyBase.New()

        'Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Only OPENHMI leaves the telephone box editable; OPENDESIGNER and DELETE make it read-only.
    ''' </summary>
    Public Enum Mode As Integer
        OPENHMI = 0
        OPENDESIGNER = 1
        DELETE = 2
    End Enum

    ''' <summary>
    ''' Filled from the selected item's text when Open or a double-click closes the dialog with OK.
    ''' </summary>
    Public SystemName As String

    Public Shadows Function ShowDialog(ByVal owner As System.Windows.Forms.IWin32Window, ByVal Mode As Mode) As DialogResult
        Dim sys As Client.SystemStructure.System
        Dim sysname As String
        Dim openName As String

        ' The owner must be a Form, since it is cast to show the wait cursor while systems load;
        ' the cursor is restored before the dialog opens.
        CType(owner, Form).Cursor = Cursors.WaitCursor

        If Mode = Mode.OPENHMI Or Mode = Mode.OPENDESIGNER Then
            Me.Text = StringResources.StringName(StringResources.StringNames.OpenSystem)
            Me.btnDelete.Visible = False
            Me.btnOpen.Visible = True
        Else
            Me.Text = StringResources.StringName(StringResources.StringNames.DeleteSystem)
            Me.btnDelete.Visible = True
            Me.btnOpen.Visible = False
            Me.txtTelephoneNumber.ReadOnly = True
        End If
        If Mode = Mode.OPENDESIGNER Then
            Me.txtTelephoneNumber.ReadOnly = True
        End If

        ' The currently open system's name is compared against each stored name so that system is
        ' left out of the list.
        If Not ClientEngine.OpenSystem Is Nothing Then
            openName = ClientEngine.OpenSystem.Name
        Else
            openName = ""
        End If

        Dim names As Collections.Specialized.StringCollection = ClientEngine.LoadSystemNames()
        lsw.BeginUpdate()
        For Each sysname In names
            ' A system whose GetSystem call throws is silently skipped, so one unreadable entry
            ' does not stop the rest from loading.
            Try
                sys = ClientEngine.GetSystem(sysname)
                If sysname <> openName Then
                    Dim ExtendedListViewItem As New ExtendedListViewItem
                    ExtendedListViewItem.ImageIndex = 0
                    ExtendedListViewItem.StateImageIndex = 0
                    ExtendedListViewItem.System = sys
                    ExtendedListViewItem.Text = sys.Name
                    lsw.Items.Add(ExtendedListViewItem)
                End If
            Catch
            End Try
        Next
        lsw.EndUpdate()

        CType(owner, Form).Cursor = Cursors.Arrow

        ' The caller reads SystemName and SystemNumber only after an OK result.
        Return MyBase.ShowDialog(owner)
    End Function

    ''' <summary>
    ''' Holds the telephone box text at confirmation; in OPENHMI mode the user may have edited it
    ''' after selection filled it in.
    ''' </summary>
    Public SystemNumber As String

    ''' <summary>
    ''' Shared by the Open button and a list double-click; with nothing selected the dialog simply
    ''' stays open. Each listed exception shows its message and closes the dialog with Cancel.
    ''' </summary>
    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click, lsw.DoubleClick
        Dim sName As String
        Try
            If lsw.SelectedItems.Count > 0 Then
                sName = lsw.SelectedItems(0).Text
                SystemName = sName
                SystemNumber = Me.txtTelephoneNumber.Text
                Me.DialogResult = DialogResult.OK
            End If
        Catch ex As Exceptions.SystemAlreadyExistsException
            Messages.ShowMessageDialog(Me, CalvoRix.Common.Resources.Messages.MessageNames.SystemAlreadyExists)
            Me.DialogResult = DialogResult.Cancel
            Exit Sub
        Catch ex As Exceptions.SystemNotExistsException
            Messages.ShowMessageDialog(Me, CalvoRix.Common.Resources.Messages.MessageNames.SystemNotExists)
            Me.DialogResult = DialogResult.Cancel
            Exit Sub
        Catch ex As Exceptions.SystemCorruptsException
            Messages.ShowMessageDialog(Me, CalvoRix.Common.Resources.Messages.MessageNames.SystemCorrupts)
            Me.DialogResult = DialogResult.Cancel
            Exit Sub
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Carries the loaded system object with its row, so selection can show its details without
    ''' reloading and closing can dispose it.
    ''' </summary>
    Private Class ExtendedListViewItem
        Inherits ListViewItem
        Public System As Client.SystemStructure.System
    End Class

    ''' <summary>
    ''' When the selection is cleared, the text boxes keep the last shown values.
    ''' </summary>
    Private Sub lsw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lsw.SelectedIndexChanged
        Dim items As ExtendedListViewItem
        If lsw.SelectedItems.Count > 0 Then
            ' The cast holds because ShowDialog adds only ExtendedListViewItem rows.
            items = CType(lsw.SelectedItems(0), ExtendedListViewItem)
            Me.txtDescription.Text = items.System.Description
            Me.txtTelephoneNumber.Text = items.System.TelephoneNumber
        End If
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If lsw.SelectedItems.Count > 0 Then
            If Questions.ShowQuestionDialog(Me, Questions.QuestionNames.DeleteSystem) = DialogResult.Yes Then
                Try
                    ClientEngine.DeleteSystem(lsw.SelectedItems(0).Text)
                Catch ex As System.UnauthorizedAccessException
                    Messages.ShowMessageDialog(Me, CalvoRix.Common.Resources.Messages.MessageNames.AccessToDataServerNotPermitted)
                Catch ex As System.ApplicationException
                    Messages.ShowMessageDialog(ex)
                End Try
                ' OK is returned once deletion was confirmed, even when an error message was
                ' shown.
                Me.DialogResult = DialogResult.OK
            End If
        End If
    End Sub

    ''' <summary>
    ''' Disposes each item's system, drops the reference and forces a collection before the form
    ''' goes away.
    ''' </summary>
    Private Sub UIOpenSystem_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim ite As ExtendedListViewItem
        For Each ite In lsw.Items
            ite.System.Dispose()
            ite.System = Nothing
        Next
        GC.Collect()
    End Sub

    Private Sub btnKeyboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnKeyboard.Click
        Dim processes As Process() = Process.GetProcessesByName("osk")
        ' UBound of an empty process array is -1, so the on-screen keyboard starts only when no
        ' process named osk is running.
        If UBound(processes) = -1 Then
            With New Process
                .StartInfo.FileName = "osk.exe"
                .StartInfo.WorkingDirectory = Application.StartupPath
                .StartInfo.WindowStyle = ProcessWindowStyle.Minimized
                .Start()
            End With
        End If
    End Sub

End Class

End Namespace
