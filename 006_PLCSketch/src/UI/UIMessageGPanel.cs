/*
 * Edits a MessageRemoteBoardBlock through a dialog that lists the PLC's MRGPANEL and MRCPUBoard
 * boards by remote slot and offers three update modes. The constructor fills both selectors from
 * the program's board list and from the block's current SlaveCode and UpdateMode. btnOK_Click
 * writes the choices back to the block. For the chosen board it also binds the block's X and Y
 * pins to that board's in and out structures and has the board create its structures in the
 * project.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Drawing;
using RalroVio.Controls;
using PLCSketch.Resources;
using LorleLor;
namespace PLCSketch.UI
{
    /// <summary>
    /// UI MessageGPanel
    /// </summary>
    public class UIMessageGPanel : UICodeBlockBase
    {
        MessageRemoteBoardBlock m_block;
        private RalroVio.Controls.SelectBox cmbUpdateMode;
        private System.Windows.Forms.Label label3;
        private RalroVio.Controls.SelectBox cmbPanels;
        private System.Windows.Forms.Label label2;
        private FBDProgram m_program;

        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Init block
        /// </summary>
        public UIMessageGPanel()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Init block
        /// </summary>
        /// <param name="block"></param>
        /// <param name="program"></param>
        public UIMessageGPanel(MessageRemoteBoardBlock block, FBDProgram program)
            : base(block, program)
        {
            InitializeComponent();

            m_block = block;
            m_program = program;

            // PANELS

            cmbPanels.AddItem(0, ResStrings.STRING_NOPANELS);

            foreach (Board board in program.PLC.Boards)
            {
                if (board is MRGPANEL || board is MRCPUBoard)
                {
                    // Each item's key is the board's RemoteSlot, and its text is the board name
                    // followed by the slot in two-digit hex, so slot 10 on a board named P1 shows
                    // as "P1 (0AH)".
                    cmbPanels.AddItem(board.RemoteSlot, string.Format("{1} ({0:X2}H)", board.RemoteSlot, board.Name));
                }
            }
            try
            {
                // If the selector rejects the stored SlaveCode, the catch falls back to the first
                // item, which is the no-panels entry keyed 0.
                cmbPanels.SelectedItem = block.SlaveCode;
            }
            catch
            {
                cmbPanels.SelectedIndex = 0;
            }
            // UPDATEMODE

            cmbUpdateMode.AddItem(0, ResStrings.STRING_UPDATEMODE_RT);
            // Keys 0 to 2 are the values stored in the block's UpdateMode, so the later
            // SelectedItem assignment matches them directly and btnOK_Click can cast the key
            // straight back.
            cmbUpdateMode.AddItem(1, ResStrings.STRING_UPDATEMODE_RTMEDIUM);
            cmbUpdateMode.AddItem(2, ResStrings.STRING_UPDATEMODE_RTLOW);

            cmbUpdateMode.SelectedItem = m_block.UpdateMode;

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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIMessageGPanel));
            this.cmbUpdateMode = new RalroVio.Controls.SelectBox();
            this.label3 = new System.Windows.Forms.Label();
            this.cmbPanels = new RalroVio.Controls.SelectBox();
            this.label2 = new System.Windows.Forms.Label();
            this.panBottom.SuspendLayout();
            this.SuspendLayout();
            resources.ApplyResources(this.txtName, "txtName");
            this.help.SetShowHelp(this.txtName, ((bool)(resources.GetObject("txtName.ShowHelp"))));
            resources.ApplyResources(this.txtRemark, "txtRemark");
            this.help.SetShowHelp(this.txtRemark, ((bool)(resources.GetObject("txtRemark.ShowHelp"))));
            resources.ApplyResources(this.panBottom, "panBottom");
            this.help.SetShowHelp(this.panBottom, ((bool)(resources.GetObject("panBottom.ShowHelp"))));
            resources.ApplyResources(this.btnOK, "btnOK");
            this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
            resources.ApplyResources(this.chkShowRemark, "chkShowRemark");
            this.help.SetShowHelp(this.chkShowRemark, ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
            resources.ApplyResources(this.btnSetpoints, "btnSetpoints");
            this.help.SetShowHelp(this.btnSetpoints, ((bool)(resources.GetObject("btnSetpoints.ShowHelp"))));
            this.cmbUpdateMode.BackBorderColor = System.Drawing.Color.Black;
            this.cmbUpdateMode.BackColor = System.Drawing.SystemColors.Window;
            this.cmbUpdateMode.BackEndColor = System.Drawing.Color.White;
            this.cmbUpdateMode.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbUpdateMode.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbUpdateMode.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbUpdateMode.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbUpdateMode.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbUpdateMode.DrawBorder = true;
            this.cmbUpdateMode.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbUpdateMode, "cmbUpdateMode");
            this.cmbUpdateMode.MaxItems = 8;
            this.cmbUpdateMode.Name = "cmbUpdateMode";
            this.cmbUpdateMode.Radius = 0;
            this.cmbUpdateMode.SelectedIndex = -1;
            this.cmbUpdateMode.SelectedItem = null;
            this.help.SetShowHelp(this.cmbUpdateMode, ((bool)(resources.GetObject("cmbUpdateMode.ShowHelp"))));
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
            this.cmbPanels.BackBorderColor = System.Drawing.Color.Black;
            this.cmbPanels.BackColor = System.Drawing.SystemColors.Window;
            this.cmbPanels.BackEndColor = System.Drawing.Color.White;
            this.cmbPanels.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbPanels.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbPanels.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbPanels.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbPanels.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbPanels.DrawBorder = true;
            this.cmbPanels.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbPanels, "cmbPanels");
            this.cmbPanels.MaxItems = 8;
            this.cmbPanels.Name = "cmbPanels";
            this.cmbPanels.Radius = 0;
            this.cmbPanels.SelectedIndex = -1;
            this.cmbPanels.SelectedItem = null;
            this.help.SetShowHelp(this.cmbPanels, ((bool)(resources.GetObject("cmbPanels.ShowHelp"))));
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.cmbPanels);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.cmbUpdateMode);
            this.Controls.Add(this.label3);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
            this.Name = "UIMessageGPanel";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.panBottom, 0);
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.label3, 0);
            this.Controls.SetChildIndex(this.cmbUpdateMode, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.cmbPanels, 0);
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        public enum Access
        {
            READ,
            WRITE,
            READWRITE
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            int slave = (int)cmbPanels.SelectedItem;
            m_block.SlaveCode = slave;
            foreach (Board board in m_program.PLC.Boards)
            {
                // SlaveCode is already set from the selection even when no board matches, as with
                // key 0. Pins and structures change only when a board on that slot is found.
                if (board is MRGPANEL && board.RemoteSlot == slave)
                {
                    m_block.SlaveCode = board.RemoteSlot;
                    m_block.GetPin("X").StructureName = (board as MRGPANEL).GetInStructure();
                    m_block.GetPin("Y").StructureName = (board as MRGPANEL).GetOutStructure();
                    (board as MRGPANEL).CreateStructures(m_program.PLC.Project);
                }
                else if (board is MRCPUBoard && board.RemoteSlot == slave)
                {
                    m_block.SlaveCode = board.RemoteSlot;
                    m_block.GetPin("X").StructureName = (board as MRCPUBoard).GetInStructure();
                    m_block.GetPin("Y").StructureName = (board as MRCPUBoard).GetOutStructure();
                    (board as MRCPUBoard).CreateStructures(m_program.PLC.Project);
                }
            }

            m_block.UpdateMode = (int)cmbUpdateMode.SelectedItem;
        }
    }
}
