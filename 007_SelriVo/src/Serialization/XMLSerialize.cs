/*
 * Marks a field or property for XMLSerializer to write and read back.
 */
using System;

namespace SelriVo.Serialization
{
    [AttributeUsage(AttributeTargets.Field | AttributeTargets.Property, AllowMultiple = true)]
    public class XMLSerialize : Attribute
    {
    }
}
