Namespace Client.UserInterfaces
Partial Class UIRunTimeIconProperties
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Protected WithEvents btnKeyboard As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected WithEvents iml As System.Windows.Forms.ImageList
    Protected WithEvents btnGraph As System.Windows.Forms.Button
    Protected WithEvents btnCancel As System.Windows.Forms.Button
    Protected WithEvents btnWrite As System.Windows.Forms.Button
    Protected WithEvents btnExit As System.Windows.Forms.Button
    Protected WithEvents btnModify As System.Windows.Forms.Button
    Protected WithEvents btnReset As System.Windows.Forms.Button
    Protected WithEvents btnDetails As System.Windows.Forms.Button
    Friend WithEvents tlt As System.Windows.Forms.ToolTip
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents Hlp As System.Windows.Forms.HelpProvider
    Protected WithEvents panButtons As System.Windows.Forms.Panel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UIRunTimeIconProperties))
        Me.panButtons = New System.Windows.Forms.Panel()
        Me.btnKeyboard = New System.Windows.Forms.Button()
        Me.btnDetails = New System.Windows.Forms.Button()
        Me.iml = New System.Windows.Forms.ImageList(Me.components)
        Me.btnGraph = New System.Windows.Forms.Button()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnWrite = New System.Windows.Forms.Button()
        Me.btnModify = New System.Windows.Forms.Button()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.tlt = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtDescription = New System.Windows.Forms.TextBox()
        Me.Hlp = New System.Windows.Forms.HelpProvider()
        Me.panButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'panButtons
        '
        Me.panButtons.BackColor = System.Drawing.SystemColors.ControlDark
        Me.panButtons.Controls.Add(Me.btnKeyboard)
        Me.panButtons.Controls.Add(Me.btnDetails)
        Me.panButtons.Controls.Add(Me.btnGraph)
        Me.panButtons.Controls.Add(Me.btnExit)
        Me.panButtons.Controls.Add(Me.btnCancel)
        Me.panButtons.Controls.Add(Me.btnWrite)
        Me.panButtons.Controls.Add(Me.btnModify)
        Me.panButtons.Controls.Add(Me.btnReset)
        Me.panButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panButtons.Location = New System.Drawing.Point(0, 169)
        Me.panButtons.Name = "panButtons"
        Me.panButtons.Size = New System.Drawing.Size(347, 43)
        Me.panButtons.TabIndex = 0
        '
        'btnKeyboard
        '
        Me.btnKeyboard.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnKeyboard.Image = My.Resources.Resources.tastiera2
        Me.btnKeyboard.Location = New System.Drawing.Point(302, 5)
        Me.btnKeyboard.Name = "btnKeyboard"
        Me.btnKeyboard.Size = New System.Drawing.Size(38, 32)
        Me.btnKeyboard.TabIndex = 8
        Me.btnKeyboard.UseVisualStyleBackColor = True
        '
        'btnDetails
        '
        Me.btnDetails.BackColor = System.Drawing.SystemColors.Control
        Me.btnDetails.ImageIndex = 5
        Me.btnDetails.ImageList = Me.iml
        Me.btnDetails.Location = New System.Drawing.Point(261, 5)
        Me.btnDetails.Name = "btnDetails"
        Me.btnDetails.Size = New System.Drawing.Size(38, 32)
        Me.btnDetails.TabIndex = 6
        Me.btnDetails.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.tlt.SetToolTip(Me.btnDetails, "Visualizza i dettagli dell'icona e del tag")
        Me.btnDetails.UseVisualStyleBackColor = False
        '
        'iml
        '
        Global.CalvoRix.Utility.BlankImages.Fill(Me.iml)
        Me.iml.TransparentColor = System.Drawing.Color.Purple
        Me.iml.Images.SetKeyName(0, "")
        Me.iml.Images.SetKeyName(1, "")
        Me.iml.Images.SetKeyName(2, "")
        Me.iml.Images.SetKeyName(3, "")
        Me.iml.Images.SetKeyName(4, "")
        Me.iml.Images.SetKeyName(5, "")
        Me.iml.Images.SetKeyName(6, "")
        Me.iml.Images.SetKeyName(7, "")
        Me.iml.Images.SetKeyName(8, "")
        '
        'btnGraph
        '
        Me.btnGraph.BackColor = System.Drawing.SystemColors.Control
        Me.btnGraph.ImageIndex = 7
        Me.btnGraph.ImageList = Me.iml
        Me.btnGraph.Location = New System.Drawing.Point(221, 5)
        Me.btnGraph.Name = "btnGraph"
        Me.btnGraph.Size = New System.Drawing.Size(38, 32)
        Me.btnGraph.TabIndex = 5
        Me.btnGraph.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.tlt.SetToolTip(Me.btnGraph, "Apre un trend grafico  della variabile corrente")
        Me.btnGraph.UseVisualStyleBackColor = False
        Me.btnGraph.Visible = False
        '
        'btnExit
        '
        Me.btnExit.BackColor = System.Drawing.SystemColors.Control
        Me.btnExit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnExit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExit.Location = New System.Drawing.Point(4, 5)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(65, 32)
        Me.btnExit.TabIndex = 2
        Me.btnExit.Text = "Uscita"
        Me.btnExit.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancel.ImageList = Me.iml
        Me.btnCancel.Location = New System.Drawing.Point(4, 5)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(65, 32)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.Text = "Annulla"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'btnWrite
        '
        Me.btnWrite.BackColor = System.Drawing.SystemColors.Control
        Me.btnWrite.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnWrite.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnWrite.Location = New System.Drawing.Point(75, 5)
        Me.btnWrite.Name = "btnWrite"
        Me.btnWrite.Size = New System.Drawing.Size(66, 32)
        Me.btnWrite.TabIndex = 1
        Me.btnWrite.Text = "Scrivi"
        Me.tlt.SetToolTip(Me.btnWrite, "Scrivi i dati sul dispositivo di campo")
        Me.btnWrite.UseVisualStyleBackColor = False
        '
        'btnModify
        '
        Me.btnModify.BackColor = System.Drawing.SystemColors.Control
        Me.btnModify.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnModify.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnModify.ImageList = Me.iml
        Me.btnModify.Location = New System.Drawing.Point(75, 5)
        Me.btnModify.Name = "btnModify"
        Me.btnModify.Size = New System.Drawing.Size(66, 32)
        Me.btnModify.TabIndex = 3
        Me.btnModify.Text = "Modifica"
        Me.tlt.SetToolTip(Me.btnModify, "Permette la modifica dei dati correnti")
        Me.btnModify.UseVisualStyleBackColor = False
        '
        'btnReset
        '
        Me.btnReset.BackColor = System.Drawing.SystemColors.Control
        Me.btnReset.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnReset.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnReset.Location = New System.Drawing.Point(147, 5)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(66, 32)
        Me.btnReset.TabIndex = 4
        Me.btnReset.Text = "Reset"
        Me.tlt.SetToolTip(Me.btnReset, "Effettua il reset di questo allarme")
        Me.btnReset.UseVisualStyleBackColor = False
        Me.btnReset.Visible = False
        '
        'txtDescription
        '
        Me.txtDescription.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.txtDescription.Location = New System.Drawing.Point(8, 8)
        Me.txtDescription.Multiline = True
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.ReadOnly = True
        Me.txtDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDescription.Size = New System.Drawing.Size(332, 72)
        Me.txtDescription.TabIndex = 1
        '
        'Hlp
        '
        Me.Hlp.HelpNamespace = "Guida.chm"
        '
        'UIRunTimeIconProperties
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(347, 212)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.panButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "UIRunTimeIconProperties"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Icona"
        Me.panButtons.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
