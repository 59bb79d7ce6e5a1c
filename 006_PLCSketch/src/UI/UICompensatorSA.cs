/*
 * Edit dialog for a compensator block. The constructor copies the block's XYType and Enable into a
 * type selector and a checkbox. It greys out the checkbox when pin E is connected, and the type
 * selector when X or Y is. A paint handler draws a frame around the checkbox area. OK writes both
 * values back to the block, and the setpoints button opens a separate modal editor on the same
 * block.
 */
namespace PLCSketch.UI
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
	using System.Resources;
	
	public class UICompensatorSA : UICodeBlockBase
	{
		private CompensatorBlockSA m_block;

		private System.Windows.Forms.Label label2;
		private RalroVio.Controls.Checker chk1;
		private System.Windows.Forms.Label label4;
		private RalroVio.Controls.SelectBox cmbType;

		private System.ComponentModel.Container components = null;

		public UICompensatorSA()
		{
			InitializeComponent();
		}
		
		public UICompensatorSA(CompensatorBlockSA block, FBDProgram program) : base(block,program)
		{
			m_block=block;
			
			InitializeComponent();

			cmbType.AddItem(RalroVio.Controls.Pin.Types.Short, "Short");
			cmbType.AddItem(RalroVio.Controls.Pin.Types.UShort, "Unsigned Short");
			
			// The selection can only match once both entries have been added above.
			cmbType.SelectedItem=m_block.XYType;

			this.Paint += new PaintEventHandler(UILogicGate_Paint);

			chk1.Checked=m_block.Enable;

			RalroVio.Controls.Pin x=m_block.GetPin("X");
			RalroVio.Controls.Pin y=m_block.GetPin("Y");
			RalroVio.Controls.Pin e=m_block.GetPin("E");
			
			chk1.Enabled=!e.Connected;
			cmbType.Enabled=!x.Connected && !y.Connected;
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UICompensatorSA));
			this.label2 = new System.Windows.Forms.Label();
			this.chk1 = new RalroVio.Controls.Checker();
			this.label4 = new System.Windows.Forms.Label();
			this.cmbType = new RalroVio.Controls.SelectBox();
			this.SuspendLayout();

			this.help.SetShowHelp(this.txtName, ((bool)(resources.GetObject("txtName.ShowHelp"))));
			this.help.SetShowHelp(this.txtRemark, ((bool)(resources.GetObject("txtRemark.ShowHelp"))));
			this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));

			this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));

			this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
			resources.ApplyResources(this.btnCancel, "btnCancel");

			this.help.SetShowHelp(this.chkShowRemark, ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));

			this.btnSetpoints.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));

			this.help.SetShowHelp(this.btnSetpoints, ((bool)(resources.GetObject("btnSetpoints.ShowHelp"))));
			resources.ApplyResources(this.btnSetpoints, "btnSetpoints");
			this.btnSetpoints.Click += new System.EventHandler(this.btnSetpoints_Click);
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";

			this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
			this.chk1.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.chk1.Caption = "Utilizza Abilitazione";

			this.chk1.Checked = false;
			this.chk1.CheckerColor = System.Drawing.SystemColors.WindowText;

			this.chk1.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chk1, "chk1");
			this.chk1.Name = "chk1";

			this.help.SetShowHelp(this.chk1, ((bool)(resources.GetObject("chk1.ShowHelp"))));
			this.chk1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			resources.ApplyResources(this.label4, "label4");
			this.label4.Name = "label4";

			this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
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

			this.cmbType.MaxItems = ((System.Int32)(8));
			this.cmbType.Name = "cmbType";

			this.cmbType.Radius = ((System.Int32)(0));

			this.cmbType.SelectedIndex = -1;

			this.cmbType.SelectedItem = null;

			this.help.SetShowHelp(this.cmbType, ((bool)(resources.GetObject("cmbType.ShowHelp"))));

			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.label4);
			this.Controls.Add(this.cmbType);
			this.Controls.Add(this.chk1);
			this.Controls.Add(this.label2);
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.Name = "UICompensator";

			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.Controls.SetChildIndex(this.label2, 0);
			this.Controls.SetChildIndex(this.chk1, 0);
			this.Controls.SetChildIndex(this.cmbType, 0);
			this.Controls.SetChildIndex(this.label4, 0);
			this.ResumeLayout(false);
		}
		#endregion
		
		private void UILogicGate_Paint(object sender, PaintEventArgs e)
		{
			// The frame is as wide as cmbType and has a height of chk1's height plus 5, starting
			// 2px above chk1. So it ends 3px below chk1's bottom.
			Rectangle r=new Rectangle(cmbType.Left, chk1.Top-2, cmbType.Width, chk1.Bottom-chk1.Top+5);
			
			using(Pen p=new Pen(cmbType.BorderColor))
			{
				e.Graphics.DrawRectangle(p, r);
			}
		}
		
		
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			m_block.Enable=chk1.Checked;
			m_block.XYType=(RalroVio.Controls.Pin.Types)cmbType.SelectedItem;
			
			// After storing the settings, this clears the low three bits of configuration byte 8
			// and leaves the other five bits as they were.
			m_block.PrimitiveModule.ConfigurationBuffer[8]&=0xf8;
		}
		
		private void btnSetpoints_Click(object sender, System.EventArgs e)
		{
			UISPCompensatorSA ui=new UISPCompensatorSA(m_block);
			ui.ShowDialog(this);
		}
	}
}
