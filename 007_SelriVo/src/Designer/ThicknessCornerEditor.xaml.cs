/*
 * Edits a Thickness or CornerRadius property of an owner object through a single text box.
 * UpdateSource reads the property by reflection and shows one number when all four parts are
 * equal, or the structure's own text form otherwise, then remembers that text. When the box loses
 * focus, the text is parsed either as one number or as four comma-separated numbers, and the new
 * structure goes to the shared static property editor. A single value that does not parse, or a
 * count of parts other than four, restores the remembered text.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using SelriVo.Runtime.Properties;
using System.Text.RegularExpressions;
using System.Reflection;

namespace SelriVo.Designer
{
    /// <summary>
    /// Interaction logic for ThicknessCornerEditor.xaml
    /// </summary>
    public partial class ThicknessCornerEditor : IEditor
    {
        /// <summary>
        /// Holds the text shown after the last UpdateSource; it is put back when the entered text
        /// is rejected.
        /// </summary>
        string m_originaltext;

        object m_owner;
        string m_propertyname;
        PropertyInfo m_propertyinfo;
        /// <summary>
        /// Shared by every instance and used to apply each parsed value to the owner.
        /// </summary>
        internal static PropertyEditor m_PropertyEditor;

        public ThicknessCornerEditor()
        {
            InitializeComponent();
        }
        public ThicknessCornerEditor(object owner, string propertyname, string displayname)
        {
            InitializeComponent();
            lblDisplayName.Text = displayname;

            txtValue.PreviewTextInput += new TextCompositionEventHandler(txtValue_PreviewTextInput);
            txtValue.LostFocus += new RoutedEventHandler(txtValue_LostFocus);
            txtValue.KeyDown += new KeyEventHandler(txtValue_KeyDown);

            m_propertyname = propertyname;
            m_owner = owner;
            // This is null when the owner type has no public property of this name; UpdateSource
            // then only records the current text.
            m_propertyinfo = m_owner.GetType().GetProperty(propertyname);

            UpdateSource();
        }

        void txtValue_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Return)
                EditorHelper.LostFocus(this);
        }

        void txtValue_LostFocus(object sender, RoutedEventArgs e)
        {
            if (m_propertyname != null)
            {
                string text = txtValue.Text;
                // A comma marks the four-value form; without one, the text is a single value for
                // all sides or corners.
                if (text.Contains(","))
                {
                    double x, y, w, h;
                    string[] values = text.Split(',');

                    // Exactly four parts are needed: "1,2,3,4" passes, while "1,2,3" has three
                    // parts and goes to the else branch.
                    if (values.Length == 4)
                    {
                        if (double.TryParse(values[0], out x) && double.TryParse(values[1], out y) && double.TryParse(values[2], out w) && double.TryParse(values[3], out h))
                        {
                            // The order follows the structure constructors: Thickness takes left,
                            // top, right, bottom and CornerRadius takes top-left, top-right,
                            // bottom-right, bottom-left, so "1,2,3,4" gives a Thickness with left
                            // 1, top 2, right 3 and bottom 4.
                            if (m_propertyinfo.PropertyType == typeof(Thickness))
                            {
                                m_PropertyEditor.PerformPropertyChanged(m_owner, m_propertyname, new Thickness(x, y, w, h));
                            }
                            else
                                if (m_propertyinfo.PropertyType == typeof(CornerRadius))
                                {
                                    m_PropertyEditor.PerformPropertyChanged(m_owner, m_propertyname, new CornerRadius(x, y, w, h));
                                }
                            
                        }
                    }
                    else
                    {
                        txtValue.Text = m_originaltext;
                        return;
                    }
                }
                else
                {
                    double val;
                    // Rejects text such as "1..2", which the input filter lets through even though
                    // it is not a number.
                    if (double.TryParse(txtValue.Text, out val) == false)
                    {
                        txtValue.Text = m_originaltext;
                        return;
                    }

                    if (m_PropertyEditor != null)
                    {
                        // A single number fills every part: "5" gives a Thickness of 5 on all four
                        // sides, or a CornerRadius of 5 at each corner.
                        if (m_propertyinfo.PropertyType == typeof(Thickness))
                            m_PropertyEditor.PerformPropertyChanged(m_owner, m_propertyname, new Thickness(double.Parse(txtValue.Text)));
                        else
                            if (m_propertyinfo.PropertyType == typeof(CornerRadius))
                                m_PropertyEditor.PerformPropertyChanged(m_owner, m_propertyname, new CornerRadius(double.Parse(txtValue.Text)));
                    }
                }
            }
        }

        void txtValue_PreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            // Typed characters other than digits, dots and commas are dropped, so a minus sign or
            // letters are not accepted from the keyboard.
            Regex regex = new Regex("[0-9.,]");
            if (!regex.IsMatch(e.Text))
                e.Handled = true;
        }
        public string GetPropertyName()
        {
            return m_propertyname;
        }

        public void UpdateSource()
        {
            if (m_propertyinfo != null)
            {
                object value = m_propertyinfo.GetValue(m_owner, null);
                string s = "0";
                if (value is Thickness)
                {
                    Thickness thickness = (Thickness)value;
                    // Four equal sides show as one number, so Thickness(2) is shown as "2", which
                    // matches the single-value form the parser accepts.
                    if (thickness.Left == thickness.Right && thickness.Right == thickness.Top && thickness.Top == thickness.Bottom)
                        s = thickness.Left.ToString();
                    else
                        s = thickness.ToString();
                }
                else
                    if (value is CornerRadius)
                    {
                        CornerRadius c = (CornerRadius)value;
                        // Corners follow the same rule: four equal radii show as one number.
                        if (c.BottomLeft == c.BottomRight && c.BottomRight == c.TopLeft && c.TopLeft == c.TopRight)
                            s = c.BottomLeft.ToString();
                        else
                            s = c.ToString();
                    }
                txtValue.Text = s;
            }
            // This is recorded even when the property was not found, so a rejected entry has text
            // to fall back to.
            m_originaltext = txtValue.Text;
        }
    }
}
