/*
 * Shows the weekly on/off schedules of one program group and lets a permitted user edit them,
 * reading and writing each program through an OPC group. SetPrograms stores the groups and fills
 * the first one, and checking a group button rebuilds the band controls and starts a read. The
 * read subscribes to DataChanged, decodes each value into the programs and removes the group once
 * every program has reported. Modify snapshots the data, Cancel restores it, and Confirm writes
 * only the changed programs, with m_writing keeping a pending write apart from the read
 * bookkeeping.
 */
namespace SelriVo.Runtime.Controls
{
using System;
using System.Windows;
using System.Windows.Controls;
using System.Collections.Generic;
using System.Windows.Controls.Primitives;
using System.Windows.Threading;
using System.Windows.Browser;
using System.Windows.Media.Animation;
using SelriVo.IO.OPCNet;


public class CursorTag
{
    public double X0Position;
    public double X0OffsetPosition;
    public double OriginalX;
    public double OriginalWidth;
    public bool IsEnabled;
}

public partial class Schedulers : UserControl
{
        /// <summary>
        /// Raised by btnExit_Click, which also runs when the control is unloaded, so listeners are
        /// told both on an explicit exit and on unload.
        /// </summary>
        public delegate void ExitEventDelegate(object sender, EventArgs e);
        public event ExitEventDelegate ExitEvent;
        public const int MAX_GROUPS = 5;

        /// <summary>
        /// Seven day toggles indexed 0 to 6 in the order Monday to Sunday; that index is also the
        /// day row in each program's Bands and the bit number in DayStatus.
        /// </summary>
        private ToggleButton[]           m_daybuttons;
        private ToggleButton[]           m_groupsbuttons;
        /// <summary>
        /// One entry per group button; index m_currentgroup selects both the programs shown and the
        /// OPC group used for reading and writing.
        /// </summary>
        private ProgramsGroup[]          m_programgroup;
        /// <summary>
        /// Parallel to m_writeitems: entry n is the value written to item n, so both lists must be
        /// filled in the same order.
        /// </summary>
        private List<object>             m_writevalues;
        private List<OPCItem>            m_writeitems;
        /// <summary>
        /// Programs queued for writing, in order; each adds two items, so write result n belongs to
        /// program n / 2.
        /// </summary>
        private List<SchPOnOff>          m_writeprograms;
        private List<SchPOnOff>          m_programs;
        /// <summary>
        /// Snapshot taken by SaveCopy when editing starts, matched to m_programs by position when
        /// ReloadCopy restores it.
        /// </summary>
        private List<SchPOnOff>          m_copyprograms;
        private int                      m_currentgroup;
        private int                      m_currentday;
        /// <summary>
        /// True from the start of a write until it succeeds or fails; while set, AllRead does
        /// nothing, so a read does not remove the group in the middle of a write.
        /// </summary>
        private bool                     m_writing;

        public Schedulers()
        {
            InitializeComponent();
            Init();
        }

