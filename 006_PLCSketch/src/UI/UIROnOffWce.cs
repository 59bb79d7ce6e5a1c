/*
 * Edits the settings of an ROnOffBlockWce in a panel. The constructor fills the three select boxes
 * and sets the checkers from the block's stored values and its pins' Hide and Connected flags.
 * btnOK_Click writes the selections back to the block and its pins. chk3_PostClick keeps the Ec
 * checker tied to the Xc checker. btnSetpoints_Click puts the chosen loop time on the block before
 * opening the setpoint dialog, and restores the old value if that dialog is not confirmed.
 */
namespace PLCSketch.UI {
	using System;
	using System.ComponentModel;
	using System.Drawing;
	using System.Text;
	using System.Windows.Forms;
	using RalroVio.Controls;

	/// <summary>
	/// Descrizione di riepilogo per UIROnOffWce.
	/// </summary>
	public class UIROnOffWce : UICodeBlockBase {
		/// <summary>
		/// Set only by the block-taking constructor; it stays null when the parameterless
		/// constructor is used.
		/// </summary>
		private ROnOffBlockWce m_block;
		private System.Windows.Forms.Label label2;
		private Checker chk1;
		private SelectBox cmbSteps;
		private System.Windows.Forms.Label label4;
		private Checker chk3;
		private Checker chk4;
		private Checker chkXpi;
		private Checker chkExternalXp;
		private System.Windows.Forms.Label label3;
		private SelectBox cmbXp;
		private Label label6;
        private SelectBox cmbTloop;
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Builds the controls only, with no block bound, so the handlers that read m_block cannot
		/// work on an instance made this way.
		/// </summary>
		public UIROnOffWce() {
			//
			// Necessario per il supporto di Progettazione Windows Form
			//
			InitializeComponent();
		}

