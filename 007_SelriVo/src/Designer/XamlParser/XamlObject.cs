using System;
using System.Collections.Generic;
using System.Xml;
using System.Windows;
using System.Windows.Shapes;
using System.Windows.Controls;
using System.Xml.Linq;
using System.Xml.XPath;
using System.IO;
using System.Windows.Documents;
using System.Windows.Media;
using SelriVo.Runtime;
using System.Text.RegularExpressions;
using System.ComponentModel;
using System.Windows.Data;
using System.Globalization;

namespace SelriVo.Designer.XamlParser {
    /// <summary>
    /// This class has the role to modelize a XAML object 
    /// </summary>
    public class XamlObject {
        /// <summary>
        /// Holds the XAML children of this node object
        /// </summary>
        List<XamlObject> m_children;
        /// <summary>
        /// Holds the name of the node object
        /// </summary>
        string m_name;
        /// <summary>
        /// Holds the xml node in the XAML document
        /// </summary>
        internal XmlNode m_xmlnode;
        /// <summary>
        /// Holds the visual element of this XAML object
        /// </summary>
        internal FrameworkElement Visual;

        /// <summary>
        /// These properties are use for DeltaManipulation
        /// </summary>
        internal double OldWidth;
        internal double OldHeight;
        internal double OldLeft;
        internal double OldTop;

        /// <summary>
        /// Leaves m_xmlnode null; Parse and XamlCopiedObject set it right after construction.
        /// </summary>
        public XamlObject() {

            m_children = new List<XamlObject>();
        }

        /// <summary>
        /// Constructor. This class holds an xml node, so the entire xml document is needed
        /// </summary>
        /// <param name="xamlcode">The xaml code of the current node</param>
        /// <param name="visual">The WPF element this node represents for this framework element</param>
        /// <param name="xmldocument">The xml document this xaml code belongs to</param>
        public XamlObject(string xamlcode, FrameworkElement visual, XmlDocument xmldocument) { 
           
            m_children = new List<XamlObject>();
            this.Visual = visual;

            //Add some namespaces if they don't exist. They are needed to parse the code
            XmlTextReader reader = new XmlTextReader(new StringReader(@"<node xmlns:sei=""clr-namespace:SelriVo.Icons;assembly=SelriVo.Icons"" xmlns:x=""http://schemas.microsoft.com/winfx/2006/xaml"" xmlns:ser=""clr-namespace:SelriVo.Runtime;assembly=SelriVo.Runtime"">" + xamlcode + "</node>"));
            // Positions the reader on the wrapper element so ReadNode returns the whole wrapper.
            // The wrapper declares the sei, x and ser prefixes so the fragment can use them
            // without declaring them.
            reader.MoveToContent();

            //Create an xml node to manipulate it
            XmlNode child = xmldocument.ReadNode(reader).FirstChild;

            // Only the wrapper's first child is kept, and any further top-level nodes in xamlcode
            // are dropped. It is appended under the document's first child node, so later edits
            // through m_xmlnode change that document.
            xmldocument.ChildNodes[0].AppendChild(child);

            m_xmlnode = child;
        }

        /// <summary>
        /// Indicates if this xaml object is a comment
        /// </summary>
        public Boolean IsComment {
            get {
                return m_xmlnode.NodeType == XmlNodeType.Comment;            
            }
        }

        /// <summary>
        /// Gets the current node xaml code
        /// </summary>
        /// <returns>Xaml</returns>
        public virtual string GetXaml() {
            // Removes these four exact declaration strings wherever they occur, including in
            // descendants. Any other namespace declaration is kept, and the space before each
            // removed one stays.
            return m_xmlnode.OuterXml.Replace(@"xmlns:x=""http://schemas.microsoft.com/winfx/2006/xaml""", "").Replace(@"xmlns=""http://schemas.microsoft.com/winfx/2006/xaml/presentation""", "").Replace(@"xmlns:ser=""clr-namespace:SelriVo.Runtime;assembly=SelriVo.Runtime""", "").Replace(@"xmlns:sei=""clr-namespace:SelriVo.Icons;assembly=SelriVo.Icons""", "");
        }

        /// <summary>
        /// Gets the children of the node
        /// </summary>
        public List<XamlObject> Children {
            get {
                return m_children;
            }
        }

