/*
 * Hosts a data-logger chart window that plots up to eight tracks against time, with a list of
 * recorded rows on the left, a per-track statistics list and a toolbar. Callers add tracks with
 * AddTrack and then feed samples through AddData (all tracks at once), AddSingleData (buffered
 * until every track has a value) or AddData2 (one track, with the other tracks repeated at the
 * same time). Each of these converts the timestamp to milliseconds since chart.StartDate, appends
 * points, adds a row and refreshes the statistics. The sample paths and DeleteGraph lock on the
 * form itself. Clicking and hovering on the chart fill the status bar with values and their
 * difference, and SaveGraph and LoadGraph write and replay the tracks through a binary-serialized
 * GraphFile.
 */
using System;
using System.Data;
using System.Drawing;
using System.Collections;
using System.Threading;
using System.ComponentModel;
using System.Windows.Forms;

using RalroVio.Controls;
using DataLoggers;
using LorleLor.Serialization;

namespace PLCSketch.UI
{
	/// <summary>
	/// Summary description for UIGraph.
	/// </summary>
	public class UIGraph : System.Windows.Forms.Form
	{		
		private System.Windows.Forms.Splitter splitter1;
		protected System.Windows.Forms.ListView lswData;
		internal DataLoggers.Chart chart;		
		private System.Windows.Forms.Panel panSX;
		private System.Windows.Forms.ListView lswTracks;
		private System.Windows.Forms.ColumnHeader colTrack;
		private System.Windows.Forms.ColumnHeader columnHeader2;
		private System.Windows.Forms.Panel panDX;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Track picked in the tracks list; only it has ShowStatistic on, and the selection handler
		/// switches it off before moving to another track.
		/// </summary>
		private DataLoggers.Track m_selectedtrack;	
		/// <summary>
		/// Watches passed to the Watch overload of AddTrack; on close they are removed from the
		/// main form's ChartWatches.
		/// </summary>
		private System.Collections.ArrayList m_watches;	
		private System.Windows.Forms.Splitter splitter2;	
		/// <summary>
		/// One color per track slot, picked by the track count at the time the track is added.
		/// </summary>
		private System.Drawing.Color[] m_trackColors;
		private System.Windows.Forms.Panel panSxDown;
		private System.Windows.Forms.Panel panTracks;
		private System.Windows.Forms.Panel panTop;
		protected System.Windows.Forms.ToolBar tlb;
		private System.Windows.Forms.ImageList iml;
		private System.Windows.Forms.ToolBarButton tlbSave;
		private System.Windows.Forms.ToolBarButton tlbReset;
		private System.Windows.Forms.ToolBarButton tlbSetup;
		private System.Windows.Forms.ToolBarButton tlbShowStatistic;
		private System.Windows.Forms.ColumnHeader columnHeader1;
		private System.Windows.Forms.ColumnHeader columnHeader3;
		private System.Windows.Forms.ColumnHeader columnHeader4;
		private System.Windows.Forms.ColumnHeader columnHeader5;
		private System.Windows.Forms.ToolBarButton tlbZoom;
		private System.Windows.Forms.StatusStrip stb;
		private System.Windows.Forms.ToolStripStatusLabel tlsCoordinates1;
		private System.Windows.Forms.ToolStripStatusLabel tlsCurrentValue;
		/// <summary>
		/// Timestamp of the last row written; a row whose day differs from it also shows the date.
		/// </summary>
		private DateTime m_lastdate;
		/// <summary>
		/// Per-track values collected by AddSingleData, indexed by track position, with m_filled
		/// marking which slots have arrived since the last emitted row.
		/// </summary>
		private float[] m_datas;
		private bool[] m_filled;
		private System.Windows.Forms.ToolBarButton tlbMarkers;
        private System.Windows.Forms.Timer tmrSimulate;
        /// <summary>
        /// Simulated clock used by Simulate and the timer, advanced one second per row.
        /// </summary>
        private DateTime m_dt;
        /// <summary>
        /// Point last clicked on the chart (from SelectPoint), used as the reference in
        /// ShowDifferences.
        /// </summary>
        private PointF m_actualpoint;
        /// <summary>
        /// Point under the mouse (from MoveOnChart), compared with m_actualpoint.
        /// </summary>
        private PointF m_screenpoint;
        private System.Windows.Forms.ToolBarButton tlbAutoScaleX;
        private ToolBarButton tlbLoad;
        private ToolBarButton tlbAutoscaleY;
        protected ToolBarButton tlbShowCursor;
        private ToolBarButton tlbPan;
        private ToolBarButton tlbSep1;
        private ToolBarButton toolBarButton1;
        private ToolStripStatusLabel tlsDifferences;
        protected ToolStripProgressBar tlsProgress;

        /// <summary>
        /// Defaults to a date/time X axis.
        /// </summary>
        public UIGraph()
            : this(TimeTypes.DATETIME)
	    {	
	    }

        public UIGraph(TimeTypes timetype)
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            // Sixteen slots, more than the eight tracks AddTrack allows, so any track index fits.
            m_datas = new float[16]; // watch max
            m_filled = new bool[16]; // watch max
            m_watches = new ArrayList();

            // Eight colors, matching the eight-track cap in AddTrack, which indexes this array by
            // the current track count.
            m_trackColors = new Color[] { Color.Blue, Color.Red, Color.Orange, Color.Green, Color.LightGreen, Color.Yellow, Color.White, Color.Brown };

            chart.Title = "";

            // COUNTER (and RECORD, which has the same value) labels X in seconds and turns off
            // date display below.
            if (timetype == TimeTypes.DATETIME)
                chart.XlegendTitle = App.Resources.GetString("STRING_DATETIME");
            else
                chart.XlegendTitle = "T (sec)";

            // Column 0 holds the row time; each AddTrack appends one column, so data column i
            // belongs to track i-1.
            lswData.Columns.Add("Tempo", 100, HorizontalAlignment.Left);            

            // Provisional; AddData, AddData2 and LoadGraph reset it to the first sample's time
            // while the first track is empty.
            chart.StartDate = DateTime.Now;
            chart.ShowDate = (timetype == TimeTypes.DATETIME);
            chart.Sampling = 1;            
            chart.ShowStatistic = false;
            chart.ShowCursor = false;
            chart.MarkerColor = Color.Yellow;

            // MinValue never matches a real day, so the first row always shows its date.
            m_lastdate = DateTime.MinValue;

            chart.Y1LegendVisible = false;
            chart.Y1FixedMinValue = -100;
            chart.Y1FixedMaxValue = 100;

            chart.Y2FixedMinValue = -0.5f;
            chart.Y2FixedMaxValue = 2.0f;
            chart.Y2Autoscale = false;

            chart.Y1Zoomable = true;
            chart.Y2Zoomable = false;

            this.Closed += new EventHandler(UIGraph_Closed);             
            this.Shown += new EventHandler(UIGraph_Shown);

