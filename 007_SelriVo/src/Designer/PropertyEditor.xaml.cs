/*
 * Builds the designer's property panel for one selected element. Setting Source stores the
 * element, rebuilds the panel while change notifications are muted, and writes the title.
 * FillPropertyLayout first tests the element against each known icon or WPF type and collects
 * PropertyItem descriptors. It then groups them into one Expander per category and gives each row
 * a typed editor, plus a TagEditor button when the item stays bindable. Static copies of the
 * source, the editor list and the tag button lists let CheckDefaultProperty and
 * OpenDefaultProperty act on the last element shown, so Source must be set before either is used.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Shapes;
using SelriVo.Runtime.Controls;
using System.IO;
using SelriVo.Icons;
using SelriVo.Serialization;
using Microsoft.Win32;
using SelriVo.Runtime;

namespace SelriVo.Designer
{
    using Light = SelriVo.Icons.Light;

    /// <summary>
    /// Interaction logic for PropertyEditor.xaml
    /// </summary>
    public partial class PropertyEditor : UserControl,IPropertyEditor
    {
        // Kept in EditorHelper, which loads without WPF, so that 006 fills it where WPF does not load (Mono).
        public static Dictionary<string, OPCItemElement> ItemsCollection { get { return EditorHelper.ItemsCollection; } set { EditorHelper.ItemsCollection = value; } }
        #region --- CUSTOM EVENTS ---

        // create a delegate
        public delegate void PropertyChangedDelegate(object sender, PropertyChangedEventArgs e);

        // Create an event object for each event you want to raise.
        public event PropertyChangedDelegate PropertyChanged;

        /// <summary>
        /// Event payload for PropertyChanged. It carries the owning element, the property name, and
        /// the values before and after the change. The old value is read by reflection when the
        /// object is built, so it is the owner's state at that moment.
        /// </summary>
        public class PropertyChangedEventArgs
        {
            public object NewValue;
            /// <summary>
            /// Null when the owner has no public CLR property with exactly this name. A dotted name
            /// such as "Canvas.Left" never matches a CLR property, so attached properties always
            /// arrive with a null OldValue.
            /// </summary>
            public object OldValue;
            public string PropertyName;
            /// <summary>
            /// The element the change applies to, as passed to PerformPropertyChanged.
            /// </summary>
            public object Owner;
            /// <summary>
            /// Not assigned by the constructor; it stays null unless a receiver or another caller
            /// sets it after construction.
            /// </summary>
            public FrameworkElement SelectedIcon { get; set; }

            /// <summary>
            /// The owner must be non-null. owner.GetType() runs first, so a null owner throws
            /// before any field is set.
            /// </summary>
            public PropertyChangedEventArgs(object owner, string propertyname, object newvalue)
            {
                // Example: an owner whose Width is 40, with propertyname "Width" and newvalue
                // 60.0, gives OldValue 40 and NewValue 60. If the caller has already written 60
                // before raising, OldValue is 60 as well.
                System.Reflection.PropertyInfo pinfo = owner.GetType().GetProperty(propertyname);
                if (pinfo != null)
                    OldValue = pinfo.GetValue(owner, null);
                // NewValue and PropertyName are stored as given. Nothing here checks that newvalue
                // fits the property's type.
                NewValue = newvalue;
                PropertyName = propertyname;
                Owner = owner;
            }
        }

        /// <summary>
        /// True only while the Source setter runs FillPropertyLayout. PerformPropertyChanged drops
        /// every call made in that window, so nothing arriving during the rebuild is reported as a
        /// change.
        /// </summary>
        private bool m_initializing = false;

        #endregion

        #region --- CONSTRUCTOR ---

        /// <summary>
        /// Static and shared by every PropertyEditor. The Source setter empties it before each
        /// rebuild, and nothing else in this class reads it.
        /// </summary>
        internal static List<Button> ModifyTagButtons = new List<Button>();
        /// <summary>
        /// Static list of tag buttons for the element currently shown, emptied by the Source setter
        /// before each rebuild. CheckDefaultProperty and OpenDefaultProperty scan it and compare
        /// each button's string Tag, lowercased, with names such as "text", "value" and "ison".
        /// </summary>
        internal static List<Button> TagButtons = new List<Button>();

        /// <summary>
        /// Constructor.
        /// </summary>
        public PropertyEditor()
        {
            // Must run first: txtTitle and PropertiesStack, which the Source setter and
            // FillPropertyLayout use, come from the XAML and exist only after this call.
            InitializeComponent();

            // Created here so FillPropertyLayout can Clear it on the first Source assignment. The
            // same list object is then reused for the whole life of the control.
            m_editors = new List<UserControl>();

            // Each editor class holds a single static back-reference, so these assignments make
            // this instance the receiver for all editors. With several PropertyEditor instances,
            // the Source setter re-points them to whichever instance was given a source last.
            ImageSourceEditor.m_PropertyEditor = this;
            TextEditor.m_PropertyEditor = this;
            BooleanEditor.m_PropertyEditor = this;
            ComboEditor.m_PropertyEditor = this;
            ColorEditor.m_PropertyEditor = this;
            MultiLineTextEditor.m_PropertyEditor = this;
            ThicknessCornerEditor.m_PropertyEditor = this;

            // Starts empty rather than null, so a SynopticCanvas can be shown before SetAreas is
            // called; its Group combo then offers only the no-area entry.
            m_areas = new List<string>();
        }

        /// <summary>
        /// Null until the first FillPropertyLayout points it at this instance's m_editors. The
        /// static helpers iterate it, so they require that a Source has been set at least once.
        /// </summary>
        internal static List<UserControl> m_staticeditors = null;

        /// <summary>
        /// Editors created for the current source, in panel order. FillPropertyLayout relies on the
        /// last entry being the editor of the row being built when it attaches a TagEditor.
        /// </summary>
        List<UserControl> m_editors = null;
        /// <summary>
        /// Element whose properties are displayed; null shows an empty panel.
        /// </summary>
        FrameworkElement m_source = null;
        /// <summary>
        /// Static mirror of m_source, set in the same setter and read by the static
        /// CheckDefaultProperty and OpenDefaultProperty.
        /// </summary>
        internal static FrameworkElement m_staticsource = null;

        List<string> m_areas = null;
        /// <summary>
        /// Stores the caller's list by reference, without copying. Entries are read only when
        /// FillPropertyLayout next builds a SynopticCanvas panel, and each string becomes both
        /// label and value of the Group combo. The list must be non-null whenever a SynopticCanvas
        /// is shown, and panels already built are not refreshed.
        /// </summary>
        public void SetAreas(List<string> areas)
        {
            m_areas = areas;
        }

        #endregion

        #region --- PUBLICS ---
        /// <summary>
        /// Lets editors report a change. It builds the event args, capturing the old value by
        /// reflection, and raises PropertyChanged with this control as sender.
        /// </summary>
        public void PerformPropertyChanged(object owner, string propertyname, object newvalue)
        {
            // The args are built only after both checks pass. When no handler is attached, or
            // during a rebuild, no reflection lookup happens and nothing is raised.
            if (PropertyChanged != null && !m_initializing)
                PropertyChanged(this, new PropertyChangedEventArgs(owner, propertyname, newvalue));
        }

        #endregion

        #region --- PRIVATES ---

        /// <summary>
        /// Identifica la categoria di appartenenza di una icona in base alla immagine sorgente.
        /// </summary>
        private string GetDefaultFolder(ImageSource src, string deffolder)
        {
            // An empty fallback becomes "Boilers", so a caller passing "" still gets a folder
            // name. Any other fallback is returned unchanged when no match is found.
            string defstring = deffolder == "" ? "Boilers" : deffolder;
            bool found = false;
            // Searches the Icons folder under the documents path given by EditorHelper. Only its
            // direct subfolders are scanned, not deeper levels and not files lying in Icons
            // itself.
            DirectoryInfo di = new DirectoryInfo(EditorHelper.GetDocumentsPath() + "\\Icons\\");
            // A missing Icons folder or a null image skips the search and returns the fallback, so
            // an element with no image opens the picker in the default category.
            if (di.Exists && src != null)
            {
                // Only the file-name part of the image's string form is compared, lowercased. The
                // folder part is ignored, so an image loaded from anywhere matches a png of the
                // same name in the library.
                string filename = System.IO.Path.GetFileName(src.ToString()).ToLower();
                // Subfolders are tried in the order GetDirectories returns them, and the first one
                // holding a matching file wins. Two categories holding the same file name resolve
                // to whichever is enumerated first.
                foreach(DirectoryInfo subdi in di.GetDirectories())
                {
                    // Only *.png files are considered, so an image with any other extension never
                    // matches and yields the fallback.
                    foreach (FileInfo iconfile in subdi.GetFiles("*.png"))
                    {
                        // Example: a source whose string ends in "/Pump_A.PNG" gives "pump_a.png".
                        // If Icons\Fans & Pumps\Pump_A.png exists, the result is "Fans & Pumps"
                        // whatever the fallback, because both sides are lowercased.
                        if (iconfile.Name.ToLower() == filename)
                        {
                            defstring = subdi.Name; // campione trovato
                            found = true;
                            break;
                        }
                    }
                    // The inner break leaves only the file loop, so this flag is what stops the
                    // scan of further subfolders once a match is found.
                    if (found) break;
                }
            }
            // Returns a bare subfolder name or the fallback, never a full path. Callers pass it on
            // as the image picker's initial directory.
            return defstring;
        }

        #endregion

        #region --- PROPERTIES ---

        /// <summary>
        /// Assigning this is how the panel switches to a new element. The setter re-points the
        /// editor back-references, empties the tag button lists, rebuilds every editor with
        /// notifications muted, then writes the title. The getter has no side effects.
        /// </summary>
        public FrameworkElement Source
        {
            get
            {
                return m_source;
            }
            set
            {
                // se il campo "value" contiene un oggetto valido, riemplirà i campi
                // in base alle proprietà sulle quali può agire l'editor
                ImageSourceEditor.m_PropertyEditor = this;
                // Repeated on every assignment because the back-references are static. If another
                // PropertyEditor took them since this constructor ran, this instance reclaims them
                // before its editors are created.
                TextEditor.m_PropertyEditor = this;
                BooleanEditor.m_PropertyEditor = this;
                ComboEditor.m_PropertyEditor = this;
                ColorEditor.m_PropertyEditor = this;
                MultiLineTextEditor.m_PropertyEditor = this;
                ThicknessCornerEditor.m_PropertyEditor = this;

                // resetto le liste
                TagButtons.Clear();
                // Both static lists are emptied before the rebuild so they keep no buttons from
                // the previous element; otherwise the default-property helpers could match stale
                // buttons.
                ModifyTagButtons.Clear();

                // Set just before FillPropertyLayout and cleared right after it, so
                // PerformPropertyChanged stays silent while the rows are created.
                m_initializing = true;

                // Both the instance field and the static field must hold the new element before
                // FillPropertyLayout reads m_source for every type test and editor.
                m_source = value;
                m_staticsource = value;

                FillPropertyLayout();

                m_initializing = false;

                // scrivo il titolo
                if (m_source != null)
                {
                    // A SynopticCanvas shows its Description. An IconBase shows its Name, plus its
                    // Description in parentheses when that is not "". Anything else shows just its
                    // Name. A null source leaves the previous title in place while the panel is
                    // emptied.
                    if (m_source is SynopticCanvas)
                    {
                        txtTitle.Text = DesignerIconResources.STRING_PROPERTIES + " - " + (m_source as SynopticCanvas).Description;
                    }
                    else
                        if (m_source is IconBase)
                        {
                            // Example: an IconBase named "pump1" with Description "Main feed"
                            // gives STRING_PROPERTIES + " - pump1 (Main feed)". An empty
                            // Description ends the title at " - pump1". A null Description is not
                            // equal to "" and so yields " - pump1 ()".
                            txtTitle.Text = DesignerIconResources.STRING_PROPERTIES + " - " + m_source.Name + ((m_source as IconBase).Description != "" ? " (" + (m_source as IconBase).Description + ")" : "");
                        }
                        else
                        {
                            // Plain WPF elements such as Border, Shape or TextBlock take this
                            // branch and show only their Name.
                            txtTitle.Text = DesignerIconResources.STRING_PROPERTIES + " - " + m_source.Name;
                        }
                }
            }
        }

        #endregion

        /// <summary>
        /// Rebuilds the panel for m_source in two phases. First, separate type tests append
        /// PropertyItem descriptors to PropertyList. They are not else-if chains, so an element
        /// matching several types gets every matching section, in order. Second, each descriptor
        /// becomes a row: an editor chosen by item class or property type, plus a TagEditor when
        /// the item is still bindable. Called on its own, outside the Source setter, it refreshes
        /// the panel without muting notifications.
        /// </summary>
        public void FillPropertyLayout()
        {
            // Removes the old expanders; with a null source nothing is added back, which leaves an
            // empty panel.
            PropertiesStack.Children.Clear();

            // Descriptors in display order. Expanders appear in the order their category is first
            // met in this list, and items keep this order inside each expander.
            List<PropertyItem> PropertyList = new List<PropertyItem>();

            // riempio la griglia dei campi

            List<string> inserted = new List<string>();
            // Kept parallel to inserted: the expander at index i belongs to the category name at
            // index i, which is how later items find their group.
            List<Expander> exps = new List<Expander>();

            // Cleared rather than replaced, so the static alias set next, and any other holder of
            // this list, sees the new editors.
            m_editors.Clear();

            // m_staticeditors refers to this same list object, so the static helpers always see
            // the editors of the most recent rebuild.
            m_staticeditors = m_editors;

            #region --- COINVOLGE TUTTI ---
            // Position, size and visibility items come first for any non-null element. The
            // Position category therefore leads the panel unless General items are inserted ahead
            // of it at the end.
            if (m_source != null)
            {

                // Sse non è canvas sinottico, allora posso gestire esterno e visibilità
                if (!(m_source is SynopticCanvas))
                {
                    // The dotted names refer to Canvas attached properties and are passed to the
                    // editors as written. PropertyChangedEventArgs cannot read an old value for
                    // them by reflection.
                    PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_X, "Canvas.Left", TextEditor.Filters.DOUBLE_FILTER, DesignerIconResources.STRING_CATEGORY_POSITION, typeof(double), false, false));
                    PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_Y, "Canvas.Top", TextEditor.Filters.DOUBLE_FILTER, DesignerIconResources.STRING_CATEGORY_POSITION, typeof(double), false, false));
                }

                // Width and Height use the filter named for values greater than 1, and they apply
                // to a SynopticCanvas too, unlike X, Y and Visibility.
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_WIDTH, "Width", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_POSITION, typeof(double), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_HEIGHT, "Height", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_POSITION, typeof(double), false, false));

                // Sse non è canvas sinottico, allora posso gestire esterno e visibilità
                if (!(m_source is SynopticCanvas))
                {
                    // Visibility has no item class of its own. The row loop turns its type into a
                    // yes/no combo holding Visible and Collapsed, and leaves its Bindable flag as
                    // declared.
                    PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_VISIBILITY, "Visibility", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(Visibility), true, false));
                }
            }
            #endregion

            #region --- TEXTDISPLAY ---

            // Each type section adds its items in display order. The same property name may appear
            // in several sections and nothing merges duplicates, so an element matching two
            // sections shows two rows for a shared name.
            if (m_source is TextDisplay)
            {
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_TEXTBLOCK_TEXT, "Text", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(string), true, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_FONT, "FontFamily", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(FontFamily), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_FONTSIZE, "FontSize", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(double), false, false));

                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_FONTSTYLE, "FontStyle", DesignerIconResources.STRING_CATEGORY_TEXT, typeof(FontStyle), false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_FONTWEIGHT, "FontWeight", DesignerIconResources.STRING_CATEGORY_TEXT, typeof(FontWeight), false, false));

                // Color items are built with flags defined by PropertyColorItem; the row loop
                // reads only Onlysolid from them.
                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_TEXTCOLOR, "Foreground", DesignerIconResources.STRING_CATEGORY_TEXT, false, true, false));

                // Combo options are two parallel lists: names[i] is the label shown and vals[i]
                // the value written to the property. Both lists must have the same length and
                // order.
                List<string> names = new List<string>();
                List<object> vals = new List<object>();

                names.Add(DesignerIconResources.HORIZONTAL_ALIGNMENT_LEFT);
                vals.Add(HorizontalAlignment.Left);
                names.Add(DesignerIconResources.HORIZONTAL_ALIGNMENT_CENTER);
                vals.Add(HorizontalAlignment.Center);
                names.Add(DesignerIconResources.HORIZONTAL_ALIGNMENT_RIGHT);
                vals.Add(HorizontalAlignment.Right);

                // Writes HorizontalAlignment members into TextHorizontalAlignment, paired by
                // position with the three alignment labels.
                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_TEXTHALIGNMENT, "TextHorizontalAlignment", DesignerIconResources.STRING_CATEGORY_TEXT, typeof(HorizontalAlignment), names, vals, false, false));

                // New lists are created instead of clearing the old ones, so the combo item
                // already added keeps its three alignment entries even if it holds the list
                // references.
                names = new List<string>();
                vals = new List<object>();

                names.Add(DesignerIconResources.VERTICAL_ALIGNMENT_TOP);
                vals.Add(VerticalAlignment.Top);
                names.Add(DesignerIconResources.VERTICAL_ALIGNMENT_CENTER);
                vals.Add(VerticalAlignment.Center);
                names.Add(DesignerIconResources.VERTICAL_ALIGNMENT_BOTTOM);
                vals.Add(VerticalAlignment.Bottom);

                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_TEXTVALIGNMENT, "TextVerticalAlignment", DesignerIconResources.STRING_CATEGORY_TEXT, typeof(VerticalAlignment), names, vals, false, false));

                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_BACKGROUND, "TextBackground", DesignerIconResources.STRING_CATEGORY_APPEARANCE, false, true, false));

                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_BORDERBRUSH, "TextBorderBrush", DesignerIconResources.STRING_CATEGORY_APPEARANCE, false, true, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_BORDERTHICKNESS, "TextBorderThickness", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(Thickness), false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_BORDERRADIUS, "TextBorderRadius", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(CornerRadius), false, false));

                // IsReadOnly and DialogModify open the Security category here. If the element is
                // also an IconBase, the security items added at the end join this same expander.
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_ISREADONLY, "IsReadOnly", DesignerIconResources.STRING_CATEGORY_SECURITY, typeof(bool), false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_DIALOGMODIFY, "DialogModify", DesignerIconResources.STRING_CATEGORY_SECURITY, typeof(bool), false, false));      
            }

            #endregion

            #region --- TEXTDISPLAY (COMPLETO CON PULSANTI) ---

            // SetpointDisplay repeats the TextDisplay text and border items and adds Value,
            // Increment, ButtonSize and the two button images.
            if (m_source is SetpointDisplay)
            {
                // The image pickers start in the library folders of the current up and down
                // images, falling back to "Commands" when there is no library match.
                string deffolderup = GetDefaultFolder(((m_source as SetpointDisplay).ImageUpSource), "Commands");
                string deffolderdw = GetDefaultFolder(((m_source as SetpointDisplay).ImageDwSource), "Commands");

                // Value is the property whose tag button OpenDefaultProperty clicks for a
                // SetpointDisplay.
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_VALUE, "Value", TextEditor.Filters.DOUBLE_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(double), true, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_SPINC, "Increment", TextEditor.Filters.DOUBLE_POSITIVE_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(double), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_FONT, "FontFamily", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(FontFamily), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_FONTSIZE, "FontSize", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(double), false, false));

                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_FONTSTYLE, "FontStyle", DesignerIconResources.STRING_CATEGORY_TEXT, typeof(FontStyle), false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_FONTWEIGHT, "FontWeight", DesignerIconResources.STRING_CATEGORY_TEXT, typeof(FontWeight), false, false));

                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_TEXTCOLOR, "Foreground", DesignerIconResources.STRING_CATEGORY_TEXT, false, true, false));

                List<string> names = new List<string>();
                List<object> vals = new List<object>();

                names.Add(DesignerIconResources.HORIZONTAL_ALIGNMENT_LEFT);
                vals.Add(HorizontalAlignment.Left);
                names.Add(DesignerIconResources.HORIZONTAL_ALIGNMENT_CENTER);
                vals.Add(HorizontalAlignment.Center);
                names.Add(DesignerIconResources.HORIZONTAL_ALIGNMENT_RIGHT);
                vals.Add(HorizontalAlignment.Right);

                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_TEXTHALIGNMENT, "TextHorizontalAlignment", DesignerIconResources.STRING_CATEGORY_TEXT, typeof(HorizontalAlignment), names, vals, false, false));

                names = new List<string>();
                vals = new List<object>();

                names.Add(DesignerIconResources.VERTICAL_ALIGNMENT_TOP);
                vals.Add(VerticalAlignment.Top);
                names.Add(DesignerIconResources.VERTICAL_ALIGNMENT_CENTER);
                vals.Add(VerticalAlignment.Center);
                names.Add(DesignerIconResources.VERTICAL_ALIGNMENT_BOTTOM);
                vals.Add(VerticalAlignment.Bottom);

                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_TEXTVALIGNMENT, "TextVerticalAlignment", DesignerIconResources.STRING_CATEGORY_TEXT, typeof(VerticalAlignment), names, vals, false, false));

                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_BACKGROUND, "TextBackground", DesignerIconResources.STRING_CATEGORY_APPEARANCE, false, true, false));

                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_BORDERBRUSH, "TextBorderBrush", DesignerIconResources.STRING_CATEGORY_APPEARANCE, false, true, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_BORDERTHICKNESS, "TextBorderThickness", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(Thickness), false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_BORDERRADIUS, "TextBorderRadius", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(CornerRadius), false, false));

                // ButtonSize goes under Position while the button images go under Appearance; the
                // category string alone decides grouping.
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_BUTTONSIZE, "ButtonSize", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_POSITION, typeof(double), false, false));
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_IMAGEUP, "ImageUpSource", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(ImageSource),deffolderup, true, false));
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_IMAGEDW, "ImageDwSource", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(ImageSource),deffolderdw, true, false));
            }
            #endregion

            #region --- GAUGE ---
            // RadialGauge items spread over the Data, Scale, Appearance, scale-appearance,
            // needle-appearance and range categories, each opening its expander when first met.
            if (m_source is RadialGauge)
            {
                // Value is the property whose tag button OpenDefaultProperty clicks for a
                // RadialGauge.
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_GAUGE_VALUE, "Value", TextEditor.Filters.DOUBLE_FILTER, DesignerIconResources.STRING_CATEGORY_DATA, typeof(double), true, false));

                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_GAUGE_MINVALUE, "MinValue", TextEditor.Filters.DOUBLE_FILTER, DesignerIconResources.STRING_CATEGORY_SCALE, typeof(double), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_GAUGE_MAXVALUE, "MaxValue", TextEditor.Filters.DOUBLE_FILTER, DesignerIconResources.STRING_CATEGORY_SCALE, typeof(double), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_GAUGE_MINANGLE, "MinAngle", TextEditor.Filters.DOUBLE_FILTER, DesignerIconResources.STRING_CATEGORY_SCALE, typeof(double), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_GAUGE_MAXANGLE, "MaxAngle", TextEditor.Filters.DOUBLE_FILTER, DesignerIconResources.STRING_CATEGORY_SCALE, typeof(double), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_GAUGE_MAJORTICKINTERVAL, "MajorTickInterval", TextEditor.Filters.DOUBLE_POSITIVE_FILTER, DesignerIconResources.STRING_CATEGORY_SCALE, typeof(double), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_GAUGE_MINORTICKINTERVAL, "MinorTickInterval", TextEditor.Filters.DOUBLE_POSITIVE_FILTER, DesignerIconResources.STRING_CATEGORY_SCALE, typeof(double), false, false));
                
                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_GAUGE_BACKCOLOR, "BackgroundColor", DesignerIconResources.STRING_CATEGORY_APPEARANCE, false, false, false));

                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_GAUGE_MAJORTICKL, "MinorTickLenght", TextEditor.Filters.DOUBLE_POSITIVEGREATER01_FILTER, DesignerIconResources.STRING_CATEGORY_GAUGE_APPEARANCE_SCALE, typeof(double), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_GAUGE_MINORTICKL, "MajorTickLenght", TextEditor.Filters.DOUBLE_POSITIVEGREATER01_FILTER, DesignerIconResources.STRING_CATEGORY_GAUGE_APPEARANCE_SCALE, typeof(double), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_GAUGE_MINORTICKBO, "TickBorderOffset", TextEditor.Filters.DOUBLE_POSITIVEGREATER01_FILTER, DesignerIconResources.STRING_CATEGORY_GAUGE_APPEARANCE_SCALE, typeof(double), false, false));
                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_GAUGE_MINORTICKCOLOR, "MinorTickColor", DesignerIconResources.STRING_CATEGORY_GAUGE_APPEARANCE_SCALE, false, false, false));
                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_GAUGE_MAJORTICKCOLOR, "MajorTickColor", DesignerIconResources.STRING_CATEGORY_GAUGE_APPEARANCE_SCALE, false, false, false));

                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_GAUGE_BORDERCOLOR, "BorderColor", DesignerIconResources.STRING_CATEGORY_APPEARANCE, false, false, false));

                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_GAUGE_SHOWDESCRIPTION, "ShowDescription", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_GAUGE_SHOWLABELS, "ShowLabels", DesignerIconResources.STRING_CATEGORY_GAUGE_APPEARANCE_SCALE, typeof(bool), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_GAUGE_LABELFONTSIZE, "LabelFontSize", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(double), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_GAUGE_VALUEFONTSIZE, "ValueFontSize", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(double), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_GAUGE_DESCRIPTIONFONTSIZE, "DescriptionFontSize", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(double), false, false));

                // Needle options map resource labels to RadialGauge.NeedleTypes members, in list
                // order.
                List<string> names = new List<string>();
                List<object> vals = new List<object>();

                names.Add(DesignerIconResources.GAUGE_NEEDLE_LINE);
                vals.Add(RadialGauge.NeedleTypes.NeedleLine);
                names.Add(DesignerIconResources.GAUGE_NEEDLE_ARROW1);
                vals.Add(RadialGauge.NeedleTypes.NeedleArrow1);
                names.Add(DesignerIconResources.GAUGE_NEEDLE_ARROW2);
                vals.Add(RadialGauge.NeedleTypes.NeedleArrow2);

                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_GAUGE_NEEDLETYPE, "NeedleType", DesignerIconResources.STRING_CATEGORY_GAUGE_APPEARANCE_NEEDLE, typeof(RadialGauge.NeedleTypes), names, vals, false, false));
                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_GAUGE_NEEDLECOLOR, "NeedleColor", DesignerIconResources.STRING_CATEGORY_GAUGE_APPEARANCE_NEEDLE, false, false, false));

                names = new List<string>();
                vals = new List<object>();

                names.Add(DesignerIconResources.GAUGE_BORDER_NONE);
                vals.Add(RadialGauge.BorderTypes.None);
                names.Add(DesignerIconResources.GAUGE_BORDER_BORDER1);
                vals.Add(RadialGauge.BorderTypes.Border1);

                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_GAUGE_BORDERTYPE, "BorderType", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(RadialGauge.BorderTypes), names, vals, false, false));
                
                // ValueUM is free text under the simple text filter.
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_GAUGE_UMVALUE, "ValueUM", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_DATA, typeof(string), false, false));

                // One list of numeric format strings serves both ValueFormat and ScaleFormat; the
                // same names and vals objects go to both combos. In .NET custom numeric format
                // syntax, "0.00" renders 3.14159 as "3.14".
                names = new List<string>();
                vals = new List<object>();

                names.Add("0");
                vals.Add("0");
                names.Add("0.0");
                vals.Add("0.0");
                names.Add("0.00");
                vals.Add("0.00");
                names.Add("0.000");
                vals.Add("0.000");
                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_GAUGE_VALUEFORMAT, "ValueFormat", DesignerIconResources.STRING_CATEGORY_DATA, typeof(RadialGauge.BorderTypes), names, vals, false, false));
                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_GAUGE_SCALEFORMAT, "ScaleFormat", DesignerIconResources.STRING_CATEGORY_GAUGE_APPEARANCE_SCALE, typeof(RadialGauge.BorderTypes), names, vals, false, false));

                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_GAUGE_SHOWVALUE, "ShowValue", DesignerIconResources.STRING_CATEGORY_DATA, typeof(bool), false, false));

                // The range items set two colored bands with their values, offset, tick interval,
                // width and height. RangeType, at the end, chooses Normal or RiseMode.
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_GAUGE_SHOWRANGE, "ShowRange", DesignerIconResources.STRING_CATEGORY_RANGEGAUGE, typeof(bool), false, false));
                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_GAUGE_RANGECOLOR1, "RangeColor1", DesignerIconResources.STRING_CATEGORY_RANGEGAUGE, false, false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_GAUGE_RANGEVALUE1, "RangeValue1", TextEditor.Filters.DOUBLE_FILTER, DesignerIconResources.STRING_CATEGORY_RANGEGAUGE, typeof(double), false, false));
                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_GAUGE_RANGECOLOR2, "RangeColor2", DesignerIconResources.STRING_CATEGORY_RANGEGAUGE, false, false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_GAUGE_RANGEVALUE2, "RangeValue2", TextEditor.Filters.DOUBLE_FILTER, DesignerIconResources.STRING_CATEGORY_RANGEGAUGE, typeof(double), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_GAUGE_RANGEOFFSET, "RangeOffset", TextEditor.Filters.DOUBLE_FILTER, DesignerIconResources.STRING_CATEGORY_RANGEGAUGE, typeof(double), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_GAUGE_RANGETICKINTERVAL, "RangeTickInterval", TextEditor.Filters.DOUBLE_FILTER, DesignerIconResources.STRING_CATEGORY_RANGEGAUGE, typeof(double), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_GAUGE_RANGEWIDTH, "RangeWidth", TextEditor.Filters.DOUBLE_POSITIVEGREATER01_FILTER, DesignerIconResources.STRING_CATEGORY_RANGEGAUGE, typeof(double), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_GAUGE_RANGEHEIGHT, "RangeHeight", TextEditor.Filters.DOUBLE_POSITIVEGREATER01_FILTER, DesignerIconResources.STRING_CATEGORY_RANGEGAUGE, typeof(double), false, false));
                names = new List<string>();
                vals = new List<object>();

                names.Add(DesignerIconResources.GAUGE_RANGE_NORMAL);
                vals.Add(RadialGauge.RangeTypes.Normal);
                names.Add(DesignerIconResources.GAUGE_RANGE_RISEMODE);
                vals.Add(RadialGauge.RangeTypes.RiseMode);

                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_GAUGE_VALUEFORMAT, "RangeType", DesignerIconResources.STRING_CATEGORY_RANGEGAUGE, typeof(RadialGauge.RangeTypes), names, vals, false, false));
            }
            #endregion

            #region --- LINEARGAUGE ---

            // LinearGauge adds ShowValue before Value, so ShowValue heads the Data category.
            if (m_source is LinearGauge)
            {
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_GAUGE_SHOWVALUE, "ShowValue", DesignerIconResources.STRING_CATEGORY_DATA, typeof(bool), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_GAUGE_VALUE, "Value", TextEditor.Filters.DOUBLE_FILTER, DesignerIconResources.STRING_CATEGORY_DATA, typeof(double), true, false));

                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_GAUGE_MINVALUE, "MinValue", TextEditor.Filters.DOUBLE_FILTER, DesignerIconResources.STRING_CATEGORY_DATA, typeof(double), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_GAUGE_MAXVALUE, "MaxValue", TextEditor.Filters.DOUBLE_FILTER, DesignerIconResources.STRING_CATEGORY_DATA, typeof(double), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_FONT, "FontFamily", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_LGAUGE_APPEARANCE, typeof(FontFamily), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_FONTSIZE, "FontSize", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_LGAUGE_APPEARANCE, typeof(double), false, false));

                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_FONTSTYLE, "FontStyle", DesignerIconResources.STRING_CATEGORY_LGAUGE_APPEARANCE, typeof(FontStyle), false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_FONTWEIGHT, "FontWeight", DesignerIconResources.STRING_CATEGORY_LGAUGE_APPEARANCE, typeof(FontWeight), false, false));

                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_TEXTCOLOR, "Foreground", DesignerIconResources.STRING_CATEGORY_LGAUGE_APPEARANCE, false, true, false));

                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_GAUGE_UMVALUE, "ValueUM", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_DATA, typeof(string), false, false));
                List<string> names = new List<string>();
                List<object> vals = new List<object>();

                // Direction labels map to LinearGauge.GaugeDirections members; list order sets the
                // combo order.
                names.Add(DesignerIconResources.LGAUGE_UP);
                vals.Add(LinearGauge.GaugeDirections.Up);
                names.Add(DesignerIconResources.LGAUGE_DOWN);
                vals.Add(LinearGauge.GaugeDirections.Down);
                names.Add(DesignerIconResources.LGAUGE_LEFT);
                vals.Add(LinearGauge.GaugeDirections.Left);
                names.Add(DesignerIconResources.LGAUGE_RIGHT);
                vals.Add(LinearGauge.GaugeDirections.Right);

                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_LGAUGE_GAUGETYPE, "GaugeType", DesignerIconResources.STRING_CATEGORY_LGAUGE_APPEARANCE, typeof(RadialGauge.NeedleTypes), names, vals, false, false));

                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_LGAUGE_BACKCOLOR, "BackgroundColor", DesignerIconResources.STRING_CATEGORY_LGAUGE_APPEARANCE, false, false, false));
                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_LGAUGE_FORECOLOR, "ForegroundColor", DesignerIconResources.STRING_CATEGORY_LGAUGE_APPEARANCE, false, false, false));
                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_LGAUGE_BORDERCOLOR, "BorderColor", DesignerIconResources.STRING_CATEGORY_LGAUGE_APPEARANCE, false, false, false));

                // BorderRadius here is a single double edited as text, unlike the Border element's
                // CornerRadius, which gets the thickness/corner editor.
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_CORNERRADIUS, "BorderRadius", TextEditor.Filters.DOUBLE_POSITIVE_FILTER, DesignerIconResources.STRING_CATEGORY_LGAUGE_APPEARANCE, typeof(double), false, false));
                names = new List<string>();
                vals = new List<object>();

                names.Add("0");
                vals.Add("0");
                names.Add("0.0");
                vals.Add("0.0");
                names.Add("0.00");
                vals.Add("0.00");
                names.Add("0.000");
                vals.Add("0.000");
                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_GAUGE_VALUEFORMAT, "ValueFormat", DesignerIconResources.STRING_CATEGORY_DATA, typeof(RadialGauge.BorderTypes), names, vals, false, false));
            }
            #endregion

            #region --- CHART ---

            // The type test uses the icon Chart type, while the ChartType values come from the
            // enum of the runtime Chart control.
            if (m_source is SelriVo.Icons.Chart)
            {
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_CHART_TITLE, "Title", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(string), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_CHART_LABELFONTSIZE, "LabelFontSize", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(double), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_CHART_TITLEFONTSIZE, "TitleFontSize", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(double), false, false));
                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_CHART_BACKGROUNDTITLE, "BackgroundTitleColor", DesignerIconResources.STRING_CATEGORY_APPEARANCE, false, true, false));
                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_CHART_FOREGROUNDTITLE, "ForegroundTitleColor", DesignerIconResources.STRING_CATEGORY_APPEARANCE, false, true, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_CHART_SHOWCOMMANDS, "ShowChartCommands", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_CHART_SHOWSCROLLBARS, "ShowScrollBars", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_CHART_ENABLEZOOM, "EnableZoom", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_CHART_SHOWPRINTBUTTON, "ShowPrintButton", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), false, false));

                List<string> names = new List<string>();
                List<object> vals = new List<object>();

                names.Add(DesignerIconResources.STRING_PROPERTY_CHART_TYPELINE);
                vals.Add(SelriVo.Runtime.Controls.Chart.ChartTypes.Line);
                names.Add(DesignerIconResources.STRING_PROPERTY_CHART_TYPEBAR);
                vals.Add(SelriVo.Runtime.Controls.Chart.ChartTypes.Bar);

                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_CHART_TYPE, "ChartType", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(SelriVo.Runtime.Controls.Chart.ChartTypes), names, vals, false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_CHART_TILEBARS, "TileBars", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), false, false));
                
                names = new List<string>();
                vals = new List<object>();

                // The first entry, labelled STRING_NOTREND, stores "" as the Trend value. Trend
                // names follow in the order the data logger lists them, each used as both label
                // and value.
                names.Add(DesignerIconResources.STRING_NOTREND);
                vals.Add("");
                // EditorHelper.CurrentProject must be set. When it has no DataLogger, the Trend
                // combo is left out entirely and the chart panel shows no trend row.
                if (EditorHelper.CurrentProject.DataLogger != null)
                {
                    foreach (SelriVo.DataLogger.Trend trend in EditorHelper.CurrentProject.DataLogger.Trends)
                    {
                        names.Add(trend.Name);
                        vals.Add(trend.Name);
                    }

                    PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_CHART_TREND, "Trend", DesignerIconResources.STRING_CATEGORY_DATA, typeof(string), names, vals, false, false));
                }

                names = new List<string>();
                vals = new List<object>();

                // Interval values are fixed string keys stored as they are in the Interval
                // property, while labels come from resources. Changing a key changes what is
                // saved.
                names.Add(DesignerIconResources.STRING_PROPERTY_CHART_INTERVAL_ALL);
                vals.Add("ALL");
                names.Add(DesignerIconResources.STRING_PROPERTY_CHART_INTERVAL_LAST5MINUTES);
                vals.Add("LAST5MINUTES");
                names.Add(DesignerIconResources.STRING_PROPERTY_CHART_INTERVAL_LAST10MINUTES);
                vals.Add("LAST10MINUTES");
                names.Add(DesignerIconResources.STRING_PROPERTY_CHART_INTERVAL_LASTHOUR);
                vals.Add("LASTHOUR");
                names.Add(DesignerIconResources.STRING_PROPERTY_CHART_INTERVAL_LAST2HOURS);
                vals.Add("LAST2HOURS");
                names.Add(DesignerIconResources.STRING_PROPERTY_CHART_INTERVAL_LAST6HOURS);
                vals.Add("LAST6HOURS");
                names.Add(DesignerIconResources.STRING_PROPERTY_CHART_INTERVAL_LAST12HOURS);
                vals.Add("LAST12HOURS");
                names.Add(DesignerIconResources.STRING_PROPERTY_CHART_INTERVAL_LASTDAY);
                vals.Add("LASTDAY");
                names.Add(DesignerIconResources.STRING_PROPERTY_CHART_INTERVAL_LASTTWODAYS);
                vals.Add("LASTTWODAYS");
                names.Add(DesignerIconResources.STRING_PROPERTY_CHART_INTERVAL_LASTTHREEDAYS);
                vals.Add("LASTTHREEDAYS");
                names.Add(DesignerIconResources.STRING_PROPERTY_CHART_INTERVAL_LASTWEEK);
                vals.Add("LASTWEEK");
                names.Add(DesignerIconResources.STRING_PROPERTY_CHART_INTERVAL_LASTMONTH);
                vals.Add("LASTMONTH");
                names.Add(DesignerIconResources.STRING_PROPERTY_CHART_INTERVAL_AVERAGEMONTH_LASTYEAR);
                vals.Add("AVERAGEMONTH_LASTYEAR");
                names.Add(DesignerIconResources.STRING_PROPERTY_CHART_INTERVAL_AVERAGETOTALMONTH_LASTYEAR);
                vals.Add("AVERAGETOTALMONTH_LASTYEAR");
                names.Add(DesignerIconResources.STRING_PROPERTY_CHART_INTERVAL_ALL_MONTHLY);
                vals.Add("ALL_MONTHLY");
                names.Add(DesignerIconResources.STRING_PROPERTY_CHART_INTERVAL_LASTYEAR_MONTHLY);
                vals.Add("LASTYEAR_MONTHLY");
                names.Add(DesignerIconResources.STRING_PROPERTY_CHART_INTERVAL_LASTMONTH_DAILY);
                vals.Add("LASTMONTH_DAILY");
                names.Add(DesignerIconResources.STRING_PROPERTY_CHART_INTERVAL_LASTWEEK_DAILY);
                vals.Add("LASTWEEK_DAILY");

                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_CHART_INTERVAL, "Interval", DesignerIconResources.STRING_CATEGORY_DATA, typeof(string), names, vals, false, false));

                names = new List<string>();
                vals = new List<object>();

                // A combo over a bool: the all-tracks label stores true and the one-track label
                // stores false. ShowTrackNumber then takes an integer through the filter named for
                // values greater than 0.
                names.Add(DesignerIconResources.STRING_PROPERTY_CHART_SHOWALLTRACKS);
                vals.Add(true);
                names.Add(DesignerIconResources.STRING_PROPERTY_CHART_SHOWONETRACK);
                vals.Add(false);

                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_CHART_TRACKS, "ShowAllTracks", DesignerIconResources.STRING_CATEGORY_DATA, typeof(bool), names, vals, false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_CHART_TRACKINDEX, "ShowTrackNumber", TextEditor.Filters.SINTEGER_POSITIVEGREATER0_FILTER, DesignerIconResources.STRING_CATEGORY_DATA, typeof(int), false, false));
                
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_CHART_UPDATE, "Update", DesignerIconResources.STRING_CATEGORY_DATA, typeof(bool), false, false));
            }
            #endregion

            #region --- CLOCK ---

            // Clock gets the same text, font, alignment and border items as TextDisplay, without
            // the security items.
            if (m_source is Clock)
            {
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_CLOCK_TEXT, "Text", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(string), true, true));

                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_FONT, "FontFamily", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(FontFamily), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_FONTSIZE, "FontSize", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(double), false, false));

                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_FONTSTYLE, "FontStyle", DesignerIconResources.STRING_CATEGORY_TEXT, typeof(FontStyle), false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_FONTWEIGHT, "FontWeight", DesignerIconResources.STRING_CATEGORY_TEXT, typeof(FontWeight), false, false));

                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_TEXTCOLOR, "Foreground", DesignerIconResources.STRING_CATEGORY_TEXT, false, true, false));

                List<string> names = new List<string>();
                List<object> vals = new List<object>();

                names.Add(DesignerIconResources.HORIZONTAL_ALIGNMENT_LEFT);
                vals.Add(HorizontalAlignment.Left);
                names.Add(DesignerIconResources.HORIZONTAL_ALIGNMENT_CENTER);
                vals.Add(HorizontalAlignment.Center);
                names.Add(DesignerIconResources.HORIZONTAL_ALIGNMENT_RIGHT);
                vals.Add(HorizontalAlignment.Right);

                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_TEXTHALIGNMENT, "TextHorizontalAlignment", DesignerIconResources.STRING_CATEGORY_TEXT, typeof(HorizontalAlignment), names, vals, false, false));

                names = new List<string>();
                vals = new List<object>();

                names.Add(DesignerIconResources.VERTICAL_ALIGNMENT_TOP);
                vals.Add(VerticalAlignment.Top);
                names.Add(DesignerIconResources.VERTICAL_ALIGNMENT_CENTER);
                vals.Add(VerticalAlignment.Center);
                names.Add(DesignerIconResources.VERTICAL_ALIGNMENT_BOTTOM);
                vals.Add(VerticalAlignment.Bottom);

                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_TEXTVALIGNMENT, "TextVerticalAlignment", DesignerIconResources.STRING_CATEGORY_TEXT, typeof(VerticalAlignment), names, vals, false, false));

                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_BACKGROUND, "TextBackground", DesignerIconResources.STRING_CATEGORY_APPEARANCE, false, true, false));

                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_BORDERBRUSH, "TextBorderBrush", DesignerIconResources.STRING_CATEGORY_APPEARANCE, false, true, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_BORDERTHICKNESS, "TextBorderThickness", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(Thickness), false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_BORDERRADIUS, "TextBorderRadius", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(CornerRadius), false, false));
            }

            #endregion

            #region --- LIGHT / ALARMLIGHT ---

            // Light is the SelriVo.Icons.Light alias declared at the top of the namespace, not any
            // other Light type in scope.
            if (m_source is Light || m_source is AlarmLight)
            {
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_LED_ISON, "IsOn", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), true, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_LED_BLINK, "Blink", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), true, false));

                List<string> names = new List<string>();
                List<object> vals = new List<object>();
                // BlinkSpeed options store doubles so they match the property's declared double
                // type. Labels and values are paired by position.
                names.Add(DesignerIconResources.STRING_PROPERTY_LED_BLINK_025);
                vals.Add(2.0);
                names.Add(DesignerIconResources.STRING_PROPERTY_LED_BLINK_05);
                vals.Add(1.0);
                names.Add(DesignerIconResources.STRING_PROPERTY_LED_BLINK_1);
                vals.Add(0.5);
                names.Add(DesignerIconResources.STRING_PROPERTY_LED_BLINK_2);
                vals.Add(0.25);

                // Declared bindable or not, BlinkSpeed is a combo, so the row loop clears its
                // Bindable flag and it gets no tag button.
                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_LED_BLINKSPEED, "BlinkSpeed", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(double), names, vals, true, false));

                // LedColor is offered only for Light. AlarmLight shares the on, blink and speed
                // items but not the color.
                if (m_source is Light)
                    PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_LED_COLOR, "LedColor", DesignerIconResources.STRING_CATEGORY_APPEARANCE, true, true, false));
            }

            #endregion

            #region --- SWITCHIMAGE ---

            // SwitchImage pickers start in the library folders of its current images, falling back
            // to "Switchgear".
            if (m_source is SwitchImage)
            {
                string deffolder0 = GetDefaultFolder(((m_source as SwitchImage).Image0Source), "Switchgear");
                string deffolder1 = GetDefaultFolder(((m_source as SwitchImage).Image1Source), "Switchgear");

                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_SWITCHIMAGE_ISON, "IsOn", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), true, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_SWITCHIMAG_OFFSTRING, "OffString", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(string), true, true));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_SWITCHIMAG_ONSTRING, "OnString", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(string), true, true));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_SWITCHIMAGE_INVERSEMODE, "InverseMode", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), true, false));
                // Whatever flags they are built with, image items end up without a tag button,
                // because the image branch of the row loop clears Bindable.
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_SWITCHIMAGE_IMG0, "Image0Source", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(ImageSource), deffolder0, true, false));
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_SWITCHIMAGE_IMG1, "Image1Source", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(ImageSource), deffolder1, true, false));

                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_ISREADONLY, "IsReadOnly", DesignerIconResources.STRING_CATEGORY_SECURITY, typeof(bool), false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_DIALOGMODIFY, "DialogModify", DesignerIconResources.STRING_CATEGORY_SECURITY, typeof(bool), false, false));
            }
            #endregion

            #region --- SWITCH ---

            // Switch extends the SwitchImage items with command state, pressed state, pulse time,
            // write mode, a double-button flag and button images.
            if (m_source is Switch)
            {
                string deffolder0 = GetDefaultFolder(((m_source as Switch).Image0Source), "Switchgear");
                string deffolder1 = GetDefaultFolder(((m_source as Switch).Image1Source), "Switchgear");

                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_SWITCH_ISON, "IsOn", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), true, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_SWITCH_ISONCOMMAND, "IsOnCommand", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), true, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_SWITCH_ISPRESSED, "IsPressed", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), false, false));

                List<string> names = new List<string>();
                List<object> vals = new List<object>();

                // Pulse options are ints. Each labelled entry stores a thousand times the seconds
                // shown, for example "2 sec" stores 2000, and the first entry stores 0.
                names.Add(DesignerIconResources.STRING_PROPERTY_SWITCH_QUICKPULSE);
                vals.Add(0);
                names.Add("0.5 sec");
                vals.Add(500);
                names.Add("1 sec");
                vals.Add(1000);
                names.Add("2 sec");
                vals.Add(2000);
                names.Add("3 sec");
                vals.Add(3000);

                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_SWITCH_PULSETIME, "PulseTime", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(int), names, vals, false, false));

                names = new List<string>();
                vals = new List<object>();

                // Write modes are stored as the plain ints 0, 1 and 2, paired by position with
                // their resource labels.
                names.Add(DesignerIconResources.STRING_SWITCH_MONOSTABLE);
                vals.Add(0);
                names.Add(DesignerIconResources.STRING_SWITCH_BISTABLE);
                vals.Add(1);
                names.Add(DesignerIconResources.STRING_SWITCH_SYNCRO);
                vals.Add(2);

                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_SWITCHMODE, "WriteMode", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(int), names, vals, false, false));

                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_SWITCH_DOUBLEBUTTON, "ShowDoubleButton", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_SWITCHIMAG_OFFSTRING, "OffString", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(string), true, true));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_SWITCHIMAG_ONSTRING, "OnString", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(string), true, true));
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_SWITCHIMAGE_IMG0, "Image0Source", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(ImageSource), deffolder0, true, false));
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_SWITCHIMAGE_IMG1, "Image1Source", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(ImageSource), deffolder1, true, false));
                // The two button images reuse the folders found for the state images; no search is
                // made from the button images themselves.
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_SWITCH_BUTTON, "ButtonSource", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(ImageSource), deffolder0, true, false));
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_SWITCH_BUTTONPRESSED, "ButtonPressedSource", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(ImageSource), deffolder1, true, false));
            }
            #endregion

            #region --- COMMAND ---

            // Command's single picker starts in the folder of its current image, or in "Commands"
            // when there is no match.
            if (m_source is Command)
            {
                string deffolder = GetDefaultFolder(((m_source as Command).ImageSource), "Commands");

                List<string> names = new List<string>();
                List<object> vals = new List<object>();
                // ExeCommand stores one of these fixed string keys. Parameters1 and Parameters2
                // are free text.
                names.Add(DesignerIconResources.STRING_COMMAND_OPENSYNOPTIC);
                vals.Add("OPEN_SYNOPTIC");
                names.Add(DesignerIconResources.STRING_COMMAND_OPENEVENTSLOG);
                vals.Add("OPEN_EVENTSLOG");
                names.Add(DesignerIconResources.STRING_COMMAND_OPENALARMSLOG);
                vals.Add("OPEN_ALARMSLOG");
                names.Add(DesignerIconResources.STRING_COMMAND_OPENALARMS);
                vals.Add("OPEN_ALARMS");
                names.Add(DesignerIconResources.STRING_COMMAND_OPENCHARTS);
                vals.Add("OPEN_CHARTS");
                names.Add(DesignerIconResources.STRING_COMMAND_OPENSCHEDULERS);
                vals.Add("OPEN_SCHEDULERS");
                names.Add(DesignerIconResources.STRING_COMMAND_OPENSETTINGS);
                vals.Add("OPEN_SETTINGS");
                names.Add(DesignerIconResources.STRING_COMMAND_OPENLINK);
                vals.Add("OPEN_LINK");
                names.Add(DesignerIconResources.STRING_COMMAND_WRITE_DATA);
                vals.Add("WRITE_DATA");
                names.Add(DesignerIconResources.STRING_COMMAND_WRITE_MULTIDATA);
                vals.Add("WRITE_MULTIDATA");
                names.Add(DesignerIconResources.STRING_COMMAND_EXITAPP);
                vals.Add("EXIT_APP");

                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_COMMAND, "ExeCommand", DesignerIconResources.STRING_CATEGORY_COMMAND, typeof(string), names, vals, false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_COMMAND_PARAMETERS1, "Parameters1", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_COMMAND, typeof(string), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_COMMAND_PARAMETERS2, "Parameters2", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_COMMAND, typeof(string), false, false));
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_COMMAND_IMG, "ImageSource", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(ImageSource), deffolder, true, false));
            }
            #endregion

            #region --- ROTATE ---

            // RotateImage's picker falls back to "Fans & Pumps".
            if (m_source is RotateImage)
            {
                string deffolder = GetDefaultFolder(((m_source as RotateImage).ImageSource), "Fans & Pumps");

                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_ROTATE_ISON, "IsOn", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), true, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_ROTATE_CLOCKWISE, "ClockWise", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), true, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_ROTATE_SPEED, "RotationSpeed", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(double), true, false));
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_ROTATE_IMG, "ImageSource", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(ImageSource),deffolder, true, false));
            }
            #endregion

            #region --- MOVIE ---

            // Movie's folder comes from frame F0 alone. F0 is appended after F1 to F4, so it is
            // listed last in the frames category.
            if (m_source is Movie)
            {
                string deffolder = GetDefaultFolder(((m_source as Movie).F0Source), "Boilers");

                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_MOVIE_ISON, "IsOn", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), true, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_MOVIE_INVERSEMODE, "InverseMode", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), true, false));
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_MOVIE_F1, "F1Source", DesignerIconResources.STRING_CATEGORY_MOVIEFRAMES, typeof(ImageSource),deffolder, true, false));
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_MOVIE_F2, "F2Source", DesignerIconResources.STRING_CATEGORY_MOVIEFRAMES, typeof(ImageSource),deffolder, true, false));
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_MOVIE_F3, "F3Source", DesignerIconResources.STRING_CATEGORY_MOVIEFRAMES, typeof(ImageSource),deffolder, true, false));
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_MOVIE_F4, "F4Source", DesignerIconResources.STRING_CATEGORY_MOVIEFRAMES, typeof(ImageSource),deffolder, true, false));
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_MOVIE_F0, "F0Source", DesignerIconResources.STRING_CATEGORY_MOVIEFRAMES, typeof(ImageSource),deffolder, true, false));
            }

            #endregion

            #region --- STATUSIMAGE ---

            // StatusImage gets six Condition, Image and Status triples, then the default image and
            // string. All its pickers share the folder found from the default image.
            if (m_source is StatusImage)
            {
                string deffolder = GetDefaultFolder(((m_source as StatusImage).ImageDefaultSource), "Switchgear");

                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_FONT, "FontFamily", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(FontFamily), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_FONTSIZE, "FontSize", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(double), false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_FONTSTYLE, "FontStyle", DesignerIconResources.STRING_CATEGORY_TEXT, typeof(FontStyle), false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_FONTWEIGHT, "FontWeight", DesignerIconResources.STRING_CATEGORY_TEXT, typeof(FontWeight), false, false));
                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_TEXTCOLOR, "Foreground", DesignerIconResources.STRING_CATEGORY_TEXT, false, true, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_GAUGE_VALUE, "Value", TextEditor.Filters.DOUBLE_FILTER, DesignerIconResources.STRING_CATEGORY_DATA, typeof(double), true, false));
                // Conditions are stored as text under the simple text filter; nothing here
                // validates their content.
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_STATUSIMAGE_C1, "Condition1", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_CONDITIONS, typeof(string), false, false));
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_STATUSIMAGE_I1, "Image1Source", DesignerIconResources.STRING_CATEGORY_CONDITIONS, typeof(ImageSource),deffolder, true, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_STATUSIMAGE_S1, "Status1String", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_CONDITIONS, typeof(string), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_STATUSIMAGE_C2, "Condition2", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_CONDITIONS, typeof(string), false, false));
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_STATUSIMAGE_I2, "Image2Source", DesignerIconResources.STRING_CATEGORY_CONDITIONS, typeof(ImageSource),deffolder, true, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_STATUSIMAGE_S2, "Status2String", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_CONDITIONS, typeof(string), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_STATUSIMAGE_C3, "Condition3", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_CONDITIONS, typeof(string), false, false));
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_STATUSIMAGE_I3, "Image3Source", DesignerIconResources.STRING_CATEGORY_CONDITIONS, typeof(ImageSource),deffolder, true, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_STATUSIMAGE_S3, "Status3String", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_CONDITIONS, typeof(string), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_STATUSIMAGE_C4, "Condition4", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_CONDITIONS, typeof(string), false, false));
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_STATUSIMAGE_I4, "Image4Source", DesignerIconResources.STRING_CATEGORY_CONDITIONS, typeof(ImageSource),deffolder, true, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_STATUSIMAGE_S4, "Status4String", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_CONDITIONS, typeof(string), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_STATUSIMAGE_C5, "Condition5", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_CONDITIONS, typeof(string), false, false));
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_STATUSIMAGE_I5, "Image5Source", DesignerIconResources.STRING_CATEGORY_CONDITIONS, typeof(ImageSource),deffolder, true, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_STATUSIMAGE_S5, "Status5String", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_CONDITIONS, typeof(string), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_STATUSIMAGE_C6, "Condition6", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_CONDITIONS, typeof(string), false, false));
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_STATUSIMAGE_I6, "Image6Source", DesignerIconResources.STRING_CATEGORY_CONDITIONS, typeof(ImageSource),deffolder, true, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_STATUSIMAGE_S6, "Status6String", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_CONDITIONS, typeof(string), false, false));

                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_STATUSIMAGE_IDEF, "ImageDefaultSource", DesignerIconResources.STRING_CATEGORY_CONDITIONS, typeof(ImageSource),deffolder, true, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_STATUSIMAGE_SDEF, "StatusDefaultString", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_CONDITIONS, typeof(string), false, false));
            }
            #endregion

            #region --- EXTENDEDIMAGE ---

            // Passing "" lets GetDefaultFolder fall back to "Boilers" when the background image is
            // not in the library.
            if (m_source is ExtendedImage)
            {
                string deffolder = GetDefaultFolder(((m_source as ExtendedImage).BackgroundImageSource), "");

                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_IMAGE, "BackgroundImageSource", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(ImageSource), deffolder, true, false));
            }
            #endregion

            #region --- PIPE ---

            // Pipe items all sit in the Fluid category.
            if (m_source is Pipe)
            {
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_PIPE_ISON, "IsOn", DesignerIconResources.STRING_CATEGORY_FLUID, typeof(bool), true, false));
                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_PIPEFLUIDBRUSH, "FluidBrush", DesignerIconResources.STRING_CATEGORY_FLUID, false, true, false));
                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_PIPEBRUSH, "PipeBrush", DesignerIconResources.STRING_CATEGORY_FLUID, false, true, false));
            }
            #endregion

            #region --- SCHEDULER ---

            // Scheduler and SAScheduler share one section. Their image pickers start in the fixed
            // "Modulo Icons" folder, with no library search.
            if (m_source is Scheduler || m_source is SAScheduler)
            {
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_SWITCHIMAGE_ISON, "IsOn", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), true, false));
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_SWITCHIMAGE_IMG0, "Image0Source", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(ImageSource),"Modulo Icons", true, false));
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_SWITCHIMAGE_IMG1, "Image1Source", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(ImageSource), "Modulo Icons", true, false));

                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_PONOFF_BANDCOLOR, "BandColor", DesignerIconResources.STRING_CATEGORY_APPEARANCE, true, false, false));

                List<string> names = new List<string>();
                List<object> vals = new List<object>();

                // GroupIndex entries pair resource labels with int values. The values are not
                // consecutive, and the no-group entry is appended after the all-groups entry, so
                // it is listed last.
                names.Add(DesignerIconResources.STRING_PROPERTY_PONOFF_GROUP1);
                vals.Add(0);
                names.Add(DesignerIconResources.STRING_PROPERTY_PONOFF_GROUP2);
                vals.Add(1);
                names.Add(DesignerIconResources.STRING_PROPERTY_PONOFF_GROUP3);
                vals.Add(2);
                names.Add(DesignerIconResources.STRING_PROPERTY_PONOFF_GROUP4);
                vals.Add(3);
                names.Add(DesignerIconResources.STRING_PROPERTY_PONOFF_GROUP5);
                vals.Add(4);
                names.Add(DesignerIconResources.STRING_PROPERTY_PONOFF_GROUP12);
                vals.Add(241);
                names.Add(DesignerIconResources.STRING_PROPERTY_PONOFF_GROUP123);
                vals.Add(242);
                names.Add(DesignerIconResources.STRING_PROPERTY_PONOFF_ALLGROUPS);
                vals.Add(255);

                names.Add(DesignerIconResources.STRING_PROPERTY_PONOFF_NOGROUP);
                vals.Add(254);

                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_PONOFF_GROUPINDEX, "GroupIndex", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(int), names, vals, false, false));

                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_PONOFF_GROUPORDER, "GroupOrder", TextEditor.Filters.SINTEGER_POSITIVEGREATER0_FILTER, DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(int), false, false));
            }
            #endregion

            #region --- PID ---

            // PID combines the text and font items, the manual and auto images, value position,
            // setpoint flag and an engineering-units category.
            if (m_source is PID)
            {
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_PID_TEXT, "Text", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(string), true, false));

                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_FONT, "FontFamily", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(FontFamily), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_FONTSIZE, "FontSize", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(double), false, false));

                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_FONTSTYLE, "FontStyle", DesignerIconResources.STRING_CATEGORY_TEXT, typeof(FontStyle), false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_FONTWEIGHT, "FontWeight", DesignerIconResources.STRING_CATEGORY_TEXT, typeof(FontWeight), false, false));

                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_TEXTCOLOR, "Foreground", DesignerIconResources.STRING_CATEGORY_TEXT, false, true, false));

                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_PID_ISAUTOMATIC, "IsAutomatic", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), true, false));
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_PID_IMG0, "ManualImageSource", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(ImageSource), "Modulo Icons", true, false));
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_PID_IMG1, "AutoImageSource", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(ImageSource),"Modulo Icons", true, false));

                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_PID_FLIPBACKIMAGE, "FlipBackgroundImage", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), false, false));

                // Value positions are uint items; the uint branch of the row loop gives them a
                // TextEditor with the integer filter.
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_PID_VALUELEFTPOSITION, "ValueLeftPosition", TextEditor.Filters.INTEGER_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_POSITION, typeof(uint), true, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_PID_VALUETOPPOSITION, "ValueTopPosition", TextEditor.Filters.INTEGER_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_POSITION, typeof(uint), true, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_PID_USESETPOINT, "UseSetpoint", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), true, false));

                List<string> names = new List<string>();
                List<object> vals = new List<object>();

                names.Add(DesignerIconResources.STRING_PROPERTY_PID_XPCENTER);
                vals.Add(true);
                names.Add(DesignerIconResources.STRING_PROPERTY_PID_XPSIDE);
                vals.Add(false);

                // XpCenter is a bool chosen through a combo: the center label stores true and the
                // side label stores false.
                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_PID_XPPOSITION, "XpCenter", DesignerIconResources.STRING_CATEGORY_PIDEU, typeof(bool), names, vals, false, true));

                names = new List<string>();
                vals = new List<object>();

                names.Add("0");
                vals.Add("0");
                names.Add("0.0");
                vals.Add("0.0");
                names.Add("0.00");
                vals.Add("0.00");
                names.Add("0.000");
                vals.Add("0.000");

                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_PID_XFORMAT, "XFormat", DesignerIconResources.STRING_CATEGORY_PIDEU, typeof(string), names, vals, false, false));

                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_PID_XUM, "XUM", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_PIDEU, typeof(string), false, false));

                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_PID_MINSETPOINT, "MinSetpoint", TextEditor.Filters.DOUBLE_FILTER, DesignerIconResources.STRING_CATEGORY_PIDEU, typeof(double), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_PID_MAXSETPOINT, "MaxSetpoint", TextEditor.Filters.DOUBLE_FILTER, DesignerIconResources.STRING_CATEGORY_PIDEU, typeof(double), false, false));
            }
            #endregion

            #region --- ROnOff ---
            // ROnOff carries the PID items in a different order and groups its units under its own
            // category.
            if (m_source is ROnOff)
            {
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_PID_TEXT, "Text", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(string), true, false));

                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_PID_ISAUTOMATIC, "IsAutomatic", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), true, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_PID_FLIPBACKIMAGE, "FlipBackgroundImage", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), false, false));
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_PID_IMG0, "ManualImageSource", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(ImageSource), "Modulo Icons", false, false));
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_PID_IMG1, "AutoImageSource", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(ImageSource), "Modulo Icons", false, false));

                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_FONT, "FontFamily", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(FontFamily), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_FONTSIZE, "FontSize", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(double), false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_FONTSTYLE, "FontStyle", DesignerIconResources.STRING_CATEGORY_TEXT, typeof(FontStyle), false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_FONTWEIGHT, "FontWeight", DesignerIconResources.STRING_CATEGORY_TEXT, typeof(FontWeight), false, false));

                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_PID_VALUELEFTPOSITION, "ValueLeftPosition", TextEditor.Filters.INTEGER_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_POSITION, typeof(uint), true, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_PID_VALUETOPPOSITION, "ValueTopPosition", TextEditor.Filters.INTEGER_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_POSITION, typeof(uint), true, false));

                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_TEXTCOLOR, "Foreground", DesignerIconResources.STRING_CATEGORY_TEXT, false, true, false));

                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_PID_USESETPOINT, "UseSetpoint", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), true, false));

                List<string> names = new List<string>();
                List<object> vals = new List<object>();

                names.Add(DesignerIconResources.STRING_PROPERTY_PID_XPCENTER);
                vals.Add(true);
                names.Add(DesignerIconResources.STRING_PROPERTY_PID_XPSIDE);
                vals.Add(false);

                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_PID_XPPOSITION, "XpCenter", DesignerIconResources.STRING_CATEGORY_RONOFFEU, typeof(bool), names, vals, false, true));

                names = new List<string>();
                vals = new List<object>();

                names.Add("0");
                vals.Add("0");
                names.Add("0.0");
                vals.Add("0.0");
                names.Add("0.00");
                vals.Add("0.00");
                names.Add("0.000");
                vals.Add("0.000");

                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_PID_XFORMAT, "XFormat", DesignerIconResources.STRING_CATEGORY_RONOFFEU, typeof(string), names, vals, false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_PID_XUM, "XUM", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_RONOFFEU, typeof(string), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_PID_MINSETPOINT, "MinSetpoint", TextEditor.Filters.DOUBLE_FILTER, DesignerIconResources.STRING_CATEGORY_RONOFFEU, typeof(double), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_PID_MAXSETPOINT, "MaxSetpoint", TextEditor.Filters.DOUBLE_FILTER, DesignerIconResources.STRING_CATEGORY_RONOFFEU, typeof(double), false, false));
            }
            #endregion

            #region --- COMPENSATOR ---
            // Compensator has X and Y unit blocks; XFormat and YFormat share one list of format
            // strings.
            if (m_source is Compensator)
            {
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_PID_TEXT, "Text", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(string), true, false));

                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_FONT, "FontFamily", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(FontFamily), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_FONTSIZE, "FontSize", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(double), false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_FONTSTYLE, "FontStyle", DesignerIconResources.STRING_CATEGORY_TEXT, typeof(FontStyle), false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_FONTWEIGHT, "FontWeight", DesignerIconResources.STRING_CATEGORY_TEXT, typeof(FontWeight), false, false));

                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_PID_ISAUTOMATIC, "IsAutomatic", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), true, false));
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_BACKGROUNDIMAGE, "BackgroundImageSource", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(ImageSource), "Modulo Icons", true, false));

                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_PID_FLIPBACKIMAGE, "FlipBackgroundImage", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool), false, false));

                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_PID_VALUELEFTPOSITION, "ValueLeftPosition", TextEditor.Filters.INTEGER_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_POSITION, typeof(uint), true, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_PID_VALUETOPPOSITION, "ValueTopPosition", TextEditor.Filters.INTEGER_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_POSITION, typeof(uint), true, false));

                List<string> names = new List<string>();
                List<object> vals = new List<object>();

                names = new List<string>();
                vals = new List<object>();

                names.Add("0");
                vals.Add("0");
                names.Add("0.0");
                vals.Add("0.0");
                names.Add("0.00");
                vals.Add("0.00");
                names.Add("0.000");
                vals.Add("0.000");

                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_COMPENSATOR_XFORMAT, "XFormat", DesignerIconResources.STRING_CATEGORY_COMPENSATOREU, typeof(string), names, vals, false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_COMPENSATOR_XUM, "XUM", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_COMPENSATOREU, typeof(string), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_COMPENSATOR_MINX, "MinX", TextEditor.Filters.DOUBLE_FILTER, DesignerIconResources.STRING_CATEGORY_COMPENSATOREU, typeof(double), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_COMPENSATOR_MAXX, "MaxX", TextEditor.Filters.DOUBLE_FILTER, DesignerIconResources.STRING_CATEGORY_COMPENSATOREU, typeof(double), false, false));

                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_COMPENSATOR_YFORMAT, "YFormat", DesignerIconResources.STRING_CATEGORY_COMPENSATOREU, typeof(string), names, vals, false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_COMPENSATOR_YUM, "YUM", TextEditor.Filters.TEXT_FILTER, DesignerIconResources.STRING_CATEGORY_COMPENSATOREU, typeof(string), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_COMPENSATOR_MINY, "MinY", TextEditor.Filters.DOUBLE_FILTER, DesignerIconResources.STRING_CATEGORY_COMPENSATOREU, typeof(double), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_COMPENSATOR_MAXY, "MaxY", TextEditor.Filters.DOUBLE_FILTER, DesignerIconResources.STRING_CATEGORY_COMPENSATOREU, typeof(double), false, false));
            }
            #endregion

            #region --- BORDER ---

            // Border uses dedicated thickness and corner item classes instead of PropertyItem with
            // a type argument. The row loop tests neither class by name, so the editor they get
            // depends on the PropertyType they report.
            if (m_source is Border)
            {
                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_BORDERFILL, "Background", DesignerIconResources.STRING_CATEGORY_APPEARANCE, false, true, false));
                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_BORDERCOLOR, "BorderBrush", DesignerIconResources.STRING_CATEGORY_APPEARANCE, false, true, false));

                PropertyList.Add(new PropertyThicknessItem(DesignerIconResources.STRING_PROPERTY_BORDERTHICK, "BorderThickness", DesignerIconResources.STRING_CATEGORY_APPEARANCE, false, false));
                PropertyList.Add(new PropertyCornerRadiusItem(DesignerIconResources.STRING_PROPERTY_CORNERRADIUS, "CornerRadius", DesignerIconResources.STRING_CATEGORY_APPEARANCE, false, false));
            }
            #endregion

            #region --- SHAPES ---

            // Shape is the System.Windows.Shapes base type, so any WPF shape gets fill, stroke,
            // thickness and dash items.
            if (m_source is Shape)
            {
                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_FILL, "Fill", DesignerIconResources.STRING_CATEGORY_APPEARANCE, false, true, false));
                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_STROKE, "Stroke", DesignerIconResources.STRING_CATEGORY_APPEARANCE, false, true, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_STROKETHICKNESS, "StrokeThickness", TextEditor.Filters.DOUBLE_POSITIVEGREATER01_FILTER, DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(double), false, false));

                List<string> names = new List<string>();
                List<object> vals = new List<object>();

                // Dash arrays follow WPF's StrokeDashArray rule of alternating dash and gap
                // lengths in multiples of StrokeThickness. With thickness 2, {3,3} draws 6-unit
                // dashes and 6-unit gaps, and {1,0} leaves no gap.
                names.Add(DesignerIconResources.DASHLINE_CONTINUE);
                vals.Add(new DoubleCollection(new double[] { 1, 0 }));
                names.Add(DesignerIconResources.DASHLINE_TRAT);
                vals.Add(new DoubleCollection(new double[] { 3, 3 }));
                names.Add(DesignerIconResources.DASHLINE_POINTS);
                vals.Add(new DoubleCollection(new double[] { 1, 2 }));
                names.Add(DesignerIconResources.DASHLINE_POINTTRAT);
                vals.Add(new DoubleCollection(new double[] { 3, 1, 1, 1 }));
                // The combo branch of the row loop passes only the name, label and lists to
                // ComboEditor, so the type argument given to any combo item is not read there.
                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_DASHLINE, "StrokeDashArray", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(HorizontalAlignment), names, vals, false, false));
            }
            #endregion

            #region --- TEXTBLOCK ---

            // TextBlock gets only its text and font items.
            if (m_source is TextBlock)
            {
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_TEXTBLOCK_TEXT, "Text", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(string), true, false));

                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_FONT, "FontFamily", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(FontFamily), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_FONTSIZE, "FontSize", TextEditor.Filters.DOUBLE_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_TEXT, typeof(double), false, false));

                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_FONTSTYLE, "FontStyle", DesignerIconResources.STRING_CATEGORY_TEXT, typeof(FontStyle), false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_FONTWEIGHT, "FontWeight", DesignerIconResources.STRING_CATEGORY_TEXT, typeof(FontWeight), false, false));
            }
            #endregion

            #region --- SYNOPTICCANVAS ---

            // Description and Group are inserted at positions 0 and 1, so General comes before the
            // Position category that Width and Height start.
            if (m_source is SynopticCanvas)
            {
                string deffolder = GetDefaultFolder(((m_source as SynopticCanvas).BackgroundImageSource), "Backgrounds");

                PropertyList.Insert(0, new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_TEXTBLOCK_DESCRIPTION, "Description", TextEditor.Filters.SIMPLETEXT_FILTER, DesignerIconResources.STRING_CATEGORY_GENERAL, typeof(string), false, false));

                List<string> names = new List<string>();
                List<object> vals = new List<object>();

                // The first area option stores "" under the STRING_NOAREA label; each entry of
                // m_areas follows as both label and value.
                names.Add(DesignerIconResources.STRING_NOAREA);
                vals.Add("");
                foreach (string s in m_areas)
                {
                    names.Add(s);
                    vals.Add(s);
                }

                PropertyList.Insert(1, new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_AREA, "Group", DesignerIconResources.STRING_CATEGORY_GENERAL, typeof(string), names, vals, false, false));

                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_SHOWGRID, "ShowGrid", DesignerIconResources.STRING_CATEGORY_POSITION, typeof(bool), false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_SNAP, "Snap", DesignerIconResources.STRING_CATEGORY_POSITION, typeof(bool), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_SNAPX, "SnapX", TextEditor.Filters.SINTEGER_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_POSITION, typeof(int), false, false));
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_SNAPY, "SnapY", TextEditor.Filters.SINTEGER_POSITIVEGREATER1_FILTER, DesignerIconResources.STRING_CATEGORY_POSITION, typeof(int), false, false));

                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_BACKGROUNDIMAGESOURCE, "BackgroundImageSource", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(ImageSource), deffolder, true, false));
                PropertyList.Add(new PropertyColorItem(DesignerIconResources.STRING_PROPERTY_BACKGROUND, "Background", DesignerIconResources.STRING_CATEGORY_APPEARANCE, false, true, false));
                // IconSource's picker opens directly in "Synoptic Icons".
                PropertyList.Add(new PropertyImageSourceItem(DesignerIconResources.STRING_PROPERTY_SYNOPTICICON, "IconSource", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(ImageSource), "Synoptic Icons", false, false));

                // Vista canvas
                names = new List<string>();
                vals = new List<object>();

                // View mode labels map to SynopticCanvas.CanvasViewMode members in list order.
                names.Add(DesignerIconResources.STRING_SYNOPTICCANVAS_VIEWFILL);
                vals.Add(SynopticCanvas.CanvasViewMode.ResizeMode);
                names.Add(DesignerIconResources.STRING_SYNOPTICCANVAS_VIEWSCROLL);
                vals.Add(SynopticCanvas.CanvasViewMode.NormalMode);
                names.Add(DesignerIconResources.STRING_SYNOPTICCANVAS_VIEWSTRETCHUNIFORM);
                vals.Add(SynopticCanvas.CanvasViewMode.StretchUniformFill);

                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_VIEWMODE, "ViewMode", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(SynopticCanvas.CanvasViewMode), names, vals, false, false));

                // OPCServerName uses TEXT_FILTER, where most free-text items use
                // SIMPLETEXT_FILTER.
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_OPCSEVERNAME, "OPCServerName", TextEditor.Filters.TEXT_FILTER, DesignerIconResources.STRING_CATEGORY_ADVANCED, typeof(string), false, false));
                
                names = new List<string>();
                vals = new List<object>();

                // User-level options pair resource labels with ints. The same label and value set
                // is built again for the IconBase security combos.
                names.Add(DesignerIconResources.STRING_SECURITY_ADMIN);
                vals.Add(255);
                names.Add(DesignerIconResources.STRING_SECURITY_MANAGER);
                vals.Add(200);
                names.Add(DesignerIconResources.STRING_SECURITY_SUPERVISOR);
                vals.Add(100);
                names.Add(DesignerIconResources.STRING_SECURITY_MANTAINER);
                vals.Add(50);
                names.Add(DesignerIconResources.STRING_SECURITY_GUEST);
                vals.Add(0);
                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_VIEWUSERLEVEL, "User", DesignerIconResources.STRING_CATEGORY_SECURITY, typeof(int), names, vals, false, false));

                names = new List<string>();
                vals = new List<object>();

                // Device labels map to SynopticCanvas.Devices members; STRING_VIEW_ALL stores
                // Desktop.
                names.Add(DesignerIconResources.STRING_VIEW_ALL);
                vals.Add(SynopticCanvas.Devices.Desktop);
                names.Add(DesignerIconResources.STRING_VIEW_ONLYDESKTOP);
                vals.Add(SynopticCanvas.Devices.DesktopOnly);
                names.Add(DesignerIconResources.STRING_VIEW_ONLYPHONE);
                vals.Add(SynopticCanvas.Devices.Phone);
                names.Add(DesignerIconResources.STRING_VIEW_ONLYTOUCH);
                vals.Add(SynopticCanvas.Devices.Touch);
                names.Add(DesignerIconResources.STRING_VIEW_WIDGET);
                vals.Add(SynopticCanvas.Devices.Widget);
                PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_VIEWDEVICE, "Device", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(SynopticCanvas.Devices), names, vals, false, false));
            }
            #endregion

            // IconBase items come after every type section. Description and Help are inserted at
            // the front, position extras join the existing Position expander, security joins an
            // expander if a section already opened one, and mouse items open a new one.
            if (m_source is IconBase)
            {
                // Help is inserted at 1 after Description at 0, so the pair stays in that order at
                // the top and pushes down anything inserted earlier.
                PropertyList.Insert(0, new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_TEXTBLOCK_DESCRIPTION, "Description", TextEditor.Filters.TEXT_FILTER, DesignerIconResources.STRING_CATEGORY_GENERAL, typeof(string), false, false));
                PropertyList.Insert(1, new PropertyMultiLineTextItem(DesignerIconResources.STRING_PROPERTY_TEXTBLOCK_HELP, "Help", DesignerIconResources.STRING_CATEGORY_GENERAL, false, false));
                List<string> names = new List<string>();
                List<object> vals = new List<object>();

                names.Add(DesignerIconResources.STRING_SECURITY_ADMIN);
                vals.Add(255);
                names.Add(DesignerIconResources.STRING_SECURITY_MANAGER);
                vals.Add(200);
                names.Add(DesignerIconResources.STRING_SECURITY_SUPERVISOR);
                vals.Add(100);
                names.Add(DesignerIconResources.STRING_SECURITY_MANTAINER);
                vals.Add(50);
                names.Add(DesignerIconResources.STRING_SECURITY_GUEST);
                vals.Add(0);

                // A Command gets the same three security items under different label resources;
                // property names and values are identical.
                if (m_source is Command)
                {
                    PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_SECURITYREADLEVELCOMMAND, "SecurityReadLevel", DesignerIconResources.STRING_CATEGORY_SECURITY, typeof(int), names, vals, false, false));
                    PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_SECURITYWRITELEVELCOMMAND, "SecurityWriteLevel", DesignerIconResources.STRING_CATEGORY_SECURITY, typeof(int), names, vals, false, false));
                    
                    PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_RELOGINCOMMAND, "Relogin", DesignerIconResources.STRING_CATEGORY_SECURITY, typeof(bool), false, false));
                }
                else
                {
                    PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_SECURITYREADLEVEL, "SecurityReadLevel", DesignerIconResources.STRING_CATEGORY_SECURITY, typeof(int), names, vals, false, false));
                    PropertyList.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_SECURITYWRITELEVEL, "SecurityWriteLevel", DesignerIconResources.STRING_CATEGORY_SECURITY, typeof(int), names, vals, false, false));
                    PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_RELOGIN, "Relogin", DesignerIconResources.STRING_CATEGORY_SECURITY, typeof(bool), false, false));
                }
                // ShowTooltip, Selectable and ShowSelectBorder form the mouse category for every
                // IconBase.
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_SHOWTOOLTIP, "ShowTooltip", DesignerIconResources.STRING_CATEGORY_MOUSE, typeof(bool), false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_SELECTABLE, "Selectable", DesignerIconResources.STRING_CATEGORY_MOUSE, typeof(bool), false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_SHOWSELECTBORDER, "ShowSelectBorder", DesignerIconResources.STRING_CATEGORY_MOUSE, typeof(bool), false, false));

                // RotationAngle, FlipH and FlipV join the Position expander started near the top,
                // so they appear after X, Y, Width and Height.
                PropertyList.Add(new PropertyTextItem(DesignerIconResources.STRING_PROPERTY_ROTATIONANGLE, "RotationAngle", TextEditor.Filters.DOUBLEGRANULAR01_FILTER, DesignerIconResources.STRING_CATEGORY_POSITION, typeof(double), false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_FLIPH, "FlipH", DesignerIconResources.STRING_CATEGORY_POSITION, typeof(bool), false, false));
                PropertyList.Add(new PropertyItem(DesignerIconResources.STRING_PROPERTY_FLIPV, "FlipV", DesignerIconResources.STRING_CATEGORY_POSITION, typeof(bool), false, false));
            }

            #region --- FILL_EXPANDERS AND FILL_EDITORS ---

            // Second phase: each descriptor becomes one row in its category expander.
            foreach (PropertyItem prp in PropertyList)
            {
                Expander exp;
                // Example for an IconBase that is not a SynopticCanvas: the list begins
                // Description, Help (General), X, Y, Width, Height (Position), Visibility
                // (Appearance). Expanders are created General, Position, Appearance in that order,
                // and RotationAngle, added near the end, lands in the existing Position expander.
                if (!inserted.Contains(prp.Category))
                {
                    exp = new Expander();
                    exp.Margin = new Thickness(0, 0, 5, 0);

                    StackPanel stk = new StackPanel();
                    stk.Focusable = true;
                    stk.Margin = new Thickness(20, 0, 0, 0);
                    stk.HorizontalAlignment = HorizontalAlignment.Stretch;
                    exp.Content = stk;
                    // The category string is both the expander header and the key kept in
                    // inserted, so items of one category must use an identical string.
                    exp.Header = prp.Category;
                    exps.Add(exp);
                    inserted.Add(prp.Category);
                    // Each expander is added to PropertiesStack when its category is first met,
                    // which fixes the expander order.
                    PropertiesStack.Children.Add(exp);
                    // Every expander starts open.
                    exp.IsExpanded = true;
                }
                else
                {
                    // The index found in inserted selects the matching expander from exps.
                    exp = exps[inserted.IndexOf(prp.Category)];
                }

                // Rows go into the StackPanel set as the expander's Content when the expander was
                // made.
                StackPanel lstk = exp.Content as StackPanel;

                #region -- INIZIALIZZO EDITORS --

                // Each row is a two-column grid: the editor in column 0 and, when the item is
                // bindable, a TagEditor in column 1.
                Grid lgtext = new Grid();
                lgtext.ColumnDefinitions.Add(new ColumnDefinition());
                lgtext.ColumnDefinitions.Add(new ColumnDefinition());
                // Column 1 is fixed at 20 pixels for the tag button; column 0 takes the remaining
                // width.
                lgtext.ColumnDefinitions[1].Width = new GridLength(20);

                // The grid joins the expander before its editor is chosen; if no branch matches
                // the item's type, no editor is placed in it.
                lstk.Children.Add(lgtext);

                // The item's class is tested first and its PropertyType second, so a combo item
                // declared with any type, such as double, bool or int, always gets a ComboEditor.
                if (prp is PropertyComboItem)
                {
                    ComboEditor cmbe = new ComboEditor(m_source, prp.PropertyName, prp.DisplayName, (prp as PropertyComboItem).Names, (prp as PropertyComboItem).Values);
                    lgtext.Children.Add(cmbe);
                    m_editors.Add(cmbe);
                    // Combo rows never get a tag button: Bindable is forced off before the tag
                    // step reads it.
                    prp.Bindable = false;
                    cmbe.SetValue(Grid.ColumnProperty, 0);
                    cmbe.SetValue(Grid.ColumnSpanProperty, 1);
                }
                else
                    if (prp is PropertyColorItem)
                    {
                        // Color rows keep their Bindable flag, so a bindable color gets a
                        // TagEditor.
                        ColorEditor coloredit = new ColorEditor(m_source, prp.PropertyName, prp.DisplayName, (prp as PropertyColorItem).Onlysolid);
                        lgtext.Children.Add(coloredit);
                        m_editors.Add(coloredit);
                        coloredit.SetValue(Grid.ColumnProperty, 0);
                        coloredit.SetValue(Grid.ColumnSpanProperty, 1);
                    }
                    else
                        if (prp is PropertyMultiLineTextItem)
                        {
                            // Help uses the multi-line editor and is never bindable.
                            MultiLineTextEditor testr = new MultiLineTextEditor(m_source, prp.PropertyName, prp.DisplayName);
                            lgtext.Children.Add(testr);
                            m_editors.Add(testr);
                            prp.Bindable = false;
                            testr.SetValue(Grid.ColumnProperty, 0);
                            testr.SetValue(Grid.ColumnSpanProperty, 1);
                        }
                        else
                            if (prp is PropertyImageSourceItem)
                            {
                                // Image rows start the picker in the folder computed for the item
                                // and are never bindable.
                                ImageSourceEditor imgsrcedit = new ImageSourceEditor(m_source, prp.PropertyName, prp.DisplayName, (prp as PropertyImageSourceItem).InitialDirectory);
                                lgtext.Children.Add(imgsrcedit);
                                m_editors.Add(imgsrcedit);
                                prp.Bindable = false;
                                imgsrcedit.SetValue(Grid.ColumnProperty, 0);
                                imgsrcedit.SetValue(Grid.ColumnSpanProperty, 1);
                            }
                            else
                                if (prp.PropertyType == typeof(double))
                                {
                                    // Double, uint, int and string rows all get a TextEditor with
                                    // the item's filter. These branches expect the item to be a
                                    // PropertyTextItem, since the filter is read through that
                                    // cast.
                                    TextEditor textedit = new TextEditor(m_source, prp.PropertyName, prp.DisplayName, (prp as PropertyTextItem).Filter);
                                    lgtext.Children.Add(textedit);
                                    m_editors.Add(textedit);
                                    textedit.SetValue(Grid.ColumnProperty, 0);
                                    textedit.SetValue(Grid.ColumnSpanProperty, 1);
                                }
                                else if (prp.PropertyType == typeof(uint))
                                {
                                    TextEditor textedit = new TextEditor(m_source, prp.PropertyName, prp.DisplayName, (prp as PropertyTextItem).Filter);
                                    lgtext.Children.Add(textedit);
                                    m_editors.Add(textedit);
                                    textedit.SetValue(Grid.ColumnProperty, 0);
                                    textedit.SetValue(Grid.ColumnSpanProperty, 1);
                                }
                                else if (prp.PropertyType == typeof(int))
                                {
                                    TextEditor textedit = new TextEditor(m_source, prp.PropertyName, prp.DisplayName, (prp as PropertyTextItem).Filter);
                                    lgtext.Children.Add(textedit);
                                    m_editors.Add(textedit);
                                    textedit.SetValue(Grid.ColumnProperty, 0);
                                    textedit.SetValue(Grid.ColumnSpanProperty, 1);
                                }
                                else
                                    if (prp.PropertyType == typeof(string))
                                    {
                                        TextEditor textedit = new TextEditor(m_source, prp.PropertyName, prp.DisplayName, (prp as PropertyTextItem).Filter);
                                        lgtext.Children.Add(textedit);
                                        m_editors.Add(textedit);
                                        textedit.SetValue(Grid.ColumnProperty, 0);
                                        textedit.SetValue(Grid.ColumnSpanProperty, 1);
                                    }
                                    else
                                        if (prp.PropertyType == typeof(Thickness))
                                        {
                                            // Thickness and CornerRadius rows both use
                                            // ThicknessCornerEditor and are never bindable.
                                            ThicknessCornerEditor textedit = new ThicknessCornerEditor(m_source, prp.PropertyName, prp.DisplayName);
                                            lgtext.Children.Add(textedit);
                                            m_editors.Add(textedit);
                                            prp.Bindable = false;
                                            textedit.SetValue(Grid.ColumnProperty, 0);
                                            textedit.SetValue(Grid.ColumnSpanProperty, 1);                                        }
                                        else
                                            if (prp.PropertyType == typeof(CornerRadius))
                                            {
                                                ThicknessCornerEditor textedit = new ThicknessCornerEditor(m_source, prp.PropertyName, prp.DisplayName);
                                                lgtext.Children.Add(textedit);
                                                m_editors.Add(textedit);
                                                prp.Bindable = false;
                                                textedit.SetValue(Grid.ColumnProperty, 0);
                                                textedit.SetValue(Grid.ColumnSpanProperty, 1);                                            }
                                            else
                                                if (prp.PropertyType == typeof(FontStyle))
                                                {
                                                    // Type-built combos create fresh lists for each row;
                                                    // here the three FontStyles values are offered.
                                                    List<string> names = new List<string>();
                                                    List<object> vals = new List<object>();

                                                    names.Add(DesignerIconResources.FONTSTYLE_NORMAL);
                                                    vals.Add(FontStyles.Normal);
                                                    names.Add(DesignerIconResources.FONTSTYLE_OBLIQUE);
                                                    vals.Add(FontStyles.Oblique);
                                                    names.Add(DesignerIconResources.FONTSTYLE_ITALIC);
                                                    vals.Add(FontStyles.Italic);

                                                    ComboEditor textedit = new ComboEditor(m_source, prp.PropertyName, prp.DisplayName, names, vals);
                                                    lgtext.Children.Add(textedit);
                                                    prp.Bindable = false;
                                                    m_editors.Add(textedit);
                                                    textedit.SetValue(Grid.ColumnProperty, 0);
                                                    textedit.SetValue(Grid.ColumnSpanProperty, 1);
                                                }
                                                else
                                                    if (prp.PropertyType == typeof(Visibility))
                                                    {
                                                        // Visibility is a two-entry combo, but unlike the
                                                        // other combo branches it keeps Bindable as
                                                        // declared, so it can get a tag button.
                                                        List<string> names = new List<string>();
                                                        List<object> vals = new List<object>();

                                                        names.Add(DesignerIconResources.STRING_YES);
                                                        vals.Add(Visibility.Visible);
                                                        names.Add(DesignerIconResources.STRING_NO);
                                                        vals.Add(Visibility.Collapsed);

                                                        ComboEditor textedit = new ComboEditor(m_source, prp.PropertyName, prp.DisplayName, names, vals);
                                                        lgtext.Children.Add(textedit);
                                                        m_editors.Add(textedit);
                                                        textedit.SetValue(Grid.ColumnProperty, 0);
                                                        textedit.SetValue(Grid.ColumnSpanProperty, 1);
                                                    }
                                                    else
                                                        if (prp.PropertyType == typeof(FontWeight))
                                                        {
                                                            // Font weights offer four FontWeights values, and
                                                            // the row is not bindable.
                                                            List<string> names = new List<string>();
                                                            List<object> vals = new List<object>();

                                                            names.Add(DesignerIconResources.FONTWEIGHT_ULTRALIGHT);
                                                            vals.Add(FontWeights.UltraLight);
                                                            names.Add(DesignerIconResources.FONTWEIGHT_NORMAL);
                                                            vals.Add(FontWeights.Normal);
                                                            names.Add(DesignerIconResources.FONTWEIGHT_BOLD);
                                                            vals.Add(FontWeights.Bold);
                                                            names.Add(DesignerIconResources.FONTWEIGHT_ULTRABOLD);
                                                            vals.Add(FontWeights.UltraBold);

                                                            prp.Bindable = false;
                                                            ComboEditor combitem = new ComboEditor(m_source, prp.PropertyName, prp.DisplayName, names, vals);
                                                            lgtext.Children.Add(combitem);
                                                            m_editors.Add(combitem);
                                                            combitem.SetValue(Grid.ColumnProperty, 0);
                                                            combitem.SetValue(Grid.ColumnSpanProperty, 1);
                                                        }
                                                        else
                                                            if (prp.PropertyType == typeof(FontFamily))
                                                            {
                                                                // Fonts are limited to three family names, each
                                                                // stored as a FontFamily object; the row is not
                                                                // bindable.
                                                                List<string> names = new List<string>();
                                                                List<object> vals = new List<object>();

                                                                names.Add("Arial");
                                                                vals.Add(new FontFamily("Arial"));
                                                                names.Add("Microsoft Sans Serif");
                                                                vals.Add(new FontFamily("Microsoft Sans Serif"));
                                                                names.Add("Verdana");
                                                                vals.Add(new FontFamily("Verdana"));

                                                                ComboEditor textedit = new ComboEditor(m_source, prp.PropertyName, prp.DisplayName, names, vals);

                                                                prp.Bindable = false;
                                                                lgtext.Children.Add(textedit);
                                                                m_editors.Add(textedit);
                                                                textedit.SetValue(Grid.ColumnProperty, 0);
                                                                textedit.SetValue(Grid.ColumnSpanProperty, 1);
                                                            }
                                                            else
                                                                if (prp.PropertyType == typeof(TextAlignment))
                                                                {
                                                                    // TextAlignment rows offer the four alignments,
                                                                    // including Justify, and are not bindable.
                                                                    List<string> names = new List<string>();
                                                                    List<object> vals = new List<object>();

                                                                    names.Add(DesignerIconResources.TEXTALIGNMENT_LEFT);
                                                                    vals.Add(TextAlignment.Left);
                                                                    names.Add(DesignerIconResources.TEXTALIGNMENT_CENTER);
                                                                    vals.Add(TextAlignment.Center);
                                                                    names.Add(DesignerIconResources.TEXTALIGNMENT_RIGHT);
                                                                    vals.Add(TextAlignment.Right);
                                                                    names.Add(DesignerIconResources.TEXTALIGNMENT_JUSTIFY);
                                                                    vals.Add(TextAlignment.Justify);

                                                                    ComboEditor textedit = new ComboEditor(m_source, prp.PropertyName, prp.DisplayName, names, vals);

                                                                    prp.Bindable = false;
                                                                    lgtext.Children.Add(textedit);
                                                                    m_editors.Add(textedit);
                                                                    textedit.SetValue(Grid.ColumnProperty, 0);
                                                                    textedit.SetValue(Grid.ColumnSpanProperty, 1);
                                                                }
                                                                else
                                                                    #region --- BOOL ---
                                                                    if (prp.PropertyType == typeof(bool))
                                                                    {
                                                                        // Bool rows get a BooleanEditor and keep their
                                                                        // Bindable flag.
                                                                        BooleanEditor textedit = new BooleanEditor(m_source, prp.PropertyName, prp.DisplayName);
                                                                        lgtext.Children.Add(textedit);
                                                                        m_editors.Add(textedit);
                                                                        textedit.SetValue(Grid.ColumnProperty, 0);
                                                                        textedit.SetValue(Grid.ColumnSpanProperty, 1);
                                                                    }

                #endregion
                #endregion

                #region -- TAG PROPERTIES --

                // Tag step: only items whose Bindable flag survived the editor choice get a
                // TagEditor.
                if (prp.Bindable)
                {
                    // EditorHelper.CurrentSynoptic must be set; HasBinding reports whether this
                    // element and property already have a binding.
                    bool isbinded = EditorHelper.CurrentSynoptic.HasBinding(m_source, prp.PropertyName);
                    // If any tag binded--> disable editor
                    TagEditor lgtag = new TagEditor(prp.PropertyName, prp.PropertyType, m_source, isbinded, prp.DisplayName);
                    // The TagEditor receives the property name, type, element, current binding
                    // state and label.
                    lgtext.Children.Add(lgtag);
                    // The last editor added is this row's editor. When the property is bound, that
                    // editor is disabled, so the value cannot be typed over the binding.
                    m_editors[m_editors.Count - 1].IsEnabled = !isbinded;
                    lgtag.SetValue(Grid.ColumnProperty, 1);
                    lgtag.SetValue(Grid.ColumnSpanProperty, 1);
                    lgtag.HorizontalAlignment = HorizontalAlignment.Left;
                    lgtag.Margin = new Thickness(1, 1, 0, 1);
                    // A locked item shows its tag button disabled, so its binding state cannot be
                    // changed from this panel.
                    lgtag.IsEnabled = !prp.Locked;
                }
                #endregion
            }
            #endregion
        }

        /// <summary>
        /// Asks every editor of the current panel, in display order, to run its own UpdateSource.
        /// Each entry of m_editors must implement IEditor.
        /// </summary>
        public void UpdateSource()
        {
            foreach (UserControl cntr in m_editors)
            {
                (cntr as IEditor).UpdateSource();
            }
        }

        /// <summary>
        /// Reports, through ref outputs, what a default action on the last shown element would do.
        /// islink means a tag button for the element's main property exists, isproperty means an
        /// image editor applies instead, and menutext names the action. It uses static state only,
        /// so it reflects whichever PropertyEditor set its Source last.
        /// </summary>
        internal static void CheckDefaultProperty(ref bool islink, ref bool isproperty, ref string menutext)
        {
            // Outputs are reset first; with no match both flags stay false and the text stays
            // MENU_TEXTLINKPROPERTY.
            islink = false;
            isproperty = false;
            menutext = DesignerIconResources.MENU_TEXTLINKPROPERTY;
            foreach (Button b in TagButtons)
            {
                // Each button must be an ImageButton carrying a string Tag. The comparisons use
                // the lowercased tag, so "IsOn" and "ison" match alike.
                string tag = (b as ImageButton).Tag as string;
                // Tag buttons are scanned before editors, and the first match returns at once. A
                // TextDisplay keeps the default link text.
                if (m_staticsource is TextDisplay && tag.ToLower() == "text")
                    {
                        islink = true;
                        menutext = DesignerIconResources.MENU_TEXTLINKPROPERTY;
                        return;
                }
                else if ((m_staticsource is RotateImage ||
                    m_staticsource is SwitchImage ||
                    m_staticsource is Light ||
                    m_staticsource is Movie ||
                    m_staticsource is AlarmLight) && (tag.ToLower() == "ison"))
                    {
                        islink = true;
                        // The IsOn elements switch the text to MENU_ISONLINKPROPERTY.
                        menutext = DesignerIconResources.MENU_ISONLINKPROPERTY;
                        return;
                }
            }

            // Reached only when no tag button matched; only an ExtendedImage with a
            // BackgroundImageSource editor sets isproperty.
            foreach (IEditor i in m_staticeditors)
            {
                if ((m_staticsource is ExtendedImage && i.GetPropertyName().ToLower() == "backgroundimagesource"))
                {
                    // Reports the image property rather than a link, with MENU_CHANGEIMAGEPROPERTY
                    // as the text.
                    isproperty = true;
                    menutext = DesignerIconResources.MENU_CHANGEIMAGEPROPERTY;
                    return;
                }
            }
        }

        /// <summary>
        /// Performs the default action for the last shown element. It clicks the tag button of the
        /// main property (Text, Value or IsOn), or opens the image picker of an ExtendedImage
        /// background or a Command image. The first match returns; with no match nothing happens.
        /// </summary>
        internal static void OpenDefaultProperty()
        {
            // The foreach casts every entry to ImageButton, so TagButtons must hold only
            // ImageButtons here.
            foreach (ImageButton b in TagButtons)
            {
                string tag = b.Tag as string;
                if (m_staticsource is TextDisplay && tag.ToLower() == "text")
                {
                    // RaiseEvent with Button.ClickEvent runs the button's Click handlers, as a
                    // user click would.
                    b.RaiseEvent(new RoutedEventArgs(Button.ClickEvent));
                    return;
                }
                // SetpointDisplay and RadialGauge default to their Value tag button.
                if (m_staticsource is SetpointDisplay && tag.ToLower() == "value")
                {
                    b.RaiseEvent(new RoutedEventArgs(Button.ClickEvent));
                    return;
                }
                // The else attaches only to this RadialGauge test. Since every branch returns, the
                // IsOn test still runs for any button the preceding tests did not match.
                if (m_staticsource is RadialGauge && tag.ToLower() == "value")
                {
                    b.RaiseEvent(new RoutedEventArgs(Button.ClickEvent));
                    return;
                }
                else
                    if ((m_staticsource is RotateImage ||
                        m_staticsource is SwitchImage ||
                        m_staticsource is Light ||
                         m_staticsource is Movie ||
                    m_staticsource is AlarmLight) && tag.ToLower() == "ison")
                    {
                        b.RaiseEvent(new RoutedEventArgs(Button.ClickEvent));
                        return;
                    }

            }

            // Reached only when no tag button matched. The cast assumes the named editor is an
            // ImageSourceEditor, which is the editor the row loop creates for image items.
            foreach (IEditor i in m_staticeditors)
            {
                // Browse is called on the editor itself, with no tag button involved.
                if (m_staticsource is ExtendedImage && i.GetPropertyName().ToLower() == "backgroundimagesource")
                {
                    (i as ImageSourceEditor).Browse();
                    return;
                }
                // A Command's default is its image picker, since the tag-button scan has no
                // Command case.
                if (m_staticsource is Command && i.GetPropertyName().ToLower() == "imagesource")
                {
                    (i as ImageSourceEditor).Browse();
                    return;
                }

            }
        }
    }
}
