/*
 * Describes a product model as an XML-serializable record and turns its comma-separated hex buffer
 * strings into byte arrays. Model, PCB, Rev and FirmwareFile serialize as attributes, and the
 * other properties, including the buffer strings and their sizes, serialize as elements.
 * GetBufferAsString parses one such string into a fixed-size array and can store a Modbus CRC16 in
 * its last two bytes.
 */
using System;
using System.Xml.Serialization;
using LorleLor.Protocols;
using System.Globalization;

namespace PLCSketch.Factory
{
    public class Product
    {
        [XmlAttribute]
        public string Model { get; set; }

        [XmlAttribute]
        public string PCB { get; set; }

        [XmlAttribute]
        public string Rev { get; set; }

        [XmlAttribute]
        public string FirmwareFile { get; set; }

        public string Description { get; set; }

        public string ConfigDeviceBuffer { get; set; }
        public int ConfigDeviceBufferSize { get; set; }

        public string ComBuffer { get; set; }
        public int ComBufferSize { get; set; }

        public string DIBuffer { get; set; }
        public int DIBufferSize { get; set; }

        public string DOBuffer { get; set; }
        public int DOBufferSize { get; set; }

        public string AIBuffer { get; set; }
        public int AIBufferSize { get; set; }

        public string AOBuffer { get; set; }
        public int AOBufferSize { get; set; }

        public string AIFarmBuffer { get; set; }
        public int AIFarmBufferSize { get; set; }

        public string AOFarmBuffer { get; set; }
        public int AOFarmBufferSize { get; set; }

        /// <summary>
        /// Gives ToString non-null Model, Rev and Description, and the revision starts as A.
        /// </summary>
        public Product()
        {
            Model = "";
            PCB = "";
            Description = "";
            Rev = "A";
            ConfigDeviceBuffer = "";
            DIBuffer = "";
            DOBuffer = "";
            AIBuffer = "";
            AOBuffer = "";
            AIFarmBuffer = "";
            AOFarmBuffer = "";
        }

        public override string ToString()
        {
            return Model + " Rev:" + Rev + " (" + Description + ")";
        }

        /// <summary>
        /// Returns exactly size bytes whatever the token count: missing positions stay zero and
        /// tokens beyond size are ignored. Throws if sbuffer is null or a used token is not a hex
        /// byte.
        /// </summary>
        public byte[] GetBufferAsString(int size, string sbuffer, bool calccrc)
        {
            string[] vbuffer = sbuffer.Split(',');
            byte[] buffer = new byte[size];
            
            for (int i = 0; i < size; i++)
            {
                // The last token is never parsed, so a trailing comma is expected. For "01,A0,FF,"
                // and size 5 the split gives four tokens, indices 0 to 2 become 0x01, 0xA0 and
                // 0xFF, and indices 3 and 4 stay zero.
                if (i < (vbuffer.Length - 1))
                    buffer[i] = byte.Parse(vbuffer[i], NumberStyles.HexNumber);
                else
                    buffer[i] = 0;
            }

            if (calccrc)
            {
                // The CRC covers every byte except the final two, which are then overwritten low
                // byte first, so size must be at least 2 here.
                ushort swcrc = Modbus.CRC16(buffer,buffer.Length-2);
                buffer[buffer.Length - 2] = (byte)(swcrc & 0x00ff);
                buffer[buffer.Length - 1] = (byte)((swcrc >> 8) & 0x00ff);
            }

            return buffer;
        }
    }
}
