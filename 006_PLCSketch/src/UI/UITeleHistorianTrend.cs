/*
 * Edits one historian trend in a tabbed modal dialog. The constructor copies the trend's settings
 * into text boxes, checkboxes and selection lists, fills each list with fixed choices, and builds
 * the track lists through FillTracks. The track and reference-line buttons change the trend's
 * column collections directly and then call FillTracks. FillTracks rebuilds both lists from those
 * collections, so a row's index matches its collection index. OK validates the name and writes the
 * header settings back to the same trend object. Cancel leaves those settings unwritten but does
 * not undo track changes already made.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using RalroVio.Controls;
using PLCSketch.Resources;
using SelriVo.DataLogger;

namespace PLCSketch.UI {
	/// <summary>
	/// Modal editor bound to the single HistorianTrend passed to the constructor; the Trend
	/// property returns that same object.
	/// </summary>
	public class UITeleHistorianTrend : Form {
		private IContainer components;
		private TitleBar panBottom;
		protected exButton btnOK;
		protected exButton btnCancel;
		public DateTime DateTime;
		private Label label2;
		internal ExTextBox txtDescription;
		private Label label3;
		private SelectBox cmbMaxTracks;
		private Checker chkModify;
		private Checker chkPause;
		private HelpProvider help;
		internal ExTextBox txtName;
		private Label label1;
		private Label label4;
		private Label label5;
		private Label label6;
		private SelectBox cmbCacheMode;
		private Label label7;
		private SelectBox cmbCacheSize;
		private SelectBox cmbSamples;
		private SelectBox cmbSampleTime;
		private Label label8;
		private SelectBox cmbQueryType;
		private Label label9;
		private SelectBox cmbDefaultAggregation;
		private Label label10;
		private SelectBox cmbAggregationPermitted;
		private ListView lstTracks;
		private ColumnHeader columnHeader1;
		private ColumnHeader columnHeader2;
		private ColumnHeader columnHeader3;
		private ColumnHeader columnHeader4;
		private TabControl tabControl1;
		private TabPage tabPage1;
		private TabPage tabPage2;
		private TabPage tabPage3;
		private ImageList iml;
		protected exButton btnModify;
		protected exButton btnDelete;
		protected exButton btnAdd;
		protected exButton btnDown;
		protected exButton btnUp;
		private Label label11;
		private SelectBox cmbTimeStoreMode;
		private TabPage tabPage4;
		protected exButton btnDownRef;
		protected exButton btnUpRef;
		protected exButton btnModifyRef;
		protected exButton btnDeleteRef;
		protected exButton btnAddMonthRef;
		private ListView lstRefTracks;
		private ColumnHeader columnHeader5;
		private ColumnHeader columnHeader6;
		private TabPage tabPage5;
		private Label label12;
		internal ExTextBox txtDBTable;
		private Label label15;
		internal ExTextBox txtDBPassword;
		private Label label14;
		internal ExTextBox txtDBUsername;
		private Label label13;
		internal ExTextBox txtDBName;
		private Label label17;
		internal ExTextBox txtDBTimestampColumnName;
		private Label label16;
		internal ExTextBox txtDBCatalog;
		private Checker chkIntegrateSecurity;
		private Checker chkAllGoods;
		/// <summary>
		/// The trend being edited, changed in place. Header fields are written only in btnOK_Click,
		/// while column collections change at once through the track buttons.
		/// </summary>
		SelriVo.DataLogger.HistorianTrend m_trend;

		public HistorianTrend Trend { get { return m_trend;}}

		public UITeleHistorianTrend(SelriVo.DataLogger.HistorianTrend trend)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// Double-clicking a row opens the same editor as the matching Modify button.
			lstTracks.DoubleClick +=new EventHandler(lstTracks_DoubleClick);
			lstRefTracks.DoubleClick +=new EventHandler(lstRefTracks_DoubleClick);

			m_trend = trend;
			// This chain also sets txtName, but the next line replaces that with Alpha, so only
			// txtDescription keeps AlphaSpace.
			txtDescription.Filter = txtName.Filter = ExTextBox.Filters.AlphaSpace;
			txtName.Filter = txtName.Filter = ExTextBox.Filters.Alpha;
			txtName.Text = m_trend.Name;
			txtDescription.Text = m_trend.Description;
			chkPause.Checked = m_trend.Pause;
			chkModify.Checked = m_trend.Modify;


			// txtDBUsername is not in this chain, so it keeps the Filters.None set in
			// InitializeComponent.
			txtDBName.Filter = txtDBTable.Filter = txtDBCatalog.Filter = txtDBTimestampColumnName.Filter = txtDBPassword.Filter = ExTextBox.Filters.AlphaSpace;
			txtDBName.Text = m_trend.DBName;
			txtDBTable.Text = m_trend.DBTableName;
			txtDBUsername.Text = m_trend.DBUsername;
			txtDBPassword.Text = m_trend.DBPassword;
			txtDBCatalog.Text = m_trend.DBCatalog;
			txtDBTimestampColumnName.Text = m_trend.DBTimestampColumnName;
			chkIntegrateSecurity.Checked = m_trend.DBIntegratedSecurity;

			// FillTracks also sets the enabled state of the Modify and Delete buttons for both
			// lists.
			FillTracks();

			// Sample counts run 100 to 900 by 100, 1000 to 9000 by 1000, then 10000 to 95000 by
			// 5000, for 36 choices in all. The upper bounds are exclusive, so 1000, 10000 and
			// 100000 each come only from the next loop or not at all.
			for(int n = 100; n < 1000; n += 100)
			{
				cmbSamples.AddItem(n, n.ToString());
			}
			for(int n = 1000; n < 10000; n+= 1000)
			{
				cmbSamples.AddItem(n, n.ToString());
			}
			for(int n = 10000; n < 100000; n+= 5000)
			{
				cmbSamples.AddItem(n, n.ToString());
			}
			cmbSamples.SelectedItem = m_trend.MaxSamples;

			// Item values are milliseconds while captions show the unit: 5 to 55 s by 5, 1 to 58
			// min, and 1 to 9 h. For example, n = 2 in the minute loop stores 2*1000*60 = 120000,
			// and the largest value, 9 h, is 32400000, well inside int.
			for(int n = 5; n < 59; n+= 5)
			{
				cmbSampleTime.AddItem(n*1000, n.ToString()+" sec");
			}
			for(int n = 1; n < 59; n+= 1)
			{
				cmbSampleTime.AddItem(n*1000*60, n.ToString()+" min");
			}
			for(int n = 1; n < 10; n+= 1)
			{
				cmbSampleTime.AddItem(n*1000*60*60, n.ToString()+" h");
			}
			cmbSampleTime.SelectedItem = m_trend.SampleTime;

			// Cache sizes are 1 with its own singular caption, then 2 to 47, then 50 to 190 by 10.
			cmbCacheSize.AddItem(1, ResStrings.STRING_SAMPLE1 );
			for(int n = 2; n < 48; n+= 1)
			{
				cmbCacheSize.AddItem(n, n.ToString()+" "+ResStrings.STRING_SAMPLE);
			}
			for(int n = 50; n < 200; n+= 10)
			{
				cmbCacheSize.AddItem(n, n.ToString()+" "+ResStrings.STRING_SAMPLE);
			}
			cmbCacheSize.SelectedItem = m_trend.CacheSize;

			cmbCacheMode.AddItem(CacheMode.Normal, ResStrings.STRING_CACHEMODENONE);
			cmbCacheMode.AddItem(CacheMode.Average, ResStrings.STRING_CACHEMODEAVERAGE);
			cmbCacheMode.AddItem(CacheMode.AverageN, ResStrings.STRING_CACHEMODEAVERAGEN);
			cmbCacheMode.SelectedItem = m_trend.CacheMode;
			cmbCacheMode.SelectIndexChanged += new SelectBox.SelectIndexChangedDelegate(cmbCacheMode_SelectIndexChanged);

			
			cmbTimeStoreMode.AddItem(TimeStoreMode.Normal, ResStrings.STRING_TIMESTOREMODE_NORMAL);
			cmbTimeStoreMode.AddItem(TimeStoreMode.ApproxToMinute, ResStrings.STRING_TIMESTOREMODE_APPROXMIN);
			cmbTimeStoreMode.AddItem(TimeStoreMode.ApproxToHour, ResStrings.STRING_TIMESTOREMODE_APPROXHOUR);
			cmbTimeStoreMode.SelectedItem = m_trend.TimeStoreMode;

			// Track-limit choices run from 1 to 7.
			for(int n = 1; n < 8; n+= 1)
			{
				cmbMaxTracks.AddItem(n, n.ToString());
			}
			cmbMaxTracks.SelectedItem = m_trend.MaxShowTracks;

			// Item values are strings stored unchanged into PermittedAggregation; the last two
			// hold comma-separated aggregation names, and the first holds an empty string under
			// the STRING_PERMITTEDAGG_ALL caption.
			cmbAggregationPermitted.AddItem("", ResStrings.STRING_PERMITTEDAGG_ALL);
			cmbAggregationPermitted.AddItem("Normal,Integration_PerDay,IntegrationAverage_PerDay,IntegrationAverage_PerMonth", ResStrings.STRING_PERMITTEDAGG_NANDENERGY);
			cmbAggregationPermitted.AddItem("Integration_PerDay,IntegrationAverage_PerDay,IntegrationAverage_PerMonth", ResStrings.STRING_PERMITTEDAGG_ENERGY);
			cmbAggregationPermitted.SelectedItem = m_trend.PermittedAggregation;
			chkAllGoods.Checked = m_trend.QualitiesAllGood;

			// Only one choice each is offered for the default aggregation and the query type.
			cmbDefaultAggregation.AddItem(Scada.Server.NameSpace.TrendAggregationType.Normal, ResStrings.STRING_TYPEAGG_NORMAL);
			cmbDefaultAggregation.SelectedItem = m_trend.QueryAggregationDefault;

			cmbQueryType.AddItem(Scada.Server.NameSpace.TrendQueryType.Interval, ResStrings.STRING_QUERYTYPE_INTERVAL);
			cmbQueryType.SelectedItem = m_trend.QueryTypeDefault;
			
			// This must run after cmbTimeStoreMode is filled and selected. Unless the cache mode
			// is AverageN, it resets the loaded time store mode to its first item, Normal.
			cmbCacheMode_SelectIndexChanged(null, null);
		}

		
		/// <summary>
		/// Time store mode can only be chosen with AverageN caching. Otherwise it is forced to
		/// the first item and locked. A null selection counts as not AverageN.
		/// </summary>
		private void cmbCacheMode_SelectIndexChanged(object sender, EventArgs e) 
		{
			if (cmbCacheMode.SelectedItem != null && (CacheMode) cmbCacheMode.SelectedItem == CacheMode.AverageN)
				cmbTimeStoreMode.Enabled = true;
			else
			{
				cmbTimeStoreMode.SelectedIndex = 0;
				cmbTimeStoreMode.Enabled = false;
			}
		}

		

		/// <summary>
		/// Rebuilds both list views from m_trend. Rows are added in collection order, so a row's
		/// index equals its column's index, which the Up and Down handlers rely on. Each row's Tag
		/// holds the column object that the Modify and Delete handlers act on. All rows are new
		/// items, so any previous selection is lost.
		/// </summary>
		private void FillTracks()
		{
			lstTracks.Items.Clear();
			if ( m_trend.Columns != null )
			{
				foreach(TrendColumnBase col in m_trend.Columns)
				{
					string desc = "-";
					HMINode found = null;
					// Takes the first HMI with UseTele whose lookup by OPC name finds the column's
					// ItemID. A null or empty ItemID skips every lookup, so that row stays
					// unresolved.
					foreach(HMI hmi in App.CurrentProject.HMIs)
					{
						if (hmi.UseTele
							&& col.ItemID != null && col.ItemID != "")
						{
							found = hmi.GetItemByOPCName(col.ItemID);
							if (found != null)
								break;
						}
					}

					// The matched item's Remark becomes the row's description, shown both as the
					// item text and in the first subitem.
					if (found != null)
					{
						desc = found.Remark;
					}

					ListViewItem.ListViewSubItem[] lvsi = new ListViewItem.ListViewSubItem[4];
					lvsi[0] = new ListViewItem.ListViewSubItem();
					lvsi[0].Text = desc;
					lvsi[1] = new ListViewItem.ListViewSubItem();
					lvsi[1].Text = col.ItemID != "" ? col.ItemID : "-";
					lvsi[2] = new ListViewItem.ListViewSubItem();
					// The "#0.##" format keeps at most two decimals and at least one integer
					// digit: 12.345 gives "12.35", 0.5 gives "0.5", and 3 gives "3".
					lvsi[2].Text = String.Format("{0:#0.##}", col.ValueFilter);
					lvsi[3] = new ListViewItem.ListViewSubItem();
					lvsi[3].Text = col.IsTrigger ? ResStrings.STRING_YES : ResStrings.STRING_NO;

					// Image indexes 0 and 1 match the AnalogVar and DigitalVar keys set on iml.
					ListViewItem lvi = new ListViewItem(lvsi, col.IsDigital ? 1 : 0);
					lvi.ImageIndex = col.IsDigital ? 1 : 0;
					lvi.Text = desc;
					lvi.Tag = col;
					// An unresolved row keeps "-" as its description and is drawn in red.
					if (found == null)
					{
						lvi.ForeColor = System.Drawing.Color.Red;
					}
					lstTracks.Items.Add(lvi);
				}
			}
			// Modify and Delete can only be used while the list has rows.
			btnDelete.Enabled = btnModify.Enabled = lstTracks.Items.Count > 0;

			lstRefTracks.Items.Clear();
			if ( m_trend.TrendLineColumns != null )
			{
				foreach(TrendColumnRefLine col in m_trend.TrendLineColumns)
				{
					ListViewItem.ListViewSubItem[] lvsi = new ListViewItem.ListViewSubItem[2];
					lvsi[0] = new ListViewItem.ListViewSubItem();
					lvsi[0].Text = col.DescriptionRef;
					lvsi[1] = new ListViewItem.ListViewSubItem();
					// Only month lines get a named type; any other TrendColumnRefLine shows the
					// fallback caption.
					if (col is TrendColumnMonthLine)
					{
						lvsi[1].Text = "Tendenza Mensile";
					}
					else
					{
						lvsi[1].Text = "Sconosciuta";
					}

					ListViewItem lvi = new ListViewItem(lvsi, col.IsDigital ? 1 : 0);
					lvi.ImageIndex = col.IsDigital ? 1 : 0;
					lvi.Text = col.DescriptionRef;
					lvi.Tag = col;
					lstRefTracks.Items.Add(lvi);
				}
			}
			btnDeleteRef.Enabled = btnModifyRef.Enabled = lstRefTracks.Items.Count > 0;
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UITeleHistorianTrend));
			this.panBottom = new RalroVio.Controls.TitleBar();
			this.btnOK = new RalroVio.Controls.exButton();
			this.btnCancel = new RalroVio.Controls.exButton();
			this.label2 = new System.Windows.Forms.Label();
			this.txtDescription = new RalroVio.Controls.ExTextBox();
			this.label3 = new System.Windows.Forms.Label();
			this.cmbMaxTracks = new RalroVio.Controls.SelectBox();
			this.chkModify = new RalroVio.Controls.Checker();
			this.chkPause = new RalroVio.Controls.Checker();
			this.help = new System.Windows.Forms.HelpProvider();
			this.txtName = new RalroVio.Controls.ExTextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.label4 = new System.Windows.Forms.Label();
			this.label5 = new System.Windows.Forms.Label();
			this.label6 = new System.Windows.Forms.Label();
			this.cmbCacheMode = new RalroVio.Controls.SelectBox();
			this.label7 = new System.Windows.Forms.Label();
			this.cmbCacheSize = new RalroVio.Controls.SelectBox();
			this.cmbSamples = new RalroVio.Controls.SelectBox();
			this.cmbSampleTime = new RalroVio.Controls.SelectBox();
			this.label8 = new System.Windows.Forms.Label();
			this.cmbQueryType = new RalroVio.Controls.SelectBox();
			this.label9 = new System.Windows.Forms.Label();
			this.cmbDefaultAggregation = new RalroVio.Controls.SelectBox();
			this.label10 = new System.Windows.Forms.Label();
			this.cmbAggregationPermitted = new RalroVio.Controls.SelectBox();
			this.lstTracks = new System.Windows.Forms.ListView();
			this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
			this.iml = new System.Windows.Forms.ImageList(this.components);
			this.tabControl1 = new System.Windows.Forms.TabControl();
			this.tabPage1 = new System.Windows.Forms.TabPage();
			this.btnDown = new RalroVio.Controls.exButton();
			this.btnUp = new RalroVio.Controls.exButton();
			this.btnModify = new RalroVio.Controls.exButton();
			this.btnDelete = new RalroVio.Controls.exButton();
			this.btnAdd = new RalroVio.Controls.exButton();
			this.tabPage5 = new System.Windows.Forms.TabPage();
			this.chkIntegrateSecurity = new RalroVio.Controls.Checker();
			this.label17 = new System.Windows.Forms.Label();
			this.txtDBTimestampColumnName = new RalroVio.Controls.ExTextBox();
			this.label16 = new System.Windows.Forms.Label();
			this.txtDBCatalog = new RalroVio.Controls.ExTextBox();
			this.label15 = new System.Windows.Forms.Label();
			this.txtDBPassword = new RalroVio.Controls.ExTextBox();
			this.label14 = new System.Windows.Forms.Label();
			this.txtDBUsername = new RalroVio.Controls.ExTextBox();
			this.label13 = new System.Windows.Forms.Label();
			this.txtDBName = new RalroVio.Controls.ExTextBox();
			this.label12 = new System.Windows.Forms.Label();
			this.txtDBTable = new RalroVio.Controls.ExTextBox();
			this.tabPage2 = new System.Windows.Forms.TabPage();
			this.label11 = new System.Windows.Forms.Label();
			this.cmbTimeStoreMode = new RalroVio.Controls.SelectBox();
			this.tabPage3 = new System.Windows.Forms.TabPage();
			this.tabPage4 = new System.Windows.Forms.TabPage();
			this.btnDownRef = new RalroVio.Controls.exButton();
			this.btnUpRef = new RalroVio.Controls.exButton();
			this.btnModifyRef = new RalroVio.Controls.exButton();
			this.btnDeleteRef = new RalroVio.Controls.exButton();
			this.btnAddMonthRef = new RalroVio.Controls.exButton();
			this.lstRefTracks = new System.Windows.Forms.ListView();
			this.columnHeader5 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader6 = new System.Windows.Forms.ColumnHeader();
			this.chkAllGoods = new RalroVio.Controls.Checker();
			this.panBottom.SuspendLayout();
			this.tabControl1.SuspendLayout();
			this.tabPage1.SuspendLayout();
			this.tabPage5.SuspendLayout();
			this.tabPage2.SuspendLayout();
			this.tabPage3.SuspendLayout();
			this.tabPage4.SuspendLayout();
			this.SuspendLayout();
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
			this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Center;
			// 
			// btnOK
			// 
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.BackColor = System.Drawing.SystemColors.Control;
			this.btnOK.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.btnOK.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnOK.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnOK.Caption = "OK";
			this.btnOK.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.ForeColor = System.Drawing.Color.White;
			this.btnOK.Image = ((System.Drawing.Image)(Properties.Resources.check));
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
			this.btnCancel.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.btnCancel.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnCancel.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnCancel.Caption = "Annulla";
			this.btnCancel.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.ForeColor = System.Drawing.Color.White;
			this.btnCancel.Image = ((System.Drawing.Image)(Properties.Resources.croce2));
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Radius = 8;
			this.help.SetShowHelp(this.btnCancel, ((bool)(resources.GetObject("btnCancel.ShowHelp"))));
			this.btnCancel.TrasparentColor = System.Drawing.Color.Purple;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			this.help.SetShowHelp(this.label2, ((bool)(resources.GetObject("label2.ShowHelp"))));
			// 
			// txtDescription
			// 
			this.txtDescription.AcceptsTab = true;
			this.txtDescription.BackColor = System.Drawing.SystemColors.Window;
			this.txtDescription.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtDescription.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtDescription.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtDescription.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtDescription, "txtDescription");
			this.txtDescription.Name = "txtDescription";
			this.help.SetShowHelp(this.txtDescription, ((bool)(resources.GetObject("txtDescription.ShowHelp"))));
			this.txtDescription.TabStop = false;
			this.txtDescription.Value = "";
			// 
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			this.help.SetShowHelp(this.label3, ((bool)(resources.GetObject("label3.ShowHelp"))));
			// 
			// cmbMaxTracks
			// 
			this.cmbMaxTracks.BackBorderColor = System.Drawing.Color.Black;
			this.cmbMaxTracks.BackColor = System.Drawing.SystemColors.Window;
			this.cmbMaxTracks.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
			this.cmbMaxTracks.BackStartColor = System.Drawing.SystemColors.ControlLight;
			this.cmbMaxTracks.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbMaxTracks.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbMaxTracks.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.cmbMaxTracks.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.cmbMaxTracks.DrawBorder = true;
			this.cmbMaxTracks.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbMaxTracks, "cmbMaxTracks");
			this.cmbMaxTracks.MaxItems = 8;
			this.cmbMaxTracks.Name = "cmbMaxTracks";
			this.cmbMaxTracks.Radius = 0;
			this.cmbMaxTracks.SelectedIndex = -1;
			this.cmbMaxTracks.SelectedItem = null;
			this.help.SetShowHelp(this.cmbMaxTracks, ((bool)(resources.GetObject("cmbMaxTracks.ShowHelp"))));
			// 
			// chkModify
			// 
			this.chkModify.BorderColor = System.Drawing.SystemColors.ControlLight;
			this.chkModify.Caption = "Modificabile dall\'utente  a Runtime";
			this.chkModify.Checked = false;
			this.chkModify.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chkModify.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chkModify, "chkModify");
			this.chkModify.Name = "chkModify";
			this.help.SetShowHelp(this.chkModify, ((bool)(resources.GetObject("chkModify.ShowHelp"))));
			this.chkModify.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// chkPause
			// 
			this.chkPause.BorderColor = System.Drawing.SystemColors.ControlLight;
			this.chkPause.Caption = "In Pausa";
			this.chkPause.Checked = false;
			this.chkPause.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chkPause.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chkPause, "chkPause");
			this.chkPause.Name = "chkPause";
			this.help.SetShowHelp(this.chkPause, ((bool)(resources.GetObject("chkPause.ShowHelp"))));
			this.chkPause.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// help
			// 
			resources.ApplyResources(this.help, "help");
			// 
			// txtName
			// 
			this.txtName.AcceptsTab = true;
			this.txtName.BackColor = System.Drawing.SystemColors.Window;
			this.txtName.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtName.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtName.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtName, "txtName");
			this.txtName.Name = "txtName";
			this.help.SetShowHelp(this.txtName, ((bool)(resources.GetObject("txtName.ShowHelp"))));
			this.txtName.TabStop = false;
			this.txtName.Value = "";
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			this.help.SetShowHelp(this.label1, ((bool)(resources.GetObject("label1.ShowHelp"))));
			// 
			// label4
			// 
			resources.ApplyResources(this.label4, "label4");
			this.label4.Name = "label4";
			this.help.SetShowHelp(this.label4, ((bool)(resources.GetObject("label4.ShowHelp"))));
			// 
			// label5
			// 
			resources.ApplyResources(this.label5, "label5");
			this.label5.Name = "label5";
			this.help.SetShowHelp(this.label5, ((bool)(resources.GetObject("label5.ShowHelp"))));
			// 
			// label6
			// 
			resources.ApplyResources(this.label6, "label6");
			this.label6.Name = "label6";
			this.help.SetShowHelp(this.label6, ((bool)(resources.GetObject("label6.ShowHelp"))));
			// 
			// cmbCacheMode
			// 
			this.cmbCacheMode.BackBorderColor = System.Drawing.Color.Black;
			this.cmbCacheMode.BackColor = System.Drawing.SystemColors.Window;
			this.cmbCacheMode.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
			this.cmbCacheMode.BackStartColor = System.Drawing.SystemColors.ControlLight;
			this.cmbCacheMode.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbCacheMode.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbCacheMode.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.cmbCacheMode.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.cmbCacheMode.DrawBorder = true;
			this.cmbCacheMode.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbCacheMode, "cmbCacheMode");
			this.cmbCacheMode.MaxItems = 8;
			this.cmbCacheMode.Name = "cmbCacheMode";
			this.cmbCacheMode.Radius = 0;
			this.cmbCacheMode.SelectedIndex = -1;
			this.cmbCacheMode.SelectedItem = null;
			this.help.SetShowHelp(this.cmbCacheMode, ((bool)(resources.GetObject("cmbCacheMode.ShowHelp"))));
			// 
			// label7
			// 
			resources.ApplyResources(this.label7, "label7");
			this.label7.Name = "label7";
			this.help.SetShowHelp(this.label7, ((bool)(resources.GetObject("label7.ShowHelp"))));
			// 
			// cmbCacheSize
			// 
			this.cmbCacheSize.BackBorderColor = System.Drawing.Color.Black;
			this.cmbCacheSize.BackColor = System.Drawing.SystemColors.Window;
			this.cmbCacheSize.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
			this.cmbCacheSize.BackStartColor = System.Drawing.SystemColors.ControlLight;
			this.cmbCacheSize.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbCacheSize.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbCacheSize.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.cmbCacheSize.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.cmbCacheSize.DrawBorder = true;
			this.cmbCacheSize.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbCacheSize, "cmbCacheSize");
			this.cmbCacheSize.MaxItems = 8;
			this.cmbCacheSize.Name = "cmbCacheSize";
			this.cmbCacheSize.Radius = 0;
			this.cmbCacheSize.SelectedIndex = -1;
			this.cmbCacheSize.SelectedItem = null;
			this.help.SetShowHelp(this.cmbCacheSize, ((bool)(resources.GetObject("cmbCacheSize.ShowHelp"))));
			// 
			// cmbSamples
			// 
			this.cmbSamples.BackBorderColor = System.Drawing.Color.Black;
			this.cmbSamples.BackColor = System.Drawing.SystemColors.Window;
			this.cmbSamples.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
			this.cmbSamples.BackStartColor = System.Drawing.SystemColors.ControlLight;
			this.cmbSamples.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbSamples.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbSamples.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.cmbSamples.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.cmbSamples.DrawBorder = true;
			this.cmbSamples.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbSamples, "cmbSamples");
			this.cmbSamples.MaxItems = 8;
			this.cmbSamples.Name = "cmbSamples";
			this.cmbSamples.Radius = 0;
			this.cmbSamples.SelectedIndex = -1;
			this.cmbSamples.SelectedItem = null;
			this.help.SetShowHelp(this.cmbSamples, ((bool)(resources.GetObject("cmbSamples.ShowHelp"))));
			// 
			// cmbSampleTime
			// 
			this.cmbSampleTime.BackBorderColor = System.Drawing.Color.Black;
			this.cmbSampleTime.BackColor = System.Drawing.SystemColors.Window;
			this.cmbSampleTime.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
			this.cmbSampleTime.BackStartColor = System.Drawing.SystemColors.ControlLight;
			this.cmbSampleTime.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbSampleTime.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbSampleTime.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.cmbSampleTime.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.cmbSampleTime.DrawBorder = true;
			this.cmbSampleTime.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbSampleTime, "cmbSampleTime");
			this.cmbSampleTime.MaxItems = 8;
			this.cmbSampleTime.Name = "cmbSampleTime";
			this.cmbSampleTime.Radius = 0;
			this.cmbSampleTime.SelectedIndex = -1;
			this.cmbSampleTime.SelectedItem = null;
			this.help.SetShowHelp(this.cmbSampleTime, ((bool)(resources.GetObject("cmbSampleTime.ShowHelp"))));
			// 
			// label8
			// 
			resources.ApplyResources(this.label8, "label8");
			this.label8.Name = "label8";
			this.help.SetShowHelp(this.label8, ((bool)(resources.GetObject("label8.ShowHelp"))));
			// 
			// cmbQueryType
			// 
			this.cmbQueryType.BackBorderColor = System.Drawing.Color.Black;
			this.cmbQueryType.BackColor = System.Drawing.SystemColors.Window;
			this.cmbQueryType.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
			this.cmbQueryType.BackStartColor = System.Drawing.SystemColors.ControlLight;
			this.cmbQueryType.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbQueryType.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbQueryType.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.cmbQueryType.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.cmbQueryType.DrawBorder = true;
			this.cmbQueryType.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbQueryType, "cmbQueryType");
			this.cmbQueryType.MaxItems = 8;
			this.cmbQueryType.Name = "cmbQueryType";
			this.cmbQueryType.Radius = 0;
			this.cmbQueryType.SelectedIndex = -1;
			this.cmbQueryType.SelectedItem = null;
			this.help.SetShowHelp(this.cmbQueryType, ((bool)(resources.GetObject("cmbQueryType.ShowHelp"))));
			// 
			// label9
			// 
			resources.ApplyResources(this.label9, "label9");
			this.label9.Name = "label9";
			this.help.SetShowHelp(this.label9, ((bool)(resources.GetObject("label9.ShowHelp"))));
			// 
			// cmbDefaultAggregation
			// 
			this.cmbDefaultAggregation.BackBorderColor = System.Drawing.Color.Black;
			this.cmbDefaultAggregation.BackColor = System.Drawing.SystemColors.Window;
			this.cmbDefaultAggregation.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
			this.cmbDefaultAggregation.BackStartColor = System.Drawing.SystemColors.ControlLight;
			this.cmbDefaultAggregation.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbDefaultAggregation.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbDefaultAggregation.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.cmbDefaultAggregation.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.cmbDefaultAggregation.DrawBorder = true;
			this.cmbDefaultAggregation.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbDefaultAggregation, "cmbDefaultAggregation");
			this.cmbDefaultAggregation.MaxItems = 8;
			this.cmbDefaultAggregation.Name = "cmbDefaultAggregation";
			this.cmbDefaultAggregation.Radius = 0;
			this.cmbDefaultAggregation.SelectedIndex = -1;
			this.cmbDefaultAggregation.SelectedItem = null;
			this.help.SetShowHelp(this.cmbDefaultAggregation, ((bool)(resources.GetObject("cmbDefaultAggregation.ShowHelp"))));
			// 
			// label10
			// 
			resources.ApplyResources(this.label10, "label10");
			this.label10.Name = "label10";
			this.help.SetShowHelp(this.label10, ((bool)(resources.GetObject("label10.ShowHelp"))));
			// 
			// cmbAggregationPermitted
			// 
			this.cmbAggregationPermitted.BackBorderColor = System.Drawing.Color.Black;
			this.cmbAggregationPermitted.BackColor = System.Drawing.SystemColors.Window;
			this.cmbAggregationPermitted.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
			this.cmbAggregationPermitted.BackStartColor = System.Drawing.SystemColors.ControlLight;
			this.cmbAggregationPermitted.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbAggregationPermitted.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbAggregationPermitted.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.cmbAggregationPermitted.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.cmbAggregationPermitted.DrawBorder = true;
			this.cmbAggregationPermitted.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbAggregationPermitted, "cmbAggregationPermitted");
			this.cmbAggregationPermitted.MaxItems = 8;
			this.cmbAggregationPermitted.Name = "cmbAggregationPermitted";
			this.cmbAggregationPermitted.Radius = 0;
			this.cmbAggregationPermitted.SelectedIndex = -1;
			this.cmbAggregationPermitted.SelectedItem = null;
			this.help.SetShowHelp(this.cmbAggregationPermitted, ((bool)(resources.GetObject("cmbAggregationPermitted.ShowHelp"))));
			// 
			// lstTracks
			// 
			this.lstTracks.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2,
            this.columnHeader3,
            this.columnHeader4});
			this.lstTracks.FullRowSelect = true;
			this.lstTracks.GridLines = true;
			this.lstTracks.HideSelection = false;
			this.lstTracks.Items.AddRange(new System.Windows.Forms.ListViewItem[] {
            ((System.Windows.Forms.ListViewItem)(resources.GetObject("lstTracks.Items")))});
			this.lstTracks.LargeImageList = this.iml;
			resources.ApplyResources(this.lstTracks, "lstTracks");
			this.lstTracks.MultiSelect = false;
			this.lstTracks.Name = "lstTracks";
			this.lstTracks.ShowGroups = false;
			this.help.SetShowHelp(this.lstTracks, ((bool)(resources.GetObject("lstTracks.ShowHelp"))));
			this.lstTracks.SmallImageList = this.iml;
			this.lstTracks.UseCompatibleStateImageBehavior = false;
			this.lstTracks.View = System.Windows.Forms.View.Details;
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
			// iml
			// 
			this.iml.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("iml.ImageStream")));
			this.iml.TransparentColor = System.Drawing.Color.Transparent;
			this.iml.Images.SetKeyName(0, "AnalogVar.png");
			this.iml.Images.SetKeyName(1, "DigitalVar.png");
			// 
			// tabControl1
			// 
			this.tabControl1.Controls.Add(this.tabPage1);
			this.tabControl1.Controls.Add(this.tabPage5);
			this.tabControl1.Controls.Add(this.tabPage2);
			this.tabControl1.Controls.Add(this.tabPage3);
			this.tabControl1.Controls.Add(this.tabPage4);
			resources.ApplyResources(this.tabControl1, "tabControl1");
			this.tabControl1.Name = "tabControl1";
			this.tabControl1.SelectedIndex = 0;
			this.help.SetShowHelp(this.tabControl1, ((bool)(resources.GetObject("tabControl1.ShowHelp"))));
			// 
			// tabPage1
			// 
			this.tabPage1.Controls.Add(this.btnDown);
			this.tabPage1.Controls.Add(this.btnUp);
			this.tabPage1.Controls.Add(this.btnModify);
			this.tabPage1.Controls.Add(this.btnDelete);
			this.tabPage1.Controls.Add(this.btnAdd);
			this.tabPage1.Controls.Add(this.lstTracks);
			this.tabPage1.Controls.Add(this.label1);
			this.tabPage1.Controls.Add(this.txtName);
			this.tabPage1.Controls.Add(this.label2);
			this.tabPage1.Controls.Add(this.txtDescription);
			resources.ApplyResources(this.tabPage1, "tabPage1");
			this.tabPage1.Name = "tabPage1";
			this.help.SetShowHelp(this.tabPage1, ((bool)(resources.GetObject("tabPage1.ShowHelp"))));
			this.tabPage1.UseVisualStyleBackColor = true;
			// 
			// btnDown
			// 
			resources.ApplyResources(this.btnDown, "btnDown");
			this.btnDown.BackColor = System.Drawing.SystemColors.Control;
			this.btnDown.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.btnDown.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnDown.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnDown.Caption = "Giu";
			this.btnDown.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnDown.DialogResult = System.Windows.Forms.DialogResult.None;
			this.btnDown.ForeColor = System.Drawing.Color.White;
			this.btnDown.Image = null;
			this.btnDown.Name = "btnDown";
			this.btnDown.Radius = 9;
			this.help.SetShowHelp(this.btnDown, ((bool)(resources.GetObject("btnDown.ShowHelp"))));
			this.btnDown.TrasparentColor = System.Drawing.Color.Purple;
			this.btnDown.Click += new System.EventHandler(this.btnDown_Click);
			// 
			// btnUp
			// 
			resources.ApplyResources(this.btnUp, "btnUp");
			this.btnUp.BackColor = System.Drawing.SystemColors.Control;
			this.btnUp.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.btnUp.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnUp.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnUp.Caption = "Su";
			this.btnUp.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnUp.DialogResult = System.Windows.Forms.DialogResult.None;
			this.btnUp.ForeColor = System.Drawing.Color.White;
			this.btnUp.Image = null;
			this.btnUp.Name = "btnUp";
			this.btnUp.Radius = 9;
			this.help.SetShowHelp(this.btnUp, ((bool)(resources.GetObject("btnUp.ShowHelp"))));
			this.btnUp.TrasparentColor = System.Drawing.Color.Purple;
			this.btnUp.Click += new System.EventHandler(this.btnUp_Click);
			// 
			// btnModify
			// 
			resources.ApplyResources(this.btnModify, "btnModify");
			this.btnModify.BackColor = System.Drawing.SystemColors.Control;
			this.btnModify.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.btnModify.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnModify.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnModify.Caption = "Modifica";
			this.btnModify.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnModify.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnModify.ForeColor = System.Drawing.Color.White;
			this.btnModify.Image = ((System.Drawing.Image)(Properties.Resources.modify));
			this.btnModify.Name = "btnModify";
			this.btnModify.Radius = 9;
			this.help.SetShowHelp(this.btnModify, ((bool)(resources.GetObject("btnModify.ShowHelp"))));
			this.btnModify.TrasparentColor = System.Drawing.Color.Purple;
			this.btnModify.Click += new System.EventHandler(this.btnModify_Click);
			// 
			// btnDelete
			// 
			resources.ApplyResources(this.btnDelete, "btnDelete");
			this.btnDelete.BackColor = System.Drawing.SystemColors.Control;
			this.btnDelete.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.btnDelete.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnDelete.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnDelete.Caption = "Elimina";
			this.btnDelete.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnDelete.DialogResult = System.Windows.Forms.DialogResult.None;
			this.btnDelete.ForeColor = System.Drawing.Color.White;
			this.btnDelete.Image = ((System.Drawing.Image)(Properties.Resources.croce2));
			this.btnDelete.Name = "btnDelete";
			this.btnDelete.Radius = 9;
			this.help.SetShowHelp(this.btnDelete, ((bool)(resources.GetObject("btnDelete.ShowHelp"))));
			this.btnDelete.TrasparentColor = System.Drawing.Color.Purple;
			this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
			// 
			// btnAdd
			// 
			resources.ApplyResources(this.btnAdd, "btnAdd");
			this.btnAdd.BackColor = System.Drawing.SystemColors.Control;
			this.btnAdd.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.btnAdd.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnAdd.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnAdd.Caption = "Aggiungi";
			this.btnAdd.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnAdd.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnAdd.ForeColor = System.Drawing.Color.White;
			this.btnAdd.Image = ((System.Drawing.Image)(Properties.Resources.check));
			this.btnAdd.Name = "btnAdd";
			this.btnAdd.Radius = 9;
			this.help.SetShowHelp(this.btnAdd, ((bool)(resources.GetObject("btnAdd.ShowHelp"))));
			this.btnAdd.TrasparentColor = System.Drawing.Color.Purple;
			this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
			// 
			// tabPage5
			// 
			this.tabPage5.Controls.Add(this.chkIntegrateSecurity);
			this.tabPage5.Controls.Add(this.label17);
			this.tabPage5.Controls.Add(this.txtDBTimestampColumnName);
			this.tabPage5.Controls.Add(this.label16);
			this.tabPage5.Controls.Add(this.txtDBCatalog);
			this.tabPage5.Controls.Add(this.label15);
			this.tabPage5.Controls.Add(this.txtDBPassword);
			this.tabPage5.Controls.Add(this.label14);
			this.tabPage5.Controls.Add(this.txtDBUsername);
			this.tabPage5.Controls.Add(this.label13);
			this.tabPage5.Controls.Add(this.txtDBName);
			this.tabPage5.Controls.Add(this.label12);
			this.tabPage5.Controls.Add(this.txtDBTable);
			resources.ApplyResources(this.tabPage5, "tabPage5");
			this.tabPage5.Name = "tabPage5";
			this.tabPage5.UseVisualStyleBackColor = true;
			// 
			// chkIntegrateSecurity
			// 
			this.chkIntegrateSecurity.BorderColor = System.Drawing.SystemColors.ControlLight;
			this.chkIntegrateSecurity.Caption = "Accesso con untente Windows";
			this.chkIntegrateSecurity.Checked = false;
			this.chkIntegrateSecurity.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chkIntegrateSecurity.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chkIntegrateSecurity, "chkIntegrateSecurity");
			this.chkIntegrateSecurity.Name = "chkIntegrateSecurity";
			this.help.SetShowHelp(this.chkIntegrateSecurity, ((bool)(resources.GetObject("chkIntegrateSecurity.ShowHelp"))));
			this.chkIntegrateSecurity.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// label17
			// 
			resources.ApplyResources(this.label17, "label17");
			this.label17.Name = "label17";
			this.help.SetShowHelp(this.label17, ((bool)(resources.GetObject("label17.ShowHelp"))));
			// 
			// txtDBTimestampColumnName
			// 
			this.txtDBTimestampColumnName.AcceptsTab = true;
			this.txtDBTimestampColumnName.BackColor = System.Drawing.SystemColors.Window;
			this.txtDBTimestampColumnName.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtDBTimestampColumnName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtDBTimestampColumnName.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtDBTimestampColumnName.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtDBTimestampColumnName, "txtDBTimestampColumnName");
			this.txtDBTimestampColumnName.Name = "txtDBTimestampColumnName";
			this.help.SetShowHelp(this.txtDBTimestampColumnName, ((bool)(resources.GetObject("txtDBTimestampColumnName.ShowHelp"))));
			this.txtDBTimestampColumnName.TabStop = false;
			this.txtDBTimestampColumnName.Value = "";
			// 
			// label16
			// 
			resources.ApplyResources(this.label16, "label16");
			this.label16.Name = "label16";
			this.help.SetShowHelp(this.label16, ((bool)(resources.GetObject("label16.ShowHelp"))));
			// 
			// txtDBCatalog
			// 
			this.txtDBCatalog.AcceptsTab = true;
			this.txtDBCatalog.BackColor = System.Drawing.SystemColors.Window;
			this.txtDBCatalog.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtDBCatalog.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtDBCatalog.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtDBCatalog.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtDBCatalog, "txtDBCatalog");
			this.txtDBCatalog.Name = "txtDBCatalog";
			this.help.SetShowHelp(this.txtDBCatalog, ((bool)(resources.GetObject("txtDBCatalog.ShowHelp"))));
			this.txtDBCatalog.TabStop = false;
			this.txtDBCatalog.Value = "";
			// 
			// label15
			// 
			resources.ApplyResources(this.label15, "label15");
			this.label15.Name = "label15";
			this.help.SetShowHelp(this.label15, ((bool)(resources.GetObject("label15.ShowHelp"))));
			// 
			// txtDBPassword
			// 
			this.txtDBPassword.AcceptsTab = true;
			this.txtDBPassword.BackColor = System.Drawing.SystemColors.Window;
			this.txtDBPassword.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtDBPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtDBPassword.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtDBPassword.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtDBPassword, "txtDBPassword");
			this.txtDBPassword.Name = "txtDBPassword";
			this.help.SetShowHelp(this.txtDBPassword, ((bool)(resources.GetObject("txtDBPassword.ShowHelp"))));
			this.txtDBPassword.TabStop = false;
			this.txtDBPassword.Value = "";
			// 
			// label14
			// 
			resources.ApplyResources(this.label14, "label14");
			this.label14.Name = "label14";
			this.help.SetShowHelp(this.label14, ((bool)(resources.GetObject("label14.ShowHelp"))));
			// 
			// txtDBUsername
			// 
			this.txtDBUsername.AcceptsTab = true;
			this.txtDBUsername.BackColor = System.Drawing.SystemColors.Window;
			this.txtDBUsername.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtDBUsername.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtDBUsername.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtDBUsername.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtDBUsername, "txtDBUsername");
			this.txtDBUsername.Name = "txtDBUsername";
			this.help.SetShowHelp(this.txtDBUsername, ((bool)(resources.GetObject("txtDBUsername.ShowHelp"))));
			this.txtDBUsername.TabStop = false;
			this.txtDBUsername.Value = "";
			// 
			// label13
			// 
			resources.ApplyResources(this.label13, "label13");
			this.label13.Name = "label13";
			this.help.SetShowHelp(this.label13, ((bool)(resources.GetObject("label13.ShowHelp"))));
			// 
			// txtDBName
			// 
			this.txtDBName.AcceptsTab = true;
			this.txtDBName.BackColor = System.Drawing.SystemColors.Window;
			this.txtDBName.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtDBName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtDBName.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtDBName.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtDBName, "txtDBName");
			this.txtDBName.Name = "txtDBName";
			this.help.SetShowHelp(this.txtDBName, ((bool)(resources.GetObject("txtDBName.ShowHelp"))));
			this.txtDBName.TabStop = false;
			this.txtDBName.Value = "";
			// 
			// label12
			// 
			resources.ApplyResources(this.label12, "label12");
			this.label12.Name = "label12";
			this.help.SetShowHelp(this.label12, ((bool)(resources.GetObject("label12.ShowHelp"))));
			// 
			// txtDBTable
			// 
			this.txtDBTable.AcceptsTab = true;
			this.txtDBTable.BackColor = System.Drawing.SystemColors.Window;
			this.txtDBTable.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.txtDBTable.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtDBTable.Filter = RalroVio.Controls.ExTextBox.Filters.None;
			this.txtDBTable.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.txtDBTable, "txtDBTable");
			this.txtDBTable.Name = "txtDBTable";
			this.help.SetShowHelp(this.txtDBTable, ((bool)(resources.GetObject("txtDBTable.ShowHelp"))));
			this.txtDBTable.TabStop = false;
			this.txtDBTable.Value = "";
			// 
			// tabPage2
			// 
			this.tabPage2.Controls.Add(this.chkAllGoods);
			this.tabPage2.Controls.Add(this.label11);
			this.tabPage2.Controls.Add(this.cmbTimeStoreMode);
			this.tabPage2.Controls.Add(this.label4);
			this.tabPage2.Controls.Add(this.cmbSamples);
			this.tabPage2.Controls.Add(this.label5);
			this.tabPage2.Controls.Add(this.cmbSampleTime);
			this.tabPage2.Controls.Add(this.label6);
			this.tabPage2.Controls.Add(this.cmbCacheMode);
			this.tabPage2.Controls.Add(this.label7);
			this.tabPage2.Controls.Add(this.cmbCacheSize);
			resources.ApplyResources(this.tabPage2, "tabPage2");
			this.tabPage2.Name = "tabPage2";
			this.help.SetShowHelp(this.tabPage2, ((bool)(resources.GetObject("tabPage2.ShowHelp"))));
			this.tabPage2.UseVisualStyleBackColor = true;
			// 
			// label11
			// 
			resources.ApplyResources(this.label11, "label11");
			this.label11.Name = "label11";
			this.help.SetShowHelp(this.label11, ((bool)(resources.GetObject("label11.ShowHelp"))));
			// 
			// cmbTimeStoreMode
			// 
			this.cmbTimeStoreMode.BackBorderColor = System.Drawing.Color.Black;
			this.cmbTimeStoreMode.BackColor = System.Drawing.SystemColors.Window;
			this.cmbTimeStoreMode.BackEndColor = System.Drawing.SystemColors.ControlLightLight;
			this.cmbTimeStoreMode.BackStartColor = System.Drawing.SystemColors.ControlLight;
			this.cmbTimeStoreMode.BorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbTimeStoreMode.ButtonBorderColor = System.Drawing.SystemColors.AppWorkspace;
			this.cmbTimeStoreMode.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.cmbTimeStoreMode.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.cmbTimeStoreMode.DrawBorder = true;
			this.cmbTimeStoreMode.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.cmbTimeStoreMode, "cmbTimeStoreMode");
			this.cmbTimeStoreMode.MaxItems = 8;
			this.cmbTimeStoreMode.Name = "cmbTimeStoreMode";
			this.cmbTimeStoreMode.Radius = 0;
			this.cmbTimeStoreMode.SelectedIndex = -1;
			this.cmbTimeStoreMode.SelectedItem = null;
			this.help.SetShowHelp(this.cmbTimeStoreMode, ((bool)(resources.GetObject("cmbTimeStoreMode.ShowHelp"))));
			// 
			// tabPage3
			// 
			this.tabPage3.Controls.Add(this.label9);
			this.tabPage3.Controls.Add(this.label10);
			this.tabPage3.Controls.Add(this.cmbMaxTracks);
			this.tabPage3.Controls.Add(this.cmbAggregationPermitted);
			this.tabPage3.Controls.Add(this.label3);
			this.tabPage3.Controls.Add(this.label8);
			this.tabPage3.Controls.Add(this.chkModify);
			this.tabPage3.Controls.Add(this.cmbQueryType);
			this.tabPage3.Controls.Add(this.chkPause);
			this.tabPage3.Controls.Add(this.cmbDefaultAggregation);
			resources.ApplyResources(this.tabPage3, "tabPage3");
			this.tabPage3.Name = "tabPage3";
			this.help.SetShowHelp(this.tabPage3, ((bool)(resources.GetObject("tabPage3.ShowHelp"))));
			this.tabPage3.UseVisualStyleBackColor = true;
			// 
			// tabPage4
			// 
			this.tabPage4.Controls.Add(this.btnDownRef);
			this.tabPage4.Controls.Add(this.btnUpRef);
			this.tabPage4.Controls.Add(this.btnModifyRef);
			this.tabPage4.Controls.Add(this.btnDeleteRef);
			this.tabPage4.Controls.Add(this.btnAddMonthRef);
			this.tabPage4.Controls.Add(this.lstRefTracks);
			resources.ApplyResources(this.tabPage4, "tabPage4");
			this.tabPage4.Name = "tabPage4";
			this.tabPage4.UseVisualStyleBackColor = true;
			// 
			// btnDownRef
			// 
			resources.ApplyResources(this.btnDownRef, "btnDownRef");
			this.btnDownRef.BackColor = System.Drawing.SystemColors.Control;
			this.btnDownRef.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.btnDownRef.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnDownRef.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnDownRef.Caption = "Giu";
			this.btnDownRef.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnDownRef.DialogResult = System.Windows.Forms.DialogResult.None;
			this.btnDownRef.ForeColor = System.Drawing.Color.White;
			this.btnDownRef.Image = null;
			this.btnDownRef.Name = "btnDownRef";
			this.btnDownRef.Radius = 9;
			this.help.SetShowHelp(this.btnDownRef, ((bool)(resources.GetObject("btnDownRef.ShowHelp"))));
			this.btnDownRef.TrasparentColor = System.Drawing.Color.Purple;
			this.btnDownRef.Click += new System.EventHandler(this.btnDownRef_Click);
			// 
			// btnUpRef
			// 
			resources.ApplyResources(this.btnUpRef, "btnUpRef");
			this.btnUpRef.BackColor = System.Drawing.SystemColors.Control;
			this.btnUpRef.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.btnUpRef.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnUpRef.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnUpRef.Caption = "Su";
			this.btnUpRef.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnUpRef.DialogResult = System.Windows.Forms.DialogResult.None;
			this.btnUpRef.ForeColor = System.Drawing.Color.White;
			this.btnUpRef.Image = null;
			this.btnUpRef.Name = "btnUpRef";
			this.btnUpRef.Radius = 9;
			this.help.SetShowHelp(this.btnUpRef, ((bool)(resources.GetObject("btnUpRef.ShowHelp"))));
			this.btnUpRef.TrasparentColor = System.Drawing.Color.Purple;
			this.btnUpRef.Click += new System.EventHandler(this.btnUpRef_Click);
			// 
			// btnModifyRef
			// 
			resources.ApplyResources(this.btnModifyRef, "btnModifyRef");
			this.btnModifyRef.BackColor = System.Drawing.SystemColors.Control;
			this.btnModifyRef.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.btnModifyRef.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnModifyRef.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnModifyRef.Caption = "Modifica";
			this.btnModifyRef.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnModifyRef.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnModifyRef.ForeColor = System.Drawing.Color.White;
			this.btnModifyRef.Image = ((System.Drawing.Image)(Properties.Resources.modify));
			this.btnModifyRef.Name = "btnModifyRef";
			this.btnModifyRef.Radius = 9;
			this.help.SetShowHelp(this.btnModifyRef, ((bool)(resources.GetObject("btnModifyRef.ShowHelp"))));
			this.btnModifyRef.TrasparentColor = System.Drawing.Color.Purple;
			this.btnModifyRef.Click += new System.EventHandler(this.btnModifyRef_Click);
			// 
			// btnDeleteRef
			// 
			resources.ApplyResources(this.btnDeleteRef, "btnDeleteRef");
			this.btnDeleteRef.BackColor = System.Drawing.SystemColors.Control;
			this.btnDeleteRef.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.btnDeleteRef.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnDeleteRef.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnDeleteRef.Caption = "Elimina";
			this.btnDeleteRef.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnDeleteRef.DialogResult = System.Windows.Forms.DialogResult.None;
			this.btnDeleteRef.ForeColor = System.Drawing.Color.White;
			this.btnDeleteRef.Image = ((System.Drawing.Image)(Properties.Resources.croce2));
			this.btnDeleteRef.Name = "btnDeleteRef";
			this.btnDeleteRef.Radius = 9;
			this.help.SetShowHelp(this.btnDeleteRef, ((bool)(resources.GetObject("btnDeleteRef.ShowHelp"))));
			this.btnDeleteRef.TrasparentColor = System.Drawing.Color.Purple;
			this.btnDeleteRef.Click += new System.EventHandler(this.btnDeleteRef_Click);
			// 
			// btnAddMonthRef
			// 
			resources.ApplyResources(this.btnAddMonthRef, "btnAddMonthRef");
			this.btnAddMonthRef.BackColor = System.Drawing.SystemColors.Control;
			this.btnAddMonthRef.ButtonBorderColor = System.Drawing.Color.FromArgb(((System.Byte)(112)), ((System.Byte)(112)), ((System.Byte)(112)));
			this.btnAddMonthRef.ButtonEndColor = System.Drawing.Color.FromArgb(((System.Byte)(192)), ((System.Byte)(192)), ((System.Byte)(255)));
			this.btnAddMonthRef.ButtonStartColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(192)));
			this.btnAddMonthRef.Caption = "Agg. Tendenza Mensile";
			this.btnAddMonthRef.Cursor = System.Windows.Forms.Cursors.Hand;
			this.btnAddMonthRef.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnAddMonthRef.ForeColor = System.Drawing.Color.White;
			this.btnAddMonthRef.Image = ((System.Drawing.Image)(Properties.Resources.check));
			this.btnAddMonthRef.Name = "btnAddMonthRef";
			this.btnAddMonthRef.Radius = 9;
			this.help.SetShowHelp(this.btnAddMonthRef, ((bool)(resources.GetObject("btnAddMonthRef.ShowHelp"))));
			this.btnAddMonthRef.TrasparentColor = System.Drawing.Color.Purple;
			this.btnAddMonthRef.Click += new System.EventHandler(this.btnAddMonthRef_Click);
			// 
			// lstRefTracks
			// 
			this.lstRefTracks.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader5,
            this.columnHeader6});
			this.lstRefTracks.FullRowSelect = true;
			this.lstRefTracks.GridLines = true;
			this.lstRefTracks.HideSelection = false;
			this.lstRefTracks.Items.AddRange(new System.Windows.Forms.ListViewItem[] {
            ((System.Windows.Forms.ListViewItem)(resources.GetObject("lstRefTracks.Items")))});
			this.lstRefTracks.LargeImageList = this.iml;
			resources.ApplyResources(this.lstRefTracks, "lstRefTracks");
			this.lstRefTracks.MultiSelect = false;
			this.lstRefTracks.Name = "lstRefTracks";
			this.lstRefTracks.ShowGroups = false;
			this.help.SetShowHelp(this.lstRefTracks, ((bool)(resources.GetObject("lstRefTracks.ShowHelp"))));
			this.lstRefTracks.SmallImageList = this.iml;
			this.lstRefTracks.UseCompatibleStateImageBehavior = false;
			this.lstRefTracks.View = System.Windows.Forms.View.Details;
			// 
			// columnHeader5
			// 
			resources.ApplyResources(this.columnHeader5, "columnHeader5");
			// 
			// columnHeader6
			// 
			resources.ApplyResources(this.columnHeader6, "columnHeader6");
			// 
			// chkAllGoods
			// 
			this.chkAllGoods.BorderColor = System.Drawing.SystemColors.ControlLight;
			this.chkAllGoods.Caption = "Solo se tutte le tracce valore valido";
			this.chkAllGoods.Checked = false;
			this.chkAllGoods.CheckerColor = System.Drawing.SystemColors.WindowText;
			this.chkAllGoods.ForeColor = System.Drawing.SystemColors.WindowText;
			resources.ApplyResources(this.chkAllGoods, "chkAllGoods");
			this.chkAllGoods.Name = "chkAllGoods";
			this.help.SetShowHelp(this.chkAllGoods, ((bool)(resources.GetObject("chkAllGoods.ShowHelp"))));
			this.chkAllGoods.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// UITeleHistorianTrend
			// 
			resources.ApplyResources(this, "$this");
			this.BackColor = System.Drawing.SystemColors.Window;
			this.Controls.Add(this.tabControl1);
			this.Controls.Add(this.panBottom);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.help.SetHelpKeyword(this, resources.GetString("$this.HelpKeyword"));
			this.help.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "UITeleHistorianTrend";
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Load += new System.EventHandler(this.UITeleTrend_Load);
			this.panBottom.ResumeLayout(false);
			this.tabControl1.ResumeLayout(false);
			this.tabPage1.ResumeLayout(false);
			this.tabPage1.PerformLayout();
			this.tabPage5.ResumeLayout(false);
			this.tabPage5.PerformLayout();
			this.tabPage2.ResumeLayout(false);
			this.tabPage3.ResumeLayout(false);
			this.tabPage4.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Validates the name, then copies every control's value back into m_trend and sets
		/// DialogResult to OK, which closes the modal dialog. Any early return keeps the dialog
		/// open with nothing written.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e) 
		{
			if (txtName.Text == "")
			{
				MessageBox.Show(this, ResStrings.MESSAGE_TREND_MISSINGNAME , ResStrings.CAPTION_TREND , MessageBoxButtons.OK, MessageBoxIcon.Warning);
				return;
			}
			else if (m_trend.Name.ToLower() != txtName.Text.ToLower())
			{
				// Names are compared ignoring case, so changing only the case skips this prompt
				// and the duplicate check, and the new case is saved as typed.
				if (MessageBox.Show(this, ResStrings.QUESTION_TREND_CHANGENAME, ResStrings.CAPTION_TREND , MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.Yes)
				{
					// Any existing trend with the new name, compared ignoring case, blocks the
					// save; for example, typing "Flow" is rejected when a trend "FLOW" exists.
					foreach(Trend trend in App.CurrentProject.DataLogger.Trends)
					{
						if (trend.Name.ToLower() == txtName.Text.ToLower())
						{
							MessageBox.Show(this, ResStrings.MESSAGE_TREND_DUPPLICATENAME , ResStrings.CAPTION_TREND , MessageBoxButtons.OK, MessageBoxIcon.Warning);
							return;
						}
					}
				}
				else
				{
					// Declining the rename restores the old name and keeps the dialog open without
					// saving anything.
					txtName.Text = m_trend.Name;
					return;
				}
			}
			
			m_trend.Name = txtName.Text;
			m_trend.Description = txtDescription.Text;
			m_trend.Pause = chkPause.Checked;
			m_trend.Modify = chkModify.Checked;
			// These casts unbox the values stored by AddItem in the constructor, so each list's
			// item type must match the property it is written to.
			m_trend.MaxSamples = (int) cmbSamples.SelectedItem;
			m_trend.CacheSize = (int) cmbCacheSize.SelectedItem;
			m_trend.CacheMode = (CacheMode) cmbCacheMode.SelectedItem;
			m_trend.SampleTime = (int) cmbSampleTime.SelectedItem;
			// Unless the cache mode is AverageN, this holds Normal, forced by
			// cmbCacheMode_SelectIndexChanged.
			m_trend.TimeStoreMode = (TimeStoreMode) cmbTimeStoreMode.SelectedItem;
			m_trend.PermittedAggregation = (string) cmbAggregationPermitted.SelectedItem;
			m_trend.QueryAggregationDefault = (Scada.Server.NameSpace.TrendAggregationType) cmbDefaultAggregation.SelectedItem;
			m_trend.QueryTypeDefault = (Scada.Server.NameSpace.TrendQueryType) cmbQueryType.SelectedItem;
			m_trend.MaxShowTracks = (int) cmbMaxTracks.SelectedItem;

			m_trend.DBName = txtDBName.Text;
			m_trend.DBTableName = txtDBTable.Text;
			m_trend.DBUsername = txtDBUsername.Text;
			m_trend.DBPassword = txtDBPassword.Text;
			m_trend.DBIntegratedSecurity = chkIntegrateSecurity.Checked;
			m_trend.DBCatalog = txtDBCatalog.Text;
			m_trend.DBTimestampColumnName = txtDBTimestampColumnName.Text;
			m_trend.QualitiesAllGood = chkAllGoods.Checked;
			DialogResult = DialogResult.OK;
		}

		/// <summary>
		/// Writes nothing back to m_trend; track additions, deletions and moves already applied
		/// there remain.
		/// </summary>
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			DialogResult = DialogResult.Cancel;
		}

		private void btnBrowse_Click(object sender, System.EventArgs e)
		{
		}

		private void UITeleTrend_Load(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// The new column is edited in UITeleHistorianTrack and added to m_trend only when that
		/// dialog returns OK; otherwise it is discarded.
		/// </summary>
		private void btnAdd_Click(object sender, System.EventArgs e)
		{
			TrendHistorianColumn col = new TrendHistorianColumn();
			UITeleHistorianTrack ui = new UITeleHistorianTrack(col);
			if (ui.ShowDialog(this) == DialogResult.OK)
			{
				m_trend.Columns.Add(col);
				FillTracks();
			}
		}

		
		/// <summary>
		/// Same pattern for a monthly reference line, which is edited in UITeleRefTrack and
		/// appended to TrendLineColumns.
		/// </summary>
		private void btnAddMonthRef_Click(object sender, System.EventArgs e)
		{
			TrendColumnMonthLine col = new TrendColumnMonthLine();
			UITeleRefTrack ui = new UITeleRefTrack(col);
			if (ui.ShowDialog(this) == DialogResult.OK)
			{
				m_trend.TrendLineColumns.Add(col);
				FillTracks();
			}
		}

		/// <summary>
		/// Deletes the selected row's column, found through its Tag, after a Yes/No confirmation.
		/// </summary>
		private void btnDelete_Click(object sender, System.EventArgs e)
		{
			if (lstTracks.SelectedItems.Count > 0)
			{
				if (MessageBox.Show(ResStrings.QUESTION_DELETECOLUMN, App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
				{
					// Count > 1 anticipates the count after removal, so deleting the last row
					// disables both buttons; FillTracks then sets the same state again.
					btnDelete.Enabled = btnModify.Enabled = lstTracks.Items.Count > 1;
					m_trend.Columns.Remove(lstTracks.SelectedItems[0].Tag as TrendColumnBase);
					FillTracks();
				}
			}
		}

		private void lstTracks_DoubleClick(object sender, System.EventArgs e)
		{
			btnModify_Click(sender, e);
		}

		private void lstRefTracks_DoubleClick(object sender, System.EventArgs e)
		{
			btnModifyRef_Click(sender, e);
		}

		/// <summary>
		/// Edits the selected column in place through its Tag, and the list is rebuilt on OK so the
		/// new values show.
		/// </summary>
		private void btnModify_Click(object sender, System.EventArgs e)
		{
			if (lstTracks.SelectedItems.Count > 0)
			{
				UITeleHistorianTrack ui = new UITeleHistorianTrack(lstTracks.SelectedItems[0].Tag as TrendHistorianColumn);
				if (ui.ShowDialog(this) == DialogResult.OK)
				{
					FillTracks();
				}
			}
		}

		/// <summary>
		/// Moves the selected column one place up in m_trend.Columns: with row 2 selected, the
		/// column is removed and reinserted at index 1. The first row stays where it is, but the
		/// list is still rebuilt.
		/// </summary>
		private void btnUp_Click(object sender, System.EventArgs e)
		{
			if (lstTracks.SelectedItems.Count > 0)
			{
				if ( lstTracks.SelectedIndices[0] > 0 )
				{
					int i = lstTracks.SelectedIndices[0];
					TrendColumnBase col = m_trend.Columns[i];
					m_trend.Columns.Remove(col);
					--i;
					m_trend.Columns.Insert(i, col);
				}
				FillTracks();
			}
		}

		/// <summary>
		/// Mirror of btnUp_Click: with row 1 of 4 selected, the column moves to index 2, while the
		/// last row (index Count-1) does not move.
		/// </summary>
		private void btnDown_Click(object sender, System.EventArgs e)
		{
			if (lstTracks.SelectedItems.Count > 0)
			{
				if ( lstTracks.SelectedIndices[0] < lstTracks.Items.Count-1 )
				{
					int i = lstTracks.SelectedIndices[0];
					TrendColumnBase col = m_trend.Columns[i];
					m_trend.Columns.Remove(col);
					++i;
					m_trend.Columns.Insert(i, col);
				}
				FillTracks();
			}
		}

		/// <summary>
		/// Reference-line counterpart of btnDelete_Click, removing the Tag object from
		/// TrendLineColumns.
		/// </summary>
		private void btnDeleteRef_Click(object sender, System.EventArgs e)
		{
			if (lstRefTracks.SelectedItems.Count > 0)
			{
				if (MessageBox.Show(ResStrings.QUESTION_DELETECOLUMN, App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
				{
					btnDeleteRef.Enabled = btnModifyRef.Enabled = lstRefTracks.Items.Count > 1;
					m_trend.TrendLineColumns.Remove(lstRefTracks.SelectedItems[0].Tag as TrendColumnRefLine);
					FillTracks();
				}
			}
		}

		/// <summary>
		/// Reference-line counterpart of btnModify_Click, editing the Tag object in UITeleRefTrack.
		/// </summary>
		private void btnModifyRef_Click(object sender, System.EventArgs e)
		{
			if (lstRefTracks.SelectedItems.Count > 0)
			{
				UITeleRefTrack ui = new UITeleRefTrack(lstRefTracks.SelectedItems[0].Tag as TrendColumnRefLine);
				if (ui.ShowDialog(this) == DialogResult.OK)
				{
					FillTracks();
				}
			}
		}

		/// <summary>
		/// Reference-line counterparts of the Up and Down moves, acting on TrendLineColumns at the
		/// same index as the selected row.
		/// </summary>
		private void btnUpRef_Click(object sender, System.EventArgs e)
		{
			if (lstRefTracks.SelectedItems.Count > 0)
			{
				if ( lstRefTracks.SelectedIndices[0] > 0 )
				{
					int i = lstRefTracks.SelectedIndices[0];
					TrendColumnRefLine col = m_trend.TrendLineColumns[i];
					m_trend.TrendLineColumns.Remove(col);
					--i;
					m_trend.TrendLineColumns.Insert(i, col);
				}
				FillTracks();
			}
		}

		private void btnDownRef_Click(object sender, System.EventArgs e)
		{
			if (lstRefTracks.SelectedItems.Count > 0)
			{
				if ( lstRefTracks.SelectedIndices[0] < lstRefTracks.Items.Count-1 )
				{
					int i = lstRefTracks.SelectedIndices[0];
					TrendColumnRefLine col = m_trend.TrendLineColumns[i];
					m_trend.TrendLineColumns.Remove(col);
					++i;
					m_trend.TrendLineColumns.Insert(i, col);
				}
				FillTracks();
			}
		}
	}


}
