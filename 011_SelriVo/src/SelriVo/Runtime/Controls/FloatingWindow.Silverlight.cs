/*
 * Shows a window on a Canvas that the user can drag, resize from its sides and bottom corners,
 * maximize, restore and close, and keeps all such windows in one static list for tiling, cascading
 * and restacking. Each instance adds itself to that list in Init, so InitFloatingWindows must have
 * run before the first constructor, otherwise the Add call throws. The mouse handlers change
 * Canvas.Left/Top and Width/Height step by step, and SaveLayout records those bounds so Restore
 * can bring them back after Maximize. LoadContent wraps the given content in a Viewbox,
 * ScrollViewer or Grid chosen by ViewMode. When advanced stretch is on, the size-change handler
 * reshapes the content to follow the window's aspect ratio.
 */
using System;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Controls;
using System.Collections.Generic;
using System.Windows.Media.Imaging;
using System.Windows.Controls.Primitives;

namespace SelriVo.Runtime.Controls
{
    public partial class FloatingWindow : UserControl
    {
        public event EventHandler<EventArgs> WindowClosed;
        public event EventHandler<EventArgs> WindowMaximized;
        public event EventHandler<EventArgs> WindowPreMaximized;
        /// <summary>
        /// Restore and Close both raise this event, before they change anything.
        /// </summary>
        public event EventHandler<EventArgs> WindowPreMinimized;
        public event EventHandler<EventArgs> WindowRestored;

        #region Private Variables
        /// <summary>
        /// LoadContent creates this wrapper, and it is null until then; Maximize and Restore set
        /// its Margin, so LoadContent must come first.
        /// </summary>
        FrameworkElement WindowContainer;

        /// <summary>
        /// Starting size, used by Init and again by DisposeWindows when it cascades the windows.
        /// </summary>
        const double BEGIN_WIDTH = 768.0;
        const double BEGIN_HEIGHT = 480.0;

        /// <summary>
        /// Pointer position in root coordinates at the last resize step; each MouseMove moves it
        /// forward, so the differences are per step and do not add up.
        /// </summary>
        double m_ResizerStartX = 0.0;
        double m_ResizerStartY = 0.0;
        bool m_Resizing = false;
        double m_MoveStartX = 0.0;
        double m_MoveStartY = 0.0;
        bool m_Moving = false;
        /// <summary>
        /// Natural size of the content when it was loaded; Window_SizeChanged bases its
        /// aspect-ratio math on this, not on the content's current size.
        /// </summary>
        Size m_contentSize = new Size();
        bool m_adavancedStretch = false;

        /// <summary>
        /// Shared by every instance; Init adds to it, Close removes from it, and the static layout
        /// helpers walk it in insertion order.
        /// </summary>
        internal static List<FloatingWindow> m_Windows = null;

        /// <summary>
        /// Custom cursor images that follow the pointer over the two corner resizers; Init creates
        /// them and puts them inside those resizers.
        /// </summary>
        CustomMouseCursor m_NSWECursor1;
        CustomMouseCursor m_NSWECursor2;

        /// <summary>
        /// Normal (non-maximized) bounds, refreshed by SaveLayout and applied again by Restore.
        /// </summary>
        double m_NormalX;
        double m_NormalY;
        double m_NormalWidth;
        double m_NormalHeight;

        /// <summary>
        /// While true, the move and resize handlers do nothing, and UpdateLayoutWindow calls
        /// Maximize again.
        /// </summary>
        bool m_maximized = false;
        #endregion

        #region Public Variables
        public object Tag1;
        /// <summary>
        /// LoadContent assigns this field; it is separate from the inherited UserControl.Content,
        /// so setting it does not change what is displayed.
        /// </summary>
        public FrameworkElement Content = null;
        /// <summary>
        /// Chooses the wrapper that LoadContent builds around the content: Viewbox for
        /// StretchUniform and Fill, ScrollViewer for Scroll, Grid for None.
        /// </summary>
        public enum ViewMode
        {
            Scroll = 0,
            Fill = 1,
            StretchUniform = 2,
            None = 3
        }
        #endregion


