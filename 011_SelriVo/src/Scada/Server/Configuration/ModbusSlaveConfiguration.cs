/*
 * Holds one Modbus slave endpoint's settings, which ModbusSlaveServiceConfiguration serializes as
 * a Slave element; ProtocolConversion is a public field, and the rest are properties.
 */
using System.Xml.Serialization;

namespace Scada.Server.Configuration
{
    public class ModbusSlaveConfiguration
    {
        public string Address
        {
            get; set;
        }
        public int ListenPort
        {
            get; set;
        }
        public string DefaultChannel
        {
            get; set;
        }
        public int MessageTimeout
        {
            get; set;
        }
        public int MaxMasters
        {
            get; set;
        }
        public ProtocolConversions ProtocolConversion;
        /// <summary>
        /// None shares NONE's value, so the two names compare equal.
        /// </summary>
        public enum ProtocolConversions
        {
            NONE,
            None = NONE,
            TCPTORTU,
            RTUTOTCP
        }
        internal ModbusSlaveConfiguration()
        {
            Address= "localhost";
            DefaultChannel = "CH0_XXX";
            // 502 is the standard Modbus TCP port.
            ListenPort = 502;
            MessageTimeout = 100;
            MaxMasters = 3;
            ProtocolConversion = ProtocolConversions.NONE;
        }
    }
}
