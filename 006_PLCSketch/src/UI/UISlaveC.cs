/*
 * Shows and edits the settings of a ComSlaveC block in a dialog. The constructor fills each
 * selector with value/label pairs, selects the block's current values, then runs the change
 * handlers once by hand before hooking them, so the dependent controls match from the start. The
 * function-code selector sets the register field's label and format and can force or replace the
 * data type. The data type decides whether the bit field is shown. On OK, btnOK_Click validates
 * the inputs and then writes every setting back to the block.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Drawing;
using System.CodeDom.Compiler;
using System.CodeDom;
using RalroVio.Controls;
using PLCSketch.Resources;
using SelriVo.Runtime;

namespace PLCSketch.UI
{
    public class UISlaveC : PLCSketch.UICodeBlockBase
    {
        /// <summary>
        /// Block being edited. This class reads it in the constructor and writes it only in
        /// btnOK_Click, after all checks pass.
        /// </summary>
        private ComSlaveC m_block;
        private System.Windows.Forms.Label lblReg;
        protected RalroVio.Controls.ExTextBox txtRegister;
        private RalroVio.Controls.SelectBox cmbFC;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label2;
        private RalroVio.Controls.SelectBox cmbChannel;
        private System.Windows.Forms.Label label6;
        private RalroVio.Controls.SelectBox cmbType;
        private RalroVio.Controls.Checker chkE;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.Label lblBit;
        protected RalroVio.Controls.ExTextBox txtBit;
        private RalroVio.Controls.Checker chkWDT;
        private System.Windows.Forms.Label label3;
        private RalroVio.Controls.SelectBox cmbTimeout;
        protected RalroVio.Controls.ExTextBox txtOffset;
        private System.Windows.Forms.Label lblOffset;
        private System.Windows.Forms.Label label5;
        private RalroVio.Controls.SelectBox cmbWDT1;
        private System.Windows.Forms.Label label7;
        private RalroVio.Controls.SelectBox cmbnUpdates;
        private System.Windows.Forms.Label label9;
        private RalroVio.Controls.SelectBox cmbWDT2;
        private System.Windows.Forms.Label lblID;
        private Checker checker1;
        private Checker chkBroadcast;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Only builds the controls: m_block stays null and no selector gets items.
        /// </summary>
        public UISlaveC()
        {
            InitializeComponent();
        }

        public UISlaveC(ComSlaveC block, FBDProgram program)
            : base(block, program)
        {
            InitializeComponent();

            m_block = block;

            // Stored values count 10 ms steps, as the labels show: 10 is 100 ms, and 1000 is 10 s.
            cmbTimeout.AddItem((ushort)10, "100ms");
            cmbTimeout.AddItem((ushort)25, "250ms");
            cmbTimeout.AddItem((ushort)50, "500ms");
            cmbTimeout.AddItem((ushort)100, "1 sec");
            cmbTimeout.AddItem((ushort)200, "2 sec");
            cmbTimeout.AddItem((ushort)400, "4 sec");
            cmbTimeout.AddItem((ushort)500, "5 sec");
            cmbTimeout.AddItem((ushort)1000, "10 sec");
            cmbTimeout.SelectedItem = m_block.TimeoutCOM;

            // Same 10 ms unit as the timeout list, so 30000 stands for 300 s, shown as "5 min".
            // cmbWDT2 below uses the same list.
            cmbWDT1.AddItem((ushort)25, "250ms");
            cmbWDT1.AddItem((ushort)50, "500ms");
            cmbWDT1.AddItem((ushort)100, "1 sec");
            cmbWDT1.AddItem((ushort)200, "2 sec");
            cmbWDT1.AddItem((ushort)400, "4 sec");
            cmbWDT1.AddItem((ushort)500, "5 sec");
            cmbWDT1.AddItem((ushort)1000, "10 sec");
            cmbWDT1.AddItem((ushort)6000, "60 sec");
            cmbWDT1.AddItem((ushort)30000, "5 min");
            cmbWDT1.SelectedItem = m_block.WdtT1;

            cmbWDT2.AddItem((ushort)25, "250ms");
            cmbWDT2.AddItem((ushort)50, "500ms");
            cmbWDT2.AddItem((ushort)100, "1 sec");
            cmbWDT2.AddItem((ushort)200, "2 sec");
            cmbWDT2.AddItem((ushort)400, "4 sec");
            cmbWDT2.AddItem((ushort)500, "5 sec");
            cmbWDT2.AddItem((ushort)1000, "10 sec");
            cmbWDT2.AddItem((ushort)6000, "60 sec");
            cmbWDT2.AddItem((ushort)30000, "5 min");
            cmbWDT2.SelectedItem = m_block.WdtT2;

            cmbnUpdates.AddItem((byte)1, "1");
            cmbnUpdates.AddItem((byte)2, "2");
            cmbnUpdates.AddItem((byte)3, "3");
            cmbnUpdates.SelectedItem = m_block.nUpdates;

            // Only channel 0 is offered, so this selector has a single entry.
            cmbChannel.AddItem((byte)0, ResStrings.STRING_MB_COM1);
            cmbChannel.SelectedItem = m_block.Channel;

            // Codes 3, 4 and 16 fall below both 64 and 100, and 101, 103 and 105 are above both.
            // So cmbFC_SelectIndexChanged (which splits at 64) and btnOK_Click (which splits at
            // 100) group these codes the same way.
            cmbFC.AddItem((byte)3, ResStrings.STRING_MB_READHOLDINGREGISTERS);
            cmbFC.AddItem((byte)4, ResStrings.STRING_MB_READINPUTREGISTERS);
            cmbFC.AddItem((byte)16u, ResStrings.STRING_MB_WRITEHOLDINGREGISTERS);
            cmbFC.AddItem((byte)101u, ResStrings.STRING_MB_READMEMORY);
            cmbFC.AddItem((byte)103u, ResStrings.STRING_MB_WRITEMEMORY);
            cmbFC.AddItem((byte)105u, ResStrings.STRING_MB_SETRESETBIT);

            cmbType.AddItem(Pin.Types.Bool, "Bool");
            cmbType.AddItem(Pin.Types.Byte, "Byte");
            cmbType.AddItem(Pin.Types.Char, "Signed Byte");
            cmbType.AddItem(Pin.Types.UWord, "Unsigned Short");
            cmbType.AddItem(Pin.Types.Word, "Short");
            cmbType.AddItem(Pin.Types.ULong, "Unsigned Long");
            cmbType.AddItem(Pin.Types.Long, "Long");
            cmbType.AddItem(Pin.Types.Float, "Float");
            // Each project structure gets the value idx | 0x000F, with idx stepping by 4096. The
            // first three structures get 15, 4111 and 8207. Any of them gives 0x000F when masked,
            // and btnOK_Click uses that to detect a structure.
            int idx = 0;
            // Starts as the Y pin's plain type. It is replaced by the structure's encoded value
            // only when Y is a Struct whose StructureName matches that entry.
            int index = (int)m_block.GetPin("Y").Type;
            foreach (StructType st in App.CurrentProject.Structures)
            {
                cmbType.AddItem(idx | 0x000F, st.Name);
                if (m_block.GetPin("Y").Type == Pin.Types.Struct && m_block.GetPin("Y").StructureName == st.Name)
                    index = idx | 0x000F;
                idx += 4096;
            }

            chkBroadcast.Checked = m_block.Broadcast;
            cmbType.SelectedItem = index;

            txtBit.MaxLength = 1;
            txtBit.Filter = ExTextBox.Filters.PositiveDecimal;
            txtBit.Value = m_block.BitNumber;

            txtOffset.MaxLength = 2;
            txtOffset.Filter = ExTextBox.Filters.PositiveDecimal;
            txtOffset.Value = m_block.Offset;

            cmbFC.SelectedItem = m_block.FC;
            chkWDT.Checked = m_block.Wdt;
            chkWDT.PostClick += new Checker.PostClickDelegate(ChkNotUseClock_PostClick);
            // Called directly before the handler is attached, so that lblReg, the register filter
            // and the type restriction follow the selected code.
            cmbFC_SelectIndexChanged(null, null);
            // Set after the call above, so the register text goes into a field that already has
            // its MaxLength and Filter for this function code.
            txtRegister.Value = m_block.SlaveRegister;
            cmbFC.SelectIndexChanged += new SelectBox.SelectIndexChangedDelegate(cmbFC_SelectIndexChanged);
            // Shows or hides the bit field for the current type before the handler is hooked.
            cmbType_SelectIndexChanged(null, null);
            cmbType.SelectIndexChanged += new SelectBox.SelectIndexChangedDelegate(cmbType_SelectIndexChanged);
            cmbType.SelectedItem = m_block.GetPin("Y").Type;
            chkE.PostClick += new Checker.PostClickDelegate(chk_PostClick);
            chkWDT.PostClick += new Checker.PostClickDelegate(chkWDT_PostClick);
            chkBroadcast.PostClick += new Checker.PostClickDelegate(ChkBroadcast_PostClick);
            // Both calls sync the WDT selectors and the offset field with the checkbox states just
            // loaded.
            chkWDT_PostClick(null, null);
            ChkBroadcast_PostClick(null, null);
            this.Paint += new PaintEventHandler(UI_Paint);

            // nID values other than 0 and 1 leave lblID with its resource text.
            if (m_block.nID == 1)
                lblID.Text = String.Format(" ({0} - Blocco Slave Primario)", m_block.nID);
            if (m_block.nID == 0)
                lblID.Text = String.Format(" ({0} - Blocco Slave Secondario)", m_block.nID);

            Pin E = m_block.GetPin("E");
            chkE.Checked = !E.Hide;
            // With DialogResult None, clicking OK does not close the dialog by itself. Only
            // btnOK_Click closes it, by setting DialogResult to OK after validation.
            this.btnOK.DialogResult = DialogResult.None;

        }

        private void ChkBroadcast_PostClick(object sender, EventArgs e)
        {
            // The offset field and its label are visible only while broadcast is checked.
            // btnOK_Click still validates and saves the offset when they are hidden.
            txtOffset.Visible = lblOffset.Visible = chkBroadcast.Checked;
        }

        private void ChkNotUseClock_PostClick(object sender, EventArgs e)
        {
        }

        private void chk_PostClick(object sender, EventArgs e)
        {
        }

        private void chkWDT_PostClick(object sender, EventArgs e)
        {
            // The update count and both WDT times can be chosen only while the master watchdog is
            // in use.
            cmbnUpdates.Enabled = chkWDT.Checked;
            cmbWDT1.Enabled = chkWDT.Checked;
            cmbWDT2.Enabled = chkWDT.Checked;

        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout. Each SetChildIndex(…, 0) moves its control to the front, so controls
        /// set later end up above those set earlier.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UISlaveC));
            this.lblReg = new System.Windows.Forms.Label();
            this.txtRegister = new RalroVio.Controls.ExTextBox();
            this.cmbFC = new RalroVio.Controls.SelectBox();
            this.label4 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.cmbChannel = new RalroVio.Controls.SelectBox();
            this.label6 = new System.Windows.Forms.Label();
            this.cmbType = new RalroVio.Controls.SelectBox();
            this.chkE = new RalroVio.Controls.Checker();
            this.label8 = new System.Windows.Forms.Label();
            this.lblBit = new System.Windows.Forms.Label();
            this.txtBit = new RalroVio.Controls.ExTextBox();
            this.chkWDT = new RalroVio.Controls.Checker();
            this.label3 = new System.Windows.Forms.Label();
            this.cmbTimeout = new RalroVio.Controls.SelectBox();
            this.txtOffset = new RalroVio.Controls.ExTextBox();
            this.lblOffset = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.cmbWDT1 = new RalroVio.Controls.SelectBox();
            this.label7 = new System.Windows.Forms.Label();
            this.cmbnUpdates = new RalroVio.Controls.SelectBox();
            this.label9 = new System.Windows.Forms.Label();
            this.cmbWDT2 = new RalroVio.Controls.SelectBox();
            this.lblID = new System.Windows.Forms.Label();
            this.chkBroadcast = new Checker();
            this.panBottom.SuspendLayout();
            this.SuspendLayout();
            // 
            // txtName
            // 
            this.help.SetShowHelp(this.txtName, ((bool)(resources.GetObject("txtName.ShowHelp"))));
            resources.ApplyResources(this.txtName, "txtName");
            // 
            // txtRemark
            // 
            this.help.SetShowHelp(this.txtRemark, ((bool)(resources.GetObject("txtRemark.ShowHelp"))));
            resources.ApplyResources(this.txtRemark, "txtRemark");
            // 
            // panBottom
            // 
            resources.ApplyResources(this.panBottom, "panBottom");
            this.help.SetShowHelp(this.panBottom, ((bool)(resources.GetObject("panBottom.ShowHelp"))));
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
            resources.ApplyResources(this.chkShowRemark, "chkShowRemark");
            this.help.SetShowHelp(this.chkShowRemark, ((bool)(resources.GetObject("chkShowRemark.ShowHelp"))));
            // 
            // btnSetpoints
            // 
            resources.ApplyResources(this.btnSetpoints, "btnSetpoints");
            this.help.SetShowHelp(this.btnSetpoints, ((bool)(resources.GetObject("btnSetpoints.ShowHelp"))));
            // 
            // lblReg
            // 
            resources.ApplyResources(this.lblReg, "lblReg");
            this.lblReg.Name = "lblReg";
            this.help.SetShowHelp(this.lblReg, ((bool)(resources.GetObject("lblReg.ShowHelp"))));
            // 
            // txtRegister
            // 
            this.txtRegister.AcceptsTab = true;
            this.txtRegister.BackColor = System.Drawing.SystemColors.Window;
            this.txtRegister.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtRegister.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtRegister.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtRegister.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtRegister, "txtRegister");
            this.txtRegister.Name = "txtRegister";
            this.help.SetShowHelp(this.txtRegister, ((bool)(resources.GetObject("txtRegister.ShowHelp"))));
            this.txtRegister.Value = "";
            // 
            // cmbFC
            // 
            this.cmbFC.BackBorderColor = System.Drawing.Color.Black;
            this.cmbFC.BackColor = System.Drawing.SystemColors.Window;
            this.cmbFC.BackEndColor = System.Drawing.Color.White;
            this.cmbFC.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbFC.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbFC.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbFC.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbFC.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbFC.DrawBorder = true;
            this.cmbFC.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbFC, "cmbFC");
            this.cmbFC.MaxItems = 8;
            this.cmbFC.Name = "cmbFC";
            this.cmbFC.Radius = 0;
            this.cmbFC.SelectedIndex = -1;
            this.cmbFC.SelectedItem = null;
            this.help.SetShowHelp(this.cmbFC, ((bool)(resources.GetObject("cmbFC.ShowHelp"))));
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
            // 
            // cmbChannel
            // 
            this.cmbChannel.BackBorderColor = System.Drawing.Color.Black;
            this.cmbChannel.BackColor = System.Drawing.SystemColors.Window;
            this.cmbChannel.BackEndColor = System.Drawing.Color.White;
            this.cmbChannel.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbChannel.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbChannel.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbChannel.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbChannel.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbChannel.DrawBorder = true;
            this.cmbChannel.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbChannel, "cmbChannel");
            this.cmbChannel.MaxItems = 8;
            this.cmbChannel.Name = "cmbChannel";
            this.cmbChannel.Radius = 0;
            this.cmbChannel.SelectedIndex = -1;
            this.cmbChannel.SelectedItem = null;
            this.help.SetShowHelp(this.cmbChannel, ((bool)(resources.GetObject("cmbChannel.ShowHelp"))));
            // 
            // label6
            // 
            resources.ApplyResources(this.label6, "label6");
            this.label6.Name = "label6";
            this.help.SetShowHelp(this.label6, ((bool)(resources.GetObject("label6.ShowHelp"))));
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
            // chkE
            // 
            this.chkE.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkE.Caption = "Utilizza Enable";
            this.chkE.Checked = false;
            this.chkE.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkE.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkE, "chkE");
            this.chkE.Name = "chkE";
            this.help.SetShowHelp(this.chkE, ((bool)(resources.GetObject("chkE.ShowHelp"))));
            this.chkE.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label8
            // 
            resources.ApplyResources(this.label8, "label8");
            this.label8.Name = "label8";
            this.help.SetShowHelp(this.label8, ((bool)(resources.GetObject("label8.ShowHelp"))));
            // 
            // lblBit
            // 
            resources.ApplyResources(this.lblBit, "lblBit");
            this.lblBit.Name = "lblBit";
            this.help.SetShowHelp(this.lblBit, ((bool)(resources.GetObject("lblBit.ShowHelp"))));
            // 
            // txtBit
            // 
            this.txtBit.AcceptsTab = true;
            this.txtBit.BackColor = System.Drawing.SystemColors.Window;
            this.txtBit.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtBit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtBit.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtBit.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtBit, "txtBit");
            this.txtBit.Name = "txtBit";
            this.help.SetShowHelp(this.txtBit, ((bool)(resources.GetObject("txtBit.ShowHelp"))));
            this.txtBit.Value = "";
            // 
            // chkWDT
            // 
            this.chkWDT.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkWDT.Caption = "Utilizza Watch Dog Master";
            this.chkWDT.Checked = false;
            this.chkWDT.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkWDT.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkWDT, "chkWDT");
            this.chkWDT.Name = "chkWDT";
            this.help.SetShowHelp(this.chkWDT, ((bool)(resources.GetObject("chkWDT.ShowHelp"))));
            this.chkWDT.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
            // 
            // cmbTimeout
            // 
            this.cmbTimeout.BackBorderColor = System.Drawing.Color.Black;
            this.cmbTimeout.BackColor = System.Drawing.SystemColors.Window;
            this.cmbTimeout.BackEndColor = System.Drawing.Color.White;
            this.cmbTimeout.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbTimeout.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTimeout.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbTimeout.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbTimeout.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbTimeout.DrawBorder = true;
            this.cmbTimeout.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbTimeout, "cmbTimeout");
            this.cmbTimeout.MaxItems = 8;
            this.cmbTimeout.Name = "cmbTimeout";
            this.cmbTimeout.Radius = 0;
            this.cmbTimeout.SelectedIndex = -1;
            this.cmbTimeout.SelectedItem = null;
            this.help.SetShowHelp(this.cmbTimeout, ((bool)(resources.GetObject("cmbTimeout.ShowHelp"))));
            // 
            // txtOffset
            // 
            this.txtOffset.AcceptsTab = true;
            this.txtOffset.BackColor = System.Drawing.SystemColors.Window;
            this.txtOffset.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtOffset.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtOffset.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtOffset.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtOffset, "txtOffset");
            this.txtOffset.Name = "txtOffset";
            this.help.SetShowHelp(this.txtOffset, ((bool)(resources.GetObject("txtOffset.ShowHelp"))));
            this.txtOffset.Value = "";
            // 
            // lblOffset
            // 
            resources.ApplyResources(this.lblOffset, "lblOffset");
            this.lblOffset.Name = "lblOffset";
            this.help.SetShowHelp(this.lblOffset, ((bool)(resources.GetObject("lblOffset.ShowHelp"))));
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            this.help.SetShowHelp(this.label5, ((bool)(resources.GetObject("label5.ShowHelp"))));
            // 
            // cmbWDT1
            // 
            this.cmbWDT1.BackBorderColor = System.Drawing.Color.Black;
            this.cmbWDT1.BackColor = System.Drawing.SystemColors.Window;
            this.cmbWDT1.BackEndColor = System.Drawing.Color.White;
            this.cmbWDT1.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbWDT1.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbWDT1.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbWDT1.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbWDT1.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbWDT1.DrawBorder = true;
            this.cmbWDT1.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbWDT1, "cmbWDT1");
            this.cmbWDT1.MaxItems = 8;
            this.cmbWDT1.Name = "cmbWDT1";
            this.cmbWDT1.Radius = 0;
            this.cmbWDT1.SelectedIndex = -1;
            this.cmbWDT1.SelectedItem = null;
            this.help.SetShowHelp(this.cmbWDT1, ((bool)(resources.GetObject("cmbWDT1.ShowHelp"))));
            // 
            // label7
            // 
            resources.ApplyResources(this.label7, "label7");
            this.label7.Name = "label7";
            this.help.SetShowHelp(this.label7, ((bool)(resources.GetObject("label7.ShowHelp"))));
            // 
            // cmbnUpdates
            // 
            this.cmbnUpdates.BackBorderColor = System.Drawing.Color.Black;
            this.cmbnUpdates.BackColor = System.Drawing.SystemColors.Window;
            this.cmbnUpdates.BackEndColor = System.Drawing.Color.White;
            this.cmbnUpdates.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbnUpdates.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbnUpdates.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbnUpdates.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbnUpdates.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbnUpdates.DrawBorder = true;
            this.cmbnUpdates.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbnUpdates, "cmbnUpdates");
            this.cmbnUpdates.MaxItems = 8;
            this.cmbnUpdates.Name = "cmbnUpdates";
            this.cmbnUpdates.Radius = 0;
            this.cmbnUpdates.SelectedIndex = -1;
            this.cmbnUpdates.SelectedItem = null;
            this.help.SetShowHelp(this.cmbnUpdates, ((bool)(resources.GetObject("cmbnUpdates.ShowHelp"))));
            // 
            // label9
            // 
            resources.ApplyResources(this.label9, "label9");
            this.label9.Name = "label9";
            this.help.SetShowHelp(this.label9, ((bool)(resources.GetObject("label9.ShowHelp"))));
            // 
            // cmbWDT2
            // 
            this.cmbWDT2.BackBorderColor = System.Drawing.Color.Black;
            this.cmbWDT2.BackColor = System.Drawing.SystemColors.Window;
            this.cmbWDT2.BackEndColor = System.Drawing.Color.White;
            this.cmbWDT2.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbWDT2.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbWDT2.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbWDT2.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbWDT2.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbWDT2.DrawBorder = true;
            this.cmbWDT2.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbWDT2, "cmbWDT2");
            this.cmbWDT2.MaxItems = 8;
            this.cmbWDT2.Name = "cmbWDT2";
            this.cmbWDT2.Radius = 0;
            this.cmbWDT2.SelectedIndex = -1;
            this.cmbWDT2.SelectedItem = null;
            this.help.SetShowHelp(this.cmbWDT2, ((bool)(resources.GetObject("cmbWDT2.ShowHelp"))));
            // 
            // lblID
            // 
            resources.ApplyResources(this.lblID, "lblID");
            this.lblID.Name = "lblID";
            this.help.SetShowHelp(this.lblID, ((bool)(resources.GetObject("lblID.ShowHelp"))));
            // 
            // chkBroadcast
            // 
            this.chkBroadcast.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkBroadcast.Caption = "Messaggi Broadcast";
            this.chkBroadcast.Checked = false;
            this.chkBroadcast.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkBroadcast.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkBroadcast, "chkBroadcast");
            this.chkBroadcast.Name = "chkBroadcast";
            this.help.SetShowHelp(this.chkBroadcast, ((bool)(resources.GetObject("chkBroadcast.ShowHelp"))));
            this.chkBroadcast.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // $this
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.chkBroadcast);
            this.Controls.Add(this.lblID);
            this.Controls.Add(this.label9);
            this.Controls.Add(this.cmbWDT2);
            this.Controls.Add(this.label7);
            this.Controls.Add(this.cmbnUpdates);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.cmbWDT1);
            this.Controls.Add(this.txtOffset);
            this.Controls.Add(this.lblOffset);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.cmbTimeout);
            this.Controls.Add(this.chkWDT);
            this.Controls.Add(this.txtBit);
            this.Controls.Add(this.lblBit);
            this.Controls.Add(this.chkE);
            this.Controls.Add(this.label8);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.cmbType);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.cmbChannel);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.cmbFC);
            this.Controls.Add(this.txtRegister);
            this.Controls.Add(this.lblReg);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
            this.Name = "UISlaveC";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.panBottom, 0);
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.lblReg, 0);
            this.Controls.SetChildIndex(this.txtRegister, 0);
            this.Controls.SetChildIndex(this.cmbFC, 0);
            this.Controls.SetChildIndex(this.label4, 0);
            this.Controls.SetChildIndex(this.cmbChannel, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.cmbType, 0);
            this.Controls.SetChildIndex(this.label6, 0);
            this.Controls.SetChildIndex(this.label8, 0);
            this.Controls.SetChildIndex(this.chkE, 0);
            this.Controls.SetChildIndex(this.lblBit, 0);
            this.Controls.SetChildIndex(this.txtBit, 0);
            this.Controls.SetChildIndex(this.chkWDT, 0);
            this.Controls.SetChildIndex(this.cmbTimeout, 0);
            this.Controls.SetChildIndex(this.label3, 0);
            this.Controls.SetChildIndex(this.lblOffset, 0);
            this.Controls.SetChildIndex(this.txtOffset, 0);
            this.Controls.SetChildIndex(this.cmbWDT1, 0);
            this.Controls.SetChildIndex(this.label5, 0);
            this.Controls.SetChildIndex(this.cmbnUpdates, 0);
            this.Controls.SetChildIndex(this.label7, 0);
            this.Controls.SetChildIndex(this.cmbWDT2, 0);
            this.Controls.SetChildIndex(this.label9, 0);
            this.Controls.SetChildIndex(this.lblID, 0);
            this.Controls.SetChildIndex(this.chkBroadcast, 0);
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        /// <summary>
        /// Draws a frame around the checkbox group in cmbFC's column.
        /// </summary>
        void UI_Paint(object sender, PaintEventArgs e)
        {
            // The rectangle runs from 5 px above chkE to 4 px below chkWDT. For example, with
            // chkE.Top 100 and chkWDT.Bottom 140, y is 95, height is 49 and the bottom edge is
            // 144.
            Rectangle borderRect = new Rectangle(
                cmbFC.Left,
                chkE.Top - 5,
                cmbFC.Width,
                chkWDT.Bottom - chkE.Top + 9);
            using (Pen p = new Pen(cmbFC.BorderColor))
            {
                e.Graphics.DrawRectangle(p, borderRect);
            }
        }


        private void btnOK_Click(object sender, EventArgs e)
        {
            // Parses the register text as a decimal number for every function code.
            uint addr = Convert.ToUInt32(txtRegister.Value);
            // Register functions (3, 4, 16) need a register from 1 to 65535. Memory functions skip
            // this range check.
            if ((byte)cmbFC.SelectedItem < 100)
            {
                if ((addr <= 0) || (addr > 65535))
                {
                    this.DialogResult = DialogResult.None;
                    MessageBox.Show(this, "Registro Modbus non valido, il registro deve andare da 1 a 65535.", "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
            }
            // Only the set/reset-bit function (105) checks the bit number, which must be 0–7.
            if ((byte)cmbFC.SelectedItem == 105)
            {
                if (Convert.ToByte(txtBit.Value) > 7)
                {
                    this.DialogResult = DialogResult.None;
                    MessageBox.Show(this, "Bit non valido, deve essere compreso tra 0 e 7.", "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
            }
            // Checked for every function code, whether or not the offset field is visible.
            if (Convert.ToByte(txtOffset.Value) > 63)
            {
                this.DialogResult = DialogResult.None;
                MessageBox.Show(this, "Offset non valido, deve essere compreso tra 0 e 63.", "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            m_block.Wdt = chkWDT.Checked;
            m_block.Mode = ComunicationBlockC.Modes.Slave;
            m_block.SlaveRegister = Convert.ToUInt32(txtRegister.Value);
            // Y and X always get the same type. For a structure, this is the encoded value built
            // in the constructor.
            m_block.GetPin("Y").Type = m_block.GetPin("X").Type = (Pin.Types)cmbType.SelectedItem;
            // A low nibble of 0x000F marks a structure entry, for example 4111 & 0x000F = 15. The
            // structure is then looked up by its displayed name.
            if (((int)(Pin.Types)cmbType.SelectedItem & 0x000F) == 0x000F)
            {
                StructType st = App.CurrentProject.GetStructure(cmbType.SelectedText);
                m_block.GetPin("Y").StructureName = st.Name;
            }        

            m_block.TimeoutCOM = (ushort)cmbTimeout.SelectedItem;
            m_block.WdtT1 = (ushort)cmbWDT1.SelectedItem;
            m_block.WdtT2 = (ushort)cmbWDT2.SelectedItem;
            m_block.nUpdates = (byte)cmbnUpdates.SelectedItem;
            m_block.Broadcast = chkBroadcast.Checked;
            m_block.FC = (byte)cmbFC.SelectedItem;
            m_block.GetPin("E").Hide = !chkE.Checked;
            m_block.Channel = Convert.ToByte(cmbChannel.SelectedItem);
            // The bit number is kept only for Bool; every other type stores 0.
            if ((Pin.Types)cmbType.SelectedItem == Pin.Types.Bool)
                m_block.BitNumber = Convert.ToByte(txtBit.Value);
            else
                m_block.BitNumber = 0;
            m_block.Offset = Convert.ToByte(txtOffset.Value);
            // Setting DialogResult here closes the dialog as accepted. The early returns above
            // leave it open for correction.
            DialogResult = DialogResult.OK;
        }

        private void cmbType_SelectIndexChanged(object sender, EventArgs e)
        {
            // The bit field is shown only for Bool, since BitNumber is saved only for that type.
            if ((Pin.Types)cmbType.SelectedItem == Pin.Types.Bool)
            {
                txtBit.Visible = true;
                lblBit.Visible = true;
            }
            else
            {
                txtBit.Visible = false;
                lblBit.Visible = false;
            }

            if ((byte)cmbFC.SelectedItem == 6)
                if (((Pin.Types)cmbType.SelectedItem != Pin.Types.UWord) && ((Pin.Types)cmbType.SelectedItem != Pin.Types.Word))
                    cmbType.SelectedItem = Pin.Types.UWord;
        }

        private void cmbFC_SelectIndexChanged(object sender, EventArgs e)
        {
            this.Text = cmbFC.SelectedText;
            // Codes below 64 take a decimal Modbus register of up to 5 digits. Higher codes take a
            // hex memory address of up to 6 digits.
            if ((byte)cmbFC.SelectedItem < 64)
            {
                lblReg.Text = "Registro Modbus";
                txtRegister.MaxLength = 5;
                txtRegister.Filter = ExTextBox.Filters.PositiveDecimal;
            }
            else
            {
                lblReg.Text = "Indirizzo Memoria (HEX)";
                txtRegister.MaxLength = 6;
                txtRegister.Filter = ExTextBox.Filters.Hex;
            }

            // Set/reset bit works only on Bool: the type is forced and locked, and the bit field
            // is shown.
            if ((byte)cmbFC.SelectedItem == 105)
            {
                cmbType.SelectedItem = Pin.Types.Bool;
                cmbType.Enabled = false;
                txtBit.Visible = lblBit.Visible = true;
            }
            else
            {
                // For any other function, a leftover Bool is replaced by Word and the type can be
                // changed again.
                if ((Pin.Types)cmbType.SelectedItem == Pin.Types.Bool)
                    cmbType.SelectedItem = Pin.Types.Word;
                cmbType.Enabled = true;
                txtBit.Visible = lblBit.Visible = false;
            }
        }
    }
}
