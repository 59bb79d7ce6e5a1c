/*
 * Keeps a vertical scroll-and-zoom bar in step with a numeric range. Value maps to the thumb's top
 * offset on ThumbCursorCanvas and Span maps to its height, both scaled by the canvas height over
 * (Maximum - Minimum). Property setters clamp their input and call RecalcCursor to move the thumb.
 * Drags on the thumb or on its two edge handles move the thumb in pixels, and RecalcValue turns
 * those pixels back into Value and Span. User actions snapshot m_oldvalue and m_oldspan on press
 * and end with CheckEvents, which raises Scroll or Zoom only for what changed; setting properties
 * from code raises neither event.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System;
using System.Windows.Threading;

namespace SelriVo.Runtime.Controls
{
    public partial class ScrollZoomBarV : UserControl
    {
        /// <summary>
        /// Smallest thumb height in pixels; it sets m_minspan and limits the edge drags.
        /// </summary>
        private const int MinCursorSizePixels = 20;
        /// <summary>
        /// Auto-repeat timer shared by btn1 and btn2; it is null whenever no button is held.
        /// </summary>
        private DispatcherTimer m_timer;

        public delegate void ScrollDelegate(object sender, ScrollEventArgs e);
        public delegate void ZoomDelegate(object sender, ScrollEventArgs e);

        public event ScrollDelegate Scroll;
        public event ZoomDelegate Zoom;

        /// <summary>
        /// When false, RecalcCursor does nothing, so several properties can be changed without
        /// moving the thumb in between.
        /// </summary>
        private bool m_update = false;

        /// <summary>
        /// Pointer Y on the canvas at the start of a drag; the name says x, but this bar is
        /// vertical.
        /// </summary>
        private double m_x0 = 0;
        /// <summary>
        /// Current auto-repeat interval in seconds; each tick lowers it by 0.1, down to a floor of
        /// 0.1.
        /// </summary>
        private double m_T = 0;  
        /// <summary>
        /// Grab offset taken at mouse-down: the thumb's top for the move and top-edge drags, and
        /// the thumb's height for the bottom-edge drag.
        /// </summary>
        private double m_Offsetx0 = 0;
        private bool m_dragging;
        private bool m_zoomdragging;

        private double m_minimum;
	    private double m_maximum;
        private double m_value;
        /// <summary>
        /// Snapshot read by CheckEvents to decide whether Scroll must be raised.
        /// </summary>
        private double m_oldvalue;
        private double m_span;
        private double m_oldspan;
        /// <summary>
        /// Span that renders as MinCursorSizePixels. It is recomputed from the canvas height, e.g.
        /// a 200 px canvas with range 100 gives 20/200*100 = 10.
        /// </summary>
        private double m_minspan;

        public double SmallChangeValue { get; set; }
        public double LargeChangeValue { get; set; }
        /// <summary>
        /// When true, the thumb's top can only reach Maximum - Span, so the whole span stays inside
        /// the range.
        /// </summary>
        public bool SliceSpan { get; set; }

        public double Minimum
        {
            get
            {
                return m_minimum;
            }
            set
            {
                // Span is clamped to the new range so the thumb cannot grow taller than the
                // canvas.
                m_minimum = value;
                if (Span > Maximum - Minimum)
                    Span = Maximum - Minimum;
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
                if (Span > Maximum - Minimum)
                    Span = Maximum - Minimum;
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
                // With SliceSpan the upper limit drops by Span, e.g. range 0..100 with Span 20
                // turns a request of 90 into 80; an infinite Span is ignored so the limit does not
                // become negative infinity.
                double testMaximum = Maximum;
                if (SliceSpan && !double.IsInfinity(Span))
                    testMaximum -= Span;

                m_oldvalue = m_value;
                if (value >= Minimum && value <= testMaximum)
                    m_value = value;
                else if (value < Minimum)
                    m_value = Minimum;
                else if (value > testMaximum)
                    m_value = testMaximum;
                    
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
                // Out-of-range input is clamped rather than rejected. With range 100 and m_minspan
                // 10, a request of 150 becomes 100 and a request of 5 becomes 10.
                m_oldspan = m_span;
                if (value >= m_minspan && value <= Maximum - Minimum)
                    m_span = value;
                else if (value > Maximum - Minimum)
                    m_span = Maximum - Minimum;
                else
                    m_span = m_minspan;

                RecalcCursor();
            }
        }

        /// <summary>
        /// Sets both values at once without going through the two setters, so the clamps do not
        /// interact and no event is raised. The value is always capped at Maximum - span, whatever
        /// SliceSpan is set to.
        /// </summary>
        public void SetZoomAndValue(double value, double span)
        {
            m_value = value;
            m_span = span;

            if (m_span < m_minspan)
                m_span = m_minspan;
            if (m_value < Minimum)
                m_value = Minimum;
            if (m_value >= Maximum - m_span)
                m_value = Maximum - m_span;

            RecalcCursor();   
        }

        #region Private functions
        private void RecalcCursor() 
        {
            // A collapsed control has no usable layout size, so positioning is skipped until it is
            // shown again.
            if (Visibility == Visibility.Collapsed) return;
            if (!m_update) return;
            if (Maximum < Minimum) return;
                // Refreshed on every pass because it depends on the current canvas height.
                m_minspan = (MinCursorSizePixels / ThumbCursorCanvas.Height) * (Maximum - Minimum);

            double realValRange = Maximum - Minimum;
            if (SliceSpan) realValRange -= Span;

            // Forces layout so the Height values read below are current.
            ThumbCursor.UpdateLayout();
            ThumbCursorCanvas.UpdateLayout();
            // Worked example: canvas 200, range 0..100, Span 20 gives a height of 40 px and a
            // traverse of 160. With SliceSpan the usable range is 80, so Value 40 puts the top at
            // 160/80*40 = 80 px.
            ThumbCursor.Height = (double)(m_span * ThumbCursorCanvas.Height / (Maximum - Minimum));
            double traverse = ThumbCursorCanvas.Height - ThumbCursor.Height;
            double Top = ((traverse) / realValRange) * (Value - Minimum);
            // A zero usable range would divide by zero above, so the thumb is pinned to the top
            // instead.
            if (realValRange == 0)
                Top = 0.0;
            ThumbCursor.SetValue(Canvas.TopProperty, Top);
            ThumbCursor.Height = (double)(m_span * ThumbCursorCanvas.Height / (Maximum - Minimum));
        }
    
        /// <summary>
        /// Inverse of RecalcCursor: derives Span from the thumb height and Value from its top
        /// offset. It writes the fields directly, skipping the setters' clamps and the call back
        /// into RecalcCursor.
        /// </summary>
        private void RecalcValue()
        {
            if (Visibility == Visibility.Collapsed) return;

            ThumbCursor.UpdateLayout();
            ThumbCursorCanvas.UpdateLayout();
            // Set Minspan
            m_minspan = (MinCursorSizePixels / ThumbCursorCanvas.Height) * (Maximum - Minimum);

            // Set Span and Value
            m_span = (ThumbCursor.ActualHeight / ThumbCursorCanvas.Height) * (Maximum - Minimum);

            // Value
            double traverse = ThumbCursorCanvas.ActualHeight - ThumbCursor.ActualHeight;
            double realValRange = Maximum - Minimum;
            if (SliceSpan) realValRange -= m_span;
            // Reusing the RecalcCursor example: a thumb of 40 px at top 80 on a 200 px canvas
            // gives Span 20, then Value = 0 + 80/160*80 = 40.
            m_value = Minimum + (realValRange / traverse) * (double)ThumbCursor.GetValue(Canvas.TopProperty);
            // A thumb that fills the canvas leaves a zero traverse and a non-finite result above,
            // so Value falls back to Minimum.
            if (traverse == 0)
                m_value = Minimum;
        }
        #endregion

        public ScrollZoomBarV()
        {
            InitializeComponent();
            Init();

        }
        /// <summary>
        /// Wires all mouse, key, size and load handlers and sets defaults: range 0..100, Span 20,
        /// small step 1, large step 5.
        /// </summary>
        public void Init()
        {
            m_update = true;
            ScrollThumb.MouseLeftButtonDown += new MouseButtonEventHandler(this.ScrollThumb_MouseLeftButtonDown);
            ScrollThumb.MouseMove += new MouseEventHandler(this.ScrollThumb_MouseMove);
            ScrollThumb.MouseLeftButtonUp += new MouseButtonEventHandler(this.ScrollThumb_MouseLeftButtonUp);

            Zoom1Cursor.MouseLeftButtonDown += new MouseButtonEventHandler(this.Zoom1Cursor_MouseLeftButtonDown);
            Zoom1Cursor.MouseMove += new MouseEventHandler(this.Zoom1Cursor_MouseMove);
            Zoom1Cursor.MouseLeftButtonUp += new MouseButtonEventHandler(this.Zoom1Cursor_MouseLeftButtonUp);

            Zoom2Cursor.MouseLeftButtonDown += new MouseButtonEventHandler(this.Zoom2Cursor_MouseLeftButtonDown);
            Zoom2Cursor.MouseMove += new MouseEventHandler(this.Zoom2Cursor_MouseMove);
            Zoom2Cursor.MouseLeftButtonUp += new MouseButtonEventHandler(this.Zoom2Cursor_MouseLeftButtonUp);

            btn1.MouseLeftButtonDown += new MouseButtonEventHandler(this.btn1_MouseLeftButtonDown);
            btn1.MouseLeftButtonUp += new MouseButtonEventHandler(this.btn1_MouseLeftButtonUp);
            btn2.MouseLeftButtonDown += new MouseButtonEventHandler(this.btn2_MouseLeftButtonDown);
            btn2.MouseLeftButtonUp += new MouseButtonEventHandler(this.btn2_MouseLeftButtonUp);

            this.KeyDown += new KeyEventHandler(ScrollZoomBar_KeyDown);
            this.ThumbCursorCanvas.MouseLeftButtonDown+=new MouseButtonEventHandler(ThumbCursorCanvas_MouseLeftButtonDown);
            
            this.SizeChanged += new SizeChangedEventHandler(ScrollZoomBar_SizeChanged);
            this.Loaded += new RoutedEventHandler(ScrollZoomBar_Loaded);

            m_minimum = 0;
            m_maximum = 100;

            m_value = Minimum;
            m_span = 20;
            this.MinHeight = 100;
            this.SmallChangeValue = 1;
            this.LargeChangeValue = 5;
        }

        /// <summary>
        /// Recomputes m_minspan first so the Span setter clamps against the current canvas height,
        /// then shows the whole range.
        /// </summary>
        internal void ZoomToSpan()
        {
            m_minspan = (MinCursorSizePixels / ThumbCursorCanvas.Height) * (Maximum - Minimum);
            Span = Maximum - Minimum;
        }

        #region Event Handlers
        /// <summary>
        /// Arrow keys arrive only while the control has focus, which the drag handlers request.
        /// Left steps Value down and Right steps it up by SmallChangeValue.
        /// </summary>
        private void ScrollZoomBar_KeyDown(object sender, KeyEventArgs e)
        {
            m_oldvalue = Value;
            m_oldspan = Span;

            if (e.Key == Key.Left)
            {
                Value = Value - this.SmallChangeValue;
                RecalcCursor();
            }

            if (e.Key == Key.Right)
            {
                Value = Value + this.SmallChangeValue;
                RecalcCursor();
            }

            this.CheckEvents();
        }

        /// <summary>
        /// A click on the track above the thumb pages Value down by LargeChangeValue, a click below
        /// it pages up, and a click on the thumb itself changes nothing.
        /// </summary>
        private void ThumbCursorCanvas_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Track Changes
            this.m_oldvalue = this.Value;
            this.m_oldspan = this.Span;

            double x = e.GetPosition(ThumbCursorCanvas).Y;

            if (x < (double)ThumbCursor.GetValue(Canvas.TopProperty))
            {
                this.Value = this.Value - this.LargeChangeValue;
                RecalcCursor();
            }
            if (x > (double)ThumbCursor.GetValue(Canvas.TopProperty) + ThumbCursor.Height)
            {
                this.Value = this.Value + this.LargeChangeValue;
                RecalcCursor();
            }
            this.CheckEvents();
            return;
        }
         
        /// <summary>
        /// Steps once right away, then repeats while the button is held. Capturing the mouse
        /// ensures the matching button-up still arrives if the pointer leaves the button.
        /// </summary>
        private void btn1_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            btn1.CaptureMouse();

            m_oldvalue = Value;
            m_oldspan = Span;

            m_timer = new System.Windows.Threading.DispatcherTimer();
            m_T = 0.5;
            m_timer.Interval = TimeSpan.FromSeconds(m_T);
            m_timer.Tick += new EventHandler(btn1_Tick);
            m_timer.Start();

            Value = Value - this.SmallChangeValue;
            RecalcCursor();

            this.CheckEvents();
        }

        /// <summary>
        /// Stopping and nulling the timer also makes any tick already queued return early.
        /// </summary>
        private void btn1_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            btn1.ReleaseMouseCapture();
            if(m_timer!=null) m_timer.Stop();
            m_timer = null;
        }

         /// <summary>
         /// Repeats speed up over time: intervals run 0.5, 0.4, 0.3, 0.2 and then stay at 0.1
         /// seconds.
         /// </summary>
         private void btn1_Tick(object sender, EventArgs e)
        {
            if (m_timer == null) return;
            
            m_oldvalue = Value;
            m_oldspan = Span;

            Value = Value - this.SmallChangeValue;
            m_T = m_T - 0.1;

            if (m_T < 0.1) m_T = 0.1;
            m_timer.Interval = TimeSpan.FromSeconds(m_T);
            
            RecalcCursor();

            this.CheckEvents();
        }

        /// <summary>
        /// Same as btn1 in the other direction. The first repeat fires after 0.25 s, and later
        /// ticks start from m_T = 0.5, giving 0.4, 0.3 and so on.
        /// </summary>
        private void btn2_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            btn2.CaptureMouse();

            m_oldvalue = Value;
            m_oldspan = Span;

            m_T = 0.5; 
            m_timer = new System.Windows.Threading.DispatcherTimer();
            m_timer.Interval = TimeSpan.FromSeconds(0.25);
            m_timer.Tick += new EventHandler(btn2_Tick);
            m_timer.Start();

            Value = Value + this.SmallChangeValue;
            RecalcCursor();

            this.CheckEvents();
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

            Value = Value + this.SmallChangeValue;
            m_T = m_T - 0.1;

            if (m_T < 0.1) m_T = 0.1;
            m_timer.Interval = TimeSpan.FromSeconds(m_T);
            RecalcCursor();

            this.CheckEvents();
        }

        /// <summary>
        /// The canvas has real dimensions only once the control is loaded, so the thumb is placed
        /// again here.
        /// </summary>
        private void ScrollZoomBar_Loaded(object sender, RoutedEventArgs e)
        {
            this.RecalcCursor();
        }

        /// <summary>
        /// Moving the top edge only changes pixels, so Value and Span are derived and reported once
        /// the drag ends.
        /// </summary>
        private void Zoom1Cursor_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            m_zoomdragging = false;
            Zoom1Cursor.ReleaseMouseCapture();

            // Syncronise the Value and Span to the cursor thumb position heights
            this.RecalcValue();
            this.CheckEvents();
        }

        private void Zoom1Cursor_MouseMove(object sender, MouseEventArgs e)
        {
            if (m_zoomdragging)
            {
                // How far has the mouse moved
                double x = e.GetPosition(ThumbCursorCanvas).Y;
                // dx is the proposed new top offset: the pointer's movement added to the top the
                // thumb had when the drag began.
                double dx = (x - m_x0) + m_Offsetx0;

                double top = (double)ThumbCursor.GetValue(Canvas.TopProperty);
                double oldheight = ThumbCursor.Height;
                // The bottom edge stays fixed. For example, top 80 and height 40 with dx 60 give a
                // new height of 60, so the bottom stays at 120.
                double newheight = (double)ThumbCursor.Height + (double)ThumbCursor.GetValue(Canvas.TopProperty) - dx;

                // The thumb changes only in the last branch. A move that would shrink it below
                // MinCursorSizePixels or push its top above the canvas leaves it as it is.
                if (newheight < MinCursorSizePixels)
                {
                    dx = top;
                    newheight = MinCursorSizePixels;
                }
                else if (dx < 0)
                {
                    dx = 0;
                    newheight = (double)ThumbCursor.Height + (double)ThumbCursor.GetValue(Canvas.TopProperty) - dx;
                }
                else if (dx >= 0)
                {
                    // Set the canvas positions.
                    ThumbCursor.Height = newheight;
                    ThumbCursor.SetValue(Canvas.TopProperty, dx);
                }
            }
        }

        private void Zoom1Cursor_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            this.Focus();

            m_oldvalue = Value;
            m_oldspan = Span;

            m_zoomdragging = true;
            m_x0 = e.GetPosition(ThumbCursorCanvas).Y;
            // Pointer position on the canvas minus its position within the thumb, which equals the
            // thumb's top offset.
            m_Offsetx0 = m_x0 - e.GetPosition(ThumbCursor).Y;
            Zoom1Cursor.CaptureMouse();
            return;
        }

        private void Zoom2Cursor_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            m_zoomdragging = false;
            Zoom2Cursor.ReleaseMouseCapture();

            // Syncronise the Value and Span to the cursor thumb position heights
            this.RecalcValue();
            this.CheckEvents();

            return;
        }

        private void Zoom2Cursor_MouseMove(object sender, MouseEventArgs e)
        {
            if (m_zoomdragging)
            {
                // How far has the mouse moved
                double x = e.GetPosition(ThumbCursorCanvas).Y;
                // dx is the proposed new height, because m_Offsetx0 holds the height at drag
                // start.
                double dx = (x - m_x0) + m_Offsetx0;

                if (dx < MinCursorSizePixels)
                {
                    dx = MinCursorSizePixels;
                }

                // Keeps the bottom edge inside the canvas. For example, top 80 on a 200 px canvas
                // caps the height at 120.
                if ((double)ThumbCursor.GetValue(Canvas.TopProperty) + dx >= ThumbCursorCanvas.Height)
                {
                    dx = ThumbCursorCanvas.Height - (double)ThumbCursor.GetValue(Canvas.TopProperty);
                }

                // Set the canvas positions.
                ThumbCursor.Height = dx;
                // Value and Span are updated live on every move, but CheckEvents runs only on
                // release, so listeners hear of the change once.
                RecalcValue();
            }
        }

        private void Zoom2Cursor_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            this.Focus();

            m_oldvalue = Value;
            m_oldspan = Span;

            m_zoomdragging = true;
            m_x0 = e.GetPosition(ThumbCursorCanvas).Y;
            m_Offsetx0 = ThumbCursor.Height;
            Zoom2Cursor.CaptureMouse();
            return;
        }

        /// <summary>
        /// m_minspan is computed from the canvas height before the canvas is resized below. A zero
        /// height returns early because it would divide by zero.
        /// </summary>
        internal void ScrollZoomBar_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            if (ThumbCursorCanvas.Height == 0) return;
            m_minspan = (MinCursorSizePixels / ThumbCursorCanvas.Height) * (Maximum - Minimum);

            // Resetting the canvas element causes a resize to the thumbs element which in turn
            // causes reentrancy and calling this size changed event
            ThumbCursorCanvas.Height = (double)layoutRoot.RowDefinitions[1].ActualHeight;
            double oldrange = Maximum - Minimum;
            double oldheight = this.ThumbCursorCanvas.Height;
            
            // Clamps m_span between m_minspan and the range, matching the Span setter but without
            // raising an event.
            if (m_span >= m_minspan && m_span <= Maximum - Minimum)
                m_span = Span;
            else if (m_span > Maximum - Minimum)
                m_span = Maximum - Minimum;
            else
                m_span = m_minspan;

            RecalcCursor();
        }

        private void ScrollThumb_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            m_dragging = false;
            ScrollThumb.ReleaseMouseCapture();

            // Syncronise the Value and Span to the cursor thumb position heights
            this.RecalcValue();
            this.CheckEvents();
        }

        /// <summary>
        /// Compares against the snapshot taken when the action began and then renews it, so a
        /// second call with no new change raises nothing. The comparison is exact equality on
        /// doubles.
        /// </summary>
        private void CheckEvents()
        {
            if (this.Value - m_oldvalue != 0 && Scroll != null)
                Scroll(this, new ScrollEventArgs(this.Value, this.Span));

            if (this.Span - m_oldspan != 0 && Zoom  != null)
                Zoom(this, new ScrollEventArgs(this.Value, this.Span));

            m_oldvalue = Value;
            m_oldspan = Span;
        }

        private void ScrollThumb_MouseMove(object sender, MouseEventArgs e)
        {
            if (m_dragging)
            {
                double x = e.GetPosition(ThumbCursorCanvas).Y;
                // New top offset, clamped to 0 at the top and to canvas height minus thumb height
                // at the bottom. For example, canvas 200 and thumb 40 cap it at 160.
                double dx = (x - m_x0) + m_Offsetx0;

                if (dx < 0)
                    dx = 0;
                if (dx > ThumbCursorCanvas.Height - ThumbCursor.ActualHeight)
                    dx = ThumbCursorCanvas.Height - ThumbCursor.ActualHeight;

                // If slice is well within the tracking region
                if (dx >= 0 && dx <= ThumbCursorCanvas.Height - (double)ThumbCursor.ActualHeight)
                {
                    ThumbCursor.SetValue(Canvas.TopProperty, dx);
                    RecalcValue();
                }
            }
        }

        private void ScrollThumb_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Focus is taken so that arrow keys reach ScrollZoomBar_KeyDown after the drag.
            this.Focus();

            m_oldvalue = Value;
            m_oldspan = Span;

            m_dragging = true;
            m_x0 = (e.GetPosition(ThumbCursorCanvas)).Y;
            m_Offsetx0 = m_x0 - e.GetPosition(ThumbCursor).Y;
            ScrollThumb.CaptureMouse();
        }
        #endregion

        /// <summary>
        /// Pairs with ResumeUpdate to batch property changes. Resuming does not redraw, so the
        /// thumb moves only on the next call to RecalcCursor.
        /// </summary>
        internal void StopUpdate()
        {
            m_update = false;
        }

        internal void ResumeUpdate()
        {
            m_update = true;
        }
    
        /// <summary>
        /// Carries the Value and Span read when the event was raised. The internal constructor
        /// keeps creation inside this assembly.
        /// </summary>
        public class ScrollEventArgs : EventArgs
        {   
             public double Value { get; private set; }
            public double Span { get; private set; }

            internal ScrollEventArgs(double value, double span) : base()
            {
                Value = value;
                Span = span;
            }

          

        }
    }

}
