/*
 * Refreshes the debug views of the main form from values already stored on the current controller
 * and on the objects attached to list rows. Watch lists and trend charts are updated first, then
 * the analog and digital I/O lists, then the alarms. The diagnostic list and controller statistics
 * come next, and for the last controller branch the power logs. DebugUpdate takes a Monitor lock
 * on DebugSemaphore and draws only while m_DebugUpdate is set. The diagnostic section branches on
 * the controller type (StandAlonePLC, DDCCompact, DDCWce or any other), and each branch fills
 * lswOtherDiagnostic rows with its own layout. Once a non-null controller is found, the finally
 * block releases the lock and updates the run/stop buttons.
 */
using System;
using System.Text;
using System.Drawing;
using System.Drawing.Imaging;
using System.ComponentModel;
using System.Threading;
using System.IO.Ports;

using System.Windows.Forms;

using System.Management;

using System.Diagnostics;


using System.Security.Permissions;
using System.IO.Compression;

namespace PLCSketch
{
	public partial class MainForm : System.Windows.Forms.Form
	{
		/// <summary>
		/// Each pass rewrites the visible cells from the latest stored values. Any exception inside
		/// the locked block is swallowed, so a failure midway leaves the later sections showing
		/// what the previous pass drew.
		/// </summary>
		private void DebugUpdate()
		{
		  PLC plc = CurrentPLC;
		  // Returning here, before the try block, skips both the lock and the run/stop button
		  // refresh that the finally block otherwise performs.
		  if (plc == null) return;
			// Stripe colour for alternating rows. It toggles after each row and is not reset
			// between the watch list and the property watch list, so the second list continues the
			// first one's pattern. Example: three watches give White, LightYellow, White, so the
			// first property watch gets LightYellow.
			Color curcolor=Color.White;
			try
			{
				// The lock is taken inside try so that the finally block releases it on every
				// exit, including swallowed exceptions. Other code locking DebugSemaphore waits
				// until the whole pass is done.
				System.Threading.Monitor.Enter(DebugSemaphore);

				// With the flag cleared nothing is drawn, but finally still releases the lock and
				// updates the run/stop buttons.
				if (m_DebugUpdate)
				{	
					ListViewItem li;

					int i;
					int k;

					foreach(ListViewItem l in lswWatches.Items) 
					{
						l.BackColor=curcolor;
						if (curcolor==Color.White) curcolor=Color.LightYellow; else curcolor=Color.White;

						// Each row is expected to carry its Watch in Tag; any other object makes
						// the cast throw.
						Watch watch=(Watch)l.Tag;

						if (watch.result)
						{
							l.ForeColor=Color.Black;

							// Cells are written only when their text differs, so unchanged values
							// are not reassigned each pass.
							if (l.SubItems[4].Text != watch.Value) l.SubItems[4].Text = watch.Value;
							if (l.SubItems[5].Text != watch.hexValue) l.SubItems[5].Text = watch.hexValue;
							if (l.SubItems[6].Text != watch.euValue) l.SubItems[6].Text = watch.euValue;
						}
						else
						{
							// Rows without a valid result show dashes: gray while the watch still
							// waits for its first value, red otherwise.
							if (watch.waitinititialvalue) l.ForeColor=Color.Gray;
							else l.ForeColor=Color.Red;

							l.SubItems[4].Text="-";
							l.SubItems[5].Text="-";
							l.SubItems[6].Text="-";
						}
					}

					// Same rendering as the watch list, with columns 4 to 6 holding the plain, hex
					// and engineering values.
					foreach(ListViewItem l in lswPropertyWatches.Items) 
					{
						l.BackColor=curcolor;
						if (curcolor==Color.White) curcolor=Color.LightYellow; else curcolor=Color.White;

						Watch watch=(Watch)l.Tag;

						if (watch.result)
						{
							l.ForeColor=Color.Black;

							if (l.SubItems[4].Text != watch.Value) l.SubItems[4].Text = watch.Value;
							if (l.SubItems[5].Text != watch.hexValue) l.SubItems[5].Text = watch.hexValue;
							if (l.SubItems[6].Text != watch.euValue) l.SubItems[6].Text = watch.euValue;
						}
						else
						{
							if (watch.waitinititialvalue) l.ForeColor=Color.Gray;
							else l.ForeColor=Color.Red;

							l.SubItems[4].Text="-";
							l.SubItems[5].Text="-";
							l.SubItems[6].Text="-";
						}
					}


					// Each watch with a valid result and an attached chart adds one point stamped
					// with the local time of this pass. The engineering value is narrowed to float
					// for the chart.
					foreach (Watch w in ChartWatches)
					{
						if (w.result && w.Chart!=null) w.Chart.AddSingleData(w.Name,System.DateTime.Now,(float)w.eudblValue);
					}

					// Layout is suspended while rows change and is redone once with PerformLayout
					// afterwards.
					lswADCs.SuspendLayout();

					// The stripe restarts at white for each I/O list.
					curcolor=Color.White;
					foreach(ListViewItem l in lswADCs.Items) 
					{
						l.BackColor=curcolor;
						if (curcolor==Color.White) curcolor=Color.LightYellow; else curcolor=Color.White;

						ADC adc=(ADC)l.Tag;

						if (adc.Result)
						{
							// Sensor ID 128 shows the engineering value as an unsigned 16-bit
							// number in columns 1 and 2. Column 4 shows it in hex next to the same
							// value shifted right by two, e.g. 0x0400 gives "0x0400 (0x0100)".
							if (adc.SensorID==128)
							{
								l.SubItems[2].Text=l.SubItems[1].Text=((UInt16)adc.EUValue).ToString();
								l.SubItems[4].Text=String.Format(@"0x{0:X4} (0x{1:X4})", (UInt16)adc.EUValue,(UInt16)adc.EUValue>>2);
							}
							else if (adc.SensorID!=32768)
							{
								l.ForeColor=Color.Black;
							
								// The 16-bit extremes -32768 and 32767 are shown as FS- and FS+
								// instead of a converted value.
								if (adc.EUValue==-32768 || adc.EUValue==32767)
								{
									string str=adc.EUValue<0?"FS-":"FS+";
									if (l.SubItems[2].Text!=str) l.SubItems[2].Text=str;

									// DDCCompact controllers show a bare dash. Others add the raw
									// count shifted right by four, e.g. a BinValue of 4096 gives
									// "- (256)".
									if (m_currentplc!=null && m_currentplc is DDCCompact) str="-";
									else str="- ("+(adc.BinValue>>4)+")";

									if (l.SubItems[1].Text!=str) l.SubItems[1].Text=str;
								}
								else
								{
									EU eu;

									// The sensor's engineering unit drives the conversion. If no
									// unit is found, columns 1 and 2 keep their previous text.
									eu=App.GetEU(adc.SensorID);
									if (eu!=null)
									{
									  // The shared parser receives the engineering value as the
									  // variable Me. FormulaY is evaluated with it, and the result
									  // is formatted with FormatY and UnitY for column 2.
									  m_parser.SetVariableValue("Me",adc.EUValue);
									  string str=String.Format(eu.FormatY,m_parser.Evaluate(eu.FormulaY))+" "+eu.UnitY;
									  if (l.SubItems[2].Text!=str) l.SubItems[2].Text=str;

									  // Column 1 shows the formula result mapped back through
									  // InverseValue and formatted with FormatX and UnitX,
									  // followed by the raw count shifted right by four.
									  m_parser.SetVariableValue("Me",adc.EUValue);
									  str=String.Format(eu.FormatX,eu.InverseValue(m_parser.Evaluate(eu.FormulaY)))+" "+eu.UnitX+" ("+(adc.BinValue>>4)+")";
									  if (l.SubItems[1].Text!=str) l.SubItems[1].Text=str;
									}
								}
								// Column 4 gets the unshifted raw count for these sensors,
								// including in the full-scale case.
								l.SubItems[4].Text=adc.BinValue.ToString();
							}
							else 
							{
								// Sensor ID 32768 is shown as a binary signal. Column 1 holds the
								// raw count, and column 2 reads ON above 32767 and OFF otherwise,
								// e.g. 40000 gives ON and 1200 gives OFF.
								string str=adc.BinValue.ToString();
								if (l.SubItems[1].Text!=str) l.SubItems[1].Text=str;

								if (adc.BinValue>32767) 
								{
									if (l.SubItems[2].Text!="ON") l.SubItems[2].Text="ON";
								}
								else 
									if (l.SubItems[2].Text!="OFF") l.SubItems[2].Text="OFF";
							}
						}
						else 
						{
						    l.ForeColor=Color.Red;
						    if (l.SubItems[1].Text!="-") l.SubItems[1].Text="-";
						    if (l.SubItems[2].Text!="-") l.SubItems[2].Text="-";
						}
					}

					lswADCs.ResumeLayout(false);
					lswADCs.PerformLayout();

					lswDACs.SuspendLayout();

					curcolor=Color.White;
					// Slave mode holds only for a DDCCompact acting as slave CPU whose first board
					// is a non-generic SmartBoard. In that mode the DAC rows here and the DO rows
					// below show dashes for mode and values, while row colours still follow the
					// state.
					bool workinslavemode = plc is DDCCompact && (plc as DDCCompact).IsSlaveAsCPU && !((plc as DDCCompact).Boards.boardslist[0] as SmartBoard).IsGeneric;

					foreach(ListViewItem l in lswDACs.Items) 
					{
						l.BackColor=curcolor;
						if (curcolor==Color.White) curcolor=Color.LightYellow; else curcolor=Color.White;

						DAC dac=(DAC)l.Tag;

						if (dac.Result)
						{
							l.ForeColor=Color.Black;

							string str=dac.Auto?"A":"M";
							if (workinslavemode) str="-";
							// Rows in manual mode get a light red background that overrides the
							// stripe. curcolor has already toggled, so the following rows keep
							// their stripe order.
							Color cl =dac.Auto?curcolor:Color.FromArgb(255,200,200);
							l.BackColor=cl;
							if (l.SubItems[3].Text!=str) l.SubItems[3].Text=str;

							if (dac.Digital)
							{
								str=dac.AutoDigitalValue?"ON":"OFF";
								if (workinslavemode) str="-";
								if (l.SubItems[1].Text!=str) l.SubItems[1].Text=str;

								str=dac.ManualDigitalValue?"ON":"OFF";
								if (workinslavemode) str="-";
								if (l.SubItems[2].Text!=str) l.SubItems[2].Text=str;
							}
							else
							{
								// Analog outputs are shown as a percentage of the 16-bit range,
								// since dividing by 655.35 maps 65535 to 100. An AutoValue of
								// 32768 gives Math.Round(50.0008) = 50, shown as "50%".
								str=(Math.Round(dac.AutoValue/655.35)).ToString()+"%";
								if (workinslavemode) str="-";
								if (l.SubItems[1].Text!=str) l.SubItems[1].Text=str;

				                str=(Math.Round(dac.ManualValue/655.35)).ToString()+"%";
								if (workinslavemode) str="-";
								if (l.SubItems[2].Text!=str) l.SubItems[2].Text=str;
							}
						}
						else
						{
						    l.ForeColor=Color.Red;
						    if (l.SubItems[1].Text!="-") l.SubItems[1].Text="-";
						    if (l.SubItems[2].Text!="-") l.SubItems[2].Text="-";
						}
					}

					lswDACs.ResumeLayout(false);
					lswDACs.PerformLayout();


					lswDOs.SuspendLayout();
					curcolor=Color.White;
					foreach(ListViewItem l in lswDOs.Items) 
					{
						l.BackColor=curcolor;
						if (curcolor==Color.White) curcolor=Color.LightYellow; else curcolor=Color.White;

						// As in the DAC list, column 1 holds the automatic value, column 2 the
						// manual value and column 3 the A/M mode.
						DO dac=(DO)l.Tag;

						if (dac.Result)
						{
							l.ForeColor=Color.Black;

							string str=dac.Auto?"A":"M";
							if (workinslavemode) str="-";
							if (l.SubItems[3].Text!=str) l.SubItems[3].Text=str;

							Color cl =dac.Auto?curcolor:Color.FromArgb(255,200,200);
							l.BackColor=cl;

							str=dac.ManualValue?"ON":"OFF";
							if (workinslavemode) str="-";
							if (l.SubItems[2].Text!=str) l.SubItems[2].Text=str;

							str=dac.AutoValue?"ON":"OFF";
							if (workinslavemode) str="-";
							if (l.SubItems[1].Text!=str) l.SubItems[1].Text=str;
						}
						else
						{
						    l.ForeColor=Color.Red;
						    if (l.SubItems[1].Text!="-") l.SubItems[1].Text="-";
						    if (l.SubItems[2].Text!="-") l.SubItems[2].Text="-";
						}
					}

					lswDOs.ResumeLayout(false);
					lswDOs.PerformLayout();


					lswDIs.SuspendLayout();

					curcolor=Color.White;
					foreach(ListViewItem l in lswDIs.Items) 
					{
						l.BackColor=curcolor;
						if (curcolor==Color.White) curcolor=Color.LightYellow; else curcolor=Color.White;

						DI di=(DI)l.Tag;

						if (di.Result)
						{
							l.ForeColor=Color.Black;

							string str=di.Value?"ON":"OFF";
							if (l.SubItems[1].Text!=str) l.SubItems[1].Text=str;
						}
						else
						{
							l.ForeColor=Color.Red;
						    if (l.SubItems[1].Text!="-") l.SubItems[1].Text="-";
						}
					}

					lswDIs.ResumeLayout(false);
					lswDIs.PerformLayout();


					// i walks the alarm list rows and k is the status bit for the current alarm.
					// Rows exist only for alarms flagged ToDebug, so i advances only on those,
					// while k shifts for every alarm.
					i=0;
					k=1;

					// A StandAlonePLC takes alarm n (for every alarm but the last) from bit n of
					// AlarmsStatus1, e.g. alarm 3 is tested with k = 8. The last alarm comes from
					// the top bit of AlarmsStatus2.
					if (plc is StandAlonePLC)
					{
						for (int n=0;n<plc.MaxAlarms-1;n++)
						{							
							AllEvent al=(AllEvent)m_currentplc.DebugAlarms[n];
							if (al.ToDebug)
							{
								li=lswAlarms.Items[i];
								i++;

								if (al.Result)
								{
									if ((m_currentplc.AlarmsStatus1 & k) != 0)
									{
										li.SubItems[2].Text="ON";
										li.ForeColor=Color.Red;
									} 
									else 
									{
										li.SubItems[2].Text="OFF";
										li.ForeColor=Color.Black;
									}
								}
								else 
								{
									li.SubItems[2].Text="-";
									li.SubItems[3].Text="-";
									li.SubItems[4].Text="-";
									li.ForeColor=Color.Red;
								}
							}
							k<<=1;
						}

						// The last alarm's row sits at i, right after the rows filled by the loop
						// above.
						AllEvent al1=(AllEvent)m_currentplc.DebugAlarms[plc.MaxAlarms-1];
						if (al1.ToDebug)
						{
							li=lswAlarms.Items[i];

							if (al1.Result)
							{
								if ((m_currentplc.AlarmsStatus2 & 0x80000000) != 0)
								{
									li.SubItems[2].Text="ON";
									li.ForeColor=Color.Red;
								} 
								else 
								{
									li.SubItems[2].Text="OFF";
									li.ForeColor=Color.Black;
								}
							}
							else 
							{
								li.SubItems[2].Text="-";
								li.SubItems[3].Text="-";
								li.SubItems[4].Text="-";
								li.ForeColor=Color.Red;
							}
						}

						// A second pass from the first row fills columns 3 and 4 with the two
						// stored transitions. Each shows ON or OFF plus date and time, or a dash
						// when its timestamp is DateTime.MinValue.
						i=0;
						for (int n=0;n<plc.MaxAlarms;n++)
						{							
							AllEvent al=(AllEvent)m_currentplc.DebugAlarms[n];
							if (al.ToDebug)
							{
								li=lswAlarms.Items[i];
								i++;

								if (al.TimeStamp1.Equals(DateTime.MinValue))
									li.SubItems[3].Text="-";
								else 
								{
									string ts=al.TimeStamp1.ToShortDateString()+" "+al.TimeStamp1.ToLongTimeString();
									if (al.State1) li.SubItems[3].Text="ON "+ts;
									else li.SubItems[3].Text="OFF "+ts;
								}

								if (al.TimeStamp2.Equals(DateTime.MinValue))
									li.SubItems[4].Text="-";
								else 
								{
									string ts=al.TimeStamp2.ToShortDateString()+" "+al.TimeStamp2.ToLongTimeString();
									if (al.State2) li.SubItems[4].Text="ON "+ts;
									else li.SubItems[4].Text="OFF "+ts;
								}
							}
						}
					}
					else
					{
						// Other controllers have 64 alarms. Alarms 0 to 31 read bit n of
						// AlarmsStatus1; alarms 32 to 63 read bit n-32 of AlarmsStatus2 after k
						// restarts at 1, so alarm 35 tests k = 8.
						for (int n=0;n<32;n++)
						{							
							AllEvent al=(AllEvent)m_currentplc.DebugAlarms[n];
							if (al.ToDebug)
							{
								li=lswAlarms.Items[i];
								i++;

								if (al.Result)
								{
									if ((m_currentplc.AlarmsStatus1 & k) != 0)
									{
										li.SubItems[2].Text="ON";
										li.ForeColor=Color.Red;
									} 
									else 
									{
										li.SubItems[2].Text="OFF";
										li.ForeColor=Color.Black;
									}
								}
								else 
								{
									li.SubItems[2].Text="-";
									li.SubItems[3].Text="-";
									li.SubItems[4].Text="-";
									li.ForeColor=Color.Red;
								}
							}
							k<<=1;
						}

						k=1;
						for (int n=32;n<64;n++)
						{							
							AllEvent al=(AllEvent)m_currentplc.DebugAlarms[n];
							if (al.ToDebug)
							{
								li=lswAlarms.Items[i];
								i++;

								if (al.Result)
								{
									if ((m_currentplc.AlarmsStatus2 & k) != 0)
									{
										li.SubItems[2].Text="ON";
										li.ForeColor=Color.Red;
									} 
									else 
									{
										li.SubItems[2].Text="OFF";
										li.ForeColor=Color.Black;
									}
								}
								else 
								{
									li.SubItems[2].Text="-";
									li.SubItems[3].Text="-";
									li.SubItems[4].Text="-";
									li.ForeColor=Color.Red;
								}
							}
							k<<=1;
						}

						i=0;
						for (int n=0;n<64;n++)
						{							
							AllEvent al=(AllEvent)m_currentplc.DebugAlarms[n];
							if (al.ToDebug)
							{
								li=lswAlarms.Items[i];
								i++;

								if (al.TimeStamp1.Equals(DateTime.MinValue))
									li.SubItems[3].Text="-";
								else 
								{
									string ts=al.TimeStamp1.ToShortDateString()+" "+al.TimeStamp1.ToLongTimeString();
									if (al.State1) li.SubItems[3].Text="ON "+ts;
									else li.SubItems[3].Text="OFF "+ts;
								}

								if (al.TimeStamp2.Equals(DateTime.MinValue))
									li.SubItems[4].Text="-";
								else 
								{
									string ts=al.TimeStamp2.ToShortDateString()+" "+al.TimeStamp2.ToLongTimeString();
									if (al.State2) li.SubItems[4].Text="ON "+ts;
									else li.SubItems[4].Text="OFF "+ts;
								}
							}
						}
					}

					// The message list is rebuilt from scratch each pass. It mirrors m_diagnostics
					// while DiagnosticCorrectUpdate holds and stays empty otherwise.
					lswDiagnostic.Items.Clear();
					if (m_currentplc is StandAlonePLC) 
					{
						if (m_currentplc.DiagnosticCorrectUpdate)
						{
							ListViewItem itm;

							foreach (DiagnosticMessage m in m_diagnostics) 
							{
								ListViewItem.ListViewSubItem[] subItems = new ListViewItem.ListViewSubItem[] {
									new ListViewItem.ListViewSubItem(), new ListViewItem.ListViewSubItem()};

								string text1;
								string text2;

								// A message such as "Low battery [PWR]" is split in two. The tag
								// between the brackets ("PWR") goes to column 0, and the text
								// before them, minus the character just ahead of '[', goes to
								// column 1 ("Low battery"). If '[' is missing or at position 0,
								// the whole message is kept with an empty tag. A '[' found further
								// in must be followed by a ']', or Substring throws and the outer
								// catch ends the pass.
								int start=m.Message.IndexOf('[');
								int stop=m.Message.IndexOf(']');
						
								if (start<1)
								{
									text1=m.Message;
									text2="";
								}
								else
								{
									text1=m.Message.Substring(0,start-1);
									text2=m.Message.Substring(start+1,stop-start-1);
								}

								subItems[0].Text = text2;
								subItems[1].Text = text1;

								itm = new ListViewItem(subItems,0);
							
								// Alarm-category messages are drawn red, all others black.
								if (m.Category==DiagnosticMessage.Categories.ALARM)
								{
									itm.ForeColor=Color.Red;
								}
								else itm.ForeColor=Color.Black;

								lswDiagnostic.Items.Add(itm);
							}
						}

						// In each controller branch, rows 0 and 1 show the controller date and
						// time, or dashes while m_currentdate is unset.
						if (m_currentdate!=DateTime.MinValue) 
						{
							lswOtherDiagnostic.Items[0].SubItems[1].Text=m_currentdate.ToShortDateString();
							lswOtherDiagnostic.Items[1].SubItems[1].Text=m_currentdate.ToLongTimeString();
						}
						else 
						{
							lswOtherDiagnostic.Items[0].SubItems[1].Text="-";
							lswOtherDiagnostic.Items[1].SubItems[1].Text="-";
						}

					}
					else if (plc is DDCCompact) 
					{
						if (m_currentplc.DiagnosticCorrectUpdate)
						{
							ListViewItem itm;

							foreach (DiagnosticMessage m in m_diagnostics) 
							{
								ListViewItem.ListViewSubItem[] subItems = new ListViewItem.ListViewSubItem[] {
									new ListViewItem.ListViewSubItem(), new ListViewItem.ListViewSubItem()};

								string text1;
								string text2;

								int start=m.Message.IndexOf('[');
								int stop=m.Message.IndexOf(']');
						
								if (start<1)
								{
									text1=m.Message;
									text2="";
								}
								else
								{
									text1=m.Message.Substring(0,start-1);
									text2=m.Message.Substring(start+1,stop-start-1);
								}

								subItems[0].Text = text2;
								subItems[1].Text = text1;

								itm = new ListViewItem(subItems,0);
							
								if (m.Category==DiagnosticMessage.Categories.ALARM)
								{
									itm.ForeColor=Color.Red;
								}
								else itm.ForeColor=Color.Black;

								lswDiagnostic.Items.Add(itm);
							}

							// Each slot flagged in SlotStatus adds a red BUS entry with the slot
							// index and the board name, or an empty name when no board is found
							// there. RemoteSlotStatus adds REM-BUS entries in the same way.
							for (i=0;i<SlotStatus.Length;i++)
							{
								if (SlotStatus[i])
								{
									string str="";

									Board b=plc.GetBoard(i);
									if (b!=null) str=b.Name;

									ListViewItem.ListViewSubItem[] subItems = new ListViewItem.ListViewSubItem[] {
									new ListViewItem.ListViewSubItem(), new ListViewItem.ListViewSubItem()};

									subItems[0].Text = "BUS";
									subItems[1].Text = String.Format(App.Resources.GetString("DIAGNOSTIC_BUSI2C_ERROR"), i, str);

									itm = new ListViewItem(subItems,0);
									itm.ForeColor=Color.Red;
									lswDiagnostic.Items.Add(itm);
								}
							}

							for (i=0;i<RemoteSlotStatus.Length;i++)
							{
								if (RemoteSlotStatus[i])
								{
									string str="";

									Board b=plc.GetRemoteBoard(i);
									if (b!=null) str=b.Name;

									ListViewItem.ListViewSubItem[] subItems = new ListViewItem.ListViewSubItem[] {
									new ListViewItem.ListViewSubItem(), new ListViewItem.ListViewSubItem()};

									subItems[0].Text = "REM-BUS";
									subItems[1].Text = String.Format(App.Resources.GetString("DIAGNOSTIC_BUS485_ERROR"), i, str);

									itm = new ListViewItem(subItems,0);
									itm.ForeColor=Color.Red;
									lswDiagnostic.Items.Add(itm);
								}
							}
						}
					

						if (m_currentdate!=DateTime.MinValue) 
						{
							lswOtherDiagnostic.Items[0].SubItems[1].Text=m_currentdate.ToShortDateString();
							lswOtherDiagnostic.Items[1].SubItems[1].Text=m_currentdate.ToLongTimeString();
						}
						else 
						{
							lswOtherDiagnostic.Items[0].SubItems[1].Text="-";
							lswOtherDiagnostic.Items[1].SubItems[1].Text="-";
						}

						// The DDCCompact buffer fills rows 2 to 9: the whole buffer as hex bytes,
						// byte 2 as a number, and times built from little-endian byte pairs
						// divided by 200000. Example: bytes 3 and 4 of 64 and 156 give 64 +
						// 156*256 = 40000, shown as "0.2 us".
						if ((plc as DDCCompact).DiagnoticBuffer!=null) 
						{
							lswOtherDiagnostic.Items[2].SubItems[1].Text= BitConverter.ToString((plc as DDCCompact).DiagnoticBuffer);
							lswOtherDiagnostic.Items[3].SubItems[1].Text= ((plc as DDCCompact).DiagnoticBuffer[2]).ToString();
							lswOtherDiagnostic.Items[4].SubItems[1].Text= String.Format("{0:0.0} us",(((plc as DDCCompact).DiagnoticBuffer[3]+(plc as DDCCompact).DiagnoticBuffer[4]*256)/200000.0));
							// The second time and the four bit-pattern rows apply only to a
							// master; other units show dashes there.
							lswOtherDiagnostic.Items[5].SubItems[1].Text= (plc as DDCCompact).IsMaster()?String.Format("{0:0.0} us",(((plc as DDCCompact).DiagnoticBuffer[5]+(plc as DDCCompact).DiagnoticBuffer[6]*256)/200000.0)):"-";

							if ((plc as DDCCompact).IsMaster())
							{
								// Bytes 13 to 16 are shown as 8-digit binary strings, e.g. 5
								// becomes 00000101.
								lswOtherDiagnostic.Items[6].SubItems[1].Text= Convert.ToString((plc as DDCCompact).DiagnoticBuffer[13],2).PadLeft(8, '0');
								lswOtherDiagnostic.Items[7].SubItems[1].Text= Convert.ToString((plc as DDCCompact).DiagnoticBuffer[14],2).PadLeft(8, '0');
								lswOtherDiagnostic.Items[8].SubItems[1].Text= Convert.ToString((plc as DDCCompact).DiagnoticBuffer[15],2).PadLeft(8, '0');
								lswOtherDiagnostic.Items[9].SubItems[1].Text= Convert.ToString((plc as DDCCompact).DiagnoticBuffer[16],2).PadLeft(8, '0');
							}
							else
							{
								lswOtherDiagnostic.Items[6].SubItems[1].Text="-";
								lswOtherDiagnostic.Items[7].SubItems[1].Text="-";
								lswOtherDiagnostic.Items[8].SubItems[1].Text="-";
								lswOtherDiagnostic.Items[9].SubItems[1].Text="-";
							}

						}
					}
					else if (plc is DDCWce)
					{
						if (m_currentplc.DiagnosticCorrectUpdate)
						{
							ListViewItem itm;

							foreach (DiagnosticMessage m in m_diagnostics) 
							{
								ListViewItem.ListViewSubItem[] subItems = new ListViewItem.ListViewSubItem[] {
									new ListViewItem.ListViewSubItem(), new ListViewItem.ListViewSubItem()};

								string text1;
								string text2;

								int start=m.Message.IndexOf('[');
								int stop=m.Message.IndexOf(']');
						
								if (start<1)
								{
									text1=m.Message;
									text2="";
								}
								else
								{
									text1=m.Message.Substring(0,start-1);
									text2=m.Message.Substring(start+1,stop-start-1);
								}

								subItems[0].Text = text2;
								subItems[1].Text = text1;

								itm = new ListViewItem(subItems,0);
							
								if (m.Category==DiagnosticMessage.Categories.ALARM)
								{
									itm.ForeColor=Color.Red;
								}
								else itm.ForeColor=Color.Black;

								lswDiagnostic.Items.Add(itm);
							}
						}



						if (m_currentdate!=DateTime.MinValue) 
						{
							lswOtherDiagnostic.Items[0].SubItems[1].Text=m_currentdate.ToShortDateString();
							lswOtherDiagnostic.Items[1].SubItems[1].Text=m_currentdate.ToLongTimeString();
						}
						else 
						{
							lswOtherDiagnostic.Items[0].SubItems[1].Text="-";
							lswOtherDiagnostic.Items[1].SubItems[1].Text="-";
						}

						// The task state block is used only when it is exactly 94 bytes long,
						// since the reads below reach offset 93. Otherwise rows 2 to 16 are reset
						// to dashes.
						byte[] obj=(plc as DDCWce).DebugTaskState;
						if (obj!=null && obj.Length!=0 && obj.Length==94) 
						{
							// Byte 24 holds a task state code that is mapped to a name. Codes not
							// listed, such as 8, fall through to the default text.
							switch (obj[24])
							{
								case 0: lswOtherDiagnostic.Items[2].SubItems[1].Text="Stop"; break;
								case 1: lswOtherDiagnostic.Items[2].SubItems[1].Text="DelayRun"; break;
								case 2: lswOtherDiagnostic.Items[2].SubItems[1].Text="Check"; break;
								case 3: lswOtherDiagnostic.Items[2].SubItems[1].Text="Init"; break;
								case 4: lswOtherDiagnostic.Items[2].SubItems[1].Text="Run"; break;
								case 5: lswOtherDiagnostic.Items[2].SubItems[1].Text="Stopping"; break;
								case 6: lswOtherDiagnostic.Items[2].SubItems[1].Text="PowerCheck"; break;
								case 7: lswOtherDiagnostic.Items[2].SubItems[1].Text="Forever"; break;
								case 9: lswOtherDiagnostic.Items[2].SubItems[1].Text="Debug"; break;
								default: lswOtherDiagnostic.Items[2].SubItems[1].Text="Non Previsto"; break;
							}
							// Multi-byte fields are read with BitConverter, so they follow the
							// host's byte order. Each is shown raw with its unit, except offset
							// 80, which is divided by 1000 and shown in milliseconds.
							lswOtherDiagnostic.Items[3].SubItems[1].Text=BitConverter.ToUInt32(obj,28)+" us";
							lswOtherDiagnostic.Items[4].SubItems[1].Text=BitConverter.ToUInt32(obj,32)+" us";
							lswOtherDiagnostic.Items[5].SubItems[1].Text=BitConverter.ToUInt16(obj,56)+" %";
							lswOtherDiagnostic.Items[6].SubItems[1].Text=BitConverter.ToUInt32(obj,36)+" us";
							lswOtherDiagnostic.Items[7].SubItems[1].Text=BitConverter.ToUInt32(obj,40)+" us";
							lswOtherDiagnostic.Items[8].SubItems[1].Text=BitConverter.ToUInt32(obj,44)+" us";
							lswOtherDiagnostic.Items[9].SubItems[1].Text=BitConverter.ToUInt32(obj,48)+" us";
							lswOtherDiagnostic.Items[10].SubItems[1].Text=BitConverter.ToUInt32(obj,16)+" us";
							lswOtherDiagnostic.Items[11].SubItems[1].Text=BitConverter.ToUInt32(obj,20)+" us";
							lswOtherDiagnostic.Items[12].SubItems[1].Text=BitConverter.ToUInt32(obj,52)+" us";
							lswOtherDiagnostic.Items[13].SubItems[1].Text=BitConverter.ToUInt32(obj,68)+" us";
							lswOtherDiagnostic.Items[14].SubItems[1].Text=BitConverter.ToUInt32(obj,72)+" us";
							lswOtherDiagnostic.Items[15].SubItems[1].Text=BitConverter.ToUInt32(obj,76).ToString();
							lswOtherDiagnostic.Items[16].SubItems[1].Text=String.Format("{0:0.00} ms",BitConverter.ToUInt32(obj,80)/1000.0);
							lswOtherDiagnostic.Items[17].SubItems[1].Text=BitConverter.ToUInt32(obj,84).ToString();
							lswOtherDiagnostic.Items[18].SubItems[1].Text=BitConverter.ToUInt32(obj,88).ToString();
							// A zero in byte 92 or 93 is shown as a dash. A nonzero byte 92
							// becomes a port name, e.g. 3 gives COM3.
							lswOtherDiagnostic.Items[19].SubItems[1].Text=(obj[92]==0?"-":"COM"+obj[92]);
							lswOtherDiagnostic.Items[20].SubItems[1].Text=(obj[93]==0?"-":System.Convert.ToString(obj[93]));

						} 
						else 
						{
							lswOtherDiagnostic.Items[2].SubItems[1].Text="-";
							lswOtherDiagnostic.Items[3].SubItems[1].Text="-";
							lswOtherDiagnostic.Items[4].SubItems[1].Text="-";
							lswOtherDiagnostic.Items[5].SubItems[1].Text="-";
							lswOtherDiagnostic.Items[6].SubItems[1].Text="-";
							lswOtherDiagnostic.Items[7].SubItems[1].Text="-";
							lswOtherDiagnostic.Items[8].SubItems[1].Text="-";
							lswOtherDiagnostic.Items[9].SubItems[1].Text="-";
							lswOtherDiagnostic.Items[10].SubItems[1].Text="-";
							lswOtherDiagnostic.Items[11].SubItems[1].Text="-";
							lswOtherDiagnostic.Items[12].SubItems[1].Text="-";
							lswOtherDiagnostic.Items[13].SubItems[1].Text="-";
							lswOtherDiagnostic.Items[14].SubItems[1].Text="-";
							lswOtherDiagnostic.Items[15].SubItems[1].Text="-";
							lswOtherDiagnostic.Items[16].SubItems[1].Text="-";

						}
					}
					else
					{
						if (m_currentplc.DiagnosticCorrectUpdate)
						{
							ListViewItem itm;

							foreach (DiagnosticMessage m in m_diagnostics) 
							{
								ListViewItem.ListViewSubItem[] subItems = new ListViewItem.ListViewSubItem[] {
									new ListViewItem.ListViewSubItem(), new ListViewItem.ListViewSubItem()};

								string text1;
								string text2;

								int start=m.Message.IndexOf('[');
								int stop=m.Message.IndexOf(']');
						
								if (start<1)
								{
									text1=m.Message;
									text2="";
								}
								else
								{
									text1=m.Message.Substring(0,start-1);
									text2=m.Message.Substring(start+1,stop-start-1);
								}

								subItems[0].Text = text2;
								subItems[1].Text = text1;

								itm = new ListViewItem(subItems,0);
							
								if (m.Category==DiagnosticMessage.Categories.ALARM)
								{
									itm.ForeColor=Color.Red;
								}
								else itm.ForeColor=Color.Black;

								lswDiagnostic.Items.Add(itm);
							}

							// Unlike the DDCCompact branch, a flagged local slot here also clears
							// the board's ComGlobalStatus.
							for (i=0;i<SlotStatus.Length;i++)
							{
								if (SlotStatus[i])
								{
									string str="";

									Board b=plc.GetBoard(i);
									if (b!=null) b.ComGlobalStatus=false;
									if (b!=null) str=b.Name;

									ListViewItem.ListViewSubItem[] subItems = new ListViewItem.ListViewSubItem[] {
									new ListViewItem.ListViewSubItem(), new ListViewItem.ListViewSubItem()};

									subItems[0].Text = "BUS";
									subItems[1].Text = String.Format(App.Resources.GetString("DIAGNOSTIC_BUSI2C_ERROR"), i, str);

									itm = new ListViewItem(subItems,0);
									itm.ForeColor=Color.Red;
									lswDiagnostic.Items.Add(itm);
								}
							}

							for (i=0;i<RemoteSlotStatus.Length;i++)
							{
								if (RemoteSlotStatus[i])
								{
									string str="";

									Board b=plc.GetRemoteBoard(i);
									if (b!=null) str=b.Name;

									ListViewItem.ListViewSubItem[] subItems = new ListViewItem.ListViewSubItem[] {
									new ListViewItem.ListViewSubItem(), new ListViewItem.ListViewSubItem()};

									subItems[0].Text = "REM-BUS";
									subItems[1].Text = String.Format(App.Resources.GetString("DIAGNOSTIC_BUS485_ERROR"), i, str);

									itm = new ListViewItem(subItems,0);
									itm.ForeColor=Color.Red;
									lswDiagnostic.Items.Add(itm);
								}
							}

						}
					

						if (m_currentdate!=DateTime.MinValue) 
						{
							lswOtherDiagnostic.Items[0].SubItems[1].Text=m_currentdate.ToShortDateString();
							lswOtherDiagnostic.Items[1].SubItems[1].Text=m_currentdate.ToLongTimeString();
						}
						else 
						{
							lswOtherDiagnostic.Items[0].SubItems[1].Text="-";
							lswOtherDiagnostic.Items[1].SubItems[1].Text="-";
						}

						// Both diagnostic words are shown as six hex digits, e.g. 0x1A2B gives
						// 001A2B.
						lswOtherDiagnostic.Items[2].SubItems[1].Text=String.Format("{0:X6}",plc.Diagnostic);
						lswOtherDiagnostic.Items[3].SubItems[1].Text=String.Format("{0:X6}",plc.BackupDiagnostic);
						lswOtherDiagnostic.Items[4].SubItems[1].Text=plc.Resets.ToString();
						lswOtherDiagnostic.Items[5].SubItems[1].Text=plc.WDTResets.ToString();

						// The watchdog reset code picks a label, and its hex value is then
						// appended. Code 0x05 gives "Scheduler(05)", while an unlisted 0x2A gives
						// "-(2A)".
						switch (plc.WDTResetProgramCode)
						{
							case 0x01:
								lswOtherDiagnostic.Items[6].SubItems[1].Text="COM1";
								break;
							case 0x02:
								lswOtherDiagnostic.Items[6].SubItems[1].Text="Modbus COM1";
								break;
							case 0x03:
								lswOtherDiagnostic.Items[6].SubItems[1].Text="COM2";
								break;
							case 0x04:
								lswOtherDiagnostic.Items[6].SubItems[1].Text="Modbus COM2";
								break;
							case 0x05:
								lswOtherDiagnostic.Items[6].SubItems[1].Text="Scheduler";
								break;
							case 0x06:
								lswOtherDiagnostic.Items[6].SubItems[1].Text="CFG CRC";
								break;
							case 0x07:
								lswOtherDiagnostic.Items[6].SubItems[1].Text="Reset Software";
								break;
							default:
								lswOtherDiagnostic.Items[6].SubItems[1].Text="-";
								break;
						}
						lswOtherDiagnostic.Items[6].SubItems[1].Text+=String.Format("({0:X2})",plc.WDTResetProgramCode);

						lswOtherDiagnostic.Items[7].SubItems[1].Text=m_rtosquality1.ToString();
						// Run and stop moments are shown as time then date, the reverse order of
						// the other timestamps here, or as a dash while unset.
						if (m_rundatetime!=DateTime.MinValue) lswOtherDiagnostic.Items[8].SubItems[1].Text=m_rundatetime.ToLongTimeString()+" "+m_rundatetime.ToShortDateString();
						else lswOtherDiagnostic.Items[8].SubItems[1].Text="-";
						if (m_stopdatetime!=DateTime.MinValue) lswOtherDiagnostic.Items[9].SubItems[1].Text=m_stopdatetime.ToLongTimeString()+" "+m_stopdatetime.ToShortDateString();
						else lswOtherDiagnostic.Items[9].SubItems[1].Text="-";

						// Every row of the other-diagnostic list turns red when the last
						// diagnostic update was not correct, so stale values stand out.
						if (m_currentplc.DiagnosticCorrectUpdate)
						{
							foreach (ListViewItem item in lswOtherDiagnostic.Items)
							{
								item.ForeColor=Color.Black;
							}
						}
						else
						{
							foreach (ListViewItem item in lswOtherDiagnostic.Items)
							{
								item.ForeColor=Color.Red;
							}
						}

			
						// aggiorno i log corrispondenti alla Diagnostica...
						i=0;
						// Power events fill the log rows in order, with row i for the i-th event.
						// Nothing is written while the log list has no rows.
						foreach (PowerEvent power in m_currentplc.Power)
						{
							if (lswLogs.Items.Count != 0)
							{
								if (power.Result)
								{
									lswLogs.Items[i].ForeColor=Color.Black;

									if (power.PowerON.Equals(DateTime.MinValue))
										lswLogs.Items[i].SubItems[1].Text="-";
									else 
									{
										string ts=power.PowerON.ToShortDateString()+" "+power.PowerON.ToLongTimeString();
										lswLogs.Items[i].SubItems[1].Text=ts;
									}

									if (power.PowerDOWN.Equals(DateTime.MinValue))
										lswLogs.Items[i].SubItems[2].Text="-";
									else 
									{
										string ts=power.PowerDOWN.ToShortDateString()+" "+power.PowerDOWN.ToLongTimeString();
										lswLogs.Items[i].SubItems[2].Text=ts;
									}

									lswLogs.Items[i].SubItems[4].Text="";

									// Type is a set of flags. Column 4 gets Run or Stop, with a
									// backslash and "System Alarm" appended when SYSTEM_ALARM is
									// set. Column 3 reads "Watch Dog" for a WDT_RESET event and
									// "Reset" otherwise.
									if ((power.Type & PowerEvent.EventType.RUN)!=0)
										lswLogs.Items[i].SubItems[4].Text+="Run";
									else 
										lswLogs.Items[i].SubItems[4].Text+="Stop";

									if ((power.Type & PowerEvent.EventType.SYSTEM_ALARM)!=0)
										lswLogs.Items[i].SubItems[4].Text+="\\System Alarm ";
                            
									if ((power.Type & PowerEvent.EventType.WDT_RESET)!=0)
										lswLogs.Items[i].SubItems[3].Text="Watch Dog";
									else 
										lswLogs.Items[i].SubItems[3].Text="Reset";
								}
								else 
								{
									lswLogs.Items[i].SubItems[1].Text="-";
									lswLogs.Items[i].SubItems[2].Text="-";
									lswLogs.Items[i].SubItems[3].Text="-";
									lswLogs.Items[i].SubItems[4].Text="-";
									lswLogs.Items[i].ForeColor=Color.Red;
								}
								i++;
							}
						}
					}

					// The graphical debug view is redrawn after all lists have been updated.
					plcGraphDebug.Refresh();

				}
			}
			catch {}
			finally 
			{
				// Runs once the try block has been entered, whether it finished or threw, and is
				// followed by the run/stop button update for the current controller.
				System.Threading.Monitor.Exit(DebugSemaphore);
				PLCControlRunStopButtons(m_currentplc);
			}
		}
	}
}
