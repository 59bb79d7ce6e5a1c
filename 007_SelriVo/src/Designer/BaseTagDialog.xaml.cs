/*
 * Edits the binding that links one property of a designer element to a tag from
 * PropertyEditor.ItemsCollection, and writes the result back into the synoptic's XAML. The
 * constructor either adopts the given binding or creates one chosen by the property type.
 * LoadBinding then builds a filtered tag tree and copies the binding's values into the one tab
 * that matches its kind. Double-clicking a tag, or pressing Default, prefills the fields from that
 * tag. OK runs SaveBinding, which copies each field both to the XAML node and to the binding
 * object, and then replaces the property's XAML. On the color tab, a slider previews how the value
 * range maps onto a blend of the two chosen colors.
 */
namespace SelriVo.Designer
{
    using LorleLor.Math;
    using SelriVo.Designer.XamlParser;
    using SelriVo.Icons;
    using SelriVo.Runtime;
    using SelriVo.Runtime.Controls;
    using SelriVo.Serialization;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Input;
    using System.Windows.Media;
    using System.Windows.Media.Imaging;

    public partial class BaseTagDialog : Window
    {
        /// <summary>
        /// Shared by every dialog instance. SetDefault clears its variables before each use, so
        /// values left over from an earlier call cannot leak into a new evaluation.
        /// </summary>
        private static DoubleParser m_doubleparser = new DoubleParser();
        /// <summary>
        /// The binding being edited. After the constructor it is never null, because it is either
        /// the caller's binding or a newly created one.
        /// </summary>
        private SEBinding m_binding = null;
        /// <summary>
        /// The ItemID as it stood after loading. SaveBinding compares the edited text against it to
        /// decide whether AddOPCItem must be called.
        /// </summary>
        private string m_originalitemid = null;
        private string m_propertyname;
        private System.Type m_propertytype;
        private FrameworkElement m_source;
        /// <summary>
        /// Empty for a newly created binding, otherwise the passed binding's ItemID. btnOk_Click
        /// checks it to tell the two cases apart.
        /// </summary>
        private string m_olditemid;
        /// <summary>
        /// The XAML node of the source element, fetched in the constructor. SaveBinding writes each
        /// binding attribute onto it.
        /// </summary>
        private XamlObject m_xamlnode = null;
        /// <summary>
        /// Set only by FillTree, when a visible leaf's ItemID equals the binding's ItemID. It stays
        /// null if that tag is missing or is hidden by the type filter.
        /// </summary>
        private OPCItemElement m_currentItem = null;
        /// <summary>
        /// Backing fields for the color tab. The SelectedColor properties hand out Transparent when
        /// these are null.
        /// </summary>
        private ColorItem m_selectedcolor1 = null;
        private ColorItem m_selectedcolor2 = null;

        public BaseTagDialog()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// With no binding given, the property type picks the kind: bool gives Boolean, Visibility
        /// gives Visibility, Color gives Color, and any other type, such as string or double, gives
        /// Numeric. A DateTime binding is handled only when one is passed in.
        /// </summary>
        public BaseTagDialog(SEBinding binding, string propertyname, System.Type propertytype, FrameworkElement source, string propertydescription)
            : this()
        {
            m_olditemid = "";
            if (binding == null)
            {
                if (propertytype == typeof(bool))
                {
                    m_binding = new SEBooleanBinding();
                }
                else if (propertytype == typeof(Visibility))
                {
                    m_binding = new SEVisibilityBinding();
                }
                else if (propertytype == typeof(Color))
                    m_binding = new SEColorBinding();
                else
                {
                    m_binding = new SENumericBinding();
                }
            }
            else
            {
                m_binding = binding;
                m_olditemid = binding.ItemID;
            }

            // An empty tree makes LoadBinding's Count == 0 check true, so FillTree runs exactly
            // once here.
            trwItems.Items.Clear();
            trwItems.MouseDoubleClick += new MouseButtonEventHandler(trwItems_MouseDoubleClick);

            m_propertyname = propertyname;
            m_propertytype = propertytype;
            m_source = source;

            tab.TabIndex = 0;
            // source must not be null, because GetType on a null reference throws here.
            this.Title = string.Format(DesignerIconResources.STRING_BASETAGDIALOGTITLE, propertydescription, source.GetType().Name);

            txtItemID.Text = m_binding.ItemID;
            m_xamlnode = EditorHelper.CurrentSynoptic.GetNode(m_source);

            cmbTypeRequested.DisplayLabel = DesignerIconResources.STRING_TYPEREQUESTED;

            // All three tabs start collapsed, and LoadBinding shows only the one for the binding's
            // kind. A DateTime binding leaves them all hidden.
            tabNumericBinding.Visibility = Visibility.Collapsed;
            tabBooleanBinding.Visibility = Visibility.Collapsed;
            tabColorBinding.Visibility = Visibility.Collapsed;

            // LoadBinding fills the tree, which is what sets m_currentItem for the description
            // check below.
            LoadBinding();
            m_originalitemid = m_binding.ItemID;

            // The description appears only when the bound ItemID was found among the leaves that
            // the filter let through.
            if (m_currentItem != null)
            {
                this.txtDescription.Text = m_currentItem.Description;
            }
        }

