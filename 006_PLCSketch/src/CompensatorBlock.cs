/*
 * Defines a PLC function block that keeps two byte buffers in step with its pins and settings. Pin
 * addresses, bit masks and a type flag go into fixed offsets of a 26-byte configuration buffer.
 * Fourteen 16-bit default setpoints, seven X/Y point pairs, live in a 28-byte setpoint buffer. The
 * constructor sizes both buffers and seeds the points, CreateForLibrary adds the four pins X, E,
 * EO and Y, and AnalyzePinAndFillCfgBuffer later copies the pins' resolved addresses into the
 * configuration buffer. GetProperties and GenerateHMINode both describe the same setpoint offsets
 * 0 to 26, once as editable properties and once as HMI nodes placed from SetpointsBufferAddress.
 * FillEUX and FillEUY pick unit text and formulas from EURangeX and EURangeY, and GenerateHMINode
 * copies them onto the X and Y pins before building the point nodes that reuse those pins.
 */
using System;
using System.Collections;
using System.Text;
using SelriVo.Designer;
using LorleLor;
using LorleLor.Serialization;
using RalroVio.Controls;
using System.Resources;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class CompensatorBlock : CodeBlock
    {
        /// <summary>
        /// Sub-codes passed to HMIID_SetSubCode in GenerateHMINode. CODE_X is 1 and the following
        /// members count up by one to CODE_YP7 = 16. CODE_E restarts explicitly at 20, so CODE_EO
        /// is 21. The node group itself uses sub-code 0, which no member of this enum takes, so
        /// group and child IDs stay distinct.
        /// </summary>
        public enum Compensator_SUBIDS
        {
            CODE_X = 1, 
            CODE_Y,
            CODE_XP1,
            CODE_YP1,
            CODE_XP2,
            CODE_YP2,
            CODE_XP3,
            CODE_YP3,
            CODE_XP4,
            CODE_YP4,
            CODE_XP5,
            CODE_YP5,
            CODE_XP6,
            CODE_YP6,
            CODE_XP7,
            CODE_YP7,
            CODE_E = 20,
            CODE_EO
        };

        /// <summary>
        /// Pin data type shared by X and Y. The getter reports only X's type, while the setter
        /// writes both pins, so setting through this property keeps them equal. GetProperties
        /// stamps this type on every one of the fourteen point entries, so the points follow the
        /// pins' type as well.
        /// </summary>
        public RalroVio.Controls.Pin.Types XYType
        {
            get
            {
                Pin pin = GetPin("X");
                return pin.Type;
            }

            set
            {
                GetPin("X").Type = value;
                GetPin("Y").Type = value;
            }
        }
        /// <summary>
        /// Unit range that FillEUX matches against App.EUs for the X node. The constructor defaults
        /// it to VNUMBER and CreateForLibrary switches it to NUMBER, and the chosen value decides
        /// which unit text and formulas the X node gets.
        /// </summary>
        [BinSerializable(300)]
        public EU.Ranges EURangeX;
        /// <summary>
        /// Unit range for the Y side, used the same way by FillEUY for the Y node and for every Yp
        /// node. It carries the same defaults as EURangeX.
        /// </summary>
        [BinSerializable(301)]
        public EU.Ranges EURangeY;

        /// <summary>
        /// Size of the configuration buffer in bytes. This class uses these offsets: 8 for the X
        /// pin-type flag, 9-11 for the E address, 12 for the E mask, 13-15 for the X address, 16-18
        /// for the Y address, 19-21 for SetpointAddress, 22-24 for the EO address and 25, the last
        /// byte, for the EO mask.
        /// </summary>
        const int CONFIG_BUFFER = 26;
        /// <summary>
        /// Size of both setpoint buffers: fourteen 2-byte values, Xp1 through Yp7, at the even
        /// offsets 0 to 26.
        /// </summary>
        const int SP_BUFFER = 28;

        /// <summary>
        /// Three-byte address kept at configuration offsets 19-21. The getter reads it back from
        /// the same bytes, so it reflects whatever the setter last wrote.
        /// </summary>
        public override int SetpointAddress
        {
            get
            {
                // The three stored bytes are rebuilt into an int with a zero top byte. On a
                // little-endian host the result therefore lies between 0 and 16777215, so a value
                // of -1 written through the setter reads back as 16777215.
                int add = 19;
                byte[] bytes = new byte[4];
                bytes[0] = PrimitiveModule.ConfigurationBuffer[add];
                bytes[1] = PrimitiveModule.ConfigurationBuffer[add + 1];
                bytes[2] = PrimitiveModule.ConfigurationBuffer[add + 2];
                bytes[3] = 0;
                return System.BitConverter.ToInt32(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 19;
                byte[] bytes;

                // GetBytes follows the host byte order, least significant byte first on
                // little-endian machines. Only the first three bytes are kept, so 0x012345 is
                // stored as 0x45, 0x23, 0x01, and anything above 0xFFFFFF loses its top byte.
                bytes = BitConverter.GetBytes(address);
                PrimitiveModule.ConfigurationBuffer[add] = bytes[0];
                PrimitiveModule.ConfigurationBuffer[add + 1] = bytes[1];
                PrimitiveModule.ConfigurationBuffer[add + 2] = bytes[2];
                return;
            }
        }

        /// <summary>
        /// Shows or hides the E input pin, with true meaning visible. When E is hidden,
        /// AnalyzePinAndFillCfgBuffer points it at the dummy true location instead of a wired
        /// address.
        /// </summary>
        public bool Enable
        {
            get { return !GetPin("E").Hide; }

            set { GetPin("E").Hide = !value; }
        }

        /// <summary>
        /// Shows or hides the EO output pin in the same way. Unlike E, AnalyzePinAndFillCfgBuffer
        /// writes EO's own address and bit whether the pin is hidden or not.
        /// </summary>
        public bool EnableOut
        {
            get { return !GetPin("EO").Hide; }

            set { GetPin("EO").Hide = !value; }
        }

        /// <summary>
        /// Write-only. Stores the E pin address as three bytes at configuration offsets 9-11, using
        /// the same packing and 24-bit range as SetpointAddress.
        /// </summary>
        public int E
        {
            set
            {
                int address = value;
                int add = 9;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.ConfigurationBuffer[add] = bytes[0];
                PrimitiveModule.ConfigurationBuffer[add + 1] = bytes[1];
                PrimitiveModule.ConfigurationBuffer[add + 2] = bytes[2];
                return;
            }
        }

        /// <summary>
        /// Turns a bit number into a one-bit mask at configuration offset 12, so bit 3 gives 0x08.
        /// Only bit numbers 0 to 7 fit, because the shift happens in int and the byte cast keeps
        /// the low eight bits: bit 8 gives 256, which casts to 0.
        /// </summary>
        public byte MaskE
        {
            set { PrimitiveModule.ConfigurationBuffer[12] = (byte)(1 << value); }
        }

        /// <summary>
        /// Write-only. Stores the EO pin address at configuration offsets 22-24, directly after the
        /// SetpointAddress bytes.
        /// </summary>
        public int EO
        {
            set
            {
                int address = value;
                int add = 22;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.ConfigurationBuffer[add] = bytes[0];
                PrimitiveModule.ConfigurationBuffer[add + 1] = bytes[1];
                PrimitiveModule.ConfigurationBuffer[add + 2] = bytes[2];
                return;
            }
        }

        /// <summary>
        /// Mask for EO at offset 25, the buffer's last byte (CONFIG_BUFFER - 1), built the same way
        /// as MaskE. Because the offset is derived from CONFIG_BUFFER, resizing the buffer moves
        /// this byte with it.
        /// </summary>
        public byte MaskEO
        {
            set { PrimitiveModule.ConfigurationBuffer[CONFIG_BUFFER - 1] = (byte)(1 << value); }
        }

        /// <summary>
        /// Write-only. Stores the X pin address at configuration offsets 13-15.
        /// </summary>
        public int X
        {
            set
            {
                int address = value;
                int add = 13;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.ConfigurationBuffer[add] = bytes[0];
                PrimitiveModule.ConfigurationBuffer[add + 1] = bytes[1];
                PrimitiveModule.ConfigurationBuffer[add + 2] = bytes[2];
                return;
            }
        }

        /// <summary>
        /// Write-only. Stores the Y pin address at configuration offsets 16-18, directly after the
        /// X address.
        /// </summary>
        public int Y
        {
            set
            {
                int address = value;
                int add = 16;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.ConfigurationBuffer[add] = bytes[0];
                PrimitiveModule.ConfigurationBuffer[add + 1] = bytes[1];
                PrimitiveModule.ConfigurationBuffer[add + 2] = bytes[2];
                return;
            }
        }

        /// <summary>
        /// Reports that this block offers editable properties, namely the fourteen point entries
        /// built by GetProperties.
        /// </summary>
        public override bool HasProperties()
        {
            return true;
        }

        /// <summary>
        /// First X point, the signed 16-bit value at default-setpoint offsets 0-1. UXp1 reads and
        /// writes the same two bytes as unsigned, so after Xp1 = -1, UXp1 returns 65535.
        /// </summary>
        public short Xp1
        {
            get
            {
                int add = 0;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                // ToInt16 reads the two bytes in host order, which undoes the setter's packing
                // exactly.
                return BitConverter.ToInt16(bytes, 0);
            }

            set
            {
                // The short widens to int and GetBytes returns four bytes. Keeping the first two
                // on a little-endian host stores the exact 16-bit pattern, so -2 becomes 0xFE,
                // 0xFF and 1000 becomes 0xE8, 0x03.
                int address = value;
                int add = 0;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// First Y point, at default-setpoint offsets 2-3. It shares those bytes with UYp1, and the
        /// constructor seeds it with 1000.
        /// </summary>
        public short Yp1
        {
            get
            {
                int add = 2;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToInt16(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 2;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Second X point, at offsets 4-5, shared with UXp2. The constructor seeds it with 1000.
        /// </summary>
        public short Xp2
        {
            get
            {
                int add = 4;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToInt16(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 4;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Second Y point, at offsets 6-7, shared with UYp2. The constructor seeds it with 2000.
        /// </summary>
        public short Yp2
        {
            get
            {
                int add = 6;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToInt16(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 6;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Third X point, at offsets 8-9, shared with UXp3.
        /// </summary>
        public short Xp3
        {
            get
            {
                int add = 8;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToInt16(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 8;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Third Y point, at offsets 10-11, shared with UYp3.
        /// </summary>
        public short Yp3
        {
            get
            {
                int add = 10;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToInt16(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 10;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Fourth X point, at offsets 12-13, shared with UXp4.
        /// </summary>
        public short Xp4
        {
            get
            {
                int add = 12;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToInt16(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 12;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Fourth Y point, at offsets 14-15, shared with UYp4.
        /// </summary>
        public short Yp4
        {
            get
            {
                int add = 14;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToInt16(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 14;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Fifth X point, at offsets 16-17, shared with UXp5.
        /// </summary>
        public short Xp5
        {
            get
            {
                int add = 16;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToInt16(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 16;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Fifth Y point, at offsets 18-19, shared with UYp5.
        /// </summary>
        public short Yp5
        {
            get
            {
                int add = 18;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToInt16(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 18;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Sixth X point, at offsets 20-21, shared with UXp6.
        /// </summary>
        public short Xp6
        {
            get
            {
                int add = 20;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToInt16(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 20;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Sixth Y point, at offsets 22-23, shared with UYp6.
        /// </summary>
        public short Yp6
        {
            get
            {
                int add = 22;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToInt16(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 22;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Seventh X point, at offsets 24-25, shared with UXp7.
        /// </summary>
        public short Xp7
        {
            get
            {
                int add = 24;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToInt16(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 24;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Seventh Y point, at offsets 26-27, the last two bytes of the 28-byte buffer. Any point
        /// added after it would need SP_BUFFER to grow.
        /// </summary>
        public short Yp7
        {
            get
            {
                int add = 26;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToInt16(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 26;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Unsigned view of offsets 0-1, the same bytes as Xp1. Writing 40000 here makes Xp1 read
        /// 40000 - 65536 = -25536.
        /// </summary>
        public ushort UXp1
        {
            get
            {
                int add = 0;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToUInt16(bytes, 0);
            }

            set
            {
                // A ushort widens to int without a sign, so every value up to 65535 fits in the
                // two kept bytes; 65535 is stored as 0xFF, 0xFF.
                int address = value;
                int add = 0;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Unsigned view of offsets 2-3, the same bytes as Yp1.
        /// </summary>
        public ushort UYp1
        {
            get
            {
                int add = 2;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToUInt16(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 2;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Unsigned view of offsets 4-5, the same bytes as Xp2.
        /// </summary>
        public ushort UXp2
        {
            get
            {
                int add = 4;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToUInt16(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 4;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Unsigned view of offsets 6-7, the same bytes as Yp2.
        /// </summary>
        public ushort UYp2
        {
            get
            {
                int add = 6;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToUInt16(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 6;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Unsigned view of offsets 8-9, the same bytes as Xp3.
        /// </summary>
        public ushort UXp3
        {
            get
            {
                int add = 8;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToUInt16(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 8;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Unsigned view of offsets 10-11, the same bytes as Yp3.
        /// </summary>
        public ushort UYp3
        {
            get
            {
                int add = 10;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToUInt16(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 10;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Unsigned view of offsets 12-13, the same bytes as Xp4.
        /// </summary>
        public ushort UXp4
        {
            get
            {
                int add = 12;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToUInt16(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 12;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Unsigned view of offsets 14-15, the same bytes as Yp4.
        /// </summary>
        public ushort UYp4
        {
            get
            {
                int add = 14;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToUInt16(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 14;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Unsigned view of offsets 16-17, the same bytes as Xp5.
        /// </summary>
        public ushort UXp5
        {
            get
            {
                int add = 16;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToUInt16(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 16;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Unsigned view of offsets 18-19, the same bytes as Yp5.
        /// </summary>
        public ushort UYp5
        {
            get
            {
                int add = 18;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToUInt16(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 18;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Unsigned view of offsets 20-21, the same bytes as Xp6.
        /// </summary>
        public ushort UXp6
        {
            get
            {
                int add = 20;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToUInt16(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 20;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Unsigned view of offsets 22-23, the same bytes as Yp6.
        /// </summary>
        public ushort UYp6
        {
            get
            {
                int add = 22;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToUInt16(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 22;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Unsigned view of offsets 24-25, the same bytes as Xp7.
        /// </summary>
        public ushort UXp7
        {
            get
            {
                int add = 24;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToUInt16(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 24;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Unsigned view of offsets 26-27, the same bytes as Yp7, and the last pair in the buffer.
        /// </summary>
        public ushort UYp7
        {
            get
            {
                int add = 26;
                byte[] bytes = new byte[2];

                bytes[0] = PrimitiveModule.DefaultSetpointBuffer[add];
                bytes[1] = PrimitiveModule.DefaultSetpointBuffer[add + 1];

                return BitConverter.ToUInt16(bytes, 0);
            }

            set
            {
                int address = value;
                int add = 26;
                byte[] bytes;

                bytes = BitConverter.GetBytes(address);

                PrimitiveModule.DefaultSetpointBuffer[add] = bytes[0];
                PrimitiveModule.DefaultSetpointBuffer[add + 1] = bytes[1];
                return;
            }
        }

        /// <summary>
        /// Returns the block period in milliseconds: the PLC cycle, raised to at least 2, times
        /// Cycles + 1. A 10 ms cycle with Cycles = 0 gives 10, and a 1 ms cycle with Cycles = 2
        /// gives 2 * 3 = 6. GenerateHMINode multiplies this result by 50 to get its sampling time.
        /// </summary>
        public int CompensatorLoopMilliseconds()
        {
            // The floor of 2 keeps the period non-zero even when PLCCycle casts to 0 or 1.
            int interval = Math.Max((int)PLCCycle(), 2);
            return interval * (Cycles + 1);
        }

        public CompensatorBlock()
        {
            PrimitiveModule.ISC = 17;

            // Both buffers are allocated here, so every offset setter, including the point
            // assignments at the end of this constructor, relies on this code running first.
            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];

            // The default and field setpoint buffers get the same 28-byte size. Only the default
            // buffer is written by the Xp/Yp and UXp/UYp properties.
            PrimitiveModule.DefaultSetpointBuffer = new byte[SP_BUFFER];
            PrimitiveModule.FieldSetpointBuffer = new byte[SP_BUFFER];

            // With VNUMBER, FillEUX and FillEUY produce a plain number with no unit and no
            // decimals, unless App.EUs holds an entry whose range matches first.
            EURangeX = EU.Ranges.VNUMBER;
            EURangeY = EU.Ranges.VNUMBER;

            // Scheduling fields inherited from CodeBlock start cleared. Because Cycles is 0,
            // CompensatorLoopMilliseconds initially equals the clamped PLC cycle.
            Mask = 0;
            MaskAddress = 0;
            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
            TimeToRun = 1900;

            Help1 = "intro_Compensator.htm";
            Help2 = "configuration_Compensator.htm";
            Help3 = "setpoints_Compensator.htm";

            // Seeds a default curve through the points (0, 1000) and (1000, 2000). The remaining
            // five pairs start at zero.
            Xp1 = 0;
            Yp1 = 1000;
            Xp2 = 1000;
            Yp2 = 2000;
            Xp3 = 0;
            Yp3 = 0;
            Xp4 = 0;
            Yp4 = 0;
            Xp5 = 0;
            Yp5 = 0;
            Xp6 = 0;
            Yp6 = 0;
            Xp7 = 0;
            Yp7 = 0;
        }

        /// <summary>
        /// Builds a block ready for the library: a new instance plus its four pins, image, shape,
        /// name and NUMBER unit ranges. Other members look the pins up by the names X, E, EO and Y,
        /// so those names must stay as given here.
        /// </summary>
        public static CompensatorBlock CreateForLibrary()
        {
            CompensatorBlock newblock = new CompensatorBlock();

            // Replaces the pin list with a new one that holds exactly the four pins added below.
            newblock.Pins = new ArrayList();

            newblock.Pins.Clear();
            // X and Y are created as PULSE pins. AnalyzePinAndFillCfgBuffer turns X's type into
            // the flag at configuration offset 8, and XYType can change both pins together.
            newblock.Pins.Add(new Pin("X", Pin.Types.PULSE, false, 1, 0, Pin.PinType.DUMMY));
            newblock.Pins.Add(new Pin("E", Pin.Types.DIGITAL, false, 3, 0, Pin.PinType.DUMMY)); 
            newblock.Pins.Add(new Pin("EO", Pin.Types.DIGITAL, true, 3, 3, Pin.PinType.DUMMY)); 
            newblock.Pins.Add(new Pin("Y", Pin.Types.PULSE, true, 1, 3, Pin.PinType.DUMMY));

            newblock.ImageResource = "IMG_COMPENSATOR";
            // Offset 8 is set here, but AnalyzePinAndFillCfgBuffer overwrites it with 0 or 1 from
            // the X pin type whenever it runs.
            newblock.PrimitiveModule.ConfigurationBuffer[8] = 5;

            newblock.BlockShape = RalroVio.Controls.Drawable.BlockShapes.RECTANGLE;
            newblock.Name = "Compens?";

            // Library blocks use NUMBER in place of the constructor's VNUMBER. FillEUX and FillEUY
            // have no built-in rule for NUMBER, so without a matching App.EUs entry they leave the
            // node's unit fields unchanged.
            newblock.EURangeX = EU.Ranges.NUMBER;
            newblock.EURangeY = EU.Ranges.NUMBER;

            return newblock;
        }

        /// <summary>
        /// Lists the fourteen points as setpoint-area properties, in the order Xp1, Yp1 and so on
        /// through Xp7, Yp7. Each Address equals the byte offset used by the matching Xp/Yp
        /// property and by GenerateHMINode, so a change to one layout must be made in all three.
        /// </summary>
        public override ArrayList GetProperties()
        {
            ArrayList list = new ArrayList();

            Property prop;

            // X points take their unit data from the X pin, and Y points from the Y pin, through
            // FillEU.
            Pin pinx = GetPin("X");
            Pin piny = GetPin("Y");

            #region Xp1
            prop = new Property();
            prop.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
            prop.Name = "Xp1";
            prop.Address = 0;
            // Every point gets XYType, which is the X pin's type at the moment this runs.
            prop.Type = XYType;
            prop.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
            prop.FillEU(pinx);

            list.Add(prop);
            #endregion

            #region Yp1
            prop = new Property();
            prop.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
            prop.Name = "Yp1";
            prop.Address = 2;
            prop.Type = XYType;
            prop.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP"); ;
            prop.FillEU(piny);

            list.Add(prop);
            #endregion

            #region Xp2
            prop = new Property();
            prop.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
            prop.Name = "Xp2";
            prop.Address = 4;
            prop.Type = XYType;
            prop.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
            prop.FillEU(pinx);

            list.Add(prop);
            #endregion

            #region Yp2
            prop = new Property();
            prop.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
            prop.Name = "Yp2";
            prop.Address = 6;
            prop.Type = XYType;
            prop.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
            prop.FillEU(piny);

            list.Add(prop);
            #endregion

            #region Xp3
            prop = new Property();
            prop.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
            prop.Name = "Xp3";
            prop.Address = 8;
            prop.Type = XYType;
            prop.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
            prop.FillEU(pinx);

            list.Add(prop);
            #endregion

            #region Yp3
            prop = new Property();
            prop.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
            prop.Name = "Yp3";
            prop.Address = 10;
            prop.Type = XYType;
            prop.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
            prop.FillEU(piny);

            list.Add(prop);
            #endregion

            #region Xp4
            prop = new Property();
            prop.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
            prop.Name = "Xp4";
            prop.Address = 12;
            prop.Type = XYType;
            prop.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
            prop.FillEU(pinx);

            list.Add(prop);
            #endregion

            #region Yp4
            prop = new Property();
            prop.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
            prop.Name = "Yp4";
            prop.Address = 14;
            prop.Type = XYType;
            prop.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
            prop.FillEU(piny);

            list.Add(prop);
            #endregion

            #region Xp5
            prop = new Property();
            prop.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
            prop.Name = "Xp5";
            prop.Address = 16;
            prop.Type = XYType;
            prop.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
            prop.FillEU(pinx);

            list.Add(prop);
            #endregion

            #region Yp5
            prop = new Property();
            prop.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
            prop.Name = "Yp5";
            prop.Address = 18;
            prop.Type = XYType;
            prop.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
            prop.FillEU(piny);

            list.Add(prop);
            #endregion

            #region Xp6
            prop = new Property();
            prop.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
            prop.Name = "Xp6";
            prop.Address = 20;
            prop.Type = XYType;
            prop.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
            prop.FillEU(pinx);

            list.Add(prop);
            #endregion

            #region Yp6
            prop = new Property();
            prop.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
            prop.Name = "Yp6";
            prop.Address = 22;
            prop.Type = XYType;
            prop.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
            prop.FillEU(piny);

            list.Add(prop);
            #endregion

            #region Xp7
            prop = new Property();
            prop.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
            prop.Name = "Xp7";
            prop.Address = 24;
            prop.Type = XYType;
            prop.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
            prop.FillEU(pinx);

            list.Add(prop);
            #endregion

            #region Yp7
            prop = new Property();
            prop.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
            prop.Name = "Yp7";
            // CONFIG_BUFFER is 26, which is also Yp7's setpoint offset. This entry follows that
            // constant rather than a literal, so resizing the configuration buffer would move it.
            prop.Address = CONFIG_BUFFER;
            prop.Type = XYType;
            prop.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
            prop.FillEU(piny);

            list.Add(prop);
            #endregion

            return list;
        }

        /// <summary>
        /// Copies the pins' resolved addresses and bits into the configuration buffer. It uses
        /// whatever AbsoluteAddress and Bit each pin holds at the time of the call, so those must
        /// already be set.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            Pin pin = GetPin("X");
            X = pin.AbsoluteAddress;

            Y = GetPin("Y").AbsoluteAddress;

            // Offset 8 records the X pin's type: 0 for a PULSE pin, 1 for any other type.
            if (pin.Type == Pin.Types.PULSE)
            {
                PrimitiveModule.ConfigurationBuffer[8] = 0;
            }
            else
            {
                PrimitiveModule.ConfigurationBuffer[8] = 1;
            }

            pin = GetPin("E");

            // A hidden enable pin is redirected to DummyTrueAddress and DummyTrueBit from the base
            // class. The pin object itself is changed, not only the buffer, so the redirect
            // remains after this call.
            if (pin.Hide)
            {
                pin.AbsoluteAddress = DummyTrueAddress;
                pin.Bit = DummyTrueBit;
            }

            // E and its mask are written after the possible redirect, so a hidden E stores the
            // dummy location.
            E = pin.AbsoluteAddress;
            MaskE = pin.Bit;

            pin = GetPin("EO");

            // EO gets no redirect: its address and bit go in unchanged, even when the pin is
            // hidden.
            EO = pin.AbsoluteAddress;
            MaskEO = pin.Bit;
        }


        /// <summary>
        /// Builds the HMI node group for this block. It holds two read-only nodes for the live X
        /// and Y pins, followed by fourteen read/write nodes for the points. Every node is tagged
        /// with the PLC's UniqueID, this block's UniqueID and a sub-code from Compensator_SUBIDS.
        /// </summary>
        public override HMINodeGroup GenerateHMINode(PLC plc, bool page, HMI.ExportTypes type)
        {
            HMINodeGroup nodegroup = new HMINodeGroup(Name);


            HMINode.HMIID_SetPLCCode(ref nodegroup.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref nodegroup.HMIID, UniqueID);
            // Sub-code 0 identifies the group itself; the child nodes use 1 to 16.
            HMINode.HMIID_SetSubCode(ref nodegroup.HMIID, 0);



            nodegroup.Category = HMI.Categories.COMPENSATOR_NODE;

            nodegroup.Syncronize = true;

            // Every node samples once per fifty block periods, so a 10 ms period gives 500.
            int sampling_time = CompensatorLoopMilliseconds() * 50;

            // The group's XAML is a parametrized plot template that receives the block's Remark.
            nodegroup.Xaml = XamlCreator.GetParametrizedXaml(
                XamlCreator.ObjType.COMPENSATOR_PLOT,
                Remark);


            HMIAnalogNode newanalognode;

            Pin pinx = GetPin("X");

            newanalognode = new HMIAnalogNode();

            HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)CompensatorBlock.Compensator_SUBIDS.CODE_X);
            newanalognode.Export = true;

            newanalognode.Name = "X";
            newanalognode.AccessRights = HMI.AccessRights.READABLE;
            newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_X");
            newanalognode.SamplingTime = sampling_time;
            newanalognode.Code = plc.Code;

            // FillAnalogNode first fills the node from the X pin. FillEUX then overrides the unit
            // fields from EURangeX wherever one of its rules applies.
            FillAnalogNode(ref newanalognode, ref pinx);

            FillEUX(newanalognode);

            // Unit, formulas and digits are copied back onto the X pin. This happens before the Xp
            // nodes below pass the same pin to FillAnalogNode.
            pinx.EU = newanalognode.EU;
            pinx.Formula = newanalognode.Formula;
            pinx.InvFormula = newanalognode.InvFormula;
            pinx.Digits = newanalognode.Digits;

            CodeBlock.FillBlockAnalogNodeXaml(newanalognode, type, this);

            nodegroup.AddNode(newanalognode);


            Pin piny = GetPin("Y");

            newanalognode = new HMIAnalogNode();

            HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)CompensatorBlock.Compensator_SUBIDS.CODE_Y);
            newanalognode.Export = true;

            newanalognode.Name = "Y";
            newanalognode.AccessRights = HMI.AccessRights.READABLE;
            newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_Y");
            newanalognode.Code = plc.Code;
            newanalognode.SamplingTime = sampling_time;

            // The Y node is built the same way from the Y pin, with FillEUY applying EURangeY.
            FillAnalogNode(ref newanalognode, ref piny);

            FillEUY(newanalognode);

            // These values are written to the Y pin before the Yp nodes below use the same pin.
            piny.EU = newanalognode.EU;
            piny.Formula = newanalognode.Formula;
            piny.InvFormula = newanalognode.InvFormula;
            piny.Digits = newanalognode.Digits;

            CodeBlock.FillBlockAnalogNodeXaml(newanalognode, type, this);


            nodegroup.AddNode(newanalognode);

            #region Xp1
            newanalognode = new HMIAnalogNode();

            HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)CompensatorBlock.Compensator_SUBIDS.CODE_XP1);
            newanalognode.Export = true;


            newanalognode.Name = "Xp1";

            newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
            newanalognode.Code = plc.Code;
            // Point nodes are readable and writeable, unlike the read-only X and Y nodes above.
            newanalognode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;

            // The Xp nodes get no FillEUX call after FillAnalogNode, so their unit fields come
            // from that call with the X pin alone. The Yp nodes below add a FillEUY call.
            FillAnalogNode(ref newanalognode, ref pinx);

            // Set after FillAnalogNode, so this is the address the node keeps. Xp1 sits at offset
            // 0 of the setpoint buffer, matching the Xp1 property.
            newanalognode.Address = this.PrimitiveModule.SetpointsBufferAddress;
            newanalognode.SamplingTime = sampling_time;

            CodeBlock.FillBlockAnalogNodeXaml(newanalognode, type, this);

            nodegroup.AddNode(newanalognode);

            #endregion

            #region Yp1
            newanalognode = new HMIAnalogNode();

            HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)CompensatorBlock.Compensator_SUBIDS.CODE_YP1);
            newanalognode.Export = true;

            newanalognode.Name = "Yp1";
            newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
            newanalognode.Code = plc.Code;
            newanalognode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;

            FillAnalogNode(ref newanalognode, ref piny);
            FillEUY(newanalognode);

            // Offset 2 matches Yp1. Each later node adds 2, ending at 26 for Yp7.
            newanalognode.Address = this.PrimitiveModule.SetpointsBufferAddress + 2;
            newanalognode.SamplingTime = sampling_time;

            CodeBlock.FillBlockAnalogNodeXaml(newanalognode, type, this);

            nodegroup.AddNode(newanalognode);

            #endregion

            #region Xp2
            newanalognode = new HMIAnalogNode();

            HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)CompensatorBlock.Compensator_SUBIDS.CODE_XP2);
            newanalognode.Export = true;

            newanalognode.Name = "Xp2";
            newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
            newanalognode.Code = plc.Code;
            newanalognode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;

            FillAnalogNode(ref newanalognode, ref pinx);

            newanalognode.Address = this.PrimitiveModule.SetpointsBufferAddress + 4;
            newanalognode.SamplingTime = sampling_time;

            CodeBlock.FillBlockAnalogNodeXaml(newanalognode, type, this);

            nodegroup.AddNode(newanalognode);

            #endregion

            #region Yp2
            newanalognode = new HMIAnalogNode();

            HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)CompensatorBlock.Compensator_SUBIDS.CODE_YP2);
            newanalognode.Export = true;

            newanalognode.Name = "Yp2";
            newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
            newanalognode.Code = plc.Code;
            newanalognode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;

            FillAnalogNode(ref newanalognode, ref piny);
            FillEUY(newanalognode);

            // Offset 6 matches Yp2. The Y nodes stay on the odd pair positions 2, 6, 10 and
            // onward, and the X nodes on 0, 4, 8 and onward.
            newanalognode.Address = this.PrimitiveModule.SetpointsBufferAddress + 6;
            newanalognode.SamplingTime = sampling_time;

            CodeBlock.FillBlockAnalogNodeXaml(newanalognode, type, this);

            nodegroup.AddNode(newanalognode);
            #endregion

            #region Xp3
            newanalognode = new HMIAnalogNode();

            HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)CompensatorBlock.Compensator_SUBIDS.CODE_XP3);
            newanalognode.Export = true;

            newanalognode.Name = "Xp3";
            newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
            newanalognode.Code = plc.Code;
            newanalognode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;

            FillAnalogNode(ref newanalognode, ref pinx);

            newanalognode.Address = this.PrimitiveModule.SetpointsBufferAddress + 8;
            newanalognode.SamplingTime = sampling_time;

            CodeBlock.FillBlockAnalogNodeXaml(newanalognode, type, this);

            nodegroup.AddNode(newanalognode);
            #endregion

            #region Yp3
            newanalognode = new HMIAnalogNode();

            HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)CompensatorBlock.Compensator_SUBIDS.CODE_YP3);
            newanalognode.Export = true;

            newanalognode.Name = "Yp3";
            newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
            newanalognode.Code = plc.Code;
            newanalognode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;

            FillAnalogNode(ref newanalognode, ref piny);
            FillEUY(newanalognode);

            newanalognode.Address = this.PrimitiveModule.SetpointsBufferAddress + 10;
            newanalognode.SamplingTime = sampling_time;

            CodeBlock.FillBlockAnalogNodeXaml(newanalognode, type, this);

            nodegroup.AddNode(newanalognode);
            #endregion

            #region Xp4
            newanalognode = new HMIAnalogNode();

            HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)CompensatorBlock.Compensator_SUBIDS.CODE_XP4);
            newanalognode.Export = true;

            newanalognode.Name = "Xp4";
            newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
            newanalognode.Code = plc.Code;
            newanalognode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;

            FillAnalogNode(ref newanalognode, ref pinx);

            newanalognode.Address = this.PrimitiveModule.SetpointsBufferAddress + 12;
            newanalognode.SamplingTime = sampling_time;

            CodeBlock.FillBlockAnalogNodeXaml(newanalognode, type, this);

            nodegroup.AddNode(newanalognode);
            #endregion

            #region Yp4
            newanalognode = new HMIAnalogNode();

            HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)CompensatorBlock.Compensator_SUBIDS.CODE_YP4);
            newanalognode.Export = true;

            newanalognode.Name = "Yp4";
            newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
            newanalognode.Code = plc.Code;
            newanalognode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;

            FillAnalogNode(ref newanalognode, ref piny);
            FillEUY(newanalognode);

            newanalognode.Address = this.PrimitiveModule.SetpointsBufferAddress + 14;
            newanalognode.SamplingTime = sampling_time;

            CodeBlock.FillBlockAnalogNodeXaml(newanalognode, type, this);

            nodegroup.AddNode(newanalognode);
            #endregion

            #region Xp5
            newanalognode = new HMIAnalogNode();

            HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)CompensatorBlock.Compensator_SUBIDS.CODE_XP5);
            newanalognode.Export = true;

            newanalognode.Name = "Xp5";
            newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
            newanalognode.Code = plc.Code;
            newanalognode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;

            FillAnalogNode(ref newanalognode, ref pinx);

            newanalognode.Address = this.PrimitiveModule.SetpointsBufferAddress + 16;
            newanalognode.SamplingTime = sampling_time;

            CodeBlock.FillBlockAnalogNodeXaml(newanalognode, type, this);

            nodegroup.AddNode(newanalognode);
            #endregion

            #region Yp5
            newanalognode = new HMIAnalogNode();

            HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)CompensatorBlock.Compensator_SUBIDS.CODE_YP5);
            newanalognode.Export = true;

            newanalognode.Name = "Yp5";
            newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
            newanalognode.Code = plc.Code;
            newanalognode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;

            FillAnalogNode(ref newanalognode, ref piny);
            FillEUY(newanalognode);

            newanalognode.Address = this.PrimitiveModule.SetpointsBufferAddress + 18;
            newanalognode.SamplingTime = sampling_time;

            CodeBlock.FillBlockAnalogNodeXaml(newanalognode, type, this);

            nodegroup.AddNode(newanalognode);
            #endregion

            #region Xp6
            newanalognode = new HMIAnalogNode();

            HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)CompensatorBlock.Compensator_SUBIDS.CODE_XP6);
            newanalognode.Export = true;

            newanalognode.Name = "Xp6";
            newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
            newanalognode.Code = plc.Code;
            newanalognode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;

            FillAnalogNode(ref newanalognode, ref pinx);

            newanalognode.Address = this.PrimitiveModule.SetpointsBufferAddress + 20;
            newanalognode.SamplingTime = sampling_time;

            CodeBlock.FillBlockAnalogNodeXaml(newanalognode, type, this);

            nodegroup.AddNode(newanalognode);
            #endregion

            #region Yp6
            newanalognode = new HMIAnalogNode();

            HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)CompensatorBlock.Compensator_SUBIDS.CODE_YP6);
            newanalognode.Export = true;

            newanalognode.Name = "Yp6";
            newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
            newanalognode.Code = plc.Code;
            newanalognode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;

            FillAnalogNode(ref newanalognode, ref piny);
            FillEUY(newanalognode);

            newanalognode.Address = this.PrimitiveModule.SetpointsBufferAddress + 22;
            newanalognode.SamplingTime = sampling_time;

            CodeBlock.FillBlockAnalogNodeXaml(newanalognode, type, this);

            nodegroup.AddNode(newanalognode);
            #endregion

            #region Xp7
            newanalognode = new HMIAnalogNode();

            HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)CompensatorBlock.Compensator_SUBIDS.CODE_XP7);
            newanalognode.Export = true;

            newanalognode.Name = "Xp7";
            newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
            newanalognode.Code = plc.Code;
            newanalognode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;

            FillAnalogNode(ref newanalognode, ref pinx);

            newanalognode.Address = this.PrimitiveModule.SetpointsBufferAddress + 24;
            newanalognode.SamplingTime = sampling_time;

            CodeBlock.FillBlockAnalogNodeXaml(newanalognode, type, this);

            nodegroup.AddNode(newanalognode);
            #endregion

            #region Yp7
            newanalognode = new HMIAnalogNode();

            HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)CompensatorBlock.Compensator_SUBIDS.CODE_YP7);
            newanalognode.Export = true;

            newanalognode.Name = "Yp7";
            newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
            newanalognode.Code = plc.Code;
            newanalognode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;

            FillAnalogNode(ref newanalognode, ref piny);
            FillEUY(newanalognode);

            // Offset 26, the final pair in the 28-byte setpoint buffer.
            newanalognode.Address = this.PrimitiveModule.SetpointsBufferAddress + 26;
            newanalognode.SamplingTime = sampling_time;
            CodeBlock.FillBlockAnalogNodeXaml(newanalognode, type, this);

            nodegroup.AddNode(newanalognode);
            #endregion

            nodegroup.Remark = Remark;

            // A group with an empty remark is labelled with its name instead. The page flag is
            // passed through to SetDisplayString.
            if (nodegroup.Remark == "")
                nodegroup.SetDisplayString(nodegroup.Name, page);
            else
                nodegroup.SetDisplayString(nodegroup.Remark, page);

            // Each node displays its Name. StartData1 is set to 40 when page is true, or 20
            // otherwise, minus the length of the node's standard display string. A 12-character
            // string gives 28 on a page and 8 elsewhere, and a string longer than the chosen
            // number gives a negative value.
            foreach (HMINode node in nodegroup.Nodes)
            {
                string displaystring = node.GetStandardDisplayString();

                node.DisplayString = node.Name;

                if (page)
                    node.StartData1 = 40 - displaystring.Length;
                else
                    node.StartData1 = 20 - displaystring.Length;
            }

            return nodegroup;
        }

        /// <summary>
        /// Chooses unit text and formulas for a node from EURangeX. The first App.EUs entry with
        /// that range wins. Failing that, VPERCENTUAL and VNUMBER have built-in rules, and any
        /// other range leaves the node's fields as they were.
        /// </summary>
        private void FillEUX(HMIAnalogNode newanalognode)
        {
            EU euchosen = null;

            foreach (EU eu in App.EUs)
            {
                if (eu.Range == EURangeX)
                {
                    euchosen = eu;
                    break;
                }
            }

            if (euchosen != null)
            {
                // The matched entry's UnitY, FormulaY and FormulaYInv are used here, with one
                // decimal digit.
                newanalognode.EU = euchosen.UnitY;
                newanalognode.Formula = euchosen.FormulaY;
                newanalognode.InvFormula = euchosen.FormulaYInv;
                newanalognode.Digits = 1;
            }
            else if (EURangeX == EU.Ranges.VPERCENTUAL)
            {
                newanalognode.EU = "%";
                // Percent scaling over a 16-bit raw value: raw 65535 shows as 100.0 and raw 32768
                // as about 50.0. InvFormula multiplies by the same factor, so the two formulas are
                // exact inverses.
                newanalognode.Formula = "Me/655.35";
                newanalognode.InvFormula = "Me*655.35";
                newanalognode.Digits = 1;
            }
            else if (EURangeX == EU.Ranges.VNUMBER)
            {
                // Plain numbers get an empty unit, no formulas and no decimals.
                newanalognode.EU = "";
                newanalognode.Formula = "";
                newanalognode.InvFormula = "";
                newanalognode.Digits = 0;
            }
        }

        /// <summary>
        /// Makes the same three-step choice as FillEUX, but driven by EURangeY. It is used for the
        /// Y node and for every Yp node.
        /// </summary>
        private void FillEUY(HMIAnalogNode newanalognode)
        {
            EU euchosen = null;

            foreach (EU eu in App.EUs)
            {
                if (eu.Range == EURangeY)
                {
                    euchosen = eu;
                    break;
                }
            }

            if (euchosen != null)
            {
                newanalognode.EU = euchosen.UnitY;
                newanalognode.Formula = euchosen.FormulaY;
                newanalognode.InvFormula = euchosen.FormulaYInv;
                newanalognode.Digits = 1;
            }
            else if (EURangeY == EU.Ranges.VPERCENTUAL)
            {
                newanalognode.EU = "%";
                newanalognode.Formula = "Me/655.35";
                newanalognode.InvFormula = "Me*655.35";
                newanalognode.Digits = 1;
            }
            else if (EURangeY == EU.Ranges.VNUMBER)
            {
                newanalognode.EU = "";
                newanalognode.Formula = "";
                newanalognode.InvFormula = "";
                newanalognode.Digits = 0;
            }
        }

        /// <summary>
        /// Empty override: this block takes no pin data from the HMI.
        /// </summary>
        public override void FillPinsbyHMI()
        {

        }
    }
}
