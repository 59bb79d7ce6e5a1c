/*
 * Edits one serial message held in a byte array supplied by the caller, and shows it as a fixed
 * dialog. The properties are views onto fixed offsets of Buffer: byte 0 Code, byte 1 FC, bytes 2–4
 * SlaveAddress, byte 5 Bytes, bytes 6–7 SrcDest, and byte 14 split into the E flag (bit 7) and
 * TOCall (bits 0–5). The constructor fills the select boxes from those bytes and from the
 * project's structures, runs both change handlers once, and then subscribes them. OK writes the
 * controls back into Buffer and restores the earlier bytes if any conversion throws. Buffer must
 * hold at least 15 bytes, since the properties index up to 14.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using RalroVio.Controls;
namespace PLCSketch
{
	public class UISPSerialMessageC : System.Windows.Forms.Form
	{
		/// <summary>
		/// The caller's own array: the constructor stores the reference, so every property setter
		/// edits the caller's data directly.
		/// </summary>
		public Byte[] Buffer;
		/// <summary>
		/// Element count for the three array types, 0 for every other type; kept in step with Bytes
		/// by the type handler and by OK.
		/// </summary>
		public Byte ArrayLen;
		protected ToolTip tlt;
		private TitleBar panBottom;
		protected exButton btnOK;
		protected exButton btnCancel;
		public HelpProvider help;
		private System.Windows.Forms.Label label4;
		private SelectBox cmbFC;
		private System.Windows.Forms.Label label6;
		private SelectBox cmbType;
		protected RalroVio.Controls.ExTextBox txtRegister;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label7;
		private SelectBox cmbTloop;
		protected RalroVio.Controls.ExTextBox txtSlaveCode;
		private System.Windows.Forms.Label label5;
		private Checker chkE;
		private System.Windows.Forms.Label label8;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;
		public RalroVio.Controls.Pin.Types DataType;
		public String StructName;
		private System.Windows.Forms.Label label1;
		protected RalroVio.Controls.ExTextBox txtLen;
		/// <summary>
		/// Passed to Pin.GetByteLen when the byte size of a non-array type is worked out.
		/// </summary>
		private Block m_block;
		public UISPSerialMessageC()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}
		public byte Code
		{
			get
			{
				return (Buffer[0]);
			}
			set
			{
				Buffer[0] = value;
			}
		}
		public byte FC
		{
			get
			{
				return (Buffer[1]);
			}
			set
			{
				Buffer[1] = value;
			}
		}
		public byte Bytes
		{
			get
			{
				return (Buffer[5]);
			}
			set
			{
				Buffer[5] = value;
			}
		}
		/// <summary>
		/// The setter keeps bits 6 and 7 and ORs the value in as given; the cmbTloop items it
		/// receives run from 0 to 63.
		/// </summary>
		public byte TOCall
		{
			get
			{
				return ((byte)(Buffer[14] & 0x3f));
			}
			set
			{
				Buffer[14] = (byte)(Buffer[14] & 0xc0);
				Buffer[14] |= value;
			}
		}
		public bool E
		{
			get
			{
				return (Buffer[14] & 0x80) != 0;
			}
			set
			{
				if (value == true)
					Buffer[14] |= 0x80;
				else
					Buffer[14] &= 0x7f;
			}
		}
		/// <summary>
		/// 24-bit little-endian value; for example 0x012345 is stored as 45 23 01. The setter
		/// writes only the three low bytes that BitConverter returns, which is the low-order part
		/// on a little-endian host.
		/// </summary>
		public int SlaveAddress
		{
			get
			{
				int x = 2;
				return Buffer[x] + (Buffer[x + 1] << 8) + (Buffer[x + 2] << 16);
			}
			set
			{
				int x = 2;
				byte[] bytes = BitConverter.GetBytes(value);
				Buffer[x] = bytes[0];
				Buffer[x + 1] = bytes[1];
				Buffer[x + 2] = bytes[2];
			}
		}
		/// <summary>
		/// 16-bit little-endian value at bytes 6–7; any higher bits of the int are dropped.
		/// </summary>
		public int SrcDest
		{
			get
			{
				int x = 6;
				return Buffer[x] + (Buffer[x + 1] << 8);
			}
			set
			{
				int x = 6;
				byte[] bytes = BitConverter.GetBytes(value);
				Buffer[x] = bytes[0];
				Buffer[x + 1] = bytes[1];
			}
		}

		public UISPSerialMessageC(Byte[] buffer, RalroVio.Controls.Pin.Types type, String structname, Byte arraylen, Block block)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			Buffer = buffer;
			DataType = type;
			StructName = structname;
			ArrayLen = arraylen;
			m_block = block;
			// Items 0–31 mean 100 ms × (n+1), so 0 is 100 ms and 31 is 3200 ms. Items 32–63 have
			// bit 5 set and mean n+1 seconds, so 33 is 2 sec.
			for (int n = 0; n < 32; n++)
				cmbTloop.AddItem(n, String.Format("{0:##0} ms", 100 * (n + 1)));
			for (int n = 0; n < 32; n++)
				cmbTloop.AddItem(32 | n, String.Format("{0:##0} sec", n + 1));
			cmbTloop.SelectedItem = (int)TOCall;

			cmbFC.AddItem((byte)3, PLCSketch.Resources.ResStrings.STRING_MB_READHOLDINGREGISTERS);
			cmbFC.AddItem((byte)4, PLCSketch.Resources.ResStrings.STRING_MB_READINPUTREGISTERS);
			cmbFC.AddItem((byte)6, PLCSketch.Resources.ResStrings.STRING_MB_WRITEHOLDINGREGISTER);
			cmbFC.AddItem((byte)16, PLCSketch.Resources.ResStrings.STRING_MB_WRITEHOLDINGREGISTERS);
			cmbFC.AddItem((byte)101, PLCSketch.Resources.ResStrings.STRING_MB_READMEMORY);
			cmbFC.AddItem((byte)103, PLCSketch.Resources.ResStrings.STRING_MB_WRITEMEMORY);
			cmbFC.SelectedItem = FC;
			chkE.Checked = E;
			cmbType.AddItem(Pin.Types.Byte, "Byte");
			cmbType.AddItem(Pin.Types.SignedByte, "Signed Byte");
			cmbType.AddItem(Pin.Types.UnsignedShort, "Unsigned Short");
			cmbType.AddItem(Pin.Types.Short, "Short");
			cmbType.AddItem(Pin.Types.UnsignedLong, "Unsigned Long");
			cmbType.AddItem(Pin.Types.Long, "Long");
			cmbType.AddItem(Pin.Types.Float, "Float");
			cmbType.AddItem(Pin.Types.ArrayByte, "Array Byte");
			cmbType.AddItem(Pin.Types.ArrayUns16, "Array Unsigned Short");
			cmbType.AddItem(Pin.Types.ArrayInt16, "Array Short");
			// Each structure gets its own item value, with low nibble 0xF and higher bits counting
			// up by 4096: 0x000F, 0x100F, 0x200F and so on.
			int n4 = 0;
			int nsel = (int)DataType;
			foreach (StructType st in App.CurrentProject.Structures)
			{
				cmbType.AddItem(n4 | 0xf, st.Name);
				// A stored Structure type selects the entry whose name matches; for any other type
				// nsel stays the plain type value.
				if (DataType == Pin.Types.Structure && st.Name == structname)
				{
					nsel = n4 | 0xf;
				}
				n4 += 4096;
			}
			cmbType.SelectedItem = (Pin.Types)nsel;

			cmbFC_SelectIndexChanged(null, null);
			txtRegister.Value = SlaveAddress;
			// The handlers are subscribed only after the first selections are made; their initial
			// effects come from the direct calls at 185 and 196.
			this.cmbFC.SelectIndexChanged += new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(this.cmbFC_SelectIndexChanged);
			this.cmbType.SelectIndexChanged += new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(this.cmbType_SelectIndexChanged);
			txtLen.MaxLength = 3;
			txtLen.Filter = RalroVio.Controls.ExTextBox.Filters.UnsignedInteger;
			txtLen.Value = Bytes;
			txtLen.ReadOnly = true;
			txtSlaveCode.MaxLength = 3;
			txtSlaveCode.Filter = RalroVio.Controls.ExTextBox.Filters.UnsignedInteger;
			txtSlaveCode.Value = Code;
			// For a non-array type this writes Buffer[5] at once, before OK or Cancel is pressed.
			cmbType_SelectIndexChanged(null, null);
		}

		/// <summary>
		/// For array types, the length box shows the element count, Bytes divided by the element
		/// size from Pin.TypeLen; with 20 bytes and a 2-byte element it shows 10.
		/// </summary>
		private void cmbType_SelectIndexChanged(object sender, EventArgs e)
		{
			if (((Pin.Types)cmbType.SelectedItem & Pin.Types.Array) == Pin.Types.Array)
			{
				txtLen.ReadOnly = false;
				txtLen.Value = Bytes / Pin.TypeLen[(int)(Pin.Types)cmbType.SelectedItem & 0x0f];
				ArrayLen = (byte)(Bytes / Pin.TypeLen[(int)(Pin.Types)cmbType.SelectedItem & 0x0f]);
			}
			else
			{
				String stname = "";
				DataType = ((Pin.Types)cmbType.SelectedItem);
				// Structure items carry extra high bits, so any value whose low nibble equals
				// Structure is turned back into plain Structure, and the name comes from the
				// displayed text.
				if (((int)DataType & 0x0f) == (int)Pin.Types.Structure)
					DataType = Pin.Types.Structure;
				if (DataType == Pin.Types.Structure)
				{
					stname = cmbType.SelectedText;
				}
				Bytes = (byte)Pin.GetByteLen(DataType, 0, m_block, stname);
				txtLen.ReadOnly = true;
				txtLen.Value = Bytes;
				ArrayLen = 0;
			}
		}

		/// <summary>
		/// Codes below 64 (3, 4, 6, 16) take a decimal register of up to 5 characters; 101 and 103
		/// take a hexadecimal address of up to 6.
		/// </summary>
		private void cmbFC_SelectIndexChanged(object sender, EventArgs e)
		{
			this.Text = cmbFC.SelectedText;
			if ((Byte)cmbFC.SelectedItem < 64)
			{
				txtRegister.MaxLength = 5;
				txtRegister.Filter = RalroVio.Controls.ExTextBox.Filters.Integer;
			}
			else
			{
				txtRegister.MaxLength = 6;
				txtRegister.Filter = RalroVio.Controls.ExTextBox.Filters.Hexadecimal;
			}

			if ((Byte)cmbFC.SelectedItem == 105)
			{
				cmbType.SelectedItem = Pin.Types.None;
				cmbType.Enabled = false;
			}
			else
			{
				cmbType.Enabled = true;
			}

			// Function 6 writes a single register, so only the 16-bit types are kept, and any
			// other type switches to Unsigned Short.
			if ((Byte)cmbFC.SelectedItem == 6 && (Pin.Types)cmbType.SelectedItem != Pin.Types.UnsignedShort && (Pin.Types)cmbType.SelectedItem != Pin.Types.Short)
			{
				cmbType.SelectedItem = Pin.Types.UnsignedShort;
			}
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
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

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
    {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PLCSketch.UISPSerialMessageC));
            this.tlt = new System.Windows.Forms.ToolTip(this.components);
            this.panBottom = new RalroVio.Controls.TitleBar();
            this.btnOK = new RalroVio.Controls.exButton();
            this.btnCancel = new RalroVio.Controls.exButton();
            this.help = new System.Windows.Forms.HelpProvider();
            this.label4 = new System.Windows.Forms.Label();
            this.cmbFC = new RalroVio.Controls.SelectBox();
            this.label6 = new System.Windows.Forms.Label();
            this.cmbType = new RalroVio.Controls.SelectBox();
            this.txtRegister = new RalroVio.Controls.ExTextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            this.cmbTloop = new RalroVio.Controls.SelectBox();
            this.txtSlaveCode = new RalroVio.Controls.ExTextBox();
            this.label5 = new System.Windows.Forms.Label();
            this.chkE = new RalroVio.Controls.Checker();
            this.label8 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.txtLen = new RalroVio.Controls.ExTextBox();
            this.panBottom.SuspendLayout();
            this.SuspendLayout();
            // 
            // panBottom
            // 
            this.panBottom.Angle = ((float)(45));
            this.panBottom.Border = true;
            this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
            this.panBottom.Controls.Add(this.btnOK);
            this.panBottom.Controls.Add(this.btnCancel);
            resources.ApplyResources(this.panBottom, "panBottom");
            this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
            this.panBottom.ForeColor = System.Drawing.Color.White;
            this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.panBottom.Name = "panBottom";
            this.help.SetShowHelp(this.panBottom, ((bool)(resources.GetObject("panBottom.ShowHelp"))));
            this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
            this.panBottom.Title = null;
            this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Center;
            // 
            // btnOK
            // 
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.BackColor = System.Drawing.SystemColors.Control;
            this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnOK.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnOK.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnOK.Caption = "Ok";
            this.btnOK.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.ForeColor = System.Drawing.Color.White;
            this.btnOK.Image = null;
            this.btnOK.Name = "btnOK";
            this.btnOK.Radius = 9;
            this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
            this.btnOK.TrasparentColor = System.Drawing.Color.Purple;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
            this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnCancel.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnCancel.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnCancel.Caption = "Annulla";
            this.btnCancel.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.ForeColor = System.Drawing.Color.White;
            this.btnCancel.Image = null;
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Radius = 8;
            this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
            this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // help
            // 
            resources.ApplyResources(this.help, "help");
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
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
            // txtRegister
            // 
            this.txtRegister.AcceptsTab = true;
            this.txtRegister.BackColor = System.Drawing.SystemColors.Window;
            this.txtRegister.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtRegister.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtRegister.Filter = RalroVio.Controls.ExTextBox.Filters.Any;
            this.txtRegister.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtRegister, "txtRegister");
            this.txtRegister.Name = "txtRegister";
            this.help.SetShowHelp(this.txtRegister, ((bool)(resources.GetObject("txtRegister.ShowHelp"))));
            this.txtRegister.Value = "";
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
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
            // txtSlaveCode
            // 
            this.txtSlaveCode.AcceptsTab = true;
            this.txtSlaveCode.BackColor = System.Drawing.SystemColors.Window;
            this.txtSlaveCode.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtSlaveCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtSlaveCode.Filter = RalroVio.Controls.ExTextBox.Filters.Any;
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
            // chkE
            // 
            this.chkE.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.chkE.Caption = "Chiamata continua con Tagg se S=1 altirmenti fronte";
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
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            this.help.SetShowHelp(this.label1, ((bool)(resources.GetObject("label1.ShowHelp"))));
            // 
            // txtLen
            // 
            this.txtLen.AcceptsTab = true;
            this.txtLen.BackColor = System.Drawing.SystemColors.Window;
            this.txtLen.BorderColor = System.Drawing.SystemColors.AppWorkspace;
            this.txtLen.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtLen.Filter = RalroVio.Controls.ExTextBox.Filters.Any;
            this.txtLen.ForeColor = System.Drawing.SystemColors.WindowText;
            resources.ApplyResources(this.txtLen, "txtLen");
            this.txtLen.Name = "txtLen";
            this.help.SetShowHelp(this.txtLen, ((bool)(resources.GetObject("txtLen.ShowHelp"))));
            this.txtLen.Value = "";
            // 
            // UISPSerialMessageC
            // 
            resources.ApplyResources(this, "$this");
            this.BackColor = System.Drawing.SystemColors.Window;
            this.Controls.Add(this.txtLen);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.chkE);
            this.Controls.Add(this.label8);
            this.Controls.Add(this.txtSlaveCode);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.label7);
            this.Controls.Add(this.cmbTloop);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.cmbType);
            this.Controls.Add(this.txtRegister);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.cmbFC);
            this.Controls.Add(this.panBottom);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UISPSerialMessageC";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
    }
		#endregion

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// A value that fails to parse or to fit is shown, the message is put back as it was
			// and the dialog stays open.
			byte[] before = (byte[])Buffer.Clone();
			// Saved together with the bytes because the try block changes DataType.
			Pin.Types type = DataType;
			try
			{
				E = chkE.Checked;
				FC = (byte)cmbFC.SelectedItem;
				TOCall = (byte)(int)cmbTloop.SelectedItem;
				// The number base follows the filter chosen by cmbFC_SelectIndexChanged; in hex
				// mode "1A2B" becomes 6699.
				if (txtRegister.Filter == ExTextBox.Filters.Hexadecimal)
				{
					SlaveAddress = Convert.ToInt32(txtRegister.Text, 16);
				}
				else
				{
					SlaveAddress = Int32.Parse(txtRegister.Text);
				}
				// Values above 255 throw here and are reported by the catch block.
				Code = Convert.ToByte(txtSlaveCode.Value);
				DataType = (Pin.Types)cmbType.SelectedItem;
				if (((int)DataType & 0x0f) == (int)Pin.Types.Structure)
					DataType = Pin.Types.Structure;
				String stname = "";
				if (DataType == Pin.Types.Structure)
				{
					stname = cmbType.SelectedText;
				}
				// Byte arrays have one byte per element, so the count and the byte size are the
				// same.
				if ((Pin.Types)cmbType.SelectedItem == Pin.Types.ArrayByte)
				{
					Bytes = Convert.ToByte(txtLen.Value);
					ArrayLen = Bytes;
				}
				else if ((Pin.Types)cmbType.SelectedItem == Pin.Types.ArrayInt16)
				{
					// Bytes is a byte, so counts above 127 overflow and throw, e.g. 130 × 2 = 260.
					// Counts above 255 throw in Byte.Parse.
					Bytes = checked((byte)(Byte.Parse(txtLen.Text) * 2));
					ArrayLen = (byte)(Bytes / 2);
				}
				else if ((Pin.Types)cmbType.SelectedItem == Pin.Types.ArrayUns16)
				{
					// Same two-byte elements and the same overflow limits as the ArrayInt16
					// branch.
					Bytes = checked((byte)(Byte.Parse(txtLen.Text) * 2));
					ArrayLen = (byte)(Bytes / 2);
				}
				else
				{
					// Scalar and structure sizes come from Pin.GetByteLen, as in the type handler.
					Bytes = (byte)Pin.GetByteLen(DataType, 0, m_block, stname);
					ArrayLen = 0;
				}
				StructName = stname;
				// Reached only when nothing above threw; setting DialogResult closes the modal
				// dialog.
				DialogResult = DialogResult.OK;
			}
			catch (Exception ex)
			{
				// Copies the saved bytes back into the same array, so the caller's reference still
				// sees the earlier message.
				before.CopyTo(Buffer, 0);
				DataType = type;
				MessageBox.Show(this, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		/// <summary>
		/// Draws a frame from 5 pixels above chkE down to 4 pixels below cmbFC, as wide as cmbFC.
		/// </summary>
		private void UI_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			Rectangle rec = new Rectangle(cmbFC.Left, chkE.Top - 5, cmbFC.Width, cmbFC.Bottom - chkE.Top + 9);
			using (Pen pen = new Pen(cmbFC.BorderColor))
			{
				e.Graphics.DrawRectangle(pen, rec);
			}
		}
		/// <summary>
		/// Buffer keeps whatever the constructor wrote into it, including Bytes set by the type
		/// handler.
		/// </summary>
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			DialogResult = DialogResult.Cancel;
		}

	}
}
