/*
 * Displays and edits a function-block diagram of blocks, text cells and connections, painted onto
 * a sheet with an optional lettered and numbered frame, grids, a blinking selection outline and
 * tooltips. Mouse input is turned into sheet coordinates snapped to a 9-unit grid and routed by
 * the current Operation (Move, Connect or Info), or to remark editing, each with its own state
 * field. The selection list m_selectedObjects is mirrored by a GraphicsPath; move, delete, paste,
 * disconnect and undo work on it, and each edit first pushes a diagram clone onto a five-level
 * undo stack. Copy and paste go through the clipboard as a binary-serialized Diagram or a static
 * in-process copy, and public events let the host react to or cancel drops, deletions, menus, help
 * and debug keys.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;
using System.Drawing.Drawing2D;
using System.Resources;
using System.Reflection;
using System.Collections.Generic;
using LorleLor.Serialization;

namespace RalroVio.Controls
{
	[ToolboxBitmap(typeof(RalroVio.Controls.FBD),"FBD.bmp")]
	public class FBD : System.Windows.Forms.UserControl
	{
		#region fields

		static internal object Locker = new object();
		public static ResourceManager ImagesResource=null;

		/// <summary>
		/// Diagram being edited. The Diagram setter and Undo replace this reference, so code must
		/// not hold on to an older instance.
		/// </summary>
		private Diagram m_diagram;
		/// <summary>
		/// Drawing area in sheet units, inset from the frame. DrawBackgroundISO and
		/// DrawBackgroundSolid recompute it on every paint, but BorderType.None leaves the last
		/// value in place. Mouse conversion, clipping and the paint offset all read it.
		/// </summary>
		private Rectangle m_insideRectangle;
		private Rectangle m_outsideRectangle;
		private Font m_fontCoordinate, m_fontDiagram;
		private BorderType m_border;
		/// <summary>
		/// m_sizemm is the sheet in millimetres; m_size is the same sheet in pixels at 96 dpi, as
		/// computed in the SheetSize setter.
		/// </summary>
		private SizeF m_sizemm, m_size;
		/// <summary>
		/// Display scale. The Zoom setter keeps it between 0.1 and 10, and pens use 1/m_zoom so
		/// lines stay one device pixel wide at any scale.
		/// </summary>
		private float m_zoom;

		/// <summary>
		/// Client-pixel gap between the control edge and the sheet, added in PaintMe and subtracted
		/// again when mouse positions are converted.
		/// </summary>
		private int MARGIN_LEFT=5;
		private int MARGIN_TOP=5;
		/// <summary>
		/// Number of labelled divisions along each frame edge. Each division is the sheet size
		/// divided by one more than this count.
		/// </summary>
		private int NX_COORDINATE=10, NY_COORDINATE=10; // numero coordinate
		/// <summary>
		/// Thickness of the ISO frame band as a multiple of the coordinate font's letter height.
		/// </summary>
		private float MARGIN_COORDINATEMULTIPLIER=1.1F;

		/// <summary>
		/// Grid step in sheet units. Cursor positions snap to it, arrow keys move the selection by
		/// it, grid lines are spaced by it, and remark sizes must stay above it.
		/// </summary>
		private const int GRID_STEP=9;
		/// <summary>
		/// Windows key-down message ids, checked in ProcessCmdKey so only presses act, not
		/// releases.
		/// </summary>
		private const int WM_KEYDOWN=0x100;
		private const int WM_SYSKEYDOWN=0x104;

		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Timer tmr;

		//General
		private Operations m_operation;
		/// <summary>
		/// Current interaction mode. Its setter resets the state of the modes being left.
		/// </summary>
		private MoveStates m_moveState;
		private ConnectStates m_connectState;

		//Move operations
		private ArrayList m_selectedObjects;
		/// <summary>
		/// Offset from the cursor to the first point of the selection path, captured when a drag
		/// starts so the bounding rectangle follows the cursor.
		/// </summary>
		private Size m_offsetMovingDelta;
		/// <summary>
		/// m_startSelectionPosition anchors the rubber band or a drag, giving the total
		/// displacement on mouse up. m_startSelectionMovePosition holds the previous cursor for
		/// step-by-step path translation; remark editing reuses it as its grab offset.
		/// </summary>
		private Point m_startSelectionPosition, m_startSelectionMovePosition;

		//Select Rectangle
		private Rectangle m_selectrect;
		/// <summary>
		/// Outline of everything selected, rebuilt by CalculateSelectionRectangle and shifted in
		/// place while dragging.
		/// </summary>
		private GraphicsPath m_selectpath;
		/// <summary>
		/// Set when the rubber band is dragged left or upward. SelectRectangle then also takes
		/// objects the rectangle only touches, and the band is drawn solid instead of dotted.
		/// </summary>
		private bool m_inverseselection=false;
		private Rectangle m_selectingRectangle;
		private bool m_drawSelectingRectangle;

		//Connections
		private Pin m_selectedPin;
		/// <summary>
		/// Connection under the cursor, together with the index of the segment hit. Tooltips,
		/// branching in Connect mode and per-segment selection use it.
		/// </summary>
		private Connection m_selectedConnection;
		private int m_selectedConnectionLine;
		/// <summary>
		/// Block whose tooltip is shown in Info mode. InfoOnMouseMove clears it on the next mouse
		/// move.
		/// </summary>
		private Block m_selectedblock;

		//tmr
		private bool m_shiftPressed=false;
		private Color m_backselectedcolor=System.Drawing.Color.FromArgb(100,255,0,0);
		/// <summary>
		/// Toggled by each timer tick; DrawSelection2 switches between two outline and fill colours
		/// with it, so the selection pulses.
		/// </summary>
		private bool m_selectedblink=false;

		//Mouse
		private Point m_currentSnappedCursorPosition;
		/// <summary>
		/// Unsnapped cursor in sheet units, used where connection hit tests need precision;
		/// m_currentSnappedCursorPosition is the grid-snapped copy that most handlers read.
		/// </summary>
		private Point m_currentCursorPosition;


		//Wiring
		private Connection m_wiringConnection=null;

		//Popup
		private ContextMenu menu;
		/// <summary>
		/// Context menu items. The ones added to mnuText act while a remark is being edited; the
		/// rest go on menu.
		/// </summary>
		private GraphicMenuItem m_mnueditRemark;
		private GraphicMenuItem m_mnusepRemark;
		private GraphicMenuItem m_mnuUndo;
		private GraphicMenuItem m_mnuCopy;
		private GraphicMenuItem m_mnuPaste;
		private GraphicMenuItem m_mnuSave;
		private GraphicMenuItem m_mnuDisconnectBlock;

		private GraphicMenuItem m_mnuCut;

		private GraphicMenuItem m_mnuDelete;
		private GraphicMenuItem m_mnuHelp;
		private GraphicMenuItem m_mnueditRemarkConfirm;
		private GraphicMenuItem m_mnuTextColor;
		private GraphicMenuItem m_mnuBackgroundColor;
		private GraphicMenuItem m_mnuBorderColor;
		
		private ImageList imlMenu;

		//Undo
		private ArrayList m_undostack;

		//LastVertical
		private bool m_lastVertical=false;

		//EditRemark
		private bool m_remarkEditing=false;
		/// <summary>
		/// Sub-state of remark editing (wait, move, resize height, resize width).
		/// RemarkEditOnMouseUp sets it back to Wait.
		/// </summary>
		private EditRemarkStates m_editremarkstate;

		/// <summary>
		/// Static paste source shared by every FBD instance. It is set by drag-drop or by a paste
		/// that read the clipboard, and a new copy sets it to null so the next paste reads the
		/// clipboard again.
		/// </summary>
		static Diagram m_copyDiagram = null;

		//Animation
		public bool DrawMessage=false;
		/// <summary>
		/// Message balloon settings, drawn by DrawMessageText; each mouse press turns DrawMessage
		/// off. ShowValues is passed to block painting.
		/// </summary>
		public bool ShowValues=false;
		public string Message="";
		public Point MessageLocation;
		public Color MessageColor;
		public Color MessageBackColor;

	    //Debug Area
		private Pin m_selectedDebugAreaPin;
		/// <summary>
		/// Pin whose value box was clicked in a selected block. In debug mode ProcessCmdKey sends
		/// key presses to the host with this pin.
		/// </summary>
		private bool m_drawRunGrid=false;

		//MenuText
		private ContextMenu mnuText;
		/// <summary>
		/// When true, DrawBackground draws alternating solid and dotted lines inside the work area.
		/// </summary>
		private bool m_drawGrid=false;
		private bool m_debugmode=false;
		private Color m_workareacolor=Color.White;

		/// <summary>
		/// Static value that a CopyBlock handler supplies on copy. The next paste hands it to
		/// CheckDropBlock and then sets it to null.
		/// </summary>
		public static string m_compatiblecopysource;
		#endregion
		#region Public properties
		public bool DebugMode
		{
			// Entering debug mode ends any remark edit and tints the work area pale blue. Leaving
			// it restores white. Editing commands check m_debugmode separately.
			get
			{
				return m_debugmode;
			}
			set
			{
				m_debugmode=value;
				if(value)
				{
					EndRemarkEdit();
				}
				if(value)
				{
					m_workareacolor=Color.FromArgb(240,250,255);
				}
				else
				{
					m_workareacolor=Color.White;
				}
			}
		}
		[Description("Ottiene o Imposta il diagramma di lavoro"),Browsable(true)]
		public Diagram Diagram
		{
			get
			{
				return m_diagram;
			}
			set
			{
				m_diagram=value;
				this.Invalidate();
			}
		}
		public Operations Operation
		{
			get
			{
				return m_operation;
			}
			// Changing mode drops the state of the other modes. Move and Info abandon a wire in
			// progress and forget the hovered pin; Connect and Info clear the selection. Connect
			// loads its cursor from a resource embedded with the FBD type.
			set
			{
				m_operation = value;
				switch (m_operation)
				{
					case Operations.Move:
						EscapeConnect();
						m_selectedPin=null;
						break;
					case Operations.Connect:
						ClearSelection();
						this.Cursor = new Cursor(typeof(FBD), "Connect.cur");
						break;
					case Operations.Info:
						EscapeConnect();
						m_selectedPin=null;
						ClearSelection();
						this.Cursor=Cursors.Help;
						break;
				}
			}
		}
		MoveStates MoveState
		{
			get
			{
				return m_moveState;
			}
			// Wait disposes the old selection path and starts an empty one. Moving hides the
			// rubber band and shows the drag cursor.
			set
			{
				m_moveState = value;
				switch (m_moveState)
				{
					case MoveStates.Wait:
						if (m_selectpath != null)
						{
							m_selectpath.Dispose();
						}
						m_selectpath = new GraphicsPath();
						this.Cursor = Cursors.Arrow;
						break;
					case MoveStates.Selecting:
						this.Cursor = Cursors.Arrow;
						break;
					case MoveStates.Moving:
						m_drawSelectingRectangle = false;
						this.Cursor = Cursors.NoMove2D;
						break;
				}
			}
		}
		ConnectStates ConnectState
		{
			get
			{
				return m_connectState;
			}
			set
			{
				// Wait drops the wire being built and the hovered connection and repaints;
				// Connecting forgets only the hovered connection.
				m_connectState = value;
				switch (m_connectState)
				{
					case ConnectStates.Wait:
						m_wiringConnection = null;
						m_selectedConnection=null;
						this.Invalidate();
						break;
					case ConnectStates.Connecting:
						m_selectedConnection=null;
						break;
				}
			}
		}

		[Description("Imposta la grandezza del foglio espressa in mm"),Browsable(true)]
		public System.Drawing.SizeF SheetSize
		{
			get
			{
				return m_sizemm;
			}
			set
			{
				// Converts millimetres to pixels at 96 dpi: 297 mm gives 297*96/25.4 = 1122.5,
				// truncated to 1122. The scroll area is the zoomed sheet plus one scrollbar
				// thickness on each axis, so the sheet can be scrolled fully into view.
				m_sizemm = value;
				Graphics gc = this.CreateGraphics();

				m_size = new Size((int)(m_sizemm.Width*96/25.4f),(int)(m_sizemm.Height*96/25.4f));

				gc.Dispose();
				this.AutoScrollMinSize=new Size(SystemInformation.HorizontalScrollBarHeight+(int)(m_size.Width*m_zoom),SystemInformation.VerticalScrollBarWidth+(int)(m_size.Height*m_zoom));
				this.Invalidate();
			}
		}
		public System.Drawing.SizeF SheetPixelSize
		{
			get
			{
				return m_size;
			}
		}
		[Description("Imposta il tipo di bordo"),Browsable(true)]
		public BorderType Border
		{
			get
			{
				return m_border;
			}
			set
			{
				m_border = value;
				this.Invalidate();
			}
		}
		[Description("Imposta lo zoom di visualizzazione"),Browsable(true)]
		public float Zoom
		{
			get
			{
				return m_zoom;
			}
			set
			{
				// Values outside 0.1 to 10 are ignored, but SheetSize is still reapplied. With a
				// 1122-pixel-wide sheet, zoom 2 makes the scroll area 2244 pixels wide plus the
				// scrollbar.
				if(value>=0.1 && value<=10)
				{
					m_zoom=value;
				}
				this.SheetSize=this.m_sizemm;
				this.Invalidate();
			}
		}
		[Description("Imposta o legge la visualizzazione della griglia di ordinamento"),Browsable(true)]
		public bool DrawRunGrid
		{
			get
			{
				return m_drawRunGrid;
			}
			set
			{
				m_drawRunGrid=value;
				this.Invalidate();
			}
		}
		[Description("Imposta o legge la visualizzazione della griglia"),Browsable(true)]
		public bool DrawGrid
		{
			get
			{
				return m_drawGrid;
			}
			set
			{
				m_drawGrid=value;
				this.Invalidate();
			}
		}
		#endregion
		/// <summary>
		/// Field initializers run before the constructor body, so this resource manager is ready
		/// when CreateMenu reads menu captions from it.
		/// </summary>
		ResourceManager m_res=new ResourceManager("RalroVio.Controls.Control Resources",Assembly.GetAssembly(typeof(RalroVio.Controls.FBD)));
		#region constructors
		public FBD()
		{
			//Undo stack
			m_undostack=new ArrayList();
			//Messages
			this.DrawMessage=false;
			// The constructor order matters. InitializeComponent creates menu, mnuText, imlMenu
			// and the timer that CreateMenu and the selection code use. m_selectedObjects must
			// exist before Operation is set, because that setter can reach ClearSelection.
			this.MessageColor=Color.White;
			this.MessageBackColor=Color.Red;
			this.MessageLocation=Point.Empty;
			this.Message="";
			this.ShowValues=false;
			
			this.m_editremarkstate=EditRemarkStates.Wait;

			//Control initializations
			InitializeComponent();

			//popup menu usercontrols
			this.CreateMenu();
			//form style and stuff
			SetStyle(ControlStyles.Opaque | ControlStyles.ResizeRedraw, true);
			// Opaque means the control paints no background of its own; OnPaint covers the whole
			// client area with the bitmap from PaintMe.
			SetStyle(ControlStyles.ResizeRedraw, true);

			//objects
			m_selectedObjects = new ArrayList(6);

			//font
			m_fontCoordinate = new System.Drawing.Font(FontFamily.GenericMonospace,10,FontStyle.Regular);
			m_fontDiagram = new System.Drawing.Font("Arial",8,FontStyle.Regular);
			// These fonts are static on Block, so the last FBD constructed sets them for every
			// block.
			Block.PinFont = m_fontDiagram;
			Block.TableFont = new System.Drawing.Font("Courier New",8,FontStyle.Regular);

			//initializazions
			m_border = BorderType.ISOEN;
			m_zoom = 1;
			m_diagram = new Diagram();

			//Operations
			this.Operation = Operations.Move;
			m_shiftPressed=false;
			m_wiringConnection=null;
			m_selectpath=new GraphicsPath();

			//Cursors
			MoveState=MoveStates.Wait;

			//Connect
			ConnectState=ConnectStates.Wait;

			//DrawingRectangle
			m_drawSelectingRectangle=false;

			//Grid
			m_drawGrid=false;

			m_drawRunGrid=false;


			// Drag-and-drop, double-click and focus loss are hooked here, and AllowDrop is set in
			// InitializeComponent. Losing focus ends a remark edit.
			this.DragOver+=new DragEventHandler(FBD_DragOver);
			this.DragDrop+=new DragEventHandler(FBD_DragDrop);

			this.DoubleClick+=new EventHandler(FBD_DoubleClick);

			this.LostFocus+=new EventHandler(FBD_LostFocus);

		}

		private void FBD_LostFocus(object sender, EventArgs e)
		{
			this.EndRemarkEdit();
		}
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		public void CreateMenu()
		{
			//Menu
			Color ml = Color.FromArgb(230,230,230);
			Color mr = System.Drawing.Color.White;


			// Each item shares the same two-tone background. Image indices follow the MenuImages
			// enum: cut 0, copy 1, paste 2, delete 3, help 4, save 5.
			m_mnuHelp = new GraphicMenuItem(m_res.GetString("MENU_HELP"), imlMenu.Images[4], SystemInformation.MenuFont);
			m_mnuHelp.BackgroudColorLeft=ml;
			m_mnuHelp.BackgroudColorRight=mr;
			m_mnuHelp.ShowShortcut=true;
			m_mnuHelp.Shortcut=Shortcut.F1;

			this.menu.MenuItems.Add(m_mnuHelp);
			m_mnuHelp.Click += new System.EventHandler(this.m_mnuHelp_Click);

			// m_mnusepRemark is reassigned for each separator. Only the last one, placed before
			// the edit-remark item, stays referenced; MenuControl shows or hides it together with
			// that item.
			m_mnusepRemark = new GraphicMenuItem("-",null, SystemInformation.MenuFont);
			m_mnusepRemark.BackgroudColorLeft=ml;
			m_mnusepRemark.BackgroudColorRight=mr;
			this.menu.MenuItems.Add(m_mnusepRemark);
			m_mnusepRemark.Visible=true;

			m_mnuUndo = new GraphicMenuItem(m_res.GetString("MENU_UNDO"), null, SystemInformation.MenuFont);
			m_mnuUndo.BackgroudColorLeft=ml;
			m_mnuUndo.BackgroudColorRight=mr;
			m_mnuUndo.Shortcut=Shortcut.CtrlZ;
			this.menu.MenuItems.Add(m_mnuUndo);
			m_mnuUndo.Click+=new EventHandler(m_mnuUndo_Click);

			m_mnusepRemark = new GraphicMenuItem("-",null, SystemInformation.MenuFont);
			m_mnusepRemark.BackgroudColorLeft=ml;
			m_mnusepRemark.BackgroudColorRight=mr;
			this.menu.MenuItems.Add(m_mnusepRemark);
			m_mnusepRemark.Visible=true;
	
			m_mnuCopy = new GraphicMenuItem(m_res.GetString("MENU_COPY"), imlMenu.Images[1], SystemInformation.MenuFont);
			m_mnuCopy.BackgroudColorLeft=ml;
			m_mnuCopy.BackgroudColorRight=mr;
			m_mnuCopy.Shortcut=Shortcut.CtrlC;
			this.menu.MenuItems.Add(m_mnuCopy);
			m_mnuCopy.Click+=new EventHandler(m_mnuCopy_Click);

			m_mnuCut = new GraphicMenuItem(m_res.GetString("MENU_CUT"), imlMenu.Images[0], SystemInformation.MenuFont);
			m_mnuCut.BackgroudColorLeft=ml;
			m_mnuCut.BackgroudColorRight=mr;
			m_mnuCut.Shortcut=Shortcut.CtrlX;
			// The Cut item gets no Click handler here. Ctrl+X is handled in OnKeyDown by copying
			// and then deleting.
			this.menu.MenuItems.Add(m_mnuCut);
			
			m_mnuPaste = new GraphicMenuItem(m_res.GetString("MENU_PASTE"), imlMenu.Images[2], SystemInformation.MenuFont);
			m_mnuPaste.BackgroudColorLeft=ml;
			m_mnuPaste.BackgroudColorRight=mr;
			m_mnuPaste.Shortcut=Shortcut.CtrlV;
			this.menu.MenuItems.Add(m_mnuPaste);
			m_mnuPaste.Click+=new EventHandler(m_mnuPaste_Click);

			m_mnuSave = new GraphicMenuItem(m_res.GetString("MENU_SAVESELECTION"),imlMenu.Images[5],SystemInformation.MenuFont);
			m_mnuSave.BackgroudColorLeft=ml;
			m_mnuSave.BackgroudColorRight=mr;
			m_mnuSave.Shortcut=Shortcut.CtrlE;
			this.menu.MenuItems.Add(m_mnuSave);
			m_mnuSave.Click+=new EventHandler(m_mnuSave_Click);


			GraphicMenuItem aux = new GraphicMenuItem("-",null, SystemInformation.MenuFont);
			aux.BackgroudColorLeft=ml;
			aux.BackgroudColorRight=mr;
			menu.MenuItems.Add(aux);


			m_mnuDisconnectBlock=new GraphicMenuItem(m_res.GetString("MENU_DISCONNECTBLOCK"), null, SystemInformation.MenuFont);
			m_mnuDisconnectBlock.BackgroudColorLeft=ml;
			m_mnuDisconnectBlock.BackgroudColorRight=mr;
			menu.MenuItems.Add(m_mnuDisconnectBlock);
			m_mnuDisconnectBlock.Click+=new EventHandler(m_mnuDisconnectBlock_Click);

			m_mnuDelete = new GraphicMenuItem(m_res.GetString("MENU_DELETE"),imlMenu.Images[3], SystemInformation.MenuFont);
			m_mnuDelete.BackgroudColorLeft=ml;
			m_mnuDelete.BackgroudColorRight=mr;
			menu.MenuItems.Add(m_mnuDelete);
			m_mnuDelete.Click+=new EventHandler(m_mnuDelete_Click);

			m_mnusepRemark = new GraphicMenuItem("-",null, SystemInformation.MenuFont);
			m_mnusepRemark.BackgroudColorLeft=ml;
			m_mnusepRemark.BackgroudColorRight=mr;
			this.menu.MenuItems.Add(m_mnusepRemark);
			m_mnusepRemark.Visible=false;

			m_mnueditRemark = new GraphicMenuItem(m_res.GetString("MENU_EDITREMARK"), null, SystemInformation.MenuFont);
			m_mnueditRemark.BackgroudColorLeft=ml;
			m_mnueditRemark.BackgroudColorRight=mr;
			this.menu.MenuItems.Add(m_mnueditRemark);
			m_mnueditRemark.Visible=false;
			m_mnueditRemark.Click+=new EventHandler(m_mnueditRemark_Click);

			m_mnueditRemarkConfirm = new GraphicMenuItem(m_res.GetString("MENU_CONFIRM"), null, SystemInformation.MenuFont);
			m_mnueditRemarkConfirm.BackgroudColorLeft=ml;
			m_mnueditRemarkConfirm.BackgroudColorRight=mr;
			this.mnuText.MenuItems.Add(m_mnueditRemarkConfirm);
			// Confirm reuses the double-click handler, which ends the remark edit while editing is
			// active.
			m_mnueditRemarkConfirm.Click += new EventHandler(FBD_DoubleClick);

			aux = new GraphicMenuItem("-",null, SystemInformation.MenuFont);
			aux.BackgroudColorLeft=ml;
			aux.BackgroudColorRight=mr;
			this.mnuText.MenuItems.Add(aux);

			m_mnuTextColor = new GraphicMenuItem(m_res.GetString("MENU_TEXTCOLOR"), null, SystemInformation.MenuFont);
			m_mnuTextColor.BackgroudColorLeft=ml;
			m_mnuTextColor.BackgroudColorRight=mr;
			this.mnuText.MenuItems.Add(m_mnuTextColor);
			// The text, background and border colour items share one handler, which uses the
			// sender to decide which remark colour to set.
			m_mnuTextColor.Click+=new EventHandler(m_mnuText_Click);

			m_mnuBackgroundColor = new GraphicMenuItem(m_res.GetString("MENU_BACKGROUNDCOLOR"), null, SystemInformation.MenuFont);
			m_mnuBackgroundColor.BackgroudColorLeft=ml;
			m_mnuBackgroundColor.BackgroudColorRight=mr;
			this.mnuText.MenuItems.Add(m_mnuBackgroundColor);
			m_mnuBackgroundColor.Click+=new EventHandler(m_mnuText_Click);

			m_mnuBorderColor = new GraphicMenuItem(m_res.GetString("MENU_BORDERCOLOR"), null, SystemInformation.MenuFont);
			m_mnuBorderColor.BackgroudColorLeft=ml;
			m_mnuBorderColor.BackgroudColorRight=mr;
			this.mnuText.MenuItems.Add(m_mnuBorderColor);
			m_mnuBorderColor.Click+=new EventHandler(m_mnuText_Click);

		}

		private void m_mnuSave_Click(object sender, EventArgs e)
		{
			// Builds a Diagram from the selected blocks, text cells and the connections whose
			// start and end parents are both selected, then passes it to ExportToLibrary. Each
			// connection's pins get their Trunc flag: false when both ends lie inside the
			// selection, true when the connection crosses its edge.
			if(m_selectedObjects.Count>0)
			{
				ArrayList objectstoremove=new ArrayList();

				Diagram clipboard = new Diagram();
				foreach(object o in m_selectedObjects)
				{
					if(o is Block)
					{
						objectstoremove.Add(o);
					}
					if(o is TextCell)
					{
						objectstoremove.Add(o);
					}
					// Both ends are found through FindStartPin.Parent and EndPin.Parent, so a
					// branch connection is judged by the pin its trunk starts from.
					if(o is Connection && m_selectedObjects.Contains(((Connection)o).FindStartPin.Parent) && m_selectedObjects.Contains(((Connection)o).EndPin.Parent))
					{
						objectstoremove.Add(o);
						Connection con=(Connection)o;
						if(con.StartPin!=null)
						{
							con.StartPin.Trunc=false;
						}
						if(con.EndPin!=null)
						{
							con.EndPin.Trunc=false;
						}
					}
					else if(o is Connection )
					{
						Connection con=(Connection)o;
						if(con.StartPin!=null)
						{
							con.StartPin.Trunc=true;
						}
						if(con.EndPin!=null)
						{
							con.EndPin.Trunc=true;
						}
					}
				}

				foreach(object o in objectstoremove)
				{
					if(o is Block)
					{
						Block b = (Block)o;
						clipboard.Blocks.Add(b);
					}
					if(o is TextCell)
					{
						TextCell b = (TextCell)o;
						clipboard.TextCells.Add(b);
					}
					if(o is Connection)
					{
						Connection conn = (Connection)o;
						clipboard.Connections.Add(conn);
					}
				}

				if(ExportToLibrary!=null)
				{
					ExportToLibrary(new FBD.ExportToLibraryArgs(clipboard));
				}
			}
		}

		private void m_mnuDisconnectBlock_Click(object sender, EventArgs e)
		{
			// Snapshots for undo, then disconnects the first selected block. MenuControl enables
			// this item only when the selection is exactly one block.
			FillUndoStack();
			((Block)m_selectedObjects[0]).DisconnectAll();
		}

		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FBD));
			this.tmr = new System.Windows.Forms.Timer(this.components);
			this.menu = new System.Windows.Forms.ContextMenu();
			this.imlMenu = new System.Windows.Forms.ImageList(this.components);
			this.mnuText = new System.Windows.Forms.ContextMenu();
			this.SuspendLayout();
			// 
			// tmr
			// 
			this.tmr.Tick += new System.EventHandler(this.tmr_Tick);
			// 
			// imlMenu
			// 
			this.imlMenu.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imlMenu.ImageStream")));
            this.imlMenu.TransparentColor = System.Drawing.Color.Purple;
            this.imlMenu.Images.SetKeyName(0, "");
            this.imlMenu.Images.SetKeyName(1, "");
            this.imlMenu.Images.SetKeyName(2, "");
            this.imlMenu.Images.SetKeyName(3, "elimina2.bmp");
            this.imlMenu.Images.SetKeyName(4, "");
            this.imlMenu.Images.SetKeyName(5, "save1.bmp");
			// 
			// FBD
			// 
			this.AllowDrop = true;
			this.AutoScroll = true;
			this.BackColor = System.Drawing.SystemColors.Window;
			this.Font = new System.Drawing.Font("Arial", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.Name = "FBD";
			this.Size = new System.Drawing.Size(256, 192);
			this.ResumeLayout(false);
		}
		#endregion
		#region Paint Methods
		public Bitmap PaintMe()
		{
			Bitmap bmp=null;
			Graphics gc=null;

			try
			{
				// Renders the whole control into an off-screen bitmap the size of the control. The
				// first transform (scroll, margins, zoom) draws the frame with the sheet at its
				// origin. The second also shifts by the inside rectangle, so objects are drawn in
				// the same coordinates the mouse handlers compute.
				bmp=new Bitmap(this.Width, this.Height);
				gc = Graphics.FromImage(bmp);

				gc.SmoothingMode=SmoothingMode.Default;

				gc.Clear(this.BackColor);

			
				// AutoScrollPosition is zero or negative once scrolled, so adding it moves the
				// drawing up and left.
				Point location = this.AutoScrollPosition;
				gc.TranslateTransform(location.X+MARGIN_LEFT-1, location.Y+MARGIN_TOP);

				gc.ScaleTransform(m_zoom,m_zoom);
				DrawBackground(gc);
				gc.ResetTransform();


				gc.TranslateTransform(location.X+(int)(m_insideRectangle.Left*m_zoom)+MARGIN_LEFT-1, location.Y+(int)(m_insideRectangle.Top*m_zoom)+MARGIN_TOP);
				gc.ScaleTransform(m_zoom,m_zoom);

				if (m_diagram != null)
				{
					// DrawBackground left a clip on the inside rectangle. With the run grid shown
					// it is removed, so objects can draw outside the work area; otherwise they
					// stay clipped to it.
					if(DrawRunGrid)
					{
						gc.ResetClip();
					}
					// Later calls paint on top of earlier ones: blocks, texts, message,
					// connections, selection, block top layer, then tooltips last.
					DrawBlocks(gc);
					DrawTexts(gc);
					DrawMessageText(gc);
					DrawConnections(gc);
					DrawSelection2(gc);
					DrawTopLayerBlocks(gc);
					DrawToolTips(gc);
				}
				
				
				// The clip is dropped so the outer border line, drawn at the work area's edge, is
				// not cut off.
				gc.ResetClip();

				using (Pen p=new Pen(Color.Black))
				{
					p.Width=1/m_zoom;
							
					if(this.Border!=BorderType.None)
					{
						gc.DrawRectangle(p,new Rectangle(0,0,m_insideRectangle.Width, m_insideRectangle.Height));
					}
				}
				
				gc.ResetTransform();
				gc.Dispose();

				return bmp;
			}
			catch
			{
				// On an exception the partly drawn bitmap is still returned, so OnPaint always has
				// an image to show.
				gc.ResetTransform();
				gc.Dispose();
				return bmp;
			}

		}
		
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			// A new bitmap is made and disposed on every paint, which gives flicker-free drawing
			// together with the Opaque style.
			Bitmap bmp=PaintMe();
			e.Graphics.DrawImage(bmp,0,0);
			bmp.Dispose();
		}
		private void DrawBackground(Graphics gc)
		{
			// Solid and ISO recompute m_insideRectangle; None draws nothing and keeps the previous
			// rectangle.
			switch (m_border)
			{
				case BorderType.Solid:
					DrawBackgroundSolid(gc);
					break;
				case BorderType.ISOEN:
					DrawBackgroundISO(gc);
					break;
				case BorderType.None:
					break;
			}


			// Everything drawn after this is clipped to the work area until PaintMe resets the
			// clip.
			gc.SetClip(m_insideRectangle);


			if(m_drawGrid)
			{
				int gridstep=GRID_STEP;
				using (Pen p=new Pen(Color.FromArgb(245,245,245)),p2=new Pen(Color.FromArgb(245,245,245)))
				{
					p.Width=1/m_zoom;
					p2.Width=1/m_zoom;

					p2.DashStyle=DashStyle.Custom;
					p2.DashPattern=new float[]{1,1};

					// The counter also steps inside the loop body, so each pass draws a solid line
					// and a dotted one a step later, then moves two steps. From left 0 this gives
					// solid at 0, dotted at 9 and solid again at 18.
					for (int x=m_insideRectangle.Left;x<m_insideRectangle.Right;x+=gridstep)
					{
						gc.DrawLine(p,x,m_insideRectangle.Top,x,m_insideRectangle.Bottom);
						x+=gridstep;
						gc.DrawLine(p2,x,m_insideRectangle.Top,x,m_insideRectangle.Bottom);
					}
					for (int y=m_insideRectangle.Top;y<m_insideRectangle.Bottom;y+=gridstep)
					{
						gc.DrawLine(p,m_insideRectangle.Left,y,m_insideRectangle.Right,y);
						y+=gridstep;
						gc.DrawLine(p2,m_insideRectangle.Left,y,m_insideRectangle.Right,y);

					}
				}
			}

			if(m_drawRunGrid)
			{
				// Order cells are one tenth of the work-area width and stored in a static on
				// Drawable. A cell is drawn only if a whole cell still fits before the right and
				// bottom edges: with Left 0 and width 1000, x runs 0 to 800, giving nine columns.
				Drawable.ORDER_SIZE=m_insideRectangle.Width/10;

				Rectangle r;

				//Draw Order box
				Font font=new Font("Arial",26);
				StringFormat sf=new StringFormat();
				sf.LineAlignment=StringAlignment.Center;
				sf.Alignment= StringAlignment.Center;
				int order=1;
				using (SolidBrush sb=new SolidBrush(Color.LightGreen))
				{
					using (Pen p=new Pen(Color.FromArgb(235,235,235)))
					{
						p.Width=2/m_zoom;
						for (int y=m_insideRectangle.Top;y<m_insideRectangle.Bottom-Drawable.ORDER_SIZE;y+=Drawable.ORDER_SIZE)
						{
							for (int x=m_insideRectangle.Left;x<m_insideRectangle.Right-Drawable.ORDER_SIZE;x+=Drawable.ORDER_SIZE)
							{
								r=new Rectangle(x,y,Drawable.ORDER_SIZE,Drawable.ORDER_SIZE);
								gc.DrawRectangle(p,r);
								// Cells are numbered from 1, left to right and then row by row, in
								// light grey.
								sb.Color=Color.FromArgb(220,220,220);
								gc.DrawString(order.ToString(),font,sb,r,sf);
								order++;
							}						
						}
					}
				}
				sf.Dispose();
				font.Dispose();

			}
		}
		private void DrawBackgroundISO(Graphics gc)
		{
			Pen p=new Pen(Color.Black);
			p.Width=1/m_zoom;
			SolidBrush brush =new SolidBrush(Color.Black);
			StringFormat sf=new StringFormat();
			sf.LineAlignment=StringAlignment.Center;
			sf.Alignment= StringAlignment.Center;
			// The band around the work area is the coordinate letter height times 1.1. A letter 15
			// units high gives a 16-unit band (16.5 truncated), and the inside rectangle is 32
			// units smaller than the sheet on each axis.
			SizeF sizecoordinate = gc.MeasureString("A", this.m_fontCoordinate);

			m_outsideRectangle=new Rectangle(0,0,(int)m_size.Width,(int)m_size.Height);

			m_insideRectangle=new Rectangle(m_outsideRectangle.Left+(int)(sizecoordinate.Height*MARGIN_COORDINATEMULTIPLIER),
											m_outsideRectangle.Top+(int)(sizecoordinate.Height*MARGIN_COORDINATEMULTIPLIER),
											m_outsideRectangle.Width-(int)(sizecoordinate.Height*MARGIN_COORDINATEMULTIPLIER*2),
											m_outsideRectangle.Height-(int)(sizecoordinate.Height*MARGIN_COORDINATEMULTIPLIER*2));
			//Draw inside area
			using (SolidBrush insidebrush =new SolidBrush(m_workareacolor))
			{
				gc.FillRectangle(insidebrush,m_insideRectangle);
			}

			//Draw outside border
			gc.DrawRectangle(p,m_outsideRectangle);

			// Each division is the sheet size over NX+1: a 1122-wide sheet gives 1122/11 = 102
			// units per column.
			int incx= (int)(m_size.Width/(NX_COORDINATE+1));
			int incy=(int)(m_size.Height/(NY_COORDINATE+1));

			int xinside=m_insideRectangle.Left;
			int yinside=m_outsideRectangle.Top;
			Rectangle rect,rect2;
			for (int i=0;i<NX_COORDINATE;i++)
			{
				// The label cell lies in the top band, and its copy is shifted down past the work
				// area into the bottom band. The number is drawn only if the cell's midpoint is
				// inside the work area, and the tick only if the whole cell is.
				rect=new Rectangle(xinside,yinside,incx,(int)(sizecoordinate.Height*MARGIN_COORDINATEMULTIPLIER));//TOP
				rect2=rect;
				rect2.Offset(0,m_insideRectangle.Height+(int)(sizecoordinate.Height*MARGIN_COORDINATEMULTIPLIER));//BOTTOM

				if((xinside+rect.Width/2)<m_insideRectangle.Right)
				{
					gc.DrawString((i+1).ToString(),m_fontCoordinate,brush,rect,sf);
					gc.DrawString((i+1).ToString(),m_fontCoordinate,brush,rect2,sf);
				}

				if ((xinside+rect.Width)<m_insideRectangle.Right)
				{
					gc.DrawLine(p,rect.Right,rect.Bottom,rect.Right,rect.Bottom-rect.Height/2);
					gc.DrawLine(p,rect2.Right,rect2.Top,rect2.Right,rect2.Top+rect.Height/2);
				}
				xinside+=incx;
			}

			// Rows are lettered from A down the left band and mirrored in the right band. The
			// letter advances only when a label is drawn, so the letters stay in sequence.
			char a='A';
			xinside=m_outsideRectangle.Left;
			yinside=m_insideRectangle.Top;
			for (int i=0;i<NY_COORDINATE;i++)
			{
				rect=new Rectangle(xinside,yinside,(int)(sizecoordinate.Height*MARGIN_COORDINATEMULTIPLIER),incy);//LEFT
				rect2=rect;
				rect2.Offset(m_insideRectangle.Width+(int)(sizecoordinate.Height*MARGIN_COORDINATEMULTIPLIER),0);//RIGHT

				if((yinside+rect.Height/2)<m_insideRectangle.Bottom)
				{
					gc.DrawString(a.ToString(),m_fontCoordinate,brush,rect,sf);
					gc.DrawString(a.ToString(),m_fontCoordinate,brush,rect2,sf);
					a+=(char)1;
				}

				if((yinside+rect.Height)<m_insideRectangle.Bottom)
				{
					gc.DrawLine(p,rect.Right,rect.Bottom,rect.Right-rect.Width/2,rect.Bottom);
					gc.DrawLine(p,rect2.Left,rect2.Bottom,rect2.Left+rect2.Width/2,rect2.Bottom);
				}

				yinside+=incy;
			}
			sf.Dispose();
			p.Dispose();
			brush.Dispose();
		}
		private void DrawBackgroundSolid(Graphics gc)
		{
			// With a solid border there is no coordinate band: the work area is the whole sheet.
			m_outsideRectangle=new Rectangle(0,0,(int)m_size.Width,(int)m_size.Height);
			m_insideRectangle=m_outsideRectangle;

			Pen p = new Pen(Color.Black);
			p.Width=1/m_zoom;
			gc.DrawRectangle(p,m_insideRectangle);
			p.Dispose();
		}
		private void DrawConnections(Graphics gc)
		{
			foreach (Connection c in m_diagram.Connections)
			{
				// Each connection paints itself. It is told which connection is hovered and
				// whether it is part of the selection.
				c.Paint(gc,m_selectedConnection,m_zoom,m_selectedObjects.Contains(c));
			}
			if (m_wiringConnection != null)
			{
				// The low four bits of the type index the pin type colours. Array and structure
				// wires use a 3-unit line with a thin white core over it, plain white for arrays
				// and dashed white for structures.
				using(Pen p = new Pen(Pin.TypeColors[(int)m_wiringConnection.Type&15]))
				{
					if((m_wiringConnection.Type&Pin.Types.ARRAY) != 0)
					{
						p.Width=3/m_zoom;
					}
					else
						if((m_wiringConnection.Type&Pin.Types.STRUCTURE)==Pin.Types.STRUCTURE)
					{
						p.Width=3/m_zoom;
					}
					else
					{
						p.Width=1/m_zoom;
					}

					p.Color=Color.Black;
					p.DashStyle=DashStyle.Solid;

					// A 30-unit crosshair marks the snapped cursor while wiring.
					gc.DrawLine(p,m_currentSnappedCursorPosition.X,m_currentSnappedCursorPosition.Y,m_currentSnappedCursorPosition.X-30,m_currentSnappedCursorPosition.Y);
					gc.DrawLine(p,m_currentSnappedCursorPosition.X,m_currentSnappedCursorPosition.Y,m_currentSnappedCursorPosition.X+30,m_currentSnappedCursorPosition.Y);
					gc.DrawLine(p,m_currentSnappedCursorPosition.X,m_currentSnappedCursorPosition.Y,m_currentSnappedCursorPosition.X,m_currentSnappedCursorPosition.Y+30);
					gc.DrawLine(p,m_currentSnappedCursorPosition.X,m_currentSnappedCursorPosition.Y,m_currentSnappedCursorPosition.X,m_currentSnappedCursorPosition.Y-30);

					p.Color=Pin.TypeColors[(int)m_wiringConnection.Type&15];
					// The bends already placed are drawn solid, and the open segment from the last
					// point to the cursor is drawn dashed.
					if ( m_wiringConnection.Wire.Length > 1)
					{

						gc.DrawLines(p,m_wiringConnection.Wire);

						if((m_wiringConnection.Type&Pin.Types.ARRAY) != 0)
						{
							p.Width=1/m_zoom;
							p.Color=Color.White;
							gc.DrawLines(p,m_wiringConnection.Wire);
							p.Width=3/m_zoom;
							p.Color=Pin.TypeColors[(int)m_wiringConnection.Type&15];
						}
						if((m_wiringConnection.Type&Pin.Types.STRUCTURE)==Pin.Types.STRUCTURE)
						{
							p.Width=1/m_zoom;
							p.DashStyle=DashStyle.Solid;
							gc.DrawLines(p,m_wiringConnection.Wire);
							p.Color=Color.White;
							p.DashStyle=DashStyle.Dash;
							gc.DrawLines(p,m_wiringConnection.Wire);
							p.DashStyle=DashStyle.Solid;
							p.Width=3/m_zoom;
							p.Color=Pin.TypeColors[(int)m_wiringConnection.Type&15];
						}
					}
					p.DashStyle=DashStyle.Dash;
					gc.DrawLine( p, m_wiringConnection.LastPoint, m_currentSnappedCursorPosition );

					if((m_wiringConnection.Type&Pin.Types.ARRAY) != 0)
					{
						p.DashStyle=DashStyle.Solid;
						p.Width=1/m_zoom;
						p.Color=Color.White;
						gc.DrawLine( p, m_wiringConnection.LastPoint, m_currentSnappedCursorPosition );
					}
					if((m_wiringConnection.Type&Pin.Types.STRUCTURE)==Pin.Types.STRUCTURE)
					{
						p.Width=1/m_zoom;
						p.DashStyle=DashStyle.Solid;
						gc.DrawLine( p, m_wiringConnection.LastPoint, m_currentSnappedCursorPosition );
						p.Color=Color.White;
						p.DashStyle=DashStyle.Dash;
						gc.DrawLine( p, m_wiringConnection.LastPoint, m_currentSnappedCursorPosition );
					}

					m_wiringConnection.DrawJunction(gc);
				}
			}
		}
		private void DrawSelection(Graphics gc)
		{
			Pen mp = new Pen(Color.Red);
			mp.Width=1/m_zoom;
			mp.DashStyle=DashStyle.Custom;

			// Blinking switches between a long-dash and a short-dash pattern for the red selection
			// outline.
			if (this.m_selectedblink)
			{

				mp.DashPattern=new float[] {5,1,5,1};
			}
			else
			{
				mp.DashPattern=new float[] {1,2,1,2};
			}
					

			
			if (m_selectedObjects.Count > 0 && m_remarkEditing==false)
			{
				gc.DrawPath(mp,m_selectpath);
			}
					
			if (m_drawSelectingRectangle)
			{
				gc.DrawRectangle(mp,m_selectingRectangle);
			}
			

			mp.Dispose();
		}
		private void DrawSelection2(Graphics gc)
		{
			Pen mp = new Pen(Color.Red);
			SolidBrush selectfillbrush=new SolidBrush(Color.White);
			mp.Width=1/m_zoom;
			// The outline and a faint fill alternate between dark grey and nearly invisible on
			// each timer tick. Nothing is drawn while a remark is being edited.
			if (!this.m_selectedblink)
			{
				selectfillbrush.Color=Color.FromArgb(10,Color.Black);
				mp.Color=Color.FromArgb(95,Color.Black);
				
			}
			else
			{
				selectfillbrush.Color=Color.FromArgb(0,Color.Transparent);
				mp.Color=Color.FromArgb(15,Block.ContourBlockColor);			
			}
					
			if (m_selectedObjects.Count > 0 && m_remarkEditing==false)
			{
				gc.SmoothingMode=SmoothingMode.AntiAlias;
				
				gc.DrawPath(mp,m_selectpath);
				
				gc.FillPath(selectfillbrush,m_selectpath);
				gc.SmoothingMode=SmoothingMode.Default;
			}
					
			if (m_drawSelectingRectangle)
			{
				mp.Width=1/m_zoom;
				selectfillbrush.Color=Color.FromArgb(10,Color.CornflowerBlue);

				// A dotted band means a left-to-right, top-to-bottom drag that needs full
				// containment. A solid band means a reversed drag that also takes objects it only
				// touches.
				if(!m_inverseselection)
				{
					mp.DashPattern=new float[] {1,2,1,2};
				}
				mp.Color=Color.FromArgb(79,Color.Black);


				gc.SmoothingMode=SmoothingMode.AntiAlias;
				gc.FillRectangle(selectfillbrush,m_selectingRectangle);
				gc.DrawRectangle(mp,m_selectingRectangle);
				gc.SmoothingMode=SmoothingMode.Default;
			}
			
			selectfillbrush.Dispose();
			mp.Dispose();
		}
		private void DrawMessageText(Graphics gc)
		{
			if (this.DrawMessage)
			{
				StringFormat sf=new StringFormat();
				sf.LineAlignment=StringAlignment.Center;
				sf.Alignment=StringAlignment.Near;

				SizeF size = gc.MeasureString(this.Message,this.Font);
				// Places the balloon 21 units right of MessageLocation and centred 20 units below
				// it. At (100,100) with text 50 by 14, the box is at (121,113) and 56 by 21, and a
				// leader line runs from (100,100) to (121,123).
				Rectangle rect = new Rectangle(this.MessageLocation,size.ToSize());
				rect.X+=21;
				rect.Y+=20-(rect.Height/2);
				rect.Width+=6;
				rect.Height+=7;
				using (SolidBrush sb = new SolidBrush(this.MessageBackColor))
				{
					gc.FillRectangle(sb,rect);
					sb.Color = this.MessageColor;
					gc.DrawString(this.Message,this.Font,sb,rect,sf);


					gc.DrawLine(Pens.Black,this.MessageLocation,new Point(rect.X,rect.Y+rect.Height/2));

				}
				gc.DrawRectangle(Pens.Black,rect);

			}
		}

		private void DrawTopLayerBlocks(Graphics gc)
		{
			foreach (Block b in m_diagram.Blocks)
			{
				// A second pass after the connections, so what a block paints on its top layer
				// appears over the wires.
				b.PaintTopLayer(gc,m_zoom,m_selectedPin,DrawRunGrid,ref m_selectedObjects,ShowValues);
			}
		}
		private void DrawBlocks(Graphics gc)
		{
			//This area DOES the drawing job.
			foreach (Block b in m_diagram.Blocks)
			{
				b.Paint(gc,m_zoom,m_selectedPin,DrawRunGrid, ref m_selectedObjects,ShowValues);
			}
			if(m_drawRunGrid)
			{
				using (Pen p=new Pen(Color.Black,1/m_zoom))
				{
					int order=1;
					StringFormat sf=new StringFormat();
					

					sf.LineAlignment=StringAlignment.Center;
					sf.Alignment= StringAlignment.Center;

					foreach (Block b in m_diagram.Blocks)
					{
						// In run-grid mode each block flagged RunningProgram gets an orange
						// 30-unit circle at its centre, numbered from 1 in Blocks list order.
						if(b.RunningProgram)
						{
							Rectangle rect =new Rectangle(b.Rectangle.Left+(b.Rectangle.Width-30)/2,b.Rectangle.Top+(b.Rectangle.Height-30)/2,30,30);
							gc.FillEllipse(Brushes.Orange,rect);
							gc.DrawEllipse(p,rect);
							gc.DrawString(order.ToString(),this.Font,Brushes.Black,rect,sf);
							order++;
						}
					}
					sf.Dispose();
				}
			}
		}
		
		private void DrawToolTips(Graphics gc)
		{
			StringFormat sf;
			Rectangle rect=Rectangle.Empty;
			int w,h;

			if(Operation==Operations.Info)
			{
				bool draw=false;
				string s="";
				if(m_selectedConnection!=null)
				{
					// The Info tooltip for a connection shows its type, the start pin's address
					// and the absolute address as six hex digits plus H. An absolute address of
					// 6699 gives "001A2BH", and BIT pins add their bit number.
					s=Pin.GetTextType(m_selectedConnection.Type);

					Pin p=m_selectedConnection.FindStartPin;

					s+="\n";
					s+=p.Address+"\n";

					if(p.Type==Pin.Types.BIT)
					{
						s+=String.Format("{0:X6}H  Bit:{1}",p.AbsoluteAddress,p.Bit);
					}
					else
					{
						s+=String.Format("{0:X6}H",p.AbsoluteAddress);
					}
					draw=true;

				}
				else if(m_selectedblock != null)
				{		
					s=m_selectedblock.GetToolTip();
					draw=true;
				}
				if(draw)
				{
					sf=new StringFormat();
					sf.LineAlignment=StringAlignment.Center;
					sf.Alignment=StringAlignment.Near;
					gc.PageUnit=GraphicsUnit.Pixel;
					// Text wraps within 150 by 100 units. The box sits above and left of the
					// snapped cursor, with its lower-right corner 2 units past it.
					SizeF size = gc.MeasureString(s,this.Font,new Size(150,100),sf);
					w = (int)size.Width+5;
					h = (int)size.Height;

					int x=m_currentSnappedCursorPosition.X;
					int y=m_currentSnappedCursorPosition.Y;

					rect=new Rectangle(x-w+2,y-h+2,w,h);

					using(SolidBrush brush = new SolidBrush(SystemColors.Info))
					{
						gc.FillRectangle(brush,rect);
						brush.Color=Color.Black;
						gc.DrawString(s,this.Font,brush,rect,sf);
						using(Pen pen = new Pen(Color.Black))
						{
							pen.Width=1/m_zoom;				
							gc.DrawRectangle(pen,rect);
						}
					}
					sf.Dispose();
				}
			}

			if(Operation==Operations.Connect)
			{

				if (m_selectedPin!=null)
				{
					if(ConnectState == ConnectStates.Connecting || ConnectState == ConnectStates.Wait)
					{
						sf=new StringFormat();
						sf.LineAlignment=StringAlignment.Center;
						sf.Alignment=StringAlignment.Near;

						// While connecting, the hovered pin shows its type and direction. The box
						// goes above, below, left or right of the pin according to the pin's side,
						// so it does not cover the wire's approach.
						string s=Pin.GetTextType(m_selectedPin)+(m_selectedPin.Output?" OUT":" IN");

						gc.PageUnit=GraphicsUnit.Pixel;
						SizeF size = gc.MeasureString(s,this.Font,new Size(150,100),sf);
						w = (int)size.Width+5;
						h = (int)size.Height;

						if(m_selectedPin.Side==Pin.Sides.Top)
						{
							rect=new Rectangle(m_selectedPin.PinLocation.X,m_selectedPin.PinLocation.Y-5-h,w,h);
						}
						else if (m_selectedPin.Side==Pin.Sides.Bottom)
						{
							rect=new Rectangle(m_selectedPin.PinLocation.X,m_selectedPin.PinLocation.Y+5+h,w,h);
						}
						else if (m_selectedPin.Side==Pin.Sides.Left)
						{
							rect=new Rectangle(m_selectedPin.PinLocation.X-5-w,m_selectedPin.PinLocation.Y-15,w,h);
						}
						else
						{
							rect=new Rectangle(m_selectedPin.PinLocation.X+5,m_selectedPin.PinLocation.Y-15,w,h);

						}

						using(SolidBrush brush = new SolidBrush(SystemColors.Info))
						{
							gc.FillRectangle(brush,rect);
							brush.Color=Color.Black;
							gc.DrawString(s,this.Font,brush,rect,sf);
							using(Pen pen = new Pen(Color.Black))
							{
								pen.Width=1/m_zoom;				
								gc.DrawRectangle(pen,rect);
							}
						}
						sf.Dispose();
					}
				}
				// A hovered connection gets a type tooltip only when no wire is being built, since
				// clicking it then starts a branch.
				if(m_selectedConnection != null && ConnectState == ConnectStates.Wait)
				{
					sf=new StringFormat();
					sf.LineAlignment=StringAlignment.Center;
					sf.Alignment=StringAlignment.Near;

					string s=Pin.GetTextType(m_selectedConnection.FindStartPin);

					gc.PageUnit=GraphicsUnit.Pixel;
					SizeF size = gc.MeasureString(s,this.Font,new Size(150,100),sf);
					w = (int)size.Width+5;
					h = (int)size.Height;

					int x=m_currentSnappedCursorPosition.X;
					int y=m_currentSnappedCursorPosition.Y;

					rect=new Rectangle(x-5,y-10,w,h);

					using(SolidBrush brush = new SolidBrush(SystemColors.Info))
					{
						gc.FillRectangle(brush,rect);
						brush.Color=Color.Black;
						gc.DrawString(s,this.Font,brush,rect,sf);
						using(Pen pen = new Pen(Color.Black))
						{
							pen.Width=1/m_zoom;				
							gc.DrawRectangle(pen,rect);
						}
					}
					sf.Dispose();
				}
			}

		}
		private void DrawTexts(Graphics gc)
		{
			foreach(TextCell t in m_diagram.TextCells)
			{
				t.Paint(gc,m_zoom);
			}
		}

		#endregion

		
		#region Selection

		public void MakeVisible(Point p)
		{
			// Scrolls only when the point is inside the work area but outside the visible part.
			// The scroll position is then set so the point sits in the middle of the client area.
			// Reading AutoScrollPosition gives negative values and setting it takes positive ones,
			// hence the negation in r.
			if (m_insideRectangle.Contains(p))
			{
				Rectangle r=new Rectangle(-this.AutoScrollPosition.X,-this.AutoScrollPosition.Y,this.ClientRectangle.Width-MARGIN_LEFT,this.ClientRectangle.Height-MARGIN_TOP);
				if (!r.Contains(p))
				{
					this.AutoScrollPosition = new Point(p.X-this.ClientRectangle.Width/2,p.Y-this.ClientRectangle.Height/2);
				}
			}
		}
						
		public void AddToSelected(object selected)
		{
			// A duplicate is not added again, but the blink timer is still restarted and the
			// outline rebuilt. The 400 ms interval sets the pulse rate.
			if (!m_selectedObjects.Contains(selected))
			{
				if (selected is Block)
				{
					((Block)selected).Select(true);
				}
				if (selected is Connection)
				{
					((Connection)selected).Select(true);
				}
				m_selectedObjects.Add(selected);
			}
			
			
			tmr.Interval = 400;
			// Emptying the rectangle lets CalculateSelectionRectangle start again from the first
			// selected object instead of growing the old bounds.
			m_selectrect = Rectangle.Empty;
			MoveState = MoveStates.Selecting;
			CalculateSelectionRectangle();

			tmr.Start();
			m_selectedblink=false;
			this.Invalidate();

		}

		private void RemoveToSelected(object selected)
		{
			if (selected is Block)
			{
				((Block)selected).Select(false);
			}
			if (selected is Connection)
			{
				((Connection)selected).Select(false);
			}
			m_selectedObjects.Remove(selected);

			// Removing the last object falls back to ClearSelection, which also returns MoveState
			// to Wait and stops the blink timer.
			if(m_selectedObjects.Count==0)
			{
				ClearSelection();
			}

			m_selectrect = Rectangle.Empty;
			CalculateSelectionRectangle();

			this.Invalidate();
		}
		public void CalculateSelectionRectangle()
		{
			int c = 0; //counter
			// The bounding rectangle starts from the first object and is joined with every
			// object's bounds. The path gets a rectangle per text cell, each block's outline plus
			// its visible pin stubs, and only the selected segments of each connection.
			m_selectpath.Reset();

			//Set selection rectangle limits
			if (m_selectedObjects.Count > 0 && m_selectedObjects[0] is Block)
			{
				// A block counts with its pins, so selection bounds and the paste offset include
				// the pin stubs.
				m_selectrect = ((Block)m_selectedObjects[0]).RectangleWithPin;
			}
			if (m_selectedObjects.Count > 0 && m_selectedObjects[0] is Connection)
			{
				m_selectrect = ((Connection)m_selectedObjects[0]).Rectangle;
			}
			if (m_selectedObjects.Count > 0 && m_selectedObjects[0] is TextCell)
			{
				m_selectrect = ((TextCell)m_selectedObjects[0]).Rectangle;
			}

			Rectangle r;

			//Enrich selection rectangle
			foreach (object o in m_selectedObjects)
			{
				if (o is TextCell)
				{
					r = ((TextCell)o).Rectangle;
					m_selectrect=Rectangle.Union(r,m_selectrect);
					m_selectpath.StartFigure();
					m_selectpath.AddRectangle(r);
				}

				if (o is Block)
				{
					Block b=(Block)o;
					r = b.RectangleWithPin;
					m_selectrect=Rectangle.Union(r,m_selectrect);
					m_selectpath.StartFigure();
					// The block path is relative to the block's location. Pin points are shifted
					// into that frame, then the whole path is moved back to sheet coordinates. A
					// block at (90,45) with a pin at (85,60) adds the local point (-5,15).
					GraphicsPath path=b.Path.Clone() as GraphicsPath;
					foreach (Pin p in b.Pins)
					{
						if (!p.Hide)
						{
							Point p1=p.PinLocation;
							Point p2=p.PinEndLocation;
							p1.Offset(-b.Location.X,-b.Location.Y);
							p2.Offset(-b.Location.X,-b.Location.Y);
							path.StartFigure();
							path.AddLine(p1,p2);
							path.CloseFigure();
						}
					}
					path.Transform(new Matrix(1,0,0,1,b.Location.X,b.Location.Y));
					m_selectpath.AddPath(path,true);
				}

				if (o is Connection)
				{
					Connection cn = (Connection)o;
					for (int i=0;i<cn.Wire.Length-1;i++)
					{
						m_selectpath.StartFigure();
						if (cn.GetSelected(i))
						{
							m_selectpath.AddLine(cn.Wire[i],cn.Wire[i+1]);
						}
					}
				}
				c++;
			}
		}
		
		public void ClearSelection()
		{
			// The host is told first, then the state returns to Wait (new empty path) and blinking
			// stops. Each selected connection clears its segment flags and each block is
			// deselected.
			if(DeselectAllBlocks!=null)
			{
				DeselectAllBlocks(new EventArgs());
			}
			MoveState = MoveStates.Wait;

			tmr.Stop();
			foreach (object obj in m_selectedObjects)
			{
				if (obj is Connection)
				{
					((Connection)obj).ClearSelection();
				}
				if (obj is Block)
				{
					((Block)obj).Select(false);
				}
			}
			m_selectedObjects.Clear();
			this.Invalidate();
		}
		
		private void SelectRectangle(Rectangle rectangle)
		{
			if(!m_inverseselection)
			{
				// A forward drag needs full containment for blocks and text cells. Connections are
				// taken per interior bend point: only points 1 to Length-2 count, so a straight
				// two-point wire is never picked by the band.
				foreach (Block b in m_diagram.Blocks)
				{
					if (rectangle.Contains(b.Rectangle))
					{
						AddToSelected(b);
					}
				}
				foreach (TextCell t in m_diagram.TextCells)
				{
					if (rectangle.Contains(t.Rectangle))
					{
						AddToSelected(t);
					}
				}
				foreach (Connection c in m_diagram.Connections)
				{
					for (int i = 1 ; i < c.Wire.Length-1 ; i++)
					{
						if (rectangle.Contains(c.Wire[i]))
						{
							AddToSelected(c);
							c.SetSelected(i,true);
						}
					}
				}
			}
			else
			{
				foreach (Block b in m_diagram.Blocks)
				{
					// A reversed drag also takes blocks and text cells the rectangle only
					// overlaps; connections use the same bend-point test.
					if (rectangle.Contains(b.Rectangle) || rectangle.IntersectsWith(b.Rectangle))
					{
						AddToSelected(b);
					}
				}
				foreach (TextCell t in m_diagram.TextCells)
				{
					if (rectangle.Contains(t.Rectangle) || rectangle.IntersectsWith(t.Rectangle))
					{
						AddToSelected(t);
					}
				}
				foreach (Connection c in m_diagram.Connections)
				{
					for (int i = 1 ; i < c.Wire.Length-1 ; i++)
					{
						if (rectangle.Contains(c.Wire[i]))
						{
							AddToSelected(c);
							c.SetSelected(i,true);
						}
					}
				}
			}

		}
		#endregion


		#region Deletion
		private void DeleteConnection(Connection con,ref ArrayList deletedConnnections)
		{	
			int c=0;
			// Every connection reached is recorded, so DeleteSelection can later remove it from
			// the branch lists of surviving connections. Branches hanging off this connection are
			// deleted first, then both end pins are reset.
			deletedConnnections.Add(con);
			while(c < this.m_diagram.Connections.Count)
			{
					
				Connection c2 = (Connection)m_diagram.Connections[c];
				c++;

				if(c2 == con)
				{
					foreach (Connection con2 in con.Connections)
					{
						DeleteConnection(con2,ref deletedConnnections);
					}

					if(con.StartPin!=null)
					{
						con.StartPin.ResetPin();
					}
					 
					if(con.EndPin!=null)
					{
						con.EndPin.ResetPin();
					}
					
					m_diagram.Connections.Remove(con);
					con.Delete();
					c=0;
					break;
				}	
			}
		}
		private void DeleteSelection()
		{
			// Snapshots for undo, then scans blocks, connections and text cells in turn. After
			// each removal the scan restarts from index 0 because the list has changed. A deleted
			// block takes the connection on each of its pins with it, and DeleteBlock is raised
			// before it leaves the diagram.
			FillUndoStack();
			Block currentBlock;
			ArrayList deletedConnections=new ArrayList();
			TextCell currentTextCell;
			Connection currentConnection;
			int i=0;
			while(i < this.m_diagram.Blocks.Count)
			{
				currentBlock = (Block)this.m_diagram.Blocks[i];
				i++;
				foreach (object obj in m_selectedObjects)
				{
					if (currentBlock == obj)
					{
						foreach (Pin p in currentBlock.Pins)
						{
							DeleteConnection(p.Connection,ref deletedConnections);
						}
						if(DeleteBlock!=null)
						{
							DeleteBlock(new FBD.DeleteBlockArgs(currentBlock));
						}
						this.m_diagram.Blocks.Remove(currentBlock);
						i=0;
						break;
					}
				}
			}
			i=0;

			while(i < this.m_diagram.Connections.Count)
			{
				currentConnection = (Connection)this.m_diagram.Connections[i];
				i++;
				foreach (object obj in m_selectedObjects)
				{
					if (currentConnection == obj)
					{
						DeleteConnection(currentConnection,ref deletedConnections);
						i=0;
						break;
					}
				}
			}

			i=0;
			while(i < this.m_diagram.TextCells.Count)
			{
				currentTextCell = (TextCell)this.m_diagram.TextCells[i];
				i++;
				foreach (object obj in m_selectedObjects)
				{
					if (currentTextCell == obj)
					{
						this.m_diagram.TextCells.Remove(currentTextCell);
						i=0;
						break;
					}
				}
			}
			// Surviving connections drop any deleted connection from their branch lists, so no
			// branch points to a removed wire.
			for(i=0;i< this.Diagram.Connections.Count;i++)
			{
				Connection c1 = ((Connection)this.Diagram.Connections[i]);
				foreach(Connection c2 in deletedConnections)
				{
					if(c1.Connections!=null && c1.Connections.Contains(c2))
					{
						c1.Connections.Remove(c2);
					}
				}
			}
			ClearSelection();
		}
		#endregion
		#region Select
		private bool IsObjectSelected(object selected)
		{
			if (m_selectedObjects.Contains(selected))
			{
				return true;
			}
			return false;
		}
		private Connection InsideConnection(int x, int y,out int n)
		{
			n=-1;
			Point p = new Point(x,y);
			foreach (Connection c in m_diagram.Connections)
			{
				// The first connection that reports a hit wins, and n receives the index of the
				// segment hit.
				if (c.Contains(p,out n))
				{
					return c;
				}
			}
			return null;
		}
		private Block InsideBlock(int x, int y)
		{
			Block currentblock=null;
			Point p = new Point(x,y);
			
			// Blocks are painted in list order, so the last one is on top. Reversing the list for
			// the search and restoring it afterwards returns the topmost block: of overlapping A
			// then B, B is found.
			m_diagram.Blocks.Reverse();

			int i=0;
			while(i < this.m_diagram.Blocks.Count)
			{
				Block b = ((Block)(this.m_diagram.Blocks[i]));
				if (b.Rectangle.Contains(p))
				{
					currentblock=b;
                    break;
				}
				i++;
			}
			m_diagram.Blocks.Reverse();
			return currentblock;
		}
		private TextCell InsideTextCell(int x, int y)
		{
			Point p = new Point(x,y);
			foreach (TextCell t in m_diagram.TextCells)
			{
				if (t.Rectangle.Contains(p))
				{
					return t;
				}
			}
			return null;
		}
		private Pin InsidePin(int x,int y)
		{
			Pin selpin=null;
			Point p = new Point(x,y);

			Rectangle rblock;
			Rectangle rblockanything;

			foreach (Block b in m_diagram.Blocks)
			{
				rblockanything=b.RectangleWithPin;
				// Hits are tested on a 2-unit margin around each block with its pins, then on each
				// visible pin's rectangle grown by 2. The first pin found wins.
				rblock=new Rectangle(rblockanything.Left-2,rblockanything.Top-2,rblockanything.Width+4,rblockanything.Height+4);
				
				if (rblock.Contains(p))
				{
					Block blockselected=b;
					if (blockselected !=null )
					{
						foreach (Pin pin in blockselected.Pins)
						{
							if (!pin.Hide)
							{
								rblockanything=pin.Rectangle;
								rblock=new Rectangle(rblockanything.Left-2,rblockanything.Top-2,rblockanything.Width+4,rblockanything.Height+4);
								
								if(rblock.Contains(x,y))
								{
									selpin=pin;
									break;
								}
							}
						}
					}
					if (selpin!=null )
					{
						break;
					}
				}
				
			}
			return selpin;
		}


		#endregion

		#region Events
		//Keyboard
		protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
		{
            // Arrow keys are handled here, before dialog-key processing would use them. Outside
            // debug mode they move the selection one grid step; in debug mode every key goes to
            // EventOnDebug with the selected value pin. The base result is returned, so the key is
            // not marked handled.
            if (msg.Msg == WM_KEYDOWN || msg.Msg == WM_SYSKEYDOWN)
			{
				if (!m_debugmode)
				{
					switch (keyData)
					{
						case Keys.Down:
							this.MoveSelection(0,GRID_STEP);
							CalculateSelectionRectangle();
							break;
						case Keys.Up:
							this.MoveSelection(0,-GRID_STEP);
							CalculateSelectionRectangle();
							break;
						case Keys.Left:
							this.MoveSelection(-GRID_STEP,0);
							CalculateSelectionRectangle();
							break;
						case Keys.Right:
							this.MoveSelection(GRID_STEP,0);
							CalculateSelectionRectangle();
							break;
					}
				}
				else
				{
					if(m_selectedDebugAreaPin!=null && EventOnDebug!=null)
					{
						EventOnDebug(new FBD.EventOnDebugAreaArgs(m_selectedDebugAreaPin,m_selectedDebugAreaPin.Parent,keyData));
					}
				}
			}
			return base.ProcessCmdKey (ref msg, keyData);
		}

		public class EventOnDebugAreaArgs:EventArgs
		{
			/// <summary>
			/// Carries the pin whose value box is active, its parent block and the key pressed.
			/// </summary>
			public readonly Block Block;
			public readonly Pin Pin;
			public readonly Keys DebugAreaKey;
			public EventOnDebugAreaArgs(Pin pin,Block block,Keys debugAreaKey)
			{
				this.Block=block;
				this.Pin=pin;
				DebugAreaKey=debugAreaKey;
			}
		}
		public delegate void EventOnDebugAreaDelegate(FBD.EventOnDebugAreaArgs e);
		public event EventOnDebugAreaDelegate EventOnDebug;

		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			base.OnKeyPress(e);
		}
		protected override void OnKeyDown(KeyEventArgs e)
		{
			base.OnKeyDown(e);
			// The Shift state is recorded on every key down and up; mouse selection reads it to
			// toggle objects.
			m_shiftPressed=e.Shift;
			
			// F1 works even during remark editing; every later shortcut is skipped while a remark
			// is edited.
			if(e.KeyCode == Keys.F1)
			{
				this.m_mnuHelp_Click(this,new EventArgs());
				return;
			}

			if(m_remarkEditing==true)
				return;
		
			if(e.KeyCode == Keys.Z && e.Control && !m_debugmode)
			{
				this.Undo();
			}


			// Delete, Escape, Ctrl+C and Ctrl+X apply only when something is selected. Ctrl+X
			// copies through the menu item and then deletes. Ctrl+V applies only in Wait, when
			// nothing is selected.
			if(Operation==Operations.Move && MoveState == MoveStates.Selecting && !m_debugmode)
			{
				//Delete
				if(e.KeyCode == Keys.Delete)
				{
					DeleteSelection();
				}
				//undo selection
				if(e.KeyCode == Keys.Escape)
				{
					ClearSelection();
				}
				if(e.KeyCode == Keys.C && e.Control)
				{
					this.m_mnuCopy.PerformClick();
				}
				if(e.KeyCode == Keys.X && e.Control)
				{
					this.m_mnuCopy.PerformClick();
					DeleteSelection();
					return;
				}
			}
			else if(Operation==Operations.Move && MoveState == MoveStates.Wait && !m_debugmode)
			{
				if(e.KeyCode == Keys.V && e.Control)
				{
					this.m_mnuPaste.PerformClick();
					return;
				}
			}

			if(Operation == Operations.Connect && ConnectState == ConnectStates.Connecting && !m_debugmode)
			{
				if(e.KeyCode == Keys.Back)
				{
					// Backspace removes the last bend. The open end is then realigned with the new
					// last segment, moving along y if it is vertical and along x otherwise. With
					// only the start segment left, the wire is cleared and wiring ends.
					if ( m_wiringConnection.Wire.Length > 2)
					{
						m_wiringConnection.RemoveLastPoint();
						m_lastVertical=m_wiringConnection.IsLastLineVertical();
						if(m_lastVertical)
						{
							m_wiringConnection.MoveLastPoint(m_wiringConnection.LastPoint.X, m_currentSnappedCursorPosition.Y);
						}
						else
						{
							m_wiringConnection.MoveLastPoint(m_currentSnappedCursorPosition.X, m_wiringConnection.LastPoint.Y);
						}
						this.Invalidate();
					}
					else
					{
						m_wiringConnection.Clear();
						ConnectState = ConnectStates.Wait;
					}
				}
				
				if(e.KeyCode == Keys.Escape)
				{
					EscapeConnect();
				}
			}

		}

		public void EscapeConnect()
		{
			// The wire may already be in the diagram, so it is removed there. If it started as a
			// branch, it is also removed from its parent connection's branch list.
			if (m_wiringConnection!=null)
			{
				m_wiringConnection.Clear();
				this.Diagram.Connections.Remove(m_wiringConnection);

				if(m_wiringConnection.StartConnection!=null)
				{
					m_wiringConnection.StartConnection.Connections.Remove(m_wiringConnection);
				}

				ConnectState = ConnectStates.Wait;
			}
		}
		protected override void OnKeyUp(KeyEventArgs e)
		{
			base.OnKeyUp(e);
			m_shiftPressed=e.Shift;
		}

		//Mouse
		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			
			// Converts client pixels to sheet units and snaps toward zero. At zoom 2, inside left
			// 16, margin 5 and no scroll, e.X 205 gives (205-5-32)/2 = 84, and 84 - 84%9 = 81. C#
			// remainder keeps the sign, so -5 snaps to 0.
			int x = (int)((e.X-MARGIN_LEFT-(int)(m_insideRectangle.Left*m_zoom)-AutoScrollPosition.X)/m_zoom);
			int y = (int)((e.Y-MARGIN_TOP-(int)(m_insideRectangle.Top*m_zoom)-AutoScrollPosition.Y)/m_zoom);

			m_currentCursorPosition=new Point(x,y);

			int dx=(x%GRID_STEP);
			int dy=(y%GRID_STEP);
			x-=dx;
			y-=dy;

			m_currentSnappedCursorPosition=new Point(x,y);

			// Handlers get a copy of the event carrying the snapped coordinates; they also read
			// the stored positions directly.
			MouseEventArgs e2=new MouseEventArgs(e.Button,e.Clicks,x,y,e.Delta);

			if (m_remarkEditing==true)
			{
				this.RemarkEditOnMouseMove(e2);
				return;
			}
			else
			{

				if(Operation == Operations.Move && !m_debugmode)
				{
					this.MoveOnMouseMove(e2);
				}
				else if(Operation == Operations.Connect && !m_debugmode)
				{
					this.ConnectOnMouseMove(e2);
				}
				// Info handling runs even in debug mode, while Move and Connect are suppressed
				// there.
				if(Operation == Operations.Info)
				{
					this.InfoOnMouseMove(e2);
				}
			}

			if(CoordinateChange!=null)
			{
				// Reports the cursor as a block-grid cell, clamped at 0 so positions in the frame
				// band never go negative.
				this.CoordinateChange(new MouseEventArgs(e.Button,e.Clicks,Math.Max(x/Drawable.BLOCK_SIZE,0),Math.Max(y/Drawable.BLOCK_SIZE,0),e.Delta));
			}
		}
		protected override void OnMouseDown(MouseEventArgs e)
		{
			this.DrawMessage=false;
			base.OnMouseDown(e);
			// Same conversion as in OnMouseMove. Move handling runs even in debug mode so value
			// boxes can be clicked, and the raw event is passed too so the context menu opens at
			// the real pixel.
			int x = (int)((e.X-MARGIN_LEFT-(int)(m_insideRectangle.Left*m_zoom)-AutoScrollPosition.X)/m_zoom);
			int y = (int)((e.Y-MARGIN_TOP-(int)(m_insideRectangle.Top*m_zoom)-AutoScrollPosition.Y)/m_zoom);

			m_currentCursorPosition=new Point(x,y);

			int dx=(x%GRID_STEP);
			int dy=(y%GRID_STEP);
			x-=dx;
			y-=dy;

			m_currentSnappedCursorPosition=new Point(x,y);

			MouseEventArgs e2=new MouseEventArgs(e.Button,e.Clicks,x,y,e.Delta);
			if (m_remarkEditing==true)
			{
				this.RemarkEditOnMouseDown(e2,e);
			}
			else
			{
				if(Operation == Operations.Move)
				{
					this.MoveOnMouseDown(e2,e);
				}
				
				if (Operation == Operations.Connect && !m_debugmode)
				{
					this.ConnectOnMouseDown(e2);
				}


				if(Operation ==  Operations.Info)
				{
					this.InfoOnMouseDown(e2);
				}
			}
		}
		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);

			// OnMouseUp passes the raw event; its handlers use the positions stored by the last
			// move or press.
			if (m_remarkEditing==true)
			{
				this.RemarkEditOnMouseUp(e);
			}
			else
			{
				if(Operation == Operations.Move)
				{
					this.MoveOnMouseUp(e);
				}
			}
		}
		
		private void MoveOnMouseMove(MouseEventArgs e)
		{
			int x = m_currentSnappedCursorPosition.X;
			int y = m_currentSnappedCursorPosition.Y;
			if (e.Button == MouseButtons.Left)
			{
				if (MoveState == MoveStates.Wait || MoveState == MoveStates.Selecting)
				{						
					if (m_drawSelectingRectangle) 
					{
						int startx;
						int starty;
						// The band is normalised to a positive width and height. Dragging left or
						// up from the anchor sets m_inverseselection.
						int width = Math.Abs(x - m_startSelectionPosition.X);
						int height = Math.Abs(y - m_startSelectionPosition.Y);

						m_inverseselection=false;

						//start x & y
						if (x - m_startSelectionPosition.X >= 0)
						{
							startx = m_startSelectionPosition.X;
						}
						else
						{
							m_inverseselection=true;
							startx = m_startSelectionPosition.X - width;
						}
						if (y - m_startSelectionPosition.Y >= 0)
						{
							starty = m_startSelectionPosition.Y;
						}
						else
						{
							m_inverseselection=true;
							starty = m_startSelectionPosition.Y - height;
						}

						// selection rectangle
						m_selectingRectangle = new Rectangle(startx,starty,width,height);
						this.Invalidate();
					}
				}
			}

			if (e.Button == MouseButtons.None)
			{
				if(MoveState == MoveStates.Selecting || MoveState == MoveStates.Wait)
				{		
					// With no button pressed, the hand cursor shows over anything selectable.
					// Connection hits use the unsnapped position.
					int cc;

					//in shape
					if (this.InsideBlock(x, y) != null ||
						this.InsideTextCell(x, y) != null ||
						this.InsideConnection(m_currentCursorPosition.X, m_currentCursorPosition.Y, out cc) != null)
					{
						this.Cursor = Cursors.Hand;
					}
					else
					{
						this.Cursor = Cursors.Arrow;
					}
				}
			}
			//selection moved
			if (e.Button == MouseButtons.Left && m_selectedObjects.Count > 0)
			{
				if (MoveState == MoveStates.Selecting || MoveState == MoveStates.Paste)
				{
					// start position of selection
					m_offsetMovingDelta  = new Size(x-(int)m_selectpath.PathPoints[0].X,y-(int)m_selectpath.PathPoints[0].Y);
					m_startSelectionPosition = new Point(x, y);
					m_startSelectionMovePosition = new Point(x, y);

					MoveState = MoveStates.Moving;
					this.Invalidate();
				}
				else if (MoveState == MoveStates.Moving)
				{
					m_selectrect.Location=new Point(x-m_offsetMovingDelta.Width,y-m_offsetMovingDelta.Height);
					
					m_selectpath.Transform(new Matrix(1,0,0,1,x-m_startSelectionMovePosition.X,y-m_startSelectionMovePosition.Y));
					m_startSelectionMovePosition = new Point(x, y);
					this.Invalidate();
				}

			}
		}
		
		private void MoveOnMouseDown(MouseEventArgs e,MouseEventArgs olde)
		{
			if (e.Button == MouseButtons.Left)
			{
				// Clicking a value box of a pin on an already selected block makes that pin the
				// debug target and stops there. Any other click clears the debug target.
				int x = m_currentSnappedCursorPosition.X;
				int y = m_currentSnappedCursorPosition.Y;

				Block b = null;
				TextCell t = null;
				foreach (object obj in m_selectedObjects)
				{
					if(obj is Block)
					{
						foreach(Pin p in((Block)obj).Pins)
						{
							if(p.ValueToShow!="")
							{
								if(p.ValueToShowRect.Contains(x,y))
								{
									if(m_selectedDebugAreaPin != null)
									{
										m_selectedDebugAreaPin.DebugSelected=false;
									}
									p.DebugSelected=true;
									m_selectedDebugAreaPin = p;
									return;
								}
							}
						}
					}
				}
				if(m_selectedDebugAreaPin != null)
				{
					m_selectedDebugAreaPin.DebugSelected=false;
				}
				m_selectedDebugAreaPin=null;


				if (MoveState == MoveStates.Selecting || MoveState == MoveStates.Wait)
				{		
						
					
					// Hit priority is text cell, then block, then connection; empty space clears
					// the selection and starts a rubber band. Without Shift a new hit replaces the
					// selection; with Shift a selected block or connection segment is toggled off.
					m_selectedConnection = InsideConnection(m_currentCursorPosition.X, m_currentCursorPosition.Y,out m_selectedConnectionLine);
					b = InsideBlock(x, y);
					t = InsideTextCell(x, y);
					if (t != null)
					{
						if (!IsObjectSelected(t))
						{
							if (!m_shiftPressed) 
								ClearSelection();

							AddToSelected(t);
						}
					}
					else if (b!=null)
					{
						if (!IsObjectSelected(b))
						{
							if (!m_shiftPressed) 
								ClearSelection();
			
							AddToSelected(b);

							if (this.SelectNewBlock!=null)
								SelectNewBlock(new ClickOnBlockArgs(b));
						}
						else if (m_shiftPressed)
						{
							RemoveToSelected(b);
						}
					}
					else if (m_selectedConnection!=null)
					{												
						if (!m_selectedConnection.GetSelected(m_selectedConnectionLine))
						{
							if (!m_shiftPressed) 
								ClearSelection();

							m_selectedConnection.SetSelected(m_selectedConnectionLine,true);
							AddToSelected(m_selectedConnection);
						}
						else if(m_shiftPressed)
						{
							m_selectedConnection.SetSelected(m_selectedConnectionLine,false);
							CalculateSelectionRectangle();
							// A connection leaves the selection only when its last selected
							// segment is toggled off.
							if(!m_selectedConnection.ExistLineSelected())
							{
								RemoveToSelected(m_selectedConnection);
							}
						}
					}
					else
					{
						ClearSelection();

						if (!m_drawSelectingRectangle)
						{
							m_drawSelectingRectangle = true;
							m_startSelectionPosition = new Point(x, y);
							m_selectingRectangle = new Rectangle(x, y, 1, 1);
						}
						
					}
				}
			}
			else if(e.Button == MouseButtons.Right && MoveState == MoveStates.Moving)
			{
				// A right click during a drag abandons it by clearing the selection.
				this.ClearSelection();
			}
			else if(e.Button == MouseButtons.Right && MoveState != MoveStates.Moving)
			{
				
				MenuControl();
				ArrayList menus=null;
				// For a single selected object the host may add items through BeforeMenuShow,
				// styled after the first menu item. They are removed again after Show returns, so
				// they do not build up.
				if(BeforeMenuShow != null && m_selectedObjects.Count==1)
				{
					menus = new ArrayList(3);
					BeforeMenuShow(this,new FBD.BeforeMenuShowArgs(m_selectedObjects[0],menus,(GraphicMenuItem)this.menu.MenuItems[0]));
					foreach(MenuItem m in menus)
					{
						menu.MenuItems.Add(m);
					}
				}
				this.menu.Show(this, new System.Drawing.Point(olde.X, olde.Y));
				if(menus != null && menus.Count>0)
				{
					foreach(MenuItem m in menus)
					{
						this.menu.MenuItems.Remove(m);
					}
					menus.Clear();
				}
				
			}
		}
		private void MoveOnMouseUp(MouseEventArgs e)
		{
			int x = m_currentSnappedCursorPosition.X;
			int y = m_currentSnappedCursorPosition.Y;

			// Snapshots for undo, then moves everything by the total drag. A drag from (90,45) to
			// (117,63) moves the selection by (27,18), after which the outline is rebuilt from the
			// objects.
			if (MoveState == MoveStates.Moving)
			{
				//Move selection
				FillUndoStack();
				MoveSelection(x - m_startSelectionPosition.X,y - m_startSelectionPosition.Y);
				MoveState = MoveStates.Selecting;
				CalculateSelectionRectangle();
				this.Invalidate();
			}
			else
			{
				if (m_drawSelectingRectangle)
				{
					if (MoveState == MoveStates.Wait || MoveState == MoveStates.Selecting)
					{
						m_drawSelectingRectangle = false;
						// Releasing a rubber band selects what it covers; with a forward drag that
						// adds to the current selection.
						SelectRectangle(m_selectingRectangle);
						this.Invalidate();
					}
				}

			}
		}
		
		public void MoveSelection(int dx, int dy)
		{
			// Blocks move first and collect the connections they already dragged along, so a
			// selected connection in that list is not moved twice. CheckConnection then lets the
			// diagram update its connections.
			ArrayList blockconnections=new ArrayList();
			foreach (object o in m_selectedObjects)
			{
				if (o is Block)
				{
					((Block)o).Move(dx,dy,ref blockconnections);
				}
				if (o is TextCell)
				{
					((TextCell)o).Location.Offset(dx,dy);
				}
			}
			
			foreach (object o in m_selectedObjects)
			{
				if (o is Connection && !blockconnections.Contains(o))
				{
					((Connection)o).Move(dx,dy);
				}
			}
			m_diagram.CheckConnection();
			this.Invalidate();
		}

		private void tmr_Tick(object sender, System.EventArgs e)
		{
			// Each tick flips the blink phase and repaints; Start keeps the timer running.
			this.m_selectedblink=!m_selectedblink;
			if(m_selectedblink)
			{
				m_backselectedcolor=Color.FromArgb(10,250,250,250);
			}
			else
			{
				m_backselectedcolor=Color.FromArgb(70,50,50,50);
			}
			this.Invalidate();
			tmr.Start();
		}
		private void ConnectOnMouseMove(MouseEventArgs e)
		{
			int x = m_currentSnappedCursorPosition.X;
			int y = m_currentSnappedCursorPosition.Y;

			// A hovered pin is kept only if it is not yet connected. Before wiring starts, a
			// hovered connection is also tracked as a possible branch point.
			m_selectedPin=InsidePin(m_currentSnappedCursorPosition.X,m_currentSnappedCursorPosition.Y);
			if(m_selectedPin!=null && m_selectedPin.Connected)
			{
				m_selectedPin=null;
			}

			if(this.ConnectState==ConnectStates.Wait)
			{
				m_selectedConnection=InsideConnection(m_currentSnappedCursorPosition.X,m_currentSnappedCursorPosition.Y, out m_selectedConnectionLine);
			}

			if(ConnectState==ConnectStates.Connecting)
			{
				if(m_selectedPin!=null)
				{
					// While wiring, the hovered pin is rejected in several cases: its base type
					// (low four bits) differs; both are structures with different non-empty names
					// or both names empty; both pins face the same way from a pin start; or both
					// parent blocks are among the four listed kinds, compared by runtime type
					// name.
					if(((int)m_selectedPin.Type & 15) != ((int)m_wiringConnection.Type & 15))
					{
						m_selectedPin=null;
					}
						// Controllo se il pin selezionato e' una struttura
						// Controllo se entrambi i pin uno e' di tipo strcuttura
					else if((m_selectedPin.Type & Pin.Types.STRUCTURE) == Pin.Types.STRUCTURE &&
						// Hanno lo stesso tipo di strutturazione e hanno anche strutturazioni effettive
						m_selectedPin.Type == m_wiringConnection.Type && m_selectedPin.StructureName != ""
						&& m_wiringConnection.FindStartPin.StructureName != ""
						// effettive e non corrispondenti
						&& m_selectedPin.StructureName != m_wiringConnection.FindStartPin.StructureName)
					{
						m_selectedPin=null;
					}
					else if((m_selectedPin.Type & Pin.Types.STRUCTURE) == Pin.Types.STRUCTURE &&
						// Hanno lo stesso tipo di strutturazione e uno di loro ha una strutturazione effettiva mentre l'altro no
						m_selectedPin.Type == m_wiringConnection.Type && m_selectedPin.StructureName == ""
						&& m_wiringConnection.FindStartPin.StructureName == "")
					{
						m_selectedPin=null;
					}
					else if(m_wiringConnection.StartFromPin==true && m_selectedPin.Output==m_wiringConnection.StartPin.Output)
					{
						m_selectedPin=null;
					}
					else if(m_selectedPin.Parent!=null && m_wiringConnection.FindStartPin.Parent !=null)
					{

						string[] ArrayTypes  = new string[] { "IOBlock",
							"FixedAddressBlock",
							"VariableBlock",
							"XExchangeIOTXBlock"};

						string parent1=m_selectedPin.Parent.GetType().Name;
						string parent2=m_wiringConnection.FindStartPin.Parent.GetType().Name;
						bool found = false;
						for(int a=0;a<ArrayTypes.Length;a++)
						{
							for(int b=0;b<ArrayTypes.Length;b++)
							{
								if(parent1==ArrayTypes[a] && parent2 ==ArrayTypes[b])
								{
									m_selectedPin=null;
									found=true;
									break;
								}
							}
							if(found)
							{
								break;
							}
						}

					}
				}

				// The open end follows the cursor along one axis only, which keeps the last
				// segment vertical or horizontal as recorded in m_lastVertical.
				if(m_lastVertical)
				{
					m_wiringConnection.MoveLastPoint(m_wiringConnection.LastPoint.X, y);
				}
				else
				{
					m_wiringConnection.MoveLastPoint(x, m_wiringConnection.LastPoint.Y);
				}
				
			}
			this.Invalidate();
		}
		private void ConnectOnMouseDown(MouseEventArgs e)
		{

			int x = m_currentSnappedCursorPosition.X;
			int y = m_currentSnappedCursorPosition.Y;

			// A left click in Wait starts a wire at the hovered pin's exact location, or a branch
			// at the snapped point of the hovered connection, and switches to Connecting.
			if (ConnectState==ConnectStates.Wait && e.Button==MouseButtons.Left)
			{
				if (m_selectedPin != null)
				{
					//connection start point
					m_wiringConnection = new Connection();
					Point p = m_selectedPin.PinLocation;
					m_wiringConnection.AddStartPointFromPin(p.X, p.Y, m_selectedPin);
					ConnectState = ConnectStates.Connecting;
					return;
				}

				if(m_selectedConnection!=null)
				{
					m_wiringConnection = new Connection();
					m_wiringConnection.Connected=true;
					m_wiringConnection.AddStartPointFromConnection(x,y,m_selectedConnection);
					ConnectState = ConnectStates.Connecting;
					return;
				}
			}
			else if (ConnectState==ConnectStates.Connecting && e.Button== MouseButtons.Left)
			{
				//selected for end connection
				if (m_selectedPin != null)
				{
					//copy struct name when connecting
					if((m_selectedPin.Type & Pin.Types.STRUCTURE) == Pin.Types.STRUCTURE)
					{
						if(m_selectedPin.StructureName=="")
						{
							m_selectedPin.StructureName2=m_wiringConnection.FindStartPin.StructureName;
						}
						if(m_wiringConnection.FindStartPin.StructureName=="")
						{
							m_wiringConnection.FindStartPin.StructureName2=m_selectedPin.StructureName;
						}
					}

					Point p = m_selectedPin.PinLocation;
					m_wiringConnection.AddPoint(x, y);
					// Adds the clicked point, then an elbow if the pin is not aligned on either
					// axis, so the final approach is orthogonal. From a vertical segment ending at
					// (90,45) toward a pin at (120,63), the elbow is (120,45).
					if ((p.X != x) && (p.Y != y))
					{
						if (m_wiringConnection.IsLastLineVertical())
						{
							m_wiringConnection.AddPoint(p.X, y);
						}
						else
						{
							m_wiringConnection.AddPoint(x, p.Y);
						}
					}
					m_wiringConnection.AddEndPointToPin(p.X, p.Y, m_selectedPin, m_diagram);
					// The finished wire enters the diagram only here; until then it lives only in
					// m_wiringConnection.
					m_diagram.Connections.Add(m_wiringConnection);
					ConnectState = ConnectStates.Wait;
					return;
				}
				//end point optional

				//vertical?
				m_wiringConnection.AddPoint(x,y);
				// A click on empty space adds a bend, and its orientation decides which axis the
				// next open segment follows.
				m_lastVertical=m_wiringConnection.IsLastLineVertical();
			}
		}
		private void InfoOnMouseDown(MouseEventArgs e)
		{
			int x = m_currentSnappedCursorPosition.X;
			int y = m_currentSnappedCursorPosition.Y;


			m_selectedConnection = null;
			// Connections take priority. The block is looked up only when no connection is hit,
			// and both are cleared on the next move, so a tooltip shows until the mouse moves.
			m_selectedConnection = InsideConnection(m_currentSnappedCursorPosition.X,m_currentSnappedCursorPosition.Y, out m_selectedConnectionLine);
			if(m_selectedConnection==null)
			{
				m_selectedblock = InsideBlock(x,y);
			}

			this.Invalidate();
		}
		private void InfoOnMouseMove(MouseEventArgs e)
		{
			m_selectedConnection = null;
			m_selectedblock=null;
			this.Invalidate();
		}
		private void RemarkEditOnMouseMove(MouseEventArgs e)
		{
			int x = m_currentSnappedCursorPosition.X;
			int y = m_currentSnappedCursorPosition.Y;
			Block b = (Block)m_selectedObjects[0];
			// Remark area in sheet units: the block location plus the remark offset, with the
			// remark size.
			Rectangle r= new Rectangle(b.Location.X+b.RemarkLocation.X,b.Location.Y+b.RemarkLocation.Y,b.RemarkSize.Width,b.RemarkSize.Height);


			if(e.Button == MouseButtons.Left)
			{
				if(m_editremarkstate==EditRemarkStates.Moving)
				{
					b.RemarkLocation=new Point(x-b.Location.X-this.m_startSelectionMovePosition.X,y-b.Location.Y-this.m_startSelectionMovePosition.Y);
					this.Invalidate();
				}

				if(m_editremarkstate==EditRemarkStates.ResizeH)
				{
					// Resizing applies only if the size stays above one grid step. With height 27
					// and bottom at 100, a cursor at y 81 would give 8 and is ignored.
					if(b.RemarkSize.Height+(y-r.Bottom)>GRID_STEP)
					{
						b.RemarkSize.Height+=y-r.Bottom;
						this.Invalidate();
					}
				}

				if(m_editremarkstate==EditRemarkStates.ResizeW)
				{
					if(b.RemarkSize.Width+(x-r.Right)>GRID_STEP)
					{
						b.RemarkSize.Width+=x-r.Right;
						this.Invalidate();
					}
				}
			}
			if(m_editremarkstate==EditRemarkStates.Wait)
			{
				// In Wait, being within two grid steps of the right edge offers width resize, then
				// the bottom edge offers height resize, then the inside offers moving. Pressing
				// the left button enters that state, and the cursor shape shows which one is
				// active.
				if(System.Math.Abs(e.X-r.Right)<2*GRID_STEP)
				{
					if(e.Button==MouseButtons.Left)
					{
						m_editremarkstate=EditRemarkStates.ResizeW;
					}
					this.Cursor=Cursors.SizeWE;
					return;
				}
				if(System.Math.Abs(e.Y-r.Bottom)<2*GRID_STEP)
				{
					if(e.Button==MouseButtons.Left)
					{
						m_editremarkstate=EditRemarkStates.ResizeH;
					}
					this.Cursor=Cursors.SizeNS;
					return;
				}
				if(r.Contains(x,y))
				{
					if(e.Button==MouseButtons.Left)
					{
						// Stores where inside the remark it was grabbed, so moving keeps that
						// point under the cursor instead of jumping to the corner.
						m_startSelectionMovePosition=new Point(x-b.RemarkLocation.X-b.Location.X,y-b.RemarkLocation.Y-b.Location.Y);
						m_editremarkstate=EditRemarkStates.Moving;
					}
					this.Cursor=Cursors.SizeAll;
					return;
				}

				this.Cursor=Cursors.Arrow;
			}
		}
		private void RemarkEditOnMouseDown(MouseEventArgs e,MouseEventArgs olde)
		{
			if(e.Button == MouseButtons.Right)
			{
				// During remark editing a right click shows the colour and confirm menu instead of
				// the normal one.
				this.mnuText.Show(this, new System.Drawing.Point(e.X, e.Y));
			}
		}
		private void RemarkEditOnMouseUp(MouseEventArgs e)
		{
			this.m_editremarkstate=EditRemarkStates.Wait;
		}
		#endregion
		#region Menu

		public class BeforeMenuShowArgs:EventArgs
		{
			public object Drawable;
			public ArrayList MenusToAdd;
			public Color BackgroudColorLeft;
			public Color BackgroudColorRight;
			public Font Font;
			public BeforeMenuShowArgs(object drawable,ArrayList menustoadd,GraphicMenuItem menu)
			{
				// With no template item, the defaults match the colours and font CreateMenu uses.
				this.MenusToAdd=menustoadd;
				this.Drawable=drawable;
				if(menu!=null)
				{
					this.BackgroudColorLeft=menu.BackgroudColorLeft;
					this.BackgroudColorRight=menu.BackgroudColorRight;
					this.Font=menu.Font;
				}
				else
				{
					this.BackgroudColorLeft=Color.FromArgb(230,230,230);
					this.BackgroudColorRight=Color.White;
					this.Font=SystemInformation.MenuFont;
				}
			}
		}
		public delegate void BeforeMenuShowDelegate(object sender, FBD.BeforeMenuShowArgs e);

		private void MenuControl()
		{
			// Editing items need a selection and no debug mode. Undo needs a snapshot. Edit remark
			// needs exactly one block with a non-empty, visible remark. Help needs exactly one
			// selected object.
			this.m_mnuUndo.Enabled=(this.m_undostack.Count>0 && !m_debugmode);
			this.m_mnuCopy.Enabled=(this.m_selectedObjects.Count>0 && !m_debugmode);
			this.m_mnuSave.Enabled=(this.m_selectedObjects.Count>0 && !m_debugmode);
			this.m_mnuCut.Enabled=(this.m_selectedObjects.Count>0 && !m_debugmode);
			this.m_mnuDelete.Enabled=(this.m_selectedObjects.Count>0  && !m_debugmode);

			this.m_mnueditRemark.Visible=(m_selectedObjects.Count == 1 && m_selectedObjects[0] is Block && ((Block)m_selectedObjects[0]).Remark!="" && ((Block)m_selectedObjects[0]).ShowRemark && !m_debugmode);
			this.m_mnusepRemark.Visible=m_mnueditRemark.Visible;

			//Paste:  Check if Clipboard contain data (Mono gives no data object for an empty clipboard)
			IDataObject ClipboardData = Clipboard.GetDataObject();
			// Paste is enabled by the clipboard format alone; m_copyDiagram is not considered
			// here.
			this.m_mnuPaste.Enabled=(ClipboardData != null && ClipboardData.GetDataPresent("Diagram") && !m_debugmode);

			this.m_mnuHelp.Enabled = (this.m_selectedObjects.Count==1);
			m_mnuDisconnectBlock.Enabled=(this.m_selectedObjects.Count == 1 && this.m_selectedObjects[0] is Block && !m_debugmode);
		}
		#endregion
		//Paste
		private void m_mnuPaste_Click(object sender, EventArgs e)
		{
			// Without a cached source the clipboard bytes are deserialized and kept in the static
			// field, so later pastes reuse them until the next copy clears it.
			if (m_copyDiagram==null)
			{
				//We have to get it from clipboard
				IDataObject ClipboardData = Clipboard.GetDataObject();
				if(ClipboardData.GetDataPresent("Diagram"))
				{
					System.IO.MemoryStream s = new System.IO.MemoryStream((byte[])ClipboardData.GetData("Diagram"));

					m_copyDiagram=(Diagram)(new BinarySerializer()).Deserialize(s);
					s.Close();
				}
			}
			if (m_copyDiagram==null)
				return;

			// The host may cancel the paste. The stored copy source is handed over and emptied
			// either way.
			if(CheckDropBlock!=null)
			{
				FBD.CheckDropBlockEventArgs args = new FBD.CheckDropBlockEventArgs();
				args.CompatibleCopySource=m_compatiblecopysource;
				m_compatiblecopysource=null;
				this.CheckDropBlock(args);
				if(args.Cancel)
				{
			      return;
				}
			}

			FillUndoStack();

			this.ClearSelection();
			// Snapshots for undo, clears the selection and enters the Paste state, so the first
			// drag after pasting moves the pasted objects.
			this.MoveState=MoveStates.Paste;
			
			ArrayList blocks=new ArrayList();

			Diagram sourceDiagram=m_copyDiagram;

			Block b=null;
			foreach (Block b1 in sourceDiagram.Blocks)
			{
				// Each block is cloned into this diagram. Pins marked Trunc were cut off from
				// outside connections when copied, so they lose their OldID and connected state.
				b=(Block)b1.Clone(m_diagram);
				foreach(Pin p in b.Pins)
				{
					if(p.Trunc)
					{
						p.OldID=0;
						p.Connected=false;
					}
				}
				m_diagram.AddBlock(b);

				//Assign names (Cloning)
				if(!b.Name.Contains("?"))
				{
					//Start of element numeration
					int digits=0;
					// Counts trailing digit characters of the name. For a numerable block "ADD12"
					// becomes "ADD?", which marks it for renumbering. Names that already contain
					// "?" are left as they are.
					while(true)
					{
						char c = b.Name[b1.Name.Length-1-digits];
						
						if(c<'0' || c>':')
						{
							break;
						}
						digits++;
					}
				
					if(b.NumerableName)
					{
						b.Name=b.Name.Substring(0,b1.Name.Length-digits)+"?";
					}
				}
		
				foreach(Pin p in b.Pins)
				{
					p.ResetAddress();
					// Addresses are reset, and a pin whose connection was not part of the copied
					// diagram is reset as well.
					if(p.Connected && !sourceDiagram.Connections.Contains(p.Connection))
					{
						p.ResetPin();
					}
				}
				//AddBlock
				AddToSelected(b);
				blocks.Add(b);
			}

			foreach (object obj in sourceDiagram.Connections)
			{
				Connection c = (Connection)((Connection)obj).Clone(m_diagram);

				//don't add connections more than once
				if(!m_diagram.Connections.Contains(c))
				{
					m_diagram.Connections.Add(c);
					c.SelectAll();
					AddToSelected(c);
				}
				else
				{
					if(c.StartPin!=null)
					{
						c.StartPin.OldID=0;
					}
					if(c.EndPin!=null)
					{
						c.EndPin.OldID=0;
					}
				}

			}

			// CompleteClone runs on every connection in the diagram. Then the paste markers
			// (oldID, PasteElaboration) are cleared, so the next paste starts fresh.
			foreach(object c in m_diagram.Connections)
			{
				((Connection)c).CompleteClone(m_diagram);
			}
			foreach(Connection c in m_diagram.Connections)
			{	
				c.oldID=0;
				c.PasteElaboration=false;
			}

			foreach (object obj in sourceDiagram.TextCells)
			{
				TextCell t = (TextCell)((TextCell)obj).Clone();
				m_diagram.AddTextCell(t);

				//Fix autoclone size
				Graphics g = this.CreateGraphics();
				// Painting once on a temporary surface lets the cloned text cell measure itself
				// before it is selected.
				t.Paint(g,m_zoom);
				g.Dispose();

				AddToSelected(t);
			}
			// Pins left without a connection drop their OldID too.
			foreach(object obj in m_diagram.Blocks)
			{
				foreach(Pin p in ((Block)obj).Pins)
				{
					if(p.Connection==null)
					{	
						p.OldID=0;
					}
				}
			}
			// Moves the pasted group so its bounding rectangle's top-left lands on the snapped
			// cursor. Bounds at (300,200) with the cursor at (90,45) move everything by
			// (-210,-155).
			this.MoveSelection(m_currentSnappedCursorPosition.X-this.m_selectrect.X,m_currentSnappedCursorPosition.Y-this.m_selectrect.Y);
			CalculateSelectionRectangle();

			if(DropBlock != null)
			{
				if(sourceDiagram is LibDiagram)
				{
					// Library sources also pass their exported variables and structures to the
					// host with the new blocks.
					DropBlock(new System.EventArgs(),blocks,((LibDiagram)sourceDiagram).ExportVariables,((LibDiagram)sourceDiagram).ExportStructures);
				}
				else
				{
					DropBlock(new System.EventArgs(),blocks,null,null);
				}
			}
		}
		//Undo
		public class UndoArgs:EventArgs
		{
			public readonly Diagram Diagram;
			public UndoArgs(Diagram diagram)
			{
				this.Diagram=diagram;
			}
		}
		public delegate void UndoDelegate(UndoArgs e);
		public void Undo()
		{
			// Restores the newest snapshot, at index 0, and lets it re-link after cloning. Then it
			// pops the snapshot, clears the selection and raises UndoMade so the host can pick up
			// the new Diagram instance.
			if (this.m_undostack.Count > 0)
			{
				m_diagram = (Diagram)m_undostack[0];
				m_diagram.CompleteDeserialize();
				m_undostack.RemoveAt(0);
				this.ClearSelection();
				if(this.UndoMade!=null)
				{
					UndoMade(new UndoArgs(m_diagram));
				}
			}
		}
		private void FillUndoStack()
		{
			// The newest clone goes to the front. A sixth entry pushes out the oldest, so at most
			// five undo levels exist.
			this.m_undostack.Insert(0,m_diagram.Clone());
			if(this.m_undostack.Count>5)
			{
				m_undostack.RemoveAt(5);
				GC.Collect();
			}
		}
		private void m_mnuUndo_Click(object sender, EventArgs e)
		{
			Undo();
		}
		public event UndoDelegate UndoMade;
		//Copy
		private void m_mnuCopy_Click(object sender, EventArgs e)
		{
			// The selection is filtered and Trunc flags are set as for library export. The flags
			// go onto the live pins before serialization, so the clipboard copy carries them.
			if (m_selectedObjects.Count>0)
			{
				ArrayList objectstoremove=new ArrayList();

				Diagram clipboard = new Diagram();
				foreach(object o in m_selectedObjects)
				{
					if(o is Block)
					{
						objectstoremove.Add(o);
					}
					if(o is TextCell)
					{
						objectstoremove.Add(o);
					}
					if(o is Connection && m_selectedObjects.Contains(((Connection)o).FindStartPin.Parent) && m_selectedObjects.Contains(((Connection)o).EndPin.Parent))
					{
						objectstoremove.Add(o);
						Connection con=(Connection)o;
						if(con.StartPin!=null)
						{
							con.StartPin.Trunc=false;
						}
						if(con.EndPin!=null)
						{
							con.EndPin.Trunc=false;
						}
					}
					else if(o is Connection )
					{
						Connection con=(Connection)o;
						if(con.StartPin!=null)
						{
							con.StartPin.Trunc=true;
						}
						if(con.EndPin!=null)
						{
							con.EndPin.Trunc=true;
						}
					}
				}

				foreach(object o in objectstoremove)
				{
					if(o is Block)
					{
						Block b = (Block)o;
						clipboard.Blocks.Add(b);
					}
					if(o is TextCell)
					{
						TextCell b = (TextCell)o;
						clipboard.TextCells.Add(b);
					}
					if(o is Connection)
					{
						Connection c = (Connection)o;
						clipboard.Connections.Add(c);
					}}

				m_copyDiagram=null;

				DataObject dataobject = new DataObject();
				//Copy in clipboard
				System.IO.MemoryStream memoryStream = new System.IO.MemoryStream();
				(new BinarySerializer()).Serialize(memoryStream, clipboard);
				// The diagram goes to the clipboard as a byte array under the custom "Diagram"
				// format. The static cache is cleared first so the next paste deserializes this
				// copy.
				dataobject.SetData("Diagram",false,memoryStream.ToArray());
				
				Clipboard.SetDataObject(dataobject,false);

				// A CopyBlock handler may fill CompatibleCopySource. It is kept statically for the
				// next paste's CheckDropBlock check.
				if(CopyBlock != null)
				{
					FBD.CopyBlockEventArgs args = new CopyBlockEventArgs("");
					this.CopyBlock(args);
					m_compatiblecopysource=args.CompatibleCopySource;
				}

			}
		}
		public class CheckDropBlockEventArgs:EventArgs
		{
			public bool Cancel;
			public string CompatibleCopySource;
			public CheckDropBlockEventArgs()
			{
				// Paste goes ahead unless a handler sets Cancel.
				this.Cancel=false;
			}
		}
		public delegate void CheckDropBlockDelegate(FBD.CheckDropBlockEventArgs e);
		public class CopyBlockEventArgs:EventArgs
		{
			public string CompatibleCopySource=null;
			public CopyBlockEventArgs(string compatiblecopysource)
			{
				this.CompatibleCopySource=compatiblecopysource;
			}
		}
		public delegate void CopyBlockDelegate(FBD.CopyBlockEventArgs e);
		//DragAndDrop
		private void FBD_DragOver(object sender, DragEventArgs e)
		{
			// Updates the stored cursor positions exactly like a mouse move, so a drop pastes at
			// the point under the pointer. Drops are accepted only for the three diagram types and
			// never in debug mode.
			if(!m_debugmode)
			{
				int x, y,dx,dy;
				Point p=this.PointToClient(new Point(e.X,e.Y));
				int xx= p.X;
				int yy=p.Y;

				x = (int)((xx-MARGIN_LEFT-(int)(m_insideRectangle.Left*m_zoom)-AutoScrollPosition.X)/m_zoom);
				y = (int)((yy-MARGIN_TOP-(int)(m_insideRectangle.Top*m_zoom)-AutoScrollPosition.Y)/m_zoom);

				m_currentCursorPosition=new Point(x,y);

				dx=(x%GRID_STEP);
				dy=(y%GRID_STEP);
				x-=dx;
				y-=dy;

				m_currentSnappedCursorPosition=new Point(x,y);

				e.Effect=DragDropEffects.None;
				if(e.Data.GetDataPresent(typeof(Diagram)) || e.Data.GetDataPresent(typeof(LibDiagram)) || e.Data.GetDataPresent(typeof(LibBlockDiagram)))
				{
					e.Effect=DragDropEffects.Copy;
				}
			}
			else
			{
				e.Effect=DragDropEffects.None;
			}
		}
		
		private void FBD_DragDrop(object sender, DragEventArgs e)
		{
			if(!m_debugmode)
			{
				// A plain Diagram is preferred, then LibBlockDiagram, then LibDiagram. The result
				// becomes the paste source and goes through the normal paste path, so a later
				// Ctrl+V pastes it again until the next copy.
				if(e.Data.GetDataPresent(typeof(Diagram)) || e.Data.GetDataPresent(typeof(LibDiagram)) || e.Data.GetDataPresent(typeof(LibBlockDiagram)))
				{
					Diagram d;
					if(e.Data.GetDataPresent(typeof(Diagram)))
					{
						d = (Diagram)e.Data.GetData(typeof(Diagram));
					}
					else if(e.Data.GetDataPresent(typeof(LibBlockDiagram)))
					{
						d = (Diagram)e.Data.GetData(typeof(LibBlockDiagram));
					}
					else
					{
						d = (Diagram)e.Data.GetData(typeof(LibDiagram));
					}

					m_copyDiagram=d;

					CalculateSelectionRectangle();
					m_mnuPaste_Click(e,null);
				}
			}
		}

		#region EditRemark
		internal enum EditRemarkStates{Wait,Moving,ResizeH,ResizeW}
		public void EndRemarkEdit()
		{
			// Turns off the highlight on the block whose remark was being edited and clears the
			// selection.
			if(m_remarkEditing)
			{
				m_remarkEditing=false;
				((Block)m_selectedObjects[0]).HiLigthRemark=false;
				this.ClearSelection();
			}
		}
		private void FBD_DoubleClick(object sender, EventArgs e)
		{
			if(this.m_remarkEditing)
			{
				EndRemarkEdit();
			}
			else
			{
				// Uses the snapped position of the last mouse event. In Move mode a block is
				// preferred over a text cell, and each raises its own event only when the host is
				// listening.
				int x = m_currentSnappedCursorPosition.X;
				int y = m_currentSnappedCursorPosition.Y;
				Block b;
				b = InsideBlock(x,y);
				if(this.Operation==Operations.Move && b!=null && ClickOnBlock!=null)
				{
					this.ClickOnBlock(new FBD.ClickOnBlockArgs(b));
				}
				else if (this.Operation==Operations.Move  && this.InsideTextCell(x,y)!=null && ClickOnTextCell!=null)
				{
					this.ClickOnTextCell(new FBD.ClickOnTextCellArgs(this.InsideTextCell(x,y)));
				}
			}
		}
		private void m_mnueditRemark_Click(object sender, EventArgs e)
		{
			// MenuControl shows this item only when the selection is a single block with a visible
			// remark, so index 0 is that block.
			this.m_remarkEditing=true;
			((Block)m_selectedObjects[0]).HiLigthRemark=true;
		}

		private void m_mnuText_Click(object sender, EventArgs e)
		{
			Block b = (Block)m_selectedObjects[0];

			// The dialog starts from the text colour whichever item was chosen. Choosing white
			// stores Transparent.
			ColorDialog dialog = new ColorDialog();
			dialog.Color=b.RemarkTextColor;
			if(dialog.ShowDialog(this) == DialogResult.OK)
			{
				Color c;
				if(dialog.Color==Color.White)
				{
					c=Color.Transparent;
				}
				else
				{
					c = dialog.Color;
				}
				if(sender == m_mnuTextColor)
				{
					b.RemarkTextColor=c;
				}
				if(sender == m_mnuBorderColor)
				{
					b.RemarkBorderColor=c;
				}
				if(sender == m_mnuBackgroundColor)
				{
					b.RemarkBackColor=c;
				}
			}

		}
		#endregion
		#region MenuControls
		private void m_mnuDelete_Click(object sender, EventArgs e)
		{
			this.DeleteSelection();
		}
		#endregion
		#region Help
		
		private void m_mnuHelp_Click(object sender, EventArgs e)
		{
			// Help is offered only for exactly one selected block.
			if(HelpOnBlock!= null && m_selectedObjects.Count==1 && m_selectedObjects[0] is Block)
			{
				this.HelpOnBlock(new ClickOnBlockArgs((Block)m_selectedObjects[0]));
			}
		}
		#endregion
		#region Events
		public event ExportToLibraryDelegate ExportToLibrary;
		public class ExportToLibraryArgs:EventArgs
		{
			public readonly Diagram Diagram;
			public ExportToLibraryArgs(Diagram diagram)
			{
				this.Diagram=diagram;
			}
		}
		public delegate void ExportToLibraryDelegate(ExportToLibraryArgs e);
		//Help
		public event HelpOnBlockDelegate HelpOnBlock;
		public class ClickOnBlockArgs:System.EventArgs
		{
			public readonly Block Block;
			public ClickOnBlockArgs(Block block)
			{
				this.Block=block;
			}
		}
		public delegate void HelpOnBlockDelegate(ClickOnBlockArgs e);
		//SelectNewBlock
		public event SelectNewBlockDelegate SelectNewBlock;
		public delegate void SelectNewBlockDelegate(ClickOnBlockArgs e);
		public event DeselectAllBlocksDelegate DeselectAllBlocks;
		public delegate void DeselectAllBlocksDelegate(EventArgs e);
		//Click on block
		public event ClickOnBlockDelegate ClickOnBlock;
		public delegate void ClickOnBlockDelegate(ClickOnBlockArgs e);
		//Click on text
		public event ClickOnTextCellDelegate ClickOnTextCell;
		public class ClickOnTextCellArgs:System.EventArgs
		{
			public readonly TextCell TextCell;
			public ClickOnTextCellArgs(TextCell textcell)
			{
				this.TextCell=textcell;
			}
		}
		public delegate void ClickOnTextCellDelegate(ClickOnTextCellArgs e);
		//Coordinate change
		public event CoordinateChangeDelegate CoordinateChange;

		public delegate void CoordinateChangeDelegate(MouseEventArgs e);
		//Before menu shows
		public event BeforeMenuShowDelegate BeforeMenuShow;
		//DropBlock event
		public event DropBlockDelegate DropBlock;
		public delegate void DropBlockDelegate(EventArgs e,ArrayList blocks, object param1,object param2);
		public event CheckDropBlockDelegate CheckDropBlock;
		//CopyBlock Event
		public event CopyBlockDelegate CopyBlock;
		//DeleteBlock event
		public event DeleteBlockDelegate DeleteBlock;
		//DeleteBlockArgs
		public class DeleteBlockArgs:EventArgs
		{
			public readonly Block Block;
			public DeleteBlockArgs(Block block)
			{
				this.Block=block;
			}
		}
		public delegate void DeleteBlockDelegate(DeleteBlockArgs e);

		#endregion 

		/// <summary>
		/// Line is another name for Solid, so both select the same drawing.
		/// </summary>
		public enum BorderType{None,Solid,ISOEN, Line = Solid}

		//MOVE
		internal enum MoveStates{Wait,Selecting,Moving,Paste}
		
		//Menu Images

		private enum MenuImages{Cut=0,Copy=1,Paste=2,Delete=3,Help=4,Save=5}

		/// <summary>
		/// The OP_ names and OK are aliases that share the values of Move, Connect and Info.
		/// </summary>
		internal enum ConnectStates{Wait,Begin,Connecting}public enum Operations{Move,Connect,Info, OP_MOVE=Move,OP_CONNECT=Connect,OP_INFO=Info,OK=Move}
	}
}
