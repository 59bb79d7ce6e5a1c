/*
 * Base control for dashboard designer widgets. It holds a selection flag, column and row span
 * limits, and the descriptor that configures the widget, and it builds a context menu with Copy,
 * Paste and Delete. Copy and Paste clicks are raised as events for subscribers, while Delete calls
 * ParentEditor directly. Each assignment to Selected runs the overridable UpdateSelection hook so
 * that derived widgets can restyle themselves.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.ComponentModel;

namespace SelriVo.Designer.Dashboard
{
    public class UIWidgetBase : UserControl
    {
        internal MenuItem mnulinkproperty;
        internal MenuItem mnuproperty;
        internal Separator sepproperty;
        public DashboardEditor ParentEditor;

        public event EventHandler Copy;
        public event EventHandler Paste;
        public event EventHandler Delete;

        /// <summary>
        /// Span bounds default to 1 to 10, and the derived widgets raise both minimums to 2 in
        /// their constructors.
        /// </summary>
        public int MinColSpan = 1;
        public int MaxColSpan = 10;

        public int MinRowSpan = 1;
        public int MaxRowSpan = 10;

        private bool m_selected;

        /// <summary>
        /// Holds the widget's settings; derived constructors assign it before they build their
        /// visuals.
        /// </summary>
        public WidgetBaseDescriptor Configuration;

        /// <summary>
        /// Gives the same colours that derived widgets paint on their border, orange when selected
        /// and light grey otherwise, as a System.Drawing colour rather than a WPF one.
        /// </summary>
        public System.Drawing.Color SelectedBorderColor
        {
            get
            {
                if (Selected)
                {
                    return System.Drawing.Color.Orange;
                }
                else
                {
                    return System.Drawing.Color.LightGray;
                }
            }
        }

        public bool Selected
        {
            get
            {
                return m_selected;
            }
            // Calls UpdateSelection on every assignment, even when the value is unchanged.
            set
            {
                m_selected = value;
                UpdateSelection();
            }
        }

        protected virtual void UpdateSelection()
        {
        }

        public UIWidgetBase()
        {
            // This runs during base construction, before a derived constructor calls
            // InitializeComponent, so UpdateSelection overrides find their XAML elements still
            // null at this point.
            Selected = false;
            ContextMenu oMenu = new ContextMenu();
            MenuItem oItem = new MenuItem();
            oItem.Header = DesignerIconResources.MENU_COPY;
            oItem.Click += CommandCopy;
            oMenu.Items.Add(oItem);
            oItem = new MenuItem();
            oItem.Header = DesignerIconResources.MENU_PASTE;
            oItem.Click += CommandPaste;
            oMenu.Items.Add(oItem);
            sepproperty = new Separator();
            oMenu.Items.Add(sepproperty);
            oItem = new MenuItem();
            oItem.Header = DesignerIconResources.MENU_DELETE;
            oItem.Click += CommandDelete;
            Image img = new Image();
            BitmapImage bmpimg = new BitmapImage(new Uri("SelriVo.Designer;component/Images/deleteicons.png", UriKind.Relative));
            img.Source = bmpimg;
            oItem.Icon = img;
            oMenu.Items.Add(oItem);
            ContextMenu = oMenu;



        }

        private void CommandPaste(object sender, RoutedEventArgs e)
        {
            if (Paste != null)
            {
                Paste(this, new EventArgs());
            }
        }

        private void CommandCopy(object sender, RoutedEventArgs e)
        {
            if (Copy != null)
            {
                Copy(this, new EventArgs());
            }
        }

        private void CommandDelete(object sender, RoutedEventArgs e)
        {
            // Deletion goes through ParentEditor rather than the Delete event, so ParentEditor
            // must be set before this item is clicked.
            ParentEditor.DeleteWidget(this);
        }
    }
}
