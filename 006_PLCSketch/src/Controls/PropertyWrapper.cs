/*
 * Exposes selected members of any object to a property grid through a custom type descriptor.
 * PropertyWrapper reflects over the wrapped object's public properties and fields once, at
 * construction. It keeps only those tagged with the BrowsableAttribute declared below and wraps
 * each one in a PropertyWrapperDescriptor. Each descriptor takes its display name, description,
 * category, read-only flag and editor choice from that attribute. It reads and writes the wrapped
 * object directly, ignoring whatever component the grid passes in. TreeViewExtended is a separate
 * TreeView that limits which clicks toggle nodes and repaints itself after scrolling.
 */
using System;
using System.ComponentModel;
using System.Reflection;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;

namespace PLCSketch.Controls
{
    /// <summary>
    /// The member set is fixed when the wrapper is built; members or attributes added to the
    /// object's type later are not picked up.
    /// </summary>
    public class PropertyWrapper : ICustomTypeDescriptor
    {
        /// <summary>
        /// Built once in the constructor and returned unchanged by both GetProperties overloads, so
        /// the grid always gets the same descriptor instances.
        /// </summary>
        PropertyDescriptorCollection m_propertyDescriptorCollection;

        public PropertyWrapper(object objectToWrap)
        {
            // A null array yields an empty collection that can still be added to.
            m_propertyDescriptorCollection = new PropertyDescriptorCollection(null);
            // objectToWrap must not be null, since GetType is called on it directly.
            Type t=objectToWrap.GetType();
            // BrowsableAttribute here resolves to the type declared in this namespace, not the
            // System.ComponentModel one, so members that are untagged or carry only the framework
            // attribute are skipped.
            foreach (PropertyInfo oPropertyInfo in t.GetProperties())
                if (oPropertyInfo.GetCustomAttributes(typeof(BrowsableAttribute),true).Length>0)
                    m_propertyDescriptorCollection.Add(new PropertyWrapperDescriptor(oPropertyInfo, objectToWrap));
            // Public fields are added after the properties, so they follow them in the collection.
            foreach (FieldInfo oFieldInfo in t.GetFields())
                if (oFieldInfo.GetCustomAttributes(typeof(BrowsableAttribute), true).Length > 0)
                    m_propertyDescriptorCollection.Add(new PropertyWrapperDescriptor(oFieldInfo, objectToWrap));
        }


        /// <summary>
        /// These members describe the wrapper itself; passing true for noCustomTypeDesc makes
        /// TypeDescriptor use plain reflection instead of calling back into this
        /// ICustomTypeDescriptor, which would recurse.
        /// </summary>
        public AttributeCollection GetAttributes()
        {
            return TypeDescriptor.GetAttributes(this, true);
        }

        public string GetClassName()
        {
            return TypeDescriptor.GetClassName(this, true);
        }

        public string GetComponentName()
        {
            return TypeDescriptor.GetComponentName(this, true);
        }

        public TypeConverter GetConverter()
        {
            return TypeDescriptor.GetConverter(this, true);
        }

        public EventDescriptor GetDefaultEvent()
        {
            return TypeDescriptor.GetDefaultEvent(this, true);
        }

        public PropertyDescriptor GetDefaultProperty()
        {
            return TypeDescriptor.GetDefaultProperty(this, true);
        }

        public object GetEditor(Type editorBaseType)
        {
            return TypeDescriptor.GetEditor(this, editorBaseType, true);
        }

        public EventDescriptorCollection GetEvents(Attribute[] attributes)
        {
            return TypeDescriptor.GetEvents(this, attributes, true);
        }

        public EventDescriptorCollection GetEvents()
        {
            return TypeDescriptor.GetEvents(this, true);
        }

        /// <summary>
        /// The attribute filter is ignored: the full collection is returned whatever filter the
        /// caller asks with.
        /// </summary>
        public PropertyDescriptorCollection GetProperties(Attribute[] attributes)
        {
            return this.GetProperties();
        }

