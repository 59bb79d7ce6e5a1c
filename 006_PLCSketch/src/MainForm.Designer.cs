using System;
using System.Drawing;
using System.Windows.Forms;
using RalroVio.Controls;

namespace PLCSketch
{
    // The main window's designer part (written from the MainForm files that use its controls): the
    // controls, their places (tool bars on top, explorer and library trees on the left, output,
    // activities, diagnostics, debug and block-properties pages at the bottom, the status strip)
    // and the main menu, whose items call the MainForm handlers nothing else wires.
    public partial class MainForm
    {
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            mnuMain = new MainMenu(components);
            btnDebugProject = new ToolBarButton();
            btnDebugResetAlarms = new ToolBarButton();
            btnDebugResetDiagnostic = new ToolBarButton();
            btnDiagnosticCPU = new ToolBarButton();
            btnDiagnosticSlave = new ToolBarButton();
            btnNewProject = new ToolBarButton();
            btnOpenProject = new ToolBarButton();
            btnPrintProject = new ToolBarButton();
            btnRebuild = new ToolBarButton();
            btnResetSlot = new ToolBarButton();
            btnSaveProject = new ToolBarButton();
            btnUpload = new ToolBarButton();
            help = new HelpProvider();
            lswADCs = new ListView();
            lswActivities = new ListView();
            lswAlarms = new ListView();
            lswDACs = new ListView();
            lswDIs = new ListView();
            lswDOs = new ListView();
            lswDiagnostic = new ListView();
            lswLogs = new ListView();
            lswOtherDiagnostic = new ListView();
            lswPropertyWatches = new ListView();
            lswWatches = new ListView();
            m_mnuDashboardExplorer = new ContextMenu();
            m_mnuExplorerProject = new ContextMenu();
            m_mnuHMIExplorer = new ContextMenu();
            m_mnuPLCExplorer = new ContextMenu();
            m_mnuPLCPrograms = new ContextMenu();
            m_mnuPanelExplorer = new ContextMenu();
            m_mnuPanelTouchExplorer = new ContextMenu();
            m_mnuProgram = new ContextMenu();
            m_mnuSupervisionExplorer = new ContextMenu();
            m_mnuUsersExplorer = new ContextMenu();
            mnuDACs = new ContextMenu();
            mnuDOs = new ContextMenu();
            mnuLibrary = new ContextMenu();
            mnu_AlarmsExplorer = new ContextMenu();
            mnu_Historians = new ContextMenu();
            mnu_SynopticZoom100 = new MenuItem();
            mnu_SynopticZoom150 = new MenuItem();
            mnu_SynopticZoom200 = new MenuItem();
            mnu_SynopticZoom50 = new MenuItem();
            mnu_SynopticZoom75 = new MenuItem();
            mnu_TrendsExplorer = new ContextMenu();
            panBottom = new Panel();
            panDashboardDesigner = new Panel();
            panDebug = new Panel();
            panHMIDesigner = new Panel();
            panLeft = new Panel();
            panLibrary = new Panel();
            panResources = new Panel();
            panTele = new Panel();
            panTop = new Panel();
            plcGraphDebug = new PLCSketch.UI.GraphPlc();
            splBottom = new Splitter();
            splitterCenter = new Splitter();
            splitterDX = new Splitter();
            stb = new StatusStrip();
            stbAction = new ToolStripStatusLabel();
            stbCom = new ToolStripStatusLabel();
            stbCoordinate = new ToolStripStatusLabel();
            stbMemory = new ToolStripStatusLabel();
            stbPLC = new ToolStripStatusLabel();
            stbProgress = new ToolStripProgressBar();
            stbRevision = new ToolStripStatusLabel();
            tab = new TabControl();
            tabActivities = new TabPage();
            tabAlarms = new TabPage();
            tabBlockProperties = new TabPage();
            tabDebug = new TabPage();
            tabDiagnostic = new TabPage();
            tabDownload = new TabPage();
            tabLogs = new TabPage();
            tabOutput = new TabPage();
            tlb = new ToolBar();
            tlbBringBack = new ToolBarButton();
            tlbBringFront = new ToolBarButton();
            tlbConnect = new ToolBarButton();
            tlbDebug = new ToolBar();
            tlbDesShowGrid = new ToolBarButton();
            tlbDesSnap = new ToolBarButton();
            tlbDrawGrid = new ToolBarButton();
            tlbDrawRunGrid = new ToolBarButton();
            tlbEUShow = new ToolBarButton();
            tlbFlipH = new ToolBarButton();
            tlbFlipV = new ToolBarButton();
            tlbGlobalVariables = new ToolBarButton();
            tlbInfo = new ToolBarButton();
            tlbLocalVariables = new ToolBarButton();
            tlbMove = new ToolBarButton();
            tlbPlay = new ToolBarButton();
            tlbProgram = new ToolBar();
            tlbReset = new ToolBarButton();
            tlbRotate180 = new ToolBarButton();
            tlbRotate90DX = new ToolBarButton();
            tlbRotate90SX = new ToolBarButton();
            tlbSepDebug = new ToolBarButton();
            tlbShowBorders = new ToolBarButton();
            tlbStep = new ToolBarButton();
            tlbStop = new ToolBarButton();
            tlbStopDebug = new ToolBarButton();
            tlbSynopticDesigner = new ToolBar();
            tltExplorer = new ToolBarButton();
            tltFavourites = new ToolBarButton();
            tltLibrary = new ToolBarButton();
            tltResources = new ToolBarButton();
            tltTele = new ToolBarButton();
            toolsBoards = new Panel();
            toolsBottomContainer = new SplitContainer();
            trwFavourites = new TreeView();
            trwLibrary = new TreeView();
            trwResources = new TreeView();
            trwTele = new TreeView();
            txtBoardIO = new ExTextBox();
            txtBoardName = new ExTextBox();
            txtOutput = new ExTextBox();
            trwExplorer = new TreeView();
            imlMenu = new ImageList(components);
            imlActivities = new ImageList(components);
            // The pictures of the menus and activities are not in the project: blank placeholders.
            for (int i = 0; i < 64; i++) { imlMenu.Images.Add(new Bitmap(16, 16)); imlActivities.Images.Add(new Bitmap(16, 16)); }
            SuspendLayout();
            btnDebugProject.ToolTipText = "Debug Project";
            btnNewProject.ToolTipText = "New Project";
            btnOpenProject.ToolTipText = "Open Project";
            btnPrintProject.ToolTipText = "Print Project";
            btnRebuild.ToolTipText = "Rebuild";
            btnSaveProject.ToolTipText = "Save Project";
            btnUpload.ToolTipText = "Upload";
            tlb.Buttons.AddRange(new ToolBarButton[] { btnDebugProject, btnNewProject, btnOpenProject, btnPrintProject, btnRebuild, btnSaveProject, btnUpload });
            tlb.ImageList = imlMenu;
            tlb.Appearance = ToolBarAppearance.Flat;
            tlb.Dock = DockStyle.Left;
            tlb.AutoSize = false;
            tlb.Width = 175;
            tlb.ButtonClick += new ToolBarButtonClickEventHandler(tlb_ButtonClick);
            tlbConnect.Style = ToolBarButtonStyle.ToggleButton;
            tlbConnect.ToolTipText = "Connect";
            tlbDrawGrid.Style = ToolBarButtonStyle.ToggleButton;
            tlbDrawGrid.ToolTipText = "Draw Grid";
            tlbDrawRunGrid.Style = ToolBarButtonStyle.ToggleButton;
            tlbDrawRunGrid.ToolTipText = "Draw Run Grid";
            tlbGlobalVariables.ToolTipText = "Global Variables";
            tlbInfo.Style = ToolBarButtonStyle.ToggleButton;
            tlbInfo.ToolTipText = "Info";
            tlbLocalVariables.ToolTipText = "Local Variables";
            tlbMove.Style = ToolBarButtonStyle.ToggleButton;
            tlbMove.ToolTipText = "Move";
            tlbProgram.Buttons.AddRange(new ToolBarButton[] { tlbConnect, tlbDrawGrid, tlbDrawRunGrid, tlbGlobalVariables, tlbInfo, tlbLocalVariables, tlbMove });
            tlbProgram.ImageList = imlMenu;
            tlbProgram.Appearance = ToolBarAppearance.Flat;
            tlbProgram.Dock = DockStyle.Left;
            tlbProgram.AutoSize = false;
            tlbProgram.Width = 175;
            tlbProgram.ButtonClick += new ToolBarButtonClickEventHandler(tlbProgram_ButtonClick);
            btnDebugResetAlarms.ToolTipText = "Debug Reset Alarms";
            btnDebugResetDiagnostic.ToolTipText = "Debug Reset Diagnostic";
            btnDiagnosticCPU.ToolTipText = "Diagnostic CPU";
            btnDiagnosticSlave.ToolTipText = "Diagnostic Slave";
            btnResetSlot.ToolTipText = "Reset Slot";
            tlbEUShow.Style = ToolBarButtonStyle.ToggleButton;
            tlbEUShow.ToolTipText = "EUShow";
            tlbPlay.ToolTipText = "Play";
            tlbReset.ToolTipText = "Reset";
            tlbSepDebug.Style = ToolBarButtonStyle.Separator;
            tlbSepDebug.ToolTipText = "Sep Debug";
            tlbStep.ToolTipText = "Step";
            tlbStop.ToolTipText = "Stop";
            tlbStopDebug.ToolTipText = "Stop Debug";
            tlbDebug.Buttons.AddRange(new ToolBarButton[] { btnDebugResetAlarms, btnDebugResetDiagnostic, btnDiagnosticCPU, btnDiagnosticSlave, btnResetSlot, tlbEUShow, tlbPlay, tlbReset, tlbSepDebug, tlbStep, tlbStop, tlbStopDebug });
            tlbDebug.ImageList = imlMenu;
            tlbDebug.Appearance = ToolBarAppearance.Flat;
            tlbDebug.Dock = DockStyle.Left;
            tlbDebug.AutoSize = false;
            tlbDebug.Width = 300;
            tlbDebug.ButtonClick += new ToolBarButtonClickEventHandler(tlbDebug_ButtonClick);
            // The debug bar's reset and diagnostic buttons have handlers of their own (MainForm.GraphDebug).
            tlbDebug.ButtonClick += delegate(object s, ToolBarButtonClickEventArgs e)
            {
                if (e.Button == tlbReset) btnReset_Click(s, e);
                else if (e.Button == btnResetSlot) btnResetSlot_Click(s, e);
                else if (e.Button == btnDiagnosticSlave) btnDiasnoticSlave_Click(s, e);
                else if (e.Button == btnDiagnosticCPU) btnDiagnosticCPU_Click(s, e);
            };
            tlbBringBack.ToolTipText = "Bring Back";
            tlbBringFront.ToolTipText = "Bring Front";
            tlbDesShowGrid.Style = ToolBarButtonStyle.ToggleButton;
            tlbDesShowGrid.ToolTipText = "Des Show Grid";
            tlbDesSnap.Style = ToolBarButtonStyle.ToggleButton;
            tlbDesSnap.ToolTipText = "Des Snap";
            tlbFlipH.ToolTipText = "Flip H";
            tlbFlipV.ToolTipText = "Flip V";
            tlbRotate180.ToolTipText = "Rotate180";
            tlbRotate90DX.ToolTipText = "Rotate90 DX";
            tlbRotate90SX.ToolTipText = "Rotate90 SX";
            tlbShowBorders.Style = ToolBarButtonStyle.ToggleButton;
            tlbShowBorders.ToolTipText = "Show Borders";
            tlbSynopticDesigner.Buttons.AddRange(new ToolBarButton[] { tlbBringBack, tlbBringFront, tlbDesShowGrid, tlbDesSnap, tlbFlipH, tlbFlipV, tlbRotate180, tlbRotate90DX, tlbRotate90SX, tlbShowBorders });
            tlbSynopticDesigner.ImageList = imlMenu;
            tlbSynopticDesigner.Appearance = ToolBarAppearance.Flat;
            tlbSynopticDesigner.Dock = DockStyle.Left;
            tlbSynopticDesigner.AutoSize = false;
            tlbSynopticDesigner.Width = 250;
            tlbSynopticDesigner.ButtonClick += new ToolBarButtonClickEventHandler(tlbSynopticDesigner_ButtonClick);
            panTop.Dock = DockStyle.Top;
            panTop.Height = 28;
            panTop.Controls.AddRange(new Control[] { tlbSynopticDesigner, tlbDebug, tlbProgram, tlb });
            stb.Items.AddRange(new ToolStripItem[] { stbAction, stbCom, stbCoordinate, stbMemory, stbPLC, stbProgress, stbRevision });
            stbAction.Spring = true;
            stbAction.TextAlign = ContentAlignment.MiddleLeft;
            txtOutput.Multiline = true;
            txtOutput.ScrollBars = ScrollBars.Both;
            txtOutput.ReadOnly = true;
            tabOutput.Text = "Output";
            txtOutput.Dock = DockStyle.Fill;
            tabOutput.Controls.Add(txtOutput);
            tabActivities.Text = "Activities";
            lswActivities.Dock = DockStyle.Fill;
            tabActivities.Controls.Add(lswActivities);
            tabLogs.Text = "Logs";
            lswLogs.Dock = DockStyle.Fill;
            tabLogs.Controls.Add(lswLogs);
            tabAlarms.Text = "Alarms";
            lswAlarms.Dock = DockStyle.Fill;
            tabAlarms.Controls.Add(lswAlarms);
            lswAlarms.ContextMenu = new ContextMenu(new MenuItem[] { new MenuItem("Reset Alarm", mnuResetAlarm_Click), new MenuItem("Reset All Alarms", mnuResetAllAlarms_Click) });
            tabDiagnostic.Text = "Diagnostic";
            lswOtherDiagnostic.Dock = DockStyle.Fill;
            tabDiagnostic.Controls.Add(lswOtherDiagnostic);
            lswDiagnostic.Dock = DockStyle.Fill;
            tabDiagnostic.Controls.Add(lswDiagnostic);
            tabDownload.Text = "Download";
            tabBlockProperties.Text = "Block Properties";
            tabDebug.Text = "Debug";
            toolsBottomContainer.Dock = DockStyle.Fill;
            tabDebug.Controls.Add(toolsBottomContainer);
            lswADCs.View = View.Details;
            lswADCs.FullRowSelect = true;
            lswActivities.View = View.Details;
            lswActivities.FullRowSelect = true;
            lswAlarms.View = View.Details;
            lswAlarms.FullRowSelect = true;
            lswDACs.View = View.Details;
            lswDACs.FullRowSelect = true;
            lswDIs.View = View.Details;
            lswDIs.FullRowSelect = true;
            lswDOs.View = View.Details;
            lswDOs.FullRowSelect = true;
            lswDiagnostic.View = View.Details;
            lswDiagnostic.FullRowSelect = true;
            lswLogs.View = View.Details;
            lswLogs.FullRowSelect = true;
            lswOtherDiagnostic.View = View.Details;
            lswOtherDiagnostic.FullRowSelect = true;
            lswPropertyWatches.View = View.Details;
            lswPropertyWatches.FullRowSelect = true;
            lswWatches.View = View.Details;
            lswWatches.FullRowSelect = true;
            lswDiagnostic.Dock = DockStyle.Left;
            lswDiagnostic.Width = 300;
            lswActivities.SmallImageList = imlActivities;
            foreach (ListView lv in new ListView[] { lswOtherDiagnostic, lswDiagnostic, lswActivities, lswLogs, lswAlarms })
            {
                lv.Columns.Add("", 200);
                lv.Columns.Add("", 300);
            }
            // The I/O lists show name, state, value, manual/automatic and remark (debug edits the value and manual cells,
            // found at the columns' own places: the four, side by side, show them unscrolled).
            foreach (ListView lv in new ListView[] { lswADCs, lswDACs, lswDIs, lswDOs })
                for (int i = 0; i < 5; i++) lv.Columns.Add("", new int[] { 50, 40, 40, 30, 100 }[i]);
            // The watch lists show name, remark, type, address, value, hex and EU (MainForm.DebugLists); debug edits the
            // value and hex cells, found at the columns' own places (MainForm.WatchEditing).
            foreach (ListView lv in new ListView[] { lswWatches, lswPropertyWatches })
                for (int i = 0; i < 7; i++) lv.Columns.Add(new string[] { "Name", "Remark", "Type", "Address", "Value", "Hex", "EU" }[i], new int[] { 50, 25, 25, 50, 45, 60, 40 }[i]);
            tab.Controls.AddRange(new Control[] { tabOutput, tabActivities });
            tab.Dock = DockStyle.Fill;
            panBottom.Controls.Add(tab);
            panBottom.Dock = DockStyle.Bottom;
            panBottom.Height = 180;
            splBottom.Dock = DockStyle.Bottom;
            toolsBottomContainer.Panel1.Controls.Add(plcGraphDebug);
            plcGraphDebug.Dock = DockStyle.Left;
            plcGraphDebug.Width = 140;
            // Beside the controller's picture (its CPU and four slots at scale 0.42, MainForm.Explorer) the watches, read while
            // this page shows (MainForm.ForcingAndRefill); under both the board picked in the picture (MainForm.GraphDebug). The block's
            // properties are watched on the Block Properties page, read while it shows.
            foreach (Control c in new Control[] { txtBoardName, txtBoardIO, lswWatches })
                toolsBottomContainer.Panel1.Controls.Add(c);
            txtBoardName.Dock = txtBoardIO.Dock = DockStyle.Bottom;
            txtBoardName.ReadOnly = txtBoardIO.ReadOnly = true;
            lswWatches.Dock = DockStyle.Fill;
            lswWatches.BringToFront();
            // Under Mono a list's own item area covers a control shown in it: the editors MainForm's constructor puts
            // in the lists, shown over a cell by a click (MainForm.WatchEditing/.OutputEditing), are put back on top of it as they show.
            EventHandler onTop = null;
            onTop = delegate(object s, EventArgs e)
            {
                Control c = (Control)s;
                ListView lv = c.Parent as ListView;
                if (!c.Visible || lv == null || !lv.IsHandleCreated) return;
                c.VisibleChanged -= onTop;
                lv.Controls.Remove(c);
                lv.Controls.Add(c);
                c.VisibleChanged += onTop;
            };
            foreach (ListView lv in new ListView[] { lswDACs, lswDOs, lswWatches, lswPropertyWatches })
                lv.ControlAdded += delegate(object s, ControlEventArgs e) { e.Control.VisibleChanged -= onTop; e.Control.VisibleChanged += onTop; };
            lswPropertyWatches.Dock = DockStyle.Fill;
            tabBlockProperties.Controls.Add(lswPropertyWatches);
            foreach (Control c in new Control[] { lswADCs, lswDACs, lswDIs, lswDOs })
                panDebug.Controls.Add(c);
            // The ADC, DAC, DI and DO lists side by side; a right click on an output opens its forcing menu (MainForm.ForcingAndRefill).
            lswADCs.Dock = DockStyle.Fill;
            lswDACs.Dock = lswDIs.Dock = lswDOs.Dock = DockStyle.Right;
            panDebug.Resize += delegate { lswDACs.Width = lswDIs.Width = lswDOs.Width = panDebug.Width / 4; };
            lswDOs.ContextMenu = mnuDOs;
            lswDACs.ContextMenu = mnuDACs;
            panDebug.Dock = DockStyle.Fill;
            toolsBottomContainer.Panel2.Controls.Add(panDebug);
            toolsBoards.Dock = DockStyle.Top;
            foreach (TreeView tv in new TreeView[] { trwExplorer, trwLibrary, trwResources, trwTele, trwFavourites })
            {
                tv.Dock = DockStyle.Fill;
                tv.ImageList = imlMenu;
                tv.HideSelection = false;
            }
            panLibrary.Controls.Add(trwLibrary);
            panResources.Controls.Add(trwResources);
            panTele.Controls.Add(trwTele);
            foreach (Panel p in new Panel[] { panLibrary, panResources, panTele, panHMIDesigner, panDashboardDesigner })
            {
                p.Dock = DockStyle.Bottom;
                p.Height = 120;
                panLeft.Controls.Add(p);
            }
            // The explorer on top, then the favourites; the library (or the supervision tree)
            // fills what the open window's panels leave (MainForm.Explorer docks it to fill).
            panLeft.Controls.Add(trwFavourites);
            panLeft.Controls.Add(new Splitter { Dock = DockStyle.Top });
            panLeft.Controls.Add(trwExplorer);
            trwExplorer.Dock = DockStyle.Top;
            trwExplorer.Height = 200;
            // Shown with the window: under Mono a tree that scrolls (ExpandAll) before the window is
            // on screen waits for ever on X11, as when Load opens the project named on the command line.
            trwExplorer.Visible = false;
            Shown += delegate { trwExplorer.Visible = true; };
            trwFavourites.Dock = DockStyle.Top;
            trwFavourites.Height = 80;
            panLeft.Dock = DockStyle.Left;
            panLeft.Width = 240;
            splitterDX.Dock = DockStyle.Left;
            splitterCenter.Dock = DockStyle.Left;
            help.HelpNamespace = "help.chm";
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(1024, 740);
            IsMdiContainer = true;
            KeyPreview = true;
            Text = Application.ProductName;
            Controls.AddRange(new Control[] { splitterDX, panLeft, splBottom, panBottom, panTop, stb });
            ResumeLayout(false);
            PerformLayout();
        }

