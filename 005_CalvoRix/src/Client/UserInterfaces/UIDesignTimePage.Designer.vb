Namespace Client.UserInterfaces
Partial Class UIDesignTimePage
    Inherits CalvoRix.Client.UserInterfaces.UIPage

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA:la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mnuIcon = New System.Windows.Forms.ContextMenu()
        Me.mnuBringToFront = New System.Windows.Forms.MenuItem()
        Me.mnuSendToBack = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.mnuCopy = New System.Windows.Forms.MenuItem()
        Me.mnuDelete = New System.Windows.Forms.MenuItem()
        Me.MenuItem6 = New System.Windows.Forms.MenuItem()
        Me.mnuSetTextPosition = New System.Windows.Forms.MenuItem()
        Me.mnuBlockTextPosition = New System.Windows.Forms.MenuItem()
        Me.mnuProperty = New System.Windows.Forms.MenuItem()
        Me.MenuItem10 = New System.Windows.Forms.MenuItem()
        Me.mnuAdapt = New System.Windows.Forms.MenuItem()
        Me.mnuOriginalSize = New System.Windows.Forms.MenuItem()
        Me.MenuItem13 = New System.Windows.Forms.MenuItem()
        Me.mnuNoRotateNoFlip = New System.Windows.Forms.MenuItem()
        Me.mnuRotate90 = New System.Windows.Forms.MenuItem()
        Me.mnuRotate180 = New System.Windows.Forms.MenuItem()
        Me.mnuRotate270 = New System.Windows.Forms.MenuItem()
        Me.mnuPage = New System.Windows.Forms.ContextMenu()
        Me.mnuSimplePaste = New System.Windows.Forms.MenuItem()
        Me.mnuPasteAndTag = New System.Windows.Forms.MenuItem()
        Me.SuspendLayout()
        '
        'mPicture
        '
        Me.mPicture.ContextMenu = Me.mnuPage
        Me.mPicture.Name = "mPicture"
        '
        'mnuIcon
        '
        Me.mnuIcon.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuBringToFront, Me.mnuSendToBack, Me.MenuItem3, Me.mnuCopy, Me.mnuDelete, Me.MenuItem6, Me.mnuSetTextPosition, Me.mnuBlockTextPosition, Me.mnuProperty, Me.MenuItem10, Me.mnuAdapt, Me.mnuOriginalSize, Me.MenuItem13, Me.mnuNoRotateNoFlip, Me.mnuRotate90, Me.mnuRotate180, Me.mnuRotate270})
        '
        'mnuBringToFront
        '
        Me.mnuBringToFront.Index = 0
        Me.mnuBringToFront.Text = "Porta in primo piano"
        '
        'mnuSendToBack
        '
        Me.mnuSendToBack.Index = 1
        Me.mnuSendToBack.Text = "Porta sullo sfondo"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 2
        Me.MenuItem3.Text = "-"
        '
        'mnuCopy
        '
        Me.mnuCopy.Index = 3
        Me.mnuCopy.Text = "Copia"
        '
        'mnuDelete
        '
        Me.mnuDelete.Index = 4
        Me.mnuDelete.Text = "Elimina"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 5
        Me.MenuItem6.Text = "-"
        '
        'mnuSetTextPosition
        '
        Me.mnuSetTextPosition.Index = 6
        Me.mnuSetTextPosition.Text = "Imposta la posizione del Testo"
        '
        'mnuBlockTextPosition
        '
        Me.mnuBlockTextPosition.Index = 7
        Me.mnuBlockTextPosition.Text = "Blocca il testo in questa posizione"
        Me.mnuBlockTextPosition.Visible = False
        '
        'mnuProperty
        '
        Me.mnuProperty.Index = 8
        Me.mnuProperty.Text = "Proprietà..."
        '
        'MenuItem10
        '
        Me.MenuItem10.Index = 9
        Me.MenuItem10.Text = "-"
        '
        'mnuAdapt
        '
        Me.mnuAdapt.Index = 10
        Me.mnuAdapt.Text = "Adatta dimensione"
        '
        'mnuOriginalSize
        '
        Me.mnuOriginalSize.Index = 11
        Me.mnuOriginalSize.Text = "Dimensione Originale"
        '
        'MenuItem13
        '
        Me.MenuItem13.Index = 12
        Me.MenuItem13.Text = "-"
        '
        'mnuNoRotateNoFlip
        '
        Me.mnuNoRotateNoFlip.Index = 13
        Me.mnuNoRotateNoFlip.Text = "Orientamento Originale"
        '
        'mnuRotate90
        '
        Me.mnuRotate90.Index = 14
        Me.mnuRotate90.Text = "Ruota di 90°"
        '
        'mnuRotate180
        '
        Me.mnuRotate180.Index = 15
        Me.mnuRotate180.Text = "Ruota di 180°"
        '
        'mnuRotate270
        '
        Me.mnuRotate270.Index = 16
        Me.mnuRotate270.Text = "Ruota di 270°"
        '
        'mnuPage
        '
        Me.mnuPage.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuSimplePaste, Me.mnuPasteAndTag})
        '
        'mnuSimplePaste
        '
        Me.mnuSimplePaste.Enabled = False
        Me.mnuSimplePaste.Index = 0
        Me.mnuSimplePaste.Text = "Incolla senza modificare il Tag"
        '
        'mnuPasteAndTag
        '
        Me.mnuPasteAndTag.Enabled = False
        Me.mnuPasteAndTag.Index = 1
        Me.mnuPasteAndTag.Text = "Incolla e crea una copia del Tag"
        '
        'UIDesignTimePage
        '
        Me.AllowDrop = True
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(448, 285)
        Me.Name = "UIDesignTimePage"
        Me.Text = "Sinottico"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents mnuIcon As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuPage As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuSimplePaste As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPasteAndTag As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem13 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuBringToFront As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSendToBack As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCopy As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDelete As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSetTextPosition As System.Windows.Forms.MenuItem
    Friend WithEvents mnuBlockTextPosition As System.Windows.Forms.MenuItem
    Friend WithEvents mnuProperty As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAdapt As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOriginalSize As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNoRotateNoFlip As MenuItem
    Friend WithEvents mnuRotate90 As MenuItem
    Friend WithEvents mnuRotate180 As MenuItem
    Friend WithEvents mnuRotate270 As MenuItem
End Class
End Namespace
