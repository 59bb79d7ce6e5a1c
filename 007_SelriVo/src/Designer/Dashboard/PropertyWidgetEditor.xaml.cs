/*
 * Builds the property panel for whichever designer element is assigned to Source. The Source
 * setter stores the element in both an instance field and a static field, clears the shared
 * tag-button lists and rebuilds the layout while m_initializing is set, then writes the title.
 * FillPropertyLayout runs in two passes. First it collects PropertyItem descriptors according to
 * whether the source is a DashboardEditor, a UIWidgetSynoptic or a UIWidgetBase. Then it turns
 * each descriptor into an editor control in a per-category Expander, bound by property name to the
 * widget's Configuration or the dashboard's CurrentDashboard. Every editor created is tracked in
 * m_editors, which is also published statically, and items still marked Bindable get a TagEditor
 * in a second grid column.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using SelriVo.Serialization;
using SelriVo.Icons;
using Microsoft.Win32;
using SelriVo.IO;

namespace SelriVo.Designer.Dashboard
{
    public partial class PropertyWidgetEditor : UserControl, IPropertyEditor
    {
        public static Dictionary<string, OPCItemElement> ItemsCollection;

        /// <summary>
        /// Static lists shared by every instance of this panel; the Source setter empties both on
        /// every assignment before the layout is rebuilt.
        /// </summary>
        static internal List<Button> ModifyTagButtons = new List<Button>();
        static internal List<Button> TagButtons = new List<Button>();
        /// <summary>
        /// True only while the Source setter is running FillPropertyLayout for a newly assigned
        /// element.
        /// </summary>
        bool m_initializing;
        FrameworkElement m_source;
        /// <summary>
        /// Static copy of the most recently assigned Source from any instance, so it reflects
        /// whichever panel was set last.
        /// </summary>
        internal static FrameworkElement m_staticsource;
        List<string> m_areas;
        /// <summary>
        /// Holds one editor control per built property row, in build order; FillPropertyLayout
        /// clears it at the start of each rebuild.
        /// </summary>
        List<UserControl> m_editors;
        /// <summary>
        /// Refers to the same list object as m_editors, so clearing or adding through either field
        /// is seen through the other.
        /// </summary>
        static internal List<UserControl> m_staticeditors;
        public event PropertyChangedDelegate PropertyChanged;
        /// <summary>
        /// Carries one property change; the old value is read by reflection in the constructor, so
        /// an instance must be built before the property is actually changed.
        /// </summary>
        public class PropertyChangedEventArgs
        {
            public FrameworkElement SelectedIcon { get; set; }
            public object NewValue;
            public object OldValue;
            public string PropertyName;
            public object Owner;

            public PropertyChangedEventArgs(object owner, string propertyname, object newvalue)
            {
                // GetProperty looks up a public instance property by exact name and returns null
                // when none matches, in which case OldValue stays null; a null owner throws at
                // GetType.
                PropertyInfo p = owner.GetType().GetProperty(propertyname);
                if (p != null)
                    OldValue = p.GetValue(owner, null);

                NewValue = newvalue;
                PropertyName = propertyname;
                Owner = owner;

            }
        }
        public delegate void PropertyChangedDelegate(object sender, PropertyChangedEventArgs e);

        /// <summary>
        /// Registers this instance as the static m_PropertyEditor of the four editor types, so the
        /// most recently constructed panel is the one they refer to until a Source assignment
        /// registers again.
        /// </summary>
        public PropertyWidgetEditor()
        {
            this.InitializeComponent();
            m_editors = new List<UserControl>();
           

            TextEditor.m_PropertyEditor = this;
            ComboEditor.m_PropertyEditor = this;
            ColorEditor.m_PropertyEditor = this;
            BooleanEditor.m_PropertyEditor = this;
          
           
            
        }
        /// <summary>
        /// Writes newvalue straight into the named property by reflection; if the owner has no
        /// public property of that name, GetProperty returns null and SetValue throws a
        /// NullReferenceException.
        /// </summary>
        public void PerformPropertyChanged(object owner, string propertyname, object newvalue)
        {
            owner.GetType().GetProperty(propertyname).SetValue(owner, newvalue);
        }


        public FrameworkElement Source
        {

            get { return m_source; }

            set
            {
                // Re-registers on every assignment so that the editor types point at the panel
                // that now shows a source, even when several panels exist.
                TextEditor.m_PropertyEditor = this;
                ComboEditor.m_PropertyEditor = this;
                ColorEditor.m_PropertyEditor = this;
                BooleanEditor.m_PropertyEditor = this;

                TagButtons.Clear();
                ModifyTagButtons.Clear();

                // The flag must wrap FillPropertyLayout, because the editors are created and
                // initialised during that call.
                m_initializing = true;
                m_source = value;
                m_staticsource = value;                


                // FillPropertyLayout reads m_source, so it must run after the assignment above; a
                // null source leaves items empty and so clears the panel.
                FillPropertyLayout();
                m_initializing = false;
                // With a null source the title keeps its previous text while the property rows are
                // removed.
                if (m_source != null)
                {
                    if (m_source is DashboardEditor)
                        txtTitle.Text = DesignerIconResources.STRING_PROPERTIES + " - " + (m_source as DashboardEditor).CurrentDashboard.Name; 
                    else if (m_source is UIWidgetBase)
                        txtTitle.Text = DesignerIconResources.STRING_PROPERTIES + " - " + (m_source as UIWidgetBase).Configuration.Name + ((m_source as UIWidgetBase).Configuration.Title == "" ? "" : " (" + (m_source as UIWidgetBase).Configuration.Title + ")");
                    else
                        txtTitle.Text = DesignerIconResources.STRING_PROPERTIES + " - " + m_source.Name; 

                }
                
                
            }
        }
        /// <summary>
        /// Rebuilds the panel from scratch. A source matching several of the type checks receives
        /// the items from each matching block, and the order of the items list decides the order of
        /// the category expanders.
        /// </summary>
        public void FillPropertyLayout()
        {
            // Removes the previous expanders before rebuilding, so calling this twice does not
            // duplicate rows.
            PropertiesStack.Children.Clear();
            List<PropertyItem> items = new List<PropertyItem>();
            List<string> categories = new List<string>();
            List<Expander> cats = new List<Expander>();
            
            m_editors.Clear();
            // Keeps the static alias pointing at the list being filled now.
            m_staticeditors = m_editors;

            //costruisco la lista item
            if (m_source is DashboardEditor)
            {
                //screen
                List<string> vlist2 = new List<string>();
                // The display list and value list are index-aligned: the combo shows vlist2[i] and
                // stores ovlist2[i], so "Desktop" is stored when the second label is picked.
                List<object> ovlist2 = new List<object>();
                vlist2.Add(DesignerIconResources.STRING_VIEW_ALL);
                ovlist2.Add("All");
                vlist2.Add(DesignerIconResources.STRING_VIEW_ONLYDESKTOP);
                ovlist2.Add("Desktop"); 
                vlist2.Add(DesignerIconResources.STRING_VIEW_ONLYPHONE);
                ovlist2.Add("Phone");
                
                // Device is the only item for a dashboard; because it is a PropertyComboItem it
                // reaches the combo branch, which is the branch that handles a DashboardEditor
                // source.
                items.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_VIEWDEVICE, "Device", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(string), vlist2, ovlist2));

            }
            if (m_source is UIWidgetSynoptic)
            {
                List<string> vlists = new List<string>();
                List<object> ovlists = new List<object>();

                vlists.Add(DesignerIconResources.STRING_WIDGET_NOSYNOPTIC);
                // The first entry pairs the "no synoptic" label with an empty string, which is the
                // value stored when it is selected.
                ovlists.Add("");
                // When the project has no Synoptics collection, the SynopticName row is not added
                // at all, rather than being shown with only the empty choice.
                if (EditorHelper.CurrentProject.Synoptics != null)
                {
                    foreach (WPFSynoptic sinnot in EditorHelper.CurrentProject.Synoptics)
                    {
                        // The label concatenates Remark and Name with no space, e.g. Remark "Main"
                        // and Name "S1" give "Main(S1)", while only "S1" is stored.
                        vlists.Add(sinnot.Remark + "(" + sinnot.Name + ")");
                        ovlists.Add(sinnot.Name);
                    }

                    items.Add(new PropertyComboItem(DesignerIconResources.STRING_WIDGET_PROPERTY_SYNOPTIC, "SynopticName", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(string), vlists,ovlists));
                }
                
            }
            if (m_source is UIWidgetBase)
            {
                

                // Inserted at index 0 so Title is the first item and its General category becomes
                // the first expander, ahead of rows added by the synoptic block.
                items.Insert(0,new PropertyTextItem(DesignerIconResources.STRING_WIDGET_PROPERTY_TEXTBLOCK_TITLE, "Title", TextEditor.Filters.TEXT_FILTER, DesignerIconResources.STRING_CATEGORY_GENERAL, typeof(string)));
                
                //size
                List<string> vlist = new List<string>();
                List<object> ovlist = new List<object>();
                // Both bounds are inclusive. MinColSpan 1 and MaxColSpan 4 give labels "1".."4"
                // paired with ints 1..4; if Min is greater than Max, the combo gets no entries.
                for (int i = (m_source as UIWidgetBase).MinColSpan; i <= (m_source as UIWidgetBase).MaxColSpan; i++)
                {
                    vlist.Add(i.ToString());
                    ovlist.Add(i);
                }

                // Colspan is typed int but is a PropertyComboItem, so the combo branch below
                // handles it before the int text-editor branch is reached.
                items.Add(new PropertyComboItem(DesignerIconResources.STRING_WIDGET_PROPERTY_COLSPAN, "Colspan", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(int), vlist, ovlist));
                vlist = new List<string>();
                ovlist = new List<object>();
                for (int i = (m_source as UIWidgetBase).MinRowSpan; i <= (m_source as UIWidgetBase).MaxRowSpan; i++)
                {
                    vlist.Add(i.ToString());
                    ovlist.Add(i);
                }
                items.Add(new PropertyComboItem(DesignerIconResources.STRING_WIDGET_PROPERTY_ROWSPAN, "Rowspan", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(int), vlist, ovlist));

                //Property grid backcolor
                items.Add(new PropertyColorItem(DesignerIconResources.STRING_WIDGET_PROPERTY_BACKGROUND, "BackgroundColor", DesignerIconResources.STRING_CATEGORY_APPEARANCE, true, true));

                // A plain PropertyItem typed bool is routed to the BooleanEditor branch, which
                // leaves Bindable unchanged.
                items.Add(new PropertyItem(DesignerIconResources.STRING_WIDGET_PROPERTY_SHOWTITLE, "ShowTitle", DesignerIconResources.STRING_CATEGORY_APPEARANCE, typeof(bool)));

                //Property Sicurezza
                List<string> vlistp = new List<string>();
                // Labels and numbers are paired by position, in the order listed; the combo stores
                // the number that sits next to the chosen label.
                List<object> ovlistp = new List<object>();
                vlistp.Add(DesignerIconResources.STRING_SECURITY_ADMIN);
                ovlistp.Add(255);
                vlistp.Add(DesignerIconResources.STRING_SECURITY_MANAGER);
                ovlistp.Add(200);
                vlistp.Add(DesignerIconResources.STRING_SECURITY_SUPERVISOR);
                ovlistp.Add(100);
                vlistp.Add(DesignerIconResources.STRING_SECURITY_MANTAINER);
                ovlistp.Add(50);
                vlistp.Add(DesignerIconResources.STRING_SECURITY_GUEST);
                ovlistp.Add(0);
                items.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_SECURITYREADLEVELCOMMAND, "SecurityReadLevel", DesignerIconResources.STRING_CATEGORY_SECURITY, typeof(int), vlistp, ovlistp));
                // The read and write combos share the same two list instances, so both offer
                // identical choices.
                items.Add(new PropertyComboItem(DesignerIconResources.STRING_PROPERTY_SECURITYWRITELEVELCOMMAND, "SecurityWriteLevel", DesignerIconResources.STRING_CATEGORY_SECURITY, typeof(int), vlistp, ovlistp));
                
            }
            //costruisco i controlli
            foreach (PropertyItem pi in items)
            {
                Expander exp;
                Grid gr;
                // The first item of a category creates its Expander, which holds an indented
                // StackPanel; later items find that Expander because cats and categories are
                // appended together and stay index-aligned.
                if (!categories.Contains(pi.Category))
                {
                    exp = new Expander();
                    exp.Margin = new Thickness(0, 0, 5, 0);
                    StackPanel sp = new StackPanel();
                    sp.Focusable = true;
                    sp.Margin = new Thickness(20, 0, 0, 0);
                    sp.HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch;
                    exp.Content = sp;
                    exp.Header = pi.Category;
                    cats.Add(exp);
                    categories.Add(pi.Category);
                    PropertiesStack.Children.Add(exp);
                    // Each category expander starts open.
                    exp.IsExpanded = true;

                }
                else
                {
                    exp = cats[categories.IndexOf(pi.Category)];

                }
                StackPanel sPanel = exp.Content as StackPanel;
                //creo la grid div2
                gr = new Grid();
                gr.ColumnDefinitions.Add(new ColumnDefinition());
                gr.ColumnDefinitions.Add(new ColumnDefinition());
                gr.ColumnDefinitions[1].Width = new GridLength(20);
                sPanel.Children.Add(gr);

                // Branch order matters: the item subclass checks (combo, color, multiline, image)
                // come before the PropertyType checks, so a typed combo item such as Rowspan (int)
                // gets a ComboEditor, not a TextEditor.
                if (pi is PropertyComboItem)
                {
                    //eseguo edit fill combo
                    ComboEditor ce;
                    // This branch is the only one that accepts a DashboardEditor source, binding
                    // to its CurrentDashboard; every later branch binds to the widget's
                    // Configuration.
                    if (m_source is UIWidgetBase)                    
                        ce = new ComboEditor((m_source as UIWidgetBase).Configuration, pi.PropertyName, pi.DisplayName, (pi as PropertyComboItem).Names, (pi as PropertyComboItem).Values);    
                    else
                        ce = new ComboEditor((m_source as DashboardEditor).CurrentDashboard, pi.PropertyName, pi.DisplayName, (pi as PropertyComboItem).Names, (pi as PropertyComboItem).Values);

                    gr.Children.Add(ce);
                    m_editors.Add(ce);

                    // Clearing Bindable keeps the tag-binding step at the end of the loop from
                    // adding a TagEditor to this row.
                    pi.Bindable = false;

                    ce.SetValue(Grid.ColumnProperty, 0);
                    ce.SetValue(Grid.ColumnSpanProperty, 1);
                }
                else if (pi is PropertyColorItem)
                {
                    ColorEditor ce = new ColorEditor((m_source as UIWidgetBase).Configuration, pi.PropertyName, pi.DisplayName, (pi as PropertyColorItem).Onlysolid);
                    gr.Children.Add(ce);
                    m_editors.Add(ce);

                    pi.Bindable = false;
                   
                    ce.SetValue(Grid.ColumnProperty, 0);
                    ce.SetValue(Grid.ColumnSpanProperty, 1);
                }
                else if (pi is PropertyMultiLineTextItem)
                {
                    MultiLineTextEditor ce = new MultiLineTextEditor((m_source as UIWidgetBase).Configuration, pi.PropertyName, pi.DisplayName);
                    gr.Children.Add(ce);
                    m_editors.Add(ce);

                    pi.Bindable = false;

                    ce.SetValue(Grid.ColumnProperty, 0);
                    ce.SetValue(Grid.ColumnSpanProperty, 1);
                }
                else if (pi is PropertyImageSourceItem)
                {
                    ImageSourceEditor ce = new ImageSourceEditor((m_source as UIWidgetBase).Configuration, pi.PropertyName, pi.DisplayName, (pi as PropertyImageSourceItem).InitialDirectory);
                    gr.Children.Add(ce);
                    m_editors.Add(ce);

                    pi.Bindable = false;

                    ce.SetValue(Grid.ColumnProperty, 0);
                    ce.SetValue(Grid.ColumnSpanProperty, 1);
                }
                else if (pi.PropertyType == typeof(double))
                {
                    //eseguo edit number
                    TextEditor ce = new TextEditor((m_source as UIWidgetBase).Configuration, pi.PropertyName, pi.DisplayName, (pi as PropertyTextItem).Filter);
                    // The double, uint, int and string branches all build a TextEditor that takes
                    // its Filter from the item as a PropertyTextItem; an item of another class
                    // gives a null cast here and reading Filter throws. Bindable is left as it is.
                    gr.Children.Add(ce);
                    m_editors.Add(ce);

                    ce.SetValue(Grid.ColumnProperty, 0);
                    ce.SetValue(Grid.ColumnSpanProperty, 1);
                   

                }
                else if (pi.PropertyType == typeof(uint))
                {
                    //eseguo edit number
                    TextEditor ce = new TextEditor((m_source as UIWidgetBase).Configuration, pi.PropertyName, pi.DisplayName, (pi as PropertyTextItem).Filter);
                    gr.Children.Add(ce);
                    m_editors.Add(ce);

                    ce.SetValue(Grid.ColumnProperty, 0);
                    ce.SetValue(Grid.ColumnSpanProperty, 1);
                }
                else if (pi.PropertyType == typeof(int))
                {
                    //eseguo edit number
                    TextEditor ce = new TextEditor((m_source as UIWidgetBase).Configuration, pi.PropertyName, pi.DisplayName, (pi as PropertyTextItem).Filter);
                    gr.Children.Add(ce);
                    m_editors.Add(ce);

                    ce.SetValue(Grid.ColumnProperty, 0);
                    ce.SetValue(Grid.ColumnSpanProperty, 1);
                }
                else if (pi.PropertyType == typeof(string))
                {
                    TextEditor ce = new TextEditor((m_source as UIWidgetBase).Configuration, pi.PropertyName, pi.DisplayName, (pi as PropertyTextItem).Filter);
                    gr.Children.Add(ce);
                    m_editors.Add(ce);

                    ce.SetValue(Grid.ColumnProperty, 0);
                    ce.SetValue(Grid.ColumnSpanProperty, 1);
                }
                else if (pi.PropertyType == typeof(Thickness))
                {
                    // Thickness and CornerRadius share ThicknessCornerEditor, and both are
                    // excluded from tag binding.
                    ThicknessCornerEditor ce = new ThicknessCornerEditor((m_source as UIWidgetBase).Configuration, pi.PropertyName, pi.DisplayName);
                    gr.Children.Add(ce);
                    m_editors.Add(ce);

                    pi.Bindable = false;

                    ce.SetValue(Grid.ColumnProperty, 0);
                    ce.SetValue(Grid.ColumnSpanProperty, 1);
                }
                else if (pi.PropertyType == typeof(CornerRadius))
                {
                    ThicknessCornerEditor ce = new ThicknessCornerEditor((m_source as UIWidgetBase).Configuration, pi.PropertyName, pi.DisplayName);
                    gr.Children.Add(ce);
                    m_editors.Add(ce);

                    pi.Bindable = false;

                    ce.SetValue(Grid.ColumnProperty, 0);
                    ce.SetValue(Grid.ColumnSpanProperty, 1);
                }
                else if (pi.PropertyType == typeof(FontStyle)) //fontstyle
                {
                    // A fixed three-entry combo; the stored values are the FontStyles constants
                    // paired with each label.
                    List<string> vlist = new List<string>();
                    List<object> ovlist = new List<object>();
                    vlist.Add(DesignerIconResources.FONTSTYLE_NORMAL);
                    ovlist.Add(FontStyles.Normal);
                    vlist.Add(DesignerIconResources.FONTSTYLE_OBLIQUE);
                    ovlist.Add(FontStyles.Oblique);
                    vlist.Add(DesignerIconResources.FONTSTYLE_ITALIC);
                    ovlist.Add(FontStyles.Italic);
                    //eseguo edit fill combo
                    ComboEditor ce = new ComboEditor((m_source as UIWidgetBase).Configuration, pi.PropertyName, pi.DisplayName, vlist, ovlist);
                    gr.Children.Add(ce);
                    pi.Bindable = false;
                    m_editors.Add(ce);

                    ce.SetValue(Grid.ColumnProperty, 0);
                    ce.SetValue(Grid.ColumnSpanProperty, 1);

                    
                }
                else if (pi.PropertyType == typeof(Visibility))
                {
                    // Unlike the font combos, this branch leaves Bindable unchanged, so a
                    // Visibility row can still get a TagEditor.
                    List<string> vlist = new List<string>();
                    List<object> ovlist = new List<object>();
                    vlist.Add(DesignerIconResources.STRING_YES);
                    ovlist.Add(Visibility.Visible);
                    vlist.Add(DesignerIconResources.STRING_NO);
                    ovlist.Add(Visibility.Collapsed);
                   
                    //eseguo edit fill combo
                    ComboEditor ce = new ComboEditor((m_source as UIWidgetBase).Configuration, pi.PropertyName, pi.DisplayName, vlist, ovlist);
                    gr.Children.Add(ce);
                    m_editors.Add(ce);

                    ce.SetValue(Grid.ColumnProperty, 0);
                    ce.SetValue(Grid.ColumnSpanProperty, 1);


                }
                else if (pi.PropertyType == typeof(FontWeight))
                {
                    List<string> vlist = new List<string>();
                    List<object> ovlist = new List<object>();
                    vlist.Add(DesignerIconResources.FONTWEIGHT_ULTRALIGHT);
                    ovlist.Add(FontWeights.UltraLight);
                    vlist.Add(DesignerIconResources.FONTWEIGHT_NORMAL);
                    ovlist.Add(FontWeights.Normal);
                    vlist.Add(DesignerIconResources.FONTWEIGHT_BOLD);
                    ovlist.Add(FontWeights.Bold);
                    vlist.Add(DesignerIconResources.FONTWEIGHT_ULTRABOLD);
                    ovlist.Add(FontWeights.UltraBold);

                    pi.Bindable = false;

                    //eseguo edit fill combo
                    ComboEditor ce = new ComboEditor((m_source as UIWidgetBase).Configuration, pi.PropertyName, pi.DisplayName, vlist, ovlist);
                    gr.Children.Add(ce);
                    m_editors.Add(ce);

                    ce.SetValue(Grid.ColumnProperty, 0);
                    ce.SetValue(Grid.ColumnSpanProperty, 1);                    
                }

                else if (pi.PropertyType == typeof(FontFamily))
                {
                    List<string> vlist = new List<string>();
                    List<object> ovlist = new List<object>();
                    vlist.Add("Arial");
                    // Each choice stores a new FontFamily built from the same family name that is
                    // shown as its label.
                    ovlist.Add(new FontFamily("Arial"));
                    vlist.Add("Microsoft Sans Serif");
                    ovlist.Add(new FontFamily("Microsoft Sans Serif"));                    
                    vlist.Add("Verdana");
                    ovlist.Add(new FontFamily("Verdana"));

                    //eseguo edit fill combo
                   
                    ComboEditor ce = new ComboEditor((m_source as UIWidgetBase).Configuration, pi.PropertyName, pi.DisplayName, vlist, ovlist);
                    pi.Bindable = false;
                    gr.Children.Add(ce);
                    m_editors.Add(ce);

                    ce.SetValue(Grid.ColumnProperty, 0);
                    ce.SetValue(Grid.ColumnSpanProperty, 1);
                }
                else if (pi.PropertyType == typeof(TextAlignment))
                {
                    List<string> vlist = new List<string>();
                    List<object> ovlist = new List<object>();
                    vlist.Add(DesignerIconResources.TEXTALIGNMENT_LEFT );
                    ovlist.Add(TextAlignment.Left);
                    vlist.Add(DesignerIconResources.TEXTALIGNMENT_CENTER);
                    ovlist.Add(TextAlignment.Center);
                    vlist.Add(DesignerIconResources.TEXTALIGNMENT_RIGHT);
                    ovlist.Add(TextAlignment.Right);
                    vlist.Add(DesignerIconResources.TEXTALIGNMENT_JUSTIFY);
                    ovlist.Add(TextAlignment.Justify);

                    //eseguo edit fill combo

                    ComboEditor ce = new ComboEditor((m_source as UIWidgetBase).Configuration, pi.PropertyName, pi.DisplayName, vlist, ovlist);
                    pi.Bindable = false;
                    gr.Children.Add(ce);
                    m_editors.Add(ce);

                    ce.SetValue(Grid.ColumnProperty, 0);
                    ce.SetValue(Grid.ColumnSpanProperty, 1);
                }
                else if (pi.PropertyType == typeof(bool))
                {
                    // BooleanEditor rows leave Bindable unchanged, so they may also get a
                    // TagEditor.
                    BooleanEditor ce = new BooleanEditor((m_source as UIWidgetBase).Configuration, pi.PropertyName, pi.DisplayName);
                    gr.Children.Add(ce);
                    
                    m_editors.Add(ce);

                    ce.SetValue(Grid.ColumnProperty, 0);
                    ce.SetValue(Grid.ColumnSpanProperty, 1);
                }
                // The last entry of m_editors is the editor this iteration just added. When the
                // property is already bound to a tag, that editor is disabled so the value is set
                // only through the binding.
                if (pi.Bindable)
                {
                    // A widget is not on a synoptic page; with no page open it has no binding.
                    bool binded = EditorHelper.CurrentSynoptic != null && EditorHelper.CurrentSynoptic.HasBinding(m_source, pi.PropertyName);
                    
                    // The TagEditor receives the source element itself, not its Configuration,
                    // along with whether a binding already exists.
                    TagEditor tagEditor = new TagEditor(pi.PropertyName, pi.PropertyType, m_source, binded, pi.DisplayName);
                    gr.Children.Add(tagEditor);

                    m_editors[m_editors.Count - 1].IsEnabled = !binded;
                    
                    tagEditor.SetValue(Grid.ColumnProperty, 1);
                    tagEditor.SetValue(Grid.ColumnSpanProperty, 1);
                    tagEditor.HorizontalAlignment = System.Windows.HorizontalAlignment.Left;
                    tagEditor.Margin = new Thickness(1, 1, 0, 1);
                    // A Locked item keeps its TagEditor visible but disabled, so its binding
                    // cannot be changed from this panel.
                    tagEditor.IsEnabled = !pi.Locked;

                }
                

            }
        }
    }
}
