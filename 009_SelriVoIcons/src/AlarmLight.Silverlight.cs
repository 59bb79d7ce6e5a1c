/*
 * An alarm-lamp icon whose look is driven by three dependency properties: IsOn, Blink and
 * BlinkSpeed. Changes to any of them lead to SetIsOnValue (for BlinkSpeed, only with an in-range
 * value and a found storyboard). SetIsOnValue either runs the "FlashStoryBoard" resource, stops it
 * and clears the shadow layer, or stops it and shows the shadow layer at 0.7 opacity. Resizing
 * picks one of three stroke and margin sets so the rings and lamp scale with the control. The
 * AddOtherItems pair derives an extra "_Trace]" item ID from a bound item ID, and a left click can
 * open an AlarmLightDialog.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Media.Animation;
using System.Windows.Data;

using SelriVo.Runtime;

namespace SelriVo.Icons
{
    public partial class AlarmLight : IconBase
    {
        /// <summary>
        /// Defaults to false; any change re-evaluates the lamp through SetIsOnValue.
        /// </summary>
        public static readonly DependencyProperty IsOnProperty =
            DependencyProperty.Register("IsOn", typeof(bool),
             typeof(AlarmLight), new PropertyMetadata(false, OnIsOnChanged));

        public static readonly DependencyProperty BlinkProperty =
            DependencyProperty.Register("Blink", typeof(bool),
             typeof(AlarmLight), new PropertyMetadata(false, OnBlinkChanged));

        /// <summary>
        /// Defaults to 1.0 and is copied into the storyboard's SpeedRatio, but only when strictly
        /// between 0 and 10.
        /// </summary>
        public static readonly DependencyProperty BlinkSpeedProperty =
            DependencyProperty.Register("BlinkSpeed", typeof(double), typeof(AlarmLight),
            new PropertyMetadata(1.0, OnBlinkSpeedChanged));

        public AlarmLight()
        {
            InitializeComponent();
            Init();
        }

        /// <summary>
        /// Runs from the constructor after InitializeComponent, so the named parts the handlers
        /// touch already exist.
        /// </summary>
        private void Init()
        {
            this.MouseLeftButtonDown+=new MouseButtonEventHandler(OnMouseLeftButtonDown);
            this.SizeChanged += new SizeChangedEventHandler(AlarmLight_SizeChanged);            
        }

        void AlarmLight_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            // Both dimensions must be within a limit, so a 40x80 control fails the first test and
            // the second (80 > 60) and gets the large set.
            if (e.NewSize.Width <= 40 && e.NewSize.Height <= 40)
            {
                // Margins step by the stroke thickness: outer ring at one thickness, inner ring at
                // two, lamp and shadow at three.
                border1.StrokeThickness = 1;
                border2.StrokeThickness = 1;
                border1.Margin = new Thickness(1);
                border2.Margin = new Thickness(2);
                lamp.Margin = new Thickness(3);
                shadowlamp.Margin = new Thickness(3);
            }
            else if (e.NewSize.Width <= 60 && e.NewSize.Height <= 60)
            {
                border1.StrokeThickness = 1.5;
                border2.StrokeThickness = 1.5;
                border1.Margin = new Thickness(1.5);
                border2.Margin = new Thickness(3);
                lamp.Margin = new Thickness(4.5);
                shadowlamp.Margin = new Thickness(4.5);
            }
            else
            {
                border1.StrokeThickness = 2;
                border2.StrokeThickness = 2;
                border1.Margin = new Thickness(2);
                border2.Margin = new Thickness(4);
                lamp.Margin = new Thickness(6);
                shadowlamp.Margin = new Thickness(6);
            }        
        }
    
        public bool IsOn
        {
            get { return (bool)GetValue(IsOnProperty); }
            set { SetValue(IsOnProperty, value); }
        }

        public bool Blink
        {
            get { return (bool)GetValue(BlinkProperty); }
            set { SetValue(BlinkProperty, value); }
        }

        public double BlinkSpeed
        {
            get { return (double)GetValue(BlinkSpeedProperty); }
            set { SetValue(BlinkSpeedProperty, value); }
        }



        public static void OnIsOnChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            AlarmLight icon = (AlarmLight)d;
            icon.SetIsOnValue();
        }

        public static void OnBlinkChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            AlarmLight icon = (AlarmLight)d;
            icon.SetIsOnValue();
        }

        public static void OnBlinkSpeedChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            AlarmLight icon = (AlarmLight)d;
            Storyboard story = (Storyboard)icon.Resources["FlashStoryBoard"];
            if (story != null)
            {
                // Out-of-range values, including 0 and negatives, leave SpeedRatio and the lamp
                // untouched although the property keeps the new value.
                if ((double)e.NewValue > 0 && (double)e.NewValue < 10)
                {
                    story.SpeedRatio = (double)e.NewValue;
                    icon.SetIsOnValue();
                }                
            }
        }

        /// <summary>
        /// On with Blink runs the storyboard; on without Blink stops it and hides the shadow; off
        /// stops it and shows the shadow at 0.7.
        /// </summary>
        private void SetIsOnValue()
        {
            
            Storyboard story = (Storyboard)Resources["FlashStoryBoard"];
            
            if (IsOn)
            {
                // The storyboard is looked up on each call, so a missing resource only skips the
                // animation steps.
                if ((story != null) && Blink == true)
                    story.Begin(this, true);
                else
                {
                    this.shadowlamp.Opacity = 0;
                    if (story != null)
                        story.Stop(this);                    
                }
            }
            else
            {
                if (story != null)
                    story.Stop(this);                
                this.shadowlamp.Opacity = 0.7;
            }
        }

        /// <summary>
        /// Only an SEBinding on IsOn whose ItemID contains "]" adds an item; a null list adds
        /// nothing.
        /// </summary>
        public override void AddOtherItems(ref List<string> items)
        {
            if (items != null)
            {

                SEBinding bind = null;
                System.Windows.Data.BindingExpression bindingExpression = GetBindingExpression(IsOnProperty);                
                if (bindingExpression != null)
                {
                    bind = bindingExpression.ParentBinding as SEBinding;
                    if (bind != null && bind.ItemID.Contains("]"))
                    {
                        // Keeps the text before the first "]", so "[Tank1]" yields "[Tank1_Trace]"
                        // and "[A]B" yields "[A_Trace]".
                        string otheritemID = bind.ItemID.Substring(0, bind.ItemID.IndexOf("]"));
                        items.Add(otheritemID + "_Trace]");
                    }
                }
            }
        }

        /// <summary>
        /// Same derivation from a raw ID; a null list, null ID or ID without "]" returns without
        /// adding.
        /// </summary>
        public static void AddOtherItems(string baseitemID, ref List<string> items)
        {           
            if (items == null || baseitemID == null || !baseitemID.Contains("]"))
                return;
            string otheritemID = baseitemID.Substring(0, baseitemID.IndexOf("]"));
            items.Add(otheritemID + "_Trace]");
        }


        /// <summary>
        /// Opens the dialog only outside design mode, when IsGlobalQualityGood is true and IsOn has
        /// a binding expression.
        /// </summary>
        private void OnMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            if (DesignMode)
            {
                // Leaves the click unhandled in design mode.
                e.Handled = false;
                return;
            }

            if (!IsGlobalQualityGood)
                return;
                        
            if ( GetBindingExpression(IsOnProperty) != null)
            {
                SelriVo.Icons.Dialogs.AlarmLightDialog alarmLightDialog = new SelriVo.Icons.Dialogs.AlarmLightDialog(this);
                alarmLightDialog.Show();
            }
        }
        
    }
}
