using System;
using System.Windows.Forms;
using System.Drawing;
using System.Text;
using RalroVio.Controls;
using RalroVio;

namespace PLCSketch.UI
{
    public class UIPIDWce : UICodeBlockBase
    {
        PIDBlockWce m_block;
        private System.Windows.Forms.Label label2;
        private RalroVio.Controls.Checker chk1;
        private RalroVio.Controls.Checker chkExternalXp;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label5;
        private RalroVio.Controls.SelectBox cmbXp;
        private RalroVio.Controls.SelectBox cmbEY;
        private RalroVio.Controls.Checker chk3;
        private RalroVio.Controls.Checker chk4;
        private System.Windows.Forms.Label label6;
        private RalroVio.Controls.SelectBox cmbTloop;
        private System.Windows.Forms.Label label7;
        private RalroVio.Controls.SelectBox cmbDerivate;
        private RalroVio.Controls.Checker chk5;
        private RalroVio.Controls.Checker chkXpi;
        private System.ComponentModel.IContainer components;

        public UIPIDWce()
        {
            InitializeComponent();
        }
        
        public UIPIDWce(PIDBlockWce block, FBDProgram program)
            : base(block, program)
        {
            m_block = block;
            InitializeComponent();

            cmbEY.AddItem(false, App.Resources.GetString("STRING_BLOCK_PID_EIY0"));
            cmbEY.AddItem(true, App.Resources.GetString("STRING_BLOCK_PID_EIYMIN"));

            cmbXp.AddItem(false, App.Resources.GetString("STRING_BLOCK_PID_XPSIDE"));
            cmbXp.AddItem(true, App.Resources.GetString("STRING_BLOCK_PID_XPCENTRAL"));

            cmbDerivate.AddItem((byte)0, "1 PID loop");
            cmbDerivate.AddItem((byte)1, "2 PID loop");
            cmbDerivate.AddItem((byte)2, "3 PID loop");
            cmbDerivate.AddItem((byte)9, "10 PID loop");
            cmbDerivate.AddItem((byte)14, "15 PID loop");
            cmbDerivate.AddItem((byte)19, "20 PID loop");
            cmbDerivate.AddItem((byte)24, "25 PID loop");
            cmbDerivate.AddItem((byte)29, "30 PID loop");

            cmbDerivate.SelectedItem = m_block.DerivateLoop;

            double Tcycle = Math.Max((int)m_block.PLCCycle(), 2);

            cmbTloop.AddItem(0, string.Format("{0:##0} ms", (Tcycle * 1)));
            cmbTloop.AddItem(1, string.Format("{0:##0} ms", (Tcycle * 2)));
            cmbTloop.AddItem(3, string.Format("{0:##0} ms", (Tcycle * 4)));
            cmbTloop.AddItem(4, string.Format("{0:##0} ms", (Tcycle * 5)));
            cmbTloop.AddItem(9, string.Format("{0:##0} ms", (Tcycle * 10)));
            cmbTloop.AddItem(14, string.Format("{0:##0} ms", (Tcycle * 15)));
            cmbTloop.AddItem(19, string.Format("{0:##0.00} s", (Tcycle * 20)/1000));
            cmbTloop.AddItem(24, string.Format("{0:##0.00} s", (Tcycle * 25)/1000));
            cmbTloop.AddItem(29, string.Format("{0:##0.00} s", (Tcycle * 30)/1000));
            cmbTloop.AddItem(39, string.Format("{0:##0.00} s", (Tcycle * 40)/1000));
            cmbTloop.AddItem(49, string.Format("{0:##0.00} s", (Tcycle * 50) /1000));
            cmbTloop.AddItem(99, string.Format("{0:##0.00} s", (Tcycle * 100) /1000));
            cmbTloop.AddItem(199, string.Format("{0:##0.00} s", (Tcycle * 200) /1000));
            cmbTloop.AddItem(999, string.Format("{0:##0.00} s", (Tcycle * 1000) /1000));
            cmbTloop.AddItem(1999, string.Format("{0:##0.00} s", (Tcycle * 2000) /1000));
            cmbTloop.AddItem(2999, string.Format("{0:##0.00} s", (Tcycle * 3000) /1000));
            cmbTloop.AddItem(4999, string.Format("{0:##0.00} s", (Tcycle * 5000) /1000));
            cmbTloop.AddItem(5999, string.Format("{0:##0} min", (Tcycle * 6000) / 60000));
            cmbTloop.AddItem(11999, string.Format("{0:##0} min", (Tcycle * 12000) / 60000));
            cmbTloop.AddItem(29999, string.Format("{0:##0} min", (Tcycle * 30000) / 60000));
						
            cmbTloop.SelectedItem = (int)m_block.PIDLoopCycles;

            cmbEY.SelectedItem = m_block.YToMin;
            cmbXp.SelectedItem = m_block.CentralXp;

            Paint += new PaintEventHandler(UIPIDWce_Paint);

            Pin pin = m_block.GetPin("E");
            chk1.Checked = !pin.Hide;
            chk1.Enabled = !pin.Connected;

            pin = m_block.GetPin("Xp");
            chkExternalXp.Checked = !pin.Hide;
            chkExternalXp.Enabled = !pin.Connected;

            chk5.Checked = !m_block.XpChangeNotResetI;
            chk5.Enabled = !chkExternalXp.Checked;
            chkXpi.Checked = m_block.DoubleXp;
            chkXpi.Enabled = !chkExternalXp.Checked;

            pin = m_block.GetPin("Xc");
            Pin epin = m_block.GetPin("Ec");
            chk3.Checked = !pin.Hide;
            chk3.Enabled = !pin.Connected;           
            chk4.Checked = !epin.Hide;
            if (!chk3.Checked)
            {
                chk4.Enabled = false;
            }

            if (epin.Connected || pin.Connected)
            {
                chk3.Enabled = false;
                chk4.Enabled = false;
            }

            if (chk3.Checked && !pin.Connected && !epin.Connected)
            {
                chk4.Enabled = true;
            }

            pin = m_block.GetPin("Y");

            chk3.PostClick += new RalroVio.Controls.Checker.PostClickDelegate(chk3_PostClick);
            chkExternalXp.PostClick += new Checker.PostClickDelegate(chk2_PostClick);

        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Codice generato da progettazione
        /* 
         * AUTO-GENERATED CODE - DO NOT EDIT!
        */
        /// <summary> 
        /// Metodo necessario per il supporto della finestra di progettazione. Non modificare 
        /// il contenuto del metodo con l'editor di codice.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PLCSketch.UI.UIPIDWce));
            this.label2 = new System.Windows.Forms.Label();
            this.chk1 = new RalroVio.Controls.Checker();
            this.chkExternalXp = new RalroVio.Controls.Checker();
            this.chk3 = new RalroVio.Controls.Checker();
            this.label3 = new System.Windows.Forms.Label();
            this.cmbXp = new RalroVio.Controls.SelectBox();
            this.label5 = new System.Windows.Forms.Label();
            this.cmbEY = new RalroVio.Controls.SelectBox();
            this.chk4 = new RalroVio.Controls.Checker();
            this.label6 = new System.Windows.Forms.Label();
            this.cmbTloop = new RalroVio.Controls.SelectBox();
            this.label7 = new System.Windows.Forms.Label();
            this.cmbDerivate = new RalroVio.Controls.SelectBox();
            this.chk5 = new RalroVio.Controls.Checker();
            this.chkXpi = new RalroVio.Controls.Checker();
            this.SuspendLayout();
            // 
            // txtName
            // 
            help.SetShowHelp(this.txtName, ((bool)(resources.GetObject("txtName.ShowHelp"))));
            // 
            // txtRemark
            // 
            help.SetShowHelp(this.txtRemark, ((bool)(resources.GetObject("txtRemark.ShowHelp"))));
            // 
            // btnOK
            // 
            this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
            resources.ApplyResources(this.btnCancel, "btnCancel");
            // 
            // chkShowRemark
            // 
            help.SetShowHelp(this.chkShowRemark, ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
            // 
            // btnSetpoints
            // 
            this.btnSetpoints.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            help.SetShowHelp(this.btnSetpoints, ((bool)(resources.GetObject("btnSetpoints.ShowHelp"))));
            resources.ApplyResources(this.btnSetpoints, "btnSetpoints");
            this.btnSetpoints.Click += new System.EventHandler(this.btnSetpoints_Click);
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
            // 
            // chk1
            // 
            this.chk1.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk1.Caption = "Utilizza Abilitazione (E)";
            this.chk1.Checked = false;
            this.chk1.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk1.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk1, "chk1");
            this.chk1.Name = "chk1";
            help.SetShowHelp(this.chk1, ((bool)(resources.GetObject("chk1.ShowHelp"))));
            this.chk1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkExternalXp
            // 
            this.chkExternalXp.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkExternalXp.Caption = "Setpoint esterno (Xp)";
            this.chkExternalXp.Checked = false;
            this.chkExternalXp.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkExternalXp.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkExternalXp, "chkExternalXp");
            this.chkExternalXp.Name = "chkExternalXp";
            help.SetShowHelp(this.chkExternalXp, ((bool)(resources.GetObject("chkExternalXp.ShowHelp"))));
            this.chkExternalXp.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chk3
            // 
            this.chk3.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk3.Caption = "Correzione Setpoint (Xc)";
            this.chk3.Checked = false;
            this.chk3.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk3.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk3, "chk3");
            this.chk3.Name = "chk3";
            help.SetShowHelp(this.chk3, ((bool)(resources.GetObject("chk3.ShowHelp"))));
            this.chk3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
            // 
            // cmbXp
            // 
            this.cmbXp.BackBorderColor = System.Drawing.Color.Black;
            this.cmbXp.BackColor = System.Drawing.SystemColors.Window;
            this.cmbXp.BackEndColor = System.Drawing.Color.White;
            this.cmbXp.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbXp.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbXp.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbXp.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbXp.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbXp.DrawBorder = true;
            this.cmbXp.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbXp, "cmbXp");
            this.cmbXp.MaxItems = 8;
            this.cmbXp.Name = "cmbXp";
            this.cmbXp.Radius = 0;
            this.cmbXp.SelectedIndex = -1;
            this.cmbXp.SelectedItem = null;
            help.SetShowHelp(this.cmbXp, ((bool)(resources.GetObject("cmbXp.ShowHelp"))));
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            help.SetShowHelp(this.label5, ((bool)(resources.GetObject("label5.ShowHelp"))));
            // 
            // cmbEY
            // 
            this.cmbEY.BackBorderColor = System.Drawing.Color.Black;
            this.cmbEY.BackColor = System.Drawing.SystemColors.Window;
            this.cmbEY.BackEndColor = System.Drawing.Color.White;
            this.cmbEY.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbEY.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbEY.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbEY.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbEY.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbEY.DrawBorder = true;
            this.cmbEY.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbEY, "cmbEY");
            this.cmbEY.MaxItems = 8;
            this.cmbEY.Name = "cmbEY";
            this.cmbEY.Radius = 0;
            this.cmbEY.SelectedIndex = -1;
            this.cmbEY.SelectedItem = null;
            help.SetShowHelp(this.cmbEY, ((bool)(resources.GetObject("cmbEY.ShowHelp"))));
            // 
            // chk4
            // 
            this.chk4.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk4.Caption = "Utilizza abilitazione correzione (Ec)";
            this.chk4.Checked = false;
            this.chk4.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk4.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk4, "chk4");
            this.chk4.Name = "chk4";
            help.SetShowHelp(this.chk4, ((bool)(resources.GetObject("chk4.ShowHelp"))));
            this.chk4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label6
            // 
            resources.ApplyResources(this.label6, "label6");
            this.label6.Name = "label6";
            help.SetShowHelp(this.label6, ((bool)(resources.GetObject("label6.ShowHelp"))));
            // 
            // cmbTloop
            // 
            this.cmbTloop.BackBorderColor = System.Drawing.Color.Black;
            this.cmbTloop.BackColor = System.Drawing.SystemColors.Window;
            this.cmbTloop.BackEndColor = System.Drawing.Color.White;
            this.cmbTloop.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbTloop.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTloop.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTloop.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbTloop.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbTloop.DrawBorder = true;
            this.cmbTloop.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbTloop, "cmbTloop");
            this.cmbTloop.MaxItems = 8;
            this.cmbTloop.Name = "cmbTloop";
            this.cmbTloop.Radius = 0;
            this.cmbTloop.SelectedIndex = -1;
            this.cmbTloop.SelectedItem = null;
            help.SetShowHelp(this.cmbTloop, ((bool)(resources.GetObject("cmbTloop.ShowHelp"))));
            // 
            // label7
            // 
            resources.ApplyResources(this.label7, "label7");
            this.label7.Name = "label7";
            help.SetShowHelp(this.label7, ((bool)(resources.GetObject("label7.ShowHelp"))));
            // 
            // cmbDerivate
            // 
            this.cmbDerivate.BackBorderColor = System.Drawing.Color.Black;
            this.cmbDerivate.BackColor = System.Drawing.SystemColors.Window;
            this.cmbDerivate.BackEndColor = System.Drawing.Color.White;
            this.cmbDerivate.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbDerivate.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbDerivate.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbDerivate.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbDerivate.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbDerivate.DrawBorder = true;
            this.cmbDerivate.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbDerivate, "cmbDerivate");
            this.cmbDerivate.MaxItems = 8;
            this.cmbDerivate.Name = "cmbDerivate";
            this.cmbDerivate.Radius = 0;
            this.cmbDerivate.SelectedIndex = -1;
            this.cmbDerivate.SelectedItem = null;
            help.SetShowHelp(this.cmbDerivate, ((bool)(resources.GetObject("cmbDerivate.ShowHelp"))));
            // 
            // chk5
            // 
            this.chk5.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk5.Caption = "Azzera I e D al cambio di Xp Interno";
            this.chk5.Checked = false;
            this.chk5.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk5.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk5, "chk5");
            this.chk5.Name = "chk5";
            help.SetShowHelp(this.chk5, ((bool)(resources.GetObject("chk5.ShowHelp"))));
            this.chk5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkXpi
            // 
            this.chkXpi.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkXpi.Caption = "Utilizza setpoint azione inversa separato";
            this.chkXpi.Checked = false;
            this.chkXpi.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkXpi.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkXpi, "chkXpi");
            this.chkXpi.Name = "chkXpi";
            help.SetShowHelp(this.chkXpi, ((bool)(resources.GetObject("chkXpi.ShowHelp"))));
            this.chkXpi.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // UIPIDWce
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.chkXpi);
            this.Controls.Add(this.chk5);
            this.Controls.Add(this.label7);
            this.Controls.Add(this.cmbDerivate);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.cmbTloop);
            this.Controls.Add(this.chk4);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.cmbEY);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.cmbXp);
            this.Controls.Add(this.chk3);
            this.Controls.Add(this.chkExternalXp);
            this.Controls.Add(this.chk1);
            this.Controls.Add(this.label2);
            help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            help.SetHelpString(this, resources.GetString("$this.HelpString"));
            this.Name = "UIPIDWce";
            help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.chk1, 0);
            this.Controls.SetChildIndex(this.chkExternalXp, 0);
            this.Controls.SetChildIndex(this.chk3, 0);
            this.Controls.SetChildIndex(this.cmbXp, 0);
            this.Controls.SetChildIndex(this.label3, 0);
            this.Controls.SetChildIndex(this.cmbEY, 0);
            this.Controls.SetChildIndex(this.label5, 0);
            this.Controls.SetChildIndex(this.chk4, 0);
            this.Controls.SetChildIndex(this.cmbTloop, 0);
            this.Controls.SetChildIndex(this.label6, 0);
            this.Controls.SetChildIndex(this.cmbDerivate, 0);
            this.Controls.SetChildIndex(this.label7, 0);
            this.Controls.SetChildIndex(this.chk5, 0);
            this.Controls.SetChildIndex(this.chkXpi, 0);
            this.ResumeLayout(false);
        }
        #endregion

        void UIPIDWce_Paint(object sender, PaintEventArgs e)
        {
            Rectangle r = new Rectangle(cmbEY.Left, chk1.Top - 2, cmbEY.Width, chk5.Bottom - chk1.Top + 5);
            using (Pen p = new Pen(cmbEY.BorderColor))
            {
                e.Graphics.DrawRectangle(p, r);
            }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            m_block.YToMin = (bool)cmbEY.SelectedItem;
            m_block.CentralXp = (bool)cmbXp.SelectedItem;
            m_block.DerivateLoop = (byte)cmbDerivate.SelectedItem;
            m_block.PIDLoopCycles = (ushort)(int)cmbTloop.SelectedItem;
            m_block.XpChangeNotResetI = !chk5.Checked;
            m_block.DoubleXp = chkXpi.Checked;
            Pin xpin = m_block.GetPin("Xc");
            Pin epin = m_block.GetPin("Ec");
            xpin.Hide = !chk3.Checked;
            epin.Hide = !chk3.Checked || !chk4.Checked;
            Pin pinE = m_block.GetPin("E");
            pinE.Hide = !chk1.Checked;
            Pin pinXp = m_block.GetPin("Xp");
            pinXp.Hide = !chkExternalXp.Checked;
        }

        void chk3_PostClick(object sender, EventArgs e)
        {
            if (chk3.Checked)
            {
                chk4.Checked = true;
                chk4.Enabled = true;
            }
            if (!chk3.Checked)
            {
                chk4.Checked = false;
                chk4.Enabled = false;
            }
        }      

        private void btnSetpoints_Click(object sender, EventArgs e)
        {
            // configura ppid
            ushort oldvalue = m_block.PIDLoopCycles;
            m_block.PIDLoopCycles = (ushort)(int)cmbTloop.SelectedItem;
            UISPPIDWce f = new UISPPIDWce(m_block);
            DialogResult dr = f.ShowDialog(this);
            if (dr != DialogResult.OK)
            {
                // rollback
                m_block.PIDLoopCycles = oldvalue;
            }
        }

        void chk2_PostClick(object sender, EventArgs e)
        {
            chk5.Enabled = !chkExternalXp.Checked;
            chkXpi.Enabled = !chkExternalXp.Checked;
        }
    }
}