        // The WPF editors of the HMI and dashboard designers (the toolboxes, the property editors and
        // their hosts), made where first used: WPF does not load under Mono, and the main window opens
        // without them. The icons' design mode, the synoptic editor built once in a host and the
        // toolbox libraries, which the start did, come with them.
        private void CreateDesigners()
        {
            if (m_propertyEditor != null) return;
            SelriVo.Icons.IconBase.DesignMode = true;
            System.Windows.Forms.Integration.ElementHost temp = new System.Windows.Forms.Integration.ElementHost();
            temp.Child = new SelriVo.Designer.SynopticEditor();
            temp.Dispose();
            System.Windows.Forms.Integration.ElementHost propertyEditorHost = new System.Windows.Forms.Integration.ElementHost();
            System.Windows.Forms.Integration.ElementHost toolboxHost = new System.Windows.Forms.Integration.ElementHost();
            SelriVo.Designer.Toolbox toolbox = new SelriVo.Designer.Toolbox();
            SelriVo.Designer.Dashboard.ToolboxDashboard dashboard = new SelriVo.Designer.Dashboard.ToolboxDashboard();
            SelriVo.Designer.Dashboard.PropertyWidgetEditor widgetproperties = new SelriVo.Designer.Dashboard.PropertyWidgetEditor();
            m_toolbox = toolbox;
            m_toolboxdashboard = dashboard;
            m_widgetpropertiesHosted = widgetproperties;
            m_propertyEditorHost = propertyEditorHost;
            m_toolboxHost = toolboxHost;
            m_propertyEditor = new SelriVo.Designer.PropertyEditor();
            propertyEditorHost.Dock = DockStyle.Fill;
            tabBlockProperties.Controls.Add(propertyEditorHost);
            panHMIDesigner.Controls.Add(toolboxHost);
            toolboxHost.Dock = DockStyle.Fill;
            toolboxHost.Child = toolbox;
            propertyEditorHost.Child = (SelriVo.Designer.PropertyEditor)m_propertyEditor;
            System.Windows.Forms.Integration.ElementHost dashboardHost = new System.Windows.Forms.Integration.ElementHost();
            dashboardHost.Dock = DockStyle.Fill;
            dashboardHost.Child = dashboard;
            panDashboardDesigner.Controls.Add(dashboardHost);
            System.Windows.Forms.Integration.ElementHost widgetHost = new System.Windows.Forms.Integration.ElementHost();
            widgetHost.Dock = DockStyle.Bottom;
            widgetHost.Height = 120;
            widgetHost.Child = widgetproperties;
            panDashboardDesigner.Controls.Add(widgetHost);
            dashboard.LoadLibrary();
            toolbox.LoadLibrary();
        }