		public UIROnOffWce(ROnOffBlockWce block, FBDProgram program)
			: base(block, program) {
			m_block = block;
			//
			// Necessario per il supporto di Progettazione Windows Form
			//
			InitializeComponent();

			this.cmbXp.AddItem(false, App.Resources.GetString("STRING_BLOCK_RONOFF_XPSIDE"));
			this.cmbXp.AddItem(true, App.Resources.GetString("STRING_BLOCK_RONOFF_XPCENTRAL"));


			this.cmbSteps.AddItem(1, App.Resources.GetString("STRING_BLOCK_RONOFF_G1"));
			this.cmbSteps.AddItem(2, App.Resources.GetString("STRING_BLOCK_RONOFF_G2"));
			this.cmbSteps.AddItem(3, App.Resources.GetString("STRING_BLOCK_RONOFF_G3"));
			this.cmbSteps.AddItem(4, App.Resources.GetString("STRING_BLOCK_RONOFF_G4"));
			cmbSteps.SelectedItem = block.Steps;

            // PLCCycle is truncated to whole milliseconds and given a floor of 2, so every label
            // below is a whole multiple of that base.
            double baseValue = Math.Max((int)m_block.PLCCycle(), 2); // Valori interi per eliminare il rumore delle virgole
            // Each key is the number of extra cycles, so it shows baseValue times (key + 1); with
            // a 10 ms cycle, key 9 shows "100 ms" and key 19 shows "0.20 s".
            cmbTloop.AddItem(0, string.Format("{0:##0} ms", (baseValue * 1)));
            cmbTloop.AddItem(1, string.Format("{0:##0} ms", (baseValue * 2)));
            cmbTloop.AddItem(3, string.Format("{0:##0} ms", (baseValue * 4)));
            cmbTloop.AddItem(4, string.Format("{0:##0} ms", (baseValue * 5)));
            cmbTloop.AddItem(9, string.Format("{0:##0} ms", (baseValue * 10)));
            cmbTloop.AddItem(14, string.Format("{0:##0} ms", (baseValue * 15)));
            cmbTloop.AddItem(19, string.Format("{0:##0.00} s", (baseValue * 20 / 1000.0)));
            cmbTloop.AddItem(24, string.Format("{0:##0.00} s", (baseValue * 25 / 1000.0)));
            cmbTloop.AddItem(29, string.Format("{0:##0.00} s", (baseValue * 30 / 1000.0)));
            cmbTloop.AddItem(39, string.Format("{0:##0.00} s", (baseValue * 40 / 1000.0)));
            cmbTloop.AddItem(49, string.Format("{0:##0.00} s", (baseValue * 50 / 1000.0)));
            cmbTloop.AddItem(99, string.Format("{0:##0.00} s", (baseValue * 100 / 1000.0)));
            cmbTloop.AddItem(199, string.Format("{0:##0.00} s", (baseValue * 200 / 1000.0)));
            cmbTloop.AddItem(999, string.Format("{0:##0.00} s", (baseValue * 1000 / 1000.0)));
            cmbTloop.AddItem(1999, string.Format("{0:##0.00} s", (baseValue * 2000 / 1000.0)));
            cmbTloop.AddItem(2999, string.Format("{0:##0.00} s", (baseValue * 3000 / 1000.0)));
            cmbTloop.AddItem(4999, string.Format("{0:##0.00} s", (baseValue * 5000 / 1000.0)));
            cmbTloop.AddItem(5999, string.Format("{0:##0} min", (baseValue * 6000 / 60000.0)));
            cmbTloop.AddItem(11999, string.Format("{0:##0} min", (baseValue * 12000 / 60000.0)));
            cmbTloop.AddItem(29999, string.Format("{0:##0} min", (baseValue * 30000 / 60000.0)));

            // The keys above are int, so the stored ushort is converted to int to match one of
            // them.
            cmbTloop.SelectedItem = Convert.ToInt32(m_block.ROnOffLoopCycles);
			cmbXp.SelectedItem = m_block.CentralXp;
			Paint += new System.Windows.Forms.PaintEventHandler(this.UIROnOff_Paint);
            #region CheckboxState
            //Enabled Pin
            Pin pin = m_block.GetPin("E");
            // A checker is ticked when its pin is shown, and disabled once the pin is wired so a
            // connected pin cannot be hidden.
            chk1.Checked = !pin.Hide;
            chk1.Enabled = !pin.Connected;

            //Xp Pin
            pin = m_block.GetPin("Xp");
            chkExternalXp.Checked = !pin.Hide;
            chkExternalXp.Enabled = !pin.Connected;

            //Setpoint correction
            Pin pinXc = m_block.GetPin("Xc");
            Pin pinEc = m_block.GetPin("Ec");
            chk3.Checked = !pinXc.Hide;
            chk3.Enabled = !pinXc.Connected;

            chk4.Checked = !pinEc.Hide;
            // Ec can only be offered while Xc is shown; if either pin is wired both checkers are
            // locked. With Xc wired and Ec free, chk4 is enabled again.
            if (!chk3.Checked)
                chk4.Enabled = false;
            if (pinEc.Connected || pinXc.Connected) 
            {
                chk3.Enabled = false;
                chk4.Enabled = false;
            }
            if (pinXc.Connected && !pinEc.Connected) 
            {
                chk4.Enabled = true;
            }
            Pin pin1 = m_block.GetPin("Y1");
            Pin pin2 = m_block.GetPin("Y2");
            Pin pin3 = m_block.GetPin("Y3");
            Pin pin4 = m_block.GetPin("Y4");
            // The step count is locked as soon as any of Y1 to Y4 is wired.
            this.cmbSteps.Enabled = !pin1.Connected && !pin2.Connected && !pin3.Connected && !pin4.Connected;
            chkXpi.Checked = m_block.DoubleXp;
            #endregion
            chk3.PostClick += new Checker.PostClickDelegate(this.chk3_PostClick);
        }

