/*
 * A horizontal scroll bar whose thumb both scrolls and zooms over the range Minimum to Maximum:
 * the thumb's left position stands for Value and its width for Span. Property setters, arrow keys,
 * page clicks on the track and the two repeating step buttons change the model, and RecalcCursor
 * turns it into thumb pixels. Dragging the thumb body or its two edge handles moves pixels only,
 * and RecalcValue reads them back into Value and Span on release. Each gesture first records Value
 * and Span, and CheckEvents later compares against that record to raise Scroll and/or Zoom.
 */
using System;
using System.Windows.Controls;
using System.Windows;
using System.Windows.Input;
using System.Windows.Threading;

namespace SelriVo.Runtime.Controls
{
    public partial class ScrollZoomBarH : UserControl
    {
        public delegate void ScrollDelegate(object sender, ScrollEventArgs e);
        public delegate void ZoomDelegate(object sender, ScrollEventArgs e);

        /// <summary>
        /// Smallest thumb width in pixels; turned into the model-unit m_minspan whenever the canvas
        /// width is known.
        /// </summary>
        const int MinCursorSizePixels = 20;

        /// <summary>
        /// The handler list is kept in a field so that CheckEvents can invoke it; Scroll is raised
        /// only from there.
        /// </summary>
        ScrollDelegate eventScroll;
        public event ScrollDelegate Scroll
        {
            add { eventScroll += value; }
            remove { eventScroll -= value; }
        }
            
        /// <summary>
        /// Zoom handlers receive the same argument type as Scroll, carrying the current Value and
        /// Span.
        /// </summary>
        ZoomDelegate eventZoom;
        public event ZoomDelegate Zoom
        {
            add { eventZoom += value; }
            remove { eventZoom -= value; }
        }

        public class ScrollEventArgs : EventArgs
        {
            public double Value { get; private set; }
            public double Span { get; private set; }

            internal ScrollEventArgs(double value, double span)
            {
                Value = value;
                Span = span;
            }
        }

        /// <summary>
        /// Repeat timer for the step buttons; it is null whenever no button is held, and the tick
        /// handlers test for that.
        /// </summary>
        DispatcherTimer m_timer;
        /// <summary>
        /// Pointer x on the canvas when a drag started; m_Offsetx0 is the thumb's left edge (or,
        /// for the right handle, its width) at that moment.
        /// </summary>
        double m_x0;
        /// <summary>
        /// While false, RecalcCursor does nothing, so several property changes cost no redraws;
        /// Init sets it true.
        /// </summary>
        bool m_update = false;
        /// <summary>
        /// Current repeat interval in seconds, shortened on every tick.
        /// </summary>
        double m_T;
        double m_Offsetx0;
        bool m_dragging;
        bool m_zoomdragging;

        double m_minimum;
        double m_maximum;
        double m_value;
        /// <summary>
        /// Value and Span at the start of the current gesture; CheckEvents compares against these.
        /// </summary>
        double m_oldvalue;

        double m_span;
        double m_oldspan;
        /// <summary>
        /// Span equal to MinCursorSizePixels of canvas; stays 0 until a recalculation has a canvas
        /// width.
        /// </summary>
        double m_minspan;

        public double SmallChangeValue { get; set; }
        public double LargeChangeValue { get; set; }

        public bool SliceSpan { get; set; }

        public double Minimum 
        {
            get
            {
                return m_minimum;
            }
            set
            {
                m_minimum = value;
                // Narrowing the range also narrows Span; Value is not re-clamped here.
                if (Span > Maximum - Minimum) Span = Maximum - Minimum;
                RecalcCursor();
            }
        }
        public double Maximum 
        {
            get
            {
                return m_maximum;
            }
            set
            {
                m_maximum = value;
                if (Span > Maximum - Minimum) Span = Maximum - Minimum;
                RecalcCursor();
            }
        }

        public double Value
        {
            get
            {
                return m_value;
            }
            set
            {
                double max = Maximum;
                // With SliceSpan the window must fit inside the range, so Value stops at Maximum
                // minus Span. Example: range 0..100, Span 20: setting 90 stores 80, setting -5
                // stores 0.
                if (SliceSpan) if (!double.IsInfinity(Span)) max -= Span;
                // The setter overwrites the gesture snapshot with the previous value; the handlers
                // that call it set the same snapshot just before, so nothing is lost.
                m_oldvalue = m_value;
                if (value >= Minimum && value <= max) m_value = value;
                else if (value < Minimum) m_value = Minimum;
                else if (value > max) m_value = max;
                RecalcCursor();
            }
        }

