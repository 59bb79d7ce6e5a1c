/*
 * Draws a PLC rack as a picture and turns mouse clicks on that picture into board selection
 * events. Setting Plc rebuilds the Slots and RemoteSlots lists from the PLC's boards. PaintMe
 * renders the rack into a bitmap, walks Plc.Boards again and stores each drawn rectangle in the
 * matching Slot. GraphPlc_MouseDown hit-tests those stored rectangles, so clicks only land
 * correctly after a paint has run since the last Plc assignment. AddBoard inserts a board, keeps
 * the ADC settings lined up, and reassigns Plc to rebuild the slots. Selection is kept in
 * Slot.Selected flags, and a 400 ms timer flips m_toggle so the highlight blinks.
 */
using System;
using System.Threading;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Resources;
using System.Collections.Generic;

namespace PLCSketch.UI
{
	/// <summary>
	/// Graphic view of the PLC rack.
	/// </summary>
	public class GraphPlc : System.Windows.Forms.UserControl
	{
		#region Designer code

		/// <summary> 
		/// Designer variable
		/// </summary>
        private System.ComponentModel.IContainer components;

		/// <summary>
		/// Y offset in pixels of the rack row. It is also the vertical gap between stacked sub-rack
		/// rows.
		/// </summary>
		private const float MARGIN_TOP = 20f;
		/// <summary>
		/// X offset in pixels of the rack row. It is also added into the AutoScrollMinSize width.
		/// </summary>
		private const float MARGIN_LEFT = 10f;

		/// <summary>
		/// Backing field for Plc, read by PaintMe and the mouse handler.
		/// </summary>
		private PLC m_plc;					
		/// <summary>
		/// One Slot per external bus board in Plc.Boards order, then empty padding slots. PaintMe
		/// writes rectangles into it by position, so its order must match the order PaintMe visits
		/// bus boards.
		/// </summary>
		private ArrayList Slots;
		/// <summary>
		/// Slots for external boards that are not on the bus. PaintMe fills them in the order it
		/// meets non-bus boards.
		/// </summary>
		private ArrayList RemoteSlots;
		/// <summary>
		/// Integer bounds of the last highlight drawn by PaintMe.
		/// </summary>
		private System.Drawing.Rectangle m_selectRectangle;
		/// <summary>
		/// Created once in the constructor and not rebuilt by the Plc setter. Its rectangle is
		/// refreshed on every paint and its Board stays null.
		/// </summary>
		private Slot CPUSlot;
		/// <summary>
		/// When true, PaintMe draws a status box and a communication icon above the CPU and above
		/// each bus board.
		/// </summary>
		public bool DrawDiagnostic;
		
		/// <summary>
		/// Blink timer with a 400 ms interval. PaintMe starts it whenever it draws a highlight, and
		/// each tick flips m_toggle.
		/// </summary>
		private System.Windows.Forms.Timer tmr;
		/// <summary>
		/// Multiplier for the size of the rack images. It is not set in the constructor, so it
		/// stays 0 until assigned, and every image would then be drawn with zero size.
		/// </summary>
		public float scale;

		/// <summary>
		/// Number of bus positions drawn. The constructor sets it to 10, and the Plc setter
		/// overwrites it with MaxBusSlots.
		/// </summary>
		public int MaxSlots;		  
		/// <summary>
		/// Copied from the PLC's MaxRemoteSlots in the Plc setter.
		/// </summary>
		public int MaxRemoteSlots;		  
		/// <summary>
		/// Shared by every instance. PaintMe looks up all rack images in it by name, so it must be
		/// assigned before the first paint.
		/// </summary>
		public static ResourceManager ImagesResource;
 
		/// <summary>
		/// Monospace 11 px font for the hex codes in the diagnostic boxes.
		/// </summary>
		private System.Drawing.Font m_font;
		/// <summary>
		/// Centers the diagnostic text both ways inside its box.
		/// </summary>
		private System.Drawing.StringFormat m_stringcenterformat;

		/// <summary>
        /// Class about click on a managed slot
		/// </summary>
		public class ClickOnSlotArgs : EventArgs
		{
			/// <summary>
			/// The clicked board. It is null for CPU clicks and blank-area clicks.
			/// </summary>
			public readonly Board Board;
            /// <summary>
            /// The PLC for bus and remote boards, or the containing board for boards nested in a
            /// communication board. It is null for blank clicks.
            /// </summary>
            public Object Parent;
            /// <summary>
            /// True only when the CPU area was hit.
            /// </summary>
            public bool CPUSelected;

            /// <summary>
            /// Board or child-board click, so CPUSelected is false.
            /// </summary>
            public ClickOnSlotArgs(Board board, Object parent)
			{
				this.Board = board;
                this.Parent = parent;
                this.CPUSelected = false;
			}
            /// <summary>
            /// Used for CPU clicks and blank clicks, where Board is null.
            /// </summary>
            public ClickOnSlotArgs(Board board, Object parent, bool cpuselected)
            {
                this.Board = board;
                this.Parent = parent;
                this.CPUSelected = cpuselected;
            }
        }
        /// <summary>
        /// Delegate for managed slot click event
        /// </summary>
        public delegate void ClickOnSlotDelegate(ClickOnSlotArgs e);
        /// <summary>
        /// Event raised when a managed slot is clicked
        /// </summary>
        public event ClickOnSlotDelegate ClickOnSlot;
        /// <summary>
		/// Event raised when a managed slot is double clicked
		/// </summary>
        public event ClickOnSlotDelegate DoubleClickOnSlot;
        /// <summary>
        /// Event raised when the CPU is double clicked
        /// </summary>
        public event ClickOnSlotDelegate DoubleClickOnCPU;
        /// <summary>
        /// Event raised when a managed empty slot is clicked
        /// </summary>
        public event ClickOnSlotDelegate ClickOnBlank;

		/// <summary>
        /// Holds information about a managed slot
		/// </summary>
        private class Slot
		{	
			/// <summary>
			/// Bounds from the last paint, in client coordinates with the scroll offset already
			/// applied. It is 1x1 at the origin until painted.
			/// </summary>
			public RectangleF Rectangle;
			/// <summary>
			/// Null marks an empty position. The bus-slot loops in the mouse handler skip such
			/// slots.
			/// </summary>
			public Board Board;
            /// <summary>
            /// Highlight flag. The mouse handler sets it and PaintMe draws it.
            /// </summary>
            public bool Selected;
            /// <summary>
            /// Child slots for boards hosted inside a communication board. PaintMe fills them by
            /// index in the same order as the host's Boards.
            /// </summary>
            public List<Slot> Slots;

