/*
 * Edits one historian's settings in a five-tab modal dialog, working directly on the
 * HistorianDataTable and channel list the caller passes in. The constructor copies the scalar
 * settings into the controls and fills the selectors with fixed choices. It then initializes every
 * metacolumn and builds the columns, tasks and channels list views, each row's Tag holding the
 * object it shows. Add, delete, modify and move buttons change those collections at once and then
 * call the matching Fill method to rebuild the view. Scalar settings are written back only in
 * btnOk_Click, so Cancel discards them but not any collection edits already made.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;

using SelriVo.Historian;
using SelriVo;
using SelriVo.IO;
using SelriVo.IO.Drivers;

using PLCSketch.Resources;
using System.ServiceModel;
using PLCSketch.UI.HMIDesigner;

namespace PLCSketch.UI
{
    /// <summary>
    /// Proprietà del data Loggers
    /// </summary>
    public partial class UIHistorianProperties : System.Windows.Forms.Form
    {
        #region Private Properties

        /// <summary>
        /// The historian being edited; its collections change as soon as a list button is used, its
        /// scalar properties only when Ok is pressed.
        /// </summary>
        private HistorianDataTable m_dt;
        /// <summary>
        /// The caller's channel list, shared by reference. Channel additions, removals and
        /// reordering land in it directly, and it is handed to the task and channel dialogs as the
        /// set of available channels.
        /// </summary>
        private List<ChannelConfiguration> m_channels;

        #endregion Private Properties

        /// <summary>
        /// Designer-created controls; the fields declared internal are the text boxes, which code
        /// outside this form can reach.
        /// </summary>
        private System.Windows.Forms.Button btnOk;
        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage tabPage1;
        private System.Windows.Forms.TabPage tabPage2;
        private System.Windows.Forms.TabPage tabPage3;
        private System.Windows.Forms.TabPage tabPage4;
        private System.Windows.Forms.Label label1;
        internal RalroVio.Controls.ExTextBox txtName;
        private System.Windows.Forms.Label label2;
        internal RalroVio.Controls.ExTextBox txtDescription;
        private System.Windows.Forms.TabPage tabPage5;
        private RalroVio.Controls.Checker chkIntegrateSecurity;
        private System.Windows.Forms.Label label16;
        internal RalroVio.Controls.ExTextBox txtDBCatalog;
        private System.Windows.Forms.Label label15;
        internal RalroVio.Controls.ExTextBox txtDBPassword;
        private System.Windows.Forms.Label label14;
        internal RalroVio.Controls.ExTextBox txtDBUsername;
        private System.Windows.Forms.Label label13;
        internal RalroVio.Controls.ExTextBox txtDBName;
        private System.Windows.Forms.Label label12;
        internal RalroVio.Controls.ExTextBox txtDBTable;
        private System.Windows.Forms.Label label4;
        private RalroVio.Controls.SelectBox cmbSamples;
        private System.Windows.Forms.Label label5;
        private RalroVio.Controls.SelectBox cmbSampleTime;
        private System.Windows.Forms.Label label7;
        private RalroVio.Controls.SelectBox cmbCacheSize;
        private System.Windows.Forms.Label label3;
        private RalroVio.Controls.SelectBox cmbWhoRun;
        private System.Windows.Forms.Button btnAddSimpleCol;
        private System.Windows.Forms.ListView lswColumns;
        private System.Windows.Forms.ColumnHeader columnHeader1;
        private System.Windows.Forms.ColumnHeader columnHeader3;
        private System.Windows.Forms.ColumnHeader columnHeader4;
        private System.Windows.Forms.Button btnDWCol;
        private System.Windows.Forms.Button btnUpCol;
        private System.Windows.Forms.Button btnModifyCol;
        private System.Windows.Forms.Button btnDeleteCol;
        private System.Windows.Forms.Button btnAddEnegyCounter;
        private System.Windows.Forms.Button btnAddAvgMinMax;
        private System.Windows.Forms.Button btnTaskDown;
        private System.Windows.Forms.Button btnTaskUp;
        private System.Windows.Forms.Button btnModifyTask;
        private System.Windows.Forms.Button btnDeleteTask;
        private System.Windows.Forms.Button btnAddTask;
        private System.Windows.Forms.ListView lswTasks;
        private System.Windows.Forms.ColumnHeader columnHeader5;
        private System.Windows.Forms.ColumnHeader columnHeader6;
        private System.Windows.Forms.ColumnHeader columnHeader7;
        private System.Windows.Forms.ColumnHeader columnHeader8;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Label label6;
        private RalroVio.Controls.SelectBox cmbSampleEvery;
        private System.Windows.Forms.Button btnDownChannel;
        private System.Windows.Forms.Button btnUpChannel;
        private System.Windows.Forms.Button btnModifyChannel;
        private System.Windows.Forms.Button btnDeleteChannel;
        private System.Windows.Forms.Button btnAddTCPChannel;
        private System.Windows.Forms.Button btnAddSerialChannel;
        private System.Windows.Forms.ListView lswChannels;
        private System.Windows.Forms.ColumnHeader columnHeader9;
        private System.Windows.Forms.ColumnHeader columnHeader10;
        private System.Windows.Forms.ColumnHeader columnHeader11;
        private System.Windows.Forms.ColumnHeader columnHeader12;
        private System.Windows.Forms.ImageList iml;
        private System.Windows.Forms.ColumnHeader columnHeader13;
        private System.Windows.Forms.ColumnHeader columnHeader14;
        private System.Windows.Forms.ImageList imlChannels;
        private System.Windows.Forms.Label lbldbtimetotal;
        private System.Windows.Forms.Label label8;
        internal RalroVio.Controls.ExTextBox txtService;
        private System.Windows.Forms.ColumnHeader columnHeader15;
        private System.Windows.Forms.ColumnHeader columnHeader2;
        private RalroVio.Controls.Checker chkOPCQualityMode;
        
         /// <summary>
         /// Must be called with a non-null table and channel list, since both are dereferenced here
         /// without checks. Control values are filled before the change handlers that read them are
         /// attached or invoked.
         /// </summary>
         public UIHistorianProperties(HistorianDataTable dt, List<ChannelConfiguration> channels)
        {
            InitializeComponent();

            m_dt = dt;
            m_channels = channels;

            // These filters replace the Filters.None that InitializeComponent sets on every text
            // box, so each field's input rules are decided here.
            txtDescription.Filter = RalroVio.Controls.ExTextBox.Filters.Alphanumeric;
            txtName.Filter = RalroVio.Controls.ExTextBox.Filters.Standardpath;
            txtDBName.Filter = RalroVio.Controls.ExTextBox.Filters.Alphanumeric;
            txtDBPassword.Filter = RalroVio.Controls.ExTextBox.Filters.Standardpath;
            txtDBUsername.Filter = RalroVio.Controls.ExTextBox.Filters.Standardpath;
            txtDBCatalog.Filter = RalroVio.Controls.ExTextBox.Filters.Standardpath;
            txtDBTable.Filter = RalroVio.Controls.ExTextBox.Filters.Standardpath;
            txtService.Filter = RalroVio.Controls.ExTextBox.Filters.None;

            // The Checker and text boxes are loaded one-to-one from the table; btnOk_Click writes
            // the same properties back.
            chkOPCQualityMode.Checked = m_dt.UseOnlyOPCQuality;
            txtName.Text = dt.Name;
            txtDescription.Text = dt.Description;
            txtDBName.Text = dt.DBName;
            txtDBTable.Text = dt.DBTableName;
            txtDBUsername.Text = dt.DBUsername;
            txtDBPassword.Text = dt.DBPassword;
            txtDBCatalog.Text = dt.DBCatalog;
            chkIntegrateSecurity.Checked = dt.DBIntegratedSecurity;

            // Item values are seconds and the text is their label: 300 is shown as "5 min" and
            // 3600 as "1 h".
            cmbSampleTime.AddItem(1, "1 sec");
            cmbSampleTime.AddItem(5, "5 sec");
            cmbSampleTime.AddItem(10, "10 sec");
            cmbSampleTime.AddItem(30, "30 sec");
            cmbSampleTime.AddItem(60, "1 min");
            cmbSampleTime.AddItem(300, "5 min");
            cmbSampleTime.AddItem(600, "10 min");
            cmbSampleTime.AddItem(900, "15 min");
            cmbSampleTime.AddItem(1800, "30 min");
            cmbSampleTime.AddItem(3600, "1 h");
            // The registration interval shown is SampleAvgTime, and btnOk_Click saves this
            // selector's value back into SampleAvgTime.
            cmbSampleTime.SelectedItem = dt.SampleAvgTime;
            // This combo shares CmbSamples_SelectIndexChanged with cmbSamples, because both the
            // interval and the sample count feed the size and time estimate.
            cmbSampleTime.SelectIndexChanged += new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(CmbSamples_SelectIndexChanged);

            cmbSamples.AddItem(1000, "1.000");
            cmbSamples.AddItem(10000, "10.000");
            cmbSamples.AddItem(100000, "100.000");
            cmbSamples.AddItem(200000, "200.000");
            cmbSamples.AddItem(500000, "500.000");
            cmbSamples.AddItem(1000000, "1.000.000");
            cmbSamples.SelectedItem = dt.MaxSamples;
            // The maximum sample count maps to MaxSamples; changing it refreshes the estimate
            // label.
            cmbSamples.SelectIndexChanged += new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(CmbSamples_SelectIndexChanged);

            cmbCacheSize.AddItem(1, "1");
            cmbCacheSize.AddItem(5, "5");
            cmbCacheSize.AddItem(10, "10");
            cmbCacheSize.AddItem(20, "20");
            cmbCacheSize.SelectedItem = dt.CacheSamples;

            // Sub-samples per registration interval. SampleTime is derived from it on save instead
            // of being stored directly.
            cmbSampleEvery.AddItem(1, "1");
            cmbSampleEvery.AddItem(5, "5");
            cmbSampleEvery.AddItem(10, "10");
            cmbSampleEvery.AddItem(20, "20");
            // Rebuilds the ratio from the stored times. For example, SampleAvgTime 60 and
            // SampleTime 3 give 20, which is one of the listed values.
            cmbSampleEvery.SelectedItem = dt.SampleAvgTime / dt.SampleTime;

            // When SelectedItem reads back as null after the assignment, 5 is used instead.
            if (cmbSampleEvery.SelectedItem == null)
                cmbSampleEvery.SelectedItem = 5;

            txtService.Text = m_dt.ServiceEndPoint;
            
            // The item values 0 to 3 are added in order, so each value equals its index;
            // CmbWhoRun_SelectIndexChanged relies on this by testing SelectedIndex.
            cmbWhoRun.AddItem(0, ResStrings.STRING_HISTORIAN_RUNBOTH);
            cmbWhoRun.AddItem(1, ResStrings.STRING_HISTORIAN_RUNONLYDB);
            cmbWhoRun.AddItem(2, ResStrings.STRING_HISTORIAN_RUNONLYFB);
            cmbWhoRun.AddItem(3, ResStrings.STRING_HISTORIAN_ONLYOPEN);
            // Subscribed before the stored mode is restored below, so the restore can set whether
            // txtService is enabled.
            cmbWhoRun.SelectIndexChanged += new RalroVio.Controls.SelectBox.SelectIndexChangedDelegate(CmbWhoRun_SelectIndexChanged);

            // OnlyOpenDatabase is tested first, so it wins over both enable flags. When neither DB
            // nor FB is enabled, the mode falls back to 0, the same as both enabled.
            if(dt.OnlyOpenDatabase)
                cmbWhoRun.SelectedItem = 3; 
            else if (dt.HistorianDBEnabled && dt.HistorianFBEnabled)
                cmbWhoRun.SelectedItem = 0;
            else if (dt.HistorianDBEnabled && !dt.HistorianFBEnabled)
                cmbWhoRun.SelectedItem = 1;
            else if (!dt.HistorianDBEnabled && dt.HistorianFBEnabled)
                cmbWhoRun.SelectedItem = 2;
            else
                cmbWhoRun.SelectedItem = 0;

            // Inizializza le metacolonne (occorre prima per creare le colonne VV)
            foreach (HistorianMC mc in m_dt.HistorianMetacolumns)
            {
                // Each metacolumn is initialized before FillColumns and the estimate read column
                // counts from the table.
                mc.Init();
            }

            // Riempe le liste
            FillColumns();
            // Task rows are built from ComunicationTask.Tasks, which must be non-null here because
            // the add and modify handlers use it without a check.
            FillTasks();
            FillChannels();


            // Forces a first computation of the estimate label so that its designer text is
            // replaced even if no change event has fired.
            CmbSamples_SelectIndexChanged(null, null);

            // A double-click on a selected row does the same as the matching Modify button; the
            // counts are checked so that clicking empty space does nothing.
            lswColumns.DoubleClick += new EventHandler(LswColumns_DoubleClick);
            lswTasks.DoubleClick += new EventHandler(LswTasks_DoubleClick);
            lswChannels.DoubleClick += new EventHandler(LswChannels_DoubleClick);

        }

        /// <summary>
        /// The service endpoint box is enabled only for mode 0 (both) and mode 1 (only DB); modes 2
        /// and 3 disable it.
        /// </summary>
        private void CmbWhoRun_SelectIndexChanged(object sender, EventArgs e)
        {
            txtService.Enabled = cmbWhoRun.SelectedIndex == 1 || cmbWhoRun.SelectedIndex == 0;
        }

        /// <summary>
        /// Routes the double-click through PerformClick so the Modify handler's logic stays in one
        /// place.
        /// </summary>
        private void LswTasks_DoubleClick(object sender, EventArgs e)
        {
            if (lswTasks.SelectedItems.Count > 0)
                btnModifyTask.PerformClick();
        }

        private void LswColumns_DoubleClick(object sender, EventArgs e)
        {
            if (lswColumns.SelectedItems.Count > 0)
                btnModifyCol.PerformClick();
        }

        private void LswChannels_DoubleClick(object sender, EventArgs e)
        {
            if (lswChannels.SelectedItems.Count > 0)
                btnModifyChannel.PerformClick();
        }

        /// <summary>
        /// Recomputes the storage estimate shown in lbldbtimetotal from the sample count, the
        /// registration interval and the table's total column count. Both selectors need a
        /// selection, because their SelectedItem values are unboxed to int.
        /// </summary>
        private void CmbSamples_SelectIndexChanged(object sender, EventArgs e)
        {
            // Sender and arguments are ignored, which lets other code call this method with nulls
            // as a plain refresh.
            int samples= (int)cmbSamples.SelectedItem;
            int sampleTime= (int)cmbSampleTime.SelectedItem;

            // Each record is estimated as 4 bytes per column plus two 8-byte fields. For example,
            // 10 columns give 10*4+16 = 56 bytes.
            int bytesPerRecord = (m_dt.GetTotalColumns() * 4) + 8+8;

            int totalBytes = bytesPerRecord * samples;

            // Converts the interval in seconds into records per hour: 60 s gives 60, and 3600 s
            // gives 1.
            float samplesPerHour = 3600f / sampleTime;

            // For example, 100000 samples at 60 per hour make 1666.67 hours, about 69 days 10
            // hours 40 minutes before the sample limit is reached.
            TimeSpan totalTime = TimeSpan.FromHours(samples / samplesPerHour);

            // Continuing the example, 56*100000 = 5600000 bytes shows as "Size:5.34Mb" and the
            // time as "T:69.10:40:00".
            lbldbtimetotal.Text = string.Format("(Size:{0:0.00}Mb  T:{1:dd\\.hh\\:mm\\:ss})", totalBytes /(1024f*1024f), totalTime);

        }

        /// <summary>
        /// Rebuilds the columns list view with one row per metacolumn, in collection order, so a
        /// row's index equals its metacolumn's index in HistorianMetacolumns. The move handlers
        /// depend on that match.
        /// </summary>
        void FillColumns()
        {
            // Riempe la lista delle colonne
            lswColumns.Items.Clear();
            if (m_dt.HistorianMetacolumns != null)
            {
                // Row numbers shown in the No. column start at 1.
                int nCol = 1;
                // A running index into the table's flat column list. Each metacolumn uses the next
                // GetTotalColumns() names: if the first has 1 column and the second 3, the second
                // row lists names 1 to 3.
                int track = 0;
                foreach (HistorianMC mc in m_dt.HistorianMetacolumns)
                {
                    ListViewItem.ListViewSubItem[] subitems = new ListViewItem.ListViewSubItem[4];

                    subitems[0] = new ListViewItem.ListViewSubItem();
                    subitems[0].Text = nCol.ToString();

                    subitems[1] = new ListViewItem.ListViewSubItem();
                    subitems[1].Text = (mc.Description != "" ? mc.Description : "-");

                    subitems[3] = new ListViewItem.ListViewSubItem();
                    string sName = "";
                    // Names are joined with a trailing space, so the text ends with a space and is
                    // an empty string when a metacolumn has no columns.
                    for (int x = 0; x < mc.GetTotalColumns(); x++)
                    {
                        sName += m_dt.GetColumnName(track++) + " ";
                    }
                    subitems[3].Text = sName;

                    subitems[2] = new ListViewItem.ListViewSubItem();
                    // Engineering column, for example format, unit and then the formula in
                    // parentheses only when a non-empty formula is set.
                    subitems[2].Text = mc.Format + " " + mc.UM + ((mc.Formula != null && mc.Formula != "") ? " (" + mc.Formula + ")" : "");

                    // The indexes match the iml keys val.png, avgminmax.png and energycounter.png;
                    // any other metacolumn type keeps image 0.
                    int imagine = 0;
                    if (mc is HistorianMCSingleValue)
                        imagine = 0;
                    else if (mc is HistorianMCAvgMinMax)
                        imagine = 1;
                    else if (mc is HistorianMCEnergyCounter)
                        imagine = 2;

                    // The array passed here also supplies the first cell, whose text is set to the
                    // row number again just below.
                    ListViewItem lvitem = new ListViewItem(subitems, imagine);
                    lvitem.ImageIndex = imagine;

                    lvitem.Text = nCol.ToString();
                    // The Tag is the metacolumn itself, which is how the delete and modify
                    // handlers find it.
                    lvitem.Tag = mc;
                    lswColumns.Items.Add(lvitem);

                    nCol++;
                }
            }

            // Adding, removing or editing metacolumns can change the column count, so the estimate
            // is recomputed after every rebuild.
            CmbSamples_SelectIndexChanged(null, null);
        }

        /// <summary>
        /// Rebuilds the tasks list view from ComunicationTask.Tasks, decoding each task's
        /// comma-separated TaskRead string into its display cells.
        /// </summary>
        void FillTasks()
        {
            // Riempe la lista delle tasks
            lswTasks.Items.Clear();
            // With a null task list the view is just left empty.
            if (m_dt.ComunicationTask.Tasks != null)
            {
                int Ntask = 1;
                foreach (HistorianTask task in m_dt.ComunicationTask.Tasks)
                {

                    ListViewItem.ListViewSubItem[] subitems = new ListViewItem.ListViewSubItem[7];

                    subitems[0] = new ListViewItem.ListViewSubItem();
                    subitems[0].Text = Ntask.ToString();

                    // A task is shown only when TaskRead has exactly five fields: channel,
                    // protocol, node, address and length.
                    string[] read = task.TaskRead.Split(',');

                    string lenghtTxt = "-";

                    // Tasks with any other field count get no row.
                    if (read.Length == 5)
                    {
                        // Descrizione
                        subitems[1] = new ListViewItem.ListViewSubItem();
                        subitems[1].Text = task.Description;
                        // Canale
                        subitems[2] = new ListViewItem.ListViewSubItem();
                        subitems[2].Text = read[0];
                        // Protocollo
                        subitems[3] = new ListViewItem.ListViewSubItem();
                        subitems[3].Text = read[1];
                        // Nodo
                        subitems[4] = new ListViewItem.ListViewSubItem();
                        subitems[4].Text = read[2];

                        // Indirizzo o Registro
                        subitems[5] = new ListViewItem.ListViewSubItem();
                        string test = "-";
                       
                        // The protocol test ignores case, so any protocol name containing MODBUS
                        // takes this branch.
                        if (read[1].ToUpper().Contains("MODBUS"))
                        {
                            // For Modbus tasks, the address field must parse as an integer,
                            // because int.Parse throws on anything else.
                            int addr = int.Parse(read[3]);
                            // The range checks run in sequence and a later match overwrites an
                            // earlier one. So 40 gives "Input:40", 100005 gives "Coils:5", 400010
                            // gives "HR:10", and 200000 matches none and stays "-".
                            if (addr >= 0 && addr < 165535)
                                test = "Input:" + addr.ToString();
                            if (addr >= 100000 && addr <= 165535)
                                test = "Coils:" + (addr - 100000).ToString();
                            if (addr >= 300000 && addr <= 365535)
                                test = "IR:" + (addr - 300000).ToString();
                            if (addr >= 400000 && addr <= 465535)
                                test = "HR:" + (addr - 400000).ToString();
                            // A Modbus length counts words; other protocols show the raw address
                            // and count bytes.
                            lenghtTxt = read[4] +  " words";

                        }
                        else
                        {
                            test = read[3];
                            lenghtTxt = read[4] + " bytes";
                        }
                        subitems[5].Text = test;


                        subitems[6] = new ListViewItem.ListViewSubItem();
                        subitems[6].Text = lenghtTxt;

                        // Index 3 is task.png in the shared iml list.
                        int imageIndex = 3;

                        ListViewItem lvitem = new ListViewItem(subitems, imageIndex);
                        lvitem.ImageIndex = imageIndex;
                        lvitem.Text = Ntask.ToString();
                        lvitem.Tag = task;
                        lswTasks.Items.Add(lvitem);
                    }

                    // The counter also advances for skipped tasks, so the No. column keeps each
                    // task's position in Tasks. Row indexes match Tasks indexes only when every
                    // task has five fields.
                    Ntask++;
                }
            }
        }

        /// <summary>
        /// Rebuilds the channels list view from m_channels. Unlike the other two lists, numbering
        /// starts at 0, and rows follow list order so that the move handlers can use row indexes.
        /// </summary>
        void FillChannels()
        {
            // Riempe la lista dei canali di lavoro
            lswChannels.Items.Clear();
            // An empty channel list leaves the view cleared.
            if (m_channels.Count > 0)
            {
                // The numbering starts at 0, so the first channel shows as 0.
                int i = 0;
                foreach (ChannelConfiguration ch in m_channels)
                {
                    ListViewItem.ListViewSubItem[] subitems = new ListViewItem.ListViewSubItem[4];

                    subitems[0] = new ListViewItem.ListViewSubItem();
                    subitems[1] = new ListViewItem.ListViewSubItem();
                    subitems[2] = new ListViewItem.ListViewSubItem();
                    subitems[3] = new ListViewItem.ListViewSubItem();

                    subitems[0].Text = i.ToString();
                    subitems[1].Text = ch.Name;
                    // The image index passed here is 0 (serial.png); a channel that is neither
                    // serial nor TCP keeps it and gets empty type and settings cells.
                    ListViewItem lvitem = new ListViewItem(subitems, 0);

                    // Serial channels show their port name; TCP channels show address:port, with
                    // the same ethernet image for both client and server.
                    if (ch is SerialChannelConfiguration)
                    {
                        subitems[2].Text = "Seriale";
                        subitems[3].Text = string.Format("{0}", (ch as SerialChannelConfiguration).PortName);
                        lvitem.ImageIndex = 0;
                    }
                    else if (ch is TCPChannelConfiguration)
                    {
                        // The Client flag only chooses the "TCP Client" or "TCP Server" label.
                        if ((ch as TCPChannelConfiguration).Client)
                        {
                            lvitem.ImageIndex = 1;
                            subitems[2].Text = "TCP Client";
                        }
                        else
                        {
                            lvitem.ImageIndex = 1;
                            subitems[2].Text = "TCP Server";
                        }

                        subitems[3].Text = string.Format("{0}:{1}", (ch as TCPChannelConfiguration).Address, (ch as TCPChannelConfiguration).Port);
                    }

                    // The Tag holds the channel object for delete and modify, which use it instead
                    // of the row number.
                    lvitem.Tag = ch;
                    lswChannels.Items.Add(lvitem);
                    i++;
                }
            }
        }

        #region * FORM EVENTS


        /// <summary>
        /// Copies the scalar settings back into the table and closes the dialog with OK. No value
        /// is checked, and every selector must have a selection for the int casts to succeed.
        /// </summary>
        private void btnOk_Click(object sender, EventArgs e)
        {
            // The interval selector becomes SampleAvgTime, from which SampleTime is derived below.
            m_dt.SampleAvgTime = (int)cmbSampleTime.SelectedItem;
            m_dt.MaxSamples = (int)cmbSamples.SelectedItem;
            m_dt.CacheSamples = (int)cmbCacheSize.SelectedItem;
            m_dt.ServiceEndPoint = txtService.Text;
            m_dt.UseOnlyOPCQuality = chkOPCQualityMode.Checked;

            // Integer division, with a floor of 1 s. For example, 60/20 = 3 s, while 5/10 = 0
            // becomes 1, so reopening the dialog then shows 5/1 = 5 sub-samples.
            m_dt.SampleTime = Math.Max(1, m_dt.SampleAvgTime / (int)cmbSampleEvery.SelectedItem);

            // Both flags are cleared first so that each mode below only has to set the ones it
            // needs.
            m_dt.HistorianDBEnabled = m_dt.HistorianFBEnabled = false;

            // Mode values: 0 sets both DB and FB, 1 only DB, 2 only FB, and 3 sets DB with
            // OnlyOpenDatabase. Any other value enables both and leaves OnlyOpenDatabase as it
            // was.
            if ((int)cmbWhoRun.SelectedItem == 0)
            { 
                m_dt.HistorianDBEnabled = m_dt.HistorianFBEnabled = true;
                m_dt.OnlyOpenDatabase = false;
            }
            else if ((int)cmbWhoRun.SelectedItem == 1)
            {
                m_dt.HistorianDBEnabled = true;
                m_dt.OnlyOpenDatabase = false;
            }
            else  if ((int)cmbWhoRun.SelectedItem == 2)
            {
                m_dt.HistorianFBEnabled = true;
                m_dt.OnlyOpenDatabase = false;
            }
            else if ((int)cmbWhoRun.SelectedItem == 3)
            {
                // Mode 3 is stored as DB enabled plus OnlyOpenDatabase, which the constructor
                // checks first when the dialog is loaded again.
                m_dt.HistorianFBEnabled = false;
                m_dt.HistorianDBEnabled = true;
                m_dt.OnlyOpenDatabase = true;
            }
            else
                m_dt.HistorianDBEnabled = m_dt.HistorianFBEnabled = true;

            // Text box values are saved exactly as entered, with only the input filters set in the
            // constructor applied.
            m_dt.Name = txtName.Text;
            m_dt.Description = txtDescription.Text;
            m_dt.DBName = txtDBName.Text;
            m_dt.DBTableName = txtDBTable.Text;
            m_dt.DBUsername = txtDBUsername.Text;
            m_dt.DBPassword = txtDBPassword.Text;
            m_dt.DBIntegratedSecurity = chkIntegrateSecurity.Checked;
            m_dt.DBCatalog = txtDBCatalog.Text;

            // Setting DialogResult on a modal form closes it, and ShowDialog returns this value to
            // the caller.
            DialogResult = System.Windows.Forms.DialogResult.OK;
        }

        /// <summary>
        /// Creates a single-value metacolumn, lets the user set it up against the current task
        /// list, and adds it to the table only if the dialog returns OK.
        /// </summary>
        private void btnAddSimpleCol_Click(object sender, EventArgs e)
        {
            HistorianMCSingleValue s = new HistorianMCSingleValue();
            UIMetacolumnProperties dlg = new UIMetacolumnProperties(s, m_dt.ComunicationTask.Tasks);

            // On Cancel, the new object is discarded and the table is unchanged.
            if (dlg.ShowDialog() == DialogResult.OK)
            {
                // It is added before Init and before FillColumns, so the refresh counts its
                // columns.
                m_dt.HistorianMetacolumns.Add(s);
                s.Init();
                FillColumns();
            }
        }

        private void btnAddAvgMinMax_Click(object sender, EventArgs e)
        {
            HistorianMCAvgMinMax s = new HistorianMCAvgMinMax();
            UIMetacolumnProperties dlg = new UIMetacolumnProperties(s, m_dt.ComunicationTask.Tasks);

            if (dlg.ShowDialog() == DialogResult.OK)
            {
                m_dt.HistorianMetacolumns.Add(s);
                s.Init();
                FillColumns();
            }
        }

        /// <summary>
        /// Same flow as the other add buttons, except that an energy counter also gets the table as
        /// its Parent.
        /// </summary>
        private void btnAddEnegyCounter_Click(object sender, EventArgs e)
        {
            HistorianMCEnergyCounter s = new HistorianMCEnergyCounter();
            UIMetacolumnProperties dlg = new UIMetacolumnProperties(s,m_dt.ComunicationTask.Tasks);

            if (dlg.ShowDialog() == DialogResult.OK)
            {
                m_dt.HistorianMetacolumns.Add(s);
                // Parent is assigned before Init, so Init can already use the owning table.
                s.Parent = m_dt;
                s.Init();
                FillColumns();
            }
        }

        /// <summary>
        /// After a Yes confirmation, removes the selected metacolumn from the table and rebuilds
        /// the list.
        /// </summary>
        private void btnDeleteCol_Click(object sender, EventArgs e)
        {
            if (lswColumns.SelectedItems.Count > 0)
            {
                if (System.Windows.Forms.MessageBox.Show(ResStrings.QUESTION_DELETEHISTORIANCOLUMN, App.Resources.GetString("MESSAGE_CAPTION_DELETE"),
                                    System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    // The object is removed by the reference stored in the row's Tag, not by row
                    // index.
                    m_dt.HistorianMetacolumns.Remove(lswColumns.SelectedItems[0].Tag as HistorianMC);
                    FillColumns();
                }
            }
        }

        /// <summary>
        /// Opens the metacolumn dialog on the selected object itself.
        /// </summary>
        private void btnModifyCol_Click(object sender, EventArgs e)
        {
            if (lswColumns.SelectedItems.Count > 0)
            {
                int i = lswColumns.SelectedIndices[0];
                UIMetacolumnProperties dlg = new UIMetacolumnProperties(lswColumns.SelectedItems[0].Tag as HistorianMC, m_dt.ComunicationTask.Tasks);
                // The result is ignored and the list is rebuilt anyway, so whatever the dialog
                // changed on the passed object is shown, and column names and the estimate are
                // refreshed.
                dlg.ShowDialog();

                FillColumns();
            }
        }

        /// <summary>
        /// Moves the selected metacolumn one place earlier in HistorianMetacolumns, which changes
        /// its column order in the table.
        /// </summary>
        private void btnUpCol_Click(object sender, EventArgs e)
        {
            if (lswColumns.SelectedItems.Count > 0)
            {
                // The first row cannot move up; the list is still rebuilt.
                if (lswColumns.SelectedIndices[0] > 0)
                {
                    int i = lswColumns.SelectedIndices[0];
                    // Uses the row index as the collection index, which holds because FillColumns
                    // adds one row per metacolumn. For example, index 2 is removed and inserted
                    // again at 1.
                    HistorianMC mc = m_dt.HistorianMetacolumns[i];
                    m_dt.HistorianMetacolumns.Remove(mc);
                    i--;
                    m_dt.HistorianMetacolumns.Insert(i, mc);
                }

                FillColumns();
            }
        }

        /// <summary>
        /// Moves the selected metacolumn one place later; the last row is not moved. For example,
        /// index 1 is removed and inserted at 2.
        /// </summary>
        private void btnDWCol_Click(object sender, EventArgs e)
        {
            if (lswColumns.SelectedItems.Count > 0)
            {
                if (lswColumns.SelectedIndices[0] < lswColumns.Items.Count - 1)
                {
                    int i = lswColumns.SelectedIndices[0];
                    HistorianMC mc = m_dt.HistorianMetacolumns[i];
                    m_dt.HistorianMetacolumns.Remove(mc);
                    i++;
                    m_dt.HistorianMetacolumns.Insert(i, mc);
                }

                FillColumns();
            }
        }

        #region * Tasks Editing

        /// <summary>
        /// Edits a fresh HistorianTask with the shared channel list and appends the dialog's Task
        /// on OK; the list is rebuilt in either case.
        /// </summary>
        private void btnAddTask_Click(object sender, EventArgs e)
        {
            UITaskProperties dlg = new UITaskProperties(new HistorianTask(), m_channels);
            if (dlg.ShowDialog() == DialogResult.OK)
            {
                m_dt.ComunicationTask.Tasks.Add(dlg.Task);
            }

            FillTasks();
        }

        private void btnDeleteTask_Click(object sender, EventArgs e)
        {
            if (lswTasks.SelectedItems.Count > 0)
            {
                if (System.Windows.Forms.MessageBox.Show(ResStrings.QUESTION_DELETEHISTORIANTASK, App.Resources.GetString("MESSAGE_CAPTION_DELETE"),
                                    System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    m_dt.ComunicationTask.Tasks.Remove(lswTasks.SelectedItems[0].Tag as HistorianTask);
                    FillTasks();
                }
            }
        }

        /// <summary>
        /// On OK, the task at the selected row index is replaced with dlg.Task, so this depends on
        /// row indexes matching Tasks indexes.
        /// </summary>
        private void btnModifyTask_Click(object sender, EventArgs e)
        {
            if (lswTasks.SelectedItems.Count > 0)
            {
                int i = lswTasks.SelectedIndices[0];
                UITaskProperties dlg = new UITaskProperties(lswTasks.SelectedItems[0].Tag as HistorianTask, m_channels);
                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    m_dt.ComunicationTask.Tasks[i] = dlg.Task;
                }
                FillTasks();
            }
        }

        /// <summary>
        /// Moves the selected task one place earlier; like the other moves, it uses the row index
        /// as the Tasks index.
        /// </summary>
        private void btnTaskUp_Click(object sender, EventArgs e)
        {
            if (lswTasks.SelectedItems.Count > 0)
            {
                if (lswTasks.SelectedIndices[0] > 0)
                {
                    int i = lswTasks.SelectedIndices[0];
                    HistorianTask mc = m_dt.ComunicationTask.Tasks[i];
                    m_dt.ComunicationTask.Tasks.Remove(mc);
                    i--;
                    m_dt.ComunicationTask.Tasks.Insert(i, mc);
                }

                FillTasks();
            }
        }

        /// <summary>
        /// Moves the selected task one place later when it is not on the last row.
        /// </summary>
        private void btnTaskDown_Click(object sender, EventArgs e)
        {
            if (lswTasks.SelectedItems.Count > 0)
            {
                if (lswTasks.SelectedIndices[0] < lswTasks.Items.Count - 1)
                {
                    int i = lswTasks.SelectedIndices[0];
                    HistorianTask mc = m_dt.ComunicationTask.Tasks[i];
                    m_dt.ComunicationTask.Tasks.Remove(mc);
                    i++;
                    m_dt.ComunicationTask.Tasks.Insert(i, mc);
                }

                FillTasks();
            }
        }
        #endregion


        #region * CHANNELS

        /// <summary>
        /// Creates a serial channel with a default name, edits it in UIChannel along with the
        /// current list, and appends it only on OK.
        /// </summary>
        private void btnAddSerialChannel_Click(object sender, EventArgs e)
        {
            SerialChannelConfiguration c = new SerialChannelConfiguration();
            // The default name uses the current count. For example, with two channels it is
            // "CH2_Scada".
            c.Name = string.Format("CH{0}_Scada",m_channels.Count);
            UIChannel dlg = new UIChannel(c, m_channels);

            if (dlg.ShowDialog() == DialogResult.OK)
            {
                m_channels.Add(c);
                FillChannels();
            }
        }

        /// <summary>
        /// Same flow as the serial case, for a TCP channel.
        /// </summary>
        private void btnAddTCPChannel_Click(object sender, EventArgs e)
        {
            TCPChannelConfiguration c = new TCPChannelConfiguration();
            c.Name = string.Format("CH{0}_Scada", m_channels.Count);
            UIChannel dlg = new UIChannel(c, m_channels);
            if (dlg.ShowDialog() == DialogResult.OK)
            {
                m_channels.Add(c);
                FillChannels();
            }
        }

        /// <summary>
        /// Asks for confirmation, showing the channel's name, then removes that channel object from
        /// the shared list.
        /// </summary>
        private void btnDeleteChannel_Click(object sender, EventArgs e)
        {
            if (lswChannels.SelectedItems.Count > 0)
            {
                ChannelConfiguration ch = lswChannels.SelectedItems[0].Tag as ChannelConfiguration;
                if (System.Windows.Forms.MessageBox.Show(string.Format(ResStrings.QUESTION_DELETECHANNEL,ch.Name), App.Resources.GetString("MESSAGE_CAPTION_DELETE"),
                                     System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    m_channels.Remove(ch);
                    FillChannels();
                }
            }
        }

        /// <summary>
        /// Edits the selected channel object in UIChannel and rebuilds the list whatever the dialog
        /// returns.
        /// </summary>
        private void btnModifyChannel_Click(object sender, EventArgs e)
        {
            if (lswChannels.SelectedItems.Count > 0)
            {
                UIChannel dlg = new UIChannel(lswChannels.SelectedItems[0].Tag as ChannelConfiguration, m_channels);
                dlg.ShowDialog();
                FillChannels();
            }
        }

        /// <summary>
        /// Moves the selected channel one place earlier in the shared list; row index 0 is left in
        /// place.
        /// </summary>
        private void btnUpChannel_Click(object sender, EventArgs e)
        {
            if (lswChannels.SelectedItems.Count > 0)
            {
                if (lswChannels.SelectedIndices[0] > 0)
                {
                    int i = lswChannels.SelectedIndices[0];
                    ChannelConfiguration mc = m_channels[i];
                    m_channels.Remove(mc);
                    i--;
                    m_channels.Insert(i, mc);
                }

                FillChannels();
            }
        }

        /// <summary>
        /// Moves the selected channel one place later; the last row is left in place.
        /// </summary>
        private void btnDownChannel_Click(object sender, EventArgs e)
        {
            if (lswChannels.SelectedItems.Count > 0)
            {
                if (lswChannels.SelectedIndices[0] < lswChannels.Items.Count - 1)
                {
                    int i = lswChannels.SelectedIndices[0];
                    ChannelConfiguration mc = m_channels[i];
                    m_channels.Remove(mc);
                    i++;
                    m_channels.Insert(i, mc);
                }

                FillChannels();
            }
        }


        #endregion

        /// <summary>
        /// Closes the dialog without writing the scalar settings; metacolumn, task and channel
        /// edits made through the list buttons stay in the table and channel list.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = System.Windows.Forms.DialogResult.Cancel;
        }

        #endregion

       
    }
}
