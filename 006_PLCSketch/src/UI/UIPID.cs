/*
 * A property dialog for a PID block. The constructor fills the select boxes with fixed value/label
 * pairs, selects the block's current values, and sets each checkbox from its pin's Hide and
 * Connected flags. btnOK_Click writes the selections back to the block and its pins. The two
 * PostClick handlers keep dependent checkboxes in step while the dialog is open.
 * btnSetpoints_Click applies the loop time early so the setpoints dialog can use it, and rolls it
 * back unless that dialog returns OK.
 */
using System;
using RalroVio.Controls;

namespace PLCSketch.UI {
	/// <summary>
	/// Proprietà blocco PID
	/// </summary>
	public class UIPID : UICodeBlockBase	{
		/// <summary>
		/// Block being edited. Only the two-argument constructor assigns it, and every handler
		/// reads or writes the block through it.
		/// </summary>
		PIDBlock m_block; 
		private System.Windows.Forms.Label label2;
		private RalroVio.Controls.Checker chk1;
		private RalroVio.Controls.Checker chk2;
		private System.Windows.Forms.Label label4;
		private RalroVio.Controls.SelectBox cmbY;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label5;
		private RalroVio.Controls.SelectBox cmbXp;
		private RalroVio.Controls.SelectBox cmbEY;
		private RalroVio.Controls.Checker chk3;
		private RalroVio.Controls.Checker chk4;
		private System.Windows.Forms.Label label6;
		private RalroVio.Controls.SelectBox cmbTloop;
		private System.Windows.Forms.Label label7;
		private RalroVio.Controls.SelectBox cmbDerivate;
		private RalroVio.Controls.Checker chk5;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Builds the controls only, so m_block stays null and none of the loading steps of the
		/// other constructor run.
		/// </summary>
		public UIPID() {
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		/// <summary>
		/// InitializeComponent must run before the AddItem calls, because it is what creates the
		/// select boxes.
		/// </summary>
		public UIPID(PIDBlock block, FBDProgram program) : base(block, program) {
			m_block = block;
			InitializeComponent();

			cmbY.AddItem(Pin.Types.DigitalB, "Byte 0-255 (0-100%)");
			cmbY.AddItem(Pin.Types.DigitalW, "UShort 0-65535 (0-100%)");

			cmbEY.AddItem(false, App.Resources.GetString("STRING_BLOCK_PID_EIY0"));
			cmbEY.AddItem(true, App.Resources.GetString("STRING_BLOCK_PID_EIYMIN"));

			cmbXp.AddItem(false, App.Resources.GetString("STRING_BLOCK_PID_XPSIDE"));
			cmbXp.AddItem(true, App.Resources.GetString("STRING_BLOCK_PID_XPCENTRAL"));

			// Each stored value is one less than the count in its label, so 9 is shown as "10 PID
			// loop". The values are boxed as byte because btnOK_Click unboxes them with a (byte)
			// cast, and unboxing needs the exact type.
			cmbDerivate.AddItem((byte)0, "1 PID loop");
			cmbDerivate.AddItem((byte)1, "2 PID loop");
			cmbDerivate.AddItem((byte)2, "3 PID loop");
			cmbDerivate.AddItem((byte)9, "10 PID loop");
			cmbDerivate.AddItem((byte)14, "15 PID loop");
			cmbDerivate.AddItem((byte)19, "20 PID loop");
			cmbDerivate.AddItem((byte)24, "25 PID loop");
			cmbDerivate.AddItem((byte)29, "30 PID loop");
			cmbDerivate.SelectedItem = m_block.DerivateLoop;

			// The time base is at least 10, from 5 * 2. For example, a PLCCycle of 4 gives 20,
			// which takes the middle branch. A cycle of 20 or more gives 100 or more, which takes
			// the last branch.
			double timebase = 5 * Math.Max((int)m_block.PLCCycle(), 2);
			if (timebase < 10) {
				cmbTloop.AddItem(0, string.Format("{0:##0} ms", timebase * 1));
				cmbTloop.AddItem(1, string.Format("{0:##0} ms", timebase * 2));
				cmbTloop.AddItem(3, string.Format("{0:##0} ms", timebase * 4));
				cmbTloop.AddItem(4, string.Format("{0:##0} ms", timebase * 5));
				cmbTloop.AddItem(9, string.Format("{0:##0} ms", timebase * 10));
				cmbTloop.AddItem(14, string.Format("{0:##0} ms", timebase * 15));
				cmbTloop.AddItem(19, string.Format("{0:##0} ms", timebase * 20));
				cmbTloop.AddItem(24, string.Format("{0:##0} ms", timebase * 25));
				cmbTloop.AddItem(29, string.Format("{0:##0} ms", timebase * 30));
				cmbTloop.AddItem(39, string.Format("{0:##0} ms", timebase * 40));
				cmbTloop.AddItem(49, string.Format("{0:##0} ms", timebase * 50));
				cmbTloop.AddItem(99, string.Format("{0:##0.00} s", timebase * 100d / 1000));
				cmbTloop.AddItem(199, string.Format("{0:##0.00} s", timebase * 200d / 1000));
			} else if (timebase < 100) {
				// Item value v is labelled timebase * (v + 1). From factor 20 upward the label
				// switches to seconds. With a time base of 20, value 19 becomes 400 ms and is
				// shown as "0.40 s".
				cmbTloop.AddItem(0, string.Format("{0:##0} ms", timebase * 1));
				cmbTloop.AddItem(1, string.Format("{0:##0} ms", timebase * 2));
				cmbTloop.AddItem(3, string.Format("{0:##0} ms", timebase * 4));
				cmbTloop.AddItem(4, string.Format("{0:##0} ms", timebase * 5));
				cmbTloop.AddItem(9, string.Format("{0:##0} ms", timebase * 10));
				cmbTloop.AddItem(14, string.Format("{0:##0} ms", timebase * 15));
				cmbTloop.AddItem(19, string.Format("{0:##0.00} s", timebase * 20d / 1000));
				cmbTloop.AddItem(24, string.Format("{0:##0.00} s", timebase * 25d / 1000));
				cmbTloop.AddItem(29, string.Format("{0:##0.00} s", timebase * 30d / 1000));
				cmbTloop.AddItem(39, string.Format("{0:##0.00} s", timebase * 40d / 1000));
				cmbTloop.AddItem(49, string.Format("{0:##0.00} s", timebase * 50d / 1000));
				cmbTloop.AddItem(99, string.Format("{0:##0.00} s", timebase * 100d / 1000));
				cmbTloop.AddItem(199, string.Format("{0:##0.00} s", timebase * 200d / 1000));
			} else if (timebase >= 100) {
				// Every label here is in seconds. With a time base of 100, value 0 is shown as
				// "0.10 s" and value 199 as "20.00 s".
				cmbTloop.AddItem(0, string.Format("{0:##0.00} s", timebase * 1d / 1000));
				cmbTloop.AddItem(1, string.Format("{0:##0.00} s", timebase * 2d / 1000));
				cmbTloop.AddItem(3, string.Format("{0:##0.00} s", timebase * 4d / 1000));
				cmbTloop.AddItem(4, string.Format("{0:##0.00} s", timebase * 5d / 1000));
				cmbTloop.AddItem(9, string.Format("{0:##0.00} s", timebase * 10d / 1000));
				cmbTloop.AddItem(14, string.Format("{0:##0.00} s", timebase * 15d / 1000));
				cmbTloop.AddItem(19, string.Format("{0:##0.00} s", timebase * 20d / 1000));
				cmbTloop.AddItem(24, string.Format("{0:##0.00} s", timebase * 25d / 1000));
				cmbTloop.AddItem(29, string.Format("{0:##0.00} s", timebase * 30d / 1000));
				cmbTloop.AddItem(39, string.Format("{0:##0.00} s", timebase * 40d / 1000));
				cmbTloop.AddItem(49, string.Format("{0:##0.00} s", timebase * 50d / 1000));
				cmbTloop.AddItem(99, string.Format("{0:##0.00} s", timebase * 100d / 1000));
				cmbTloop.AddItem(199, string.Format("{0:##0.00} s", timebase * 200d / 1000));
			}
			// Cycles is a byte, so it is cast to int to match the int values boxed above.
			// btnOK_Click unboxes the selection as int before narrowing it back to byte.
			cmbTloop.SelectedItem = (int)m_block.Cycles;

			cmbY.SelectedItem = m_block.YType;
			cmbEY.SelectedItem = m_block.EY;
			cmbXp.SelectedItem = m_block.CentralXp;
			Paint += new System.Windows.Forms.PaintEventHandler(UIPID_Paint);

			RalroVio.Controls.Pin pin = m_block.GetPin("E");
			// A checkbox is ticked when its pin is visible. It is locked while the pin is wired.
			this.chk1.Checked = !pin.Hide;
			this.chk1.Enabled = !pin.Connected;
			pin = m_block.GetPin("Xp");
			this.chk2.Checked = !pin.Hide;
			this.chk2.Enabled = !pin.Connected;
			// This checkbox holds the inverse of XpChangeNotResetI. It can only be changed while
			// the external setpoint checkbox chk2 is unticked.
			this.chk5.Checked = !m_block.XpChangeNotResetI;
			this.chk5.Enabled = !chk2.Checked;


			pin = m_block.GetPin("Xc");
			RalroVio.Controls.Pin pin2 = m_block.GetPin("Ec");
			chk3.Checked = !pin.Hide;
			chk3.Enabled = !pin.Connected;
			chk4.Checked = !pin2.Hide;
			// The net result is that chk4 is enabled only when chk3 is ticked and neither Xc nor
			// Ec is connected. If either pin is connected, both checkboxes are locked.
			if (!chk3.Checked) {
				chk4.Enabled = false;
			}
			if (pin.Connected || pin2.Connected) {
				this.chk3.Enabled = false;
				this.chk4.Enabled = false;
			}
			if (chk3.Checked && !pin.Connected && !pin2.Connected) {
				this.chk4.Enabled = true;
			}
			pin = m_block.GetPin("Y");
			// The output type cannot be changed while the Y pin is wired.
			this.cmbY.Enabled = !pin.Connected;

			// These handlers are attached after the initial checkbox states above have been set.
			this.chk3.PostClick += new Checker.PostClickDelegate(chk3_PostClick);
			this.chk2.PostClick += new Checker.PostClickDelegate(this.chk2_PostClick);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing ) {
			if( disposing ) {
				if(components != null) {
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
		private void InitializeComponent() {
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(UIPID));
			this.label2 = new System.Windows.Forms.Label();
			this.chk1 = new RalroVio.Controls.Checker();
			this.chk2 = new RalroVio.Controls.Checker();
			this.label4 = new System.Windows.Forms.Label();
			this.cmbY = new RalroVio.Controls.SelectBox();
			this.chk3 = new RalroVio.Controls.Checker();
			this.label3 = new System.Windows.Forms.Label();
			this.cmbXp = new RalroVio.Controls.SelectBox();
			this.label5 = new System.Windows.Forms.Label();
			this.cmbEY = new RalroVio.Controls.SelectBox();
			this.chk4 = new RalroVio.Controls.Checker();
			this.label6 = new System.Windows.Forms.Label();
			this.cmbTloop = new RalroVio.Controls.SelectBox();
			this.label7 = new System.Windows.Forms.Label();
			this.cmbDerivate = new RalroVio.Controls.SelectBox();
			this.chk5 = new RalroVio.Controls.Checker();
			this.SuspendLayout();
			// 
			// txtName
			// 
			((System.Windows.Forms.Control)(this.txtName)).Name = "txtName";
			help.SetShowHelp(((System.Windows.Forms.Control)(this.txtName)), ((bool)(resources.GetObject("txtName.ShowHelp"))));
			// 
			// txtRemark
			// 
			((System.Windows.Forms.Control)(this.txtRemark)).Name = "txtRemark";
			help.SetShowHelp(((System.Windows.Forms.Control)(this.txtRemark)), ((bool)(resources.GetObject("txtRemark.ShowHelp"))));
			// 
			// btnOK
			// 
			((System.Windows.Forms.Control)(this.btnOK)).Name = "btnOK";
			help.SetShowHelp(((System.Windows.Forms.Control)(this.btnOK)), ((bool)(resources.GetObject("btnOK.ShowHelp"))));
			((System.Windows.Forms.Control)(this.btnOK)).TabIndex = ((int)(resources.GetObject("btnOK.TabIndex")));
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			((System.Windows.Forms.Control)(this.btnCancel)).Name = "btnCancel";
			help.SetShowHelp(((System.Windows.Forms.Control)(this.btnCancel)), ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
			((System.Windows.Forms.Control)(this.btnCancel)).TabIndex = ((int)(resources.GetObject("btnCancel.TabIndex")));
			// 
			// chkShowRemark
			// 
			((System.Windows.Forms.Control)(this.chkShowRemark)).Name = "chkShowRemark";
			help.SetShowHelp(((System.Windows.Forms.Control)(this.chkShowRemark)), ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
			// 
			// btnSetpoints
			// 
			((System.Windows.Forms.Control)(this.btnSetpoints)).Name = "btnSetpoints";
			help.SetShowHelp(((System.Windows.Forms.Control)(this.btnSetpoints)), ((bool)(resources.GetObject("btnSetpoints.ShowHelp"))));
			((System.Windows.Forms.Control)(this.btnSetpoints)).Visible = ((bool)(resources.GetObject("btnSetpoints.Visible")));
			this.btnSetpoints.Click += new System.EventHandler(this.btnSetpoints_Click);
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
			help.SetHelpKeyword(this.label2, resources.GetString("label2.HelpKeyword"));
			help.SetHelpNavigator(this.label2, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("label2.HelpNavigator"))));
			help.SetHelpString(this.label2, resources.GetString("label2.HelpString"));
			this.label2.Image = ((System.Drawing.Image)(resources.GetObject("label2.Image")));
			this.label2.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label2.ImageAlign")));
			this.label2.ImageIndex = ((int)(resources.GetObject("label2.ImageIndex")));
			this.label2.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("label2.ImeMode")));
			this.label2.Location = ((System.Drawing.Point)(resources.GetObject("label2.Location")));
			this.label2.Name = "label2";
			this.label2.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("label2.RightToLeft")));
			help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
			this.label2.Size = ((System.Drawing.Size)(resources.GetObject("label2.Size")));
			this.label2.TabIndex = ((int)(resources.GetObject("label2.TabIndex")));
			this.label2.Text = resources.GetString("label2.Text");
			this.label2.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label2.TextAlign")));
			tlt.SetToolTip(this.label2, resources.GetString("label2.ToolTip"));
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
			this.chk1.Caption = "Utilizza Abilitazione (E)";
			this.chk1.Checked = false;
			this.chk1.CheckerColor = System.Drawing.SystemColors.WindowText;
			((System.Windows.Forms.Control)(this.chk1)).Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("chk1.Dock")));
			((System.Windows.Forms.Control)(this.chk1)).Enabled = ((bool)(resources.GetObject("chk1.Enabled")));
			((System.Windows.Forms.Control)(this.chk1)).Font = ((System.Drawing.Font)(resources.GetObject("chk1.Font")));
			((System.Windows.Forms.Control)(this.chk1)).ForeColor = System.Drawing.SystemColors.WindowText;
			help.SetHelpKeyword(((System.Windows.Forms.Control)(this.chk1)), resources.GetString("chk1.HelpKeyword"));
			help.SetHelpNavigator(((System.Windows.Forms.Control)(this.chk1)), ((System.Windows.Forms.HelpNavigator)(resources.GetObject("chk1.HelpNavigator"))));
			help.SetHelpString(((System.Windows.Forms.Control)(this.chk1)), resources.GetString("chk1.HelpString"));
			((System.Windows.Forms.Control)(this.chk1)).ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("chk1.ImeMode")));
			((System.Windows.Forms.Control)(this.chk1)).Location = ((System.Drawing.Point)(resources.GetObject("chk1.Location")));
			((System.Windows.Forms.Control)(this.chk1)).Name = "chk1";
			((System.Windows.Forms.Control)(this.chk1)).RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("chk1.RightToLeft")));
			help.SetShowHelp(((System.Windows.Forms.Control)(this.chk1)), ((bool)(resources.GetObject("chk1.ShowHelp"))));
			((System.Windows.Forms.Control)(this.chk1)).Size = ((System.Drawing.Size)(resources.GetObject("chk1.Size")));
			((System.Windows.Forms.Control)(this.chk1)).TabIndex = ((int)(resources.GetObject("chk1.TabIndex")));
			this.chk1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			tlt.SetToolTip(((System.Windows.Forms.Control)(this.chk1)), resources.GetString("chk1.ToolTip"));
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
			this.chk2.Caption = "Setpoint esterno (Xp)";
			this.chk2.Checked = false;
			this.chk2.CheckerColor = System.Drawing.SystemColors.WindowText;
			((System.Windows.Forms.Control)(this.chk2)).Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("chk2.Dock")));
			((System.Windows.Forms.Control)(this.chk2)).Enabled = ((bool)(resources.GetObject("chk2.Enabled")));
			((System.Windows.Forms.Control)(this.chk2)).Font = ((System.Drawing.Font)(resources.GetObject("chk2.Font")));
			((System.Windows.Forms.Control)(this.chk2)).ForeColor = System.Drawing.SystemColors.WindowText;
			help.SetHelpKeyword(((System.Windows.Forms.Control)(this.chk2)), resources.GetString("chk2.HelpKeyword"));
			help.SetHelpNavigator(((System.Windows.Forms.Control)(this.chk2)), ((System.Windows.Forms.HelpNavigator)(resources.GetObject("chk2.HelpNavigator"))));
			help.SetHelpString(((System.Windows.Forms.Control)(this.chk2)), resources.GetString("chk2.HelpString"));
			((System.Windows.Forms.Control)(this.chk2)).ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("chk2.ImeMode")));
			((System.Windows.Forms.Control)(this.chk2)).Location = ((System.Drawing.Point)(resources.GetObject("chk2.Location")));
			((System.Windows.Forms.Control)(this.chk2)).Name = "chk2";
			((System.Windows.Forms.Control)(this.chk2)).RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("chk2.RightToLeft")));
			help.SetShowHelp(((System.Windows.Forms.Control)(this.chk2)), ((bool)(resources.GetObject("chk2.ShowHelp"))));
			((System.Windows.Forms.Control)(this.chk2)).Size = ((System.Drawing.Size)(resources.GetObject("chk2.Size")));
			((System.Windows.Forms.Control)(this.chk2)).TabIndex = ((int)(resources.GetObject("chk2.TabIndex")));
			this.chk2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			tlt.SetToolTip(((System.Windows.Forms.Control)(this.chk2)), resources.GetString("chk2.ToolTip"));
			((System.Windows.Forms.Control)(this.chk2)).Visible = ((bool)(resources.GetObject("chk2.Visible")));
			// 
			// label4
			// 
			this.label4.AccessibleDescription = resources.GetString("label4.AccessibleDescription");
			this.label4.AccessibleName = resources.GetString("label4.AccessibleName");
			this.label4.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("label4.Anchor")));
			this.label4.AutoSize = ((bool)(resources.GetObject("label4.AutoSize")));
			this.label4.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("label4.Dock")));
			this.label4.Enabled = ((bool)(resources.GetObject("label4.Enabled")));
			this.label4.Font = ((System.Drawing.Font)(resources.GetObject("label4.Font")));
			help.SetHelpKeyword(this.label4, resources.GetString("label4.HelpKeyword"));
			help.SetHelpNavigator(this.label4, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("label4.HelpNavigator"))));
			help.SetHelpString(this.label4, resources.GetString("label4.HelpString"));
			this.label4.Image = ((System.Drawing.Image)(resources.GetObject("label4.Image")));
			this.label4.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label4.ImageAlign")));
			this.label4.ImageIndex = ((int)(resources.GetObject("label4.ImageIndex")));
			this.label4.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("label4.ImeMode")));
			this.label4.Location = ((System.Drawing.Point)(resources.GetObject("label4.Location")));
			this.label4.Name = "label4";
			this.label4.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("label4.RightToLeft")));
			help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
			this.label4.Size = ((System.Drawing.Size)(resources.GetObject("label4.Size")));
			this.label4.TabIndex = ((int)(resources.GetObject("label4.TabIndex")));
			this.label4.Text = resources.GetString("label4.Text");
			this.label4.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label4.TextAlign")));
			tlt.SetToolTip(this.label4, resources.GetString("label4.ToolTip"));
			this.label4.Visible = ((bool)(resources.GetObject("label4.Visible")));
			// 
			// cmbY
			// 
			((System.Windows.Forms.Control)(this.cmbY)).AccessibleDescription = resources.GetString("cmbY.AccessibleDescription");
			((System.Windows.Forms.Control)(this.cmbY)).AccessibleName = resources.GetString("cmbY.AccessibleName");
			((System.Windows.Forms.Control)(this.cmbY)).Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("cmbY.Anchor")));
			((System.Windows.Forms.ScrollableControl)(this.cmbY)).AutoScroll = ((bool)(resources.GetObject("cmbY.AutoScroll")));
			((System.Windows.Forms.ScrollableControl)(this.cmbY)).AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("cmbY.AutoScrollMargin")));
			((System.Windows.Forms.ScrollableControl)(this.cmbY)).AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("cmbY.AutoScrollMinSize")));
			this.cmbY.BackBorderColor = System.Drawing.Color.Black;
			((System.Windows.Forms.Control)(this.cmbY)).BackColor = System.Drawing.SystemColors.Window;
			this.cmbY.BackEndColor = System.Drawing.Color.White;
			((System.Windows.Forms.Control)(this.cmbY)).BackgroundImage = ((System.Drawing.Image)(resources.GetObject("cmbY.BackgroundImage")));
			this.cmbY.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbY.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbY.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbY.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbY.ButtonStartColor = System.Drawing.Color.Navy;
			((System.Windows.Forms.Control)(this.cmbY)).Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("cmbY.Dock")));
			this.cmbY.DrawBorder = true;
			((System.Windows.Forms.Control)(this.cmbY)).Enabled = ((bool)(resources.GetObject("cmbY.Enabled")));
			((System.Windows.Forms.Control)(this.cmbY)).Font = ((System.Drawing.Font)(resources.GetObject("cmbY.Font")));
			((System.Windows.Forms.Control)(this.cmbY)).ForeColor = System.Drawing.SystemColors.WindowText;
			help.SetHelpKeyword(((System.Windows.Forms.Control)(this.cmbY)), resources.GetString("cmbY.HelpKeyword"));
			help.SetHelpNavigator(((System.Windows.Forms.Control)(this.cmbY)), ((System.Windows.Forms.HelpNavigator)(resources.GetObject("cmbY.HelpNavigator"))));
			help.SetHelpString(((System.Windows.Forms.Control)(this.cmbY)), resources.GetString("cmbY.HelpString"));
			((System.Windows.Forms.Control)(this.cmbY)).ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("cmbY.ImeMode")));
			((System.Windows.Forms.Control)(this.cmbY)).Location = ((System.Drawing.Point)(resources.GetObject("cmbY.Location")));
			this.cmbY.MaxItems = 8;
			((System.Windows.Forms.Control)(this.cmbY)).Name = "cmbY";
			this.cmbY.Radius = 0;
			((System.Windows.Forms.Control)(this.cmbY)).RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("cmbY.RightToLeft")));
			this.cmbY.SelectedIndex = -1;
			this.cmbY.SelectedItem = null;
			help.SetShowHelp(((System.Windows.Forms.Control)(this.cmbY)), ((bool)(resources.GetObject("cmbY.ShowHelp"))));
			((System.Windows.Forms.Control)(this.cmbY)).Size = ((System.Drawing.Size)(resources.GetObject("cmbY.Size")));
			((System.Windows.Forms.Control)(this.cmbY)).TabIndex = ((int)(resources.GetObject("cmbY.TabIndex")));
			tlt.SetToolTip(((System.Windows.Forms.Control)(this.cmbY)), resources.GetString("cmbY.ToolTip"));
			((System.Windows.Forms.Control)(this.cmbY)).Visible = ((bool)(resources.GetObject("cmbY.Visible")));
			// 
			// chk3
			// 
			((System.Windows.Forms.Control)(this.chk3)).AccessibleDescription = resources.GetString("chk3.AccessibleDescription");
			((System.Windows.Forms.Control)(this.chk3)).AccessibleName = resources.GetString("chk3.AccessibleName");
			((System.Windows.Forms.Control)(this.chk3)).Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("chk3.Anchor")));
			((System.Windows.Forms.ScrollableControl)(this.chk3)).AutoScroll = ((bool)(resources.GetObject("chk3.AutoScroll")));
			((System.Windows.Forms.ScrollableControl)(this.chk3)).AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("chk3.AutoScrollMargin")));
			((System.Windows.Forms.ScrollableControl)(this.chk3)).AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("chk3.AutoScrollMinSize")));
			((System.Windows.Forms.Control)(this.chk3)).BackgroundImage = ((System.Drawing.Image)(resources.GetObject("chk3.BackgroundImage")));
			this.chk3.BorderColor = System.Drawing.Color.FromArgb(((System.Byte)(224)), ((System.Byte)(224)), ((System.Byte)(224)));
			this.chk3.Caption = "Correzione Setpoint (Xc)";
			this.chk3.Checked = false;
			this.chk3.CheckerColor = System.Drawing.SystemColors.WindowText;
			((System.Windows.Forms.Control)(this.chk3)).Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("chk3.Dock")));
			((System.Windows.Forms.Control)(this.chk3)).Enabled = ((bool)(resources.GetObject("chk3.Enabled")));
			((System.Windows.Forms.Control)(this.chk3)).Font = ((System.Drawing.Font)(resources.GetObject("chk3.Font")));
			((System.Windows.Forms.Control)(this.chk3)).ForeColor = System.Drawing.SystemColors.WindowText;
			help.SetHelpKeyword(((System.Windows.Forms.Control)(this.chk3)), resources.GetString("chk3.HelpKeyword"));
			help.SetHelpNavigator(((System.Windows.Forms.Control)(this.chk3)), ((System.Windows.Forms.HelpNavigator)(resources.GetObject("chk3.HelpNavigator"))));
			help.SetHelpString(((System.Windows.Forms.Control)(this.chk3)), resources.GetString("chk3.HelpString"));
			((System.Windows.Forms.Control)(this.chk3)).ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("chk3.ImeMode")));
			((System.Windows.Forms.Control)(this.chk3)).Location = ((System.Drawing.Point)(resources.GetObject("chk3.Location")));
			((System.Windows.Forms.Control)(this.chk3)).Name = "chk3";
			((System.Windows.Forms.Control)(this.chk3)).RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("chk3.RightToLeft")));
			help.SetShowHelp(((System.Windows.Forms.Control)(this.chk3)), ((bool)(resources.GetObject("chk3.ShowHelp"))));
			((System.Windows.Forms.Control)(this.chk3)).Size = ((System.Drawing.Size)(resources.GetObject("chk3.Size")));
			((System.Windows.Forms.Control)(this.chk3)).TabIndex = ((int)(resources.GetObject("chk3.TabIndex")));
			this.chk3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			tlt.SetToolTip(((System.Windows.Forms.Control)(this.chk3)), resources.GetString("chk3.ToolTip"));
			((System.Windows.Forms.Control)(this.chk3)).Visible = ((bool)(resources.GetObject("chk3.Visible")));
			// 
			// label3
			// 
			this.label3.AccessibleDescription = resources.GetString("label3.AccessibleDescription");
			this.label3.AccessibleName = resources.GetString("label3.AccessibleName");
			this.label3.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("label3.Anchor")));
			this.label3.AutoSize = ((bool)(resources.GetObject("label3.AutoSize")));
			this.label3.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("label3.Dock")));
			this.label3.Enabled = ((bool)(resources.GetObject("label3.Enabled")));
			this.label3.Font = ((System.Drawing.Font)(resources.GetObject("label3.Font")));
			help.SetHelpKeyword(this.label3, resources.GetString("label3.HelpKeyword"));
			help.SetHelpNavigator(this.label3, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("label3.HelpNavigator"))));
			help.SetHelpString(this.label3, resources.GetString("label3.HelpString"));
			this.label3.Image = ((System.Drawing.Image)(resources.GetObject("label3.Image")));
			this.label3.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label3.ImageAlign")));
			this.label3.ImageIndex = ((int)(resources.GetObject("label3.ImageIndex")));
			this.label3.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("label3.ImeMode")));
			this.label3.Location = ((System.Drawing.Point)(resources.GetObject("label3.Location")));
			this.label3.Name = "label3";
			this.label3.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("label3.RightToLeft")));
			help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
			this.label3.Size = ((System.Drawing.Size)(resources.GetObject("label3.Size")));
			this.label3.TabIndex = ((int)(resources.GetObject("label3.TabIndex")));
			this.label3.Text = resources.GetString("label3.Text");
			this.label3.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label3.TextAlign")));
			tlt.SetToolTip(this.label3, resources.GetString("label3.ToolTip"));
			this.label3.Visible = ((bool)(resources.GetObject("label3.Visible")));
			// 
			// cmbXp
			// 
			((System.Windows.Forms.Control)(this.cmbXp)).AccessibleDescription = resources.GetString("cmbXp.AccessibleDescription");
			((System.Windows.Forms.Control)(this.cmbXp)).AccessibleName = resources.GetString("cmbXp.AccessibleName");
			((System.Windows.Forms.Control)(this.cmbXp)).Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("cmbXp.Anchor")));
			((System.Windows.Forms.ScrollableControl)(this.cmbXp)).AutoScroll = ((bool)(resources.GetObject("cmbXp.AutoScroll")));
			((System.Windows.Forms.ScrollableControl)(this.cmbXp)).AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("cmbXp.AutoScrollMargin")));
			((System.Windows.Forms.ScrollableControl)(this.cmbXp)).AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("cmbXp.AutoScrollMinSize")));
			this.cmbXp.BackBorderColor = System.Drawing.Color.Black;
			((System.Windows.Forms.Control)(this.cmbXp)).BackColor = System.Drawing.SystemColors.Window;
			this.cmbXp.BackEndColor = System.Drawing.Color.White;
			((System.Windows.Forms.Control)(this.cmbXp)).BackgroundImage = ((System.Drawing.Image)(resources.GetObject("cmbXp.BackgroundImage")));
			this.cmbXp.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbXp.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbXp.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbXp.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbXp.ButtonStartColor = System.Drawing.Color.Navy;
			((System.Windows.Forms.Control)(this.cmbXp)).Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("cmbXp.Dock")));
			this.cmbXp.DrawBorder = true;
			((System.Windows.Forms.Control)(this.cmbXp)).Enabled = ((bool)(resources.GetObject("cmbXp.Enabled")));
			((System.Windows.Forms.Control)(this.cmbXp)).Font = ((System.Drawing.Font)(resources.GetObject("cmbXp.Font")));
			((System.Windows.Forms.Control)(this.cmbXp)).ForeColor = System.Drawing.SystemColors.WindowText;
			help.SetHelpKeyword(((System.Windows.Forms.Control)(this.cmbXp)), resources.GetString("cmbXp.HelpKeyword"));
			help.SetHelpNavigator(((System.Windows.Forms.Control)(this.cmbXp)), ((System.Windows.Forms.HelpNavigator)(resources.GetObject("cmbXp.HelpNavigator"))));
			help.SetHelpString(((System.Windows.Forms.Control)(this.cmbXp)), resources.GetString("cmbXp.HelpString"));
			((System.Windows.Forms.Control)(this.cmbXp)).ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("cmbXp.ImeMode")));
			((System.Windows.Forms.Control)(this.cmbXp)).Location = ((System.Drawing.Point)(resources.GetObject("cmbXp.Location")));
			this.cmbXp.MaxItems = 8;
			((System.Windows.Forms.Control)(this.cmbXp)).Name = "cmbXp";
			this.cmbXp.Radius = 0;
			((System.Windows.Forms.Control)(this.cmbXp)).RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("cmbXp.RightToLeft")));
			this.cmbXp.SelectedIndex = -1;
			this.cmbXp.SelectedItem = null;
			help.SetShowHelp(((System.Windows.Forms.Control)(this.cmbXp)), ((bool)(resources.GetObject("cmbXp.ShowHelp"))));
			((System.Windows.Forms.Control)(this.cmbXp)).Size = ((System.Drawing.Size)(resources.GetObject("cmbXp.Size")));
			((System.Windows.Forms.Control)(this.cmbXp)).TabIndex = ((int)(resources.GetObject("cmbXp.TabIndex")));
			tlt.SetToolTip(((System.Windows.Forms.Control)(this.cmbXp)), resources.GetString("cmbXp.ToolTip"));
			((System.Windows.Forms.Control)(this.cmbXp)).Visible = ((bool)(resources.GetObject("cmbXp.Visible")));
			// 
			// label5
			// 
			this.label5.AccessibleDescription = resources.GetString("label5.AccessibleDescription");
			this.label5.AccessibleName = resources.GetString("label5.AccessibleName");
			this.label5.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("label5.Anchor")));
			this.label5.AutoSize = ((bool)(resources.GetObject("label5.AutoSize")));
			this.label5.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("label5.Dock")));
			this.label5.Enabled = ((bool)(resources.GetObject("label5.Enabled")));
			this.label5.Font = ((System.Drawing.Font)(resources.GetObject("label5.Font")));
			help.SetHelpKeyword(this.label5, resources.GetString("label5.HelpKeyword"));
			help.SetHelpNavigator(this.label5, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("label5.HelpNavigator"))));
			help.SetHelpString(this.label5, resources.GetString("label5.HelpString"));
			this.label5.Image = ((System.Drawing.Image)(resources.GetObject("label5.Image")));
			this.label5.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label5.ImageAlign")));
			this.label5.ImageIndex = ((int)(resources.GetObject("label5.ImageIndex")));
			this.label5.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("label5.ImeMode")));
			this.label5.Location = ((System.Drawing.Point)(resources.GetObject("label5.Location")));
			this.label5.Name = "label5";
			this.label5.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("label5.RightToLeft")));
			help.SetShowHelp(this.label5, ((bool)(resources.GetObject("label5.ShowHelp"))));
			this.label5.Size = ((System.Drawing.Size)(resources.GetObject("label5.Size")));
			this.label5.TabIndex = ((int)(resources.GetObject("label5.TabIndex")));
			this.label5.Text = resources.GetString("label5.Text");
			this.label5.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label5.TextAlign")));
			tlt.SetToolTip(this.label5, resources.GetString("label5.ToolTip"));
			this.label5.Visible = ((bool)(resources.GetObject("label5.Visible")));
			// 
			// cmbEY
			// 
			((System.Windows.Forms.Control)(this.cmbEY)).AccessibleDescription = resources.GetString("cmbEY.AccessibleDescription");
			((System.Windows.Forms.Control)(this.cmbEY)).AccessibleName = resources.GetString("cmbEY.AccessibleName");
			((System.Windows.Forms.Control)(this.cmbEY)).Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("cmbEY.Anchor")));
			((System.Windows.Forms.ScrollableControl)(this.cmbEY)).AutoScroll = ((bool)(resources.GetObject("cmbEY.AutoScroll")));
			((System.Windows.Forms.ScrollableControl)(this.cmbEY)).AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("cmbEY.AutoScrollMargin")));
			((System.Windows.Forms.ScrollableControl)(this.cmbEY)).AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("cmbEY.AutoScrollMinSize")));
			this.cmbEY.BackBorderColor = System.Drawing.Color.Black;
			((System.Windows.Forms.Control)(this.cmbEY)).BackColor = System.Drawing.SystemColors.Window;
			this.cmbEY.BackEndColor = System.Drawing.Color.White;
			((System.Windows.Forms.Control)(this.cmbEY)).BackgroundImage = ((System.Drawing.Image)(resources.GetObject("cmbEY.BackgroundImage")));
			this.cmbEY.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbEY.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbEY.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbEY.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbEY.ButtonStartColor = System.Drawing.Color.Navy;
			((System.Windows.Forms.Control)(this.cmbEY)).Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("cmbEY.Dock")));
			this.cmbEY.DrawBorder = true;
			((System.Windows.Forms.Control)(this.cmbEY)).Enabled = ((bool)(resources.GetObject("cmbEY.Enabled")));
			((System.Windows.Forms.Control)(this.cmbEY)).Font = ((System.Drawing.Font)(resources.GetObject("cmbEY.Font")));
			((System.Windows.Forms.Control)(this.cmbEY)).ForeColor = System.Drawing.SystemColors.WindowText;
			help.SetHelpKeyword(((System.Windows.Forms.Control)(this.cmbEY)), resources.GetString("cmbEY.HelpKeyword"));
			help.SetHelpNavigator(((System.Windows.Forms.Control)(this.cmbEY)), ((System.Windows.Forms.HelpNavigator)(resources.GetObject("cmbEY.HelpNavigator"))));
			help.SetHelpString(((System.Windows.Forms.Control)(this.cmbEY)), resources.GetString("cmbEY.HelpString"));
			((System.Windows.Forms.Control)(this.cmbEY)).ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("cmbEY.ImeMode")));
			((System.Windows.Forms.Control)(this.cmbEY)).Location = ((System.Drawing.Point)(resources.GetObject("cmbEY.Location")));
			this.cmbEY.MaxItems = 8;
			((System.Windows.Forms.Control)(this.cmbEY)).Name = "cmbEY";
			this.cmbEY.Radius = 0;
			((System.Windows.Forms.Control)(this.cmbEY)).RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("cmbEY.RightToLeft")));
			this.cmbEY.SelectedIndex = -1;
			this.cmbEY.SelectedItem = null;
			help.SetShowHelp(((System.Windows.Forms.Control)(this.cmbEY)), ((bool)(resources.GetObject("cmbEY.ShowHelp"))));
			((System.Windows.Forms.Control)(this.cmbEY)).Size = ((System.Drawing.Size)(resources.GetObject("cmbEY.Size")));
			((System.Windows.Forms.Control)(this.cmbEY)).TabIndex = ((int)(resources.GetObject("cmbEY.TabIndex")));
			tlt.SetToolTip(((System.Windows.Forms.Control)(this.cmbEY)), resources.GetString("cmbEY.ToolTip"));
			((System.Windows.Forms.Control)(this.cmbEY)).Visible = ((bool)(resources.GetObject("cmbEY.Visible")));
			// 
			// chk4
			// 
			((System.Windows.Forms.Control)(this.chk4)).AccessibleDescription = resources.GetString("chk4.AccessibleDescription");
			((System.Windows.Forms.Control)(this.chk4)).AccessibleName = resources.GetString("chk4.AccessibleName");
			((System.Windows.Forms.Control)(this.chk4)).Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("chk4.Anchor")));
			((System.Windows.Forms.ScrollableControl)(this.chk4)).AutoScroll = ((bool)(resources.GetObject("chk4.AutoScroll")));
			((System.Windows.Forms.ScrollableControl)(this.chk4)).AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("chk4.AutoScrollMargin")));
			((System.Windows.Forms.ScrollableControl)(this.chk4)).AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("chk4.AutoScrollMinSize")));
			((System.Windows.Forms.Control)(this.chk4)).BackgroundImage = ((System.Drawing.Image)(resources.GetObject("chk4.BackgroundImage")));
			this.chk4.BorderColor = System.Drawing.Color.FromArgb(((System.Byte)(224)), ((System.Byte)(224)), ((System.Byte)(224)));
			this.chk4.Caption = "Utilizza abilitazione correzione (Ec)";
			this.chk4.Checked = false;
			this.chk4.CheckerColor = System.Drawing.SystemColors.WindowText;
			((System.Windows.Forms.Control)(this.chk4)).Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("chk4.Dock")));
			((System.Windows.Forms.Control)(this.chk4)).Enabled = ((bool)(resources.GetObject("chk4.Enabled")));
			((System.Windows.Forms.Control)(this.chk4)).Font = ((System.Drawing.Font)(resources.GetObject("chk4.Font")));
			((System.Windows.Forms.Control)(this.chk4)).ForeColor = System.Drawing.SystemColors.WindowText;
			help.SetHelpKeyword(((System.Windows.Forms.Control)(this.chk4)), resources.GetString("chk4.HelpKeyword"));
			help.SetHelpNavigator(((System.Windows.Forms.Control)(this.chk4)), ((System.Windows.Forms.HelpNavigator)(resources.GetObject("chk4.HelpNavigator"))));
			help.SetHelpString(((System.Windows.Forms.Control)(this.chk4)), resources.GetString("chk4.HelpString"));
			((System.Windows.Forms.Control)(this.chk4)).ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("chk4.ImeMode")));
			((System.Windows.Forms.Control)(this.chk4)).Location = ((System.Drawing.Point)(resources.GetObject("chk4.Location")));
			((System.Windows.Forms.Control)(this.chk4)).Name = "chk4";
			((System.Windows.Forms.Control)(this.chk4)).RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("chk4.RightToLeft")));
			help.SetShowHelp(((System.Windows.Forms.Control)(this.chk4)), ((bool)(resources.GetObject("chk4.ShowHelp"))));
			((System.Windows.Forms.Control)(this.chk4)).Size = ((System.Drawing.Size)(resources.GetObject("chk4.Size")));
			((System.Windows.Forms.Control)(this.chk4)).TabIndex = ((int)(resources.GetObject("chk4.TabIndex")));
			this.chk4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			tlt.SetToolTip(((System.Windows.Forms.Control)(this.chk4)), resources.GetString("chk4.ToolTip"));
			((System.Windows.Forms.Control)(this.chk4)).Visible = ((bool)(resources.GetObject("chk4.Visible")));
			// 
			// label6
			// 
			this.label6.AccessibleDescription = resources.GetString("label6.AccessibleDescription");
			this.label6.AccessibleName = resources.GetString("label6.AccessibleName");
			this.label6.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("label6.Anchor")));
			this.label6.AutoSize = ((bool)(resources.GetObject("label6.AutoSize")));
			this.label6.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("label6.Dock")));
			this.label6.Enabled = ((bool)(resources.GetObject("label6.Enabled")));
			this.label6.Font = ((System.Drawing.Font)(resources.GetObject("label6.Font")));
			help.SetHelpKeyword(this.label6, resources.GetString("label6.HelpKeyword"));
			help.SetHelpNavigator(this.label6, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("label6.HelpNavigator"))));
			help.SetHelpString(this.label6, resources.GetString("label6.HelpString"));
			this.label6.Image = ((System.Drawing.Image)(resources.GetObject("label6.Image")));
			this.label6.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label6.ImageAlign")));
			this.label6.ImageIndex = ((int)(resources.GetObject("label6.ImageIndex")));
			this.label6.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("label6.ImeMode")));
			this.label6.Location = ((System.Drawing.Point)(resources.GetObject("label6.Location")));
			this.label6.Name = "label6";
			this.label6.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("label6.RightToLeft")));
			help.SetShowHelp(this.label6, ((bool)(resources.GetObject("label6.ShowHelp"))));
			this.label6.Size = ((System.Drawing.Size)(resources.GetObject("label6.Size")));
			this.label6.TabIndex = ((int)(resources.GetObject("label6.TabIndex")));
			this.label6.Text = resources.GetString("label6.Text");
			this.label6.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label6.TextAlign")));
			tlt.SetToolTip(this.label6, resources.GetString("label6.ToolTip"));
			this.label6.Visible = ((bool)(resources.GetObject("label6.Visible")));
			// 
			// cmbTloop
			// 
			((System.Windows.Forms.Control)(this.cmbTloop)).AccessibleDescription = resources.GetString("cmbTloop.AccessibleDescription");
			((System.Windows.Forms.Control)(this.cmbTloop)).AccessibleName = resources.GetString("cmbTloop.AccessibleName");
			((System.Windows.Forms.Control)(this.cmbTloop)).Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("cmbTloop.Anchor")));
			((System.Windows.Forms.ScrollableControl)(this.cmbTloop)).AutoScroll = ((bool)(resources.GetObject("cmbTloop.AutoScroll")));
			((System.Windows.Forms.ScrollableControl)(this.cmbTloop)).AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("cmbTloop.AutoScrollMargin")));
			((System.Windows.Forms.ScrollableControl)(this.cmbTloop)).AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("cmbTloop.AutoScrollMinSize")));
			this.cmbTloop.BackBorderColor = System.Drawing.Color.Black;
			((System.Windows.Forms.Control)(this.cmbTloop)).BackColor = System.Drawing.SystemColors.Window;
			this.cmbTloop.BackEndColor = System.Drawing.Color.White;
			((System.Windows.Forms.Control)(this.cmbTloop)).BackgroundImage = ((System.Drawing.Image)(resources.GetObject("cmbTloop.BackgroundImage")));
			this.cmbTloop.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbTloop.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbTloop.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbTloop.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbTloop.ButtonStartColor = System.Drawing.Color.Navy;
			((System.Windows.Forms.Control)(this.cmbTloop)).Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("cmbTloop.Dock")));
			this.cmbTloop.DrawBorder = true;
			((System.Windows.Forms.Control)(this.cmbTloop)).Enabled = ((bool)(resources.GetObject("cmbTloop.Enabled")));
			((System.Windows.Forms.Control)(this.cmbTloop)).Font = ((System.Drawing.Font)(resources.GetObject("cmbTloop.Font")));
			((System.Windows.Forms.Control)(this.cmbTloop)).ForeColor = System.Drawing.SystemColors.WindowText;
			help.SetHelpKeyword(((System.Windows.Forms.Control)(this.cmbTloop)), resources.GetString("cmbTloop.HelpKeyword"));
			help.SetHelpNavigator(((System.Windows.Forms.Control)(this.cmbTloop)), ((System.Windows.Forms.HelpNavigator)(resources.GetObject("cmbTloop.HelpNavigator"))));
			help.SetHelpString(((System.Windows.Forms.Control)(this.cmbTloop)), resources.GetString("cmbTloop.HelpString"));
			((System.Windows.Forms.Control)(this.cmbTloop)).ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("cmbTloop.ImeMode")));
			((System.Windows.Forms.Control)(this.cmbTloop)).Location = ((System.Drawing.Point)(resources.GetObject("cmbTloop.Location")));
			this.cmbTloop.MaxItems = 8;
			((System.Windows.Forms.Control)(this.cmbTloop)).Name = "cmbTloop";
			this.cmbTloop.Radius = 0;
			((System.Windows.Forms.Control)(this.cmbTloop)).RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("cmbTloop.RightToLeft")));
			this.cmbTloop.SelectedIndex = -1;
			this.cmbTloop.SelectedItem = null;
			help.SetShowHelp(((System.Windows.Forms.Control)(this.cmbTloop)), ((bool)(resources.GetObject("cmbTloop.ShowHelp"))));
			((System.Windows.Forms.Control)(this.cmbTloop)).Size = ((System.Drawing.Size)(resources.GetObject("cmbTloop.Size")));
			((System.Windows.Forms.Control)(this.cmbTloop)).TabIndex = ((int)(resources.GetObject("cmbTloop.TabIndex")));
			tlt.SetToolTip(((System.Windows.Forms.Control)(this.cmbTloop)), resources.GetString("cmbTloop.ToolTip"));
			((System.Windows.Forms.Control)(this.cmbTloop)).Visible = ((bool)(resources.GetObject("cmbTloop.Visible")));
			// 
			// label7
			// 
			this.label7.AccessibleDescription = resources.GetString("label7.AccessibleDescription");
			this.label7.AccessibleName = resources.GetString("label7.AccessibleName");
			this.label7.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("label7.Anchor")));
			this.label7.AutoSize = ((bool)(resources.GetObject("label7.AutoSize")));
			this.label7.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("label7.Dock")));
			this.label7.Enabled = ((bool)(resources.GetObject("label7.Enabled")));
			this.label7.Font = ((System.Drawing.Font)(resources.GetObject("label7.Font")));
			help.SetHelpKeyword(this.label7, resources.GetString("label7.HelpKeyword"));
			help.SetHelpNavigator(this.label7, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("label7.HelpNavigator"))));
			help.SetHelpString(this.label7, resources.GetString("label7.HelpString"));
			this.label7.Image = ((System.Drawing.Image)(resources.GetObject("label7.Image")));
			this.label7.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label7.ImageAlign")));
			this.label7.ImageIndex = ((int)(resources.GetObject("label7.ImageIndex")));
			this.label7.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("label7.ImeMode")));
			this.label7.Location = ((System.Drawing.Point)(resources.GetObject("label7.Location")));
			this.label7.Name = "label7";
			this.label7.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("label7.RightToLeft")));
			help.SetShowHelp(this.label7, ((bool)(resources.GetObject("label7.ShowHelp"))));
			this.label7.Size = ((System.Drawing.Size)(resources.GetObject("label7.Size")));
			this.label7.TabIndex = ((int)(resources.GetObject("label7.TabIndex")));
			this.label7.Text = resources.GetString("label7.Text");
			this.label7.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label7.TextAlign")));
			tlt.SetToolTip(this.label7, resources.GetString("label7.ToolTip"));
			this.label7.Visible = ((bool)(resources.GetObject("label7.Visible")));
			// 
			// cmbDerivate
			// 
			((System.Windows.Forms.Control)(this.cmbDerivate)).AccessibleDescription = resources.GetString("cmbDerivate.AccessibleDescription");
			((System.Windows.Forms.Control)(this.cmbDerivate)).AccessibleName = resources.GetString("cmbDerivate.AccessibleName");
			((System.Windows.Forms.Control)(this.cmbDerivate)).Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("cmbDerivate.Anchor")));
			((System.Windows.Forms.ScrollableControl)(this.cmbDerivate)).AutoScroll = ((bool)(resources.GetObject("cmbDerivate.AutoScroll")));
			((System.Windows.Forms.ScrollableControl)(this.cmbDerivate)).AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("cmbDerivate.AutoScrollMargin")));
			((System.Windows.Forms.ScrollableControl)(this.cmbDerivate)).AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("cmbDerivate.AutoScrollMinSize")));
			this.cmbDerivate.BackBorderColor = System.Drawing.Color.Black;
			((System.Windows.Forms.Control)(this.cmbDerivate)).BackColor = System.Drawing.SystemColors.Window;
			this.cmbDerivate.BackEndColor = System.Drawing.Color.White;
			((System.Windows.Forms.Control)(this.cmbDerivate)).BackgroundImage = ((System.Drawing.Image)(resources.GetObject("cmbDerivate.BackgroundImage")));
			this.cmbDerivate.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbDerivate.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbDerivate.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbDerivate.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbDerivate.ButtonStartColor = System.Drawing.Color.Navy;
			((System.Windows.Forms.Control)(this.cmbDerivate)).Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("cmbDerivate.Dock")));
			this.cmbDerivate.DrawBorder = true;
			((System.Windows.Forms.Control)(this.cmbDerivate)).Enabled = ((bool)(resources.GetObject("cmbDerivate.Enabled")));
			((System.Windows.Forms.Control)(this.cmbDerivate)).Font = ((System.Drawing.Font)(resources.GetObject("cmbDerivate.Font")));
			((System.Windows.Forms.Control)(this.cmbDerivate)).ForeColor = System.Drawing.SystemColors.WindowText;
			help.SetHelpKeyword(((System.Windows.Forms.Control)(this.cmbDerivate)), resources.GetString("cmbDerivate.HelpKeyword"));
			help.SetHelpNavigator(((System.Windows.Forms.Control)(this.cmbDerivate)), ((System.Windows.Forms.HelpNavigator)(resources.GetObject("cmbDerivate.HelpNavigator"))));
			help.SetHelpString(((System.Windows.Forms.Control)(this.cmbDerivate)), resources.GetString("cmbDerivate.HelpString"));
			((System.Windows.Forms.Control)(this.cmbDerivate)).ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("cmbDerivate.ImeMode")));
			((System.Windows.Forms.Control)(this.cmbDerivate)).Location = ((System.Drawing.Point)(resources.GetObject("cmbDerivate.Location")));
			this.cmbDerivate.MaxItems = 8;
			((System.Windows.Forms.Control)(this.cmbDerivate)).Name = "cmbDerivate";
			this.cmbDerivate.Radius = 0;
			((System.Windows.Forms.Control)(this.cmbDerivate)).RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("cmbDerivate.RightToLeft")));
			this.cmbDerivate.SelectedIndex = -1;
			this.cmbDerivate.SelectedItem = null;
			help.SetShowHelp(((System.Windows.Forms.Control)(this.cmbDerivate)), ((bool)(resources.GetObject("cmbDerivate.ShowHelp"))));
			((System.Windows.Forms.Control)(this.cmbDerivate)).Size = ((System.Drawing.Size)(resources.GetObject("cmbDerivate.Size")));
			((System.Windows.Forms.Control)(this.cmbDerivate)).TabIndex = ((int)(resources.GetObject("cmbDerivate.TabIndex")));
			tlt.SetToolTip(((System.Windows.Forms.Control)(this.cmbDerivate)), resources.GetString("cmbDerivate.ToolTip"));
			((System.Windows.Forms.Control)(this.cmbDerivate)).Visible = ((bool)(resources.GetObject("cmbDerivate.Visible")));
			// 
			// chk5
			// 
			((System.Windows.Forms.Control)(this.chk5)).AccessibleDescription = resources.GetString("chk5.AccessibleDescription");
			((System.Windows.Forms.Control)(this.chk5)).AccessibleName = resources.GetString("chk5.AccessibleName");
			((System.Windows.Forms.Control)(this.chk5)).Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("chk5.Anchor")));
			((System.Windows.Forms.ScrollableControl)(this.chk5)).AutoScroll = ((bool)(resources.GetObject("chk5.AutoScroll")));
			((System.Windows.Forms.ScrollableControl)(this.chk5)).AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("chk5.AutoScrollMargin")));
			((System.Windows.Forms.ScrollableControl)(this.chk5)).AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("chk5.AutoScrollMinSize")));
			((System.Windows.Forms.Control)(this.chk5)).BackgroundImage = ((System.Drawing.Image)(resources.GetObject("chk5.BackgroundImage")));
			this.chk5.BorderColor = System.Drawing.Color.FromArgb(((System.Byte)(224)), ((System.Byte)(224)), ((System.Byte)(224)));
			this.chk5.Caption = "Azzera I e D al cambio di Xp Interno";
			this.chk5.Checked = false;
			this.chk5.CheckerColor = System.Drawing.SystemColors.WindowText;
			((System.Windows.Forms.Control)(this.chk5)).Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("chk5.Dock")));
			((System.Windows.Forms.Control)(this.chk5)).Enabled = ((bool)(resources.GetObject("chk5.Enabled")));
			((System.Windows.Forms.Control)(this.chk5)).Font = ((System.Drawing.Font)(resources.GetObject("chk5.Font")));
			((System.Windows.Forms.Control)(this.chk5)).ForeColor = System.Drawing.SystemColors.WindowText;
			help.SetHelpKeyword(((System.Windows.Forms.Control)(this.chk5)), resources.GetString("chk5.HelpKeyword"));
			help.SetHelpNavigator(((System.Windows.Forms.Control)(this.chk5)), ((System.Windows.Forms.HelpNavigator)(resources.GetObject("chk5.HelpNavigator"))));
			help.SetHelpString(((System.Windows.Forms.Control)(this.chk5)), resources.GetString("chk5.HelpString"));
			((System.Windows.Forms.Control)(this.chk5)).ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("chk5.ImeMode")));
			((System.Windows.Forms.Control)(this.chk5)).Location = ((System.Drawing.Point)(resources.GetObject("chk5.Location")));
			((System.Windows.Forms.Control)(this.chk5)).Name = "chk5";
			((System.Windows.Forms.Control)(this.chk5)).RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("chk5.RightToLeft")));
			help.SetShowHelp(((System.Windows.Forms.Control)(this.chk5)), ((bool)(resources.GetObject("chk5.ShowHelp"))));
			((System.Windows.Forms.Control)(this.chk5)).Size = ((System.Drawing.Size)(resources.GetObject("chk5.Size")));
			((System.Windows.Forms.Control)(this.chk5)).TabIndex = ((int)(resources.GetObject("chk5.TabIndex")));
			this.chk5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			tlt.SetToolTip(((System.Windows.Forms.Control)(this.chk5)), resources.GetString("chk5.ToolTip"));
			((System.Windows.Forms.Control)(this.chk5)).Visible = ((bool)(resources.GetObject("chk5.Visible")));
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
			this.Controls.Add(((System.Windows.Forms.Control)(this.chk5)));
			this.Controls.Add(((System.Windows.Forms.Control)(this.label7)));
			this.Controls.Add(((System.Windows.Forms.Control)(this.cmbDerivate)));
			this.Controls.Add(((System.Windows.Forms.Control)(this.label6)));
			this.Controls.Add(((System.Windows.Forms.Control)(this.cmbTloop)));
			this.Controls.Add(((System.Windows.Forms.Control)(this.chk4)));
			this.Controls.Add(((System.Windows.Forms.Control)(this.label5)));
			this.Controls.Add(((System.Windows.Forms.Control)(this.cmbEY)));
			this.Controls.Add(((System.Windows.Forms.Control)(this.label3)));
			this.Controls.Add(((System.Windows.Forms.Control)(this.cmbXp)));
			this.Controls.Add(((System.Windows.Forms.Control)(this.chk3)));
			this.Controls.Add(((System.Windows.Forms.Control)(this.label4)));
			this.Controls.Add(((System.Windows.Forms.Control)(this.cmbY)));
			this.Controls.Add(((System.Windows.Forms.Control)(this.chk2)));
			this.Controls.Add(((System.Windows.Forms.Control)(this.chk1)));
			this.Controls.Add(((System.Windows.Forms.Control)(this.label2)));
			this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
			this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
			help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			help.SetHelpString(this, resources.GetString("$this.HelpString"));
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
			this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
			this.MaximumSize = ((System.Drawing.Size)(resources.GetObject("$this.MaximumSize")));
			this.MinimumSize = ((System.Drawing.Size)(resources.GetObject("$this.MinimumSize")));
			this.Name = "UIPID";
			this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
			help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
			this.Text = resources.GetString("$this.Text");
			tlt.SetToolTip(this, resources.GetString("$this.ToolTip"));
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.Controls.SetChildIndex(this.label2, 0);
			this.Controls.SetChildIndex(this.chk1, 0);
			this.Controls.SetChildIndex(this.chk2, 0);
			this.Controls.SetChildIndex(this.cmbY, 0);
			this.Controls.SetChildIndex(this.label4, 0);
			this.Controls.SetChildIndex(this.chk3, 0);
			this.Controls.SetChildIndex(this.cmbXp, 0);
			this.Controls.SetChildIndex(this.label3, 0);
			this.Controls.SetChildIndex(this.cmbEY, 0);
			this.Controls.SetChildIndex(this.label5, 0);
			this.Controls.SetChildIndex(this.chk4, 0);
			this.Controls.SetChildIndex(this.cmbTloop, 0);
			this.Controls.SetChildIndex(this.label6, 0);
			this.Controls.SetChildIndex(this.cmbDerivate, 0);
			this.Controls.SetChildIndex(this.label7, 0);
			this.Controls.SetChildIndex(this.chk5, 0);
			this.ResumeLayout(false);

		}
		#endregion

		private void UIPID_Paint(object sender, System.Windows.Forms.PaintEventArgs e) {
			// The frame is aligned with cmbEY and uses its border colour. It runs from 2 pixels
			// above chk1 to 3 pixels below chk5.
			System.Drawing.Rectangle r = new System.Drawing.Rectangle(this.cmbEY.Left, this.chk1.Top - 2, this.cmbEY.Width, this.chk5.Bottom - this.chk1.Top + 5);
			using (System.Drawing.Pen p = new System.Drawing.Pen(this.cmbEY.BorderColor)) {
				e.Graphics.DrawRectangle(p, r);
			}
		}

		/// <summary>
		/// Wired to the OK button in InitializeComponent. Each cast unboxes a selected item, so
		/// each box must hold items of exactly that type. A box with no selection yields null, and
		/// unboxing null throws.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e) {
			m_block.YType = (Pin.Types)this.cmbY.SelectedItem;
			m_block.EY = (bool)this.cmbEY.SelectedItem;
			m_block.CentralXp = (bool)this.cmbXp.SelectedItem;
			m_block.DerivateLoop = (byte)this.cmbDerivate.SelectedItem;
			m_block.Cycles = (byte)(int)this.cmbTloop.SelectedItem;
			m_block.XpChangeNotResetI = !this.chk5.Checked;

			RalroVio.Controls.Pin pin = m_block.GetPin("Xc");
			RalroVio.Controls.Pin pin2 = m_block.GetPin("Ec");
			pin.Hide = !this.chk3.Checked;
			// Ec is hidden whenever Xc is hidden, whatever chk4 shows.
			pin2.Hide = (!this.chk3.Checked || !this.chk4.Checked);
			pin = m_block.GetPin("E");
			pin.Hide = !this.chk1.Checked;
			pin = m_block.GetPin("Xp");
			pin.Hide = !this.chk2.Checked;
		}

		/// <summary>
		/// Ticking chk3 also ticks and enables chk4. Unticking chk3 clears and locks chk4.
		/// </summary>
		private void chk3_PostClick(object sender, System.EventArgs e) {
			if (chk3.Checked) {
				this.chk4.Checked = true;
				this.chk4.Enabled = true;
			}
			if (!chk3.Checked) {
				this.chk4.Checked = false;
				this.chk4.Enabled = false;
			}
		}

		/// <summary>
		/// Puts the loop time chosen here onto the block so the setpoints dialog can see it. On OK
		/// the new value stays on the block even if this dialog is later cancelled.
		/// </summary>
		private void btnSetpoints_Click(object sender, System.EventArgs e) {
			byte oldCycle = m_block.Cycles;
			m_block.Cycles = (byte)(int)this.cmbTloop.SelectedItem;
			UISPPID form = new UISPPID(m_block);
			if (form.ShowDialog(this) != System.Windows.Forms.DialogResult.OK) {
				m_block.Cycles = oldCycle;
			}
		}

		/// <summary>
		/// Applies the same enable rule for chk5 that the constructor uses, each time chk2 is
		/// clicked.
		/// </summary>
		private void chk2_PostClick(object sender, System.EventArgs e) {
			// Se ho utilizzato il setpoint esterno e modifico il valore interno,
			// non azzero l'integrale e la derivata. In modo sicuro.
			this.chk5.Enabled = !this.chk2.Checked;
		}

	} //End UIPID -----------------
}
