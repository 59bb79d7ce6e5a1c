/*
 * Edits one ROnOffBlock in a dialog. The block constructor fills the three select boxes, then sets
 * each pin checker from that pin's Hide and Connected state. btnOK_Click writes the selections and
 * checker states back into the block's properties and pin Hide flags. chk3_PostClick keeps the Ec
 * checker in step with the Xc checker. btnSetpoints_Click lends the chosen loop time to a setpoint
 * sub-dialog and puts the old value back unless that dialog returns OK.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using CalvoRix.Lib;
using RalroVio.Controls;

namespace PLCSketch.UI
{
	/// <summary>
	/// Summary description for UIROnOff.
	/// </summary>
	public class UIROnOff : UICodeBlockBase
	{
		/// <summary>
		/// The block being edited; assigned only by the block constructor.
		/// </summary>
		private ROnOffBlock		m_block;
		private System.Windows.Forms.Label label2;
		private RalroVio.Controls.Checker chk1;
		private RalroVio.Controls.Checker chk2;
		private System.Windows.Forms.Label label3;
		private RalroVio.Controls.SelectBox cmbXp;
		private RalroVio.Controls.Checker chk3;
		private RalroVio.Controls.Checker chk4;
		private System.Windows.Forms.Label label6;
		private RalroVio.Controls.SelectBox cmbTloop;
		private System.Windows.Forms.Label label4;
		private RalroVio.Controls.SelectBox cmbSteps;
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Builds the controls only: m_block stays unassigned and the select boxes get no items.
		/// </summary>
		public UIROnOff() 
		{
			InitializeComponent();
		}

		/// <summary>
		/// Costruisce una finestra di dialogo per le istanze
		/// di blocco di tipo RONOFF
		/// </summary>
		public UIROnOff(ROnOffBlock block, FBDProgram program) 
			: base(block, program)
		{
			m_block = block;
			InitializeComponent();

			// The keys are bools so that btnOK_Click can cast the selection straight back into
			// CentralXp.
			cmbXp.AddItem(false, App.Resources.GetString("STRING_BLOCK_RONOFF_XPSIDE"));
			cmbXp.AddItem(true, App.Resources.GetString("STRING_BLOCK_RONOFF_XPCENTRAL"));

			// The keys are the step counts 1 to 4, read back as int into Steps.
			cmbSteps.AddItem(1, App.Resources.GetString("STRING_BLOCK_RONOFF_G1"));
			cmbSteps.AddItem(2, App.Resources.GetString("STRING_BLOCK_RONOFF_G2"));
			cmbSteps.AddItem(3, App.Resources.GetString("STRING_BLOCK_RONOFF_G3"));
			cmbSteps.AddItem(4, App.Resources.GetString("STRING_BLOCK_RONOFF_G4"));
			cmbSteps.SelectedItem = block.Steps;

			// The PLC cycle is truncated to int and clamped to at least 2, so a 1.5 cycle gives ts
			// = 2.
			double ts = Math.Max((int)m_block.PLCCycle(), 2);
			// Each key k labels a loop time of (k+1)*ts, and the key itself is what gets stored in
			// Cycles. For example, with ts = 5, key 9 shows 10*5 = "50 ms" and key 199 shows
			// 1000/1000 = "1.00 s".
			if (ts < 10)
			{
				cmbTloop.AddItem(0,  string.Format("{0:##0} ms", 1.0*ts));
				cmbTloop.AddItem(1,  string.Format("{0:##0} ms", 2.0*ts));
				cmbTloop.AddItem(3,  string.Format("{0:##0} ms", 4.0*ts));
				cmbTloop.AddItem(4,  string.Format("{0:##0} ms", 5.0*ts));
				cmbTloop.AddItem(9,  string.Format("{0:##0} ms", 10.0*ts));
				cmbTloop.AddItem(14, string.Format("{0:##0} ms", 15.0*ts));
				cmbTloop.AddItem(19, string.Format("{0:##0} ms", 20.0*ts));
				cmbTloop.AddItem(24, string.Format("{0:##0} ms", 25.0*ts));
				cmbTloop.AddItem(29, string.Format("{0:##0} ms", 30.0*ts));
				cmbTloop.AddItem(39, string.Format("{0:##0} ms", 40.0*ts));
				cmbTloop.AddItem(49, string.Format("{0:##0} ms", 50.0*ts));
				cmbTloop.AddItem(99, string.Format("{0:##0.00} s", 100.0*ts/1000.0));
				cmbTloop.AddItem(199,string.Format("{0:##0.00} s", 200.0*ts/1000.0));
			}
			else if (ts < 100)
			{
				// For 10 <= ts < 100, keys from 19 upward switch to seconds. For example, ts = 20
				// with key 19 shows 400/1000 = "0.40 s".
				cmbTloop.AddItem(0,  string.Format("{0:##0} ms", 1.0*ts));
				cmbTloop.AddItem(1,  string.Format("{0:##0} ms", 2.0*ts));
				cmbTloop.AddItem(3,  string.Format("{0:##0} ms", 4.0*ts));
				cmbTloop.AddItem(4,  string.Format("{0:##0} ms", 5.0*ts));
				cmbTloop.AddItem(9,  string.Format("{0:##0} ms", 10.0*ts));
				cmbTloop.AddItem(14, string.Format("{0:##0} ms", 15.0*ts));
				cmbTloop.AddItem(19, string.Format("{0:##0.00} s", 20.0*ts/1000.0));
				cmbTloop.AddItem(24, string.Format("{0:##0.00} s", 25.0*ts/1000.0));
				cmbTloop.AddItem(29, string.Format("{0:##0.00} s", 30.0*ts/1000.0));
				cmbTloop.AddItem(39, string.Format("{0:##0.00} s", 40.0*ts/1000.0));
				cmbTloop.AddItem(49, string.Format("{0:##0.00} s", 50.0*ts/1000.0));
				cmbTloop.AddItem(99, string.Format("{0:##0.00} s", 100.0*ts/1000.0));
				cmbTloop.AddItem(199,string.Format("{0:##0.00} s", 200.0*ts/1000.0));
			}
			else if (ts >= 100)
			{
				// For ts of 100 or more, every entry is shown in seconds.
				cmbTloop.AddItem(0,  string.Format("{0:##0.00} s", 1.0*ts/1000.0));
				cmbTloop.AddItem(1,  string.Format("{0:##0.00} s", 2.0*ts/1000.0));
				cmbTloop.AddItem(3,  string.Format("{0:##0.00} s", 4.0*ts/1000.0));
				cmbTloop.AddItem(4,  string.Format("{0:##0.00} s", 5.0*ts/1000.0));
				cmbTloop.AddItem(9,  string.Format("{0:##0.00} s", 10.0*ts/1000.0));
				cmbTloop.AddItem(14, string.Format("{0:##0.00} s", 15.0*ts/1000.0));
				cmbTloop.AddItem(19, string.Format("{0:##0.00} s", 20.0*ts/1000.0));
				cmbTloop.AddItem(24, string.Format("{0:##0.00} s", 25.0*ts/1000.0));
				cmbTloop.AddItem(29, string.Format("{0:##0.00} s", 30.0*ts/1000.0));
				cmbTloop.AddItem(39, string.Format("{0:##0.00} s", 40.0*ts/1000.0));
				cmbTloop.AddItem(49, string.Format("{0:##0.00} s", 50.0*ts/1000.0));
				cmbTloop.AddItem(99, string.Format("{0:##0.00} s", 100.0*ts/1000.0));
				cmbTloop.AddItem(199,string.Format("{0:##0.00} s", 200.0*ts/1000.0));
			}

			cmbTloop.SelectedItem = (int)m_block.Cycles;
			cmbXp.SelectedItem = m_block.CentralXp;

			this.Paint += new System.Windows.Forms.PaintEventHandler(this.UIROnOff_Paint);

			// A checker is ticked when its pin is shown, and it is disabled when the pin is
			// connected, so a wired pin keeps its current visibility.
			RalroVio.Controls.Pin pin = m_block.GetPin("E");
			chk1.Checked = !pin.Hide;
			chk1.Enabled = !pin.Connected;

			pin = m_block.GetPin("Xp");
			chk2.Checked = !pin.Hide;
			chk2.Enabled = !pin.Connected;

			// Ec follows Xc. chk4 is disabled while Xc is unchecked, and both checkers are
			// disabled when either pin is connected.
			pin = m_block.GetPin("Xc");
			RalroVio.Controls.Pin pin2 = m_block.GetPin("Ec");
			chk3.Checked = !pin.Hide;
			chk3.Enabled = !pin.Connected;
			chk4.Checked = !pin2.Hide;

			if (!chk3.Checked)
				chk4.Enabled = false;

			if (pin2.Connected || pin.Connected)
			{
				chk3.Enabled = false;
				chk4.Enabled = false;
			}

			// This runs last and re-enables chk4 only when Xc is connected and Ec is not, since
			// Xc then stays shown.
			if (pin.Connected && !pin2.Connected)
				chk4.Enabled = true;

			pin  = m_block.GetPin("Y1");
			pin2 = m_block.GetPin("Y2");
			RalroVio.Controls.Pin pin3 = m_block.GetPin("Y3");
			RalroVio.Controls.Pin pin4 = m_block.GetPin("Y4");

			// The step count can only change while none of Y1 to Y4 is connected.
			cmbSteps.Enabled = !pin.Connected && !pin2.Connected && !pin3.Connected && !pin4.Connected;

			chk3.PostClick +=new Checker.PostClickDelegate(chk3_PostClick);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Codice generato da Progettazione Windows Form

		/// <summary>
		/// Metodo necessario per il supporto della finestra di progettazione.
		/// Non modificare il contenuto del metodo con l'editor di codice.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIROnOff));
			this.label2 = new System.Windows.Forms.Label();
			this.chk1 = new RalroVio.Controls.Checker();
			this.chk2 = new RalroVio.Controls.Checker();
			this.chk3 = new RalroVio.Controls.Checker();
			this.label3 = new System.Windows.Forms.Label();
			this.cmbXp = new RalroVio.Controls.SelectBox();
			this.chk4 = new RalroVio.Controls.Checker();
			this.label6 = new System.Windows.Forms.Label();
			this.cmbTloop = new RalroVio.Controls.SelectBox();
			this.label4 = new System.Windows.Forms.Label();
			this.cmbSteps = new RalroVio.Controls.SelectBox();
			this.SuspendLayout();
			// 
			// txtName
			// 
			help.SetShowHelp(this.txtName, ((bool)(resources.GetObject("txtName.ShowHelp"))));
			// 
			// txtRemark
			// 
			help.SetShowHelp(this.txtRemark, ((bool)(resources.GetObject("txtRemark.ShowHelp"))));
			// 
			// btnOK
			// 
			help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
			resources.ApplyResources(this.btnCancel, "btnCancel");
			// 
			// chkShowRemark
			// 
			help.SetShowHelp(this.chkShowRemark, ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
			// 
			// btnSetpoints
			// 
			help.SetShowHelp(this.btnSetpoints, ((bool)(resources.GetObject("btnSetpoints.ShowHelp"))));
			resources.ApplyResources(this.btnSetpoints, "btnSetpoints");
			this.btnSetpoints.Click += new System.EventHandler(this.btnSetpoints_Click);
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
			// 
			// chk1
			// 
			this.chk1.BorderColor = System.Drawing.Color.FromArgb(((System.Byte)(224)), ((System.Byte)(224)), ((System.Byte)(224)));
			this.chk1.Caption = "Utilizza Abilitazione (E)";
			this.chk1.Checked = false;
			this.chk1.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chk1.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chk1, "chk1");
			this.chk1.Name = "chk1";
			help.SetShowHelp(this.chk1, ((bool)(resources.GetObject("chk1.ShowHelp"))));
			this.chk1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// chk2
			// 
			this.chk2.BorderColor = System.Drawing.Color.FromArgb(((System.Byte)(224)), ((System.Byte)(224)), ((System.Byte)(224)));
			this.chk2.Caption = "Setpoint esterno (Xp)";
			this.chk2.Checked = false;
			this.chk2.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chk2.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chk2, "chk2");
			this.chk2.Name = "chk2";
			help.SetShowHelp(this.chk2, ((bool)(resources.GetObject("chk2.ShowHelp"))));
			this.chk2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// chk3
			// 
			this.chk3.BorderColor = System.Drawing.Color.FromArgb(((System.Byte)(224)), ((System.Byte)(224)), ((System.Byte)(224)));
			this.chk3.Caption = "Correzione Setpoint (Xc)";
			this.chk3.Checked = false;
			this.chk3.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chk3.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chk3, "chk3");
			this.chk3.Name = "chk3";
			help.SetShowHelp(this.chk3, ((bool)(resources.GetObject("chk3.ShowHelp"))));
			this.chk3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
			// 
			// cmbXp
			// 
			this.cmbXp.BackBorderColor = System.Drawing.Color.Black;
			this.cmbXp.BackColor = System.Drawing.SystemColors.Window;
			this.cmbXp.BackEndColor = System.Drawing.Color.White;
			this.cmbXp.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbXp.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbXp.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbXp.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbXp.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbXp.DrawBorder = true;
			this.cmbXp.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbXp, "cmbXp");
			this.cmbXp.MaxItems = 8;
			this.cmbXp.Name = "cmbXp";
			this.cmbXp.Radius = 0;
			this.cmbXp.SelectedIndex = -1;
			this.cmbXp.SelectedItem = null;
			help.SetShowHelp(this.cmbXp, ((bool)(resources.GetObject("cmbXp.ShowHelp"))));
			// 
			// chk4
			// 
			this.chk4.BorderColor = System.Drawing.Color.FromArgb(((System.Byte)(224)), ((System.Byte)(224)), ((System.Byte)(224)));
			this.chk4.Caption = "Utilizza abilitazione correzione (Ec)";
			this.chk4.Checked = false;
			this.chk4.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chk4.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chk4, "chk4");
			this.chk4.Name = "chk4";
			help.SetShowHelp(this.chk4, ((bool)(resources.GetObject("chk4.ShowHelp"))));
			this.chk4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// label6
			// 
			resources.ApplyResources(this.label6, "label6");
			this.label6.Name = "label6";
			help.SetShowHelp(this.label6, ((bool)(resources.GetObject("label6.ShowHelp"))));
			// 
			// cmbTloop
			// 
			this.cmbTloop.BackBorderColor = System.Drawing.Color.Black;
			this.cmbTloop.BackColor = System.Drawing.SystemColors.Window;
			this.cmbTloop.BackEndColor = System.Drawing.Color.White;
			this.cmbTloop.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbTloop.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbTloop.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbTloop.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbTloop.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbTloop.DrawBorder = true;
			this.cmbTloop.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbTloop, "cmbTloop");
			this.cmbTloop.MaxItems = 8;
			this.cmbTloop.Name = "cmbTloop";
			this.cmbTloop.Radius = 0;
			this.cmbTloop.SelectedIndex = -1;
			this.cmbTloop.SelectedItem = null;
			help.SetShowHelp(this.cmbTloop, ((bool)(resources.GetObject("cmbTloop.ShowHelp"))));
			// 
			// label4
			// 
			resources.ApplyResources(this.label4, "label4");
			this.label4.Name = "label4";
			help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
			// 
			// cmbSteps
			// 
			this.cmbSteps.BackBorderColor = System.Drawing.Color.Black;
			this.cmbSteps.BackColor = System.Drawing.SystemColors.Window;
			this.cmbSteps.BackEndColor = System.Drawing.Color.White;
			this.cmbSteps.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbSteps.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbSteps.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbSteps.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbSteps.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbSteps.DrawBorder = true;
			this.cmbSteps.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbSteps, "cmbSteps");
			this.cmbSteps.MaxItems = 8;
			this.cmbSteps.Name = "cmbSteps";
			this.cmbSteps.Radius = 0;
			this.cmbSteps.SelectedIndex = -1;
			this.cmbSteps.SelectedItem = null;
			help.SetShowHelp(this.cmbSteps, ((bool)(resources.GetObject("cmbSteps.ShowHelp"))));
			// 
			// UIROnOff
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.label4);
			this.Controls.Add(this.cmbSteps);
			this.Controls.Add(this.label6);
			this.Controls.Add(this.cmbTloop);
			this.Controls.Add(this.chk4);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.cmbXp);
			this.Controls.Add(this.chk3);
			this.Controls.Add(this.chk2);
			this.Controls.Add(this.chk1);
			this.Controls.Add(this.label2);
			help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			help.SetHelpString(this, resources.GetString("$this.HelpString"));
			this.Name = "UIROnOff";
			help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.Controls.SetChildIndex(this.label2, 0);
			this.Controls.SetChildIndex(this.chk1, 0);
			this.Controls.SetChildIndex(this.chk2, 0);
			this.Controls.SetChildIndex(this.chk3, 0);
			this.Controls.SetChildIndex(this.cmbXp, 0);
			this.Controls.SetChildIndex(this.label3, 0);
			this.Controls.SetChildIndex(this.chk4, 0);
			this.Controls.SetChildIndex(this.cmbTloop, 0);
			this.Controls.SetChildIndex(this.label6, 0);
			this.Controls.SetChildIndex(this.cmbSteps, 0);
			this.Controls.SetChildIndex(this.label4, 0);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		private void UIROnOff_Paint(object sender, PaintEventArgs e)
		{
			// The frame spans cmbSteps horizontally and runs from 2 px above chk1 to 3 px below
			// chk4 (top -2, height +5).
			Rectangle rect = new Rectangle(this.cmbSteps.Left, this.chk1.Top-2, this.cmbSteps.Width, this.chk4.Bottom - this.chk1.Top + 5);
			using (System.Drawing.Pen p = new System.Drawing.Pen(this.cmbSteps.BorderColor))
			{
				e.Graphics.DrawRectangle(p, rect);
			}
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			m_block.CentralXp = (bool)this.cmbXp.SelectedItem;
			// The keys top out at 199, so the int-to-byte cast keeps the value.
			m_block.Cycles = (byte)(int)this.cmbTloop.SelectedItem;
			m_block.Steps = (int)cmbSteps.SelectedItem;

			RalroVio.Controls.Pin pinXc = m_block.GetPin("Xc");
			RalroVio.Controls.Pin pinEc = m_block.GetPin("Ec");
			pinXc.Hide = !chk3.Checked;
			// Ec is hidden whenever Xc is hidden, whatever chk4 shows.
			pinEc.Hide = !chk3.Checked || !chk4.Checked;

			m_block.GetPin("E").Hide = !chk1.Checked;
			m_block.GetPin("Xp").Hide = !chk2.Checked;
		}

		private void chk3_PostClick (object sender, EventArgs e)
		{
			// Ticking Xc also ticks Ec. Unticking Xc clears Ec and disables its checker.
			if (chk3.Checked)
				chk4.Checked = true;

			if (!chk3.Checked)
			{
				chk4.Checked = false;
				chk4.Enabled = false;
			}
		}

		private void btnSetpoints_Click(object sender, System.EventArgs e)
		{
			// The current selection is written into Cycles so the sub-dialog works with it. The
			// saved value is restored only if the sub-dialog does not return OK, so after OK the
			// new Cycles stays in the block.
			byte cycles = m_block.Cycles;
			m_block.Cycles = (byte)(int)this.cmbTloop.SelectedItem;

			UISPROnOff ui = new UISPROnOff(m_block);

			if (ui.ShowDialog(this) != DialogResult.OK)
			{
				m_block.Cycles = cycles;
			}
		}
	}
}
