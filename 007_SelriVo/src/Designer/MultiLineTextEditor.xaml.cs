/*
 * Binds a text box to one named property of an owner object, found by reflection. The constructor
 * looks up the property and loads its value through UpdateSource. Losing focus passes the edited
 * text to the shared static PropertyEditor, which must be set beforehand, and refreshes a short
 * summary.
 */
namespace SelriVo.Designer {
    using System.Linq;
    using System;
    using System.Reflection;
    using System.Windows;
    using System.Windows.Controls;

    /// <summary>
    /// Interaction logic for MultiLineTextEditor.xaml
    /// </summary>
    public partial class MultiLineTextEditor : UserControl, IEditor {
        private string m_originaltext;
        private object m_owner;
        private string m_propertyname;
        System.Reflection.PropertyInfo m_propertyinfo;
        internal static PropertyEditor m_PropertyEditor;

        public MultiLineTextEditor() {
            InitializeComponent();
        }

        public MultiLineTextEditor(object owner, string propertyname, string displayname) {
            InitializeComponent();
            lblDisplayName.Text = displayname;
            txtValue.LostFocus += txtValue_LostFocus;
            m_propertyname = propertyname;
            m_owner = owner;
            // GetProperty gives null when no public property has this name, and UpdateSource then
            // leaves the text box empty.
            m_propertyinfo = m_owner.GetType().GetProperty(propertyname);
            UpdateSource();
        }

        void txtValue_LostFocus(object sender, RoutedEventArgs e) {
            // The parameterless constructor leaves the name null, so no change is reported.
            if (m_propertyname != null) {
                m_PropertyEditor.PerformPropertyChanged(m_owner, m_propertyname, txtValue.Text);
                FillSummary();
            }
        }

        void FillSummary() {
            string s;

            s = txtValue.Text;
            s = s.Replace('\n', ' ');
            s = s.Replace('\r', ' ');
            // Math.Min keeps Substring in range for short text, e.g. "ab\r\ncd" becomes "ab  cd".
            s = s.Substring(0, Math.Min(s.Length, 10));
            txtSummary.Text = s;
        }

        public string GetPropertyName() {
            return m_propertyname;
        }

        public void UpdateSource() {
            if (m_propertyinfo != null) {
                // Convert.ToString turns a null value into an empty string.
                txtValue.Text = Convert.ToString(m_propertyinfo.GetValue(m_owner, null));
            }
            FillSummary();
            m_originaltext = txtValue.Text;
        }
    }
}
