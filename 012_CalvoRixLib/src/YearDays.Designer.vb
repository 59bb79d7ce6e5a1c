Partial Public Class YearDays
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents lblBand As System.Windows.Forms.Label
    Friend WithEvents lblDate2 As System.Windows.Forms.Label
    Friend WithEvents lblDate1 As System.Windows.Forms.Label
    Friend WithEvents lblDate3 As System.Windows.Forms.Label
    Friend WithEvents tlt As System.Windows.Forms.ToolTip
    Friend WithEvents mnu As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuRedDays As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuReset As System.Windows.Forms.MenuItem
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblInterval1 As System.Windows.Forms.Label
    Friend WithEvents lblInterval2 As System.Windows.Forms.Label
    Friend WithEvents lblInterval3 As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.lblDate2 = New System.Windows.Forms.Label
        Me.lblDate1 = New System.Windows.Forms.Label
        Me.lblBand = New System.Windows.Forms.Label
        Me.lblDate3 = New System.Windows.Forms.Label
        Me.tlt = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblInterval1 = New System.Windows.Forms.Label
        Me.lblInterval2 = New System.Windows.Forms.Label
        Me.lblInterval3 = New System.Windows.Forms.Label
        Me.mnu = New System.Windows.Forms.ContextMenu
        Me.mnuRedDays = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnuReset = New System.Windows.Forms.MenuItem
        Me.SuspendLayout()
        '
        'lblDate2
        '
        Me.lblDate2.BackColor = System.Drawing.Color.White
        Me.lblDate2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblDate2.ForeColor = System.Drawing.Color.Black
        Me.lblDate2.Location = New System.Drawing.Point(44, 17)
        Me.lblDate2.Name = "lblDate2"
        Me.lblDate2.Size = New System.Drawing.Size(45, 17)
        Me.lblDate2.TabIndex = 18
        Me.lblDate2.Text = "gg-mm"
        Me.lblDate2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDate1
        '
        Me.lblDate1.BackColor = System.Drawing.Color.White
        Me.lblDate1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblDate1.ForeColor = System.Drawing.Color.Black
        Me.lblDate1.Location = New System.Drawing.Point(0, 17)
        Me.lblDate1.Name = "lblDate1"
        Me.lblDate1.Size = New System.Drawing.Size(45, 17)
        Me.lblDate1.TabIndex = 16
        Me.lblDate1.Text = "gg-mm"
        Me.lblDate1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblBand
        '
        Me.lblBand.BackColor = System.Drawing.Color.Red
        Me.lblBand.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblBand.ForeColor = System.Drawing.Color.White
        Me.lblBand.Name = "lblBand"
        Me.lblBand.Size = New System.Drawing.Size(133, 18)
        Me.lblBand.TabIndex = 14
        Me.lblBand.Text = "FESTIVITA'"
        Me.lblBand.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.tlt.SetToolTip(Me.lblBand, "Programma delle festività. Inserire qui i giorni in cui si desidera che il progra" & _
                "mma risulti disabilitato.")
        '
        'lblDate3
        '
        Me.lblDate3.BackColor = System.Drawing.Color.White
        Me.lblDate3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblDate3.ForeColor = System.Drawing.Color.Black
        Me.lblDate3.Location = New System.Drawing.Point(88, 17)
        Me.lblDate3.Name = "lblDate3"
        Me.lblDate3.Size = New System.Drawing.Size(45, 17)
        Me.lblDate3.TabIndex = 19
        Me.lblDate3.Text = "gg-mm"
        Me.lblDate3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Red
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(0, 116)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(133, 17)
        Me.Label3.TabIndex = 22
        Me.Label3.Text = "FERIE"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.tlt.SetToolTip(Me.Label3, "Programma delle festività. Inserire qui i giorni in cui si desidera che il progra" & _
                "mma risulti disabilitato.")
        '
        'lblInterval1
        '
        Me.lblInterval1.BackColor = System.Drawing.Color.White
        Me.lblInterval1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblInterval1.ForeColor = System.Drawing.Color.Black
        Me.lblInterval1.Location = New System.Drawing.Point(0, 132)
        Me.lblInterval1.Name = "lblInterval1"
        Me.lblInterval1.Size = New System.Drawing.Size(45, 16)
        Me.lblInterval1.TabIndex = 23
        Me.lblInterval1.Text = "Int. 1"
        Me.lblInterval1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tlt.SetToolTip(Me.lblInterval1, "Programma delle festività. Inserire qui i giorni in cui si desidera che il progra" & _
                "mma risulti disabilitato.")
        '
        'lblInterval2
        '
        Me.lblInterval2.BackColor = System.Drawing.Color.White
        Me.lblInterval2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblInterval2.ForeColor = System.Drawing.Color.Black
        Me.lblInterval2.Location = New System.Drawing.Point(0, 147)
        Me.lblInterval2.Name = "lblInterval2"
        Me.lblInterval2.Size = New System.Drawing.Size(45, 17)
        Me.lblInterval2.TabIndex = 24
        Me.lblInterval2.Text = "Int. 2"
        Me.lblInterval2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tlt.SetToolTip(Me.lblInterval2, "Programma delle festività. Inserire qui i giorni in cui si desidera che il progra" & _
                "mma risulti disabilitato.")
        '
        'lblInterval3
        '
        Me.lblInterval3.BackColor = System.Drawing.Color.White
        Me.lblInterval3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblInterval3.ForeColor = System.Drawing.Color.Black
        Me.lblInterval3.Location = New System.Drawing.Point(0, 163)
        Me.lblInterval3.Name = "lblInterval3"
        Me.lblInterval3.Size = New System.Drawing.Size(45, 17)
        Me.lblInterval3.TabIndex = 25
        Me.lblInterval3.Text = "Int. 3"
        Me.lblInterval3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tlt.SetToolTip(Me.lblInterval3, "Programma delle festività. Inserire qui i giorni in cui si desidera che il progra" & _
                "mma risulti disabilitato.")
        '
        'mnu
        '
        Me.mnu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuRedDays, Me.MenuItem2, Me.mnuReset})
        '
        'mnuRedDays
        '
        Me.mnuRedDays.Index = 0
        Me.mnuRedDays.Text = "Imposta Festività di default"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 1
        Me.MenuItem2.Text = "-"
        '
        'mnuReset
        '
        Me.mnuReset.Index = 2
        Me.mnuReset.Text = "Azzera tutte le festività"
        '
        'YearDays
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblInterval3, Me.lblInterval2, Me.lblInterval1, Me.Label3, Me.lblDate3, Me.lblDate2, Me.lblDate1, Me.lblBand})
        Me.Name = "YearDays"
        Me.Size = New System.Drawing.Size(133, 184)
        Me.ResumeLayout(False)

    End Sub

End Class
