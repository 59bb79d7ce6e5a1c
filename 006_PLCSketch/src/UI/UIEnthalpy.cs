/*
 * Dialog for editing an EnthalpyBlock. The constructor fills an altitude list and the two enable
 * checkboxes from the block. A paint handler draws a frame around the checkboxes, and the OK click
 * writes the chosen value and the checkbox states back to the block.
 */
using System;
using System.ComponentModel;
using System.Text;
using System.Drawing;
using System.Windows.Forms;
using RalroVio.Controls;

namespace PLCSketch.UI
{
	public class UIEnthalpy : UICodeBlockBase
	{
		EnthalpyBlock m_block;
		private Label label4;
		private SelectBox cmbH;
		private Checker chk2;
		private Checker chk1;
		private Label label2;
		private IContainer components;

		public UIEnthalpy()
		{
			InitializeComponent();
		}

		public UIEnthalpy(EnthalpyBlock block, FBDProgram program)
			: base(block, program)
		{
			this.Paint += new PaintEventHandler(UIEnthalpy_Paint);
			m_block = block;
			InitializeComponent();
			// Items run from -200 to 1950 metres in steps of 50. Each stores (101325 - m·i)·8,
			// truncated; for example, i=100 stores 803230, shown as 100403.
			double m = 9.211363636363636;
			for (int i = -200; i < 2000; i += 50)
				{
					int h = (int)((101325.0 - m * i) * 8.0);
					cmbH.AddItem(h,string.Format("{0} m (P={1} kPa)",i,h/8));
				}
			// Matches block.H against the stored scaled values, not against the metres.
			cmbH.SelectedItem = block.H;
			// Verifica i CheckBox
			Pin p1 = m_block.GetPin("E");
			Pin p2 = m_block.GetPin("EO");
			// A checkbox can be changed only while its pin is unconnected.
			chk1.Enabled = !p1.Connected;
			chk2.Enabled = !p2.Connected;
			chk2.Checked = m_block.EnableOut;
			chk1.Checked = m_block.Enable;
		}

