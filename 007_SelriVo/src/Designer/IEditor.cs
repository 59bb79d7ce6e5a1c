/*
 * Declares contracts for editors that update their source and name their property, and for
 * receivers of property-change notifications.
 */
using System;
using System.Xml.Serialization;

namespace SelriVo.Designer
{
    public interface IEditor
    {
        void UpdateSource();

        string GetPropertyName();
    }

    public interface IPropertyEditor
    {
        void PerformPropertyChanged(object owner, string propertyname, object newvalue);
    }
}
