Namespace Client.UserInterfaces
Partial Class UIRunTimeDigitalIconProperties
    Inherits UIRunTimeIconProperties

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents panData As System.Windows.Forms.Panel
    Friend WithEvents lblStatus As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UIRunTimeDigitalIconProperties))
    Me.panData = New System.Windows.Forms.Panel
    Me.btnModifyStatus = New System.Windows.Forms.Button
    Me.lblModifyStatus = New System.Windows.Forms.Label
    Me.lblStatus = New System.Windows.Forms.Label
    Me.panButtons.SuspendLayout()
    Me.panData.SuspendLayout()
    Me.SuspendLayout()
    '
    'iml
    '
    Global.CalvoRix.Utility.BlankImages.Fill(Me.iml)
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
    'panButtons
    '
    Me.panButtons.Location = New System.Drawing.Point(0, 139)
    '
    'panData
    '
    Me.panData.Controls.Add(Me.btnModifyStatus)
    Me.panData.Controls.Add(Me.lblModifyStatus)
    Me.panData.Controls.Add(Me.lblStatus)
    Me.panData.Location = New System.Drawing.Point(9, 84)
    Me.panData.Name = "panData"
    Me.panData.Size = New System.Drawing.Size(331, 48)
    Me.panData.TabIndex = 3
    '
    'btnModifyStatus
    '
    Me.btnModifyStatus.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.btnModifyStatus.Location = New System.Drawing.Point(8, 12)
    Me.btnModifyStatus.Name = "btnModifyStatus"
    Me.btnModifyStatus.Size = New System.Drawing.Size(28, 24)
    Me.btnModifyStatus.TabIndex = 4
    '
    'lblModifyStatus
    '
    Me.lblModifyStatus.Location = New System.Drawing.Point(40, 12)
    Me.lblModifyStatus.Name = "lblModifyStatus"
    Me.lblModifyStatus.Size = New System.Drawing.Size(268, 23)
    Me.lblModifyStatus.TabIndex = 0
    Me.lblModifyStatus.Text = "ON"
    Me.lblModifyStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'lblStatus
    '
    Me.lblStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblStatus.Location = New System.Drawing.Point(8, 12)
    Me.lblStatus.Name = "lblStatus"
    Me.lblStatus.Size = New System.Drawing.Size(300, 24)
    Me.lblStatus.TabIndex = 2
    Me.lblStatus.Text = "Valore"
    Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'UIRunTimeDigitalIconProperties
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(347, 182)
    Me.Controls.Add(Me.panData)
    Me.Name = "UIRunTimeDigitalIconProperties"
    Me.Controls.SetChildIndex(Me.panButtons, 0)
    Me.Controls.SetChildIndex(Me.panData, 0)
    Me.panButtons.ResumeLayout(False)
    Me.panData.ResumeLayout(False)
    Me.ResumeLayout(False)
    Me.PerformLayout()

End Sub
    Friend WithEvents lblModifyStatus As System.Windows.Forms.Label
    Protected WithEvents btnModifyStatus As System.Windows.Forms.Button
    End Class
End Namespace
