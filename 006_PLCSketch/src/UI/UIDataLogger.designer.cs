namespace PLCSketch.UI {
    using RalroVio.Controls;
    /// <summary>
    /// Designer class of the dialog.
    /// </summary>
    public partial class UIDataLogger
    {
    	
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        
		#region Windows Form Designer generated code
        
        /// <summary>
        /// Method required for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
         
        private void InitializeComponent() {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIDataLogger));
            this.label2 = new System.Windows.Forms.Label();
            this.chk1 = new RalroVio.Controls.Checker();
            this.chk5 = new RalroVio.Controls.Checker();
            this.lblX1 = new System.Windows.Forms.Label();
            this.cmbType1 = new RalroVio.Controls.SelectBox();
            this.chk2 = new RalroVio.Controls.Checker();
            this.chk3 = new RalroVio.Controls.Checker();
            this.chk4 = new RalroVio.Controls.Checker();
            this.label3 = new System.Windows.Forms.Label();
            this.cmbType2 = new RalroVio.Controls.SelectBox();
            this.cmbType3 = new RalroVio.Controls.SelectBox();
            this.cmbType4 = new RalroVio.Controls.SelectBox();
            this.cmbType5 = new RalroVio.Controls.SelectBox();
            this.lblX2 = new System.Windows.Forms.Label();
            this.lblX3 = new System.Windows.Forms.Label();
            this.lblX4 = new System.Windows.Forms.Label();
            this.lblX5 = new System.Windows.Forms.Label();
            this.chkPtr1 = new RalroVio.Controls.Checker();
            this.chkPtr2 = new RalroVio.Controls.Checker();
            this.chkPtr3 = new RalroVio.Controls.Checker();
            this.chkPtr4 = new RalroVio.Controls.Checker();
            this.chkPtr5 = new RalroVio.Controls.Checker();
            this.label1 = new System.Windows.Forms.Label();
            this.chkTrg5 = new RalroVio.Controls.Checker();
            this.chkTrg4 = new RalroVio.Controls.Checker();
            this.chkTrg3 = new RalroVio.Controls.Checker();
            this.chkTrg2 = new RalroVio.Controls.Checker();
            this.chkTrg1 = new RalroVio.Controls.Checker();
            this.label4 = new System.Windows.Forms.Label();
            this.txtTrg1 = new RalroVio.Controls.ExTextBox();
            this.lblTrgLevel = new System.Windows.Forms.Label();
            this.txtTrg2 = new RalroVio.Controls.ExTextBox();
            this.txtTrg4 = new RalroVio.Controls.ExTextBox();
            this.txtTrg3 = new RalroVio.Controls.ExTextBox();
            this.txtTrg5 = new RalroVio.Controls.ExTextBox();
            this.cmbTrg1 = new RalroVio.Controls.SelectBox();
            this.cmbTrg2 = new RalroVio.Controls.SelectBox();
            this.cmbTrg3 = new RalroVio.Controls.SelectBox();
            this.cmbTrg4 = new RalroVio.Controls.SelectBox();
            this.cmbTrg5 = new RalroVio.Controls.SelectBox();
            this.label7 = new System.Windows.Forms.Label();
            this.cmbInputs = new RalroVio.Controls.SelectBox();
            this.chk6 = new RalroVio.Controls.Checker();
            this.SuspendLayout();
            // 
            // txtName
            // 
            resources.ApplyResources(this.txtName, "txtName");
            this.help.SetShowHelp(this.txtName, ((bool)(resources.GetObject("txtName.ShowHelp"))));
            // 
            // txtRemark
            // 
            resources.ApplyResources(this.txtRemark, "txtRemark");
            this.help.SetShowHelp(this.txtRemark, ((bool)(resources.GetObject("txtRemark.ShowHelp"))));
            // 
            // btnOK
            // 
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.None;
            this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
            resources.ApplyResources(this.btnCancel, "btnCancel");
            // 
            // chkShowRemark
            // 
            this.help.SetShowHelp(this.chkShowRemark, ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
            // 
            // btnSetpoints
            // 
            this.help.SetShowHelp(this.btnSetpoints, ((bool)(resources.GetObject("btnSetpoints.ShowHelp"))));
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
            // 
            // chk1
            // 
            this.chk1.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk1.Caption = "Clock di Campionamento Esterno";
            this.chk1.Checked = false;
            this.chk1.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk1.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk1, "chk1");
            this.chk1.Name = "chk1";
            this.help.SetShowHelp(this.chk1, ((bool)(resources.GetObject("chk1.ShowHelp"))));
            this.chk1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chk5
            // 
            this.chk5.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk5.Caption = "Utilizza trigger come start";
            this.chk5.Checked = false;
            this.chk5.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk5.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk5, "chk5");
            this.chk5.Name = "chk5";
            this.help.SetShowHelp(this.chk5, ((bool)(resources.GetObject("chk5.ShowHelp"))));
            this.chk5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // lblX1
            // 
            resources.ApplyResources(this.lblX1, "lblX1");
            this.lblX1.Name = "lblX1";
            this.help.SetShowHelp(this.lblX1, ((bool)(resources.GetObject("lblX1.ShowHelp"))));
            // 
            // cmbType1
            // 
            this.cmbType1.BackBorderColor = System.Drawing.Color.Black;
            this.cmbType1.BackColor = System.Drawing.SystemColors.Window;
            this.cmbType1.BackEndColor = System.Drawing.Color.White;
            this.cmbType1.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbType1.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbType1.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbType1.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbType1.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbType1.DrawBorder = true;
            this.cmbType1.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbType1, "cmbType1");
            this.cmbType1.MaxItems = 8;
            this.cmbType1.Name = "cmbType1";
            this.cmbType1.Radius = 0;
            this.cmbType1.SelectedIndex = -1;
            this.cmbType1.SelectedItem = null;
            this.help.SetShowHelp(this.cmbType1, ((bool)(resources.GetObject("cmbType1.ShowHelp"))));
            // 
            // chk2
            // 
            this.chk2.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk2.Caption = "Utilizza ingresso T";
            this.chk2.Checked = false;
            this.chk2.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk2.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk2, "chk2");
            this.chk2.Name = "chk2";
            this.help.SetShowHelp(this.chk2, ((bool)(resources.GetObject("chk2.ShowHelp"))));
            this.chk2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chk3
            // 
            this.chk3.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk3.Caption = "Timestamp modalità Data e Ora";
            this.chk3.Checked = false;
            this.chk3.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk3.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk3, "chk3");
            this.chk3.Name = "chk3";
            this.help.SetShowHelp(this.chk3, ((bool)(resources.GetObject("chk3.ShowHelp"))));
            this.chk3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chk4
            // 
            this.chk4.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk4.Caption = "Ignora Trigger";
            this.chk4.Checked = false;
            this.chk4.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk4.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk4, "chk4");
            this.chk4.Name = "chk4";
            this.help.SetShowHelp(this.chk4, ((bool)(resources.GetObject("chk4.ShowHelp"))));
            this.chk4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
            // 
            // cmbType2
            // 
            this.cmbType2.BackBorderColor = System.Drawing.Color.Black;
            this.cmbType2.BackColor = System.Drawing.SystemColors.Window;
            this.cmbType2.BackEndColor = System.Drawing.Color.White;
            this.cmbType2.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbType2.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbType2.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbType2.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbType2.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbType2.DrawBorder = true;
            this.cmbType2.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbType2, "cmbType2");
            this.cmbType2.MaxItems = 8;
            this.cmbType2.Name = "cmbType2";
            this.cmbType2.Radius = 0;
            this.cmbType2.SelectedIndex = -1;
            this.cmbType2.SelectedItem = null;
            this.help.SetShowHelp(this.cmbType2, ((bool)(resources.GetObject("cmbType2.ShowHelp"))));
            // 
            // cmbType3
            // 
            this.cmbType3.BackBorderColor = System.Drawing.Color.Black;
            this.cmbType3.BackColor = System.Drawing.SystemColors.Window;
            this.cmbType3.BackEndColor = System.Drawing.Color.White;
            this.cmbType3.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbType3.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbType3.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbType3.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbType3.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbType3.DrawBorder = true;
            this.cmbType3.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbType3, "cmbType3");
            this.cmbType3.MaxItems = 8;
            this.cmbType3.Name = "cmbType3";
            this.cmbType3.Radius = 0;
            this.cmbType3.SelectedIndex = -1;
            this.cmbType3.SelectedItem = null;
            this.help.SetShowHelp(this.cmbType3, ((bool)(resources.GetObject("cmbType3.ShowHelp"))));
            // 
            // cmbType4
            // 
            this.cmbType4.BackBorderColor = System.Drawing.Color.Black;
            this.cmbType4.BackColor = System.Drawing.SystemColors.Window;
            this.cmbType4.BackEndColor = System.Drawing.Color.White;
            this.cmbType4.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbType4.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbType4.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbType4.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbType4.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbType4.DrawBorder = true;
            this.cmbType4.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbType4, "cmbType4");
            this.cmbType4.MaxItems = 8;
            this.cmbType4.Name = "cmbType4";
            this.cmbType4.Radius = 0;
            this.cmbType4.SelectedIndex = -1;
            this.cmbType4.SelectedItem = null;
            this.help.SetShowHelp(this.cmbType4, ((bool)(resources.GetObject("cmbType4.ShowHelp"))));
            // 
            // cmbType5
            // 
            this.cmbType5.BackBorderColor = System.Drawing.Color.Black;
            this.cmbType5.BackColor = System.Drawing.SystemColors.Window;
            this.cmbType5.BackEndColor = System.Drawing.Color.White;
            this.cmbType5.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbType5.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbType5.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbType5.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbType5.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbType5.DrawBorder = true;
            this.cmbType5.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbType5, "cmbType5");
            this.cmbType5.MaxItems = 8;
            this.cmbType5.Name = "cmbType5";
            this.cmbType5.Radius = 0;
            this.cmbType5.SelectedIndex = -1;
            this.cmbType5.SelectedItem = null;
            this.help.SetShowHelp(this.cmbType5, ((bool)(resources.GetObject("cmbType5.ShowHelp"))));
            // 
            // lblX2
            // 
            resources.ApplyResources(this.lblX2, "lblX2");
            this.lblX2.Name = "lblX2";
            this.help.SetShowHelp(this.lblX2, ((bool)(resources.GetObject("lblX2.ShowHelp"))));
            // 
            // lblX3
            // 
            resources.ApplyResources(this.lblX3, "lblX3");
            this.lblX3.Name = "lblX3";
            this.help.SetShowHelp(this.lblX3, ((bool)(resources.GetObject("lblX3.ShowHelp"))));
            // 
            // lblX4
            // 
            resources.ApplyResources(this.lblX4, "lblX4");
            this.lblX4.Name = "lblX4";
            this.help.SetShowHelp(this.lblX4, ((bool)(resources.GetObject("lblX4.ShowHelp"))));
            // 
            // lblX5
            // 
            resources.ApplyResources(this.lblX5, "lblX5");
            this.lblX5.Name = "lblX5";
            this.help.SetShowHelp(this.lblX5, ((bool)(resources.GetObject("lblX5.ShowHelp"))));
            // 
            // chkPtr1
            // 
            this.chkPtr1.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkPtr1.Caption = "";
            this.chkPtr1.Checked = false;
            this.chkPtr1.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkPtr1.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkPtr1, "chkPtr1");
            this.chkPtr1.Name = "chkPtr1";
            this.help.SetShowHelp(this.chkPtr1, ((bool)(resources.GetObject("chkPtr1.ShowHelp"))));
            this.chkPtr1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkPtr2
            // 
            this.chkPtr2.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkPtr2.Caption = "";
            this.chkPtr2.Checked = false;
            this.chkPtr2.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkPtr2.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkPtr2, "chkPtr2");
            this.chkPtr2.Name = "chkPtr2";
            this.help.SetShowHelp(this.chkPtr2, ((bool)(resources.GetObject("chkPtr2.ShowHelp"))));
            this.chkPtr2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkPtr3
            // 
            this.chkPtr3.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkPtr3.Caption = "";
            this.chkPtr3.Checked = false;
            this.chkPtr3.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkPtr3.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkPtr3, "chkPtr3");
            this.chkPtr3.Name = "chkPtr3";
            this.help.SetShowHelp(this.chkPtr3, ((bool)(resources.GetObject("chkPtr3.ShowHelp"))));
            this.chkPtr3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkPtr4
            // 
            this.chkPtr4.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkPtr4.Caption = "";
            this.chkPtr4.Checked = false;
            this.chkPtr4.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkPtr4.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkPtr4, "chkPtr4");
            this.chkPtr4.Name = "chkPtr4";
            this.help.SetShowHelp(this.chkPtr4, ((bool)(resources.GetObject("chkPtr4.ShowHelp"))));
            this.chkPtr4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkPtr5
            // 
            this.chkPtr5.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkPtr5.Caption = "";
            this.chkPtr5.Checked = false;
            this.chkPtr5.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkPtr5.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkPtr5, "chkPtr5");
            this.chkPtr5.Name = "chkPtr5";
            this.help.SetShowHelp(this.chkPtr5, ((bool)(resources.GetObject("chkPtr5.ShowHelp"))));
            this.chkPtr5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            this.help.SetShowHelp(this.label1, ((bool)(resources.GetObject("label1.ShowHelp"))));
            // 
            // chkTrg5
            // 
            this.chkTrg5.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkTrg5.Caption = "";
            this.chkTrg5.Checked = false;
            this.chkTrg5.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkTrg5.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkTrg5, "chkTrg5");
            this.chkTrg5.Name = "chkTrg5";
            this.help.SetShowHelp(this.chkTrg5, ((bool)(resources.GetObject("chkTrg5.ShowHelp"))));
            this.chkTrg5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkTrg4
            // 
            this.chkTrg4.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkTrg4.Caption = "";
            this.chkTrg4.Checked = false;
            this.chkTrg4.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkTrg4.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkTrg4, "chkTrg4");
            this.chkTrg4.Name = "chkTrg4";
            this.help.SetShowHelp(this.chkTrg4, ((bool)(resources.GetObject("chkTrg4.ShowHelp"))));
            this.chkTrg4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkTrg3
            // 
            this.chkTrg3.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkTrg3.Caption = "";
            this.chkTrg3.Checked = false;
            this.chkTrg3.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkTrg3.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkTrg3, "chkTrg3");
            this.chkTrg3.Name = "chkTrg3";
            this.help.SetShowHelp(this.chkTrg3, ((bool)(resources.GetObject("chkTrg3.ShowHelp"))));
            this.chkTrg3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkTrg2
            // 
            this.chkTrg2.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkTrg2.Caption = "";
            this.chkTrg2.Checked = false;
            this.chkTrg2.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkTrg2.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkTrg2, "chkTrg2");
            this.chkTrg2.Name = "chkTrg2";
            this.help.SetShowHelp(this.chkTrg2, ((bool)(resources.GetObject("chkTrg2.ShowHelp"))));
            this.chkTrg2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkTrg1
            // 
            this.chkTrg1.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkTrg1.Caption = "";
            this.chkTrg1.Checked = false;
            this.chkTrg1.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkTrg1.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkTrg1, "chkTrg1");
            this.chkTrg1.Name = "chkTrg1";
            this.help.SetShowHelp(this.chkTrg1, ((bool)(resources.GetObject("chkTrg1.ShowHelp"))));
            this.chkTrg1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
            // 
            // txtTrg1
            // 
            this.txtTrg1.AcceptsTab = true;
            this.txtTrg1.BackColor = System.Drawing.SystemColors.Window;
            this.txtTrg1.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtTrg1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtTrg1.Filter = RalroVio.Controls.ExTextBox.Filters.AllExcept;
            this.txtTrg1.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtTrg1, "txtTrg1");
            this.txtTrg1.Name = "txtTrg1";
            this.help.SetShowHelp(this.txtTrg1, ((bool)(resources.GetObject("txtTrg1.ShowHelp"))));
            this.txtTrg1.Value = "";
            // 
            // lblTrgLevel
            // 
            resources.ApplyResources(this.lblTrgLevel, "lblTrgLevel");
            this.lblTrgLevel.Name = "lblTrgLevel";
            this.help.SetShowHelp(this.lblTrgLevel, ((bool)(resources.GetObject("lblTrgLevel.ShowHelp"))));
            // 
            // txtTrg2
            // 
            this.txtTrg2.AcceptsTab = true;
            this.txtTrg2.BackColor = System.Drawing.SystemColors.Window;
            this.txtTrg2.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtTrg2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtTrg2.Filter = RalroVio.Controls.ExTextBox.Filters.AllExcept;
            this.txtTrg2.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtTrg2, "txtTrg2");
            this.txtTrg2.Name = "txtTrg2";
            this.help.SetShowHelp(this.txtTrg2, ((bool)(resources.GetObject("txtTrg2.ShowHelp"))));
            this.txtTrg2.Value = "";
            // 
            // txtTrg4
            // 
            this.txtTrg4.AcceptsTab = true;
            this.txtTrg4.BackColor = System.Drawing.SystemColors.Window;
            this.txtTrg4.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtTrg4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtTrg4.Filter = RalroVio.Controls.ExTextBox.Filters.AllExcept;
            this.txtTrg4.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtTrg4, "txtTrg4");
            this.txtTrg4.Name = "txtTrg4";
            this.help.SetShowHelp(this.txtTrg4, ((bool)(resources.GetObject("txtTrg4.ShowHelp"))));
            this.txtTrg4.Value = "";
            // 
            // txtTrg3
            // 
            this.txtTrg3.AcceptsTab = true;
            this.txtTrg3.BackColor = System.Drawing.SystemColors.Window;
            this.txtTrg3.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtTrg3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtTrg3.Filter = RalroVio.Controls.ExTextBox.Filters.AllExcept;
            this.txtTrg3.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtTrg3, "txtTrg3");
            this.txtTrg3.Name = "txtTrg3";
            this.help.SetShowHelp(this.txtTrg3, ((bool)(resources.GetObject("txtTrg3.ShowHelp"))));
            this.txtTrg3.Value = "";
            // 
            // txtTrg5
            // 
            this.txtTrg5.AcceptsTab = true;
            this.txtTrg5.BackColor = System.Drawing.SystemColors.Window;
            this.txtTrg5.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtTrg5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtTrg5.Filter = RalroVio.Controls.ExTextBox.Filters.AllExcept;
            this.txtTrg5.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtTrg5, "txtTrg5");
            this.txtTrg5.Name = "txtTrg5";
            this.help.SetShowHelp(this.txtTrg5, ((bool)(resources.GetObject("txtTrg5.ShowHelp"))));
            this.txtTrg5.Value = "";
            // 
            // cmbTrg1
            // 
            this.cmbTrg1.BackBorderColor = System.Drawing.Color.Black;
            this.cmbTrg1.BackColor = System.Drawing.SystemColors.Window;
            this.cmbTrg1.BackEndColor = System.Drawing.Color.White;
            this.cmbTrg1.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbTrg1.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTrg1.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTrg1.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbTrg1.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbTrg1.DrawBorder = true;
            this.cmbTrg1.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbTrg1, "cmbTrg1");
            this.cmbTrg1.MaxItems = 8;
            this.cmbTrg1.Name = "cmbTrg1";
            this.cmbTrg1.Radius = 0;
            this.cmbTrg1.SelectedIndex = -1;
            this.cmbTrg1.SelectedItem = null;
            this.help.SetShowHelp(this.cmbTrg1, ((bool)(resources.GetObject("cmbTrg1.ShowHelp"))));
            // 
            // cmbTrg2
            // 
            this.cmbTrg2.BackBorderColor = System.Drawing.Color.Black;
            this.cmbTrg2.BackColor = System.Drawing.SystemColors.Window;
            this.cmbTrg2.BackEndColor = System.Drawing.Color.White;
            this.cmbTrg2.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbTrg2.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTrg2.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTrg2.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbTrg2.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbTrg2.DrawBorder = true;
            this.cmbTrg2.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbTrg2, "cmbTrg2");
            this.cmbTrg2.MaxItems = 8;
            this.cmbTrg2.Name = "cmbTrg2";
            this.cmbTrg2.Radius = 0;
            this.cmbTrg2.SelectedIndex = -1;
            this.cmbTrg2.SelectedItem = null;
            this.help.SetShowHelp(this.cmbTrg2, ((bool)(resources.GetObject("cmbTrg2.ShowHelp"))));
            // 
            // cmbTrg3
            // 
            this.cmbTrg3.BackBorderColor = System.Drawing.Color.Black;
            this.cmbTrg3.BackColor = System.Drawing.SystemColors.Window;
            this.cmbTrg3.BackEndColor = System.Drawing.Color.White;
            this.cmbTrg3.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbTrg3.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTrg3.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTrg3.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbTrg3.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbTrg3.DrawBorder = true;
            this.cmbTrg3.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbTrg3, "cmbTrg3");
            this.cmbTrg3.MaxItems = 8;
            this.cmbTrg3.Name = "cmbTrg3";
            this.cmbTrg3.Radius = 0;
            this.cmbTrg3.SelectedIndex = -1;
            this.cmbTrg3.SelectedItem = null;
            this.help.SetShowHelp(this.cmbTrg3, ((bool)(resources.GetObject("cmbTrg3.ShowHelp"))));
            // 
            // cmbTrg4
            // 
            this.cmbTrg4.BackBorderColor = System.Drawing.Color.Black;
            this.cmbTrg4.BackColor = System.Drawing.SystemColors.Window;
            this.cmbTrg4.BackEndColor = System.Drawing.Color.White;
            this.cmbTrg4.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbTrg4.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTrg4.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTrg4.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbTrg4.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbTrg4.DrawBorder = true;
            this.cmbTrg4.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbTrg4, "cmbTrg4");
            this.cmbTrg4.MaxItems = 8;
            this.cmbTrg4.Name = "cmbTrg4";
            this.cmbTrg4.Radius = 0;
            this.cmbTrg4.SelectedIndex = -1;
            this.cmbTrg4.SelectedItem = null;
            this.help.SetShowHelp(this.cmbTrg4, ((bool)(resources.GetObject("cmbTrg4.ShowHelp"))));
            // 
            // cmbTrg5
            // 
            this.cmbTrg5.BackBorderColor = System.Drawing.Color.Black;
            this.cmbTrg5.BackColor = System.Drawing.SystemColors.Window;
            this.cmbTrg5.BackEndColor = System.Drawing.Color.White;
            this.cmbTrg5.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbTrg5.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTrg5.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTrg5.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbTrg5.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbTrg5.DrawBorder = true;
            this.cmbTrg5.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbTrg5, "cmbTrg5");
            this.cmbTrg5.MaxItems = 8;
            this.cmbTrg5.Name = "cmbTrg5";
            this.cmbTrg5.Radius = 0;
            this.cmbTrg5.SelectedIndex = -1;
            this.cmbTrg5.SelectedItem = null;
            this.help.SetShowHelp(this.cmbTrg5, ((bool)(resources.GetObject("cmbTrg5.ShowHelp"))));
            // 
            // label7
            // 
            resources.ApplyResources(this.label7, "label7");
            this.label7.Name = "label7";
            this.help.SetShowHelp(this.label7, ((bool)(resources.GetObject("label7.ShowHelp"))));
            // 
            // cmbInputs
            // 
            this.cmbInputs.BackBorderColor = System.Drawing.Color.Black;
            this.cmbInputs.BackColor = System.Drawing.SystemColors.Window;
            this.cmbInputs.BackEndColor = System.Drawing.Color.White;
            this.cmbInputs.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbInputs.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbInputs.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbInputs.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbInputs.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbInputs.DrawBorder = true;
            this.cmbInputs.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbInputs, "cmbInputs");
            this.cmbInputs.MaxItems = 8;
            this.cmbInputs.Name = "cmbInputs";
            this.cmbInputs.Radius = 0;
            this.cmbInputs.SelectedIndex = -1;
            this.cmbInputs.SelectedItem = null;
            this.help.SetShowHelp(this.cmbInputs, ((bool)(resources.GetObject("cmbInputs.ShowHelp"))));
            // 
            // chk6
            // 
            this.chk6.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk6.Caption = "Stop campionamento ad array pieno";
            this.chk6.Checked = false;
            this.chk6.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk6.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk6, "chk6");
            this.chk6.Name = "chk6";
            this.help.SetShowHelp(this.chk6, ((bool)(resources.GetObject("chk6.ShowHelp"))));
            this.chk6.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // UIDataLogger
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.chk6);
            this.Controls.Add(this.label7);
            this.Controls.Add(this.cmbInputs);
            this.Controls.Add(this.cmbTrg5);
            this.Controls.Add(this.cmbTrg4);
            this.Controls.Add(this.cmbTrg3);
            this.Controls.Add(this.cmbTrg2);
            this.Controls.Add(this.cmbTrg1);
            this.Controls.Add(this.txtTrg5);
            this.Controls.Add(this.txtTrg4);
            this.Controls.Add(this.txtTrg3);
            this.Controls.Add(this.txtTrg2);
            this.Controls.Add(this.lblTrgLevel);
            this.Controls.Add(this.txtTrg1);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.chkTrg5);
            this.Controls.Add(this.chkTrg4);
            this.Controls.Add(this.chkTrg3);
            this.Controls.Add(this.chkTrg2);
            this.Controls.Add(this.chkTrg1);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.chkPtr5);
            this.Controls.Add(this.chkPtr4);
            this.Controls.Add(this.chkPtr3);
            this.Controls.Add(this.chkPtr2);
            this.Controls.Add(this.chkPtr1);
            this.Controls.Add(this.lblX5);
            this.Controls.Add(this.lblX4);
            this.Controls.Add(this.lblX3);
            this.Controls.Add(this.lblX2);
            this.Controls.Add(this.cmbType5);
            this.Controls.Add(this.cmbType4);
            this.Controls.Add(this.cmbType3);
            this.Controls.Add(this.cmbType2);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.chk4);
            this.Controls.Add(this.chk3);
            this.Controls.Add(this.chk2);
            this.Controls.Add(this.lblX1);
            this.Controls.Add(this.cmbType1);
            this.Controls.Add(this.chk5);
            this.Controls.Add(this.chk1);
            this.Controls.Add(this.label2);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
            this.Name = "UIDataLogger";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.chk1, 0);
            this.Controls.SetChildIndex(this.chk5, 0);
            this.Controls.SetChildIndex(this.cmbType1, 0);
            this.Controls.SetChildIndex(this.lblX1, 0);
            this.Controls.SetChildIndex(this.chk2, 0);
            this.Controls.SetChildIndex(this.chk3, 0);
            this.Controls.SetChildIndex(this.chk4, 0);
            this.Controls.SetChildIndex(this.label3, 0);
            this.Controls.SetChildIndex(this.cmbType2, 0);
            this.Controls.SetChildIndex(this.cmbType3, 0);
            this.Controls.SetChildIndex(this.cmbType4, 0);
            this.Controls.SetChildIndex(this.cmbType5, 0);
            this.Controls.SetChildIndex(this.lblX2, 0);
            this.Controls.SetChildIndex(this.lblX3, 0);
            this.Controls.SetChildIndex(this.lblX4, 0);
            this.Controls.SetChildIndex(this.lblX5, 0);
            this.Controls.SetChildIndex(this.chkPtr1, 0);
            this.Controls.SetChildIndex(this.chkPtr2, 0);
            this.Controls.SetChildIndex(this.chkPtr3, 0);
            this.Controls.SetChildIndex(this.chkPtr4, 0);
            this.Controls.SetChildIndex(this.chkPtr5, 0);
            this.Controls.SetChildIndex(this.label1, 0);
            this.Controls.SetChildIndex(this.chkTrg1, 0);
            this.Controls.SetChildIndex(this.chkTrg2, 0);
            this.Controls.SetChildIndex(this.chkTrg3, 0);
            this.Controls.SetChildIndex(this.chkTrg4, 0);
            this.Controls.SetChildIndex(this.chkTrg5, 0);
            this.Controls.SetChildIndex(this.label4, 0);
            this.Controls.SetChildIndex(this.txtTrg1, 0);
            this.Controls.SetChildIndex(this.lblTrgLevel, 0);
            this.Controls.SetChildIndex(this.txtTrg2, 0);
            this.Controls.SetChildIndex(this.txtTrg3, 0);
            this.Controls.SetChildIndex(this.txtTrg4, 0);
            this.Controls.SetChildIndex(this.txtTrg5, 0);
            this.Controls.SetChildIndex(this.cmbTrg1, 0);
            this.Controls.SetChildIndex(this.cmbTrg2, 0);
            this.Controls.SetChildIndex(this.cmbTrg3, 0);
            this.Controls.SetChildIndex(this.cmbTrg4, 0);
            this.Controls.SetChildIndex(this.cmbTrg5, 0);
            this.Controls.SetChildIndex(this.cmbInputs, 0);
            this.Controls.SetChildIndex(this.label7, 0);
            this.Controls.SetChildIndex(this.chk6, 0);
            this.ResumeLayout(false);
            this.PerformLayout();

		}

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }
		
		#endregion

        private System.Windows.Forms.Label label2;
        private RalroVio.Controls.Checker chk1;
        private RalroVio.Controls.Checker chk2;
        private RalroVio.Controls.Checker chk3;
        private RalroVio.Controls.Checker chk4;
        private RalroVio.Controls.SelectBox cmbType1;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label lblX1;
        private RalroVio.Controls.SelectBox cmbType2;
        private RalroVio.Controls.SelectBox cmbType3;
        private RalroVio.Controls.SelectBox cmbType4;
        private RalroVio.Controls.SelectBox cmbType5;
        private System.Windows.Forms.Label lblX2;
        private System.Windows.Forms.Label lblX3;
        private System.Windows.Forms.Label lblX4;
        private System.Windows.Forms.Label lblX5;
        private RalroVio.Controls.Checker chkPtr1;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label lblTrgLevel;
        private RalroVio.Controls.Checker chkPtr2;
        private RalroVio.Controls.Checker chkPtr3;
        private RalroVio.Controls.Checker chkPtr4;
        private RalroVio.Controls.Checker chkPtr5;
        private RalroVio.Controls.Checker chkTrg5;
        private RalroVio.Controls.Checker chkTrg4;
        private RalroVio.Controls.Checker chkTrg3;
        private RalroVio.Controls.Checker chkTrg2;
        private RalroVio.Controls.Checker chkTrg1;
        protected RalroVio.Controls.ExTextBox txtTrg1;
        protected RalroVio.Controls.ExTextBox txtTrg2;
        protected RalroVio.Controls.ExTextBox txtTrg4;
        protected RalroVio.Controls.ExTextBox txtTrg3;
        protected RalroVio.Controls.ExTextBox txtTrg5;
        private RalroVio.Controls.SelectBox cmbTrg1;
        private RalroVio.Controls.SelectBox cmbTrg2;
        private RalroVio.Controls.SelectBox cmbTrg3;
        private RalroVio.Controls.SelectBox cmbTrg4;
        private RalroVio.Controls.SelectBox cmbTrg5;
        private System.Windows.Forms.Label label7;
        private RalroVio.Controls.SelectBox cmbInputs;
        private RalroVio.Controls.Checker chk5;
        private RalroVio.Controls.Checker chk6;
    }
}
