/*
 * Writes an object graph to XML by reflection and reads it back, driven by the attribute classes
 * in this namespace. The public Serialize overloads and Clone set up a UTF-8 indented
 * XmlTextWriter and pass the root to the private Serialize engine with its runtime Type as the
 * MemberInfo. Deserialize and Clone pass an XmlTextReader to the private Deserialize engine, which
 * creates the object with its parameterless constructor and fills each tagged member whose element
 * it meets. Known value types go through DeserializePrimitive, and lists, tagged classes and other
 * objects are handled in the engine, with two static events as hooks. Because those events are
 * static members of a generic class, each closed type T keeps its own handlers.
 */
using System;
using System.IO;
using System.Xml;
using System.Drawing;
using System.Collections;
using System.Reflection;
using System.Xml.Schema;
using System.Collections.Generic;
using System.Text;
using System.Globalization;
using System.Linq;

namespace SelriVo.Serialization
{
    /// <summary>
    /// Reflection-based XML engine: an element per tagged member, named after the member; a root
    /// object or list item is named after its type.
    /// </summary>
    public static class XMLSerializer<T> where T : class
    {

        #region Events Definition

        /// <summary>
        /// Passed to DeserializeUnknownObject handlers while the reader sits on the member's
        /// element. Type is the member's declared type, and whatever the handler stores in Value is
        /// assigned to the member.
        /// </summary>
        public class DeserializeUnknownObjectArgs : EventArgs
        {
            public object Value;
            public XmlReader XMLReader { get; set; }
            public Type Type { get; set; }
            public DeserializeUnknownObjectArgs(XmlReader xmlReader, Type type)
            {
                Type = type;
                XMLReader = xmlReader;
            }
        }

        public delegate void DeserializeUnknownObjectDelegate(DeserializeUnknownObjectArgs e);

        /// <summary>
        /// Raised only for members declared as object. With no handler attached, such a member is
        /// assigned null.
        /// </summary>
        public static event DeserializeUnknownObjectDelegate DeserializeUnknownObject;

        /// <summary>
        /// Passed to SerializeUnknownObject handlers with the value and the writer. Nothing else is
        /// written for that value, so any wrapping element is the handler's to write.
        /// </summary>
        public class SerializeUnknownObjectArgs : EventArgs
        {
            public object Value;
            public XmlWriter XMLWriter { get; set; }
            public SerializeUnknownObjectArgs(XmlWriter xmlWriter, object objectToSerialize)
            {
                Value = objectToSerialize;
                XMLWriter = xmlWriter;
            }
        }

        public delegate void SerializeUnknownObjectDelegate(SerializeUnknownObjectArgs e);

        /// <summary>
        /// Raised for a non-null value whose type code is Object when it is not a drawing type,
        /// image, list or tagged class. Without a handler, such a value is left out of the XML.
        /// </summary>
        public static event SerializeUnknownObjectDelegate SerializeUnknownObject;

        #endregion

        #region Public Methods

        /// <summary>
        /// An existing file is overwritten. The writer is flushed and closed in finally, so the
        /// file is released even when serialization throws.
        /// </summary>
        public static void Serialize(T objectToSerialize, string fileName)
        {
            XmlTextWriter xtw = null;
            try
            {
                xtw = new XmlTextWriter(fileName, Encoding.UTF8);
                xtw.Formatting = Formatting.Indented;
                Serialize(objectToSerialize, objectToSerialize.GetType(), xtw);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (xtw != null)
                {
                    xtw.Flush();
                    xtw.Close();
                }
            }
        }

        /// <summary>
        /// Produces the same output as the file overload, written to the caller's stream. Closing
        /// the XmlTextWriter at the end also closes that stream.
        /// </summary>
        public static void Serialize(T objectToSerialize,Stream stream)
        {
            XmlTextWriter xtw = null;
            try
            {
                xtw = new XmlTextWriter(stream, Encoding.UTF8);
                xtw.Formatting = Formatting.Indented;
                Serialize(objectToSerialize, objectToSerialize.GetType(), xtw);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (xtw != null)
                {
                    xtw.Flush();
                    xtw.Close();
                }
            }
        }