            lswTracks.SelectedIndexChanged += new EventHandler(lswTracks_SelectedIndexChanged);
            // Checking or unchecking a track reuses the selection handler, which copies every
            // checkbox into its track's Visible.
            lswTracks.ItemChecked += new ItemCheckedEventHandler(lswTracks_SelectedIndexChanged);
            lswData.SelectedIndexChanged += new EventHandler(lswData_SelectedIndexChanged);

            // Hover updates the live coordinates and a click fixes the reference point; both feed
            // ShowDifferences.
            chart.MoveOnChart += new DataLoggers.Chart.MoveOnChartDelegate(chart_MoveOnChart);
            chart.SelectPoint += new DataLoggers.Chart.SelectPointDelegate(chart_SelectPoint);
        }

        private void UIGraph_Shown(object sender, EventArgs e)
        {
            // Draws once the form is on screen, including tracks added before it was shown.
            chart.RefreshChart();
        }

        private void chart_SelectPoint(DataLoggers.Chart.MoveOnChartArgs e)
        {
            // With no selected track there is no Format or EU to print, so the click is ignored
            // and m_actualpoint keeps its old value.
            if (chart.SelectTrack == null)
                return;

            m_actualpoint = e.Point1;

            if (chart.ShowDate)
            {

                // X is milliseconds since StartDate, so X = 90000 with a StartDate of 10:00:00
                // shows 10:01:30.
                DateTime dt = chart.StartDate.AddMilliseconds(e.Point1.X);

                tlsCurrentValue.Text = dt.ToShortDateString() + " " + dt.ToLongTimeString() + " ";
            }
            else            
                tlsCurrentValue.Text = e.Point1.X.ToString();            

            // The track's Format string is used as a composite format with the unit appended, and
            // Y is its argument.
            tlsCurrentValue.Text += string.Format(chart.SelectTrack.Format + " " + chart.SelectTrack.EU, e.Point1.Y);

            ShowDifferences();
        }

        private void chart_MoveOnChart(DataLoggers.Chart.MoveOnChartArgs e)
		{
            // Same conversion as chart_SelectPoint, but it writes the hover position to the second
            // status label.
            if (chart.SelectTrack == null)
                return;

            m_screenpoint = e.Point1;

			if (chart.ShowDate)
			{

				DateTime dt = chart.StartDate.AddMilliseconds(e.Point1.X);
                            
                tlsCoordinates1.Text = dt.ToShortDateString() + " " + dt.ToLongTimeString() + " ";
			}                
            else
                tlsCoordinates1.Text = e.Point1.X.ToString();

            tlsCoordinates1.Text += string.Format(chart.SelectTrack.Format + " " + chart.SelectTrack.EU, e.Point1.Y);

            ShowDifferences();
		}

