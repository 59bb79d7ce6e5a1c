/*
 * Shows a data logger's records in a Windows Forms window: a filterable record list, a chart with
 * one track per logged channel plus three on/off event tracks, and a list of per-track statistics.
 * When the form is first shown it builds the list columns, the chart tracks and a
 * DataLoggerManager, then starts a worker thread that raises TimeSpanRead and ReadData. Both
 * handlers use Invoke to run their work on the UI thread. UpdateTimeSpan restarts the worker with
 * the span the user chooses, and after a batch flagged Complete, UpdateList starts a real-time
 * worker. Records also accumulate in mRecords, so a filter change can rebuild the list without
 * reading again, and charts can be saved and loaded with BinarySerializer.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;
using System.Drawing;
using System.Threading;
using LorleLor.Serialization;

namespace DataLoggers
{
    /// <summary>
    /// The parameterless constructor only builds the controls. The two-argument constructor also
    /// wires the toolbar and creates the first worker thread, which the Shown handler starts.
    /// </summary>
    public class UIDataLogger : System.Windows.Forms.Form
    {
        /// <summary>
        /// Event track: POWER_DOWN records add true, POWER_UP records add false, and each WATCHDOG
        /// record also adds false.
        /// </summary>
        private SpecialTrack Rete = new SpecialTrack();
        /// <summary>
        /// Event track: STOP records add true and RUN records add false.
        /// </summary>
        private SpecialTrack RunStop = new SpecialTrack();
        /// <summary>
        /// Event track: each WATCHDOG record adds true and then false at the same X, which draws a
        /// single pulse.
        /// </summary>
        private SpecialTrack WatchDog = new SpecialTrack();

        /// <summary>
        /// Filter chosen in cmbFilter. UpdateList and FillList only test it for equality, so values
        /// are never combined even though SPECIAL equals 15.
        /// </summary>
        public enum Filters
        {
            NONE    = 0x00,
            SAMPLE  = 0x01,
            POWER   = 0x02,
            RUNSTOP = 0x04,
            /// <summary>
            /// SPECIAL admits POWER_UP, POWER_DOWN, RUN, STOP and WATCHDOG records but not SAMPLE
            /// records.
            /// </summary>
            SPECIAL = 0x8+0x4+0x2+0x1
        }

		/// <summary>
		/// Starts as NONE in the two-argument constructor and changes only through
		/// cmbFilter_SelectedIndexChanged.
		/// </summary>
		private Filters Filter;
       
        /// <summary>
        /// Extension used in the save and load dialog filters; only an asterisk is put before it,
        /// so ".dlg" gives "*.dlg" while "dlg" gives "*dlg".
        /// </summary>
        public string FileFilter;
        /// <summary>
        /// Initial folder for both the save dialog and the load dialog.
        /// </summary>
        public string ChartPath;

        /// <summary>
        /// Every record received through ReadData, accumulated across batches and re-sorted after
        /// each one; FillList rebuilds lswData from this list.
        /// </summary>
        private List<DataLogger.DataLoggerRecord> mRecords;
        /// <summary>
        /// Created in UIDataLogger_Shown and passed as the argument to every worker thread this
        /// form starts.
        /// </summary>
        private DataLoggerManager dlm;
        /// <summary>
        /// Set only by the two-argument constructor; it supplies the field count, track descriptors
        /// and size used throughout.
        /// </summary>
        private DataLogger dl;
		/// <summary>
		/// Communication object that is handed to the DataLoggerManager.
		/// </summary>
		private IDataLoggerCom scom;
		/// <summary>
		/// Track last passed to SelectTrack; the track-list handler uses it to move the statistics
		/// overlay and the square markers.
		/// </summary>
		private Track m_selectedtrack;
		/// <summary>
		/// Last point reported by the chart's SelectPoint event; ShowDifferences measures from it.
		/// </summary>
		private PointF m_actualpoint;
		/// <summary>
		/// Last point reported by the chart's MoveOnChart event; ShowDifferences measures to it.
		/// </summary>
		private PointF m_screenpoint;
		/// <summary>
		/// Set true when the form is shown and read only by m_timerUpdate_Tick.
		/// </summary>
		private bool m_play;
		/// <summary>
		/// One Track per channel, index-aligned with dl.TrackDescriptors, with lswData columns from
		/// 1 onward and with the rows of lswTracks.
		/// </summary>
		private Track[] m_tracks;
		/// <summary>
		/// Replaced with a new Thread at each reading phase: initial start, continuation after the
		/// time-span choice, and real time.
		/// </summary>
		private Thread m_updatethread;

		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.SplitContainer splitContainer1;
		protected System.Windows.Forms.ListView lswData;
		private System.Windows.Forms.StatusStrip stb;
		private System.Windows.Forms.ToolStripStatusLabel tlsCurrentValue;
		private System.Windows.Forms.ToolStripStatusLabel tlsCoordinates1;
		private System.Windows.Forms.ToolStripStatusLabel tlsDifferences;
		protected System.Windows.Forms.ToolStripProgressBar tlsProgress;
        internal Chart chart;
        protected ToolBar tlb;
        private ToolBarButton tlbSave;
        private ToolBarButton tlbLoad;
        private ToolBarButton tlbReset;
        private ToolBarButton tlbSep1;
        private ToolBarButton tlbSetup;
        private ToolBarButton tlbZoom;
        private ToolBarButton tlbPan;
        private ToolBarButton toolBarButton1;
        protected ToolBarButton tlbShowCursor;
        private ToolBarButton tlbAutoScaleX;
        private ToolBarButton tlbAutoscaleY;
        private ToolBarButton tlbShowStatistic;
        private ToolBarButton tlbMarkers;
        private ImageList iml;
        private SplitContainer splitContainer2;
        private ListView lswTracks;
        private ColumnHeader colTrack;
        private ColumnHeader columnHeader1;
        private ColumnHeader columnHeader3;
        private ColumnHeader columnHeader4;
        private ColumnHeader columnHeader5;
        private ColumnHeader columnHeader2;
        private ToolBarButton tlbPlay;
        private ToolStripStatusLabel toolStripStatusLabel1;
        private ToolStripStatusLabel toolStripStatusLabel2;
        private ToolStripStatusLabel toolStripStatusLabel3;
        private Panel panel1;
        private ComboBox cmbFilter;
        private Label label1;

        /// <summary>
        /// Builds only the controls. The Shown handler is not attached here, so nothing is ever
        /// read.
        /// </summary>
        public UIDataLogger()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Stores the logger and the communication object before InitializeComponent. The worker
		/// thread targets DataLoggerManager.StartThread but is started only in UIDataLogger_Shown,
		/// once dlm exists to be passed as its argument.
		/// </summary>
		public UIDataLogger( DataLogger datalogger, IDataLoggerCom dataloggercom )
		{       
            dl    = datalogger;
            Filter = Filters.NONE;
            scom  = dataloggercom;
			InitializeComponent();

            Shown += new EventHandler(UIDataLogger_Shown);
            
            tlb.ButtonClick += new ToolBarButtonClickEventHandler(tlb_ButtonClick);
            m_updatethread = new Thread(new ParameterizedThreadStart(DataLoggerManager.StartThread));    
        }
       
        /// <summary>
        /// Runs one real-time sampling step while m_play is true; the object parameter matches the
        /// signature of a timer callback.
        /// </summary>
        private void m_timerUpdate_Tick(object stateinfo)
        {
            if (m_play)
            {
                dlm.RealTimeSampling();
            }
        }

        /// <summary>
        /// Stops the worker before the form closes, waiting at most 5000 ms for it to end.
        /// </summary>
        private void UIDataLogger_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (m_updatethread != null)
            {
                m_updatethread.Abort();
                m_updatethread.Join(5000);
            }
        }
       
        /// <summary>
        /// Order matters here. The lswData columns must exist before InitializeChart renames
        /// columns 1 to TracksCount. dlm must exist and its events must be subscribed before the
        /// worker starts, or early TimeSpanRead and ReadData events go unhandled.
        /// </summary>
        void UIDataLogger_Shown(object sender, EventArgs e)
        {            
            // Created here rather than in the constructor, but before InitializeChart, whose
            // filter binding may already call FillList.
            mRecords = new List<DataLogger.DataLoggerRecord>();
            
            InitializeDataListView();
			dlm = new DataLoggerManager( scom, dl );		
         
            InitializeChart();

            m_play = true;
            
            // The lswTracks events are subscribed only after InitializeChart, so selecting row 0
            // inside InitializeChart raises no handler.
            lswTracks.SelectedIndexChanged += new EventHandler(lswTracks_SelectedIndexChanged);
            lswTracks.ItemChecked += new ItemCheckedEventHandler(lswTracks_SelectedIndexChanged);
            lswData.SelectedIndexChanged += new EventHandler(lswData_SelectedIndexChanged);
			dlm.TimeSpanRead += new DataLoggerManager.TimeSpanReadDelegate(dlm_TimeSpanRead);
            dlm.ReadData += new DataLoggerManager.ReadDataDelegate(dlm_ReadData);
            // The static DataLoggerManager.StartThread receives dlm as its thread argument.
            m_updatethread.Start(dlm);
        }

        /// <summary>
        /// Sets the axis ranges, then for each descriptor creates a Track, names its data column
        /// and adds a row to lswTracks tagged with that Track. Non-BOOL tracks go on Y1; BOOL
        /// tracks go on Y2 in digital mode, and Y2 is switched on only if at least one exists. It
        /// then adds the three event tracks, hooks the cursor events, fills the filter combo and
        /// selects track 0. It assumes at least one track, since it uses item 0 and m_tracks[0].
        /// </summary>
        public void InitializeChart()
        {
            chart.StartDate = System.DateTime.Now;
            chart.ShowDate = dl.HasDateTimeField;
            chart.Sampling = 1;
            chart.ShowStatistic = false;
            chart.ShowCursor = false;
            chart.MarkerColor = Color.Yellow;
            chart.XlegendTitle = "Tempo";
            chart.Y1LegendVisible = true;
            // Fixed ranges: Y1 spans -300 to 300 and Y2 spans -0.5 to 2; Y2 autoscaling is off.
            chart.Y1FixedMinValue = -300f;
            chart.Y1FixedMaxValue =  300f;
            chart.Y2FixedMinValue = -0.5f;
            chart.Y2FixedMaxValue =  2f;
            chart.Y2minValue = -1f;
            chart.Y2maxValue =  1.5f;
            chart.Y2Autoscale = false;
            // Switched back on below only when a BOOL track is added.
            chart.Y2Active = false;
            chart.Y2LegendVisible = false;
            chart.Y1Zoomable = true;
            chart.Y2Zoomable = false;
            
            //configurazione delle tracce
            m_tracks = new Track[ dl.TracksCount ];
            for (int i = 0; i < dl.TracksCount; i++)
            {
                m_tracks[i] = new Track();
                m_tracks[i].Name  = dl.TrackDescriptors[i].Name;
                m_tracks[i].EU    = dl.TrackDescriptors[i].EU;
                m_tracks[i].Format = dl.TrackDescriptors[i].GetFormat();
                m_tracks[i].Color = dl.TrackDescriptors[i].Color;
                m_tracks[i].Remark = dl.TrackDescriptors[i].Remark;
                // Column 0 of lswData is the time column from InitializeDataListView, so track i
                // names column 1 + i; TracksCount must not exceed the CH columns created there.
                lswData.Columns[1 + i].Text = m_tracks[i].Name;

                // Six subitems, matching the lswTracks columns: name, Avg, Min, Max, Dev and
                // remark. The four statistics show "-" until UpdateStatistic fills them.
                ListViewItem.ListViewSubItem[] subitems = new ListViewItem.ListViewSubItem[] {
                    new ListViewItem.ListViewSubItem(),
                    null,
                    null,
                    null,
                    null,
                    null};
                subitems[0].Text = m_tracks[i].Name;
                subitems[1] = new ListViewItem.ListViewSubItem();
                subitems[1].Text = "-";
                subitems[2] = new ListViewItem.ListViewSubItem();
                subitems[2].Text = "-";
                subitems[3] = new ListViewItem.ListViewSubItem();
                subitems[3].Text = "-";
                subitems[4] = new ListViewItem.ListViewSubItem();
                subitems[4].Text = "-";
                subitems[5] = new ListViewItem.ListViewSubItem();
                subitems[5].Text = m_tracks[i].Remark;
                // Image index 0. Tag links the row to its Track, so handlers and UpdateStatistic
                // can cast it back.
                ListViewItem lsi = new ListViewItem(subitems, 0);
                // The check box starts from Visible; lswTracks_SelectedIndexChanged later copies
                // the check state back into Visible.
                lsi.Checked = m_tracks[i].Visible;
                lsi.Tag = m_tracks[i];
                lsi.ForeColor = m_tracks[i].Color;
                lswTracks.Items.Add(lsi);

                // The type string "BOOL" is the only test that decides between the analog Y1 axis
                // and the digital Y2 axis.
                if (dl.TrackType(i) != "BOOL" )
                {
                    m_tracks[i].DigitalMode = false;
                    chart.AddTrackY1(m_tracks[i]);
                }
                else
                {
                    m_tracks[i].DigitalMode = true;
                    chart.AddTrackY2(m_tracks[i]);
                    chart.Y2Active = true;
                }
            }

            lswTracks.Items[0].Selected = true;

            Rete.Color    = Color.Green;
            RunStop.Color = Color.Red;
            WatchDog.Color = Color.Pink;
            // Event tracks are added after all channel tracks.
            chart.AddSpecialTrack(Rete);
            chart.AddSpecialTrack(RunStop);
            chart.AddSpecialTrack(WatchDog);
            
            chart.MoveOnChart += new Chart.MoveOnChartDelegate( chart_MoveOnChart );
            chart.SelectPoint += new Chart.SelectPointDelegate(chart_SelectPoint); 
            // configurazione filtro
            List<FilterState> Filters = new List<FilterState>();
            Filters.Add(new FilterState("Nessun Filtro", UIDataLogger.Filters.NONE));
            Filters.Add(new FilterState("Solo Campioni", UIDataLogger.Filters.SAMPLE ));
            Filters.Add(new FilterState("Solo stati Alimentazione", UIDataLogger.Filters.POWER));
            Filters.Add(new FilterState("Solo Run Stop Programmi", UIDataLogger.Filters.RUNSTOP));
            Filters.Add(new FilterState("Solo stati speciali", UIDataLogger.Filters.SPECIAL));

            // Binding can raise SelectedIndexChanged, which sets Filter and runs FillList over
            // mRecords.
            cmbFilter.DataSource = Filters;
            cmbFilter.DisplayMember = "Name";
            cmbFilter.ValueMember = "Value";
            cmbFilter.SelectedIndex = 0;

			// Called explicitly because the lswTracks handlers are not yet attached when row 0 is
			// selected above.
			SelectTrack(m_tracks[0]);
		}

		/// <summary>
		/// Asks for confirmation only when the chart has tracks. On Yes it empties lswData and
		/// clears the data of every track in chart.Tracks while holding a Monitor on the form, then
		/// redraws. The tracks themselves stay on the chart. It returns whether the clear happened,
		/// and LoadGraph uses that result to stop.
		/// </summary>
		protected virtual bool DeleteGraph()
		{   
			DialogResult risp = DialogResult.Yes;
            if (chart.Tracks.Count > 0)
            {
                risp= MessageBox.Show("Sicuri di voler cancellare il Datalogger/Trend?", "Elimina", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
            }
            
            if (risp == DialogResult.Yes)
			{
				Monitor.Enter(this);
				
				foreach (Track track in chart.Tracks)
				{
					lswData.Items.Clear();
				    track.Clear();
				}
				
				chart.RefreshChart();
				
				Monitor.Exit(this);
				
				return true;
			}
			else
			{
				return false;
			}
		}

		/// <summary>
		/// Copies the chart's track list, start date, colours and grid flags into a GraphFile and
		/// writes it with BinarySerializer to the chosen path, creating or overwriting the file.
		/// Only errors from Serialize are caught and reported; opening the stream is outside the
		/// try. The stream is closed in finally.
		/// </summary>
		private void SaveGraph()
		{
			//Apro un dialog per salvare il grafico
			SaveFileDialog SaveDialog = new SaveFileDialog();
			
			SaveDialog.Title = "Save Datalogger/Trends";
			SaveDialog.InitialDirectory = ChartPath;
			SaveDialog.Filter = "Datalogger/Trends(*" + FileFilter + ")|*" + FileFilter;
			SaveDialog.FileName = "";
			
			if (SaveDialog.ShowDialog(this) == DialogResult.OK)
			{
				FileInfo fi = new FileInfo(SaveDialog.FileName);
				
				BinarySerializer serializer = new BinarySerializer();
				GraphFile gf = new GraphFile();

				gf.Tracks = chart.Tracks;
				gf.StartDate = chart.StartDate;
				gf.BackGroundColor		= chart.BackColor;
				gf.GridColor			= chart.GridColor;
				gf.ShowXGrid			= chart.ShowXGrid;
				gf.ShowYGrid			= chart.ShowYGrid;

				FileStream fs = new FileStream(fi.FullName, FileMode.Create);
				try
				{
					serializer.Serialize(fs, gf);
				}
				catch
				{
					MessageBox.Show(this, "Impossibile salvare il grafico.", "Data Logger", MessageBoxButtons.OK, MessageBoxIcon.Error);
				}
				finally
				{
					if ( fs != null )
					{
						fs.Close();
						fs.Dispose();
					}
				}
			}
		}
		
		/// <summary>
		/// After a file is chosen and DeleteGraph is confirmed, it empties the chart tracks, both
		/// lists and lswData's columns. It then deserializes a GraphFile, puts each track on Y1 or
		/// Y2 according to Axis, replays the points against track 0's timeline, and restores the
		/// chart settings. Any exception during reading is swallowed, and the chart stays as far as
		/// the loading got.
		/// </summary>
		public void LoadGraph()
		{
			//Apro un dialog per caricare il grafico
			OpenFileDialog OpenDialog = new OpenFileDialog();
			
			OpenDialog.Title = "Load Datalogger/Trends";
			OpenDialog.InitialDirectory = ChartPath;
			OpenDialog.Filter = "Datalogger/Trends(*" + FileFilter + ")|*" + FileFilter;

			if (OpenDialog.ShowDialog() == DialogResult.OK)
			{
				FileInfo fi = new FileInfo(OpenDialog.FileName);

				//il caricamento annulla il grafico attuale
				if (!DeleteGraph())
				{
					return;
				}

				//prima di eseguire l'operazione di caricamento elimino tutti i dati esistenti
				chart.Tracks.Clear();
				lswData.Items.Clear();
				lswData.Columns.Clear();
				lswTracks.Items.Clear();

				BinarySerializer serializer = new BinarySerializer();
                
				FileStream fs = new FileStream(fi.FullName, FileMode.Open);
				try
				{
					GraphFile gf = (GraphFile)serializer.Deserialize(fs);

					//we need to recalculate timestamps depending on startdate difference
					int sampleCount = ((Track)gf.Tracks[0]).Samples();

					Single timestamp;
					// index[i] is the next unread point of track i; value[i] falls back to 0 when
					// track i has no point at the current X.
					int[] index = new int[gf.Tracks.Count];
					float[] value = new float[gf.Tracks.Count];
					PointF[][] samples = new PointF[gf.Tracks.Count][];

					int i = 0;
					foreach (Track track in gf.Tracks)
					{
						// Points are copied out and the track is emptied, so AddData can rebuild
						// all tracks in step below.
						samples[i] = (PointF[])track.Points.ToArray( typeof(PointF ) );
						track.Points = new ArrayList();
						if (track.Axis == 0)
							chart.AddTrackY1(track);
						else
							chart.AddTrackY2(track);
						i++;
					}

					// Example: track 0 has points at X = 0, 100 and 200, and track 1 has points at
					// 0 and 200. Track 1 gets its own Y at 0, then 0 at 100, then its own Y at
					// 200. Points whose X is not on track 0's timeline are never added back.
					for (int l = 0; l < sampleCount; l++)
					{
						timestamp = samples[0][l].X;
						i = 0;
						foreach (Track track in gf.Tracks)
						{
							value[i] = 0;
							if (samples[i][index[i]].X == timestamp)
							{
								value[i] = samples[i][index[i]].Y;
								index[i]++;
							}
							track.AddData(timestamp, value[i]);
							i++;
						}
   					}

					// Settings are restored after the tracks are rebuilt; then track 0 is selected
					// and the chart is redrawn.
					chart.StartDate = gf.StartDate;
					chart.BackColor			= gf.BackGroundColor;
					chart.GridColor			= gf.GridColor;
					chart.ShowXGrid			= gf.ShowXGrid;
					chart.ShowYGrid			= gf.ShowYGrid;
					SelectTrack((Track)gf.Tracks[0]);
					chart.RefreshChart();
				}
				catch
				{
				}
				finally
				{
					if ( fs != null )
					{
						fs.Close();
						fs.Dispose();
					}
				}
			}
		}

		/// <summary>
		/// Dispatches by comparing the clicked button with each field. A toggle button's Pushed
		/// already shows its new state when this runs. Cursor mode and zoom mode exclude each
		/// other: turning one on unpushes and disables the other.
		/// </summary>
		private void tlb_ButtonClick(object sender, ToolBarButtonClickEventArgs e)
		{
			if (e.Button == tlbReset)
				DeleteGraph();
			if (e.Button == tlbSave)
				SaveGraph();
			if (e.Button == tlbLoad)
				LoadGraph();

			if (e.Button == tlbPlay)
			{
				// Play switches sampling in the manager; m_play is not touched.
				dlm.Play = tlbPlay.Pushed;
			}

			if (e.Button == tlbSetup)
			{
				// Modal dialog that edits the chart directly; afterwards the chart is redrawn and
				// the statistics texts and colours are rewritten.
				UIChartProperties ucp = new UIChartProperties(chart);
				ucp.ShowDialog();

				chart.RefreshChart();
                UpdateStatistic();
			}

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
				// X autoscale and X scrolling are always set opposite to each other.
				chart.XScroll    = !e.Button.Pushed;
				chart.RefreshChart();
			}

			if (e.Button == tlbPan)
			{
				chart.Pan();
			}

			if (e.Button == tlbAutoscaleY)
			{
				chart.Y1Autoscale = e.Button.Pushed;
				chart.RefreshChart();
			}
			
			if (e.Button == tlbMarkers)
			{
                // Reuses the track-list handler to reapply markers to the current selection; that
                // handler ignores its arguments, so nulls are accepted.
                lswTracks_SelectedIndexChanged(null, null);
			}
		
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
		/// Writes each row's Track Avg, Min, Max and Dev into subitems 1 to 4, using the track's
		/// format followed by its unit; an empty format falls back to "{0}". Example: Format
		/// "{0:0.00}", EU "bar" and Avg 1.234 give "1.23 bar", with the current culture's decimal
		/// separator.
		/// </summary>
		private void UpdateStatistic()
		{
            string format = "";
			foreach (ListViewItem lst in lswTracks.Items)
			{
				Track track = (Track)lst.Tag;

                if (track.Format ==""){
                    format = "{0}";
                } else{
                    format = track.Format;
                }

				lst.SubItems[1].Text = String.Format (format + " " + track.EU, track.Avg);
				lst.SubItems[2].Text = String.Format (format + " " + track.EU, track.Min);
				lst.SubItems[3].Text = String.Format (format + " " + track.EU, track.Max);
				lst.SubItems[4].Text = String.Format (format + " " + track.EU, track.Dev);
				lst.ForeColor = track.Color;
			}
		}

		/// <summary>
		/// For a Y1 track it sets the Y1 legend title and colours from the track. Every non-null
		/// track also sets the window title, using the remark if it is not empty, otherwise the
		/// name. chart.SelectTrack and m_selectedtrack are assigned even when track is null.
		/// Example: Name "T1", Remark "", EU "bar" gives the legend "T1 (bar)".
		/// </summary>
		private void SelectTrack(Track track)
		{
			if (track!=null)
			{
				if (track.Axis == 0)
				{
					chart.Y1legendTitle = ((track.Remark == "") ? track.Name : track.Remark) + ((track.EU != "") ? String.Format(" ({0})",track.EU) : "");
					chart.Y1LegendColor = track.Color; 
 					chart.Y1LegendTitleColor = track.Color;
				}
			}
			
			if (track != null)
			{
				this.Text = "Grafico - Traccia [" + ((track.Remark == "") ? track.Name : track.Remark) + "]";
			}
			
			chart.SelectTrack = track;
			m_selectedtrack = track;
		}

		/// <summary>
		/// Moves the chart cursor to the X stored in the selected row's Tag, which must be a boxed
		/// float. Rows built by AddRecord carry no Tag, so selecting them only redraws.
		/// </summary>
		private void lswData_SelectedIndexChanged(object sender, EventArgs e)
		{    
			if (lswData.SelectedItems.Count > 0)
			{    
                if ( lswData.SelectedItems[0].Tag != null )
                {
					chart.CurrentX = (float)lswData.SelectedItems[0].Tag;
                    chart.RefreshChart();
                }
                else
                {
					chart.RefreshChart();
                }
            }
		}

		/// <summary>
		/// Runs on selection changes, on check changes and for the Markers button. With a selected
		/// row, it selects that track and turns its statistics on; if Markers is pushed, that track
		/// gets square markers and all others normal ones, otherwise every track gets normal
		/// markers. It then copies each row's check state into its track's Visible and redraws,
		/// whether or not a row is selected.
		/// </summary>
		private void lswTracks_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (lswTracks.SelectedItems.Count > 0)
			{
				if (lswTracks.SelectedItems[0].Tag != null)
				{
					SelectTrack((Track)lswTracks.SelectedItems[0].Tag);
				}

				//deseleziono la vecchia traccia
				if (m_selectedtrack != null)
				{
					m_selectedtrack.ShowStatistic = false;
				}

				//seleziono la traccia correntemente selezionata
				//setto il nuovo marker correntemente selezioanto
				if (m_selectedtrack != null)
				{            
	                if (tlbMarkers.Pushed)
	                {
	                    foreach (Track item in chart.Tracks)
	                    {
	                        if (m_selectedtrack == item)
	                        {
	                            item.PointMarkers = Track.Markers.SQUARE_MARKER;
	                        }
	                        else
	                        {
	                            item.PointMarkers = Track.Markers.NORMAL_MARKER;
	                        }
	                    }
	                }
	                else
	                {
	                    foreach (Track item in chart.Tracks)
	                    {
	                        item.PointMarkers = Track.Markers.NORMAL_MARKER;
	                    }
	                }
	                
					m_selectedtrack.ShowStatistic = true;
				}
			}

			foreach(ListViewItem item in lswTracks.Items)
            {
				Track track = (Track)item.Tag;
                track.Visible = item.Checked;
            }

			chart.RefreshChart();
		}

		/// <summary>
		/// Raised by the manager on its worker thread; Invoke runs UpdateList on the form's thread
		/// and blocks the worker until it returns.
		/// </summary>
		private void dlm_ReadData(object sender, DataLoggerManager.ReadDataArguments e)
		{
			UpdateDelegate UpdateControl = UpdateList;
			Invoke(UpdateControl, new object[] { e } );
		}

		/// <summary>
		/// Same marshalling as dlm_ReadData, but for the report of the available time range.
		/// </summary>
		private void dlm_TimeSpanRead(object sender, DataLoggerManager.TimeSpanReadArguments e)
		{
            UpdateTimeSpanDelegate UpdateTimeSpanControl = UpdateTimeSpan;
			Invoke(UpdateTimeSpanControl, new object[] { e });
		}

        /// <summary>
        /// Column 0 holds the time, labelled according to whether the logger has a date-time field.
        /// Then come CH columns for Fields.Length - 2 fields, then a T column for the record type.
        /// Example: 6 fields give Tempo, CH0 to CH3 and T, six columns in all. AddRecord sizes its
        /// subitems from this column count.
        /// </summary>
        public void InitializeDataListView()
        {
        	if (dl.HasDateTimeField)
			{
	            lswData.Columns.Add("Data/Ora", 130, HorizontalAlignment.Left);
			}
			else
			{
				lswData.Columns.Add("Tempo", 100 , HorizontalAlignment.Left);
			}

		    for (int i = 0; i < dl.Fields.Length - 2 ; i++)
		    {
			    lswData.Columns.Add( "CH" + i.ToString() , 50, HorizontalAlignment.Left );
		    }

            lswData.Columns.Add("T", 30, HorizontalAlignment.Left);
        }

		/// <summary>
		/// Runs on the UI thread when the manager reports the available range. It first stops the
		/// current worker and waits for it without a timeout. On NONE it shows UITimeSpan, and on
		/// OK it starts a new worker on ContinueThread with the chosen span. On Cancel no worker is
		/// restarted. Communication or data errors show a message and close the form.
		/// </summary>
		private void UpdateTimeSpan(DataLoggerManager.TimeSpanReadArguments e)
        {
			//devo interrompere la lettura per poterla ripristinare a seconda dell'intervallo selezionato
			if (m_updatethread != null)
			{
				m_updatethread.Abort();
				m_updatethread.Join();
			}

			if (e.Error == DataLoggerManager.ErrorCodes.NONE)
			{
				UITimeSpan uit = new UITimeSpan(e.Begin, e.End, e.Samples, dl.Size);

				if ( uit.ShowDialog(this) == DialogResult.OK )
				{
					if (e.Begin is DateTime)
					{
						// Only DateTime ranges move the start. Example: End 12:00 with a 2-hour
						// span gives a StartDate of 10:00, and sample X values are milliseconds
						// after that date.
						chart.StartDate = ((DateTime)e.End).Subtract(uit.TimeSpan);
					}
					this.Cursor = Cursors.WaitCursor;
					Application.DoEvents();

					m_updatethread = new Thread(new ParameterizedThreadStart(DataLoggerManager.ContinueThread));
					// The span is set before Start, so the new thread sees the chosen value.
					dlm.timespan = uit.TimeSpan;
                    m_updatethread.Start(dlm);
                    Application.DoEvents();
				}
			}
			else if (e.Error == DataLoggerManager.ErrorCodes.COMUNICATION)
			{
				MessageBox.Show(this, "Impossibile leggere i dati dal data logger. Errore di comunicazione.", "Data Logger", MessageBoxButtons.OK, MessageBoxIcon.Error);
				this.Close();  
			}
			else if (e.Error == DataLoggerManager.ErrorCodes.DATA)
			{
				MessageBox.Show(this, "Impossibile leggere i dati dal data logger. I dati contenuti sono corrotti.", "Data Logger", MessageBoxButtons.OK, MessageBoxIcon.Error);
				this.Close();  
			}
        }
        
        /// <summary>
        /// Handles one batch of records on the UI thread. On NONE, each record is listed if it
        /// passes Filter and is always charted at its milliseconds after chart.StartDate. Samples
        /// feed the channel tracks; other record types feed the event tracks. Afterwards it sorts
        /// the event tracks, recomputes statistics, merges the batch into mRecords and redraws.
        /// When the batch is Complete it starts a real-time worker. Errors show a message and close
        /// the form.
        /// </summary>
        private void UpdateList( DataLoggerManager.ReadDataArguments e )
        {
          tlsProgress.Minimum = 0;
          // Maximum is count + 1, so after one increment per record Value stays in range; for
          // example, 10 records move Value from 0 to 10 out of 11.
          tlsProgress.Maximum = e.RecordList.Count + 1;
          tlsProgress.Value   = 0;
            
          if (e.Error == DataLoggerManager.ErrorCodes.NONE)
          {
		     foreach (DataLogger.DataLoggerRecord record in e.RecordList)
		     {
				 //analizzo il record per scrivere a schermo solo il filtro desiderato
				 bool visible = false;

                 // Filter holds a single value, so at most one of these tests can apply to a
                 // record.
                 if ( Filter == Filters.NONE )
                     visible = true;

                 if ( Filter == Filters.SAMPLE )
                     if ( record.Type == DataLogger.DataLoggerRecord.RecordTypes.SAMPLE)
                        visible = true;

                 if ( Filter == Filters.RUNSTOP ){
                     if ( (record.Type == DataLogger.DataLoggerRecord.RecordTypes.RUN )
                       || (record.Type == DataLogger.DataLoggerRecord.RecordTypes.STOP)
						   )
					     visible = true;
                 }

                 if (Filter == Filters.POWER)
                 {
                     if ((record.Type == DataLogger.DataLoggerRecord.RecordTypes.POWER_UP)
                         || (record.Type == DataLogger.DataLoggerRecord.RecordTypes.POWER_DOWN)
                         )
                         visible = true;
                 }

                 if (Filter == Filters.SPECIAL)
                 {
                     if ((record.Type == DataLogger.DataLoggerRecord.RecordTypes.POWER_UP)
                         || (record.Type == DataLogger.DataLoggerRecord.RecordTypes.POWER_DOWN)
                         || (record.Type == DataLogger.DataLoggerRecord.RecordTypes.RUN)
                         || (record.Type == DataLogger.DataLoggerRecord.RecordTypes.STOP)
                         || (record.Type == DataLogger.DataLoggerRecord.RecordTypes.WATCHDOG)
                         )
                         visible = true;
                 }

                 if (visible)
                 {
                     // Real-time records are appended; other batches are inserted at the top, so
                     // later records in a batch appear above earlier ones.
                     if (e.RealTimeMode)
                     {
                         lswData.Items.Add(AddRecord(record));
                     }
                     else
                     {
                         lswData.Items.Insert(0, AddRecord(record));
                     }
                 }
                
                 // Charting ignores Filter: every record reaches its track.
                 if (record.Type == DataLogger.DataLoggerRecord.RecordTypes.SAMPLE)
                 {
                     for (int i = 0; i < dl.TracksCount; i++)
                     {
                         // Values[i] is converted through descriptor i, so record values must be
                         // index-aligned with the tracks.
                         m_tracks[i].AddData((float)record.Milliseconds(chart.StartDate), (float)dl.TrackDescriptors[i].EUValue(record.Values[i]));
                     }
                 }
                 else
                 {
                     if (record.Type == DataLogger.DataLoggerRecord.RecordTypes.POWER_DOWN)
                     {
                         Rete.AddData((float)record.Milliseconds(chart.StartDate), true);
                     }
                     if (record.Type == DataLogger.DataLoggerRecord.RecordTypes.POWER_UP)
                     {
                         Rete.AddData((float)record.Milliseconds(chart.StartDate), false);
                     }
                     if (record.Type == DataLogger.DataLoggerRecord.RecordTypes.RUN)
                     {
                         RunStop.AddData((float)record.Milliseconds(chart.StartDate), false);
                     }
                     if (record.Type == DataLogger.DataLoggerRecord.RecordTypes.STOP)
                     {
                         RunStop.AddData((float)record.Milliseconds(chart.StartDate), true);
                     }
                     if (record.Type == DataLogger.DataLoggerRecord.RecordTypes.WATCHDOG)
                     {
                         
                         // true then false at the same X draws a single spike, and Rete is also
                         // set back to false at that instant.
                         WatchDog.AddData((float)record.Milliseconds(chart.StartDate), true);
                         WatchDog.AddData((float)record.Milliseconds(chart.StartDate), false);
                         Rete.AddData((float)record.Milliseconds(chart.StartDate), false); //al riavvio del processore posso crodere di avere un datalogger sempre acceso
                     }
                 }

               
                 tlsProgress.Value++;
             }
              // Points are appended in batch order, so each event track is sorted once the batch
              // is done.
              Rete.Sort();
              RunStop.Sort() ;
              WatchDog.Sort();
             for (int i = 0; i < dl.TracksCount; i++)
             {
                m_tracks[i].UpdateStatistic();
             }

             tlsProgress.Value = 0;
             if (lswData.Items.Count > 0)
             {
                 lswData.Items[lswData.Items.Count - 1].EnsureVisible();//mi posiziono sull'ultimo elemento, utile durante il lungo caricamento
             }
            
             mRecords.AddRange(e.RecordList); //aggiungo i nuovi dati
             // Sorts with DataLoggerRecord's own comparison. List.Sort is not stable, so records
             // that compare equal may land in any order.
             mRecords.Sort();

             //ordino i record che appartengono allo stesso istante
             DataLogger.DataLoggerRecord rec;
             // Single pass over adjacent pairs with the same time that start with a non-sample
             // record: POWER_UP before POWER_DOWN becomes POWER_DOWN before POWER_UP, and RUN
             // before STOP becomes STOP before RUN. FillList shows records in this order.
             for (int i = 0; i < mRecords.Count - 1; i++)
             {
                if (mRecords[i].Type != DataLogger.DataLoggerRecord.RecordTypes.SAMPLE)
                 {
                     if (DataLoggerManager.TimeDifference(mRecords[i].Time,mRecords[i+1].Time) == 0 )
                     {
                         if (mRecords[i].Type == DataLogger.DataLoggerRecord.RecordTypes.POWER_UP)
                         {
                             if (mRecords[i+1].Type == DataLogger.DataLoggerRecord.RecordTypes.POWER_DOWN)
                             {
                                rec = mRecords[i];
                                mRecords[i] = mRecords[i + 1];
                                mRecords[i + 1] = rec;
                             }
                         }

                          if (mRecords[i].Type == DataLogger.DataLoggerRecord.RecordTypes.RUN)
                          {
                              if (mRecords[i + 1].Type == DataLogger.DataLoggerRecord.RecordTypes.STOP)
                              {
                                 rec = mRecords[i];
                                 mRecords[i] = mRecords[i + 1];
                                 mRecords[i + 1] = rec;
                              }
                          }
                     }
                 }
             }
                                  
            chart.RefreshChart();
            UpdateStatistic();

            this.Cursor = Cursors.Arrow;
            // Complete ends the bulk read; from here m_updatethread refers to the real-time
            // worker, which FormClosing stops.
            if (e.Complete)
            {
                m_updatethread = new Thread(new ParameterizedThreadStart(DataLoggerManager.RealTimeThread));
                m_updatethread.Start(dlm);
            }
        }
                 else if (e.Error == DataLoggerManager.ErrorCodes.COMUNICATION)
                 {
                 // Closing raises FormClosing, which stops whatever worker m_updatethread
                 // currently refers to.
                 MessageBox.Show(this, "Impossibile leggere i dati dal data logger. Errore di comunicazione.", "Data Logger", MessageBoxButtons.OK, MessageBoxIcon.Error);
                 this.Close();
                 }
                     else if (e.Error == DataLoggerManager.ErrorCodes.DATA)
                     {
                        MessageBox.Show(this, "Impossibile leggere i dati dal data logger. I dati contenuti sono corrotti.", "Data Logger", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        this.Close();
                     }
        }

        /// <summary>
        /// Rebuilds lswData from all of mRecords in their stored order, using the same filter rules
        /// as UpdateList but always appending; the chart is left untouched.
        /// </summary>
        private void FillList()
        {
            lswData.Items.Clear();

            foreach (DataLogger.DataLoggerRecord record in mRecords)
            {
                //analizzo il record per scrivere a schermo solo il filtro desiderato
                bool visible = false;

                if (Filter == Filters.NONE)
                    visible = true;

                if (Filter == Filters.SAMPLE)
                    if (record.Type == DataLogger.DataLoggerRecord.RecordTypes.SAMPLE)
                        visible = true;

                if (Filter == Filters.RUNSTOP)
                {
                    if ((record.Type == DataLogger.DataLoggerRecord.RecordTypes.RUN)
                      || (record.Type == DataLogger.DataLoggerRecord.RecordTypes.STOP)
                        )
                        visible = true;
                }

                if (Filter == Filters.POWER)
                {
                    if ((record.Type == DataLogger.DataLoggerRecord.RecordTypes.POWER_UP)
                        || (record.Type == DataLogger.DataLoggerRecord.RecordTypes.POWER_DOWN)
                        )
                        visible = true;
                }

                if (Filter == Filters.SPECIAL)
                {
                    if ((record.Type == DataLogger.DataLoggerRecord.RecordTypes.POWER_UP)
                        || (record.Type == DataLogger.DataLoggerRecord.RecordTypes.POWER_DOWN)
                        || (record.Type == DataLogger.DataLoggerRecord.RecordTypes.RUN)
                        || (record.Type == DataLogger.DataLoggerRecord.RecordTypes.STOP)
                        || (record.Type == DataLogger.DataLoggerRecord.RecordTypes.WATCHDOG)
                        )
                        visible = true;
                }

                if (visible)
                {
                    lswData.Items.Add(AddRecord(record));
                }
            }
        }

        /// <summary>
        /// Builds one subitem per lswData column: the time text first, then each field's formatted
        /// value for SAMPLE records or "-" for other types, then the type text. Example: with 6
        /// fields the type goes to index 1 + 6 - 2 = 5, the sixth column. The item gets image index
        /// 0 and no Tag.
        /// </summary>
        private ListViewItem AddRecord(DataLogger.DataLoggerRecord record)
        {
            ListViewItem.ListViewSubItem[] items;
            items = new ListViewItem.ListViewSubItem[lswData.Columns.Count ];

            items[0] = new ListViewItem.ListViewSubItem();
            items[0].Text = record.Time.ToString();

            for (int i = 0; i < dl.Fields.Length - 2; i++)
            {
                items[1 + i] = new ListViewItem.ListViewSubItem();
                if (record.Type == DataLogger.DataLoggerRecord.RecordTypes.SAMPLE)
                {
                    items[1 + i].Text = dl.TrackDescriptors[i].FormatValue(record.Values[i]);
                }
                else
                {
                    items[1 + i].Text = "-";
                }
            }
            items[1 + dl.Fields.Length - 2] = new ListViewItem.ListViewSubItem();
            items[1 + dl.Fields.Length - 2].Text = record.GetTypeString();

            return new ListViewItem(items, 0);
        }

        /// <summary>
        /// Stores the clicked point in m_actualpoint and shows it in tlsCurrentValue. X is shown as
        /// a date and time when ShowDate is on, because X counts milliseconds from StartDate, and
        /// as a raw number otherwise; Y follows in the selected track's format and unit. Example:
        /// StartDate 10:00:00 and X 90000 show 10:01:30.
        /// </summary>
        void chart_SelectPoint(Chart.MoveOnChartArgs e)
        {
            if (chart.SelectTrack == null)
                return;

            if (chart.ShowDate)
            {
                DateTime offset = chart.StartDate;
                m_actualpoint = e.Point1;
                DateTime start = chart.StartDate;
                DateTime point = start.AddMilliseconds(e.Point1.X);
                tlsCurrentValue.Text = point.ToShortDateString() + " " +    //data
                                       point.ToLongTimeString() + " ";      //orario
            }
            else
            {
                m_actualpoint = e.Point1;
                tlsCurrentValue.Text = e.Point1.X.ToString();
            }

            tlsCurrentValue.Text += String.Format((chart.SelectTrack.Format == "" ? "{0}" : chart.SelectTrack.Format) + " " + chart.SelectTrack.EU, e.Point1.Y);
            ShowDifferences();
        }
		
		/// <summary>
		/// Same formatting as chart_SelectPoint, but for the pointer position, which is kept in
		/// m_screenpoint and shown in tlsCoordinates1.
		/// </summary>
		void chart_MoveOnChart(Chart.MoveOnChartArgs e)
		{
			if (chart.SelectTrack == null)
				return;

			if (chart.ShowDate)
			{
				DateTime offset = chart.StartDate;
				m_screenpoint = e.Point1;
				DateTime start = chart.StartDate;
				DateTime point = start.AddMilliseconds(e.Point1.X);
				tlsCoordinates1.Text = point.ToShortDateString() + " " +    //data
														point.ToLongTimeString() + " ";      //orario
			}
			else
			{
                m_screenpoint = e.Point1;
                tlsCoordinates1.Text = e.Point1.X.ToString();
			}

			tlsCoordinates1.Text += String.Format((chart.SelectTrack.Format == "" ? "{0}" : chart.SelectTrack.Format) + " " + chart.SelectTrack.EU, e.Point1.Y);
            ShowDifferences();
		}
		
		/// <summary>
		/// Shows the X distance between the selected point and the pointed point, then the Y
		/// difference, pointed minus selected. Under 5000 it shows ms, up to 60000 seconds, up to
		/// 6,000,000 minutes, and hours beyond that. Example: 90000 gives "1.5 min" and 7,200,000
		/// gives "2.0 h", with the culture's decimal separator. Exactly 5000 shows "5.0 s".
		/// </summary>
		private void ShowDifferences()
		{
            if (chart.SelectTrack == null)
				return;
		
            float diff = Math.Abs(m_actualpoint.X - m_screenpoint.X);
            if (diff < 5000) //5 secondi
            {
                tlsDifferences.Text =  String.Format("{0:0.0}", diff / 1) + " ms ";
            } 
            else if (diff >= 5000 && (diff <= 60000)) 
            {
                tlsDifferences.Text = String.Format("{0:0.0}", diff/1000) + " s ";
            } 
            else if (diff >= 60000 && diff <= 1000*60*100) 
            {
                tlsDifferences.Text = String.Format("{0:0.0}", diff/(1000*60)) + " min ";
            } 
            else if (diff >= 1000*60*100) 
            {
                tlsDifferences.Text = String.Format("{0:0.0}", diff/(1000*60*60)) + " h ";
            }

            // The Y difference uses the same format and unit as the selected track.
            tlsDifferences.Text += String.Format((chart.SelectTrack.Format == "" ? "{0}" : chart.SelectTrack.Format) + " " + chart.SelectTrack.EU, m_screenpoint.Y - m_actualpoint.Y);
		}

        /// <summary>
        /// Reads the Filters value of the selected FilterState and rebuilds the list from mRecords;
        /// events raised while SelectedValue is still null are skipped.
        /// </summary>
        private void cmbFilter_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (cmbFilter.SelectedValue != null)
            { 
                Filter = ((FilterState)cmbFilter.SelectedItem).Value;
                FillList();
            }
        }

        #region Codice generato da Progettazione Windows Form

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Disposes the components owned by the container, such as the image list; the base
			// class then disposes the form's controls.
			if( disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code

        /// <summary>
        /// Delegate types that Invoke uses to run UpdateList and UpdateTimeSpan on the UI thread.
        /// </summary>
        private delegate void UpdateDelegate(DataLoggerManager.ReadDataArguments e); 
        private delegate void UpdateTimeSpanDelegate(DataLoggerManager.TimeSpanReadArguments e);

		/// <summary>
		/// Lays out the form: on the left, the filter combo above lswData, with lswTracks below; on
		/// the right, the toolbar, the chart and the status strip. Play and X autoscale start
		/// pushed, matching XAutoscale true and XScroll false on the chart. FormClosing and
		/// cmbFilter are wired here, while the toolbar is wired by the two-argument constructor.
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UIDataLogger));
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.splitContainer2 = new System.Windows.Forms.SplitContainer();
            this.panel1 = new System.Windows.Forms.Panel();
            this.label1 = new System.Windows.Forms.Label();
            this.cmbFilter = new System.Windows.Forms.ComboBox();
            this.lswData = new System.Windows.Forms.ListView();
            this.lswTracks = new System.Windows.Forms.ListView();
            this.colTrack = new System.Windows.Forms.ColumnHeader();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader5 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.stb = new System.Windows.Forms.StatusStrip();
            this.tlsProgress = new System.Windows.Forms.ToolStripProgressBar();
            this.tlsCurrentValue = new System.Windows.Forms.ToolStripStatusLabel();
            this.tlsCoordinates1 = new System.Windows.Forms.ToolStripStatusLabel();
            this.tlsDifferences = new System.Windows.Forms.ToolStripStatusLabel();
            this.toolStripStatusLabel1 = new System.Windows.Forms.ToolStripStatusLabel();
            this.toolStripStatusLabel2 = new System.Windows.Forms.ToolStripStatusLabel();
            this.toolStripStatusLabel3 = new System.Windows.Forms.ToolStripStatusLabel();
            this.chart = new DataLoggers.Chart();
            this.tlb = new System.Windows.Forms.ToolBar();
            this.tlbSave = new System.Windows.Forms.ToolBarButton();
            this.tlbLoad = new System.Windows.Forms.ToolBarButton();
            this.tlbReset = new System.Windows.Forms.ToolBarButton();
            this.tlbPlay = new System.Windows.Forms.ToolBarButton();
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
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.splitContainer2.Panel1.SuspendLayout();
            this.splitContainer2.Panel2.SuspendLayout();
            this.splitContainer2.SuspendLayout();
            this.panel1.SuspendLayout();
            this.stb.SuspendLayout();
            this.SuspendLayout();
            // 
            // splitContainer1
            // 
            this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer1.Location = new System.Drawing.Point(0, 0);
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.splitContainer2);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.stb);
            this.splitContainer1.Panel2.Controls.Add(this.chart);
            this.splitContainer1.Panel2.Controls.Add(this.tlb);
            this.splitContainer1.Size = new System.Drawing.Size(673, 484);
            this.splitContainer1.SplitterDistance = 201;
            this.splitContainer1.TabIndex = 0;
            // 
            // splitContainer2
            // 
            this.splitContainer2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer2.Location = new System.Drawing.Point(0, 0);
            this.splitContainer2.Name = "splitContainer2";
            this.splitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitContainer2.Panel1
            // 
            this.splitContainer2.Panel1.Controls.Add(this.panel1);
            this.splitContainer2.Panel1.Controls.Add(this.lswData);
            // 
            // splitContainer2.Panel2
            // 
            this.splitContainer2.Panel2.Controls.Add(this.lswTracks);
            this.splitContainer2.Size = new System.Drawing.Size(201, 484);
            this.splitContainer2.SplitterDistance = 225;
            this.splitContainer2.TabIndex = 2;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.label1);
            this.panel1.Controls.Add(this.cmbFilter);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(201, 28);
            this.panel1.TabIndex = 2;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(2, 6);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(29, 13);
            this.label1.TabIndex = 1;
            this.label1.Text = "Filtro";
            // 
            // cmbFilter
            // 
            this.cmbFilter.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cmbFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbFilter.FormattingEnabled = true;
            this.cmbFilter.Location = new System.Drawing.Point(36, 3);
            this.cmbFilter.Name = "cmbFilter";
            this.cmbFilter.Size = new System.Drawing.Size(162, 21);
            this.cmbFilter.TabIndex = 0;
            this.cmbFilter.SelectedIndexChanged += new System.EventHandler(this.cmbFilter_SelectedIndexChanged);
            // 
            // lswData
            // 
            this.lswData.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lswData.BackColor = System.Drawing.Color.Black;
            this.lswData.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(192)))), ((int)(((byte)(0)))));
            this.lswData.FullRowSelect = true;
            this.lswData.HideSelection = false;
            this.lswData.Location = new System.Drawing.Point(0, 28);
            this.lswData.MultiSelect = false;
            this.lswData.Name = "lswData";
            this.lswData.Size = new System.Drawing.Size(198, 194);
            this.lswData.TabIndex = 1;
            this.lswData.UseCompatibleStateImageBehavior = false;
            this.lswData.View = System.Windows.Forms.View.Details;
            // 
            // lswTracks
            // 
            this.lswTracks.BackColor = System.Drawing.Color.Black;
            this.lswTracks.CheckBoxes = true;
            this.lswTracks.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colTrack,
            this.columnHeader1,
            this.columnHeader3,
            this.columnHeader4,
            this.columnHeader5,
            this.columnHeader2});
            this.lswTracks.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lswTracks.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(192)))), ((int)(((byte)(0)))));
            this.lswTracks.FullRowSelect = true;
            this.lswTracks.Location = new System.Drawing.Point(0, 0);
            this.lswTracks.MultiSelect = false;
            this.lswTracks.Name = "lswTracks";
            this.lswTracks.Size = new System.Drawing.Size(201, 255);
            this.lswTracks.TabIndex = 2;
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
            // stb
            // 
            this.stb.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tlsProgress,
            this.tlsCurrentValue,
            this.tlsCoordinates1,
            this.tlsDifferences,
            this.toolStripStatusLabel1,
            this.toolStripStatusLabel2,
            this.toolStripStatusLabel3});
            this.stb.Location = new System.Drawing.Point(0, 462);
            this.stb.Name = "stb";
            this.stb.Size = new System.Drawing.Size(468, 22);
            this.stb.TabIndex = 6;
            this.stb.Text = "statusStrip1";
            // 
            // tlsProgress
            // 
            this.tlsProgress.AutoSize = false;
            this.tlsProgress.Name = "tlsProgress";
            this.tlsProgress.Size = new System.Drawing.Size(70, 16);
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
            // toolStripStatusLabel1
            // 
            this.toolStripStatusLabel1.Image = global::DataLoggers.Properties.Resources.mancarete;
            this.toolStripStatusLabel1.Name = "toolStripStatusLabel1";
            this.toolStripStatusLabel1.Size = new System.Drawing.Size(53, 17);
            this.toolStripStatusLabel1.Text = "Power";
            // 
            // toolStripStatusLabel2
            // 
            this.toolStripStatusLabel2.Image = global::DataLoggers.Properties.Resources.runstop;
            this.toolStripStatusLabel2.Name = "toolStripStatusLabel2";
            this.toolStripStatusLabel2.Size = new System.Drawing.Size(67, 17);
            this.toolStripStatusLabel2.Text = "Run Stop";
            // 
            // toolStripStatusLabel3
            // 
            this.toolStripStatusLabel3.Image = global::DataLoggers.Properties.Resources.wdt;
            this.toolStripStatusLabel3.Name = "toolStripStatusLabel3";
            this.toolStripStatusLabel3.Size = new System.Drawing.Size(46, 17);
            this.toolStripStatusLabel3.Text = "WDT";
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
            this.chart.LegendFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chart.Location = new System.Drawing.Point(-1, 28);
            this.chart.MarkerColor = System.Drawing.Color.White;
            this.chart.Name = "chart";
            this.chart.SelectTrack = null;
            this.chart.ShowCursor = false;
            this.chart.ShowDate = true;
            this.chart.ShowStatistic = true;
            this.chart.ShowXGrid = true;
            this.chart.ShowYGrid = true;
            this.chart.Size = new System.Drawing.Size(469, 431);
            this.chart.TabIndex = 5;
            this.chart.Title = "Grafico";
            this.chart.TitleColor = System.Drawing.Color.White;
            this.chart.TitleFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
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
            this.chart.Y2LegendColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(192)))), ((int)(((byte)(0)))));
            this.chart.Y2legendTitle = "Z (mm)";
            this.chart.Y2LegendTitleColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(192)))), ((int)(((byte)(0)))));
            this.chart.Y2LegendVisible = false;
            this.chart.Y2maxValue = 1.5F;
            this.chart.Y2minValue = -1F;
            this.chart.Y2Zoomable = false;
            this.chart.ZoomMode = false;
            // 
            // tlb
            // 
            this.tlb.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
            this.tlb.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
            this.tlbSave,
            this.tlbLoad,
            this.tlbReset,
            this.tlbPlay,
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
            this.tlb.Location = new System.Drawing.Point(0, 0);
            this.tlb.Name = "tlb";
            this.tlb.ShowToolTips = true;
            this.tlb.Size = new System.Drawing.Size(468, 28);
            this.tlb.TabIndex = 4;
            // 
            // tlbSave
            // 
            this.tlbSave.ImageIndex = 3;
            this.tlbSave.Name = "tlbSave";
            this.tlbSave.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton;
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
            // tlbPlay
            // 
            this.tlbPlay.ImageIndex = 11;
            this.tlbPlay.Name = "tlbPlay";
            this.tlbPlay.Pushed = true;
            this.tlbPlay.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton;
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
            this.iml.Images.SetKeyName(11, "play.bmp");
            // 
            // UIDataLogger
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(673, 484);
            this.Controls.Add(this.splitContainer1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "UIDataLogger";
            this.Text = "Grafico";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.UIDataLogger_FormClosing);
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            this.splitContainer1.Panel2.PerformLayout();
            this.splitContainer1.ResumeLayout(false);
            this.splitContainer2.Panel1.ResumeLayout(false);
            this.splitContainer2.Panel2.ResumeLayout(false);
            this.splitContainer2.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.stb.ResumeLayout(false);
            this.stb.PerformLayout();
            this.ResumeLayout(false);

		}

		#endregion
		#endregion
    }
}
