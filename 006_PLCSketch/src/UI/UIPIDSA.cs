/*
 * Edits a PID block's settings: the constructor fills three select boxes and sets the checkboxes
 * from the block's current values and from its E and Xp pins, and btnOK_Click writes every choice
 * back onto the block. The loop-time list is built from the block's PLC cycle, so each entry pairs
 * a stored cycle count with a label showing the time it gives. chk5 can be changed only while chk2
 * is unchecked, which is set at construction and again after each chk2 click. btnSetpoints_Click
 * briefly applies the chosen loop time to the block for the setpoint dialog and restores the old
 * value unless that dialog returns OK.
 */
using System;
using CalvoRix;
using RalroVio.Controls;

namespace PLCSketch.UI
{
    public class UIPIDSA : UICodeBlockBase
    {
        /// <summary>
        /// Block being edited; only the two-argument constructor sets it, and all the handlers
        /// below read or write it.
        /// </summary>
        private PIDBlockSA m_block;
        private System.Windows.Forms.Label label2;
        private Checker chk1;
        private Checker chk2;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label5;
        private SelectBox cmbXp;
        private SelectBox cmbEY;
        private System.Windows.Forms.Label label6;
        private SelectBox cmbTloop;
        private Checker chk5;
        private System.ComponentModel.IContainer components;
        
        /// <summary>
        /// Builds the controls only; no block is bound and the select boxes stay empty.
        /// </summary>
        public UIPIDSA()
        {
            InitializeComponent();
        }
        
