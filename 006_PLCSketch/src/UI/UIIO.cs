/*
 * Edits which PLC variable an IO block is bound to. The constructor fills a select box with the
 * variables that match the block's first pin, then selects the block's current variable. The OK
 * handler either copies the chosen variable onto the block and its pin, or clears the binding when
 * the placeholder entry is chosen. XIO blocks keep a remark the user can edit.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using RalroVio.Controls;

namespace PLCSketch.UI
{
	public class UIIO : UICodeBlockBase
	{
		private System.Windows.Forms.Label label1;
		private RalroVio.Controls.SelectBox cmbVariables;
		private System.ComponentModel.IContainer components = null;

		public UIIO()
		{
			InitializeComponent();
		}

		public UIIO(IOBlock block,FBDProgram program) : base(block,program)
		{
			InitializeComponent();

			bn = block;

			// Item 0 is a placeholder rather than a Variable, so btnOK_Click sees a non-IOVariable
			// selection and unbinds the block.
			cmbVariables.AddItem(0,App.Resources.GetString("STRING_NOIOASSOCIATED"));

			foreach (Variable v in program.PLC.Variables)
			{
				// XIO blocks list only XIOVariables, and all other blocks exclude them.
				if (block is XIOBlock && !(v is XIOVariable)) continue;
				if (!(block is XIOBlock) && v is XIOVariable) continue;

				if (block is XIOBlock) 
				{
					if (!(v is XIOVariable)) continue;	
					if (Pin.GetTypeLen(v.Type) != Pin.GetTypeLen(((Pin)block.Pins[0]).Type)) continue;
				}
				else 
				{
					if (!(v is IOVariable)) continue;
					// A variable is skipped when its Readable flag differs from the pin's Output
					// flag, unless the variable is writeable.
					if (v.Readable != ((Pin)block.Pins[0]).Output && !v.Writeable) continue;
					if (v.Type != ((Pin)block.Pins[0]).Type) continue;
					if (Pin.GetTypeLen(v.Type) != Pin.GetTypeLen(((Pin)block.Pins[0]).Type)) continue;
				}

				cmbVariables.AddItem(v,v.Name + (v.Remark == ""?"":"(" + v.Remark + ")"));
			}
			
			if (block.VariableID == 0)
			{
				cmbVariables.SelectedIndex = 0;
			}

			// This runs after the index-0 default, so the lookup result decides the final
			// selection.
			cmbVariables.SelectedItem = program.PLC.GetVariableByID(block.VariableID);

			txtName.ReadOnly = true;

			if (bn is XIOBlock)
			{
				txtRemark.ReadOnly = false;
				txtRemark.Text = bn.Remark;
			}
		}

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
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIIO));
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
			this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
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
			// UIIO
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.label1);
			this.Controls.Add(this.cmbVariables);
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.Name = "UIIO";
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.Controls.SetChildIndex(this.cmbVariables, 0);
			this.Controls.SetChildIndex(this.label1, 0);
			this.ResumeLayout(false);

		}
		#endregion

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// When the select box is disabled, OK leaves the block unchanged.
			if (cmbVariables.Enabled)
			{
				object x = cmbVariables.SelectedItem;

				if (x is IOVariable)
				{
					IOVariable v = (IOVariable)x;

					bn.Name = v.Name;

					// XIO blocks keep the remark typed by the user and take on the variable's
					// type, while other blocks copy the variable's own remark.
					if (bn is XIOBlock) 
					{		
						bn.Remark = txtRemark.Text;
						((Pin)bn.Pins[0]).Type = v.Type;
					}
					else
					{
						bn.Remark = v.Remark;	
					}

					((IOBlock)bn).VariableID	= v.ID;
					((IOBlock)bn).Local			= cmbVariables.SelectedText.Substring(0,1) == "L";
					((Pin)bn.Pins[0]).Address	= v.Address;
					((Pin)bn.Pins[0]).Len		= v.Len;
					((Pin)bn.Pins[0]).Allocated	= true;
				}
				else 
				{
					((VariableBlock)bn).VariableID = 0;
					((VariableBlock)bn).ResetVariable();
					((Pin)bn.Pins[0]).Allocated = false;
				}
			}
		}
	}
}
