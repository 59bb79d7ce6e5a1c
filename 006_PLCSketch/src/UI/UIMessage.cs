/*
 * Edits the settings of a MessageBlock in a form derived from UICodeBlockBase. The two-argument
 * constructor copies the block's values into the controls: slave code, addresses, protocol, bus,
 * update mode, default flags, and a structure name for each of the X and Y pins. It also derives
 * an access mode from which of those two pins are hidden. Selection handlers then keep visibility
 * and enabled states in step with the access mode, bus, update mode and pin connections.
 * btnOK_Click, wired in InitializeComponent, writes everything back into the same m_block and
 * recomputes the Hide flags of the X, Y, TRX and TRY pins.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using RalroVio.Controls;
using System.Windows.Forms;
using PLCSketch;
using PLCSketch.Resources;

namespace PLCSketch.UI
{
    public class UIMessage : UICodeBlockBase
    {
		#region Fields
		/// <summary>
		/// Block being edited; the two-argument constructor assigns it, and the handlers and
		/// btnOK_Click read and write it.
		/// </summary>
		private MessageBlock m_block;
        private SelectBox cmbStructuresX;
        private System.Windows.Forms.Label lblStructuresY;
        private SelectBox cmbStructuresY;
        private System.Windows.Forms.Label lblStructuresX;
        private System.Windows.Forms.Label lblDestAddress;
        private System.Windows.Forms.Label lblSrcAddress;
        private System.Windows.Forms.Label label5;
        protected RalroVio.Controls.ExTextBox txtCode;
        protected RalroVio.Controls.ExTextBox txtDestAddress;
        protected RalroVio.Controls.ExTextBox txtSrcAddress;
        private SelectBox cmbProtocol;
        private System.Windows.Forms.Label label6;
        private SelectBox cmbAccess;
        private System.Windows.Forms.Label label7;
        private Checker chkDefault;
        private Checker chkDefaultFF;
        private SelectBox cmbBus;
        private System.Windows.Forms.Label label2;
        private Checker chkResetTrigger;
        private SelectBox cmbUpdateMode;
        private System.Windows.Forms.Label label3;
		private System.ComponentModel.IContainer components = null;
		#endregion

        /// <summary>
        /// Builds only the designer controls; no block is loaded and no handlers beyond the
        /// designer's are attached.
        /// </summary>
        public UIMessage()
        {
            InitializeComponent();
        }

        #region Constructor
		public UIMessage(MessageBlock block, FBDProgram program)
            : base(block, program)
		{
			InitializeComponent();
            //Abilito l'uso del textbox esteso
            txtSrcAddress.Filter = ExTextBox.Filters.INTEGERS;
			txtSrcAddress.MaxLength = 6;
            txtDestAddress.Filter = ExTextBox.Filters.INTEGERS;
			txtDestAddress.MaxLength = 6;
            txtCode.Filter = ExTextBox.Filters.INTEGERS;
			txtCode.MaxLength = 2;
			m_block = block;
            // Index 0 holds a null item, so "no structure" is a null SelectedItem that btnOK_Click
            // turns into an empty StructureName.
            cmbStructuresX.AddItem(null, App.Resources.GetString("STRING_NOSTRUCTURE"));
            cmbStructuresX.SelectedIndex = 0;
            cmbStructuresY.AddItem(null, App.Resources.GetString("STRING_NOSTRUCTURE"));
            cmbStructuresY.SelectedIndex = 0;
			// Both indexes stay 0 (no structure) unless a project structure's name matches the
			// pin's. With structures A and B and pin X naming B, adding B makes Count 3, so index1
			// = 2.
			int index1, index2;
            index1 = index2 = 0;
			foreach(StructType structure in App.CurrentProject.Structures)
			{
                cmbStructuresX.AddItem(structure,structure.Name);
                cmbStructuresY.AddItem(structure, structure.Name);
                if (m_block.GetPin("X").StructureName == structure.Name)
                    index1 = cmbStructuresX.Count - 1;

                if (m_block.GetPin("Y").StructureName == structure.Name)
                    index2 = cmbStructuresY.Count - 1;
			}
            cmbStructuresX.SelectedIndex = index1;
            cmbStructuresY.SelectedIndex = index2;
			txtCode.Value = m_block.SlaveCode;
			txtDestAddress.Value = m_block.DestAddress;
			txtSrcAddress.Value = m_block.SrcAddress;
            // Only one protocol entry is offered, so cmbProtocol can select only this value.
            cmbProtocol.AddItem(MessageBlock.Protocols.eZ80, "Modbus Modulo");
			cmbProtocol.SelectedItem = m_block.Protocol;
            cmbAccess.AddItem(Access.READ, "Read (Y)");
            cmbAccess.AddItem(Access.WRITE, "Write (X)");
            cmbAccess.AddItem(Access.READWRITE, "Read/Write (X Y)");
            // Access mode comes from the pin Hide flags: both visible gives READWRITE, only X
            // gives WRITE, and only Y gives READ.
            if (!m_block.GetPin("X").Hide && !m_block.GetPin("Y").Hide)
                cmbAccess.SelectedItem = Access.READWRITE;
            if (!m_block.GetPin("X").Hide && m_block.GetPin("Y").Hide)
                cmbAccess.SelectedItem = Access.WRITE;
            if (m_block.GetPin("X").Hide && !m_block.GetPin("Y").Hide)
                cmbAccess.SelectedItem = Access.READ;
            // Once either data pin is wired, the access choice is locked, so btnOK_Click cannot
            // change that pin's visibility.
            if (m_block.GetPin("X").Connected || m_block.GetPin("Y").Connected)
                cmbAccess.Enabled = false;

            chkDefault.Checked = m_block.DefaultValue;
            chkDefaultFF.Checked = m_block.DefaultFF;
            // Item values are booleans stored directly in I2CMode: false for RS485, true for I2C.
            cmbBus.AddItem(false, ResStrings.STRING_RS485BUS);
            cmbBus.AddItem(true, ResStrings.STRING_I2CBUS);
            cmbBus.SelectedItem = m_block.I2CMode;
            cmbBus.SelectIndexChanged += new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(cmbBus_SelectIndexChanged);
            // Item values 0 to 3 are stored directly in UpdateMode; 3 is the trigger mode tested
            // by the handler and by btnOK_Click.
            cmbUpdateMode.AddItem(0, ResStrings.STRING_UPDATEMODE_RT);
            cmbUpdateMode.AddItem(1, ResStrings.STRING_UPDATEMODE_RTMEDIUM);
            cmbUpdateMode.AddItem(2, ResStrings.STRING_UPDATEMODE_RTLOW);
            cmbUpdateMode.AddItem(3, ResStrings.STRING_UPDATEMODE_TRIGGER);
            cmbUpdateMode.SelectIndexChanged += new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(cmbUpdateMode_SelectIndexChanged);
            chkResetTrigger.Checked = m_block.ResetTrigger;
            cmbUpdateMode.SelectedItem = m_block.UpdateMode;
            cmbAccess.SelectIndexChanged += new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(cmbAccess_SelectIndexChanged);
            // Access-dependent visibility is applied when the form is first shown, through
            // UIMessage_Shown.
            this.Shown += new EventHandler(UIMessage_Shown);
            // Called once by hand so the reset-trigger visibility and the update-mode lock match
            // the loaded block. The handler ignores its arguments, so null is passed.
            cmbUpdateMode_SelectIndexChanged(null, null);

		}
		#endregion

        private void cmbUpdateMode_SelectIndexChanged(object sender, EventArgs e)
        {
            // The reset checkbox appears only in trigger mode (3).
            chkResetTrigger.Visible = (int)cmbUpdateMode.SelectedItem == 3;
            // The update mode is locked while either trigger pin is connected.
            cmbUpdateMode.Enabled = !m_block.GetPin("TRX").Connected && !m_block.GetPin("TRY").Connected;
        }

        private void cmbBus_SelectIndexChanged(object sender, EventArgs e)
        {
            // When I2C (true) is selected, the protocol choice is disabled; for RS485 it is
            // enabled again.
            if ((bool)cmbBus.SelectedItem)
                cmbProtocol.Enabled = false;
            else
                cmbProtocol.Enabled = true; 
        }


        /// <summary>
        /// Reuses the access handler to set the initial layout when the form appears.
        /// </summary>
        void UIMessage_Shown(object sender, EventArgs e)
        {
            cmbAccess_SelectIndexChanged(null, null);
        }

        void cmbAccess_SelectIndexChanged(object sender, EventArgs e)
        {
            // READ hides the X side and WRITE hides the Y side; READWRITE leaves both visible.
            bool readOnly = ((Access)cmbAccess.SelectedItem == Access.READ);
            bool writeOnly = ((Access)cmbAccess.SelectedItem == Access.WRITE);
            // A structure can't be changed on a pin that is already connected, whatever the access
            // mode.
            cmbStructuresX.Enabled = !m_block.GetPin("X").Connected;
            cmbStructuresY.Enabled = !m_block.GetPin("Y").Connected;
            cmbStructuresX.Visible = !readOnly;
            cmbStructuresY.Visible = !writeOnly;
            // The destination address follows the X (write) side, and the source address, labels
            // and default checkboxes follow the Y (read) side.
            txtDestAddress.Visible = cmbStructuresX.Visible;
            txtSrcAddress.Visible = cmbStructuresY.Visible;
            lblDestAddress.Visible = cmbStructuresX.Visible;
            lblSrcAddress.Visible = cmbStructuresY.Visible;
            lblStructuresX.Visible = cmbStructuresX.Visible;
            lblStructuresY.Visible = cmbStructuresY.Visible;
            chkDefault.Visible = cmbStructuresY.Visible;
            chkDefaultFF.Visible = cmbStructuresY.Visible;
        }

         /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
		{
            if( disposing )
                if (components != null)
                    components.Dispose();
			base.Dispose( disposing );
		}

		#region Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIMessage));
            this.cmbStructuresX = new RalroVio.Controls.SelectBox();
            this.lblStructuresY = new System.Windows.Forms.Label();
            this.cmbStructuresY = new RalroVio.Controls.SelectBox();
            this.lblStructuresX = new System.Windows.Forms.Label();
            this.lblDestAddress = new System.Windows.Forms.Label();
            this.lblSrcAddress = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.txtCode = new RalroVio.Controls.ExTextBox();
            this.txtDestAddress = new RalroVio.Controls.ExTextBox();
            this.txtSrcAddress = new RalroVio.Controls.ExTextBox();
            this.cmbProtocol = new RalroVio.Controls.SelectBox();
            this.label6 = new System.Windows.Forms.Label();
            this.cmbAccess = new RalroVio.Controls.SelectBox();
            this.label7 = new System.Windows.Forms.Label();
            this.chkDefault = new RalroVio.Controls.Checker();
            this.chkDefaultFF = new RalroVio.Controls.Checker();
            this.cmbBus = new RalroVio.Controls.SelectBox();
            this.label2 = new System.Windows.Forms.Label();
            this.cmbUpdateMode = new RalroVio.Controls.SelectBox();
            this.label3 = new System.Windows.Forms.Label();
            this.chkResetTrigger = new RalroVio.Controls.Checker();
            this.panBottom.SuspendLayout();
            this.SuspendLayout();
            // 
            // txtName
            // 
            resources.ApplyResources(this.txtName, "txtName");
            this.help.SetShowHelp(this.txtName, ((bool)(resources.GetObject("txtName.ShowHelp"))));
            // 
            // txtRemark
            // 
            resources.ApplyResources(this.txtRemark, "txtRemark");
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
            // cmbStructuresX
            // 
            this.cmbStructuresX.BackBorderColor = System.Drawing.Color.Black;
            this.cmbStructuresX.BackColor = System.Drawing.SystemColors.Window;
            this.cmbStructuresX.BackEndColor = System.Drawing.Color.White;
            this.cmbStructuresX.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbStructuresX.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbStructuresX.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbStructuresX.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbStructuresX.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbStructuresX.DrawBorder = true;
            this.cmbStructuresX.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbStructuresX, "cmbStructuresX");
            this.cmbStructuresX.MaxItems = 8;
            this.cmbStructuresX.Name = "cmbStructuresX";
            this.cmbStructuresX.Radius = 0;
            this.cmbStructuresX.SelectedIndex = -1;
            this.cmbStructuresX.SelectedItem = null;
            this.help.SetShowHelp(this.cmbStructuresX, ((bool)(resources.GetObject("cmbStructuresX.ShowHelp"))));
            // 
            // lblStructuresY
            // 
            resources.ApplyResources(this.lblStructuresY, "lblStructuresY");
            this.lblStructuresY.Name = "lblStructuresY";
            this.help.SetShowHelp(this.lblStructuresY, ((bool)(resources.GetObject("lblStructuresY.ShowHelp"))));
            // 
            // cmbStructuresY
            // 
            this.cmbStructuresY.BackBorderColor = System.Drawing.Color.Black;
            this.cmbStructuresY.BackColor = System.Drawing.SystemColors.Window;
            this.cmbStructuresY.BackEndColor = System.Drawing.Color.White;
            this.cmbStructuresY.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbStructuresY.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbStructuresY.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbStructuresY.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbStructuresY.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbStructuresY.DrawBorder = true;
            this.cmbStructuresY.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbStructuresY, "cmbStructuresY");
            this.cmbStructuresY.MaxItems = 8;
            this.cmbStructuresY.Name = "cmbStructuresY";
            this.cmbStructuresY.Radius = 0;
            this.cmbStructuresY.SelectedIndex = -1;
            this.cmbStructuresY.SelectedItem = null;
            this.help.SetShowHelp(this.cmbStructuresY, ((bool)(resources.GetObject("cmbStructuresY.ShowHelp"))));
            // 
            // lblStructuresX
            // 
            resources.ApplyResources(this.lblStructuresX, "lblStructuresX");
            this.lblStructuresX.Name = "lblStructuresX";
            this.help.SetShowHelp(this.lblStructuresX, ((bool)(resources.GetObject("lblStructuresX.ShowHelp"))));
            // 
            // lblDestAddress
            // 
            resources.ApplyResources(this.lblDestAddress, "lblDestAddress");
            this.lblDestAddress.Name = "lblDestAddress";
            this.help.SetShowHelp(this.lblDestAddress, ((bool)(resources.GetObject("lblDestAddress.ShowHelp"))));
            // 
            // lblSrcAddress
            // 
            resources.ApplyResources(this.lblSrcAddress, "lblSrcAddress");
            this.lblSrcAddress.Name = "lblSrcAddress";
            this.help.SetShowHelp(this.lblSrcAddress, ((bool)(resources.GetObject("lblSrcAddress.ShowHelp"))));
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            this.help.SetShowHelp(this.label5, ((bool)(resources.GetObject("label5.ShowHelp"))));
            // 
            // txtCode
            // 
            this.txtCode.AcceptsTab = true;
            this.txtCode.BackColor = System.Drawing.SystemColors.Window;
            this.txtCode.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtCode.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtCode.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtCode, "txtCode");
            this.txtCode.Name = "txtCode";
            this.help.SetShowHelp(this.txtCode, ((bool)(resources.GetObject("txtCode.ShowHelp"))));
            this.txtCode.Value = "";
            // 
            // txtDestAddress
            // 
            this.txtDestAddress.AcceptsTab = true;
            this.txtDestAddress.BackColor = System.Drawing.SystemColors.Window;
            this.txtDestAddress.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtDestAddress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtDestAddress.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtDestAddress.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtDestAddress, "txtDestAddress");
            this.txtDestAddress.Name = "txtDestAddress";
            this.help.SetShowHelp(this.txtDestAddress, ((bool)(resources.GetObject("txtDestAddress.ShowHelp"))));
            this.txtDestAddress.Value = "";
            // 
            // txtSrcAddress
            // 
            this.txtSrcAddress.AcceptsTab = true;
            this.txtSrcAddress.BackColor = System.Drawing.SystemColors.Window;
            this.txtSrcAddress.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtSrcAddress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtSrcAddress.Filter = RalroVio.Controls.ExTextBox.Filters.None;
            this.txtSrcAddress.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtSrcAddress, "txtSrcAddress");
            this.txtSrcAddress.Name = "txtSrcAddress";
            this.help.SetShowHelp(this.txtSrcAddress, ((bool)(resources.GetObject("txtSrcAddress.ShowHelp"))));
            this.txtSrcAddress.Value = "";
            // 
            // cmbProtocol
            // 
            this.cmbProtocol.BackBorderColor = System.Drawing.Color.Black;
            this.cmbProtocol.BackColor = System.Drawing.SystemColors.Window;
            this.cmbProtocol.BackEndColor = System.Drawing.Color.White;
            this.cmbProtocol.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbProtocol.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbProtocol.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbProtocol.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbProtocol.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbProtocol.DrawBorder = true;
            this.cmbProtocol.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbProtocol, "cmbProtocol");
            this.cmbProtocol.MaxItems = 8;
            this.cmbProtocol.Name = "cmbProtocol";
            this.cmbProtocol.Radius = 0;
            this.cmbProtocol.SelectedIndex = -1;
            this.cmbProtocol.SelectedItem = null;
            this.help.SetShowHelp(this.cmbProtocol, ((bool)(resources.GetObject("cmbProtocol.ShowHelp"))));
            // 
            // label6
            // 
            resources.ApplyResources(this.label6, "label6");
            this.label6.Name = "label6";
            this.help.SetShowHelp(this.label6, ((bool)(resources.GetObject("label6.ShowHelp"))));
            // 
            // cmbAccess
            // 
            this.cmbAccess.BackBorderColor = System.Drawing.Color.Black;
            this.cmbAccess.BackColor = System.Drawing.SystemColors.Window;
            this.cmbAccess.BackEndColor = System.Drawing.Color.White;
            this.cmbAccess.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbAccess.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbAccess.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbAccess.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbAccess.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbAccess.DrawBorder = true;
            this.cmbAccess.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbAccess, "cmbAccess");
            this.cmbAccess.MaxItems = 8;
            this.cmbAccess.Name = "cmbAccess";
            this.cmbAccess.Radius = 0;
            this.cmbAccess.SelectedIndex = -1;
            this.cmbAccess.SelectedItem = null;
            this.help.SetShowHelp(this.cmbAccess, ((bool)(resources.GetObject("cmbAccess.ShowHelp"))));
            // 
            // label7
            // 
            resources.ApplyResources(this.label7, "label7");
            this.label7.Name = "label7";
            this.help.SetShowHelp(this.label7, ((bool)(resources.GetObject("label7.ShowHelp"))));
            // 
            // chkDefault
            // 
            this.chkDefault.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkDefault.Caption = "Se Errore usa default";
            this.chkDefault.Checked = false;
            this.chkDefault.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkDefault.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkDefault, "chkDefault");
            this.chkDefault.Name = "chkDefault";
            this.help.SetShowHelp(this.chkDefault, ((bool)(resources.GetObject("chkDefault.ShowHelp"))));
            this.chkDefault.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            // 
            // chkDefaultFF
            // 
            this.chkDefaultFF.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkDefaultFF.Caption = "Dati Default 0xFF";
            this.chkDefaultFF.Checked = false;
            this.chkDefaultFF.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkDefaultFF.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkDefaultFF, "chkDefaultFF");
            this.chkDefaultFF.Name = "chkDefaultFF";
            this.help.SetShowHelp(this.chkDefaultFF, ((bool)(resources.GetObject("chkDefaultFF.ShowHelp"))));
            this.chkDefaultFF.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            // 
            // cmbBus
            // 
            this.cmbBus.BackBorderColor = System.Drawing.Color.Black;
            this.cmbBus.BackColor = System.Drawing.SystemColors.Window;
            this.cmbBus.BackEndColor = System.Drawing.Color.White;
            this.cmbBus.BackStartColor = System.Drawing.Color.CornflowerBlue;
            this.cmbBus.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbBus.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.cmbBus.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.cmbBus.ButtonStartColor = System.Drawing.Color.Navy;
            this.cmbBus.DrawBorder = true;
            this.cmbBus.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.cmbBus, "cmbBus");
            this.cmbBus.MaxItems = 8;
            this.cmbBus.Name = "cmbBus";
            this.cmbBus.Radius = 0;
            this.cmbBus.SelectedIndex = -1;
            this.cmbBus.SelectedItem = null;
            this.help.SetShowHelp(this.cmbBus, ((bool)(resources.GetObject("cmbBus.ShowHelp"))));
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
            // 
            // cmbUpdateMode
            // 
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
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
            // 
            // chkResetTrigger
            // 
            this.chkResetTrigger.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkResetTrigger.Caption = "Azzera Trigger";
            this.chkResetTrigger.Checked = false;
            this.chkResetTrigger.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkResetTrigger.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkResetTrigger, "chkResetTrigger");
            this.chkResetTrigger.Name = "chkResetTrigger";
            this.help.SetShowHelp(this.chkResetTrigger, ((bool)(resources.GetObject("chkResetTrigger.ShowHelp"))));
            this.chkResetTrigger.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            // 
            // UIMessage
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.chkResetTrigger);
            this.Controls.Add(this.cmbUpdateMode);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.cmbBus);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.chkDefaultFF);
            this.Controls.Add(this.chkDefault);
            this.Controls.Add(this.cmbAccess);
            this.Controls.Add(this.label7);
            this.Controls.Add(this.cmbProtocol);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.txtSrcAddress);
            this.Controls.Add(this.txtDestAddress);
            this.Controls.Add(this.txtCode);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.lblSrcAddress);
            this.Controls.Add(this.lblDestAddress);
            this.Controls.Add(this.cmbStructuresY);
            this.Controls.Add(this.cmbStructuresX);
            this.Controls.Add(this.lblStructuresY);
            this.Controls.Add(this.lblStructuresX);
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
            this.Name = "UIMessage";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.Controls.SetChildIndex(this.panBottom, 0);
            this.Controls.SetChildIndex(this.lblStructuresX, 0);
            this.Controls.SetChildIndex(this.lblStructuresY, 0);
            this.Controls.SetChildIndex(this.cmbStructuresX, 0);
            this.Controls.SetChildIndex(this.chkShowRemark, 0);
            this.Controls.SetChildIndex(this.txtRemark, 0);
            this.Controls.SetChildIndex(this.txtName, 0);
            this.Controls.SetChildIndex(this.cmbStructuresY, 0);
            this.Controls.SetChildIndex(this.lblDestAddress, 0);
            this.Controls.SetChildIndex(this.lblSrcAddress, 0);
            this.Controls.SetChildIndex(this.label5, 0);
            this.Controls.SetChildIndex(this.txtCode, 0);
            this.Controls.SetChildIndex(this.txtDestAddress, 0);
            this.Controls.SetChildIndex(this.txtSrcAddress, 0);
            this.Controls.SetChildIndex(this.label6, 0);
            this.Controls.SetChildIndex(this.cmbProtocol, 0);
            this.Controls.SetChildIndex(this.label7, 0);
            this.Controls.SetChildIndex(this.cmbAccess, 0);
            this.Controls.SetChildIndex(this.chkDefault, 0);
            this.Controls.SetChildIndex(this.chkDefaultFF, 0);
            this.Controls.SetChildIndex(this.label2, 0);
            this.Controls.SetChildIndex(this.cmbBus, 0);
            this.Controls.SetChildIndex(this.label3, 0);
            this.Controls.SetChildIndex(this.cmbUpdateMode, 0);
            this.Controls.SetChildIndex(this.chkResetTrigger, 0);
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
		#endregion

        private void btnOK_Click(object sender, EventArgs e)
        {
            // A null item, the "no structure" entry, is stored as an empty name.
            if (cmbStructuresX.SelectedItem != null)
                m_block.GetPin("X").StructureName = ((StructType)cmbStructuresX.SelectedItem).Name;
            else
                m_block.GetPin("X").StructureName = "";

            if (cmbStructuresY.SelectedItem != null)
                m_block.GetPin("Y").StructureName = ((StructType)cmbStructuresY.SelectedItem).Name;
            else
                m_block.GetPin("Y").StructureName = "";

            // The text boxes accept only integers, and their Value is cast to int here.
            m_block.SlaveCode = (int)txtCode.Value;
            m_block.SrcAddress = (int)txtSrcAddress.Value;
            m_block.DestAddress = (int)txtDestAddress.Value;
            m_block.Protocol = (MessageBlock.Protocols)cmbProtocol.SelectedItem;
            m_block.DefaultValue = chkDefault.Checked;
            m_block.DefaultFF = chkDefaultFF.Checked;
            m_block.I2CMode = (bool)cmbBus.SelectedItem;
            m_block.ResetTrigger = chkResetTrigger.Checked;
            m_block.UpdateMode = (int)cmbUpdateMode.SelectedItem;
            // Each access mode sets both data pins' Hide flags; the three checks are exclusive.
            if ((Access)cmbAccess.SelectedItem == Access.READ)
            {
                m_block.GetPin("X").Hide = true;
                m_block.GetPin("Y").Hide = false; 
            }
            if ((Access)cmbAccess.SelectedItem == Access.WRITE)
            {
                m_block.GetPin("X").Hide = false;
                m_block.GetPin("Y").Hide = true;
            }
            if ((Access)cmbAccess.SelectedItem == Access.READWRITE)
            {
                m_block.GetPin("X").Hide = false;
                m_block.GetPin("Y").Hide = false;
            }
            // In trigger mode each trigger pin shares its data pin's visibility, so READ gives TRX
            // hidden and TRY shown. In any other mode both trigger pins are hidden.
            if (m_block.UpdateMode == 3)
            {
                m_block.GetPin("TRX").Hide = m_block.GetPin("X").Hide;
                m_block.GetPin("TRY").Hide = m_block.GetPin("Y").Hide;
            }
            else
            {
                m_block.GetPin("TRX").Hide = true;
                m_block.GetPin("TRY").Hide = true;
            }
        }

        /// <summary>
        /// Item values of cmbAccess; each maps to one combination of X/Y Hide flags in the
        /// constructor and in btnOK_Click.
        /// </summary>
        public enum Access
        {
            READ,
            WRITE,
            READWRITE
        }
    }
}
