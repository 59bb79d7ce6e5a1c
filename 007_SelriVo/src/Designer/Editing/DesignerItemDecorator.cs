// The part of the item template (DesignerItem.xaml) that puts
// the resize/rotate frame (ResizeRotateAdorner) on the selection while IconContainer marks it selected.
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;

namespace SelriVo.Designer.Editing
{
    public class DesignerItemDecorator : Control
    {
        public static readonly DependencyProperty ShowDecoratorProperty = DependencyProperty.Register("ShowDecorator", typeof(bool), typeof(DesignerItemDecorator),
            new FrameworkPropertyMetadata(false, new PropertyChangedCallback(ShowDecoratorChanged)));

        public bool ShowDecorator
        {
            get { return (bool)GetValue(ShowDecoratorProperty); }
            set { SetValue(ShowDecoratorProperty, value); }
        }

        AdornerLayer layer;
        Adorner adorner;

        public DesignerItemDecorator()
        {
            Loaded += delegate { if (ShowDecorator) ShowAdorner(); };
            Unloaded += delegate { HideAdorner(); };
        }

        static void ShowDecoratorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if ((bool)e.NewValue) ((DesignerItemDecorator)d).ShowAdorner();
            else ((DesignerItemDecorator)d).HideAdorner();
        }

        /// <summary>The item is the decorator's DataContext, the templated IconContainer (as for MoveThumb).</summary>
        void ShowAdorner()
        {
            ContentControl designerItem = DataContext as ContentControl;
            if (adorner != null || designerItem == null) return;
            layer = AdornerLayer.GetAdornerLayer(designerItem);
            if (layer == null) return;
            adorner = new ResizeRotateAdorner(designerItem);
            layer.Add(adorner);
        }

        void HideAdorner()
        {
            if (adorner == null) return;
            layer.Remove(adorner);
            adorner = null;
        }
    }
}
