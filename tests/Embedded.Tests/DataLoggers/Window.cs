using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using DataLoggers;

namespace Embedded.Tests.DataLoggers
{
    // The data-logger window as a user drives it: it opens on a PLC, dialogs are answered with
    // their default button (after typing Minutes into the time-span dialog or FileName into a
    // file dialog), toolbar buttons are clicked, the mouse drags on the chart.
    class Window : IDisposable
    {
        public readonly UIDataLogger Form;
        public decimal? Minutes;
        public string FileName;
        public readonly List<string> Dialogs = new List<string>();
        readonly System.Windows.Forms.Timer answer = new System.Windows.Forms.Timer { Interval = 100 };

        // The simulator's logger: type, date and time, two SHORT and two BOOL channels, 1000 records from address 10.
        public static DataLogger SimulatorLogger()
        {
            var dl = new DataLogger(true, Tracks("SHORT", "SHORT", "BOOL", "BOOL"));
            dl.IndexAddress = 0;
            dl.DataAddress = 10;
            dl.Size = 1000;
            return dl;
        }

        public static List<DataLogger.TrackDescriptor> Tracks(params string[] types)
        {
            return types.Select((t, i) => new DataLogger.TrackDescriptor { Name = "CH" + i, Type = t, Color = i == 0 ? Color.Yellow : Color.Cyan }).ToList();
        }

        public Window(IDataLoggerCom plc, DataLogger logger = null, decimal? minutes = null)
        {
            Minutes = minutes;
            Form = new UIDataLogger(logger ?? SimulatorLogger(), plc);
            answer.Tick += delegate
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
                    if (f != Form && f.Visible && f.AcceptButton != null)
                        Answer(f);
            };
            answer.Start();
            Form.Show();
        }

        void Answer(Form f)
        {
            Dialogs.Add(f.GetType().Name);
            NumericUpDown minutes = f.Controls.OfType<NumericUpDown>().FirstOrDefault();
            if (minutes != null && Minutes != null)
                minutes.Value = Minutes.Value;
            ComboBox name = f.Controls.OfType<ComboBox>().FirstOrDefault(c => c.GetType() == typeof(ComboBox) && c.DropDownStyle == ComboBoxStyle.DropDown);
            if (name != null)
                name.Text = FileName;
            ((Button)f.AcceptButton).PerformClick();
        }

        public T Get<T>(string field)
        {
            return (T)typeof(UIDataLogger).GetField(field, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(Form);
        }

        public Chart Chart { get { return Get<Chart>("chart"); } }
        public Track Track(int i) { return (Track)Chart.Tracks[i]; }
        public int Rows { get { return Get<ListView>("lswData").Items.Count; } }

        public void Until(Func<bool> done, int seconds = 60)
        {
            DateTime end = DateTime.Now.AddSeconds(seconds);
            while (!done())
            {
                if (DateTime.Now > end)
                    throw new TimeoutException("dialogs: " + string.Join(",", Dialogs));
                Application.DoEvents();
                Thread.Sleep(10);
            }
        }

        public void Click(string button)
        {
            var b = Get<ToolBarButton>(button);
            if (b.Style == ToolBarButtonStyle.ToggleButton)
                b.Pushed = !b.Pushed;
            typeof(ToolBar).GetMethod("OnButtonClick", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(Get<ToolBar>("tlb"), new object[] { new ToolBarButtonClickEventArgs(b) });
            Application.DoEvents();
        }

        // A left-button drag on the chart between two points given as fractions of its plot area.
        public void Drag(float fx1, float fy1, float fx2, float fy2)
        {
            var plot = (Rectangle)typeof(Chart).GetField("m_chartRectangle", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(Chart);
            Point a = new Point(plot.Left + (int)(plot.Width * fx1), plot.Top + (int)(plot.Height * fy1));
            Point b = new Point(plot.Left + (int)(plot.Width * fx2), plot.Top + (int)(plot.Height * fy2));
            Mouse("OnMouseDown", MouseButtons.Left, a);
            Mouse("OnMouseMove", MouseButtons.Left, b);
            Mouse("OnMouseUp", MouseButtons.Left, b);
        }

        void Mouse(string what, MouseButtons button, Point p)
        {
            typeof(Control).GetMethod(what, BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(Chart, new object[] { new MouseEventArgs(button, 1, p.X, p.Y, 0) });
        }

        public void Dispose()
        {
            answer.Stop();
            Form.Close();
            Form.Dispose();
        }
    }
}
