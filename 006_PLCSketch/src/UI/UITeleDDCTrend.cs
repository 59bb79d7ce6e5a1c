/*
 * Edits a single data-logger trend in a tabbed dialog. The constructor copies the trend's settings
 * into the controls and fills every choice list, and FillTracks shows its data columns and
 * reference lines. btnOK_Click checks the name, then writes every control value back to the same
 * trend object, which callers read through Trend. The reference-line buttons change the trend's
 * TrendLineColumns list directly and then call FillTracks again, so the list view always shows the
 * collection in its current order.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using System.Windows.Forms;

namespace PLCSketch.UI
{
    public partial class UITeleDDCTrend : Form
    {
        /// <summary>
        /// Trend being edited. Reference-line changes are applied to it at once; the other settings
        /// are written only in btnOK_Click.
        /// </summary>
        private SelriVo.DataLogger.DDCTrend m_trend;

        /// <summary>
        /// Returns the same object that was passed to the constructor, so a caller can read the
        /// edited values from either reference.
        /// </summary>
        public SelriVo.DataLogger.DDCTrend Trend
        {
            get { return m_trend; }
        }

        /// <summary>
        /// Fills each SelectBox before setting SelectedItem from the trend, so the stored value can
        /// match an item that was already added.
        /// </summary>
        public UITeleDDCTrend(SelriVo.DataLogger.DDCTrend trend)
        {
            InitializeComponent();

            lstRefTracks.DoubleClick += new EventHandler(lstRefTracks_DoubleClick);

            // Memorizzazione
            m_trend = trend;

            // Filtri di immissione dati
            this.txtDescription.Filter = this.txtName.Filter = RalroVio.Controls.ExTextBox.Filters.NAME;
            // The later assignment wins: txtName ends with the VARIABLE_NAME filter and
            // txtDescription keeps NAME.
            this.txtName.Filter = this.txtName.Filter = RalroVio.Controls.ExTextBox.Filters.VARIABLE_NAME;

            // Nome della tendenza
            txtName.Text = m_trend.Name;
            // Text boxes and checkbox show the trend's current values; they reach the trend again
            // only through btnOK_Click.
            txtDescription.Text = m_trend.Description;
            chkPause.Checked = m_trend.Pause;

            // Visualizza le tracce
            FillTracks();

            // Riempie la lista dei campioni
            int k;
            // Sample counts: 100 to 900 in steps of 100, then 1000 to 9000 in steps of 1000, then
            // 10000 to 95000 in steps of 5000.
            for (k = 100; k < 1000; k += 100)
            {
                cmbSamples.AddItem(k, k.ToString());
            }
            for (k = 1000; k < 10000; k += 1000)
            {
                cmbSamples.AddItem(k, k.ToString());
            }
            for (k = 10000; k < 100000; k += 5000)
            {
                cmbSamples.AddItem(k, k.ToString());
            }
            // Items are keyed by the int count, so the selection is matched against the trend's
            // MaxSamples.
            cmbSamples.SelectedItem = m_trend.MaxSamples;

            // Riempie la lista dei tempi
            for (k = 1; k < 59; k++)
                cmbSampleTime.AddItem(k * 1000 * 60, k.ToString() + " min");
            // Values are milliseconds: 1 to 58 minutes, then 1 to 9 hours, for example k = 5 in
            // the minute loop gives 300000 and the label "5 min".
            for (k = 1; k < 10; k++)
                cmbSampleTime.AddItem(k * 1000 * 60 * 60, k.ToString() + " h");
            // SampleTime is matched against these millisecond keys.
            cmbSampleTime.SelectedItem = m_trend.SampleTime;

            // Riempie la lista dei campioni da mantenere
            cmbCacheSize.AddItem(1, PLCSketch.Resources.ResStrings.STRING_SAMPLE1);
            // Cache sizes offered are 1, 2 to 47, then 50 to 190 in steps of 10; size 1 uses its
            // own singular label.
            for (k = 2; k < 48; k++)
                cmbCacheSize.AddItem(k, k.ToString() + " " + PLCSketch.Resources.ResStrings.STRING_SAMPLE);
            for (k = 50; k < 200; k += 10)
                cmbCacheSize.AddItem(k, k.ToString() + " " + PLCSketch.Resources.ResStrings.STRING_SAMPLE);
            // Selection matches the trend's CacheSize against the int keys above.
            cmbCacheSize.SelectedItem = m_trend.CacheSize;


            // Riempie la lista delle modalita' di archiviazione
            cmbCacheMode.AddItem(SelriVo.DataLogger.CacheMode.Normal, PLCSketch.Resources.ResStrings.STRING_CACHEMODENONE);
            // The order matters: cmbCacheMode_SelectIndexChanged tests the selected item for
            // AverageN.
            cmbCacheMode.AddItem(SelriVo.DataLogger.CacheMode.Average, PLCSketch.Resources.ResStrings.STRING_CACHEMODEAVERAGE);
            cmbCacheMode.AddItem(SelriVo.DataLogger.CacheMode.AverageN, PLCSketch.Resources.ResStrings.STRING_CACHEMODEAVERAGEN);
            // The handler is attached after the initial selection, so setting it here does not
            // fire it; it is called by hand at the end instead.
            cmbCacheMode.SelectedItem = m_trend.CacheMode;
            cmbCacheMode.SelectIndexChanged += new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(cmbCacheMode_SelectIndexChanged);

            // Riempie la lista delle modalita' di archiviazione del tempo
            cmbTimeStoreMode.AddItem(SelriVo.DataLogger.TimeStoreMode.Normal, PLCSketch.Resources.ResStrings.STRING_TIMESTOREMODE_NORMAL);
            // Normal is added first, which gives it index 0; cmbCacheMode_SelectIndexChanged uses
            // that index to force normal time storage.
            cmbTimeStoreMode.AddItem(SelriVo.DataLogger.TimeStoreMode.ApproxToMinute, PLCSketch.Resources.ResStrings.STRING_TIMESTOREMODE_APPROXMIN);
            cmbTimeStoreMode.AddItem(SelriVo.DataLogger.TimeStoreMode.ApproxToHour, PLCSketch.Resources.ResStrings.STRING_TIMESTOREMODE_APPROXHOUR);
            cmbTimeStoreMode.SelectedItem = m_trend.TimeStoreMode;

            // Riempie la lista del numero delle tracce
            for (k = 1; k < 8; k++)
                cmbMaxTracks.AddItem(k, k.ToString());
            // Track counts offered are 1 to 7.
            cmbMaxTracks.SelectedItem = m_trend.MaxShowTracks;

            // Riempie la lista delle aggregazioni permesse
            cmbAggregationPermitted.AddItem("", PLCSketch.Resources.ResStrings.STRING_PERMITTEDAGG_ALL);
            // Each key is a comma-separated list of aggregation names, saved as a string in
            // PermittedAggregation.
            cmbAggregationPermitted.AddItem("Normal,Integration_PerDay,IntegrationAverage_PerDay,IntegrationAverage_PerMonth", PLCSketch.Resources.ResStrings.STRING_PERMITTEDAGG_NANDENERGY);
            cmbAggregationPermitted.AddItem("Integration_PerDay,IntegrationAverage_PerDay,IntegrationAverage_PerMonth", PLCSketch.Resources.ResStrings.STRING_PERMITTEDAGG_ENERGY);
            cmbAggregationPermitted.SelectedItem = m_trend.PermittedAggregation;

            // Riempie la lista delle aggregazioni di default
            cmbDefaultAggregation.AddItem(Scada.Server.NameSpace.TrendAggregationType.Normal, PLCSketch.Resources.ResStrings.STRING_TYPEAGG_NORMAL);
            // Only the Normal aggregation is offered as a default.
            cmbDefaultAggregation.SelectedItem = m_trend.QueryAggregationDefault;

            // Riempie la lista delle modalita' di query
            cmbQueryType.AddItem(Scada.Server.NameSpace.TrendQueryType.Interval, PLCSketch.Resources.ResStrings.STRING_QUERYTYPE_INTERVAL);
            // Only the Interval query type is offered.
            cmbQueryType.SelectedItem = m_trend.QueryTypeDefault;

            // Solo se tutte le tracce sono in qualita' buona
            chkAllGoods.Checked = m_trend.QualitiesAllGood;

            // Chiama il cambio evento della modalita' di conservazione
            cmbCacheMode_SelectIndexChanged(null, null);

        }

        /// <summary>
        /// Cambiamento del valore nella lista di modalita' di conservazione
        /// </summary>
        void cmbCacheMode_SelectIndexChanged(object sender, EventArgs e)
        {
            // Verifica se e' necessario abilitare o disabilitare la visibilita' della lista delle modalita' di conservazione secondo il tempo
            if (cmbCacheMode.SelectedItem != null && (SelriVo.DataLogger.CacheMode)cmbCacheMode.SelectedItem == SelriVo.DataLogger.CacheMode.AverageN)
            {
                // The time store mode can be chosen only with the AverageN cache mode.
                cmbTimeStoreMode.Enabled = true;
            }
            else
            {
                // Index 0 is NORMAL, the first time store mode added, so any cache mode other than
                // AverageN forces normal time storage.
                cmbTimeStoreMode.SelectedIndex = 0;
                cmbTimeStoreMode.Enabled = false;
            }

        }

        /// <summary>
        /// Clears both list views and rebuilds them from the trend, so every edit to
        /// TrendLineColumns is shown by calling this again. Each item's Tag holds its model object,
        /// which the handlers use to get back to the trend's data.
        /// </summary>
        private void FillTracks()
        {
            lstTracks.Items.Clear();
            if (m_trend.Columns != null)
            {
                foreach (SelriVo.DataLogger.TrendDDCColumn column in m_trend.Columns)
                {
                    string strTag = column.Description;
                    // Four subitems: description, item id, value filter and trigger flag, matching
                    // the four columns of lstTracks.
                    ListViewItem.ListViewSubItem[] subitems = new ListViewItem.ListViewSubItem[4] { new ListViewItem.ListViewSubItem(), null, null, null };
                    subitems[0].Text = strTag;
                    subitems[1] = new ListViewItem.ListViewSubItem();
                    // An empty ItemID is shown as "-".
                    subitems[1].Text = column.ItemID != "" ? column.ItemID : "-";
                    subitems[2] = new ListViewItem.ListViewSubItem();
                    // "#0.##" keeps at least one integer digit and at most two decimals, so 3
                    // shows as "3" and 0.5 as "0.5".
                    subitems[2].Text = string.Format("{0:#0.##}", column.ValueFilter);
                    subitems[3] = new ListViewItem.ListViewSubItem();
                    subitems[3].Text = column.IsTrigger ? PLCSketch.Resources.ResStrings.STRING_YES : PLCSketch.Resources.ResStrings.STRING_NO;
                    // Image index 1 is the DigitalVar image and 0 the AnalogVar image in the
                    // shared image list.
                    ListViewItem item = new ListViewItem(subitems, column.IsDigital ? 1 : 0);
                    item.ImageIndex = column.IsDigital ? 1 : 0;
                    item.Text = strTag;
                    item.Tag = column;
                    lstTracks.Items.Add(item);
                }
            }

            lstRefTracks.Items.Clear();
            if (m_trend.TrendLineColumns != null)
            {
                // Items are added in collection order, so list index N is TrendLineColumns[N]; the
                // up and down handlers rely on this.
                foreach (SelriVo.DataLogger.TrendColumnRefLine column in m_trend.TrendLineColumns)
                {
                    ListViewItem.ListViewSubItem[] subitems = new ListViewItem.ListViewSubItem[2];
                    subitems[0] = new ListViewItem.ListViewSubItem();
                    subitems[0].Text = column.DescriptionRef;
                    subitems[1] = new ListViewItem.ListViewSubItem();
                    // Month lines get their own type label; any other reference-line type is
                    // labelled as unknown.
                    if (column is SelriVo.DataLogger.TrendColumnMonthLine)
                        subitems[1].Text = "Tendenza Mensile";
                    else
                        subitems[1].Text = "Sconosciuta";
                    ListViewItem item = new ListViewItem(subitems, column.IsDigital ? 1 : 0);
                    item.ImageIndex = column.IsDigital ? 1 : 0;
                    item.Text = column.DescriptionRef;
                    item.Tag = column;
                    lstRefTracks.Items.Add(item);
                }
            }

            // Delete and Modify need a selected reference line, so they are enabled only when at
            // least one exists.
            btnDeleteRef.Enabled = lstRefTracks.Items.Count > 0;
            btnModifyRef.Enabled = lstRefTracks.Items.Count > 0;
        }

        /// <summary>
        /// Double-clicking a reference line opens the same editor as the Modify button; with no
        /// selection it does nothing.
        /// </summary>
        private void lstRefTracks_DoubleClick(object sender, EventArgs e)
        {
            btnModifyRef_Click(sender, e);
        }

        /// <summary>
        /// Checks the name, then writes every control into the trend and sets DialogResult to OK.
        /// Each return exits before any field is written, so the trend keeps its old values.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            if (txtName.Text == "")
            {
                MessageBox.Show(this, PLCSketch.Resources.ResStrings.MESSAGE_TREND_MISSINGNAME, PLCSketch.Resources.ResStrings.CAPTION_TREND, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            // Compares names case-insensitively. An edit that only changes letter case skips the
            // confirmation and the duplicate check.
            if (m_trend.Name.ToLower() != txtName.Text.ToLower())
            {
                if (MessageBox.Show(this, PLCSketch.Resources.ResStrings.QUESTION_TREND_CHANGENAME, PLCSketch.Resources.ResStrings.CAPTION_TREND, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.Yes)
                {
                    // The edited trend still has its old name, which differs from the new one
                    // ignoring case, so it cannot match itself here.
                    foreach (SelriVo.DataLogger.Trend tr in App.CurrentProject.DataLogger.Trends)
                    {
                        if (tr.Name.ToLower() == txtName.Text.ToLower())
                        {
                            MessageBox.Show(this, PLCSketch.Resources.ResStrings.MESSAGE_TREND_DUPPLICATENAME, PLCSketch.Resources.ResStrings.CAPTION_TREND, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                            return;
                        }
                    }
                }
                else
                {
                    // The user declined the rename, so the old name is restored and nothing is
                    // saved.
                    txtName.Text = m_trend.Name;
                    return;
                }
            }

            m_trend.Name = txtName.Text;
            m_trend.Description = txtDescription.Text;
            m_trend.Pause = chkPause.Checked;
            // SelectedItem holds the keys added in the constructor, so each cast unboxes the type
            // that was added there.
            m_trend.MaxSamples = (int)cmbSamples.SelectedItem;
            m_trend.CacheSize = (int)cmbCacheSize.SelectedItem;
            m_trend.CacheMode = (SelriVo.DataLogger.CacheMode)cmbCacheMode.SelectedItem;
            m_trend.SampleTime = (int)cmbSampleTime.SelectedItem;
            m_trend.TimeStoreMode = (SelriVo.DataLogger.TimeStoreMode)cmbTimeStoreMode.SelectedItem;
            m_trend.PermittedAggregation = (string)cmbAggregationPermitted.SelectedItem;
            m_trend.QueryAggregationDefault = (Scada.Server.NameSpace.TrendAggregationType)cmbDefaultAggregation.SelectedItem;
            m_trend.QueryTypeDefault = (Scada.Server.NameSpace.TrendQueryType)cmbQueryType.SelectedItem;
            m_trend.QualitiesAllGood = chkAllGoods.Checked;

            m_trend.MaxShowTracks = (int)cmbMaxTracks.SelectedItem;

            DialogResult = DialogResult.OK;
        }


        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
        }

        private void btnBrowse_Click(object sender, EventArgs e)
        {

        }

        private void UITeleDDCTrend_Load(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// The new month line is added to the trend only if its editor returns OK; on any other
        /// result it is discarded.
        /// </summary>
        private void btnAddMonthRef_Click(object sender, EventArgs e)
        {
            SelriVo.DataLogger.TrendColumnMonthLine column = new SelriVo.DataLogger.TrendColumnMonthLine();
            UITeleRefTrack frmEdit = new UITeleRefTrack(column);
            if (frmEdit.ShowDialog(this) == DialogResult.OK)
            {
                m_trend.TrendLineColumns.Add(column);
                FillTracks();
            }
        }

        /// <summary>
        /// Asks for confirmation, removes the model object held in the selected item's Tag, then
        /// rebuilds the lists.
        /// </summary>
        private void btnDeleteRef_Click(object sender, EventArgs e)
        {
            if (lstRefTracks.SelectedItems.Count > 0)
            {
                if (MessageBox.Show(PLCSketch.Resources.ResStrings.QUESTION_DELETECOLUMN, App.Resources.GetString("MESSAGE_CAPTION_DELETE"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    btnDeleteRef.Enabled = lstRefTracks.Items.Count > 1;
                    btnModifyRef.Enabled = lstRefTracks.Items.Count > 1;
                    m_trend.TrendLineColumns.Remove(lstRefTracks.SelectedItems[0].Tag as SelriVo.DataLogger.TrendColumnRefLine);
                    FillTracks();
                }
            }
        }

        /// <summary>
        /// Passes the selected item's own model object to the editor and refreshes the lists after
        /// OK so changed text is shown.
        /// </summary>
        private void btnModifyRef_Click(object sender, EventArgs e)
        {
            if (lstRefTracks.SelectedItems.Count > 0)
            {
                UITeleRefTrack frmEdit = new UITeleRefTrack(lstRefTracks.SelectedItems[0].Tag as SelriVo.DataLogger.TrendColumnRefLine);
                if (frmEdit.ShowDialog(this) == DialogResult.OK)
                {
                    FillTracks();
                }
            }
        }

        /// <summary>
        /// Moves the selected reference line one place earlier. With [A,B,C] and B at index 1, B is
        /// removed to give [A,C] and inserted at 0 to give [B,A,C]. The first item is left in
        /// place.
        /// </summary>
        private void btnUpRef_Click(object sender, EventArgs e)
        {
            if (lstRefTracks.SelectedItems.Count > 0)
            {
                if (lstRefTracks.SelectedIndices[0] > 0)
                {
                    int Index = lstRefTracks.SelectedIndices[0];
                    SelriVo.DataLogger.TrendColumnRefLine item = m_trend.TrendLineColumns[Index];
                    m_trend.TrendLineColumns.Remove(item);
                    Index--;
                    m_trend.TrendLineColumns.Insert(Index, item);
                }
                // Rebuilding the list clears its items, so the moved line is no longer selected
                // afterwards.
                FillTracks();
            }
        }

        /// <summary>
        /// Moves the selected reference line one place later. With [A,B,C] and A at index 0, A is
        /// removed to give [B,C] and inserted at 1 to give [B,A,C]. The last item is left in place.
        /// </summary>
        private void btnDownRef_Click(object sender, EventArgs e)
        {
            if (lstRefTracks.SelectedItems.Count > 0)
            {
                if (lstRefTracks.SelectedIndices[0] < lstRefTracks.Items.Count - 1)
                {
                    int Index = lstRefTracks.SelectedIndices[0];
                    SelriVo.DataLogger.TrendColumnRefLine item = m_trend.TrendLineColumns[Index];
                    m_trend.TrendLineColumns.Remove(item);
                    Index++;
                    m_trend.TrendLineColumns.Insert(Index, item);
                }
                FillTracks();
            }
        }

    }
}
