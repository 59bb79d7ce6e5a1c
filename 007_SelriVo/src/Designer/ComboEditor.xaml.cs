/*
 * Shows a labelled combo box that edits one property of an owner object by picking from a fixed
 * set of choices. Names supplies the displayed text and Values the matching objects at the same
 * index, so the selected index links the two lists. On construction the current property value is
 * read by reflection and selected. Each later selection change sends the matching value to the
 * shared static property editor. DoubleCollection values are matched by content, and all other
 * values are matched with Equals.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using SelriVo.Runtime.Properties;
using System.Windows.Media;
using System.Reflection;

namespace SelriVo.Designer
{
    /// <summary>
    /// Interaction logic for ComboEditor.xaml
    /// </summary>
    public partial class ComboEditor : IEditor
    {
        /// <summary>
        /// The object whose property is edited; its property name serves both for reflection and
        /// for reporting changes.
        /// </summary>
        private object m_owner;
        private string m_propertyname;
        PropertyInfo m_propertyinfo;
        /// <summary>
        /// Shared by every ComboEditor instance; it receives each change made through the combo
        /// box, so it must be assigned before any selection happens.
        /// </summary>
        internal static IPropertyEditor m_PropertyEditor;

        /// <summary>
        /// m_names and m_values are parallel lists: entry i of each describes the same choice, so
        /// both lists need the same order and length.
        /// </summary>
        List<string> m_names;
        List<object> m_values;

        public string DisplayLabel
        {
            set
            {
                lblDisplayName.Text = value;
            }
            get
            {
                return lblDisplayName.Text;
            }
        }
        public List<string> Names
        {
            set
            {
                cmbValue.ItemsSource = value;
                m_names = value;
            }
            get
            {
                return m_names;
            }
        }
        public object SelectedItemValue
        {
            set
            {
                // Stays -1 when nothing matches, which clears the selection; SelectionChanged
                // ignores index -1, so no value is sent in that case.
                int myindex = -1;
                int i = 0;
                foreach (object o in m_values)
                {
                    // DoubleCollection instances are compared by content, so a separately created
                    // collection holding the same numbers still finds its entry.
                    if (value is DoubleCollection && o is DoubleCollection)
                    {
                        if (DoubleCollectionIsEqual(value as DoubleCollection, o as DoubleCollection))
                        {
                            myindex = i;
                            break;
                        }
                    }
                    else
                    if (o.Equals(value))
                    {
                        myindex = i;
                        break;
                    }
                    i++;
                }
                cmbValue.SelectedIndex = myindex;
            }
            get
            {
                return m_values[cmbValue.SelectedIndex];
            }
        }
        /// <summary>
        /// Returns true only when the counts match and each element matches at the same position;
        /// for example {4,2} equals {4,2} but not {2,4} or {4}.
        /// </summary>
        bool DoubleCollectionIsEqual(DoubleCollection d1, DoubleCollection d2)
        {
            int count = d1.Count;
            if (d1.Count != d2.Count)
                return false;

            for (int i = 0; i < count; i++)
            {
                if (d1[i] != d2[i])
                    return false;
            }
            return true;
        }

        public object SelectedItemName
        {
            set
            {
                // The first name equal to the given value wins; an unknown name leaves the index
                // at -1 and clears the selection.
                int myindex = -1;
                int i = 0;
                foreach(string s in m_names)
                {
                    if (s.Equals(value))
                    {
                        myindex = i;
                        break;
                    }
                    i++;
                }
                cmbValue.SelectedIndex = myindex;
            }
            get
            {
                return m_names[cmbValue.SelectedIndex];
            }
        }
        public List<object> Values
        {
            set
            {
                m_values = value;
            }
            get
            {
                return m_values;
            }
        }

        public ComboEditor()
        {
            InitializeComponent();
        }
        public ComboEditor(object owner, string propertyname, string displayname, List<string> names, List<object> values)
        {
            InitializeComponent();
            m_names = names;
            m_values = values;
            cmbValue.ItemsSource = names;
            lblDisplayName.Text = displayname;

            cmbValue.SelectionChanged += cmbValue_SelectionChanged;
            cmbValue.KeyDown += new KeyEventHandler(cmbValue_KeyDown);
            m_propertyname = propertyname;
            m_owner = owner;

            // GetProperty returns null when the owner type has no public property of this name,
            // and UpdateSource then leaves the selection untouched.
            m_propertyinfo = m_owner.GetType().GetProperty(propertyname);

            // The handler is already attached at this point, so selecting the current value here
            // raises SelectionChanged and sends that value through m_PropertyEditor.
            UpdateSource();
        }

        void cmbValue_SelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
        {
            if (cmbValue.SelectedIndex == -1)
                return;

            // The selected index picks the value at the same position in m_values, not the
            // displayed name.
            object value = m_values[cmbValue.SelectedIndex];
            m_PropertyEditor.PerformPropertyChanged(m_owner, m_propertyname, value);
        }
        void cmbValue_LostFocus(object sender, RoutedEventArgs e)
        {
        }

        void cmbValue_KeyDown(object sender, KeyEventArgs e)
        {
            // The Enter key ends editing by passing this editor to EditorHelper.LostFocus.
            if (e.Key == Key.Return)
                EditorHelper.LostFocus(this);
        }
        public string GetPropertyName()
        {
            return m_propertyname;
        }

        public void UpdateSource()
        {
            if (m_propertyinfo != null)
            {
                // Reads the live value from the owner and selects the first matching entry; when
                // none matches, the previous selection remains.
                object value = m_propertyinfo.GetValue(m_owner, null);
                int i = 0;
                foreach (object o in m_values)
                {
                    if(o is DoubleCollection && value is DoubleCollection)
                    {
                        if (DoubleCollectionIsEqual(o as DoubleCollection, value as DoubleCollection))
                        {
                            cmbValue.SelectedIndex = i;
                            break;
                        }
                    }
                    else
                    if (o.Equals(value))
                    {
                        cmbValue.SelectedIndex = i;
                        break;
                    }
                    i++;
                }
            }
        }
    }
}
