/*
 * Edits a converter block in a dialog. The block constructor fills the select boxes with a coarse
 * time list scaled by the block's PLC cycle, two alignment lists and a filter time list, then
 * selects the block's current values and sets the align-at-start checker. The OK handler writes
 * these values back: coarse entry 0 means the time comes from the Tc pin, and any other entry
 * means an internal constant. The paint handler frames the checker, and the setpoints button is
 * hidden.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using RalroVio.Controls;
using PLCSketch.Resources;

namespace PLCSketch.UI
{
    public class UIConv3PWce : UICodeBlockBase
    {
        Conv3PBlockWce m_block;
        private System.Windows.Forms.Label label5;
        private Label label6;
        private SelectBox cmbMaxAlign;
        private System.Windows.Forms.Label label7;
        private SelectBox cmbCoarse;
        private SelectBox cmbMinAlign;
        private System.Windows.Forms.Label label2;
        private SelectBox cmbT;
        private Checker chkAlignStart;
        private System.Windows.Forms.Label label3;
        private System.ComponentModel.IContainer components = null;


        public UIConv3PWce()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
        }

        public UIConv3PWce(Conv3PBlockWce block, FBDProgram program) : base(block, program)
        {
            m_block = block;

            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            Paint += new PaintEventHandler(UIConv3P_Paint);

            int nCycle, _ref;

            nCycle = Math.Max((int)m_block.PLCCycle(),2);
            _ref = m_block.Cycles;

            // if conversion time set for external Tc pin default value 0 is set
            cmbCoarse.AddItem((ushort)0, ResStrings.STRING_3P_COARSEEXT);

            // Coarse values are stored as ushort and shown scaled by PLCCycle: with a cycle of 10,
            // value 50 reads 500 ms, value 100 reads 1 sec, and the last value, 60000, reads 600
            // sec; 60000 still fits in a ushort.
            for (int i = (50); i <= 90; i += 10) // 5 => 9 step 1/10
            {
                cmbCoarse.AddItem((ushort)i, string.Format("{0:0} ms", (double)i * m_block.PLCCycle()));
            }
            for (int i = 100; i <= 900; i += 100) // 1 => 9 step 1
            {
                cmbCoarse.AddItem((ushort)i, string.Format("{0:0.##} sec", i / 1000.0 * m_block.PLCCycle()));
            }
            for (int i = 1000; i <= 60000; i += 1000) // 1 => 60 step 1
            {
                cmbCoarse.AddItem((ushort)i, string.Format("{0:0} sec", i / 1000.0 * m_block.PLCCycle()));
            }

            cmbCoarse.SelectedItem = m_block.ConstantCoarse;
            // If Tc is visible and wired, the time comes from the pin and the list is locked.
            cmbCoarse.Enabled = m_block.GetPin("Tc").Hide || !(m_block.GetPin("Tc").Connected);

            // Values are boxed as byte so that btnOK_Click can unbox them with a byte cast; a
            // boxed value of another type would throw InvalidCastException there.
            cmbMinAlign.AddItem((byte)0, ResStrings.STRING_3P_NOALIGN);
            cmbMinAlign.AddItem((byte)1, ResStrings.STRING_3P_ALIGN5);
            cmbMinAlign.AddItem((byte)2, ResStrings.STRING_3P_ALIGN10);
            cmbMinAlign.AddItem((byte)3, ResStrings.STRING_3P_ALIGN25);
            cmbMinAlign.AddItem((byte)4, ResStrings.STRING_3P_ALIGN50);
            cmbMinAlign.AddItem((byte)5, ResStrings.STRING_3P_ALIGN100);
            cmbMinAlign.SelectedItem = m_block.RepeatMin;

            cmbMaxAlign.AddItem((byte)0, ResStrings.STRING_3P_NOALIGN);
            cmbMaxAlign.AddItem((byte)1, ResStrings.STRING_3P_ALIGN5);
            cmbMaxAlign.AddItem((byte)2, ResStrings.STRING_3P_ALIGN10);
            cmbMaxAlign.AddItem((byte)3, ResStrings.STRING_3P_ALIGN25);
            cmbMaxAlign.AddItem((byte)4, ResStrings.STRING_3P_ALIGN50);
            cmbMaxAlign.AddItem((byte)5, ResStrings.STRING_3P_ALIGN100);
            cmbMaxAlign.SelectedItem = m_block.RepeatMax;

            // Filter list: 0 for no filter, 1 to 4, then 5 to 245 in steps of 5, giving 54
            // entries, all within byte range.
            cmbT.AddItem((byte)0, App.Resources.GetString("STRING_BLOCK_CONV3P_NOFILTER"));
            for (int i = 1; i < 5; i++)
            {
                cmbT.AddItem((byte)i, string.Format("{0:0} sec", i));
            }
            for (int i = 5; i < 250; i += 5)
            {
                cmbT.AddItem((byte)i, string.Format("{0:0} sec", i));
            }
            cmbT.SelectedItem = m_block.FilterT;

            chkAlignStart.Checked = m_block.AlignWhenStart;
            btnSetpoints.Visible = false;
        }

        private void UIConv3P_Paint(object sender, PaintEventArgs e)
        {
            // Frames chkAlignStart in the column of cmbMinAlign, from 2 px above it to 3 px below.
            Rectangle l_Rect = new Rectangle(cmbMinAlign.Left, chkAlignStart.Top - 2, cmbMinAlign.Width, chkAlignStart.Bottom - chkAlignStart.Top + 5);
            using (Pen p = new Pen(cmbMinAlign.BorderColor))
            {
                e.Graphics.DrawRectangle(p, l_Rect);
            }

        }






        /// <summary>
        /// pulizia delle risorse in uso.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #region Windows Form Designer generated code
        /// <summary>
        /// Applies the layout from the resources and moves each added control to the front with
        /// SetChildIndex 0, over the inherited name and remark fields.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIConv3PWce));
            this.label5 = new System.Windows.Forms.Label();
            this.label6 = new Label();
            this.cmbCoarse = new RalroVio.Controls.SelectBox();
            this.cmbMaxAlign = new RalroVio.Controls.SelectBox();
            this.label7 = new Label();
            this.cmbMinAlign = new RalroVio.Controls.SelectBox();
            this.label2 = new System.Windows.Forms.Label();
            this.cmbT = new RalroVio.Controls.SelectBox();
            this.chkAlignStart = new RalroVio.Controls.Checker();
            this.label3 = new System.Windows.Forms.Label();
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
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.None;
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
            // chkAlignStart
            // 
            this.chkAlignStart.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkAlignStart.Caption = "Ad un nuovo riavvio effettua allineamento";
            this.chkAlignStart.Checked = false;
            this.chkAlignStart.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkAlignStart.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkAlignStart, "chkAlignStart");
            this.chkAlignStart.Name = "chkAlignStart";
            this.help.SetShowHelp(this.chkAlignStart, ((bool)(resources.GetObject("chkAlignStart.ShowHelp"))));
            this.chkAlignStart.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
            // 
            // UIConv3PWce
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.chkAlignStart);
            this.Controls.Add(this.label3);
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
            this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
            this.Name = "UIConv3PWce";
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
            this.Controls.SetChildIndex(this.label3, 0);
            this.Controls.SetChildIndex(this.chkAlignStart, 0);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion


        private void btnOK_Click(object sender, System.EventArgs e)
        {
            m_block.FilterT = (byte)cmbT.SelectedItem;
            // Entry 0 shows the Tc pin and turns the internal time off; any other entry hides the
            // pin and stores the chosen value in both TcInternal and ConstantCoarse, e.g. 500 sets
            // both to 500.
            if ((ushort)cmbCoarse.SelectedItem == 0)
            {
                m_block.GetPin("Tc").Hide = false;
                m_block.UseInternalT = false;
                m_block.ConstantCoarse = 0;
            }
            else
            {
                m_block.GetPin("Tc").Hide = true;
                m_block.TcInternal = m_block.ConstantCoarse = (ushort)cmbCoarse.SelectedItem;
                m_block.UseInternalT = true;
            }
            m_block.RepeatMin = (byte)cmbMinAlign.SelectedItem;
            m_block.RepeatMax = (byte)cmbMaxAlign.SelectedItem;
            m_block.AlignWhenStart = chkAlignStart.Checked;
        }
    }
}
