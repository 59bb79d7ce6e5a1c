/*
 * Root of the SlavesConfiguration XML document, holding the list of Slave entries, with static
 * helpers that read it from a file and write it to a file or a stream through XmlSerializer. Every
 * helper lets serializer and I/O exceptions reach the caller, and the file variants close their
 * stream in finally.
 */
using System;
using System.Xml.Serialization;
using System.Collections.Generic;
using System.IO;

namespace Scada.Server.Configuration
{
    [XmlRoot("SlavesConfiguration")]
    public class ModbusSlaveServiceConfiguration
    {
        [XmlArray("Slaves")]
        [XmlArrayItem("Slave", typeof(ModbusSlaveConfiguration))]
        public List<ModbusSlaveConfiguration> Slaves {
            get; set;
        }
        /// <summary>
        /// Starts with an empty list, so a new configuration saves as an empty Slaves element.
        /// </summary>
        internal ModbusSlaveServiceConfiguration()
        {
            Slaves = new List<ModbusSlaveConfiguration>();
        }

        public static ModbusSlaveServiceConfiguration Load(string filename)
        {
            FileStream f = null;
            try
            {
                f = new FileStream(filename, FileMode.Open, FileAccess.Read);
                System.Xml.Serialization.XmlSerializer xs =
                    new System.Xml.Serialization.XmlSerializer(typeof(ModbusSlaveServiceConfiguration));
                return xs.Deserialize(f) as ModbusSlaveServiceConfiguration;
            }
            catch (Exception e)
            {
                throw e;
            }
            finally
            {
                if (f != null)
                    f.Close();
            }
        }
        /// <summary>
        /// FileMode.Create truncates an existing file before writing.
        /// </summary>
        public static void Save(string filename, ModbusSlaveServiceConfiguration configuration)
        {
            FileStream f = null;
            try
            {
                f = new FileStream(filename, FileMode.Create, FileAccess.Write);
                XmlSerializer xs =
                    new XmlSerializer(configuration.GetType());
                xs.Serialize(f, configuration);
            }
            catch (Exception e)
            {
                throw e;
            }
            finally
            {
                if (f != null)
                    f.Close();
            }
        }
        /// <summary>
        /// The stream stays open and positioned after the XML; closing or rewinding it is left to
        /// the caller.
        /// </summary>
        public static void Save(Stream stream, ModbusSlaveServiceConfiguration configuration)
        {
            try
            {
                XmlSerializer xs =
                    new XmlSerializer(configuration.GetType());
                xs.Serialize(stream, configuration);
            }
            catch (Exception e)
            {
                throw e;
            }
        }
    }
}