        /// <summary>
        /// Returning the wrapper is enough because every descriptor ignores the component it is
        /// handed and works on its own captured object.
        /// </summary>
        public object GetPropertyOwner(PropertyDescriptor pd)
        {
            return this;
        }

        public PropertyDescriptorCollection GetProperties()
        {
            return m_propertyDescriptorCollection;
        }
    }
    
    //this wrapper is used to provide PropertyGrid all the necessary information
    public class PropertyWrapperDescriptor:PropertyDescriptor
    {
        /// <summary>
        /// Target of every GetValue and SetValue, fixed per descriptor at construction.
        /// </summary>
        Object m_objectWrapped;
        /// <summary>
        /// Holds either a FieldInfo or a PropertyInfo; PropertyType, GetValue and SetValue branch
        /// on which, treating anything that is not a FieldInfo as a PropertyInfo.
        /// </summary>
        MemberInfo m_member;

        /// <summary>
        /// The base name is the reflection member name; the text shown to the user comes from the
        /// DisplayName override instead.
        /// </summary>
        public PropertyWrapperDescriptor(PropertyInfo pi, Object objectWrapped) : base(pi.Name, null)
        {
            m_objectWrapped = objectWrapped;
            m_member = pi;
        }

        public PropertyWrapperDescriptor(FieldInfo fi, Object objectWrapped) : base(fi.Name, null)
        {
            m_objectWrapped = objectWrapped;
            m_member = fi;
        }

        /// <summary>
        /// Reset is not supported: this returns false for every component and ResetValue does
        /// nothing.
        /// </summary>
        public override bool CanResetValue(object component)
        {
            return false;
        }

        /// <summary>
        /// Always true, so no value is ever treated as being at its default.
        /// </summary>
        public override bool ShouldSerializeValue(object component)
        {
            return true;
        }

        public override Type PropertyType
        {
            get 
            {
                if (m_member is FieldInfo)
                    return ((FieldInfo)m_member).FieldType;
                else
                     return ((PropertyInfo)m_member).PropertyType;
            }
        }

        /// <summary>
        /// Chosen by member type: enums get EnumDescConverter, bools a BoolConverter with "Si" and
        /// "No" labels, strings tagged MULTILINE_TEXT a MultilineStringConverter, and everything
        /// else the base converter. A new converter is built on every read.
        /// </summary>
        public override TypeConverter Converter
        {
            get
            {
                if (PropertyType.IsEnum)
                {
                    return new EnumDescConverter(this.PropertyType);
                }
                else if (PropertyType == typeof(bool))
                {
                    return new BoolConverter("Si", "No");
                }
                else if (PropertyType == typeof(string))
                {
                    // Only the first attribute is consulted, even though AllowMultiple lets a
                    // member carry several.
                    object[] attributes = m_member.GetCustomAttributes(typeof(BrowsableAttribute), true);
                    if (attributes.Length > 0)
                    {
                        BrowsableAttribute battr = (BrowsableAttribute)attributes[0];
                        if (battr.Editor == Editors.MULTILINE_TEXT)
                            return new MultilineStringConverter();
                    }
                }

                return base.Converter;
            }
        }

        public override void ResetValue(object component)
        {

        }

        /// <summary>
        /// A member without the attribute counts as read-only; since the wrapper only adds tagged
        /// members, in practice the flag is BrowsableAttribute.ReadOnly.
        /// </summary>
        public override bool IsReadOnly
        {
            get
            {
                object[] attributes = m_member.GetCustomAttributes(typeof(BrowsableAttribute), true);
                if (attributes.Length == 0) return true;
                BrowsableAttribute battr = (BrowsableAttribute)attributes[0];

                return battr.ReadOnly;
            }
        }

        public override AttributeCollection Attributes
        {
            get
            {
                return base.Attributes;
            }
        }

        /// <summary>
        /// Reports the wrapped object's type, which is where GetValue and SetValue actually act.
        /// </summary>
        public override Type ComponentType
        {
            get
            {
                return m_objectWrapped.GetType();
            }
        }

