Namespace Client.UserInterfaces
Partial Public Class UITagProperties
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.tab = New System.Windows.Forms.TabControl
        Me.tabGeneral = New System.Windows.Forms.TabPage
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.txtName = New CalvoRix.Lib.CalvoRixTextBox
        Me.lblDescription = New System.Windows.Forms.Label
        Me.lblName = New System.Windows.Forms.Label
        Me.tabAccess = New System.Windows.Forms.TabPage
        Me.txtUpdateEvery = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.lblUpdateEvery = New System.Windows.Forms.Label
        Me.chkPasswordRequired = New System.Windows.Forms.CheckBox
        Me.cmbAccessType = New System.Windows.Forms.ComboBox
        Me.lblBackgroundImage = New System.Windows.Forms.Label
        Me.chkReadOnly = New System.Windows.Forms.CheckBox
        Me.TabExtendedSource = New System.Windows.Forms.TabPage
        Me.lblMode = New System.Windows.Forms.Label
        Me.cmbMode = New System.Windows.Forms.ComboBox
        Me.cmbOutputBit = New System.Windows.Forms.ComboBox
        Me.lblOutputBit = New System.Windows.Forms.Label
        Me.lblProgramBuffer = New System.Windows.Forms.Label
        Me.lblOutputAddress = New System.Windows.Forms.Label
        Me.cmbNumberOfBit = New System.Windows.Forms.ComboBox
        Me.lblNumberOfBit = New System.Windows.Forms.Label
        Me.txtProgramBuffer = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.txtOutputAddress = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.TabSource = New System.Windows.Forms.TabPage
        Me.txtMaxValue = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.txtMinValue = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.lblMaxValue = New System.Windows.Forms.Label
        Me.lblMinValue = New System.Windows.Forms.Label
        Me.chkLH = New System.Windows.Forms.CheckBox
        Me.chkSigned = New System.Windows.Forms.CheckBox
        Me.cmbBytesNumber = New System.Windows.Forms.ComboBox
        Me.lblChannel = New System.Windows.Forms.Label
        Me.lblInvFormula = New System.Windows.Forms.Label
        Me.lblFormula = New System.Windows.Forms.Label
        Me.lblBytesNumber = New System.Windows.Forms.Label
        Me.lblFromAddress = New System.Windows.Forms.Label
        Me.lblHeader = New System.Windows.Forms.Label
        Me.txtChannel = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.txtFromAddress = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.txtHeader = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.txtInvFormula = New CalvoRix.Lib.CalvoRixTextBox
        Me.txtFormula = New CalvoRix.Lib.CalvoRixTextBox
        Me.TabPIDSource = New System.Windows.Forms.TabPage
        Me.txtOutput4 = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.txtOutput3 = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.txtOutput2 = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.cmbBitOut4 = New System.Windows.Forms.ComboBox
        Me.cmbBitOut3 = New System.Windows.Forms.ComboBox
        Me.cmbBitOut2 = New System.Windows.Forms.ComboBox
        Me.cmbRegOnOffType = New System.Windows.Forms.ComboBox
        Me.lblPIDLoop = New System.Windows.Forms.Label
        Me.cmbPIDLoop = New System.Windows.Forms.ComboBox
        Me.cmbPIDAMWriteBit = New System.Windows.Forms.ComboBox
        Me.lblPIDAMWriteBit = New System.Windows.Forms.Label
        Me.lblPIDAMAddress = New System.Windows.Forms.Label
        Me.lblPIDSetPointAddress = New System.Windows.Forms.Label
        Me.chkPIDCorrect = New System.Windows.Forms.CheckBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.cmbPIDCorrectBit = New System.Windows.Forms.ComboBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.cmbPIDEBit = New System.Windows.Forms.ComboBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.cmbPIDAMBit = New System.Windows.Forms.ComboBox
        Me.lblBitAM = New System.Windows.Forms.Label
        Me.cmbPIDDIBit = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.lblAMECorrect = New System.Windows.Forms.Label
        Me.lblPIDType = New System.Windows.Forms.Label
        Me.cmbPIDType = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblBitOut = New System.Windows.Forms.Label
        Me.cmbBitOut1 = New System.Windows.Forms.ComboBox
        Me.txtPIDAMAddress = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.txtPIDSetPointAddress = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.txtPIDWorkBufferAddress = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.txtPIDDIAddress = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.txtPIDAMECorrectAddress = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.txtPIDOutputAddress = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.txtPIDInputAddress = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.tabOPC = New System.Windows.Forms.TabPage
        Me.btnOPCBrowser = New System.Windows.Forms.Button
        Me.Label17 = New System.Windows.Forms.Label
        Me.txtOPCItem = New CalvoRix.Lib.CalvoRixTextBox
        Me.tabCompensatorSource = New System.Windows.Forms.TabPage
        Me.txtOutFormula = New CalvoRix.Lib.CalvoRixTextBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.txtCompensatorSetPointAddress = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.txtCompensatorOutputAddress = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.txtCompensatorInputAddress = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.tabAllarms = New System.Windows.Forms.TabPage
        Me.chkEmailNotify = New System.Windows.Forms.CheckBox
        Me.chkSMSNotify = New System.Windows.Forms.CheckBox
        Me.chkThrowAllarm = New System.Windows.Forms.CheckBox
        Me.chkReport = New System.Windows.Forms.CheckBox
        Me.chkTrend = New System.Windows.Forms.CheckBox
        Me.chkAllarm = New System.Windows.Forms.CheckBox
        Me.lblAllarmThresholdMaxValue = New System.Windows.Forms.Label
        Me.lblAllarmThresholdMinValue = New System.Windows.Forms.Label
        Me.lblWarningThresholdMaxValue = New System.Windows.Forms.Label
        Me.lblWarningThresholdMinValue = New System.Windows.Forms.Label
        Me.txtAllarmThresholdMaxValue = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.txtAllarmThresholdMinValue = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.txtWarningThresholdMaxValue = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.txtWarningThresholdMinValue = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.tabDataLogger = New System.Windows.Forms.TabPage
        Me.chkIsDateTime = New System.Windows.Forms.CheckBox
        Me.Label25 = New System.Windows.Forms.Label
        Me.txtDLSamplingTime = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.Label24 = New System.Windows.Forms.Label
        Me.txtDLSize = New CalvoRix.Lib.CalvoRixDigitalNumber
        Me.txtDLData = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.Label23 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label22 = New System.Windows.Forms.Label
        Me.txtDLChannel = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.txtDLHeader = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.txtDLWKBBuffer = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.btnRemoveTrack = New System.Windows.Forms.Button
        Me.btnAddTrack = New System.Windows.Forms.Button
        Me.lstTracks = New System.Windows.Forms.ListBox
        Me.grpTrack = New System.Windows.Forms.GroupBox
        Me.chkIsPointer = New System.Windows.Forms.CheckBox
        Me.txtTrackPointer = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.cmbTrackType = New System.Windows.Forms.ComboBox
        Me.txtTrackRemark = New CalvoRix.Lib.CalvoRixTextBox
        Me.txtTrackName = New CalvoRix.Lib.CalvoRixTextBox
        Me.txtTrackFormula = New CalvoRix.Lib.CalvoRixTextBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.txtTrackEU = New CalvoRix.Lib.CalvoRixTextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.txtTrackFormat = New CalvoRix.Lib.CalvoRixTextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnApply = New System.Windows.Forms.Button
        Me.tlt = New System.Windows.Forms.ToolTip(Me.components)
        Me.Hlp = New System.Windows.Forms.HelpProvider
        Me.btnKeyboard = New System.Windows.Forms.Button
        Me.txtDLReset = New CalvoRix.Lib.CalvoRixNumericLinkBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.cmbDLResetBit = New System.Windows.Forms.ComboBox
        Me.tab.SuspendLayout()
        Me.tabGeneral.SuspendLayout()
        Me.tabAccess.SuspendLayout()
        Me.TabExtendedSource.SuspendLayout()
        Me.TabSource.SuspendLayout()
        Me.TabPIDSource.SuspendLayout()
        Me.tabOPC.SuspendLayout()
        Me.tabCompensatorSource.SuspendLayout()
        Me.tabAllarms.SuspendLayout()
        Me.tabDataLogger.SuspendLayout()
        Me.grpTrack.SuspendLayout()
        Me.SuspendLayout()
        '
        'tab
        '
        Me.tab.Controls.Add(Me.tabGeneral)
        Me.tab.Controls.Add(Me.tabAccess)
        Me.tab.Controls.Add(Me.TabExtendedSource)
        Me.tab.Controls.Add(Me.TabSource)
        Me.tab.Controls.Add(Me.TabPIDSource)
        Me.tab.Controls.Add(Me.tabOPC)
        Me.tab.Controls.Add(Me.tabCompensatorSource)
        Me.tab.Controls.Add(Me.tabAllarms)
        Me.tab.Controls.Add(Me.tabDataLogger)
        Me.tab.HotTrack = True
        Me.tab.Location = New System.Drawing.Point(4, 4)
        Me.tab.Name = "tab"
        Me.tab.SelectedIndex = 0
        Me.tab.Size = New System.Drawing.Size(456, 287)
        Me.tab.TabIndex = 0
        '
        'tabGeneral
        '
        Me.tabGeneral.Controls.Add(Me.txtDescription)
        Me.tabGeneral.Controls.Add(Me.txtName)
        Me.tabGeneral.Controls.Add(Me.lblDescription)
        Me.tabGeneral.Controls.Add(Me.lblName)
        Me.tabGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tabGeneral.Name = "tabGeneral"
        Me.tabGeneral.Size = New System.Drawing.Size(448, 261)
        Me.tabGeneral.TabIndex = 0
        Me.tabGeneral.Text = "Generale"
        Me.tabGeneral.UseVisualStyleBackColor = True
        '
        'txtDescription
        '
        Me.Hlp.SetHelpKeyword(Me.txtDescription, "Localizzazione Tag")
        Me.Hlp.SetHelpNavigator(Me.txtDescription, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.txtDescription.Location = New System.Drawing.Point(128, 48)
        Me.txtDescription.MaxLength = 100
        Me.txtDescription.Name = "txtDescription"
        Me.Hlp.SetShowHelp(Me.txtDescription, True)
        Me.txtDescription.Size = New System.Drawing.Size(312, 20)
        Me.txtDescription.TabIndex = 1
        '
        'txtName
        '
        Me.txtName.Filter = CalvoRix.Lib.CalvoRixTextBox.AcceptFilter.FileName
        Me.txtName.Format = ""
        Me.Hlp.SetHelpKeyword(Me.txtName, "Localizzazione Tag")
        Me.Hlp.SetHelpNavigator(Me.txtName, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.txtName.Location = New System.Drawing.Point(128, 12)
        Me.txtName.MaxLength = 35
        Me.txtName.Name = "txtName"
        Me.Hlp.SetShowHelp(Me.txtName, True)
        Me.txtName.Size = New System.Drawing.Size(312, 20)
        Me.txtName.TabIndex = 0
        Me.txtName.UM = ""
        '
        'lblDescription
        '
        Me.lblDescription.Location = New System.Drawing.Point(8, 52)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(112, 20)
        Me.lblDescription.TabIndex = 3
        Me.lblDescription.Text = "Descrizione"
        '
        'lblName
        '
        Me.lblName.Location = New System.Drawing.Point(8, 16)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(112, 16)
        Me.lblName.TabIndex = 2
        Me.lblName.Text = "Nome"
        '
        'tabAccess
        '
        Me.tabAccess.Controls.Add(Me.txtUpdateEvery)
        Me.tabAccess.Controls.Add(Me.lblUpdateEvery)
        Me.tabAccess.Controls.Add(Me.chkPasswordRequired)
        Me.tabAccess.Controls.Add(Me.cmbAccessType)
        Me.tabAccess.Controls.Add(Me.lblBackgroundImage)
        Me.tabAccess.Controls.Add(Me.chkReadOnly)
        Me.tabAccess.Location = New System.Drawing.Point(4, 22)
        Me.tabAccess.Name = "tabAccess"
        Me.tabAccess.Size = New System.Drawing.Size(448, 261)
        Me.tabAccess.TabIndex = 4
        Me.tabAccess.Text = "Accesso"
        Me.tabAccess.UseVisualStyleBackColor = True
        '
        'txtUpdateEvery
        '
        Me.txtUpdateEvery.Digits = 0
        Me.Hlp.SetHelpKeyword(Me.txtUpdateEvery, "Modalità di Accesso ad un Tag")
        Me.Hlp.SetHelpNavigator(Me.txtUpdateEvery, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.txtUpdateEvery.Location = New System.Drawing.Point(124, 104)
        Me.txtUpdateEvery.MaxLength = 6
        Me.txtUpdateEvery.Name = "txtUpdateEvery"
        Me.Hlp.SetShowHelp(Me.txtUpdateEvery, True)
        Me.txtUpdateEvery.Signed = False
        Me.txtUpdateEvery.Size = New System.Drawing.Size(56, 20)
        Me.txtUpdateEvery.TabIndex = 26
        Me.txtUpdateEvery.Text = "0"
        Me.txtUpdateEvery.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.tlt.SetToolTip(Me.txtUpdateEvery, "Aggiorna il tag con l'intervallo di tempo specificato in questa finestra espress" & _
                "o in secondi")
        Me.txtUpdateEvery.Value = 0
        '
        'lblUpdateEvery
        '
        Me.lblUpdateEvery.Location = New System.Drawing.Point(8, 108)
        Me.lblUpdateEvery.Name = "lblUpdateEvery"
        Me.lblUpdateEvery.Size = New System.Drawing.Size(108, 16)
        Me.lblUpdateEvery.TabIndex = 25
        Me.lblUpdateEvery.Text = "Aggiorna ogni (sec)"
        '
        'chkPasswordRequired
        '
        Me.chkPasswordRequired.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Hlp.SetHelpKeyword(Me.chkPasswordRequired, "Modalità di Accesso ad un Tag")
        Me.Hlp.SetHelpNavigator(Me.chkPasswordRequired, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.chkPasswordRequired.Location = New System.Drawing.Point(8, 40)
        Me.chkPasswordRequired.Name = "chkPasswordRequired"
        Me.Hlp.SetShowHelp(Me.chkPasswordRequired, True)
        Me.chkPasswordRequired.Size = New System.Drawing.Size(132, 16)
        Me.chkPasswordRequired.TabIndex = 24
        Me.chkPasswordRequired.Text = "Richiesta Password"
        Me.tlt.SetToolTip(Me.chkPasswordRequired, "Una login è richiesta in caso di modifica del tag")
        '
        'cmbAccessType
        '
        Me.cmbAccessType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAccessType.Enabled = False
        Me.Hlp.SetHelpKeyword(Me.cmbAccessType, "Modalità di Accesso ad un Tag")
        Me.Hlp.SetHelpNavigator(Me.cmbAccessType, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmbAccessType.ItemHeight = 13
        Me.cmbAccessType.Location = New System.Drawing.Point(124, 68)
        Me.cmbAccessType.Name = "cmbAccessType"
        Me.Hlp.SetShowHelp(Me.cmbAccessType, True)
        Me.cmbAccessType.Size = New System.Drawing.Size(320, 21)
        Me.cmbAccessType.TabIndex = 22
        Me.tlt.SetToolTip(Me.cmbAccessType, "La modifica è consentita soltato agli utenti con il livello di accesso specificat" & _
                "o")
        '
        'lblBackgroundImage
        '
        Me.lblBackgroundImage.Location = New System.Drawing.Point(8, 72)
        Me.lblBackgroundImage.Name = "lblBackgroundImage"
        Me.lblBackgroundImage.Size = New System.Drawing.Size(108, 16)
        Me.lblBackgroundImage.TabIndex = 23
        Me.lblBackgroundImage.Text = "Modifica Consentita"
        '
        'chkReadOnly
        '
        Me.chkReadOnly.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Hlp.SetHelpKeyword(Me.chkReadOnly, "Modalità di Accesso ad un Tag")
        Me.Hlp.SetHelpNavigator(Me.chkReadOnly, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.chkReadOnly.Location = New System.Drawing.Point(8, 12)
        Me.chkReadOnly.Name = "chkReadOnly"
        Me.Hlp.SetShowHelp(Me.chkReadOnly, True)
        Me.chkReadOnly.Size = New System.Drawing.Size(132, 16)
        Me.chkReadOnly.TabIndex = 21
        Me.chkReadOnly.Text = "Sola Lettura"
        Me.tlt.SetToolTip(Me.chkReadOnly, "Se impostato a sola lettura nessuna modifica sarà possibile dalle eventuali icone" & _
                " associate a tale tag")
        '
        'TabExtendedSource
        '
        Me.TabExtendedSource.Controls.Add(Me.lblMode)
        Me.TabExtendedSource.Controls.Add(Me.cmbMode)
        Me.TabExtendedSource.Controls.Add(Me.cmbOutputBit)
        Me.TabExtendedSource.Controls.Add(Me.lblOutputBit)
        Me.TabExtendedSource.Controls.Add(Me.lblProgramBuffer)
        Me.TabExtendedSource.Controls.Add(Me.lblOutputAddress)
        Me.TabExtendedSource.Controls.Add(Me.cmbNumberOfBit)
        Me.TabExtendedSource.Controls.Add(Me.lblNumberOfBit)
        Me.TabExtendedSource.Controls.Add(Me.txtProgramBuffer)
        Me.TabExtendedSource.Controls.Add(Me.txtOutputAddress)
        Me.TabExtendedSource.Location = New System.Drawing.Point(4, 22)
        Me.TabExtendedSource.Name = "TabExtendedSource"
        Me.TabExtendedSource.Size = New System.Drawing.Size(448, 261)
        Me.TabExtendedSource.TabIndex = 3
        Me.TabExtendedSource.Text = "Source"
        Me.TabExtendedSource.UseVisualStyleBackColor = True
        '
        'lblMode
        '
        Me.lblMode.Location = New System.Drawing.Point(184, 12)
        Me.lblMode.Name = "lblMode"
        Me.lblMode.Size = New System.Drawing.Size(80, 16)
        Me.lblMode.TabIndex = 22
        Me.lblMode.Text = "Modalità"
        '
        'cmbMode
        '
        Me.cmbMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMode.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7"})
        Me.cmbMode.Location = New System.Drawing.Point(268, 8)
        Me.cmbMode.MaxDropDownItems = 4
        Me.cmbMode.Name = "cmbMode"
        Me.cmbMode.Size = New System.Drawing.Size(176, 21)
        Me.cmbMode.TabIndex = 21
        '
        'cmbOutputBit
        '
        Me.cmbOutputBit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOutputBit.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7"})
        Me.cmbOutputBit.Location = New System.Drawing.Point(268, 64)
        Me.cmbOutputBit.MaxDropDownItems = 4
        Me.cmbOutputBit.Name = "cmbOutputBit"
        Me.cmbOutputBit.Size = New System.Drawing.Size(40, 21)
        Me.cmbOutputBit.TabIndex = 20
        '
        'lblOutputBit
        '
        Me.lblOutputBit.Location = New System.Drawing.Point(180, 68)
        Me.lblOutputBit.Name = "lblOutputBit"
        Me.lblOutputBit.Size = New System.Drawing.Size(76, 16)
        Me.lblOutputBit.TabIndex = 19
        Me.lblOutputBit.Text = "Bit di Output"
        '
        'lblProgramBuffer
        '
        Me.lblProgramBuffer.Location = New System.Drawing.Point(8, 68)
        Me.lblProgramBuffer.Name = "lblProgramBuffer"
        Me.lblProgramBuffer.Size = New System.Drawing.Size(120, 16)
        Me.lblProgramBuffer.TabIndex = 17
        Me.lblProgramBuffer.Text = "Indirizzo Area Dati"
        '
        'lblOutputAddress
        '
        Me.lblOutputAddress.Location = New System.Drawing.Point(8, 96)
        Me.lblOutputAddress.Name = "lblOutputAddress"
        Me.lblOutputAddress.Size = New System.Drawing.Size(120, 16)
        Me.lblOutputAddress.TabIndex = 15
        Me.lblOutputAddress.Text = "Indirizzo Output"
        '
        'cmbNumberOfBit
        '
        Me.cmbNumberOfBit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNumberOfBit.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7"})
        Me.cmbNumberOfBit.Location = New System.Drawing.Point(128, 92)
        Me.cmbNumberOfBit.MaxDropDownItems = 4
        Me.cmbNumberOfBit.Name = "cmbNumberOfBit"
        Me.cmbNumberOfBit.Size = New System.Drawing.Size(40, 21)
        Me.cmbNumberOfBit.TabIndex = 14
        '
        'lblNumberOfBit
        '
        Me.lblNumberOfBit.Location = New System.Drawing.Point(8, 92)
        Me.lblNumberOfBit.Name = "lblNumberOfBit"
        Me.lblNumberOfBit.Size = New System.Drawing.Size(120, 16)
        Me.lblNumberOfBit.TabIndex = 13
        Me.lblNumberOfBit.Text = "Numero di Bit"
        '
        'txtProgramBuffer
        '
        Me.txtProgramBuffer.Digits = 5
        Me.txtProgramBuffer.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Hexadecimal
        Me.txtProgramBuffer.HideSelection = False
        Me.txtProgramBuffer.Location = New System.Drawing.Point(128, 64)
        Me.txtProgramBuffer.MaxLength = 5
        Me.txtProgramBuffer.MaxValue = 1048575
        Me.txtProgramBuffer.MinValue = CType(0, Long)
        Me.txtProgramBuffer.Name = "txtProgramBuffer"
        Me.txtProgramBuffer.Size = New System.Drawing.Size(40, 20)
        Me.txtProgramBuffer.TabIndex = 18
        Me.txtProgramBuffer.TabStop = False
        Me.txtProgramBuffer.Text = "00000"
        Me.txtProgramBuffer.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtProgramBuffer.Value = CType(0, Long)
        '
        'txtOutputAddress
        '
        Me.txtOutputAddress.Digits = 5
        Me.txtOutputAddress.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Hexadecimal
        Me.txtOutputAddress.HideSelection = False
        Me.txtOutputAddress.Location = New System.Drawing.Point(128, 92)
        Me.txtOutputAddress.MaxLength = 5
        Me.txtOutputAddress.MaxValue = 1048575
        Me.txtOutputAddress.MinValue = CType(0, Long)
        Me.txtOutputAddress.Name = "txtOutputAddress"
        Me.txtOutputAddress.Size = New System.Drawing.Size(40, 20)
        Me.txtOutputAddress.TabIndex = 16
        Me.txtOutputAddress.TabStop = False
        Me.txtOutputAddress.Text = "00000"
        Me.txtOutputAddress.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtOutputAddress.Value = CType(0, Long)
        '
        'TabSource
        '
        Me.TabSource.Controls.Add(Me.txtMaxValue)
        Me.TabSource.Controls.Add(Me.txtMinValue)
        Me.TabSource.Controls.Add(Me.lblMaxValue)
        Me.TabSource.Controls.Add(Me.lblMinValue)
        Me.TabSource.Controls.Add(Me.chkLH)
        Me.TabSource.Controls.Add(Me.chkSigned)
        Me.TabSource.Controls.Add(Me.cmbBytesNumber)
        Me.TabSource.Controls.Add(Me.lblChannel)
        Me.TabSource.Controls.Add(Me.lblInvFormula)
        Me.TabSource.Controls.Add(Me.lblFormula)
        Me.TabSource.Controls.Add(Me.lblBytesNumber)
        Me.TabSource.Controls.Add(Me.lblFromAddress)
        Me.TabSource.Controls.Add(Me.lblHeader)
        Me.TabSource.Controls.Add(Me.txtChannel)
        Me.TabSource.Controls.Add(Me.txtFromAddress)
        Me.TabSource.Controls.Add(Me.txtHeader)
        Me.TabSource.Controls.Add(Me.txtInvFormula)
        Me.TabSource.Controls.Add(Me.txtFormula)
        Me.TabSource.Location = New System.Drawing.Point(4, 22)
        Me.TabSource.Name = "TabSource"
        Me.TabSource.Size = New System.Drawing.Size(448, 261)
        Me.TabSource.TabIndex = 1
        Me.TabSource.Text = "Source"
        Me.TabSource.UseVisualStyleBackColor = True
        '
        'txtMaxValue
        '
        Me.txtMaxValue.Digits = 3
        Me.Hlp.SetHelpKeyword(Me.txtMaxValue, "Indicatore Numerico")
        Me.Hlp.SetHelpNavigator(Me.txtMaxValue, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.txtMaxValue, "")
        Me.txtMaxValue.Location = New System.Drawing.Point(128, 156)
        Me.txtMaxValue.Name = "txtMaxValue"
        Me.Hlp.SetShowHelp(Me.txtMaxValue, True)
        Me.txtMaxValue.Signed = True
        Me.txtMaxValue.Size = New System.Drawing.Size(68, 20)
        Me.txtMaxValue.TabIndex = 19
        Me.txtMaxValue.Text = "65535.000"
        Me.txtMaxValue.Value = 65535
        Me.txtMaxValue.Visible = False
        '
        'txtMinValue
        '
        Me.txtMinValue.Digits = 3
        Me.Hlp.SetHelpKeyword(Me.txtMinValue, "Indicatore Numerico")
        Me.Hlp.SetHelpNavigator(Me.txtMinValue, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.txtMinValue, "")
        Me.txtMinValue.Location = New System.Drawing.Point(128, 124)
        Me.txtMinValue.Name = "txtMinValue"
        Me.Hlp.SetShowHelp(Me.txtMinValue, True)
        Me.txtMinValue.Signed = True
        Me.txtMinValue.Size = New System.Drawing.Size(68, 20)
        Me.txtMinValue.TabIndex = 18
        Me.txtMinValue.Text = "0.000"
        Me.txtMinValue.Value = 0
        Me.txtMinValue.Visible = False
        '
        'lblMaxValue
        '
        Me.lblMaxValue.Location = New System.Drawing.Point(8, 160)
        Me.lblMaxValue.Name = "lblMaxValue"
        Me.lblMaxValue.Size = New System.Drawing.Size(96, 16)
        Me.lblMaxValue.TabIndex = 17
        Me.lblMaxValue.Text = "Valore massimo"
        Me.lblMaxValue.Visible = False
        '
        'lblMinValue
        '
        Me.lblMinValue.Location = New System.Drawing.Point(8, 128)
        Me.lblMinValue.Name = "lblMinValue"
        Me.lblMinValue.Size = New System.Drawing.Size(100, 16)
        Me.lblMinValue.TabIndex = 16
        Me.lblMinValue.Text = "Valore minimo"
        Me.lblMinValue.Visible = False
        '
        'chkLH
        '
        Me.chkLH.Checked = True
        Me.chkLH.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Hlp.SetHelpKeyword(Me.chkLH, "Formule")
        Me.Hlp.SetHelpNavigator(Me.chkLH, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.chkLH.Location = New System.Drawing.Point(356, 92)
        Me.chkLH.Name = "chkLH"
        Me.Hlp.SetShowHelp(Me.chkLH, True)
        Me.chkLH.Size = New System.Drawing.Size(84, 16)
        Me.chkLH.TabIndex = 7
        Me.chkLH.Text = "LH"
        Me.tlt.SetToolTip(Me.chkLH, "Ordine di disposizione dei bytes")
        Me.chkLH.Visible = False
        '
        'chkSigned
        '
        Me.Hlp.SetHelpKeyword(Me.chkSigned, "Formule")
        Me.Hlp.SetHelpNavigator(Me.chkSigned, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.chkSigned.Location = New System.Drawing.Point(356, 68)
        Me.chkSigned.Name = "chkSigned"
        Me.Hlp.SetShowHelp(Me.chkSigned, True)
        Me.chkSigned.Size = New System.Drawing.Size(84, 16)
        Me.chkSigned.TabIndex = 6
        Me.chkSigned.Text = "Signed"
        Me.tlt.SetToolTip(Me.chkSigned, "Se impostato il numero è considerato con segno")
        Me.chkSigned.Visible = False
        '
        'cmbBytesNumber
        '
        Me.cmbBytesNumber.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Hlp.SetHelpKeyword(Me.cmbBytesNumber, "Indirizzo del Tag")
        Me.Hlp.SetHelpNavigator(Me.cmbBytesNumber, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmbBytesNumber.Location = New System.Drawing.Point(272, 64)
        Me.cmbBytesNumber.MaxDropDownItems = 4
        Me.cmbBytesNumber.Name = "cmbBytesNumber"
        Me.Hlp.SetShowHelp(Me.cmbBytesNumber, True)
        Me.cmbBytesNumber.Size = New System.Drawing.Size(40, 21)
        Me.cmbBytesNumber.TabIndex = 3
        '
        'lblChannel
        '
        Me.lblChannel.Location = New System.Drawing.Point(8, 12)
        Me.lblChannel.Name = "lblChannel"
        Me.lblChannel.Size = New System.Drawing.Size(120, 16)
        Me.lblChannel.TabIndex = 8
        Me.lblChannel.Text = "Canale"
        '
        'lblInvFormula
        '
        Me.lblInvFormula.Location = New System.Drawing.Point(184, 40)
        Me.lblInvFormula.Name = "lblInvFormula"
        Me.lblInvFormula.Size = New System.Drawing.Size(88, 16)
        Me.lblInvFormula.TabIndex = 12
        Me.lblInvFormula.Text = "Formula Inversa"
        '
        'lblFormula
        '
        Me.lblFormula.Location = New System.Drawing.Point(184, 12)
        Me.lblFormula.Name = "lblFormula"
        Me.lblFormula.Size = New System.Drawing.Size(84, 16)
        Me.lblFormula.TabIndex = 11
        Me.lblFormula.Text = "Formula"
        '
        'lblBytesNumber
        '
        Me.lblBytesNumber.Location = New System.Drawing.Point(184, 68)
        Me.lblBytesNumber.Name = "lblBytesNumber"
        Me.lblBytesNumber.Size = New System.Drawing.Size(88, 16)
        Me.lblBytesNumber.TabIndex = 13
        Me.lblBytesNumber.Text = "Numero di bytes"
        '
        'lblFromAddress
        '
        Me.lblFromAddress.Location = New System.Drawing.Point(8, 68)
        Me.lblFromAddress.Name = "lblFromAddress"
        Me.lblFromAddress.Size = New System.Drawing.Size(120, 16)
        Me.lblFromAddress.TabIndex = 10
        Me.lblFromAddress.Text = "Da indirizzo (HEX)"
        '
        'lblHeader
        '
        Me.lblHeader.Location = New System.Drawing.Point(8, 40)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(120, 16)
        Me.lblHeader.TabIndex = 9
        Me.lblHeader.Text = "Header (HEX)"
        '
        'txtChannel
        '
        Me.txtChannel.Digits = 2
        Me.txtChannel.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Hexadecimal
        Me.Hlp.SetHelpKeyword(Me.txtChannel, "Indirizzo del Tag")
        Me.Hlp.SetHelpNavigator(Me.txtChannel, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.txtChannel, "Canale di comunicazione su cui richiedere il tag. Ad ogni canale corrisponde un " & _
                "driver PLC ed una periferica di comunicazione.")
        Me.txtChannel.HideSelection = False
        Me.txtChannel.Location = New System.Drawing.Point(128, 8)
        Me.txtChannel.MaxLength = 2
        Me.txtChannel.MaxValue = 255
        Me.txtChannel.MinValue = CType(1, Long)
        Me.txtChannel.Name = "txtChannel"
        Me.Hlp.SetShowHelp(Me.txtChannel, True)
        Me.txtChannel.Size = New System.Drawing.Size(20, 20)
        Me.txtChannel.TabIndex = 0
        Me.txtChannel.TabStop = False
        Me.txtChannel.Text = "01"
        Me.txtChannel.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtChannel.Value = CType(1, Long)
        '
        'txtFromAddress
        '
        Me.txtFromAddress.Digits = 5
        Me.txtFromAddress.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Hexadecimal
        Me.Hlp.SetHelpKeyword(Me.txtFromAddress, "Indirizzo del Tag")
        Me.Hlp.SetHelpNavigator(Me.txtFromAddress, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.txtFromAddress.HideSelection = False
        Me.txtFromAddress.Location = New System.Drawing.Point(128, 64)
        Me.txtFromAddress.MaxLength = 5
        Me.txtFromAddress.MaxValue = 1048575
        Me.txtFromAddress.MinValue = CType(0, Long)
        Me.txtFromAddress.Name = "txtFromAddress"
        Me.Hlp.SetShowHelp(Me.txtFromAddress, True)
        Me.txtFromAddress.Size = New System.Drawing.Size(40, 20)
        Me.txtFromAddress.TabIndex = 2
        Me.txtFromAddress.TabStop = False
        Me.txtFromAddress.Text = "00000"
        Me.txtFromAddress.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtFromAddress.Value = CType(0, Long)
        '
        'txtHeader
        '
        Me.txtHeader.Digits = 5
        Me.txtHeader.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Hexadecimal
        Me.Hlp.SetHelpKeyword(Me.txtHeader, "Indirizzo del Tag")
        Me.Hlp.SetHelpNavigator(Me.txtHeader, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.txtHeader.HideSelection = False
        Me.txtHeader.Location = New System.Drawing.Point(128, 36)
        Me.txtHeader.MaxLength = 5
        Me.txtHeader.MaxValue = 1048575
        Me.txtHeader.MinValue = CType(0, Long)
        Me.txtHeader.Name = "txtHeader"
        Me.Hlp.SetShowHelp(Me.txtHeader, True)
        Me.txtHeader.Size = New System.Drawing.Size(40, 20)
        Me.txtHeader.TabIndex = 1
        Me.txtHeader.TabStop = False
        Me.txtHeader.Text = "00000"
        Me.txtHeader.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtHeader.Value = CType(0, Long)
        '
        'txtInvFormula
        '
        Me.txtInvFormula.Filter = CalvoRix.Lib.CalvoRixTextBox.AcceptFilter.Formula
        Me.txtInvFormula.Format = ""
        Me.Hlp.SetHelpKeyword(Me.txtInvFormula, "Formule")
        Me.Hlp.SetHelpNavigator(Me.txtInvFormula, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.txtInvFormula.Location = New System.Drawing.Point(272, 36)
        Me.txtInvFormula.MaxLength = 100
        Me.txtInvFormula.Name = "txtInvFormula"
        Me.Hlp.SetShowHelp(Me.txtInvFormula, True)
        Me.txtInvFormula.Size = New System.Drawing.Size(168, 20)
        Me.txtInvFormula.TabIndex = 5
        Me.txtInvFormula.UM = ""
        '
        'txtFormula
        '
        Me.txtFormula.Filter = CalvoRix.Lib.CalvoRixTextBox.AcceptFilter.Formula
        Me.txtFormula.Format = ""
        Me.Hlp.SetHelpKeyword(Me.txtFormula, "Formule")
        Me.Hlp.SetHelpNavigator(Me.txtFormula, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.txtFormula.Location = New System.Drawing.Point(272, 8)
        Me.txtFormula.MaxLength = 200
        Me.txtFormula.Name = "txtFormula"
        Me.Hlp.SetShowHelp(Me.txtFormula, True)
        Me.txtFormula.Size = New System.Drawing.Size(168, 20)
        Me.txtFormula.TabIndex = 4
        Me.txtFormula.UM = ""
        '
        'TabPIDSource
        '
        Me.TabPIDSource.Controls.Add(Me.txtOutput4)
        Me.TabPIDSource.Controls.Add(Me.txtOutput3)
        Me.TabPIDSource.Controls.Add(Me.txtOutput2)
        Me.TabPIDSource.Controls.Add(Me.cmbBitOut4)
        Me.TabPIDSource.Controls.Add(Me.cmbBitOut3)
        Me.TabPIDSource.Controls.Add(Me.cmbBitOut2)
        Me.TabPIDSource.Controls.Add(Me.cmbRegOnOffType)
        Me.TabPIDSource.Controls.Add(Me.lblPIDLoop)
        Me.TabPIDSource.Controls.Add(Me.cmbPIDLoop)
        Me.TabPIDSource.Controls.Add(Me.cmbPIDAMWriteBit)
        Me.TabPIDSource.Controls.Add(Me.lblPIDAMWriteBit)
        Me.TabPIDSource.Controls.Add(Me.lblPIDAMAddress)
        Me.TabPIDSource.Controls.Add(Me.lblPIDSetPointAddress)
        Me.TabPIDSource.Controls.Add(Me.chkPIDCorrect)
        Me.TabPIDSource.Controls.Add(Me.Label10)
        Me.TabPIDSource.Controls.Add(Me.cmbPIDCorrectBit)
        Me.TabPIDSource.Controls.Add(Me.Label8)
        Me.TabPIDSource.Controls.Add(Me.cmbPIDEBit)
        Me.TabPIDSource.Controls.Add(Me.Label7)
        Me.TabPIDSource.Controls.Add(Me.cmbPIDAMBit)
        Me.TabPIDSource.Controls.Add(Me.lblBitAM)
        Me.TabPIDSource.Controls.Add(Me.cmbPIDDIBit)
        Me.TabPIDSource.Controls.Add(Me.Label5)
        Me.TabPIDSource.Controls.Add(Me.Label4)
        Me.TabPIDSource.Controls.Add(Me.lblAMECorrect)
        Me.TabPIDSource.Controls.Add(Me.lblPIDType)
        Me.TabPIDSource.Controls.Add(Me.cmbPIDType)
        Me.TabPIDSource.Controls.Add(Me.Label2)
        Me.TabPIDSource.Controls.Add(Me.Label1)
        Me.TabPIDSource.Controls.Add(Me.lblBitOut)
        Me.TabPIDSource.Controls.Add(Me.cmbBitOut1)
        Me.TabPIDSource.Controls.Add(Me.txtPIDAMAddress)
        Me.TabPIDSource.Controls.Add(Me.txtPIDSetPointAddress)
        Me.TabPIDSource.Controls.Add(Me.txtPIDWorkBufferAddress)
        Me.TabPIDSource.Controls.Add(Me.txtPIDDIAddress)
        Me.TabPIDSource.Controls.Add(Me.txtPIDAMECorrectAddress)
        Me.TabPIDSource.Controls.Add(Me.txtPIDOutputAddress)
        Me.TabPIDSource.Controls.Add(Me.txtPIDInputAddress)
        Me.TabPIDSource.Location = New System.Drawing.Point(4, 22)
        Me.TabPIDSource.Name = "TabPIDSource"
        Me.TabPIDSource.Size = New System.Drawing.Size(448, 261)
        Me.TabPIDSource.TabIndex = 5
        Me.TabPIDSource.Text = "Source"
        Me.TabPIDSource.UseVisualStyleBackColor = True
        '
        'txtOutput4
        '
        Me.txtOutput4.Digits = 5
        Me.txtOutput4.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Hexadecimal
        Me.txtOutput4.HideSelection = False
        Me.txtOutput4.Location = New System.Drawing.Point(292, 92)
        Me.txtOutput4.MaxLength = 5
        Me.txtOutput4.MaxValue = 1048575
        Me.txtOutput4.MinValue = CType(0, Long)
        Me.txtOutput4.Name = "txtOutput4"
        Me.txtOutput4.Size = New System.Drawing.Size(40, 20)
        Me.txtOutput4.TabIndex = 37
        Me.txtOutput4.TabStop = False
        Me.txtOutput4.Text = "00000"
        Me.txtOutput4.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtOutput4.Value = CType(0, Long)
        Me.txtOutput4.Visible = False
        '
        'txtOutput3
        '
        Me.txtOutput3.Digits = 5
        Me.txtOutput3.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Hexadecimal
        Me.txtOutput3.HideSelection = False
        Me.txtOutput3.Location = New System.Drawing.Point(240, 92)
        Me.txtOutput3.MaxLength = 5
        Me.txtOutput3.MaxValue = 1048575
        Me.txtOutput3.MinValue = CType(0, Long)
        Me.txtOutput3.Name = "txtOutput3"
        Me.txtOutput3.Size = New System.Drawing.Size(40, 20)
        Me.txtOutput3.TabIndex = 36
        Me.txtOutput3.TabStop = False
        Me.txtOutput3.Text = "00000"
        Me.txtOutput3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtOutput3.Value = CType(0, Long)
        Me.txtOutput3.Visible = False
        '
        'txtOutput2
        '
        Me.txtOutput2.Digits = 5
        Me.txtOutput2.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Hexadecimal
        Me.txtOutput2.HideSelection = False
        Me.txtOutput2.Location = New System.Drawing.Point(180, 92)
        Me.txtOutput2.MaxLength = 5
        Me.txtOutput2.MaxValue = 1048575
        Me.txtOutput2.MinValue = CType(0, Long)
        Me.txtOutput2.Name = "txtOutput2"
        Me.txtOutput2.Size = New System.Drawing.Size(40, 20)
        Me.txtOutput2.TabIndex = 35
        Me.txtOutput2.TabStop = False
        Me.txtOutput2.Text = "00000"
        Me.txtOutput2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtOutput2.Value = CType(0, Long)
        Me.txtOutput2.Visible = False
        '
        'cmbBitOut4
        '
        Me.cmbBitOut4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBitOut4.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7"})
        Me.cmbBitOut4.Location = New System.Drawing.Point(360, 188)
        Me.cmbBitOut4.MaxDropDownItems = 4
        Me.cmbBitOut4.Name = "cmbBitOut4"
        Me.cmbBitOut4.Size = New System.Drawing.Size(36, 21)
        Me.cmbBitOut4.TabIndex = 34
        Me.tlt.SetToolTip(Me.cmbBitOut4, "Bit Automatico Manuale")
        Me.cmbBitOut4.Visible = False
        '
        'cmbBitOut3
        '
        Me.cmbBitOut3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBitOut3.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7"})
        Me.cmbBitOut3.Location = New System.Drawing.Point(316, 188)
        Me.cmbBitOut3.MaxDropDownItems = 4
        Me.cmbBitOut3.Name = "cmbBitOut3"
        Me.cmbBitOut3.Size = New System.Drawing.Size(36, 21)
        Me.cmbBitOut3.TabIndex = 33
        Me.tlt.SetToolTip(Me.cmbBitOut3, "Bit Automatico Manuale")
        Me.cmbBitOut3.Visible = False
        '
        'cmbBitOut2
        '
        Me.cmbBitOut2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBitOut2.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7"})
        Me.cmbBitOut2.Location = New System.Drawing.Point(272, 188)
        Me.cmbBitOut2.MaxDropDownItems = 4
        Me.cmbBitOut2.Name = "cmbBitOut2"
        Me.cmbBitOut2.Size = New System.Drawing.Size(36, 21)
        Me.cmbBitOut2.TabIndex = 32
        Me.tlt.SetToolTip(Me.cmbBitOut2, "Bit Automatico Manuale")
        Me.cmbBitOut2.Visible = False
        '
        'cmbRegOnOffType
        '
        Me.cmbRegOnOffType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRegOnOffType.Location = New System.Drawing.Point(228, 68)
        Me.cmbRegOnOffType.MaxDropDownItems = 4
        Me.cmbRegOnOffType.Name = "cmbRegOnOffType"
        Me.cmbRegOnOffType.Size = New System.Drawing.Size(212, 21)
        Me.cmbRegOnOffType.TabIndex = 31
        Me.cmbRegOnOffType.Visible = False
        '
        'lblPIDLoop
        '
        Me.lblPIDLoop.Location = New System.Drawing.Point(172, 96)
        Me.lblPIDLoop.Name = "lblPIDLoop"
        Me.lblPIDLoop.Size = New System.Drawing.Size(56, 16)
        Me.lblPIDLoop.TabIndex = 30
        Me.lblPIDLoop.Text = "Loop"
        '
        'cmbPIDLoop
        '
        Me.cmbPIDLoop.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPIDLoop.Items.AddRange(New Object() {"100 ms", "250 ms", "500 ms", "1 secondo", "2 secondi"})
        Me.cmbPIDLoop.Location = New System.Drawing.Point(228, 92)
        Me.cmbPIDLoop.MaxDropDownItems = 4
        Me.cmbPIDLoop.Name = "cmbPIDLoop"
        Me.cmbPIDLoop.Size = New System.Drawing.Size(212, 21)
        Me.cmbPIDLoop.TabIndex = 29
        '
        'cmbPIDAMWriteBit
        '
        Me.cmbPIDAMWriteBit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPIDAMWriteBit.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7"})
        Me.cmbPIDAMWriteBit.Location = New System.Drawing.Point(228, 188)
        Me.cmbPIDAMWriteBit.MaxDropDownItems = 4
        Me.cmbPIDAMWriteBit.Name = "cmbPIDAMWriteBit"
        Me.cmbPIDAMWriteBit.Size = New System.Drawing.Size(36, 21)
        Me.cmbPIDAMWriteBit.TabIndex = 27
        Me.tlt.SetToolTip(Me.cmbPIDAMWriteBit, "Bit Automatico Manuale")
        '
        'lblPIDAMWriteBit
        '
        Me.lblPIDAMWriteBit.Location = New System.Drawing.Point(172, 192)
        Me.lblPIDAMWriteBit.Name = "lblPIDAMWriteBit"
        Me.lblPIDAMWriteBit.Size = New System.Drawing.Size(56, 16)
        Me.lblPIDAMWriteBit.TabIndex = 28
        Me.lblPIDAMWriteBit.Text = "Bit A/M W"
        '
        'lblPIDAMAddress
        '
        Me.lblPIDAMAddress.Location = New System.Drawing.Point(284, 192)
        Me.lblPIDAMAddress.Name = "lblPIDAMAddress"
        Me.lblPIDAMAddress.Size = New System.Drawing.Size(112, 17)
        Me.lblPIDAMAddress.TabIndex = 26
        Me.lblPIDAMAddress.Text = "Indirizzo Auto/Man W"
        '
        'lblPIDSetPointAddress
        '
        Me.lblPIDSetPointAddress.Location = New System.Drawing.Point(8, 192)
        Me.lblPIDSetPointAddress.Name = "lblPIDSetPointAddress"
        Me.lblPIDSetPointAddress.Size = New System.Drawing.Size(114, 16)
        Me.lblPIDSetPointAddress.TabIndex = 24
        Me.lblPIDSetPointAddress.Text = "Buffer Setpoints"
        '
        'chkPIDCorrect
        '
        Me.chkPIDCorrect.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkPIDCorrect.Location = New System.Drawing.Point(300, 120)
        Me.chkPIDCorrect.Name = "chkPIDCorrect"
        Me.chkPIDCorrect.Size = New System.Drawing.Size(140, 16)
        Me.chkPIDCorrect.TabIndex = 5
        Me.chkPIDCorrect.Text = "Correzione Setpoint"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(8, 168)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(114, 16)
        Me.Label10.TabIndex = 17
        Me.Label10.Text = "Buffer di Lavoro"
        '
        'cmbPIDCorrectBit
        '
        Me.cmbPIDCorrectBit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPIDCorrectBit.Enabled = False
        Me.cmbPIDCorrectBit.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7"})
        Me.cmbPIDCorrectBit.Location = New System.Drawing.Point(404, 140)
        Me.cmbPIDCorrectBit.MaxDropDownItems = 4
        Me.cmbPIDCorrectBit.Name = "cmbPIDCorrectBit"
        Me.cmbPIDCorrectBit.Size = New System.Drawing.Size(36, 21)
        Me.cmbPIDCorrectBit.TabIndex = 6
        Me.tlt.SetToolTip(Me.cmbPIDCorrectBit, "Bit di Correzione")
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(332, 144)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(72, 16)
        Me.Label8.TabIndex = 21
        Me.Label8.Text = "Bit Correct"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbPIDEBit
        '
        Me.cmbPIDEBit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPIDEBit.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7"})
        Me.cmbPIDEBit.Location = New System.Drawing.Point(228, 164)
        Me.cmbPIDEBit.MaxDropDownItems = 4
        Me.cmbPIDEBit.Name = "cmbPIDEBit"
        Me.cmbPIDEBit.Size = New System.Drawing.Size(36, 21)
        Me.cmbPIDEBit.TabIndex = 4
        Me.tlt.SetToolTip(Me.cmbPIDEBit, "Bit di Enable")
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(172, 168)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(32, 16)
        Me.Label7.TabIndex = 22
        Me.Label7.Text = "Bit E"
        '
        'cmbPIDAMBit
        '
        Me.cmbPIDAMBit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPIDAMBit.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7"})
        Me.cmbPIDAMBit.Location = New System.Drawing.Point(228, 116)
        Me.cmbPIDAMBit.MaxDropDownItems = 4
        Me.cmbPIDAMBit.Name = "cmbPIDAMBit"
        Me.cmbPIDAMBit.Size = New System.Drawing.Size(36, 21)
        Me.cmbPIDAMBit.TabIndex = 2
        Me.tlt.SetToolTip(Me.cmbPIDAMBit, "Bit Automatico Manuale")
        '
        'lblBitAM
        '
        Me.lblBitAM.Location = New System.Drawing.Point(172, 120)
        Me.lblBitAM.Name = "lblBitAM"
        Me.lblBitAM.Size = New System.Drawing.Size(52, 16)
        Me.lblBitAM.TabIndex = 19
        Me.lblBitAM.Text = "Bit A/M R"
        '
        'cmbPIDDIBit
        '
        Me.cmbPIDDIBit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPIDDIBit.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7"})
        Me.cmbPIDDIBit.Location = New System.Drawing.Point(228, 140)
        Me.cmbPIDDIBit.MaxDropDownItems = 4
        Me.cmbPIDDIBit.Name = "cmbPIDDIBit"
        Me.cmbPIDDIBit.Size = New System.Drawing.Size(36, 21)
        Me.cmbPIDDIBit.TabIndex = 3
        Me.tlt.SetToolTip(Me.cmbPIDDIBit, "Bit dell'Azione Diretta o Inversa")
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(172, 144)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(52, 16)
        Me.Label5.TabIndex = 20
        Me.Label5.Text = "Bit D/I"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 144)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(114, 16)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Indirizzo D/I"
        '
        'lblAMECorrect
        '
        Me.lblAMECorrect.Location = New System.Drawing.Point(8, 120)
        Me.lblAMECorrect.Name = "lblAMECorrect"
        Me.lblAMECorrect.Size = New System.Drawing.Size(114, 17)
        Me.lblAMECorrect.TabIndex = 14
        Me.lblAMECorrect.Text = "Indirizzo  AM,E,Correct"
        '
        'lblPIDType
        '
        Me.lblPIDType.Location = New System.Drawing.Point(172, 72)
        Me.lblPIDType.Name = "lblPIDType"
        Me.lblPIDType.Size = New System.Drawing.Size(56, 16)
        Me.lblPIDType.TabIndex = 18
        Me.lblPIDType.Text = "Tipologia"
        '
        'cmbPIDType
        '
        Me.cmbPIDType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPIDType.Location = New System.Drawing.Point(228, 68)
        Me.cmbPIDType.MaxDropDownItems = 4
        Me.cmbPIDType.Name = "cmbPIDType"
        Me.cmbPIDType.Size = New System.Drawing.Size(212, 21)
        Me.cmbPIDType.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 96)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(114, 16)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Indirizzo Uscita"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 72)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(114, 17)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Indirizzo Ingresso"
        '
        'lblBitOut
        '
        Me.lblBitOut.Location = New System.Drawing.Point(172, 192)
        Me.lblBitOut.Name = "lblBitOut"
        Me.lblBitOut.Size = New System.Drawing.Size(48, 16)
        Me.lblBitOut.TabIndex = 30
        Me.lblBitOut.Text = "Bit Out 1"
        Me.lblBitOut.Visible = False
        '
        'cmbBitOut1
        '
        Me.cmbBitOut1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBitOut1.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7"})
        Me.cmbBitOut1.Location = New System.Drawing.Point(228, 188)
        Me.cmbBitOut1.MaxDropDownItems = 4
        Me.cmbBitOut1.Name = "cmbBitOut1"
        Me.cmbBitOut1.Size = New System.Drawing.Size(36, 21)
        Me.cmbBitOut1.TabIndex = 29
        Me.tlt.SetToolTip(Me.cmbBitOut1, "Bit Automatico Manuale")
        Me.cmbBitOut1.Visible = False
        '
        'txtPIDAMAddress
        '
        Me.txtPIDAMAddress.Digits = 5
        Me.txtPIDAMAddress.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Hexadecimal
        Me.txtPIDAMAddress.HideSelection = False
        Me.txtPIDAMAddress.Location = New System.Drawing.Point(400, 188)
        Me.txtPIDAMAddress.MaxLength = 5
        Me.txtPIDAMAddress.MaxValue = 1048575
        Me.txtPIDAMAddress.MinValue = CType(0, Long)
        Me.txtPIDAMAddress.Name = "txtPIDAMAddress"
        Me.txtPIDAMAddress.Size = New System.Drawing.Size(40, 20)
        Me.txtPIDAMAddress.TabIndex = 25
        Me.txtPIDAMAddress.TabStop = False
        Me.txtPIDAMAddress.Text = "00000"
        Me.txtPIDAMAddress.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtPIDAMAddress.Value = CType(0, Long)
        '
        'txtPIDSetPointAddress
        '
        Me.txtPIDSetPointAddress.Digits = 5
        Me.txtPIDSetPointAddress.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Hexadecimal
        Me.txtPIDSetPointAddress.HideSelection = False
        Me.txtPIDSetPointAddress.Location = New System.Drawing.Point(128, 188)
        Me.txtPIDSetPointAddress.MaxLength = 5
        Me.txtPIDSetPointAddress.MaxValue = 1048575
        Me.txtPIDSetPointAddress.MinValue = CType(0, Long)
        Me.txtPIDSetPointAddress.Name = "txtPIDSetPointAddress"
        Me.txtPIDSetPointAddress.Size = New System.Drawing.Size(40, 20)
        Me.txtPIDSetPointAddress.TabIndex = 23
        Me.txtPIDSetPointAddress.TabStop = False
        Me.txtPIDSetPointAddress.Text = "00000"
        Me.txtPIDSetPointAddress.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtPIDSetPointAddress.Value = CType(0, Long)
        '
        'txtPIDWorkBufferAddress
        '
        Me.txtPIDWorkBufferAddress.Digits = 5
        Me.txtPIDWorkBufferAddress.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Hexadecimal
        Me.txtPIDWorkBufferAddress.HideSelection = False
        Me.txtPIDWorkBufferAddress.Location = New System.Drawing.Point(128, 164)
        Me.txtPIDWorkBufferAddress.MaxLength = 5
        Me.txtPIDWorkBufferAddress.MaxValue = 1048575
        Me.txtPIDWorkBufferAddress.MinValue = CType(0, Long)
        Me.txtPIDWorkBufferAddress.Name = "txtPIDWorkBufferAddress"
        Me.txtPIDWorkBufferAddress.Size = New System.Drawing.Size(40, 20)
        Me.txtPIDWorkBufferAddress.TabIndex = 0
        Me.txtPIDWorkBufferAddress.TabStop = False
        Me.txtPIDWorkBufferAddress.Text = "00000"
        Me.txtPIDWorkBufferAddress.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtPIDWorkBufferAddress.Value = CType(0, Long)
        '
        'txtPIDDIAddress
        '
        Me.txtPIDDIAddress.Digits = 5
        Me.txtPIDDIAddress.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Hexadecimal
        Me.txtPIDDIAddress.HideSelection = False
        Me.txtPIDDIAddress.Location = New System.Drawing.Point(128, 140)
        Me.txtPIDDIAddress.MaxLength = 5
        Me.txtPIDDIAddress.MaxValue = 1048575
        Me.txtPIDDIAddress.MinValue = CType(0, Long)
        Me.txtPIDDIAddress.Name = "txtPIDDIAddress"
        Me.txtPIDDIAddress.Size = New System.Drawing.Size(40, 20)
        Me.txtPIDDIAddress.TabIndex = 3
        Me.txtPIDDIAddress.TabStop = False
        Me.txtPIDDIAddress.Text = "00000"
        Me.txtPIDDIAddress.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtPIDDIAddress.Value = CType(0, Long)
        '
        'txtPIDAMECorrectAddress
        '
        Me.txtPIDAMECorrectAddress.Digits = 5
        Me.txtPIDAMECorrectAddress.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Hexadecimal
        Me.txtPIDAMECorrectAddress.HideSelection = False
        Me.txtPIDAMECorrectAddress.Location = New System.Drawing.Point(128, 116)
        Me.txtPIDAMECorrectAddress.MaxLength = 5
        Me.txtPIDAMECorrectAddress.MaxValue = 1048575
        Me.txtPIDAMECorrectAddress.MinValue = CType(0, Long)
        Me.txtPIDAMECorrectAddress.Name = "txtPIDAMECorrectAddress"
        Me.txtPIDAMECorrectAddress.Size = New System.Drawing.Size(40, 20)
        Me.txtPIDAMECorrectAddress.TabIndex = 2
        Me.txtPIDAMECorrectAddress.TabStop = False
        Me.txtPIDAMECorrectAddress.Text = "00000"
        Me.txtPIDAMECorrectAddress.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtPIDAMECorrectAddress.Value = CType(0, Long)
        '
        'txtPIDOutputAddress
        '
        Me.txtPIDOutputAddress.Digits = 5
        Me.txtPIDOutputAddress.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Hexadecimal
        Me.txtPIDOutputAddress.HideSelection = False
        Me.txtPIDOutputAddress.Location = New System.Drawing.Point(128, 92)
        Me.txtPIDOutputAddress.MaxLength = 5
        Me.txtPIDOutputAddress.MaxValue = 1048575
        Me.txtPIDOutputAddress.MinValue = CType(0, Long)
        Me.txtPIDOutputAddress.Name = "txtPIDOutputAddress"
        Me.txtPIDOutputAddress.Size = New System.Drawing.Size(40, 20)
        Me.txtPIDOutputAddress.TabIndex = 1
        Me.txtPIDOutputAddress.TabStop = False
        Me.txtPIDOutputAddress.Text = "00000"
        Me.txtPIDOutputAddress.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtPIDOutputAddress.Value = CType(0, Long)
        '
        'txtPIDInputAddress
        '
        Me.txtPIDInputAddress.Digits = 5
        Me.txtPIDInputAddress.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Hexadecimal
        Me.txtPIDInputAddress.HideSelection = False
        Me.txtPIDInputAddress.Location = New System.Drawing.Point(128, 68)
        Me.txtPIDInputAddress.MaxLength = 5
        Me.txtPIDInputAddress.MaxValue = 1048575
        Me.txtPIDInputAddress.MinValue = CType(0, Long)
        Me.txtPIDInputAddress.Name = "txtPIDInputAddress"
        Me.txtPIDInputAddress.Size = New System.Drawing.Size(40, 20)
        Me.txtPIDInputAddress.TabIndex = 0
        Me.txtPIDInputAddress.TabStop = False
        Me.txtPIDInputAddress.Text = "00000"
        Me.txtPIDInputAddress.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtPIDInputAddress.Value = CType(0, Long)
        '
        'tabOPC
        '
        Me.tabOPC.Controls.Add(Me.btnOPCBrowser)
        Me.tabOPC.Controls.Add(Me.Label17)
        Me.tabOPC.Controls.Add(Me.txtOPCItem)
        Me.tabOPC.Location = New System.Drawing.Point(4, 22)
        Me.tabOPC.Name = "tabOPC"
        Me.tabOPC.Size = New System.Drawing.Size(448, 261)
        Me.tabOPC.TabIndex = 7
        Me.tabOPC.Text = "OPC Source"
        Me.tabOPC.UseVisualStyleBackColor = True
        '
        'btnOPCBrowser
        '
        Me.btnOPCBrowser.Location = New System.Drawing.Point(410, 15)
        Me.btnOPCBrowser.Name = "btnOPCBrowser"
        Me.btnOPCBrowser.Size = New System.Drawing.Size(32, 20)
        Me.btnOPCBrowser.TabIndex = 32
        Me.btnOPCBrowser.Text = "..."
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(9, 18)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(52, 17)
        Me.Label17.TabIndex = 22
        Me.Label17.Text = "OPC Item"
        '
        'txtOPCItem
        '
        Me.txtOPCItem.BackColor = System.Drawing.Color.White
        Me.txtOPCItem.Filter = CalvoRix.Lib.CalvoRixTextBox.AcceptFilter.FileName
        Me.txtOPCItem.Format = ""
        Me.Hlp.SetHelpKeyword(Me.txtOPCItem, "Formule")
        Me.Hlp.SetHelpNavigator(Me.txtOPCItem, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.txtOPCItem.Location = New System.Drawing.Point(67, 15)
        Me.txtOPCItem.MaxLength = 40
        Me.txtOPCItem.Name = "txtOPCItem"
        Me.Hlp.SetShowHelp(Me.txtOPCItem, True)
        Me.txtOPCItem.Size = New System.Drawing.Size(337, 20)
        Me.txtOPCItem.TabIndex = 23
        Me.txtOPCItem.UM = ""
        '
        'tabCompensatorSource
        '
        Me.tabCompensatorSource.Controls.Add(Me.txtOutFormula)
        Me.tabCompensatorSource.Controls.Add(Me.Label16)
        Me.tabCompensatorSource.Controls.Add(Me.Label13)
        Me.tabCompensatorSource.Controls.Add(Me.Label14)
        Me.tabCompensatorSource.Controls.Add(Me.Label15)
        Me.tabCompensatorSource.Controls.Add(Me.txtCompensatorSetPointAddress)
        Me.tabCompensatorSource.Controls.Add(Me.txtCompensatorOutputAddress)
        Me.tabCompensatorSource.Controls.Add(Me.txtCompensatorInputAddress)
        Me.tabCompensatorSource.Location = New System.Drawing.Point(4, 22)
        Me.tabCompensatorSource.Name = "tabCompensatorSource"
        Me.tabCompensatorSource.Size = New System.Drawing.Size(448, 261)
        Me.tabCompensatorSource.TabIndex = 6
        Me.tabCompensatorSource.Text = "Source"
        Me.tabCompensatorSource.UseVisualStyleBackColor = True
        '
        'txtOutFormula
        '
        Me.txtOutFormula.Filter = CalvoRix.Lib.CalvoRixTextBox.AcceptFilter.Formula
        Me.txtOutFormula.Format = ""
        Me.Hlp.SetHelpKeyword(Me.txtOutFormula, "Formule")
        Me.Hlp.SetHelpNavigator(Me.txtOutFormula, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.txtOutFormula.Location = New System.Drawing.Point(272, 68)
        Me.txtOutFormula.MaxLength = 100
        Me.txtOutFormula.Name = "txtOutFormula"
        Me.Hlp.SetShowHelp(Me.txtOutFormula, True)
        Me.txtOutFormula.Size = New System.Drawing.Size(168, 20)
        Me.txtOutFormula.TabIndex = 31
        Me.txtOutFormula.UM = ""
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(184, 72)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(88, 16)
        Me.Label16.TabIndex = 32
        Me.Label16.Text = "Formula Uscita"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(8, 120)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(114, 16)
        Me.Label13.TabIndex = 30
        Me.Label13.Text = "Buffer Setpoints"
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(8, 96)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(114, 24)
        Me.Label14.TabIndex = 28
        Me.Label14.Text = "Indirizzo Uscita"
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(8, 72)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(114, 16)
        Me.Label15.TabIndex = 27
        Me.Label15.Text = "Indirizzo Ingresso"
        '
        'txtCompensatorSetPointAddress
        '
        Me.txtCompensatorSetPointAddress.Digits = 5
        Me.txtCompensatorSetPointAddress.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Hexadecimal
        Me.txtCompensatorSetPointAddress.HideSelection = False
        Me.txtCompensatorSetPointAddress.Location = New System.Drawing.Point(128, 116)
        Me.txtCompensatorSetPointAddress.MaxLength = 5
        Me.txtCompensatorSetPointAddress.MaxValue = 1048575
        Me.txtCompensatorSetPointAddress.MinValue = CType(0, Long)
        Me.txtCompensatorSetPointAddress.Name = "txtCompensatorSetPointAddress"
        Me.txtCompensatorSetPointAddress.Size = New System.Drawing.Size(44, 20)
        Me.txtCompensatorSetPointAddress.TabIndex = 29
        Me.txtCompensatorSetPointAddress.TabStop = False
        Me.txtCompensatorSetPointAddress.Text = "00000"
        Me.txtCompensatorSetPointAddress.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtCompensatorSetPointAddress.Value = CType(0, Long)
        '
        'txtCompensatorOutputAddress
        '
        Me.txtCompensatorOutputAddress.Digits = 5
        Me.txtCompensatorOutputAddress.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Hexadecimal
        Me.txtCompensatorOutputAddress.HideSelection = False
        Me.txtCompensatorOutputAddress.Location = New System.Drawing.Point(128, 92)
        Me.txtCompensatorOutputAddress.MaxLength = 5
        Me.txtCompensatorOutputAddress.MaxValue = 1048575
        Me.txtCompensatorOutputAddress.MinValue = CType(0, Long)
        Me.txtCompensatorOutputAddress.Name = "txtCompensatorOutputAddress"
        Me.txtCompensatorOutputAddress.Size = New System.Drawing.Size(44, 20)
        Me.txtCompensatorOutputAddress.TabIndex = 26
        Me.txtCompensatorOutputAddress.TabStop = False
        Me.txtCompensatorOutputAddress.Text = "00000"
        Me.txtCompensatorOutputAddress.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtCompensatorOutputAddress.Value = CType(0, Long)
        '
        'txtCompensatorInputAddress
        '
        Me.txtCompensatorInputAddress.Digits = 5
        Me.txtCompensatorInputAddress.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Hexadecimal
        Me.txtCompensatorInputAddress.HideSelection = False
        Me.txtCompensatorInputAddress.Location = New System.Drawing.Point(128, 68)
        Me.txtCompensatorInputAddress.MaxLength = 5
        Me.txtCompensatorInputAddress.MaxValue = 1048575
        Me.txtCompensatorInputAddress.MinValue = CType(0, Long)
        Me.txtCompensatorInputAddress.Name = "txtCompensatorInputAddress"
        Me.txtCompensatorInputAddress.Size = New System.Drawing.Size(44, 20)
        Me.txtCompensatorInputAddress.TabIndex = 25
        Me.txtCompensatorInputAddress.TabStop = False
        Me.txtCompensatorInputAddress.Text = "00000"
        Me.txtCompensatorInputAddress.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtCompensatorInputAddress.Value = CType(0, Long)
        '
        'tabAllarms
        '
        Me.tabAllarms.Controls.Add(Me.chkEmailNotify)
        Me.tabAllarms.Controls.Add(Me.chkSMSNotify)
        Me.tabAllarms.Controls.Add(Me.chkThrowAllarm)
        Me.tabAllarms.Controls.Add(Me.chkReport)
        Me.tabAllarms.Controls.Add(Me.chkTrend)
        Me.tabAllarms.Controls.Add(Me.chkAllarm)
        Me.tabAllarms.Controls.Add(Me.lblAllarmThresholdMaxValue)
        Me.tabAllarms.Controls.Add(Me.lblAllarmThresholdMinValue)
        Me.tabAllarms.Controls.Add(Me.lblWarningThresholdMaxValue)
        Me.tabAllarms.Controls.Add(Me.lblWarningThresholdMinValue)
        Me.tabAllarms.Controls.Add(Me.txtAllarmThresholdMaxValue)
        Me.tabAllarms.Controls.Add(Me.txtAllarmThresholdMinValue)
        Me.tabAllarms.Controls.Add(Me.txtWarningThresholdMaxValue)
        Me.tabAllarms.Controls.Add(Me.txtWarningThresholdMinValue)
        Me.tabAllarms.Location = New System.Drawing.Point(4, 22)
        Me.tabAllarms.Name = "tabAllarms"
        Me.tabAllarms.Size = New System.Drawing.Size(448, 261)
        Me.tabAllarms.TabIndex = 2
        Me.tabAllarms.Text = "Allarmi Report Trend"
        Me.tabAllarms.UseVisualStyleBackColor = True
        '
        'chkEmailNotify
        '
        Me.chkEmailNotify.CheckAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.Hlp.SetHelpKeyword(Me.chkEmailNotify, "Rilevazione Allarme")
        Me.Hlp.SetHelpNavigator(Me.chkEmailNotify, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.chkEmailNotify.Location = New System.Drawing.Point(220, 34)
        Me.chkEmailNotify.Name = "chkEmailNotify"
        Me.Hlp.SetShowHelp(Me.chkEmailNotify, True)
        Me.chkEmailNotify.Size = New System.Drawing.Size(164, 16)
        Me.chkEmailNotify.TabIndex = 31
        Me.chkEmailNotify.Text = "Notifica via Email"
        '
        'chkSMSNotify
        '
        Me.chkSMSNotify.CheckAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.Hlp.SetHelpKeyword(Me.chkSMSNotify, "Rilevazione Allarme")
        Me.Hlp.SetHelpNavigator(Me.chkSMSNotify, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.chkSMSNotify.Location = New System.Drawing.Point(220, 12)
        Me.chkSMSNotify.Name = "chkSMSNotify"
        Me.Hlp.SetShowHelp(Me.chkSMSNotify, True)
        Me.chkSMSNotify.Size = New System.Drawing.Size(164, 16)
        Me.chkSMSNotify.TabIndex = 26
        Me.chkSMSNotify.Text = "Notifica via SMS"
        '
        'chkThrowAllarm
        '
        Me.chkThrowAllarm.CheckAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.Hlp.SetHelpKeyword(Me.chkThrowAllarm, "Rilevazione Allarme")
        Me.Hlp.SetHelpNavigator(Me.chkThrowAllarm, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.chkThrowAllarm.Location = New System.Drawing.Point(8, 34)
        Me.chkThrowAllarm.Name = "chkThrowAllarm"
        Me.Hlp.SetShowHelp(Me.chkThrowAllarm, True)
        Me.chkThrowAllarm.Size = New System.Drawing.Size(164, 16)
        Me.chkThrowAllarm.TabIndex = 25
        Me.chkThrowAllarm.Text = "Scatena Allarme quando 0"
        Me.chkThrowAllarm.Visible = False
        '
        'chkReport
        '
        Me.chkReport.CheckAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.Hlp.SetHelpKeyword(Me.chkReport, "Rilevazione Allarme")
        Me.Hlp.SetHelpNavigator(Me.chkReport, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.chkReport.Location = New System.Drawing.Point(8, 68)
        Me.chkReport.Name = "chkReport"
        Me.Hlp.SetShowHelp(Me.chkReport, True)
        Me.chkReport.Size = New System.Drawing.Size(212, 16)
        Me.chkReport.TabIndex = 24
        Me.chkReport.Text = "Abilita generazione del report"
        '
        'chkTrend
        '
        Me.chkTrend.CheckAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.Hlp.SetHelpKeyword(Me.chkTrend, "Rilevazione Allarme")
        Me.Hlp.SetHelpNavigator(Me.chkTrend, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.chkTrend.Location = New System.Drawing.Point(8, 88)
        Me.chkTrend.Name = "chkTrend"
        Me.Hlp.SetShowHelp(Me.chkTrend, True)
        Me.chkTrend.Size = New System.Drawing.Size(212, 16)
        Me.chkTrend.TabIndex = 23
        Me.chkTrend.Text = "Abilita trend"
        '
        'chkAllarm
        '
        Me.chkAllarm.CheckAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.Hlp.SetHelpKeyword(Me.chkAllarm, "Rilevazione Allarme")
        Me.Hlp.SetHelpNavigator(Me.chkAllarm, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.chkAllarm.Location = New System.Drawing.Point(8, 12)
        Me.chkAllarm.Name = "chkAllarm"
        Me.Hlp.SetShowHelp(Me.chkAllarm, True)
        Me.chkAllarm.Size = New System.Drawing.Size(192, 16)
        Me.chkAllarm.TabIndex = 22
        Me.chkAllarm.Text = "Abilita rilevazione Allarme"
        '
        'lblAllarmThresholdMaxValue
        '
        Me.lblAllarmThresholdMaxValue.Location = New System.Drawing.Point(244, 180)
        Me.lblAllarmThresholdMaxValue.Name = "lblAllarmThresholdMaxValue"
        Me.lblAllarmThresholdMaxValue.Size = New System.Drawing.Size(110, 16)
        Me.lblAllarmThresholdMaxValue.TabIndex = 11
        Me.lblAllarmThresholdMaxValue.Text = "Soglia Max di Allarme"
        Me.lblAllarmThresholdMaxValue.Visible = False
        '
        'lblAllarmThresholdMinValue
        '
        Me.lblAllarmThresholdMinValue.Location = New System.Drawing.Point(244, 152)
        Me.lblAllarmThresholdMinValue.Name = "lblAllarmThresholdMinValue"
        Me.lblAllarmThresholdMinValue.Size = New System.Drawing.Size(116, 16)
        Me.lblAllarmThresholdMinValue.TabIndex = 10
        Me.lblAllarmThresholdMinValue.Text = "Soglia Min di Allarme"
        Me.lblAllarmThresholdMinValue.Visible = False
        '
        'lblWarningThresholdMaxValue
        '
        Me.lblWarningThresholdMaxValue.Location = New System.Drawing.Point(8, 180)
        Me.lblWarningThresholdMaxValue.Name = "lblWarningThresholdMaxValue"
        Me.lblWarningThresholdMaxValue.Size = New System.Drawing.Size(114, 16)
        Me.lblWarningThresholdMaxValue.TabIndex = 9
        Me.lblWarningThresholdMaxValue.Text = "Soglia Max di Warning"
        Me.lblWarningThresholdMaxValue.Visible = False
        '
        'lblWarningThresholdMinValue
        '
        Me.lblWarningThresholdMinValue.Location = New System.Drawing.Point(8, 152)
        Me.lblWarningThresholdMinValue.Name = "lblWarningThresholdMinValue"
        Me.lblWarningThresholdMinValue.Size = New System.Drawing.Size(114, 20)
        Me.lblWarningThresholdMinValue.TabIndex = 8
        Me.lblWarningThresholdMinValue.Text = "Soglia Min di Warning"
        Me.lblWarningThresholdMinValue.Visible = False
        '
        'txtAllarmThresholdMaxValue
        '
        Me.txtAllarmThresholdMaxValue.Digits = 3
        Me.Hlp.SetHelpKeyword(Me.txtAllarmThresholdMaxValue, "Indicatore Numerico")
        Me.Hlp.SetHelpNavigator(Me.txtAllarmThresholdMaxValue, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.txtAllarmThresholdMaxValue, "")
        Me.txtAllarmThresholdMaxValue.Location = New System.Drawing.Point(360, 176)
        Me.txtAllarmThresholdMaxValue.Name = "txtAllarmThresholdMaxValue"
        Me.Hlp.SetShowHelp(Me.txtAllarmThresholdMaxValue, True)
        Me.txtAllarmThresholdMaxValue.Signed = True
        Me.txtAllarmThresholdMaxValue.Size = New System.Drawing.Size(68, 20)
        Me.txtAllarmThresholdMaxValue.TabIndex = 30
        Me.txtAllarmThresholdMaxValue.Text = "65535.000"
        Me.txtAllarmThresholdMaxValue.Value = 65535
        Me.txtAllarmThresholdMaxValue.Visible = False
        '
        'txtAllarmThresholdMinValue
        '
        Me.txtAllarmThresholdMinValue.Digits = 3
        Me.Hlp.SetHelpKeyword(Me.txtAllarmThresholdMinValue, "Indicatore Numerico")
        Me.Hlp.SetHelpNavigator(Me.txtAllarmThresholdMinValue, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.txtAllarmThresholdMinValue, "")
        Me.txtAllarmThresholdMinValue.Location = New System.Drawing.Point(360, 152)
        Me.txtAllarmThresholdMinValue.Name = "txtAllarmThresholdMinValue"
        Me.Hlp.SetShowHelp(Me.txtAllarmThresholdMinValue, True)
        Me.txtAllarmThresholdMinValue.Signed = True
        Me.txtAllarmThresholdMinValue.Size = New System.Drawing.Size(68, 20)
        Me.txtAllarmThresholdMinValue.TabIndex = 29
        Me.txtAllarmThresholdMinValue.Text = "0.000"
        Me.txtAllarmThresholdMinValue.Value = 0
        Me.txtAllarmThresholdMinValue.Visible = False
        '
        'txtWarningThresholdMaxValue
        '
        Me.txtWarningThresholdMaxValue.Digits = 3
        Me.Hlp.SetHelpKeyword(Me.txtWarningThresholdMaxValue, "Indicatore Numerico")
        Me.Hlp.SetHelpNavigator(Me.txtWarningThresholdMaxValue, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.txtWarningThresholdMaxValue, "")
        Me.txtWarningThresholdMaxValue.Location = New System.Drawing.Point(128, 176)
        Me.txtWarningThresholdMaxValue.Name = "txtWarningThresholdMaxValue"
        Me.Hlp.SetShowHelp(Me.txtWarningThresholdMaxValue, True)
        Me.txtWarningThresholdMaxValue.Signed = True
        Me.txtWarningThresholdMaxValue.Size = New System.Drawing.Size(68, 20)
        Me.txtWarningThresholdMaxValue.TabIndex = 28
        Me.txtWarningThresholdMaxValue.Text = "65535.000"
        Me.txtWarningThresholdMaxValue.Value = 65535
        Me.txtWarningThresholdMaxValue.Visible = False
        '
        'txtWarningThresholdMinValue
        '
        Me.txtWarningThresholdMinValue.Digits = 3
        Me.Hlp.SetHelpKeyword(Me.txtWarningThresholdMinValue, "Indicatore Numerico")
        Me.Hlp.SetHelpNavigator(Me.txtWarningThresholdMinValue, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.txtWarningThresholdMinValue, "")
        Me.txtWarningThresholdMinValue.Location = New System.Drawing.Point(128, 152)
        Me.txtWarningThresholdMinValue.Name = "txtWarningThresholdMinValue"
        Me.Hlp.SetShowHelp(Me.txtWarningThresholdMinValue, True)
        Me.txtWarningThresholdMinValue.Signed = True
        Me.txtWarningThresholdMinValue.Size = New System.Drawing.Size(68, 20)
        Me.txtWarningThresholdMinValue.TabIndex = 27
        Me.txtWarningThresholdMinValue.Text = "0.000"
        Me.txtWarningThresholdMinValue.Value = 0
        Me.txtWarningThresholdMinValue.Visible = False
        '
        'tabDataLogger
        '
        Me.tabDataLogger.Controls.Add(Me.cmbDLResetBit)
        Me.tabDataLogger.Controls.Add(Me.txtDLReset)
        Me.tabDataLogger.Controls.Add(Me.Label6)
        Me.tabDataLogger.Controls.Add(Me.chkIsDateTime)
        Me.tabDataLogger.Controls.Add(Me.Label25)
        Me.tabDataLogger.Controls.Add(Me.txtDLSamplingTime)
        Me.tabDataLogger.Controls.Add(Me.Label24)
        Me.tabDataLogger.Controls.Add(Me.txtDLSize)
        Me.tabDataLogger.Controls.Add(Me.txtDLData)
        Me.tabDataLogger.Controls.Add(Me.Label23)
        Me.tabDataLogger.Controls.Add(Me.Label21)
        Me.tabDataLogger.Controls.Add(Me.Label22)
        Me.tabDataLogger.Controls.Add(Me.txtDLChannel)
        Me.tabDataLogger.Controls.Add(Me.txtDLHeader)
        Me.tabDataLogger.Controls.Add(Me.txtDLWKBBuffer)
        Me.tabDataLogger.Controls.Add(Me.Label20)
        Me.tabDataLogger.Controls.Add(Me.btnRemoveTrack)
        Me.tabDataLogger.Controls.Add(Me.btnAddTrack)
        Me.tabDataLogger.Controls.Add(Me.lstTracks)
        Me.tabDataLogger.Controls.Add(Me.grpTrack)
        Me.tabDataLogger.Location = New System.Drawing.Point(4, 22)
        Me.tabDataLogger.Name = "tabDataLogger"
        Me.tabDataLogger.Size = New System.Drawing.Size(448, 261)
        Me.tabDataLogger.TabIndex = 8
        Me.tabDataLogger.Text = "Source"
        Me.tabDataLogger.UseVisualStyleBackColor = True
        '
        'chkIsDateTime
        '
        Me.chkIsDateTime.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Hlp.SetHelpKeyword(Me.chkIsDateTime, "Rilevazione Allarme")
        Me.Hlp.SetHelpNavigator(Me.chkIsDateTime, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.chkIsDateTime.Location = New System.Drawing.Point(194, 89)
        Me.chkIsDateTime.Name = "chkIsDateTime"
        Me.Hlp.SetShowHelp(Me.chkIsDateTime, True)
        Me.chkIsDateTime.Size = New System.Drawing.Size(130, 25)
        Me.chkIsDateTime.TabIndex = 33
        Me.chkIsDateTime.Text = "Tempo Data Ora"
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(4, 125)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(131, 20)
        Me.Label25.TabIndex = 25
        Me.Label25.Text = "Tempo Campionamento"
        '
        'txtDLSamplingTime
        '
        Me.txtDLSamplingTime.Digits = 0
        Me.Hlp.SetHelpKeyword(Me.txtDLSamplingTime, "")
        Me.Hlp.SetHelpNavigator(Me.txtDLSamplingTime, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.txtDLSamplingTime, "")
        Me.txtDLSamplingTime.Location = New System.Drawing.Point(141, 121)
        Me.txtDLSamplingTime.MaxLength = 8
        Me.txtDLSamplingTime.Name = "txtDLSamplingTime"
        Me.Hlp.SetShowHelp(Me.txtDLSamplingTime, True)
        Me.txtDLSamplingTime.Signed = False
        Me.txtDLSamplingTime.Size = New System.Drawing.Size(47, 20)
        Me.txtDLSamplingTime.TabIndex = 24
        Me.txtDLSamplingTime.Text = "0"
        Me.txtDLSamplingTime.Value = 0
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(4, 97)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(105, 17)
        Me.Label24.TabIndex = 23
        Me.Label24.Text = "Campioni Totali"
        '
        'txtDLSize
        '
        Me.txtDLSize.Digits = 0
        Me.Hlp.SetHelpKeyword(Me.txtDLSize, "")
        Me.Hlp.SetHelpNavigator(Me.txtDLSize, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.txtDLSize, "")
        Me.txtDLSize.Location = New System.Drawing.Point(141, 93)
        Me.txtDLSize.MaxLength = 8
        Me.txtDLSize.Name = "txtDLSize"
        Me.Hlp.SetShowHelp(Me.txtDLSize, True)
        Me.txtDLSize.Signed = False
        Me.txtDLSize.Size = New System.Drawing.Size(47, 20)
        Me.txtDLSize.TabIndex = 22
        Me.txtDLSize.Text = "0"
        Me.txtDLSize.Value = 0
        '
        'txtDLData
        '
        Me.txtDLData.Digits = 6
        Me.txtDLData.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Hexadecimal
        Me.Hlp.SetHelpKeyword(Me.txtDLData, "Indirizzo del Tag")
        Me.Hlp.SetHelpNavigator(Me.txtDLData, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.txtDLData.HideSelection = False
        Me.txtDLData.Location = New System.Drawing.Point(277, 64)
        Me.txtDLData.MaxLength = 6
        Me.txtDLData.MaxValue = 16777215
        Me.txtDLData.MinValue = CType(0, Long)
        Me.txtDLData.Name = "txtDLData"
        Me.Hlp.SetShowHelp(Me.txtDLData, True)
        Me.txtDLData.Size = New System.Drawing.Size(47, 20)
        Me.txtDLData.TabIndex = 19
        Me.txtDLData.TabStop = False
        Me.txtDLData.Text = "000000"
        Me.txtDLData.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtDLData.Value = CType(0, Long)
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(198, 66)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(74, 17)
        Me.Label23.TabIndex = 20
        Me.Label23.Text = "Array dei dati"
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(4, 12)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(120, 16)
        Me.Label21.TabIndex = 17
        Me.Label21.Text = "Canale"
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(4, 39)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(120, 16)
        Me.Label22.TabIndex = 18
        Me.Label22.Text = "Header (HEX)"
        '
        'txtDLChannel
        '
        Me.txtDLChannel.Digits = 2
        Me.txtDLChannel.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Hexadecimal
        Me.Hlp.SetHelpKeyword(Me.txtDLChannel, "Indirizzo del Tag")
        Me.Hlp.SetHelpNavigator(Me.txtDLChannel, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.txtDLChannel, "Canale di comunicazione su cui richiedere il tag. Ad ogni canale corrisponde un " & _
                "driver PLC ed una periferica di comunicazione.")
        Me.txtDLChannel.HideSelection = False
        Me.txtDLChannel.Location = New System.Drawing.Point(141, 8)
        Me.txtDLChannel.MaxLength = 2
        Me.txtDLChannel.MaxValue = 255
        Me.txtDLChannel.MinValue = CType(1, Long)
        Me.txtDLChannel.Name = "txtDLChannel"
        Me.Hlp.SetShowHelp(Me.txtDLChannel, True)
        Me.txtDLChannel.Size = New System.Drawing.Size(20, 20)
        Me.txtDLChannel.TabIndex = 15
        Me.txtDLChannel.TabStop = False
        Me.txtDLChannel.Text = "01"
        Me.txtDLChannel.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtDLChannel.Value = CType(1, Long)
        '
        'txtDLHeader
        '
        Me.txtDLHeader.Digits = 5
        Me.txtDLHeader.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Hexadecimal
        Me.Hlp.SetHelpKeyword(Me.txtDLHeader, "Indirizzo del Tag")
        Me.Hlp.SetHelpNavigator(Me.txtDLHeader, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.txtDLHeader.HideSelection = False
        Me.txtDLHeader.Location = New System.Drawing.Point(141, 36)
        Me.txtDLHeader.MaxLength = 5
        Me.txtDLHeader.MaxValue = 1048575
        Me.txtDLHeader.MinValue = CType(0, Long)
        Me.txtDLHeader.Name = "txtDLHeader"
        Me.Hlp.SetShowHelp(Me.txtDLHeader, True)
        Me.txtDLHeader.Size = New System.Drawing.Size(40, 20)
        Me.txtDLHeader.TabIndex = 16
        Me.txtDLHeader.TabStop = False
        Me.txtDLHeader.Text = "00000"
        Me.txtDLHeader.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtDLHeader.Value = CType(0, Long)
        '
        'txtDLWKBBuffer
        '
        Me.txtDLWKBBuffer.Digits = 6
        Me.txtDLWKBBuffer.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Hexadecimal
        Me.Hlp.SetHelpKeyword(Me.txtDLWKBBuffer, "Indirizzo del Tag")
        Me.Hlp.SetHelpNavigator(Me.txtDLWKBBuffer, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.txtDLWKBBuffer.HideSelection = False
        Me.txtDLWKBBuffer.Location = New System.Drawing.Point(141, 64)
        Me.txtDLWKBBuffer.MaxLength = 6
        Me.txtDLWKBBuffer.MaxValue = 16777215
        Me.txtDLWKBBuffer.MinValue = CType(0, Long)
        Me.txtDLWKBBuffer.Name = "txtDLWKBBuffer"
        Me.Hlp.SetShowHelp(Me.txtDLWKBBuffer, True)
        Me.txtDLWKBBuffer.Size = New System.Drawing.Size(47, 20)
        Me.txtDLWKBBuffer.TabIndex = 13
        Me.txtDLWKBBuffer.TabStop = False
        Me.txtDLWKBBuffer.Text = "000000"
        Me.txtDLWKBBuffer.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtDLWKBBuffer.Value = CType(0, Long)
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(4, 67)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(120, 15)
        Me.Label20.TabIndex = 14
        Me.Label20.Text = "Buffer di Lavoro BK"
        '
        'btnRemoveTrack
        '
        Me.btnRemoveTrack.Location = New System.Drawing.Point(396, 95)
        Me.btnRemoveTrack.Name = "btnRemoveTrack"
        Me.btnRemoveTrack.Size = New System.Drawing.Size(22, 21)
        Me.btnRemoveTrack.TabIndex = 3
        Me.btnRemoveTrack.Text = "-"
        Me.btnRemoveTrack.UseVisualStyleBackColor = True
        '
        'btnAddTrack
        '
        Me.btnAddTrack.Location = New System.Drawing.Point(421, 95)
        Me.btnAddTrack.Name = "btnAddTrack"
        Me.btnAddTrack.Size = New System.Drawing.Size(22, 21)
        Me.btnAddTrack.TabIndex = 2
        Me.btnAddTrack.Text = "+"
        Me.btnAddTrack.UseVisualStyleBackColor = True
        '
        'lstTracks
        '
        Me.lstTracks.FormattingEnabled = True
        Me.lstTracks.Location = New System.Drawing.Point(333, 12)
        Me.lstTracks.Name = "lstTracks"
        Me.lstTracks.Size = New System.Drawing.Size(109, 82)
        Me.lstTracks.TabIndex = 1
        '
        'grpTrack
        '
        Me.grpTrack.Controls.Add(Me.chkIsPointer)
        Me.grpTrack.Controls.Add(Me.txtTrackPointer)
        Me.grpTrack.Controls.Add(Me.Label19)
        Me.grpTrack.Controls.Add(Me.cmbTrackType)
        Me.grpTrack.Controls.Add(Me.txtTrackRemark)
        Me.grpTrack.Controls.Add(Me.txtTrackName)
        Me.grpTrack.Controls.Add(Me.txtTrackFormula)
        Me.grpTrack.Controls.Add(Me.Label18)
        Me.grpTrack.Controls.Add(Me.Label12)
        Me.grpTrack.Controls.Add(Me.Label11)
        Me.grpTrack.Controls.Add(Me.txtTrackEU)
        Me.grpTrack.Controls.Add(Me.Label9)
        Me.grpTrack.Controls.Add(Me.txtTrackFormat)
        Me.grpTrack.Controls.Add(Me.Label3)
        Me.grpTrack.Location = New System.Drawing.Point(4, 157)
        Me.grpTrack.Name = "grpTrack"
        Me.grpTrack.Size = New System.Drawing.Size(438, 101)
        Me.grpTrack.TabIndex = 0
        Me.grpTrack.TabStop = False
        Me.grpTrack.Text = "Traccia 1"
        '
        'chkIsPointer
        '
        Me.chkIsPointer.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Hlp.SetHelpKeyword(Me.chkIsPointer, "Rilevazione Allarme")
        Me.Hlp.SetHelpNavigator(Me.chkIsPointer, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.chkIsPointer.Location = New System.Drawing.Point(302, 17)
        Me.chkIsPointer.Name = "chkIsPointer"
        Me.Hlp.SetShowHelp(Me.chkIsPointer, True)
        Me.chkIsPointer.Size = New System.Drawing.Size(75, 25)
        Me.chkIsPointer.TabIndex = 32
        Me.chkIsPointer.Text = "Puntatore"
        '
        'txtTrackPointer
        '
        Me.txtTrackPointer.Digits = 6
        Me.txtTrackPointer.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Hexadecimal
        Me.Hlp.SetHelpKeyword(Me.txtTrackPointer, "Indirizzo del Tag")
        Me.Hlp.SetHelpNavigator(Me.txtTrackPointer, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.txtTrackPointer.HideSelection = False
        Me.txtTrackPointer.Location = New System.Drawing.Point(383, 19)
        Me.txtTrackPointer.MaxLength = 6
        Me.txtTrackPointer.MaxValue = 16777215
        Me.txtTrackPointer.MinValue = CType(0, Long)
        Me.txtTrackPointer.Name = "txtTrackPointer"
        Me.Hlp.SetShowHelp(Me.txtTrackPointer, True)
        Me.txtTrackPointer.Size = New System.Drawing.Size(47, 20)
        Me.txtTrackPointer.TabIndex = 11
        Me.txtTrackPointer.TabStop = False
        Me.txtTrackPointer.Text = "000000"
        Me.txtTrackPointer.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtTrackPointer.Value = CType(0, Long)
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(172, 23)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(32, 19)
        Me.Label19.TabIndex = 23
        Me.Label19.Text = "Tipo"
        '
        'cmbTrackType
        '
        Me.cmbTrackType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Hlp.SetHelpKeyword(Me.cmbTrackType, "Indirizzo del Tag")
        Me.Hlp.SetHelpNavigator(Me.cmbTrackType, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.cmbTrackType.Items.AddRange(New Object() {"BOOL", "BYTE", "SBYTE", "SHORT", "USHORT", "INT", "UINT", "LONG", "ULONG"})
        Me.cmbTrackType.Location = New System.Drawing.Point(207, 20)
        Me.cmbTrackType.MaxDropDownItems = 4
        Me.cmbTrackType.Name = "cmbTrackType"
        Me.Hlp.SetShowHelp(Me.cmbTrackType, True)
        Me.cmbTrackType.Size = New System.Drawing.Size(89, 21)
        Me.cmbTrackType.TabIndex = 22
        '
        'txtTrackRemark
        '
        Me.txtTrackRemark.Filter = CalvoRix.Lib.CalvoRixTextBox.AcceptFilter.Formula
        Me.txtTrackRemark.Format = ""
        Me.Hlp.SetHelpKeyword(Me.txtTrackRemark, "Formule")
        Me.Hlp.SetHelpNavigator(Me.txtTrackRemark, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.txtTrackRemark.Location = New System.Drawing.Point(68, 47)
        Me.txtTrackRemark.MaxLength = 200
        Me.txtTrackRemark.Name = "txtTrackRemark"
        Me.Hlp.SetShowHelp(Me.txtTrackRemark, True)
        Me.txtTrackRemark.Size = New System.Drawing.Size(362, 20)
        Me.txtTrackRemark.TabIndex = 20
        Me.txtTrackRemark.UM = ""
        '
        'txtTrackName
        '
        Me.txtTrackName.Filter = CalvoRix.Lib.CalvoRixTextBox.AcceptFilter.Formula
        Me.txtTrackName.Format = ""
        Me.Hlp.SetHelpKeyword(Me.txtTrackName, "Formule")
        Me.Hlp.SetHelpNavigator(Me.txtTrackName, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.txtTrackName.Location = New System.Drawing.Point(68, 21)
        Me.txtTrackName.MaxLength = 200
        Me.txtTrackName.Name = "txtTrackName"
        Me.Hlp.SetShowHelp(Me.txtTrackName, True)
        Me.txtTrackName.Size = New System.Drawing.Size(90, 20)
        Me.txtTrackName.TabIndex = 18
        Me.txtTrackName.UM = ""
        '
        'txtTrackFormula
        '
        Me.txtTrackFormula.Filter = CalvoRix.Lib.CalvoRixTextBox.AcceptFilter.Formula
        Me.txtTrackFormula.Format = ""
        Me.Hlp.SetHelpKeyword(Me.txtTrackFormula, "Formule")
        Me.Hlp.SetHelpNavigator(Me.txtTrackFormula, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.txtTrackFormula.Location = New System.Drawing.Point(68, 73)
        Me.txtTrackFormula.MaxLength = 200
        Me.txtTrackFormula.Name = "txtTrackFormula"
        Me.Hlp.SetShowHelp(Me.txtTrackFormula, True)
        Me.txtTrackFormula.Size = New System.Drawing.Size(80, 20)
        Me.txtTrackFormula.TabIndex = 12
        Me.txtTrackFormula.UM = ""
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(6, 48)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(72, 20)
        Me.Label18.TabIndex = 21
        Me.Label18.Text = "Commento"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(6, 22)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(41, 17)
        Me.Label12.TabIndex = 19
        Me.Label12.Text = "Nome"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(343, 77)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(32, 19)
        Me.Label11.TabIndex = 17
        Me.Label11.Text = "UM"
        '
        'txtTrackEU
        '
        Me.txtTrackEU.Filter = CalvoRix.Lib.CalvoRixTextBox.AcceptFilter.Formula
        Me.txtTrackEU.Format = ""
        Me.Hlp.SetHelpKeyword(Me.txtTrackEU, "Formule")
        Me.Hlp.SetHelpNavigator(Me.txtTrackEU, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.txtTrackEU.Location = New System.Drawing.Point(381, 73)
        Me.txtTrackEU.MaxLength = 200
        Me.txtTrackEU.Name = "txtTrackEU"
        Me.Hlp.SetShowHelp(Me.txtTrackEU, True)
        Me.txtTrackEU.Size = New System.Drawing.Size(49, 20)
        Me.txtTrackEU.TabIndex = 16
        Me.txtTrackEU.UM = ""
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(160, 76)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(52, 16)
        Me.Label9.TabIndex = 15
        Me.Label9.Text = "Formato"
        '
        'txtTrackFormat
        '
        Me.txtTrackFormat.Filter = CalvoRix.Lib.CalvoRixTextBox.AcceptFilter.Formula
        Me.txtTrackFormat.Format = ""
        Me.Hlp.SetHelpKeyword(Me.txtTrackFormat, "Formule")
        Me.Hlp.SetHelpNavigator(Me.txtTrackFormat, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.txtTrackFormat.Location = New System.Drawing.Point(213, 73)
        Me.txtTrackFormat.MaxLength = 200
        Me.txtTrackFormat.Name = "txtTrackFormat"
        Me.Hlp.SetShowHelp(Me.txtTrackFormat, True)
        Me.txtTrackFormat.Size = New System.Drawing.Size(73, 20)
        Me.txtTrackFormat.TabIndex = 14
        Me.txtTrackFormat.UM = ""
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(6, 75)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(46, 18)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "Formula"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancel.Location = New System.Drawing.Point(92, 297)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(76, 32)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Annulla"
        '
        'btnApply
        '
        Me.btnApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnApply.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnApply.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnApply.Location = New System.Drawing.Point(4, 297)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(76, 32)
        Me.btnApply.TabIndex = 1
        Me.btnApply.Text = "Applica"
        '
        'Hlp
        '
        Me.Hlp.HelpNamespace = "Guida.chm"
        '
        'btnKeyboard
        '
        Me.btnKeyboard.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnKeyboard.Image = My.Resources.Resources.tastiera2
        Me.btnKeyboard.Location = New System.Drawing.Point(422, 297)
        Me.btnKeyboard.Name = "btnKeyboard"
        Me.btnKeyboard.Size = New System.Drawing.Size(38, 32)
        Me.btnKeyboard.TabIndex = 9
        Me.btnKeyboard.UseVisualStyleBackColor = True
        '
        'txtDLReset
        '
        Me.txtDLReset.Digits = 6
        Me.txtDLReset.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Hexadecimal
        Me.Hlp.SetHelpKeyword(Me.txtDLReset, "Indirizzo del Tag")
        Me.Hlp.SetHelpNavigator(Me.txtDLReset, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.txtDLReset.HideSelection = False
        Me.txtDLReset.Location = New System.Drawing.Point(280, 120)
        Me.txtDLReset.MaxLength = 6
        Me.txtDLReset.MaxValue = 16777215
        Me.txtDLReset.MinValue = CType(0, Long)
        Me.txtDLReset.Name = "txtDLReset"
        Me.Hlp.SetShowHelp(Me.txtDLReset, True)
        Me.txtDLReset.Size = New System.Drawing.Size(47, 20)
        Me.txtDLReset.TabIndex = 34
        Me.txtDLReset.TabStop = False
        Me.txtDLReset.Text = "000000"
        Me.txtDLReset.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtDLReset.Value = CType(0, Long)
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(197, 125)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(75, 15)
        Me.Label6.TabIndex = 35
        Me.Label6.Text = "Reset"
        '
        'cmbDLResetBit
        '
        Me.cmbDLResetBit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDLResetBit.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7"})
        Me.cmbDLResetBit.Location = New System.Drawing.Point(333, 119)
        Me.cmbDLResetBit.MaxDropDownItems = 4
        Me.cmbDLResetBit.Name = "cmbDLResetBit"
        Me.cmbDLResetBit.Size = New System.Drawing.Size(36, 21)
        Me.cmbDLResetBit.TabIndex = 36
        Me.tlt.SetToolTip(Me.cmbDLResetBit, "Bit dell'Azione Diretta o Inversa")
        '
        'UITagProperties
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(466, 335)
        Me.Controls.Add(Me.btnKeyboard)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.tab)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.Hlp.SetHelpKeyword(Me, "tags")
        Me.Hlp.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "UITagProperties"
        Me.Hlp.SetShowHelp(Me, True)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Proprietà Tag"
        Me.tab.ResumeLayout(False)
        Me.tabGeneral.ResumeLayout(False)
        Me.tabGeneral.PerformLayout()
        Me.tabAccess.ResumeLayout(False)
        Me.tabAccess.PerformLayout()
        Me.TabExtendedSource.ResumeLayout(False)
        Me.TabExtendedSource.PerformLayout()
        Me.TabSource.ResumeLayout(False)
        Me.TabSource.PerformLayout()
        Me.TabPIDSource.ResumeLayout(False)
        Me.TabPIDSource.PerformLayout()
        Me.tabOPC.ResumeLayout(False)
        Me.tabOPC.PerformLayout()
        Me.tabCompensatorSource.ResumeLayout(False)
        Me.tabCompensatorSource.PerformLayout()
        Me.tabAllarms.ResumeLayout(False)
        Me.tabAllarms.PerformLayout()
        Me.tabDataLogger.ResumeLayout(False)
        Me.tabDataLogger.PerformLayout()
        Me.grpTrack.ResumeLayout(False)
        Me.grpTrack.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