        private void Init()
        {

            // Modify stays hidden until AllRead finds at least one program read without error.
            btnModify.Visibility = System.Windows.Visibility.Collapsed;
            btnModify.Click += new RoutedEventHandler(btnModify_Click);
            btnCancel.Click += new RoutedEventHandler(btnCancel_Click);
            btnConfirm.Click += new RoutedEventHandler(btnConfirm_Click);
            btnExit.Click += new RoutedEventHandler(btnExit_Click);
            // The exit handler also runs on unload, so the current OPC group is removed whenever
            // the control leaves the tree.
            this.Unloaded += new RoutedEventHandler(btnExit_Click);

            m_writevalues = new List<object>();
            m_writeitems = new List<OPCItem>();
            m_writeprograms = new List<SchPOnOff>();

            btnCopyBand.MouseLeftButtonDown += new System.Windows.Input.MouseButtonEventHandler(btnCopyBand_MouseLeftButtonDown);
            ToolTipService.SetToolTip(btnCopyBand, Strings.STRING_COPYALLPROGRAM);

            btnCopyBand.Visibility = System.Windows.Visibility.Collapsed;

            m_daybuttons = new ToggleButton[7] { 
                btnD1, btnD2, 
                btnD3, btnD4, 
                btnD5, btnD6, 
                btnD7 };

            // Every day toggle starts unchecked; FillPrograms later checks the one for
            // m_currentday.
            for (int i = 0; i < 7; i++)
            {
                m_daybuttons[i].IsChecked = false;
                m_daybuttons[i].Checked += new RoutedEventHandler(Schedulers_Checked);
                m_daybuttons[i].Unchecked += new RoutedEventHandler(Schedulers_Unchecked);
            }

            m_groupsbuttons = new ToggleButton[5]{
                btnG1, btnG2, 
                btnG3, btnG4, 
                btnG5 };

            for (int i = 0; i < m_groupsbuttons.Length; i++)
            {
                m_groupsbuttons[i].IsChecked = false;
                m_groupsbuttons[i].Checked += new RoutedEventHandler(Group_Checked);
                m_groupsbuttons[i].Unchecked += new RoutedEventHandler(Group_Unchecked);
            }

            btnModify.Text  = Strings.CAPTION_MODIFY;
            btnExit.Text    = Strings.CAPTION_EXIT;
            btnCancel.Text  = Strings.CAPTION_CANCEL;
            btnConfirm.Text = Strings.CAPTION_WRITESCHEDULER;
            btnD1.Content = Strings.MONDAY;
            btnD2.Content = Strings.TUESDAY;
            btnD3.Content = Strings.WEDNESDAY;
            btnD4.Content = Strings.THURSDAY;
            btnD5.Content = Strings.FRIDAY;
            btnD6.Content = Strings.SATURDAY;
            btnD7.Content = Strings.SUNDAY;

            lblProgramsCol.Text = Strings.CAPTION_SCHEDULERSCOL;

            this.Loaded += new RoutedEventHandler(Schedulers_Loaded);
        }

        private void btnExit_Click(object sender, RoutedEventArgs e)
        {
            m_programgroup[m_currentgroup].Group.Remove();

            if (ExitEvent != null)
                ExitEvent(this, new EventArgs());
        }
        /// <summary>
        /// Stops the user from unchecking the selected day: when the sender is the current day it
        /// is checked again. Checked is detached around that step so the re-check does not run
        /// Schedulers_Checked and reload the day.
        /// </summary>
        private void Schedulers_Unchecked(object sender, System.Windows.RoutedEventArgs e)
        {
            for (int i = 0; i < m_daybuttons.Length; i++)
            {
                if (m_daybuttons[i] == sender)
                {
                    // Schedulers_Checked updates m_currentday before it unchecks the other
                    // buttons, so only a direct uncheck of the selected day reaches this branch.
                    if (m_currentday == i)
                    {
                        m_daybuttons[i].Checked -= new RoutedEventHandler(Schedulers_Checked);
                        m_daybuttons[i].IsChecked = true;
                        m_daybuttons[i].Checked += new RoutedEventHandler(Schedulers_Checked);
                    }
                }
            }
        }

        /// <summary>
        /// Same guard as Schedulers_Unchecked for the group toggles: the current group cannot be
        /// unchecked, and Group_Checked is detached so re-checking does not rebuild the list and
        /// start another read.
        /// </summary>
        private void Group_Unchecked(object sender, System.Windows.RoutedEventArgs e)
        {
            for (int i = 0; i < m_groupsbuttons.Length; i++)
            {
                if (m_groupsbuttons[i] == sender)
                {
                    if (m_currentgroup == i)
                    {
                        m_groupsbuttons[i].Checked -= new RoutedEventHandler(Group_Checked);
                        m_groupsbuttons[i].IsChecked = true;
                        m_groupsbuttons[i].Checked += new RoutedEventHandler(Group_Checked);
                    }
                }
            }
        }

