/*
 * Dialog that binds a populator code block to one of the project's structure types. The
 * constructor fills the selector with a leading no-structure entry and every project structure of
 * at most 16 atoms. It preselects the structure named by the block's Y pin for create blocks or X
 * pin for split blocks, and locks the choice once any pin is wired. OK hands the chosen structure
 * to the block's UpdateStructure.
 */
using System;
using RalroVio;
using RalroVio.Controls;

namespace PLCSketch.UI
{
	/// <summary>
	/// Summary description for UIPopulatorWce.
	/// </summary>
	public class UIPopulatorWce : UICodeBlockBase
	{
		private PopulatorBlockWce m_block = null;
		private RalroVio.Controls.SelectBox cmbStructures;
		private System.Windows.Forms.Label lblStructure;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		public UIPopulatorWce()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		public UIPopulatorWce(PopulatorBlockWce block, FBDProgram program) : base(block, program)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			m_block = block;

			// Entry 0 carries a null item and stands for no structure; btnOK relies on index 0 to
			// pass null.
			cmbStructures.AddItem(null, App.Resources.GetString("STRING_NOSTRUCTURE") );
			cmbStructures.SelectedIndex = 0;

			int iSel = 0;
			foreach(StructType structType in App.CurrentProject.Structures)
			{
				// Structures with more than 16 atoms are never offered, so a block naming one of
				// them falls back to entry 0.
				if (structType.Atoms.Count<=16) 
				{
					cmbStructures.AddItem(structType, structType.Name);
					if (m_block is CreateStructureBlockWce
						&& m_block.GetPin("Y").StructureName == structType.Name)
					{
						// Count - 1 is the index of the entry just added, e.g. the third structure
						// added gives Count 4 and index 3.
						iSel = cmbStructures.Count - 1;
					}
					if (m_block is SplitStructureBlockWce 
						&& m_block.GetPin("X").StructureName == structType.Name)
					{
						iSel = cmbStructures.Count - 1;
					}
				}
			}

			cmbStructures.SelectedIndex = iSel;

			foreach(RalroVio.Controls.Pin pin in m_block.Pins)
			{
				// One connected pin is enough to freeze the structure choice while wiring exists.
				if (pin.Connected)
				{
					cmbStructures.Enabled = false;
					break;
				}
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIPopulatorWce));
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
			// UIPopulatorWce
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.cmbStructures);
			this.Controls.Add(this.lblStructure);
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
			this.Name = "UIPopulatorWce";
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Controls.SetChildIndex(this.lblStructure, 0);
			this.Controls.SetChildIndex(this.cmbStructures, 0);
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.ResumeLayout(false);

		}
		#endregion

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			StructType structType = null;
			// Index 0 leaves structureType null, as does an unselected index of -1.
			if (cmbStructures.SelectedIndex > 0) structType = (StructType)cmbStructures.SelectedItem;
			m_block.UpdateStructure(true, structType);

		}
	}
}
