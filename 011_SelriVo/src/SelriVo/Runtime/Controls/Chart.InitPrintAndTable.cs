/*
 * Sets up the Chart control's defaults and handles printing, stepping the cursors with arrow keys,
 * and switching between the plotted chart and a table of its series values. Init fills in axis
 * limits, grid styling, the scroll and zoom bars, a 250 ms dispatcher timer and two dashed cursor
 * lines with ellipse markers, then attaches the size, key and mouse handlers; in design mode it
 * stops right after creating the two collections. For printing, PrintPage moves grdChart out of
 * grdLayout into a temporary grid sized to the printable area, and EndPrint puts it back at index
 * 0 and restores its size and the saved visibilities. The table view is built at most once while
 * ItemsSource stays set: CreateTable makes the DataGrid columns and the legend check boxes, then
 * calls AddTableRow once for each point of the first series. The check-box handlers keep the
 * number of visible series between one and MaxTracks.
 */
#undef DEBUG

using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Printing;
using System.Windows.Shapes;


using System.ComponentModel;
using System.Reflection;
using System.Windows.Data;
using System.Windows.Threading;

using SelriVo.Runtime;

namespace SelriVo.Runtime.Controls
{
    public partial class Chart : UserControl
    {

        /// <summary>
        /// Initialize the chart
        /// </summary>
        private void Init()
        {
            // Any exception thrown during setup is caught and discarded by the empty catch, so the
            // steps after the failing one are skipped without any notice.
            try
            {
                // Both collections are created before the design-mode return, so they exist even
                // when the rest of setup is skipped.
                rows = new ObservableCollection<TableRow>();
                Series = new ObservableCollection<ChartSeries>();
                if (System.ComponentModel.DesignerProperties.GetIsInDesignMode(this))
                    return;

                m_showChartCommands = true;
                brdPlay.Visibility = Visibility.Collapsed;
                brdChart.Visibility = Visibility.Collapsed;
                m_EnableZoom = true;

                // MaxTracks caps how many series may be visible at once; chkSL_Checked compares
                // against it.
                MaxTracks = 4;

                // The default range is X from 0 to 100 and Y from -20 to 100; these values are
                // copied into the m_min/m_max chart limits further down.
                MaxY = 100;
                MinY = -20;
                MaxX = 100;
                MinX = 0;


                TileBars = true;
                grdChart.Visibility = Visibility.Visible;
                grdTable.Visibility = Visibility.Collapsed;

                this.KeyDown += new KeyEventHandler(Chart_KeyDown);
                this.MinWidth = 200;
                this.MinHeight = 200;

                m_MessageBox = new MessageBox();
                // This test reads ChartType before the last statement of Init sets it to Line, so
                // the play button's visibility comes from the value ChartType held earlier.
                if (ChartType == ChartTypes.Bar)
                    brdPlay.Visibility = Visibility.Collapsed;
                else
                    brdPlay.Visibility = m_showRefreshCommand ? Visibility.Visible : Visibility.Collapsed;


                if (m_showRefreshCommand)
                    brdRefresh.Visibility = brdRefresh2.Visibility = Visibility.Visible;

                brdStop.Visibility = Visibility.Collapsed;
                // QuantumTime converts X units to milliseconds in AddTableRow: at 0.25, a point at
                // X = 400 is stamped StartDateTime plus 100 ms.
                QuantumTime = 0.25;


                //Dimension the input limits
                m_minChartX = MinX;
                m_maxChartX = MaxX;
                m_minChartY = MinY;
                m_maxChartY = MaxY;

                // Both grid spacings reuse THUMB_MAXLEN, the same constant that sizes the cursor
                // marker ellipses.
                GridSpacingX = THUMB_MAXLEN;
                GridSpacingY = THUMB_MAXLEN;

                LabelFormatX = "0.0";
                LabelFontSize = 12;
                LabelXColor = Colors.Black;
                LabelYColor = Colors.Black;
                GridColor = Color.FromArgb(255, 192, 192, 192);

                GridDashX = new DoubleCollection();
                GridDashX.Add(2);
                GridDashX.Add(2);

                GridDashY = new DoubleCollection();
                GridDashY.Add(2);
                GridDashY.Add(2);

                //The below routine will refit the chart to the control automatically
                this.SizeChanged += new SizeChangedEventHandler(Chart_SizeChanged);

                // Scroll and zoom from both bars go to this control's handlers; each bar starts
                // with the range 0 to 200 and a span of 0.
                scrH.Scroll += new ScrollZoomBarH.ScrollDelegate(scrH_Scroll);
                scrH.Zoom += new ScrollZoomBarH.ZoomDelegate(scrH_Zoom);
                scrH.SliceSpan = true;
                scrV.Scroll += new ScrollZoomBarV.ScrollDelegate(scrV_Scroll);
                scrV.Zoom += new ScrollZoomBarV.ZoomDelegate(scrV_Zoom);
                scrV.SliceSpan = true;

                scrH.Minimum = 0;
                scrH.Maximum = 200;
                scrH.Span = 0;
                scrV.Minimum = 0;
                scrV.Maximum = 200;
                scrV.Span = 0;

                // X values are read as time offsets from StartDateTime, which is set to the moment
                // Init runs.
                XTypeMode = XType.DateTime;
                StartDateTime = DateTime.Now;

                // Init creates the timer and attaches its Tick handler but does not start it.
                m_tmr = new System.Windows.Threading.DispatcherTimer();
                m_tmr.Interval = TimeSpan.FromMilliseconds(250);
                m_tmr.Tick += new EventHandler(m_tmr_Tick);


                //Create the X line cursor
                m_cursorLine1 = new Line();
                m_cursorLine1.StrokeThickness = 1;
                m_cursorLine1.Cursor = Cursors.Hand;

                m_cursorLine1.Stroke = new SolidColorBrush(Colors.Red);
                m_cursorLine1.Visibility = Visibility.Collapsed;

                //Create the Y line cursor
                m_cursorLine2 = new Line();
                m_cursorLine2.Cursor = Cursors.Hand;
                m_cursorLine2.StrokeThickness = 1;
                m_cursorLine2.Stroke = new SolidColorBrush(Colors.Blue);
                m_cursorLine2.Visibility = Visibility.Collapsed;

                ShowPrintButton = false;

                ToolTipService.SetToolTip(brdPan, Strings.TOOLTIP_CHART_PAN);
                ToolTipService.SetToolTip(brdCursor1, Strings.TOOLTIP_CHART_CURSOR1);
                ToolTipService.SetToolTip(brdCursor2, Strings.TOOLTIP_CHART_CURSOR2);
                ToolTipService.SetToolTip(brdRefresh, Strings.TOOLTIP_CHART_REFRESH);
                ToolTipService.SetToolTip(brdRefresh2, Strings.TOOLTIP_CHART_REFRESH);
                ToolTipService.SetToolTip(brdPrint, Strings.TOOLTIP_CHART_PRINT);
                ToolTipService.SetToolTip(brdExport, Strings.TOOLTIP_CHART_EXPORT);
                ToolTipService.SetToolTip(brdExport2, Strings.TOOLTIP_CHART_EXPORT);
                ToolTipService.SetToolTip(brdMarker, Strings.TOOLTIP_CHART_MARKER);
                ToolTipService.SetToolTip(brdClearChart, Strings.TOOLTIP_CHART_CLEAR);
                ToolTipService.SetToolTip(brdPlay, Strings.TOOLTIP_CHART_PLAY);
                ToolTipService.SetToolTip(brdStop, Strings.TOOLTIP_CHART_STOP);
                ToolTipService.SetToolTip(brdChangeToChart, Strings.TOOLTIP_CHART_CHANGETOCHART);
                ToolTipService.SetToolTip(brdChangeToTable, Strings.TOOLTIP_CHART_CHANGETOTABLE);

                lblTracksShown.Text = Strings.STRING_TRACKSSHOWN;

                // Each marker is a THUMB_MAXLEN-sized, semi-transparent white circle; with
                // IsHitTestVisible false, clicks pass through it to the elements beneath.
                m_cursormarker1 = new Ellipse();
                m_cursormarker1.Width = THUMB_MAXLEN;
                m_cursormarker1.Height = THUMB_MAXLEN;
                m_cursormarker1.StrokeThickness = 1;
                m_cursormarker1.Stroke = new SolidColorBrush(Colors.Gray);
                m_cursormarker1.Fill = new SolidColorBrush(Color.FromArgb(0x90, 0xff, 0xff, 0xff));
                m_cursormarker1.Cursor = Cursors.Hand;
                m_cursormarker1.RenderTransform = null;
                m_cursormarker1.IsHitTestVisible = false;
                m_cursormarker1.Visibility = Visibility.Collapsed;

                m_cursormarker2 = new Ellipse();
                m_cursormarker2.Width = THUMB_MAXLEN;
                m_cursormarker2.Height = THUMB_MAXLEN;
                m_cursormarker2.StrokeThickness = 1;
                m_cursormarker2.Stroke = new SolidColorBrush(Colors.Gray);
                m_cursormarker2.Fill = new SolidColorBrush(Color.FromArgb(0x90, 0xff, 0xff, 0xff));
                m_cursormarker2.Cursor = Cursors.Hand;
                m_cursormarker2.RenderTransform = null;
                m_cursormarker2.IsHitTestVisible = false;

                m_cursormarker2.Visibility = Visibility.Collapsed;

                // The order of insertion sets the drawing order on cvsCursors, so the markers are
                // drawn above both lines.
                cvsCursors.Children.Add(m_cursorLine1);
                cvsCursors.Children.Add(m_cursorLine2);
                cvsCursors.Children.Add(m_cursormarker1);
                cvsCursors.Children.Add(m_cursormarker2);

                m_cursorLine1.StrokeDashArray = new DoubleCollection();
                m_cursorLine1.StrokeDashArray.Add(2);
                m_cursorLine1.StrokeDashArray.Add(2);
                m_cursorLine2.StrokeDashArray = new DoubleCollection();
                m_cursorLine2.StrokeDashArray.Add(2);
                m_cursorLine2.StrokeDashArray.Add(2);
                cvsCursors.IsHitTestVisible = true;
                // Press, release and move events are raised by cvsChart, even though two of the
                // handlers carry cvsCursors names.
                cvsChart.MouseLeftButtonDown += new MouseButtonEventHandler(cvsCursors_MouseLeftButtonDown);
                cvsChart.MouseLeftButtonUp += new MouseButtonEventHandler(cvsChart_MouseLeftButtonUp);
                cvsChart.MouseMove += new MouseEventHandler(cvsCursors_MouseMove);

                cvsBadChart.Background = null;
                cvsBadChart.IsHitTestVisible = true;

                HideCursors();
                ChartType = ChartTypes.Line;
            }
            catch
            {
            }
        }