        #region Properties
        public static int WindowsCount
        {
            get
            {
                // Gives 0 before InitFloatingWindows has created the list.
                if (m_Windows != null) return m_Windows.Count; else return 0;
            }
        }


        public string Title
        {
            get
            {
                return txtTitle.Text;
            }

            set
            {
                txtTitle.Text = value;
            }
        }
        #endregion Properties

        #region Constructor(s)
        public FloatingWindow()
        {
            InitializeComponent();
            Init();
        }

        /// <summary>
        /// Crea una finestra Floating con immagine sulla barra del titolo
        /// </summary>
        public FloatingWindow(ImageSource imagesource) : this()
        {
            // The bring-to-front-on-click handler is attached only when an image is given, so
            // windows built with the parameterless constructor are not raised by a click on their
            // body.
            if (imagesource != null)
            {
                imgIcon.Source = imagesource;
                this.MouseLeftButtonDown += new MouseButtonEventHandler(FloatingWindow_MouseDown);
            }
        }

        /// <summary>
        /// Raises this window above its sibling windows on any left click that reaches the control.
        /// </summary>
        void FloatingWindow_MouseDown(object sender, MouseButtonEventArgs e)
        {
            FloatingWindow.SendToTop(this);
        }

        /// <summary>
        /// Crea una finestra Floating con immagine sulla barra del titolo
        /// </summary>
        public FloatingWindow(Uri imageuri) : this()
        {
            if (imageuri != null)
            {
                // Builds the title-bar icon from the URI; passing null skips both the icon and the
                // click-to-front handler.
                BitmapImage bi = new BitmapImage(imageuri);
                imgIcon.Source = bi;
                this.MouseLeftButtonDown += new MouseButtonEventHandler(FloatingWindow_MouseDown);
            }
        }


        /// <summary>
        /// Init the list of windows
        /// </summary>
        internal static void InitFloatingWindows()
        {
            // The list is created once and then emptied; windows already on a Canvas stay there
            // but stop being tracked.
            if (m_Windows == null) m_Windows = new List<FloatingWindow>();
            m_Windows.Clear();
        }
        #endregion Constructor(s)

        #region sizer
        /// <summary>
        /// Starts a resize from a side or corner element; the pointer is read relative to the root
        /// so that later moves compare in the same space.
        /// </summary>
        void Resizer_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            if (!m_maximized)
            {
                // Move_MouseLeftButtonDown returns early on handled events, so marking this one
                // stops a resize press from also starting a drag if it bubbles up to that handler.
                e.Handled = true;
                UIElement c = sender as UIElement;
                double x = e.GetPosition(null).X;
                double y = e.GetPosition(null).Y;

                m_ResizerStartX = x;
                m_ResizerStartY = y;

                m_Resizing = true;
                // Capture keeps MouseMove arriving at this thin element while the pointer moves
                // outside it during the drag.
                c.CaptureMouse();
            }
        }

