/*
 * Placeholder designer widget that several descriptor types map to. The control is its own
 * DataContext, while the grid named grd binds to the supplied or newly created descriptor, so
 * bindings inside the grid read descriptor properties. The border shows the selection state.
 */
using System.Windows;
using System.Windows.Controls;

namespace SelriVo.Designer.Dashboard
{
    /// <summary>
    /// Interaction logic for UIWidgetDummy.xaml
    /// </summary>
    public partial class UIWidgetDummy : UIWidgetBase
    {
        protected override void UpdateSelection()
        {
            // border is null until InitializeComponent has run, and the base constructor calls
            // this method before that, so the check avoids a null dereference.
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


        public UIWidgetDummy(WidgetBaseDescriptor src)
        {
            MinColSpan = 2;
            MinRowSpan = 2;
            Configuration = src;
            this.DataContext = this;
            InitializeComponent();
            Loaded += UIWidgetSynoptic_Loaded;

            // grd exists only after InitializeComponent, which is why this assignment comes after
            // that call.
            this.grd.DataContext = this.Configuration;
        }

        public UIWidgetDummy()
        {
            MinColSpan = 2;
            MinRowSpan = 2;
            // When no descriptor is supplied, the widget creates a plain base descriptor with a
            // placeholder title.
            Configuration = new WidgetBaseDescriptor();
            Configuration.Title = "Prova di un titolo";

            this.DataContext = this;
            InitializeComponent();
            Loaded += UIWidgetSynoptic_Loaded;

            this.grd.DataContext = this.Configuration;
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
