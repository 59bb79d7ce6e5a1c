/*
 * Descriptors for designer properties, each holding what an editor needs to present one: a display
 * label, the property name, a category, the value type, and whether the property can be bound or
 * is locked. Each subclass fixes the type or adds editor-specific data: a text input filter, a
 * fixed Thickness, CornerRadius, String or Color type, a starting folder for picking images, or
 * name and value lists for a choice box. All fields are public and filled by the constructors, and
 * nothing here checks them.
 */
using System;
using System.Collections.Generic;
using System.Windows;

namespace SelriVo.Designer
{
    public class PropertyItem
    {
        public String Category;
        public String DisplayName;
        public String PropertyName;
        public Boolean Bindable;
        public Boolean Locked;
        public Type PropertyType;

        /// <summary>
        /// Bindable defaults to true and locked to false, so callers pass them only to change that.
        /// The argument order is display name first, then property name, while the fields are
        /// assigned in a different order.
        /// </summary>
        public PropertyItem(String displayname, String propertyname, String category, Type propertytype, Boolean bindable = true, Boolean locked = false)
        {
            Category = category;
            DisplayName = displayname;
            PropertyName = propertyname;
            PropertyType = propertytype;
            Bindable = bindable;
            Locked = locked;
        }
    }

    public class PropertyTextItem : PropertyItem
    {
        /// <summary>
        /// Selects which TextEditor.Filters rule the text editor applies when the user types and
        /// when the value is committed.
        /// </summary>
        public TextEditor.Filters Filter;

        public PropertyTextItem(String displayname, String propertyname,
            TextEditor.Filters filter, String category, Type propertytype, Boolean bindable = true, Boolean locked = false)
            : base(displayname, propertyname, category, propertytype, bindable, locked)
        {
            Filter = filter;
            Bindable = bindable;
        }
    }

    public class PropertyThicknessItem : PropertyItem
    {
        /// <summary>
        /// The type is fixed to Thickness, so callers give no type, and bindable and locked have no
        /// defaults here.
        /// </summary>
        public PropertyThicknessItem(String displayname, String propertyname,
            String category, Boolean bindable, Boolean locked)
            : base(displayname, propertyname, category, typeof(Thickness), bindable, locked)
        {
            Bindable = bindable;
        }
    }

    public class PropertyCornerRadiusItem : PropertyItem
    {
        /// <summary>
        /// Same shape as the thickness descriptor, with the type fixed to CornerRadius.
        /// </summary>
        public PropertyCornerRadiusItem(String displayname, String propertyname,
            String category, Boolean bindable, Boolean locked)
            : base(displayname, propertyname, category, typeof(CornerRadius), bindable, locked)
        {
            Bindable = bindable;
        }
    }

    public class PropertyMultiLineTextItem : PropertyItem
    {
        /// <summary>
        /// The type is fixed to String; no extra data is kept beyond the base fields.
        /// </summary>
        public PropertyMultiLineTextItem(String displayname, String propertyname, String category, Boolean bindable, Boolean locked)
            : base(displayname, propertyname, category, typeof(String), bindable, locked)
        {
        }
    }

    public class PropertyImageSourceItem : PropertyItem
    {
        /// <summary>
        /// Starts as an empty string and is replaced by whatever the constructor receives, null
        /// included.
        /// </summary>
        public String InitialDirectory = "";

        /// <summary>
        /// PropertyType is recorded as String here; the propertytype argument is accepted but not
        /// passed to the base constructor.
        /// </summary>
        public PropertyImageSourceItem(String displayname, String propertyname,
            String category, Type propertytype, String initialdirectory, Boolean bindable, Boolean locked)
            : base(displayname, propertyname, category, typeof(String), bindable, locked)
        {
            InitialDirectory = initialdirectory;
        }
    }

    public class PropertyComboItem : PropertyItem
    {
        public List<String> Names;
        public List<object> Values;

        /// <summary>
        /// Both lists are stored by reference as given, with no copy and no check that their
        /// lengths match or that they are non-null.
        /// </summary>
        public PropertyComboItem(String displayname, String propertyname,
            String category, Type propertytype, List<String> names, List<Object> values,
            Boolean bindable = true, Boolean locked = false)
            : base(displayname, propertyname, category, propertytype, bindable, locked)
        {
            Names = names;
            Values = values;
        }
    }

    public class PropertyColorItem : PropertyItem
    {
        public Boolean Onlysolid;

        /// <summary>
        /// The type is fixed to System.Windows.Media.Color; bindable must be given, while locked
        /// defaults to false.
        /// </summary>
        public PropertyColorItem(String displayname, String propertyname,
            String category, Boolean onlysolid, Boolean bindable, Boolean locked = false)
            : base(displayname, propertyname, category, typeof(System.Windows.Media.Color), bindable, locked)
        {
            Onlysolid = onlysolid;
            Bindable = bindable;
        }
    }

}
