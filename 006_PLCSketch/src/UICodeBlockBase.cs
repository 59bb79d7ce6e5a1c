/*
 * A dialog for editing a block's name, remark and show-remark flag. The two-argument constructor
 * copies those values from the block into the controls. When OK is clicked, the new name is
 * compared against every other CodeBlock in all of the program's diagrams. Only if no match is
 * found are the values written back, PropertyAddressBlocks tied to the old name renamed, and the
 * dialog result set to OK.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Drawing;
using RalroVio.Controls;
using System.ComponentModel;

namespace PLCSketch
{
	public class UICodeBlockBase : Form
	{

		#region "Windows Form Designer generated code"
		/// <summary>
		/// The block being edited. It is set only by the two-argument constructor.
		/// </summary>
		protected Block bn;

		/// <summary>
		/// When this is null, OK sets the result without checking the name or writing anything
		/// back.
		/// </summary>
		private FBDProgram m_program;
		protected ExTextBox txtName;
		private Label lblName;
		protected ToolTip tlt;
		protected ExTextBox txtRemark;
		private Label label1;
		protected RalroVio.Controls.TitleBar panBottom;
		protected exButton btnOK;
		protected exButton btnCancel;
		protected Checker chkShowRemark;
        protected exButton btnSetpoints;
		public HelpProvider help;
		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		private System.ComponentModel.IContainer components;
        /// <summary>
        /// Leaves bn and m_program null, so OK only sets the dialog result.
        /// </summary>
        public UICodeBlockBase()
            : base()
		{
			//This call is required by the Windows Form Designer.
			InitializeComponent();

		}
		public UICodeBlockBase(Block block, FBDProgram program) : base()
		{
			//This call is required by the Windows Form Designer.
			InitializeComponent();

			bn = block;
			m_program = program;

			// Overrides the NONE filters set in InitializeComponent, limiting the name to
			// alphanumeric input.
			txtName.Filter = ExTextBox.Filters.ALPHANUMERIC;
			txtRemark.Filter = ExTextBox.Filters.NONE;

			txtName.Text = bn.Name;
			txtRemark.Text = bn.Remark;

			txtName.SelectionStart = 0;
			txtName.SelectionLength = 0;

			chkShowRemark.Checked = bn.ShowRemark;

            // Replaces the help keyword loaded from resources with the block's own.
            help.SetHelpKeyword(this, block.Help2);
            
		}

        protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (!(components == null))
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		//Required by the Windows Form Designer
		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(global::PLCSketch.UICodeBlockBase));
            this.txtName = new RalroVio.Controls.ExTextBox();
            this.lblName = new System.Windows.Forms.Label();
            this.tlt = new System.Windows.Forms.ToolTip(this.components);
            this.chkShowRemark = new RalroVio.Controls.Checker();
            this.txtRemark = new RalroVio.Controls.ExTextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.panBottom = new RalroVio.Controls.TitleBar();
            this.btnSetpoints = new RalroVio.Controls.exButton();
            this.btnOK = new RalroVio.Controls.exButton();
            this.btnCancel = new RalroVio.Controls.exButton();
            this.help = new System.Windows.Forms.HelpProvider();
            this.panBottom.SuspendLayout();
            this.SuspendLayout();
            // 
            // txtName
            // 
            this.txtName.AcceptsTab = true;
            this.txtName.BackColor = System.Drawing.SystemColors.Window;
            this.txtName.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtName.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
            this.txtName.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtName, "txtName");
            this.txtName.Name = "txtName";
            this.help.SetShowHelp(this.txtName, ((bool)(resources.GetObject("txtName.ShowHelp"))));
            this.txtName.Value = "";
            // 
            // lblName
            // 
            resources.ApplyResources(this.lblName, "lblName");
            this.lblName.Name = "lblName";
            this.help.SetShowHelp(this.lblName, ((bool)(resources.GetObject("lblName.ShowHelp"))));
            // 
            // chkShowRemark
            // 
            this.chkShowRemark.BorderColor = System.Drawing.SystemColors.ControlLight;
            this.chkShowRemark.Caption = "Checker";
            this.chkShowRemark.Checked = false;
            this.chkShowRemark.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkShowRemark.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkShowRemark, "chkShowRemark");
            this.chkShowRemark.Name = "chkShowRemark";
            this.help.SetShowHelp(this.chkShowRemark, ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
            this.chkShowRemark.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.tlt.SetToolTip(this.chkShowRemark, resources.GetString("chkShowRemark.ToolTip"));
            // 
            // txtRemark
            // 
            this.txtRemark.AcceptsTab = true;
            this.txtRemark.BackColor = System.Drawing.SystemColors.Window;
            this.txtRemark.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtRemark.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtRemark.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
            this.txtRemark.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtRemark, "txtRemark");
            this.txtRemark.Name = "txtRemark";
            this.help.SetShowHelp(this.txtRemark, ((bool)(resources.GetObject("txtRemark.ShowHelp"))));
            this.txtRemark.Value = "";
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            this.help.SetShowHelp(this.label1, ((bool)(resources.GetObject("label1.ShowHelp"))));
            // 
            // panBottom
            // 
            this.panBottom.Angle = 45F;
            this.panBottom.Border = true;
            this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
            this.panBottom.Controls.Add(this.btnSetpoints);
            this.panBottom.Controls.Add(this.btnOK);
            this.panBottom.Controls.Add(this.btnCancel);
            resources.ApplyResources(this.panBottom, "panBottom");
            this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
            this.panBottom.ForeColor = System.Drawing.Color.White;
            this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.panBottom.Name = "panBottom";
            this.help.SetShowHelp(this.panBottom, ((bool)(resources.GetObject("panBottom.ShowHelp"))));
            this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
            this.panBottom.Title = null;
            this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.TOP;
            // 
            // btnSetpoints
            // 
            resources.ApplyResources(this.btnSetpoints, "btnSetpoints");
            this.btnSetpoints.BackColor = System.Drawing.SystemColors.Control;
            this.btnSetpoints.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnSetpoints.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnSetpoints.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnSetpoints.Caption = "Setpoint";
            this.btnSetpoints.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnSetpoints.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnSetpoints.ForeColor = System.Drawing.Color.White;
            this.btnSetpoints.Image = global::PLCSketch.Properties.Resources.chiave;
            this.btnSetpoints.Name = "btnSetpoints";
            this.btnSetpoints.Radius = ((byte)(8));
            this.help.SetShowHelp(this.btnSetpoints, ((bool)(resources.GetObject("btnSetpoints.ShowHelp"))));
            this.btnSetpoints.TrasparentColor = System.Drawing.Color.Purple;
            // 
            // btnOK
            // 
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.BackColor = System.Drawing.SystemColors.Control;
            this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnOK.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnOK.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnOK.Caption = "Ok";
            this.btnOK.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnOK.ForeColor = System.Drawing.Color.White;
            this.btnOK.Image = global::PLCSketch.Properties.Resources.check2;
            this.btnOK.Name = "btnOK";
            this.btnOK.Radius = ((byte)(9));
            this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
            this.btnOK.TrasparentColor = System.Drawing.Color.Purple;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
            this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnCancel.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnCancel.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnCancel.Caption = "Annulla";
            this.btnCancel.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.ForeColor = System.Drawing.Color.White;
            this.btnCancel.Image = global::PLCSketch.Properties.Resources.croce2;
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Radius = ((byte)(8));
            this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
            this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // help
            // 
            resources.ApplyResources(this.help, "help");
            // 
            // UICodeBlockBase
            // 
            resources.ApplyResources(this, "$this");
            this.BackColor = System.Drawing.SystemColors.Window;
            this.Controls.Add(this.chkShowRemark);
            this.Controls.Add(this.panBottom);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.txtRemark);
            this.Controls.Add(this.txtName);
            this.Controls.Add(this.lblName);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UICodeBlockBase";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

		}

		#endregion

		#region "Events Metods"
		private void btnOK_Click(System.Object sender, System.EventArgs e)
		{
			if (this.m_program != null) {
				bool e1 = false;
                foreach (Diagram d in this.m_program.Diagrams) {
					foreach (Block b in d.Blocks) {
						// Skipping bn itself lets the user keep the unchanged name without a
						// clash. The comparison is exact, so it is case-sensitive.
						if (b is CodeBlock &&  b != bn &&  b.Name == txtName.Text) {
							e1 = true;
							break;
						}
					}
                    if (e1)
                        break;
				}

				if (!e1) {
					// The old name is kept because linked property blocks are still matched by it
					// after bn is renamed.
					string oldName = this.bn.Name;
					this.bn.Name = txtName.Text;
					this.bn.Remark = txtRemark.Text;
					this.bn.ShowRemark = this.chkShowRemark.Checked;
					if (this.bn is CodeBlock &&  ((CodeBlock)this.bn).HasProperties()) {
                        foreach (Diagram d in this.m_program.Diagrams) {
							foreach (Block b in d.Blocks) {
								// Renaming "Pump" to "Motor" turns a block with PropertyName
								// "Speed" and parent "Pump" into "Motor:Speed" with parent
								// "Motor".
								if (b is PropertyAddressBlock &&  ((PropertyAddressBlock)b).ParentIDCodeBlock == oldName) {
									((PropertyAddressBlock)b).Name = this.bn.Name + ":" + ((PropertyAddressBlock)b).PropertyName;
									((PropertyAddressBlock)b).ParentIDCodeBlock = this.bn.Name;
								}
							}
						}
					}
					
					// Setting DialogResult closes the modal dialog. On a duplicate name the dialog
					// stays open.
					this.DialogResult = DialogResult.OK;
				} else {
                    MessageBox.Show(App.Resources.GetString("MESSAGE_CODEBLOCK_ALREADYEXISTS"), App.Resources.GetString("MESSAGE_CAPTION_CODEBLOCK"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
			} else {
				this.DialogResult = DialogResult.OK;
			}
		}

		private void btnCancel_Click(System.Object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
		}

		#endregion

	}

}
