<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WeekProgram
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents panBands As System.Windows.Forms.Panel
    Friend WithEvents ScrollBar As System.Windows.Forms.HScrollBar
    Friend WithEvents lblOnOff As System.Windows.Forms.Label
    Friend WithEvents panStatus As System.Windows.Forms.Panel
    Friend WithEvents lblMonday As System.Windows.Forms.Label
    Friend WithEvents lblWeekProgram As System.Windows.Forms.Label
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents tlt As System.Windows.Forms.ToolTip
    Friend WithEvents lblSunday As System.Windows.Forms.Label
    Friend WithEvents lblSaturday As System.Windows.Forms.Label
    Friend WithEvents lblFriday As System.Windows.Forms.Label
    Friend WithEvents lblThrusday As System.Windows.Forms.Label
    Friend WithEvents lblWednesday As System.Windows.Forms.Label
    Friend WithEvents lblTuesday As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblDay As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.panStatus = New System.Windows.Forms.Panel()
        Me.lblDay = New System.Windows.Forms.Label()
        Me.lblWeekProgram = New System.Windows.Forms.Label()
        Me.lblSunday = New System.Windows.Forms.Label()
        Me.lblSaturday = New System.Windows.Forms.Label()
        Me.lblFriday = New System.Windows.Forms.Label()
        Me.lblThrusday = New System.Windows.Forms.Label()
        Me.lblWednesday = New System.Windows.Forms.Label()
        Me.lblTuesday = New System.Windows.Forms.Label()
        Me.lblMonday = New System.Windows.Forms.Label()
        Me.panBands = New System.Windows.Forms.Panel()
        Me.ScrollBar = New System.Windows.Forms.HScrollBar()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.lblOnOff = New System.Windows.Forms.Label()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.tlt = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'panStatus
        '
        Me.panStatus.BackColor = System.Drawing.SystemColors.Control
        Me.panStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panStatus.Location = New System.Drawing.Point(76, 52)
        Me.panStatus.Name = "panStatus"
        Me.panStatus.Size = New System.Drawing.Size(46, 113)
        Me.panStatus.TabIndex = 1
        '
        'lblDay
        '
        Me.lblDay.BackColor = System.Drawing.Color.White
        Me.lblDay.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblDay.ForeColor = System.Drawing.Color.Black
        Me.lblDay.Location = New System.Drawing.Point(2, 22)
        Me.lblDay.Name = "lblDay"
        Me.lblDay.Size = New System.Drawing.Size(75, 31)
        Me.lblDay.TabIndex = 4
        Me.lblDay.Text = "Giorno"
        Me.lblDay.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblWeekProgram
        '
        Me.lblWeekProgram.BackColor = System.Drawing.Color.Navy
        Me.lblWeekProgram.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblWeekProgram.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWeekProgram.ForeColor = System.Drawing.Color.White
        Me.lblWeekProgram.Location = New System.Drawing.Point(2, 2)
        Me.lblWeekProgram.Name = "lblWeekProgram"
        Me.lblWeekProgram.Size = New System.Drawing.Size(447, 18)
        Me.lblWeekProgram.TabIndex = 3
        Me.lblWeekProgram.Text = "PROGRAMMA SETTIMANALE"
        Me.lblWeekProgram.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.tlt.SetToolTip(Me.lblWeekProgram, "Programma settimanale. Qui vengono definite le fasce orarie di attivazione e disa" & _
                "ttivazione del programma.")
        '
        'lblSunday
        '
        Me.lblSunday.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblSunday.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSunday.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSunday.ForeColor = System.Drawing.Color.Red
        Me.lblSunday.Location = New System.Drawing.Point(2, 148)
        Me.lblSunday.Name = "lblSunday"
        Me.lblSunday.Size = New System.Drawing.Size(75, 17)
        Me.lblSunday.TabIndex = 11
        Me.lblSunday.Text = "Domenica"
        Me.lblSunday.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSaturday
        '
        Me.lblSaturday.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblSaturday.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSaturday.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSaturday.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblSaturday.Location = New System.Drawing.Point(2, 132)
        Me.lblSaturday.Name = "lblSaturday"
        Me.lblSaturday.Size = New System.Drawing.Size(75, 17)
        Me.lblSaturday.TabIndex = 10
        Me.lblSaturday.Text = "Sabato"
        Me.lblSaturday.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFriday
        '
        Me.lblFriday.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblFriday.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblFriday.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFriday.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblFriday.Location = New System.Drawing.Point(2, 116)
        Me.lblFriday.Name = "lblFriday"
        Me.lblFriday.Size = New System.Drawing.Size(75, 17)
        Me.lblFriday.TabIndex = 9
        Me.lblFriday.Text = "Venerdì"
        Me.lblFriday.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblThrusday
        '
        Me.lblThrusday.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblThrusday.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblThrusday.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblThrusday.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblThrusday.Location = New System.Drawing.Point(2, 100)
        Me.lblThrusday.Name = "lblThrusday"
        Me.lblThrusday.Size = New System.Drawing.Size(75, 17)
        Me.lblThrusday.TabIndex = 8
        Me.lblThrusday.Text = "Giovedì"
        Me.lblThrusday.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblWednesday
        '
        Me.lblWednesday.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblWednesday.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblWednesday.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWednesday.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblWednesday.Location = New System.Drawing.Point(2, 84)
        Me.lblWednesday.Name = "lblWednesday"
        Me.lblWednesday.Size = New System.Drawing.Size(75, 18)
        Me.lblWednesday.TabIndex = 7
        Me.lblWednesday.Text = "Mercoledì"
        Me.lblWednesday.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTuesday
        '
        Me.lblTuesday.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTuesday.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTuesday.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTuesday.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTuesday.Location = New System.Drawing.Point(2, 68)
        Me.lblTuesday.Name = "lblTuesday"
        Me.lblTuesday.Size = New System.Drawing.Size(75, 17)
        Me.lblTuesday.TabIndex = 6
        Me.lblTuesday.Text = "Martedì"
        Me.lblTuesday.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblMonday
        '
        Me.lblMonday.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblMonday.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMonday.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMonday.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblMonday.Location = New System.Drawing.Point(2, 52)
        Me.lblMonday.Name = "lblMonday"
        Me.lblMonday.Size = New System.Drawing.Size(75, 17)
        Me.lblMonday.TabIndex = 5
        Me.lblMonday.Text = "Lunedì"
        Me.lblMonday.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'panBands
        '
        Me.panBands.Location = New System.Drawing.Point(123, 22)
        Me.panBands.Name = "panBands"
        Me.panBands.Size = New System.Drawing.Size(328, 143)
        Me.panBands.TabIndex = 0
        '
        'ScrollBar
        '
        Me.ScrollBar.LargeChange = 1
        Me.ScrollBar.Location = New System.Drawing.Point(153, 165)
        Me.ScrollBar.Name = "ScrollBar"
        Me.ScrollBar.Size = New System.Drawing.Size(298, 17)
        Me.ScrollBar.TabIndex = 2
        '
        'lblStatus
        '
        Me.lblStatus.BackColor = System.Drawing.Color.White
        Me.lblStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblStatus.ForeColor = System.Drawing.Color.Black
        Me.lblStatus.Location = New System.Drawing.Point(76, 22)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(46, 16)
        Me.lblStatus.TabIndex = 12
        Me.lblStatus.Text = "Stato"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblOnOff
        '
        Me.lblOnOff.BackColor = System.Drawing.Color.White
        Me.lblOnOff.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblOnOff.ForeColor = System.Drawing.Color.Black
        Me.lblOnOff.Location = New System.Drawing.Point(76, 37)
        Me.lblOnOff.Name = "lblOnOff"
        Me.lblOnOff.Size = New System.Drawing.Size(46, 16)
        Me.lblOnOff.TabIndex = 13
        Me.lblOnOff.Text = "On/Off"
        Me.lblOnOff.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnAdd
        '
        Me.btnAdd.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnAdd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAdd.Location = New System.Drawing.Point(123, 165)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(16, 17)
        Me.btnAdd.TabIndex = 14
        Me.btnAdd.Text = "+"
        Me.tlt.SetToolTip(Me.btnAdd, "Aggiunge una fascia oraria settimanale.")
        '
        'btnRemove
        '
        Me.btnRemove.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRemove.Location = New System.Drawing.Point(138, 165)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(16, 17)
        Me.btnRemove.TabIndex = 15
        Me.btnRemove.Text = "-"
        Me.tlt.SetToolTip(Me.btnRemove, "Rimuove una fascia oraria settimanale.")
        '
        'WeekProgram
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblDay, Me.ScrollBar, Me.lblOnOff, Me.lblStatus, Me.panBands, Me.lblWeekProgram, Me.lblSunday, Me.lblSaturday, Me.lblFriday, Me.lblThrusday, Me.lblWednesday, Me.lblTuesday, Me.lblMonday, Me.btnRemove, Me.btnAdd, Me.panStatus})
        Me.Name = "WeekProgram"
        Me.Size = New System.Drawing.Size(455, 186)
        Me.ResumeLayout(False)

    End Sub

End Class
