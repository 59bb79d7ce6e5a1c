/*
 * Shows a read-only summary of the current license and the signed-in user's password validity in a
 * themed dialog. The constructor builds three newline-separated strings side by side: one holds
 * the labels, one the colons and one the values. Each string goes into its own text block, so the
 * rows line up. All data is read from RuntimeHelper.UIEngine's CurrentLicense and CurrentUser when
 * the dialog is constructed, so both must be set before it is created. The only action is the
 * cancel handler, which closes the dialog.
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace SelriVo.Runtime.Controls
{
    public partial class LicenseDialog : Window
    {

        public LicenseDialog()
        {
            InitializeComponent();

            //Inserisce merged dictionary
            ResourceDictionary rsrc = new ResourceDictionary();
            // The theme is merged into this window's own Resources before the style lookup below,
            // since that lookup searches this dictionary and its merged children.
            rsrc.Source = new Uri("/SelriVo.Runtime;Component/Controls/DialogTheme.xaml", UriKind.Relative);
            Resources.MergedDictionaries.Add(rsrc);

            //Imposta Style della finestra
            this.Style = (Style)Resources["DialogWindowStyle"];
            
            // Every row appends exactly one newline to each of the three strings; a row that
            // skipped one would shift every following value against its label.
            string testoColonne = "";
            string testoContenuto = "";
            string testoSeparatori = "";

            testoColonne += "Data Rilascio\n";
            testoSeparatori += ":\n";
            // Dates are shown as short date plus long time, both formatted by the current culture.
            testoContenuto += SelriVo.Runtime.RuntimeHelper.UIEngine.CurrentLicense.LicenseStartDate.ToShortDateString() + " " + SelriVo.Runtime.RuntimeHelper.UIEngine.CurrentLicense.LicenseStartDate.ToLongTimeString();
            testoContenuto += "\n";
        
            testoColonne += "Data Termine\n";
            testoSeparatori += ":\n";
            testoContenuto += SelriVo.Runtime.RuntimeHelper.UIEngine.CurrentLicense.LicenseEndDate.ToShortDateString() + " " + SelriVo.Runtime.RuntimeHelper.UIEngine.CurrentLicense.LicenseEndDate.ToLongTimeString();
            testoContenuto += "\n";

            testoColonne += "Massimo numero di Clients\n";
            testoSeparatori += ":\n";
            testoContenuto += SelriVo.Runtime.RuntimeHelper.UIEngine.CurrentLicense.MaxClients;
            testoContenuto += "\n";

            testoColonne += "Massimo numero di Utenti\n";
            testoSeparatori += ":\n";
            testoContenuto += SelriVo.Runtime.RuntimeHelper.UIEngine.CurrentLicense.MaxUsers;
            testoContenuto += "\n";

            testoColonne += "Massimo numero di Destinatari\n";
            testoSeparatori += ":\n";
            testoContenuto += SelriVo.Runtime.RuntimeHelper.UIEngine.CurrentLicense.MaxRecipients;
            testoContenuto += "\n";

            testoColonne += "Abilitato ricezione SMS\n";
            testoSeparatori += ":\n";
            testoContenuto += (SelriVo.Runtime.RuntimeHelper.UIEngine.CurrentLicense.SMSEnabled ? "Si" : "No");
            testoContenuto += "\n";

            testoColonne += "SMS per mese\n";
            testoSeparatori += ":\n";
            testoContenuto += SelriVo.Runtime.RuntimeHelper.UIEngine.CurrentLicense.SMSperMonth;
            testoContenuto += "\n";


            testoColonne += "Nome Licenza\n";
            testoSeparatori += ":\n";
            testoContenuto += SelriVo.Runtime.RuntimeHelper.UIEngine.CurrentLicense.Name;
            testoContenuto += "\n";

            testoColonne += "Utente\n";
            testoSeparatori += ":\n";
            testoContenuto += SelriVo.Runtime.RuntimeHelper.UIEngine.CurrentUser.Name;
            testoContenuto += "\n";

            testoColonne += "Rilascio Password\n";
            testoSeparatori += ":\n";
            testoContenuto += SelriVo.Runtime.RuntimeHelper.UIEngine.CurrentUser.CredentialsStartDate.ToShortDateString() + " " + SelriVo.Runtime.RuntimeHelper.UIEngine.CurrentUser.CredentialsStartDate.ToLongTimeString();
            testoContenuto += "\n";

            testoColonne += "Durata Password\n";
            testoSeparatori += ":\n";
            // When CanExpired is false, both the duration row and the expiry row show a dash
            // instead of a value.
            if (SelriVo.Runtime.RuntimeHelper.UIEngine.CurrentUser.CanExpired)
                testoContenuto += SelriVo.Runtime.RuntimeHelper.UIEngine.CurrentUser.ExpiredDays;
            else
                testoContenuto += "-";
            testoContenuto += "\n";

            testoColonne += "Scadenza Password\n";
            testoSeparatori += ":\n";
            if (SelriVo.Runtime.RuntimeHelper.UIEngine.CurrentUser.CanExpired)
            {
                // Expiry is the credential start plus ExpiredDays whole days, keeping the time of
                // day: a start at 08:30 with ExpiredDays 30 gives 08:30 thirty days later.
                DateTime d = SelriVo.Runtime.RuntimeHelper.UIEngine.CurrentUser.CredentialsStartDate.Add(TimeSpan.FromDays(SelriVo.Runtime.RuntimeHelper.UIEngine.CurrentUser.ExpiredDays));
                testoContenuto += d.ToShortDateString() + " " + d.ToLongTimeString();
            }
            else
                testoContenuto += "-";
            testoContenuto += "\n";



            txtSeparator.Text = testoSeparatori;
            txtTitle.Text = testoColonne;
            txtContain.Text = testoContenuto;
        }

        private void CancelButton_Click(object sender, RoutedEventArgs e)
        {
            // Setting DialogResult closes the window when it was opened with ShowDialog.
            DialogResult = false;
        }
    }
}
