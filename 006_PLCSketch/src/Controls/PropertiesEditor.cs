using System.Windows.Forms;

namespace PLCSketch.Controls
{
    /// <summary>
    /// Property grid of the panel-menu editor (used by UIModifyPanelMenu2): the
    /// selected object is shown through PropertyWrapper, so only the members it exposes appear.
    /// </summary>
    public class PropertiesEditor : PropertyGrid
    {
        private object m_selected;

        public new object SelectedObject
        {
            get { return m_selected; }
            set
            {
                m_selected = value;
                base.SelectedObject = value == null ? null : new PropertyWrapper(value);
            }
        }
    }
}
