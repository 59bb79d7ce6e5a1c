// The base of every synoptic icon. The engine adds the
// ItemEntity of each bound property (AddItemEntity) and ItemEntity reports each change
// (BindingUpdated); the designer rotates, flips and frames icons; dialogs ask it for write rights.
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using SelriVo.Runtime;
using SelriVo.IO.OPCNet;

namespace SelriVo.Icons
{
    public class IconBase : UserControl
    {
        /// <summary>True while the icons are hosted by the designer rather than run.</summary>
        public static bool DesignMode;

        public delegate void LoginDelegate(bool userlogged);

        public static readonly DependencyProperty DescriptionProperty = DependencyProperty.Register("Description", typeof(string), typeof(IconBase), new PropertyMetadata("", OnTooltipChanged));
        public static readonly DependencyProperty HelpProperty = DependencyProperty.Register("Help", typeof(string), typeof(IconBase), new PropertyMetadata("", OnTooltipChanged));
        public static readonly DependencyProperty ShowTooltipProperty = DependencyProperty.Register("ShowTooltip", typeof(bool), typeof(IconBase), new PropertyMetadata(true, OnTooltipChanged));
        public static readonly DependencyProperty SelectableProperty = DependencyProperty.Register("Selectable", typeof(bool), typeof(IconBase), new PropertyMetadata(true));
        public static readonly DependencyProperty ShowSelectBorderProperty = DependencyProperty.Register("ShowSelectBorder", typeof(bool), typeof(IconBase), new PropertyMetadata(true));
        public static readonly DependencyProperty SecurityReadLevelProperty = DependencyProperty.Register("SecurityReadLevel", typeof(int), typeof(IconBase), new PropertyMetadata(0));
        public static readonly DependencyProperty SecurityWriteLevelProperty = DependencyProperty.Register("SecurityWriteLevel", typeof(int), typeof(IconBase), new PropertyMetadata(0));
        public static readonly DependencyProperty ReloginProperty = DependencyProperty.Register("Relogin", typeof(bool), typeof(IconBase), new PropertyMetadata(false));
        public static readonly DependencyProperty RotationAngleProperty = DependencyProperty.Register("RotationAngle", typeof(double), typeof(IconBase), new PropertyMetadata(0.0, OnTransformChanged));
        public static readonly DependencyProperty FlipHProperty = DependencyProperty.Register("FlipH", typeof(bool), typeof(IconBase), new PropertyMetadata(false, OnTransformChanged));
        public static readonly DependencyProperty FlipVProperty = DependencyProperty.Register("FlipV", typeof(bool), typeof(IconBase), new PropertyMetadata(false, OnTransformChanged));

        public string Description
        {
            get { return (string)GetValue(DescriptionProperty); }
            set { SetValue(DescriptionProperty, value); }
        }
        /// <summary>Help text for the operator, shown in the tooltip under the description.</summary>
        public string Help
        {
            get { return (string)GetValue(HelpProperty); }
            set { SetValue(HelpProperty, value); }
        }
        public bool ShowTooltip
        {
            get { return (bool)GetValue(ShowTooltipProperty); }
            set { SetValue(ShowTooltipProperty, value); }
        }
        /// <summary>At run time the icon shows the hand cursor under the mouse (and the select border, when ShowSelectBorder).</summary>
        public bool Selectable
        {
            get { return (bool)GetValue(SelectableProperty); }
            set { SetValue(SelectableProperty, value); }
        }
        public bool ShowSelectBorder
        {
            get { return (bool)GetValue(ShowSelectBorderProperty); }
            set { SetValue(ShowSelectBorderProperty, value); }
        }
        /// <summary>Lowest user level that sees the icon (the levels 006's editor offers: 0 to 255).</summary>
        public int SecurityReadLevel
        {
            get { return (int)GetValue(SecurityReadLevelProperty); }
            set { SetValue(SecurityReadLevelProperty, value); }
        }
        /// <summary>Lowest user level that may write through the icon.</summary>
        public int SecurityWriteLevel
        {
            get { return (int)GetValue(SecurityWriteLevelProperty); }
            set { SetValue(SecurityWriteLevelProperty, value); }
        }
        /// <summary>Ask the user to log in again before each write.</summary>
        public bool Relogin
        {
            get { return (bool)GetValue(ReloginProperty); }
            set { SetValue(ReloginProperty, value); }
        }
        public double RotationAngle
        {
            get { return (double)GetValue(RotationAngleProperty); }
            set { SetValue(RotationAngleProperty, value); }
        }
        public bool FlipH
        {
            get { return (bool)GetValue(FlipHProperty); }
            set { SetValue(FlipHProperty, value); }
        }
        public bool FlipV
        {
            get { return (bool)GetValue(FlipVProperty); }
            set { SetValue(FlipVProperty, value); }
        }

