/*
 * Descriptor for a system-view widget with ViewType serialized as an XML attribute. It defaults to
 * a 4 by 3 span, an empty title and the ViewType "Alarms", and it uses the placeholder
 * UIWidgetDummy in the designer.
 */
using System.Xml.Serialization;

namespace SelriVo.Designer.Dashboard
{
    public class WidgetSystemDescriptor : WidgetBaseDescriptor
    {
        string m_ViewType;

        [XmlAttribute]
        public string ViewType
        {
            get { return m_ViewType; }
            set { m_ViewType = value; OnPropertyChanged("ViewType"); }
        }

        public WidgetSystemDescriptor()
        {
            Colspan = 4;
            Rowspan = 3;
            Title = "";

            m_ViewType = "Alarms";
        }

        internal override UIWidgetBase CreateUI()
        {
            return new UIWidgetDummy(this);
        }
    }
}
