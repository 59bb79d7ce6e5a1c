using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Media.Animation;

namespace SelriVo.Runtime.Controls
{
    public partial class Knob : UserControl
    {
    }
}