        /// <summary>
        /// An arrow key moves the active cursor by one X unit, then LookValue re-reads its Y from
        /// that cursor's selected series and the chart is redrawn. Cursor 1 wins when both
        /// SetCursor flags hold. Any other key with an active cursor still repeats the lookup and
        /// redraw, and with no active cursor the event is marked unhandled.
        /// </summary>
        void Chart_KeyDown(object sender, KeyEventArgs e)
        {
            if (SetCursor1 && m_cursorpoint1 != null && m_selectedseries1 != null)
            {
                if (e.Key == Key.Left)
                {// cursore -
                    m_cursorpoint1.X -= 1;
                }
                if (e.Key == Key.Right)
                {// +
                    m_cursorpoint1.X += 1;
                }
                m_cursorpoint1.Y = LookValue(m_selectedseries1, m_cursorpoint1.X);
                Redraw();
            }
            else if (SetCursor2 && m_cursorpoint2 != null && m_selectedseries2 != null)
            {
                if (e.Key == Key.Left)
                {// cursore -
                    m_cursorpoint2.X -= 1;
                }
                if (e.Key == Key.Right)
                {// +
                    m_cursorpoint2.X += 1;
                }

                m_cursorpoint2.Y = LookValue(m_selectedseries2, m_cursorpoint2.X);
                Redraw();

            }
            else
                e.Handled = false;


        }

