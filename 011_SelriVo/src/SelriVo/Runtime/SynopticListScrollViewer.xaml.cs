using System.Windows;
using System.Windows.Controls;

namespace SelriVo.Runtime
{
    public partial class SynopticListScrollViewer : UserControl
    {
    }
}
