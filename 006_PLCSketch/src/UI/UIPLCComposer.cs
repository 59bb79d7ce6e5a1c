/*
 * A modal Windows Forms editor for the expansion boards of one PLC. A list on the left offers a
 * catalogue of board types, and a GraphPlc view on the right draws the PLC with its slots. The
 * constructor picks one of three hard-coded catalogues by the PLC's runtime type. It stores each
 * entry as a BoardElement in BoardLibrary and mirrors it into grouped list rows whose Tag points
 * back at that element. Clicks on the graph record the chosen slot board in m_selectedboard, or a
 * board nested in a COM board in m_selectedsubboard; the Add, Substitute and Delete handlers read
 * those fields together with the list selection. Add and Substitute build the new board by
 * reflection from the element's Class string, check the PLC's analog and digital channel limits,
 * then redraw the graph and refresh the bus currents through UpdateCurrent.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using RalroVio.Controls;

namespace PLCSketch.UI
{
    /// <summary>
    /// The form keeps no copy of the PLC beyond the selection fields. Every add, swap or delete
    /// goes straight into the PLC object held by graphPLC.Plc and its board collections, so changes
    /// are already applied when the dialog closes, whatever result the caller reads.
    /// </summary>
    public class UIPLCComposer : System.Windows.Forms.Form
    {
        private RalroVio.Controls.TitleBar panBottom;
        protected RalroVio.Controls.exButton btnOK;
        private RalroVio.Controls.exButton btnAdd;
        /// <summary>
        /// Image index 0 (plc5.bmp) marks local boards and index 1 (plcremote.bmp) marks remote
        /// ones. The Load methods pass these indexes when they create each list row.
        /// </summary>
        private System.Windows.Forms.ImageList iml;
        private RalroVio.Controls.TitleBar titleBar1;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Splitter splitter2;
        private System.Windows.Forms.ColumnHeader colCode;
        private System.Windows.Forms.ColumnHeader colDescription;
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Catalogue list. Each row's Tag is a BoardElement, and Add and Substitute act only when
        /// exactly one row is selected.
        /// </summary>
        private System.Windows.Forms.ListView lsw;
        private System.Windows.Forms.Panel panel2;
        /// <summary>
        /// Drawing surface for the PLC being edited. Its Plc property is the PLC that Add,
        /// UpdateCurrent and the ModBus dialog work on, and it raises the slot click and
        /// double-click events this form handles.
        /// </summary>
        private GraphPlc graphPLC;
        private RalroVio.Controls.exButton btnZoomP;
        private RalroVio.Controls.exButton btnZoomM;
        private RalroVio.Controls.exButton btnDelete;
        /// <summary>
        /// Catalogue entries as BoardElement objects, filled once by one of the three Load methods.
        /// It is an untyped ArrayList, so the foreach loops cast each entry back to BoardElement.
        /// </summary>
        private System.Collections.ArrayList BoardLibrary = null;
        private RalroVio.Controls.exButton btnSubstitute;
        private System.Windows.Forms.StatusStrip statusStrip1;
        /// <summary>
        /// Shows the local bus current in mA and is rewritten by UpdateCurrent after every change
        /// to the boards.
        /// </summary>
        private System.Windows.Forms.ToolStripStatusLabel tlbLocalCurrent;
        /// <summary>
        /// Shows the remote bus current in mA and is rewritten by UpdateCurrent together with the
        /// local one.
        /// </summary>
        private System.Windows.Forms.ToolStripStatusLabel tlbRemoteCurrent;
        /// <summary>
        /// Shows the current of the clicked board, of the CPU, or of the children of a COM board,
        /// depending on what graphPLC_ClickOnSlot was given.
        /// </summary>
        private System.Windows.Forms.ToolStripStatusLabel tlbBoardCurrent;
        private RalroVio.Controls.exButton btnPlugAndPlay;
        /// <summary>
        /// Shows the clicked board's name with its slot in hex, or the text CPU. It starts empty
        /// and is cleared again when an empty top-level slot is clicked.
        /// </summary>
        private System.Windows.Forms.ToolStripStatusLabel lblModel;
        
        /// <summary>
        /// Help provider configured from the form's resources. The designer code attaches the
        /// bottom panel's help keyword, navigator and show-help flag through it.
        /// </summary>
        public System.Windows.Forms.HelpProvider help;

        
        /// <summary>
        /// Board in the last clicked top-level slot, or null for an empty slot. Add treats it as
        /// the possible COM parent, while Substitute and Delete treat it as the board to replace or
        /// remove.
        /// </summary>
        private Board m_selectedboard;
        /// <summary>
        /// Board clicked inside a COM board. Only clicks whose parent is a Board set it, and any
        /// click on a top-level PLC slot clears it. While it is set, Delete removes it instead of
        /// m_selectedboard.
        /// </summary>
        private Board m_selectedsubboard;

        /// <summary>
        /// Main constructor: binds the form to the given PLC, wires the graph events, loads the
        /// catalogue that matches the PLC type and fills the status bar. InitializeComponent must
        /// run first because every later step uses the controls it creates.
        /// </summary>
        public UIPLCComposer(PLC plc)
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            // Registers the PLC in the project's table of open PLCs under its Path. The
            // ContainsKey test means a path that is already present is not added a second time.
            if (!App.CurrentProject.m_PLCOpened.ContainsKey(plc.Path))
                App.CurrentProject.m_PLCOpened.Add(plc.Path, plc);

            // Single clicks update the selection fields and the status bar. Double clicks open the
            // board's configuration dialog.
            graphPLC.ClickOnSlot += new GraphPlc.ClickOnSlotDelegate(graphPLC_ClickOnSlot);
            graphPLC.DoubleClickOnSlot += new GraphPlc.ClickOnSlotDelegate(graphPLC_DoubleClickOnSlot);

            // KeyPreview is set in the designer code, so the form sees key presses before the
            // focused control, and Delete works even while the list has focus.
            this.KeyDown += new KeyEventHandler(UIPLCComposer_KeyDown);

            // Initial zoom factor. The zoom buttons later step it by 0.1 in either direction.
            graphPLC.scale = 0.7F;
            // Selectable is false in the designer code and is turned on here, so slots can be
            // picked with the mouse.
            graphPLC.Plc = plc;
            graphPLC.Selectable = true;
            
            // Must exist before the Load method runs, since each Load method appends to it and
            // then builds the list rows from it.
            BoardLibrary = new ArrayList();

            // The type tests run in order, so a PLC that is both a DDCWceBeckhoff and a DDCWce
            // gets the Beckhoff catalogue. Any other PLC gets the full catalogue from LoadLibrary.
            if (plc is PLCSketch.DDCWceBeckhoff) { 
                LoadLibraryCEBeckhoff();
            }
            else if (plc is PLCSketch.DDCWce) { 
                LoadLibraryCE();
            }
            else
            {
                LoadLibrary();
            }
            
            // Preselects the first catalogue row so Add works at once. An empty catalogue leaves
            // nothing selected, and Add then does nothing.
            if (lsw.Items.Count > 0)
            {
                lsw.Items[0].Selected = true;
                lsw.Focus();
            }

            // Nothing is picked on the graph yet, so the model label starts empty and only the bus
            // currents are shown.
            lblModel.Text = "";
            // UpdateCurrent reads graphPLC.Plc, so it can only run after Plc has been assigned
            // above.
            UpdateCurrent();
        }

        /// <summary>
        /// Parameterless constructor used by the designer. It sets no PLC, loads no catalogue and
        /// wires no double-click handler, so the handlers that read graphPLC.Plc have no PLC to
        /// work on when the form is built this way.
        /// </summary>
        public UIPLCComposer()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            graphPLC.scale = 0.7F;
            graphPLC.ClickOnSlot += new GraphPlc.ClickOnSlotDelegate(graphPLC_ClickOnSlot);

            m_selectedboard = null;
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // Components such as the image list are released only on an explicit Dispose, not when
            // the call comes from finalization.
            if( disposing )
            {
                if (components != null) 
                {
                    components.Dispose();
                }
            }
            // The base Form then releases its own child controls and window handle.
            base.Dispose( disposing );
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIPLCComposer));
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
            this.graphPLC = new PLCSketch.UI.GraphPlc();
            this.panel2 = new System.Windows.Forms.Panel();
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
            this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Middle;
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
            this.btnSubstitute.Image = global::PLCSketch.Properties.Resources.freccia1;
            this.btnSubstitute.Name = "btnSubstitute";
            this.btnSubstitute.Radius = 8;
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
            this.btnDelete.Image = global::PLCSketch.Properties.Resources.croce2;
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Radius = 8;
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
            this.btnZoomM.Caption = null;
            this.btnZoomM.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnZoomM.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnZoomM.ForeColor = System.Drawing.Color.White;
            this.btnZoomM.Image = global::PLCSketch.Properties.Resources.zoommeno;
            this.btnZoomM.Name = "btnZoomM";
            this.btnZoomM.Radius = 8;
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
            this.btnZoomP.Caption = null;
            this.btnZoomP.Cursor = System.Windows.Forms.Cursors.Hand;
            this.btnZoomP.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnZoomP.ForeColor = System.Drawing.Color.White;
            this.btnZoomP.Image = global::PLCSketch.Properties.Resources.zoompiu;
            this.btnZoomP.Name = "btnZoomP";
            this.btnZoomP.Radius = 8;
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
            this.btnAdd.Image = global::PLCSketch.Properties.Resources.piu;
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Radius = 8;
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
            this.btnOK.Image = global::PLCSketch.Properties.Resources.check2;
            this.btnOK.Name = "btnOK";
            this.btnOK.Radius = 9;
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
            this.titleBar1.StartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.titleBar1.Title = "Libreria Schede di Espansione";
            this.titleBar1.VTextAlign = RalroVio.Controls.VerticalAlignment.Middle;
            // 
            // panel1
            // 
            this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panel1.Controls.Add(this.lsw);
            this.panel1.Controls.Add(this.titleBar1);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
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
            this.splitter2.TabStop = false;
            // 
            // graphPLC
            // 
            resources.ApplyResources(this.graphPLC, "graphPLC");
            this.graphPLC.BackColor = System.Drawing.Color.White;
            this.graphPLC.Name = "graphPLC";
            this.graphPLC.Plc = null;
            this.graphPLC.Selectable = false;
            // 
            // panel2
            // 
            this.panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panel2.Controls.Add(this.statusStrip1);
            this.panel2.Controls.Add(this.graphPLC);
            resources.ApplyResources(this.panel2, "panel2");
            this.panel2.Name = "panel2";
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
            // UIPLCComposer
            // 
            resources.ApplyResources(this, "$this");
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.splitter2);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.panBottom);
            this.KeyPreview = true;
            this.MinimizeBox = false;
            this.Name = "UIPLCComposer";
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
        /// Carica la libreria delle schede per le versioni CE
        /// </summary>
        private void LoadLibraryCEBeckhoff()
        {
            // Beckhoff catalogue. It has six entries, and each display name and remark is set here
            // by hand on a throwaway Board and then copied into the BoardElement. Remote is left
            // at the BoardElement default for all of them.
            BoardElement item;
            
            // The Board instance only carries Name and Remark over to the catalogue entry. It is
            // made with the parameterless constructor and discarded; Add later builds the real
            // board from Class with the PLC as argument.
            Board board = new BK4DI();
            board.Name = "KL1404";
            board.Remark = "4 Ingressi Digitali";
            item = new BoardElement();
            item.Name = board.Name;
            item.Description = board.Remark;
            item.GroupType = Board.GroupTypes.IOs;
            // Class must be the full name of a Board type in the entry assembly that has a
            // constructor taking a PLC, because Add and Substitute rebuild the board from this
            // string by reflection.
            item.Class = "PLCSketch.BK4DI";
            BoardLibrary.Add(item);

            board = new BK4DO();
            board.Name = "KL2784";
            board.Remark = "4 Uscite Digitali";
            item = new BoardElement();
            item.Name = board.Name;
            item.Description = board.Remark;
            item.GroupType = Board.GroupTypes.IOs;
            item.Class = "PLCSketch.BK4DO";
            BoardLibrary.Add(item);

                    
            board = new BK4AO();
            board.Name = "KL4004";
            board.Remark = "4 Uscite Analogiche 0-10V";
            item = new BoardElement();
            item.Name = board.Name;
            item.Description = board.Remark;
            // GroupType decides which list group the row joins, so this entry lands in the DAC
            // group rather than the IO group.
            item.GroupType = Board.GroupTypes.DACs;
            item.Class = "PLCSketch.BK4AO";
            BoardLibrary.Add(item);

            // Analog input module, filed under ADCs. Its channel counts are what the ADC limit
            // checks in Add and Substitute will compare against MaxAI.
            board = new BK4AI_RTD();
            board.Name = "KL3204";
            board.Remark = "4 Ingressi Analogici RTD";
            item = new BoardElement();
            item.Name = board.Name;
            item.Description = board.Remark;
            item.GroupType = Board.GroupTypes.ADCs;
            item.Class = "PLCSketch.BK4AI_RTD";
            BoardLibrary.Add(item);

            board = new BK8DI();
            board.Name = "EL1008";
            board.Remark = "8 Ingressi Digitali";
            item = new BoardElement();
            item.Name = board.Name;
            item.Description = board.Remark;
            item.GroupType = Board.GroupTypes.IOs;
            item.Class = "PLCSketch.BK8DI";
            BoardLibrary.Add(item);

            board = new BK8DO();
            board.Name = "EL2008";
            board.Remark = "8 Uscite Digitali";
            item = new BoardElement();
            item.Name = board.Name;
            item.Description = board.Remark;
            item.GroupType = Board.GroupTypes.IOs;
            item.Class = "PLCSketch.BK8DO";
            BoardLibrary.Add(item);

            System.Windows.Forms.ListViewItem listItem;
            System.Windows.Forms.ListViewItem.ListViewSubItem[] subitems;
            // Groups are keyed by local (ML) or remote (MR) and by kind. All ten are created
            // whatever entries the catalogue holds.
            System.Windows.Forms.ListViewGroup grpMLADC = lsw.Groups.Add("MLADC", "Schede ADC");
            System.Windows.Forms.ListViewGroup grpMLDAC = lsw.Groups.Add("MLDAC", "Schede DAC");
            System.Windows.Forms.ListViewGroup grpMLIO = lsw.Groups.Add("MLIO", "Schede IO");
            System.Windows.Forms.ListViewGroup grpMLMIX = lsw.Groups.Add("MLMIX", "Schede Miste");
            System.Windows.Forms.ListViewGroup grpMLOTHERS = lsw.Groups.Add("MLOTHERS", "Altre Schede");

            System.Windows.Forms.ListViewGroup grpMRADC = lsw.Groups.Add("MRADC", "Schede ADC Remote");
            System.Windows.Forms.ListViewGroup grpMRDAC = lsw.Groups.Add("MRDAC", "Schede DAC Remote");
            System.Windows.Forms.ListViewGroup grpMRIO = lsw.Groups.Add("MRIO", "Schede IO Remote");
            System.Windows.Forms.ListViewGroup grpMRMIX = lsw.Groups.Add("MRMIX", "Schede Miste Remote");
            System.Windows.Forms.ListViewGroup grpMROTHERS = lsw.Groups.Add("MROTHERS", "Altre Schede Remote"); 
            
            // Builds one list row per catalogue entry. Column one is the name and column two the
            // description, while the image and group come from Remote and GroupType.
            foreach (BoardElement board1 in BoardLibrary)
            {
                // Two subitems per row, matching the colCode and colDescription columns set up in
                // the designer code.
                subitems = new System.Windows.Forms.ListViewItem.ListViewSubItem[2];
                subitems[0] = new System.Windows.Forms.ListViewItem.ListViewSubItem();
                subitems[1] = new System.Windows.Forms.ListViewItem.ListViewSubItem();

                subitems[0].Text = board1.Name;
                subitems[1].Text = board1.Description;

                // Remote entries get image 1 and an MR group, local ones image 0 and an ML group.
                if (board1.Remote)
                {
                    listItem = new System.Windows.Forms.ListViewItem(subitems, 1);
                    // The five tests are separate ifs on one enum value, so at most one of them
                    // matches. An entry whose GroupType is none of the five stays outside every
                    // group.
                    if (board1.GroupType == Board.GroupTypes.ADCs)
                        listItem.Group = grpMRADC;
                    if (board1.GroupType == Board.GroupTypes.DACs)
                        listItem.Group = grpMRDAC;
                    if (board1.GroupType == Board.GroupTypes.IOs)
                        listItem.Group = grpMRIO;
                    if (board1.GroupType == Board.GroupTypes.Mix)
                        listItem.Group = grpMRMIX;
                    if (board1.GroupType == Board.GroupTypes.Others)
                        listItem.Group = grpMROTHERS;
                }
                else
                {
                    listItem = new System.Windows.Forms.ListViewItem(subitems, 0);
                    if (board1.GroupType == Board.GroupTypes.ADCs)
                        listItem.Group = grpMLADC;
                    if (board1.GroupType == Board.GroupTypes.DACs)
                        listItem.Group = grpMLDAC;
                    if (board1.GroupType == Board.GroupTypes.IOs)
                        listItem.Group = grpMLIO;
                    if (board1.GroupType == Board.GroupTypes.Mix)
                        listItem.Group = grpMLMIX;
                    if (board1.GroupType == Board.GroupTypes.Others)
                        listItem.Group = grpMLOTHERS;
                }

                // Tag is how the Add and Substitute handlers get from the selected row back to its
                // Class, Name and Description.
                listItem.Tag = board1;
                this.lsw.Items.Add(listItem);

            }

        }


        /// <summary>
        /// Carica la libreria delle schede per le versioni CE
        /// </summary>
        private void LoadLibraryCE()
        {
            // Catalogue for the DDCWce PLC with two IO boards. Their Name and Remark come from
            // their own parameterless constructors, and the rows are built by the same loop as in
            // the other catalogues.
            BoardElement item;
            
            Board board = new MLOUT8Wce();
            item = new BoardElement();
            item.Name = board.Name;
            item.Description = board.Remark;
            item.GroupType = Board.GroupTypes.IOs;
            item.Class = "PLCSketch.MLOUT8Wce";
            BoardLibrary.Add(item);

            board = new MLIO44Wce();
            item = new BoardElement();
            item.Name = board.Name;
            item.Description = board.Remark;
            item.GroupType = Board.GroupTypes.IOs;
            item.Class = "PLCSketch.MLIO44Wce";
            BoardLibrary.Add(item);
           
            // Same grouping scheme as the Beckhoff catalogue. Both entries have GroupType IOs, so
            // they end up in one group.
            System.Windows.Forms.ListViewItem listItem;
            System.Windows.Forms.ListViewItem.ListViewSubItem[] subitems;
            System.Windows.Forms.ListViewGroup grpMLADC = lsw.Groups.Add("MLADC", "Schede ADC");
            System.Windows.Forms.ListViewGroup grpMLDAC = lsw.Groups.Add("MLDAC", "Schede DAC");
            System.Windows.Forms.ListViewGroup grpMLIO = lsw.Groups.Add("MLIO", "Schede IO");
            System.Windows.Forms.ListViewGroup grpMLMIX = lsw.Groups.Add("MLMIX", "Schede Miste");
            System.Windows.Forms.ListViewGroup grpMLOTHERS = lsw.Groups.Add("MLOTHERS", "Altre Schede");

            System.Windows.Forms.ListViewGroup grpMRADC = lsw.Groups.Add("MRADC", "Schede ADC Remote");
            System.Windows.Forms.ListViewGroup grpMRDAC = lsw.Groups.Add("MRDAC", "Schede DAC Remote");
            System.Windows.Forms.ListViewGroup grpMRIO = lsw.Groups.Add("MRIO", "Schede IO Remote");
            System.Windows.Forms.ListViewGroup grpMRMIX = lsw.Groups.Add("MRMIX", "Schede Miste Remote");
            System.Windows.Forms.ListViewGroup grpMROTHERS = lsw.Groups.Add("MROTHERS", "Altre Schede Remote"); 
            
            // One row per entry, with Tag keeping the BoardElement for later reflection in Add and
            // Substitute.
            foreach (BoardElement board1 in BoardLibrary)
            {
                subitems = new System.Windows.Forms.ListViewItem.ListViewSubItem[2];
                subitems[0] = new System.Windows.Forms.ListViewItem.ListViewSubItem();
                subitems[1] = new System.Windows.Forms.ListViewItem.ListViewSubItem();

                subitems[0].Text = board1.Name;
                subitems[1].Text = board1.Description;

                if (board1.Remote)
                {
                    listItem = new System.Windows.Forms.ListViewItem(subitems, 1);
                    if (board1.GroupType == Board.GroupTypes.ADCs)
                        listItem.Group = grpMRADC;
                    if (board1.GroupType == Board.GroupTypes.DACs)
                        listItem.Group = grpMRDAC;
                    if (board1.GroupType == Board.GroupTypes.IOs)
                        listItem.Group = grpMRIO;
                    if (board1.GroupType == Board.GroupTypes.Mix)
                        listItem.Group = grpMRMIX;
                    if (board1.GroupType == Board.GroupTypes.Others)
                        listItem.Group = grpMROTHERS;
                }
                else
                {
                    listItem = new System.Windows.Forms.ListViewItem(subitems, 0);
                    if (board1.GroupType == Board.GroupTypes.ADCs)
                        listItem.Group = grpMLADC;
                    if (board1.GroupType == Board.GroupTypes.DACs)
                        listItem.Group = grpMLDAC;
                    if (board1.GroupType == Board.GroupTypes.IOs)
                        listItem.Group = grpMLIO;
                    if (board1.GroupType == Board.GroupTypes.Mix)
                        listItem.Group = grpMLMIX;
                    if (board1.GroupType == Board.GroupTypes.Others)
                        listItem.Group = grpMLOTHERS;
                }

                listItem.Tag = board1;
                this.lsw.Items.Add(listItem);

            }

        }
        
        /// <summary>
        /// Carica la libreria delle schede
        /// </summary>
        private void LoadLibrary()
        {
            // Full catalogue for every PLC that is not one of the CE models. It lists local and
            // remote digital, mixed, DAC, ADC, CPU, panel, COM and ModBus boards. Name and Remark
            // come from each type's parameterless constructor.
            BoardElement boardelement;
            
            Board board = new MLIN8();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.IOs;
            boardelement.Class = "PLCSketch.MLIN8";
            BoardLibrary.Add(boardelement);

            board = new MLOUT8();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.IOs;
            boardelement.Class = "PLCSketch.MLOUT8";
            BoardLibrary.Add(boardelement);

            // Mixed boards are filed under Mix whatever channels they hold. IsCompatible later
            // compares the real channel counts of the boards, not this group.
            board = new MLIO22MIX010V();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.Mix;
            boardelement.Class = "PLCSketch.MLIO22MIX010V";
            BoardLibrary.Add(boardelement);
            
            board = new MLIO22MIXR1700();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.Mix;
            boardelement.Class = "PLCSketch.MLIO22MIXR1700";
            BoardLibrary.Add(boardelement);

            board = new MLIO22MIXR10K();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.Mix;
            boardelement.Class = "PLCSketch.MLIO22MIXR10K";
            BoardLibrary.Add(boardelement);
            
            board = new MLIO22MIXR55K();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.Mix;
            boardelement.Class = "PLCSketch.MLIO22MIXR55K";
            BoardLibrary.Add(boardelement);


            board = new MLAA44_010V();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.Mix;
            boardelement.Class = "PLCSketch.MLAA44_010V";
            BoardLibrary.Add(boardelement);

            board = new MLAA44_R1700();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.Mix;
            boardelement.Class = "PLCSketch.MLAA44_R1700";
            BoardLibrary.Add(boardelement);

            // Remote must be set for the row to get the remote icon and an MR group. Add does not
            // read this flag; it checks Remote on the created board itself when deciding whether
            // the board may go inside a COM board.
            board = new MRIO22MIX010V();
            boardelement = new BoardElement();
            boardelement.Remote = true;
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.Mix; 
            boardelement.Class = "PLCSketch.MRIO22MIX010V";
            BoardLibrary.Add(boardelement);

            board = new MRIO22MIXR1700();
            boardelement = new BoardElement();
            boardelement.Remote = true;
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.Mix;
            boardelement.Class = "PLCSketch.MRIO22MIXR1700";
            BoardLibrary.Add(boardelement);

            board = new MRIO22MIXR10000();
            boardelement = new BoardElement();
            boardelement.Remote = true;
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.Mix;
            boardelement.Class = "PLCSketch.MRIO22MIXR10000";
            BoardLibrary.Add(boardelement);
            
            board = new MRIO22MIXR55K();
            boardelement = new BoardElement();
            boardelement.Remote = true;
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.Mix;
            boardelement.Class = "PLCSketch.MRIO22MIXR55K";
            BoardLibrary.Add(boardelement);

            board = new MLA2O2010V();
            boardelement = new BoardElement();
            boardelement.Remote = false;
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.Mix;
            boardelement.Class = "PLCSketch.MLA2O2010V";
            BoardLibrary.Add(boardelement);

            board = new MLA2O2R1700();
            boardelement = new BoardElement();
            boardelement.Remote = false;
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.Mix;
            boardelement.Class = "PLCSketch.MLA2O2R1700";
            BoardLibrary.Add(boardelement);

            board = new MLA2O2R10K();
            boardelement = new BoardElement();
            boardelement.Remote = false;
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.Mix;
            boardelement.Class = "PLCSketch.MLA2O2R10K";
            BoardLibrary.Add(boardelement);

            board = new MLA2O2R55K();
            boardelement = new BoardElement();
            boardelement.Remote = false;
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.Mix;
            boardelement.Class = "PLCSketch.MLA2O2R55K";
            BoardLibrary.Add(boardelement);

            board = new MRA2O2010V();
            boardelement = new BoardElement();
            boardelement.Remote = true;
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.Mix;
            boardelement.Class = "PLCSketch.MRA2O2010V";
            BoardLibrary.Add(boardelement);

            board = new MRA2O2R1700();
            boardelement = new BoardElement();
            boardelement.Remote = true;
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.Mix;
            boardelement.Class = "PLCSketch.MRA2O2R1700";
            BoardLibrary.Add(boardelement);

            board = new MRA2O2R10000();
            boardelement = new BoardElement();
            boardelement.Remote = true;
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.Mix;
            boardelement.Class = "PLCSketch.MRA2O2R10000";
            BoardLibrary.Add(boardelement);
            
            board = new MRA2O2R55K();
            boardelement = new BoardElement();
            boardelement.Remote = true;
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.Mix;
            boardelement.Class = "PLCSketch.MRA2O2R55K";
            BoardLibrary.Add(boardelement);

            board = new MLIO44();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.IOs;
            boardelement.Class = "PLCSketch.MLIO44";
            BoardLibrary.Add(boardelement);
            
                    
            board = new MLDAC4010V();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.DACs;
            boardelement.Class = "PLCSketch.MLDAC4010V";
            BoardLibrary.Add(boardelement);

            board = new MLDAC43P();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.DACs;
            boardelement.Class = "PLCSketch.MLDAC43P";
            BoardLibrary.Add(boardelement);

            board = new MLADC4010V();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.ADCs;
            boardelement.Class = "PLCSketch.MLADC4010V";
            BoardLibrary.Add(boardelement);

            board = new MLADC4R1700();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            // Class and GroupType may be assigned in either order, since the row-building loop
            // reads them only after the whole catalogue is built.
            boardelement.Class = "PLCSketch.MLADC4R1700";
            boardelement.GroupType = Board.GroupTypes.ADCs;
            BoardLibrary.Add(boardelement);
            
            board = new MLADC4R10000();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.Class = "PLCSketch.MLADC4R10000";
            boardelement.GroupType = Board.GroupTypes.ADCs;
            BoardLibrary.Add(boardelement);

            board = new MLADC4420MA();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.ADCs;
            boardelement.Class = "PLCSketch.MLADC4420MA";
            BoardLibrary.Add(boardelement);

            board = new MLADC4010V_420MA();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.ADCs;
            boardelement.Class = "PLCSketch.MLADC4010V_420MA";
            BoardLibrary.Add(boardelement);
            
            board = new MLADC4R1700_010V();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.GroupType = Board.GroupTypes.ADCs;
            boardelement.Class = "PLCSketch.MLADC4R1700_010V";
            BoardLibrary.Add(boardelement);

            board = new MRADC4010V();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.Class = "PLCSketch.MRADC4010V";
            boardelement.GroupType = Board.GroupTypes.ADCs;
            boardelement.Remote = true;
            BoardLibrary.Add(boardelement);

            board = new MRADC4R1700();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.Class = "PLCSketch.MRADC4R1700";
            boardelement.Remote = true;
            BoardLibrary.Add(boardelement);
            
            board = new MRADC4R10000();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.Class = "PLCSketch.MRADC4R10000";
            boardelement.GroupType = Board.GroupTypes.ADCs;
            boardelement.Remote = true;
            BoardLibrary.Add(boardelement);

            board = new MRADC4420MA();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.Class = "PLCSketch.MRADC4420MA";
            boardelement.GroupType = Board.GroupTypes.ADCs;
            boardelement.Remote = true;
            BoardLibrary.Add(boardelement);

            board = new MRADC4010V_420MA();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.Class = "PLCSketch.MRADC4010V_420MA";
            boardelement.GroupType = Board.GroupTypes.ADCs;
            boardelement.Remote = true;
            BoardLibrary.Add(boardelement);
            
            board = new MRADC4R1700_010V();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.Class = "PLCSketch.MRADC4R1700_010V";
            boardelement.GroupType = Board.GroupTypes.ADCs;
            boardelement.Remote = true;
            BoardLibrary.Add(boardelement);

            board = new MRDAC4010V();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.Class = "PLCSketch.MRDAC4010V";
            boardelement.GroupType = Board.GroupTypes.DACs;
            boardelement.Remote = true;
            BoardLibrary.Add(boardelement);

            board = new MRDAC43P();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.Class = "PLCSketch.MRDAC43P";
            boardelement.GroupType = Board.GroupTypes.DACs;
            boardelement.Remote = true;
            BoardLibrary.Add(boardelement);
                       
            board = new MRIN8();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.Class = "PLCSketch.MRIN8";
            boardelement.GroupType = Board.GroupTypes.IOs;
            boardelement.Remote = true;
            BoardLibrary.Add(boardelement);

            board = new MROUT8();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.Class = "PLCSketch.MROUT8";
            boardelement.GroupType = Board.GroupTypes.IOs;
            boardelement.Remote = true;
            BoardLibrary.Add(boardelement);
            
            board = new MRIO44();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.Class = "PLCSketch.MRIO44";
            boardelement.GroupType = Board.GroupTypes.IOs;
            boardelement.Remote = true;
            BoardLibrary.Add(boardelement);

            // The Others group collects the CPU, panel, COM and ModBus entries, which have no
            // fixed analog or digital kind.
            board = new MRCPUBoard();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.Class = "PLCSketch.MRCPUBoard";
            boardelement.GroupType = Board.GroupTypes.Others;
            boardelement.Remote = true;
            BoardLibrary.Add(boardelement);

            board = new MRGPANEL_01();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.Class = "PLCSketch.MRGPANEL_01";
            boardelement.GroupType = Board.GroupTypes.Others;
            boardelement.Remote = true;
            BoardLibrary.Add(boardelement);

            // A local COM board. Once it is placed in a PLC slot and clicked, Add accepts ModBus
            // boards and remote boards as its children.
            board = new ML_COMBoard();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.Class = "PLCSketch.ML_COMBoard";
            boardelement.GroupType = Board.GroupTypes.Others;
            boardelement.Remote = false;
            BoardLibrary.Add(boardelement);

            // ModBus entry. Add rejects it unless the clicked slot holds an ML_COMBoard, and
            // double-clicking it opens its own dialog with the PLC and its parent COM board.
            board = new ModbusBoard();
            boardelement = new BoardElement();
            boardelement.Name = board.Name;
            boardelement.Description = board.Remark;
            boardelement.Class = "PLCSketch.ModbusBoard";
            boardelement.GroupType = Board.GroupTypes.Others;
            boardelement.Remote = true;
            BoardLibrary.Add(boardelement);
            
            System.Windows.Forms.ListViewItem listItem;
            System.Windows.Forms.ListViewItem.ListViewSubItem[] subitems;
            System.Windows.Forms.ListViewGroup grpMLADC = lsw.Groups.Add("MLADC", "Schede ADC");
            System.Windows.Forms.ListViewGroup grpMLDAC = lsw.Groups.Add("MLDAC", "Schede DAC");
            System.Windows.Forms.ListViewGroup grpMLIO = lsw.Groups.Add("MLIO", "Schede IO");
            System.Windows.Forms.ListViewGroup grpMLMIX = lsw.Groups.Add("MLMIX", "Schede Miste");
            System.Windows.Forms.ListViewGroup grpMLOTHERS = lsw.Groups.Add("MLOTHERS", "Altre Schede");

            System.Windows.Forms.ListViewGroup grpMRADC = lsw.Groups.Add("MRADC", "Schede ADC Remote");
            System.Windows.Forms.ListViewGroup grpMRDAC = lsw.Groups.Add("MRDAC", "Schede DAC Remote");
            System.Windows.Forms.ListViewGroup grpMRIO = lsw.Groups.Add("MRIO", "Schede IO Remote");
            System.Windows.Forms.ListViewGroup grpMRMIX = lsw.Groups.Add("MRMIX", "Schede Miste Remote");
            System.Windows.Forms.ListViewGroup grpMROTHERS = lsw.Groups.Add("MROTHERS", "Altre Schede Remote"); 
            
            // Same row-building loop as in the CE catalogues, here spread over both local and
            // remote groups.
            foreach (BoardElement board1 in BoardLibrary)
            {
                subitems = new System.Windows.Forms.ListViewItem.ListViewSubItem[2];
                subitems[0] = new System.Windows.Forms.ListViewItem.ListViewSubItem();
                subitems[1] = new System.Windows.Forms.ListViewItem.ListViewSubItem();

                subitems[0].Text = board1.Name;
                subitems[1].Text = board1.Description;

                if (board1.Remote)
                {
                    listItem = new System.Windows.Forms.ListViewItem(subitems, 1);
                    if (board1.GroupType == Board.GroupTypes.ADCs)
                        listItem.Group = grpMRADC;
                    if (board1.GroupType == Board.GroupTypes.DACs)
                        listItem.Group = grpMRDAC;
                    if (board1.GroupType == Board.GroupTypes.IOs)
                        listItem.Group = grpMRIO;
                    if (board1.GroupType == Board.GroupTypes.Mix)
                        listItem.Group = grpMRMIX;
                    if (board1.GroupType == Board.GroupTypes.Others)
                        listItem.Group = grpMROTHERS;
                }
                else
                {
                    listItem = new System.Windows.Forms.ListViewItem(subitems, 0);
                    if (board1.GroupType == Board.GroupTypes.ADCs)
                        listItem.Group = grpMLADC;
                    if (board1.GroupType == Board.GroupTypes.DACs)
                        listItem.Group = grpMLDAC;
                    if (board1.GroupType == Board.GroupTypes.IOs)
                        listItem.Group = grpMLIO;
                    if (board1.GroupType == Board.GroupTypes.Mix)
                        listItem.Group = grpMLMIX;
                    if (board1.GroupType == Board.GroupTypes.Others)
                        listItem.Group = grpMLOTHERS;
                }

                listItem.Tag = board1;
                this.lsw.Items.Add(listItem);

            }

        }
        
        /// <summary>
        /// Adds the board chosen in the list either to the PLC or, when the clicked slot holds a
        /// COM board, inside that COM board. The board is built first, checked against the limits,
        /// and only inserted when every check passes. Each failed check shows one error box and
        /// returns.
        /// </summary>
        private void btnAdd_Click(object sender, System.EventArgs e)
        {
            // Exactly one row must be selected. Zero rows or several rows leave the PLC unchanged
            // and show no message.
            if (lsw.SelectedItems.Count == 1)
            {
                // Parent handed to AddBoard. It stays null for a top-level insert and becomes the
                // selected COM board for a nested one.
                Board board1 = null;
                string nome = ((BoardElement)lsw.SelectedItems[0].Tag).Class;
                // The type is looked up only in the entry assembly. A Class that names no type
                // there gives null, and CreateInstance then throws. The created board gets the PLC
                // as its constructor argument.
                Type t = System.Reflection.Assembly.GetEntryAssembly().GetType(nome);
                Board board = (Board)Activator.CreateInstance(t, new object[] { graphPLC.Plc });

                // Name and Description are copied from the catalogue entry, so the new board shows
                // the same label as its list row.
                board.Name = ((BoardElement)lsw.SelectedItems[0].Tag).Name;
                board.Remark = ((BoardElement)lsw.SelectedItems[0].Tag).Description;

                // Verifica se la scheda entra nella configurazione della PLC
                PLC plc = graphPLC.Plc; 

                // Controllo se viene aggiunta una SCHEDA PROGRAMMABILE (MODBUS) senza nessuna COM con protocollo MODBUS presente
                if (plc != null && board is ModbusBoard && !(m_selectedboard is ML_COMBoard))
                {
                    // A ModBus board needs a COM board in the clicked slot; without one, nothing
                    // is added.
                    MessageBox.Show(App.Resources.GetString("MESSAGE_PLCCOMPOSER_BOARDNOTCOMPATIBLE"), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                    return;
                }

                // Four nested limit checks run in the order analog inputs, analog outputs, digital
                // outputs, digital inputs, and the first limit exceeded decides which message
                // appears. Example: 14 ADCs present, MaxAI 16 and a 4-ADC board give 18 > 16, so
                // the MAXAIS message is shown.
                if (plc.Boards.ADCs.Count + board.ADCs.Count <= plc.MaxAI)
                {
                    if (plc.Boards.DACs.Count + board.DACs.Count <= plc.MaxAO)
                    {

                        if (plc.Boards.DOs.Count + board.DOs.Count <= plc.MaxDO)
                        {
                            if (plc.Boards.DIs.Count + board.DIs.Count <= plc.MaxDI)
                            {
                                // inserisce la scheda
                                if (m_selectedboard != null && m_selectedboard is ML_COMBoard)
                                {
                                    // Aggiunge una Daughter Board ad una Scheda COM_SLAVE
                                    if (board.Remote && !(m_selectedboard as ML_COMBoard).SlaveMode)
                                    {
                                        // Calcola le attuali aree degli IOs della Scheda Coupler (COM_SLAVE, COM_MASTER)
                                        int subadc = (m_selectedboard as ML_COMBoard).GetSubADCn();
                                        // These counts are the channels already used by the
                                        // children of this COM board, read before the new board is
                                        // added.
                                        int subdac = (m_selectedboard as ML_COMBoard).GetSubDACn();
                                        int subdi = (m_selectedboard as ML_COMBoard).GetSubDIn();
                                        int subdo = (m_selectedboard as ML_COMBoard).GetSubDOn();
                                        
                                        // Aggiunge le schede IOs dentro la Scheda COM_SLAVE aggiorna tutti IOs
                                        board1 = m_selectedboard;

                                        // Per-COM-board limits: at most 16 ADC, 8 DAC, 16 DI and
                                        // 16 DO channels summed over its children. Example: 12
                                        // child ADCs plus a 4-ADC board give 16 and pass, while 12
                                        // plus an 8-ADC board give 20 and the MAXIOS message
                                        // appears.
                                        if (subadc + board.ADCs.Count <= 16 && subdac + board.DACs.Count <= 8 && subdi + board.DIs.Count <= 16 && subdo + board.DOs.Count <= 16)
                                        {
                                            // Verifica se può essere aggiunta nella Scheda COM_SLAVE
                                            if (!(subadc + plc.Boards.ADCs.Count <= plc.MaxAI && subdac + plc.Boards.DACs.Count <= plc.MaxAO && subdi + plc.Boards.DIs.Count <= plc.MaxDI && subdo + plc.Boards.DOs.Count <= plc.MaxDO))
                                            {
                                                // Second check: the COM board's child channels,
                                                // added to the PLC-wide totals, must still fit the
                                                // PLC maxima.
                                                MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXIOSCPU"), plc.MaxDI), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                                                return;
                                            }
                                        }
                                        else
                                        {
                                            MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXIOS"), plc.MaxDI), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                                            return;
                                        }

                                        // AddBoard receives the COM board as its second argument
                                        // here, while the top-level path passes null.
                                        graphPLC.AddBoard(board, board1);
                                        
                                        // Calcola gli area degli IOs della Scheda Coupler (COM_SLAVE, COM_MASTER) dopo aver aggiunto la scheda
                                        subadc = (m_selectedboard as ML_COMBoard).GetSubADCn();
                                        // The counts are read again after the insert, so AdjustIO
                                        // works with totals that include the new board.
                                        subdac = (m_selectedboard as ML_COMBoard).GetSubDACn();
                                        subdi = (m_selectedboard as ML_COMBoard).GetSubDIn();
                                        subdo = (m_selectedboard as ML_COMBoard).GetSubDOn();

                                        (m_selectedboard as ML_COMBoard).AdjustIO(subadc, subdac, subdi, subdo);
                                    }
                                    else if (board.Remote && (m_selectedboard as ML_COMBoard).SlaveMode == true)
                                    {
                                        // A COM board in slave mode takes no remote children.
                                        MessageBox.Show(App.Resources.GetString("MESSAGE_PLCCOMPOSER_CANNOTADDBOARDTOSLAVE"), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                                        return;
                                    }
                                    else
                                    {
                                        // Reached when the new board is local, because local
                                        // boards cannot be placed inside a COM board.
                                        MessageBox.Show(App.Resources.GetString("MESSAGE_PLCCOMPOSER_CANNOTADDLOCALBOARD"), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                                        return;
                                    }
                                }
                                else

                                    graphPLC.AddBoard(board, board1);

                                // Esegue i numerosi controlli necessari dopo che la scheda è stata aggiunta
                                board.CompleteAdd(plc);

                                // The else above guards only the single AddBoard call. CompleteAdd
                                // and this refresh run on both the top-level and the nested path,
                                // so the status bar shows currents that include the new board.
                                UpdateCurrent();
                            }

                            else MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXDIS"), plc.MaxDI), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                            // This return follows both the success path and the DI message, so
                            // nothing after the inner block runs on either path.
                            return;
                        }

                        else MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXDOS"), plc.MaxDO), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);

                        return;
                    }
                    
                    else MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXAOS"), plc.MaxAO), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);

                    return;
                }
                
                else
                    MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXAIS"), plc.MaxAI), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Aggiorna il campo relativo alla corrente assoribta
        /// </summary>
        private void UpdateCurrent()
        {
            // The {0:0} format rounds to a whole number, so 123.6 becomes IL:124mA. Both values
            // come from graphPLC.Plc, which must be set before this is called.
            tlbLocalCurrent.Text = string.Format("IL:{0:0}mA   ", graphPLC.Plc.LocalBusCurrentmA());
            tlbRemoteCurrent.Text = string.Format("IR:{0:0}mA   ", graphPLC.Plc.RemoteBusCurrentmA());
        }

        /// <summary>
        /// Sostituisce la scheda selezionata con quella selezionata nella libreria.
        /// Se la sostituzione non superi i vincoli permette la sostituzione.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnSubstitute_Click(object sender, System.EventArgs e)
        {
            // Viene fatto lo swap con la scheda selezionata
            if (lsw.SelectedItems.Count == 1 && m_selectedboard != null && !(m_selectedboard is ML_COMBoard))
            {
                // Runs only with one catalogue row selected and a non-COM board clicked. The
                // replacement board is built by reflection from Class, as in Add.
                string nome = ((BoardElement)lsw.SelectedItems[0].Tag).Class;
                Type t = System.Reflection.Assembly.GetEntryAssembly().GetType(nome);
                Board board = (Board)Activator.CreateInstance(t, new object[] { graphPLC.Plc });
                
                PLC plc = graphPLC.Plc;
                // Limits are checked as if the old board were already gone: current total, plus
                // the new board, minus the old one. Example: 30 DIs used, MaxDI 32, and an 8-DI
                // board swapped for another 8-DI board give 30+8-8 = 30, which passes.
                if (plc.Boards.ADCs.Count + board.ADCs.Count - m_selectedboard.ADCs.Count <= plc.MaxAI)
                {
                    if (plc.Boards.DACs.Count + board.DACs.Count - m_selectedboard.DACs.Count <= plc.MaxAO)
                    {

                        if (plc.Boards.DOs.Count + board.DOs.Count - m_selectedboard.DOs.Count <= plc.MaxDO)
                        {
                            if (plc.Boards.DIs.Count + board.DIs.Count - m_selectedboard.DIs.Count <= plc.MaxDI)
                            {
                                // Even within the limits, the swap also needs IsCompatible: the
                                // same type, or the same number of each channel kind.
                                if (IsCompatible(m_selectedboard, board))
                                {
                                    //Interscambio di Indici
                                    int index = m_selectedboard.PLC.Boards.IndexOf(m_selectedboard);
                                    // Removing and then inserting at the index read just before
                                    // puts the new board at the old board's position, so the
                                    // boards after it keep their order.
                                    m_selectedboard.PLC.Boards.Remove(m_selectedboard);
                                    m_selectedboard.PLC.Boards.Insert(index, board);

                                    // Copia configurazione nuova scheda
                                    board.CopyIOData(m_selectedboard);
                                    // The old board is still held by m_selectedboard after leaving
                                    // the list, so its IO configuration and its slot can both
                                    // still be copied onto the new board.
                                    board.Slot = m_selectedboard.Slot;
                                    
                                    // Reassigning Plc and invalidating makes the graph repaint
                                    // with the swapped board.
                                    graphPLC.Plc = m_selectedboard.PLC;
                                    graphPLC.Invalidate();
                                    UpdateCurrent();
                                    // The selection moves to the new board, so a second Substitute
                                    // or a Delete acts on what now sits in the slot.
                                    m_selectedboard = board;
                                }
                                else
                                    MessageBox.Show(PLCSketch.Resources.ResStrings.MESSAGE_PLCCOMPOSER_BOARDSUNCOMPATIBLE, App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                            }

                            else MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXDIS"), plc.MaxDI), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                            return;
                        }

                        else MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXDOS"), plc.MaxDO), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);

                        return;
                    }

                    else MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXAOS"), plc.MaxAO), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);

                    return;
                }

                else MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXAIS"), plc.MaxAI), App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Verifica la campatibilità poichè non centrano niente le schede di Ingresso e uscita 
        /// con quelle con schede miste e quindi tra di loro
        /// </summary>
        /// <param name="board1"></param>
        /// <param name="board2"></param>
        /// <returns></returns>
        private bool IsCompatible(Board board1, Board board2)
        {
            // The same runtime type always matches. Otherwise all four channel counts must be
            // equal, so an 8-DI board against a 4-DI/4-DO board fails at the DI count, 8 against
            // 4.
            if (board1.GetType() == board2.GetType())
                return true;
            else
            {
                if (board1.ADCs.Count == board2.ADCs.Count && board1.DACs.Count == board2.DACs.Count && board1.DIs.Count == board2.DIs.Count && board1.DOs.Count == board2.DOs.Count)
                    return true;
                else
                    return false;
            }
        }

        private void mnuAddBoard_Click(object sender, System.EventArgs e)
        {
        
        }

        /// <summary>
        /// Setting DialogResult on a form shown with ShowDialog closes it and returns OK to the
        /// caller. The button also carries DialogResult OK from the designer code.
        /// </summary>
        private void btnOK_Click(object sender, System.EventArgs e)
        {
            DialogResult = DialogResult.OK;
        }

        private void lswBoards_SelectedIndexChanged(object sender, System.EventArgs e)
        {
        }
        
        private void btnZoomP_Click(object sender, System.EventArgs e)
        {
            // The scale grows by 0.1 while it is at most 1.2, so starting from 0.7 it stops after
            // about six steps near 1.3. Float rounding can shift the last step.
            if (graphPLC.scale <= 1.2F)
                graphPLC.scale += 0.1F;

            // Invalidate runs even when the limit blocked the change, which just repaints the same
            // view.
            graphPLC.Invalidate();
        }

        private void btnZoomM_Click(object sender, System.EventArgs e)
        {
            // The scale shrinks by 0.1 while it is at least 0.2, so the smallest reachable scale
            // is about 0.1.
            if (graphPLC.scale >= 0.2F)
                graphPLC.scale -= 0.1F;
            
            graphPLC.Invalidate();
        }

        private void btnDelete_Click(object sender, System.EventArgs e)
        {
            // The top-level delete runs only when no nested board is selected; a nested selection
            // takes the other branch.
            if (m_selectedboard != null && m_selectedsubboard == null)
            {
                // Asks for confirmation with the board's name, and a No answer removes nothing.
                if (MessageBox.Show(string.Format(App.Resources.GetString("QUESTION_DELETEBOARD"), m_selectedboard.Name), App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    // Cancella tutti gli ingressi analogici della scheda appena tolta dalla matrice di trasmissione AI_Settings
                    PLC plc = m_selectedboard.PLC;
                    int n;
                    // pos counts the ADC channels of the boards before the one being deleted,
                    // which gives the index of that board's first entry in ADCsSettings.
                    int pos = 0;
                    foreach (Board b in plc.Boards)
                    {
                        // scorre le schede                          
                        // skippo le schede senza ADCS
                        n = b.ADCs.Count;
                        // Boards without analog inputs own no ADCsSettings entries and do not move
                        // pos.
                        if (n != 0)
                        {
                            if (b == m_selectedboard)
                            {
                                // Shifts every setting after the deleted board's block down by its
                                // ADC count n. Example: boards with 4, 4 and 4 ADCs, deleting the
                                // second, give pos 4 and n 4, so entries 8 to 11 are copied into 4
                                // to 7. The loop bound still counts the deleted board, which is
                                // removed only afterwards.
                                for (int i = pos + n; i < plc.Boards.ADCs.Count; i++)
                                {
                                    ((ADCSetting)plc.Settings.ADCsSettings[i - n]).a = ((ADCSetting)plc.Settings.ADCsSettings[i]).a;
                                    ((ADCSetting)plc.Settings.ADCsSettings[i - n]).b = ((ADCSetting)plc.Settings.ADCsSettings[i]).b;
                                    ((ADCSetting)plc.Settings.ADCsSettings[i - n]).Samples = ((ADCSetting)plc.Settings.ADCsSettings[i]).Samples;
                                    ((ADCSetting)plc.Settings.ADCsSettings[i - n]).Type = ((ADCSetting)plc.Settings.ADCsSettings[i]).Type;
                                    ((ADCSetting)plc.Settings.ADCsSettings[i - n]).MinSample = ((ADCSetting)plc.Settings.ADCsSettings[i]).MinSample;
                                    ((ADCSetting)plc.Settings.ADCsSettings[i - n]).MaxSample = ((ADCSetting)plc.Settings.ADCsSettings[i]).MaxSample;
                                    ((ADCSetting)plc.Settings.ADCsSettings[i - n]).AvgRemote = ((ADCSetting)plc.Settings.ADCsSettings[i]).AvgRemote;
                                }
                                // Only one board matches, so the scan stops once its block has
                                // been shifted.
                                break;
                            }
                            pos += n;
                        }
                    }

                    // The board is removed only after the settings shift, because the shift uses
                    // the old total ADC count as its bound.
                    m_selectedboard.PLC.Boards.Remove(m_selectedboard);
                    graphPLC.Plc = m_selectedboard.PLC;
                    graphPLC.Invalidate();
                    UpdateCurrent();
                }
                // The selection is cleared whether or not the user confirmed, so another Delete
                // does nothing until a slot is clicked again.
                m_selectedboard = null;
            }
            else if (m_selectedsubboard != null)
            {
                // Nested delete: the same confirmation, then a search of every COM board in the
                // PLC for the selected child.
                if (MessageBox.Show(string.Format(App.Resources.GetString("QUESTION_DELETEBOARD"), m_selectedsubboard.Name), App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    PLC plc = graphPLC.Plc;

                    // Scorre gl iIOS di livello 2 (quelli appartenenti solo alle schede di tipo COM)
                    foreach (Board board in plc.Boards)
                    {
                        // Cerca la scheda Master_Slave per togliere i subBoard
                        if (board is ML_COMBoard)
                        {
                            // Set inside the inner loop. The removal happens after that loop has
                            // ended, so the child collection is not changed while it is being
                            // enumerated.
                            Board subboard = null; // La scheda da cancellare

                            // Cerca le schede Slave
                            foreach (Board subb in (board as ML_COMBoard).Boards)
                            {
                                // Cerca la scheda Slave selezionata
                                if (subb == m_selectedsubboard)
                                {
                                    subboard = subb;
                                    break;
                                }
                            }

                            // Cancella la scheda Slave
                            if (subboard != null)
                            {
                                (board as ML_COMBoard).Boards.Remove(subboard);

                                // Aggiorna gli indirizzi IO di tutte le schede
                                int subadc = (board as ML_COMBoard).GetSubADCn();
                                // The counts are taken after the removal, so AdjustIO recomputes
                                // the COM board's channel areas without the deleted child.
                                int subdac = (board as ML_COMBoard).GetSubDACn();
                                int subdi = (board as ML_COMBoard).GetSubDIn();
                                int subdo = (board as ML_COMBoard).GetSubDOn();

                                (board as ML_COMBoard).AdjustIO(subadc, subdac, subdi, subdo);

                                // With the nested selection cleared, the next Delete falls back to
                                // m_selectedboard, the last top-level board clicked.
                                m_selectedsubboard = null;

                                graphPLC.Plc = plc;
                                graphPLC.Invalidate();
                                UpdateCurrent();

                                // A child has only one parent, so the search ends at the first
                                // match.
                                break;
                            }
                        }
                    }

                }
            }
        }

        /// <summary>
        /// Viene attivato quando si clicca sopra aun conettore della PLC, sia locale o remoto oppure un master_slave
        /// </summary>
        /// <param name="e"></param>
        private void graphPLC_ClickOnSlot(GraphPlc.ClickOnSlotArgs e)
        {
            // Se ho cliccato su un conettore di tipo PLC
            if (e.Parent != null && e.Parent is PLC)
            {
                // Delete and Substitute are enabled only when the clicked slot holds a board; an
                // empty slot gives a null Board.
                btnDelete.Enabled = e.Board != null;
                btnSubstitute.Enabled = e.Board != null;
                m_selectedboard = e.Board;
                // A top-level click drops any nested selection, so Delete then targets the
                // top-level board.
                m_selectedsubboard = null;

                // CPUSelected marks a click on the CPU rather than on a board slot. The status bar
                // then shows the CPU current and the label CPU.
                if (!e.CPUSelected)
                {
                    if (m_selectedboard != null)
                        tlbBoardCurrent.Text = string.Format("Ib:{0}mA", m_selectedboard.BusCurrentmA);
                    else
                        tlbBoardCurrent.Text = string.Format("Ib:{0}mA", 0);

                    // X2 prints the slot as two hex digits: a LocalRemoteSlot of 10 shows as 0AH,
                    // 18 as 12H.
                    if (m_selectedboard != null)
                        lblModel.Text = string.Format("{0} ({1:X2}H) ", m_selectedboard.Name, m_selectedboard.LocalRemoteSlot);
                    else
                        lblModel.Text = "";
                }
                else
                {
                    tlbBoardCurrent.Text = string.Format("Ib:{0}mA", (e.Parent as PLC).GetCpuCurrent());
                    lblModel.Text = "CPU";
                }
            }
            else if (e.Parent != null && e.Parent is Board)
            {
                // A nested click changes only m_selectedsubboard, and m_selectedboard keeps the
                // last top-level board.
                m_selectedsubboard = e.Board;

                // Aggiorna indici
                ML_COMBoard board = e.Parent as ML_COMBoard;
                // The Parent is used as an ML_COMBoard here. Its child channel counts are
                // recomputed and applied with AdjustIO on every nested click, before the status
                // text is built.
                int subadc = board.GetSubADCn();
                int subdac = board.GetSubDACn();
                int subdi = board.GetSubDIn();
                int subdo = board.GetSubDOn();
                
                board.AdjustIO(subadc, subdac, subdi, subdo);

                lblModel.Text = string.Format("{0} ({1:X2}H) ", e.Board.Name, e.Board.LocalRemoteSlot);
                // The current shown comes from the parent COM board's GetBoardsCurrent, not from
                // the clicked child.
                tlbBoardCurrent.Text = string.Format("Ib COM:{0}mA", (e.Parent as ML_COMBoard).GetBoardsCurrent());
            }
        }

        /// <summary>
        /// Opens the configuration UI of the double-clicked board. BoardBase types show their own
        /// dialog, a ModBus board also gets the PLC and its parent COM board, and other boards use
        /// UIBoardProperties. Empty slots do nothing.
        /// </summary>
        private void graphPLC_DoubleClickOnSlot(GraphPlc.ClickOnSlotArgs e)
        {
            if (e.Board != null)
            {
                if (e.Board is BoardBase)
                {
                    if(e.Board is ModbusBoard)
                    {
                        // A ModBus board sits inside a COM board, so its Parent is taken as that
                        // COM board.
                        ML_COMBoard cpuBoard = (e.Parent as ML_COMBoard);
                        (e.Board as ModbusBoard).ShowDialog(graphPLC.Plc, cpuBoard);

                        // Ricrea gli IO di tutte le schede MODBUS
                        foreach (Board b in cpuBoard.Boards)
                        {
                            // After the dialog closes, every ModBus sibling in the same COM board
                            // rebuilds its IOs, not just the edited one.
                            if (b is ModbusBoard)
                            {
                                (b as ModbusBoard).CreateIOs();
                            }
                        }
                    }
                    else
                        (e.Board as BoardBase).ShowDialog();
                }
                else
                {
                    // Boards that are not BoardBase are edited through the generic properties
                    // form, shown modally over this one.
                    UIBoardProperties f = new UIBoardProperties(graphPLC.Plc,e.Board);
                    f.ShowDialog();
                }
            }
        }

        /// <summary>
        /// Tasto Cancella/Comando Tastiera Delete
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void UIPLCComposer_KeyDown(object sender, KeyEventArgs e)
        {
            // The Delete key goes through btnDelete, so keyboard and button share the same
            // confirmation and checks.
            if (e.KeyCode == Keys.Delete)
                btnDelete.PerformClick();
        }

        /// <summary>
        /// Slot del Plug & Play
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnPlugAndPlay_Click(object sender, EventArgs e)
        {    
            // Shows the plug and play question as a Yes/No message box.
            MessageBox.Show(PLCSketch.Resources.ResStrings.QUESTION_PLUGANDPLAY, PLCSketch.Resources.ResStrings.CAPTION_PLUGANDPLAY, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question);
        }
    }
}
