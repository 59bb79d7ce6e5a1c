// The icon dialogs DialogBase names (to title a dialog by its kind).
// Nothing else of them is called; AlarmLightDialog is what AlarmLight opens.
using System.Windows;
using System.Windows.Controls;

namespace SelriVo.Icons.Dialogs
{
    public class ROnOffDialog : Window { }

    public class ClockDialog : Window { }

    public class SASchedulerDialog : Window { }

    public class ValueDialog : Window { }

    /// <summary>Shows the description and state of the alarm a lamp signals.</summary>
    public class AlarmLightDialog : Window
    {
        public AlarmLightDialog(AlarmLight icon)
        {
            Title = icon.Description != "" ? icon.Description : Strings.STRING_ALARMLIGHTDIALOG;
            SizeToContent = SizeToContent.WidthAndHeight;
            Content = new TextBlock() { Margin = new Thickness(20), Text = Strings.STRING_STATE + ": " + (icon.IsOn ? "ON" : "OFF") };
        }
    }
}
