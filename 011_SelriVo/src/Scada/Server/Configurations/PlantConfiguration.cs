/*
 * Holds the plant's display options and a list of scheduler group names, and reads or writes them
 * as an XML file through XmlSerializer. Load and the static Save let any exception reach the
 * caller. The instance Save wraps the static Save and turns any failure into a false result.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Xml.Serialization;

namespace Scada.Server.Configurations
{
    public class PlantConfiguration
    {
        public bool ShowSynopticsMenu { get; set; }
        public bool ShowBottomSynopticsBar { get; set; }
        public bool FullScreenDesktop { get; set; }
        public bool ResizableWindows { get; set; }
        public bool HideDockBarsMaximizedMode { get; set; }
        public bool OpenHomeSynoptic { get; set; }
        /// <summary>
        /// This is a public field, not a property, but XmlSerializer still writes and reads it like
        /// the properties above.
        /// </summary>
        public List<string> SchedulersGroup;

        /// <summary>
        /// XmlSerializer builds the object with this constructor and then sets only the elements it
        /// finds, so these defaults stay in place for any option missing from the file.
        /// </summary>
        public PlantConfiguration()
        {
            ShowSynopticsMenu = true;
            ShowBottomSynopticsBar = true;
            ResizableWindows = true;
            FullScreenDesktop = false;
            OpenHomeSynoptic = false;
            HideDockBarsMaximizedMode = true;
            SchedulersGroup = new List<string>();
        }

        public static PlantConfiguration Load(string filename)
        {
            FileStream stream = null;
            try
            {
                stream = new FileStream(filename, FileMode.Open, FileAccess.Read);
                XmlSerializer ser = new XmlSerializer(typeof(PlantConfiguration));
                // With DtdProcessing.Prohibit, a document that contains a DTD throws XmlException
                // instead of being parsed. A null XmlResolver stops the reader from fetching
                // external resources.
                XmlReader reader = XmlReader.Create(stream, new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null });
                return ser.Deserialize(reader) as PlantConfiguration;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                // The stream is still null when the FileStream constructor itself threw, for
                // example on a missing file.
                if (stream != null)
                {
                    stream.Close();
                }
            }
        }
        public static void Save(string filename, PlantConfiguration PlantConfiguration)
        {
            FileStream stream = null;
            try
            {
                // FileMode.Create truncates an existing file. If GetType or Serialize then fails,
                // the file is left empty or partly written.
                stream = new FileStream(filename, FileMode.Create, FileAccess.Write);
                XmlSerializer ser = new XmlSerializer(PlantConfiguration.GetType());
                ser.Serialize(stream, PlantConfiguration);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (stream != null)
                {
                    stream.Close();
                }
            }
        }

        /// <summary>
        /// Returns true only when the static Save completes. Any exception becomes false, and its
        /// details are dropped.
        /// </summary>
        public bool Save(string filename)
        {
            try { Save(filename, this); } catch { return false; }
            return true;
        }


    }
}
