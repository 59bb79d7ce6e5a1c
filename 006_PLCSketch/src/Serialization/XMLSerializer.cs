/*
 * Writes an object graph to XML and reads it back by reflection, with attributes choosing what is
 * stored: classes marked XMLSerializableClass become elements, and their public fields and
 * properties marked XMLSerialize become child elements named after the member. Serialize walks an
 * object from its runtime type, writing primitives, drawing types, images and lists as text or
 * nested elements. Deserialize creates a new instance of the declared type and fills members by
 * matching element names, with DeserializePrimitive parsing the leaf values. List members need
 * XMLArrayElement or XMLStringList to be read back, and objects neither side handles go to the
 * static SerializeUnknownObject and DeserializeUnknownObject events.
 */
namespace PLCSketch.Serialization
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Drawing.Imaging;
    using System.Globalization;
    using System.IO;
    using System.Reflection;
    using System.Resources;
    using System.Xml;
    using System.Xml.Serialization;
    using System.Windows.Forms;

    /// <summary>
    /// T is the type read back from the root element; the static events belong to each closed type,
    /// so a handler added for XMLSerializer&lt;A&gt; is not raised for XMLSerializer&lt;B&gt;.
    /// </summary>
    public static class XMLSerializer<T> where T : class
    {
        #region Public Events

        /// <summary>
        /// Raised for an object of class type that none of the writer's cases handle; the args
        /// carry the writer and the object but no member name, so the handler chooses the element
        /// name itself.
        /// </summary>
        public delegate void SerializeUnknownObjectDelegate(SerializeUnknownObjectArgs e);
        public static event SerializeUnknownObjectDelegate SerializeUnknownObject;

        /// <summary>
        /// Raised while reading a member declared as object; the handler gets the reader and the
        /// declared type, and whatever it puts in args.Value becomes the member's value.
        /// </summary>
        public delegate void DeserializeUnknownObjectDelegate(DeserializeUnknownObjectArgs e);
        public static event DeserializeUnknownObjectDelegate DeserializeUnknownObject;

        #endregion

        #region Public Methods

        /// <summary>
        /// Creates or overwrites fileName and writes UTF-8, indented XML. The root element is named
        /// after the runtime type, since the Type itself is passed as the MemberInfo, so an object
        /// of a class derived from T gets the derived class's name.
        /// </summary>
        public static void Serialize(T objectToSerialize, string fileName)
        {
            XmlTextWriter tw = null;

            try
            {
                tw = new XmlTextWriter(fileName, System.Text.UTF8Encoding.UTF8);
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
                {
                    tw.Flush();
                    tw.Close();
                }
            }
        }

        /// <summary>
        /// Reads a file written by Serialize. The root element is read as T, and the member loop
        /// stops at the closing tag of the root element.
        /// </summary>
        public static T Deserialize(string fileName)
        {
            object objectDeserialized = null;
            XmlTextReader tr = null;

            try
            {
                tr = new XmlTextReader(fileName);
                // With no resolver the reader loads no external resources, such as a DTD named in
                // the file.
                tr.XmlResolver = null;
                // skipXMLName is false because the reader has not read any node yet, so the inner
                // call reads once to reach the root; Serialize writes no XML declaration, so that
                // first node is the root element.
                Deserialize(tr, out objectDeserialized, typeof(T), false);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (tr != null) tr.Close();
            }

            // objectDeserialized is always created from typeof(T), so once reading returns this
            // cast does not fail.
            return (T)objectDeserialized;
        }

        /// <summary>
        /// Copies an object by writing it to XML in memory and reading it back as T, so only
        /// members marked XMLSerialize are copied; all others keep the values the parameterless
        /// constructor gives them.
        /// </summary>
        public static T Clone(T objectToClone)
        {
            object objectDeserialized = null;
            MemoryStream stream = null;
            XmlTextWriter tw = null;
            XmlTextReader tr = null;

            // Any exception stops here without reaching the caller; if it happens before the copy
            // is created, Clone returns null.
            try
            {
                stream = new MemoryStream();

                tw = new XmlTextWriter(stream, System.Text.UTF8Encoding.UTF8);
                tw.Formatting = Formatting.Indented;
                Serialize(objectToClone, objectToClone.GetType(), tw);
                // Flushing moves the writer's buffered output into the stream before it is
                // rewound; without it the reader could see only part of the document.
                tw.Flush();

                stream.Position = 0;

                tr = new XmlTextReader(stream);
                Deserialize(tr, out objectDeserialized, typeof(T), false);
            }
            catch { }
            finally
            {
                if (tr != null) tr.Close();
                if (tw != null) tw.Close();
                if (stream != null) stream.Close();
            }

            return (T)objectDeserialized;
        }
        #endregion

        #region Private Methods

        /// <summary>
        /// Writes one value as an element named memberInfo.Name. The switch goes by TypeCode, so an
        /// enum falls under its underlying integer code and ToString writes its name, e.g.
        /// Languages.English becomes &lt;Member&gt;English&lt;/Member&gt;, which Enum.Parse reads
        /// back. Codes not listed, such as Boolean, Char and Decimal, reach default and write
        /// nothing.
        /// </summary>
        private static void Serialize(object objectToSerialize, MemberInfo memberInfo, XmlWriter tw)
        {
            // A null value writes no element, so when reading back the member keeps whatever the
            // constructor gave it.
            if (objectToSerialize == null) return;
            Type objectType = objectToSerialize.GetType();

            switch (Type.GetTypeCode(objectType))
            {
                case TypeCode.String:
                    tw.WriteElementString(memberInfo.Name, (string)objectToSerialize);
                    return;

                case TypeCode.Int16:
                case TypeCode.Int32:
                case TypeCode.Int64:
                case TypeCode.UInt16:
                case TypeCode.UInt32:
                case TypeCode.UInt64:
                case TypeCode.SByte:
                case TypeCode.Byte:
                    tw.WriteElementString(memberInfo.Name, objectToSerialize.ToString());
                    return;

                case TypeCode.Single:
                    // Invariant culture keeps '.' as the decimal point, matching the invariant
                    // parse in DeserializePrimitive, so 1.5 is written as 1.5 under any system
                    // locale.
                    tw.WriteElementString(memberInfo.Name, ((float)objectToSerialize).ToString(CultureInfo.InvariantCulture));
                    return;

                case TypeCode.Double:
                    tw.WriteElementString(memberInfo.Name, ((double)objectToSerialize).ToString(CultureInfo.InvariantCulture));
                    return;

                case TypeCode.DateTime:
                    // The invariant general format, MM/dd/yyyy HH:mm:ss, has no fraction of a
                    // second, so a round trip keeps whole seconds only.
                    tw.WriteElementString(memberInfo.Name, ((DateTime)objectToSerialize).ToString(CultureInfo.InvariantCulture));
                    return;

                case TypeCode.Object:
                    {
                        if (objectToSerialize is Point)
                        {
                            // Point and Size are two comma-separated integers, e.g. X 10 and Y -3
                            // give 10,-3, which DeserializePrimitive splits on the comma.
                            tw.WriteElementString(memberInfo.Name, string.Format("{0},{1}", ((Point)objectToSerialize).X, ((Point)objectToSerialize).Y));
                            return;
                        }

                        if (objectToSerialize is PointF)
                        {
                            // The float pair uses invariant formatting so the comma between the
                            // two values is never also a decimal separator.
                            tw.WriteElementString(memberInfo.Name, string.Format("{0},{1}", ((PointF)objectToSerialize).X.ToString(CultureInfo.InvariantCulture), ((PointF)objectToSerialize).Y.ToString(CultureInfo.InvariantCulture)));
                            return;
                        }

                        if (objectToSerialize is Size)
                        {
                            tw.WriteElementString(memberInfo.Name, string.Format("{0},{1}", ((Size)objectToSerialize).Width, ((Size)objectToSerialize).Height));
                            return;
                        }

                        if (objectToSerialize is SizeF)
                        {
                            tw.WriteElementString(memberInfo.Name, string.Format("{0},{1}", ((SizeF)objectToSerialize).Width.ToString(CultureInfo.InvariantCulture), ((SizeF)objectToSerialize).Height.ToString(CultureInfo.InvariantCulture)));
                            return;
                        }

                        if (objectToSerialize is Color)
                        {
                            // Four two-digit hex bytes in A, R, G, B order: opaque red (255, 255,
                            // 0, 0) gives FFFF0000. Only the ARGB values are kept, not a colour's
                            // name.
                            tw.WriteElementString(memberInfo.Name, string.Format("{0:X2}{1:X2}{2:X2}{3:X2}", ((Color)objectToSerialize).A, ((Color)objectToSerialize).R, ((Color)objectToSerialize).G, ((Color)objectToSerialize).B));
                            return;
                        }

                        if (objectToSerialize is Font)
                        {
                            Font font = (Font)(objectToSerialize);

                            // A font becomes a nested element with FontFamily, Style and Size
                            // children; Style is FontStyle.ToString, e.g. "Bold, Italic" when both
                            // flags are set.
                            tw.WriteStartElement(memberInfo.Name);
                            tw.WriteElementString("FontFamily", font.FontFamily.Name);
                            tw.WriteElementString("Style", font.Style.ToString());
                            tw.WriteElementString("Size", font.Size.ToString(CultureInfo.InvariantCulture));
                            tw.WriteEndElement();
                            return;
                        }

                        if (objectToSerialize is Image)
                        {
                            MemoryStream ms = new MemoryStream();
                            ImageFormat format = ((Image)objectToSerialize).RawFormat;
                            // An image made in memory has no encoder for its raw format, so it is saved as PNG.
                            if (format.Guid == ImageFormat.MemoryBmp.Guid) format = ImageFormat.Png;
                            ((Image)objectToSerialize).Save(ms, format);

                            byte[] rawImage = ms.ToArray();

                            tw.WriteStartElement(memberInfo.Name);
                            tw.WriteString(Convert.ToBase64String(rawImage));
                            tw.WriteEndElement();
                            ms.Close();
                            return;
                        }

                        // The list check comes before the class check, so a class that implements
                        // IList is written as a list even when it is marked XMLSerializableClass.
                        if (objectToSerialize is IList)
                        {
                            tw.WriteStartElement(memberInfo.Name);

                            // With an XMLStringList attribute every element of the list is written as a string element
                            object[] lOpAttr = memberInfo.GetCustomAttributes(typeof(XMLStringList), true);
                            if (lOpAttr.Length != 0)
                            {
                                // Every item must be a string, since the loop casts each one to
                                // string.
                                foreach (string element in (IList)objectToSerialize)
                                {
                                    tw.WriteElementString(((XMLStringList)lOpAttr[0]).ElementName, element);
                                }
                            }
                            else
                            {
                                // Default behaviour
                                foreach (object element in (IList)objectToSerialize)
                                {
                                    // Each item is named after its runtime type, e.g. an int item
                                    // gives <Int32>5</Int32>, and XMLArrayElement on the reading
                                    // side maps those same type names back to types. Items must
                                    // not be null, since GetType is called on each.
                                    Serialize(element, element.GetType(), tw);
                                }
                            }
                            tw.WriteEndElement();
                            return;
                        }

                        // The check is on the runtime type. The element is named after the member,
                        // or after the runtime type for a root object or list element.
                        if (objectType.GetCustomAttributes(typeof(XMLSerializableClass), true).Length != 0)
                        {
                            tw.WriteStartElement(memberInfo.Name);

                            // GetMembers returns public members only, so a private field is never
                            // written even with XMLSerialize; the order does not matter because
                            // reading matches members by name.
                            foreach (MemberInfo mi in objectType.GetMembers())
                            {
                                if (mi.MemberType == MemberTypes.Property || mi.MemberType == MemberTypes.Field)
                                {
                                    if (mi.GetCustomAttributes(typeof(XMLSerialize), true).Length != 0)
                                    {
                                        if (mi.MemberType == MemberTypes.Field)
                                        {
                                            Serialize(((FieldInfo)(mi)).GetValue(objectToSerialize), mi, tw);
                                        }
                                        else
                                        {
                                            Serialize(((PropertyInfo)(mi)).GetValue(objectToSerialize, null), mi, tw);
                                        }
                                    }
                                }
                            }
                            tw.WriteEndElement();
                            return;
                        }

                        // Without a subscriber the object writes nothing at all.
                        if (SerializeUnknownObject != null)
                        {
                            SerializeUnknownObjectArgs args = new SerializeUnknownObjectArgs(tw, objectToSerialize);
                            SerializeUnknownObject(args);
                        }

                        return;
                    }

                default:
                    return;
            }
        }

        /// <summary>
        /// Creates an instance of typeSchema and fills its XMLSerialize members from the reader. It
        /// reads until the end tag of the element it starts on. typeSchema needs a public parameterless
        /// constructor. skipXMLName is true when the reader already sits on the start element.
        /// </summary>
        private static void Deserialize(XmlReader tr, out object objectToDeserialize, Type typeSchema, bool skipXMLName)
        {
            // The instance is created first and assigned to the out parameter, so a caller still
            // holds it if reading throws later.
            objectToDeserialize = Activator.CreateInstance(typeSchema);
            // With skipXMLName false one Read moves onto the element to fill; with true the caller
            // has already put the reader on it, as the list loop does for each item.
            if (!skipXMLName) tr.Read();
            // The element's own name, not the type's, marks where reading stops, so a nested
            // object written under its member name, e.g. <Location>, ends at </Location>; if the
            // current node is not an element, the type name is used instead.
            string xmlNameObjectToDeserialize = tr.NodeType == XmlNodeType.Element ? tr.Name : typeSchema.Name;

            // Only public fields and properties marked XMLSerialize can be filled; elements with
            // any other name are read past without effect, and members absent from the XML keep
            // their constructor values.
            Dictionary<string, MemberInfo> members = new Dictionary<string, MemberInfo>();
            foreach (MemberInfo mi in typeSchema.GetMembers())
            {
                if (mi.MemberType == MemberTypes.Property || mi.MemberType == MemberTypes.Field)
                {
                    if (mi.GetCustomAttributes(typeof(XMLSerialize), true).Length != 0)
                    {
                        members.Add(mi.Name, mi);
                    }
                }
            }

            while (tr.NodeType != XmlNodeType.EndElement || tr.Name != xmlNameObjectToDeserialize)
            {
                tr.Read();
                if (tr.NodeType == XmlNodeType.Element && members.ContainsKey(tr.Name))
                {
                    Type objectType;
                    MemberInfo mi = members[tr.Name];
                    object value = null;

                    if (mi.MemberType == MemberTypes.Field)
                    {
                        objectType = ((FieldInfo)mi).FieldType;
                    }
                    else
                    {
                        objectType = ((PropertyInfo)mi).PropertyType;
                    }

                    try
                    {
                        // DeserializePrimitive handles the leaf types and returns null for
                        // anything else, which is what sends lists and nested classes into the
                        // branches below.
                        value = DeserializePrimitive(tr, objectType);

                        if (value == null)
                        {
                            // GetInterface("IList") finds the non-generic
                            // System.Collections.IList, which List<T> implements; the declared
                            // list type also needs a parameterless constructor, because the list
                            // is created by Activator.
                            if (objectType.GetInterface("IList") != null)
                            {
                                object[] lOpAttr = mi.GetCustomAttributes(typeof(XMLArrayElement), true);
                                if (lOpAttr.Length != 0)
                                {
                                    XMLArrayElement xmlArrayElement = (XMLArrayElement)lOpAttr[0];

                                    value = Activator.CreateInstance(objectType);
                                    object arrayElement = null;

                                    // The list element's name is kept so the loop stops at the
                                    // list's own end tag and not at the end tag of one of its
                                    // items.
                                    string xmlNameMI = tr.Name;
                                    // Reads child elements until the list's own end tag. An empty
                                    // self-closing list element has no end tag, so the loop is
                                    // skipped for it.
                                    if (!tr.IsEmptyElement)
                                    while (tr.NodeType != XmlNodeType.EndElement || tr.Name != xmlNameMI)
                                    {
                                        tr.Read();


                                        if (tr.NodeType == XmlNodeType.Element)
                                        {
                                            // Items are matched by element name against the type
                                            // names given to XMLArrayElement, e.g. an <Int32>
                                            // element resolves to typeof(int) when int was listed.
                                            if (xmlArrayElement.ElementsType.ContainsKey(tr.Name))
                                            {
                                                Type elementType = xmlArrayElement.ElementsType[tr.Name];

                                                // A primitive item is parsed in place; any other
                                                // item is read as an object with skipXMLName true,
                                                // since the reader already sits on its start
                                                // element, and that call stops at the item's end
                                                // tag.
                                                arrayElement = DeserializePrimitive(tr, elementType);
                                                if (arrayElement == null)
                                                {
                                                    Deserialize(tr, out arrayElement, elementType, true);
                                                }
                                                ((IList)value).Add(arrayElement);
                                            }
                                            else
                                            {
                                                // This exception is caught below, so an unlisted
                                                // item name leaves the whole list member null while
                                                // the other members still load.
                                                throw new ApplicationException("Please insert in XMLArrayElement attribute " + tr.Name + " type");
                                            }
                                        }
                                    }
                                }
                                else
                                {
                                    lOpAttr = mi.GetCustomAttributes(typeof(XMLStringList), true);
                                    if (lOpAttr.Length != 0)
                                    {
                                        XMLStringList xMLStringList = (XMLStringList)(lOpAttr[0]);

                                        value = Activator.CreateInstance(objectType);
                                        string xmlNameMI = tr.Name;
                                        if (!tr.IsEmptyElement)
                                        while (tr.NodeType != XmlNodeType.EndElement || tr.Name != xmlNameMI)
                                        {
                                            tr.Read();
                                            // Only children named as in XMLStringList are added,
                                            // each as its text from ReadString; children with
                                            // other names are passed over.
                                            if (tr.NodeType == XmlNodeType.Element && xMLStringList.ElementName == tr.Name)
                                            {
                                                ((IList)value).Add(tr.ReadString());
                                            }
                                        }
                                    }
                                    else
                                    {
                                        // Also caught below: a list member with neither attribute
                                        // is set to null.
                                        throw new ApplicationException("Please insert XMLArrayElement or XMLStringList to define array");
                                    }
                                }
                            }
                            else
                            {
                                // Members declared as object or as a class marked
                                // XMLSerializableClass reach the class or handler branch. Members
                                // of any other class type stay null.
                                if (objectType.Equals(typeof(object)) || objectType.GetCustomAttributes(typeof(XMLSerializableClass), true).Length != 0)
                                {
                                    if (objectType.GetCustomAttributes(typeof(XMLSerializableClass), true).Length != 0)
                                    {
                                        // ReadSubtree limits the nested read to this member's
                                        // element; the subtree reader starts before that element,
                                        // so skipXMLName is false and its first Read lands on it.
                                        Deserialize(tr.ReadSubtree(), out value, objectType, false);
                                    }
                                    else
                                    {
                                        if (DeserializeUnknownObject != null)
                                        {
                                            // The handler gets the main reader on the member's
                                            // start element and the declared type, which on this
                                            // path is object.
                                            DeserializeUnknownObjectArgs args = new DeserializeUnknownObjectArgs(tr, objectType);
                                            DeserializeUnknownObject(args);
                                            value = args.Value;
                                        }
                                    }
                                }
                            }
                        }
                    }
                    catch (Exception )
                    {
                        // Any failure while reading a member, from a parse error to an exception
                        // in a handler, leaves value null, and that null is then assigned to the
                        // member below.
                        value = null;
                    }

                    if (mi.MemberType == MemberTypes.Field)
                    {
                        ((FieldInfo)mi).SetValue(objectToDeserialize, value);
                    }
                    else
                    {
                        ((PropertyInfo)mi).SetValue(objectToDeserialize, value, null);
                    }
                }
            }
        }

        /// <summary>
        /// Parses the reader's current element as fieldType when it is one of the listed leaf
        /// types, and returns null for any other type without reading anything.
        /// </summary>
        private static object DeserializePrimitive(XmlReader tr, Type fieldType)
        {
            object objectToDeserialize = null;
            if (fieldType.IsEnum)
            {
                // Enum.Parse takes the names Serialize writes, including a comma-separated list of
                // names for a flags enum; an unknown name throws, and the calling member loop
                // catches it.
                objectToDeserialize = Enum.Parse(fieldType, tr.ReadString());
            }
            else if (fieldType.Equals(typeof(string)))
            {
                objectToDeserialize = tr.ReadString();
            }
            else if (fieldType.Equals(typeof(int)))
            {
                objectToDeserialize = int.Parse(tr.ReadString());
            }
            else if (fieldType.Equals(typeof(uint)))
            {
                objectToDeserialize = uint.Parse(tr.ReadString());
            }
            else if (fieldType.Equals(typeof(Int16)))
            {
                objectToDeserialize = Int16.Parse(tr.ReadString());
            }
            else if (fieldType.Equals(typeof(UInt16)))
            {
                objectToDeserialize = UInt16.Parse(tr.ReadString());
            }
            else if (fieldType.Equals(typeof(byte)))
            {
                objectToDeserialize = byte.Parse(tr.ReadString());
            }
            else if (fieldType.Equals(typeof(sbyte)))
            {
                objectToDeserialize = sbyte.Parse(tr.ReadString());
            }
            else if (fieldType.Equals(typeof(Int64)))
            {
                objectToDeserialize = Int64.Parse(tr.ReadString());
            }
            else if (fieldType.Equals(typeof(UInt64)))
            {
                objectToDeserialize = UInt64.Parse(tr.ReadString());
            }
            else if (fieldType.Equals(typeof(Single)))
            {
                // Floating-point values and DateTime are parsed with the invariant culture to
                // match how Serialize wrote them; the integer types parse with the current
                // culture, as they were written with it.
                objectToDeserialize = Single.Parse(tr.ReadString(), CultureInfo.InvariantCulture);
            }
            else if (fieldType.Equals(typeof(double)))
            {
                objectToDeserialize = double.Parse(tr.ReadString(), CultureInfo.InvariantCulture);
            }
            else if (fieldType.Equals(typeof(DateTime)))
            {
                objectToDeserialize = DateTime.Parse(tr.ReadString(), CultureInfo.InvariantCulture);
            }
            else if (fieldType.Equals(typeof(Point)))
            {
                // Split gives the X and Y parts written as X,Y; text with no comma makes val[1]
                // throw, which the calling member loop catches.
                string[] val = tr.ReadString().Split(',');
                objectToDeserialize = new Point(int.Parse(val[0]), int.Parse(val[1]));
            }
            else if (fieldType.Equals(typeof(PointF)))
            {
                string[] val = tr.ReadString().Split(',');
                objectToDeserialize = new PointF(float.Parse(val[0], CultureInfo.InvariantCulture), float.Parse(val[1], CultureInfo.InvariantCulture));
            }
            else if (fieldType.Equals(typeof(Size)))
            {
                string[] val = tr.ReadString().Split(',');
                objectToDeserialize = new Size(int.Parse(val[0]), int.Parse(val[1]));
            }
            else if (fieldType.Equals(typeof(SizeF)))
            {
                string[] val = tr.ReadString().Split(',');
                objectToDeserialize = new SizeF(float.Parse(val[0], CultureInfo.InvariantCulture), float.Parse(val[1], CultureInfo.InvariantCulture));
            }
            else if (fieldType.Equals(typeof(System.Drawing.Color)))
            {
                string color = tr.ReadString();
                // Pairs of hex digits are read in A, R, G, B order: FFFF0000 gives alpha 255, red
                // 255, green 0 and blue 0.
                objectToDeserialize = System.Drawing.Color.FromArgb(Convert.ToInt32(color.Substring(0, 2), 16),
                                                   Convert.ToInt32(color.Substring(2, 2), 16),
                                                   Convert.ToInt32(color.Substring(4, 2), 16),
                                                   Convert.ToInt32(color.Substring(6, 2), 16));
            }
            else if (fieldType.Equals(typeof(Font)))
            {
                // Starting values, replaced by the FontFamily, Style and Size children the loop
                // below reads.
                string fontStyle = "Bold";
                string fontFamily = "Arial"; ;
                float fontSize = 9;
                // The counter only advances on nodes named Style, Size or FontFamily; on any other
                // node, such as whitespace between the children, i-- undoes the increment, so the
                // loop runs until three such nodes have been read.
                for (int i = 0; i < 3; i++)
                {
                    tr.Read();
                    if (tr.Name == "Style")
                    {
                        fontStyle = tr.ReadString();
                    }
                    else if (tr.Name == "Size")
                    {
                        fontSize = float.Parse(tr.ReadString(), CultureInfo.InvariantCulture);
                    }
                    else if (tr.Name == "FontFamily")
                    {
                        fontFamily = tr.ReadString();
                    }
                    else
                    {
                        i--;
                    }
                }

                FontStyle style = FontStyle.Regular;
                // FontStyle.ToString joins flags with commas, e.g. "Bold, Italic"; each part is
                // trimmed and compared in lower case, so that text gives Bold | Italic. Regular is
                // zero, so OR-ing it adds nothing.
                string[] styles = fontStyle.Split(',');
                for (int i = 0; i < styles.Length; i++)
                {
                    if (styles[i].Trim().ToLower() == "bold") style |= FontStyle.Bold;
                    if (styles[i].Trim().ToLower() == "italic") style |= FontStyle.Italic;
                    if (styles[i].Trim().ToLower() == "regular") style |= FontStyle.Regular;
                    if (styles[i].Trim().ToLower() == "strikeout") style |= FontStyle.Strikeout;
                    if (styles[i].Trim().ToLower() == "underline") style |= FontStyle.Underline;
                }
                objectToDeserialize = new Font(fontFamily, fontSize, style);
            }
            else if (fieldType.Equals(typeof(Image)))
            {
                MemoryStream ms = new MemoryStream();
                // The text is the Base64 of the image bytes Serialize saved, in the image's own
                // format or as PNG.
                byte[] rawImage = Convert.FromBase64String(tr.ReadString());
                ms.Write(rawImage, 0, rawImage.Length);
                ms.Position = 0;
                // Image.FromStream needs the stream to stay open for the image's lifetime, so the
                // image is copied before the stream is closed.
                using (Image image = Image.FromStream(ms))
                {
                    objectToDeserialize = new Bitmap(image);
                }
                ms.Close();
            }

            return objectToDeserialize;
        }
        #endregion

        #region Public Classes

        /// <summary>
        /// Filled in by a DeserializeUnknownObject handler: the member is set to Value, which stays
        /// null if the handler does not set it.
        /// </summary>
        public class DeserializeUnknownObjectArgs : EventArgs
        {
            public object Value;
            public XmlReader XMLReader { get; set; }
            public Type Type { get; set; }

            public DeserializeUnknownObjectArgs(XmlReader xmlReader, Type type)
            {
                this.Type = type;
                this.XMLReader = xmlReader;
            }
        }

        /// <summary>
        /// Value is the object to write, and XMLWriter is positioned where the member's element
        /// belongs.
        /// </summary>
        public class SerializeUnknownObjectArgs : EventArgs
        {
            public object Value;
            public XmlWriter XMLWriter { get; set; }

            public SerializeUnknownObjectArgs(XmlWriter xmlWriter, object objectToSerialize)
            {
                this.Value = objectToSerialize;
                this.XMLWriter = xmlWriter;
            }
        }
        #endregion
    }

    /// <summary>
    /// Marks a public field or property to be written and read; members without it are ignored in
    /// both directions.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, AllowMultiple = true)]
    public class XMLSerialize : System.Attribute
    {
        public XMLSerialize() { }
    }

    /// <summary>
    /// Lists the types a list member may hold, keyed by Type.Name so they match the element names
    /// Serialize gives list items; two types with the same short name make Add throw.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, AllowMultiple = true)]
    public class XMLArrayElement : System.Attribute
    {
        public Dictionary<string, Type> ElementsType;
        public XMLArrayElement(Type[] elementsType)
        {
            this.ElementsType = new Dictionary<string, Type>();
            for (int i = 0; i < elementsType.Length; i++)
            {
                this.ElementsType.Add(elementsType[i].Name, elementsType[i]);
            }
        }
    }

    /// <summary>
    /// Makes a list member of strings be written and read as repeated elements named ElementName,
    /// e.g. an ElementName of Item gives one &lt;Item&gt;text&lt;/Item&gt; per entry.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, AllowMultiple = true)]
    public class XMLStringList : System.Attribute
    {
        public string ElementName;
        public XMLStringList(string elementName)
        {
            this.ElementName = elementName;
        }
    }

    /// <summary>
    /// Marks a class whose XMLSerialize members are written as child elements; the lookups pass
    /// inherit true, so a class derived from a marked class counts as marked as well.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
    public class XMLSerializableClass : System.Attribute
    {
        public XMLSerializableClass() { }
    }

}
