using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Media.Animation;
using System.ServiceModel;
using System.ServiceModel.Channels;
using SelriVo.Runtime.ScadaServices;
using System.Windows.Threading;
using SelriVo.Runtime.Converters;
using System.Reflection;
using System.Windows.Browser;

namespace SelriVo.Runtime.Controls
{
    public partial class UILogon : UserControl
    {
        public UserDescriptor ReloginUser;

        #region Init

        void Init()
        {
            txtPassword.Password = "";
            txtUserName.Text = "";

            lblUserName.Text = Strings.STRING_USERNAME;
            lblPassword.Text = Strings.STRING_PASSWORD;
            lblSWTitle.Text = Strings.STRING_SOFTWAREDESCRIPTION;

            StopProgress();
            RuntimeHelper.UIEngine.UserLogged += new UIEngine.UserLoggedDelegate(UIEngine_UserLogged);
            RuntimeHelper.UIEngine.OpenPlantCompleted += new UIEngine.OpenPlantCompletedDelegate(UIEngine_OpenPlantCompleted);

            RuntimeHelper.UIEngine.ClientConfigurationLoaded += new UIEngine.ClientConfigurationLoadedDelegate(UIEngine_ClientConfigurationLoaded);
            RuntimeHelper.UIEngine.ServiceConnected += new UIEngine.ServiceConnectedDelegate(UIEngine_ServiceConnected);
            RuntimeHelper.UIEngine.ServiceDisconnected += new UIEngine.ServiceDisconnectedDelegate(UIEngine_ServiceDisconnected);

            txtPassword.KeyDown += new KeyEventHandler(Login_KeyDown);
            txtUserName.KeyDown += new KeyEventHandler(Login_KeyDown);

            PlantListBorder.Visibility = Visibility.Collapsed;
            txtUserName.Focus();
        }

        internal void Dispose()
        {
            RuntimeHelper.UIEngine.UserLogged -= new UIEngine.UserLoggedDelegate(UIEngine_UserLogged);
            RuntimeHelper.UIEngine.OpenPlantCompleted -= new UIEngine.OpenPlantCompletedDelegate(UIEngine_OpenPlantCompleted);
            RuntimeHelper.UIEngine.ClientConfigurationLoaded -= new UIEngine.ClientConfigurationLoadedDelegate(UIEngine_ClientConfigurationLoaded);
            RuntimeHelper.UIEngine.ServiceConnected -= new UIEngine.ServiceConnectedDelegate(UIEngine_ServiceConnected);
            RuntimeHelper.UIEngine.ServiceDisconnected -= new UIEngine.ServiceDisconnectedDelegate(UIEngine_ServiceDisconnected);

        }

