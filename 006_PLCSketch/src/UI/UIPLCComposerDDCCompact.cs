/*
 * Dialog form for composing a DDCCompact controller: a list on the left shows a catalogue of
 * expansion boards, couplers and Modbus devices, and a GraphPlc view on the right draws the
 * controller's slots. The catalogue is built once as BoardElement records that carry each board's
 * type name. FillLib filters it into the list by mask, according to what was last clicked in the
 * drawing. Slot clicks store the clicked board or sub-board in m_selectedboard and
 * m_selectedsubboard. The Add, Substitute and Delete buttons act on those fields after checking
 * channel limits or coupler rules, and each successful change refreshes the bus currents in the
 * status strip through UpdateCurrent.
 */
#region Using directives

using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using System.Reflection;

using LorleLor;
using RalroVio;
using RalroVio.Controls;

#endregion

namespace PLCSketch.UI
{
	/// <summary>
	/// Descrizione di riepilogo per UIPLCComposer.
	/// </summary>
	public class UIPLCComposerDDCCompact : System.Windows.Forms.Form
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
    /// <summary>
    /// Drawing of the controller being edited; its Plc property is the PLC that every add,
    /// substitute and delete works on.
    /// </summary>
    private GraphPlc graphPLC;
    private RalroVio.Controls.exButton btnZoomP;
    private RalroVio.Controls.exButton btnZoomM;
    private RalroVio.Controls.exButton btnDelete;
    /// <summary>
    /// Catalogue of BoardElement records filled by LoadLibraryDDCCompact. FillLib copies the
    /// entries whose Mask matches into lsw, and each list item's Tag points back to its record.
    /// </summary>
    private System.Collections.ArrayList BoardLibrary;
    private RalroVio.Controls.exButton btnSubstitute;
    private StatusStrip statusStrip1;
    private ToolStripStatusLabel tlbLocalCurrent;
    private ToolStripStatusLabel tlbRemoteCurrent;
    private ToolStripStatusLabel tlbBoardCurrent;
    private RalroVio.Controls.exButton btnPlugAndPlay;
    private ToolStripStatusLabel lblModel;
    public System.Windows.Forms.HelpProvider help;
    /// <summary>
    /// Board last clicked directly on the PLC in the drawing. Substitute and the top-level Delete
    /// act on it, and Add treats it as the target coupler when it is a SmartBoardCOM or
    /// SmartBoardCOMEx.
    /// </summary>
    private Board m_selectedboard;
		/// <summary>
		/// Board last clicked inside another board, such as a device under a coupler. While it is
		/// non-null, Delete removes it instead of m_selectedboard.
		/// </summary>
		private Board m_selectedsubboard;
		/// <summary>
		/// Mask last passed to FillLib, so repeated clicks that ask for the same filter do not
		/// rebuild the list.
		/// </summary>
		private BoardElement.Masks m_lastmask;
    
    /// <summary>
    /// Builds the composer for a given controller, after InitializeComponent has created the child
    /// controls.
    /// </summary>
    public UIPLCComposerDDCCompact(DDCCompact plc)
    {
      //
			// Necessario per la scomposizione del modulo
			//
			InitializeComponent();

      // Registers the controller in the project's table of open PLCs, keyed by its Path, unless an
      // entry with that path is already there.
      if (!App.CurrentProject.m_PLCOpened.ContainsKey(plc.Path))
      {
        App.CurrentProject.m_PLCOpened.Add(plc.Path, plc);
      }
			
			// Event Handlers
			graphPLC.ClickOnSlot += new GraphPlc.ClickOnSlotDelegate(graphPLC_ClickOnSlot);
			// Double-click on a slot opens that board's property dialog, and double-click on the
			// CPU opens the dialog of the first board in the list.
			graphPLC.DoubleClickOnSlot += new GraphPlc.ClickOnSlotDelegate(graphPLC_DoubleClickOnSlot);
			graphPLC.DoubleClickOnCPU += new GraphPlc.ClickOnSlotDelegate(GraphPLC_DoubleClickOnCPU);
			graphPLC.ClickOnBlank += new GraphPlc.ClickOnSlotDelegate(GraphPLC_ClickOnBlank);
      // Delete key support; KeyPreview is set in InitializeComponent, so the form sees the key
      // before the focused child control does.
      this.KeyDown += new KeyEventHandler(UIPLCComposerDDCCompact_KeyDown);

			graphPLC.scale = 0.7f;
			// Plc must be set before LoadLibraryDDCCompact and UpdateCurrent, because both read
			// the controller through graphPLC.Plc or the plc argument.
			graphPLC.Plc = plc;
			graphPLC.Selectable = true;
      
      BoardLibrary = new ArrayList();
      // Fills BoardLibrary and then calls FillLib with the LOCAL mask, so the list holds items by
      // the time the next lines select the first one.
      LoadLibraryDDCCompact(plc);
      
			if (lsw.Items.Count > 0)
			{
				lsw.Items[0].Selected = true;
        lsw.Focus();
			}

      lblModel.Text = "";

      // Shows the local and remote bus currents of the controller as loaded, before any board is
      // clicked.
      UpdateCurrent();
    }
		
    /// <summary>
    /// Parameterless form: it sets no Plc, loads no catalogue and hooks only the click and
    /// blank-click events, so the add, substitute and delete handlers have no controller to work on
    /// here.
    /// </summary>
    public UIPLCComposerDDCCompact()
    {
      //
			// Necessario per la scomposizione del modulo
			//
			InitializeComponent();
			
			// Event Handlers
      graphPLC.scale = 0.7f;
      
			graphPLC.ClickOnSlot += new GraphPlc.ClickOnSlotDelegate(graphPLC_ClickOnSlot);
			graphPLC.ClickOnBlank += new GraphPlc.ClickOnSlotDelegate(GraphPLC_ClickOnBlank);
			
			m_selectedboard = null;
		}

