/*
 * Shows one Brush property of an owner object as a colour swatch with a name, and lets the user
 * pick a new colour in a dialog. The constructor finds the property by reflection and loads it
 * with UpdateSource. Clicking the grid opens ColorEditorDialog seeded with the current colour. If
 * the dialog is accepted, the choice is stored and its brush is passed to the static
 * m_PropertyEditor. The m_onlysolid flag is only handed on to the dialog.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using SelriVo.IO;
using System.Reflection;

namespace SelriVo.Designer
{
    /// <summary>
    /// Interaction logic for ColorEditor.xaml
    /// </summary>
    public partial class ColorEditor : UserControl,IEditor
    {
        ColorItem m_selectedcolor;
        object m_owner;
        bool m_onlysolid;
        string m_propertyname;
        PropertyInfo m_propertyinfo;
        internal static IPropertyEditor m_PropertyEditor;

        public ColorEditor()
        {
            InitializeComponent();
            
        }

        /// <summary>
        /// A cancelled dialog leaves both the selection and the owner unchanged.
        /// </summary>
        private void grd_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            ColorEditorDialog ed = new ColorEditorDialog(m_onlysolid);

            ed.SelectedColor = this.SelectedColor;

            if (ed.ShowDialog() == true)
            {
                this.SelectedColor = ed.SelectedColor;

                // Unlike BooleanEditor, this checks the shared editor for null, so a missing
                // editor only skips the write-back.
                if (m_PropertyEditor  != null)
                {
                    m_PropertyEditor.PerformPropertyChanged(m_owner, m_propertyname, SelectedColor.ColorBrush);
                }
            }
        }

        public ColorEditor(object owner,  string propertyname, string displayname, bool onlysolid)
        {
            InitializeComponent();
            this.grd.MouseLeftButtonDown += grd_MouseLeftButtonDown;
            m_onlysolid = onlysolid;
            this.lblDisplayName.Text = displayname;
            m_propertyname = propertyname;
            m_owner = owner;
            m_propertyinfo = m_owner.GetType().GetProperty(propertyname);
            this.Loaded += ColorEditor_Loaded;
            UpdateSource();
        }

        void ColorEditor_Loaded(object sender, RoutedEventArgs e)
        {
            
        }

        /// <summary>
        /// Created lazily as transparent, so the dialog always receives a colour. Assigning null
        /// clears the field but leaves the swatch and text as they were.
        /// </summary>
        ColorItem SelectedColor
        {
            get
            {
                if (m_selectedcolor == null)
                {
                    m_selectedcolor = new ColorItem(Colors.Transparent,"Transparent");
                }
                return m_selectedcolor;
            }
            set
            {
                m_selectedcolor = value;

                if(m_selectedcolor != null)
                {
                    rectSelectedColor.Fill = m_selectedcolor.ColorBrush;
                    this.txtSelectedColor.Text = m_selectedcolor.ColorName;
                }
            }
        }

        public string GetPropertyName()
        {
            return m_propertyname;
        }
        /// <summary>
        /// Maps the property value to a colour item. Null becomes transparent, and a
        /// SolidColorBrush takes its colour's hex text as its name, e.g. opaque red gives
        /// "#FFFF0000". Any other brush leaves the current selection unchanged.
        /// </summary>
        public void UpdateSource()
        {
            if (m_propertyinfo != null)
            {
                ColorItem c = null;

                Brush br = m_propertyinfo.GetValue(m_owner, null) as Brush;

                if(br == null)
                {
                    c = new ColorItem(Colors.Transparent, DesignerIconResources.COLOR_TRANSPARENT);
                }


                if (br is SolidColorBrush && c== null)
                {
                    this.SelectedColor = new ColorItem(((SolidColorBrush)br).Color, ((SolidColorBrush)br).Color.ToString()); ;
                }

                if (c != null)
                {
                    this.SelectedColor = c;
                }
            }
        }

        /// <summary>
        /// Hides the outer label while the expander is open; collapsing it shows the label again.
        /// </summary>
        private void Expander_Expanded(object sender, RoutedEventArgs e)
        {
            lblDisplayName.Visibility = Visibility.Collapsed;
        }

        private void Expander_Collapsed(object sender, RoutedEventArgs e)
        {
            lblDisplayName.Visibility = Visibility.Visible;
        }

        private void UserControl_Loaded(object sender, RoutedEventArgs e)
        {
        }
    }
}
