/*
 * Edits a fixed-address block: the constructor copies its name, remark and show-remark flag into
 * the dialog, keeping the name read-only and the remark editable, and OK writes back only the
 * remark and the flag.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using RalroVio.Controls;


namespace PLCSketch.UI
{
    public class UIFixedAddressConst : UICodeBlockBase
	{
		#region .Ctors
        public UIFixedAddressConst() 
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}
        public UIFixedAddressConst(FixedAddressBlock block, FBDProgram program) : base( block ,program)
		{  
			InitializeComponent();
            bn = block;
            txtName.Text = bn.Name;
            txtRemark.Text = bn.Remark;
            chkShowRemark.Checked = bn.ShowRemark;
            // Must follow InitializeComponent, which makes the remark read-only; the designer
            // constructor keeps it read-only.
            txtRemark.ReadOnly =false;
		}
		#endregion
        #region Dispose
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if ( components != null )
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }
        #endregion
        private System.ComponentModel.IContainer components;

        #region InitializeComponent
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIFixedAddressConst));
            this.panBottom.SuspendLayout();
            this.SuspendLayout();
            // 
            // txtName
            // 
            this.txtName.ReadOnly = true;
            help.SetShowHelp(this.txtName, ((bool)(resources.GetObject("txtName.ShowHelp"))));
            // 
            // txtRemark
            // 
            this.txtRemark.ReadOnly = true;
            help.SetShowHelp(this.txtRemark, ((bool)(resources.GetObject("txtRemark.ShowHelp"))));
            // 
            // panBottom
            // 
            resources.ApplyResources(this.panBottom, "panBottom");
            help.SetShowHelp(this.panBottom, ((bool)(resources.GetObject("panBottom.ShowHelp"))));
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
            // 
            // $this
            // 
            resources.ApplyResources(this, "$this");
            help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            help.SetHelpString(this, resources.GetString("$this.HelpString"));
            this.Name = "UIFixedAddressConst";
            help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
		#endregion

        private void btnOK_Click(object sender, System.EventArgs e)
        {
            // The name is not written back, matching its read-only field.
            bn.Remark = txtRemark.Text;
            bn.ShowRemark = chkShowRemark.Checked;
        }
	}
}
