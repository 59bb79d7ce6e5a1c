/*
 * Reads and writes a list of pairs, each a namespace and a channel name, as an XML file through
 * XmlSerializer.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.IO;

namespace SelriVo.Serialization
{
    public class ChannelSlots
    {
        public List<ChannelSlot> Slots { get; set; }
        public ChannelSlots()
        {
            Slots = new List<ChannelSlot>();
        }

        /// <summary>
        /// Opens the file read-only and deserializes it. A missing file or malformed XML throws to
        /// the caller, and the file is closed in every case.
        /// </summary>
        public static ChannelSlots Load(String filename)
        {


            FileStream configurationFile = null;
            try
            {
                configurationFile = new FileStream(filename, FileMode.Open, FileAccess.Read);
                XmlSerializer xmlserializer = new XmlSerializer(typeof(ChannelSlots));
                return xmlserializer.Deserialize(configurationFile) as ChannelSlots;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (configurationFile != null)
                {
                    configurationFile.Close();
                }
            }
        }
        /// <summary>
        /// Writes the whole list, replacing any existing file because FileMode.Create truncates it.
        /// The serializer is built for the object's runtime type.
        /// </summary>
        public static void Save(ChannelSlots configuration, String filename)
        {
            FileStream configurationFile = null;
            try
            {
                configurationFile = new FileStream(filename, FileMode.Create, FileAccess.Write);
                XmlSerializer xmlserializer = new XmlSerializer(configuration.GetType());

                xmlserializer.Serialize(configurationFile, configuration);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (configurationFile != null)
                {
                    configurationFile.Close();
                }
            }
        }

    }

    /// <summary>
    /// One entry pairing a namespace with a channel name; both stay null unless set.
    /// </summary>
    public class ChannelSlot
    {
        public string Namespace { get; set; }
        public string ChannelName { get; set; }

    }
}
