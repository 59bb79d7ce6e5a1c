/*
 * Edits a MoveDataBlockSA in a dialog with an enable-pin checkbox and a data type selector. The
 * constructor reads the block's E pin and, depending on MoveDataType, picks which pin gives the
 * current type, which pins lock the selector once connected, and which title resource to show.
 * btnOK_Click writes the checkbox back to the E pin's Hide flag and writes the type to the same
 * pins the constructor read. A Paint handler draws a frame around the checkbox row.
 */
using RalroVio.Controls;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using PLCSketch.Resources;
using LorleLor;

namespace PLCSketch.UI
{
    public class UIMoveDataSA : UICodeBlockBase
    {
        MoveDataBlockSA m_block;
        private System.Windows.Forms.Label label2;
        private RalroVio.Controls.Checker chk2;
        private System.Windows.Forms.Label label5;
        private RalroVio.Controls.SelectBox cmbType;
        private System.ComponentModel.IContainer components;

        public UIMoveDataSA()
        {
            InitializeComponent();
        }
        public UIMoveDataSA(MoveDataBlockSA block, FBDProgram program)
            : base(block, program)
        {
            InitializeComponent();

            m_block = block;

            cmbType.AddItem(Pin.Types.SINGLE_BIT, Pin.GetTextType(Pin.Types.SINGLE_BIT));
            cmbType.AddItem(Pin.Types.MULTI_BIT, Pin.GetTextType(Pin.Types.MULTI_BIT));
            cmbType.AddItem(Pin.Types.FLOAT, Pin.GetTextType(Pin.Types.FLOAT));
            cmbType.AddItem(Pin.Types.STRING, Pin.GetTextType(Pin.Types.STRING));

            // The checkbox shows the E pin as used when it is not hidden, and it is disabled while
            // the pin is connected, so a wired enable pin cannot be hidden.
            chk2.Checked = !m_block.GetPin("E").Hide;
            chk2.Enabled = !m_block.GetPin("E").Connected;

            switch (m_block.MoveDataType)
            {
                case MoveDataBlockSA.MoveDataTypes.MOVE:
                    // The selector stays enabled only while both TBLX and TBLY are unconnected,
                    // and btnOK_Click writes the chosen type to both of them.
                    cmbType.Enabled = (!m_block.GetPin("TBLX").Connected && !m_block.GetPin("TBLY").Connected);
                    cmbType.SelectedItem = m_block.GetPin("TBLX").Type;
                    this.Text = App.Resources.GetString("BLOCK_MOVEDATA_00");
                    break;

                case MoveDataBlockSA.MoveDataTypes.MOVECLOCKED:
                    cmbType.Enabled = (!m_block.GetPin("TBLX").Connected && !m_block.GetPin("TBLY").Connected);
                    cmbType.SelectedItem = m_block.GetPin("TBLX").Type;
                    this.Text = App.Resources.GetString("BLOCK_MOVEDATA_01");
                    break;

                case MoveDataBlockSA.MoveDataTypes.MOVECLOCKEDONE:
                    cmbType.Enabled = (!m_block.GetPin("TBLX").Connected && !m_block.GetPin("TBLY").Connected);
                    cmbType.SelectedItem = m_block.GetPin("TBLX").Type;
                    this.Text = App.Resources.GetString("BLOCK_MOVEDATA_01");
                    break;

                case MoveDataBlockSA.MoveDataTypes.TABLESEQUENCER:
                    // For the sequencer, the lock depends on TBL and Y, which are the two pins
                    // retyped on OK.
                    cmbType.Enabled = (!m_block.GetPin("TBL").Connected && !m_block.GetPin("Y").Connected);
                    cmbType.SelectedItem = m_block.GetPin("TBL").Type;
                    this.Text = App.Resources.GetString("BLOCK_MOVEDATA_02");
                    break;

                case MoveDataBlockSA.MoveDataTypes.FILLER:
                    cmbType.Enabled = (!m_block.GetPin("TBL").Connected && !m_block.GetPin("X").Connected);
                    cmbType.SelectedItem = m_block.GetPin("TBL").Type;
                    this.Text = App.Resources.GetString("BLOCK_MOVEDATA_03");
                    break;
            }

	    this.Paint += new PaintEventHandler(UIMoveDataSA_Paint);
        }

        void UIMoveDataSA_Paint(object sender, PaintEventArgs e)
        {
            // The frame uses cmbType's left edge and width and runs from 5 px above chk2 to 4 px
            // below it, since its height is chk2's height plus 9. For example, a 20 px tall
            // checker at Top 100 gives a rectangle from 95 to 124.
            Rectangle modify_rect = new Rectangle(cmbType.Left, chk2.Top - 5, cmbType.Width, chk2.Bottom - chk2.Top + 9);
            using (Pen rpen = new Pen(cmbType.BorderColor))
            {
                e.Graphics.DrawRectangle(rpen, modify_rect);
            }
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIMoveDataSA));
            this.label2 = new System.Windows.Forms.Label();
            this.chk2 = new RalroVio.Controls.Checker();
            this.label5 = new System.Windows.Forms.Label();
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
            // UIMoveDataSA
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.label5);
            this.Controls.Add(this.cmbType);
            this.Controls.Add(this.chk2);
            this.Controls.Add(this.label2);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.Name = "UIMoveDataSA";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.chk2, 0);
            this.Controls.SetChildIndex(this.cmbType, 0);
            this.Controls.SetChildIndex(this.label5, 0);
            this.ResumeLayout(false);

        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Hide is the inverse of the checkbox, matching how the constructor read it.
            m_block.GetPin("E").Hide = !chk2.Checked;

            // The selector's keys are the Pin.Types values added in the constructor, so
            // SelectedItem casts back to that enum.
            Pin.Types type = (Pin.Types)cmbType.SelectedItem;

            switch (m_block.MoveDataType)
            {
                case MoveDataBlockSA.MoveDataTypes.MOVE:
                    m_block.GetPin("TBLX").Type = type;
                    m_block.GetPin("TBLY").Type = type;
                    break;

                case MoveDataBlockSA.MoveDataTypes.MOVECLOCKED:
                    m_block.GetPin("TBLX").Type = type;
                    m_block.GetPin("TBLY").Type = type;
                    break;

                case MoveDataBlockSA.MoveDataTypes.MOVECLOCKEDONE:
                    m_block.GetPin("TBLX").Type = type;
                    m_block.GetPin("TBLY").Type = type;
                    break;

                case MoveDataBlockSA.MoveDataTypes.TABLESEQUENCER:
                    m_block.GetPin("TBL").Type = type;
                    // Y gets the table type ANDed with the ARRAY_TYPES mask, so it keeps only the
                    // bits of type that lie in that mask, while TBL keeps the full type.
                    m_block.GetPin("Y").Type = type & Pin.Types.ARRAY_TYPES;
                    break;

                case MoveDataBlockSA.MoveDataTypes.FILLER:
                    m_block.GetPin("TBL").Type = type;
                    // The filler applies the same masking as the sequencer, but to its X pin.
                    m_block.GetPin("X").Type = type & Pin.Types.ARRAY_TYPES;
                    break;
            }
        }
    }
}
