/*
 * Drives a dialog that shows and edits the parameters of one PID controller tag over OPC and draws
 * its output characteristic. The icon-taking constructor calls Init, which sets up labels and
 * knobs and then calls BeginUpdate. BeginUpdate builds an OPC group from the item names under the
 * icon's bound tag; OnCreateGroupCompleted resolves the items and asks for a refresh.
 * OnDataChanged then copies good values into the controls and into the m_ fields that
 * DrawFunctionDiagram and UpdateXY read to draw the curve and the live X and Y markers. In modify
 * mode, incoming data is ignored, and BeginWrite checks the edited fields and hands only the
 * changed, in-range values to the DialogBase helper for writing.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Shapes;
using SelriVo.Runtime;
using SelriVo.Runtime.Controls;

namespace SelriVo.Icons.Dialogs
{
    public partial class PIDDialog : Window, IDialogBase
    {
        #region variables
        /// <summary>
        /// Helper built in Init around this window, the icon and the four buttons; it owns the OPC
        /// group, the modify-mode flag, the error list and the write and re-arm calls.
        /// </summary>
        DialogBase m_parentclass;
        /// <summary>
        /// Left and right ends of the diagram's X axis, in X units; DrawFunctionDiagram recomputes
        /// them on each redraw from m_xwp, m_band and the curve shape.
        /// </summary>
        double m_xmin;
        double m_xmax;
        /// <summary>
        /// Values the diagram is built from: m_xwp is where the ramp sits on X, m_band is the
        /// ramp's width, m_inverse picks a falling (red) or rising (blue) ramp, and m_centerxp puts
        /// m_xwp at the ramp's middle instead of at one of its ends.
        /// </summary>
        double m_xwp;
        double m_band;
        bool m_inverse;
        bool m_centerxp;
        /// <summary>
        /// Output limits in percent (the ramp's low and high levels) and the live Y and X values,
        /// all filled from OPC items in OnDataChanged.
        /// </summary>
        double m_ymin;
        double m_ymax;
        double m_y;
        double m_x;
        /// <summary>
        /// Set from the State item; when false the curve is drawn at half opacity.
        /// </summary>
        bool m_enable;
        /// <summary>
        /// Diagram elements rebuilt by each DrawFunctionDiagram call; m_xgrid and m_ygrid are the X
        /// and Y markers that UpdateXY moves and relabels.
        /// </summary>
        Border m_xpborder;
        Grid m_xgrid;
        Grid m_ygrid;
        PID m_icon;
        /// <summary>
        /// Item-name prefix shared by all OPC items of this controller, taken from the icon's
        /// binding in BeginUpdate.
        /// </summary>
        string m_tagGroup;
        /// <summary>
        /// OPC items resolved by name in OnCreateGroupCompleted; they stay null until the group has
        /// been created.
        /// </summary>
        OPCItem m_itemX;
        OPCItem m_itemY;
        OPCItem m_itemXp;
        OPCItem m_itemXwp;
        OPCItem m_itemBp;
        OPCItem m_itemTi;
        OPCItem m_itemYmin;
        OPCItem m_itemYmax;
        OPCItem m_itemYman;
        OPCItem m_itemWup;
        OPCItem m_itemEI;
        OPCItem m_itemE;
        OPCItem m_itemAutoMan;
        #endregion

        #region init function

        /// <summary>
        /// Must run after m_icon is set, because nearly every step reads the icon; the DialogBase
        /// helper is created first because BeginUpdate, called last, stores the OPC group on it.
        /// </summary>
        void Init()
        {
            m_parentclass = new DialogBase( this, m_icon, btnModify, btnConfirm, btnCancel, btnExit );
            tabGeneral.Header = Strings.STRING_GENERAL;
            tabAdvanced.Header = Strings.STRING_ADVANCED;
            tabManual.Header = Strings.STRING_MANUAL;
            string xum = m_icon.XUM;
            // The output quantities are always shown in percent, whatever the icon's X unit.
            string yum = "%";
            lblSetpoint.Text = String.Format( Strings.STRING_PID_SP, xum );
            lblBp.Text = String.Format( Strings.STRING_PID_BP, xum );
            lblTi.Text = Strings.STRING_PID_TI;
            lblYmin.Text = String.Format( Strings.STRING_PID_YMIN, yum );
            lblYmax.Text = String.Format( Strings.STRING_PID_YMAX, yum );
            lblWup.Text = Strings.STRING_PID_WINDUP;
            lblManual.Text = Strings.STRING_PID_MANUALMOVE;

            knobSetpoint.MinValue = m_icon.MinSetpoint;
            knobSetpoint.MaxValue = m_icon.MaxSetpoint;
            knobSetpoint.Format = "{0:0.0}";

            // Picks a rounded knob step from a tenth of the setpoint range. For a 0 to 100 range
            // the tenth is 10, which falls in the "<= 10" band and gives a small step of 5 and a
            // large step of 10; a 0 to 15 range gives 1.5 and so a step of 1. A range where the
            // maximum is below the minimum gives a negative tenth and lands in the first band.
            double stepvalue = (m_icon.MaxSetpoint - m_icon.MinSetpoint) / 10;

            if( stepvalue < 0.1 )
                stepvalue = 0.05;
            else if( stepvalue < 1 )
                stepvalue = 0.5;
            else if( stepvalue < 2 )
                stepvalue = 1;
            else if( stepvalue <= 10 )
                stepvalue = 5;
            else
                stepvalue = 10;

            knobSetpoint.SmallStepValue = stepvalue;
            knobSetpoint.LargeStepValue = stepvalue*2;

            // The manual output knob works in percent, from 0 to 100.
            knobManual.MinValue = 0;
            knobManual.MaxValue = 100;
            knobManual.Format = "{0:0}";

            // Placeholder diagram values used until OPC data replaces them in OnDataChanged.
            m_xmin = 0;
            m_xmax = 50;
            m_ymin = 0;
            m_ymax = 100;
            m_inverse = true;
            m_xwp = 25;
            m_band = 10;
            m_centerxp = m_icon.XpCenter;

            // Text boxes and knobs mirror each other: a knob change rewrites its text box, and
            // leaving a text box pushes a parsable number back into the knob.
            txtSetpoint.LostFocus += new RoutedEventHandler( txtSetpoint_LostFocus );
            txtManual.LostFocus += new RoutedEventHandler( txtManual_LostFocus );
            knobManual.ValueChanged += new EventHandler<RoutedEventArgs>( knobManual_ValueChanged );
            knobSetpoint.ValueChanged += new EventHandler<RoutedEventArgs>( knobSetpoint_ValueChanged );
            
            // setpoint visibility
            if(m_icon.UseSetpoint)
            {
                // Both branches leave the setpoint disabled until modify mode; SetToModifyMode
                // enables it only when UseSetpoint is set. Without a setpoint the field also shows
                // "0.0" and is dimmed to half opacity.
                txtSetpoint.IsEnabled = false;
                knobSetpoint.IsEnabled = false;
                txtSetpoint.Opacity = 1;
                knobSetpoint.Opacity = 1;
            }
            else
            {
                txtSetpoint.IsEnabled = false;
                txtSetpoint.Text = "0.0";
                txtSetpoint.Opacity = 0.5;
                knobSetpoint.Opacity = 0.5;
                knobSetpoint.IsEnabled = false;
            }
            // extension visibility
            if(!m_icon.Extended)
            {
                // Without the extended option, the windup row is hidden, and BeginUpdate does not
                // request the Windup item.
                lblWup.Visibility = Visibility.Collapsed;
                txtWup.Visibility = Visibility.Collapsed;
            }
            // Starts the OPC read; it does nothing if the icon has no suitable binding, and the
            // dialog then keeps its placeholder values.
            BeginUpdate();
        }
        #endregion

        #region eventhandlers
        void knobManual_ValueChanged( object sender, EventArgs e )
        {
            // Uses invariant culture so that the text round-trips through the invariant parse in
            // txtManual_LostFocus and BeginWrite.
            txtManual.Text = String.Format( System.Globalization.NumberFormatInfo.InvariantInfo, "{0:0.0}", knobManual.Value );
        }

        void knobSetpoint_ValueChanged( object sender, EventArgs e )
        {
            // The setpoint text follows the icon's CSXFormat pattern rather than the knob's fixed
            // one-decimal format.
            txtSetpoint.Text = String.Format( System.Globalization.NumberFormatInfo.InvariantInfo, m_icon.CSXFormat, knobSetpoint.Value );
        }

        void txtManual_LostFocus( object sender, RoutedEventArgs e )
        {
            double newval = new double();

            // Text that does not parse is left in the box and the knob keeps its value; BeginWrite
            // reports the error later.
            if( Double.TryParse( txtManual.Text, System.Globalization.NumberStyles.Number, System.Globalization.NumberFormatInfo.InvariantInfo, out newval ) )
                knobManual.Value = newval;
        }

        void txtSetpoint_LostFocus( object sender, RoutedEventArgs e )
        {
            double newval = new double();

            if( Double.TryParse( txtSetpoint.Text, System.Globalization.NumberStyles.Number, System.Globalization.NumberFormatInfo.InvariantInfo, out newval ) )
                knobSetpoint.Value = newval;
        }
        #endregion

        #region Base class overrides

        /// <summary>
        /// Enables or disables every editable control together; the setpoint pair is left alone
        /// when the icon has no setpoint, so it stays disabled from Init.
        /// </summary>
        public void SetToModifyMode( bool state )
        {
            if(m_icon.UseSetpoint)
            {
                knobSetpoint.IsEnabled = state;
                txtSetpoint.IsEnabled = state;
            }
            knobManual.IsEnabled = state;
            txtManual.IsEnabled = state;
            txtTi.IsEnabled = state;
            txtBp.IsEnabled = state;
            txtYmin.IsEnabled = state;
            txtYmax.IsEnabled = state;
            txtWup.IsEnabled = state;
            chkAutoMan.IsEnabled = state;
        }

        /// <summary>
        /// Rebuilds the whole diagram from the m_ fields: first the X range, then the gridlines,
        /// scales and labels, the working-point line, the characteristic curve, and finally the Xwp
        /// badge and the two value markers that UpdateXY places.
        /// </summary>
        private void DrawFunctionDiagram()
        {
            // Everything is recreated, so the marker and badge fields point at new elements after
            // this line.
            functionDiagram.Children.Clear();
            double gridspacing = 5;

            // The X range is snapped outward to multiples of 5 around the ramp with some margin,
            // then widened by one more step if a ramp end would lie on or past an edge. Centered
            // example: Xwp 25 and band 10 give floor(10/5)*5 = 10 and ceil(40/5)*5 = 40, and the
            // ends 20 and 30 are inside, so the range stays 10 to 40.
            if( m_centerxp )
            {
                m_xmin = (Math.Floor( (m_xwp - 1.5 * m_band) / gridspacing ) * gridspacing);
                m_xmax = (Math.Ceiling( (m_xwp + 1.5 * m_band) / gridspacing ) * gridspacing);

                if( (m_xwp - m_band / 2) <= m_xmin )
                    m_xmin -= gridspacing;
                if( (m_xwp + m_band / 2) >= m_xmax )
                    m_xmax += gridspacing;
            }
            else
            {
                if( (!m_inverse) && (!m_centerxp) )
                {
                    // Rising ramp starting at Xwp: Xwp 25 and band 10 give a minimum of
                    // floor(25/5)*5 = 25 and a maximum of ceil(40/5)*5 = 40; since 25 is not
                    // strictly greater than the minimum, the minimum moves to 20.
                    m_xmin = (Math.Floor( (m_xwp) / gridspacing ) * gridspacing);
                    m_xmax = (Math.Ceiling( (m_xwp + 1.5 * m_band) / gridspacing ) * gridspacing);

                    if( (m_xwp) <= m_xmin )
                        m_xmin -= gridspacing;
                    if( (m_xwp + m_band) >= m_xmax )
                        m_xmax += gridspacing;
                }
                else
                    if( (m_inverse) && (!m_centerxp) )
                    {
                        // Falling ramp ending at Xwp: Xwp 25 and band 10 give a minimum of 10 and
                        // a maximum of ceil(25/5)*5 = 25, which equals Xwp, so the maximum moves
                        // to 30.
                        m_xmin = (Math.Floor( (m_xwp - 1.5 * m_band) / gridspacing ) * gridspacing);
                        m_xmax = (Math.Ceiling( (m_xwp) / gridspacing ) * gridspacing);

                        if( (m_xwp - m_band) <= m_xmin )
                            m_xmin -= gridspacing;
                        if( (m_xwp) >= m_xmax )
                            m_xmax += gridspacing;
                    }
            }

            // Green gradient and dark green border shared by the Xwp badge and both marker arrows.
            GradientStopCollection gsc = new GradientStopCollection();
            GradientStop gs = new GradientStop();
            gs.Color = Color.FromArgb( 208, 0, 111, 0 );
            gsc.Add( gs );
            gs = new GradientStop();
            gs.Color = Color.FromArgb( 208, 0, 159, 0 );
            gsc.Add( gs );
            LinearGradientBrush lgb = new LinearGradientBrush( gsc, 45 );

            SolidColorBrush bordercolor = new SolidColorBrush( Color.FromArgb( 255, 0, 79, 0 ) );

            // Grid
            int counter = 0;
            Line line;
            TextBlock text;
            // Eleven horizontal lines for 0 to 100 percent in steps of 10; the 0 line is black and
            // acts as the X axis, and the others are light grey.
            for( double i = 0; i <= 100; i += 10 )
            {
                // Grid lines
                line = new Line();
                if( (i == 0) )
                    line.Stroke = new SolidColorBrush( Colors.Black );
                else
                    line.Stroke = new SolidColorBrush( Color.FromArgb( 255, 240, 240, 240 ) );
                line.X1 = XtoP( m_xmin );
                line.StrokeThickness = 1;
                line.Y1 = YtoP( i );
                line.X2 = XtoP( m_xmax );
                line.Y2 = YtoP( i );
                functionDiagram.Children.Add( line );

                // Y-Text
                text = new TextBlock();
                text.Text = String.Format( "{0:0}", i );
                text.VerticalAlignment = VerticalAlignment.Center;
                text.TextAlignment = TextAlignment.Left;
                text.FontSize = 10;
                text.Height = 15;
                text.Width = 18;
                text.Foreground = new SolidColorBrush( Colors.Black );
                // Y labels sit just right of the plot, beside the right edge at m_xmax, and are
                // shifted up by about half their 15-pixel height to centre them on the line.
                text.SetValue( Canvas.LeftProperty, XtoP( m_xmax ) + 9 );
                text.SetValue( Canvas.TopProperty, YtoP( i ) - 7 );
                functionDiagram.Children.Add( text );

                // scalelines
                line = new Line();
                line.Stroke = new SolidColorBrush( Colors.Black );
                line.X1 = XtoP( m_xmax );
                line.StrokeThickness = 1;
                line.Y1 = YtoP( i );

                // Ticks alternate in length: even counts (0, 20, 40 and so on) get 8 pixels and
                // odd counts get 5.
                if( counter % 2 != 0 )
                    line.X2 = XtoP( m_xmax ) + 5;
                else
                    line.X2 = XtoP( m_xmax ) + 8;

                line.Y2 = YtoP( i );
                functionDiagram.Children.Add( line );
                counter++;
            }

            double xwidth = gridspacing;
            // The X axis is split into ten equal steps, so the step follows the snapped range (10
            // to 40 gives a step of 3).
            xwidth = (m_xmax - m_xmin) / 10;

            counter = 0;

            // X-Axis
            for( double i = m_xmin; i <= m_xmax; i += xwidth )
            {
                // Grid lines
                line = new Line();
                // The vertical line at m_xmax is drawn black as the right-hand frame, and the
                // others are grey.
                if( i == m_xmax )
                    line.Stroke = new SolidColorBrush( Colors.Black );
                else
                    line.Stroke = new SolidColorBrush( Color.FromArgb( 255, 240, 240, 240 ) );
                line.StrokeThickness = 1;
                line.X1 = XtoP( i );
                line.Y1 = YtoP( 0 );
                line.X2 = XtoP( i );
                line.Y2 = YtoP( 100 );
                functionDiagram.Children.Add( line );

                // X-Text
                text = new TextBlock();
                text.Text = String.Format( "{0:0.0}", i );
                text.VerticalAlignment = VerticalAlignment.Center;
                text.TextAlignment = TextAlignment.Center;
                text.FontSize = 10;
                text.Height = 15;
                // Each X label is one step wide in pixels and centred on its tick, so neighbouring
                // labels meet without overlapping.
                text.Width = Math.Abs( XtoP( m_xmin + xwidth ) - XtoP( m_xmin ) );
                text.Foreground = new SolidColorBrush( Colors.Black );
                text.SetValue( Canvas.LeftProperty, XtoP( i ) - text.Width / 2 );
                text.SetValue( Canvas.TopProperty, YtoP( 0 ) + 6 );
                functionDiagram.Children.Add( text );

                // scalelines
                line = new Line();
                line.Stroke = new SolidColorBrush( Colors.Black );
                line.StrokeThickness = 1;
                line.X1 = XtoP( i );
                line.X2 = XtoP( i );
                line.Y2 = YtoP( 0 );

                if( counter % 2 != 0 )
                    line.Y1 = YtoP( 0 ) + 4;
                else
                    line.Y1 = YtoP( 0 ) + 7;

                functionDiagram.Children.Add( line );
                counter++;
            }

            // Name of X
            text = new TextBlock();
            // The unit is appended in brackets only when the icon has an X unit.
            text.Text = Strings.STRING_REGULATEDVARIABLE + ((m_icon.XUM != null) ? " (" + m_icon.XUM + ")" : "");
            text.VerticalAlignment = VerticalAlignment.Center;
            text.TextAlignment = TextAlignment.Center;
            text.FontSize = 10;
            text.Height = 15;
            text.Width = functionDiagram.Width - 20;
            text.Foreground = new SolidColorBrush( Colors.Black );
            text.SetValue( Canvas.LeftProperty, functionDiagram.Width / 2 - text.Width / 2 );
            text.SetValue( Canvas.TopProperty, YtoP( 0 ) + 17 );
            functionDiagram.Children.Add( text );

            // Xwp
            line = new Line();
            // Yellow vertical line marking the working point Xwp across the full 0 to 100 height.
            line.Stroke = new SolidColorBrush( Colors.Yellow );
            line.StrokeThickness = 1;
            line.X1 = XtoP( m_xwp );
            line.Y1 = YtoP( 0 );
            line.X2 = XtoP( m_xwp );
            line.Y2 = YtoP( 100 );
            functionDiagram.Children.Add( line );

            // Action (direct,inverse)
            Polyline pline = new Polyline();
            pline.StrokeThickness = 3;
            // The four cases come from m_inverse and m_centerxp. Direct (blue) curves run from
            // Ymin to Ymax, and inverse (red) curves run from Ymax to Ymin. The flat parts reach
            // the axis edges. A centered ramp spans Xwp plus or minus half the band, and an
            // uncentered one spans the full band on one side of Xwp.
            if( (!m_inverse) && (m_centerxp) )
            {
                pline.Stroke = new SolidColorBrush( Colors.Blue );
                pline.Points.Add( new Point( XtoP( m_xmin ), YtoP( m_ymin ) ) );
                pline.Points.Add( new Point( XtoP( m_xwp - m_band / 2 ), YtoP( m_ymin ) ) );
                pline.Points.Add( new Point( XtoP( m_xwp + m_band / 2 ), YtoP( m_ymax ) ) );
                pline.Points.Add( new Point( XtoP( m_xmax ), YtoP( m_ymax ) ) );
            }
            else
                if( (!m_inverse) && (!m_centerxp) )
                {
                    pline.Stroke = new SolidColorBrush( Colors.Blue );
                    pline.Points.Add( new Point( XtoP( m_xmin ), YtoP( m_ymin ) ) );
                    pline.Points.Add( new Point( XtoP( m_xwp ), YtoP( m_ymin ) ) );
                    pline.Points.Add( new Point( XtoP( m_xwp + m_band ), YtoP( m_ymax ) ) );
                    pline.Points.Add( new Point( XtoP( m_xmax ), YtoP( m_ymax ) ) );
                }
                else
                    if( (m_inverse) && (m_centerxp) )
                    {
                        pline.Stroke = new SolidColorBrush( Colors.Red );
                        pline.Points.Add( new Point( XtoP( m_xmin ), YtoP( m_ymax ) ) );
                        pline.Points.Add( new Point( XtoP( m_xwp - m_band / 2 ), YtoP( m_ymax ) ) );
                        pline.Points.Add( new Point( XtoP( m_xwp + m_band / 2 ), YtoP( m_ymin ) ) );
                        pline.Points.Add( new Point( XtoP( m_xmax ), YtoP( m_ymin ) ) );
                    }
                    else
                        if( (m_inverse) && (!m_centerxp) )
                        {
                            pline.Stroke = new SolidColorBrush( Colors.Red );
                            pline.Points.Add( new Point( XtoP( m_xmin ), YtoP( m_ymax ) ) );
                            pline.Points.Add( new Point( XtoP( m_xwp - m_band ), YtoP( m_ymax ) ) );
                            pline.Points.Add( new Point( XtoP( m_xwp ), YtoP( m_ymin ) ) );
                            pline.Points.Add( new Point( XtoP( m_xmax ), YtoP( m_ymin ) ) );
                        }
            // A disabled controller (State false) is drawn dimmed.
            if( !m_enable )
                pline.Opacity = 0.5;
            else
                pline.Opacity = 1;
            functionDiagram.Children.Add( pline );

            // Badge showing the Xwp value, 70 by 15 pixels, centred on the yellow line at the 50
            // percent height.
            m_xpborder = new Border();
            m_xpborder.Child = null;
            m_xpborder.BorderThickness = new Thickness( 1 );
            m_xpborder.BorderBrush = bordercolor;
            m_xpborder.Background = lgb;

            text = new TextBlock();
            text = new TextBlock();
            text.Text = "Xwp:" + string.Format( m_icon.CSXFormat + " " + m_icon.XUM, m_xwp );
            text.VerticalAlignment = VerticalAlignment.Bottom;
            text.TextAlignment = TextAlignment.Center;
            text.Margin = new Thickness( 0 );
            text.FontSize = 10;
            m_xpborder.Height = 15;
            text.Width = 70;
            m_xpborder.Width = 70;
            text.Foreground = new SolidColorBrush( Colors.White );
            m_xpborder.CornerRadius = new CornerRadius( 3 );
            m_xpborder.SetValue( Canvas.LeftProperty, XtoP( m_xwp ) - m_xpborder.Width / 2 );
            m_xpborder.SetValue( Canvas.TopProperty, YtoP( 50 ) - m_xpborder.Height / 2 );
            ( m_xpborder ).Child = text;
            functionDiagram.Children.Add( m_xpborder );

            // X marker: a 40 by 17 pentagon pointing up, with the value text over it. The text
            // must stay the grid's second child, because UpdateXY writes to Children[1].
            m_xgrid = new Grid();
            Canvas canv = new Canvas();
            m_xgrid.Children.Add( canv );
            Polygon arrow = new Polygon();
            arrow.Points.Add( new Point( 0, 5 ) );
            arrow.Points.Add( new Point( 20, 0 ) );
            arrow.Points.Add( new Point( 40, 5 ) );
            arrow.Points.Add( new Point( 40, 17 ) );
            arrow.Points.Add( new Point( 0, 17 ) );
            arrow.Points.Add( new Point( 0, 5 ) );
            arrow.StrokeThickness = 1;
            arrow.Stroke = bordercolor;
            arrow.Fill = lgb;
            canv.Background = null;
            m_xgrid.Width = 40;
            text = new TextBlock();
            text.VerticalAlignment = VerticalAlignment.Bottom;
            text.HorizontalAlignment = HorizontalAlignment.Center;
            text.TextAlignment = TextAlignment.Center;
            text.Margin = new Thickness( 0 );
            text.FontSize = 10;
            text.Width = 40;
            text.Height = 15;
            m_xgrid.Height = 18;
            text.Foreground = new SolidColorBrush( Colors.White );
            canv.Children.Add( arrow );
            m_xgrid.Children.Add( text );
            functionDiagram.Children.Add( m_xgrid );

            // Y marker: a 40 by 14 arrow pointing right, with the percent text over it; UpdateXY
            // also relies on the text being Children[1].
            m_ygrid = new Grid();
            Canvas canv2 = new Canvas();
            m_ygrid.Children.Add( canv2 );
            arrow = new Polygon();
            arrow.Points.Add( new Point( 0, 0 ) );
            arrow.Points.Add( new Point( 32, 0 ) );
            arrow.Points.Add( new Point( 40, 7 ) );
            arrow.Points.Add( new Point( 32, 14 ) );
            arrow.Points.Add( new Point( 0, 14 ) );
            arrow.Points.Add( new Point( 0, 0 ) );
            arrow.StrokeThickness = 1;
            arrow.Stroke = bordercolor;
            arrow.Fill = lgb;
            canv2.Background = null;
            text = new TextBlock();
            text.VerticalAlignment = VerticalAlignment.Center;
            text.HorizontalAlignment = HorizontalAlignment.Left;
            text.TextAlignment = TextAlignment.Left;
            text.Margin = new Thickness( 2, -2, 0, 0 );
            text.FontSize = 10;
            m_ygrid.Height = 15;
            m_ygrid.Width = 45;
            text.Foreground = new SolidColorBrush( Colors.White );
            canv2.Children.Add( arrow );
            m_ygrid.Children.Add( text );
            functionDiagram.Children.Add( m_ygrid );
            // Places the new markers right away, so a redraw alone is enough to show the current X
            // and Y.
            UpdateXY();
        }

        /// <summary>
        /// Maps an X value linearly onto the canvas width minus 45 pixels, starting 20 pixels from
        /// the left. With a width of 345 and a range of 10 to 40, the scale is 300/30 = 10 pixels
        /// per unit, so X = 25 maps to 150 + 20 = 170. The range must not be empty, because m_xmax
        /// - m_xmin is the divisor.
        /// </summary>
        private double XtoP( double x )
        {
            return (((functionDiagram.Width - 45) / (m_xmax - m_xmin)) * (x - m_xmin)) + 20;
        }

        /// <summary>
        /// Maps a percentage onto the canvas height minus 45 pixels, inverted so that 100 is at the
        /// top, 10 pixels down. With a height of 245, each percent is 2 pixels, so 100 maps to 10
        /// and 0 maps to 210.
        /// </summary>
        private double YtoP( double y )
        {
            return (((functionDiagram.Height - 45) / 100) * (100 - y)) + 10;
        }

        /// <summary>
        /// Moves and relabels the X and Y markers from m_x and m_y. It relies on
        /// DrawFunctionDiagram having built both markers in the same call, so checking m_xgrid
        /// alone also covers m_ygrid.
        /// </summary>
        public void UpdateXY()
        {
            if( m_xgrid == null )
                return;

            // The X marker hangs 20 pixels below the line for the current output minimum.
            m_xgrid.SetValue( Canvas.TopProperty, YtoP( m_ymin ) + 20 );

            // When the X item reports out-of-limits quality, the marker shows FS+ or FS- instead
            // of a number, is pinned 5 pixels past the right or left edge, and is dimmed.
            if( m_itemX != null && RuntimeHelper.QualityIsOutOffLimitsHi( m_itemX.Quality ) )
            {
                (m_xgrid.Children[1] as TextBlock).Text = "FS+";
                m_xgrid.SetValue( Canvas.LeftProperty, XtoP( m_xmax ) - m_xgrid.Width / 2 + 5 );
                m_xgrid.Opacity = 0.6;
            }
            else
                if( m_itemX != null && RuntimeHelper.QualityIsOutOffLimitsLow( m_itemX.Quality ) )
                {
                    (m_xgrid.Children[1] as TextBlock).Text = "FS-";
                    m_xgrid.SetValue( Canvas.LeftProperty, XtoP( m_xmin ) - m_xgrid.Width / 2 - 5 );
                    m_xgrid.Opacity = 0.6;
                }
                else
                {
                    (m_xgrid.Children[1] as TextBlock).Text = string.Format( m_icon.CSXFormat + " " + m_icon.XUM, m_x );

                    // A value outside the drawn X range is pinned to the nearer edge and dimmed,
                    // so the marker never leaves the plot area.
                    if( m_x < m_xmin || m_x > m_xmax )
                    {
                        if( m_x < m_xmin )
                            m_xgrid.SetValue( Canvas.LeftProperty, XtoP( m_xmin ) - m_xgrid.Width / 2 - 5 );
                        else
                            m_xgrid.SetValue( Canvas.LeftProperty, XtoP( m_xmax ) - m_xgrid.Width / 2 + 5 );

                        m_xgrid.Visibility = Visibility.Visible;
                        m_xgrid.Opacity = 0.6;
                    }
                    else
                    {
                        m_xgrid.SetValue( Canvas.LeftProperty, XtoP( m_x ) - m_xgrid.Width / 2 );
                        m_xgrid.Visibility = Visibility.Visible;
                        m_xgrid.Opacity = 1;
                    }
                }

            // The Y marker sits at the left border with its centre on the live output level.
            m_ygrid.SetValue( Canvas.LeftProperty, -4 );
            m_ygrid.SetValue( Canvas.TopProperty, YtoP( m_y ) - m_ygrid.Height / 2 );
            (m_ygrid.Children[1] as TextBlock).Text = String.Format( "{0:0} %", m_y );
        }

        #endregion

        #region OPC stuff

        /// <summary>
        /// Takes the OPC item ID from the icon's binding, on TextProperty or else on
        /// IsAutomaticProperty. It keeps the part before the first "[" as the group prefix, so an
        /// ID such as "A.B[X]" gives "A.B". That ID must contain a "[" for the Substring call to
        /// succeed. Each member is then requested as prefix plus "[Name]".
        /// </summary>
        private void BeginUpdate()
        {
            // get the current tag
            BindingExpression be = m_icon.GetBindingExpression( PID.TextProperty );
            if( be == null )
                be = m_icon.GetBindingExpression( PID.IsAutomaticProperty );

            if( be != null )
            {
                SEBinding SEBind = be.ParentBinding as SEBinding;

                if( SEBind != null )
                {
                    // Extract group ptr for PID
                    m_tagGroup = SEBind.ItemID.Substring( 0, SEBind.ItemID.IndexOf( "[" ) );

                    // The group is stored on the DialogBase helper, where OnDataChanged,
                    // BeginWrite and ContinueDataChanged reach it.
                    m_parentclass.CurrentOPCGroup = new OPCGroup();
                    m_parentclass.CurrentOPCGroup.UpdateRate = 2000;

                    List<OPCItem> opclist = new List<OPCItem>();

                    OPCItem newopcitem;

                    // Xp is only requested when the icon uses a setpoint, and Windup only when it
                    // is extended; those two fields may therefore stay unresolved, and Init hides
                    // or disables their controls for the same conditions.
                    if( m_icon.UseSetpoint )
                    {
                        newopcitem = new OPCItem( m_tagGroup + "[Xp]" );
                        newopcitem.RequestedDataType = SelriVo.IO.OPCNet.OPCNetTypeCode.VTFloat;
                        opclist.Add( newopcitem );
                    }

                    newopcitem = new OPCItem( m_tagGroup + "[Xwp]" );
                    newopcitem.RequestedDataType = SelriVo.IO.OPCNet.OPCNetTypeCode.VTFloat;
                    opclist.Add( newopcitem );
                    newopcitem = new OPCItem( m_tagGroup + "[X]" );
                    newopcitem.RequestedDataType = SelriVo.IO.OPCNet.OPCNetTypeCode.VTFloat;
                    opclist.Add( newopcitem );
                    newopcitem = new OPCItem( m_tagGroup + "[Y]" );
                    newopcitem.RequestedDataType = SelriVo.IO.OPCNet.OPCNetTypeCode.VTFloat;
                    opclist.Add( newopcitem );
                    newopcitem = new OPCItem( m_tagGroup + "[Ymin]" );
                    newopcitem.RequestedDataType = SelriVo.IO.OPCNet.OPCNetTypeCode.VTFloat;
                    opclist.Add( newopcitem );
                    newopcitem = new OPCItem( m_tagGroup + "[Ymax]" );
                    newopcitem.RequestedDataType = SelriVo.IO.OPCNet.OPCNetTypeCode.VTFloat;
                    opclist.Add( newopcitem );
                    newopcitem = new OPCItem( m_tagGroup + "[Yman]" );
                    newopcitem.RequestedDataType = SelriVo.IO.OPCNet.OPCNetTypeCode.VTFloat;
                    opclist.Add( newopcitem );
                    newopcitem = new OPCItem( m_tagGroup + "[Ti]" );
                    newopcitem.RequestedDataType = SelriVo.IO.OPCNet.OPCNetTypeCode.VTFloat;
                    opclist.Add( newopcitem );

                    if( m_icon.Extended )
                    {
                        newopcitem = new OPCItem( m_tagGroup + "[Windup]" );
                        newopcitem.RequestedDataType = SelriVo.IO.OPCNet.OPCNetTypeCode.VTFloat;
                        opclist.Add( newopcitem );
                    }

                    newopcitem = new OPCItem( m_tagGroup + "[Bp]" );
                    newopcitem.RequestedDataType = SelriVo.IO.OPCNet.OPCNetTypeCode.VTFloat;
                    opclist.Add( newopcitem );
                    // Inv, AutoMan and State are requested as booleans, and all other items as
                    // floats.
                    newopcitem = new OPCItem( m_tagGroup + "[Inv]" );
                    newopcitem.RequestedDataType = SelriVo.IO.OPCNet.OPCNetTypeCode.VTBoolean;
                    opclist.Add( newopcitem );
                    newopcitem = new OPCItem( m_tagGroup + "[AutoMan]" );
                    newopcitem.RequestedDataType = SelriVo.IO.OPCNet.OPCNetTypeCode.VTBoolean;
                    opclist.Add( newopcitem );
                    newopcitem = new OPCItem( m_tagGroup + "[State]" );
                    newopcitem.RequestedDataType = SelriVo.IO.OPCNet.OPCNetTypeCode.VTBoolean;
                    opclist.Add( newopcitem );

                    // Both handlers are attached before the items are added and the group is
                    // created, so no completion or data event can be missed.
                    m_parentclass.CurrentOPCGroup.DataChanged += new OPCGroup.DataChangedDelegate( OnDataChanged );
                    m_parentclass.CurrentOPCGroup.CreateGroupCompleted += new OPCGroup.CreateGroupCompletedDelegate( OnCreateGroupCompleted );
                    m_parentclass.CurrentOPCGroup.AddItems( opclist );
                    m_parentclass.CurrentOPCGroup.Create("");
                }
            }
        }

        /// <summary>
        /// Runs on each data update from the group and copies good item values into the controls
        /// and the diagram fields. Fields whose item is not good turn red and keep their last shown
        /// text.
        /// </summary>
        public void OnDataChanged( object sender, OPCGroup.DataChangedEventArgs e )
        {
            // Updates are ignored while the user edits, so incoming values do not overwrite typed
            // input; both early returns leave before the ContinueDataChanged call at the end.
            if( m_parentclass.Modifymode )
                return;

            // While any item's quality is still uncertain, only a reading-data message is shown.
            if( DialogBase.QualityIsUncertain( m_parentclass.CurrentOPCGroup.Items.ToArray() ) )
            {
                m_parentclass.ProgressPanel.ProgressMessage = Strings.MESSAGE_READINGDATA;
                return;
            }

            // Enable and inversion only change the curve's look, so they have no text box to mark
            // red.
            if( DialogBase.ItemCreatedAndQualityIsGood( m_itemE ) )
            {
                m_enable = (bool)m_itemE.Value;
                ledE.IsOn = m_enable;
            }

            if( DialogBase.ItemCreatedAndQualityIsGood( m_itemEI ) )
                m_inverse = (bool)m_itemEI.Value;

            // Ymin, Ymax and Bp both fill their text boxes and feed the diagram fields; Xwp
            // further down feeds only the diagram.
            if( DialogBase.ItemCreatedAndQualityIsGood( m_itemYmin ) )
            {
                txtYmin.Text = String.Format( System.Globalization.NumberFormatInfo.InvariantInfo, "{0:0}", m_itemYmin.Value );
                txtYmin.Background = new SolidColorBrush( Colors.White );
                m_ymin = (double)m_itemYmin.Value;
            }
            else
                txtYmin.Background = new SolidColorBrush( Colors.Red );

            if( DialogBase.ItemCreatedAndQualityIsGood( m_itemYmax ) )
            {
                txtYmax.Text = String.Format( System.Globalization.NumberFormatInfo.InvariantInfo, "{0:0}", m_itemYmax.Value );
                txtYmax.Background = new SolidColorBrush( Colors.White );
                m_ymax = (double)m_itemYmax.Value;
            }
            else
                txtYmax.Background = new SolidColorBrush( Colors.Red );

            if( DialogBase.ItemCreatedAndQualityIsGood( m_itemBp ) )
            {
                txtBp.Text = String.Format( System.Globalization.NumberFormatInfo.InvariantInfo, m_icon.CSXFormat, m_itemBp.Value );
                txtBp.Background = new SolidColorBrush( Colors.White );
                m_band = (double)m_itemBp.Value;
            }
            else
                txtBp.Background = new SolidColorBrush( Colors.Red );

            if( DialogBase.ItemCreatedAndQualityIsGood( m_itemXwp ) )
                m_xwp = (double)m_itemXwp.Value;

            // The checkbox and its LED are both set from the AutoMan item.
            if( DialogBase.ItemCreatedAndQualityIsGood( m_itemAutoMan ) )
            {
                chkAutoMan.IsChecked = (bool)(m_itemAutoMan.Value);
                ledAutoMan.IsOn = chkAutoMan.IsChecked == true;
            }

            // Setting the knobs also goes through their ValueChanged handlers, which write the
            // matching text boxes.
            if( DialogBase.ItemCreatedAndQualityIsGood( m_itemYman ) )
                knobManual.Value = (double)m_itemYman.Value;

            if( DialogBase.ItemCreatedAndQualityIsGood( m_itemXp ) )
                knobSetpoint.Value = (double)m_itemXp.Value;

            if( DialogBase.ItemCreatedAndQualityIsGood( m_itemTi ) )
            {
                txtTi.Text = String.Format( System.Globalization.NumberFormatInfo.InvariantInfo, "{0:0}", m_itemTi.Value );
                txtTi.Background = new SolidColorBrush( Colors.White );
            }
            else
            {
                // An uncertain Ti is shown as "0" and keeps its current background, unlike a bad
                // Ti, which turns the box red.
                if( DialogBase.ItemCreatedAndQualityIsUncertain( m_itemTi ) )
                {
                    txtTi.Text = "0";
                }
                else
                    txtTi.Background = new SolidColorBrush( Colors.Red );
            }

            if( DialogBase.ItemCreatedAndQualityIsGood( m_itemWup ) )
            {
                txtWup.Text = String.Format( System.Globalization.NumberFormatInfo.InvariantInfo, "{0:0}", m_itemWup.Value );
                txtWup.Background = new SolidColorBrush( Colors.White );
            }
            else
                txtWup.Background = new SolidColorBrush( Colors.Red );

            // Tracks whether a live X or Y value arrived in this update.
            bool drawreq = false;
            if( DialogBase.ItemCreatedAndQualityIsGood( m_itemX ) )
            {
                drawreq = true;
                m_x = (double)m_itemX.Value;
            }
            if( DialogBase.ItemCreatedAndQualityIsGood( m_itemY ) )
            {
                drawreq = true;
                m_y = (double)m_itemY.Value;
            }

            // The curve is only drawn when every value it depends on is good; otherwise DialogBase
            // draws its bad-data diagram in its place.
            if( DialogBase.QualityIsGood( m_itemBp, m_itemXwp, m_itemEI, m_itemE, m_itemYmin, m_itemYmax ) )
            {
                DrawFunctionDiagram();

                if( drawreq )
                {
                    UpdateXY();
                }
            }
            else
                DialogBase.DrawBadDiagram( functionDiagram );

            //now arm group again
            m_parentclass.ContinueDataChanged();
        }

        /// <summary>
        /// One-shot handler for group creation: it detaches itself first, which works with a fresh
        /// delegate because C# delegates with the same target and method compare equal.
        /// </summary>
        void OnCreateGroupCompleted( object sender, OPCGroup.CreateGroupCompletedEventArgs e )
        {
            m_parentclass.CurrentOPCGroup.CreateGroupCompleted -= new OPCGroup.CreateGroupCompletedDelegate( OnCreateGroupCompleted );

            // On success, each item is looked up by its full name, and a refresh is asked for so
            // that OnDataChanged runs with initial values; on failure, DialogBase shows a
            // communication error.
            if( e.Group.GroupCreated )
            {
                // extract opcitems from group
                m_itemX = e.Group.GetItem( m_tagGroup + "[X]" );
                m_itemY = e.Group.GetItem( m_tagGroup + "[Y]" );
                m_itemYmin = e.Group.GetItem( m_tagGroup + "[Ymin]" );
                m_itemYmax = e.Group.GetItem( m_tagGroup + "[Ymax]" );
                m_itemYman = e.Group.GetItem( m_tagGroup + "[Yman]" );
                m_itemXwp = e.Group.GetItem( m_tagGroup + "[Xwp]" );
                m_itemXp = e.Group.GetItem( m_tagGroup + "[Xp]" );
                m_itemBp = e.Group.GetItem( m_tagGroup + "[Bp]" );
                m_itemTi = e.Group.GetItem( m_tagGroup + "[Ti]" );
                m_itemWup = e.Group.GetItem( m_tagGroup + "[Windup]" );
                m_itemEI = e.Group.GetItem( m_tagGroup + "[Inv]" );
                m_itemE = e.Group.GetItem( m_tagGroup + "[State]" );
                m_itemAutoMan = e.Group.GetItem( m_tagGroup + "[AutoMan]" );

                // refresh up 
                e.Group.Refresh( "", true );
            }
            else
            {
                m_parentclass.ShowComError();
            }
        }

        /// <summary>
        /// Checks each edited field in a fixed order and adds an entry to the index-aligned items
        /// and values lists only when all of the following hold: the text parses as an invariant
        /// number, the item exists with good or uncertain quality (the setpoint needs good), the
        /// value differs from the item's current one, and the value is within its range. Failures
        /// are added to the helper's error list, and ContinueWrite gets both lists.
        /// </summary>
        public void BeginWrite()
        {
            // Errors from an earlier attempt are cleared so that only this pass is reported.
            m_parentclass.Errors.Clear();

            List<OPCItem> items = new List<OPCItem>();
            List<object> values = new List<object>();

            double newvalue = 0;

            // Holds the current Ymin unless Ymin itself is written in this pass, so Ymax is always
            // checked against the Ymin that will apply.
            double newXmin = m_ymin;

            // The setpoint is only checked when the icon uses one, and must lie within the icon's
            // MinSetpoint to MaxSetpoint range.
            if( m_icon.UseSetpoint )
            {
                if( Double.TryParse( txtSetpoint.Text, System.Globalization.NumberStyles.Number, System.Globalization.NumberFormatInfo.InvariantInfo, out newvalue ) )
                {
                    if( m_itemXp.ItemCreated && RuntimeHelper.QualityIsGood( m_itemXp.Quality ) && ( double ) m_itemXp.Value != newvalue )
                    {
                        if( newvalue >= m_icon.MinSetpoint && newvalue <= m_icon.MaxSetpoint )
                        {
                            items.Add( m_itemXp );
                            values.Add( newvalue );
                        }
                        else
                            m_parentclass.Errors.Add( new DialogError( Strings.ERROR_PID_XPLIMITSERROR, Strings.ERROR_NUMERICERROR, txtSetpoint ) );
                    }
                }
                else
                    m_parentclass.Errors.Add( new DialogError( Strings.ERROR_PID_XPERROR, Strings.ERROR_NUMERICERROR, txtSetpoint ) );
            }

            // Proportional band must be at least 0.1; any text that does not parse is reported,
            // whether or not the item exists.
            if( Double.TryParse( txtBp.Text, System.Globalization.NumberStyles.Number, System.Globalization.NumberFormatInfo.InvariantInfo, out newvalue ) )
            {
                if( m_itemBp.ItemCreated && RuntimeHelper.QualityIsGoodOrUncertain( m_itemBp.Quality ) && ( double ) m_itemBp.Value != newvalue )
                {
                    if( newvalue >= 0.1 )
                    {
                        items.Add( m_itemBp );
                        values.Add( newvalue );
                    }
                    else
                        m_parentclass.Errors.Add( new DialogError( Strings.ERROR_PID_BPLIMITSERROR, Strings.ERROR_NUMERICERROR, txtBp ) );
                }
            }
            else
                m_parentclass.Errors.Add( new DialogError( Strings.ERROR_PID_BPERROR, Strings.ERROR_NUMERICERROR, txtBp ) );

            // Integral time may be zero but not negative.
            if( Double.TryParse( txtTi.Text, System.Globalization.NumberStyles.Number, System.Globalization.NumberFormatInfo.InvariantInfo, out newvalue ) )
            {
                if( m_itemTi.ItemCreated && RuntimeHelper.QualityIsGoodOrUncertain( m_itemTi.Quality ) && ( double ) m_itemTi.Value != newvalue )
                {
                    if( newvalue >= 0 )
                    {
                        items.Add( m_itemTi );
                        values.Add( newvalue );
                    }
                    else
                        m_parentclass.Errors.Add( new DialogError( Strings.ERROR_PID_TILIMITSERROR, Strings.ERROR_NUMERICERROR, txtTi ) );
                }
            }
            else
                m_parentclass.Errors.Add( new DialogError( Strings.ERROR_PID_TIERROR, Strings.ERROR_NUMERICERROR, txtTi ) );

            // Windup is checked only for extended icons, in the 0 to 100 range.
            if( m_icon.Extended )
            {
                if( Double.TryParse( txtWup.Text, System.Globalization.NumberStyles.Number, System.Globalization.NumberFormatInfo.InvariantInfo, out newvalue ) )
                {
                    if( m_itemWup.ItemCreated && RuntimeHelper.QualityIsGoodOrUncertain( m_itemWup.Quality ) && ( double ) m_itemWup.Value != newvalue )
                    {
                        if( newvalue >= 0 && newvalue <= 100 )
                        {
                            items.Add( m_itemWup );
                            values.Add( newvalue );
                        }
                        else
                            m_parentclass.Errors.Add( new DialogError( String.Format( Strings.ERROR_PID_YLIMITSERROR, Strings.STRING_PID_WINDUP ), Strings.ERROR_NUMERICERROR, txtWup ) );
                    }
                }
                else
                    m_parentclass.Errors.Add( new DialogError( String.Format( Strings.ERROR_PID_BPERROR, Strings.STRING_PID_WINDUP ), Strings.ERROR_NUMERICERROR, txtWup ) );
            }

            // Manual output is a percentage from 0 to 100.
            if( Double.TryParse( txtManual.Text, System.Globalization.NumberStyles.Number, System.Globalization.NumberFormatInfo.InvariantInfo, out newvalue ) )
            {
                if( m_itemYman.ItemCreated && RuntimeHelper.QualityIsGoodOrUncertain( m_itemYman.Quality ) && (double)m_itemYman.Value != newvalue )
                {
                    if( newvalue >= 0 && newvalue <= 100 )
                    {
                        items.Add( m_itemYman );
                        values.Add( newvalue );
                    }
                    else
                        m_parentclass.Errors.Add( new DialogError( String.Format( Strings.ERROR_PID_YLIMITSERROR, Strings.STRING_MANUAL ), Strings.ERROR_NUMERICERROR, txtManual ) );
                }
            }
            else
                m_parentclass.Errors.Add( new DialogError( String.Format( Strings.ERROR_PID_BPERROR, Strings.STRING_MANUAL ), Strings.ERROR_NUMERICERROR, txtManual ) );

            // Ymin is checked before Ymax on purpose, so that a Ymin being written in this pass is
            // the one Ymax is compared with.
            if( Double.TryParse( txtYmin.Text, System.Globalization.NumberStyles.Number, System.Globalization.NumberFormatInfo.InvariantInfo, out newvalue ) )
            {
                if( m_itemYmin.ItemCreated && RuntimeHelper.QualityIsGoodOrUncertain( m_itemYmin.Quality ) && ( double ) m_itemYmin.Value != newvalue )
                {
                    if( newvalue >= 0 && newvalue <= 100 )
                    {
                        // Example: with a current Ymin of 10, entering Ymin 30 and Ymax 20 queues
                        // Ymin and then rejects Ymax, because 20 is not greater than 30.
                        newXmin = newvalue;
                        items.Add( m_itemYmin );
                        values.Add( newvalue );
                    }
                    else
                        m_parentclass.Errors.Add( new DialogError( String.Format( Strings.ERROR_PID_YLIMITSERROR, Strings.STRING_PID_YMIN ), Strings.ERROR_NUMERICERROR, txtYmin ) );
                }
            }
            else
                m_parentclass.Errors.Add( new DialogError( String.Format( Strings.ERROR_PID_BPERROR, Strings.STRING_PID_YMIN ), Strings.ERROR_NUMERICERROR, txtYmin ) );

            if( Double.TryParse( txtYmax.Text, System.Globalization.NumberStyles.Number, System.Globalization.NumberFormatInfo.InvariantInfo, out newvalue ) )
            {
                if( m_itemYmax.ItemCreated && RuntimeHelper.QualityIsGoodOrUncertain( m_itemYmax.Quality ) && ( double ) m_itemYmax.Value != newvalue )
                {
                    if( newvalue >= 0 && newvalue <= 100 )
                    {
                        // Ymax must be strictly greater than the Ymin that will apply.
                        if( newvalue > newXmin )
                        {
                            items.Add( m_itemYmax );
                            values.Add( newvalue );
                        }
                        else
                            m_parentclass.Errors.Add( new DialogError( Strings.ERROR_PID_YMINMAXLIMITSERROR, Strings.ERROR_NUMERICERROR, txtYmax ) );
                    }
                    else
                        m_parentclass.Errors.Add( new DialogError( String.Format( Strings.ERROR_PID_YLIMITSERROR, Strings.STRING_PID_YMAX ), Strings.ERROR_NUMERICERROR, txtYmax ) );
                }
            }
            else
                m_parentclass.Errors.Add( new DialogError( String.Format( Strings.ERROR_PID_BPERROR, Strings.STRING_PID_YMAX ), Strings.ERROR_NUMERICERROR, txtYmax ) );

            // The auto/manual flag is written only when the checkbox differs from the item; its
            // text field is not parsed, so it can add no error.
            if( m_itemAutoMan.ItemCreated && RuntimeHelper.QualityIsGoodOrUncertain( m_itemAutoMan.Quality ) && ( bool ) m_itemAutoMan.Value != ( bool ) chkAutoMan.IsChecked )
            {
                items.Add( m_itemAutoMan );
                values.Add( chkAutoMan.IsChecked );
            }

            //now really write stuff, error display is being managed by DialogBase class
            m_parentclass.ContinueWrite( items, values );
        }

        #endregion

        /// <summary>
        /// Parameterless constructor that only loads the layout.
        /// </summary>
        public PIDDialog()
        {
            InitializeComponent();
            // Init reads the icon, which only the other constructor gives.
            if (m_icon != null) Init();
        }

        /// <summary>
        /// The icon is stored before InitializeComponent and Init because Init reads it throughout.
        /// </summary>
        public PIDDialog( PID icon )
        {
            m_icon = icon;
            InitializeComponent();
            Init();
        }
    }
}
