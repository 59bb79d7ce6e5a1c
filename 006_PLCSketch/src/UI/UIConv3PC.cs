/*
 * Shows and edits the settings of a Conv3PBlockC. The constructor fills four select boxes from the
 * block: a coarse time, min and max align choices, and a filter T. The time labels are worked out
 * from the block's PLC cycle, and the setpoints button is hidden. OK writes the choices back. A
 * coarse value of 0 shows the TR pin as an external input, while any other value hides TR and
 * stores the constant. The align values 100, 10 and 2 each set one of three Repeat flags, and 0
 * clears all three.
 */
using System;
using System.Text;
using System.Windows.Forms;

using RalroVio.Controls;

namespace PLCSketch.UI
{
	public class UIConv3PC : UICodeBlockBase
	{
		Conv3PBlockC m_block;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.Label label6;
		private RalroVio.Controls.SelectBox cmbMaxAlign;
		private System.Windows.Forms.Label label7;
		private RalroVio.Controls.SelectBox cmbCoarse;
        private RalroVio.Controls.SelectBox cmbMinAlign;
        private System.Windows.Forms.Label label2;
        private RalroVio.Controls.SelectBox cmbT;
        System.ComponentModel.IContainer components;

        public UIConv3PC()
        {
            InitializeComponent();
        }

