/*
 * Menu handlers for the supervision side of the project explorer: they add, edit and remove
 * trends, historians, alarms, synoptics and dashboards, and they build, export and run the
 * generated application. Each add or remove handler changes two things together, the explorer tree
 * node under m_projectNode.TeleNode and the matching project list, so the tree and the model stay
 * in step. The property handlers open a dialog and, on OK, write the result back into the project.
 * The build, export and run handlers first call PreBuildLocalApp. It saves the project and writes
 * the runtime XML files (Slots, Namespace, Alarms, Datalogger) into the project's Exe folder, with
 * HMI-name prefixes rewritten to "CH{n}_Scada" channel names.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;

using SelriVo;
using SelriVo.Designer;
using SelriVo.Historian;
using DataLoggers;
using SelriVo.IO;
using SelriVo.IO.Drivers;
using SelriVo.Serialization;
using SelriVo.DataLogger;
using PLCSketch.UI.HMIDesigner;

namespace PLCSketch
{
	public partial class MainForm: System.Windows.Forms.Form
	{
        #region UI TELE Handler

        private void m_mnuSupervisionAddHistorianTrend_Click(object sender, EventArgs e)
        {
           
        }

        /// <summary>
        /// Creates a HistorianTrend under an unused name "SQLView{n}". It then adds it to both the
        /// Trends tree node and the DataLogger trend list, and selects it. Nothing happens when the
        /// project has no DataLogger.
        /// </summary>
        private void m_mnuSupervisionAddSQLViewTrend_Click(object sender, EventArgs e)
        {
            if (m_project.DataLogger != null)
            {
                HistorianTrend historianTrend1 = new HistorianTrend();

                string trendName1 = "SQLView";
                // Tries n = 1, 2, … and stops at the first name that no existing trend has. The
                // check ignores case: with "SQLView1" and "sqlview2" present, the result is
                // "SQLView3". Trends of every type share this name space.
                for (int i = 1; i < int.MaxValue; i++)
                {
                    bool bNameTaken = false;
                    trendName1 = string.Format("SQLView{0}", i);
                    foreach (SelriVo.DataLogger.Trend trend in m_project.DataLogger.Trends)
                        if (trend.Name.ToLower() == trendName1.ToLower())
                        {
                            bNameTaken = true;
                            break;
                        }
                    if (!bNameTaken) break;
                }

                historianTrend1.Name = trendName1;
                historianTrend1.Description = "Trend";
                TrendNode trendNode1 = new TrendNode(historianTrend1);

                // The tree node and the model object are added together. TrendNode wraps the same
                // object that goes into the list, and later handlers find that object through the
                // node's Tag.
                m_projectNode.TeleNode.TrendsNode.Nodes.Add(trendNode1);
                m_project.DataLogger.Trends.Add(historianTrend1);
                trendNode1.EnsureVisible();

                trwExplorer.SelectedNode = trendNode1;
            }
        }

        /// <summary>
        /// Same flow as the SQLView handler, but for a ServerTrend named "Trend{n}". It uses the
        /// same search over all DataLogger trends, so "Trend" names also ignore case and must not
        /// clash with any trend type.
        /// </summary>
        private void m_mnuSupervisionAddTrend_Click(object sender, EventArgs e)
        {
            if (m_project.DataLogger != null)
            {
                SelriVo.DataLogger.ServerTrend teleTrend1 = new SelriVo.DataLogger.ServerTrend();

                string trendName1 = "Trend";
                for (int i = 1; i < int.MaxValue; i++)
                {
                    bool bNameTaken = false;
                    trendName1 = string.Format("Trend{0}", i);
                    foreach (SelriVo.DataLogger.Trend trend in m_project.DataLogger.Trends)
                        if (trend.Name.ToLower() == trendName1.ToLower())
                        {
                            bNameTaken = true;
                            break;
                        }
                    if (!bNameTaken) break;
                }

                teleTrend1.Name = trendName1;
                teleTrend1.Description = "Trend";
                TrendNode trendNode1 = new TrendNode(teleTrend1);

                m_projectNode.TeleNode.TrendsNode.Nodes.Add(trendNode1);
                m_project.DataLogger.Trends.Add(teleTrend1);
                trendNode1.EnsureVisible();

                trwExplorer.SelectedNode = trendNode1;
            }
        }       

        /// <summary>
        /// Opens the monitor window modally. It receives no project data here.
        /// </summary>
        private void m_mnuSupervisionMonitor_Click(object sender, EventArgs e)
        {
            PLCSketch.UI.UIMonitor UIMonitor1 = new PLCSketch.UI.UIMonitor();
            UIMonitor1.ShowDialog();
        }

        /// <summary>
        /// Runs only when a TrendNode is selected. The node's Tag holds the trend that is removed
        /// from the DataLogger list.
        /// </summary>
        private void m_mnuSupervisionRemoveTrend_Click(object sender, EventArgs e)
        {
            if (trwExplorer.SelectedNode is TrendNode)
            {
                SelriVo.DataLogger.Trend trend1 = trwExplorer.SelectedNode.Tag as SelriVo.DataLogger.Trend;

                if (MessageBox.Show(string.Format(PLCSketch.Resources.ResStrings.QUESTION_DELETETREND, trend1.Description),
                             App.Resources.GetString("MESSAGE_CAPTION_DELETE"),
                                                 MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {                   
                    // After the user confirms, the node leaves the tree first and then the trend
                    // leaves the model list. Cancelling leaves both untouched.
                    trwExplorer.SelectedNode.Remove();
                    m_project.DataLogger.Trends.Remove(trend1);
                }
            }
        }

        /// <summary>
        /// Removes the selected historian table and also the DataLogger trend whose Name equals the
        /// historian's Name, along with that trend's tree node. This pairs with
        /// m_mnuHistorianProperty_Click, which creates a trend under the historian's name.
        /// </summary>
        private void m_mnuSupervisionRemoveHistorian_Click(object sender, EventArgs e)
        {
            if (trwExplorer.SelectedNode is HistorianNode)
            {
                SelriVo.Historian.HistorianDataTable historian1 = trwExplorer.SelectedNode.Tag as SelriVo.Historian.HistorianDataTable;

                if (MessageBox.Show(string.Format(PLCSketch.Resources.ResStrings.QUESTION_DELETEHISTORIAN, historian1.Description),
                             App.Resources.GetString("MESSAGE_CAPTION_DELETE"),
                                                 MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    trwExplorer.SelectedNode.Remove();
                    m_project.Historians.HistorianDataTables.Remove(historian1);

                    SelriVo.DataLogger.Trend trend1 = null;
                    // The trend lookup compares names exactly, with case, unlike the name
                    // generators, which ignore case. A trend whose name differs only in case is
                    // left in place.
                    foreach (SelriVo.DataLogger.Trend trend in m_project.DataLogger.Trends)
                        if (trend.Name == historian1.Name)
                        {
                            trend1 = trend;
                            break;
                        }

                    TrendNode trendNode1 = null;
                    // Finds the TrendNode by reference to the found trend object rather than by
                    // name. This way the node removed is the one bound to that exact trend.
                    foreach (TrendNode node in m_projectNode.TeleNode.TrendsNode.Nodes)
                        if (node.Tag == trend1)
                        {
                            trendNode1 = node;
                            break;
                        }

                    // Each removal is guarded separately, so a historian with no matching trend is
                    // still deleted without error.
                    if (trend1 != null)
                        m_project.DataLogger.Trends.Remove(trend1);

                    if (trendNode1 != null)
                        trendNode1.Remove();
                }
            }
        }

        /// <summary>
        /// Adds a new HistorianDataTable named "Historian{n}", with n the first number no existing
        /// historian uses, ignoring case. It is guarded on DataLogger, but the table goes into
        /// m_project.Historians and under the Historians tree node.
        /// </summary>
        private void m_mnuSupervisionAddHistorian_Click(object sender, EventArgs e)
        {
            if (m_project.DataLogger != null)
            {
                SelriVo.Historian.HistorianDataTable historian1 = new SelriVo.Historian.HistorianDataTable();

                string historianName1 = "Historian";
                for (int i = 1; i < int.MaxValue; i++)
                {
                    bool bNameTaken = false;
                    historianName1 = string.Format("Historian{0}", i);
                    foreach (SelriVo.Historian.HistorianDataTable historian in m_project.Historians.HistorianDataTables)
                        if (historian.Name.ToLower() == historianName1.ToLower())
                        {
                            bNameTaken = true;
                            break;
                        }
                    if (!bNameTaken) break;
                }

                historian1.Name = historianName1;
                historian1.Description = "Historian";
                HistorianNode historianNode1 = new HistorianNode(historian1);
                                
                m_projectNode.TeleNode.HistoriansNode.Nodes.Add(historianNode1);
                m_project.Historians.HistorianDataTables.Add(historian1);
                historianNode1.EnsureVisible();

                trwExplorer.SelectedNode = historianNode1;
            }
        }

        /// <summary>
        /// Edits the selected historian in a dialog and, on OK, rebuilds a HistorianDB trend from
        /// it. That trend replaces the trend that carried the historian's old name, or is appended
        /// if there is none. The old name is captured before the dialog because the dialog may
        /// rename the historian.
        /// </summary>
        private void m_mnuHistorianProperty_Click(object sender, EventArgs e)
        {
            HistorianDataTable historian = (trwExplorer.SelectedNode as HistorianNode).Tag as HistorianDataTable;

            String oldName = historian.Name;

            PLCSketch.UI.UIHistorianProperties UIHistorian = new PLCSketch.UI.UIHistorianProperties(historian, m_project.Historians.Channels);

            if (UIHistorian.ShowDialog(this) == DialogResult.OK)
            {
                //principio di trasformazione nel relativo trend
                SelriVo.DataLogger.Trend oldTrend = null;

                // Matches only HistorianDB trends, ignoring case, under the name held before
                // editing. After a rename, this still finds the trend built from the earlier name.
                foreach (SelriVo.DataLogger.Trend tr in m_project.DataLogger.Trends)
                    if (tr is HistorianDB && tr.Name.ToLower() == oldName.ToLower())
                    {
                        oldTrend = tr;
                        break;
                    }
               
                // A new trend object is always built, not an update of the old one. Every
                // connection setting is copied from the historian, and the timestamp column name
                // is fixed to "Timestamp".
                HistorianDB teleTrend = new HistorianDB();
                teleTrend.Name = historian.Name;
                teleTrend.Description = historian.Description;

                teleTrend.DBCatalog = historian.DBCatalog;
                teleTrend.DBName = historian.DBName;
                teleTrend.DBPassword = historian.DBPassword;
                teleTrend.DBUsername = historian.DBUsername;
                teleTrend.DBType = historian.DBType;
                teleTrend.UseOnlyOPCQuality = historian.UseOnlyOPCQuality;
                teleTrend.DBTimestampColumnName = "Timestamp";
                teleTrend.DBTableName = historian.DBTableName;
                teleTrend.DBIntegratedSecurity = historian.DBIntegratedSecurity;

                // iPosition is the index of the first table column of the current metacolumn. Each
                // metacolumn takes GetTotalColumns consecutive columns, and iPosition then
                // advances by that count.
                int iPosition = 0;
                foreach (HistorianMC hmc in historian.HistorianMetacolumns)
                {
                    // Init is called before GetTotalColumns, because the column count is read
                    // right after it.
                    hmc.Init();
                    int totCol = hmc.GetTotalColumns();

                    for (int i = 0; i < totCol; i++)
                    {
                        SelriVo.DataLogger.TrendHistorianDBColumn column = new SelriVo.DataLogger.TrendHistorianDBColumn();

                        column.DBTable = historian.DBTableName;
                        // The quality column is the last column of this metacolumn's block.
                        // Example: a first metacolumn with 3 columns has value columns 0, 1 and 2,
                        // each with quality column 2. The next metacolumn, with 2 columns, starts
                        // at iPosition 3, has value columns 3 and 4, and uses quality column 4.
                        column.DBQualityColumn = historian.GetColumnName(totCol + iPosition - 1);
                        column.DBValueColumn = historian.GetColumnName(i + iPosition);
                        column.UM = hmc.GetColumnUM(i);
                        column.DBIsPowerColumn = false;
                        column.DBIsEnergyColumn = false;
                        // Only energy-counter metacolumns set these flags, and they are exclusive.
                        // PowerCounter true gives a power column; false gives an energy column.
                        // Every other metacolumn leaves both false.
                        if (hmc is HistorianMCEnergyCounter)
                        {
                            column.DBIsPowerColumn = (hmc as HistorianMCEnergyCounter).PowerCounter;
                            column.DBIsEnergyColumn = !column.DBIsPowerColumn;
                        }
                        column.Format = hmc.GetColumnFormat(i);
                        string desc = historian.GetColumnDescription(i + iPosition);
                        // The description is the metacolumn description, plus "-" and the table
                        // column's own description when that is not null or empty. Example: "Pump"
                        // and "Flow" give "Pump-Flow", while "Pump" with an empty column
                        // description stays "Pump".
                        column.Description = hmc.Description + (desc != null && desc != "" ? "-" + historian.GetColumnDescription(i + iPosition) : "");

                        teleTrend.Columns.Add(column);
                    }

                    iPosition += totCol;
                }
               

                // The old trend is replaced at the same index, so the trend order is kept. Without
                // a match, the new trend goes to the end of the list.
                if (oldTrend != null)
                {
                    int pos = m_project.DataLogger.Trends.IndexOf(oldTrend);
                    m_project.DataLogger.Trends.RemoveAt(pos);
                    m_project.DataLogger.Trends.Insert(pos, teleTrend);
                }
                else
                    m_project.DataLogger.Trends.Add(teleTrend);

                // Both Refill calls come after the list change so they see the new trend.
                RefillTeleTrends();
                RefillHistorians();
            }
        }

        /// <summary>
        /// Opens the editor that matches the selected trend's type: ServerTrend, then
        /// HistorianTrend, then DDCTrend. A selection of any other type, or one that is not a
        /// TrendNode, does nothing.
        /// </summary>
        private void m_mnuTrendProperty_Click(object sender, EventArgs e)
        {
            if (trwExplorer.SelectedNode is TrendNode && (trwExplorer.SelectedNode as TrendNode).Tag as SelriVo.DataLogger.ServerTrend != null)
            {
                SelriVo.DataLogger.Trend teleTrend = (trwExplorer.SelectedNode as TrendNode).Tag as SelriVo.DataLogger.Trend;
   
                int index = m_project.DataLogger.Trends.IndexOf(teleTrend);

                // The dialog gets a Clone, so Cancel leaves the project's trend unchanged. On OK,
                // the edited copy replaces the original.
                PLCSketch.UI.UITeleTrend UITrend = new PLCSketch.UI.UITeleTrend((SelriVo.DataLogger.Trend)teleTrend.Clone());

                if (UITrend.ShowDialog(this) == DialogResult.OK)
                {
                    // The edited trend is put back at the index found before the dialog opened,
                    // which keeps the list order. It also becomes the node's Tag, so later
                    // handlers act on the new object.
                    m_project.DataLogger.Trends.RemoveAt(index);
                    m_project.DataLogger.Trends.Insert(index, UITrend.Trend);
                    (trwExplorer.SelectedNode as TrendNode).Tag = UITrend.Trend;
                    trwExplorer.SelectedNode.Text = teleTrend.Name;
                    trwExplorer.SelectedNode.ToolTipText = teleTrend.Description;
                    RefillTeleTrends();
                }
            }
            else
                if (trwExplorer.SelectedNode is TrendNode && (trwExplorer.SelectedNode as TrendNode).Tag as SelriVo.DataLogger.HistorianTrend != null)
                {
                    // Same clone, edit and replace flow for historian trends, using their own
                    // dialog.
                    SelriVo.DataLogger.HistorianTrend historianTrend = (trwExplorer.SelectedNode as TrendNode).Tag as SelriVo.DataLogger.HistorianTrend;

                    int index = m_project.DataLogger.Trends.IndexOf(historianTrend);

                    PLCSketch.UI.UITeleHistorianTrend UITrend = new PLCSketch.UI.UITeleHistorianTrend((SelriVo.DataLogger.HistorianTrend)historianTrend.Clone());

                    if (UITrend.ShowDialog(this) == DialogResult.OK)
                    {
                        m_project.DataLogger.Trends.RemoveAt(index);
                        m_project.DataLogger.Trends.Insert(index, UITrend.Trend);
                        (trwExplorer.SelectedNode as TrendNode).Tag = UITrend.Trend;
                        trwExplorer.SelectedNode.Text = historianTrend.Name;
                        trwExplorer.SelectedNode.ToolTipText = historianTrend.Description;
                        RefillTeleTrends();
                    }
                }
                else
                    if (trwExplorer.SelectedNode is TrendNode && (trwExplorer.SelectedNode as TrendNode).Tag as DDCTrend != null)
                    {
                        // Same clone, edit and replace flow for DDC trends.
                        DDCTrend ddcTrend = (trwExplorer.SelectedNode as TrendNode).Tag as DDCTrend;

                        int index = m_project.DataLogger.Trends.IndexOf(ddcTrend);

                        PLCSketch.UI.UITeleDDCTrend UITrend = new PLCSketch.UI.UITeleDDCTrend((DDCTrend)ddcTrend.Clone());

                        if (UITrend.ShowDialog(this) == DialogResult.OK)
                        {
                            m_project.DataLogger.Trends.RemoveAt(index);
                            m_project.DataLogger.Trends.Insert(index, UITrend.Trend);
                            (trwExplorer.SelectedNode as TrendNode).Tag = UITrend.Trend;
                            trwExplorer.SelectedNode.Text = ddcTrend.Name;
                            trwExplorer.SelectedNode.ToolTipText = ddcTrend.Description;
                            RefillTeleTrends();
                        }
                    }            
        }

        /// <summary>
        /// Adds a new alarm with the default description, both as a tree node and in the WPF
        /// project's alarm configuration, and selects it. It does nothing without a WPF project.
        /// </summary>
        private void m_mnuSupervisionAddAlarm_Click(object sender, EventArgs e)
        {
            if (App.CurrentProject.WPFProject != null)
            {
                Scada.Server.Alarms.Alarm alarm1 = new Scada.Server.Alarms.Alarm();
                alarm1.Description = PLCSketch.Resources.ResStrings.STRING_NEWALRM;

                AlarmNode alarmNode1 = new AlarmNode(alarm1);

                m_projectNode.TeleNode.AlarmsNode.Nodes.Add(alarmNode1);
                m_project.WPFProject.AlarmConfiguration.Alarms.Add(alarm1);
                alarmNode1.EnsureVisible();

                trwExplorer.SelectedNode = alarmNode1;
            }
        }

        /// <summary>
        /// After confirmation, removes the selected alarm's node and the alarm itself from the WPF
        /// alarm list.
        /// </summary>
        private void m_mnuSupervisionRemoveAlarm_Click(object sender, EventArgs e)
        {
            if (trwExplorer.SelectedNode is AlarmNode)
            {
                Scada.Server.Alarms.Alarm alarm1 = trwExplorer.SelectedNode.Tag as Scada.Server.Alarms.Alarm;

                if (MessageBox.Show(string.Format(PLCSketch.Resources.ResStrings.QUESTION_DELETEALARM, alarm1.Description),
                              App.Resources.GetString("MESSAGE_CAPTION_DELETE"),
                                                 MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    trwExplorer.SelectedNode.Remove();
                    m_project.WPFProject.AlarmConfiguration.Alarms.Remove(alarm1);
                }
            }
        }

        /// <summary>
        /// The alarm is edited in place, with no clone. On OK, only the node's text (description)
        /// and tooltip (alarm Tag) are refreshed from it.
        /// </summary>
        private void m_mnuAlarmProperty_Click(object sender, EventArgs e)
        {
            if (trwExplorer.SelectedNode is AlarmNode)
            {
                Scada.Server.Alarms.Alarm alarm = trwExplorer.SelectedNode.Tag as Scada.Server.Alarms.Alarm;

                PLCSketch.UI.UITeleAlarm UITeleAlarm = new PLCSketch.UI.UITeleAlarm(alarm);

                if (UITeleAlarm.ShowDialog(this) == DialogResult.OK)
                {
                    trwExplorer.SelectedNode.Text = alarm.Description;
                    trwExplorer.SelectedNode.ToolTipText = alarm.Tag;
                }
            }
        }

        /// <summary>
        /// Builds the web (SL) project. It returns at once when the project has none.
        /// PreBuildLocalApp runs first so the saved project and the runtime XML files are current.
        /// </summary>
        private void m_mnuSupervisionCompileWeb_Click(object sender, EventArgs e)
        {
            if (m_project.SLProject == null) return;

            PreBuildLocalApp();

            txtOutput.Text = "";
            App.AddOutputString("");
            App.AddOutputString(PLCSketch.Resources.ResStrings.STRING_COMPILINGWEB);

            // The SL project is synchronised before BuildSLProject, so the build sees the current
            // designer state.
            SelriVo.Designer.EditorHelper.SyncroSLProject();

            // The build output is shown whether the build succeeds or fails. On failure, an extra
            // message is added after it.
            if (SelriVo.Designer.EditorHelper.BuildSLProject("", ""))
            {
                App.AddOutputString(SelriVo.Designer.EditorHelper.GetBuildWebOutput());
            }
            else
            {
                App.AddOutputString(SelriVo.Designer.EditorHelper.GetBuildWebOutput());
                App.AddOutputString(PLCSketch.Resources.ResStrings.STRING_COMPILINGSL_NOTWORK);
            }
        }

        /// <summary>
        /// Regenerates the runtime files through PreBuildLocalApp, then opens the web export
        /// dialog.
        /// </summary>
        private void m_mnuSupervisionExportWeb_Click(object sender, EventArgs e)
        {
            PreBuildLocalApp();

            PLCSketch.UI.HMIDesigner.UIExportWeb exportWeb = new PLCSketch.UI.HMIDesigner.UIExportWeb();
            exportWeb.ShowDialog();
        }
     
        /// <summary>
        /// Nothing is built unless the user picks a folder. After a successful build, the local app
        /// is exported there under the project name.
        /// </summary>
        private void m_mnuExportLocalApp_Click(object sender, EventArgs e)
        {
            string folderName;

            FolderBrowserDialog dialog = new FolderBrowserDialog();

            if (dialog.ShowDialog() == DialogResult.OK)
            {
                folderName = dialog.SelectedPath;

                PreBuildLocalApp();

                if (SelriVo.Designer.EditorHelper.BuildProject())
                {
                    App.AddOutputString(SelriVo.Designer.EditorHelper.GetBuildOutput());
                    // An export exception does not reach the caller. It only adds a failure
                    // message to the output.
                    try
                    {
                        SelriVo.Designer.EditorHelper.ExportLocalApp(m_project.Name, folderName);
                        App.AddOutputString(string.Format(PLCSketch.Resources.ResStrings.STRING_EXPORTLOCALAPP_SUCCESS, folderName));
                    }
                    catch
                    {
                        App.AddOutputString(PLCSketch.Resources.ResStrings.STRING_EXPORTLOCALAPP_FAILED);
                    }
                }
                else
                {
                    App.AddOutputString(SelriVo.Designer.EditorHelper.GetBuildOutput());
                }
            }
        }  

        /// <summary>
        /// Starts the project only if BuildProject succeeds. In both cases the build output is
        /// shown.
        /// </summary>
        private void m_mnuSupervisionCompilerAndRun_Click(object sender, EventArgs e)
        {
            PreBuildLocalApp();

            if (SelriVo.Designer.EditorHelper.BuildProject())
            {
                App.AddOutputString(SelriVo.Designer.EditorHelper.GetBuildOutput());
                SelriVo.Designer.EditorHelper.RunProject();
                App.AddOutputString(PLCSketch.Resources.ResStrings.STRING_RUNWPF);
            }
            else
            {
                App.AddOutputString(SelriVo.Designer.EditorHelper.GetBuildOutput());
            }
        }

        /// <summary>
        /// Runs whatever was last built, with no save or build first.
        /// </summary>
        private void m_mnuSupervisionRun_Click(object sender, EventArgs e)
        {
            SelriVo.Designer.EditorHelper.RunProject();
        }     

        /// <summary>
        /// Prepares a build. It reloads the runtime channel configuration, saves the projects and
        /// writes four runtime XML files under ProjectPath\Exe. Each file is written in its own try
        /// block with an empty catch, so a failure in one leaves no message and does not stop the
        /// others.
        /// </summary>
        private void PreBuildLocalApp()
        {
            txtOutput.Text = "";
            if (SelriVo.Designer.EditorHelper.CurrentProject != null)
            {
                try
                {                    
                    // Reads Channels.xml from the exe folder. If loading throws, an empty
                    // ChannelsConfiguration is used, so the following Save still runs.
                    SelriVo.Designer.EditorHelper.CurrentProject.RuntimeChannelsConfiguration = SelriVo.IO.Drivers.ChannelsConfiguration.Load(SelriVo.Designer.EditorHelper.CurrentProject.ProjectPath + "\\exe\\Channels.xml");
                }
                catch
                {
                    SelriVo.Designer.EditorHelper.CurrentProject.RuntimeChannelsConfiguration = new SelriVo.IO.Drivers.ChannelsConfiguration();
                }

                SelriVo.Designer.EditorHelper.CurrentProject.Save();
            }

            // The SL project is saved only when both projects exist, because its Save takes the
            // current project.
            if (SelriVo.Designer.EditorHelper.CurrentSLProject != null && SelriVo.Designer.EditorHelper.CurrentProject != null)
                SelriVo.Designer.EditorHelper.CurrentSLProject.Save(SelriVo.Designer.EditorHelper.CurrentProject);            

            // ################# WPF ################# 

            App.AddOutputString("");
            App.AddOutputString(PLCSketch.Resources.ResStrings.STRING_COMPILINGWPF);

            try
            {
                // One channel slot is built per HMI that uses tele. Example: OPCNetChannel 2 on
                // HMI "Line1" gives channel "CH2_Scada" with namespace "Line1". HMIs with other
                // export types get no slot.
                ChannelSlots channelSlots1 = new ChannelSlots();

                foreach (HMI hmi1 in App.CurrentProject.HMIs)
                {
                    if (hmi1.UseTele)
                    {
                        ChannelSlot slot1 = null;

                        if (hmi1.ExportType == HMI.ExportTypes.THIRD_PART)
                        {
                            slot1 = new ChannelSlot();
                            slot1.ChannelName = String.Format("CH{0}_Scada", hmi1.OPCNetChannel);
                            slot1.Namespace = hmi1.Name;
                            channelSlots1.Slots.Add(slot1);
                        }
                        
                        if (hmi1.ExportType == HMI.ExportTypes.OPC_DATABASETELE)
                        {
                            // The check starts from channel 0. bAllSameChannel stays true only if
                            // every group's DefaultChannelForGroup is 0, or if there are no
                            // groups. In that case one slot covers the whole HMI.
                            bool bAllSameChannel = true;
                            int commonChannel = 0;
                            foreach (HMINodeGroup node in hmi1.Root.Nodes)
                                if (node.DefaultChannelForGroup != commonChannel)
                                {
                                    bAllSameChannel = false;
                                    break;
                                }

                            if (bAllSameChannel)
                            {
                                slot1 = new ChannelSlot();
                                slot1.ChannelName = String.Format("CH{0}_Scada", hmi1.OPCNetChannel);
                                slot1.Namespace = hmi1.Name;
                                channelSlots1.Slots.Add(slot1);
                            }
                            else
                            {
                                // Otherwise, each group gets its own slot. Example: a group "G1"
                                // with channel 3 on HMI "Line1" gives "CH3_Scada:G1" with
                                // namespace "Line1:G1".
                                foreach (HMINodeGroup node in hmi1.Root.Nodes)
                                {
                                    slot1 = new ChannelSlot();
                                    slot1.ChannelName = String.Format("CH{0}_Scada:" + node.Name, node.DefaultChannelForGroup);
                                    slot1.Namespace = hmi1.Name + ":" + node.Name;
                                    channelSlots1.Slots.Add(slot1);
                                }
                            }
                        }                        
                    }            
                }

                ChannelSlots.Save(channelSlots1, SelriVo.Designer.EditorHelper.CurrentProject.ProjectPath + "\\Exe\\Slots.xml");
            }
            catch
            {}

            try
            {
                SelriVo.IO.OPCNet.Namespace.OPCNetNamespace OPCNetNamespace1 = new SelriVo.IO.OPCNet.Namespace.OPCNetNamespace();

                String[] channels1 = null;

                // channels1 stays null when the runtime configuration has no channels. Otherwise
                // it holds the channel names in list order and is passed to each HMI's conversion.
                if (this.Project.WPFProject.RuntimeChannelsConfiguration.Channels.Count > 0)
                {
                    channels1 = new String[this.Project.WPFProject.RuntimeChannelsConfiguration.Channels.Count];

                    int i = 0;
                    foreach (ChannelConfiguration cc in this.Project.WPFProject.RuntimeChannelsConfiguration.Channels)
                    {
                        channels1[i] = cc.Name;
                        i++;
                    }
                }

                // All tele HMIs convert into one shared namespace object through ref, which is
                // then saved as Namespace.xml.
                foreach (HMI hmi1 in App.CurrentProject.HMIs)
                    if (hmi1.UseTele)
                        hmi1.ConvertToNetOPC("CH" + hmi1.OPCNetChannel + "_Scada", ref OPCNetNamespace1, channels1);

                SelriVo.IO.OPCNet.Namespace.OPCNetNamespace.Save(SelriVo.Designer.EditorHelper.CurrentProject.ProjectPath + "\\Exe\\Namespace.xml", OPCNetNamespace1);
            }
            catch
            {}

            //ALLARMI
            try
            {
                // The alarms are rewritten on a clone, so the project's own alarm Tags keep their
                // "HMIName:" prefixes. Only the saved Alarms.xml has channel names.
                Scada.Server.Alarms.AlarmDispatcher alarmDispatcher1 = SelriVo.Designer.EditorHelper.CurrentProject.AlarmConfiguration.Clone() as Scada.Server.Alarms.AlarmDispatcher;

                // Each prefix "HMIName:" is replaced by "CH{n}_Scada:" for every tele HMI.
                // Example: HMI "Line1" on channel 2 turns "Line1:Motor.Run" into
                // "CH2_Scada:Motor.Run".
                foreach (Scada.Server.Alarms.Alarm alarm1 in alarmDispatcher1.Alarms)
                    foreach (HMI hmi1 in App.CurrentProject.HMIs)
                        if (hmi1.UseTele)
                            alarm1.Tag = alarm1.Tag.Replace(hmi1.Name + ":", "CH"+hmi1.OPCNetChannel+"_Scada:");

                Scada.Server.Alarms.AlarmDispatcher.Save(SelriVo.Designer.EditorHelper.CurrentProject.ProjectPath + "\\Exe\\Alarms.xml", alarmDispatcher1);
            }
            catch
            {}

            //DATALOGGER
            try
            {
                // The DataLogger is cloned for the same reason: the item IDs are rewritten only in
                // the copy that is saved as Datalogger.xml.
                SelriVo.DataLogger.TrendsNamespace trendsNamespace1 = m_project.DataLogger.Clone() as SelriVo.DataLogger.TrendsNamespace;

                foreach (HMI hmi1 in App.CurrentProject.HMIs)
                {
                    if (hmi1.UseTele)
                    {
                        foreach (SelriVo.DataLogger.Trend trend in trendsNamespace1.Trends)
                        {
                            // Only ServerTrend column ItemIDs and the three DDCTrend item IDs get
                            // the prefix rewrite. Other trend types are saved unchanged.
                            if (trend is SelriVo.DataLogger.ServerTrend)
                            {
                                foreach (SelriVo.DataLogger.TrendColumnBase column in trend.Columns)
                                    column.ItemID = column.ItemID.Replace(hmi1.Name + ":", "CH" + hmi1.OPCNetChannel + "_Scada:");
                            }
                            else
                            if (trend is SelriVo.DataLogger.DDCTrend)
                            {
                                (trend as SelriVo.DataLogger.DDCTrend).DataItemID = (trend as SelriVo.DataLogger.DDCTrend).DataItemID.Replace(hmi1.Name + ":", "CH" + hmi1.OPCNetChannel + "_Scada:");
                                (trend as SelriVo.DataLogger.DDCTrend).BKWorkBufferItemID = (trend as SelriVo.DataLogger.DDCTrend).BKWorkBufferItemID.Replace(hmi1.Name + ":", "CH" + hmi1.OPCNetChannel + "_Scada:");
                                (trend as SelriVo.DataLogger.DDCTrend).ClearItemID = (trend as SelriVo.DataLogger.DDCTrend).ClearItemID.Replace(hmi1.Name + ":", "CH" + hmi1.OPCNetChannel + "_Scada:");
                            }
                        }
                    }
                }

                SelriVo.DataLogger.TrendsNamespace.Save(SelriVo.Designer.EditorHelper.CurrentProject.ProjectPath + "\\Exe\\Datalogger.xml", trendsNamespace1);
            }
            catch
            {}            
        }        
        
        /// <summary>
        /// Deletes the selected synoptic from the WPF project and, when present, from the SL
        /// project. It then removes the synoptic's tree node and closes any open synoptic window
        /// with the same name.
        /// </summary>
        private void m_mnuSupervisionRemoveSynoptic_Click(object sender, EventArgs e)
        {
            if (m_project.WPFProject == null) return;

            if (trwExplorer.SelectedNode is SynopticNode)
            {
                SelriVo.Designer.WPFSynoptic synoptic = trwExplorer.SelectedNode.Tag as SelriVo.Designer.WPFSynoptic;

                if (MessageBox.Show(string.Format(PLCSketch.Resources.ResStrings.QUESTION_DELETESYNOPTIC, synoptic.Name),
                          App.Resources.GetString("MESSAGE_CAPTION_DELETE"),
                                             MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    if (m_project.WPFProject != null)
                        m_project.WPFProject.RemoveSynoptic(synoptic.Name);
                    if (m_project.SLProject != null)
                        m_project.SLProject.RemoveSynoptic(synoptic.Name);

                    m_projectNode.TeleNode.SynopticNode.Nodes.Remove(trwExplorer.SelectedNode);

                    // Chiude il synottico, se aperto
                    foreach (Form child in MdiChildren)
                    {
                        // Open windows are matched by synoptic name, so every MDI child showing
                        // that synoptic is closed.
                        if (child is PLCSketch.UI.UISynoptic && (child as PLCSketch.UI.UISynoptic).Synoptic.Name == synoptic.Name)
                            child.Close();
                    }
                }
            }
        }

        /// <summary>
        /// The three properties handlers open the same project dialog, each starting on a different
        /// page.
        /// </summary>
        private void m_mnuSupervisionProperties_Click(object sender, EventArgs e)
        {
            ProjectPropertiesShow(PLCSketch.UI.UIProject.FirstWindow.TELE);
        }

        private void m_mnuProjectAreas_Click(object sender, EventArgs e)
        {
            ProjectPropertiesShow(PLCSketch.UI.UIProject.FirstWindow.AREAS);
        }

        private void m_mnuProjectProperties_Click(object sender, EventArgs e)
        {
            ProjectPropertiesShow(PLCSketch.UI.UIProject.FirstWindow.GENERAL);
        }

        /// <summary>
        /// Opens the project properties dialog at the given page. On OK, the revision label is
        /// refreshed. If the areas changed, the alarm, PLC and synoptic views are rebuilt and the
        /// new area list is sent to the property editor through the WPF call.
        /// </summary>
        private void ProjectPropertiesShow(PLCSketch.UI.UIProject.FirstWindow firstwindow)
        {
            PLCSketch.UI.UIProject projectProperties = new PLCSketch.UI.UIProject(m_project, firstwindow);
            if (projectProperties.ShowDialog(this) == DialogResult.OK)
            {
                stbRevision.Text = "Ver. " + m_project.Version();
                stbRevision.Text = "Ver. " + m_project.Version();
            
                if (projectProperties.AreaModified)
                {
                    RefillTeleAllarm();
                    RefillPLC();
                    RefillSynoptics();
                    WPF(() => App.MainForm.PropertyEditor.SetAreas(m_project.AreasConfiguration.GetAreasList()));
                }
            }
            
        }

        
        /// <summary>
        /// Creates a dashboard named "Dashboard {n}", with n the first number from 1 to 999 that no
        /// dashboard node uses, ignoring case. Names are checked against the tree nodes, not
        /// against the WPF project's Dashboards list.
        /// </summary>
        private void m_mnuSupervisionAddDashboard_Click(object sender, EventArgs e)
        {
            SelriVo.Serialization.Dashboard Dashboard1 = new SelriVo.Serialization.Dashboard();

            for (int i = 1; i < 1000; i++)
            {
                bool exists = false;

                Dashboard1.Name = "Dashboard " + i.ToString();

                foreach (DashboardNode node in m_projectNode.TeleNode.DashboardNode.Nodes)
                    if (((SelriVo.Serialization.Dashboard)node.Tag).Name.ToLower() == Dashboard1.Name.ToLower())
                    {
                        exists = true;
                        break;
                    }
                if (!exists) break;
            }

            // The dashboard is added to the model first, then as a selected, visible node in the
            // tree.
            App.CurrentProject.WPFProject.Dashboards.Add(Dashboard1);

            DashboardNode dashboardNode = new DashboardNode(Dashboard1);
            m_projectNode.TeleNode.DashboardNode.Nodes.Add(dashboardNode);
            dashboardNode.EnsureVisible();
            trwExplorer.SelectedNode = dashboardNode;
        }        

        /// <summary>
        /// After confirmation, removes the selected dashboard's node and the dashboard from the WPF
        /// project's Dashboards list.
        /// </summary>
        private void m_mnuSupervisionRemoveDashboard_Click(object sender, EventArgs e)
        {
            if (trwExplorer.SelectedNode is DashboardNode)
            {
                SelriVo.Serialization.Dashboard Dashboard1 = trwExplorer.SelectedNode.Tag as SelriVo.Serialization.Dashboard;

                if (MessageBox.Show(string.Format(PLCSketch.Resources.ResStrings.QUESTION_DELETEDASHBOARD, Dashboard1.Name),
                                       App.Resources.GetString("MESSAGE_CAPTION_DELETE"),
                                                           MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    trwExplorer.SelectedNode.Remove();
                    App.CurrentProject.WPFProject.Dashboards.Remove(Dashboard1);
                }
            }
        }

        #endregion
    }
}
