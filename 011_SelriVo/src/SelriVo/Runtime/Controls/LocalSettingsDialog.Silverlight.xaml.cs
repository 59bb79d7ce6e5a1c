/*
 * Lets the user choose whether the login username and password are remembered and whether
 * resources are reloaded, by editing the shared UIEngine.m_LocalSettings object. The constructor
 * fills the check boxes from those settings. Save copies them back, stores or clears the
 * credentials and persists everything with SaveLocalSettings, while Exit closes without writing
 * anything.
 */
using System;
using System.Windows;
using System.Windows.Controls;


namespace SelriVo.Runtime.Controls
{
    public partial class LocalSettingsDialog : ChildWindow
    {
        private MessageBox m_MessageBox;

        void Init()
        {
            //Inserisce merged dictionary
            ResourceDictionary rsrc = new ResourceDictionary();
            rsrc.Source = new Uri("/SelriVo.Runtime;Component/Controls/DialogTheme.xaml", UriKind.Relative);
            Resources.MergedDictionaries.Add(rsrc);

            //Imposta Style della finestra
            this.Style = (Style)Resources["DialogWindowStyle"];

            //Titolo della finestra
            this.Title = "Impostazioni Locali";

            m_MessageBox = new MessageBox();

            this.btnExit.Click += new RoutedEventHandler(btnExit_Click);
            this.btnSave.Click += new RoutedEventHandler(btnSave_Click);

            this.chkRememberUsername.IsChecked = RuntimeHelper.UIEngine.m_LocalSettings.RememberUsername;
            this.chkRememberPassword.IsChecked = RuntimeHelper.UIEngine.m_LocalSettings.RememberPassword;


        }

        private void btnSave_Click(object sender, RoutedEventArgs e)
        {
            // IsChecked.Value throws InvalidOperationException if a box is left indeterminate
            // (null), so the boxes are expected to be two-state.
            RuntimeHelper.UIEngine.m_LocalSettings.RememberUsername = this.chkRememberUsername.IsChecked.Value;
            RuntimeHelper.UIEngine.m_LocalSettings.RememberPassword = this.chkRememberPassword.IsChecked.Value;
            RuntimeHelper.UIEngine.m_LocalSettings.ReloadResources = this.chkReloadResources.IsChecked.Value;


            // The credentials come from the current user and are stored only when their flag is
            // on; otherwise they are overwritten with an empty string, so any previously
            // remembered value is cleared.
            if (RuntimeHelper.UIEngine.m_LocalSettings.RememberUsername)
            {
                RuntimeHelper.UIEngine.m_LocalSettings.Username = RuntimeHelper.UIEngine.CurrentUser.UserName;
            }
            else
                RuntimeHelper.UIEngine.m_LocalSettings.Username = "";

            if (RuntimeHelper.UIEngine.m_LocalSettings.RememberPassword)
            {
                RuntimeHelper.UIEngine.m_LocalSettings.Password = RuntimeHelper.UIEngine.CurrentUser.Password;
            }
            else
                RuntimeHelper.UIEngine.m_LocalSettings.Password = "";

            // Settings are persisted before closing, so if SaveLocalSettings throws, Close is not
            // reached.
            RuntimeHelper.UIEngine.SaveLocalSettings();


            this.Close();

        }


        private void btnExit_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        
        public LocalSettingsDialog()
        {
            InitializeComponent();
            Init();

            this.chkReloadResources.IsChecked = RuntimeHelper.UIEngine.m_LocalSettings.ReloadResources;
        }
    }
}
