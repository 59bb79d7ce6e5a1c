/*
 * Edits a PWM block's settings. The user picks a period in seconds from cmbT, and for that period
 * the dialog lists only the loop counts that pass a set of integer and range checks. On OK the
 * chosen pair is written back to the block. The constructor fills cmbT, selects the block's saved
 * TimeoutS, then calls cmbT_SelectIndexChanged once with a null sender so the resolution list
 * exists before display. Each later period change rebuilds the list, and btnOK_Click derives
 * PWMLoopCycles from the same CalcCycle call the list filter used.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using PLCSketch;
using RalroVio.Controls;

namespace PLCSketch.UI
{
	/// <summary>
	/// Summary description for UIPWMWce.
	/// </summary>
	public class UIPWMWce : UICodeBlockBase
	{
		/// <summary>
		/// Block being edited; read when building the list and written only in btnOK_Click.
		/// </summary>
		PWMBlockWce m_block;
		private System.Windows.Forms.Label label6;
		/// <summary>
		/// Period choices; each item value is a double in seconds, cast back with (double) wherever
		/// it is read.
		/// </summary>
		private RalroVio.Controls.SelectBox cmbT;
		private System.Windows.Forms.Label label2;
		/// <summary>
		/// Loop-count choices for the current period; item values are ushort counts, rebuilt on
		/// every period change.
		/// </summary>
		private RalroVio.Controls.SelectBox cmbResolution;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Designer-only constructor: no block is attached and no lists are filled.
		/// </summary>
		public UIPWMWce()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}
		public UIPWMWce(PWMBlockWce block , FBDProgram program) : base(block,program)
		{
			m_block = block;
			// Controls are created here, so this must come before any use of cmbT or
			// cmbResolution.
			InitializeComponent();

			RalroVio.Controls.Pin plcCycle = m_block.GetPin("X");

			cmbT.AddItem(0.1 , "100 ms");
			cmbT.AddItem(0.5 , "500 ms");
			cmbT.AddItem(1.0 , "1 s");
			cmbT.AddItem(2.0 , "2 s");
			cmbT.AddItem(4.0 , "4 s");
			cmbT.AddItem(5.0 , "5 s");
			cmbT.AddItem(10.0 ,"10 s");
			cmbT.AddItem(20.0 ,"20 s");
			cmbT.AddItem(30.0 ,"30 s");
			cmbT.AddItem(40.0 ,"40 s");
			cmbT.AddItem(50.0 ,"50 s");
			cmbT.AddItem(60.0 ,"60 s");
			cmbT.AddItem(100.0 ,"100 s");
			cmbT.AddItem(120.0 ,"2 min");
			cmbT.AddItem(180.0 ,"3 min");
			cmbT.AddItem(300.0 ,"5 min");
			cmbT.AddItem(600.0 ,"10 min");

			// Restores the saved period; it can only match if TimeoutS equals one of the values
			// added above.
			cmbT.SelectedItem = m_block.TimeoutS;

			cmbT.SelectIndexChanged += new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(cmbT_SelectIndexChanged);
			// A null sender tells the handler to reselect the block's saved count rather than the
			// last entry.
			cmbT_SelectIndexChanged(null,null);
		}

		/// <summary>
		/// Rebuilds cmbResolution for the selected period by testing candidate loop counts 2 to 15,
		/// 20 to 90 in tens, 100 to 1950 in fifties and 2000 to 20000 in hundreds, keeping each one
		/// that passes the same seven checks.
		/// </summary>
		private void cmbT_SelectIndexChanged(object sender, EventArgs e)
		{
			double cycleCounts = 0;
			cmbResolution.Clear();

			ushort pwmLoopCounts;
            ushort prescale;
			double T = (double)cmbT.SelectedItem;
            int MAXPRESCALE = 65535;
            double dutyCycle = 0;
            for (ushort index = 2; index < 16; index++)
            {
                pwmLoopCounts = index;
                cycleCounts = PWMBlockWce.CalcCycle((double)cmbT.SelectedItem, pwmLoopCounts, m_block.PLCCycle());
                prescale = PWMBlockWce.CalcDivisor(pwmLoopCounts);
                // Equals (1 - count*prescale/65535)*100, the share of the 16-bit range left
                // unused. The filter keeps it between 0 and 1, so count times prescale must lie
                // roughly between 64880 and 65535: a product of 65534 gives about 0.0015 and
                // passes, one of 60000 gives about 8.4 and fails.
                dutyCycle = (1 - pwmLoopCounts / (65535.0 / prescale)) * 100;

                // CalcCycle must also return a whole number from 1 to 50000, and the prescale must
                // lie from 2 to 65534.
                if (cycleCounts > 0
                    && cycleCounts <= 50000
                    && dutyCycle >= 0
                    && dutyCycle <= 1
                    && prescale >= 2
                    && prescale < MAXPRESCALE
                    && cycleCounts == Math.Floor(cycleCounts))
                {
                    // Label shows the step time T/count to two decimals and count+1 in brackets;
                    // for T = 1.0 and count 10 it reads "0.10 s (11) ".
                    cmbResolution.AddItem(pwmLoopCounts, string.Format("{0:0.00} s ({1:0}) ", T / pwmLoopCounts, pwmLoopCounts + 1));
                }
            }
            for (ushort index = 20; index < 100; index = (ushort)(index + 10))
            {
                pwmLoopCounts = index;
                cycleCounts = PWMBlockWce.CalcCycle((double)cmbT.SelectedItem, pwmLoopCounts, m_block.PLCCycle());
                prescale = PWMBlockWce.CalcDivisor(pwmLoopCounts);
                dutyCycle = (1 - pwmLoopCounts / (65535.0 / prescale)) * 100;
                if (cycleCounts > 0
                    && cycleCounts <= 50000
                    && dutyCycle >= 0
                    && dutyCycle <= 1
                    && prescale >= 2
                    && prescale < MAXPRESCALE
                    && cycleCounts == Math.Floor(cycleCounts))
                {
                    cmbResolution.AddItem(pwmLoopCounts, string.Format("{0:0.00} s ({1:0}) ", T / pwmLoopCounts, pwmLoopCounts + 1));
                }
            }
            for (ushort index = 100; index < 2000; index = (ushort)(index + 50))
            {
                pwmLoopCounts = index;
                cycleCounts = PWMBlockWce.CalcCycle((double)cmbT.SelectedItem, pwmLoopCounts, m_block.PLCCycle());
                prescale = PWMBlockWce.CalcDivisor(pwmLoopCounts);
                dutyCycle = (1 - pwmLoopCounts / (65535.0 / prescale)) * 100;
                if (cycleCounts > 0
                    && cycleCounts <= 50000
                    && dutyCycle >= 0
                    && dutyCycle <= 1
                    && prescale >= 2
                    && prescale < MAXPRESCALE
                    && cycleCounts == Math.Floor(cycleCounts))
                {
                    cmbResolution.AddItem(pwmLoopCounts, string.Format("{0:0.00} s ({1:0}) ", T / pwmLoopCounts, pwmLoopCounts + 1));
                }
            }
            for (ushort index = 2000; index <= 20000; index += 100)
            {
                pwmLoopCounts = index;
                cycleCounts = PWMBlockWce.CalcCycle((double)cmbT.SelectedItem, pwmLoopCounts, m_block.PLCCycle());
                prescale = PWMBlockWce.CalcDivisor(pwmLoopCounts);
                dutyCycle = (1 - pwmLoopCounts / (65535.0 / prescale)) * 100;
                if (cycleCounts > 0
                    && cycleCounts <= 50000
                    && dutyCycle >= 0
                    && dutyCycle <= 1
                    && prescale >= 2
                    && prescale < MAXPRESCALE
                    && cycleCounts == Math.Floor(cycleCounts))
                {
                    cmbResolution.AddItem(pwmLoopCounts, string.Format("{0:0.00} s ({1:0}) ", T / pwmLoopCounts, pwmLoopCounts + 1));
                }
            }
			// Candidates are tested in rising order, so after a user change the last item is the
			// largest passing count; on the first call the block's stored T is reselected instead.
			if(sender != null)
				cmbResolution.SelectedItem = cmbResolution.GetLastItem();
			else
				cmbResolution.SelectedItem = m_block.T;
		}
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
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
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() 
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIPWMWce));
			this.label6 = new System.Windows.Forms.Label();
			this.cmbT = new RalroVio.Controls.SelectBox();
			this.label2 = new System.Windows.Forms.Label();
			this.cmbResolution = new RalroVio.Controls.SelectBox();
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
			this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(112,112,112);
			this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(112,112,112);
			this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
			resources.ApplyResources(this.btnCancel, "btnCancel");
			// 
			// chkShowRemark
			// 
			this.help.SetShowHelp(this.chkShowRemark, ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
			// 
			// btnSetpoints
			// 
			this.btnSetpoints.ButtonBorderColor = System.Drawing.Color.FromArgb(112,112,112);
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
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
			// 
			// cmbResolution
			// 
			this.cmbResolution.BackBorderColor = System.Drawing.Color.Black;
			this.cmbResolution.BackColor = System.Drawing.SystemColors.Window;
			this.cmbResolution.BackEndColor = System.Drawing.Color.White;
			this.cmbResolution.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbResolution.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbResolution.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbResolution.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbResolution.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbResolution.DrawBorder = true;
			this.cmbResolution.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbResolution, "cmbResolution");
			this.cmbResolution.MaxItems = 8;
			this.cmbResolution.Name = "cmbResolution";
			this.cmbResolution.Radius = 0;
			this.cmbResolution.SelectedIndex = -1;
			this.cmbResolution.SelectedItem = null;
			this.help.SetShowHelp(this.cmbResolution, ((bool)(resources.GetObject("cmbResolution.ShowHelp"))));
			// 
			// $this
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.cmbResolution);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.label6);
			this.Controls.Add(this.cmbT);
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
			this.Name = "UIPWMWce";
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.Controls.SetChildIndex(this.cmbT, 0);
			this.Controls.SetChildIndex(this.label6, 0);
			this.Controls.SetChildIndex(this.label2, 0);
			this.Controls.SetChildIndex(this.cmbResolution, 0);
			this.ResumeLayout(false);

		}
		#endregion

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			RalroVio.Controls.Pin plcCycle = m_block.GetPin("X");
			m_block.T = Convert.ToUInt16(cmbResolution.SelectedItem);
			m_block.TimeoutS = (double)cmbT.SelectedItem;
			// Uses the same CalcCycle inputs as the list filter, so for a listed count the result
			// was a whole number up to 50000 when the list was built; the int cast drops any
			// fraction.
			int count = (int)PWMBlockWce.CalcCycle(m_block.TimeoutS , m_block.T , m_block.PLCCycle());
			// The block keeps one less than the computed count; a count of 500 is stored as 499.
			m_block.PWMLoopCycles = (ushort)(count - 1);
		}
	}
}
