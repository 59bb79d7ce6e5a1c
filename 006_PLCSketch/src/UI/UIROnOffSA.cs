/*
 * A dialog that edits one on/off block. The constructor fills three select boxes with keyed items:
 * the Xp mode as a bool, the steps from 1 to 4, and the loop time as cycle counts. It then
 * preselects the block's current values and sets the two checkboxes from the pin state. OK writes
 * every choice back to the block. Setpoints applies only the chosen loop time before opening the
 * setpoint dialog, and puts the old value back if that dialog is not confirmed. The Paint handler
 * draws a frame around the checkbox area.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using RalroVio.Controls;


namespace PLCSketch.UI
{
    /// <summary>
    /// Summary description for UIROnOffSA.
    /// </summary>
    public class UIROnOffSA : UICodeBlockBase
    {
        /// <summary>
        /// The block being edited. It is read in the constructor and written by btnOK_Click and
        /// btnSetpoints_Click.
        /// </summary>
        private ROnOffBlockSA m_block;
        private System.Windows.Forms.Label label2;
        private RalroVio.Controls.Checker chk1;
        private RalroVio.Controls.Checker chk2;
        private System.Windows.Forms.Label label3;
        private RalroVio.Controls.SelectBox cmbXp;
        private System.Windows.Forms.Label label6;
        private RalroVio.Controls.SelectBox cmbTloop;
        private System.Windows.Forms.Label label4;
        private RalroVio.Controls.SelectBox cmbSteps;
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Builds the controls only; no block is bound, so m_block stays null.
        /// </summary>
        public UIROnOffSA()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
        }

        public UIROnOffSA(ROnOffBlockSA block, FBDProgram program)
            : base(block, program)
        {
            // Stored before InitializeComponent so the handlers it wires can reach the block
            // later.
            m_block = block;

            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            // Select Box
            this.cmbXp.AddItem(false, App.Resources.GetString("STRING_BLOCK_RONOFF_XPSIDE"));
            this.cmbXp.AddItem(true, App.Resources.GetString("STRING_BLOCK_RONOFF_XPCENTRAL"));
            this.cmbSteps.AddItem(1, App.Resources.GetString("STRING_BLOCK_RONOFF_G1"));
            this.cmbSteps.AddItem(2, App.Resources.GetString("STRING_BLOCK_RONOFF_G2"));
            this.cmbSteps.AddItem(3, App.Resources.GetString("STRING_BLOCK_RONOFF_G3"));
            this.cmbSteps.AddItem(4, App.Resources.GetString("STRING_BLOCK_RONOFF_G4"));
            // The steps keys are plain ints 1 to 4, so block.Steps must be one of them to show a
            // selection.
            this.cmbSteps.SelectedItem = block.Steps;

            // Cycle time
            double fcyc = Math.Max((int)m_block.PLCCycle(), 2);
            // fcyc is PLCCycle truncated to int and raised to at least 2, so a cycle of 0 or 1
            // lists as 2. Each key is one less than the multiplier in its label: key 9 shows
            // fcyc*10. The branch only picks the unit. At fcyc 5, key 49 shows "250 ms" and key 99
            // shows "0.50 s".
            if (fcyc < 10)
            {
                this.cmbTloop.AddItem(0, string.Format("{0:##0} ms", fcyc * 1));
                this.cmbTloop.AddItem(1, string.Format("{0:##0} ms", fcyc * 2));
                this.cmbTloop.AddItem(3, string.Format("{0:##0} ms", fcyc * 4));
                this.cmbTloop.AddItem(4, string.Format("{0:##0} ms", fcyc * 5));
                this.cmbTloop.AddItem(9, string.Format("{0:##0} ms", fcyc * 10));
                this.cmbTloop.AddItem(14, string.Format("{0:##0} ms", fcyc * 15));
                this.cmbTloop.AddItem(19, string.Format("{0:##0} ms", fcyc * 20));
                this.cmbTloop.AddItem(24, string.Format("{0:##0} ms", fcyc * 25));
                this.cmbTloop.AddItem(29, string.Format("{0:##0} ms", fcyc * 30));
                this.cmbTloop.AddItem(39, string.Format("{0:##0} ms", fcyc * 40));
                this.cmbTloop.AddItem(49, string.Format("{0:##0} ms", fcyc * 50));
                this.cmbTloop.AddItem(99, string.Format("{0:##0.00} s", fcyc * 100 / 1000));
                this.cmbTloop.AddItem(199, string.Format("{0:##0.00} s", fcyc * 200 / 1000));
            }
            else if (fcyc < 100)
            {
                // From key 19 on, values of 10 ms and up exceed a readable ms range and switch to
                // seconds. At fcyc 20, key 19 gives 20*20/1000 = "0.40 s".
                this.cmbTloop.AddItem(0, string.Format("{0:##0} ms", fcyc * 1));
                this.cmbTloop.AddItem(1, string.Format("{0:##0} ms", fcyc * 2));
                this.cmbTloop.AddItem(3, string.Format("{0:##0} ms", fcyc * 4));
                this.cmbTloop.AddItem(4, string.Format("{0:##0} ms", fcyc * 5));
                this.cmbTloop.AddItem(9, string.Format("{0:##0} ms", fcyc * 10));
                this.cmbTloop.AddItem(14, string.Format("{0:##0} ms", fcyc * 15));
                this.cmbTloop.AddItem(19, string.Format("{0:##0.00} s", fcyc * 20 / 1000));
                this.cmbTloop.AddItem(24, string.Format("{0:##0.00} s", fcyc * 25 / 1000));
                this.cmbTloop.AddItem(29, string.Format("{0:##0.00} s", fcyc * 30 / 1000));
                this.cmbTloop.AddItem(39, string.Format("{0:##0.00} s", fcyc * 40 / 1000));
                this.cmbTloop.AddItem(49, string.Format("{0:##0.00} s", fcyc * 50 / 1000));
                this.cmbTloop.AddItem(99, string.Format("{0:##0.00} s", fcyc * 100 / 1000));
                this.cmbTloop.AddItem(199, string.Format("{0:##0.00} s", fcyc * 200 / 1000));
            }
            else if (fcyc >= 100)
            {
                // At 100 ms and above, every entry is in seconds. At fcyc 100, key 0 shows "0.10
                // s".
                this.cmbTloop.AddItem(0, string.Format("{0:##0.00} s", fcyc * 1 / 1000));
                this.cmbTloop.AddItem(1, string.Format("{0:##0.00} s", fcyc * 2 / 1000));
                this.cmbTloop.AddItem(3, string.Format("{0:##0.00} s", fcyc * 4 / 1000));
                this.cmbTloop.AddItem(4, string.Format("{0:##0.00} s", fcyc * 5 / 1000));
                this.cmbTloop.AddItem(9, string.Format("{0:##0.00} s", fcyc * 10 / 1000));
                this.cmbTloop.AddItem(14, string.Format("{0:##0.00} s", fcyc * 15 / 1000));
                this.cmbTloop.AddItem(19, string.Format("{0:##0.00} s", fcyc * 20 / 1000));
                this.cmbTloop.AddItem(24, string.Format("{0:##0.00} s", fcyc * 25 / 1000));
                this.cmbTloop.AddItem(29, string.Format("{0:##0.00} s", fcyc * 30 / 1000));
                this.cmbTloop.AddItem(39, string.Format("{0:##0.00} s", fcyc * 40 / 1000));
                this.cmbTloop.AddItem(49, string.Format("{0:##0.00} s", fcyc * 50 / 1000));
                this.cmbTloop.AddItem(99, string.Format("{0:##0.00} s", fcyc * 100 / 1000));
                this.cmbTloop.AddItem(199, string.Format("{0:##0.00} s", fcyc * 200 / 1000));
            }
            // Cycles is a byte, but the keys were added as ints, so it is cast to int to compare
            // equal to a boxed key.
            this.cmbTloop.SelectedItem = (int)block.Cycles;

            this.cmbXp.SelectedItem = block.CentralXp;

            this.Paint += new PaintEventHandler(UIROnOff_Paint);

            Pin p = block.GetPin("E");
            // A checked box means the pin is shown. A connected pin disables its box, so a wired
            // pin cannot be hidden from here.
            chk1.Checked = !p.Hide;
            chk1.Enabled = !p.Connected;

            p = block.GetPin("Xp");
            chk2.Checked = !p.Hide;
            chk2.Enabled = !p.Connected;

            Pin p1 = block.GetPin("Y1");
            Pin p2 = block.GetPin("Y2");
            Pin p3 = block.GetPin("Y3");
            Pin p4 = block.GetPin("Y4");

            // The step count is locked while any of Y1 to Y4 is wired.
            cmbSteps.Enabled = !p1.Connected && !p2.Connected && !p3.Connected && !p4.Connected;
        }
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Only managed components are released when disposing; the base class handles the
            // rest.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIROnOffSA));
            this.label2 = new System.Windows.Forms.Label();
            this.chk1 = new RalroVio.Controls.Checker();
            this.chk2 = new RalroVio.Controls.Checker();
            this.label3 = new System.Windows.Forms.Label();
            this.cmbXp = new RalroVio.Controls.SelectBox();
            this.label6 = new System.Windows.Forms.Label();
            this.cmbTloop = new RalroVio.Controls.SelectBox();
            this.label4 = new System.Windows.Forms.Label();
            this.cmbSteps = new RalroVio.Controls.SelectBox();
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
            resources.ApplyResources(this.btnSetpoints, "btnSetpoints");
            this.btnSetpoints.Click += new System.EventHandler(this.btnSetpoints_Click);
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
            this.chk1.Caption = "Utilizza Abilitazione (E)";
            this.chk1.Checked = false;
            this.chk1.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk1.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk1, "chk1");
            this.chk1.Name = "chk1";
            this.help.SetShowHelp(this.chk1, ((bool)(resources.GetObject("chk1.ShowHelp"))));
            this.chk1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chk2
            // 
            this.chk2.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk2.Caption = "Setpoint esterno (Xp)";
            this.chk2.Checked = false;
            this.chk2.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk2.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk2, "chk2");
            this.chk2.Name = "chk2";
            this.help.SetShowHelp(this.chk2, ((bool)(resources.GetObject("chk2.ShowHelp"))));
            this.chk2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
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
            this.help.SetShowHelp(this.cmbXp, ((bool)(resources.GetObject("cmbXp.ShowHelp"))));
            // 
            // label6
            // 
            resources.ApplyResources(this.label6, "label6");
            this.label6.Name = "label6";
            this.help.SetShowHelp(this.label6, ((bool)(resources.GetObject("label6.ShowHelp"))));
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
            this.help.SetShowHelp(this.cmbTloop, ((bool)(resources.GetObject("cmbTloop.ShowHelp"))));
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
            // 
            // cmbSteps
            // 
            this.cmbSteps.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSteps.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSteps.BackEndColor = System.Drawing.Color.White;
            this.cmbSteps.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbSteps.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSteps.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSteps.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbSteps.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbSteps.DrawBorder = true;
            this.cmbSteps.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbSteps, "cmbSteps");
            this.cmbSteps.MaxItems = 8;
            this.cmbSteps.Name = "cmbSteps";
            this.cmbSteps.Radius = 0;
            this.cmbSteps.SelectedIndex = -1;
            this.cmbSteps.SelectedItem = null;
            this.help.SetShowHelp(this.cmbSteps, ((bool)(resources.GetObject("cmbSteps.ShowHelp"))));
            // 
            // UIROnOffSA
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.label4);
            this.Controls.Add(this.cmbSteps);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.cmbTloop);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.cmbXp);
            this.Controls.Add(this.chk2);
            this.Controls.Add(this.chk1);
            this.Controls.Add(this.label2);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.Name = "UIROnOff";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.chk1, 0);
            this.Controls.SetChildIndex(this.chk2, 0);
            this.Controls.SetChildIndex(this.cmbXp, 0);
            this.Controls.SetChildIndex(this.label3, 0);
            this.Controls.SetChildIndex(this.cmbTloop, 0);
            this.Controls.SetChildIndex(this.label6, 0);
            this.Controls.SetChildIndex(this.cmbSteps, 0);
            this.Controls.SetChildIndex(this.label4, 0);
            this.ResumeLayout(false);

        }
        #endregion

        void UIROnOff_Paint(object sender, PaintEventArgs e)
        {
            // The frame spans the width of cmbSteps, from 2 px above chk1 to 3 px below chk2.
            Rectangle rect = new Rectangle(cmbSteps.Left, chk1.Top - 2, cmbSteps.Width, chk2.Bottom-chk1.Top+5);

            using (Pen p = new Pen(cmbSteps.BorderColor))
                e.Graphics.DrawRectangle(p, rect);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Unboxing assumes each box holds an item of the type it was filled with: a bool, then
            // an int.
            m_block.CentralXp = (bool)cmbXp.SelectedItem;
            // The item is unboxed as int and then narrowed to byte; the largest key, 199, fits.
            m_block.Cycles = (byte)((int)cmbTloop.SelectedItem);
            m_block.Steps = (int)cmbSteps.SelectedItem;

            // Hide is the inverse of the checkbox, matching how the constructor read it.
            m_block.GetPin("E").Hide = !chk1.Checked;
            m_block.GetPin("Xp").Hide = !chk2.Checked;
        }

        private void btnSetpoints_Click(object sender, EventArgs e)
        {
             // The setpoint dialog works on the block itself, so the selected loop time is applied
             // first and the old value is kept for restoring.
             byte oldcycles = m_block.Cycles;
            m_block.Cycles = (byte)((int)cmbTloop.SelectedItem);

             UISPROnOffSA dlg = new UISPROnOffSA(m_block);
            // Any result other than OK reverts Cycles.
            if (dlg.ShowDialog(this) != DialogResult.OK)
                m_block.Cycles = oldcycles;
        }

    }
}
