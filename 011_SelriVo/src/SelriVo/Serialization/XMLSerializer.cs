/*
 * Converts objects to indented UTF-8 XML and back through reflection, and clones them by a round
 * trip through memory. The public Serialize, Deserialize and Clone methods open an XmlTextWriter
 * or XmlTextReader and hand it to the private recursive helpers. Writing walks members marked
 * XMLSerialize on classes marked XMLSerializableClass and writes each value as an element named
 * after the member, handling strings, numbers, enums, dates, drawing types, fonts, images and
 * lists inline. Reading creates a new instance and fills members by matching element names. Types
 * neither side handles go to the static unknown-object events.
 */
#region using_directives

using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using System.IO;
using System.Reflection;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;
using System.Globalization;

#endregion

namespace SelriVo.Serialization
{
    /// <summary>
    /// Static fields of a generic class exist once per closed type, so a handler added on
    /// XMLSerializer&lt;A&gt; does not fire for XMLSerializer&lt;B&gt;.
    /// </summary>
    public static class XMLSerializer<T> where T : class
    {
        public delegate void DeserializeUnknownObjectDelegate(DeserializeUnknownObjectArgs e);
        public delegate void SerializeUnknownObjectDelegate(SerializeUnknownObjectArgs e);

        /// <summary>
        /// Stays null until a handler is added; the null checks in the helpers then skip the event.
        /// </summary>
        private static DeserializeUnknownObjectDelegate deserializeUnknownObject;
        /// <summary>
        /// Event when XMLSerializer want to deserializa object wich have not XMLSerializableClass defined in your project
        /// </summary>
        public static event DeserializeUnknownObjectDelegate DeserializeUnknownObject
        {
            add
            {
                deserializeUnknownObject += value;
            }
            remove
            {
                deserializeUnknownObject -= value;
            }
        }

        private static SerializeUnknownObjectDelegate serializeUnknownObject;
        /// <summary>
        /// Event when XMLSerializer want to serialize object wich have not XMLSerializableClass defined in your project
        /// </summary>
        public static event SerializeUnknownObjectDelegate SerializeUnknownObject
        {
            add
            {
                serializeUnknownObject += value;
            }
            remove
            {
                serializeUnknownObject -= value;
            }
        }

        /// <summary>
        /// Serialize object to disk
        /// </summary>
        /// <param name="objectToSerialize">Object of type T to serialize</param>
        /// <param name="fileName">Disk file to write</param>
        public static void Serialize(T objectToSerialize, string fileName)
        {
            XmlTextWriter tw = null;
            try
            {   //Open file and start writing
                // WriteStartDocument is not called, so the output has no XML declaration and
                // begins directly with the root element.
                tw = new XmlTextWriter(fileName, Encoding.UTF8);
                tw.Formatting = Formatting.Indented;
                // The runtime type is passed as the MemberInfo, so the root element is named after
                // the object's own type. Deserialize stops at the end tag matching the root
                // element.
                Serialize(objectToSerialize, objectToSerialize.GetType(), tw);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                // Runs on failure too, so an exception midway leaves the partly written XML in the
                // file.
                if (tw != null)
                {   //flush and close writer
                    tw.Flush();
                    tw.Close();
                }
            }
        }

        /// <summary>
        /// Serialize object to stream
        /// </summary>
        /// <param name="objectToSerialize">Object of type T to serialize</param>
        /// <param name="stream">Stream where save</param>
        public static void Serialize(T objectToSerialize, Stream stream)
        {
            XmlTextWriter tw = null;
            try
            {   //Open stream and start writing
                // Writing begins at the stream's current position.
                tw = new XmlTextWriter(stream, Encoding.UTF8);
                tw.Formatting = Formatting.Indented;
                Serialize(objectToSerialize, objectToSerialize.GetType(), tw);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (tw != null)
                {   //flush and close writer
                    tw.Flush();
                    // Closing an XmlTextWriter also closes its underlying stream, so the caller's
                    // stream is closed when this returns.
                    tw.Close();
                }
            }
        }