        /// <summary>
        /// Builds a folder tree from the ItemIDs, one level per segment. Prefix keys join the
        /// segments without separators, for example PLC1, PLC1DB1, PLC1DB1Temp. The first tag with
        /// a given prefix creates and registers the folder, and later tags reuse it. Only the last
        /// segment of a non-group tag can become a leaf, and only when its type passes the filter.
        /// </summary>
        private void FillTree(NativeItemType filter)
        {
            TreeViewItem selecteditem = null;
            Dictionary<string, ItemCollection> nodes = new Dictionary<string, ItemCollection>();
            foreach (OPCItemElement tag in PropertyEditor.ItemsCollection.Values)
            {
                // For example, "PLC1:DB1.Temp[3]" splits into PLC1, DB1, Temp and 3].
                string[] paths = tag.ItemID.Split(new char[] { ':', '.', '[' });
                ItemCollection coll = trwItems.Items;
                string tpath = "";
                if (paths.Length > 0)
                {
                    for (int i = 0; i < paths.Length; i++)
                    {
                        tpath += paths[i];
                        if (!nodes.Keys.Contains(tpath))
                        {
                            // A group tag's last segment falls to the else branch, so group tags
                            // appear as folders, never as selectable leaves.
                            if (i == paths.Length - 1 && !tag.GroupNode)
                            {
                                // filter is a set of flags, and a tag passes when it shares any
                                // flag with it. A tag that fails adds no leaf, but the folders
                                // above it already exist and are pruned afterwards.
                                if ((tag.ItemType & filter) != 0)
                                {
                                    TreeViewItem ti = new TreeViewItem();
                                    ti.Tag = tag;
                                    StackPanel stack = new StackPanel();
                                    stack.Orientation = Orientation.Horizontal;
                                    TextBlock label = new TextBlock();
                                    Image img = new Image();
                                    BitmapImage bmp = new BitmapImage();
                                    bmp.BeginInit();
                                    // Only Analog tags get the analog icon; every other type gets
                                    // the digital one.
                                    if (tag.ItemType == NativeItemType.Analog)
                                        bmp.UriSource = new Uri("/SelriVo.Designer;Component/Images/AnalogTag.png", UriKind.Relative);
                                    else
                                        bmp.UriSource = new Uri("/SelriVo.Designer;Component/Images/DigitalTag.png", UriKind.Relative);
                                    bmp.EndInit();
                                    img.Source = bmp;
                                    img.Margin = new Thickness(0, 0, 3, 0);
                                    img.Width = 18;
                                    img.Height = 18;
                                    img.Stretch = Stretch.Fill;
                                    label.VerticalAlignment = VerticalAlignment.Center;
                                    // The trailing bracket is trimmed, so "3]" shows as 3, and a
                                    // non-empty description is appended in parentheses, as in "3
                                    // (Boiler)".
                                    label.Text = paths[paths.Length - 1].Trim(new char[] { ']' }) + (tag.Description != "" ? " (" + tag.Description + ")" : "");
                                    stack.Children.Add(img);
                                    stack.Children.Add(label);
                                    ti.Header = stack;
                                    coll.Add(ti);
                                    // The tag currently bound is shown in bold and remembered, so
                                    // that it can be selected and revealed after the tree is
                                    // built.
                                    if (tag.ItemID == m_binding.ItemID)
                                    {
                                        label.FontWeight = FontWeights.Bold;
                                        m_currentItem = tag;
                                        selecteditem = ti;
                                    }
                                }
                            }
                            else
                            {
                                // Folder nodes get no Tag, which is how ClearTreeUnusedNode and
                                // the double-click handler tell them apart from leaves.
                                TreeViewItem tv = new TreeViewItem();
                                StackPanel stack = new StackPanel();
                                stack.Orientation = Orientation.Horizontal;
                                TextBlock label = new TextBlock();
                                Image img = new Image();
                                BitmapImage bmp = new BitmapImage();
                                bmp.BeginInit();
                                bmp.UriSource = new Uri("/SelriVo.Designer;Component/Images/Folder.png", UriKind.Relative);
                                bmp.EndInit();
                                img.Width = 18;
                                img.Margin = new Thickness(0, 0, 3, 0);
                                img.Height = 18;
                                img.Stretch = Stretch.Fill;
                                img.Source = bmp;
                                label.VerticalAlignment = VerticalAlignment.Center;
                                label.Text = paths[i];
                                stack.Children.Add(img);
                                stack.Children.Add(label);
                                tv.Header = stack;
                                coll.Add(tv);
                                coll = tv.Items;
                                // Registering the child collection under the prefix lets later
                                // tags sharing that prefix attach beneath this folder.
                                nodes.Add(tpath, coll);
                            }
                        }
                        else
                        {
                            // The prefix already exists, so the walk descends into its children
                            // without creating a node.
                            coll = nodes[tpath];
                        }
                    }
                }
            }

            // Removes folders that ended up with no leaves because of the type filter.
            for (int i = 0; i < trwItems.Items.Count; i++) 
            {
                ClearTreeUnusedNode(trwItems.Items, (TreeViewItem)trwItems.Items[i]);
            }

            // Selecting the node and expanding its ancestors brings the bound tag into view when
            // the dialog opens.
            if (selecteditem != null)
            {
                selecteditem.IsSelected = true;
                MakeExpanded(selecteditem);
            }
        }

