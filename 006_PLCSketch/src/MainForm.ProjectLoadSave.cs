/*
 * Handles MainForm's menu and toolbar commands for supervision and hardware tasks: adding
 * synoptics and users to the open project and its explorer tree, opening login-protected factory
 * and calibration dialogs, filling the recent-project menu entries, and creating, opening, loading
 * and saving projects. Menu handlers change the project model through m_project and add a matching
 * node under m_projectNode in trwExplorer, then select that node. Toolbar buttons run the same
 * menu handlers through PerformClick. LoadProject compares a version number stored beside the
 * project file with the running assembly's version, loads the project and swaps it into the
 * Project property, then refills the PLC, synoptic and dashboard views. SaveProject writes the
 * project and then the programs of open editor windows.
 */
using System;
using System.Windows.Forms;
using System.IO;
using SelriVo.IO;
using System.Diagnostics;
using System.Reflection;
using DataLoggers;
using System.Collections;
using PLCSketch.UI;
using RalroVio.Controls;
using PLCSketch;
using RalroVio.Forms;

namespace PLCSketch
{
    public partial class MainForm : System.Windows.Forms.Form
    {
        #region ADD/DELETE SYNOPTIC


        /// <summary>
        /// Chooses the synoptic type from the clicked menu item's caption; a caption matching none
        /// of the three resource strings leaves type empty and reaches the final else branch. The
        /// synoptic is created in the WPF project. For every type except touch10, a synoptic of the
        /// same type is also added to the SL project when that project exists. Only the WPF
        /// synoptic gets a tree node.
        /// </summary>
        private void m_mnuSupervisionAddSynoptic_Click(object sender, System.EventArgs e)
        {
            string type = "";
            if ((sender as MenuItem).Text == PLCSketch.Resources.ResStrings.MENU_SUPERVISION_ADDTOUCHSYNOPTIC)
            {
                type = "touch";
            }
            else if ((sender as MenuItem).Text == PLCSketch.Resources.ResStrings.MENU_SUPERVISION_ADDWIDGETSYNOPTIC)
            {
                type = "widget";
            }
            else if ((sender as MenuItem).Text == PLCSketch.Resources.ResStrings.MENU_SUPERVISION_ADDTOUCH10SYNOPTIC)
            {
                type = "touch10";
            }
            // This check comes after the type is chosen, so with no WPF project the click changes
            // nothing, the SL project included.
            if (m_project.WPFProject == null)
            {
                return;
            }
            SelriVo.Designer.WPFSynoptic syn = null;
            if(type=="touch")
            {
                syn = m_project.WPFProject.AddNewSynoptic(PLCSketch.Resources.ResStrings.STRING_NEWSYNOPTICTOUCHNAME + "?", type);
                if (m_project.SLProject != null)
                {
                    m_project.SLProject.AddNewSynoptic(PLCSketch.Resources.ResStrings.STRING_NEWSYNOPTICNAME + "?", type);
                }
            }else if(type=="touch10"){
                syn = m_project.WPFProject.AddNewSynoptic(PLCSketch.Resources.ResStrings.STRING_NEWSYNOPTICTOUCHNAME + "?", type);
                //Nothing more to do
            }else if (type == "widget")
            {
                syn = m_project.WPFProject.AddNewSynoptic(PLCSketch.Resources.ResStrings.STRING_NEWSYNOPTICWIDGETNAME + "?", type);
                if (m_project.SLProject != null)
                {
                    m_project.SLProject.AddNewSynoptic(PLCSketch.Resources.ResStrings.STRING_NEWSYNOPTICNAME+"?", type);
                }
            }
            else
            {
               syn= m_project.WPFProject.AddNewSynoptic(PLCSketch.Resources.ResStrings.STRING_NEWSYNOPTICNAME + "?", type);
            
               if (m_project.SLProject != null)
               {
                   m_project.SLProject.AddNewSynoptic(PLCSketch.Resources.ResStrings.STRING_NEWSYNOPTICNAME + "?", type);
               }
            }

            // The new node goes under the tele node's synoptic folder, is scrolled into view and
            // is selected.
            if (syn != null)
            {
                SynopticNode sn = new SynopticNode(syn);
                m_projectNode.TeleNode.SynopticNode.Nodes.Add(sn);
                sn.EnsureVisible();
                trwExplorer.SelectedNode = sn;
            }
        }