        /// <summary>
        /// The saved states are restored in EndPrint: m_printVisibility1 comes from scrH and is
        /// later applied to both scroll bars, and m_printVisibility2 comes from the command stack.
        /// The bars and command stacks are collapsed so they stay out of the printed page.
        /// </summary>
        private void btnPrint_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {

            //Print 
            m_printVisibility2 = stkCommands.Visibility;
            m_printVisibility1 = scrH.Visibility;

            scrH.Visibility = Visibility.Collapsed;
            scrV.Visibility = Visibility.Collapsed;
            stkCommands.Visibility = Visibility.Collapsed;
            stkCommandsTable.Visibility = Visibility.Collapsed;

            stkCommands.UpdateLayout();

            PrintDocument pd = new PrintDocument();
            pd.PrintPage += new EventHandler<PrintPageEventArgs>(printer_PrintPage);

            pd.BeginPrint += new EventHandler<BeginPrintEventArgs>(printer_BeginPrint);
            pd.EndPrint += new EventHandler<EndPrintEventArgs>(printer_EndPrint);

            // ForceVector requests vector printing, and the false argument makes Print show the
            // printer dialog instead of using the default printer.
            PrinterFallbackSettings PFS = new PrinterFallbackSettings();
            PFS.ForceVector = true;

            pd.Print(this.Title, PFS, false);

        }
        private void printer_BeginPrint(object sender, BeginPrintEventArgs e)
        {


        }

