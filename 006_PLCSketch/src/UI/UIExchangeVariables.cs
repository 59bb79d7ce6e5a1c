/*
 * Edits a PLC's TX and RX exchange-variable lists on private working copies, shown in two list
 * views on separate tabs. The constructor recalculates addresses on the PLC, clones every TX and
 * RX variable into its own ArrayList, fills the views and then hooks the selection and
 * double-click handlers. The add, modify, delete and move handlers change only the copies and then
 * call FillVariables or AddVariable to redraw the rows. Add and modify also check the static
 * address calculation and undo the change when it returns false. Only Apply assigns the copies
 * back to the PLC; added, edited and deleted variables are also tracked in two internal lists.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

using RalroVio.Controls;

using System.Runtime;

namespace PLCSketch.UI
{
	/// <summary>
	/// Summary description for UIExchangeVariables.
	/// </summary>
	public class UIExchangeVariables : System.Windows.Forms.Form
	{
		#region " Windows Form Designer generated code "

		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.ColumnHeader colName;
		private System.Windows.Forms.ColumnHeader colType;
		private System.Windows.Forms.ColumnHeader colAddress;
		private System.Windows.Forms.ListView lswTXVariables;
		private RalroVio.Controls.TitleBar panBottom;
		protected RalroVio.Controls.exButton btnApply;
		private System.Windows.Forms.ContextMenu m_mnu;
		private System.Windows.Forms.ImageList imlMenu;
		public System.Windows.Forms.HelpProvider help;
		private RalroVio.Controls.exButton btnAddTX;
		private RalroVio.Controls.exButton btnDeleteTX;
		private RalroVio.Controls.exButton btnModifyTX;
		private System.Windows.Forms.TabControl tabctrl;
		private System.Windows.Forms.TabPage tabPage1;
		private System.Windows.Forms.TabPage tabPage2;
		private System.Windows.Forms.ListView lswRXVariables;
		private System.Windows.Forms.ColumnHeader columnHeader1;
		private System.Windows.Forms.ColumnHeader columnHeader2;
		private System.Windows.Forms.ColumnHeader columnHeader3;
		private System.Windows.Forms.ColumnHeader columnHeader4;
		private RalroVio.Controls.exButton btnModifyRX;
		private RalroVio.Controls.exButton btnDeleteRX;
		private RalroVio.Controls.exButton btnAddRX;
		private RalroVio.Controls.exButton btnCancel;
		private System.Windows.Forms.ColumnHeader colRemark;
		/// <summary>
		/// The PLC being edited. Its lists are read in the constructor and replaced only in
		/// btnApply_Click; elsewhere it feeds the static address calculations and the register base
		/// in AddVariable.
		/// </summary>
		private DDCWce	m_plc = null;
		/// <summary>
		/// Working copy of the TX list. Its order matches the row order of lswTXVariables, because
		/// FillVariables adds one row per element in list order, so handlers use a view index as a
		/// list index.
		/// </summary>
		private ArrayList	m_TXVariables = null;
		private ArrayList	m_RXVariables = null;
		/// <summary>
		/// Variables added or edited in this session, each recorded once through a Contains check.
		/// A failed edit swaps the entry for its pre-edit clone.
		/// </summary>
		internal ArrayList m_ModifiedVariables = null;
		private RalroVio.Controls.exButton btnRXDw;
		private RalroVio.Controls.exButton btnRXUp;
		private RalroVio.Controls.exButton btnTXDw;
		private RalroVio.Controls.exButton btnTXUp;
		private System.Windows.Forms.ColumnHeader columnHeader6;
		private System.Windows.Forms.ColumnHeader columnHeader7;
		private System.Windows.Forms.ColumnHeader Scambio;
		private System.Windows.Forms.ColumnHeader columnHeader5;

		/// <summary>
		/// Variables deleted in this session, each recorded once. A variable may also remain in
		/// m_ModifiedVariables if it was edited before being deleted.
		/// </summary>
		internal System.Collections.ArrayList m_RemovedVariables = null;

		public UIExchangeVariables(DDCWce plc)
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

			// Addresses are computed on the PLC's own lists before cloning; FillVariables then
			// computes them again on the copies.
			plc.CalcExchangeTXAddresses();
			plc.CalcExchangeRXAddresses();

			foreach(XExchangeIOVariable v in plc.TXVariables)
				m_TXVariables.Add(v.Clone());
			foreach(XExchangeIOVariable v in plc.RXVariables)
				m_RXVariables.Add(v.Clone());

			// The views are filled before the handlers below are attached, so this first fill does
			// not run the selection handlers.
			FillVariables();

			lswTXVariables.SelectedIndexChanged += new EventHandler(lswTXVariables_SelectedIndexChanged);
			lswRXVariables.SelectedIndexChanged +=new EventHandler(lswRXVariables_SelectedIndexChanged);

			lswRXVariables.DoubleClick += new EventHandler(lswRXVariables_DoubleClick);
			lswTXVariables.DoubleClick += new EventHandler(lswTXVariables_DoubleClick);

		}

		/// <summary>
		/// Rebuilds both views from the working lists. Every edit path calls this, so each row's
		/// address and register text follow the current list order. The bool results of the address
		/// calculations are ignored here. Selection is lost, so callers reselect rows by index
		/// afterwards.
		/// </summary>
		private void FillVariables()
		{

			lswRXVariables.Items.Clear();
			lswTXVariables.Items.Clear();

			DDCWce.CalcExchangeTXAddresses(m_TXVariables,m_plc);
			DDCWce.CalcExchangeRXAddresses(m_RXVariables,m_plc);


			foreach(XExchangeIOVariable v in m_TXVariables)
				AddVariable(v,true,-1);
			
			foreach(XExchangeIOVariable v in m_RXVariables)
				AddVariable(v,false,-1);

				
		}

		/// <summary>
		/// Builds one six-column row: name, type text, address, remark, a column that reads
		/// "Twincat" when the PLC is a DDCWceBeckhoff and "-" otherwise, and a holding-register
		/// label. A negative index appends the row; every call in this form passes -1.
		/// </summary>
		private void AddVariable(XExchangeIOVariable v, bool tx, int index)
		{
			ListViewItem item = new ListViewItem();
			item.Text = v.Name;
			item.Tag = v;
			ListViewItem.ListViewSubItem sit = new ListViewItem.ListViewSubItem();
			// Type text: if all four low bits are set, the structure name; for
			// ARRAY_OF_ANY_STRUCTURE, the structure name, " Array" and the length, such as
			// "Array[10]"; otherwise the type name, followed by "[Len]" when bit 64 is set.
			if(((int)v.Type & 15) == 15) sit.Text = v.StructureName;
			else if(v.Type == RalroVio.Controls.Pin.Types.ARRAY_OF_ANY_STRUCTURE)	sit.Text = v.StructureName + " Array" + string.Format("[{0}]", v.Len);
			else sit.Text = RalroVio.Controls.Pin.GetTextType(v.Type) + (((int)v.Type & 64) != 0 ? string.Format("[{0}]", v.Len) : "");
			item.SubItems.Add(sit);

			sit = new ListViewItem.ListViewSubItem();
			sit.Text = v.Address;
			item.SubItems.Add(sit);

			sit = new ListViewItem.ListViewSubItem();
			sit.Text = v.Remark;
			item.SubItems.Add(sit);
			
			// The colour index is the type's low four bits, so it is always in the range 0 to 15.
			item.ForeColor = RalroVio.Controls.Pin.TypeColors[(int)v.Type & 15];
			sit = new ListViewItem.ListViewSubItem();
			if (m_plc is DDCWceBeckhoff)	sit.Text = "Twincat";
			else sit.Text = "-";
			item.SubItems.Add(sit);

			sit = new ListViewItem.ListViewSubItem();

			// Register = (AbsoluteAddress - XRXAREA_ADDRESS) / 2 + 45000, with the same base for
			// TX and RX. Example: base + 8 with ByteLen 4 gives "HR:45004". An odd address or odd
			// length appends " ???". With integer division, base + 9 gives "HR:45004 ???".
			if(tx){
				if ((v.AbsoluteAddress % 2) == 0 && (v.ByteLen % 2) == 0)
					sit.Text = string.Format("HR:{0}", ((v.AbsoluteAddress - m_plc.XRXAREA_ADDRESS)/2) + 45000);
				else
					sit.Text = string.Format("HR:{0} ???", ((v.AbsoluteAddress - m_plc.XRXAREA_ADDRESS)/2) + 45000);

			}
			else
				if ((v.AbsoluteAddress % 2) == 0 && (v.ByteLen % 2) == 0)
					sit.Text = string.Format("HR:{0}", ((v.AbsoluteAddress - m_plc.XRXAREA_ADDRESS)/2) + 45000);
				else
					sit.Text = string.Format("HR:{0} ???", ((v.AbsoluteAddress - m_plc.XRXAREA_ADDRESS)/2) + 45000);

			item.SubItems.Add(sit);
		
			
			if(tx == true){
				if(index < 0)	lswTXVariables.Items.Add(item);
				else			lswTXVariables.Items.Insert(index, item);
			}
			else
			{
				if(index < 0)	lswRXVariables.Items.Add(item);
				else			lswRXVariables.Items.Insert(index, item);
			}
		}

		#endregion


		#region " Windows Form Designer generated code "

		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIExchangeVariables));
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
			this.Scambio = new System.Windows.Forms.ColumnHeader();
			this.columnHeader5 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader6 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader7 = new System.Windows.Forms.ColumnHeader();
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
            this.colRemark,
            this.columnHeader6,
            this.columnHeader7});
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
			this.panBottom.Title = null;
			this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Center;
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
			// help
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
            this.columnHeader4,
            this.Scambio,
            this.columnHeader5});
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
			// Scambio
			// 
			resources.ApplyResources(this.Scambio, "Scambio");
			// 
			// columnHeader5
			// 
			resources.ApplyResources(this.columnHeader5, "columnHeader5");
			// 
			// columnHeader6
			// 
			resources.ApplyResources(this.columnHeader6, "columnHeader6");
			// 
			// columnHeader7
			// 
			resources.ApplyResources(this.columnHeader7, "columnHeader7");
			// 
			// UIExchangeVariables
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
			this.Name = "UIExchangeVariables";
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.panBottom.ResumeLayout(false);
			this.tabctrl.ResumeLayout(false);
			this.tabPage2.ResumeLayout(false);
			this.tabPage1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Hands the working ArrayLists themselves to the PLC, not copies, and then recalculates
		/// addresses on the PLC side before closing with OK.
		/// </summary>
		private void btnApply_Click(object sender, System.EventArgs e)
		{
			m_plc.TXVariables = m_TXVariables;
			m_plc.RXVariables = m_RXVariables;
			m_plc.CalcExchangeTXAddresses();
			m_plc.CalcExchangeRXAddresses();
			DialogResult = DialogResult.OK;
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			DialogResult = DialogResult.Cancel;
		}

		/// <summary>
		/// Clears the view's context menu on every selection change. The four TX buttons are
		/// enabled only when a row is selected and its Tag, read as Variable, is not Protected.
		/// </summary>
		private void lswTXVariables_SelectedIndexChanged(object sender, EventArgs e)
		{
			ListView lsw = sender as ListView;
			lsw.ContextMenu = null;
			if (lsw.SelectedItems.Count > 0 && (lsw.SelectedItems[0].Tag as Variable).Protected == false)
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


		/// <summary>
		/// Same rule as the TX handler, applied to the RX view and its four buttons.
		/// </summary>
		private void lswRXVariables_SelectedIndexChanged(object sender, EventArgs e)
		{
			ListView lsw = sender as ListView;
			lsw.ContextMenu = null;
			if (lsw.SelectedItems.Count > 0 && (lsw.SelectedItems[0].Tag as Variable).Protected == false)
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

		/// <summary>
		/// Uses the same guard as the buttons, so protected rows cannot be edited by double-click.
		/// The modify handler ignores its arguments, so nulls are passed.
		/// </summary>
		private void lswTXVariables_DoubleClick(object sender, EventArgs e)
		{
			if (lswTXVariables.SelectedItems.Count > 0 && (lswTXVariables.SelectedItems[0].Tag as Variable).Protected == false)
				this.btnModifyTX_Click(null, null);

		}

		private void lswRXVariables_DoubleClick(object sender, EventArgs e)
		{
			if (lswRXVariables.SelectedItems.Count > 0 && (lswRXVariables.SelectedItems[0].Tag as Variable).Protected == false)
				this.btnModifyRX_Click(null, null);

		}
		/// <summary>
		/// A new TX variable starts readable and writeable. On OK it is appended and addresses are
		/// recalculated. If the calculation fails, a warning is shown and the variable is removed
		/// again, so the list and the view stay unchanged.
		/// </summary>
		private void btnAddTX_Click(object sender, System.EventArgs e)
		{
			XExchangeIOVariable ioVariable = new XExchangeIOVariable();

			ioVariable.Readable = true;
			ioVariable.Writeable = true;


			UIModifyExchangeVariable	ufm = new UIModifyExchangeVariable(ioVariable, m_TXVariables);
			if(ufm.ShowDialog() == DialogResult.OK)
			{
				m_TXVariables.Add(ioVariable);
				if(DDCWce.CalcExchangeTXAddresses(m_TXVariables,m_plc) == true)
				{
					// The row is appended without a full refill, which keeps the view in step with
					// the list, since the variable was also appended at the end.
					AddVariable(ioVariable,true, -1);
					if(m_ModifiedVariables.Contains(ioVariable) == false)
						m_ModifiedVariables.Add(ioVariable);
				}
				else
				{
						MessageBox.Show(PLCSketch.Resources.ResStrings.MESSAGE_FILLEDXAREA, App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
						m_TXVariables.Remove(ioVariable);
				}

			}
		
		}

		/// <summary>
		/// Same flow as btnAddTX_Click against the RX list, except that the new variable is not
		/// writeable.
		/// </summary>
		private void btnAddRX_Click(object sender, System.EventArgs e)
		{

			XExchangeIOVariable ioVariable = new XExchangeIOVariable();

			ioVariable.Readable = true;
			ioVariable.Writeable = false;

			UIModifyExchangeVariable	ufm = new UIModifyExchangeVariable(ioVariable, m_RXVariables);
			if(ufm.ShowDialog() == DialogResult.OK)
			{
				m_RXVariables.Add(ioVariable);
				if(DDCWce.CalcExchangeRXAddresses(m_RXVariables,m_plc) == true)
				{
					AddVariable(ioVariable,false, -1);
					if(m_ModifiedVariables.Contains(ioVariable) == false)
                        m_ModifiedVariables.Add(ioVariable);
				}
				else
				{
					MessageBox.Show(PLCSketch.Resources.ResStrings.MESSAGE_FILLEDXAREA, App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
					m_RXVariables.Remove(ioVariable);
				}

			}
		}

		/// <summary>
		/// After confirmation, removes the selected variable from the working list only and refills
		/// the view so the remaining addresses are recalculated. It is then recorded as removed.
		/// </summary>
		private void btnDeleteTX_Click(object sender, System.EventArgs e)
		{
			if(lswTXVariables.SelectedItems.Count>0 && (lswTXVariables.SelectedItems[0].Tag as Variable).Protected == false)
			{
				XExchangeIOVariable v = (XExchangeIOVariable)lswTXVariables.SelectedItems[0].Tag;
				if(MessageBox.Show(string.Format(App.Resources.GetString("QUESTION_DELETEVARIABLE"), v.Name), App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.YesNo, 
					MessageBoxIcon.Question) == DialogResult.Yes)
				{
					m_TXVariables.Remove(v);
					FillVariables();
					if(m_RemovedVariables.Contains(v) == false)	m_RemovedVariables.Add(v);
				}
			
			}
		}

		/// <summary>
		/// Same as btnDeleteTX_Click for the RX list and view.
		/// </summary>
		private void btnDeleteRX_Click(object sender, System.EventArgs e)
		{
			if(lswRXVariables.SelectedItems.Count>0 && (lswRXVariables.SelectedItems[0].Tag as Variable).Protected == false)
			{
				XExchangeIOVariable v = (XExchangeIOVariable)lswRXVariables.SelectedItems[0].Tag;
				if(MessageBox.Show(string.Format(App.Resources.GetString("QUESTION_DELETEVARIABLE"), v.Name), App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.YesNo, 
					MessageBoxIcon.Question) == DialogResult.Yes)
				{
					m_RXVariables.Remove(v);
					FillVariables();
					if(m_RemovedVariables.Contains(v) == false)	m_RemovedVariables.Add(v);
				}
			
			}
		}

		private void btnModifyTX_Click(object sender, System.EventArgs e)
		{
			// Assumes a selected row; SelectedItems[0] throws on an empty selection. Callers reach
			// this only when a row is selected.
			XExchangeIOVariable v = (XExchangeIOVariable)lswTXVariables.SelectedItems[0].Tag;
			XExchangeIOVariable backup = (XExchangeIOVariable)v.Clone();
			// The edit dialog changes the variable in place, so after OK the row only needs to be
			// rebuilt, not replaced, unless the area no longer fits and the copy is put back.
			UIModifyExchangeVariable	ufm = new UIModifyExchangeVariable(v, m_TXVariables);
			if(ufm.ShowDialog() == DialogResult.OK)
			{
				// The view is not refilled while the dialog is open, so the selection still gives
				// the edited variable's list position.
				int index = lswTXVariables.SelectedIndices[0];
				if(DDCWce.CalcExchangeTXAddresses(m_TXVariables,m_plc) == false)
				{
					MessageBox.Show(PLCSketch.Resources.ResStrings.MESSAGE_FILLEDXAREA, App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
					// Puts the unedited clone back at the same position, and in
					// m_ModifiedVariables if v was there. The refill then recomputes addresses
					// from the restored values.
					m_TXVariables[index] = backup;
					if(m_ModifiedVariables.Contains(v))
						m_ModifiedVariables[m_ModifiedVariables.IndexOf(v)] = backup;
					FillVariables();
					lswTXVariables.Items[index].Selected = true;
					return;
				}

				FillVariables();
				lswTXVariables.Items[index].Selected = true;
				if(m_ModifiedVariables.Contains(v) == false)
					m_ModifiedVariables.Add(v);
				lswTXVariables.Focus();
			}

		}
		/// <summary>
		/// Same flow as btnModifyTX_Click: the dialog edits v in place, and the clone is put back
		/// if the RX addresses no longer fit.
		/// </summary>
		private void btnModifyRX_Click(object sender, System.EventArgs e)
		{
			XExchangeIOVariable v = (XExchangeIOVariable)lswRXVariables.SelectedItems[0].Tag;
			XExchangeIOVariable backup = (XExchangeIOVariable)v.Clone();
			UIModifyExchangeVariable	ufm = new UIModifyExchangeVariable(v, m_RXVariables);
			if(ufm.ShowDialog() == DialogResult.OK)
			{
				int index = lswRXVariables.SelectedIndices[0];
				if(DDCWce.CalcExchangeRXAddresses(m_RXVariables,m_plc) == false)
				{
					MessageBox.Show(PLCSketch.Resources.ResStrings.MESSAGE_FILLEDXAREA, App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
					m_RXVariables[index] = backup;
					if(m_ModifiedVariables.Contains(v))
						m_ModifiedVariables[m_ModifiedVariables.IndexOf(v)] = backup;
					FillVariables();
					lswRXVariables.Items[index].Selected = true;
					return;
				}

				FillVariables();
				lswRXVariables.Items[index].Selected = true;
				if(m_ModifiedVariables.Contains(v) == false)
					m_ModifiedVariables.Add(v);
				lswRXVariables.Focus();
			}
		}

		/// <summary>
		/// Moves the selected RX variable up one place. Example: index 3 is removed and reinserted
		/// at 2; after the refill, row 2 is selected and scrolled into view. The guard index &gt; 0
		/// keeps the first row in place.
		/// </summary>
		private void btnRXUp_Click(object sender, System.EventArgs e)
		{
			//Legge l'indice della variabile selezionata
			if(	lswRXVariables.SelectedItems.Count > 0 && (lswRXVariables.SelectedItems[0].Tag as Variable).Protected == false 
				&& lswRXVariables.SelectedIndices[0] > 0)
			{
				int index = lswRXVariables.SelectedIndices[0];

				XExchangeIOVariable v = (XExchangeIOVariable)lswRXVariables.SelectedItems[0].Tag;

				//Rimuove la variabile dall'elenco
				m_RXVariables.Remove(v);

				//Inserisce la variabile nella posizione precedente
				m_RXVariables.Insert(index-1, v);
	
				FillVariables();
				lswRXVariables.Items[index-1].Selected = true;

				lswRXVariables.Focus();
				lswRXVariables.Items[index-1].EnsureVisible();
			}
		}

		/// <summary>
		/// The guard index &lt; Count - 1 keeps the insert in range. Example: with 5 items, index 3
		/// is removed, leaving 4, and reinserted at 4, the end of the list.
		/// </summary>
		private void btnRXDw_Click(object sender, System.EventArgs e)
		{
			//Legge l'indice della variabile selezionata
			if(	lswRXVariables.SelectedItems.Count > 0 && (lswRXVariables.SelectedItems[0].Tag as Variable).Protected == false 
				&& lswRXVariables.SelectedIndices[0] < lswRXVariables.Items.Count - 1)
			{
				int index = lswRXVariables.SelectedIndices[0];

				XExchangeIOVariable v = (XExchangeIOVariable)lswRXVariables.SelectedItems[0].Tag;

				//Rimuove la variabile dall'elenco
				m_RXVariables.Remove(v);

				//Inserisce la variabile nella posizione successiva
				m_RXVariables.Insert(index+1, v);
	
				FillVariables();
				lswRXVariables.Items[index+1].Selected = true;

				lswRXVariables.Focus();
				lswRXVariables.Items[index+1].EnsureVisible();
			}

		
		}

		/// <summary>
		/// TX counterpart of btnRXUp_Click, with the same guard and index arithmetic.
		/// </summary>
		private void btnTXUp_Click(object sender, System.EventArgs e)
		{
			//Legge l'indice della variabile selezionata
			if(	lswTXVariables.SelectedItems.Count > 0 && (lswTXVariables.SelectedItems[0].Tag as Variable).Protected == false 
				&& lswTXVariables.SelectedIndices[0] > 0)
			{
				int index = lswTXVariables.SelectedIndices[0];

				XExchangeIOVariable v = (XExchangeIOVariable)lswTXVariables.SelectedItems[0].Tag;

				//Rimuove la variabile dall'elenco
				m_TXVariables.Remove(v);

				//Inserisce la variabile nella posizione precedente
				m_TXVariables.Insert(index-1, v);
	
				FillVariables();
				lswTXVariables.Items[index-1].Selected = true;

				lswTXVariables.Focus();
				lswTXVariables.Items[index-1].EnsureVisible();
			}

		}

		/// <summary>
		/// TX counterpart of btnRXDw_Click; reselects index + 1 after the refill.
		/// </summary>
		private void btnTXDw_Click(object sender, System.EventArgs e)
		{
			//Legge l'indice della variabile selezionata
			if(	lswTXVariables.SelectedItems.Count > 0 && (lswTXVariables.SelectedItems[0].Tag as Variable).Protected == false 
				&& lswTXVariables.SelectedIndices[0] < lswTXVariables.Items.Count - 1)
			{
				int index = lswTXVariables.SelectedIndices[0];

				XExchangeIOVariable v = (XExchangeIOVariable)lswTXVariables.SelectedItems[0].Tag;

				//Rimuove la variabile dall'elenco
				m_TXVariables.Remove(v);

				//Inserisce la variabile nella posizione successiva
				m_TXVariables.Insert(index+1, v);
	
				FillVariables();
				lswTXVariables.Items[index+1].Selected = true;

				lswTXVariables.Focus();
				lswTXVariables.Items[index+1].EnsureVisible();
			}
		}

	}
}
