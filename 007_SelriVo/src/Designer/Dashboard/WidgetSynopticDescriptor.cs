using System.Xml.Serialization;

namespace SelriVo.Designer.Dashboard
{
    /// <summary>
    /// Settings for a widget that shows a synoptic page chosen by SynopticName.
    /// </summary>
    public class WidgetSynopticDescriptor : WidgetBaseDescriptor
    {
        string m_synopticname;

        [XmlAttribute]
        public string SynopticName
        {
            get { return m_synopticname; }
            set { m_synopticname = value; OnPropertyChanged("SynopticName"); }
        }

        public WidgetSynopticDescriptor()
        {
            Colspan = 4;
            Rowspan = 3;
            // "ABC" stays as the title of a new widget; only UIWidgetSynoptic's parameterless
            // constructor, which makes its own descriptor, overwrites Title.
            Title = "ABC";
            m_synopticname = "";
        }

        /// <summary>
        /// The only descriptor with its own control instead of the dummy widget.
        /// </summary>
        internal override UIWidgetBase CreateUI()
        {
            return new UIWidgetSynoptic(this);
        }
    }
}
