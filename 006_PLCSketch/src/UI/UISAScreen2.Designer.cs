namespace PLCSketch.UI
{
    partial class UISAScreen2
    {
        /// <summary>
        /// Designer variable used to keep track of non-visual components.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UISAScreen2));
            this.lblOperation = new System.Windows.Forms.Label();
            this.picDisplay = new System.Windows.Forms.PictureBox();
            this.chkReverse = new System.Windows.Forms.CheckBox();
            this.updwYTitle = new System.Windows.Forms.NumericUpDown();
            this.updwXTitle = new System.Windows.Forms.NumericUpDown();
            this.label20 = new System.Windows.Forms.Label();
            this.label21 = new System.Windows.Forms.Label();
            this.chkModify = new System.Windows.Forms.CheckBox();
            this.chkModifyPassword = new System.Windows.Forms.CheckBox();
            this.cmbPOnOff = new RalroVio.Controls.SelectBox();
            ((System.ComponentModel.ISupportInitialize)(this.picDisplay)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.updwYTitle)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.updwXTitle)).BeginInit();
            this.SuspendLayout();
            // 
            // txtName
            // 
            this.help.SetShowHelp(this.txtName, ((bool)(resources.GetObject("txtName.ShowHelp"))));
            resources.ApplyResources(this.txtName, "txtName");
            // 
            // txtRemark
            // 
            this.help.SetShowHelp(this.txtRemark, ((bool)(resources.GetObject("txtRemark.ShowHelp"))));
            resources.ApplyResources(this.txtRemark, "txtRemark");
            // 
            // btnOK
            // 
            this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
            resources.ApplyResources(this.btnCancel, "btnCancel");
            // 
            // chkShowRemark
            // 
            resources.ApplyResources(this.chkShowRemark, "chkShowRemark");
            this.help.SetShowHelp(this.chkShowRemark, ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
            // 
            // btnSetpoints
            // 
            this.btnSetpoints.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            resources.ApplyResources(this.btnSetpoints, "btnSetpoints");
            this.help.SetShowHelp(this.btnSetpoints, ((bool)(resources.GetObject("btnSetpoints.ShowHelp"))));
            // 
            // lblOperation
            // 
            resources.ApplyResources(this.lblOperation, "lblOperation");
            this.lblOperation.Name = "lblOperation";
            this.help.SetShowHelp(this.lblOperation, ((bool)(resources.GetObject("lblOperation.ShowHelp"))));
            // 
            // picDisplay
            // 
            this.picDisplay.BackColor = System.Drawing.Color.White;
            this.picDisplay.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.picDisplay, "picDisplay");
            this.picDisplay.Name = "picDisplay";
            this.picDisplay.TabStop = false;
            // 
            // chkReverse
            // 
            resources.ApplyResources(this.chkReverse, "chkReverse");
            this.chkReverse.Name = "chkReverse";
            this.help.SetShowHelp(this.chkReverse, ((bool)(resources.GetObject("chkReverse.ShowHelp"))));
            this.chkReverse.UseVisualStyleBackColor = true;
            // 
            // updwYTitle
            // 
            resources.ApplyResources(this.updwYTitle, "updwYTitle");
            this.updwYTitle.Maximum = new decimal(new int[] {
            8,
            0,
            0,
            0});
            this.updwYTitle.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.updwYTitle.Name = "updwYTitle";
            this.help.SetShowHelp(this.updwYTitle, ((bool)(resources.GetObject("updwYTitle.ShowHelp"))));
            this.updwYTitle.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // updwXTitle
            // 
            resources.ApplyResources(this.updwXTitle, "updwXTitle");
            this.updwXTitle.Maximum = new decimal(new int[] {
            128,
            0,
            0,
            0});
            this.updwXTitle.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.updwXTitle.Name = "updwXTitle";
            this.help.SetShowHelp(this.updwXTitle, ((bool)(resources.GetObject("updwXTitle.ShowHelp"))));
            this.updwXTitle.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // label20
            // 
            resources.ApplyResources(this.label20, "label20");
            this.label20.Name = "label20";
            this.help.SetShowHelp(this.label20, ((bool)(resources.GetObject("label20.ShowHelp"))));
            // 
            // label21
            // 
            resources.ApplyResources(this.label21, "label21");
            this.label21.Name = "label21";
            this.help.SetShowHelp(this.label21, ((bool)(resources.GetObject("label21.ShowHelp"))));
            // 
            // chkModify
            // 
            resources.ApplyResources(this.chkModify, "chkModify");
            this.chkModify.Name = "chkModify";
            this.help.SetShowHelp(this.chkModify, ((bool)(resources.GetObject("chkModify.ShowHelp"))));
            this.chkModify.UseVisualStyleBackColor = true;
            // 
            // chkModifyPassword
            // 
            resources.ApplyResources(this.chkModifyPassword, "chkModifyPassword");
            this.chkModifyPassword.Name = "chkModifyPassword";
            this.help.SetShowHelp(this.chkModifyPassword, ((bool)(resources.GetObject("chkModifyPassword.ShowHelp"))));
            this.chkModifyPassword.UseVisualStyleBackColor = true;
            // 
            // cmbPOnOff
            // 
            this.cmbPOnOff.BackBorderColor = System.Drawing.Color.Black;
            this.cmbPOnOff.BackColor = System.Drawing.SystemColors.Window;
            this.cmbPOnOff.BackEndColor = System.Drawing.Color.White;
            this.cmbPOnOff.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbPOnOff.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbPOnOff.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbPOnOff.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbPOnOff.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbPOnOff.DrawBorder = true;
            this.cmbPOnOff.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbPOnOff, "cmbPOnOff");
            this.cmbPOnOff.MaxItems = 8;
            this.cmbPOnOff.Name = "cmbPOnOff";
            this.cmbPOnOff.Radius = 0;
            this.cmbPOnOff.SelectedIndex = -1;
            this.cmbPOnOff.SelectedItem = null;
            this.help.SetShowHelp(this.cmbPOnOff, ((bool)(resources.GetObject("cmbPOnOff.ShowHelp"))));
            // 
            // UISAScreen2
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.cmbPOnOff);
            this.Controls.Add(this.chkModifyPassword);
            this.Controls.Add(this.chkModify);
            this.Controls.Add(this.label21);
            this.Controls.Add(this.label20);
            this.Controls.Add(this.updwYTitle);
            this.Controls.Add(this.updwXTitle);
            this.Controls.Add(this.chkReverse);
            this.Controls.Add(this.lblOperation);
            this.Controls.Add(this.picDisplay);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.Name = "UISAScreen2";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.picDisplay, 0);
            this.Controls.SetChildIndex(this.lblOperation, 0);
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.chkReverse, 0);
            this.Controls.SetChildIndex(this.updwXTitle, 0);
            this.Controls.SetChildIndex(this.updwYTitle, 0);
            this.Controls.SetChildIndex(this.label20, 0);
            this.Controls.SetChildIndex(this.label21, 0);
            this.Controls.SetChildIndex(this.chkModify, 0);
            this.Controls.SetChildIndex(this.chkModifyPassword, 0);
            this.Controls.SetChildIndex(this.cmbPOnOff, 0);
            ((System.ComponentModel.ISupportInitialize)(this.picDisplay)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.updwYTitle)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.updwXTitle)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

		}

        #endregion

        private System.Windows.Forms.Label lblOperation;
		private System.Windows.Forms.PictureBox picDisplay;
        private System.Windows.Forms.CheckBox chkReverse;
        private System.Windows.Forms.NumericUpDown updwYTitle;
        private System.Windows.Forms.NumericUpDown updwXTitle;
        private System.Windows.Forms.Label label20;
        private System.Windows.Forms.Label label21;
        private System.Windows.Forms.CheckBox chkModify;
        private System.Windows.Forms.CheckBox chkModifyPassword;
        private RalroVio.Controls.SelectBox cmbPOnOff;
    }
}
