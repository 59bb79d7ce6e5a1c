/*
 * Serial port and modem settings, loaded from and saved to XML through XMLSerializer. The
 * constructor sets usable defaults, and deserialized values replace them. The instance Save writes
 * to a fixed path under the project folder and reports failure instead of throwing.
 */
using System;

namespace SelriVo.Serialization
{
    /// <summary>
    /// This class represent the XML file used to configurate the Serial port.
    /// </summary>
    /// <remarks>
    /// Provide load from XML and save to XML capabilities both.
    /// </remarks>	
    [XMLSerializableClass]
    public class SerialConfiguration
    {
                
        /// <summary>
        /// Save to XML
        /// </summary>
        /// <param name="configuration">A SelriVo.Serialization.SerialConfiguration instance.</param>        
        public static void Save(SerialConfiguration configuration, string filename)
        {
            // Exceptions from the serializer reach the caller. Only the instance Save catches
            // them.
            XMLSerializer<SerialConfiguration>.Serialize(configuration, filename);
        }
        
        /// <summary>
        /// Load a new instance of the configuration.
        /// </summary>
        /// <returns>A new instance of SelriVo.Serialization.SerialConfiguration.</returns>        
        public static SerialConfiguration Load(string filename)
        {
            return XMLSerializer<SerialConfiguration>.Deserialize(filename); 
        }       

        #region setup_attribs

        [XMLSerialize]
        public string ComPort;

        [XMLSerialize]
        public int BaudRate;

        /// <summary>
        /// DataBits values equal the actual bit count, 8 or 7.
        /// </summary>
        [XMLSerialize]
        public DataBits Databits;

        [XMLSerialize]
        public StopBits StopBit;

        [XMLSerialize]
        public ParityBits ParityBit;
        
        [XMLSerialize]
        public bool Echo;

        /// <summary>
        /// The read and write timeout fields are unsigned, so negative values cannot be stored.
        /// </summary>
        [XMLSerialize]
        public UInt32 ReadIntervalTimeout;
            
        [XMLSerialize]
        public UInt32 ReadTotalTimeoutConstant;
        
        [XMLSerialize]
        public UInt32 ReadTotalTimeoutMultiplier;
        
        [XMLSerialize]
        public UInt32 WriteTotalTimeoutConstant;
        
        [XMLSerialize]
        public UInt32 WriteTotalTimeoutMultiplier;

        [XMLSerialize]
        public string ATCommands;

        [XMLSerialize]
        public int ModemTimeout;

        #endregion

        /// <summary>
        /// Defaults: COM1 at 9600 baud, 8 data bits, no parity, one stop bit, 200 ms constant
        /// timeouts with a per-byte multiplier of 20, and ModemTimeout 4.
        /// </summary>
        public SerialConfiguration()
        {
            ComPort = "COM1";
            BaudRate = 9600;
            Databits = DataBits.BIT8;
            StopBit = StopBits.ONESTOPBIT;
            ParityBit = ParityBits.NOPARITY;
            ReadIntervalTimeout = 200;
            ReadTotalTimeoutConstant = 200;
            ReadTotalTimeoutMultiplier = 20;
            WriteTotalTimeoutConstant = 200;
            WriteTotalTimeoutMultiplier = 20;
            ModemTimeout = 4;
            // The default holds two command strings separated by '|'.
            ATCommands = "AT%C0%E0+MS=V32,0,9600,9600,9600,9600|AT%C0%E0+MS=V32,0,9600,9600";
        }

        public bool Save(string projectpath)
        {                        
            try
            { 
                // The file is projectpath followed by \Exe\io.xml, built with a Windows separator.
                SerialConfiguration.Save(this, projectpath + "\\Exe\\io.xml");
            }
            catch
            {
                // Any exception, such as a missing folder, becomes false.
                return false;
            }
            return true;
        }

    }
}