        public double Span
        {
            get
            {
                return m_span;
            }
            set
            {
                m_oldspan = m_span;
                // Clamped to [m_minspan, Maximum - Minimum]; with a canvas of 200 px and range
                // 100, m_minspan is 10, so 5 becomes 10 and 150 becomes 100.
                if (value >= m_minspan && value <= Maximum - Minimum) m_span = value;
                else if (value > Maximum - Minimum) m_span = (Maximum - Minimum);
                else m_span = m_minspan;
                RecalcCursor();
            }
        }

        /// <summary>
        /// Writes both fields directly, so the plain setters' snapshot and SliceSpan rules do not
        /// apply; Value is always capped at Maximum minus the clamped Span.
        /// </summary>
        public void SetZoomAndValue(double value, double span)
        {
            m_value = value;
            m_span  = span;

            if (m_span < m_minspan) m_span = m_minspan;
            if (m_value < Minimum) m_value = Minimum;
            if (m_value >= Maximum - m_span) m_value = Maximum - m_span;
            RecalcCursor();
        }

        /// <summary>
        /// Maps the model to pixels. Example: canvas 200 px, range 0..100, Span 20, Value 40 gives
        /// width 40 px and free travel 160 px; with SliceSpan den is 80 and left is 80, without it
        /// den is 100 and left is 64.
        /// </summary>
        private void RecalcCursor()
        {
            // A collapsed control has no layout to measure, so positioning is skipped.
            if (Visibility == System.Windows.Visibility.Collapsed) return;
            if (!m_update) return;

            m_minspan = MinCursorSizePixels / ThumbCursorCanvas.Width * (Maximum - Minimum);

            // Mod for Slice
            double den = (Maximum - Minimum);
            if (SliceSpan) den -= Span;

            // Forces a layout pass so the measured sizes used below are up to date.
            ThumbCursor.UpdateLayout();
            ThumbCursorCanvas.UpdateLayout();

            // Cursor
            ThumbCursor.Width = (m_span) * ThumbCursorCanvas.Width / (Maximum - Minimum);
            double dropoffset = ThumbCursorCanvas.Width - ThumbCursor.Width;
            double scroffset = dropoffset / den * (Value - Minimum);
            // With SliceSpan and Span equal to the whole range den is 0; the thumb then fills the
            // track and sits at 0.
            if (den == 0.0) scroffset = 0.0;
            ThumbCursor.SetValue(Canvas.LeftProperty, scroffset);

            ThumbCursor.Width = (m_span) * ThumbCursorCanvas.Width / (Maximum - Minimum);
        }

        /// <summary>
        /// Inverse of RecalcCursor, run after a drag: reads the thumb's measured width and left
        /// back into m_span and m_value. Example: canvas 200, thumb 40 px at left 80, range 100,
        /// SliceSpan: span 20, den 80, travel 160, value 40. Fields are written without the
        /// setters' clamping, and it is not gated by m_update.
        /// </summary>
        private void RecalcValue()
        {
            if (Visibility == System.Windows.Visibility.Collapsed) return;

            ThumbCursor.UpdateLayout();
            ThumbCursorCanvas.UpdateLayout();

            m_minspan = MinCursorSizePixels / ThumbCursorCanvas.Width * (Maximum - Minimum);
            
            m_span = ThumbCursor.ActualWidth / ThumbCursorCanvas.Width * (Maximum - Minimum);
            double wwoffset = ThumbCursorCanvas.ActualWidth - ThumbCursor.ActualWidth;
            double den = (Maximum - Minimum);
            if (SliceSpan) den -= m_span;
            m_value = Minimum + den / wwoffset * (double)ThumbCursor.GetValue(Canvas.LeftProperty);
            // A thumb as wide as the track has no travel; Value falls back to Minimum instead of
            // using the division result.
            if (wwoffset == 0.0) m_value = Minimum;
        }