        /// <summary>
        /// Each group's list is sorted in place before use, so band rows and write order follow the
        /// sort order. The loop below reads five group names and five entries of programs, so both
        /// need at least that many. A group button is shown only when its group has programs.
        /// </summary>
        public void SetPrograms(List<string> groupNames, ProgramsGroup[] programs)
        {

            for (int i = 0; i < programs.Length; i++)
            {
                programs[i].Programs.Sort();
            }

            m_programgroup = programs;

            // Only group 0 is built here; the group read itself is started by Group_Checked when
            // FillPrograms checks the current group button.
            FillPrograms(m_programgroup[0].Programs);

            for (int i = 0; i < m_groupsbuttons.Length; i++)
            {
                m_groupsbuttons[i].Content = groupNames[i];

                if(m_programgroup[i].Programs.Count>0)
                    m_groupsbuttons[i].Visibility = Visibility.Visible;
                else
                    m_groupsbuttons[i].Visibility = Visibility.Collapsed;
            }
        }
        /// <summary>
        /// Opens the day picker with the current day already ticked; the copy happens in UI_Closed
        /// only if the dialog closes with a true result.
        /// </summary>
        private void btnCopyBand_MouseLeftButtonDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {

            UIWeekDays night = new UIWeekDays();
            night.daytocopy[m_currentday] = true;
            night.Init();
            night.Closed += new EventHandler(UI_Closed);
            night.Show();
        }

