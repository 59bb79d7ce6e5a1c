/*
 * Shows a progress area made of a message text, a Wheel element, a Warning element and a progress
 * bar, driven by one storyboard. Start shows the wheel and bar and runs the animation; ShowWarning
 * stops the animation and swaps the wheel for the warning. Stop hides only the bar and halts the
 * animation, leaving the wheel or warning as it was.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Media.Animation;

namespace SelriVo.Runtime.Controls
{
    public partial class ProgressPanel : UserControl
    {
        public string ProgressMessage
        {
            get
            {
                return (string)GetValue(ProgressMessageProperty);
            }
            set
            {
                SetValue(ProgressMessageProperty, value);
            }
        }

        // Using a DependencyProperty as the backing store for ProgressMessage.  This enables animation, styling, binding, etc...
        public static DependencyProperty ProgressMessageProperty =
            DependencyProperty.Register("ProgressMessage", typeof(string), typeof(ProgressPanel), new PropertyMetadata("Messaggio", null));
        

        public ProgressPanel()
        {
            InitializeComponent();
            // The message text uses the panel itself as data context, so a binding in its markup
            // can reach ProgressMessage, which holds "Messaggio" until set.
            txtProgressMessage.DataContext = this;
        }

        public void ShowWarning()
        {
            IndicatorStoryboard.Stop();
            Warning.Visibility = System.Windows.Visibility.Visible;
            Wheel.Visibility = System.Windows.Visibility.Collapsed;
            // The bar stays visible next to the warning.
            ProgressBar.Visibility = System.Windows.Visibility.Visible;
        }

        public void Start()
        {
            // Clears a warning left by an earlier ShowWarning call.
            Warning.Visibility = System.Windows.Visibility.Collapsed;
            Wheel.Visibility = System.Windows.Visibility.Visible;
            ProgressBar.Visibility = System.Windows.Visibility.Visible;
            IndicatorStoryboard.Begin();
        }

        public void Stop()
        {
            // Wheel and Warning visibility are not reset here.
            ProgressBar.Visibility = System.Windows.Visibility.Collapsed;
            IndicatorStoryboard.Stop();
        }
    }
}