        /// <summary>
        /// Passing false makes the engine do the first Read itself, since a fresh reader sits
        /// before the root element. Setting XmlResolver to null keeps external references such as a
        /// DTD from being fetched. T needs a public parameterless constructor, because the engine
        /// creates it with Activator.CreateInstance.
        /// </summary>
        public static T Deserialize(string fileName)
        {
            object objectDeserialized = null;
            XmlTextReader xtr = null;
            try
            {
                xtr = new XmlTextReader(fileName);
                xtr.XmlResolver = null;
                Deserialize(xtr, out objectDeserialized, typeof(T), false);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (xtr != null)
                    xtr.Close();
            }
            return (T)objectDeserialized;
        }

        /// <summary>
        /// Makes a deep copy by writing to a MemoryStream and reading it back, so only tagged
        /// members are carried over and all others take constructor values. Any exception is
        /// swallowed, and whatever the out value holds at that point is returned. That value is
        /// null if the failure came before the engine created the object.
        /// </summary>
        public static T Clone(T objectToClone)
        {
            object objectDeserialized = null;
            MemoryStream stream = null;
            XmlTextWriter writer = null;
            XmlTextReader reader = null;
            try
            {
                stream = new MemoryStream();
                writer = new XmlTextWriter(stream, Encoding.UTF8);
                writer.Formatting = Formatting.Indented;
                Serialize(objectToClone, objectToClone.GetType(), writer);
                // Flushing moves the buffered XML into the stream, and rewinding lets the reader
                // start at the root. Without both steps the reader would see an empty or partial
                // stream.
                writer.Flush();
                stream.Position = 0;

                reader = new XmlTextReader(stream);
                reader.XmlResolver = null;
                Deserialize(reader, out objectDeserialized, typeof(T), false);
            }
            catch
            {
                
            }
            finally
            {
                if (reader!=null)
                    reader.Close();
                if (writer != null)
                    writer.Close();
                if (stream != null)
                    stream.Close();
            }
            return (T)objectDeserialized;
        }

        #endregion

        #region Serialize Engine

