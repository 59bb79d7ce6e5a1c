using System;
using System.IO;
using LorleLor.Serialization;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]    
    public class BitmapNode : BaseNode
    {                                                             
        [BinSerializable(200)]
        public string BitmapStream;
         
        #region Constructor

        public BitmapNode()
        {
            BitmapStream = "";
        }
               
        #endregion

        #region Property
        /// <summary>
        /// Stores the address as two bytes at offsets 20 and 21 of ConfigurationBuffer, in
        /// BitConverter's machine byte order; on a little-endian machine 0x1234 puts 0x34 at 20 and
        /// 0x12 at 21.
        /// </summary>
        public UInt16 BitmapAddress
        {
            get { return BitConverter.ToUInt16(ConfigurationBuffer, 20); }
            set
            {
                byte[] addr = BitConverter.GetBytes(value);
                ConfigurationBuffer[20] = addr[0];
                ConfigurationBuffer[21] = addr[1];
            }
        }

        /// <summary>
        /// The length occupies byte 22, so ConfigurationBuffer must hold at least 23 bytes.
        /// </summary>
        public byte BitmapLen
        {
            get { return ConfigurationBuffer[22]; }
            set
            {
                ConfigurationBuffer[22] = ConfigurationBuffer[22];
                // Values above 96 are ignored, so setting 120 leaves the previous length in place.
                if (value >= 0 & value <= 96)
                    ConfigurationBuffer[22] = value;
            }
        }

        #endregion
       
        /// <summary>
        /// コピー
        /// </summary>
        public override object Clone()
        {
            MemoryStream ms = new MemoryStream();
            BinarySerializer serializer = new BinarySerializer();

            // The copy is made by serializing this node into memory and reading it back as a
            // separate object.
            serializer.Serialize(ms, this);
            // Rewinding is required, or Deserialize would start reading at the end of the written
            // data.
            ms.Position = 0;

            BitmapNode result;


            result = (BitmapNode)serializer.Deserialize(ms);
            ms.Close();

            return result;
        }

    }
}
