/*
 * A labelled text box that edits one property of an owner object, found by reflection or handled
 * by name for Canvas.Left and Canvas.Top. UpdateSource loads the current value as
 * invariant-culture text and records it as m_originaltext. While typing, txtValue_PreviewTextInput
 * blocks characters that are outside the active filter's set. When the box loses focus,
 * txtValue_LostFocus parses and range-checks the text for that filter, then either reverts to
 * m_originaltext or passes the typed value to the shared m_PropertyEditor. The Filter chosen at
 * construction therefore drives input blocking, validation, the boxed type sent on, and how Value
 * converts.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Shapes;
using System.Text.RegularExpressions;
using System.Windows.Controls.Primitives;
using System.Globalization;
using System.Reflection;

namespace SelriVo.Designer
{
    /// <summary>
    /// Interaction logic for TextEditor.xaml
    /// </summary>
    public partial class TextEditor : System.Windows.Controls.UserControl, IEditor
    {
        /// <summary>
        /// Snapshot of the text taken at the end of UpdateSource; every rejected entry in
        /// txtValue_LostFocus is restored to it.
        /// </summary>
        string m_originaltext;

        object m_owner;
        String m_propertyname;
        /// <summary>
        /// Null when the owner's type has no public property with this name, e.g. for the attached
        /// names "Canvas.Left" and "Canvas.Top", which UpdateSource then handles itself.
        /// </summary>
        System.Reflection.PropertyInfo m_propertyinfo;

        /// <summary>
        /// Static and shared by every TextEditor instance; all committed changes go through it.
        /// Most numeric branches check it for null, but the two text branches call it directly.
        /// </summary>
        internal static IPropertyEditor m_PropertyEditor;

        public enum Filters
        {
            DOUBLE_FILTER,
            DOUBLE_POSITIVE_FILTER,
            DOUBLE_POSITIVEGREATER1_FILTER,
            DOUBLE_POSITIVEGREATER01_FILTER,
            INTEGER_POSITIVE_FILTER,
            INTEGER_POSITIVEGREATER1_FILTER,
            TEXT_FILTER,
            SIMPLETEXT_FILTER,
            DOUBLEGRANULAR01_FILTER,
            SINTEGER_POSITIVEGREATER1_FILTER,
            SINTEGER_POSITIVEGREATER0_FILTER
        };

        public Filters Filter { get; set; }

        /// <summary>
        /// Only the default filter is set; no handlers are wired and no owner is set, so nothing is
        /// validated or committed from this instance.
        /// </summary>
        public TextEditor()
        {
            InitializeComponent();
            Filter = Filters.TEXT_FILTER;
        }

        public string DisplayLabel {
            get { return lblDisplayName.Text; }
            set { lblDisplayName.Text = value; }
        }

        public String Text
        {
            get
            {
                return txtValue.Text;
            }
            set
            {
                // Only DOUBLEGRANULAR01_FILTER gets special handling on assignment; every other
                // filter stores the given text unchanged.
                if (Filter == Filters.DOUBLEGRANULAR01_FILTER)
                {
                    double value1;
                    if (!(Double.TryParse(value, out value1)))
                    {                        
                        txtValue.Text = String.Format("{0:0.0}", value1);                       
                        return;
                    }
                    else
                    {
                        txtValue.Text = value;
                    }
                }
                else
                {
                    txtValue.Text = value;
                }
            }
        }

        public object Value
        {
            get
            {
                // The two integer filter families fall to the default case, so they return raw
                // text rather than a number.
                switch (Filter)
                {
                    case Filters.TEXT_FILTER:
                    case Filters.SIMPLETEXT_FILTER:
                        return txtValue.Text;
                    case Filters.DOUBLE_FILTER:
                    case Filters.DOUBLE_POSITIVE_FILTER:
                    case Filters.DOUBLE_POSITIVEGREATER1_FILTER:
                    case Filters.DOUBLE_POSITIVEGREATER01_FILTER:
                        return Convert.ToDouble(txtValue.Text, NumberFormatInfo.InvariantInfo);
                    case Filters.DOUBLEGRANULAR01_FILTER:
                        return Convert.ToDouble(txtValue.Text, NumberFormatInfo.InvariantInfo);
                    default:
                        return txtValue.Text;
                }

            }
            set
            {
                switch (Filter)
                {
                    case Filters.TEXT_FILTER:
                    case Filters.SIMPLETEXT_FILTER:
                        txtValue.Text = value as String;
                        break;
                    case Filters.DOUBLE_FILTER:
                        // Formatting uses the invariant culture so the dot is always the decimal
                        // separator, e.g. 2.5 becomes "2.5" even under a comma locale.
                        txtValue.Text = Convert.ToString(value, NumberFormatInfo.InvariantInfo);
                        break;
                    case Filters.DOUBLE_POSITIVEGREATER1_FILTER:
                        txtValue.Text = Convert.ToString(value, NumberFormatInfo.InvariantInfo);
                        break;
                    case Filters.DOUBLE_POSITIVE_FILTER:
                        txtValue.Text = Convert.ToString(value, NumberFormatInfo.InvariantInfo);
                        break;
                    case Filters.DOUBLE_POSITIVEGREATER01_FILTER:
                        txtValue.Text = Convert.ToString(value, NumberFormatInfo.InvariantInfo);
                        break;
                    case Filters.DOUBLEGRANULAR01_FILTER:
                        txtValue.Text = Convert.ToString(value, NumberFormatInfo.InvariantInfo);
                        break;
                    default:
                        // A value that is not a string yields null through the as cast, so
                        // integers assigned here are not shown.
                        txtValue.Text = value as String;
                        break;
                }
            }
        }

        /// <summary>
        /// Filter is set before UpdateSource runs because UpdateSource formats according to the
        /// filter. UpdateSource is last so that m_originaltext holds the loaded value.
        /// </summary>
        public TextEditor(object owner, String propertyname, String displayname, Filters filter)
        {
            InitializeComponent();
            Filter = filter;
            lblDisplayName.Text = displayname;
            txtValue.PreviewTextInput += new TextCompositionEventHandler(txtValue_PreviewTextInput);
            txtValue.LostFocus += new RoutedEventHandler(txtValue_LostFocus);
            txtValue.KeyDown += new KeyEventHandler(txtValue_KeyDown);
            m_propertyname = propertyname;
            m_owner = owner;
            // GetProperty throws if the owner is null, so this constructor needs a real owner
            // object.
            m_propertyinfo = m_owner.GetType().GetProperty(propertyname);
            UpdateSource();
        }

        void txtValue_KeyDown(object sender, KeyEventArgs e)
        {
            // Enter does not commit here; it hands the control to EditorHelper.LostFocus, while
            // the actual validation and commit happen in txtValue_LostFocus.
            if (e.Key == Key.Return)
            {
                EditorHelper.LostFocus(this);
            }
        }

        void txtValue_LostFocus(object sender, RoutedEventArgs e)
        {
            // Each branch follows the same pattern: parse, check the range, and on failure restore
            // m_originaltext and return without notifying anyone.
            if (m_propertyname != null)
            {
                if (Filter == Filters.DOUBLE_FILTER || Filter==Filters.DOUBLEGRANULAR01_FILTER)
                {
                    double valore1;
                    // NumberStyles.Any with the invariant culture accepts signs, exponents,
                    // thousands separators and currency symbols, e.g. "1,000" parses as 1000 and
                    // "-2.5" as -2.5.
                    if (!(Double.TryParse(this.txtValue.Text, NumberStyles.Any, NumberFormatInfo.InvariantInfo,out valore1)))                        
                    {
                        txtValue.Text = m_originaltext;
                        return;
                    }
                    if (m_PropertyEditor != null)
                        m_PropertyEditor.PerformPropertyChanged(m_owner, m_propertyname, valore1);
                }
                else if (Filter == Filters.DOUBLE_POSITIVE_FILTER)
                {
                    double valore2;
                    // The minimum is 0: "-3" parses to -3, which is rejected and reverted, while
                    // "0" is accepted.
                    if (!(Double.TryParse(this.txtValue.Text, NumberStyles.Any, NumberFormatInfo.InvariantInfo, out valore2)) || valore2 < 0)
                    {
                        txtValue.Text = m_originaltext;
                        return;
                    }
                    if (m_PropertyEditor != null)
                        m_PropertyEditor.PerformPropertyChanged(m_owner, m_propertyname, valore2);
                }
                else if (Filter == Filters.INTEGER_POSITIVEGREATER1_FILTER)
                {
                    uint valore3;
                    // The value pushed below is the one TryParse produced, so the text is not
                    // parsed a second time.
                    if (!(UInt32.TryParse(this.txtValue.Text,NumberStyles.Any, NumberFormatInfo.InvariantInfo, out valore3)) || valore3 < 1)
                    {
                        txtValue.Text = m_originaltext;
                        return;
                    }
                    if (m_PropertyEditor != null)
                            m_PropertyEditor.PerformPropertyChanged(m_owner, m_propertyname, valore3);
                }
                else if (Filter == Filters.SINTEGER_POSITIVEGREATER1_FILTER)
                {
                    int valore3;
					// The Int32 parses here use the current culture and default integer style,
					// unlike the invariant-culture parses in the double branches. The int is then
					// read a second time from the text for the call below.
					if (!(Int32.TryParse(this.txtValue.Text, out valore3)) || valore3 < 1)
                    {
                        txtValue.Text = m_originaltext;
                        return;
                    }
                    if (m_PropertyEditor != null)
                        m_PropertyEditor.PerformPropertyChanged(m_owner, m_propertyname, Int32.Parse(this.txtValue.Text));
                }
                else if (Filter == Filters.SINTEGER_POSITIVEGREATER0_FILTER)
                {
                    int valore3;
					// Same as the previous branch but with 0 as the minimum, e.g. "0" is accepted
					// and "-1" is reverted.
					if (!(Int32.TryParse(this.txtValue.Text, out valore3)) || valore3 < 0)
                    {
                        txtValue.Text = m_originaltext;
                        return;
                    }
                    if (m_PropertyEditor != null)
                        m_PropertyEditor.PerformPropertyChanged(m_owner, m_propertyname, Int32.Parse(this.txtValue.Text));
                }
                else if (Filter == Filters.DOUBLE_POSITIVEGREATER1_FILTER)
                {
                    double valore4;
                    // NumberStyles.Number allows a sign, a decimal point and thousands separators
                    // but no exponent. Because of the minimum of 1, "0.5" is reverted and "1.5" is
                    // sent on as 1.5.
                    if (!(Double.TryParse(this.txtValue.Text, NumberStyles.Number, NumberFormatInfo.InvariantInfo, out valore4)) || valore4 < 1)
                    {
                        txtValue.Text = m_originaltext;
                        return;
                    }
                    if (m_PropertyEditor != null)
                        m_PropertyEditor.PerformPropertyChanged(m_owner, m_propertyname, valore4);
                }
                else if (Filter == Filters.DOUBLE_POSITIVEGREATER01_FILTER)
                {
                    double valore5;
                    // The minimum is 0.1: "0.05" is reverted, while "0.1" and larger values are
                    // sent on.
                    if (!(Double.TryParse(this.txtValue.Text, NumberStyles.Number, NumberFormatInfo.InvariantInfo, out valore5)) || valore5 < 0.1)
                    {
                        txtValue.Text = m_originaltext;
                        return;
                    }
                    if (m_PropertyEditor != null)
                        m_PropertyEditor.PerformPropertyChanged(m_owner, m_propertyname, valore5);
                }
                else if (Filter == Filters.INTEGER_POSITIVE_FILTER)
                {
                    uint valore3;
					if (!(UInt32.TryParse(this.txtValue.Text, out valore3)) || valore3 < 0)
                    {
                        txtValue.Text = m_originaltext;
                        return;
                    }
                    if (m_PropertyEditor != null)
                        m_PropertyEditor.PerformPropertyChanged(m_owner, m_propertyname, UInt32.Parse(this.txtValue.Text));
                }
                else if (Filter == Filters.TEXT_FILTER)
                {
                    // Text filters send the raw string with no check, so an empty box is passed on
                    // as an empty string.
                    m_PropertyEditor.PerformPropertyChanged(m_owner, m_propertyname, txtValue.Text);
                }
                else if (Filter == Filters.SIMPLETEXT_FILTER)
                {
                    m_PropertyEditor.PerformPropertyChanged(m_owner, m_propertyname, txtValue.Text);
                } 
            }            
        }

        /// <summary>
        /// Each typed chunk is tested against an unanchored character class, so a chunk passes if
        /// any of its characters is in the set. Setting Handled drops the chunk. TEXT_FILTER has no
        /// branch and accepts everything.
        /// </summary>
        void txtValue_PreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            if (Filter == Filters.DOUBLE_FILTER || Filter==Filters.DOUBLEGRANULAR01_FILTER)
            {
                // Only characters are checked here, not their order or count: "1.2.3" or "5-" can
                // be typed key by key and are rejected only in txtValue_LostFocus.
                Regex regex = new Regex("[0-9.-]");
                if (!(regex.IsMatch(e.Text)))
                {
                    e.Handled = true;
                }
            }
            else if (Filter == Filters.INTEGER_POSITIVE_FILTER)
            {
                Regex regex = new Regex("[0-9]");
                if (!(regex.IsMatch(e.Text)))
                {
                    e.Handled = true;
                }
            }
            else if (Filter == Filters.INTEGER_POSITIVEGREATER1_FILTER)
            {
                Regex regex = new Regex("[0-9]");
                if (!(regex.IsMatch(e.Text)))
                {
                    e.Handled = true;
                }
            }
            else if (Filter == Filters.SINTEGER_POSITIVEGREATER1_FILTER)
            {
                Regex regex = new Regex("[0-9]");
                if (!(regex.IsMatch(e.Text)))
                {
                    e.Handled = true;
                }
            }
            else if (Filter == Filters.SINTEGER_POSITIVEGREATER0_FILTER)
            {
                Regex regex = new Regex("[0-9]");
                if (!(regex.IsMatch(e.Text)))
                {
                    e.Handled = true;
                }
            }
            else if (Filter == Filters.DOUBLE_POSITIVE_FILTER)
            {
                // The positive double filters leave out '-', so a minus sign cannot be typed into
                // them.
                Regex regex = new Regex("[0-9.]");
                if (!(regex.IsMatch(e.Text)))
                {
                    e.Handled = true;
                }
            }
            else if (Filter == Filters.DOUBLE_POSITIVEGREATER1_FILTER)
            {
                Regex regex = new Regex("[0-9.]");
                if (!(regex.IsMatch(e.Text)))
                {
                    e.Handled = true;
                }
            }
            else if (Filter == Filters.DOUBLE_POSITIVEGREATER01_FILTER)
            {
                Regex regex = new Regex("[0-9.]");
                if (!(regex.IsMatch(e.Text)))
                {
                    e.Handled = true;
                }
            } else if (Filter == Filters.SIMPLETEXT_FILTER)
            {
                // Allows letters, digits, underscore, space, a few accented vowels, comma, dot,
                // minus, plus, degree sign, percent, colon and parentheses.
                Regex regex = new Regex("[a-zA-Z0-9_ ò,.àèùì\\-\\+°\\%:()]");
                if (!(regex.IsMatch(e.Text)))
                {
                    e.Handled = true;
                }
            }
        }

        public String GetPropertyName()
        {
            return m_propertyname;
        }

        public void UpdateSource()
        {
            if (m_propertyinfo != null)
            {
                // Granular values are shown with exactly one decimal in the invariant culture,
                // e.g. 2.36 is shown as "2.4" and 3 as "3.0".
                if (Filter == Filters.DOUBLEGRANULAR01_FILTER)
                {

                    txtValue.Text = String.Format(NumberFormatInfo.InvariantInfo, "{0:0.0}", m_propertyinfo.GetValue(m_owner, null));
                }
                else
                {
                    txtValue.Text = Convert.ToString(m_propertyinfo.GetValue(m_owner, null), NumberFormatInfo.InvariantInfo);
                }
            } else if (m_propertyname == "Canvas.Left")
            {
                // With no parent, the position is read from the element itself.
                if ((m_owner as FrameworkElement).Parent == null)
                {
                    txtValue.Text = Convert.ToString(Canvas.GetLeft(m_owner as FrameworkElement), NumberFormatInfo.InvariantInfo);
                }
                else
                    if (m_owner is Path && (m_owner as Path).Parent is Icons.SynopticCanvas)
                    {
                        txtValue.Text = Convert.ToString(Canvas.GetLeft(m_owner as Path), NumberFormatInfo.InvariantInfo);
                    }
                    else
                    {
                        // Otherwise the position is read from the grandparent, so the element is
                        // expected to sit two levels inside the positioned container. Missing
                        // levels make the casts yield null.
                        txtValue.Text = Convert.ToString(Canvas.GetLeft(((m_owner as FrameworkElement).Parent as FrameworkElement).Parent as FrameworkElement), NumberFormatInfo.InvariantInfo);
                    }
            } else if (m_propertyname == "Canvas.Top")
            {
                // Mirrors the Canvas.Left logic for the vertical position.
                if ((m_owner as FrameworkElement).Parent == null)
                {
                    txtValue.Text = Convert.ToString(Canvas.GetTop(m_owner as FrameworkElement), NumberFormatInfo.InvariantInfo);
                }
                else
                    if (m_owner is Path && (m_owner as Path).Parent is Icons.SynopticCanvas)
                    {
                        txtValue.Text = Convert.ToString(Canvas.GetTop(m_owner as Path), NumberFormatInfo.InvariantInfo);
                    }
                    else
                    {
                        txtValue.Text = Convert.ToString(Canvas.GetTop(((m_owner as FrameworkElement).Parent as FrameworkElement).Parent as FrameworkElement), NumberFormatInfo.InvariantInfo);
                    }
            } else
            {
                // Any other name without a reflected property disables the whole control, leaving
                // the text as it was.
                this.IsEnabled = false;
            }
            // Taken last, after every branch has set the text, so that a later rejection in
            // txtValue_LostFocus reverts to exactly what was loaded.
            m_originaltext = txtValue.Text;
        }        

    }
}
