/*
 * Marks a string list member, so XMLSerializer writes and reads each entry as an element named
 * ElementName.
 */
using System;

namespace SelriVo.Serialization
{
    [AttributeUsage(AttributeTargets.Field | AttributeTargets.Property, AllowMultiple = true)]
    public class XMLStringList : Attribute
    {
        public String ElementName;

        public XMLStringList(string elementName)
        {
            ElementName = elementName;
        }
    }

}
