Option Explicit On
Option Strict On

Namespace Common.UserInterfaces
Partial Public Class UINetworkDebugging
Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.
    'Non modificarla mediante l'editor del codice.
    Friend WithEvents lstTCPReceiveMessages As System.Windows.Forms.ListBox
    Friend WithEvents chkUpdate As System.Windows.Forms.CheckBox
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents lstTCPSendMessages As System.Windows.Forms.ListBox

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lstTCPReceiveMessages = New System.Windows.Forms.ListBox
        Me.chkUpdate = New System.Windows.Forms.CheckBox
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.lstTCPSendMessages = New System.Windows.Forms.ListBox
        Me.SuspendLayout()
        '
        'lstTCPReceiveMessages
        '
        Me.lstTCPReceiveMessages.AllowDrop = True
        Me.lstTCPReceiveMessages.BackColor = System.Drawing.Color.Black
        Me.lstTCPReceiveMessages.Dock = System.Windows.Forms.DockStyle.Top
        Me.lstTCPReceiveMessages.ForeColor = System.Drawing.Color.Yellow
        Me.lstTCPReceiveMessages.Name = "lstTCPReceiveMessages"
        Me.lstTCPReceiveMessages.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lstTCPReceiveMessages.Size = New System.Drawing.Size(598, 147)
        Me.lstTCPReceiveMessages.TabIndex = 10
        '
        'chkUpdate
        '
        Me.chkUpdate.Checked = True
        Me.chkUpdate.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUpdate.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.chkUpdate.Location = New System.Drawing.Point(0, 338)
        Me.chkUpdate.Name = "chkUpdate"
        Me.chkUpdate.Size = New System.Drawing.Size(598, 20)
        Me.chkUpdate.TabIndex = 11
        Me.chkUpdate.Text = "Aggiorna"
        '
        'Splitter1
        '
        Me.Splitter1.Cursor = System.Windows.Forms.Cursors.HSplit
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter1.Location = New System.Drawing.Point(0, 147)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(598, 9)
        Me.Splitter1.TabIndex = 18
        Me.Splitter1.TabStop = False
        '
        'lstTCPSendMessages
        '
        Me.lstTCPSendMessages.BackColor = System.Drawing.Color.Black
        Me.lstTCPSendMessages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstTCPSendMessages.ForeColor = System.Drawing.Color.Green
        Me.lstTCPSendMessages.Location = New System.Drawing.Point(0, 156)
        Me.lstTCPSendMessages.Name = "lstTCPSendMessages"
        Me.lstTCPSendMessages.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lstTCPSendMessages.Size = New System.Drawing.Size(598, 173)
        Me.lstTCPSendMessages.TabIndex = 19
        '
        'UINetworkDebugging
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(598, 358)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lstTCPSendMessages, Me.Splitter1, Me.lstTCPReceiveMessages, Me.chkUpdate})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "UINetworkDebugging"
        Me.Text = "Network Debugging"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
