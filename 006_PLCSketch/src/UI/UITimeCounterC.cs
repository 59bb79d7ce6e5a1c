/*
 * Shows and edits the settings of a TimeCounterC. It covers the time base (CENT as 0.01 sec, DEC
 * as 0.1 sec), negation of the IN and RESET pins, and whether RESET is shown. chk6, which controls
 * RESET visibility, also gates chk5, which negates RESET, through its PostClick handler. OK writes
 * each setting back to the block.
 */
#region Using directives

using System;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;

using RalroVio.Controls;

#endregion

namespace PLCSketch.UI
{
	public class UITimeCounterC : PLCSketch.UICodeBlockBase
	{
		TimeCounterC m_block;
		private System.Windows.Forms.Label label2;
		private RalroVio.Controls.Checker chk4;
		private RalroVio.Controls.SelectBox cmbOperation;
		private System.Windows.Forms.Label label4;
		private RalroVio.Controls.Checker chk6;
		private RalroVio.Controls.Checker chk5;
		private System.ComponentModel.IContainer components;

		public UITimeCounterC()
		{
			
			InitializeComponent();

		}

		
		public UITimeCounterC(TimeCounterC block,FBDProgram program):base(block,program)
		{
			
			InitializeComponent();
			
			m_block=block;
			
			cmbOperation.AddItem(TimeCounterC.BaseTType.CENT,"0.01 sec");
			cmbOperation.AddItem(TimeCounterC.BaseTType.DEC,"0.1 sec");
			// A checked box means the pin Shape is NEGATIVE.
			chk4.Checked=m_block.GetPin("IN").Shape==Pin.PinType.NEGATIVE;
			chk5.Checked=m_block.GetPin("RESET").Shape==Pin.PinType.NEGATIVE;
			chk6.Checked=!m_block.GetPin("RESET").Hide;
			chk6.PostClick +=new Checker.PostClickDelegate(chk6_PostClick);
			// The handler is called once after chk5 is loaded. If RESET is hidden but stored as
			// NEGATIVE, chk5 is first checked and then cleared and disabled here.
			chk6_PostClick(null,null);
						
			cmbOperation.SelectedItem=m_block.BaseT;

			Paint+=new PaintEventHandler(UITimeCounterC_Paint);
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UITimeCounterC));
            this.label2 = new System.Windows.Forms.Label();
            this.chk4 = new RalroVio.Controls.Checker();
            this.cmbOperation = new RalroVio.Controls.SelectBox();
            this.label4 = new System.Windows.Forms.Label();
            this.chk6 = new RalroVio.Controls.Checker();
            this.chk5 = new RalroVio.Controls.Checker();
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
            // chk4
            // 
            this.chk4.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk4.Caption = "Nega Ingresso";
            this.chk4.Checked = false;
            this.chk4.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk4.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk4, "chk4");
            this.chk4.Name = "chk4";
            this.help.SetShowHelp(this.chk4, ((bool)(resources.GetObject("chk4.ShowHelp"))));
            this.chk4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // cmbOperation
            // 
            this.cmbOperation.BackBorderColor = System.Drawing.Color.Black;
            this.cmbOperation.BackColor = System.Drawing.SystemColors.Window;
            this.cmbOperation.BackEndColor = System.Drawing.Color.White;
            this.cmbOperation.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbOperation.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbOperation.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbOperation.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbOperation.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbOperation.DrawBorder = true;
            this.cmbOperation.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbOperation, "cmbOperation");
            this.cmbOperation.MaxItems = 8;
            this.cmbOperation.Name = "cmbOperation";
            this.cmbOperation.Radius = 0;
            this.cmbOperation.SelectedIndex = -1;
            this.cmbOperation.SelectedItem = null;
            this.help.SetShowHelp(this.cmbOperation, ((bool)(resources.GetObject("cmbOperation.ShowHelp"))));
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
            // 
            // chk6
            // 
            this.chk6.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk6.Caption = "Utilizza pin di reset";
            this.chk6.Checked = false;
            this.chk6.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk6.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk6, "chk6");
            this.chk6.Name = "chk6";
            this.help.SetShowHelp(this.chk6, ((bool)(resources.GetObject("chk6.ShowHelp"))));
            this.chk6.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // chk5
            // 
            this.chk5.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chk5.Caption = "Nega Reset";
            this.chk5.Checked = false;
            this.chk5.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chk5.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chk5, "chk5");
            this.chk5.Name = "chk5";
            this.help.SetShowHelp(this.chk5, ((bool)(resources.GetObject("chk5.ShowHelp"))));
            this.chk5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // $this
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.chk5);
            this.Controls.Add(this.chk6);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.cmbOperation);
            this.Controls.Add(this.chk4);
            this.Controls.Add(this.label2);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
            this.Name = "UITimeCounterC";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.panBottom, 0);
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.chk4, 0);
            this.Controls.SetChildIndex(this.cmbOperation, 0);
            this.Controls.SetChildIndex(this.label4, 0);
            this.Controls.SetChildIndex(this.chk6, 0);
            this.Controls.SetChildIndex(this.chk5, 0);
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
		}
		private void UITimeCounterC_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			// The frame runs from 5 px above chk4 to 4 px below chk6.
			Rectangle rt=new Rectangle(this.cmbOperation.Left,
				chk4.Top-5,
				cmbOperation.Width,
				chk6.Bottom-chk4.Top+9);
			using(Pen pn=new Pen(this.cmbOperation.BorderColor))
				e.Graphics.DrawRectangle(pn,rt);

		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			if(this.chk4.Checked)
			m_block.GetPin("IN").Shape=Pin.PinType.NEGATIVE;
			else
			m_block.GetPin("IN").Shape=Pin.PinType.NORMAL;

			// Because chk5 is cleared whenever chk6 is off, a hidden RESET is always saved with
			// NORMAL shape.
			if(this.chk5.Checked)
				m_block.GetPin("RESET").Shape=Pin.PinType.NEGATIVE;
			else
			m_block.GetPin("RESET").Shape=Pin.PinType.NORMAL;

			
			
			m_block.GetPin("RESET").Hide=!this.chk6.Checked;	

			this.m_block.BaseT=(TimeCounterC.BaseTType)this.cmbOperation.SelectedItem;
			
			

		}

		private void cmbOperation_SelectIndexChanged(object sender, System.EventArgs e)
		{
			Text=cmbOperation.SelectedText;
		}

		/// <summary>
		/// RESET can only be negated while the reset pin is in use, and unchecking chk6 also drops
		/// the negation.
		/// </summary>
		private void chk6_PostClick(object sender, System.EventArgs e)
		{
			this.chk5.Enabled=chk6.Checked;
			if(!chk6.Checked)
				chk5.Checked=false;		
		}

		

	}
}
