/*
 * Displays the demo message in a dialog window styled from the shared dialog theme; the cancel
 * button closes it with a true result.
 */
using System.Windows;
using System.Windows.Controls;

namespace SelriVo.Runtime.Controls
{
    public partial class DemoLicense : Window
    {
        public DemoLicense(){
            InitializeComponent();
            ResourceDictionary content = new ResourceDictionary();
            content.Source = new System.Uri("/SelriVo.Runtime;Component/Controls/DialogTheme.xaml",
                                            System.UriKind.Relative);
            Resources.MergedDictionaries.Add(content);
            // This key is found through the dictionary merged just above, so the merge must come
            // first.
            this.Style = (Style)Resources["DialogWindowStyle"];
            txtMessage.Text = Strings.MESSAGE_DEMO;
        }

        private void btnCancel_Click(object sender, RoutedEventArgs e) {
            DialogResult = true;
        }
    }
}
