/*
 * Descriptor for a widget that shows two values with statistics. For each value it holds the item,
 * formula, format, unit, range and statistic column names, plus shared angles and colours. Every
 * setting is an XML attribute, so the descriptor round-trips through XmlSerializer. Colours are
 * stored as brushes but exchanged as strings. CreateUI maps it to the placeholder UIWidgetDummy.
 */
using System.Xml.Serialization;
using System.ComponentModel;
using System.Windows.Media;

namespace SelriVo.Designer.Dashboard
{
    public class WidgetValue2StatsDescriptor : WidgetBaseDescriptor
    {
        /// <summary>
        /// The colour getters dereference these backing brushes, so each one must be assigned
        /// before Color, DonutColor or DonutColor2 is read, and the constructor does this.
        /// </summary>
        private System.Windows.Media.SolidColorBrush m_Color;
        private System.Windows.Media.SolidColorBrush m_DonutColor;
        private System.Windows.Media.SolidColorBrush m_DonutColor2;

        [XmlAttribute]
        public string Format { get; set; }

        [XmlAttribute]
        public string UM { get; set; }

        [XmlAttribute]
        public string Formula { get; set; }

        [XmlAttribute]
        public string ItemID { get; set; }

        [XmlAttribute]
        public double StartAngle { get; set; }

        [XmlAttribute]
        public double EndAngle { get; set; }

        [XmlAttribute]
        public double Value { get; set; }

        [XmlAttribute]
        public double MinValue { get; set; }

        [XmlAttribute]
        public double MaxValue { get; set; }

        [XmlAttribute]
        public string Format2 { get; set; }

        [XmlAttribute]
        public string UM2 { get; set; }

        [XmlAttribute]
        public string Formula2 { get; set; }

        [XmlAttribute]
        public string ItemID2 { get; set; }

        [XmlAttribute]
        public double Value2 { get; set; }

        [XmlAttribute]
        public double MinValue2 { get; set; }

        [XmlAttribute]
        public double MaxValue2 { get; set; }

        [XmlAttribute]
        public bool Show2Values { get; set; }

        [XmlAttribute]
        public bool ShowStatistic { get; set; }

        [XmlAttribute]
        public bool ShowStatistic2 { get; set; }

        [XmlAttribute]
        public bool ShowButtons { get; set; }

        [XmlAttribute]
        public string TrendName { get; set; }

        [XmlAttribute]
        public string DBMaxColName { get; set; }

        [XmlAttribute]
        public string DBMinColName { get; set; }

        [XmlAttribute]
        public string DBAvgColName { get; set; }

        [XmlAttribute]
        public string DBMaxColName2 { get; set; }

        [XmlAttribute]
        public string DBMinColName2 { get; set; }

        [XmlAttribute]
        public string DBAvgColName2 { get; set; }


        [XmlAttribute]
        public string Color
        {
            // WPF writes a Color as #AARRGGBB, so the text read back and serialized always
            // includes an alpha byte, even when the value that was set had none.
            get { return m_Color.Color.ToString(); }
            set { 
                m_Color = GetColor(value);
                // Color is the only property here whose setter raises PropertyChanged. DonutColor,
                // DonutColor2 and the auto-properties change silently, so bindings do not see
                // their updates.
                OnPropertyChanged("Color");
            }
        }

        [XmlAttribute]
        public string DonutColor
        {
            get { return m_DonutColor.Color.ToString(); }
            set { m_DonutColor = GetColor(value); }
        }

        [XmlAttribute]
        public string DonutColor2
        {
            get { return m_DonutColor2.Color.ToString(); }
            set { m_DonutColor2 = GetColor(value); }
        }

        public WidgetValue2StatsDescriptor()
        {
            Colspan = 4;
            Rowspan = 3;
            Title = "";
            // A new widget starts with a 180 to 0 angle sweep and a 0 to 100 range for both
            // values. Its text fields start empty rather than null, so XmlSerializer writes them
            // as empty attributes instead of omitting them.
            StartAngle = 180;
            MinValue = 0;
            MaxValue = 100;
            MinValue2 = 0;
            MaxValue2 = 100;
            StartAngle = 180;
            EndAngle = 0;
            Format = "0.0";
            Format2 = "0.0";
            DonutColor = "#FF0000";
            DonutColor2 = "#307DD7";
            Color = "#909090";
            Formula = "";
            ItemID = "";
            UM = "";
            Formula2 = "";
            ItemID2 = "";
            UM2 = "";
            DBStatisticTime = "1D";
        }

        internal override UIWidgetBase CreateUI()
        {
            return new UIWidgetDummy(this);
        }
    }
}