        /// <summary>
        /// Copies the current day's slots and on/off bit of every shown program onto each ticked
        /// day. Every program is marked Changed, so the next Confirm writes all of them.
        /// </summary>
        void UI_Closed(object sender, EventArgs e)
        {
            UIWeekDays NG = (UIWeekDays)sender;

            if (NG.DialogResult == true)
            {
                foreach (SchPOnOff band in m_programs)
                {
                    band.BandControl.Changed = true;
                    // Save runs before the copy so the source row in BandControl.Program holds the
                    // edits made on screen.
                    band.BandControl.Save();

                    for (int i = 0; i < 7; i++)
                    {
                        if (NG.daytocopy[i] == true)
                        {
                            for (int u = 0; u < band.MaxBands; u++)
                            {
                                band.Bands[i, u] = band.BandControl.Program.Bands[m_currentday, u];
                            }
                            // Copies one DayStatus bit: with current day 0 and target day 3, bit 0
                            // of the source decides whether bit 3 (value 8) is set or cleared.
                            if ((band.BandControl.Program.DayStatus & (1 << m_currentday)) != 0)
                            {
                                band.DayStatus |= (byte)(1 << i);
                            }
                            else
                            {
                                band.DayStatus &= (byte)~(1 << i);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Saves the edits of the current day, returns the buttons to view mode and starts the
        /// write. Band controls are disabled after BeginOPCWriteRequest, which still reads
        /// BandControl.Changed to choose the programs.
        /// </summary>
        private void btnConfirm_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            foreach (SchPOnOff band in m_programs)
            {
                m_daybuttons[m_currentday].IsChecked = true;
                band.BandControl.Save();
                band.BandControl.FillDay(m_currentday);
            }

            stkGroups.IsHitTestVisible = true;
            btnCancel.Visibility = System.Windows.Visibility.Collapsed;
            btnModify.Visibility = System.Windows.Visibility.Visible;
            btnConfirm.Visibility = System.Windows.Visibility.Collapsed;
            btnExit.Visibility = System.Windows.Visibility.Visible;
            btnCopyBand.Visibility = System.Windows.Visibility.Collapsed;

            BeginOPCWriteRequest();

            foreach (SchPOnOff band in m_programs)
                band.BandControl.Enabled = false;
        }

        /// <summary>
        /// Discards the edits: ReloadCopy restores the snapshot from Modify, then each band is
        /// disabled and redrawn for the current day.
        /// </summary>
        private void btnCancel_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            ReloadCopy();

            foreach (SchPOnOff band in m_programs)
            {
                band.BandControl.Enabled = false;
                m_daybuttons[m_currentday].IsChecked = true;
                band.BandControl.FillDay(m_currentday);
            }

            stkGroups.IsHitTestVisible = true;
            btnCancel.Visibility = System.Windows.Visibility.Collapsed;
            btnModify.Visibility = System.Windows.Visibility.Visible;
            btnConfirm.Visibility = System.Windows.Visibility.Collapsed;
            btnCopyBand.Visibility = System.Windows.Visibility.Collapsed;
            btnExit.Visibility = System.Windows.Visibility.Visible;
        }

        /// <summary>
        /// Snapshots the programs, then enables only the bands whose UserWriteLevel is not above
        /// the current user's level. If no band qualifies, nothing else changes and the control
        /// stays in view mode.
        /// </summary>
        private void btnModify_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            bool enable = false;
            SaveCopy();
            foreach (SchPOnOff band in m_programs)
            {
                if (band.UserWriteLevel <= (byte)RuntimeHelper.UIEngine.CurrentUser.Level)
                {
                    enable = true;
                    band.BandControl.Enabled = true;
                }
            }

            if (enable)
            {
                // Group buttons stop taking clicks while editing, which keeps m_programs equal to
                // the snapshotted list until Confirm or Cancel.
                stkGroups.IsHitTestVisible = false;
                btnCancel.Visibility = System.Windows.Visibility.Visible;
                btnConfirm.Visibility = System.Windows.Visibility.Visible;
                btnModify.Visibility = System.Windows.Visibility.Collapsed;
                btnCopyBand.Visibility = System.Windows.Visibility.Visible;
                btnExit.Visibility = System.Windows.Visibility.Collapsed;
            }
        }
        /// <summary>
        /// Builds a fresh snapshot for every program: all seven days of Bands up to MaxBands slots,
        /// colour, title, day mask and the same BandControl reference.
        /// </summary>
        public void SaveCopy()
        {
            m_copyprograms = new List<SchPOnOff>();
            foreach (SchPOnOff band in m_programs)
            {
                SchPOnOff copy = new SchPOnOff();
                for (int i = 0; i < 7; i++)
                {
                    for (int u = 0; u < band.MaxBands; u++)
                    {
                        copy.Bands[i, u] = band.Bands[i, u];
                    }
                }

                copy.ForegroundColor = band.ForegroundColor;
                copy.Title = band.Title;
                copy.DayStatus = band.DayStatus;
                copy.BandControl = band.BandControl;

                m_copyprograms.Add(copy);
            }
        }

        /// <summary>
        /// Restores each program from the snapshot entry at the same position; it relies on
        /// m_programs still holding the list and order used by SaveCopy.
        /// </summary>
        public void ReloadCopy()
        {
            int i = 0;
            foreach (SchPOnOff band in m_programs)
            {
                SchPOnOff copy = m_copyprograms[i];
                for (int u = 0; u < 7; u++)
                {
                    for (int k = 0; k < band.MaxBands; k++)
                    {
                        band.Bands[u, k] = copy.Bands[u, k];
                    }
                }

                band.ForegroundColor = copy.ForegroundColor;
                band.Title = copy.Title;
                band.BandControl = copy.BandControl;
                band.DayStatus = copy.DayStatus;
                i++;
            }
        }

        private void Schedulers_Loaded(object sender, System.Windows.RoutedEventArgs e)
        {

        }

        /// <summary>
        /// Rebuilds one SchedulerBand per program and links both ways: the program's BandControl is
        /// the control and the control's Program is the program.
        /// </summary>
        private void FillPrograms(List<SchPOnOff> programs)
        {

            stkPrograms.Children.Clear();
            m_programs = programs;

            foreach (SchPOnOff P in m_programs)
            {

                SchedulerBand control = new SchedulerBand();
                string ctitle = P.Title;
                // Removes the prefixes "Programma ", "Scheduler " and "Orario " wherever they
                // appear, so only the rest of the title is shown.
                ctitle = ctitle.Replace("Programma ", "");
                ctitle = ctitle.Replace("Scheduler ", "");
                ctitle = ctitle.Replace("Orario ", "");
                control.Title = ctitle;

                // Rows shrink as the list grows: 21 or more programs give 25, 11 to 20 give 30,
                // fewer give 40; for example 15 programs give rows of height 30.
                if (m_programs.Count > 20)
                    control.Height = 25;
                else if (m_programs.Count > 10)
                    control.Height = 30;
                else
                    control.Height = 40;
                control.Margin = new Thickness(0, 0, 0, 0);
                P.BandControl = control;
                control.Program = P;
                stkPrograms.Children.Add(control);

                control.InitUI();
            }

            // Checking the current day and group buttons here can run their Checked handlers,
            // which fill the day and start the read for the group.
            m_daybuttons[m_currentday].IsChecked = true;
            m_groupsbuttons[m_currentgroup].IsChecked = true;
        }


        /// <summary>
        /// Makes the sender the current day. All band controls are saved first, while m_currentday
        /// still names the day being left, so edits to that day are kept before another day is
        /// drawn.
        /// </summary>
        private void Schedulers_Checked(object sender, System.Windows.RoutedEventArgs e)
        {

            foreach (SchPOnOff P in m_programs)
            {
                P.BandControl.DayStatus = P.DayStatus;
                P.BandControl.Save();
            }

            // m_currentday changes before the other buttons are unchecked, so their Unchecked
            // handlers do not force them back on.
            for (int j = 0; j < 7; j++)
            {
                if (m_daybuttons[j] == sender)
                {
                    m_currentday = j;
                    break;
                }
            }

            for (int i = 0; i < 7; i++)
            {
                if (m_currentday != i)
                {
                    m_daybuttons[i].IsHitTestVisible = true;
                    m_daybuttons[i].IsChecked = false;
                }
                else
                {
                    // The selected day stops taking clicks, so it can only be left by checking
                    // another day.
                    m_daybuttons[i].IsHitTestVisible = false;

                    foreach (SchPOnOff band in m_programs)
                    {
                        band.BandControl.Save();
                        band.BandControl.FillDay(i);
                    }
                }
            }
        }

        // Se un gruppo di sceduler viene selezionato si scorrono i gruppi per riconoscere quale tra i pulsanti ToggleButton è selezionato
        // per riportare visibili (non premibili) i rimanenti 
        private void Group_Checked(object sender, RoutedEventArgs e)
        {
            for (int i = 0; i < m_groupsbuttons.Length; i++)
            {
                if (m_groupsbuttons[i] == sender)
                {
                    m_currentgroup = i;
                    break;
                }
            }

            // Same order as Schedulers_Checked: m_currentgroup changes first, so the Unchecked
            // handlers of the other groups do not re-check them.
            for (int i = 0; i < m_groupsbuttons.Length; i++)
            {
                if (m_currentgroup != i)
                {
                    m_groupsbuttons[i].IsHitTestVisible = true;
                    m_groupsbuttons[i].IsChecked = false;
                }
                else
                {
                    m_groupsbuttons[i].IsHitTestVisible = false;
                    // Switching group drops the old band controls and starts a read for the new
                    // group's programs.
                    FillPrograms(m_programgroup[m_currentgroup].Programs);

                    BeginOPCRequest();
                }
            }
        }

        /// <summary>
        /// Builds the write list from the current group: only programs whose control is Changed and
        /// whose UserWriteLevel the current user meets. Each adds a Program byte array then a
        /// DayStatus byte. If none qualify, a message is shown and no group is created.
        /// </summary>
        private void BeginOPCWriteRequest()
        {
            // The group's read items are cleared so the new group holds only the items to write.
            m_programgroup[m_currentgroup].Group.Items.Clear();
            m_writevalues.Clear();
            m_writeitems.Clear();
            m_writeprograms.Clear();

            OPCItem newItem;
            bool bolWrite = false;
            foreach (SchPOnOff CurrentBand in m_programgroup[m_currentgroup].Programs)
            {
                if (CurrentBand.BandControl.Changed && CurrentBand.UserWriteLevel <= (byte)RuntimeHelper.UIEngine.CurrentUser.Level)
                {
                    bolWrite = true;
                    m_writeprograms.Add(CurrentBand);
                    // prima scrive la fascia, byte invertiti
                    newItem = new OPCItem(CurrentBand.ItemID + "[Program]");
                    newItem.RequestedDataType = OPCNetTypeCode.ByteArray;
                    m_writeitems.Add(newItem);
                    // Save makes the program's Bands match the control before they are packed.
                    CurrentBand.BandControl.Save();
                    // Seven days of MaxBands slots at four bytes each; with MaxBands 6 that is 168
                    // bytes.
                    byte[] BA = new byte[CurrentBand.MaxBands * 4 * 7];

                    // Each slot is minute then hour for the start and then for the end. With
                    // MaxBands 6, day 2 slot 1 starts at 1*4 + 2*4*6 = 52: mm0 at 52, hh0 at 53,
                    // mm1 at 54, hh1 at 55.
                    for (int u = 0; u < 7; u++)
                    {
                        for (int i = 0; i < CurrentBand.MaxBands; i++)
                        {
                            BA[1 + i * 4 + u * 4 * CurrentBand.MaxBands] = (byte)CurrentBand.Bands[u, i].hh0;
                            BA[0 + i * 4 + u * 4 * CurrentBand.MaxBands] = (byte)CurrentBand.Bands[u, i].mm0;
                            BA[3 + i * 4 + u * 4 * CurrentBand.MaxBands] = (byte)CurrentBand.Bands[u, i].hh1;
                            BA[2 + i * 4 + u * 4 * CurrentBand.MaxBands] = (byte)CurrentBand.Bands[u, i].mm1;
                        }
                    }
                    m_writevalues.Add(BA);

                    // poi scrive i giorni
                    newItem = new OPCItem(CurrentBand.ItemID + "[DayStatus]");
                    newItem.RequestedDataType = OPCNetTypeCode.Byte;
                    m_writeitems.Add(newItem);
                    m_writevalues.Add(CurrentBand.DayStatus);
                }
            }
            if (bolWrite)
            {
                // Set before the group is created so that AllRead, reached from any read callback,
                // returns early during the write.
                m_writing = true;

                progress.ProgressMessage = Strings.MESSAGE_WRITINGSCHEDULERS;
                progress.Visibility      = System.Windows.Visibility.Visible;
                progress.Start();

                m_programgroup[m_currentgroup].Group.AddItems(m_writeitems);
                m_programgroup[m_currentgroup].Group.UpdateRate = 20000;
                m_programgroup[m_currentgroup].Group.CreateGroupCompleted += new OPCGroup.CreateGroupCompletedDelegate(OnCreateGroupWriteCompleted);
                // DataChanged is detached so the write group's updates are not decoded as a read.
                m_programgroup[m_currentgroup].Group.DataChanged -= new OPCGroup.DataChangedDelegate(OnDataChanged);
                m_programgroup[m_currentgroup].Group.Create("");
            }
            else
            {
                MessageBox.Show(Strings.MESSAGE_NOPROGRAMCHANGED, Strings.CAPTION_WRITE, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Info);
            }
        }

        /// <summary>
        /// Unsubscribes at once so a later group creation does not run this handler again. On
        /// success it starts the write; on failure it ends the write state and reports the error.
        /// </summary>
        private void OnCreateGroupWriteCompleted(object sender, OPCGroup.CreateGroupCompletedEventArgs e)
        {
            m_programgroup[m_currentgroup].Group.CreateGroupCompleted -= new OPCGroup.CreateGroupCompletedDelegate(OnCreateGroupWriteCompleted);
            if (e.Group.GroupCreated)
            {
                m_programgroup[m_currentgroup].Group.WriteCompleted += new OPCGroup.WriteCompletedDelegate(Group_WriteCompleted);
                m_programgroup[m_currentgroup].Group.Write(m_writeitems, m_writevalues);
            }
            else
            {
                progress.Visibility = System.Windows.Visibility.Collapsed;
                progress.Stop();
                m_writing = false;
                MessageBox.Show(Strings.MESSAGE_WRITEFAILED, Strings.CAPTION_WRITE, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Error);
            }
        }

        /// <summary>
        /// Unsubscribes and stops the progress bar. If the master result fails, every failed item
        /// is listed against its program through index i / 2: result 5, for example, is the
        /// DayStatus item of program 2. The group is then removed and m_writing cleared.
        /// </summary>
        private void Group_WriteCompleted(object sender, OPCGroup.WriteCompletedEventArgs e)
        {
            m_programgroup[m_currentgroup].Group.WriteCompleted -= new OPCGroup.WriteCompletedDelegate(Group_WriteCompleted);
            progress.Visibility = System.Windows.Visibility.Collapsed;
            progress.Stop();

            if (e.MasterResult)
            {
                MessageBox.Show(Strings.MESSAGE_WRITESUCCESS, Strings.CAPTION_WRITE, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Info);                
            }
            else
            {
                string strString = "";
                for (int i = 0; i < e.Results.Count; i++)
                {
                    if (e.Results[i] != OPCNetWriteResult.Success)
                    {
                        strString = strString + m_writeprograms[i / 2].Title + ":  Scrittura fallita \n";
                    }
                }
                MessageBox.Show(Strings.MESSAGE_WRITEFAILED + Environment.NewLine + Environment.NewLine + strString, Strings.CAPTION_WRITE, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Error);                
            }
            m_programgroup[m_currentgroup].Group.Remove();
            m_writing = false;
        }

        /// <summary>
        /// Starts a read only if the group has programs and its OPC group is not already created.
        /// Each program gets three items, Program, DayStatus and Y, and their client handles are
        /// stored on the program so OnDataChanged can route each value.
        /// </summary>
        private void BeginOPCRequest()
        {
            int i = 0;
            if (m_programgroup[m_currentgroup].Programs.Count>0)
            {
                if (!m_programgroup[m_currentgroup].Group.GroupCreated)
                {

                    progress.ProgressMessage = Strings.MESSAGE_READINGSCHEDULERS;
                    progress.Visibility = System.Windows.Visibility.Visible;
                    progress.Start();

                    List<OPCItem> items = new List<OPCItem>();
                    OPCItem oitem;
                    foreach (SchPOnOff band in m_programgroup[m_currentgroup].Programs)
                    {
                        // Every program starts unread; AllRead ends the read only once all of them
                        // are marked read.
                        band.Read = false;
                        band.BandControl.Status = SchedulerBand.StatusUpdating.Reading;

                        oitem = new OPCItem(band.ItemID + "[Program]");
                        oitem.RequestedDataType = OPCNetTypeCode.ByteArray;
                        items.Add(oitem);
                        band.OPCItemClientHandle = oitem.ClientHandle;

                        oitem = new OPCItem(band.ItemID + "[DayStatus]");
                        oitem.RequestedDataType = OPCNetTypeCode.Byte;
                        items.Add(oitem);
                        band.OPCItemDayStatusClientHandle = oitem.ClientHandle;

                        oitem = new OPCItem(band.ItemID + "[Y]");
                        oitem.RequestedDataType = OPCNetTypeCode.Boolean;
                        items.Add(oitem);
                        band.OPCItemYClientHandle = oitem.ClientHandle;
                    }

                    m_programgroup[m_currentgroup].Group.AddItems(items);
                    m_programgroup[m_currentgroup].Group.UpdateRate = 5000;

                    // DataChanged is attached before Create so updates that follow creation are
                    // not missed.
                    m_programgroup[m_currentgroup].Group.DataChanged += new OPCGroup.DataChangedDelegate(OnDataChanged);
                    m_programgroup[m_currentgroup].Group.CreateGroupCompleted += new OPCGroup.CreateGroupCompletedDelegate(OnCreateGroupCompleted);
                    m_programgroup[m_currentgroup].Group.Create("");

                    i++;
                }
            }
            else
            {
                progress.Stop();
                progress.Visibility = System.Windows.Visibility.Collapsed;
            }
        }

        /// <summary>
        /// Unsubscribes and marks any program whose Program item was not created as waiting for
        /// initial data and unread, then checks whether the read can finish.
        /// </summary>
        private void OnCreateGroupCompleted(object sender, OPCGroup.CreateGroupCompletedEventArgs e)
        {

            m_programgroup[m_currentgroup].Group.CreateGroupCompleted -= new OPCGroup.CreateGroupCompletedDelegate(OnCreateGroupCompleted);
                       
            foreach (OPCItem item in e.Group.Items)
            {
                foreach (SchPOnOff band in m_programgroup[m_currentgroup].Programs)
                {
                    if (item.ClientHandle == band.OPCItemClientHandle && !item.ItemCreated)
                    {
                        band.BandControl.Status = SchedulerBand.StatusUpdating.WaitForInitialData;
                        band.Read = false;
                    }
                }
            }
            
            AllRead();
        }

        /// <summary>
        /// Ends a read once every program in the current group has Read set. Programs that reported
        /// an error also have Read set, so the read can finish with some rows failed; Modify is
        /// shown only if at least one program read successfully.
        /// </summary>
        private void AllRead()
        {
            if (m_writing) return;
            bool CanModify = false;
            SchPOnOff B;
            foreach (SchPOnOff band in m_programgroup[m_currentgroup].Programs)
            {
                B = band;
                if (B.BandControl.Status == SchedulerBand.StatusUpdating.Read)
                    CanModify = true;
            }

            foreach (SchPOnOff band in m_programgroup[m_currentgroup].Programs)
            {
                B = band;
                if (!B.Read)
                    return;
            }

            if (CanModify)
                btnModify.Visibility = System.Windows.Visibility.Visible;

            progress.Stop();
            progress.Visibility = System.Windows.Visibility.Collapsed;
            // Removing the group ends the subscription, so values are read once per group
            // selection and not kept live.
            m_programgroup[m_currentgroup].Group.Remove();

        }

        // L'item OPC legato al gruppo ha subito una variazione, facendo scattare l'evento viene effettuata 
        // la lettura dei dati dalla PLc
        private void OnDataChanged(object sender, OPCGroup.DataChangedEventArgs e)
        {

            byte u, i, k, l;
            byte[] BA;
            int Y;


            foreach (OPCItem item in e.Items)
            {
                foreach (SchPOnOff band in m_programgroup[m_currentgroup].Programs)
                {
                    if (OPCGroup.IsQualityGood(item.Quality) && band.BandControl.Status != SchedulerBand.StatusUpdating.Error)
                    {
                        if (item.ClientHandle == band.OPCItemDayStatusClientHandle)
                        {
                            // DayStatus is a bit mask with bit n for day n, starting with Monday
                            // at bit 0.
                            band.DayStatus = (byte)item.Value;
                            band.BandControl.DayStatus = band.DayStatus;
                            band.BandControl.FillDay(m_currentday);
                        }
                        else if (item.ClientHandle == band.OPCItemYClientHandle)
                        {
                            band.BandControl.YStatus = (bool)item.Value;
                            if (band.BandControl.Status == SchedulerBand.StatusUpdating.Read)
                                band.BandControl.Status = SchedulerBand.StatusUpdating.Read;
                            band.BandControl.FillDay(m_currentday);
                        }
                        else if (item.ClientHandle == band.OPCItemClientHandle)
                        {
                            band.Read = true;
                            band.BandControl.Status = SchedulerBand.StatusUpdating.Read;

                            BA = (byte[])item.Value;

                            // Decodes the layout packed by BeginOPCWriteRequest. A first byte of
                            // 255 ends the slots of that day. An hour above 23 or a minute above
                            // 59 leaves the existing value in place.
                            for (int x = 0; x < 7; x++)
                            {
                                for (Y = 0; Y < band.MaxBands; Y++)
                                {
                                    if (BA[0 + Y * 4 + x * 4 * band.MaxBands] == 255)
                                    {
                                        break;
                                    }
                                    i = BA[1 + Y * 4 + x * 4 * band.MaxBands];
                                    k = BA[0 + Y * 4 + x * 4 * band.MaxBands];
                                    u = BA[3 + Y * 4 + x * 4 * band.MaxBands];
                                    l = BA[2 + Y * 4 + x * 4 * band.MaxBands];
                                    if (i <= 23)
                                        band.Bands[x, Y].hh0 = i;
                                    if (k <= 59)
                                        band.Bands[x, Y].mm0 = k;
                                    if (u <= 23)
                                        band.Bands[x, Y].hh1 = u;
                                    if (l <= 59)
                                        band.Bands[x, Y].mm1 = l;
                                }
                            }
                            band.BandControl.Program = band;
                            band.BandControl.FillDay(m_currentday);
                        }
                    }
                    else
                    //Le qualità OPC che rappresentano lo stato di Attesa del Primo Aggiornamento (tipicamente il primo avvio della HMI)
                    if (OPCGroup.QualityIsWaitingForInitialData(item.Quality))
                        band.BandControl.Status = SchedulerBand.StatusUpdating.Reading;

                    else
                    // Le qualità OPC indicano un errore di comunicazione con lo scheduler
                    {
                        // Only items of this program mark it as failed; Read is set too, so
                        // AllRead does not wait for it forever.
                        if (item.ClientHandle == band.OPCItemYClientHandle ||
                            item.ClientHandle == band.OPCItemDayStatusClientHandle ||
                            item.ClientHandle == band.OPCItemClientHandle)
                        {
                            band.Read = true;
                            band.BandControl.Status = SchedulerBand.StatusUpdating.Error;
                        }
                    }
                }
            }
            // Called after every batch so the read can end as soon as the last program reports.
            AllRead();

        }
}

}