		/// <summary>
		/// Pulire le risorse in uso.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Disposing is true when called from Dispose(); only then are the managed components
			// released, and the base class always runs.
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
		/// Metodo necessario per il supporto della finestra di progettazione. Non modificare
		/// il contenuto del metodo con l'editor di codice.
		/// </summary>
		private void InitializeComponent()
		{
      this.components = new System.ComponentModel.Container();
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIPLCComposerDDCCompact));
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
      this.graphPLC = new PLCSketch.UI.GraphPlc();
      this.statusStrip1 = new System.Windows.Forms.StatusStrip();
      this.lblModel = new System.Windows.Forms.ToolStripStatusLabel();
      this.tlbLocalCurrent = new System.Windows.Forms.ToolStripStatusLabel();
      this.tlbRemoteCurrent = new System.Windows.Forms.ToolStripStatusLabel();
      this.tlbBoardCurrent = new System.Windows.Forms.ToolStripStatusLabel();
      this.help = new System.Windows.Forms.HelpProvider();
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
      this.iml.Images.SetKeyName(0, "plc5.bmp");
      this.iml.Images.SetKeyName(1, "plcremote.bmp");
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
      // graphPLC
      // 
      resources.ApplyResources(this.graphPLC, "graphPLC");
      this.graphPLC.BackColor = System.Drawing.Color.White;
      this.graphPLC.Name = "graphPLC";
      this.graphPLC.Plc = null;
      this.graphPLC.Selectable = false;
      this.help.SetShowHelp(this.graphPLC, ((bool)(resources.GetObject("graphPLC.ShowHelp"))));
      // 
      // statusStrip1
      // 
      this.statusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.lblModel,
            this.tlbLocalCurrent,
            this.tlbRemoteCurrent,
            this.tlbBoardCurrent});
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
      // UIPLCComposerDDCCompact
      // 
      resources.ApplyResources(this, "$this");
      this.BackColor = System.Drawing.Color.White;
      this.Controls.Add(this.panel2);
      this.Controls.Add(this.splitter2);
      this.Controls.Add(this.panel1);
      this.Controls.Add(this.panBottom);
      this.KeyPreview = true;
      this.MinimizeBox = false;
      this.Name = "UIPLCComposerDDCCompact";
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
    /// Builds the catalogue: each board class is created once, only to read its Name and Remark
    /// into a BoardElement. The Class string must be the full type name as found in the entry
    /// assembly, because btnAdd_Click creates boards from it through reflection.
    /// </summary>
    private void LoadLibraryDDCCompact(DDCCompact plc)
    {
      BoardElement be;
      Board board;

      // Boards in the Mix group that do not set Mask keep the default value of BoardElement.Mask,
      // and FillLib matches them against the requested mask with that value.
      board = new MLSmartBoardIOMIX010V(plc, true);
      be = new BoardElement();
      be.Name = board.Name;
      be.Description = board.Remark;
      be.GroupType = Board.GroupTypes.Mix;			
      be.Class = "PLCSketch.MLSmartBoardIOMIX010V";
      BoardLibrary.Add(be);

			board = new MLSmartBoardIOMIXR1700(plc, true);
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.Mix;
			be.Class = "PLCSketch.MLSmartBoardIOMIXR1700";
			BoardLibrary.Add(be);

			board = new MLSmartBoardAA44_010V(plc, true);
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.Mix;
			be.Class = "PLCSketch.MLSmartBoardAA44_010V";
			BoardLibrary.Add(be);

			board = new MLSmartBoardAA44_R1700(plc, true);
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.Mix;
			be.Class = "PLCSketch.MLSmartBoardAA44_R1700";
			BoardLibrary.Add(be);

			board = new MLSmartBoardIO44(plc, true);
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.Mix;			
			be.Class = "PLCSketch.MLSmartBoardIO44";
			BoardLibrary.Add(be);

      board = new MLSmartBoardGenericIO44(plc, true);
      be = new BoardElement();
      be.Name = board.Name;
      be.Description = board.Remark;
      be.GroupType = Board.GroupTypes.ProgLocalSlaves;
      be.Class = "PLCSketch.MLSmartBoardGenericIO44";
      BoardLibrary.Add(be);

      board = new MLSmartBoardGenericAA44(plc, true);
      be = new BoardElement();
      be.Name = board.Name;
      be.Description = board.Remark;
      be.GroupType = Board.GroupTypes.ProgLocalSlaves;
      be.Class = "PLCSketch.MLSmartBoardGenericAA44";
      BoardLibrary.Add(be);

			// The remote programmable boards get the COUPLER_EX mask, so they appear in the list
			// only after a SmartBoardCOMEx slot is clicked.
			board = new MRSmartBoardGenericAA44(plc, true);
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.Mask = BoardElement.Masks.COUPLER_EX;
			be.GroupType = Board.GroupTypes.ProgRemoteSlaves;
			be.Class = "PLCSketch.MRSmartBoardGenericAA44";
			BoardLibrary.Add(be);

			board = new MRSmartBoardGenericIO44(plc, true);
			be = new BoardElement();
			be.Name = board.Name;
			be.Mask = BoardElement.Masks.COUPLER_EX;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.ProgRemoteSlaves;
			be.Class = "PLCSketch.MRSmartBoardGenericIO44";
			BoardLibrary.Add(be);

			// The two coupler entries go into the Others group; adding them is governed by the
			// coupler-count rules in btnAdd_Click.
			board = new SmartBoardCOM(plc, true);
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.Others;
			be.Class = "PLCSketch.SmartBoardCOM";
			BoardLibrary.Add(be);

			board = new SmartBoardCOMEx(plc, true);
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.Others;
			be.Class = "PLCSketch.SmartBoardCOMEx";
			BoardLibrary.Add(be);

      //Modbus Slave Boards
			board = new ModbusDeviceIO44();
			// Modbus devices are marked Remote with the COUPLER_IO mask: they are listed only when
			// a SmartBoardCOM is selected, and btnAdd_Click accepts a remote board only under a
			// coupler.
			be = new BoardElement();
			be.Name = board.Name;
			be.Mask = BoardElement.Masks.COUPLER_IO;
			be.Description = board.Remark;
			be.Class = "PLCSketch.ModbusDeviceIO44";
			be.GroupType = Board.GroupTypes.RemoteDevices;
			be.Remote = true;
			BoardLibrary.Add(be);

      board = new ModbusDeviceDI8();
      be = new BoardElement();
      be.Name = board.Name;
      be.Mask = BoardElement.Masks.COUPLER_IO;
      be.Description = board.Remark;
      be.Class = "PLCSketch.ModbusDeviceDI8";
      be.GroupType = Board.GroupTypes.RemoteDevices;
      be.Remote = true;
      BoardLibrary.Add(be);

      board = new ModbusDeviceDO8();
      be = new BoardElement();
      be.Name = board.Name;
      be.Mask = BoardElement.Masks.COUPLER_IO;
      be.Description = board.Remark;
      be.Class = "PLCSketch.ModbusDeviceDO8";
      be.GroupType = Board.GroupTypes.RemoteDevices;
      be.Remote = true;
      BoardLibrary.Add(be);

			board = new ModbusDeviceAA44();
			be = new BoardElement();
			be.Name = board.Name;
			be.Mask = BoardElement.Masks.COUPLER_IO;
			be.Description = board.Remark;
			be.Class = "PLCSketch.ModbusDeviceAA44";
			be.GroupType = Board.GroupTypes.RemoteDevices;
			be.Remote = true;
			BoardLibrary.Add(be);

			board = new ModbusDeviceADC4();
			be = new BoardElement();
			be.Name = board.Name;
			be.Mask = BoardElement.Masks.COUPLER_IO;
			be.Description = board.Remark;
			be.Class = "PLCSketch.ModbusDeviceADC4";
			be.GroupType = Board.GroupTypes.RemoteDevices;
			be.Remote = true;
			BoardLibrary.Add(be);

			board = new ModbusDeviceDAC4();
			be = new BoardElement();
			be.Name = board.Name;
			be.Mask = BoardElement.Masks.COUPLER_IO;
			be.Description = board.Remark;
			be.Class = "PLCSketch.ModbusDeviceDAC4";
			be.GroupType = Board.GroupTypes.RemoteDevices;
			be.Remote = true;
			BoardLibrary.Add(be);

			board = new ModbusDeviceSS8844_010V();
			be = new BoardElement();
			be.Name = board.Name;
			be.Mask = BoardElement.Masks.COUPLER_IO;
			be.Description = board.Remark;			
			be.Class = "PLCSketch.ModbusDeviceSS8844_010V";
			be.GroupType = Board.GroupTypes.RemoteDevices;
			be.Remote = true;
			BoardLibrary.Add(be);

			board = new ModbusDeviceSS8844_R1700();
			be = new BoardElement();
			be.Name = board.Name;
			be.Mask = BoardElement.Masks.COUPLER_IO;
			be.Description = board.Remark;			
			be.Class = "PLCSketch.ModbusDeviceSS8844_R1700";
			be.GroupType = Board.GroupTypes.RemoteDevices;
			be.Remote = true;
			BoardLibrary.Add(be);

			board = new ModbusDeviceGeneric();
			be = new BoardElement();
			be.Name = board.Name;
			be.Mask = BoardElement.Masks.COUPLER_IO;
			be.Description = board.Remark;			
			be.Class = "PLCSketch.ModbusDeviceGeneric";
			be.GroupType = Board.GroupTypes.RemoteDevices;
			be.Remote = true;
			BoardLibrary.Add(be);
			
			// Shows the local catalogue first, the same view that a click on a blank area or a
			// top-level slot restores.
			FillLib(BoardElement.Masks.LOCAL);
		}

		/// <summary>
		/// Rebuilds the list with the catalogue entries whose Mask shares at least one bit with the
		/// given mask, placing each in a group chosen by GroupType and by its Remote flag.
		/// </summary>
		private void FillLib(BoardElement.Masks mask)
		{
			// Skipping an unchanged mask keeps the current selection; graphPLC_ClickOnSlot always
			// calls with LOCAL first and may then switch to a coupler mask in the same click.
			if(m_lastmask == mask)
			{
				return;
			}

			m_lastmask = mask;
			ListViewItem item;
			ListViewItem.ListViewSubItem[] subitems;
			ListViewGroup adcgroup	= lsw.Groups.Add("MLADC", "Schede ADC");
			ListViewGroup dacgroup	= lsw.Groups.Add("MLDAC", "Schede DAC");
			ListViewGroup iogroup	= lsw.Groups.Add("MLIO", "Schede IO");
			ListViewGroup mixgroup	= lsw.Groups.Add("MLMIX", "Schede Miste");
			ListViewGroup ogroup	= lsw.Groups.Add("MLOTHERS", "Altre Schede");

			ListViewGroup radcgroup		= lsw.Groups.Add("MRADC", "Schede ADC Remote");
			ListViewGroup rdacgroup		= lsw.Groups.Add("MRDAC", "Schede DAC Remote");
			ListViewGroup riogroup		= lsw.Groups.Add("MRIO", "Schede IO Remote");
			ListViewGroup rmixgroup		= lsw.Groups.Add("MRMIX", "Schede Miste Remote");
			ListViewGroup rogroup		= lsw.Groups.Add("MROTHERS", "Altre Schede Remote");
			ListViewGroup modbusrtugroup= lsw.Groups.Add("MODBUSRTU", "Dispositivi Modbus RTU");

			ListViewGroup locprogslaves = lsw.Groups.Add("MLP", "Schede di espansione locale Programmabili");
			ListViewGroup remprogslaves = lsw.Groups.Add("MRP", "Schede di espansione remote Programmabili");
			ListViewGroup remslaves = lsw.Groups.Add("REM", "Schede IO di espansione remote");
			
			// Items are cleared and re-added for every mask change, so any list selection is lost
			// when the filter changes.
			lsw.Items.Clear();
			foreach(BoardElement be in BoardLibrary)
			{
				// Bitwise test: for example, an entry with COUPLER_IO is shown for
				// FillLib(COUPLER_IO) but not for FillLib(LOCAL), unless the two flags share bits.
				// NONE is passed when a coupler's sub-board is clicked.
				if((be.Mask & mask) != 0)
				{
					subitems = new ListViewItem.ListViewSubItem[2];
					subitems[0] = new ListViewItem.ListViewSubItem();
					subitems[1] = new ListViewItem.ListViewSubItem();
					subitems[0].Text = be.Name;
					subitems[1].Text = be.Description;
					if(be.Remote)
					{
						// Remote entries use image index 1 and the "remote" group set; each
						// GroupType sets the group once, since the ifs test distinct enum values.
						item = new ListViewItem(subitems, 1);
						if(be.GroupType == Board.GroupTypes.ADCs)
						{
							item.Group = radcgroup;
						}
						if(be.GroupType == Board.GroupTypes.DACs)
						{
							item.Group = rdacgroup;
						}
						if(be.GroupType == Board.GroupTypes.IOs)
						{
							item.Group = riogroup;
						}
						if(be.GroupType == Board.GroupTypes.Mix)
						{
							item.Group = rmixgroup;
						}
						if(be.GroupType == Board.GroupTypes.Others)
						{
							item.Group = rogroup;
						}
						
						// The programmable, Modbus RTU and remote-device groups are shared between
						// the remote and local branches, so these GroupTypes land in the same
						// group either way.
						if(be.GroupType == Board.GroupTypes.ProgLocalSlaves)
            {
              item.Group = locprogslaves;
            }

						if(be.GroupType == Board.GroupTypes.ModbusRTUDevices)
						{
							item.Group = modbusrtugroup;
						}

						if(be.GroupType == Board.GroupTypes.ProgRemoteSlaves)
						{
							item.Group = remprogslaves;
						}

						if(be.GroupType == Board.GroupTypes.RemoteDevices)
						{
							item.Group = remslaves;
						}
					}
					else
					{
						// Local entries use image index 0 and the local group set.
						item = new ListViewItem(subitems, 0);
						if(be.GroupType == Board.GroupTypes.ADCs)
						{
							item.Group = adcgroup;
						}
						if(be.GroupType == Board.GroupTypes.DACs)
						{
							item.Group = dacgroup;
						}
						if(be.GroupType == Board.GroupTypes.IOs)
						{
							item.Group = iogroup;
						}
						if(be.GroupType == Board.GroupTypes.Mix)
						{
							item.Group = mixgroup;
						}
						if(be.GroupType == Board.GroupTypes.Others)
						{
							item.Group = ogroup;
						}

						if(be.GroupType == Board.GroupTypes.ProgLocalSlaves)
						{
							item.Group = locprogslaves;
						}

						if(be.GroupType == Board.GroupTypes.ModbusRTUDevices)
						{
							item.Group = modbusrtugroup;
						}

						if(be.GroupType == Board.GroupTypes.ProgRemoteSlaves)
						{
							item.Group = remprogslaves;
						}

						if(be.GroupType == Board.GroupTypes.RemoteDevices)
						{
							item.Group = remslaves;
						}
					}
					
					// The Tag gives btnAdd_Click and btnSubstitute_Click the class name, Name and
					// Description of the chosen entry.
					item.Tag = be;
					lsw.Items.Add(item);
				}
			}
		}

    /// <summary>
    /// Adds the selected catalogue entry to the controller. It first checks the four channel
    /// limits, then decides where the board goes according to the coupler selected in the drawing.
    /// </summary>
    private void btnAdd_Click(object sender, EventArgs e)
    {
      if(lsw.SelectedItems.Count == 1)
      {
        string boardname = ((BoardElement)lsw.SelectedItems[0].Tag).Class;

        // Creates the board by reflection from the Class string, through the (PLC, bool)
        // constructor of the type in the entry assembly; a name that does not resolve there makes
        // GetType return null.
        Board board = (Board)Activator.CreateInstance(Assembly.GetEntryAssembly().GetType(boardname), new object[]{graphPLC.Plc, true});      

        // Name and Remark are copied from the catalogue record.
        board.Name = ((BoardElement)lsw.SelectedItems[0].Tag).Name;
				board.Remark = ((BoardElement)lsw.SelectedItems[0].Tag).Description;

        // A Modbus board is rejected with a stop message unless the board last clicked is a
        // SmartBoardCOM or SmartBoardCOMEx.
        PLC plc = graphPLC.Plc;

				((SmartBoard)board).IsSlave = true;

        // Controllo se la scheda è di tipo Modbus
        if (plc != null &&
          board is ModbusBoard &&
          !(m_selectedboard is PLCSketch.SmartBoardCOM) &&
          !(m_selectedboard is PLCSketch.SmartBoardCOMEx))
				{
					// Serve un accoppiatore Modbus
          MessageBox.Show(App.Resources.GetString("MESSAGE_PLCCOMPOSER_BOARDNOTCOMPATIBLE"), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), 
					                 MessageBoxButtons.OK, MessageBoxIcon.Stop);
					return;
				}

				// Channel limit: current total plus the new board minus the channels of
				// boardslist[0] must not exceed the maximum. For example, with 12 ADCs in total, 4
				// of them on the first board, a new board with 4 ADCs and MaxAI 16, the sum is
				// 12+4-4=12 and the add goes on.
				if(plc.Boards.ADCs.Count + board.ADCs.Count - ((SmartBoard)plc.Boards.boardslist[0]).ADCs.Count <= plc.MaxAI)
				{
					if(plc.Boards.DACs.Count + board.DACs.Count - ((SmartBoard)plc.Boards.boardslist[0]).DACs.Count <= plc.MaxAO)
					{
            if(plc.Boards.DOs.Count + board.DOs.Count - ((SmartBoard)plc.Boards.boardslist[0]).DOs.Count <= plc.MaxDO)
            {
              if(plc.Boards.DIs.Count + board.DIs.Count - ((SmartBoard)plc.Boards.boardslist[0]).DIs.Count <= plc.MaxDI)
              {
                Board board2 =  null;
                // With an exchange coupler selected, only a remote board may be added. It is
                // attached under that coupler, and the coupler then recomputes its exchange
                // variables.
                if(m_selectedboard != null && m_selectedboard is SmartBoardCOMEx)
                {
                  if(board.Remote)
                  {
                    board2 = m_selectedboard;
                    graphPLC.AddBoard(board, board2);
                    (m_selectedboard as SmartBoardCOMEx).AdjustExVariables();
                  }
                  else
                  {
                    MessageBox.Show(App.Resources.GetString("MESSAGE_PLCCOMPOSER_CANNOTADDLOCALBOARD"), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), 
                                    MessageBoxButtons.OK, MessageBoxIcon.Stop);
                    return;
                  }
                }
                else if(m_selectedboard != null && m_selectedboard is SmartBoardCOM)
                {
                  if(board.Remote)
                  {
                    // With an I/O coupler selected, a remote board is added under it, and AdjustIO
                    // is called with the coupler's sub-channel counts and the new board's ADCs.
                    int subADC = (m_selectedboard as SmartBoardCOM).GetSubADCn();
                    int subDAC = (m_selectedboard as SmartBoardCOM).GetSubDACn();
                    int subDI = (m_selectedboard as SmartBoardCOM).GetSubDIn();
                    int subDO = (m_selectedboard as SmartBoardCOM).GetSubDOn();
                    board2 = m_selectedboard;
                    graphPLC.AddBoard(board, board2);
                    // The counts passed to AdjustIO are read after AddBoard, so they already
                    // include the new board.
                    subADC = (m_selectedboard as SmartBoardCOM).GetSubADCn();
                    subDAC = (m_selectedboard as SmartBoardCOM).GetSubDACn();
                    subDI = (m_selectedboard as SmartBoardCOM).GetSubDIn();
                    subDO = (m_selectedboard as SmartBoardCOM).GetSubDOn();
                    (m_selectedboard as SmartBoardCOM).AdjustIO(subADC, subDAC, subDI, subDO, board.ADCs);
                  }
                  else
                  {
                    MessageBox.Show(App.Resources.GetString("MESSAGE_PLCCOMPOSER_CANNOTADDLOCALBOARD"), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), 
                      MessageBoxButtons.OK, MessageBoxIcon.Stop);
                    return;
                  }
                }
                else
                {
                  // With no coupler selected, the board goes straight onto the PLC, and the
                  // coupler rules below decide whether that is allowed.
                  bool check = false;
                  string checkmessage = "";

                  // An exchange coupler is refused if any exchange or I/O coupler is already on
                  // the PLC; the loop stops at the first one found.
                  if(board is SmartBoardCOMEx)
                  {
                    foreach(Board b in graphPLC.Plc.Boards)
                    {
                      if(b is SmartBoardCOMEx)
                      {
                        check = true;
                        checkmessage = "Non può essere inserita più di un accoppiatore di scambio dati.";
                        break;
                      }
                      else if(b is SmartBoardCOM)
                      {
                        check = true;
                        checkmessage = "Questo accoppiatore non è compatibile con l'Accoppiaore per I/O.";
                        break;
                      }
                    }
                  }
                  else if(board is SmartBoardCOM)
                  {

                    // I/O couplers are counted without exchange couplers. The test runs after each
                    // increment, so finding a third existing one refuses the add (at most 3
                    // allowed). An exchange coupler seen before that refuses it too.
                    int ncoupler = 0;
                    foreach(Board b in graphPLC.Plc.Boards)
                    {
                      if(b is SmartBoardCOM && (!(b is SmartBoardCOMEx)))
                        ncoupler++;

                      if(ncoupler >= 3)
                      {
                        check = true;
                        checkmessage = "Non possono essere inseriti più di 3 Accoppiatori.";
                        break;
                      }
                      else if(b is SmartBoardCOMEx)
                      {
                        check = true;
                        checkmessage = "Questo accoppiatore non è compatibile con l'Accoppiatore per lo scambio dati.";
                        break;
                      }
                    }
                  }

                  if(!check)
                  {
                    // A remote board with no coupler selected is dropped without a message, and
                    // neither CompleteAdd nor UpdateCurrent runs.
                    if(!board.Remote)
                      graphPLC.AddBoard(board, board2);
                    else
                      return;
                  }
                  else
                  {
                    MessageBox.Show(checkmessage, App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), 
                                    MessageBoxButtons.OK, MessageBoxIcon.Stop);
                    return;
                  }
                }

                // Reached only after the board was placed, either under a coupler or on the PLC;
                // every rejection returns or falls into a limit message first.
                board.CompleteAdd(plc);
                UpdateCurrent();
              }
              else
              {
                MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXDIS"), plc.MaxDI), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), 
                                MessageBoxButtons.OK, MessageBoxIcon.Stop);
              }
            }
            else
            {
              MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXDOS"), plc.MaxDO), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), 
                              MessageBoxButtons.OK, MessageBoxIcon.Stop);
            }
					}
					else
          {
            MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXAOS"), plc.MaxAO), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), 
                            MessageBoxButtons.OK, MessageBoxIcon.Stop);
          }
				}
				else
				{
          MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXAIS"), plc.MaxAI), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), 
                          MessageBoxButtons.OK, MessageBoxIcon.Stop);
        }
      }
    }

    /// <summary>
    /// Writes the controller's local and remote bus currents into the status strip, rounded to
    /// whole milliamps; for example, 123.6 becomes "IL:124mA   ". It needs graphPLC.Plc to be set.
    /// </summary>
    private void UpdateCurrent()
    {
      tlbLocalCurrent.Text = String.Format("IL:{0:0}mA   ", graphPLC.Plc.LocalBusCurrentmA());
      tlbRemoteCurrent.Text = String.Format("IR:{0:0}mA   ", graphPLC.Plc.RemoteBusCurrentmA());
    }

    /// <summary>
    /// Replaces the board selected in the drawing with the selected catalogue entry, in the same
    /// list position and slot.
    /// </summary>
    private void btnSubstitute_Click(object sender, EventArgs e)
    {
      // The replacement runs only when exactly one catalogue item is selected and the selected
      // board is not a SmartBoardCOM; in every other case the click does nothing.
      if(lsw.SelectedItems.Count != 1 || m_selectedboard == null || !(m_selectedboard is PLCSketch.SmartBoardCOM))
      {
        if(lsw.SelectedItems.Count == 1 && m_selectedboard != null)
        {
          string boardname = ((BoardElement)lsw.SelectedItems[0].Tag).Class;
          // Unlike Add, this creates the board through a constructor that takes only the PLC.
          Board board = (Board)Activator.CreateInstance(Assembly.GetEntryAssembly().GetType(boardname), new object[]{graphPLC.Plc});      
          PLC plc = graphPLC.Plc;

          // These sums add the new board's channels to the full current total. They take out
          // the board being replaced, but not boardslist[0].
          if(plc.Boards.ADCs.Count + board.ADCs.Count - m_selectedboard.ADCs.Count <= plc.MaxAI)
          {
            if(plc.Boards.DACs.Count + board.DACs.Count - m_selectedboard.DACs.Count <= plc.MaxAO)
            {
              if(plc.Boards.DOs.Count + board.DOs.Count - m_selectedboard.DOs.Count <= plc.MaxDO)
              {
                if(plc.Boards.DIs.Count + board.DIs.Count - m_selectedboard.DIs.Count <= plc.MaxDI)
                {
                  // Limits passed; the two boards must also be of the same type or have matching
                  // channel counts.
                  if(IsCompatible(m_selectedboard, board))
                  {
                    // Remove and then insert at the saved index, so the new board keeps the old
                    // board's place, which decides where its channels fall in the PLC's lists.
                    int index = m_selectedboard.PLC.Boards.IndexOf(m_selectedboard);
                    m_selectedboard.PLC.Boards.Remove(m_selectedboard);
                    m_selectedboard.PLC.Boards.Insert(index, board);
                    
                    // Carries the old board's I/O configuration over to its replacement and reuses
                    // its slot number.
                    board.CopyIOData(m_selectedboard);
                    board.Slot = m_selectedboard.Slot;
                    
                    // Setting Plc again and invalidating makes the drawing show the new board; the
                    // selection is then cleared, since the old board is gone.
                    graphPLC.Plc = m_selectedboard.PLC;
                    graphPLC.Invalidate();

                    UpdateCurrent();
                    m_selectedboard = null;
                  }
                  else
                  {
                    MessageBox.Show(PLCSketch.Resources.ResStrings.MESSAGE_PLCCOMPOSER_BOARDSUNCOMPATIBLE, App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), 
                                    MessageBoxButtons.OK, MessageBoxIcon.Stop);
                    return;
                  }
                }
                else
                {
                  MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXDIS"), plc.MaxDI), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), 
                                  MessageBoxButtons.OK, MessageBoxIcon.Stop);
                }
              }
              else
              {
                MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXDOS"), plc.MaxDO), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), 
                                MessageBoxButtons.OK, MessageBoxIcon.Stop);
              }
            }
            else
            {
              MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXAOS"), plc.MaxAO), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), 
                              MessageBoxButtons.OK, MessageBoxIcon.Stop);
            }
          }
          else
          {
            MessageBox.Show(String.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXAIS"), plc.MaxAI), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), 
                            MessageBoxButtons.OK, MessageBoxIcon.Stop);
          }
        }
      }
    }

    /// <summary>
    /// Two boards are interchangeable when they are the same runtime type, or when their ADC, DAC,
    /// DI and DO counts are all equal; for example, a 4/4/0/0 board may replace another type with
    /// 4/4/0/0.
    /// </summary>
    private bool IsCompatible(Board board1, Board board2)
    {
      if(board1.GetType() == board2.GetType())
        return true;
      else if(board1.ADCs.Count == board2.ADCs.Count &&
              board1.DACs.Count == board2.DACs.Count &&
              board1.DIs.Count == board2.DIs.Count &&
              board1.DOs.Count == board2.DOs.Count)
        return true;
      else return false;
    }

		private void mnuAddBoard_Click(object sender, System.EventArgs e)
		{
		}

    /// <summary>
    /// Confirms the dialog with an OK result, which closes it when it was shown modally.
    /// </summary>
    private void btnOK_Click(object sender, EventArgs e)
    {
      DialogResult = DialogResult.OK;
    }

    private void lswBoards_SelectedIndexChanged(object sender, EventArgs e)
    {
    }

    /// <summary>
    /// Raises the scale by 0.1 while it is at most 1.2, so starting from 0.7 it stops near 1.3; the
    /// view is redrawn either way.
    /// </summary>
    private void btnZoomP_Click(object sender, EventArgs e)
    {
      if(graphPLC.scale <= 1.2f)
      {
        graphPLC.scale += 0.1f;
      }
      graphPLC.Invalidate();
    }

    /// <summary>
    /// Lowers the scale by 0.1 while it is at least 0.2, so it stops near 0.1.
    /// </summary>
    private void btnZoomM_Click(object sender, EventArgs e)
    {
      if(graphPLC.scale >= 0.2f)
      {
        graphPLC.scale -= 0.1f;
      }
      graphPLC.Invalidate();
    }

    /// <summary>
    /// Deletes the sub-board if one is selected, otherwise the top-level board, each after a yes/no
    /// confirmation.
    /// </summary>
    private void btnDelete_Click(object sender, EventArgs e)
    {
      if(m_selectedboard != null && m_selectedsubboard == null)
      {
        if(MessageBox.Show(String.Format(App.Resources.GetString("QUESTION_DELETEBOARD"), m_selectedboard.Name), App.Resources.GetString("MESSAGE_CAPTION_DELETE"), 
                          MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
        {
          // Before removing the board, its ADC settings are squeezed out of the PLC's ADC settings
          // table. Every later board's settings move down by the number of ADCs on the removed
          // board, so they stay aligned with the channels once the board is gone.
          PLC plc2 = m_selectedboard.PLC;
          int n; // Numero di Input presenti nella board
          // n2 is the running ADC count of the boards before the one being deleted; boards with no
          // ADCs are skipped and do not change it.
          int n2 = 0; // Numero di Input presenti nelle board precedenti

          foreach(Board b in plc2.Boards)
          {
            n = b.ADCs.Count;

            if(n != 0)
            {
              if(b == m_selectedboard)
              {
                // For example, with boards holding 4, 2 and 4 ADCs, deleting the second gives n2=4
                // and n=2, so settings 6..9 are copied to 4..7; the last n entries keep their old
                // values.
                for(int i = n2 + n; i < plc2.Boards.ADCs.Count; i++)
                {
                  ((PLCSketch.ADCSetting)plc2.Settings.ADCsSettings[i - n]).a = ((PLCSketch.ADCSetting)plc2.Settings.ADCsSettings[i]).a;
                  ((PLCSketch.ADCSetting)plc2.Settings.ADCsSettings[i - n]).b = ((PLCSketch.ADCSetting)plc2.Settings.ADCsSettings[i]).b;
                  ((PLCSketch.ADCSetting)plc2.Settings.ADCsSettings[i - n]).Samples = ((PLCSketch.ADCSetting)plc2.Settings.ADCsSettings[i]).Samples;
                  ((PLCSketch.ADCSetting)plc2.Settings.ADCsSettings[i - n]).Type = ((PLCSketch.ADCSetting)plc2.Settings.ADCsSettings[i]).Type;
                  ((PLCSketch.ADCSetting)plc2.Settings.ADCsSettings[i - n]).MinSample = ((PLCSketch.ADCSetting)plc2.Settings.ADCsSettings[i]).MinSample;
                  ((PLCSketch.ADCSetting)plc2.Settings.ADCsSettings[i - n]).MaxSample = ((PLCSketch.ADCSetting)plc2.Settings.ADCsSettings[i]).MaxSample;
                  ((PLCSketch.ADCSetting)plc2.Settings.ADCsSettings[i - n]).AvgRemote = ((PLCSketch.ADCSetting)plc2.Settings.ADCsSettings[i]).AvgRemote;
                }
                break; // Trovata board da eliminare
              }
              else
              {
                n2 += n; // Conteggio degli input sulle board. 
              }
            }
          }

          // The board is removed only after the settings shift, since the loop above reads
          // plc2.Boards.ADCs.Count with the board still present.
          m_selectedboard.PLC.Boards.Remove(m_selectedboard);

          graphPLC.Plc = m_selectedboard.PLC;
          graphPLC.Invalidate();

          UpdateCurrent();
        }

        // Cleared whether or not the user confirmed, so a second Delete needs a new click on the
        // board.
        m_selectedboard = null;
      }
      else if(m_selectedsubboard != null)
      {
        if(MessageBox.Show(String.Format(App.Resources.GetString("QUESTION_DELETEBOARD"), m_selectedsubboard.Name), App.Resources.GetString("MESSAGE_CAPTION_DELETE"), 
          MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
        {
          PLC plc = graphPLC.Plc;

          // Searches every I/O coupler for the selected sub-board and removes the first match. The
          // coupler then recomputes its I/O from its remaining sub-boards, and the handler
          // returns.
          foreach(Board b in plc.Boards)
          {
            if(b is SmartBoardCOM)
            {
              Board rb = null;
              foreach(Board b2 in (b as SmartBoardCOM).Boards)
              {
                if(b2 == m_selectedsubboard)
                {
                  rb = b2;
                  break;
                }
              }

              if(rb != null)
              {
                (b as SmartBoardCOM).Boards.Remove(rb);

                int subADC = (b as SmartBoardCOM).GetSubADCn();
                int subDAC = (b as SmartBoardCOM).GetSubDACn();
                int subDI = (b as SmartBoardCOM).GetSubDIn();
                int subDO = (b as SmartBoardCOM).GetSubDOn();
                (b as SmartBoardCOM).AdjustIO(subADC, subDAC, subDI, subDO, null);

                m_selectedsubboard = null;
                graphPLC.Plc = plc;
                graphPLC.Invalidate();

                UpdateCurrent();

                return;
              }
            }
          }
        }
      }
    }

    /// <summary>
    /// A click on empty space shows the local catalogue again.
    /// </summary>
    private void GraphPLC_ClickOnBlank(GraphPlc.ClickOnSlotArgs e)
    {
      FillLib(BoardElement.Masks.LOCAL);
    }

    /// <summary>
    /// Tracks what the user clicked in the drawing and updates the catalogue filter, the button
    /// states and the status labels to match.
    /// </summary>
    private void graphPLC_ClickOnSlot(GraphPlc.ClickOnSlotArgs e)
    {
      FillLib(BoardElement.Masks.LOCAL);

      if(e.Parent != null && e.Parent is PLC)
      {
        // Selecting a coupler on the PLC switches the list to the boards that can go under that
        // kind of coupler.
        if(e.Board is PLCSketch.SmartBoardCOMEx)
          FillLib(BoardElement.Masks.COUPLER_EX);
        else if(e.Board is PLCSketch.SmartBoardCOM)
          FillLib(BoardElement.Masks.COUPLER_IO);

        // Delete and Substitute are enabled only when a real board, not an empty slot, was
        // clicked.
        btnDelete.Enabled = e.Board != null;
        btnSubstitute.Enabled = e.Board != null;
        m_selectedboard = e.Board;
        m_selectedsubboard = null;
        if(!e.CPUSelected)
        {
          if(m_selectedboard != null)
            tlbBoardCurrent.Text = String.Format("Ib:{0}mA", m_selectedboard.BusCurrentmA);
          else
            tlbBoardCurrent.Text = String.Format("Ib:{0}mA", 0);
          // The slot is printed as two hex digits; for example, slot 10 shows as "0AH".
          lblModel.Text = m_selectedboard != null ? String.Format("{0} ({1:X2}H) ", m_selectedboard.Name, m_selectedboard.LocalRemoteSlot) : "";
        }
        else
        {
          // For the CPU, the status strip shows the current returned by the PLC's GetCpuCurrent
          // instead of a board's bus current.
          tlbBoardCurrent.Text = String.Format("Ib:{0}mA", (e.Parent as PLC).GetCpuCurrent());
          lblModel.Text = "CPU";
        }
      }
      else if(e.Parent != null && e.Parent is Board)
      {
        // A click inside a board selects a sub-board but leaves m_selectedboard as it was; Delete
        // gives the sub-board priority.
        m_selectedsubboard = e.Board;
        if(e.Parent is SmartBoardCOM)
        {
          // With NONE selected, no catalogue entry can be added while a coupler's device is
          // selected.
          FillLib(BoardElement.Masks.NONE);
          SmartBoardCOM cp = e.Parent as SmartBoardCOM;

          int subADC = cp.GetSubADCn();
          int subDAC = cp.GetSubDACn();
          int subDI = cp.GetSubDIn();
          int subDO = cp.GetSubDOn();
          // AdjustIO is called with no new ADCs, so the coupler recomputes its I/O from its
          // current sub-boards each time one of them is clicked.
          cp.AdjustIO(subADC, subDAC, subDI, subDO, null);

          tlbBoardCurrent.Text = String.Format("Ib COM:{0}mA", (e.Parent as SmartBoardCOM).GetBoardsCurrent());
        }
        lblModel.Text = String.Format("{0} ({1:X2}H) ", e.Board.Name, e.Board.LocalRemoteSlot);
      }
    }

    /// <summary>
    /// Opens the property editor that matches the double-clicked board's kind.
    /// </summary>
    private void graphPLC_DoubleClickOnSlot(GraphPlc.ClickOnSlotArgs e)
    {

      if(e.Board != null)
      {
				if(e.Board is PLCSketch.BoardBase)
				{ 
					if(e.Board is ModbusDeviceCompact)
					{
						PLCSketch.SmartBoardCOM cop = e.Parent as SmartBoardCOM;
						// Compact Modbus devices are edited with their parent I/O coupler; on OK,
						// every generic Modbus device under that coupler rebuilds its I/Os.
						if((e.Board as ModbusDeviceCompact).ShowDialog(graphPLC.Plc, cop) == DialogResult.OK)
						{
							foreach(Board b in cop.Boards)
							{
								if(b is ModbusDeviceGeneric)
								{
									(b as ModbusDeviceCompact).CreateIOs(graphPLC.Plc);
								}
							}
						}
					}
					else 
					if(e.Board is MRSmartBoardGeneric)
					{
						SmartBoardCOMEx cop = e.Parent as SmartBoardCOMEx;
						// Remote programmable boards are edited in the DDCCompact property dialog,
						// together with their parent exchange coupler.
						UIDDCCompactProperties dlg = new UIDDCCompactProperties(e.Board as MRSmartBoardGeneric, graphPLC.Plc as DDCCompact, cop);
						dlg.ShowDialog();
					}
					else
					(e.Board as PLCSketch.BoardBase).ShowDialog();
        }
        else
        {
          // Boards outside the BoardBase hierarchy use the generic board property dialog.
          UIBoardProperties dlg = new UIBoardProperties(graphPLC.Plc, e.Board);
          dlg.ShowDialog();
        }
      }
    }

		/// <summary>
		/// The CPU's settings live on the first board of the list, which is also the board that
		/// btnAdd_Click leaves out of the channel limits.
		/// </summary>
		private void GraphPLC_DoubleClickOnCPU(GraphPlc.ClickOnSlotArgs e)
		{
			((e.Parent as DDCCompact).Boards.boardslist[0] as SmartBoard).ShowDialog();
		}

    private void UIPLCComposerDDCCompact_KeyDown(object sender, KeyEventArgs e)
    {
      // The Delete key goes through the same path as the Delete button.
      if(e.KeyCode == Keys.Delete)
      {
        btnDelete.PerformClick();
      }
    }

    /// <summary>
    /// Opens the plug-and-play dialog on the current controller as a modal window.
    /// </summary>
    private void btnPlugAndPlay_Click(object sender, EventArgs e)
    {
      UIBoardPlugAndPlay upp = new UIBoardPlugAndPlay(graphPLC.Plc);
      upp.ShowDialog();
    }

    private void ExButton1_Click(object sender, EventArgs e)
    {

    }
  }
}
