/*
 * Shows every EU in App.EUs in a three-column list view and lets the user add, edit and delete
 * entries through UIEU dialogs. FillEUs reloads the application entries and, when a project is
 * open, the project's entries. It then rebuilds the rows, storing each EU object in its row. A
 * confirmed add, or any edit, calls FillEUs again. New global entries get IDs counting up from
 * 10000 and project-local ones from 90000. Deleting an entry removes its .sen file from either the
 * documents Sensori folder or the project's Sensori folder.
 */
namespace PLCSketch.UI
{
    using RalroVio.Controls;
    using PLCSketch;
    using PLCSketch.Properties;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.IO;
    using System.Windows.Forms;

    public class UIEUList : Form
    {
        private IContainer components = null;
        private exButton btnAdd;
        private exButton btnDelete;
        private exButton btnModify;
        private TitleBar panBottom;
        protected exButton btnClose;
        private ColumnHeader colName;
        private ColumnHeader colHWType;
        private ColumnHeader cmbRangeType;
        private exButton btnAddLocal;
        private ToolTip tlt;
        private ListView lswSensors;

        public UIEUList()
        {
            this.InitializeComponent();
            this.FillEUs();
            this.lswSensors.SelectedIndexChanged += new EventHandler(this.lswSensors_SelectedIndexChanged);
            // Double-clicking a row runs the same handler as the Modify button.
            this.lswSensors.DoubleClick += new EventHandler(this.btnModify_Click);
            this.btnClose.Click += new EventHandler(this.btnClose_Click);
            // Local entries are stored under App.CurrentProject, so adding one is only offered
            // while a project is open.
            if (App.CurrentProject == null)
            {
                this.btnAddLocal.Visible = false;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void FillEUs()
        {
            // Reloading on every call makes the rows show whatever the UIEU dialog has just saved.
            App.LoadEUs();
            if (App.CurrentProject != null)
            {
                App.CurrentProject.LoadEUs();
            }
            this.lswSensors.Items.Clear();
            foreach (EU eu in App.EUs)
            {
                // The first subitem is the item's main text; the other two fill the hardware-type
                // and range columns, in the order the columns were added.
                ListViewItem.ListViewSubItem[] textArray1 = new ListViewItem.ListViewSubItem[] { new ListViewItem.ListViewSubItem(), null, null };
                textArray1[0].Text = eu.Name;
                textArray1[1] = new ListViewItem.ListViewSubItem();
                textArray1[1].Text = ADCSetting.TypeName(eu.CompatibleHardwareType);
                textArray1[2] = new ListViewItem.ListViewSubItem();
                textArray1[2].Text = EU.GetRangeDescription(eu.Range);
                ListViewItem item1 = new ListViewItem(textArray1, 0);
                // Modify and Delete read the EU back from the selected row's Tag.
                item1.Tag = eu;
                this.lswSensors.Items.Add(item1);
                // Project-local entries are shown on a light-yellow background.
                if (eu.CustomProjectEU)
                {
                    item1.BackColor = Color.LightYellow;
                }
            }
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIEUList));
            this.lswSensors = new System.Windows.Forms.ListView();
            this.colName = new System.Windows.Forms.ColumnHeader();
            this.colHWType = new System.Windows.Forms.ColumnHeader();
            this.cmbRangeType = new System.Windows.Forms.ColumnHeader();
            this.btnAdd = new RalroVio.Controls.exButton();
            this.btnDelete = new RalroVio.Controls.exButton();
            this.btnModify = new RalroVio.Controls.exButton();
            this.panBottom = new RalroVio.Controls.TitleBar();
            this.btnClose = new RalroVio.Controls.exButton();
            this.btnAddLocal = new RalroVio.Controls.exButton();
            this.tlt = new System.Windows.Forms.ToolTip(this.components);
            this.panBottom.SuspendLayout();
            this.SuspendLayout();
            // 
            // lswSensors
            // 
            this.lswSensors.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.lswSensors.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colName,
            this.colHWType,
            this.cmbRangeType});
            this.lswSensors.FullRowSelect = true;
            this.lswSensors.GridLines = true;
            this.lswSensors.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            resources.ApplyResources(this.lswSensors, "lswSensors");
            this.lswSensors.MultiSelect = false;
            this.lswSensors.Name = "lswSensors";
            this.lswSensors.UseCompatibleStateImageBehavior = false;
            this.lswSensors.View = System.Windows.Forms.View.Details;
            // 
            // colName
            // 
            resources.ApplyResources(this.colName, "colName");
            // 
            // colHWType
            // 
            resources.ApplyResources(this.colHWType, "colHWType");
            // 
            // cmbRangeType
            // 
            resources.ApplyResources(this.cmbRangeType, "cmbRangeType");
            // 
            // btnAdd
            // 
            this.btnAdd.BackColor = System.Drawing.SystemColors.Window;
            this.btnAdd.ButtonBorderColor = System.Drawing.Color.Black;
            this.btnAdd.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.btnAdd.ButtonStartColor = System.Drawing.Color.DarkBlue;
            this.btnAdd.Caption = "Nuovo";
            this.btnAdd.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnAdd.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnAdd.ForeColor = System.Drawing.Color.White;
            this.btnAdd.Image = global::PLCSketch.Properties.Resources.piu;
            resources.ApplyResources(this.btnAdd, "btnAdd");
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Radius = 9;
            this.tlt.SetToolTip(this.btnAdd, resources.GetString("btnAdd.ToolTip"));
            this.btnAdd.TrasparentColor = System.Drawing.Color.Purple;
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // btnDelete
            // 
            this.btnDelete.BackColor = System.Drawing.SystemColors.Window;
            this.btnDelete.ButtonBorderColor = System.Drawing.Color.Black;
            this.btnDelete.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.btnDelete.ButtonStartColor = System.Drawing.Color.DarkBlue;
            this.btnDelete.Caption = "Elimina";
            this.btnDelete.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnDelete.DialogResult = System.Windows.Forms.DialogResult.None;
            resources.ApplyResources(this.btnDelete, "btnDelete");
            this.btnDelete.ForeColor = System.Drawing.Color.White;
            this.btnDelete.Image = global::PLCSketch.Properties.Resources.croce2;
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Radius = 9;
            this.btnDelete.TrasparentColor = System.Drawing.Color.Purple;
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // btnModify
            // 
            this.btnModify.BackColor = System.Drawing.SystemColors.Window;
            this.btnModify.ButtonBorderColor = System.Drawing.Color.Black;
            this.btnModify.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.btnModify.ButtonStartColor = System.Drawing.Color.DarkBlue;
            this.btnModify.Caption = "Modifica";
            this.btnModify.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnModify.DialogResult = System.Windows.Forms.DialogResult.None;
            resources.ApplyResources(this.btnModify, "btnModify");
            this.btnModify.ForeColor = System.Drawing.Color.White;
            this.btnModify.Image = global::PLCSketch.Properties.Resources.modify;
            this.btnModify.Name = "btnModify";
            this.btnModify.Radius = 9;
            this.btnModify.TrasparentColor = System.Drawing.Color.Purple;
            this.btnModify.Click += new System.EventHandler(this.btnModify_Click);
            // 
            // panBottom
            // 
            this.panBottom.Angle = 45F;
            this.panBottom.Border = true;
            this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
            this.panBottom.Controls.Add(this.btnAddLocal);
            this.panBottom.Controls.Add(this.btnClose);
            this.panBottom.Controls.Add(this.btnAdd);
            this.panBottom.Controls.Add(this.btnModify);
            this.panBottom.Controls.Add(this.btnDelete);
            resources.ApplyResources(this.panBottom, "panBottom");
            this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
            this.panBottom.ForeColor = System.Drawing.Color.White;
            this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.panBottom.Name = "panBottom";
            this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
            this.panBottom.Title = null;
            this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Middle;
            // 
            // btnClose
            // 
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.BackColor = System.Drawing.SystemColors.Control;
            this.btnClose.ButtonBorderColor = System.Drawing.Color.Black;
            this.btnClose.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.btnClose.ButtonStartColor = System.Drawing.Color.DarkBlue;
            this.btnClose.Caption = "Ok";
            this.btnClose.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnClose.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnClose.ForeColor = System.Drawing.Color.White;
            this.btnClose.Image = global::PLCSketch.Properties.Resources.check;
            this.btnClose.Name = "btnClose";
            this.btnClose.Radius = 8;
            this.btnClose.TrasparentColor = System.Drawing.Color.Purple;
            // 
            // btnAddLocal
            // 
            this.btnAddLocal.BackColor = System.Drawing.SystemColors.Window;
            this.btnAddLocal.ButtonBorderColor = System.Drawing.Color.Black;
            this.btnAddLocal.ButtonEndColor = System.Drawing.Color.LightBlue;
            this.btnAddLocal.ButtonStartColor = System.Drawing.Color.DarkBlue;
            this.btnAddLocal.Caption = "Nuovo Locale";
            this.btnAddLocal.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnAddLocal.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnAddLocal.ForeColor = System.Drawing.Color.White;
            this.btnAddLocal.Image = global::PLCSketch.Properties.Resources.piu;
            resources.ApplyResources(this.btnAddLocal, "btnAddLocal");
            this.btnAddLocal.Name = "btnAddLocal";
            this.btnAddLocal.Radius = 9;
            this.tlt.SetToolTip(this.btnAddLocal, resources.GetString("btnAddLocal.ToolTip"));
            this.btnAddLocal.TrasparentColor = System.Drawing.Color.Purple;
            this.btnAddLocal.Click += new System.EventHandler(this.btnAddLocal_Click);
            // 
            // UIEUList
            // 
            resources.ApplyResources(this, "$this");
            this.BackColor = System.Drawing.SystemColors.Window;
            this.ControlBox = false;
            this.Controls.Add(this.panBottom);
            this.Controls.Add(this.lswSensors);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UIEUList";
            this.panBottom.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        /// <summary>
        /// Searches from 10000 for the lowest ID that no non-local entry uses; local entries are
        /// skipped, so a global ID may equal a local one. Example: with global IDs 10000 and 10001
        /// taken, the loop stops at 10002. The list is refilled only if the dialog returns OK.
        /// </summary>
        private void btnAdd_Click(object sender, EventArgs e)
        {
            EU eu = new EU();
            bool flag = false;
            int ID = 0;
            ID = 10000;
            for (; ID < int.MaxValue; ID++)
            {
                flag = false;
                foreach (EU current in App.EUs)
                {
                    if ((!current.CustomProjectEU) && (current.ID == ID))
                    {
                        flag = true;
                        break;
                    }
                }
                if (!flag)
                {
                    break;
                }
            }
            eu.ID = ID;
            UIEU ueu = new UIEU(eu, true);
            if (ueu.ShowDialog(this) == DialogResult.OK)
            {
                this.FillEUs();
            }
        }

