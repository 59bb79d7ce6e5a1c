/*
 * Marks a class whose tagged members XMLSerializer writes as nested elements.
 */
using System;

namespace SelriVo.Serialization
{
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
    public class XMLSerializableClass : Attribute
    {
    }
}