		public UIConv3PC(Conv3PBlockC block, FBDProgram program)
			: base(block, program)
		{
			m_block = block;

            InitializeComponent();

			// Each label is cycle*i/1000 seconds; with a cycle of 10, i = 300 gives "3 sec".
			double cycle = m_block.PLCCycle();
			// The 0 entry is boxed as ushort so that the (ushort) unboxing casts in btnOK_Click
			// match; an int would fail the cast.
			cmbCoarse.AddItem((ushort)0, Resources.ResStrings.STRING_3P_COARSEEXT);
			// Steps of 100 from 300 to 2800 (26 entries), then steps of 500 from 3000 to 29500 (54
			// entries), all within ushort range.
			for (int i = 300; i < 2900; i += 100)
			{
				cmbCoarse.AddItem((ushort)i, string.Format("{0:0} sec",cycle*i/1000)); 
			}
			for(int i=3000; i<30000;i+=500)
			{
				cmbCoarse.AddItem((ushort)i, string.Format("{0:0} sec",cycle*i/1000)); 
			}
			cmbCoarse.SelectedItem = m_block.ConstantCoarse;
			// The box locks only when TR is both visible and connected.
			cmbCoarse.Enabled = (m_block.GetPin("TR").Hide || !m_block.GetPin("TR").Connected);

			cmbMinAlign.AddItem(0, Resources.ResStrings.STRING_3P_NOALIGN);
			cmbMinAlign.AddItem(100, Resources.ResStrings.STRING_3P_ALIGN100);
            cmbMinAlign.AddItem(10, Resources.ResStrings.STRING_3P_ALIGN10);
            cmbMinAlign.AddItem(2, Resources.ResStrings.STRING_3P_ALIGN2);
            // The flags are tested in the order 100, 10, 2, so if several are set the first one
            // wins.
            if (m_block.RepeatMin)
            {
                cmbMinAlign.SelectedItem = 100;
            }
            else if(m_block.RepeatMin10)
            {
                cmbMinAlign.SelectedItem = 10;
            }
            else
            if (m_block.RepeatMin2)
            {
                cmbMinAlign.SelectedItem = 2;
            }
            else
            {
                cmbMinAlign.SelectedItem = 0;
            }

			cmbMaxAlign.AddItem(0, Resources.ResStrings.STRING_3P_NOALIGN);
			cmbMaxAlign.AddItem(100, Resources.ResStrings.STRING_3P_ALIGN100);
            cmbMaxAlign.AddItem(10, Resources.ResStrings.STRING_3P_ALIGN10);
            cmbMaxAlign.AddItem(2, Resources.ResStrings.STRING_3P_ALIGN2);

            if (m_block.RepeatMax)
			{
                cmbMaxAlign.SelectedItem = 100;
			}
            else if (m_block.RepeatMax10)
            {
                cmbMaxAlign.SelectedItem = 10;
            }
            else
            if (m_block.RepeatMax2)
            {
                cmbMaxAlign.SelectedItem = 2;
            }
			else
            {
                cmbMaxAlign.SelectedItem = 0;
            }


            // The cast to Byte keeps every item the same boxed type, which the (Byte) unboxing in
            // btnOK_Click needs.
            cmbT.AddItem((Byte)(0), App.Resources.GetString("STRING_BLOCK_CONV3P_NOFILTER"));
            // i takes the values 5 to 245 (49 entries) and stops at 250, so the byte never
            // overflows; with a cycle of 10, i = 50 shows "0.5 sec".
            for(Byte i=5; i<250; i+=5)
            {                
                cmbT.AddItem(i, string.Format("{0:0.0} sec", cycle * i / 1000));            
            }
            cmbT.SelectedItem = m_block.FilterT;

            btnSetpoints.Visible = false;

		}
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIConv3PSA));
            this.label5 = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.cmbCoarse = new RalroVio.Controls.SelectBox();
            this.cmbMaxAlign = new RalroVio.Controls.SelectBox();
            this.label7 = new System.Windows.Forms.Label();
            this.cmbMinAlign = new RalroVio.Controls.SelectBox();
            this.label2 = new System.Windows.Forms.Label();
            this.cmbT = new RalroVio.Controls.SelectBox();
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
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.None;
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
            resources.ApplyResources(this.btnSetpoints, "btnSetpoints");
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            this.help.SetShowHelp(this.label5, ((bool)(resources.GetObject("label5.ShowHelp"))));
            // 
            // label6
            // 
            resources.ApplyResources(this.label6, "label6");
            this.label6.Name = "label6";
            this.help.SetShowHelp(this.label6, ((bool)(resources.GetObject("label6.ShowHelp"))));
            // 
            // cmbCoarse
            // 
            this.cmbCoarse.BackBorderColor = System.Drawing.Color.Black;
            this.cmbCoarse.BackColor = System.Drawing.SystemColors.Window;
            this.cmbCoarse.BackEndColor = System.Drawing.Color.White;
            this.cmbCoarse.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbCoarse.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbCoarse.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbCoarse.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbCoarse.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbCoarse.DrawBorder = true;
            this.cmbCoarse.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbCoarse, "cmbCoarse");
            this.cmbCoarse.MaxItems = 8;
            this.cmbCoarse.Name = "cmbCoarse";
            this.cmbCoarse.Radius = 0;
            this.cmbCoarse.SelectedIndex = -1;
            this.cmbCoarse.SelectedItem = null;
            this.help.SetShowHelp(this.cmbCoarse, ((bool)(resources.GetObject("cmbCoarse.ShowHelp"))));
            // 
            // cmbMaxAlign
            // 
            this.cmbMaxAlign.BackBorderColor = System.Drawing.Color.Black;
            this.cmbMaxAlign.BackColor = System.Drawing.SystemColors.Window;
            this.cmbMaxAlign.BackEndColor = System.Drawing.Color.White;
            this.cmbMaxAlign.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbMaxAlign.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbMaxAlign.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbMaxAlign.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbMaxAlign.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbMaxAlign.DrawBorder = true;
            this.cmbMaxAlign.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbMaxAlign, "cmbMaxAlign");
            this.cmbMaxAlign.MaxItems = 8;
            this.cmbMaxAlign.Name = "cmbMaxAlign";
            this.cmbMaxAlign.Radius = 0;
            this.cmbMaxAlign.SelectedIndex = -1;
            this.cmbMaxAlign.SelectedItem = null;
            this.help.SetShowHelp(this.cmbMaxAlign, ((bool)(resources.GetObject("cmbMaxAlign.ShowHelp"))));
            // 
            // label7
            // 
            resources.ApplyResources(this.label7, "label7");
            this.label7.Name = "label7";
            this.help.SetShowHelp(this.label7, ((bool)(resources.GetObject("label7.ShowHelp"))));
            // 
            // cmbMinAlign
            // 
            this.cmbMinAlign.BackBorderColor = System.Drawing.Color.Black;
            this.cmbMinAlign.BackColor = System.Drawing.SystemColors.Window;
            this.cmbMinAlign.BackEndColor = System.Drawing.Color.White;
            this.cmbMinAlign.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbMinAlign.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbMinAlign.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbMinAlign.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbMinAlign.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbMinAlign.DrawBorder = true;
            this.cmbMinAlign.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbMinAlign, "cmbMinAlign");
            this.cmbMinAlign.MaxItems = 8;
            this.cmbMinAlign.Name = "cmbMinAlign";
            this.cmbMinAlign.Radius = 0;
            this.cmbMinAlign.SelectedIndex = -1;
            this.cmbMinAlign.SelectedItem = null;
            this.help.SetShowHelp(this.cmbMinAlign, ((bool)(resources.GetObject("cmbMinAlign.ShowHelp"))));
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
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
            // $this
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.label2);
            this.Controls.Add(this.cmbT);
            this.Controls.Add(this.cmbMinAlign);
            this.Controls.Add(this.label7);
            this.Controls.Add(this.cmbMaxAlign);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.cmbCoarse);
            this.Controls.Add(this.label5);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.Name = "UIConv3PSA";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.label5, 0);
            this.Controls.SetChildIndex(this.cmbCoarse, 0);
            this.Controls.SetChildIndex(this.label6, 0);
            this.Controls.SetChildIndex(this.cmbMaxAlign, 0);
            this.Controls.SetChildIndex(this.label7, 0);
            this.Controls.SetChildIndex(this.cmbMinAlign, 0);
            this.Controls.SetChildIndex(this.cmbT, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.ResumeLayout(false);
        }

		void btnOK_Click(object sender, EventArgs e)
		{
            m_block.FilterT = (Byte)this.cmbT.SelectedItem;

			// 0 is the external entry added first in the constructor; both branches copy the
			// selection into TR.
			if(((ushort)this.cmbCoarse.SelectedItem)==0)
			{
				m_block.GetPin("TR").Hide = false;
				m_block.TR = (ushort)this.cmbCoarse.SelectedItem;	//coarse is external
				m_block.ConstantCoarse = 0;
			}
			else
			{
				m_block.GetPin("TR").Hide = true;
				m_block.TR = (ushort)this.cmbCoarse.SelectedItem;
				m_block.ConstantCoarse = (ushort)this.cmbCoarse.SelectedItem;	//coarse is internal
			}

			// Choosing 100, 10 or 2 only sets that one flag and leaves the other two as they were;
			// only the no-align entry clears all three.
			if(((int)this.cmbMinAlign.SelectedItem)==100)
			{
				m_block.RepeatMin = true;
				
			}
            else if (((int)this.cmbMinAlign.SelectedItem) == 10)
            {
                m_block.RepeatMin10 = true;
            }
            else
            if(((int)this.cmbMinAlign.SelectedItem)==2)
			{
				m_block.RepeatMin2 = true;
			}
			else
			{
				m_block.RepeatMin = false;
				m_block.RepeatMin2 = false;
                m_block.RepeatMin10 = false;
            }


			// Each match returns at once, so every write to the block must come before this point.
			if(((int)this.cmbMaxAlign.SelectedItem)==100)
			{
				m_block.RepeatMax = true;
                return;
			}
            if (((int)this.cmbMaxAlign.SelectedItem) == 10)
            {
                m_block.RepeatMax10 = true;
                return;
            }
            if (((int)this.cmbMaxAlign.SelectedItem) == 2)
			{
				m_block.RepeatMax2 = true;
                return;
            }

            m_block.RepeatMax = false;
            m_block.RepeatMax2 = false;
            m_block.RepeatMax10 = false;
			
		}
	}
}
