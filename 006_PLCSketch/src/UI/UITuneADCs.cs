/*
 * Dialog that lists a board's analog input settings, edits and tunes them, and moves their
 * correction table between the project and the board. Each list row keeps its ADCSetting in Tag,
 * and the handlers read and write settings through those Tags. Load picks the transport: with the
 * CPU bridge it builds an RS485 or I2C BoardProtocol and makes the CPU a proxy, otherwise
 * m_protocol stays null and calls go through App.Channel at m_slot. Read starts a 250 ms timer
 * that polls raw ADC words into the list and a chart until Stop, which Closing also runs; Download
 * writes the table and Check reads it back.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using RalroVio.Controls;
using LorleLor.Protocols;

namespace PLCSketch.UI
{
	/// <summary>
	/// Descrizione di riepilogo per UITuneADCs.
	/// </summary>
	public class UITuneADCs : System.Windows.Forms.Form
	{
		private System.Windows.Forms.ColumnHeader colSensor;
		private System.Windows.Forms.ListView lswADCs;
		/// <summary>
		/// Variabile di progettazione necessaria.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.ColumnHeader colChannel;
		private System.Windows.Forms.ColumnHeader colA;
		private System.Windows.Forms.ColumnHeader colB;
		private System.Windows.Forms.ColumnHeader colCorrection;
		private System.Windows.Forms.ColumnHeader colSamples;
		private TitleBar panBottom;
		private exButton btnClose;
		private exButton btnModify;
		private exButton btnStartTune;

		//------ Private Members
		private exButton btnWrite;
		/// <summary>
		/// Set by the caller; when true, Load reaches the board through the CPU as proxy and
		/// creates m_protocol, otherwise every transfer goes straight through App.Channel.
		/// </summary>
		private bool m_useCPUBridge;
		private PLC m_plc;
		public ADCBoard m_board;
		/// <summary>
		/// Address used with App.Channel for direct transfers: the PLC code for a stand-alone PLC,
		/// otherwise the board's remote or local slot; it stays 0 when no board is given.
		/// </summary>
		private int m_slot;
		private exButton btnRead;
		private ColumnHeader colValues;
		private exButton btnStop;
		/// <summary>
		/// Drives live reading at the 250 ms interval set in InitializeComponent; started by Read
		/// and stopped by Stop.
		/// </summary>
		private System.Windows.Forms.Timer tmrPolling;
		/// <summary>
		/// Null means direct App.Channel access; Read, the polling step, Download and Check all
		/// branch on this.
		/// </summary>
		private BoardProtocol m_protocol;  //Protocol used for local bus communication
		/// <summary>
		/// Chart created by each Read; the timer feeds it, so it must be assigned before the first
		/// tick.
		/// </summary>
		private UIGraph m_Graph;
		private exButton btnCheck;
		private exButton btnCFG;

		/// <summary>
		/// Builds the form and one list row per entry of ADCsSettings; every element must be an
		/// ADCSetting or the foreach cast throws. Board may be null, as the single-argument
		/// constructor passes, in which case m_slot stays 0 and the title is unchanged.
		/// </summary>
		public UITuneADCs( PLC plc, ArrayList ADCsSettings, ADCBoard board, bool useCPUBridge )
		{
			// Registers the shutdown handler that releases the CPU proxy and stops polling.
			Closing += new CancelEventHandler(UITuneADCs_Closing);
			m_useCPUBridge = useCPUBridge;

			InitializeComponent();
			// Check stays disabled until a row is checked, see lswADCs_ItemCheck.
			this.btnCheck.Enabled = false;

			m_plc = plc;
			m_board = board;
			// A stand-alone PLC is addressed by its own code, which is also copied into board.Slot
			// so the board object agrees with m_slot.
			if ((board != null) && (plc is StandAlonePLC))
			{
				m_slot = plc.Code;
				board.Slot = plc.Code;
			}
			else if (board != null)
			{
				// Remoto o Locale
				if (m_board.Remote)
				{
					m_slot = m_board.RemoteSlot;
				}
				else
				{
					m_slot = m_board.Slot;
				}

				// Titolo
				this.Text = this.Text + " - " + board.ToString();
			}

			int i = 1;
			ListViewItem itemCol;
			ListViewItem.ListViewSubItem[] subItemsCol;
			foreach ( ADCSetting setting in ADCsSettings )
			{

				// Seven subitems, one per designer column: name, type, formula, abin, bbin,
				// samples and live value; the first one's text becomes the item's Text, which
				// btnModify_Click passes to UIADCSetting.
				subItemsCol = new ListViewItem.ListViewSubItem[7];
				subItemsCol[0] = new ListViewItem.ListViewSubItem();
				subItemsCol[0].Text = setting.Name;
				subItemsCol[1] = new ListViewItem.ListViewSubItem();
				subItemsCol[1].Text = setting.TypeName();
				subItemsCol[2] = new ListViewItem.ListViewSubItem();
				subItemsCol[2].Text = setting.Formula();
				subItemsCol[3] = new ListViewItem.ListViewSubItem();
				subItemsCol[3].Text = setting.abin.ToString();
				subItemsCol[4] = new ListViewItem.ListViewSubItem();
				subItemsCol[4].Text = setting.bbin.ToString();
				subItemsCol[5] = new ListViewItem.ListViewSubItem();
				// Each sample is formatted with the invariant culture to one or two decimals and
				// followed by its unit, e.g. samples 1.5 and 2 with unit V give "1.5 V 2.0 V ".
				string buffer = "";
				for ( int j = 0; j < setting.Samples.Length; j++ )
				{
					buffer = buffer + String.Format(
						System.Globalization.NumberFormatInfo.InvariantInfo, "{0:#0.0#} ", 
						setting.Samples[j] ) + setting.UMSample + " ";
				}
				subItemsCol[5].Text = buffer;
				subItemsCol[6] = new ListViewItem.ListViewSubItem();
				// Column 6 starts blank and is filled by tmrPolling_Tick with live readings.
				subItemsCol[6].Text = "";


				itemCol = new ListViewItem( subItemsCol, 0 );
				// The Tag holds the setting object itself; edits other dialogs make to it appear
				// once the row's columns are rewritten.
				itemCol.Tag = setting;

				lswADCs.Items.Add( itemCol );

				i ++;
			}

			Load += new EventHandler(UITuneADCs_Load);
		}

		void Callback(Object state)
		{
			tmrPolling_Tick(null, null);
		}

		/// <summary>
		/// Chooses the transport before the user can act. With the CPU bridge it opens App.Channel,
		/// builds the protocol for the board's PLC and asks before turning the CPU into a proxy;
		/// the list's selection and check handlers are wired only after SetCPUAsProxy succeeds, so
		/// after a failure selecting or checking rows does not change the buttons. Without the
		/// bridge m_protocol is null and the handlers are wired at once.
		/// </summary>
		private void UITuneADCs_Load(object sender, EventArgs e)
		{

			// Protocollo modbus
			if ( m_useCPUBridge )
			{

				try
				{
					// The channel is open only for the proxy setup; finally closes it whether
					// setup succeeds, fails or throws.
					App.Channel.Open( App.ConnectionType );
				
					btnCFG.Visible = false;
					btnCheck.Visible = true;

					// Remote boards use an RS485 protocol, local ones I2C, both addressed by the
					// code of the board's PLC.
					if (m_board.Remote)
					{
						m_protocol = new RS485BoardProtocol( m_board.PLC.Code );
					}
					else
					{
						m_protocol = new I2CBoardProtocol( m_board.PLC.Code );
					}

					if (MessageBox.Show( PLCSketch.Resources.ResStrings.QUESTION_SETCPUASPROXY,
						PLCSketch.Resources.ResStrings.CAPTION_STOPPROGRAMS, // "Stop programmi?",
						MessageBoxButtons.YesNo,
						MessageBoxIcon.Question ) == DialogResult.Yes)
					{

						this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
						// A failed proxy request disables Read, Download and the wizard and
						// reports the error.
						if ((m_protocol != null) && (!m_protocol.SetCPUAsProxy()))
						{
							btnRead.Enabled = false;
							btnWrite.Enabled = false;
							btnStartTune.Enabled = false;

							MessageBox.Show( PLCSketch.Resources.ResStrings.MESSAGE_CANNOTSETCPUASPROXY,
								PLCSketch.Resources.ResStrings.CAPTION_PROXYERROR,
								MessageBoxButtons.OK,
								MessageBoxIcon.Stop );
						}
						else
						{
							// Ok
							lswADCs.SelectedIndexChanged += new EventHandler(lswADCs_SelectedIndexChanged);
							lswADCs.ItemCheck += new ItemCheckEventHandler(lswADCs_ItemCheck);
						}

					}
					else
					{
						// Declining closes the dialog; Closing then calls ResetCPUAsProxy because
						// m_protocol is already set.
						Close();
					}


				}
				catch
				{
				}
				finally
				{
					this.Cursor = System.Windows.Forms.Cursors.Arrow;
					App.Channel.Close();
				}


			}
			else
			{
				m_protocol = null;

				lswADCs.SelectedIndexChanged += new EventHandler(lswADCs_SelectedIndexChanged);
				lswADCs.ItemCheck += new ItemCheckEventHandler(lswADCs_ItemCheck);
			}
			
			// Titolo
			if (m_useCPUBridge)
			{
				// Shows the PLC code as two hex digits, e.g. code 10 gives "0AH".
				this.Text = this.Text + String.Format(" - [Utilizza la CPU {0:X2}H come Bridge]", m_plc.Code);
			}
			else
			{
				if (m_board != null)
					this.Text = this.Text + String.Format(" - [Collegamento diretto con la scheda {0:X2}H]", m_board.LocalRemoteSlot);
			}
		}


		/// <summary>
		/// Opens the dialog for a PLC's own ADC settings with no board and no bridge; handlers that
		/// dereference m_board need a board.
		/// </summary>
		public UITuneADCs( PLC plc )
			: this( plc, plc.Settings.ADCsSettings, null, false )
		{

		}

		/// <summary>
		/// Pulire le risorse in uso.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Codice generato da Progettazione Windows Form
		/// <summary>
		/// Metodo necessario per il supporto della finestra di progettazione. Non modificare
		/// il contenuto del metodo con l'editor di codice.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UITuneADCs));
			this.lswADCs = new System.Windows.Forms.ListView();
			this.colChannel = new System.Windows.Forms.ColumnHeader();
			this.colSensor = new System.Windows.Forms.ColumnHeader();
			this.colCorrection = new System.Windows.Forms.ColumnHeader();
			this.colA = new System.Windows.Forms.ColumnHeader();
			this.colB = new System.Windows.Forms.ColumnHeader();
			this.colSamples = new System.Windows.Forms.ColumnHeader();
			this.colValues = new System.Windows.Forms.ColumnHeader();
			this.panBottom = new RalroVio.Controls.TitleBar();
			this.btnCFG = new RalroVio.Controls.exButton();
			this.btnCheck = new RalroVio.Controls.exButton();
			this.btnRead = new RalroVio.Controls.exButton();
			this.btnWrite = new RalroVio.Controls.exButton();
			this.btnStartTune = new RalroVio.Controls.exButton();
			this.btnClose = new RalroVio.Controls.exButton();
			this.btnModify = new RalroVio.Controls.exButton();
			this.btnStop = new RalroVio.Controls.exButton();
			this.tmrPolling = new System.Windows.Forms.Timer(this.components);
			this.panBottom.SuspendLayout();
			this.SuspendLayout();
			// 
			// lswADCs
			// 
			resources.ApplyResources(this.lswADCs, "lswADCs");
			this.lswADCs.AutoArrange = false;
			this.lswADCs.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.lswADCs.CheckBoxes = true;
			this.lswADCs.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colChannel,
            this.colSensor,
            this.colCorrection,
            this.colA,
            this.colB,
            this.colSamples,
            this.colValues});
			this.lswADCs.Cursor = System.Windows.Forms.Cursors.Arrow;
			this.lswADCs.FullRowSelect = true;
			this.lswADCs.GridLines = true;
			this.lswADCs.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.lswADCs.HideSelection = false;
			this.lswADCs.MultiSelect = false;
			this.lswADCs.Name = "lswADCs";
			this.lswADCs.UseCompatibleStateImageBehavior = false;
			this.lswADCs.View = System.Windows.Forms.View.Details;
			this.lswADCs.SelectedIndexChanged += new System.EventHandler(this.lswADCs_SelectedIndexChanged_1);
			// 
			// colChannel
			// 
			resources.ApplyResources(this.colChannel, "colChannel");
			// 
			// colSensor
			// 
			resources.ApplyResources(this.colSensor, "colSensor");
			// 
			// colCorrection
			// 
			resources.ApplyResources(this.colCorrection, "colCorrection");
			// 
			// colA
			// 
			resources.ApplyResources(this.colA, "colA");
			// 
			// colB
			// 
			resources.ApplyResources(this.colB, "colB");
			// 
			// colSamples
			// 
			resources.ApplyResources(this.colSamples, "colSamples");
			// 
			// colValues
			// 
			resources.ApplyResources(this.colValues, "colValues");
			// 
			// panBottom
			// 
			this.panBottom.Angle = 45F;
			this.panBottom.Border = true;
			this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
			this.panBottom.Controls.Add(this.btnCFG);
			this.panBottom.Controls.Add(this.btnCheck);
			this.panBottom.Controls.Add(this.btnRead);
			this.panBottom.Controls.Add(this.btnWrite);
			this.panBottom.Controls.Add(this.btnStartTune);
			this.panBottom.Controls.Add(this.btnClose);
			this.panBottom.Controls.Add(this.btnModify);
			this.panBottom.Controls.Add(this.btnStop);
			resources.ApplyResources(this.panBottom, "panBottom");
			this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
			this.panBottom.ForeColor = System.Drawing.Color.White;
			this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
			this.panBottom.Name = "panBottom";
			this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
			this.panBottom.Title = null;
			this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Bottom;
			// 
			// btnCFG
			// 
			resources.ApplyResources(this.btnCFG, "btnCFG");
			this.btnCFG.BackColor = System.Drawing.SystemColors.Control;
			this.btnCFG.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
			this.btnCFG.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
			this.btnCFG.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
			this.btnCFG.Caption = "Configurazione";
			this.btnCFG.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnCFG.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCFG.ForeColor = System.Drawing.Color.White;
			this.btnCFG.Name = "btnCFG";
			this.btnCFG.Radius = 8;
			this.btnCFG.TrasparentColor = System.Drawing.Color.Purple;
			this.btnCFG.Click += new System.EventHandler(this.btnCFG_Click);
			// 
			// btnCheck
			// 
			resources.ApplyResources(this.btnCheck, "btnCheck");
			this.btnCheck.BackColor = System.Drawing.SystemColors.Control;
			this.btnCheck.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
			this.btnCheck.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
			this.btnCheck.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
			this.btnCheck.Caption = "Check";
			this.btnCheck.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnCheck.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCheck.ForeColor = System.Drawing.Color.White;
			this.btnCheck.Name = "btnCheck";
			this.btnCheck.Radius = 8;
			this.btnCheck.TrasparentColor = System.Drawing.Color.Purple;
			this.btnCheck.Click += new System.EventHandler(this.btnCheck_Click);
			// 
			// btnRead
			// 
			resources.ApplyResources(this.btnRead, "btnRead");
			this.btnRead.BackColor = System.Drawing.SystemColors.Control;
			this.btnRead.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
			this.btnRead.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
			this.btnRead.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
			this.btnRead.Caption = "Leggi";
			this.btnRead.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnRead.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnRead.ForeColor = System.Drawing.Color.White;
			this.btnRead.Name = "btnRead";
			this.btnRead.Radius = 8;
			this.btnRead.TrasparentColor = System.Drawing.Color.Purple;
			this.btnRead.Click += new System.EventHandler(this.btnRead_Click);
			// 
			// btnWrite
			// 
			resources.ApplyResources(this.btnWrite, "btnWrite");
			this.btnWrite.BackColor = System.Drawing.SystemColors.Control;
			this.btnWrite.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
			this.btnWrite.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
			this.btnWrite.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
			this.btnWrite.Caption = "Download";
			this.btnWrite.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnWrite.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnWrite.ForeColor = System.Drawing.Color.White;
			this.btnWrite.Name = "btnWrite";
			this.btnWrite.Radius = 8;
			this.btnWrite.TrasparentColor = System.Drawing.Color.Purple;
			this.btnWrite.Click += new System.EventHandler(this.btnWrite_Click);
			// 
			// btnStartTune
			// 
			resources.ApplyResources(this.btnStartTune, "btnStartTune");
			this.btnStartTune.BackColor = System.Drawing.SystemColors.Control;
			this.btnStartTune.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
			this.btnStartTune.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
			this.btnStartTune.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
			this.btnStartTune.Caption = "Wizard Taratura...";
			this.btnStartTune.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnStartTune.DialogResult = System.Windows.Forms.DialogResult.None;
			this.btnStartTune.ForeColor = System.Drawing.Color.White;
			this.btnStartTune.Name = "btnStartTune";
			this.btnStartTune.Radius = 8;
			this.btnStartTune.TrasparentColor = System.Drawing.Color.Purple;
			this.btnStartTune.Click += new System.EventHandler(this.btnStartTune_Click);
			// 
			// btnClose
			// 
			resources.ApplyResources(this.btnClose, "btnClose");
			this.btnClose.BackColor = System.Drawing.SystemColors.Control;
			this.btnClose.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
			this.btnClose.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
			this.btnClose.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
			this.btnClose.Caption = "Ok";
			this.btnClose.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnClose.ForeColor = System.Drawing.Color.White;
			this.btnClose.Name = "btnClose";
			this.btnClose.Radius = 9;
			this.btnClose.TrasparentColor = System.Drawing.Color.Purple;
			this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
			// 
			// btnModify
			// 
			resources.ApplyResources(this.btnModify, "btnModify");
			this.btnModify.BackColor = System.Drawing.SystemColors.Control;
			this.btnModify.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
			this.btnModify.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
			this.btnModify.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
			this.btnModify.Caption = "Modifica";
			this.btnModify.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnModify.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnModify.ForeColor = System.Drawing.Color.White;
			this.btnModify.Name = "btnModify";
			this.btnModify.Radius = 8;
			this.btnModify.TrasparentColor = System.Drawing.Color.Purple;
			this.btnModify.Click += new System.EventHandler(this.btnModify_Click);
			// 
			// btnStop
			// 
			resources.ApplyResources(this.btnStop, "btnStop");
			this.btnStop.BackColor = System.Drawing.SystemColors.Control;
			this.btnStop.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
			this.btnStop.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
			this.btnStop.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
			this.btnStop.Caption = "Stop";
			this.btnStop.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnStop.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnStop.ForeColor = System.Drawing.Color.White;
			this.btnStop.Name = "btnStop";
			this.btnStop.Radius = 8;
			this.btnStop.TrasparentColor = System.Drawing.Color.Purple;
			this.btnStop.Click += new System.EventHandler(this.btnStop_Click);
			// 
			// tmrPolling
			// 
			this.tmrPolling.Interval = 250;
			this.tmrPolling.Tick += new System.EventHandler(this.tmrPolling_Tick);
			this.tmrPolling.Enabled = false;
			// 
			// UITuneADCs
			// 
			resources.ApplyResources(this, "$this");
			this.BackColor = System.Drawing.SystemColors.Window;
			this.ControlBox = false;
			this.Controls.Add(this.panBottom);
			this.Controls.Add(this.lswADCs);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "UITuneADCs";
			this.panBottom.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Enables Modify only while a row is selected; wired in Load, not in the designer.
		/// </summary>
		private void lswADCs_SelectedIndexChanged(object sender, EventArgs e)
		{
			this.btnModify.Enabled = ( lswADCs.SelectedItems.Count > 0 );
		}

		/// <summary>
		/// Edits the selected row's setting in place through UIADCSetting, then rewrites columns 1
		/// to 5 from it whatever the dialog returns, since the setting object itself may have
		/// changed.
		/// </summary>
		private void btnModify_Click(object sender, EventArgs e)
		{
			if ( lswADCs.SelectedItems.Count > 0 )
			{
				ADCSetting setting = (ADCSetting)lswADCs.SelectedItems[0].Tag;

				// Dialogo
				UIADCSetting dlg = new UIADCSetting( lswADCs.SelectedItems[0].Text, setting, this.m_plc );
				dlg.ShowDialog( this );

				lswADCs.SelectedItems[0].SubItems[1].Text = setting.TypeName();
				lswADCs.SelectedItems[0].SubItems[2].Text = setting.Formula();
				lswADCs.SelectedItems[0].SubItems[3].Text = setting.abin.ToString();
				lswADCs.SelectedItems[0].SubItems[4].Text = setting.bbin.ToString();
				// Same sample text format as the constructor builds.
				string buffer = "";
				for ( int i = 0; i < setting.Samples.Length; i++ )
				{
					buffer = buffer + String.Format(
						System.Globalization.NumberFormatInfo.InvariantInfo, "{0:#0.0#} ", 
						setting.Samples[i] ) + setting.UMSample + " ";
				}
				lswADCs.SelectedItems[0].SubItems[5].Text = buffer;
				this.lswADCs.Update();
			}
		}

		//================ Controlla se ci sono degli ADC con il check
		private bool IsADCChecked()
		{
			// Returns at the first checked row; false for an empty list.
			foreach ( ListViewItem item in this.lswADCs.Items )
			{
				if (item.Checked) return true;
			}

			return false;
		}

		private void btnClose_Click(object sender, EventArgs e)
		{
			// When the form is shown modally, setting DialogResult closes it, which runs
			// UITuneADCs_Closing.
			this.DialogResult = DialogResult.OK;
		}

		/// <summary>
		/// Passes only the checked rows' settings to UIADCRemoteTuning with the board and protocol,
		/// then refreshes columns 1 to 4 of the checked rows; the samples and live columns are not
		/// refreshed here.
		/// </summary>
		private void btnStartTune_Click(object sender, EventArgs e)
		{
			this.Cursor = System.Windows.Forms.Cursors.WaitCursor;

			ArrayList adcSettings = new ArrayList();

			foreach ( ListViewItem item in this.lswADCs.Items )
			{
				if (item.Checked)
				{
					adcSettings.Add( item.Tag );
				}
			}

			// Dialogo
			UIADCRemoteTuning dlg = new UIADCRemoteTuning( ref  adcSettings, m_board, m_protocol );
			this.Cursor = System.Windows.Forms.Cursors.Arrow;

			dlg.ShowDialog( this );

			// Riaggiorna la lista
			foreach ( ListViewItem item in this.lswADCs.Items )
			{
				if (item.Checked)
				{
					ADCSetting setting = (ADCSetting)item.Tag;
					
					item.SubItems[1].Text = setting.TypeName();
					item.SubItems[2].Text = setting.Formula();
					item.SubItems[3].Text = setting.abin.ToString();
					item.SubItems[4].Text = setting.bbin.ToString();
				}
			}


			this.Cursor = System.Windows.Forms.Cursors.Arrow;
		}

		/// <summary>
		/// ItemCheck fires before the check state changes, so the new state comes from e.NewValue
		/// and the scan for other checked rows skips e.Index, whose Checked still holds the old
		/// value. Example: rows 0 and 2 checked, unchecking row 2 leaves the buttons enabled
		/// because row 0 is still checked.
		/// </summary>
		private void lswADCs_ItemCheck(object sender, ItemCheckEventArgs e)
		{
			if (e.NewValue == CheckState.Checked)
			{
				this.btnStartTune.Enabled = true;
				this.btnCheck.Enabled = true;
				// Checked rows get a light grey background; unchecked ones return to the window
				// colour.
				this.lswADCs.Items[e.Index].BackColor = Color.FromArgb( 246, 246, 246 );
			}
			else
			{
				this.lswADCs.Items[e.Index].BackColor = SystemColors.Window;

				this.btnStartTune.Enabled = false;
				this.btnCheck.Enabled = false;

				foreach ( ListViewItem item in this.lswADCs.Items )
				{
					if ((item.Index != e.Index) && (item.Checked))
					{
						this.btnStartTune.Enabled = true;
						this.btnCheck.Enabled = true;
					}
				}
			}
			this.lswADCs.Invalidate();
		}

		/// <summary>
		/// Download. ADC4Board: writes the checksummed GetADCBuffer table to TableAddress, then the
		/// configuration with EnableCorrect set, then the info block after SetDateTime, all over
		/// App.Channel at m_slot, and reports ResetBoard's result. Other boards: writes the
		/// GetADCBuffer2 table through m_board with m_protocol, resets, then sends the AI
		/// configuration. Any exception shows the failure message, and finally always closes the
		/// channel.
		/// </summary>
		private void btnWrite_Click(object sender, EventArgs e)
		{
			this.Cursor = System.Windows.Forms.Cursors.WaitCursor;

			try
			{

				// Versione 4
				if ((m_board is ADC4Board))
				{
					App.Channel.Open( App.ConnectionType );
					App.Channel.PingBoard((byte)this.m_slot);

					byte[] buffer = GetADCBuffer();

					// Tabella di taratura
					App.Channel.WriteBoardEEPROM( (byte)m_slot, m_board.TableAddress, buffer );

					// Configurazione
					m_board.EnableCorrect = true;
					// CalcChecksum runs after EnableCorrect changes and before ConfigurationBuffer
					// is sent.
					m_board.CalcChecksum();
					App.Channel.WriteBoardEEPROM( (byte)m_slot, m_board.CFGAddress, m_board.ConfigurationBuffer );

					// Data-Ora di taratura
					m_board.SetDateTime();
					// SetDateTime runs just before InfoBuffer is sent.
					App.Channel.WriteBoardEEPROM( (byte)m_slot, m_board.InfoAddress, m_board.InfoBuffer );

					if ( m_board.ResetBoard() )
					{
						this.Cursor = System.Windows.Forms.Cursors.Arrow;
						MessageBox.Show( 
							App.Resources.GetString( "MESSAGE_DOWNLOADCOMPLETED" ), 
							App.Resources.GetString( "MESSAGE_CAPTION_DOWNLOADBOARD" ), 
							MessageBoxButtons.OK, MessageBoxIcon.Asterisk) ;
					}
					else
					{
						this.Cursor = System.Windows.Forms.Cursors.Arrow;
						MessageBox.Show( 
							App.Resources.GetString( "MESSAGE_DOWNLOADFAILED" ), 
							App.Resources.GetString( "MESSAGE_CAPTION_DOWNLOADBOARD" ), 
							MessageBoxButtons.OK, MessageBoxIcon.Stop) ;
					}
				}
				else // BusBoards
				{
					App.Channel.Open( App.ConnectionType );

					byte[] buffer = GetADCBuffer2();

					// Tabella di taratura
					if (m_plc is StandAlonePLC)
					{
						// AI
						if ((m_board.WriteCorrectionTable( buffer, m_protocol )) && (m_plc.Reset()))
						{
							// Configurazione "Stand Alone" → E' come se fosse una sorta di boot
							m_board.EnableCorrect = true;
							// When WriteConfigAIBuffer returns false no message is shown.
							if (m_board.WriteConfigAIBuffer( m_protocol ))
							{
								this.Cursor = System.Windows.Forms.Cursors.Arrow;
								MessageBox.Show( 
									App.Resources.GetString( "MESSAGE_DOWNLOADCOMPLETED" ), 
									App.Resources.GetString( "MESSAGE_CAPTION_DOWNLOADBOARD" ), 
									MessageBoxButtons.OK, MessageBoxIcon.Asterisk) ;

							}
						}
						else
						{
							this.Cursor = System.Windows.Forms.Cursors.Arrow;
							MessageBox.Show( 
								App.Resources.GetString( "MESSAGE_DOWNLOADFAILED" ), 
								App.Resources.GetString( "MESSAGE_CAPTION_DOWNLOADBOARD" ), 
								MessageBoxButtons.OK, MessageBoxIcon.Stop) ;
						}

					}
					else if ((m_board.WriteCorrectionTable( buffer, m_protocol )) && (m_board.ResetBoard( m_protocol )))
					{
						// Configurazione "Stand Alone" → E' come se fosse una sorta di boot
						m_board.EnableCorrect = true;
						if (m_board.WriteConfigAIBuffer( m_protocol ))
						{
							this.Cursor = System.Windows.Forms.Cursors.Arrow;
							MessageBox.Show( 
								App.Resources.GetString( "MESSAGE_DOWNLOADCOMPLETED" ), 
								App.Resources.GetString( "MESSAGE_CAPTION_DOWNLOADBOARD" ), 
								MessageBoxButtons.OK, MessageBoxIcon.Asterisk) ;
						}
					}
					else
					{
						this.Cursor = System.Windows.Forms.Cursors.Arrow;
						MessageBox.Show( 
							App.Resources.GetString( "MESSAGE_DOWNLOADFAILED" ), 
							App.Resources.GetString( "MESSAGE_CAPTION_DOWNLOADBOARD" ), 
							MessageBoxButtons.OK, MessageBoxIcon.Stop) ;
					}
				}


			}
			catch
			{
				this.Cursor = System.Windows.Forms.Cursors.Arrow;

				MessageBox.Show( 
					App.Resources.GetString( "MESSAGE_DOWNLOADFAILED" ), 
					App.Resources.GetString( "MESSAGE_CAPTION_DOWNLOADBOARD" ), 
					MessageBoxButtons.OK, MessageBoxIcon.Stop) ;
			}
			finally
			{
				App.Channel.Close();
				this.Cursor = System.Windows.Forms.Cursors.Arrow;
			}
		}

		/// <summary>
		/// Calcola il buffer di valori da scrivere
		/// </summary>
		/// <returns></returns>
		public byte[] GetADCBuffer()
		{
			// Four bytes per ADC plus one checksum byte, e.g. 8 ADCs give 33 bytes. Rows fill the
			// buffer in list order, so the list must not have more rows than m_board.ADCs.Count.
			byte[] buffer = new byte[1 + m_board.ADCs.Count * 4];

			byte[] words = new byte[2];
			int index = 0;

			foreach ( ListViewItem item in this.lswADCs.Items )
			{
				ADCSetting setting = (ADCSetting)item.Tag;

				// Only the first two bytes of each BitConverter result are kept, abin at offset
				// index and bbin at index+2, in the platform's byte order.
				words = BitConverter.GetBytes(setting.abin);
				buffer[index] = words[0]; buffer[index+1] = words[1];

				words = BitConverter.GetBytes(setting.bbin);
				buffer[index+2] = words[0]; buffer[index+3] = words[1];

				index+=4;
			}

			// The checksum is taken over the whole buffer while its last byte is still zero from
			// allocation; the low byte of the result fills that byte.
			buffer[buffer.Length-1] = BitConverter.GetBytes(Modbus.Checksum( buffer, buffer.Length ))[0];
			return buffer;
		}

		/// <summary>
		/// Calcola il buffer di valori da scrivere
		/// </summary>
		/// <returns></returns>
		public byte[] GetADCBuffer2()
		{
			// Same four-bytes-per-row layout as GetADCBuffer but with two trailing bytes left zero
			// instead of a checksum, e.g. 8 ADCs give 34 bytes; btnCheck_Click compares only the
			// first Length-2 bytes.
			byte[] buffer = new byte[ m_board.ADCs.Count * 4 + 2 ];

			byte[] words = new byte[2];
			int index = 0;

			foreach ( ListViewItem item in this.lswADCs.Items )
			{
				ADCSetting setting = (ADCSetting)item.Tag;

				words = BitConverter.GetBytes(setting.abin);
				buffer[index] = words[0]; buffer[index+1] = words[1];

				words = BitConverter.GetBytes(setting.bbin);
				buffer[index+2] = words[0]; buffer[index+3] = words[1];

				index+=4;
			}

			return buffer;
		}

		private void btnRead_Click(object sender, EventArgs e)
		{
			foreach ( ListViewItem item in this.lswADCs.Items )
			{
				// Clears the live column so stale readings are not shown when polling restarts.
				item.SubItems[6].Text = "";
			}

			try
			{

				this.Cursor = System.Windows.Forms.Cursors.WaitCursor;

				App.Channel.Open( App.ConnectionType );

				// With a protocol the ping is skipped by the ||; directly connected boards must
				// answer the ping first.
				if (( m_protocol != null ) || (App.Channel.PingBoard((byte)m_slot)))
				{
					// Starting the timer before the chart exists works because Windows Forms timer
					// ticks arrive through the UI message loop, so none runs until this handler
					// reaches ShowDialog, when m_Graph is set.
					this.tmrPolling.Start();

					this.btnStop.Visible = true;
					this.btnStartTune.Enabled = false;
					this.btnWrite.Enabled = false;
					this.btnRead.Visible = false;
					// Close, Download and the wizard stay disabled while polling; btnStop_Click
					// restores them and closes the channel, which is left open here for the timer.
					this.btnClose.Enabled = false;

					this.Cursor = System.Windows.Forms.Cursors.Arrow;

					// Avvia la finestra
					m_Graph = new UIGraph( UIGraph.TimeTypes.DATETIME );
					this.btnCheck.Enabled = false;
					this.btnCFG.Enabled = false;


					// 1) Aggiungo le tracks all'oscilloscopio
					for ( int i = 0; i < m_board.ADCs.Count; i++ )
					{

						// Virtual watch
						Watch varW = new Watch();

						// One INT track per board ADC, named by index 0, 1, ..., in the same order
						// tmrPolling_Tick fills rawValues.
						varW.Name	   = i.ToString();
						varW.Format    = "{0}";
						varW.EU        = "";
						varW.Type      = Pin.Types.INT;
						varW.Formula   = "";
						
						// Track
						DataLoggers.Track track = m_Graph.AddTrack( varW, varW.Name, varW.Format, 
											varW.EU, varW.Remark );
						track.MinDevToSample = 1;
						track.DigitalMode = false;
						track.ShowStatistic = false;
						track.EU = "";
					}
					
					// Minimo e Massimo
					m_Graph.chart.Y1Autoscale = false;
					m_Graph.chart.Y1minValue = 0;
					// The fixed 0..4095 scale matches the raw/16 values plotted by
					// tmrPolling_Tick: 65535 / 16 = 4095.
					m_Graph.chart.Y1maxValue = 4095;
					
					m_Graph.Text = "Chart";
					// ShowDialog blocks here while the timer keeps ticking through the modal
					// message loop.
					m_Graph.ShowDialog();
				}	
				else
				{
					this.Cursor = System.Windows.Forms.Cursors.Arrow;
					MessageBox.Show( 
						App.Resources.GetString( "MESSAGE_READBOARDFAILED" ), 
						App.Resources.GetString( "MESSAGE_CAPTION_READBOARD" ), 
						MessageBoxButtons.OK, MessageBoxIcon.Stop) ;
				}


			}
			catch
			{
				this.Cursor = System.Windows.Forms.Cursors.Arrow;
				MessageBox.Show( 
					App.Resources.GetString( "MESSAGE_READBOARDFAILED" ), 
					App.Resources.GetString( "MESSAGE_CAPTION_READBOARD" ), 
					MessageBoxButtons.OK, MessageBoxIcon.Stop) ;
			}
		}

		/// <summary>
		/// Reads one 16-bit word per ADC, shows each converted value in column 6 and appends raw/16
		/// for every channel to the chart. Any failed read or exception turns column 6 red for all
		/// rows, leaving the last values in place.
		/// </summary>
		private void tmrPolling_Tick(object sender, EventArgs e)
		{
			try
			{

				byte[] buffer = new byte[ m_board.ADCs.Count * 2 ];
				byte[] words = new byte[ 2 ];

				bool res = false;

				if ( m_protocol == null )
				{
					// Bus Expansion o Remote
					if ((!m_board.Remote) && (!(m_board is ADC4Board)))
					{
						res = App.Channel.ReadBoardMemory( (byte)m_slot, (int)ADCBoard.ADC_BUS_ADDRESS, m_board.ADCs.Count * 2, ref buffer );						
					}
					else // Remote e BusExp non modbus 2. 0
					{
						// Read ADCs
						res = App.Channel.ReadBoardMemory( (byte)m_slot, (int)m_board.ADCAddress, m_board.ADCs.Count * 2, ref buffer );
					}

				}
				else
				{
					// The protocol reply carries one leading byte before the ADC words; it is read
					// with the rest and dropped by the copy, e.g. 8 ADCs read 17 bytes and keep
					// bytes 1 to 16.
					byte[] bufferApp = new byte[1 + m_board.ADCs.Count*2];
					res = m_protocol.ReadMemory( m_board.LocalRemoteSlot, (int)m_board.ADCAddress, 1 + m_board.ADCs.Count * 2, ref bufferApp, true);
					Array.Copy( bufferApp, 1, buffer, 0, buffer.Length ); 
				}

				if ( res )
				{
					// OK
					int offset = 0;
					int iCh = 0;
					
					// Valori
					float[] rawValues = new float[ this.lswADCs.Items.Count];
					// Rows are matched to words by position: row k uses bytes 2k and 2k+1, so the
					// list must not have more rows than the board has ADCs.
					foreach ( ListViewItem item in this.lswADCs.Items )
					{
						ADCSetting setting = (ADCSetting)item.Tag;

						// Conversione BIN→EU
						words = BitConverter.GetBytes( setting.abin );
						// The GetBytes result only provides the array; its first two bytes are
						// then overwritten from the reply.
						words[0] = buffer[offset]; words[1] = buffer[offset+1];
						double cal;
						int raw = BitConverter.ToUInt16(words, 0);
						// Equal to (raw - Cb) / Ca; e.g. raw 2000, Ca 2, Cb 400 gives 1000 - 200 =
						// 800. A Ca of zero gives infinity or NaN, not an exception.
						cal = ((double)raw / setting.Ca) - ((double)setting.Cb / setting.Ca);

						// REV 1.1: Display
						item.SubItems[6].Text = String.Format(EU.GetXFormat(setting.Type), cal) + " " + setting.UMSample + String.Format(" ({0})", raw ) + String.Format(" ({0})", raw / 16);
						item.SubItems[6].ForeColor = Color.Black;

						//Tracks
						rawValues[iCh] = raw / 16;

						offset += 2; //Inc
						iCh++;
					}

					// Aggiunge il campione
					DateTime dt = DateTime.Now;
					m_Graph.AddData( dt, rawValues, rawValues.Length );

				}
				else
				{
					// A false read is sent to the catch so both failure kinds mark the rows red.
					throw new Exception();
				}

			}
			catch
			{
				foreach ( ListViewItem item in this.lswADCs.Items )
				{
					item.SubItems[6].ForeColor = Color.Red;
				}
			}
		}

		/// <summary>
		/// Stops polling, closes the channel Read left open and restores the buttons; the wizard
		/// and Check follow whether any row is still checked. Also reached from Closing.
		/// </summary>
		private void btnStop_Click(object sender, EventArgs e)
		{
			this.tmrPolling.Stop();

			App.Channel.Close();

			this.btnStop.Visible = false;
			this.btnRead.Visible = true;

			this.btnStartTune.Enabled = this.btnCheck.Enabled = this.IsADCChecked();
			this.btnCFG.Enabled = true;
			this.btnClose.Enabled = true;
			this.btnWrite.Enabled = true;

			if (m_Graph != null) 
			{
				m_Graph.Close();
			}
		}

		/// <summary>
		/// Compares the board's stored correction table with the project's and offers to copy a
		/// differing board table into the checked rows. Without a protocol it reads directly at
		/// m_slot: ADC4Board through diagnostics, info and EEPROM table, other boards through
		/// ReadCorrectionTable with a CRC check; with a protocol only the CRC path runs.
		/// </summary>
		private void btnCheck_Click(object sender, EventArgs e)
		{

			if (m_protocol == null)
			{
				this.Cursor = System.Windows.Forms.Cursors.WaitCursor;

				string msg = "";
				byte[] diag = new byte[1];
				// This table includes GetADCBuffer's checksum byte, so the byte comparison below
				// covers it too.
				byte[] table = GetADCBuffer();
				byte[] tableBoard = new byte[table.Length];
				byte[] info = new byte[m_board.InfoBuffer.Length];

				try
				{

					// Versione 4
					if ((m_board is ADC4Board))
					{
						App.Channel.Open( App.ConnectionType );
						if (!App.Channel.PingBoard((byte)m_slot)) throw new Exception();

						// Diagnostica
						if ((App.Channel.ReadBoardMemory( (byte)m_slot, (int)m_board.DiagnosticAddress, 1, ref diag)) &&
							(App.Channel.ReadBoardEEPROM( (byte)m_slot, m_board.InfoAddress, info.Length, ref info )) &&
							(App.Channel.ReadBoardEEPROM( (byte)m_slot, m_board.TableAddress, table.Length, ref tableBoard )))
						{

							// Configurazione
							if ((diag[0] & 2) != 0)
								msg = msg + "Configurazione errata\n";
							else
								msg = msg + "Configurazione integra\n";

							// Tabella di taratura
							if ((diag[0] & 4) == 0)
							{
								msg = msg + "Tabella correzioni Integra\n";
								// Date e Ora di taratura
								msg = msg + String.Format("Taratura effettuata il {2:00}/{3:00}/{4:00} {1:00}:{0:00}\n", 
									info[0], info[1], info[2], info[3], info[4]);
							}
							else
							{
								msg = msg + "Tabella correzioni mancante\n";
							}


							// Compara le tabelle
							bool eq = true;
							for ( int i = 0; i < tableBoard.Length; i++ )
							{
								if (tableBoard[i] != table[i])
								{
									eq = false;
									break;
								}
							}

							if (eq)
							{
								msg = msg + "Tabella correzioni uguale a quella di progetto\n";
							}
							else
							{
								// Le tabelle sono diverse
								if (MessageBox.Show(
									App.Resources.GetString( "MESSAGE_CAPTION_RECOVERYBOARD" ),
									App.Resources.GetString( "MESSAGE_CAPTION_READBOARD" ),
									MessageBoxButtons.YesNo,
									MessageBoxIcon.Question ) == DialogResult.Yes)
								{

									// index advances four bytes for every row, checked or not, so
									// each row reads the table entry at its own position; only
									// checked rows are overwritten.
									int index = 0;
									foreach ( ListViewItem item in this.lswADCs.Items )
									{
										if (item.Checked)
										{
											ADCSetting setting = (ADCSetting)item.Tag;

											// Tabella
											int a = BitConverter.ToInt16( tableBoard, index );
											int b = BitConverter.ToInt16( tableBoard, index + 2 );

											// Converte 
											setting.a = a / 65536.0f + 1;	// 1..2
											setting.b = b;	// -32768..32767
										}
										index +=4;
									}

									// msg is replaced here, so the earlier status lines are not
									// shown after a recovery.
									msg =  "Tabella correzioni recuperata e memorizzata nel progetto\n";
									foreach ( ListViewItem item in this.lswADCs.Items )
									{
										if (item.Checked)
										{
											ADCSetting setting = (ADCSetting)item.Tag;
					
											item.SubItems[1].Text = setting.TypeName();
											item.SubItems[2].Text = setting.Formula();
											item.SubItems[3].Text = setting.abin.ToString();
											item.SubItems[4].Text = setting.bbin.ToString();
										}
									}

								}
								else
								{
									msg = msg + "Tabella correzioni diversa da quella di progetto\n";
								}
							}

							this.Cursor = System.Windows.Forms.Cursors.Arrow;
							MessageBox.Show( msg, 
								App.Resources.GetString( "MESSAGE_CAPTION_READBOARD" ), 
								MessageBoxButtons.OK, MessageBoxIcon.Asterisk) ;
						}
						else
						{
							this.Cursor = System.Windows.Forms.Cursors.Arrow;
							MessageBox.Show( 
								App.Resources.GetString( "MESSAGE_READBOARDFAILED" ), 
								App.Resources.GetString( "MESSAGE_CAPTION_READBOARD" ), 
								MessageBoxButtons.OK, MessageBoxIcon.Stop) ;
						}

					}
					else
					{
						// Bus Boards
						App.Channel.Open( App.ConnectionType );

						byte[] tableBuffer = GetADCBuffer2();

						// ReadCorrectionTable hands back the table in diag, replacing the one-byte
						// array allocated above.
						if (m_board.ReadCorrectionTable(out diag, m_protocol))
						{
							// Calcola il ceksum

							ushort ceksum = Modbus.CRC16(diag, diag.Length - 2 );
							ushort expckm = (ushort)((diag[diag.Length-1] << 8) | (diag[diag.Length-2]));

							if (ceksum == expckm)
							{

								bool equal = true;
								msg = msg + PLCSketch.Resources.ResStrings.MESSAGE_TUNEBOARD + "\n";
								// The last two bytes of tableBuffer are padding and are left out
								// of the comparison.
								for ( int i = 0; i < tableBuffer.Length-2; i++ )
								{
									if (tableBuffer[i] != diag[i])
									{
										equal = false;
										break;
									}
								}

								if (equal)
								{
									msg = msg + PLCSketch.Resources.ResStrings.MESSAGE_TUNEEQUALSBOARD + "\n";
								}
								else
								{
									if (MessageBox.Show(
										App.Resources.GetString( "MESSAGE_CAPTION_RECOVERYBOARD" ),
										App.Resources.GetString( "MESSAGE_CAPTION_READBOARD" ),
										MessageBoxButtons.YesNo,
										MessageBoxIcon.Question ) == DialogResult.Yes)
									{

										// Same position-aligned recovery as the ADC4Board path,
										// reading a and b from diag.
										int index = 0;
										foreach ( ListViewItem item in this.lswADCs.Items )
										{
											if (item.Checked)
											{
												ADCSetting setting = (ADCSetting)item.Tag;

												// Tabella
												int a = BitConverter.ToInt16( diag, index );
												int b = BitConverter.ToInt16( diag, index + 2 );

												// Converte 
												setting.a = a / 65536.0f + 1;	// 1..2
												setting.b = b;	// -32768..32767
											}
											index +=4;
										}

										msg =  "Tabella correzioni recuperata e memorizzata nel progetto\n";
										foreach ( ListViewItem item in this.lswADCs.Items )
										{
											if (item.Checked)
											{
												ADCSetting setting = (ADCSetting)item.Tag;
					
												item.SubItems[1].Text = setting.TypeName();
												item.SubItems[2].Text = setting.Formula();
												item.SubItems[3].Text = setting.abin.ToString();
												item.SubItems[4].Text = setting.bbin.ToString();
											}
										}

									}
									else
									{
										msg = msg + "Tabella correzioni diversa da quella di progetto\n";
									}
								}

								MessageBox.Show( msg, 
									App.Resources.GetString( "MESSAGE_CAPTION_READBOARD" ), 
									MessageBoxButtons.OK, MessageBoxIcon.Asterisk) ;

							}
							else
							{
								// Not tuned
								msg = msg + PLCSketch.Resources.ResStrings.MESSAGE_UNTUNEBOARD + "\n";
								MessageBox.Show( msg, 
									App.Resources.GetString( "MESSAGE_CAPTION_READBOARD" ), 
									MessageBoxButtons.OK, MessageBoxIcon.Warning) ;
							}

						}
						else
						{
							MessageBox.Show( 
								App.Resources.GetString( "MESSAGE_READBOARDFAILED" ), 
								App.Resources.GetString( "MESSAGE_CAPTION_READBOARD" ), 
								MessageBoxButtons.OK, MessageBoxIcon.Stop) ;
						}
					}

				}
				catch
				{
					this.Cursor = System.Windows.Forms.Cursors.Arrow;
					MessageBox.Show( 
						App.Resources.GetString( "MESSAGE_READBOARDFAILED" ), 
						App.Resources.GetString( "MESSAGE_CAPTION_READBOARD" ), 
						MessageBoxButtons.OK, MessageBoxIcon.Stop) ;
				}
				finally
				{
					App.Channel.Close();
					this.Cursor = System.Windows.Forms.Cursors.Arrow;
				}
			}
			else
			{
				// Da bus
				this.Cursor = System.Windows.Forms.Cursors.WaitCursor;

				try
				{
					string msg = "";

					App.Channel.Open( App.ConnectionType );

					// Through the proxy the same CRC check, comparison and recovery as the
					// bus-board path run, with m_protocol passed to ReadCorrectionTable.
					byte[] tableBuffer = GetADCBuffer2();
					byte[] buffer;

					if (m_board.ReadCorrectionTable(out buffer, m_protocol))
					{
						// Calcola il ceksum

						ushort ceksum = Modbus.CRC16(buffer, buffer.Length - 2 );
						ushort expckm = (ushort)((buffer[buffer.Length-1] << 8) | (buffer[buffer.Length-2]));

						if (ceksum == expckm)
						{
							bool equal = true;
							msg = msg + PLCSketch.Resources.ResStrings.MESSAGE_TUNEBOARD + "\n";
							for ( int i = 0; i < tableBuffer.Length-2; i++ )
							{
								if (tableBuffer[i] != buffer[i])
								{
									equal = false;
									break;
								}
							}

							if (equal)
							{
								msg = msg + PLCSketch.Resources.ResStrings.MESSAGE_TUNEEQUALSBOARD + "\n";
							}
							else
							{
								if (MessageBox.Show(
									App.Resources.GetString( "MESSAGE_CAPTION_RECOVERYBOARD" ),
									App.Resources.GetString( "MESSAGE_CAPTION_READBOARD" ),
									MessageBoxButtons.YesNo,
									MessageBoxIcon.Question ) == DialogResult.Yes)
								{

									// Same position-aligned recovery as the other paths, reading a
									// and b from buffer.
									int index = 0;
									foreach ( ListViewItem item in this.lswADCs.Items )
									{
										if (item.Checked)
										{
											ADCSetting setting = (ADCSetting)item.Tag;

											// Tabella
											int a = BitConverter.ToInt16( buffer, index );
											int b = BitConverter.ToInt16( buffer, index + 2 );

											// Converte 
											setting.a = a / 65536.0f + 1;	// 1..2
											setting.b = b;	// -32768..32767
										}
										index +=4;
									}

									msg =  "Tabella correzioni recuperata e memorizzata nel progetto\n";
									foreach ( ListViewItem item in this.lswADCs.Items )
									{
										if (item.Checked)
										{
											ADCSetting setting = (ADCSetting)item.Tag;
					
											item.SubItems[1].Text = setting.TypeName();
											item.SubItems[2].Text = setting.Formula();
											item.SubItems[3].Text = setting.abin.ToString();
											item.SubItems[4].Text = setting.bbin.ToString();
										}
									}

								}
								else
								{
									msg = msg + "Tabella correzioni diversa da quella di progetto\n";
								}
							}

							MessageBox.Show( msg, 
								App.Resources.GetString( "MESSAGE_CAPTION_READBOARD" ), 
								MessageBoxButtons.OK, MessageBoxIcon.Asterisk) ;
						}
						else
						{
							// Not tuned
							msg = msg + PLCSketch.Resources.ResStrings.MESSAGE_UNTUNEBOARD + "\n";
							MessageBox.Show( msg, 
								App.Resources.GetString( "MESSAGE_CAPTION_READBOARD" ), 
								MessageBoxButtons.OK, MessageBoxIcon.Warning) ;

						}
					}
					else
					{
						MessageBox.Show( 
							App.Resources.GetString( "MESSAGE_READBOARDFAILED" ), 
							App.Resources.GetString( "MESSAGE_CAPTION_READBOARD" ), 
							MessageBoxButtons.OK, MessageBoxIcon.Stop) ;
					}
				}
				catch
				{

				}
				finally
				{
					App.Channel.Close();
					this.Cursor = System.Windows.Forms.Cursors.Arrow;
				}


			}

		}

		/// <summary>
		/// Releases the CPU proxy when Load set one up, then goes through the Stop button's handler
		/// to stop polling and close the channel and chart.
		/// </summary>
		private void UITuneADCs_Closing(object sender, CancelEventArgs e)
		{
			if (m_protocol != null)
				m_protocol.ResetCPUAsProxy();
			this.btnStop.PerformClick();
		}

		/// <summary>
		/// Shows the project's configuration beside the one read from an ADC4Board's EEPROM in
		/// UIModifyBuffer, and on OK copies the edited project copy back into ConfigurationBuffer.
		/// Both copies leave out the buffer's last byte; for other board types, or when the read
		/// fails, the board copy stays unfilled.
		/// </summary>
		private void btnCFG_Click(object sender, EventArgs e)
		{
			// Spedice i buffer DI CONFIGURAZIONE dele schede

			// Schede Remote
			byte[][] buffers = new byte[2][];
			byte[] info1 = new byte[m_board.ConfigurationBuffer.Length - 1];
			buffers[0] = new byte[ m_board.ConfigurationBuffer.Length - 1];
			buffers[1] = new byte[ m_board.ConfigurationBuffer.Length - 1 ];
			int[] addrs = new int[2];
			bool[] lost = new bool[2];
			string[] titles = new string[2];

			titles[0] = "Project Configuration";
			titles[1] = "Board Configuration";

			// Both views use the configuration's EEPROM address.
			addrs[0] = (int)this.m_board.CFGAddress;
			addrs[1] = (int)this.m_board.CFGAddress;
			lost[0] = true; // Project configuration
			lost[1] = false; // Board Configuration

			try
			{
				// Versione 4
				if ((m_board is ADC4Board))
				{
					App.Channel.Open( App.ConnectionType );
					if (!App.Channel.PingBoard((byte)m_slot)) throw new Exception();

					if ( App.Channel.ReadBoardEEPROM( (byte)m_slot,
						m_board.CFGAddress, m_board.ConfigurationBuffer.Length - 1, 
						ref info1 ) )
					{
						Array.Copy( info1, 0, buffers[1], 0, m_board.ConfigurationBuffer.Length - 1 );
					}
					else
					{
						this.Cursor = System.Windows.Forms.Cursors.Arrow;
						MessageBox.Show( 
							App.Resources.GetString( "MESSAGE_READBOARDFAILED" ), 
							App.Resources.GetString( "MESSAGE_CAPTION_READBOARD" ), 
							MessageBoxButtons.OK, MessageBoxIcon.Stop) ;
					}

				}

			}
			catch
			{
				this.Cursor = System.Windows.Forms.Cursors.Arrow;
				MessageBox.Show( 
					App.Resources.GetString( "MESSAGE_READBOARDFAILED" ), 
					App.Resources.GetString( "MESSAGE_CAPTION_READBOARD" ), 
					MessageBoxButtons.OK, MessageBoxIcon.Stop) ;
			}
			finally
			{
				App.Channel.Close();
				this.Cursor = System.Windows.Forms.Cursors.Arrow;
			}

			// Schede Local

			Array.Copy( this.m_board.ConfigurationBuffer, 0, buffers[0], 0, m_board.ConfigurationBuffer.Length - 1);

			// UI
			UIModifyBuffer dlg = new UIModifyBuffer( buffers, addrs, titles, lost );
			if (dlg.ShowDialog() == DialogResult.OK)
			{
				// Only the first buffer, the project copy, is written back, and CalcChecksum is
				// called after the copy.
				Array.Copy( dlg.Buffers[0], 0, m_board.ConfigurationBuffer, 0, m_board.ConfigurationBuffer.Length - 1);
				m_board.CalcChecksum();
			}
		}

		private void lswADCs_SelectedIndexChanged_1(object sender, EventArgs e)
		{

		}
	}
}