        /// <summary>
        /// Must follow InitializeComponent because it wires the named template parts.
        /// </summary>
        public void Init()
        {
            m_update = true;

            ScrollThumb.MouseLeftButtonDown += ScrollThumb_MouseLeftButtonDown;
            ScrollThumb.MouseMove += ScrollThumb_MouseMove;
            ScrollThumb.MouseLeftButtonUp += ScrollThumb_MouseLeftButtonUp;

            Zoom1Cursor.MouseLeftButtonDown += Zoom1Cursor_MouseLeftButtonDown;
            Zoom1Cursor.MouseMove += Zoom1Cursor_MouseMove;
            Zoom1Cursor.MouseLeftButtonUp += Zoom1Cursor_MouseLeftButtonUp;
            
            Zoom2Cursor.MouseLeftButtonDown += Zoom2Cursor_MouseLeftButtonDown;
            Zoom2Cursor.MouseMove += Zoom2Cursor_MouseMove;
            Zoom2Cursor.MouseLeftButtonUp += Zoom2Cursor_MouseLeftButtonUp;

            btn1.MouseLeftButtonDown += btn1_MouseLeftButtonDown;
            btn1.MouseLeftButtonUp += btn1_MouseLeftButtonUp;

            btn2.MouseLeftButtonDown += btn2_MouseLeftButtonDown;
            btn2.MouseLeftButtonUp += btn2_MouseLeftButtonUp;

            KeyDown += ScrollZoomBar_KeyDown;
            
            ThumbCursorCanvas.MouseLeftButtonDown += ThumbCursorCanvas_MouseLeftButtonDown;

            SizeChanged += ScrollZoomBar_SizeChanged;
            this.MinWidth = 100;

            this.Loaded += ScrollZoomBar_Loaded;

            // default values
            m_minimum = 0;
            m_maximum = 100;
            m_value = 0;
            m_span  = 20;
            SmallChangeValue = 1;
            LargeChangeValue = 5;
        }

        /// <summary>
        /// Refreshes m_minspan from the current canvas width before the Span setter clamps against
        /// it, then shows the whole range.
        /// </summary>
        internal void ZoomToSpan()
        {
            m_minspan = MinCursorSizePixels / ThumbCursorCanvas.Width * (Maximum - Minimum);
            Span = Maximum-Minimum;
        }

        /// <summary>
        /// Only Left and Right change anything; other keys leave Value equal to the snapshot, so
        /// CheckEvents raises nothing.
        /// </summary>
        private void ScrollZoomBar_KeyDown(object sender, KeyEventArgs e)
        {
            m_oldvalue = Value;
            m_oldspan = Span;

            if (e.Key == Key.Left) { Value -= SmallChangeValue; RecalcCursor(); }
            if (e.Key == Key.Right) { Value += SmallChangeValue; RecalcCursor(); }

            CheckEvents();
        }

        private void ThumbCursorCanvas_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            m_oldvalue = Value;
            m_oldspan = Span;

            // A click in the track left of the thumb pages back by LargeChangeValue and right of
            // it pages forward; a click inside the thumb's extent changes nothing.
            double x = e.GetPosition(ThumbCursorCanvas).X;
            if (x < (double)ThumbCursor.GetValue(Canvas.LeftProperty)) { Value -= LargeChangeValue; RecalcCursor(); }
            if (x > (double)ThumbCursor.GetValue(Canvas.LeftProperty) + ThumbCursor.Width) { Value += LargeChangeValue; RecalcCursor(); }

            CheckEvents();
        }

        private void btn1_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Capturing the mouse lets the button-up handler run even if the pointer leaves the
            // button, which is what stops the timer.
            btn1.CaptureMouse();

            m_oldvalue = Value;
            m_oldspan = Span;

            m_timer = new DispatcherTimer();
            // Auto-repeat accelerates: the first repeat comes after 0.5 s, later ones after 0.4,
            // 0.3, 0.2 and then every 0.1 s.
            m_T = 0.5;
            m_timer.Interval = TimeSpan.FromSeconds(m_T); 
            m_timer.Tick += btn1_Tick;
            m_timer.Start();
            // One step happens immediately on press; the timer only adds repeats.
            Value -= SmallChangeValue;
            RecalcCursor();