        /// <summary>
        /// Writes one value as an element named memberInfo.Name. That is the field or property name
        /// for a member, and the type's name for a root or list item, where a Type is passed. A
        /// null value writes nothing, so on load that member keeps its constructor default. For
        /// example, a tagged int field Len holding 1 becomes &lt;Len&gt;1&lt;/Len&gt;.
        /// </summary>
        private static void Serialize(object objectToSerialize, MemberInfo memberInfo, XmlWriter tw)
        {
            if (objectToSerialize == null)
                return;

            Type objectType = objectToSerialize.GetType();
            // Enums reach the integer cases because Type.GetTypeCode returns their underlying
            // type's code, and ToString writes the enum name, which DeserializePrimitive reads
            // back with Enum.Parse. Type codes with no case here, such as Char or Decimal, write
            // nothing.
            switch (Type.GetTypeCode(objectType))
            {
                case TypeCode.SByte:
                case TypeCode.Byte:
                case TypeCode.Int16:
                case TypeCode.UInt16:
                case TypeCode.Int32:
                case TypeCode.UInt32:
                case TypeCode.Int64:
                case TypeCode.UInt64:
                    tw.WriteElementString(memberInfo.Name, objectToSerialize.ToString());
                    break;

                case TypeCode.String:
                    // The writer escapes markup characters in the text. An empty string becomes an
                    // empty element, which reads back as an empty string.
                    tw.WriteElementString(memberInfo.Name, (String)objectToSerialize);
                    break;

                case TypeCode.Boolean:
                    // True and False are read back by Boolean.Parse.
                    tw.WriteElementString(memberInfo.Name, ((Boolean)objectToSerialize) ? "True" : "False");
                    break;

                // Single, Double and DateTime use the invariant culture, matching the invariant
                // Parse calls in DeserializePrimitive. For example, 2.5 is written as 2.5 even
                // when the current culture is it-IT, where it would otherwise come out as 2,5.
                case TypeCode.Single:
                    tw.WriteElementString(memberInfo.Name, ((Single)objectToSerialize).ToString(CultureInfo.InvariantCulture));
                    break;

                case TypeCode.Double:
                    tw.WriteElementString(memberInfo.Name, ((Double)objectToSerialize).ToString(CultureInfo.InvariantCulture));
                    break;

                case TypeCode.DateTime:
                    tw.WriteElementString(memberInfo.Name, ((DateTime)objectToSerialize).ToString(CultureInfo.InvariantCulture));
                    break;

                case TypeCode.Object:
                    // Drawing structs are packed into one text value. Point and Size become "x,y"
                    // and "w,h", PointF and SizeF use invariant decimals, and Color becomes eight
                    // hex digits in ARGB order, so opaque red is written as FFFF0000.
                    if (objectToSerialize is Point)
                        tw.WriteElementString(memberInfo.Name, String.Format("{0},{1}", ((Point)objectToSerialize).X, ((Point)objectToSerialize).Y));
                    else if (objectToSerialize is PointF)
                        tw.WriteElementString(memberInfo.Name, String.Format("{0},{1}", ((PointF)objectToSerialize).X.ToString(CultureInfo.InvariantCulture), ((PointF)objectToSerialize).Y.ToString(CultureInfo.InvariantCulture)));
                    else if (objectToSerialize is Size)
                        tw.WriteElementString(memberInfo.Name, String.Format("{0},{1}", ((Size)objectToSerialize).Width, ((Size)objectToSerialize).Height));
                    else if (objectToSerialize is SizeF)
                        tw.WriteElementString(memberInfo.Name, String.Format("{0},{1}", ((SizeF)objectToSerialize).Width.ToString(CultureInfo.InvariantCulture), ((SizeF)objectToSerialize).Height.ToString(CultureInfo.InvariantCulture)));
                    else if (objectToSerialize is Color)
                        tw.WriteElementString(memberInfo.Name, String.Format("{0:X2}{1:X2}{2:X2}{3:X2}", ((Color)objectToSerialize).A, ((Color)objectToSerialize).R, ((Color)objectToSerialize).G, ((Color)objectToSerialize).B));
                    else if (objectToSerialize is Font)
                    {
                        // A font becomes an element with three children, FontFamily, Style and
                        // Size, where Style is the FontStyle flags text, for example "Bold,
                        // Italic".
                        Font font = (Font)objectToSerialize;
                        tw.WriteStartElement(memberInfo.Name);
                        tw.WriteElementString("FontFamily", font.FontFamily.Name);
                        tw.WriteElementString("Style", font.Style.ToString());
                        tw.WriteElementString("Size", font.Size.ToString(CultureInfo.InvariantCulture));
                        tw.WriteEndElement();
                    }
                    else if (objectToSerialize is Image)
                    {
                        // Image bytes are saved in the image's own raw format (PNG for an image made
                        // in memory, whose raw format has no encoder) and stored as base64 text.
                        MemoryStream stream = new MemoryStream();
                        ((Image)objectToSerialize).Save(stream, ((Image)objectToSerialize).RawFormat.Equals(System.Drawing.Imaging.ImageFormat.MemoryBmp) ? System.Drawing.Imaging.ImageFormat.Png : ((Image)objectToSerialize).RawFormat);
                        byte[] bytes = stream.ToArray();
                        tw.WriteStartElement(memberInfo.Name);
                        tw.WriteString(Convert.ToBase64String(bytes));
                        tw.WriteEndElement();
                        stream.Close();
                    }
                    else if (objectToSerialize is IList)
                    {
                        // Lists wrap their entries in an element named after the member. With
                        // XMLStringList, each entry is an element named ElementName. Otherwise
                        // each item is passed with its own Type as the member, so its element
                        // carries the item's short type name, which is the key XMLArrayElement
                        // uses when reading it back.
                        tw.WriteStartElement(memberInfo.Name);
                        object[] attributes = memberInfo.GetCustomAttributes(typeof(XMLStringList), true);
                        if (attributes.Length > 0)
                        {
                            foreach (String val in (IList)objectToSerialize)
                            {
                                tw.WriteElementString(((XMLStringList)attributes[0]).ElementName, val);
                            }
                        }
                        else
                        {
                            foreach (Object item in (IList)objectToSerialize)
                            {
                                Serialize(item, item.GetType(), tw);
                            }
                        }
                        tw.WriteEndElement();
                    }
                    else
                    {
                        // Only classes marked XMLSerializableClass are walked. Their public fields
                        // and properties tagged XMLSerialize are written recursively in the order
                        // GetMembers returns them, which the reader does not rely on because it
                        // looks members up by name.
                        if (objectType.GetCustomAttributes(typeof(XMLSerializableClass), true).Length != 0)  // Objetos Serializables
                        {
                            // Nested objects are wrapped in the member name, which the reader looks up.
                            tw.WriteStartElement(memberInfo.Name);
                            foreach (MemberInfo objMemberInfo in objectType.GetMembers())
                            {
                                if (objMemberInfo.MemberType == MemberTypes.Property || objMemberInfo.MemberType == MemberTypes.Field)
                                {
                                    if (objMemberInfo.GetCustomAttributes(typeof(XMLSerialize), true).Length != 0)
                                    {
                                        if (objMemberInfo.MemberType == MemberTypes.Field)
                                            Serialize(((FieldInfo)objMemberInfo).GetValue(objectToSerialize), objMemberInfo, tw);
                                        else
                                            Serialize(((PropertyInfo)objMemberInfo).GetValue(objectToSerialize, null), objMemberInfo, tw);
                                    }
                                }
                            }
                            tw.WriteEndElement();
                        }
                        else if (SerializeUnknownObject != null)
                        {
                            SerializeUnknownObjectArgs e = new SerializeUnknownObjectArgs(tw, objectToSerialize);
                            SerializeUnknownObject(e);
                        }

                    }
                    break;
            }
        }

