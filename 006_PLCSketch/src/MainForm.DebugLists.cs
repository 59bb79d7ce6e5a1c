/*
 * Debug-mode handlers and list fillers for the main form's debug panels. Double-clicking an
 * activity message finds or loads the FBD program it points to and moves that program's window to
 * the message's location. The debug menu items fill m_blackdebuglist before setting DebugMode, and
 * GetAllPLCState skips the PLCs in that list when it polls each PLC's run and debug state. The
 * Fill methods rebuild the I/O, alarm, power, watch and property-watch list views from a PLC's
 * data. Watch deletion shares DebugSemaphore with GetPLCState's error handler.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Data;
using System.IO;
using System.Management;
using System.Threading;

using PLCSketch;
using PLCSketch.UI;
using System.Text;
using PLCSketch.Properties;
using RalroVio.Controls;

namespace PLCSketch
{
    public partial class MainForm : System.Windows.Forms.Form
    {
        #region Methods

        #region Events


        #region Activities

        /// <summary>
        /// Jumps from a double-clicked activity message to its place in an FBD program window. The
        /// message's finder names a PLC, a program and a sheet, and each is matched by name. If the
        /// program is already open in that PLC, the matching MDI window is used. Otherwise, if the
        /// PLC's program file list holds the name, the program is loaded from disk first.
        /// </summary>
        void lswActivities_DoubleClick(object sender, System.EventArgs e)
        {
            if (lswActivities.SelectedItems.Count > 0 && lswActivities.SelectedItems[0].Tag != null)
            {
                Message selectedmsg = (Message)lswActivities.SelectedItems[0].Tag;
                FBDMessageFinder finder = (FBDMessageFinder)selectedmsg.MessageFinder;

                // A message without a finder has no location to jump to.
                if (finder == null)
                    return;

                bool opened = false;

                foreach (PLC plc in m_project.PLCs)
                {
                    if (plc.Name == finder.PLCName)
                    {
                        // The flag is reset for each PLC with a matching name, so the load branch
                        // below is decided per PLC.
                        opened = false;
                        foreach (Program pr in plc.OpenPrograms)
                        {
                            if (pr.Name == finder.ProgramName)
                            {
                                // The program counts as open as soon as its name matches, even if
                                // it is not an FBD program or has no sheet of that name. In those
                                // cases no window is focused and nothing is loaded.
                                opened = true;
                                if (pr is FBDProgram)
                                {
                                    FBDProgram fbdp = (FBDProgram)pr;
                                    foreach (RalroVio.Controls.Diagram o in fbdp.Diagrams)
                                    {
                                        if (o.Name == finder.SheetName)
                                        {
                                            // Only the window whose Program is this very instance
                                            // is used. The break stops the window search once that
                                            // window has moved to the message.
                                            foreach (Form child in this.MdiChildren)
                                            {
                                                if (child is UIFBDProgram && ((UIFBDProgram)child).Program == pr)
                                                {
                                                    child.Focus();
                                                    ((UIFBDProgram)child).GoToLocation(selectedmsg);
                                                    child.Refresh();
                                                    break;
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                        // Loading only happens when no open program of this PLC matched the name
                        // and the name is one of the PLC's program files.
                        if (!opened && plc.ProgramsFile.Contains(finder.ProgramName))
                        {
                            //Program not found open it.
                            Program result;
                            string filename = Program.GetFileName(plc, finder.ProgramName);
                            // ProgramsFile and ProgramsFileTypes are read as parallel lists: the
                            // name's position in the first gives the type prefix in the second.
                            int index = plc.ProgramsFile.IndexOf(finder.ProgramName);

                            string prefix = (string)plc.ProgramsFileTypes[index];
                            LoadAndShowProgram(out result, plc, prefix, filename);
                            // The owning PLC is set on the loaded program after the load returns.
                            // Then the new program's window is found the same way as an already
                            // open one.
                            result.PLC = plc;
                            foreach (Form child in this.MdiChildren)
                            {
                                if (child is UIFBDProgram && ((UIFBDProgram)child).Program == result)
                                {
                                    child.Focus();
                                    ((UIFBDProgram)child).GoToLocation(selectedmsg);
                                    child.Refresh();
                                    break;
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Delete removes the first selected watch from the current PLC's watch list and from the
        /// list view, and hides the value editor. Other selected items stay.
        /// </summary>
        void lswWatches_KeyDown(object sender, KeyEventArgs e)
        {
            if (lswWatches.SelectedItems.Count > 0 && e.KeyCode == Keys.Delete)
            {
                PLC plc = GetCurrentPLC();
                if (plc != null)
                {
                    // DebugSemaphore is held so that the watch collection and its list view change
                    // as one step relative to other code that takes the same lock.
                    Monitor.Enter(DebugSemaphore);
                    plc.Watches.Remove(lswWatches.SelectedItems[0].Tag);
                    lswWatches.SelectedItems[0].Remove();
                    txtWatchModifier.Visible = false;
                    Monitor.Exit(DebugSemaphore);
                }
            }
        }

        #endregion Activities

        /// <summary>
        /// Opens the exchange-variable dialog for the current PLC cast to DDCWce; a PLC of another
        /// type is passed as null. Changes are applied only when the dialog returns OK.
        /// </summary>
        private void m_mnuPLCExchangeVariables_Click(object sender, System.EventArgs e)
        {
            UIExchangeVariables vard = new UIExchangeVariables(GetCurrentPLC() as DDCWce);

            if (vard.ShowDialog(this) == DialogResult.OK)
            {
                foreach (XExchangeIOVariable var in vard.m_ModifiedVariables)
                {
                    // Each modified variable is applied first. Then program references to the
                    // removed variables are dropped in one call.
                    CurrentPLC.AdjustChanges(var, false);
                }
                CurrentPLC.RemoveVariableProgramReference(vard.m_RemovedVariables);
                // The force flag together with assigning CurrentPLC to itself makes the setter
                // rebuild the views even though the PLC has not changed.
                m_forceCurrentPLC = true;
                CurrentPLC = CurrentPLC;//refresh visual
                if (this.ActiveMdiChild != null)
                    this.ActiveMdiChild.Refresh();
            }
        }

        #endregion Events

        #region Other Methods

        /// <summary>
        /// Clearing the tree selection before reloading makes the next node click load its
        /// properties again, even for the same node.
        /// </summary>
        private void ProgramUI_Closed(object sender, System.EventArgs e)
        {
            //deselect the tree node for loading properties.
            trwExplorer.SelectedNode = null;
            LoadResources();
        }

        private void m_mnuDebugActivate_Click(object sender, System.EventArgs e)
        {
            // Global debug mode starts with an empty blacklist, so GetAllPLCState polls every PLC
            // in the project.
            m_blackdebuglist.Clear();//reset this list if necesary
            DebugMode = true;
        }

        private void m_mnuDebugDeactivate_Click(object sender, System.EventArgs e)
        {
            m_blackdebuglist.Clear();//reset this list if necesary
            DebugMode = false;
        }

        /// <summary>
        /// Debugs only the current PLC: every other PLC in the project goes into the blacklist, so
        /// the poll skips it and marks it as not debugging. If there is no current PLC, every PLC
        /// is blacklisted.
        /// </summary>
        private void m_mnuPLCDebugActivate_Click(object sender, System.EventArgs e)
        {
            m_blackdebuglist.Clear();//reset this list if necesary
            PLC plc = GetCurrentPLC();
            foreach (PLC iterPlc in m_project.PLCs)
            {
                if (iterPlc != plc)
                    m_blackdebuglist.Add(iterPlc);
            }

            DebugMode = true;
        }

        /// <summary>
        /// Syncs the run and stop toolbar buttons with a PLC's state. Outside debug mode all three
        /// controls are disabled. In debug mode they change only when the PLC answered the last
        /// poll. Otherwise they keep their previous state.
        /// </summary>
        void PLCControlRunStopButtons(PLC plc)
        {
            if (!m_debugMode)
            {
                tlbPlay.Enabled = false;
                tlbStop.Enabled = false;
                panDebug.Enabled = false;
            }
            else
            {
                if (plc.Debugging)
                {
                    tlbDebug.Enabled = true;
                    // Play and stop are mutually exclusive: a running PLC (Run true) enables only
                    // stop, and a stopped one enables only play.
                    tlbPlay.Enabled = !plc.Run;
                    tlbStop.Enabled = plc.Run;
                    tlbDebug.Refresh();
                    panDebug.Enabled = true;

                    // The PLC's tree node is found by its Tag under the project node, and only the
                    // first match has its debug icon updated.
                    foreach (TreeNode node in m_projectNode.Nodes)
                    {
                        if (node is PLCNode && (node as PLCNode).Tag == plc)
                        {
                            UpdatePLCDebugIcon(node);
                            break;
                        }
                    }

                    // Pending window messages are processed so the enabled states and icon repaint
                    // right away.
                    Application.DoEvents();
                }
            }
        }

        /// <summary>
        /// Refreshes a PLC's Run and Debugging flags by pinging it over the shared channel. Both
        /// flags are cleared first, so a failed ping or a communication exception leaves the PLC
        /// marked as stopped and not debugging.
        /// </summary>
        void GetPLCState(PLC plc)
        {
            try
            {
                plc.Run = false;
                plc.Debugging = false;

                if (App.Channel.Ping(plc.Code))
                {
                    // The run state is only read from a PLC that answered the ping. Answering is
                    // what marks the PLC as debugging.
                    plc.Run = plc.GetRunState();
                    plc.Debugging = true;
                }
                else
                {
                    plc.Debugging = false;
                }
            }
            catch (LorleLor.IO.IOException e)
            {
                // This handler releases DebugSemaphore while reporting, if the caller holds it, and
                // takes it back before returning; the lock is left held for the caller to release.
                bool held = Monitor.IsEntered(DebugSemaphore);
                if (held)
                    Monitor.Exit(DebugSemaphore);

                // Three specific channel error codes each select their own resource message. Any
                // other code falls through to the generic communication error. Every message is
                // formatted with the PLC's name and code, and all of them use the same context
                // string.
                if ((int)e.ErrorCode == -1073477088)
                {
                    App.AddError(new Error(
                        String.Format(App.Resources.GetString("DEBUG_ERROR_PLCNOTCONNECT"), plc.Name, plc.Code),
                        String.Format(App.Resources.GetString("DEBUG_CONTEXT_PLC"), plc.Name, plc.Code)));
                }
                else if ((int)e.ErrorCode == -1073477087)
                {
                    App.AddError(new Error(
                        String.Format(App.Resources.GetString("DEBUG_ERROR_PLCCRCERROR"), plc.Name, plc.Code),
                        String.Format(App.Resources.GetString("DEBUG_CONTEXT_PLC"), plc.Name, plc.Code)));
                }
                else if ((int)e.ErrorCode == -1073477083)
                {
                    App.AddError(new Error(
                        String.Format(App.Resources.GetString("DEBUG_ERROR_PLCMEMPROTECT"), plc.Name, plc.Code),
                        String.Format(App.Resources.GetString("DEBUG_CONTEXT_PLC"), plc.Name, plc.Code)));
                }
                else
                {
                    App.AddError(new Error(
                        String.Format(App.Resources.GetString("DEBUG_ERROR_PLCCOMERROR"), plc.Name, plc.Code),
                        String.Format(App.Resources.GetString("DEBUG_CONTEXT_PLC"), plc.Name, plc.Code)));
                }

                if (held)
                    Monitor.Enter(DebugSemaphore);
            }
        }

        /// <summary>
        /// Polls every project PLC that is not in the blacklist, one after another. A null
        /// blacklist polls all of them. Blacklisted PLCs are marked not debugging without
        /// contacting them.
        /// </summary>
        void GetAllPLCState(List<PLC> blacklist)
        {
            foreach (PLC plc in m_project.PLCs)
            {
                if (blacklist == null || !blacklist.Contains(plc))
                {
                    GetPLCState(plc);
                    // The 100 ms pause after each poll blocks the calling thread. Three polled
                    // PLCs take at least 300 ms plus their ping times.
                    System.Threading.Thread.Sleep(100);
                }
                else
                {
                    plc.Debugging = false;
                }
            }
        }

        /// <summary>
        /// Ends debug mode through the DebugMode setter. StopOnlyDebug below does the same thing.
        /// </summary>
        private void StopDebug()
        {
            DebugMode = false;
        }

        private void StopOnlyDebug()
        {
            DebugMode = false;
        }

        /// <summary>
        /// Rebuilds the four I/O list views from the PLC's boards. Each list view and its backing
        /// list (m_ADCs, m_DACs, m_DOs, m_DIs) are cleared together and filled in the same order,
        /// so a row index in a view is also the object's index in its list.
        /// </summary>
        internal void FillIOs(PLC plc)
        {
            lswADCs.Items.Clear();
            lswDACs.Items.Clear();
            lswDIs.Items.Clear();
            m_ADCs.Clear();
            m_DACs.Clear();
            m_DOs.Clear();
            lswDOs.Items.Clear();
            m_DIs.Clear();

            foreach (ADC o in plc.Boards.ADCs)
            {
                ListViewItem.ListViewSubItem[] data = new ListViewItem.ListViewSubItem[] {
					new ListViewItem.ListViewSubItem(),
					new ListViewItem.ListViewSubItem(),
					new ListViewItem.ListViewSubItem(),
					new ListViewItem.ListViewSubItem(),
					new ListViewItem.ListViewSubItem()
				};

                data[0].Text = o.Name;
                // Columns that are not filled here are set to "-". ADC rows put the remark in
                // column 3, while DAC and DO rows put it in column 4.
                data[1].Text = "-";
                data[2].Text = "-";
                data[3].Text = o.Remark;
                data[4].Text = "-";

                ListViewItem item = new ListViewItem(data, 0);
                lswADCs.Items.Add(item);
                m_ADCs.Add(o);
                item.Tag = o;
            }

            foreach (DAC o in plc.Boards.DACs)
            {
                ListViewItem.ListViewSubItem[] data = new ListViewItem.ListViewSubItem[] {
					new ListViewItem.ListViewSubItem(),
					new ListViewItem.ListViewSubItem(),
					new ListViewItem.ListViewSubItem(),
					new ListViewItem.ListViewSubItem(),
					new ListViewItem.ListViewSubItem()
				};
                data[0].Text = o.Name;
                data[1].Text = "-";
                data[2].Text = "-";
                data[3].Text = "-";
                data[4].Text = o.Remark;
                ListViewItem item = new ListViewItem(data, 0);
                lswDACs.Items.Add(item);
                m_DACs.Add(o);
                item.Tag = o;
            }


            foreach (DO o in plc.Boards.DOs)
            {
                ListViewItem.ListViewSubItem[] data = new ListViewItem.ListViewSubItem[] {
					new ListViewItem.ListViewSubItem(),
					new ListViewItem.ListViewSubItem(),
					new ListViewItem.ListViewSubItem(),
					new ListViewItem.ListViewSubItem(),
					new ListViewItem.ListViewSubItem()
				};
                data[0].Text = o.Name;
                data[1].Text = "-";
                data[2].Text = "-";
                data[3].Text = "-";
                data[4].Text = o.Remark;
                ListViewItem item = new ListViewItem(data, 0);
                lswDOs.Items.Add(item);
                m_DOs.Add(o);
                item.Tag = o;
            }

            // Digital input rows have only three columns, with the remark last.
            foreach (DI o in plc.Boards.DIs)
            {
                ListViewItem.ListViewSubItem[] data = new ListViewItem.ListViewSubItem[] {
					new ListViewItem.ListViewSubItem(),
					new ListViewItem.ListViewSubItem(),
					new ListViewItem.ListViewSubItem()
				};
                data[0].Text = o.Name;
                data[1].Text = "-";
                data[2].Text = o.Remark;
                ListViewItem item = new ListViewItem(data, 0);
                lswDIs.Items.Add(item);
                m_DIs.Add(o);
                item.Tag = o;
            }
        }

        /// <summary>
        /// Rebuilds the alarm list and resets the alarm sampling counters and first-loop flags.
        /// Only alarm variables with a non-blank remark are listed and marked for debugging.
        /// plc.DebugAlarm becomes true if at least one is listed.
        /// </summary>
        internal void FillAlarms(PLC plc)
        {
            lswAlarms.Items.Clear();

            int idxalarm = 0;
            plc.DebugAlarm = false;
            m_samplen = 0;
            m_alarmsample = 0;
            m_endfirstalarmloop = false;
            m_endfirsttracealarmloop = false;

            // idxalarm counts every alarm variable, listed or not, so entry i of plc.DebugAlarms
            // belongs to the i-th alarm variable. DebugAlarms needs an entry for each alarm.
            // Example: [Alarm A, remark ""], [Int X], [Alarm B, remark "Hi"] gives A index 0 with
            // ToDebug false, skips X, and gives B index 1 with ToDebug true and one row.
            foreach (Variable var in plc.Variables)
            {
                if (var is AlarmVariable)
                {
                    ((AllEvent)plc.DebugAlarms[idxalarm]).ToDebug = false;
                    // Trim makes a whitespace-only remark count as blank, so that alarm is left
                    // out.
                    if (var.Remark.Trim() != "")
                    {
                        plc.DebugAlarm = true;
                        ((AllEvent)plc.DebugAlarms[idxalarm]).ToDebug = true;

                        ListViewItem.ListViewSubItem[] data = new ListViewItem.ListViewSubItem[] {
                        new ListViewItem.ListViewSubItem(),
                        new ListViewItem.ListViewSubItem(),
                        new ListViewItem.ListViewSubItem(),
                        new ListViewItem.ListViewSubItem(),
                        new ListViewItem.ListViewSubItem()
                        };
                        data[0].Text = var.Name;
                        data[1].Text = var.Remark;
                        data[2].Text = "-";
                        data[3].Text = App.Resources.GetString("STRING_READING");
                        data[4].Text = App.Resources.GetString("STRING_READING");

                        ListViewItem item = new ListViewItem(data, 0);
                        item.ImageIndex = 0;
                        item.Tag = var;
                        item.ForeColor = System.Drawing.Color.Black;
                        item.BackColor = SystemColors.Window;
                        lswAlarms.Items.Add(item);
                    }
                    idxalarm++;
                }
            }
        }

        /// <summary>
        /// Resets the power sample counter and fills the log list with five fixed rows numbered 0
        /// to 4. Every value column shows the reading placeholder.
        /// </summary>
        internal void FillPower(PLC plc)
        {
            lswLogs.Items.Clear();
            m_powersample = 0;
            for (int i = 0; i < 5; i++)
            {
                ListViewItem.ListViewSubItem[] data = new ListViewItem.ListViewSubItem[] {
                new ListViewItem.ListViewSubItem(),
                new ListViewItem.ListViewSubItem(),
                new ListViewItem.ListViewSubItem(),
                new ListViewItem.ListViewSubItem(),
                new ListViewItem.ListViewSubItem()
                };
                data[0].Text = i.ToString();
                data[1].Text = App.Resources.GetString("STRING_READING");
                data[2].Text = App.Resources.GetString("STRING_READING");
                data[3].Text = App.Resources.GetString("STRING_READING");
                data[4].Text = App.Resources.GetString("STRING_READING");

                ListViewItem item = new ListViewItem(data, 0);
                lswLogs.Items.Add(item);
            }

        }

        /// <summary>
        /// Lists the PLC's watches that have a non-empty address, in seven columns, greyed until
        /// values arrive.
        /// </summary>
        internal void FillWatches(PLC plc)
        {
            lswWatches.Items.Clear();

            foreach (Watch Var in plc.Watches)
            {
                if (Var.Address != "")
                {
                    ListViewItem.ListViewSubItem[] data = new ListViewItem.ListViewSubItem[7] {
					new ListViewItem.ListViewSubItem(),
					new ListViewItem.ListViewSubItem(),
					new ListViewItem.ListViewSubItem(),
			        new ListViewItem.ListViewSubItem(),
					new ListViewItem.ListViewSubItem(),
                    new ListViewItem.ListViewSubItem(),
                    new ListViewItem.ListViewSubItem()
				};
                    data[0].Text = Var.Name;
                    data[1].Text = Var.Remark;
                    // Bit 64 of the type marks an array, and the low four bits select the base
                    // type string. Example: Type 67 has bit 64 set, and 67 & 0xF = 3, so the
                    // column shows TypeStrings[3] + " Array".
                    if (((int)Var.Type & 64) == 0)
                        data[2].Text = RalroVio.Controls.Pin.TypeStrings[(int)Var.Type];
                    else
                        data[2].Text = RalroVio.Controls.Pin.TypeStrings[(int)Var.Type & 0xF] + " Array";
                    // The address column shows the symbolic address followed by the absolute
                    // address in eight lowercase hex digits. For example, 4096 becomes
                    // "(0x00001000)".
                    data[3].Text = string.Format("{0} (0x{1:x8})", Var.Address, Var.AbsoluteAddress);
                    data[4].Text = Var.Value;
                    data[5].Text = Var.hexValue;
                    data[6].Text = Var.euValue;
                    ListViewItem item = new ListViewItem(data, 0);
                    item.ImageIndex = 0;
                    item.Tag = Var;
                    item.ForeColor = System.Drawing.Color.Gray;
                    item.BackColor = SystemColors.Window;
                    lswWatches.Items.Add(item);
                }
            }
        }

        /// <summary>
        /// Same seven-column layout as FillWatches but for the form's PropertyWatches. Every watch
        /// is listed, and the type text is looked up with the full Type value, with no array-bit
        /// handling.
        /// </summary>
        internal void FillPropertyWatches()
        {
            lswPropertyWatches.Items.Clear();

            foreach (Watch Var in PropertyWatches)
            {
                ListViewItem.ListViewSubItem[] data = new ListViewItem.ListViewSubItem[7] {
					new ListViewItem.ListViewSubItem(),
					new ListViewItem.ListViewSubItem(),
					new ListViewItem.ListViewSubItem(),
                    new ListViewItem.ListViewSubItem(),
					new ListViewItem.ListViewSubItem(),
                    new ListViewItem.ListViewSubItem(),
				    new ListViewItem.ListViewSubItem(),
				};
                data[0].Text = Var.Name;
                data[1].Text = Var.Remark;
                data[2].Text = RalroVio.Controls.Pin.TypeStrings[(int)Var.Type];
                data[3].Text = $"{Var.Address} (0x{Var.AbsoluteAddress:x8})";
                data[4].Text = Var.Value;
                data[5].Text = Var.hexValue;
                data[6].Text = Var.euValue;
                ListViewItem item = new ListViewItem(data, 0);
                item.ImageIndex = 0;
                item.Tag = Var;
                item.ForeColor = System.Drawing.Color.Gray;
                item.BackColor = SystemColors.Window;
                lswPropertyWatches.Items.Add(item);
            }
        }

        /// <summary>
        /// Each board menu opens a modal list editor for the current PLC and then reloads
        /// resources, whatever the dialog result, so the views pick up edits.
        /// </summary>
        private void m_mnuPLCADCBoards_Click(object sender, EventArgs e)
        {
            UIADCList list = new UIADCList(GetCurrentPLC());
            list.ShowDialog(this);
            LoadResources();
        }

        private void m_mnuPLCDACBoards_Click(object sender, EventArgs e)
        {
            UIDACList list = new UIDACList(GetCurrentPLC());
            list.ShowDialog(this);
            LoadResources();
        }

        private void m_mnuPLCDIBoards_Click(object sender, EventArgs e)
        {
            UIDIList list = new UIDIList(GetCurrentPLC());
            list.ShowDialog(this);
            LoadResources();
        }

        private void m_mnuPLCDOBoards_Click(object sender, EventArgs e)
        {
            UIDOList list = new UIDOList(GetCurrentPLC());
            list.ShowDialog(this);
            LoadResources();
        }

        private void m_mnuPLCAlarms_Click(object sender, EventArgs e)
        {
            PLC plc = GetCurrentPLC();
            // The variable dialog is restricted to alarm variables, and its title is formatted
            // with the PLC's name.
            UIVariables v = new UIVariables(plc.Variables, plc, UIVariables.Filter.ALARMS, String.Format(App.Resources.GetString("STRING_PLCALARMSVARIABLES"), plc.Name), false);
            v.ShowDialog(this);
            LoadResources();
        }

        /// <summary>
        /// Sends an alarm reset to the current PLC and logs timestamped start and result lines in
        /// the output tab, which is cleared first.
        /// </summary>
        private void m_mnuPLCResetAlarms_Click(object sender, EventArgs ev)
        {
            PLC plc = GetCurrentPLC();

            //Open the channel
            try
            {
                tab.SelectedTab = tabOutput;
                App.OutputWindow.Text = "";
                App.AddOutputString(String.Format(App.Resources.GetString("STRING_RESETALARMS_START"),
                    DateTime.Now.ToLongTimeString()));

                App.Channel.Open(App.ConnectionType);
                //Reset Alarms
                plc.ResetAlarms();

                App.AddOutputString(String.Format(App.Resources.GetString("STRING_RESETALARMS_OK"),
                    DateTime.Now.ToLongTimeString()));
            }
            catch (LorleLor.IO.IOException e)
            {
                // Channel I/O errors get the channel's own error output for this PLC. Any other
                // exception only logs the failure line.
                App.OutputComChannelError(e, plc);
            }
            catch
            {
                App.AddOutputString(String.Format(App.Resources.GetString("STRING_RESETALARMS_BAD"),
                        DateTime.Now.ToLongTimeString()));
            }
            finally
            {
                // The channel is closed on every path, including when Open itself threw.
                App.Channel.Close();
            }

        }

        /// <summary>
        /// Downloads farm settings only after a login dialog returns OK with a username and
        /// password equal to the PLC's advanced credentials. A cancel or a mismatch does nothing
        /// beyond having switched to the output tab.
        /// </summary>
        private void m_mnuPLCDownloadFarmSettings_Click(object sender, EventArgs e)
        {
            tab.SelectedTab = tabOutput;
            PLC plc = GetCurrentPLC();
            RalroVio.Forms.Login login = new RalroVio.Forms.Login();

            if (login.ShowDialog(this) == DialogResult.OK &&
                login.Password == plc.AdvancedPassword &&
                login.Username == plc.AdvancedUsername)
            {
                // The download runs on the UI thread, so the wait cursor stays until
                // DownloadFarmSetting returns.
                this.Cursor = Cursors.WaitCursor;
                Uploader uploader = new Uploader(this.Project);
                uploader.DownloadFarmSetting(plc);
                this.Cursor = Cursors.Arrow;
            }
        }

        #endregion Other Methods

        #endregion Methods
    }
}
