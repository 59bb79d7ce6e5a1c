using System.Windows;
using System.Windows.Controls;

namespace SelriVo.Designer.Editing {
    /// <summary>
    /// Contains the visual that is actually manipulated for resizing and rotation
    /// </summary>
    public class ResizeRotateChrome : Control {
        /// <summary>
        /// Uses this type as the default style key, so the template comes from the theme style.
        /// </summary>
        static ResizeRotateChrome() {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(ResizeRotateChrome),
                new FrameworkPropertyMetadata(typeof(ResizeRotateChrome)));
        }

    }
}
