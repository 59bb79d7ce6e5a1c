/*
 * Shows a dialog that reads a block of values from a PLC and prints them as a text table. Init
 * fills the protocol and Modbus area lists, and changing the protocol resets the address input
 * rules. On Read, btnRead_Click checks the inputs, opens the shared App.Channel, sizes a buffer,
 * reads into it and hands the bytes to FillData for formatting. It then closes the channel, but
 * only if the open succeeded.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using PLCSketch.Resources;
using SelriVo.IO.Drivers.Protocols;

namespace PLCSketch.UI
{
	public class UIMonitor : System.Windows.Forms.Form
	{
		private System.ComponentModel.IContainer components;

		private Label lblProtocol;
		private RalroVio.Controls.SelectBox cmbProtocol;
		internal RalroVio.Controls.ExTextBox txtAddress;
		internal RalroVio.Controls.ExTextBox txtPLC;
		private Label lblAddress;
		private Label lblPLC;
		internal RalroVio.Controls.ExTextBox txtN;
		private Label label1;
		private TextBox txtRead;
		private RalroVio.Controls.SelectBox cmbModbusRegisters;
		protected RalroVio.Controls.exButton btnRead;
		protected RalroVio.Controls.exButton btnCancel;
		private Panel panel1;

		/// <summary>
		/// Init runs first, so the passed values replace its defaults, such as "1" for the address
		/// and PLC code. plccode is cast to byte, so values above 255 wrap around.
		/// </summary>
		public UIMonitor(Protocols protocol, string address, int plccode, int modbusbase, int ndata)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			Init();
			cmbProtocol.SelectedItem = protocol;
			cmbModbusRegisters.SelectedItem = modbusbase;
			txtAddress.Text = address;
			txtPLC.Value = (byte)plccode;
			txtN.Value = ndata;

		}

		public UIMonitor()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			Init();

		}


		private void Init()
		{
			cmbProtocol.AddItem(Protocols.MODBUS_RTU,ResStrings.STRING_PROTOCOL_MODBUSRTU);
			cmbProtocol.AddItem(Protocols.MODBUS_TCP,ResStrings.STRING_PROTOCOL_MODBUSTCP);
			cmbProtocol.AddItem(Protocols.EZ80_MODBUS_PLUS,ResStrings.STRING_PROTOCOL_EZ80PLUS);
			cmbProtocol.AddItem(Protocols.SELRIVO_OVERIP,ResStrings.SELRIVO_OVERIP);
			cmbProtocol.SelectedItem = Protocols.MODBUS_RTU;
			// The handler is attached after the default selection is set, so Init calls it
			// directly below to apply the address rules for MODBUS_RTU.
			cmbProtocol.SelectIndexChanged +=new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(cmbProtocol_SelectIndexChanged);

			// These values are offsets added to the typed address when reading. A total of 300000
			// or more is treated as 16-bit registers, and anything lower as one byte per bit
			// state.
			cmbModbusRegisters.AddItem(0,"Coils");
			cmbModbusRegisters.AddItem(100000,"Discrete Inputs");
			cmbModbusRegisters.AddItem(300000,"Input Registers");
			cmbModbusRegisters.AddItem(400000,"Holding Registers");
			cmbModbusRegisters.SelectedItem = 400000;

			txtPLC.Filter = RalroVio.Controls.ExTextBox.Filters.NumericInteger255;
			txtN.Filter = RalroVio.Controls.ExTextBox.Filters.NumericInteger10000;

			cmbProtocol_SelectIndexChanged(null,null);

			txtAddress.Text = "1";
			txtPLC.Text = "1";
			

		}

		private void cmbProtocol_SelectIndexChanged(object sender, EventArgs e)
		{
			Protocols dn = (Protocols)cmbProtocol.SelectedItem;

			// For Modbus the address field takes up to 5 digits and the area list is shown. Other
			// protocols take up to 4 digits and hide the list.
			if(dn == Protocols.MODBUS_RTU || dn == Protocols.MODBUS_TCP)
			{
				txtAddress.Filter = RalroVio.Controls.ExTextBox.Filters.NumericInteger10000;
				txtAddress.MaxLength = 5;
				cmbModbusRegisters.Visible = true;
			}
			else
			{
				txtAddress.Filter = RalroVio.Controls.ExTextBox.Filters.NumericInteger4095;
				txtAddress.MaxLength = 4;
				cmbModbusRegisters.Visible = false;
			}


		}

		private void btnRead_Click(object sender, EventArgs e)
		{
			txtRead.Text = "Reading...";
			
			// The count must be 1 to 247 and the PLC code 1 to 254, or the read stops here with an
			// error message.
			int nn = (ushort)txtN.Value;
			byte plc = (byte)txtPLC.Value;
			int address = System.Convert.ToInt32(txtAddress.Value);
			Protocols prot = (Protocols)cmbProtocol.SelectedItem;

			if(nn <=0 || nn>=248 || plc<1 || plc>254)
			{
				txtRead.Text = "Troppi dati o indirizzo errato";
				return;
			}
			// Indirizzamento Modbus non può iniziare da 0
			else if((prot == Protocols.MODBUS_RTU || prot == Protocols.MODBUS_TCP) && address < 1  )
			{
				txtRead.Text = "Troppi dati o indirizzo errato";
				return;
			}
			else if((prot != Protocols.MODBUS_RTU && prot != Protocols.MODBUS_TCP) && address < 0  )
			{
				txtRead.Text = "Troppi dati o indirizzo errato";
				return;
			}

			

			// If opening fails, the method returns before the Close call at the end.
			if(!App.Channel.Open(App.ConnectionType))
			{
				txtRead.Text = "Impossibile aprire il canale di comunicazione \r\n" + App.Channel.ChannelDescription();
				return;			
			}

			// Inidirizzamento Modbus...
			byte[] data;
			if(prot == Protocols.MODBUS_RTU || prot == Protocols.MODBUS_TCP)
			{
				// Worked example: address 10 with Holding Registers gives 400010, so the buffer is
				// nn*2 bytes. With Coils it stays 10 and the buffer is nn bytes.
				address += (int)cmbModbusRegisters.SelectedItem;
				// sono registri
				if(address >= 300000)
					data = new byte[nn*2];
				else
					data = new byte[nn];
			}
			else
			{
				data = new byte[nn];
			}

			if(!App.Channel.Read(prot,plc,address,nn,ref data))
			{
				txtRead.Text = "Errore di comunicazione";
			}
			else
			{
				// The address passed here is the typed one, without the area offset, so the table
				// uses the user's numbering.
				FillData(System.Convert.ToInt32(txtAddress.Value),data);
			}

			App.Channel.Close();
			
		}

		private void FillData(int address, byte[] data)
		{
			Protocols prot = (Protocols)cmbProtocol.SelectedItem;
			System.Text.StringBuilder s = new System.Text.StringBuilder();
			if(prot == Protocols.MODBUS_RTU || prot == Protocols.MODBUS_TCP)
			{
				if((int)cmbModbusRegisters.SelectedItem >= 300000)
				{
					s.Append("Address  UShort    Hex       Short \r\n");
					s.Append("-------------------------------------------------------------\r\n");
					uint val;
					for(int idx=0;idx < data.Length;idx+=2)
					{
						// The low byte comes first. For example, bytes 0x34 then 0x12 give 0x1234,
						// shown as 04660.
						val = (ushort)(data[idx] | data[idx+1] << 8);
						s.Append(string.Format("{0:00000}:   {1:00000}     0x{1:X4}    {2:00000} \r\n",address + (idx/2),val,(short)val));
					}
				}
				else
				{
					s.Append("Address  State\r\n");
					s.Append("-------------------------------------------------------------\r\n");
					for(int idx=0;idx < data.Length;idx++)
					{
						// Only a byte equal to 1 prints ON, and any other value prints OFF.
						s.Append(string.Format("{0:00000}:   {1}\r\n",address + idx,data[idx] == 1?"ON":"OFF"));
					}
				}

				s.Append("-------------------------------------------------------------\r\n");
				txtRead.Text = s.ToString();
				return;
			}

			// Rows for other protocols show the address in hex and each byte. They also show the
			// 16-bit value formed with the next byte, as both unsigned and signed.
			s.Append("Address  Byte   Hex       (+0  +1)\r\n");
			s.Append("-------------------------------------------------------------\r\n");
			for(int idx=0;idx < data.Length;idx++)
			{
				// The last byte has no following byte, so its 16-bit columns print 0.
				s.Append(string.Format("{0:X6}:  {1:000}    0x{1:X2}     {2:00000}  {3:00000}\r\n",address + idx,data[idx],(idx>=data.Length-1)?0:(ushort)(data[idx] |   (data[idx+1] << 8)),(idx>=data.Length-1)?0:(short)(data[idx] |   (data[idx+1] << 8))));
			}

			s.Append("-------------------------------------------------------------\r\n");
			txtRead.Text = s.ToString();
		}

		private void btnCancel_Click(object sender, EventArgs e)
		{
			// Setting DialogResult closes the modal dialog with Cancel.
			DialogResult = DialogResult.Cancel;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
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
			this.lblProtocol = new System.Windows.Forms.Label();
			this.cmbProtocol = new RalroVio.Controls.SelectBox();
			this.txtAddress = new RalroVio.Controls.ExTextBox();
			this.txtPLC = new RalroVio.Controls.ExTextBox();
			this.lblAddress = new System.Windows.Forms.Label();
			this.lblPLC = new System.Windows.Forms.Label();
			this.txtN = new RalroVio.Controls.ExTextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.txtRead = new System.Windows.Forms.TextBox();
			this.cmbModbusRegisters = new RalroVio.Controls.SelectBox();
			this.btnRead = new RalroVio.Controls.exButton();
			this.btnCancel = new RalroVio.Controls.exButton();
			this.panel1 = new System.Windows.Forms.Panel();
			this.panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// lblProtocol
			// 
			this.lblProtocol.Enabled = false;
			this.lblProtocol.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblProtocol.Location = new System.Drawing.Point(263, 7);
			this.lblProtocol.Name = "lblProtocol";
			this.lblProtocol.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.lblProtocol.Size = new System.Drawing.Size(173, 24);
			this.lblProtocol.TabIndex = 75;
			this.lblProtocol.Text = "Protocollo di comunicazione";
			this.lblProtocol.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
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
			this.cmbProtocol.Location = new System.Drawing.Point(442, 10);
			this.cmbProtocol.MaxItems = 8;
			this.cmbProtocol.Name = "cmbProtocol";
			this.cmbProtocol.Radius = 0;
			this.cmbProtocol.SelectedIndex = -1;
			this.cmbProtocol.SelectedItem = null;
			this.cmbProtocol.Size = new System.Drawing.Size(173, 24);
			this.cmbProtocol.TabIndex = 74;
			// 
			// txtAddress
			// 
			this.txtAddress.AcceptsTab = true;
			this.txtAddress.BackColor = System.Drawing.SystemColors.Window;
			this.txtAddress.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtAddress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtAddress.Filter = RalroVio.Controls.ExTextBox.Filters.NoFilter;
			this.txtAddress.ForeColor = System.Drawing.SystemColors.WindowText;
			this.txtAddress.Location = new System.Drawing.Point(144, 49);
			this.txtAddress.MaxLength = 2;
			this.txtAddress.Name = "txtAddress";
			this.txtAddress.Size = new System.Drawing.Size(76, 20);
			this.txtAddress.TabIndex = 76;
			this.txtAddress.TabStop = false;
			this.txtAddress.Text = "1";
			this.txtAddress.Value = "1";
			this.txtAddress.WordWrap = false;
			// 
			// txtPLC
			// 
			this.txtPLC.AcceptsTab = true;
			this.txtPLC.BackColor = System.Drawing.SystemColors.Window;
			this.txtPLC.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtPLC.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtPLC.Filter = RalroVio.Controls.ExTextBox.Filters.NoFilter;
			this.txtPLC.ForeColor = System.Drawing.SystemColors.WindowText;
			this.txtPLC.Location = new System.Drawing.Point(144, 10);
			this.txtPLC.MaxLength = 2;
			this.txtPLC.Name = "txtPLC";
			this.txtPLC.Size = new System.Drawing.Size(76, 20);
			this.txtPLC.TabIndex = 80;
			this.txtPLC.TabStop = false;
			this.txtPLC.Text = "1";
			this.txtPLC.Value = "1";
			this.txtPLC.WordWrap = false;
			// 
			// lblAddress
			// 
			this.lblAddress.Enabled = false;
			this.lblAddress.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblAddress.Location = new System.Drawing.Point(14, 50);
			this.lblAddress.Name = "lblAddress";
			this.lblAddress.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.lblAddress.Size = new System.Drawing.Size(117, 18);
			this.lblAddress.TabIndex = 77;
			this.lblAddress.Text = "Indirizzo Sorgente";
			this.lblAddress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblPLC
			// 
			this.lblPLC.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblPLC.Location = new System.Drawing.Point(13, 14);
			this.lblPLC.Name = "lblPLC";
			this.lblPLC.Size = new System.Drawing.Size(95, 16);
			this.lblPLC.TabIndex = 79;
			this.lblPLC.Text = "Codice del DDC";
			// 
			// txtN
			// 
			this.txtN.AcceptsTab = true;
			this.txtN.BackColor = System.Drawing.SystemColors.Window;
			this.txtN.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtN.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtN.Filter = RalroVio.Controls.ExTextBox.Filters.NoFilter;
			this.txtN.ForeColor = System.Drawing.SystemColors.WindowText;
			this.txtN.Location = new System.Drawing.Point(539, 47);
			this.txtN.MaxLength = 2;
			this.txtN.Name = "txtN";
			this.txtN.Size = new System.Drawing.Size(76, 20);
			this.txtN.TabIndex = 81;
			this.txtN.TabStop = false;
			this.txtN.Text = "1";
			this.txtN.Value = "1";
			this.txtN.WordWrap = false;
			// 
			// label1
			// 
			this.label1.Enabled = false;
			this.label1.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.label1.Location = new System.Drawing.Point(438, 49);
			this.label1.Name = "label1";
			this.label1.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.label1.Size = new System.Drawing.Size(117, 18);
			this.label1.TabIndex = 82;
			this.label1.Text = "Quantità di dati";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtRead
			// 
			this.txtRead.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.txtRead.Font = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.txtRead.Location = new System.Drawing.Point(16, 109);
			this.txtRead.Multiline = true;
			this.txtRead.Name = "txtRead";
			this.txtRead.ReadOnly = true;
			this.txtRead.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.txtRead.Size = new System.Drawing.Size(754, 293);
			this.txtRead.TabIndex = 83;
			// 
			// cmbModbusRegisters
			// 
			this.cmbModbusRegisters.BackBorderColor = System.Drawing.Color.Black;
			this.cmbModbusRegisters.BackColor = System.Drawing.SystemColors.Window;
			this.cmbModbusRegisters.BackEndColor = System.Drawing.Color.White;
			this.cmbModbusRegisters.BackStartColor = System.Drawing.Color.CornflowerBlue;
			this.cmbModbusRegisters.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbModbusRegisters.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbModbusRegisters.ButtonEndColor = System.Drawing.Color.LightBlue;
			this.cmbModbusRegisters.ButtonStartColor = System.Drawing.Color.Navy;
			this.cmbModbusRegisters.DrawBorder = true;
			this.cmbModbusRegisters.ForeColor = System.Drawing.SystemColors.WindowText;
			this.cmbModbusRegisters.Location = new System.Drawing.Point(240, 49);
			this.cmbModbusRegisters.MaxItems = 8;
			this.cmbModbusRegisters.Name = "cmbModbusRegisters";
			this.cmbModbusRegisters.Radius = 0;
			this.cmbModbusRegisters.SelectedIndex = -1;
			this.cmbModbusRegisters.SelectedItem = null;
			this.cmbModbusRegisters.Size = new System.Drawing.Size(163, 24);
			this.cmbModbusRegisters.TabIndex = 84;
			// 
			// btnRead
			// 
			this.btnRead.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.btnRead.BackColor = System.Drawing.SystemColors.Control;
			this.btnRead.ButtonBorderColor = System.Drawing.Color.FromArgb(112, 112, 112);
			this.btnRead.ButtonEndColor = System.Drawing.Color.FromArgb(192, 192, 255);
			this.btnRead.ButtonStartColor = System.Drawing.Color.FromArgb(0, 0, 192);
			this.btnRead.Caption = "Leggi";
			this.btnRead.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnRead.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnRead.ForeColor = System.Drawing.Color.White;
			this.btnRead.Image = global::PLCSketch.Properties.Resources.check;
			this.btnRead.Location = new System.Drawing.Point(598, 428);
			this.btnRead.Name = "btnRead";
			this.btnRead.Radius = 9;
			this.btnRead.Size = new System.Drawing.Size(76, 30);
			this.btnRead.TabIndex = 85;
			this.btnRead.TrasparentColor = System.Drawing.Color.Purple;
			this.btnRead.Click += new System.EventHandler(this.btnRead_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
			this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(112, 112, 112);
			this.btnCancel.ButtonEndColor = System.Drawing.Color.FromArgb(192, 192, 255);
			this.btnCancel.ButtonStartColor = System.Drawing.Color.FromArgb(0, 0, 192);
			this.btnCancel.Caption = "Esci";
			this.btnCancel.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.ForeColor = System.Drawing.Color.White;
			this.btnCancel.Image = global::PLCSketch.Properties.Resources.croce2;
			this.btnCancel.Location = new System.Drawing.Point(694, 428);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Radius = 8;
			this.btnCancel.Size = new System.Drawing.Size(76, 30);
			this.btnCancel.TabIndex = 86;
			this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// panel1
			// 
			this.panel1.BackColor = System.Drawing.Color.White;
			this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.panel1.Controls.Add(this.lblPLC);
			this.panel1.Controls.Add(this.cmbProtocol);
			this.panel1.Controls.Add(this.lblProtocol);
			this.panel1.Controls.Add(this.cmbModbusRegisters);
			this.panel1.Controls.Add(this.lblAddress);
			this.panel1.Controls.Add(this.txtN);
			this.panel1.Controls.Add(this.txtPLC);
			this.panel1.Controls.Add(this.label1);
			this.panel1.Controls.Add(this.txtAddress);
			this.panel1.Location = new System.Drawing.Point(16, 16);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(754, 87);
			this.panel1.TabIndex = 87;
			// 
			// UIMonitor
			// 
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
			this.BackColor = System.Drawing.Color.White;
			this.ClientSize = new System.Drawing.Size(788, 470);
			this.ControlBox = false;
			this.Controls.Add(this.panel1);
			this.Controls.Add(this.btnRead);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.txtRead);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "UIMonitor";
			this.ShowIcon = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Monitor Protocollo";
			this.TransparencyKey = System.Drawing.Color.Purple;
			this.panel1.ResumeLayout(false);
			this.panel1.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion
	}
}