        /// <summary>Angle shown while the designer drags a rotation, before RotationAngle is set.</summary>
        public double _RotationAngle
        {
            set { ApplyTransform(value); }
        }

        private List<ItemEntity> m_entities = new List<ItemEntity>();

        /// <summary>True when every tag bound to the icon has good quality.</summary>
        public bool IsGlobalQualityGood
        {
            get
            {
                foreach (ItemEntity entity in m_entities)
                    if (!RuntimeHelper.QualityIsGood(entity.Quality)) return false;
                return true;
            }
        }

        public IconBase()
        {
            RenderTransformOrigin = new Point(0.5, 0.5);
            if (DesignMode) HideDesignBorder(false);
        }

        static void OnTooltipChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            IconBase icon = (IconBase)d;
            string tip = (icon.Description + Environment.NewLine + icon.Help).Trim();
            icon.ToolTip = icon.ShowTooltip && tip != "" ? tip : null;
        }

        protected override void OnMouseEnter(MouseEventArgs e)
        {
            base.OnMouseEnter(e);
            if (DesignMode || !Selectable) return;
            Cursor = Cursors.Hand;
            if (ShowSelectBorder) HideDesignBorder(false);
        }

        protected override void OnMouseLeave(MouseEventArgs e)
        {
            base.OnMouseLeave(e);
            if (!DesignMode && Selectable) HideDesignBorder(true);
        }

        static void OnTransformChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            IconBase icon = (IconBase)d;
            icon.ApplyTransform(icon.RotationAngle);
        }

        void ApplyTransform(double angle)
        {
            TransformGroup group = new TransformGroup();
            group.Children.Add(new ScaleTransform(FlipH ? -1 : 1, FlipV ? -1 : 1));
            group.Children.Add(new RotateTransform(angle));
            RenderTransform = group;
        }

        /// <summary>Shows or hides the dashed frame that marks the icon on the designer's page.</summary>
        public void HideDesignBorder(bool hide)
        {
            BorderBrush = hide ? null : Brushes.Gray;
            BorderThickness = new Thickness(hide ? 0 : 1);
        }

        /// <summary>Called by the designer after it changed a property of the icon.</summary>
        public virtual void PropertyIsChangedFromDesigner(string propertyname, object newvalue)
        {
        }

        /// <summary>Adds the item IDs the icon's dialog uses besides its bound ones.</summary>
        public virtual void AddOtherItems(ref List<string> items)
        {
        }

        public void AddItemEntity(ItemEntity entity)
        {
            m_entities.Add(entity);
        }

        /// <summary>Called by an ItemEntity of the icon when its Value, Quality or TimeStamp changed.</summary>
        public virtual void BindingUpdated(string propertyname)
        {
        }

        public virtual void Dispose()
        {
            m_entities.Clear();
        }

        /// <summary>
        /// Calls back with true when the logged user's level reaches level. A user below it gets
        /// false: the login window of the web client is not part of this build.
        /// </summary>
        public void UserIsAuthorized(int level, bool relogin, LoginDelegate callback)
        {
            bool authorized = RuntimeHelper.UIEngine != null && RuntimeHelper.UIEngine.CurrentUser != null
                && (int)RuntimeHelper.UIEngine.CurrentUser.Level >= level;
            callback(authorized);
        }

        /// <summary>One line per item whose write failed: "item: result".</summary>
        public static string GetWriteErrorReport(List<OPCItem> items, List<OPCNetWriteResult> results)
        {
            string report = "";
            for (int i = 0; i < items.Count && i < results.Count; i++)
            {
                if (results[i] != OPCNetWriteResult.Success)
                    report += items[i].ItemID + ": " + results[i] + Environment.NewLine;
            }
            return report;
        }
    }
}
