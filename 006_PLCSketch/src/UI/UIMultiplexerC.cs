/*
 * Provides the settings dialog for a multiplexer or demultiplexer block, both held through the
 * shared m_block field. The constructor loads the block's data type, selector kind, selector bit,
 * decoding mode and channel count into select boxes, then runs cmb_SelectIndexChanged once. That
 * handler enables or disables boxes from the current choices and from which of the block's pins
 * are wired. btnOK_Click writes the choices back, packing data type, selector kind and block kind
 * into one type code.
 */
using System;
using System.Drawing;
using System.Text;

using System.Windows.Forms;
using PLCSketch.Resources;

namespace PLCSketch.UI
{
    public class UIMultiplexerC : PLCSketch.UICodeBlockBase
    {
        /// <summary>
        /// The block being edited; only the two-argument constructor assigns it, and both handlers
        /// read it.
        /// </summary>
        MultiplexerBlockC m_block;
        private System.Windows.Forms.Label label4;
        private RalroVio.Controls.SelectBox cmbType;
        private System.Windows.Forms.Label lblNIO;
        private RalroVio.Controls.SelectBox cmbIO;
        private System.Windows.Forms.Label label2;
        private RalroVio.Controls.SelectBox cmbSelType;
        private System.Windows.Forms.Label label3;
        private RalroVio.Controls.SelectBox cmbSelCode;
        private System.Windows.Forms.Label label5;
        private RalroVio.Controls.SelectBox cmbBitByte;
        private System.ComponentModel.IContainer components;


        /// <summary>
        /// Builds the controls without a block, so m_block stays null.
        /// </summary>
        public UIMultiplexerC()
        {
            InitializeComponent();
        }

        public UIMultiplexerC(MultiplexerBlockC block, FBDProgram program)
            : base(block, program)
        {
            m_block = block;

            
            // Must run first, because it creates the select boxes that the following lines fill.
            InitializeComponent();
            this.cmbType.Clear();
            this.cmbType.AddItem(1, "Bool");
            this.cmbType.AddItem(2, "Signed Byte");
            this.cmbType.AddItem(3, "Byte");
            this.cmbType.AddItem(4, "Short");
            this.cmbType.AddItem(5, "Unsigned Short");
            // Only the low four bits of ExtendedType pick the data type, e.g. 0x1104 & 0x0f = 4
            // selects "Short"; the higher flag bits come from btnOK_Click.
            this.cmbType.SelectedItem = (int)block.ExtendedType & 0x0f;
           
            
            this.cmbBitByte.Clear();
            for (int i = 0; i <= 5; i++)
            {
                this.cmbBitByte.AddItem(i, "Bit " + i.ToString());
            }

            // A stored selector bit is shown only for a byte selector; a bool selector shows bit
            // 0.
            if (block.DecoderByte)
            {
                this.cmbBitByte.Enabled = true;
                this.cmbBitByte.SelectedItem = (int)block.MaskSEL1;
            }
            else
            {
                this.cmbBitByte.SelectedItem = 0;
            }


            this.cmbSelType.AddItem(false, "Bool");
            this.cmbSelType.AddItem(true, "Byte");
            this.cmbSelType.SelectedItem = block.DecoderByte;
            this.cmbSelType.SelectIndexChanged += new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(cmb_SelectIndexChanged);


            this.cmbIO.SelectIndexChanged += new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(cmb_SelectIndexChanged);

            this.cmbSelCode.AddItem(false, ResStrings.STRING_MULTIPLEXER_DECODE_BIN);
            this.cmbSelCode.AddItem(true, ResStrings.STRING_MULTIPLEXER_DECODE_BIT);
            this.cmbSelCode.SelectedItem = block.PosDecoder;

            // Offers channel counts 2 through 8.
            for (int i = 2; i < 9; i++)
            {
                this.cmbIO.AddItem(i, i.ToString());
            }

            // Any block that is not a MultiplexBlockC is cast to DemultiplexBlockC.
            if (block is MultiplexBlockC)
            {
                this.Text = "Multiplexer";
                this.lblNIO.Text = ResStrings.STRING_MULTIPLEXER_NIN;
                this.cmbIO.SelectedItem = (block as MultiplexBlockC).Inputs;
            }
            else
            {
                this.Text = "Demultiplexer";
                this.lblNIO.Text = ResStrings.STRING_MULTIPLEXER_NOUT;
                this.cmbIO.SelectedItem = (block as DemultiplexBlockC).Outputs;
            }


            // Applies the enabling rules to the loaded values once every box has its items; the
            // handler ignores its null arguments.
            cmb_SelectIndexChanged(null, null);
        }

