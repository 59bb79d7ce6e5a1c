/*
 * Edits an exchange-I/O block that links a block to one PLC exchange variable. The constructor
 * fills a select box with the PLC's TX variables for a TX block and its RX variables otherwise,
 * taking them from either a DDCWce or a DDCCompact. It keeps only variables whose type length
 * matches the block's first pin, then preselects the variable stored in the block's VariableID. On
 * OK, the chosen variable is copied onto the block and its first pin.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using RalroVio.Controls;
using LorleLor;
using CalvoRix.Lib;
using System.Text;


namespace PLCSketch.UI {
	/// <summary>
	/// Descrizione di riepilogo per UIExchangeIO.
	/// </summary>
	public class UIExchangeIO: PLCSketch.UICodeBlockBase {
		private System.Windows.Forms.Label label1;
		private RalroVio.Controls.SelectBox cmbVariables;
		/// <summary> 
		/// Variabile di progettazione necessaria.
		/// </summary>
		private System.ComponentModel.IContainer components;

		public UIExchangeIO()
			: base() {

			//
			// Necessario per il supporto di Progettazione Windows Form
			//
			InitializeComponent();
		}

		public UIExchangeIO(XExchangeIOBlock block, FBDProgram program)
			: base(block, program) {

			//
			// Necessario per il supporto di Progettazione Windows Form
			//
			InitializeComponent();

			// btnOK_Click writes the chosen variable through bn, so it must point at the edited
			// block.
			bn = block;

			// Index 0 holds a plain string, not a variable, so choosing it sends btnOK_Click down
			// the clearing branch.
			cmbVariables.AddItem(0, App.Resources.GetString("STRING_NOIOASSOCIATED"));

			if (block is PLCSketch.XExchangeIOTXBlock) {
				ArrayList vl = null;
				if (program.PLC is DDCWce) vl = (program.PLC as DDCWce).TXVariables;
				if (program.PLC is DDCCompact) vl = (program.PLC as DDCCompact).TXVariables;
				foreach (XExchangeIOVariable v in vl) {
					// Matching is by type length, not exact type, so a same-length variable of
					// another type is offered; OK then overwrites the pin type with the
					// variable's.
					if (RalroVio.Controls.Pin.GetTypeLen(v.Type) == RalroVio.Controls.Pin.GetTypeLen(((RalroVio.Controls.Pin)block.Pins[0]).Type))
						cmbVariables.AddItem(v, v.Name + (v.Remark == "" ? "" : "(" + v.Remark + ")"));
				}
			}
			else {
				ArrayList vl = null;
				if (program.PLC is DDCWce) vl = (program.PLC as DDCWce).RXVariables;
				if (program.PLC is DDCCompact) vl = (program.PLC as DDCCompact).RXVariables;
				foreach (XExchangeIOVariable v in vl) {
					if (RalroVio.Controls.Pin.GetTypeLen(v.Type) == RalroVio.Controls.Pin.GetTypeLen(((RalroVio.Controls.Pin)block.Pins[0]).Type))
						cmbVariables.AddItem(v, v.Name + (v.Remark == "" ? "" : "(" + v.Remark + ")"));
				}
			}

			//Show selected variables
			if (program.PLC is DDCWce) {
				// A VariableID of 0 means no variable is linked, which is what btnOK_Click stores
				// when the first entry is chosen.
				if (block.VariableID == 0) {
					cmbVariables.SelectedIndex = 0;
				}
				else if (block is XExchangeIOTXBlock) {
					cmbVariables.SelectedItem = (program.PLC as DDCWce).GetVariableTXByID(block.VariableID);
				}
				else if (block is XExchangeIORXBlock) {
					cmbVariables.SelectedItem = (program.PLC as DDCWce).GetVariableRXByID(block.VariableID);
				}
			}
			if (program.PLC is DDCCompact) {
				if (block.VariableID == 0) {
					cmbVariables.SelectedIndex = 0;
				}
				else if (block is XExchangeIOTXBlock) {
					cmbVariables.SelectedItem = (program.PLC as DDCCompact).GetVariableTXByID(block.VariableID);
				}
				else if (block is XExchangeIORXBlock) {
					cmbVariables.SelectedItem = (program.PLC as DDCCompact).GetVariableRXByID(block.VariableID);
				}
			}
			// This overrides InitializeComponent, which made txtRemark read-only.
			txtName.ReadOnly = true;
			txtRemark.ReadOnly = false;
			txtRemark.Text = bn.Remark;
		}

		/// <summary> 
		/// Pulire le risorse in uso.
		/// </summary>
		protected override void Dispose(bool disposing) {
			if (disposing) {
				if (components != null) {
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Codice generato da Progettazione Windows Form
		/// <summary> 
		/// Metodo necessario per il supporto della finestra di progettazione. Non modificare
		/// il contenuto del metodo con l'editor di codice.
		/// </summary>
		private void InitializeComponent() {
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PLCSketch.UI.UIExchangeIO));
			this.cmbVariables = new RalroVio.Controls.SelectBox();
			this.label1 = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// txtName
			// 
			this.help.SetShowHelp(this.txtName, ((bool)(resources.GetObject("txtName.ShowHelp"))));
			// 
			// txtRemark
			// 
			this.txtRemark.ReadOnly = true;
			this.help.SetShowHelp(this.txtRemark, ((bool)(resources.GetObject("txtRemark.ShowHelp"))));
			// 
			// btnOK
			// 
			this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
			// 
			// chkShowRemark
			// 
			this.help.SetShowHelp(this.chkShowRemark, ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
			// 
			// btnSetpoints
			// 
			this.help.SetShowHelp(this.btnSetpoints, ((bool)(resources.GetObject("btnSetpoints.ShowHelp"))));
			// 
			// cmbVariables
			// 
			this.cmbVariables.BackBorderColor = System.Drawing.Color.Black;
			this.cmbVariables.BackColor = System.Drawing.SystemColors.Window;
			this.cmbVariables.BackEndColor = System.Drawing.Color.White;
			this.cmbVariables.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbVariables.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbVariables.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbVariables.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbVariables.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbVariables.DrawBorder = true;
			this.cmbVariables.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbVariables, "cmbVariables");
			this.cmbVariables.MaxItems = 8;
			this.cmbVariables.Name = "cmbVariables";
			this.cmbVariables.Radius = 0;
			this.cmbVariables.SelectedIndex = -1;
			this.cmbVariables.SelectedItem = null;
			this.help.SetShowHelp(this.cmbVariables, ((bool)(resources.GetObject("cmbVariables.ShowHelp"))));
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			this.help.SetShowHelp(this.label1, ((bool)(resources.GetObject("label1.ShowHelp"))));
			// 
			// UIExchangeIO
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.label1);
			this.Controls.Add(this.cmbVariables);
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
			this.Name = "UIExchangeIO";
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.Controls.SetChildIndex(this.cmbVariables, 0);
			this.Controls.SetChildIndex(this.label1, 0);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		private void btnOK_Click(object sender, System.EventArgs e) {
			if (cmbVariables.Enabled) {

				object obj = cmbVariables.SelectedItem;
				// For a variable entry, the block takes its name, remark and ID, and the pin takes
				// its type, address and length. Local is true when the displayed text begins with
				// "L". Any other item resets the variable and marks the pin unallocated.
				if (obj is XExchangeIOVariable) {
					XExchangeIOVariable v = (XExchangeIOVariable)obj;
					bn.Name = v.Name;
					bn.Remark = txtRemark.Text;
					((RalroVio.Controls.Pin)bn.Pins[0]).Type = v.Type;
					(bn as XExchangeIOBlock).VariableID = v.ID;
					(bn as XExchangeIOBlock).Local = cmbVariables.SelectedText.Substring(0, 1) == "L";
					((RalroVio.Controls.Pin)bn.Pins[0]).Address = v.Address;
					((RalroVio.Controls.Pin)bn.Pins[0]).Len = v.Len;
					((RalroVio.Controls.Pin)bn.Pins[0]).Allocated = true;
				}
				else {
					((VariableBlock)bn).VariableID = 0;
					((VariableBlock)bn).ResetVariable();
					((RalroVio.Controls.Pin)bn.Pins[0]).Allocated = false;
				}
			}
		}
	}
}
