/*
 * Builds a toolbox of widget entries grouped into expandable categories and lets the user drag an
 * entry out of it. LoadLibrary resets the category lookup and adds the synoptic-viewer entry. Both
 * AddLibraryComponent overloads find a category by name or create an Expander holding a ListBox
 * for it, then add a ToolBoxItem to that ListBox. Mouse handlers on each ListBox start a copy drag
 * of the selected item under the "widgetsFormat" data format when the pointer moves with the left
 * button held.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Imaging;
using System.Windows.Media;
using SelriVo.IO;
using Microsoft.Win32;
using SelriVo.Icons;
using SelriVo.Icons.Attributes;
using System.Reflection;
using SelriVo.Runtime;

namespace SelriVo.Designer.Dashboard
{
    /// <summary>
    /// Interaction logic for ToolboxDashboard.xaml
    /// </summary>
    public partial class ToolboxDashboard : UserControl
    {
        

        private Point m_startDragPoint;
        public bool m_isdragging;
        /// <summary>
        /// One entry per distinct category name, found through CategoryDashboardItem.Find by
        /// display name; each entry owns the Expander whose ListBox holds that category's items.
        /// </summary>
        private List<CategoryDashboardItem> m_categories = new List<CategoryDashboardItem>();
        public ToolboxDashboard()
        {
            InitializeComponent();
        }
        public void LoadLibrary()
        {
            m_categories.Clear();

            AddLibraryComponent(new UIWidgetSynoptic(), "Visualizzatore Sinottico", DesignerIconResources.STRING_CATEGORY_COMMON, "/SelriVo.Designer;component/Images/TextBlock.png", XamlWidgetCreator.GetXaml(XamlWidgetCreator.WidgetObjType.SYNOPTIC_WIDGET));
        }
                
        
        /// <summary>
        /// A null or empty image path gives an item with no bitmap; otherwise the path is loaded as
        /// a relative URI. The XAML text is stored on the item after it has been added to the
        /// ListBox.
        /// </summary>
        private void AddLibraryComponent(FrameworkElement component, string displayname, string categoryname, string image, string  xaml)
        {
            CategoryDashboardItem cat = new CategoryDashboardItem();
            cat.DisplayName = categoryname;

            CategoryDashboardItem existCat = CategoryDashboardItem.Find(m_categories, categoryname);
            if (existCat == null)
            {
                existCat = new CategoryDashboardItem();

                Expander exp = new Expander();
                ListBox lb = new ListBox();
                lb.Background = null;
                lb.SelectionMode = SelectionMode.Single;
                // FindResource throws if no "toolboxitemsstyle" resource can be found from this
                // control.
                lb.Style = this.FindResource("toolboxitemsstyle") as Style;
                lb.Foreground = new SolidColorBrush(Colors.Black);
                lb.Margin = new Thickness(2);
                lb.PreviewMouseLeftButtonDown += new System.Windows.Input.MouseButtonEventHandler(listbox_PreviewMouseLeftButtonDown);
                lb.PreviewMouseLeftButtonUp += new MouseButtonEventHandler(listbox_PreviewMouseLeftButtonUp);
                lb.PreviewMouseMove += new System.Windows.Input.MouseEventHandler(listbox_PreviewMouseMove);

                exp.Content = lb;
                existCat.Expander = exp;
                existCat.DisplayName = categoryname;
                exp.Header = categoryname;
                m_categories.Add(existCat);
                stkControls.Children.Add(exp);
            }

            BitmapImage bitmap;
            if (image != null && image != "")
                bitmap = new BitmapImage(new Uri(image, UriKind.Relative));
            else
                bitmap = null;

            ToolBoxItem tbi;

            tbi = new ToolBoxItem( displayname, "", bitmap, component);
                
            (existCat.Expander.Content as ListBox).Items.Add(tbi);
            tbi.Xaml = xaml;

        }        
       
        private void listbox_PreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Stores the press position relative to the window, because GetPosition is given null.
            m_startDragPoint = e.GetPosition(null);
        }
        private void listbox_PreviewMouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            m_isdragging = false;

        }
        private void listbox_PreviewMouseMove(object sender, MouseEventArgs e)
        {
            try
            {
                // The m_isdragging flag stops a second drag from starting while one is in
                // progress. It is reset when the drag operation returns and on left button up.
                if (!m_isdragging && e.LeftButton == MouseButtonState.Pressed)
                {
                    if (!(sender is DependencyObject)) return;

                    m_isdragging = true;
                    // The payload is the ListBox's currently selected item, stored under the
                    // custom "widgetsFormat" format that a drop target must request.
                    DataObject dragged = new DataObject("widgetsFormat", (sender as ListBox).SelectedItem);
                    // DoDragDrop blocks until the drop finishes or is cancelled, so the flag is
                    // cleared on the next line only after the whole drag has ended.
                    DragDrop.DoDragDrop(sender as DependencyObject, dragged, DragDropEffects.Copy);
                    m_isdragging = false;
                }

            }
            catch
            {
                // Any exception during the drag is swallowed; if it happens after the flag is set,
                // the flag stays true until a left button up is handled.
                return;
            }
        }
        /// <summary>
        /// Takes the category from an inherited ToolBoxCategoryAttribute, falling back to the
        /// common-controls label. The display name is a resource lookup of the attribute's key.
        /// ListBoxes created here do not subscribe to left button up, so their drags clear the flag
        /// only when DoDragDrop returns.
        /// </summary>
        public void AddLibraryComponent(SelriVo.Icons.IconBase component)
        {
            string catname = "";
            object[] attribs = component.GetType().GetCustomAttributes(typeof(ToolBoxCategoryAttribute), true);
            if (attribs.Length > 0)
                catname = (attribs[0] as ToolBoxCategoryAttribute).CategoryName;
            else
                catname = DesignerIconResources.STRING_COMMON_CONTROLS;

            CategoryDashboardItem cat = new CategoryDashboardItem();
            cat.DisplayName = catname;

            CategoryDashboardItem existCat = CategoryDashboardItem.Find(m_categories, catname);
            if (existCat == null)
            {
                existCat = new CategoryDashboardItem();

                Expander exp = new Expander();
                ListBox lb = new ListBox();

                lb.PreviewMouseLeftButtonDown += new System.Windows.Input.MouseButtonEventHandler(listbox_PreviewMouseLeftButtonDown);
                lb.PreviewMouseMove += new System.Windows.Input.MouseEventHandler(listbox_PreviewMouseMove);

                exp.Content = lb;
                existCat.Expander = exp;
                existCat.DisplayName = catname;
                exp.Header = catname;
                m_categories.Add(existCat);
                stkControls.Children.Add(exp);
            }


            // The item starts with an empty display name and no image; the name is filled in below
            // only when the type carries a display-name attribute.
            ToolBoxItem item = new ToolBoxItem("", "", null, component);

            (existCat.Expander.Content as ListBox).Items.Add(item);
            object[] attribsDn = component.GetType().GetCustomAttributes(typeof(ToolBoxDisplayNameAttribute), true);
            if (attribsDn.Length > 0)
                item.DisplayName = DesignerIconResources.ResourceManager.GetString((attribsDn[0] as ToolBoxDisplayNameAttribute).DisplayName);

        }
        

    }
}
