/*
 * Descriptor for a value widget with low and high limits. Besides the value's item, formula,
 * format, unit and range, it holds a limit item, the two limit values, alarm, button and statistic
 * flags, and statistic column names, all as XML attributes. The text and gauge colours are stored
 * as brushes behind string properties, and CreateUI maps the descriptor to UIWidgetDummy.
 */
using System.Xml.Serialization;
using System.Windows.Media;


namespace SelriVo.Designer.Dashboard
{
    public class WidgetValueLimitsDescriptor : WidgetBaseDescriptor
    {
        /// <summary>
        /// The getters dereference these backing brushes for Color and GaugeColor, so the
        /// constructor assigns both.
        /// </summary>
        private System.Windows.Media.SolidColorBrush m_Color;
        private System.Windows.Media.SolidColorBrush m_GaugeColor;

        [XmlAttribute]
        public string TrendName { get; set; }

        [XmlAttribute]
        public string DBMaxColName { get; set; }

        [XmlAttribute]
        public string DBMinColName { get; set; }

        [XmlAttribute]
        public string DBAvgColName { get; set; }

        [XmlAttribute]
        public string UM { get; set; }

        [XmlAttribute]
        public string Formula { get; set; }

        [XmlAttribute]
        public string Format { get; set; }

        [XmlAttribute]
        public string ItemID { get; set; }

        [XmlAttribute]
        public string LimitLowItemID { get; set; }

        [XmlAttribute]
        public string ValueDescription { get; set; }

        [XmlAttribute]
        public bool Alarm { get; set; }

        [XmlAttribute]
        public bool ShowButtons { get; set; }

        [XmlAttribute]
        public bool ShowStatistic { get; set; }

        [XmlAttribute]
        public double Value { get; set; }

        [XmlAttribute]
        public double MinValue { get; set; }

        [XmlAttribute]
        public double MaxValue { get; set; }

        [XmlAttribute]
        public double StartAngle { get; set; }

        [XmlAttribute]
        public double EndAngle { get; set; }

        [XmlAttribute]
        public double LowLimitValue { get; set; }

        [XmlAttribute]
        public double HighLimitValue { get; set; }

        [XmlAttribute]
        public string Color
        {
            get { return m_Color.Color.ToString(); }
            set { m_Color = GetColor(value); }
        }

        [XmlAttribute]
        public string GaugeColor
        {
            get { return m_GaugeColor.Color.ToString(); }
            set { m_GaugeColor = GetColor(value); }
        }

        public WidgetValueLimitsDescriptor()
        {
            // Among the descriptors here, only this one also sets Name, to an empty string.
            Name = "";
            Colspan = 4;
            Rowspan = 3;
            Title = "";
            StartAngle = 180;
            MinValue = 0;
            MaxValue = 100;
            StartAngle = 180;
            EndAngle = 0;
            // The default limits of 10 and 40 lie inside the default 0 to 100 range. The setters
            // accept any values without checking their order or range.
            LowLimitValue = 10;
            HighLimitValue = 40;
            Format = "0.0";
            Color = "#909090";
            GaugeColor = "#307DD7";
            Formula = "";
            ItemID = "";
            UM = "";
            // Like the two-value descriptor, this one starts with DBStatisticTime set to "1D".
            DBStatisticTime = "1D";
        }

        internal override UIWidgetBase CreateUI()
        {
            return new UIWidgetDummy(this);
        }

    }
}
