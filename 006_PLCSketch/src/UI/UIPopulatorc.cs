/*
 * Picks a project structure for a create-structure or split-structure block. The constructor lists
 * a no-structure entry, then each structure of at most 16 atoms. It preselects the one named on
 * the Y pin of a create block or the X pin of a split block, and disables the choice if any pin is
 * connected. OK passes the selection, or null, to UpdateStructure.
 */
using RalroVio.Controls;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace PLCSketch.UI
{
	public class UIPopulatorc : UICodeBlockBase
	{
		private System.ComponentModel.IContainer components = null;
		private RalroVio.Controls.SelectBox cmbStructures;
		private System.Windows.Forms.Label lblStructure;

		#region Constructor

		public UIPopulatorc()
		{
			InitializeComponent();
		}

		public UIPopulatorc(PopulatorBlockc block, FBDProgram program)
			: base(block, program)
		{
			InitializeComponent();

			m_block = block;

			// Entry 0 carries a null item, so index 0 means no structure. It stays selected when
			// no name matches.
			cmbStructures.AddItem(null, App.Resources.GetString("STRING_NOSTRUCTURE"));
			cmbStructures.SelectedIndex = 0;

			int index = 0;

			foreach (StructType structure in App.CurrentProject.Structures)
			{
				// Le strutture con più di 16 atomi non possono essere usate
				// per impostare i pin ingresso/uscita dei blocchi Spezza e Crea.
				if (structure.Atoms.Count > 16)
					continue;

				cmbStructures.AddItem(structure, structure.Name);

				if (m_block is CreateStructureBlockc && m_block.GetPin("Y").StructureName == structure.Name)
				{
					// Count - 1 is the position of the structure just added, so a later structure
					// with the same name would win.
					index = cmbStructures.Count - 1;
				}

				if (m_block is SplitStructureBlockc && m_block.GetPin("X").StructureName == structure.Name)
				{
					index = cmbStructures.Count - 1;
				}
			}

			cmbStructures.SelectedIndex = index;

			foreach (Pin pin in m_block.Pins)
			{
				if (pin.Connected)
				{
					cmbStructures.Enabled = false;
					break;
				}
			}
		}
		#endregion

		#region Component Designer generated code

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIPopulator));
			this.cmbStructures = new RalroVio.Controls.SelectBox();
			this.lblStructure = new System.Windows.Forms.Label();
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
			// cmbStructures
			// 
			this.cmbStructures.BackBorderColor = System.Drawing.Color.Black;
			this.cmbStructures.BackColor = System.Drawing.SystemColors.Window;
			this.cmbStructures.BackEndColor = System.Drawing.Color.White;
			this.cmbStructures.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbStructures.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbStructures.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbStructures.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbStructures.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbStructures.DrawBorder = true;
			this.cmbStructures.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbStructures, "cmbStructures");
			this.cmbStructures.MaxItems = 8;
			this.cmbStructures.Name = "cmbStructures";
			this.cmbStructures.Radius = 0;
			this.cmbStructures.SelectedIndex = -1;
			this.cmbStructures.SelectedItem = null;
			this.help.SetShowHelp(this.cmbStructures, ((bool)(resources.GetObject("cmbStructures.ShowHelp"))));
			// 
			// lblStructure
			// 
			resources.ApplyResources(this.lblStructure, "lblStructure");
			this.lblStructure.Name = "lblStructure";
			this.help.SetShowHelp(this.lblStructure, ((bool)(resources.GetObject("lblStructure.ShowHelp"))));
			// 
			// UIPopulator
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.cmbStructures);
			this.Controls.Add(this.lblStructure);
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
			this.Name = "UIPopulator";
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Controls.SetChildIndex(this.lblStructure, 0);
			this.Controls.SetChildIndex(this.cmbStructures, 0);
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.ResumeLayout(false);
		}
		#endregion

		#region Private

		private PopulatorBlockc m_block = null;

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			StructType structure = null;

			// Index 0 or -1 leaves structure null, which is passed on as no structure.
			if (cmbStructures.SelectedIndex > 0)
			{
				structure = (StructType)cmbStructures.SelectedItem;
			}

			m_block.UpdateStructure(true, structure);
		}

		#endregion
	}
}
