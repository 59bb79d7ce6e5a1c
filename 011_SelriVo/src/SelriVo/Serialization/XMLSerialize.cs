/*
 * Attributes that steer XMLSerializer: XMLSerialize marks the fields and properties to write and
 * read, and XMLArrayElement and XMLStringList tell the reader how to rebuild a list member.
 */
#region using_directives

using System;
#endregion

namespace SelriVo.Serialization
{
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, AllowMultiple = true)]
    public class XMLSerialize : Attribute
    {
        public XMLSerialize()
        {
        }
    }

    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, AllowMultiple = true)]
    public class XMLArrayElement : Attribute
    {
        public System.Collections.Generic.Dictionary<string, Type> ElementsType;

        public XMLArrayElement(params Type[] elementsType)
        {
            // Keys are each type's short Name, the same name a list item's element gets when
            // written; two types sharing a short name make Add throw.
            ElementsType = new System.Collections.Generic.Dictionary<string, Type>();
            for (int i = 0; i < elementsType.Length; i++)
                ElementsType.Add(elementsType[i].Name, elementsType[i]);
        }
    }

    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, AllowMultiple = true)]
    public class XMLStringList : Attribute
    {
        public string ElementName;

        public XMLStringList(string elementName)
        {
            ElementName = elementName;
        }
    }

}
