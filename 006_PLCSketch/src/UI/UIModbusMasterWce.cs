/*
 * A property editor for a Modbus master block. The second constructor fills the loop-period,
 * channel, function-code and data-type boxes from the block's current settings, then wires
 * handlers that keep the controls consistent with each other. btnOK_Click, wired in
 * InitializeComponent, writes the values back to the block. The selected function code decides the
 * register field's width, whether the type is locked to BOOL, and whether write-on-change is
 * offered. The selected type decides whether the bit field shows.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using RalroVio.Controls;
using PLCSketch.Properties;
namespace PLCSketch.UI
{
	
	public class UIModbusMasterWce : UICodeBlockBase
	{
		/// <summary>
		/// The block being edited: read in the second constructor and written in btnOK_Click. The
		/// parameterless constructor leaves it unset.
		/// </summary>
		private ModbusMasterBlockWce m_block;	
        private System.Windows.Forms.Label label3;
		protected ExTextBox txtRegister;
		private SelectBox cmbFC;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label2;
		private SelectBox cmbChannel;
		protected ExTextBox txtSlaveCode;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.Label label6;
		private SelectBox cmbType;
		private System.Windows.Forms.Label label7;
		private SelectBox cmbTloop;
		private Checker chkWriteOnChange;
        private Checker chkE;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.Label lblBit;
		protected ExTextBox txtBit;
        private Checker chkUseEnableAsTrigger;
        private System.ComponentModel.IContainer components;

		/// <summary>
		/// Builds the controls only: no list is filled and m_block stays unset.
		/// </summary>
		public UIModbusMasterWce()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

        public UIModbusMasterWce(ModbusMasterBlockWce block, FBDProgram program)
			: base(block, program)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			m_block = block;

			// The labels treat the cycle as milliseconds, clamped to at least 2.
			int t1 = Math.Max((int)m_block.PLCCycle(), 2);

			// Each key is the cycle count minus one, and the label shows (key+1)*t1. With t1 = 10,
			// key 0 shows "10 ms" and key 99 shows 10*100/1000 = "1.00 s". The key itself is what
			// btnOK_Click stores in LoopCycles.
			cmbTloop.AddItem(0, string.Format("{0:##0} ms", (double)t1));						
			cmbTloop.AddItem(1, string.Format("{0:##0} ms", t1 * 2.0));
			cmbTloop.AddItem(3, string.Format("{0:##0} ms", t1 * 4.0));
			cmbTloop.AddItem(4, string.Format("{0:##0} ms", t1 * 5.0));
			cmbTloop.AddItem(9, string.Format("{0:##0} ms", t1 * 10.0));
			cmbTloop.AddItem(14, string.Format("{0:##0} ms", t1 * 15.0));
			cmbTloop.AddItem(19, string.Format("{0:##0.00} s", t1 * 20.0 / 1000.0));
			cmbTloop.AddItem(24, string.Format("{0:##0.00} s", t1 * 25.0 / 1000.0));
			cmbTloop.AddItem(29, string.Format("{0:##0.00} s", t1 * 30.0 / 1000.0));
			cmbTloop.AddItem(39, string.Format("{0:##0.00} s", t1 * 40.0 / 1000.0));
			cmbTloop.AddItem(49, string.Format("{0:##0.00} s", t1 * 50.0 / 1000.0));
			cmbTloop.AddItem(99, string.Format("{0:##0.00} s", t1 * 100.0 / 1000.0));
			cmbTloop.AddItem(199, string.Format("{0:##0.00} s", t1 * 200.0 / 1000.0));
			cmbTloop.AddItem(499, string.Format("{0:##0.00} s", t1 * 500.0 / 1000.0));
			cmbTloop.AddItem(999, string.Format("{0:##0.00} s", t1 * 1000.0 / 1000.0));
			cmbTloop.AddItem(1999, string.Format("{0:##0.00} s", t1 * 2000.0 / 1000.0));
			cmbTloop.AddItem(2999, string.Format("{0:##0.00} s", t1 * 3000.0 / 1000.0));
			cmbTloop.AddItem(4999, string.Format("{0:##0.00} s", t1 * 5000.0 / 1000.0));
			cmbTloop.AddItem(5999, string.Format("{0:##0} min", t1 * 6000.0 / 60000.0));
			cmbTloop.AddItem(11999, string.Format("{0:##0} min", t1 * 12000.0 / 60000.0));
			cmbTloop.AddItem(29999, string.Format("{0:##0} min", t1 * 30000.0 / 60000.0));

			cmbTloop.SelectedItem = (int)m_block.LoopCycles;

			cmbChannel.AddItem((byte)0, PLCSketch.Resources.ResStrings.STRING_MB_COM1);
			cmbChannel.AddItem((byte)1, PLCSketch.Resources.ResStrings.STRING_MB_COM2);

			cmbChannel.SelectedItem = m_block.Channel;

			// The keys are the Modbus function-code bytes. 0x65, 0x67 and 0x69 lie outside the
			// standard codes listed above them.
			cmbFC.AddItem((byte)0x03, PLCSketch.Resources.ResStrings.STRING_MB_READHOLDINGREGISTERS);
			cmbFC.AddItem((byte)0x04, PLCSketch.Resources.ResStrings.STRING_MB_READINPUTREGISTERS);
			cmbFC.AddItem((byte)0x05, PLCSketch.Resources.ResStrings.STRING_MB_FORCECOIL);
			cmbFC.AddItem((byte)0x06, PLCSketch.Resources.ResStrings.STRING_MB_WRITEHOLDINGREGISTER);
			cmbFC.AddItem((byte)0x10, PLCSketch.Resources.ResStrings.STRING_MB_WRITEHOLDINGREGISTERS);

			cmbFC.AddItem((byte)0x65, PLCSketch.Resources.ResStrings.STRING_MB_READMEMORY);
			cmbFC.AddItem((byte)0x67, PLCSketch.Resources.ResStrings.STRING_MB_WRITEMEMORY);
			cmbFC.AddItem((byte)0x69, PLCSketch.Resources.ResStrings.STRING_MB_SETRESETBIT);
			
			cmbType.AddItem(RalroVio.Controls.Pin.Types.BOOL, "Bool");
			cmbType.AddItem(RalroVio.Controls.Pin.Types.BYTE, "Byte");
			cmbType.AddItem(RalroVio.Controls.Pin.Types.SBYTE, "Signed Byte");
			cmbType.AddItem(RalroVio.Controls.Pin.Types.USHORT, "Unsigned Short");
			cmbType.AddItem(RalroVio.Controls.Pin.Types.SHORT, "Short");
			cmbType.AddItem(RalroVio.Controls.Pin.Types.ULONG, "Unsigned Long");
			cmbType.AddItem(RalroVio.Controls.Pin.Types.LONG, "Long");
			cmbType.AddItem(RalroVio.Controls.Pin.Types.FLOAT, "Float");
			
			// Structure keys put 0x0f in the low bits and step by 4096 in the high bits: 0x000F,
			// 0x100F, 0x200F and so on. btnOK_Click tests the 0x0f mask to recognise a structure.
			// cc keeps the pin's raw type unless a structure's name matches the pin's.
			int st = 0x00;
			int cc = (int)m_block.GetPin("X").Type;

			foreach(StructType s in App.CurrentProject.Structures)
			{
				cmbType.AddItem(st | 0x0f, s.Name);
				if(m_block.GetPin("X").Type == RalroVio.Controls.Pin.Types.STRUCT && s.Name == m_block.GetPin("X").StructureName)
					cc = st | 0x0f;
				st += 4096;
			}
			cmbType.SelectedItem = cc;

			// Three digits under a BYTE filter, so the slave code is entered as 0–255.
			txtSlaveCode.MaxLength = 3;
			txtSlaveCode.Filter = RalroVio.Controls.ExTextBox.Filters.BYTE;
			txtSlaveCode.Value = (byte)m_block.SlaveCode;

			txtBit.MaxLength = 2;
			txtBit.Filter = RalroVio.Controls.ExTextBox.Filters.USHORT;
			txtBit.Value = m_block.BitNumber;

			chkE.Checked = !m_block.GetPin("E").Hide;

			// The handler is called by hand once the stored code is selected, so the register
			// filter and type lock are set before the register value is loaded. It is attached
			// only after this, so it isn't subscribed while the initial values are assigned.
			cmbFC.SelectedItem = m_block.FC;
			cmbFC_SelectIndexChanged(null, null);

			txtRegister.Value = m_block.SlaveRegister;

			cmbFC.SelectIndexChanged += new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(cmbFC_SelectIndexChanged);

			// Runs once to set the bit field's visibility. The pin's stored type is then
			// reselected only when the function code has not locked the type to BOOL.
			cmbType_SelectIndexChanged(null, null);
			cmbType.SelectIndexChanged += new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(cmbType_SelectIndexChanged);
			if(cmbType.Enabled)
				cmbType.SelectedItem = m_block.GetPin("X").Type;

			chkWriteOnChange.Checked = m_block.WriteOnChange;
            chkUseEnableAsTrigger.Checked = m_block.UseEnableAsTrigger;
			// chkE and chkUseEnableAsTrigger share one handler, while chkWriteOnChange has its
			// own.
			chkE.PostClick += new RalroVio.Controls.Checker.PostClickDelegate(chk_PostClick);
            chkUseEnableAsTrigger.PostClick += new RalroVio.Controls.Checker.PostClickDelegate(chk_PostClick);

			chkWriteOnChange.PostClick += new RalroVio.Controls.Checker.PostClickDelegate(chk_PostClick1);

			this.Paint += new System.Windows.Forms.PaintEventHandler(this.UI_Paint);
		}

		/// <summary>
		/// Trigger-on-E is offered only while E is used, and unchecking E also clears it. Trigger
		/// and write-on-change exclude each other. Because the trigger is tested first, if both are
		/// checked write-on-change is cleared and the second test then finds it false.
		/// </summary>
		private void chk_PostClick(object sender, EventArgs e)
		{
			chkUseEnableAsTrigger.Enabled = true;
			if(!chkE.Checked)
			{
				chkUseEnableAsTrigger.Enabled = false;
				chkUseEnableAsTrigger.Checked = false;
			}
            if (chkUseEnableAsTrigger.Checked)
                chkWriteOnChange.Checked = false;
            if (chkWriteOnChange.Checked)
                chkUseEnableAsTrigger.Checked = false;
		}

        /// <summary>
        /// The mirror rule: checking write-on-change clears the trigger option.
        /// </summary>
        private void chk_PostClick1(object sender, EventArgs e)
        {
            if (chkWriteOnChange.Checked)
                chkUseEnableAsTrigger.Checked = false;
        }

		#region Component Designer generated code

        protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

	
		/// <summary>
		/// Applies the localized resources to the inherited and new controls and hooks btnOK to
		/// btnOK_Click. Each SetChildIndex(…, 0) moves a control to the front, so later calls end
		/// up on top.
		/// </summary>
		private void InitializeComponent()
		{
			ComponentResourceManager resources = new ComponentResourceManager(typeof(UIModbusMasterWce));
			this.label3 = new System.Windows.Forms.Label();
			this.txtRegister = new RalroVio.Controls.ExTextBox();
			this.cmbFC = new RalroVio.Controls.SelectBox();
			this.label4 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.cmbChannel = new RalroVio.Controls.SelectBox();
			this.txtSlaveCode = new RalroVio.Controls.ExTextBox();
			this.label5 = new System.Windows.Forms.Label();
			this.label6 = new System.Windows.Forms.Label();
			this.cmbType = new RalroVio.Controls.SelectBox();
			this.label7 = new System.Windows.Forms.Label();
			this.cmbTloop = new RalroVio.Controls.SelectBox();
			this.chkWriteOnChange = new RalroVio.Controls.Checker();
			this.chkE = new RalroVio.Controls.Checker();
			this.label8 = new System.Windows.Forms.Label();
			this.lblBit = new System.Windows.Forms.Label();
			this.txtBit = new RalroVio.Controls.ExTextBox();
            this.chkUseEnableAsTrigger = new RalroVio.Controls.Checker();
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
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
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
			// txtSlaveCode
			// 
			this.txtSlaveCode.AcceptsTab = true;
			this.txtSlaveCode.BackColor = System.Drawing.SystemColors.Window;
			this.txtSlaveCode.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtSlaveCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtSlaveCode.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtSlaveCode.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtSlaveCode, "txtSlaveCode");
			this.txtSlaveCode.Name = "txtSlaveCode";
			this.help.SetShowHelp(this.txtSlaveCode, ((bool)(resources.GetObject("txtSlaveCode.ShowHelp"))));
			this.txtSlaveCode.Value = "";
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
			// label7
			// 
			resources.ApplyResources(this.label7, "label7");
			this.label7.Name = "label7";
			this.help.SetShowHelp(this.label7, ((bool)(resources.GetObject("label7.ShowHelp"))));
			// 
			// cmbTloop
			// 
			this.cmbTloop.BackBorderColor = System.Drawing.Color.Black;
			this.cmbTloop.BackColor = System.Drawing.SystemColors.Window;
			this.cmbTloop.BackEndColor = System.Drawing.Color.White;
			this.cmbTloop.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbTloop.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbTloop.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbTloop.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbTloop.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbTloop.DrawBorder = true;
			this.cmbTloop.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbTloop, "cmbTloop");
			this.cmbTloop.MaxItems = 8;
			this.cmbTloop.Name = "cmbTloop";
			this.cmbTloop.Radius = 0;
			this.cmbTloop.SelectedIndex = -1;
			this.cmbTloop.SelectedItem = null;
			this.help.SetShowHelp(this.cmbTloop, ((bool)(resources.GetObject("cmbTloop.ShowHelp"))));
			// 
			// chkWriteOnChange
			// 
			this.chkWriteOnChange.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.chkWriteOnChange.Caption = "Scrivi solo su cambiamento o E da 0 a 1";
			this.chkWriteOnChange.Checked = false;
			this.chkWriteOnChange.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chkWriteOnChange.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chkWriteOnChange, "chkWriteOnChange");
			this.chkWriteOnChange.Name = "chkWriteOnChange";
			this.help.SetShowHelp(this.chkWriteOnChange, ((bool)(resources.GetObject("chkWriteOnChange.ShowHelp"))));
			this.chkWriteOnChange.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// chkE
			// 
			this.chkE.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.chkE.Caption = "Utilizza Abilitazione (E)";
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
            // chkUseEnableAsTrigger
            // 
            this.chkUseEnableAsTrigger.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkUseEnableAsTrigger.Caption = "Usa E come Trigger fronte salita";
            this.chkUseEnableAsTrigger.Checked = false;
            this.chkUseEnableAsTrigger.CheckerColor = System.Drawing.SystemColors.WindowText;
            this.chkUseEnableAsTrigger.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.chkUseEnableAsTrigger, "chkUseEnableAsTrigger");
            this.chkUseEnableAsTrigger.Name = "chkUseEnableAsTrigger";
            this.help.SetShowHelp(this.chkUseEnableAsTrigger, ((bool)(resources.GetObject("chkUseEnableAsTrigger.ShowHelp"))));
            this.chkUseEnableAsTrigger.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// UIModbusMasterWce
			// 
			resources.ApplyResources(this, "$this");
            this.Controls.Add(this.chkUseEnableAsTrigger);
			this.Controls.Add(this.txtBit);
			this.Controls.Add(this.lblBit);
			this.Controls.Add(this.chkWriteOnChange);
			this.Controls.Add(this.chkE);
			this.Controls.Add(this.label8);
			this.Controls.Add(this.label7);
			this.Controls.Add(this.cmbTloop);
			this.Controls.Add(this.label6);
			this.Controls.Add(this.cmbType);
			this.Controls.Add(this.txtSlaveCode);
			this.Controls.Add(this.label5);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.cmbChannel);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.cmbFC);
			this.Controls.Add(this.txtRegister);
			this.Controls.Add(this.label3);
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.help.SetHelpString(this, resources.GetString("$this.HelpString"));
			this.Name = "UIModbusMasterWce";
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Controls.SetChildIndex(this.panBottom, 0);
			this.Controls.SetChildIndex(this.chkShowRemark, 0);
			this.Controls.SetChildIndex(this.txtRemark, 0);
			this.Controls.SetChildIndex(this.txtName, 0);
			this.Controls.SetChildIndex(this.label3, 0);
			this.Controls.SetChildIndex(this.txtRegister, 0);
			this.Controls.SetChildIndex(this.cmbFC, 0);
			this.Controls.SetChildIndex(this.label4, 0);
			this.Controls.SetChildIndex(this.cmbChannel, 0);
			this.Controls.SetChildIndex(this.label2, 0);
			this.Controls.SetChildIndex(this.label5, 0);
			this.Controls.SetChildIndex(this.txtSlaveCode, 0);
			this.Controls.SetChildIndex(this.cmbType, 0);
			this.Controls.SetChildIndex(this.label6, 0);
			this.Controls.SetChildIndex(this.cmbTloop, 0);
			this.Controls.SetChildIndex(this.label7, 0);
			this.Controls.SetChildIndex(this.label8, 0);
			this.Controls.SetChildIndex(this.chkE, 0);
			this.Controls.SetChildIndex(this.chkWriteOnChange, 0);
			this.Controls.SetChildIndex(this.lblBit, 0);
			this.Controls.SetChildIndex(this.txtBit, 0);
            this.Controls.SetChildIndex(this.chkUseEnableAsTrigger, 0);
			this.panBottom.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		/// <summary>
		/// Frames the checkbox group at cmbFC's horizontal extent. The top edge is chkE.Top - 5.
		/// The height adds 9, so the bottom edge lands at chkWriteOnChange.Bottom + 4.
		/// </summary>
		private void UI_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			Rectangle rect = new Rectangle(cmbFC.Left, chkE.Top - 5, cmbFC.Width, chkWriteOnChange.Bottom - chkE.Top + 9);
			using(Pen p = new Pen(cmbFC.BorderColor))
			{
				e.Graphics.DrawRectangle(p, rect);
			}
		}
		/// <summary>
		/// Copies every control back to the block.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
            m_block.SlaveCode = Convert.ToUInt16(txtSlaveCode.Value);
            m_block.SlaveRegister = Convert.ToUInt32(txtRegister.Value);

			// X and Y always get the same type. For a structure, the type is the composite key
			// built in the constructor.
			m_block.GetPin("X").Type = (RalroVio.Controls.Pin.Types)cmbType.SelectedItem;
			m_block.GetPin("Y").Type = (RalroVio.Controls.Pin.Types)cmbType.SelectedItem;
			// A 0x0f low nibble marks a structure key. The structure is then looked up by the
			// box's displayed text.
			if(((int)(RalroVio.Controls.Pin.Types)cmbType.SelectedItem & 0x0f) == 0x0f)
			{
				StructType s = App.CurrentProject.GetStructure(cmbType.SelectedText);
				m_block.GetPin("X").StructureName = s.Name;
				m_block.GetPin("Y").StructureName = s.Name;
			}

			m_block.FC = (byte)cmbFC.SelectedItem;
			m_block.LoopCycles = ((ushort)((int)cmbTloop.SelectedItem));
			m_block.GetPin("E").Hide = !chkE.Checked;
			m_block.WriteOnChange = chkWriteOnChange.Checked;
            m_block.UseEnableAsTrigger = chkUseEnableAsTrigger.Checked;
			m_block.Channel = Convert.ToByte(cmbChannel.SelectedItem);			
			// A bit number is kept only for BOOL; any other type stores zero.
			if((RalroVio.Controls.Pin.Types)cmbType.SelectedItem == RalroVio.Controls.Pin.Types.BOOL)
				m_block.BitNumber = Convert.ToByte(txtBit.Value);
			else
				m_block.BitNumber = 0x00;

		}

		/// <summary>
		/// The bit field is shown only for BOOL. With function code 0x06 (write single register),
		/// any type other than USHORT or SHORT is forced to USHORT.
		/// </summary>
		private void cmbType_SelectIndexChanged(System.Object sender, System.EventArgs e)
		{
			if((RalroVio.Controls.Pin.Types)cmbType.SelectedItem == RalroVio.Controls.Pin.Types.BOOL)
			{
				txtBit.Visible = true;
				lblBit.Visible = true;
			}
			else
			{
				txtBit.Visible = false;
				lblBit.Visible = false;
			}
		
			if(((byte)cmbFC.SelectedItem == 0x06) && ((RalroVio.Controls.Pin.Types)cmbType.SelectedItem != RalroVio.Controls.Pin.Types.USHORT) && ((RalroVio.Controls.Pin.Types)cmbType.SelectedItem != RalroVio.Controls.Pin.Types.SHORT))
				cmbType.SelectedItem = RalroVio.Controls.Pin.Types.USHORT;
		}

		/// <summary>
		/// Puts the code's text in the window title and sets the register field from the code.
		/// Codes below 0x40 take a 5-digit USHORT register, and higher codes take a 6-digit UINT.
		/// </summary>
		private void cmbFC_SelectIndexChanged(System.Object sender, System.EventArgs e)
		{
			this.Text = cmbFC.SelectedText;
			if((byte)cmbFC.SelectedItem < 0x40)
			{
				txtRegister.MaxLength = 5;
				txtRegister.Filter = RalroVio.Controls.ExTextBox.Filters.USHORT;
			}
			else
			{
				txtRegister.MaxLength = 6;
				txtRegister.Filter = RalroVio.Controls.ExTextBox.Filters.UINT;
			}

			// Codes 0x69 and 0x05 act on a single bit, so the type is fixed to BOOL and the box is
			// disabled.
			if((byte)cmbFC.SelectedItem == 0x69)
			{
				cmbType.SelectedItem = RalroVio.Controls.Pin.Types.BOOL;
				cmbType.Enabled = false;
			}
			else 
				if((byte)cmbFC.SelectedItem == 0x05)
			{
				cmbType.SelectedItem = RalroVio.Controls.Pin.Types.BOOL;
				cmbType.Enabled = false;
			}
			else
			{
				cmbType.Enabled = true;
			}
		
			// Repeats the type handler's rule, since switching to 0x06 can leave a wider type
			// selected.
			if(((byte)cmbFC.SelectedItem == 0x06) && ((RalroVio.Controls.Pin.Types)cmbType.SelectedItem != RalroVio.Controls.Pin.Types.USHORT) && ((RalroVio.Controls.Pin.Types)cmbType.SelectedItem != RalroVio.Controls.Pin.Types.SHORT))
				cmbType.SelectedItem = RalroVio.Controls.Pin.Types.USHORT;

			// Write-on-change is offered only for the writing codes 0x05, 0x06, 0x10, 0x67 and
			// 0x69. For any other code it is cleared so the block never keeps it.
			chkWriteOnChange.Enabled = (byte)cmbFC.SelectedItem == 0x06 ||  (byte)cmbFC.SelectedItem == 0x10 || (byte)cmbFC.SelectedItem == 0x67 || (byte)cmbFC.SelectedItem == 0x69 || (byte)cmbFC.SelectedItem == 0x05;
			if(!chkWriteOnChange.Enabled)
				chkWriteOnChange.Checked = false;
		}
	
	}
}