        /// <summary>
        /// Gets the shallow xaml string (xml internal is discarded)
        /// </summary>
        public string ShallowXaml {
            get{

                // Every occurrence of the inner markup text is cut out, e.g. <A X="1"><B/></A>
                // gives <A X="1"></A>.
                if(m_xmlnode != null)
                    return m_xmlnode.InnerXml.Length == 0 ? m_xmlnode.OuterXml : m_xmlnode.OuterXml.Replace(m_xmlnode.InnerXml, "");

                return "";
            }
        }

        public string DeepXaml {
            get {

                return "";
            }  
        }
 
        /// <summary>
        /// A parser to create a XamlObject tree
        /// </summary>
        /// <param name="xmlNode">Input xml node</param>
        /// <returns>An instance of XamlObject</returns>
        internal static XamlObject Parse(XmlNode xmlNode) {

            // Recursive. Every child node, including comments and text, becomes a XamlObject.
            // Visual stays null for all of them.
            XamlObject obj = new XamlObject();
            obj.m_name = xmlNode.Name;
            obj.m_xmlnode = xmlNode;

            foreach (XmlNode childObject in xmlNode.ChildNodes) {

                obj.m_children.Add(XamlObject.Parse(childObject));
            }

            return obj;
        }

        /// <summary>
        /// Indicates wether this xaml object has the specified property
        /// </summary>
        /// <param name="propertyName">The name of the property to check</param>
        /// <returns>Boolean</returns>
        public bool HasProperty(string propertyName) {
            if (m_xmlnode != null) {
                // Case-insensitive match, unlike the other lookups in this class, which use the
                // exact attribute name.
                string lcpropertyname = propertyName.ToLower();
                foreach (XmlAttribute attrib in m_xmlnode.Attributes) { 
                    
                    if(attrib.Name.ToLower() == lcpropertyname)
                        return true;
                }

            }
            return false;
        }

        /// <summary>
        /// Indicates wether this xaml object has a binding node for the specified property
        /// </summary>
        /// <param name="propertyname">The name of the property to check</param>
        /// <returns>Boolean</returns>
        public bool HasBinding(string propertyname) {

            // True only when the property is not set as an attribute but as a property element
            // named Owner.Property, e.g. Rectangle.Fill.
            if (m_xmlnode != null && m_xmlnode.Attributes[propertyname] == null) {

                foreach (XmlNode child in m_xmlnode.ChildNodes) {

                        if (child.Name == m_xmlnode.Name + "." + propertyname)
                            return true;
                    
                }

            }
            return false;
        }

        /// <summary>
        /// Gets the actual bindings present in the xaml object in a tuple with the name of the property and the attribute value
        /// </summary>
        /// <returns></returns>
        public List<Tuple<string, string>> GetBindings() {
            List<Tuple<string, string>> bindingList = new List<Tuple<string ,string>>();

            // Only the first child's first child is checked for ItemID. When it has one, every
            // child is treated as a property element whose first child carries ItemID.
            if (m_xmlnode != null && m_xmlnode.ChildNodes.Count > 0 && m_xmlnode.ChildNodes[0].ChildNodes.Count > 0 && m_xmlnode.ChildNodes[0].ChildNodes[0].Attributes != null && m_xmlnode.ChildNodes[0].ChildNodes[0].Attributes["ItemID"] != null) {

                foreach (XmlNode child in m_xmlnode.ChildNodes) {

                    // Keeps the text after the last dot, e.g. "Shape.OPCAddress" gives
                    // "OPCAddress". A name with no dot is kept whole.
                    bindingList.Add(new Tuple<string, string>(child.Name.Substring(child.Name.LastIndexOf(".") + 1, child.Name.Length - child.Name.LastIndexOf(".") - 1), child.ChildNodes[0].Attributes["ItemID"].Value));
                }
            
            }

            return bindingList;
        }


        /// <summary>
        /// Gets all ItemIDs in all children of the xaml object
        /// </summary>
        /// <returns></returns>
        public List<string> GetItemIDs() {
            List<string> IDs = new List<string>();

            // Scans the raw markup, so ItemIDs at any depth are found, in document order with
            // duplicates kept. Any attribute name ending in ItemID also matches. Values are
            // returned as written, with entities not decoded.
            Regex ItemIDRegEx = new Regex(@"ItemID=""([^""\n\r]*)""");
            var matches = ItemIDRegEx.Matches(m_xmlnode.OuterXml);
            foreach (Match m in matches) {
                IDs.Add(m.Groups[1].Value);
            }

            return IDs;
        }


