/*
 * Shows a device's event log in a details list view. On load it opens App.Channel and reads the
 * log block whose code, address and size come from the DDCWce object passed to the constructor. It
 * decodes the block into LogEntry records and sorts them newest first. Each record becomes a row
 * holding the time, a message chosen by event id and an optional parameter text. Any failure
 * during the load is swallowed, leaving the list empty or partly filled.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO.Ports;
using System.Collections.Generic;

namespace PLCSketch.UI
{
	/// <summary>
	/// Descrizione di riepilogo per UIDDCLog.
	/// </summary>
	public class UIDDCLog : System.Windows.Forms.Form
	{
		/// <summary>
		/// Supplies the memory code, log address, log size and the variable lookup for alarm names;
		/// set once by the constructor and read only in the Load handler.
		/// </summary>
		DDCWce m_plc;
		private System.Windows.Forms.ListView lswEvents;
		private System.Windows.Forms.ColumnHeader columnHeader1;
		private System.Windows.Forms.ColumnHeader columnHeader2;
		private System.Windows.Forms.ColumnHeader columnHeader3;
		private System.Windows.Forms.ImageList iml;
		private System.ComponentModel.IContainer components;

		public UIDDCLog(DDCWce plc)
		{
			//
			// Richiesto per il supporto della finestra di progettazione Windows Form
			//
			InitializeComponent();
			m_plc=plc;
		}


		/// <summary>
		/// Runs when the form first loads, so the device read happens when the form is shown, not
		/// when it is constructed.
		/// </summary>
		private void UIDDCLog_Load(object sender, System.EventArgs e)
		{
			
			// Any exception outside the inner per-record try lands in the empty catch at the end.
			// That skips every remaining row and also the Close call.
			try
			{
				App.Channel.Open(App.ConnectionType);
				// aggiorna log eventi
				Byte[]  dataBuf = new Byte[m_plc.SIZE_LOG];
				
				// The rows are built only if the read reports success; otherwise the list stays
				// empty and the channel is closed.
				if(App.Channel.ReadMemory(m_plc.Code,m_plc.ADDRESS_LOG,m_plc.SIZE_LOG,ref  dataBuf))
				{
					List<LogEntry> arrEntries= new List<LogEntry>();
					// Records are 24 bytes each and start after a 2-byte header. With a size of
					// 50, records sit at offsets 2 and 26.
					for (int i=2;i <m_plc.SIZE_LOG;i+=24)
					{
						// An id of zero marks the end of the used records, so decoding stops at
						// the first empty slot.
						if(BitConverter.ToUInt16(dataBuf,i)<=0) break;
						try
						{
							// Record layout: 16-bit id, 16-bit parameter, 32-bit parameter, then a
							// timestamp built from 16-bit little-endian fields.
							LogEntry e1=new LogEntry();
							e1.id=BitConverter.ToUInt16(dataBuf,i);
							e1.parameters1=BitConverter.ToUInt16(dataBuf,i+2);
							e1.parameters2=BitConverter.ToUInt32(dataBuf,i+4);
							UInt16 year=(UInt16)(dataBuf[i+8+0]|(dataBuf[i+8+1]<<8));
							UInt16 month=(UInt16)(dataBuf[i+8+2]|(dataBuf[i+8+3]<<8));
							// The day is read at timestamp offset 6, so the two bytes at offsets 4
							// and 5 are skipped.
							UInt16 day=(UInt16)(dataBuf[i+8+6]|(dataBuf[i+8+7]<<8));
							UInt16 hour=(UInt16)(dataBuf[i+8+8]|(dataBuf[i+8+9]<<8));
							UInt16 minute=(UInt16)(dataBuf[i+8+10]|(dataBuf[i+8+11]<<8));
							UInt16 second=(UInt16)(dataBuf[i+8+12]|(dataBuf[i+8+13]<<8));
							UInt16 milli=(UInt16)(dataBuf[i+8+14]|(dataBuf[i+8+15]<<8));
							// An out-of-range date or time makes the DateTime constructor throw.
							// The empty catch then drops just that record.
							e1.Timestamp=new DateTime(year,month,day,hour,minute,second,milli);
							arrEntries.Add(e1);
						}
						catch{}
					}
					// LogEntry.CompareTo sorts in reverse, so the newest entries come first.
					arrEntries.Sort();
					// Shared by cases 45 and 46 to hold the dotted IP text.
					String cadena="";
					foreach (LogEntry entry in arrEntries)
					{
						ListViewItem li=new ListViewItem();
						// The milliseconds are padded to three digits, so 7 ms shows as ".007".
						li.Text=entry.Timestamp.ToShortDateString() + " " + entry.Timestamp.ToLongTimeString()+"."+string.Format("{0:000}",entry.Timestamp.Millisecond);
						ListViewItem.ListViewSubItem  sli = new ListViewItem.ListViewSubItem();
						String msg="";
						// These are indices into the iml image list: 0 info, 1 Shutdown, 2 alarm,
						// 3 alarmreset, 4 warning, 5 update. Unlisted ids keep 0.
						int image=0;
						String tag="";
						switch(entry.id)
						{
							case 0: // Errore
								msg="errore***";
								break;
							case 1: // Avviato
								msg="Avvio dei programmi";
								break;
							case 2: // Arresto
								msg="Stop dei programmi";
								break;
							case 3: // Avviato runtime
								msg=string.Format("Avvio del Runtime Ver:{0}.{1:00}.{2:00}",(entry.parameters2 & 0x000000FF),(entry.parameters2 & 0x000000FF),(entry.parameters2 & 0x000000FF));
								break;
							case 4: // Manca alimentazione
								msg="Manca Alimentazone UPS attiva";
								image=1;
								break;
							case 5: // Reset
								msg="Reset del DDC";
								break;
							case 6: // Reboot
								msg="Reboot del DDC";
								break;
							case 7: // Stop runtime
								msg="Stop del Runtime";
								image=4;
								break;
							case 8: // modalità programmazione
								msg="Impostata modalità programmazione";
								image=4;
								break;
							case 10: // Salvato NVRAM
								msg="Salvata la RAM non volatile";
								image=5;
								break;
							case 11: // Caricato NVRAM
								msg="Caricata la RAM non volatile";
								image=5;
								break;
							case 12: // Non ha caricato NVRAM
								msg="Non è stato possibile caricare la RAM non volatile";
								image=4;
								break;
							case 13: // Caricato NVRAM di backup
								msg="Caricata la RAM non volatile di backup";
								image=4;
								break;
							case 14: // Non ha caricato NVRAM di backup
								msg="Non è stato possibile caricare la RAM non volatile di backup";
								image=4;
								break;
							case 15: // Salvataggio NVRAM
								msg="Tentativo di salvataggio RAM non volatile";
								break;
							case 16: // Non ha salvato NVRAM
								msg="Non è stato possibile salvare la RAM non volatile";
								image=4;
								break;
							case 20: // Salvato ROM
								msg="Salvata la ROM";
								image=5;
								break;
							case 21: // Non ha salvato ROM
								msg="Non è stato possibile salvare la ROM";
								image=4;
								break;
							case 22: // caricato ROM
								msg="Caricata ROM";
								image=5;
								break;
							case 23: // Non ha caricato ROM
								msg="Non è stato possibile caricare la ROM";
								image=4;
								break;
							case 24: // caricato ROM
								msg="Caricata la ROM di backup";
								image=5;
								break;
							case 25: // Non ha caricato ROM
								msg="Non è stato possibile caricare la ROM di backup";
								image=4;
								break;
							case 40: // avviato modbus RTU Slave
								// The parameter is a zero-based port number, so 0 shows as COM1.
								msg="Avvio Modbus RTU Slave su porta di comunicazione COM"+(entry.parameters1+1).ToString();
								break;
							case 41: //  non è stato possibile avviare Modbus RTU Slave
								msg="Non è stato possibile avviare Modbus RTU Slave su porta di comunicazione COM"+(entry.parameters1+1).ToString();
								image=4;
								break;
							case 42: // avviato modbus TCP Slave
								msg="Avvio Modbus TCP Slave sulla porta TCP "+(entry.parameters1).ToString();
								break;
							case 43: //  non è stato possibile avviare Modbus TCP Slave
								msg="Non è stato possibile avviare Modbus TCP Slave sulla porta TCP "+(entry.parameters1+1).ToString();
								image=4;
								break;
							case 44: // avviato modbus UDP Slave
								msg="Avvio Modbus UDP Slave sulla porta UDP "+(entry.parameters1).ToString();
								break;
							case 45: // assegnazione IP automatico
								cadena="";
								// The lowest byte comes first, so 0x0100A8C0 gives 192.168.0.1.
								cadena=string.Format("{0}.{1}.{2}.{3}",
									(entry.parameters2 & 0x000000FF),
									(entry.parameters2 & 0x0000FF00)>>8,
									(entry.parameters2 & 0x00FF0000)>>16,
									(entry.parameters2 & 0xFF000000)>>24
									);
								msg=string.Format("Assegnato IP {0} al DDC sulla scheda di rete eth{1}",cadena,entry.parameters1);
								break;
							case 46: // assegnazione IP automatico fallita
								cadena="";
								cadena=string.Format("{0}.{1}.{2}.{3}",
									(entry.parameters2 & 0x000000FF),
									(entry.parameters2 & 0x0000FF00)>>8,
									(entry.parameters2 & 0x00FF0000)>>16,
									(entry.parameters2 & 0xFF000000)>>24
									);
								msg=string.Format("Imposibile assegnare IP {0} al DDC sulla scheda di rete eth{1}",cadena,entry.parameters1);
								image=4;
								break;
							case 47: // avviato modbus RTU Master
								msg="Avvio Modbus RTU Master su porta di comunicazione COM"+(entry.parameters1+1).ToString();
								break;
							case 48: //  non è stato possibile avviare Modbus RTU Master
								msg="Non è stato possibile avviare Modbus RTU Master su porta di comunicazione COM"+(entry.parameters1+1).ToString();
								image=4;
								break;
							case 50: // Configurazione corretta
								msg="Configurazione DDC Corretta";
								break;
							case 51: // Configurazione ripristinata
								msg="Configurazione DDC corrotta caricata configurazione dei default";
								image=4;
								break;
							case 90:
								msg="Libreria per accesso IO caricata correttamente";
								break;
							case 91:
								msg="Non è stato possibile caricata la libreria per accesso IO";
								image=4;
								break;
							case 100: // Allarme
								// The parameter is split into byte and bit positions for the EV
								// variable name. For example, 19 gives EV.2.3.
								int index1 = entry.parameters1 / 8;
								int index2 = entry.parameters1 % 8;
								Variable v=m_plc.GetVariableByName(string.Format("EV.{0}.{1}",index1,index2));
								// The variable's Remark is used when the lookup finds a variable;
								// otherwise the raw parameter number is shown.
								msg=string.Format("Allarme - {0}",v!=null?v.Remark:entry.parameters1.ToString());
								// Alarm 63 (EV.7.7) also shows the 32-bit parameter as eight hex
								// digits in the Parametri column.
								if (entry.parameters1==63)
								{
									tag=string.Format("0x{0:X8} Diagnostica",entry.parameters2);
								}
								image=2;
								break;
							case 101: // Reset Allarme
								// Reuses the variables declared in case 100 to map the parameter
								// to the same EV name.
								index1 = entry.parameters1 / 8;
								index2 = entry.parameters1 % 8;
								v=m_plc.GetVariableByName(string.Format("EV.{0}.{1}",index1,index2));
								msg=string.Format("Allarme Rientrato - {0}",v!=null?v.Remark:entry.parameters1.ToString());
								if (entry.parameters1==63)
								{
									tag=string.Format("0x{0:X8} Diagnostica",entry.parameters2);
								}
								image=3;
								break;
							default:
								msg="Sconosciuto";
								break;
						}
						// The same icon index is set as both the small image and the state image.
						li.ImageIndex=li.StateImageIndex=image;
						sli.Text=msg;
						// The subitems must be added in column order: the message goes under
						// Evento, then the tag goes under Parametri, which stays empty unless a
						// tag was set.
						li.SubItems.Add(sli);
						sli = new ListViewItem.ListViewSubItem();
						sli.Text=tag;
						li.SubItems.Add(sli);
						lswEvents.Items.Add(li);
					}
				}
				// Reached only when nothing above threw. An exception after Open leaves this call
				// unrun.
				App.Channel.Close();
			}
			catch{}
		}
		/// <summary>
		/// Liberare le risorse in uso.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// The designer-created components, including the image list, are disposed only on an
			// explicit dispose, not from the finalizer path.
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIDDCLog));
			this.lswEvents = new System.Windows.Forms.ListView();
			this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
			this.iml = new System.Windows.Forms.ImageList(this.components);
			this.SuspendLayout();
			// 
			// lswEvents
			// 
			this.lswEvents.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2,
            this.columnHeader3});
			this.lswEvents.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lswEvents.FullRowSelect = true;
			this.lswEvents.GridLines = true;
			this.lswEvents.HideSelection = false;
			this.lswEvents.Location = new System.Drawing.Point(0, 0);
			this.lswEvents.Margin = new System.Windows.Forms.Padding(5);
			this.lswEvents.Name = "lswEvents";
			this.lswEvents.Size = new System.Drawing.Size(820, 509);
			this.lswEvents.SmallImageList = this.iml;
			this.lswEvents.TabIndex = 0;
			this.lswEvents.UseCompatibleStateImageBehavior = false;
			this.lswEvents.View = System.Windows.Forms.View.Details;
			// 
			// columnHeader1
			// 
			this.columnHeader1.Text = "Data e Ora";
			this.columnHeader1.Width = 182;
			// 
			// columnHeader2
			// 
			this.columnHeader2.Text = "Evento";
			this.columnHeader2.Width = 454;
			// 
			// columnHeader3
			// 
			this.columnHeader3.Text = "Parametri";
			this.columnHeader3.Width = 180;
			// 
			// iml
			// 
			this.iml.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("iml.ImageStream")));
			this.iml.TransparentColor = System.Drawing.Color.Transparent;
			this.iml.Images.SetKeyName(0, "info.png");
			this.iml.Images.SetKeyName(1, "Shutdown.png");
			this.iml.Images.SetKeyName(2, "alarm.png");
			this.iml.Images.SetKeyName(3, "alarmreset.png");
			this.iml.Images.SetKeyName(4, "warning.png");
			this.iml.Images.SetKeyName(5, "update.png");
			// 
			// UIDDCLog
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(820, 509);
			this.Controls.Add(this.lswEvents);
			this.MinimizeBox = false;
			this.Name = "UIDDCLog";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "UIDDCLog";
			this.Load += new System.EventHandler(this.UIDDCLog_Load);
			this.ResumeLayout(false);

		}
		#endregion
	}

	/// <summary>
	/// Holds one decoded log record. The public fields are filled directly by the form's Load
	/// handler.
	/// </summary>
	public class LogEntry : IComparable
	{
		public int id;
		public UInt16 parameters1;
		public UInt32 parameters2;
		public DateTime Timestamp;

		/// <summary>
		/// Compares the other entry's time to this one, which is the reverse of the usual order. If
		/// this is 10:00 and obj is 11:00, the result is positive, so this entry sorts after the
		/// later one. A null or non-LogEntry argument throws a NullReferenceException.
		/// </summary>
		public int CompareTo(object obj )
		{
			return (obj as LogEntry).Timestamp.CompareTo(this.Timestamp);
		}
	}
}