        /// <summary>
        /// Deserialize strong typed object of type T from disk file
        /// </summary>
        /// <param name="fileName">Path to read</param>
        /// <returns>Return object of type T on disk file</returns>
        public static T Deserialize(string fileName)
        {
            object tmp = null;
            XmlTextReader tr = null;
            try
            {   //open file to read
                tr = new XmlTextReader(fileName);
                // With no resolver, external DTDs and entities named in the file are not fetched.
                tr.XmlResolver = null;
                // typeof(T), not the root element's name, decides what is built, so T needs a
                // public parameterless constructor and attributed members that exist only on a
                // derived type written to the file are skipped.
                Deserialize(tr, out tmp, typeof(T), false);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (tr != null)
                    tr.Close();
            }
            return (T)tmp;
        }

        /// <summary>
        /// Clone strong typed object T that implement XMLSerializableClass attribute
        /// </summary>
        /// <param name="objectToClone">Object to clone</param>
        /// <returns>Strong typed cloned object</returns>
        public static T Clone(T objectToClone)
        {
            object tmp = null;
            MemoryStream ms = null;
            XmlTextWriter tw = null;
            XmlTextReader tr = null;
            try
            {   //create memory buffer
                ms = new MemoryStream();
                //Open stream and start writing
                tw = new XmlTextWriter(ms, Encoding.UTF8);
                tw.Formatting = Formatting.Indented;
                Serialize(objectToClone, objectToClone.GetType(), tw);
                // The writer buffers its output; without this flush the reader would see an
                // incomplete buffer.
                tw.Flush();
                ms.Position = 0;
                //open stream to read
                tr = new XmlTextReader(ms);
                // Rebuilding with typeof(T) means a derived object comes back as a plain T holding
                // only T's attributed members.
                Deserialize(tr, out tmp, typeof(T), false);
            }
            catch { }
            finally
            {
                if (tr != null)
                    tr.Close();
                if (tw != null)
                    tw.Close();
                if (ms != null)
                    ms.Close();
            }
            // Exceptions are swallowed above: tmp is null if the failure came before Deserialize
            // created the instance, for example with a null objectToClone; after that the out
            // variable already holds the instance, so a partly filled copy is returned.
            return (T)tmp;
        }

        #region Serialize helpers

