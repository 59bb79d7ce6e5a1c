/*
 * Designer widget for a synoptic. It displays a WidgetSynopticDescriptor, either one passed in (as
 * WidgetSynopticDescriptor.CreateUI does) or one it creates itself. Selection is shown with a
 * 2-pixel orange border, and no selection with a 1-pixel light grey border. The control is its own
 * DataContext, and the grid named grd binds to the descriptor.
 */
using System.Windows;
using System.Windows.Controls;

namespace SelriVo.Designer.Dashboard
{
    /// <summary>
    /// Interaction logic for UIWidgetSynoptic.xaml
    /// </summary>
    public partial class UIWidgetSynoptic : UIWidgetBase
    {
        protected override void UpdateSelection()
        {
            // Guards against the call made by the base constructor, which runs before
            // InitializeComponent has created border.
            if (border != null)
            {
                if (Selected)
                {
                    border.BorderBrush = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Orange);
                    border.BorderThickness = new System.Windows.Thickness(2);
                }
                else
                {
                    border.BorderBrush = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.LightGray);
                    border.BorderThickness = new System.Windows.Thickness(1);
                }
            }
        }

        /// <summary>
        /// Leaves the Title of the supplied descriptor as it is, so a title loaded from XML, even an
        /// empty one, is kept.
        /// </summary>
        public UIWidgetSynoptic(WidgetSynopticDescriptor src)
        {
            MinColSpan = 2;
            MinRowSpan = 2;
            Configuration = src;

            this.DataContext = this;
            InitializeComponent();
            Loaded += UIWidgetSynoptic_Loaded;

            // Scopes bindings inside grd to the descriptor, while the rest of the XAML keeps
            // binding to the widget.
            grd.DataContext = this.Configuration;
        }

        public UIWidgetSynoptic()
        {
            MinColSpan = 2;
            MinRowSpan = 2;
            Configuration = new WidgetSynopticDescriptor();
            // Replaces the descriptor's own default title with a placeholder, so a widget built
            // this way never shows that default.
            Configuration.Title = "Prova di un titolo";

            this.DataContext = this;
            InitializeComponent();
            Loaded += UIWidgetSynoptic_Loaded;

            grd.DataContext = this.Configuration;
        }


        private void UIWidgetSynoptic_Loaded(object sender, RoutedEventArgs e)
        {
            Configuration.PropertyChanged += new System.ComponentModel.PropertyChangedEventHandler(Configuration_PropertyChanged);
        }

        private void Configuration_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {

        }

    }
}
