/*
 * Edits an inserter block and its pump variants in a dialog. The constructor loads the switching
 * mode, alarm, enable and 3 AM flags and the input and output counts. It disables each setting
 * whose pins are wired, and applies type-specific rules for Inserter1, Inserter2 and the two pump
 * types. The OK handler writes the values back only when inputs do not exceed outputs; otherwise
 * it keeps the dialog open.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Drawing;
using RalroVio.Controls;

namespace PLCSketch.UI
{
	public class UIInserterSA : UICodeBlockBase
	{
	 /// <summary>
	 /// The block being edited; the constructor reads it and btnOK_Click writes back to it after
	 /// validation.
	 /// </summary>
	 private InserterBlockSA m_block;
		public UIInserterSA()
		{
			InitializeComponent();
		}

		public UIInserterSA(InserterBlockSA block, FBDProgram program)
			: base(block, program)
		{
			m_block = block;
			InitializeComponent();

			// With no automatic result, the OK button does not close the dialog; btnOK_Click sets
			// OK itself only after validation passes.
			btnOK.DialogResult = System.Windows.Forms.DialogResult.None;

			// Each item's value is the integer count, 1 to 4, which btnOK_Click casts back to int.
			cmbInputs.AddItem(1, "1");
			cmbInputs.AddItem(2, "2");
			cmbInputs.AddItem(3, "3");
			cmbInputs.AddItem(4, "4");
			cmbOutputs.AddItem(1, "1");
			cmbOutputs.AddItem(2, "2");
			cmbOutputs.AddItem(3, "3");
			cmbOutputs.AddItem(4, "4");
			Paint += UIInserter_Paint;

			// Both checkboxes share one handler, which keeps them mutually exclusive.
			chkActivations.PostClick += chkActivations_PostClick;
			chkTime.PostClick += chkActivations_PostClick;

			chkActivations.Checked = m_block.CountEvents;
			chkTime.Checked = !chkActivations.Checked;
			chk4.Checked = !m_block.OnlySetAlarms;
			chk8.Checked = m_block.Enable;
			chk3AM.Checked = m_block.Auto3AM;


			// For the pump variants, only pins C1 and C2 are checked. The other blocks lock the
			// counting mode if any of C1 to C4 is wired.
			if (m_block is Pumps1BlockSA || m_block is Pumps2BlockSA)
			{
				chkActivations.Enabled = !m_block.GetPin("C1").Connected && !m_block.GetPin("C2").Connected;
			}
			else
			{
				chkActivations.Enabled = !m_block.GetPin("C1").Connected && !m_block.GetPin("C2").Connected
									&& !m_block.GetPin("C3").Connected && !m_block.GetPin("C4").Connected;
			}

			chkTime.Enabled = chkActivations.Enabled;

			chk8.Enabled = !m_block.GetPin("E").Connected;

			cmbOutputs.SelectedItem = m_block.Outputs;
			cmbInputs.SelectedItem = m_block.Inputs;

			// The pump variants never allow the input or output count to change.
			if (m_block is Pumps1BlockSA || m_block is Pumps2BlockSA)
			{
				cmbOutputs.Enabled = false;
				cmbInputs.Enabled = false;
			}

			if (m_block is Inserter1BlockSA)
			{
				// The pin scans below apply only to non-pump blocks; wired X pins lock the input
				// count, and wired output-side pins lock the output count.
				if (!(m_block is Pumps1BlockSA))
				{
					if (m_block.GetPin("X1").Connected || m_block.GetPin("X2").Connected ||
					m_block.GetPin("X3").Connected || m_block.GetPin("X4").Connected)
					{
						cmbInputs.Enabled = false;
					}


					if (m_block.GetPin("Y1").Connected || m_block.GetPin("Y2").Connected ||
					m_block.GetPin("Y3").Connected || m_block.GetPin("Y4").Connected ||
					m_block.GetPin("ALL1").Connected || m_block.GetPin("ALL2").Connected ||
					m_block.GetPin("ALL3").Connected || m_block.GetPin("ALL4").Connected ||
					m_block.GetPin("C1").Connected || m_block.GetPin("C2").Connected ||
					m_block.GetPin("C3").Connected || m_block.GetPin("C4").Connected ||
					m_block.GetPin("T1").Connected || m_block.GetPin("T3").Connected ||
					m_block.GetPin("T2").Connected || m_block.GetPin("T4").Connected)
					{
						cmbOutputs.Enabled = false;
					}
				}
			}
			else if (m_block is Inserter2BlockSA)
			{
				// For Inserter2 the automatic-return alarm is forced on and locked, so
				// OnlySetAlarms is always saved as false.
				chk4.Enabled = false;
				chk4.Checked = true;

				if (!(m_block is Pumps2BlockSA))
				{
					if (m_block.GetPin("X1").Connected ||
						m_block.GetPin("X2").Connected ||
						m_block.GetPin("X3").Connected ||
						m_block.GetPin("X4").Connected)
					{
						cmbInputs.Enabled = false;
					}


					// This differs from the Inserter1 check in using F1 to F4 instead of T1 to T4.
					if (m_block.GetPin("Y1").Connected ||
						m_block.GetPin("Y2").Connected ||
						m_block.GetPin("Y3").Connected ||
						m_block.GetPin("Y4").Connected ||
						m_block.GetPin("ALL1").Connected ||
						m_block.GetPin("ALL2").Connected ||
						m_block.GetPin("ALL3").Connected ||
						m_block.GetPin("ALL4").Connected ||
						m_block.GetPin("C1").Connected ||
						m_block.GetPin("C2").Connected ||
						m_block.GetPin("C3").Connected ||
						m_block.GetPin("C4").Connected ||
						m_block.GetPin("F1").Connected ||
						m_block.GetPin("F3").Connected ||
						m_block.GetPin("F2").Connected ||
						m_block.GetPin("F4").Connected)
					{
						cmbOutputs.Enabled = false;
					}
				}
			}
		}

		/// <summary>
		/// Whichever box is clicked, the other takes its opposite value, so exactly one mode stays
		/// selected. Unchecking chkTime, for example, checks chkActivations.
		/// </summary>
		void chkActivations_PostClick(object sender, EventArgs e)
		{
			if (sender == chkTime)
			{
				chkActivations.Checked = !chkTime.Checked;
			}

			if (sender == chkActivations)
			{
				chkTime.Checked = !chkActivations.Checked;
			}
		}

		#region Component Designer generated code

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}
		private System.Windows.Forms.Label label2;
		private Checker chkActivations;
		private System.Windows.Forms.Label label1;
		private SelectBox cmbInputs;
		private System.Windows.Forms.Label label3;
		private SelectBox cmbOutputs;
		private Checker chk8;
		private Checker chk4;
		private Checker chkTime;
		private Checker chk3AM;
		private System.ComponentModel.IContainer components;

		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIInserterSA));
			this.label2 = new System.Windows.Forms.Label();
			this.chkActivations = new RalroVio.Controls.Checker();
			this.chk8 = new RalroVio.Controls.Checker();
			this.label1 = new System.Windows.Forms.Label();
			this.cmbInputs = new RalroVio.Controls.SelectBox();
			this.label3 = new System.Windows.Forms.Label();
			this.cmbOutputs = new RalroVio.Controls.SelectBox();
			this.chk4 = new RalroVio.Controls.Checker();
			this.chkTime = new RalroVio.Controls.Checker();
			this.chk3AM = new RalroVio.Controls.Checker();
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
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.None;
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
			resources.ApplyResources(this.btnSetpoints, "btnSetpoints");
			this.help.SetShowHelp(this.btnSetpoints, ((bool)(resources.GetObject("btnSetpoints.ShowHelp"))));
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
			// 
			// chkActivations
			// 
			this.chkActivations.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.chkActivations.Caption = "Utilizza numero attivazioni per lo scambio";
			this.chkActivations.Checked = false;
			this.chkActivations.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chkActivations.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chkActivations, "chkActivations");
			this.chkActivations.Name = "chkActivations";
			this.help.SetShowHelp(this.chkActivations, ((bool)(resources.GetObject("chkActivations.ShowHelp"))));
			this.chkActivations.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// chk8
			// 
			this.chk8.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.chk8.Caption = "Utilizza abilitazione E";
			this.chk8.Checked = false;
			this.chk8.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chk8.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chk8, "chk8");
			this.chk8.Name = "chk8";
			this.help.SetShowHelp(this.chk8, ((bool)(resources.GetObject("chk8.ShowHelp"))));
			this.chk8.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			this.help.SetShowHelp(this.label1, ((bool)(resources.GetObject("label1.ShowHelp"))));
			// 
			// cmbInputs
			// 
			this.cmbInputs.BackBorderColor = System.Drawing.Color.Black;
			this.cmbInputs.BackColor = System.Drawing.SystemColors.Window;
			this.cmbInputs.BackEndColor = System.Drawing.Color.White;
			this.cmbInputs.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbInputs.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbInputs.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbInputs.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbInputs.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbInputs.DrawBorder = true;
			this.cmbInputs.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbInputs, "cmbInputs");
			this.cmbInputs.MaxItems = 8;
			this.cmbInputs.Name = "cmbInputs";
			this.cmbInputs.Radius = 0;
			this.cmbInputs.SelectedIndex = -1;
			this.cmbInputs.SelectedItem = null;
			this.help.SetShowHelp(this.cmbInputs, ((bool)(resources.GetObject("cmbInputs.ShowHelp"))));
			// 
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
			// 
			// cmbOutputs
			// 
			this.cmbOutputs.BackBorderColor = System.Drawing.Color.Black;
			this.cmbOutputs.BackColor = System.Drawing.SystemColors.Window;
			this.cmbOutputs.BackEndColor = System.Drawing.Color.White;
			this.cmbOutputs.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbOutputs.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbOutputs.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbOutputs.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbOutputs.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbOutputs.DrawBorder = true;
			this.cmbOutputs.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbOutputs, "cmbOutputs");
			this.cmbOutputs.MaxItems = 8;
			this.cmbOutputs.Name = "cmbOutputs";
			this.cmbOutputs.Radius = 0;
			this.cmbOutputs.SelectedIndex = -1;
			this.cmbOutputs.SelectedItem = null;
			this.help.SetShowHelp(this.cmbOutputs, ((bool)(resources.GetObject("cmbOutputs.ShowHelp"))));
			// 
			// chk4
			// 
			this.chk4.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.chk4.Caption = "Allarme con rientro automatico";
			this.chk4.Checked = true;
			this.chk4.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chk4.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chk4, "chk4");
			this.chk4.Name = "chk4";
			this.help.SetShowHelp(this.chk4, ((bool)(resources.GetObject("chk4.ShowHelp"))));
			this.chk4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// chkTime
			// 
			this.chkTime.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.chkTime.Caption = "Utilizza le ore di lavoro per lo scambio";
			this.chkTime.Checked = false;
			this.chkTime.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chkTime.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chkTime, "chkTime");
			this.chkTime.Name = "chkTime";
			this.help.SetShowHelp(this.chkTime, ((bool)(resources.GetObject("chkTime.ShowHelp"))));
			this.chkTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// chk3AM
			// 
			this.chk3AM.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.chk3AM.Caption = "Scambio Automatico 3:00 AM";
			this.chk3AM.Checked = false;
			this.chk3AM.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chk3AM.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chk3AM, "chk3AM");
			this.chk3AM.Name = "chk3AM";
			this.help.SetShowHelp(this.chk3AM, ((bool)(resources.GetObject("chk3AM.ShowHelp"))));
			this.chk3AM.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// UIInserterSA
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.chk3AM);
			this.Controls.Add(this.chkTime);
			this.Controls.Add(this.chk4);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.cmbOutputs);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.cmbInputs);
			this.Controls.Add(this.chk8);
			this.Controls.Add(this.chkActivations);
			this.Controls.Add(this.label2);
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.Name = "UIInserterSA";
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.Controls.SetChildIndex(this.label2, 0);
			this.Controls.SetChildIndex(this.chkActivations, 0);
			this.Controls.SetChildIndex(this.chk8, 0);
			this.Controls.SetChildIndex(this.cmbInputs, 0);
			this.Controls.SetChildIndex(this.label1, 0);
			this.Controls.SetChildIndex(this.cmbOutputs, 0);
			this.Controls.SetChildIndex(this.label3, 0);
			this.Controls.SetChildIndex(this.chk4, 0);
			this.Controls.SetChildIndex(this.chkTime, 0);
			this.Controls.SetChildIndex(this.chk3AM, 0);
			this.ResumeLayout(false);

		}

		#endregion

		void UIInserter_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			// The frame spans the width of txtName and runs from 2 px above chkTime to 3 px below
			// chk8.
			Rectangle r = new Rectangle(txtName.Left, chkTime.Top - 2, txtName.Width, (chk8.Bottom - chkTime.Top) + 5);
			using (Pen p = new Pen(txtName.BorderColor))
			{
				e.Graphics.DrawRectangle(p, r);
			}
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			// The number of inputs may not exceed the number of outputs. For example, 2 inputs
			// with 4 outputs is accepted, but 3 inputs with 2 outputs shows an error.
			if ((int)cmbInputs.SelectedItem <= (int)cmbOutputs.SelectedItem)
			{
				m_block.CountEvents = chkActivations.Checked;
				m_block.OnlySetAlarms = !chk4.Checked;
				m_block.Enable = chk8.Checked;
				m_block.Inputs = (int)cmbInputs.SelectedItem;
				m_block.Outputs = (int)cmbOutputs.SelectedItem;
				m_block.Auto3AM = chk3AM.Checked;

				DialogResult = System.Windows.Forms.DialogResult.OK;
			}
			else
			{
				MessageBox.Show(App.Resources.GetString("MESSAGE_INSERTER_BADINOUT"), App.Resources.GetString("MESSAGE_CAPTION_CODEBLOCK"),
				MessageBoxButtons.OK, MessageBoxIcon.Error);
				// A result of None keeps the dialog open so the user can correct the counts.
				DialogResult = System.Windows.Forms.DialogResult.None;
			}
		}
	}
}
