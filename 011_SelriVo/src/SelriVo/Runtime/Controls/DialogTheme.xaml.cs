/*
 * Lets a window that uses the dialog theme be dragged by a border in its template.
 */
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Markup;

namespace SelriVo.Runtime.Controls
{
    public partial class DialogTheme
    {
        public DialogTheme(){
            InitializeComponent();
        }
        public void MoveWindow(object sender, MouseButtonEventArgs ev)
        {
            // Requires the sender to be a Border inside a Window's template.
            System.Windows.Window wnd = (System.Windows.Window)((Border)sender).TemplatedParent;
            wnd.DragMove();
        }
    }
}
