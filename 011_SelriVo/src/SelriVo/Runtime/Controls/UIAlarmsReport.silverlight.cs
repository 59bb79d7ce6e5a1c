/*
 * Lists the active alarms and lets the user reset or acquire them one row at a time. Init binds
 * lstAlarms to m_Alarms, subscribes to the shared UIEngine's AlarmsReadCompleted and turns on
 * AlarmSpeedUp. Each successful read is merged into m_Alarms and rebuilds m_originalalarms, the
 * server's descriptors keyed by ServerHandle. A row's Reset or Acquire button looks up that map
 * and sends a one-element list; a flag blocks a second request, and a completion handler is
 * attached per request and detached when it fires. WindowClosed reverses the speed-up and the
 * subscription.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Media.Animation;
using SelriVo.Runtime.Converters;
using SelriVo.Runtime.ScadaServices;
using System.Collections.ObjectModel;
using System.ComponentModel;

namespace SelriVo.Runtime.Controls
{
    public partial class UIAlarmsReport: IWindowDisposable
    {
        /// <summary>
        /// Set by WindowClosed so its teardown runs once; Init clears it again.
        /// </summary>
        private bool m_disposing;
        /// <summary>
        /// Allows one reset request at a time; cleared in UIEngine_ResetAlarmsCompleted, or at once when nothing is sent.
        /// </summary>
        private bool m_resetting;
        /// <summary>
        /// Allows one acquire request at a time; cleared in UIEngine_AcquireAlarmsCompleted, or at once when nothing is sent.
        /// </summary>
        private bool m_acquiring;

        /// <summary>
        /// These are the rows shown in lstAlarms. They are updated in place rather than replaced,
        /// so existing bindings see the changes.
        /// </summary>
        private ObservableCollection<ObservableAlarmDescriptor> m_Alarms;
        /// <summary>
        /// Holds the server descriptors from the latest read, keyed by ServerHandle, and only those
        /// whose State is true. Reset and acquire requests send these objects, not the row copies.
        /// </summary>
        private Dictionary<int, AlarmDescriptor> m_originalalarms;

        public UIAlarmsReport()
        {
            InitializeComponent();

            Init();
        }

        public void Init()
        {
            m_originalalarms = new Dictionary<int, AlarmDescriptor>();

            m_disposing = false;

            m_Alarms = new ObservableCollection<ObservableAlarmDescriptor>();

            this.MouseLeftButtonDown += new MouseButtonEventHandler(AlarmsPage_MouseLeftButtonDown);

            RuntimeHelper.UIEngine.AlarmsReadCompleted += new UIEngine.AlarmsReadCompletedDelegate(UIEngine_AlarmsReadCompleted);
            // Paired with AlarmSpeedUp(false) in WindowClosed.
            RuntimeHelper.UIEngine.AlarmSpeedUp(true);


            // Because the collection is observable, later adds and removes reach the list through
            // this DataContext.
            lstAlarms.DataContext = m_Alarms;
        }


        void AlarmsPage_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            e.Handled = true;
        }

        private void GetAlarms()
        {
            // Only asks for a fresh read; the rows change when AlarmsReadCompleted delivers it.
            RuntimeHelper.UIEngine.GetAlarms();
        }


        #region notifyuicallback
        /// <summary>
        /// Merges a read result into the rows. A known ServerHandle has its row updated, then
        /// dropped if the alarm is no longer active; an unknown one becomes a new row only when
        /// active. Rows missing from the result stay listed but leave the map, so their buttons
        /// send nothing. Example: with rows 5 and 7 and a result of {5 inactive, 9 active}, the
        /// rows become 7 and 9 and the map holds only 9.
        /// </summary>
        void UIEngine_AlarmsReadCompleted(object sender, UIEngine.AlarmsReadCompletedEventArgs e)
        {
            if (e.Result)
            {
                lock (this)
                {
                    // The map is rebuilt from scratch on each result; a ServerHandle repeated
                    // within one result would make Add throw.
                    m_originalalarms.Clear();
                    foreach (AlarmDescriptor d1 in e.Alarms)
                    {
                        ObservableAlarmDescriptor toremove = null;
                        foreach (ObservableAlarmDescriptor d in m_Alarms)
                        {
                            if (d.ServerHandle == d1.ServerHandle)
                            {
                                // Only these five fields are refreshed on an existing row. State
                                // raises no change notification, while the other four do.
                                d.State = d1.State;
                                d.Resetting = d1.Resetting;
                                d.Acquired = d1.Acquired;
                                d.Duration = d1.Duration;
                                d.AcquiredTimestamp = d1.AcquiredTimestamp;

                                toremove = d;
                                break;
                            }
                        }
                        if (toremove != null)
                        {
                            // State was just copied from the server, so this tests the incoming
                            // value.
                            if(!toremove.State)
                                m_Alarms.Remove(toremove);
                            else
                                m_originalalarms.Add(d1.ServerHandle, d1);
                        }
                        else
                        {
                            if (d1.State)
                            {
                                // Copies every server field; the display-only strings are supplied
                                // by the row itself.
                                ObservableAlarmDescriptor toadd = new ObservableAlarmDescriptor();
                                toadd.Acquired = d1.Acquired;
                                toadd.AcquiredTimestamp = d1.AcquiredTimestamp;
                                toadd.Description = d1.Description;
                                toadd.Duration = d1.Duration;
                                toadd.State = d1.State;
                                toadd.Tag = d1.Tag;
                                toadd.Timestamp = d1.Timestamp;
                                toadd.ServerHandle = d1.ServerHandle;
                                toadd.Resetable = d1.Resetable;
                                toadd.Resetting = d1.Resetting;
                                m_Alarms.Add(toadd);

                                m_originalalarms.Add(d1.ServerHandle, d1);
                            }
                        }
                    }
                }
            }
        }

 

        private void btnReset_Click(object sender, RoutedEventArgs e)
        {
            // Ignores clicks while a reset is outstanding.
            if (m_resetting)
                return;

            m_resetting = true;

            List<AlarmDescriptor> toreset = null;

            lock (this)
            {
                toreset = new List<AlarmDescriptor>();
                // Reaches the row through the button's grandparent. The row template must
                // therefore keep the button two levels below the element that carries the row as
                // DataContext.
                FrameworkElement ptitem = ((sender as Button).Parent as FrameworkElement).Parent as FrameworkElement;
                ObservableAlarmDescriptor myitem= ptitem.DataContext as ObservableAlarmDescriptor;
                // Rows absent from the latest read are not in the map, so nothing is sent and the
                // flag is cleared below.
                if (m_originalalarms.ContainsKey(myitem.ServerHandle))
                {
                    // Raises a change so bindings on Resetting update before the server answers.
                    myitem.Resetting = true;
                    AlarmDescriptor toadd = m_originalalarms[myitem.ServerHandle];
                    toreset.Add(toadd);
                }
            }

            if (toreset != null && toreset.Count > 0)
            {
                // Attached per request and detached in the handler; the m_resetting guard keeps
                // this to one subscription at a time.
                RuntimeHelper.UIEngine.ResetAlarmsCompleted += new UIEngine.ResetAlarmsCompletedDelegate(UIEngine_ResetAlarmsCompleted);
                RuntimeHelper.UIEngine.ResetAlarms(toreset);
            }
            else
                m_resetting = false;
        }

        private void btnAcquire_Click(object sender, RoutedEventArgs e)
        {
            
            // Ignores clicks while an acquire is outstanding.
            if (m_acquiring)
                return;

            m_acquiring = true;
            List<AlarmDescriptor> toacquire = new List<AlarmDescriptor>();

            lock (this)
            {
                // Same row lookup as btnReset_Click, with the same template requirement.
                FrameworkElement ptitem = ((sender as Button).Parent as FrameworkElement).Parent as FrameworkElement;
                ObservableAlarmDescriptor myitem = ptitem.DataContext as ObservableAlarmDescriptor;
                if (m_originalalarms.ContainsKey(myitem.ServerHandle))
                {
                    AlarmDescriptor toadd = m_originalalarms[myitem.ServerHandle];
                    toacquire.Add(toadd);
                }
            }

          
            if (toacquire.Count > 0)
            {
                RuntimeHelper.UIEngine.AcquireAlarmsCompleted += new UIEngine.AcquireAlarmsCompletedDelegate(UIEngine_AcquireAlarmsCompleted);
                RuntimeHelper.UIEngine.AcquireAlarms(toacquire);
            }
            else
                m_acquiring = false;
        }

        void UIEngine_ResetAlarmsCompleted(object sender, UIEngine.ResetAlarmsCompletedEventArgs e)
        {
            // Detached first, so the next reset click attaches exactly one new handler.
            RuntimeHelper.UIEngine.ResetAlarmsCompleted -= new UIEngine.ResetAlarmsCompletedDelegate(UIEngine_ResetAlarmsCompleted);

            // Only one alarm is ever sent, so the first result is that alarm's outcome; a failed
            // call brings no results.
            if (e.Results != null && e.Results[0])
            {
                MessageBox.Show(Strings.MESSAGE_RESETALARM_SUCCEDED, Strings.CAPTION_ALARM, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Info);
            }
            else
            {
                MessageBox.Show(Strings.MESSAGE_RESETALARM_FAILED, Strings.CAPTION_ALARM, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Error);
            }

            // The row's Resetting flag is not cleared here; the next read overwrites it with the
            // server's value.
            m_resetting = false;
        }

        void UIEngine_AcquireAlarmsCompleted(object sender, UIEngine.AcquireAlarmsCompletedEventArgs e)
        {
            // Detached first, matching the per-request attach in btnAcquire_Click.
            RuntimeHelper.UIEngine.AcquireAlarmsCompleted -= new UIEngine.AcquireAlarmsCompletedDelegate(UIEngine_AcquireAlarmsCompleted);
            if(e.Success)
                MessageBox.Show(Strings.MESSAGE_ACQUIREALARM_SUCCEDED, Strings.CAPTION_ALARM, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Info);
            else
                MessageBox.Show(Strings.MESSAGE_ACQUIREALARM_FAILED, Strings.CAPTION_ALARM, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Info);
            // Cleared before the refresh, so the user can acquire again while the read is pending.
            m_acquiring = false;
            // Requests a fresh read so the row's Acquired state comes from the server.
            GetAlarms();
        }

        #endregion 

        /// <summary>
        /// Runs when the hosting window closes; the flag makes repeated calls do nothing.
        /// </summary>
        public void WindowClosed()
        {
            if (!m_disposing)
            {
                RuntimeHelper.UIEngine.AlarmSpeedUp(false);

                m_disposing = true;
                RuntimeHelper.UIEngine.AlarmsReadCompleted -= new UIEngine.AlarmsReadCompletedDelegate(UIEngine_AlarmsReadCompleted);
            }

        }
    }

    /// <summary>
    /// Row model for the alarm list. Resetting, Acquired, Duration, Timestamp and AcquiredTimestamp
    /// notify bindings when set; State, Description and Tag do not.
    /// </summary>
    public class ObservableAlarmDescriptor :INotifyPropertyChanged
    {
        #region Data members
        private bool m_Acquired;

        private bool m_resetting;
        /// <summary>
        /// Read by AcquiredAndResettable; as a field, it raises no notification when changed.
        /// </summary>
        public bool Resetable;

        private int m_Duration;
        private DateTime m_AcquiredTimestamp;

        private DateTime m_Timestamp;
        /// <summary>
        /// Key into UIAlarmsReport's map of server descriptors.
        /// </summary>
        public int ServerHandle;

        #endregion Data members

        #region Properties
        private String _description;
        public event PropertyChangedEventHandler PropertyChanged;

        public string Description
        {
            get { return _description; }
            set { _description = value; }
        }

        private bool _state;
        public bool State
        {
            get { return _state; }
            set { _state = value; }
        }

        private String _tag;
        public string Tag
        {
            get { return _tag; }
            set { _tag = value; }
        }

        /// <summary>
        /// This and the next three properties return localized text for the row template; their
        /// setters discard any value.
        /// </summary>
        public string AcquiredHelp
        {
            get
            {
                return Strings.STRING_ACQUIREALARM;
            }
            set
            {
            }
        }


        public string ResetHelp
        {
            get
            {
                return Strings.STRING_RESETALARM;
            }
            set
            {
            }
        }


        public string StringAlarmTime
        {
            get
            {
                return Strings.STRING_ALARMTIME;
            }
            set
            {
            }
        }


        public string StringAlarmAcquiredTime
        {
            get
            {
                return Strings.STRING_ALARMACQUIREDTIME;
            }
            set
            {
            }
        }

        public bool Resetting
        {
            get
            {
                return m_resetting;
            }

            set
            {
                m_resetting = value;
                OnPropertyChanged("Resetting");
                return;
            }
        }
        public DateTime AcquiredTimestamp
        {
            get
            {
                return m_AcquiredTimestamp;
            }

            set
            {
                m_AcquiredTimestamp = value;
                OnPropertyChanged("AcquiredTimestamp");
                return;
            }
        }

        public DateTime Timestamp
        {
            get
            {
                return m_Timestamp;
            }

            set
            {
                m_Timestamp = value;
                OnPropertyChanged("Timestamp");
                return;
            }
        }

        public int Duration
        {
            get
            {
                return m_Duration;
            }

            set
            {
                m_Duration = value;
                OnPropertyChanged("Duration");
                return;
            }
        }

        public bool AcquiredAndResettable
        {
            get
            {
                // True only for an acquired, resettable alarm with no reset pending. For example,
                // with Acquired and Resetable true but Resetting true, it returns false.
                return m_Acquired && Resetable && !m_resetting;
            }

            set
            {
            }
        }


        public bool Acquired
        {
            get
            {
                return m_Acquired;
            }

            set
            {
                m_Acquired = value;
                OnPropertyChanged("Acquired");
                // Notifies the derived property too, since its value depends on m_Acquired.
                OnPropertyChanged("AcquiredAndResettable");
                return;
            }
        }

        #endregion // Properties
        #region Implementation of INotifyPropertyChanged

        protected void OnPropertyChanged(String info)
        {
            // Skips raising the event when nothing is subscribed.
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(info));
            }
        }

        #endregion // Implementation of INotifyPropertyChanged
    }
}
