/*
 * Drives the project explorer tree of the main window: a right click opens a context menu picked
 * by the type of the selected node, a selection change sets the current PLC, and a double click
 * opens or brings forward the editor window for the node. The CurrentPLC setter is the hub. It
 * records the PLC in the project, fills the board panel, reloads the block library when the PLC
 * family changes, and refreshes the I/O, watch and alarm views and the debug graph through
 * SetDebugPlc. It then calls ControlMenu, which recomputes which menus, toolbars and side panels
 * show from m_project, the active MDI child, the debug flag and the current PLC. The PLC swap and
 * ControlMenu run while DebugSemaphore is held, and resources are reloaded only after it is
 * released.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Resources;
using System.Threading;
using System.Windows.Forms;
using PLCSketch.Resources;
using PLCSketch.UI;
using System.Linq;
using SelriVo.Icons;
using SelriVo.Designer;
using System.Management;
using SelriVo.Serialization;
using SelriVo.DataLogger;
using SelriVo.IO;
using SelriVo.Runtime;
using PLCSketch.ScriptEditor;

namespace PLCSketch
{
    public partial class MainForm : Form
    {
        /// <summary>
        /// Acts only on a right click while a node is selected, and does nothing in debug mode. The
        /// tests are separate ifs, not an else-if chain, so a node that matches more than one test
        /// gets each matching menu in turn.
        /// </summary>
        private void trwExplorer_MouseDown(object sender, MouseEventArgs e)
        {
            if (trwExplorer.SelectedNode != null && e.Button == MouseButtons.Right)
            {
                if (DebugMode)
                    return;
                // The tests read the node clicked on: under Mono a menu runs the picked command before Show
                // returns, and a command that moves the selection (Add Program, Modify, Duplicate) opened the
                // next node's menu too.
                TreeNode node = trwExplorer.SelectedNode;
                if (node is ProjectNode)
                {
                    m_mnuExplorerProject.Show(trwExplorer, new Point(e.X, e.Y));
                }
                if (node is PLCNode)
                {
                    m_mnuPLCExplorer.Show(trwExplorer, new Point(e.X, e.Y));
                }
                // Adding a synoptic is always offered from the synoptic branch, but removing one
                // is enabled only when a single synoptic, not the folder, is selected.
                if (node is SynopticNode || node is SynopticsNode)
                {
                    m_mnuSupervisionAddSynoptic.Enabled = true;
                    m_mnuSupervisionRemoveSynoptic.Enabled = trwExplorer.SelectedNode != null && trwExplorer.SelectedNode is SynopticNode;
                    m_mnuSupervisionExplorer.Show(trwExplorer, new Point(e.X, e.Y));
                }
                if (node is DashboardNode || node is DashboardsNode)
                {
                    m_mnuSupervisionAddDashboard.Enabled = true;
                    m_mnuSupervisionRemoveDashboard.Enabled = trwExplorer.SelectedNode != null && trwExplorer.SelectedNode is DashboardNode;
                    m_mnuDashboardExplorer.Show(trwExplorer, new Point(e.X, e.Y));
                }
                // An area node reuses the synoptic menu with both add and remove disabled, so only
                // that menu's other commands can be used from it.
                if (node is SynopticAreaNode)
                {
                    m_mnuSupervisionAddSynoptic.Enabled = false;
                    m_mnuSupervisionRemoveSynoptic.Enabled = false;
                    m_mnuSupervisionExplorer.Show(trwExplorer, new Point(e.X, e.Y));
                }
                if (node is UsersNode || node is UserNode)
                {
                    m_mnuUserProperty.Enabled = trwExplorer.SelectedNode != null && trwExplorer.SelectedNode is UserNode;
                    m_mnuSupervisionRemoveUser.Enabled = trwExplorer.SelectedNode != null && trwExplorer.SelectedNode is UserNode;
                    m_mnuUsersExplorer.Show(trwExplorer, new Point(e.X, e.Y));
                }
                if (node is AlarmsNode || node is AlarmNode)
                {
                    m_mnuAlarmProperty.Enabled = trwExplorer.SelectedNode != null && trwExplorer.SelectedNode is AlarmNode;
                    m_mnuSupervisionRemoveAlarm.Enabled = trwExplorer.SelectedNode != null && trwExplorer.SelectedNode is AlarmNode;
                    mnu_AlarmsExplorer.Show(trwExplorer, new Point(e.X, e.Y));
                }
                // Because && binds tighter than ||, the HistorianDB exclusion applies only to a
                // TrendNode. A TrendsNode folder always gets the trends menu, while a TrendNode
                // whose Tag is a HistorianDB gets none here.
                if ((node is TrendsNode) ||
                    (node is TrendNode) && !(node.Tag is  SelriVo.DataLogger.HistorianDB))
                {
                    m_mnuSupervisionTrendProperty.Enabled = trwExplorer.SelectedNode != null && trwExplorer.SelectedNode is TrendNode;
                    m_mnuSupervisionRemoveTrend.Enabled = trwExplorer.SelectedNode != null && trwExplorer.SelectedNode is TrendNode;
                    mnu_TrendsExplorer.Show(trwExplorer, new Point(e.X, e.Y));
                }

                if (node is HistoriansNode || node is HistorianNode)
                {
                    m_mnuSupervisionHistorianProperty.Enabled = trwExplorer.SelectedNode != null && trwExplorer.SelectedNode is HistorianNode;
                    m_mnuSupervisionRemoveHistorian.Enabled = trwExplorer.SelectedNode != null && trwExplorer.SelectedNode is HistorianNode;
                    mnu_Historians.Show(trwExplorer, new Point(e.X, e.Y));
                }

                if (node is ProgramsNode)
                {
                    Point p = new Point(e.X, e.Y);
                    m_mnuPLCPrograms.Show(trwExplorer, p);
                }
                if (node is HMIsNode || node is HMITreeNode)
                {
                    // Paste is offered only after an HMI has been copied into m_copyhmi. Copy and
                    // delete also require Index > 0, so the first HMI under its parent can be
                    // neither copied nor deleted.
                    m_mnuHMIPaste.Enabled = m_copyhmi != null;
                    m_mnuHMICopy.Enabled = trwExplorer.SelectedNode is HMITreeNode && trwExplorer.SelectedNode.Index > 0;
                    m_mnuHMIDelete.Enabled = trwExplorer.SelectedNode is HMITreeNode && trwExplorer.SelectedNode.Index > 0;
                    m_mnuHMIProperties.Enabled = trwExplorer.SelectedNode is HMITreeNode;
                    Point p = new Point(e.X, e.Y);
                    m_mnuHMIExplorer.Show(trwExplorer, p);
                }
                // A PanelsNode passes both this test and the next one, so for the panels folder
                // the panel menu and then the touch-panel menu are shown.
                if (node is PanelsNode || node is PanelTreeNode)
                {
                    m_mnuPanelPaste.Enabled = m_copypanel != null;
                    m_mnuPanelCopy.Enabled = trwExplorer.SelectedNode is PanelTreeNode;
                    m_mnuPanelDelete.Enabled = trwExplorer.SelectedNode is PanelTreeNode;
                    m_mnuPanelProperties.Enabled = trwExplorer.SelectedNode is PanelTreeNode;
                    Point p = new Point(e.X, e.Y);
                    m_mnuPanelExplorer.Show(trwExplorer, p);
                }
                if (node is PanelsNode || node is PanelTouchTreeNode)
                {
                    m_mnuPanelTouchDelete.Enabled = trwExplorer.SelectedNode is PanelTouchTreeNode;
                    m_mnuPanelTouchProperties.Enabled = trwExplorer.SelectedNode is PanelTouchTreeNode;
                    Point p = new Point(e.X, e.Y);
                    m_mnuPanelTouchExplorer.Show(trwExplorer, p);
                }

                if (node is ProgramNode)
                {
                    Point p = new Point(e.X, e.Y);
                    m_mnuProgram.Show(trwExplorer, p);
                }
            }
        }
        /// <summary>
        /// Setting this property does far more than store the value. It updates the project, the
        /// status bar, the library, the debug views and the menus, and can switch the active
        /// program window.
        /// </summary>
        public PLC CurrentPLC
        {
            get
            {
                return m_currentplc;
            }
            set
            {
                // Re-selecting the same non-null PLC is skipped unless m_forceCurrentPLC is set.
                // Setting null always runs the full update.
                if (!m_forceCurrentPLC && value != null && value == m_currentplc)
                    return;
                // The force flag is good for one pass only and is cleared as soon as it has let a
                // call through.
                m_forceCurrentPLC = false;
                if (App.CurrentProject != null)
                {
                    App.CurrentProject.CurrentPLC = value;
                }
                // Keeps a registry of opened PLCs keyed by Path; a PLC whose path is already
                // present is not added again.
                if (value != null && App.CurrentProject.m_PLCOpened.ContainsKey(value.Path) == false)
                    App.CurrentProject.m_PLCOpened.Add(value.Path, value);
                // DebugSemaphore is held from here until after ControlMenu, so the swap of
                // m_currentplc and the views built from it happen as one step with respect to
                // other users of that lock.
                Monitor.Enter(DebugSemaphore);
                // The previous PLC is kept so the library is reloaded only when the PLC family
                // actually changes.
                PLC oldplc = m_currentplc;
                m_currentplc = value;
                bool nullplc = true;

                // The debug toolbar buttons are hidden on every change; nothing later in this
                // setter shows them again.
                btnResetSlot.Visible = false;
                btnDiagnosticSlave.Visible = false;
                tlbSepDebug.Visible = false;

                if (value != null)
                {
                    /* show board name and I/O counts in the board-info panel */
                    string szBpsName = m_currentplc.Name + string.Format(" - {0}({0:X2}H)", m_currentplc.Code);
                    txtBoardName.Text = szBpsName;

                    int analogueInputNum = m_currentplc.Boards.ADCs.Count;
                    int analogueOutputNum = m_currentplc.Boards.DACs.Count;
                    int digitalInputNum = m_currentplc.Boards.DIs.Count;
                    int digitalOutputNum = m_currentplc.Boards.DOs.Count;
                    string szBpsIO = string.Format("AI:{0} DI:{1} AO:{2} DO:{3}", analogueInputNum, digitalInputNum, analogueOutputNum, digitalOutputNum);
                    txtBoardIO.Text = szBpsIO;

                    // Stand-alone PLCs get no logs tab. The library is reloaded when moving
                    // between a GPANEL and a non-GPANEL stand-alone, or when coming from any
                    // non-stand-alone PLC. Two stand-alones of the same GPANEL kind share the
                    // loaded library.
                    if (m_currentplc is StandAlonePLC)
                    {
                        if (tab.Controls.Contains(tabLogs))
                            tab.Controls.Remove(tabLogs);
                        CreateOtherDiagnosticStandAlone();
                        if (oldplc is PLC_GPANEL && value is PLC_GPANEL == false)
                            LoadLibraryStandAlone();
                        else if (value is PLC_GPANEL && oldplc is PLC_GPANEL == false)
                            LoadLibraryStandAlone();
                        else if (oldplc is StandAlonePLC == false)
                            LoadLibraryStandAlone();
                    }
                    else
                    {
                        // A DDCCompact reloads its library only when the previous PLC was not a
                        // DDCCompact, and it leaves the logs tab and diagnostics as they were.
                        if (m_currentplc is DDCCompact)
                        {
                            if (oldplc is DDCCompact == false)
                                LoadLibraryDDCCompact();
                        }
                        else if (oldplc is DDCWce == false && m_currentplc is DDCWce)
                            LoadLibraryDDCWce();
                        else
                        {
                            // General PLCs, and a DDCWce that follows another DDCWce, land here.
                            // They get the logs tab back and the standard diagnostics. The library
                            // is reloaded only when coming from no PLC or from another family, so
                            // a DDCWce-to-DDCWce switch does not reload.
                            if (!tab.Controls.Contains(tabLogs))
                                tab.Controls.Add(tabLogs);
                            CreateOtherDiagnostic();
                            if (oldplc == null || oldplc is StandAlonePLC || oldplc is DDCWce || oldplc is DDCCompact)
                                LoadLibrary();
                        }
                    }
                    nullplc = false;
                    double Te = m_currentplc.CalcExecutionTime();
                    double Tplc = m_currentplc.SchedulingMilliseconds();
                    // The free share is 100 minus the execution time as a percentage of the
                    // scheduling period. For example, Te 2.5 ms and Tplc 10 ms give "75% Free".
                    stbMemory.Text = string.Format("Te:{0:0.00} ms  Tplc:{1:0} ms   {2:0}% Free", Te, Tplc, 100.0 - (Te / Tplc * 100));
                    stbPLC.Text = m_currentplc.ToString();
                    stbRevision.Text = "Ver. " + m_project.Version();
                    stbRevision.Text = "Ver. " + m_project.Version();
                    // Both branches fill the same views; a PLC that is being debugged in debug
                    // mode first has FirstDebugTime set so the fill can treat it as a first debug
                    // pass.
                    if (DebugMode && value.Debugging)
                    {
                        value.FirstDebugTime = true;
                        FillIOs(value);
                        FillWatches(value);
                        FillAlarms(value);
                    }

                    else
                    {
                        FillIOs(value);
                        FillWatches(value);
                        FillAlarms(value);
                    }
                }
                else
                {
                    stbMemory.Text = "";
                    stbPLC.Text = "";
                    stbRevision.Text = "";
                }
                if (!nullplc)
                {
                    SetDebugPlc(m_currentplc);
                }

                // The bottom tool panel collapses when no PLC is current.
                toolsBottomContainer.Panel2Collapsed = nullplc;
                ControlMenu();
                Monitor.Exit(DebugSemaphore);
                // Resources are reloaded after the lock is released.
                LoadResources();

                // If the active FBD editor belongs to another PLC, the first FBD editor found for
                // the new PLC is activated. If there is none, the current window stays active.
                if (this.ActiveMdiChild != null && this.ActiveMdiChild is UIFBDProgram)
                {
                    if ((this.ActiveMdiChild as UIFBDProgram).Program.PLC != m_currentplc)
                    {
                        foreach (Form f in this.MdiChildren)
                        {
                            if (f is UIFBDProgram)
                            {
                                if ((f as UIFBDProgram).Program.PLC == m_currentplc)
                                {
                                    f.Activate();
                                    break;
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Configures the small debug graph for a PLC. Slave-as-CPU and stand-alone DDCCompact
        /// units are limited to slot 0, and every other PLC to 4 slots. The scale is fixed at 0.42,
        /// and diagnostics are drawn only in debug mode.
        /// </summary>
        private void SetDebugPlc(PLC plc)
        {
            int slot = -1;
            if (plc is DDCCompact)
            {
                if ((plc as DDCCompact).IsSlaveAsCPU || (plc as DDCCompact).IsStandAlone())
                    slot = 0;
            }

            this.plcGraphDebug.scale = 0.42f;
            this.plcGraphDebug.Plc = plc;
            plcGraphDebug.DrawDiagnostic = DebugMode;
            if (slot >= 0)
                plcGraphDebug.MaxSlots = slot;
            else
                plcGraphDebug.MaxSlots = 4;
            plcGraphDebug.Selectable = true;


            plcGraphDebug.Refresh();

        }

        /// <summary>
        /// Both tests assign the same Tag, so any selection under a PLC node sets CurrentPLC, and a
        /// PLC node with a null Tag clears it. When GetCurrentPLCNode finds no PLC node, CurrentPLC
        /// keeps its value.
        /// </summary>
        private void trwExplorer_AfterSelect(object sender, TreeViewEventArgs e)
        {
            PLCNode currentPLCNode = null;
            currentPLCNode = GetCurrentPLCNode();
            if (currentPLCNode != null && currentPLCNode.Tag == null)
            {
                this.CurrentPLC = currentPLCNode.Tag;
            }
            if (currentPLCNode != null && currentPLCNode.Tag != null)
            {
                this.CurrentPLC = currentPLCNode.Tag;
            }
        }

        /// <summary>
        /// Recomputes the visibility and enabled state of the menus, toolbars and side panels from
        /// the open project, the active MDI child, the debug flag, the selected tree node and the
        /// current PLC. It runs at the end of every CurrentPLC change.
        /// </summary>
        private void ControlMenu()
        {
            stbCoordinate.Text = "";
            // Grouped as (project open and a programs, PLC or PLC-settings node selected) or a
            // ProgramNode selected, and the whole result is then cleared in debug mode. A
            // ProgramNode alone is enough to show the PLC menu outside debug mode.
            m_mnuPLC.Visible = (((m_project != null) && ((trwExplorer.SelectedNode is ProgramsNode) || (trwExplorer.SelectedNode is PLCNode) || (trwExplorer.SelectedNode is PLCSettingsNode)) || (trwExplorer.SelectedNode is ProgramNode)) && !DebugMode);
            m_mnuSupervision.Visible = (m_project != null) && !DebugMode;
            m_mnuPLCLocalProgramVariables.Enabled = (ActiveMdiChild != null && ActiveMdiChild is UIFBDProgram);
            tlbProgram.Visible = (ActiveMdiChild != null && ActiveMdiChild is UIFBDProgram);
            PLC currentplc = m_currentplc;
            panDebug.Visible = m_debugMode;
            if (m_project != null)
            {
                if (ActiveMdiChild != null)
                {
                    // FBD and script editors show the library and, outside debug mode, the
                    // resources panel, and allow debugging. A dashboard shows its own designer.
                    // Any other child shows the HMI designer, the synoptic toolbar (outside debug
                    // mode) and the tele panel, and disables the debug button.
                    if (ActiveMdiChild is UIFBDProgram)
                    {
                        panResources.Visible = !m_debugMode;
                        panHMIDesigner.Visible = false;
                        panDashboardDesigner.Visible = false;
                        panLibrary.Visible = true;
                        panTele.Visible = false;
                        panLibrary.Dock = DockStyle.Fill;
                        tlbSynopticDesigner.Visible = false;
                        btnDebugProject.Enabled = true;
                    }
                    else if (ActiveMdiChild is UIDashboard)
                    {
                        panResources.Visible = false;
                        panHMIDesigner.Visible = false;
                        panDashboardDesigner.Visible = true;
                        panLibrary.Visible = false;
                        panTele.Visible = false;
                        panLibrary.Dock = DockStyle.Fill;
                        tlbSynopticDesigner.Visible = false;
                        btnDebugProject.Enabled = false;
                    }
                    else if (ActiveMdiChild is UIScriptEditor)
                    {
                        panResources.Visible = !m_debugMode;
                        panHMIDesigner.Visible = false;
                        panDashboardDesigner.Visible = false;
                        panLibrary.Visible = true;
                        panTele.Visible = false;
                        panLibrary.Dock = DockStyle.Fill;
                        tlbSynopticDesigner.Visible = false;
                        btnDebugProject.Enabled = true;
                    }
                    else
                    {
                        panResources.Visible = false;
                        panHMIDesigner.Visible = !m_debugMode;
                        panDashboardDesigner.Visible = false;
                        tlbSynopticDesigner.Visible = panHMIDesigner.Visible;
                        panLibrary.Visible = false;
                        panTele.Visible = true;
                        panTele.Dock = DockStyle.Fill;

                        btnDebugProject.Enabled = false;
                    }
                }
                else
                {
                    panHMIDesigner.Visible = false;
                    panDashboardDesigner.Visible = false;
                    tlbSynopticDesigner.Visible = false;
                    panLibrary.Visible = true;
                    panTele.Visible = false;
                    panLibrary.Dock = DockStyle.Fill;
                    panResources.Visible = !m_debugMode;
                }
            }
            else
            {
                panHMIDesigner.Visible = false;
                panDashboardDesigner.Visible = false;
                panResources.Visible = false;
                tlbSynopticDesigner.Visible = false;
            }
            tlbDebug.Visible = m_debugMode;
            if (currentplc != null)
                PLCControlRunStopButtons(currentplc);

            // These items are hidden first and then re-shown per PLC family below. Items that only
            // some branches set, such as ExchangeVariables, CompilerSettings and
            // DownloadFarmSettings, keep whatever state an earlier call left when the current
            // branch does not touch them.
            tlbStopDebug.Enabled = true;
            m_mnuPLCExchangeArea.Visible = false;
            m_mnuPLCStopRuntime.Visible = false;
            m_mnuPLCGetLog.Visible = false;
            m_mnuPLCDACTune.Visible = false;
            if (currentplc != null)
                m_mnuPLCModbusMapping.Visible = m_mnuPLCModbusMappingsep.Visible = currentplc.HasModbusMapping();
            else
                m_mnuPLCModbusMapping.Visible = m_mnuPLCModbusMappingsep.Visible = false;
            if (currentplc is StandAlonePLC)
            {
                m_mnuPLCComposer.Visible = false;
                this.m_mnuPLCComposer2.Visible = false;
                m_mnuPLCSetMaster.Visible = false;
                m_mnuPLCSetMasterSep.Visible = false;
                m_mnuPLCReboot.Visible = false;
                m_mnuPLCCreateDefaultLinker.Visible = true;
            }
            else if (currentplc is DDCWce)
            {
                m_mnuPLCStopRuntime.Visible = true;
                m_mnuPLCGetLog.Visible = true;
                m_mnuPLCReboot.Visible = true;
                m_mnuPLCExchangeVariables.Visible = true;
                m_mnuPLCCompilerSettings.Visible = false;
                m_mnuPLCCreateDefaultLinker.Visible = true;
            }
            else if (currentplc is DDCCompact)
            {
                // Composer entries show only for an expandable compact unit. The exchange-area
                // entry shows for a slave-as-CPU whose first board is a generic SmartBoard, or for
                // a stand-alone unit.
                m_mnuPLCComposer.Visible = (currentplc as DDCCompact).Expandable;
                this.m_mnuPLCComposer2.Visible = (currentplc as DDCCompact).Expandable;
                m_mnuPLCExchangeArea.Visible = (((currentplc as DDCCompact).IsSlaveAsCPU && ((currentplc as DDCCompact).Boards.boardslist[0] as SmartBoard).IsGeneric) || (currentplc as DDCCompact).IsStandAlone());
                m_mnuPLCSetMaster.Visible = false;
                m_mnuPLCSetMasterSep.Visible = false;
                m_mnuPLCReboot.Visible = false;
                m_mnuPLCDownloadFarmSettings.Visible = false;
                m_mnuPLCDACTune.Visible = true;
                m_mnuPLCCompilerSettings.Visible = false;
                m_mnuPLCCreateDefaultLinker.Visible = false;
            }
            else
            {
                m_mnuPLCExchangeVariables.Visible = false;
                m_mnuPLCComposer.Visible = true;
                this.m_mnuPLCComposer2.Visible = true;
                m_mnuPLCSetMaster.Visible = true;
                m_mnuPLCSetMasterSep.Visible = true;
                m_mnuPLCReboot.Visible = false;
                m_mnuPLCDownloadFarmSettings.Visible = true;
                m_mnuPLCCompilerSettings.Visible = true;
                m_mnuPLCCreateDefaultLinker.Visible = true;
            }
            m_mnuTools.Visible = !DebugMode;
            m_mnuDebugActivate.Enabled = !m_debugMode;
            m_mnuDebugDeactivate.Enabled = m_debugMode;
            m_mnuCloseProject.Enabled = (m_project != null);
            m_mnuProjectProperties.Enabled = (m_project != null);
            m_mnuProjectAreas.Enabled = (m_project != null);
            m_mnuSaveProject.Enabled = (m_project != null);
            m_mnuSaveAsProject.Enabled = (m_project != null);
            m_mnuPrintProject.Enabled = (m_project != null);
            m_mnuBuild.Visible = (m_project != null) && !DebugMode;
            m_mnuDebug.Visible = (m_project != null);
            m_mnuWindow.Visible = (m_project != null);
            m_mnuComSettings.Enabled = (m_project != null);
            m_mnuSetComDefault.Enabled = (m_project != null);
            m_mnuGlobalVariables.Enabled = (m_project != null) && !DebugMode;
            m_mnuStructures.Enabled = (m_project != null) && !DebugMode;
            btnSaveProject.Visible = (m_project != null);
            btnRebuild.Visible = (m_project != null);
            btnPrintProject.Visible = (m_project != null);
            btnDebugProject.Visible = (m_project != null);
            btnUpload.Visible = m_project != null;
            m_mnuSupervisionRemoveSynoptic.Enabled = trwExplorer.SelectedNode != null && trwExplorer.SelectedNode is SynopticNode;
            // This overrides the value set a few lines above. Global variables end up enabled only
            // when the project holds at least two PLCs that are not StandAlonePLC. For example,
            // one stand-alone plus two others gives a count of 2 and enables the item.
            m_mnuGlobalVariables.Enabled = false;
            int plccount = 0;
            if (this.Project != null)
            {
                foreach (PLC pl in this.Project.PLCs)
                {
                    if ((pl is StandAlonePLC) == false)
                        plccount++;
                }
                if (plccount >= 2)
                    m_mnuGlobalVariables.Enabled = true;
            }
            UpdateMaximizedMenu();
        }
        
        /// <summary>
        /// Opens or brings forward the editor for the double-clicked node. Synoptic and dashboard
        /// windows are kept to one of each kind; programs reuse an existing editor; property-style
        /// nodes forward to their menu commands. Most branches are ignored in debug mode, but
        /// program nodes open in any mode.
        /// </summary>
        private void trwExplorer_DoubleClick(object sender, EventArgs e)
        {
            if (trwExplorer.SelectedNode != null)
            {
                if (trwExplorer.SelectedNode is SynopticNode && !DebugMode)
                {
                    // MdiChildActivate is unhooked while existing windows are scanned and
                    // activated, so activating them here does not run MainForm_MdiChildActivate.
                    // It is hooked again before any new window is created.
                    MdiChildActivate -= new EventHandler(MainForm_MdiChildActivate);
                    List<UISynoptic> close = new List<UISynoptic>(4);
                    WPFSynoptic syno = (trwExplorer.SelectedNode as SynopticNode).Tag as WPFSynoptic;
                    bool open = false;
                    foreach (Form f in MdiChildren)
                    {
                        if (f is UISynoptic && (f as UISynoptic).Synoptic == (trwExplorer.SelectedNode as SynopticNode).Tag)
                        {
                            f.BringToFront();
                            f.Activate();
                            open = true;
                        }
                        else if (f is UISynoptic)
                            close.Add(f as UISynoptic);
                    }
                    MdiChildActivate += new EventHandler(MainForm_MdiChildActivate);
                    if (open == false)
                    {
                        this.Cursor = Cursors.WaitCursor;
                        UISynoptic form = new UISynoptic(syno);
                        form.MdiParent = this;
                        form.Show();
                        form.Activated += new EventHandler(ChildWindow_Activated);
                        form.Closed += new EventHandler(UISynoptic_Closed);
                        form.Activate();
                    }
                    foreach (UISynoptic s in close)
                        s.Close();
                    this.Cursor = Cursors.Arrow;
                }
                if (trwExplorer.SelectedNode is DashboardNode && !DebugMode)
                {
                    // Same single-window scheme as for synoptics: the matching dashboard is
                    // activated, a new one is created if none matches, and all other dashboard
                    // windows are closed afterwards.
                    MdiChildActivate -= new EventHandler(MainForm_MdiChildActivate);
                    List<UIDashboard> close = new List<UIDashboard>();
                    Dashboard dba = (trwExplorer.SelectedNode as DashboardNode).Tag as Dashboard;
                    bool open = false;
                    foreach (Form f in MdiChildren)
                    {
                        if (f is UIDashboard && (f as UIDashboard).Dashboard == (trwExplorer.SelectedNode as DashboardNode).Tag)
                        {
                            f.Activate();
                            open = true;
                        }
                        else if (f is UIDashboard)
                            close.Add(f as UIDashboard);
                    }
                    MdiChildActivate += new EventHandler(MainForm_MdiChildActivate);
                    if (open == false)
                    {
                        this.Cursor = Cursors.WaitCursor;
                        UIDashboard form = new UIDashboard(dba);
                        form.MdiParent = this;
                        form.Show();
                        form.Activated += new EventHandler(ChildWindow_Activated);
                        form.Closed += new EventHandler(UIDashboard_Closed);
                        form.Activate();
                    }
                    foreach (UIDashboard s in close)
                        s.Close();
                    this.Cursor = Cursors.Arrow;
                }
                
                if (trwExplorer.SelectedNode is ProgramNode)
                {
                    Program x = ((ProgramNode)trwExplorer.SelectedNode).Tag;
                    Program p;
                    // An already open FBD or C editor for this program is reused and the method
                    // returns without loading from file.
                    foreach (Form f in MdiChildren)
                    {
                        if (f is UIFBDProgram && (f as UIFBDProgram).Program == x)
                        {
                            // When the active child is maximized, the window's position and size
                            // are saved, its visibility is toggled around Activate, and the saved
                            // bounds are written back with layout suspended.
                            if (ActiveMdiChild != null && ActiveMdiChild.WindowState == FormWindowState.Maximized)
                            {
                                f.SuspendLayout();
                                int left = f.Left;
                                int top = f.Top;
                                Size size = f.Size;
                                f.Visible = false;
                                f.Activate();
                                f.Visible = true;
                                f.Size = size;
                                f.Left = left;
                                f.Top = top;
                                f.ResumeLayout();
                            }
                            else
                                f.Activate();
                            return;
                        }
                        else if (f is UICProgram && (f as UICProgram).Program == x)
                        {
                            f.Activate();
                            return;
                        }
                    }
                    this.Cursor = Cursors.WaitCursor;
                    PLC plc = GetCurrentPLC();
                    string fullbuildpath = Program.GetFileName(plc, x.Name);
                    /* find program type */
                    int index = plc.ProgramsFile.IndexOf(x.Name);
                    LoadAndShowProgram(out p, plc, (string)plc.ProgramsFileTypes[index], fullbuildpath);
                    ((ProgramNode)trwExplorer.SelectedNode).Tag = p;
                    this.Cursor = Cursors.Arrow;
                }
                // Property-style nodes reuse the matching context menu command via PerformClick,
                // so a double click does the same as choosing Properties.
                if (trwExplorer.SelectedNode is HMITreeNode && !DebugMode)
                {
                    m_mnuHMIProperties.PerformClick();
                }
                if (trwExplorer.SelectedNode is PanelTreeNode && !DebugMode)
                {
                    m_mnuPanelProperties.PerformClick();
                }
                if (trwExplorer.SelectedNode is PanelTouchTreeNode && !DebugMode)
                {
                    m_mnuPanelTouchProperties.PerformClick();
                }
                if (trwExplorer.SelectedNode is UserNode && !DebugMode)
                {
                    m_mnuUserProperty.PerformClick();
                }
                if (trwExplorer.SelectedNode is AlarmNode && !DebugMode)
                {
                    m_mnuAlarmProperty.PerformClick();
                }
                // A trend node backed by a HistorianDB is skipped, matching the context menu,
                // which offers no trends menu for it.
                if (trwExplorer.SelectedNode is TrendNode && !DebugMode && !(trwExplorer.SelectedNode.Tag is HistorianDB))
                {
                    m_mnuSupervisionTrendProperty.PerformClick();
                }
                if (trwExplorer.SelectedNode is HistorianNode && !DebugMode)
                {
                    m_mnuSupervisionHistorianProperty.PerformClick();
                }
                // Only one script editor is kept: an open one is activated. A new one is created
                // directly if the project already has script text; an empty script first asks the
                // user, and creation goes ahead only on Yes.
                if (trwExplorer.SelectedNode is ServerScriptsNode && !DebugMode)
                {
                    bool open = false;
                    foreach (Form f in MdiChildren)
                    {
                        if (f is UIScriptEditor)
                        {
                            f.Activate();
                            open = true;
                            break;
                        }
                    }
                    if (!open)
                    {
                        if (App.CurrentProject.Script != "" ||
                            MessageBox.Show(this, ResStrings.QUESTION_CREATESCRIPT, ResStrings.CAPTION_SCRIPT, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                        {
                            UIScriptEditor form = new UIScriptEditor();
                            form.MdiParent = this;
                            form.Show();
                            form.Activated += new EventHandler(ChildWindow_Activated);
                            form.Closed += new EventHandler(UISynoptic_Closed);
                        }
                    }
                }
            }

            return;
        }
    }
}