            CheckEvents();
        }

        
        private void btn1_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            btn1.ReleaseMouseCapture();
            if (m_timer != null) m_timer.Stop();
            m_timer = null;
        }

        private void btn1_Tick(object sender, EventArgs e)
        {
            // A tick queued before the button-up handler nulled the timer is ignored.
            if (m_timer == null) return;

            m_oldvalue = Value;
            m_oldspan = Span;

            Value -= SmallChangeValue;
            m_T -= 0.1;
            if (m_T < 0.1) m_T = 0.1;
            m_timer.Interval = TimeSpan.FromSeconds(m_T);
            RecalcCursor();

            CheckEvents();
        }

        private void btn2_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            btn2.CaptureMouse();

            m_oldvalue = Value;
            m_oldspan = Span;

            m_T = 0.5;
            m_timer = new DispatcherTimer();
            // The first repeat comes after 0.25 s while m_T starts at 0.5, so later intervals run
            // 0.4, 0.3, 0.2, 0.1 s.
            m_timer.Interval = TimeSpan.FromSeconds(0.25);
            m_timer.Tick += btn2_Tick;
            m_timer.Start();
            Value += SmallChangeValue;
            RecalcCursor();

            CheckEvents();
        }

        private void btn2_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            btn2.ReleaseMouseCapture();
            if (m_timer != null) m_timer.Stop();
            m_timer = null;

        }

        private void btn2_Tick(object sender, EventArgs e)
        {
            if (m_timer == null) return;

            m_oldvalue = Value;
            m_oldspan = Span;

            Value += SmallChangeValue;
            m_T -= 0.1;
            if (m_T < 0.1) m_T = 0.1;
            m_timer.Interval = TimeSpan.FromSeconds(m_T);
            RecalcCursor();

            CheckEvents();
        }

        private void ScrollZoomBar_Loaded(object sender, RoutedEventArgs e)
        {
            RecalcCursor();
        }


        /// <summary>
        /// Ending a left-edge drag converts the new pixel width and position into Span and Value
        /// and raises the matching events.
        /// </summary>
        private void Zoom1Cursor_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            m_zoomdragging = false;
            Zoom1Cursor.ReleaseMouseCapture();
            RecalcValue();
            CheckEvents();
        }

        /// <summary>
        /// Dragging the left handle moves the left edge and keeps the right edge fixed. Example:
        /// thumb at left 80, width 40, pointer moved 10 px left: DeltaX 70, width 50, right edge
        /// still at 120.
        /// </summary>
        private void Zoom1Cursor_MouseMove(object sender, MouseEventArgs e)
        {
            if (m_zoomdragging)
            {
                double x = e.GetPosition(ThumbCursorCanvas).X;

                double DeltaX = x - m_x0 + m_Offsetx0;

                // Clamping
                double col0WidthPixel = (double)ThumbCursor.GetValue(Canvas.LeftProperty);
                double col2WidthPixel = ThumbCursor.Width;

                double newlocwidth = ThumbCursor.Width + (double)ThumbCursor.GetValue(Canvas.LeftProperty) - DeltaX;
                // Only the DeltaX >= 0 branch writes width and left back to the thumb; the other
                // two branches leave it where the previous move put it.
                if (newlocwidth < MinCursorSizePixels)
                {
                    DeltaX = col0WidthPixel;
                    newlocwidth = MinCursorSizePixels;
                }
                else
                    if (DeltaX < 0)
                    {
                        DeltaX = 0;
                        newlocwidth = ThumbCursor.Width + (double)ThumbCursor.GetValue(Canvas.LeftProperty) - DeltaX;
                    }
                else
                    if (DeltaX >= 0)
                    {
                        ThumbCursor.Width = newlocwidth;
                        ThumbCursor.SetValue(Canvas.LeftProperty, DeltaX);
                    }
            }
        }

        private void Zoom1Cursor_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            Focus();

            m_oldvalue = Value;
            m_oldspan = Span;

            m_zoomdragging = true;
            m_x0 = e.GetPosition(ThumbCursorCanvas).X;
            // Pointer on the canvas minus pointer within the thumb is the thumb's left edge, so
            // DeltaX below becomes the new left edge.
            m_Offsetx0 = m_x0 - e.GetPosition(ThumbCursor).X;
            Zoom1Cursor.CaptureMouse();
        }

        private void Zoom2Cursor_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            m_zoomdragging = false;
            Zoom2Cursor.ReleaseMouseCapture();
            RecalcValue();
            CheckEvents();
        }

        /// <summary>
        /// Dragging the right handle changes only the width: DeltaX is the width at press plus
        /// pointer travel, at least MinCursorSizePixels and at most the room to the canvas's right
        /// end.
        /// </summary>
        private void Zoom2Cursor_MouseMove(object sender, MouseEventArgs e)
        {
            if (m_zoomdragging)
            {
                double x = e.GetPosition(ThumbCursorCanvas).X;

                double DeltaX = x - m_x0 + m_Offsetx0;
                Console.WriteLine(DeltaX);

                if (DeltaX < MinCursorSizePixels)
                {
                    DeltaX = MinCursorSizePixels;
                }
                if ((double)ThumbCursor.GetValue(Canvas.LeftProperty) + DeltaX >= ThumbCursorCanvas.Width)
                {
                    DeltaX = ThumbCursorCanvas.Width - (double)ThumbCursor.GetValue(Canvas.LeftProperty);
                }

                ThumbCursor.Width = DeltaX;
            }
        }

        private void Zoom2Cursor_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            Focus();

            m_oldvalue = Value;
            m_oldspan = Span;

            m_zoomdragging = true;
            m_x0 = e.GetPosition(ThumbCursorCanvas).X;
            // For the right handle the stored offset is the width, not the left edge.
            m_Offsetx0 = ThumbCursor.Width;
            Zoom2Cursor.CaptureMouse();
        }

        /// <summary>
        /// Returns while the canvas width is 0, which also keeps the m_minspan division from
        /// running on zero. m_minspan is taken from the width before the resize; RecalcCursor
        /// recomputes it from the new width.
        /// </summary>
        internal void ScrollZoomBar_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            if (ThumbCursorCanvas.Width == 0) return;

            m_minspan = MinCursorSizePixels / ThumbCursorCanvas.Width * (Maximum - Minimum);

            // The track takes the width of the layout grid's middle column.
            ThumbCursorCanvas.Width = layoutRoot.ColumnDefinitions[1].ActualWidth;

            double fullspan = Maximum - Minimum;
            double htotal = ThumbCursorCanvas.Width;

            // Re-clamps Span into [m_minspan, range] without the setter, so the gesture snapshot
            // is not touched.
            if (m_span >= m_minspan && m_span <= Maximum - Minimum) m_span = Span;
            else if (m_span > Maximum - Minimum) m_span = (Maximum - Minimum);
            else m_span = m_minspan;
            RecalcCursor();

        }

        private void ScrollThumb_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            m_dragging = false;
            ScrollThumb.ReleaseMouseCapture();
            RecalcValue();
            CheckEvents();
        }

        /// <summary>
        /// Raises Scroll if Value moved and Zoom if Span changed since the snapshot, both possible
        /// from one gesture, each with the current pair; resetting the snapshot afterwards keeps a
        /// second call from firing again.
        /// </summary>
        private void CheckEvents()
        {
            if (Value - m_oldvalue != 0) if (eventScroll != null) eventScroll(this, new ScrollEventArgs(Value, Span));
            if (Span - m_oldspan != 0) if (eventZoom != null) eventZoom(this, new ScrollEventArgs(Value, Span));
            m_oldvalue = Value;
            m_oldspan = Span;
        }

        /// <summary>
        /// Moves only the thumb's left pixel position, clamped to [0, track width minus thumb
        /// width]; Value is updated on release by RecalcValue.
        /// </summary>
        private void ScrollThumb_MouseMove(object sender, MouseEventArgs e)
        {
            if (m_dragging)
            {
                double x = e.GetPosition(ThumbCursorCanvas).X;

                double DeltaX = x - m_x0 + m_Offsetx0;

                if (DeltaX < 0) DeltaX = 0;
                if (DeltaX > ThumbCursorCanvas.Width - ThumbCursor.ActualWidth) DeltaX = ThumbCursorCanvas.Width - ThumbCursor.ActualWidth;

                if (DeltaX >= 0 && DeltaX <= ThumbCursorCanvas.Width - ThumbCursor.ActualWidth)
                {
                    ThumbCursor.SetValue(Canvas.LeftProperty, DeltaX);
                }
            }
        }

        private void ScrollThumb_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            Focus();

            m_oldvalue = Value;
            m_oldspan = Span;

            m_dragging = true;
            m_x0 = e.GetPosition(ThumbCursorCanvas).X;
            m_Offsetx0 = m_x0 - e.GetPosition(ThumbCursor).X;
            ScrollThumb.CaptureMouse();
        }


        /// <summary>
        /// Used with ResumeUpdate around batches of property changes; ResumeUpdate does not redraw,
        /// so the thumb moves on the next RecalcCursor call.
        /// </summary>
        internal void StopUpdate()
        {
            m_update = false;
        }

        internal void ResumeUpdate()
        {
            m_update = true;
        }

        public ScrollZoomBarH()
        {
            InitializeComponent();
            Init();
        }
    }
}