        /// <summary>
        /// Serialize object to xml stream
        /// </summary>
        /// <param name="objectToSerialize">Object to serialize</param>
        /// <param name="tw">Xml writer stream</param>
        private static void Serialize(object objectToSerialize, MemberInfo memberInfo, XmlWriter tw)
        {
            // A null value writes no element, so on reading the member keeps whatever the
            // constructor set.
            if (objectToSerialize == null)
                return;

            Type typeToSerialize = objectToSerialize.GetType(); //Get type of object to Serialize 

            // Enums report their underlying integer type code and so take the integer case, where
            // ToString writes the member name, such as Red, which Enum.Parse reads back. Codes not
            // listed here, such as Char or Decimal, fall out of the switch and write nothing.
            switch (Type.GetTypeCode(typeToSerialize))
            {
                case TypeCode.String:
                    tw.WriteElementString(memberInfo.Name, (string)objectToSerialize);
                    return;
                case TypeCode.Boolean:
                    // bool.Parse on reading accepts these two spellings.
                    tw.WriteElementString(memberInfo.Name, (bool)objectToSerialize ? "True" : "False");
                    return;
                case TypeCode.Int32:
                case TypeCode.UInt32:
                case TypeCode.Int16:
                case TypeCode.UInt16:
                case TypeCode.Byte:
                case TypeCode.SByte:
                case TypeCode.Int64:
                case TypeCode.UInt64:
                    tw.WriteElementString(memberInfo.Name, objectToSerialize.ToString());
                    return;
                case TypeCode.Single:
                    // The invariant culture keeps '.' as the decimal separator, matching the
                    // invariant parse on reading.
                    tw.WriteElementString(memberInfo.Name, ((float)objectToSerialize).ToString(CultureInfo.InvariantCulture));
                    return;
                case TypeCode.Double:
                    tw.WriteElementString(memberInfo.Name, ((double)objectToSerialize).ToString(CultureInfo.InvariantCulture));
                    return;
                case TypeCode.DateTime:
                    // The invariant general pattern is MM/dd/yyyy HH:mm:ss, so fractions of a
                    // second are not written and not read back.
                    tw.WriteElementString(memberInfo.Name, ((DateTime)objectToSerialize).ToString(CultureInfo.InvariantCulture));
                    return;
                case TypeCode.Object:
                    if (objectToSerialize is System.Drawing.Point)
                    {
                        // Written as X,Y: Point(10,-5) becomes 10,-5, which reading splits on the
                        // comma.
                        tw.WriteElementString(memberInfo.Name, string.Format("{0},{1}", ((System.Drawing.Point)objectToSerialize).X, ((System.Drawing.Point)objectToSerialize).Y));
                        return;
                    }
                    if (objectToSerialize is System.Drawing.PointF)
                    {
                        // Invariant formatting keeps commas out of the numbers, so the comma only
                        // separates the two parts, as in 1.5,2.25.
                        tw.WriteElementString(memberInfo.Name, string.Format("{0},{1}", ((System.Drawing.PointF)objectToSerialize).X.ToString(CultureInfo.InvariantCulture), ((System.Drawing.PointF)objectToSerialize).Y.ToString(CultureInfo.InvariantCulture)));
                        return;
                    }
                    if (objectToSerialize is System.Drawing.Size)
                    {
                        tw.WriteElementString(memberInfo.Name, string.Format("{0},{1}", ((System.Drawing.Size)objectToSerialize).Width, ((System.Drawing.Size)objectToSerialize).Height));
                        return;
                    }
                    if (objectToSerialize is System.Drawing.SizeF)
                    {
                        tw.WriteElementString(memberInfo.Name, string.Format("{0},{1}", ((System.Drawing.SizeF)objectToSerialize).Width.ToString(CultureInfo.InvariantCulture), ((System.Drawing.SizeF)objectToSerialize).Height.ToString(CultureInfo.InvariantCulture)));
                        return;
                    }
                    if (objectToSerialize is System.Drawing.Color)
                    {
                        // Eight hex digits in AARRGGBB order: A=255, R=0, G=128, B=255 gives
                        // FF0080FF, which reading slices two digits at a time in the same order.
                        tw.WriteElementString(memberInfo.Name, string.Format("{0:X2}{1:X2}{2:X2}{3:X2}", ((System.Drawing.Color)objectToSerialize).A, ((System.Drawing.Color)objectToSerialize).R, ((System.Drawing.Color)objectToSerialize).G, ((System.Drawing.Color)objectToSerialize).B));
                        return;
                    }
                    if (objectToSerialize is Font)
                    {
                        Font f = (Font)objectToSerialize;
                        // Style.ToString lists combined flags as Bold, Italic; reading splits that
                        // on commas.
                        tw.WriteStartElement(memberInfo.Name);
                        tw.WriteElementString("FontFamily", f.FontFamily.Name);
                        tw.WriteElementString("Style", f.Style.ToString());
                        tw.WriteElementString("Size", f.Size.ToString(CultureInfo.InvariantCulture));
                        tw.WriteEndElement();
                        return;
                    }
                    if (objectToSerialize is System.Drawing.Image)
                    {
                        MemoryStream ms = new MemoryStream();
                        ((System.Drawing.Image)objectToSerialize).Save(ms, ((System.Drawing.Image)objectToSerialize).RawFormat.Equals(ImageFormat.MemoryBmp) ? ImageFormat.Png : ((System.Drawing.Image)objectToSerialize).RawFormat);
                        byte[] buffer = ms.ToArray();
                        tw.WriteStartElement(memberInfo.Name);
                        // The encoded image bytes become the element's text as Base64.
                        tw.WriteString(System.Convert.ToBase64String(buffer));
                        tw.WriteEndElement();
                        ms.Close();
                        return;
                    }
                    if (objectToSerialize is System.Collections.IList)
                    {
                        tw.WriteStartElement(memberInfo.Name);
                        // The attribute is looked up on the member; at the top level memberInfo is
                        // the list's own type, so its class attributes are checked instead.
                        object[] attributes = memberInfo.GetCustomAttributes(typeof(XMLStringList), true); //Decode attributes to obtain type
                        if (attributes.Length > 0)
                        {
                            // Each item is cast to string, so a non-string item throws
                            // InvalidCastException.
                            foreach (string stringValue in (System.Collections.IList)objectToSerialize)
                                tw.WriteElementString(((XMLStringList)attributes[0]).ElementName, stringValue);
                        }
                        else
                        {
                            foreach (object o in (System.Collections.IList)objectToSerialize)
                                Serialize(o, o.GetType(), tw);
                        }
                        tw.WriteEndElement(); /////////End Array element
                        return;
                    }
                    //implementation of XMLSerializableClass object
                    object[] att = typeToSerialize.GetCustomAttributes(typeof(XMLSerializableClass), true);
                    if (att.Length > 0)
                    {   //start of Object serialization
                        // The element takes the member name; at the top level and for list items
                        // that is the type name.
                        tw.WriteStartElement(memberInfo.Name);
                        // GetMembers returns public members in no set order; reading matches by
                        // element name, so the order does not matter.
                        foreach (MemberInfo minfo in typeToSerialize.GetMembers())
                        {   //get all members to serialize
                            if ((minfo.MemberType == MemberTypes.Property || minfo.MemberType == MemberTypes.Field))
                            {   //Checko if the memeber of type have XMLSerialize attribute
                                // Each marked member recurses with its own MemberInfo, so its
                                // element takes the member's name.
                                if (minfo.GetCustomAttributes(typeof(XMLSerialize), true).Length > 0)
                                {
                                    if (minfo.MemberType == MemberTypes.Field)
                                        Serialize(((FieldInfo)minfo).GetValue(objectToSerialize), minfo, tw);
                                    else
                                        Serialize(((PropertyInfo)minfo).GetValue(objectToSerialize, null), minfo, tw);
                                }
                            }
                        }
                        tw.WriteEndElement(); /////////EndObjectSerialization
                        return;
                    }
                    //if nothing of this happens signal unhandled condition use the SerializeUnknownObject event
                    if (serializeUnknownObject != null)
                    {
                        // The handler gets the writer positioned inside the parent element and
                        // must write the member's element itself.
                        SerializeUnknownObjectArgs arg = new SerializeUnknownObjectArgs(tw, objectToSerialize);
                        serializeUnknownObject(arg);
                    }
                    return;
            }
        }

