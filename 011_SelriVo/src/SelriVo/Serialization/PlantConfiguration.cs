/*
 * Holds plant-level settings and saves or loads them as XML through XmlSerializer, with each
 * public property becoming an element. Load and Save open a FileStream, run the serializer and
 * close the stream in finally whether or not serialization succeeded. Any exception is rethrown to
 * the caller.
 */
using System;
using System.IO;
using System.Xml.Serialization;

using System.Windows.Forms;

namespace SelriVo.Serialization
{
    public class PlantConfiguration
    {
        public string PlantName  { get; set; }

        public string PlantDescription { get; set; }

        public bool AlarmPolling { get; set; }

        public string SelriVoServerIP { get; set; }

        public string SelriVoServerUsername { get; set; }

        public string SelriVoServerPassword { get; set; }

        public string PlantID { get; set; }

        public bool DownloadMobile { get; set; }

        public static PlantConfiguration Load(string filename)
        {
            FileStream fs = null;
            try
            {
                fs = new FileStream(filename, FileMode.Open, FileAccess.Read);

                XmlSerializer deserializer = new XmlSerializer(typeof(PlantConfiguration));

                // Malformed XML surfaces as an InvalidOperationException from XmlSerializer, which
                // is passed to the caller.
                return deserializer.Deserialize(fs) as PlantConfiguration;

            }
            catch (Exception exc)
            {
                throw exc;
            }
            finally
            {
                if (fs != null)
                    fs.Close();
            }
        }

        public static void Save(PlantConfiguration configuration, string filename)
        {
            FileStream fs = null;
            try
            {
                // FileMode.Create truncates an existing file before writing.
                fs = new FileStream(filename, FileMode.Create, FileAccess.Write);

                // The serializer is built from the runtime type of configuration.
                XmlSerializer serializer = new XmlSerializer(configuration.GetType());

                serializer.Serialize(fs, configuration);
            }
            catch (Exception exc)
            {
                throw exc;
            }
            finally
            {
                if (fs != null)
                    fs.Close();
            }
        }
    }
}