            public Slot()
			{
                // Capacity 4 is only the starting size; the list grows as children are added.
                Slots = new List<Slot>(4);
				Rectangle = new RectangleF(0f, 0f, 1f, 1f);
				this.Board = null;
                this.Selected = false;
			}
		}
		/// <summary>
        /// Gets or sets if the boards can be selected
		/// </summary>
        [System.ComponentModel.Description("Attiva o Disattiva la selezione delle schede")]
        [Browsable(true)]
        public bool Selectable
        {
            // When false, clicks are ignored, timer ticks do nothing and PaintMe draws no
            // highlight.
            get { return m_selectable; }
            // Does not repaint; the change shows at the next paint.
            set { m_selectable = value; }
        }
        /// <summary>
        /// Blink phase. Highlights are drawn only while it is true, and the constructor starts it
        /// as true.
        /// </summary>
        private bool m_toggle;
        private bool m_selectable;
		/// <summary>
        /// Gets or sets plc board
		/// </summary>
        public PLC Plc
		{
			get { return m_plc; }
			set 
			{ 
                // Every assignment creates fresh lists, so earlier Selected flags and rectangles
                // are dropped. Assigning the same value back (this.Plc = this.Plc) is used as a
                // rebuild after boards change.
                m_plc = value;
                Slots = new ArrayList();
                RemoteSlots = new ArrayList();
                // With a null PLC both lists stay empty, so clicks find nothing to hit.
                if (m_plc == null) return;

                // The slot limits follow the PLC model.
                MaxSlots = m_plc.MaxBusSlots;
                MaxRemoteSlots = m_plc.MaxRemoteSlots;

                //Prendiamo ogni singola scheda INSTALLATA nell'oggetto PLC
                foreach(Board board in m_plc.Boards)
				{
                    //escludo la prima per le macchine compattte
                    if (m_plc is DDCCompact && m_plc.Boards.boardslist[0] == board) continue;

                    // Only ExternalBoard instances get a slot. Bus boards go to Slots and non-bus
                    // boards go to RemoteSlots; other board types are not listed.
                    if (board is ExternalBoard && board.BusBoard)
					{
						Slot slot = new Slot();
						slot.Board = board;						
						Slots.Add(slot);

                        #region mlcom con schede all'interno
                        // Each child board becomes a nested Slot in list order. PaintMe relies on
                        // this order when it assigns child rectangles.
                        if (board is ML_COMBoard)
                        {
                            foreach (Board t in ((ML_COMBoard)board).Boards)
                            {
                                Slot smslot = new Slot();
                                smslot.Board = t;
                                slot.Slots.Add(smslot);
                            }
                        }
                        #endregion

                        #region smartboardcom con schede all'interno
                        // Same nesting for SmartBoardCOM children.
                        if (board is SmartBoardCOM) {
                            foreach (Board t in ((SmartBoardCOM)board).Boards) {
                                Slot smslot = new Slot();
                                smslot.Board = t;
                                slot.Slots.Add(smslot);
                            }
                        }
                        #endregion
                        #region smartboardcomex con schede all'interno
                        // Same nesting for SmartBoardCOMEx children.
                        if (board is SmartBoardCOMEx) {
                            foreach (Board t in ((SmartBoardCOMEx)board).Boards) {
                                Slot smslot = new Slot();
                                smslot.Board = t;
                                slot.Slots.Add(smslot);
                            }
                        }
                        #endregion
                    }
                    else if (board is ExternalBoard && !board.BusBoard)
					{	
						// Remote boards get no padding, so RemoteSlots holds exactly these
						// entries.
						Slot slot = new Slot();
						slot.Board = board;						
						RemoteSlots.Add(slot);	
					}
				}

                // Pads with empty slots starting from Count - 1. Example: 3 bus boards and
                // MaxSlots 10 gives i = 2..9, so 8 empty slots are added and the total is 11. With
                // no boards, i = -1..9 adds 11.
                for (int i = Slots.Count - 1; i < MaxSlots; i++ )
				{
					Slot slot = new Slot();
					slot.Board = null;
					Slots.Add(slot);
				}
            }
		}
		 
		/// <summary>
		/// Public entry point. A null parent sends the board to the private overload, which handles
		/// rack and remote placement. Under one of the three communication board types only remote
		/// boards are accepted. Those are added to the parent's list, the slots are rebuilt, and a
		/// position is assigned. Any other case returns false.
		/// </summary>
		public bool AddBoard(Board newBoard, Board parent)
		{
			if (parent == null) return AddBoard(newBoard);

			// This branch stores the result in RemoteSlot, while the two SmartBoard branches below
			// store it in Slot.
			if (parent != null && parent is ML_COMBoard) 
			{
				if (newBoard.Remote) 
				{
					((ML_COMBoard)parent).Boards.Add(newBoard);
					// Rebuilds Slots so the new child gets a nested Slot. No Invalidate follows,
					// so redrawing is left to the caller.
					this.Plc = this.Plc;
					newBoard.RemoteSlot = ((ML_COMBoard)parent).Boards.NextAvailableRemoteSlot(newBoard);
					return true;
				}
				return false;
			}

            // Same as above for SmartBoardCOMEx children, with the position going to Slot.
            if (parent != null && parent is SmartBoardCOMEx) {
                if (newBoard.Remote) {
                    ((SmartBoardCOMEx)parent).Boards.Add(newBoard);
                    this.Plc = this.Plc;
                    newBoard.Slot = ((SmartBoardCOMEx)parent).Boards.NextAvailableRemoteSlot(newBoard);
                    return true;
                }
                return false;
            }
            // Same as above for SmartBoardCOM children.
            if (parent != null && parent is SmartBoardCOM) {
                if (newBoard.Remote) {
                    ((SmartBoardCOM)parent).Boards.Add(newBoard);
                    this.Plc = this.Plc;
                    newBoard.Slot = ((SmartBoardCOM)parent).Boards.NextAvailableRemoteSlot(newBoard);
                    return true;
                }
                return false;
            }


			// Any other parent type is refused without changes.
			return false;

		}

