/*
 * Dialog that edits a ramp code block: its value type (16-bit signed, 16-bit unsigned or float),
 * minimum, maximum, increment and ramp time. The constructor lists the three types, disables the
 * type choice when the X or Y pin is wired, and shows the block's stored values for its current
 * type, formatting floats with the invariant culture. Changing the type swaps the input filter and
 * maximum length of the three value boxes. OK parses every box, checks the range and writes only
 * the fields of the chosen type back to the block before closing; bad input shows an error and
 * keeps the dialog open.
 */
using System;
using System.Globalization;

using RalroVio;
using RalroVio.Controls;

namespace PLCSketch.UI
{
	/// <summary>
	/// Summary description for UIRampWce.
	/// </summary>
	public class UIRampWce : UICodeBlockBase
	{
		private RampBlockWce m_block = null;
		private System.Windows.Forms.Label label4;
		private RalroVio.Controls.SelectBox cmbType;
		protected RalroVio.Controls.ExTextBox txtMin;
		private System.Windows.Forms.Label label3;
		protected RalroVio.Controls.ExTextBox txtMax;
		private System.Windows.Forms.Label label2;
		protected RalroVio.Controls.ExTextBox txtInc;
		private System.Windows.Forms.Label label5;
		protected RalroVio.Controls.ExTextBox txtTime;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		public UIRampWce()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		public UIRampWce(RampBlockWce block, FBDProgram program) : base(block, program)
		{
			m_block = block;

			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			cmbType.AddItem(RampBlockWce.Types.RAMP_16s, "Short");
			cmbType.AddItem(RampBlockWce.Types.RAMP_16u, "Unsigned Short");
			cmbType.AddItem(RampBlockWce.Types.RAMP_F, "Float");

			RalroVio.Controls.Pin xpin = m_block.GetPin("X");
			RalroVio.Controls.Pin ypin = m_block.GetPin("Y");
			// The type is locked once either data pin is connected, so it cannot change while
			// wiring exists.
			cmbType.Enabled = !xpin.Connected &&  !ypin.Connected;
			// The handler is attached before the stored type is selected two lines below, so if
			// that assignment raises the event the value filters already match the initial type.
			cmbType.SelectIndexChanged += new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(this.cmbType_SelectIndexChanged);

			cmbType.SelectedItem = m_block.Type;

			txtTime.Text = m_block.RampTime.ToString();
			txtTime.Filter = ExTextBox.Filters.PositiveIntegers;

			// Only the value set for the stored type is shown; the block's other two sets are not
			// loaded into the boxes.
			switch (m_block.Type)
			{
				case RampBlockWce.Types.RAMP_16s:
					txtMin.Text = m_block.MinValue16s.ToString();
					txtMax.Text = m_block.MaxValue16s.ToString();
					txtInc.Text = m_block.IncValue16s.ToString();
					break;
				case RampBlockWce.Types.RAMP_16u:
					txtMin.Text = m_block.MinValue16u.ToString();
					txtMax.Text = m_block.MaxValue16u.ToString();
					txtInc.Text = m_block.IncValue16u.ToString();
					break;
				case RampBlockWce.Types.RAMP_F:
					// Invariant formatting keeps '.' as the decimal separator, matching the
					// invariant parse in btnOK.
					txtMin.Text = m_block.MinValueFloat.ToString(NumberFormatInfo.InvariantInfo);
					txtMax.Text = m_block.MaxValueFloat.ToString(NumberFormatInfo.InvariantInfo);
					txtInc.Text = m_block.IncValueFloat.ToString(NumberFormatInfo.InvariantInfo);
					break;
			}
		}