        /// <summary>
        /// Removes the specified property from the xaml object
        /// </summary>
        /// <param name="propertyName">The name of the property to remove</param>
        /// <returns>Boolean</returns>
        public bool RemoveProperty(string propertyName) {
            // Removes both the attribute form and the first property element form. Returns true
            // whenever the node exists, even if neither was present.
            if (m_xmlnode != null) {
                XmlAttribute attrib = m_xmlnode.Attributes[propertyName];
                if (attrib != null){
                    m_xmlnode.Attributes.Remove(attrib);
                }


                XmlNode child = null;

                foreach (XmlNode childnode in m_xmlnode.ChildNodes) {

                    if (childnode.Name == m_xmlnode.Name + "." + propertyName) {
                        child = childnode;
                        break;
                    }

                }

                if (child != null) {

                    m_xmlnode.RemoveChild(child);
                }

                return true;
            }

            return false;
        }

        /// <summary>
        /// Gets the actual value of the specified attribute
        /// </summary>
        /// <param name="attribName">The name of the attribute to read</param>
        /// <returns>The attribute value as an object</returns>
        public object GetAttribute(string attribName) {
            // Exact-name lookup. Returns the attribute's string value, or null when it is absent.
            XmlAttribute attrib = m_xmlnode.Attributes[attribName];
            if (attrib != null) {
                return attrib.Value;
            }
            return null;
        }


        /// <summary>
        /// Indicates if this the actual value is different from the specified value
        /// </summary>
        /// <param name="propertyName">The name of the property to modify</param>
        /// <param name="value">The new value of the property. It could be an object (a string or a number...) or a string that represents a binding definition</param>
        /// <returns>HasChanged</returns>
        public bool ModifyPropertyWillChange(string propertyName, object value) {
            // Predicts the attribute outcome of ModifyProperty without changing the document.
            bool hasChanged = false;
            if (m_xmlnode != null) {


                //Look for nodes containing binding definition : PropertyName="OPCAddress" -> <Shape.OPCAddress></Shape.OPCAddress>
                XmlNode bindingnode = null;

                foreach (XmlNode childnode in m_xmlnode.ChildNodes) {

                    if (childnode.Name == m_xmlnode.Name + "." + propertyName) {
                        bindingnode = childnode;
                        break;
                    }

                }


                // For markup values, a change is reported only when an attribute of that name
                // exists. The content of an existing property element is not compared.
                if (value is string && ((string)value).Length > 0 && ((string)value)[0] == '<') { //then, it could a xaml expression, used in actions
                    if (m_xmlnode.Attributes[propertyName] != null) {
                        hasChanged = true;
                    }

                } else {

                    XmlAttribute node = m_xmlnode.Attributes[propertyName];

                    if (node != null) {

                        // An empty string means removal. When no attribute exists, line 313
                        // reports a change for it too.
                        if (value is string && ((string)value) == "") {  //Property removed
                            hasChanged = true;
                        } else if (this.XamlSerializeValue(value) != node.Value) {
                            hasChanged = true;
                        }


                    } else {
                        hasChanged = true;
                    }
                }
            }
            return hasChanged;
        }