        #endregion

        /// <summary>
        /// Closes only the MDI children that are synoptic windows; other editor windows stay open.
        /// </summary>
        internal void CloseChildWindows()
        {
            foreach (Form f in MdiChildren)
            {
                if (f is UISynoptic)
                {
                    f.Close();
                }
            }
        }

        /// <summary>
        /// The point count is the number of OPC items in the WPF project's configuration, or 0 when
        /// there is no WPF project. It is shown in an information box through the STRING_CALCPOINTS
        /// format.
        /// </summary>
        private void m_mnuSupervisionCalcPoints_Click(object sender, System.EventArgs e)
        {
            int points = 0;
            if (m_project.WPFProject != null)
            {
                points += m_project.WPFProject.OPCConfiguration.Items.Count;
            }
            MessageBox.Show(string.Format(PLCSketch.Resources.ResStrings.STRING_CALCPOINTS, points), "Modulo Sketch", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        #region ADD/REMOVE USER
        /// <summary>
        /// Builds a user with the default name, adds its node to the explorer tree first and then
        /// the user to the WPF project's user list, and selects the node.
        /// </summary>
        private void m_mnuSupervisionAddUser_Click(object sender, EventArgs e)
        {
            Scada.Server.Security.User u = new Scada.Server.Security.User();
            u.Name = PLCSketch.Resources.ResStrings.STRING_NEWUSER;
            // A new user gets access to all plants ("*"), both Administrator and User
            // categories, and the right to administer users.
            u.Plants.Add("*");
            u.Category = Scada.Server.Security.User.SecurityCategories.Administrator | Scada.Server.Security.User.SecurityCategories.User;
            u.CanCreateUsers = true;
            UserNode un = new UserNode(u);
            m_projectNode.TeleNode.UsersNode.Nodes.Add(un);
            m_project.WPFProject.UserConfiguration.Users.Add(u);
            un.EnsureVisible();
            trwExplorer.SelectedNode = un;
        }
        /// <summary>
        /// Acts only when the selected tree node is a user node, whose Tag carries the user object.
        /// After a Yes answer both the node and the configuration entry are removed, which keeps
        /// the tree and the user list in step.
        /// </summary>
        private void m_mnuSupervisionRemoveUser_Click(object sender, EventArgs e)
        {
            if (trwExplorer.SelectedNode is UserNode)
            {
                Scada.Server.Security.User u = trwExplorer.SelectedNode.Tag as Scada.Server.Security.User;
                if (MessageBox.Show(string.Format(PLCSketch.Resources.ResStrings.QUESTION_DELETEUSER, u.Name), PLCSketch.App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    trwExplorer.SelectedNode.Remove();
                    m_project.WPFProject.UserConfiguration.Users.Remove(u);
                }

            }
        }


        #endregion

        private void m_mnuHelpAbout_Click(object sender, System.EventArgs e)
        {
            UIAbout uiAbout = new UIAbout();
            uiAbout.ShowDialog();
        }

        /// <summary>
        /// Opens the video guide address with the system's default handler.
        /// </summary>
        private void m_mnuVideoGuide_Click(object sender, System.EventArgs e)
        {
            Process.Start("https://www.torroza.it/video");
        }

       

        /// <summary>
        /// Asks the current PLC to write its default linker file.
        /// </summary>
        private void m_mnuPLCCreateDefaultLinker_Click(object sender, System.EventArgs e)
        {
            this.GetCurrentPLC().CreateDefaultLinkerFile();
        }

        /// <summary>
        /// Factory tools open only when the login dialog returns OK and the entered username and
        /// password both equal the current PLC's advanced credentials. force_access is false here,
        /// so the login is always needed.
        /// </summary>
        private void m_mnuFactory_Click(object sender, System.EventArgs e)
        {
            bool force_access = false;
            PLC p = this.GetCurrentPLC();

            RalroVio.Forms.Login l = new Login();
            if (force_access || l.ShowDialog(this) == DialogResult.OK)
            {
                if (force_access ||(l.Password == p.AdvancedPassword && l.Username == p.AdvancedUsername))
                {
                    UIFactoryTools uift = new UIFactoryTools();
                    uift.ShowDialog(this);
                }
            }
        }

        /// <summary>
        /// Opens a date-time graph window as an MDI child and calls LoadGraph once the window has
        /// been shown.
        /// </summary>
        private void m_mnuNewGraph_Click(object sender, System.EventArgs e)
        {
            UIGraph g = new UIGraph(UIGraph.TimeTypes.DATETIME);
            g.MdiParent = this;
            g.Show();
            g.LoadGraph();
        }


        /// <summary>
        /// Fills the four recent-project menu items from App.LastProject slots 0 to 3. An item is
        /// visible only when its slot holds a non-empty path. Its caption is the path shortened to
        /// 100 characters by TruncFileName, and its Tag keeps the full path. The separator shows
        /// when at least one item is visible.
        /// </summary>
        private void CheckLastProjects()
        {
            //Gestione Ultimi progetti aperti
            m_mnuLastProject1.Visible = PLCSketch.App.LastProject(0) != "";
            m_mnuLastProject1.Text = TruncFileName(PLCSketch.App.LastProject(0), 100);
            m_mnuLastProject1.Tag = PLCSketch.App.LastProject(0);

            m_mnuLastProject2.Visible = PLCSketch.App.LastProject(1) != "";
            m_mnuLastProject2.Text = TruncFileName(PLCSketch.App.LastProject(1), 100);
            m_mnuLastProject2.Tag = PLCSketch.App.LastProject(1);

            m_mnuLastProject3.Visible = PLCSketch.App.LastProject(2) != "";
            m_mnuLastProject3.Text = TruncFileName(PLCSketch.App.LastProject(2), 100);
            m_mnuLastProject3.Tag = PLCSketch.App.LastProject(2);

            m_mnuLastProject4.Visible = PLCSketch.App.LastProject(3) != "";
            m_mnuLastProject4.Text = TruncFileName(PLCSketch.App.LastProject(3), 100);
            m_mnuLastProject4.Tag = PLCSketch.App.LastProject(3);

            m_mnuSeparatorLastProjects.Visible = m_mnuLastProject1.Visible || m_mnuLastProject2.Visible || m_mnuLastProject3.Visible || m_mnuLastProject4.Visible;
        }

        /// <summary>
        /// Keeps the first and last len/2 characters with four dots between them. With len 100 and
        /// a 130-character path, n is 50 and the result is 50 + 4 + 50 = 104 characters, so the
        /// output can be three or four characters longer than len. For an odd len such as 7, n is 3
        /// and the result has 3 + 4 + 3 = 10 characters.
        /// </summary>
        static string TruncFileName(string name, int len)
        {
            if (name.Length <= len)
                return name;
            int n = len / 2;
            return name.Substring(0, n) + "...." + name.Substring(name.Length - n, n);
        }

        /// <summary>
        /// Forwards each toolbar button to the menu item that does the same job, through
        /// PerformClick, so toolbar and menu run the same handler code. Buttons not listed here do
        /// nothing.
        /// </summary>
        private void tlb_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
        {
            if (e.Button == btnOpenProject)
            {
                m_mnuOpenProject.PerformClick();
            }
            if (e.Button == btnSaveProject)
            {
                m_mnuSaveProject.PerformClick();
            }
            if (e.Button == btnNewProject)
            {
                m_mnuNewProject.PerformClick();
            }
            if (e.Button == btnPrintProject)
            {
                m_mnuPrintProject.PerformClick();
            }
            if (e.Button == btnDebugProject)
            {
                m_mnuDebugActivate.PerformClick();
            }
            if(e.Button == btnRebuild)
            {
                m_mnuRebuild.PerformClick();
            }
            if (e.Button == btnUpload)
            {
                m_mnuUpload.PerformClick();
            }
        }

        /// <summary>
        /// When the create dialog returns OK, the current project is cleared before the dialog's
        /// project is assigned. Each PLC of the new project then gets a node under the project
        /// node, and the project is saved at once.
        /// </summary>
        private void m_mnuNewProject_Click(object sender, System.EventArgs e)
        {
            CreateProjectForm cpf = new CreateProjectForm();
            if(cpf.ShowDialog() == DialogResult.OK)
            {
                if(this.Project != null)
                    this.Project = null;
                this.Project = cpf.Project;
                
                foreach(PLC p in Project.PLCs)
                {
                    InsertPLCNode(p, m_projectNode);
                }
                SaveProject();
            }
        }

        /// <summary>
        /// The DAC calibration dialog needs the same login as factory tools. It is given the PLC's
        /// first board cast to SmartBoard, which is null when that board is of another type.
        /// </summary>
        private void m_mnuPLCDACTune_Click(object sender, System.EventArgs e)
        {
            //tarat db
            bool force_access = false;
            PLC p = this.GetCurrentPLC();
            RalroVio.Forms.Login l = new Login();

            if (force_access || l.ShowDialog(this) == DialogResult.OK)
            {
                if (force_access || (l.Password == p.AdvancedPassword && l.Username == p.AdvancedUsername))
                {
                    UITuneCompactDACs t = new UITuneCompactDACs(p,p.Boards.boardslist[0] as SmartBoard);
                    t.ShowDialog(this);
                }
            }

          
        }

        /// <summary>
        /// After the same credential check, chooses the ADC calibration dialog by PLC type.
        /// Stand-alone and DDCCompact PLCs get a list of per-ADC settings plus their first board,
        /// and any other PLC gets the single-argument dialog.
        /// </summary>
        private void m_mnuPLCADCTune_Click(object sender, System.EventArgs e)
        {
            //Tarature
            PLC p = this.GetCurrentPLC();
            RalroVio.Forms.Login l = new Login();
            bool force_access = false;
            
            if (force_access ||l.ShowDialog(this) == DialogResult.OK)
            {
                if (force_access ||(l.Password == p.AdvancedPassword && l.Username == p.AdvancedUsername))
                {
                    if (p is PLCSketch.StandAlonePLC)
                    {
                        //StandAlone
                        ArrayList ADCSettings = new ArrayList();
                        // Copies settings by position, one for each ADC in p.Boards.ADCs, so
                        // ADCsSettings must hold at least as many entries as there are ADCs. For
                        // example, three ADCs copy entries 0, 1 and 2.
                        int i = 0;
                        foreach (ADC adc in p.Boards.ADCs)
                        {
                            ADCSettings.Add(p.Settings.ADCsSettings[i]);
                            ++i;
                        }

                        UITuneADCs t = new UITuneADCs(p, ADCSettings, p.Boards.boardslist[0] as ADCBoard,false);
                        t.ShowDialog(this);

                    }
                    else if (p is DDCCompact)
                    {
                        // Copies settings by position in the same way as the stand-alone branch.
                        // This branch differs only in passing the first board as a SmartBoard to
                        // the compact dialog.
                        ArrayList ADCSettings = new ArrayList();
                        int i = 0;
                        foreach (ADC adc in p.Boards.ADCs)
                        {
                            ADCSettings.Add(p.Settings.ADCsSettings[i]);
                            ++i;
                        }

                        UITuneCompactADCs t = new UITuneCompactADCs(p, ADCSettings, p.Boards.boardslist[0] as SmartBoard, false); 
                        t.ShowDialog(this);

                    }
                    else
                    {
                        UITuneADCs a = new UITuneADCs(p);
                        a.ShowDialog(this);
                    }
                }
            }
        }

        /// <summary>
        /// Does nothing in debug mode and returns early for stand-alone PLCs. Otherwise the debug
        /// graph is detached from its PLC and repainted before the composer dialog opens, and
        /// SetDebugPlc attaches the PLC again after the dialog closes. LoadResources runs in every
        /// other case, including when no PLC is current.
        /// </summary>
        private void m_mnuPLCComposer_Click(object sender, System.EventArgs e)
        {
            if (DebugMode)
                return;
            PLC p = this.GetCurrentPLC();
            if (p is PLCSketch.StandAlonePLC)
            {
                return;
            }
            else if(p !=null)
            {
                this.plcGraphDebug.Plc = null;
                this.plcGraphDebug.Refresh();
                // The first matching type chooses the composer. A DDCCompact opens a composer only
                // when it is Expandable; a non-expandable DDCCompact opens no dialog, yet the PLC
                // is still attached again below.
                if (p is DDCX)
                {
                    UIPLCComposerDDCX ci = new UIPLCComposerDDCX(p as DDCX);
                    ci.ShowDialog(this);
                }
                else if (p is DDCWce)
                {
                    UIPLCComposerWce cci = new UIPLCComposerWce(p as DDCWce);
                    cci.ShowDialog(this);
                }
                else if(p is DDCCompact && (p as DDCCompact).Expandable)
                {
                    UIPLCComposerDDCCompact cci = new UIPLCComposerDDCCompact(p as DDCCompact);
                    cci.ShowDialog(this);
                }
                else if(!(p is DDCCompact))
                {
                    UIPLCComposer c = new UIPLCComposer(p);
                    c.ShowDialog(this);
                }
                this.SetDebugPlc(p);
            }

            this.LoadResources();
        }

        


            /// <summary>
            /// Starts the file dialog in the last used folder when one is remembered, loads the
            /// chosen file and then stores its folder as LastOpenPath. LoadProject reports its own
            /// errors, so the folder is remembered even when the load fails.
            /// </summary>
            private void m_mnuOpenProject_Click(object sender, System.EventArgs e)
        {
            //Leggi progetto
            OpenFileDialog o = new OpenFileDialog();
            o.Title = PLCSketch.App.Resources.GetString("STRING_OPENPROJECT");
            o.Filter = PLCSketch.App.Resources.GetString("STRING_PROJECTFILTER");
            if (PLCSketch.App.LastOpenPath != null)
            {
                o.InitialDirectory = PLCSketch.App.LastOpenPath;
            }
            if (o.ShowDialog() == DialogResult.OK)
            {
                
                LoadProject(o.FileName);
                PLCSketch.App.LastOpenPath = System.IO.Path.GetDirectoryName(o.FileName);
            }
        }
               


        /// <summary>
        /// Saves the project model, then saves the program of each open FBD editor window, skipping
        /// windows that are editing a sub-diagram. The cursor is reset on both success and failure.
        /// Any exception is shown with its message and is not rethrown.
        /// </summary>
        public void SaveProject()
        {
            if (this.Project != null)
            {
                try
                {
                    this.Cursor = Cursors.WaitCursor;
                    PLCSketch.Project.Save(this.Project);
                    foreach (Form f in MdiChildren)
                    {
                        if (f is UIFBDProgram)
                        {
                            if (!(f as UIFBDProgram).m_editSubDiagram)
                                SaveProgram((f as UIFBDProgram).Program);
                        }
                    }
                    this.Cursor = Cursors.Arrow;
                }
                catch (System.Exception ex)
                {
                    this.Cursor = Cursors.Arrow;
                    MessageBox.Show(string.Format(PLCSketch.App.Resources.GetString("MESSAGE_CANNOTSAVEPROJECT"), ex.Message), PLCSketch.App.Resources.GetString("MESSAGE_CAPTION_SAVE"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
        }

        /// <summary>
        /// Writes only the project model, with no cursor change and no saving of open program
        /// editors. Errors are shown in the same way as in SaveProject.
        /// </summary>
        void SaveOnlyProject()
        {
            if (this.Project != null)
            {
                try
                {
                    PLCSketch.Project.Save(this.Project);
                }
                catch (System.Exception ex)
                {

                    MessageBox.Show(string.Format(PLCSketch.App.Resources.GetString("MESSAGE_CANNOTSAVEPROJECT"), ex.Message), PLCSketch.App.Resources.GetString("MESSAGE_CAPTION_SAVE"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
        }

        /// <summary>
        /// Loads only when no project is open or the path differs from the open project's file;
        /// asking for the file that is already open just resets the cursor. Application.DoEvents
        /// lets the wait cursor and pending UI work appear before the slow load starts.
        /// </summary>
        public void LoadProject(string filename)
        {
            bool askbackup = false;
            this.Cursor = Cursors.WaitCursor;
            Application.DoEvents();
            if (this.Project == null || filename != this.Project.FileName)
            {

                try
                {
                    
                    //Leggo il numero della versione del progetto
                    StreamReader sr = null;
                    // 5000000 is kept when version.xml is missing or its first line does not parse
                    // as an integer. The assembly version is encoded the same way, as Major *
                    // 1000000 + Minor * 100000, so version 5.2 gives 5200000.
                    int projectversion = 5000000;
                    Version v = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version;
                    int assemblyversion = v.Major * 1000000 + v.Minor * 100000;
                    try
                    {
                        
                        
                        // version.xml is read from the folder that holds the project file. Any
                        // failure is swallowed here, so the default number stays in place.
                        sr = new StreamReader(System.IO.Path.GetDirectoryName(filename) + "\\version.xml");
                        projectversion = int.Parse(sr.ReadLine());
                        
                    }
                    catch
                    {
                        
                    }
                    finally
                    {
                        if (sr != null)
                        {
                            sr.Close();
                        }
                    }

                    // The prompt shows the stored number's first and second digits as major.minor,
                    // so 4100000 appears as 4.1. Declining an older project returns without
                    // loading it. Accepting sets askbackup, so a backup is made once the project
                    // is loaded.
                    if (projectversion < assemblyversion)
                    {
                        this.Cursor = Cursors.Arrow;
                        if (MessageBox.Show(string.Format(PLCSketch.Resources.ResStrings.QUESTION_PROJECT_PREVIOUSVERSION, projectversion.ToString().Substring(0, 1) + "." + projectversion.ToString().Substring(1, 1), v.Major.ToString() + "." + v.Minor.ToString()), PLCSketch.Resources.ResStrings.CAPTION_PREVIOUSVERSION, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                        {
                            return;
                        }
                        else
                        {
                            askbackup = true;
                        }
                    }
                    else if (projectversion > assemblyversion)
                    {
                        this.Cursor = Cursors.Arrow;
                        if (MessageBox.Show(string.Format(PLCSketch.Resources.ResStrings.QUESTION_PROJECT_NEXTVERSION, projectversion.ToString().Substring(0, 1) + "." + projectversion.ToString().Substring(1, 1), v.Major.ToString() + "." + v.Minor.ToString()), PLCSketch.Resources.ResStrings.CAPTION_PREVIOUSVERSION, MessageBoxButtons.OK, MessageBoxIcon.Question) == DialogResult.No)
                        {
                            return;
                        }
                        else
                        {
                            askbackup = true;
                        }
                    }
                    // Project.Load fills newProject through the out parameter. The current project
                    // is cleared only after that call returns, so a load that throws leaves the
                    // open project in place.
                    Project newProject;
                    PLCSketch.Project.Load(filename, out newProject);
                    this.Project = null;

                    // A WPF project without users gets a default user, so the loaded project does
                    // not start with an empty user list.
                    if(newProject.WPFProject != null && newProject.WPFProject.UserConfiguration.Users.Count == 0)
                    {
                        newProject.WPFProject.UserConfiguration.CreateDefaultUser();
                    }

                    Application.DoEvents();
                    // The new project becomes this form's Project and is also handed to the
                    // designer's EditorHelper. This happens before the backup and before the fills
                    // that rebuild the PLC, synoptic and dashboard views.
                    this.Project = newProject;
                    SelriVo.Designer.EditorHelper.ModuloSketchProject = newProject;
                    Application.DoEvents();
                   
                    // A backup is made only after the user has accepted a version mismatch.
                    if(askbackup)
                        this.Project.CreateBackup();
                    
                    FillPLC();
                    FillSynoptics();
                    FillDashboard();

                }
                catch (FileNotFoundException)
                {
                    // A missing file or folder gets the not-exists message. Every other exception
                    // from the version prompt, the load or the fills is reported as a bad file.
                    MessageBox.Show(PLCSketch.App.Resources.GetString("MESSAGE_CANNOTLOADPROJECT_NOTEXISTS"), PLCSketch.App.Resources.GetString("MESSAGE_CAPTION_SAVE"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                catch (DirectoryNotFoundException)
                {
                    MessageBox.Show(PLCSketch.App.Resources.GetString("MESSAGE_CANNOTLOADPROJECT_NOTEXISTS"), PLCSketch.App.Resources.GetString("MESSAGE_CAPTION_SAVE"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                catch
                {
                    MessageBox.Show(PLCSketch.App.Resources.GetString("MESSAGE_CANNOTLOADPROJECT_BADFILE"), PLCSketch.App.Resources.GetString("MESSAGE_CAPTION_SAVE"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                }

            }
            // Reached after a completed load, after a caught error, or when the file was already
            // open. It restores the cursor and repaints the status bar.
            this.Cursor = Cursors.Arrow;
            this.stb.Update();
        }
    

    }
}
