Partial Class UILibraryChoicer
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  Friend WithEvents btnApply As System.Windows.Forms.Button
  Friend WithEvents btnNoImage As System.Windows.Forms.Button
  Friend WithEvents btnCancel As System.Windows.Forms.Button
  Friend WithEvents libChoicer As LibraryChoicer
  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.libChoicer = New LibraryChoicer
    Me.btnApply = New System.Windows.Forms.Button
    Me.btnNoImage = New System.Windows.Forms.Button
    Me.btnCancel = New System.Windows.Forms.Button
    Me.SuspendLayout()
    '
    'libChoicer
    '
    Me.libChoicer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                                  Or System.Windows.Forms.AnchorStyles.Left) _
                                 Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
    Me.libChoicer.File = ""
    Me.libChoicer.Location = New System.Drawing.Point(4, 4)
    Me.libChoicer.Name = "libChoicer"
    Me.libChoicer.Path = Nothing
    Me.libChoicer.Size = New System.Drawing.Size(548, 319)
    Me.libChoicer.TabIndex = 0
    '
    'btnApply
    '
    Me.btnApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), _
                                System.Windows.Forms.AnchorStyles)
    Me.btnApply.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.btnApply.Location = New System.Drawing.Point(8, 328)
    Me.btnApply.Name = "btnApply"
    Me.btnApply.Size = New System.Drawing.Size(76, 32)
    Me.btnApply.TabIndex = 1
    Me.btnApply.Text = "Applica"
    '
    'btnNoImage
    '
    Me.btnNoImage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), _
                                  System.Windows.Forms.AnchorStyles)
    Me.btnNoImage.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.btnNoImage.Location = New System.Drawing.Point(92, 328)
    Me.btnNoImage.Name = "btnNoImage"
    Me.btnNoImage.Size = New System.Drawing.Size(76, 32)
    Me.btnNoImage.TabIndex = 2
    Me.btnNoImage.Text = "Nessuna Immagine"
    '
    'btnCancel
    '
    Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), _
                                 System.Windows.Forms.AnchorStyles)
    Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.btnCancel.Location = New System.Drawing.Point(180, 328)
    Me.btnCancel.Name = "btnCancel"
    Me.btnCancel.Size = New System.Drawing.Size(76, 32)
    Me.btnCancel.TabIndex = 3
    Me.btnCancel.Text = "Annulla"
    '
    'UILibraryChoicer
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(552, 364)
    Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnCancel, Me.btnNoImage, Me.btnApply, Me.libChoicer})
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
    Me.Name = "UILibraryChoicer"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Libreria dei Simboli"
    Me.ResumeLayout(False)

  End Sub

End Class
