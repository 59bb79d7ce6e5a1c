/*
 * Switches the main window between editing and online debugging, rebuilds the project and tele
 * trees, and sends I/O channel edits back into the current PLC's variables. The DebugMode setter
 * enables or disables the toolbars, opens or closes the communication channel, rebuilds the
 * diagnostic tab pages and starts or stops the debug timer and the view updates. The Project
 * setter offers to save a changed project and closes the child windows. It then either rebuilds
 * the explorer, the tele tree and the channel settings for the new project, or hides the project
 * panels when the value is null. FillTele and FillTree copy the exported HMI node hierarchy into
 * trwTele, and GetFlatTeleItems flattens the same hierarchy into a dictionary keyed by OPC path
 * for the synoptic designer.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing.Printing;
using System.IO;
using System.Windows.Forms;
using System.ServiceModel;
using System.ComponentModel;
using System.Runtime.Serialization.Formatters.Binary;

using SelriVo.Serialization;
using SelriVo.Runtime;
using SelriVo.IO.Drivers;
using SelriVo.IO;

using System.Timers;

using RalroVio.Controls;


namespace PLCSketch
{
    public partial class MainForm : System.Windows.Forms.Form
    {

        #region Methods
        /// <summary>
        /// Stops the demo timer while the modal demo dialog is open, so no further Elapsed event
        /// can open another dialog, and restarts it only after the dialog is closed.
        /// </summary>
        private void m_demotimer_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
        {
            m_demotimer.Stop();
            PLCSketch.UI.UIDemo demo = new PLCSketch.UI.UIDemo();

            demo.ShowDialog();
            m_demotimer.Start();
        }


        /// <summary>
        /// Passes each message raised by the designer's editor helper into the application's
        /// message list, tagged with "Synoptic Designer" as its source.
        /// </summary>
        void EditorHelper_IWantAddMessage(object sender, SelriVo.Designer.EditorHelper.MessageEventHandler e)
        {
            App.AddMessage(new Message(e.Message, "Synoptic Designer"));
        }
        /// <summary>
        /// Forces the splitter to repaint after every move.
        /// </summary>
        private void splitterDX_SplitterMoved(object sender, System.Windows.Forms.SplitterEventArgs e)
        {
            splitterDX.Invalidate();
        }

        private void m_project_NameChanged(object sender, string e)
        {
        }
        /// <summary>
        /// Opens the editor dialog for the I/O channel behind the selected resource node and writes
        /// the result back. The two-letter prefix of the node's first block name (AI, AO, DI or DO)
        /// chooses which board list of the current PLC is searched by exact name. After the dialog
        /// closes, board names are adjusted and the first variable at the channel's address gets a
        /// new type and remark. AdjustChanges is then applied, and the node text becomes
        /// Name(Remark).
        /// </summary>
        private void trwResources_DoubleClick(object sender, System.EventArgs e)
        {
            if (trwResources.SelectedNode!=null)
            {
                // Casts the selected node to ModuleNode and takes the first block of its tag; that
                // block's Name is what identifies the channel in the board lists below.
                IOBlock block=(IOBlock)((ModuleNode)trwResources.SelectedNode).Tag.Blocks[0];
                // A block named, for example, AI3 enters this branch and is matched by exact name
                // against the ADC list; a name with any other prefix skips it.
                if (block.Name.Substring(0,2)== "AI" )
                {
                    ADC adctrue=null;
                    // Linear search that stops at the first ADC with the same name; when none
                    // matches, adctrue stays null and nothing below runs.
                    foreach (ADC adc in m_currentplc.Boards.ADCs )
                    {
                        if (adc.Name==block.Name)
                        {
                            adctrue=adc;
                            break;
                        }
                    }
                    if (adctrue!=null)
                    {
                        PLCSketch.UI.UIADC ui= new PLCSketch.UI.UIADC (adctrue,m_currentplc);
                        ui.ShowDialog();
                        // Runs after every close of the dialog, because the ShowDialog result is
                        // not checked.
                        m_currentplc.Boards.AdjustName();
                        Variable variablechanged=null;
                        // Only the first variable whose Address equals the channel's address is
                        // updated; the break ends the search there.
                        foreach (Variable variable in m_currentplc.Variables)
                        {
                            if (variable.Address==adctrue.Address)
                            {
                                // A SensorID of 32768 makes the variable BOOL. Any other sensor
                                // makes it REAL, unless it is already DOUBLE, in which case DOUBLE
                                // is kept.
                                if (adctrue.SensorID==32768)
                                {variable.Type=RalroVio.Controls.Pin.Types.BOOL;}
                                else if (variable.Type!=RalroVio.Controls.Pin.Types.DOUBLE ) {variable.Type=RalroVio.Controls.Pin.Types.REAL;}
                                variablechanged=variable;
                                variable.Remark=adctrue.Remark ;
                                block.Remark=adctrue.Remark;
                                // FillVariableByEU is reached only when a variable with the
                                // channel's address was found, since it sits inside the matching
                                // branch.
                                adctrue.FillVariableByEU(m_currentplc);
                                break;
                            }
                        }
                        // Runs whether or not a variable matched; variablechanged is still null
                        // when none did.
                        m_currentplc.AdjustChanges (variablechanged,true);
                        // The node label joins block name and remark, e.g. block AI3 with remark
                        // Tank level is shown as AI3(Tank level).
                        trwResources.SelectedNode.Text=block.Name +"(" + adctrue.Remark + ")" ;
                    }
                }
                // These four prefix tests are separate ifs, not else-ifs, but the prefixes exclude
                // each other, so for one block at most one branch runs.
                if (block.Name.Substring(0,2)== "AO" )
                {
                    DAC dactrue=null;
                    foreach (DAC dac in m_currentplc.Boards.DACs )
                    {
                        if (dac.Name==block.Name)
                        {
                            dactrue=dac;
                            break;
                        }
                    }
                    if (dactrue!=null)
                    {
                        PLCSketch.UI.UIDAC ui= new PLCSketch.UI.UIDAC (dactrue,m_currentplc);
                        ui.ShowDialog();
                        m_currentplc.Boards.AdjustName();
                        Variable variablechanged=null;
                        foreach (Variable variable in m_currentplc.Variables)
                        {
                            if (variable.Address==dactrue.Address)
                            {
                                // A digital DAC makes the variable BOOL and any other DAC makes it
                                // DOUBLE, whereas the analog input branch above uses REAL.
                                if (dactrue.Digital ) {variable.Type=RalroVio.Controls.Pin.Types.BOOL;}
                                else {variable.Type=RalroVio.Controls.Pin.Types.DOUBLE ;}
                                variable.Remark=dactrue.Remark ;
                                block.Remark=dactrue.Remark;
                                variablechanged= variable;
                                break;
                            }
                        }
                        m_currentplc.AdjustChanges (variablechanged,true);
                        trwResources.SelectedNode.Text=block.Name +"(" + dactrue.Remark + ")" ;
                    }
                }
                // Digital inputs always map to BOOL variables, so only the remark is taken from
                // the dialog's result.
                if (block.Name.Substring(0,2)== "DI" )
                {
                    DI ditrue=null;
                    foreach (DI di in m_currentplc.Boards.DIs )
                    {
                        if (di.Name==block.Name)
                        {
                            ditrue=di;
                            break;
                        }
                    }
                    if (ditrue!=null)
                    {
                        PLCSketch.UI.UIDI ui= new PLCSketch.UI.UIDI (ditrue,m_currentplc);
                        ui.ShowDialog();
                        m_currentplc.Boards.AdjustName();
                        Variable variablechanged=null;
                        foreach (Variable variable in m_currentplc.Variables)
                        {
                            if (variable.Address==ditrue.Address)
                            {
                                variable.Type=RalroVio.Controls.Pin.Types.BOOL;
                                variable.Remark=ditrue.Remark ;
                                block.Remark=ditrue.Remark;
                                variablechanged=variable;
                                break;
                            }
                        }
                        m_currentplc.AdjustChanges (variablechanged,true);
                        trwResources.SelectedNode.Text=block.Name +"(" + ditrue.Remark + ")" ;
                    }
                }
                // Digital outputs, like digital inputs, always set the variable type to BOOL.
                if (block.Name.Substring(0,2)== "DO" )
                {
                    DO dotrue=null;
                    foreach (DO dO in m_currentplc.Boards.DOs )
                    {
                        if (dO.Name==block.Name)
                        {
                            dotrue=dO;
                            break;
                        }
                    }
                    if (dotrue!=null)
                    {
                        PLCSketch.UI.UIDO ui= new PLCSketch.UI.UIDO (dotrue,m_currentplc );
                        ui.ShowDialog();
                        m_currentplc.Boards.AdjustName();
                        Variable variablechanged=null;
                        foreach (Variable variable in m_currentplc.Variables)
                        {
                            if (variable.Address==dotrue.Address)
                            {
                                variable.Type=RalroVio.Controls.Pin.Types.BOOL;
                                variable.Remark=dotrue.Remark ;
                                block.Remark=dotrue.Remark;
                                variablechanged=variable;
                                break;
                            }
                        }
                        m_currentplc.AdjustChanges (variablechanged,true);
                        trwResources.SelectedNode.Text=block.Name +"(" + dotrue.Remark + ")";
                    }
                }

            }
        }

        /// <summary>
        /// Only the first selected index is checked: rows 0 and 1 trigger the clock menu command,
        /// and any later row is ignored.
        /// </summary>
        private void lswOtherDiagnostic_MouseDoubleClick(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            if (lswOtherDiagnostic.SelectedItems.Count>0 )
            {
                if (lswOtherDiagnostic.SelectedIndices[0]<=1 ) 
                { // è selezionata voce PLC o system time;
                    m_mnuPLCSetClock.PerformClick();
                }
            }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // The designer components are released only when Dispose is called with disposing
            // true, not on the finalizer path.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }


        
        /// <summary>
        /// Switches the whole window between editing and debug. The field is stored first, so the
        /// getter already reports the new mode when the setter returns early because no project is
        /// loaded.
        /// </summary>
        public bool DebugMode
        {
            get { return m_debugMode;}
            set
            {
                m_debugMode = value;
                if (m_project == null) return;
                // The wait cursor is reset to Arrow further down, after the tree icons are
                // updated.
                this.Cursor=System.Windows.Forms.Cursors.WaitCursor ;
               
                // The editing toolbars are disabled and the boards tool is hidden for as long as
                // debugging lasts.
                tlb.Enabled = !m_debugMode;
                tlbProgram.Enabled = !m_debugMode;
                toolsBoards.Visible = !m_debugMode;

                // FBD program windows switch to live values, and when debug starts their operation
                // is reset to OK; synoptic windows are closed on either transition.
                foreach (System.Windows.Forms.Form form in this.MdiChildren)
                {
                    if (form is UIFBDProgram)
                    {
                        (form as UIFBDProgram).ActiveShowValues = m_debugMode;
                        (form as UIFBDProgram).DebugMode = m_debugMode;
                        if (m_debugMode)
                        {
                            (form as UIFBDProgram).Operation = RalroVio.Controls.FBD.Operations.OK;
                        }
                    }
                    else if (form is PLCSketch.UI.UISynoptic)
                    {
                        (form as PLCSketch.UI.UISynoptic).Close();
                    }
                }

             

                // DebugMode here reads back the field that was just set, so the graph draws
                // diagnostics exactly while debugging.
                plcGraphDebug.DrawDiagnostic = DebugMode;
                plcGraphDebug.Refresh();

                if (m_debugMode)
                {
                    // WORKAROUND: IN DEBUG DEVO INIZIALIZZARE A FALSE IL CS E A TRUE IL DS
                    if (CurrentPLC != null)
                    {
                        CurrentPLC.ComGlobalStatus = false;
                        CurrentPLC.DiagnosticGlobalStatus = true;
                        // Every board of the current PLC gets the same status pair as the PLC
                        // itself.
                        foreach (Board b in CurrentPLC.Boards.boardslist)
                        {
                            b.ComGlobalStatus = false;
                            b.DiagnosticGlobalStatus = true;
                        }
                    }
                    stbProgress.Visible = false;
                    // Clearing these update flags and the two sample counters resets the periodic
                    // refresh state before the debug timer is started below.
                    m_alarmupdate =false;
                    m_powerupdate=false;
                    m_propertiesupdate = false;
                    m_watchesupdate = false;
                    m_diagnosticupdate = false;


                    m_samplen = 0;
                    m_alarmsample = 0;

                    App.SetAction(App.Resources.GetString("ACTION_DEBUG"));
                    try
                    {
                        App.Errors.Clear();
                        App.Clear(false);

                        // The channel is opened with the current connection type; DoEvents lets
                        // pending window messages be handled before GetAllPLCState reads the PLC
                        // state.
                        App.Channel.Open(App.ConnectionType);

                        System.Windows.Forms.Application.DoEvents();
                        GetAllPLCState(m_blackdebuglist);


                    }
                    catch (LorleLor.IO.IOException exp)
                    {
                        // Only this IOException type is caught. It is reported to the output, and
                        // the setter carries on, so the window still enters debug mode with the
                        // channel error shown.
                        App.OutputComChannelError(exp, null);
                    }

                }
                else
                {
                    // When leaving debug, graph windows are closed and the status action text is
                    // cleared.
                    stbProgress.Visible = true;
                    foreach (System.Windows.Forms.Form form in this.MdiChildren)
                    {
                        if (form is PLCSketch.UI.UIGraph)
                        {
                            form.Close();
                        }
                    }
                    App.SetAction("");
                }


                // The debug toolbar is shown only in debug mode and placed at one of two fixed
                // left positions, depending on whether the program toolbar is visible.
                tlbDebug.Visible = m_debugMode;
                if (tlbProgram.Visible)
                {
                    tlbDebug.Left = 427;
                }
                else
                {
                    tlbDebug.Left = 167;
                }



                // Aggiungo le schede diagnostiche

                // Output and Activities stay, shown, while the other pages go: Mono's tab control, emptied,
                // still reached for its page 0 (to paint it, or when the focus left the last page).
                tab.SelectedIndex = 0;
                // All six optional pages are removed first so the pages added next always appear
                // in a fixed order; removing a page that is not in the collection has no effect.
                foreach (TabPage page in new TabPage[] { tabDebug, tabBlockProperties, tabDiagnostic, tabAlarms, tabLogs, tabDownload })
                    tab.Controls.Remove(page);
                if (m_debugMode)
                {
                    tab.Controls.Add(tabDebug);
                    tab.Controls.Add(tabBlockProperties);
                    tab.Controls.Add(tabDiagnostic);
                    tab.Controls.Add(tabAlarms);

                    // The PLC type picks the diagnostic content: StandAlonePLC and DDCCompact get
                    // no logs page, DDCWce and any other PLC get one, and each type builds its own
                    // extra diagnostic list.
                    if (CurrentPLC is StandAlonePLC)
                    {
                        if (tab.Controls.Contains(tabLogs)) { tab.Controls.Remove(tabLogs);}
                        CreateOtherDiagnosticStandAlone();
                    }
                    else if (CurrentPLC is DDCWce)
                    {
                        tab.Controls.Add(tabLogs);
                        CreateOtherDiagnosticDDCWce();
                    }
                    else if (CurrentPLC is DDCCompact)
                    {
                        CreateOtherDiagnosticDDCCompact();
                    }
                    else 
                    {
                        tab.Controls.Add(tabLogs);
                        CreateOtherDiagnostic();}
                    
                    
                        // Selects the third page, which is tabDebug when only the two pages kept
                        // in place come before it.
                        tab.SelectedIndex = 2;
                    
                    // The debug timer starts only after the pages exist; the output window is then
                    // cleared and the start time is written to it.
                    DebugTimerStart();
                    App.OutputWindow.Text = "";
                    App.AddOutputString(string.Format(App.Resources.GetString("STRING_DEBUG_START"), DateTime.Now.ToLongTimeString() ));
                }
                else
                {
                    // Stops the debug timer and closes the channel, puts the download page back
                    // and disables the run, stop, reset and step buttons.
                    DebugTimerStop();
                    if (App.Channel != null)
                    {
                        App.Channel.Close();
                    }

                    tab.Controls.Add(tabDownload);
                    tlbPlay.Enabled = false;
                    tlbStop.Enabled = false;
                    tlbReset.Enabled = false;
                    tlbStep.Enabled = false;



                    if (m_project != null)
                    {
                        // Every PLC of the project is marked as neither running nor debugging.
                        foreach (PLC plc in m_project.PLCs)
                        {
                            plc.Run = false;
                            plc.Debugging = false;
                        }
                    }

                    // The end message is written only when the output window holds text from the
                    // session.
                    if (App.OutputWindow.Text != "")
                    {
                        
                        App.AddOutputString(string.Format(App.Resources.GetString("STRING_DEBUG_END"), DateTime.Now.ToLongTimeString()));
                    }
                }

                if (!m_debugMode)
                {
                    if (App.Channel != null)
                    {
                        App.Channel.Close();
                    }
                }

                // The tree icons are updated after the Run and Debugging flags above have been
                // changed, so the icons match the new mode.
                UpdateTreeIcons();

                this.Cursor=System.Windows.Forms.Cursors.Arrow  ;
                // Second pass over the FBD windows, after the icon update: it sets DebugMode again
                // and clears any selection in each window.
                foreach (System.Windows.Forms.Form form in this.MdiChildren)
                {
                    if (form is UIFBDProgram)
                    {
                        (form as UIFBDProgram).DebugMode = m_debugMode;
                        (form as UIFBDProgram).ClearSelection();
                    }
                }

                // The IO, watch, alarm and power views of the current PLC are refilled in both
                // modes.
                if (CurrentPLC != null)
                {
                    FillIOs(CurrentPLC);
                    FillWatches(CurrentPLC);
                    FillAlarms(CurrentPLC);
                    FillPower(CurrentPLC);
                }

                ControlMenu();

                // View updates are resumed or suspended last, once all views have been refilled.
                if (m_debugMode)
                {
                    DebugUpdateResume();
                }
                else
                {
                    DebugUpdateSuspend();
                }
            }
        }
 

        /// <summary>
        /// Sets the explorer icons of PLC nodes directly under the project root and of PLC nodes
        /// inside area nodes. In debug mode the icons show the running, paused or not-debugging
        /// state; outside debug they show the PLC type and its master or slave role.
        /// </summary>
        public void UpdateTreeIcons()
        {
            if (m_debugMode == true)
            {
                foreach (System.Windows.Forms.TreeNode node in trwExplorer.Nodes[0].Nodes)
                {
                    if (node is PLCNode)
                    {
                        // Top-level PLC nodes get fixed image indices from UpdatePLCDebugIcon,
                        // while PLC nodes inside areas use the images each node provides.
                        UpdatePLCDebugIcon(node);
                    }
                    if (node is PLCAreaNode)
                    {
                        foreach (PLCNode plcnode in (node as PLCAreaNode).Nodes)
                        {
                            // Debugging with Run gives the run image, debugging without Run gives
                            // the pause image, and a PLC that is not debugging gets the no-debug
                            // image.
                            if (plcnode.Tag.Debugging)
                            {
                                if (plcnode.Tag.Run)
                                {
                                    plcnode.ImageIndex = plcnode.RunModeImage;
                                    plcnode.SelectedImageIndex = plcnode.ImageIndex;
                                }
                                else
                                {
                                    plcnode.ImageIndex = plcnode.PauseModeImage;
                                    plcnode.SelectedImageIndex = plcnode.ImageIndex;
                                }

                            }
                            else
                            {
                                plcnode.ImageIndex = plcnode.NoDebugModeImage;
                                plcnode.SelectedImageIndex = plcnode.ImageIndex;
                            }
                        }
                    }
                }
                trwExplorer.Refresh();
            }
            else
            {
                if (trwExplorer.Nodes.Count > 0)
                {
                    foreach (System.Windows.Forms.TreeNode node in trwExplorer.Nodes[0].Nodes)
                    {
                        if (node is PLCNode)
                        {
                            // The type tests run in this order and the first match wins, so a tag
                            // that matches several of these types gets the image of the earliest
                            // test; a PLC_GPANEL gets its own image only when it also passes the
                            // StandAlonePLC test.
                            if ((node as PLCNode).Tag is StandAlonePLC)
                            {
                                if ((node as PLCNode).Tag is PLC_GPANEL)
                                {
                                    node.ImageIndex = 47;
                                }
                                else
                                {
                                    node.ImageIndex = 46;
                                }
                            }
                            else if ((node as PLCNode).Tag is DDCCincoze)
                            {
                                node.ImageIndex = 56;
                            }
                            else if ((node as PLCNode).Tag is DDCWceBeckhoff)
                            {
                                node.ImageIndex = 57;
                            }
                            else if ((node as PLCNode).Tag is DDCCompact)
                            {
                                if ((node as PLCNode).Tag as DDCCompact != null)
                                {
                                    // For a DDCCompact, a solo board is checked first, then slave,
                                    // then expandable, and any other compact unit gets the plain
                                    // image.
                                    if (((node as PLCNode).Tag as DDCCompact).IsSoloBoard == true)
                                    {
                                        node.ImageIndex = 65;
                                    }
                                    else if (((node as PLCNode).Tag as DDCCompact).IsSlave() == true)
                                    {
                                        node.ImageIndex = 20;
                                    }
                                    else if (((node as PLCNode).Tag as DDCCompact).Expandable == true)
                                    {
                                        node.ImageIndex = 53;
                                    }
                                    else if ((node as PLCNode).Tag is DDCCompact)
                                    {
                                        node.ImageIndex = 46;
                                    }
                                }
                            }
                            else if ((node as PLCNode).Tag.Master)
                            {
                                node.ImageIndex = 19;
                            }
                            else
                            {
                                node.ImageIndex = 1;
                            }
                            
                            // The selected image is kept equal to the normal image, so the icon
                            // does not change when the node is selected.
                            node.SelectedImageIndex = node.ImageIndex;                           
                                  
                        }
                        if (node is PLCAreaNode)
                        {
                            foreach (PLCNode plcnode in (node as PLCAreaNode).Nodes)
                            {

                                // Outside debug, PLC nodes inside areas are told apart only by the
                                // Master flag, whatever the PLC type.
                                if (plcnode.Tag.Master)
                                {
                                    plcnode.ImageIndex = 19;
                                }
                                else
                                {
                                    plcnode.ImageIndex=1;
                                }
                                plcnode.SelectedImageIndex = plcnode.ImageIndex;
                            }
                        }
                    }
                    trwExplorer.Refresh();
                }
            }
        }
        /// <summary>
        /// Makes the same three-way choice as for area nodes in UpdateTreeIcons (running, paused,
        /// not debugging) but with fixed image indices; any node that is not a PLCNode is left as
        /// it is.
        /// </summary>
        private void UpdatePLCDebugIcon(System.Windows.Forms.TreeNode node)
        {
            if (node is PLCNode)
            {
                if ((node as PLCNode).Tag.Debugging)
                {
                    if ((node as PLCNode).Tag.Run)
                    {
                        node.ImageIndex = 15;
                        node.SelectedImageIndex = node.ImageIndex;
                    }
                    else
                    {
                        node.ImageIndex = 16;
                        node.SelectedImageIndex = node.ImageIndex;
                    }
                }
                else
                {
                    node.ImageIndex = 17;
                    node.SelectedImageIndex = node.ImageIndex;
                }
            }
        }
        /// <summary>
        /// Assigning a project first offers to save a changed current project. Cancel aborts the
        /// whole assignment and leaves the old project and its windows open. Yes saves and
        /// continues, No discards, and both then close every child window.
        /// </summary>
        public Project Project
        {
            get { return m_project; }
            set
            {
                if (m_project != null)
                {
                    if (m_project.IsChanged())
                    {
                        DialogResult ris = MessageBox.Show(
                                  string.Format(App.Resources.GetString("QUESTION_SAVEPROJECT"), m_project.Name),
                                  App.Resources.GetString("MESSAGE_CAPTION_SAVE"),
                                  MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
                        if (ris == DialogResult.Yes)
                        {
                            this.SaveProject();
                        }
                        if (ris == DialogResult.Cancel) { return; }
                    }
                    foreach (System.Windows.Forms.Form form in this.MdiChildren)
                    {
                        form.Close();
                    }
                }

                // The new project is stored both in App and in the field before anything else, so
                // every call below reads the new value.
                App.CurrentProject = value;

                m_project = (value);
                
                if (value != null)
                {
                    // Setting DebugMode false runs the full exit-debug path of the setter;
                    // m_project already holds the new project, so that setter's early return is
                    // not taken.
                    DebugMode = false;
                    m_debugblocks.Clear();
                    
                    // The window title is the product name followed by the project file name,
                    // which TruncFileName limits to 110.
                    this.Text = System.Windows.Forms.Application.ProductName +
                    " - [" + TruncFileName(m_project.FileName, 110) + "]";
                    // The file is recorded as the last project and the recent-projects menu is
                    // refreshed.
                    App.SetLastProject(m_project.FileName);

                    this.CheckLastProjects();

                    m_mnuCloseProject.Enabled = true;
                    m_mnuSaveProject.Enabled = true;
                    m_mnuSaveAsProject.Enabled = true;
                    m_mnuPrintProject.Enabled = true;

                    this.m_mnuBuild.Visible = true;
                    this.m_mnuDebug.Visible = true;
                    this.m_mnuPLC.Visible = false;
                    this.m_mnuWindow.Visible = true;

                    this.btnSaveProject.Visible=true;
                    this.btnRebuild.Visible=true;
                    this.btnPrintProject.Visible=true;
                    this.btnDebugProject.Visible=true;
                    this.btnUpload.Visible=true;
                    this.tlb.Refresh();

                    // The explorer tree is rebuilt here, which creates m_projectNode before it is
                    // selected below.
                    this.ShowProjectExplorer();
                    FillTele();
                    panResources.Visible =true;

                    // Shows the project version in the status bar.
                    this.stbRevision.Text = "Ver. " + m_project.Version();
                    this.trwExplorer .SelectedNode =m_projectNode;
                    this.splBottom.Visible =true;
                    this.panBottom.Visible =true;
                    this.stbPLC.Visible =true;
                    this.stbCom.Visible =true;
                    this.stbRevision.Visible =true;
                    this.stbMemory.Visible =true;
                    this.stbProgress.Visible =true;
                    this.stbAction.Visible =true;

                    // Controllo qui le impostazioni della porta seriale in modo non comportarti
                    App.SerialChannelSettings = null;
                    // All four channel settings are cleared, so the loop below fills them only
                    // from this project's configuration and nothing is kept from the previous
                    // project.
                    App.TcpIpChannelSettings = null;
                    App.UDPChannelSettings = null;
                    App.TcpIpReverseChannelSettings = null;

                    if (value.WPFProject != null)
                    {
                        // The first channel of each type wins and later ones of the same type are
                        // ignored; the first serial channel also provides the protocol parameters.
                        foreach (ChannelConfiguration c in value.WPFProject.ChannelsConfiguration.Channels)
                        {
                            if (App.SerialChannelSettings == null && c is SerialChannelConfiguration)
                            {
                                App.SerialChannelSettings = c as SerialChannelConfiguration;
                                App.ProtocolParameters = c.ProtocolsParameters;
                            }
                            else if (App.UDPChannelSettings == null && c is UDPChannelConfiguration)
                            {
                                App.UDPChannelSettings = c as UDPChannelConfiguration;
                            }
                            else if (App.TcpIpChannelSettings == null && c is TCPChannelConfiguration)
                            {
                                App.TcpIpChannelSettings = c as TCPChannelConfiguration;
                            }
                        }

                        if (value.WPFProject.ChannelsConfiguration.Listener != null)
                        {
                            App.TcpIpReverseChannelSettings = value.WPFProject.ChannelsConfiguration.Listener;
                        }

                        // Each missing channel type gets a disabled default that is added to the
                        // project's configuration, so all four settings are non-null after this
                        // block. For example, a project with only a TCP channel gains disabled
                        // serial and UDP channels and a disabled listener.
                        if (App.SerialChannelSettings == null)
                        {
                            App.SerialChannelSettings = new SerialChannelConfiguration("CH0", "COM1", 9600, 8, System.IO.Ports.Parity.None, System.IO.Ports.StopBits.One, 1000, 1000);
                            App.SerialChannelSettings.Enabled = false;
                            value.WPFProject.ChannelsConfiguration.Channels.Add(App.SerialChannelSettings);
                        }

                        if (App.UDPChannelSettings == null)
                        {
                            App.UDPChannelSettings = new UDPChannelConfiguration();
                            App.UDPChannelSettings.Enabled = false;
                            value.WPFProject.ChannelsConfiguration.Channels.Add(App.UDPChannelSettings);
                        }

                        if (App.TcpIpChannelSettings == null)
                        {
                            App.TcpIpChannelSettings = new TCPChannelConfiguration("CH2", "localhost", 503);
                            App.TcpIpChannelSettings.Enabled = false;
                            value.WPFProject.ChannelsConfiguration.Channels.Add(App.TcpIpChannelSettings);
                        }

                        if (App.TcpIpReverseChannelSettings == null)
                        {
                            App.TcpIpReverseChannelSettings = new TCPIPListenerConfiguration("localhost", 503, "1234");
                            App.TcpIpReverseChannelSettings.Enabled = false;
                            value.WPFProject.ChannelsConfiguration.Listener = App.TcpIpReverseChannelSettings;
                        }

                        // The connection type is checked only after every channel setting has a
                        // value.
                        App.CheckConnectionType();
                    }
                 }
                else
                {
                    // With no project, the debug blocks and the current PLC are cleared, the
                    // explorer panel is hidden and the project panels and status fields are turned
                    // off.
                    m_debugblocks.Clear();
                    
                    this.CurrentPLC =null ;
                    
                    this.Text = System.Windows.Forms.Application.ProductName ;
                    HideProjectExplorer();

                    this.panResources.Visible =false;
                    this.splBottom.Visible =false;
                    this.panBottom.Visible =false;
                    this.stbCom.Visible =false;
                    this.stbPLC.Visible =false;
                    this.stbRevision.Visible =false;
                    this.stbMemory.Visible =false;
                    this.stbProgress.Visible =false;
                    this.stbAction.Visible =false;
                }
                // Common tail for both branches: menus, layout, explorer focus, the designer's
                // project reference and the status bar channel text.
                ControlMenu();
                this.MainForm_Resize(null, null);

                trwExplorer_ChangeFocus(null, null);
                SelriVo.Designer.EditorHelper.ModuloSketchProject = m_project;
                stbCom.Text = App.Channel.ToString(App.ConnectionType);
            }
        }

        
        private void TeleNameIsChanged(string oldname,string newname)
        {
        }
        
        /// <summary>
        /// Rebuilds trwTele from scratch for every HMI that uses tele. The selected node's FullPath
        /// is saved before the tree is cleared and looked up again afterwards, so the same node is
        /// selected again when its path still exists.
        /// </summary>
        internal void FillTele()
        {
            string selectedpath = "";
            this.trwTele.SuspendLayout();
            if (trwTele.SelectedNode != null) { selectedpath = trwTele.SelectedNode.FullPath; }
            trwTele.Nodes.Clear();
            foreach (HMI hmi in m_project.HMIs)
            {
                if (hmi.UseTele)
                {
                    // The HMI tree is fully deserialized before its nodes are read.
                    hmi.CompleteDeserializeRecursive(hmi.Root);
                    TreeNode b = new TreeNode();
                    // The root icon depends on whether the HMI is exported as THIRD_PART.
                    if (hmi.ExportType ==HMI.ExportTypes.THIRD_PART ) {b.ImageIndex = 10;}else {b.ImageIndex = 6;}
                    
                    b.SelectedImageIndex = b.ImageIndex;
                    b.Text = hmi.Name;
                    trwTele.Nodes.Add(b);
                    // An insert index of -1 appends the nodes; telefill true lets groups with xaml
                    // get their own icon in FillTree.
                    FillTree(b.Nodes, hmi.Root.Nodes, hmi.Name, -1, true);
                    // Removes groups that ended up with no children and no xaml.
                    RemoveEmptyGroup(b.Nodes);
                    b.Expand();
                }
            }

            // The designer's item dictionary is rebuilt on every fill, so it follows the current
            // export flags.
            SelriVo.Designer.EditorHelper.ItemsCollection = this.GetFlatTeleItems();

            // If the saved path is no longer found, no node is selected; with no previous
            // selection, the first root is scrolled into view.
            if (selectedpath != "")
            {
                TreeNode matchnode = null;
                LookPath(selectedpath, this.trwTele.Nodes, ref matchnode);
                if (matchnode != null)
                {
                    matchnode.EnsureVisible();
                    trwTele.SelectedNode = matchnode;
                }
            }
            else
            {
                if (this.trwTele.Nodes.Count > 0)
                {
                    this.trwTele.Nodes[0].EnsureVisible();
                }
            }
            this.trwTele.ResumeLayout();
        }
     
        /// <summary>
        /// Ritorna la collezione tutti gi OPCItem esportabili dell'orzanigramma
        /// </summary>
        private Dictionary<string, OPCItemElement> GetFlatTeleItems()
        {
            // Collects the items of every tele-enabled HMI into one dictionary; a key that an
            // earlier HMI already added raises the duplicate warning in the recursive helper.
            Dictionary<string, OPCItemElement> items = new Dictionary<string, OPCItemElement>();
            foreach (HMI hmi in m_project.HMIs)
            {
                if (hmi.UseTele)
                {
                    this.GetFlatTeleItemsRecursive(ref items, hmi.Root.Nodes, ref hmi.Name);
                }
            }
            return items;
        }            
        /// <summary>
        /// Funzione ricorsiva per  ottenere la collezione tutti gi OPCItem esportabili dell'orzanigramma
        /// </summary>
        private void GetFlatTeleItemsRecursive(ref Dictionary<string, OPCItemElement> items, ArrayList nodes, ref string opcserver)
        {
            // Only exported nodes are visited, and a group that is not exported skips its whole
            // subtree. A group's children are collected before the group's own entry is added.
            foreach (HMINode node in nodes)
            {
                if (node.Export)
                {
                    if (node is HMINodeGroup)
                    {
                        OPCItemElement opcelement = new OPCItemElement();
                        opcelement.GroupNode = true;
                        opcelement.ItemID = node.OPCPath(opcserver);

                        this.GetFlatTeleItemsRecursive(ref items, (node as HMINodeGroup).Nodes, ref opcserver);
                        string key = opcelement.ItemID;
                        // Dictionary.Add throws on a duplicate key; the catch shows a warning,
                        // keeps the first entry and goes on with the next node.
                        try
                        {
                            items.Add(key, opcelement);
                        }
                        catch
                        {
                            MessageBox.Show(string.Format(Resources.ResStrings.MESSAGE_DUPLICATEOPCITEM, key), Resources.ResStrings.CAPTION_DUPLICATEOPCITEM, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        }
                    }
                    else
                    {
                        // Leaf nodes are exported only when their Xaml is non-empty.
                        if (node.Xaml != "")
                        {
                            OPCItemElement opcelement = new OPCItemElement();
                            // compila key
                            node.FillOPCItemElement(ref opcelement);
                            // ItemID and Description are assigned after FillOPCItemElement, so
                            // these values replace anything it set for them.
                            opcelement.ItemID = node.OPCPath(opcserver);
                            opcelement.Description = node.Remark;

                            string key = node.OPCPath(opcserver);
                            try
                            {
                                items.Add(key, opcelement);
                            }
                            catch
                            {
                                MessageBox.Show(string.Format(Resources.ResStrings.MESSAGE_DUPLICATEOPCITEM, key), Resources.ResStrings.CAPTION_DUPLICATEOPCITEM, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                            }
                            
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Follows Parent links recursively and returns the root ancestor through the ref
        /// parameter; a node with no parent returns itself.
        /// </summary>
        private void LookParent(TreeNode node, ref TreeNode parentNode)
        {
            if (node.Parent == null)
            {
                parentNode = node;
            }
            else
            {
                LookParent(node.Parent, ref parentNode); 
            }
        }
        /// <summary>
        /// Depth-first search by FullPath through the nodes and their descendants. matchnode is
        /// written only on a match, so the caller must pass null to detect that nothing was found.
        /// </summary>
        private void LookPath(string path, TreeNodeCollection nodes, ref TreeNode matchnode)
        {
            foreach (TreeNode node in nodes)
            {
                if (node.FullPath == path)
                {
                    matchnode = node;
                    break;
                }
                else
                {
                    LookPath(path, node.Nodes, ref matchnode);
                    
                }
            }
        }
        /// <summary>
        /// Copies exported HMI nodes into tree nodes: a group is added only when it has child HMI
        /// nodes, a leaf only when it has xaml, and each tree node's Tag holds its HMI node. An
        /// insert index of -1 appends, any other value inserts at that position, and recursive
        /// calls always append.
        /// </summary>
        private void FillTree(TreeNodeCollection nodes, ArrayList subnodes, string opcserver, int insertindex, bool telefill)
        {
            foreach (HMINode node in subnodes)
            {
                if (node.Export)
                {
                    if (node is HMINodeGroup || node.Xaml != "")
                    {
                        // A group whose children are all filtered out is still added here, empty;
                        // RemoveEmptyGroup prunes it later when it has no xaml.
                        if (!(node is HMINodeGroup) || ((node as HMINodeGroup).Nodes.Count != 0))
                        {
                            // The starting image comes from the node's NodeType; the branches
                            // below replace it for groups and the four leaf types.
                            TreeNode t = new TreeNode(NameToShow(node), (int)node.NodeType, (int)node.NodeType);
                            if (insertindex == -1)
                            {
                                nodes.Add(t);
                            }
                            else
                            { nodes.Insert(insertindex, t); }
                            t.Tag = node;
                            // Always true, since only exported nodes get this far.
                            t.Checked = node.Export;
                            // The tooltip is the remark, a newline and the OPC path; with an empty
                            // remark it is the path alone, and Trim drops surrounding whitespace.
                            t.ToolTipText = (node.Remark + (node.Remark != "" ? "\n" : "") + node.OPCPath(opcserver)).Trim();

                            if (node is HMINodeGroup)
                            {
                                // Aggregation groups get their own icon whatever their xaml. Other
                                // groups get icon 4 only when telefill is true and they have xaml,
                                // and icon 0 otherwise.
                                if ((node as HMINodeGroup).DisplayViewType == HMINode.DisplayViewTypes.AGGREGATION)
                                {
                                    t.ImageIndex = 9;
                                    t.SelectedImageIndex = t.ImageIndex;
                                }
                                else
                                {
                                    if ((telefill == true) && ((node as HMINodeGroup).Xaml != ""))
                                    {
                                        t.ImageIndex = 4;
                                        t.SelectedImageIndex = t.ImageIndex;
                                    }
                                    else
                                    {
                                        t.ImageIndex = 0;
                                        t.SelectedImageIndex = t.ImageIndex;
                                    }
                                }
                                FillTree(t.Nodes, (node as HMINodeGroup).Nodes, opcserver, -1, telefill);
                            }
                            else if (node is HMIDigitalNode)
                            {
                                t.ImageIndex = 2;
                                t.SelectedImageIndex = t.ImageIndex;
                            }
                            else if (node is HMIAnalogNode)
                            {
                                t.ImageIndex = 1;
                                t.SelectedImageIndex = t.ImageIndex;
                            }
                            else if (node is HMIClockNode)
                            {
                                t.ImageIndex = 3;
                                t.SelectedImageIndex = t.ImageIndex;
                            }
                            else if (node is HMIBufferNode)
                            {
                                t.ImageIndex = 4;
                                t.SelectedImageIndex = t.ImageIndex;
                            }
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Removes group nodes that have no child tree nodes and no xaml, and recurses into
        /// non-empty groups without xaml. Removals are collected in a list first because the
        /// collection cannot change while it is being enumerated.
        /// </summary>
        private void RemoveEmptyGroup(TreeNodeCollection nodes)
        {
            List<TreeNode> removenodes = new List<TreeNode>();
            foreach (TreeNode node in nodes)
            {
                if ((node.Tag  is HMINodeGroup)
                    && (node.Nodes.Count == 0) && ((node.Tag as HMINodeGroup).Xaml == ""))
                {
                    removenodes.Add(node);
                }
                if ((node.Tag is HMINodeGroup)
                    && (node.Nodes.Count > 0) && ((node.Tag as HMINodeGroup).Xaml == ""))
                {
                    // A group emptied by this recursion is caught by the third check in the same
                    // pass. For example, group G holding only an empty subgroup S loses S, and G
                    // is then queued as well. Groups with xaml are not searched, so empty
                    // subgroups inside them stay.
                    RemoveEmptyGroup(node.Nodes);

                }
                if ((node.Tag is HMINodeGroup)
                    && (node.Nodes.Count == 0) && ((node.Tag as HMINodeGroup).Xaml == ""))
                {
                    removenodes.Add(node);

                }
            }
            foreach (TreeNode node in removenodes)
            {
                nodes.Remove(node);
            }
        }
        private string NameToShow(HMINode node)
        {
            // Name with the remark in brackets, e.g. P1 with remark Pump gives "P1 (Pump)", and
            // with an empty remark just "P1".
            return node.Name+ (node.Remark != "" ? " (" + node.Remark + ")" : "");
        }
        private void ShowProjectExplorer()
        {
            // The explorer is cleared and rebuilt around a new project node; the tele alarm, user,
            // trend and historian sections are then refilled, and the whole tree is expanded once
            // the panel is shown.
            trwExplorer.Nodes.Clear();
            m_projectNode = new ProjectNode(m_project);

            trwExplorer.Nodes.Add(m_projectNode);
            RefillTeleAllarm();
            RefillTeleUsers();
            RefillTeleTrends();
            RefillHistorians();
            this.panLeft.Visible = true;
            trwExplorer.ExpandAll();
        }

        private void HideProjectExplorer()
        {
            // Only the panel is hidden; the explorer's nodes stay until the next
            // ShowProjectExplorer clears them.
            this.panLeft.Visible = false;
        }
        #endregion

    }
}
