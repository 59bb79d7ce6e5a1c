// The dashboard canvas that 006 UIDashboard hosts and
// PropertyWidgetEditor edits. It lays out the widgets of one Dashboard, lets the user select,
// drop (from ToolboxDashboard, "widgetsFormat"), copy, paste and delete them.
using System;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Xml.Serialization;

namespace SelriVo.Designer.Dashboard
{
    public class DashboardEditor : UserControl
    {
        public class WidgetSelectedEventArgs : EventArgs
        {
            public UIWidgetBase SelectedWidget;
        }

        public class DashboardSelectedEventArgs : EventArgs
        {
            public FrameworkElement SelectedDashboard;
        }

        public delegate void WidgetSelectedDelegate(object sender, WidgetSelectedEventArgs e);
        public delegate void DashboardSelectedDelegate(object sender, DashboardSelectedEventArgs e);

        public event WidgetSelectedDelegate WidgetSelected;
        public event DashboardSelectedDelegate DashboardSelected;

        /// <summary>
        /// Width of one column span, in pixels.
        /// </summary>
        private const double ColumnWidth = 100;

        private WrapPanel m_panel = new WrapPanel();
        private UIWidgetBase m_selected;
        private WidgetBaseDescriptor m_copied;

        public SelriVo.Serialization.Dashboard CurrentDashboard { get; private set; }

        public DashboardEditor()
        {
            m_panel.Background = Brushes.White;
            m_panel.AllowDrop = true;
            m_panel.Drop += OnDropWidget;
            m_panel.MouseLeftButtonDown += OnPanelMouseDown;
            Content = new ScrollViewer { Content = m_panel, VerticalScrollBarVisibility = ScrollBarVisibility.Auto };
        }

        public void FillDashboard(SelriVo.Serialization.Dashboard dashboard)
        {
            CurrentDashboard = dashboard;
            m_panel.Children.Clear();
            m_selected = null;
            foreach (WidgetBaseDescriptor wd in dashboard.Widgets)
                AddWidgetUI(wd);
        }

        public void DeleteWidget(UIWidgetBase widget)
        {
            CurrentDashboard.Widgets.Remove(widget.Configuration);
            m_panel.Children.Remove(widget);
            if (m_selected == widget)
                SelectWidget(null);
        }

        private UIWidgetBase AddWidgetUI(WidgetBaseDescriptor wd)
        {
            UIWidgetBase ui = wd.CreateUI();
            ui.ParentEditor = this;
            ui.Margin = new Thickness(2);
            ui.Copy += (s, e) => m_copied = Clone((s as UIWidgetBase).Configuration);
            ui.Paste += (s, e) => { if (m_copied != null) AddWidget(Clone(m_copied)); };
            ui.PreviewMouseLeftButtonDown += (s, e) => SelectWidget(s as UIWidgetBase);
            wd.PropertyChanged += (s, e) => SizeWidget(ui);
            SizeWidget(ui);
            m_panel.Children.Add(ui);
            return ui;
        }

        private void AddWidget(WidgetBaseDescriptor wd)
        {
            CurrentDashboard.Widgets.Add(wd);
            SelectWidget(AddWidgetUI(wd));
        }

        private void SizeWidget(UIWidgetBase ui)
        {
            ui.Width = ui.Configuration.Colspan * ColumnWidth;
            ui.Height = ui.Configuration.Rowspan * RowHeight();
        }

        /// <summary>
        /// RowHeight is kept as CSS ("300px").
        /// </summary>
        private double RowHeight()
        {
            double h;
            string s = CurrentDashboard.RowHeight == null ? "" : CurrentDashboard.RowHeight.Replace("px", "");
            return double.TryParse(s, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out h) ? h : 300;
        }

        private void SelectWidget(UIWidgetBase widget)
        {
            if (m_selected != null)
                m_selected.Selected = false;
            m_selected = widget;
            if (widget != null)
                widget.Selected = true;
            if (WidgetSelected != null)
                WidgetSelected(this, new WidgetSelectedEventArgs { SelectedWidget = widget });
        }

        private void OnPanelMouseDown(object sender, MouseButtonEventArgs e)
        {
            if (e.Source != m_panel)
                return;
            SelectWidget(null);
            if (DashboardSelected != null)
                DashboardSelected(this, new DashboardSelectedEventArgs { SelectedDashboard = this });
        }

        private void OnDropWidget(object sender, DragEventArgs e)
        {
            ToolBoxItem item = e.Data.GetData("widgetsFormat") as ToolBoxItem;
            if (item == null || !(item.Component is UIWidgetBase) || CurrentDashboard == null)
                return;
            AddWidget((WidgetBaseDescriptor)Activator.CreateInstance((item.Component as UIWidgetBase).Configuration.GetType()));
        }

        private static WidgetBaseDescriptor Clone(WidgetBaseDescriptor wd)
        {
            XmlSerializer ser = new XmlSerializer(wd.GetType());
            using (MemoryStream ms = new MemoryStream())
            {
                ser.Serialize(ms, wd);
                ms.Position = 0;
                return (WidgetBaseDescriptor)ser.Deserialize(ms);
            }
        }
    }
}