        #endregion

        #region Deserialize helpers

        /// <summary>
        /// Passed to DeserializeUnknownObject with the reader on the member's start element and the
        /// member's declared type.
        /// </summary>
        public class DeserializeUnknownObjectArgs : EventArgs
        {
            public XmlReader XMLReader { get; set; }
            public Type Type { get; set; }
            /// <summary>
            /// Set by the handler; the member is assigned whatever it holds, or null if the handler
            /// leaves it unset.
            /// </summary>
            public object Value;

            public DeserializeUnknownObjectArgs(XmlReader xmlReader, Type type)
            {
                Type = type;
                XMLReader = xmlReader;
            }
        }

        /// <summary>
        /// Passed to SerializeUnknownObject with the writer and the value that no built-in case
        /// handled.
        /// </summary>
        public class SerializeUnknownObjectArgs : EventArgs
        {
            public XmlWriter XMLWriter { get; set; }
            public object Value;

            public SerializeUnknownObjectArgs(XmlWriter xmlWriter, object objectToSerialize)
            {
                Value = objectToSerialize;
                XMLWriter = xmlWriter;
            }
        }

        /// <summary>
        /// Decode xml stream to object of type T
        /// </summary>
        /// <param name="tr">Xml reader stream</param>
        /// <param name="objectToDeserialize">public object to deserialize</param>
        /// <param name="type">Type to deserialize may be differet by objectToDesialize become of inheritance</param>
        private static void Deserialize(XmlReader tr, out object objectToDeserialize, Type typeSchema, bool skipXMLName)
        {
            // Needs a public parameterless constructor; members with no matching element keep the
            // values the constructor set.
            objectToDeserialize = Activator.CreateInstance(typeSchema); //create a object of type T 
            // List items pass true because the reader already sits on the item element; otherwise
            // one Read moves to the first node, which for a fresh subtree reader or a file without
            // declaration is the element itself.
            if (!skipXMLName)
                tr.Read();
            // Reading stops at the end tag matching the element it started on (the type's name if
            // it did not start on an element, e.g. on an XML declaration).
            string endName = tr.NodeType == XmlNodeType.Element ? tr.Name : typeSchema.Name;

            //fill of XMlSerialize attribuited members
            Dictionary<string, MemberInfo> xmlSerializeAttribuitedMembers = new Dictionary<string, MemberInfo>();
            // Collects marked public fields and properties by name so each child element can be
            // matched in one lookup.
            foreach (MemberInfo minfo in typeSchema.GetMembers())  //extract reflections members
            {
                if ((minfo.MemberType == MemberTypes.Property || minfo.MemberType == MemberTypes.Field))
                {
                    if (minfo.GetCustomAttributes(typeof(XMLSerialize), true).Length > 0)
                    {
                        // Two marked members with the same name make Add throw ArgumentException.
                        xmlSerializeAttribuitedMembers.Add(minfo.Name, minfo);
                    }
                }
            }

            while (tr.NodeType != XmlNodeType.EndElement || (tr.Name != endName))
            {   //read the entire object
                tr.Read();
                // Elements whose name matches no marked member are not handled; the loop keeps
                // reading through their content node by node.
                if (tr.NodeType == XmlNodeType.Element && xmlSerializeAttribuitedMembers.ContainsKey(tr.Name))  //cerca se elemento esiste
                {
                    MemberInfo minfo = xmlSerializeAttribuitedMembers[tr.Name]; //Cerca nome esistente nel dictionary xmlSerializeAttribuitedMembers
                    object value = null;    //valore da impostare
                    Type fieldType;
                    if (minfo.MemberType == MemberTypes.Field)  //determina il tipo di campo
                        fieldType = ((FieldInfo)minfo).FieldType;
                    else
                        fieldType = ((PropertyInfo)minfo).PropertyType;
                    try
                    {   //read of primitive type
                        // Returns null for any type it does not handle; handled types consume the
                        // element's text, and a string never comes back null, since an empty
                        // element yields an empty string.
                        value = DeserializePrimitive(tr, fieldType);
                        if (value == null)
                        {   //try to read if is type ArrayList or object
                            // Matches the non-generic System.Collections.IList, which List<T> and
                            // ArrayList implement.
                            if (fieldType.GetInterface("IList") != null)  
                            {   //try to find a XMLArrayElement because the array type definition
                                object[] att = minfo.GetCustomAttributes(typeof(XMLArrayElement), true);
                                if (att.Length > 0)
                                {   //if XMLArrayElement finded you have a strong typed Array
                                    XMLArrayElement xmlArrayElement = (XMLArrayElement)att[0]; //descorre il primo
                                    // The list type needs a parameterless constructor; a new list
                                    // replaces any the constructor made.
                                    value = Activator.CreateInstance(fieldType);    //Create the istance of IList derived type
                                    object tmpObject = null;
                                    string rootELement = tr.Name;
                                    string lastElement = "";
                                    // An empty element such as <Items /> has no separate end tag,
                                    // so the loop is skipped and the list stays empty.
                                    bool emptyList = tr.IsEmptyElement;
                                    while (!emptyList && (tr.NodeType != XmlNodeType.EndElement || (tr.Name != rootELement)))
                                    {   //read the entire Array element
                                        tr.Read();
                                        if (tr.NodeType == XmlNodeType.Element)
                                        {
                                            // Keys are short type names, the names list items were
                                            // written under.
                                            if (xmlArrayElement.ElementsType.ContainsKey(tr.Name))  //try to find type
                                            {
                                                lastElement = tr.Name;
                                                Type typeToDeserialize = xmlArrayElement.ElementsType[tr.Name];
                                                tmpObject = DeserializePrimitive(tr, typeToDeserialize);
                                                if (tmpObject == null)
                                                    Deserialize(tr, out tmpObject, typeToDeserialize, true);
                                                ((System.Collections.IList)value).Add(tmpObject);
                                            }
                                            else
                                            {
                                                // The throw is caught below, so the whole member
                                                // ends up null.
                                                throw new ApplicationException("Please insert in XMLArrayElement attribute " + tr.Name + " type");
                                            }
                                        }
                                        // Stops early on an end tag that belongs neither to the
                                        // list element nor to the last item read.
                                        if (tr.NodeType == XmlNodeType.EndElement && tr.Name != rootELement && tr.Name != lastElement)
                                            break;
                                    }
                                }
                                else
                                {   //if Array without XMLArrayElement try to find XMLStringList elements
                                    att = minfo.GetCustomAttributes(typeof(XMLStringList), true);
                                    if (att.Length > 0)
                                    {
                                        XMLStringList xmlStringList = (XMLStringList)att[0]; //descorre il primo
                                        value = Activator.CreateInstance(fieldType);    //Create the istance of IList derived type
                                        string rootELement = tr.Name;
                                        //read entire Array element
                                        bool emptyList = tr.IsEmptyElement;
                                        // Children whose name differs from ElementName are
                                        // skipped; each matching one adds its text.
                                        while (!emptyList && (tr.NodeType != XmlNodeType.EndElement || (tr.Name != rootELement)))
                                        {   //read the entire Array element
                                            tr.Read();
                                            //checks XMLStringList element name
                                            if (tr.NodeType == XmlNodeType.Element && xmlStringList.ElementName == tr.Name)
                                                ((System.Collections.IList)value).Add(tr.ReadString());
                                        }
                                    }
                                    else
                                        throw new ApplicationException("Please insert XMLArrayElement or XMLStringList to define array");
                                }
                            }
                            else
                            {   //try to find XMlSerializableClass attribute to define a object
                                // The attribute is checked on the declared member type, so a
                                // derived object written here comes back as the declared type.
                                object[] att = fieldType.GetCustomAttributes(typeof(XMLSerializableClass), true);
                                // An empty element has no end tag for the nested loop to stop on,
                                // so a default instance is made directly.
                                if (att.Length > 0 && tr.IsEmptyElement)
                                    value = Activator.CreateInstance(fieldType);
                                else if (att.Length > 0)
                                    Deserialize(tr.ReadSubtree(), out value, fieldType, false);
                                else if (deserializeUnknownObject != null)
                                {
                                    DeserializeUnknownObjectArgs arg = new DeserializeUnknownObjectArgs(tr, fieldType);
                                    deserializeUnknownObject(arg);
                                    // Without a handler, value stays null and the member is set to
                                    // null.
                                    value = arg.Value;
                                }
                            }
                        }
                    }
                    catch (Exception)
                    {
                        // Any parse or construction error, including the list errors thrown above,
                        // sets the member to null.
                        value = null;
                    }

                    // Runs for every matched element, so a null result overwrites what the
                    // constructor set.
                    if (minfo.MemberType == MemberTypes.Field)
                        ((FieldInfo)minfo).SetValue(objectToDeserialize, value);
                    else
                        ((PropertyInfo)minfo).SetValue(objectToDeserialize, value, null);
                }
            }
        }


