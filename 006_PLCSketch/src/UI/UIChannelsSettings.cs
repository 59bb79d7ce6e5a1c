/*
 * A modal dialog that edits the communication channel settings held on App: serial, UDP, TCP/IP
 * and TCP/IP called from the plant, plus shared protocol parameters and the global
 * Channel.ChannelSpeed. The constructor builds the controls and fills each combo box from fixed
 * lists or dictionaries. It then selects the values currently stored in App, so the form opens
 * showing the live configuration. Nothing is written back until OK: btnOK_Click copies every
 * control into the App settings objects, sets the enabled channel from the radio buttons, and then
 * calls App.CheckConnectionType. Cancel closes the dialog through its DialogResult without
 * touching App.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.IO.Ports;
using SelriVo.IO.Drivers;

namespace PLCSketch.UI
{
	/// <summary>
	/// All logic lives in the constructor, which loads values, and in btnOK_Click, which saves
	/// them; the fields are the controls built by InitializeComponent.
	/// </summary>
	public class UIChannelsSettings : System.Windows.Forms.Form
	{ 
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.TabControl tabs;
		private System.Windows.Forms.TabPage tabGeneral;
		private System.Windows.Forms.TabPage tabSerial;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.ComboBox cmbBaudRate;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.ComboBox cmbSerialTimeout;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.ComboBox cmbCom;
		private System.Windows.Forms.ComboBox cmbStopBits;
		private System.Windows.Forms.ComboBox cmbDataBits;
		private System.Windows.Forms.ComboBox cmbParity;
		private System.Windows.Forms.TabPage tabUDP;
		private System.Windows.Forms.TabPage tabTCPIP;
		private System.Windows.Forms.TabPage tabTCPIPReverse;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.GroupBox groupBox1;
		/// <summary>
		/// The four channel radio buttons share groupBox1, so checking one unchecks the others and
		/// at most one channel shows as enabled.
		/// </summary>
		private System.Windows.Forms.RadioButton optTCPIPReverse;
		private System.Windows.Forms.RadioButton optTCPIP;
		private System.Windows.Forms.RadioButton optUDP;
		private System.Windows.Forms.RadioButton optSerial;
		private System.Windows.Forms.Label label13;
		private System.Windows.Forms.TextBox txtPort;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.TextBox txtIP;
		private System.Windows.Forms.Label label14;
		private System.Windows.Forms.TextBox txtReversePort;
		private System.Windows.Forms.Label label8;
		private System.Windows.Forms.TextBox txtReverseIP;
		private System.Windows.Forms.Label label9;
		private System.Windows.Forms.TabPage tabPage1;
		private System.Windows.Forms.TextBox txtProtocolParameters;
		private System.Windows.Forms.Label label21;
		private System.Windows.Forms.CheckBox chkAnyPlant;
		private System.Windows.Forms.ComboBox cmbUDPTimeout;
		private System.Windows.Forms.Label label10;
		private System.Windows.Forms.ComboBox cmbTCPTimeout;
		private System.Windows.Forms.Label label11;
		private System.Windows.Forms.ComboBox cmbTCPReverseTimeout;
		private System.Windows.Forms.Label label12;
		private System.Windows.Forms.ComboBox cmbTCPReverseReTry;
		private System.Windows.Forms.Label label15;
		private System.Windows.Forms.ComboBox cmbSerialReTry;
		private System.Windows.Forms.Label label18;
		private System.Windows.Forms.ComboBox cmbUDPReTry;
		private System.Windows.Forms.Label label17;
		private System.Windows.Forms.ComboBox cmbTCPReTry;
		private System.Windows.Forms.Label label16;
		/// <summary>
		/// Bound to Channel.ChannelSpeeds keys; its SelectedValue is written straight to the static
		/// Channel.ChannelSpeed on OK.
		/// </summary>
		private System.Windows.Forms.ComboBox cmbPerformance;
		private System.Windows.Forms.GroupBox groupBox2;

		/// <summary>
		/// InitializeComponent must run first, because every following line uses controls it
		/// creates. Each combo gets its list before its selection is set, since a SelectedItem or
		/// SelectedValue can only match an item that is already bound.
		/// </summary>
		public UIChannelsSettings()
		{ 
			InitializeComponent();
			// The serial ports this machine has.
			List<string> LstCOM = new List<string>(SerialPort.GetPortNames());
			// With no serial ports the list is empty and nothing is selected, so OK stores a null
			// PortName.
			cmbCom.DataSource = new BindingSource(LstCOM,null);
			List<Int32> LstBaudRate = new List<int>() { 300, 600, 1200, 2400, 4800, 9600, 19200, 38400, 57600, 115200 };
			cmbBaudRate.DataSource = new BindingSource(LstBaudRate,null);
			List<Int32> LstDataBits = new List<int>() {8};
			cmbDataBits.DataSource = new BindingSource(LstDataBits,null);
			// For dictionary-bound combos, DisplayMember "Value" shows the text, while ValueMember
			// "Key" makes SelectedValue return the enum or integer key.
			Dictionary<StopBits,string> DicStopBits = new Dictionary<StopBits, string>();
			DicStopBits.Add(StopBits.One,"1");
			DicStopBits.Add(StopBits.OnePointFive,"1.5");
			DicStopBits.Add(StopBits.Two,"2");
			cmbStopBits.DisplayMember="Value";
			cmbStopBits.ValueMember="Key";
			cmbStopBits.DataSource = new BindingSource(DicStopBits,null);
			// Parity items are boxed enum values, so SelectedItem casts straight back to Parity in
			// btnOK_Click.
			cmbParity.DataSource = Enum.GetValues(typeof(Parity));
			// Timeout keys are milliseconds; for example, key 1000 is shown as "1 sec". Each combo
			// gets its own new dictionary and BindingSource, because binding two combos to the
			// same source object would make them share one selection.
			Dictionary<int,string> DicTimeout = new Dictionary<int, string>();
			DicTimeout.Add(100,"100 ms");
			DicTimeout.Add(250,"250 ms");
			DicTimeout.Add(300,"300 ms");
			DicTimeout.Add(500,"500 ms");
			DicTimeout.Add(1000,"1 sec");
			DicTimeout.Add(2000,"2 sec");
			DicTimeout.Add(3000,"3 sec");
			DicTimeout.Add(4000,"4 sec");
			DicTimeout.Add(5000,"5 sec");
			DicTimeout.Add(10000,"10 sec");
			cmbSerialTimeout.DisplayMember="Value";
			cmbSerialTimeout.ValueMember="Key";
			cmbSerialTimeout.DataSource = new BindingSource(DicTimeout,null);
			// Retry keys are counts from 0 to 4, and key 0 is the no-retry entry; the chosen key
			// is stored in TimeoutResponses.
			Dictionary<int,string> DicReTry = new Dictionary<int, string>();
			DicReTry.Add(0,"Mai");
			DicReTry.Add(1,"1 Volta");
			DicReTry.Add(2,"2 Volte");
			DicReTry.Add(3,"3 Volte");
			DicReTry.Add(4,"4 Volte");
			cmbSerialReTry.DisplayMember="Value";
			cmbSerialReTry.ValueMember="Key";
			cmbSerialReTry.DataSource = new BindingSource(DicReTry,null);
			cmbSerialReTry.SelectedValue = App.SerialChannelSettings.TimeoutResponses;
			// Enabled flags are applied in the order serial, UDP, TCP/IP, reverse. If several are
			// true, each later Checked=true unchecks the earlier button, so the last enabled
			// channel is the one shown.
			if (App.SerialChannelSettings.Enabled)
			{
				optSerial.Checked=true;
			}
			cmbCom.SelectedItem = App.SerialChannelSettings.PortName;
			cmbBaudRate.SelectedItem = App.SerialChannelSettings.BaudRate;
			cmbDataBits.SelectedItem = App.SerialChannelSettings.DataBits;
			cmbStopBits.SelectedValue = App.SerialChannelSettings.StopBits;
			cmbParity.SelectedItem = App.SerialChannelSettings.Parity;
			cmbSerialTimeout.SelectedValue=App.SerialChannelSettings.ReadTimeout;
			// If the stored ReadTimeout left no selection, 500 ms is selected instead; that choice
			// reaches App only if OK is pressed.
			if (cmbSerialTimeout.SelectedValue==null)
			{
				cmbSerialTimeout.SelectedValue=500;
			};
			DicTimeout = new Dictionary<int, string>();
			DicTimeout.Add(100,"100 ms");
			DicTimeout.Add(250,"250 ms");
			DicTimeout.Add(300,"300 ms");
			DicTimeout.Add(500,"500 ms");
			DicTimeout.Add(1000,"1 sec");
			DicTimeout.Add(2000,"2 sec");
			DicTimeout.Add(3000,"3 sec");
			DicTimeout.Add(4000,"4 sec");
			DicTimeout.Add(5000,"5 sec");
			DicTimeout.Add(10000,"10 sec");
			cmbUDPTimeout.DisplayMember="Value";
			cmbUDPTimeout.ValueMember="Key";
			cmbUDPTimeout.DataSource = new BindingSource(DicTimeout,null);
			// Unlike the serial default, a zero UDP timeout is replaced with 4000 in App itself
			// before display, so it persists even if the dialog is cancelled.
			if (App.UDPChannelSettings.ReceiveTimeout==0)
			{
				App.UDPChannelSettings.ReceiveTimeout = 4000;
			}
			cmbUDPTimeout.SelectedValue = App.UDPChannelSettings.ReceiveTimeout;
			DicReTry = new Dictionary<int, string>();
			DicReTry.Add(0,"Mai");
			DicReTry.Add(1,"1 Volta");
			DicReTry.Add(2,"2 Volte");
			DicReTry.Add(3,"3 Volte");
			DicReTry.Add(4,"4 Volte");
			cmbUDPReTry.DisplayMember="Value";
			cmbUDPReTry.ValueMember="Key";
			cmbUDPReTry.DataSource = new BindingSource(DicReTry,null);
			cmbUDPReTry.SelectedValue = App.UDPChannelSettings.TimeoutResponses;
			if (App.UDPChannelSettings.Enabled)
			{
				optUDP.Checked=true;
			}
			DicTimeout = new Dictionary<int, string>();
			DicTimeout.Add(100,"100 ms");
			DicTimeout.Add(250,"250 ms");
			DicTimeout.Add(300,"300 ms");
			DicTimeout.Add(500,"500 ms");
			DicTimeout.Add(1000,"1 sec");
			DicTimeout.Add(2000,"2 sec");
			DicTimeout.Add(3000,"3 sec");
			DicTimeout.Add(4000,"4 sec");
			DicTimeout.Add(5000,"5 sec");
			DicTimeout.Add(10000,"10 sec");
			cmbTCPTimeout.DisplayMember="Value";
			cmbTCPTimeout.ValueMember="Key";
			cmbTCPTimeout.DataSource = new BindingSource(DicTimeout,null);
			// The TCP/IP tab and the reverse tab below both load their timeout and retry from
			// TcpIpChannelSettings, so both tabs open with the same values.
			cmbTCPTimeout.SelectedValue = App.TcpIpChannelSettings.ReceiveTimeout;
			Dictionary<Channel.ChannelSpeeds,string> ChannelSpeedsText = new Dictionary<Channel.ChannelSpeeds, string>();
			ChannelSpeedsText.Add(Channel.ChannelSpeeds.None,"Massima Performance");
			ChannelSpeedsText.Add(Channel.ChannelSpeeds.Fast,"Veloce");
			ChannelSpeedsText.Add(Channel.ChannelSpeeds.Normal,"Normale");
			ChannelSpeedsText.Add(Channel.ChannelSpeeds.Slow,"Lenta");
			cmbPerformance.DisplayMember="Value";
			cmbPerformance.ValueMember="Key";
			cmbPerformance.DataSource = new BindingSource(ChannelSpeedsText,null);
			cmbPerformance.SelectedValue=Channel.ChannelSpeed;
			DicReTry = new Dictionary<int, string>();
			DicReTry.Add(0,"Mai");
			DicReTry.Add(1,"1 Volta");
			DicReTry.Add(2,"2 Volte");
			DicReTry.Add(3,"3 Volte");
			DicReTry.Add(4,"4 Volte");
			cmbTCPReTry.DisplayMember="Value";
			cmbTCPReTry.ValueMember="Key";
			cmbTCPReTry.DataSource = new BindingSource(DicReTry,null);
			cmbTCPReTry.SelectedValue = App.TcpIpChannelSettings.TimeoutResponses;
			if (App.TcpIpChannelSettings.Enabled)
			{
				optTCPIP.Checked=true;
			}
			txtIP.Text = App.TcpIpChannelSettings.Address;
			txtPort.Text = App.TcpIpChannelSettings.Port.ToString();
			DicTimeout = new Dictionary<int, string>();
			DicTimeout.Add(100,"100 ms");
			DicTimeout.Add(250,"250 ms");
			DicTimeout.Add(300,"300 ms");
			DicTimeout.Add(500,"500 ms");
			DicTimeout.Add(1000,"1 sec");
			DicTimeout.Add(2000,"2 sec");
			DicTimeout.Add(3000,"3 sec");
			DicTimeout.Add(4000,"4 sec");
			DicTimeout.Add(5000,"5 sec");
			DicTimeout.Add(10000,"10 sec");
			cmbTCPReverseTimeout.DisplayMember="Value";
			cmbTCPReverseTimeout.ValueMember="Key";
			cmbTCPReverseTimeout.DataSource = new BindingSource(DicTimeout,null);
			cmbTCPReverseTimeout.SelectedValue = App.TcpIpChannelSettings.ReceiveTimeout;
			DicReTry = new Dictionary<int, string>();
			DicReTry.Add(0,"Mai");
			DicReTry.Add(1,"1 Volta");
			DicReTry.Add(2,"2 Volte");
			DicReTry.Add(3,"3 Volte");
			DicReTry.Add(4,"4 Volte");
			cmbTCPReverseReTry.DisplayMember="Value";
			cmbTCPReverseReTry.ValueMember="Key";
			cmbTCPReverseReTry.DataSource = new BindingSource(DicReTry,null);
			cmbTCPReverseReTry.SelectedValue = App.TcpIpChannelSettings.TimeoutResponses;
			if (App.TcpIpReverseChannelSettings.Enabled)
			{
				optTCPIPReverse.Checked=true;
			}
			txtReverseIP.Text = App.TcpIpReverseChannelSettings.Address;
			// The reverse tab edits its own Address, ListenPort and RecognizeAnyPlant, unlike its
			// timeout and retry.
			txtReversePort.Text = App.TcpIpReverseChannelSettings.ListenPort.ToString();
			chkAnyPlant.Checked = App.TcpIpReverseChannelSettings.RecognizeAnyPlant;
			txtProtocolParameters.Text = App.ProtocolParameters;
		}

		/// <summary>
		/// Copies the controls into App in a fixed order: protocol parameters, then each channel
		/// block behind its null check, then the Enabled flags and speed. CheckConnectionType runs
		/// last, so it sees the finished configuration. Setting DialogResult on a form shown with
		/// ShowDialog closes it after the handler returns.
		/// </summary>
		void btnOK_Click(object sender, EventArgs e)
		{
			DialogResult = System.Windows.Forms.DialogResult.OK;
			App.ProtocolParameters = txtProtocolParameters.Text;
			if (App.SerialChannelSettings!=null)
			{
				App.SerialChannelSettings.PortName = (String)cmbCom.SelectedItem;
				App.SerialChannelSettings.BaudRate = (Int32)cmbBaudRate.SelectedItem;
				App.SerialChannelSettings.DataBits = (Int32)cmbDataBits.SelectedItem;
				App.SerialChannelSettings.StopBits = (StopBits)cmbStopBits.SelectedValue;
				App.SerialChannelSettings.Parity = (Parity)cmbParity.SelectedItem;
				App.SerialChannelSettings.ReadTimeout = (Int32)cmbSerialTimeout.SelectedValue;
				// The same protocol parameters text goes to App and to every channel's
				// ProtocolsParameters.
				App.SerialChannelSettings.ProtocolsParameters=txtProtocolParameters.Text;
				// One serial timeout combo drives the read, receive and write timeouts alike.
				App.SerialChannelSettings.ReceiveTimeout=(Int32)cmbSerialTimeout.SelectedValue;
				App.SerialChannelSettings.WriteTimeout=(Int32)cmbSerialTimeout.SelectedValue;
				// SpeedRatio and BlackListMode are reset to 1.0 and false on every channel at each
				// OK, whatever they held before.
				App.SerialChannelSettings.SpeedRatio = 1.0;
				App.SerialChannelSettings.BlackListMode = false;
				App.SerialChannelSettings.TimeoutResponses = (Int32)cmbSerialReTry.SelectedValue;
			}
			if (App.UDPChannelSettings!=null)
			{
				App.UDPChannelSettings.ProtocolsParameters=txtProtocolParameters.Text;
				App.UDPChannelSettings.SpeedRatio = 1.0;
				App.UDPChannelSettings.BlackListMode = false;
				App.UDPChannelSettings.ReceiveTimeout = (Int32)cmbUDPTimeout.SelectedValue;
				App.UDPChannelSettings.TimeoutResponses = (Int32)cmbUDPReTry.SelectedValue;
			}
			if (App.TcpIpChannelSettings!=null)
			{
				App.TcpIpChannelSettings.Address = txtIP.Text;
				// TryParse sets IPPort to 0 when the text is not a valid integer, so the 503 start
				// value does not survive. For example, "abc" or an empty box stores port 0, while
				// "502" stores 502.
				Int32 IPPort = 503;
				Int32.TryParse(txtPort.Text,out IPPort);
				App.TcpIpChannelSettings.Port = IPPort;
				App.TcpIpChannelSettings.ProtocolsParameters=txtProtocolParameters.Text;
				App.TcpIpChannelSettings.SpeedRatio = 1.0;
				App.TcpIpChannelSettings.BlackListMode = false;
				// The null check skips the timeout write when nothing is selected, which keeps the
				// previous value.
				if (cmbTCPTimeout.SelectedValue!=null)
				{
					App.TcpIpChannelSettings.ReceiveTimeout = (Int32)cmbTCPTimeout.SelectedValue;
				}
				App.TcpIpChannelSettings.TimeoutResponses = (Int32)cmbTCPReTry.SelectedValue;
			}
			if (App.TcpIpReverseChannelSettings!=null)
			{
				App.TcpIpReverseChannelSettings.Address = txtReverseIP.Text;
				Int32 IPPort = 503;
				Int32.TryParse(txtReversePort.Text,out IPPort);
				App.TcpIpReverseChannelSettings.ListenPort = IPPort;
				App.TcpIpReverseChannelSettings.RecognizeAnyPlant = chkAnyPlant.Checked;
				// Only when the reverse channel is selected do its tab's timeout and retry
				// overwrite TcpIpChannelSettings. Because this runs after the TCP/IP block, these
				// values replace the ones taken from that tab.
				if (optTCPIPReverse.Checked)
				{
					if (cmbTCPReverseTimeout.SelectedValue!=null)
					{
						App.TcpIpChannelSettings.ReceiveTimeout = (Int32)cmbTCPReverseTimeout.SelectedValue;
					}
					App.TcpIpChannelSettings.TimeoutResponses = (Int32)cmbTCPReverseReTry.SelectedValue;
				}
			}
			// Exactly one flag is true when a radio button is checked. If none was checked at load
			// and the user picked none, all four become false.
			App.SerialChannelSettings.Enabled = optSerial.Checked;
			App.UDPChannelSettings.Enabled = optUDP.Checked;
			App.TcpIpChannelSettings.Enabled = optTCPIP.Checked;
			App.TcpIpReverseChannelSettings.Enabled = optTCPIPReverse.Checked;
			// Unboxes the Channel.ChannelSpeeds key of the chosen performance entry.
			Channel.ChannelSpeed = (Channel.ChannelSpeeds)cmbPerformance.SelectedValue;
			App.CheckConnectionType();
			DialogResult = System.Windows.Forms.DialogResult.OK;
		}
		/// <summary>
		/// Releases the components container only on explicit disposal, then lets the base Form
		/// dispose its child controls.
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
		
		/// <summary>
		/// Layout is suspended while the tabs and controls are created, positioned and parented,
		/// then resumed once at the end. btnOK's Click is wired to btnOK_Click here. btnCancel's
		/// DialogResult of Cancel closes the dialog without any handler, so App is left unchanged.
		/// </summary>
		void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIChannelsSettings));
			this.tabs = new System.Windows.Forms.TabControl();
			this.tabGeneral = new System.Windows.Forms.TabPage();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.optTCPIPReverse = new System.Windows.Forms.RadioButton();
			this.optTCPIP = new System.Windows.Forms.RadioButton();
			this.optUDP = new System.Windows.Forms.RadioButton();
			this.optSerial = new System.Windows.Forms.RadioButton();
			this.tabSerial = new System.Windows.Forms.TabPage();
			this.cmbSerialReTry = new System.Windows.Forms.ComboBox();
			this.label18 = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.cmbBaudRate = new System.Windows.Forms.ComboBox();
			this.label2 = new System.Windows.Forms.Label();
			this.label6 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.cmbSerialTimeout = new System.Windows.Forms.ComboBox();
			this.label4 = new System.Windows.Forms.Label();
			this.label5 = new System.Windows.Forms.Label();
			this.cmbCom = new System.Windows.Forms.ComboBox();
			this.cmbStopBits = new System.Windows.Forms.ComboBox();
			this.cmbDataBits = new System.Windows.Forms.ComboBox();
			this.cmbParity = new System.Windows.Forms.ComboBox();
			this.tabUDP = new System.Windows.Forms.TabPage();
			this.cmbUDPReTry = new System.Windows.Forms.ComboBox();
			this.label17 = new System.Windows.Forms.Label();
			this.cmbUDPTimeout = new System.Windows.Forms.ComboBox();
			this.label10 = new System.Windows.Forms.Label();
			this.label13 = new System.Windows.Forms.Label();
			this.tabTCPIP = new System.Windows.Forms.TabPage();
			this.cmbTCPReTry = new System.Windows.Forms.ComboBox();
			this.label16 = new System.Windows.Forms.Label();
			this.cmbTCPTimeout = new System.Windows.Forms.ComboBox();
			this.label11 = new System.Windows.Forms.Label();
			this.txtPort = new System.Windows.Forms.TextBox();
			this.label7 = new System.Windows.Forms.Label();
			this.txtIP = new System.Windows.Forms.TextBox();
			this.label14 = new System.Windows.Forms.Label();
			this.tabTCPIPReverse = new System.Windows.Forms.TabPage();
			this.cmbTCPReverseReTry = new System.Windows.Forms.ComboBox();
			this.label15 = new System.Windows.Forms.Label();
			this.cmbTCPReverseTimeout = new System.Windows.Forms.ComboBox();
			this.label12 = new System.Windows.Forms.Label();
			this.chkAnyPlant = new System.Windows.Forms.CheckBox();
			this.txtReversePort = new System.Windows.Forms.TextBox();
			this.label8 = new System.Windows.Forms.Label();
			this.txtReverseIP = new System.Windows.Forms.TextBox();
			this.label9 = new System.Windows.Forms.Label();
			this.tabPage1 = new System.Windows.Forms.TabPage();
			this.label21 = new System.Windows.Forms.Label();
			this.txtProtocolParameters = new System.Windows.Forms.TextBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.cmbPerformance = new System.Windows.Forms.ComboBox();
			this.groupBox2 = new System.Windows.Forms.GroupBox();
			this.tabs.SuspendLayout();
			this.tabGeneral.SuspendLayout();
			this.groupBox1.SuspendLayout();
			this.tabSerial.SuspendLayout();
			this.tabUDP.SuspendLayout();
			this.tabTCPIP.SuspendLayout();
			this.tabTCPIPReverse.SuspendLayout();
			this.tabPage1.SuspendLayout();
			this.groupBox2.SuspendLayout();
			this.SuspendLayout();
			// 
			// tabs
			// 
			this.tabs.Controls.Add(this.tabGeneral);
			this.tabs.Controls.Add(this.tabSerial);
			this.tabs.Controls.Add(this.tabUDP);
			this.tabs.Controls.Add(this.tabTCPIP);
			this.tabs.Controls.Add(this.tabTCPIPReverse);
			this.tabs.Controls.Add(this.tabPage1);
			this.tabs.Location = new System.Drawing.Point(12, 12);
			this.tabs.Name = "tabs";
			this.tabs.SelectedIndex = 0;
			this.tabs.Size = new System.Drawing.Size(469, 293);
			this.tabs.TabIndex = 0;
			// 
			// tabGeneral
			// 
			this.tabGeneral.Controls.Add(this.groupBox2);
			this.tabGeneral.Controls.Add(this.groupBox1);
			this.tabGeneral.Location = new System.Drawing.Point(4, 22);
			this.tabGeneral.Name = "tabGeneral";
			this.tabGeneral.Padding = new System.Windows.Forms.Padding(3);
			this.tabGeneral.Size = new System.Drawing.Size(461, 267);
			this.tabGeneral.TabIndex = 0;
			this.tabGeneral.Text = "Generale";
			this.tabGeneral.UseVisualStyleBackColor = true;
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.Add(this.optTCPIPReverse);
			this.groupBox1.Controls.Add(this.optTCPIP);
			this.groupBox1.Controls.Add(this.optUDP);
			this.groupBox1.Controls.Add(this.optSerial);
			this.groupBox1.Location = new System.Drawing.Point(18, 14);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(428, 168);
			this.groupBox1.TabIndex = 0;
			this.groupBox1.TabStop = false;
			this.groupBox1.Text = "Canale di comunicazione Debug e Programmazione Attivo";
			// 
			// optTCPIPReverse
			// 
			this.optTCPIPReverse.AutoSize = true;
			this.optTCPIPReverse.Location = new System.Drawing.Point(16, 133);
			this.optTCPIPReverse.Name = "optTCPIPReverse";
			this.optTCPIPReverse.Size = new System.Drawing.Size(215, 17);
			this.optTCPIPReverse.TabIndex = 3;
			this.optTCPIPReverse.TabStop = true;
			this.optTCPIPReverse.Text = "Ethernet TCP/IP (Chiamata da Impianto)";
			this.optTCPIPReverse.UseVisualStyleBackColor = true;
			// 
			// optTCPIP
			// 
			this.optTCPIP.AutoSize = true;
			this.optTCPIP.Location = new System.Drawing.Point(16, 98);
			this.optTCPIP.Name = "optTCPIP";
			this.optTCPIP.Size = new System.Drawing.Size(104, 17);
			this.optTCPIP.TabIndex = 2;
			this.optTCPIP.TabStop = true;
			this.optTCPIP.Text = "Ethernet TCP/IP";
			this.optTCPIP.UseVisualStyleBackColor = true;
			// 
			// optUDP
			// 
			this.optUDP.AutoSize = true;
			this.optUDP.Location = new System.Drawing.Point(16, 64);
			this.optUDP.Name = "optUDP";
			this.optUDP.Size = new System.Drawing.Size(91, 17);
			this.optUDP.TabIndex = 1;
			this.optUDP.TabStop = true;
			this.optUDP.Text = "Ethernet UDP";
			this.optUDP.UseVisualStyleBackColor = true;
			// 
			// optSerial
			// 
			this.optSerial.AutoSize = true;
			this.optSerial.Location = new System.Drawing.Point(16, 30);
			this.optSerial.Name = "optSerial";
			this.optSerial.Size = new System.Drawing.Size(85, 17);
			this.optSerial.TabIndex = 0;
			this.optSerial.TabStop = true;
			this.optSerial.Text = "Porta Seriale";
			this.optSerial.UseVisualStyleBackColor = true;
			// 
			// tabSerial
			// 
			this.tabSerial.Controls.Add(this.cmbSerialReTry);
			this.tabSerial.Controls.Add(this.label18);
			this.tabSerial.Controls.Add(this.label1);
			this.tabSerial.Controls.Add(this.cmbBaudRate);
			this.tabSerial.Controls.Add(this.label2);
			this.tabSerial.Controls.Add(this.label6);
			this.tabSerial.Controls.Add(this.label3);
			this.tabSerial.Controls.Add(this.cmbSerialTimeout);
			this.tabSerial.Controls.Add(this.label4);
			this.tabSerial.Controls.Add(this.label5);
			this.tabSerial.Controls.Add(this.cmbCom);
			this.tabSerial.Controls.Add(this.cmbStopBits);
			this.tabSerial.Controls.Add(this.cmbDataBits);
			this.tabSerial.Controls.Add(this.cmbParity);
			this.tabSerial.Location = new System.Drawing.Point(4, 22);
			this.tabSerial.Name = "tabSerial";
			this.tabSerial.Padding = new System.Windows.Forms.Padding(3);
			this.tabSerial.Size = new System.Drawing.Size(461, 267);
			this.tabSerial.TabIndex = 1;
			this.tabSerial.Text = "Porta Seriale";
			this.tabSerial.UseVisualStyleBackColor = true;
			// 
			// cmbSerialReTry
			// 
			this.cmbSerialReTry.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbSerialReTry.FormattingEnabled = true;
			this.cmbSerialReTry.Location = new System.Drawing.Point(281, 192);
			this.cmbSerialReTry.Name = "cmbSerialReTry";
			this.cmbSerialReTry.Size = new System.Drawing.Size(158, 21);
			this.cmbSerialReTry.TabIndex = 58;
			// 
			// label18
			// 
			this.label18.AutoSize = true;
			this.label18.Location = new System.Drawing.Point(20, 195);
			this.label18.Name = "label18";
			this.label18.Size = new System.Drawing.Size(211, 13);
			this.label18.TabIndex = 57;
			this.label18.Text = "Riprova a leggere/scrivere in caso di errore";
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.Location = new System.Drawing.Point(23, 30);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(59, 13);
			this.label1.TabIndex = 35;
			this.label1.Text = "Porta COM";
			// 
			// cmbBaudRate
			// 
			this.cmbBaudRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbBaudRate.FormattingEnabled = true;
			this.cmbBaudRate.Location = new System.Drawing.Point(367, 27);
			this.cmbBaudRate.Name = "cmbBaudRate";
			this.cmbBaudRate.Size = new System.Drawing.Size(72, 21);
			this.cmbBaudRate.TabIndex = 46;
			// 
			// label2
			// 
			this.label2.AutoSize = true;
			this.label2.Location = new System.Drawing.Point(23, 85);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(41, 13);
			this.label2.TabIndex = 36;
			this.label2.Text = "Bit Dati";
			// 
			// label6
			// 
			this.label6.AutoSize = true;
			this.label6.Location = new System.Drawing.Point(253, 30);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(58, 13);
			this.label6.TabIndex = 45;
			this.label6.Text = "Baud Rate";
			// 
			// label3
			// 
			this.label3.AutoSize = true;
			this.label3.Location = new System.Drawing.Point(23, 142);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(34, 13);
			this.label3.TabIndex = 37;
			this.label3.Text = "Parità";
			// 
			// cmbSerialTimeout
			// 
			this.cmbSerialTimeout.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbSerialTimeout.FormattingEnabled = true;
			this.cmbSerialTimeout.Location = new System.Drawing.Point(367, 139);
			this.cmbSerialTimeout.Name = "cmbSerialTimeout";
			this.cmbSerialTimeout.Size = new System.Drawing.Size(72, 21);
			this.cmbSerialTimeout.TabIndex = 44;
			// 
			// label4
			// 
			this.label4.AutoSize = true;
			this.label4.Location = new System.Drawing.Point(253, 85);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(55, 13);
			this.label4.TabIndex = 38;
			this.label4.Text = "Bit di Stop";
			// 
			// label5
			// 
			this.label5.AutoSize = true;
			this.label5.Location = new System.Drawing.Point(253, 142);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(105, 13);
			this.label5.TabIndex = 43;
			this.label5.Text = "Timeout non risposta";
			// 
			// cmbCom
			// 
			this.cmbCom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbCom.FormattingEnabled = true;
			this.cmbCom.Location = new System.Drawing.Point(127, 27);
			this.cmbCom.Name = "cmbCom";
			this.cmbCom.Size = new System.Drawing.Size(72, 21);
			this.cmbCom.TabIndex = 39;
			// 
			// cmbStopBits
			// 
			this.cmbStopBits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbStopBits.FormattingEnabled = true;
			this.cmbStopBits.Location = new System.Drawing.Point(367, 82);
			this.cmbStopBits.Name = "cmbStopBits";
			this.cmbStopBits.Size = new System.Drawing.Size(72, 21);
			this.cmbStopBits.TabIndex = 42;
			// 
			// cmbDataBits
			// 
			this.cmbDataBits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbDataBits.FormattingEnabled = true;
			this.cmbDataBits.Location = new System.Drawing.Point(127, 82);
			this.cmbDataBits.Name = "cmbDataBits";
			this.cmbDataBits.Size = new System.Drawing.Size(72, 21);
			this.cmbDataBits.TabIndex = 40;
			// 
			// cmbParity
			// 
			this.cmbParity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbParity.FormattingEnabled = true;
			this.cmbParity.Location = new System.Drawing.Point(127, 139);
			this.cmbParity.Name = "cmbParity";
			this.cmbParity.Size = new System.Drawing.Size(72, 21);
			this.cmbParity.TabIndex = 41;
			// 
			// tabUDP
			// 
			this.tabUDP.Controls.Add(this.cmbUDPReTry);
			this.tabUDP.Controls.Add(this.label17);
			this.tabUDP.Controls.Add(this.cmbUDPTimeout);
			this.tabUDP.Controls.Add(this.label10);
			this.tabUDP.Controls.Add(this.label13);
			this.tabUDP.Location = new System.Drawing.Point(4, 22);
			this.tabUDP.Name = "tabUDP";
			this.tabUDP.Size = new System.Drawing.Size(461, 267);
			this.tabUDP.TabIndex = 2;
			this.tabUDP.Text = "UDP";
			this.tabUDP.UseVisualStyleBackColor = true;
			// 
			// cmbUDPReTry
			// 
			this.cmbUDPReTry.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbUDPReTry.FormattingEnabled = true;
			this.cmbUDPReTry.Location = new System.Drawing.Point(280, 124);
			this.cmbUDPReTry.Name = "cmbUDPReTry";
			this.cmbUDPReTry.Size = new System.Drawing.Size(158, 21);
			this.cmbUDPReTry.TabIndex = 56;
			// 
			// label17
			// 
			this.label17.AutoSize = true;
			this.label17.Location = new System.Drawing.Point(19, 127);
			this.label17.Name = "label17";
			this.label17.Size = new System.Drawing.Size(211, 13);
			this.label17.TabIndex = 55;
			this.label17.Text = "Riprova a leggere/scrivere in caso di errore";
			// 
			// cmbUDPTimeout
			// 
			this.cmbUDPTimeout.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbUDPTimeout.FormattingEnabled = true;
			this.cmbUDPTimeout.Location = new System.Drawing.Point(366, 72);
			this.cmbUDPTimeout.Name = "cmbUDPTimeout";
			this.cmbUDPTimeout.Size = new System.Drawing.Size(72, 21);
			this.cmbUDPTimeout.TabIndex = 46;
			// 
			// label10
			// 
			this.label10.AutoSize = true;
			this.label10.Location = new System.Drawing.Point(19, 75);
			this.label10.Name = "label10";
			this.label10.Size = new System.Drawing.Size(105, 13);
			this.label10.TabIndex = 45;
			this.label10.Text = "Timeout non risposta";
			// 
			// label13
			// 
			this.label13.AutoSize = true;
			this.label13.Location = new System.Drawing.Point(19, 18);
			this.label13.Name = "label13";
			this.label13.Size = new System.Drawing.Size(355, 26);
			this.label13.TabIndex = 23;
			this.label13.Text = "Gli IP e le porte utilizzate da questo canale, saranno quelle configurate su \r\nogni" +
				" singolo DDC chre pevede questo tipo di collegamento.\r\n";
			// 
			// tabTCPIP
			// 
			this.tabTCPIP.Controls.Add(this.cmbTCPReTry);
			this.tabTCPIP.Controls.Add(this.label16);
			this.tabTCPIP.Controls.Add(this.cmbTCPTimeout);
			this.tabTCPIP.Controls.Add(this.label11);
			this.tabTCPIP.Controls.Add(this.txtPort);
			this.tabTCPIP.Controls.Add(this.label7);
			this.tabTCPIP.Controls.Add(this.txtIP);
			this.tabTCPIP.Controls.Add(this.label14);
			this.tabTCPIP.Location = new System.Drawing.Point(4, 22);
			this.tabTCPIP.Name = "tabTCPIP";
			this.tabTCPIP.Size = new System.Drawing.Size(461, 267);
			this.tabTCPIP.TabIndex = 3;
			this.tabTCPIP.Text = "TCP/IP";
			this.tabTCPIP.UseVisualStyleBackColor = true;
			// 
			// cmbTCPReTry
			// 
			this.cmbTCPReTry.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbTCPReTry.FormattingEnabled = true;
			this.cmbTCPReTry.Location = new System.Drawing.Point(282, 139);
			this.cmbTCPReTry.Name = "cmbTCPReTry";
			this.cmbTCPReTry.Size = new System.Drawing.Size(158, 21);
			this.cmbTCPReTry.TabIndex = 54;
			// 
			// label16
			// 
			this.label16.AutoSize = true;
			this.label16.Location = new System.Drawing.Point(16, 143);
			this.label16.Name = "label16";
			this.label16.Size = new System.Drawing.Size(211, 13);
			this.label16.TabIndex = 53;
			this.label16.Text = "Riprova a leggere/scrivere in caso di errore";
			// 
			// cmbTCPTimeout
			// 
			this.cmbTCPTimeout.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbTCPTimeout.FormattingEnabled = true;
			this.cmbTCPTimeout.Location = new System.Drawing.Point(282, 98);
			this.cmbTCPTimeout.Name = "cmbTCPTimeout";
			this.cmbTCPTimeout.Size = new System.Drawing.Size(72, 21);
			this.cmbTCPTimeout.TabIndex = 48;
			// 
			// label11
			// 
			this.label11.AutoSize = true;
			this.label11.Location = new System.Drawing.Point(16, 103);
			this.label11.Name = "label11";
			this.label11.Size = new System.Drawing.Size(105, 13);
			this.label11.TabIndex = 47;
			this.label11.Text = "Timeout non risposta";
			// 
			// txtPort
			// 
			this.txtPort.Location = new System.Drawing.Point(282, 61);
			this.txtPort.Name = "txtPort";
			this.txtPort.Size = new System.Drawing.Size(75, 20);
			this.txtPort.TabIndex = 26;
			// 
			// label7
			// 
			this.label7.AutoSize = true;
			this.label7.Location = new System.Drawing.Point(16, 64);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(90, 13);
			this.label7.TabIndex = 25;
			this.label7.Text = "Porta host remoto";
			// 
			// txtIP
			// 
			this.txtIP.Location = new System.Drawing.Point(282, 21);
			this.txtIP.Name = "txtIP";
			this.txtIP.Size = new System.Drawing.Size(158, 20);
			this.txtIP.TabIndex = 24;
			// 
			// label14
			// 
			this.label14.AutoSize = true;
			this.label14.Location = new System.Drawing.Point(16, 24);
			this.label14.Name = "label14";
			this.label14.Size = new System.Drawing.Size(117, 13);
			this.label14.TabIndex = 23;
			this.label14.Text = "IP o DNS Host Remoto";
			// 
			// tabTCPIPReverse
			// 
			this.tabTCPIPReverse.Controls.Add(this.cmbTCPReverseReTry);
			this.tabTCPIPReverse.Controls.Add(this.label15);
			this.tabTCPIPReverse.Controls.Add(this.cmbTCPReverseTimeout);
			this.tabTCPIPReverse.Controls.Add(this.label12);
			this.tabTCPIPReverse.Controls.Add(this.chkAnyPlant);
			this.tabTCPIPReverse.Controls.Add(this.txtReversePort);
			this.tabTCPIPReverse.Controls.Add(this.label8);
			this.tabTCPIPReverse.Controls.Add(this.txtReverseIP);
			this.tabTCPIPReverse.Controls.Add(this.label9);
			this.tabTCPIPReverse.Location = new System.Drawing.Point(4, 22);
			this.tabTCPIPReverse.Name = "tabTCPIPReverse";
			this.tabTCPIPReverse.Size = new System.Drawing.Size(461, 267);
			this.tabTCPIPReverse.TabIndex = 4;
			this.tabTCPIPReverse.Text = "TCP/IP da Impianto";
			this.tabTCPIPReverse.UseVisualStyleBackColor = true;
			// 
			// cmbTCPReverseReTry
			// 
			this.cmbTCPReverseReTry.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbTCPReverseReTry.FormattingEnabled = true;
			this.cmbTCPReverseReTry.Location = new System.Drawing.Point(282, 145);
			this.cmbTCPReverseReTry.Name = "cmbTCPReverseReTry";
			this.cmbTCPReverseReTry.Size = new System.Drawing.Size(158, 21);
			this.cmbTCPReverseReTry.TabIndex = 52;
			// 
			// label15
			// 
			this.label15.AutoSize = true;
			this.label15.Location = new System.Drawing.Point(17, 151);
			this.label15.Name = "label15";
			this.label15.Size = new System.Drawing.Size(211, 13);
			this.label15.TabIndex = 51;
			this.label15.Text = "Riprova a leggere/scrivere in caso di errore";
			// 
			// cmbTCPReverseTimeout
			// 
			this.cmbTCPReverseTimeout.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbTCPReverseTimeout.FormattingEnabled = true;
			this.cmbTCPReverseTimeout.Location = new System.Drawing.Point(282, 104);
			this.cmbTCPReverseTimeout.Name = "cmbTCPReverseTimeout";
			this.cmbTCPReverseTimeout.Size = new System.Drawing.Size(72, 21);
			this.cmbTCPReverseTimeout.TabIndex = 50;
			// 
			// label12
			// 
			this.label12.AutoSize = true;
			this.label12.Location = new System.Drawing.Point(16, 109);
			this.label12.Name = "label12";
			this.label12.Size = new System.Drawing.Size(105, 13);
			this.label12.TabIndex = 49;
			this.label12.Text = "Timeout non risposta";
			// 
			// chkAnyPlant
			// 
			this.chkAnyPlant.CheckAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.chkAnyPlant.Location = new System.Drawing.Point(19, 231);
			this.chkAnyPlant.Name = "chkAnyPlant";
			this.chkAnyPlant.Size = new System.Drawing.Size(421, 24);
			this.chkAnyPlant.TabIndex = 31;
			this.chkAnyPlant.Text = "Riconosci qualsiasi impianto senza tener conto del codice";
			this.chkAnyPlant.UseVisualStyleBackColor = true;
			// 
			// txtReversePort
			// 
			this.txtReversePort.Location = new System.Drawing.Point(282, 61);
			this.txtReversePort.Name = "txtReversePort";
			this.txtReversePort.Size = new System.Drawing.Size(75, 20);
			this.txtReversePort.TabIndex = 30;
			// 
			// label8
			// 
			this.label8.AutoSize = true;
			this.label8.Location = new System.Drawing.Point(17, 64);
			this.label8.Name = "label8";
			this.label8.Size = new System.Drawing.Size(156, 13);
			this.label8.TabIndex = 29;
			this.label8.Text = "Porta di ascolto dell\'host remoto";
			// 
			// txtReverseIP
			// 
			this.txtReverseIP.Location = new System.Drawing.Point(282, 21);
			this.txtReverseIP.Name = "txtReverseIP";
			this.txtReverseIP.Size = new System.Drawing.Size(158, 20);
			this.txtReverseIP.TabIndex = 28;
			// 
			// label9
			// 
			this.label9.AutoSize = true;
			this.label9.Location = new System.Drawing.Point(17, 24);
			this.label9.Name = "label9";
			this.label9.Size = new System.Drawing.Size(183, 13);
			this.label9.TabIndex = 27;
			this.label9.Text = "IP o DNS di ascolto dell\'Host Remoto";
			// 
			// tabPage1
			// 
			this.tabPage1.Controls.Add(this.label21);
			this.tabPage1.Controls.Add(this.txtProtocolParameters);
			this.tabPage1.Location = new System.Drawing.Point(4, 22);
			this.tabPage1.Name = "tabPage1";
			this.tabPage1.Size = new System.Drawing.Size(461, 267);
			this.tabPage1.TabIndex = 5;
			this.tabPage1.Text = "Parametri di Protocollo";
			this.tabPage1.UseVisualStyleBackColor = true;
			// 
			// label21
			// 
			this.label21.AutoSize = true;
			this.label21.Location = new System.Drawing.Point(3, 138);
			this.label21.Name = "label21";
			this.label21.Size = new System.Drawing.Size(435, 104);
			this.label21.TabIndex = 41;
			this.label21.Text = resources.GetString("label21.Text");
			// 
			// txtProtocolParameters
			// 
			this.txtProtocolParameters.AcceptsReturn = true;
			this.txtProtocolParameters.AcceptsTab = true;
			this.txtProtocolParameters.Location = new System.Drawing.Point(3, 3);
			this.txtProtocolParameters.Multiline = true;
			this.txtProtocolParameters.Name = "txtProtocolParameters";
			this.txtProtocolParameters.Size = new System.Drawing.Size(455, 132);
			this.txtProtocolParameters.TabIndex = 0;
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(402, 324);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(75, 35);
			this.btnOK.TabIndex = 1;
			this.btnOK.Text = "OK";
			this.btnOK.UseVisualStyleBackColor = true;
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(315, 324);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 35);
			this.btnCancel.TabIndex = 2;
			this.btnCancel.Text = "Annulla";
			this.btnCancel.UseVisualStyleBackColor = true;
			// 
			// cmbPerformance
			// 
			this.cmbPerformance.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbPerformance.FormattingEnabled = true;
			this.cmbPerformance.Location = new System.Drawing.Point(13, 24);
			this.cmbPerformance.Name = "cmbPerformance";
			this.cmbPerformance.Size = new System.Drawing.Size(406, 21);
			this.cmbPerformance.TabIndex = 41;
			// 
			// groupBox2
			// 
			this.groupBox2.Controls.Add(this.cmbPerformance);
			this.groupBox2.Location = new System.Drawing.Point(18, 190);
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.Size = new System.Drawing.Size(428, 59);
			this.groupBox2.TabIndex = 42;
			this.groupBox2.TabStop = false;
			this.groupBox2.Text = "Performance Canali di Comunicazione";
			// 
			// UIChannelsSettings
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(493, 365);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.tabs);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "UIChannelsSettings";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Impostazione Canale di Comunicazione";
			this.tabs.ResumeLayout(false);
			this.tabGeneral.ResumeLayout(false);
			this.groupBox1.ResumeLayout(false);
			this.groupBox1.PerformLayout();
			this.tabSerial.ResumeLayout(false);
			this.tabSerial.PerformLayout();
			this.tabUDP.ResumeLayout(false);
			this.tabUDP.PerformLayout();
			this.tabTCPIP.ResumeLayout(false);
			this.tabTCPIP.PerformLayout();
			this.tabTCPIPReverse.ResumeLayout(false);
			this.tabTCPIPReverse.PerformLayout();
			this.tabPage1.ResumeLayout(false);
			this.tabPage1.PerformLayout();
			this.groupBox2.ResumeLayout(false);
			this.ResumeLayout(false);
		}
	}
}
