/*
 * Edits a 16-bit counter block in a dialog. The constructor copies the block's pin visibility,
 * counter type and setpoint into the controls, and locks any option whose pin is already wired.
 * btnOK_Click writes the control values back to the same block.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Drawing;
using RalroVio.Controls;

namespace PLCSketch.UI
{
	public class UICounter16SA : UICodeBlockBase
	{
		//-----------------------------------------------------------------
		// PRIVATE FIELDS
		//-----------------------------------------------------------------

		private Counter16BlockSA m_block;

		public UICounter16SA()
		{
			InitializeComponent();
		}
		public UICounter16SA(Counter16BlockSA block, FBDProgram program) : base(block, program)
		{
			InitializeComponent();

			m_block = block;

			cmbOperation.AddItem(Counter16BlockSA.CounterTypes.UP, App.Resources.GetString("BLOCK_COUNTER16_UP"));
			cmbOperation.AddItem(Counter16BlockSA.CounterTypes.DOWN, App.Resources.GetString("BLOCK_COUNTER16_DOWN"));
			cmbOperation.AddItem(Counter16BlockSA.CounterTypes.UPDOWN, App.Resources.GetString("BLOCK_COUNTER16_UPDOWN"));

			// The two checkboxes have opposite meanings: a checked chk4 hides the PR pin, while a
			// checked chk5 shows the RESET pin.
			chk4.Checked = m_block.GetPin("PR").Hide;
			chk5.Checked = !m_block.GetPin("RESET").Hide;

			// A pin that is already connected cannot be toggled, so a wired pin can never be
			// hidden from here.
			chk4.Enabled = !m_block.GetPin("PR").Connected;
			chk5.Enabled = !m_block.GetPin("RESET").Connected;
			cmbOperation.Enabled = !m_block.GetPin("UP").Connected && !m_block.GetPin("DW").Connected;

			txtTimeout.MaxLength = 5;
			txtTimeout.Filter = RalroVio.Controls.ExTextBox.Filters.NUMBER;
			txtTimeout.Enabled = m_block.SPinternal;
			txtTimeout.Value = m_block.Setpoint;

			chk4.PostClick += chk4_PostClick;
			// Calling the handler directly makes the setpoint box's enabled state follow chk4 from
			// the start, replacing the value set from SPinternal above.
			chk4_PostClick(null, null);

			cmbOperation_SelectIndexChanged(null, null);
			// The handler is attached before the stored type is selected on the next line, so a
			// selection change raised there reaches it.
			cmbOperation.SelectIndexChanged += cmbOperation_SelectIndexChanged;

			cmbOperation.SelectedItem = m_block.CounterType;

			Paint += UICounter16SA_Paint;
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
		private System.Windows.Forms.Label label3;
		protected RalroVio.Controls.ExTextBox txtTimeout;
		private Checker chk4;
		private SelectBox cmbOperation;
		private System.Windows.Forms.Label label4;
		private Checker chk5;
		private System.ComponentModel.IContainer components;

		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UICounter16SA));
			this.label2 = new System.Windows.Forms.Label();
			this.chk4 = new RalroVio.Controls.Checker();
			this.label3 = new System.Windows.Forms.Label();
			this.txtTimeout = new RalroVio.Controls.ExTextBox();
			this.cmbOperation = new RalroVio.Controls.SelectBox();
			this.label4 = new System.Windows.Forms.Label();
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
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
			// 
			// chk4
			// 
			this.chk4.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.chk4.Caption = "Utilizza preset costante";
			this.chk4.Checked = false;
			this.chk4.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chk4.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chk4, "chk4");
			this.chk4.Name = "chk4";
			this.help.SetShowHelp(this.chk4, ((bool)(resources.GetObject("chk4.ShowHelp"))));
			this.chk4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
			// 
			// txtTimeout
			// 
			this.txtTimeout.AcceptsTab = true;
			this.txtTimeout.BackColor = System.Drawing.SystemColors.Window;
			this.txtTimeout.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtTimeout.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtTimeout.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
			this.txtTimeout.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtTimeout, "txtTimeout");
			this.txtTimeout.Name = "txtTimeout";
			this.help.SetShowHelp(this.txtTimeout, ((bool)(resources.GetObject("txtTimeout.ShowHelp"))));
			this.txtTimeout.Value = "";
			// 
			// cmbOperation
			// 
			this.cmbOperation.BackBorderColor = System.Drawing.Color.Black;
			this.cmbOperation.BackColor = System.Drawing.SystemColors.Window;
			this.cmbOperation.BackEndColor = System.Drawing.Color.White;
			this.cmbOperation.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbOperation.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbOperation.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbOperation.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbOperation.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbOperation.DrawBorder = true;
			this.cmbOperation.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbOperation, "cmbOperation");
			this.cmbOperation.MaxItems = 8;
			this.cmbOperation.Name = "cmbOperation";
			this.cmbOperation.Radius = 0;
			this.cmbOperation.SelectedIndex = -1;
			this.cmbOperation.SelectedItem = null;
			this.help.SetShowHelp(this.cmbOperation, ((bool)(resources.GetObject("cmbOperation.ShowHelp"))));
			// 
			// label4
			// 
			resources.ApplyResources(this.label4, "label4");
			this.label4.Name = "label4";
			this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
			// 
			// chk5
			// 
			this.chk5.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.chk5.Caption = "Utilizza pin di reset";
			this.chk5.Checked = false;
			this.chk5.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chk5.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chk5, "chk5");
			this.chk5.Name = "chk5";
			this.help.SetShowHelp(this.chk5, ((bool)(resources.GetObject("chk5.ShowHelp"))));
			this.chk5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// UICounter16SA
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.chk5);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.cmbOperation);
			this.Controls.Add(this.txtTimeout);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.chk4);
			this.Controls.Add(this.label2);
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.Name = "UICounter16SA";
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.Controls.SetChildIndex(this.label2, 0);
			this.Controls.SetChildIndex(this.chk4, 0);
			this.Controls.SetChildIndex(this.label3, 0);
			this.Controls.SetChildIndex(this.txtTimeout, 0);
			this.Controls.SetChildIndex(this.cmbOperation, 0);
			this.Controls.SetChildIndex(this.label4, 0);
			this.Controls.SetChildIndex(this.chk5, 0);
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		#endregion

		void UICounter16SA_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			// The frame runs from 5 px above chk4 to 4 px below chk5. For example, with chk4.Top
			// 100 and chk5.Bottom 140, the top is 95 and the height is 49, so the bottom edge is
			// 144.
			Rectangle r = new Rectangle(cmbOperation.Left, chk4.Top-5, cmbOperation.Width, (chk5.Bottom - chk4.Top) + 9);
			using (Pen p = new Pen(cmbOperation.BorderColor))
			{
				e.Graphics.DrawRectangle(p, r);
			}
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			m_block.GetPin("PR").Hide = chk4.Checked;
			m_block.GetPin("RESET").Hide = !chk5.Checked;
			m_block.CounterType = (Counter16BlockSA.CounterTypes)cmbOperation.SelectedItem;

			try
			{
				// MaxLength 5 still allows 99999, which is above 65535 and overflows here; empty
				// or non-numeric text also fails. In every such case the catch stores a setpoint
				// of 0.
				m_block.Setpoint = Convert.ToUInt16(txtTimeout.Value);
			}
			catch
			{
				m_block.Setpoint = 0;
			}
		}

		void cmbOperation_SelectIndexChanged(object sender, EventArgs e)
		{
			this.Text = cmbOperation.SelectedText;
		}

		void chk4_PostClick(object sender, EventArgs e)
		{
			txtTimeout.Enabled = chk4.Checked;
		}

	}

}
