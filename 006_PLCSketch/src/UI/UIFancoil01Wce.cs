/*
 * Edits a FancoilPanel01Wce block's settings in a dialog. The data constructor loads the loop
 * period, serial channel, slave address and the visibility of two optional pins into the controls,
 * and btnOK_Click writes the same values back. Each loop choice is keyed by its cycle count minus
 * one and labelled with the time those cycles take at the block's PLC cycle. A paint handler draws
 * a frame around the two optional-pin checkboxes.
 */
namespace PLCSketch.UI
{
    using System;
    using System.ComponentModel;
	using System.Drawing;
    using System.Data;
	using System.Text;
    using System.Windows.Forms;
    using PLCSketch.Resources;
    using RalroVio;
    using RalroVio.Controls;


    /// <summary>
    /// Description of UIFancoil01.
    /// </summary>
    public class UIFancoil01Wce : UICodeBlockBase
    {
        /// <summary>
        /// Only the data constructor assigns this; the parameterless constructor leaves it null.
        /// </summary>
        private FancoilPanel01Wce m_block = null;

        private System.Windows.Forms.Label label2;
        private SelectBox cmbChannel;
        protected ExTextBox txtSlaveCode;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label label7;
        private SelectBox cmbTloop;
        private Checker chkAMFan;
        private Checker chkE;
        private System.Windows.Forms.Label label8;
        /// <summary>
        /// Designer variable used to keep track of non-visual components.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        public UIFancoil01Wce()
        {
            //
            // The InitializeComponent() call is required for Windows Forms designer support.
            //
            this.InitializeComponent();
        }