        void Login_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Enter)
            {
                btnLogin_Click(this, new RoutedEventArgs());
            }
        }

        void UIEngine_UserUnlogged(object sender, UIEngine.UserUnloggedEventArgs e)
        {
            RuntimeHelper.UIEngine.UserUnlogged -= new UIEngine.UserUloggedDelegate(UIEngine_UserUnlogged);
            RuntimeHelper.UIEngine.OpenLogon();
        }
        #endregion

        #region Click Buttons
        private void btnLogout_Click(object sender, RoutedEventArgs e)
        {
            RuntimeHelper.UIEngine.UserUnlogged += new UIEngine.UserUloggedDelegate(UIEngine_UserUnlogged);
            RuntimeHelper.UIEngine.Logout();
        }

        private void btnLogin_Click(object sender, RoutedEventArgs e)
        {


            if (!RuntimeHelper.UIEngine.Connected)
            {
                RuntimeHelper.UIEngine.Open();
                StartProgress(Strings.MESSAGE_PROGRESS_LOADINGCLIENTCONFIGURATION);
            }
            else
            {
                StartProgress(Strings.MESSAGE_LOGGING);
                RuntimeHelper.UIEngine.Login(txtUserName.Text, txtPassword.Password, UserSecurityCategories.Guest);

            }
        }

        private void btnInstall_Click(object sender, RoutedEventArgs e)
        {
            if (Application.Current.InstallState == InstallState.NotInstalled)
                Application.Current.Install();
        }
        #endregion

        #region Gestione Progress

        private void StartProgress(string Message)
        {
            txtProgressMessage.Text = Message;
            txtProgressMessage.Visibility = Visibility.Visible;

            stkUsernamePassword.Visibility = System.Windows.Visibility.Collapsed;
            imgUser.Visibility = System.Windows.Visibility.Collapsed;
            panProgress.Visibility = System.Windows.Visibility.Visible;

            panProgress.Start();
        }
        private void StopProgress()
        {
            txtProgressMessage.Visibility = Visibility.Collapsed;

            stkUsernamePassword.Visibility = System.Windows.Visibility.Visible;
            imgUser.Visibility = System.Windows.Visibility.Visible;
            panProgress.Visibility = System.Windows.Visibility.Collapsed;
            panProgress.Stop();
        }
        #endregion

        #region UIEngine Delegate Implementation

        void UIEngine_UserLogged(object sender, UIEngine.UserLoggedEventArgs e)
        {
            if (e.Logged)
            {
                SetMessage(Strings.MESSAGE_BROWSEPLANTS);
                RuntimeHelper.UIEngine.BrowsePlants();
            }
            else
            {
                StopProgress();

                if (e.LicenseLimit)
                {
                    SetMessage(Strings.ERROR_LICENSELIMIT_LICENSEEXPIRED);
                }
                else
                {
                    SetMessage(Strings.ERROR_UNKNOWUSER);
                }
                txtUserName.Focus();
            }
        }

        void UIEngine_ClientConfigurationLoaded(object sender, UIEngine.ClientConfigurationLoadedEventArgs e)
        {
            if (e.Success)
            {
                SetMessage(Strings.MESSAGE_PROGRESS_CONNECTINGTOSERVICE);
            }
            else
            {
                StopProgress();
                SetMessage(Strings.ERROR_LOADCLIENTCONFIGURATIONFAILED);
                txtUserName.Focus();
            }
        }

        void UIEngine_ServiceDisconnected(object sender, UIEngine.ServiceDisconnectedEventArgs e)
        {
            StopProgress();
            SetMessage(Strings.ERROR_SERVICEDISCONNECTED);
            txtUserName.Focus();

        }
        void UIEngine_ServiceConnected(object sender, UIEngine.ServiceConnectedEventArgs e)
        {
            if (e.Connected)
            {
                StartProgress(Strings.MESSAGE_LOGGING);
                RuntimeHelper.UIEngine.Login(txtUserName.Text, txtPassword.Password, UserSecurityCategories.Guest);
            }
            else
            {
                StopProgress();
                SetMessage(Strings.ERROR_SERVICECONNECTEDFAILED);
                txtUserName.Focus();

            }
        }
        void UIEngine_OpenPlantCompleted(object sender, UIEngine.OpenPlantCompletedEventArgs e)
        {

            if (e.Success)
            {
                StopProgress();
                txtProgressMessage.Visibility = Visibility.Collapsed;
                if (m_refreshtimer!=null)
                m_refreshtimer.Tick -= new EventHandler(m_refreshtimer_Tick);
                RuntimeHelper.UIEngine.OpenDesktop();
            }
            else
            {
                StopProgress();
                if (e.LicenseLimits == true)
                {
                    SetMessage(string.Format(Strings.ERROR_LICENSELIMIT_MAXCLIENTSREACHED, e.PlantName));
                }
                else
                {
                    SetMessage(string.Format(Strings.ERROR_PLANTUNVAILABLE, e.PlantName));
                }
                txtUserName.Focus();
            }

        }

        private void SetMessage(string Message)
        {
            txtProgressMessage.Visibility = Visibility.Visible;
            txtProgressMessage.Text = Message;
        }
        #endregion

        bool m_plantlistdoubleclick = false;
        DispatcherTimer m_plantslisttimer;

        DispatcherTimer m_refreshtimer;
        public UILogon()
        {
            InitializeComponent();
            Init();

            m_plantslisttimer = new DispatcherTimer();
            m_plantslisttimer.Interval = TimeSpan.FromMilliseconds(500);
            m_plantslisttimer.Tick += new EventHandler(m_plantslisttimer_Tick);
            this.Loaded += new RoutedEventHandler(LogonPage_Loaded);



            RuntimeHelper.UIEngine.BrowsePlantCompleted += new UIEngine.BrowsePlantCompletedDelegate(UIEngine_BrowsePlantCompleted);

            Assembly curAssembly = Assembly.GetExecutingAssembly();
            AssemblyName curName = new AssemblyName(curAssembly.FullName);
            txtVersion.Text = "Ver " + curName.Version.ToString(3);

            if (RuntimeHelper.UIEngine.CurrentUser != null)
            {
                UIEngine.BrowsePlantCompletedEventArgs args = new UIEngine.BrowsePlantCompletedEventArgs(true);
                stkUsernamePassword.Visibility = System.Windows.Visibility.Collapsed;
                UIEngine_BrowsePlantCompleted(this, args);

            }

        }

        void LogonPage_Loaded(object sender, RoutedEventArgs e)
        {

#if !DEBUG_DISABLE_AUTOLOGIN
            if (RuntimeHelper.UIEngine.InitialUserName != "" && RuntimeHelper.UIEngine.InitialPassword != "")
            {

                txtUserName.Text = RuntimeHelper.UIEngine.InitialUserName;
                txtPassword.Password = RuntimeHelper.UIEngine.InitialPassword;

                DispatcherTimer tmr = new DispatcherTimer();
                tmr.Interval = TimeSpan.FromSeconds(1.5);
                tmr.Tick += new EventHandler(tmr_Tick);
                tmr.Start();

            }
            else
#endif
            {
                if (RuntimeHelper.UIEngine.m_LocalSettings.RememberUsername)
                    txtUserName.Text = RuntimeHelper.UIEngine.m_LocalSettings.Username;
                if (RuntimeHelper.UIEngine.m_LocalSettings.RememberPassword)
                    txtPassword.Password = RuntimeHelper.UIEngine.m_LocalSettings.Password;
            }

        }

        void tmr_Tick(object sender, EventArgs e)
        {
            (sender as DispatcherTimer).Stop();

            btnLogin_Click(null, null);

        }
        void UIEngine_BrowsePlantCompleted(object sender, UIEngine.BrowsePlantCompletedEventArgs e)
        {
            RuntimeHelper.UIEngine.BrowsePlantCompleted -= new UIEngine.BrowsePlantCompletedDelegate(UIEngine_BrowsePlantCompleted);
            if (e.Success)
            {
                string plantname = "";
                string appname = "";
                if (RuntimeHelper.UIEngine.HasOnePlantOnly(ref appname, ref plantname))
                {
                    bool runtime;
                    if (RuntimeHelper.UIEngine.OpenPlant(appname, out runtime))
                    {
                        if (runtime) SetMessage(string.Format(Strings.MESSAGE_LOADPLANT, plantname));
                        else SetMessage(string.Format(Strings.MESSAGE_LOADPLANTWITHOUTRESOURCES, plantname)); 
                    }
                    else
                    {
                        SetMessage(string.Format(Strings.ERROR_PLANTUNVAILABLE, plantname));
                    }
                }
                else
                {
                    SetMessage(Strings.MESSAGE_CHOICEPLANT);
                    UserBorder.Visibility = Visibility.Collapsed;
                    PlantListBorder.Visibility = Visibility.Visible;

                    lstPlantList.ItemsSource = RuntimeHelper.UIEngine.BrowsedPlants;

                    m_refreshtimer = new DispatcherTimer();
                    m_refreshtimer.Interval = TimeSpan.FromSeconds(5);
                    m_refreshtimer.Tick += new EventHandler(m_refreshtimer_Tick);
                    m_refreshtimer.Start();
                }
            }
            else
            {
                StopProgress();
                RuntimeHelper.UIEngine.BrowsePlantCompleted += new UIEngine.BrowsePlantCompletedDelegate(UIEngine_BrowsePlantCompleted);
                SetMessage(Strings.ERROR_PLANTSUNVAILABLE);
                txtUserName.Focus();
            }
        }

        void m_refreshtimer_Tick(object sender, EventArgs e)
        {
            RuntimeHelper.UIEngine.RefreshSession();
        }


        void lstPlantList_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            if (!m_plantlistdoubleclick)
            {
                m_plantlistdoubleclick = true;
                m_plantslisttimer.Start();
            }
            else
            {
                m_plantslisttimer.Stop();
                m_plantlistdoubleclick = false;
                SelectPlant();
            }
        }

        void m_plantslisttimer_Tick(object sender, EventArgs e)
        {
            m_plantlistdoubleclick = false;
        }

        void SelectPlant()
        {
            if (lstPlantList.SelectedItem != null)
            {
                string appname = (lstPlantList.SelectedItem as Plant).ApplicationName;
                string plantname = (lstPlantList.SelectedItem as Plant).Name;
                bool runtime;
                if (RuntimeHelper.UIEngine.OpenPlant(appname, out runtime))
                {
                    if (runtime) SetMessage(string.Format(Strings.MESSAGE_LOADPLANT, plantname));
                    else SetMessage(string.Format(Strings.MESSAGE_LOADPLANTWITHOUTRESOURCES, plantname));
                    UserBorder.Visibility = Visibility.Visible;
                    PlantListBorder.Visibility = Visibility.Collapsed;
                }
                else
                {
                    SetMessage(string.Format(Strings.ERROR_PLANTUNVAILABLE, plantname));
                }
            }
        }
    }

}
