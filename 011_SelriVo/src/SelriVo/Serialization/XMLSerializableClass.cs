/*
 * Marks a class so XMLSerializer writes and reads its XMLSerialize members as child elements.
 */
#region using_directives

using System;

#endregion

namespace SelriVo.Serialization
{
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
    public class XMLSerializableClass : Attribute
    {
        public XMLSerializableClass()
        {
        }
    }
}
