/*
 * Shows a dialog that edits a copy of a trend's settings (description, sample time, cache mode and
 * cache size) and of its per-column tracks, then sends the result to RuntimeHelper.UIEngine.
 * LoadTrend clones the trend and fills the lists and combo boxes. The window switches between a
 * trend grid and a track grid; applying a track writes the chosen variable, name, value filter and
 * flags onto the cloned column and marks it changed. Applying the trend runs a chain of prompts on
 * one shared MessageBox: confirm, validate the description, ask the delete question, call
 * BeginModifyTrend, then report the outcome and close. Each step attaches its Closed handler just
 * before showing the box and detaches it on entry, so the next close reaches only the current
 * step. ComboItem pairs an int value with display text for the combo boxes.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Media;
using System.Windows.Media.Animation;
using SelriVo.Runtime.Resources;
using System.Collections.Generic;
using SelriVo.Runtime.Converters;
using System.Windows.Controls.Primitives;
using SelriVo.Runtime.Services;

namespace SelriVo.Runtime.Controls.Charts
{
	public partial class TrendProperties : ChildWindow
	{
        /// <summary>
        /// Set to true once the user confirms the trend change; internal so the code that opened
        /// the dialog can read it.
        /// </summary>
        internal bool Modified;
        /// <summary>
        /// Clone made in LoadTrend; all edits land here rather than on the caller's TrendItem.
        /// </summary>
        private TrendItem m_currentTrend;
        /// <summary>
        /// Column picked by a track modify button; it is null until one is picked, and SetTrackMode
        /// and btnTrackApply_Click both dereference it.
        /// </summary>
        private TrendColumn CurrentColumn;
        /// <summary>
        /// One instance serves every prompt, which is why each step swaps its Closed handler in and
        /// out.
        /// </summary>
        private MessageBox m_MessageBox;

        private void Init()
        {
            //Load the resource dictionary for the correct themes, if a theme is used
            ResourceDictionary resourceDictionary = new ResourceDictionary();
            // The theme dictionary is merged before the style lookup below so that the
            // DialogWindowStyle key can be resolved from it.
            resourceDictionary.Source = new Uri("/SelriVo.Runtime;Component/Controls/DialogTheme.xaml", UriKind.Relative);
            this.Resources.MergedDictionaries.Add(resourceDictionary);
            this.Style = (Style)this.Resources["DialogWindowStyle"];
            m_MessageBox = new MessageBox();

            btnTrendApply.Click += new RoutedEventHandler(btnTrendApply_Click);
            btnTrendExit.Click += new RoutedEventHandler(btnTrendExit_Click);
            btnTrackApply.Click += new RoutedEventHandler(btnTrackApply_Click);
            btnTrackExit.Click += new RoutedEventHandler(btnTrackExit_Click);
            this.chkForceDigital.Checked += new RoutedEventHandler(chkForceDigital_Checked);
            // Both states share one handler, so the value filter's enabled state follows every
            // toggle.
            this.chkForceDigital.Unchecked += new RoutedEventHandler(chkForceDigital_Checked);
            this.lstVariables.SelectionChanged += new SelectionChangedEventHandler(lstVariables_SelectionChanged);

            SetTrendMode();
        }

        void chkForceDigital_Checked(object sender, RoutedEventArgs e)
        {
            // The ! applies to the bool? first, so a null check state becomes null and then false;
            // checked gives a disabled filter, unchecked an enabled one.
            this.txtTrackValueFilter.IsEnabled = !this.chkForceDigital.IsChecked ?? false;
        }

        void lstVariables_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // IsDigital 1 forces digital mode, 2 leaves the choice to the user, and any other
            // value clears and disables the track fields; a null or non-OPCNetElement selection
            // changes nothing.
            var element = this.lstVariables.SelectedItem as OPCNetElement;
            if (element != null)
            {
                if (element.IsDigital == 1)
                {
                    this.chkForceDigital.IsChecked = true;
                    this.chkForceDigital.IsEnabled = false;
                    this.txtTrackValueFilter.IsEnabled = false;
                    this.txtTrackName.Text = element.Description;
                    this.chkTrigger.IsEnabled = true;
                }
                else if (element.IsDigital == 2)
                {
                    this.chkForceDigital.IsChecked = false;
                    this.chkForceDigital.IsEnabled = true;
                    this.txtTrackValueFilter.IsEnabled = true;
                    this.txtTrackName.Text = element.Description;
                    this.chkTrigger.IsEnabled = true;
                }
                else
                {
                    this.txtTrackName.Text = "";
                    this.txtTrackValueFilter.Text = "0.0";
                    this.chkForceDigital.IsChecked = false;
                    this.chkForceDigital.IsEnabled = false;
                    this.txtTrackValueFilter.IsEnabled = false;
                    this.chkTrigger.IsEnabled = false;
                }
            }
        }

        void btnTrendApply_Click(object sender, RoutedEventArgs e)
        {
            // Attached before showing, so the answer is handled in m_MessageBoxModifyTrend_Closed.
            m_MessageBox.Closed += new EventHandler(m_MessageBoxModifyTrend_Closed);
            m_MessageBox.ShowDialog(Strings.QUESTION_MODIFYTREND, Strings.CAPTION_TREND, SelriVo.Runtime.MessageBox.MessageBoxButtons.YesNo, MessageBox.MessageBoxIcons.Question);
        }

        void m_MessageBoxModifyTrend_Closed(object sender, EventArgs e)
        {
            // Removing a freshly created delegate works because delegates compare equal on target
            // and method.
            m_MessageBox.Closed -= new EventHandler(m_MessageBoxModifyTrend_Closed);
            // The description must be non-empty and contain no '<' or '>'; it is checked and
            // copied to the clone before the Yes/No answer is read, and a bad one shows an error
            // with no Closed handler attached, leaving the dialog open.
            if (this.txtTrendDecription.Text != "" && !this.txtTrendDecription.Text.Contains("<") && !this.txtTrendDecription.Text.Contains(">"))
                m_currentTrend.Description = this.txtTrendDecription.Text;
            else
            {
                m_MessageBox.ShowDialog(Strings.ERROR_BADTRENDNAME, Strings.CAPTION_TREND, SelriVo.Runtime.MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Error);
                return;
            }
            // DialogResult is a bool?; null counts as No.
            if ((m_MessageBox.DialogResult ?? false) == true)
            {
                m_currentTrend.CacheMode = this.cmbCacheMode.SelectedIndex;
                // LoadTrend sets SelectedIndex to 0 on both combos, so a ComboItem is normally
                // selected here.
                m_currentTrend.SampleTime = (this.cmbSampleTime.SelectedItem as ComboItem).Value;
                m_currentTrend.CacheSize = (this.cmbCacheSize.SelectedItem as ComboItem).Value;
                this.Modified = true;

                // The answer to this second question becomes needDelete in
                // m_MessageBoxDeleteTrend_Closed.
                m_MessageBox.Closed += new EventHandler(m_MessageBoxDeleteTrend_Closed);
                m_MessageBox.ShowDialog(Strings.QUESTION_MODIFYTRENDDELETE, Strings.CAPTION_TREND, SelriVo.Runtime.MessageBox.MessageBoxButtons.YesNo, MessageBox.MessageBoxIcons.Question);
            }
        }

        void m_MessageBoxDeleteTrend_Closed(object sender, EventArgs e)
        {
            m_MessageBox.Closed -= new EventHandler(m_MessageBoxDeleteTrend_Closed);
            // Subscribed before BeginModifyTrend is called so the completion event cannot be
            // missed.
            RuntimeHelper.UIEngine.ModifyTrendCompleted += new UIEngine.ModifyTrendCompletedDelegate(UIEngine_ModifyTrendCompleted);
            
            bool needDelete;
            if ((m_MessageBox.DialogResult ?? false) == true)
                needDelete = true;
            else
                needDelete = false;

            // Parallel arrays: index i in each describes Columns[i]; every column is sent, and
            // changed[i] marks the ones edited through track mode.
            double[] valueFilter = new double[m_currentTrend.Columns.Count];
            string[] itemId = new string[m_currentTrend.Columns.Count];
            bool[] changed = new bool[m_currentTrend.Columns.Count];
            bool[] isDigital = new bool[m_currentTrend.Columns.Count];
            bool[] isTrigger = new bool[m_currentTrend.Columns.Count];
            for (int i = 0; i < m_currentTrend.Columns.Count; i++)
            {
                valueFilter[i] = m_currentTrend.Columns[i].ValueFilter;
                itemId[i] = m_currentTrend.Columns[i].ItemID;
                changed[i] = m_currentTrend.Columns[i].IsChanged;
                isDigital[i] = m_currentTrend.Columns[i].IsDigital;
                isTrigger[i] = m_currentTrend.Columns[i].IsTrigger;
            }

            RuntimeHelper.UIEngine.BeginModifyTrend(m_currentTrend.Name, m_currentTrend.SampleTime, m_currentTrend.Description,
                m_currentTrend.CacheSize, m_currentTrend.CacheMode, needDelete, changed,
                itemId, valueFilter, isDigital, isTrigger);
        }

        void UIEngine_ModifyTrendCompleted(object sender, UIEngine.ModifyTrendCompletedEventArgs e)
        {
            // Detached on arrival so a later modification from another dialog does not call back
            // into this one.
            RuntimeHelper.UIEngine.ModifyTrendCompleted -= new UIEngine.ModifyTrendCompletedDelegate(UIEngine_ModifyTrendCompleted);
            // The close handler is attached before either message, so success and failure both end
            // by closing the window.
            m_MessageBox.Closed += new EventHandler(m_MessageBoxModifyCompleted_Closed);
            if (e.Success)
                m_MessageBox.ShowDialog(Strings.MESSAGE_TRENDMODIFIED, Strings.CAPTION_TREND, SelriVo.Runtime.MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Info);
            else
                m_MessageBox.ShowDialog(Strings.ERROR_TRENDMODIFIED, Strings.CAPTION_TREND, SelriVo.Runtime.MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Error);
        }

        void m_MessageBoxModifyCompleted_Closed(object sender, EventArgs e)
        {
            m_MessageBox.Closed -= new EventHandler(m_MessageBoxModifyCompleted_Closed);
            this.Close();
        }

        private void btnTrackModify_Click(object sender, RoutedEventArgs e)
        {
            // The clicked button's Tag carries the column it edits.
            CurrentColumn = (sender as ImageButton).Tag as TrendColumn;
            SetTrackMode();
        }

        private void SetTrendMode()
        {
            this.btnTrendApply.Visibility = Visibility.Visible;
            this.btnTrendExit.Visibility = Visibility.Visible;
            this.btnTrackApply.Visibility = Visibility.Collapsed;
            this.btnTrackExit.Visibility = Visibility.Collapsed;
            this.grdTrend.Visibility = Visibility.Visible;
            this.grdTrack.Visibility = Visibility.Collapsed;
        }

        private void SetTrackMode()
        {
            this.btnTrendApply.Visibility = Visibility.Collapsed;
            this.btnTrendExit.Visibility = Visibility.Collapsed;
            this.btnTrackApply.Visibility = Visibility.Visible;
            this.btnTrackExit.Visibility = Visibility.Visible;
            this.grdTrend.Visibility = Visibility.Collapsed;
            this.grdTrack.Visibility = Visibility.Visible;
            // Cleared first so a previous column's match cannot remain selected; the search below
            // then matches ItemID and Description case-insensitively, and columns with an empty
            // ItemID skip the search.
            this.lstVariables.SelectedItem = null;

            if (CurrentColumn.ItemID != "")
            {
                foreach (OPCNetElement element in lstVariables.ItemsSource)
                {
                    if (element.ItemID.ToLower() == CurrentColumn.ItemID.ToLower() &&
                        element.Description.ToLower() == CurrentColumn.Description.ToLower())
                    {
                        this.lstVariables.SelectedItem = element;
                        break;
                    }
                }
            }

            // With no match the first variable is selected.
            if (this.lstVariables.SelectedItem == null)
                this.lstVariables.SelectedIndex = 0;
            
            // Assigned after the selection because changing SelectedItem runs
            // lstVariables_SelectionChanged, which overwrites the name and digital check; these
            // lines restore the column's stored values while keeping the enabled states that
            // handler set.
            this.chkForceDigital.IsChecked = CurrentColumn.IsDigital;
            this.txtTrackName.Text = CurrentColumn.Description;
            // Invariant culture matches the Double.Parse in btnTrackApply_Click, so for example
            // 0.5 is written and read as "0.5" regardless of locale.
            this.txtTrackValueFilter.Text = CurrentColumn.ValueFilter.ToString(System.Globalization.NumberFormatInfo.InvariantInfo);
            this.chkTrigger.IsChecked = CurrentColumn.IsTrigger;
        }

        void btnTrendExit_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        void btnTrackApply_Click(object sender, RoutedEventArgs e)
        {
            // A missing variable selection (null reference) or an unparsable filter lands in the
            // catch, which keeps track mode open; ItemID and Description may already be written by
            // then, but IsChanged is not set.
            try
            {
                this.btnTrendApply.IsEnabled = true;
                this.btnTrendApply.Opacity = 1;
                CurrentColumn.ItemID = (this.lstVariables.SelectedItem as OPCNetElement).ItemID;
                CurrentColumn.Description = (this.lstVariables.SelectedItem as OPCNetElement).Description;
                CurrentColumn.ValueFilter = Double.Parse(this.txtTrackValueFilter.Text, System.Globalization.NumberFormatInfo.InvariantInfo);
                CurrentColumn.IsDigital = this.chkForceDigital.IsChecked ?? false;
                CurrentColumn.IsTrigger = this.chkTrigger.IsChecked ?? false;
                SetTrendMode();
                // Set last, so only a column whose fields were all accepted is flagged for
                // BeginModifyTrend.
                CurrentColumn.IsChanged = true;
            }
            catch
            {
                MessageBox.Show(Strings.ERROR_TRACKCGF, "SelriVo", SelriVo.Runtime.MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Error);
            }
        }

        void btnTrackExit_Click(object sender, RoutedEventArgs e)
        {
            // Leaves track mode without touching CurrentColumn, discarding the track edits.
            this.grdTrend.Visibility = Visibility.Visible;
            this.grdTrack.Visibility = Visibility.Collapsed;
            SetTrendMode();
        }

		/// <summary>
		/// Combo items are appended and the cache mode handler is attached without clearing
		/// anything first, so this is meant to run once per dialog, after construction.
		/// </summary>
		public void LoadTrend(List<OPCNetElement> elements, TrendItem trend)
        {
            m_currentTrend = trend.Clone() as TrendItem;
            foreach (TrendColumn column in m_currentTrend.Columns)
            {
                // Unbound columns show "-" in the track list.
                if (column.ItemID == "")
                    column.Description = "-";
                // Each column gets the original trend's Modify flag, which also gates the
                // trend-level controls below.
                column.IsModify = trend.Modify;
            }

            this.cmbCacheMode.IsEnabled = m_currentTrend.Modify;
            this.cmbSampleTime.IsEnabled = m_currentTrend.Modify;
            this.cmbCacheSize.IsEnabled = m_currentTrend.Modify;
            this.txtTrendDecription.IsReadOnly = !m_currentTrend.Modify;
            if (m_currentTrend.Modify)
            {
                this.btnTrendApply.Visibility = Visibility.Visible;
            }
            else
            {
                this.btnTrendApply.Visibility = Visibility.Collapsed;
            }

            this.lstTracks.ItemsSource = m_currentTrend.Columns;
            this.lstVariables.ItemsSource = elements;

            this.lstTracks.SelectedIndex = 0;
            this.Title = m_currentTrend.Description;
            this.txtTrendDecription.Text = m_currentTrend.Description;

            // Attached before the cache mode index is set further down, so the cache size label is
            // set for the initial mode.
            this.cmbCacheMode.SelectionChanged += new SelectionChangedEventHandler(cmbCacheMode_SelectionChanged);
            ComboItem item;
            int i = 5;
            // up to 60 seconds (5 seconds step)
            while (i < 60)
            {
                // Values are milliseconds: 5 to 55 seconds in 5 second steps gives 11 items, for
                // example 15 sec is 15000.
                item = new ComboItem() { Value = i * 1000, Description = string.Format("{0} sec", i) };
                this.cmbSampleTime.Items.Add(item);
                i += 5;
            }
            // up to 10 minutes (1 minute step)
            i = 1;
            while (i < 10)
            {
                // 1 to 9 minutes, for example 2 min is 2 * 60 * 1000 = 120000.
                item = new ComboItem(){ Value = i * 60 * 1000, Description = string.Format("{0} min", i) };
                this.cmbSampleTime.Items.Add(item);
                i += 1;
            }
            // up to 60 minutes (5 minutes step)
            i = 10;
            while (i < 60)
            {
                // 10 to 55 minutes in 5 minute steps, 10 items.
                item = new ComboItem(){ Value = i * 60 * 1000, Description = string.Format("{0} min", i) };
                this.cmbSampleTime.Items.Add(item);
                i += 5;
            }
            // up to 24 h (1 hours step)
            i = 1;
            while (i < 24)
            {
                // 1 to 23 hours; the largest, 23 h, is 82800000 ms and still fits in an int.
                item = new ComboItem(){ Value = i * 60 * 60 * 1000, Description = string.Format("{0} h", i) };
                this.cmbSampleTime.Items.Add(item);
                i += 1;
            }
            // Falls back to the first item (5 sec) when the stored SampleTime matches no entry,
            // for example 90000 ms.
            this.cmbSampleTime.SelectedIndex = 0;
            foreach (ComboItem obj in this.cmbSampleTime.Items)
            {
                if (obj.Value == m_currentTrend.SampleTime)
                {
                    this.cmbSampleTime.SelectedItem = obj;
                    break;
                }
            }

            this.cmbCacheMode.Items.Add(Strings.STRING_CACHEMODENONE);
            this.cmbCacheMode.Items.Add(Strings.STRING_CACHEMODEAVERAGE);
            this.cmbCacheMode.Items.Add(Strings.STRING_CACHEMODEAVERAGEN);
            // The stored CacheMode is used directly as the index into these three entries and is
            // read back from SelectedIndex on apply.
            this.cmbCacheMode.SelectedIndex = m_currentTrend.CacheMode;

            i = 1;
            // up to 48 samples (1 sample step)
            while (i < 48)
            {
                // Cache sizes 1 to 47 in steps of 1, then 50 to 190 in steps of 10, 62 items in
                // all.
                item = new ComboItem() { Value = i, Description = string.Format("{0}", i) };
                this.cmbCacheSize.Items.Add(item);
                i += 1;
            }
            // up to 200 samples (10 samples step)
            i = 50;
            while (i < 200)
            {
                item = new ComboItem() { Value = i, Description = string.Format("{0}", i) };
                this.cmbCacheSize.Items.Add(item);
                i += 10;
            }
            // An unmatched stored CacheSize, for example 45 when only 40 and 50 exist above 47,
            // leaves size 1 selected.
            this.cmbCacheSize.SelectedIndex = 0;
            foreach (ComboItem obj in this.cmbCacheSize.Items)
            {
                if (obj.Value == m_currentTrend.CacheSize)
                {
                    this.cmbCacheSize.SelectedItem = obj;
                    break;
                }
            }
        }

        void cmbCacheMode_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Index 0 is the first cache mode added in LoadTrend; every other mode uses the second
            // label.
            if (this.cmbCacheMode.SelectedIndex == 0)
                lblCacheSize.Text = Strings.STRING_CACHESIZELABEL0;
            else
                lblCacheSize.Text = Strings.STRING_CACHESIZELABEL1;
        }

        public TrendProperties()
		{
			this.InitializeComponent();
            // Init needs the named controls, so it runs after InitializeComponent.
            this.Init();
		}
	}

    /// <summary>
    /// Item shown in the sample time and cache size combos; Value holds milliseconds for sample
    /// times and a sample count for cache sizes, and Description is the visible text.
    /// </summary>
    public class ComboItem
    {
        public ComboItem() { }

        private int _value;
        public int Value
        {
            get { return _value; }
            set { _value = value; }
        }

        private string _description;

        public string Description
        {
            get { return _description; }
            set { _description = value; }
        }
    }
}
