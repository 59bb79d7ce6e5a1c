/*
 * Handles the main form's menu commands for reordering synoptics, editing users, renaming and
 * deleting user library entries, building the IO output menus, and adding or importing PLCs. The
 * synoptic commands share one pattern: close child windows, reorder
 * App.CurrentProject.WPFProject.Synoptics in place, rewrite every item's Order from its list
 * position, save each one, then call RefillSynoptics. The library commands change the file system
 * first and update or remove the trwLibrary node only after that succeeds. Both PLC paths save the
 * new PLC, read its linker map and memory limits, save again, and insert a PLCNode into the
 * explorer tree.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;

namespace PLCSketch
{
    public partial class MainForm : System.Windows.Forms.Form
    {
        #region Supervision

        #region Synoptics

        /// <summary>
        /// Opens the synoptic ordering dialog only when the project has a WPF project. Child
        /// windows are closed first, and the explorer is refilled only when the dialog returns OK.
        /// </summary>
        private void m_mnuSupervisionOrderSynoptics_Click(object sender, EventArgs e)
        {
            if (App.CurrentProject.WPFProject != null)
            {
                CloseChildWindows();
                UIOrderSynoptics dialog = new UIOrderSynoptics();
                if (dialog.ShowDialog(this) == System.Windows.Forms.DialogResult.OK)
                {
                    RefillSynoptics();
                }
            }
        }

        /// <summary>
        /// Moves the selected synoptic to the front of its area group. If an area node is selected
        /// instead, the whole area group moves to the front of the list.
        /// </summary>
        private void m_mnuSupervisionMoveFirstSynoptic_Click(object sender, EventArgs e)
        {
            if (trwExplorer.SelectedNode is SynopticNode && App.CurrentProject.WPFProject != null)
            {
                CloseChildWindows();
                SelriVo.Designer.WPFSynoptic synopticSelected = (trwExplorer.SelectedNode as SynopticNode).Tag as SelriVo.Designer.WPFSynoptic;
                // The selection is taken out first, so the search below finds the first other
                // synoptic of the same area.
                App.CurrentProject.WPFProject.Synoptics.Remove(synopticSelected);
                int ii = -1;
                int index = 0;
                foreach (var item in App.CurrentProject.WPFProject.Synoptics)
                {
                    if (item.Area == synopticSelected.Area)
                    {
                        ii = index;
                        break;
                    }
                    index++;
                }
                // Reinserting at the found index makes the selected synoptic the first of its
                // area. With no other synoptic in that area it goes to index 0. Example: [A1, B1,
                // B2, B3] with B3 selected becomes [A1, B1, B2] after removal, B1 is found at
                // index 1, and the result is [A1, B3, B1, B2].
                if (ii == -1)
                {
                    App.CurrentProject.WPFProject.Synoptics.Insert(0, synopticSelected);
                }
                else
                {
                    App.CurrentProject.WPFProject.Synoptics.Insert(ii, synopticSelected);
                }
                // Order is rewritten from list position for every synoptic and each one is saved.
                // This keeps the stored order in step with the list, including items that did not
                // move.
                index = 0;
                foreach (var item in App.CurrentProject.WPFProject.Synoptics)
                {
                    item.Order = index++;
                    App.CurrentProject.WPFProject.SaveSynoptic(item);
                }
                RefillSynoptics();
            }
            else if (trwExplorer.SelectedNode is SynopticAreaNode && App.CurrentProject.WPFProject != null)
            {
                CloseChildWindows();
                List<SelriVo.Designer.WPFSynoptic> syns = new List<SelriVo.Designer.WPFSynoptic>();
                // The area is read from the first child node's synoptic, so the area node must
                // have at least one child.
                SelriVo.Designer.WPFSynoptic synopticSelected = (trwExplorer.SelectedNode as SynopticAreaNode).Nodes[0].Tag as SelriVo.Designer.WPFSynoptic;
                foreach (var item in App.CurrentProject.WPFProject.Synoptics)
                {
                    if (item.Area == synopticSelected.Area)
                    {
                        syns.Add(item);
                    }
                }
                
                // Each group member is removed and reinserted at an increasing index. This moves
                // the group to the front while keeping its internal order. Example: [A1, B1, A2,
                // B2] for area B becomes [B1, B2, A1, A2].
                int jj = 0;
                foreach (var item in syns)
                {
                    App.CurrentProject.WPFProject.Synoptics.Remove(item);
                    App.CurrentProject.WPFProject.Synoptics.Insert(jj++, item);
                }
                int index = 0;
                foreach (var item in App.CurrentProject.WPFProject.Synoptics)
                {
                    item.Order = index++;
                    App.CurrentProject.WPFProject.SaveSynoptic(item);
                }
                RefillSynoptics();
            }
        }

        /// <summary>
        /// Mirror of the move-first handler. The selected synoptic goes to the end of its area
        /// group, or the whole selected area group goes to the end of the list.
        /// </summary>
        private void m_mnuSupervisionMoveLastSynoptic_Click(object sender, EventArgs e)
        {
            if (trwExplorer.SelectedNode is SynopticNode && App.CurrentProject.WPFProject != null)
            {
                CloseChildWindows();
                SelriVo.Designer.WPFSynoptic synopticSelected = (trwExplorer.SelectedNode as SynopticNode).Tag as SelriVo.Designer.WPFSynoptic;
                App.CurrentProject.WPFProject.Synoptics.Remove(synopticSelected);
                int ii = -1;
                int index = 0;

                // Searching a reversed copy finds the last remaining synoptic of the same area.
                // Because index counts from the end, Count - index - 1 converts it back to a
                // position in the real list.
                List<SelriVo.Designer.WPFSynoptic> syns = new List<SelriVo.Designer.WPFSynoptic>(App.CurrentProject.WPFProject.Synoptics);
                syns.Reverse();
                
                foreach (var item in syns)
                {
                    if (item.Area == synopticSelected.Area)
                    {
                        ii = syns.Count - index - 1;
                        break;
                    }
                    index++;
                }
                // Appending covers two cases: an area with no other members, and a group that
                // already ends the list. Otherwise the synoptic goes right after the group's last
                // member. Example: [A1, B1, B2, A2] with B1 selected leaves [A1, B2, A2]; the
                // reversed copy finds B2 at index 1, so ii = 3 - 1 - 1 = 1, and insertion at 2
                // gives [A1, B2, B1, A2].
                if (ii == -1 || ii >= App.CurrentProject.WPFProject.Synoptics.Count - 1)
                {
                    App.CurrentProject.WPFProject.Synoptics.Add(synopticSelected);
                }
                else
                {
                    App.CurrentProject.WPFProject.Synoptics.Insert(ii + 1, synopticSelected);
                }
                index = 0;
                foreach (var item in App.CurrentProject.WPFProject.Synoptics)
                {
                    item.Order = index++;
                    App.CurrentProject.WPFProject.SaveSynoptic(item);
                }
                RefillSynoptics();
            }
            else if (trwExplorer.SelectedNode is SynopticAreaNode && App.CurrentProject.WPFProject != null)
            {
                CloseChildWindows();
                List<SelriVo.Designer.WPFSynoptic> syns = new List<SelriVo.Designer.WPFSynoptic>();
                SelriVo.Designer.WPFSynoptic synopticSelected = (trwExplorer.SelectedNode as SynopticAreaNode).Nodes[0].Tag as SelriVo.Designer.WPFSynoptic;
                foreach (var item in App.CurrentProject.WPFProject.Synoptics)
                {
                    if (item.Area == synopticSelected.Area)
                    {
                        syns.Add(item);
                    }
                }

                // Each member is removed and appended in its current order. This moves the whole
                // group to the end while keeping its internal order.
                foreach (var item in syns)
                {
                    App.CurrentProject.WPFProject.Synoptics.Remove(item);
                    App.CurrentProject.WPFProject.Synoptics.Add(item);
                }
                int index = 0;
                foreach (var item in App.CurrentProject.WPFProject.Synoptics)
                {
                    item.Order = index++;
                    App.CurrentProject.WPFProject.SaveSynoptic(item);
                }
                RefillSynoptics();
            }
        }
        #endregion

        #region Users
        /// <summary>
        /// Edits the user held in the selected explorer node's Tag. After OK, the node's tooltip,
        /// text and icon are refreshed from the same User object that was passed to the dialog. The
        /// selected image is kept equal to the normal image.
        /// </summary>
        private void m_mnuUserProperty_Click(object sender, System.EventArgs e)
        {
            if (trwExplorer.SelectedNode.Tag is Scada.Server.Security.User)
            {
                Scada.Server.Security.User user = trwExplorer.SelectedNode.Tag as Scada.Server.Security.User;
                PLCSketch.UI.UIUser dialog = new PLCSketch.UI.UIUser(user);
                if (dialog.ShowDialog(this) == System.Windows.Forms.DialogResult.OK)
                {
                    trwExplorer.SelectedNode.ToolTipText = user.UserName;
                    trwExplorer.SelectedNode.Text = user.Name;
                    trwExplorer.SelectedNode.ImageIndex = UserNode.GetImageIndex(user);
                    trwExplorer.SelectedNode.SelectedImageIndex = trwExplorer.SelectedNode.ImageIndex;
                }
            }
        }
        #endregion

        #endregion

        #region Library
        /// <summary>
        /// Builds the library context menu: a remove item with an icon from imlMenu, a "-" item,
        /// and a rename item. All three share the same left and right background colors. Only
        /// remove and rename get Click handlers.
        /// </summary>
        private void CreateLibraryMenu()
        {
            Color color1 = Color.FromArgb(230, 230, 230);
            Color color2 = Color.White;

            this.m_mnuRemoveLibModule = new RalroVio.Controls.GraphicMenuItem(App.Resources.GetString("MENU_LIBRARY_REMOVE"), this.imlMenu.Images[15], SystemInformation.MenuFont);
            this.m_mnuRemoveLibModule.BackgroudColorLeft = color1;
            this.m_mnuRemoveLibModule.BackgroudColorRight = color2;
            this.mnuLibrary.MenuItems.Add(this.m_mnuRemoveLibModule);
            m_mnuRemoveLibModule.Click += new EventHandler(m_mnuRemoveLibModule_Click);

            RalroVio.Controls.GraphicMenuItem separ = new RalroVio.Controls.GraphicMenuItem("-", null, SystemInformation.MenuFont);
            separ.BackgroudColorLeft = color1;
            separ.BackgroudColorRight = color2;
            this.mnuLibrary.MenuItems.Add(separ);

            m_mnuRenameLibModule = new RalroVio.Controls.GraphicMenuItem(App.Resources.GetString("MENU_LIBRARY_RENAME"), null, SystemInformation.MenuFont);
            m_mnuRenameLibModule.BackgroudColorLeft = color1;
            m_mnuRenameLibModule.BackgroudColorRight = color2;
            this.mnuLibrary.MenuItems.Add(m_mnuRenameLibModule);
            m_mnuRenameLibModule.Click += new EventHandler(m_mnuRenameLibModule_Click);
        }

        /// <summary>
        /// Renames the selected library entry. A ModuleNode refers to a .lib file through FileName;
        /// any other node carries its folder path as a string in Tag.
        /// </summary>
        private void m_mnuRenameLibModule_Click(object sender, EventArgs e)
        {
            if (trwLibrary.SelectedNode is ModuleNode)
            {
                ModuleNode node = (ModuleNode)trwLibrary.SelectedNode;

                PLCSketch.UI.Rename dlgRename = new PLCSketch.UI.Rename(node.Text);
                if (dlgRename.ShowDialog(this) == DialogResult.OK)
                {
                    if (node.Text != dlgRename.Text)
                    {
                        FileInfo file = new FileInfo(node.FileName);
                        try
                        {
                            // The file is copied under the new name without overwriting, so an
                            // existing target makes CopyTo throw. The original is deleted only
                            // after the copy succeeds, and the node text and FileName are updated
                            // last. Any exception therefore leaves the node as it was and shows an
                            // error.
                            file.CopyTo(file.DirectoryName + @"\" + dlgRename.newName + ".lib", false);
                            file.Delete();
                            trwLibrary.SelectedNode.Text = dlgRename.newName;
                            node.FileName = file.DirectoryName + @"\" + dlgRename.newName + ".lib";
                        }
                        catch
                        {
                            MessageBox.Show(App.Resources.GetString("MESSAGE_CANNOTRENAMELIBMODULE"), App.Resources.GetString("MESSAGE_CAPTION_LIBMODULE"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }
                    }
                }
            }
            else
            {
                TreeNode node = trwLibrary.SelectedNode;

                PLCSketch.UI.Rename dlgRename = new PLCSketch.UI.Rename(node.Text);
                if (dlgRename.ShowDialog(this) == DialogResult.OK)
                {
                    if (node.Text != dlgRename.Text)
                    {
                        string path = (string)node.Tag;
                        DirectoryInfo dir = new DirectoryInfo(path);
                        try
                        {
                            // Folders are renamed by moving them inside the same parent. Tag is
                            // then reset to the new path, so later rename or delete calls find the
                            // folder.
                            dir.MoveTo(dir.Parent.FullName + @"\" + dlgRename.newName);
                            trwLibrary.SelectedNode.Text = dlgRename.newName;
                            node.Tag = dir.Parent.FullName + @"\" + dlgRename.newName ;
                        }
                        catch
                        {
                            MessageBox.Show(App.Resources.GetString("MESSAGE_CANNOTRENAMELIBMODULEFOLDER"), App.Resources.GetString("MESSAGE_CAPTION_LIBMODULE"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Deletes the selected library entry after a Yes/No confirmation. For a module this is its
        /// .lib file; for any other node it is the folder whose path is in Tag.
        /// </summary>
        private void m_mnuRemoveLibModule_Click(object sender, EventArgs e)
        {
            if (trwLibrary.SelectedNode is ModuleNode)
            {
                ModuleNode node = (ModuleNode)trwLibrary.SelectedNode;

                if (MessageBox.Show(string.Format(App.Resources.GetString("QUESTION_DELETELIBMODULE"), node.Tag.Name), App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    FileInfo file = new FileInfo(node.FileName);
                    try
                    {
                        file.Delete();
                        // The tree node is removed only after the delete call returns. A failed
                        // delete keeps the node and shows an error instead.
                        trwLibrary.SelectedNode.Remove();
                    }
                    catch
                    {
                        MessageBox.Show(App.Resources.GetString("MESSAGE_CANNOTDELETELIBMODULE"), App.Resources.GetString("MESSAGE_CAPTION_LIBMODULE"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }
            }
            else
            {
                TreeNode node = trwLibrary.SelectedNode;

                if (MessageBox.Show(string.Format(App.Resources.GetString("QUESTION_DELETELIBMODULEFOLDER"), node.Text), App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    string path = (string)node.Tag;
                    DirectoryInfo dir = new DirectoryInfo(path);

                    try
                    {
                        // Delete(true) is recursive and removes all files and subfolders under the
                        // folder.
                        dir.Delete(true);
                        trwLibrary.SelectedNode.Remove();
                    }
                    catch
                    {
                        MessageBox.Show(App.Resources.GetString("MESSAGE_CANNOTDELETELIBMODULEFOLDER"), App.Resources.GetString("MESSAGE_CAPTION_LIBMODULE"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }
            }
        }
        #endregion

        #region IOs
        /// <summary>
        /// Builds two context menus with the same gradient colors. Digital outputs get manual,
        /// auto, one, zero, a "-" item and test. Analog outputs get manual, auto, a "-" item and
        /// test. Both menus use the same resource strings for the manual, auto and test captions,
        /// while every item has its own Click handler.
        /// </summary>
        private void CreateIOsMenu()
        {
            Color color1 = Color.FromArgb(230, 230, 230);
            Color color2 = Color.White;

            //
            // Digital outputs
            //
            this.m_mnuDOSetManual = new RalroVio.Controls.GraphicMenuItem(App.Resources.GetString("MENU_IOS_SETMANUAL"), null, SystemInformation.MenuFont);
            this.m_mnuDOSetManual.BackgroudColorLeft = color1;
            this.m_mnuDOSetManual.BackgroudColorRight = color2;
            this.m_mnuDOSetManual.Click += new EventHandler(m_mnuDOSetManual_Click);
            this.mnuDOs.MenuItems.Add(this.m_mnuDOSetManual);

            this.m_mnuDOSetAuto = new RalroVio.Controls.GraphicMenuItem(App.Resources.GetString("MENU_IOS_SETAUTO"), null, SystemInformation.MenuFont);
            this.m_mnuDOSetAuto.BackgroudColorLeft = color1;
            this.m_mnuDOSetAuto.BackgroudColorRight = color2;
            this.m_mnuDOSetAuto.Click += new EventHandler(m_mnuDOSetAuto_Click);
            this.mnuDOs.MenuItems.Add(this.m_mnuDOSetAuto);

            this.m_mnuDOSetOne = new RalroVio.Controls.GraphicMenuItem(App.Resources.GetString("MENU_IOS_SETONE"), null, SystemInformation.MenuFont);
            this.m_mnuDOSetOne.BackgroudColorLeft = color1;
            this.m_mnuDOSetOne.BackgroudColorRight = color2;
            this.m_mnuDOSetOne.Click += new EventHandler(m_mnuDOSetOne_Click);
            this.mnuDOs.MenuItems.Add(this.m_mnuDOSetOne);

            this.m_mnuDOSetZero = new RalroVio.Controls.GraphicMenuItem(App.Resources.GetString("MENU_IOS_SETZERO"), null, SystemInformation.MenuFont);
            this.m_mnuDOSetZero.BackgroudColorLeft = color1;
            this.m_mnuDOSetZero.BackgroudColorRight = color2;
            this.m_mnuDOSetZero.Click += new EventHandler(m_mnuDOSetZero_Click);
            this.mnuDOs.MenuItems.Add(this.m_mnuDOSetZero);

            RalroVio.Controls.GraphicMenuItem separ = new RalroVio.Controls.GraphicMenuItem("-", null, SystemInformation.MenuFont);
            separ.BackgroudColorLeft = color1;
            separ.BackgroudColorRight = color2;
            this.mnuDOs.MenuItems.Add(separ);
            
            this.m_mnuDOTest = new RalroVio.Controls.GraphicMenuItem(App.Resources.GetString("MENU_IOS_TEST"), null, SystemInformation.MenuFont);
            this.m_mnuDOTest.BackgroudColorLeft = color1;
            this.m_mnuDOTest.BackgroudColorRight = color2;
            this.m_mnuDOTest.Click += new EventHandler(m_mnuDOTest_Click);
            this.mnuDOs.MenuItems.Add(this.m_mnuDOTest);

            //
            // Analog outputs
            //
            this.m_mnuDACSetManual = new RalroVio.Controls.GraphicMenuItem(App.Resources.GetString("MENU_IOS_SETMANUAL"), null, SystemInformation.MenuFont);
            this.m_mnuDACSetManual.BackgroudColorLeft = color1;
            this.m_mnuDACSetManual.BackgroudColorRight = color2;
            this.m_mnuDACSetManual.Click += new EventHandler(m_mnuDACSetManual_Click);
            this.mnuDACs.MenuItems.Add(this.m_mnuDACSetManual);

            this.m_mnuDACSetAuto = new RalroVio.Controls.GraphicMenuItem(App.Resources.GetString("MENU_IOS_SETAUTO"), null, SystemInformation.MenuFont);
            this.m_mnuDACSetAuto.BackgroudColorLeft = color1;
            this.m_mnuDACSetAuto.BackgroudColorRight = color2;
            this.m_mnuDACSetAuto.Click += new EventHandler(m_mnuDACSetAuto_Click);
            this.mnuDACs.MenuItems.Add(this.m_mnuDACSetAuto);

            separ = new RalroVio.Controls.GraphicMenuItem("-", null, SystemInformation.MenuFont);
            separ.BackgroudColorLeft = color1;
            separ.BackgroudColorRight = color2;
            this.mnuDACs.MenuItems.Add(separ);
            
            this.m_mnuDACTest = new RalroVio.Controls.GraphicMenuItem(App.Resources.GetString("MENU_IOS_TEST"), null, SystemInformation.MenuFont);
            this.m_mnuDACTest.BackgroudColorLeft = color1;
            this.m_mnuDACTest.BackgroudColorRight = color2;
            this.m_mnuDACTest.Click += new EventHandler(m_mnuDACTest_Click);
            this.mnuDACs.MenuItems.Add(this.m_mnuDACTest);
        }
  
        #endregion

        #region CPDs

        /// <summary>
        /// Imports a PLC from a chosen .cfg file. It loads the file, makes the PLC's name and code
        /// unique within the project, copies the file's folder into the project, then registers the
        /// PLC and adds its tree node.
        /// </summary>
        private void m_mnuImportPLC_Click(object sender, EventArgs e)
        {
            OpenFileDialog fileDial = new OpenFileDialog();
            fileDial.Title = App.Resources.GetString("CAPTION_IMPORTDDC");
            fileDial.InitialDirectory = Project.Path;
            fileDial.Filter = App.Resources.GetString("STRING_DDCFILES") + "(*.cfg)|*.cfg";
            if (fileDial.ShowDialog(this) == DialogResult.OK)
            {
                FileInfo file = new FileInfo(fileDial.FileName);
                // cpdname is taken before the try, so the error message can name the file even
                // when loading fails.
                string cpdname = Path.GetFileNameWithoutExtension(fileDial.FileName);
                string cpddir = Path.GetDirectoryName(fileDial.FileName);
                try
                {
                    PLC newPLC;
                    // Any exception from loading through node insertion is caught below and
                    // reported as an invalid file.
                    PLC.Load(file.FullName, out newPLC);

                    string newname = newPLC.Name;
                    int index = 1;
                    bool calc = false;
                    bool found;
                    bool codechange = false;
                    // The replacement code is fetched before the loop. It is applied only if the
                    // loaded code matches an existing PLC's code.
                    byte maxcode = m_project.GetNextAvailableDDCCode();
                    // Each pass scans every existing PLC. On a case-insensitive name match, the
                    // name becomes the loaded name plus _index, and index grows. The loop ends
                    // after a full pass finds no match. Example: with Pump and Pump_1 present in
                    // that order, the first pass turns Pump into Pump_1 and then Pump_2, and the
                    // second pass finds no match, leaving Pump_2.
                    while (!calc)
                    {
                        found = false;
                        foreach (PLC plc in m_project.PLCs)
                        {
                            if (plc.Code == newPLC.Code)
                            {
                                codechange = true;
                            }
                            if (plc.Name.ToLower() == newname.ToLower())
                            {
                                newname = newPLC.Name + "_" + index.ToString();
                                found = true;
                                index++;
                            }
                        }

                        if (!found)
                        {
                            calc = true;
                        }
                    }

                    if (codechange)
                    {
                        newPLC.Code = maxcode;
                    }
                    newPLC.Name = newname;
                    // The imported PLC becomes master only when the project has no PLCs yet.
                    if (m_project.PLCs.Count > 0)
                    {
                        newPLC.Master = false;
                    }
                    else
                    {
                        newPLC.Master = true;
                    }
                    // Copies contents of cpd dir to project cpd dir
                    LorleLor.IO.FileSystem.CopyDirectory(new DirectoryInfo(cpddir), m_project.Path + @"\" + newname, true);

                    // The project link and kernel code are set before the first Save, so the saved
                    // settings carry the final code chosen above.
                    m_project.PLCs.Add(newPLC);
                    newPLC.Project = m_project;
                    newPLC.Settings.Kernel.Code = newPLC.Code;
                    newPLC.Save();

                    Hashtable mapTable;
                    Compiler comp = new Compiler();
                    // The linker output is read into mapTable, and memory allocation limits are
                    // taken from it. The PLC is then saved a second time to store them.
                    comp.ReadLinkerFile(newPLC, out mapTable);
                    newPLC.ReadMemoryAllocationLimits(ref mapTable);
                    newPLC.Save();

                    InsertPLCNode(newPLC, m_projectNode);

                }
                catch
                {
                    MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_CANNOTIMPORTDDC_INVALIDFILE"), cpdname), App.Resources.GetString("MESSAGE_CAPTION_DDCIMPORT"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
        }

        /// <summary>
        /// Adds a PLC built by CreatePLCForm and marks the project as changed. It saves the PLC
        /// with its linker-derived memory limits, places its node by area, then refills the PLC
        /// view.
        /// </summary>
        private void m_mnuAddPLC_Click(object sender, EventArgs e)
        {
            PLC newPLC;
            PLCSketch.UI.CreatePLCForm dlgPLC = new PLCSketch.UI.CreatePLCForm(this.Project);
            if (dlgPLC.ShowDialog() == DialogResult.OK)
            {
                newPLC = dlgPLC.PLC as PLC;
                App.CurrentProject.Changed = true;
                this.Project.PLCs.Add(newPLC);
                newPLC.Settings.Kernel.Code = newPLC.Code;
                newPLC.Save();
                
                Hashtable mapTable;
                Compiler comp = new Compiler();
                comp.ReadLinkerFile(newPLC, out mapTable);
                newPLC.ReadMemoryAllocationLimits(ref mapTable);
                newPLC.Save();

                // An empty Area puts the node directly under the project node. Otherwise the node
                // goes under the area node whose text matches case-insensitively. If no such node
                // exists, a new PLCAreaNode is appended first.
                if (newPLC.Area == "")
                {
                    InsertPLCNode(newPLC, m_projectNode);
                }
                else
                {
                    PLCAreaNode areaNode = null;
                    foreach (TreeNode node in m_projectNode.Nodes)
                    {
                        if (node is PLCAreaNode && node.Text.ToLower() == newPLC.Area.ToLower())
                        {
                            areaNode = node as PLCAreaNode;
                            break;
                        }
                    }
                    if (areaNode != null)
                    {
                        InsertPLCNode(newPLC, areaNode);
                    }
                    else
                    {
                        areaNode = new PLCAreaNode(newPLC.Area);
                        m_projectNode.Nodes.Add(areaNode);
                        InsertPLCNode(newPLC, areaNode);
                    }
                }

                RefillPLC();
            }
        }

        /// <summary>
        /// Each new PLCNode is inserted at index 0, so the most recently added PLC appears first
        /// under its parent.
        /// </summary>
        private void InsertPLCNode(PLC newPLC, TreeNode parentnode)
        {
            int ii = 0;
            PLCNode node = new PLCNode(newPLC);
            parentnode.Nodes.Insert(ii++, node);
        }

        #endregion

        #region Library Trw
        private void trwLibrary_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {

            // On right-click, the library menu opens only when the selected node lies below the
            // user node: its FullPath must be longer than m_usernode.Text and start with it.
            // Example: with a user node text of User, the path User\Pumps qualifies. User itself
            // does not, because its length is not greater.
            if (trwLibrary.SelectedNode != null &&
                m_usernode != null &&
                e.Button == MouseButtons.Right &&
                trwLibrary.SelectedNode.FullPath.Length > m_usernode.Text.Length &&
                trwLibrary.SelectedNode.FullPath.Substring(0, m_usernode.Text.Length) == m_usernode.Text)
            {
                mnuLibrary.Show(trwLibrary, new Point(e.X, e.Y));
            }
        }
        #endregion

        #region HMI
        /// <summary>
        /// Shows the HMI menu when trwTele's selected node is an HMITreeNode or an HMIsNode. Paste
        /// is enabled only when m_copyhmi holds an HMI. Copy, delete and properties are enabled
        /// from whether trwExplorer's selected node is an HMITreeNode.
        /// </summary>
        private void trwTele_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            if (trwTele.SelectedNode != null)
            {
                if (trwTele.SelectedNode is HMITreeNode ||
                    trwTele.SelectedNode is HMIsNode)
                {
                    m_mnuHMIPaste.Enabled = (m_copyhmi != null);
                    m_mnuHMICopy.Enabled = trwExplorer.SelectedNode is HMITreeNode;
                    m_mnuHMIDelete.Enabled = trwExplorer.SelectedNode is HMITreeNode;
                    m_mnuHMIProperties.Enabled = trwExplorer.SelectedNode is HMITreeNode;
                    
                    Point p = new Point(e.X, e.Y);
                    m_mnuHMIExplorer.Show(trwTele, p);
                }
            }
        }
        #endregion
    }
}
