/*
 * Shows a dialog for composing a PLC's expansion boards, with a grouped library list on one side
 * and a GraphPlc drawing of the PLC's slots on the other. The constructor registers the PLC in the
 * project's open-PLC table and wires the slot click, double-click and key events. It then fills
 * BoardLibrary with one of several catalogues, chosen by the PLC's type, and turns each
 * BoardElement into a ListView item tagged with that element. Clicking a slot stores the clicked
 * board or COM sub-board in m_selectedboard or m_selectedsubboard, and the add, substitute and
 * delete handlers act on those fields together with the list selection. Boards are created by
 * reflection from the element's Class string and checked against the PLC's analog and digital
 * limits, and the bus current labels are refreshed after each change.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using RalroVio.Controls;
using System.Collections;
using System.Reflection;

namespace PLCSketch.UI
{
	/// <summary>
	/// Description of UIPLCComposer.
	/// </summary>
	public class UIPLCComposerWce : System.Windows.Forms.Form
	{
		private RalroVio.Controls.TitleBar panBottom;
		protected RalroVio.Controls.exButton btnOK;
		private RalroVio.Controls.exButton btnAdd;
		/// <summary>
		/// Small images for the list items: local items use index 0 and remote items use index 1.
		/// </summary>
		private System.Windows.Forms.ImageList iml;
		private RalroVio.Controls.TitleBar titleBar1;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Splitter splitter2;
		private System.Windows.Forms.ColumnHeader colCode;
		private System.Windows.Forms.ColumnHeader colDescription;
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Library list. Each item's Tag holds the BoardElement it was built from, and the add and
		/// substitute handlers read that element back from the selected item.
		/// </summary>
		private System.Windows.Forms.ListView lsw;
	    private System.Windows.Forms.Panel panel2;
		/// <summary>
		/// Drawing of the PLC being composed. Its Plc property is the PLC that every limit check,
		/// add, substitution and deletion in this form works on.
		/// </summary>
		private GraphPlc graphPLC;
        private RalroVio.Controls.exButton btnZoomP;
        private RalroVio.Controls.exButton btnZoomM;
        private RalroVio.Controls.exButton btnDelete;
		/// <summary>
		/// Catalogue of BoardElement entries filled by one of the LoadLibrary methods. It is only
		/// read while the list items are built.
		/// </summary>
		private ArrayList BoardLibrary;
        private RalroVio.Controls.exButton btnSubstitute;
        private StatusStrip statusStrip1;
        /// <summary>
        /// Status labels. The local and remote labels show bus current totals written by
        /// UpdateCurrent, and the board label shows the clicked board's or CPU's current, written
        /// by the slot click handler.
        /// </summary>
        private ToolStripStatusLabel tlbLocalCurrent;
        private ToolStripStatusLabel tlbRemoteCurrent;
        private ToolStripStatusLabel tlbBoardCurrent;
        private RalroVio.Controls.exButton btnPlugAndPlay;
        /// <summary>
        /// Shows the clicked board's name and hex slot, or "CPU". It is cleared in the constructor.
        /// </summary>
        private ToolStripStatusLabel lblModel;
        public System.Windows.Forms.HelpProvider help;
        /// <summary>
        /// Top-level board last clicked on the PLC. It is null after a click on an empty slot and
        /// after Delete. When it is an ML_COMBoard, Add nests the new board under it.
        /// </summary>
        private Board m_selectedboard;
        private RalroVio.Controls.exButton exButton1;
         /// <summary>
         /// Board inside an ML_COMBoard that was last clicked. While it is set, Delete removes it
         /// instead of the top-level board. A click on a top-level slot resets it to null.
         /// </summary>
         private Board m_selectedsubboard;

		
		/// <summary>
		/// Opens the composer on an existing PLC. The PLC is added to
		/// App.CurrentProject.m_PLCOpened under its Path only when that key is not already present,
		/// so opening the same PLC again keeps the first instance in the table.
		/// </summary>
		public UIPLCComposerWce(DDCWce plc)
		{
			//
			// Il metodo InitializeComponent() è richiesto per Windows Form Designer
			//
			this.InitializeComponent();
            
		    if (!App.CurrentProject.m_PLCOpened.ContainsKey(plc.Path))
		    {
		        App.CurrentProject.m_PLCOpened.Add(plc.Path, plc);
		    }
            // Single clicks update the selection fields and labels, and double clicks open the
            // clicked board's settings dialog.
            graphPLC.ClickOnSlot += new GraphPlc.ClickOnSlotDelegate(graphPLC_ClickOnSlot);
            graphPLC.DoubleClickOnSlot += new GraphPlc.ClickOnSlotDelegate(graphPLC_DoubleClickOnSlot);
            // InitializeComponent sets KeyPreview, so the form receives Delete even while the list
            // or the drawing has focus.
            this.KeyDown += new KeyEventHandler(UIPLCComposer_KeyDown);
            // Starting zoom; the zoom buttons change it in steps of 0.1.
            graphPLC.scale = 0.7F;
            graphPLC.Plc = plc;
            
            // The designer sets Selectable to false, and only this constructor turns it on.
            graphPLC.Selectable = true;
			
			BoardLibrary = new System.Collections.ArrayList();
            // The PLC type picks the catalogue. The checks run in order and the first match wins.
            // Any other non-null PLC gets the CE list, and a null PLC gets the full ML list. The
            // Cincoze catalogue adds nothing, so its list stays empty.
            if (plc is DDCWceBeckhoff)
            {
                this.LoadLibraryCEBeckhoff();
            }
            else if (plc is DDCCincoze)
            {
                this.LoadLibraryCincoze();
            }
            else if (plc != null)
            {
                this.LoadLibraryCE();
            }
            else
            {
                this.LoadLibrary();
            }
			// Preselects the first item so that Add, which needs exactly one selected item, works
			// without a click first. With an empty catalogue nothing is selected.
			if(lsw.Items.Count > 0)
				lsw.Items[0].Selected = true;

            lsw.Focus();
            // The model label stays empty until a slot is clicked. UpdateCurrent then fills the
            // two bus current labels from the PLC.
            lblModel.Text = "";
            UpdateCurrent();
		}
		
		/// <summary>
		/// Designer constructor. It has no PLC, loads no library, and does not handle double clicks
		/// or the Delete key. Only the single-click handler is wired, and the selection starts
		/// empty.
		/// </summary>
		public UIPLCComposerWce()
		{
			//
			// Il metodo InitializeComponent() è richiesto per Windows Form Designer
			//
			this.InitializeComponent();
            
            graphPLC.scale = 0.7F;
 
            graphPLC.ClickOnSlot += new GraphPlc.ClickOnSlotDelegate(graphPLC_ClickOnSlot);
            m_selectedboard = null;
		}
		
		
		/// <summary>
		/// Rilascia le risorse in uso
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// components owns the designer-created parts such as the image list, so disposing it
			// releases them together with the form.
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		
		/// <summary>
		/// Metodo necessario per il supporto della finestra di progettazione. Non modificare
		/// il contenuto del metodo con l'editor di codice.
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIPLCComposerWce));
            this.panBottom = new RalroVio.Controls.TitleBar();
            this.exButton1 = new RalroVio.Controls.exButton();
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
            this.colCode = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.colDescription = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.splitter2 = new System.Windows.Forms.Splitter();
            this.graphPLC = new GraphPlc();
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
            this.panBottom.Controls.Add(this.exButton1);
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
            // exButton1
            // 
            resources.ApplyResources(this.exButton1, "exButton1");
            this.exButton1.BackColor = System.Drawing.SystemColors.Window;
            this.exButton1.ButtonBorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(112)))), ((int)(((byte)(112)))), ((int)(((byte)(112)))));
            this.exButton1.ButtonEndColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.exButton1.ButtonStartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.exButton1.Caption = "Plug & Play";
            this.exButton1.Cursor = System.Windows.Forms.Cursors.Hand;
            this.exButton1.DialogResult = System.Windows.Forms.DialogResult.None;
            this.exButton1.ForeColor = System.Drawing.Color.White;
            this.exButton1.Image = null;
            this.exButton1.Name = "exButton1";
            this.exButton1.Radius = 8;
            this.help.SetShowHelp(this.exButton1, ((bool)(resources.GetObject("exButton1.ShowHelp"))));
            this.exButton1.TrasparentColor = System.Drawing.Color.Purple;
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
            this.titleBar1.VTextAlign = RalroVio.Controls.VerticalAlignment.Center;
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
            // $this
            // 
            resources.ApplyResources(this, "$this");
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.splitter2);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.panBottom);
            this.KeyPreview = true;
            this.MinimizeBox = false;
            this.Name = "UIPLCComposerWce";
            this.panBottom.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.panel2.PerformLayout();
            this.statusStrip1.ResumeLayout(false);
            this.statusStrip1.PerformLayout();
            this.ResumeLayout(false);

        }

        /// <summary>
        /// Beckhoff catalogue. Each board is built only to carry the Name and Remark set here,
        /// which are then copied into a BoardElement. No entry sets Remote, so all items go into
        /// the local groups.
        /// </summary>
        private void LoadLibraryCEBeckhoff()
        {
            BoardElement be;
            
            // Every block follows the same pattern: create the board, set its texts, and copy them
            // with a group type and the full class name into a new element.
            Board board = new BK4DI();
            board.Name = "KL1404";
            board.Remark = "4 Ingressi Digitali";
            
            be = new BoardElement();
            be.Name = board.Name;
            be.Description = board.Remark;
            be.GroupType = Board.GroupTypes.IOs;
            // Class must be the full type name in the entry assembly. btnAdd resolves it with
            // Assembly.GetType and creates the board through a constructor that takes the PLC.
            be.Class = "PLCSketch.BK4DI";
            this.BoardLibrary.Add(be);  
            
            board = new BK4DO();
            board.Name = "KL2784";
            board.Remark = "4 Uscite Digitali";

            be = new BoardElement();
            be.Name = board.Name;
            be.Description = board.Remark;
            be.GroupType = Board.GroupTypes.IOs;
            be.Class = "PLCSketch.BK4DO";
            this.BoardLibrary.Add(be);
            
            board = new BK4AO();
            board.Name = "KL4004";
            board.Remark = "4 Uscite Analogiche 0-10V";

            be = new BoardElement();
            be.Name = board.Name;
            be.Description = board.Remark;
            be.GroupType = Board.GroupTypes.DACs;
            be.Class = "PLCSketch.BK4AO";
            this.BoardLibrary.Add(be);

            board = new BK4AI_RTD();
            board.Name = "KL3204";
            board.Remark = "4 Ingressi Analogici RTD";
            
            be = new BoardElement();
            be.Name = board.Name;
            be.Description = board.Remark;
            be.GroupType = Board.GroupTypes.ADCs;
            be.Class = "PLCSketch.BK4AI_RTD";
            this.BoardLibrary.Add(be);            
            
            board = new BKE4AI_RTD();
            board.Name = "EL3204";
            board.Remark = "4 Ingressi Analogici RTD";
            
            be = new BoardElement();
            be.Name = board.Name;
            be.Description = board.Remark;
            be.GroupType = Board.GroupTypes.ADCs;
            be.Class = "PLCSketch.BKE4AI_RTD";
            this.BoardLibrary.Add(be);
            
            board = new BK4AI_010V();
            board.Name = "EL3064";
            board.Remark = "4 Ingressi Analogici 0-10V";
            
            be = new BoardElement();
            be.Name = board.Name;
            be.Description = board.Remark;
            be.GroupType = Board.GroupTypes.ADCs;
            be.Class = "PLCSketch.BK4AI_010V";
            this.BoardLibrary.Add(be);
            
            
            board = new BK8DI();
            board.Name = "EL1008";
            board.Remark = "8 Ingressi Digitali";
            
            be = new BoardElement();
            be.Name = board.Name;
            be.Description = board.Remark;
            be.GroupType = Board.GroupTypes.IOs;
            be.Class = "PLCSketch.BK8DI";
            this.BoardLibrary.Add(be);  
            
            board = new BK8DO();
            board.Name = "EL2008";
            board.Remark = "8 Uscite Digitali";

            be = new BoardElement();
            be.Name = board.Name;
            be.Description = board.Remark;
            be.GroupType = Board.GroupTypes.IOs;
            be.Class = "PLCSketch.BK8DO";
            this.BoardLibrary.Add(be);
            
            board = new BK8AI_RTD();
            board.Name = "KL3208";
            board.Remark = "8 Ingressi Analogici RTD";

            be = new BoardElement();
            be.Name = board.Name;
            be.Description = board.Remark;
            be.GroupType = Board.GroupTypes.ADCs;
            be.Class = "PLCSketch.BK8AI_RTD";
            this.BoardLibrary.Add(be);
            
            
            board = new BKKL6581();
            board.Name = "KL6581";
            board.Remark = "Scheda per Valvole Enocean 64 Zone";
            
            be = new BoardElement();
            be.Name = board.Name;
            be.Description = board.Remark;
            be.GroupType = Board.GroupTypes.Others;
            be.Class = "PLCSketch.BKKL6581";
            this.BoardLibrary.Add(be);  
            
            // Same model name as the entry above. The two entries differ only in Class and Remark,
            // so the list shows KL6581 twice with different descriptions.
            board = new BKKL6581_32();
            board.Name = "KL6581";
            board.Remark = "Scheda per Valvole Enocean 32 Zone";
            
            be = new BoardElement();
            be.Name = board.Name;
            be.Description = board.Remark;
            be.GroupType = Board.GroupTypes.Others;
            be.Class = "PLCSketch.BKKL6581_32";
            this.BoardLibrary.Add(be);
            
            // All ten groups are created even when no element falls into some of them. The first
            // five hold local boards and the last five hold remote ones.
            ListViewItem lv;
            ListViewItem.ListViewSubItem[] subItems;
            
            //Add the items to the ListView.
            ListViewGroup grp0 = lsw.Groups.Add("MLADC", "Schede ADC");
            ListViewGroup grp1 = lsw.Groups.Add("MLDAC", "Schede DAC");
            ListViewGroup grp2 = lsw.Groups.Add("MLIO", "Schede IO");
            ListViewGroup grp3 = lsw.Groups.Add("MLMIX", "Schede Miste");            
            ListViewGroup grp4 = lsw.Groups.Add("MLOTHERS", "Altre Schede");
            
            ListViewGroup grp5 = lsw.Groups.Add("MRADC", "Schede ADC Remote");
            ListViewGroup grp6 = lsw.Groups.Add("MRDAC", "Schede DAC Remote");
            ListViewGroup grp7 = lsw.Groups.Add("MRIO", "Schede IO Remote");
            ListViewGroup grp8 = lsw.Groups.Add("MRMIX", "Schede Miste Remote");            
            ListViewGroup grp9 = lsw.Groups.Add("MROTHERS", "Altre Schede Remote");

            // Each element becomes one two-column item with its name and description. Remote picks
            // both the image index and the set of groups, and GroupType picks the group within
            // that set. An element whose GroupType matches none of the five tests gets no group.
            foreach (BoardElement element in this.BoardLibrary)
            {
                subItems = new ListViewItem.ListViewSubItem[] {
                    new ListViewItem.ListViewSubItem(), new ListViewItem.ListViewSubItem()};
                subItems[0].Text = element.Name;
                subItems[1].Text = element.Description;

                if(element.Remote)
                {
                    lv = new ListViewItem(subItems, 1);
                    if(element.GroupType == Board.GroupTypes.ADCs) lv.Group = grp5;      
                    if(element.GroupType == Board.GroupTypes.DACs) lv.Group = grp6;
                    if(element.GroupType == Board.GroupTypes.IOs) lv.Group = grp7;
                    if(element.GroupType == Board.GroupTypes.Mix) lv.Group = grp8;
                    if(element.GroupType == Board.GroupTypes.Others) lv.Group = grp9;
                }
                else
                {
                    lv = new ListViewItem(subItems, 0);
                    if(element.GroupType == Board.GroupTypes.ADCs) lv.Group = grp0;      
                    if(element.GroupType == Board.GroupTypes.DACs) lv.Group = grp1;
                    if(element.GroupType == Board.GroupTypes.IOs) lv.Group = grp2;
                    if(element.GroupType == Board.GroupTypes.Mix) lv.Group = grp3;
                    if(element.GroupType == Board.GroupTypes.Others) lv.Group = grp4;
                    
                    
                }
                // The Tag keeps the BoardElement so the add and substitute handlers can read its
                // Class, Name and Description from the selected item.
                lv.Tag = element;
                this.lsw.Items.Add(lv);
            }			
        }
		

		
		/// <summary>
		/// Cincoze PLCs get no catalogue entries. The list stays empty and the constructor
		/// preselects nothing.
		/// </summary>
		private void LoadLibraryCincoze()
		{
		}
		
		/// <summary>
		/// Catalogue for PLCs that are neither Beckhoff nor Cincoze: two Wce boards, both local IO.
		/// Name and Remark are read from each new board instead of being set here.
		/// </summary>
		private void LoadLibraryCE()
		{
			BoardElement be;
			
			// Schede ML Speciali Windows
			
			Board board = new MLOUT8Wce();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.IOs;
			be.Class = "PLCSketch.MLOUT8Wce";
			this.BoardLibrary.Add(be);			
			
			board = new MLIO44Wce();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.IOs;
			be.Class = "PLCSketch.MLIO44Wce";
			this.BoardLibrary.Add(be);
			
			ListViewItem lv;
			ListViewItem.ListViewSubItem[] subItems;
			
			//Add the items to the ListView.
			ListViewGroup grp0 = lsw.Groups.Add("MLADC", "Schede ADC");
			ListViewGroup grp1 = lsw.Groups.Add("MLDAC", "Schede DAC");
			ListViewGroup grp2 = lsw.Groups.Add("MLIO", "Schede IO");
			ListViewGroup grp3 = lsw.Groups.Add("MLMIX", "Schede Miste");			
			ListViewGroup grp4 = lsw.Groups.Add("MLOTHERS", "Altre Schede");
			
			ListViewGroup grp5 = lsw.Groups.Add("MRADC", "Schede ADC Remote");
			ListViewGroup grp6 = lsw.Groups.Add("MRDAC", "Schede DAC Remote");
			ListViewGroup grp7 = lsw.Groups.Add("MRIO", "Schede IO Remote");
			ListViewGroup grp8 = lsw.Groups.Add("MRMIX", "Schede Miste Remote");			
			ListViewGroup grp9 = lsw.Groups.Add("MROTHERS", "Altre Schede Remote");

			// Same grouping as the Beckhoff catalogue. Remote selects image 1 and the remote
			// groups; otherwise the item gets image 0 and the local groups.
			foreach (BoardElement element in this.BoardLibrary)
			{
				subItems = new ListViewItem.ListViewSubItem[] {
					new ListViewItem.ListViewSubItem(), new ListViewItem.ListViewSubItem()};
				subItems[0].Text = element.Name;
				subItems[1].Text = element.Description;

				if(element.Remote)
				{
					lv = new ListViewItem(subItems, 1);
					if(element.GroupType == Board.GroupTypes.ADCs) lv.Group = grp5;      
					if(element.GroupType == Board.GroupTypes.DACs) lv.Group = grp6;
					if(element.GroupType == Board.GroupTypes.IOs) lv.Group = grp7;
					if(element.GroupType == Board.GroupTypes.Mix) lv.Group = grp8;
					if(element.GroupType == Board.GroupTypes.Others) lv.Group = grp9;
				}
				else
				{
					lv = new ListViewItem(subItems, 0);
					if(element.GroupType == Board.GroupTypes.ADCs) lv.Group = grp0;      
					if(element.GroupType == Board.GroupTypes.DACs) lv.Group = grp1;
					if(element.GroupType == Board.GroupTypes.IOs) lv.Group = grp2;
					if(element.GroupType == Board.GroupTypes.Mix) lv.Group = grp3;
					if(element.GroupType == Board.GroupTypes.Others) lv.Group = grp4;
					
					
				}
				lv.Tag = element;
				this.lsw.Items.Add(lv);
			}			
			
		}
		
		/// <summary>
		/// Full catalogue used when no PLC is given: local ML boards, remote MR boards and a few
		/// others. Each entry takes its Name and Remark from a fresh instance of its board.
		/// </summary>
		private void LoadLibrary()
		{
			BoardElement be;
			
			// Schede ML
			
			Board board = new MLIN8();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.IOs;
			be.Class = "PLCSketch.MLIN8";
			this.BoardLibrary.Add(be);
			
			board = new MLOUT8();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.IOs;
			be.Class = "PLCSketch.MLOUT8";
			this.BoardLibrary.Add(be);

			board = new MLIO22MIX010V();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.Mix;
			be.Class = "PLCSketch.MLIO22MIX010V";
			this.BoardLibrary.Add(be);
			
			board = new MLIO22MIXR1700();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.Mix;
			be.Class = "PLCSketch.MLIO22MIXR1700";
			this.BoardLibrary.Add(be);
			
			board = new MLIO22MIXR10K();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.Mix;
			be.Class = "PLCSketch.MLIO22MIXR10K";
			this.BoardLibrary.Add(be);
			
			board = new MLIO22MIXR55K();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.Mix;
			be.Class = "PLCSketch.MLIO22MIXR55K";
			this.BoardLibrary.Add(be);
			
			// From here on the MR variants set Remote. That puts them in the remote groups with
			// image index 1, and it is the condition btnAdd checks before nesting a board under an
			// ML_COMBoard master.
			board = new MRIO22MIX010V();
			be = new BoardElement();
			be.Remote = true;
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.Mix;
			be.Class = "PLCSketch.MRIO22MIX010V";
			this.BoardLibrary.Add(be);
			
			board = new MRIO22MIXR1700();
			be = new BoardElement();
			be.Remote = true;
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.Mix;
			be.Class = "PLCSketch.MRIO22MIXR1700";
			this.BoardLibrary.Add(be);

			board = new MRIO22MIXR10000();
			be = new BoardElement();
			be.Remote = true;
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.Mix;
			be.Class = "PLCSketch.MRIO22MIXR10000";
			this.BoardLibrary.Add(be);
			
			board = new MRIO22MIXR55K();
			be = new BoardElement();
			be.Remote = true;
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.Mix;
			be.Class = "PLCSketch.MRIO22MIXR55K";
			this.BoardLibrary.Add(be);


			
			board = new MLA2O2010V();
			be = new BoardElement();
			be.Remote = false;
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.Mix;
			be.Class = "PLCSketch.MLA2O2010V";
			this.BoardLibrary.Add(be);
			
			board = new MLA2O2R1700();
			be = new BoardElement();
			be.Remote = false;
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.Mix;
			be.Class = "PLCSketch.MLA2O2R1700";
			this.BoardLibrary.Add(be);
			
			board = new MLA2O2R10K();
			be = new BoardElement();
			be.Remote = false;
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.Mix;
			be.Class = "PLCSketch.MLA2O2R10K";
			this.BoardLibrary.Add(be);
			
			board = new MLA2O2R55K();
			be = new BoardElement();
			be.Remote = false;
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.Mix;
			be.Class = "PLCSketch.MLA2O2R55K";
			this.BoardLibrary.Add(be);
			
			
			// remote boards
			
			board = new MRA2O2010V();
			be = new BoardElement();
			be.Remote = true;
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.Mix;
			be.Class = "PLCSketch.MRA2O2010V";
			this.BoardLibrary.Add(be);
			
			board = new MRA2O2R1700();
			be = new BoardElement();
			be.Remote = true;
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.Mix;
			be.Class = "PLCSketch.MRA2O2R1700";
			this.BoardLibrary.Add(be);

			board = new MRA2O2R10000();
			be = new BoardElement();
			be.Remote = true;
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.Mix;
			be.Class = "PLCSketch.MRA2O2R10000";
			this.BoardLibrary.Add(be);
			
			board = new MRA2O2R55K();
			be = new BoardElement();
			be.Remote = true;
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.Mix;
			be.Class = "PLCSketch.MRA2O2R55K";
			this.BoardLibrary.Add(be);
			
			
			
			board = new MLIO44();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.IOs;
			be.Class = "PLCSketch.MLIO44";
			this.BoardLibrary.Add(be);
			
			
			
			board = new MLDAC4010V();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.DACs;
			be.Class = "PLCSketch.MLDAC4010V";
			this.BoardLibrary.Add(be);
            
            board = new MLDAC43P();
            be = new BoardElement();
            be.Name = board.Name;
            be.Description = board.Remark;
            be.GroupType = Board.GroupTypes.DACs;
            be.Class = "PLCSketch.MLDAC43P";
            this.BoardLibrary.Add(be);
			
			
			
			board = new MLADC4010V();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.ADCs;
			be.Class = "PLCSketch.MLADC4010V";
			this.BoardLibrary.Add(be);
			
			board = new MLADC4R1700();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.Class = "PLCSketch.MLADC4R1700";
			be.GroupType = Board.GroupTypes.ADCs;
			this.BoardLibrary.Add(be);
			
			board = new MLADC4R10000();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.Class = "PLCSketch.MLADC4R10000";
			be.GroupType = Board.GroupTypes.ADCs;
			this.BoardLibrary.Add(be);
			
			board = new MLADC4420MA();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.ADCs;
			be.Class = "PLCSketch.MLADC4420MA";
			this.BoardLibrary.Add(be);
			
			board = new MLADC4010V_420MA();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.ADCs;
			be.Class = "PLCSketch.MLADC4010V_420MA";
			this.BoardLibrary.Add(be);
			
			board = new MLADC4R1700_010V();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.GroupType = Board.GroupTypes.ADCs;
			be.Class = "PLCSketch.MLADC4R1700_010V";
			this.BoardLibrary.Add(be);
			
			// other boards
			
			board = new MRADC4010V();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.Class = "PLCSketch.MRADC4010V";
			be.GroupType = Board.GroupTypes.ADCs;
			be.Remote = true;
			this.BoardLibrary.Add(be);
			
			board = new MRADC4R1700();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.Class = "PLCSketch.MRADC4R1700";
			be.Remote = true;
			this.BoardLibrary.Add(be);
			
			board = new MRADC4R10000();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.Class = "PLCSketch.MRADC4R10000";
			be.GroupType = Board.GroupTypes.ADCs;
			be.Remote = true;
			this.BoardLibrary.Add(be);
			
			board = new MRADC4420MA();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.Class = "PLCSketch.MRADC4420MA";
			be.GroupType = Board.GroupTypes.ADCs;
			be.Remote = true;
			this.BoardLibrary.Add(be);
			
			board = new MRADC4010V_420MA();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.Class = "PLCSketch.MRADC4010V_420MA";
			be.GroupType = Board.GroupTypes.ADCs;
			be.Remote = true;
			this.BoardLibrary.Add(be);
			
			board = new MRADC4R1700_010V();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.Class = "PLCSketch.MRADC4R1700_010V";
			be.GroupType = Board.GroupTypes.ADCs;
			be.Remote = true;
			this.BoardLibrary.Add(be);
			
			board = new MRDAC4010V();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.Class = "PLCSketch.MRDAC4010V";
			be.GroupType = Board.GroupTypes.DACs;
			be.Remote = true;
			this.BoardLibrary.Add(be);
            
            board = new MRDAC43P();
            be = new BoardElement();
            be.Name = board.Name;
            be.Description = board.Remark;
            be.Class = "PLCSketch.MRDAC43P";
            be.GroupType = Board.GroupTypes.DACs;
            be.Remote = true;
            this.BoardLibrary.Add(be);
			
			board = new MRIN8();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.Class = "PLCSketch.MRIN8";
			be.GroupType = Board.GroupTypes.IOs;
			be.Remote = true;
			this.BoardLibrary.Add(be);
			
			board = new MROUT8();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.Class = "PLCSketch.MROUT8";
			be.GroupType = Board.GroupTypes.IOs;
			be.Remote = true;
			this.BoardLibrary.Add(be);
			
			board = new MRIO44();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.Class = "PLCSketch.MRIO44";
			be.GroupType = Board.GroupTypes.IOs;
			be.Remote = true;
			this.BoardLibrary.Add(be);

			
			
			// Remote entries of the Others group go into the "Altre Schede Remote" group.
			board = new MRCPUBoard();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.Class = "PLCSketch.MRCPUBoard";
			be.GroupType = Board.GroupTypes.Others;
			be.Remote = true;
			this.BoardLibrary.Add(be);
			

			board = new MRGPANEL_01();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.Class = "PLCSketch.MRGPANEL_01";
			be.GroupType = Board.GroupTypes.Others;
			be.Remote = true;
			this.BoardLibrary.Add(be);
			
			
			// The COM board is local. After it is selected on the PLC, adding a remote board nests
			// that board under it.
			board = new ML_COMBoard();
			be = new BoardElement();
			be.Name = board.Name;
			be.Description = board.Remark;
			be.Class = "PLCSketch.ML_COMBoard";
			be.GroupType = Board.GroupTypes.Others;
			be.Remote = false;
			this.BoardLibrary.Add(be);
            
            // Listed as remote. btnAdd refuses it unless the selected board is an ML_COMBoard.
            board = new ModbusBoard();
            be = new BoardElement();
            be.Name = board.Name;
            be.Description = board.Remark;
            be.Class = "PLCSketch.ModbusBoard";
            be.GroupType = Board.GroupTypes.Others;
            be.Remote = true;
            this.BoardLibrary.Add(be);
			
			ListViewItem lv;
			ListViewItem.ListViewSubItem[] subItems;
			
			//Add the items to the ListView.
			ListViewGroup grp0 = lsw.Groups.Add("MLADC", "Schede ADC");
			ListViewGroup grp1 = lsw.Groups.Add("MLDAC", "Schede DAC");
			ListViewGroup grp2 = lsw.Groups.Add("MLIO", "Schede IO");
			ListViewGroup grp3 = lsw.Groups.Add("MLMIX", "Schede Miste");			
			ListViewGroup grp4 = lsw.Groups.Add("MLOTHERS", "Altre Schede");
			
			ListViewGroup grp5 = lsw.Groups.Add("MRADC", "Schede ADC Remote");
			ListViewGroup grp6 = lsw.Groups.Add("MRDAC", "Schede DAC Remote");
			ListViewGroup grp7 = lsw.Groups.Add("MRIO", "Schede IO Remote");
			ListViewGroup grp8 = lsw.Groups.Add("MRMIX", "Schede Miste Remote");			
			ListViewGroup grp9 = lsw.Groups.Add("MROTHERS", "Altre Schede Remote");

			// Same grouping as the other catalogues: remote items get image 1 and groups grp5 to
			// grp9, and local items get image 0 and groups grp0 to grp4.
			foreach (BoardElement element in this.BoardLibrary)
			{
				subItems = new ListViewItem.ListViewSubItem[] {
					new ListViewItem.ListViewSubItem(), new ListViewItem.ListViewSubItem()};
				subItems[0].Text = element.Name;
				subItems[1].Text = element.Description;

				if(element.Remote)
				{
					lv = new ListViewItem(subItems, 1);
					if(element.GroupType == Board.GroupTypes.ADCs) lv.Group = grp5;      
					if(element.GroupType == Board.GroupTypes.DACs) lv.Group = grp6;
					if(element.GroupType == Board.GroupTypes.IOs) lv.Group = grp7;
					if(element.GroupType == Board.GroupTypes.Mix) lv.Group = grp8;
					if(element.GroupType == Board.GroupTypes.Others) lv.Group = grp9;
				}
				else
				{
					lv = new ListViewItem(subItems, 0);
					if(element.GroupType == Board.GroupTypes.ADCs) lv.Group = grp0;      
					if(element.GroupType == Board.GroupTypes.DACs) lv.Group = grp1;
					if(element.GroupType == Board.GroupTypes.IOs) lv.Group = grp2;
					if(element.GroupType == Board.GroupTypes.Mix) lv.Group = grp3;
					if(element.GroupType == Board.GroupTypes.Others) lv.Group = grp4;
					
					
				}
				lv.Tag = element;
				this.lsw.Items.Add(lv);
			}			
		}
		
		
		

		/// <summary>
		/// Adds the selected library board to the PLC, or under the selected ML_COMBoard. Nothing
		/// happens unless exactly one list item is selected, and each rejection shows a message and
		/// returns before AddBoard is called.
		/// </summary>
		void btnAdd_Click(object sender, System.EventArgs e)
		{
			if (this.lsw.SelectedItems.Count == 1)
			{
				string typeName = ((BoardElement)this.lsw.SelectedItems[0].Tag).Class;
				

				// The board type is looked up by its full name in the entry assembly and built
				// with the PLC as the only constructor argument. A name that isn't found gives a
				// null type, and CreateInstance then throws.
				Board selectedBoard = (Board)System.Activator.CreateInstance(System.Reflection.Assembly.GetEntryAssembly().GetType(typeName), new object[]{this.graphPLC.Plc});

                // The library element's Name and Description overwrite the texts the constructor
                // set, so the two KL6581 entries keep their own descriptions.
                selectedBoard.Name = ((BoardElement)this.lsw.SelectedItems[0].Tag).Name;
                selectedBoard.Remark = ((BoardElement)this.lsw.SelectedItems[0].Tag).Description;
				PLC plc = this.graphPLC.Plc;
	            // A ModbusBoard may only go under a selected ML_COMBoard. With any other
	            // selection, or none, the add stops here.
	            if (plc != null && selectedBoard is ModbusBoard && !(m_selectedboard is ML_COMBoard))
			    {
                    MessageBox.Show(App.Resources.GetString("MESSAGE_PLCCOMPOSER_BOARDNOTCOMPATIBLE"),
                                    App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"),
                                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
			    }
				// Limits are checked in the order AI, AO, DO, DI, and only the first one exceeded
				// is reported. Example: with MaxAI 16 and 12 inputs installed, a new 4-input board
				// gives 16 and passes, while a 5-input board gives 17 and is refused.
				if(plc.Boards.ADCs.Count + selectedBoard.ADCs.Count <= plc.MaxAI)
				{
					if(plc.Boards.DACs.Count + selectedBoard.DACs.Count <= plc.MaxAO)
					{
						if(plc.Boards.DOs.Count + selectedBoard.DOs.Count <= plc.MaxDO)
						{
							if(plc.Boards.DIs.Count + selectedBoard.DIs.Count <= plc.MaxDI)
							{
								Board parentBoard = null;
								// With an ML_COMBoard selected, the new board is nested under it
								// instead of being placed on the PLC.
								if(this.m_selectedboard != null && m_selectedboard is ML_COMBoard)
								{
                                    // Only a remote board may be nested, and only under a COM
                                    // board that isn't in slave mode. Every other case falls
                                    // through to the messages below.
                                    if (selectedBoard.Remote==true && ((ML_COMBoard)m_selectedboard).SlaveMode == false)
                                    {
                                        int subADCs = ((ML_COMBoard)m_selectedboard).GetSubADCn();
                                        int subDACs = ((ML_COMBoard)m_selectedboard).GetSubDACn();
                                        int subDis = ((ML_COMBoard)m_selectedboard).GetSubDIn();
                                        int subDOs = ((ML_COMBoard)m_selectedboard).GetSubDOn();


                                        parentBoard = m_selectedboard;
                                        // Caps per COM board are 16 ADCs, 8 DACs, 16 DIs and 16
                                        // DOs, counted over its current sub-boards plus the new
                                        // one. Example: sub-boards holding 12 DIs and a new 8-DI
                                        // board give 20, which is over 16, so the add is refused.
                                        if (subADCs + selectedBoard.ADCs.Count > 16 || subDACs + selectedBoard.DACs.Count > 8 ||
                                            subDis + selectedBoard.DIs.Count > 16 || subDOs + selectedBoard.DOs.Count > 16)
                                        {
                                            MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXIOS"), plc.MaxDI),
                                                            App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"),
                                                            MessageBoxButtons.OK, MessageBoxIcon.Hand);
                                            return;
                                        }
                                        // This test adds the sub-board counts from before the new
                                        // board to the PLC's own board counts and compares the
                                        // sums with the PLC maximums.
                                        if (subADCs + plc.Boards.ADCs.Count > plc.MaxAI || subDACs + plc.Boards.DACs.Count > plc.MaxAO ||
                                            subDis + plc.Boards.DIs.Count > plc.MaxDI || subDOs + plc.Boards.DOs.Count > plc.MaxDO)
                                        {
                                            MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXIOSCPU"), plc.MaxDI),
                                                            App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"),
                                                            MessageBoxButtons.OK, MessageBoxIcon.Hand);
                                            return;
                                        }

                                        graphPLC.AddBoard(selectedBoard, parentBoard);
                                        // The counts are read again after AddBoard so they include
                                        // the new board, and AdjustIO receives these updated
                                        // totals.
                                        subADCs = ((ML_COMBoard)m_selectedboard).GetSubADCn();
                                        subDACs = ((ML_COMBoard)m_selectedboard).GetSubDACn();
                                        subDis = ((ML_COMBoard)m_selectedboard).GetSubDIn();
                                        subDOs = ((ML_COMBoard)m_selectedboard).GetSubDOn();
                                        ((ML_COMBoard)m_selectedboard).AdjustIO(subADCs, subDACs, subDis, subDOs);
                                    }
                                    else
                                    {
										// A remote board under a slave COM board and a local board
										// under any COM board get different messages, and both
										// stop the add.
										if (selectedBoard.Remote == true && ((ML_COMBoard)m_selectedboard).SlaveMode == true)
										{											
											MessageBox.Show(App.Resources.GetString("MESSAGE_PLCCOMPOSER_CANNOTADDBOARDTOSLAVE"),
															App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"),
															MessageBoxButtons.OK, MessageBoxIcon.Hand);
											return;	
										}
										MessageBox.Show(App.Resources.GetString("MESSAGE_PLCCOMPOSER_CANNOTADDLOCALBOARD"),
														App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"),
														MessageBoxButtons.OK, MessageBoxIcon.Hand);
											return;	
                                    }
								}
								else
								{
									// With nothing selected, or a board other than a COM board
									// selected, the new board goes onto the PLC itself with a null
									// parent.
									graphPLC.AddBoard(selectedBoard, parentBoard);
								}
								
								// CompleteAdd runs on both placement paths, after the board is
								// placed, and then the bus current labels are refreshed.
								selectedBoard.CompleteAdd(plc);
									
								this.UpdateCurrent();
							}
							else
							{
								MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXDIS"), plc.MaxDI),
								                App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"),
								                MessageBoxButtons.OK, MessageBoxIcon.Hand);
							}
						}
						else
						{
							MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXDOS"), plc.MaxDO),
							                App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"),
							                MessageBoxButtons.OK, MessageBoxIcon.Hand);
						}
					}
					else
					{
						MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXAOS"), plc.MaxAO),
						                App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"),
						                MessageBoxButtons.OK, MessageBoxIcon.Hand);
					}
				}
				else
				{
					MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXAIS"), plc.MaxAI),
					                App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"),
					                MessageBoxButtons.OK, MessageBoxIcon.Hand);
				}
			}
		}

        /// <summary>
        /// Writes the PLC's local and remote bus current totals. The {0:0} format drops the
        /// decimals, so 123.6 shows as IL:124mA. graphPLC.Plc must be set before this is called.
        /// </summary>
        private void UpdateCurrent()
        {
            this.tlbLocalCurrent.Text = string.Format("IL:{0:0}mA   ", graphPLC.Plc.LocalBusCurrentmA());
            this.tlbRemoteCurrent.Text = string.Format("IR:{0:0}mA   ", graphPLC.Plc.RemoteBusCurrentmA());
        }

        /// <summary>
        /// Replaces the selected top-level board with the selected library board at the same
        /// position in the PLC's board list.
        /// </summary>
        private void btnSubstitute_Click(object sender, EventArgs e)
        {
            // Taken together with the inner test, the work runs only when exactly one library item
            // is selected and the selected board is not an ML_COMBoard. Any other case does
            // nothing.
            if (this.lsw.SelectedItems.Count != 1 || m_selectedboard == null || !(m_selectedboard is ML_COMBoard))
            {
                if (this.lsw.SelectedItems.Count == 1 && m_selectedboard != null)
                {
                    string typeName = ((BoardElement)this.lsw.SelectedItems[0].Tag).Class;

                    // Built by reflection from the element's Class, the same way as in btnAdd.
                    Board selectedBoard = (Board)System.Activator.CreateInstance(System.Reflection.Assembly.GetEntryAssembly().GetType(typeName), new object[] { this.graphPLC.Plc });
                    PLC plc = this.graphPLC.Plc;

                    // Limits are checked without the board being replaced. Example: MaxAI 16 with
                    // 16 inputs installed, the old board's 4 among them: a new 4-input board gives
                    // 16 and passes.
                    if (plc.Boards.ADCs.Count + selectedBoard.ADCs.Count - m_selectedboard.ADCs.Count <= plc.MaxAI)
                    {
                        if (plc.Boards.DACs.Count + selectedBoard.DACs.Count - m_selectedboard.DACs.Count <= plc.MaxAO)
                        {
                            if (plc.Boards.DOs.Count + selectedBoard.DOs.Count - m_selectedboard.DOs.Count <= plc.MaxDO)
                            {
                                if (plc.Boards.DIs.Count + selectedBoard.DIs.Count - m_selectedboard.DIs.Count <= plc.MaxDI)
                                {
                                    // Once the limits pass, the swap also needs IsCompatible.
                                    // Otherwise a message is shown and the board list is left as
                                    // it was.
                                    if (IsCompatible(m_selectedboard, selectedBoard))
                                    {
                                        // Removing and then inserting at the saved index keeps the
                                        // board order. The delete handler relies on that order to
                                        // find each board's ADC settings.
                                        int index = m_selectedboard.PLC.Boards.IndexOf(m_selectedboard);
                                        m_selectedboard.PLC.Boards.Remove(m_selectedboard);
                                        m_selectedboard.PLC.Boards.Insert(index, selectedBoard);
                                        // I/O data and slot are taken from the old board.
                                        // m_selectedboard still refers to the removed board
                                        // until the new board takes its place below.
                                        selectedBoard.CopyIOData(m_selectedboard);
                                        selectedBoard.Slot = m_selectedboard.Slot;
                                        // Plc is assigned again and the drawing is invalidated so
                                        // it repaints with the new board.
                                        this.graphPLC.Plc = m_selectedboard.PLC;
                                        this.graphPLC.Invalidate();
                                        this.UpdateCurrent();
                                        // The new board becomes the selection, so a following
                                        // Substitute or Delete acts on it.
                                        m_selectedboard = selectedBoard;
                                    }
                                    else
                                    {
                                        MessageBox.Show(PLCSketch.Resources.ResStrings.MESSAGE_PLCCOMPOSER_BOARDSUNCOMPATIBLE,
                                                    App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"),
                                                    MessageBoxButtons.OK, MessageBoxIcon.Hand);
                                    }
                                }
                                else
                                {
                                    MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXDIS"), plc.MaxDI),
                                                    App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"),
                                                    MessageBoxButtons.OK, MessageBoxIcon.Hand);
                                }
                            }
                            else
                            {
                                MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXDOS"), plc.MaxDO),
                                                App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"),
                                                MessageBoxButtons.OK, MessageBoxIcon.Hand);
                            }
                        }
                        else
                        {
                            MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXAOS"), plc.MaxAO),
                                            App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"),
                                            MessageBoxButtons.OK, MessageBoxIcon.Hand);
                        }
                    }
                    else
                    {
                        MessageBox.Show(string.Format(App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXAIS"), plc.MaxAI),
                                        App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"),
                                        MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    }
                }
            }
        }

        /// <summary>
        /// Two boards match if they have the same runtime type, or if their counts of ADCs, DACs,
        /// DIs and DOs are all equal. Example: two boards of different classes, each with 4 ADCs
        /// and no other I/O, are compatible; 4 ADCs against 8 are not.
        /// </summary>
        private bool IsCompatible(Board board1, Board board2)
        {
            if (board1.GetType() == board2.GetType()) return true;
            if (board1.ADCs.Count == board2.ADCs.Count && board1.DACs.Count == board2.DACs.Count &&
                board1.DIs.Count == board2.DIs.Count && board1.DOs.Count == board2.DOs.Count) return true;

            return false;
        }

		void mnuAddBoard_Click(object sender, EventArgs e)
		{
			
		}
		
		
	
		
		void btnOK_Click(object sender, EventArgs e)
		{
			// Setting DialogResult on a modal form closes it and returns OK from ShowDialog.
			this.DialogResult = DialogResult.OK;
		}
				
		void lswBoards_SelectedIndexChanged(object sender, EventArgs e)
		{

		}
		
		private void btnZoomP_Click(object sender, EventArgs e)
		{
			// Zoom rises by 0.1 while the scale is at most 1.2, so it tops out near 1.3; from 0.7,
			// six clicks reach that limit. The drawing repaints even when no step was taken.
			if (this.graphPLC.scale<=1.2F)
                this.graphPLC.scale += 0.1F;
			this.graphPLC.Invalidate();
		}
		
		private void btnZoomM_Click(object sender, EventArgs e)
		{
			// Zoom drops by 0.1 while the scale is at least 0.2, so it bottoms out near 0.1. Float
			// steps aren't exact, so both bounds are approximate.
			if (this.graphPLC.scale >= 0.2F)
                this.graphPLC.scale -= 0.1F;
			this.graphPLC.Invalidate();
		}
		
		/// <summary>
		/// Deletes the top-level board when no sub-board is selected, and otherwise the selected
		/// sub-board. Each deletion first asks a yes/no question naming the board.
		/// </summary>
		private void btnDelete_Click(object sender, EventArgs e)
		{
            if (m_selectedboard != null && m_selectedsubboard == null)
            {
                if (MessageBox.Show(string.Format(App.Resources.GetString("QUESTION_DELETEBOARD"), this.m_selectedboard.Name),
                                App.Resources.GetString("MESSAGE_CAPTION_DELETE"),
                                MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {

                    PLC plc = m_selectedboard.PLC;
                    int adcn;
                    // ADCsSettings is indexed in board order, and offset counts the ADC channels
                    // of the boards that come before the selected one.
                    int offset = 0;

                    // Before the board is removed, its ADC settings are squeezed out of the list.
                    // Example: boards A, B and C have 4 ADCs each. Deleting B gives offset 4, and
                    // indices 8 to 11 are copied to 4 to 7, which moves C's settings into B's
                    // place.
                    foreach (Board board in plc.Boards)
                    {
                        adcn = board.ADCs.Count;
                        if (adcn != 0)
                        {
                            if (board == m_selectedboard)
                            {
                                // Each field is copied one by one, shifting every later setting
                                // down by the removed board's channel count. The entries at the
                                // end of the list keep their old values.
                                for (int i = offset + adcn; i < plc.Boards.ADCs.Count; i++)
                                {
                                    ((ADCSetting)plc.Settings.ADCsSettings[i - adcn]).a = ((ADCSetting)plc.Settings.ADCsSettings[i]).a;
                                    ((ADCSetting)plc.Settings.ADCsSettings[i - adcn]).b = ((ADCSetting)plc.Settings.ADCsSettings[i]).b;
                                    ((ADCSetting)plc.Settings.ADCsSettings[i - adcn]).Samples = ((ADCSetting)plc.Settings.ADCsSettings[i]).Samples;
                                    ((ADCSetting)plc.Settings.ADCsSettings[i - adcn]).Type = ((ADCSetting)plc.Settings.ADCsSettings[i]).Type;
                                    ((ADCSetting)plc.Settings.ADCsSettings[i - adcn]).MinSample = ((ADCSetting)plc.Settings.ADCsSettings[i]).MinSample;
                                    ((ADCSetting)plc.Settings.ADCsSettings[i - adcn]).MaxSample = ((ADCSetting)plc.Settings.ADCsSettings[i]).MaxSample;
                                    ((ADCSetting)plc.Settings.ADCsSettings[i - adcn]).AvgRemote = ((ADCSetting)plc.Settings.ADCsSettings[i]).AvgRemote;
                                }

                                break;
                            }

                            offset += adcn;
                        }

                    }


                    // The board is removed only after the loop has ended, so the board list is not
                    // changed while it is being walked.
                    m_selectedboard.PLC.Boards.Remove(m_selectedboard);
                    this.graphPLC.Plc = m_selectedboard.PLC;
                    this.graphPLC.Invalidate();
                    this.UpdateCurrent();
                }

                // The selection is cleared whether the answer was yes or no.
                this.m_selectedboard = null;
            }
            else if (m_selectedsubboard != null)
            {
                if (MessageBox.Show(string.Format(App.Resources.GetString("QUESTION_DELETEBOARD"), this.m_selectedsubboard.Name),
                                App.Resources.GetString("MESSAGE_CAPTION_DELETE"),
                                MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    // Searches each ML_COMBoard on the PLC for the selected sub-board. The first
                    // COM board that holds it loses it, has its I/O recounted with AdjustIO, and
                    // the handler then returns.
                    PLC plc = graphPLC.Plc;

                    foreach (Board board in plc.Boards)
                    {
                        if (board is ML_COMBoard)
                        {
                            Board subboard = null;
                            foreach (Board sub in ((ML_COMBoard)board).Boards)
                            {
                                if (sub == m_selectedsubboard)
                                {
                                    subboard = sub;
                                    break;
                                }
                            }

                            if (subboard != null)
                            {
                                ((ML_COMBoard)board).Boards.Remove(subboard);

                                int subADCs = ((ML_COMBoard)board).GetSubADCn();
                                int subDACs = ((ML_COMBoard)board).GetSubDACn();
                                int subDis = ((ML_COMBoard)board).GetSubDIn();
                                int subDOs = ((ML_COMBoard)board).GetSubDOn();
                                ((ML_COMBoard)board).AdjustIO(subADCs, subDACs, subDis, subDOs);

                                this.m_selectedsubboard = null;
                                this.graphPLC.Plc = plc;
                                this.graphPLC.Invalidate();
                                this.UpdateCurrent();

                                return;
                            }
                        }
                    }

                }
            }
		}
		
		/// <summary>
		/// Tracks what was clicked. A PLC parent means a top-level slot. In that case the handler
		/// sets m_selectedboard, clears any sub-board selection, enables Delete and Substitute only
		/// when the slot holds a board, and shows the board's name and current, or the CPU's. A
		/// Board parent means a slot inside a COM board.
		/// </summary>
		void graphPLC_ClickOnSlot(GraphPlc.ClickOnSlotArgs e)
		{

            if (e.Parent!=null && e.Parent is PLC)
            {
                btnDelete.Enabled = e.Board != null;
                btnSubstitute.Enabled = e.Board != null;
                m_selectedboard = e.Board;
                m_selectedsubboard = null;
                
                // An empty slot shows a current of 0 and a blank model label. A CPU click shows
                // the CPU current taken from the PLC instead.
                if (!e.CPUSelected)
                {
                    if (m_selectedboard != null)
                    {
                        tlbBoardCurrent.Text = string.Format("Ib:{0}mA", m_selectedboard.BusCurrentmA);
                    }
                    else
                    {
                        tlbBoardCurrent.Text = string.Format("Ib:{0}mA", 0);
                    }
                    if (m_selectedboard != null)
                    {
                        // LocalRemoteSlot is printed as two hex digits followed by H, so slot 10
                        // shows as 0AH.
                        lblModel.Text = string.Format("{0} ({1:X2}H) ", m_selectedboard.Name, m_selectedboard.LocalRemoteSlot);
                    }
                    else
                    {
                        lblModel.Text = "";
                    }
                }
                else
                {
                    tlbBoardCurrent.Text = string.Format("Ib:{0}mA", (e.Parent as PLC).GetCpuCurrent());
                    lblModel.Text = "CPU";
                }
            }
            else if (e.Parent != null && e.Parent is Board)
            {
                // Only m_selectedsubboard changes here, and m_selectedboard keeps the last
                // top-level choice. The parent is treated as an ML_COMBoard, and its I/O is
                // recomputed before the clicked board and the COM board's total current are shown.
                m_selectedsubboard = e.Board;
                ML_COMBoard comboard = e.Parent as ML_COMBoard;
                int subADCs = comboard.GetSubADCn();
                int subDACs = comboard.GetSubDACn();
                int subDis = comboard.GetSubDIn();
                int subDOs = comboard.GetSubDOn();
                comboard.AdjustIO(subADCs, subDACs, subDis, subDOs);
                this.lblModel.Text = string.Format("{0} ({1:X2}H) ", e.Board.Name, e.Board.LocalRemoteSlot);
                this.tlbBoardCurrent.Text = string.Format("Ib COM:{0}mA", (e.Parent as ML_COMBoard).GetBoardsCurrent());
            }


			
		}

    	/// <summary>
    	/// Opens the settings of the double-clicked board. Empty slots do nothing.
    	/// </summary>
    	void graphPLC_DoubleClickOnSlot(GraphPlc.ClickOnSlotArgs e)
		{
		    if (e.Board != null)
			{
                if (e.Board is BoardBase)
		        {
                    // A ModbusBoard's dialog gets the PLC and the parent COM board. Afterwards
                    // every ModbusBoard under that COM board rebuilds its I/O, not only the one
                    // that was edited.
                    if (e.Board is ModbusBoard)
                    {
                        ML_COMBoard combBoard = e.Parent as ML_COMBoard;
                        ((ModbusBoard)e.Board).ShowDialog(graphPLC.Plc, combBoard);
                        foreach (Board board in combBoard.Boards)
                        {
                            if (board is ModbusBoard)
                            {
                                ((ModbusBoard)board).CreateIOs();
                            }
                        }
                    }
                    else
                    {
                        ((BoardBase)e.Board).ShowDialog();
                    }
		        }
                else
                {
			        // Boards that aren't BoardBase use the general properties dialog.
			        UIBoardProperties dlg = new UIBoardProperties(graphPLC.Plc, e.Board);
			        dlg.ShowDialog();
                }
			}
		}

        void UIPLCComposer_KeyDown(object sender, KeyEventArgs e)
        {
            // The Delete key goes through the button's PerformClick, so it runs the same handler,
            // including its yes/no question.
            if (e.KeyCode == Keys.Delete)
                this.btnDelete.PerformClick();
        }

        private void btnPlugAndPlay_Click(object sender, EventArgs e)
        {
            // Shows the plug and play yes/no question, with its text and caption taken from the
            // string resources.
            MessageBox.Show(PLCSketch.Resources.ResStrings.QUESTION_PLUGANDPLAY, PLCSketch.Resources.ResStrings.CAPTION_PLUGANDPLAY, 
                            MessageBoxButtons.YesNo, MessageBoxIcon.Question);
        }
	}
}