        /// <summary>
        /// Shows the time gap and value difference between the clicked and hovered points, in a
        /// time unit picked from the size of the gap.
        /// </summary>
        private void ShowDifferences()
        {
            if (chart.SelectTrack == null)
                return;

            // Both X values are milliseconds, so the absolute difference is a duration in ms.
            float deltatime = Math.Abs(m_actualpoint.X - m_screenpoint.X);

            // Ranges are tested in order, so a boundary goes to the first match: 4999 ms shows
            // 4999.0 ms, 5000 and 60000 ms show seconds (60000 gives 60.0 s), 90000 ms shows 1.5
            // min, 6000000 ms still shows 100.0 min, and 7200000 ms shows 2.0 h.
            if (deltatime < 5000.0f)
                tlsDifferences.Text = string.Format("{0:0.0}", deltatime / 1) + " ms ";
            else if (deltatime >= 5000.0f && deltatime <= 60000.0f)
                tlsDifferences.Text = string.Format("{0:0.0}", deltatime / 1000) + " s ";
            else if (deltatime >= 60000.0f && deltatime <= 6000000.0f)
                tlsDifferences.Text = string.Format("{0:0.0}", deltatime / 60000) + " min ";
            else if (deltatime >= 6000000.0f)
                tlsDifferences.Text = string.Format("{0:0.0}", deltatime / 3600000) + " h ";

            // The value difference is hovered minus clicked, so hovering below the clicked point
            // gives a negative number.
            tlsDifferences.Text += string.Format(chart.SelectTrack.Format + " " + chart.SelectTrack.EU, m_screenpoint.Y - m_actualpoint.Y);
        }

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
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

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIGraph));
			this.lswData = new System.Windows.Forms.ListView();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.panSX = new System.Windows.Forms.Panel();
			this.panSxDown = new System.Windows.Forms.Panel();
			this.panTracks = new System.Windows.Forms.Panel();
			this.lswTracks = new System.Windows.Forms.ListView();
			this.colTrack = new System.Windows.Forms.ColumnHeader();
			this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader5 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
			this.splitter2 = new System.Windows.Forms.Splitter();
			this.panTop = new System.Windows.Forms.Panel();
			this.tlb = new System.Windows.Forms.ToolBar();
			this.tlbSave = new System.Windows.Forms.ToolBarButton();
			this.tlbLoad = new System.Windows.Forms.ToolBarButton();
			this.tlbReset = new System.Windows.Forms.ToolBarButton();
			this.tlbSep1 = new System.Windows.Forms.ToolBarButton();
			this.tlbSetup = new System.Windows.Forms.ToolBarButton();
			this.tlbZoom = new System.Windows.Forms.ToolBarButton();
			this.tlbPan = new System.Windows.Forms.ToolBarButton();
			this.toolBarButton1 = new System.Windows.Forms.ToolBarButton();
			this.tlbShowCursor = new System.Windows.Forms.ToolBarButton();
			this.tlbAutoScaleX = new System.Windows.Forms.ToolBarButton();
			this.tlbAutoscaleY = new System.Windows.Forms.ToolBarButton();
			this.tlbShowStatistic = new System.Windows.Forms.ToolBarButton();
			this.tlbMarkers = new System.Windows.Forms.ToolBarButton();
			this.iml = new System.Windows.Forms.ImageList(this.components);
			this.panDX = new System.Windows.Forms.Panel();
			this.stb = new System.Windows.Forms.StatusStrip();
			this.tlsCurrentValue = new System.Windows.Forms.ToolStripStatusLabel();
			this.tlsCoordinates1 = new System.Windows.Forms.ToolStripStatusLabel();
			this.tlsDifferences = new System.Windows.Forms.ToolStripStatusLabel();
			this.tlsProgress = new System.Windows.Forms.ToolStripProgressBar();
			this.chart = new DataLoggers.Chart();
			this.tmrSimulate = new System.Windows.Forms.Timer(this.components);
			this.panSX.SuspendLayout();
			this.panSxDown.SuspendLayout();
			this.panTracks.SuspendLayout();
			this.panTop.SuspendLayout();
			this.panDX.SuspendLayout();
			this.stb.SuspendLayout();
			this.SuspendLayout();
			// 
			// lswData
			// 
			this.lswData.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.lswData.BackColor = System.Drawing.Color.Black;
			this.lswData.ForeColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(192)), ((System.Byte)(0)));
			this.lswData.FullRowSelect = true;
			this.lswData.HideSelection = false;
			this.lswData.Location = new System.Drawing.Point(0, 0);
			this.lswData.MultiSelect = false;
			this.lswData.Name = "lswData";
			this.lswData.Size = new System.Drawing.Size(288, 236);
			this.lswData.TabIndex = 0;
			this.lswData.UseCompatibleStateImageBehavior = false;
			this.lswData.View = System.Windows.Forms.View.Details;
			// 
			// splitter1
			// 
			this.splitter1.Location = new System.Drawing.Point(288, 0);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new System.Drawing.Size(4, 450);
			this.splitter1.TabIndex = 1;
			this.splitter1.TabStop = false;
			// 
			// panSX
			// 
			this.panSX.Controls.Add(this.panSxDown);
			this.panSX.Controls.Add(this.splitter2);
			this.panSX.Controls.Add(this.panTop);
			this.panSX.Dock = System.Windows.Forms.DockStyle.Left;
			this.panSX.Location = new System.Drawing.Point(0, 0);
			this.panSX.Name = "panSX";
			this.panSX.Size = new System.Drawing.Size(288, 450);
			this.panSX.TabIndex = 3;
			// 
			// panSxDown
			// 
			this.panSxDown.BackColor = System.Drawing.SystemColors.Control;
			this.panSxDown.Controls.Add(this.panTracks);
			this.panSxDown.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panSxDown.Location = new System.Drawing.Point(0, 237);
			this.panSxDown.Name = "panSxDown";
			this.panSxDown.Size = new System.Drawing.Size(288, 213);
			this.panSxDown.TabIndex = 5;
			// 
			// panTracks
			// 
			this.panTracks.Controls.Add(this.lswTracks);
			this.panTracks.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panTracks.Location = new System.Drawing.Point(0, 0);
			this.panTracks.Name = "panTracks";
			this.panTracks.Size = new System.Drawing.Size(288, 213);
			this.panTracks.TabIndex = 4;
			// 
			// lswTracks
			// 
			this.lswTracks.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.lswTracks.BackColor = System.Drawing.Color.Black;
			this.lswTracks.CheckBoxes = true;
			this.lswTracks.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colTrack,
            this.columnHeader1,
            this.columnHeader3,
            this.columnHeader4,
            this.columnHeader5,
            this.columnHeader2});
			this.lswTracks.ForeColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(192)), ((System.Byte)(0)));
			this.lswTracks.FullRowSelect = true;
			this.lswTracks.Location = new System.Drawing.Point(0, 0);
			this.lswTracks.MultiSelect = false;
			this.lswTracks.Name = "lswTracks";
			this.lswTracks.Size = new System.Drawing.Size(288, 212);
			this.lswTracks.TabIndex = 1;
			this.lswTracks.UseCompatibleStateImageBehavior = false;
			this.lswTracks.View = System.Windows.Forms.View.Details;
			// 
			// colTrack
			// 
			this.colTrack.Text = "Traccia";
			this.colTrack.Width = 48;
			// 
			// columnHeader1
			// 
			this.columnHeader1.Text = "Avg";
			this.columnHeader1.Width = 54;
			// 
			// columnHeader3
			// 
			this.columnHeader3.Text = "Min";
			this.columnHeader3.Width = 49;
			// 
			// columnHeader4
			// 
			this.columnHeader4.Text = "Max";
			this.columnHeader4.Width = 52;
			// 
			// columnHeader5
			// 
			this.columnHeader5.Text = "Dev";
			this.columnHeader5.Width = 50;
			// 
			// columnHeader2
			// 
			this.columnHeader2.Text = "Commento";
			this.columnHeader2.Width = 82;
			// 
			// splitter2
			// 
			this.splitter2.Cursor = System.Windows.Forms.Cursors.HSplit;
			this.splitter2.Dock = System.Windows.Forms.DockStyle.Top;
			this.splitter2.Location = new System.Drawing.Point(0, 234);
			this.splitter2.Name = "splitter2";
			this.splitter2.Size = new System.Drawing.Size(288, 3);
			this.splitter2.TabIndex = 2;
			this.splitter2.TabStop = false;
			// 
			// panTop
			// 
			this.panTop.Controls.Add(this.lswData);
			this.panTop.Dock = System.Windows.Forms.DockStyle.Top;
			this.panTop.Location = new System.Drawing.Point(0, 0);
			this.panTop.Name = "panTop";
			this.panTop.Size = new System.Drawing.Size(288, 234);
			this.panTop.TabIndex = 6;
			// 
			// tlb
			// 
			this.tlb.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
			this.tlb.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
            this.tlbSave,
            this.tlbLoad,
            this.tlbReset,
            this.tlbSep1,
            this.tlbSetup,
            this.tlbZoom,
            this.tlbPan,
            this.toolBarButton1,
            this.tlbShowCursor,
            this.tlbAutoScaleX,
            this.tlbAutoscaleY,
            this.tlbShowStatistic,
            this.tlbMarkers});
			this.tlb.ButtonSize = new System.Drawing.Size(16, 16);
			this.tlb.DropDownArrows = true;
			this.tlb.ImageList = this.iml;
			this.tlb.Location = new System.Drawing.Point(292, 0);
			this.tlb.Name = "tlb";
			this.tlb.ShowToolTips = true;
			this.tlb.Size = new System.Drawing.Size(586, 28);
			this.tlb.TabIndex = 3;
			this.tlb.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.tlb_ButtonClick);
			// 
			// tlbSave
			// 
			this.tlbSave.ImageIndex = 3;
			this.tlbSave.Name = "tlbSave";
			this.tlbSave.ToolTipText = "Salva il grafico su file";
			// 
			// tlbLoad
			// 
			this.tlbLoad.ImageIndex = 10;
			this.tlbLoad.Name = "tlbLoad";
			this.tlbLoad.ToolTipText = "Carica un grafico";
			// 
			// tlbReset
			// 
			this.tlbReset.ImageIndex = 1;
			this.tlbReset.Name = "tlbReset";
			this.tlbReset.ToolTipText = "Elimina il contenuto del grafico";
			// 
			// tlbSep1
			// 
			this.tlbSep1.Name = "tlbSep1";
			this.tlbSep1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// tlbSetup
			// 
			this.tlbSetup.ImageIndex = 2;
			this.tlbSetup.Name = "tlbSetup";
			// 
			// tlbZoom
			// 
			this.tlbZoom.ImageIndex = 4;
			this.tlbZoom.Name = "tlbZoom";
			this.tlbZoom.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton;
			this.tlbZoom.ToolTipText = "Modalità Zoom";
			// 
			// tlbPan
			// 
			this.tlbPan.ImageIndex = 8;
			this.tlbPan.Name = "tlbPan";
			this.tlbPan.ToolTipText = "Visualizza tutto il grafico";
			// 
			// toolBarButton1
			// 
			this.toolBarButton1.Name = "toolBarButton1";
			this.toolBarButton1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
			// 
			// tlbShowCursor
			// 
			this.tlbShowCursor.ImageIndex = 5;
			this.tlbShowCursor.Name = "tlbShowCursor";
			this.tlbShowCursor.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton;
			this.tlbShowCursor.ToolTipText = "Mostra il cursore";
			// 
			// tlbAutoScaleX
			// 
			this.tlbAutoScaleX.ImageIndex = 9;
			this.tlbAutoScaleX.Name = "tlbAutoScaleX";
			this.tlbAutoScaleX.Pushed = true;
			this.tlbAutoScaleX.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton;
			this.tlbAutoScaleX.ToolTipText = "Modalità Autoscala X";
			// 
			// tlbAutoscaleY
			// 
			this.tlbAutoscaleY.ImageIndex = 7;
			this.tlbAutoscaleY.Name = "tlbAutoscaleY";
			this.tlbAutoscaleY.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton;
			this.tlbAutoscaleY.ToolTipText = "Modalità Autoscala Y";
			// 
			// tlbShowStatistic
			// 
			this.tlbShowStatistic.ImageIndex = 0;
			this.tlbShowStatistic.Name = "tlbShowStatistic";
			this.tlbShowStatistic.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton;
			this.tlbShowStatistic.ToolTipText = "Mostra le statistiche sul grafico";
			// 
			// tlbMarkers
			// 
			this.tlbMarkers.ImageIndex = 6;
			this.tlbMarkers.Name = "tlbMarkers";
			this.tlbMarkers.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton;
			this.tlbMarkers.ToolTipText = "Evidenzia i punti sul grafico";
			// 
			// iml
			// 
			this.iml.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("iml.ImageStream")));
			this.iml.TransparentColor = System.Drawing.Color.Purple;
			this.iml.Images.SetKeyName(0, "statistic.bmp");
			this.iml.Images.SetKeyName(1, "elimina2.bmp");
			this.iml.Images.SetKeyName(2, "tools.bmp");
			this.iml.Images.SetKeyName(3, "save1.bmp");
			this.iml.Images.SetKeyName(4, "lente.bmp");
			this.iml.Images.SetKeyName(5, "cursor.bmp");
			this.iml.Images.SetKeyName(6, "marker.bmp");
			this.iml.Images.SetKeyName(7, "autoy.bmp");
			this.iml.Images.SetKeyName(8, "pan2.bmp");
			this.iml.Images.SetKeyName(9, "autox.bmp");
			this.iml.Images.SetKeyName(10, "open1.bmp");
			// 
			// panDX
			// 
			this.panDX.Controls.Add(this.stb);
			this.panDX.Controls.Add(this.chart);
			this.panDX.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panDX.Location = new System.Drawing.Point(292, 0);
			this.panDX.Name = "panDX";
			this.panDX.Size = new System.Drawing.Size(586, 450);
			this.panDX.TabIndex = 4;
			// 
			// stb
			// 
			this.stb.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tlsCurrentValue,
            this.tlsCoordinates1,
            this.tlsDifferences,
            this.tlsProgress});
			this.stb.Location = new System.Drawing.Point(0, 428);
			this.stb.Name = "stb";
			this.stb.Size = new System.Drawing.Size(586, 22);
			this.stb.TabIndex = 3;
			this.stb.Text = "statusStrip1";
			// 
			// tlsCurrentValue
			// 
			this.tlsCurrentValue.AutoSize = false;
			this.tlsCurrentValue.ForeColor = System.Drawing.Color.Black;
			this.tlsCurrentValue.Image = ((System.Drawing.Image)(resources.GetObject("tlsCurrentValue.Image")));
			this.tlsCurrentValue.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.tlsCurrentValue.ImageTransparentColor = System.Drawing.Color.Purple;
			this.tlsCurrentValue.Name = "tlsCurrentValue";
			this.tlsCurrentValue.Size = new System.Drawing.Size(175, 17);
			this.tlsCurrentValue.Text = "0,0";
			this.tlsCurrentValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tlsCoordinates1
			// 
			this.tlsCoordinates1.AutoSize = false;
			this.tlsCoordinates1.ForeColor = System.Drawing.Color.Gray;
			this.tlsCoordinates1.Image = ((System.Drawing.Image)(resources.GetObject("tlsCoordinates1.Image")));
			this.tlsCoordinates1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.tlsCoordinates1.ImageTransparentColor = System.Drawing.Color.Purple;
			this.tlsCoordinates1.Name = "tlsCoordinates1";
			this.tlsCoordinates1.Size = new System.Drawing.Size(175, 17);
			this.tlsCoordinates1.Text = "0,0";
			this.tlsCoordinates1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tlsDifferences
			// 
			this.tlsDifferences.AutoSize = false;
			this.tlsDifferences.ForeColor = System.Drawing.Color.Gray;
			this.tlsDifferences.Image = ((System.Drawing.Image)(resources.GetObject("tlsDifferences.Image")));
			this.tlsDifferences.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.tlsDifferences.ImageTransparentColor = System.Drawing.Color.Purple;
			this.tlsDifferences.Name = "tlsDifferences";
			this.tlsDifferences.Size = new System.Drawing.Size(130, 17);
			this.tlsDifferences.Text = "0,0";
			this.tlsDifferences.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tlsProgress
			// 
			this.tlsProgress.AutoSize = false;
			this.tlsProgress.Name = "tlsProgress";
			this.tlsProgress.Size = new System.Drawing.Size(70, 16);
			this.tlsProgress.Visible = false;
			// 
			// chart
			// 
			this.chart.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.chart.BackColor = System.Drawing.Color.Black;
			this.chart.CurrentIndex = 0;
			this.chart.CurrentX = 0F;
			this.chart.ForeColor = System.Drawing.Color.White;
			this.chart.GridColor = System.Drawing.Color.DimGray;
			this.chart.LegendFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.chart.Location = new System.Drawing.Point(0, 27);
			this.chart.MarkerColor = System.Drawing.Color.White;
			this.chart.Name = "chart";
			this.chart.SelectTrack = null;
			this.chart.ShowCursor = false;
			this.chart.ShowDate = true;
			this.chart.ShowStatistic = true;
			this.chart.ShowXGrid = true;
			this.chart.ShowYGrid = true;
			this.chart.Size = new System.Drawing.Size(586, 398);
			this.chart.TabIndex = 2;
			this.chart.Title = "Grafico";
			this.chart.TitleColor = System.Drawing.Color.White;
			this.chart.TitleFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.chart.XAutoscale = true;
			this.chart.XLegendColor = System.Drawing.Color.White;
			this.chart.XlegendTitle = "Tempo";
			this.chart.XLegendTitleColor = System.Drawing.Color.White;
			this.chart.XmaxValue = 10F;
			this.chart.XminValue = 0F;
			this.chart.XScroll = false;
			this.chart.Y1Autoscale = false;
			this.chart.Y1FixedMaxValue = 100F;
			this.chart.Y1FixedMinValue = -100F;
			this.chart.Y1LegendColor = System.Drawing.Color.Red;
			this.chart.Y1legendTitle = "Y (mm)";
			this.chart.Y1LegendTitleColor = System.Drawing.Color.Red;
			this.chart.Y1LegendVisible = true;
			this.chart.Y1maxValue = 100F;
			this.chart.Y1minValue = -100F;
			this.chart.Y1Zoomable = true;
			this.chart.Y2Active = true;
			this.chart.Y2Autoscale = false;
			this.chart.Y2FixedMaxValue = 0F;
			this.chart.Y2FixedMinValue = 0F;
			this.chart.Y2LegendColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(192)), ((System.Byte)(0)));
			this.chart.Y2legendTitle = "Z (mm)";
			this.chart.Y2LegendTitleColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(192)), ((System.Byte)(0)));
			this.chart.Y2LegendVisible = false;
			this.chart.Y2maxValue = 1.5F;
			this.chart.Y2minValue = -1F;
			this.chart.Y2Zoomable = false;
			this.chart.ZoomMode = false;
			// 
			// tmrSimulate
			// 
			this.tmrSimulate.Interval = 250;
			this.tmrSimulate.Tick += new System.EventHandler(this.tmrSimulate_Tick);
			// 
			// UIGraph
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(878, 450);
			this.Controls.Add(this.tlb);
			this.Controls.Add(this.panDX);
			this.Controls.Add(this.splitter1);
			this.Controls.Add(this.panSX);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MinimumSize = new System.Drawing.Size(100, 100);
			this.Name = "UIGraph";
			this.Text = "Grafico";
			this.panSX.ResumeLayout(false);
			this.panSxDown.ResumeLayout(false);
			this.panTracks.ResumeLayout(false);
			this.panTop.ResumeLayout(false);
			this.panDX.ResumeLayout(false);
			this.panDX.PerformLayout();
			this.stb.ResumeLayout(false);
			this.stb.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		/// <summary>
		/// Builds a track from a watch's display settings and returns it, or returns null without
		/// recording the watch when eight tracks already exist.
		/// </summary>
		public DataLoggers.Track AddTrack(Watch watch, string name, string format, string eu, string remark)
        {
            // A count above 7 means eight tracks, the length of m_trackColors.
            if (chart.Tracks.Count > 7)
                return null;

            DataLoggers.Track track = new DataLoggers.Track();

			track.Name = name;
			track.Format = format;
			track.EU = eu;
			track.Remark = remark;
			track.Color = m_trackColors[chart.Tracks.Count];
			// At this point Columns.Count covers only the time column plus earlier tracks, so the
			// tag equals this track's position, e.g. 0 for the first track.
			track.Tag = lswData.Columns.Count - 1;
			m_watches.Add(watch);

			// Bit watches go to the digital Y2 axis; every other pin type is analog on Y1.
			if (watch.Type == RalroVio.Controls.Pin.Types.BIT) // bit
				track.DigitalMode = true;
			else
				track.DigitalMode = false;

			AddTrack(track);

			return track;
		}

		/// <summary>
		/// Registers a track on the chart, adds its data column and its row in the tracks list, and
		/// selects it; beyond eight tracks it does nothing. LoadGraph uses this overload directly
		/// for deserialized tracks.
		/// </summary>
		public void AddTrack(DataLoggers.Track track)
        {
            if (chart.Tracks.Count > 7)
                return;

            // The unit is appended to the column header only when it is not empty.
            if (track.EU != "")
				lswData.Columns.Add(track.Name + "(" + track.EU +")", 60, HorizontalAlignment.Left);
			else
				lswData.Columns.Add(track.Name, 60, HorizontalAlignment.Left);
			
			// Digital tracks share Y2, fixed at -1..1.5 so that 0 and 1 sit inside the plot; the
			// last digital track added sets the legend title and colors.
			if (track.DigitalMode == true)
			{
				track.ShowStatistic = false;
				chart.Y2minValue = -1;
				chart.Y2maxValue = 1.5f;
				chart.Y2Autoscale = false;
				chart.Y2LegendTitleColor = track.Color;
				chart.Y2LegendColor = track.Color;
				chart.Y2Active = true;
				chart.Y2legendTitle = track.Name +"(" + track.EU +")";
				chart.AddTrackY2(track);
			}
			else										
			{
				// Analog tracks go on Y1 with a fixed 0..100 range until autoscale is toggled;
				// MinDevToSample 0.01 lets AddData skip a row when no track moved by at least that
				// much.
				track.DigitalMode= false;
				track.ShowStatistic = true;
                track.MinDevToSample = 0.01f;
                chart.Y1minValue = 0;
                chart.Y1maxValue = 100;
                chart.Y1Autoscale = false;
                chart.Y1LegendVisible = true;
                chart.Y1LegendTitleColor = track.Color;
                chart.Y1LegendColor = track.Color;
                chart.Y1legendTitle = track.Name + "(" + track.EU + ")";
                chart.AddTrackY1(track);
            }

			// Six subitems, one per tracks-list column; the statistics start as "-" until
			// UpdateStatistic below fills them.
			ListViewItem.ListViewSubItem[] item = new ListViewItem.ListViewSubItem[] { new ListViewItem.ListViewSubItem(),null,null,null,null,null};
			item[0].Text = track.Name;
			item[1] = new ListViewItem.ListViewSubItem(); item[1].Text="-";
			item[2] = new ListViewItem.ListViewSubItem(); item[2].Text="-";
			item[3] = new ListViewItem.ListViewSubItem(); item[3].Text="-";
			item[4] = new ListViewItem.ListViewSubItem(); item[4].Text="-";
			item[5] = new ListViewItem.ListViewSubItem(); item[5].Text=track.Remark;
						
			ListViewItem lswitem = new ListViewItem(item,0);
			lswitem.Checked = track.Visible;
			lswitem.Tag = track;
			lswitem.ForeColor = track.Color;
			
			lswTracks.Items.Add(lswitem);			

			// For the first track the handler runs once, so the checkbox state is copied to
			// Visible before any selection exists.
			if (lswTracks.Items.Count == 1)
				lswTracks_SelectedIndexChanged(null, null);
			
			// Statistics are turned off on the old selection so that only the newly selected track
			// shows them.
			if (m_selectedtrack != null)
				m_selectedtrack.ShowStatistic = false;

			lswitem.Selected = true;

			UpdateStatistic();
		}

		/// <summary>
		/// Collects one value per named track and emits a full row through AddData only once every
		/// track has a value, then starts a new collection. With three tracks, values for the first
		/// and third wait; when the second arrives, one row with all three is added.
		/// </summary>
		public void AddSingleData(string name, DateTime datetime, float y)
		{
			int i=0;
			int j=0;

			// A name with no matching track leaves j at 0, so its value is stored in slot 0.
			foreach (DataLoggers.Track track in chart.Tracks)
			{
				if (track.Name == name)
				{
					j=i;
					break;
				}
				i++;
			}
			
			m_datas[j] = y;
			m_filled[j] = true;

			bool ready = true;

			for (i=0;i < chart.Tracks.Count;i++)
			{
				if (!m_filled[i])
				{
					ready = false;
					break;
				}
			}

			if (ready)
			{
				AddData(datetime, m_datas, chart.Tracks.Count);

				// All 16 flags are cleared, not just the used ones, so the next row starts empty.
				for (i=0;i < m_filled.Length;i++)
					m_filled[i] =false;							
			}
		}

		/// <summary>
		/// Adds one sample per track at the same time for the first len tracks; y must hold at
		/// least len values and len must not exceed the track count. Under the form lock it appends
		/// points and a data row, then refreshes the chart and statistics.
		/// </summary>
		public void AddData(DateTime datetime, float[] y, int len)
		{
            Monitor.Enter(this);

			// The first sample fixes the time origin, so its X is 0.
			if (((Track)chart.Tracks[0]).Samples()==0)							
					chart.StartDate = datetime;

			bool ret = false;
								
			for (int i=0;i < len;i++)
			{
				Track track = (Track)chart.Tracks[i];

                // A row is recorded only if at least one track changed by its MinDevToSample or
                // more; with 0.01, going from 5.00 to 5.005 on every track adds nothing.
                if (Math.Abs(track.LastYValue() - y[i]) >= track.MinDevToSample)
					ret = true;
			}

			if (ret)
			{					
				TimeSpan ts = datetime.Subtract(chart.StartDate);						
				// X is milliseconds since the start date: a sample 2.5 s after the first gets X =
				// 2500.
				float x = (float)ts.TotalMilliseconds;
								
				for (int i=0;i < len;i++)
				{
					Track track = (Track)chart.Tracks[i];
				
					track.AddData(x, y[i]);					
					track.UpdateStatistic(x, y[i]);
				}
					
				ListViewItem.ListViewSubItem[] items = new ListViewItem.ListViewSubItem[lswData.Columns.Count];
				items[0] = new ListViewItem.ListViewSubItem();

				// Data column i shows track i-1's last value, matching the column order set up by
				// AddTrack.
				for (int i=1;i < lswData.Columns.Count;i++)
				{
					Track track = (Track)chart.Tracks[i-1];

					items[i] = new ListViewItem.ListViewSubItem();
					items[i].Text = track.LastYValue().ToString();
				}

				ListViewItem item = new ListViewItem(items,0);

				// The date is shown only on the first row of each day, using m_lastdate from the
				// previous row.
				if (datetime.ToShortDateString() != m_lastdate.ToShortDateString())
					item.SubItems[0].Text = datetime.ToLongTimeString() + " " + datetime.ToShortDateString();
				else
					item.SubItems[0].Text = datetime.ToLongTimeString();

				m_lastdate = datetime;
				
				// X is kept on the row so that selecting the row moves the chart's current X
				// there.
				item.Tag = x;				

				lswData.Items.Add(item);					
				item.EnsureVisible();
			}
									
			// The refresh and statistics run even when no row was added.
			chart.RefreshChart();
			UpdateStatistic();
            Monitor.Exit(this);
        }

		/// <summary>
		/// Adds a value to a single named track. Once every track has at least one sample, the
		/// other tracks get their last value repeated at the same X and a row is added, which keeps
		/// all tracks aligned by time. Tracks[0] is read before the name lookup, so at least one
		/// track must exist.
		/// </summary>
		public void AddData2(string name, DateTime datetime, float y)
		{
            Monitor.Enter(this);
            
            Track t_track = chart.GetTrack(name);

			if (((Track)chart.Tracks[0]).Samples()==0)							
				chart.StartDate = datetime;
				
			if (t_track != null)
			{
                // The first sample of a track is always kept; later ones are kept only if they
                // differ by MinDevToSample or more.
                if (t_track.Samples() == 0 || Math.Abs(t_track.LastYValue() - y) >= t_track.MinDevToSample)
                {							
					TimeSpan ts = datetime.Subtract(chart.StartDate);						
					float x = (float)ts.TotalMilliseconds;
					
					t_track.AddData(x, y);

					bool flag = true;
				
					// Rows start only after each track has a sample; until then points go to the
					// chart but not to the data list.
					for (int i=1;i < lswData.Columns.Count;i++)
                    {
                        if (((Track)chart.Tracks[i-1]).Samples()==0)
                        {
                            flag = false;	
                            break;				
                        }
                    }
					
					if (flag) // update values
					{						
						ListViewItem.ListViewSubItem[] items = new ListViewItem.ListViewSubItem[lswData.Columns.Count];
						items[0] = new ListViewItem.ListViewSubItem();

						for (int i=1;i < lswData.Columns.Count;i++)
						{
							Track track = (Track)chart.Tracks[i-1];

							items[i] = new ListViewItem.ListViewSubItem();
                            // The text is read before the repeat below, and repeating the last
                            // value leaves it unchanged.
                            items[i].Text = track.LastYValue().ToString();

                            // With tracks A and B, and B last at 3.0, a new A sample at X = 4000
                            // also adds (4000, 3.0) to B.
                            if (track.Samples() > 0 && track != t_track)
                                track.AddData(x, ((Track)chart.Tracks[i - 1]).LastYValue());
						}						

						ListViewItem item = new ListViewItem(items,0);

                        if (datetime.ToShortDateString() != m_lastdate.ToShortDateString())
                            item.SubItems[0].Text = datetime.ToLongTimeString() + " " + datetime.ToShortDateString();
                        else
                            item.SubItems[0].Text = datetime.ToLongTimeString();

                        m_lastdate = datetime;
						
						item.Tag = x;				

						lswData.Items.Add(item);																							
					}
								
				}
			}
			
			chart.RefreshChart();
			UpdateStatistic();			
			Monitor.Exit(this);
		}

		/// <summary>
		/// Handles selection and checkbox changes, and the explicit calls from AddTrack and the
		/// markers button.
		/// </summary>
		private void lswTracks_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (lswTracks.SelectedItems.Count > 0)
			{				
				if (m_selectedtrack != null)
					m_selectedtrack.ShowStatistic = false;

				m_selectedtrack = (DataLoggers.Track)lswTracks.SelectedItems[0].Tag;
				chart.SelectTrack =	m_selectedtrack;

				// Only a track whose Axis is 0 retitles the Y1 legend.
				if (m_selectedtrack != null && m_selectedtrack.Axis == 0)
				{
					chart.Y1legendTitle = m_selectedtrack.Name + string.Format("({0})",m_selectedtrack.EU);					
					chart.Y1LegendColor = m_selectedtrack.Color;
					chart.Y1LegendTitleColor = m_selectedtrack.Color;
				}
				
				if (m_selectedtrack != null)
				{
					// With markers on, the selected track is drawn with square markers and all
					// others with normal ones; with markers off, all are normal.
					if (tlbMarkers.Pushed)
					{
						foreach (DataLoggers.Track t in chart.Tracks)
						{
							if (m_selectedtrack == t)
								t.PointMarkers = Track.Markers.SQUARE_MARKER;
							else
								t.PointMarkers = Track.Markers.NORMAL_MARKER;
						}			
					}
					else
					{
						foreach (DataLoggers.Track t in chart.Tracks)
							t.PointMarkers = Track.Markers.NORMAL_MARKER;		
					}
					
					m_selectedtrack.ShowStatistic = true;
				}
			}

			// Runs whether or not anything is selected, copying every checkbox into its track's
			// Visible.
			foreach (ListViewItem item in lswTracks.Items)
				((Track)item.Tag).Visible = item.Checked;

			chart.RefreshChart();
		}

		/// <summary>
		/// Rewrites columns 1 to 4 of each tracks-list row with Avg, Min, Max and Dev, each
		/// formatted with the track's Format and unit.
		/// </summary>
		private void UpdateStatistic()
		{
			foreach (ListViewItem item in lswTracks.Items)
			{
				Track track = (Track)item.Tag;

				item.SubItems[1].Text = String.Format(track.Format + " " + track.EU, track.Avg);
				item.SubItems[2].Text = String.Format(track.Format + " " + track.EU, track.Min);
				item.SubItems[3].Text = String.Format(track.Format + " " + track.EU, track.Max);
				item.SubItems[4].Text = String.Format(track.Format + " " + track.EU, track.Dev);
				item.ForeColor = track.Color;
			}
		}

		/// <summary>
		/// Only when hosted in MainForm: removes this window's watches from its ChartWatches while
		/// holding the parent's DebugSemaphore lock.
		/// </summary>
		private void UIGraph_Closed(object sender,EventArgs e)
		{
            if (ParentForm != null && ParentForm is MainForm)
			{
				MainForm parent = (MainForm)ParentForm;

                Monitor.Enter(parent.DebugSemaphore);
                
                foreach (Watch watch in m_watches)
					parent.ChartWatches.Remove(watch);

				Monitor.Exit(parent.DebugSemaphore);
			}
		}

		/// <summary>
		/// Moves the chart's current X to the row's stored time; rows without a tag only refresh.
		/// </summary>
		private void lswData_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (lswData.SelectedItems.Count > 0)
			{
				if (lswData.SelectedItems[0].Tag != null)
				{
					// Tag is the boxed float X set by AddData or AddData2.
					chart.CurrentX = (float)lswData.SelectedItems[0].Tag;
					chart.RefreshChart();
				}
				else
					chart.RefreshChart();
			}
		}		

		/// <summary>
		/// Asks for confirmation only when tracks exist. On Yes, or when there are no tracks, it
		/// clears every track's points and the data rows but keeps the tracks and columns. Returns
		/// whether the graph was cleared, which LoadGraph uses to abort.
		/// </summary>
		protected virtual bool DeleteGraph()
		{
            DialogResult res = DialogResult.Yes;

            if (chart.Tracks.Count > 0)
                res = MessageBox.Show(App.Resources.GetString("QUESTION_DELETEGRAPH"), App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.YesNo, MessageBoxIcon.Question);            

            if (res == DialogResult.Yes)
			{
                Monitor.Enter(this);
                
                foreach (DataLoggers.Track track in chart.Tracks)
				{
					lswData.Items.Clear();
					track.Clear();
				}
			
				chart.RefreshChart();

				Monitor.Exit(this);

                return true;
			}

            return false;
		}

		/// <summary>
		/// Each button is tested separately; cursor and zoom exclude each other, so enabling one
		/// releases the other's button and mode.
		/// </summary>
		private void tlb_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			if (e.Button == tlbReset)
				DeleteGraph();
			if (e.Button == tlbSave)
				SaveGraph();
			if (e.Button == tlbSetup)			
			{
				// The properties dialog edits the chart directly; the chart and statistics are
				// redrawn after it closes.
				UIChartProperties frm = new UIChartProperties(chart);
							
				frm.ShowDialog();

				chart.RefreshChart();
				UpdateStatistic();
			}
			if (e.Button == tlbLoad)
				LoadGraph();
						
			if (e.Button == tlbShowCursor)
			{
				chart.ShowCursor = e.Button.Pushed;

				if (chart.ShowCursor)
				{
					tlbZoom.Pushed = false;
					chart.ZoomMode = false;
				}

				chart.RefreshChart();
			}

			if (e.Button == tlbAutoScaleX)
			{				
				chart.XAutoscale = e.Button.Pushed;
				// Autoscale X and scrolling are opposite modes of the same button.
				chart.XScroll = !e.Button.Pushed;
				chart.RefreshChart();
			}

			if (e.Button == tlbPan)			
				chart.Pan();
			
			if (e.Button == tlbAutoscaleY)
			{
				chart.Y1Autoscale = e.Button.Pushed;
				chart.RefreshChart();
			}

			// Re-running the selection handler reapplies the marker style for the current pushed
			// state.
			if (e.Button == tlbMarkers)
				lswTracks_SelectedIndexChanged(null,null);
			
			if (e.Button == tlbShowStatistic)
			{
				chart.ShowStatistic = e.Button.Pushed;
				chart.RefreshChart();
			}

			if (e.Button == tlbZoom)
			{
				chart.ZoomMode = e.Button.Pushed;

				if (chart.ZoomMode)
				{
					tlbShowCursor.Pushed = false;
					chart.ShowCursor = false;
				}

				chart.RefreshChart();
			}
		}

		/// <summary>
		/// Writes a semicolon-separated text file with one line per point of the first track: date
		/// and time, X in ms, then each track's value at that X formatted with its Format, or 0
		/// when that track has no point there.
		/// </summary>
		private void ExportGraph()
		{
			System.IO.StreamWriter stm = null;
			
			try
			{
				SaveFileDialog frm = new SaveFileDialog();

				frm.Title = App.Resources.GetString("CAPTION_SAVEGRAPH");
				frm.InitialDirectory = App.LastGraphPath;
				frm.Filter = App.Resources.GetString("STRING_GRAPHFILES") + "(*.grp)|*.grp";
				frm.FileName = "";

				if (frm.ShowDialog(this) == DialogResult.OK)
				{
					System.IO.FileInfo info = new System.IO.FileInfo(frm.FileName);

					stm = new System.IO.StreamWriter(info.FullName);

					Track primary = (DataLoggers.Track)chart.Tracks[0];
					int[] pos = new int[chart.Tracks.Count];
					float[] output = new float[chart.Tracks.Count];
					float keyx;
					DateTime start = chart.StartDate;
					DateTime dt;

					foreach (PointF first in primary)
					{
						keyx = first.X;

						int i=0;
						dt =start.AddMilliseconds(keyx);
						
						stm.Write(dt.ToShortDateString() + " " + dt.ToLongTimeString() + ";");
						stm.Write(keyx.ToString() + ";");

						foreach (DataLoggers.Track track in chart.Tracks)
						{
							output[i] = 0;
														
							// pos[i] advances only on a match, so each track's X values must
							// appear in the same order as the first track's.
							if (keyx == track[pos[i]].X)
							{
								output[i] = track[pos[i]].Y; 
								pos[i]++;
							}
							
							stm.Write(String.Format(track.Format, output[i]) + ";");
							i++;
						}

						stm.WriteLine("");
					}

					stm.Flush();

				}
			}
			catch
			{				
			}
			finally
			{
				if (stm != null)
					stm.Dispose();
			}
		}

		/// <summary>
		/// Serializes the chart's track list and display settings into a GraphFile; FileMode.Create
		/// replaces an existing file, and serialization errors are shown in a message box.
		/// </summary>
		private void SaveGraph()
		{			
			SaveFileDialog frm = new SaveFileDialog();

			frm.Title = App.Resources.GetString("CAPTION_SAVEGRAPH");
			frm.InitialDirectory = App.LastGraphPath;
			frm.Filter = App.Resources.GetString("STRING_GRAPHFILES") + "(*.grp)|*.grp";
			frm.FileName = "";

			if (frm.ShowDialog(this) == DialogResult.OK)
			{
				System.IO.FileInfo info = new System.IO.FileInfo(frm.FileName);

				BinarySerializer s = new BinarySerializer();                

				GraphFile file = new GraphFile();
				file.Tracks = chart.Tracks;
				file.StartDate = chart.StartDate;
				file.BackGroundColor = chart.BackColor;
				file.GridColor = chart.GridColor;
				file.ShowXGrid = chart.ShowXGrid;
				file.ShowYGrid = chart.ShowYGrid;

				System.IO.FileStream stm = new System.IO.FileStream(info.FullName, System.IO.FileMode.Create);
                                
                try
                {
                    s.Serialize(stm, file);
                }
                catch (Exception ex)
                {
                    MessageBox.Show(this, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                finally
                {
                    if (stm != null)
                    {
                        stm.Close();
                        stm.Dispose();
                    }
                }
			}			
		}

		/// <summary>
		/// Replaces the chart with a saved GraphFile: after DeleteGraph confirms, it clears tracks,
		/// rows and columns, re-adds each saved track and replays its points through AddData.
		/// </summary>
		public void LoadGraph()
		{
			OpenFileDialog frm = new OpenFileDialog();

			frm.Title = App.Resources.GetString("CAPTION_LOADGRAPH");
			frm.InitialDirectory = App.LastGraphPath;
			frm.Filter = App.Resources.GetString("STRING_GRAPHFILES") + "(*.grp)|*.grp";

            if (frm.ShowDialog() == DialogResult.OK)
			{
				System.IO.FileInfo info = new System.IO.FileInfo(frm.FileName);                

                // Declining the confirmation leaves the current graph untouched.
                if (!DeleteGraph())
                    return;

                chart.Tracks.Clear();
                lswData.Items.Clear();
                lswData.Columns.Clear();
                // Restores the time column so that data column i again matches track i-1.
                lswData.Columns.Add("Tempo", 100, HorizontalAlignment.Left);
                lswTracks.Items.Clear();

				BinarySerializer s = new BinarySerializer();                

				System.IO.FileStream stm = new System.IO.FileStream(info.FullName, System.IO.FileMode.Open);
                
                try
                {
                    GraphFile file = (GraphFile)s.Deserialize(stm);

                    // The first track's point count sets how many rows are replayed, and its X
                    // values are the row times.
                    int sample = ((Track)file.Tracks[0]).Samples();

                    int[] pos = new int[file.Tracks.Count];
                    float[] output = new float[file.Tracks.Count];
                    float keyx;
                    DateTime dt;

                    PointF[][] tracks = new PointF[file.Tracks.Count][];

                    int i = 0;

                    // ths is a tricky code, AddTrack increase the original track point count...

                    foreach (DataLoggers.Track track in file.Tracks)
                    {
                        // The saved points are copied out and the track is given an empty list, so
                        // AddData rebuilds the list instead of appending onto the saved points.
                        tracks[i] = (PointF[])track.Points.ToArray(typeof(PointF));

                        track.Points = new ArrayList();

                        AddTrack(track);

                        i++;
                    }

                    for (int z = 0; z < sample; z++)
                    {
                        keyx = tracks[0][z].X;
                        i = 0;

                        foreach (object val in file.Tracks)
                        {
                            Track track = (Track)val;

                            output[i] = 0;

                            // A track contributes its next point only when its X equals the first
                            // track's X; otherwise it gets 0. With A at 0, 1000, 2000 and B at 0,
                            // 2000, B gets 0 at 1000.
                            if (pos[i] < tracks[i].Length && tracks[i][pos[i]].X == keyx)
                            {
                                output[i] = tracks[i][pos[i]].Y;
                                pos[i]++;
                            }

                            i++;
                        }

                        dt = file.StartDate.AddMilliseconds(keyx);

                        // AddData applies MinDevToSample again, so replayed rows where no track
                        // moved by at least that much are dropped.
                        AddData(dt, output, output.Length);
                    }
 
					// Replaces the start date that AddData took from the first replayed row with
					// the saved one.
					chart.StartDate = file.StartDate;
					chart.BackColor = file.BackGroundColor;
					chart.GridColor = file.GridColor;
					chart.ShowXGrid = file.ShowXGrid;
					chart.ShowYGrid = file.ShowYGrid;                    
				}
                catch (Exception ex)
                {
                    MessageBox.Show(this, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                finally
                {
                    if (stm != null)
                    {
                        stm.Close();
                        stm.Dispose();
                    }
                }                
			}
		}

		/// <summary>
		/// Test data: three analog tracks and one digital track, filled with sine and cosine values
		/// one second apart while the digital value flips between 0 and 1; the timer then keeps
		/// adding rows.
		/// </summary>
		public void Simulate()
		{
			// test
			Watch w1 = new Watch("a", "b", "0", 0, Pin.Types.FLOAT, false, "Me/100","Me*100","°C", "0.0","ON", "OFF", 2);
            
			m_dt = DateTime.Now;

			AddTrack(w1, "Prova", "0.0", "°C", "abcde");
			AddTrack(w1, "Pluto", "0.0", "Pa", "abcde");
			AddTrack(w1, "Pluto", "0.0", "Pa", "abcde");

			Watch wd = new Watch("a", "b", "0", 0, Pin.Types.BIT, false, "Me/100","Me*100","°C", "0.0","ON", "OFF", 2);
			AddTrack(wd, "bool", "0.0", "Pa", "abcde");

			float dig = 0;

			for (float i=0;i < 6.28;i+=0.1f)
			{
				AddData(m_dt, new float[] { (float)System.Math.Sin(i),(float)System.Math.Cos(i),(float)System.Math.Cos(i+1),dig }, 4);
						
				m_dt = m_dt.AddSeconds(1);

				if (dig == 0)
					dig = 1;
				else
					dig = 0;
			}	
		
			// The timer continues the curves from about where the loop stopped.
			m_x = 6.28f;
			tmrSimulate.Start();
		}

		private float m_x;

		/// <summary>
		/// Every 250 ms adds a row for the first three tracks and advances the simulated clock one
		/// second.
		/// </summary>
		private void tmrSimulate_Tick(object sender, System.EventArgs e)
		{
			AddData(m_dt, new float[] { (float)System.Math.Sin(m_x),(float)System.Math.Cos(m_x),0 }, 3);
			m_x+=0.1f;						
			m_dt = m_dt.AddSeconds(1);
		}

		/// <summary>
		/// RECORD shares COUNTER's value, so the constructor treats it the same way.
		/// </summary>
		public enum TimeTypes
		{
			COUNTER,
			DATETIME,
			// UIDataLoggerGraph's name for points counted by record
			RECORD = COUNTER,
		}

        public delegate void DoSomethingDelegate(UIGraph caller);
	}
}