        /// <summary>
        /// Recurses up to the topmost TreeViewItem first and then expands each node on the way back
        /// down. It stops when the parent is the TreeView itself rather than a TreeViewItem.
        /// </summary>
        private void MakeExpanded(TreeViewItem node)
        {
            if (node.Parent != null && node.Parent is TreeViewItem)
            {
                MakeExpanded(node.Parent as TreeViewItem);
            }
            node.IsExpanded = true;
        }

        /// <summary>
        /// Visits children before checking the node itself, so a folder emptied by removing its
        /// child folders can be removed in the same call. Leaves always carry a Tag, so they are
        /// never removed.
        /// </summary>
        private void ClearTreeUnusedNode(ItemCollection coll, TreeViewItem item)
        {
            if (item.Items.Count > 0)
            {
                for (int i = 0; i < item.Items.Count; i++)
                {
                    ClearTreeUnusedNode(item.Items, (TreeViewItem)item.Items[i]);
                }
            }

            if (item.Items.Count == 0 && item.Tag == null) 
            {
                coll.Remove(item);
                return;
            }
        }

        /// <summary>
        /// Only leaves carry a Tag. Picking a tag other than the binding's stored ItemID prefills
        /// defaults and the ID. Because m_binding.ItemID changes only on save, double-clicking the
        /// originally bound tag again does nothing. The description updates only when the original
        /// tag had been found in the tree.
        /// </summary>
        private void trwItems_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            if (this.trwItems.SelectedItem != null)
            {
                if ((trwItems.SelectedItem as TreeViewItem).Tag != null)
                {
                    if (((trwItems.SelectedItem as TreeViewItem).Tag as OPCItemElement).ItemID != m_binding.ItemID)
                    {
                        OPCItemElement tag = (trwItems.SelectedItem as TreeViewItem).Tag as OPCItemElement;
                        SetDefault(tag);
                        txtItemID.Text = tag.ItemID;
                        if (m_currentItem != null)
                        {
                            this.txtDescription.Text = tag.Description;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Looks up the typed ID. If it is found, the formulas are cleared and the tag's defaults
        /// are applied again; an unknown ID changes nothing.
        /// </summary>
        private void btnDefault_Click(object sender, RoutedEventArgs e)
        {
            OPCItemElement tag = null;
            if (PropertyEditor.ItemsCollection != null && PropertyEditor.ItemsCollection.TryGetValue(txtItemID.Text, out tag))
            {
                txtFormula.Text = "";
                txtInvFormula.Text = "";
                SetDefault(tag);
            }
        }

        /// <summary>
        /// Acts only on numeric bindings. UM is always copied. Min, Max and Format are filled only
        /// when the binding's stored requested type is System.Double, not the combo's current
        /// choice. When the tag has a formula, its Min and Max each pass through that formula as
        /// Me, so a formula scaling Me by 10 turns 0 and 100 into 0 and 1000.
        /// </summary>
        private void SetDefault(OPCItemElement tag)
        {
            if (m_binding is SENumericBinding)
            {
                txtUM.Value = tag.UM;
                // Any exception here ends the prefill at that point. For example, if the Max
                // evaluation throws, txtMin keeps its new value while txtMax and the format stay
                // unchanged.
                try
                {
                    if (m_binding.RequestedDataType == "System.Double" && tag.Formula != "")
                    {
                        m_doubleparser.ClearVariables();
                        m_doubleparser.AddVariable("Me", tag.Min);
                        txtMin.Value = m_doubleparser.Evaluate(tag.Formula);
                        // Me already exists after AddVariable, so only its value is replaced for
                        // the second evaluation.
                        m_doubleparser.SetVariableValue("Me", tag.Max);
                        txtMax.Value = m_doubleparser.Evaluate(tag.Formula);
                        cmbFormat.SelectedItemValue = OPCItemElement.GetHMIFormat(tag.Format);
                    }
                    else if (m_binding.RequestedDataType == "System.Double" && tag.Formula == "")
                    {
                        txtMin.Value = tag.Min;
                        txtMax.Value = tag.Max;
                        cmbFormat.SelectedItemValue = OPCItemElement.GetHMIFormat(tag.Format);
                    }
                }
                catch { }
            }
        }

        /// <summary>
        /// Each branch chooses the tree filter for its kind: Analog for numeric, Analog or Digital
        /// for boolean and color, Digital for visibility, and Time for DateTime. It then fills the
        /// type combo and copies the binding's values into the tab's controls.
        /// </summary>
        private void LoadBinding()
        {
            if (m_binding != null && m_binding is SENumericBinding)
            {
                if (this.trwItems.Items.Count == 0)
                    FillTree(NativeItemType.Analog);

                SENumericBinding numeric = m_binding as SENumericBinding;

                this.tabNumericBinding.Header = DesignerIconResources.STRING_ENGINE;
                txtUM.DisplayLabel = DesignerIconResources.STRING_EU;
                txtMin.DisplayLabel = DesignerIconResources.STRING_MIN;
                txtMax.DisplayLabel = DesignerIconResources.STRING_MAX;
                txtFormula.DisplayLabel = DesignerIconResources.STRING_FORMULA;
                txtInvFormula.DisplayLabel = DesignerIconResources.STRING_INVFORMULA;
                cmbFormat.DisplayLabel = DesignerIconResources.STRING_FORMAT;
                txtMin.Filter = TextEditor.Filters.DOUBLE_FILTER;
                txtMax.Filter = TextEditor.Filters.DOUBLE_FILTER;
                this.tabNumericBinding.Visibility = Visibility.Visible;
                // Names and Values are parallel lists of 14 entries each. The entry at index i
                // displays Names[i] and stores Values[i], so "1'000'000.0" stores N1 and the
                // no-format entry stores an empty string.
                cmbFormat.Names = new List<string>(new string[] { DesignerIconResources.STRING_NOFORMAT, "0", "0.0", "0.00", "0.000", "0.0000", "1'000'000", "1'000'000.0", "1'000'000.00", "00", "000", "HEX X2", "HEX X4", "HEX X8" });
                cmbFormat.Values = new List<object>(new object[] { "", "0", "0.0", "0.00", "0.000", "0.0000", "N0", "N1", "N2", "00", "000", "X2", "X4", "X8" });
                cmbFormat.SelectedItemValue = numeric.Format;

                cmbTypeRequested.Names = new List<string>(new string[] { "Double", "String" });
                cmbTypeRequested.Values = new List<object>(new object[] { "System.Double", "System.String" });
                cmbTypeRequested.SelectedItemValue = numeric.RequestedDataType;
                txtUM.Value = numeric.UM;
                txtFormula.Value = numeric.Formula;
                txtInvFormula.Value = numeric.InvFormula;
                txtMin.Value = numeric.MinValue;
                txtMax.Value = numeric.MaxValue;
            }
            else if (m_binding != null && m_binding is SEBooleanBinding)
            {
                if (this.trwItems.Items.Count == 0)
                    FillTree(NativeItemType.Analog | NativeItemType.Digital);

                SEBooleanBinding boolean = m_binding as SEBooleanBinding;

                cmbTypeRequested.Names = new List<string>(new string[] { "Bool" });
                cmbTypeRequested.Values = new List<object>(new object[] { "System.Boolean" });
                cmbTypeRequested.SelectedItemValue = boolean.RequestedDataType;

                this.tabBooleanBinding.Visibility = Visibility.Visible;
                this.tabBooleanBinding.Header = DesignerIconResources.STRING_ENGINE;
                chkInverse.DisplayLabel = DesignerIconResources.STRING_BOOLEANINVERSE;
                chkInverse.Checked = boolean.Inverse;
            }
            else if (m_binding != null && m_binding is SEVisibilityBinding)
            {
                if (this.trwItems.Items.Count == 0)
                    FillTree(NativeItemType.Digital);

                SEVisibilityBinding visibility = m_binding as SEVisibilityBinding;

                cmbTypeRequested.Names = new List<string>(new string[] { "Bool" });
                cmbTypeRequested.Values = new List<object>(new object[] { "System.Boolean" });
                cmbTypeRequested.SelectedItemValue = visibility.RequestedDataType;

                this.tabBooleanBinding.Visibility = Visibility.Visible;
                this.tabBooleanBinding.Header = DesignerIconResources.STRING_ENGINE;
                chkInverse.DisplayLabel = DesignerIconResources.STRING_BOOLEANINVERSE;
                chkInverse.Checked = visibility.Inverse;
            }
            else if (m_binding != null && m_binding is SEDateTimeBinding)
            {
                if (this.trwItems.Items.Count == 0)
                    FillTree(NativeItemType.Time);

                SEDateTimeBinding datetimebinding = m_binding as SEDateTimeBinding;
                cmbTypeRequested.Names = new List<string>(new string[] { "DateTime" });
                cmbTypeRequested.Values = new List<object>(new object[] { "System.DateTime" });
                cmbTypeRequested.SelectedItemValue = datetimebinding.RequestedDataType;
            }
            else if (m_binding != null && m_binding is SEColorBinding)
            {
                if (this.trwItems.Items.Count == 0)
                    FillTree(NativeItemType.Analog | NativeItemType.Digital);

                SEColorBinding colorbinding = m_binding as SEColorBinding;
                cmbTypeRequested.Names = new List<string>(new string[] { "Double" });
                cmbTypeRequested.Values = new List<object>(new object[] { "System.Double" });
                cmbTypeRequested.SelectedItemValue = colorbinding.RequestedDataType;
                txtValue1.Filter = TextEditor.Filters.DOUBLE_FILTER;
                txtValue2.Filter = TextEditor.Filters.DOUBLE_FILTER;
                this.tabColorBinding.Visibility = Visibility.Visible;
                this.tabColorBinding.Header = DesignerIconResources.STRING_ENGINE;
                txtValue1.Value = colorbinding.Value1;
                txtValue2.Value = colorbinding.Value2;
                // Missing colors default to opaque white and opaque black; ConvertFromString
                // parses the #AARRGGBB text.
                Color color1 = (Color)ColorConverter.ConvertFromString(colorbinding.Color1 != null ? colorbinding.Color1 : "#FFFFFFFF");
                Color color2 = (Color)ColorConverter.ConvertFromString(colorbinding.Color2 != null ? colorbinding.Color2: "#FF000000");
                // Assigning through the properties also updates the swatches and the color names.
                this.SelectedColor1 = new ColorItem(color1, color1.ToString());
                this.SelectedColor2 = new ColorItem(color2, color2.ToString());
                // Refreshes the preview's limit labels and blended color from the values just
                // loaded.
                this.txtValue2_LostFocus(null, null);
            }
        }

        /// <summary>
        /// A blank ID saves nothing at all. The old property XAML is read before any change, so
        /// that PerformModifyBinding receives the state from before the edit.
        /// </summary>
        private void SaveBinding()
        {
            if (txtItemID.Text.Trim() == "")
                return;
            string oldxaml = "";
            if (m_binding != null)
                oldxaml = EditorHelper.CurrentSynoptic.GetProperty(m_source, m_propertyname);
            // The ID is registered with the synoptic only when it differs from the one loaded.
            if (m_originalitemid != txtItemID.Text)
                EditorHelper.CurrentSynoptic.AddOPCItem(txtItemID.Text);

            // The XAML node receives the raw text, while the binding object receives an escaped
            // copy, for example A<1> becomes A&lt;1&gt;.
            m_xamlnode.ModifyBindingAttribute(m_propertyname, "ItemID", txtItemID.Text);
            string t = txtItemID.Text;
            // The ampersand is replaced first, so the ampersands in the entities added afterwards
            // are not escaped a second time.
            t = t.Replace("&", "&amp;");
            t = t.Replace("<", "&lt;");
            t = t.Replace(">", "&gt;");
            t = t.Replace("\"", "&quot;");
            m_binding.ItemID = t;

            m_xamlnode.ModifyBindingAttribute(m_propertyname, "RequestedDataType", cmbTypeRequested.SelectedItemValue);
            m_binding.RequestedDataType = (string)cmbTypeRequested.SelectedItemValue;

            if (m_binding is SENumericBinding)
            {
                (m_binding as SENumericBinding).UM = (string)txtUM.Value;
                // The casts throw unless the editors hold boxed doubles. In that case the
                // exception is swallowed, MinValue may already be set while MaxValue is not, and
                // the remaining fields are still saved.
                try
                {
                    (m_binding as SENumericBinding).MinValue = (double)txtMin.Value;
                    (m_binding as SENumericBinding).MaxValue = (double)txtMax.Value;
                }
                catch { }
                (m_binding as SENumericBinding).Format = (string)cmbFormat.SelectedItemValue;
                (m_binding as SENumericBinding).Formula = (string)txtFormula.Value;
                (m_binding as SENumericBinding).InvFormula = (string)txtInvFormula.Value;

                // The same values go onto the XAML node as well, attribute by attribute.
                m_xamlnode.ModifyBindingAttribute(m_propertyname, "UM", txtUM.Value);
                try
                {
                    m_xamlnode.ModifyBindingAttribute(m_propertyname, "MinValue", txtMin.Value);
                    m_xamlnode.ModifyBindingAttribute(m_propertyname, "MaxValue", txtMax.Value);
                }
                catch { }
                m_xamlnode.ModifyBindingAttribute(m_propertyname, "Format", cmbFormat.SelectedItemValue);
                m_xamlnode.ModifyBindingAttribute(m_propertyname, "Formula", txtFormula.Value);
                m_xamlnode.ModifyBindingAttribute(m_propertyname, "InvFormula", txtInvFormula.Value);

            }
            else if (m_binding is SEBooleanBinding)
            {
                (m_binding as SEBooleanBinding).Inverse = chkInverse.Checked;
                m_xamlnode.ModifyBindingAttribute(m_propertyname, "Inverse", chkInverse.Checked);
            }
            else if (m_binding is SEVisibilityBinding)
            {
                (m_binding as SEVisibilityBinding).Inverse = chkInverse.Checked;
                m_xamlnode.ModifyBindingAttribute(m_propertyname, "Inverse", chkInverse.Checked);
            }
            else if (m_binding is SEColorBinding)
            {
                (m_binding as SEColorBinding).Value1 = (double)txtValue1.Value;
                (m_binding as SEColorBinding).Value2 = (double)txtValue2.Value;
                (m_binding as SEColorBinding).Color1 = m_selectedcolor1.ColorBrush.ToString();
                (m_binding as SEColorBinding).Color2 = m_selectedcolor2.ColorBrush.ToString();
                m_xamlnode.ModifyBindingAttribute(m_propertyname, "Inverse", chkInverse.Checked);
            }

            if (m_binding != null)
            {
                // The modification is reported with the old XAML first; then the property's XAML
                // is replaced with the binding's newly generated XAML.
                EditorHelper.PerformModifyBinding(m_binding, oldxaml);
                EditorHelper.CurrentSynoptic.ModifyProperty(m_source, m_propertyname, m_binding.GetXaml());
            }
        }

        /// <summary>
        /// After the optional icon description update, the binding is saved and DialogResult is set
        /// to true, which closes a dialog shown with ShowDialog.
        /// </summary>
        private void btnOk_Click(object sender, RoutedEventArgs e)
        {
            // OK does nothing, and the dialog stays open, only for a new binding with no ID.
            if (m_olditemid != "" || txtItemID.Text != "")
            {
                // For icons, when the lowercased text differs from the stored ID, the icon's
                // description is taken from the point selected in the tree, not from the typed ID.
                if (m_source is IconBase && m_olditemid != txtItemID.Text.ToLower())
                {
                    if (this.trwItems.SelectedItem != null)
                    {
                        if ((trwItems.SelectedItem as TreeViewItem).Tag != null)
                        {
                            bool mod = false;
                            // The flag returned through mod is not used afterwards.
                            m_xamlnode.ModifyProperty("Description", ((trwItems.SelectedItem as TreeViewItem).Tag as OPCItemElement).Description, ref mod);
                        }
                    }
                }
                SaveBinding();
                this.DialogResult = true;
            }
        }

        private void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            // Closes without saving; only SaveBinding changes the binding object.
            this.DialogResult = false;
        }

        /// <summary>
        /// The getter lazily falls back to Transparent. Setting null stores null and leaves the
        /// swatch and name as they were.
        /// </summary>
        private ColorItem SelectedColor1
        {
            get
            {
                if (m_selectedcolor1 == null)
                    m_selectedcolor1 = new ColorItem(System.Windows.Media.Colors.Transparent, "Transparent");
                return m_selectedcolor1;
            }
            set
            {
                m_selectedcolor1 = value;
                if (m_selectedcolor1 != null)
                {
                    this.rectSelectedColor1.Fill = m_selectedcolor1.ColorBrush;
                    this.txtSelectedColor1.Text = m_selectedcolor1.ColorName;
                }
            }
        }

        /// <summary>
        /// Works the same way as SelectedColor1, but for the second color and its own swatch.
        /// </summary>
        private ColorItem SelectedColor2
        {
            get
            {
                if (m_selectedcolor2 == null)
                    m_selectedcolor2 = new ColorItem(System.Windows.Media.Colors.Transparent, "Transparent");
                return m_selectedcolor2;
            }
            set
            {
                m_selectedcolor2 = value;
                if (m_selectedcolor2 != null)
                {
                    this.rectSelectedColor2.Fill = m_selectedcolor2.ColorBrush;
                    this.txtSelectedColor2.Text = m_selectedcolor2.ColorName;
                }
            }
        }

        /// <summary>
        /// Opens the color editor seeded with the current first color. Only a confirmed choice
        /// replaces the color and refreshes the preview.
        /// </summary>
        private void Col1_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            ColorEditorDialog dialog = new ColorEditorDialog(true);
            dialog.SelectedColor = this.SelectedColor1;
            if (dialog.ShowDialog() == true)
            {
                SelectedColor1 = dialog.SelectedColor;
                this.txtValue2_LostFocus(null, null);
            }
        }

        /// <summary>
        /// Same flow as the first color, but for the end color of the blend.
        /// </summary>
        private void Col2_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            ColorEditorDialog dialog = new ColorEditorDialog(true);
            dialog.SelectedColor = this.SelectedColor2;
            if (dialog.ShowDialog() == true)
            {
                SelectedColor2 = dialog.SelectedColor;
                this.txtValue2_LostFocus(null, null);
            }
        }

        /// <summary>
        /// Blends the two colors channel by channel as c1 + (c2 - c1) * num, and maps num onto the
        /// value range the same way. With red channels 255 and 0 and num 0.5, red becomes
        /// Math.Round(127.5), which is 128. With values 0 and 100 and num 0.25, the label reads
        /// 25.0. Any exception, such as a brush that is not a SolidColorBrush or a value that is
        /// not a double, leaves the preview unchanged.
        /// </summary>
        private void slidertest_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            try
            {
                double num = e.NewValue;
                byte a1 = (m_selectedcolor1.ColorBrush as SolidColorBrush).Color.A;
                byte r1 = (m_selectedcolor1.ColorBrush as SolidColorBrush).Color.R;
                byte g1 = (m_selectedcolor1.ColorBrush as SolidColorBrush).Color.G;
                byte b1 = (m_selectedcolor1.ColorBrush as SolidColorBrush).Color.B;
                byte a2 = (m_selectedcolor2.ColorBrush as SolidColorBrush).Color.A;
                byte r2 = (m_selectedcolor2.ColorBrush as SolidColorBrush).Color.R;
                byte g2 = (m_selectedcolor2.ColorBrush as SolidColorBrush).Color.G;
                byte b2 = (m_selectedcolor2.ColorBrush as SolidColorBrush).Color.B;
                // Byte operands are promoted to int, so a negative difference such as 0 - 255
                // blends correctly before the cast back to byte.
                byte a = (byte)Math.Round((a2 - a1) * num + a1);
                byte r = (byte)Math.Round((r2 - r1) * num + r1);
                byte g = (byte)Math.Round((g2 - g1) * num + g1);
                byte b = (byte)Math.Round((b2 - b1) * num + b1);
                double mi = (double)txtValue1.Value;
                double ma = (double)txtValue2.Value;
                this.txtTestActual.Text = (((num * (ma - mi)) + mi)).ToString("0.0");
                SolidColorBrush col = new SolidColorBrush(System.Windows.Media.Color.FromArgb(a, r, g, b));
                this.rectTestColor.Fill = col;
            }
            catch { }
        }

        /// <summary>
        /// Copies both limits into the test labels, then replays the slider handler with its
        /// current value as both the old and new value, so the preview is recomputed without moving
        /// the slider.
        /// </summary>
        private void txtValue2_LostFocus(object sender, RoutedEventArgs e)
        {
            this.txtTestMin.Text = this.txtValue1.Value.ToString();
            this.txtTestMax.Text = this.txtValue2.Value.ToString();
            this.slidertest_ValueChanged(slidertest, (new RoutedPropertyChangedEventArgs<double>(slidertest.Value, slidertest.Value)));
        }
    }
}
