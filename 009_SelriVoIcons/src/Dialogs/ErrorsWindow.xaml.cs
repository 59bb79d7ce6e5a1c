/*
 * User control listing DialogError entries. DialogBase assigns its error list and calls Show when
 * a write is blocked, and Hide when it is not; the close element hides it directly.
 */
#define FORSILVERLIGHT
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Media.Animation;

namespace SelriVo.Icons.Dialogs
{
    public partial class ErrorsWindow : UserControl
    {
        private List<DialogError> m_errors;
        internal List<DialogError> Errors
        {
            get { return m_errors;}
            set
            {
                m_errors = value;
                // Clearing ItemsSource first makes the list rebuild even when the same list
                // instance is assigned again, as DialogBase does with its Errors list.
                this.lstErrors.ItemsSource = null;
                this.lstErrors.ItemsSource = value;
            }
        }

        public ErrorsWindow()
        {
            InitializeComponent();
            m_errors = new List<DialogError>();
            lblErrors.Text = Strings.STRING_FILLERRORS;
        }

        public void Show()
        {
            this.Visibility = Visibility.Visible;
        }
        public void Hide()
        {
            this.Visibility = Visibility.Collapsed;
        }

        private void Close_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            this.Hide();
        }
    }
}
