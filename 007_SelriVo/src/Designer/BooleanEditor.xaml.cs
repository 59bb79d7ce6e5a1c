/*
 * Shows one boolean property of an owner object as a labelled checkbox and writes changes back
 * through a shared property editor. The constructor finds the property by name through reflection,
 * attaches the checkbox handlers and then loads the current value with UpdateSource. Each check,
 * uncheck or loss of focus passes the checkbox state to the static m_PropertyEditor along with the
 * owner and property name.
 */
using System.Windows;
using System.Windows.Controls;
using System.Reflection;

namespace SelriVo.Designer
{
    public partial class BooleanEditor : UserControl,IEditor
    {
        object m_owner;
        string m_propertyname;
        PropertyInfo m_propertyinfo;
        /// <summary>
        /// Shared by all instances and used by the handlers without a null check, so it must be
        /// assigned before any bound checkbox changes.
        /// </summary>
        internal static IPropertyEditor m_PropertyEditor;

        /// <summary>
        /// Leaves m_propertyname null and wires no handlers, so this instance never reports a
        /// change.
        /// </summary>
        public BooleanEditor()
        {
            InitializeComponent();
        }

        public BooleanEditor(object owner, string propertyname, string displayname)
        {
            InitializeComponent();
            this.lblDisplayName.Text = displayname;
            this.chkValue.LostFocus += chkValue_LostFocus;
            this.chkValue.Checked += chkValue_Checked;
            this.chkValue.Unchecked += chkValue_Checked;
            m_propertyname = propertyname;
            m_owner = owner;
            // Null when the owner has no public property with this name; UpdateSource then shows
            // false.
            m_propertyinfo = m_owner.GetType().GetProperty(propertyname);
            // Runs after the handlers are attached, so loading a true value already raises Checked
            // and reports it.
            UpdateSource();
        }

        public string DisplayLabel
        {
            get
            {
                return lblDisplayName.Text;
            }
            set
            {
                lblDisplayName.Text = value;
            }
        }

        public bool Checked
        {
            get
            {
                // An indeterminate (null) state reads as false.
                return chkValue.IsChecked == true;
            }
            set
            {
                chkValue.IsChecked = value;
            }
        }

        void chkValue_Checked(object sender, RoutedEventArgs e)
        {
            if (m_propertyname != null)
            {
                m_PropertyEditor.PerformPropertyChanged(m_owner, m_propertyname, chkValue.IsChecked == true);
            }
        }

        void chkValue_LostFocus(object sender, RoutedEventArgs e)
        {
            if (m_propertyname != null)
            {
                m_PropertyEditor.PerformPropertyChanged(m_owner, m_propertyname, chkValue.IsChecked == true);
            }
        }

        public string GetPropertyName()
        {
            return m_propertyname;
        }
        public void UpdateSource()
        {
            if (m_propertyinfo != null)
            {
                // Unboxing into bool? lets a null property value show as indeterminate rather than
                // throw.
                chkValue.IsChecked = (bool?)m_propertyinfo.GetValue(m_owner, null);
            }
            else
            {
                chkValue.IsChecked = false;
            }
        }

    }
}
