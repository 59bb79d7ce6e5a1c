/*
 * Settings form for data blocks that combine two values into one or split one into two. The
 * constructor fills a single combo with the conversions for the block's concrete type and
 * preselects its ExtendedType. The OK handler casts the selected item back to that type's enum and
 * stores it in Type. The enum values are the combo items' keys, so no index mapping is needed
 * between the list and the block.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using RalroVio.Controls;

namespace PLCSketch.UI
{
	public class UIPopulator2Wce : UICodeBlockBase
	{
		/// <summary>
		/// Held as the shared base type so one form serves both the create and split variants.
		/// </summary>
		private Populator2BlockWce m_block;
		private RalroVio.Controls.SelectBox cmbTypes;
		private System.Windows.Forms.Label lblStructure;
		private System.ComponentModel.IContainer components;

		//Default Conctructor For The Designer
		public UIPopulator2Wce()
		{
			// This call is required by the Windows Form Designer.
			InitializeComponent();
		}

		public UIPopulator2Wce(Populator2BlockWce block,FBDProgram program)
			:base(block,program)
		{
			InitializeComponent();

			m_block=block;

			// The type test picks both the list and the enum used as keys; a block of neither type
			// leaves the combo empty.
			if (m_block is CreateDataBlockWce)
			{
				cmbTypes.AddItem(CreateDataBlockWce.Types.CREATE_8u8u_16u,	"Byte,Byte->Unsigned Short");
				cmbTypes.AddItem(CreateDataBlockWce.Types.CREATE_8u8u_16s,		"Byte,Byte->Short");
				cmbTypes.AddItem(CreateDataBlockWce.Types.CREATE_8s8s_16s,	"Signed Byte,Signed Byte->Short");
				cmbTypes.AddItem(CreateDataBlockWce.Types.CREATE_16u16u_32u,	"Unsigned Short,Unsigned Short->Unsigned Long");
				cmbTypes.AddItem(CreateDataBlockWce.Types.CREATE_16u16u_32s,	"Unsigned Short,Unsigned Short->Long");
				cmbTypes.AddItem(CreateDataBlockWce.Types.CREATE_16s16s_32s,	"Short,Short->Long");
				cmbTypes.SelectedItem=(m_block as CreateDataBlockWce).ExtendedType;
			}

			else if (m_block is SplitDataBlockWce)
			{
				cmbTypes.AddItem(SplitDataBlockWce.Types.SPLIT_16u_8u8u,	"Unsigned Short->Byte,Byte");
				cmbTypes.AddItem(SplitDataBlockWce.Types.SPLIT_16s_8u8u,	"Short->Byte,Byte");
				cmbTypes.AddItem(SplitDataBlockWce.Types.SPLIT_16s_8s8s,	"Short->Signed Byte,Signed Byte");
				cmbTypes.AddItem(SplitDataBlockWce.Types.SPLIT_32u_16u16u,	"Unsigned Long->Unsigned Short,Unsigned Short");
				cmbTypes.AddItem(SplitDataBlockWce.Types.SPLIT_32s_16u16u,	"Long->Unsigned Short,Unsigned Short");
				cmbTypes.AddItem(SplitDataBlockWce.Types.SPLIT_32s_16s16s,	"Long->Short,Short");
				cmbTypes.SelectedItem=(m_block as SplitDataBlockWce).ExtendedType;
			}
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if ( disposing )
			{
				if (components != null) 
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIPopulator2Wce));
			this.cmbTypes = new RalroVio.Controls.SelectBox();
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
			// cmbTypes
			// 
			this.cmbTypes.BackBorderColor = System.Drawing.Color.Black;
			this.cmbTypes.BackColor = System.Drawing.SystemColors.Window;
			this.cmbTypes.BackEndColor = System.Drawing.Color.White;
			this.cmbTypes.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbTypes.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbTypes.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbTypes.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbTypes.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbTypes.DrawBorder = true;
			this.cmbTypes.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbTypes, "cmbTypes");
			this.cmbTypes.MaxItems = 8;
			this.cmbTypes.Name = "cmbTypes";
			this.cmbTypes.Radius = 0;
			this.cmbTypes.SelectedIndex = -1;
			this.cmbTypes.SelectedItem = null;
			this.help.SetShowHelp(this.cmbTypes, ((bool)(resources.GetObject("cmbTypes.ShowHelp"))));
			// 
			// lblStructure
			// 
			resources.ApplyResources(this.lblStructure, "lblStructure");
			this.lblStructure.Name = "lblStructure";
			this.help.SetShowHelp(this.lblStructure, ((bool)(resources.GetObject("lblStructure.ShowHelp"))));
			// 
			// UIPopulator2Wce
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.cmbTypes);
			this.Controls.Add(this.lblStructure);
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
			this.Name = "UIPopulator2Wce";
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Controls.SetChildIndex(this.lblStructure, 0);
			this.Controls.SetChildIndex(this.cmbTypes, 0);
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.ResumeLayout(false);
		}
		#endregion

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// The same type test as the constructor decides which enum the selected item is cast
			// to; for any other block type nothing is written.
			if (m_block is CreateDataBlockWce)
			{
				(m_block as CreateDataBlockWce).Type=(CreateDataBlockWce.Types)cmbTypes.SelectedItem;
			}
			else if (m_block is SplitDataBlockWce)
			{
				(m_block as SplitDataBlockWce).Type=(SplitDataBlockWce.Types)cmbTypes.SelectedItem;
			}
		}
	}
}
