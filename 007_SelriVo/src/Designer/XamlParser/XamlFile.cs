using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Effects;
using SelriVo.Icons;

namespace SelriVo.Designer.XamlParser

{
    /// <summary>
    /// Wraps one icon's XAML document and keeps its parsed XamlObject tree aligned with the
    /// controls on the design canvas.
    /// </summary>
    public class XamlFile
    {
        private XmlDocument m_xmldocument;
        public XamlObject m_root;
        private string m_path;

        public XamlFile(string path)
        {
            // Any load or parse failure is swallowed, leaving m_root and m_path null; callers must
            // expect an unusable instance.
            try
            {
                m_xmldocument = new XmlDocument();
                // No resolver, so loading never fetches external DTDs or entities.
                m_xmldocument.XmlResolver = null;
                using (StreamReader reader = new StreamReader(path, System.Text.Encoding.UTF8))
                {
                    m_xmldocument.Load(reader);
                }
                // Parses from FirstChild, so the file must start with the root element; a leading
                // declaration or comment would become the root.
                m_root = XamlObject.Parse(m_xmldocument.FirstChild);
                m_path = path;
            }
            catch
            {
            }
        }

        public string GetPath
        {
            get
            {
                return m_path;
            }
        }
        

		/// <summary>
		/// Reload the Xaml from the string
		/// </summary>
        public void Reload(string xamlcode)
        {
            try
            {
                StringReader stringreader = new StringReader(xamlcode);
	            XmlDocument xmldocument = new XmlDocument();
	            xmldocument.XmlResolver = null;
	            xmldocument.Load(stringreader);
	            // On failure the old document and tree are kept, since both are assigned only
	            // after a successful load and parse.
	            XamlObject root = XamlObject.Parse(xmldocument.FirstChild);
	            m_xmldocument = xmldocument;
	            m_root = root;
                stringreader.Close();
            }
            catch {
            }
        }

        public string GetXamlCode2()
        {
            return "";
        }

		/// <summary>
		/// Return the whole Xaml code, properly formatted
		/// </summary>
        public string GetXamlCode()
        {
            StringBuilder stringBuilder = new StringBuilder();

            XmlWriterSettings xmlsettings = new XmlWriterSettings();
            xmlsettings.OmitXmlDeclaration = true;
            xmlsettings.Indent = true;

            XmlWriter xmlwriter = XmlWriter.Create(new StringWriter(stringBuilder), xmlsettings);            
            m_xmldocument.Save(xmlwriter);
            // Strips empty default-namespace attributes that the writer emits for nodes created
            // without a namespace.
            String result = stringBuilder.Replace("xmlns=\"\"", "").ToString();
            xmlwriter.Close();
            return result;
        }

		/// <summary>
		/// Links the Visual with the instance of XamlObject
		/// </summary>
        public void LinkWithVisual(Canvas canvas)
        {
            // A leading Image child is skipped as a background, so visual indexes start at 1 when
            // it is present.
            int n = 1;
            m_root.Visual = canvas;
            // A canvas holding only the background image has no parts to link.
            if (canvas.Children.Count == 1 && canvas.Children[0] is Image)
                return;
            if (canvas.Children.Count >= 1 && !(canvas.Children[0] is Image))
                n = 0;
            foreach (XamlObject element in m_root.Children)
            {
                // Comments have no visual, so they do not advance the visual index.
                if (!element.IsComment)
                {
                    element.Visual = VisualTreeHelper.GetChild(canvas, n) as FrameworkElement;
                    if (element.Visual is Image)
                    {
                        Console.WriteLine((element.Visual as Image).Source);

                    }
                    n++;
                }
            }
        }

		/// <summary>
		/// <para>Synchronize Xaml elements with the Visual elements.
		/// We ensure that each XamlObject
		/// is at the same index as its Visual counterpart.</para>
		/// 
		/// <para>That way, we make sure the programmer who is implementing
		/// the icon definition to a C# project knows he can access
		/// icon parts by name or by index.</para>
		/// </summary>
        public void SortByVisual()
        {
            int i = 0;
            foreach (FrameworkElement visual in (m_root.Visual as SynopticCanvas).Children)
            {
                // Only a background Image at position 0 is skipped; i stays 0 so the next visual
                // still maps to index 0.
                if (i == 0 && visual is Image)
                    continue;
                XamlObject node = null;
                foreach (XamlObject xamlobj in m_root.Children)
                {
                    if (xamlobj.Visual == visual)
                    {
                        node = xamlobj;
                        break;
                    }
                }

                // The XML child list and the Children list are both moved so their orders stay
                // identical.
                if (node != null && i >= 0 && i <= m_root.Children.Count)
                {
                    m_root.m_xmlnode.RemoveChild(node.m_xmlnode);
                    // InsertBefore with a null reference appends, covering i equal to the child
                    // count.
                    m_root.m_xmlnode.InsertBefore(node.m_xmlnode, m_root.m_xmlnode.ChildNodes[i]);

                    m_root.Children.Remove(node);
                    m_root.Children.Insert(i, node);
                }
                i++;
            }
        }

		/// <summary>
		/// Gets the XamlObject instance associated to the Visual.
		/// </summary>
        public XamlObject GetNode(FrameworkElement element)
        {
            if (element == m_root.Visual)
            {
                return m_root;
            }
            else
            {
                var node = m_root.GetNode(element);
                if (node != null)
                {
                    // Records the current size so a later resize can be compared with it.
                    node.OldWidth = element.Width;
                    node.OldHeight = element.Height;
                }
                return node;
            }
        }

		/// <summary>
		/// Remove instance of XamlObject from the Xaml elements
		/// (not the Visual, though)
		/// </summary>
        internal void RemoveNode(FrameworkElement element)
        {
            m_root.RemoveNode(element);
        }

		/// <summary>
		/// Save the Xaml file.
		/// </summary>
        internal void Save()
        {
            String xamlcode = GetXamlCode();
            // Overwrites the file at the path it was loaded from, as UTF-8.
            StreamWriter writer = new StreamWriter(m_path, false, System.Text.Encoding.UTF8);
            writer.Write(xamlcode);
            writer.Flush();
            writer.Close();
            return;

        }

		/// <summary>
		/// Add a new Xaml object to the tree.
		/// </summary>
		/// <param name="xamlcode">The xamlcode which represents this object</param>
		/// <param name="newcontrol">The Visual</param>
		/// <returns>The XamlObject instance created</returns>
        internal XamlObject AddElement(string xamlcode, FrameworkElement newcontrol)
        {
            XamlObject xamlobj = new XamlObject(xamlcode, newcontrol, this.m_xmldocument);
            // Appended at the end, matching a control newly added last to the canvas.
            m_root.Children.Add(xamlobj);
            return xamlobj;
        }
    }
}
