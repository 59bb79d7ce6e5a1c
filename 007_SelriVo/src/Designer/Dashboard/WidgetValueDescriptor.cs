/*
 * Descriptor for a single-value widget. It holds the value's item, formula, format, unit and
 * range, a display Type with ON and OFF texts, angles, and two colours, all serialized as XML
 * attributes. Colours are stored as brushes behind string properties, and CreateUI maps the
 * descriptor to the placeholder UIWidgetDummy.
 */
using System;
using System.ComponentModel;
using System.Xml.Serialization;
using System.Windows.Media;

namespace SelriVo.Designer.Dashboard
{
    public class WidgetValueDescriptor : WidgetBaseDescriptor
    {
        /// <summary>
        /// The Color and DonutColor getters read these brushes, so both must be set before those
        /// properties are read, and the constructor does this.
        /// </summary>
        private System.Windows.Media.SolidColorBrush m_Color;
        private System.Windows.Media.SolidColorBrush m_DonutColor;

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
        public string Type { get; set; }

        [XmlAttribute]
        public string ONText { get; set; }
        [XmlAttribute]
        public string OFFText { get; set; }

        [XmlAttribute]
        public string Color
        {
            get { return m_Color.Color.ToString(); }
            // Unlike the Color setter in the two-value descriptor, this setter raises no
            // PropertyChanged.
            set { m_Color = GetColor(value); }
        }

        [XmlAttribute]
        public string DonutColor
        {
            get { return m_DonutColor.Color.ToString(); }
            set { m_DonutColor = GetColor(value); }
        }

        public WidgetValueDescriptor()
        {
            Colspan = 4;
            Rowspan = 3;
            Title = "";
            StartAngle = 180;
            // A new widget defaults to Type "donut" with ON and OFF labels, a 0 to 100 range and a
            // 180 to 0 angle sweep.
            ONText = "ON";
            OFFText = "OFF";
            Type = "donut";
            MinValue = 0;
            MaxValue = 100;
            StartAngle = 180;
            EndAngle = 0;
            Format = "0.0";
            DonutColor = "#307DD7";
            Color = "#909090";
            Formula = "";
            ItemID = "";
            UM = "";
        }

        internal override UIWidgetBase CreateUI()
        {
            return new UIWidgetDummy(this);
        }


    }
}
