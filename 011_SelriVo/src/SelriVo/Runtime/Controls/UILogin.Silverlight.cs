/*
 * Modal login dialog that checks a user against a minimum security level. The level-taking
 * constructor applies the dialog theme and shows the required level in the title. OK or Enter
 * subscribes to the engine's login reply and sends the credentials. The reply handler
 * unsubscribes, then either sets LoginChecked and closes the dialog, or warns and refocuses the
 * user name.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Media.Animation;
using SelriVo.Runtime.ScadaServices;
using System.Windows.Controls.Primitives;
using SelriVo.Runtime.Converters;

namespace SelriVo.Runtime.Controls
{
    public partial class UILogin : ChildWindow
    {
        /// <summary>
        /// Minimum level passed to Login. The parameterless constructor leaves it at the enum's
        /// default value.
        /// </summary>
        UserSecurityCategories m_mincategory;

        public UILogin()
        {
            InitializeComponent();
        }

        public UILogin(UserSecurityCategories mincategory)
        {
            InitializeComponent();

            ResourceDictionary dictResource = new ResourceDictionary();
            dictResource.Source = new Uri("/SelriVo.Runtime;Component/Controls/DialogTheme.xaml", UriKind.RelativeOrAbsolute);
            this.Resources.MergedDictionaries.Add(dictResource);

            this.Style = (Style)Resources["DialogWindowStyle"];
            
            
            m_mincategory = mincategory;
            UserLevelConverter converter = new UserLevelConverter();
            Title = string.Format(SelriVo.Runtime.Controls.Strings.CAPTION_MINLOGINLEVEL, (string)converter.Convert(mincategory, null, null, null));

            this.KeyDown += new KeyEventHandler(LoginPage_KeyDown);
        }

        void LoginPage_KeyDown(object sender, KeyEventArgs e)
        {
            // Enter reuses the OK path; the null arguments are never read.
            if (e.Key == Key.Enter)
                btnOk_Click(null, null);
        }

        private MessageBox m_MessageBox = new MessageBox();

        private void btnOk_Click(object sender, RoutedEventArgs e)
        {
            // Subscribed on each click and removed in the reply handler, so each request gets one
            // callback. Removal with a new delegate works because delegates compare by target and
            // method.
            RuntimeHelper.UIEngine.LoginCompleted += new UIEngine.LoginCompletedDelegate(UIEngine_LoginCompleted);
            RuntimeHelper.UIEngine.Login(txtUserName.Text, txtPassword.Password, m_mincategory);
        }

        void UIEngine_LoginCompleted(object sender, UIEngine.LoginCompletedArgs e)
        {
            RuntimeHelper.UIEngine.LoginCompleted -= new UIEngine.LoginCompletedDelegate(UIEngine_LoginCompleted);
            if (e.Success)
            {
                LoginChecked = true;
                Close();

            }
            else
            {
                LoginChecked = false;
                m_MessageBox.ShowDialog(SelriVo.Runtime.Controls.Strings.MESSAGE_WRITEDENIED, SelriVo.Runtime.Controls.Strings.CAPTION_WRITE, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Info);
                txtUserName.Focus();
            }

        }

        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            // Setting DialogResult closes the ChildWindow and leaves LoginChecked unchanged.
            this.DialogResult = false;
        }

        private bool m_LoginChecked=false;
        public bool LoginChecked
        {
            set { m_LoginChecked = value; }
            get { return m_LoginChecked; }
        }
    }
}