        /// <summary>
        /// Deserialize helper private function to read premitive fields
        /// </summary>
        /// <param name="tr">Xml Stream</param>
        /// <param name="fieldType">Type to deserialize</param>
        /// <returns>Objects to return</returns>
        private static object DeserializePrimitive(XmlReader tr, Type fieldType)
        {
            // Null is the signal that this type is not handled here, letting the caller try lists
            // and classes.
            object value = null;

            if (fieldType.IsEnum)
            {
                // Accepts the name ToString wrote, including comma-separated flag names; an
                // unknown name throws.
                value = Enum.Parse(fieldType, tr.ReadString());   //decode value
            }
            else if (fieldType.Equals(typeof(string)))
            {
                value = tr.ReadString();   //decode value
            }
            else if (fieldType.Equals(typeof(bool)))
            {
                // bool.Parse ignores case, so True and true both read.
                value = bool.Parse(tr.ReadString());    //decode value
            }
            else if (fieldType.Equals(typeof(int)))
            {
                value = int.Parse(tr.ReadString());    //decode value
            }
            else if (fieldType.Equals(typeof(uint)))
            {
                value = uint.Parse(tr.ReadString());    //decode value
            }
            else if (fieldType.Equals(typeof(short)))
            {
                value = short.Parse(tr.ReadString());    //decode value
            }
            else if (fieldType.Equals(typeof(ushort)))
            {
                value = ushort.Parse(tr.ReadString());    //decode value
            }
            else if (fieldType.Equals(typeof(byte)))
            {
                value = byte.Parse(tr.ReadString());    //decode value
            }
            else if (fieldType.Equals(typeof(sbyte)))
            {
                value = sbyte.Parse(tr.ReadString());    //decode value
            }
            else if (fieldType.Equals(typeof(long)))
            {
                value = long.Parse(tr.ReadString());    //decode value
            }
            else if (fieldType.Equals(typeof(ulong)))
            {
                value = ulong.Parse(tr.ReadString());    //decode value
            }
            else if (fieldType.Equals(typeof(float)))
            {
                value = float.Parse(tr.ReadString(), CultureInfo.InvariantCulture);  //decode value
            }
            else if (fieldType.Equals(typeof(double)))
            {
                value = double.Parse(tr.ReadString(), CultureInfo.InvariantCulture);  //decode value
            }
            else if (fieldType.Equals(typeof(DateTime)))
            {
                // The invariant parse matches the invariant pattern used when writing.
                value = DateTime.Parse(tr.ReadString(), CultureInfo.InvariantCulture);  //decode value
            }
            else if (fieldType.Equals(typeof(System.Drawing.Point)))
            {
                // For 10,-5 the split gives 10 and -5.
                string[] v = tr.ReadString().Split(',');
                value = new System.Drawing.Point(int.Parse(v[0]), int.Parse(v[1]));
            }
            else if (fieldType.Equals(typeof(System.Drawing.PointF)))
            {
                string[] v = tr.ReadString().Split(',');
                value = new System.Drawing.PointF(float.Parse(v[0], CultureInfo.InvariantCulture), float.Parse(v[1], CultureInfo.InvariantCulture));
            }
            else if (fieldType.Equals(typeof(System.Drawing.Size)))
            {
                string[] v = tr.ReadString().Split(',');
                value = new System.Drawing.Size(int.Parse(v[0]), int.Parse(v[1]));
            }
            else if (fieldType.Equals(typeof(System.Drawing.SizeF)))
            {
                string[] v = tr.ReadString().Split(',');
                value = new System.Drawing.SizeF(float.Parse(v[0], CultureInfo.InvariantCulture), float.Parse(v[1], CultureInfo.InvariantCulture));
            }
            else if (fieldType.Equals(typeof(System.Drawing.Color)))
            {
                string txt = tr.ReadString();
                // Needs at least eight hex digits: FF0080FF gives A 255, R 0, G 128, B 255.
                value = System.Drawing.Color.FromArgb(System.Convert.ToInt32(txt.Substring(0, 2), 16),
                                                        System.Convert.ToInt32(txt.Substring(2, 2), 16),
                                                        System.Convert.ToInt32(txt.Substring(4, 2), 16),
                                                        System.Convert.ToInt32(txt.Substring(6, 2), 16));
            }
            else if (fieldType.Equals(typeof(Font)))
            {
                // Starting values, each replaced when its child element is read.
                string fStyle = "Bold";
                string fFamily = "Arial";
                float fSize = 9f;
                int i = 0;
                // Only nodes named Style, Size or FontFamily count; whitespace and other nodes
                // undo their increment, so the loop ends after three named nodes.
                while (i < 3)
                {   //legge dati elementi se esistono
                    tr.Read();
                    i++;
                    if (tr.Name == "Style")
                        fStyle = tr.ReadString();
                    else if (tr.Name == "Size")
                        fSize = float.Parse(tr.ReadString(), CultureInfo.InvariantCulture);
                    else if (tr.Name == "FontFamily")
                        fFamily = tr.ReadString();
                    else
                        i--;
                }
                FontStyle fntStyle = FontStyle.Regular;
                // Bold, Italic splits into Bold and Italic, which trimmed and lower-cased add both
                // flags; unrecognised words add nothing.
                string[] styles = fStyle.Split(',');
                for (int j = 0; j < styles.Length; j++)
                {
                    if (styles[j].Trim().ToLower() == "bold")
                    {
                        fntStyle |= FontStyle.Bold;
                        continue;
                    }
                    if (styles[j].Trim().ToLower() == "italic")
                    {
                        fntStyle |= FontStyle.Italic;
                        continue;
                    }
                    if (styles[j].Trim().ToLower() == "regular")
                    {
                        // Regular is zero, so it adds no flag.
                        fntStyle = fntStyle;
                        continue;
                    }
                    if (styles[j].Trim().ToLower() == "strikeout")
                    {
                        fntStyle |= FontStyle.Strikeout;
                        continue;
                    }
                    if (styles[j].Trim().ToLower() == "underline")
                    {
                        fntStyle |= FontStyle.Underline;
                        continue;
                    }
                }
                // Built from the values read, or the starting values where a child was not seen.
                value = new Font(fFamily, fSize, fntStyle);
            }
            else if (fieldType.Equals(typeof(System.Drawing.Image)))
            {
                // Reverses the Base64 written for images.
                MemoryStream ms = new MemoryStream();
                // The buffer is rewound after writing, and the image is copied so the stream can
                // be closed.
                byte[] buffer = System.Convert.FromBase64String(tr.ReadString());
                ms.Write(buffer, 0, buffer.Length);
                ms.Position = 0;
                using (System.Drawing.Image img = Bitmap.FromStream(ms))
                    value = new Bitmap(img);
                ms.Close();
            }
            return value;
        }

        #endregion
    }

}
