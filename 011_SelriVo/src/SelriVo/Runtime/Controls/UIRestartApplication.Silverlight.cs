/*
 * User control that only displays a restart notice: after loading its XAML layout, the constructor
 * places the localized restart text in the message block.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Media.Animation;
using System.ServiceModel;
using System.ServiceModel.Channels;
using SelriVo.Runtime.ScadaServices;
using System.Windows.Threading;
using SelriVo.Runtime.Converters;
using System.Windows.Browser;

namespace SelriVo.Runtime.Controls
{
    public partial class UIRestartApplication : UserControl
    {
        #region Init


        public UIRestartApplication()
        {
            InitializeComponent();
            txtProgressMessage.Text = Strings.STRING_RESTARTAPP;


        }

          
    }
    #endregion
}
