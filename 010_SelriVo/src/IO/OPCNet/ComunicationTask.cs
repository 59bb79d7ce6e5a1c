using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;
using SelriVo.IO.Drivers.Protocols;
using SelriVo.IO.Drivers;

namespace SelriVo.IO.OPCNet {
    /// <summary>
    /// Root of the XML task file; the element name comes from the class name.
    /// </summary>
    public class ComunicationTasks {
        
        [XmlArray("Tasks")]
        [XmlArrayItem("ComunicationTask", typeof(ComunicationTask))]
        public List<ComunicationTask> Tasks { get; set; }

        public ComunicationTasks() {
            // Starts empty so that an empty or missing file still gives a usable list.
            Tasks = new List<ComunicationTask>();
        }

        /// <summary>
        /// Loads the file containing the configured tasks
        /// </summary>
        /// <param name="filename">The name of the file from which to load the configuration of the tasks</param>
        public static ComunicationTasks Load(string filename)
        {
            FileStream filestream = null;
            try
            {
                filestream = new FileStream(filename, FileMode.Open, FileAccess.Read);
                var xmlserializer = new XmlSerializer(typeof(ComunicationTasks));
                // The "as" cast returns null if the root element deserializes to some other type.
                return xmlserializer.Deserialize(filestream) as ComunicationTasks;
            }
            catch (Exception)
            {
                // Any failure, such as a missing file or bad XML, is swallowed and returns an
                // empty task set.
                return new ComunicationTasks();                
            }
            finally
            {
                if (filestream != null)filestream.Close();
            }
        }

        /// <summary>
        /// Saves the file with the definition of the communication task
        /// </summary>
        /// <param name="filename">The name of the file where to save the configuration of the task</param>
        /// <param name="comunicationtaskconfiguration">The configuration of the tasks to save</param>
        public static void Save(string filename, ComunicationTasks comunicationtaskconfiguration)
        {
            FileStream filestream = null;
            try
            {
                // FileMode.Create truncates an existing file before serializing.
                filestream = new FileStream(filename, FileMode.Create, FileAccess.Write);
                // Uses the runtime type, so a derived instance is serialized with its own members.
                var xmlserializer = new XmlSerializer(comunicationtaskconfiguration.GetType());
                xmlserializer.Serialize(filestream, comunicationtaskconfiguration);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (filestream != null) filestream.Close();
            }
        }
    }

    public class ComunicationTask {
        /// <summary>
        /// Indice en la cache del elemento con la petición
        /// </summary>
        [XmlIgnore]
        public int RequestID;

        /// <summary>
        /// Secuencia de direcciones con la prioridad de la lectura
        /// </summary>
        [XmlArray("Buffers")]
        [XmlArrayItem("Buffer", typeof(ComunicationTaskBuffer))]
        public List<ComunicationTaskBuffer> Buffers { get; set; }

        /// <summary>
        /// Destination Channel
        /// </summary>
        public String ChannelName { get; set; }

        /// <summary>
        /// Protocol V800
        /// </summary>
        public Protocols Protocol { get; set; }

        /// <summary>
        /// Node Identifier V800
        /// </summary>
        public int Node { get; set; }

        /// <summary>
        /// Reset time and request device (millisecond stamp)
        /// </summary>
        public int UpdateRate { get; set; }

        /// <summary>
        /// Timeout of inactivity to cancel request (millisecond stamp)
        /// </summary>
        public int AliveTime { get; set; }

        public ComunicationTask() {
            Buffers = new List<ComunicationTaskBuffer>();
            ChannelName = "";
            UpdateRate = 5000;
            AliveTime = 10000;
            Protocol = SelriVo.IO.Drivers.Protocols.Protocols.EZ80_MODBUS;
        }

        internal int[] GetAddresses() {
            var inresult = new List<int>();
            foreach (ComunicationTaskBuffer item in this.Buffers) {
                string sa = item.Address.Trim();
                // Only a lowercase "0x" prefix selects base 16; "0X" falls through to decimal and
                // fails there.
                if (sa.Length > 2 && sa[0] == '0' && sa[1] == 'x') {
                    // The trimmed copy of Address is passed to Convert here.
                    inresult.Add(Convert.ToInt32(sa, 16));
                } else {
                    inresult.Add(Convert.ToInt32(sa, 10));
                }
            }
            // Returns one entry per buffer, in the same order as GetLens, so index i of both
            // arrays describes the same buffer.
            return inresult.ToArray();
        }

        internal int[] GetLens() {
            var inresult = new List<int>();
            foreach (ComunicationTaskBuffer item in this.Buffers) {
                inresult.Add(item.Len);
            }
            return inresult.ToArray();
        }
    }

    public class ComunicationTaskBuffer {
        public String Address { get; set; }
        public int Len { get; set; }
    }
}