		void UIEnthalpy_Paint(object sender, PaintEventArgs e)
		{
			// The frame spans cmbH's width and both checkboxes' height, plus a small margin.
			Rectangle r = new Rectangle(cmbH.Left, chk1.Top - 2,
				cmbH.Width, chk2.Bottom - chk1.Top + 5);
			using (Pen p = new Pen(cmbH.BorderColor))
				e.Graphics.DrawRectangle(p, r);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
				components.Dispose();
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(UIEnthalpy));
			this.label4 = new Label();
			this.cmbH = new SelectBox();
			this.chk2 = new Checker();
			this.chk1 = new Checker();
			this.label2 = new Label();
			this.SuspendLayout();
			// txtName
			this.txtName.Name = "txtName";
			this.help.SetShowHelp(this.txtName, (bool)resources.GetObject("txtName.ShowHelp"));
			// txtRemark
			this.txtRemark.Name = "txtRemark";
			this.help.SetShowHelp(this.txtRemark, (bool)resources.GetObject("txtRemark.ShowHelp"));
			// btnOK
			this.btnOK.Name = "btnOK";
			this.help.SetShowHelp(this.btnOK, (bool)resources.GetObject("btnOK.ShowHelp"));
			this.btnOK.TabIndex = (int)resources.GetObject("btnOK.TabIndex");
			this.btnOK.Click += new EventHandler(this.btnOK_Click);
			// btnCancel
			this.btnCancel.Name = "btnCancel";
			this.help.SetShowHelp(this.btnCancel, (bool)resources.GetObject("btnCancel.ShowHelp"));
			this.btnCancel.TabIndex = (int)resources.GetObject("btnCancel.TabIndex");
			// chkShowRemark
			this.chkShowRemark.Name = "chkShowRemark";
			this.help.SetShowHelp(this.chkShowRemark, (bool)resources.GetObject("chkShowRemark.ShowHelp"));
			// btnSetpoints
			this.btnSetpoints.Name = "btnSetpoints";
			this.help.SetShowHelp(this.btnSetpoints, (bool)resources.GetObject("btnSetpoints.ShowHelp"));
			// label4
			this.label4.AccessibleDescription = resources.GetString("label4.AccessibleDescription");
			this.label4.AccessibleName = resources.GetString("label4.AccessibleName");
			this.label4.Anchor = (AnchorStyles)resources.GetObject("label4.Anchor");
			this.label4.AutoSize = (bool)resources.GetObject("label4.AutoSize");
			this.label4.Dock = (DockStyle)resources.GetObject("label4.Dock");
			this.label4.Enabled = (bool)resources.GetObject("label4.Enabled");
			this.label4.Font = (Font)resources.GetObject("label4.Font");
			this.help.SetHelpKeyword(this.label4, resources.GetString("label4.HelpKeyword"));
			this.help.SetHelpNavigator(this.label4, (HelpNavigator)resources.GetObject("label4.HelpNavigator"));
			this.help.SetHelpString(this.label4, resources.GetString("label4.HelpString"));
			this.label4.Image = (Image)resources.GetObject("label4.Image");
			this.label4.ImageAlign = (ContentAlignment)resources.GetObject("label4.ImageAlign");
			this.label4.ImageIndex = (int)resources.GetObject("label4.ImageIndex");
			this.label4.ImeMode = (ImeMode)resources.GetObject("label4.ImeMode");
			this.label4.Location = (Point)resources.GetObject("label4.Location");
			this.label4.Name = "label4";
			this.label4.RightToLeft = (RightToLeft)resources.GetObject("label4.RightToLeft");
			this.help.SetShowHelp(this.label4, (bool)resources.GetObject("label4.ShowHelp"));
			this.label4.Size = (Size)resources.GetObject("label4.Size");
			this.label4.TabIndex = (int)resources.GetObject("label4.TabIndex");
			this.label4.Text = resources.GetString("label4.Text");
			this.label4.TextAlign = (ContentAlignment)resources.GetObject("label4.TextAlign");
			this.tlt.SetToolTip(this.label4, resources.GetString("label4.ToolTip"));
			this.label4.Visible = (bool)resources.GetObject("label4.Visible");
			// cmbH
			this.cmbH.AccessibleDescription = resources.GetString("cmbH.AccessibleDescription");
			this.cmbH.AccessibleName = resources.GetString("cmbH.AccessibleName");
			this.cmbH.Anchor = (AnchorStyles)resources.GetObject("cmbH.Anchor");
			this.cmbH.AutoScroll = (bool)resources.GetObject("cmbH.AutoScroll");
			this.cmbH.AutoScrollMargin = (Size)resources.GetObject("cmbH.AutoScrollMargin");
			this.cmbH.AutoScrollMinSize = (Size)resources.GetObject("cmbH.AutoScrollMinSize");
			this.cmbH.BackBorderColor = Color.Black;
			this.cmbH.BackColor = SystemColors.Window;
			this.cmbH.BackEndColor = Color.White;
			this.cmbH.BackgroundImage = (Image)resources.GetObject("cmbH.BackgroundImage");
			this.cmbH.BackStartColor = Color.CornflowerBlue;
			this.cmbH.BorderColor = SystemColors.AppWorkspace;
			this.cmbH.ButtonBorderColor = SystemColors.AppWorkspace;
			this.cmbH.ButtonEndColor = Color.LightBlue;
			this.cmbH.ButtonStartColor = Color.Navy;
			this.cmbH.Dock = (DockStyle)resources.GetObject("cmbH.Dock");
			this.cmbH.DrawBorder = true;
			this.cmbH.Enabled = (bool)resources.GetObject("cmbH.Enabled");
			this.cmbH.Font = (Font)resources.GetObject("cmbH.Font");
			this.cmbH.ForeColor = SystemColors.WindowText;
			this.help.SetHelpKeyword(this.cmbH, resources.GetString("cmbH.HelpKeyword"));
			this.help.SetHelpNavigator(this.cmbH, (HelpNavigator)resources.GetObject("cmbH.HelpNavigator"));
			this.help.SetHelpString(this.cmbH, resources.GetString("cmbH.HelpString"));
			this.cmbH.ImeMode = (ImeMode)resources.GetObject("cmbH.ImeMode");
			this.cmbH.Location = (Point)resources.GetObject("cmbH.Location");
			this.cmbH.MaxItems = 8;
			this.cmbH.Name = "cmbH";
			this.cmbH.Radius = 0;
			this.cmbH.RightToLeft = (RightToLeft)resources.GetObject("cmbH.RightToLeft");
			this.cmbH.SelectedIndex = -1;
			this.cmbH.SelectedItem = null;
			this.help.SetShowHelp(this.cmbH, (bool)resources.GetObject("cmbH.ShowHelp"));
			this.cmbH.Size = (Size)resources.GetObject("cmbH.Size");
			this.cmbH.TabIndex = (int)resources.GetObject("cmbH.TabIndex");
			this.tlt.SetToolTip(this.cmbH, resources.GetString("cmbH.ToolTip"));
			this.cmbH.Visible = (bool)resources.GetObject("cmbH.Visible");
			// chk2
			this.chk2.AccessibleDescription = resources.GetString("chk2.AccessibleDescription");
			this.chk2.AccessibleName = resources.GetString("chk2.AccessibleName");
			this.chk2.Anchor = (AnchorStyles)resources.GetObject("chk2.Anchor");
			this.chk2.AutoScroll = (bool)resources.GetObject("chk2.AutoScroll");
			this.chk2.AutoScrollMargin = (Size)resources.GetObject("chk2.AutoScrollMargin");
			this.chk2.AutoScrollMinSize = (Size)resources.GetObject("chk2.AutoScrollMinSize");
			this.chk2.BackgroundImage = (Image)resources.GetObject("chk2.BackgroundImage");
			this.chk2.BorderColor = Color.FromArgb(224, 224, 224);
			this.chk2.Caption = "Utilizza abilitazione di uscita";
			this.chk2.Checked = false;
			this.chk2.CheckerColor = SystemColors.WindowText;
			this.chk2.Dock = (DockStyle)resources.GetObject("chk2.Dock");
			this.chk2.Enabled = (bool)resources.GetObject("chk2.Enabled");
			this.chk2.Font = (Font)resources.GetObject("chk2.Font");
			this.chk2.ForeColor = SystemColors.WindowText;
			this.help.SetHelpKeyword(this.chk2, resources.GetString("chk2.HelpKeyword"));
			this.help.SetHelpNavigator(this.chk2, (HelpNavigator)resources.GetObject("chk2.HelpNavigator"));
			this.help.SetHelpString(this.chk2, resources.GetString("chk2.HelpString"));
			this.chk2.ImeMode = (ImeMode)resources.GetObject("chk2.ImeMode");
			this.chk2.Location = (Point)resources.GetObject("chk2.Location");
			this.chk2.Name = "chk2";
			this.chk2.RightToLeft = (RightToLeft)resources.GetObject("chk2.RightToLeft");
			this.help.SetShowHelp(this.chk2, (bool)resources.GetObject("chk2.ShowHelp"));
			this.chk2.Size = (Size)resources.GetObject("chk2.Size");
			this.chk2.TabIndex = (int)resources.GetObject("chk2.TabIndex");
			this.tlt.SetToolTip(this.chk2, resources.GetString("chk2.ToolTip"));
			this.chk2.Visible = (bool)resources.GetObject("chk2.Visible");
			// chk1
			this.chk1.AccessibleDescription = resources.GetString("chk1.AccessibleDescription");
			this.chk1.AccessibleName = resources.GetString("chk1.AccessibleName");
			this.chk1.Anchor = (AnchorStyles)resources.GetObject("chk1.Anchor");
			this.chk1.AutoScroll = (bool)resources.GetObject("chk1.AutoScroll");
			this.chk1.AutoScrollMargin = (Size)resources.GetObject("chk1.AutoScrollMargin");
			this.chk1.AutoScrollMinSize = (Size)resources.GetObject("chk1.AutoScrollMinSize");
			this.chk1.BackgroundImage = (Image)resources.GetObject("chk1.BackgroundImage");
			this.chk1.BorderColor = Color.FromArgb(224, 224, 224);
			this.chk1.Caption = "Utilizza Abilitazione";
			this.chk1.Checked = false;
			this.chk1.CheckerColor = SystemColors.WindowText;
			this.chk1.Dock = (DockStyle)resources.GetObject("chk1.Dock");
			this.chk1.Enabled = (bool)resources.GetObject("chk1.Enabled");
			this.chk1.Font = (Font)resources.GetObject("chk1.Font");
			this.chk1.ForeColor = SystemColors.WindowText;
			this.help.SetHelpKeyword(this.chk1, resources.GetString("chk1.HelpKeyword"));
			this.help.SetHelpNavigator(this.chk1, (HelpNavigator)resources.GetObject("chk1.HelpNavigator"));
			this.help.SetHelpString(this.chk1, resources.GetString("chk1.HelpString"));
			this.chk1.ImeMode = (ImeMode)resources.GetObject("chk1.ImeMode");
			this.chk1.Location = (Point)resources.GetObject("chk1.Location");
			this.chk1.Name = "chk1";
			this.chk1.RightToLeft = (RightToLeft)resources.GetObject("chk1.RightToLeft");
			this.help.SetShowHelp(this.chk1, (bool)resources.GetObject("chk1.ShowHelp"));
			this.chk1.Size = (Size)resources.GetObject("chk1.Size");
			this.chk1.TabIndex = (int)resources.GetObject("chk1.TabIndex");
			this.tlt.SetToolTip(this.chk1, resources.GetString("chk1.ToolTip"));
			this.chk1.Visible = (bool)resources.GetObject("chk1.Visible");
			// label2
			this.label2.AccessibleDescription = resources.GetString("label2.AccessibleDescription");
			this.label2.AccessibleName = resources.GetString("label2.AccessibleName");
			this.label2.Anchor = (AnchorStyles)resources.GetObject("label2.Anchor");
			this.label2.AutoSize = (bool)resources.GetObject("label2.AutoSize");
			this.label2.Dock = (DockStyle)resources.GetObject("label2.Dock");
			this.label2.Enabled = (bool)resources.GetObject("label2.Enabled");
			this.label2.Font = (Font)resources.GetObject("label2.Font");
			this.help.SetHelpKeyword(this.label2, resources.GetString("label2.HelpKeyword"));
			this.help.SetHelpNavigator(this.label2, (HelpNavigator)resources.GetObject("label2.HelpNavigator"));
			this.help.SetHelpString(this.label2, resources.GetString("label2.HelpString"));
			this.label2.Image = (Image)resources.GetObject("label2.Image");
			this.label2.ImageAlign = (ContentAlignment)resources.GetObject("label2.ImageAlign");
			this.label2.ImageIndex = (int)resources.GetObject("label2.ImageIndex");
			this.label2.ImeMode = (ImeMode)resources.GetObject("label2.ImeMode");
			this.label2.Location = (Point)resources.GetObject("label2.Location");
			this.label2.Name = "label2";
			this.label2.RightToLeft = (RightToLeft)resources.GetObject("label2.RightToLeft");
			this.help.SetShowHelp(this.label2, (bool)resources.GetObject("label2.ShowHelp"));
			this.label2.Size = (Size)resources.GetObject("label2.Size");
			this.label2.TabIndex = (int)resources.GetObject("label2.TabIndex");
			this.label2.Text = resources.GetString("label2.Text");
			this.label2.TextAlign = (ContentAlignment)resources.GetObject("label2.TextAlign");
			this.tlt.SetToolTip(this.label2, resources.GetString("label2.ToolTip"));
			this.label2.Visible = (bool)resources.GetObject("label2.Visible");
			// UIEnthalpy
			this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
			this.AccessibleName = resources.GetString("$this.AccessibleName");
			this.AutoScaleBaseSize = (Size)resources.GetObject("$this.AutoScaleBaseSize");
			this.AutoScroll = (bool)resources.GetObject("$this.AutoScroll");
			this.AutoScrollMargin = (Size)resources.GetObject("$this.AutoScrollMargin");
			this.AutoScrollMinSize = (Size)resources.GetObject("$this.AutoScrollMinSize");
			this.BackgroundImage = (Image)resources.GetObject("$this.BackgroundImage");
			this.ClientSize = (Size)resources.GetObject("$this.ClientSize");
			this.Controls.Add(this.chk2);
			this.Controls.Add(this.chk1);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.cmbH);
			this.Enabled = (bool)resources.GetObject("$this.Enabled");
			this.Font = (Font)resources.GetObject("$this.Font");
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, (HelpNavigator)resources.GetObject("$this.HelpNavigator"));
			this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
			this.Icon = (Icon)resources.GetObject("$this.Icon");
			this.ImeMode = (ImeMode)resources.GetObject("$this.ImeMode");
			this.Location = (Point)resources.GetObject("$this.Location");
			this.MaximumSize = (Size)resources.GetObject("$this.MaximumSize");
			this.MinimumSize = (Size)resources.GetObject("$this.MinimumSize");
			this.Name = "UIEnthalpy";
			this.RightToLeft = (RightToLeft)resources.GetObject("$this.RightToLeft");
			this.help.SetShowHelp(this, (bool)resources.GetObject("$this.ShowHelp"));
			this.StartPosition = (FormStartPosition)resources.GetObject("$this.StartPosition");
			this.Text = resources.GetString("$this.Text");
			this.tlt.SetToolTip(this, resources.GetString("$this.ToolTip"));
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.Controls.SetChildIndex(this.cmbH, 0);
			this.Controls.SetChildIndex(this.label4, 0);
			this.Controls.SetChildIndex(this.label2, 0);
			this.Controls.SetChildIndex(this.chk1, 0);
			this.Controls.SetChildIndex(this.chk2, 0);
			this.ResumeLayout(false);
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			// Saves the scaled value, the same form the constructor matched against H.
			m_block.H = (int) cmbH.SelectedItem;
			m_block.Enable = chk1.Checked;
			m_block.EnableOut = chk2.Checked;
		}
	}
}