		private void cmbType_SelectIndexChanged(object sender, System.EventArgs e)
		{
			if ((RampBlockWce.Types)cmbType.SelectedItem == RampBlockWce.Types.RAMP_16s)
			{
				txtMin.Filter = ExTextBox.Filters.Integers;
				// Six characters fit the widest short text, -32768.
				txtMin.MaxLength = 6;

				txtMax.Filter = ExTextBox.Filters.Integers;
				txtMax.MaxLength = 6;

				txtInc.Filter = ExTextBox.Filters.Integers;
				txtInc.MaxLength = 6;
			}
			else if ((RampBlockWce.Types)cmbType.SelectedItem == RampBlockWce.Types.RAMP_16u)
			{
				txtMin.Filter = ExTextBox.Filters.PositiveIntegers;
				// Five characters fit 65535, the largest unsigned short.
				txtMin.MaxLength = 5;

				txtMax.Filter = ExTextBox.Filters.PositiveIntegers;
				txtMax.MaxLength = 5;

				txtInc.Filter = ExTextBox.Filters.PositiveIntegers;
				txtInc.MaxLength = 5;
			}
			else if ((RampBlockWce.Types)cmbType.SelectedItem == RampBlockWce.Types.RAMP_F)
			{
				txtMin.Filter = ExTextBox.Filters.Numbers;
				txtMin.MaxLength = 10;

				txtMax.Filter = ExTextBox.Filters.Numbers;
				txtMax.MaxLength = 10;

				txtInc.Filter = ExTextBox.Filters.Numbers;
				txtInc.MaxLength = 10;
			}
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}

			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIRampWce));
			this.label4 = new System.Windows.Forms.Label();
			this.cmbType = new RalroVio.Controls.SelectBox();
			this.txtMin = new RalroVio.Controls.ExTextBox();
			this.label3 = new System.Windows.Forms.Label();
			this.txtMax = new RalroVio.Controls.ExTextBox();
			this.label2 = new System.Windows.Forms.Label();
			this.txtInc = new RalroVio.Controls.ExTextBox();
			this.label5 = new System.Windows.Forms.Label();
			this.txtTime = new RalroVio.Controls.ExTextBox();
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
			this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
			resources.ApplyResources(this.btnCancel, "btnCancel");
			// 
			// chkShowRemark
			// 
			this.help.SetShowHelp(this.chkShowRemark, ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
			// 
			// btnSetpoints
			// 
			this.btnSetpoints.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.help.SetShowHelp(this.btnSetpoints, ((bool)(resources.GetObject("btnSetpoints.ShowHelp"))));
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
			// txtMin
			// 
			this.txtMin.AcceptsTab = true;
			this.txtMin.BackColor = System.Drawing.SystemColors.Window;
			this.txtMin.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtMin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtMin.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtMin.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtMin, "txtMin");
			this.txtMin.Name = "txtMin";
			this.help.SetShowHelp(this.txtMin, ((bool)(resources.GetObject("txtMin.ShowHelp"))));
			this.txtMin.Value = "";
			// 
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
			// 
			// txtMax
			// 
			this.txtMax.AcceptsTab = true;
			this.txtMax.BackColor = System.Drawing.SystemColors.Window;
			this.txtMax.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtMax.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtMax.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtMax.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtMax, "txtMax");
			this.txtMax.Name = "txtMax";
			this.help.SetShowHelp(this.txtMax, ((bool)(resources.GetObject("txtMax.ShowHelp"))));
			this.txtMax.Value = "";
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
			// 
			// txtInc
			// 
			this.txtInc.AcceptsTab = true;
			this.txtInc.BackColor = System.Drawing.SystemColors.Window;
			this.txtInc.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtInc.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtInc.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtInc.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtInc, "txtInc");
			this.txtInc.Name = "txtInc";
			this.help.SetShowHelp(this.txtInc, ((bool)(resources.GetObject("txtInc.ShowHelp"))));
			this.txtInc.Value = "";
			// 
			// label5
			// 
			resources.ApplyResources(this.label5, "label5");
			this.label5.Name = "label5";
			this.help.SetShowHelp(this.label5, ((bool)(resources.GetObject("label5.ShowHelp"))));
			// 
			// txtTime
			// 
			this.txtTime.AcceptsTab = true;
			this.txtTime.BackColor = System.Drawing.SystemColors.Window;
			this.txtTime.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtTime.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtTime.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtTime, "txtTime");
			this.txtTime.Name = "txtTime";
			this.help.SetShowHelp(this.txtTime, ((bool)(resources.GetObject("txtTime.ShowHelp"))));
			this.txtTime.Value = "";
			// 
			// UIRampWce
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.txtTime);
			this.Controls.Add(this.txtInc);
			this.Controls.Add(this.label5);
			this.Controls.Add(this.txtMax);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.txtMin);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.cmbType);
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
			this.Name = "UIRampWce";
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.Controls.SetChildIndex(this.cmbType, 0);
			this.Controls.SetChildIndex(this.label4, 0);
			this.Controls.SetChildIndex(this.label3, 0);
			this.Controls.SetChildIndex(this.txtMin, 0);
			this.Controls.SetChildIndex(this.label2, 0);
			this.Controls.SetChildIndex(this.txtMax, 0);
			this.Controls.SetChildIndex(this.label5, 0);
			this.Controls.SetChildIndex(this.txtInc, 0);
			this.Controls.SetChildIndex(this.txtTime, 0);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			try 
			{
				// All three values are parsed as floats for the range check whatever the type, so
				// integer text such as 10 and 100 compares as 10.0 and 100.0.
				float fMin = Convert.ToSingle(txtMin.Text, NumberFormatInfo.InvariantInfo);
				float fMax = Convert.ToSingle(txtMax.Text, NumberFormatInfo.InvariantInfo);
				float fInc = Convert.ToSingle(txtInc.Text, NumberFormatInfo.InvariantInfo);
				ushort uiTime = Convert.ToUInt16(txtTime.Text);
				// Max must be strictly above min, so min 0 with max 0 is rejected, while an
				// increment of 0 passes.
				if (fMax > fMin && uiTime >=0 && fInc >=0)
				{
					RampBlockWce.Types type = (RampBlockWce.Types)cmbType.SelectedItem;
					switch(type)
					{
						case RampBlockWce.Types.RAMP_16s:
							// Text that passed the float parse can still fail here, e.g. 1.5 or
							// 40000, throwing into the catch before any block field is written.
							short sMin = Convert.ToInt16(txtMin.Text);
							short sMax = Convert.ToInt16(txtMax.Text);
							short sInc = Convert.ToInt16(txtInc.Text);
							m_block.Type = type;
							m_block.MinValue16s = sMin;
							m_block.MaxValue16s = sMax;
							m_block.IncValue16s = sInc;
							break;
						case RampBlockWce.Types.RAMP_16u:
							ushort uMin = Convert.ToUInt16(txtMin.Text);
							ushort uMax = Convert.ToUInt16(txtMax.Text);
							ushort uInc = Convert.ToUInt16(txtInc.Text);
							m_block.Type = type;
							m_block.MinValue16u = uMin;
							m_block.MaxValue16u = uMax;
							m_block.IncValue16u = uInc;
							break;
						case RampBlockWce.Types.RAMP_F:
							m_block.Type = type;
							m_block.MinValueFloat = fMin;
							m_block.MaxValueFloat = fMax;
							m_block.IncValueFloat = fInc;
							break;
						default:
							m_block.Type = type;
							break;
					}
					// Ramp time is written for every type, after the type-specific fields.
					m_block.RampTime = uiTime;
					this.DialogResult = System.Windows.Forms.DialogResult.OK;
				}
				else 
				{
					System.Windows.Forms.MessageBox.Show(App.Resources.GetString("MESSAGE_RAMP_BADRAMP"), App.Resources.GetString("MESSAGE_CAPTION_CODEBLOCK"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
					// None keeps the dialog open so the user can correct the values.
					this.DialogResult = System.Windows.Forms.DialogResult.None;
				}
			}
			catch 
			{
				// Any parse or overflow failure, including an empty box, ends here with the same
				// message as a failed range check.
				System.Windows.Forms.MessageBox.Show(App.Resources.GetString("MESSAGE_RAMP_BADRAMP"), App.Resources.GetString("MESSAGE_CAPTION_CODEBLOCK"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
				this.DialogResult = System.Windows.Forms.DialogResult.None;
			}

		}
	}
}
