/*
 * Wraps the current selection of a designer canvas so it can be moved, resized and rotated as one
 * item. AddToSelection lifts the selected elements off the designer canvas into an inner Canvas
 * held as Content. It records each element's child index and its offset from the selection
 * rectangle, and inserts the container at the highest of those indices. ClearSelection reverses
 * this, using the container's current position and the recorded indices. With one element
 * selected, that element's RenderTransform and rotation angle move onto the container and back,
 * and context-menu commands are only raised as events for the host to handle.
 */
using SelriVo.Icons;
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace SelriVo.Designer.Editing
{
    public class IconContainer : ContentControl
    {
        public event EventHandler Copy;
        public event EventHandler Paste;
        public event EventHandler Delete;
        public event EventHandler CommandLink;
        public event EventHandler EndResizeChanged;
        public event EventHandler DoubleClick;
        public event EventHandler ImportLib;
        public event EventHandler ExportLib;
        public event EventHandler<EndRotateChangedEventArgs> EndRotateChanged;

        /// <summary>
        /// Carries the absolute angle passed to PerformEndRotateChange, not the step that led to
        /// it.
        /// </summary>
        public class EndRotateChangedEventArgs : EventArgs
        {
            public double Angle;
            public EndRotateChangedEventArgs(double angle)
            {
                Angle = angle;
            }
        }

        internal MenuItem mnulinkproperty;
        internal MenuItem mnuproperty;
        internal Separator sepproperty;

        Canvas m_designercanvas;
        List<double> m_oldangles = new List<double>();

        /// <summary>
        /// Per-element offsets, index-aligned with m_selectedelements: absolute canvas positions
        /// while AddToSelection reads them, then positions relative to the selection rectangle's
        /// top-left corner.
        /// </summary>
        internal double[] m_offsetx;
        internal double[] m_offsety;

        /// <summary>
        /// List of currently selected items.
        /// </summary>
        internal List<FrameworkElement> m_selectedelements;

        /// <summary>
        /// ZIndex of selected items (corresponding to their selection sequence).
        /// </summary>
        List<int> m_zorders;
        /// <summary>
        /// Logical rectangle encompassing all selected items.
        /// </summary>
        Rect m_selectionrect;
        /// <summary>
        /// Rotation angle of a single selected IconBase; PerformEndRotateChange updates it and
        /// ClearSelection writes it back to the element.
        /// </summary>
        double m_angle;

        /// <summary>
        /// Creates instance of <see cref="IconContainer"/>.
        /// </summary>
        public IconContainer(Canvas canvas)
        {
            this.m_designercanvas = canvas;
            Loaded += new RoutedEventHandler(IconContainer_Loaded);
            MouseDoubleClick += new MouseButtonEventHandler(IconContainer_MouseDoubleClick);
            this.m_selectedelements = new List<FrameworkElement>();
            this.m_zorders = new List<int>();
            m_angle = 0;
            
            //Creo il context menu
            ContextMenu mnu = new ContextMenu();
            MenuItem item = new MenuItem();

            // Each menu command only raises the matching event; the subscriber does the actual
            // copy, paste, export or delete.
            item.Header = DesignerIconResources.MENU_COPY;
            item.Click += new RoutedEventHandler(CommandCopy);
            mnu.Items.Add(item);

            item = new MenuItem();
            item.Header = DesignerIconResources.MENU_PASTE;
            item.Click += new RoutedEventHandler(CommandPaste);
            mnu.Items.Add(item);

            mnu.Items.Add(new Separator());

            mnuproperty = new MenuItem();
            mnuproperty.Header = DesignerIconResources.MENU_EXPORTTOLIBRARY ;
            mnuproperty.Click += new RoutedEventHandler(CommandExportLibrary);
            mnu.Items.Add(mnuproperty);

            mnu.Items.Add(new Separator());

            mnulinkproperty = new MenuItem();
            mnulinkproperty.Header = DesignerIconResources.MENU_TEXTLINKPROPERTY;
            mnulinkproperty.Click +=new RoutedEventHandler(CommandLinkProperty);
            mnu.Items.Add(mnulinkproperty);
            
            // mnuproperty is reassigned here, so from now on the field and CheckMenu refer to this
            // image item, which raises CommandLink just like the text-link item.
            mnuproperty = new MenuItem();
            mnuproperty.Header = DesignerIconResources.MENU_CHANGEIMAGEPROPERTY;
            mnuproperty.Click += new RoutedEventHandler(CommandLinkProperty);
            mnu.Items.Add(mnuproperty);

            sepproperty = new Separator();
            mnu.Items.Add(sepproperty);

            item = new MenuItem();
            item.Header = DesignerIconResources.MENU_DELETE;
            item.Click +=  new RoutedEventHandler(CommandDelete);
            // Relative pack URI of the delete icon resource in the SelriVo.Designer assembly.
            item.Icon = new Image() { Source = new BitmapImage(new Uri("SelriVo.Designer;component/Images/deleteicons.png", UriKind.Relative)) };
            mnu.Items.Add(item);
            ContextMenu = mnu;

        }

        void CommandLinkProperty(object sender, RoutedEventArgs e)
        {
            // Each command handler raises its event with the container as sender; with no
            // subscribers nothing happens.
            if (CommandLink != null)
                CommandLink(this, new EventArgs());
        }
        void CommandPaste(object sender, RoutedEventArgs e)
        {
            if (Paste != null)
                Paste(this, new EventArgs());
        }
        void CommandCopy(object sender, RoutedEventArgs e)
        {
            if (Copy != null)
                Copy(this, new EventArgs());
        }
        void CommandDelete(object sender, RoutedEventArgs e)
        {
            if (Delete != null)
                Delete(this, new EventArgs());
        }
        void CommandExportLibrary(object sender, RoutedEventArgs e)
        {
            if (ExportLib != null)
                ExportLib(this, new EventArgs());
        }

        void IconContainer_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            if (DoubleClick != null)
                DoubleClick(this, new EventArgs());
        }

        internal void PerformEndSizeChange()
        {
            if (EndResizeChanged != null)
                EndResizeChanged(this, new EventArgs());
        }

        internal void PerformEndRotateChange(double angle)
        {
            // Stored so that ClearSelection hands this angle back to a single element's
            // RotationAngle when the selection ends.
            m_angle = angle;
            foreach (var element in m_selectedelements)
            {
                // Elements that are not IconBase are skipped.
                if (element is IconBase)
                {
                    (element as IconBase)._RotationAngle = angle;
                }
            }
            if (EndRotateChanged != null)
                EndRotateChanged(this, new EndRotateChangedEventArgs(angle));
        }

        void IconContainer_Loaded(object sender, RoutedEventArgs e)
        {
            // FindResource searches the designer canvas, its ancestors and the application
            // resources, and throws if the key is not found; doing it on Loaded means the
            // container is already in the tree.
            this.Style = (Style)m_designercanvas.FindResource("DesignerItemStyle");

        }

        protected override void OnRender(System.Windows.Media.DrawingContext drawingContext)
        {
             //serve per resize
            base.OnRender(drawingContext);
            // Keeps a lone wrapped element stretched to the container's Width and Height, so
            // resizing the container resizes it; with several elements the inner canvas and its
            // children keep their sizes.
            if (this.Content != null)
            {
                Canvas canvas = this.Content as Canvas;
                if (canvas.Children.Count == 1)
                {
                    FrameworkElement FW = canvas.Children[0] as FrameworkElement;
                    canvas.Width = Width;
                    canvas.Height = Height;
                    FW.Width = Width;
                    FW.Height = Height;
                }
            }
        }


        /// <summary>
        /// Takes ownership of the specified list of selected elements.
        /// </summary>
        public void AddToSelection(List<FrameworkElement> elements)
        {
            // Any previous selection is restored first. The list passed in becomes
            // m_selectedelements itself, so a later ClearSelection empties the caller's list too.
            ClearSelection();
            m_selectedelements = elements;
            // Must run while the elements are still children of the designer canvas, because
            // GetBounds maps through TransformToVisual to that canvas.
            CalcSelectionRectangle();

            this.m_offsetx = new double[elements.Count];
            this.m_offsety = new double[elements.Count];
            //Inserisco gli elementi selezionati in un nuovo canvas
            Canvas canvas = new Canvas();
            canvas.Margin = new Thickness(0);
            Content = canvas;
            // Hit testing is off on the inner canvas and on each element, so mouse input reaches
            // the container rather than the wrapped elements.
            canvas.IsHitTestVisible = false;
            canvas.Background = null;
            canvas.Width = m_selectionrect.Width;
            canvas.Height = m_selectionrect.Height;
            m_oldangles.Clear();

            //Mi calcolo il massimo ZIndex fra quelli degli elementi selezionati
            int zindex = 0;
            int j = 0;
            // Child indices and absolute positions are read before any removal shifts the indices;
            // zindex ends as the largest index.
            foreach (FrameworkElement element in elements)
            {
                int zi = 0;
                zi = GetZIndex(element);
                m_offsetx[j] = (double)element.GetValue(Canvas.LeftProperty);
                m_offsety[j] = (double)element.GetValue(Canvas.TopProperty);
                if (zi >= zindex) zindex = zi;
                m_zorders.Add(zi);
                j++;
            }
            foreach (FrameworkElement element in elements)
            {
                m_designercanvas.Children.Remove(element);
                canvas.Children.Add(element);
                element.IsHitTestVisible = false;
                // A size change of any wrapped element resizes the container through
                // element_SizeChanged.
                element.SizeChanged += new SizeChangedEventHandler(element_SizeChanged);
            }
            int i = 0;
            foreach (FrameworkElement element in elements)
            {
                // Converts to offsets from the selection rectangle's top-left: an element at
                // (120,80) with the rectangle at (100,50) gets (20,30), and the container itself
                // is placed at (100,50).
                m_offsetx[i] = m_offsetx[i] - m_selectionrect.Left;
                m_offsety[i] = m_offsety[i] - m_selectionrect.Top;
                Canvas.SetLeft(element, m_offsetx[i]);
                Canvas.SetTop(element, m_offsety[i]);
                i++;
                // With one element, its transform moves onto the container so rotate and flip act
                // on the container, and it is cleared on the element so it is not applied twice.
                if (elements.Count == 1)
                {
                    this.RenderTransform = element.RenderTransform;
                    element.RenderTransform = null;
                    if (element is IconBase)
                    {
                        m_angle = (element as IconBase).RotationAngle;
                        m_oldangles.Add((element as IconBase).RotationAngle);
                    }
                }
            }
            // The selected elements are already removed, so the largest recorded index can exceed
            // Count, and Insert throws past Count. Example: with children A,B,C,D and B and D
            // selected, the indices are 1 and 3; after removal Count is 2, so the container goes
            // in at 2.
            if (zindex > m_designercanvas.Children.Count) zindex = m_designercanvas.Children.Count;
            //Inserisco l'icona contenitore all'ultimo index dello zindex fra quelli degli elementi selezionati
            m_designercanvas.Children.Insert(zindex, this);
            Canvas.SetLeft(this, m_selectionrect.Left);
            Canvas.SetTop(this, m_selectionrect.Top);
            this.Width = m_selectionrect.Width;
            this.Height = m_selectionrect.Height;
            // Sets the attached Selector.IsSelected property, which ClearSelection resets.
            Selector.SetIsSelected(this, true);
            // The menu items are adjusted only for a single selection.
            if (elements.Count == 1)
            {
                CheckMenu();
            }
        }

        /// <summary>
        /// Asks PropertyEditor which default property applies. The returned Type text becomes the
        /// header of whichever of the text-link and image items is shown, and the separator shows
        /// when either one is.
        /// </summary>
        private void CheckMenu()
        {
            bool HasText = false;
            bool HasImage = false;
            string Type = "";

            PropertyEditor.CheckDefaultProperty(ref HasText, ref HasImage, ref Type);
            if (HasText == true)
            {
                mnulinkproperty.Header = Type;
                mnulinkproperty.Visibility = Visibility.Visible;
            }
            else
            {
                mnulinkproperty.Visibility = Visibility.Collapsed;
            }

            if (HasImage == true)
            {
                mnuproperty.Header = Type;
                mnuproperty.Visibility = Visibility.Visible;
            }
            else
            {
                mnuproperty.Visibility = Visibility.Collapsed;
            }

            sepproperty.Visibility = ((HasText | HasImage) ? Visibility.Visible : System.Windows.Visibility.Collapsed);
                
        }

        /// <summary>
        /// Returns the element's position among the designer canvas children, which is also its
        /// drawing order; an element not on the canvas yields Children.Count.
        /// </summary>
        private int GetZIndex(FrameworkElement element)
        {
            int i = 0;
            foreach (FrameworkElement e in m_designercanvas.Children)
            {
                if (e == element) return i;
                i++;
            }
            return i;
        }

        private void CalcSelectionRectangle()
        {
            // A single element's rectangle comes from Canvas.Left/Top and Width/Height without its
            // transform, since the container carries that transform.
            if (m_selectedelements.Count == 1)
            {
                Rect union = Rect.Empty;
                foreach (FrameworkElement item in m_selectedelements)
                {
                    Rect r = new Rect(Canvas.GetLeft(item), Canvas.GetTop(item), item.Width, item.Height);
                    union.Union(r);
                    m_selectionrect = union;
                }
            }
            else
            {
                Rect union = Rect.Empty;
                // Elements with a RenderTransform contribute the axis-aligned box of their
                // transformed bounds in designer canvas coordinates; with an empty list
                // m_selectionrect keeps its previous value.
                foreach (FrameworkElement item in m_selectedelements)
                {
                    Rect r = new Rect(Canvas.GetLeft(item), Canvas.GetTop(item), item.Width, item.Height);
                    if (item.RenderTransform == null)
                    {
                        union.Union(r);
                    }
                    else
                    {
                        Rect r2 = GetBounds(item, m_designercanvas);
                        union.Union(new Rect(r2.X, r2.Y, r2.Width, r2.Height));
                    }
                    m_selectionrect = union;
                }
            }
        }
       
        /// <summary>       
        /// Gets bounding rectangle for the element in coordinate space of canvas.
        /// </summary>
        public static Rect GetBounds(FrameworkElement of, FrameworkElement from)
        {
            // Maps the element's ActualWidth by ActualHeight box into the coordinates of the
            // second element and returns the axis-aligned bounds; TransformToVisual throws when
            // the two share no visual tree.
            return of.TransformToVisual(from).TransformBounds(new Rect(0, 0, of.ActualWidth, of.ActualHeight));
        }

        void element_SizeChanged(object sender, SizeChangedEventArgs e)
        {

            // Only the size is refreshed; the container's Canvas position stays as it is.
            CalcSelectionRectangle();
            this.Width = m_selectionrect.Width;
            this.Height = m_selectionrect.Height;
        }

        public void BringToFront()
        {
            // Only rewrites m_zorders, so the order changes when ClearSelection reinserts the
            // elements. The indices run consecutively up to the current child count: with 5
            // children and 2 selected they become 4 and 5, in selection order.
            int last = m_designercanvas.Children.Count;
            int i = 0;
            int m = last - m_selectedelements.Count + 1;
            foreach (var element in m_selectedelements)
            {
                m_zorders[i++] = m;
                m++;
            }
        }

        public void BringToBack()
        {
            int i = 0;
            int m = 1;
            // The indices start at 1 when the first child is an Image, which keeps that image at
            // index 0 below the selection; otherwise they start at 0.
            if(m_designercanvas.Children[0] is Image)
                m = 1;
            else
                m = 0;
            foreach (var element in m_selectedelements)
            {
                m_zorders[i++] = m;
                m++;
            }
        }

        public void ClearSelection()
        {
            // Without a selection this returns at once, which is why AddToSelection can always
            // call it first.
            if (m_selectedelements.Count == 0) return;
            Canvas canvas = (Canvas)Content;
            canvas.IsHitTestVisible = false;
            int i = 0;
            int k = 0;
            foreach (var element in m_selectedelements)
            {
                element.IsHitTestVisible = true;
                canvas.Children.Remove(element);
                // Elements are reinserted at their recorded indices, in list order and while the
                // container is still a child; an index past Count appends. In the A,B,C,D example,
                // B goes in at 1 and D at 3, and removing the container then restores A,B,C,D.
                if (m_zorders[i] <= m_designercanvas.Children.Count)
                    m_designercanvas.Children.Insert(m_zorders[i], element);
                else
                    m_designercanvas.Children.Insert(m_designercanvas.Children.Count, element);
                i++;
                // Positions come from the container's current Left/Top plus the stored offsets, so
                // moving the container moves the elements: offset (20,30) with the container
                // dragged to (200,50) places the element at (220,80).
                Canvas.SetLeft(element, Canvas.GetLeft(this) + m_offsetx[k]);
                Canvas.SetTop(element, Canvas.GetTop(this) + m_offsety[k]);
                k++;
                if (m_selectedelements.Count == 1)
                {
                    // A single element gets back the container's transform, including any rotation
                    // or flip applied while it was selected, together with the angle held in
                    // m_angle.
                    element.RenderTransform = this.RenderTransform;
                    if (element is IconBase)
                    {
                        (element as IconBase).RotationAngle = m_angle;
                    }
                }
            }
            this.RenderTransform = null;
            m_designercanvas.Children.Remove(this);
            // This is the list handed to AddToSelection, so the caller's list is emptied as well.
            m_selectedelements.Clear();
            Content = null;
            Selector.SetIsSelected(this, false);
            m_zorders.Clear();
        }

        internal void RelativeRotate(int angle)
        {
            // Only a single IconBase selection is rotated. The step is added to its current
            // RotationAngle, so 30 on an element at 90 requests 120.
            if (m_selectedelements.Count != 1) return;
            if (m_selectedelements[0] is IconBase)
            {
                double ang = (m_selectedelements[0] as IconBase).RotationAngle;
                PerformEndRotateChange(angle + ang);
            }
        }

        internal void FlipH()
        {
            // Toggles the horizontal flip of an IconBase only when at most one element is
            // selected; an empty selection does nothing.
            if (m_selectedelements.Count > 1) return;
            foreach (var element in m_selectedelements)
            {
                if (element is IconBase)
                {
                    (element as IconBase).FlipH = !(element as IconBase).FlipH;
                }
            }
        }

        internal void FlipV()
        {
            // Same rule as FlipH, for the vertical flip.
            if (m_selectedelements.Count > 1) return;
            foreach (var element in m_selectedelements)
            {
                if (element is IconBase)
                {
                    (element as IconBase).FlipV = !(element as IconBase).FlipV;
                }
            }
        }
    }
}