        #endregion

        #region Deserialize Engine
        /// <summary>
        /// Fills a new instance of typeSchema from the reader. With skipXMLName false, it first
        /// reads once to reach the opening element; list items pass true because the reader is
        /// already on the item's element.
        /// </summary>
        private static void Deserialize(XmlReader tr, out object objectToDeserialize, Type typeSchema, bool skipXMLName)
        {
            objectToDeserialize = Activator.CreateInstance(typeSchema);
            if (!skipXMLName)
                tr.Read();
            String typeName = typeSchema.Name;

            // Only public tagged fields and properties are accepted, keyed by name. Elements with
            // other names are skipped, and members with no element keep the value set by the
            // constructor.
            Dictionary<String, MemberInfo> allowedMembersToDeserialize = new Dictionary<String, MemberInfo>();
            foreach (MemberInfo objMemberInfo in typeSchema.GetMembers())
            {
                if (objMemberInfo.MemberType == MemberTypes.Property || objMemberInfo.MemberType == MemberTypes.Field)
                {
                    if (objMemberInfo.GetCustomAttributes(typeof(XMLSerialize), true).Length != 0)
                    {
                        allowedMembersToDeserialize.Add(objMemberInfo.Name, objMemberInfo);
                    }
                }
            }

            // The loop stops on the closing tag that carries the type name, which is how roots and
            // list items are written. A nested object is read through ReadSubtree, and its closing
            // tag carries the member name instead, so there the loop ends when Read returns false
            // at the end of the subtree.
            while ((tr.NodeType != XmlNodeType.EndElement) || (tr.Name != typeName))
            {
                if (!tr.Read())
                    break;
                if ((tr.NodeType == XmlNodeType.Element) && (allowedMembersToDeserialize.ContainsKey(tr.Name)))
                {
                    MemberInfo objMemberInfo = allowedMembersToDeserialize[tr.Name];
                    Type fieldType;
                    object deserializedValue = null;

                    if (objMemberInfo.MemberType == MemberTypes.Field)
                        fieldType = ((FieldInfo)objMemberInfo).FieldType;
                    else
                        fieldType = ((PropertyInfo)objMemberInfo).PropertyType;

                    // Any exception while reading a member, such as a parse error or a list
                    // element with an undeclared name, is caught below and the member is assigned
                    // null.
                    try
                    {
                        // Es un campo simple?
                        deserializedValue = DeserializePrimitive(tr, fieldType);
                        // DeserializePrimitive returns null for any type it does not handle, which
                        // sends the member on to the list, tagged-class and object branches.
                        if (deserializedValue == null)
                        {
                            // Es una Lista?
                            if (fieldType.GetInterface("IList") != null)
                            {
                                // With XMLArrayElement, each child element's name selects the item
                                // type from ElementsType. An unknown name throws, and the catch
                                // turns that into a null list.
                                object[] attributes = objMemberInfo.GetCustomAttributes(typeof(XMLArrayElement), true);
                                if (attributes.Length > 0)
                                {
                                    XMLArrayElement ae = (XMLArrayElement)attributes[0];

                                    deserializedValue = Activator.CreateInstance(fieldType);

                                    Object elementDeserialized = null;
                                    string endElement = tr.Name;
                                    String lastelement = "";
                                    // An empty element such as <Items /> has no closing tag, so
                                    // without this check the loop would read past it into the
                                    // following members. The list is left empty instead.
                                    bool emptyList = tr.IsEmptyElement;
                                    while (!emptyList && ((tr.NodeType != XmlNodeType.EndElement) || (tr.Name != endElement)))
                                    {
                                        tr.Read();
                                        if (tr.NodeType == XmlNodeType.Element)
                                        {
                                            if (ae.ElementsType.ContainsKey(tr.Name))
                                            {
                                                lastelement = tr.Name;
                                                Type elementType = ae.ElementsType[tr.Name];
                                                elementDeserialized = DeserializePrimitive(tr, elementType);
                                                // Items that are not primitives are read in place
                                                // with skipXMLName true, so the inner loop stops at
                                                // the item's own closing tag, which is named after
                                                // its type.
                                                if (elementDeserialized == null)
                                                    Deserialize(tr, out elementDeserialized, elementType, true);
                                                ((IList)deserializedValue).Add(elementDeserialized);
                                            }
                                            else
                                                throw new ApplicationException("Please insert in XMLArrayElement attribute " + tr.Name + " type");
                                        }
                                        // After each item the reader sits on that item's closing
                                        // tag. A closing tag that is neither this one nor the
                                        // list's own stops the loop instead of reading on into the
                                        // parent.
                                        if ((tr.NodeType == XmlNodeType.EndElement) && tr.Name != endElement && tr.Name != lastelement)
                                            break;
                                    }
                                }
                                else
                                {
                                    // With XMLStringList, only child elements named ElementName
                                    // are read, each as a string, and any other children are
                                    // ignored.
                                    attributes = objMemberInfo.GetCustomAttributes(typeof(XMLStringList), true);
                                    if (attributes.Length > 0)
                                    {
                                        XMLStringList attributereference = (XMLStringList)attributes[0];
                                        deserializedValue = Activator.CreateInstance(fieldType);
                                        string endElement = tr.Name;
                                        bool emptyList = tr.IsEmptyElement;
                                        while (!emptyList && ((tr.NodeType != XmlNodeType.EndElement) || (tr.Name != endElement)))
                                        {
                                            tr.Read();
                                            if (tr.NodeType == XmlNodeType.Element && attributereference.ElementName == tr.Name)
                                                ((IList)deserializedValue).Add(tr.ReadString());
                                        }

                                    }
                                    else
                                        throw new ApplicationException("Please insert XMLArrayElement or XMLStringList to define array");
                                }
                            }
                            else if (fieldType.Equals(typeof(Object)) || fieldType.GetCustomAttributes(typeof(XMLSerializableClass), true).Length != 0)
                            {
                                // Reached for tagged classes and for members declared as object.
                                if (fieldType.GetCustomAttributes(typeof(XMLSerializableClass), true).Length != 0)
                                    Deserialize(tr.ReadSubtree(), out deserializedValue, fieldType, false);
                                else if (DeserializeUnknownObject != null)
                                {
                                    DeserializeUnknownObjectArgs e = new DeserializeUnknownObjectArgs(tr, fieldType);
                                    DeserializeUnknownObject(e);
                                    deserializedValue = e.Value;
                                }
                            }
                        }
                    }
                    catch (Exception)
                    {
                        deserializedValue = null;
                    }

                    // The value, or null when nothing could be read, is written back through the
                    // field or the property setter.
                    if (objMemberInfo.MemberType == MemberTypes.Field)
                        ((FieldInfo)objMemberInfo).SetValue(objectToDeserialize, deserializedValue);
                    else
                        ((PropertyInfo)objMemberInfo).SetValue(objectToDeserialize, deserializedValue, null);
                }
            }
        }