        /// <summary>
        /// Ends a resize. MouseMove also calls it with null arguments when a step would go below
        /// the minimum size; the event args are never read, so null is allowed.
        /// </summary>
        void Resizer_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            if (!m_maximized)
            {
                UIElement c = sender as UIElement;
                m_Resizing = false;
                c.ReleaseMouseCapture();

                m_NSWECursor1.Visibility = Visibility.Collapsed;
                m_NSWECursor2.Visibility = Visibility.Collapsed;
            }
        }

        void Resizer_MouseLeave(object sender, MouseEventArgs e)
        {
            m_NSWECursor1.Visibility = Visibility.Collapsed;
            m_NSWECursor2.Visibility = Visibility.Collapsed;
        }

        /// <summary>
        /// Handles every resizer element: it moves the matching corner cursor, and during a drag it
        /// applies the step delta to the edge that belongs to the sender.
        /// </summary>
        void Resizer_MouseMove(object sender, MouseEventArgs e)
        {
            if (!m_maximized)
            {
                UIElement c = sender as UIElement;

                // Snaps the size back up to MinWidth/MinHeight before any delta is applied.
                if (this.Width <= this.MinWidth) Width = this.MinWidth;
                if (this.Height <= this.MinHeight) Height = this.MinHeight;

                if (sender == ResizerBoth1)
                {
                    m_NSWECursor1.Visibility = Visibility.Visible;
                    m_NSWECursor1.MoveTo(e.GetPosition(ResizerBoth1));
                }
                else m_NSWECursor1.Visibility = Visibility.Collapsed;

                if (sender == ResizerBoth2)
                {
                    m_NSWECursor2.Visibility = Visibility.Visible;
                    m_NSWECursor2.MoveTo(e.GetPosition(ResizerBoth2));
                }
                else m_NSWECursor2.Visibility = Visibility.Collapsed;

                if (m_Resizing)
                {
                    double x = e.GetPosition(null).X;
                    double y = e.GetPosition(null).Y;
                    double diffx = x - m_ResizerStartX;
                    double diffy = y - m_ResizerStartY;

                    // Right edge: width grows by the delta. Example with MinWidth 300: Width 400
                    // and diffx -120 would give 280, so the drag ends and the width stays 400.
                    if (sender == ResizerDX)
                    {
                        m_ResizerStartX = x;
                        if (Width + diffx >= MinWidth) Width += diffx;
                        else Resizer_MouseLeftButtonUp(sender, null);
                    }

                    // Left edge: Left moves by diffx and Width shrinks by the same amount, so the
                    // right edge stays fixed. Example: Left 100, Width 500, diffx 20 gives Left
                    // 120 and Width 480.
                    if (sender == ResizerSX)
                    {
                        SetValue(Canvas.LeftProperty, (double)GetValue(Canvas.LeftProperty) + diffx);
                        if (Width - diffx >= MinWidth) Width -= diffx;
                        else Resizer_MouseLeftButtonUp(sender, null);
                        m_ResizerStartX = x;
                    }

                    if (sender == ResizerBottom)
                    {
                        m_ResizerStartY = y;
                        if (Height + diffy >= MinHeight) Height += diffy;
                        else Resizer_MouseLeftButtonUp(sender, null);
                    }

                    // Bottom-right corner: height and width both grow with the pointer, and each
                    // one checks its own minimum.
                    if (sender == ResizerBoth1)
                    {
                        m_NSWECursor1.MoveTo(e.GetPosition(ResizerBoth1));
                        m_ResizerStartY = y;
                        m_ResizerStartX = x;
                        if (Height + diffy >= MinHeight) Height += diffy;
                        else Resizer_MouseLeftButtonUp(sender, null);
                        if (Width + diffx >= MinWidth) Width += diffx;
                        else Resizer_MouseLeftButtonUp(sender, null);
                    }

                    // Bottom-left corner: the vertical part works like the bottom edge and the
                    // horizontal part like the left edge.
                    if (sender == ResizerBoth2)
                    {
                        m_NSWECursor2.MoveTo(e.GetPosition(ResizerBoth2));
                        SetValue(Canvas.LeftProperty, (double)GetValue(Canvas.LeftProperty) + diffx);
                        m_ResizerStartY = y;
                        m_ResizerStartX = x;
                        if (Height + diffy >= MinHeight) Height += diffy;
                        else Resizer_MouseLeftButtonUp(sender, null);
                        if (Width - diffx >= MinWidth) Width -= diffx;
                        else Resizer_MouseLeftButtonUp(sender, null);
                    }
                }
                // Runs on every move over a resizer, not only while dragging, so the saved normal
                // bounds always match the current ones.
                SaveLayout();
            }
        }
        #endregion sizer

        #region move
        /// <summary>
        /// Starts a drag: brings the window to the front, makes it slightly transparent while it
        /// moves, and captures the mouse on the sender.
        /// </summary>
        void Move_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            if (e.Handled) return;
            if (!m_maximized)
            {
                FloatingWindow.SendToTop(this);
                e.Handled = true;
                UIElement c = sender as UIElement;
                double x = e.GetPosition(null).X;
                double y = e.GetPosition(null).Y;

                m_MoveStartX = x;
                m_MoveStartY = y;

                m_Moving = true;
                this.Opacity = 0.9;
                c.CaptureMouse();
            }
        }

        void Move_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            if (e.Handled) return;
            if (!m_maximized)
            {
                UIElement c = sender as UIElement;
                m_Moving = false;
                this.Opacity = 1.0;
                c.ReleaseMouseCapture();
            }
        }

        /// <summary>
        /// Each step moves the window by how far the pointer moved since the last step. Example:
        /// Left 50, start x 200, pointer at 215 gives Left 65 and a new start of 215.
        /// </summary>
        void Move_MouseMove(object sender, MouseEventArgs e)
        {
            if (m_Moving)
            {
                UIElement c = sender as UIElement;
                double x = e.GetPosition(null).X;
                double y = e.GetPosition(null).Y;

                SetValue(Canvas.LeftProperty, (double)GetValue(Canvas.LeftProperty) + x - m_MoveStartX);
                SetValue(Canvas.TopProperty, (double)GetValue(Canvas.TopProperty) + y - m_MoveStartY);
                m_MoveStartX = x;
                m_MoveStartY = y;
                SaveLayout();
            }
        }
        #endregion move

        #region sendtotop
        /// <summary>
        /// The parent must be a Canvas, because the cast throws otherwise. Every sibling above the
        /// element drops one level, anything at or above the child count is clamped to count-1, and
        /// the element gets count. Example: z 1,2,3 and raising the one at 1 gives 3,1,2.
        /// </summary>
        public static void SendToTop(FrameworkElement frameworkElement)
        {
            // An element not yet in the visual tree is left alone.
            if (frameworkElement.Parent == null) return;
            Canvas c = (Canvas)frameworkElement.Parent;
            int zindex = (int)frameworkElement.GetValue(Canvas.ZIndexProperty);
            int elementi = c.Children.Count;

            foreach (UIElement ui in c.Children)
            {
                int zin = (int)ui.GetValue(Canvas.ZIndexProperty);
                if (zin > zindex)
                {
                    ui.SetValue(Canvas.ZIndexProperty, --zin);
                }
                if (zin >= elementi)
                {
                    ui.SetValue(Canvas.ZIndexProperty, (elementi - 1));
                }
            }
            frameworkElement.SetValue(Canvas.ZIndexProperty, elementi);
        }
        #endregion sendtotop

        /// <summary>
        /// Copies the current position and size into the normal bounds; an unset Canvas.Left/Top
        /// reads as 0.
        /// </summary>
        private void SaveLayout()
        {
            m_NormalX = (double)GetValue(Canvas.LeftProperty);
            m_NormalY = (double)GetValue(Canvas.TopProperty);
            m_NormalWidth = Width;
            m_NormalHeight = Height;
        }

        /// <summary>
        /// Fills the parent, hides the header and the resizers, and uses the header row for
        /// content. Calling it again while already maximized recomputes the size but keeps the
        /// first saved bounds.
        /// </summary>
        internal void Maximize()
        {
            if (WindowPreMaximized != null) WindowPreMaximized(this, new EventArgs());
            // The saved bounds are skipped when already maximized, so a repeated call does not
            // replace them with the full-parent size.
            if (!m_maximized) SaveLayout();

            m_maximized = true;

            ControlsBox.MaximizeButtonVisible = false;
            ControlsBox.MinimizeButtonVisible = true;
            Header.Visibility = Visibility.Collapsed;
            windowBorder.CornerRadius = new CornerRadius(0, 0, 0, 0);

            WindowFill.SetValue(Grid.RowProperty, 0);
            WindowFill.SetValue(Grid.RowSpanProperty, 4);

            WindowContainer.Margin = new Thickness(5);
            // The negative top margin pulls the content up over the area the collapsed header
            // used.
            WindowContainerBorder.Margin = new Thickness(0, -22, 0, 0);

            // The parent is cast to FrameworkElement, and its current laid-out size becomes the
            // window size.
            double ww = ((FrameworkElement)this.Parent).ActualWidth;
            double hh = ((FrameworkElement)this.Parent).ActualHeight;

            SetValue(Canvas.LeftProperty, 0.0);
            SetValue(Canvas.TopProperty, 0.0);

            Width = ww;
            Height = hh;

            ResizerBoth1.Visibility = Visibility.Collapsed;
            ResizerBoth2.Visibility = Visibility.Collapsed;
            ResizerBottom.Visibility = Visibility.Collapsed;
            ResizerSX.Visibility = Visibility.Collapsed;
            ResizerDX.Visibility = Visibility.Collapsed;

            if (WindowMaximized != null) WindowMaximized(this, new EventArgs());

            SendToTop(this);

            // The control buttons are hidden only when the current configuration has both a
            // full-screen desktop and windows that cannot be resized.
            if ((SelriVo.Runtime.RuntimeHelper.UIEngine.CurrentPlant.Configuration.FullScreenDesktop) && (!SelriVo.Runtime.RuntimeHelper.UIEngine.CurrentPlant.Configuration.ResizableWindows)) ControlButtons.Visibility = Visibility.Collapsed;
            else ControlButtons.Visibility = Visibility.Visible;

            ControlButtons.UpdateLayout();
        }

        /// <summary>
        /// Lays all tracked windows out in a grid of 1.6:1 cells on the first window's Canvas, in
        /// list order. Example: 5 windows on 1000x600 gives X=3 and Y=2; w=332 and h=298.5, then h
        /// drops to 207.5 to keep 1.6.
        /// </summary>
        internal static void TileWindows()
        {
            if (m_Windows == null) return;
            if (m_Windows.Count == 0) return;

            int X = (int)(Math.Round(Math.Sqrt(m_Windows.Count)));
            int Y = (int)(Math.Round(m_Windows.Count / (double)X));
            // Adds a column when the rounded rows and columns do not cover every window. Example:
            // 5 gives 2x2=4, so X becomes 3.
            if ((X * Y) < m_Windows.Count) X++;
            double ww = ((Canvas)m_Windows[0].Parent).ActualWidth;
            double hh = ((Canvas)m_Windows[0].Parent).ActualHeight;
            double marginX = 1;
            double marginY = 1;
            double margin_top = 0;
            double margin_left = 0;

            double w = (ww - margin_left - marginX * (X + 1)) / X;
            double h = (hh - margin_top - marginY * (Y + 1)) / Y;

            // Shrinks whichever side is too large relative to 1.6:1, so cells never grow past the
            // space that was computed.
            if (1.6 >= (w / h)) h = w / 1.6;
            else w = h * 1.6;

            int k = 0;
            foreach (FloatingWindow fw in m_Windows)
            {
                // (X + k) % X equals k % X: the column index. The row is k / X rounded down.
                double _lft = margin_left + marginX + ((X + k) % X) * (w + marginX);
                double _top = margin_top + marginY + ((Math.Floor((double)k / (double)X))) * (h + marginY);
                fw.SetValue(Canvas.LeftProperty, _lft);
                fw.SetValue(Canvas.TopProperty, _top);
                fw.Width = w;
                fw.Height = h;
                fw.SaveLayout();
                k++;
            }
        }

        /// <summary>
        /// Cascades every window at the starting size, starting from (50,20). The step is 80
        /// divided by the window count, so 4 windows sit at (50,20), (70,40), (90,60), (110,80).
        /// Each is raised in turn, so the last in the list ends on top.
        /// </summary>
        internal static void DisposeWindows()
        {
            if (m_Windows == null) return;
            if (m_Windows.Count == 0) return;

            double left = 50;
            double top = 20;
            double step = 8.0 * 10.0 / m_Windows.Count;

            foreach (FloatingWindow fw in m_Windows)
            {
                fw.Width = BEGIN_WIDTH;
                fw.Height = BEGIN_HEIGHT;
                fw.SetValue(Canvas.LeftProperty, left);
                fw.SetValue(Canvas.TopProperty, top);
                FloatingWindow.SendToTop(fw);

                left += step;
                top += step;

                fw.SaveLayout();
            }
        }

        /// <summary>
        /// Shows the header and resizers again, rounds the corners and puts back the saved normal
        /// bounds. It is also what the minimize button does.
        /// </summary>
        internal void Restore()
        {
            if (WindowPreMinimized != null) WindowPreMinimized(this, new EventArgs());
            m_maximized = false;

            ControlsBox.MaximizeButtonVisible = true;
            ControlsBox.MinimizeButtonVisible = false;
            Header.Visibility = Visibility.Visible;
            WindowFill.SetValue(Grid.RowProperty, 1);
            WindowFill.SetValue(Grid.RowSpanProperty, 3);
            windowBorder.CornerRadius = new CornerRadius(4, 4, 4, 4);
            WindowContainerBorder.Margin = new Thickness(0, 0, 0, 0);

            Width = m_NormalWidth;
            Height = m_NormalHeight;
            WindowContainer.Margin = new Thickness(1);

            SetValue(Canvas.LeftProperty, m_NormalX);
            SetValue(Canvas.TopProperty, m_NormalY);

            ResizerBoth1.Visibility = Visibility.Visible;
            ResizerBoth2.Visibility = Visibility.Visible;
            ResizerBottom.Visibility = Visibility.Visible;
            ResizerSX.Visibility = Visibility.Visible;
            ResizerDX.Visibility = Visibility.Visible;

            if (WindowRestored != null) WindowRestored(this, new EventArgs());
        }

        /// <summary>
        /// Applies the current state again, for example to refit a maximized window after its
        /// parent changed size.
        /// </summary>
        internal void UpdateLayoutWindow()
        {
            if (m_maximized) Maximize();
            else Restore();
        }

        internal static void UpdateLayoutWindows()
        {
            if (m_Windows == null) return;
            foreach (FloatingWindow fw in m_Windows) fw.UpdateLayoutWindow();
        }

        /// <summary>
        /// Tells content that implements IWindowDisposable that its window is closing, only when it
        /// sits in a Viewbox or ScrollViewer. Then it removes the window from the list and from its
        /// parent panel, and raises WindowClosed last.
        /// </summary>
        internal void Close()
        {
            if (WindowPreMinimized != null) WindowPreMinimized(this, new EventArgs());
            if (this.WindowContainer is Viewbox)
            {
                if (((Viewbox)this.WindowContainer).Child != null)
                {
                    if (((Viewbox)this.WindowContainer).Child is IWindowDisposable)(((Viewbox)this.WindowContainer).Child as IWindowDisposable).WindowClosed();
                }
            }
            else
            {
                if (this.WindowContainer is ScrollViewer)
                {
                    if (((ScrollViewer)this.WindowContainer).Content != null)
                    {
                        if (((ScrollViewer)this.WindowContainer).Content is IWindowDisposable)(((ScrollViewer)this.WindowContainer).Content as IWindowDisposable).WindowClosed();
                    }
                }
            }

            m_Windows.Remove(this);
            (this.Parent as Panel).Children.Remove(this);

            if (WindowClosed != null) WindowClosed(this, new EventArgs());
        }

        /// <summary>
        /// Places the window and records the new position as its normal bounds.
        /// </summary>
        internal void Move(double x, double y)
        {
            this.SetValue(Canvas.LeftProperty, x);
            this.SetValue(Canvas.TopProperty, y);
            this.UpdateLayout();
            SaveLayout();
        }


        void Close_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        void Maximize_Click(object sender, RoutedEventArgs e)
        {
            this.Maximize();
        }

        /// <summary>
        /// Maximize makes the minimize button visible, and this handler takes the window back to
        /// its normal bounds.
        /// </summary>
        void Minimize_Click(object sender, RoutedEventArgs e)
        {
            this.Restore();
        }

        internal static void RestoreAllWindows()
        {
            if (m_Windows == null) return;
            foreach (FloatingWindow fw in m_Windows)
            {
                fw.Restore();
            }
        }


        /// <summary>
        /// Hooks up the control box, sets the size limits that the resize handlers enforce, and
        /// adds the corner cursors 8 pixels in from the inner corners.
        /// </summary>
        void Init()
        {
            ControlsBox.CloseClick += new RoutedEventHandler(Close_Click);
            ControlsBox.MaximizeClick += new RoutedEventHandler(Maximize_Click);
            ControlsBox.MinimizeClick += new RoutedEventHandler(Minimize_Click);

            m_adavancedStretch = false;

            this.MinHeight = 150;
            this.MinWidth = 300;
            this.Width = BEGIN_WIDTH;
            this.Height = BEGIN_HEIGHT;
            m_maximized = false;

            m_NSWECursor1 = new CustomMouseCursor();
            m_NSWECursor1.SetCursor("/SelriVo.Runtime;component/Images/NSWE1.png");
            m_NSWECursor1.SetValue(Canvas.LeftProperty, ResizerBoth1.Width - 8.0);
            m_NSWECursor1.SetValue(Canvas.TopProperty, ResizerBoth1.Height - 8.0);
            ResizerBoth1.Children.Add(m_NSWECursor1);

            m_NSWECursor2 = new CustomMouseCursor();
            m_NSWECursor2.SetCursor("/SelriVo.Runtime;component/Images/NSWE2.png");
            m_NSWECursor2.SetValue(Canvas.LeftProperty, -8.0);
            m_NSWECursor2.SetValue(Canvas.TopProperty, ResizerBoth1.Height - 8.0);
            ResizerBoth2.Children.Add(m_NSWECursor2);

            // m_Windows must already exist here; see InitFloatingWindows.
            m_Windows.Add(this);

            ControlsBox.MaximizeButtonVisible = true;
            ControlsBox.MinimizeButtonVisible = false;

            this.SizeChanged+=new SizeChangedEventHandler(Window_SizeChanged);
        }

        /// <summary>
        /// The content is read at once for its size, so it must not be null. The mode chooses the
        /// wrapper, and inheritBackground moves the content's root background onto the window.
        /// </summary>
        public void LoadContent(string title, FrameworkElement content, bool advancedStretch, bool inheritBackground, ViewMode mode)
        {
            Title = title;

            m_adavancedStretch = advancedStretch;

            this.Content = content;

            // Captured only here; later resizes done by Window_SizeChanged do not change this base
            // size.
            m_contentSize = new Size(content.Width, content.Height);


            // The Uniform stretch set first is replaced by Fill when advanced stretch is on;
            // Window_SizeChanged then reshapes the child so Fill does not distort it.
            if (mode == ViewMode.StretchUniform)
            {
                WindowContainer = new Viewbox();
                Viewbox v = WindowContainer as Viewbox;
                v.Stretch = System.Windows.Media.Stretch.Uniform;
				v.HorizontalAlignment = HorizontalAlignment.Center;
				v.VerticalAlignment = VerticalAlignment.Center;
                this.WindowContainerBorder.Child = WindowContainer;
                v.Child = content;

                if (advancedStretch) v.Stretch = System.Windows.Media.Stretch.Fill;
                else v.Stretch = System.Windows.Media.Stretch.Uniform;
            }
            else if (mode == ViewMode.Fill)
            {
                WindowContainer = new Viewbox();
                Viewbox v = WindowContainer as Viewbox;
                v.Stretch = System.Windows.Media.Stretch.Fill;
                v.HorizontalAlignment = HorizontalAlignment.Center;
                v.VerticalAlignment = VerticalAlignment.Center;
                WindowContainerBorder.Child = WindowContainer;
                v.Child = content;
            }

            else if (mode == ViewMode.Scroll)
            {
                // Scrollbars show only when the content is larger than the viewport.
                WindowContainer = new ScrollViewer();
                ScrollViewer sv = WindowContainer as ScrollViewer;
                sv.HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch;
                sv.VerticalAlignment = System.Windows.VerticalAlignment.Stretch;

                sv.HorizontalScrollBarVisibility = ScrollBarVisibility.Auto;
                sv.VerticalScrollBarVisibility = ScrollBarVisibility.Auto;
                this.WindowContainerBorder.Child = WindowContainer;
                sv.Content = content;
            }

            else if (mode == ViewMode.None)
            {
                // Content in this mode is neither notified by Close nor reshaped by
                // Window_SizeChanged.
                WindowContainer = new Grid();
                WindowContainerBorder.Child = WindowContainer;
                WindowContainer.HorizontalAlignment = HorizontalAlignment.Stretch;
                WindowContainer.VerticalAlignment = VerticalAlignment.Stretch;
                (WindowContainer as Grid).Children.Add(content);
                (WindowContainer as Grid).UpdateLayout();
            }

            //Aggiorna lo sfondo della finestra in base allo sfondo del child
            if (content is Canvas)
            {
                this.WindowContainerBorder.Background = (content as Canvas).Background;
            }

            // With inheritBackground, an element named LayoutRoot in the content's name scope
            // gives its Grid or Canvas background to the window border and then loses it.
            if (content != null)
            {
                if (inheritBackground)
                {
                    FrameworkElement e = (FrameworkElement)content.FindName("LayoutRoot");
                    if ((e != null) && (e is Grid))
                    {
                        this.WindowContainerBorder.Background = (e as Grid).Background;
                        (e as Grid).Background = null;
                    }
                    if ((e != null) && (e is Canvas))
                    {
                        this.WindowContainerBorder.Background = (e as Canvas).Background;
                        (e as Canvas).Background = null;
                    }
                }
            }

            // Lets user-control content receive keyboard focus.
            if (content is UserControl) ((UserControl)content).IsTabStop = true;
        }


        /// <summary>
        /// Only acts with advanced stretch on and a Viewbox or ScrollViewer wrapper. It resizes the
        /// child so its aspect matches the window's, while one of its sides stays at the natural
        /// size.
        /// </summary>
        void Window_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            FrameworkElement child = null;
            if (!m_adavancedStretch || WindowContainer == null) return;
            if (WindowContainer is Viewbox)
            {
                child = ((Viewbox)WindowContainer).Child as FrameworkElement;
            }
            else if (WindowContainer is ScrollViewer)
            {
                child = ((ScrollViewer)WindowContainer).Content as FrameworkElement;
            }
            if (child == null) return;

            double windowratio = this.ActualWidth / this.ActualHeight;
            double contentratio = m_contentSize.Width / m_contentSize.Height;
            // The child is detached from the wrapper, resized, then attached again, with a layout
            // pass after each change.
            if (WindowContainer is Viewbox)
            {
                ((Viewbox)WindowContainer).Child = null;
            }
            else if (WindowContainer is ScrollViewer) ((ScrollViewer)WindowContainer).Content = null;
            WindowContainer.UpdateLayout();
            // Example with content 800x600 (about 1.333): a 1000x500 window (2.0) gives height
            // 600*1.333/2 = 400, so 800x400. A 600x800 window (0.75) gives width 800*0.75/1.333 =
            // 450, so 450x600.
            if (windowratio >= contentratio)
            {
                child.Height = (m_contentSize.Height * contentratio) / windowratio;
                child.Width = m_contentSize.Width;
            }
            else
            {
                child.Width = (m_contentSize.Width * windowratio) / contentratio;
                child.Height = m_contentSize.Height;
            }
            if (WindowContainer is Viewbox)
            {
                ((Viewbox)WindowContainer).Child = child;
            }
            else if (WindowContainer is ScrollViewer) ((ScrollViewer)WindowContainer).Content = child;
            WindowContainer.UpdateLayout();
        }
    }
}
