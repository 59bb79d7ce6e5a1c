/*
 * Edits a PWM block. The constructor offers BOOL or REAL for input pin X, locked while X is
 * connected, and a fixed list of periods that preselects the block's TimeoutS. The OK handler
 * writes the X type back and stores the chosen period both as seconds and as the byte T.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using RalroVio.Controls;

namespace PLCSketch.UI
{
	public class UIPWMC : UICodeBlockBase
	{
		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.Label label4;
		private RalroVio.Controls.SelectBox cmbT;
		private RalroVio.Controls.SelectBox cmbXType;

		#region Constructor

		public UIPWMC(): base()
		{
			InitializeComponent();
		}

		public UIPWMC(PWMBlockC block, FBDProgram program)
			: base(block, program)
		{
			m_block = block;
			InitializeComponent();

			Pin pin = m_block.GetPin("X");

			cmbXType.AddItem(RalroVio.Controls.Pin.Types.BOOL, RalroVio.Controls.Pin.TypeStrings[ (int)RalroVio.Controls.Pin.Types.BOOL ]);
			cmbXType.AddItem(RalroVio.Controls.Pin.Types.REAL, RalroVio.Controls.Pin.TypeStrings[ (int)RalroVio.Controls.Pin.Types.REAL ]);
			cmbXType.SelectedItem = pin.Type;
			cmbXType.Enabled = !pin.Connected;

			// Each item's value is a period in seconds as a double. btnOK casts SelectedItem back
			// to double to derive T and TimeoutS.
			cmbT.AddItem(0.1 , "100 ms");
			cmbT.AddItem(0.5 , "500 ms");
			cmbT.AddItem(1.0 , "1 s");
			cmbT.AddItem(2.0 , "2 s");
			cmbT.AddItem(4.0 , "4 s");
			cmbT.AddItem(5.0 , "5 s");
			cmbT.AddItem(10.0, "10 s");
			cmbT.AddItem(20.0, "20 s");
			cmbT.AddItem(25.0, "25 s");

			cmbT.SelectedItem = m_block.TimeoutS;
		}
		#endregion

		#region Component Designer generated code

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIPWMC));
			this.label6 = new System.Windows.Forms.Label();
			this.cmbT = new RalroVio.Controls.SelectBox();
			this.label4 = new System.Windows.Forms.Label();
			this.cmbXType = new RalroVio.Controls.SelectBox();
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
			// label6
			// 
			resources.ApplyResources(this.label6, "label6");
			this.label6.Name = "label6";
			this.help.SetShowHelp(this.label6, ((bool)(resources.GetObject("label6.ShowHelp"))));
			// 
			// cmbT
			// 
			this.cmbT.BackBorderColor = System.Drawing.Color.Black;
			this.cmbT.BackColor = System.Drawing.SystemColors.Window;
			this.cmbT.BackEndColor = System.Drawing.Color.White;
			this.cmbT.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbT.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbT.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbT.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbT.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbT.DrawBorder = true;
			this.cmbT.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbT, "cmbT");
			this.cmbT.MaxItems = 8;
			this.cmbT.Name = "cmbT";
			this.cmbT.Radius = 0;
			this.cmbT.SelectedIndex = -1;
			this.cmbT.SelectedItem = null;
			this.help.SetShowHelp(this.cmbT, ((bool)(resources.GetObject("cmbT.ShowHelp"))));
			// 
			// label4
			// 
			resources.ApplyResources(this.label4, "label4");
			this.label4.Name = "label4";
			this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
			// 
			// cmbXType
			// 
			this.cmbXType.BackBorderColor = System.Drawing.Color.Black;
			this.cmbXType.BackColor = System.Drawing.SystemColors.Window;
			this.cmbXType.BackEndColor = System.Drawing.Color.White;
			this.cmbXType.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbXType.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbXType.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbXType.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbXType.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbXType.DrawBorder = true;
			this.cmbXType.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbXType, "cmbXType");
			this.cmbXType.MaxItems = 8;
			this.cmbXType.Name = "cmbXType";
			this.cmbXType.Radius = 0;
			this.cmbXType.SelectedIndex = -1;
			this.cmbXType.SelectedItem = null;
			this.help.SetShowHelp(this.cmbXType, ((bool)(resources.GetObject("cmbXType.ShowHelp"))));
			// 
			// UIPWMC
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.label4);
			this.Controls.Add(this.cmbXType);
			this.Controls.Add(this.label6);
			this.Controls.Add(this.cmbT);
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
			this.Name = "UIPWMC";
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Controls.SetChildIndex(this.panBottom, 0);
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.Controls.SetChildIndex(this.cmbT, 0);
			this.Controls.SetChildIndex(this.label6, 0);
			this.Controls.SetChildIndex(this.cmbXType, 0);
			this.Controls.SetChildIndex(this.label4, 0);
			this.panBottom.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion

		#region Private

		private PWMBlockC m_block = null;
		
		/// Gestisce l'evento click del pulsante <b>OK</b> della form.
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			m_block.GetPin("X").Type = (RalroVio.Controls.Pin.Types)cmbXType.SelectedItem;
			// T is tenths of a second minus one, truncated to a byte: 0.1 s gives 0, 0.5 s gives 4
			// and 25 s gives 249, so every listed period fits.
			m_block.T = (byte) (((double)cmbT.SelectedItem * 10) - 1);
			m_block.TimeoutS = (double)cmbT.SelectedItem;
		}

		#endregion
	}
}
