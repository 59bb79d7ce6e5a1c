/*
 * Holds plant-level settings and the list of OPC item definitions, stored through XMLSerializer.
 * Only fields tagged XMLSerialize are written and read, so any other member takes its constructor
 * value after Load or Clone. The static Save and Load work on any path, while the instance Save
 * always writes to the Exe\opc.xml file under a project folder.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using SelriVo.Serialization;

namespace SelriVo.Serialization
{
    [XMLSerializableClass]
    public class OPCConfiguration
    {


        [XMLSerialize]
        public string PlantName;
        [XMLSerialize]
        public string PlantDescription;
        [XMLSerialize]
        public string TelephoneNumber;
        [XMLSerialize]
        public bool AlarmPolling;
        [XMLSerialize]
        public string SelriVoServerIP;
        [XMLSerialize]
        public string SelriVoServerUsername;
        [XMLSerialize]
        public string SelriVoServerPassword;
        [XMLSerialize]
        public string PlantID;
        [XMLSerialize]
        public bool DownloadWindowsPhone;

        /// <summary>
        /// XMLArrayElement maps the element name OPCItemElement to its type. Without it the reader
        /// throws on the list, and its per-member catch leaves Items null.
        /// </summary>
        [XMLSerialize]
        [XMLArrayElement(new Type[] { typeof(OPCItemElement) })]
        public List<OPCItemElement> Items;

        /// <summary>
        /// The reader builds the object with this constructor, so these are also the values a
        /// member keeps when its element is missing from a loaded file.
        /// </summary>
        public OPCConfiguration()
        {
            Items = new List<OPCItemElement>();
            PlantName = "Impianto";
            PlantDescription = "";
            TelephoneNumber = "";

            PlantID = "ABCD";
            AlarmPolling = true;
            SelriVoServerUsername = "<SERVER_USERNAME>";
            SelriVoServerPassword = "<SERVER_PASSWORD>";
            SelriVoServerIP = "localhost:8005";
            DownloadWindowsPhone = true;


        }


        public static void Save(OPCConfiguration configuration, string filename)
        {
            XMLSerializer<OPCConfiguration>.Serialize(configuration, filename);
        }

        public static OPCConfiguration Load(string filename)
        {
            return XMLSerializer<OPCConfiguration>.Deserialize(filename);
        }

        /// <summary>
        /// Returns false instead of throwing when the file cannot be written, for example when the
        /// Exe folder does not exist.
        /// </summary>
        public bool Save(string projectpath)
        {
            try
            {
                OPCConfiguration.Save(this, projectpath + "\\Exe\\opc.xml");
                return true;
            }
            catch
            {
                return false;
            }

        }

        /// <summary>
        /// Makes a deep copy through an in-memory XML round trip, so Items gets new OPCItemElement
        /// objects rather than shared ones.
        /// </summary>
        internal OPCConfiguration Clone()
        {
            OPCConfiguration confclone = XMLSerializer<OPCConfiguration>.Clone(this);
            return confclone;
        }
    }
}