        /// <summary>
        /// Modfies or adds the specified property with the specified value
        /// </summary>
        /// <param name="propertyName">The name of the property to modify</param>
        /// <param name="value">The new value of the property. It could be an object (a string or a number...) or a string that represents a binding definition</param>
        /// <returns>Boolean</returns>
        public bool ModifyProperty(string propertyName, object value, ref bool changed) {
            // Any existing property element is removed first, so the property ends up as an
            // attribute or as an element, not both. changed is only ever set to true, never reset,
            // so the caller must initialise it.
            if (m_xmlnode != null) {
                //Look for nodes containing binding definition : PropertyName="OPCAddress" -> <Shape.OPCAddress></Shape.OPCAddress>
                XmlNode bindingnode = null;

                foreach (XmlNode childnode in  m_xmlnode.ChildNodes) {

                    if (childnode.Name == m_xmlnode.Name + "." + propertyName) {
                        bindingnode = childnode;
                        break;
                    }

                }


                //Binding node may be removed -> the property is set to null (or empty string)
                if (bindingnode != null) {

                    m_xmlnode.RemoveChild(bindingnode);
                }


                // Values starting with '<' are markup and go into a property element. Everything
                // else, including non-strings, goes to an attribute; the empty string removes it.
                if (!(value is string) || ((string)value).Length == 0 || ((string)value)[0] != '<') {
                    XmlAttribute node = m_xmlnode.Attributes[propertyName];

                    if (node != null) {

                        if (value is string && ((string)value) == "") {  //Property removed
                            this.m_xmlnode.Attributes.Remove(node);
                            changed = true;
                        } else {
                            if (this.XamlSerializeValue(value) != node.Value) {
                                changed = true;
                            }
                            node.Value = this.XamlSerializeValue(value);
                        }


                    } else if (value is string && ((string)value) == "") {  //Property removed
                        // With no attribute, only a property element removed above is a change.
                        if (bindingnode != null) changed = true;
                    } else {

                        // The attribute is created from the owner document because Append only
                        // accepts attributes from the same document.
                        XmlAttribute newAttr = m_xmlnode.OwnerDocument.CreateAttribute(propertyName);
                        changed = true;
                        newAttr.Value = this.XamlSerializeValue(value);
                        m_xmlnode.Attributes.Append(newAttr);
                    }

                   
                } else { //then, it could a xaml expression, used in actions



                    //Removing Attribute
                    XmlAttribute node = m_xmlnode.Attributes[propertyName];
                    if (node != null) {

                        m_xmlnode.Attributes.Remove(node);
                        // Replacing an existing property element's content does not by itself set
                        // changed.
                        changed = true;
                    }


                    //Add a child node
                    string bindingstring = "<" + m_xmlnode.Name + "." + propertyName + ">" + (string)value + "</" + m_xmlnode.Name + "." + propertyName + ">";

                    //Add some namespaces if they don't exist. They are needed to parse the code
                    XmlTextReader reader = new XmlTextReader(new StringReader(@"<node xmlns:sei=""clr-namespace:SelriVo.Icons;assembly=SelriVo.Icons"" xmlns:ser=""clr-namespace:SelriVo.Runtime;assembly=SelriVo.Runtime"">" + bindingstring + "</node>"));
                    // Only the sei and ser prefixes are declared on this wrapper. Markup using any
                    // other prefix will not parse.
                    reader.MoveToContent();

                    //Create an xml node to manipulate it
                    XmlNode child = m_xmlnode.OwnerDocument.ReadNode(reader).FirstChild;

                    //Append data
                    m_xmlnode.AppendChild(child);


                }



                // True whenever the node exists. Whether anything changed is reported through
                // changed.
                return true;
            }

            return false;
        }


        /// <summary>
        /// Gets the actual value of the specified property
        /// </summary>
        /// <param name="propertyName">The name of the property to read</param>
        /// <returns>The value</returns>
        public string GetProperty(string propertyName) {
            // Returns only property element content. Attribute values come from GetAttribute.
            // Returns "" when there is neither.
            if (m_xmlnode != null) {

                //Look for nodes containing binding definition : PropertyName="OPCAddress" -> <Shape.OPCAddress></Shape.OPCAddress>
                XmlNode bindingnode = null;

                foreach (XmlNode childnode in m_xmlnode.ChildNodes) {

                    if (childnode.Name == m_xmlnode.Name + "." + propertyName) {
                        bindingnode = childnode;
                        break;
                    }

                }


                if (bindingnode != null) {

                    return bindingnode.InnerXml;
                }
            }

            return "";
        }

        /// <summary>
        /// For debugging purpose
        /// </summary>
        /// <returns>The name of the node</returns>
         public override string ToString() {
            // m_name is set only by Parse, so objects built by the other constructors return null
            // here.
            return m_name;
        }


        /// <summary>
        /// At most one match is removed, the first in depth-first order. It is collected first so
        /// Children is not changed while being enumerated.
        /// </summary>
        internal void RemoveNode(FrameworkElement element) {
            List<XamlObject> ObjToRemove = new List<XamlObject>();

            foreach (XamlObject child in Children) {
                if (child.Visual != null && child.Visual == element) {
                    ObjToRemove.Add(child);
                    break;
                } else {
                    XamlObject found = child.GetNode(element);
                    if (found != null) {
                        child.RemoveNode(element);
                        break;
                    }
                }
            }

            foreach (XamlObject obj in ObjToRemove) {
                m_xmlnode.RemoveChild(obj.m_xmlnode);
                Children.Remove(obj);
            }
        }