        /// <summary>
        /// Only one page is printed. An element can have only one parent, so grdChart is removed
        /// from grdLayout before it is added to m_printgrid; its width and height are saved first
        /// so that EndPrint can restore them.
        /// </summary>
        private void printer_PrintPage(object sender, PrintPageEventArgs e)
        {
            e.HasMorePages = false;
            m_printgrid = new Grid();
            m_printgrid.Margin = new Thickness(0);
            m_printwidth = grdChart.Width;
            m_printheight = grdChart.Height;
            grdLayout.Children.Remove(grdChart);
            m_printgrid.Children.Add(grdChart);
            m_printgrid.Width = e.PrintableArea.Width;
            m_printgrid.Height = e.PrintableArea.Height;
            // The 30-unit margin keeps the chart away from the page edges, and stretching lets it
            // fill the rest of the printable area.
            grdChart.Margin = new Thickness(30);
            grdChart.HorizontalAlignment = HorizontalAlignment.Stretch;
            grdChart.VerticalAlignment = VerticalAlignment.Stretch;
            // Set the PageVisual to the grid so that it will be displayed on the Print Page.
            e.PageVisual = m_printgrid;

            // Layout is forced and Chart_SizeChanged is called with null event arguments, so the
            // chart refits to the page size before it is captured.
            m_printgrid.UpdateLayout();
            Chart_SizeChanged(this, null);
            stkCommands.Visibility = Visibility.Collapsed;
            stkCommandsTable.Visibility = Visibility.Collapsed;
            stkCommands.UpdateLayout();
        }

        /// <summary>
        /// Reverses PrintPage: it restores the saved visibilities, clears m_printgrid so that
        /// grdChart has no parent, resets the margin and size, and reinserts grdChart at index 0 of
        /// grdLayout before refitting. The table command stack stays collapsed whatever its earlier
        /// state was, and m_printgrid must already have been created by PrintPage.
        /// </summary>
        void printer_EndPrint(object sender, EndPrintEventArgs e)
        {
            scrH.Visibility = m_printVisibility1;
            scrV.Visibility = m_printVisibility1;
            stkCommands.Visibility = m_printVisibility2;
            stkCommandsTable.Visibility = Visibility.Collapsed;
            m_printgrid.Children.Clear();
            grdChart.Margin = new Thickness(0);
            grdChart.Width = m_printwidth;
            grdChart.Height = m_printheight;
            grdLayout.Children.Insert(0, grdChart);

            Chart_SizeChanged(this, null);
        }

        private void btnChangeToChart_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            if (m_DisableCommands)
                return;

            IsTableMode = false;
            HideCursors();

            // m_selectedseries becomes the first series that is not hidden; if every series is
            // hidden, it keeps its previous value.
            foreach (ChartSeries sr in Series)
            {
                if (sr.Hidden)
                    continue;
                m_selectedseries = sr;
                break;
            }
            grdChart.Visibility = Visibility.Visible;
            grdTable.Visibility = Visibility.Collapsed;

            Update(true);
            DrawLegends();
        }

        private void btnChangeToTable_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            if (m_DisableCommands)
                return;

            IsTableMode = true;
            grdChart.Visibility = Visibility.Collapsed;
            grdTable.Visibility = Visibility.Visible;

