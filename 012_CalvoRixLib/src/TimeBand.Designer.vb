Partial Class TimeBand
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblBand As System.Windows.Forms.Label
    Friend WithEvents lblHoursMinutesStart As System.Windows.Forms.PictureBox
    Friend WithEvents lblHoursMinutesStop As System.Windows.Forms.PictureBox
    Friend WithEvents mnu As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuAM As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPM As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuReset As System.Windows.Forms.MenuItem
    Friend WithEvents mnu24H As System.Windows.Forms.MenuItem

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata esclusivamente in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(TimeBand))
        Me.lblBand = New System.Windows.Forms.Label()
        Me.lblHoursMinutesStart = New System.Windows.Forms.PictureBox()
        Me.lblHoursMinutesStop = New System.Windows.Forms.PictureBox()
        Me.mnu = New System.Windows.Forms.ContextMenu()
        Me.mnu24H = New System.Windows.Forms.MenuItem()
        Me.mnuAM = New System.Windows.Forms.MenuItem()
        Me.mnuPM = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.mnuReset = New System.Windows.Forms.MenuItem()
        Me.SuspendLayout()
        '
        'lblBand
        '
        Me.lblBand.BackColor = System.Drawing.Color.Navy
        Me.lblBand.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblBand.ForeColor = System.Drawing.Color.White
        Me.lblBand.Name = "lblBand"
        Me.lblBand.Size = New System.Drawing.Size(89, 15)
        Me.lblBand.TabIndex = 14
        Me.lblBand.Text = "FASCIA"
        Me.lblBand.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblHoursMinutesStart
        '
        Me.lblHoursMinutesStart.BackColor = System.Drawing.Color.White
        Me.lblHoursMinutesStart.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblHoursMinutesStart.Image = CType(resources.GetObject("lblHoursMinutesStart.Image"), System.Drawing.Bitmap)
        Me.lblHoursMinutesStart.Location = New System.Drawing.Point(0, 14)
        Me.lblHoursMinutesStart.Name = "lblHoursMinutesStart"
        Me.lblHoursMinutesStart.Size = New System.Drawing.Size(45, 17)
        Me.lblHoursMinutesStart.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.lblHoursMinutesStart.TabIndex = 19
        Me.lblHoursMinutesStart.TabStop = False
        '
        'lblHoursMinutesStop
        '
        Me.lblHoursMinutesStop.BackColor = System.Drawing.Color.White
        Me.lblHoursMinutesStop.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblHoursMinutesStop.Image = CType(resources.GetObject("lblHoursMinutesStop.Image"), System.Drawing.Bitmap)
        Me.lblHoursMinutesStop.Location = New System.Drawing.Point(44, 14)
        Me.lblHoursMinutesStop.Name = "lblHoursMinutesStop"
        Me.lblHoursMinutesStop.Size = New System.Drawing.Size(45, 17)
        Me.lblHoursMinutesStop.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.lblHoursMinutesStop.TabIndex = 20
        Me.lblHoursMinutesStop.TabStop = False
        '
        'mnu
        '
        Me.mnu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnu24H, Me.mnuAM, Me.mnuPM, Me.MenuItem3, Me.mnuReset})
        '
        'mnu24H
        '
        Me.mnu24H.Index = 0
        Me.mnu24H.Text = "Imposta orario 24H"
        '
        'mnuAM
        '
        Me.mnuAM.Index = 1
        Me.mnuAM.Text = "Imposta orario Ufficio Mattutino"
        '
        'mnuPM
        '
        Me.mnuPM.Index = 2
        Me.mnuPM.Text = "Imposta orario Uffico Pomeridiano"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 3
        Me.MenuItem3.Text = "-"
        '
        'mnuReset
        '
        Me.mnuReset.Index = 4
        Me.mnuReset.Text = "Azzera la fascia oraria"
        '
        'TimeBand
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblHoursMinutesStop, Me.lblHoursMinutesStart, Me.lblBand})
        Me.Name = "TimeBand"
        Me.Size = New System.Drawing.Size(89, 210)
        Me.ResumeLayout(False)

    End Sub

End Class
