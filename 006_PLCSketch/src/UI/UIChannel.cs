using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO.Ports;
using System.Windows.Forms;
using RalroVio.Controls;
using SelriVo.IO.Drivers;

namespace PLCSketch.UI
{
	/// <summary>
	/// Edits a historian work channel (UIHistorianProperties): its name, which must be unique among
	/// the channels and hold no spaces, and the serial port settings or the TCP address, port and
	/// client mode. The channel is written only on OK.
	/// </summary>
	public class UIChannel : Form
	{
		private ChannelConfiguration m_channel;
		private List<ChannelConfiguration> m_channels;
		private TitleBar panBottom;
		protected exButton btnOK;
		protected exButton btnCancel;
		private ExTextBox txtName;
		private ExTextBox txtPort;
		private SelectBox cmbBaudRate;
		private SelectBox cmbDataBits;
		private SelectBox cmbParity;
		private SelectBox cmbStopBits;
		private ExTextBox txtAddress;
		private ExTextBox txtTCPPort;
		private Checker chkClient;
		private int m_top = 10;

		public UIChannel(ChannelConfiguration channel, List<ChannelConfiguration> channels)
		{
			m_channel = channel;
			m_channels = channels;
			InitializeComponent();
			txtName.Text = channel.Name;
			SerialChannelConfiguration serial = channel as SerialChannelConfiguration;
			if (serial != null)
			{
				txtPort.Text = serial.PortName;
				foreach (int b in new int[] { 1200, 2400, 4800, 9600, 19200, 38400, 57600, 115200 })
					cmbBaudRate.AddItem(b, b.ToString());
				cmbBaudRate.SelectedItem = serial.BaudRate;
				cmbDataBits.AddItem(7, "7");
				cmbDataBits.AddItem(8, "8");
				cmbDataBits.SelectedItem = serial.DataBits;
				foreach (Parity p in Enum.GetValues(typeof(Parity)))
					cmbParity.AddItem(p, p.ToString());
				cmbParity.SelectedItem = serial.Parity;
				cmbStopBits.AddItem(StopBits.One, "1");
				cmbStopBits.AddItem(StopBits.Two, "2");
				cmbStopBits.SelectedItem = serial.StopBits;
			}
			TCPChannelConfiguration tcp = channel as TCPChannelConfiguration;
			if (tcp != null)
			{
				txtAddress.Text = tcp.Address;
				txtTCPPort.Text = tcp.Port.ToString();
				chkClient.Checked = tcp.Client;
			}
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			string name = txtName.Text.Trim();
			bool valid = name != "" && name.IndexOf(' ') < 0;
			foreach (ChannelConfiguration c in m_channels)
				if (c != m_channel && c.Name == name)
					valid = false;
			int port = 0;
			if (m_channel is TCPChannelConfiguration && (!int.TryParse(txtTCPPort.Text, out port) || port <= 0 || port > 65535))
				valid = false;
			if (!valid)
			{
				this.DialogResult = DialogResult.None;
				return;
			}
			m_channel.Name = name;
			SerialChannelConfiguration serial = m_channel as SerialChannelConfiguration;
			if (serial != null)
			{
				serial.PortName = txtPort.Text;
				if (cmbBaudRate.SelectedItem != null) serial.BaudRate = (int)cmbBaudRate.SelectedItem;
				if (cmbDataBits.SelectedItem != null) serial.DataBits = (int)cmbDataBits.SelectedItem;
				if (cmbParity.SelectedItem != null) serial.Parity = (Parity)cmbParity.SelectedItem;
				if (cmbStopBits.SelectedItem != null) serial.StopBits = (StopBits)cmbStopBits.SelectedItem;
			}
			TCPChannelConfiguration tcp = m_channel as TCPChannelConfiguration;
			if (tcp != null)
			{
				tcp.Address = txtAddress.Text;
				tcp.Port = port;
				tcp.Client = chkClient.Checked;
			}
			this.DialogResult = DialogResult.OK;
		}

		private T AddRow<T>(string caption, T ctl, int width) where T : Control
		{
			Label lbl = new Label();
			lbl.Text = caption;
			lbl.Location = new Point(10, m_top + 3);
			lbl.Size = new Size(110, 16);
			ctl.Location = new Point(125, m_top);
			ctl.Size = new Size(width, 20);
			this.Controls.Add(lbl);
			this.Controls.Add(ctl);
			m_top += 26;
			return ctl;
		}

		private ExTextBox NewText(ExTextBox.Filters filter)
		{
			ExTextBox txt = new ExTextBox();
			txt.Filter = filter;
			txt.BorderStyle = BorderStyle.FixedSingle;
			return txt;
		}

		private void InitializeComponent()
		{
			this.panBottom = new TitleBar();
			this.btnOK = new exButton();
			this.btnCancel = new exButton();
			this.SuspendLayout();
			this.txtName = AddRow("Nome", NewText(ExTextBox.Filters.VariableName), 160);
			if (m_channel is SerialChannelConfiguration)
			{
				this.txtPort = AddRow("Porta", NewText(ExTextBox.Filters.Any), 160);
				this.cmbBaudRate = AddRow("Baud rate", new SelectBox(), 100);
				this.cmbDataBits = AddRow("Bit di dati", new SelectBox(), 100);
				this.cmbParity = AddRow("Parita'", new SelectBox(), 100);
				this.cmbStopBits = AddRow("Bit di stop", new SelectBox(), 100);
			}
			else
			{
				this.txtAddress = AddRow("Indirizzo", NewText(ExTextBox.Filters.Any), 160);
				this.txtTCPPort = AddRow("Porta", NewText(ExTextBox.Filters.UnsignedInteger), 80);
				this.chkClient = AddRow("", new Checker(), 160);
				this.chkClient.Caption = "Client";
			}
			this.panBottom.Dock = DockStyle.Bottom;
			this.panBottom.Height = 40;
			this.panBottom.Controls.Add(this.btnOK);
			this.panBottom.Controls.Add(this.btnCancel);
			this.btnOK.Caption = "OK";
			this.btnOK.DialogResult = DialogResult.OK;
			this.btnOK.Location = new Point(130, 8);
			this.btnOK.Size = new Size(75, 24);
			this.btnOK.Click += new EventHandler(this.btnOK_Click);
			this.btnCancel.Caption = "Annulla";
			this.btnCancel.DialogResult = DialogResult.Cancel;
			this.btnCancel.Location = new Point(210, 8);
			this.btnCancel.Size = new Size(75, 24);
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new Size(295, m_top + 50);
			this.Controls.Add(this.panBottom);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Canale";
			this.ResumeLayout(false);
		}
	}
}
