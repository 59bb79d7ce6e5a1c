/*
 * Edits a compensator block in a dialog. The block constructor copies the block's enable flags and
 * X and Y pin types into two checkers and two select boxes, and disables each control whose pin is
 * connected. The OK handler writes the four values back and clears bits in the block's
 * configuration buffer. The paint handler frames the checker group, and the setpoints button opens
 * a separate dialog on the same block.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

using RalroVio.Controls;

namespace PLCSketch.UI
{
    public class UICompensatorWce : UICodeBlockBase
    {
        private System.ComponentModel.IContainer components = null;

        private CompensatorBlockWce m_block;
        private System.Windows.Forms.Label label2;
        private RalroVio.Controls.Checker chk1;
        private RalroVio.Controls.Checker chk2;
        private Label label4;
        private SelectBox cmbTypeX;
        private Label label3;
        private SelectBox cmbTypeY;

        /// <summary>
        /// Builds only the controls: m_block stays null and the select boxes get no items.
        /// </summary>
        public UICompensatorWce()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
        }

        public UICompensatorWce(CompensatorBlockWce block, FBDProgram program) : base(block, program)
        {
            m_block = block;

            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            cmbTypeX.AddItem(Pin.Types.Integer, "Short");
            cmbTypeX.AddItem(Pin.Types.Word, "Unsigned Short");
            cmbTypeX.SelectedItem = m_block.XType;

            cmbTypeY.AddItem(Pin.Types.Integer, "Short");
            cmbTypeY.AddItem(Pin.Types.Word, "Unsigned Short");
            cmbTypeY.SelectedItem = m_block.YType;

            Paint += new PaintEventHandler(UILogicGate_Paint);

            chk2.Checked = m_block.EnableOut;
            chk1.Checked = m_block.Enable;

            Pin pX = m_block.GetPin("X");
            Pin pY = m_block.GetPin("Y");
            Pin pE = m_block.GetPin("E");
            Pin pEO = m_block.GetPin("EO");

            // A connected E or EO pin greys out its checker, which keeps the value read from the
            // block, and btnOK_Click still writes that value back.
            chk1.Enabled = !(pE.Connected);
            chk2.Enabled = !(pEO.Connected);

            // The X and Y types are locked while either the X or the Y pin is connected.
            cmbTypeX.Enabled = !(pX.Connected || pY.Connected);
            cmbTypeY.Enabled = !(pX.Connected || pY.Connected);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UICompensatorWce));
            this.label2 = new System.Windows.Forms.Label();
            this.chk1 = new RalroVio.Controls.Checker();
            this.chk2 = new RalroVio.Controls.Checker();
            this.label4 = new Label();
            this.cmbTypeX = new RalroVio.Controls.SelectBox();
            this.label3 = new Label();
            this.cmbTypeY = new RalroVio.Controls.SelectBox();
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
            this.chk2.Caption = "Utilizza abilitazione di uscita";
            this.chk2.Checked = false;
            this.chk2.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk2.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk2, "chk2");
            this.chk2.Name = "chk2";
            this.help.SetShowHelp(this.chk2, ((bool)(resources.GetObject("chk2.ShowHelp"))));
            this.chk2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
            // 
            // cmbTypeX
            // 
            this.cmbTypeX.BackBorderColor = System.Drawing.Color.Black;
            this.cmbTypeX.BackColor = System.Drawing.SystemColors.Window;
            this.cmbTypeX.BackEndColor = System.Drawing.Color.White;
            this.cmbTypeX.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbTypeX.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTypeX.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTypeX.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbTypeX.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbTypeX.DrawBorder = true;
            this.cmbTypeX.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbTypeX, "cmbTypeX");
            this.cmbTypeX.MaxItems = 8;
            this.cmbTypeX.Name = "cmbTypeX";
            this.cmbTypeX.Radius = 0;
            this.cmbTypeX.SelectedIndex = -1;
            this.cmbTypeX.SelectedItem = null;
            this.help.SetShowHelp(this.cmbTypeX, ((bool)(resources.GetObject("cmbTypeX.ShowHelp"))));
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
            // 
            // cmbTypeY
            // 
            this.cmbTypeY.BackBorderColor = System.Drawing.Color.Black;
            this.cmbTypeY.BackColor = System.Drawing.SystemColors.Window;
            this.cmbTypeY.BackEndColor = System.Drawing.Color.White;
            this.cmbTypeY.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbTypeY.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTypeY.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTypeY.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbTypeY.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbTypeY.DrawBorder = true;
            this.cmbTypeY.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbTypeY, "cmbTypeY");
            this.cmbTypeY.MaxItems = 8;
            this.cmbTypeY.Name = "cmbTypeY";
            this.cmbTypeY.Radius = 0;
            this.cmbTypeY.SelectedIndex = -1;
            this.cmbTypeY.SelectedItem = null;
            this.help.SetShowHelp(this.cmbTypeY, ((bool)(resources.GetObject("cmbTypeY.ShowHelp"))));
            // 
            // UICompensatorWce
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.label3);
            this.Controls.Add(this.cmbTypeY);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.cmbTypeX);
            this.Controls.Add(this.chk2);
            this.Controls.Add(this.chk1);
            this.Controls.Add(this.label2);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
            this.Name = "UICompensatorWce";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.chk1, 0);
            this.Controls.SetChildIndex(this.chk2, 0);
            this.Controls.SetChildIndex(this.cmbTypeX, 0);
            this.Controls.SetChildIndex(this.label4, 0);
            this.Controls.SetChildIndex(this.cmbTypeY, 0);
            this.Controls.SetChildIndex(this.label3, 0);
            this.ResumeLayout(false);

        }

        private void UILogicGate_Paint(object sender, PaintEventArgs e)
        {
            // The frame spans the width of cmbTypeX and runs from 2 px above chk1 to 3 px below
            // chk2: with chk1.Top 100 and chk2.Bottom 140 it has y 98 and height 45.
            Rectangle l_Rect = new Rectangle(cmbTypeX.Left, chk1.Top - 2, cmbTypeX.Width, chk2.Bottom - chk1.Top + 5);
            using (Pen p = new Pen(cmbTypeX.BorderColor))
            {
                e.Graphics.DrawRectangle(p, l_Rect);
            }

        }

        private void btnOK_Click(object sender, System.EventArgs e)
        {
            m_block.Enable = chk1.Checked;
            m_block.EnableOut = chk2.Checked;
            // The casts unbox the selected items, so each select box needs a selected Pin.Types
            // entry.
            m_block.XType = (Pin.Types)cmbTypeX.SelectedItem;
            m_block.YType = (Pin.Types)cmbTypeY.SelectedItem;
            // Clears the three lowest bits of byte 8 and keeps the rest, e.g. 0xFF becomes 0xF8.
            m_block.PrimitiveModule.ConfigurationBuffer[8] &= unchecked((byte)(~0x7));
        }

        private void btnSetpoints_Click(object sender, EventArgs e)
        {
            UISPCompensatorWce f = new UISPCompensatorWce(m_block);
            f.ShowDialog(this);
        }
    }
}
