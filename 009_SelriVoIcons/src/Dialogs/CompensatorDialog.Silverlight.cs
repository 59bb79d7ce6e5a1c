/*
 * Shows and edits a compensator curve of up to seven Xp/Yp breakpoints, along with the live X and
 * Y readings, all read over OPC. Init wires the controls and calls BeginUpdate, which builds an
 * OPC group under the icon's tag prefix. OnCreateGroupCompleted resolves the item references and
 * refreshes the group. OnDataChanged copies incoming values into m_xp/m_yp, the text boxes and
 * m_x/m_y, then redraws through DrawFunctionDiagram and UpdateXY. BeginWrite validates the edited
 * text and hands the changed items to DialogBase.ContinueWrite. The axis limits set by
 * DrawFunctionDiagram are shared state read by XtoP, YtoP and UpdateXY, so those must run after a
 * diagram has been drawn.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Collections.Generic;
using System.Windows.Shapes;
using System.Globalization;

using SelriVo.Runtime;
using SelriVo.Runtime.Controls;
using System.Resources;

namespace SelriVo.Icons.Dialogs
{
	public partial class CompensatorDialog : Window, IDialogBase
	{
		/// <summary>
		/// Index i holds breakpoint i+1. OnCreateGroupCompleted fills only the first four slots
		/// unless the icon is Extended, so slots 4 to 6 stay null in that case.
		/// </summary>
		private OPCItem[] m_itemXp = new OPCItem[7];
		private OPCItem[] m_itemYp = new OPCItem[7];

		/// <summary>
		/// Same indexing as the item arrays; Init maps the named boxes here so the read and write
		/// loops can index them.
		/// </summary>
		private NumericTextBox[] m_txtXp = new NumericTextBox[7];
		private NumericTextBox[] m_txtYp = new NumericTextBox[7];

		/// <summary>
		/// Owns the OPC group, the modify-mode flag, the error list and the progress panel used by
		/// this dialog.
		/// </summary>
		private DialogBase m_parentclass;

		/// <summary>
		/// Axis limits are recomputed on each DrawFunctionDiagram call and read by XtoP, YtoP and
		/// UpdateXY.
		/// </summary>
		private double m_xmin;
		private double m_xmax;

		/// <summary>
		/// The marker for the current (X, Y) reading; it stays null until a draw finds at least one
		/// rising breakpoint step.
		/// </summary>
		private Ellipse m_xyellipse;

		private double m_ymin;
		private double m_ymax;

		private double m_y;
		private double m_x;

		/// <summary>
		/// Last good breakpoint values; when a reading turns bad, the old value is kept and the box
		/// is marked red instead.
		/// </summary>
		private double[] m_xp = new double[7];
		private double[] m_yp = new double[7];

		private bool m_xfs;
		private bool m_enable;

		private Border m_xpborder;

		/// <summary>
		/// Value badges: Children[0] is a canvas holding the polygon, and Children[1] is the
		/// TextBlock that UpdateXY rewrites.
		/// </summary>
		private Grid m_xgrid;
		private Grid m_ygrid;

		private Compensator m_icon;

		/// <summary>
		/// Prefix of the bound ItemID before its first '['; for example, "ABC[Z]" gives "ABC", and
		/// the items become "ABC[X]", "ABC[Xp1]" and so on.
		/// </summary>
		private string m_tagGroup;

		private OPCItem m_itemX;
		private OPCItem m_itemY;

        public CompensatorDialog()
		{
            InitializeComponent();
            // Init reads the icon, which only the other constructor gives.
            if (m_icon != null) Init();
        }

        /// <summary>
        /// m_icon must be set before Init, because Init and everything it starts read the icon.
        /// </summary>
        public CompensatorDialog(Compensator icon)
		{
			m_icon = icon;

			InitializeComponent();

			Init();
        }

		/// <summary>
		/// Runs after InitializeComponent because it uses the named controls, and it ends by
		/// starting the OPC subscription.
		/// </summary>
		private void Init()
		{
			// Initialize parent class.
            m_parentclass = new DialogBase(this, m_icon, btnModify, btnConfirm, btnCancel, btnExit);

			tabGeneral.Header = Strings.STRING_GENERAL;
			tabAdvanced.Header = Strings.STRING_ADVANCED;

			// Load textboxes into array.
			m_txtXp[0] = txtXp1;
			m_txtYp[0] = txtYp1;
			m_txtXp[1] = txtXp2;
			m_txtYp[1] = txtYp2;
			m_txtXp[2] = txtXp3;
			m_txtYp[2] = txtYp3;
			m_txtXp[3] = txtXp4;
			m_txtYp[3] = txtYp4;
			m_txtXp[4] = txtXp5 ;
			m_txtYp[4] = txtYp5; 
			m_txtXp[5] = txtXp6;
			m_txtYp[5] = txtYp6;
			m_txtXp[6] = txtXp7;
			m_txtYp[6] = txtYp7;

			// Labels carry the unit of measure; with XUM "mm" the first reads "Xp1(mm)".
			lblXp1.Text = "Xp1(" + m_icon.XUM + ")";
			lblXp2.Text = "Xp2(" + m_icon.XUM + ")";
			lblXp3.Text = "Xp3(" + m_icon.XUM + ")";
			lblXp4.Text = "Xp4(" + m_icon.XUM + ")";
			lblXp5.Text = "Xp5(" + m_icon.XUM + ")";
			lblXp6.Text = "Xp6(" + m_icon.XUM + ")";
			lblXp7.Text = "Xp7(" + m_icon.XUM + ")";

			lblYp1.Text = "Yp1(" + m_icon.YUM + ")";
			lblYp2.Text = "Yp2(" + m_icon.YUM + ")";
			lblYp3.Text = "Yp3(" + m_icon.YUM + ")";
			lblYp4.Text = "Yp4(" + m_icon.YUM + ")";
			lblYp5.Text = "Yp5(" + m_icon.YUM + ")";
			lblYp6.Text = "Yp6(" + m_icon.YUM + ")";
			lblYp7.Text = "Yp7(" + m_icon.YUM + ")";

			// Begin to update process.
			BeginUpdate();
		}

		/// <summary>
		/// The first four pairs follow state; pairs 5 to 7 follow it only for an Extended icon and
		/// are otherwise always disabled.
		/// </summary>
		public void SetToModifyMode(bool state)
		{
			txtXp1.IsEnabled = state;
            txtXp2.IsEnabled = state;
            txtXp3.IsEnabled = state;
            txtXp4.IsEnabled = state;

            txtYp1.IsEnabled = state;
            txtYp2.IsEnabled = state;
            txtYp3.IsEnabled = state;
            txtYp4.IsEnabled = state;

            if (m_icon.Extended)
            {
                txtYp5.IsEnabled = state;
                txtYp6.IsEnabled = state;
                txtYp7.IsEnabled = state;

                txtXp5.IsEnabled = state;
                txtXp6.IsEnabled = state;
                txtXp7.IsEnabled = state;
            }
            else
            {
                txtYp5.IsEnabled = false;
                txtYp6.IsEnabled = false;
                txtYp7.IsEnabled = false;

                txtXp5.IsEnabled = false;
                txtXp6.IsEnabled = false;
                txtXp7.IsEnabled = false;
            }
		}

		/// <summary>
		/// Rebuilds the whole canvas on every call, so no shape from an earlier draw survives
		/// except the object still held in m_xyellipse.
		/// </summary>
		private void DrawFunctionDiagram()
		{
			functionDiagram.Children.Clear();

			double xunit = 5;

			// Extremes start inverted so the first breakpoint sets both the minimum and the
			// maximum.
			m_xmin = double.MaxValue;
			m_xmax = double.MinValue;

			m_ymin = double.MaxValue;
			m_ymax = double.MinValue;

			int coordinatesToPick;

			if (m_icon.Extended)
				coordinatesToPick = 7;
			else
				coordinatesToPick = 4;

			for (int i = 0; i < coordinatesToPick; i++)
			{
				if (m_xp[i] < m_xmin) m_xmin = m_xp[i];
				if (m_yp[i] < m_ymin) m_ymin = m_yp[i];

				if (m_xp[i] > m_xmax) m_xmax = m_xp[i];
				if (m_yp[i] > m_ymax) m_ymax = m_yp[i];
			}

			// X is padded by a third of its span and snapped outward to multiples of 5; m_xmax
			// uses the already padded m_xmin. For Xp 10..40: min = floor((10-10)/5)*5 = 0, max =
			// ceil((40+40/3)/5)*5 = 55.
			m_xmin = Math.Floor(((m_xmin - (m_xmax - m_xmin) / 3) / xunit)) * xunit;
			m_xmax = Math.Ceiling(((m_xmax + (m_xmax - m_xmin) / 3) / xunit)) * xunit;

			// Y is only snapped outward to multiples of 5, with no padding; for example, 3..47
			// becomes 0..50.
			m_ymin = (Math.Floor((m_ymin / xunit))) * xunit;
			m_ymax = (Math.Ceiling((m_ymax / xunit))) * xunit;

			// Equal limits would make XtoP divide by a zero span. This happens, for example, when
			// every point sits at 0, and 0..100 is used instead.
			if (m_xmin == m_xmax)
			{
				m_xmin = 0;
				m_xmax = 100;
			}

			if (m_ymin == m_ymax)
			{
				m_ymin = 0;
				m_ymax = 100;
			}

			GradientStopCollection gradientStopCollection = new GradientStopCollection();

			GradientStop gradientStop = new GradientStop();

			gradientStop.Color = Color.FromArgb(208, 0, 111, 0);
			gradientStopCollection.Add(gradientStop);

			gradientStop = new GradientStop();
			gradientStop.Color = Color.FromArgb(208, 0, 159, 0);
			gradientStopCollection.Add(gradientStop);

			LinearGradientBrush linearGradientBrushProgressBar = new LinearGradientBrush(gradientStopCollection, 45);

			RadialGradientBrush radialGradientBrush = new RadialGradientBrush(Color.FromArgb(255, 255, 255, 255), Color.FromArgb(255, 255, 0, 0));

			SolidColorBrush gridBrush = new SolidColorBrush(Color.FromArgb(255, 0, 79, 0));

			int verticialUnit = 0;

			double yunit = 5;

			// Ten horizontal divisions; for 0..50 the step is 5, giving lines at 0, 5, ..., 50.
			yunit = (m_ymax - m_ymin) / 10;
			verticialUnit = 0;

			TextBlock tb;

			for (double j = m_ymin; j <= m_ymax; j += yunit)
			{
				Line ln = new Line();

                // The line at value 0 is drawn black as the X axis; the others are light grey.
                if (j == 0)
					ln.Stroke = new SolidColorBrush(Colors.Black);
                else
					ln.Stroke = new SolidColorBrush(Color.FromArgb(255, 240, 240, 240));

				ln.X1 = XtoP(m_xmin);
				ln.StrokeThickness = 1;
				ln.Y1 = YtoP(j);
				ln.X2 = XtoP(m_xmax);
				ln.Y2 = YtoP(j);

				functionDiagram.Children.Add(ln);

				tb = new TextBlock();
				tb.Text = string.Format("{0:0.0}",j);
				tb.VerticalAlignment = VerticalAlignment.Center;
                tb.TextAlignment = TextAlignment.Center;
				tb.FontSize = 10;
				tb.Height = 15;
                tb.Width = 35;
				tb.Foreground = new SolidColorBrush(Colors.Black);

				Canvas.SetLeft(tb, XtoP(m_xmax) + 9);
				Canvas.SetTop(tb, YtoP(j) - 7);

				functionDiagram.Children.Add(tb);

				ln = new Line();
				ln.Stroke = new SolidColorBrush(Colors.Black);
				ln.X1 = XtoP(m_xmax);
				ln.StrokeThickness = 1;
				ln.Y1 = YtoP(j);

				// Tick marks alternate between 8 and 5 pixels by parity of the line count,
				// starting with the long one.
				if ((verticialUnit % 2) != 0)
					ln.X2 = XtoP(m_xmax) + 5;
				else
					ln.X2 = XtoP(m_xmax) + 8;

				ln.Y2 = YtoP(j);

				functionDiagram.Children.Add(ln);

				verticialUnit++;
			}

			// xunit is reused as the step for ten vertical divisions across the padded X range.
			xunit = (m_xmax - m_xmin) / 10;
			verticialUnit = 0;

			// Disegna la scala delle x.
			for (double i = m_xmin; i <= m_xmax; i += xunit)
			{
				Line ln = new Line();

				// Only the right-most vertical line is black, forming the border beside the Y
				// value labels.
				if (i == m_xmax)
					ln.Stroke = new SolidColorBrush(Colors.Black);
                else
					ln.Stroke = new SolidColorBrush(Color.FromArgb(255, 240, 240, 240));

				ln.StrokeThickness = 1;
				ln.X1 = XtoP(i);
				ln.Y1 = YtoP(m_ymin);
				ln.X2 = XtoP(i);
				ln.Y2 = YtoP(m_ymax);

				functionDiagram.Children.Add(ln);

				tb = new TextBlock();
				tb.Text = string.Format("{0:0.0}",i);
				tb.VerticalAlignment = VerticalAlignment.Center;
                tb.TextAlignment = TextAlignment.Left;
				tb.FontSize = 10;
				tb.Height = 15;
                // Each label is one division wide, so centring it on XtoP(i) keeps neighbouring
                // labels from overlapping.
                tb.Width = Math.Abs(XtoP(m_xmin+xunit) - XtoP(m_xmin));
				tb.Foreground = new SolidColorBrush(Colors.Black);

				Canvas.SetLeft(tb, XtoP(i) - tb.Width / 2);
				Canvas.SetTop(tb, YtoP(m_ymin) + 6);

				functionDiagram.Children.Add(tb);

				ln = new Line();
				ln.Stroke = new SolidColorBrush(Colors.Black);
				ln.StrokeThickness = 1;
				ln.X1 = XtoP(i);
				ln.X2 = XtoP(i);
				ln.Y2 = YtoP(m_ymin);

				if ((verticialUnit % 2) != 0)
					ln.Y1 = YtoP(m_ymin) + 4;
				else
					ln.Y1 = YtoP(m_ymin) + 7;

				functionDiagram.Children.Add(ln);

				verticialUnit++;
			}

			TextBlock vtbx = new TextBlock();
            // The unit is appended in parentheses only when XUM is non-null.
            vtbx.Text = Strings.STRING_COMPENSATOR_X + (m_icon.XUM != null ? " (" + m_icon.XUM + ")" : "");
			vtbx.VerticalAlignment = VerticalAlignment.Center;
            vtbx.TextAlignment = TextAlignment.Left;
			vtbx.FontSize = 10;
			vtbx.Height = 15;
			vtbx.Width = functionDiagram.Width - 20;
			vtbx.Foreground = new SolidColorBrush(Colors.Black);

			Canvas.SetLeft(vtbx, functionDiagram.Width / 2 - vtbx.Width / 2 );
			Canvas.SetTop(vtbx, YtoP(m_ymin) + 17);

			functionDiagram.Children.Add(vtbx);

			vtbx = new TextBlock();
            vtbx.Text = Strings.STRING_COMPENSATOR_Y + (m_icon.YUM != null ? " (" + m_icon.YUM + ")" : "");
			vtbx.VerticalAlignment = VerticalAlignment.Center;
            vtbx.TextAlignment = TextAlignment.Left;
			vtbx.FontSize = 10;
			// The Y title is rotated 90 degrees about its own centre and sits just left of the
			// right border, centred vertically.
			vtbx.RenderTransformOrigin = new Point(0.5, 0.5);

			RotateTransform rotateTransform = new RotateTransform();
			rotateTransform.Angle = 90;

			vtbx.RenderTransform = rotateTransform;

			vtbx.Height = 35;
			vtbx.Width = functionDiagram.Height - 20;
			vtbx.Foreground = new SolidColorBrush(Colors.Black);

			Canvas.SetLeft(vtbx, XtoP(m_xmax) - 65);
			Canvas.SetTop(vtbx, YtoP((m_ymin + m_ymax) / 2) - vtbx.Height / 2);
				
			functionDiagram.Children.Add(vtbx);

			// The curve starts at the left edge at height yp[0], passes through the rising
			// breakpoints, and ends at the right edge at the last included height, so it is flat
			// outside the points.
			Polyline pl = new Polyline();
			pl.StrokeThickness = 3;
			pl.Stroke = new SolidColorBrush(Colors.Blue);

			int lastIdx = 0;

			pl.Points.Add(new Point(XtoP(m_xmin), YtoP(m_yp[0])));

			int x1 = 0;

			if (m_icon.Extended)
				coordinatesToPick = 7;
			else
				coordinatesToPick = 4;

			// Counts consecutive strictly rising Xp steps from the first point and stops at the
			// first non-rise; for Xp = 0, 10, 20, 5, x1 becomes 2 and points 1 to 3 are plotted.
			for (int i = 0; i < coordinatesToPick - 1; i++)
			{
				if (m_xp[i + 1] > m_xp[i])
				{
					x1++;
				}
				else
				{
					break;
		}
			}

			// With no rising step, neither the polyline, the point circles nor the yellow marker
			// is added.
			if (x1 >= 1)
			{
				for (int i = 0; i <= x1; i++)
		{
					lastIdx = i;
					pl.Points.Add(new Point(XtoP(m_xp[i]), YtoP(m_yp[i])));
			}

				pl.Points.Add(new Point(XtoP(m_xmax), YtoP(m_yp[lastIdx])));

				functionDiagram.Children.Add(pl);

				if (m_icon.Extended)
					coordinatesToPick = 7;
				else
					coordinatesToPick = 4;

				// Circles are drawn point by point until the first (0, 0) pair, which ends the
				// list even if later points are non-zero.
				for (int i = 0; i < coordinatesToPick; i++)
			{
					if ((m_xp[i] == 0) && (m_yp[i] == 0))
				{
					break;
				}

					// Aggiunge i cerchi.
					Ellipse ell = new Ellipse();
					ell.Width = 10;
					ell.Height = 10;
					ell.Stroke = new SolidColorBrush(Colors.Red);
					ell.Fill = radialGradientBrush;

					Canvas.SetLeft(ell, XtoP(m_xp[i]) - ell.Width / 2);
					Canvas.SetTop(ell, YtoP(m_yp[i]) - ell.Height / 2);

					functionDiagram.Children.Add(ell);
				}

				// The marker for the live reading is placed here and later moved or collapsed by
				// UpdateXY.
				m_xyellipse = new Ellipse();
				m_xyellipse.Width = 10;
				m_xyellipse.Height = 10;
				m_xyellipse.Stroke = new SolidColorBrush(Colors.Black);
				m_xyellipse.Fill = new SolidColorBrush(Colors.Yellow);

				Canvas.SetLeft(m_xyellipse, XtoP(m_x) - m_xyellipse.Width / 2);
				Canvas.SetTop(m_xyellipse, YtoP(m_y) - m_xyellipse.Height / 2);

				functionDiagram.Children.Add(m_xyellipse);
			}

			// The X badge is a pentagon pointing up at the axis, with its text along the bottom;
			// UpdateXY sets its position and text.
			m_xgrid = new Grid();

			Canvas cnv = new Canvas();

			m_xgrid.Children.Add(cnv);

			Polygon polygonX = new Polygon();
			polygonX.Points.Add(new Point(0, 5));
			polygonX.Points.Add(new Point(20, 0));
			polygonX.Points.Add(new Point(40, 5));
			polygonX.Points.Add(new Point(40, 17));
			polygonX.Points.Add(new Point(0, 17));
			polygonX.Points.Add(new Point(0, 5));
			polygonX.StrokeThickness = 1;
			polygonX.Stroke = gridBrush;
			polygonX.Fill = linearGradientBrushProgressBar;

			cnv.Background = null;

			m_xgrid.Width = 40;

			tb = new TextBlock();
			tb.VerticalAlignment = VerticalAlignment.Bottom;
			tb.HorizontalAlignment = HorizontalAlignment.Center;
			tb.TextAlignment = TextAlignment.Left;
			tb.Margin = new Thickness(0, 0, 0, 0);
			tb.FontSize = 10;
			tb.Width = 40;
			tb.Height = 15;

			m_xgrid.Height = 18;

			tb.Foreground = new SolidColorBrush(Colors.White);

			cnv.Children.Add(polygonX);
			m_xgrid.Children.Add(tb);

			functionDiagram.Children.Add(m_xgrid);

			// The Y badge is an arrow pointing right, pinned to the left edge at the height of the
			// Y reading.
			m_ygrid = new Grid();

			cnv = new Canvas();

			m_ygrid.Children.Add(cnv);

			polygonX = new Polygon();
			polygonX.Points.Add(new Point(0, 0));
			polygonX.Points.Add(new Point(36, 0));
			polygonX.Points.Add(new Point(44, 7));
			polygonX.Points.Add(new Point(36, 14));
			polygonX.Points.Add(new Point(0, 14));
			polygonX.Points.Add(new Point(0, 0));
			polygonX.StrokeThickness = 1;
			polygonX.Stroke = gridBrush;
			polygonX.Fill = linearGradientBrushProgressBar;

			cnv.Background = null;

			tb = new TextBlock();
			tb.VerticalAlignment = VerticalAlignment.Center;
			tb.HorizontalAlignment = HorizontalAlignment.Left;
			tb.TextAlignment = TextAlignment.Center;
			tb.Margin = new Thickness(2, -2, 0, 0);
			tb.FontSize = 10;
			m_ygrid.Height = 15;
			m_ygrid.Width = 45;

			tb.Foreground = new SolidColorBrush(Colors.White);

			cnv.Children.Add(polygonX);
			m_ygrid.Children.Add(tb);

			functionDiagram.Children.Add(m_ygrid);

			// Places the freshly created badges and marker for the current readings.
			UpdateXY();
		}

		/// <summary>
		/// Linear mapping with m_xmin at 30 and m_xmax at Width-55; with Width 385 and range 0..55,
		/// x = 55 maps to 300/55*55+30 = 330.
		/// </summary>
		double XtoP(double x)
		{
			return (functionDiagram.Width - 85) / (m_xmax - m_xmin) * (x - m_xmin) + 30;
		}

		/// <summary>
		/// Inverted mapping, since canvas y grows downward: m_ymax lands at 10 and m_ymin at
		/// Height-35.
		/// </summary>
		double YtoP(double y)
		{
			return (functionDiagram.Height - 45) / (m_ymax - m_ymin) * (m_ymax - y) + 10;
		}

		/// <summary>
		/// Requires the badges and limits from DrawFunctionDiagram, which is why OnDataChanged
		/// calls it only after a draw.
		/// </summary>
		public void UpdateXY()
		{
			Canvas.SetTop(m_xgrid, YtoP(m_ymin) + 20);

			// An X quality out of limits replaces the value with "FS+" or "FS-" and parks the
			// badge, dimmed, just past the matching edge.
			if (m_itemX != null && RuntimeHelper.QualityIsOutOffLimitsHi(m_itemX.Quality)) 
			{
				(m_xgrid.Children[1] as TextBlock).Text = "FS+";

				Canvas.SetLeft(m_xgrid, XtoP(m_xmax) - m_xgrid.Width / 2 + 5);

				m_xgrid.Opacity = 0.6;
			}
			else if (m_itemX != null && RuntimeHelper.QualityIsOutOffLimitsLow(m_itemX.Quality))				
			{
				(m_xgrid.Children[1] as TextBlock).Text = "FS-";
				Canvas.SetLeft(m_xgrid, XtoP(m_xmin) - m_xgrid.Width / 2 - 5);

				m_xgrid.Opacity = 0.6;
			}
			else
			{
				(m_xgrid.Children[1] as TextBlock).Text = string.Format(m_icon.CSXFormat + " " + m_icon.XUM, m_x );

				// A value outside the axis is clamped to the nearer edge and dimmed to 0.6, while
				// an in-range value is shown at full opacity.
				if (m_x < m_xmin || m_x > m_xmax)
				{
					if (m_x < m_xmin)
						Canvas.SetLeft(m_xgrid, XtoP(m_xmin) - m_xgrid.Width / 2 - 5);
					else
						Canvas.SetLeft(m_xgrid, XtoP(m_xmax) - m_xgrid.Width / 2 + 5);

					m_xgrid.Visibility = Visibility.Visible;
					m_xgrid.Opacity = 0.6;
				}
				else
				{
					Canvas.SetLeft(m_xgrid, XtoP(m_x) - m_xgrid.Width / 2);
					m_xgrid.Visibility = Visibility.Visible;
					m_xgrid.Opacity = 1;
				}
			}

			// The Y badge is not clamped and follows YtoP(m_y) even when the reading is outside
			// the axis.
			Canvas.SetLeft(m_ygrid, 0);
			Canvas.SetTop(m_ygrid, YtoP(m_y) - m_ygrid.Height / 2);

			(m_ygrid.Children[1] as TextBlock).Text = string.Format(m_icon.CSYFormat + " " + m_icon.YUM, m_y);

			// The marker is shown only when both readings have good quality and X lies within the
			// axis; Y is not range-checked here.
			if ((m_xyellipse != null))
				if (RuntimeHelper.QualityIsGood(m_itemX.Quality) &&
					RuntimeHelper.QualityIsGood(m_itemY.Quality) &&
					m_x >= m_xmin && m_x <= m_xmax)
				{
					m_xyellipse.Visibility = Visibility.Visible;

					Canvas.SetLeft(m_xyellipse, XtoP(m_x) - m_xyellipse.Width / 2);
					Canvas.SetTop(m_xyellipse, YtoP(m_y) - m_xyellipse.Height / 2);
				}
				else if (m_xyellipse != null)
					m_xyellipse.Visibility = Visibility.Collapsed;
        }

		/// <summary>
		/// Does nothing unless the icon's Text is bound through an SEBinding. Its ItemID is
		/// expected to contain '['.
		/// </summary>
		private void BeginUpdate()
		{
			BindingExpression bindingExpression = m_icon.GetBindingExpression(Compensator.TextProperty);

			if (bindingExpression != null)
			{
				SEBinding seBinding = bindingExpression.ParentBinding as SEBinding;

				if (seBinding != null)
				{
					m_tagGroup = seBinding.ItemID.Substring(0, seBinding.ItemID.IndexOf("["));
					
					m_parentclass.CurrentOPCGroup = new OPCGroup();
					m_parentclass.CurrentOPCGroup.UpdateRate = 5000;

					List<OPCItem> items = new List<OPCItem>();

					// X and Y come first, then Xp/Yp pairs named from 1. Every item is requested
					// as Double, so the handlers can cast Value to double.
					OPCItem item = new OPCItem(m_tagGroup + "[X]");
					item.RequestedDataType = SelriVo.IO.OPCNet.OPCNetTypeCode.Double;
					items.Add(item);

					item = new OPCItem(m_tagGroup + "[Y]");
					item.RequestedDataType = SelriVo.IO.OPCNet.OPCNetTypeCode.Double;
					items.Add(item);

					int coordinatesToPick;

					if (m_icon.Extended)
						coordinatesToPick = 7;
					else
						coordinatesToPick = 4;

					for (int i = 0; i < coordinatesToPick; i++)
					{
						item = new OPCItem(m_tagGroup + "[Xp" + (i + 1).ToString() + "]");
						item.RequestedDataType = SelriVo.IO.OPCNet.OPCNetTypeCode.Double;
						items.Add(item);

						item = new OPCItem(m_tagGroup + "[Yp" + (i + 1).ToString() + "]");
						item.RequestedDataType = SelriVo.IO.OPCNet.OPCNetTypeCode.Double;
						items.Add(item);
					}

					// Handlers are attached before Create, so the creation result reaches
					// OnCreateGroupCompleted.
					m_parentclass.CurrentOPCGroup.DataChanged += OnDataChanged;
					m_parentclass.CurrentOPCGroup.CreateGroupCompleted += OnCreateGroupCompleted;
					m_parentclass.CurrentOPCGroup.AddItems(items);
					m_parentclass.CurrentOPCGroup.Create("");
				}
			}
		}

		/// <summary>
		/// Skipped in modify mode so incoming values do not overwrite what the user is typing.
		/// </summary>
		public void OnDataChanged(Object sender, OPCGroup.DataChangedEventArgs e)
		{
			if (m_parentclass.Modifymode)
				return;

			// While any item is uncertain, only the reading-data message is shown and nothing is
			// redrawn.
			if (DialogBase.QualityIsUncertain(m_parentclass.CurrentOPCGroup.Items.ToArray()))
				m_parentclass.ProgressPanel.ProgressMessage = Strings.MESSAGE_READINGDATA;
			else 
			{
				bool isXpYpChanged = false;

				int itemsToCheck = 7;

				if (m_icon.Extended)
					itemsToCheck = 7;
				else
					itemsToCheck = 4;

				// Breakpoint boxes are rewritten only when this notification carries an Xp or Yp
				// item, so X/Y-only updates leave edits and text untouched.
				for (int i = 0; i < itemsToCheck; i++)
				{
					if (e.Items.Contains(m_itemXp[i]) || e.Items.Contains(m_itemYp[i]))
					{
						isXpYpChanged = true;
						break;
					}
				}

				if (isXpYpChanged)
				{
					if (m_icon.Extended)
						itemsToCheck = 7;
					else
						itemsToCheck = 4;

					for (int i = 0; i < itemsToCheck; i++)
					{
						// A bad item marks its box red and keeps the previous cached value and
						// text.
						if (DialogBase.ItemCreatedAndQualityIsGood(m_itemXp[i]))
						{
							m_xp[i] = (double)m_itemXp[i].Value;

							// Shown at full precision in invariant format, matching the invariant
							// parse in BeginWrite.
							m_txtXp[i].Text = string.Format(NumberFormatInfo.InvariantInfo, "{0:R}", m_itemXp[i].Value);
							m_txtXp[i].Background = new SolidColorBrush(Colors.White);
						}
						else
							m_txtXp[i].Background = new SolidColorBrush(Colors.Red);

						if (DialogBase.ItemCreatedAndQualityIsGood(m_itemYp[i]))
						{
							m_yp[i] = (double)m_itemYp[i].Value;

							m_txtYp[i].Text = string.Format(NumberFormatInfo.InvariantInfo, "{0:R}", m_itemYp[i].Value);
							m_txtYp[i].Background = new SolidColorBrush(Colors.White);
						}
						else
							m_txtYp[i].Background = new SolidColorBrush(Colors.Red);
					}
				}

				// readOk becomes true if either X or Y is good, and the other keeps its last
				// value.
				bool readOk = false;

				if (DialogBase.ItemCreatedAndQualityIsGood(m_itemX))
				{
					readOk = true;
					m_x = (double)m_itemX.Value;
				}

				if (DialogBase.ItemCreatedAndQualityIsGood(m_itemY))
				{
					readOk = true;
					m_y = (double)m_itemY.Value;
				}

				// The diagram is redrawn only when the breakpoint items pass the quality check;
				// otherwise DrawBadDiagram replaces it.
				if (DialogBase.QualityIsGood(m_itemXp) && DialogBase.QualityIsGood(m_itemYp))
				{
					DrawFunctionDiagram();
					if (readOk)
						UpdateXY();
				}
				else
					DialogBase.DrawBadDiagram(functionDiagram);

				m_parentclass.ContinueDataChanged();
			}
		}

		private void OnCreateGroupCompleted(Object sender, OPCGroup.CreateGroupCompletedEventArgs e)
		{
			// Unsubscribes first, so the handler runs once per created group.
			m_parentclass.CurrentOPCGroup.CreateGroupCompleted -= OnCreateGroupCompleted;

			if (e.Group.GroupCreated)
			{
				// Items are looked up by the same names BeginUpdate built.
				m_itemX = e.Group.GetItem(m_tagGroup + "[X]");

				m_itemY = e.Group.GetItem(m_tagGroup + "[Y]");

				int itemsToCheck;

				if (m_icon.Extended)
						itemsToCheck = 7;
					else
						itemsToCheck = 4;

				for (int i = 0; i < itemsToCheck; i++)
				{
					m_itemXp[i] = e.Group.GetItem(m_tagGroup + "[Xp" + (i + 1).ToString() + "]");
					m_itemYp[i] = e.Group.GetItem(m_tagGroup + "[Yp" + (i + 1).ToString() + "]");
				}

				e.Group.Refresh("", true);
			}
			else
				m_parentclass.ShowComError();
		}

		/// <summary>
		/// For each active pair, parses the boxes with invariant culture, collects errors, and
		/// queues only values that differ from the item's current value; items and values stay
		/// parallel lists.
		/// </summary>
		public void BeginWrite()
		{
			m_parentclass.Errors.Clear();

			List<OPCItem> items = new List<OPCItem>();
			List<Object> values = new List<Object>();

			double xpValue, ypValue;

			// Holds the previous parsed Xp and starts at MinValue, so the first point always
			// passes the ordering check.
			double lastxpValue = Double.MinValue;

			int itemsToCheck = 7;

			if (m_icon.Extended)
					itemsToCheck = 7;
				else
					itemsToCheck = 4;

			for (int i = 0; i < itemsToCheck; i++)
			{
				// Gestisce crescenza.
				if (double.TryParse(m_txtXp[i].Text, NumberStyles.Number, NumberFormatInfo.InvariantInfo, out xpValue) &&
					double.TryParse(m_txtYp[i].Text, NumberStyles.Number, NumberFormatInfo.InvariantInfo, out ypValue))
				{
					// A pair that is not (0, 0) and whose Xp is below the previous Xp is reported
					// as out of order; for Xp 10 then 5 with a non-zero Yp, point 2 is flagged.
					if ((xpValue == 0) && (ypValue != 0) && (xpValue < lastxpValue))
						m_parentclass.Errors.Add(new DialogError(string.Format(Strings.ERROR_COMPENSATOR_XPNOTCRESCENTERROR, (i + 1).ToString(), i.ToString()), Strings.ERROR_NUMERICERROR, m_txtXp[i]));
					else if (((xpValue != 0) || (ypValue != 0)) && (xpValue < lastxpValue))
						m_parentclass.Errors.Add(new DialogError(string.Format(Strings.ERROR_COMPENSATOR_XPNOTCRESCENTERROR, (i + 1).ToString(), i.ToString()), Strings.ERROR_NUMERICERROR, m_txtXp[i]));
				}

				// Gestisce Xp.
				if (double.TryParse(m_txtXp[i].Text, NumberStyles.Number, NumberFormatInfo.InvariantInfo, out xpValue))
				{
					// A value is written only if the item exists, has good or uncertain quality,
					// and the typed value differs from it.
					if (m_itemXp[i].ItemCreated && RuntimeHelper.QualityIsGoodOrUncertain(m_itemXp[i].Quality) && (double)m_itemXp[i].Value != xpValue)
					{
						// Xp must be strictly above the previous Xp and within MinX..MaxX, except
						// that 0 is always accepted; with a previous 20, 15 is rejected and 0 is
						// queued.
						if (xpValue == 0 || xpValue > lastxpValue)
						{
							if ((xpValue >= m_icon.MinX) && (xpValue <= m_icon.MaxX) || (xpValue == 0))
							{
								items.Add(m_itemXp[i]);
								values.Add(xpValue);
							}
							else
								m_parentclass.Errors.Add(new DialogError(string.Format(Strings.ERROR_COMPENSATOR_XPLIMITSERROR, (i + 1).ToString(), m_icon.MinX, m_icon.MaxX), Strings.ERROR_NUMERICERROR, m_txtXp[i]));
						}
						else
							m_parentclass.Errors.Add(new DialogError(string.Format(Strings.ERROR_COMPENSATOR_XPNOTCRESCENTERROR, (i + 1).ToString(), i.ToString()), Strings.ERROR_NUMERICERROR, m_txtXp[i]));
					}

					// Updated whenever the text parses, even if the value is unchanged or
					// rejected, so the next point is compared against what was typed.
					lastxpValue = xpValue;
				}
				else
					m_parentclass.Errors.Add(new DialogError(string.Format(Strings.ERROR_COMPENSATOR_XPFORMATERROR, (i + 1).ToString()), Strings.ERROR_NUMERICERROR, m_txtXp[i]));

				// Gestisce Yp.
				if (double.TryParse(m_txtYp[i].Text, NumberStyles.Number, NumberFormatInfo.InvariantInfo, out xpValue))
				{
					if (m_itemYp[i].ItemCreated && RuntimeHelper.QualityIsGoodOrUncertain(m_itemYp[i].Quality) && (double)m_itemYp[i].Value != xpValue)
					{
						if ((xpValue >= m_icon.MinY) && (xpValue <= m_icon.MaxY) || (xpValue == 0))
						{
							items.Add(m_itemYp[i]);
							values.Add(xpValue);
						}
						else
							m_parentclass.Errors.Add(new DialogError(string.Format(Strings.ERROR_COMPENSATOR_YPLIMITSERROR, (i + 1).ToString(), m_icon.MinY, m_icon.MaxY), Strings.ERROR_NUMERICERROR, m_txtYp[i]));
					}
				}
				else
					m_parentclass.Errors.Add(new DialogError(string.Format(Strings.ERROR_COMPENSATOR_YPFORMATERROR, (i + 1).ToString()), Strings.ERROR_NUMERICERROR, m_txtYp[i]));
			}

			// The lists go on even when errors were added; DialogBase receives both lists along
			// with the error list.
			m_parentclass.ContinueWrite(items, values);
		}
	}
}
