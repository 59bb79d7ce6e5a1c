/*
 * Shows and edits the settings of an ROnOffBlockC. The constructor fills two select boxes, one
 * with a bool for the Xp mode and one with the step counts 1 to 4, and preselects the block's
 * current values. It turns the visibility of pins E and Xp into checkboxes, and it locks any
 * control whose pins are wired. OK writes every choice back to the block. The setpoints button
 * opens a UISPROnOffC on the same block.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;

using RalroVio.Controls;


namespace PLCSketch.UI
{
	public class UIROnOffC : PLCSketch.UICodeBlockBase
	{
		ROnOffBlockC m_block;	
		private System.Windows.Forms.Label label2;
		private RalroVio.Controls.Checker chk1;
		private RalroVio.Controls.Checker chk2;
		private System.Windows.Forms.Label label3;
		private RalroVio.Controls.SelectBox cmbXp;
		private System.Windows.Forms.Label label4;
		private RalroVio.Controls.SelectBox cmbSteps;
		private System.ComponentModel.IContainer components;

		public UIROnOffC()
		{
			InitializeComponent();

		}
		/// <summary>
		/// Each preselection below only works if the value it sets matches an item that AddItem has
		/// already added.
		/// </summary>
		public UIROnOffC(ROnOffBlockC block, FBDProgram program):base(block,program)
		{
			m_block=block;
			
			

			InitializeComponent();			
			
			cmbXp.AddItem(false,App.Resources.GetString("STRING_BLOCK_RONOFF_XPSIDE"));
			cmbXp.AddItem(true, App.Resources.GetString("STRING_BLOCK_RONOFF_XPCENTRAL"));
			
			cmbSteps.AddItem(1,App.Resources.GetString("STRING_BLOCK_RONOFF_G1"));
			cmbSteps.AddItem(2,App.Resources.GetString("STRING_BLOCK_RONOFF_G2"));
			cmbSteps.AddItem(3,App.Resources.GetString("STRING_BLOCK_RONOFF_G3"));
			cmbSteps.AddItem(4,App.Resources.GetString("STRING_BLOCK_RONOFF_G4"));			
			cmbSteps.SelectedItem=block.Steps;
			
			cmbXp.SelectedItem=m_block.CentralXp;
			

			this.Paint+=new PaintEventHandler(this.UIROnOff_Paint);
			Pin tn;

			tn=m_block.GetPin("E");
			// A checked box means the pin is shown. The box is disabled while the pin is
			// connected, so a wired pin cannot be hidden.
			chk1.Checked=!tn.Hide;								
			chk1.Enabled=!tn.Connected;

			tn=m_block.GetPin("Xp");
			chk2.Checked=!tn.Hide;
			chk2.Enabled=!tn.Connected;

			Pin tn1,tn2,tn3,tn4;
			tn1=m_block.GetPin("Y1");
			tn2=m_block.GetPin("Y2");
			tn3=m_block.GetPin("Y3");
			tn4=m_block.GetPin("Y4");
			// The step count is locked while any one of Y1 to Y4 is wired.
			cmbSteps.Enabled= !tn1.Connected && !tn2.Connected &&
				              !tn3.Connected && !tn4.Connected;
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIROnOffC));
            this.label2 = new System.Windows.Forms.Label();
            this.chk1 = new RalroVio.Controls.Checker();
            this.chk2 = new RalroVio.Controls.Checker();
            this.label3 = new System.Windows.Forms.Label();
            this.cmbXp = new RalroVio.Controls.SelectBox();
            this.label4 = new System.Windows.Forms.Label();
            this.cmbSteps = new RalroVio.Controls.SelectBox();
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
            resources.ApplyResources(this.btnSetpoints, "btnSetpoints");
            this.btnSetpoints.Click += new System.EventHandler(this.btnSetpoints_Click);
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
            // 
            // chk1
            // 
            this.chk1.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk1.Caption = "Utilizza Abilitazione (E)";
            this.chk1.Checked = false;
            this.chk1.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk1.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk1, "chk1");
            this.chk1.Name = "chk1";
            this.help.SetShowHelp(this.chk1, ((bool)(resources.GetObject("chk1.ShowHelp"))));
            this.chk1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chk2
            // 
            this.chk2.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk2.Caption = "Setpoint esterno (Xp)";
            this.chk2.Checked = false;
            this.chk2.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk2.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk2, "chk2");
            this.chk2.Name = "chk2";
            this.help.SetShowHelp(this.chk2, ((bool)(resources.GetObject("chk2.ShowHelp"))));
            this.chk2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
            // 
            // cmbXp
            // 
            this.cmbXp.BackBorderColor = System.Drawing.Color.Black;
            this.cmbXp.BackColor = System.Drawing.SystemColors.Window;
            this.cmbXp.BackEndColor = System.Drawing.Color.White;
            this.cmbXp.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbXp.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbXp.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbXp.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbXp.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbXp.DrawBorder = true;
            this.cmbXp.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbXp, "cmbXp");
            this.cmbXp.MaxItems = 8;
            this.cmbXp.Name = "cmbXp";
            this.cmbXp.Radius = 0;
            this.cmbXp.SelectedIndex = -1;
            this.cmbXp.SelectedItem = null;
            this.help.SetShowHelp(this.cmbXp, ((bool)(resources.GetObject("cmbXp.ShowHelp"))));
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
            // 
            // cmbSteps
            // 
            this.cmbSteps.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSteps.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSteps.BackEndColor = System.Drawing.Color.White;
            this.cmbSteps.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbSteps.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSteps.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSteps.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbSteps.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbSteps.DrawBorder = true;
            this.cmbSteps.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbSteps, "cmbSteps");
            this.cmbSteps.MaxItems = 8;
            this.cmbSteps.Name = "cmbSteps";
            this.cmbSteps.Radius = 0;
            this.cmbSteps.SelectedIndex = -1;
            this.cmbSteps.SelectedItem = null;
            this.help.SetShowHelp(this.cmbSteps, ((bool)(resources.GetObject("cmbSteps.ShowHelp"))));
            // 
            // $this
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.label4);
            this.Controls.Add(this.cmbSteps);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.cmbXp);
            this.Controls.Add(this.chk2);
            this.Controls.Add(this.chk1);
            this.Controls.Add(this.label2);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
            this.Name = "UIROnOffC";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.panBottom, 0);
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.chk1, 0);
            this.Controls.SetChildIndex(this.chk2, 0);
            this.Controls.SetChildIndex(this.cmbXp, 0);
            this.Controls.SetChildIndex(this.label3, 0);
            this.Controls.SetChildIndex(this.cmbSteps, 0);
            this.Controls.SetChildIndex(this.label4, 0);
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

		}

		private void UIROnOff_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
							
			// The frame runs from 2 px above chk1 to 3 px below chk2. For example, chk1.Top=100
			// and chk2.Bottom=140 give y=98 and height 45, so the bottom edge is at 143.
			Rectangle rt=new Rectangle(this.cmbSteps.Left,
				chk1.Top-2,
				cmbSteps.Width,
				chk2.Bottom-chk1.Top+5);
			using(Pen pn=new Pen(this.cmbSteps.BorderColor))
				e.Graphics.DrawRectangle(pn,rt);
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// The casts match the boxed bool and int values added in the constructor.
			m_block.CentralXp=(bool)this.cmbXp.SelectedItem;
			m_block.Steps=(int)cmbSteps.SelectedItem;

			// Hide is the inverse of Checked, the same mapping the constructor used.
			m_block.GetPin("E").Hide=!this.chk1.Checked;
			m_block.GetPin("Xp").Hide=!chk2.Checked;
			
		}

		private void btnSetpoints_Click(object sender, System.EventArgs e)
		{
			// Cycles is saved first, so any dialog result other than OK puts the block's Cycles
			// back to this value.
			byte l=this.m_block.Cycles;
			
			UISPROnOffC f=new UISPROnOffC(m_block);
			if(f.ShowDialog(this)!=System.Windows.Forms.DialogResult.OK)			
				m_block.Cycles=l;
			
		}




		
	}
}