		/// <summary>
		/// Adds a board directly to the PLC. It shifts the ADC settings, inserts the board,
		/// rebuilds the slots, renames the boards, assigns a slot number, refreshes the ADC
		/// variables, copies remarks and repaints. It returns true on every path that completes.
		/// </summary>
		private bool AddBoard(Board newBoard)
		{
            //inserisco la scheda in prima posizione remota
            //nella lista parametri
            //Cio che la crea l'aggiunta della scheda e' la lista degli
            //ADC, per cui bisogna inserirli per prima cosa nella lista ADC configurati
            int _firstposition = this.Plc.Boards.Count - this.Plc.RemoteBoards();

            // A local board goes into the rack, and its ADC settings must go right after the
            // existing local ADC settings.
            if (!newBoard.Remote)
            {
                //devo cercare la prima posizione ADC dove inserirla
                if (newBoard.ADCs.Count > 0)
                {
                    //cerco posizione
                    int _fadc = 0;
                    // Sums the ADC counts of the local boards already present. Example: local
                    // boards with 4 and 2 ADCs give _fadc = 6, the first index after them in
                    // ADCsSettings.
                    foreach (Board tboard in this.Plc.Boards)
                    {
                        if (tboard.ADCs.Count == 0) continue;
                        if (tboard.Remote) continue;
                        _fadc += tboard.ADCs.Count;
                    }
                    //qui _fadc indica la prima posizione dove scrivere
                    //gli ADC della board a cui bisogna fare lo shift down
                    for (int iadc = 0; iadc < newBoard.ADCs.Count; iadc++)
                    {
                        // Each pass copies entries one step toward the end, from _fadc up, field
                        // by field; the ADCSetting objects stay at their indices. Example: 10
                        // entries, _fadc 6 and 2 new ADCs. After both passes, old entries 6 and 7
                        // sit at 8 and 9, old 8 and 9 are overwritten, and the list length does
                        // not change.
                        for (int i = this.Plc.Settings.ADCsSettings.Count - 1; i > _fadc; i--)
                        {
                            ((ADCSetting)this.Plc.Settings.ADCsSettings[i]).a =
                                ((ADCSetting)this.Plc.Settings.ADCsSettings[i - 1]).a;
                            ((ADCSetting)this.Plc.Settings.ADCsSettings[i]).b =
                                ((ADCSetting)this.Plc.Settings.ADCsSettings[i - 1]).b;
                            ((ADCSetting)this.Plc.Settings.ADCsSettings[i]).Samples =
                                ((ADCSetting)this.Plc.Settings.ADCsSettings[i - 1]).Samples;
                            ((ADCSetting)this.Plc.Settings.ADCsSettings[i]).Type =
                                ((ADCSetting)this.Plc.Settings.ADCsSettings[i - 1]).Type;
                            ((ADCSetting)this.Plc.Settings.ADCsSettings[i]).MinSample =
								((ADCSetting)this.Plc.Settings.ADCsSettings[i - 1]).MinSample;
							((ADCSetting)this.Plc.Settings.ADCsSettings[i]).MaxSample =
								((ADCSetting)this.Plc.Settings.ADCsSettings[i - 1]).MaxSample;
                            ((ADCSetting)this.Plc.Settings.ADCsSettings[i]).AvgRemote =
                                ((ADCSetting)this.Plc.Settings.ADCsSettings[i - 1]).AvgRemote;
                        }

                    }
                    // Writes the hardware type and defaults into the freed positions _fadc to
                    // _fadc+n-1. ADCsSettings must already hold at least _fadc+n entries, or the
                    // index goes out of range.
                    for (int iadc = 0; iadc < newBoard.ADCs.Count; iadc++)
                    {
                        ((ADCSetting)this.Plc.Settings.ADCsSettings[iadc + _fadc]).Type =
                            ((ADC)newBoard.ADCs[iadc]).CompatibleHardwareType;
                        ((ADCSetting)this.Plc.Settings.ADCsSettings[iadc + _fadc]).SetDefault();
                    }
                }
                // Inserted before the remote boards, matching the position its ADC settings were
                // given.
                this.Plc.Boards.Insert(_firstposition, newBoard);
            }
            else
            {
                //aggiunta adc
                int _fadc = 0;
                // For a remote board, the ADC counts of every other board are summed, local and
                // remote. Its settings therefore go after all existing ones, and no shift is
                // needed.
                foreach (Board tboard in this.Plc.Boards)
                {
                    // Skips the new board itself in case it is already in Boards.
                    if (tboard == newBoard) continue;
                    if (tboard.ADCs.Count == 0) continue;
                    _fadc += tboard.ADCs.Count;
                }
                //qui _fadc indica la prima posizione dove scrivere
                //gli ADC della board
                for (int iadc = 0; iadc < newBoard.ADCs.Count; iadc++)
                {
                    ((ADCSetting)this.Plc.Settings.ADCsSettings[iadc + _fadc]).Type =
                        		((ADC)newBoard.ADCs[iadc]).CompatibleHardwareType;
                        ((ADCSetting)this.Plc.Settings.ADCsSettings[iadc + _fadc]).SetDefault();
                }
                //fine gestione adc
                this.Plc.Boards.Add(newBoard);
            }
            //riassegnamento plc per aggiornare gli slot
            this.Plc = this.Plc;

			// Runs after the rebuild, once the new board is in the list.
			this.Plc.Boards.AdjustName();

			// Slot numbers are taken only after the board is in Boards, so the lookup can see it.
			if (!newBoard.Remote)
			{	
				newBoard.Slot = this.Plc.Boards.NextAvailableSlot(newBoard);
			}
			else
			{
				newBoard.RemoteSlot = this.Plc.Boards.NextAvailableRemoteSlot(newBoard);
			}
			
			// Refreshes every ADC in the PLC, not only those of the new board, because the ADC
			// positions may have shifted.
			foreach(ADC adc in this.Plc.Boards.ADCs)
			{
				adc.FillVariableByEU(this.Plc);
			}

            #region associa commento tra variabili e Plc.Board
            // Collects every input and output of the new board so each one can take the remark of
            // an existing IOVariable with the same name.
            ArrayList arrDAQ = new ArrayList();
            arrDAQ.AddRange(newBoard.ADCs);
            arrDAQ.AddRange(newBoard.DACs); 
            arrDAQ.AddRange(newBoard.DIs); 
            arrDAQ.AddRange(newBoard.DOs);

            foreach (IO io in arrDAQ) {
                //cerco la variabile corrispondente
                foreach (Variable var in this.Plc.Variables) {
                    if (var  is IOVariable)
                    {
                        IOVariable iovar = (IOVariable)var;
                        // A non-empty remark is copied. If several variables share the name, the
                        // last one in Plc.Variables wins.
                        if (iovar.Name == io.Name && iovar.Remark != "") io.Remark = iovar.Remark;
                    }
                }
            }

            #endregion

			// Repaints so the new board shows and its rectangle is recorded.
			this.Invalidate();
			return true;
		}

		/// <summary>
		/// Constructor
		/// </summary>
		public GraphPlc()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
            // Starts in the visible phase, so a selection shows on the first paint.
            this.m_toggle = true;
			// Opaque skips background erasing because PaintMe clears the whole bitmap itself.
			// ResizeRedraw repaints on every resize.
			this.SetStyle(ControlStyles.Opaque | ControlStyles.ResizeRedraw, true);

            // The CPU slot exists before any PLC is set, so the mouse handler can test it at any
            // time.
            this.CPUSlot = new Slot();
			// Default until Plc is assigned.
			this.MaxSlots = 10;
            // Pixel units keep the text size fixed whatever the scale.
            m_font = new Font(FontFamily.GenericMonospace, 11f, FontStyle.Regular, GraphicsUnit.Pixel);
            m_stringcenterformat = new StringFormat();
            m_stringcenterformat.Alignment = StringAlignment.Center;
            m_stringcenterformat.LineAlignment = StringAlignment.Center;
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// components contains the blink timer, because it was created with the container, so
			// disposing components disposes the timer too.
			if( disposing )
			{
				if (components != null)
				{
					components.Dispose();
				}
            }
            // The base control disposal runs whether disposing is true or false.
            base.Dispose(disposing);
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{            
            this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(GraphPlc));

            this.tmr = new System.Windows.Forms.Timer(this.components);
            tmr.Interval = 400;
            tmr.Tick += new EventHandler(tmr_Tick);

