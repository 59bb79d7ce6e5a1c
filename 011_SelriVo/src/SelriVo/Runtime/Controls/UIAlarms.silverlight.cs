/*
 * Shows the alarm log in a seven-column grid: it labels the column headers from Strings, asks the
 * shared UIEngine for the log, and binds the returned alarms to the grid when the read succeeds.
 * Disposed detaches the completion handler, once.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Media.Animation;
using SelriVo.Runtime.Converters;


namespace SelriVo.Runtime.Controls
{
    public partial class UIAlarms
    {
        /// <summary>
        /// Set by Disposed so its teardown runs only once.
        /// </summary>
        private bool m_disposing;

        public UIAlarms()
        {
            InitializeComponent();

            Init();
        }

        public void Init()
        {
            // The handler is attached before the request, so a completion raised while
            // GetAlarmsLog runs still reaches this control.
            RuntimeHelper.UIEngine.AlarmsLogReadCompleted += new UIEngine.AlarmsLogReadCompletedDelegate(UIEngine_AlarmsLogReadCompleted);
            RuntimeHelper.UIEngine.GetAlarmsLog();

            this.MouseLeftButtonDown += new MouseButtonEventHandler(UIAlarms_MouseLeftButtonDown);

            // The grid must define at least seven columns, or these index lookups throw.
            grid.Columns[0].Header = Strings.STRING_ALARMSTATE;
            grid.Columns[1].Header = Strings.STRING_ALARMDATETIME;
            grid.Columns[2].Header = Strings.STRING_ALARMDEVICEDATETIME;
            grid.Columns[3].Header = Strings.STRING_ALARMDURATION;
            grid.Columns[4].Header = Strings.STRING_ALARMDESCRIPTION;
            grid.Columns[5].Header = Strings.STRING_ALARMUSER;
            grid.Columns[6].Header = Strings.STRING_ALARMSOURCE;
        }

        void UIAlarms_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Marks the click handled so it does not route on to parent elements.
            e.Handled = true;
        }

        void UIEngine_AlarmsLogReadCompleted(object sender, UIEngine.AlarmsLogReadCompletedEventArgs e)
        {
            // After a failed read, the grid keeps whatever it showed before.
            if (e.Result)
            {
                grid.ItemsSource = e.Alarms;
            }
        }

        public void Disposed()
        {
            if (!m_disposing)
            {
                RuntimeHelper.UIEngine.AlarmSpeedUp(false);

                m_disposing = true;

                // A fresh delegate can remove the handler because delegates for the same method
                // and target compare equal.
                RuntimeHelper.UIEngine.AlarmsLogReadCompleted -= new UIEngine.AlarmsLogReadCompletedDelegate(UIEngine_AlarmsLogReadCompleted);
            }
        }
    }
}
