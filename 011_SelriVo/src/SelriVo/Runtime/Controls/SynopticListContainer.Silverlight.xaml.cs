/*
 * Shows the permitted synoptics as a horizontal strip of icon buttons, placed in one canvas per
 * group inside cvsSynopticList, with left and right arrow buttons that scroll it one button at a
 * time. LoadSynoptics filters and groups the synoptics, builds the buttons and fills m_layouts
 * with one SynopticLayout per button, which the scrolling and state methods all read. Scrolling
 * keeps an inclusive window m_firstindex..m_lastindex over m_layouts. RefillSynoptics shifts the
 * group canvases so the window's first button sits at the left edge, CheckVisibilitySynoptics
 * fades and disables buttons outside column 1 of layoutRoot, and CheckScroll recomputes the
 * window's end and the arrows. Button clicks are forwarded through SynopticClick, and OpenSynoptic
 * and CloseSynoptic let the owner mark buttons as opened.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Collections.Generic;

namespace SelriVo.Runtime.Controls
{
    public partial class SynopticListContainer : UserControl
    {
        #region Externals UI Events

        /// <summary>
        /// Raised when a synoptic button is clicked, with the ImageReflectedButton as sender;
        /// LoadSynoptics also stores that button in the synoptic's Tag.
        /// </summary>
        public event EventHandler<EventArgs> SynopticClick;

        #endregion

        #region Constructors

        public SynopticListContainer()
        {
            // Required to initialize variables
            InitializeComponent();
            // Init must follow InitializeComponent because it attaches handlers to btnDx and
            // btnSx, which are assigned from the XAML there.
            Init();
        }

        #endregion

        #region Controls

        public void Init()
        {
            ((UserControl)this).Loaded += new RoutedEventHandler(SynopticListContainer_Loaded);
            btnDx.Click += new RoutedEventHandler(btnDx_Click);
            btnSx.Click += new RoutedEventHandler(btnSx_Click);
            ((UserControl)this).SizeChanged += new SizeChangedEventHandler(SynopticListContainer_SizeChanged);
            // Starts empty, so until LoadSynoptics fills it, CheckScroll and RefillSynoptics
            // return early.
            m_layouts = new List<SynopticLayout>();
            Desktopwidth = 1000;
        }

        private void SynopticListContainer_Loaded(object sender, RoutedEventArgs e)
        {
            CheckScroll();
        }

        private void SynopticListContainer_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            // CheckScroll may reset the window and move the canvases, so CheckVisibilitySynoptics
            // runs afterwards to judge each button against the new width and positions.
            CheckScroll();
            CheckVisibilitySynoptics();
        }

        private void btnSx_Click(object sender, RoutedEventArgs e)
        {
            // Moves both ends of the window left by one so its size stays fixed; at index 0
            // nothing moves and only the arrows are refreshed.
            if (m_firstindex >= 1)
            {
                m_firstindex--;
                m_lastindex--;
                RefillSynoptics();
            }
            CheckSXDXButtons();
        }

        private void btnDx_Click(object sender, RoutedEventArgs e)
        {
            // Moves right only while the window ends before the final index m_elements - 1; e.g.
            // with 8 buttons a window of 2..5 becomes 3..6.
            if (m_lastindex < m_elements - 1)
            {
                m_firstindex++;
                m_lastindex++;
                RefillSynoptics();
            }
            CheckSXDXButtons();
        }

        #endregion

        #region Layout logic

        /// <summary>
        /// Width the strip may use: the actual width of layoutRoot's middle column. A button counts
        /// as visible only if it lies fully between 0 and this width.
        /// </summary>
        private double ButtonClientWidth
        {
            get
            {
                return layoutRoot.ColumnDefinitions[1].ActualWidth;
            }

        }

        /// <summary>
        /// A button's left edge in the strip is its group canvas's Canvas.Left plus its own
        /// Canvas.Left. A button outside 0..ButtonClientWidth is disabled, faded and flagged
        /// OutView, which CloseSynoptic reads later.
        /// </summary>
        private void CheckVisibilitySynoptics()
        {
            double groupcanvasX;
            double buttonX;
            foreach (SynopticLayout layout in m_layouts)
            {
                groupcanvasX = (double)layout.GroupCanvas.GetValue(Canvas.LeftProperty);
                buttonX = (double)layout.Button.GetValue(Canvas.LeftProperty);
                // E.g. a canvas at -10 with a button at 10 gives 0; with width 50 that button
                // stays in view only if ButtonClientWidth is at least 50.
                if ((groupcanvasX + buttonX < 0) || (groupcanvasX + buttonX + layout.Width > ButtonClientWidth))
                {
                    layout.Button.IsEnabled = false;
                    layout.Button.Opacity = ISOUTVIEW_OPACITY;
                    layout.OutView = true;
                }
                else
                {
                    layout.OutView = false;
                    // An opened button in view keeps the opened opacity, and its IsEnabled is left
                    // as it was.
                    if (!layout.IsOpened)
                    {
                        layout.Button.IsEnabled = true;
                        layout.Button.Opacity = ISCLOSE_OPACITY;
                    }
                    else layout.Button.Opacity = ISOPENED_OPACITY;
                }
            }
        }

        /// <summary>
        /// Positions come from the stored layout-time values rather than the current Canvas.Left,
        /// so repeated calls don't add up shifts.
        /// </summary>
        private void RefillSynoptics()
        {
            double shift;
            List<Canvas> movedcanvas = new List<Canvas>();

            if (m_layouts.Count == 0) return;

            // Shift that puts the window's first button at strip position 0. E.g. a button at x 10
            // in a canvas laid out at 134 gives -144: that canvas moves to -10, and a canvas laid
            // out at 0 moves to -144, off to the left.
            shift = -(m_layouts[m_firstindex].GroupCanvasX + m_layouts[m_firstindex].x);

            foreach (SynopticLayout synoptic in m_layouts)
            {
                // Several layouts share one group canvas, so the list makes each canvas move only
                // once.
                if (!movedcanvas.Contains(synoptic.GroupCanvas))
                {
                    synoptic.GroupCanvas.SetValue(Canvas.LeftProperty, synoptic.GroupCanvasX + shift);
                    movedcanvas.Add(synoptic.GroupCanvas);
                }
            }
            CheckVisibilitySynoptics();
        }

        #endregion

        #region Loading Synoptics

        /// <summary>
        /// m_elements is the count of synoptics kept by LoadSynoptics. m_firstindex and m_lastindex
        /// are the inclusive window bounds, used as indexes into m_layouts.
        /// </summary>
        private int m_elements = 0;
        private int m_firstindex = 0;
        private int m_lastindex = 0;

        public void LoadSynoptics(List<Synoptic> synoptics)
        {
            ImageReflectedButton ibutton;
            Dictionary<string, List<Synoptic>> dictionary = new Dictionary<string, List<Synoptic>>();
            List<Synoptic> toremove = new List<Synoptic>();

            // Marks for removal from the caller's own list each synoptic whose device is neither
            // PLC nor Variables, or whose User level, compared as a byte, is above the current
            // user's level. Removal runs in a second loop because a List can't change while it is
            // being enumerated.
            foreach (Synoptic synoptic in synoptics)
                if ((synoptic.Device != DeviceType.PLC) && (synoptic.Device != DeviceType.Variables))
                    toremove.Add(synoptic);
                else
                    if ((byte)synoptic.User > (byte)RuntimeHelper.UIEngine.CurrentUser.Level) toremove.Add(synoptic);
            foreach (Synoptic synoptic in toremove)
                synoptics.Remove(synoptic);

            // The window starts as the whole list, and CheckScroll below trims m_lastindex to what
            // fits.
            m_elements = synoptics.Count;
            m_firstindex = 0;
            m_lastindex = m_elements - 1;

            double iwidth = 50;
            double iheight = 50;

            // Sorting before grouping keeps each group's buttons in sorted order.
            synoptics.Sort();

            foreach (Synoptic synoptic in synoptics)
            {
                // Group is read by reflection from the UserInterface's runtime type, so that type
                // needs a public Group property holding a string; otherwise the lookup or the cast
                // throws.
                string group = (string)synoptic.UserInterface.GetType().GetProperty("Group").GetValue(synoptic.UserInterface, null);
                // The first pass takes only synoptics with no group, so the empty key is added to
                // the dictionary before any named group.
                if (group == "")
                {
                    if (!dictionary.ContainsKey(group.ToLower()))
                    {
                        List<Synoptic> list = new List<Synoptic>();
                        dictionary.Add(group.ToLower(), list);
                        list.Add(synoptic);
                    }
                    else
                        dictionary[group.ToLower()].Add(synoptic);
                }
            }

            foreach (Synoptic synoptic in synoptics)
            {
                string group = (string)synoptic.UserInterface.GetType().GetProperty("Group").GetValue(synoptic.UserInterface, null);
                // Named groups are keyed in lower case, so names differing only in case share one
                // canvas; the label later shows the first member's own spelling.
                if (group != "")
                {
                    if (!dictionary.ContainsKey(group.ToLower()))
                    {
                        List<Synoptic> list = new List<Synoptic>();
                        dictionary.Add(group.ToLower(), list);
                        list.Add(synoptic);
                    }
                    else
                        dictionary[group.ToLower()].Add(synoptic);
                }
            }


            cvsSynopticList.Height = iheight;
            double x = 0;
            double y = 0;
            double groupcanvasx = 0;

            foreach (string groupname in dictionary.Keys)
            {
                // Buttons start 10 into their group canvas and step by the button width plus 5;
                // e.g. two buttons sit at 10 and 65, and x ends at 120.
                x = 10;
                Canvas groupcanvas = new Canvas();
                groupcanvas.SetValue(Canvas.LeftProperty, groupcanvasx);
                groupcanvas.SetValue(Canvas.TopProperty, y);
                cvsSynopticList.Children.Add(groupcanvas);

                groupcanvas.Height = iheight + 100;
                // The strip is 10 taller than a button, while the group canvas is 100 taller,
                // which leaves room for the label at iheight + 2.
                cvsSynopticList.Height = iheight + 10;

                foreach (Synoptic synoptic in dictionary[groupname])
                {
                    ibutton = new ImageReflectedButton();
                    synoptic.Tag = ibutton;

                    ibutton.Width = iwidth;
                    ibutton.Height = iheight;
                    ibutton.Margin = new Thickness(3, 0, 0, 3);
                    ibutton.VerticalAlignment = VerticalAlignment.Bottom;

                    ibutton.BackgroundImageSource = synoptic.IconSource;
                    ibutton.Text = synoptic.Description;
                    ibutton.Click += new RoutedEventHandler(btnSynoptic_Click);
                    ibutton.MouseEnter += new MouseEventHandler(btnSynoptic_MouseEnter);
                    groupcanvas.Children.Add(ibutton);
                    ibutton.SetValue(Canvas.LeftProperty, x);
                    ibutton.SetValue(Canvas.TopProperty, y);

                    // Keeps the layout-time coordinates that RefillSynoptics and CheckScroll work
                    // from. Entries follow group order, then sort order within each group.
                    SynopticLayout synopticlayout = new SynopticLayout();
                    synopticlayout.x = x;
                    synopticlayout.y = y;
                    synopticlayout.IsOpened = false;
                    synopticlayout.GroupCanvasX = groupcanvasx;
                    synopticlayout.Width = iwidth;
                    synopticlayout.Synoptic = synoptic;
                    synopticlayout.Height = iheight;
                    synopticlayout.Button = ibutton;
                    synopticlayout.GroupCanvas = groupcanvas;
                    m_layouts.Add(synopticlayout);

                    x = x + iwidth + 5;
                }
                groupcanvas.Width = x + 100;
                TextBlock label = null;
                // Labels and group hover handlers exist only with more than one group; with a
                // single group each layout's Label stays null.
                if (dictionary.Count > 1)
                {
                    label = new TextBlock();
                    groupcanvas.Children.Add(label);
                    label.SetValue(Canvas.LeftProperty, 0d);
                    label.SetValue(Canvas.TopProperty, iheight + 2);
                    label.TextAlignment = TextAlignment.Left;
                    label.FontSize = 13;
                    label.Foreground = new SolidColorBrush(Colors.White);
                    SkewTransform skew = new SkewTransform();
                    skew.AngleY = 0;
                    skew.CenterX = 0;
                    skew.CenterY = 0;
                    label.RenderTransform = skew;
                    label.Opacity = GROUP_OPACITY;
                    label.Width = groupcanvas.Width;
                    label.Height = 20;
                    groupcanvas.MouseEnter += new MouseEventHandler(groupname_MouseEnter);
                    groupcanvas.MouseLeave += new MouseEventHandler(groupname_MouseLeave);
                    string group = (string)dictionary[groupname][0].UserInterface.GetType().GetProperty("Group").GetValue(dictionary[groupname][0].UserInterface, null);
                    label.Text = group;
                }

                // Gives every layout in this canvas the group's label, or null, for the group
                // hover handlers.
                foreach (SynopticLayout synoptic in m_layouts)
                {
                    if (synoptic.GroupCanvas == groupcanvas)
                        synoptic.Label = label;
                }

                // The next group starts 14 past this group's final step; e.g. a group at 0 with x
                // ending at 120 is followed by one at 134.
                groupcanvasx = groupcanvasx + x + 14;
            }

            // With the total width set, CheckScroll decides whether arrows are needed, and
            // RefillSynoptics then positions the canvases for the window.
            cvsSynopticList.Width = groupcanvasx;

            CheckScroll();

            RefillSynoptics();

            if (synoptics.Count == 0)
            {
                btnDx.Visibility = btnSx.Visibility = Visibility.Collapsed;
            }
        }

        /// <summary>
        /// Per-button record: its position inside its group canvas (x, y), the canvas's layout-time
        /// left (GroupCanvasX), the button, canvas and optional label, and the opened and
        /// out-of-view states.
        /// </summary>
        class SynopticLayout
        {
            public double x;
            public double y;
            public double Width;
            public double Height;
            public double GroupCanvasX;
            public ImageReflectedButton Button;
            public Canvas GroupCanvas;
            public TextBlock Label;
            public bool IsOpened;
            public Synoptic Synoptic;
            public bool OutView;
        }

        private void groupname_MouseLeave(object sender, MouseEventArgs e)
        {
            foreach (SynopticLayout layout in m_layouts)
                layout.Label.Opacity = GROUP_OPACITY;
        }

        /// <summary>
        /// Raises the opacity of the hovered canvas's shared label and dims every other label.
        /// </summary>
        private void groupname_MouseEnter(object sender, MouseEventArgs e)
        {
            foreach (SynopticLayout layout in m_layouts)
            {
                if (sender == layout.GroupCanvas)
                {
                    layout.Label.Opacity = GROUPON_OPACITY;
                }
                else
                    layout.Label.Opacity = GROUP_OPACITY;
            }
        }

        private void btnSynoptic_Click(object sender, RoutedEventArgs e)
        {
            if (SynopticClick != null) SynopticClick(sender, e);
        }

        /// <summary>
        /// Z-index acts within each group canvas. All buttons drop to 0 and labels go to 2, then
        /// the hovered button rises to 1, above its neighbours but still under the label.
        /// </summary>
        private void btnSynoptic_MouseEnter(object sender, MouseEventArgs e)
        {
            ImageReflectedButton ibutton = sender as ImageReflectedButton;
            foreach (Canvas c in cvsSynopticList.Children)
            {
                foreach (FrameworkElement element in c.Children)
                {
                    if (element is ImageReflectedButton) Canvas.SetZIndex(element, 0);
                    if (element is TextBlock) Canvas.SetZIndex(element, 2);
                }
            }
            Canvas.SetZIndex(ibutton, 1);
        }

        private void CheckSXDXButtons()
        {
            // The left arrow shows when the window starts after index 0, and the right arrow when
            // it ends before the last index.
            if (m_firstindex > 0)
                btnSx.Visibility = Visibility.Visible;
            else
                btnSx.Visibility = Visibility.Collapsed;

            if (m_lastindex < m_elements - 1)
                btnDx.Visibility = Visibility.Visible;
            else
                btnDx.Visibility = Visibility.Collapsed;
        }

        private void CheckScroll()
        {
            if (m_layouts == null) return;
            if (m_layouts.Count == 0) return;
            // If the last layout's right edge, taken from layout-time positions, fits within
            // ButtonClientWidth, no scrolling is needed: the arrows hide and the window resets to
            // everything.
            double groupwidth = m_layouts[m_elements - 1].GroupCanvasX;
            if (m_layouts[m_elements - 1].x + groupwidth + m_layouts[m_elements - 1].Width > ButtonClientWidth)
            {
                CheckSXDXButtons();
            }
            else
            {
                btnDx.Visibility = Visibility.Collapsed;
                btnSx.Visibility = Visibility.Collapsed;
                m_firstindex = 0;
                m_lastindex = m_elements - 1;
                RefillSynoptics();
                return;
            }

            double x, buttonx;
            // Scans from the window start using current Canvas.Left values and ends the window
            // before the first button whose right edge reaches the width. E.g. width 300 with
            // buttons at 0, 55, ..., 275: 220 + 50 = 270 fits, 275 + 50 = 325 does not, so the
            // button at 220 ends the window. If none reaches the width, m_lastindex keeps its
            // earlier value.
            for (int k = m_firstindex; k < m_elements; k++)
            {
                x = (double)m_layouts[k].GroupCanvas.GetValue(Canvas.LeftProperty);
                buttonx = (double)m_layouts[k].Button.GetValue(Canvas.LeftProperty);
                if (buttonx + x + m_layouts[k].Width >= ButtonClientWidth)
                {
                    m_lastindex = k - 1;
                    break;
                }
            }
            CheckSXDXButtons();
        }

        /// <summary>
        /// Restores the button to full opacity, or to the out-of-view fade if it last tested
        /// outside the strip; only the first matching layout changes.
        /// </summary>
        internal void CloseSynoptic(Synoptic synoptic)
        {
            foreach (SynopticLayout layout in m_layouts)
            {
                if (layout.Synoptic == synoptic)
                {
                    if (layout.OutView)
                        layout.Button.Opacity = ISOUTVIEW_OPACITY;
                    else
                        layout.Button.Opacity = 1;
                    layout.IsOpened = false;
                    break;
                }
            }
        }

        /// <summary>
        /// CheckVisibilitySynoptics keeps this opened opacity while the button stays in view.
        /// </summary>
        internal void OpenSynoptic(Synoptic synoptic)
        {
            foreach (SynopticLayout layout in m_layouts)
            {
                if (layout.Synoptic == synoptic)
                {
                    layout.Button.Opacity = ISOPENED_OPACITY;
                    layout.IsOpened = true;
                    break;
                }
            }
        }

        /// <summary>
        /// Returns the button made for the synoptic, or null when no layout holds it.
        /// </summary>
        internal ImageReflectedButton GetButton(Synoptic synoptic)
        {
            foreach (SynopticLayout layout in m_layouts)
            {
                if (layout.Synoptic == synoptic)
                {
                    return layout.Button;
                }
            }
            return null;
        }

        internal void SetWidth(double newwidth, double desktopwidth)
        {
            try
            {
                Desktopwidth = desktopwidth;
                // The strip canvas gets the new width minus the actual widths of columns 0 and 2.
                // Any exception is caught and ignored, leaving whatever was assigned before it.
                cvsSynopticList.Width = newwidth - layoutRoot.ColumnDefinitions[0].ActualWidth - layoutRoot.ColumnDefinitions[2].ActualWidth;
                this.Width = newwidth;
            }
            catch { }
        }

        public double Desktopwidth;

        /// <summary>
        /// Button opacities for closed and in view, opened, and outside the strip, then label
        /// opacities for dimmed and hovered groups.
        /// </summary>
        private const double ISCLOSE_OPACITY = 1;
        private const double ISOPENED_OPACITY = 0.65;
        private const double ISOUTVIEW_OPACITY = 0.1;
        private const double GROUP_OPACITY = 0.05;
        private const double GROUPON_OPACITY = 0.8;
        private const int GROUP_DISTANCE = 100;

        private List<SynopticLayout> m_layouts;

        #endregion
    }
}
