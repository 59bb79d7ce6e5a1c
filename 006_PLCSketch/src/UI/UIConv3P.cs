/*
 * Edits the settings of a Conv3PBlock in a dialog built on UICodeBlockBase. The block constructor
 * fills four select boxes with values whose captions are times or percentages derived from the
 * block's PLC cycle and cycle count. It then loads the check boxes from the block and enables or
 * disables them according to which block pins are connected. Clicking chk2 re-runs part of that
 * enabling logic through chk2_PostClick. btnOK_Click checks that Coarse plus or minus the
 * tolerance stays within 0..65535, writes the settings back to the block and only then sets
 * DialogResult to OK; on bad values the dialog stays open.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace PLCSketch.UI
{
    public class UIConv3P : UICodeBlockBase
    {
        /// <summary>
        /// Block being edited; every read and write in the block constructor and btnOK_Click goes
        /// through it.
        /// </summary>
        private Conv3PBlock m_block;
        private Label label2;
        private RalroVio.Controls.Checker chk1;
        private RalroVio.Controls.Checker chk2;
        private RalroVio.Controls.Checker chk3;
        private Label label5;
        private Label label6;
        private RalroVio.Controls.SelectBox cmbFilterT;
        private Label label7;
        private RalroVio.Controls.SelectBox cmbFilterX;
        private RalroVio.Controls.SelectBox cmbCoarse;
        private RalroVio.Controls.Checker chk4;
        private RalroVio.Controls.SelectBox cmbToll;
        private RalroVio.Controls.SelectBox cmbMinAlign;
        private RalroVio.Controls.SelectBox cmbMaxAlign;
        private Label label3;
        private RalroVio.Controls.Checker chkY0;
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Builds the controls only: m_block stays null and no select box is filled.
        /// </summary>
        public UIConv3P()
        {
            InitializeComponent();
        }

        public UIConv3P (Conv3PBlock block, FBDProgram program)
            : base(block, program)
        {
            m_block = block;

            InitializeComponent();

            // Time per step in ms, used only for captions: the PLC cycle (at least 2) times
            // Cycles+1. With a cycle of 10 and Cycles 0, tempo is 10, so item 50 reads 0.5 sec.
            double tempo = Math.Max((Int32)m_block.PLCCycle(), 2) * (m_block.Cycles + 1);

            // Values run from 50 to 64950 in steps of 50, each captioned with its time.
            for (Int32 i = 50; i < 65000; i += 50)
            {
                cmbCoarse.AddItem((UInt16)i, String.Format("{0:0.0} sec", tempo * i / 1000.0));
            }

            cmbCoarse.SelectedItem = m_block.Coarse;

            // Tolerance values run from 0 to 950 in steps of 50.
            for (Int32 i = 0; i < 1000; i += 50)
            {
                cmbMinAlign.AddItem((UInt16)i, String.Format("{0:0.0} sec", tempo * i / 1000.0));
            }

            cmbMinAlign.SelectedItem = m_block.FCTollValue;

            // Value 0 means no filter; the others run from 5 to 245 in steps of 5 and fit in a
            // Byte to match FilterT.
            cmbMaxAlign.AddItem(0, App.Resources.GetString("STRING_BLOCK_CONV3P_NOFILTER"));
            for (Int32 i = 5; i < 250; i += 5)
            {
                cmbMaxAlign.AddItem((Byte)i, String.Format("{0:0.0} sec", tempo * i / 1000.0));
            }

            cmbMaxAlign.SelectedItem = m_block.FilterT;

            cmbFilterX.AddItem(0, App.Resources.GetString("STRING_BLOCK_CONV3P_NOFILTER"));
            // Stores the percentage as a share of 65535, truncated: 1.0 % gives 655 and 0.5 %
            // gives 327.
            for (Double i = 0.5; i < 10; i += 0.5)
            {
                cmbFilterX.AddItem((UInt16)(UInt16.MaxValue * i / 100.0), String.Format("{0:0.0} %", i));
            }

            cmbFilterX.SelectedItem = m_block.FilterX;

            this.Paint += new PaintEventHandler(UIConv3P_Paint);

            chk1.Checked = m_block.ShowEnable;
            chk2.Checked = m_block.ShowFCUp;
            chk3.Checked = m_block.ShowAuto;
            chk4.Checked = m_block.DisableOutput;
            // chk4 and chkY0 both show DisableOutput; only the enabled one is written back in
            // btnOK_Click.
            chkY0.Checked = m_block.DisableOutput;

            m_block.GetPin("X");
            RalroVio.Controls.Pin inputE = m_block.GetPin("E");
            RalroVio.Controls.Pin inputFUp = m_block.GetPin("FUP");
            RalroVio.Controls.Pin inputFDw = m_block.GetPin("FDW");
            RalroVio.Controls.Pin inputLe = m_block.GetPin("LE");
            RalroVio.Controls.Pin inputAuto = m_block.GetPin("AUTO");
            RalroVio.Controls.Pin inputAl = m_block.GetPin("AL");

            chk1.Enabled = !inputE.Connected;
            // End-stop options can be edited only while none of the FUP, FDW or AL pins is wired.
            chk2.Enabled = !inputFUp.Connected && !inputFDw.Connected && !inputAl.Connected;

            chk3.Enabled = chk2.Checked && (!inputLe.Connected && !inputAuto.Connected);
            chk4.Enabled = chk2.Checked;
            cmbMinAlign.Enabled = chk2.Checked;

            // Auto mode is cleared when end stops are off, so it cannot be saved as on.
            if (!chk2.Checked)
            {
                chk3.Checked = false;
            }

            // Exactly one of chk4 and chkY0 is enabled at a time.
            chkY0.Enabled = !chk4.Enabled;

            btnSetpoints.Visible = false;
            chk2.PostClick += new RalroVio.Controls.Checker.PostClickDelegate(chk2_PostClick);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Besides the layout, sets btnOK.DialogResult to None, so the dialog closes only when
        /// btnOK_Click sets OK.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PLCSketch.UI.UIConv3P));
            this.label2 = new System.Windows.Forms.Label();
            this.chk1 = new RalroVio.Controls.Checker();
            this.chk2 = new RalroVio.Controls.Checker();
            this.chk3 = new RalroVio.Controls.Checker();
            this.label5 = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.cmbCoarse = new RalroVio.Controls.SelectBox();
            this.cmbMaxAlign = new RalroVio.Controls.SelectBox();
            this.label7 = new System.Windows.Forms.Label();
            this.cmbFilterX = new RalroVio.Controls.SelectBox();
            this.chk4 = new RalroVio.Controls.Checker();
            this.cmbMinAlign = new RalroVio.Controls.SelectBox();
            this.label3 = new System.Windows.Forms.Label();
            this.chkY0 = new RalroVio.Controls.Checker();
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
            this.btnOK.DialogResult = DialogResult.None;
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
            resources.ApplyResources(this.btnSetpoints, "btnSetpoints");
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
            this.chk1.Caption = "Utilizza Abilitazione";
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
            this.chk2.Caption = "Utilizza fine corsa";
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
            this.chk3.Caption = "Utilizza Autoapprendimento";
            this.chk3.Checked = false;
            this.chk3.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk3.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk3, "chk3");
            this.chk3.Name = "chk3";
            this.help.SetShowHelp(this.chk3, ((bool)(resources.GetObject("chk3.ShowHelp"))));
            this.chk3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            this.help.SetShowHelp(this.label5, ((bool)(resources.GetObject("label5.ShowHelp"))));
            // 
            // label6
            // 
            resources.ApplyResources(this.label6, "label6");
            this.label6.Name = "label6";
            this.help.SetShowHelp(this.label6, ((bool)(resources.GetObject("label6.ShowHelp"))));
            // 
            // cmbCoarse
            // 
            this.cmbCoarse.BackBorderColor = System.Drawing.Color.Black;
            this.cmbCoarse.BackColor = System.Drawing.SystemColors.Window;
            this.cmbCoarse.BackEndColor = System.Drawing.Color.White;
            this.cmbCoarse.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbCoarse.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbCoarse.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbCoarse.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbCoarse.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbCoarse.DrawBorder = true;
            this.cmbCoarse.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbCoarse, "cmbCoarse");
            this.cmbCoarse.MaxItems = 8;
            this.cmbCoarse.Name = "cmbCoarse";
            this.cmbCoarse.Radius = 0;
            this.cmbCoarse.SelectedIndex = -1;
            this.cmbCoarse.SelectedItem = null;
            this.help.SetShowHelp(this.cmbCoarse, ((bool)(resources.GetObject("cmbCoarse.ShowHelp"))));
            // 
            // cmbMaxAlign
            // 
            this.cmbMaxAlign.BackBorderColor = System.Drawing.Color.Black;
            this.cmbMaxAlign.BackColor = System.Drawing.SystemColors.Window;
            this.cmbMaxAlign.BackEndColor = System.Drawing.Color.White;
            this.cmbMaxAlign.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbMaxAlign.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbMaxAlign.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbMaxAlign.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbMaxAlign.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbMaxAlign.DrawBorder = true;
            this.cmbMaxAlign.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbMaxAlign, "cmbMaxAlign");
            this.cmbMaxAlign.MaxItems = 8;
            this.cmbMaxAlign.Name = "cmbMaxAlign";
            this.cmbMaxAlign.Radius = 0;
            this.cmbMaxAlign.SelectedIndex = -1;
            this.cmbMaxAlign.SelectedItem = null;
            this.help.SetShowHelp(this.cmbMaxAlign, ((bool)(resources.GetObject("cmbMaxAlign.ShowHelp"))));
            // 
            // label7
            // 
            resources.ApplyResources(this.label7, "label7");
            this.label7.Name = "label7";
            this.help.SetShowHelp(this.label7, ((bool)(resources.GetObject("label7.ShowHelp"))));
            // 
            // cmbFilterX
            // 
            this.cmbFilterX.BackBorderColor = System.Drawing.Color.Black;
            this.cmbFilterX.BackColor = System.Drawing.SystemColors.Window;
            this.cmbFilterX.BackEndColor = System.Drawing.Color.White;
            this.cmbFilterX.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbFilterX.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbFilterX.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbFilterX.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbFilterX.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbFilterX.DrawBorder = true;
            this.cmbFilterX.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbFilterX, "cmbFilterX");
            this.cmbFilterX.MaxItems = 8;
            this.cmbFilterX.Name = "cmbFilterX";
            this.cmbFilterX.Radius = 0;
            this.cmbFilterX.SelectedIndex = -1;
            this.cmbFilterX.SelectedItem = null;
            this.help.SetShowHelp(this.cmbFilterX, ((bool)(resources.GetObject("cmbFilterX.ShowHelp"))));
            // 
            // chk4
            // 
            this.chk4.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk4.Caption = "Disattiva Output in caso di Fine Corsa";
            this.chk4.Checked = false;
            this.chk4.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk4.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk4, "chk4");
            this.chk4.Name = "chk4";
            this.help.SetShowHelp(this.chk4, ((bool)(resources.GetObject("chk4.ShowHelp"))));
            this.chk4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // cmbMinAlign
            // 
            this.cmbMinAlign.BackBorderColor = System.Drawing.Color.Black;
            this.cmbMinAlign.BackColor = System.Drawing.SystemColors.Window;
            this.cmbMinAlign.BackEndColor = System.Drawing.Color.White;
            this.cmbMinAlign.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbMinAlign.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbMinAlign.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbMinAlign.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbMinAlign.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbMinAlign.DrawBorder = true;
            this.cmbMinAlign.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbMinAlign, "cmbMinAlign");
            this.cmbMinAlign.MaxItems = 8;
            this.cmbMinAlign.Name = "cmbMinAlign";
            this.cmbMinAlign.Radius = 0;
            this.cmbMinAlign.SelectedIndex = -1;
            this.cmbMinAlign.SelectedItem = null;
            this.help.SetShowHelp(this.cmbMinAlign, ((bool)(resources.GetObject("cmbMinAlign.ShowHelp"))));
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
            // 
            // chkY0
            // 
            this.chkY0.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkY0.Caption = "Senza Fine corsa disattiva DW se X=0";
            this.chkY0.Checked = false;
            this.chkY0.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkY0.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkY0, "chkY0");
            this.chkY0.Name = "chkY0";
            this.help.SetShowHelp(this.chkY0, ((bool)(resources.GetObject("chkY0.ShowHelp"))));
            this.chkY0.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // $this
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.chkY0);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.cmbMinAlign);
            this.Controls.Add(this.chk4);
            this.Controls.Add(this.cmbFilterX);
            this.Controls.Add(this.label7);
            this.Controls.Add(this.cmbMaxAlign);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.cmbCoarse);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.chk3);
            this.Controls.Add(this.chk2);
            this.Controls.Add(this.chk1);
            this.Controls.Add(this.label2);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
            this.Name = "UIConv3P";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.chk1, 0);
            this.Controls.SetChildIndex(this.chk2, 0);
            this.Controls.SetChildIndex(this.chk3, 0);
            this.Controls.SetChildIndex(this.label5, 0);
            this.Controls.SetChildIndex(this.cmbCoarse, 0);
            this.Controls.SetChildIndex(this.label6, 0);
            this.Controls.SetChildIndex(this.cmbMaxAlign, 0);
            this.Controls.SetChildIndex(this.label7, 0);
            this.Controls.SetChildIndex(this.cmbFilterX, 0);
            this.Controls.SetChildIndex(this.chk4, 0);
            this.Controls.SetChildIndex(this.cmbMinAlign, 0);
            this.Controls.SetChildIndex(this.label3, 0);
            this.Controls.SetChildIndex(this.chkY0, 0);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        /// <summary>
        /// Frames check boxes chk1 to chk4 in the column of cmbMinAlign, using its border colour,
        /// from 2 px above chk1 to 3 px below chk4.
        /// </summary>
        private void UIConv3P_Paint(object sender, PaintEventArgs e)
        {
            Rectangle toRect = new Rectangle(cmbMinAlign.Left
                                                , chk1.Top - 2
                                                , cmbMinAlign.Width
                                                , chk4.Bottom - chk1.Top + 5);

            using (Pen pen = new Pen(cmbMinAlign.BorderColor))
            {
                e.Graphics.DrawRectangle(pen, toRect);
            }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            Double CavallerY = Convert.ToDouble(Convert.ToUInt16(cmbCoarse.SelectedItem));
            double tolerance = Convert.ToDouble(Convert.ToUInt16(cmbMinAlign.SelectedItem));
            // Rejects the values before anything is written and keeps the dialog open. Coarse 50
            // with tolerance 100 gives -50, and Coarse 64950 with tolerance 950 gives 65900; both
            // are rejected.
            if ((CavallerY + tolerance) > 65535 || (CavallerY - tolerance) < 0)
            {
                MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_CONFIGURATION_BADVALUES")), App.Resources.GetString("MESSAGE_CAPTION_CONFIGURATION"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
                DialogResult = DialogResult.None;
                return;
            }
            m_block.ShowEnable = chk1.Checked;
            // The single end-stop box drives ShowFCDown, ShowFCUp and ShowALL together.
            m_block.ShowFCDown = chk2.Checked;
            m_block.ShowFCUp = chk2.Checked;
            m_block.ShowALL = chk2.Checked;
            m_block.ShowAuto = chk3.Checked;
            m_block.Coarse = Convert.ToUInt16(cmbCoarse.SelectedItem);
            m_block.FilterT = Convert.ToByte(cmbMaxAlign.SelectedItem);
            m_block.FilterX = Convert.ToUInt16(cmbFilterX.SelectedItem);
            m_block.FCTollValue = Convert.ToUInt16(cmbMinAlign.SelectedItem);
            if (chkY0.Enabled)
            {
                m_block.DisableOutput = chkY0.Checked;
            }
            else
            {
                m_block.DisableOutput = chk4.Checked;
            }
            // Checks again with the values as stored in the block; only this path closes the
            // dialog.
            CavallerY = Convert.ToDouble(m_block.Coarse);
            tolerance = Convert.ToDouble(m_block.FCTollValue);
            if ((CavallerY + tolerance) <= 65535 && (CavallerY - tolerance) >= 0)
            {
                DialogResult = DialogResult.OK;
            }
            else
            {
                MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_CONFIGURATION_BADVALUES")), App.Resources.GetString("MESSAGE_CAPTION_CONFIGURATION"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
                DialogResult = DialogResult.None;
            }
        }
        /// <summary>
        /// Enables chk3 and chk4 from chk2 alone; turning chk2 off clears both and hands
        /// DisableOutput over to chkY0.
        /// </summary>
        void chk2_PostClick(object sender, EventArgs e)
        {
            chk3.Enabled =  chk2.Checked;
            chk4.Enabled =  chk2.Checked;
            if (!chk2.Checked)
            {
                chk3.Checked = false;
                chk4.Checked = false;
            }
            chkY0.Enabled = !chk4.Enabled;
        }
    }
}