        /// <summary>
        /// Recomputes which boxes are usable, in an order where later steps override earlier ones.
        /// cmbType and cmbIO are only ever disabled here, never re-enabled.
        /// </summary>
        void cmb_SelectIndexChanged(object sender, EventArgs e)
        {
            RalroVio.Controls.Pin s0Pin = m_block.GetPin("S0");
            RalroVio.Controls.Pin s1Pin = m_block.GetPin("S1");
            RalroVio.Controls.Pin s2Pin = m_block.GetPin("S2");
            
            // Once any selector pin S0 to S2 is wired, the selector kind is locked.
            if (s0Pin.Connected || s1Pin.Connected || s2Pin.Connected)
            {
                this.cmbSelType.Enabled = false;
            }
            else
            {
                this.cmbSelType.Enabled = true;
            }

            //
            // pos. decoder available for max 4 in-/outputs
            //
            if ((int)cmbIO.SelectedItem > 4)
            {
                //
                // binary mode
                //
                cmbSelCode.SelectedIndex = 0;
                cmbSelCode.Enabled = false;
            }
            else
            {
                cmbSelCode.Enabled = true;
            }


            // A byte selector overrides the previous step: decoding is forced to the false item
            // and locked even with four or fewer channels, e.g. 3 inputs with a Byte selector
            // still disables cmbSelCode.
            if ((bool)cmbSelType.SelectedItem)
            {
                cmbSelCode.SelectedItem = false;
                cmbSelCode.Enabled = false;
                cmbBitByte.Enabled = true;
            }
            else
            {
                cmbBitByte.Enabled = false;
                cmbBitByte.SelectedItem = 0;
            }    


            if (m_block is MultiplexBlockC)
            {
                // Checks X1 to X8 whatever the chosen count; any wired input locks data type and
                // count.
                for (int i = 1; i < 9; i++)
                {
                    RalroVio.Controls.Pin Xi = m_block.GetPin("X" + i.ToString());
                    if (Xi.Connected)
                    {
                        this.cmbType.Enabled = false;
                        this.cmbIO.Enabled = false;
                        break;
                    }
                }


                // A wired output Y locks the same two boxes.
                RalroVio.Controls.Pin Y = m_block.GetPin("Y");
                if (Y.Connected)
                {
                    this.cmbType.Enabled = false;
                    this.cmbIO.Enabled = false;
                }
            }
            else
            {
                // Demultiplexer counterpart: wired outputs Y1 to Y8 or input X lock data type and
                // count.
                for (int i = 1; i < 9; i++)
                {
                    RalroVio.Controls.Pin Yi = m_block.GetPin("Y" + i.ToString());
                    if (Yi.Connected)
                    {
                        this.cmbType.Enabled = false;
                        this.cmbIO.Enabled = false;
                        break;
                    }
                }


                RalroVio.Controls.Pin X = m_block.GetPin("X");
                if (X.Connected)
                {
                    this.cmbType.Enabled = false;
                    this.cmbIO.Enabled = false;
                }
            }
        }

        #region Vom Windows Form-Designer generierter Code