        /// <summary>
        /// Description, DisplayName and Category all read the first BrowsableAttribute and use the
        /// base value only when the member has none.
        /// </summary>
        public override string Description
        {
            get
            {
                object[] attributes = m_member.GetCustomAttributes(typeof(BrowsableAttribute), true);
                if (attributes.Length > 0)
                {
                    BrowsableAttribute battr = (BrowsableAttribute)attributes[0];
                    return battr.Description;
                }
                else return base.Description;
            }
        }

        public override string DisplayName
        {
            get
            {
                object[] attributes = m_member.GetCustomAttributes(typeof(BrowsableAttribute), true);
                if (attributes.Length > 0)
                {
                    BrowsableAttribute battr = (BrowsableAttribute)attributes[0];
                    return battr.DisplayName;
                }
                else return base.DisplayName;
            }
        }

        public override bool IsBrowsable
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// The two-argument and read-only BrowsableAttribute constructors set Category to an empty
        /// string, so such members get that empty category rather than the base one.
        /// </summary>
        public override string Category
        {
            get
            {
                object[] attributes = m_member.GetCustomAttributes(typeof(BrowsableAttribute), true);
                if (attributes.Length > 0)
                {
                    BrowsableAttribute battr = (BrowsableAttribute)attributes[0];
                    return battr.Category;
                }
                else return base.Category;
            }
        }

        /// <summary>
        /// component is ignored; for properties the null index argument means only non-indexed
        /// properties can be read.
        /// </summary>
        public override object GetValue(object component)
        {
            if (m_member is FieldInfo)
                return ((FieldInfo)m_member).GetValue(this.m_objectWrapped);
            else
                return ((PropertyInfo)m_member).GetValue(this.m_objectWrapped, null);
        }

        /// <summary>
        /// Any exception from the field or property setter, such as a value of the wrong type or a
        /// setter that throws, is caught here and reported in a warning message box, so it never
        /// reaches the grid.
        /// </summary>
        public override void SetValue(object component, object value)
        {
            try
            {
                if (m_member is FieldInfo)
                    ((FieldInfo)m_member).SetValue(this.m_objectWrapped, value);
                else
                    ((PropertyInfo)m_member).SetValue(this.m_objectWrapped, value, null);
            }
            catch
            {
                System.Windows.Forms.MessageBox.Show("Il valore inserito non è valido.", "Errore", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
            }
        }

        /// <summary>
        /// Only MULTILINE_TEXT maps to a dedicated editor; STANDARD and untagged members fall back
        /// to the base lookup for editorBaseType.
        /// </summary>
        public override object GetEditor(Type editorBaseType)
        {
            object[] attributes = m_member.GetCustomAttributes(typeof(BrowsableAttribute), true);
            if (attributes.Length > 0)
            {
                Editors editor = ((BrowsableAttribute)attributes[0]).Editor;
                switch (editor)
                {
                    case Editors.MULTILINE_TEXT:
                        return new MultilineStringEditor();
                }
            }
            return base.GetEditor(editorBaseType);
        }
    }

    /// <summary>
    /// STANDARD is what every BrowsableAttribute constructor sets except the one that takes an
    /// editor.
    /// </summary>
    public enum Editors   { STANDARD, MULTILINE_TEXT };

    /// <summary>
    /// Unrelated to System.ComponentModel.BrowsableAttribute despite the name: it carries grid
    /// metadata, and its mere presence is what makes PropertyWrapper include a member.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, AllowMultiple=true)]
    public class BrowsableAttribute:Attribute
    {
        public string DisplayName { get; set; }
        public string Description { get; set; }
        public string Category { get; set; }
        public bool ReadOnly { get; set; }
        public Editors Editor { get; set; }

        
        /// <summary>
        /// Each constructor sets all five properties; any not given default to writable, an empty
        /// category and the standard editor.
        /// </summary>
        public BrowsableAttribute(string displayName, string description)
        {
            DisplayName = displayName;
            Description = description;
            ReadOnly = false;
            Category = "";
            Editor = Editors.STANDARD;
        }