        // Under Mono a maximized sheet bars the window with a copy of this menu (the sheet's icon first),
        // made when the sheet is first maximized: what ControlMenu showed, hid or enabled later stayed out
        // of it, this menu painted itself over the copy when a top item came or went, and the clicks went
        // to the copy. The copy takes this menu's items and state again (a top item that comes or goes
        // repaints it). Window's list of open sheets, which Mono keeps beside the items and fills when
        // the menu is painted, is off in both menus while the items are copied (else this menu's list
        // came along too): on again, each list is made anew from the sheets open (it had kept the sheets
        // cleared here out of the list, and threw when one of them closed).
        private void UpdateMaximizedMenu()
        {
            MainMenu bar = typeof(Form).GetProperty("ActiveMenu", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)?.GetValue(this, null) as MainMenu;
            if (bar == null || bar == mnuMain) return;
            for (int i = 0, first = bar.MenuItems.Count - mnuMain.MenuItems.Count; i < mnuMain.MenuItems.Count; i++)
            {
                bool list = mnuMain.MenuItems[i].MdiList;
                bar.MenuItems[first + i].Visible = mnuMain.MenuItems[i].Visible;
                bar.MenuItems[first + i].MdiList = mnuMain.MenuItems[i].MdiList = false;
                bar.MenuItems[first + i].MenuItems.Clear();
                bar.MenuItems[first + i].MergeMenu(mnuMain.MenuItems[i]);
                bar.MenuItems[first + i].MdiList = mnuMain.MenuItems[i].MdiList = list;
            }
        }

