/*
 * Edits a cloned HMI tag tree in a dialog. Groups and analog, digital, clock and buffer tags
 * appear in a checkable TreeView, and each TreeNode.Tag points at its HMINode model object. Every
 * edit (context-menu add, copy, paste and delete, drag and drop, and import or export of a group
 * as a binary file) updates the model and the view together. Check boxes mirror each node's Export
 * flag. For DISPLAY HMIs the tree is owner-drawn as grids of character cells. A second view
 * flattens the leaves into a sortable ListView and a parallel FlatList, which also feed a CSV
 * export.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using RalroVio.Controls;

namespace PLCSketch.UI
{
	public class UIModifyHMITree : System.Windows.Forms.Form
	{
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Read by trw_DrawNode to decide whether the tag image and name are drawn to the right of
		/// each character panel; toggled by btnShowPath_Click.
		/// </summary>
		private bool m_pathshow;
		private RalroVio.Controls.GraphicMenuItem m_mnuProperties;
		private RalroVio.Controls.GraphicMenuItem m_mnuAddAnalogTag;
		private RalroVio.Controls.GraphicMenuItem m_mnuAddDigitalTag;
		private RalroVio.Controls.GraphicMenuItem m_mnuCopy;
		private RalroVio.Controls.GraphicMenuItem m_mnuPaste;
		private RalroVio.Controls.GraphicMenuItem m_mnuDelete;
		private RalroVio.Controls.GraphicMenuItem m_mnuAddGroup;
		private RalroVio.Controls.GraphicMenuItem m_mnuHMIAddFromFile;
		private RalroVio.Controls.GraphicMenuItem m_mnuHMISaveToFile;
		private RalroVio.Controls.GraphicMenuItem m_mnuSubstitute;
		/// <summary>
		/// Reference to the node chosen by Copy, not a copy of it. Paste clones it only when
		/// pasting, so edits made to that node after copying are carried into the pasted clone.
		/// </summary>
		private HMINode m_copynode;		
		private RalroVio.Controls.GraphicMenuItem m_mnuOffsetSubstitute;
		/// <summary>
		/// Number of character cells per row of the owner-drawn panel. Also passed to
		/// HMINode.DisplayCharacters and to UIHMINodeEdit, so drawing and editing agree on the
		/// width.
		/// </summary>
		private int mcharacters = 20;
		/// <summary>
		/// The working copy being edited. The constructor clones the HMI passed in, and every model
		/// change in this form goes to this object.
		/// </summary>
		public HMI HMI;
		private Project m_project;
		/// <summary>
		/// Becomes true only after tmrdrag has ticked while the left button is held. trw_MouseMove
		/// starts a drag only when it is set, and MouseUp and the drag start clear it.
		/// </summary>
		private bool m_mousedown;
		/// <summary>
		/// Fill of the whole character panel in owner-drawn mode; m_charColor fills each cell and
		/// m_textcolor draws its letter.
		/// </summary>
		private Color m_backColor;
		private Color m_charColor;
		private Color m_textcolor;
		private ListViewColumnSorter lvwColumnSorter;
		/// <summary>
		/// Leaf nodes in the order FillList added them to lst. It is cleared and refilled together
		/// with lst, and btnExport_Click writes its rows from it.
		/// </summary>
		private System.Collections.Generic.List<HMINode> FlatList = new System.Collections.Generic.List<HMINode>();
		private System.Windows.Forms.Label lblUIModifyHMITree;
		private RalroVio.Controls.TitleBar panBottom;
		protected RalroVio.Controls.exButton btnOK;
		protected RalroVio.Controls.exButton btnCancel;
		private System.Windows.Forms.ImageList iml;
		private PLCSketch.Controls.TreeViewExtended trw;
		private System.Windows.Forms.ImageList imlMenu;
		private System.Windows.Forms.ContextMenu m_mnu;
		private enum MenuImages
		{
			Image_Delete = 0,
			Image_Copy = 1
		}
		/// <summary>
		/// Image indexes into iml used for tree and list items. The root node gets its index from
		/// the export type instead: 5 plus the enum value, or 10 when UseTele is set.
		/// </summary>
		internal enum TreeImages
		{
			IMAGE_GROUP = 0,
			IMAGE_ANALOG = 1,
			IMAGE_DIGITAL = 2,
			IMAGE_CLOCK = 3,
			IMAGE_SPECIAL = 4,
			IMAGE_GROUPAGGREGATE = 9,
			IMAGE_ROOT = 6,
			IMAGE_ROOTTHIRDPART = 10
		}
		private System.Windows.Forms.ImageList imlNodeExt;
		private System.Windows.Forms.ToolStrip tlb;
		private System.Windows.Forms.Splitter splitter;
		private System.Windows.Forms.Panel panProperties;
		private System.Windows.Forms.ToolStripButton btnShowPath;
		private System.Windows.Forms.ToolStripButton btnDownload;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
		private System.Windows.Forms.ToolStripButton btnExport;
		private RalroVio.Controls.TitleBar tltProperties;
		private System.Windows.Forms.HelpProvider help;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
		private System.Windows.Forms.ToolStripButton btnShowList;
		private System.Windows.Forms.ListView lst;
		private System.Windows.Forms.ColumnHeader columnHeader1;
		private System.Windows.Forms.ColumnHeader columnHeader2;
		private System.Windows.Forms.ColumnHeader columnHeader3;
		private System.Windows.Forms.ColumnHeader columnHeader4;
		private System.Windows.Forms.ColumnHeader columnHeader5;
		private System.Windows.Forms.ColumnHeader columnHeader6;
		private System.Windows.Forms.ToolStripButton btnShowTree;
		private System.Windows.Forms.ColumnHeader columnHeaderUM;
		private System.Windows.Forms.ColumnHeader columnHeaderE;
		private System.Windows.Forms.ColumnHeader columnHeader7;
		private System.Windows.Forms.Timer tmrdrag;

		/// <summary>
		/// Builds the form around a clone of hmi, so the caller's object is not changed by this
		/// constructor. The root TreeNode is created by hand with the clone's Root as Tag and then
		/// filled recursively. AfterCheck and the mouse and drag handlers are attached only after
		/// that first fill, so setting Checked from each Export flag does not trigger the check
		/// propagation.
		/// </summary>
		public UIModifyHMITree(HMI hmi, Project project )
		{
			InitializeComponent();
			this.lvwColumnSorter = new ListViewColumnSorter();
            this.lst.ListViewItemSorter = this.lvwColumnSorter;

			btnExport.Click+=new EventHandler(btnExport_Click);
			m_pathshow=true;
			btnShowPath.CheckState=CheckState.Checked;
			m_backColor=Color.FromArgb(168,255,168);
			m_charColor=Color.FromArgb(132,255,132);
			m_textcolor=Color.Black;
			btnDownload.Visible=false;
			btnShowPath.Enabled=false;
			// Only HMIs of type Namespace offer the CSV export.
			btnExport.Visible=(hmi.HMIType == PLCSketch.HMI.HMITypes.Namespace);
			
			// DisplayCharacters is set through the type name, so this width applies to every
			// HMINode. It is set before FillTree and the first paint so that DisplayStringFilled
			// uses it.
			HMINode.DisplayCharacters=mcharacters;
			mcharacters=20;
			trw.Width=ClientSize.Width;
			//HMI Global to copy
			this.HMI=(HMI) hmi.Clone();
			// DISPLAY HMIs switch to owner-drawn text with 32-pixel rows and no image list.
			// trw_DrawNode then paints each node as a character panel, because the TreeView raises
			// DrawNode only when DrawMode is not Normal.
			if (hmi.ExportType==HMI.ExportTypes.DISPLAY)
			{
				btnShowPath.Enabled=true;
				this.trw.ItemHeight = 32;
				this.trw.Indent = 32;
				this.trw.ShowNodeToolTips = false;
				this.trw.ImageList  = null;
				trw.DrawMode=TreeViewDrawMode.OwnerDrawText;
			}
			if (hmi.ExportType==HMI.ExportTypes.THIRD_PART)
			{
				help.SetHelpNavigator(this,HelpNavigator.Topic);
				help.SetHelpKeyword(this,"tele_intromodbus.htm");
			}

			
			trw.DrawNode+=new DrawTreeNodeEventHandler(trw_DrawNode);
			m_project=project;
		
			m_copynode=null;
			m_mousedown=false;
			// The root image index is 5 plus the ExportType value; for example, a value of 0 gives
			// image 5. The root's model name and Export flag are forced to match the HMI so the
			// first node always shows as checked.
			TreeNode tn=new TreeNode(this.HMI.Name,5+(int)this.HMI.ExportType,5+(int)this.HMI.ExportType);
			tn.Tag=this.HMI.Root;
			this.HMI.Root.Name=this.HMI.Name;
			this.HMI.Root.Export=true;
			tn.Checked=true;
			trw.Nodes.Add(tn);
			
			// Passing -1 appends each child in model order. The recursion creates the whole
			// subtree below the root node.
			FillTree(trw.Nodes[0].Nodes,this.HMI.Root.Nodes,-1);
			CreateProjectMenu();
			// UseTele overrides the root image with index 10, the same value as
			// TreeImages.IMAGE_ROOTTHIRDPART.
			if(hmi.UseTele) {
				trw.Nodes[0].SelectedImageIndex = 10;
				trw.Nodes[0].ImageIndex = trw.Nodes[0].SelectedImageIndex ;
			}
			//Events

			trw.AfterCheck+=new System.Windows.Forms.TreeViewEventHandler (trw_AfterCheck);
			trw.MouseDown+=new System.Windows.Forms.MouseEventHandler(this.trw_MouseDown);
			trw.MouseMove+=new System.Windows.Forms.MouseEventHandler(this.trw_MouseMove);
			trw.DragDrop+=new System.Windows.Forms.DragEventHandler(this.trw_DragDrop);
			trw.MouseUp += new System.Windows.Forms.MouseEventHandler(this.trw_MouseUp);
			trw.DragEnter+=new System.Windows.Forms.DragEventHandler(this.trw_DragEnter);
			trw.DragOver+=new System.Windows.Forms.DragEventHandler(this.trw_DragOver);
			trw.GiveFeedback+=new System.Windows.Forms.GiveFeedbackEventHandler(this.trw_GiveFeedback);
			trw.QueryContinueDrag+=new System.Windows.Forms.QueryContinueDragEventHandler(this.trw_QueryContinueDrag);
			trw.DoubleClick+=new EventHandler(this.trw_DoubleClick);
			trw.Resize+=new EventHandler(trw_Resize);
			// The timer starts stopped; trw_MouseMove starts it once the left button is held over
			// a selected node.
			tmrdrag.Tick+=new EventHandler(tmrdrag_Tick);
			tmrdrag.Stop();

			if (trw.Nodes[0].Nodes.Count>0)
				trw.Nodes[0].Expand();
		}

		/// <summary>
		/// Owner-drawn rows depend on the control's size, so a resize forces a full repaint.
		/// </summary>
		private void trw_Resize(object sender, EventArgs e)
		{
			trw.Invalidate();
		}

		/// <summary>
		/// Paints one node in DISPLAY mode. The root draws only the display bitmap, outlined when
		/// selected. Every other node is drawn as a panel of character cells sized from the
		/// measured width of "O", one letter of DisplayStringFilled per cell, with an optional
		/// image and name to its right and a dark outline, plus a translucent overlay when
		/// selected.
		/// </summary>
		private void trw_DrawNode(object sender, System.Windows.Forms.DrawTreeNodeEventArgs e)
		{
			Rectangle Rect=e.Bounds;
			// Nodes that are only partly inside the client area are not drawn at all, which avoids
			// painting clipped rows.
			if (!this.trw.ClientRectangle.Contains(Rect))
				return;

			SolidBrush backbrush = new SolidBrush(Color.White);
			Pen Tpen=new Pen(Color.Black);
			// Clears the row one pixel larger than its bounds so nothing from an earlier paint of
			// this row remains.
			e.Graphics.FillRectangle(backbrush,Rect.X,Rect.Y,Rect.Width+1,Rect.Height+1);
			backbrush.Color=ForeColor;
			
			HMINode HMInode=(HMINode)e.Node.Tag;
			if (HMInode.Parent==null)
			{
				e.Graphics.DrawImage(imlNodeExt.Images[0],Rect.X+3,Rect.Y+1,imlNodeExt.Images[0].Width,imlNodeExt.Images[0].Height);
				//Evidenza del nodo Root
				if (e.Node.TreeView.SelectedNode==e.Node)
				{
					Tpen.Color=Color.Black;
					Tpen.Width=2;
					backbrush.Color=Color.FromArgb(150,230,230,230);
					e.Graphics.FillRectangle(backbrush,Rect.Location.X+3,Rect.Y,
						imlNodeExt.Images[0].Width,imlNodeExt.Images[0].Height+1);
					e.Graphics.DrawRectangle(Tpen,Rect.Location.X+3,Rect.Y,
						imlNodeExt.Images[0].Width,imlNodeExt.Images[0].Height+1);
				}
				return;
			}
			

			// DisplayStringFilled supplies the text; cells past its length are drawn empty, so a
			// short string leaves trailing blank cells.
			string text=HMInode.DisplayStringFilled();

			// Cell metrics come from the letter "O". Cells step sstring1.Width-2 pixels apart, so
			// when "O" measures 9 pixels and mcharacters is 20, the panel is 20*7 = 140 pixels
			// wide.
			SizeF sstring1=e.Graphics.MeasureString("O",this.Font);
			Rectangle txtrec;
			Rectangle txtreccnt;

			StringFormat sf=new StringFormat();
			sf.Alignment=StringAlignment.Center;
			sf.LineAlignment=StringAlignment.Center;

			// The parent's DisplayViewType picks the layout: ITEMLIST gives one 16-pixel row
			// placed 14 pixels down, while any other type gives a 29-pixel panel with two rows of
			// cells.
			HMINode.DisplayViewTypes vtype=HMINode.DisplayViewTypes.ITEMLIST;
			if (HMInode.Parent!=null)
			{
				vtype=HMInode.Parent.DisplayViewType;
				//Vista ad oggetti singoli
				if (HMInode.Parent.DisplayViewType==HMINode.DisplayViewTypes.ITEMLIST)
				{
					txtreccnt=new Rectangle(new Point(Rect.Location.X+5, Rect.Location.Y+30-16),new Size(mcharacters*((int)(sstring1.Width-2)),16));
				}
				else
					txtreccnt=new Rectangle(new Point(Rect.Location.X+5, Rect.Location.Y+1),new Size(mcharacters*((int)(sstring1.Width-2)),29));
			}
			else
				txtreccnt=new Rectangle(new Point(Rect.Location.X+5, Rect.Location.Y+14-(int) (sstring1.Height/2)),new Size(mcharacters*((int)(sstring1.Width-2)),16));
			
			// The panel background is filled first, and each cell is then painted over it.
			backbrush.Color=m_backColor;
			e.Graphics.FillRectangle(backbrush,txtreccnt);
			// The first cell starts one pixel inside the panel and is slightly smaller than the
			// glyph box, so a gap of panel colour separates the cells.
			txtrec=new Rectangle(new Point(Rect.Location.X+6, txtreccnt.Y+2),new Size((int)sstring1.Width-3,(int)sstring1.Height-1));
			
			// Walks up to 2*mcharacters cells. After cell mcharacters-1 the rectangle moves to the
			// start of a second row below the first; with 20 characters, cell 19 ends row one and
			// cell 20 begins row two.
			for (int i=0;i<mcharacters*2;i++)
			{
				backbrush.Color=m_charColor;

				e.Graphics.FillRectangle(backbrush,txtrec);
				if (i<text.Length)
				{
					backbrush.Color=m_textcolor;
					e.Graphics.DrawString(text[i].ToString(),Font,backbrush,txtrec,sf);
				}
				if (i!=mcharacters-1)
					txtrec.Offset((int)sstring1.Width-2,0);
				else if (i==mcharacters-1)
					txtrec=new Rectangle(new Point(Rect.Location.X+6, txtrec.Bottom+2),new Size((int)sstring1.Width-3,(int)sstring1.Height-1));

				// ITEMLIST panels stop after the first row, so only mcharacters cells are drawn,
				// 20 with the default width.
				if (vtype==HMINode.DisplayViewTypes.ITEMLIST)
					if (i>=mcharacters-1)
						break;
			}
			
			
			//Path name
			if (m_pathshow)
			{
				// The image is taken from iml at the node's ImageIndex, so that index must stay
				// valid for iml even though the tree itself has no image list in this mode.
				backbrush.Color=Color.Gray;
				e.Graphics.DrawImage(iml.Images[e.Node.ImageIndex], txtreccnt.Right + 15, txtreccnt.Top);
				string name = HMInode.Name;
				e.Graphics.DrawString(name, Font, backbrush , txtreccnt.Right + 15 + iml.Images[e.Node.ImageIndex].Width , txtreccnt.Top);
			}

			//Nodo Selezionato
			if (e.Node.TreeView.SelectedNode==e.Node)
			{
				Tpen.Width=2;
				Tpen.Color=Color.Black;
				e.Graphics.DrawRectangle(Tpen,txtreccnt);
				backbrush.Color=Color.FromArgb(150,230,230,230);
				e.Graphics.FillRectangle(backbrush,txtreccnt);
			}
			else
				e.Graphics.DrawRectangle(Tpen,txtreccnt);
			// Brush and pen are created on every paint and released here.
			backbrush.Dispose();
			Tpen.Dispose();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIModifyHMITree));
            this.lblUIModifyHMITree = new System.Windows.Forms.Label();
            this.panBottom = new RalroVio.Controls.TitleBar();
            this.btnOK = new RalroVio.Controls.exButton();
            this.btnCancel = new RalroVio.Controls.exButton();
            this.iml = new System.Windows.Forms.ImageList(this.components);
            this.m_mnu = new System.Windows.Forms.ContextMenu();
            this.imlMenu = new System.Windows.Forms.ImageList(this.components);
            this.tmrdrag = new System.Windows.Forms.Timer(this.components);
            this.imlNodeExt = new System.Windows.Forms.ImageList(this.components);
            this.tlb = new System.Windows.Forms.ToolStrip();
            this.btnShowPath = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.btnDownload = new System.Windows.Forms.ToolStripButton();
            this.btnExport = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.btnShowList = new System.Windows.Forms.ToolStripButton();
            this.btnShowTree = new System.Windows.Forms.ToolStripButton();
            this.splitter = new System.Windows.Forms.Splitter();
            this.panProperties = new System.Windows.Forms.Panel();
            this.tltProperties = new RalroVio.Controls.TitleBar();
            this.help = new System.Windows.Forms.HelpProvider();
            this.lst = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader7 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader5 = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderUM = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderE = new System.Windows.Forms.ColumnHeader();
            this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader6 = new System.Windows.Forms.ColumnHeader();
            this.trw = new PLCSketch.Controls.TreeViewExtended();
            this.panBottom.SuspendLayout();
            this.tlb.SuspendLayout();
            this.panProperties.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblUIModifyHMITree
            // 
            resources.ApplyResources(this.lblUIModifyHMITree, "lblUIModifyHMITree");
            this.lblUIModifyHMITree.Name = "lblUIModifyHMITree";
            this.help.SetShowHelp(this.lblUIModifyHMITree, ((bool)(resources.GetObject("lblUIModifyHMITree.ShowHelp"))));
            // 
            // panBottom
            // 
            this.panBottom.Angle = 45F;
            this.panBottom.Border = true;
            this.panBottom.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
            this.panBottom.Controls.Add(this.btnOK);
            this.panBottom.Controls.Add(this.btnCancel);
            resources.ApplyResources(this.panBottom, "panBottom");
            this.panBottom.EndColor = System.Drawing.SystemColors.ControlLightLight;
            this.panBottom.ForeColor = System.Drawing.Color.White;
            this.panBottom.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.panBottom.Name = "panBottom";
            this.help.SetShowHelp(this.panBottom, ((bool)(resources.GetObject("panBottom.ShowHelp"))));
            this.panBottom.StartColor = System.Drawing.SystemColors.ActiveBorder;
            this.panBottom.Title = null;
            this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Middle;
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
            this.btnCancel.Image = null;
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Radius = 8;
            this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
            this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // iml
            // 
            this.iml.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("iml.ImageStream")));
            this.iml.TransparentColor = System.Drawing.Color.Purple;
            this.iml.Images.SetKeyName(0, "groupfolder.png");
            this.iml.Images.SetKeyName(1, "tagana.png");
            this.iml.Images.SetKeyName(2, "tagdigi.png");
            this.iml.Images.SetKeyName(3, "tagclock.png");
            this.iml.Images.SetKeyName(4, "tagbuffer.png");
            this.iml.Images.SetKeyName(5, "");
            this.iml.Images.SetKeyName(6, "");
            this.iml.Images.SetKeyName(7, "");
            this.iml.Images.SetKeyName(8, "");
            this.iml.Images.SetKeyName(9, "");
            this.iml.Images.SetKeyName(10, "tagsdb.png");
            // 
            // imlMenu
            // 
            this.imlMenu.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imlMenu.ImageStream")));
            this.imlMenu.TransparentColor = System.Drawing.Color.Purple;
            this.imlMenu.Images.SetKeyName(0, "");
            this.imlMenu.Images.SetKeyName(1, "");
            // 
            // imlNodeExt
            // 
            this.imlNodeExt.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imlNodeExt.ImageStream")));
            this.imlNodeExt.TransparentColor = System.Drawing.Color.Purple;
            this.imlNodeExt.Images.SetKeyName(0, "displaypiccolo.bmp");
            // 
            // tlb
            // 
            this.tlb.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnShowPath,
            this.toolStripSeparator1,
            this.btnDownload,
            this.btnExport,
            this.toolStripSeparator2,
            this.btnShowList,
            this.btnShowTree});
            resources.ApplyResources(this.tlb, "tlb");
            this.tlb.Name = "tlb";
            this.help.SetShowHelp(this.tlb, ((bool)(resources.GetObject("tlb.ShowHelp"))));
            // 
            // btnShowPath
            // 
            this.btnShowPath.CheckOnClick = true;
            this.btnShowPath.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            resources.ApplyResources(this.btnShowPath, "btnShowPath");
            this.btnShowPath.Name = "btnShowPath";
            this.btnShowPath.Click += new System.EventHandler(this.btnShowPath_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            resources.ApplyResources(this.toolStripSeparator1, "toolStripSeparator1");
            // 
            // btnDownload
            // 
            this.btnDownload.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            resources.ApplyResources(this.btnDownload, "btnDownload");
            this.btnDownload.Name = "btnDownload";
            // 
            // btnExport
            // 
            this.btnExport.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            resources.ApplyResources(this.btnExport, "btnExport");
            this.btnExport.Name = "btnExport";
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            resources.ApplyResources(this.toolStripSeparator2, "toolStripSeparator2");
            // 
            // btnShowList
            // 
            this.btnShowList.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            resources.ApplyResources(this.btnShowList, "btnShowList");
            this.btnShowList.Name = "btnShowList";
            this.btnShowList.Click += new System.EventHandler(this.btnShowList_Click);
            // 
            // btnShowTree
            // 
            this.btnShowTree.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            resources.ApplyResources(this.btnShowTree, "btnShowTree");
            this.btnShowTree.Name = "btnShowTree";
            this.btnShowTree.Click += new System.EventHandler(this.btnShowTree_Click);
            // 
            // splitter
            // 
            this.splitter.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            resources.ApplyResources(this.splitter, "splitter");
            this.splitter.Name = "splitter";
            this.help.SetShowHelp(this.splitter, ((bool)(resources.GetObject("splitter.ShowHelp"))));
            this.splitter.TabStop = false;
            // 
            // panProperties
            // 
            this.panProperties.Controls.Add(this.tltProperties);
            resources.ApplyResources(this.panProperties, "panProperties");
            this.panProperties.Name = "panProperties";
            this.help.SetShowHelp(this.panProperties, ((bool)(resources.GetObject("panProperties.ShowHelp"))));
            // 
            // tltProperties
            // 
            this.tltProperties.Angle = 45F;
            this.tltProperties.Border = true;
            this.tltProperties.BorderColor = System.Drawing.Color.Empty;
            resources.ApplyResources(this.tltProperties, "tltProperties");
            this.tltProperties.EndColor = System.Drawing.Color.LightBlue;
            this.tltProperties.ForeColor = System.Drawing.Color.White;
            this.tltProperties.HTextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            this.tltProperties.Name = "tltProperties";
            this.help.SetShowHelp(this.tltProperties, ((bool)(resources.GetObject("tltProperties.ShowHelp"))));
            this.tltProperties.StartColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(192)))));
            this.tltProperties.Title = "Proprietà Pannello Operatore";
            this.tltProperties.VTextAlign = RalroVio.Controls.VerticalAlignment.Middle;
            // 
            // help
            // 
            resources.ApplyResources(this.help, "help");
            // 
            // lst
            // 
            resources.ApplyResources(this.lst, "lst");
            this.lst.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2,
            this.columnHeader7,
            this.columnHeader4,
            this.columnHeader5,
            this.columnHeaderUM,
            this.columnHeaderE,
            this.columnHeader3,
            this.columnHeader6});
            this.lst.FullRowSelect = true;
            this.lst.GridLines = true;
            this.lst.HideSelection = false;
            this.lst.Name = "lst";
            this.help.SetShowHelp(this.lst, ((bool)(resources.GetObject("lst.ShowHelp"))));
            this.lst.SmallImageList = this.iml;
            this.lst.UseCompatibleStateImageBehavior = false;
            this.lst.View = System.Windows.Forms.View.Details;
            this.lst.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.lst_ColumnClick);
            // 
            // columnHeader1
            // 
            resources.ApplyResources(this.columnHeader1, "columnHeader1");
            // 
            // columnHeader2
            // 
            resources.ApplyResources(this.columnHeader2, "columnHeader2");
            // 
            // columnHeader7
            // 
            resources.ApplyResources(this.columnHeader7, "columnHeader7");
            // 
            // columnHeader4
            // 
            resources.ApplyResources(this.columnHeader4, "columnHeader4");
            // 
            // columnHeader5
            // 
            resources.ApplyResources(this.columnHeader5, "columnHeader5");
            // 
            // columnHeaderUM
            // 
            resources.ApplyResources(this.columnHeaderUM, "columnHeaderUM");
            // 
            // columnHeaderE
            // 
            resources.ApplyResources(this.columnHeaderE, "columnHeaderE");
            // 
            // columnHeader3
            // 
            resources.ApplyResources(this.columnHeader3, "columnHeader3");
            // 
            // columnHeader6
            // 
            resources.ApplyResources(this.columnHeader6, "columnHeader6");
            // 
            // trw
            // 
            this.trw.AllowDrop = true;
            this.trw.CheckBoxes = true;
            resources.ApplyResources(this.trw, "trw");
            this.trw.HideSelection = false;
            this.trw.ImageList = this.iml;
            this.trw.ItemHeight = 16;
            this.trw.Name = "trw";
            this.trw.PathSeparator = ".";
            this.help.SetShowHelp(this.trw, ((bool)(resources.GetObject("trw.ShowHelp"))));
            // 
            // UIModifyHMITree
            // 
            resources.ApplyResources(this, "$this");
            this.BackColor = System.Drawing.SystemColors.Window;
            this.Controls.Add(this.lblUIModifyHMITree);
            this.Controls.Add(this.panProperties);
            this.Controls.Add(this.splitter);
            this.Controls.Add(this.trw);
            this.Controls.Add(this.tlb);
            this.Controls.Add(this.panBottom);
            this.Controls.Add(this.lst);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UIModifyHMITree";
            this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
            this.panBottom.ResumeLayout(false);
            this.tlb.ResumeLayout(false);
            this.tlb.PerformLayout();
            this.panProperties.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion
		/// <summary>
		/// Builds the single context menu once. The order is delete, copy and paste; add group,
		/// analog and digital tag; import and export of a group file; then substitute, offset
		/// substitute and properties, with "-" items as separators. trw_MouseDown enables or
		/// disables items each time it shows the menu.
		/// </summary>
		private void CreateProjectMenu()
		{
			Color backleft=Color.FromArgb(230,230,230);
			Color backright=Color.White;

			m_mnuDelete=new GraphicMenuItem(App.Resources.GetString("MENU_HMITREE_DELETE"),imlMenu.Images[(int)MenuImages.Image_Delete],SystemInformation.MenuFont);
			m_mnuDelete.BackgroudColorLeft=backleft;
			m_mnuDelete.BackgroudColorRight=backright;
			m_mnuDelete.Click+=new EventHandler(m_mnuDelete_Click);
			m_mnu.MenuItems.Add(m_mnuDelete);

			m_mnuCopy=new GraphicMenuItem(App.Resources.GetString("MENU_HMITREE_COPY"),imlMenu.Images[(int)MenuImages.Image_Copy],SystemInformation.MenuFont);
			m_mnuCopy.BackgroudColorLeft=backleft;
			m_mnuCopy.BackgroudColorRight=backright;
			m_mnuCopy.Click+=new EventHandler(m_mnuCopy_Click);
			m_mnu.MenuItems.Add(m_mnuCopy);

			m_mnuPaste=new GraphicMenuItem(App.Resources.GetString("MENU_HMITREE_PASTE"),null,SystemInformation.MenuFont);
			m_mnuPaste.BackgroudColorLeft=backleft;
			m_mnuPaste.BackgroudColorRight=backright;
			m_mnuPaste.Click+=new EventHandler(m_mnuPaste_Click);
			m_mnu.MenuItems.Add(m_mnuPaste);
			
			// A GraphicMenuItem with the text "-" serves as a separator but still gets the same
			// two background colours as the other items.
			GraphicMenuItem m = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
			m.BackgroudColorLeft = backleft; m.BackgroudColorRight = backright;
			m_mnu.MenuItems.Add(m);

			m_mnuAddGroup=new GraphicMenuItem(App.Resources.GetString("MENU_HMITREE_ADDGROUP"),null,SystemInformation.MenuFont);
			m_mnuAddGroup.BackgroudColorLeft=backleft;
			m_mnuAddGroup.BackgroudColorRight=backright;
			m_mnuAddGroup.Click+=new EventHandler(m_mnuAddGroup_Click);
			m_mnu.MenuItems.Add(m_mnuAddGroup);

			m_mnuAddAnalogTag=new GraphicMenuItem(App.Resources.GetString("MENU_HMITREE_ADDANALOGTAG"),null,SystemInformation.MenuFont);
			m_mnuAddAnalogTag.BackgroudColorLeft=backleft;
			m_mnuAddAnalogTag.BackgroudColorRight=backright;
			m_mnuAddAnalogTag.Click+=new EventHandler(m_mnuAddAnalogTag_Click);
			m_mnu.MenuItems.Add(m_mnuAddAnalogTag);

			m_mnuAddDigitalTag=new GraphicMenuItem(App.Resources.GetString("MENU_HMITREE_ADDDIGITALTAG"),null,SystemInformation.MenuFont);
			m_mnuAddDigitalTag.BackgroudColorLeft=backleft;
			m_mnuAddDigitalTag.BackgroudColorRight=backright;
			m_mnuAddDigitalTag.Click+=new EventHandler(m_mnuAddDigitalTag_Click);
			m_mnu.MenuItems.Add(m_mnuAddDigitalTag);
			
			m = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
			m.BackgroudColorLeft = backleft; m.BackgroudColorRight = backright;
			m_mnu.MenuItems.Add(m);
			
			//import and export HMI Part
			m_mnuHMIAddFromFile = new GraphicMenuItem(PLCSketch.Resources.ResStrings.MENU_HMI_ADDFROMFILE,null,SystemInformation.MenuFont);
			m_mnuHMIAddFromFile.BackgroudColorLeft=backleft;
			m_mnuHMIAddFromFile.BackgroudColorRight=backright;
			m_mnuHMIAddFromFile.Click+=new EventHandler(m_mnuHMIAddFromFile_Click);
			m_mnu.MenuItems.Add(this.m_mnuHMIAddFromFile);
			//
			m_mnuHMISaveToFile = new GraphicMenuItem(PLCSketch.Resources.ResStrings.MENU_HMI_SAVETOFILE,null,SystemInformation.MenuFont);
			m_mnuHMISaveToFile.BackgroudColorLeft=backleft;
			m_mnuHMISaveToFile.BackgroudColorRight=backright;
			m_mnuHMISaveToFile.Click+=new EventHandler(m_mnuHMISaveToFile_Click);
			m_mnu.MenuItems.Add(this.m_mnuHMISaveToFile);

			m = new GraphicMenuItem("-", null, SystemInformation.MenuFont);
			m.BackgroudColorLeft = backleft; m.BackgroudColorRight = backright;
			m_mnu.MenuItems.Add(m);

			//additional command, Substitute and offset substitute
			m_mnuSubstitute=new GraphicMenuItem(App.Resources.GetString("MENU_HMITREE_SUBSTITUTE"),null,SystemInformation.MenuFont);
			m_mnuSubstitute.BackgroudColorLeft=backleft;
			m_mnuSubstitute.BackgroudColorRight=backright;
			m_mnuSubstitute.Click+=new EventHandler(m_mnuSubstitute_Click);
			m_mnu.MenuItems.Add(m_mnuSubstitute);

			m_mnuOffsetSubstitute=new GraphicMenuItem(App.Resources.GetString("MENU_HMITREE_OFFSETSUBSTITUTE"),null,SystemInformation.MenuFont);
			m_mnuOffsetSubstitute.BackgroudColorLeft=backleft;
			m_mnuOffsetSubstitute.BackgroudColorRight=backright;
			m_mnuOffsetSubstitute.Click+=new EventHandler(m_mnuOffset_Click);
			m_mnu.MenuItems.Add(m_mnuOffsetSubstitute);

			m_mnuProperties=new GraphicMenuItem(App.Resources.GetString("MENU_HMITREE_PROPERTIES"),null,SystemInformation.MenuFont);
			m_mnuProperties.BackgroudColorLeft=backleft;
			m_mnuProperties.BackgroudColorRight=backright;
			m_mnuProperties.Click+=new EventHandler(m_mnuProperties_Click);
			m_mnu.MenuItems.Add(m_mnuProperties);
		}

		/// <summary>
		/// Imports a serialized HMI under the selected group. When CheckIfOneCode returns true, a
		/// wizard asks for a code range. A single code updates one imported root, while a range
		/// produces one clone per code. Otherwise the loaded root is added as it is. Each new node
		/// is added to the group model and then to the tree, so both stay in step.
		/// </summary>
		private void m_mnuHMIAddFromFile_Click(object sender, EventArgs e)
		{
			if (this.trw.SelectedNode!=null)
			{
				if (this.trw.SelectedNode.Tag is HMINodeGroup)
				{
					// The dialog opens in the Devices folder under the application's start-up
					// path.
					OpenFileDialog ofd=new OpenFileDialog();
					ofd.Title = App.Resources.GetString("STRING_IMPORTDBLIBRARY");
					ofd.Filter=App.Resources.GetString("STRING_DBFILTER");
					ofd.InitialDirectory = System.Windows.Forms.Application.StartupPath + @"\Devices";
					if (ofd.ShowDialog(this)==DialogResult.OK)
					{
						System.IO.FileStream s=null;
						try
						{
							s=new System.IO.FileStream(ofd.FileName, System.IO.FileMode.OpenOrCreate , System.IO.FileAccess.Read);
							LorleLor.Serialization.BinarySerializer b=new LorleLor.Serialization.BinarySerializer();
							// The "as" cast yields null for a file that holds another type; the
							// resulting exception reaches the catch below and is shown in a
							// message box.
							HMI loaded=b.Deserialize(s) as HMI;
                            //Controllo la struttura dell'HMI da importare: se l'HMI ha un solo nodo, mi chiedo il codice e lo aggiorno, 
                            // se ha un codice inferiore devo chiedere un range e creare tanti nodi per ogni codice del range
                            System.Collections.Generic.List<int> CodesL = new System.Collections.Generic.List<int>();
                            if (loaded.Root.CheckIfOneCode(ref CodesL))
                            {
                                UIExternalHMIWizard hmiwizard = new UIExternalHMIWizard(true);
                                if (hmiwizard.ShowDialog() == DialogResult.OK)
                                {
                                    // OPC_DATABASETELE imports are relabelled THIRD_PART before
                                    // their nodes are merged.
                                    if (loaded.ExportType==HMI.ExportTypes.OPC_DATABASETELE)
                                        loaded.ExportType=HMI.ExportTypes.THIRD_PART;
                                       
                                    //One node consider single element
                                    if (hmiwizard.CodeH == hmiwizard.CodeL)
                                    {
                                        // With equal low and high codes, the loaded root itself is
                                        // added after ChangeNodeCode(1, CodeL).
                                        ArrayList newlist = new ArrayList();
                                        loaded.Root.ChangeNodeCode(1, hmiwizard.CodeL);
                                        newlist.Add(loaded.Root);
                                        HMINodeGroup group = (HMINodeGroup)this.trw.SelectedNode.Tag;
                                        foreach (HMINode node in newlist)
                                        {
                                            group.AddNode(node);
                                        }
                                        FillTree(trw.SelectedNode.Nodes, newlist, -1);
                                    }
                                    //More node consider array to create 
                                    else
                                    {
                                        ArrayList newlist = new ArrayList();
                                        // Each code in the inclusive range gets its own clone of
                                        // the loaded root, named from the code in two-digit hex.
                                        // For example, code 10 gives "Dev_0AH", and a range of 3
                                        // to 5 adds three groups.
                                        for (int i = hmiwizard.CodeL; i <= hmiwizard.CodeH; i++)
                                        {
                                            HMINodeGroup newroot = loaded.Root.Clone() as HMINodeGroup;
                                            newroot.ChangeNodeCode(1, i);
                                            //Set group name
                                            newroot.Name = string.Format("Dev_{0:X2}H", i);
                                            newlist.Add(newroot);
                                        }
                                        HMINodeGroup group = (HMINodeGroup)this.trw.SelectedNode.Tag;
                                        foreach (HMINode node in newlist)
                                        {
                                            group.AddNode(node);
                                        }
                                        FillTree(trw.SelectedNode.Nodes, newlist, -1);
                                    }
                                }
                            }
                            //Normal copy 
                            else
                            {
                                // Files that fail CheckIfOneCode are added without asking for a
                                // code.
                                ArrayList newlist = new ArrayList();
                                newlist.Add(loaded.Root);
                                HMINodeGroup group = (HMINodeGroup)this.trw.SelectedNode.Tag;
                                foreach (HMINode node in newlist)
                                {
                                    group.AddNode(node);
                                }
                                FillTree(trw.SelectedNode.Nodes, newlist, -1);                                
                            }
						}
						catch(Exception ex)
						{
							// Any failure while reading, deserializing or merging is shown with
							// the import title, and the stream is closed in finally.
							MessageBox.Show(this,ex.Message,App.Resources.GetString("STRING_IMPORTDBLIBRARY"),MessageBoxButtons.OK,MessageBoxIcon.Error);
						}
						finally
						{
							if (s!=null)
								s.Close();
						}
					}
				}
			}
		}

		/// <summary>
		/// Writes the selected group to a file as a standalone HMI. The current HMI is cloned to
		/// keep its settings, then its name and root are replaced by the group's name and a clone
		/// of the group. ChangeNodeCodeIfOne(1) is applied to that copy so the tree being edited is
		/// left unchanged.
		/// </summary>
		private void m_mnuHMISaveToFile_Click(object sender, EventArgs e)
		{
			if (this.trw.SelectedNode!=null)
			{
				if (this.trw.SelectedNode.Tag is HMINodeGroup)
				{
					SaveFileDialog sfd=new SaveFileDialog();
					sfd.Title = App.Resources.GetString("STRING_EXPORTDBLIBRARY");
					sfd.InitialDirectory = System.Windows.Forms.Application.StartupPath + @"\Devices";
					sfd.Filter=App.Resources.GetString("STRING_DBFILTER");
					sfd.FileName="";
					if (sfd.ShowDialog(this)==DialogResult.OK)
					{
						//Creo l'HMI da salvare come una copia dell'HMI da cui esporto il pezzo
						HMI toexport = this.HMI.Clone() as HMI;
						toexport.Name = (this.trw.SelectedNode.Tag as HMINodeGroup).Name;
						toexport.Root = (this.trw.SelectedNode.Tag as HMINodeGroup).Clone() as HMINodeGroup;
                        toexport.Root.ChangeNodeCodeIfOne(1);
						System.IO.FileStream s=null;
						try
						{
							s=new System.IO.FileStream(sfd.FileName, System.IO.FileMode.Create , System.IO.FileAccess.Write);
							LorleLor.Serialization.BinarySerializer b=new LorleLor.Serialization.BinarySerializer();
							b.Serialize(s,toexport);
                            
						}
						catch{}
						finally
						{
							if (s!=null)
								s.Close();
						}
					}
				}
			}
		}

		/// <summary>
		/// The single point where tree labels and the list's first column get their text from a
		/// node.
		/// </summary>
		private string NameToShow(HMINode node)
		{
			return node.ShowText;
		}

		//Fill global tree
		private void FillTree(TreeNodeCollection nodes,System.Collections.ArrayList subnodes,int insertindex)
		{
			// Creates one TreeNode per model node and recurses into groups. With an insertindex of
			// -1 nodes are appended. Otherwise each node is inserted at that same index, so if
			// several were passed they would end up in reverse order. Tag links the view node back
			// to the model, and Checked mirrors Export.
			foreach (HMINode node in subnodes)
			{
				TreeNode tn=new TreeNode(NameToShow(node),(int)node.NodeType,(int)node.NodeType);
				if (insertindex==-1)
					nodes.Add(tn);
				else
					nodes.Insert(insertindex,tn);

				// Tag is set after the node joins the collection but before any event that reads
				// it, because the check and drag handlers cast Tag to HMINode.
				tn.Tag=node;
				tn.Checked=node.Export;
				// Groups take the aggregate image when their DisplayViewType is AGGREGATION and
				// the plain group image otherwise. Leaf types keep the image from NodeType unless
				// one of the checks below overrides it.
				if (node is HMINodeGroup)
				{
					if (((HMINodeGroup)node).DisplayViewType==HMINode.DisplayViewTypes.AGGREGATION)
					{
						tn.ImageIndex=(int)TreeImages.IMAGE_GROUPAGGREGATE;
						tn.SelectedImageIndex=tn.ImageIndex;
					}
					else
					{
						tn.ImageIndex=(int)TreeImages.IMAGE_GROUP;
						tn.SelectedImageIndex=tn.ImageIndex;
					}
					FillTree(tn.Nodes,((HMINodeGroup)node).Nodes,-1);
				}
				else if (node is HMIDigitalNode)
				{
					tn.ImageIndex=(int)TreeImages.IMAGE_DIGITAL;
					tn.SelectedImageIndex=tn.ImageIndex;
				}
				else if (node is HMIAnalogNode)
				{
					tn.ImageIndex=(int)TreeImages.IMAGE_ANALOG;
					tn.SelectedImageIndex=tn.ImageIndex;
				}
				else if (node is HMIClockNode)
				{
					tn.ImageIndex=(int)TreeImages.IMAGE_CLOCK;
					tn.SelectedImageIndex=tn.ImageIndex;
				}
				else if (node is HMIBufferNode)
				{
					tn.ImageIndex=(int)TreeImages.IMAGE_SPECIAL;
					tn.SelectedImageIndex=tn.ImageIndex;
				}
			}
		}
		
		//Fill flat tree
		private void FillList(System.Collections.ArrayList col,string rootpath)
		{
			// Flattens the model into lst and FlatList. Groups add no row; they recurse with their
			// own path, built with a backslash separator. Leaves get nine sub-items in the order
			// the columns were added: name, remark, code, address, type, unit, formula, path and
			// protocol. Top-level leaves get an empty path.
			foreach (HMINode node in col)
			{
				if (node is HMINodeGroup)
				{
					FillList(((HMINodeGroup)node).Nodes,node.PathName("\\"));
				}
				else
				{
					
					// Leaves are treated as HMIBaseNode for their code, address, type, bit and
					// length.
					HMIBaseNode HMIbn = node as HMIBaseNode;
					// Sub-items are created by index, not in order, because several of them depend
					// on the node type worked out below.
					ListViewItem.ListViewSubItem[] subitems =
						new System.Windows.Forms.ListViewItem.ListViewSubItem[9];
					
					subitems[0]= new System.Windows.Forms.ListViewItem.ListViewSubItem();
					subitems[0].Text=NameToShow(node);
					subitems[1]= new System.Windows.Forms.ListViewItem.ListViewSubItem();
					subitems[1].Text = node.Remark;
					subitems[4]= new System.Windows.Forms.ListViewItem.ListViewSubItem();
					// Only the low four bits of the type select the entry in Pin.TypeStrings.
					subitems[4].Text = RalroVio.Controls.Pin.TypeStrings[(int) HMIbn.Type & 0x0F];
					subitems[7]= new System.Windows.Forms.ListViewItem.ListViewSubItem();
					subitems[7].Text= rootpath;
					subitems[8]=new System.Windows.Forms.ListViewItem.ListViewSubItem();
					subitems[8].Text = this.ConvertProtocol(node.Protocol);	
					//Get code int and string CL\REAL   
					string modicon="";
					string intcode="";
                    int index = 0;
					string UM="";
					string formula="";

					intcode=HMIbn.Code.ToString();;
					// For these four protocols the address is shown as eight hex digits with "H",
					// and digital tags add ":" and the bit. For example, address 0x1A2B, bit 3
					// gives "00001A2BH:3".
					if (node.Protocol == HMINode.Protocols.DRIVER_EZ80 ||
						node.Protocol == HMINode.Protocols.DRIVER_EZ80PLUS ||
                        node.Protocol == HMINode.Protocols.DRIVER_SELRIVOOVERIP ||
                        node.Protocol == HMINode.Protocols.DRIVER_SELRIVOOVERSERIAL)
					{
						modicon=string.Format("{0:X8}H",HMIbn.Address);
						////Se  digitale indico anche il bit
						if (node is HMIDigitalNode)
						{
							modicon+=":"+HMIbn.Bit.ToString();
						}
					}
					else
					{
						// Other protocols map the address range to a prefix and an offset. For
						// example, 400017 becomes "HR:17" and 100005 becomes "DI:5". An address
						// outside all four ranges, such as 65536, leaves the cell empty.
						if (HMIbn.Address>400000 && HMIbn.Address <=465535)
						    modicon=string.Format("HR:{0}",HMIbn.Address-400000);
					    else if (HMIbn.Address>300000 && HMIbn.Address <=365535)
						    modicon=string.Format("IR:{0}",HMIbn.Address-300000);
					    else if (HMIbn.Address>100000 && HMIbn.Address <=165535)
						modicon=string.Format("DI:{0}",HMIbn.Address-100000);
					    else if (HMIbn.Address>0 && HMIbn.Address <=65535)
						    modicon=string.Format("CL:{0}",HMIbn.Address);
					}
					// The list image index comes from the node type. Digital tags show both state
					// texts joined by a backslash as their unit, and analog tags add EU and
					// formula.
					if (node is HMIDigitalNode)
					{
						index = (int) TreeImages.IMAGE_DIGITAL;
						UM = (node as HMIDigitalNode).ZeroText + "\\" + (node as HMIDigitalNode).OneText ;
					}
					else if (node is HMIAnalogNode)
					{
						index = (int) TreeImages.IMAGE_ANALOG;
						UM = (node as HMIAnalogNode).EU;
						formula = (node as HMIAnalogNode).Formula;
					}
					else if (node is HMIClockNode)
					{
						index = (int) TreeImages.IMAGE_CLOCK;
					}
					else if (node is HMIBufferNode)
					{
						index = (int) TreeImages.IMAGE_SPECIAL;
						// Buffers replace the plain type text with "Buffer", the type and the
						// length in brackets, for example "Buffer " + type + "[8]".
						subitems[4].Text = "Buffer "+RalroVio.Controls.Pin.TypeStrings[(int) HMIbn.Type & 0x0F] + "[" + HMIbn.Len.ToString() + "]";
					}

					

					subitems[2]= new System.Windows.Forms.ListViewItem.ListViewSubItem();
					subitems[2].Text=intcode;
					subitems[3]= new System.Windows.Forms.ListViewItem.ListViewSubItem();
					subitems[3].Text=modicon;
					subitems[5]= new System.Windows.Forms.ListViewItem.ListViewSubItem();
					subitems[5].Text=UM;
					subitems[6]= new System.Windows.Forms.ListViewItem.ListViewSubItem();
					subitems[6].Text=formula;

					// A row and its node are added together, so FlatList stays in insertion order.
					// Sorting the ListView later reorders only lst.
					ListViewItem lv=new ListViewItem(subitems,index);
					this.lst.Items.Add(lv);
					this.FlatList.Add(node);
				}
			}
		}

		/// <summary>
		/// Maps a protocol to its display string and falls back to "Sconosciuto" for any protocol
		/// not listed.
		/// </summary>
		private string ConvertProtocol(HMINode.Protocols protocol)
		{
			if (protocol==HMINode.Protocols.DRIVER_MODBUSRTU)
				return PLCSketch.Resources.ResStrings.STRING_PROTOCOL_MODBUSRTU;
			else if (protocol==HMINode.Protocols.DRIVER_IPIC)
				return PLCSketch.Resources.ResStrings.STRING_PROTOCOL_IPIC;
			else if (protocol==HMINode.Protocols.DRIVER_EZ80)
				return PLCSketch.Resources.ResStrings.STRING_PROTOCOL_EZ80PLUS;
			else if (protocol==HMINode.Protocols.DRIVER_EZ80PLUS)
				return PLCSketch.Resources.ResStrings.STRING_PROTOCOL_EZ80PLUS;
			else if (protocol==HMINode.Protocols.DRIVER_MODBUSRTU)
				return PLCSketch.Resources.ResStrings.STRING_PROTOCOL_MODBUSRTU;
			else if (protocol==HMINode.Protocols.DRIVER_MODBUSTCP)
				return PLCSketch.Resources.ResStrings.STRING_PROTOCOL_MODBUSTCP;
            else if (protocol == HMINode.Protocols.DRIVER_SELRIVOOVERIP)
                return PLCSketch.Resources.ResStrings.STRING_PROTOCOL_SELRIVOOVERIP;
            else if (protocol == HMINode.Protocols.DRIVER_SELRIVOOVERSERIAL)
                return PLCSketch.Resources.ResStrings.STRING_PROTOCOL_SELRIVOOVERSERIAL;

			return "Sconosciuto";
		}

		//Update Check of all Export Flag
		private void trw_AfterCheck(object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
			// The handler detaches itself while it propagates, because setting Checked on other
			// nodes inside CheckAll would raise AfterCheck again for each of them. It reattaches
			// at the end.
			this.trw.AfterCheck -= new System.Windows.Forms.TreeViewEventHandler (trw_AfterCheck);

			CheckAll(e.Node,e.Node.Checked);
			CheckAllParents(e.Node,e.Node.Checked);
			
			this.trw.AfterCheck += new System.Windows.Forms.TreeViewEventHandler (trw_AfterCheck);
		}

		//Update Check of all subtree Export Flag
		private void CheckAll(TreeNode parentNode, bool status)
		{
			
			// Sets Checked and Export on the node and, through the recursion, on every descendant,
			// so unchecking a group excludes its whole subtree.
			parentNode.Checked=status;
			((HMINode) parentNode.Tag).Export=status;
			foreach (TreeNode node in parentNode.Nodes)
			{
				CheckAll(node,status);
				//Propaga Alto e basso
				node.Checked=status;
				((HMINode) node.Tag).Export=status;

			}
		}
		//Update Check of all parent tree Export Flag
		private void CheckAllParents(TreeNode parentNode, bool status)
		{
			//Setta il parent a Export se tutti i figli sono Exporta
			if (parentNode.Parent!=null & status==true)
			{
				// Only runs when checking: each ancestor up to the root is set to checked and
				// exported, even if only one child is checked. Unchecking a node leaves its
				// ancestors unchanged.
				parentNode.Parent.Checked=status;
				((HMINode) parentNode.Parent.Tag).Export=status;
				//ciclo finchè posso
				CheckAllParents(parentNode.Parent,status);
			}
		}
		

		private void btnWizard_Click(object sender, System.EventArgs e)
		{
			HMI newhmi = new HMI();
			UIHMIWizard wizard=new UIHMIWizard(ref newhmi, m_project );
			if 	(wizard.ShowDialog()==DialogResult.OK)
			{
				// The wizard's HMI is merged into the working copy, and the tree is then rebuilt
				// from the merged root's children.
				this.HMI.Merge(newhmi);
				//Svuoto il tree
				trw.Nodes.Clear();
				FillTree(trw.Nodes,HMI.Root.Nodes,-1);
			}
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			DialogResult=DialogResult.OK;
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			DialogResult=DialogResult.Cancel;
		}
		
		/// <summary>
		/// Writes a CSV row for each leaf in FlatList. If the list view has never been filled,
		/// FlatList is filled here first; if it has, its current content is reused as it is.
		/// </summary>
		private void btnExport_Click(object sender,EventArgs e)
		{
			//I have to fill the list before exporting
			if (this.FlatList.Count==0)
				FillList(this.HMI.Root.Nodes,"");

			if (this.FlatList.Count > 0)
			{
				try
				{
					// OpenFile creates or overwrites the chosen file. The using blocks close it
					// even if a write throws, and the catch then reports the failure.
					SaveFileDialog fileDialog = new SaveFileDialog();
					fileDialog.DefaultExt = "csv";
					fileDialog.Filter = "CSV Files (*.csv)|*.csv";
					fileDialog.FilterIndex = 1;
					if ( fileDialog.ShowDialog() == DialogResult.OK )
					{
						using ( System.IO.Stream file = fileDialog.OpenFile() )
						{
							using ( System.IO.StreamWriter stream = new System.IO.StreamWriter( file ) )
							{
								foreach (HMINode node in this.FlatList)
								{
									// The address ranges do not overlap, so at most one prefix
									// applies. For example, 300005 gives "IR5", 12 gives "CS12"
									// and 165535 gives "IS65535"; any other address leaves the
									// address empty.
									string address = "";
									string type = "";
									//Holding register
									if (((HMIBaseNode) node).Address >400000 
										&& ((HMIBaseNode) node).Address <=465535)
										address= string.Format("HR{0}",((HMIBaseNode) node).Address-400000);

									//Input Register
									if (((HMIBaseNode) node).Address >300000 && ((HMIBaseNode) node).Address <=365535)
										address= string.Format("IR{0}",((HMIBaseNode) node).Address-300000);
								
									//Clean
									if (((HMIBaseNode) node).Address >0 && ((HMIBaseNode) node).Address <=65535)
										address= string.Format("CS{0}",((HMIBaseNode) node).Address);

									//Input Status
									if (((HMIBaseNode) node).Address >100000 && ((HMIBaseNode) node).Address <=165535)
										address= string.Format("IS{0}",((HMIBaseNode) node).Address-100000);

									// WORD and INT16 both export as "WORD" and BIT as "BOOL".
									// Other types leave type empty.
									if (((HMIBaseNode) node).Type == Pin.Types.WORD)
										type = "WORD" ;
									if (((HMIBaseNode) node).Type == Pin.Types.INT16)
										type = "WORD" ;
									if (((HMIBaseNode) node).Type == Pin.Types.BIT)
										type = "BOOL" ;

									// Rows need both an address and a type. The name is the node
									// path joined with "_", and the comment column is left empty.
									if (address != "" & type !="")
									{
										//var_name,address,data_type,description,comment
										stream.WriteLine( node.PathName("_") + "," + address + "," + type + "," + node.Remark + ",");  
									}
								}

								stream.Close();
							}
							file.Close();
						}					
						MessageBox.Show(this,"Esportazione avvenuta con successo","Esporta",MessageBoxButtons.OK,MessageBoxIcon.Information);
					}
				}
				catch
				{
					MessageBox.Show(this,"Errore di esportazione","Esporta",MessageBoxButtons.OK,MessageBoxIcon.Error);
				}
			}
		}

		/// <summary>
		/// Adds an analog tag named "New". When a group is selected, the tag goes inside it; when a
		/// leaf is selected, the tag is added to the leaf's parent model node and appended to the
		/// parent's tree nodes. The model is always updated before FillTree so the tree mirrors the
		/// model.
		/// </summary>
		private void m_mnuAddAnalogTag_Click(object sender, EventArgs e)
		{
			ArrayList newlist=new ArrayList();
			// With nothing selected, the tag is added as a top-level tree node only, with no model
			// parent.
			if (trw.SelectedNode==null)
			{
				HMIAnalogNode an=new HMIAnalogNode();
				newlist.Add(new HMIAnalogNode("New"));
				FillTree(trw.Nodes,newlist,-1);
				return;
			}
			//If selected an sibling a group
			HMIAnalogNode tn=new HMIAnalogNode();
			newlist.Add(new HMIAnalogNode("New"));
			if (trw.SelectedNode.Tag is HMINodeGroup)
			{
				//Se ho i figli copio le property dagli altri figli
				//altrimenti imposto valori di default
				if (((HMINodeGroup)trw.SelectedNode.Tag).Nodes.Count>0)
					tn.DisplayViewType=((HMINodeGroup)trw.SelectedNode.Tag).DisplayViewType;
				else
					tn.DisplayViewType=HMINode.DisplayViewTypes.ITEMLIST;

				tn.DisplayString="New";
				tn.Export=true;
			
				foreach (HMINode node in newlist)
				{
					((HMINodeGroup)trw.SelectedNode.Tag).AddNode(node);
				}
				FillTree(trw.SelectedNode.Nodes,newlist,-1);
				trw.SelectedNode.Expand();
			}
			else
			{//If selected node an HMINODE(BASE CLASS) add to parent
				// Leaves cannot hold children, so a tag added with a leaf selected goes to the end
				// of that leaf's group.
				foreach (HMINode node in newlist)
					((HMINode)trw.SelectedNode.Tag).Parent.AddNode(node);
				FillTree(trw.SelectedNode.Parent.Nodes,newlist,-1);
				trw.SelectedNode.Expand();
			}
		}

		/// <summary>
		/// Same flow as the analog tag command, creating an HMIDigitalNode named "New".
		/// </summary>
		private void m_mnuAddDigitalTag_Click(object sender, EventArgs e)
		{
			ArrayList newlist=new ArrayList();
			if (trw.SelectedNode==null)
			{
				HMIDigitalNode an=new HMIDigitalNode();
				newlist.Add(new HMIDigitalNode("New"));
				FillTree(trw.Nodes,newlist,-1);
				return;
			}
			//If selected an sibling a group
			HMIDigitalNode tn=new HMIDigitalNode();
			newlist.Add(new HMIDigitalNode("New"));
			if (trw.SelectedNode.Tag is HMINodeGroup)
			{
				//Se ho i figli copio le property dagli altri figli
				//altrimenti imposto valori di default
				if (((HMINodeGroup)trw.SelectedNode.Tag).Nodes.Count>0)
					tn.DisplayViewType=((HMINodeGroup)trw.SelectedNode.Tag).DisplayViewType;
				else
					tn.DisplayViewType=HMINode.DisplayViewTypes.ITEMLIST;

				tn.DisplayString="New";
				tn.Export=true;
				
				foreach (HMINode node in newlist)
				{
					((HMINodeGroup)trw.SelectedNode.Tag).AddNode(node);
				}
				FillTree(trw.SelectedNode.Nodes,newlist,-1);
				trw.SelectedNode.Expand();
			}
			else
			{//If selected node an HMINODE(BASE CLASS) add to parent
				foreach (HMINode node in newlist)
					((HMINode)trw.SelectedNode.Tag).Parent.AddNode(node);
				FillTree(trw.SelectedNode.Parent.Nodes,newlist,-1);
				trw.SelectedNode.Expand();
			}
		}

		/// <summary>
		/// Replaces text in descriptions from the selected node down through
		/// SearchAndChangeDescriptionAllTree. Nothing happens if either string is empty or the
		/// dialog is cancelled.
		/// </summary>
		private void m_mnuSubstitute_Click(object sender, EventArgs e)
		{
			if (this.trw.SelectedNode!=null)
			{
				UISubstitute sb=new UISubstitute();
				if (sb.ShowDialog(this)==DialogResult.OK)
				{
					if (sb.OriginalString!="" && sb.NewString!="")
					{
						(this.trw.SelectedNode.Tag as HMINode).SearchAndChangeDescriptionAllTree(sb.OriginalString,sb.NewString);
					}
				}
			}
		}

		/// <summary>
		/// Applies an address offset to the selected subtree through SearchAndChangeOffsetAllTree.
		/// Only offsets from 1 to 9999 are passed on; 0 or 10000 does nothing.
		/// </summary>
		private void m_mnuOffset_Click(object sender, EventArgs e)
		{
			if (this.trw.SelectedNode!=null)
			{
				UIOffsetSubstitute sb=new UIOffsetSubstitute();
				if (sb.ShowDialog(this)==DialogResult.OK)
				{
					if (sb.Offset >0 & sb.Offset <10000)
					{
						(this.trw.SelectedNode.Tag as HMINode).SearchAndChangeOffsetAllTree(sb.Offset);
					}
				}
			}
		}



		/// <summary>
		/// Opens the node editor on the model node itself, so any changes it makes go straight into
		/// the working HMI. Display-only options appear only for DISPLAY HMIs.
		/// </summary>
		private void m_mnuProperties_Click(object sender, EventArgs e)
		{
			if (trw.SelectedNode!=null)
			{
				TreeNode  selnode=trw.SelectedNode;

				HMINode hnode=(HMINode) selnode.Tag;
				bool shownode=false;
				//Mostro il Display Linear View solo per l'HMI impostato come tale
				if (this.HMI.ExportType==HMI.ExportTypes.DISPLAY)
					shownode=true;
		
				// The editor gets the panel width, project, export type and HMI so it can check
				// and preview values in the same terms as the drawing code.
				UIHMINodeEdit edit=new UIHMINodeEdit(hnode,shownode,m_project,mcharacters,this.HMI.ExportType,this.HMI);
				if (edit.ShowDialog(this)==DialogResult.OK)
				{
					// After OK only the label and, for groups, the image are refreshed. Other
					// edited properties are shown the next time the node is painted or the tree is
					// rebuilt.
					if (trw.SelectedNode.Parent!=null)
					{
						trw.BeginUpdate();
						selnode.Text=NameToShow(hnode);
						if (hnode is HMINodeGroup)
						{
							if (hnode.DisplayViewType==HMINode.DisplayViewTypes.AGGREGATION)
								selnode.ImageIndex=(int)TreeImages.IMAGE_GROUPAGGREGATE;
							else
								selnode.ImageIndex=(int)TreeImages.IMAGE_GROUP;
							selnode.SelectedImageIndex=selnode.ImageIndex;
						}
						trw.EndUpdate();
					}
					else //Root
					{
						// Renaming the root also renames the HMI, keeping the HMI name and root
						// name equal as the constructor set them.
						trw.BeginUpdate();
						selnode.Text=hnode.Name;
						this.HMI.Name=hnode.Name;
						trw.EndUpdate();
					}
				}
			}

		}

		/// <summary>
		/// Deletes the selected node after confirmation, with a different question for groups,
		/// whose subtree goes with them. The model is detached from its parent before the tree node
		/// is removed. The root cannot be chosen here because trw_MouseDown disables Delete when
		/// the selection has no parent.
		/// </summary>
		private void m_mnuDelete_Click(object sender, EventArgs e)
		{
			if (trw.SelectedNode!=null)
			{
				DialogResult res;
				if (trw.SelectedNode.Tag is HMINodeGroup)
					res=MessageBox.Show(string.Format(App.Resources.GetString("QUESTION_DELETEHMIGROUP"),((HMINode)trw.SelectedNode.Tag).Name),
						App.Resources.GetString("MESSAGE_CAPTION_DELETE"),MessageBoxButtons.YesNo,MessageBoxIcon.Question);
				else
					res=MessageBox.Show(string.Format(App.Resources.GetString("QUESTION_DELETEHMINODE"),((HMINode)trw.SelectedNode.Tag).Name),
						App.Resources.GetString("MESSAGE_CAPTION_DELETE"),MessageBoxButtons.YesNo,MessageBoxIcon.Question);
				if (res==DialogResult.Yes)
				{
					((HMINode)trw.SelectedNode.Tag).Parent.Remove((HMINode)trw.SelectedNode.Tag);
					trw.SelectedNode.Remove();
				}
			}

		}

		/// <summary>
		/// Pastes a fresh clone of the copied node, so the same copy can be pasted several times
		/// without shared instances. On a group the clone is appended as the last child. On a leaf
		/// it joins the leaf's parent in the model, and in the tree it goes directly after the
		/// leaf.
		/// </summary>
		private void m_mnuPaste_Click(object sender, System.EventArgs e)
		{
			if (trw.SelectedNode!=null && m_copynode!=null)
			{
				ArrayList newlist=new ArrayList();
				//Add to Group
				if (trw.SelectedNode.Tag is HMINodeGroup)
				{
					HMINode newnode=(HMINode)m_copynode.Clone();
					((HMINodeGroup)trw.SelectedNode.Tag).AddNode(newnode);
					newlist.Add(newnode);
					FillTree(trw.SelectedNode.Nodes,newlist,-1);
					trw.SelectedNode.Expand();
				}
				else if (trw.SelectedNode.Tag is HMINode)
				{
					HMINode newnode=(HMINode)m_copynode.Clone();
					((HMINode)trw.SelectedNode.Tag).Parent.AddNode(newnode);
					newlist.Add(newnode);
					// Index+1 places the new tree node just below the selected leaf.
					FillTree(trw.SelectedNode.Parent.Nodes,newlist,trw.SelectedNode.Index+1);
				}
			}
		}

		/// <summary>
		/// Stores only a reference; the clone is made in m_mnuPaste_Click.
		/// </summary>
		private void m_mnuCopy_Click(object sender, System.EventArgs e)
		{
			//Set Copy pointer
			if (trw.SelectedNode!=null)
				m_copynode=(HMINode)this.trw.SelectedNode.Tag;
		}

		/// <summary>
		/// A right click sets the menu's enabled items for the current selection and shows the menu
		/// at the cursor. Copy and Delete need a non-root node; file import and export need a
		/// group.
		/// </summary>
		private void trw_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (e.Button==MouseButtons.Right)
			{
				m_mnuPaste.Enabled=m_copynode!=null;
				m_mnuCopy.Enabled=(trw.SelectedNode!=null && trw.SelectedNode.Parent!=null);
				m_mnuDelete.Enabled=(trw.SelectedNode!=null && trw.SelectedNode.Parent!=null);
				this.m_mnuHMISaveToFile.Enabled=this.trw.SelectedNode!=null && trw.SelectedNode.Tag is HMINodeGroup;
				this.m_mnuHMIAddFromFile.Enabled=this.trw.SelectedNode!=null && trw.SelectedNode.Tag is HMINodeGroup;
				
				m_mnuProperties.Enabled = (trw.SelectedNode!=null);
				
				m_mnu.Show(this,new Point(e.X,e.Y));
			}
			// A left click moves the selection to the node under the cursor, but only when a node
			// is already selected. If no node is under the cursor, GetNodeAt returns null and the
			// selection is cleared.
			if (e.Button == MouseButtons.Left && this.trw.SelectedNode !=null)
				this.trw.SelectedNode = this.trw.GetNodeAt(new Point(e.X,e.Y));
		}

		/// <summary>
		/// Starts a drag only after the left button has been held long enough for tmrdrag to tick.
		/// The first move starts the timer, the tick sets m_mousedown, and a later move then starts
		/// the drag. The root node is never dragged.
		/// </summary>
		private void trw_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left && trw.SelectedNode !=null)
			{
				// m_mousedown is cleared before DoDragDrop, which blocks until the drop ends, so
				// the next drag again needs a fresh timer tick.
				if (m_mousedown && trw.Nodes.Count > 0 && trw.SelectedNode !=trw.Nodes[0])
				{
					//Drag n dDrop
					System.Windows.Forms.DataObject data=new DataObject();
					data.SetData(new dropobject(this.trw.SelectedNode));
					m_mousedown=false;
					trw.DoDragDrop(data,DragDropEffects.All);
				}
				else
				{
					if (!m_mousedown)
						this.tmrdrag.Start();
				}
			}
		}

		/// <summary>
		/// Releasing the left button cancels a pending drag by stopping the timer and clearing the
		/// flag.
		/// </summary>
		private void trw_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left)
			{
				m_mousedown = false;
				this.tmrdrag.Stop();
			}
		}

		/// <summary>
		/// One tick is enough; the timer stops itself, so it can only arm the drag.
		/// </summary>
		private void tmrdrag_Tick(object sender, EventArgs e)
		{
			m_mousedown=true;
			tmrdrag.Stop();
		}

		/// <summary>
		/// Only data holding a dropobject is accepted. Bit 8 of KeyState is the Ctrl key, which
		/// makes the drop a copy; without Ctrl it is a move.
		/// </summary>
		private void trw_DragEnter(object sender, System.Windows.Forms.DragEventArgs e)
		{
			dropobject d=new dropobject(null);
			
				
			if (e.Data.GetDataPresent(d.GetType()))
			{
				if ((e.KeyState & 8)==8)
					e.Effect=DragDropEffects.Copy;
				else
					e.Effect=DragDropEffects.Move;
			}
			else
				e.Effect=DragDropEffects.None;
		}

		/// <summary>
		/// The Scroll effect set by trw_DragOver marks a drop between rows, and the split cursor
		/// shows this. Otherwise the default cursors are used.
		/// </summary>
		private void trw_GiveFeedback(object sender, System.Windows.Forms.GiveFeedbackEventArgs e)
		{
			if ((e.Effect & DragDropEffects.Scroll)==DragDropEffects.Scroll)
			{
				e.UseDefaultCursors=false;
				Cursor.Current=Cursors.HSplit;
			}
			else
				e.UseDefaultCursors=true;
		}

		/// <summary>
		/// Within 3 pixels of a row's top or bottom edge the effect becomes Scroll, meaning insert
		/// beside that row. Anywhere else, and over empty space, Ctrl gives Copy and no Ctrl gives
		/// Move.
		/// </summary>
		private void trw_DragOver(object sender, System.Windows.Forms.DragEventArgs e)
		{
			Point p=trw.PointToClient(new Point(e.X,e.Y));
			TreeNode node=trw.GetNodeAt(p);
			if (node!=null)
			{
				if (Math.Abs(p.Y-node.Bounds.Y)<=3 || Math.Abs(p.Y-node.Bounds.Bottom) <=3)
				{
					if ((e.KeyState & 8)==8)
						e.Effect=DragDropEffects.Scroll;
					else
						e.Effect=DragDropEffects.Scroll;
				}
				else
				{
					if ((e.KeyState & 8)==8)
						e.Effect=DragDropEffects.Copy;
					else
						e.Effect=DragDropEffects.Move;
				}
			}
			else
			{
				if ((e.KeyState & 8)==8)
					e.Effect=DragDropEffects.Copy;
				else
					e.Effect=DragDropEffects.Move;
			}

		}

		/// <summary>
		/// Drag keys are read from KeyState bits: 1 is the left button and 2 is the right button.
		/// </summary>
		private void trw_QueryContinueDrag(object sender, System.Windows.Forms.QueryContinueDragEventArgs e)
		{
			// Cancel the drag if escape is pressed.
			if(e.EscapePressed==true)
			{
				e.Action=DragAction.Cancel;
			}
			else if ((e.KeyState & 2 ) ==2) // RightClickPress VUOL DIRE CHE QUANDO PREMI SINISTRO NON
				// PUOI PREMERE ANCHE DESTRO.
			{
				// Pressing the right button while dragging cancels the drag.
				e.Action=DragAction.Cancel;
			}
			else if ((e.KeyState & 3 ) ==0)
			{
				// With neither button down (both low bits clear), the left button was released and
				// the drop goes ahead.
				e.Action=DragAction.Drop;
			}
			else
				// Continue the drag-and-drop operation.
			{
				e.Action=DragAction.Continue;
			}
		}

		/// <summary>
		/// Performs a drop. The dragged model node is cloned and inserted at the target, and for a
		/// move (no Ctrl) the original is then removed. The source is taken as trw.SelectedNode,
		/// which is the node the drag started from, so the selection must not change during the
		/// drag. Dropping a node on itself does nothing.
		/// </summary>
		private void trw_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
		{
			if(e.Effect==DragDropEffects.None)
				return;
			dropobject d=new dropobject(null);
			//SOURCE STRING
			if (e.Data.GetDataPresent(d.GetType()))
			{
				d=(dropobject)e.Data.GetData(d.GetType());
				HMINode source=d.Node;

				Point p=trw.PointToClient(new Point(e.X,e.Y));
				TreeNode node=trw.GetNodeAt(p);

				if (node!=null && node.Tag==d.Node)
					return;
				// Moved (no Ctrl) into its own subtree, the node would be removed with its copy.
				for (TreeNode n=node; n!=null && (e.KeyState & 8)!=8; n=n.Parent)
					if (n==d.TreeNode)
						return;


				// Both copy and move insert a clone; a move is a copy followed by removing the
				// source.
				HMINode dest=(HMINode)source.Clone();
				ArrayList newlist=new ArrayList();
				// Dropped below the last row, the clone is appended to the end of the root group,
				// and the last top-level tree node is then selected.
				if (node==null) //At the end
				{

					HMI.Root.AddNode(dest);
					newlist.Add(dest);
					FillTree(trw.Nodes[0].Nodes,newlist,-1);

					if ((e.KeyState & 8)!=8)
					{ // NO Ctrlr Cancel Source Node
						((HMINode)trw.SelectedNode.Tag).Parent.Remove((HMINode)trw.SelectedNode.Tag);
						trw.SelectedNode.Remove();
					}
					trw.Refresh();
					trw.SelectedNode=trw.Nodes[trw.Nodes.Count-1];
					return;
				}

				//priority to insert
				//Nodo Consecutivo lo uso come padre
				if (Math.Abs(p.Y-node.Bounds.Y)>3 || node.Parent==null) 
				{
					// Reached only for the root or when the cursor is more than 3 pixels below the
					// row's top. When it is also more than 3 pixels from the bottom, or the target
					// is the root, the drop goes onto the node itself. Positions within 3 pixels
					// of an edge fall through to the sibling insert at the end.
					if (Math.Abs(p.Y-node.Bounds.Bottom) >3 || node.Parent==null)
					{
						//Se è una Group lo aggiungo come figlio (in prima posizione)
						if (node.Tag is HMINodeGroup)
						{
							//Non controllo se sta in un suo figlio figlio
							if (node.Nodes.Contains(trw.SelectedNode))
								return;
						
							((HMINodeGroup)(HMINode)node.Tag).InsertNode(dest,node.Nodes.Count);
							// The model insert at Nodes.Count and the tree append with -1 both put
							// the clone last, keeping model and view in the same order.
							newlist.Add(dest);
							FillTree(node.Nodes,newlist,-1);

							// Dropping onto the source's own parent group returns early above, so
							// removing the source here never leaves the group holding only the
							// clone.
							if ((e.KeyState & 8)!=8)
							{ // NO Ctrlr
								((HMINode)trw.SelectedNode.Tag).Parent.Remove((HMINode)trw.SelectedNode.Tag);
								trw.SelectedNode.Remove();
							}
							node.Expand();
							trw.Refresh();
							trw.SelectedNode=node.Nodes[node.Nodes.Count-1];
							return;
						}
						else
						{
							((HMINodeGroup)(HMINode)node.Parent.Tag).InsertNode(dest,node.Index);
							// Dropping onto a leaf inserts the clone into the leaf's group at the
							// leaf's index, so it lands just before that leaf.
							newlist.Add(dest);

							// The source is removed before FillTree uses node.Index. If the source
							// was above the target in the same group, the target's index has
							// already shifted, and the tree insert uses the updated value.
							if ((e.KeyState & 8)!=8)
							{ // NO Ctrlr
								((HMINode)trw.SelectedNode.Tag).Parent.Remove((HMINode)trw.SelectedNode.Tag);
								trw.SelectedNode.Remove();
							}

			
							FillTree(node.Parent.Nodes,newlist,node.Index);
							
							trw.Refresh();
							// After the insert the clone sits at node.Index, and the target has
							// moved down by one.
							trw.SelectedNode=node.Parent.Nodes[node.Index];
							return;
						}

					}
				}

				{
					//Nodo Cosecutivo lo uso come sibling
					((HMINodeGroup)(HMINode)node.Parent.Tag).InsertNode(dest,node.Index);
					// Sibling insert for drops near a row's edge: the clone goes before the target
					// node in both model and tree, and the source is removed first for a move.
					newlist.Add(dest);
					if ((e.KeyState & 8)!=8)
					{ // NO Ctrlr
						((HMINode)trw.SelectedNode.Tag).Parent.Remove((HMINode)trw.SelectedNode.Tag);
						trw.SelectedNode.Remove();
					}
					
					FillTree(node.Parent.Nodes,newlist,node.Index);
					
					trw.Refresh();
					trw.SelectedNode=node.Parent.Nodes[node.Index];
					trw.Refresh();
					return;
				}
			}
		}


		/// <summary>
		/// Adds a group named "New", inside the selected group or at the end of the selected leaf's
		/// group, following the same model-then-tree order as the tag commands. With nothing
		/// selected it is only added as a top-level tree node.
		/// </summary>
		private void m_mnuAddGroup_Click(object sender, EventArgs e)
		{
			ArrayList newlist=new ArrayList();
			if (trw.SelectedNode==null)
			{
				HMINodeGroup gn=new HMINodeGroup();
				newlist.Add(new HMINodeGroup("New"));
				FillTree(trw.Nodes,newlist,-1);
				return;
			}
			//If selected an sibling a group
			HMINodeGroup ng=new HMINodeGroup();
			newlist.Add(new HMINodeGroup("New"));
			if (trw.SelectedNode.Tag is HMINodeGroup)
			{
				foreach (HMINode node in newlist)
				{
					((HMINodeGroup)trw.SelectedNode.Tag).AddNode(node);
				}
				FillTree(trw.SelectedNode.Nodes,newlist,-1);
				trw.SelectedNode.Expand();
			}
			else
			{//If selected node an HMINODE(BASE CLASS) add to parent
				foreach (HMINode node in newlist)
					((HMINode)trw.SelectedNode.Tag).Parent.AddNode(node);
				FillTree(trw.SelectedNode.Parent.Nodes,newlist,-1);
				trw.SelectedNode.Expand();
			}
		}

		private void m_mnuAddGroupNodeNode_Click(object sender, EventArgs e)
		{
			ArrayList newlist=new ArrayList();
			if (trw.SelectedNode==null)
			{
				HMINodeGroup gn=new HMINodeGroup();
				newlist.Add(new HMINodeGroup("New"));
				FillTree(trw.Nodes,newlist,-1);
				return;
			}
			//If selected an sibling a group
			HMINodeGroup ng=new HMINodeGroup();
			newlist.Add(new HMINodeGroup("New"));
			if (trw.SelectedNode.Tag is HMINodeGroup)
			{
				foreach (HMINode node in newlist)
				{
					((HMINodeGroup)trw.SelectedNode.Tag).AddNode(node);
				}
				FillTree(trw.SelectedNode.Nodes,newlist,-1);
				trw.SelectedNode.Expand();
			}
			else
			{//If selected node an HMINODE(BASE CLASS) add to parent
				foreach (HMINode node in newlist)
					((HMINode)trw.SelectedNode.Tag).Parent.AddNode(node);
				FillTree(trw.SelectedNode.Parent.Nodes,newlist,-1);
				trw.SelectedNode.Expand();
			}
		}

		private void m_mnuAddVariablesNode_Click(object sender, EventArgs e)
		{
		}

		private void m_mnuAddClockNode_Click(object sender, EventArgs e)
		{
		}

		private void m_mnuAddPONOFFNode_Click(object sender, EventArgs e)
		{
		}

		/// <summary>
		/// A double click toggles expansion and then opens the properties editor for the same node.
		/// </summary>
		private void trw_DoubleClick(object sender, EventArgs e)
		{
			if (this.trw.SelectedNode!=null)
			{
				if (trw.SelectedNode.IsExpanded==true)
					trw.SelectedNode.Collapse();
				else
					trw.SelectedNode.Expand();
				
				m_mnuProperties.PerformClick();
			}
		}

		/// <summary>
		/// CheckOnClick has already changed the button state, so the flag is read from it;
		/// Invalidate repaints so trw_DrawNode picks it up.
		/// </summary>
		private void btnShowPath_Click(object sender, EventArgs e)
		{
			m_pathshow=btnShowPath.CheckState==CheckState.Checked;
			trw.Invalidate();
		}

		/// <summary>
		/// Switches to the list view. lst and FlatList are cleared together before FillList
		/// rebuilds both from the current model, so the list reflects edits made in the tree.
		/// </summary>
		private void btnShowList_Click(object sender, EventArgs e)
		{
			btnShowTree.Visible=true;
			btnShowList.Visible=false;
			this.lst.Visible=true;
			this.trw.Visible=false;
			lst.Items.Clear();
			FlatList.Clear();		
			FillList(this.HMI.Root.Nodes,"");
		}

		/// <summary>
		/// Returning to the tree only swaps visibility; the tree was never cleared, so nothing
		/// needs rebuilding.
		/// </summary>
		private void btnShowTree_Click(object sender, EventArgs e)
		{
			this.btnShowTree.Visible=false;
			this.btnShowList.Visible=true;
			this.lst.Visible=false;
			this.trw.Visible=true;
		}

        /// <summary>
        /// A click on the sorted column reverses the direction; a click on another column sorts
        /// that column ascending. lst.Sort() then reorders the rows with the shared
        /// lvwColumnSorter.
        /// </summary>
        private void lst_ColumnClick(object sender, ColumnClickEventArgs e)
        {
            // Determine if clicked column is already the column that is  
            // being sorted.  
            if (e.Column == lvwColumnSorter.SortColumn)
            {
                // Reverse the current sort direction for this column.  
                if (lvwColumnSorter.Order == SortOrder.Ascending)
                {
                    lvwColumnSorter.Order = SortOrder.Descending;
                }
                else
                {
                    lvwColumnSorter.Order = SortOrder.Ascending;
                }
            }
            else
            {
                // Set the column number that is to be sorted; default to ascending.  
                lvwColumnSorter.SortColumn = e.Column;
                lvwColumnSorter.Order = SortOrder.Ascending;
            }

            // Perform the sort with these new sort options.  
            this.lst.Sort();
        }
	}
}
