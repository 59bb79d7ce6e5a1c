/*
 * Edits a comparer block's settings. The constructor fills the type list, copies the block's
 * Enable and Type into the controls, and locks any control whose matching input pin is already
 * wired. The OK handler writes both values back into the block. A paint handler frames the
 * checkbox area with the type list's border colour.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

using RalroVio.Controls;

namespace PLCSketch.UI
{
	public class UIComparerBlockSA : UICodeBlockBase
	{
		private ComparerBlockSA m_block;
		private System.Windows.Forms.Label label2;
		RalroVio.Controls.Checker chk2;
		private System.Windows.Forms.Label label1;
        private SelectBox cmbType;
		private System.ComponentModel.IContainer components;

		public UIComparerBlockSA()
		{
			InitializeComponent();
		}

		public UIComparerBlockSA(ComparerBlockSA block, FBDProgram program) : base(block, program)
		{
			m_block = block;
			InitializeComponent();

            // Only these four types can be chosen; each item's value is the enum member, and its
            // text is the entry at that member's index in Pin.TypeStrings.
            cmbType.AddItem(Pin.Types.BOOL		 , Pin.TypeStrings[(int)Pin.Types.BOOL]);
            cmbType.AddItem(Pin.Types.SINT		 , Pin.TypeStrings[(int)Pin.Types.SINT]);
            cmbType.AddItem(Pin.Types.INT		 , Pin.TypeStrings[(int)Pin.Types.INT]);
            cmbType.AddItem(Pin.Types.DINT		 , Pin.TypeStrings[(int)Pin.Types.DINT]);

			Paint += new PaintEventHandler(UILogicGate_Paint);

			chk2.Checked = m_block.Enable;

            Pin In0		= (Pin)m_block.Pins[0] ;
            Pin In1		= (Pin)m_block.Pins[1] ;
            Pin InE		= m_block.GetPin("E");
            
            // The enable option is locked while pin "E" is wired, and the type is locked while
            // either of the first two pins is wired.
            chk2.Enabled		=  !InE.Connected;
            cmbType.Enabled		=  !In0.Connected && !In1.Connected ;

            cmbType.SelectedItem = m_block.Type;    
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIComparerBlockSA));
            this.label2 = new System.Windows.Forms.Label();
            this.chk2 = new RalroVio.Controls.Checker();
            this.label1 = new System.Windows.Forms.Label();
            this.cmbType = new RalroVio.Controls.SelectBox();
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
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
            // 
            // chk2
            // 
            this.chk2.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk2.Caption = "Utilizza abilitazione";
            this.chk2.Checked = false;
            this.chk2.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk2.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk2, "chk2");
            this.chk2.Name = "chk2";
            this.help.SetShowHelp(this.chk2, ((bool)(resources.GetObject("chk2.ShowHelp"))));
            this.chk2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            this.help.SetShowHelp(this.label1, ((bool)(resources.GetObject("label1.ShowHelp"))));
            // 
            // cmbType
            // 
            this.cmbType.BackBorderColor = System.Drawing.Color.Black;
            this.cmbType.BackColor = System.Drawing.SystemColors.Window;
            this.cmbType.BackEndColor = System.Drawing.Color.White;
            this.cmbType.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbType.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbType.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbType.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbType.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbType.DrawBorder = true;
            this.cmbType.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbType, "cmbType");
            this.cmbType.MaxItems = 8;
            this.cmbType.Name = "cmbType";
            this.cmbType.Radius = 0;
            this.cmbType.SelectedIndex = -1;
            this.cmbType.SelectedItem = null;
            this.help.SetShowHelp(this.cmbType, ((bool)(resources.GetObject("cmbType.ShowHelp"))));
            // 
            // UIComparerBlockSA
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.label1);
            this.Controls.Add(this.cmbType);
            this.Controls.Add(this.chk2);
            this.Controls.Add(this.label2);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.Name = "UIComparer";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.chk2, 0);
            this.Controls.SetChildIndex(this.cmbType, 0);
            this.Controls.SetChildIndex(this.label1, 0);
            this.ResumeLayout(false);

		}
		#endregion

		private void UILogicGate_Paint(object sender, PaintEventArgs e)
		{
			// The frame is as wide as cmbType and runs from 2 px above chk2 to 3 px below it,
			// because its height is the checker's height plus 5.
			Rectangle	rec = new Rectangle(cmbType.Left, chk2.Top - 2, cmbType.Width, chk2.Bottom - chk2.Top + 5);
			using (Pen	pen = new Pen(cmbType.BorderColor))
			{
				e.Graphics.DrawRectangle(pen, rec);
			}
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			m_block.Enable	= chk2.Checked ;
            // The unboxing cast needs a selected item; with nothing selected it throws.
            m_block.Type    = (Pin.Types)cmbType.SelectedItem;
		}
	}
}
