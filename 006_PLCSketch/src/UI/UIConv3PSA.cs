/*
 * Edits the settings of a Conv3PBlockSA in a dialog built on UICodeBlockBase. The constructor
 * fills four SelectBox lists from the block's current values. Time entries are labelled in
 * seconds, scaled by the block's PLCCycle() and Cycles. btnOK_Click writes the chosen items back
 * to the block. The list items carry ushort, int or byte keys, and btnOK_Click unboxes each
 * selection with the same type, so the two must change together.
 */
using System;
using System.Windows.Forms;
using RalroVio.Controls;

namespace PLCSketch.UI
{
	public class UIConv3PSA : UICodeBlockBase
	{
		private Conv3PBlockSA m_block;
		private Label label5;
		private Label label6;
		private SelectBox cmbMaxAlign;
		private Label label7;
		private SelectBox cmbCoarse;
		private SelectBox cmbMinAlign;
		private Label label2;
		private SelectBox cmbT;
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Parameterless constructor used by the designer; m_block stays null here.
		/// </summary>
		public UIConv3PSA() {
			InitializeComponent();
		}

		public UIConv3PSA(Conv3PBlockSA block, FBDProgram program) : base(block, program) {
			m_block = block;
			InitializeComponent();

			// Factor for the time labels: PLCCycle() is raised to at least 2 and multiplied by
			// Cycles + 1. For example, PLCCycle 1 and Cycles 4 give 2 * 5 = 10, so key 500 reads
			// 5.0 sec.
			double scale = Math.Max((int)m_block.PLCCycle(), 2) * (m_block.Cycles + 1); 

			// Key 0 stands for a coarse time taken from the TR input; btnOK_Click then shows the
			// TR pin.
			cmbCoarse.AddItem((ushort)0, Resources.ResStrings.STRING_3P_COARSEEXT);

			// Keys run from 500 to 64900 in steps of 100, so every key fits in a ushort.
			for (int i=500 ; i<65000 ; i+=100) {
				cmbCoarse.AddItem((ushort)i, String.Format("{0:0.0} sec", scale * i / 1000.0));
			}

			cmbCoarse.SelectedItem = m_block.ConstantCoarse;
			// A fixed coarse time can be chosen only while the TR input is hidden or unconnected.
			cmbCoarse.Enabled = m_block.GetPin("TR").Hide || (! m_block.GetPin("TR").Connected);

			cmbMinAlign.AddItem(0, Resources.ResStrings.STRING_3P_NOALIGN);
			cmbMinAlign.AddItem(100, Resources.ResStrings.STRING_3P_ALIGN100);
			cmbMinAlign.AddItem(10, Resources.ResStrings.STRING_3P_ALIGN10);
			cmbMinAlign.AddItem(2, Resources.ResStrings.STRING_3P_ALIGN2);

			// The flags are tested from RepeatMin down, so if several are set the 100 entry is the
			// one selected.
			if (m_block.RepeatMin) cmbMinAlign.SelectedItem = 100;
			else if (m_block.RepeatMin10) cmbMinAlign.SelectedItem = 10;
			else if (m_block.RepeatMin2) cmbMinAlign.SelectedItem = 2;
			else cmbMinAlign.SelectedItem = 0;

			cmbMaxAlign.AddItem(0, Resources.ResStrings.STRING_3P_NOALIGN);
			cmbMaxAlign.AddItem(100, Resources.ResStrings.STRING_3P_ALIGN100);
			cmbMaxAlign.AddItem(10, Resources.ResStrings.STRING_3P_ALIGN10);
			cmbMaxAlign.AddItem(2, Resources.ResStrings.STRING_3P_ALIGN2);

			if (m_block.RepeatMax) cmbMaxAlign.SelectedItem = 100;
			else if (m_block.RepeatMax10) cmbMaxAlign.SelectedItem = 10;
			else if (m_block.RepeatMax2) cmbMaxAlign.SelectedItem = 2;
			else cmbMaxAlign.SelectedItem = 0;

			// Keys are bytes from 0 to 245 in steps of 5, matching the byte cast in btnOK_Click.
			cmbT.AddItem((byte)0, App.Resources.GetString("STRING_BLOCK_CONV3P_NOFILTER"));
			for (int i=5 ; i<250 ; i+=5) {
				cmbT.AddItem((byte)i, String.Format("{0:0.0} sec", scale * i / 1000.0));
			}
			cmbT.SelectedItem = m_block.FilterT;

			btnSetpoints.Visible = false;
		}

