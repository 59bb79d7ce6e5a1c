Namespace Client.UserInterfaces
Partial Class UIRunTimeDataLoggerIconProperties
    Inherits CalvoRix.Client.UserInterfaces.UIRunTimeIconProperties

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lblTrack1 As System.Windows.Forms.Label
    Friend WithEvents cmbTrack1 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbTrack2 As System.Windows.Forms.ComboBox
    Friend WithEvents lblTrack2 As System.Windows.Forms.Label
    Friend WithEvents cmbTrack3 As System.Windows.Forms.ComboBox
    Friend WithEvents lblTrack3 As System.Windows.Forms.Label
    Friend WithEvents cmbTrack4 As System.Windows.Forms.ComboBox
    Friend WithEvents lblTrack4 As System.Windows.Forms.Label
    Friend WithEvents cmbTrack5 As System.Windows.Forms.ComboBox
    Friend WithEvents lblTrack5 As System.Windows.Forms.Label
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UIRunTimeDataLoggerIconProperties))
        Me.lblTrack1 = New System.Windows.Forms.Label
        Me.cmbTrack1 = New System.Windows.Forms.ComboBox
        Me.cmbTrack2 = New System.Windows.Forms.ComboBox
        Me.lblTrack2 = New System.Windows.Forms.Label
        Me.cmbTrack3 = New System.Windows.Forms.ComboBox
        Me.lblTrack3 = New System.Windows.Forms.Label
        Me.cmbTrack4 = New System.Windows.Forms.ComboBox
        Me.lblTrack4 = New System.Windows.Forms.Label
        Me.cmbTrack5 = New System.Windows.Forms.ComboBox
        Me.lblTrack5 = New System.Windows.Forms.Label
        Me.panButtons.SuspendLayout()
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
        'btnGraph
        '
        Me.btnGraph.Visible = True
        '
        'btnWrite
        '
        Me.btnWrite.Visible = False
        '
        'btnReset
        '
        Me.btnReset.Visible = True
        '
        'btnDetails
        '
        Me.btnDetails.Visible = False
        '
        'panButtons
        '
        Me.panButtons.Location = New System.Drawing.Point(0, 301)
        '
        'lblTrack1
        '
        Me.lblTrack1.Location = New System.Drawing.Point(5, 105)
        Me.lblTrack1.Name = "lblTrack1"
        Me.lblTrack1.Size = New System.Drawing.Size(64, 20)
        Me.lblTrack1.TabIndex = 18
        Me.lblTrack1.Text = "Traccia 1"
        Me.lblTrack1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbTrack1
        '
        Me.cmbTrack1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTrack1.FormattingEnabled = True
        Me.cmbTrack1.Location = New System.Drawing.Point(65, 105)
        Me.cmbTrack1.Name = "cmbTrack1"
        Me.cmbTrack1.Size = New System.Drawing.Size(275, 21)
        Me.cmbTrack1.TabIndex = 19
        '
        'cmbTrack2
        '
        Me.cmbTrack2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTrack2.FormattingEnabled = True
        Me.cmbTrack2.Location = New System.Drawing.Point(65, 144)
        Me.cmbTrack2.Name = "cmbTrack2"
        Me.cmbTrack2.Size = New System.Drawing.Size(275, 21)
        Me.cmbTrack2.TabIndex = 21
        '
        'lblTrack2
        '
        Me.lblTrack2.Location = New System.Drawing.Point(5, 144)
        Me.lblTrack2.Name = "lblTrack2"
        Me.lblTrack2.Size = New System.Drawing.Size(64, 20)
        Me.lblTrack2.TabIndex = 20
        Me.lblTrack2.Text = "Traccia 2"
        Me.lblTrack2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbTrack3
        '
        Me.cmbTrack3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTrack3.FormattingEnabled = True
        Me.cmbTrack3.Location = New System.Drawing.Point(66, 184)
        Me.cmbTrack3.Name = "cmbTrack3"
        Me.cmbTrack3.Size = New System.Drawing.Size(275, 21)
        Me.cmbTrack3.TabIndex = 23
        '
        'lblTrack3
        '
        Me.lblTrack3.Location = New System.Drawing.Point(5, 183)
        Me.lblTrack3.Name = "lblTrack3"
        Me.lblTrack3.Size = New System.Drawing.Size(64, 20)
        Me.lblTrack3.TabIndex = 22
        Me.lblTrack3.Text = "Traccia 3"
        Me.lblTrack3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbTrack4
        '
        Me.cmbTrack4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTrack4.FormattingEnabled = True
        Me.cmbTrack4.Location = New System.Drawing.Point(66, 223)
        Me.cmbTrack4.Name = "cmbTrack4"
        Me.cmbTrack4.Size = New System.Drawing.Size(275, 21)
        Me.cmbTrack4.TabIndex = 25
        '
        'lblTrack4
        '
        Me.lblTrack4.Location = New System.Drawing.Point(5, 223)
        Me.lblTrack4.Name = "lblTrack4"
        Me.lblTrack4.Size = New System.Drawing.Size(64, 20)
        Me.lblTrack4.TabIndex = 24
        Me.lblTrack4.Text = "Traccia 4"
        Me.lblTrack4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbTrack5
        '
        Me.cmbTrack5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTrack5.FormattingEnabled = True
        Me.cmbTrack5.Location = New System.Drawing.Point(66, 265)
        Me.cmbTrack5.Name = "cmbTrack5"
        Me.cmbTrack5.Size = New System.Drawing.Size(275, 21)
        Me.cmbTrack5.TabIndex = 27
        '
        'lblTrack5
        '
        Me.lblTrack5.Location = New System.Drawing.Point(5, 265)
        Me.lblTrack5.Name = "lblTrack5"
        Me.lblTrack5.Size = New System.Drawing.Size(64, 20)
        Me.lblTrack5.TabIndex = 26
        Me.lblTrack5.Text = "Traccia 5"
        Me.lblTrack5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'UIRunTimeDataLoggerIconProperties
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(347, 344)
        Me.Controls.Add(Me.cmbTrack5)
        Me.Controls.Add(Me.lblTrack5)
        Me.Controls.Add(Me.cmbTrack4)
        Me.Controls.Add(Me.lblTrack4)
        Me.Controls.Add(Me.cmbTrack3)
        Me.Controls.Add(Me.lblTrack3)
        Me.Controls.Add(Me.cmbTrack2)
        Me.Controls.Add(Me.lblTrack2)
        Me.Controls.Add(Me.cmbTrack1)
        Me.Controls.Add(Me.lblTrack1)
        Me.Name = "UIRunTimeDataLoggerIconProperties"
        Me.Text = "Data Logger"
        Me.Controls.SetChildIndex(Me.panButtons, 0)
        Me.Controls.SetChildIndex(Me.lblTrack1, 0)
        Me.Controls.SetChildIndex(Me.cmbTrack1, 0)
        Me.Controls.SetChildIndex(Me.lblTrack2, 0)
        Me.Controls.SetChildIndex(Me.cmbTrack2, 0)
        Me.Controls.SetChildIndex(Me.lblTrack3, 0)
        Me.Controls.SetChildIndex(Me.cmbTrack3, 0)
        Me.Controls.SetChildIndex(Me.lblTrack4, 0)
        Me.Controls.SetChildIndex(Me.cmbTrack4, 0)
        Me.Controls.SetChildIndex(Me.lblTrack5, 0)
        Me.Controls.SetChildIndex(Me.cmbTrack5, 0)
        Me.panButtons.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
