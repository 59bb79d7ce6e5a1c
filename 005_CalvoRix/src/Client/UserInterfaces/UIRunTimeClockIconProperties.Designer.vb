Namespace Client.UserInterfaces
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UIRunTimeClockIconProperties
    Inherits UIRunTimeIconProperties

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents panData As System.Windows.Forms.Panel
    Friend WithEvents lblTime As System.Windows.Forms.Label
    Friend WithEvents panTime As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents panDate As System.Windows.Forms.Panel
    Friend WithEvents lblDayOfWeek As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtHours As CalvoRix.Lib.CalvoRixNumericLinkBox
    Friend WithEvents txtMinutes As CalvoRix.Lib.CalvoRixNumericLinkBox
    Friend WithEvents txtDays As CalvoRix.Lib.CalvoRixNumericLinkBox
    Friend WithEvents txtMonth As CalvoRix.Lib.CalvoRixNumericLinkBox
    Friend WithEvents txtYear As CalvoRix.Lib.CalvoRixNumericLinkBox
    Protected WithEvents btnPCClock As System.Windows.Forms.Button

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UIRunTimeClockIconProperties))
        Me.panData = New System.Windows.Forms.Panel
        Me.lblDate = New System.Windows.Forms.Label
        Me.panDate = New System.Windows.Forms.Panel
        Me.txtYear = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.txtMonth = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblDayOfWeek = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtDays = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.lblTime = New System.Windows.Forms.Label
        Me.panTime = New System.Windows.Forms.Panel
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtMinutes = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.txtHours = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.btnPCClock = New System.Windows.Forms.Button
        Me.panButtons.SuspendLayout()
        Me.panData.SuspendLayout()
        Me.panDate.SuspendLayout()
        Me.panTime.SuspendLayout()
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
        Me.iml.Images.SetKeyName(9, "")
        '
        'panButtons
        '
        Me.panButtons.Controls.Add(Me.btnPCClock)
        Me.panButtons.Location = New System.Drawing.Point(0, 124)
        Me.panButtons.Controls.SetChildIndex(Me.btnReset, 0)
        Me.panButtons.Controls.SetChildIndex(Me.btnPCClock, 0)
        Me.panButtons.Controls.SetChildIndex(Me.btnModify, 0)
        Me.panButtons.Controls.SetChildIndex(Me.btnWrite, 0)
        Me.panButtons.Controls.SetChildIndex(Me.btnCancel, 0)
        Me.panButtons.Controls.SetChildIndex(Me.btnExit, 0)
        Me.panButtons.Controls.SetChildIndex(Me.btnGraph, 0)
        Me.panButtons.Controls.SetChildIndex(Me.btnDetails, 0)
        Me.panButtons.Controls.SetChildIndex(Me.btnKeyboard, 0)
        '
        'panData
        '
        Me.panData.Controls.Add(Me.lblDate)
        Me.panData.Controls.Add(Me.panDate)
        Me.panData.Controls.Add(Me.lblTime)
        Me.panData.Controls.Add(Me.panTime)
        Me.panData.Location = New System.Drawing.Point(8, 88)
        Me.panData.Name = "panData"
        Me.panData.Size = New System.Drawing.Size(320, 32)
        Me.panData.TabIndex = 5
        '
        'lblDate
        '
        Me.lblDate.BackColor = System.Drawing.SystemColors.Control
        Me.lblDate.Location = New System.Drawing.Point(128, 8)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(28, 12)
        Me.lblDate.TabIndex = 8
        Me.lblDate.Text = "Data"
        '
        'panDate
        '
        Me.panDate.BackColor = System.Drawing.Color.White
        Me.panDate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panDate.Controls.Add(Me.txtYear)
        Me.panDate.Controls.Add(Me.txtMonth)
        Me.panDate.Controls.Add(Me.Label1)
        Me.panDate.Controls.Add(Me.lblDayOfWeek)
        Me.panDate.Controls.Add(Me.Label4)
        Me.panDate.Controls.Add(Me.txtDays)
        Me.panDate.Location = New System.Drawing.Point(168, 8)
        Me.panDate.Name = "panDate"
        Me.panDate.Size = New System.Drawing.Size(142, 16)
        Me.panDate.TabIndex = 7
        '
        'txtYear
        '
        Me.txtYear.BackColor = System.Drawing.Color.White
        Me.txtYear.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtYear.Digits = 4
        Me.txtYear.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Base10
        Me.txtYear.Location = New System.Drawing.Point(41, 0)
        Me.txtYear.MaxLength = 4
        Me.txtYear.MaxValue = 9999
        Me.txtYear.MinValue = 0
        Me.txtYear.Name = "txtYear"
        Me.txtYear.Size = New System.Drawing.Size(31, 13)
        Me.txtYear.TabIndex = 13
        Me.txtYear.Text = "2000"
        Me.txtYear.Value = 2000
        '
        'txtMonth
        '
        Me.txtMonth.BackColor = System.Drawing.Color.White
        Me.txtMonth.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtMonth.Digits = 2
        Me.txtMonth.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Base10
        Me.txtMonth.Location = New System.Drawing.Point(22, 0)
        Me.txtMonth.MaxLength = 2
        Me.txtMonth.MaxValue = 12
        Me.txtMonth.MinValue = 0
        Me.txtMonth.Name = "txtMonth"
        Me.txtMonth.Size = New System.Drawing.Size(16, 13)
        Me.txtMonth.TabIndex = 12
        Me.txtMonth.Text = "12"
        Me.txtMonth.Value = 12
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(36, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(8, 12)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "-"
        '
        'lblDayOfWeek
        '
        Me.lblDayOfWeek.BackColor = System.Drawing.Color.White
        Me.lblDayOfWeek.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblDayOfWeek.Location = New System.Drawing.Point(72, -2)
        Me.lblDayOfWeek.Name = "lblDayOfWeek"
        Me.lblDayOfWeek.Size = New System.Drawing.Size(70, 17)
        Me.lblDayOfWeek.TabIndex = 5
        Me.lblDayOfWeek.Text = "Lunedì"
        Me.lblDayOfWeek.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(14, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(8, 12)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "-"
        '
        'txtDays
        '
        Me.txtDays.BackColor = System.Drawing.Color.White
        Me.txtDays.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDays.Digits = 2
        Me.txtDays.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Base10
        Me.txtDays.Location = New System.Drawing.Point(1, 0)
        Me.txtDays.MaxLength = 2
        Me.txtDays.MaxValue = 31
        Me.txtDays.MinValue = 0
        Me.txtDays.Name = "txtDays"
        Me.txtDays.Size = New System.Drawing.Size(16, 13)
        Me.txtDays.TabIndex = 11
        Me.txtDays.Text = "12"
        Me.txtDays.Value = 12
        '
        'lblTime
        '
        Me.lblTime.Location = New System.Drawing.Point(8, 8)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(28, 12)
        Me.lblTime.TabIndex = 6
        Me.lblTime.Text = "Ora"
        '
        'panTime
        '
        Me.panTime.BackColor = System.Drawing.Color.White
        Me.panTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panTime.Controls.Add(Me.Label2)
        Me.panTime.Controls.Add(Me.txtMinutes)
        Me.panTime.Controls.Add(Me.txtHours)
        Me.panTime.Location = New System.Drawing.Point(40, 8)
        Me.panTime.Name = "panTime"
        Me.panTime.Size = New System.Drawing.Size(40, 16)
        Me.panTime.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(14, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(8, 12)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = ":"
        '
        'txtMinutes
        '
        Me.txtMinutes.BackColor = System.Drawing.Color.White
        Me.txtMinutes.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtMinutes.Digits = 2
        Me.txtMinutes.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Base10
        Me.txtMinutes.Location = New System.Drawing.Point(21, 0)
        Me.txtMinutes.MaxLength = 2
        Me.txtMinutes.MaxValue = 59
        Me.txtMinutes.MinValue = 0
        Me.txtMinutes.Name = "txtMinutes"
        Me.txtMinutes.Size = New System.Drawing.Size(16, 13)
        Me.txtMinutes.TabIndex = 10
        Me.txtMinutes.Text = "12"
        Me.txtMinutes.Value = 12
        '
        'txtHours
        '
        Me.txtHours.BackColor = System.Drawing.Color.White
        Me.txtHours.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtHours.Digits = 2
        Me.txtHours.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Base10
        Me.txtHours.Location = New System.Drawing.Point(1, 0)
        Me.txtHours.MaxLength = 2
        Me.txtHours.MaxValue = 23
        Me.txtHours.MinValue = 0
        Me.txtHours.Name = "txtHours"
        Me.txtHours.Size = New System.Drawing.Size(16, 13)
        Me.txtHours.TabIndex = 9
        Me.txtHours.Text = "12"
        Me.txtHours.Value = 12
        '
        'btnPCClock
        '
        Me.btnPCClock.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnPCClock.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnPCClock.ImageList = Me.iml
        Me.btnPCClock.Location = New System.Drawing.Point(147, 5)
        Me.btnPCClock.Name = "btnPCClock"
        Me.btnPCClock.Size = New System.Drawing.Size(66, 32)
        Me.btnPCClock.TabIndex = 6
        Me.btnPCClock.Text = "Sincro PC"
        Me.btnPCClock.Visible = False
        '
        'UIRunTimeClockIconProperties
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(347, 167)
        Me.Controls.Add(Me.panData)
        Me.Name = "UIRunTimeClockIconProperties"
        Me.Controls.SetChildIndex(Me.panButtons, 0)
        Me.Controls.SetChildIndex(Me.panData, 0)
        Me.panButtons.ResumeLayout(False)
        Me.panData.ResumeLayout(False)
        Me.panDate.ResumeLayout(False)
        Me.panDate.PerformLayout()
        Me.panTime.ResumeLayout(False)
        Me.panTime.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
