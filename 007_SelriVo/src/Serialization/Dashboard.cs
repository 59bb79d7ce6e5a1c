/*
 * Maps a dashboard to and from XML: scalar settings become attributes, and widgets become a typed
 * element list. The static Load reads a whole file into a new instance, and Save overwrites a file
 * with one. FileName is excluded from the XML, so Load leaves it unset.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;

#region Additional namespaces


using System.Xml.Serialization;
using SelriVo.Icons;
using System.Drawing.Drawing2D;
#endregion

namespace SelriVo.Serialization
{
    public class Dashboard
    {
        [XmlIgnore]
        public string FileName { get; set; }
        [XmlAttribute]
        public string Name { get; set; }
        [XmlAttribute]
        public int Order { get; set; }
        [XmlAttribute]
        public string Device { get; set; }
        [XmlAttribute]
        public string RowHeight { get; set; }
        [XmlAttribute]
        public bool ShowAsSynoptic { get; set; }
        [XmlAttribute]
        public string Columns { get; set; }
        /// <summary>
        /// The element name under Widgets picks which descriptor subtype is created. A widget whose
        /// runtime type is not listed here cannot be serialized.
        /// </summary>
        [XmlArray("Widgets")]
        [XmlArrayItem(ElementName = "WidgetSynoptic", Type = typeof(SelriVo.Designer.Dashboard.WidgetSynopticDescriptor))]
        [XmlArrayItem(ElementName = "WidgetWeb", Type = typeof(SelriVo.Designer.Dashboard.WidgetWebDescriptor))]
        [XmlArrayItem(ElementName = "WidgetSystem", Type = typeof(SelriVo.Designer.Dashboard.WidgetSystemDescriptor))]
        [XmlArrayItem(ElementName = "WidgetValue", Type = typeof(SelriVo.Designer.Dashboard.WidgetValueDescriptor))]
        [XmlArrayItem(ElementName = "WidgetValue2Stats", Type = typeof(SelriVo.Designer.Dashboard.WidgetValue2StatsDescriptor))]
        [XmlArrayItem(ElementName = "WidgetValueLimits", Type = typeof(SelriVo.Designer.Dashboard.WidgetValueLimitsDescriptor))]
        public List<SelriVo.Designer.Dashboard.WidgetBaseDescriptor> Widgets { get; set; }


        public Dashboard()
        {
            // New and deserialized instances start with an empty widget list rather than null.
            this.Widgets = new List<SelriVo.Designer.Dashboard.WidgetBaseDescriptor>();

            // XmlSerializer runs this constructor before applying attributes, so these values
            // remain wherever an attribute is absent from the file.
            this.Name = "home";
            this.Order = 0;
            this.RowHeight = "300px";
            this.Device = "All";
            this.Columns = "1,2,4,12,14";
        }

        public static Dashboard Load(string filename)
        {

            FileStream fs = null;

            try
            {
                // FileMode.Open throws if the file does not exist, and the exception reaches the
                // caller.
                fs = new FileStream(filename, FileMode.Open, FileAccess.Read);
                XmlSerializer serializer = new XmlSerializer(typeof(Dashboard));
                return serializer.Deserialize(fs) as Dashboard;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                // fs stays null when opening failed, so there is nothing to close.
                if (fs != null)
                    fs.Close();
            }

        }

        public static void Save(string filename, Dashboard dashboard)
        {
            FileStream fs = null;

            try
            {
                // FileMode.Create truncates an existing file before writing.
                fs = new FileStream(filename, FileMode.Create, FileAccess.Write);
                // Using the runtime type means a derived instance is written with its own
                // serializer.
                XmlSerializer serializer = new XmlSerializer(dashboard.GetType());
                serializer.Serialize(fs, dashboard);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (fs != null)
                    fs.Close();
            }
        }
    }
}
