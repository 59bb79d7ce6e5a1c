using System;
using System.Xml.Serialization;

// NativeItemType and Drivers stood here too; they are built once, in SelriVo Server
// (011 Serialization/Enumerations.cs, which now holds drivers 108 and 109 as well).
namespace SelriVo.Designer
{
    public interface IEditor
    {
        void UpdateSource();

        string GetPropertyName();
    }

    public interface IPropertyEditor
    {
        /// <summary>
        /// Sends a changed value to its owner, identified by the property name.
        /// </summary>
        void PerformPropertyChanged(object owner, string propertyname, object newvalue);
    }
}