            // CreateTable is queued on the dispatcher, so it runs after this handler returns
            // rather than inline.
            this.Dispatcher.BeginInvoke(delegate()
            {
                CreateTable();
                
            });

            
        }


        /// <summary>
        /// A non-null ItemsSource means the table already exists, and nothing in this method clears
        /// it, so it builds the table only once. Series[0] sets the row count, which requires at
        /// least one series, and every other series needs at least that many points for AddTableRow
        /// to index.
        /// </summary>
        private void CreateTable()
        {
            if (datagrid.ItemsSource != null)
                return;

            this.Cursor = Cursors.Wait;
            int pcount = Series[0].Points.Count;
            datagrid.Columns.Clear();

            rows = new ObservableCollection<TableRow>();

            double size = 11;


            // columns
            DataGridTextColumn gridNum = new DataGridTextColumn();
            DataGridTextColumn gridTime = new DataGridTextColumn();
            gridNum.Binding = new Binding("Sample");
            gridNum.Header = "N";
            gridNum.FontSize = size;
            datagrid.Columns.Add(gridNum);

            gridTime.Binding = new Binding("Timestamp");
            gridTime.Header = "Data e Ora";
            gridTime.FontSize = size;
            datagrid.Columns.Add(gridTime);

           
            stkTracksChecked.Children.Clear();

            // colnum is the 1-based series position, not the grid column index. It also advances
            // for series with HideTable set, so bindings line up with AddTableRow's j: for series
            // A, B with HideTable, and C, the columns bind col1 and col3.
            int colnum = 1;
            

            foreach (ChartSeries ser in Series)
            {
                if (ser.HideTable)
                {
                    colnum++;
                    continue;
                }
                var grid = new DataGridTextColumn();
                if (!ser.DigitalMode)
                    grid.Header = ser.Name + " (" + ser.UMY + ")";
                else
                    grid.Header = ser.Name;
                grid.FontSize = size;
                grid.Binding = new Binding("col" + colnum.ToString());
               
                datagrid.Columns.Add(grid);


                //Aggiunta dei legend
                StackPanel stk = new StackPanel();
                stk.Orientation = Orientation.Horizontal;
                stk.Margin = new Thickness(5, 8, 0, 0);
                Rectangle r = new Rectangle();
                r.Width = r.Height = 15;
                r.Stroke = new SolidColorBrush(Colors.Black);
                r.Fill = new SolidColorBrush(ser.SeriesColor);

               
                CheckBox chk = new CheckBox();
                chk.Margin = new Thickness(8, 0, 0, 0); 
                chk.VerticalAlignment = VerticalAlignment.Center;
                // IsChecked is set before the handlers are attached, so the initial state does not
                // run them.
                chk.IsChecked = ser.Hidden == false;
                
                // Tag holds the 0-based series index (colnum - 1) as a string, which the check-box
                // handlers parse back to index Series.
                chk.Tag = (colnum - 1).ToString();
                chk.Checked +=new RoutedEventHandler(chkSL_Checked);
                chk.Unchecked +=new RoutedEventHandler(chkSL_Unchecked);
                

                TextBlock tb = new TextBlock();
                tb.Text = ser.Name;
                tb.VerticalAlignment = VerticalAlignment.Center;
                tb.MaxWidth = 180;
                tb.TextTrimming = TextTrimming.WordEllipsis;
                tb.TextWrapping = TextWrapping.NoWrap;
                tb.FontSize = 9;

                stk.Children.Add(r);
                stk.Children.Add(chk);
                stk.Children.Add(tb);

                stkTracksChecked.Children.Add(stk);
                colnum++;
            }


            //Fill table
            for (int i = 0; i < pcount; i++)
                AddTableRow(i);

            

            datagrid.ItemsSource = null;
            datagrid.ItemsSource = rows;

            this.Cursor = Cursors.Arrow;
            
        }

        /// <summary>
        /// Add table row.
        /// </summary>
        /// <param name="i">Point index to extract in series</param>
        public void AddTableRow(int i)
        {
            // Each cell is written by reflection to the TableRow property named col plus the
            // series position, so TableRow needs a colN property for every position; GetProperty
            // returns null for a missing name and the SetValue call then throws.
            Type type = typeof(TableRow);
            // column header are col1, col2, etc.
            string col;
            TableRow tb = new TableRow();
            tb.Sample = i + 1;
            // The time comes from the first series' X: with StartDateTime at 10:00:00, X = 8 and
            // QuantumTime 0.25, the result is 2 ms later. ToLongTimeString drops the milliseconds,
            // so it still shows 10:00:00.
            DateTime d = this.StartDateTime.AddMilliseconds((Series[0].Points[i].X) * this.QuantumTime);
            tb.Timestamp = d.ToShortDateString() + " " + d.ToLongTimeString();
            for (int j = 1; j <= Series.Count; j++)
            {
                if (Series[j - 1].HideTable)
                    continue;

                // Good analog values use the series' FormatY (with "0.0", a Y of 3.14 shows 3.1),
                // and good digital values show ON for any nonzero Y. Otherwise the status picks
                // FS+ or FS- for out-of-limits values and E for anything else.
                if (!Series[j - 1].DigitalMode && RuntimeHelper.QualityIsGood(Series[j - 1].Points[i].Status))
                    col = string.Format("{0:" + Series[j - 1].FormatY + "}", Series[j - 1].Points[i].Y);
                else if (Series[j - 1].DigitalMode && RuntimeHelper.QualityIsGood(Series[j - 1].Points[i].Status))
                    col = Series[j - 1].Points[i].Y != 0 ? "ON" : "OFF";
                else if (RuntimeHelper.QualityIsOutOffLimitsHi(Series[j - 1].Points[i].Status))
                    col = "FS+";
                else if (RuntimeHelper.QualityIsOutOffLimitsLow(Series[j - 1].Points[i].Status))
                    col = "FS-";
                else
                    col = "E";


                type.GetProperty("col" + j.ToString()).SetValue(tb, col, null);
               
            }
            // rows is the collection that CreateTable binds as ItemsSource, so rows added after
            // the table exists appear in the grid.
            rows.Add(tb);
        }


        /// <summary>
        /// Unchecking the only visible series is refused: a message is shown and the box is
        /// re-checked. That raises Checked, which runs chkSL_Checked for the same series, still
        /// visible, so with no other visible series it is under MaxTracks and stays shown.
        /// </summary>
        void chkSL_Unchecked(object sender, RoutedEventArgs e)
        {
            int idx = int.Parse((string)(sender as CheckBox).Tag);
            if (GetSeriesNotHidden() == 1)
            {
                m_MessageBox.ShowDialog(Strings.MESSAGE_ATLEASTONETRACK, Strings.CAPTION_TREND, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Info);
                (sender as CheckBox).IsChecked = true;
                Series[idx].Hidden = false;
            }
            else
                Series[idx].Hidden = true;

        }

        void chkSL_Checked(object sender, RoutedEventArgs e)
        {
            int idx = int.Parse((string)(sender as CheckBox).Tag);
            // The count leaves out this series, so only the others are compared to MaxTracks: with
            // MaxTracks 4 and four others visible, the check is undone. Unchecking raises
            // Unchecked, and chkSL_Unchecked then sees more than one visible series and hides this
            // one.
            if (GetSeriesNotHidden(Series[idx]) >= MaxTracks)
            {
                m_MessageBox.ShowDialog(String.Format(Strings.MESSAGE_MAXTRACKS, MaxTracks), Strings.CAPTION_TREND, MessageBox.MessageBoxButtons.OK, MessageBox.MessageBoxIcons.Info);
                (sender as CheckBox).IsChecked = false;
                Series[idx].Hidden = true;
            }
            else
                Series[idx].Hidden = false;

        }

        //count the series not hidden, excluding the given one
        private int GetSeriesNotHidden(ChartSeries me)
        {
            int count = 0;
            foreach (ChartSeries ser in Series)
            {
                // Series are matched by reference, so only the passed instance is skipped.
                if (ser == me)
                    continue;

                if (!ser.Hidden)
                    count++;
            }
            return count;
        }

        private int GetSeriesNotHidden()
        {
            // Counts every series that is not hidden; chkSL_Unchecked treats a result of 1 as the
            // last visible series.
            int count = 0;
            foreach (ChartSeries ser in Series)
            {
                if (!ser.Hidden)
                    count++;
            }
            return count;
        }
    }
}
