/*
 * Shows and edits eight daily time bands, each a start and a stop hour:minute, kept in one OPC
 * byte-array item named after the scheduler icon's tag group. Init builds the hour and minute
 * boxes and chains them together, then BeginUpdate creates an OPC group whose completion and
 * data-change callbacks fill the boxes and record the data quality. m_modifymode and m_DataQuality
 * are shared between those callbacks and SetToModifyMode, which decides which buttons are visible.
 * Modify asks the icon to authorize the user first, Confirm validates the boxes and writes a
 * 32-byte buffer, and Exit removes the OPC group before closing the dialog with DialogResult true.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;
using SelriVo.Runtime;
using SelriVo.IO.OPCNet;
using SelriVo.Runtime.Controls;

namespace SelriVo.Icons.Dialogs
{
    public partial class SchedulerDailyDialog : Window
    {
		/// <summary>
		/// Errors from the last validation pass; it is cleared and refilled by each
		/// CheckAndSaveData call and handed to errorsWindow.
		/// </summary>
		private List<DialogError>      m_errors;      
		/// <summary>
		/// 32 boxes, four per band in the order start hour, start minute, stop hour, stop minute,
		/// so band b uses indexes 4b to 4b+3.
		/// </summary>
		private List<LinkedNumericTextBox> m_textboxes; 

		/// <summary>
		/// The "[Program]" item resolved once the group exists; it stays null until then, and
		/// OnDataChanged ignores updates while it is null.
		/// </summary>
		private OPCItem				  m_itemProgram;
		private bool                  m_modifymode;
		private Quality               m_DataQuality;

        private Scheduler m_icon;

		/// <summary>
		/// Prefix of the icon's bound item ID, up to but not including the first '['.
		/// </summary>
		private string                m_tagGroup;
		private OPCGroup              m_OPCGroup;

        /// <summary>
        /// Runs only InitializeComponent, so no boxes are built and no OPC group is created with
        /// this constructor.
        /// </summary>
        public SchedulerDailyDialog()
        {
            InitializeComponent();
        }

        public SchedulerDailyDialog(Scheduler icon)
        {
			// Set before Init because Init and BeginUpdate read the icon's description and
			// binding.
			m_icon = icon;
            InitializeComponent();
			Init();
        }

		private void Init()
		{
			ResourceDictionary categoryResources = new ResourceDictionary();
			// The theme dictionary is merged before the style lookup below, since
			// "DialogWindowStyle" is resolved from it.
			categoryResources.Source = new Uri("/SelriVo.Icons;Component/Dialogs/DialogTheme.xaml", UriKind.Relative);   
			Resources.MergedDictionaries.Add(categoryResources);
			this.Style = (Style)Resources["DialogWindowStyle"];

			m_errors       = new List<DialogError>();

		
			btnModify.Text     = Strings.STRING_MODIFY;
			btnConfirm.Text    = Strings.STRING_CONFIRM;
			btnCancel.Text     = Strings.STRING_CANCEL;
			btnExit.Text       = Strings.STRING_EXIT;

			int height = 20;
			int width  = 20;

			m_textboxes = new List<LinkedNumericTextBox>();
			
			LinkedNumericTextBox numu, numc;
			TextBlock ltxt;
			Border  border;
			StackPanel innerpan;
			StackPanel pan = null;

			// Each pass adds one hour:minute pair; pairs 0 to 7 (bands 1 to 4) go into Fas14 and
			// pairs 8 to 15 (bands 5 to 8) into Fas58.
			for (int i=0 ; i<16  ; i++)
			{
				if (i<8)
				{
                    pan = Fas14;
				}
				else
				{
                    pan = Fas58;
				}

				border = new Border();
				innerpan = new StackPanel();
				innerpan.Width = 54;
				innerpan.Orientation = System.Windows.Controls.Orientation.Horizontal;
                innerpan.Margin = new Thickness(5,1,5,0);
				border.Width = 54;
				border.Child = innerpan;


				numc = new LinkedNumericTextBox();
				numc.Width     = width;
				numc.Height    = height;
				// Hour box accepts 0 to 23 and minute box 0 to 59, matching the limits checked
				// again in FillProgram and CheckAndSaveData.
				numc.MinValue  = 0;
				numc.MaxValue  = 23;
				numc.Text      = "00";
				numc.BorderThickness = new Thickness(0);
				numc.BorderBrush = null;
				numc.VerticalAlignment = System.Windows.VerticalAlignment.Center;
				numc.MaxLength = 2;
				numc.TextAlignment = TextAlignment.Right;
				numc.Background = null;
				innerpan.Children.Add(numc);

				ltxt = new TextBlock();
				ltxt.VerticalAlignment = System.Windows.VerticalAlignment.Top; 
				ltxt.Text = ":";
				ltxt.Width = 3;
                ltxt.Margin = new Thickness(0, 0, 0, 0);
				innerpan.Children.Add(ltxt);

				numu = new LinkedNumericTextBox();
				numu.Width     = width;
				numu.Height    = height;
				numu.Text      = "00";
				numu.MinValue  = 0;
				numu.MaxValue  = 59;
				numu.BorderThickness = new Thickness(0);
				numu.BorderBrush = null;
				numu.VerticalAlignment = System.Windows.VerticalAlignment.Center;
				numu.Margin = new Thickness(0);
				numu.MaxLength = 2;
				numu.TextAlignment = TextAlignment.Left;
				numu.Background = null;
				innerpan.Children.Add(numu);

				pan.Children.Add(border);

				m_textboxes.Add(numc);
				m_textboxes.Add(numu);
			}

			// Links the boxes into one chain in list order: every box gets the next as
			// RightTextBox and the previous as LeftTextBox, except that the first has no left
			// neighbour and the last no right neighbour.
			for (int k=0 ; k<m_textboxes.Count ; k++)
			{
				if (k < m_textboxes.Count-1)
                {
                    m_textboxes[k].RightTextBox = m_textboxes[k+1];
                }
                
                if (k >= 1)
                {
                    m_textboxes[k].LeftTextBox = m_textboxes[k-1];
                }
			}

			progresspanel.ProgressMessage = Strings.MESSAGE_PREPARINGREADINGDATA;
			progresspanel.Start();
			
			// Falls back to the generic scheduler caption when the icon has an empty description.
			if (m_icon.Description != "")
				Title = m_icon.Description;
			else
				Title = Strings.STRING_SCHEDULER;

			this.tabProgram.Header = Strings.STRING_BANDS;

			// Starts read-only; the progress panel keeps running until OnDataChanged receives
			// data.
			SetToModifyMode(false);
			BeginUpdate();
		}

		/// <summary>
		/// Toggles all boxes between editable and read-only and swaps the button sets; outside
		/// modify mode, Modify is shown only when m_DataQuality is Good.
		/// </summary>
		private void SetToModifyMode(bool state)
		{
            foreach (LinkedNumericTextBox l in m_textboxes)
            {
                l.Focusable = state;
                l.IsReadOnly = !state;
                l.IsHitTestVisible = state;
            }
            m_modifymode = state;

            if (state)
            {
                btnConfirm.Visibility = Visibility.Visible;
                btnCancel.Visibility = Visibility.Visible;

                btnExit.Visibility = Visibility.Collapsed;
                btnModify.Visibility = Visibility.Collapsed;
            }
            else
            {
                btnConfirm.Visibility = Visibility.Collapsed;
                btnCancel.Visibility = Visibility.Collapsed;

                btnExit.Visibility = Visibility.Visible;

                if (m_DataQuality == Quality.Good)
                {
                    btnModify.Visibility = Visibility.Visible;
                }
                else
                {
                    btnModify.Visibility = Visibility.Collapsed;
                }
            }
		}

		#region "OPC functionsandcallbacks"

		private void BeginUpdate()
		{
            // Example: a bound item ID "Sched1[IsOn]" gives the tag group "Sched1" and the item
            // "Sched1[Program]". Without an SEBinding or a '[' in the ID, no group is created.
            SEBinding bi = m_icon.GetBindingExpression(Scheduler.IsOnProperty).ParentBinding as SEBinding;
            if (bi != null && bi.ItemID.Contains("["))
            {
                m_tagGroup = bi.ItemID.Substring(0, bi.ItemID.IndexOf("["));
                m_OPCGroup = new OPCGroup();

                m_OPCGroup.UpdateRate = 2000;

                OPCItem ob;
                List<OPCItem> items = new List<OPCItem>();
                ob = new OPCItem(m_tagGroup + "[Program]");
                ob.RequestedDataType = OPCNetTypeCode.ByteArray;
                items.Add(ob);

                // Both handlers are attached before Create so the completion and first data events
                // are not missed.
                m_OPCGroup.DataChanged += new OPCGroup.DataChangedDelegate(OnDataChanged);
                m_OPCGroup.CreateGroupCompleted += new OPCGroup.CreateGroupCompletedDelegate(OnCreateGroupCompleted);
                m_OPCGroup.AddItems(items);
                m_OPCGroup.Create("");
            }
		}

		/// <summary>
		/// While the user is editing (m_modifymode) updates are dropped so typed values are not
		/// overwritten; otherwise the item's state picks one of three branches.
		/// </summary>
		private void OnDataChanged(object sender, OPCGroup.DataChangedEventArgs e)
		{
			if (m_modifymode || m_itemProgram == null)  
			{
				return;
			}
			else if (m_itemProgram.ItemCreated    && RuntimeHelper.QualityIsWaitingForInitialData(m_itemProgram.Quality))
			{
				progresspanel.ProgressMessage = Strings.MESSAGE_READINGDATA;
			}
			else if (!m_itemProgram.ItemCreated   || RuntimeHelper.QualityIsGood(m_itemProgram.Quality))
			{
				// Only a created item has a value to unpack; a missing item still ends the
				// progress display and records Good quality.
				if (m_itemProgram.ItemCreated) FillProgram((byte[])m_itemProgram.Value);
				btnModify.Visibility = Visibility.Visible;
				progresspanel.Stop();

				progresspanel.Visibility = Visibility.Collapsed;
				m_DataQuality = Quality.Good;
			}
			else if (m_itemProgram.ItemCreated   || RuntimeHelper.QualityIsBad(m_itemProgram.Quality))
			{
				progresspanel.Visibility = Visibility.Visible;
				btnModify.Visibility = Visibility.Collapsed;
				m_DataQuality = Quality.Bad;
				ShowComError();
			}
		}

		/// <summary>
		/// Buffer layout per band is 4 bytes: start minute, start hour, stop minute, stop hour.
		/// Example: bytes 30, 8, 0, 17 for band 0 show 08:30 to 17:00.
		/// </summary>
		private void FillProgram(byte[] buffer)
		{
			byte hrastart, mintstart, hrastop, mintstop;
			for (int band=0 ; band<8; band++)
			{
				// A start-minute byte of 255 ends the list; later bands keep whatever their boxes
				// already show.
				if (buffer[band*4] == 255)  break;
				hrastart  = buffer[1+band*4];
				mintstart = buffer[0+band*4];
				hrastop   = buffer[3+band*4];
				mintstop  = buffer[2+band*4];
				// Out-of-range bytes are skipped, leaving that box's previous text in place.
				if (hrastart  <= 23) m_textboxes[0+band*4].Text = hrastart.ToString("00");
				if (mintstart <= 59) m_textboxes[1+band*4].Text = mintstart.ToString("00");
				if (hrastop   <= 23) m_textboxes[2+band*4].Text = hrastop.ToString("00");
				if (mintstop  <= 59) m_textboxes[3+band*4].Text = mintstop.ToString("00");
			}
		}

		private void OnCreateGroupCompleted(object sender, OPCGroup.CreateGroupCompletedEventArgs e)
		{
			// One-shot handler: it detaches itself so a later completion does not rerun this
			// setup.
			m_OPCGroup.CreateGroupCompleted -= new OPCGroup.CreateGroupCompletedDelegate(OnCreateGroupCompleted);
			if (e.Group.GroupCreated == true)
			{
                m_itemProgram = e.Group.GetItem(m_tagGroup + "[Program]");
                if (m_itemProgram == null || !m_itemProgram.ItemCreated)
                {
                    tabProgram.IsEnabled = false;
                }
				// Refresh forces a DataChanged callback so the boxes get their initial values.
				e.Group.Refresh("",true);
			}
			else
			{
				ShowComError();
			}
		}
		#endregion

		private void BeginExit()
		{
      		// With a live group, the dialog closes only after RemoveGroupCompleted confirms
      		// removal; DataChanged is detached first so no update arrives during teardown.
      		if (m_OPCGroup != null && m_OPCGroup.GroupCreated)
            {
				m_OPCGroup.DataChanged -= new OPCGroup.DataChangedDelegate(OnDataChanged);
				m_OPCGroup.RemoveGroupCompleted += new OPCGroup.RemoveGroupCompletedDelegate(RemoveGroupCompleted);
				m_OPCGroup.Remove();
			}
            else
            {
                this.DialogResult = true;
            }            
		}

		private void RemoveGroupCompleted(object sender, OPCGroup.RemoveGroupCompletedEventArgs e)
		{
			m_OPCGroup.RemoveGroupCompleted -= new OPCGroup.RemoveGroupCompletedDelegate(RemoveGroupCompleted);
			if (e.Group.GroupCreated == false)
            {
                this.DialogResult = true;
			}
            else
            {
				// Removal failed, so the dialog stays open and shows the communication error
				// instead.
				ShowComError();
			}
		}

		private void ShowComError()
		{
            progresspanel.Visibility = Visibility.Visible;
            progresspanel.ProgressMessage = Strings.MESSAGE_COMERROR;
            progresspanel.ShowWarning();
        }

		private void btnCommand_Click(object sender, RoutedEventArgs e)
        {            
            if (sender == btnExit)
            {
                BeginExit();
            }
            else if (sender == btnCancel)
            {
                // Leaving modify mode must come before Refresh, because OnDataChanged ignores data
                // while m_modifymode is true; the refresh then reloads the device values over the
                // discarded edits.
                SetToModifyMode(false);
				m_OPCGroup.Refresh("", true);
            }
            else if (sender == btnModify)
            {
                // Modify mode is entered only through CompleteModify, called back with the login
                // result.
                m_icon.UserIsAuthorized(m_icon.SecurityWriteLevel, m_icon.Relogin, new IconBase.LoginDelegate(CompleteModify));
            }
            else if (sender == btnConfirm)
            {
                BeginWrite();
            }
        }

		private void BeginWrite()
        {
            byte[] bandsbuffer;
			// Nothing is written when validation fails; errorsWindow already lists the problems.
			if (CheckAndSaveData(out bandsbuffer))
            {
                progresspanel.ProgressMessage = Strings.MESSAGE_WRITINGDATA;
                progresspanel.Visibility = Visibility.Visible;
				progresspanel.Start();
				// Confirm and Cancel stay disabled until WriteCompleted re-enables them,
				// preventing a second write while one is pending.
				btnConfirm.IsEnabled = false;
				btnCancel.IsEnabled  = false;
                List<OPCItem> items;
                List<object> values;
                items = new List<OPCItem> ();
		        values = new List<object>();

				if (m_itemProgram.ItemCreated==true)
				{
					values.Add (bandsbuffer);
					items.Add(m_itemProgram);
				}
				
				if (items.Count>0) 
                {
					m_OPCGroup.WriteCompleted += new OPCGroup.WriteCompletedDelegate(WriteCompleted);
					m_OPCGroup.Write (items,values);
				}
                else
                {
			        // No created item to write to, so the user is told there is nothing to save
			        // and modify mode ends.
			        Runtime.Controls.MessageBox.Show(Strings.MESSAGE_NOMODIFYDATA, Strings.CAPTION_WRITING, Runtime.Controls.MessageBox.MessageBoxButtons.OK, Runtime.Controls.MessageBox.MessageBoxIcons.Information);
					SetToModifyMode(false);
				}
			}
		}

		private void WriteCompleted(object sender, OPCGroup.WriteCompletedEventArgs e)
        {
            progresspanel.Stop();
            progresspanel.Visibility = Visibility.Collapsed;
			// One-shot handler, detached each time so repeated writes do not stack handlers.
			m_OPCGroup.WriteCompleted -= new OPCGroup.WriteCompletedDelegate(WriteCompleted);
            if (e.MasterResult == true)
            {
			    Runtime.Controls.MessageBox.Show(Strings.MESSAGE_WRITESUCCESS, Strings.CAPTION_WRITING, Runtime.Controls.MessageBox.MessageBoxButtons.OK, Runtime.Controls.MessageBox.MessageBoxIcons.Information);
            }
            else
            {
			    Runtime.Controls.MessageBox.Show(Strings.MESSAGE_WRITEFAILED, Strings.CAPTION_WRITING, Runtime.Controls.MessageBox.MessageBoxButtons.OK, Runtime.Controls.MessageBox.MessageBoxIcons.Warning);
            }
		    btnConfirm.IsEnabled = true;
		    btnCancel.IsEnabled  = true;
            SetToModifyMode(false);
        }

		/// <summary>
		/// Validates all eight bands, packs them into a 32-byte buffer in the FillProgram layout,
		/// and returns false if any error was found. Every error points at the band's start-hour
		/// box.
		/// </summary>
		private bool CheckAndSaveData(out byte[] bandsbuffer)
        {
            bandsbuffer = new byte[32];

            bool noerror = true;
			string fascia;
			int hrastart  = 0;
			int hrastop   = 0;
			int mintstart = 0;
			int mintstop  = 0;
			m_errors.Clear();
			for (int i=0 ; i<8 ; i++)
			{
				fascia = Strings.BAND + " " + (i+1).ToString();
				// A box that is empty or not numeric is reported as a time out of limits.
				bool startParsed = Int32.TryParse(m_textboxes[0+(i*4)].Text, out hrastart);
				startParsed &= Int32.TryParse(m_textboxes[1+(i*4)].Text, out mintstart);
				if (!startParsed || hrastart > 23  || mintstart > 59)
				{
					m_errors.Add(new DialogError(string.Format(Strings.ERROR_TIMEOUTOFLIMITS ,hrastart,mintstart) , fascia,m_textboxes[0+(i*4)]));
				}
				// hrastop and mintstop still hold the previous band's stop here, so this checks
				// that the band starts strictly after the previous one ends. Example: previous
				// stop 12:00 and start 12:00 is an error; a start of 00:00 marks an unused band
				// and is accepted.
				if (hrastart < hrastop  ||  (hrastop==hrastart && mintstart<=mintstop))
				{
					if (i>0) 
					{
						if (!(hrastart==0 && mintstart==0))
						{
							m_errors.Add(new DialogError(Strings.ERROR_DATEINTERBAND , fascia,m_textboxes[0+(i*4)]));
						}
					}
				}
				bool stopParsed = Int32.TryParse(m_textboxes[2+(i*4)].Text, out hrastop);
				stopParsed &= Int32.TryParse(m_textboxes[3+(i*4)].Text, out mintstop);
				if (!stopParsed || hrastop > 23  || mintstop > 59)
				{
					m_errors.Add(new DialogError(string.Format(Strings.ERROR_TIMEOUTOFLIMITS ,hrastop , mintstop) , fascia,m_textboxes[0+(i*4)]));
				}
				// The stop must be strictly later than the start, unless the whole band is 00:00
				// to 00:00. Example: 08:00 to 08:00 is an error.
				if (hrastop < hrastart  ||  (hrastop==hrastart && mintstop<=mintstart))
				{
					if (!(hrastart==0 && mintstart==0 && hrastop==0 && mintstop==0))
					{
						m_errors.Add(new DialogError(Strings.ERROR_DATEINTERBAND , fascia,m_textboxes[0+(i*4)]));
					}
				}
				// Bytes are packed even when errors were found, but the caller discards the buffer
				// in that case.
				bandsbuffer[0+(i*4)] = (byte)mintstart;
				bandsbuffer[1+(i*4)] = (byte)hrastart;
				bandsbuffer[2+(i*4)] = (byte)mintstop;
				bandsbuffer[3+(i*4)] = (byte)hrastop;
			}

			if (m_errors.Count>0) 
            {
				noerror = false;
				errorsWindow.Errors = m_errors;
				errorsWindow.Show();
			} 
            else
            {
				errorsWindow.Hide();
			}
			return noerror;
		}

		internal void CompleteModify(bool userlogged)
		{
            // A failed or cancelled login leaves the dialog read-only.
            if (!userlogged)   return;
            SetToModifyMode(true);
		}
	}
}
