/*
 * Wraps a busy indicator whose IndicatorStoryboard, declared in the control's markup, is started
 * and stopped by the two public methods.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Media.Animation;

namespace SelriVo.Runtime.Controls
{
    public partial class Progress : UserControl
    {
        public Progress()
        {
            InitializeComponent();
        }

        public void Start()
        {
            IndicatorStoryboard.Begin();
        }

        public void Stop()
        {
            IndicatorStoryboard.Stop();
        }
    }
}
