/*
 * Lists the types a tagged list may hold, keyed by short type name, which XMLSerializer matches
 * against each item's element name when reading. Two types sharing a short name make Add throw.
 */
using System;
using System.Collections.Generic;

namespace SelriVo.Serialization
{
    [AttributeUsage(AttributeTargets.Field | AttributeTargets.Property,AllowMultiple = true)]
    public class XMLArrayElement : Attribute
    {
        public Dictionary<String, Type> ElementsType;

        public XMLArrayElement(Type[] elementsType)
        {
            ElementsType = new Dictionary<string, Type>();
            for (int i = 0; i < elementsType.Length; i++)
                ElementsType.Add(elementsType[i].Name, elementsType[i]);
        }
    }

}
