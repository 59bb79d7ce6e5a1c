/*
 * Lets an operator turn maintenance mode for the current plant on for one of three preset
 * intervals, or off, after a yes/no confirmation. Each of the four buttons sets m_interval and
 * settingMainteinance, then shows the shared m_MessageBox. On Yes, its Closed handler starts the
 * progress panel and calls UIEngine.BeginSetMaitenance. The result arrives through
 * SetMaintenanceCompleted: success records the new state on CurrentPlant and closes the dialog,
 * while failure hides the progress panel and shows an error. Both event handlers are subscribed
 * just before use and unsubscribe on entry, so each runs once per request.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Collections.ObjectModel;
using System.Windows.Media;

namespace SelriVo.Runtime.Controls
{
    public partial class MaintenanceDialog : ChildWindow
    {
        private ObservableCollection<StatisticItem> m_items;
        private MessageBox m_MessageBox;

        void Init()
        {
            //Inserisce merged dictionary
            ResourceDictionary rsrc = new ResourceDictionary();
            rsrc.Source = new Uri("/SelriVo.Runtime;Component/Controls/DialogTheme.xaml", UriKind.Relative);
            Resources.MergedDictionaries.Add(rsrc);

            //Imposta Style della finestra
            this.Style = (Style)Resources["DialogWindowStyle"];
            this.Closing += new EventHandler<System.ComponentModel.CancelEventArgs>(MaintenanceDialog_Closing);

            //Titolo della finestra
            this.Title = "Manutenzione";

            m_MessageBox = new MessageBox();

            // The progress panel starts stopped and hidden; it is shown only while a request is
            // pending.
            this.progresspanel.Stop();
            this.progresspanel.Visibility = Visibility.Collapsed;

            this.btnDisable.Click += new RoutedEventHandler(btn_Click);
            this.btn1.Click += new RoutedEventHandler(btn_Click);
            this.btn2.Click += new RoutedEventHandler(btn_Click);
            this.btn3.Click += new RoutedEventHandler(btn_Click);

            // The label reflects the plant's current maintenance flag, with red text when it is on
            // and black when it is off.
            if (RuntimeHelper.UIEngine.CurrentPlant.Maintenance)
            {
                this.lblMes.Foreground = new SolidColorBrush(Colors.Red);
                this.lblMes.Text = Strings.STRING_MAINTENANCEENABLE;
            }
            else
            {
                this.lblMes.Foreground = new SolidColorBrush(Colors.Black);
                this.lblMes.Text = Strings.STRING_MAINTENANCEDISABLE;
            }


            this.btnExit.Click += new RoutedEventHandler(btnExit_Click);

            m_items = new ObservableCollection<StatisticItem>();

                 
        }

        /// <summary>
        /// m_interval and settingMainteinance carry the chosen request from btn_Click through the
        /// confirmation to the completion handler.
        /// </summary>
        private int m_interval=0;

        private bool settingMainteinance;

        private void btn_Click(object sender, RoutedEventArgs e)
        {
            m_interval = 0;
            // The disable button and any unknown sender give 0; btn1, btn2 and btn3 give 3600,
            // 10800 and 28800, which are passed unchanged to BeginSetMaitenance.
            if (sender == btnDisable)
                m_interval = 0;
            else
                if (sender == btn1)
                    m_interval = 3600;
                else
                    if (sender == btn2)
                        m_interval = 10800;
                    else
                        if (sender == btn3)
                            m_interval = 28800;
                        else
                            m_interval = 0;

            // A positive interval means switching maintenance on and 0 means switching it off;
            // only the question text and the flag differ.
            if (m_interval > 0)
            {
                settingMainteinance = true;
                m_MessageBox.Closed += new EventHandler(m_MessageBox_Closed);
                m_MessageBox.ShowDialog(Strings.QUESTION_SETMAINTENANCE, Strings.CAPTION_MAINTENANCE, MessageBox.MessageBoxButtons.YesNo, MessageBox.MessageBoxIcons.Question);
            }
            else
            {
                settingMainteinance = false;
                m_MessageBox.Closed += new EventHandler(m_MessageBox_Closed);
                m_MessageBox.ShowDialog(Strings.QUESTION_SETNOMAINTENANCE, Strings.CAPTION_MAINTENANCE, MessageBox.MessageBoxButtons.YesNo, MessageBox.MessageBoxIcons.Question);
            }
        }
        
        private void m_MessageBox_Closed(object sender, EventArgs e)
        {
            // Removing a newly created delegate works because delegates compare by target and
            // method, so this detaches the one added in btn_Click.
            m_MessageBox.Closed -= new EventHandler(m_MessageBox_Closed);
            // Answering No does nothing further and leaves the dialog open.
            if (m_MessageBox.DialogResult == true)
            {
                this.progresspanel.ProgressMessage = Strings.MESSAGE_SAVINGMAINTENANCE;
                this.progresspanel.Start();
                this.progresspanel.Visibility = Visibility.Visible;
 
                  SelriVo.Runtime.RuntimeHelper.UIEngine.SetMaintenanceCompleted += new UIEngine.SetMaintenanceCompletedDelegate(UIEngine_SetMaintenanceCompleted);
                  SelriVo.Runtime.RuntimeHelper.UIEngine.BeginSetMaitenance(m_interval);

            }
        }

        private void UIEngine_SetMaintenanceCompleted(object sender, UIEngine.SetMaintenanceCompleted2EventArgs e)
        {
            SelriVo.Runtime.RuntimeHelper.UIEngine.SetMaintenanceCompleted -= new UIEngine.SetMaintenanceCompletedDelegate(UIEngine_SetMaintenanceCompleted);

            // The plant's flags change only after the call reports success, so a failed request
            // leaves CurrentPlant as it was.
            if (e.Result)
            {        
                this.DialogResult = true;
                RuntimeHelper.UIEngine.CurrentPlant.ChangeMaintenance = true;
                RuntimeHelper.UIEngine.CurrentPlant.Maintenance = settingMainteinance;
                m_MessageBox.ShowDialog(Strings.MESSAGE_SETMAINTENANCESUCCESS, Strings.CAPTION_MAINTENANCE, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Info);

         }
            else
            {
                // After a failure the dialog stays open, so the user can choose again or exit.
                this.progresspanel.Stop();
                this.progresspanel.Visibility = Visibility.Collapsed;
                m_MessageBox.ShowDialog(Strings.ERROR_CANNOTSETMAINTENANCE, Strings.CAPTION_MAINTENANCE, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Error);
            }
        }

        /// <summary>
        /// Gestisce l'evento Closing
        /// </summary>
        private void MaintenanceDialog_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {

        }
		
        private void btnExit_Click(object sender, RoutedEventArgs e)
        { 
            this.Close();
        }
		
        public MaintenanceDialog()
        {
            InitializeComponent();

            Init();
        }
    }
}