        public UIPIDSA(PIDBlockSA block, FBDProgram program)
            : base(block, program)
        {
            m_block = block;

            InitializeComponent();
            
            // Keys are bool because btnOK_Click casts SelectedItem back to bool.
            cmbEY.AddItem(false, App.Resources.GetString("STRING_BLOCK_PID_EIY0"));
            cmbEY.AddItem(true, App.Resources.GetString("STRING_BLOCK_PID_EIYMIN"));
            cmbXp.AddItem(false, App.Resources.GetString("STRING_BLOCK_PID_XPSIDE"));
            cmbXp.AddItem(true, App.Resources.GetString("STRING_BLOCK_PID_XPCENTRAL"));
            
            // PLC cycle truncated to an int and raised to at least 2, e.g. 1.5 becomes 1 and then
            // 2; the labels treat it as milliseconds.
            double ts = Math.Max((int)m_block.PLCCycle(), 2);
            
            // Each key is the cycle multiplier minus one, so key 9 means every 10 PLC cycles. The
            // three branches use the same keys and differ only in where the labels switch from ms
            // to seconds; for example, ts = 20 takes the middle branch and key 19 shows 20*20/1000
            // = "0.40 s".
            if (ts < 10)
            {
                cmbTloop.AddItem(0, string.Format("{0:##0} ms", ts * 1));
                cmbTloop.AddItem(1, string.Format("{0:##0} ms", ts * 2));
                cmbTloop.AddItem(3, string.Format("{0:##0} ms", ts * 4));
                cmbTloop.AddItem(4, string.Format("{0:##0} ms", ts * 5));
                cmbTloop.AddItem(9, string.Format("{0:##0} ms", ts * 10));
                cmbTloop.AddItem(14, string.Format("{0:##0} ms", ts * 15));
                cmbTloop.AddItem(19, string.Format("{0:##0} ms", ts * 20));
                cmbTloop.AddItem(24, string.Format("{0:##0} ms", ts * 25));
                cmbTloop.AddItem(29, string.Format("{0:##0} ms", ts * 30));
                cmbTloop.AddItem(39, string.Format("{0:##0} ms", ts * 40));
                cmbTloop.AddItem(49, string.Format("{0:##0} ms", ts * 50));
                cmbTloop.AddItem(99, string.Format("{0:##0.00} s", ts * 100 / 1000.0));
                cmbTloop.AddItem(199, string.Format("{0:##0.00} s", ts * 200 / 1000.0));
            }
            else if (ts < 100)
            {
                cmbTloop.AddItem(0, string.Format("{0:##0} ms", ts * 1));
                cmbTloop.AddItem(1, string.Format("{0:##0} ms", ts * 2));
                cmbTloop.AddItem(3, string.Format("{0:##0} ms", ts * 4));
                cmbTloop.AddItem(4, string.Format("{0:##0} ms", ts * 5));
                cmbTloop.AddItem(9, string.Format("{0:##0} ms", ts * 10));
                cmbTloop.AddItem(14, string.Format("{0:##0} ms", ts * 15));
                cmbTloop.AddItem(19, string.Format("{0:##0.00} s", ts * 20 / 1000.0));
                cmbTloop.AddItem(24, string.Format("{0:##0.00} s", ts * 25 / 1000.0));
                cmbTloop.AddItem(29, string.Format("{0:##0.00} s", ts * 30 / 1000.0));
                cmbTloop.AddItem(39, string.Format("{0:##0.00} s", ts * 40 / 1000.0));
                cmbTloop.AddItem(49, string.Format("{0:##0.00} s", ts * 50 / 1000.0));
                cmbTloop.AddItem(99, string.Format("{0:##0.00} s", ts * 100 / 1000.0));
                cmbTloop.AddItem(199, string.Format("{0:##0.00} s", ts * 200 / 1000.0));
            }
            else if (ts >= 100)
            {
                cmbTloop.AddItem(0, string.Format("{0:##0.00} s", ts * 1 / 1000.0));
                cmbTloop.AddItem(1, string.Format("{0:##0.00} s", ts * 2/ 1000.0));
                cmbTloop.AddItem(3, string.Format("{0:##0.00} s", ts * 4 / 1000.0));
                cmbTloop.AddItem(4, string.Format("{0:##0.00} s", ts * 5 / 1000.0));
                cmbTloop.AddItem(9, string.Format("{0:##0.00} s", ts * 10 / 1000.0));
                cmbTloop.AddItem(14, string.Format("{0:##0.00} s", ts * 15 / 1000.0));
                cmbTloop.AddItem(19, string.Format("{0:##0.00} s", ts * 20 / 1000.0));
                cmbTloop.AddItem(24, string.Format("{0:##0.00} s", ts * 25 / 1000.0));
                cmbTloop.AddItem(29, string.Format("{0:##0.00} s", ts * 30 / 1000.0));
                cmbTloop.AddItem(39, string.Format("{0:##0.00} s", ts * 40 / 1000.0));
                cmbTloop.AddItem(49, string.Format("{0:##0.00} s", ts * 50 / 1000.0));
                cmbTloop.AddItem(99, string.Format("{0:##0.00} s", ts * 100 / 1000.0));
                cmbTloop.AddItem(199, string.Format("{0:##0.00} s", ts * 200 / 1000.0));
            }

            // Cycles is cast to int so it compares with the int keys added above.
            cmbTloop.SelectedItem = (int)m_block.Cycles;
            cmbEY.SelectedItem = m_block.EY;
            cmbXp.SelectedItem = m_block.CentralXp;

            // Draws the frame around the checkbox group.
            Paint += UIPID_Paint;

            // Checked means the pin is shown; the box is disabled while the pin is connected, so a
            // wired input cannot be hidden.
            var pin = m_block.GetPin("E");
            chk1.Checked = !pin.Hide;
            chk1.Enabled = !pin.Connected;
            pin = m_block.GetPin("Xp");
            chk2.Checked = !pin.Hide;
            chk2.Enabled = !pin.Connected;

            // The checkbox is the inverse of XpChangeNotResetI and is editable only while the
            // external setpoint box is unchecked.
            chk5.Checked = !m_block.XpChangeNotResetI;
            chk5.Enabled = !chk2.Checked;
            
            pin = m_block.GetPin("Y");
            // Keeps chk5's enabled state in step with chk2 after each click.
            chk2.PostClick += new RalroVio.Controls.Checker.PostClickDelegate(chk2_PostClick);
        }

