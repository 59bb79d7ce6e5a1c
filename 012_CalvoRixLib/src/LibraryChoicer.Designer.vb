Partial Class LibraryChoicer
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    'UserControl1 esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tab As System.Windows.Forms.TabControl
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents panImages As System.Windows.Forms.Panel
    Friend WithEvents tabNoImage As System.Windows.Forms.TabPage

    ' NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    ' Può essere modificata in Progettazione Windows Form.  
    ' Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.tab = New System.Windows.Forms.TabControl
        Me.tabNoImage = New System.Windows.Forms.TabPage
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.panImages = New System.Windows.Forms.Panel
        Me.tab.SuspendLayout()
        Me.tabNoImage.SuspendLayout()
        Me.SuspendLayout()
        '
        'tab
        '
        Me.tab.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tab.Controls.AddRange(New System.Windows.Forms.Control() {Me.tabNoImage})
        Me.tab.HotTrack = True
        Me.tab.Name = "tab"
        Me.tab.SelectedIndex = 0
        Me.tab.Size = New System.Drawing.Size(316, 24)
        Me.tab.TabIndex = 0
        '
        'tabNoImage
        '
        Me.tabNoImage.Controls.AddRange(New System.Windows.Forms.Control() {Me.Panel1})
        Me.tabNoImage.Location = New System.Drawing.Point(4, 22)
        Me.tabNoImage.Name = "tabNoImage"
        Me.tabNoImage.Size = New System.Drawing.Size(308, 0)
        Me.tabNoImage.TabIndex = 0
        Me.tabNoImage.Text = "Nessuna Immagine"
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(4, 4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(320, 116)
        Me.Panel1.TabIndex = 0
        '
        'panImages
        '
        Me.panImages.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panImages.AutoScroll = True
        Me.panImages.BackColor = System.Drawing.Color.White
        Me.panImages.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.panImages.Location = New System.Drawing.Point(0, 20)
        Me.panImages.Name = "panImages"
        Me.panImages.Size = New System.Drawing.Size(316, 156)
        Me.panImages.TabIndex = 1
        '
        'LibraryChoicer
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.panImages, Me.tab})
        Me.Name = "LibraryChoicer"
        Me.Size = New System.Drawing.Size(316, 176)
        Me.tab.ResumeLayout(False)
        Me.tabNoImage.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
