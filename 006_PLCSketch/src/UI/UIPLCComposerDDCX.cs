/*
 * Implements a modal Windows Forms editor for the board layout of one DDCX PLC. A list of board
 * and Modbus RTU device types sits on the left, and a GraphPlc canvas on the right draws the PLC
 * and raises click events for slots and the CPU. Clicks on the canvas store the current selection
 * in m_selectedboard (a board on the PLC) or m_selectedsubboard (a device under a SmartBoardCOM).
 * The Add, Substitute and Delete handlers read that selection, check the PLC's I/O limits, change
 * the PLC's board lists and then refresh the status strip through UpdateCurrent. Only the DDCX
 * constructor assigns graphPLC.Plc and fills the library, and the handlers that read the PLC
 * depend on both.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Reflection;

namespace PLCSketch.UI
{
	/// <summary>
	/// Summary description for UIPLCComposer.
	/// </summary>
	public class UIPLCComposerDDCX : System.Windows.Forms.Form
	{
		private RalroVio.Controls.TitleBar panBottom;
        protected RalroVio.Controls.exButton btnOK;
		private RalroVio.Controls.exButton btnAdd;
		private System.Windows.Forms.ImageList iml;
		private RalroVio.Controls.TitleBar titleBar1;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Splitter splitter2;
		private System.Windows.Forms.ColumnHeader colCode;
		private System.Windows.Forms.ColumnHeader colDescription;
        private System.ComponentModel.IContainer components;
		
		private System.Windows.Forms.ListView lsw;

		private System.Windows.Forms.Panel panel2;
        private GraphPlc graphPLC;
        private RalroVio.Controls.exButton btnZoomP;
        private RalroVio.Controls.exButton btnZoomM;
        private RalroVio.Controls.exButton btnDelete;
		
		/// <summary>
		/// Holds one BoardElement per library entry, filled once by LoadLibraryDDCX. Each ListView
		/// item's Tag points to one of these, and Add and Substitute read its Class string to
		/// create the board by reflection.
		/// </summary>
		private ArrayList BoardLibrary;
        private RalroVio.Controls.exButton btnSubstitute;
        private System.Windows.Forms.StatusStrip statusStrip1;
        private System.Windows.Forms.ToolStripStatusLabel tlbLocalCurrent;
        private System.Windows.Forms.ToolStripStatusLabel tlbRemoteCurrent;
        private System.Windows.Forms.ToolStripStatusLabel tlbBoardCurrent;
        private RalroVio.Controls.exButton btnPlugAndPlay;
        private System.Windows.Forms.ToolStripStatusLabel lblModel;
		
		public System.Windows.Forms.HelpProvider help;

        /// <summary>
        /// Board on the PLC that was last clicked on the canvas, or null after a click on an empty
        /// slot or the CPU. Add uses it to decide whether a new remote board goes under a
        /// SmartBoardCOM, and Delete and Substitute act on it.
        /// </summary>
        private Board m_selectedboard = null;
        /// <summary>
        /// Its Text, which the COM menu items set to "COM 1" through "COM 4", is parsed by
        /// btnAdd_Click to choose the port of a ModbusDeviceCompact.
        /// </summary>
        private System.Windows.Forms.ToolStripDropDownButton tlsCOM;
        private System.Windows.Forms.ToolStripMenuItem cOM1ToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem cOM2ToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem cOM3ToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem cOM4ToolStripMenuItem;
        /// <summary>
        /// Device under a SmartBoardCOM that was last clicked. Any click on a PLC-level slot resets
        /// it to null. While it is non-null, Delete removes this device instead of a top-level
        /// board.
        /// </summary>
        private Board m_selectedsubboard = null;

		/// <summary>
		/// Prepares the editor for an existing DDCX: it registers the PLC, wires the canvas events,
		/// binds the PLC to the canvas and fills the library list.
		/// </summary>
		public UIPLCComposerDDCX(DDCX plc)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
            // 
            // If PLC are not included in open PLC list include it now
            //
            if (!App.CurrentProject.m_PLCOpened.ContainsKey(plc.Path))
            {
                // The ContainsKey check stops a second editor opened on the same path from adding
                // the key again.
                App.CurrentProject.m_PLCOpened.Add(plc.Path, plc);
            }
			//
			// Do dovolute initialization per classe
			//
            this.graphPLC.ClickOnSlot += new GraphPlc.ClickOnSlotDelegate(this.graphPLC_ClickOnSlot);
            this.graphPLC.DoubleClickOnSlot += new GraphPlc.ClickOnSlotDelegate(this.graphPLC_DoubleClickOnSlot);
            this.graphPLC.DoubleClickOnCPU += new GraphPlc.ClickOnSlotDelegate(GraphPLC_DoubleClickOnCPU);
            this.KeyDown += new KeyEventHandler(UIPLCComposerDDCX_KeyDown);

            // Starting zoom. The zoom buttons move it in steps of 0.1 within their own bounds.
            graphPLC.scale = (float)0.7;
            // Must be assigned before UpdateCurrent below and before any button handler runs,
            // since all of them read graphPLC.Plc.
            graphPLC.Plc = plc;
            graphPLC.Selectable = true;
			BoardLibrary = new ArrayList();
            LoadLibraryDDCX(plc);
			// Selects the first library entry so that Add and Substitute have a selection at once.
			if (lsw.Items.Count > 0)
			{
				lsw.Items[0].Selected = true;
				lsw.Focus();
			}
            lblModel.Text = "";
            // Shows the local and remote bus currents of the PLC as it was loaded.
            UpdateCurrent();
		}

        /// <summary>
        /// Builds the form and wires only the single-click event. It assigns no PLC, loads no
        /// library and wires no double-click or key handlers.
        /// </summary>
        public UIPLCComposerDDCX()
        {
            InitializeComponent();
            graphPLC.scale = (float)0.7;
            graphPLC.ClickOnSlot += new GraphPlc.ClickOnSlotDelegate(this.graphPLC_ClickOnSlot);
        }

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// disposing is true on an explicit Dispose call. In that case the designer container
			// and the components it owns, such as the image list, are released before the base
			// form cleans up.
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Codice generato da Progettazione Windows Form

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PLCSketch.UI.UIPLCComposerDDCX));
            this.panBottom = new RalroVio.Controls.TitleBar();
            this.btnPlugAndPlay = new RalroVio.Controls.exButton();
            this.btnSubstitute = new RalroVio.Controls.exButton();
            this.btnDelete = new RalroVio.Controls.exButton();
            this.btnZoomM = new RalroVio.Controls.exButton();
            this.btnZoomP = new RalroVio.Controls.exButton();
            this.btnAdd = new RalroVio.Controls.exButton();
            this.btnOK = new RalroVio.Controls.exButton();
            this.iml = new System.Windows.Forms.ImageList(this.components);
            this.titleBar1 = new RalroVio.Controls.TitleBar();
            this.panel1 = new System.Windows.Forms.Panel();
            this.lsw = new System.Windows.Forms.ListView();
            this.colCode = new System.Windows.Forms.ColumnHeader();
            this.colDescription = new System.Windows.Forms.ColumnHeader();
            this.splitter2 = new System.Windows.Forms.Splitter();
            this.panel2 = new System.Windows.Forms.Panel();
            this.statusStrip1 = new System.Windows.Forms.StatusStrip();
            this.lblModel = new System.Windows.Forms.ToolStripStatusLabel();
            this.tlbLocalCurrent = new System.Windows.Forms.ToolStripStatusLabel();
            this.tlbRemoteCurrent = new System.Windows.Forms.ToolStripStatusLabel();
            this.tlbBoardCurrent = new System.Windows.Forms.ToolStripStatusLabel();
            this.help = new System.Windows.Forms.HelpProvider();
            this.tlsCOM = new System.Windows.Forms.ToolStripDropDownButton();
            this.cOM4ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.cOM3ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.cOM2ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.cOM1ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.graphPLC = new GraphPlc();
            this.panBottom.SuspendLayout();
            this.panel1.SuspendLayout();
            this.panel2.SuspendLayout();
            this.statusStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // panBottom
            // 
            this.panBottom.Angle = 45F;
            this.panBottom.Border = true;
            this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
            this.panBottom.Controls.Add(this.btnPlugAndPlay);
            this.panBottom.Controls.Add(this.btnSubstitute);
            this.panBottom.Controls.Add(this.btnDelete);
            this.panBottom.Controls.Add(this.btnZoomM);
            this.panBottom.Controls.Add(this.btnZoomP);
            this.panBottom.Controls.Add(this.btnAdd);
            this.panBottom.Controls.Add(this.btnOK);
            resources.ApplyResources(this.panBottom, "panBottom");
            this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
            this.panBottom.ForeColor = System.Drawing.Color.White;
            this.help.SetHelpKeyword(this.panBottom, resources.GetString("panBottom.HelpKeyword"));
            this.help.SetHelpNavigator(this.panBottom, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("panBottom.HelpNavigator"))));
            this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.panBottom.Name = "panBottom";
            this.help.SetShowHelp(this.panBottom, ((bool)(resources.GetObject("panBottom.ShowHelp"))));
            this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
            this.panBottom.Title = null;
            this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Center;
            // 
            // btnPlugAndPlay
            // 
            resources.ApplyResources(this.btnPlugAndPlay, "btnPlugAndPlay");
            this.btnPlugAndPlay.BackColor = System.Drawing.SystemColors.Window;
            this.btnPlugAndPlay.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnPlugAndPlay.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnPlugAndPlay.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnPlugAndPlay.Caption = "Plug & Play";
            this.btnPlugAndPlay.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnPlugAndPlay.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnPlugAndPlay.ForeColor = System.Drawing.Color.White;
            this.btnPlugAndPlay.Image = null;
            this.btnPlugAndPlay.Name = "btnPlugAndPlay";
            this.btnPlugAndPlay.Radius = 8;
            this.help.SetShowHelp(this.btnPlugAndPlay, ((bool)(resources.GetObject("btnPlugAndPlay.ShowHelp"))));
            this.btnPlugAndPlay.TrasparentColor = System.Drawing.Color.Purple;
            this.btnPlugAndPlay.Click += new System.EventHandler(this.btnPlugAndPlay_Click);
            // 
            // btnSubstitute
            // 
            resources.ApplyResources(this.btnSubstitute, "btnSubstitute");
            this.btnSubstitute.BackColor = System.Drawing.SystemColors.Window;
            this.btnSubstitute.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnSubstitute.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnSubstitute.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnSubstitute.Caption = "Sostituisci";
            this.btnSubstitute.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnSubstitute.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnSubstitute.ForeColor = System.Drawing.Color.White;
            this.btnSubstitute.Image = null;
            this.btnSubstitute.Name = "btnSubstitute";
            this.btnSubstitute.Radius = 8;
            this.help.SetShowHelp(this.btnSubstitute, ((bool)(resources.GetObject("btnSubstitute.ShowHelp"))));
            this.btnSubstitute.TrasparentColor = System.Drawing.Color.Purple;
            this.btnSubstitute.Click += new System.EventHandler(this.btnSubstitute_Click);
            // 
            // btnDelete
            // 
            resources.ApplyResources(this.btnDelete, "btnDelete");
            this.btnDelete.BackColor = System.Drawing.SystemColors.Window;
            this.btnDelete.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnDelete.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnDelete.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnDelete.Caption = "Elimina";
            this.btnDelete.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnDelete.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnDelete.ForeColor = System.Drawing.Color.White;
            this.btnDelete.Image = null;
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Radius = 8;
            this.help.SetShowHelp(this.btnDelete, ((bool)(resources.GetObject("btnDelete.ShowHelp"))));
            this.btnDelete.TrasparentColor = System.Drawing.Color.Purple;
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // btnZoomM
            // 
            resources.ApplyResources(this.btnZoomM, "btnZoomM");
            this.btnZoomM.BackColor = System.Drawing.SystemColors.Window;
            this.btnZoomM.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnZoomM.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnZoomM.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnZoomM.Caption = "+";
            this.btnZoomM.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnZoomM.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnZoomM.ForeColor = System.Drawing.Color.White;
            this.btnZoomM.Image = null;
            this.btnZoomM.Name = "btnZoomM";
            this.btnZoomM.Radius = 8;
            this.help.SetShowHelp(this.btnZoomM, ((bool)(resources.GetObject("btnZoomM.ShowHelp"))));
            this.btnZoomM.TrasparentColor = System.Drawing.Color.Purple;
            this.btnZoomM.Click += new System.EventHandler(this.btnZoomM_Click);
            // 
            // btnZoomP
            // 
            resources.ApplyResources(this.btnZoomP, "btnZoomP");
            this.btnZoomP.BackColor = System.Drawing.SystemColors.Window;
            this.btnZoomP.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnZoomP.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnZoomP.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnZoomP.Caption = "-";
            this.btnZoomP.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnZoomP.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnZoomP.ForeColor = System.Drawing.Color.White;
            this.btnZoomP.Image = null;
            this.btnZoomP.Name = "btnZoomP";
            this.btnZoomP.Radius = 8;
            this.help.SetShowHelp(this.btnZoomP, ((bool)(resources.GetObject("btnZoomP.ShowHelp"))));
            this.btnZoomP.TrasparentColor = System.Drawing.Color.Purple;
            this.btnZoomP.Click += new System.EventHandler(this.btnZoomP_Click);
            // 
            // btnAdd
            // 
            resources.ApplyResources(this.btnAdd, "btnAdd");
            this.btnAdd.BackColor = System.Drawing.SystemColors.Window;
            this.btnAdd.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnAdd.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnAdd.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnAdd.Caption = "Aggiungi";
            this.btnAdd.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnAdd.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnAdd.ForeColor = System.Drawing.Color.White;
            this.btnAdd.Image = null;
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Radius = 8;
            this.help.SetShowHelp(this.btnAdd, ((bool)(resources.GetObject("btnAdd.ShowHelp"))));
            this.btnAdd.TrasparentColor = System.Drawing.Color.Purple;
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // btnOK
            // 
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.BackColor = System.Drawing.SystemColors.Control;
            this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.btnOK.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.btnOK.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.btnOK.Caption = "Ok";
            this.btnOK.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.ForeColor = System.Drawing.Color.White;
            this.btnOK.Image = null;
            this.btnOK.Name = "btnOK";
            this.btnOK.Radius = 9;
            this.help.SetShowHelp(this.btnOK, ((bool)(resources.GetObject("btnOK.ShowHelp"))));
            this.btnOK.TrasparentColor = System.Drawing.Color.Purple;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // iml
            // 
            this.iml.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("iml.ImageStream")));
            this.iml.TransparentColor = System.Drawing.Color.Purple;
            this.iml.Images.SetKeyName(0, "");
            this.iml.Images.SetKeyName(1, "array.bmp");
            // 
            // titleBar1
            // 
            this.titleBar1.Angle = 45F;
            this.titleBar1.Border = true;
            this.titleBar1.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(128)))), ((int)(((byte)(128)))), ((int)(((byte)(255)))));
            resources.ApplyResources(this.titleBar1, "titleBar1");
            this.titleBar1.EndColor = System.Drawing.Color.LightBlue;
            this.titleBar1.ForeColor = System.Drawing.Color.White;
            this.titleBar1.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.titleBar1.Name = "titleBar1";
            this.help.SetShowHelp(this.titleBar1, ((bool)(resources.GetObject("titleBar1.ShowHelp"))));
            this.titleBar1.StartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.titleBar1.Title = "Libreria Schede di Espansione";
            this.titleBar1.VTextAlign = RalroVio.Controls.VerticalAlignment.Center;
            // 
            // panel1
            // 
            this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panel1.Controls.Add(this.lsw);
            this.panel1.Controls.Add(this.titleBar1);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            this.help.SetShowHelp(this.panel1, ((bool)(resources.GetObject("panel1.ShowHelp"))));
            // 
            // lsw
            // 
            this.lsw.BackColor = System.Drawing.Color.WhiteSmoke;
            this.lsw.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.lsw.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colCode,
            this.colDescription});
            resources.ApplyResources(this.lsw, "lsw");
            this.lsw.FullRowSelect = true;
            this.lsw.HideSelection = false;
            this.lsw.Name = "lsw";
            this.help.SetShowHelp(this.lsw, ((bool)(resources.GetObject("lsw.ShowHelp"))));
            this.lsw.SmallImageList = this.iml;
            this.lsw.UseCompatibleStateImageBehavior = false;
            this.lsw.View = System.Windows.Forms.View.Details;
            // 
            // colCode
            // 
            resources.ApplyResources(this.colCode, "colCode");
            // 
            // colDescription
            // 
            resources.ApplyResources(this.colDescription, "colDescription");
            // 
            // splitter2
            // 
            this.splitter2.BackColor = System.Drawing.Color.White;
            resources.ApplyResources(this.splitter2, "splitter2");
            this.splitter2.Name = "splitter2";
            this.help.SetShowHelp(this.splitter2, ((bool)(resources.GetObject("splitter2.ShowHelp"))));
            this.splitter2.TabStop = false;
            // 
            // panel2
            // 
            this.panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panel2.Controls.Add(this.statusStrip1);
            this.panel2.Controls.Add(this.graphPLC);
            resources.ApplyResources(this.panel2, "panel2");
            this.panel2.Name = "panel2";
            this.help.SetShowHelp(this.panel2, ((bool)(resources.GetObject("panel2.ShowHelp"))));
            // 
            // statusStrip1
            // 
            this.statusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.lblModel,
            this.tlbLocalCurrent,
            this.tlbRemoteCurrent,
            this.tlbBoardCurrent,
            this.tlsCOM});
            resources.ApplyResources(this.statusStrip1, "statusStrip1");
            this.statusStrip1.Name = "statusStrip1";
            this.help.SetShowHelp(this.statusStrip1, ((bool)(resources.GetObject("statusStrip1.ShowHelp"))));
            this.statusStrip1.SizingGrip = false;
            // 
            // lblModel
            // 
            this.lblModel.BackColor = System.Drawing.SystemColors.Control;
            this.lblModel.Name = "lblModel";
            resources.ApplyResources(this.lblModel, "lblModel");
            // 
            // tlbLocalCurrent
            // 
            this.tlbLocalCurrent.BackColor = System.Drawing.SystemColors.Control;
            this.tlbLocalCurrent.Image = global::PLCSketch.Properties.Resources.plcbw2ampere;
            resources.ApplyResources(this.tlbLocalCurrent, "tlbLocalCurrent");
            this.tlbLocalCurrent.Name = "tlbLocalCurrent";
            // 
            // tlbRemoteCurrent
            // 
            this.tlbRemoteCurrent.BackColor = System.Drawing.SystemColors.Control;
            this.tlbRemoteCurrent.Image = global::PLCSketch.Properties.Resources.plcbw2ampere;
            resources.ApplyResources(this.tlbRemoteCurrent, "tlbRemoteCurrent");
            this.tlbRemoteCurrent.Name = "tlbRemoteCurrent";
            // 
            // tlbBoardCurrent
            // 
            this.tlbBoardCurrent.BackColor = System.Drawing.SystemColors.Control;
            this.tlbBoardCurrent.Image = global::PLCSketch.Properties.Resources.mA;
            resources.ApplyResources(this.tlbBoardCurrent, "tlbBoardCurrent");
            this.tlbBoardCurrent.Name = "tlbBoardCurrent";
            // 
            // help
            // 
            resources.ApplyResources(this.help, "help");
            // 
            // tlsCOM
            // 
            this.tlsCOM.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.cOM1ToolStripMenuItem,
            this.cOM2ToolStripMenuItem,
            this.cOM3ToolStripMenuItem,
            this.cOM4ToolStripMenuItem});
            resources.ApplyResources(this.tlsCOM, "tlsCOM");
            this.tlsCOM.Name = "tlsCOM";
            // 
            // cOM4ToolStripMenuItem
            // 
            this.cOM4ToolStripMenuItem.Name = "cOM4ToolStripMenuItem";
            resources.ApplyResources(this.cOM4ToolStripMenuItem, "cOM4ToolStripMenuItem");
            this.cOM4ToolStripMenuItem.Click += new System.EventHandler(this.cOM4ToolStripMenuItem_Click);
            // 
            // cOM3ToolStripMenuItem
            // 
            this.cOM3ToolStripMenuItem.Name = "cOM3ToolStripMenuItem";
            resources.ApplyResources(this.cOM3ToolStripMenuItem, "cOM3ToolStripMenuItem");
            this.cOM3ToolStripMenuItem.Click += new System.EventHandler(this.cOM3ToolStripMenuItem_Click);
            // 
            // cOM2ToolStripMenuItem
            // 
            this.cOM2ToolStripMenuItem.Name = "cOM2ToolStripMenuItem";
            resources.ApplyResources(this.cOM2ToolStripMenuItem, "cOM2ToolStripMenuItem");
            this.cOM2ToolStripMenuItem.Click += new System.EventHandler(this.cOM2ToolStripMenuItem_Click);
            // 
            // cOM1ToolStripMenuItem
            // 
            this.cOM1ToolStripMenuItem.Name = "cOM1ToolStripMenuItem";
            resources.ApplyResources(this.cOM1ToolStripMenuItem, "cOM1ToolStripMenuItem");
            this.cOM1ToolStripMenuItem.Click += new System.EventHandler(this.cOM1ToolStripMenuItem_Click);
            // 
            // graphPLC
            // 
            resources.ApplyResources(this.graphPLC, "graphPLC");
            this.graphPLC.BackColor = System.Drawing.Color.White;
            this.graphPLC.Name = "graphPLC";
            this.graphPLC.Plc = null;
            this.graphPLC.Selectable = false;
            this.help.SetShowHelp(this.graphPLC, ((bool)(resources.GetObject("graphPLC.ShowHelp"))));
            // 
            // UIPLCComposerDDCX
            // 
            resources.ApplyResources(this, "$this");
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.splitter2);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.panBottom);
            this.KeyPreview = true;
            this.MinimizeBox = false;
            this.Name = "UIPLCComposerDDCX";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.panBottom.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.panel2.PerformLayout();
            this.statusStrip1.ResumeLayout(false);
            this.statusStrip1.PerformLayout();
            this.ResumeLayout(false);

        }
		
    #endregion
		
		/// <summary>
		/// Builds the library. For each supported type it creates a temporary board only to read
		/// its Name and Remark. It then records the type's full class name, its group and whether
		/// it is remote. Finally it creates the ListView groups and adds one item per entry.
		/// </summary>
		private void LoadLibraryDDCX(DDCX plc)
		{
			
			Board board;
			BoardElement boardel;
			// ML MIX
			board = new MLSmartBoardIOMIX010V(plc,true);
			boardel = new BoardElement();
			boardel.Name = board.Name;
			boardel.Description = board.Remark;
			boardel.GroupType = Board.GroupTypes.Mix;
			// This string must be the type's full name inside the entry assembly, because
			// btnAdd_Click and btnSubstitute_Click resolve it with
			// Assembly.GetEntryAssembly().GetType. A wrong name finds no type.
			boardel.Class = "PLCSketch.MLSmartBoardIOMIX010V";
			BoardLibrary.Add(boardel);
            board = new MLSmartBoardIO44(plc, true);
            boardel = new BoardElement();
            boardel.Name = board.Name;
            boardel.Description = board.Remark;
            boardel.GroupType = Board.GroupTypes.Mix;
            boardel.Class = "PLCSketch.MLSmartBoardIO44";
            BoardLibrary.Add(boardel);
			board = new SmartBoardCOM(plc,true);
			boardel = new BoardElement();
			boardel.Name = board.Name;
			boardel.Description = board.Remark;
			boardel.GroupType = Board.GroupTypes.Others;
			boardel.Class = "PLCSketch.SmartBoardCOM";
			BoardLibrary.Add(boardel);
			// ModbusRTU
            board = new ModbusDeviceCompact();
			boardel = new BoardElement();
			boardel.Name = board.Name;
			boardel.Description = board.Remark;
            boardel.Class = "PLCSketch.ModbusDeviceCompact";
			boardel.GroupType = Board.GroupTypes.ModbusRTUDevices;
            boardel.Remote = true;
            BoardLibrary.Add(boardel);
             board = new ModbusDeviceAA44();
            boardel = new BoardElement();
            boardel.Name = board.Name;
            boardel.Description = board.Remark;
            boardel.Class = "PLCSketch.ModbusDeviceAA44";
            boardel.GroupType = Board.GroupTypes.ModbusRTUDevices;
            boardel.Remote = true;
            BoardLibrary.Add(boardel);
            board = new ModbusDeviceADC4();
            boardel = new BoardElement();
            boardel.Name = board.Name;
            boardel.Description = board.Remark;
            boardel.Class = "PLCSketch.ModbusDeviceADC4";
            boardel.GroupType = Board.GroupTypes.ModbusRTUDevices;
            boardel.Remote = true;
            BoardLibrary.Add(boardel);
            board = new ModbusDeviceDAC4();
            boardel = new BoardElement();
            boardel.Name = board.Name;
            boardel.Description = board.Remark;
            boardel.Class = "PLCSketch.ModbusDeviceDAC4";
            boardel.GroupType = Board.GroupTypes.ModbusRTUDevices;
            boardel.Remote = true;
            BoardLibrary.Add(boardel);
            board = new ModbusDeviceIN8();
            boardel = new BoardElement();
            boardel.Name = board.Name;
            boardel.Description = board.Remark;
            boardel.Class = "PLCSketch.ModbusDeviceIN8";
            boardel.GroupType = Board.GroupTypes.ModbusRTUDevices;
            boardel.Remote = true;
            BoardLibrary.Add(boardel);
            board = new ModbusDeviceIN16();
            boardel = new BoardElement();
            boardel.Name = board.Name;
            boardel.Description = board.Remark;
            boardel.Class = "PLCSketch.ModbusDeviceIN16";
            boardel.GroupType = Board.GroupTypes.ModbusRTUDevices;
            boardel.Remote = true;
            BoardLibrary.Add(boardel);
            board = new ModbusDeviceIN24();
            boardel = new BoardElement();
            boardel.Name = board.Name;
            boardel.Description = board.Remark;
            boardel.Class = "PLCSketch.ModbusDeviceIN24";
            boardel.GroupType = Board.GroupTypes.ModbusRTUDevices;
            boardel.Remote = true;
            BoardLibrary.Add(boardel);
            board = new ModbusDeviceSMT();
            boardel = new BoardElement();
            boardel.Name = board.Name;
            boardel.Description = board.Remark;
            boardel.Class = "PLCSketch.ModbusDeviceSMT";
            boardel.GroupType = Board.GroupTypes.ModbusRTUDevices;
            boardel.Remote = true;
            BoardLibrary.Add(boardel);
            
            
            ListViewItem item;
            ListViewItem.ListViewSubItem[] subItems;

            // An item lands only in the group that matches its GroupType and Remote flag. With the
            // entries above, these are the local mixed group, the local others group and the
            // Modbus RTU group.
            ListViewGroup grpADC = lsw.Groups.Add("MLADC", "Schede ADC");
            ListViewGroup grpDAC = lsw.Groups.Add("MLDAC", "Schede DAC");
            ListViewGroup grpIO = lsw.Groups.Add("MLIO", "Schede IO");
            ListViewGroup grpMIX = lsw.Groups.Add("MLMIX", "Schede Miste");
            ListViewGroup grpOTHERS = lsw.Groups.Add("MLOTHERS", "Altre Schede");
            ListViewGroup grpADCR = lsw.Groups.Add("MRADC", "Schede ADC Remote");
            ListViewGroup grpDACR = lsw.Groups.Add("MRDAC", "Schede DAC Remote");
            ListViewGroup grpIOR = lsw.Groups.Add("MRIO", "Schede IO Remote");
            ListViewGroup grpMIXR = lsw.Groups.Add("MRMIX", "Schede Miste Remote");
            ListViewGroup grpOTHERSR = lsw.Groups.Add("MROTHERS", "Altre Schede Remote");
            ListViewGroup grpRTU = lsw.Groups.Add("MODBUSRTU", "Dispositivi Modbus RTU");
            // Sets up the ListView items and adds them to the ListView control. 
            foreach (BoardElement el in this.BoardLibrary)
            {
                // The two sub-items fill the code and description columns, in that order.
                subItems = new ListViewItem.ListViewSubItem[]
				{ new ListViewItem.ListViewSubItem(), new ListViewItem.ListViewSubItem() }; 
				subItems[0].Text = el.Name;
				subItems[1].Text = el.Description;
				if (el.Remote)
				{
					// Image index 1 of iml (keyed "array.bmp") marks remote entries, and index 0
					// marks local ones.
					item = new ListViewItem(subItems, 1);
					if (el.GroupType == Board.GroupTypes.ADCs)	item.Group = grpADCR;
					if (el.GroupType == Board.GroupTypes.DACs)	item.Group = grpDACR;
					if (el.GroupType == Board.GroupTypes.IOs)	item.Group = grpIOR;
					if (el.GroupType == Board.GroupTypes.Mix)	item.Group = grpMIXR;
					if (el.GroupType == Board.GroupTypes.Others)	item.Group = grpOTHERSR;
                    // Modbus RTU devices share one group whether or not they are flagged remote.
                    if (el.GroupType == Board.GroupTypes.ModbusRTUDevices) item.Group = grpRTU;
				}
				else
				{
					item = new ListViewItem(subItems, 0);
					if (el.GroupType == Board.GroupTypes.ADCs)	item.Group = grpADC;
					if (el.GroupType == Board.GroupTypes.DACs)	item.Group = grpDAC;
					if (el.GroupType == Board.GroupTypes.IOs)	item.Group = grpIO;
					if (el.GroupType == Board.GroupTypes.Mix)	item.Group = grpMIX;
					if (el.GroupType == Board.GroupTypes.Others)	item.Group = grpOTHERS;
                    if (el.GroupType == Board.GroupTypes.ModbusRTUDevices) item.Group = grpRTU;
				}
				// The Tag is the only link from a list row back to its BoardElement. The Add and
				// Substitute handlers cast it back.
				item.Tag = el;
				lsw.Items.Add(item);
            }
		}

		
		/// <summary>
		/// Adds the library entry selected in the list to the PLC, or to the selected
		/// SmartBoardCOM. It does nothing unless exactly one entry is selected. Each limit check
		/// that fails shows its message and leaves the PLC unchanged.
		/// </summary>
		private void btnAdd_Click(object sender, System.EventArgs e)
		{
			Board newboard;
			string classname;
			{
				if (lsw.SelectedItems.Count == 1)
				{
					classname = ((BoardElement)lsw.SelectedItems[0].Tag).Class;
                    // Every library class therefore needs a public constructor that takes the PLC
                    // and a bool. The instance is then renamed after the library entry.
                    newboard = (Board)Activator.CreateInstance(Assembly.GetEntryAssembly().GetType(classname), new object[] { graphPLC.Plc,true });
					newboard.Name = ((BoardElement)lsw.SelectedItems[0].Tag).Name;
					newboard.Remark = ((BoardElement)lsw.SelectedItems[0].Tag).Description;
                    PLC plc = graphPLC.Plc;
                    ((SmartBoard)newboard).IsSlave = true;
                    // A ModbusBoard is rejected unless the board selected on the canvas is a
                    // SmartBoardCOM.
                    if (plc != null && newboard is ModbusBoard && !(m_selectedboard is SmartBoardCOM))
                    {
                        MessageBox.Show(App.Resources.GetString("MESSAGE_PLCCOMPOSER_BOARDNOTCOMPATIBLE"), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                        return;
                    }

                    // The four nested checks compare the PLC's current count plus the new board's
                    // count against MaxAI, MaxAO, MaxDO and MaxDI, in that order. For example, 12
                    // ADCs plus a board with 4 passes a MaxAI of 16, while a board with 5 fails.
                    if (plc.Boards.ADCs.Count + newboard.ADCs.Count <= plc.MaxAI)
                    {
                        if (plc.Boards.DACs.Count + newboard.DACs.Count <= plc.MaxAO)
                        {
                            if (plc.Boards.DOs.Count + newboard.DOs.Count <= plc.MaxDO)
                            {
                                if (plc.Boards.DIs.Count + newboard.DIs.Count <= plc.MaxDI)
                                {
                                    Board sel = null;
                                    // With a SmartBoardCOM selected, only remote boards may be
                                    // added, and they become its children. Local boards are
                                    // refused.
                                    if (m_selectedboard != null && m_selectedboard is SmartBoardCOM)
                                    {
                                        if (newboard.Remote)
                                        {
                                            // Counts of each I/O kind already on the COM board's
                                            // own sub-bus.
                                            int adscn, daccn, dicn, docn;
                                            adscn = (m_selectedboard as SmartBoardCOM).GetSubADCn();
                                            daccn = (m_selectedboard as SmartBoardCOM).GetSubDACn();
                                            dicn = (m_selectedboard as SmartBoardCOM).GetSubDIn();
                                            docn = (m_selectedboard as SmartBoardCOM).GetSubDOn();
                                            sel = m_selectedboard;
                                            // Each COM sub-bus is capped at 16 ADCs, 8 DACs, 16
                                            // DIs and 16 DOs. For example, 12 sub-bus ADCs plus a
                                            // device with 4 gives 16 and passes, while a device
                                            // with 5 fails.
                                            if ((adscn + newboard.ADCs.Count > 16) ||
                                                (daccn + newboard.DACs.Count > 8) ||
                                                (dicn + newboard.DIs.Count > 16) ||
                                                (docn + newboard.DOs.Count > 16)
                                                )
                                            {
                                                MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXIOS"), plc.MaxDI), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                                                return;
                                            }
                                            else if ((adscn + plc.Boards.ADCs.Count > plc.MaxAI) ||
                                                (daccn + plc.Boards.DACs.Count > plc.MaxAO) ||
                                                (dicn + plc.Boards.DIs.Count > plc.MaxDI) ||
                                                (docn + plc.Boards.DOs.Count > plc.MaxDO))
                                            {
                                                MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXIOSCPU"), plc.MaxDI), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                                                return;
                                            }
                                            else
                                            {
                                                // The board is attached with the COM board as its
                                                // parent. The sub-bus counts are then read again so
                                                // that AdjustIO gets the totals that include the new
                                                // device.
                                                this.graphPLC.AddBoard(newboard, sel);
                                                // Il bus remoto IO e' differente per ogni scheda remota e 
                                                // la prima scheda inizia ovviamente a indice 0
                                                adscn = (m_selectedboard as SmartBoardCOM).GetSubADCn();
                                                daccn = (m_selectedboard as SmartBoardCOM).GetSubDACn();
                                                dicn = (m_selectedboard as SmartBoardCOM).GetSubDIn();
                                                docn = (m_selectedboard as SmartBoardCOM).GetSubDOn();
                                                (m_selectedboard as SmartBoardCOM).AdjustIO(adscn, daccn, dicn, docn);
                                            }
                                        }
                                        else
                                        {
                                            MessageBox.Show(App.Resources.GetString("MESSAGE_PLCCOMPOSER_CANNOTADDLOCALBOARD"), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                                            return;
                                        }
                                    }
                                    else if (newboard is ModbusDeviceCompact)
                                    {
                                        (newboard as ModbusDeviceCompact).ComPort = int.Parse(this.tlsCOM.Text.Substring(4,1))-1;
                                        // The port set just above comes from tlsCOM's text:
                                        // Substring(4,1) of "COM 3" is "3", and subtracting one
                                        // stores 2, so ports are zero-based. The text must be at
                                        // least five characters long with a digit at position 4.
                                        // This branch runs only when no SmartBoardCOM is selected,
                                        // and it adds the device at PLC level with no parent.
                                        this.graphPLC.AddBoard(newboard, null);
                                    }
                                    else
                                        if (!newboard.Remote)
                                    {
                                        // A local board with no COM selection goes directly onto
                                        // the PLC, since sel is still null here. A remote board in
                                        // this situation reaches the bare return below, and
                                        // nothing is added.
                                        this.graphPLC.AddBoard(newboard, sel);
                                    }
                                    else
                                        return;
                                    // Runs only after one of the three placements above has
                                    // succeeded. The current labels are then refreshed so they
                                    // include the new board.
                                    newboard.CompleteAdd(plc);
                                                                       
                                    UpdateCurrent();

                                }
                                else
                                {
                                    MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXDIS"), plc.MaxDI), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                                }
                            }
                            else
                            {
                                MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXDOS"), plc.MaxDO), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                            }
                        }
                        else
                        {
                            MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXAOS"), plc.MaxAO), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }
                    }
                    else
                    {
                        MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXAIS"), plc.MaxAI), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
				}
			}
		}

        /// <summary>
        /// Writes the PLC's local and remote bus currents to the status strip with no decimals. For
        /// example, a value of 123.6 is shown as "IL:124mA". It requires graphPLC.Plc to be set.
        /// </summary>
        void UpdateCurrent()
        {
            tlbLocalCurrent.Text = string.Format("IL:{0:0}mA   ", graphPLC.Plc.LocalBusCurrentmA());
            tlbRemoteCurrent.Text = string.Format("IR:{0:0}mA   ", graphPLC.Plc.RemoteBusCurrentmA());
        }

        /// <summary>
        /// Replaces the selected top-level board with the selected library type while keeping its
        /// position, slot and I/O data. A SmartBoardCOM cannot be substituted, and nothing happens
        /// without both selections.
        /// </summary>
        private void btnSubstitute_Click(object sender, System.EventArgs e)
        {
            if (lsw.SelectedItems.Count == 1 && m_selectedboard != null && !(m_selectedboard is SmartBoardCOM))
            {
                string classname = ((BoardElement)lsw.SelectedItems[0].Tag).Class;
                // Unlike Add, the type is created with the PLC as its only argument, so a
                // substitutable class also needs a one-argument constructor.
                Board newboard = (Board)Activator.CreateInstance(Assembly.GetEntryAssembly().GetType(classname), new object[] { graphPLC.Plc });
                PLC plc = graphPLC.Plc;
                // The limits are checked on the net change: the current count minus the old
                // board's count plus the new board's count. For example, with MaxDI 16, a PLC
                // holding 16 DIs can swap an 8-DI board for another 8-DI board, since 16 - 8 + 8 =
                // 16.
                if (plc.Boards.ADCs.Count + newboard.ADCs.Count - m_selectedboard.ADCs.Count <= plc.MaxAI)
                {
                    if (plc.Boards.DACs.Count + newboard.DACs.Count - m_selectedboard.DACs.Count <= plc.MaxAO)
                    {

                        if (plc.Boards.DOs.Count + newboard.DOs.Count - m_selectedboard.DOs.Count <= plc.MaxDO)
                        {
                            if (plc.Boards.DIs.Count + newboard.DIs.Count - m_selectedboard.DIs.Count <= plc.MaxDI)
                            {
                                if (IsCompatible(m_selectedboard, newboard))
                                {
                                    // The new board is inserted at the old board's index so the
                                    // board order is kept. It then takes over the old board's I/O
                                    // data and slot.
                                    int index = m_selectedboard.PLC.Boards.IndexOf(m_selectedboard);
                                    m_selectedboard.PLC.Boards.Remove(m_selectedboard);
                                    m_selectedboard.PLC.Boards.Insert(index, newboard);
                                    newboard.CopyIOData(m_selectedboard);
                                    newboard.Slot = m_selectedboard.Slot;
                                    // Reassigning Plc and invalidating redraws the canvas.
                                    // Clearing the selection means the next Substitute or Delete
                                    // needs a new click.
                                    graphPLC.Plc = m_selectedboard.PLC;
                                    graphPLC.Invalidate();
                                    UpdateCurrent();
                                    m_selectedboard = null;

                                }
                                else
                                {
                                    MessageBox.Show(PLCSketch.Resources.ResStrings.MESSAGE_PLCCOMPOSER_BOARDSUNCOMPATIBLE, App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                                }
                            }
                            else
                            {
                                MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXDIS"), plc.MaxDI), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                            }
                        }
                        else
                        {
                            MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXDOS"), plc.MaxDO), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }
                    }
                    else
                    {
                        MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXAOS"), plc.MaxAO), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }
                else
                {
                    MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXAIS"), plc.MaxAI), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                }

            }
        }
        
        /// <summary>
        /// Two boards are compatible if they have the same runtime type, or if they have equal
        /// counts of ADCs, DACs, DIs and DOs. For example, a board with 4 ADCs, 0 DACs, 8 DIs and 8
        /// DOs matches any other type with the same four counts.
        /// </summary>
        private bool IsCompatible(Board board1, Board board2)
        {
            if (board1.GetType() == board2.GetType())
            {
                return true;
            }
            else if (board1.ADCs.Count == board2.ADCs.Count && 
                board1.DACs.Count == board2.DACs.Count &&
                board1.DIs.Count == board2.DIs.Count &&
                board1.DOs.Count == board2.DOs.Count)
            {
                return true;
            }
            return false;
        }

    private void mnuAddBoard_Click(object sender, System.EventArgs e)
    {
    }

 		
    /// <summary>
    /// Setting DialogResult on a form shown with ShowDialog closes it and hands OK back to the
    /// caller.
    /// </summary>
    private void btnOK_Click(object sender, System.EventArgs e)
    {
        this.DialogResult = DialogResult.OK;
    }


    private void lswBoards_SelectedIndexChanged(object sender, System.EventArgs e)
    {


    }

    /// <summary>
    /// Increases the scale by 0.1 while it is at most 1.2, so it stops growing at about 1.3. The
    /// canvas is repainted even when the scale did not change.
    /// </summary>
    private void btnZoomP_Click(object sender, EventArgs e)
    {
        if (graphPLC.scale <= 1.2f)
        {
            graphPLC.scale = graphPLC.scale + .1f;
        }
        graphPLC.Invalidate();
    }

    /// <summary>
    /// Decreases the scale by 0.1 while it is at least 0.2, so it bottoms out near 0.1.
    /// </summary>
    private void btnZoomM_Click(object sender, EventArgs e)
    {
        if (graphPLC.scale >= 0.2f)
        {
            graphPLC.scale = graphPLC.scale - .1f;
        }
        graphPLC.Invalidate();
    }

    /// <summary>
    /// Deletes either a top-level board or a device under a SmartBoardCOM, after a yes/no
    /// confirmation. The top-level path runs when a PLC board is selected and no sub-device is.
    /// </summary>
    private void btnDelete_Click(object sender, EventArgs e)
    {
        if (m_selectedboard != null && m_selectedsubboard == null)
        {
            if (MessageBox.Show(String.Format(App.Resources.GetString("QUESTION_DELETEBOARD"), m_selectedboard.Name),
                                    App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
            {
                int j;
                PLC plc=m_selectedboard.PLC;
                int settingsToRemove, settingsOffsetNew=0;
                // Walks the boards in order and sums their ADC counts to find where the selected
                // board's ADC settings start in ADCsSettings. Each later setting is then copied
                // down by that board's ADC count. For example, with boards of 4, 2 and 4 ADCs,
                // deleting the middle one gives offset 4 and shift 2, so entries 6 to 9 are copied
                // to 4 to 7. The two trailing entries are left as they were.
                foreach(Board board in plc.Boards )
                {
                    // A board without ADCs adds nothing to the offset. If the selected board has
                    // no ADCs, no settings are shifted at all.
                    settingsToRemove=board.ADCs.Count;
                    if(settingsToRemove>0)
                    {
                        if(board==m_selectedboard)
                        {
                            for(j=settingsOffsetNew+settingsToRemove;j<plc.Boards.ADCs.Count;j++)
                            {
                                ((ADCSetting)plc.Settings.ADCsSettings[j-settingsToRemove]).a=((ADCSetting)plc.Settings.ADCsSettings[j]).a;
                                ((ADCSetting)plc.Settings.ADCsSettings[j-settingsToRemove]).b=((ADCSetting)plc.Settings.ADCsSettings[j]).b;
                                ((ADCSetting)plc.Settings.ADCsSettings[j-settingsToRemove]).Samples=((ADCSetting)plc.Settings.ADCsSettings[j]).Samples;
                                ((ADCSetting)plc.Settings.ADCsSettings[j-settingsToRemove]).Type=((ADCSetting)plc.Settings.ADCsSettings[j]).Type;
                                ((ADCSetting)plc.Settings.ADCsSettings[j-settingsToRemove]).MinSample=((ADCSetting)plc.Settings.ADCsSettings[j]).MinSample;
                                ((ADCSetting)plc.Settings.ADCsSettings[j-settingsToRemove]).MaxSample=((ADCSetting)plc.Settings.ADCsSettings[j]).MaxSample;
                                ((ADCSetting)plc.Settings.ADCsSettings[j-settingsToRemove]).AvgRemote=((ADCSetting)plc.Settings.ADCsSettings[j]).AvgRemote;
                            }
                            // The shifting above uses plc.Boards.ADCs.Count from before the
                            // removal, which still includes the deleted board's ADCs. That is why
                            // the board is removed only afterwards.
                            break;
                        }
                        else settingsOffsetNew+=settingsToRemove;

                    }
                }
                // Removes the board, then reassigns the PLC to the canvas and repaints. The
                // current labels are refreshed as well.
                m_selectedboard.PLC.Boards.Remove(m_selectedboard);
                this.graphPLC.Plc = m_selectedboard.PLC;
                this.graphPLC.Invalidate();
                UpdateCurrent();
            }
            // The selection is cleared whether or not the user confirmed.
            m_selectedboard = null;
        }
        else if (m_selectedsubboard != null)
        {
            // Finds the SmartBoardCOM whose Boards list holds the selected device, compared by
            // reference. It removes the device, recomputes that COM board's sub-bus I/O with
            // AdjustIO, and stops at the first match.
            if (MessageBox.Show(String.Format(App.Resources.GetString("QUESTION_DELETEBOARD"), m_selectedsubboard.Name),
                                    App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
            {
                PLC plc = graphPLC.Plc;
                foreach (Board board in plc.Boards)
                {
                    if (board is SmartBoardCOM)
                    {
                        Board toremove = null;
                        foreach (Board subboard in (board as SmartBoardCOM).Boards)
                        {
                            if (subboard == this.m_selectedsubboard)
                            {
                                toremove = subboard;
                                break;
                            }
                        }
                        if (toremove != null)
                        {
                            (board as SmartBoardCOM).Boards.Remove(toremove);
                            int adscn, daccn, dicn, docn;
                            adscn = (board as SmartBoardCOM).GetSubADCn();
                            daccn = (board as SmartBoardCOM).GetSubDACn();
                            dicn = (board as SmartBoardCOM).GetSubDIn();
                            docn = (board as SmartBoardCOM).GetSubDOn();
                            (board as SmartBoardCOM).AdjustIO(adscn, daccn, dicn, docn);
                            this.m_selectedsubboard = null;

                            this.graphPLC.Plc = plc;
                            this.graphPLC.Invalidate();
                            UpdateCurrent();
                            break;
                        }
                    }

                }
            }
        }
    }

    /// <summary>
    /// Records the canvas selection and updates the status strip. A click whose parent is the PLC
    /// selects a top-level board or the CPU. A click whose parent is a board selects a device under
    /// that board, which is handled as a SmartBoardCOM.
    /// </summary>
    private void graphPLC_ClickOnSlot(GraphPlc.ClickOnSlotArgs e)
    {
        if (e.Parent != null && e.Parent is PLC)
        {
            // Delete and Substitute are enabled only when a board, not an empty slot or the CPU,
            // is under the click.
            btnDelete.Enabled = (e.Board != null);
            btnSubstitute.Enabled = (e.Board != null);
            m_selectedboard = e.Board;
            m_selectedsubboard = null;
            if (!e.CPUSelected)
            {
                if (m_selectedboard != null)
                {
                    tlbBoardCurrent.Text = string.Format("Ib:{0}mA", m_selectedboard.BusCurrentmA);
                    // LocalRemoteSlot is shown as two hex digits, so slot 10 appears as "(0AH)".
                    lblModel.Text = string.Format("{0} ({1:X2}H) ", m_selectedboard.Name, m_selectedboard.LocalRemoteSlot);
                }
                else
                {
                    tlbBoardCurrent.Text = string.Format("Ib:{0}mA", 0);
                    lblModel.Text = "";
                }
            }
            else
            {
                // For the CPU, the label shows the current reported by the PLC instead of a
                // board's bus current.
                tlbBoardCurrent.Text = string.Format("Ib:{0}mA", (e.Parent as PLC).GetCpuCurrent());
                lblModel.Text = "CPU";

            }
        }
        else if (e.Parent != null && e.Parent is Board)
        {
            // m_selectedboard is not changed here, so a later Add still targets the COM board that
            // was last clicked at PLC level. AdjustIO is rerun on every such click with the
            // sub-bus totals. The label then shows the total current of the devices under the COM
            // board.
            m_selectedsubboard = e.Board;
            int adscn, daccn, dicn, docn;
            adscn = (e.Parent as SmartBoardCOM).GetSubADCn();
            daccn = (e.Parent as SmartBoardCOM).GetSubDACn();
            dicn = (e.Parent as SmartBoardCOM).GetSubDIn();
            docn = (e.Parent as SmartBoardCOM).GetSubDOn();
            (e.Parent as SmartBoardCOM).AdjustIO(adscn, daccn, dicn, docn);
            lblModel.Text = string.Format("{0} ({1:X2}H) ", e.Board.Name, e.Board.LocalRemoteSlot);
            tlbBoardCurrent.Text = string.Format("Ib COM:{0}mA", (e.Parent as SmartBoardCOM).GetBoardsCurrent());
        }
    }

    /// <summary>
    /// Opens the properties of a double-clicked board. The ModbusDeviceModulo and
    /// ModbusDeviceCompact checks must come before the general BoardBase case, because those types
    /// get the PLC and a null parent. Boards that are not BoardBase open UIBoardProperties.
    /// </summary>
    private void graphPLC_DoubleClickOnSlot(GraphPlc.ClickOnSlotArgs e)
    {
        if (e.Board != null)
        {
            if (e.Board is BoardBase)
            {
                if (e.Board is ModbusDeviceModulo)
                {
                    (e.Board as ModbusDeviceModulo).ShowDialog(graphPLC.Plc, null);
                }
                else if (e.Board is ModbusDeviceCompact)
                {
                    (e.Board as ModbusDeviceCompact).ShowDialog(graphPLC.Plc,null);
                }
                else
                    (e.Board as BoardBase).ShowDialog();
            }
            else
            {
                UIBoardProperties ubp = new UIBoardProperties(graphPLC.Plc, e.Board);
                ubp.ShowDialog();
            }
        }
    }
    /// <summary>
    /// Like the slot handler, except that a ModbusDeviceCompact gets its parent as a SmartBoardCOM.
    /// That parent must be one, because its Boards list is then walked to rebuild the I/Os of every
    /// compact device on it.
    /// </summary>
    private void GraphPLC_DoubleClickOnCPU(GraphPlc.ClickOnSlotArgs e)
    {
        if (e.Board != null)
        {
            if (e.Board is BoardBase)
            {
                if (e.Board is ModbusDeviceCompact)
                {
                    SmartBoardCOM scom = e.Parent as SmartBoardCOM;
                    (e.Board as ModbusDeviceCompact).ShowDialog(graphPLC.Plc, scom);
                    foreach (Board dev in scom.Boards)
                        if (dev is ModbusDeviceCompact)
                            (dev as ModbusDeviceCompact).CreateIOs(graphPLC.Plc);
                }
                else
                    (e.Board as BoardBase).ShowDialog();
            }
            else
            {
                UIBoardProperties ubp = new UIBoardProperties(graphPLC.Plc, e.Board);
                ubp.ShowDialog();
            }
        }
    }
    /// <summary>
    /// The Delete key follows the same path as the Delete button, including the confirmation
    /// prompt.
    /// </summary>
    private void UIPLCComposerDDCX_KeyDown(object sender, KeyEventArgs e)
    {
        if (e.KeyCode == Keys.Delete)
            btnDelete.PerformClick();
    }

    /// <summary>
    /// Opens the plug-and-play dialog modally on the current PLC. Nothing here repaints the canvas
    /// or the current labels when it closes.
    /// </summary>
    private void btnPlugAndPlay_Click(object sender, EventArgs e)
    {
        UIBoardPlugAndPlay uibp = new UIBoardPlugAndPlay(graphPLC.Plc);
        uibp.ShowDialog();

    }

    private void ExButton1_Click(object sender, EventArgs e)
    {

    }

    /// <summary>
    /// Each COM item writes "COM n". btnAdd_Click reads the digit at index 4 of this text, so the
    /// format has to stay the same.
    /// </summary>
    private void cOM1ToolStripMenuItem_Click(object sender, EventArgs e)
    {
        this.tlsCOM.Text = "COM 1";
    }

    private void cOM2ToolStripMenuItem_Click(object sender, EventArgs e)
    {
        this.tlsCOM.Text = "COM 2";
    }

    private void cOM3ToolStripMenuItem_Click(object sender, EventArgs e)
    {
        this.tlsCOM.Text = "COM 3";
    }

    private void cOM4ToolStripMenuItem_Click(object sender, EventArgs e)
    {
        this.tlsCOM.Text = "COM 4";
    }
	
  	}
}