        /// <summary>
        /// Disposes the designer container if there is one, then the base control.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout; the SetChildIndex calls bring each listed control to the front in turn.
        /// </summary>
        private void InitializeComponent()
        {
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(UIPIDSA));
            this.label2 = new System.Windows.Forms.Label();
            this.chk1 = new RalroVio.Controls.Checker();
            this.chk2 = new RalroVio.Controls.Checker();
            this.label3 = new System.Windows.Forms.Label();
            this.cmbXp = new RalroVio.Controls.SelectBox();
            this.label5 = new System.Windows.Forms.Label();
            this.cmbEY = new RalroVio.Controls.SelectBox();
            this.label6 = new System.Windows.Forms.Label();
            this.cmbTloop = new RalroVio.Controls.SelectBox();
            this.chk5 = new RalroVio.Controls.Checker();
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
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            this.help.SetShowHelp(this.label5, ((bool)(resources.GetObject("label5.ShowHelp"))));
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
            this.help.SetShowHelp(this.cmbEY, ((bool)(resources.GetObject("cmbEY.ShowHelp"))));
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
            // chk5
            // 
            this.chk5.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk5.Caption = "Azzera I al cambio di Xp Interno";
            this.chk5.Checked = false;
            this.chk5.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk5.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk5, "chk5");
            this.chk5.Name = "chk5";
            this.help.SetShowHelp(this.chk5, ((bool)(resources.GetObject("chk5.ShowHelp"))));
            this.chk5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // UIPIDSA
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.chk5);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.cmbTloop);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.cmbEY);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.cmbXp);
            this.Controls.Add(this.chk2);
            this.Controls.Add(this.chk1);
            this.Controls.Add(this.label2);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.Name = "UIPIDSA";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.chk1, 0);
            this.Controls.SetChildIndex(this.chk2, 0);
            this.Controls.SetChildIndex(this.cmbXp, 0);
            this.Controls.SetChildIndex(this.label3, 0);
            this.Controls.SetChildIndex(this.cmbEY, 0);
            this.Controls.SetChildIndex(this.label5, 0);
            this.Controls.SetChildIndex(this.cmbTloop, 0);
            this.Controls.SetChildIndex(this.label6, 0);
            this.Controls.SetChildIndex(this.chk5, 0);
            this.ResumeLayout(false);

        }

        /// <summary>
        /// The frame spans cmbEY's width, from 2 px above chk1 down to chk5.Bottom + 3, because the
        /// height is chk5.Bottom - chk1.Top + 5.
        /// </summary>
        void UIPID_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
        {
            var rect = new System.Drawing.Rectangle(cmbEY.Left, chk1.Top - 2, cmbEY.Width, chk5.Bottom - chk1.Top + 5);
            using (var pen = new System.Drawing.Pen(cmbEY.BorderColor))
            {
                e.Graphics.DrawRectangle(pen, rect);
            }
        }

        /// <summary>
        /// The casts need each select box to hold a selection; the largest key, 199, fits in a
        /// byte.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            m_block.EY = (bool)cmbEY.SelectedItem;
            m_block.CentralXp = (bool)cmbXp.SelectedItem;
            m_block.Cycles = (byte)(int)cmbTloop.SelectedItem;
            m_block.XpChangeNotResetI = !chk5.Checked;
            m_block.GetPin("E").Hide = !chk1.Checked;
            m_block.GetPin("Xp").Hide = !chk2.Checked;
        }

        /// <summary>
        /// The setpoint dialog is built from the block, so the loop time chosen here is applied
        /// first, even though it is not yet confirmed.
        /// </summary>
        private void btnSetpoints_Click(object sender, EventArgs e)
        {
            var cycles = m_block.Cycles;
            m_block.Cycles = (byte)(int)cmbTloop.SelectedItem;
            var frm = new UISPPIDSA(m_block);

            if (frm.ShowDialog(this) != System.Windows.Forms.DialogResult.OK)
            {
                // Puts back the loop time saved before the dialog opened.
                m_block.Cycles = cycles;
            }
        }

        /// <summary>
        /// chk5 becomes editable again once the external setpoint is switched off.
        /// </summary>
        private void chk2_PostClick(object sender, EventArgs e)
        {
            chk5.Enabled = !chk2.Checked;
        }
    }
}
