/*
 * Descriptor for a web widget whose HTML text is stored in the htmlcode XML attribute and
 * announced through PropertyChanged. It starts with a 1 by 1 span and an empty title and HTML, and
 * it uses UIWidgetDummy in the designer.
 */
using System.Xml.Serialization;

namespace SelriVo.Designer.Dashboard
{
    public class WidgetWebDescriptor : WidgetBaseDescriptor
    {
        string m_htmlcode;

        [XmlAttribute]
        public string htmlcode
        {
            get { return m_htmlcode; }
            set { m_htmlcode = value; OnPropertyChanged("htmlcode"); }
        }

        public WidgetWebDescriptor()
        {
            Colspan = 1;
            Rowspan = 1;
            Title = "";
            m_htmlcode = "";
        }

        internal override UIWidgetBase CreateUI()
        {
            return new UIWidgetDummy(this);
        }
    }
}