        /// <summary>
        /// Bereinigen aller verwendeten Ressourcen.
        /// </summary>
        /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose(bool disposing)
        {
            // components may be null when no container-owned components were created.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }




        #endregion

        /// <summary>
        /// Creates the boxes and labels, applies layout and help text from the resource file, and
        /// attaches btnOK_Click to the OK button.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIMultiplexerC));
            this.label4 = new System.Windows.Forms.Label();
            this.cmbType = new RalroVio.Controls.SelectBox();
            this.lblNIO = new System.Windows.Forms.Label();
            this.cmbIO = new RalroVio.Controls.SelectBox();
            this.label2 = new System.Windows.Forms.Label();
            this.cmbSelType = new RalroVio.Controls.SelectBox();
            this.label3 = new System.Windows.Forms.Label();
            this.cmbSelCode = new RalroVio.Controls.SelectBox();
            this.label5 = new System.Windows.Forms.Label();
            this.cmbBitByte = new RalroVio.Controls.SelectBox();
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
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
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
            // lblNIO
            // 
            resources.ApplyResources(this.lblNIO, "lblNIO");
            this.lblNIO.Name = "lblNIO";
            this.help.SetShowHelp(this.lblNIO, ((bool)(resources.GetObject("lblNIO.ShowHelp"))));
            // 
            // cmbIO
            // 
            this.cmbIO.BackBorderColor = System.Drawing.Color.Black;
            this.cmbIO.BackColor = System.Drawing.SystemColors.Window;
            this.cmbIO.BackEndColor = System.Drawing.Color.White;
            this.cmbIO.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbIO.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbIO.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbIO.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbIO.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbIO.DrawBorder = true;
            this.cmbIO.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbIO, "cmbIO");
            this.cmbIO.MaxItems = 8;
            this.cmbIO.Name = "cmbIO";
            this.cmbIO.Radius = 0;
            this.cmbIO.SelectedIndex = -1;
            this.cmbIO.SelectedItem = null;
            this.help.SetShowHelp(this.cmbIO, ((bool)(resources.GetObject("cmbIO.ShowHelp"))));
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
            // 
            // cmbSelType
            // 
            this.cmbSelType.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSelType.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSelType.BackEndColor = System.Drawing.Color.White;
            this.cmbSelType.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbSelType.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSelType.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSelType.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbSelType.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbSelType.DrawBorder = true;
            this.cmbSelType.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbSelType, "cmbSelType");
            this.cmbSelType.MaxItems = 8;
            this.cmbSelType.Name = "cmbSelType";
            this.cmbSelType.Radius = 0;
            this.cmbSelType.SelectedIndex = -1;
            this.cmbSelType.SelectedItem = null;
            this.help.SetShowHelp(this.cmbSelType, ((bool)(resources.GetObject("cmbSelType.ShowHelp"))));
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
            // 
            // cmbSelCode
            // 
            this.cmbSelCode.BackBorderColor = System.Drawing.Color.Black;
            this.cmbSelCode.BackColor = System.Drawing.SystemColors.Window;
            this.cmbSelCode.BackEndColor = System.Drawing.Color.White;
            this.cmbSelCode.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbSelCode.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSelCode.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbSelCode.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbSelCode.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbSelCode.DrawBorder = true;
            this.cmbSelCode.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbSelCode, "cmbSelCode");
            this.cmbSelCode.MaxItems = 8;
            this.cmbSelCode.Name = "cmbSelCode";
            this.cmbSelCode.Radius = 0;
            this.cmbSelCode.SelectedIndex = -1;
            this.cmbSelCode.SelectedItem = null;
            this.help.SetShowHelp(this.cmbSelCode, ((bool)(resources.GetObject("cmbSelCode.ShowHelp"))));
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            this.help.SetShowHelp(this.label5, ((bool)(resources.GetObject("label5.ShowHelp"))));
            // 
            // cmbBitByte
            // 
            this.cmbBitByte.BackBorderColor = System.Drawing.Color.Black;
            this.cmbBitByte.BackColor = System.Drawing.SystemColors.Window;
            this.cmbBitByte.BackEndColor = System.Drawing.Color.White;
            this.cmbBitByte.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbBitByte.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbBitByte.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbBitByte.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbBitByte.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbBitByte.DrawBorder = true;
            this.cmbBitByte.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbBitByte, "cmbBitByte");
            this.cmbBitByte.MaxItems = 8;
            this.cmbBitByte.Name = "cmbBitByte";
            this.cmbBitByte.Radius = 0;
            this.cmbBitByte.SelectedIndex = -1;
            this.cmbBitByte.SelectedItem = null;
            this.help.SetShowHelp(this.cmbBitByte, ((bool)(resources.GetObject("cmbBitByte.ShowHelp"))));
            // 
            // UIMultiplexerC
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.label5);
            this.Controls.Add(this.cmbBitByte);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.cmbSelCode);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.cmbSelType);
            this.Controls.Add(this.lblNIO);
            this.Controls.Add(this.cmbIO);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.cmbType);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
            this.Name = "UIMultiplexerC";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.panBottom, 0);
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.cmbType, 0);
            this.Controls.SetChildIndex(this.label4, 0);
            this.Controls.SetChildIndex(this.cmbIO, 0);
            this.Controls.SetChildIndex(this.lblNIO, 0);
            this.Controls.SetChildIndex(this.cmbSelType, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.cmbSelCode, 0);
            this.Controls.SetChildIndex(this.label3, 0);
            this.Controls.SetChildIndex(this.cmbBitByte, 0);
            this.Controls.SetChildIndex(this.label5, 0);
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        /// <summary>
        /// Builds the type code from the data type value plus flag bits, e.g. Short (4) with a Byte
        /// selector on a demultiplexer gives 4 | 0x100 | 0x1000 = 0x1104.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            int type = (int)(MultiplexerBlockSA.Types)this.cmbType.SelectedItem;
            if ((bool)cmbSelType.SelectedItem)
            {
                type |= 0x100;
            }

            if (this.m_block is DemultiplexBlockC)
            {
                type |= 0x1000;
            }

            this.m_block.PosDecoder = (bool)cmbSelCode.SelectedItem;
            this.m_block.DecoderByte = (bool)cmbSelType.SelectedItem;
            this.m_block.Type = (MultiplexerBlockC.Types)type;           

            // The chosen count goes to Inputs or Outputs depending on block kind.
            if (this.m_block is MultiplexBlockC)
            {
                ((this.m_block as MultiplexBlockC).Inputs) = (int)this.cmbIO.SelectedItem;
            }
            else
            {
                ((this.m_block as DemultiplexBlockC).Outputs) = (int)this.cmbIO.SelectedItem;
            }

            // The selector bit is stored only for a byte selector; otherwise the block's mask bits
            // are left unchanged.
            if ((bool)cmbSelType.SelectedItem)
            {
                m_block.MaskSELMaskBits = Convert.ToByte((int)cmbBitByte.SelectedItem);
            }
        }

        private void cmbDevType_SelectIndexChanged(object sender, EventArgs e)
        {

        }

    }
}