        protected override void Dispose(bool disposing) {
			if (disposing && components != null) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Codice generato da Progettazione Windows Form
		/// <summary>
		/// Metodo necessario per il supporto della finestra di progettazione.
		/// Non modificare il contenuto del metodo con l'editor di codice.
		/// </summary>
		private void InitializeComponent() {
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIROnOffWce));
			this.label2 = new System.Windows.Forms.Label();
			this.chk1 = new RalroVio.Controls.Checker();
			this.chkExternalXp = new RalroVio.Controls.Checker();
			this.chk3 = new RalroVio.Controls.Checker();
			this.label3 = new System.Windows.Forms.Label();
			this.cmbXp = new RalroVio.Controls.SelectBox();
			this.chk4 = new RalroVio.Controls.Checker();
			this.label6 = new System.Windows.Forms.Label();
			this.cmbTloop = new RalroVio.Controls.SelectBox();
			this.label4 = new System.Windows.Forms.Label();
			this.cmbSteps = new RalroVio.Controls.SelectBox();
			this.chkXpi = new RalroVio.Controls.Checker();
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
			this.chk1.Caption = "Utilizza Abilitazione (E)";
			this.chk1.Checked = false;
			this.chk1.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chk1.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chk1, "chk1");
			this.chk1.Name = "chk1";
			this.help.SetShowHelp(this.chk1, ((bool)(resources.GetObject("chk1.ShowHelp"))));
			this.chk1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// chkExternalXp
			// 
			this.chkExternalXp.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.chkExternalXp.Caption = "Setpoint esterno (Xp)";
			this.chkExternalXp.Checked = false;
			this.chkExternalXp.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chkExternalXp.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chkExternalXp, "chkExternalXp");
			this.chkExternalXp.Name = "chkExternalXp";
			this.help.SetShowHelp(this.chkExternalXp, ((bool)(resources.GetObject("chkExternalXp.ShowHelp"))));
			this.chkExternalXp.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// chk3
			// 
			this.chk3.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.chk3.Caption = "Correzione Setpoint (Xc)";
			this.chk3.Checked = false;
			this.chk3.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chk3.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chk3, "chk3");
			this.chk3.Name = "chk3";
			this.help.SetShowHelp(this.chk3, ((bool)(resources.GetObject("chk3.ShowHelp"))));
			this.chk3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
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
			this.help.SetShowHelp(this.cmbXp, ((bool)(resources.GetObject("cmbXp.ShowHelp"))));
			// 
			// chk4
			// 
			this.chk4.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.chk4.Caption = "Utilizza abilitazione correzione (Ec)";
			this.chk4.Checked = false;
			this.chk4.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chk4.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chk4, "chk4");
			this.chk4.Name = "chk4";
			this.help.SetShowHelp(this.chk4, ((bool)(resources.GetObject("chk4.ShowHelp"))));
			this.chk4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// label6
			// 
			resources.ApplyResources(this.label6, "label6");
			this.label6.Name = "label6";
			this.help.SetShowHelp(this.label6, ((bool)(resources.GetObject("label6.ShowHelp"))));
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
			this.help.SetShowHelp(this.cmbTloop, ((bool)(resources.GetObject("cmbTloop.ShowHelp"))));
			// 
			// label4
			// 
			resources.ApplyResources(this.label4, "label4");
			this.label4.Name = "label4";
			this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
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
			this.help.SetShowHelp(this.cmbSteps, ((bool)(resources.GetObject("cmbSteps.ShowHelp"))));
			// 
			// chkXpi
			// 
			this.chkXpi.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.chkXpi.Caption = "Utilizza setpoint azione inversa separato";
			this.chkXpi.Checked = false;
			this.chkXpi.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chkXpi.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chkXpi, "chkXpi");
			this.chkXpi.Name = "chkXpi";
			this.help.SetShowHelp(this.chkXpi, ((bool)(resources.GetObject("chkXpi.ShowHelp"))));
			this.chkXpi.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// UIROnOffWce
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.chkXpi);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.cmbSteps);
			this.Controls.Add(this.label6);
			this.Controls.Add(this.cmbTloop);
			this.Controls.Add(this.chk4);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.cmbXp);
			this.Controls.Add(this.chk3);
			this.Controls.Add(this.chkExternalXp);
			this.Controls.Add(this.chk1);
			this.Controls.Add(this.label2);
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
			this.Name = "UIROnOffWce";
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.Controls.SetChildIndex(this.label2, 0);
			this.Controls.SetChildIndex(this.chk1, 0);
			this.Controls.SetChildIndex(this.chkExternalXp, 0);
			this.Controls.SetChildIndex(this.chk3, 0);
			this.Controls.SetChildIndex(this.cmbXp, 0);
			this.Controls.SetChildIndex(this.label3, 0);
			this.Controls.SetChildIndex(this.chk4, 0);
			this.Controls.SetChildIndex(this.cmbTloop, 0);
			this.Controls.SetChildIndex(this.label6, 0);
			this.Controls.SetChildIndex(this.cmbSteps, 0);
			this.Controls.SetChildIndex(this.label4, 0);
			this.Controls.SetChildIndex(this.chkXpi, 0);
			this.ResumeLayout(false);

		}
		#endregion
		private void UIROnOff_Paint(object sender, PaintEventArgs e) {
			// Frames the checker area using the step box's horizontal extent, from just above chk1
			// to just below chk4.
			Rectangle rectSteps = new Rectangle(cmbSteps.Left, chk1.Top - 2, cmbSteps.Width, chk4.Bottom - chk1.Top + 5);
			using (Pen linepen = new Pen(cmbSteps.BorderColor)) {
				e.Graphics.DrawRectangle(linepen, rectSteps);

			}
		}

		private void btnOK_Click(object sender, EventArgs e) {
			// The casts unbox the bool and int keys added in the constructor, so each select box
			// must hold a selection here.
			m_block.CentralXp = (bool)this.cmbXp.SelectedItem;
			m_block.ROnOffLoopCycles = (ushort)(int)this.cmbTloop.SelectedItem;  
            m_block.Steps = (int)cmbSteps.SelectedItem;
			m_block.DoubleXp = chkXpi.Checked;
			Pin pin;
			Pin pinEc;
			pin = m_block.GetPin("Xc");
			pinEc = m_block.GetPin("Ec");
			pin.Hide = !chk3.Checked;
			// Ec is hidden whenever Xc is hidden, whatever chk4 says.
			pinEc.Hide = (!chk3.Checked || !chk4.Checked);
			pin = m_block.GetPin("E");
			pin.Hide = !chk1.Checked;
			pin = m_block.GetPin("Xp");
			pin.Hide = !chkExternalXp.Checked;
		}

		/// <summary>
		/// Ticking Xc also ticks Ec but does not re-enable it; unticking clears and disables Ec.
		/// </summary>
		private void chk3_PostClick(object sender, EventArgs e) {
			if (chk3.Checked)
				chk4.Checked = true;
			if (!chk3.Checked) {
				chk4.Checked = false;
				chk4.Enabled = false;
			}
		}

		private void chk2_PostClick(object sender, EventArgs e) {
			// Separate reverse-action setpoint is offered only while the external Xp checker is
			// unticked.
			chkXpi.Enabled = !chkExternalXp.Checked;
		}

		private void btnSetpoints_Click(object sender, EventArgs e) {
			UInt32 oldCicli = m_block.ROnOffLoopCycles;
			
			// UISPROnOffWce receives the block itself, so the loop time is applied first. On any
			// result other than OK the earlier value is put back; on OK it stays even if the panel
			// is later cancelled.
			m_block.ROnOffLoopCycles = (ushort)((int)cmbTloop.SelectedItem);
			UISPROnOffWce sp = new UISPROnOffWce(m_block);
			if (sp.ShowDialog(this) != DialogResult.OK) {
				m_block.ROnOffLoopCycles = (UInt16)oldCicli;
			}
		}
	}
}