		protected override void Dispose(bool disposing) {
			if( disposing ) {
				if(components != null) {
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIConv3PSA));
			this.label5 = new System.Windows.Forms.Label();
			this.label6 = new System.Windows.Forms.Label();
			this.cmbCoarse = new RalroVio.Controls.SelectBox();
			this.cmbMaxAlign = new RalroVio.Controls.SelectBox();
			this.label7 = new System.Windows.Forms.Label();
			this.cmbMinAlign = new RalroVio.Controls.SelectBox();
			this.label2 = new System.Windows.Forms.Label();
			this.cmbT = new RalroVio.Controls.SelectBox();
			this.SuspendLayout();
			this.help.SetShowHelp(this.txtName, ((bool)(resources.GetObject("txtName.ShowHelp"))));
			this.help.SetShowHelp(this.txtRemark, ((bool)(resources.GetObject("txtRemark.ShowHelp"))));
			this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.None;
			this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
			resources.ApplyResources(this.btnCancel, "btnCancel");
			this.help.SetShowHelp(this.chkShowRemark, ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
			this.btnSetpoints.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
			this.help.SetShowHelp(this.btnSetpoints, ((bool)(resources.GetObject("btnSetpoints.ShowHelp"))));
			resources.ApplyResources(this.btnSetpoints, "btnSetpoints");
			resources.ApplyResources(this.label5, "label5");
			this.label5.Name = "label5";
			this.help.SetShowHelp(this.label5, ((bool)(resources.GetObject("label5.ShowHelp"))));
			resources.ApplyResources(this.label6, "label6");
			this.label6.Name = "label6";
			this.help.SetShowHelp(this.label6, ((bool)(resources.GetObject("label6.ShowHelp"))));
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
			resources.ApplyResources(this.label7, "label7");
			this.label7.Name = "label7";
			this.help.SetShowHelp(this.label7, ((bool)(resources.GetObject("label7.ShowHelp"))));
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
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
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
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.label2);
			this.Controls.Add(this.cmbT);
			this.Controls.Add(this.cmbMinAlign);
			this.Controls.Add(this.label7);
			this.Controls.Add(this.cmbMaxAlign);
			this.Controls.Add(this.label6);
			this.Controls.Add(this.cmbCoarse);
			this.Controls.Add(this.label5);
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.Name = "UIConv3PSA";
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.Controls.SetChildIndex(this.label5, 0);
			this.Controls.SetChildIndex(this.cmbCoarse, 0);
			this.Controls.SetChildIndex(this.label6, 0);
			this.Controls.SetChildIndex(this.cmbMaxAlign, 0);
			this.Controls.SetChildIndex(this.label7, 0);
			this.Controls.SetChildIndex(this.cmbMinAlign, 0);
			this.Controls.SetChildIndex(this.cmbT, 0);
			this.Controls.SetChildIndex(this.label2, 0);
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// Copies the selections back into the block; each key must unbox to the type it was added
		/// with.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e) {
			m_block.FilterT = (byte)cmbT.SelectedItem;

			// Key 0 shows the TR pin and clears ConstantCoarse. Any other key hides the pin and
			// stores the key both as TR and as ConstantCoarse.
			if (((ushort)cmbCoarse.SelectedItem) == 0) {
				m_block.GetPin("TR").Hide = false;
				m_block.TR = (ushort)cmbCoarse.SelectedItem;
				m_block.ConstantCoarse = 0;
			}
			else {
				m_block.GetPin("TR").Hide = true;
				m_block.TR = (ushort)cmbCoarse.SelectedItem;
				m_block.ConstantCoarse = (ushort)cmbCoarse.SelectedItem;
			}

			if (((int)cmbMinAlign.SelectedItem) == 100) {
				m_block.RepeatMin = true;
			}
			else if (((int)cmbMinAlign.SelectedItem) == 10) {
				m_block.RepeatMin10 = true;
			}
			else if (((int)cmbMinAlign.SelectedItem) == 2) {
				m_block.RepeatMin2 = true;
			}
			else {
				m_block.RepeatMin = false;
				m_block.RepeatMin2 = false;
				m_block.RepeatMin10 = false;
			}

			if (((int)cmbMaxAlign.SelectedItem) == 100) {
				m_block.RepeatMax = true;
			}
			else if (((int)cmbMaxAlign.SelectedItem) == 10) {
				m_block.RepeatMax10 = true;
			}
			else if (((int)cmbMaxAlign.SelectedItem) == 2) {
				m_block.RepeatMax2 = true;
			}
			else {
				m_block.RepeatMax = false;
				m_block.RepeatMax2 = false;
				m_block.RepeatMax10 = false;
			}
		}
	}
}
