/*
 * Builds a drop-down menu of the permitted synoptics inside a popup that the menu bar opens and
 * closes, with header boxes when there is more than one group. Each item is a horizontal panel
 * holding the synoptic's icon and description, with the synoptic in its Tag. Pressing an item
 * raises SynopticClick with that synoptic as sender and closes the popup. m_sender tracks the last
 * hovered item so its highlight can be cleared, and CheckArrow keeps the expand arrow's rotation
 * in step with the popup and clears every item's highlight.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Animation;

namespace SelriVo.Runtime.Controls
{
    public partial class SynopticsMenu : UserControl
    {
        #region Externals UI Events

        /// <summary>
        /// Raised with the chosen Synoptic itself as the sender.
        /// </summary>
        public event EventHandler<EventArgs> SynopticClick;

        #endregion

        #region Constructor

        public SynopticsMenu()
        {
            // Required to initialize variables
            InitializeComponent();
            Init();
        }

        #endregion

        #region Controls

        private void Init()
        {
            menubar.MouseLeftButtonDown += new MouseButtonEventHandler(menubar_MouseLeftButtonDown);
        }

        /// <summary>
        /// Last item the mouse moved over; it stays null until the first MouseMove over an item.
        /// </summary>
        StackPanel m_sender;

        public void LoadSynoptics(List<Synoptic> synoptics)
        {
            Dictionary<string, List<Synoptic>> dictionary = new Dictionary<string, List<Synoptic>>();
            // Sorts the caller's list in place, but filtering below only skips entries and removes
            // nothing.
            synoptics.Sort();

            foreach (Synoptic synoptic in synoptics)
            {
                // Uses the same device and user-level filter as the button strip.
                if ((synoptic.Device != DeviceType.PLC) && (synoptic.Device != DeviceType.Variables))
                    continue;

                if ((byte)synoptic.User > (byte)RuntimeHelper.UIEngine.CurrentUser.Level)
                {
                    continue;
                }

                // Groups by the exact Group string, so names differing only in case form separate
                // groups.
                string group = (string)synoptic.UserInterface.GetType().GetProperty("Group").GetValue(synoptic.UserInterface, null);
                if (dictionary.ContainsKey(group))
                {
                    List<Synoptic> list = dictionary[group];
                    list.Add(synoptic);
                }
                else
                {
                    List<Synoptic> list = new List<Synoptic>();
                    dictionary.Add(group, list);
                    list.Add(synoptic);
                }
            }

            foreach (string key in dictionary.Keys)
            {
                // Header boxes appear only when there are two or more groups.
                if (dictionary.Keys.Count > 1)
                {
                    Border border = new Border();
                    border.Padding = new Thickness(0);
                    border.BorderThickness = new Thickness(1);
                    border.BorderBrush = new SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 215, 215, 215));
                    border.Background = new SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 224, 224, 224));
                    border.CornerRadius = new CornerRadius(3);
                    border.Margin = new Thickness(3, 2, 3, 0);
                    TextBlock textblock = new TextBlock();
                    textblock.Text = key;
                    textblock.FontSize = 9;
                    textblock.TextWrapping = TextWrapping.Wrap;
                    textblock.Foreground = new SolidColorBrush(Colors.DarkGray);
                    textblock.Margin = new Thickness(2, 0, 0, 0);
                    border.Child = textblock;
                    mnuContainer.Children.Add(border);
                }

                foreach (Synoptic s in dictionary[key])
                    {
                        StackPanel pan = new StackPanel();
                        pan.Orientation = Orientation.Horizontal;
                        pan.MouseMove += new MouseEventHandler(newpan_MouseMove);
                        pan.MouseLeave += new MouseEventHandler(newpan_MouseLeave);
                        pan.MouseLeftButtonDown += new MouseButtonEventHandler(newpan_MouseLeftButtonDown);
                        pan.MouseLeftButtonUp += new MouseButtonEventHandler(newpan_MouseLeftButtonUp);
                        // Tag carries the synoptic so the press handler can report it.
                        pan.Tag = s;
                        pan.Margin = new Thickness(4, 1, 4, 1);
                        TextBlock textblock1 = new TextBlock();
                        textblock1.Text = s.Description;
                        textblock1.VerticalAlignment = VerticalAlignment.Center;
                        textblock1.TextWrapping = TextWrapping.Wrap;
                        textblock1.FontSize = 9;
                        textblock1.Margin = new Thickness(2, 1, 10, 1);
                        Image image1 = new Image();
                        image1.Width = 20;
                        image1.Height = 20;
                        image1.Source = s.IconSource;
                        image1.Margin = new Thickness(1);
                        pan.Children.Add(image1);
                        pan.Children.Add(textblock1);
                        mnuContainer.Children.Add(pan);
                }
            }
            CheckArrow();
        }

        public void CloseMenu()
        {
            if (m_sender!=null)
            {
                m_sender.ReleaseMouseCapture();
                m_sender.Background = null;
            }
            popup.IsOpen = false;
            CheckArrow();
        }

        void newpan_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            // Releasing the button over an item closes the menu and clears its highlight.
            CloseMenu();
        }

        void newpan_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Raises the event with the panel's synoptic, hides the popup and marks the press
            // handled so it doesn't bubble to enclosing elements.
            if (SynopticClick != null) SynopticClick((sender as StackPanel).Tag, new EventArgs());
            m_sender.ReleaseMouseCapture();
            popup.IsOpen = false;
            e.Handled = true;
        }

        void newpan_MouseLeave(object sender, MouseEventArgs e)
        {
            m_sender.ReleaseMouseCapture();
            m_sender.Background = null;
        }

        void newpan_MouseMove(object sender, MouseEventArgs e)
        {
            // Runs on every move, so the highlight is reapplied each time; the cast expects the
            // sender to be an item panel.
            m_sender = sender as StackPanel;
            m_sender.Background= new SolidColorBrush(Colors.White);
            }

        void menubar_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Flips the popup state, then updates the arrow; marking the press handled stops it
            // from bubbling further.
            popup.IsOpen = !popup.IsOpen;
            CheckArrow();
            e.Handled = true;
        }

        void CheckArrow()
        {
            // Expects imgExpand's RenderTransform to be a RotateTransform. The arrow sits at 0
            // degrees while open and turns 180 while closed.
            RotateTransform rt = imgExpand.RenderTransform as RotateTransform;
            if (popup.IsOpen)
                rt.Angle = 0;
            else
                rt.Angle = 180;
            // Clears every item's highlight whenever the arrow is refreshed, so a reopened menu
            // shows none.
            foreach (FrameworkElement element in mnuContainer.Children)
            {
                if (element is StackPanel)
                    (element as StackPanel).Background = null;
            }
            imgExpand.UpdateLayout();
        }

        #endregion


    }
}
