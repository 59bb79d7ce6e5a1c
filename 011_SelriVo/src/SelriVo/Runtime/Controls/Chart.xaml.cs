/*
 * Declares the Chart control's events, its public configuration properties and its private state.
 * Most exposed properties are plain stored values. Several setters also switch the visibility of
 * toolbar buttons and separators, based on compare mode, chart type and whether refresh commands
 * are shown. Some setters also call Update(true). The Play button's state depends on ChartType,
 * ShowRefreshCommand and HidePlayChart together, so the order in which callers set these three
 * decides whether Play ends up visible.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Shapes;
using System.Windows.Threading;
using System.Collections.ObjectModel;
using System.Windows.Printing;

namespace SelriVo.Runtime.Controls
{
    public partial class Chart : UserControl
    {
        #region Events
        public event EventHandler RefreshChart;
        public event EventHandler PlayChart;
        public event EventHandler StopChart;
        public event EventHandler DeleteChart;
        public event EventHandler ClearChart;
        #endregion

        #region Properties: Exposed
        public ObservableCollection<ChartSeries> Series { get; set; }
        public XType XTypeMode { get; set; }
        public DateTime StartDateTime { get; set; }
        public bool IsShowMarkers { get; set; }
        /// <summary>
        /// None of these four limits is checked against the others, so MinY can exceed MaxY.
        /// Setting them does not call Update.
        /// </summary>
        public double MaxY { get; set; }
        public double MinY { get; set; }
        public double MaxX { get; set; }
        public double MinX { get; set; }
        public double QuantumTime { get; set; }
        public string LabelFormatX { get; set; }
        public Color GridColor { get; set; }
        public Color LabelXColor { get; set; }
        public Color LabelYColor { get; set; }
        public double GridSpacingX { get; set; }
        public double GridSpacingY { get; set; }
        public DoubleCollection GridDashX { get; set; }
        public DoubleCollection GridDashY { get; set; }
        /// <summary>
        /// Compare mode keeps only the clear-chart button from this group and hides export,
        /// refresh, play, stop, table switch and two separators.
        /// </summary>
        internal bool CompareMode
        {
            get
            {
                return m_compare;
            }
            set
            {
                m_compare = value;

                if (m_compare)
                {
                    brdExport.Visibility = Visibility.Collapsed;
                    rectSep3.Visibility = Visibility.Collapsed;
                    brdRefresh.Visibility = Visibility.Collapsed;
                    brdPlay.Visibility = Visibility.Collapsed;
                    brdStop.Visibility = Visibility.Collapsed;
                    brdChangeToTable.Visibility = Visibility.Collapsed;
                    rectSep5.Visibility = Visibility.Collapsed;
                    brdClearChart.Visibility = Visibility.Visible;
                }
                else
                {
                    brdExport.Visibility = Visibility.Visible;
                    rectSep3.Visibility = Visibility.Visible;
                    brdRefresh.Visibility = Visibility.Visible;
                    brdPlay.Visibility = Visibility.Collapsed;
                    brdStop.Visibility = Visibility.Collapsed;
                    brdChangeToTable.Visibility = Visibility.Visible;
                    rectSep5.Visibility = Visibility.Visible;
                    brdClearChart.Visibility = Visibility.Collapsed;
                }
            }
        }
        /// <summary>
        /// Every assignment redraws through Update(true), even when the value is unchanged.
        /// </summary>
        public bool TileBars
        {
            get { return m_tilebars; }
            set { m_tilebars = value; Update(true); }
        }
        public ChartTypes ChartType
        {
            get
            {
                return m_ChartType;
            }
            // The setter reads m_showRefreshCommand as it stands now, so Play's visibility depends
            // on ShowRefreshCommand having been set first. ShowRefreshCommand's own setter shows
            // Play without checking the chart type.
            set
            {
                m_ChartType = value;

                // Bar charts hide both cursor buttons, the marker button and Play. Any other type
                // shows the cursors and the marker again.
                if (m_ChartType == ChartTypes.Bar)
                {
                    brdCursor1.Visibility = Visibility.Collapsed;
                    brdCursor2.Visibility = Visibility.Collapsed;
                    brdPlay.Visibility = Visibility.Collapsed;
                    brdMarker.Visibility = Visibility.Collapsed;
                }
                else
                {
                    brdCursor1.Visibility = Visibility.Visible;
                    brdCursor2.Visibility = Visibility.Visible;
                    brdMarker.Visibility = Visibility.Visible;

                    if (m_showRefreshCommand)
                        brdPlay.Visibility = Visibility.Visible;
                    else
                        brdPlay.Visibility = Visibility.Collapsed;
                }

                // Redraws after the toolbar update, whichever chart type was chosen.
                Update(true);
            }
        }
        /// <summary>
        /// The getter returns only brdTitle1's brush. The setter gives one brush to both title
        /// borders and both command stacks.
        /// </summary>
        public System.Windows.Media.Brush BackgroundTitleColor
        {
            get { return brdTitle1.Background; }
            set
            {
                brdTitle1.Background = brdTitle2.Background =
                stkCommandsTable.Background = stkCommands.Background = value;
            }
        }
        public System.Windows.Media.Brush ForegroundTitleColor
        {
            get { return lblTitle1.Foreground; }
            set { lblTitle1.Foreground = lblTitle2.Foreground = value; }
        }
        public double TitleFontSize
        {
            get { return lblTitle1.FontSize; }
            set { lblTitle1.FontSize = lblTitle2.FontSize = value; }
        }
        /// <summary>
        /// The getter reads brdPan.Width, which is not the value last assigned if brdPan is resized
        /// by the loops below.
        /// </summary>
        public double CommandIconsSize
        {
            get { return brdPan.Width; }
            set
            {
                // Each child is cast to FrameworkElement, so both stacks may hold only
                // FrameworkElements. A bare ImageButton becomes a value-by-value square. A Border
                // wrapping an ImageButton gets value + 2 around a value-sized button. Any other
                // Rectangle, such as a separator, gets height value - 2. For value 24 this gives
                // 24, 26 with a 24 button, and 22.
                foreach (FrameworkElement _objx in stkCommands.Children)
                {
                    if (_objx is ImageButton)
                    {
                        ((_objx as ImageButton)).Height = (_objx as ImageButton).Width = value;
                    }
                    if (_objx is Border && (_objx as Border).Child is ImageButton)
                    {
                        (_objx as Border).Height = (_objx as Border).Width = value + 2;
                        ((_objx as Border).Child as ImageButton).Height = ((_objx as Border).Child as ImageButton).Width = value;
                    }
                    else if (_objx is Rectangle)
                    {
                        (_objx as Rectangle).Height = value - 2;
                    }
                }

                // Applies the same sizing to the table-mode command stack so both toolbars match.
                foreach (FrameworkElement _objx in stkCommandsTable.Children)
                {
                    if (_objx is ImageButton)
                    {
                        ((_objx as ImageButton)).Height = (_objx as ImageButton).Width = value;
                    }
                    if (_objx is Border && (_objx as Border).Child is ImageButton)
                    {
                        (_objx as Border).Height = (_objx as Border).Width = value + 2;
                        ((_objx as Border).Child as ImageButton).Height = ((_objx as Border).Child as ImageButton).Width = value;
                    }
                    else if (_objx is Rectangle)
                    {
                        (_objx as Rectangle).Height = value - 2;
                    }
                }

                // Fill strip is value + 4, which is two more than the bordered buttons. For value
                // 24 it is 28. A value below 2 makes the separator height negative, which WPF
                // rejects.
                rctFillCommands.Height = value + 4;
            }
        }
        /// <summary>
        /// The size is kept in m_LabelFontSize and copied onto both axis labels, then Update(true)
        /// redraws.
        /// </summary>
        public double LabelFontSize
        {
            get { return m_LabelFontSize; }
            set
            {
                m_LabelFontSize = value;
                lblAxisX.FontSize = value;
                lblAxisY.FontSize = value;
                Update(true);
            }
        }
        /// <summary>
        /// The state lives only in grdLegends' visibility, so a Hidden grid reads as false.
        /// </summary>
        public bool ShowTrackLegends
        {
            get { return grdLegends.Visibility == Visibility.Visible; }
            set
            {
                if (value) grdLegends.Visibility = Visibility.Visible;
                else grdLegends.Visibility = Visibility.Collapsed;
            }
        }
        public bool ShowPrintButton
        {
            get { return brdPrint.Visibility == Visibility.Visible; }
            set
            {
                if (value) brdPrint.Visibility = Visibility.Visible;
                else brdPrint.Visibility = Visibility.Collapsed;
            }
        }
        /// <summary>
        /// The getter checks only scrH, and the setter keeps scrH and scrV in step. Changing it
        /// redraws because the scroll bars change the available space.
        /// </summary>
        public bool ShowScrollBars
        {
            get { return scrH.Visibility == Visibility.Visible; }
            set
            {
                if (value)
                {
                    scrH.Visibility = Visibility.Visible;
                    scrV.Visibility = Visibility.Visible;
                }
                else
                {
                    scrH.Visibility = Visibility.Collapsed;
                    scrV.Visibility = Visibility.Collapsed;
                }
                Update(true);
            }
        }
        /// <summary>
        /// Only stored here. Assigning it has no immediate visual effect.
        /// </summary>
        public bool EnableZoom
        {
            get { return m_EnableZoom; }
            set { m_EnableZoom = value; }
        }
        public bool ShowCursorsLabels
        {
            get { return grdCursors.Visibility == Visibility.Visible; }
            set
            {
                if (value) grdCursors.Visibility = Visibility.Visible;
                else grdCursors.Visibility = Visibility.Collapsed;
            }
        }
        /// <summary>
        /// Stored without touching any control.
        /// </summary>
        public bool DisableCommands
        {
            get { return m_DisableCommands; }
            set
            {
                m_DisableCommands = value;
            }
        }
        /// <summary>
        /// Stores the flag and then runs HideCommands or ShowCommands, so every assignment
        /// reapplies the toolbar state.
        /// </summary>
        public bool ShowChartCommands
        {
            get { return m_showChartCommands; }
            set
            {
                m_showChartCommands = value;

                if (!value) HideCommands();
                else ShowCommands();
            }
        }
        /// <summary>
        /// Both title labels always show the same text as m_title.
        /// </summary>
        public string Title
        {
            get { return m_title; }
            set
            {
                m_title = value;
                lblTitle1.Text = value;
                lblTitle2.Text = value;
            }
        }
        /// <summary>
        /// True shows both refresh buttons and two separators, shows Play and collapses Stop. False
        /// collapses all six elements.
        /// </summary>
        public bool ShowRefreshCommand
        {
            get { return m_showRefreshCommand; }
            set
            {
                m_showRefreshCommand = value;
                if (value)
                {
                    brdRefresh.Visibility = Visibility.Visible;
                    brdRefresh2.Visibility = Visibility.Visible;

                    rectSep3.Visibility = Visibility.Visible;
                    rectSep4.Visibility = Visibility.Visible;

                    brdPlay.Visibility = Visibility.Visible;
                    brdStop.Visibility = Visibility.Collapsed;
                }
                else
                {
                    rectSep3.Visibility = Visibility.Collapsed;
                    rectSep4.Visibility = Visibility.Collapsed;

                    brdPlay.Visibility = Visibility.Collapsed;
                    brdStop.Visibility = Visibility.Collapsed;
                    brdRefresh2.Visibility = Visibility.Collapsed;
                    brdRefresh.Visibility = Visibility.Collapsed;
                }
            }
        }
        /// <summary>
        /// The getter is true whenever Play is collapsed for any reason, not only through this
        /// property.
        /// </summary>
        public bool HidePlayChart
        {
            get { return brdPlay.Visibility == Visibility.Collapsed; }
            set
            {
                // Bar charts always collapse Play and ignore the requested value.
                if (ChartType == ChartTypes.Bar)
                {
                    brdPlay.Visibility = Visibility.Collapsed;
                    return;
                }

                // With ShowRefreshCommand false, assigning false still leaves Play collapsed. The
                // getter then keeps returning true.
                if (value) brdPlay.Visibility = Visibility.Collapsed;
                else
                    if (m_showRefreshCommand)
                        brdPlay.Visibility = Visibility.Visible;
                    else
                        brdPlay.Visibility = Visibility.Collapsed;
            }
        }
        #endregion

        #region Private Properties
        /// <summary>
        /// Holds the table rows for the table view.
        /// </summary>
        private ObservableCollection<TableRow> rows;
        private const double SELECTION_RATIO = 2;
        private const double MOUSEMOVE_RATIO = 2.5;
        private const double THUMB_MAXLEN = 10;
        /// <summary>
        /// Kept as a field so the same message box instance can be reused.
        /// </summary>
        private MessageBox m_MessageBox;

        /// <summary>
        /// Public fields rather than properties, so assigning them runs no code and does not
        /// redraw.
        /// </summary>
        public TimeSpan BarTWidth;
        public XBarTypes XBarType;
        private ChartTypes m_ChartType;
        /// <summary>
        /// m_zooming and the zoom rectangle fields describe a drag in progress. The start point is
        /// the mouse position where the drag began.
        /// </summary>
        private bool m_zooming;
        private bool m_EnableZoom;


        private bool m_showRefreshCommand;
        private bool m_showChartCommands;

        //Zoom Rectangle
        private Rectangle m_zoomingrectangle;
        private Point m_startzoomingpoint;

        //Threading
        private DispatcherTimer m_tmr;

        //labels size
        private double m_LabelFontSize;

        /// <summary>
        /// Size values kept as fields so they can be compared between layout passes.
        /// </summary>
        private Size m_avalilablesize;
        private Size m_originalsize;

        /// <summary>
        /// These flags are plain booleans with no setter logic.
        /// </summary>
        private bool SetCursor1;
        private bool SetCursor2;

        private bool m_DisableCommands;

        #region ChartSpaceDimensions
        /// <summary>
        /// Limits of the chart space, kept apart from the exposed MinX, MaxX, MinY and MaxY.
        /// </summary>
        private double m_minChartX; 
        private double m_maxChartX;
        private double m_minChartY; 
        private double m_maxChartY;
        private double m_windowX;
        private double m_windowY;
        #endregion

        #region FirstCursor
        private Line m_cursorLine1;
        private Line m_cursorLine2;

        /// <summary>
        /// Each cursor has its own line, ChartPoint and marker ellipse, paired by the suffixes 1
        /// and 2.
        /// </summary>
        private ChartPoint m_cursorpoint1;
        private ChartPoint m_cursorpoint2;

        private Ellipse m_cursormarker1;
        private Ellipse m_cursormarker2;
        #endregion

        #region SecondCursor
        /// <summary>
        /// One general selected series plus one per cursor, so the two cursors can track different
        /// series.
        /// </summary>
        private ChartSeries m_selectedseries;
        private ChartSeries m_selectedseries1; //Cursor1
        private ChartSeries m_selectedseries2; //Cursor 2
        #endregion

        #region Title
        /// <summary>
        /// Backing field for Title, read back by the getter rather than taken from the labels.
        /// </summary>
        private string m_title;
        #endregion

        /// <summary>
        /// Starts false.
        /// </summary>
        private bool avoidRedraw = false;
        #region Print
        /// <summary>
        /// The two visibilities, the grid and the sizes are kept as fields during printing.
        /// </summary>
        private Visibility m_printVisibility1;
        private Visibility m_printVisibility2;
        private Grid m_printgrid;
        private double m_printwidth;
        private double m_printheight;
        #endregion

        #region Table properties
        /// <summary>
        /// Plain internal field, so setting it does not switch any view by itself.
        /// </summary>
        internal bool IsTableMode = false;
        #endregion

        /// <summary>
        /// Backing field for CompareMode. Writing it directly skips the toolbar changes.
        /// </summary>
        private bool m_compare;
        private double m_barwidth;
        /// <summary>
        /// Backing field for TileBars. Writing it directly skips the redraw.
        /// </summary>
        private bool m_tilebars;

        #endregion
    }
}
