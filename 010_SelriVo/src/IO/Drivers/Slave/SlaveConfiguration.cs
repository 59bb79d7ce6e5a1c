/*
 * Holds the listen address, port, channel name and master and slave protocols for one slave, and
 * is marked for both [Serializable] and DataContract serialization.
 */
using System;
using System.Runtime.Serialization;

namespace SelriVo.IO.Drivers.Slave
{
    [Serializable]
    [DataContract]
    public class SlaveConfiguration
    {
        [DataMember]
        public string Address { get; set; }

        [DataMember]
        public int ListenPort { get; set; }

        [DataMember]
        public Protocols.Protocols MasterProtocol { get; set; }

       [DataMember]
        public Protocols.Protocols SlaveProtocol { get; set; }

        [DataMember]
        public string ChannelName { get; set; }

        /// <summary>
        /// DataContractSerializer does not run constructors, so these defaults apply to new
        /// instances but not to members missing from serialized data.
        /// </summary>
        public SlaveConfiguration()
        {
            Address = "localhost";
            ListenPort = 502;
            ChannelName = "CH0_XXX";
            MasterProtocol = Protocols.Protocols.MODBUS_TCP;
            SlaveProtocol = Protocols.Protocols.MODBUS_RTU;
        }
    }
}