        public BrowsableAttribute(string displayName, string description, string category)
        {
            DisplayName = displayName;
            Description = description;
            ReadOnly = false;
            Category = category;
            Editor = Editors.STANDARD;
        }


        public BrowsableAttribute(string displayName, string description, string category, Editors editor)
        {
            DisplayName = displayName;
            Description = description;
            ReadOnly = false;
            Category = category;
            Editor = editor;
        }

        public BrowsableAttribute(string displayName, string description, bool readOnly)
        {
            DisplayName = displayName;
            Description = description;
            ReadOnly = readOnly;
            Category = "";
            Editor = Editors.STANDARD;
        }

    }

    /// <summary>
    /// A TreeView that refuses node toggling for clicks over the label area and repaints after
    /// wheel or scroll-bar scrolling.
    /// </summary>
    public class TreeViewExtended : System.Windows.Forms.TreeView
    {
        /// <summary>
        /// Win32 message numbers compared in WndProc.
        /// </summary>
        const int WM_HSCROLL = 0x114;
        const int WM_VSCROLL = 0x115;
        const int WM_MOUSEHWHEEL = 0x020E;
        const int WM_ERASEBKGND = 0x0014;

        /// <summary>
        /// Client coordinates of the last mouse press, written by OnMouseDown and read by
        /// OnBeforeExpand and OnBeforeCollapse.
        /// </summary>
        Point ExpandPoint;

        public TreeViewExtended()
        {
            this.SetStyle(ControlStyles.SupportsTransparentBackColor, false);
            // The wheel gets its own repaint hook because WndProc only repaints after WM_HSCROLL
            // and WM_VSCROLL.
            this.MouseWheel += new MouseEventHandler(TreeViewExtended_MouseWheel);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            // The last mouse-down position is kept so the expand and collapse handlers can see
            // where the click landed. Expand or collapse while the left button is up ignores it.
            this.ExpandPoint = e.Location;
            base.OnMouseDown(e);
        }


        protected override void OnBeforeCollapse(TreeViewCancelEventArgs e)
        {
            // Cancels when the left button is down and the press was more than 14 pixels right of
            // the node label's left edge. Example: with Bounds.Left 40, a press at X 50 (not above
            // 54) collapses, while a press at X 60 is cancelled. Toggles with no left button held
            // are never cancelled.
            if ((Control.MouseButtons & System.Windows.Forms.MouseButtons.Left) != 0 && this.ExpandPoint.X > (e.Node.Bounds.Left + 14))
            {
                // cancel the collapse operation
                e.Cancel = true;
            }

            base.OnBeforeCollapse(e);
        }

        protected override void OnBeforeExpand(TreeViewCancelEventArgs e)
        {
            // Same rule as OnBeforeCollapse, so clicks well inside the label neither expand nor
            // collapse.
            if ((Control.MouseButtons & System.Windows.Forms.MouseButtons.Left) != 0 && this.ExpandPoint.X > (e.Node.Bounds.Left + 14))
            {
                // cancel the expand operation
                e.Cancel = true;
            }

            base.OnBeforeExpand(e);
        }

        private void TreeViewExtended_MouseWheel(object sender, MouseEventArgs e)
        {
            this.Invalidate(new Rectangle(0, 0, this.Width, this.Height));
        }

        protected override void WndProc(ref System.Windows.Forms.Message m)
        {
            // Dropping the background erase leaves all drawing to the paint pass, so the control
            // is not first cleared to its back color.
            if (m.Msg == WM_ERASEBKGND)
            {
                return;
            }
            base.WndProc(ref m);
            // The base handles the scroll first; the whole control is then invalidated so content
            // drawn at the old position is repainted.
            switch (m.Msg)
            {
                case WM_HSCROLL:
                case WM_VSCROLL:
                    this.Invalidate();
                    break;
            }
        }

    }
}
