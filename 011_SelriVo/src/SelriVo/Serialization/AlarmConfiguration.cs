using System;
using System.Collections.Generic;
using System.Linq;

namespace SelriVo.Serialization
{
    /// <summary>
    /// This class represent the XML Alarm's configuration file.
    /// </summary>
    /// <remarks>
    /// Provide load from XML and save to XML capabilities both.
    /// </remarks>	
    [XMLSerializableClass]
    public class AlarmConfiguration : ICloneable
    {


        /// <summary>
        /// Save to XML
        /// </summary>
        /// <param name="configuration">A SelriVo.Serialization.AlermConfiguration instance.</param>        
        public static void Save(AlarmConfiguration configuration, string filename)
        {
            // Serializer exceptions reach the caller. The instance Save below returns false
            // instead.
            XMLSerializer<AlarmConfiguration>.Serialize(configuration, filename);
        }


        /// <summary>
        /// Load a new instance of the configuration.
        /// </summary>
        /// <returns>A new instance of SelriVo.Serialization.AlermConfiguration.</returns>        
        public static AlarmConfiguration Load(string filename)
        {
            return XMLSerializer<AlarmConfiguration>.Deserialize(filename);
        }


        public AlarmConfiguration()
        {
            Alarms = new List<Alarm>();
            PollingTime = 5000;
            OPCServerDNS = "localhost";
            OPCServerName = "CTI.OPC.ServerDA.3";
        }


        [XMLSerialize]
        public string OPCServerName;

        [XMLSerialize]
        public string OPCServerDNS;

        [XMLSerialize]
        public int PollingTime;

        /// <summary>
        /// Runtime flag, not written to XML. Alarm.CheckState sets it on every state transition,
        /// and nothing here clears it.
        /// </summary>
        public bool StateChanged;

        [XMLSerialize]
        [XMLArrayElement(typeof(Alarm))]
        public List<Alarm> Alarms;

        public bool Save(string projectpath)
        {
            try
            {
                // Always writes Exe\alarms.xml under projectpath. Any exception becomes a false
                // return.
                AlarmConfiguration.Save(this, projectpath + "\\Exe\\alarms.xml");
            }
            catch
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Search for the Item with the specified tag.
        /// </summary>
        /// <param name="tag">A string.</param>
        /// <returns>If exists a SelriVo.Serialization.Alarm,
        /// null otherwise.</returns>
        public Alarm GetItemsByTag(string tag)
        {
            // Returns the first match only. The comparison is ordinal and case-sensitive, so a
            // duplicate tag hides the later alarms.
            foreach (Alarm e in Alarms)
            {
                if (e.Tag == tag)
                    return e;
            }
            return null;
        }


        /// <summary>
        /// Search for the Item with the specified handle.
        /// </summary>
        /// <param name="handle">An integer handle</param>
        /// <returns>If exists a SelriVo.Serialization.Alarm,
        /// null otherwise.</returns>
        public Alarm GetItemsByHandle(int handle)
        {
            // ClientHandle comes from a per-process counter at construction and is not read from
            // the file.
            foreach (Alarm e in Alarms)
            {
                if (e.ClientHandle == handle)
                    return e;
            }
            return null;
        }

        public Alarm GetItemsByServerHandle(int handle)
        {
            foreach (Alarm e in Alarms)
            {
                if (e.ServerHandle == handle)
                    return e;
            }
            return null;
        }


        /// <summary>
        /// Clone AlarmConfiguration class
        /// </summary>
        /// <returns>A new instance of AlarmConfigure</returns>
        public object Clone()
        {
            return XMLSerializer<AlarmConfiguration>.Clone(this);
        }
    }
}
