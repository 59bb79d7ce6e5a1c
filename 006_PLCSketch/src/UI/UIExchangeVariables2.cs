/*
 * Edits the TX and RX exchange variable lists of a DDCCompact in a modal dialog, working on
 * per-variable clones held in two ArrayLists instead of the plc's own lists. The constructor
 * clones both lists, and FillVariables rebuilds both ListViews from them after recomputing
 * addresses. Each row's Tag holds its variable object, and rows are added in list order, so a row
 * index is also the index in the working list. The add, modify, delete and move handlers change
 * the working lists, check the result with the static address calculation and rebuild or append
 * rows. Apply assigns the working lists back to the plc and recomputes its addresses; Cancel only
 * sets the dialog result.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.ServiceModel.Channels;
using System.ServiceModel;
using LorleLor;
using PLCSketch.Properties;
using RalroVio.Controls;
using SelriVo.Runtime;
using System.Text;
using System.Collections;
using PLCSketch.Resources;
using SelriVo.Designer;

namespace PLCSketch.UI
{
    public class UIExchangeVariables2 : System.Windows.Forms.Form
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.ColumnHeader colName;
        private System.Windows.Forms.ColumnHeader colType;
        private System.Windows.Forms.ColumnHeader colAddress;
        private ListView lswTXVariables;
        private TitleBar panBottom;
        protected exButton btnApply;
        private ContextMenu m_mnu;
        private ImageList imlMenu;
        public HelpProvider help;
        private exButton btnAddTX;
        private exButton btnDeleteTX;
        private exButton btnModifyTX;
        private TabControl tabctrl;
        private TabPage tabPage1;
        private TabPage tabPage2;
        private ListView lswRXVariables;
        private ColumnHeader columnHeader1;
        private ColumnHeader columnHeader2;
        private ColumnHeader columnHeader3;
        private ColumnHeader columnHeader4;
        private exButton btnModifyRX;
        private exButton btnDeleteRX;
        private exButton btnAddRX;
        private exButton btnCancel;
        private ColumnHeader colRemark;
        /// <summary>
        /// The PLC being edited; it is read for address calculation and written only when Apply is
        /// clicked.
        /// </summary>
        DDCCompact m_plc;
        /// <summary>
        /// Working copy of the TX variables, kept in the same order as the rows of lswTXVariables.
        /// </summary>
        ArrayList m_TXVariables;
        /// <summary>
        /// Working copy of the RX variables, kept in the same order as the rows of lswRXVariables.
        /// </summary>
        ArrayList m_RXVariables;
        /// <summary>
        /// Variables added or edited in this dialog, from both lists; Contains checks keep each
        /// object in it at most once.
        /// </summary>
        internal ArrayList m_ModifiedVariables;
        private exButton btnRXDw;
        private exButton btnRXUp;
        private exButton btnTXDw;
        private exButton btnTXUp;
        /// <summary>
        /// Variables deleted in this dialog, from both lists, each object added at most once.
        /// </summary>
        internal ArrayList m_RemovedVariables;

        /// <summary>
        /// Takes the PLC whose exchange lists are edited; the plc argument must not be null because
        /// it is dereferenced before any check.
        /// </summary>
        public UIExchangeVariables2(DDCCompact plc)
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            m_TXVariables = new ArrayList();
            m_RXVariables = new ArrayList();
            m_ModifiedVariables = new ArrayList();
            m_RemovedVariables = new ArrayList();

            m_plc = plc;
            // Recomputes addresses on the plc's own lists before they are cloned.
            plc.CalcExchangeTXAddresses();
            plc.CalcExchangeRXAddresses();
            // Each plc variable is cloned into the working list, so edits here act on the clones.
            foreach (XExchangeIOVariable v in plc.TXVariables)
            {
                m_TXVariables.Add(v.Clone());
            }

            foreach (XExchangeIOVariable v in plc.RXVariables)
            {
                m_RXVariables.Add(v.Clone());
            }

            // Builds both lists before the selection and double-click handlers below are attached.
            FillVariables();

            lswTXVariables.SelectedIndexChanged += new EventHandler(lswTXVariables_SelectedIndexChanged);
            lswRXVariables.SelectedIndexChanged += new EventHandler(lswRXVariables_SelectedIndexChanged);
            lswRXVariables.DoubleClick += new EventHandler(lswRXVariables_DoubleClick);
            lswTXVariables.DoubleClick += new EventHandler(lswTXVariables_DoubleClick);

        }

        /// <summary>
        /// Recomputes addresses on both working lists and then rebuilds every row from scratch.
        /// Every handler that removes, reorders or edits a variable calls this, so rows never show
        /// stale addresses. Because Clear drops the selection, callers that want a row selected
        /// afterwards must reselect it by index.
        /// </summary>
        void FillVariables()
        {
            lswRXVariables.Items.Clear();
            lswTXVariables.Items.Clear();
            // The boolean result of the static calculation is ignored here; the add and modify
            // handlers check it themselves before rebuilding.
            DDCCompact.CalcExchangeTXAddresses(m_TXVariables, m_plc);
            DDCCompact.CalcExchangeRXAddresses(m_RXVariables, m_plc);
            
            foreach (XExchangeAdvancedIOVariable v in m_TXVariables)
            {
                AddVariable(v, true, -1);
            }

            foreach (XExchangeAdvancedIOVariable v in m_RXVariables)
            {
                AddVariable(v, false, -1);
            }
        }

        /// <summary>
        /// Appends or inserts one row for v in the TX list when tx is true, otherwise in the RX
        /// list. An index below zero appends the row, and any other index inserts it at that
        /// position; every call shown passes -1. The columns are name, type text, address and
        /// remark.
        /// </summary>
        void AddVariable(XExchangeAdvancedIOVariable v, bool tx, int index)
        {
            ListViewItem item = new ListViewItem();
            item.Text = v.Name;
            item.Tag = v;

            ListViewItem.ListViewSubItem subitem = new ListViewItem.ListViewSubItem();
            // Checked in this order: a type carrying all COMPLEX bits shows only its structure
            // name, a structure array shows the name plus " Array[Len]", and any other type shows
            // its type text. For example, a type with the ARRAY bit set and Len 8 gets "[8]"
            // appended.
            if ((v.Type & Pin.Types.COMPLEX) == Pin.Types.COMPLEX)
                subitem.Text = v.StructureName;
            else if (v.Type == Pin.Types.STRUCTURE_ARRAY)
                subitem.Text = v.StructureName + " Array" + string.Format("[{0}]",v.Len);
            else
                subitem.Text = Pin.GetTextType(v.Type) + ((v.Type & Pin.Types.ARRAY) != 0 ? string.Format("[{0}]", v.Len) : "");
            item.SubItems.Add(subitem);

            subitem = new ListViewItem.ListViewSubItem();
            subitem.Text = v.Address;
            item.SubItems.Add(subitem);

            subitem = new ListViewItem.ListViewSubItem();
            subitem.Text = v.Remark;
            item.SubItems.Add(subitem);

            // Only the low four bits of the type select the color, so the index into TypeColors is
            // always between 0 and 15.
            item.ForeColor = Pin.TypeColors[(int)v.Type & 15];

            if (tx)
            {
                if (index < 0)
                    lswTXVariables.Items.Add(item);
                else
                    lswTXVariables.Items.Insert(index, item);
            }
            else
            {
                if (index < 0)
                    lswRXVariables.Items.Add(item);
                else
                    lswRXVariables.Items.Insert(index, item);
            }          
        }
        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIExchangeVariables2));
            this.lswTXVariables = new System.Windows.Forms.ListView();
            this.colName = new System.Windows.Forms.ColumnHeader();
            this.colType = new System.Windows.Forms.ColumnHeader();
            this.colAddress = new System.Windows.Forms.ColumnHeader();
            this.colRemark = new System.Windows.Forms.ColumnHeader();
            this.m_mnu = new System.Windows.Forms.ContextMenu();
            this.panBottom = new RalroVio.Controls.TitleBar();
            this.btnCancel = new RalroVio.Controls.exButton();
            this.btnApply = new RalroVio.Controls.exButton();
            this.imlMenu = new System.Windows.Forms.ImageList(this.components);
            this.help = new System.Windows.Forms.HelpProvider();
            this.btnAddTX = new RalroVio.Controls.exButton();
            this.lswRXVariables = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
            this.btnRXUp = new RalroVio.Controls.exButton();
            this.btnRXDw = new RalroVio.Controls.exButton();
            this.tabctrl = new System.Windows.Forms.TabControl();
            this.tabPage2 = new System.Windows.Forms.TabPage();
            this.btnModifyRX = new RalroVio.Controls.exButton();
            this.btnDeleteRX = new RalroVio.Controls.exButton();
            this.btnAddRX = new RalroVio.Controls.exButton();
            this.tabPage1 = new System.Windows.Forms.TabPage();
            this.btnTXDw = new RalroVio.Controls.exButton();
            this.btnTXUp = new RalroVio.Controls.exButton();
            this.btnModifyTX = new RalroVio.Controls.exButton();
            this.btnDeleteTX = new RalroVio.Controls.exButton();
            this.panBottom.SuspendLayout();
            this.tabctrl.SuspendLayout();
            this.tabPage2.SuspendLayout();
            this.tabPage1.SuspendLayout();
            this.SuspendLayout();
            // 
            // lswTXVariables
            // 
            resources.ApplyResources(this.lswTXVariables, "lswTXVariables");
            this.lswTXVariables.BackColor = System.Drawing.Color.White;
            this.lswTXVariables.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lswTXVariables.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colName,
            this.colType,
            this.colAddress,
            this.colRemark});
            this.lswTXVariables.ContextMenu = this.m_mnu;
            this.lswTXVariables.FullRowSelect = true;
            this.lswTXVariables.GridLines = true;
            this.lswTXVariables.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.help.SetHelpKeyword(this.lswTXVariables, resources.GetString("lswTXVariables.HelpKeyword"));
            this.help.SetHelpNavigator(this.lswTXVariables, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lswTXVariables.HelpNavigator"))));
            this.lswTXVariables.HideSelection = false;
            this.lswTXVariables.MultiSelect = false;
            this.lswTXVariables.Name = "lswTXVariables";
            this.help.SetShowHelp(this.lswTXVariables, ((bool)(resources.GetObject("lswTXVariables.ShowHelp"))));
            this.lswTXVariables.UseCompatibleStateImageBehavior = false;
            this.lswTXVariables.View = System.Windows.Forms.View.Details;
            // 
            // colName
            // 
            resources.ApplyResources(this.colName, "colName");
            // 
            // colType
            // 
            resources.ApplyResources(this.colType, "colType");
            // 
            // colAddress
            // 
            resources.ApplyResources(this.colAddress, "colAddress");
            // 
            // colRemark
            // 
            resources.ApplyResources(this.colRemark, "colRemark");
            // 
            // panBottom
            // 
            this.panBottom.Angle = 45F;
            this.panBottom.Border = true;
            this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
            this.panBottom.Controls.Add(this.btnCancel);
            this.panBottom.Controls.Add(this.btnApply);
            resources.ApplyResources(this.panBottom, "panBottom");
            this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
            this.panBottom.ForeColor = System.Drawing.Color.White;
            this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.panBottom.Name = "panBottom";
            this.help.SetShowHelp(this.panBottom, ((bool)(resources.GetObject("panBottom.ShowHelp"))));
            this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
            this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Center;
            this.panBottom.Title = null;
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
            this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnCancel.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnCancel.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnCancel.Caption = "Annulla";
            this.btnCancel.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.ForeColor = System.Drawing.Color.White;
            this.btnCancel.Image = global::PLCSketch.Properties.Resources.croce2;
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Radius = 8;
            this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
            this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnApply
            // 
            resources.ApplyResources(this.btnApply, "btnApply");
            this.btnApply.BackColor = System.Drawing.SystemColors.Control;
            this.btnApply.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnApply.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnApply.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnApply.Caption = "Chiudi";
            this.btnApply.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnApply.DialogResult = System.Windows.Forms.DialogResult.Abort;
            this.btnApply.ForeColor = System.Drawing.Color.White;
            this.btnApply.Image = global::PLCSketch.Properties.Resources.check2;
            this.btnApply.Name = "btnApply";
            this.btnApply.Radius = 8;
            this.help.SetShowHelp(this.btnApply, ((bool)(resources.GetObject("btnApply.ShowHelp"))));
            this.btnApply.TrasparentColor = System.Drawing.Color.Purple;
            this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
            // 
            // imlMenu
            // 
            this.imlMenu.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imlMenu.ImageStream")));
            this.imlMenu.TransparentColor = System.Drawing.Color.Purple;
            this.imlMenu.Images.SetKeyName(0, "");
            this.imlMenu.Images.SetKeyName(1, "");
            // 
            // HelpProvider
            // 
            resources.ApplyResources(this.help, "help");
            // 
            // btnAddTX
            // 
            resources.ApplyResources(this.btnAddTX, "btnAddTX");
            this.btnAddTX.BackColor = System.Drawing.SystemColors.Window;
            this.btnAddTX.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnAddTX.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnAddTX.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnAddTX.Caption = "Aggiungi";
            this.btnAddTX.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnAddTX.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnAddTX.ForeColor = System.Drawing.Color.White;
            this.btnAddTX.Image = global::PLCSketch.Properties.Resources.piu1;
            this.btnAddTX.Name = "btnAddTX";
            this.btnAddTX.Radius = 9;
            this.help.SetShowHelp(this.btnAddTX, ((bool)(resources.GetObject("btnAddTX.ShowHelp"))));
            this.btnAddTX.TrasparentColor = System.Drawing.Color.Purple;
            this.btnAddTX.Click += new System.EventHandler(this.btnAddTX_Click);
            // 
            // lswRXVariables
            // 
            resources.ApplyResources(this.lswRXVariables, "lswRXVariables");
            this.lswRXVariables.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lswRXVariables.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2,
            this.columnHeader3,
            this.columnHeader4});
            this.lswRXVariables.ContextMenu = this.m_mnu;
            this.lswRXVariables.FullRowSelect = true;
            this.lswRXVariables.GridLines = true;
            this.lswRXVariables.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.help.SetHelpKeyword(this.lswRXVariables, resources.GetString("lswRXVariables.HelpKeyword"));
            this.help.SetHelpNavigator(this.lswRXVariables, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("lswRXVariables.HelpNavigator"))));
            this.lswRXVariables.HideSelection = false;
            this.lswRXVariables.MultiSelect = false;
            this.lswRXVariables.Name = "lswRXVariables";
            this.help.SetShowHelp(this.lswRXVariables, ((bool)(resources.GetObject("lswRXVariables.ShowHelp"))));
            this.lswRXVariables.UseCompatibleStateImageBehavior = false;
            this.lswRXVariables.View = System.Windows.Forms.View.Details;
            // 
            // columnHeader1
            // 
            resources.ApplyResources(this.columnHeader1, "columnHeader1");
            // 
            // columnHeader2
            // 
            resources.ApplyResources(this.columnHeader2, "columnHeader2");
            // 
            // columnHeader3
            // 
            resources.ApplyResources(this.columnHeader3, "columnHeader3");
            // 
            // columnHeader4
            // 
            resources.ApplyResources(this.columnHeader4, "columnHeader4");
            // 
            // btnRXUp
            // 
            resources.ApplyResources(this.btnRXUp, "btnRXUp");
            this.btnRXUp.BackColor = System.Drawing.SystemColors.Window;
            this.btnRXUp.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnRXUp.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnRXUp.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnRXUp.Caption = "Sposta Sopra";
            this.btnRXUp.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnRXUp.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnRXUp.ForeColor = System.Drawing.Color.White;
            this.btnRXUp.Image = null;
            this.btnRXUp.Name = "btnRXUp";
            this.btnRXUp.Radius = 9;
            this.help.SetShowHelp(this.btnRXUp, ((bool)(resources.GetObject("btnRXUp.ShowHelp"))));
            this.btnRXUp.TrasparentColor = System.Drawing.Color.Purple;
            this.btnRXUp.Click += new System.EventHandler(this.btnRXUp_Click);
            // 
            // btnRXDw
            // 
            resources.ApplyResources(this.btnRXDw, "btnRXDw");
            this.btnRXDw.BackColor = System.Drawing.SystemColors.Window;
            this.btnRXDw.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnRXDw.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnRXDw.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnRXDw.Caption = "Sposta Sotto";
            this.btnRXDw.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnRXDw.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnRXDw.ForeColor = System.Drawing.Color.White;
            this.btnRXDw.Image = null;
            this.btnRXDw.Name = "btnRXDw";
            this.btnRXDw.Radius = 9;
            this.help.SetShowHelp(this.btnRXDw, ((bool)(resources.GetObject("btnRXDw.ShowHelp"))));
            this.btnRXDw.TrasparentColor = System.Drawing.Color.Purple;
            this.btnRXDw.Click += new System.EventHandler(this.btnRXDw_Click);
            // 
            // tabctrl
            // 
            this.tabctrl.Controls.Add(this.tabPage2);
            this.tabctrl.Controls.Add(this.tabPage1);
            resources.ApplyResources(this.tabctrl, "tabctrl");
            this.tabctrl.Name = "tabctrl";
            this.tabctrl.SelectedIndex = 0;
            this.help.SetShowHelp(this.tabctrl, ((bool)(resources.GetObject("tabctrl.ShowHelp"))));
            // 
            // tabPage2
            // 
            this.tabPage2.Controls.Add(this.btnRXDw);
            this.tabPage2.Controls.Add(this.btnRXUp);
            this.tabPage2.Controls.Add(this.lswRXVariables);
            this.tabPage2.Controls.Add(this.btnModifyRX);
            this.tabPage2.Controls.Add(this.btnDeleteRX);
            this.tabPage2.Controls.Add(this.btnAddRX);
            resources.ApplyResources(this.tabPage2, "tabPage2");
            this.tabPage2.Name = "tabPage2";
            this.help.SetShowHelp(this.tabPage2, ((bool)(resources.GetObject("tabPage2.ShowHelp"))));
            this.tabPage2.UseVisualStyleBackColor = true;
            // 
            // btnModifyRX
            // 
            resources.ApplyResources(this.btnModifyRX, "btnModifyRX");
            this.btnModifyRX.BackColor = System.Drawing.SystemColors.Window;
            this.btnModifyRX.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnModifyRX.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnModifyRX.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnModifyRX.Caption = "Modifica";
            this.btnModifyRX.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnModifyRX.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnModifyRX.ForeColor = System.Drawing.Color.White;
            this.btnModifyRX.Image = global::PLCSketch.Properties.Resources.modify;
            this.btnModifyRX.Name = "btnModifyRX";
            this.btnModifyRX.Radius = 9;
            this.help.SetShowHelp(this.btnModifyRX, ((bool)(resources.GetObject("btnModifyRX.ShowHelp"))));
            this.btnModifyRX.TrasparentColor = System.Drawing.Color.Purple;
            this.btnModifyRX.Click += new System.EventHandler(this.btnModifyRX_Click);
            // 
            // btnDeleteRX
            // 
            resources.ApplyResources(this.btnDeleteRX, "btnDeleteRX");
            this.btnDeleteRX.BackColor = System.Drawing.SystemColors.Window;
            this.btnDeleteRX.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnDeleteRX.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnDeleteRX.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnDeleteRX.Caption = "Elimina";
            this.btnDeleteRX.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnDeleteRX.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnDeleteRX.ForeColor = System.Drawing.Color.White;
            this.btnDeleteRX.Image = global::PLCSketch.Properties.Resources.croce2;
            this.btnDeleteRX.Name = "btnDeleteRX";
            this.btnDeleteRX.Radius = 9;
            this.help.SetShowHelp(this.btnDeleteRX, ((bool)(resources.GetObject("btnDeleteRX.ShowHelp"))));
            this.btnDeleteRX.TrasparentColor = System.Drawing.Color.Purple;
            this.btnDeleteRX.Click += new System.EventHandler(this.btnDeleteRX_Click);
            // 
            // btnAddRX
            // 
            resources.ApplyResources(this.btnAddRX, "btnAddRX");
            this.btnAddRX.BackColor = System.Drawing.SystemColors.Window;
            this.btnAddRX.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnAddRX.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnAddRX.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnAddRX.Caption = "Aggiungi";
            this.btnAddRX.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnAddRX.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnAddRX.ForeColor = System.Drawing.Color.White;
            this.btnAddRX.Image = global::PLCSketch.Properties.Resources.piu1;
            this.btnAddRX.Name = "btnAddRX";
            this.btnAddRX.Radius = 9;
            this.help.SetShowHelp(this.btnAddRX, ((bool)(resources.GetObject("btnAddRX.ShowHelp"))));
            this.btnAddRX.TrasparentColor = System.Drawing.Color.Purple;
            this.btnAddRX.Click += new System.EventHandler(this.btnAddRX_Click);
            // 
            // tabPage1
            // 
            this.tabPage1.Controls.Add(this.btnTXDw);
            this.tabPage1.Controls.Add(this.btnTXUp);
            this.tabPage1.Controls.Add(this.lswTXVariables);
            this.tabPage1.Controls.Add(this.btnAddTX);
            this.tabPage1.Controls.Add(this.btnModifyTX);
            this.tabPage1.Controls.Add(this.btnDeleteTX);
            resources.ApplyResources(this.tabPage1, "tabPage1");
            this.tabPage1.Name = "tabPage1";
            this.help.SetShowHelp(this.tabPage1, ((bool)(resources.GetObject("tabPage1.ShowHelp"))));
            this.tabPage1.UseVisualStyleBackColor = true;
            // 
            // btnTXDw
            // 
            resources.ApplyResources(this.btnTXDw, "btnTXDw");
            this.btnTXDw.BackColor = System.Drawing.SystemColors.Window;
            this.btnTXDw.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnTXDw.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnTXDw.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnTXDw.Caption = "Sposta Sotto";
            this.btnTXDw.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnTXDw.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnTXDw.ForeColor = System.Drawing.Color.White;
            this.btnTXDw.Image = null;
            this.btnTXDw.Name = "btnTXDw";
            this.btnTXDw.Radius = 9;
            this.help.SetShowHelp(this.btnTXDw, ((bool)(resources.GetObject("btnTXDw.ShowHelp"))));
            this.btnTXDw.TrasparentColor = System.Drawing.Color.Purple;
            this.btnTXDw.Click += new System.EventHandler(this.btnTXDw_Click);
            // 
            // btnTXUp
            // 
            resources.ApplyResources(this.btnTXUp, "btnTXUp");
            this.btnTXUp.BackColor = System.Drawing.SystemColors.Window;
            this.btnTXUp.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnTXUp.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnTXUp.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnTXUp.Caption = "Sposta Sopra";
            this.btnTXUp.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnTXUp.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnTXUp.ForeColor = System.Drawing.Color.White;
            this.btnTXUp.Image = null;
            this.btnTXUp.Name = "btnTXUp";
            this.btnTXUp.Radius = 9;
            this.help.SetShowHelp(this.btnTXUp, ((bool)(resources.GetObject("btnTXUp.ShowHelp"))));
            this.btnTXUp.TrasparentColor = System.Drawing.Color.Purple;
            this.btnTXUp.Click += new System.EventHandler(this.btnTXUp_Click);
            // 
            // btnModifyTX
            // 
            resources.ApplyResources(this.btnModifyTX, "btnModifyTX");
            this.btnModifyTX.BackColor = System.Drawing.SystemColors.Window;
            this.btnModifyTX.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnModifyTX.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnModifyTX.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnModifyTX.Caption = "Modifica";
            this.btnModifyTX.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnModifyTX.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnModifyTX.ForeColor = System.Drawing.Color.White;
            this.btnModifyTX.Image = global::PLCSketch.Properties.Resources.modify;
            this.btnModifyTX.Name = "btnModifyTX";
            this.btnModifyTX.Radius = 9;
            this.help.SetShowHelp(this.btnModifyTX, ((bool)(resources.GetObject("btnModifyTX.ShowHelp"))));
            this.btnModifyTX.TrasparentColor = System.Drawing.Color.Purple;
            this.btnModifyTX.Click += new System.EventHandler(this.btnModifyTX_Click);
            // 
            // btnDeleteTX
            // 
            resources.ApplyResources(this.btnDeleteTX, "btnDeleteTX");
            this.btnDeleteTX.BackColor = System.Drawing.SystemColors.Window;
            this.btnDeleteTX.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnDeleteTX.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnDeleteTX.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnDeleteTX.Caption = "Elimina";
            this.btnDeleteTX.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnDeleteTX.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnDeleteTX.ForeColor = System.Drawing.Color.White;
            this.btnDeleteTX.Image = global::PLCSketch.Properties.Resources.croce2;
            this.btnDeleteTX.Name = "btnDeleteTX";
            this.btnDeleteTX.Radius = 9;
            this.help.SetShowHelp(this.btnDeleteTX, ((bool)(resources.GetObject("btnDeleteTX.ShowHelp"))));
            this.btnDeleteTX.TrasparentColor = System.Drawing.Color.Purple;
            this.btnDeleteTX.Click += new System.EventHandler(this.btnDeleteTX_Click);
            // 
            // UIExchangeVariables2
            // 
            resources.ApplyResources(this, "$this");
            this.BackColor = System.Drawing.SystemColors.Window;
            this.ControlBox = false;
            this.Controls.Add(this.tabctrl);
            this.Controls.Add(this.panBottom);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
            this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UIExchangeVariables2";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.panBottom.ResumeLayout(false);
            this.tabctrl.ResumeLayout(false);
            this.tabPage2.ResumeLayout(false);
            this.tabPage1.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// Hands the working lists to the plc and recomputes the plc's addresses, so the order and
        /// contents edited here become the plc's lists.
        /// </summary>
        void btnApply_Click(object sender, System.EventArgs e)
        {
            m_plc.TXVariables = m_TXVariables;
            m_plc.RXVariables = m_RXVariables;
            m_plc.CalcExchangeTXAddresses();
            m_plc.CalcExchangeRXAddresses();
            // Setting DialogResult closes the modal form with OK.
            DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Leaves the plc's lists unassigned; only the dialog result is set.
        /// </summary>
        void btnCancel_Click(object sender, System.EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
        }

        

        /// <summary>
        /// Enables the TX modify, delete and move buttons only when a row is selected and its
        /// variable is not Protected. Up and Down stay enabled even on the first or last row, so
        /// their click handlers check the bounds themselves.
        /// </summary>
        void lswTXVariables_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            ListView l = sender as ListView;
            l.ContextMenu = null;
            if (l.SelectedItems.Count > 0)
            {
                // The Tag is cast to Variable, so every Tag must be a Variable or derive from it.
                if (((Variable)l.SelectedItems[0].Tag).Protected == false)
                {
                    btnModifyTX.Enabled = true;
                    btnDeleteTX.Enabled = true;
                    btnTXUp.Enabled = true;
                    btnTXDw.Enabled = true;               
                }
                else
                {
                    btnDeleteTX.Enabled = false;
                    btnModifyTX.Enabled = false;
                    btnTXUp.Enabled = false;
                    btnTXDw.Enabled = false;
                }
            }
            else
            {
                btnDeleteTX.Enabled = false;
                btnModifyTX.Enabled = false;
                btnTXUp.Enabled = false;
                btnTXDw.Enabled = false;
            }
        }
        /// <summary>
        /// RX counterpart of the TX selection handler, with the same rule for enabling the buttons.
        /// </summary>
        void lswRXVariables_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            ListView l = sender as ListView;
            l.ContextMenu = null;
            if (l.SelectedItems.Count > 0)
            {

                if (((Variable)l.SelectedItems[0].Tag).Protected == false)
                {
                    btnModifyRX.Enabled = true;
                    btnDeleteRX.Enabled = true;
                    btnRXUp.Enabled = true;
                    btnRXDw.Enabled = true; 
                }
                else
                {
                    btnDeleteRX.Enabled = false;
                    btnModifyRX.Enabled = false;
                    btnRXUp.Enabled = false;
                    btnRXDw.Enabled = false;
                }
            }
            else
            {
                btnDeleteRX.Enabled = false;
                btnModifyRX.Enabled = false;
                btnRXUp.Enabled = false;
                btnRXDw.Enabled = false;
            }
        }

        /// <summary>
        /// Double-click opens the editor without going through the button, so this repeats the
        /// selection and Protected checks that the modify handler does not perform.
        /// </summary>
        private void lswTXVariables_DoubleClick(object sender, EventArgs e)
        {
            if (lswTXVariables.SelectedItems.Count > 0)
            {
                if (((Variable)lswTXVariables.SelectedItems[0].Tag).Protected == false)
                    btnModifyTX_Click(null, null);
            }
        }

        /// <summary>
        /// RX counterpart of the TX double-click handler.
        /// </summary>
        private void lswRXVariables_DoubleClick(object sender, EventArgs e)
        {
            if (lswRXVariables.SelectedItems.Count > 0)
            {
                if (((Variable)lswRXVariables.SelectedItems[0].Tag).Protected == false)
                    btnModifyRX_Click(null, null);
            }
        }

        /// <summary>
        /// New TX variables start as readable and writeable. The editor receives the working list
        /// together with the new object, and nothing is stored unless the editor returns OK.
        /// </summary>
        private void btnAddTX_Click(object sender, EventArgs e)
        {
            XExchangeAdvancedIOVariable v = new XExchangeAdvancedIOVariable();
            v.Readable = true;
            v.Writeable = true;

            UIModifyExchangeVariable2 exvar = new UIModifyExchangeVariable2(v, m_TXVariables);
            if (exvar.ShowDialog() == DialogResult.OK)
            {
                // The variable is added before the check so that the address calculation includes
                // it.
                m_TXVariables.Add(v);

                // A false result means the list no longer fits its exchange area; the new variable
                // is then taken out again and no row is created.
                if (DDCCompact.CalcExchangeTXAddresses(m_TXVariables,m_plc))
                {
                    // On success only one row is appended instead of a full rebuild, and the
                    // addresses for the list were computed just above.
                    AddVariable(v, true, -1);

                    if (!m_ModifiedVariables.Contains(v))
                        m_ModifiedVariables.Add(v);
                }
                else
                {
                    MessageBox.Show(ResStrings.MESSAGE_FILLEDXAREA, App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    m_TXVariables.Remove(v);
                }
        
            }
        }
        

        /// <summary>
        /// RX counterpart of adding a TX variable, except that new RX variables are readable but
        /// not writeable.
        /// </summary>
        private void btnAddRX_Click(object sender, EventArgs e)
        {
            XExchangeAdvancedIOVariable v = new XExchangeAdvancedIOVariable();
            v.Readable = true;
            v.Writeable = false;

            UIModifyExchangeVariable2 exvar = new UIModifyExchangeVariable2(v, m_RXVariables);
            if (exvar.ShowDialog() == DialogResult.OK)
            {
                m_RXVariables.Add(v);

                if (DDCCompact.CalcExchangeRXAddresses(m_RXVariables, m_plc))
                {
                    AddVariable(v, false, -1);

                    if (!m_ModifiedVariables.Contains(v))
                        m_ModifiedVariables.Add(v);
                }
                else
                {
                    MessageBox.Show(ResStrings.MESSAGE_FILLEDXAREA, App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    m_RXVariables.Remove(v);
                }
            }
        }

        /// <summary>
        /// Deletes the selected TX variable after a Yes answer. Protected variables are skipped
        /// even though their button is already disabled.
        /// </summary>
        private void btnDeleteTX_Click(object sender, EventArgs e)
        {
            if (lswTXVariables.SelectedItems.Count > 0)
            {
                if (((XExchangeAdvancedIOVariable)lswTXVariables.SelectedItems[0].Tag).Protected == false)
                {
                    XExchangeAdvancedIOVariable v = (XExchangeAdvancedIOVariable)lswTXVariables.SelectedItems[0].Tag;
                    if (MessageBox.Show(string.Format(
                                            App.Resources.GetString("QUESTION_DELETEVARIABLE"),
                                            v.Name),
                                            App.Resources.GetString("MESSAGE_CAPTION_DELETE"),
                                            MessageBoxButtons.YesNo,
                                            MessageBoxIcon.Question)
                                            == DialogResult.Yes)
                    {
                        m_TXVariables.Remove(v);
                        // Rebuilds the rows so the remaining variables show their recomputed
                        // addresses.
                        FillVariables();

                        // The deleted object is recorded even if it was added in this same session
                        // and also appears in m_ModifiedVariables.
                        if (!m_RemovedVariables.Contains(v))
                            m_RemovedVariables.Add(v);
                    }
                }
            }
        }

        /// <summary>
        /// RX counterpart of deleting a TX variable.
        /// </summary>
        private void btnDeleteRX_Click(object sender, EventArgs e)
        {
            if (lswRXVariables.SelectedItems.Count > 0)
            {
                if (((XExchangeAdvancedIOVariable)lswRXVariables.SelectedItems[0].Tag).Protected == false)
                {
                    XExchangeAdvancedIOVariable v = (XExchangeAdvancedIOVariable)lswRXVariables.SelectedItems[0].Tag;
                    if (MessageBox.Show(string.Format(
                                            App.Resources.GetString("QUESTION_DELETEVARIABLE"),
                                            v.Name),
                                            App.Resources.GetString("MESSAGE_CAPTION_DELETE"),
                                            MessageBoxButtons.YesNo,
                                            MessageBoxIcon.Question)
                                            == DialogResult.Yes)
                    {
                        m_RXVariables.Remove(v);
                        FillVariables();

                        if (!m_RemovedVariables.Contains(v))
                            m_RemovedVariables.Add(v);
                    }
                }
            }
        }

        /// <summary>
        /// The editor changes the variable in place; a copy is kept and swapped back into the
        /// collection if the area no longer fits, otherwise only a rebuild refreshes text and addresses.
        /// </summary>
        private void btnModifyTX_Click(object sender, EventArgs e)
        {
            // Assumes a row is selected; the button enablement and the double-click check are what
            // guarantee this.
            XExchangeAdvancedIOVariable v = (XExchangeAdvancedIOVariable)lswTXVariables.SelectedItems[0].Tag;
            XExchangeAdvancedIOVariable backup = (XExchangeAdvancedIOVariable)v.Clone();
            UIModifyExchangeVariable2 exvar = new UIModifyExchangeVariable2(v, m_TXVariables);
            if (exvar.ShowDialog() == DialogResult.OK)
            {
                // The selected row index is also the variable's index in m_TXVariables, because
                // FillVariables adds rows in list order.
                int index = lswTXVariables.SelectedIndices[0];

                if (!DDCCompact.CalcExchangeTXAddresses(m_TXVariables, m_plc))
                {
                    MessageBox.Show(ResStrings.MESSAGE_FILLEDXAREA, App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    // Puts the unedited clone back in the edited object's slot, so the rejected
                    // edit vanishes from the working list.
                    m_TXVariables[index] = backup;
                    if (m_ModifiedVariables.Contains(v))
                        m_ModifiedVariables[m_ModifiedVariables.IndexOf(v)] = backup;
                    FillVariables();
                    // FillVariables cleared the selection, so the same row is reselected by index;
                    // the row count is unchanged, so the index is still valid.
                    lswTXVariables.Items[index].Selected = true;
                    return;
                }

                // A rebuild is needed even on success, because the edit may have changed the type
                // text and shifted the addresses of later variables.
                FillVariables();
                lswTXVariables.Items[index].Selected = true;
         

                if (!m_ModifiedVariables.Contains(v))
                    m_ModifiedVariables.Add(v);

                lswTXVariables.Focus();
            }
        }

        /// <summary>
        /// RX counterpart of the TX modify handler, with the same backup and restore sequence.
        /// </summary>
        private void btnModifyRX_Click(object sender, EventArgs e)
        {
            XExchangeAdvancedIOVariable v = (XExchangeAdvancedIOVariable)lswRXVariables.SelectedItems[0].Tag;
            XExchangeAdvancedIOVariable backup = (XExchangeAdvancedIOVariable)v.Clone();
            UIModifyExchangeVariable2 exvar = new UIModifyExchangeVariable2(v, m_RXVariables);
            if (exvar.ShowDialog() == DialogResult.OK)
            {
                // The row index matches the position in m_RXVariables, which is what the restore
                // on failure relies on.
                int index = lswRXVariables.SelectedIndices[0];

                if (!DDCCompact.CalcExchangeRXAddresses(m_RXVariables, m_plc))
                {
                    MessageBox.Show(ResStrings.MESSAGE_FILLEDXAREA, App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    m_RXVariables[index] = backup;
                    if (m_ModifiedVariables.Contains(v))
                        m_ModifiedVariables[m_ModifiedVariables.IndexOf(v)] = backup;
                    FillVariables();
                    lswRXVariables.Items[index].Selected = true;
                    return;
                }

                FillVariables();
                lswRXVariables.Items[index].Selected = true;

                if (!m_ModifiedVariables.Contains(v))
                    m_ModifiedVariables.Add(v);

                lswRXVariables.Focus();
            }
        }

        /// <summary>
        /// Moves the selected RX variable one place up; the first row is excluded by the index &gt;
        /// 0 check. For example, with [A,B,C] and B at index 1, Remove gives [A,C] and Insert at 0
        /// gives [B,A,C].
        /// </summary>
        private void btnRXUp_Click(object sender, EventArgs e)
        {
            if (lswRXVariables.SelectedItems.Count > 0)
            {
                if (((XExchangeAdvancedIOVariable)lswRXVariables.SelectedItems[0].Tag).Protected == false && lswRXVariables.SelectedIndices[0] > 0)
                {
                    int index = lswRXVariables.SelectedIndices[0];
                    XExchangeAdvancedIOVariable v = (XExchangeAdvancedIOVariable)lswRXVariables.SelectedItems[0].Tag;
                    m_RXVariables.Remove(v);
                    m_RXVariables.Insert(index - 1, v);
                    // The rebuild recomputes addresses for the new order, and the moved row is
                    // then reselected at its new index and scrolled into view.
                    FillVariables();
                    lswRXVariables.Items[index - 1].Selected = true;
                    lswRXVariables.Focus();
                    lswRXVariables.Items[index - 1].EnsureVisible();
                }
            }
        }

        /// <summary>
        /// Moves the selected RX variable one place down; the last row is excluded. For example,
        /// with [A,B,C] and B at index 1, Remove gives [A,C] and Insert at 2 gives [A,C,B].
        /// </summary>
        private void btnRXDw_Click(object sender, EventArgs e)
        {
            if (lswRXVariables.SelectedItems.Count > 0)
            {
                // The bound Count - 1 keeps index + 1 within the list after removal and
                // reinsertion.
                if (((XExchangeAdvancedIOVariable)lswRXVariables.SelectedItems[0].Tag).Protected == false && lswRXVariables.SelectedIndices[0] < lswRXVariables.Items.Count - 1)
                {
                    int index = lswRXVariables.SelectedIndices[0];
                    XExchangeAdvancedIOVariable v = (XExchangeAdvancedIOVariable)lswRXVariables.SelectedItems[0].Tag;
                    m_RXVariables.Remove(v);
                    m_RXVariables.Insert(index + 1, v);
                    FillVariables();
                    lswRXVariables.Items[index + 1].Selected = true;
                    lswRXVariables.Focus();
                    lswRXVariables.Items[index + 1].EnsureVisible();
                }
            }
        }

        /// <summary>
        /// TX counterpart of moving up. Reordering is not recorded in m_ModifiedVariables; the new
        /// order reaches the plc only through Apply.
        /// </summary>
        private void btnTXUp_Click(object sender, EventArgs e)
        {
            if (lswTXVariables.SelectedItems.Count > 0)
            {
                if (((XExchangeAdvancedIOVariable)lswTXVariables.SelectedItems[0].Tag).Protected == false && lswTXVariables.SelectedIndices[0] > 0)
                {
                    int index = lswTXVariables.SelectedIndices[0];
                    XExchangeAdvancedIOVariable v = (XExchangeAdvancedIOVariable)lswTXVariables.SelectedItems[0].Tag;
                    m_TXVariables.Remove(v);
                    m_TXVariables.Insert(index - 1, v);
                    FillVariables();
                    lswTXVariables.Items[index - 1].Selected = true;
                    lswTXVariables.Focus();
                    lswTXVariables.Items[index - 1].EnsureVisible();
                }
            }
        }

        /// <summary>
        /// TX counterpart of moving down, with the same Remove-then-Insert step and the same bound
        /// check against the last row.
        /// </summary>
        private void btnTXDw_Click(object sender, EventArgs e)
        {
            if (lswTXVariables.SelectedItems.Count > 0)
            {
                if (((XExchangeAdvancedIOVariable)lswTXVariables.SelectedItems[0].Tag).Protected == false && lswTXVariables.SelectedIndices[0] < lswTXVariables.Items.Count - 1)
                {
                    int index = lswTXVariables.SelectedIndices[0];
                    XExchangeAdvancedIOVariable v = (XExchangeAdvancedIOVariable)lswTXVariables.SelectedItems[0].Tag;
                    m_TXVariables.Remove(v);
                    m_TXVariables.Insert(index + 1, v);
                    FillVariables();
                    lswTXVariables.Items[index + 1].Selected = true;
                    lswTXVariables.Focus();
                    lswTXVariables.Items[index + 1].EnsureVisible();
                }
            }
        }


    }
}
