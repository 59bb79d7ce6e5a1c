/*
 * Draws sampled series on a Windows Forms control with a shared X axis, a left Y1 axis, an
 * optional right Y2 axis and hatched on/off bands, and turns mouse and arrow-key input into zoom,
 * cursor and pointer events. Calculate derives the layout rectangles from the control size and
 * fonts, and sets a flag that suppresses drawing when the plot area or ranges are unusable.
 * OnPaint then renders into an off-screen bitmap in a fixed order and copies it to the screen.
 * Most properties only store a value and repaint, while the autoscale setters recompute a Y range
 * from Limits and rerun Calculate. The mouse handlers invert the same value-to-pixel mapping the
 * drawing code uses, so both must change together.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Windows.Forms;

namespace DataLoggers
{
    /// <summary>
    /// All plotting and mouse code shares one linear mapping: pixel x = Left + (x − Xmin) · Width /
    /// (Xmax − Xmin) and pixel y = Bottom − (y − Ymin) · Height / (Ymax − Ymin). Y is flipped
    /// because screen y grows downward. For a plot 500 px wide at Left 40 over X 0..10, X = 4 maps
    /// to 40 + 4 · 50 = 240.
    /// </summary>
    public class Chart : UserControl
    {
        #region Constants
        #region Constants
        /// <summary>
        /// Insets of the border rectangle from the control edges. Calculate subtracts the left and
        /// right margins plus 1 from the width, and the top margin plus 1 from the height, so a
        /// 300×200 control gives a 264×189 border at (10, 10).
        /// </summary>
        const int LEFT_MARGIN = 10;
        const int RIGHT_MARGIN = 25;
        const int TOP_MARGIN = 10;
        const int BOTTOM_MARGIN = 0;
        #endregion
        #endregion

        #region ChartDelegate
        
        /// <summary>
        /// Handlers receive a MoveOnChartArgs whose Point1 holds (X, Y1) and Point2 holds (X, Y2)
        /// for the pointer position in data units.
        /// </summary>
        public delegate void MoveOnChartDelegate(MoveOnChartArgs e);

        /// <summary>
        /// Data-space points passed to both chart events; the fields are readonly, so a handler can
        /// keep the instance without it changing later.
        /// </summary>
        public class MoveOnChartArgs : EventArgs
        {
            public readonly PointF Point1;
            public readonly PointF Point2;
            public MoveOnChartArgs(PointF p1,PointF p2)
            {
                Point1 = p1;
                Point2 = p2;
            }
            /// <summary>
            /// Single-point form used for SelectPoint: Point2 is PointF.Empty, so handlers of that
            /// event should read Point1 only.
            /// </summary>
            public MoveOnChartArgs(PointF p1)
            {
                Point1 = p1;
                Point2 =PointF.Empty;
            }
        }

        /// <summary>
        /// Signature for SelectPoint, raised from the CurrentIndex setter with the selected track's
        /// sample at the new index.
        /// </summary>
        public delegate void SelectPointDelegate(MoveOnChartArgs e);
        #endregion
        #region Events
        /// <summary>
        /// MoveOnChart fires on every mouse move inside the plot rectangle, whatever button is
        /// held. SelectPoint fires each time CurrentIndex accepts a value, including the index it
        /// already had.
        /// </summary>
        public event MoveOnChartDelegate MoveOnChart;
        public event SelectPointDelegate SelectPoint;
        #endregion
        #region Fields

        /// <summary>
        /// Written only by Calculate; while it is true, OnPaint skips all drawing and shows only
        /// the background colour. Setting a range property does not update it, only the next
        /// Calculate does.
        /// </summary>
        private bool m_blockdrawing = false;
        private System.ComponentModel.Container components = null;
        /// <summary>
        /// Zoom state. m_zoomMode enables the rubber band. m_zooming is true from a left press
        /// until the next mouse up or a right-button move. m_startzoom is the press point and
        /// m_actualzoom follows the pointer, both in control pixels.
        /// </summary>
        bool m_zoomMode;
        bool m_zooming = false;
        Point m_startzoom;
        Point m_actualzoom;

        /// <summary>
        /// Layout rectangles written only by Calculate and read by the draw and mouse methods.
        /// Changes to fonts, titles, ShowDate or legend visibility only repaint, so the rectangles
        /// keep their old sizes until a resize, an autoscale assignment or a Y2Active assignment
        /// reruns Calculate.
        /// </summary>
        private Rectangle m_borderRectangle;
        private Rectangle m_XlegendRectangle;
        private Rectangle m_Y1legendRectangle;
        private Rectangle m_Y2legendRectangle;
        private Rectangle m_XlegendTitleRectangle;
        private Rectangle m_Y1legendTitleRectangle;
        private Rectangle m_Y2legendTitleRectangle;
        private Rectangle m_chartRectangle;
        private Rectangle m_titleRectangle;
        private Font m_titleFont;
        private Font m_legendFont;
        /// <summary>
        /// Composite format strings with one argument. They format the axis labels and also size
        /// the legend areas in Calculate, so a longer format widens the Y1 legend.
        /// </summary>
        private string m_XlegendFormat;
        private string m_Y1legendFormat;
        private string m_Y2legendFormat;
        private string m_title;
        private string m_XlegendTitle;
        private string m_Y1legendTitle;
        private string m_Y2legendTitle;

        private Color m_gridColor;
        private Color m_titleColor;
        private Color m_markerColor;
        private Color m_XlegendTitleColor;
        private Color m_Y1legendTitleColor;
        private Color m_Y2legendTitleColor;
        private Color m_XlegendColor;
        private Color m_Y1legendColor;
        private Color m_Y2legendColor;
        /// <summary>
        /// Visible data ranges used by every mapping. The autoscale setters, Pan and zoom write
        /// them; the Fixed values below are what turning autoscale off and Pan restore.
        /// </summary>
        private float m_XminValue;
        private float m_XmaxValue;
        private float m_Y1minValue;
        private float m_Y1maxValue;
        private float m_Y2minValue;
        private float m_Y2maxValue;
        private float m_Y1FixedMinValue;
        private float m_Y1FixedMaxValue;
        private float m_Y2FixedMinValue;
        private float m_Y2FixedMaxValue;

        /// <summary>
        /// Ranges saved when a zoom drag starts; a right click in zoom mode puts them back. They
        /// start at zero and the restore requires min &lt; max, so right clicks do nothing until a
        /// first drag has stored a range.
        /// </summary>
        private float m_backupXMinValue;
        private float m_backupXMaxValue;
        private float m_backupY1MinValue;
        private float m_backupY1MaxValue;
        private float m_backupY2MinValue;
        private float m_backupY2MaxValue;

        /// <summary>
        /// All tracks in the order they were added; Limits, GetTrack and the cursor checks read
        /// this list.
        /// </summary>
        private ArrayList m_tracks;
        private List<SpecialTrack> m_specialtracks;
        /// <summary>
        /// The same tracks reordered with the selected one moved to the end, so it is painted last
        /// and lies over the others on its axis. Only the SelectTrack setter rebuilds it, which is
        /// why AddTrackY1 and AddTrackY2 reassign that property.
        /// </summary>
        private ArrayList m_drawtracks;

        private bool m_XautoScale;
        private bool m_Y1autoScale;
        private bool m_Y2autoScale;
        private bool m_Y2Active;
        /// <summary>
        /// m_Y1LegendVisible and m_Y2LegendVisible are not set by the constructor, so both legends
        /// start hidden.
        /// </summary>
        private bool m_Y1LegendVisible;
        private bool m_Y2LegendVisible;
        private bool m_XScroll;
        private bool m_showDate;
        private bool m_showCursor;
        private bool m_showStatistic;
        private bool m_showXGrid;
        private bool m_showYGrid;

        /// <summary>
        /// Origin for the X-axis date labels: DrawGridX adds Sampling × X milliseconds to it, so
        /// Sampling 1000 and X 2.5 give StartDate plus 2.5 seconds.
        /// </summary>
        public DateTime StartDate;

        public double Sampling;

        /// <summary>
        /// Last pointer position in data units, written by Chart_MouseMove; Y1 and Y2 are the same
        /// pixel row read on each Y scale.
        /// </summary>
        public float X;
        public float Y1;
        public float Y2;

        /// <summary>
        /// Index into the selected track's points where the cursor sits; it is changed only through
        /// CurrentIndex, which bounds it against the sample count.
        /// </summary>
        private int m_currentIndex;

        /// <summary>
        /// Public field: assigning it directly skips the m_drawtracks rebuild that the SelectTrack
        /// setter performs.
        /// </summary>
        public Track m_selectTrack = null;

        public Track SelectTrack
        {
            get {
                return m_selectTrack;
            }
            // Rebuilds m_drawtracks with the new selection last, then moves the cursor back to 0
            // if it lies past the new track's end. For a track with 0 samples CurrentIndex refuses
            // that 0, so the old index stays while CurrentX and CurrentY return 0. Passing null
            // keeps every track in the draw list.
            set 
            {
                m_selectTrack = value;
                m_drawtracks = new ArrayList();
                if (m_tracks == null) return;
                foreach (Track t in m_tracks)
                {
                    if (t != m_selectTrack)
                        m_drawtracks.Add(t);
                }
                if (m_selectTrack != null)
                {
                    m_drawtracks.Add(m_selectTrack);
                    if (m_selectTrack.Samples() <= CurrentIndex)
                        CurrentIndex = 0;
                }
                this.Invalidate();
            }
        }

        public float CurrentY
        {
            // Y of the selected track's point at the cursor, or 0 when nothing is selected or the
            // index is past the end.
            get
            {
                if (SelectTrack == null) return 0;
                if (SelectTrack.Samples() > 0 && SelectTrack.Samples() > m_currentIndex)
                {
                    return SelectTrack[m_currentIndex].Y;
                }
                return 0;
            }
        }

        public int CurrentIndex
        {
            get
            {
                
                return m_currentIndex;
            }
            // Accepts only values below the selected track's sample count. Other values, and any
            // value while nothing is selected, are dropped without raising an event. Each accepted
            // value raises SelectPoint with that point, so the arrow keys, clicks and CurrentX all
            // notify through here.
            set
            {
                if (m_selectTrack != null && value < m_selectTrack.Samples())
                {
                    m_currentIndex = value;
                    if (SelectPoint != null && m_selectTrack != null)
                    {
                        SelectPoint.Invoke(new MoveOnChartArgs(new PointF(m_selectTrack[m_currentIndex].X, m_selectTrack[m_currentIndex].Y)));
                    }
                }
            }
        }

        public float CurrentX
        {
            // Returns 0 when there are no tracks, no selection or the index is past the end.
            get
            {
                float toRet = 0;
                if (m_tracks.Count > 0 && SelectTrack != null)
                {
                    Track t = SelectTrack;
                    if (t.Samples() > 0 && t.Samples() > m_currentIndex)
                    {
                        toRet = t[m_currentIndex].X;
                    }
                }
                return toRet;
            }
            // Scans the points in stored order. An exact X match, or a value strictly between the
            // previous and the current X, selects the current (right-hand) point. For X values 0,
            // 1, 2, setting 1.4 selects index 2 and setting 1 selects index 1; values below the
            // first X or above the last change nothing.
            set
            {
                if (m_tracks.Count == 0 || SelectTrack == null) return;
                Track t = SelectTrack;
                for (int i = 0; i < t.Points.Count; i++)
                {
                    PointF thispoint = t[i];
                    // Read only when i > 0, so the empty default never takes part in a comparison.
                    PointF prevpoint = (PointF)Point.Empty;
                    if (i > 0)
                        prevpoint = t[i - 1];
                    if (thispoint.X == value)
                    {
                        CurrentIndex = i;
                        return;
                    }
                    if (i > 0 && value > prevpoint.X && value < thispoint.X)
                    {
                        CurrentIndex = i;
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Switches the X labels between formatted numbers and clock time plus date. Calculate also
        /// reserves a three-line label band instead of one, which takes effect when it next runs.
        /// </summary>
        [Description("Mostra la data")]
        [Browsable(true)]
        public bool ShowDate
        {
            get
            {
                return m_showDate;
            }
            set
            {
                m_showDate = value;
                this.Invalidate();
            }
        }

        [Description("Mostra la griglia X")]
        [Browsable(true)]
        public bool ShowXGrid
        {
            get
            {
                return m_showXGrid;
            }
            set
            {
                m_showXGrid = value;
                this.Invalidate();
            }
        }

        [Description("Mostra la griglia Y")]
        [Browsable(true)]
        public bool ShowYGrid
        {
            get
            {
                return m_showYGrid;
            }
            set
            {
                m_showYGrid = value;
                this.Invalidate();
            }
        }

        [Description("Mostra le statistiche")]
        [Browsable(true)]
        public bool ShowStatistic
        {
            get
            {
                return m_showStatistic;
            }
            set
            {
                m_showStatistic = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// When false, zoom drags and the right-click restore leave the Y1 range as it is.
        /// </summary>
        [Description("Le tracce Y1 sono zoommabili")]
        [Browsable(true)]
        public bool Y1Zoomable { get; set; }

        [Description("Le tracce Y2 sono zoommabili")]
        [Browsable(true)]
        public bool Y2Zoomable { get; set; }
        
        /// <summary>
        /// With zoom mode off, a left click inside the plot moves the cursor instead of starting a
        /// zoom rectangle.
        /// </summary>
        [Description("Modalità Zoom")]
        [Browsable(true)]
        public bool ZoomMode
        {
            get
            {
                return m_zoomMode;
            }
            set
            {
                m_zoomMode = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Controls both the space Calculate reserves on the left and the labels drawn by DrawGridY
        /// and DrawBackground.
        /// </summary>
        [Description("Mostra la legenda")]
        [Browsable(true)]
        public bool Y1LegendVisible
        {
            get
            {
                return m_Y1LegendVisible;
            }
            set
            {
                m_Y1LegendVisible = value;
                this.Invalidate();
            }
        }
        [Description("Mostra la legenda")]
        [Browsable(true)]
        public bool Y2LegendVisible
        {
            get
            {
                return m_Y2LegendVisible;
            }
            set
            {
                m_Y2LegendVisible = value;
                this.Invalidate();
            }
        }

        [Description("Mostra il cursore")]
        [Browsable(true)]
        public bool ShowCursor
        {
            get
            {
                return m_showCursor;
            }
            // Every assignment, including false, recentres the cursor on the middle sample of the
            // selected track: 101 samples give index 50. With 0 samples CurrentIndex refuses 0 and
            // the old index stays.
            set
            {
                m_showCursor = value;
                if (SelectTrack != null)
                    CurrentIndex = m_selectTrack.Samples() / 2;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Within this class the flag is only stored and read back; the X range comes from Pan and
        /// zoom.
        /// </summary>
        [Description("Autoscala delle X")]
        [Browsable(true)]
        public bool XAutoscale
        {
            get
            {
                return m_XautoScale;
            }
            set
            {
                m_XautoScale = value;
                this.Invalidate();
            }
        }

        [Description("Scroll asse X automatico")]
        [Browsable(true)]
        public bool XScroll
        {
            get
            {
                return m_XScroll;
            }
            set
            {
                m_XScroll = value;
                this.Invalidate();
            }
        }

        [Description("Autoscala delle Y1")]
        [Browsable(true)]
        public bool Y1Autoscale
        {
            get
            {
                return m_Y1autoScale;
            }
            // When true, the range becomes the Limits extent widened by 10% of each bound's
            // absolute value, so it grows outward on both sides: data from −20 to 50 gives −22 to
            // 55. With no visible Y1 track, Limits returns 0..100, which becomes 0..110. When
            // false, the fixed range is restored. Both paths rerun Calculate because the Y1 legend
            // width depends on the formatted bounds.
            set
            {
                m_Y1autoScale = value;

                if (value == true)
                {
                    float x1, x2, y11, y12, y21, y22;
                    Limits(out x1, out x2, out y11, out y12, out y21, out y22);
                    Y1minValue = y11 - Math.Abs(y11) * (float)0.1;
                    Y1maxValue = y12 + Math.Abs(y12) * (float)0.1;
                    // Flat data such as all zeros gives equal bounds and a zero-height range,
                    // which would make the scale infinite. Widening to min + 1 keeps it finite.
                    // The fields are compared after the property setters above have written them.
                    if (m_Y1minValue == m_Y1maxValue)
                        m_Y1maxValue = m_Y1minValue + 1;
                }
                else
                {
                    Y1minValue = m_Y1FixedMinValue;
                    Y1maxValue = m_Y1FixedMaxValue;
                }
                Calculate();
                this.Invalidate();

            }
        }
        [Description("Autoscala delle Y2")]
        [Browsable(true)]
        public bool Y2Autoscale
        {
            get
            {
                return m_Y2autoScale;
            }
            // Mirrors Y1Autoscale for the right axis, using the Y2 bounds from Limits and the Y2
            // fixed range, including the same 10% widening and the min + 1 case.
            set
            {
                m_Y2autoScale = value;

                if (value == true)
                {
                    float x1, x2, y11, y12, y21, y22;
                    Limits(out x1, out x2, out y11, out y12, out y21, out y22);
                    Y2minValue = y21 - Math.Abs(y21) * (float)0.1;
                    Y2maxValue = y22 + Math.Abs(y22) * (float)0.1;
                    if (m_Y2minValue == m_Y2maxValue)
                        m_Y2maxValue = m_Y2minValue + 1;
                }
                else
                {
                    Y2minValue = m_Y2FixedMinValue;
                    Y2maxValue = m_Y2FixedMaxValue;
                }
                Calculate();
                this.Invalidate();
            }
        }
        [Description("Attiva o meno il secondo asse")]
        [Browsable(true)]
        public bool Y2Active
        {
            get
            {
                return m_Y2Active;
            }
            // Calculate runs because the right-hand legend and title take width from the plot only
            // while Y2 is active and its legend is visible.
            set
            {
                m_Y2Active = value;
                Calculate();
                this.Invalidate();
            }
        }

        [Description("Colore del titolo")]
        [Browsable(true)]
        public Color TitleColor
        {
            get
            {
                return m_titleColor;
            }
            set
            {
                m_titleColor = value;
                // Only the title band is invalidated; OnPaint still redraws the whole bitmap, but
                // only that region reaches the screen.
                this.Invalidate(m_titleRectangle);
            }
        }

        [Description("Colore dei markers")]
        [Browsable(true)]
        public Color MarkerColor
        {
            get
            {
                return m_markerColor;
            }
            set
            {
                m_markerColor = value;
                this.Invalidate();
            }
        }

        [Description("Colore della griglia")]
        [Browsable(true)]
        public Color GridColor
        {
            get
            {
                return m_gridColor;
            }
            set
            {
                m_gridColor = value;
                this.Invalidate(m_chartRectangle);
            }
        }

        [Description("Colore del titolo legende X")]
        [Browsable(true)]
        public Color XLegendColor
        {
            get
            {
                return m_XlegendColor;
            }
            set
            {
                m_XlegendColor = value;
                this.Invalidate();
            }
        }

        [Description("Colore del titolo legende Y1")]
        [Browsable(true)]
        public Color Y1LegendColor
        {
            get
            {
                return m_Y1legendColor;
            }
            set
            {
                m_Y1legendColor = value;
                this.Invalidate();
            }
        }

        [Description("Colore del titolo legende Y2")]
        [Browsable(true)]
        public Color Y2LegendColor
        {
            get
            {
                return m_Y2legendColor;
            }
            set
            {
                m_Y2legendColor = value;
                this.Invalidate();
            }
        }
        
        [Description("Colore del titolo legende X")]
        [Browsable(true)]
        public Color XLegendTitleColor
        {
            get
            {
                return m_XlegendTitleColor;
            }
            set
            {
                m_XlegendTitleColor = value;
                this.Invalidate();
            }
        }

        [Description("Colore del titolo legende Y1")]
        [Browsable(true)]
        public Color Y1LegendTitleColor
        {
            get
            {
                return m_Y1legendTitleColor;
            }
            set
            {
                m_Y1legendTitleColor = value;
                this.Invalidate();
            }
        }

        [Description("Colore del titolo legende Y2")]
        [Browsable(true)]
        public Color Y2LegendTitleColor
        {
            get
            {
                return m_Y2legendTitleColor;
            }
            set
            {
                m_Y2legendTitleColor = value;
                this.Invalidate();
            }
        }

        [Description("Titolo")]
        [Browsable(true)]
        [DefaultValue(true)]
        public string Title
        {
            get
            {
                return m_title;
            }
            set
            {
                m_title = value;
                this.Invalidate(m_titleRectangle);
            }
        }

        [Description("Titolo asse X")]
        [Browsable(true)]
        [DefaultValue(true)]
        public string XlegendTitle
        {
            get
            {
                return m_XlegendTitle;
            }
            set
            {
                m_XlegendTitle = value;
                this.Invalidate(m_titleRectangle);
            }
        }

        [Description("Titolo asse Y1")]
        [Browsable(true)]
        [DefaultValue(true)]
        public string Y1legendTitle
        {
            get
            {
                return m_Y1legendTitle;
            }
            set
            {
                m_Y1legendTitle = value;
                this.Invalidate();
            }
        }

        [Description("Titolo asse Y2")]
        [Browsable(true)]
        [DefaultValue(true)]
        public string Y2legendTitle
        {
            get
            {
                return m_Y2legendTitle;
            }
            set
            {
                m_Y2legendTitle = value;
                this.Invalidate();
            }
        }

        [Description("Font del titolo")]
        [Browsable(true)]
        public Font TitleFont
        {
            get
            {
                return m_titleFont;
            }
            set
            {
                m_titleFont = value;
                this.Invalidate(m_titleRectangle);
            }
        }

        [Description("Font delle legende")]
        [Browsable(true)]
        public Font LegendFont
        {
            get
            {
                return m_legendFont;
            }
            set
            {
                m_legendFont = value;
                this.Invalidate();
            }
        }

        [Description("Valore minimo asse X")]
        [Browsable(true)]
        [DefaultValue(true)]
        public float XminValue
        {
            get
            {
                return m_XminValue;
            }
            // Stores the value and repaints with the new mapping but does not run Calculate, so
            // the block-drawing check and the legend widths keep their earlier results. The other
            // range setters below behave the same way.
            set
            {
                m_XminValue = value;
                this.Invalidate();
            }
        }

        [Description("Valore massimo asse X")]
        [Browsable(true)]
        [DefaultValue(true)]
        public float XmaxValue
        {
            get
            {
                return m_XmaxValue;
            }
            set
            {
                m_XmaxValue = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Current Y1 bound. The autoscale setters, Pan and zoom overwrite it, so a value set here
        /// lasts only until one of them runs.
        /// </summary>
        [Description("Valore minimo asse Y1 in autoscala")]
        [Browsable(true)]
        [DefaultValue(true)]
        public float Y1minValue
        {
            get
            {
                return m_Y1minValue;
            }
            set
            {
                m_Y1minValue = value;
                this.Invalidate();
            }
        }

        [Description("Valore massimo asse Y1 in autoscala")]
        [Browsable(true)]
        [DefaultValue(true)]
        public float Y1maxValue
        {
            get
            {
                return m_Y1maxValue;
            }
            set
            {
                m_Y1maxValue = value;
                this.Invalidate();
            }
        }

        [Description("Valore minimo asse Y2 in autoscala")]
        [Browsable(true)]
        [DefaultValue(true)]
        public float Y2minValue
        {
            get
            {
                return m_Y2minValue;
            }
            set
            {
                m_Y2minValue = value;
                this.Invalidate();
            }
        }

        [Description("Valore massimo asse Y2 in autoscala")]
        [Browsable(true)]
        [DefaultValue(true)]
        public float Y2maxValue
        {
            get
            {
                return m_Y2maxValue;
            }
            set
            {
                m_Y2maxValue = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Range restored when Y1 autoscale is turned off and used by Pan; setting it does not move
        /// the visible range by itself.
        /// </summary>
        [Description("Valore minimo asse Y1")]
        [Browsable(true)]
        [DefaultValue(true)]
        public float Y1FixedMinValue
        {
            get
            {
                return m_Y1FixedMinValue;
            }
            set
            {
                m_Y1FixedMinValue = value;
                this.Invalidate();
            }
        }

        [Description("Valore massimo asse Y1")]
        [Browsable(true)]
        [DefaultValue(true)]
        public float Y1FixedMaxValue
        {
            get
            {
                return m_Y1FixedMaxValue;
            }
            set
            {
                m_Y1FixedMaxValue = value;
                this.Invalidate();
            }
        }

        [Description("Valore minimo asse Y2")]
        [Browsable(true)]
        [DefaultValue(true)]
        public float Y2FixedMinValue
        {
            get
            {
                return m_Y2FixedMinValue;
            }
            set
            {
                m_Y2FixedMinValue = value;
                this.Invalidate();
            }
        }

        [Description("Valore massimo asse Y2")]
        [Browsable(true)]
        [DefaultValue(true)]
        public float Y2FixedMaxValue
        {
            get
            {
                return m_Y2FixedMaxValue;
            }
            set
            {
                m_Y2FixedMaxValue = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Returns the live list, not a copy. Adding through it skips the axis assignment, the
        /// back-reference and the draw-list rebuild that AddTrackY1 and AddTrackY2 perform.
        /// </summary>
        public ArrayList Tracks
        {
            get { return m_tracks; }
        }
        #endregion
        #region Methods
        /// <summary>
        /// The defaults give a black chart with X 0..10, Y1 −100..100, Y2 0..1000, every autoscale
        /// flag on and Y2 inactive.
        /// </summary>
        public Chart()
        {
            InitializeComponent();
            // ResizeRedraw repaints on each size change. Opaque stops the background being erased
            // first; OnPaint covers the whole control with a full-size bitmap.
            this.SetStyle(ControlStyles.ResizeRedraw | ControlStyles.Opaque, true);
            StartDate = DateTime.Now;
            // Runs while m_tracks is still null: the setter creates an empty m_drawtracks and
            // returns early, so OnPaint never meets a null draw list.
            SelectTrack = null;
            m_tracks = new ArrayList();
            Y1Zoomable = true;
            Y2Zoomable = true;
            m_showXGrid = true;
            m_showYGrid = true;
            this.BackColor = Color.Black;
            m_gridColor = Color.Gray;
            m_titleColor = Color.White;
            m_XlegendTitleColor = Color.White;
            m_Y1legendTitleColor = Color.Red;
            m_Y2legendTitleColor = Color.Red;
            m_XlegendColor = Color.White;
            m_Y1legendColor = Color.Red;
            m_Y2legendColor = Color.Red;
            m_markerColor = Color.White;
            // The fonts are cloned from the control's Font, so they are separate objects from it.
            m_legendFont = (Font)this.Font.Clone();
            m_titleFont = (Font)this.Font.Clone();
            m_XlegendFormat = "{0:##0.0}";
            m_Y1legendFormat = "{0:##0.0}";
            m_Y2legendFormat = "{0:##0.0}";
            m_XlegendTitle = "t (sec)";
            m_Y1legendTitle = "Y (mm)";
            m_Y2legendTitle = "Z (mm)";
            m_title = "Grafico";
            m_XminValue = 0;
            m_XmaxValue = 10;
            m_Y1minValue = -100;
            m_Y1maxValue = 100;
            m_Y2minValue = 0;
            m_Y2maxValue = 1000;
            m_Y1FixedMinValue = -100;
            m_Y1FixedMaxValue = 100;
            m_Y2FixedMinValue = 0;
            m_Y2FixedMaxValue = 1000;
            // Only the fields are set here, not the autoscale setters, so no range is computed
            // from data until RefreshChart, Pan or an autoscale assignment runs.
            m_XautoScale = true;
            m_Y1autoScale = true;
            m_Y2autoScale = true;
            m_Y2Active = false;
            m_specialtracks = new List<SpecialTrack>(3);
            // These handlers drive the zoom rubber band, the click-to-cursor behaviour and
            // MoveOnChart.
            this.MouseMove += new MouseEventHandler(Chart_MouseMove);
            this.MouseUp += new MouseEventHandler(Chart_MouseUp);
            this.MouseDown += new MouseEventHandler(Chart_MouseDown);
            // Must come last: Calculate returns at once while m_titleFont is null, and it measures
            // text with both fonts.
            Calculate();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            
            this.Name = "Chart";
            this.Size = new System.Drawing.Size(168, 150);

        }

        /// <summary>
        /// The left and right arrow keys step the cursor one sample when a track is selected and
        /// the cursor is shown. Every key is still passed to the base class afterwards, so this
        /// method does not consume it.
        /// </summary>
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {

            // Only these two message codes trigger the cursor step.
            if (msg.Msg == 0x100 || msg.Msg == 0x104)
            {
                if (m_selectTrack != null && ShowCursor)
                {
                    switch (keyData)
                    {
                        case Keys.Left:
                            if (CurrentIndex > 0)
                                CurrentIndex--;
                            this.Invalidate();
                            break;
                        case Keys.Right:
                            // This can request index Samples(), which the CurrentIndex setter
                            // refuses, so the cursor stops on the last point.
                            if (CurrentIndex < m_selectTrack.Samples())
                                CurrentIndex++;
                            this.Invalidate();
                            break;
                    }
                }
            }

            return base.ProcessCmdKey(ref msg, keyData);
        }

        /// <summary>
        /// Returns the first track whose Name equals name under ordinal string comparison, or null.
        /// With duplicate names, the earliest added track wins.
        /// </summary>
        public Track GetTrack(string name)
        {
            // cerco la traccia all'interno dell'arraylist dei listrack
            foreach (Track t in m_tracks)
            {
                // confronto le stringhe di nome
                if (t.Name == name)
                {
                    // ottima corrispondenza, restituisco il riferimento al listrack            
                    return t;
                }
            }
            return null;
        }

        /// <summary>
        /// Axis 0 puts the track on the left scale. Reassigning SelectTrack to itself rebuilds
        /// m_drawtracks so the new track is drawn and repaints. Ranges are not recomputed; call
        /// RefreshChart to autoscale to the new data.
        /// </summary>
        public void AddTrackY1(Track newtrack)
        {
            m_tracks.Add(newtrack);
            newtrack.m_chart = this;
            newtrack.Axis = 0;
            SelectTrack = m_selectTrack;
        }

        /// <summary>
        /// Bands are kept apart from m_tracks, so they play no part in Limits, autoscale or the
        /// cursor, and adding one does not repaint.
        /// </summary>
        public void AddSpecialTrack(SpecialTrack newtrack)
        {
            m_specialtracks.Add(newtrack);
            newtrack.m_chart = this;
        }

        /// <summary>
        /// Same as AddTrackY1 but with Axis 1, which places the track on the right-hand Y2 scale.
        /// </summary>
        public void AddTrackY2(Track newtrack)
        {
            m_tracks.Add(newtrack);
            newtrack.m_chart = this;
            newtrack.Axis = 1;
            SelectTrack = m_selectTrack;
        }

        /// <summary>
        /// Reassigning each autoscale flag to itself reruns its setter: each Y range is recomputed
        /// from data or reset to its fixed values, and Calculate updates the layout before the plot
        /// area is repainted.
        /// </summary>
        public void RefreshChart()
        {
            Y1Autoscale = Y1Autoscale;
            Y2Autoscale = Y2Autoscale;
            this.Invalidate(m_chartRectangle);
        }

        /// <summary>
        /// Layout depends on the control size, so it is recomputed before the full repaint.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            Calculate();
            this.Invalidate();
        }

        /// <summary>
        /// Draws into a fresh bitmap the size of the control and copies it with one call, so
        /// partial frames are not shown. Any exception while drawing clears the buffer to the
        /// background colour, which leaves a blank chart instead of half a picture. The finally
        /// block still copies the buffer and frees it.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Bitmap backbuffer = new Bitmap(this.Width, this.Height);
            Graphics gc = Graphics.FromImage(backbuffer);
            gc.Clear(BackColor);
            try
            {
                if (!m_blockdrawing)
                {
                    // Titles, grids and labels go first. The track methods set a clip to the plot
                    // area that stays in force, so anything drawn after them outside the plot
                    // would be cut off.
                    DrawBackground(gc);
                    DrawGridX(gc);
                    DrawGridY(gc);
                    // The axis that holds the selected track is drawn second so its lines lie on
                    // top. With the selection on Y2 the order is Y1 then Y2; otherwise it is Y2
                    // then Y1.
                    if (m_selectTrack != null && m_selectTrack.Axis == 1)
                    {
                        DrawTracksY1Bis(gc);
                        if (m_Y2Active)
                            DrawTracksY2Bis(gc);
                    }
                    else
                    {
                        if (m_Y2Active)
                            DrawTracksY2Bis(gc);
                        DrawTracksY1Bis(gc);
                    }
                    DrawSpecialTracks(gc);
                    if (m_zooming)
                        DrawZoom(gc);
                    if (m_showCursor)
                        DrawCursor(gc);
                }
            }
            catch
            {
                gc.Clear(BackColor);
            }
            finally
            {
                e.Graphics.DrawImage(backbuffer, 0, 0);
                if (gc != null)
                    gc.Dispose();
                if (backbuffer != null)
                    backbuffer.Dispose();
            }
        }

        /// <summary>
        /// Lays the control out from the border inward: a title band at the top, X label and X
        /// title bands at the bottom, the Y1 title and labels on the left, Y2 on the right, and the
        /// plot rectangle in what remains. It then decides whether painting is blocked.
        /// </summary>
        private void Calculate()
        {
            // calcolo la dimensione della zona di disegno
            if (m_titleFont == null) return;
            m_borderRectangle = new Rectangle(LEFT_MARGIN, TOP_MARGIN, this.Width - RIGHT_MARGIN - LEFT_MARGIN - 1, this.Height - TOP_MARGIN - 1);
            
            int height, width;
            using (Graphics gc = this.CreateGraphics())
            {
                // Band heights come from measuring a single digit, so they follow the chosen
                // fonts; an empty title gets a zero-height band.
                height = (int)gc.MeasureString("0", m_titleFont).Height;
                if (m_title != "")
                {
                    m_titleRectangle = new Rectangle(m_borderRectangle.Left,
                                                        m_borderRectangle.Top,
                                                        m_borderRectangle.Width,
                                                        height + 5);
                }
                else
                {
                    m_titleRectangle = new Rectangle(m_borderRectangle.Left,
                                                        m_borderRectangle.Top,
                                                        0,
                                                        0);
                }
                height = (int)gc.MeasureString("0", m_legendFont).Height;
                width = (int)gc.MeasureString(string.Format(m_XlegendFormat, 0), m_legendFont).Width + 2;
                // With dates, each label has two text lines plus a stagger offset, so the band is
                // three lines tall. Otherwise it is one line tall. Both forms end one line above
                // the border bottom, which leaves room for the X title band below.
                if (ShowDate)
                {
                    m_XlegendRectangle = new Rectangle(m_borderRectangle.Left,
                                                        m_borderRectangle.Bottom - height * 4,
                                                        m_borderRectangle.Width,
                                                        height * 3);
                }
                else
                {
                    m_XlegendRectangle = new Rectangle(m_borderRectangle.Left,
                                                        m_borderRectangle.Bottom - (height * 2),
                                                        m_borderRectangle.Width,
                                                        height);
                }
                if (m_XlegendTitle != "")
                {
                    m_XlegendTitleRectangle = new Rectangle(m_borderRectangle.Left,
                                                            m_XlegendRectangle.Bottom,
                                                            m_borderRectangle.Width,
                                                            height);
                }
                else
                {
                    m_XlegendTitleRectangle = new Rectangle(10, 0, 0, 0);
                }

				int Yrwidth;
				string s1,s2;

				// legenda asse Y1
                if (m_Y1LegendVisible)
                {
                    // The title strip is one text line plus 5 px wide because the Y1 title is
                    // drawn rotated vertically.
                    height = (int)gc.MeasureString("0", m_legendFont).Height + 5;
					s1 = string.Format(m_Y1legendFormat, m_Y1minValue);
					s2 = string.Format(m_Y1legendFormat, m_Y1maxValue);
					// The legend is sized to the wider formatted bound plus one extra digit.
					// Passing a string through the numeric format leaves it unchanged, so for
					// bounds −110 and 110 the text measured is "-110.00".
					string s = ( s1.Length > s2.Length ? s1 : s2 );
					s = s + "0";
					width = (int)gc.MeasureString(string.Format(m_Y1legendFormat, s), m_legendFont).Width;
                    if (m_Y1legendTitle != "")
                    {
                        m_Y1legendTitleRectangle = new Rectangle(m_borderRectangle.Left,
																m_titleRectangle.Bottom,
																height,
																(m_borderRectangle.Height - m_titleRectangle.Height));
                    }
                    else
                    {
                        m_Y1legendTitleRectangle = new Rectangle(0, 0, 0, 0);
                    }
                    m_Y1legendRectangle = new Rectangle(m_Y1legendTitleRectangle.Right,
														m_Y1legendTitleRectangle.Top,
														width,
														m_Y1legendTitleRectangle.Height);
                }
                else if (ShowDate)
                {
                    // With the Y1 legend hidden, placeholders still reserve width: two 25 px
                    // rectangles with ShowDate and two 10 px ones otherwise. The plot then starts
                    // at their right edge, x = 35 or x = 20.
                    m_Y1legendTitleRectangle = new Rectangle(10, 0, RIGHT_MARGIN, 0);
                    m_Y1legendRectangle = new Rectangle(10, 0, RIGHT_MARGIN, 0);
                }
                else
                {
                    m_Y1legendTitleRectangle = new Rectangle(10, 0, 10, 0);
                    m_Y1legendRectangle = new Rectangle(10, 0, 10, 0);
                }

                // legenda asse Y2
                if (m_Y2Active && m_Y2LegendVisible)
                {
                    height = (int)gc.MeasureString("0", m_legendFont).Height + 5;
					// The Y2 legend is twice the width of a formatted zero and sits just left of
					// the Y2 title strip, which is flush with the border's right edge.
					width = (int)gc.MeasureString(string.Format(m_Y2legendFormat, 0), m_legendFont).Width * 2;
					Yrwidth = width;
                    if (m_Y2legendTitle != "")
                    {
						m_Y2legendTitleRectangle = new Rectangle(m_borderRectangle.Right - height,
																m_titleRectangle.Bottom,
																height,
																(m_borderRectangle.Height - m_titleRectangle.Height));
                    }
                    else
                    {
                        m_Y2legendTitleRectangle = new Rectangle(m_borderRectangle.Right,
                                                                m_titleRectangle.Bottom,
                                                                0,
                                                                (m_borderRectangle.Height - m_titleRectangle.Height));
                    }
                    m_Y2legendRectangle = new Rectangle(m_Y2legendTitleRectangle.Left - Yrwidth,
														m_Y2legendTitleRectangle.Top,
														width,
														m_Y1legendTitleRectangle.Height);
                }
                else
                {
                    m_Y2legendTitleRectangle = new Rectangle(0, 0, 0, 0);
                    m_Y2legendRectangle = new Rectangle(0, 0, 0, 0);
                }

                // The plot size is what the border leaves after subtracting every legend and title
                // band.
                int w = m_borderRectangle.Width
                        - m_Y1legendTitleRectangle.Width
                        - m_Y1legendRectangle.Width
                        - m_Y2legendTitleRectangle.Width
                        - m_Y2legendRectangle.Width;
                int h = m_borderRectangle.Height
                        - m_titleRectangle.Height
                        - m_XlegendTitleRectangle.Height
                        - m_XlegendRectangle.Height;

                // Both sides are rounded down to a multiple of 10 so the ten grid divisions are
                // whole pixels, and the vertical remainder is added at the top. For w = 437 and h
                // = 283 the plot is 430×280 and starts 3 px below the title band, with divisions
                // 43 px wide and 28 px high.
                m_chartRectangle = new Rectangle(m_Y1legendRectangle.Right,
                                                 m_titleRectangle.Bottom + (h % 10),
                                                 w - w % 10,
                                                 h - h % 10);

                // Drawing is blocked when the plot is 10 px or less in either direction, when the
                // X range is empty or reversed (as Pan leaves it when no track is visible), or
                // when a Y1 bound is infinite. A size above 10 that is a multiple of 10 is at
                // least 20, so the grid loops always step by at least 2 px.
                if (m_chartRectangle.Width <= 10
                    || m_chartRectangle.Height <= 10
                    || m_XminValue == Single.NegativeInfinity
                    || m_XminValue == Single.NaN
                    || m_XmaxValue == Single.PositiveInfinity
                    || m_XmaxValue == Single.NaN
                    || m_XminValue >= m_XmaxValue
                    || m_Y1minValue == Single.NegativeInfinity
                    || m_Y1maxValue == Single.PositiveInfinity)
                    m_blockdrawing = true;
                else
                    m_blockdrawing = false;
            }
        }

        /// <summary>
        /// Draws eleven vertical grid lines and ticks at Left + k · Width/10 for k = 0..10,
        /// labelling each with Xmin + k · (Xmax − Xmin)/10. For X 0..10 over 430 px, the labels
        /// 0.0, 1.0, …, 10.0 sit 43 px apart. ShowXGrid hides only the dashed lines; the ticks and
        /// labels stay.
        /// </summary>
        private void DrawGridX(Graphics gc)
        {
            StringFormat sf = new StringFormat();
            sf.LineAlignment = StringAlignment.Center;
            sf.Alignment = StringAlignment.Center;
            // The division is exact because Calculate made the width a multiple of 10, so the last
            // step lands on the right edge.
            int logwidth = m_chartRectangle.Width / 10;
            int singlewidth;
            double currentX = m_XminValue;
            double deltaX = (m_XmaxValue - m_XminValue) / 10f;
            Rectangle rect = Rectangle.Empty;
            Rectangle prect = Rectangle.Empty;
            Rectangle interrect = Rectangle.Empty;
            currentX = m_XminValue;

            using (Pen p = new Pen(m_gridColor))
            {
                int i = 0;
                string ts = "";
                string oldts = "";
                // currentX and x advance together in the loop header, so label k always belongs to
                // line k.
                for (int x = m_chartRectangle.Left;
                    x <= m_chartRectangle.Left + m_chartRectangle.Width;
                    currentX += deltaX, x += logwidth)
                {
                    p.DashStyle = DashStyle.Dash;
                    if (ShowXGrid)
                        gc.DrawLine(p, x, m_chartRectangle.Bottom, x, m_chartRectangle.Top);

                    p.DashStyle = DashStyle.Solid;
                    gc.DrawLine(p, x, m_chartRectangle.Bottom - 2, x, m_chartRectangle.Bottom + 2);
                    gc.DrawLine(p, m_chartRectangle.Left, m_chartRectangle.Bottom, m_chartRectangle.Right, m_chartRectangle.Bottom);
                    
                    using (SolidBrush br = new SolidBrush(m_XlegendColor))
                    {
                        i++;
                        int yoffset = 0;
                        if (m_showDate)
                        {
                            // Sampling × X is taken as milliseconds after StartDate; each label is
                            // the long time above the short date.
                            DateTime dt = StartDate.AddMilliseconds((Sampling * (double)currentX));
                            oldts = ts;
                            ts = dt.ToLongTimeString() + "\n" + dt.ToShortDateString();
                            // A tick whose text repeats the previous tick's text is skipped, which
                            // happens when neighbouring ticks fall within the same displayed time.
                            if (ts != oldts)
                            {
                                int tstringwidth = (int)gc.MeasureString(ts, m_legendFont).Width + 2;
                                int tstringheight = (int)gc.MeasureString(ts, m_legendFont).Height + 2;
                                
                                // i counts ticks from 1, so the 1st, 3rd, 5th and later odd labels
                                // drop half a label height. The alternating heights let neighbours
                                // sit closer without touching.
                                if (i % 2 == 1)
                                    yoffset = tstringheight / 2;
                                interrect = new Rectangle(x - (tstringwidth / 2), m_XlegendRectangle.Top + yoffset, tstringwidth, tstringheight);
                                // A label that would still overlap the last one drawn is dropped;
                                // prect records only labels that were actually drawn.
                                if (!interrect.IntersectsWith(prect))
                                {
                                    gc.DrawString(ts, m_legendFont, br, interrect, sf);
                                    prect = new Rectangle(interrect.Location, interrect.Size);
                                }
                            }
                        }
                        else
                        {
                            // Numeric labels are centred on their tick, in a box as wide as the
                            // text plus 2 px.
                            singlewidth = (int)gc.MeasureString(string.Format(m_XlegendFormat, currentX), m_legendFont).Width + 2;

                            rect = new Rectangle(x - (singlewidth / 2), m_XlegendRectangle.Top, singlewidth, m_XlegendRectangle.Height);
                            gc.DrawString(string.Format(m_XlegendFormat, currentX), m_legendFont, br, rect, sf);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Draws horizontal grid lines and left ticks from the top down, labelling them with Y1max
        /// stepping down by a tenth of the Y1 range. It then repeats the pass for Y2 on the right
        /// edge when Y2 is active. For Y1 −110..110 the labels read 110, 88, …, −110.
        /// </summary>
        private void DrawGridY(Graphics gc)
        {
            StringFormat sf = new StringFormat();
            sf.LineAlignment = StringAlignment.Center;
            sf.Alignment = StringAlignment.Center;
            int logheight = m_chartRectangle.Height / 10;
            int singleheigth;
            double currentY = 0;
            double deltaY = (m_Y1maxValue - m_Y1minValue) / 10f;
            Rectangle legendRectangle;

            currentY = m_Y1maxValue;

            using (Pen p = new Pen(m_gridColor))
            {
                // The height is a multiple of 10, so this gives eleven rows with the last on the
                // bottom edge.
                for (int y = m_chartRectangle.Top;
                    y <= m_chartRectangle.Top + m_chartRectangle.Height;
                    y += logheight)
                {
                    p.DashStyle = DashStyle.Dash;
                    if (ShowYGrid)
                        gc.DrawLine(p, m_chartRectangle.Left, y, m_chartRectangle.Right, y);
                    p.DashStyle = DashStyle.Solid;
                    gc.DrawLine(p, m_chartRectangle.Left - 2, y, m_chartRectangle.Left + 2, y);
                    gc.DrawLine(p, m_chartRectangle.Left, m_chartRectangle.Bottom, m_chartRectangle.Left, m_chartRectangle.Top);
                    if (m_Y1LegendVisible)
                    {
                        using (SolidBrush br = new SolidBrush(m_Y1legendColor))
                        {
                            singleheigth = (int)gc.MeasureString(string.Format(m_Y1legendFormat, currentY), m_legendFont).Height + 2;
                            legendRectangle = new Rectangle(
                                                            m_Y1legendRectangle.Left,
                                                            y - (singleheigth / 2),
                                                            m_Y1legendRectangle.Width,
                                                            singleheigth);
                            gc.DrawString(string.Format(m_Y1legendFormat, currentY), m_legendFont, br, legendRectangle, sf);
                        }

                    }

                    currentY = currentY - deltaY;
                }

                // The Y2 pass draws the same horizontal grid lines again; only its ticks, its
                // right axis line and its labels differ.
                if (m_Y2Active)
                {
                    deltaY = (m_Y2maxValue - m_Y2minValue) / 10f;
                    currentY = m_Y2maxValue;

                    for (int y = m_chartRectangle.Top;
                    y <= m_chartRectangle.Top + m_chartRectangle.Height;
                    y += logheight)
                    {
                        p.DashStyle = DashStyle.Dash;
                        if (ShowYGrid)
                            gc.DrawLine(p, m_chartRectangle.Left, y, m_chartRectangle.Right, y);

                        p.DashStyle = DashStyle.Solid;
                        gc.DrawLine(p, m_chartRectangle.Right - 2, y, m_chartRectangle.Right + 2, y);
                        gc.DrawLine(p, m_chartRectangle.Right, m_chartRectangle.Bottom, m_chartRectangle.Right, m_chartRectangle.Top);
                        if (m_Y2LegendVisible)
                        {
                            using (SolidBrush br = new SolidBrush(m_Y2legendColor))
                            {
                                singleheigth = (int)gc.MeasureString(string.Format(m_Y2legendFormat, currentY), m_legendFont).Height + 2;
                                legendRectangle = new Rectangle(
                                                                m_Y2legendRectangle.Left,
                                                                y - (singleheigth / 2),
                                                                m_Y2legendRectangle.Width,
                                                                singleheigth);
                                gc.DrawString(string.Format(m_Y2legendFormat, currentY), m_legendFont, br, legendRectangle, sf);
                            }
                        }
                        currentY = currentY - deltaY;
                    }
                }
            }
        }

        /// <summary>
        /// Draws the chart title and the axis titles into their layout rectangles, trimming
        /// overlong text with an ellipsis.
        /// </summary>
        private void DrawBackground(Graphics gc)
        {
            StringFormat sf = new StringFormat();
            sf.LineAlignment = StringAlignment.Center;
            sf.Alignment = StringAlignment.Center;
            sf.Trimming = StringTrimming.EllipsisCharacter;

            if (m_title != "")
            {
                using (SolidBrush br = new SolidBrush(m_titleColor))
                {
                    gc.DrawString(m_title,
                                m_titleFont,
                                br,
                                m_titleRectangle,
                                sf);
                }
            }

            if (m_XlegendTitle != "")
            {
                using (SolidBrush br = new SolidBrush(m_XlegendTitleColor))
                {
                    gc.DrawString(m_XlegendTitle,
                                m_legendFont,
                                br,
                                m_XlegendTitleRectangle,
                                sf);
                }
            }

            // The Y1 title shows only together with the Y1 legend, and the Y2 title only while Y2
            // is active and its legend is visible.
            if (m_Y1legendTitle != "" && m_Y1LegendVisible)
            {
                using (SolidBrush br = new SolidBrush(m_Y1legendTitleColor))
                {
                    // The shared StringFormat becomes vertical here, after the horizontal titles
                    // above are drawn; moving those calls below this point would rotate them too.
                    sf.FormatFlags = StringFormatFlags.DirectionVertical;
                    gc.DrawString(m_Y1legendTitle,
                                m_legendFont,
                                br,
                                m_Y1legendTitleRectangle,
                                sf);
                }
            }

            if (m_Y2legendTitle != "" && m_Y2Active && m_Y2LegendVisible)
            {
                using (SolidBrush br = new SolidBrush(m_Y2legendTitleColor))
                {
                    sf.FormatFlags = StringFormatFlags.DirectionVertical;
                    gc.DrawString(
                                m_Y2legendTitle,
                                m_legendFont,
                                br,
                                m_Y2legendTitleRectangle,
                                sf);
                }
            }
            using (Pen pb = new Pen(m_gridColor)) { }
            using (Pen pw = new Pen(Color.Yellow)) { }
        }

        /// <summary>
        /// Plots every visible axis-0 track in m_drawtracks as connected segments with optional
        /// markers and optional Avg and Dev lines, clipped to the plot area grown by 2 px on each
        /// side.
        /// </summary>
        private void DrawTracksY1Bis(Graphics gc)
        {
            gc.ResetTransform();
            Rectangle rClip = new Rectangle(m_chartRectangle.Location, m_chartRectangle.Size);
            rClip.Inflate(2, 2);
            gc.SetClip(rClip);
            using (Pen p = new Pen(Color.Blue))
            {
                using (SolidBrush br = new SolidBrush(m_markerColor))
                {
                    // For a plot 430 px wide over X 0..10, xscale is 43, so X = 2.5 lands 107.5 px
                    // right of Left. For a plot 280 px high over Y −110..110, y = 0 lands 140 px
                    // above Bottom.
                    float xscale = m_chartRectangle.Width / (float)(m_XmaxValue - m_XminValue);
                    float yscale = m_chartRectangle.Height / (float)(m_Y1maxValue - m_Y1minValue);
                    foreach (Track t in m_drawtracks)
                        if (t.Axis == 0 && t.Visible)
                        {
                            p.DashStyle = DashStyle.Solid;
                            p.Color = t.Color;
                            float x1, y1, xn = 0f, yn = 0f, xold = 0, yold = 0;
                            int n = 0;
                            xn = 0;
                            yn = 0;
                            xold = 0;
                            yold = 0;
                            foreach (PointF point in t)
                            {
                                // The selected track's segments are 2 px wide; the width returns
                                // to 1 after each segment so the markers stay thin.
                                if (t == SelectTrack)
                                    p.Width = 2;
                                else
                                    p.Width = 1;
                                x1 = point.X;
                                y1 = point.Y;
                                xn = x1 * xscale + m_chartRectangle.Left - (xscale * m_XminValue);
                                yn = -y1 * yscale + m_chartRectangle.Bottom + (yscale * m_Y1minValue);
                                // The first point only primes xold and yold. Each later point
                                // draws the segment from the previous point and puts the marker on
                                // that previous point, so a track of N points gets N − 1 markers
                                // and none on its last point.
                                if (n > 0)
                                {
                                    if (!t.DigitalMode)
                                        gc.DrawLine(p, xold, yold, xn, yn);
                                    else
                                    {
                                        // Digital mode draws a step: it holds the previous level
                                        // out to the new X, then jumps vertically to the new
                                        // level.
                                        gc.DrawLine(p, xold, yold, xn, yold);
                                        gc.DrawLine(p, xn, yold, xn, yn);
                                    }
                                    p.Width = 1;
                                    if (t.PointMarkers == Track.Markers.CROSS_MARKER)
                                    {
                                        gc.DrawLine(p, xold - 5, yold, xold + 5, yold);
                                        gc.DrawLine(p, xold, yold - 5, xold, yold + 5);
                                    }
                                    if (t.PointMarkers == Track.Markers.CIRCLE_MARKER)
                                    {
                                        gc.FillEllipse(br, xold - 4, yold - 4, 8, 8);
                                        gc.DrawEllipse(p, xold - 4, yold - 4, 8, 8);
                                    }
                                    if (t.PointMarkers == Track.Markers.SQUARE_MARKER)
                                    {
                                        gc.FillRectangle(br, xold - 4, yold - 4, 8, 8);
                                        gc.DrawRectangle(p, xold - 4, yold - 4, 8, 8);
                                    }
                                    if (t.PointMarkers == Track.Markers.TRIANGLE_MARKER)
                                    {
                                        gc.DrawLine(p, xold - 5, yn, xold + 5, yold);
                                        gc.DrawLine(p, xold, yold - 5, xold, yold + 5);
                                    }
                                }
                                xold = xn;
                                yold = yn;
                                n++;
                            }
                            p.Width = 1;
                            // With statistics on for both the chart and the track, a dashed line
                            // is drawn at t.Avg and dotted lines at t.Avg ± t.Dev, spanning the
                            // plot width on the Y1 scale.
                            if (m_showStatistic && t.Samples() > 0 && t.ShowStatistic)
                            {
                                p.DashStyle = DashStyle.Dash;
                                p.Color = t.Color;
                                float ys;
                                ys = -t.Avg * yscale + m_chartRectangle.Bottom + (yscale * m_Y1minValue);
                                gc.DrawLine(p, m_chartRectangle.Left, ys, m_chartRectangle.Right, ys);
                                p.DashStyle = DashStyle.Dot;
                                ys = -(t.Avg + t.Dev) * yscale + m_chartRectangle.Bottom + (yscale * m_Y1minValue);
                                gc.DrawLine(p, m_chartRectangle.Left, ys, m_chartRectangle.Right, ys);
                                ys = -(t.Avg - t.Dev) * yscale + m_chartRectangle.Bottom + (yscale * m_Y1minValue);
                                gc.DrawLine(p, m_chartRectangle.Left, ys, m_chartRectangle.Right, ys);
                            }
                        }
                }
            }
            gc.ResetTransform();
        }

        /// <summary>
        /// Draws axis-1 tracks on the Y2 scale the same way as DrawTracksY1Bis, except that points
        /// falling in the same pixel column as the last drawn point are skipped.
        /// </summary>
        private void DrawTracksY2Bis(Graphics gc)
        {
            gc.ResetTransform();
            Rectangle rClip = new Rectangle(m_chartRectangle.Location, m_chartRectangle.Size);
            rClip.Inflate(2, 2);
            gc.SetClip(rClip);
            using (Pen p = new Pen(Color.Blue))
            {
                using (SolidBrush br = new SolidBrush(m_markerColor))
                {
                    float xscale = m_chartRectangle.Width / (float)(m_XmaxValue - m_XminValue);
                    float yscale = m_chartRectangle.Height / (float)(m_Y2maxValue - m_Y2minValue);
                    foreach (Track t in m_drawtracks)
                        if (t.Axis == 1 && t.Visible)
                        {
                            p.Color = t.Color;
                            float x1, y1, xn = 0f, yn = 0f, xold = 0, yold = 0;
                            int n = 0;
                            xn = 0;
                            yn = 0;
                            xold = 0;
                            yold = 0;
                            foreach (PointF point in t)
                            {
                                if (t == SelectTrack)
                                    p.Width = 2;
                                else
                                    p.Width = 1;
                                x1 = point.X;
                                y1 = point.Y;
                                xn = x1 * xscale + m_chartRectangle.Left - (xscale * m_XminValue);
                                yn = -y1 * yscale + m_chartRectangle.Bottom + (yscale * m_Y2minValue);
                                // Thins dense data: a point whose truncated pixel X equals that of
                                // the last drawn point is passed over and xold does not move. With
                                // xold at 120.3, a point at 120.8 is skipped and one at 121.1
                                // draws a segment from 120.3; the skipped point's Y is not shown.
                                if (n > 0 && Math.Truncate(xn) == Math.Truncate(xold))
                                    n++;
                                else
                                {
                                    if (n > 0)
                                    {
                                        if (!t.DigitalMode)
                                            gc.DrawLine(p, xold, yold, xn, yn);
                                        else
                                        {
                                            gc.DrawLine(p, xold, yold, xn, yold);
                                            gc.DrawLine(p, xn, yold, xn, yn);
                                        }
                                        p.Width = 1;

                                        if (t.PointMarkers == Track.Markers.CROSS_MARKER)
                                        {
                                            gc.DrawLine(p, xold - 5, yold, xold + 5, yold);
                                            gc.DrawLine(p, xold, yold - 5, xold, yold + 5);
                                        }
                                        if (t.PointMarkers == Track.Markers.CIRCLE_MARKER)
                                        {
                                            gc.FillEllipse(br, xold - 4, yold - 4, 8, 8);
                                            gc.DrawEllipse(p, xold - 4, yold - 4, 8, 8);
                                        }
                                        if (t.PointMarkers == Track.Markers.SQUARE_MARKER)
                                        {
                                            gc.FillRectangle(br, xold - 4, yold - 4, 8, 8);
                                            gc.DrawRectangle(p, xold - 4, yold - 4, 8, 8);
                                        }
                                        if (t.PointMarkers == Track.Markers.TRIANGLE_MARKER)
                                        {
                                            gc.DrawLine(p, xold - 5, yn, xold + 5, yold);
                                            gc.DrawLine(p, xold, yold - 5, xold, yold + 5);
                                        }
                                    }
                                    xold = xn;
                                    yold = yn;
                                    n++;
                                }
                            }
                            p.Width = 1;
                            if (m_showStatistic && t.Samples() > 0 && t.ShowStatistic)
                            {
                                p.DashStyle = DashStyle.Dash;
                                p.Color = t.Color;
                                float ys;
                                ys = -t.Avg * yscale + m_chartRectangle.Bottom + (yscale * m_Y2minValue);
                                gc.DrawLine(p, m_chartRectangle.Left, ys, m_chartRectangle.Right, ys);
                                p.DashStyle = DashStyle.Dot;
                                ys = -(t.Avg + t.Dev) * yscale + m_chartRectangle.Bottom + (yscale * m_Y2minValue);
                                gc.DrawLine(p, m_chartRectangle.Left, ys, m_chartRectangle.Right, ys);
                                ys = -(t.Avg - t.Dev) * yscale + m_chartRectangle.Bottom + (yscale * m_Y2minValue);
                                gc.DrawLine(p, m_chartRectangle.Left, ys, m_chartRectangle.Right, ys);
                            }
                        }
                }
            }
            gc.ResetTransform();
        }

        /// <summary>
        /// Paints each special track as full-height hatched bands outlined in the track colour. A
        /// point with Y equal to 1 opens a band at its X, and the following point, whatever its Y,
        /// closes it. An opener at the end runs to the right edge; a point with another Y where an
        /// opener is expected gives a band from the left edge to its X. Points (2,1), (5,0), (7,0)
        /// draw 2→5 and Left→7.
        /// </summary>
        private void DrawSpecialTracks(Graphics gc)
        {
            if (m_specialtracks.Count == 0)
                return;
            gc.ResetTransform();
            Rectangle rClip = new Rectangle(m_chartRectangle.Location, m_chartRectangle.Size);
            rClip.Inflate(2, 2);
            gc.SetClip(rClip);
            using (Pen p = new Pen(Color.Blue))
            {
                p.Width = 1;
                PointF point;
                float x1, y1, xn, yn;
                float xscale = m_chartRectangle.Width / (float)(m_XmaxValue - m_XminValue);
                float yscale = m_chartRectangle.Height / (float)(m_Y2maxValue - m_Y2minValue);
                float leftEdge;
                float rightEdge;
                foreach (SpecialTrack t in m_specialtracks)
                {
                    HatchBrush b = new HatchBrush(HatchStyle.LightUpwardDiagonal,t.Color,BackColor);
                    // Tracks with fewer than 2 samples draw nothing.
                    if (t.Samples() >= 2)
                    {
                        xn = 0;
                        int n = 0;
                        for (; n < t.Samples(); )
                        {
                            point = (PointF)t.Points[n];
                            x1 = point.X;
                            y1 = point.Y;
                            xn = x1 * xscale + m_chartRectangle.Left - (xscale * m_XminValue);
                            yn = m_chartRectangle.Bottom + (yscale * m_Y2minValue);
                            if (y1 == 1)
                            {
                                leftEdge = xn;
                                if (n < t.Samples() - 1)
                                {
                                    point = (PointF)t.Points[n + 1];
                                    x1 = point.X;
                                    y1 = point.Y;
                                    xn = x1 * xscale + m_chartRectangle.Left - (xscale * m_XminValue);
                                    yn = m_chartRectangle.Bottom + (yscale * m_Y2minValue);
                                    // n advances by 2 here because both edges of the band have
                                    // been consumed.
                                    n += 2;
                                    rightEdge = xn;
                                }
                                else
                                {
                                    rightEdge = m_chartRectangle.Right;
                                    n++;
                                }
                            }
                            else
                            {
                                rightEdge = xn;
                                n++;
                                y1 = point.Y;
                                xn = x1 * xscale + m_chartRectangle.Left - (xscale * m_XminValue);
                                yn = m_chartRectangle.Bottom + (yscale * m_Y2minValue);
                                leftEdge = m_chartRectangle.Left;
                            }
                            p.Color = t.Color;
                            // A band whose edges map to the same X is shown as a 2 px vertical
                            // line; reversed edges draw nothing.
                            if (leftEdge < rightEdge)
                            {
                                gc.FillRectangle(b, leftEdge, m_chartRectangle.Top, rightEdge - leftEdge, m_chartRectangle.Height);
                                gc.DrawRectangle(p, leftEdge, m_chartRectangle.Top, rightEdge - leftEdge, m_chartRectangle.Height);
                            }
                            else if (leftEdge == rightEdge)
                            {
                                p.Width = 2;
                                gc.DrawLine(p, leftEdge, m_chartRectangle.Top, rightEdge, m_chartRectangle.Bottom);
                                p.Width = 1;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Draws the dashed rubber band from the press point to the pointer, clipped to the plot
        /// rectangle.
        /// </summary>
        private void DrawZoom(Graphics gc)
        {
            gc.SetClip(m_chartRectangle);
            using (Pen p = new Pen(Color.Blue))
            {
                p.DashStyle = DashStyle.Dash;
                Rectangle rz = new Rectangle();
                rz.X = m_startzoom.X;
                rz.Y = m_startzoom.Y;
                rz.Width = m_actualzoom.X - m_startzoom.X;
                rz.Height = m_actualzoom.Y - m_startzoom.Y;
                gc.DrawRectangle(p, rz);
            }
            gc.ResetTransform();
        }

        /// <summary>
        /// Draws a dashed crosshair in the marker colour through the selected track's point at
        /// CurrentIndex, on that track's axis scale. Nothing is drawn without tracks, without a
        /// selection, when the selected track is hidden, or when a zero-width range makes a scale
        /// infinite.
        /// </summary>
        private void DrawCursor(Graphics gc)
        {
            if (m_tracks.Count == 0) return;
            if (SelectTrack == null) return;
            if (SelectTrack.Visible == false) return;
            Rectangle rClip = new Rectangle(m_chartRectangle.Location, m_chartRectangle.Size);
            rClip.Inflate(2, 2);
            gc.SetClip(rClip);
            gc.ResetTransform();
            using (Pen p = new Pen(SelectTrack.Color))
            {
                
                float xscale, yscale;
                if (SelectTrack.Axis == 0)
                {
                    xscale = m_chartRectangle.Width / (float)(m_XmaxValue - m_XminValue);
                    yscale = m_chartRectangle.Height / (float)(m_Y1maxValue - m_Y1minValue);
                }
                else
                {
                    xscale = m_chartRectangle.Width / (float)(m_XmaxValue - m_XminValue);
                    yscale = m_chartRectangle.Height / (float)(m_Y2maxValue - m_Y2minValue);
                }
                if (Single.IsInfinity(xscale) || Single.IsInfinity(yscale))
                    return;
                p.DashStyle = DashStyle.Solid;
                float xn, yn;
                float xr = CurrentX;
                float yr = CurrentY;
                if (SelectTrack.Axis == 0)
                {
                    xn = xr * xscale + m_chartRectangle.Left - (xscale * m_XminValue);
                    yn = -yr * yscale + m_chartRectangle.Bottom + (yscale * m_Y1minValue);
                }
                else
                {
                    xn = xr * xscale + m_chartRectangle.Left - (xscale * m_XminValue);
                    yn = -yr * yscale + m_chartRectangle.Bottom + (yscale * m_Y2minValue);
                }
                p.Color = m_markerColor;
                p.DashStyle = DashStyle.Dash;
                gc.DrawLine(p, xn, m_chartRectangle.Bottom, xn, m_chartRectangle.Top);
                gc.DrawLine(p, m_chartRectangle.Left, yn, m_chartRectangle.Right, yn);
            }
        }

        /// <summary>
        /// Returns the X extent of all visible tracks on both axes combined and a separate Y extent
        /// for each axis, built from each track's LimitMin and LimitMax values. An axis with no
        /// visible track reports 0..100. With no visible track at all, X stays at +∞..−∞.
        /// </summary>
        public void Limits(
                        out float x1,
                        out float x2,
                        out float y11,
                        out float y12,
                        out float y21,
                        out float y22
                        )
        {
            // Starting from the empty extent, +∞ for minimums and −∞ for maximums, lets the first
            // visible track set every bound.
            x1 = Single.PositiveInfinity;
            x2 = Single.NegativeInfinity;
            y11 = Single.PositiveInfinity;
            y12 = Single.NegativeInfinity;
            y21 = Single.PositiveInfinity;
            y22 = Single.NegativeInfinity;
            bool found = false;
            foreach (Track t in m_tracks)
            {
                if (t.Visible == true && t.Axis == 0)
                {
                    found = true;
                    if (t.LimitMinX < x1)
                        x1 = t.LimitMinX;
                    if (t.LimitMaxX > x2)
                        x2 = t.LimitMaxX;
                    if (t.LimitMinY < y11)
                        y11 = t.LimitMinY;
                    if (t.LimitMaxY > y12)
                        y12 = t.LimitMaxY;
                }
            }
            if (!found)
            {
                y11 = 0;
                y12 = 100;
            }
            found = false;
            foreach (Track t in m_tracks)
            {
                if (t.Visible == true && t.Axis == 1)
                {
                    found = true;
                    if (t.LimitMinX < x1)
                        x1 = t.LimitMinX;
                    if (t.LimitMaxX > x2)
                        x2 = t.LimitMaxX;
                    if (t.LimitMinY < y21)
                        y21 = t.LimitMinY;
                    if (t.LimitMaxY > y22)
                        y22 = t.LimitMaxY;
                }
            }
            if (!found)
            {
                y21 = 0;
                y22 = 100;
            }
        }

        /// <summary>
        /// Resets the view: X goes to the data extent from Limits and each zoomable Y axis to its
        /// fixed range. Both autoscale flags are then reassigned, and their setters set each Y
        /// range again, from data limits or fixed values, and rerun Calculate.
        /// </summary>
        public void Pan()
        {
            float x1, x2, y11, y12, y21, y22;
            Limits(out x1, out x2, out y11, out y12, out y21, out y22);
            // With no visible track, X becomes +∞..−∞, which Calculate treats as a reversed range
            // and so blocks drawing.
            m_XminValue = x1;
            m_XmaxValue = x2;
            if (Y1Zoomable)
            {
                m_Y1minValue = m_Y1FixedMinValue;
                m_Y1maxValue = m_Y1FixedMaxValue;
            }
            if (Y2Zoomable)
            {

                m_Y2minValue = m_Y2FixedMinValue;
                m_Y2maxValue = m_Y2FixedMaxValue;
            }
            Y1Autoscale = Y1Autoscale;
            Y2Autoscale = Y2Autoscale;
            this.Invalidate();
        }
        #endregion
        #region EventHandlers
        /// <summary>
        /// Inverts the plot mapping to get the pointer's data coordinates. With the plot at Left
        /// 40, 500 px wide over X 0..10, xscale is 50, so e.X = 240 gives X = 200 / 50 + 0 = 4.
        /// </summary>
        void Chart_MouseMove(object sender, MouseEventArgs e)
        {
            float xscale = m_chartRectangle.Width / (float)(m_XmaxValue - m_XminValue);
            float yscale = m_chartRectangle.Height / (float)(m_Y1maxValue - m_Y1minValue);
            float yscale2 = m_chartRectangle.Height / (float)(m_Y2maxValue - m_Y2minValue);
            X = (float)(1 / xscale) * (e.X - m_chartRectangle.Left) + m_XminValue;
            // A zero X range makes X infinite or NaN; the method then returns before updating Y1
            // and Y2, raising MoveOnChart or repainting.
            if (Single.IsInfinity(X) || Single.IsNaN(X)) return;
            Y1 = -(float)(1 / yscale) * (e.Y - m_chartRectangle.Bottom) + m_Y1minValue;
            Y2 = -(float)(1 / yscale2) * (e.Y - m_chartRectangle.Bottom) + m_Y2minValue;
            if (MoveOnChart != null && m_chartRectangle.Contains(e.X, e.Y))
                MoveOnChart.Invoke(new MoveOnChartArgs(new PointF(X, Y1), new PointF(X, Y2)));

            // A left drag moves the zoom corner, the right button cancels a drag in progress, and
            // any other button state makes the corner follow the pointer. Every move that gets
            // this far repaints the whole control.
            if (e.Button == MouseButtons.Left)
            {
                if (m_zooming)
                    m_actualzoom = new Point(e.X, e.Y);
            }
            else if (e.Button == MouseButtons.Right)
            {
                m_zooming = false;
            }
            else
            {
                m_actualzoom = new Point(e.X, e.Y);
            }
            this.Invalidate();
        }

        void Chart_MouseLeave(object sender, EventArgs e)
        {
        }

        void Chart_MouseDown(object sender, MouseEventArgs e)
        {

            if (e.Button == MouseButtons.Left)
            {
                if (m_zoomMode)
                {
                    // A press while a drag is already under way is ignored, so the anchor and
                    // saved ranges stay those of the first press.
                    if (m_zooming == false)
                    {
                        m_zooming = true;
                        m_startzoom = new Point(e.X, e.Y);
                        m_actualzoom = new Point(e.X, e.Y);
                        m_backupXMinValue = m_XminValue;
                        m_backupXMaxValue = m_XmaxValue;
                        m_backupY1MinValue = m_Y1minValue;
                        m_backupY1MaxValue = m_Y1maxValue;
                        m_backupY2MinValue = m_Y2minValue;
                        m_backupY2MaxValue = m_Y2maxValue;
                    }
                }
                else
                {
                    // Outside zoom mode, a left click inside the plot converts the pointer X to
                    // data units and moves the cursor through CurrentX, which picks the point at
                    // or after that X.
                    float xscale = m_chartRectangle.Width / (float)(m_XmaxValue - m_XminValue);
                    if (m_chartRectangle.Contains(e.X, e.Y))
                        CurrentX = (float)(1 / xscale) * (e.X - m_chartRectangle.Left) + m_XminValue;
                }
            }
            else if (e.Button == MouseButtons.Right && m_zoomMode && m_backupXMinValue < m_backupXMaxValue)
            {
                // A right click in zoom mode cancels any drag and restores the ranges saved at the
                // last press. The saved values are then set to what was restored, so repeated
                // right clicks return to the same view.
                m_zooming = false;
                m_XminValue = m_backupXMinValue;
                m_XmaxValue = m_backupXMaxValue;
                if (Y1Zoomable)
                {
                    m_Y1minValue = m_backupY1MinValue;
                    m_Y1maxValue = m_backupY1MaxValue;
                }
                if (Y2Zoomable)
                {
                    m_Y2minValue = m_backupY2MinValue;
                    m_Y2maxValue = m_backupY2MaxValue;
                }
                m_backupXMinValue = m_XminValue;
                m_backupXMaxValue = m_XmaxValue;
                m_backupY1MinValue = m_Y1minValue;
                m_backupY1MaxValue = m_Y1maxValue;
                m_backupY2MinValue = m_Y2minValue;
                m_backupY2MaxValue = m_Y2maxValue;
            }

        }

        /// <summary>
        /// Ends a zoom drag when any button is released and turns the two corner pixels into new
        /// ranges.
        /// </summary>
        void Chart_MouseUp(object sender, MouseEventArgs e)
        {
            if (m_zoomMode && m_zooming)
            {
                m_zooming = false;
                float xscale = m_chartRectangle.Width / (float)(m_XmaxValue - m_XminValue);
                float yscale = m_chartRectangle.Height / (float)(m_Y1maxValue - m_Y1minValue);
                float yscale2 = m_chartRectangle.Height / (float)(m_Y2maxValue - m_Y2minValue);
                int x1, x2, y1, y2;
                x1 = m_startzoom.X;
                y1 = m_startzoom.Y;
                x2 = m_actualzoom.X;
                y2 = m_actualzoom.Y;
                // The Y bounds take their corners crosswise because pixel y grows downward, so the
                // end corner's row gives the minimum. With Left 40, Bottom 340, a 500×300 plot, X
                // 0..10 and Y1 −100..100 (yscale 1.5), dragging from (140,100) to (240,250) gives
                // X 2..4 and Y1 −40..60.
                float xmin = (float)(1 / xscale) * (x1 - m_chartRectangle.Left) + m_XminValue;
                float xmax = (float)(1 / xscale) * (x2 - m_chartRectangle.Left) + m_XminValue;
                float y1min = -(float)(1 / yscale) * (y2 - m_chartRectangle.Bottom) + m_Y1minValue;
                float y1max = -(float)(1 / yscale) * (y1 - m_chartRectangle.Bottom) + m_Y1minValue;
                float y2min = -(float)(1 / yscale2) * (y2 - m_chartRectangle.Bottom) + m_Y2minValue;
                float y2max = -(float)(1 / yscale2) * (y1 - m_chartRectangle.Bottom) + m_Y2minValue;
                // Each range is applied only when max > min. A drag right and down zooms both
                // axes; a drag to the left keeps the X range, a drag upward keeps the Y ranges,
                // and a plain click changes nothing.
                if (xmax > xmin)
                {
                    m_XminValue = xmin;
                    m_XmaxValue = xmax;
                }
                if (Y1Zoomable)
                {
                    if (y1max > y1min)
                    {
                        m_Y1minValue = y1min;
                        m_Y1maxValue = y1max;
                    }
                }
                if (Y2Zoomable)
                {
                    if (y2max > y2min)
                    {
                        m_Y2minValue = y2min;
                        m_Y2maxValue = y2max;
                    }
                }
            }
        }
        #endregion
    }
}
