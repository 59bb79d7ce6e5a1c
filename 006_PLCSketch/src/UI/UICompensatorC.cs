/*
 * Shows and edits the settings of a CompensatorBlockC in a dialog built on UICodeBlockBase. The
 * constructor loads the block's XY type into a select box and its Enable flag into a checker, and
 * locks each one while the pins it covers are connected. OK writes both values back and changes
 * one byte of the module's configuration buffer. The setpoints button opens a UISPCompensatorC
 * dialog on the same block, and a paint handler draws a frame around the two controls.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Drawing;
using System.Resources;

using RalroVio.Controls;

namespace PLCSketch.UI
{
	public class UICompensatorC : UICodeBlockBase
	{
		CompensatorBlockC m_block;
		System.Windows.Forms.Label label2;
		private RalroVio.Controls.Checker chk1;
		private System.Windows.Forms.Label label4;
		private RalroVio.Controls.SelectBox cmbType;
        System.ComponentModel.IContainer components;

        public UICompensatorC()
        {
            InitializeComponent();
        }   

		public UICompensatorC(CompensatorBlockC block, FBDProgram program)
			: base(block, program)
		{
			m_block = block;

            InitializeComponent();

            this.cmbType.AddItem(Pin.Types.Short, "Short");
            this.cmbType.AddItem(Pin.Types.UShort, "Unsigned Short");
            this.cmbType.SelectedItem = m_block.XYType;

			this.Paint += new PaintEventHandler(UILogicGate_Paint);

			this.chk1.Checked = m_block.Enable;

			Pin pinX = m_block.GetPin("X");
			Pin pinY = m_block.GetPin("Y");
			Pin pinE = m_block.GetPin("E");

			this.chk1.Enabled = !pinE.Connected;
			// The type box stays enabled only if neither X nor Y is connected.
			this.cmbType.Enabled = !pinX.Connected && !pinY.Connected;

		}
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UICompensatorSA));
            this.label2 = new System.Windows.Forms.Label();
            this.chk1 = new RalroVio.Controls.Checker();
            this.label4 = new System.Windows.Forms.Label();
            this.cmbType = new RalroVio.Controls.SelectBox();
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
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
            // 
            // cmbType
            // 
            this.cmbType.BackBorderColor = System.Drawing.Color.Black;
            this.cmbType.BackColor = System.Drawing.SystemColors.Window;
            this.cmbType.BackEndColor = System.Drawing.Color.White;
            this.cmbType.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbType.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbType.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbType.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbType.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbType.DrawBorder = true;
            this.cmbType.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbType, "cmbType");
            this.cmbType.MaxItems = 8;
            this.cmbType.Name = "cmbType";
            this.cmbType.Radius = 0;
            this.cmbType.SelectedIndex = -1;
            this.cmbType.SelectedItem = null;
            this.help.SetShowHelp(this.cmbType, ((bool)(resources.GetObject("cmbType.ShowHelp"))));
            // 
            // $this
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.label4);
            this.Controls.Add(this.cmbType);
            this.Controls.Add(this.chk1);
            this.Controls.Add(this.label2);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.Name = "UICompensator";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.chk1, 0);
            this.Controls.SetChildIndex(this.cmbType, 0);
            this.Controls.SetChildIndex(this.label4, 0);
            this.ResumeLayout(false);
        }

		void UILogicGate_Paint(object sender, PaintEventArgs e)
		{
			// The frame spans the type box's width and runs from 2 px above the checker to 3 px
			// below it: Top-2 plus a height of the checker's height plus 5.
			Rectangle rect = new Rectangle(
				cmbType.Left,
				chk1.Top - 2,
				cmbType.Width,
				chk1.Bottom-chk1.Top+5
				);
            using (Pen pen = new Pen(cmbType.BorderColor))
            {
                e.Graphics.DrawRectangle(pen, rect);
            }
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			m_block.Enable = this.chk1.Checked;
			m_block.XYType = (Pin.Types)this.cmbType.SelectedItem;
            // Masking with 248 keeps bits 3 to 7 and clears bits 0 to 2, so a byte of 0x0F becomes
            // 0x08.
            m_block.PrimitiveModule.ConfigurationBuffer[8] &= 248;
		}

		private void btnSetpoints_Click(object sender, EventArgs e)
		{
			UISPCompensatorC ui = new UISPCompensatorC(m_block);
			ui.ShowDialog(this);
		}
	}
}
