#define FORSILVERLIGHT
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace SelriVo.Icons.Dialogs
{
    internal class DialogTheme : ResourceDictionary
    {
        public DialogTheme()
        {
        }

        /// <summary>
        /// The sender's direct Parent must be a Window, or the cast throws.
        /// </summary>
        public void MoveWindow(object sender, MouseButtonEventArgs ev)
        {
            Window win = (Window)((FrameworkElement)sender).Parent;
        }
    }
}
