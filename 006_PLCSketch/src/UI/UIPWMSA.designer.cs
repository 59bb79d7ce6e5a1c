using System.Windows.Forms;

namespace PLCSketch.UI
{
    partial class UIPWMSA
    {
        /// <summary> 
        /// Variabile di progettazione necessaria.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Pulire le risorse in uso.
        /// </summary>
        /// <param name="disposing">ha valore true se le risorse gestite devono essere eliminate, false in caso contrario.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Codice generato da Progettazione componenti

        /// <summary> 
        /// Metodo necessario per il supporto della finestra di progettazione. Non modificare 
        /// il contenuto del metodo con l'editor di codice.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIPWMSA));
            this.label6 = new System.Windows.Forms.Label();
            this.cmbT = new RalroVio.Controls.SelectBox();
            this.label4 = new System.Windows.Forms.Label();
            this.cmbXType = new RalroVio.Controls.SelectBox();
            this.label2 = new System.Windows.Forms.Label();
            this.cmbResolution = new RalroVio.Controls.SelectBox();
            this.SuspendLayout();
            // 
            // txtName
            // 
            this.help.SetShowHelp(this.txtName, ((bool)(resources.GetObject("txtName.ShowHelp"))));
            // 
            // txtRemark
            // 
            this.help.SetShowHelp(this.txtRemark, ((bool)(resources.GetObject("txtRemark.ShowHelp"))));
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
            this.help.SetShowHelp(this.chkShowRemark, ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
            // 
            // btnSetpoints
            // 
            this.btnSetpoints.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.help.SetShowHelp(this.btnSetpoints, ((bool)(resources.GetObject("btnSetpoints.ShowHelp"))));
            // 
            // label6
            // 
            resources.ApplyResources(this.label6, "label6");
            this.label6.Name = "label6";
            this.help.SetShowHelp(this.label6, ((bool)(resources.GetObject("label6.ShowHelp"))));
            // 
            // cmbT
            // 
            this.cmbT.BackBorderColor = System.Drawing.Color.Black;
            this.cmbT.BackColor = System.Drawing.SystemColors.Window;
            this.cmbT.BackEndColor = System.Drawing.Color.White;
            this.cmbT.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbT.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbT.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbT.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbT.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbT.DrawBorder = true;
            this.cmbT.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbT, "cmbT");
            this.cmbT.MaxItems = 8;
            this.cmbT.Name = "cmbT";
            this.cmbT.Radius = 0;
            this.cmbT.SelectedIndex = -1;
            this.cmbT.SelectedItem = null;
            this.help.SetShowHelp(this.cmbT, ((bool)(resources.GetObject("cmbT.ShowHelp"))));
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
            // 
            // cmbXType
            // 
            this.cmbXType.BackBorderColor = System.Drawing.Color.Black;
            this.cmbXType.BackColor = System.Drawing.SystemColors.Window;
            this.cmbXType.BackEndColor = System.Drawing.Color.White;
            this.cmbXType.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbXType.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbXType.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbXType.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbXType.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbXType.DrawBorder = true;
            this.cmbXType.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbXType, "cmbXType");
            this.cmbXType.MaxItems = 8;
            this.cmbXType.Name = "cmbXType";
            this.cmbXType.Radius = 0;
            this.cmbXType.SelectedIndex = -1;
            this.cmbXType.SelectedItem = null;
            this.help.SetShowHelp(this.cmbXType, ((bool)(resources.GetObject("cmbXType.ShowHelp"))));
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
            // 
            // cmbResolution
            // 
            this.cmbResolution.BackBorderColor = System.Drawing.Color.Black;
            this.cmbResolution.BackColor = System.Drawing.SystemColors.Window;
            this.cmbResolution.BackEndColor = System.Drawing.Color.White;
            this.cmbResolution.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbResolution.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbResolution.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbResolution.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbResolution.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbResolution.DrawBorder = true;
            this.cmbResolution.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbResolution, "cmbResolution");
            this.cmbResolution.MaxItems = 8;
            this.cmbResolution.Name = "cmbResolution";
            this.cmbResolution.Radius = 0;
            this.cmbResolution.SelectedIndex = -1;
            this.cmbResolution.SelectedItem = null;
            this.help.SetShowHelp(this.cmbResolution, ((bool)(resources.GetObject("cmbResolution.ShowHelp"))));
            // 
            // $this
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.cmbResolution);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.cmbXType);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.cmbT);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.Name = "UIPWMSA";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.cmbT, 0);
            this.Controls.SetChildIndex(this.label6, 0);
            this.Controls.SetChildIndex(this.cmbXType, 0);
            this.Controls.SetChildIndex(this.label4, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.cmbResolution, 0);
            this.ResumeLayout(false);

        }

        #endregion
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Label label4;
        private RalroVio.Controls.SelectBox cmbT;
        private RalroVio.Controls.SelectBox cmbXType;
        private System.Windows.Forms.Label label2;
        private RalroVio.Controls.SelectBox cmbResolution;
    }
}
