Namespace Client.UserInterfaces
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UIDesignTimeIconProperties
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents tabModuloIcon As System.Windows.Forms.TabPage
    Friend WithEvents txtChannel As CalvoRix.Lib.CalvoRixNumericLinkBox
    Friend WithEvents txtPLCCode As CalvoRix.Lib.CalvoRixNumericLinkBox
    Friend WithEvents lblChannel As System.Windows.Forms.Label
    Friend WithEvents lblHeader As System.Windows.Forms.Label


    Protected WithEvents btnKeyboard As System.Windows.Forms.Button

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtName As CalvoRix.Lib.CalvoRixTextBox
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents lblBackgroundImage As System.Windows.Forms.Label
    Friend WithEvents lblTrueText As System.Windows.Forms.Label
    Friend WithEvents txtTrueText As System.Windows.Forms.TextBox
    Friend WithEvents lstimgTrue As CalvoRix.Lib.ImageChoicer
    Friend WithEvents lbllstimgTrue As System.Windows.Forms.Label
    Friend WithEvents lstimgFalse As CalvoRix.Lib.ImageChoicer
    Friend WithEvents txtFalseText As System.Windows.Forms.TextBox
    Friend WithEvents TabGeneral As System.Windows.Forms.TabPage
    Friend WithEvents TabOutputDigital As System.Windows.Forms.TabPage
    Friend WithEvents lblFormat As System.Windows.Forms.Label
    Friend WithEvents cmbFormat As System.Windows.Forms.ComboBox
    Friend WithEvents TabTags As System.Windows.Forms.TabPage
    Friend WithEvents btnAddTag As System.Windows.Forms.Button
    Friend WithEvents btnCreateTag As System.Windows.Forms.Button
    Friend WithEvents btnModify As System.Windows.Forms.Button
    Friend WithEvents TabAspect As System.Windows.Forms.TabPage
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents colForeground As CalvoRix.Lib.ColorChoicer
    Friend WithEvents tab As System.Windows.Forms.TabControl
    Friend WithEvents lbllstTags As System.Windows.Forms.Label
    Friend WithEvents colBackground As CalvoRix.Lib.ColorChoicer
    Friend WithEvents chkTrasparentBackground As System.Windows.Forms.CheckBox
    Friend WithEvents lblBackground As System.Windows.Forms.Label
    Friend WithEvents lblForeground As System.Windows.Forms.Label
    Friend WithEvents chkBord As System.Windows.Forms.CheckBox
    Friend WithEvents colBord As CalvoRix.Lib.ColorChoicer
    Friend WithEvents lblBordColor As System.Windows.Forms.Label
    Friend WithEvents lstimgBackGround As CalvoRix.Lib.ImageChoicer
    Friend WithEvents chkSelectable As System.Windows.Forms.CheckBox
    Friend WithEvents chkInverseLogic As System.Windows.Forms.CheckBox
    Friend WithEvents tlt As System.Windows.Forms.ToolTip
    Friend WithEvents lblDigits As System.Windows.Forms.Label
    Friend WithEvents cmbDigits As System.Windows.Forms.ComboBox
    Friend WithEvents lblUM As System.Windows.Forms.Label
    Friend WithEvents txtUM As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tabOutputAnalog As System.Windows.Forms.TabPage
    Friend WithEvents txtMaxValue As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtMinValue As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents tabText As System.Windows.Forms.TabPage
    Friend WithEvents lblFont As System.Windows.Forms.Label
    Friend WithEvents fntForeground As CalvoRix.Lib.FontChoicer
    Friend WithEvents lblYText As System.Windows.Forms.Label
    Friend WithEvents lblXText As System.Windows.Forms.Label
    Friend WithEvents colText As CalvoRix.Lib.ColorChoicer
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkTextVisible As System.Windows.Forms.CheckBox
    Friend WithEvents Hlp As System.Windows.Forms.HelpProvider
    Friend WithEvents lblTagName As System.Windows.Forms.Label
    Friend WithEvents txtXText As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtYText As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents tabSysCode As System.Windows.Forms.TabPage
    Friend WithEvents txtLeftClick As System.Windows.Forms.TextBox
    Friend WithEvents lblLeftClick As System.Windows.Forms.Label
    Friend WithEvents txtRigthClick As System.Windows.Forms.TextBox
    Friend WithEvents lblRigthClick As System.Windows.Forms.Label
    Friend WithEvents chkPIDParametersSimplified As System.Windows.Forms.CheckBox
    Friend WithEvents chkModifyAutoMan As System.Windows.Forms.CheckBox
    Friend WithEvents tabFormat2 As System.Windows.Forms.TabPage
    Friend WithEvents txtMaxValue2 As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtMinValue2 As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtUM2 As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmbDigits2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cmbFormat2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtPosY As CalvoRix.Lib.CalvoRixDigitalNumber
    Friend WithEvents txtPosX As CalvoRix.Lib.CalvoRixDigitalNumber
    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tab = New System.Windows.Forms.TabControl()
        Me.TabGeneral = New System.Windows.Forms.TabPage()
        Me.txtPosY = New CalvoRix.Lib.CalvoRixDigitalNumber()
        Me.txtPosX = New CalvoRix.Lib.CalvoRixDigitalNumber()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtDescription = New System.Windows.Forms.TextBox()
        Me.txtName = New CalvoRix.Lib.CalvoRixTextBox()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.lblName = New System.Windows.Forms.Label()
        Me.TabTags = New System.Windows.Forms.TabPage()
        Me.btnAddTag = New System.Windows.Forms.Button()
        Me.lblTagName = New System.Windows.Forms.Label()
        Me.lbllstTags = New System.Windows.Forms.Label()
        Me.btnModify = New System.Windows.Forms.Button()
        Me.btnCreateTag = New System.Windows.Forms.Button()
        Me.tabOutputAnalog = New System.Windows.Forms.TabPage()
        Me.chkModifyAutoMan = New System.Windows.Forms.CheckBox()
        Me.chkPIDParametersSimplified = New System.Windows.Forms.CheckBox()
        Me.txtMaxValue = New CalvoRix.Lib.CalvoRixDigitalNumber()
        Me.txtMinValue = New CalvoRix.Lib.CalvoRixDigitalNumber()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtUM = New System.Windows.Forms.TextBox()
        Me.lblUM = New System.Windows.Forms.Label()
        Me.cmbDigits = New System.Windows.Forms.ComboBox()
        Me.lblDigits = New System.Windows.Forms.Label()
        Me.cmbFormat = New System.Windows.Forms.ComboBox()
        Me.lblFormat = New System.Windows.Forms.Label()
        Me.TabOutputDigital = New System.Windows.Forms.TabPage()
        Me.chkInverseLogic = New System.Windows.Forms.CheckBox()
        Me.lstimgFalse = New CalvoRix.Lib.ImageChoicer()
        Me.txtFalseText = New System.Windows.Forms.TextBox()
        Me.lbllstimgTrue = New System.Windows.Forms.Label()
        Me.lstimgTrue = New CalvoRix.Lib.ImageChoicer()
        Me.txtTrueText = New System.Windows.Forms.TextBox()
        Me.lblTrueText = New System.Windows.Forms.Label()
        Me.tabText = New System.Windows.Forms.TabPage()
        Me.txtYText = New CalvoRix.Lib.CalvoRixDigitalNumber()
        Me.txtXText = New CalvoRix.Lib.CalvoRixDigitalNumber()
        Me.chkTextVisible = New System.Windows.Forms.CheckBox()
        Me.colText = New CalvoRix.Lib.ColorChoicer()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblYText = New System.Windows.Forms.Label()
        Me.lblXText = New System.Windows.Forms.Label()
        Me.lblFont = New System.Windows.Forms.Label()
        Me.fntForeground = New CalvoRix.Lib.FontChoicer()
        Me.TabAspect = New System.Windows.Forms.TabPage()
        Me.chkSelectable = New System.Windows.Forms.CheckBox()
        Me.lstimgBackGround = New CalvoRix.Lib.ImageChoicer()
        Me.colBord = New CalvoRix.Lib.ColorChoicer()
        Me.lblBordColor = New System.Windows.Forms.Label()
        Me.chkBord = New System.Windows.Forms.CheckBox()
        Me.chkTrasparentBackground = New System.Windows.Forms.CheckBox()
        Me.colBackground = New CalvoRix.Lib.ColorChoicer()
        Me.lblBackground = New System.Windows.Forms.Label()
        Me.colForeground = New CalvoRix.Lib.ColorChoicer()
        Me.lblForeground = New System.Windows.Forms.Label()
        Me.lblBackgroundImage = New System.Windows.Forms.Label()
        Me.tabSysCode = New System.Windows.Forms.TabPage()
        Me.txtRigthClick = New System.Windows.Forms.TextBox()
        Me.lblRigthClick = New System.Windows.Forms.Label()
        Me.txtLeftClick = New System.Windows.Forms.TextBox()
        Me.lblLeftClick = New System.Windows.Forms.Label()
        Me.tabFormat2 = New System.Windows.Forms.TabPage()
        Me.txtMaxValue2 = New CalvoRix.Lib.CalvoRixDigitalNumber()
        Me.txtMinValue2 = New CalvoRix.Lib.CalvoRixDigitalNumber()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtUM2 = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmbDigits2 = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cmbFormat2 = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.tabModuloIcon = New System.Windows.Forms.TabPage()
        Me.txtChannel = New CalvoRix.Lib.CalvoRixNumericLinkBox()
        Me.txtPLCCode = New CalvoRix.Lib.CalvoRixNumericLinkBox()
        Me.lblChannel = New System.Windows.Forms.Label()
        Me.lblHeader = New System.Windows.Forms.Label()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.tlt = New System.Windows.Forms.ToolTip(Me.components)
        Me.Hlp = New System.Windows.Forms.HelpProvider()
        Me.btnKeyboard = New System.Windows.Forms.Button()
        Me.tab.SuspendLayout()
        Me.TabGeneral.SuspendLayout()
        Me.TabTags.SuspendLayout()
        Me.tabOutputAnalog.SuspendLayout()
        Me.TabOutputDigital.SuspendLayout()
        Me.tabText.SuspendLayout()
        Me.TabAspect.SuspendLayout()
        Me.tabSysCode.SuspendLayout()
        Me.tabFormat2.SuspendLayout()
        Me.tabModuloIcon.SuspendLayout()
        Me.SuspendLayout()
        '
        'tab
        '
        Me.tab.Controls.Add(Me.TabGeneral)
        Me.tab.Controls.Add(Me.TabTags)
        Me.tab.Controls.Add(Me.tabOutputAnalog)
        Me.tab.Controls.Add(Me.TabOutputDigital)
        Me.tab.Controls.Add(Me.tabText)
        Me.tab.Controls.Add(Me.TabAspect)
        Me.tab.Controls.Add(Me.tabSysCode)
        Me.tab.Controls.Add(Me.tabFormat2)
        Me.tab.Controls.Add(Me.tabModuloIcon)
        Me.tab.HotTrack = True
        Me.tab.Location = New System.Drawing.Point(8, 4)
        Me.tab.Name = "tab"
        Me.tab.SelectedIndex = 0
        Me.tab.Size = New System.Drawing.Size(480, 196)
        Me.tab.TabIndex = 0
        '
        'TabGeneral
        '
        Me.TabGeneral.BackColor = System.Drawing.Color.Transparent
        Me.TabGeneral.Controls.Add(Me.txtPosY)
        Me.TabGeneral.Controls.Add(Me.txtPosX)
        Me.TabGeneral.Controls.Add(Me.Label9)
        Me.TabGeneral.Controls.Add(Me.txtDescription)
        Me.TabGeneral.Controls.Add(Me.txtName)
        Me.TabGeneral.Controls.Add(Me.lblDescription)
        Me.TabGeneral.Controls.Add(Me.lblName)
        Me.TabGeneral.Location = New System.Drawing.Point(4, 22)
        Me.TabGeneral.Name = "TabGeneral"
        Me.TabGeneral.Size = New System.Drawing.Size(472, 170)
        Me.TabGeneral.TabIndex = 0
        Me.TabGeneral.Text = "Generale"
        Me.TabGeneral.UseVisualStyleBackColor = True
        '
        'txtPosY
        '
        Me.txtPosY.Digits = 0
        Me.Hlp.SetHelpKeyword(Me.txtPosY, "Indicatore Numerico")
        Me.Hlp.SetHelpNavigator(Me.txtPosY, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.txtPosY, "")
        Me.txtPosY.Location = New System.Drawing.Point(160, 140)
        Me.txtPosY.MaxLength = 6
        Me.txtPosY.Name = "txtPosY"
        Me.Hlp.SetShowHelp(Me.txtPosY, True)
        Me.txtPosY.Signed = True
        Me.txtPosY.Size = New System.Drawing.Size(48, 20)
        Me.txtPosY.TabIndex = 27
        Me.txtPosY.Text = "0"
        Me.txtPosY.Value = 0.0R
        '
        'txtPosX
        '
        Me.txtPosX.Digits = 0
        Me.Hlp.SetHelpKeyword(Me.txtPosX, "Indicatore Numerico")
        Me.Hlp.SetHelpNavigator(Me.txtPosX, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.txtPosX, "")
        Me.txtPosX.Location = New System.Drawing.Point(108, 140)
        Me.txtPosX.MaxLength = 6
        Me.txtPosX.Name = "txtPosX"
        Me.Hlp.SetShowHelp(Me.txtPosX, True)
        Me.txtPosX.Signed = True
        Me.txtPosX.Size = New System.Drawing.Size(48, 20)
        Me.txtPosX.TabIndex = 26
        Me.txtPosX.Text = "0"
        Me.txtPosX.Value = 0.0R
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(8, 144)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(100, 16)
        Me.Label9.TabIndex = 4
        Me.Label9.Text = "Posizione (x,y)"
        '
        'txtDescription
        '
        Me.Hlp.SetHelpKeyword(Me.txtDescription, "Icone")
        Me.Hlp.SetHelpNavigator(Me.txtDescription, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.txtDescription, "")
        Me.txtDescription.Location = New System.Drawing.Point(108, 44)
        Me.txtDescription.Multiline = True
        Me.txtDescription.Name = "txtDescription"
        Me.Hlp.SetShowHelp(Me.txtDescription, True)
        Me.txtDescription.Size = New System.Drawing.Size(352, 88)
        Me.txtDescription.TabIndex = 1
        '
        'txtName
        '
        Me.txtName.Filter = CalvoRix.Lib.CalvoRixTextBox.AcceptFilter.Formula
        Me.txtName.Format = ""
        Me.Hlp.SetHelpKeyword(Me.txtName, "Icone")
        Me.Hlp.SetHelpNavigator(Me.txtName, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.txtName, "")
        Me.txtName.Location = New System.Drawing.Point(108, 8)
        Me.txtName.Name = "txtName"
        Me.Hlp.SetShowHelp(Me.txtName, True)
        Me.txtName.Size = New System.Drawing.Size(352, 20)
        Me.txtName.TabIndex = 0
        Me.txtName.UM = ""
        '
        'lblDescription
        '
        Me.lblDescription.Location = New System.Drawing.Point(8, 44)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(100, 16)
        Me.lblDescription.TabIndex = 3
        Me.lblDescription.Text = "Descrizione"
        '
        'lblName
        '
        Me.lblName.Location = New System.Drawing.Point(8, 12)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(96, 16)
        Me.lblName.TabIndex = 2
        Me.lblName.Text = "Nome"
        '
        'TabTags
        '
        Me.TabTags.Controls.Add(Me.btnAddTag)
        Me.TabTags.Controls.Add(Me.lblTagName)
        Me.TabTags.Controls.Add(Me.lbllstTags)
        Me.TabTags.Controls.Add(Me.btnModify)
        Me.TabTags.Controls.Add(Me.btnCreateTag)
        Me.TabTags.Location = New System.Drawing.Point(4, 22)
        Me.TabTags.Name = "TabTags"
        Me.TabTags.Size = New System.Drawing.Size(472, 170)
        Me.TabTags.TabIndex = 4
        Me.TabTags.Text = "Tags"
        Me.TabTags.UseVisualStyleBackColor = True
        '
        'btnAddTag
        '
        Me.btnAddTag.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAddTag.Location = New System.Drawing.Point(268, 40)
        Me.btnAddTag.Name = "btnAddTag"
        Me.btnAddTag.Size = New System.Drawing.Size(56, 20)
        Me.btnAddTag.TabIndex = 1
        Me.btnAddTag.Text = "Tag..."
        '
        'lblTagName
        '
        Me.lblTagName.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.lblTagName.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Hlp.SetHelpKeyword(Me.lblTagName, "Icone")
        Me.Hlp.SetHelpNavigator(Me.lblTagName, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.lblTagName, "")
        Me.lblTagName.Location = New System.Drawing.Point(88, 12)
        Me.lblTagName.Name = "lblTagName"
        Me.Hlp.SetShowHelp(Me.lblTagName, True)
        Me.lblTagName.Size = New System.Drawing.Size(376, 20)
        Me.lblTagName.TabIndex = 0
        Me.lblTagName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbllstTags
        '
        Me.lbllstTags.Location = New System.Drawing.Point(4, 16)
        Me.lbllstTags.Name = "lbllstTags"
        Me.lbllstTags.Size = New System.Drawing.Size(84, 16)
        Me.lbllstTags.TabIndex = 4
        Me.lbllstTags.Text = "Tag Associato"
        '
        'btnModify
        '
        Me.btnModify.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnModify.Location = New System.Drawing.Point(408, 40)
        Me.btnModify.Name = "btnModify"
        Me.btnModify.Size = New System.Drawing.Size(56, 20)
        Me.btnModify.TabIndex = 3
        Me.btnModify.Text = "Modifica"
        '
        'btnCreateTag
        '
        Me.btnCreateTag.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCreateTag.Location = New System.Drawing.Point(340, 40)
        Me.btnCreateTag.Name = "btnCreateTag"
        Me.btnCreateTag.Size = New System.Drawing.Size(56, 20)
        Me.btnCreateTag.TabIndex = 2
        Me.btnCreateTag.Text = "Crea..."
        '
        'tabOutputAnalog
        '
        Me.tabOutputAnalog.Controls.Add(Me.chkModifyAutoMan)
        Me.tabOutputAnalog.Controls.Add(Me.chkPIDParametersSimplified)
        Me.tabOutputAnalog.Controls.Add(Me.txtMaxValue)
        Me.tabOutputAnalog.Controls.Add(Me.txtMinValue)
        Me.tabOutputAnalog.Controls.Add(Me.Label2)
        Me.tabOutputAnalog.Controls.Add(Me.Label1)
        Me.tabOutputAnalog.Controls.Add(Me.txtUM)
        Me.tabOutputAnalog.Controls.Add(Me.lblUM)
        Me.tabOutputAnalog.Controls.Add(Me.cmbDigits)
        Me.tabOutputAnalog.Controls.Add(Me.lblDigits)
        Me.tabOutputAnalog.Controls.Add(Me.cmbFormat)
        Me.tabOutputAnalog.Controls.Add(Me.lblFormat)
        Me.tabOutputAnalog.Location = New System.Drawing.Point(4, 22)
        Me.tabOutputAnalog.Name = "tabOutputAnalog"
        Me.tabOutputAnalog.Size = New System.Drawing.Size(472, 170)
        Me.tabOutputAnalog.TabIndex = 3
        Me.tabOutputAnalog.Text = "Formato"
        Me.tabOutputAnalog.UseVisualStyleBackColor = True
        '
        'chkModifyAutoMan
        '
        Me.chkModifyAutoMan.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkModifyAutoMan.Checked = True
        Me.chkModifyAutoMan.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkModifyAutoMan.Location = New System.Drawing.Point(276, 104)
        Me.chkModifyAutoMan.Name = "chkModifyAutoMan"
        Me.chkModifyAutoMan.Size = New System.Drawing.Size(188, 16)
        Me.chkModifyAutoMan.TabIndex = 17
        Me.chkModifyAutoMan.Text = "Modifica Automatico Manuale"
        Me.chkModifyAutoMan.Visible = False
        '
        'chkPIDParametersSimplified
        '
        Me.chkPIDParametersSimplified.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkPIDParametersSimplified.Location = New System.Drawing.Point(276, 80)
        Me.chkPIDParametersSimplified.Name = "chkPIDParametersSimplified"
        Me.chkPIDParametersSimplified.Size = New System.Drawing.Size(188, 16)
        Me.chkPIDParametersSimplified.TabIndex = 16
        Me.chkPIDParametersSimplified.Text = "Visualizza parametri Semplificati"
        Me.chkPIDParametersSimplified.Visible = False
        '
        'txtMaxValue
        '
        Me.txtMaxValue.Digits = 0
        Me.Hlp.SetHelpKeyword(Me.txtMaxValue, "Indicatore Numerico")
        Me.Hlp.SetHelpNavigator(Me.txtMaxValue, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.txtMaxValue, "")
        Me.txtMaxValue.Location = New System.Drawing.Point(132, 116)
        Me.txtMaxValue.Name = "txtMaxValue"
        Me.Hlp.SetShowHelp(Me.txtMaxValue, True)
        Me.txtMaxValue.Signed = True
        Me.txtMaxValue.Size = New System.Drawing.Size(104, 20)
        Me.txtMaxValue.TabIndex = 15
        Me.txtMaxValue.Text = "65535"
        Me.txtMaxValue.Value = 65535.0R
        '
        'txtMinValue
        '
        Me.txtMinValue.Digits = 0
        Me.Hlp.SetHelpKeyword(Me.txtMinValue, "Indicatore Numerico")
        Me.Hlp.SetHelpNavigator(Me.txtMinValue, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.txtMinValue, "")
        Me.txtMinValue.Location = New System.Drawing.Point(132, 80)
        Me.txtMinValue.Name = "txtMinValue"
        Me.Hlp.SetShowHelp(Me.txtMinValue, True)
        Me.txtMinValue.Signed = True
        Me.txtMinValue.Size = New System.Drawing.Size(104, 20)
        Me.txtMinValue.TabIndex = 14
        Me.txtMinValue.Text = "0"
        Me.txtMinValue.Value = 0.0R
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 120)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(116, 16)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Valore Massimo"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 84)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(116, 16)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Valore Minimo"
        '
        'txtUM
        '
        Me.Hlp.SetHelpKeyword(Me.txtUM, "Indicatore Numerico")
        Me.Hlp.SetHelpNavigator(Me.txtUM, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.txtUM, "")
        Me.txtUM.Location = New System.Drawing.Point(384, 44)
        Me.txtUM.MaxLength = 10
        Me.txtUM.Name = "txtUM"
        Me.Hlp.SetShowHelp(Me.txtUM, True)
        Me.txtUM.Size = New System.Drawing.Size(80, 20)
        Me.txtUM.TabIndex = 11
        '
        'lblUM
        '
        Me.lblUM.Location = New System.Drawing.Point(276, 48)
        Me.lblUM.Name = "lblUM"
        Me.lblUM.Size = New System.Drawing.Size(104, 16)
        Me.lblUM.TabIndex = 10
        Me.lblUM.Text = "Unità di Misura"
        '
        'cmbDigits
        '
        Me.cmbDigits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Hlp.SetHelpKeyword(Me.cmbDigits, "Indicatore Numerico")
        Me.Hlp.SetHelpNavigator(Me.cmbDigits, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.cmbDigits, "")
        Me.cmbDigits.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6"})
        Me.cmbDigits.Location = New System.Drawing.Point(132, 44)
        Me.cmbDigits.Name = "cmbDigits"
        Me.Hlp.SetShowHelp(Me.cmbDigits, True)
        Me.cmbDigits.Size = New System.Drawing.Size(44, 21)
        Me.cmbDigits.TabIndex = 9
        '
        'lblDigits
        '
        Me.lblDigits.Location = New System.Drawing.Point(8, 48)
        Me.lblDigits.Name = "lblDigits"
        Me.lblDigits.Size = New System.Drawing.Size(116, 16)
        Me.lblDigits.TabIndex = 8
        Me.lblDigits.Text = "Cifre decimali"
        '
        'cmbFormat
        '
        Me.Hlp.SetHelpKeyword(Me.cmbFormat, "Indicatore Numerico")
        Me.Hlp.SetHelpNavigator(Me.cmbFormat, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.cmbFormat, "")
        Me.cmbFormat.Location = New System.Drawing.Point(132, 12)
        Me.cmbFormat.Name = "cmbFormat"
        Me.Hlp.SetShowHelp(Me.cmbFormat, True)
        Me.cmbFormat.Size = New System.Drawing.Size(332, 21)
        Me.cmbFormat.TabIndex = 7
        '
        'lblFormat
        '
        Me.lblFormat.Location = New System.Drawing.Point(8, 16)
        Me.lblFormat.Name = "lblFormat"
        Me.lblFormat.Size = New System.Drawing.Size(116, 16)
        Me.lblFormat.TabIndex = 6
        Me.lblFormat.Text = "Formato"
        '
        'TabOutputDigital
        '
        Me.TabOutputDigital.Controls.Add(Me.chkInverseLogic)
        Me.TabOutputDigital.Controls.Add(Me.lstimgFalse)
        Me.TabOutputDigital.Controls.Add(Me.txtFalseText)
        Me.TabOutputDigital.Controls.Add(Me.lbllstimgTrue)
        Me.TabOutputDigital.Controls.Add(Me.lstimgTrue)
        Me.TabOutputDigital.Controls.Add(Me.txtTrueText)
        Me.TabOutputDigital.Controls.Add(Me.lblTrueText)
        Me.TabOutputDigital.Location = New System.Drawing.Point(4, 22)
        Me.TabOutputDigital.Name = "TabOutputDigital"
        Me.TabOutputDigital.Size = New System.Drawing.Size(472, 170)
        Me.TabOutputDigital.TabIndex = 2
        Me.TabOutputDigital.Text = "Output"
        Me.TabOutputDigital.UseVisualStyleBackColor = True
        '
        'chkInverseLogic
        '
        Me.chkInverseLogic.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Hlp.SetHelpKeyword(Me.chkInverseLogic, "Indicatore Booleano")
        Me.Hlp.SetHelpNavigator(Me.chkInverseLogic, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.chkInverseLogic, "")
        Me.chkInverseLogic.Location = New System.Drawing.Point(4, 148)
        Me.chkInverseLogic.Name = "chkInverseLogic"
        Me.Hlp.SetShowHelp(Me.chkInverseLogic, True)
        Me.chkInverseLogic.Size = New System.Drawing.Size(132, 16)
        Me.chkInverseLogic.TabIndex = 24
        Me.chkInverseLogic.Text = "Logica Inversa"
        Me.tlt.SetToolTip(Me.chkInverseLogic, "1 Logico=ON  0 Logico=OFF in logica inversa vale il contrario")
        '
        'lstimgFalse
        '
        Me.lstimgFalse.File = ""
        Me.Hlp.SetHelpKeyword(Me.lstimgFalse, "Indicatore Booleano")
        Me.Hlp.SetHelpNavigator(Me.lstimgFalse, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.lstimgFalse, "")
        Me.lstimgFalse.Location = New System.Drawing.Point(292, 36)
        Me.lstimgFalse.Name = "lstimgFalse"
        Me.lstimgFalse.Path = Nothing
        Me.Hlp.SetShowHelp(Me.lstimgFalse, True)
        Me.lstimgFalse.Size = New System.Drawing.Size(172, 104)
        Me.lstimgFalse.TabIndex = 3
        '
        'txtFalseText
        '
        Me.Hlp.SetHelpKeyword(Me.txtFalseText, "Indicatore Booleano")
        Me.Hlp.SetHelpNavigator(Me.txtFalseText, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.txtFalseText, "")
        Me.txtFalseText.Location = New System.Drawing.Point(292, 8)
        Me.txtFalseText.MaxLength = 30
        Me.txtFalseText.Name = "txtFalseText"
        Me.Hlp.SetShowHelp(Me.txtFalseText, True)
        Me.txtFalseText.Size = New System.Drawing.Size(172, 20)
        Me.txtFalseText.TabIndex = 1
        Me.txtFalseText.Text = "Off"
        '
        'lbllstimgTrue
        '
        Me.lbllstimgTrue.Location = New System.Drawing.Point(4, 40)
        Me.lbllstimgTrue.Name = "lbllstimgTrue"
        Me.lbllstimgTrue.Size = New System.Drawing.Size(120, 16)
        Me.lbllstimgTrue.TabIndex = 5
        Me.lbllstimgTrue.Text = "Immagine per ON/OFF"
        '
        'lstimgTrue
        '
        Me.lstimgTrue.File = ""
        Me.Hlp.SetHelpKeyword(Me.lstimgTrue, "Indicatore Booleano")
        Me.Hlp.SetHelpNavigator(Me.lstimgTrue, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.lstimgTrue, "")
        Me.lstimgTrue.Location = New System.Drawing.Point(124, 36)
        Me.lstimgTrue.Name = "lstimgTrue"
        Me.lstimgTrue.Path = Nothing
        Me.Hlp.SetShowHelp(Me.lstimgTrue, True)
        Me.lstimgTrue.Size = New System.Drawing.Size(168, 104)
        Me.lstimgTrue.TabIndex = 2
        '
        'txtTrueText
        '
        Me.Hlp.SetHelpKeyword(Me.txtTrueText, "Indicatore Booleano")
        Me.Hlp.SetHelpNavigator(Me.txtTrueText, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.txtTrueText, "")
        Me.txtTrueText.Location = New System.Drawing.Point(124, 8)
        Me.txtTrueText.MaxLength = 30
        Me.txtTrueText.Name = "txtTrueText"
        Me.Hlp.SetShowHelp(Me.txtTrueText, True)
        Me.txtTrueText.Size = New System.Drawing.Size(168, 20)
        Me.txtTrueText.TabIndex = 0
        Me.txtTrueText.Text = "On"
        '
        'lblTrueText
        '
        Me.lblTrueText.Location = New System.Drawing.Point(4, 12)
        Me.lblTrueText.Name = "lblTrueText"
        Me.lblTrueText.Size = New System.Drawing.Size(108, 16)
        Me.lblTrueText.TabIndex = 4
        Me.lblTrueText.Text = "Testo per ON/OFF"
        '
        'tabText
        '
        Me.tabText.Controls.Add(Me.txtYText)
        Me.tabText.Controls.Add(Me.txtXText)
        Me.tabText.Controls.Add(Me.chkTextVisible)
        Me.tabText.Controls.Add(Me.colText)
        Me.tabText.Controls.Add(Me.Label3)
        Me.tabText.Controls.Add(Me.lblYText)
        Me.tabText.Controls.Add(Me.lblXText)
        Me.tabText.Controls.Add(Me.lblFont)
        Me.tabText.Controls.Add(Me.fntForeground)
        Me.tabText.Location = New System.Drawing.Point(4, 22)
        Me.tabText.Name = "tabText"
        Me.tabText.Size = New System.Drawing.Size(472, 170)
        Me.tabText.TabIndex = 5
        Me.tabText.Text = "Testo"
        Me.tabText.UseVisualStyleBackColor = True
        '
        'txtYText
        '
        Me.txtYText.Digits = 0
        Me.Hlp.SetHelpKeyword(Me.txtYText, "Indicatore Numerico")
        Me.Hlp.SetHelpNavigator(Me.txtYText, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.txtYText, "")
        Me.txtYText.Location = New System.Drawing.Point(60, 60)
        Me.txtYText.MaxLength = 6
        Me.txtYText.Name = "txtYText"
        Me.Hlp.SetShowHelp(Me.txtYText, True)
        Me.txtYText.Signed = True
        Me.txtYText.Size = New System.Drawing.Size(48, 20)
        Me.txtYText.TabIndex = 25
        Me.txtYText.Text = "0"
        Me.txtYText.Value = 0.0R
        '
        'txtXText
        '
        Me.txtXText.Digits = 0
        Me.Hlp.SetHelpKeyword(Me.txtXText, "Indicatore Numerico")
        Me.Hlp.SetHelpNavigator(Me.txtXText, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.txtXText, "")
        Me.txtXText.Location = New System.Drawing.Point(60, 36)
        Me.txtXText.MaxLength = 6
        Me.txtXText.Name = "txtXText"
        Me.Hlp.SetShowHelp(Me.txtXText, True)
        Me.txtXText.Signed = True
        Me.txtXText.Size = New System.Drawing.Size(48, 20)
        Me.txtXText.TabIndex = 24
        Me.txtXText.Text = "0"
        Me.txtXText.Value = 0.0R
        '
        'chkTextVisible
        '
        Me.Hlp.SetHelpNavigator(Me.chkTextVisible, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.chkTextVisible, "Indicatore di Livello")
        Me.chkTextVisible.Location = New System.Drawing.Point(12, 132)
        Me.chkTextVisible.Name = "chkTextVisible"
        Me.Hlp.SetShowHelp(Me.chkTextVisible, True)
        Me.chkTextVisible.Size = New System.Drawing.Size(200, 16)
        Me.chkTextVisible.TabIndex = 23
        Me.chkTextVisible.Text = "Visualizza il valore sull'icona"
        Me.chkTextVisible.Visible = False
        '
        'colText
        '
        Me.Hlp.SetHelpKeyword(Me.colText, "Indicatore Numerico")
        Me.Hlp.SetHelpNavigator(Me.colText, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.colText, "")
        Me.colText.Location = New System.Drawing.Point(420, 8)
        Me.colText.Name = "colText"
        Me.colText.SelectedColor = System.Drawing.Color.Empty
        Me.Hlp.SetShowHelp(Me.colText, True)
        Me.colText.Size = New System.Drawing.Size(40, 20)
        Me.colText.TabIndex = 21
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(344, 12)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(68, 16)
        Me.Label3.TabIndex = 22
        Me.Label3.Text = "Colore"
        '
        'lblYText
        '
        Me.lblYText.ForeColor = System.Drawing.Color.Black
        Me.lblYText.Location = New System.Drawing.Point(8, 64)
        Me.lblYText.Name = "lblYText"
        Me.lblYText.Size = New System.Drawing.Size(52, 16)
        Me.lblYText.TabIndex = 18
        Me.lblYText.Text = "Y (pixel)"
        Me.lblYText.Visible = False
        '
        'lblXText
        '
        Me.lblXText.ForeColor = System.Drawing.Color.Black
        Me.lblXText.Location = New System.Drawing.Point(8, 40)
        Me.lblXText.Name = "lblXText"
        Me.lblXText.Size = New System.Drawing.Size(48, 16)
        Me.lblXText.TabIndex = 17
        Me.lblXText.Text = "X (pixel)"
        Me.lblXText.Visible = False
        '
        'lblFont
        '
        Me.lblFont.Location = New System.Drawing.Point(8, 12)
        Me.lblFont.Name = "lblFont"
        Me.lblFont.Size = New System.Drawing.Size(48, 16)
        Me.lblFont.TabIndex = 13
        Me.lblFont.Text = "Font"
        '
        'fntForeground
        '
        Me.Hlp.SetHelpKeyword(Me.fntForeground, "Indicatore Numerico")
        Me.Hlp.SetHelpNavigator(Me.fntForeground, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.fntForeground, "")
        Me.fntForeground.Location = New System.Drawing.Point(60, 8)
        Me.fntForeground.Name = "fntForeground"
        Me.fntForeground.SelectedFont = Nothing
        Me.Hlp.SetShowHelp(Me.fntForeground, True)
        Me.fntForeground.Size = New System.Drawing.Size(280, 20)
        Me.fntForeground.TabIndex = 12
        '
        'TabAspect
        '
        Me.TabAspect.BackColor = System.Drawing.Color.Transparent
        Me.TabAspect.Controls.Add(Me.chkSelectable)
        Me.TabAspect.Controls.Add(Me.lstimgBackGround)
        Me.TabAspect.Controls.Add(Me.colBord)
        Me.TabAspect.Controls.Add(Me.lblBordColor)
        Me.TabAspect.Controls.Add(Me.chkBord)
        Me.TabAspect.Controls.Add(Me.chkTrasparentBackground)
        Me.TabAspect.Controls.Add(Me.colBackground)
        Me.TabAspect.Controls.Add(Me.lblBackground)
        Me.TabAspect.Controls.Add(Me.colForeground)
        Me.TabAspect.Controls.Add(Me.lblForeground)
        Me.TabAspect.Controls.Add(Me.lblBackgroundImage)
        Me.TabAspect.Location = New System.Drawing.Point(4, 22)
        Me.TabAspect.Name = "TabAspect"
        Me.TabAspect.Size = New System.Drawing.Size(472, 170)
        Me.TabAspect.TabIndex = 1
        Me.TabAspect.Text = "Aspetto"
        Me.TabAspect.UseVisualStyleBackColor = True
        '
        'chkSelectable
        '
        Me.chkSelectable.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Hlp.SetHelpKeyword(Me.chkSelectable, "Aspetto")
        Me.Hlp.SetHelpNavigator(Me.chkSelectable, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.chkSelectable, "")
        Me.chkSelectable.Location = New System.Drawing.Point(12, 140)
        Me.chkSelectable.Name = "chkSelectable"
        Me.Hlp.SetShowHelp(Me.chkSelectable, True)
        Me.chkSelectable.Size = New System.Drawing.Size(148, 16)
        Me.chkSelectable.TabIndex = 7
        Me.chkSelectable.Text = "Selezionabile"
        '
        'lstimgBackGround
        '
        Me.lstimgBackGround.File = ""
        Me.Hlp.SetHelpKeyword(Me.lstimgBackGround, "Aspetto")
        Me.Hlp.SetHelpNavigator(Me.lstimgBackGround, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.lstimgBackGround, "")
        Me.lstimgBackGround.Location = New System.Drawing.Point(272, 12)
        Me.lstimgBackGround.Name = "lstimgBackGround"
        Me.lstimgBackGround.Path = Nothing
        Me.Hlp.SetShowHelp(Me.lstimgBackGround, True)
        Me.lstimgBackGround.Size = New System.Drawing.Size(188, 136)
        Me.lstimgBackGround.TabIndex = 1
        '
        'colBord
        '
        Me.Hlp.SetHelpKeyword(Me.colBord, "Aspetto")
        Me.Hlp.SetHelpNavigator(Me.colBord, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.colBord, "")
        Me.colBord.Location = New System.Drawing.Point(120, 60)
        Me.colBord.Name = "colBord"
        Me.colBord.SelectedColor = System.Drawing.Color.Empty
        Me.Hlp.SetShowHelp(Me.colBord, True)
        Me.colBord.Size = New System.Drawing.Size(40, 20)
        Me.colBord.TabIndex = 4
        '
        'lblBordColor
        '
        Me.lblBordColor.Location = New System.Drawing.Point(12, 64)
        Me.lblBordColor.Name = "lblBordColor"
        Me.lblBordColor.Size = New System.Drawing.Size(96, 16)
        Me.lblBordColor.TabIndex = 10
        Me.lblBordColor.Text = "Colore Bordo"
        '
        'chkBord
        '
        Me.chkBord.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Hlp.SetHelpKeyword(Me.chkBord, "Aspetto")
        Me.Hlp.SetHelpNavigator(Me.chkBord, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.chkBord, "")
        Me.chkBord.Location = New System.Drawing.Point(12, 116)
        Me.chkBord.Name = "chkBord"
        Me.Hlp.SetShowHelp(Me.chkBord, True)
        Me.chkBord.Size = New System.Drawing.Size(148, 16)
        Me.chkBord.TabIndex = 6
        Me.chkBord.Text = "Disegna Bordo"
        '
        'chkTrasparentBackground
        '
        Me.chkTrasparentBackground.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Hlp.SetHelpKeyword(Me.chkTrasparentBackground, "Aspetto")
        Me.Hlp.SetHelpNavigator(Me.chkTrasparentBackground, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.chkTrasparentBackground, "")
        Me.chkTrasparentBackground.Location = New System.Drawing.Point(12, 92)
        Me.chkTrasparentBackground.Name = "chkTrasparentBackground"
        Me.Hlp.SetShowHelp(Me.chkTrasparentBackground, True)
        Me.chkTrasparentBackground.Size = New System.Drawing.Size(148, 16)
        Me.chkTrasparentBackground.TabIndex = 5
        Me.chkTrasparentBackground.Text = "Sfondo trasparente"
        '
        'colBackground
        '
        Me.Hlp.SetHelpKeyword(Me.colBackground, "Aspetto")
        Me.Hlp.SetHelpNavigator(Me.colBackground, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.colBackground, "")
        Me.colBackground.Location = New System.Drawing.Point(120, 36)
        Me.colBackground.Name = "colBackground"
        Me.colBackground.SelectedColor = System.Drawing.Color.Empty
        Me.Hlp.SetShowHelp(Me.colBackground, True)
        Me.colBackground.Size = New System.Drawing.Size(40, 20)
        Me.colBackground.TabIndex = 3
        '
        'lblBackground
        '
        Me.lblBackground.Location = New System.Drawing.Point(12, 40)
        Me.lblBackground.Name = "lblBackground"
        Me.lblBackground.Size = New System.Drawing.Size(96, 16)
        Me.lblBackground.TabIndex = 9
        Me.lblBackground.Text = "Colore di Sfondo"
        '
        'colForeground
        '
        Me.Hlp.SetHelpKeyword(Me.colForeground, "Aspetto")
        Me.Hlp.SetHelpNavigator(Me.colForeground, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.colForeground, "")
        Me.colForeground.Location = New System.Drawing.Point(120, 12)
        Me.colForeground.Name = "colForeground"
        Me.colForeground.SelectedColor = System.Drawing.Color.Empty
        Me.Hlp.SetShowHelp(Me.colForeground, True)
        Me.colForeground.Size = New System.Drawing.Size(40, 20)
        Me.colForeground.TabIndex = 2
        '
        'lblForeground
        '
        Me.lblForeground.Location = New System.Drawing.Point(12, 16)
        Me.lblForeground.Name = "lblForeground"
        Me.lblForeground.Size = New System.Drawing.Size(100, 16)
        Me.lblForeground.TabIndex = 8
        Me.lblForeground.Text = "Colore primo piano"
        '
        'lblBackgroundImage
        '
        Me.lblBackgroundImage.Location = New System.Drawing.Point(188, 12)
        Me.lblBackgroundImage.Name = "lblBackgroundImage"
        Me.lblBackgroundImage.Size = New System.Drawing.Size(88, 16)
        Me.lblBackgroundImage.TabIndex = 12
        Me.lblBackgroundImage.Text = "Immagine"
        '
        'tabSysCode
        '
        Me.tabSysCode.Controls.Add(Me.txtRigthClick)
        Me.tabSysCode.Controls.Add(Me.lblRigthClick)
        Me.tabSysCode.Controls.Add(Me.txtLeftClick)
        Me.tabSysCode.Controls.Add(Me.lblLeftClick)
        Me.tabSysCode.Location = New System.Drawing.Point(4, 22)
        Me.tabSysCode.Name = "tabSysCode"
        Me.tabSysCode.Size = New System.Drawing.Size(472, 170)
        Me.tabSysCode.TabIndex = 6
        Me.tabSysCode.Text = "SysCode"
        Me.tabSysCode.UseVisualStyleBackColor = True
        '
        'txtRigthClick
        '
        Me.Hlp.SetHelpKeyword(Me.txtRigthClick, "SysCode")
        Me.Hlp.SetHelpNavigator(Me.txtRigthClick, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.txtRigthClick.Location = New System.Drawing.Point(164, 72)
        Me.txtRigthClick.Multiline = True
        Me.txtRigthClick.Name = "txtRigthClick"
        Me.txtRigthClick.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Hlp.SetShowHelp(Me.txtRigthClick, True)
        Me.txtRigthClick.Size = New System.Drawing.Size(300, 52)
        Me.txtRigthClick.TabIndex = 6
        '
        'lblRigthClick
        '
        Me.lblRigthClick.Location = New System.Drawing.Point(4, 72)
        Me.lblRigthClick.Name = "lblRigthClick"
        Me.lblRigthClick.Size = New System.Drawing.Size(160, 16)
        Me.lblRigthClick.TabIndex = 5
        Me.lblRigthClick.Text = "Click Tasto Destro del Mouse"
        '
        'txtLeftClick
        '
        Me.Hlp.SetHelpKeyword(Me.txtLeftClick, "SysCode")
        Me.Hlp.SetHelpNavigator(Me.txtLeftClick, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.txtLeftClick.Location = New System.Drawing.Point(164, 12)
        Me.txtLeftClick.Multiline = True
        Me.txtLeftClick.Name = "txtLeftClick"
        Me.txtLeftClick.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Hlp.SetShowHelp(Me.txtLeftClick, True)
        Me.txtLeftClick.Size = New System.Drawing.Size(300, 52)
        Me.txtLeftClick.TabIndex = 4
        '
        'lblLeftClick
        '
        Me.lblLeftClick.Location = New System.Drawing.Point(4, 12)
        Me.lblLeftClick.Name = "lblLeftClick"
        Me.lblLeftClick.Size = New System.Drawing.Size(160, 16)
        Me.lblLeftClick.TabIndex = 3
        Me.lblLeftClick.Text = "Click Tasto Sinistro del Mouse"
        '
        'tabFormat2
        '
        Me.tabFormat2.Controls.Add(Me.txtMaxValue2)
        Me.tabFormat2.Controls.Add(Me.txtMinValue2)
        Me.tabFormat2.Controls.Add(Me.Label4)
        Me.tabFormat2.Controls.Add(Me.Label5)
        Me.tabFormat2.Controls.Add(Me.txtUM2)
        Me.tabFormat2.Controls.Add(Me.Label6)
        Me.tabFormat2.Controls.Add(Me.cmbDigits2)
        Me.tabFormat2.Controls.Add(Me.Label7)
        Me.tabFormat2.Controls.Add(Me.cmbFormat2)
        Me.tabFormat2.Controls.Add(Me.Label8)
        Me.tabFormat2.Location = New System.Drawing.Point(4, 22)
        Me.tabFormat2.Name = "tabFormat2"
        Me.tabFormat2.Size = New System.Drawing.Size(472, 170)
        Me.tabFormat2.TabIndex = 7
        Me.tabFormat2.Text = "Formato Output"
        Me.tabFormat2.UseVisualStyleBackColor = True
        '
        'txtMaxValue2
        '
        Me.txtMaxValue2.Digits = 0
        Me.Hlp.SetHelpKeyword(Me.txtMaxValue2, "Indicatore Numerico")
        Me.Hlp.SetHelpNavigator(Me.txtMaxValue2, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.txtMaxValue2, "")
        Me.txtMaxValue2.Location = New System.Drawing.Point(132, 116)
        Me.txtMaxValue2.Name = "txtMaxValue2"
        Me.Hlp.SetShowHelp(Me.txtMaxValue2, True)
        Me.txtMaxValue2.Signed = True
        Me.txtMaxValue2.Size = New System.Drawing.Size(104, 20)
        Me.txtMaxValue2.TabIndex = 27
        Me.txtMaxValue2.Text = "65535"
        Me.txtMaxValue2.Value = 65535.0R
        '
        'txtMinValue2
        '
        Me.txtMinValue2.Digits = 0
        Me.Hlp.SetHelpKeyword(Me.txtMinValue2, "Indicatore Numerico")
        Me.Hlp.SetHelpNavigator(Me.txtMinValue2, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.txtMinValue2, "")
        Me.txtMinValue2.Location = New System.Drawing.Point(132, 80)
        Me.txtMinValue2.Name = "txtMinValue2"
        Me.Hlp.SetShowHelp(Me.txtMinValue2, True)
        Me.txtMinValue2.Signed = True
        Me.txtMinValue2.Size = New System.Drawing.Size(104, 20)
        Me.txtMinValue2.TabIndex = 26
        Me.txtMinValue2.Text = "0"
        Me.txtMinValue2.Value = 0.0R
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 120)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(116, 16)
        Me.Label4.TabIndex = 25
        Me.Label4.Text = "Valore Massimo"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(8, 84)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(116, 16)
        Me.Label5.TabIndex = 24
        Me.Label5.Text = "Valore Minimo"
        '
        'txtUM2
        '
        Me.Hlp.SetHelpKeyword(Me.txtUM2, "Indicatore Numerico")
        Me.Hlp.SetHelpNavigator(Me.txtUM2, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.txtUM2, "")
        Me.txtUM2.Location = New System.Drawing.Point(384, 44)
        Me.txtUM2.MaxLength = 10
        Me.txtUM2.Name = "txtUM2"
        Me.Hlp.SetShowHelp(Me.txtUM2, True)
        Me.txtUM2.Size = New System.Drawing.Size(80, 20)
        Me.txtUM2.TabIndex = 23
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(276, 48)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(104, 16)
        Me.Label6.TabIndex = 22
        Me.Label6.Text = "Unità di Misura"
        '
        'cmbDigits2
        '
        Me.cmbDigits2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Hlp.SetHelpKeyword(Me.cmbDigits2, "Indicatore Numerico")
        Me.Hlp.SetHelpNavigator(Me.cmbDigits2, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.cmbDigits2, "")
        Me.cmbDigits2.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6"})
        Me.cmbDigits2.Location = New System.Drawing.Point(132, 44)
        Me.cmbDigits2.Name = "cmbDigits2"
        Me.Hlp.SetShowHelp(Me.cmbDigits2, True)
        Me.cmbDigits2.Size = New System.Drawing.Size(44, 21)
        Me.cmbDigits2.TabIndex = 21
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(8, 48)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(116, 16)
        Me.Label7.TabIndex = 20
        Me.Label7.Text = "Cifre decimali"
        '
        'cmbFormat2
        '
        Me.Hlp.SetHelpKeyword(Me.cmbFormat2, "Indicatore Numerico")
        Me.Hlp.SetHelpNavigator(Me.cmbFormat2, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.cmbFormat2, "")
        Me.cmbFormat2.Location = New System.Drawing.Point(132, 12)
        Me.cmbFormat2.Name = "cmbFormat2"
        Me.Hlp.SetShowHelp(Me.cmbFormat2, True)
        Me.cmbFormat2.Size = New System.Drawing.Size(332, 21)
        Me.cmbFormat2.TabIndex = 19
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(8, 16)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(116, 16)
        Me.Label8.TabIndex = 18
        Me.Label8.Text = "Formato"
        '
        'tabModuloIcon
        '
        Me.tabModuloIcon.Controls.Add(Me.txtChannel)
        Me.tabModuloIcon.Controls.Add(Me.txtPLCCode)
        Me.tabModuloIcon.Controls.Add(Me.lblChannel)
        Me.tabModuloIcon.Controls.Add(Me.lblHeader)
        Me.tabModuloIcon.Location = New System.Drawing.Point(4, 22)
        Me.tabModuloIcon.Name = "tabModuloIcon"
        Me.tabModuloIcon.Size = New System.Drawing.Size(472, 170)
        Me.tabModuloIcon.TabIndex = 8
        Me.tabModuloIcon.Text = "PLC"
        Me.tabModuloIcon.UseVisualStyleBackColor = True
        '
        'txtChannel
        '
        Me.txtChannel.Digits = 2
        Me.txtChannel.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Base10
        Me.Hlp.SetHelpKeyword(Me.txtChannel, "Indirizzo del Tag")
        Me.Hlp.SetHelpNavigator(Me.txtChannel, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.Hlp.SetHelpString(Me.txtChannel, "Canale di comunicazione su cui richiedere il tag. Ad ogni canale corrisponde un " & _
                "driver PLC ed una periferica di comunicazione.")
        Me.txtChannel.HideSelection = False
        Me.txtChannel.Location = New System.Drawing.Point(132, 13)
        Me.txtChannel.MaxLength = 2
        Me.txtChannel.MaxValue = CType(255, Long)
        Me.txtChannel.MinValue = CType(1, Long)
        Me.txtChannel.Name = "txtChannel"
        Me.Hlp.SetShowHelp(Me.txtChannel, True)
        Me.txtChannel.Size = New System.Drawing.Size(20, 20)
        Me.txtChannel.TabIndex = 10
        Me.txtChannel.TabStop = False
        Me.txtChannel.Text = "05"
        Me.txtChannel.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtChannel.Value = CType(5, Long)
        '
        'txtPLCCode
        '
        Me.txtPLCCode.Digits = 2
        Me.txtPLCCode.Filter = CalvoRix.Lib.CalvoRixNumericLinkBox.AcceptFilter.Base10
        Me.Hlp.SetHelpKeyword(Me.txtPLCCode, "Indirizzo del Tag")
        Me.Hlp.SetHelpNavigator(Me.txtPLCCode, System.Windows.Forms.HelpNavigator.KeywordIndex)
        Me.txtPLCCode.HideSelection = False
        Me.txtPLCCode.Location = New System.Drawing.Point(132, 41)
        Me.txtPLCCode.MaxLength = 2
        Me.txtPLCCode.MaxValue = CType(255, Long)
        Me.txtPLCCode.MinValue = CType(0, Long)
        Me.txtPLCCode.Name = "txtPLCCode"
        Me.Hlp.SetShowHelp(Me.txtPLCCode, True)
        Me.txtPLCCode.Size = New System.Drawing.Size(20, 20)
        Me.txtPLCCode.TabIndex = 11
        Me.txtPLCCode.TabStop = False
        Me.txtPLCCode.Text = "00"
        Me.txtPLCCode.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtPLCCode.Value = CType(0, Long)
        '
        'lblChannel
        '
        Me.lblChannel.Location = New System.Drawing.Point(12, 17)
        Me.lblChannel.Name = "lblChannel"
        Me.lblChannel.Size = New System.Drawing.Size(120, 16)
        Me.lblChannel.TabIndex = 12
        Me.lblChannel.Text = "Canale"
        '
        'lblHeader
        '
        Me.lblHeader.Location = New System.Drawing.Point(12, 45)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(120, 16)
        Me.lblHeader.TabIndex = 13
        Me.lblHeader.Text = "Codice PLC (HEX)"
        '
        'btnApply
        '
        Me.btnApply.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnApply.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnApply.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnApply.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnApply.Location = New System.Drawing.Point(8, 206)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(76, 32)
        Me.btnApply.TabIndex = 1
        Me.btnApply.Text = "Applica"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancel.Location = New System.Drawing.Point(90, 206)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(76, 32)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Annulla"
        '
        'Hlp
        '
        Me.Hlp.HelpNamespace = "Guida.chm"
        '
        'btnKeyboard
        '
        Me.btnKeyboard.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnKeyboard.Image = Global.CalvoRix.My.Resources.Resources.tastiera2
        Me.btnKeyboard.Location = New System.Drawing.Point(450, 206)
        Me.btnKeyboard.Name = "btnKeyboard"
        Me.btnKeyboard.Size = New System.Drawing.Size(38, 32)
        Me.btnKeyboard.TabIndex = 9
        Me.btnKeyboard.UseVisualStyleBackColor = True
        '
        'UIDesignTimeIconProperties
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(498, 242)
        Me.Controls.Add(Me.btnKeyboard)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.tab)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "UIDesignTimeIconProperties"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Proprietà Icona"
        Me.tab.ResumeLayout(False)
        Me.TabGeneral.ResumeLayout(False)
        Me.TabGeneral.PerformLayout()
        Me.TabTags.ResumeLayout(False)
        Me.tabOutputAnalog.ResumeLayout(False)
        Me.tabOutputAnalog.PerformLayout()
        Me.TabOutputDigital.ResumeLayout(False)
        Me.TabOutputDigital.PerformLayout()
        Me.tabText.ResumeLayout(False)
        Me.tabText.PerformLayout()
        Me.TabAspect.ResumeLayout(False)
        Me.tabSysCode.ResumeLayout(False)
        Me.tabSysCode.PerformLayout()
        Me.tabFormat2.ResumeLayout(False)
        Me.tabFormat2.PerformLayout()
        Me.tabModuloIcon.ResumeLayout(False)
        Me.tabModuloIcon.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