        private void CreateMainMenu()
        {
            GraphicMenuItem item;
            GraphicMenuItem menuFile = new GraphicMenuItem("File", null, SystemInformation.MenuFont);
            mnuMain.MenuItems.Add(menuFile);
            m_mnuNewProject = new GraphicMenuItem("New Project", null, SystemInformation.MenuFont);
            m_mnuNewProject.Click += new EventHandler(m_mnuNewProject_Click);
            menuFile.MenuItems.Add(m_mnuNewProject);
            m_mnuOpenProject = new GraphicMenuItem("Open Project", null, SystemInformation.MenuFont);
            m_mnuOpenProject.Click += new EventHandler(m_mnuOpenProject_Click);
            menuFile.MenuItems.Add(m_mnuOpenProject);
            m_mnuSaveProject = new GraphicMenuItem("Save Project", null, SystemInformation.MenuFont);
            m_mnuSaveProject.Click += new EventHandler(m_mnuSaveProject_Click);
            menuFile.MenuItems.Add(m_mnuSaveProject);
            m_mnuSaveAsProject = new GraphicMenuItem("Save As Project", null, SystemInformation.MenuFont);
            m_mnuSaveAsProject.Click += new EventHandler(m_mnuSaveAsProject_Click);
            menuFile.MenuItems.Add(m_mnuSaveAsProject);
            m_mnuCloseProject = new GraphicMenuItem("Close Project", null, SystemInformation.MenuFont);
            m_mnuCloseProject.Click += new EventHandler(m_mnuCloseProject_Click);
            menuFile.MenuItems.Add(m_mnuCloseProject);
            m_mnuPrintProject = new GraphicMenuItem("Print Project", null, SystemInformation.MenuFont);
            m_mnuPrintProject.Click += new EventHandler(m_mnuPrintProject_Click);
            menuFile.MenuItems.Add(m_mnuPrintProject);
            m_mnuProjectProperties = new GraphicMenuItem("Project Properties", null, SystemInformation.MenuFont);
            m_mnuProjectProperties.Click += new EventHandler(m_mnuProjectProperties_Click);
            menuFile.MenuItems.Add(m_mnuProjectProperties);
            m_mnuProjectAreas = new GraphicMenuItem("Project Areas", null, SystemInformation.MenuFont);
            m_mnuProjectAreas.Click += new EventHandler(m_mnuProjectAreas_Click);
            menuFile.MenuItems.Add(m_mnuProjectAreas);
            m_mnuGlobalVariables = new GraphicMenuItem("Global Variables", null, SystemInformation.MenuFont);
            m_mnuGlobalVariables.Click += new EventHandler(m_mnuGlobalVariables_Click);
            menuFile.MenuItems.Add(m_mnuGlobalVariables);
            m_mnuStructures = new GraphicMenuItem("Structures", null, SystemInformation.MenuFont);
            m_mnuStructures.Click += new EventHandler(m_mnuStructures_Click);
            menuFile.MenuItems.Add(m_mnuStructures);
            m_mnuSeparatorLastProjects = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            menuFile.MenuItems.Add(m_mnuSeparatorLastProjects);
            m_mnuLastProject1 = new GraphicMenuItem("", null, SystemInformation.MenuFont);
            m_mnuLastProject1.Click += new EventHandler(m_mnuLastProjects_Click);
            menuFile.MenuItems.Add(m_mnuLastProject1);
            m_mnuLastProject2 = new GraphicMenuItem("", null, SystemInformation.MenuFont);
            m_mnuLastProject2.Click += new EventHandler(m_mnuLastProjects_Click);
            menuFile.MenuItems.Add(m_mnuLastProject2);
            m_mnuLastProject3 = new GraphicMenuItem("", null, SystemInformation.MenuFont);
            m_mnuLastProject3.Click += new EventHandler(m_mnuLastProjects_Click);
            menuFile.MenuItems.Add(m_mnuLastProject3);
            m_mnuLastProject4 = new GraphicMenuItem("", null, SystemInformation.MenuFont);
            m_mnuLastProject4.Click += new EventHandler(m_mnuLastProjects_Click);
            menuFile.MenuItems.Add(m_mnuLastProject4);
            CheckLastProjects();   // the recent projects of the last session, before a project opens
            m_mnuExit = new GraphicMenuItem("Exit", null, SystemInformation.MenuFont);
            m_mnuExit.Click += new EventHandler(m_mnuExit_Click);
            menuFile.MenuItems.Add(m_mnuExit);
            m_mnuPLC = new GraphicMenuItem("PLC", null, SystemInformation.MenuFont);
            mnuMain.MenuItems.Add(m_mnuPLC);
            item = new GraphicMenuItem("Results Program Buffer", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuResultsProgramBuffer_Click);
            m_mnuPLC.MenuItems.Add(item);
            item = new GraphicMenuItem("Default Setpoint Buffer", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuDefaultSetpointBuffer_Click);
            m_mnuPLC.MenuItems.Add(item);
            item = new GraphicMenuItem("Results Field Buffer", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuResultsFieldBuffer_Click);
            m_mnuPLC.MenuItems.Add(item);
            m_mnuPLCLocalProgramVariables = new GraphicMenuItem("Local Program Variables", null, SystemInformation.MenuFont);
            m_mnuPLCLocalProgramVariables.Click += new EventHandler(m_mnuPLCLocalProgramVariables_Click);
            m_mnuPLC.MenuItems.Add(m_mnuPLCLocalProgramVariables);
            m_mnuPLCExchangeArea = new GraphicMenuItem("Exchange Area", null, SystemInformation.MenuFont);
            m_mnuPLCExchangeArea.Click += new EventHandler(m_mnuPLCExchangeArea_Click);
            m_mnuPLC.MenuItems.Add(m_mnuPLCExchangeArea);
            m_mnuPLCGlobalVariables = new GraphicMenuItem("Global Variables", null, SystemInformation.MenuFont);
            m_mnuPLCGlobalVariables.Click += new EventHandler(m_mnuPLCGlobalVariables_Click);
            m_mnuPLC.MenuItems.Add(m_mnuPLCGlobalVariables);
            item = new GraphicMenuItem("Run", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuPLCRun_Click);
            m_mnuPLC.MenuItems.Add(item);
            item = new GraphicMenuItem("Stop", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuPLCStop_Click);
            m_mnuPLC.MenuItems.Add(item);
            m_mnuPLCModifyCode = new GraphicMenuItem("Modify Code", null, SystemInformation.MenuFont);
            m_mnuPLCModifyCode.Click += new EventHandler(m_mnuPLCModifyCode_Click);
            m_mnuPLC.MenuItems.Add(m_mnuPLCModifyCode);
            m_mnuPLCModify = new GraphicMenuItem("Modify", null, SystemInformation.MenuFont);
            m_mnuPLCModify.Click += new EventHandler(m_mnuPLCModify_Click);
            m_mnuPLC.MenuItems.Add(m_mnuPLCModify);
            m_mnuPLCSetClock = new GraphicMenuItem("Set Clock", null, SystemInformation.MenuFont);
            m_mnuPLCSetClock.Click += new EventHandler(m_mnuPLCSetClock_Click);
            m_mnuPLC.MenuItems.Add(m_mnuPLCSetClock);
            m_mnuPLCExchangeVariables = new GraphicMenuItem("Exchange Variables", null, SystemInformation.MenuFont);
            m_mnuPLCExchangeVariables.Click += new EventHandler(m_mnuPLCExchangeVariables_Click);
            m_mnuPLC.MenuItems.Add(m_mnuPLCExchangeVariables);
            m_mnuPLCDebugActivate = new GraphicMenuItem("Debug Activate", null, SystemInformation.MenuFont);
            m_mnuPLCDebugActivate.Click += new EventHandler(m_mnuPLCDebugActivate_Click);
            m_mnuPLC.MenuItems.Add(m_mnuPLCDebugActivate);
            item = new GraphicMenuItem("ADC Boards", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuPLCADCBoards_Click);
            m_mnuPLC.MenuItems.Add(item);
            item = new GraphicMenuItem("DAC Boards", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuPLCDACBoards_Click);
            m_mnuPLC.MenuItems.Add(item);
            item = new GraphicMenuItem("DI Boards", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuPLCDIBoards_Click);
            m_mnuPLC.MenuItems.Add(item);
            item = new GraphicMenuItem("DO Boards", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuPLCDOBoards_Click);
            m_mnuPLC.MenuItems.Add(item);
            item = new GraphicMenuItem("Alarms", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuPLCAlarms_Click);
            m_mnuPLC.MenuItems.Add(item);
            item = new GraphicMenuItem("Reset Alarms", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuPLCResetAlarms_Click);
            m_mnuPLC.MenuItems.Add(item);
            m_mnuPLCDownloadFarmSettings = new GraphicMenuItem("Download Farm Settings", null, SystemInformation.MenuFont);
            m_mnuPLCDownloadFarmSettings.Click += new EventHandler(m_mnuPLCDownloadFarmSettings_Click);
            m_mnuPLC.MenuItems.Add(m_mnuPLCDownloadFarmSettings);
            m_mnuRebuild = new GraphicMenuItem("Rebuild", null, SystemInformation.MenuFont);
            m_mnuRebuild.Click += new EventHandler(m_mnuRebuild_Click);
            m_mnuPLC.MenuItems.Add(m_mnuRebuild);
            m_mnuPLCCompile = new GraphicMenuItem("Compile", null, SystemInformation.MenuFont);
            m_mnuPLCCompile.Click += new EventHandler(m_mnuPLCCompile_Click);
            m_mnuPLC.MenuItems.Add(m_mnuPLCCompile);
            m_mnuPLCImportProgram = new GraphicMenuItem("Import Program", null, SystemInformation.MenuFont);
            m_mnuPLCImportProgram.Click += new EventHandler(m_mnuPLCImportProgram_Click);
            m_mnuPLC.MenuItems.Add(m_mnuPLCImportProgram);
            m_mnuPLCAddProgram = new GraphicMenuItem("Add Program", null, SystemInformation.MenuFont);
            m_mnuPLCAddProgram.Click += new EventHandler(m_mnuPLCAddProgram_Click);
            m_mnuPLC.MenuItems.Add(m_mnuPLCAddProgram);
            m_mnuPLCCompilerSettings = new GraphicMenuItem("Compiler Settings", null, SystemInformation.MenuFont);
            m_mnuPLCCompilerSettings.Click += new EventHandler(m_mnuPLCCompilerSettings_Click);
            m_mnuPLC.MenuItems.Add(m_mnuPLCCompilerSettings);
            m_mnuPLCDownload = new GraphicMenuItem("Download", null, SystemInformation.MenuFont);
            m_mnuPLCDownload.Click += new EventHandler(m_mnuPLCDownload_Click);
            m_mnuPLC.MenuItems.Add(m_mnuPLCDownload);
            m_mnuUpload = new GraphicMenuItem("Upload", null, SystemInformation.MenuFont);
            m_mnuUpload.Click += new EventHandler(m_mnuUpload_Click);
            m_mnuPLC.MenuItems.Add(m_mnuUpload);
            m_mnuComSettings = new GraphicMenuItem("Com Settings", null, SystemInformation.MenuFont);
            m_mnuComSettings.Click += new EventHandler(m_mnuComSettings_Click);
            m_mnuPLC.MenuItems.Add(m_mnuComSettings);
            m_mnuSetComDefault = new GraphicMenuItem("Set Com Default", null, SystemInformation.MenuFont);
            m_mnuSetComDefault.Click += new EventHandler(m_mnuSetComDefault_Click);
            m_mnuPLC.MenuItems.Add(m_mnuSetComDefault);
            item = new GraphicMenuItem("Scheduling Result", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuSchedulingResult_Click);
            m_mnuPLC.MenuItems.Add(item);
            item = new GraphicMenuItem("Realloc XP Result", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuReallocXPResult_Click);
            m_mnuPLC.MenuItems.Add(item);
            item = new GraphicMenuItem("Results Configuration Buffer", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuResultsConfigurationBuffer_Click);
            m_mnuPLC.MenuItems.Add(item);
            item = new GraphicMenuItem("Check Download", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuPLCCheckDownload_Click);
            m_mnuPLC.MenuItems.Add(item);
            item = new GraphicMenuItem("Reset", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuPLCReset_Click);
            m_mnuPLC.MenuItems.Add(item);
            m_mnuPLCReboot = new GraphicMenuItem("Reboot", null, SystemInformation.MenuFont);
            m_mnuPLCReboot.Click += new EventHandler(m_mnuPLCReboot_Click);
            m_mnuPLC.MenuItems.Add(m_mnuPLCReboot);
            m_mnuPLCGetLog = new GraphicMenuItem("Get Log", null, SystemInformation.MenuFont);
            m_mnuPLCGetLog.Click += new EventHandler(m_mnuPLCGetLog_Click);
            m_mnuPLC.MenuItems.Add(m_mnuPLCGetLog);
            m_mnuPLCModbusMapping = new GraphicMenuItem("Modbus Mapping", null, SystemInformation.MenuFont);
            m_mnuPLCModbusMapping.Click += new EventHandler(m_mnuPLCModbusMapping_Click);
            m_mnuPLC.MenuItems.Add(m_mnuPLCModbusMapping);
            m_mnuPLCStopRuntime = new GraphicMenuItem("Stop Runtime", null, SystemInformation.MenuFont);
            m_mnuPLCStopRuntime.Click += new EventHandler(m_mnuPLCStopRuntime_Click);
            m_mnuPLC.MenuItems.Add(m_mnuPLCStopRuntime);
            item = new GraphicMenuItem("Reset Diagnostic", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuPLCResetDiagnostic_Click);
            m_mnuPLC.MenuItems.Add(item);
            m_mnuPLCCreateDefaultLinker = new GraphicMenuItem("Create Default Linker", null, SystemInformation.MenuFont);
            m_mnuPLCCreateDefaultLinker.Click += new EventHandler(m_mnuPLCCreateDefaultLinker_Click);
            m_mnuPLC.MenuItems.Add(m_mnuPLCCreateDefaultLinker);
            m_mnuPLCDACTune = new GraphicMenuItem("DAC Tune", null, SystemInformation.MenuFont);
            m_mnuPLCDACTune.Click += new EventHandler(m_mnuPLCDACTune_Click);
            m_mnuPLC.MenuItems.Add(m_mnuPLCDACTune);
            item = new GraphicMenuItem("ADC Tune", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuPLCADCTune_Click);
            m_mnuPLC.MenuItems.Add(item);
            m_mnuPLCComposer = new GraphicMenuItem("Composer", null, SystemInformation.MenuFont);
            m_mnuPLCComposer.Click += new EventHandler(m_mnuPLCComposer_Click);
            m_mnuPLC.MenuItems.Add(m_mnuPLCComposer);
            m_mnuDebug = new GraphicMenuItem("Debug", null, SystemInformation.MenuFont);
            mnuMain.MenuItems.Add(m_mnuDebug);
            m_mnuDebugActivate = new GraphicMenuItem("Debug Activate", null, SystemInformation.MenuFont);
            m_mnuDebugActivate.Click += new EventHandler(m_mnuDebugActivate_Click);
            m_mnuDebug.MenuItems.Add(m_mnuDebugActivate);
            m_mnuDebugDeactivate = new GraphicMenuItem("Debug Deactivate", null, SystemInformation.MenuFont);
            m_mnuDebugDeactivate.Click += new EventHandler(m_mnuDebugDeactivate_Click);
            m_mnuDebug.MenuItems.Add(m_mnuDebugDeactivate);
            m_mnuSupervision = new GraphicMenuItem("Supervision", null, SystemInformation.MenuFont);
            mnuMain.MenuItems.Add(m_mnuSupervision);
            item = new GraphicMenuItem("Move First Synoptic", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuSupervisionMoveFirstSynoptic_Click);
            m_mnuSupervision.MenuItems.Add(item);
            item = new GraphicMenuItem("Move Last Synoptic", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuSupervisionMoveLastSynoptic_Click);
            m_mnuSupervision.MenuItems.Add(item);
            m_mnuSupervisionAddSynoptic = new GraphicMenuItem("Add Synoptic", null, SystemInformation.MenuFont);
            m_mnuSupervisionAddSynoptic.Click += new EventHandler(m_mnuSupervisionAddSynoptic_Click);
            m_mnuSupervision.MenuItems.Add(m_mnuSupervisionAddSynoptic);
            item = new GraphicMenuItem("Calc Points", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuSupervisionCalcPoints_Click);
            m_mnuSupervision.MenuItems.Add(item);
            m_mnuSupervisionAddUser = new GraphicMenuItem("Add User", null, SystemInformation.MenuFont);
            m_mnuSupervisionAddUser.Click += new EventHandler(m_mnuSupervisionAddUser_Click);
            m_mnuSupervision.MenuItems.Add(m_mnuSupervisionAddUser);
            m_mnuSupervisionRemoveUser = new GraphicMenuItem("Remove User", null, SystemInformation.MenuFont);
            m_mnuSupervisionRemoveUser.Click += new EventHandler(m_mnuSupervisionRemoveUser_Click);
            m_mnuSupervision.MenuItems.Add(m_mnuSupervisionRemoveUser);
            item = new GraphicMenuItem("New Graph", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuNewGraph_Click);
            m_mnuSupervision.MenuItems.Add(item);
            item = new GraphicMenuItem("Add Historian Trend", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuSupervisionAddHistorianTrend_Click);
            m_mnuSupervision.MenuItems.Add(item);
            m_mnuSupervisionAddSQLViewTrend = new GraphicMenuItem("Add SQL View Trend", null, SystemInformation.MenuFont);
            m_mnuSupervisionAddSQLViewTrend.Click += new EventHandler(m_mnuSupervisionAddSQLViewTrend_Click);
            m_mnuSupervision.MenuItems.Add(m_mnuSupervisionAddSQLViewTrend);
            m_mnuSupervisionAddTrend = new GraphicMenuItem("Add Trend", null, SystemInformation.MenuFont);
            m_mnuSupervisionAddTrend.Click += new EventHandler(m_mnuSupervisionAddTrend_Click);
            m_mnuSupervision.MenuItems.Add(m_mnuSupervisionAddTrend);
            item = new GraphicMenuItem("Monitor", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuSupervisionMonitor_Click);
            m_mnuSupervision.MenuItems.Add(item);
            m_mnuSupervisionRemoveTrend = new GraphicMenuItem("Remove Trend", null, SystemInformation.MenuFont);
            m_mnuSupervisionRemoveTrend.Click += new EventHandler(m_mnuSupervisionRemoveTrend_Click);
            m_mnuSupervision.MenuItems.Add(m_mnuSupervisionRemoveTrend);
            m_mnuSupervisionRemoveHistorian = new GraphicMenuItem("Remove Historian", null, SystemInformation.MenuFont);
            m_mnuSupervisionRemoveHistorian.Click += new EventHandler(m_mnuSupervisionRemoveHistorian_Click);
            m_mnuSupervision.MenuItems.Add(m_mnuSupervisionRemoveHistorian);
            m_mnuSupervisionAddHistorian = new GraphicMenuItem("Add Historian", null, SystemInformation.MenuFont);
            m_mnuSupervisionAddHistorian.Click += new EventHandler(m_mnuSupervisionAddHistorian_Click);
            m_mnuSupervision.MenuItems.Add(m_mnuSupervisionAddHistorian);
            m_mnuSupervisionAddAlarm = new GraphicMenuItem("Add Alarm", null, SystemInformation.MenuFont);
            m_mnuSupervisionAddAlarm.Click += new EventHandler(m_mnuSupervisionAddAlarm_Click);
            m_mnuSupervision.MenuItems.Add(m_mnuSupervisionAddAlarm);
            m_mnuSupervisionRemoveAlarm = new GraphicMenuItem("Remove Alarm", null, SystemInformation.MenuFont);
            m_mnuSupervisionRemoveAlarm.Click += new EventHandler(m_mnuSupervisionRemoveAlarm_Click);
            m_mnuSupervision.MenuItems.Add(m_mnuSupervisionRemoveAlarm);
            item = new GraphicMenuItem("Compile Web", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuSupervisionCompileWeb_Click);
            m_mnuSupervision.MenuItems.Add(item);
            item = new GraphicMenuItem("Export Web", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuSupervisionExportWeb_Click);
            m_mnuSupervision.MenuItems.Add(item);
            item = new GraphicMenuItem("Export Local App", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuExportLocalApp_Click);
            m_mnuSupervision.MenuItems.Add(item);
            item = new GraphicMenuItem("Compiler And Run", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuSupervisionCompilerAndRun_Click);
            m_mnuSupervision.MenuItems.Add(item);
            item = new GraphicMenuItem("Run", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuSupervisionRun_Click);
            m_mnuSupervision.MenuItems.Add(item);
            m_mnuSupervisionRemoveSynoptic = new GraphicMenuItem("Remove Synoptic", null, SystemInformation.MenuFont);
            m_mnuSupervisionRemoveSynoptic.Click += new EventHandler(m_mnuSupervisionRemoveSynoptic_Click);
            m_mnuSupervision.MenuItems.Add(m_mnuSupervisionRemoveSynoptic);
            item = new GraphicMenuItem("Properties", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuSupervisionProperties_Click);
            m_mnuSupervision.MenuItems.Add(item);
            m_mnuSupervisionAddDashboard = new GraphicMenuItem("Add Dashboard", null, SystemInformation.MenuFont);
            m_mnuSupervisionAddDashboard.Click += new EventHandler(m_mnuSupervisionAddDashboard_Click);
            m_mnuSupervision.MenuItems.Add(m_mnuSupervisionAddDashboard);
            m_mnuSupervisionRemoveDashboard = new GraphicMenuItem("Remove Dashboard", null, SystemInformation.MenuFont);
            m_mnuSupervisionRemoveDashboard.Click += new EventHandler(m_mnuSupervisionRemoveDashboard_Click);
            m_mnuSupervision.MenuItems.Add(m_mnuSupervisionRemoveDashboard);
            m_mnuTools = new GraphicMenuItem("Tools", null, SystemInformation.MenuFont);
            mnuMain.MenuItems.Add(m_mnuTools);
            item = new GraphicMenuItem("Factory", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuFactory_Click);
            m_mnuTools.MenuItems.Add(item);
            item = new GraphicMenuItem("EU Load", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuToolsEULoad_Click);
            m_mnuTools.MenuItems.Add(item);
            item = new GraphicMenuItem("EU Create", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuToolsEUCreate_Click);
            m_mnuTools.MenuItems.Add(item);
            GraphicMenuItem menuHelp = new GraphicMenuItem("Help", null, SystemInformation.MenuFont);
            mnuMain.MenuItems.Add(menuHelp);
            item = new GraphicMenuItem("Guide", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuHelpGuide_Click);
            menuHelp.MenuItems.Add(item);
            item = new GraphicMenuItem("Index", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuHelpIndex_Click);
            menuHelp.MenuItems.Add(item);
            item = new GraphicMenuItem("About", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuHelpAbout_Click);
            menuHelp.MenuItems.Add(item);
            item = new GraphicMenuItem("Video Guide", null, SystemInformation.MenuFont);
            item.Click += new EventHandler(m_mnuVideoGuide_Click);
            menuHelp.MenuItems.Add(item);
            m_mnuWindow = new GraphicMenuItem("Window", null, SystemInformation.MenuFont);
            m_mnuWindow.MdiList = true;
            mnuMain.MenuItems.Add(m_mnuWindow);
            m_mnuCascade = new GraphicMenuItem("Cascade", null, SystemInformation.MenuFont);
            m_mnuCascade.Click += new EventHandler(m_mnuWindows_Click);
            m_mnuWindow.MenuItems.Add(m_mnuCascade);
            m_mnuTileHorizontal = new GraphicMenuItem("Tile Horizontal", null, SystemInformation.MenuFont);
            m_mnuTileHorizontal.Click += new EventHandler(m_mnuWindows_Click);
            m_mnuWindow.MenuItems.Add(m_mnuTileHorizontal);
            m_mnuTileVertical = new GraphicMenuItem("Tile Vertical", null, SystemInformation.MenuFont);
            m_mnuTileVertical.Click += new EventHandler(m_mnuWindows_Click);
            m_mnuWindow.MenuItems.Add(m_mnuTileVertical);
            m_mnuArrangeIcons = new GraphicMenuItem("Arrange Icons", null, SystemInformation.MenuFont);
            m_mnuArrangeIcons.Click += new EventHandler(m_mnuWindows_Click);
            m_mnuWindow.MenuItems.Add(m_mnuArrangeIcons);
            // The synoptic editor's zoom (MainForm.WindowsAndRunStop checks the one the active synoptic shows).
            GraphicMenuItem menuZoom = new GraphicMenuItem("Zoom", null, SystemInformation.MenuFont);
            m_mnuWindow.MenuItems.Add(menuZoom);
            MenuItem[] zooms = { mnu_SynopticZoom50, mnu_SynopticZoom75, mnu_SynopticZoom100, mnu_SynopticZoom150, mnu_SynopticZoom200 };
            string[] zoomTexts = { "50%", "75%", "100%", "150%", "200%" };
            for (int i = 0; i < zooms.Length; i++)
            {
                zooms[i].Text = zoomTexts[i];
                zooms[i].Click += new EventHandler(mnu_SynopticZoom_Click);
                menuZoom.MenuItems.Add(zooms[i]);
            }
            m_mnuBuild = new GraphicMenuItem("Build", null, SystemInformation.MenuFont);
            m_mnuPLCModbusMappingsep = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            m_mnuPLCSetMasterSep = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            m_mnuSupervisionAdd10TouchSynoptic = new GraphicMenuItem(PLCSketch.Resources.ResStrings.MENU_SUPERVISION_ADDTOUCH10SYNOPTIC, null, SystemInformation.MenuFont);
            m_mnuSupervisionAdd10TouchSynoptic.Click += new EventHandler(m_mnuSupervisionAddSynoptic_Click);
            m_mnuSupervisionAddTouchSynoptic = new GraphicMenuItem(PLCSketch.Resources.ResStrings.MENU_SUPERVISION_ADDTOUCHSYNOPTIC, null, SystemInformation.MenuFont);
            m_mnuSupervisionAddTouchSynoptic.Click += new EventHandler(m_mnuSupervisionAddSynoptic_Click);
            m_mnuSupervisionAddWidgetSynoptic = new GraphicMenuItem(PLCSketch.Resources.ResStrings.MENU_SUPERVISION_ADDWIDGETSYNOPTIC, null, SystemInformation.MenuFont);
            m_mnuSupervisionAddWidgetSynoptic.Click += new EventHandler(m_mnuSupervisionAddSynoptic_Click);
        }
    }
}