        public UIFancoil01Wce(FancoilPanel01Wce block, FBDProgram program) : base(block, program)
        {
            //
            // The InitializeComponent() call is required for Windows Forms designer support.
            //
            this.InitializeComponent();

            this.m_block = block;

            // Ciclo PLC
            double PLCCycle = Math.Max((int)(this.m_block.PLCCycle()), 2); // [ms]

            // Loop
            cmbTloop.AddItem(  20-1, string.Format("{0:##0.00} s", 1 * PLCCycle * (  20-0) / 1000.0));
            cmbTloop.AddItem(  25-1, string.Format("{0:##0.00} s", 1 * PLCCycle * (  25-0) / 1000.0));
            cmbTloop.AddItem(  30-1, string.Format("{0:##0.00} s", 1 * PLCCycle * (  30-0) / 1000.0));
            cmbTloop.AddItem(  40-1, string.Format("{0:##0.00} s", 1 * PLCCycle * (  40-0) / 1000.0));
            cmbTloop.AddItem(  50-1, string.Format("{0:##0.00} s", 1 * PLCCycle * (  50-0) / 1000.0));
            cmbTloop.AddItem( 100-1, string.Format("{0:##0.00} s", 1 * PLCCycle * ( 100-0) / 1000.0));
            cmbTloop.AddItem( 200-1, string.Format("{0:##0.00} s", 1 * PLCCycle * ( 200-0) / 1000.0));
            cmbTloop.AddItem( 500-1, string.Format("{0:##0.00} s", 1 * PLCCycle * ( 500-0) / 1000.0));
            cmbTloop.AddItem(1000-1, string.Format("{0:##0.00} s", 1 * PLCCycle * (1000-0) / 1000.0));
            cmbTloop.AddItem(2000-1, string.Format("{0:##0.00} s", 1 * PLCCycle * (2000-0) / 1000.0));
            cmbTloop.AddItem(3000-1, string.Format("{0:##0.00} s", 1 * PLCCycle * (3000-0) / 1000.0));
            cmbTloop.AddItem(5000-1, string.Format("{0:##0.00} s", 1 * PLCCycle * (5000-0) / 1000.0));
            // From this entry on, labels are in whole minutes: at 10 ms, 6000 cycles give 10 *
            // 6000 / 60000 = 1 min.
            cmbTloop.AddItem(6000-1, string.Format("{0:##0} min", 1 * PLCCycle * (6000-0) / 60000.0));
            cmbTloop.AddItem(12000-1, string.Format("{0:##0} min", 1 * PLCCycle * (12000-0) / 60000.0));
            cmbTloop.AddItem(30000-1, string.Format("{0:##0} min", 1 * PLCCycle * (30000-0) / 60000.0));
            // The stored LoopCycles is matched directly against the keys, which already hold the
            // count minus one.
            cmbTloop.SelectedItem = (int)m_block.LoopCycles;

            this.cmbChannel.AddItem((byte)0, PLCSketch.Resources.ResStrings.STRING_MB_COM1);
            this.cmbChannel.AddItem((byte)1, PLCSketch.Resources.ResStrings.STRING_MB_COM2);
            this.cmbChannel.SelectedItem = this.m_block.Channel;

            // Slave address
            this.txtSlaveCode.MaxLength = 3;
            // This replaces the designer's None filter with Numeric, and MaxLength 3 limits entry
            // to three digits.
            this.txtSlaveCode.Filter = RalroVio.Controls.ExTextBox.Filters.Numeric;
            // The byte cast keeps only the low 8 bits of SlaveCode for display, while OK converts
            // the entry back with Convert.ToUInt16.
            this.txtSlaveCode.Value = (byte)(this.m_block.SlaveCode);

            // Ingressi opzionali
            this.chkE.Checked = !this.m_block.GetPin("E").Hide;
            // A box is ticked when its pin is shown. The fan box reads only Yvman, but OK applies
            // it to both Yvman and Yvam.
            this.chkAMFan.Checked = !this.m_block.GetPin("Yvman").Hide;

            // The handler is hooked only here, so an instance built by the parameterless
            // constructor draws no frame.
            this.Paint += new PaintEventHandler(this.UI_Paint);
        }
        void UI_Paint(object sender, PaintEventArgs e)
        {
            // The frame starts 5 px above chkE and, with height Bottom - Top + 9, ends 4 px below
            // chkAMFan, at the width of cmbTloop. It encloses both boxes when chkE is placed above
            // chkAMFan.
            Rectangle rect = new Rectangle(cmbTloop.Left, chkE.Top - 5, cmbTloop.Width, chkAMFan.Bottom - chkE.Top + 9);
            using (Pen pen = new Pen(this.chkE.BorderColor))
            {
                e.Graphics.DrawRectangle(pen, rect);
            }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Forms Designer generated code
        /// <summary>
        /// This method is required for Windows Forms designer support.
        /// Do not change the method contents inside the source code editor. The Forms designer might
        /// not be able to load this method if it was changed manually.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIFancoil01Wce));
            this.label2 = new System.Windows.Forms.Label();
            this.cmbChannel = new RalroVio.Controls.SelectBox();
            this.txtSlaveCode = new RalroVio.Controls.ExTextBox();
            this.label5 = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            this.cmbTloop = new RalroVio.Controls.SelectBox();
            this.chkAMFan = new RalroVio.Controls.Checker();
            this.chkE = new RalroVio.Controls.Checker();
            this.label8 = new System.Windows.Forms.Label();
            this.panBottom.SuspendLayout();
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
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
            // 
            // cmbChannel
            // 
            resources.ApplyResources(this.cmbChannel, "cmbChannel");
            this.cmbChannel.BackBorderColor = System.Drawing.Color.Black;
            this.cmbChannel.BackColor = System.Drawing.SystemColors.Window;
            this.cmbChannel.BackEndColor = System.Drawing.Color.White;
            this.cmbChannel.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbChannel.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbChannel.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbChannel.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbChannel.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbChannel.DrawBorder = true;
            this.cmbChannel.ForeColor = System.Drawing.SystemColors.WindowText;
            this.cmbChannel.MaxItems = 8;
            this.cmbChannel.Name = "cmbChannel";
            this.cmbChannel.Radius = 0;
            this.cmbChannel.SelectedIndex = -1;
            this.cmbChannel.SelectedItem = null;
            this.help.SetShowHelp(this.cmbChannel, ((bool)(resources.GetObject("cmbChannel.ShowHelp"))));
            // 
            // txtSlaveCode
            // 
            this.txtSlaveCode.AcceptsTab = true;
            resources.ApplyResources(this.txtSlaveCode, "txtSlaveCode");
            this.txtSlaveCode.BackColor = System.Drawing.SystemColors.Window;
            this.txtSlaveCode.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtSlaveCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtSlaveCode.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtSlaveCode.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtSlaveCode.Name = "txtSlaveCode";
            this.help.SetShowHelp(this.txtSlaveCode, ((bool)(resources.GetObject("txtSlaveCode.ShowHelp"))));
            this.txtSlaveCode.Value = "";
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            this.help.SetShowHelp(this.label5, ((bool)(resources.GetObject("label5.ShowHelp"))));
            // 
            // label7
            // 
            resources.ApplyResources(this.label7, "label7");
            this.label7.Name = "label7";
            this.help.SetShowHelp(this.label7, ((bool)(resources.GetObject("label7.ShowHelp"))));
            // 
            // cmbTloop
            // 
            resources.ApplyResources(this.cmbTloop, "cmbTloop");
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
            this.cmbTloop.MaxItems = 8;
            this.cmbTloop.Name = "cmbTloop";
            this.cmbTloop.Radius = 0;
            this.cmbTloop.SelectedIndex = -1;
            this.cmbTloop.SelectedItem = null;
            this.help.SetShowHelp(this.cmbTloop, ((bool)(resources.GetObject("cmbTloop.ShowHelp"))));
            // 
            // chkAMFan
            // 
            this.chkAMFan.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkAMFan.Caption = "Gestisci ventilazione anche in manuale";
            this.chkAMFan.Checked = false;
            this.chkAMFan.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkAMFan.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkAMFan, "chkAMFan");
            this.chkAMFan.Name = "chkAMFan";
            this.help.SetShowHelp(this.chkAMFan, ((bool)(resources.GetObject("chkAMFan.ShowHelp"))));
            this.chkAMFan.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chkE
            // 
            this.chkE.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkE.Caption = "Utilizza Abilitazione (E)";
            this.chkE.Checked = false;
            this.chkE.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkE.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkE, "chkE");
            this.chkE.Name = "chkE";
            this.help.SetShowHelp(this.chkE, ((bool)(resources.GetObject("chkE.ShowHelp"))));
            this.chkE.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label8
            // 
            resources.ApplyResources(this.label8, "label8");
            this.label8.Name = "label8";
            this.help.SetShowHelp(this.label8, ((bool)(resources.GetObject("label8.ShowHelp"))));
            // 
            // panBottom
            // 
            resources.ApplyResources(this.panBottom, "panBottom");
            this.help.SetShowHelp(this.panBottom, ((bool)(resources.GetObject("panBottom.ShowHelp"))));
            // 
            // btnOK
            // 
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
            // UIFancoil01Wce
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.chkAMFan);
            this.Controls.Add(this.chkE);
            this.Controls.Add(this.label8);
            this.Controls.Add(this.label7);
            this.Controls.Add(this.cmbTloop);
            this.Controls.Add(this.txtSlaveCode);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.cmbChannel);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
            this.Name = "UIFancoil01Wce";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.panBottom, 0);
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.cmbChannel, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.label5, 0);
            this.Controls.SetChildIndex(this.txtSlaveCode, 0);
            this.Controls.SetChildIndex(this.cmbTloop, 0);
            this.Controls.SetChildIndex(this.label7, 0);
            this.Controls.SetChildIndex(this.label8, 0);
            this.Controls.SetChildIndex(this.chkE, 0);
            this.Controls.SetChildIndex(this.chkAMFan, 0);
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        private void btnOK_Click(object sender, System.EventArgs e)
        {
            m_block.SlaveCode = Convert.ToUInt16(txtSlaveCode.Value);
            // SelectedItem holds a boxed int, so it is unboxed as int before narrowing. The
            // largest key, 29999, fits in ushort.
            m_block.LoopCycles = (ushort)(int)cmbTloop.SelectedItem;
            m_block.GetPin("E").Hide = !this.chkE.Checked;
            // Yvman and Yvam are shown or hidden together by the one checkbox.
            m_block.GetPin("Yvman").Hide = !this.chkAMFan.Checked;
            m_block.GetPin("Yvam").Hide = !this.chkAMFan.Checked;
            m_block.Channel = Convert.ToByte(this.cmbChannel.SelectedItem);
        }
        private void btnConfigure_Click(object sender, System.EventArgs e)
        {
        }
    }
}
