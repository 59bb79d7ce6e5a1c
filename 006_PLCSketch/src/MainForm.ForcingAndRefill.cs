/*
 * Handles main-window actions on the project tree, the live controller and the synoptic designer:
 * adding operator panels, choosing which data tab refreshes, forcing output bits through
 * App.Channel.SRBitMemory, resetting alarms, checking for a newer release at load, and rebuilding
 * tree branches from the project model. The output and alarm actions hold the DebugSemaphore
 * monitor and raise m_writingpossible while they write. The forcing handlers for "one" and "zero"
 * first call the "manual" handler with a null sender, which makes that handler rethrow instead of
 * showing a message. Each Refill method detaches or clears nodes and then rebuilds them from the
 * model, grouping items under area nodes by their Area text.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Threading;
using System.IO;
using PLCSketch.UI;
using System.ServiceModel;
using System.IO.Ports;
using System.Net;
using System.Reflection;
using System.Text;
using System.Xml.Serialization;
using System.Management;

namespace PLCSketch
{
	public partial class MainForm : System.Windows.Forms.Form
	{

		#region event handlers Explorer and other controls

		#region menu Panel

		/// <summary>
		/// Acts only when a PanelsNode is selected. It creates a touch panel, adds and selects its
		/// tree node, then registers the panel in Project.TouchPanels.Panels. No rebuild or
		/// properties step follows, unlike the plain panel handler below.
		/// </summary>
		private void m_mnuPanelAddTouch_Click( object sender, EventArgs e )
		{
			if ( trwExplorer.SelectedNode is PanelsNode )
			{
				OperatorTouchPanel panel = new OperatorTouchPanel();
				PanelTouchTreeNode p = new PanelTouchTreeNode( panel );
				trwExplorer.SelectedNode.Nodes.Add( p );
				trwExplorer.SelectedNode = p;
				Project.TouchPanels.Panels.Add( panel );
			}
		}

		/// <summary>
		/// Adds a plain operator panel under the selected PanelsNode with LinkToProject set. The
		/// new node is selected before the rebuild and properties menu items are clicked
		/// programmatically, so both act on the new panel. Running the properties step earlier
		/// would target the previously selected node.
		/// </summary>
		private void m_mnuPanelAdd_Click( object sender, EventArgs e )
		{
			if ( trwExplorer.SelectedNode is PanelsNode )
			{
				OperatorPanel panel = new OperatorPanel();
				panel.LinkToProject = true;
				PanelTreeNode p = new PanelTreeNode( panel );
				trwExplorer.SelectedNode.Nodes.Add( p );
				Project.Panels.Add( panel );
				trwExplorer.SelectedNode = p;
				m_mnuRebuild.PerformClick();
				m_mnuPanelProperties.PerformClick();

			}
		}
		#endregion

		/// <summary>
		/// Builds a composite format string with a fixed number of decimals. For digits = 2,
		/// "{0:#0" becomes "{0:#0." (length 6), padding to 8 gives "{0:#0.00", and the result is
		/// "{0:#0.00}". For digits = 0 no dot is added and the result is "{0:#0}". Negative digits
		/// act like zero until digits + 5 drops below zero, at which point PadRight throws
		/// ArgumentOutOfRangeException.
		/// </summary>
		public string FormatNET( int digits )
		{
			string s = "{0:#0";
			if (digits > 0)
				s += ".";
			s = s.PadRight(digits + s.Length, '0');
			s += "}";
			return s;
		}




		#endregion

		#region event handlers menu


		#region menu Tools

		private void m_mnuToolsEULoad_Click( object sender, EventArgs e )
		{
			// Modal and owned by the main form, so the list stays above it until closed.
			UIEUList f = new UIEUList();
			f.ShowDialog( this );
		}

		private void m_mnuToolsEUCreate_Click( object sender, EventArgs e )
		{
			EU eu = new EU();
			// The new object only receives a localized placeholder name before being passed to the
			// editor together with the true flag.
			eu.Name = App.Resources.GetString( "STRING_EU_UNTITLED" );
			UIEU f = new UIEU( eu, true );
			f.ShowDialog();
		}

		#endregion

		#endregion

		#region other explorer related methods

		/// <summary>
		/// Sets exactly the refresh flag that matches the newly selected tab: alarms turns on
		/// m_alarmupdate, logs turns on m_powerupdate, debug turns on m_watchesupdate, block
		/// properties turns on m_propertiesupdate and diagnostic turns on m_diagnosticupdate. Any
		/// tab not listed clears all five flags.
		/// </summary>
		private void tab_SelectedIndexChanged( object sender, EventArgs e )
		{
			if ( tab.SelectedTab == tabAlarms )
			{
				m_alarmupdate = true;
				m_powerupdate = false;
				m_propertiesupdate = false;
				m_watchesupdate = false;
				m_diagnosticupdate = false;
			}
			else if (tab.SelectedTab == tabLogs)
			{
				m_alarmupdate = false;
				m_powerupdate = true;
				m_propertiesupdate = false;
				m_watchesupdate = false;
				m_diagnosticupdate = false;
			}
			else if ( tab.SelectedTab == tabDebug )
			{
				m_alarmupdate = false;
				m_powerupdate = false;
				m_propertiesupdate = false;
				m_watchesupdate = true;
			}
			else if ( tab.SelectedTab == tabBlockProperties )
			{
				m_alarmupdate = false;
				m_powerupdate = false;
				m_propertiesupdate = true;
				m_watchesupdate = false;
				m_diagnosticupdate = false;
			}
			else if ( tab.SelectedTab == tabDiagnostic )
			{
				m_alarmupdate = false;
				m_powerupdate = false;
				m_propertiesupdate = false;
				m_watchesupdate = false;
				m_diagnosticupdate = true;
			}
			else
			{
				m_alarmupdate = false;
				m_powerupdate = false;
				m_propertiesupdate = false;
				m_watchesupdate = false;
				m_diagnosticupdate = false;
			}
		}

		#region popup menu Digital output

		/// <summary>
		/// Sets one memory bit per selected output to put it under manual control. When sender is
		/// null (an internal call from the one/zero handlers), no message box is shown and any
		/// exception is rethrown to the caller.
		/// </summary>
		private void m_mnuDOSetManual_Click( object sender, EventArgs e )
		{
			m_writingpossible = true;
			System.Threading.Monitor.Enter( DebugSemaphore );
			try
			{
				Cursor = Cursors.WaitCursor;
				PLC plc = this.GetCurrentPLC();
				foreach (ListViewItem item in lswDOs.SelectedItems)
				{
					DO dor = (DO) item.Tag;
					// The address text skips the two-letter prefix plus one separator character,
					// and the rest is read as a 1-based number. For example, if the text after the
					// first three characters is "12", addr is 11. Non-numeric text throws
					// FormatException, which lands in the catch.
					int addr = Convert.ToInt32(dor.Address.Substring("DO".Length + 1, 
						dor.Address.Length - "DO".Length - 1)) - 1;
                    int bit;
                    int byte0;
                    if (plc is DDCCompact)
                    {
                        // Outputs below numint belong to the internal board and are written to
                        // INTERNAL_DOBAREA_ADDRESS. The rest are renumbered from zero and written
                        // to DOBAREA_ADDRESS, in two bytes per group of eight. With numint = 6 and
                        // addr = 14: 14 - 6 = 8, so bit 0 and byte0 = 2 * (8 / 8) = 2. The even
                        // byte of each pair is used here and in SetAuto, and the odd byte in
                        // SetOne/SetZero.
                        int numint = (plc as DDCCompact).GetInternalBoard().DOs.Count;
                        bit = addr < numint ? addr : (addr - numint) % 8;
                        byte0 = 2 * ((addr < numint ? addr : addr - numint) / 8);
                        if (addr < numint)
                            App.Channel.SRBitMemory(plc.Code, (plc as DDCCompact).INTERNAL_DOBAREA_ADDRESS + byte0, (byte)bit, true);
                        else
                            App.Channel.SRBitMemory(plc.Code, plc.DOBAREA_ADDRESS + byte0, (byte)bit, true);
                        // Pauses one second after each write on this controller type, against 10
                        // ms otherwise. Selecting n outputs therefore blocks the UI thread for
                        // about n seconds.
                        Thread.Sleep(1000);
                    }
                    else
                    {
                        // Other controllers pack eight outputs per byte in the switch area. For
                        // example, addr 11 gives byte0 = 1 and bit = 3.
                        bit = addr % 8;
                        byte0 = addr / 8;
                        App.Channel.SRBitMemory(plc.Code, plc.DOSWAREA_ADDRESS + byte0, (byte)bit, true);
                        Thread.Sleep (10);
                    }
				}
				Cursor = Cursors.Arrow;
				if (sender != null)
				{
					MessageBox.Show( App.Resources.GetString( "MESSAGE_OPERATIONCOMPLETED" ), App.Resources.GetString( "MESSAGE_CAPTION_IO" ), MessageBoxButtons.OK, MessageBoxIcon.Information );
				}
			}
			catch (Exception ex)
			{
				Cursor = Cursors.Arrow;
				if(sender != null)
				{
					MessageBox.Show( App.Resources.GetString( "MESSAGE_OPERATIONFAILED" ), App.Resources.GetString( "MESSAGE_CAPTION_IO" ), MessageBoxButtons.OK, MessageBoxIcon.Error );
				}else{
					throw ex;}
			}finally
			{
				m_writingpossible = false;
			}
			System.Threading.Monitor.Exit( DebugSemaphore );
		}

		/// <summary>
		/// Mirrors SetManual, but writes false to the same bit in the same area. For each selected
		/// output, the manual flag set by SetManual is cleared.
		/// </summary>
		private void m_mnuDOSetAuto_Click( object sender, EventArgs e )
		{
			m_writingpossible = true;
			System.Threading.Monitor.Enter( DebugSemaphore );
			try
			{
				Cursor = Cursors.WaitCursor;
				PLC plc = this.GetCurrentPLC();
				foreach (ListViewItem item in lswDOs.SelectedItems)
				{
					DO dor = (DO) item.Tag;
					int addr = Convert.ToInt32(dor.Address.Substring("DO".Length + 1, 
						dor.Address.Length - "DO".Length - 1)) - 1;
                    int bit;
                    int byte0;
                    if (plc is DDCCompact)
                    {
                        int numint = (plc as DDCCompact).GetInternalBoard().DOs.Count;
                        bit = addr < numint ? addr : (addr - numint) % 8;
                        byte0 = 2 * ((addr < numint ? addr : addr - numint) / 8);
                        if (addr < numint)
                            App.Channel.SRBitMemory(plc.Code, (plc as DDCCompact).INTERNAL_DOBAREA_ADDRESS + byte0, (byte)bit, false);
                        else
                            App.Channel.SRBitMemory(plc.Code, plc.DOBAREA_ADDRESS + byte0, (byte)bit, false);
                        Thread.Sleep(1000);
                    }
                    else
                    {
                        bit = addr % 8;
                        byte0 = addr / 8;
                        App.Channel.SRBitMemory(plc.Code, plc.DOSWAREA_ADDRESS + byte0, (byte)bit, false);
                        Thread.Sleep(10);
                    }
				}
				Cursor = Cursors.Arrow;
				if (sender != null)
				{
					MessageBox.Show( App.Resources.GetString( "MESSAGE_OPERATIONCOMPLETED" ), App.Resources.GetString( "MESSAGE_CAPTION_IO" ), MessageBoxButtons.OK, MessageBoxIcon.Information );
				}
			}
			catch (Exception ex)
			{
				Cursor = Cursors.Arrow;
				if(sender != null)
				{
					MessageBox.Show( App.Resources.GetString( "MESSAGE_OPERATIONFAILED" ), App.Resources.GetString( "MESSAGE_CAPTION_IO" ), MessageBoxButtons.OK, MessageBoxIcon.Hand );
				}else{
					throw ex;}
			}finally
			{
				m_writingpossible = false;
			}
			System.Threading.Monitor.Exit( DebugSemaphore );
		}

		/// <summary>
		/// Forces the selected outputs on in two passes. The nested SetManual call (null sender)
		/// sets the manual bits and takes and releases DebugSemaphore on its own before this method
		/// enters it. A failure there rethrows into this method's catch, so the value pass is
		/// skipped.
		/// </summary>
		private void m_mnuDOSetOne_Click( object sender, EventArgs e )
		{
			m_writingpossible = true;
			try
			{


				m_mnuDOSetManual_Click( null, e );
				System.Threading.Monitor.Enter( DebugSemaphore );
				Cursor = Cursors.WaitCursor;
				PLC plc = this.GetCurrentPLC();
				foreach (ListViewItem item in lswDOs.SelectedItems)
				{
					DO dor = (DO) item.Tag;
					int addr = Convert.ToInt32(dor.Address.Substring("DO".Length + 1, 
						dor.Address.Length - "DO".Length - 1)) - 1;
                    int bit;
                    int byte0;
                    if (plc is DDCCompact)
                    {
                        int numint = (plc as DDCCompact).GetInternalBoard().DOs.Count;
                        bit = addr < numint ? addr : (addr - numint) % 8;
                        // The +1 selects the odd byte of each two-byte group, which is separate
                        // from the even byte that SetManual writes.
                        byte0 = 2 * ((addr < numint ? addr : addr - numint) / 8) + 1;
                        if (addr < numint)
                            App.Channel.SRBitMemory(plc.Code, (plc as DDCCompact).INTERNAL_DOBAREA_ADDRESS + byte0, (byte)bit, true);
                        else
                            App.Channel.SRBitMemory(plc.Code, plc.DOBAREA_ADDRESS + byte0, (byte)bit, true);
                        Thread.Sleep(1000);
                    }
                    else
                    {
                        // Unlike SetManual, this branch writes into DOBAREA_ADDRESS rather than
                        // DOSWAREA_ADDRESS, using the same byte/bit split.
                        bit = addr % 8;
                        byte0 = addr / 8;
                        App.Channel.SRBitMemory(plc.Code, plc.DOBAREA_ADDRESS + byte0, (byte)bit, true); //work on DOAREA
                        Thread.Sleep(10);
                    }
				}
				Cursor = Cursors.Arrow;
				// Always shown, because this handler is only reached from the menu and has no
				// silent internal mode.
				MessageBox.Show( App.Resources.GetString( "MESSAGE_OPERATIONCOMPLETED" ), App.Resources.GetString( "MESSAGE_CAPTION_IO" ), MessageBoxButtons.OK, MessageBoxIcon.Information );
			}
			catch
			{
				Cursor = Cursors.Arrow;
				MessageBox.Show( App.Resources.GetString( "MESSAGE_OPERATIONFAILED" ), App.Resources.GetString( "MESSAGE_CAPTION_IO" ), MessageBoxButtons.OK, MessageBoxIcon.Hand );
			}finally
			{m_writingpossible = false;}
			System.Threading.Monitor.Exit( DebugSemaphore );
		}

		/// <summary>
		/// Same two passes as SetOne, but the value bit is written as false. The output therefore
		/// stays in manual mode, forced off, rather than returning to automatic.
		/// </summary>
		private void m_mnuDOSetZero_Click( object sender, EventArgs e )
		{
			m_writingpossible = true;
			try
			{
				m_mnuDOSetManual_Click( null, e );
				System.Threading.Monitor.Enter( DebugSemaphore );
				Cursor = Cursors.WaitCursor;
				PLC plc = this.GetCurrentPLC();
				foreach (ListViewItem item in lswDOs.SelectedItems)
				{
					DO dor = (DO) item.Tag;
					int addr = Convert.ToInt32(dor.Address.Substring( "DO".Length + 1, 
						dor.Address.Length - "DO".Length - 1)) - 1;
                    int bit;
                    int byte0;
                    if (plc is DDCCompact)
                    {
                        int numint = (plc as DDCCompact).GetInternalBoard().DOs.Count;
                        bit = addr < numint ? addr : (addr - numint) % 8;
                        byte0 = 2 * ((addr < numint ? addr : addr - numint) / 8) + 1;
                        if (addr < numint)
                            App.Channel.SRBitMemory(plc.Code, (plc as DDCCompact).INTERNAL_DOBAREA_ADDRESS + byte0, (byte)bit, false);
                        else
                            App.Channel.SRBitMemory(plc.Code, plc.DOBAREA_ADDRESS + byte0, (byte)bit, false);
                        Thread.Sleep(1000);
                    }
                    else
                    {
                        bit = addr % 8;
                        byte0 = addr / 8;
                        App.Channel.SRBitMemory(plc.Code, plc.DOBAREA_ADDRESS + byte0, (byte)bit, false); //work on DOAREA
                        Thread.Sleep(10);
                    }
				}
				Cursor = Cursors.Arrow;
				MessageBox.Show( App.Resources.GetString( "MESSAGE_OPERATIONCOMPLETED" ), App.Resources.GetString( "MESSAGE_CAPTION_IO" ), MessageBoxButtons.OK, MessageBoxIcon.Information );
			}
			catch
			{
				Cursor = Cursors.Arrow;
				MessageBox.Show( App.Resources.GetString( "MESSAGE_OPERATIONFAILED" ), App.Resources.GetString( "MESSAGE_CAPTION_IO" ), MessageBoxButtons.OK, MessageBoxIcon.Hand );
			}finally
			{m_writingpossible = false;}
			System.Threading.Monitor.Exit( DebugSemaphore );
		}

		private void m_mnuDOTest_Click( object sender, EventArgs e )
		{
		}

		#endregion

		#region popup menu Analogic output

		/// <summary>
		/// Sets a manual-control bit for each selected analog output in AOSWAREA_ADDRESS, with
		/// eight outputs per byte and no special controller case. For example, a number of 10 after
		/// the three-character prefix gives addr 9, byte0 = 1, bit = 1. A null sender suppresses
		/// the messages and rethrows errors.
		/// </summary>
		private void m_mnuDACSetManual_Click( object sender, EventArgs e )
		{
			m_writingpossible = true;
			System.Threading.Monitor.Enter( DebugSemaphore );
			try
			{
				Cursor = Cursors.WaitCursor;

				PLC plc = this.GetCurrentPLC();
				foreach (ListViewItem item in lswDACs.SelectedItems)
				{
					DAC dac = (DAC) item.Tag;
					int addr = Convert.ToInt32(dac.Address.Substring("AO".Length + 1, 
						dac.Address.Length - "AO".Length - 1)) - 1;
					int bit = addr % 8;
					int byte0 = addr / 8;
					App.Channel.SRBitMemory(plc.Code, plc.AOSWAREA_ADDRESS + byte0, (byte)bit, true);
					Thread.Sleep(10);
				}
				Cursor = Cursors.Arrow;
				if (sender != null)
				{
					MessageBox.Show( App.Resources.GetString( "MESSAGE_OPERATIONCOMPLETED" ), App.Resources.GetString( "MESSAGE_CAPTION_IO" ), MessageBoxButtons.OK, MessageBoxIcon.Information );
				}
			}
			catch (Exception ex)
			{
				Cursor = Cursors.Arrow;
				if (sender != null)
				{
					MessageBox.Show( App.Resources.GetString( "MESSAGE_OPERATIONFAILED" ), App.Resources.GetString( "MESSAGE_CAPTION_IO" ), MessageBoxButtons.OK, MessageBoxIcon.Hand );
				}else{
					throw ex;}
			}finally
			{
				m_writingpossible = false;
			}
			System.Threading.Monitor.Exit( DebugSemaphore );
		}

		/// <summary>
		/// Clears the same AOSWAREA_ADDRESS bits that SetManual sets, with the same addressing and
		/// the same null-sender behaviour.
		/// </summary>
		private void m_mnuDACSetAuto_Click( object sender, EventArgs e )
		{
			m_writingpossible = true;
			System.Threading.Monitor.Enter( DebugSemaphore );
			try
			{
				Cursor = Cursors.WaitCursor;
				PLC plc = this.GetCurrentPLC();
				foreach (ListViewItem item in lswDACs.SelectedItems)
				{
					DAC dac = (DAC) item.Tag;
					int addr = Convert.ToInt32(dac.Address.Substring("AO".Length + 1, 
						dac.Address.Length - "AO".Length - 1)) - 1;
					int bit = addr % 8;
					int byte0 = addr / 8;
					App.Channel.SRBitMemory(plc.Code, plc.AOSWAREA_ADDRESS + byte0, (byte)bit, false);
					Thread.Sleep(10);
				}
				Cursor = Cursors.Arrow;
				if (sender != null)
				{
					MessageBox.Show( App.Resources.GetString( "MESSAGE_OPERATIONCOMPLETED" ), App.Resources.GetString( "MESSAGE_CAPTION_IO" ), MessageBoxButtons.OK, MessageBoxIcon.Information );
				}
			}
			catch (Exception ex)
			{
				Cursor = Cursors.Arrow;
				if (sender != null)
				{
					MessageBox.Show( App.Resources.GetString( "MESSAGE_OPERATIONFAILED" ), App.Resources.GetString( "MESSAGE_CAPTION_IO" ), MessageBoxButtons.OK, MessageBoxIcon.Hand );
				}else{				
					throw ex;}
			}finally
			{
				m_writingpossible = false;
			}
			System.Threading.Monitor.Exit( DebugSemaphore );
		}

		private void m_mnuDACTest_Click( object sender, EventArgs e )
		{
		}

		#endregion

		#endregion

		#region other event handlers

		private void MainForm_Load( object sender, EventArgs e )
		{
			// The splash screen is closed before any project load, so a load that takes a long
			// time does not leave it on screen.
			CloseSplash();

			//loads marg project
			if ( marg != "" )
			{
				try
				{
					// LastOpenPath is set only after LoadProject returns. A failing load is
					// swallowed and leaves the last path unchanged.
					this.LoadProject( marg );
					App.LastOpenPath = Path.GetDirectoryName( marg );
				}
				catch
				{
				}
			}

			// checking for a new version
			if ((DateTime.Now.Subtract(App.Settings.LastUpdateCheck).TotalDays) >= 1d)
			{
				// Processes pending window messages, such as the first paint, before starting the
				// network request.
				Application.DoEvents ();
				try
				{
					WebClient client = new WebClient ();
					client.DownloadStringCompleted += client_DownloadStringCompleted;
					client.DownloadStringAsync (new Uri ("http://updates.example//Software//UpdateModuloSketch6.xml"));
					// The timestamp is stamped whether or not starting the request throws. A
					// failed attempt therefore waits a full day before the next check, and the
					// settings file is saved in both cases.
					App.Settings.LastUpdateCheck = DateTime.Now;
				}
				catch
				{
					App.Settings.LastUpdateCheck = DateTime.Now;
				}
				ModuloSketchAppSettings.Save (App.GetDocumentsConfigPath () + "\\Settings.xml", App.Settings);
			}
		}

		/// <summary>
		/// Runs when the asynchronous download finishes. Because it was started from the UI thread,
		/// WebClient raises this event on that thread, so dialogs can be shown here. Download
		/// errors are ignored without a message.
		/// </summary>
		void client_DownloadStringCompleted( object sender, DownloadStringCompletedEventArgs e)
		{
			if (e.Error == null)
			{
				XmlSerializer test = new XmlSerializer (typeof(UpdateConfig));
				MemoryStream strl = new MemoryStream (new UTF8Encoding().GetBytes(e.Result));
				UpdateConfig updconf = null;
				try
				{
					// Malformed XML raises InvalidOperationException, which leaves updconf null so
					// that no update is offered.
					updconf = test.Deserialize(strl) as UpdateConfig;
				}
				catch (InvalidOperationException)
				{
				}
				strl.Close();
				if (updconf != null)
				{
					Version v = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version;
					// Packs the running assembly version into one comparable integer: Major *
					// 1,000,000 + Minor * 100,000 + Build. Revision is not included. For example,
					// 6.2.15 gives 6,000,000 + 200,000 + 15 = 6,200,015.
					int cur = v.Major * 1000 * 1000 + v.Minor*1000*100 + v.Build;
					// The && short-circuits, so the update dialog only appears when the published
					// LastVersion is larger. Accepting it closes the application through the exit
					// menu item.
					if ((updconf.LastVersion > cur) && (new UIUpdateVersion(updconf).ShowDialog() ==
						DialogResult.OK))
					{
						m_mnuExit.PerformClick ();
					}
				}
			}
		}


		/// <summary>
		/// Resets only the first selected alarm and does nothing when none is selected. The monitor
		/// is released in finally, so it is freed even if the reset throws.
		/// </summary>
		void mnuResetAlarm_Click(object sender, EventArgs e)
		{
			if (this.lswAlarms.SelectedItems.Count > 0)
			{
				System.Threading.Monitor.Enter( DebugSemaphore );
				try
				{
					this.CurrentPLC.ResetAlarm( ( AlarmVariable )this.lswAlarms.SelectedItems[0].Tag );
					MessageBox.Show( App.Resources.GetString( "MESSAGE_ALARMS_RESETSUCCESFULLY" ), App.Resources.GetString( "MESSAGE_CAPTION_ALARMS" ), MessageBoxButtons.OK, MessageBoxIcon.Information );
				}
				catch
				{
					MessageBox.Show( App.Resources.GetString( "MESSAGE_ALARMS_CANNOTRESET" ), App.Resources.GetString( "MESSAGE_CAPTION_ALARMS" ), MessageBoxButtons.OK, MessageBoxIcon.Error );
				}finally
				{
					System.Threading.Monitor.Exit( DebugSemaphore );
				}
			}
		}

		/// <summary>
		/// Resets every alarm on the current controller under the same monitor. Any exception is
		/// turned into the "cannot reset" message.
		/// </summary>
		void mnuResetAllAlarms_Click(object sender, EventArgs e)
		{
			System.Threading.Monitor.Enter( DebugSemaphore );
			try
			{
				this.CurrentPLC.ResetAlarms();
				MessageBox.Show( App.Resources.GetString( "MESSAGE_ALARMS_RESETSUCCESFULLY" ), App.Resources.GetString( "MESSAGE_CAPTION_ALARMS" ), MessageBoxButtons.OK, MessageBoxIcon.Information );
			}
			catch
			{
				MessageBox.Show( App.Resources.GetString( "MESSAGE_ALARMS_CANNOTRESET" ), App.Resources.GetString( "MESSAGE_CAPTION_ALARMS" ), MessageBoxButtons.OK, MessageBoxIcon.Error );
			}finally
			{
				System.Threading.Monitor.Exit( DebugSemaphore );
			}
		}
		#endregion

		#region Treeview drag&drop support

		/// <summary>
		/// Each tree's toolbar is enabled only while that tree holds focus, so at most one of them
		/// is active at a time.
		/// </summary>
		private void trwExplorer_ChangeFocus( object sender, EventArgs e )
		{
			tltExplorer.Enabled = trwExplorer.Focused;
			tltLibrary.Enabled = trwLibrary.Focused;
			tltTele.Enabled = trwTele.Focused;
			tltResources.Enabled = trwResources.Focused;
			tltFavourites.Enabled = trwFavourites.Focused;
		}

		#endregion

		#region Output window methods

		internal TextBox GetOutputTextBox()
		{
			return txtOutput;
		}
		internal void SetOutputVisible()
		{
			// Only switches tabs when the output page is currently part of the tab control.
			// Otherwise nothing happens.
			if (tab.TabPages.Contains(tabOutput))
				tab.SelectedTab = tabOutput;
		}

		#endregion

		#region synoptic related methods

		/// <summary>
		/// Renames a synoptic wherever it is shown, matching by Equals on the synoptic object. Both
		/// tree nodes and open UISynoptic windows get the text "description (name)", so "Boiler"
		/// with name "S1" becomes "Boiler (S1)".
		/// </summary>
		internal void ChangeSynopticDescription( SelriVo.Designer.WPFSynoptic synoptic, string newdescription )
		{
			// change description in synoptic list
			foreach ( TreeNode f in m_projectNode.TeleNode.SynopticNode.Nodes )
			{
				if ( f.Tag != null )
				if ( ( f is SynopticNode ) && ( f.Tag.Equals( synoptic ) ) )
				{
					// change title
					f.Text = newdescription + " (" + synoptic.Name + ")";
				}
			}
			// change description in window title

			foreach ( Form f in this.MdiChildren )
			if ( f is UISynoptic )
			{
				if ( ( ( UISynoptic )f ).Synoptic.Equals( synoptic ) )
				{
					f.Text = newdescription + " (" + synoptic.Name + ")";
				}
			}
		}

		// refills synoptic treeview

		internal void RefillSynoptics()
		{
			// Nodes are collected first and removed afterwards, because removing while enumerating
			// the same Nodes collection would shift it and skip entries. Children of area nodes
			// are listed as well. Nodes of other types under the synoptic branch are kept.
			List<TreeNode> nodes = new List<TreeNode>();
			foreach (TreeNode f in m_projectNode.TeleNode.SynopticNode.Nodes)
			{
				if (f is SynopticNode)
					nodes.Add(f);
				if (f is SynopticAreaNode)
				{
					nodes.Add(f);
					foreach (TreeNode child in f.Nodes)
						nodes.Add(child);
				}
			}

			foreach (TreeNode node in nodes)
				node.Remove();

			FillSynoptics();
		}

		/// <summary>
		/// Appends one DashboardNode per dashboard without clearing the branch, so the branch must
		/// be empty beforehand or the nodes are duplicated. Nothing is added when WPFProject is
		/// null.
		/// </summary>
		internal void FillDashboard()
		{
			if ( m_project.WPFProject != null )
			{
				foreach ( SelriVo.Serialization.Dashboard f in m_project.WPFProject.Dashboards )
				{
					// create and place node
					DashboardNode dn = new DashboardNode( f );
					m_projectNode.TeleNode.DashboardNode.Nodes.Add( dn );
				}
			}
		}

		internal void FillSynoptics()
		{
			// pos counts area-less synoptics only. Each is inserted at the top of the branch in
			// sorted order, ahead of any area nodes and other existing children.
			int pos = 0;
			if ( m_project.WPFProject != null )
			{
				// Sorts the project's own list in place, so the model order changes as well as the
				// tree order.
				m_project.WPFProject.Synoptics.Sort();
				foreach ( SelriVo.Designer.WPFSynoptic f in m_project.WPFProject.Synoptics )
				{
					// create and place node
					SynopticNode sn = new SynopticNode( f );

					// check if there's no area

					if ( f.Area == "" )
					{
						m_projectNode.TeleNode.SynopticNode.Nodes.Insert( pos++, sn );
					}
					else
					{

						// place item in area

						SynopticAreaNode san = null;
						// Area names are matched case-sensitively against existing node text. New
						// area nodes are appended at the end. For sorted A (no area), B (area X),
						// C (no area), the result is A, C, then X containing B.
						foreach ( TreeNode tn in m_projectNode.TeleNode.SynopticNode.Nodes )
						if ( tn is SynopticAreaNode )
						if ( tn.Text == f.Area )
						{
							san = (SynopticAreaNode)tn;
							break;
						}
						if ( san != null )
						{
							san.Nodes.Add( sn );
						}
						else
						{
							san = new SynopticAreaNode( f.Area );
							m_projectNode.TeleNode.SynopticNode.Nodes.Add( san );
							san.Nodes.Add( sn );
						}
					}
				}
			}
		}
		#endregion

		#region robot related methods

		/// <summary>
		/// Rebuilds controller nodes at the top of the project node after sorting the model list in
		/// place. ModifyProtocolParameters is called on every controller before its programs are
		/// collected for the node.
		/// </summary>
		internal void FillPLC()
		{
			m_project.PLCs.Sort();
			int pos = 0;
			// posr is where the next new area node goes. It advances for area-less controllers and
			// new area nodes, while pos advances only for area-less ones. For sorted P1 (no area),
			// P2 (area A), P3 (no area): P1 at 0, A at 1, P3 at 1, giving P1, P3, A.
			int posr = 0;
			foreach ( PLC f in m_project.PLCs )
			{
				f.ModifyProtocolParameters();

				ArrayList nodes = f.GetAllPrograms();

				// check if there's no category

				if ( f.Area == "" )
				{
					m_projectNode.Nodes.Insert( pos++, new PLCNode( f, nodes ) );
					posr++;
				}
				else
				{
					// add to a category

					PLCAreaNode ran = null;
					foreach ( TreeNode tn in m_projectNode.Nodes )
					if ( tn is PLCAreaNode )
					if ( tn.Text == f.Area )
					{
						ran = ( PLCAreaNode )tn;
						break;
					}
					if ( ran != null )
					{
						ran.Nodes.Add( new PLCNode( f, nodes ) );
					}
					else
					{
						ran = new PLCAreaNode( f.Area );
						m_projectNode.Nodes.Insert( posr++, ran );
						ran.Nodes.Add( new PLCNode( f, nodes ) );
					}
				}
			}
		}

		// refills robot treeview

		internal void RefillPLC()
		{
			// Same two-step removal as RefillSynoptics, limited to controller and controller-area
			// nodes. Other children of the project node, such as the tele branch, stay in place.
			List<TreeNode> nodes = new List<TreeNode>();
			foreach (TreeNode f in m_projectNode.Nodes)
			{
				if (f is PLCNode)
					nodes.Add(f);
				if (f is PLCAreaNode)
				{
					nodes.Add(f);
					foreach (TreeNode child in f.Nodes)
						nodes.Add(child);
			}
			}

			foreach (TreeNode node in nodes)
				node.Remove();

			FillPLC();
		}
		#endregion

		#region tele-robot tree view related methods

		/// <summary>
		/// Unlike the synoptic and controller refills, this clears the whole alarms branch first.
		/// Area-less alarms are inserted at the top in model order.
		/// </summary>
		internal void RefillTeleAllarm()
		{
			// empties tree view
			this.m_projectNode.TeleNode.AlarmsNode.Nodes.Clear();

			// refill fields
			int count = 0;

			foreach ( Scada.Server.Alarms.Alarm alarm in m_project.WPFProject.AlarmConfiguration.Alarms )
			{
				if ( alarm.Area == "" )
				{
					m_projectNode.TeleNode.AlarmsNode.Nodes.Insert( count++, new AlarmNode( alarm ) );
				}
				else
				{
					// not empty area, we add to node
					TreeNode node = null;
					foreach ( TreeNode nodeitem in m_projectNode.TeleNode.AlarmsNode.Nodes )
					if ( nodeitem is AlarmsAreaNode )
					if ( nodeitem.Text.ToLower () == alarm.Area.ToLower () )
					{
						node = nodeitem;
						break;
					}
					if ( node != null )
					{
						node.Nodes.Add( new AlarmNode( alarm ) );                    
					}
					else
					{
						AlarmsAreaNode newNode = new AlarmsAreaNode( alarm.Area );
						m_projectNode.TeleNode.AlarmsNode.Nodes.Add( newNode );
						newNode.Nodes.Add( new AlarmNode( alarm ) );
					}
				}
			}
		}

		/// <summary>
		/// Clears and rebuilds the users branch with one node per user, in configuration order and
		/// without grouping.
		/// </summary>
		internal void RefillTeleUsers()
		{
			// empties tree view
			this.m_projectNode.TeleNode.UsersNode.Nodes.Clear();

			// refills
			foreach ( Scada.Server.Security.User user in m_project.WPFProject.UserConfiguration.Users )
			{
				m_projectNode.TeleNode.UsersNode.Nodes.Add( new UserNode( user ) );
			}
		}

		/// <summary>
		/// Clears and rebuilds the trends branch from the data logger's trend list, in list order.
		/// </summary>
		internal void RefillTeleTrends()
		{
			// empties tree view
			this.m_projectNode.TeleNode.TrendsNode.Nodes.Clear();

			// refills
			foreach ( SelriVo.DataLogger.Trend trend in m_project.DataLogger.Trends )
			{
				m_projectNode.TeleNode.TrendsNode.Nodes.Add( new TrendNode( trend ) );
			}
		}

		/// <summary>
		/// Clears the historians branch first. It stays empty when the project has no Historians
		/// object.
		/// </summary>
		internal void RefillHistorians()
		{
			// empties tree view
			this.m_projectNode.TeleNode.HistoriansNode.Nodes.Clear();

			// refills
			if (m_project.Historians != null)
			foreach ( SelriVo.Historian.HistorianDataTable ht in m_project.Historians.HistorianDataTables )
			{
				m_projectNode.TeleNode.HistoriansNode.Nodes.Add( new HistorianNode( ht ) );
			}
		}

		private void ToolboxHost_ChildChanged(object sender, System.Windows.Forms.Integration.ChildChangedEventArgs e)
		{

		}
		#endregion

		/// <summary>
		/// Acts only when the active MDI child is a synoptic designer. Toggle buttons pass their
		/// current Pushed state: show-borders is inverted into HideBorders, while grid and snap
		/// pass it straight through. Rotations are relative, in degrees, with negative values for
		/// the left turn.
		/// </summary>
		private void tlbSynopticDesigner_ButtonClick(object sender, ToolBarButtonClickEventArgs e)
		{
			if (this.ActiveMdiChild is UISynoptic)
			{
				UISynoptic syportic = this.ActiveMdiChild as UISynoptic;
				if (e.Button == tlbBringFront)
					syportic.SynopticContainer.SelectionBringToFront ();
				else if (e.Button == tlbBringBack)
					syportic.SynopticContainer.SelectionBringToBack();
				else if (e.Button == tlbRotate90DX)
					syportic.SynopticContainer.RelativeRotate(90);
				else if (e.Button == tlbRotate90SX)
					syportic.SynopticContainer.RelativeRotate(-90);
				else if (e.Button == tlbRotate180)
					syportic.SynopticContainer.RelativeRotate(180);
				else if (e.Button == tlbFlipH)
					syportic.SynopticContainer.FlipH();
				else if (e.Button == tlbFlipV)
					syportic.SynopticContainer.FlipV();
				else if (e.Button == tlbShowBorders)
					syportic.SynopticContainer.HideBorders(!tlbShowBorders.Pushed);
				else if (e.Button == tlbDesShowGrid)
					syportic.SynopticContainer.SetShowGrid(tlbDesShowGrid.Pushed);
				else if (e.Button == tlbDesSnap)
					syportic.SynopticContainer.SetSnap (tlbDesSnap.Pushed);
			}
		}

		/// <summary>
		/// Enables only the z-order buttons and disables rotate and flip. Border, grid and snap
		/// buttons are not touched.
		/// </summary>
		internal void HMIDesignerEnableBringButtons()
		{
			tlbBringFront.Enabled = true;
			tlbBringBack.Enabled = true;
			tlbRotate90DX.Enabled = false;
			tlbRotate90SX.Enabled = false;
			tlbRotate180.Enabled = false;
			tlbFlipH.Enabled = false;
			tlbFlipV.Enabled = false;
		}

		/// <summary>
		/// Switches all seven selection buttons together. The border, grid and snap toggles keep
		/// their state.
		/// </summary>
		internal void HMIDesignerEnableButtons(bool enable)
		{
			tlbBringFront.Enabled = enable;
			tlbBringBack.Enabled = enable;
			tlbRotate90DX.Enabled = enable;
			tlbRotate90SX.Enabled = enable;
			tlbRotate180.Enabled = enable;
			tlbFlipH.Enabled = enable;
			tlbFlipV.Enabled = enable;
		}
	}

}