			this.AccessibleDescription = ((string)(resources.GetObject("$this.AccessibleDescription")));
			this.AccessibleName = ((string)(resources.GetObject("$this.AccessibleName")));
			this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
			this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
			this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
			this.BackColor = System.Drawing.Color.White;
			this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
			this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
			this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
			this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
			this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
			this.Name = "GraphPlc";
			this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
			this.Size = ((System.Drawing.Size)(resources.GetObject("$this.Size")));
			this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.GraphPlc_MouseDown);
		}

		#endregion
		#endregion
				

		/// <summary>
		/// PaintMe Function
		/// </summary>
		#region PaintMe
		public System.Drawing.Bitmap PaintMe()
		{
			// Renders the whole rack into a new bitmap the size of the control. The order is
			// header, CPU, bus boards in Boards order, empty footers up to MaxSlots, and a closing
			// header. Sub-racks and remote boards are drawn below. Each drawn rectangle is stored
			// in the slot lists for hit-testing, and AutoScrollMinSize is updated. The caller owns
			// the returned bitmap.
			int slot = 0;			
			// Fixed source height used for bus boards and some child and remote boards, whatever
			// their own image height is.
			float bheight = 435;
			// Sub-racks, cables and remote boards are drawn at two thirds of the main scale.
			// Example: scale 1.5 gives smallscale 1.0.
			float smallscale = this.scale / 1.5f;

			// Index into the nested Slots of the communication board currently being drawn.
			int maxslot = 0;
			// Becomes true once any board is not drawn on the bus, which enables the rear cables
			// and remote rows.
			bool isrear = false;
			// Index into RemoteSlots, advanced once per remote board drawn.
			int remoteslot = 0;
			// Lowest drawn edge, used for the vertical scroll extent.
			float maxbottom = 0f;

			// Sized to the control, so anything drawn beyond it is clipped; scrolling shifts the
			// content via autosc.
			System.Drawing.Bitmap bm = new System.Drawing.Bitmap(this.Width, this.Height);
			System.Drawing.Graphics g = System.Drawing.Graphics.FromImage(bm);
			g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
			g.Clear(this.BackColor);

			// With no PLC a blank bitmap is returned, and the slot rectangles keep their old
			// values.
			if (this.Plc == null) {g.Dispose(); return bm;}

			System.Drawing.RectangleF DestRectangle;
			System.Drawing.RectangleF SrcRectangle;

			// Running x position. Each image advances it by width - 1, so neighbors overlap by one
			// pixel and show no gap.
			float currwidth = 0f;
			// Left edge of the current bus board. Its child boards are laid out from here to the
			// right.
			float lastwidthspace = 0f;
			// Lowest edge of the CPU or the sub-racks. Remote boards are placed below it.
			float currbottom = 0f;
			// AutoScrollPosition is negative when scrolled. Adding it shifts every drawing, and
			// the stored rectangles then match the mouse coordinates.
			System.Drawing.Point autosc = this.AutoScrollPosition;
			
			// The same header image is drawn at both ends of the rack.
			System.Drawing.Bitmap header = (System.Drawing.Bitmap)GraphPlc.ImagesResource.GetObject("IMG_PLC_DIN175");
			System.Drawing.Bitmap footer = (System.Drawing.Bitmap)GraphPlc.ImagesResource.GetObject("IMG_PLC_BUS175");

            //SceltaImgCPU
            System.Drawing.Bitmap imgCPU;
            // The CPU image depends on CPUType. Any type not listed falls back to the generic
            // image.
            if (Plc.CPUType == PLC.CPUTypes.CPU_1664) {
                imgCPU = (System.Drawing.Bitmap)ImagesResource.GetObject("IMG_PLC_CPU_1664");
            } else if (Plc.CPUType == PLC.CPUTypes.CPU_WCE) {
                imgCPU = (System.Drawing.Bitmap)ImagesResource.GetObject("IMG_PLC_CPU_CE");
            } else if (Plc.CPUType == PLC.CPUTypes.CPU_BECKHOFF) {
                imgCPU = (System.Drawing.Bitmap)ImagesResource.GetObject("IMG_PLC_CPU_BKCX8090");
            } else if (Plc.CPUType == PLC.CPUTypes.CPU_IO44) {
                imgCPU = (System.Drawing.Bitmap)ImagesResource.GetObject("IMG_PLC_CPU_IO44");
            } else if (Plc.CPUType == PLC.CPUTypes.CPU_IN8) {
                imgCPU = (System.Drawing.Bitmap)ImagesResource.GetObject("IMG_PLC_CPU_IN8");
            } else if (Plc.CPUType == PLC.CPUTypes.CPU_ADDA) {
                imgCPU = (System.Drawing.Bitmap)ImagesResource.GetObject("IMG_PLC_CPU_ADD");
            } else if (Plc.CPUType == PLC.CPUTypes.CPU_AA44) {
                imgCPU = (System.Drawing.Bitmap)ImagesResource.GetObject("IMG_PLC_AA44");
            } else if (Plc.CPUType == PLC.CPUTypes.CPU_DA1000) {
                imgCPU = (System.Drawing.Bitmap)ImagesResource.GetObject("IMG_PLC_DA1000");
            } else if (Plc.CPUType == PLC.CPUTypes.CPU_SOLO) {
                imgCPU = (System.Drawing.Bitmap)ImagesResource.GetObject("IMG_PLC_CPU_SOLO");
            } else {
                imgCPU = (System.Drawing.Bitmap)ImagesResource.GetObject("IMG_PLC_CPU01");
            }

			// Left end piece, drawn at full scale.
			System.Drawing.Bitmap im = header;
			DestRectangle = new System.Drawing.RectangleF(autosc.X + GraphPlc.MARGIN_LEFT + currwidth, autosc.Y + GraphPlc.MARGIN_TOP, im.Width * this.scale, im.Height * this.scale);
			currwidth += DestRectangle.Width -1;
			SrcRectangle = new System.Drawing.RectangleF(0, 0, im.Width, im.Height);
			g.DrawImage(im, DestRectangle, SrcRectangle, System.Drawing.GraphicsUnit.Pixel);
			maxbottom = DestRectangle.Bottom;

			// CPU image. Its rectangle becomes CPUSlot's hit area.
			im = imgCPU;
			DestRectangle = new System.Drawing.RectangleF(autosc.X + GraphPlc.MARGIN_LEFT + currwidth, autosc.Y + GraphPlc.MARGIN_TOP, im.Width * this.scale, im.Height * this.scale);
			currwidth += DestRectangle.Width -1;
            SrcRectangle = new System.Drawing.RectangleF(0, 0, im.Width, im.Height);
            g.DrawImage(im, DestRectangle, SrcRectangle, System.Drawing.GraphicsUnit.Pixel);
            this.CPUSlot.Rectangle.Location = DestRectangle.Location;
			this.CPUSlot.Rectangle.Size = DestRectangle.Size;
            // Starts at the CPU bottom and moves lower as sub-racks are drawn.
            currbottom = CPUSlot.Rectangle.Bottom;
            System.Drawing.Bitmap iImage;
            // The status box is 40*scale high and starts 46*scale above the slot top, so it sits
            // above the rack. It is green or red from DiagnosticGlobalStatus when communication is
            // up, and gray otherwise.
            if (this.DrawDiagnostic)
            {
                Slot s = this.CPUSlot;
                System.Drawing.RectangleF rf = new System.Drawing.RectangleF(s.Rectangle.Left + 2f, s.Rectangle.Top - 46f * this.scale, s.Rectangle.Width - 4f, 40f * this.scale);
                g.DrawRectangle(Pens.Black, rf.Left, rf.Top, rf.Width, rf.Height);
                if (Plc.ComGlobalStatus){
                    g.FillRectangle(Plc.DiagnosticGlobalStatus ? Brushes.Green : Brushes.Red, rf.Left, rf.Top, rf.Width, rf.Height);
                }
                else{
                    g.FillRectangle(Brushes.Gray, rf.Left, rf.Top, rf.Width, rf.Height);
                }
                

                // Shows the PLC code as two uppercase hex digits; for example, 10 prints as "0A".
                g.DrawString( String.Format("{0:X2}", Plc.Code), m_font, Brushes.White, rf, m_stringcenterformat);

                System.Drawing.Bitmap comimage;
                // The square icon is at most 30 px wide, and narrower for thin slots: a slot 20 px
                // wide gives 15.
                float width = Math.Min(30, s.Rectangle.Width - 5);
                System.Drawing.RectangleF destRect = new System.Drawing.RectangleF(s.Rectangle.Left + 2f, s.Rectangle.Top + 12f * this.scale, width, width);
                if (Plc.ComGlobalStatus)
                {
                    comimage = PLCSketch.Properties.Resources.comgood;
                }
                else
                {
                    comimage = PLCSketch.Properties.Resources.combad;
                }
                System.Drawing.RectangleF sourceRect = new System.Drawing.RectangleF(0, 0, comimage.Width, comimage.Height);
                g.DrawImage(comimage, destRect, sourceRect, System.Drawing.GraphicsUnit.Pixel);
            }

			// The first pass counts communication boards that have children (NumSchede) and the
			// highest ModbusDeviceCompact ComPort. Both size the cable drawing below. It skips the
			// same leading boards as the second pass, so the counts agree.
			int NumSchede = 0; 
            // Number of sub-racks drawn so far. Each later sub-rack is drawn one row higher.
            int curboxmlcom = 0;
            int maxcomport = 0;
			foreach(Board b in Plc.Boards)
			{
                //escludo la prima per le macchine compattte
                if (m_plc is DDCCompact && m_plc.Boards.boardslist[0] == b) continue;
                // DDCCincoze machines skip their first board as well.
                if (m_plc is DDCCincoze && m_plc.Boards.boardslist[0] == b) continue;
                //ho aggiunto anche l'esclusione del board orchestra cincoze alle compact

                if (b is ML_COMBoard && ((ML_COMBoard)b).Boards.Count > 0) NumSchede++;
                if (b is SmartBoardCOM && ((SmartBoardCOM)b).Boards.Count > 0) NumSchede++;
                if (b is SmartBoardCOMEx && ((SmartBoardCOMEx)b).Boards.Count > 0) NumSchede++;

                if (b is ModbusDeviceCompact) {                    
                    maxcomport = Math.Max(maxcomport, ((ModbusDeviceCompact)b).ComPort);
                }
			}
			// Second pass: draws the bus boards and their sub-racks.
			foreach(Board b in Plc.Boards)
			{
                //escludo la prima per le macchine compattte
                if (m_plc is DDCCompact && m_plc.Boards.boardslist[0] == b) continue;
                if (m_plc is DDCCincoze && m_plc.Boards.boardslist[0] == b) continue;
                //ho aggiunto anche l'esclusione del board orchestra cincoze alle compact

                if (b.BusBoard && b.Image != null)
				{
					// The image is looked up by the board's Image name. If no image is found,
					// nothing is drawn, but the slot index still advances below.
					im = (System.Drawing.Bitmap)GraphPlc.ImagesResource.GetObject(b.Image);
                    if (im != null)
                    {
                        // Width comes from the image, and height is fixed at bheight*scale.
                        DestRectangle = new System.Drawing.RectangleF(autosc.X + GraphPlc.MARGIN_LEFT + currwidth, autosc.Y + GraphPlc.MARGIN_TOP, im.Width * this.scale, bheight*this.scale);
                        // Records this board's left edge for its child boards.
                        lastwidthspace = currwidth;
                        currwidth += DestRectangle.Width - 1;
                        SrcRectangle = new System.Drawing.RectangleF(0, 0, im.Width, im.Height);
                        g.DrawImage(im, DestRectangle, SrcRectangle, System.Drawing.GraphicsUnit.Pixel);

                        // Rectangles are assigned by slot position, so this position must belong
                        // to the same board in Slots.
                        Slot tSlot = ((Slot)Slots[slot]);
                        tSlot.Rectangle.Location = DestRectangle.Location;
                        tSlot.Rectangle.Size = DestRectangle.Size;
                        tSlot.Board = b;

                        //aggiunta diagnostica
                        if (DrawDiagnostic)
                        {
                            // Same status box as for the CPU, showing this board's Slot number in
                            // hex.
                            System.Drawing.RectangleF rf = new System.Drawing.RectangleF(tSlot.Rectangle.Left + 2f, tSlot.Rectangle.Top - 46f * this.scale, tSlot.Rectangle.Width - 4f, 40f * this.scale);
                            g.DrawRectangle(Pens.Black, rf.Left, rf.Top, rf.Width, rf.Height);
                            if (b.ComGlobalStatus)
                            {
                                g.FillRectangle(b.DiagnosticGlobalStatus ? Brushes.Green : Brushes.Red, rf.Left, rf.Top, rf.Width, rf.Height);
                            }
                            else
                            {
                                g.FillRectangle(Brushes.Gray, rf.Left, rf.Top, rf.Width, rf.Height);
                            }


                            g.DrawString(String.Format("{0:X2}", b.Slot), m_font, Brushes.White, rf, m_stringcenterformat);

                            System.Drawing.Bitmap comimage;
                            float width = Math.Min(30, tSlot.Rectangle.Width - 5);
                            System.Drawing.RectangleF destRect = new System.Drawing.RectangleF(tSlot.Rectangle.Left + 2f, tSlot.Rectangle.Top + 12f * this.scale, width, width);
                            if (b.ComGlobalStatus)
                            {
                                comimage = PLCSketch.Properties.Resources.comgood;
                            }
                            else
                            {
                                comimage = PLCSketch.Properties.Resources.combad;
                            }
                            System.Drawing.RectangleF sourceRect = new System.Drawing.RectangleF(0, 0, comimage.Width, comimage.Height);
                            g.DrawImage(comimage, destRect, sourceRect, System.Drawing.GraphicsUnit.Pixel);

                        }

                        // A cable is drawn from near the right edge (85*scale/1.5 in) down to the
                        // sub-rack rows. Each piece starts one pixel above the previous piece's
                        // bottom, so they chain. Example: with NumSchede 3, the first such board
                        // draws 3 pieces and the second draws 2.
                        if (b is ML_COMBoard && ((ML_COMBoard)b).Boards.Count > 0)
                        {
                            float xTwist = ((Slot)Slots[slot]).Rectangle.Right - (85 * this.scale / 1.5f);

                            im = (System.Drawing.Bitmap)GraphPlc.ImagesResource.GetObject("IMG_PLC_TWIST04");
                            for (int k = 0; k < NumSchede - curboxmlcom; k++)
                            {
                                // DestRectangle.Bottom refers to the previous piece, or to the
                                // board on the first pass.
                                DestRectangle = new System.Drawing.RectangleF(xTwist, DestRectangle.Bottom - 1, im.Width * smallscale, im.Height * smallscale);
                                SrcRectangle = new System.Drawing.RectangleF(0, 0, im.Width, im.Height);
                                g.DrawImage(im, DestRectangle, SrcRectangle, System.Drawing.GraphicsUnit.Pixel);
                            }
                            // Child slots are filled from index 0 for each communication board.
                            maxslot = 0;

                            foreach (Board smb in ((ML_COMBoard)b).Boards)
                            {
                                iImage = (System.Drawing.Bitmap)GraphPlc.ImagesResource.GetObject(smb.Image);
                                if (iImage != null)
                                {
                                    // Rows stack upward from below the CPU. The first
                                    // communication board gets the lowest row, NumSchede - 1, and
                                    // each row is (image height + MARGIN_TOP)*smallscale tall.
                                    // Example: with NumSchede 2, the first board's children go one
                                    // row down and the second board's children sit just under the
                                    // CPU.
                                    DestRectangle = new System.Drawing.RectangleF(autosc.X + GraphPlc.MARGIN_LEFT + lastwidthspace, CPUSlot.Rectangle.Bottom + (NumSchede - 1 - curboxmlcom) * (iImage.Height + GraphPlc.MARGIN_TOP) * smallscale + GraphPlc.MARGIN_TOP, iImage.Width * smallscale, bheight * smallscale);
                                    lastwidthspace += DestRectangle.Width - 1;
                                    SrcRectangle = new System.Drawing.RectangleF(0, 0, iImage.Width, iImage.Height);
                                    g.DrawImage(iImage, DestRectangle, SrcRectangle, System.Drawing.GraphicsUnit.Pixel);

                                    ((Slot)Slots[slot]).Slots[maxslot].Rectangle.Location = DestRectangle.Location;
                                    ((Slot)Slots[slot]).Slots[maxslot].Rectangle.Size = DestRectangle.Size;
                                    ((Slot)Slots[slot]).Slots[maxslot].Board = smb;
                                    // Only children with an image take a nested slot, so the index
                                    // counts drawn children.
                                    maxslot++;
                                }
                            }
                            // Moves the next sub-rack one row higher and shortens its cable.
                            curboxmlcom++;

                            // Keeps the lowest sub-rack edge so the remote row goes below it.
                            if (currbottom <= DestRectangle.Bottom) currbottom = DestRectangle.Bottom;
                        }

                        //SmartBoardCOM
                        if (b is SmartBoardCOM && ((SmartBoardCOM)b).Boards.Count > 0) {
                            // Same layout as ML_COM, using a different cable image shifted
                            // MARGIN_LEFT right, and drawing children at their own image height.
                            float xTwist = ((Slot)Slots[slot]).Rectangle.Right - (85 * this.scale / 1.5f);

                            im = (System.Drawing.Bitmap)GraphPlc.ImagesResource.GetObject("IMG_PLC_TWIST05");
                            for (int k = 0; k < NumSchede - curboxmlcom; k++) {
                                DestRectangle = new System.Drawing.RectangleF(xTwist + MARGIN_LEFT, DestRectangle.Bottom - 1, im.Width * smallscale, im.Height * smallscale);
                                SrcRectangle = new System.Drawing.RectangleF(0, 0, im.Width, im.Height);
                                g.DrawImage(im, DestRectangle, SrcRectangle, System.Drawing.GraphicsUnit.Pixel);
                            }
                            maxslot = 0;

                            foreach (Board smb in ((SmartBoardCOM)b).Boards) {
                                iImage = (System.Drawing.Bitmap)GraphPlc.ImagesResource.GetObject(smb.Image);
                                if (iImage != null) {
                                    DestRectangle = new System.Drawing.RectangleF(autosc.X + GraphPlc.MARGIN_LEFT + lastwidthspace, CPUSlot.Rectangle.Bottom + (NumSchede - 1 - curboxmlcom) * (iImage.Height + GraphPlc.MARGIN_TOP) * smallscale + GraphPlc.MARGIN_TOP, iImage.Width * smallscale, iImage.Height * smallscale);
                                    lastwidthspace += DestRectangle.Width - 1;
                                    SrcRectangle = new System.Drawing.RectangleF(0, 0, iImage.Width, iImage.Height);
                                    g.DrawImage(iImage, DestRectangle, SrcRectangle, System.Drawing.GraphicsUnit.Pixel);

                                    ((Slot)Slots[slot]).Slots[maxslot].Rectangle.Location = DestRectangle.Location;
                                    ((Slot)Slots[slot]).Slots[maxslot].Rectangle.Size = DestRectangle.Size;
                                    ((Slot)Slots[slot]).Slots[maxslot].Board = smb;
                                    maxslot++;
                                }
                            }
                            curboxmlcom++;

                            if (currbottom <= DestRectangle.Bottom) currbottom = DestRectangle.Bottom;
                        }

                        // Same drawing as SmartBoardCOM, for SmartBoardCOMEx children.
                        if (b is SmartBoardCOMEx && ((SmartBoardCOMEx)b).Boards.Count > 0) {
                            float xTwist = ((Slot)Slots[slot]).Rectangle.Right - (85 * this.scale / 1.5f);

                            im = (System.Drawing.Bitmap)GraphPlc.ImagesResource.GetObject("IMG_PLC_TWIST05");
                            for (int k = 0; k < NumSchede - curboxmlcom; k++) {
                                DestRectangle = new System.Drawing.RectangleF(xTwist + MARGIN_LEFT, DestRectangle.Bottom - 1, im.Width * smallscale, im.Height * smallscale);
                                SrcRectangle = new System.Drawing.RectangleF(0, 0, im.Width, im.Height);
                                g.DrawImage(im, DestRectangle, SrcRectangle, System.Drawing.GraphicsUnit.Pixel);
                            }
                            maxslot = 0;

                            foreach (Board smb in ((SmartBoardCOMEx)b).Boards) {
                                iImage = (System.Drawing.Bitmap)GraphPlc.ImagesResource.GetObject(smb.Image);
                                if (iImage != null) {
                                    DestRectangle = new System.Drawing.RectangleF(autosc.X + GraphPlc.MARGIN_LEFT + lastwidthspace, CPUSlot.Rectangle.Bottom + (NumSchede - 1 - curboxmlcom) * (iImage.Height + GraphPlc.MARGIN_TOP) * smallscale + GraphPlc.MARGIN_TOP, iImage.Width * smallscale, iImage.Height * smallscale);
                                    lastwidthspace += DestRectangle.Width - 1;
                                    SrcRectangle = new System.Drawing.RectangleF(0, 0, iImage.Width, iImage.Height);
                                    g.DrawImage(iImage, DestRectangle, SrcRectangle, System.Drawing.GraphicsUnit.Pixel);

                                    ((Slot)Slots[slot]).Slots[maxslot].Rectangle.Location = DestRectangle.Location;
                                    ((Slot)Slots[slot]).Slots[maxslot].Rectangle.Size = DestRectangle.Size;
                                    ((Slot)Slots[slot]).Slots[maxslot].Board = smb;
                                    maxslot++;
                                }
                            }
                            curboxmlcom++;

                            if (currbottom <= DestRectangle.Bottom) currbottom = DestRectangle.Bottom;
                        }
					}

					// Advances for every bus board with an Image name, even if no image was found.
					slot++;
				}
				else
				{
					// A board with no Image name also lands here.
					isrear = true; // se non e una scheda bus e passato alla parte posteriore
				}
			}

			// riempio di schede vuote il resto
			im = footer;
			// Empty positions up to MaxSlots get the footer image, and their slots are set to
			// Board null so clicks on them are ignored.
			for (int i = slot; i < this.MaxSlots; i++)
			{			
				DestRectangle = new System.Drawing.RectangleF(autosc.X + GraphPlc.MARGIN_LEFT + currwidth, autosc.Y + GraphPlc.MARGIN_TOP, im.Width * this.scale, im.Height * this.scale);
				currwidth += DestRectangle.Width -1;
				SrcRectangle = new System.Drawing.RectangleF(0, 0, im.Width, im.Height);
				g.DrawImage(im, DestRectangle, SrcRectangle, System.Drawing.GraphicsUnit.Pixel);
				
				((Slot)Slots[slot]).Rectangle.Location = DestRectangle.Location;
				((Slot)Slots[slot]).Rectangle.Size = DestRectangle.Size;
				((Slot)Slots[slot]).Board = null;
				slot++;
			}
			
			// aggiunge il terminatore di scheda
			im = header;
			// Right end piece. Its full width is added, with no overlap, so currwidth becomes the
			// total drawn width.
			DestRectangle = new System.Drawing.RectangleF(autosc.X + GraphPlc.MARGIN_LEFT + currwidth, autosc.Y + GraphPlc.MARGIN_TOP, im.Width * this.scale, im.Height * this.scale);
			currwidth += DestRectangle.Width;
			SrcRectangle = new System.Drawing.RectangleF(0, 0, im.Width, im.Height);
			g.DrawImage(im, DestRectangle, SrcRectangle, System.Drawing.GraphicsUnit.Pixel);

			// se c'e' qualche scheda su remoto aggiuge le porte
			if (isrear)
			{
				// The rear cables start 60*scale left of the CPU's right edge.
				float LastRx = this.CPUSlot.Rectangle.Right - 60 * this.scale;
                // Unscaled pitch between cable columns and between ComPort columns, multiplied by
                // smallscale where used.
                int pinspacing = 50;
				
                // DDCX draws NumSchede + 1 + maxcomport columns, and column i has i + 1 pieces.
                // Example: NumSchede 1 and maxcomport 1 give 3 columns of 1, 2 and 3 pieces. Each
                // piece is 40 units taller than the vertical step, so the pieces overlap.
                if (this.m_plc != null && this.m_plc is DDCX){
                    im = (System.Drawing.Bitmap)GraphPlc.ImagesResource.GetObject("IMG_PLC_TWIST06");
                    for (int i = 0; i < NumSchede + 1 + maxcomport; i++) {
                        for (int j = 0; j < (i+1); j++){
                            DestRectangle = new System.Drawing.RectangleF(LastRx + i * pinspacing * smallscale, CPUSlot.Rectangle.Bottom + im.Height * j * smallscale - 1, im.Width * smallscale, (im.Height+40) * smallscale);
                            SrcRectangle = new System.Drawing.RectangleF(0, 0, im.Width, im.Height);
                            g.DrawImage(im, DestRectangle, SrcRectangle, System.Drawing.GraphicsUnit.Pixel);
                        }
                    }
                }
                else{
                    // Other models draw a single column of NumSchede + 1 pieces below the CPU.
                    im = (System.Drawing.Bitmap)GraphPlc.ImagesResource.GetObject("IMG_PLC_TWIST04");
                    for (int i = 0; i < NumSchede + 1;i++){
                        DestRectangle = new System.Drawing.RectangleF(LastRx, CPUSlot.Rectangle.Bottom + im.Height * i * smallscale - 1, im.Width * smallscale, im.Height * smallscale);
                        SrcRectangle = new System.Drawing.RectangleF(0, 0, im.Width, im.Height);
                        g.DrawImage(im, DestRectangle, SrcRectangle, System.Drawing.GraphicsUnit.Pixel);
                    }
                }
				
				// The remote row starts MARGIN_TOP below the CPU or the lowest sub-rack.
				float currbottomR = currbottom + GraphPlc.MARGIN_TOP;
                LastRx = CPUSlot.Rectangle.Left;
                // Start x for each ComPort. A ModbusDeviceCompact ComPort must be 0 to 3 to index
                // this array. Example: with smallscale 1, port 2 starts 108 px right of the CPU's
                // left edge.
                float[] lastRx = new float[4];
                lastRx[0] = LastRx + (8 * smallscale) +(0 * smallscale);
                lastRx[1] = LastRx + (8 * smallscale) + (pinspacing * smallscale);
                lastRx[2] = LastRx + (8 * smallscale) + 2*(pinspacing*smallscale);
                lastRx[3] = LastRx + (8 * smallscale) + 3*(pinspacing*smallscale);

				foreach (Board b in Plc.Boards)
				{
                    // Bus boards were already drawn in the rack.
                    if (b.BusBoard) continue;

					// Modbus devices go in their port's column and one row per port. Example:
					// ComPort 2 with an image 60 high and smallscale 1 gives a 160 px drop.
					// Devices on the same port continue rightward from the last one.
					if (b is ModbusDeviceCompact){
                        if (b.Image != null) {
							im = (System.Drawing.Bitmap)GraphPlc.ImagesResource.GetObject(b.Image);
						}
                        float lastcommYpos = ((ModbusDeviceCompact)b).ComPort * (im.Height + 20) * smallscale;
						DestRectangle = new System.Drawing.RectangleF(lastRx[((ModbusDeviceCompact)b).ComPort], currbottomR + lastcommYpos, im.Width * smallscale, im.Height * smallscale);
						SrcRectangle = new System.Drawing.RectangleF(0, 0, im.Width, im.Height);
						g.DrawImage(im, DestRectangle, SrcRectangle, System.Drawing.GraphicsUnit.Pixel);

						((Slot)RemoteSlots[remoteslot]).Rectangle.Location = DestRectangle.Location;
						((Slot)RemoteSlots[remoteslot]).Rectangle.Size = DestRectangle.Size;
						((Slot)RemoteSlots[remoteslot]).Board = b;
						remoteslot++;

						// Subtracting autosc.Y keeps the scroll extent the same at any scroll
						// position.
						maxbottom = Math.Max(maxbottom, DestRectangle.Bottom - autosc.Y);

                        // The next device on this port starts at this one's right edge.
                        lastRx[((ModbusDeviceCompact)b).ComPort] = DestRectangle.Right;
					}
					else {
                        if (b.Image != null)
                        {
                            im = (System.Drawing.Bitmap)GraphPlc.ImagesResource.GetObject(b.Image);
                        }
                        DestRectangle = new System.Drawing.RectangleF(LastRx, currbottomR, im.Width * smallscale, bheight * smallscale);
                        SrcRectangle = new System.Drawing.RectangleF(0, 0, im.Width, im.Height);
                        g.DrawImage(im, DestRectangle, SrcRectangle, System.Drawing.GraphicsUnit.Pixel);

						((Slot)RemoteSlots[remoteslot]).Rectangle.Location = DestRectangle.Location;
						((Slot)RemoteSlots[remoteslot]).Rectangle.Size = DestRectangle.Size;
						((Slot)RemoteSlots[remoteslot]).Board = b;
						remoteslot++;

						maxbottom = Math.Max(maxbottom, DestRectangle.Bottom - autosc.Y);

						// Places the next board on the right, with no overlap.
						LastRx = DestRectangle.Right;
					}

				}
			}

			// aggiunta selezione seconda parte
			if (this.m_selectable)
			{
                //Aggiunto test per schede orchestra
                foreach (Slot s in Slots)
                {
                    // A highlight is drawn only in the on phase of the blink. It is the slot
                    // inflated by 4 px on each side, with a translucent fill and an orange border,
                    // and the blink timer is started.
                    if (s.Selected && this.m_toggle)
                    {
                        using (Pen p = new Pen(Brushes.Orange, 1f))
                        using (SolidBrush b = new SolidBrush(Color.FromArgb(100, 220, 220, 200)))
                        {
                            RectangleF rf = new RectangleF(s.Rectangle.Location, s.Rectangle.Size);
                            rf.Inflate(4f, 4f);
                            this.m_selectRectangle = new Rectangle((int)rf.X, (int)rf.Y, (int)rf.Width, (int)rf.Height);
                            g.FillRectangle(b, rf.X, rf.Y, rf.Width, rf.Height);
                            g.DrawRectangle(p, rf.X, rf.Y, rf.Width, rf.Height);
                            tmr.Start();
                        }
                    }
                }
                //aggiunta piccola selezione
                //test per selezioni adc dacs...
                foreach (Slot s in Slots)
                {
                    // Child boards inside communication boards get the same highlight.
                    foreach (Slot s1 in s.Slots)
                    {
                        if (s1.Selected && this.m_toggle)
                        {
                            using (Pen p = new Pen(Brushes.Orange, 1f))
                            using (SolidBrush b = new SolidBrush(Color.FromArgb(100, 220, 220, 200)))
                            {
                                RectangleF rf = new RectangleF(s1.Rectangle.Location, s1.Rectangle.Size);
                                rf.Inflate(4f, 4f);
                                this.m_selectRectangle = new Rectangle((int)rf.X, (int)rf.Y, (int)rf.Width, (int)rf.Height);
                                g.FillRectangle(b, rf.X, rf.Y, rf.Width, rf.Height);
                                g.DrawRectangle(p, rf.X, rf.Y, rf.Width, rf.Height);
                                tmr.Start();
                            }
                        }
                    }
                }

                // Remote boards get the same highlight.
                foreach (Slot s in RemoteSlots)
                {
                    if (s.Selected && this.m_toggle)
                    {
                        using (Pen p = new Pen(Brushes.Orange, 1f))
                        using (SolidBrush b = new SolidBrush(Color.FromArgb(100, 220, 220, 200)))
                        {
                            RectangleF rf = new RectangleF(s.Rectangle.Location, s.Rectangle.Size);
                            rf.Inflate(4f, 4f);
                            this.m_selectRectangle = new Rectangle((int)rf.X, (int)rf.Y, (int)rf.Width, (int)rf.Height);
                            g.FillRectangle(b, rf.X, rf.Y, rf.Width, rf.Height);
                            g.DrawRectangle(p, rf.X, rf.Y, rf.Width, rf.Height);
                            tmr.Start();
                        }
                    }
                }

                // CPU highlight, same style.
                if (this.CPUSlot.Selected && this.m_toggle)
                {
                    Slot s = this.CPUSlot;
                    using (Pen p = new Pen(Brushes.Orange, 1f))
                    using (SolidBrush b = new SolidBrush(Color.FromArgb(100, 220, 220, 200)))
                    {
                        RectangleF rf = new RectangleF(s.Rectangle.Location, s.Rectangle.Size);
                        rf.Inflate(4f, 4f);
                        this.m_selectRectangle = new Rectangle((int)rf.X, (int)rf.Y, (int)rf.Width, (int)rf.Height);
                        g.FillRectangle(b, rf.X, rf.Y, rf.Width, rf.Height);
                        g.DrawRectangle(p, rf.X, rf.Y, rf.Width, rf.Height);
                        tmr.Start();
                    }
                }
			}

			// Scroll extent: drawn width plus the left margin, and lowest edge, each padded by a
			// scroll bar size so the content is not hidden under the bars.
			this.AutoScrollMinSize = new System.Drawing.Size(System.Windows.Forms.SystemInformation.HorizontalScrollBarHeight + (int)GraphPlc.MARGIN_LEFT + (int)currwidth, System.Windows.Forms.SystemInformation.VerticalScrollBarWidth + (int)maxbottom);
            
			// Releases the header, footer and CPU images fetched for this paint.
			header.Dispose();
			if (footer != null) footer.Dispose();
			imgCPU.Dispose();
			g.Dispose();
			// The caller must dispose the returned bitmap.
			return bm;            
		}

		#endregion

		/// <summary>
		/// Override of OnPaint
		/// </summary>
		/// <param name="e"></param>
		protected override void OnPaint( System.Windows.Forms.PaintEventArgs e )
		{
			// The whole rack is re-rendered on every paint, which also refreshes the hit
			// rectangles.
			base.OnPaint (e);
			System.Drawing.Bitmap Bmp = PaintMe();
			// Drawn at 0,0 because the scroll offset is already part of the bitmap.
			e.Graphics.DrawImage(Bmp, 0, 0);
			// The bitmap is used once and disposed right after.
			Bmp.Dispose();
		}

		/// <summary>
		/// Clears Selected on every bus, nested and remote slot. CPUSlot is left as it is.
		/// </summary>
		private void DeselectAll()
		{
            // Child slots are cleared with their host slot.
            foreach (Slot s in this.Slots)
            {
                s.Selected = false;
                foreach (Slot s1 in s.Slots)
                {
                    s1.Selected = false;
                }
            }
            foreach (Slot s in this.RemoteSlots)
            {
                s.Selected = false;
            }
        }

		/// <summary>
		/// c'e' stato un evento mouse down....
		/// </summary>
		private void GraphPlc_MouseDown(object sender, MouseEventArgs e)
		{
			// Does nothing unless selection is enabled. It clears bus, nested and CPU selection,
			// then tests in order: bus boards, their children, remote boards, the CPU, and finally
			// blank space. The first hit raises events, selects that slot and returns.
			if (!this.m_selectable) return;
            foreach (Slot s in this.Slots)
            {
                s.Selected = false;
                foreach (Slot s1 in s.Slots)
                {
                    s1.Selected = false;
                }
            }
            this.CPUSlot.Selected = false;
            //aggiunta selezione
			foreach (Slot s in this.Slots)
			{
                //vorrei andare a vedere se la scheda principale e' selezionata (altrimenti il doppioclick mi crea errori)				
                if (s.Board != null)
                {
                    // Uses the rectangle from the last paint.
                    if (s.Rectangle.Contains(e.X, e.Y))
                    {
                        // Parent is the PLC for top-level boards.
                        if (this.ClickOnSlot != null) {
                            this.ClickOnSlot(new ClickOnSlotArgs(s.Board, m_plc));
                        }
                        // e.Clicks is 2 on the second press, so ClickOnSlot fires on both presses
                        // and DoubleClickOnSlot also fires on the second.
                        if (this.DoubleClickOnSlot != null && e.Clicks == 2) {
                            this.DoubleClickOnSlot(new ClickOnSlotArgs(s.Board, m_plc));
                        }

                        // Only one slot stays selected, including across the remote list.
                        this.DeselectAll();
                        s.Selected = true;
                        this.Invalidate(); //ridisegno dello schema
                        return;
                    }
                    else
                    {
                        s.Selected = false;

                        // Children are tested only when the host rectangle misses, since they are
                        // drawn below the rack.
                        foreach (Slot s1 in s.Slots)
                        {
                            if (s1.Board != null)
                            {
                                if (s1.Rectangle.Contains(e.X, e.Y))
                                {
                                    if (this.ClickOnSlot != null)
                                    {
                                        // Parent is the host communication board.
                                        this.ClickOnSlot(new ClickOnSlotArgs(s1.Board, s.Board));
                                    }
                                    if (this.DoubleClickOnSlot != null && e.Clicks == 2) {
                                        this.DoubleClickOnSlot(new ClickOnSlotArgs(s1.Board, s.Board));
                                    }

                                    this.DeselectAll();
                                    s1.Selected = true;
                                    this.Invalidate(); //ridisegno dello schema
                                    return;
                                }
                                else
                                {
                                    s1.Selected = false;
                                }
                            }
                        }
                    }

				}
			}
            // Unlike bus slots, remote slots are tested without a Board check.
            foreach(Slot s in this.RemoteSlots)
            {
                if (s.Rectangle.Contains(e.X, e.Y))
                {
                    if (this.ClickOnSlot != null)
                    {
                        this.ClickOnSlot(new ClickOnSlotArgs(s.Board, m_plc));
                    }
                    if (this.DoubleClickOnSlot != null && e.Clicks == 2)
                    {
                        this.DoubleClickOnSlot(new ClickOnSlotArgs(s.Board, m_plc));
                    }

                    this.DeselectAll();
                    s.Selected = true;
                    this.Invalidate();
                    return;
                }
                else
                {
                    s.Selected = false;
                }
            }

            // A CPU hit passes a null Board with CPUSelected true, and raises DoubleClickOnCPU
            // instead of DoubleClickOnSlot.
            if (this.CPUSlot.Rectangle.Contains(e.X, e.Y))
            {
                if (this.ClickOnSlot != null)
                {
                    this.ClickOnSlot(new ClickOnSlotArgs(null, m_plc, true));
                }
                if (this.DoubleClickOnCPU != null && e.Clicks == 2)
                {
                    this.DoubleClickOnCPU(new ClickOnSlotArgs(null, m_plc, true));
                }

                // The other slots were already cleared earlier in this handler.
                this.CPUSlot.Selected = true;
                this.Invalidate();
                return;
            }
            else
            {
                // Reached only when nothing was hit, so every selection is now clear.
                this.CPUSlot.Selected = false;
            }

            //manage empty space click event
            if (this.ClickOnBlank != null)
            {
                // Blank click: all event arguments are null or false.
                this.ClickOnBlank(new ClickOnSlotArgs(null,null,false));
            }

            // Repaints to remove any highlight.
            this.Invalidate();
        }


		/// <summary>
		/// gestione del timer per evento selectable
		/// </summary>
		private void tmr_Tick(object sender, EventArgs e)
		{
			// Ignored when selection is off.
			if (!this.m_selectable) return;
			// Flips the blink phase. The repaint then shows or hides every highlight.
			if (m_toggle) m_toggle = false; else m_toggle = true;
			this.Invalidate();
		}
	}
}