        /// <summary>
        /// Converts the current element's text to fieldType for the types listed and returns null
        /// for all others. ReadString takes the element's text content. Integer parses use the
        /// current culture, while float, double and DateTime use the invariant culture, as the
        /// writer does, and a parse failure throws to the caller's per-member catch.
        /// </summary>
        private static object DeserializePrimitive(XmlReader tr, Type fieldType)
        {
            object deserializedValue = null;
            if (fieldType.IsEnum)
                deserializedValue = Enum.Parse(fieldType, tr.ReadString());
            else if (fieldType.Equals(typeof(string)))
                deserializedValue = tr.ReadString();
            else if (fieldType.Equals(typeof(bool)))
                deserializedValue = Boolean.Parse(tr.ReadString());
            else if (fieldType.Equals(typeof(Int32)))
                deserializedValue = Int32.Parse(tr.ReadString());
            else if (fieldType.Equals(typeof(UInt32)))
                deserializedValue = UInt32.Parse(tr.ReadString());
            else if (fieldType.Equals(typeof(Int16)))
                deserializedValue = Int16.Parse(tr.ReadString());
            else if (fieldType.Equals(typeof(UInt16)))
                deserializedValue = UInt16.Parse(tr.ReadString());
            else if (fieldType.Equals(typeof(Byte)))
                deserializedValue = Byte.Parse(tr.ReadString());
            else if (fieldType.Equals(typeof(SByte)))
                deserializedValue = SByte.Parse(tr.ReadString());
            else if (fieldType.Equals(typeof(Int64)))
                deserializedValue = Int64.Parse(tr.ReadString());
            else if (fieldType.Equals(typeof(UInt64)))
                deserializedValue = UInt64.Parse(tr.ReadString());
            else if (fieldType.Equals(typeof(Single)))
                deserializedValue = Single.Parse(tr.ReadString(), CultureInfo.InvariantCulture);
            else if (fieldType.Equals(typeof(Double)))
                deserializedValue = Double.Parse(tr.ReadString(), CultureInfo.InvariantCulture);
            else if (fieldType.Equals(typeof(DateTime)))
                deserializedValue = DateTime.Parse(tr.ReadString(), CultureInfo.InvariantCulture);
            else if (fieldType.Equals(typeof(Point)))
            {
                // The text is split on the comma, so "10,20" gives Point(10, 20).
                string[] pointArray = tr.ReadString().Split(new char[] { ',' });
                deserializedValue = new Point(Int32.Parse(pointArray[0]), Int32.Parse(pointArray[1]));
            }
            else if (fieldType.Equals(typeof(PointF)))
            {
                string[] pointFArray = tr.ReadString().Split(new char[] { ',' });
                deserializedValue = new PointF(Single.Parse(pointFArray[0], CultureInfo.InvariantCulture), Single.Parse(pointFArray[1], CultureInfo.InvariantCulture));
            }
            else if (fieldType.Equals(typeof(Size)))
            {
                string[] pointArray = tr.ReadString().Split(new char[] { ',' });
                deserializedValue = new Size(Int32.Parse(pointArray[0]), Int32.Parse(pointArray[1]));
            }
            else if (fieldType.Equals(typeof(SizeF)))
            {
                string[] pointFArray = tr.ReadString().Split(new char[] { ',' });
                deserializedValue = new SizeF(Single.Parse(pointFArray[0], CultureInfo.InvariantCulture), Single.Parse(pointFArray[1], CultureInfo.InvariantCulture));
            }
            else if (fieldType.Equals(typeof(Color)))
            {
                // Two hex digits per channel in A, R, G, B order, so FFFF0000 gives FromArgb(255,
                // 255, 0, 0).
                string color = tr.ReadString();
                deserializedValue = Color.FromArgb(
                    Convert.ToInt32(color.Substring(0, 2), 16),
                    Convert.ToInt32(color.Substring(2, 2), 16),
                    Convert.ToInt32(color.Substring(4, 2), 16),
                    Convert.ToInt32(color.Substring(6, 2), 16));
            }
            else if (fieldType.Equals(typeof(Font)))
            {
                // The three children may come in any order. Whitespace and other nodes between
                // them step i back, so the loop runs until three recognized child names have been
                // seen.
                string style = "Bold";
                string fontFamily = "Arial";
                float fontSize = 9f;
                for (int i = 0; i < 3; i++)
                {
                    tr.Read();
                    if (tr.Name == "Style")
                        style = tr.ReadString();
                    else if (tr.Name == "Size")
                        fontSize = Single.Parse(tr.ReadString(), CultureInfo.InvariantCulture);
                    else if (tr.Name == "FontFamily")
                        fontFamily = tr.ReadString();
                    else
                        i--;
                }
                // The flags text is split on commas, and each part is trimmed and lowered, so
                // "Bold, Italic" yields Bold | Italic. "regular" adds nothing, since
                // FontStyle.Regular is zero, which is also the starting value.
                FontStyle fontstyle = FontStyle.Regular;
                string[] styletoken = style.Split(new char[] { ',' });
                for (int i = 0; i < styletoken.Length; i++)
                {
                    if (styletoken[i].Trim().ToLower() == "bold")
                        fontstyle |= FontStyle.Bold;
                    if (styletoken[i].Trim().ToLower() == "italic")
                        fontstyle |= FontStyle.Italic;
                    if (styletoken[i].Trim().ToLower() == "regular")
                        fontstyle |= FontStyle.Regular;
                    if (styletoken[i].Trim().ToLower() == "strikeout")
                        fontstyle |= FontStyle.Strikeout;
                    if (styletoken[i].Trim().ToLower() == "underline")
                        fontstyle |= FontStyle.Underline;
                }
                deserializedValue = new Font(fontFamily, (fontSize), fontstyle);
            }
            else if (fieldType.Equals(typeof(Image)))
            {
                MemoryStream stream = new MemoryStream();

                string v = tr.ReadString();
                // The text is the base64 form of the image bytes written by the serializer.
                byte[] bytes = Convert.FromBase64String(v);

                // The stream is written and rewound before the image is read from it, and the
                // image is copied so the stream can be closed.
                stream.Write(bytes, 0, bytes.Length);
                stream.Position = 0;
                using (Image image = Image.FromStream(stream))
                    deserializedValue = new Bitmap(image);
                stream.Close();
            }
            return deserializedValue;
        }
        #endregion
    }
}
