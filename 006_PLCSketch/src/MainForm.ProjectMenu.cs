/*
 * Fills a series of menus that already exist on the form, one for each kind of project item (the
 * project, a PLC, dashboards, synoptics, users, alarms, trends, historians, the program list, a
 * program, HMI items, panels and touch panels), with the entries the user can pick. A single
 * method does all the work in one pass. For each entry it either builds a new GraphicMenuItem from
 * a caption, an optional image from imlMenu and the system menu font, or adds a CloneMenu copy of
 * an item that already exists elsewhere on the form. Every item it builds gets the same pair of
 * background colors. Click handlers are wired to MainForm methods, and the order of the Add calls
 * is the order in which the entries appear.
 */
using System;
using System.Drawing.Drawing2D;
using System.Management;
using System.Text;
using System.Windows.Forms;
using System.Drawing;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using System.Data;
using PLCSketch.Resources;
using SelriVo.Runtime;
using SelriVo.IO;
using RalroVio.Controls;
using SelriVo.Historian;
using System.Data.Common;

namespace PLCSketch
{
    public partial class MainForm : System.Windows.Forms.Form
    {
        #region Menu Creation

        /// <summary>
        /// This method can only run once the target menus, every item passed to CloneMenu and
        /// imlMenu exist; a null one throws NullReferenceException the first time it is used.
        /// Nothing clears the target menus beforehand, so a second call appends a second full set
        /// of entries, each with a new handler subscription. Entries that need to be reached after
        /// this method are stored in fields. Separators and most clones stay unnamed and can only
        /// be found again through their parent's MenuItems collection.
        /// </summary>
        private void CreateProjectMenu()
        {
            //get colors for menu
            Color backLeft = Color.FromArgb(230, 230, 230);
            // Each GraphicMenuItem built below receives backLeft as BackgroudColorLeft and
            // backRight as BackgroudColorRight, so editing these two values restyles all of them
            // at once. The entries added through CloneMenu are not touched by these assignments.
            Color backRight = Color.White;

            //
            // Add menu
            //
            this.m_mnuAddPLC = new GraphicMenuItem(App.Resources.GetString("MENU_PROJECT_ADDPLC"), this.imlMenu.Images[4], SystemInformation.MenuFont);
            this.m_mnuAddPLC.BackgroudColorLeft = backLeft;
            this.m_mnuAddPLC.BackgroudColorRight = backRight;
            // The handler is subscribed only on items built in this method. The CloneMenu entries
            // below get no subscription here, so any Click behavior they have comes along with the
            // copy from their source item.
            this.m_mnuAddPLC.Click += new System.EventHandler(this.m_mnuAddPLC_Click);
            // MenuItems.Add appends, so the order of calls fixes the project menu's layout: add
            // PLC, separator, import, separator, rebuild, properties, separator, upload. Inserting
            // an entry means placing its Add call at the matching point in this sequence.
            m_mnuExplorerProject.MenuItems.Add(m_mnuAddPLC);

            //
            // Separator Menu
            //
            GraphicMenuItem mnuSeparatorAddPLC = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            // A caption of "-" makes a WinForms menu item draw as a separator line. Each separator
            // is a new instance because a menu item belongs to only one parent menu, so one
            // separator object cannot be shared between positions or menus.
            mnuSeparatorAddPLC.BackgroudColorLeft = backLeft;
            mnuSeparatorAddPLC.BackgroudColorRight = backRight;
            m_mnuExplorerProject.MenuItems.Add(mnuSeparatorAddPLC);

            //
            // Import menu
            //
            this.m_mnuImportPLC = new GraphicMenuItem(App.Resources.GetString("MENU_PROJECT_IMPORTPLC"), null, SystemInformation.MenuFont);
            // Import is built with a null image, like every text-only entry in this method. Only
            // some entries take a picture from imlMenu.
            this.m_mnuImportPLC.BackgroudColorLeft = backLeft;
            this.m_mnuImportPLC.BackgroudColorRight = backRight;
            this.m_mnuImportPLC.Click += new System.EventHandler(this.m_mnuImportPLC_Click);
            m_mnuExplorerProject.MenuItems.Add(m_mnuImportPLC);

            //
            // Separator Menu
            //
            GraphicMenuItem mnuSeparatorOpen= new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            mnuSeparatorOpen.BackgroudColorLeft = backLeft;
            mnuSeparatorOpen.BackgroudColorRight = backRight;
            m_mnuExplorerProject.MenuItems.Add(mnuSeparatorOpen);

            //
            // Rebuild menu
            //
            m_mnuExplorerProject.MenuItems.Add(m_mnuRebuild.CloneMenu());


            //
            // Properties menu
            //
            m_mnuExplorerProject.MenuItems.Add(m_mnuProjectProperties.CloneMenu());

            //
            // Separator Menu
            //
            GraphicMenuItem mnuSeparatorPrint = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            mnuSeparatorPrint.BackgroudColorLeft = backLeft;
            mnuSeparatorPrint.BackgroudColorRight = backRight;
            m_mnuExplorerProject.MenuItems.Add(mnuSeparatorPrint);

            //
            // Upload menu
            //
            m_mnuExplorerProject.MenuItems.Add(m_mnuUpload.CloneMenu());

            //
            // PLC
            //
            m_mnuPLCExplorer.MenuItems.Add(m_mnuPLCGlobalVariables.CloneMenu());

            // m_mnuPLCAddProgram is cloned here and cloned again for the program-list menu further
            // down. Each CloneMenu call gives a separate copy. A MenuItem has a single parent, so
            // adding the original item would pull it out of the menu it already belongs to.
            m_mnuPLCExplorer.MenuItems.Add(m_mnuPLCAddProgram.CloneMenu());

            //
            // Separator Menu
            //
            GraphicMenuItem mnuPLCSeparatorSimulation = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            // This separator sets the authoring entries (global variables, add program) apart from
            // the compile, download and debug clones that follow.
            mnuPLCSeparatorSimulation.BackgroudColorLeft = backLeft;
            mnuPLCSeparatorSimulation.BackgroudColorRight = backRight;
            m_mnuPLCExplorer.MenuItems.Add(mnuPLCSeparatorSimulation);


            m_mnuPLCExplorer.MenuItems.Add(m_mnuPLCCompile.CloneMenu());
            m_mnuPLCExplorer.MenuItems.Add(m_mnuPLCDownload.CloneMenu());

            // The debug entry is the last of the three build-related clones. It is placed before
            // the separator that opens the master section.
            m_mnuPLCExplorer.MenuItems.Add(m_mnuPLCDebugActivate.CloneMenu());

            //
            // Separator Menu
            //
            GraphicMenuItem mnuPLCSeparatorMaster = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            mnuPLCSeparatorMaster.BackgroudColorLeft = backLeft;
            mnuPLCSeparatorMaster.BackgroudColorRight = backRight;
            m_mnuPLCExplorer.MenuItems.Add(mnuPLCSeparatorMaster);
            // The field keeps this first separator so it stays reachable together with
            // m_mnuPLCSetMaster after the method returns. The local variable is then reused for a
            // new separator after Set Master, so the field refers only to the one in front of it.
            m_mnuPLCSetMasterSep = mnuPLCSeparatorMaster;

            // Images[31] is the highest image index used in this method, so imlMenu must hold at
            // least 32 images; otherwise the indexer throws ArgumentOutOfRangeException while the
            // menus are being built.
            m_mnuPLCSetMaster = new GraphicMenuItem(App.Resources.GetString("MENU_PLC_SETMASTER"), this.imlMenu.Images[31], SystemInformation.MenuFont);
            m_mnuPLCSetMaster.BackgroudColorLeft = backLeft;
            m_mnuPLCSetMaster.BackgroudColorRight = backRight;
            m_mnuPLCExplorer.MenuItems.Add(m_mnuPLCSetMaster);
            // Here the handler is attached after the item is added, while some entries below
            // subscribe first. Either order works, because no click can arrive while this method
            // is still running.
            this.m_mnuPLCSetMaster.Click += new System.EventHandler(this.m_mnuPLCSetMaster_Click);

            //
            // Separator Menu
            //
            mnuPLCSeparatorMaster = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            mnuPLCSeparatorMaster.BackgroudColorLeft = backLeft;
            mnuPLCSeparatorMaster.BackgroudColorRight = backRight;
            m_mnuPLCExplorer.MenuItems.Add(mnuPLCSeparatorMaster);

            m_mnuPLCExplorer.MenuItems.Add(m_mnuPLCModify.CloneMenu());
            // Unlike the clones around it, this copy is kept in a field, m_mnuPLCComposer2, so it
            // can be reached directly later. The source m_mnuPLCComposer remains a separate item
            // in its own menu.
            m_mnuPLCComposer2 = m_mnuPLCComposer.CloneMenu();
            m_mnuPLCExplorer.MenuItems.Add(this.m_mnuPLCComposer2);
            m_mnuPLCExplorer.MenuItems.Add(m_mnuPLCModifyCode.CloneMenu());

            //
            // Separator Menu
            //
            GraphicMenuItem mnuPLCSeparatorModify = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            mnuPLCSeparatorModify.BackgroudColorLeft = backLeft;
            mnuPLCSeparatorModify.BackgroudColorRight = backRight;
            m_mnuPLCExplorer.MenuItems.Add(mnuPLCSeparatorModify);

            // The duplicate entry is built here rather than cloned, so its only behavior is the
            // m_mnuPLCDuplicate_Click subscription below. It has no image.
            m_mnuPLCDuplicate = new GraphicMenuItem(App.Resources.GetString("MENU_PLC_DUPLICATE"), null, SystemInformation.MenuFont);
            m_mnuPLCDuplicate.BackgroudColorLeft = backLeft;
            m_mnuPLCDuplicate.BackgroudColorRight = backRight;
            m_mnuPLCExplorer.MenuItems.Add(m_mnuPLCDuplicate);
            m_mnuPLCDuplicate.Click += new System.EventHandler(this.m_mnuPLCDuplicate_Click);

            // Images[15] is used for every delete entry built in this method (PLC, program, HMI,
            // panel and touch panel), which keeps the delete items looking alike across menus.
            m_mnuPLCDelete = new GraphicMenuItem(App.Resources.GetString("MENU_PLC_DELETE"), imlMenu.Images[15], SystemInformation.MenuFont);
            m_mnuPLCDelete.BackgroudColorLeft = backLeft;
            m_mnuPLCDelete.BackgroudColorRight = backRight;
            m_mnuPLCExplorer.MenuItems.Add(this.m_mnuPLCDelete);
            m_mnuPLCDelete.Click += new System.EventHandler(this.m_mnuPLCDelete_Click);





            //
            // SuperVision
            //

            //
            // SuperVision Dashboard
            //
            m_mnuDashboardExplorer.MenuItems.Add(m_mnuSupervisionAddDashboard.CloneMenu());

            // Separator Dashboard
            GraphicMenuItem mnuSeparatorDashboard = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            // The dashboard menu holds only two clones, add and remove, with this separator
            // between them.
            mnuSeparatorDashboard.BackgroudColorLeft = backLeft;
            mnuSeparatorDashboard.BackgroudColorRight = backRight;
            m_mnuDashboardExplorer.MenuItems.Add(mnuSeparatorDashboard);

            m_mnuDashboardExplorer.MenuItems.Add(m_mnuSupervisionRemoveDashboard.CloneMenu());

            //
            // SuperVision Synoptics
            //
            m_mnuSupervisionExplorer.MenuItems.Add(m_mnuSupervisionAddSynoptic.CloneMenu());

            // Separator Synoptic
            GraphicMenuItem mnuSeparatorSynoptic = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            mnuSeparatorSynoptic.BackgroudColorLeft = backLeft;
            mnuSeparatorSynoptic.BackgroudColorRight = backRight;
            m_mnuSupervisionExplorer.MenuItems.Add(mnuSeparatorSynoptic);

            // The touch, 10-inch touch and widget variants of "add synoptic" come right after the
            // plain add, with no separators between them, so the four creation entries form one
            // block.
            m_mnuSupervisionExplorer.MenuItems.Add(m_mnuSupervisionAddTouchSynoptic.CloneMenu());
            
            m_mnuSupervisionExplorer.MenuItems.Add(m_mnuSupervisionAdd10TouchSynoptic.CloneMenu());
            
            m_mnuSupervisionExplorer.MenuItems.Add(m_mnuSupervisionAddWidgetSynoptic.CloneMenu());

            //
            // Order
            //
            GraphicMenuItem mnuSupervisionSeparatorOrder = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            mnuSupervisionSeparatorOrder.BackgroudColorLeft = backLeft;
            mnuSupervisionSeparatorOrder.BackgroudColorRight = backRight;
            m_mnuSupervisionExplorer.MenuItems.Add(mnuSupervisionSeparatorOrder);

            // Captions come from two sources in this method: ResStrings properties, as here, and
            // App.Resources.GetString with a string key. The compiler checks a misspelled
            // ResStrings name, but not a misspelled key string.
            m_mnuSupervisionOrderSynoptics = new GraphicMenuItem(ResStrings.MENU_SYNOPTICSORDER, null, SystemInformation.MenuFont);
            m_mnuSupervisionOrderSynoptics.BackgroudColorLeft = backLeft;
            m_mnuSupervisionOrderSynoptics.BackgroudColorRight = backRight;
            m_mnuSupervisionExplorer.MenuItems.Add(this.m_mnuSupervisionOrderSynoptics);
            // The ordering entry sits between two separators, apart from the creation block above
            // it and the remove clone below it.
            this.m_mnuSupervisionOrderSynoptics.Click += new System.EventHandler(this.m_mnuSupervisionOrderSynoptics_Click);

            //
            // Separator Synoptic
            GraphicMenuItem mnuSuperVisionSeparatorSynopticRemove = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            mnuSuperVisionSeparatorSynopticRemove.BackgroudColorLeft = backLeft;
            mnuSuperVisionSeparatorSynopticRemove.BackgroudColorRight = backRight;
            m_mnuSupervisionExplorer.MenuItems.Add(mnuSuperVisionSeparatorSynopticRemove);

            // Remove is the last synoptic entry and has its own separator in front of it.
            m_mnuSupervisionExplorer.MenuItems.Add(m_mnuSupervisionRemoveSynoptic.CloneMenu());

            //
            // SuperVision Users
            //
            m_mnuUserProperty = new GraphicMenuItem(ResStrings.MENU_USERPROPERTIES, imlMenu.Images[17], SystemInformation.MenuFont);
            // Images[17] marks the properties entries for users, alarms, trends, historians and
            // programs. The HMI, panel and touch panel properties items are built with no image.
            m_mnuUserProperty.BackgroudColorLeft = backLeft;
            m_mnuUserProperty.BackgroudColorRight = backRight;
            m_mnuUsersExplorer.MenuItems.Add(this.m_mnuUserProperty);
            this.m_mnuUserProperty.Click += new System.EventHandler(this.m_mnuUserProperty_Click);

            // Separator user
            GraphicMenuItem mnuSprvisionSeparatorUser = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            mnuSprvisionSeparatorUser.BackgroudColorLeft = backLeft;
            mnuSprvisionSeparatorUser.BackgroudColorRight = backRight;
            m_mnuUsersExplorer.MenuItems.Add(mnuSprvisionSeparatorUser);

            // Add and remove user are clones that sit directly under the separator. The user
            // menu's layout (properties, separator, add, remove) is repeated for alarms and
            // trends.
            m_mnuUsersExplorer.MenuItems.Add(m_mnuSupervisionAddUser.CloneMenu());

            m_mnuUsersExplorer.MenuItems.Add(m_mnuSupervisionRemoveUser.CloneMenu());


            //
            // SuperVision Alarm
            //
            m_mnuAlarmProperty = new GraphicMenuItem(ResStrings.MENU_ALARMPROPERTIES, imlMenu.Images[17], SystemInformation.MenuFont);
            m_mnuAlarmProperty.BackgroudColorLeft = backLeft;
            m_mnuAlarmProperty.BackgroudColorRight = backRight;
            mnu_AlarmsExplorer.MenuItems.Add(this.m_mnuAlarmProperty);
            // The alarm properties entry has its own handler, m_mnuAlarmProperty_Click. Only the
            // caption source is shared with the other properties items.
            this.m_mnuAlarmProperty.Click += new System.EventHandler(this.m_mnuAlarmProperty_Click);

            // Separator Alarm
            GraphicMenuItem mnuSuperVisionSeparatorAlarm = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            mnuSuperVisionSeparatorAlarm.BackgroudColorLeft = backLeft;
            mnuSuperVisionSeparatorAlarm.BackgroudColorRight = backRight;
            mnu_AlarmsExplorer.MenuItems.Add(mnuSuperVisionSeparatorAlarm);

            mnu_AlarmsExplorer.MenuItems.Add(m_mnuSupervisionAddAlarm.CloneMenu());

            mnu_AlarmsExplorer.MenuItems.Add(m_mnuSupervisionRemoveAlarm.CloneMenu());


            //
            // SuperVision Trend
            //
            m_mnuSupervisionTrendProperty = new GraphicMenuItem(ResStrings.MENU_ALARMPROPERTIES, imlMenu.Images[17], SystemInformation.MenuFont);
            m_mnuSupervisionTrendProperty.BackgroudColorLeft = backLeft;
            m_mnuSupervisionTrendProperty.BackgroudColorRight = backRight;
            mnu_TrendsExplorer.MenuItems.Add(this.m_mnuSupervisionTrendProperty);
            // The trend properties entry uses m_mnuTrendProperty_Click, a different handler from
            // the alarm entry above, even though both are built the same way.
            this.m_mnuSupervisionTrendProperty.Click += new System.EventHandler(this.m_mnuTrendProperty_Click);

            // Separator Trend
            GraphicMenuItem mnuSupervisionSeparatorTrend = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            mnuSupervisionSeparatorTrend.BackgroudColorLeft = backLeft;
            mnuSupervisionSeparatorTrend.BackgroudColorRight = backRight;
            mnu_TrendsExplorer.MenuItems.Add(mnuSupervisionSeparatorTrend);

            mnu_TrendsExplorer.MenuItems.Add(m_mnuSupervisionAddTrend.CloneMenu());

            // Trends have one more creation entry than alarms. The SQL-view add clone sits between
            // the plain add and the remove clone.
            mnu_TrendsExplorer.MenuItems.Add(m_mnuSupervisionAddSQLViewTrend.CloneMenu());

            mnu_TrendsExplorer.MenuItems.Add(m_mnuSupervisionRemoveTrend.CloneMenu());

            //
            // SuperVision Historian
            //
            m_mnuSupervisionHistorianProperty = new GraphicMenuItem(ResStrings.MENU_ALARMPROPERTIES, imlMenu.Images[17], SystemInformation.MenuFont);
            // Unlike the user, alarm and trend menus, the historian menu has no separator between
            // its properties entry and the add and remove clones.
            m_mnuSupervisionHistorianProperty.BackgroudColorLeft = backLeft;
            m_mnuSupervisionHistorianProperty.BackgroudColorRight = backRight;
            mnu_Historians.MenuItems.Add(this.m_mnuSupervisionHistorianProperty);
            this.m_mnuSupervisionHistorianProperty.Click += new System.EventHandler(this.m_mnuHistorianProperty_Click);
            mnu_Historians.MenuItems.Add(m_mnuSupervisionAddHistorian.CloneMenu());
            mnu_Historians.MenuItems.Add(m_mnuSupervisionRemoveHistorian.CloneMenu());


            //
            // PLC Program
            //
            m_mnuPLCPrograms.MenuItems.Add(m_mnuPLCAddProgram.CloneMenu());
            // The program-list menu receives only clones. No separator or GraphicMenuItem is built
            // here, so no background colors are set for this menu in this method.
            m_mnuPLCPrograms.MenuItems.Add(m_mnuPLCImportProgram.CloneMenu());

            //
            // Program
            //
            m_mnuProgramProperties = new GraphicMenuItem(App.Resources.GetString("MENU_PROGRAM_PROPERTIES"), imlMenu.Images[17], SystemInformation.MenuFont);
            // The program menu is laid out as properties, separator, rename, separator, delete,
            // exclude. Exclude follows delete with no separator between them.
            m_mnuProgramProperties.BackgroudColorLeft = backLeft;
            m_mnuProgramProperties.BackgroudColorRight = backRight;
            m_mnuProgram.MenuItems.Add(this.m_mnuProgramProperties);
            this.m_mnuProgramProperties.Click += new System.EventHandler(this.m_mnuProgramProperties_Click);

            // Separator Program
            GraphicMenuItem mnuProgramSeparator = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            mnuProgramSeparator.BackgroudColorLeft = backLeft;
            mnuProgramSeparator.BackgroudColorRight = backRight;
            m_mnuProgram.MenuItems.Add(mnuProgramSeparator);

            m_mnuProgramRename = new GraphicMenuItem(App.Resources.GetString("MENU_PROGRAM_RENAME"), null, SystemInformation.MenuFont);
            m_mnuProgramRename.BackgroudColorLeft = backLeft;
            m_mnuProgramRename.BackgroudColorRight = backRight;
            // Here the subscription comes before the Add call. This is equivalent to the reverse
            // order, because the menu cannot be opened until this method returns.
            this.m_mnuProgramRename.Click += new System.EventHandler(this.m_mnuProgramRename_Click);            
            m_mnuProgram.MenuItems.Add(this.m_mnuProgramRename);

            // Separator Program
            mnuProgramSeparator = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            // A second separator instance is assigned to the same local. Adding the earlier object
            // again would not give a second separator line.
            mnuProgramSeparator.BackgroudColorLeft = backLeft;
            mnuProgramSeparator.BackgroudColorRight = backRight;
            m_mnuProgram.MenuItems.Add(mnuProgramSeparator);

            m_mnuProgramDelete = new GraphicMenuItem(App.Resources.GetString("MENU_PROGRAM_DELETE"), imlMenu.Images[15], SystemInformation.MenuFont);
            m_mnuProgramDelete.BackgroudColorLeft = backLeft;
            m_mnuProgramDelete.BackgroudColorRight = backRight;
            this.m_mnuProgramDelete.Click += new System.EventHandler(this.m_mnuProgramDelete_Click);
            m_mnuProgram.MenuItems.Add(this.m_mnuProgramDelete);

            // Exclude has its own handler, m_mnuProgramExclude_Click, and no image, which sets it
            // apart visually from the delete entry above.
            m_mnuProgramExclude = new GraphicMenuItem(App.Resources.GetString("MENU_PROGRAM_EXCLUDE"), null, SystemInformation.MenuFont);
            m_mnuProgramExclude.BackgroudColorLeft = backLeft;
            m_mnuProgramExclude.BackgroudColorRight = backRight;
            this.m_mnuProgramExclude.Click += new System.EventHandler(this.m_mnuProgramExclude_Click);
            m_mnuProgram.MenuItems.Add(this.m_mnuProgramExclude);



            //
            // HMI
            //
            m_mnuHMIAddExternal = new GraphicMenuItem(ResStrings.MENU_HMI_ADDEXTERNALEMPTY, null, SystemInformation.MenuFont);
            // The HMI menu opens with an entry captioned from MENU_HMI_ADDEXTERNALEMPTY that has
            // its own handler. It is separate from the external-device submenu built further down.
            m_mnuHMIAddExternal.BackgroudColorLeft = backLeft;
            m_mnuHMIAddExternal.BackgroudColorRight = backRight;
            this.m_mnuHMIAddExternal.Click += new EventHandler(m_mnuHMIAddExternal_Click);
            m_mnuHMIExplorer.MenuItems.Add(m_mnuHMIAddExternal);

            GraphicMenuItem mnuHMISeparatorReload = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            mnuHMISeparatorReload.BackgroudColorLeft = backLeft;
            mnuHMISeparatorReload.BackgroudColorRight = backRight;
            m_mnuHMIExplorer.MenuItems.Add(mnuHMISeparatorReload);

            // Add-from-file and save-to-file form a pair between two separators, each with its own
            // handler.
            m_mnuHMIAddFromFile = new GraphicMenuItem(ResStrings.MENU_HMI_ADDFROMFILE, null, SystemInformation.MenuFont);
            m_mnuHMIAddFromFile.BackgroudColorLeft = backLeft;
            m_mnuHMIAddFromFile.BackgroudColorRight = backRight;
            this.m_mnuHMIAddFromFile.Click += new System.EventHandler(this.m_mnuHMIAddFromFile_Click);
            m_mnuHMIExplorer.MenuItems.Add(this.m_mnuHMIAddFromFile);

            m_mnuHMISaveToFile = new GraphicMenuItem(ResStrings.MENU_HMI_SAVETOFILE, null, SystemInformation.MenuFont);
            m_mnuHMISaveToFile.BackgroudColorLeft = backLeft;
            m_mnuHMISaveToFile.BackgroudColorRight = backRight;
            this.m_mnuHMISaveToFile.Click += new System.EventHandler(this.m_mnuHMISaveToFile_Click);
            m_mnuHMIExplorer.MenuItems.Add(this.m_mnuHMISaveToFile);

            GraphicMenuItem mnuHMISeparator = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            mnuHMISeparator.BackgroudColorLeft = backLeft;
            mnuHMISeparator.BackgroudColorRight = backRight;
            m_mnuHMIExplorer.MenuItems.Add(mnuHMISeparator);

            // The plain HMI add entry is placed between the file pair and the external-device
            // container.
            this.m_mnuHMIAdd = new GraphicMenuItem(App.Resources.GetString("MENU_HMI_ADD"), null, SystemInformation.MenuFont);
            this.m_mnuHMIAdd.BackgroudColorLeft = backLeft;
            this.m_mnuHMIAdd.BackgroudColorRight = backRight;
            this.m_mnuHMIAdd.Click += new System.EventHandler(this.m_mnuHMIAdd_Click);
            m_mnuHMIExplorer.MenuItems.Add(this.m_mnuHMIAdd);

            GraphicMenuItem mnuHMISeparatorMoveFirst = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            mnuHMISeparatorMoveFirst.BackgroudColorLeft = backLeft;
            mnuHMISeparatorMoveFirst.BackgroudColorRight = backRight;
            m_mnuHMIExplorer.MenuItems.Add(mnuHMISeparatorMoveFirst);

            // The container has no Click subscription. It only serves as the parent of the device
            // entries and submenus added under it, so clicking it has no action of its own from
            // this method.
            m_mnuHMIAddExternalContainer = new GraphicMenuItem(ResStrings.MENU_HMI_ADDEXTERNAL, null, SystemInformation.MenuFont);
            m_mnuHMIAddExternalContainer.BackgroudColorLeft = backLeft;
            m_mnuHMIAddExternalContainer.BackgroudColorRight = backRight;
            m_mnuHMIExplorer.MenuItems.Add(m_mnuHMIAddExternalContainer);


            // The Mitsubishi inverter entry is a direct child of the container with its own
            // handler. In contrast, the 4-Noks, Delta Ohm and Enocean entries each open a further
            // submenu.
            this.m_mnuHMIAddExternal_MitsubishiInverter = new GraphicMenuItem(ResStrings.MENU_HMI_ADDEXTERNALMITSUBISHIINVERTER, null, SystemInformation.MenuFont);
            this.m_mnuHMIAddExternal_MitsubishiInverter.BackgroudColorLeft = backLeft;
            this.m_mnuHMIAddExternal_MitsubishiInverter.BackgroudColorRight = backRight;
            this.m_mnuHMIAddExternal_MitsubishiInverter.Click += new System.EventHandler(this.m_mnuHMIAddExternalMitsubishiInverter_Click);
            m_mnuHMIAddExternalContainer.MenuItems.Add(this.m_mnuHMIAddExternal_MitsubishiInverter);

            // The device captions from here on are string literals, not resource lookups, so they
            // read the same whatever the language of the other captions. This 4-Noks item has no
            // handler; it only holds the model entries.
            m_mnuHMIAddExternal_4Noks = new GraphicMenuItem("4-Noks Zigbee", null, SystemInformation.MenuFont);
            m_mnuHMIAddExternal_4Noks.BackgroudColorLeft = backLeft;
            m_mnuHMIAddExternal_4Noks.BackgroudColorRight = backRight;
            m_mnuHMIAddExternalContainer.MenuItems.Add(m_mnuHMIAddExternal_4Noks);

            m_mnuHMIAddExternal_4Noks_T = new GraphicMenuItem("ZED-T", null, SystemInformation.MenuFont);
            this.m_mnuHMIAddExternal_4Noks_T.BackgroudColorLeft = backLeft;
            this.m_mnuHMIAddExternal_4Noks_T.BackgroudColorRight = backRight;
            // All five 4-Noks model entries subscribe the same m_mnuHMIAddExternal_4Noks_Click.
            // Which model was chosen reaches that handler only through its sender argument, which
            // is the clicked item held in one of these fields.
            this.m_mnuHMIAddExternal_4Noks_T.Click += new System.EventHandler(this.m_mnuHMIAddExternal_4Noks_Click);
            m_mnuHMIAddExternal_4Noks.MenuItems.Add(this.m_mnuHMIAddExternal_4Noks_T);

            m_mnuHMIAddExternal_4Noks_TH = new GraphicMenuItem("ZED-TH", null, SystemInformation.MenuFont);
            this.m_mnuHMIAddExternal_4Noks_TH.BackgroudColorLeft = backLeft;
            this.m_mnuHMIAddExternal_4Noks_TH.BackgroudColorRight = backRight;
            this.m_mnuHMIAddExternal_4Noks_TH.Click += new System.EventHandler(this.m_mnuHMIAddExternal_4Noks_Click);
            m_mnuHMIAddExternal_4Noks.MenuItems.Add(this.m_mnuHMIAddExternal_4Noks_TH);

            m_mnuHMIAddExternal_4Noks_THL = new GraphicMenuItem("ZED-THL", null, SystemInformation.MenuFont);
            this.m_mnuHMIAddExternal_4Noks_THL.BackgroudColorLeft = backLeft;
            this.m_mnuHMIAddExternal_4Noks_THL.BackgroudColorRight = backRight;
            this.m_mnuHMIAddExternal_4Noks_THL.Click += new System.EventHandler(this.m_mnuHMIAddExternal_4Noks_Click);
            m_mnuHMIAddExternal_4Noks.MenuItems.Add(this.m_mnuHMIAddExternal_4Noks_THL);

            m_mnuHMIAddExternal_4Noks_TIDM = new GraphicMenuItem("ZED-TID-M", null, SystemInformation.MenuFont);
            this.m_mnuHMIAddExternal_4Noks_TIDM.BackgroudColorLeft = backLeft;
            this.m_mnuHMIAddExternal_4Noks_TIDM.BackgroudColorRight = backRight;
            this.m_mnuHMIAddExternal_4Noks_TIDM.Click += new System.EventHandler(this.m_mnuHMIAddExternal_4Noks_Click);
            m_mnuHMIAddExternal_4Noks.MenuItems.Add(this.m_mnuHMIAddExternal_4Noks_TIDM);

            m_mnuHMIAddExternal_4Noks_Gateway485 = new GraphicMenuItem("ZC-GW-485", null, SystemInformation.MenuFont);
            this.m_mnuHMIAddExternal_4Noks_Gateway485.BackgroudColorLeft = backLeft;
            this.m_mnuHMIAddExternal_4Noks_Gateway485.BackgroudColorRight = backRight;
            this.m_mnuHMIAddExternal_4Noks_Gateway485.Click += new System.EventHandler(this.m_mnuHMIAddExternal_4Noks_Click);
            m_mnuHMIAddExternal_4Noks.MenuItems.Add(this.m_mnuHMIAddExternal_4Noks_Gateway485);

            // The Delta Ohm item is another handler-less parent. Its two probe entries both
            // subscribe m_mnuHMIAddExternal_DeltaOhm_Click, so the handler again receives the
            // choice only as sender.
            m_mnuHMIAddExternal_DeltaOhm = new GraphicMenuItem("Delta Ohm", null, SystemInformation.MenuFont);
            m_mnuHMIAddExternal_DeltaOhm.BackgroudColorLeft = backLeft;
            m_mnuHMIAddExternal_DeltaOhm.BackgroudColorRight = backRight;
            m_mnuHMIAddExternalContainer.MenuItems.Add(m_mnuHMIAddExternal_DeltaOhm);

            m_mnuHMIAddExternal_DeltaOhm_HD45 = new GraphicMenuItem("Sonda CO2 HD45", null, SystemInformation.MenuFont);
            m_mnuHMIAddExternal_DeltaOhm_HD45.BackgroudColorLeft = backLeft;
            m_mnuHMIAddExternal_DeltaOhm_HD45.BackgroudColorRight = backRight;
            m_mnuHMIAddExternal_DeltaOhm_HD45.Click += new System.EventHandler(this.m_mnuHMIAddExternal_DeltaOhm_Click);
            m_mnuHMIAddExternal_DeltaOhm.MenuItems.Add(m_mnuHMIAddExternal_DeltaOhm_HD45);

            m_mnuHMIAddExternal_DeltaOhm_HD46 = new GraphicMenuItem("Sonda T UR CO2 HD46", null, SystemInformation.MenuFont);
            m_mnuHMIAddExternal_DeltaOhm_HD46.BackgroudColorLeft = backLeft;
            m_mnuHMIAddExternal_DeltaOhm_HD46.BackgroudColorRight = backRight;
            m_mnuHMIAddExternal_DeltaOhm_HD46.Click += new System.EventHandler(this.m_mnuHMIAddExternal_DeltaOhm_Click);
            m_mnuHMIAddExternal_DeltaOhm.MenuItems.Add(m_mnuHMIAddExternal_DeltaOhm_HD46);

            // The Enocean level is a submenu even though it holds a single model entry, which
            // keeps it shaped like the other device families.
            m_mnuHMIAddExternal_Enocean = new GraphicMenuItem("Enocean", null, SystemInformation.MenuFont);
            m_mnuHMIAddExternal_Enocean.BackgroudColorLeft = backLeft;
            m_mnuHMIAddExternal_Enocean.BackgroudColorRight = backRight;
            m_mnuHMIAddExternalContainer.MenuItems.Add(m_mnuHMIAddExternal_Enocean);

            m_mnuHMIAddExternal_Enocean_SAB05 = new GraphicMenuItem("Thermokon SAB05", null, SystemInformation.MenuFont);
            m_mnuHMIAddExternal_Enocean_SAB05.BackgroudColorLeft = backLeft;
            m_mnuHMIAddExternal_Enocean_SAB05.BackgroudColorRight = backRight;
            m_mnuHMIAddExternal_Enocean_SAB05.Click += new System.EventHandler(this.m_mnuHMIAddExternal_Enocean_Click);
            m_mnuHMIAddExternal_Enocean.MenuItems.Add(m_mnuHMIAddExternal_Enocean_SAB05);

            //Customer elements
            m_mnuHMIAddExternal_TM = new GraphicMenuItem("Monitoraggio Temperature", null, SystemInformation.MenuFont);
            // This entry goes straight into the container with its own handler and a literal
            // caption, after the three device-family submenus.
            m_mnuHMIAddExternal_TM.BackgroudColorLeft = backLeft;
            m_mnuHMIAddExternal_TM.BackgroudColorRight = backRight;
            m_mnuHMIAddExternal_TM.Click += new System.EventHandler(this.m_mnuHMIAddExternal_TM_Click);
            m_mnuHMIAddExternalContainer.MenuItems.Add(m_mnuHMIAddExternal_TM);

            // HMI properties is added after the container, so it directly follows the
            // external-device submenu without a separator.
            m_mnuHMIProperties = new GraphicMenuItem(App.Resources.GetString("MENU_HMI_PROPERTIES"), null, SystemInformation.MenuFont);
            m_mnuHMIProperties.BackgroudColorLeft = backLeft;
            m_mnuHMIProperties.BackgroudColorRight = backRight;
            this.m_mnuHMIProperties.Click += new System.EventHandler(this.m_mnuHMIProperties_Click);
            m_mnuHMIExplorer.MenuItems.Add(this.m_mnuHMIProperties);

            // Separator HMI
            GraphicMenuItem mnuHMISeparatorCopyDel = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            mnuHMISeparatorCopyDel.BackgroudColorLeft = backLeft;
            mnuHMISeparatorCopyDel.BackgroudColorRight = backRight;
            m_mnuHMIExplorer.MenuItems.Add(mnuHMISeparatorCopyDel);

            // The copy entry gets Images[16], as does the panel copy entry below; the paste
            // entries have no image.
            m_mnuHMICopy = new GraphicMenuItem(App.Resources.GetString("MENU_HMI_COPY"), imlMenu.Images[16], SystemInformation.MenuFont);
            m_mnuHMICopy.BackgroudColorLeft = backLeft;
            m_mnuHMICopy.BackgroudColorRight = backRight;
            this.m_mnuHMICopy.Click += new System.EventHandler(this.m_mnuHMICopy_Click);
            m_mnuHMIExplorer.MenuItems.Add(this.m_mnuHMICopy);

            m_mnuHMIPaste = new GraphicMenuItem(App.Resources.GetString("MENU_HMI_PASTE"), null, SystemInformation.MenuFont);
            m_mnuHMIPaste.BackgroudColorLeft = backLeft;
            m_mnuHMIPaste.BackgroudColorRight = backRight;
            this.m_mnuHMIPaste.Click += new System.EventHandler(this.m_mnuHMIPaste_Click);
            m_mnuHMIExplorer.MenuItems.Add(this.m_mnuHMIPaste);

            // Separator HMI
            mnuHMISeparatorCopyDel = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            // The separator local is reused with a fresh instance so that delete stands apart from
            // copy and paste.
            mnuHMISeparatorCopyDel.BackgroudColorLeft = backLeft;
            mnuHMISeparatorCopyDel.BackgroudColorRight = backRight;
            m_mnuHMIExplorer.MenuItems.Add(mnuHMISeparatorCopyDel);

            // Delete is the last HMI entry and shares Images[15] with the other delete items.
            m_mnuHMIDelete = new GraphicMenuItem(App.Resources.GetString("MENU_HMI_DELETE"), imlMenu.Images[15], SystemInformation.MenuFont);
            m_mnuHMIDelete.BackgroudColorLeft = backLeft;
            m_mnuHMIDelete.BackgroudColorRight = backRight;
            this.m_mnuHMIDelete.Click += new System.EventHandler(this.m_mnuHMIDelete_Click);
            m_mnuHMIExplorer.MenuItems.Add(this.m_mnuHMIDelete);



            
            //
            // PANELS
            //
            m_mnuPanelAddTouch = new GraphicMenuItem(App.Resources.GetString("MENU_HMI_ADDTOUCH"), null, SystemInformation.MenuFont);
            // The panel menu is laid out as add touch, add panel, properties, separator, copy,
            // paste, separator, delete. Its captions reuse the MENU_HMI_* keys, but every entry is
            // a new instance wired to a panel-specific handler.
            m_mnuPanelAddTouch.BackgroudColorLeft = backLeft;
            m_mnuPanelAddTouch.BackgroudColorRight = backRight;
            this.m_mnuPanelAddTouch.Click += new System.EventHandler(this.m_mnuPanelAddTouch_Click);
            m_mnuPanelExplorer.MenuItems.Add(this.m_mnuPanelAddTouch);

            m_mnuPanelAdd = new GraphicMenuItem(App.Resources.GetString("MENU_HMI_ADDPANEL"), null, SystemInformation.MenuFont);
            m_mnuPanelAdd.BackgroudColorLeft = backLeft;
            m_mnuPanelAdd.BackgroudColorRight = backRight;
            this.m_mnuPanelAdd.Click += new System.EventHandler(this.m_mnuPanelAdd_Click);
            m_mnuPanelExplorer.MenuItems.Add(this.m_mnuPanelAdd);

            // MENU_HMI_PROPERTIES supplies the caption for the HMI, panel and touch panel
            // properties entries alike. What tells them apart is their separate Click handlers.
            m_mnuPanelProperties = new GraphicMenuItem(App.Resources.GetString("MENU_HMI_PROPERTIES"), null, SystemInformation.MenuFont);
            m_mnuPanelProperties.BackgroudColorLeft = backLeft;
            m_mnuPanelProperties.BackgroudColorRight = backRight;
            this.m_mnuPanelProperties.Click += new System.EventHandler(this.m_mnuPanelProperties_Click);
            m_mnuPanelExplorer.MenuItems.Add(this.m_mnuPanelProperties);

            // Separator Panel
            GraphicMenuItem mnuPanelSeparatorCopyDel = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            mnuPanelSeparatorCopyDel.BackgroudColorLeft = backLeft;
            mnuPanelSeparatorCopyDel.BackgroudColorRight = backRight;
            m_mnuPanelExplorer.MenuItems.Add(mnuPanelSeparatorCopyDel);

            // Panel copy and paste mirror the HMI pair but call m_mnuPanelCopy_Click and
            // m_mnuPanelPaste_Click.
            m_mnuPanelCopy = new GraphicMenuItem(App.Resources.GetString("MENU_HMI_COPY"), imlMenu.Images[16], SystemInformation.MenuFont);
            m_mnuPanelCopy.BackgroudColorLeft = backLeft;
            m_mnuPanelCopy.BackgroudColorRight = backRight;
            this.m_mnuPanelCopy.Click += new System.EventHandler(this.m_mnuPanelCopy_Click);
            m_mnuPanelExplorer.MenuItems.Add(this.m_mnuPanelCopy);

            m_mnuPanelPaste = new GraphicMenuItem(App.Resources.GetString("MENU_HMI_PASTE"), null, SystemInformation.MenuFont);
            m_mnuPanelPaste.BackgroudColorLeft = backLeft;
            m_mnuPanelPaste.BackgroudColorRight = backRight;
            this.m_mnuPanelPaste.Click += new System.EventHandler(this.m_mnuPanelPaste_Click);
            m_mnuPanelExplorer.MenuItems.Add(this.m_mnuPanelPaste);

            // Separator Panel
            mnuPanelSeparatorCopyDel = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            mnuPanelSeparatorCopyDel.BackgroudColorLeft = backLeft;
            mnuPanelSeparatorCopyDel.BackgroudColorRight = backRight;
            m_mnuPanelExplorer.MenuItems.Add(mnuPanelSeparatorCopyDel);

            m_mnuPanelDelete = new GraphicMenuItem(App.Resources.GetString("MENU_HMI_DELETE"), imlMenu.Images[15], SystemInformation.MenuFont);
            m_mnuPanelDelete.BackgroudColorLeft = backLeft;
            m_mnuPanelDelete.BackgroudColorRight = backRight;
            this.m_mnuPanelDelete.Click += new System.EventHandler(this.m_mnuPanelDelete_Click);
            m_mnuPanelExplorer.MenuItems.Add(this.m_mnuPanelDelete);

            
            //
            // Panel Touch
            //

            m_mnuPanelTouchProperties = new GraphicMenuItem(App.Resources.GetString("MENU_HMI_PROPERTIES"), null, SystemInformation.MenuFont);
            // The touch panel menu is the shortest one built here: properties, separator, delete,
            // with no add, copy or paste entries.
            m_mnuPanelTouchProperties.BackgroudColorLeft = backLeft;
            m_mnuPanelTouchProperties.BackgroudColorRight = backRight;
            this.m_mnuPanelTouchProperties.Click += new System.EventHandler(this.m_mnuPanelTouchProperties_Click);
            m_mnuPanelTouchExplorer.MenuItems.Add(this.m_mnuPanelTouchProperties);

            // Separator Panel Touch
            GraphicMenuItem mnuPanelTouchSeparatorDel = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
            mnuPanelTouchSeparatorDel.BackgroudColorLeft = backLeft;
            mnuPanelTouchSeparatorDel.BackgroudColorRight = backRight;
            m_mnuPanelTouchExplorer.MenuItems.Add(mnuPanelTouchSeparatorDel);

            m_mnuPanelTouchDelete = new GraphicMenuItem(App.Resources.GetString("MENU_HMI_DELETE"), imlMenu.Images[15], SystemInformation.MenuFont);
            m_mnuPanelTouchDelete.BackgroudColorLeft = backLeft;
            m_mnuPanelTouchDelete.BackgroudColorRight = backRight;
            this.m_mnuPanelTouchDelete.Click += new System.EventHandler(this.m_mnuPanelTouchDelete_Click);
            // This is the last Add of the method. After it, every target menu holds its complete
            // set of entries.
            m_mnuPanelTouchExplorer.MenuItems.Add(this.m_mnuPanelTouchDelete);
        }      
        #endregion
	}
}