        /// <summary>
        /// Uses the same search as btnAdd_Click, but starts at 90000 and checks only local entries.
        /// </summary>
        private void btnAddLocal_Click(object sender, EventArgs e)
        {
            EU eu = new EU();
            eu.CustomProjectEU = true;
            bool flag = false;
            int ID = 0;
            ID = 90000;
            for (; ID < int.MaxValue; ID++)
            {
                flag = false;
                foreach (EU current in App.EUs)
                {
                    if (current.CustomProjectEU && (current.ID == ID))
                    {
                        flag = true;
                        break;
                    }
                }
                if (!flag)
                {
                    break;
                }
            }
            eu.ID = ID;
            UIEU ueu = new UIEU(eu, true);
            if (ueu.ShowDialog(this) == DialogResult.OK)
            {
                this.FillEUs();
            }
        }

        /// <summary>
        /// Although its caption reads Ok, this button closes the modal dialog with
        /// DialogResult.Cancel.
        /// </summary>
        private void btnClose_Click(object sender, EventArgs e)
        {
            base.DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// Both kinds of entry refuse deletion when the ID is below 10000. The file name comes from
        /// the row's text, which is the entry name, plus ".sen". If that file is missing, nothing
        /// is deleted and the row stays. On success only the row is removed; FillEUs is not called.
        /// </summary>
        private void btnDelete_Click(object sender, EventArgs e)
        {
            if (this.lswSensors.SelectedItems.Count > 0)
            {
                EU tag = (EU)this.lswSensors.SelectedItems[0].Tag;
                if (!tag.CustomProjectEU)
                {
                    if (tag.ID < 10000)
                    {
                        MessageBox.Show(App.Resources.GetString("MESSAGE_EU_CANNOTDELETE_NOTUSEREU"), App.Resources.GetString("MESSAGE_CAPTION_EU"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        return;
                    }
                    if (MessageBox.Show(App.Resources.GetString("QUESTION_EU_DELETE"), App.Resources.GetString("MESSAGE_CAPTION_EU"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                    {
                        // Global entries are stored in the Sensori folder under the documents
                        // path.
                        FileInfo info = new FileInfo(new DirectoryInfo(App.GetDocumentsPath() + @"\Sensori").FullName + @"\" + this.lswSensors.SelectedItems[0].Text + ".sen");
                        if (info.Exists)
                        {
                            info.Delete();
                            this.lswSensors.SelectedItems[0].Remove();
                        }
                    }
                }
                else
                {
                    if (tag.ID < 10000)
                    {
                        MessageBox.Show(App.Resources.GetString("MESSAGE_EU_CANNOTDELETE_NOTUSEREU"), App.Resources.GetString("MESSAGE_CAPTION_EU"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        return;
                    }
                    if (MessageBox.Show(App.Resources.GetString("QUESTION_EU_DELETE"), App.Resources.GetString("MESSAGE_CAPTION_EU"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                    {
                        // Local entries are stored in the Sensori folder under the current
                        // project's path.
                        FileInfo info2 = new FileInfo(new DirectoryInfo(App.CurrentProject.Path + @"\Sensori").FullName + @"\" + this.lswSensors.SelectedItems[0].Text + ".sen");
                        if (info2.Exists)
                        {
                            info2.Delete();
                            this.lswSensors.SelectedItems[0].Remove();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Unlike the add handlers, the list is refilled whatever result the dialog returns.
        /// </summary>
        private void btnModify_Click(object sender, EventArgs e)
        {
            if (this.lswSensors.SelectedItems.Count > 0)
            {
                new UIEU((EU)this.lswSensors.SelectedItems[0].Tag, false).ShowDialog(this);
                this.FillEUs();
            }
        }

        /// <summary>
        /// MultiSelect is off, so at most one row is selected; Delete and Modify are enabled only
        /// while a row is selected.
        /// </summary>
        private void lswSensors_SelectedIndexChanged(object sender, EventArgs e)
        {
            bool flag = this.lswSensors.SelectedItems.Count > 0;
            this.btnDelete.Enabled = flag;
            this.btnModify.Enabled = flag;
        }
    }
}
