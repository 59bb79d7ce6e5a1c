Namespace Client.UserInterfaces
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UIPage
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents tlt As System.Windows.Forms.ToolTip

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    Protected WithEvents mPicture As [Lib].ScrollablePage
    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere creata o modificata con l'utilizzo di Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(UIPage))
        Me.mPicture = New [Lib].ScrollablePage
        Me.tlt = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'mPicture
        '
        Me.mPicture.AllowDrop = True
        Me.mPicture.AutoScroll = True
        Me.mPicture.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mPicture.Grid = True
        Me.mPicture.Location = New System.Drawing.Point(0, 0)
        Me.mPicture.Name = "mPicture"
        Me.mPicture.Size = New System.Drawing.Size(448, 285)
        Me.mPicture.Stretch = False
        Me.mPicture.TabIndex = 0
        '
        'UIPage
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(448, 285)
        Me.Controls.Add(Me.mPicture)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "UIPage"
        Me.Text = "Sinottico"
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
