/*
 * Dialog for editing the alarm configuration and its notification recipients, which are loaded
 * from and saved back through RuntimeHelper.UIEngine asynchronously. The constructor subscribes to
 * the load-completed event, starts the load and shows a progress panel. The load handler binds the
 * returned lists to the two grids and locks columns according to the license and the user level.
 * OK checks the recipients for unique names and valid email and telephone formats, then starts an
 * asynchronous save, and m_confirming blocks OK and Cancel until the save-completed handler runs.
 * Add and Delete change m_recipients in place, and Add is capped by the license's recipient limit.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Media.Animation;
using System.Collections.Generic;
using SelriVo.Runtime.ScadaServices;
using System.Text.RegularExpressions;

namespace SelriVo.Runtime.Controls
{
    /// <summary>
    /// Finestra di dialogo utilizzata per la configurazione degli allarmi
    /// </summary>
    public partial class AlarmsCfgDialog : Window
    {
        //--- Variabili specifiche per il componente --------
        private MessageBox m_MessageBox;

        /// <summary>
        /// Set while validation and the save are in progress; OK and Cancel return early while it
        /// is true.
        /// </summary>
        private bool m_confirming = false;

        //--- Variabili/Strutture private -------------------

        private List<AlarmConfigDescriptor> m_alarms;
        /// <summary>
        /// The same list instance is bound to grdRecipients, so edits made in the grid, Add and
        /// Delete all land in what OK validates and saves.
        /// </summary>
        private List<RecipientDescriptor> m_recipients;

        //-----------------------------------------
        //--- COSTRUTTORI
        public AlarmsCfgDialog()
        {
            InitializeComponent();

            // The theme dictionary is merged before the style lookup below, because
            // DialogWindowStyle is only found through it.
            ResourceDictionary dict = new ResourceDictionary();
            dict.Source = new System.Uri("/SelriVo.Runtime;Component/Controls/DialogTheme.xaml", UriKind.Relative);
            this.Resources.MergedDictionaries.Add(dict);
            this.Style = (Style)this.Resources["DialogWindowStyle"];

            // Subscribing before the call keeps the handler in place even if completion is raised
            // at once.
            RuntimeHelper.UIEngine.LoadAlarmsConfigurationCompleted += HMIEngine_LoadAlarmsConfigurationCompleted;
            RuntimeHelper.UIEngine.LoadAlarmsConfiguration();

            grdAlarms.ItemsSource = null;
            grdRecipients.ItemsSource = null;

            m_MessageBox = new MessageBox();

            // The panel stays visible until the load-completed handler stops it, whether the load
            // succeeded or not.
            progresspanel.Visibility = Visibility.Visible;
            progresspanel.ProgressMessage = Strings.MESSAGE_LOADINGALARMCONFIGURATION;
            progresspanel.Start();
        }

        void HMIEngine_LoadAlarmsConfigurationCompleted(object sender, UIEngine.LoadAlarmsConfigurationCompletedEventArgs e)
        {
            // Detached first so this handler runs only once for this subscription.
            RuntimeHelper.UIEngine.LoadAlarmsConfigurationCompleted -= HMIEngine_LoadAlarmsConfigurationCompleted;

            if (e.Result)
            {
                // On failure the lists stay null and the grids empty; Add would then act on a null
                // m_recipients.
                m_alarms = e.Alarms;
                m_recipients = e.Recipients;

                grdAlarms.ItemsSource = m_alarms;
                grdRecipients.ItemsSource = m_recipients;

                // Columns are addressed by position, so these indices depend on the column order
                // in the XAML. Column 4 becomes read-only when the license has no SMS.
                if (!RuntimeHelper.UIEngine.CurrentLicense.SMSEnabled) grdAlarms.Columns[4].IsReadOnly = true;

                // Column 2 is locked for any logged-in user below Admin; with no current user it
                // stays editable.
                if (RuntimeHelper.UIEngine.CurrentUser != null && RuntimeHelper.UIEngine.CurrentUser.Level != UserSecurityCategories.Admin)
                    grdAlarms.Columns[2].IsReadOnly = true;
            }

            progresspanel.Stop();
            progresspanel.Visibility = Visibility.Collapsed;
            this.UpdateLayout();
        }
        
        private void btnOk_Click(object sender, RoutedEventArgs e)
        {
            // m_recipients stays null until a successful load, so OK does nothing before then.
            if (m_confirming || m_recipients == null) return;

            m_confirming = true;
            this.Cursor = Cursors.Wait;
            
            bool dup = false;
            bool wrongmail = false;
            bool wrongtel = false;
            RecipientDescriptor r;
            // Pairwise scan: each recipient skips itself by reference, then is compared to the
            // others by exact Name. For example, two added rows both left as "Nuovo Destinatario"
            // set dup.
            foreach (RecipientDescriptor dr in m_recipients)
            {
                r = dr;
                foreach (RecipientDescriptor dc in m_recipients)
                    if (r != dc)
                        if (r.Name == dc.Name)
                            dup = true;
            }

            // Email is upper-cased before matching because the pattern lists only A-Z letters; the
            // final suffix must have 2 to 4 letters.
            Regex mailRW = new Regex(@"\b[A-Z0-9._%+-]+@[A-Z0-9.-]+\.[A-Z]{2,4}\b");
            // Phone values need a run of digits, optionally after plus signs; empty email or phone
            // values skip their check.
            Regex telRW= new Regex(@"\b\+*[0-9]+\b");
            // Stops at the first recipient with a bad value, and checks email before telephone.
            foreach (RecipientDescriptor dr in m_recipients)
            {
                r = dr;
                if(!string.IsNullOrEmpty(r.Email) && !mailRW.IsMatch(r.Email.ToUpper()))
                {
                    wrongmail = true; break;
                }
                if (!string.IsNullOrEmpty(r.TelephoneNumber) && !telRW.IsMatch(r.TelephoneNumber))
                {
                    wrongtel = true; break;
                }                
            }

            // Only one error is shown, with duplicates first, then email, then telephone;
            // m_confirming is reset so OK can be pressed again after a correction.
            if (dup)
            {
                (m_MessageBox = new MessageBox()).ShowDialog(Strings.ERROR_RECIPIENTALREADYEXISTS, Strings.CAPTION_RECIPIENTS, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Error);
                m_confirming = false;
            }
            else if(wrongmail)
            {
                (m_MessageBox = new MessageBox()).ShowDialog(Strings.ERROR_RECIPIENTBADEMAIL, Strings.CAPTION_RECIPIENTS, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Error);
                m_confirming = false;
            }
            else if(wrongtel)
            {
                (m_MessageBox = new MessageBox()).ShowDialog(Strings.ERROR_RECIPIENTBADTELEPHONE, Strings.CAPTION_RECIPIENTS, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Error);
                m_confirming = false;
            }
            else
            {
                // m_confirming stays true from here on and is cleared only in the save-completed
                // handler.
                progresspanel.Visibility = Visibility.Visible;
                progresspanel.ProgressMessage = Strings.MESSAGE_SAVINGALARMCONFIGURATION;
                progresspanel.Start();
                
                RuntimeHelper.UIEngine.SaveAlarmsConfigurationCompleted += UIEngine_SaveAlarmsConfigurationCompleted;
                RuntimeHelper.UIEngine.SaveAlarmsConfiguration(m_alarms, m_recipients);
            }

        }

        void UIEngine_SaveAlarmsConfigurationCompleted(object sender, UIEngine.SaveAlarmsConfigurationCompletedEventArgs e)
        {            
            // Detached so this handler runs once for this save; a later OK subscribes again.
            RuntimeHelper.UIEngine.SaveAlarmsConfigurationCompleted -= UIEngine_SaveAlarmsConfigurationCompleted;
            m_confirming = false;
            this.Cursor = Cursors.Arrow;

            progresspanel.Stop();
            progresspanel.Visibility = Visibility.Collapsed;
            
            // DialogResult is set to true only on success; on failure it stays unset, so the user
            // can retry from the open dialog.
            if (e.Result)
            {
                this.DialogResult = true;

                (m_MessageBox = new MessageBox()).ShowDialog(Strings.MESSAGE_ALARMCONFIGURATIONMODIFIED, Strings.CAPTION_ALARMCONFIGURATION, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Info);
            }
            else
            {
                (m_MessageBox = new MessageBox()).ShowDialog(Strings.ERROR_CANNOTSAVEALARMCONFIGURATION, Strings.CAPTION_ALARMCONFIGURATION, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Error);
            }
        }

        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            // Ignored while a save is pending, so the dialog cannot be dismissed before the save
            // result arrives.
            if (m_confirming) return;
            this.DialogResult = false;

        }
        
        private void btnAdd_Click(object sender, RoutedEventArgs e)
        {
            // Adding is allowed only while the count is below the licensed maximum. For example,
            // with MaxRecipients 5 and 5 recipients, the license error is shown.
            if (RuntimeHelper.UIEngine.CurrentLicense.MaxRecipients>m_recipients.Count)
            {
                RecipientDescriptor r = new RecipientDescriptor();
                r.Name = "Nuovo Destinatario";
                m_recipients.Add(r);
                
                grdRecipients.UpdateLayout();
                grdRecipients.SelectedItem = r;
            }
            else
            {
                (m_MessageBox = new MessageBox()).ShowDialog(Strings.ERROR_INVALIDLICENSE, Strings.CAPTION_LICENSE, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Error);
            }
        }

        private void btnDelete_Click(object sender, RoutedEventArgs e)
        {
            // Without a selected row the button does nothing.
            if (null != grdRecipients.SelectedItem)
            {
                // A closed WPF window cannot be shown again, so each message takes a new box.
                m_MessageBox = new MessageBox();
                // The handler reads m_MessageBox, so it relies on the field still holding this box
                // when it closes.
                m_MessageBox.Closed += new EventHandler(DeleteRecipient_Closed);
                m_MessageBox.ShowDialog(Strings.QUESTION_DELETERECIPIENT, Strings.CAPTION_RECIPIENTS, MessageBox.MessageBoxButtons.YesNo, MessageBox.MessageBoxIcons.Question);
            }
        }


        void DeleteRecipient_Closed(object sender, EventArgs e)
        {
            m_MessageBox.Closed -= DeleteRecipient_Closed;
                        
            // DialogResult is a nullable bool; only an explicit true (Yes) deletes, and any other
            // result leaves the list unchanged.
            if (m_MessageBox.DialogResult == true)
            {
                // Removes the row selected at the moment the box closes.
                m_recipients.Remove((RecipientDescriptor)grdRecipients.SelectedItem);
                // List<T> raises no change notifications, so the source is cleared and set again
                // to make the grid drop the removed row.
                grdRecipients.ItemsSource = null;
                grdRecipients.ItemsSource = m_recipients;
            }
        }
    }
}
