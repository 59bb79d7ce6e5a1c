/*
 * Shows a Silverlight child window in which the signed-in user changes their username and
 * password. Init merges the dialog theme and applies its style, then fills the labels with
 * localized strings. It pre-fills both username boxes from the current user and makes Enter in
 * every text box act like OK. btnOk_Click runs local checks in a fixed order, shows a message and
 * focuses the offending box at the first failure, and once all pass it marks the dialog busy,
 * subscribes to the engine's completion event and starts the change. The completion handler
 * unsubscribes, clears the busy state and closes the window only on success; while busy, both OK
 * and Cancel do nothing.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Media.Animation;

namespace SelriVo.Runtime.Controls
{
    public partial class ModifyCredentialDialog : ChildWindow
    {
        /// <summary>
        /// Set while a credentials change request is outstanding; both button handlers return early
        /// while it is true, so a second request cannot start and Cancel cannot close the window
        /// before the completion handler runs.
        /// </summary>
        bool m_confirming = false;
        /// <summary>
        /// When true, the new password must differ from the old one, compared ignoring case.
        /// </summary>
        bool m_must = false;
        /// <summary>
        /// One instance reused for every error and confirmation message this dialog shows.
        /// </summary>
        MessageBox m_MessageBox;

        public ModifyCredentialDialog()
        {
            InitializeComponent();
            // The parameterless constructor turns the must-differ password check off.
            Init(false);
        }

        public ModifyCredentialDialog(bool must)
        {
            InitializeComponent();
            Init(must);
        }
        /// <summary>
        /// Must run after InitializeComponent, because it writes to the named controls created
        /// there.
        /// </summary>
        public void Init(bool must)
        {
            ResourceDictionary d = new ResourceDictionary();
            d.Source = new Uri("/SelriVo.Runtime;Component/Controls/DialogTheme.xaml", UriKind.Relative);
            Resources.MergedDictionaries.Add(d);
            // The theme dictionary is merged just before this lookup so that a DialogWindowStyle
            // defined in it can be found.
            Style = (Style)Resources["DialogWindowStyle"];

            m_must = must;
            m_MessageBox = new MessageBox();
            // translate
            Title = ((string)Strings.STRING_MODIFYACCOUNT);
            lblNewUsername.Text = ((string)Strings.STRING_NEWUSERNAME);
            lblNewPassword.Text = ((string)Strings.STRING_NEWPASSWORD);
            lblUsername.Text = ((string)Strings.STRING_OLDUSERNAME);
            lblRepeatNewPassword.Text = ((string)Strings.STRING_REPEATNEWPASSWORD);
            btnCancel.Text = ((string)Strings.CAPTION_EXIT);

            Title += " - " +  RuntimeHelper.UIEngine.CurrentUser.Name;

            // Both username boxes start with the current username, so a user who changes only the
            // password can leave them untouched.
            txtOldUserName.Text = RuntimeHelper.UIEngine.CurrentUser.UserName;
            txtNewUserName.Text = RuntimeHelper.UIEngine.CurrentUser.UserName;

            // Every credential box routes Enter to the OK logic.
            txtOldUserName.KeyDown += new KeyEventHandler(Text_KeyDown);
            txtNewUserName.KeyDown += new KeyEventHandler(Text_KeyDown);
            txtRepeatPassword.KeyDown += new KeyEventHandler(Text_KeyDown);
            txtOldPassword.KeyDown += new KeyEventHandler(Text_KeyDown);
            txtNewPassword.KeyDown += new KeyEventHandler(Text_KeyDown);
        }

        private void Text_KeyDown(object sender, KeyEventArgs e)
        {
            // Other keys pass through unhandled.
            if (e.Key == Key.Enter)
                btnOk_Click(this, new RoutedEventArgs());
        }

        private void btnOk_Click(object sender, RoutedEventArgs e)
        {
            // Also blocks Enter presses while a request is pending.
            if (m_confirming)
                return;

            // The old password is not part of this emptiness check; an empty old password fails
            // the next check only when the current user has a stored password.
            if (txtNewUserName.Text == "" || txtOldUserName.Text == "" || txtNewPassword.Password == "" || txtRepeatPassword.Password == "")
            {
                m_MessageBox.ShowDialog(
                Strings.ERROR_MISSINGCREDENTIALSFIELDS,
                Strings.CAPTION_MODIFYCREDENTIALS,
                MessageBox.MessageBoxButtons.OK,
                MessageBox.MessageBoxIcons.Error);
            }
            else
                if (RuntimeHelper.UIEngine.CurrentUser.Password != null && txtOldPassword.Password.ToUpper() != RuntimeHelper.UIEngine.CurrentUser.Password.ToUpper())
                {
                    // Reached when the user has a stored password and the typed old password
                    // differs from it ignoring case; with a null stored password this whole check
                    // is skipped.
                    m_MessageBox.ShowDialog(
                    Strings.ERROR_CREDENTIALSBADPASSWORD,
                    Strings.CAPTION_MODIFYCREDENTIALS,
                    MessageBox.MessageBoxButtons.OK,
                    MessageBox.MessageBoxIcons.Error);

                    txtOldPassword.Focus();
                }
                else
                    if (txtOldUserName.Text.ToUpper() != RuntimeHelper.UIEngine.CurrentUser.UserName.ToUpper())
                    {
                        // The old username is also compared ignoring case; it reuses the
                        // bad-password message but puts focus on the username box.
                        m_MessageBox.ShowDialog(
                        Strings.ERROR_CREDENTIALSBADPASSWORD,
                        Strings.CAPTION_MODIFYCREDENTIALS,
                        MessageBox.MessageBoxButtons.OK,
                        MessageBox.MessageBoxIcons.Error);

                        txtOldUserName.Focus();
                    }
                    else
                        if (txtNewPassword.Password.ToUpper() != txtRepeatPassword.Password.ToUpper())
                        {
                            // The repeat only has to match ignoring case, so "abc" and "ABC" pass
                            // this check.
                            m_MessageBox.ShowDialog(
                            Strings.ERROR_REPEATPASSWORD,
                            Strings.CAPTION_MODIFYCREDENTIALS,
                            MessageBox.MessageBoxButtons.OK,
                            MessageBox.MessageBoxIcons.Error);

                            txtRepeatPassword.Focus();
                        }
                        else
                            if (m_must && txtNewPassword.Password.ToUpper() == txtOldPassword.Password.ToUpper())
                            {
                                // Only checked when the dialog was opened with must set to true.
                                m_MessageBox.ShowDialog(
                                Strings.ERROR_PASSWORDMUSTBEDIFFERENT,
                                Strings.CAPTION_MODIFYCREDENTIALS,
                                MessageBox.MessageBoxButtons.OK,
                                MessageBox.MessageBoxIcons.Error);

                                txtNewPassword.Focus();
                            }
                            else
                            {
                                // Set before subscribing and calling, so any OK or Cancel arriving
                                // before the result is ignored.
                                m_confirming = true;

                                this.Cursor = Cursors.Wait;
                                // Subscribed once per request; the handler removes itself, and the
                                // busy flag keeps a second subscription from being added
                                // meanwhile.
                                RuntimeHelper.UIEngine.ChangeCredentialsCompleted += new UIEngine.ChangeCredentialsCompletedDelegate(HMIEngine_ChangeCredentialsCompleted);
                                // Sends the old credentials exactly as typed; the outcome comes
                                // back through ChangeCredentialsCompleted.
                                RuntimeHelper.UIEngine.ChangeCredentials(txtOldUserName.Text, txtOldPassword.Password, txtNewUserName.Text, txtNewPassword.Password);
                            }
        }

        void HMIEngine_ChangeCredentialsCompleted(object sender, UIEngine.ChangeCredentialsCompletedEventArgs e)
        {
            // Removing a new delegate instance works because delegates with the same target and
            // method compare equal, so this handler runs once per request.
            RuntimeHelper.UIEngine.ChangeCredentialsCompleted -= new UIEngine.ChangeCredentialsCompletedDelegate(HMIEngine_ChangeCredentialsCompleted);

            // Reset for every result, so after an error the user can edit the fields and press OK
            // again.
            m_confirming = false;
            this.Cursor = Cursors.Arrow;

            switch (e.Result)
            {
                case UIEngine.ChangeCredentialsCompletedEventArgs.Errors.None:
                    // Setting DialogResult closes the child window; the success message is shown
                    // after that.
                    this.DialogResult = true;

                    m_MessageBox.ShowDialog(
                    Strings.MESSAGE_CREDENTIALSMODIFIED,
                    Strings.CAPTION_MODIFYCREDENTIALS,
                    MessageBox.MessageBoxButtons.OK,
                    MessageBox.MessageBoxIcons.Info);
                    break;
                case UIEngine.ChangeCredentialsCompletedEventArgs.Errors.BadCredentials:
                    m_MessageBox.ShowDialog(
                    Strings.ERROR_BADCREDENTIALS,
                    Strings.CAPTION_MODIFYCREDENTIALS,
                    MessageBox.MessageBoxButtons.OK,
                    MessageBox.MessageBoxIcons.Error);

                    // Focus goes to the new username box for bad credentials as well as for a
                    // duplicate username.
                    txtNewUserName.Focus();
                    break;
                case UIEngine.ChangeCredentialsCompletedEventArgs.Errors.DuplicatedUsername:
                    m_MessageBox.ShowDialog(
                    Strings.ERROR_CREDENTIALSDUPLICATED,
                    Strings.CAPTION_MODIFYCREDENTIALS,
                    MessageBox.MessageBoxButtons.OK,
                    MessageBox.MessageBoxIcons.Error);

                    txtNewUserName.Focus();
                    break;
                // No focus change here; any result not listed in this switch leaves the dialog
                // open with no message.
                case UIEngine.ChangeCredentialsCompletedEventArgs.Errors.Others:
                    m_MessageBox.ShowDialog(
                    Strings.ERROR_CREDENTIALSOTHERS,
                    Strings.CAPTION_MODIFYCREDENTIALS,
                    MessageBox.MessageBoxButtons.OK,
                    MessageBox.MessageBoxIcons.Error);
                    break;
            }
        }

        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            if (m_confirming)
                return;

            // Closes the window with a false result, so the caller can tell that nothing was
            // changed.
            this.DialogResult = false;
        }
    }
}