        /// <summary>
        /// Depth-first, by reference equality on Visual. This node itself is not tested. A null
        /// element never matches. Returns null when nothing is found.
        /// </summary>
        public XamlObject GetNode(FrameworkElement element) {
            XamlObject objToFind = null;
            foreach (XamlObject child in Children) {
                if ( child.Visual != null && child.Visual == element) {
                    objToFind = child;
                    break;
                }
                else {
                    XamlObject found = child.GetNode(element);
                    if (found != null) {
                        objToFind = found;
                        break;
                    }
                }
            }

            return objToFind;
        }

        private string XamlSerializeValue(object value) {
            if (value is string)
                return (string)value;

            // Invariant culture, so 1.5 becomes "1.5" under any culture. A null value serializes
            // to "".
            return System.Convert.ToString(value, NumberFormatInfo.InvariantInfo);
        }


        /// <summary>
        /// Sets an attribute on the first element child of the Owner.Property element, skipping
        /// text and comments. An existing attribute is overwritten even with null or "", which
        /// become "". A missing one is created only for non-empty values. Nothing happens when
        /// there is no such property element.
        /// </summary>
        internal void ModifyBindingAttribute(string propertyname, string attributename , object value) {
            foreach (XmlNode prop in this.m_xmlnode.ChildNodes) {
                if (prop.Name == m_xmlnode.Name + "." + propertyname) {

                    XmlNode bindingnode = null;
                    for(int i = 0; i < prop.ChildNodes.Count; i ++){
                        if (prop.ChildNodes[i].NodeType == XmlNodeType.Element) {
                            bindingnode = prop.ChildNodes[i];
                            break;

                        }
                    }

                    if (bindingnode != null) {
                        XmlAttribute node = bindingnode.Attributes[attributename];

                        if (node != null) {

                            this.XamlSerializeValue(value);

                            node.Value = this.XamlSerializeValue(value);
                        } else {
                            if (value == null) {

                            } else if (value is string && (string)value == "") {

                            } else {
                                XmlAttribute newAttr = m_xmlnode.OwnerDocument.CreateAttribute(attributename);
                                newAttr.Value = this.XamlSerializeValue(value);
                                bindingnode.Attributes.Append(newAttr);
                            }
                        }
                        break;

                    }

                }
            }
        }

    


    }

    




    /// <summary>
    /// Owns a private XmlDocument, so edits never reach another document. Visual stays null.
    /// </summary>
    public class XamlCopiedObject : XamlObject {

        /// <summary>
        /// Holds the xaml code of the object
        /// </summary>
        string m_xamlcode;

        public XamlCopiedObject(string xaml) {
            m_xamlcode = xaml;
            XmlDocument doc = new XmlDocument();
            string xamlstring = @"<node xmlns:sei=""clr-namespace:SelriVo.Icons;assembly=SelriVo.Icons"" xmlns:x=""http://schemas.microsoft.com/winfx/2006/xaml"" xmlns:ser=""clr-namespace:SelriVo.Runtime;assembly=SelriVo.Runtime"">" + m_xamlcode + "</node>";
            // LoadXml gives the document a root to append to. The same string is then read again,
            // so the root holds the fragment twice, and m_xmlnode is the appended copy.
            doc.LoadXml(xamlstring);

            //Add some namespaces if they don't exist. They are needed to parse the code
            XmlTextReader reader = new XmlTextReader(new StringReader(xamlstring));
            reader.MoveToContent();

            //Create an xml node to manipulate it
            XmlNode child = doc.ReadNode(reader).FirstChild;

            doc.ChildNodes[0].AppendChild(child);

            m_xmlnode = child;
        }

        /// <summary>
        /// Gets the current node xaml code
        /// </summary>
        /// <returns>Xaml</returns>
        public override string GetXaml() {
            // Returns the string given to the constructor, so changes made through ModifyProperty
            // do not show here.
            return m_xamlcode;
        }


    }


}
