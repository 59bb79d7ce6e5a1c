/*
 * Shows and edits the settings of a SampleAndHoldBlockC. It offers one data type, out of BOOL,
 * SINT, INT and DINT, and on OK applies it to both pin X and pin Y. It also lets the user show or
 * hide the enable pin E. The type cannot be changed while X or Y is connected, and E cannot be
 * hidden while it is wired.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using RalroVio.Controls;
using PLCSketch.UI;


namespace PLCSketch.UI
{
	public class UISampleHoldC : PLCSketch.UICodeBlockBase
	{
		SampleAndHoldBlockC m_block;	
		private System.Windows.Forms.Label label2;
		private RalroVio.Controls.Checker chk2;
		private System.Windows.Forms.Label label5;
		private RalroVio.Controls.SelectBox cmbType;
		private System.ComponentModel.IContainer components;
		public UISampleHoldC()
		{
			InitializeComponent();

		}
		public UISampleHoldC(SampleAndHoldBlockC block, FBDProgram program):base(block,program)
		{
			InitializeComponent();			
			
			m_block=block;

			cmbType.AddItem(Pin.Types.BOOL, Pin.GetTextType(Pin.Types.BOOL));
			cmbType.AddItem(Pin.Types.SINT, Pin.GetTextType(Pin.Types.SINT));
			cmbType.AddItem(Pin.Types.INT, Pin.GetTextType(Pin.Types.INT));
			cmbType.AddItem(Pin.Types.DINT, Pin.GetTextType(Pin.Types.DINT));
						
			chk2.Checked=!this.m_block.GetPin("E").Hide;					
			chk2.Enabled=!m_block.GetPin("E").Connected;			
			
			// The initial type is read from Y alone, because OK always gives X and Y the same
			// type.
			cmbType.Enabled=!m_block.GetPin("X").Connected && !m_block.GetPin("Y").Connected;
			this.cmbType.SelectedItem=m_block.GetPin("Y").Type;

			this.Paint+=new PaintEventHandler(this.UISampleHoldSA_Paint);

			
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
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UISampleHoldC));
            this.label2 = new System.Windows.Forms.Label();
            this.chk2 = new RalroVio.Controls.Checker();
            this.label5 = new System.Windows.Forms.Label();
            this.cmbType = new RalroVio.Controls.SelectBox();
            this.panBottom.SuspendLayout();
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
            // panBottom
            // 
            resources.ApplyResources(this.panBottom, "panBottom");
            this.help.SetShowHelp(this.panBottom, ((bool)(resources.GetObject("panBottom.ShowHelp"))));
            // 
            // btnOK
            // 
            this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
            resources.ApplyResources(this.btnCancel, "btnCancel");
            // 
            // chkShowRemark
            // 
            this.help.SetShowHelp(this.chkShowRemark, ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
            // 
            // btnSetpoints
            // 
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
            this.chk2.Caption = "Utilizza il pin di enable";
            this.chk2.Checked = false;
            this.chk2.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk2.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk2, "chk2");
            this.chk2.Name = "chk2";
            this.help.SetShowHelp(this.chk2, ((bool)(resources.GetObject("chk2.ShowHelp"))));
            this.chk2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            this.help.SetShowHelp(this.label5, ((bool)(resources.GetObject("label5.ShowHelp"))));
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
            // $this
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.label5);
            this.Controls.Add(this.cmbType);
            this.Controls.Add(this.chk2);
            this.Controls.Add(this.label2);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
            this.Name = "UISampleHoldC";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.panBottom, 0);
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.chk2, 0);
            this.Controls.SetChildIndex(this.cmbType, 0);
            this.Controls.SetChildIndex(this.label5, 0);
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
		}

		private void UISampleHoldSA_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
						
			// The frame wraps chk2 alone, from 5 px above it to 4 px below it. For example, Top=50
			// and Bottom=70 give y=45 and height 29.
			Rectangle rt=new Rectangle(this.cmbType.Left,
				chk2.Top-5,
				cmbType.Width,
				chk2.Bottom-chk2.Top+9);
			using(Pen pn=new Pen(this.cmbType.BorderColor))
				e.Graphics.DrawRectangle(pn,rt);
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			this.m_block.GetPin("E").Hide=!this.chk2.Checked;
			// One selection is written to both pins so input and output keep the same type.
			Pin.Types t=(Pin.Types)this.cmbType.SelectedItem;
			m_block.GetPin("X").Type=t;
			m_block.GetPin("Y").Type=t;


		}
	}
}
