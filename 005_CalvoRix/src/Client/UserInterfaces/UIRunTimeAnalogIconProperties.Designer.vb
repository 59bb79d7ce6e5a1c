Namespace Client.UserInterfaces
    Partial Class UIRunTimeAnalogIconProperties
        Inherits UIRunTimeIconProperties

#Region " Windows Form Designer generated code "

        'Form overrides dispose to clean up the component list.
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
        Friend WithEvents panData As System.Windows.Forms.Panel
        Friend WithEvents txtValue As CalvoRix.Lib.CalvoRixDigitalNumber
        Friend WithEvents lblUM As System.Windows.Forms.Label
        Friend WithEvents lblValue As System.Windows.Forms.Label

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UIRunTimeAnalogIconProperties))
            Me.panData = New System.Windows.Forms.Panel
            Me.lblValue = New System.Windows.Forms.Label
            Me.txtValue = New CalvoRix.Lib.CalvoRixDigitalNumber
            Me.lblUM = New System.Windows.Forms.Label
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
            Me.panButtons.Location = New System.Drawing.Point(0, 136)
            Me.panButtons.Size = New System.Drawing.Size(344, 43)
            '
            'panData
            '
            Me.panData.Controls.Add(Me.lblValue)
            Me.panData.Controls.Add(Me.txtValue)
            Me.panData.Controls.Add(Me.lblUM)
            Me.panData.Location = New System.Drawing.Point(8, 88)
            Me.panData.Name = "panData"
            Me.panData.Size = New System.Drawing.Size(332, 44)
            Me.panData.TabIndex = 2
            '
            'lblValue
            '
            Me.lblValue.Location = New System.Drawing.Point(8, 11)
            Me.lblValue.Name = "lblValue"
            Me.lblValue.Size = New System.Drawing.Size(152, 20)
            Me.lblValue.TabIndex = 2
            Me.lblValue.Text = "Valore"
            Me.lblValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'txtValue
            '
            Me.txtValue.Digits = 0
            Me.txtValue.Location = New System.Drawing.Point(186, 12)
            Me.txtValue.Name = "txtValue"
            Me.txtValue.Signed = False
            Me.txtValue.Size = New System.Drawing.Size(96, 20)
            Me.txtValue.TabIndex = 0
            Me.txtValue.Text = "0"
            Me.txtValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
            Me.txtValue.Value = 0
            '
            'lblUM
            '
            Me.lblUM.Location = New System.Drawing.Point(282, 12)
            Me.lblUM.Name = "lblUM"
            Me.lblUM.Size = New System.Drawing.Size(44, 20)
            Me.lblUM.TabIndex = 1
            Me.lblUM.Text = "°C"
            Me.lblUM.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'UIRunTimeAnalogIconProperties
            '
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.ClientSize = New System.Drawing.Size(344, 179)
            Me.Controls.Add(Me.panData)
            Me.Name = "UIRunTimeAnalogIconProperties"
            Me.Controls.SetChildIndex(Me.panButtons, 0)
            Me.Controls.SetChildIndex(Me.panData, 0)
            Me.panButtons.ResumeLayout(False)
            Me.panData.ResumeLayout(False)
            Me.panData.PerformLayout()
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub

#End Region

    End Class
End Namespace
