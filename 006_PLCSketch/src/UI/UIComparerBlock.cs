/*
 * Edits a comparer block's settings in a dialog. The constructor fills the type list, copies the
 * block's Result, Enable and Type into the controls, and locks each control whose pins are already
 * connected. The Paint handler frames the two checkboxes, and the OK handler writes the control
 * values back to the block. InitializeComponent must run before any control is used.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using RalroVio.Controls;

namespace PLCSketch.UI {
	/// <summary>
	/// Settings dialog for a comparer block.
	/// </summary>
	public class UIComparerBlock : PLCSketch.UICodeBlockBase {
		private ComparerBlock m_block;
		private System.Windows.Forms.Label label2;
		private RalroVio.Controls.Checker chk1;
		private RalroVio.Controls.Checker chk2;
		private System.Windows.Forms.Label label1;
		private RalroVio.Controls.SelectBox cmbType;
		private System.ComponentModel.IContainer components;

		public UIComparerBlock() {
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		public UIComparerBlock(ComparerBlock block, FBDProgram program) : base(block, program) {
			m_block = block;
			InitializeComponent();

			// Each type value is paired with its label from TypeStrings, using indices 1 through
			// 6.
			cmbType.AddItem(Pin.Types.BOOL, Pin.TypeStrings[1]);
			cmbType.AddItem(Pin.Types.SINT, Pin.TypeStrings[2]);
			cmbType.AddItem(Pin.Types.INT, Pin.TypeStrings[3]);
			cmbType.AddItem(Pin.Types.DINT, Pin.TypeStrings[4]);
			cmbType.AddItem(Pin.Types.REAL, Pin.TypeStrings[5]);
			cmbType.AddItem(Pin.Types.LREAL, Pin.TypeStrings[6]);

			this.Paint += new PaintEventHandler(UILogicGate_Paint);

			chk1.Checked = m_block.Result;
			chk2.Checked = m_block.Enable;
			Pin pin1 = (Pin)m_block.Pins[0];
			Pin pin2 = (Pin)m_block.Pins[1];
			Pin pinAB = m_block.GetPin("A-B");
			Pin pinE = m_block.GetPin("E");

			// A connected pin locks its option. The type can change only while both inputs and the
			// A-B output are all unconnected.
			chk1.Enabled = !pinAB.Connected;
			chk2.Enabled = !pinE.Connected;
			cmbType.Enabled = !pin1.Connected && !pin2.Connected && !pinAB.Connected;
			// This selection is set after the items are added, so the block's type can match an
			// entry.
			cmbType.SelectedItem = m_block.Type;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing) {
			if (disposing && (components != null))
				components.Dispose();

			base.Dispose(disposing);
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(UIComparerBlock));
			this.label2 = new System.Windows.Forms.Label();
			this.chk1 = new RalroVio.Controls.Checker();
			this.chk2 = new RalroVio.Controls.Checker();
			this.label1 = new System.Windows.Forms.Label();
			this.cmbType = new RalroVio.Controls.SelectBox();
			this.SuspendLayout();
			// 
			// txtName
			// 
			((System.Windows.Forms.Control)(this.txtName)).Name = "txtName";
			this.help.SetShowHelp((System.Windows.Forms.Control)(this.txtName), ((bool)(resources.GetObject("txtName.ShowHelp"))));
			// 
			// txtRemark
			// 
			((System.Windows.Forms.Control)(this.txtRemark)).Name = "txtRemark";
			this.help.SetShowHelp((System.Windows.Forms.Control)(this.txtRemark), ((bool)(resources.GetObject("txtRemark.ShowHelp"))));
			// 
			// btnOK
			// 
			((System.Windows.Forms.Control)(this.btnOK)).Name = "btnOK";
			this.help.SetShowHelp((System.Windows.Forms.Control)(this.btnOK), ((bool)(resources.GetObject("btnOK.ShowHelp"))));
			((System.Windows.Forms.Control)(this.btnOK)).TabIndex = ((int)(resources.GetObject("btnOK.TabIndex")));
			((System.Windows.Forms.Control)(this.btnOK)).Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			((System.Windows.Forms.Control)(this.btnCancel)).Name = "btnCancel";
			this.help.SetShowHelp((System.Windows.Forms.Control)(this.btnCancel), ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
			((System.Windows.Forms.Control)(this.btnCancel)).TabIndex = ((int)(resources.GetObject("btnCancel.TabIndex")));
			// 
			// chkShowRemark
			// 
			((System.Windows.Forms.Control)(this.chkShowRemark)).Name = "chkShowRemark";
			this.help.SetShowHelp((System.Windows.Forms.Control)(this.chkShowRemark), ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
			// 
			// btnSetpoints
			// 
			((System.Windows.Forms.Control)(this.btnSetpoints)).Name = "btnSetpoints";
			this.help.SetShowHelp((System.Windows.Forms.Control)(this.btnSetpoints), ((bool)(resources.GetObject("btnSetpoints.ShowHelp"))));
			// 
			// label2
			// 
			this.label2.AccessibleDescription = resources.GetString("label2.AccessibleDescription");
			this.label2.AccessibleName = resources.GetString("label2.AccessibleName");
			this.label2.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("label2.Anchor")));
			this.label2.AutoSize = ((bool)(resources.GetObject("label2.AutoSize")));
			this.label2.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("label2.Dock")));
			this.label2.Enabled = ((bool)(resources.GetObject("label2.Enabled")));
			this.label2.Font = ((System.Drawing.Font)(resources.GetObject("label2.Font")));
			this.help.SetHelpKeyword(this.label2, resources.GetString("label2.HelpKeyword"));
			this.help.SetHelpNavigator(this.label2, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("label2.HelpNavigator"))));
			this.help.SetHelpString(this.label2, resources.GetString("label2.HelpString"));
			this.label2.Image = ((System.Drawing.Image)(resources.GetObject("label2.Image")));
			this.label2.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label2.ImageAlign")));
			this.label2.ImageIndex = ((int)(resources.GetObject("label2.ImageIndex")));
			this.label2.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("label2.ImeMode")));
			this.label2.Location = ((System.Drawing.Point)(resources.GetObject("label2.Location")));
			this.label2.Name = "label2";
			this.label2.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("label2.RightToLeft")));
			this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
			this.label2.Size = ((System.Drawing.Size)(resources.GetObject("label2.Size")));
			this.label2.TabIndex = ((int)(resources.GetObject("label2.TabIndex")));
			this.label2.Text = resources.GetString("label2.Text");
			this.label2.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label2.TextAlign")));
			this.tlt.SetToolTip(this.label2, resources.GetString("label2.ToolTip"));
			this.label2.Visible = ((bool)(resources.GetObject("label2.Visible")));
			// 
			// chk1
			// 
			((System.Windows.Forms.Control)(this.chk1)).AccessibleDescription = resources.GetString("chk1.AccessibleDescription");
			((System.Windows.Forms.Control)(this.chk1)).AccessibleName = resources.GetString("chk1.AccessibleName");
			((System.Windows.Forms.Control)(this.chk1)).Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("chk1.Anchor")));
			((System.Windows.Forms.ScrollableControl)(this.chk1)).AutoScroll = ((bool)(resources.GetObject("chk1.AutoScroll")));
			((System.Windows.Forms.ScrollableControl)(this.chk1)).AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("chk1.AutoScrollMargin")));
			((System.Windows.Forms.ScrollableControl)(this.chk1)).AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("chk1.AutoScrollMinSize")));
			((System.Windows.Forms.Control)(this.chk1)).BackgroundImage = ((System.Drawing.Image)(resources.GetObject("chk1.BackgroundImage")));
			this.chk1.BorderColor = System.Drawing.Color.FromArgb(((System.Byte)(224)), ((System.Byte)(224)), ((System.Byte)(224)));
			this.chk1.Caption = "Mostra il risultato (A-B)";
			this.chk1.Checked = false;
			this.chk1.CheckerColor = System.Drawing.SystemColors.WindowText;
			((System.Windows.Forms.Control)(this.chk1)).Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("chk1.Dock")));
			((System.Windows.Forms.Control)(this.chk1)).Enabled = ((bool)(resources.GetObject("chk1.Enabled")));
			((System.Windows.Forms.Control)(this.chk1)).Font = ((System.Drawing.Font)(resources.GetObject("chk1.Font")));
			((System.Windows.Forms.Control)(this.chk1)).ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword((System.Windows.Forms.Control)(this.chk1), resources.GetString("chk1.HelpKeyword"));
			this.help.SetHelpNavigator((System.Windows.Forms.Control)(this.chk1), ((System.Windows.Forms.HelpNavigator)(resources.GetObject("chk1.HelpNavigator"))));
			this.help.SetHelpString((System.Windows.Forms.Control)(this.chk1), resources.GetString("chk1.HelpString"));
			((System.Windows.Forms.Control)(this.chk1)).ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("chk1.ImeMode")));
			((System.Windows.Forms.Control)(this.chk1)).Location = ((System.Drawing.Point)(resources.GetObject("chk1.Location")));
			((System.Windows.Forms.Control)(this.chk1)).Name = "chk1";
			((System.Windows.Forms.Control)(this.chk1)).RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("chk1.RightToLeft")));
			this.help.SetShowHelp((System.Windows.Forms.Control)(this.chk1), ((bool)(resources.GetObject("chk1.ShowHelp"))));
			((System.Windows.Forms.Control)(this.chk1)).Size = ((System.Drawing.Size)(resources.GetObject("chk1.Size")));
			((System.Windows.Forms.Control)(this.chk1)).TabIndex = ((int)(resources.GetObject("chk1.TabIndex")));
			this.chk1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.tlt.SetToolTip(this.chk1, resources.GetString("chk1.ToolTip"));
			((System.Windows.Forms.Control)(this.chk1)).Visible = ((bool)(resources.GetObject("chk1.Visible")));
			// 
			// chk2
			// 
			((System.Windows.Forms.Control)(this.chk2)).AccessibleDescription = resources.GetString("chk2.AccessibleDescription");
			((System.Windows.Forms.Control)(this.chk2)).AccessibleName = resources.GetString("chk2.AccessibleName");
			((System.Windows.Forms.Control)(this.chk2)).Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("chk2.Anchor")));
			((System.Windows.Forms.ScrollableControl)(this.chk2)).AutoScroll = ((bool)(resources.GetObject("chk2.AutoScroll")));
			((System.Windows.Forms.ScrollableControl)(this.chk2)).AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("chk2.AutoScrollMargin")));
			((System.Windows.Forms.ScrollableControl)(this.chk2)).AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("chk2.AutoScrollMinSize")));
			((System.Windows.Forms.Control)(this.chk2)).BackgroundImage = ((System.Drawing.Image)(resources.GetObject("chk2.BackgroundImage")));
			this.chk2.BorderColor = System.Drawing.Color.FromArgb(((System.Byte)(224)), ((System.Byte)(224)), ((System.Byte)(224)));
			this.chk2.Caption = "Utilizza abilitazione";
			this.chk2.Checked = false;
			this.chk2.CheckerColor = System.Drawing.SystemColors.WindowText;
			((System.Windows.Forms.Control)(this.chk2)).Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("chk2.Dock")));
			((System.Windows.Forms.Control)(this.chk2)).Enabled = ((bool)(resources.GetObject("chk2.Enabled")));
			((System.Windows.Forms.Control)(this.chk2)).Font = ((System.Drawing.Font)(resources.GetObject("chk2.Font")));
			((System.Windows.Forms.Control)(this.chk2)).ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword((System.Windows.Forms.Control)(this.chk2), resources.GetString("chk2.HelpKeyword"));
			this.help.SetHelpNavigator((System.Windows.Forms.Control)(this.chk2), ((System.Windows.Forms.HelpNavigator)(resources.GetObject("chk2.HelpNavigator"))));
			this.help.SetHelpString((System.Windows.Forms.Control)(this.chk2), resources.GetString("chk2.HelpString"));
			((System.Windows.Forms.Control)(this.chk2)).ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("chk2.ImeMode")));
			((System.Windows.Forms.Control)(this.chk2)).Location = ((System.Drawing.Point)(resources.GetObject("chk2.Location")));
			((System.Windows.Forms.Control)(this.chk2)).Name = "chk2";
			((System.Windows.Forms.Control)(this.chk2)).RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("chk2.RightToLeft")));
			this.help.SetShowHelp((System.Windows.Forms.Control)(this.chk2), ((bool)(resources.GetObject("chk2.ShowHelp"))));
			((System.Windows.Forms.Control)(this.chk2)).Size = ((System.Drawing.Size)(resources.GetObject("chk2.Size")));
			((System.Windows.Forms.Control)(this.chk2)).TabIndex = ((int)(resources.GetObject("chk2.TabIndex")));
			this.chk2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.tlt.SetToolTip(this.chk2, resources.GetString("chk2.ToolTip"));
			((System.Windows.Forms.Control)(this.chk2)).Visible = ((bool)(resources.GetObject("chk2.Visible")));
			// 
			// label1
			// 
			this.label1.AccessibleDescription = resources.GetString("label1.AccessibleDescription");
			this.label1.AccessibleName = resources.GetString("label1.AccessibleName");
			this.label1.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("label1.Anchor")));
			this.label1.AutoSize = ((bool)(resources.GetObject("label1.AutoSize")));
			this.label1.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("label1.Dock")));
			this.label1.Enabled = ((bool)(resources.GetObject("label1.Enabled")));
			this.label1.Font = ((System.Drawing.Font)(resources.GetObject("label1.Font")));
			this.help.SetHelpKeyword(this.label1, resources.GetString("label1.HelpKeyword"));
			this.help.SetHelpNavigator(this.label1, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("label1.HelpNavigator"))));
			this.help.SetHelpString(this.label1, resources.GetString("label1.HelpString"));
			this.label1.Image = ((System.Drawing.Image)(resources.GetObject("label1.Image")));
			this.label1.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label1.ImageAlign")));
			this.label1.ImageIndex = ((int)(resources.GetObject("label1.ImageIndex")));
			this.label1.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("label1.ImeMode")));
			this.label1.Location = ((System.Drawing.Point)(resources.GetObject("label1.Location")));
			this.label1.Name = "label1";
			this.label1.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("label1.RightToLeft")));
			this.help.SetShowHelp(this.label1, ((bool)(resources.GetObject("label1.ShowHelp"))));
			this.label1.Size = ((System.Drawing.Size)(resources.GetObject("label1.Size")));
			this.label1.TabIndex = ((int)(resources.GetObject("label1.TabIndex")));
			this.label1.Text = resources.GetString("label1.Text");
			this.label1.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label1.TextAlign")));
			this.tlt.SetToolTip(this.label1, resources.GetString("label1.ToolTip"));
			this.label1.Visible = ((bool)(resources.GetObject("label1.Visible")));
			// 
			// cmbType
			// 
			((System.Windows.Forms.Control)(this.cmbType)).AccessibleDescription = resources.GetString("cmbType.AccessibleDescription");
			((System.Windows.Forms.Control)(this.cmbType)).AccessibleName = resources.GetString("cmbType.AccessibleName");
			((System.Windows.Forms.Control)(this.cmbType)).Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("cmbType.Anchor")));
			((System.Windows.Forms.ScrollableControl)(this.cmbType)).AutoScroll = ((bool)(resources.GetObject("cmbType.AutoScroll")));
			((System.Windows.Forms.ScrollableControl)(this.cmbType)).AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("cmbType.AutoScrollMargin")));
			((System.Windows.Forms.ScrollableControl)(this.cmbType)).AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("cmbType.AutoScrollMinSize")));
			this.cmbType.BackBorderColor = System.Drawing.Color.Black;
			((System.Windows.Forms.Control)(this.cmbType)).BackColor = System.Drawing.SystemColors.Window;
			this.cmbType.BackEndColor = System.Drawing.Color.White;
			((System.Windows.Forms.Control)(this.cmbType)).BackgroundImage = ((System.Drawing.Image)(resources.GetObject("cmbType.BackgroundImage")));
			this.cmbType.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbType.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbType.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbType.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbType.ButtonStartColor = System.Drawing.Color.Navy;
			((System.Windows.Forms.Control)(this.cmbType)).Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("cmbType.Dock")));
			this.cmbType.DrawBorder = true;
			((System.Windows.Forms.Control)(this.cmbType)).Enabled = ((bool)(resources.GetObject("cmbType.Enabled")));
			((System.Windows.Forms.Control)(this.cmbType)).Font = ((System.Drawing.Font)(resources.GetObject("cmbType.Font")));
			((System.Windows.Forms.Control)(this.cmbType)).ForeColor = System.Drawing.SystemColors.WindowText;
			this.help.SetHelpKeyword((System.Windows.Forms.Control)(this.cmbType), resources.GetString("cmbType.HelpKeyword"));
			this.help.SetHelpNavigator((System.Windows.Forms.Control)(this.cmbType), ((System.Windows.Forms.HelpNavigator)(resources.GetObject("cmbType.HelpNavigator"))));
			this.help.SetHelpString((System.Windows.Forms.Control)(this.cmbType), resources.GetString("cmbType.HelpString"));
			((System.Windows.Forms.Control)(this.cmbType)).ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("cmbType.ImeMode")));
			((System.Windows.Forms.Control)(this.cmbType)).Location = ((System.Drawing.Point)(resources.GetObject("cmbType.Location")));
			this.cmbType.MaxItems = 8;
			((System.Windows.Forms.Control)(this.cmbType)).Name = "cmbType";
			this.cmbType.Radius = 0;
			((System.Windows.Forms.Control)(this.cmbType)).RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("cmbType.RightToLeft")));
			this.cmbType.SelectedIndex = -1;
			this.cmbType.SelectedItem = null;
			this.help.SetShowHelp((System.Windows.Forms.Control)(this.cmbType), ((bool)(resources.GetObject("cmbType.ShowHelp"))));
			((System.Windows.Forms.Control)(this.cmbType)).Size = ((System.Drawing.Size)(resources.GetObject("cmbType.Size")));
			((System.Windows.Forms.Control)(this.cmbType)).TabIndex = ((int)(resources.GetObject("cmbType.TabIndex")));
			this.tlt.SetToolTip((System.Windows.Forms.Control)(this.cmbType), resources.GetString("cmbType.ToolTip"));
			((System.Windows.Forms.Control)(this.cmbType)).Visible = ((bool)(resources.GetObject("cmbType.Visible")));
			// 
			// $this
			// 
			this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
			this.AccessibleName = resources.GetString("$this.AccessibleName");
			this.AutoScaleBaseSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScaleBaseSize")));
			this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
			this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
			this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
			this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
			this.ClientSize = ((System.Drawing.Size)(resources.GetObject("$this.ClientSize")));
			this.Controls.Add(this.label1);
			this.Controls.Add(this.cmbType);
			this.Controls.Add(this.chk2);
			this.Controls.Add(this.chk1);
			this.Controls.Add(this.label2);
			this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
			this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
			this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
			this.MaximumSize = ((System.Drawing.Size)(resources.GetObject("$this.MaximumSize")));
			this.MinimumSize = ((System.Drawing.Size)(resources.GetObject("$this.MinimumSize")));
			this.Name = "UIComparer";
			this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
			this.help.SetShowHelp((System.Windows.Forms.Control)(this), ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
			this.Text = resources.GetString("$this.Text");
			this.tlt.SetToolTip(this, resources.GetString("$this.ToolTip"));
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.Controls.SetChildIndex(this.label2, 0);
			this.Controls.SetChildIndex(this.chk1, 0);
			this.Controls.SetChildIndex(this.chk2, 0);
			this.Controls.SetChildIndex(this.cmbType, 0);
			this.Controls.SetChildIndex(this.label1, 0);
			this.ResumeLayout(false);

		}
		#endregion

		#region Paint
		private void UILogicGate_Paint(object sender, PaintEventArgs e) {
			// The frame runs from 2 px above chk1 to 3 px below chk2, using cmbType's left edge
			// and width.
			Rectangle rect = new Rectangle(cmbType.Left, chk1.Top - 2, cmbType.Width, chk2.Bottom - chk1.Top + 5);
			using (Pen p = new Pen(cmbType.BorderColor)) {
				e.Graphics.DrawRectangle(p, rect);
			}
		}
		#endregion

		#region Event
		private void btnOK_Click(object sender, System.EventArgs e) {
			// The block changes only here, when OK is clicked.
			m_block.Result = chk1.Checked;
			m_block.Enable = chk2.Checked;
			m_block.Type = ((Pin.Types)cmbType.SelectedItem);
		}
		#endregion
	}
}
