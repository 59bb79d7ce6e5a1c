/*
 * Edits one data-logger trend in a tabbed dialog: the constructor copies the trend's settings into
 * text boxes, checkers and select boxes filled with fixed value lists, then FillTracks lists its
 * columns and reference lines. Adding, deleting, editing or moving a column or reference line
 * changes the trend's own collections as soon as each action completes, and FillTracks then
 * rebuilds both lists from those collections. The name, description and option boxes are copied
 * back only in btnOK_Click, after the name has been checked. FillTracks reads App.CurrentProject,
 * so a project must be loaded before the form is built.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

namespace PLCSketch.UI
{
	public class UITeleTrend : System.Windows.Forms.Form
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		private RalroVio.Controls.TitleBar panBottom;
		protected RalroVio.Controls.exButton btnOK;
		protected RalroVio.Controls.exButton btnCancel;
		/// <summary>
		/// The trend being edited; every write in this form goes to this object, which the Trend
		/// property hands back to the caller.
		/// </summary>
		private SelriVo.DataLogger.Trend m_trend=null;

		public SelriVo.DataLogger.Trend Trend
		{
			get { return m_trend;}
		}

		public System.DateTime DateTime;
		private System.Windows.Forms.Label label2;
		internal RalroVio.Controls.ExTextBox txtDescription;
		private System.Windows.Forms.Label label3;
		private RalroVio.Controls.SelectBox cmbMaxTracks;
		private RalroVio.Controls.Checker chkModify;
		private RalroVio.Controls.Checker chkPause;
		private System.Windows.Forms.HelpProvider help;
		internal RalroVio.Controls.ExTextBox txtName;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.Label label6;
		private RalroVio.Controls.SelectBox cmbCacheMode;
		private System.Windows.Forms.Label label7;
		private RalroVio.Controls.SelectBox cmbCacheSize;
		private RalroVio.Controls.SelectBox cmbSamples;
		private RalroVio.Controls.SelectBox cmbSampleTime;
		private System.Windows.Forms.Label label8;
		private RalroVio.Controls.SelectBox cmbQueryType;
		private System.Windows.Forms.Label label9;
		private RalroVio.Controls.SelectBox cmbDefaultAggregation;
		private System.Windows.Forms.Label label10;
		private RalroVio.Controls.SelectBox cmbAggregationPermitted;
		private System.Windows.Forms.ListView lstTracks;
		private System.Windows.Forms.ColumnHeader columnHeader1;
		private System.Windows.Forms.ColumnHeader columnHeader2;
		private System.Windows.Forms.ColumnHeader columnHeader3;
		private System.Windows.Forms.ColumnHeader columnHeader4;
		private System.Windows.Forms.TabControl tabControl1;
		private System.Windows.Forms.TabPage tabPage1;
		private System.Windows.Forms.TabPage tabPage2;
		private System.Windows.Forms.TabPage tabPage3;
		private System.Windows.Forms.ImageList iml;
		protected RalroVio.Controls.exButton btnModify;
		protected RalroVio.Controls.exButton btnDelete;
		protected RalroVio.Controls.exButton btnAdd;
		protected RalroVio.Controls.exButton btnDown;
		protected RalroVio.Controls.exButton btnUp;
		private System.Windows.Forms.Label label11;
		private RalroVio.Controls.SelectBox cmbTimeStoreMode;
		private System.Windows.Forms.TabPage tabPage4;
		protected RalroVio.Controls.exButton btnDownRef;
		protected RalroVio.Controls.exButton btnUpRef;
		protected RalroVio.Controls.exButton btnModifyRef;
		protected RalroVio.Controls.exButton btnDeleteRef;
		protected RalroVio.Controls.exButton btnAddMonthRef;
		private System.Windows.Forms.ListView lstRefTracks;
		private System.Windows.Forms.ColumnHeader columnHeader5;
		private System.Windows.Forms.ColumnHeader columnHeader6;
		private RalroVio.Controls.Checker chkAllGoods;

		/// <summary>
		/// InitializeComponent must run first because every later line touches controls it creates;
		/// trend must be non-null, since its properties are read at once.
		/// </summary>
		public UITeleTrend(SelriVo.DataLogger.Trend trend)
		{
			InitializeComponent();

			lstTracks.DoubleClick+=new EventHandler(lstTracks_DoubleClick);
			lstRefTracks.DoubleClick+=new EventHandler(lstRefTracks_DoubleClick);

      m_trend=trend;

			this.txtDescription.Filter=RalroVio.Controls.ExTextBox.Filters.ALLANSIWITHCRLF;
			this.txtName.Filter=this.txtName.Filter=RalroVio.Controls.ExTextBox.Filters.ANSI;

      // Only the text boxes and checkers are loaded here; each select box gets its value after its
      // item list has been built below.
      txtName.Text=m_trend.Name;
			txtDescription.Text=m_trend.Description;

      chkPause.Checked=m_trend.Pause;
      chkModify.Checked=m_trend.Modify;
      
			FillTracks();


      //--------------------------------
      for (int i=100;i<1000;i+=100)
      {
        cmbSamples.AddItem(i,i.ToString());
      }
      for (int i=1000;i<10000;i+=1000)
      {
        cmbSamples.AddItem(i,i.ToString());
      }
			for (int i=10000;i<100000;i+=5000)
			{
				cmbSamples.AddItem(i,i.ToString());
			}
      cmbSamples.SelectedItem=m_trend.MaxSamples;

      //-----------------------------------------
			cmbSampleTime.AddItem(500,"500 ms");
			cmbSampleTime.AddItem(1000,"1 sec");

			for (int i=5;i<59;i+=5)
			{
				cmbSampleTime.AddItem(i*1000,i.ToString()+" sec");
			}

			for (int i=1;i<59;i+=1)
			{
				cmbSampleTime.AddItem(i*60*1000,i.ToString()+" min");
			}

			for (int i=1;i<10;i+=1)
			{
				cmbSampleTime.AddItem(i*60*1000*60,i.ToString()+" h");
			}
      cmbSampleTime.SelectedItem=m_trend.SampleTime;
      //--------------------------------------------

      cmbCacheSize.AddItem(1,PLCSketch.Resources.ResStrings.STRING_SAMPLE1);
      for (int i=2;i<48;i++)
      {
        cmbCacheSize.AddItem(i,i.ToString()+" "+PLCSketch.Resources.ResStrings.STRING_SAMPLE);
      }
      for (int i=50;i<200;i+=10)
      {
        cmbCacheSize.AddItem(i,i.ToString()+" "+PLCSketch.Resources.ResStrings.STRING_SAMPLE);
      }
      cmbCacheSize.SelectedItem=m_trend.CacheSize;

      //--
      cmbCacheMode.AddItem(SelriVo.DataLogger.CacheMode.Normal,PLCSketch.Resources.ResStrings.STRING_CACHEMODENONE);
      cmbCacheMode.AddItem(SelriVo.DataLogger.CacheMode.Average,PLCSketch.Resources.ResStrings.STRING_CACHEMODEAVERAGE);
      cmbCacheMode.AddItem(SelriVo.DataLogger.CacheMode.AverageN,PLCSketch.Resources.ResStrings.STRING_CACHEMODEAVERAGEN);
		  cmbCacheMode.SelectedItem=m_trend.CacheMode;
			cmbCacheMode.SelectIndexChanged+=new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(cmbCacheMode_SelectIndexChanged);
			
			//---
			cmbTimeStoreMode.AddItem(SelriVo.DataLogger.TimeStoreMode.Normal,PLCSketch.Resources.ResStrings.STRING_TIMESTOREMODE_NORMAL);
			cmbTimeStoreMode.AddItem(SelriVo.DataLogger.TimeStoreMode.ApproxToMinute,PLCSketch.Resources.ResStrings.STRING_TIMESTOREMODE_APPROXMIN);
			cmbTimeStoreMode.AddItem(SelriVo.DataLogger.TimeStoreMode.ApproxToHour,PLCSketch.Resources.ResStrings.STRING_TIMESTOREMODE_APPROXHOUR);
			cmbTimeStoreMode.SelectedItem=m_trend.TimeStoreMode;

			// Tracks shown at once: 1 to 7.
			for (int i=1;i<8;i+=1)
			{
				cmbMaxTracks.AddItem(i,i.ToString());
			}
      cmbMaxTracks.SelectedItem=m_trend.MaxShowTracks;
			//
			//--
			cmbAggregationPermitted.AddItem("",PLCSketch.Resources.ResStrings.STRING_PERMITTEDAGG_ALL);
			cmbAggregationPermitted.AddItem("Normal,Integration_PerDay,IntegrationAverage_PerDay,IntegrationAverage_PerMonth",PLCSketch.Resources.ResStrings.STRING_PERMITTEDAGG_NANDENERGY);
			cmbAggregationPermitted.AddItem("Integration_PerDay,IntegrationAverage_PerDay,IntegrationAverage_PerMonth",PLCSketch.Resources.ResStrings.STRING_PERMITTEDAGG_ENERGY);
			cmbAggregationPermitted.SelectedItem=m_trend.PermittedAggregation;
			//
      cmbDefaultAggregation.AddItem(Scada.Server.NameSpace.TrendAggregationType.Normal,PLCSketch.Resources.ResStrings.STRING_TYPEAGG_NORMAL);
		  cmbDefaultAggregation.SelectedItem=m_trend.QueryAggregationDefault;
			chkAllGoods.Checked=m_trend.QualitiesAllGood;
      //--
      cmbQueryType.AddItem(Scada.Server.NameSpace.TrendQueryType.Interval,PLCSketch.Resources.ResStrings.STRING_QUERYTYPE_INTERVAL);
		  cmbQueryType.SelectedItem=m_trend.QueryTypeDefault;

			// Applies the time-store rule to the mode loaded from the trend; the handler ignores
			// its arguments, so nulls are passed.
			cmbCacheMode_SelectIndexChanged(null,null);
		}

		/// <summary>
		/// Time store mode can be chosen only with the AverageN cache mode; no selection is treated
		/// like any other mode.
		/// </summary>
		private void cmbCacheMode_SelectIndexChanged(object sender, System.EventArgs e)
		{
			if((cmbCacheMode.SelectedItem!=null) && ((SelriVo.DataLogger.CacheMode)cmbCacheMode.SelectedItem)==SelriVo.DataLogger.CacheMode.AverageN)
			{
				this.cmbTimeStoreMode.Enabled=true;
			}
			else
			{
				// Index 0 is TimeStoreMode.Normal, the first item added. Any cache mode other than
				// AverageN therefore forces the default time store mode and locks the box.
				cmbTimeStoreMode.SelectedIndex=0;
				this.cmbTimeStoreMode.Enabled=false;
			}
		}
		/// <summary>
		/// Clears and rebuilds both lists in collection order, so row index equals index in Columns
		/// or TrendLineColumns, which the move handlers rely on. Each row's Tag holds its column
		/// object so that handlers map a selection back to it.
		/// </summary>
		private void FillTracks()
		{
			  lstTracks.Items.Clear();
  			if (m_trend.Columns!=null)
			  {
				  foreach (SelriVo.DataLogger.TrendColumnBase column in m_trend.Columns)
				  {
            string strRemark="-";
            HMINode n=null;
            // The first HMI with UseTele that resolves the column's ItemID supplies the remark; an
            // empty ItemID skips the lookup, so the remark stays "-".
            foreach (HMI h in App.CurrentProject.HMIs)
            {
              if (h.UseTele && column.ItemID!=null && column.ItemID!="")
              {
                n=h.GetItemByOPCName(column.ItemID);
                if (n!=null) break;
              }
            }
            if (n!=null) strRemark=n.Remark;
            //---

					  ListViewItem.ListViewSubItem[] subItems=new ListViewItem.ListViewSubItem[]{
						  new ListViewItem.ListViewSubItem(),
              null,
						  null,
						  null};
					  subItems[0].Text=strRemark;
					  subItems[1]=new ListViewItem.ListViewSubItem();
					  subItems[1].Text=column.ItemID!="" ? column.ItemID : "-";
					  subItems[2]=new ListViewItem.ListViewSubItem();
					  // The "#0.##" format keeps at most two decimals and at least one integer
					  // digit, e.g. 3.14159 gives "3.14", 0.5 gives "0.5" and 0 gives "0".
					  subItems[2].Text=string.Format("{0:#0.##}",column.ValueFilter);
					  subItems[3]=new ListViewItem.ListViewSubItem();
					  subItems[3].Text=column.IsTrigger ? PLCSketch.Resources.ResStrings.STRING_YES : PLCSketch.Resources.ResStrings.STRING_NO;

					  // Image 1 is DigitalVar.png and image 0 is AnalogVar.png in iml.
					  ListViewItem li=new ListViewItem(subItems, column.IsDigital ? 1 : 0);
            li.ImageIndex=column.IsDigital ? 1 : 0;
            li.Text=strRemark;

					  li.Tag=column;
					  // A red row means no HMI item was found for this column.
					  if (n==null )	li.ForeColor=Color.Red;

					  lstTracks.Items.Add(li);
				  }
			  }
			  // Delete and Modify need a row to act on, so they are enabled only when the list is
			  // not empty.
			  btnDelete.Enabled=lstTracks.Items.Count>0;
			  btnModify.Enabled=lstTracks.Items.Count>0;
				//


				lstRefTracks.Items.Clear();
				if (m_trend.TrendLineColumns!=null)
				{
					foreach (SelriVo.DataLogger.TrendColumnRefLine colref in m_trend.TrendLineColumns)
					{
						ListViewItem li=new ListViewItem(new ListViewItem.ListViewSubItem[]{
																																								new ListViewItem.ListViewSubItem(),
																																								new ListViewItem.ListViewSubItem()},
							colref.IsDigital ? 1 : 0);

						li.ImageIndex=colref.IsDigital ? 1 : 0;
						li.Text=colref.DescriptionRef;

						li.SubItems[0].Text=colref.DescriptionRef;
						// The type column shows fixed text that depends only on whether the entry
						// is a TrendColumnMonthLine.
						li.SubItems[1].Text=colref is SelriVo.DataLogger.TrendColumnMonthLine ? "Tendenza Mensile" : "Sconosciuta";

						li.Tag=colref;

						lstRefTracks.Items.Add(li);
					}
				}
				btnDeleteRef.Enabled=lstRefTracks.Items.Count>0;
				btnModifyRef.Enabled=lstRefTracks.Items.Count>0;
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UITeleTrend));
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
			this.panBottom.VTextAlign = RalroVio.Controls.VerticalAlignment.Botton;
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
			this.btnOK.Image = global::PLCSketch.Properties.Resources.check;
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
			this.btnCancel.Image = global::PLCSketch.Properties.Resources.croce2;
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
			this.txtDescription.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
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
			this.txtName.Filter = RalroVio.Controls.ExTextBox.Filters.NONE;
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
			this.btnModify.Image = global::PLCSketch.Properties.Resources.modify;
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
			this.btnDelete.Image = global::PLCSketch.Properties.Resources.croce2;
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
			this.btnAdd.Image = global::PLCSketch.Properties.Resources.check;
			this.btnAdd.Name = "btnAdd";
			this.btnAdd.Radius = 9;
			this.help.SetShowHelp(this.btnAdd, ((bool)(resources.GetObject("btnAdd.ShowHelp"))));
			this.btnAdd.TrasparentColor = System.Drawing.Color.Purple;
			this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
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
			this.btnModifyRef.Image = global::PLCSketch.Properties.Resources.modify;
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
			this.btnDeleteRef.Image = global::PLCSketch.Properties.Resources.croce2;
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
			this.btnAddMonthRef.Image = global::PLCSketch.Properties.Resources.check;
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
			// UITeleTrend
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
			this.Name = "UITeleTrend";
			this.help.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Load += new System.EventHandler(this.UITeleTrend_Load);
			this.panBottom.ResumeLayout(false);
			this.tabControl1.ResumeLayout(false);
			this.tabPage1.ResumeLayout(false);
			this.tabPage1.PerformLayout();
			this.tabPage2.ResumeLayout(false);
			this.tabPage3.ResumeLayout(false);
			this.tabPage4.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Checks run in order: an empty name stops with a warning; a name change must be confirmed
		/// and must not clash with any existing trend; only then are the settings written.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
      if (txtName.Text=="")
      {
        MessageBox.Show(this,PLCSketch.Resources.ResStrings.MESSAGE_TREND_MISSINGNAME,PLCSketch.Resources.ResStrings.CAPTION_TREND,MessageBoxButtons.OK,MessageBoxIcon.Warning);
        return;
      }
      // Names are compared case-insensitively, so "Temp" changed to "TEMP" counts as no rename and
      // skips both the question and the duplicate scan.
      if (m_trend.Name.ToLower() != txtName.Text.ToLower())
      {
        if (MessageBox.Show(this,PLCSketch.Resources.ResStrings.QUESTION_TREND_CHANGENAME,PLCSketch.Resources.ResStrings.CAPTION_TREND,MessageBoxButtons.YesNo,MessageBoxIcon.Warning)==DialogResult.Yes)
        {
          foreach (SelriVo.DataLogger.Trend curr in App.CurrentProject.DataLogger.Trends)
          {
            if (curr.Name.ToLower() == txtName.Text.ToLower())
            {
              MessageBox.Show(this,PLCSketch.Resources.ResStrings.MESSAGE_TREND_DUPPLICATENAME,PLCSketch.Resources.ResStrings.CAPTION_TREND,MessageBoxButtons.OK,MessageBoxIcon.Warning);
              return;
            }
          }
        }
        else
        {
          // Declining the rename puts the old name back and returns without saving any setting.
          txtName.Text=m_trend.Name ;
          return;
        }
      }

     
      // Each cast unboxes a select box's SelectedItem, so every box needs a selection at this
      // point.
      m_trend.Name = txtName.Text ;
      m_trend.Description = txtDescription.Text ;
      m_trend.Pause=chkPause.Checked;
      m_trend.Modify=chkModify.Checked;
      m_trend.MaxSamples=(int)cmbSamples.SelectedItem;
      m_trend.CacheSize=(int)cmbCacheSize.SelectedItem;
      m_trend.CacheMode=(SelriVo.DataLogger.CacheMode)cmbCacheMode.SelectedItem;
      m_trend.SampleTime=(int)cmbSampleTime.SelectedItem;
			m_trend.TimeStoreMode=(SelriVo.DataLogger.TimeStoreMode)cmbTimeStoreMode.SelectedItem;
      m_trend.PermittedAggregation=(string)cmbAggregationPermitted.SelectedItem;
      m_trend.QueryAggregationDefault=(Scada.Server.NameSpace.TrendAggregationType)cmbDefaultAggregation.SelectedItem;
      m_trend.QueryTypeDefault=(Scada.Server.NameSpace.TrendQueryType)cmbQueryType.SelectedItem ;
			m_trend.QualitiesAllGood=chkAllGoods.Checked;
			m_trend.MaxShowTracks=(int)cmbMaxTracks.SelectedItem;
      DialogResult=DialogResult.OK;
	  }

		/// <summary>
		/// Closes with Cancel; the name and option boxes are not written, but earlier column and
		/// reference-line edits stay in the trend.
		/// </summary>
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			DialogResult = DialogResult.Cancel ;
		}

		private void btnBrowse_Click(object sender, System.EventArgs e)
		{
		}

		private void UITeleTrend_Load(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// The new column reaches the trend only if the track dialog returns OK; otherwise it is
		/// dropped.
		/// </summary>
		private void btnAdd_Click(object sender, System.EventArgs e)
		{
			SelriVo.DataLogger.TrendColumn cc=new SelriVo.DataLogger.TrendColumn ();
			UITeleTrack ui=new UITeleTrack (cc);
			if (ui.ShowDialog(this)==DialogResult.OK)
			{
				this.m_trend.Columns.Add (cc);

				FillTracks();
			}
		}

		/// <summary>
		/// Same flow as btnAdd_Click, creating a monthly reference line and adding it to
		/// TrendLineColumns.
		/// </summary>
		private void btnAddMonthRef_Click(object sender, System.EventArgs e)
		{

			SelriVo.DataLogger.TrendColumnMonthLine cref=new SelriVo.DataLogger.TrendColumnMonthLine();
			UITeleRefTrack ui=new UITeleRefTrack(cref);
			if (ui.ShowDialog(this)==DialogResult.OK)
			{
				this.m_trend.TrendLineColumns.Add (cref);

				FillTracks();
			}
		}

		/// <summary>
		/// Asks for confirmation, then removes the column held in the selected row's Tag.
		/// </summary>
		private void btnDelete_Click(object sender, System.EventArgs e)
		{
			if (this.lstTracks.SelectedItems.Count>0)
			{
				if (MessageBox.Show (PLCSketch.Resources.ResStrings.QUESTION_DELETECOLUMN,App.Resources.GetString("MESSAGE_CAPTION_DELETE"),MessageBoxButtons.YesNo,MessageBoxIcon.Question)==DialogResult.Yes)
				{
					// The count is taken before removal, so more than 1 means a row will remain;
					// FillTracks sets these states again anyway.
					btnDelete.Enabled=lstTracks.Items.Count>1;
					btnModify.Enabled=lstTracks.Items.Count>1;
					this.m_trend.Columns.Remove (lstTracks.SelectedItems[0].Tag as SelriVo.DataLogger.TrendColumn);
					FillTracks();
				}
			}
		}

		/// <summary>
		/// A double click behaves like the Modify button on the selected row.
		/// </summary>
		private void lstTracks_DoubleClick(object sender, EventArgs e)
		{
			btnModify_Click(sender,e);
		}

		private void lstRefTracks_DoubleClick(object sender, EventArgs e)
		{
			btnModifyRef_Click(sender,e);
		}

		/// <summary>
		/// The track dialog edits the column object in place, so only the list needs refreshing
		/// after OK.
		/// </summary>
		private void btnModify_Click(object sender, System.EventArgs e)
		{
			if (this.lstTracks.SelectedItems.Count>0)
			{
				SelriVo.DataLogger.TrendColumn hist=lstTracks.SelectedItems[0].Tag as SelriVo.DataLogger.TrendColumn;

				UITeleTrack ui=new UITeleTrack (hist);

				if (ui.ShowDialog(this)==DialogResult.OK)
				{
					FillTracks();
				}
			}
		}

		/// <summary>
		/// Moves the selected column up one place, e.g. the row at index 2 is removed and
		/// reinserted at 1; the top row is left where it is, but the list is still rebuilt.
		/// </summary>
		private void btnUp_Click(object sender, System.EventArgs e)
		{
			if (this.lstTracks.SelectedItems.Count>0)
			{
				if (this.lstTracks.SelectedIndices[0]>0)
				{
					int pos=this.lstTracks.SelectedIndices [0];
					SelriVo.DataLogger.TrendColumnBase d=this.m_trend.Columns [pos];
					this.m_trend.Columns.Remove (d);
					pos-=1;
					this.m_trend.Columns.Insert (pos,d);
				}
				FillTracks();
			}
		}

		/// <summary>
		/// Moves the selected column down one place, e.g. index 0 of three rows goes to 1; the last
		/// row is left where it is.
		/// </summary>
		private void btnDown_Click(object sender, System.EventArgs e)
		{
			if (this.lstTracks.SelectedItems.Count>0)
			{
				if (lstTracks.SelectedIndices [0]<lstTracks.Items.Count-1)
				{
					int pos=this.lstTracks.SelectedIndices [0];
					SelriVo.DataLogger.TrendColumnBase d=this.m_trend.Columns [pos];
					this.m_trend.Columns.Remove (d);
					pos+=1;
					this.m_trend.Columns.Insert (pos,d);
				}
				FillTracks();
			}
		}



		/// <summary>
		/// Mirrors btnDelete_Click for reference lines.
		/// </summary>
		private void btnDeleteRef_Click(object sender, System.EventArgs e)
		{
			if (this.lstRefTracks.SelectedItems.Count>0)
			{
				if (MessageBox.Show (PLCSketch.Resources.ResStrings.QUESTION_DELETECOLUMN,App.Resources.GetString("MESSAGE_CAPTION_DELETE"),MessageBoxButtons.YesNo,MessageBoxIcon.Question)==DialogResult.Yes)
				{
					btnDeleteRef.Enabled=lstRefTracks.Items.Count>1;
					btnModifyRef.Enabled=lstRefTracks.Items.Count>1;
					this.m_trend.TrendLineColumns.Remove (lstRefTracks.SelectedItems[0].Tag as SelriVo.DataLogger.TrendColumnRefLine);

					FillTracks();
				}
			}
		}

		/// <summary>
		/// Mirrors btnModify_Click: the reference dialog edits the selected line in place.
		/// </summary>
		private void btnModifyRef_Click(object sender, System.EventArgs e)
		{
			if (lstRefTracks.SelectedItems.Count>0)
			{
				SelriVo.DataLogger.TrendColumnRefLine cref=lstRefTracks.SelectedItems[0].Tag as SelriVo.DataLogger.TrendColumnRefLine;

				UITeleRefTrack ui=new UITeleRefTrack (cref);
				if (ui.ShowDialog(this)==DialogResult.OK)
				{
					FillTracks();
				}
			}
		}

		/// <summary>
		/// Same index swap as btnUp_Click, applied to TrendLineColumns.
		/// </summary>
		private void btnUpRef_Click(object sender, System.EventArgs e)
		{
			if (lstRefTracks.SelectedItems.Count>0)
			{
				if (this.lstRefTracks.SelectedIndices[0]>0)
				{
					int pos=this.lstRefTracks.SelectedIndices [0];
					SelriVo.DataLogger.TrendColumnRefLine d=this.m_trend.TrendLineColumns [pos];
					this.m_trend.TrendLineColumns.Remove (d);
					
					pos-=1;
					this.m_trend.TrendLineColumns.Insert (pos,d);
				}
				FillTracks();
			}
		}

		/// <summary>
		/// Same index swap as btnDown_Click, applied to TrendLineColumns.
		/// </summary>
		private void btnDownRef_Click(object sender, System.EventArgs e)
		{
			if (lstRefTracks.SelectedItems.Count>0)
			{
				if (this.lstRefTracks.SelectedIndices[0]<this.lstRefTracks.Items.Count-1)
				{
					int pos=this.lstRefTracks.SelectedIndices [0];
					SelriVo.DataLogger.TrendColumnRefLine d=this.m_trend.TrendLineColumns [pos];
					this.m_trend.TrendLineColumns.Remove (d);

					pos+=1;
					this.m_trend.TrendLineColumns.Insert (pos,d);
				}
				FillTracks();
			}
		}
	}
}
