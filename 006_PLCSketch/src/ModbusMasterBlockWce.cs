/*
 * Defines a function block that runs a Modbus master exchange, configured through a 54-byte buffer
 * in PrimitiveModule. Typed properties read and write fixed offsets of that buffer, and setting FC
 * also chooses which of the X and Y pins is visible. AnalyzePinAndFillCfgBuffer turns pin
 * addresses and bits into buffer fields, taking the transfer direction from whether X is visible.
 * CreateForLibrary builds the default instance with four pins, and GetProperties exposes four
 * read-only work-buffer counters.
 */
using System.Collections;

using RalroVio.Controls;

using PLCSketch.Resources;

namespace PLCSketch
{
    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class ModbusMasterBlockWce : CodeBlockWce
    {
        #region Private Members

        /// <summary>
        /// Configuration offsets: 20 FC, 21 flag bits 0 to 3 (Write, WriteOnChange,
        /// UseEnableAsTrigger, BooleanXY), 22 Channel, 24 to 27 AddressXY. Then 28 to 31
        /// SlaveRegister, 32 and 33 nBytes, 34 and 35 SlaveCode, 40 and 41 LoopCycles, 42 to 45 E,
        /// 46 MaskE, 47 to 50 YGood, 51 MaskYGood, 52 BitNumber, 53 MaskXY. LenVariableWorkBuffer
        /// adds this same count to the base length.
        /// </summary>
        const int CONFIG_BUFFER = 54;

        #endregion

        #region CodeBlockWce Implementation

        public override bool VariableWorkBuffer()
        {
            return true;
        }

        public override int LenVariableWorkBuffer()
        {
            return base.LenVariableWorkBuffer() + CONFIG_BUFFER;
        }

        #endregion

        #region CodeBlock Implementation

        public override bool HasProperties()
        {
            return true;
        }

        /// <summary>
        /// Appends four read-only diagnostics after the base properties. Their addresses 28, 30, 32
        /// and 36 lie in the work-buffer area, not the configuration buffer. The two Int16 and two
        /// Int32 values fill offsets 28 to 39.
        /// </summary>
        public override ArrayList GetProperties()
        {
            ArrayList arr = new ArrayList();

            arr.AddRange(base.GetProperties());

            Property prop = new Property();

            // Stato
            prop.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
            prop.Name = "MState";
            prop.Address = 28;
            prop.Type = Pin.Types.Int16;
            prop.ReadOnly = true;
            prop.Remark = ResStrings.STRING_MB_MSTATE;
            arr.Add(prop);

            // ERC
            prop = new Property();
            prop.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
            prop.Name = "ErrCode";
            prop.Address = 30;
            prop.Type = Pin.Types.Int16;
            prop.ReadOnly = true;
            prop.Remark = ResStrings.STRING_MB_ERRORCODE;
            arr.Add(prop);

            // Calls
            prop = new Property();
            prop.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
            prop.Name = "Calls";
            prop.Address = 32;
            prop.Type = Pin.Types.Int32;
            prop.ReadOnly = true;
            prop.Remark = ResStrings.STRING_MB_CALLS;
            arr.Add(prop);

            // ErrorCalls
            prop = new Property();
            prop.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
            prop.Name = "Errors";
            prop.Address = 36;
            prop.Type = Pin.Types.Int32;
            prop.ReadOnly = true;
            prop.Remark = ResStrings.STRING_MB_CALLSWITHERROR;
            arr.Add(prop);

            return arr;
        }
        #endregion

        #region Configuration properties
        /// <summary>
        /// Write-only, like E and YGood: the four bytes of value go to offsets 24 to 27 in host
        /// byte order.
        /// </summary>
        public int AddressXY
        {
            set
            {
                int i = 24;
                byte[] val = System.BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = val[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = val[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = val[2];
                PrimitiveModule.ConfigurationBuffer[i + 3] = val[3];
            }
        }

        public byte MaskXY
        {
            set
            {
                // Stores a one-bit mask, not the bit number, so bit 3 gives 0x08. Only bit numbers
                // 0 to 7 fit: 8 gives 256, which the byte cast turns into 0. MaskE and MaskYGood
                // work the same way.
                PrimitiveModule.ConfigurationBuffer[53] = (byte)(1 << value);
            }
        }

        public int E
        {
            set
            {
                int i = 42;
                byte[] val = System.BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = val[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = val[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = val[2];
                PrimitiveModule.ConfigurationBuffer[i + 3] = val[3];
            }
        }

        public byte MaskE
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[46] = (byte)(1 << value);
            }
        }

        public int YGood
        {
            set
            {
                int i = 47;
                byte[] val = System.BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = val[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = val[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = val[2];
                PrimitiveModule.ConfigurationBuffer[i + 3] = val[3];
            }
        }

        public byte MaskYGood
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[51] = (byte)(1 << value);
            }
        }

        public bool Write
        {
            get
            {
                // Bit 0 of flag byte 21. Each flag setter changes only its own bit, with OR or an
                // AND mask.
                return (PrimitiveModule.ConfigurationBuffer[21] & 0x01) == 0x01;
            }
            set
            {
                if (value == true)
                    PrimitiveModule.ConfigurationBuffer[21] |= 0x01;
                else
                    PrimitiveModule.ConfigurationBuffer[21] &= 0xFE;
            }
        }

        public bool WriteOnChange
        {
            get
            {
                return (PrimitiveModule.ConfigurationBuffer[21] & 0x02) == 0x02;
            }
            set
            {
                if (value == true)
                    PrimitiveModule.ConfigurationBuffer[21] |= 0x02;
                else
                    PrimitiveModule.ConfigurationBuffer[21] &= 0xFD;
            }
        }
        public bool UseEnableAsTrigger
        {
            get
            {
                return (PrimitiveModule.ConfigurationBuffer[21] & 0x04) == 0x04;
            }
            set
            {
                if (value == true)
                    PrimitiveModule.ConfigurationBuffer[21] |= 0x04;
                else
                    PrimitiveModule.ConfigurationBuffer[21] &= 0xFB;
            }
        }
        public bool BooleanXY
        {
            get
            {
                return (PrimitiveModule.ConfigurationBuffer[21] & 0x08) == 0x08;
            }
            set
            {
                if (value == true)
                    PrimitiveModule.ConfigurationBuffer[21] |= 0x08;
                else
                    PrimitiveModule.ConfigurationBuffer[21] &= 0xF7;
            }
        }
        public byte FC
        {
            get
            {
                return PrimitiveModule.ConfigurationBuffer[20];
            }
            set
            {
                PrimitiveModule.ConfigurationBuffer[20] = value;

                // Codes 0x03, 0x04 and 0x65 hide X and show Y. Codes 0x05, 0x06, 0x10, 0x67 and
                // 0x69 show X and hide Y, which AnalyzePinAndFillCfgBuffer turns into Write true.
                // Any other code leaves visibility as it was. X and Y must already be in Pins, as
                // CreateForLibrary arranges.
                switch (value)
                {
                    case 0x03:
                        GetPin("X").Hide = true;
                        GetPin("Y").Hide = false;
                        break;
                    case 0x04:
                        GetPin("X").Hide = true;
                        GetPin("Y").Hide = false;
                        break;
                    case 0x06:
                        GetPin("X").Hide = false;
                        GetPin("Y").Hide = true;
                        break;
                    case 0x10:
                        GetPin("X").Hide = false;
                        GetPin("Y").Hide = true;
                        break;
                    case 0x65:
                        GetPin("X").Hide = true;
                        GetPin("Y").Hide = false;
                        break;
                    case 0x67:
                        GetPin("X").Hide = false;
                        GetPin("Y").Hide = true;
                        break;
                    case 0x69:
                        GetPin("X").Hide = false;
                        GetPin("Y").Hide = true;
                        break;
                    case 0x05:
                        GetPin("X").Hide = false;
                        GetPin("Y").Hide = true;
                        break;
                }
            }
        }
        public ushort LoopCycles
        {
            get
            {
                // Two bytes at offsets 40 and 41 in host byte order; the constructor sets 49.
                return System.BitConverter.ToUInt16(PrimitiveModule.ConfigurationBuffer, 40);
            }
            set
            {
                int i = 40;
                byte[] val = System.BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = val[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = val[1];
            }
        }
        public byte Channel
        {
            get
            {
                return PrimitiveModule.ConfigurationBuffer[22];
            }
            set
            {
                PrimitiveModule.ConfigurationBuffer[22] = value;
            }
        }
        public byte BitNumber
        {
            get
            {
                return PrimitiveModule.ConfigurationBuffer[52];
            }
            set
            {
                PrimitiveModule.ConfigurationBuffer[52] = value;
            }
        }
        public uint SlaveRegister
        {
            get
            {
                return System.BitConverter.ToUInt32(PrimitiveModule.ConfigurationBuffer, 28);
            }
            set
            {
                int i = 28;
                byte[] val = System.BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = val[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = val[1];
                PrimitiveModule.ConfigurationBuffer[i + 2] = val[2];
                PrimitiveModule.ConfigurationBuffer[i + 3] = val[3];
            }
        }
        public ushort nBytes
        {
            get
            {
                return System.BitConverter.ToUInt16(PrimitiveModule.ConfigurationBuffer, 32);
            }
            set
            {
                int i = 32;
                byte[] val = System.BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = val[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = val[1];
            }
        }
        public ushort SlaveCode
        {
            get
            {
                return System.BitConverter.ToUInt16(PrimitiveModule.ConfigurationBuffer, 34);
            }
            set
            {
                int i = 34;
                byte[] val = System.BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = val[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = val[1];
            }
        }

        #endregion

        #region Creational
        /// <summary>
        /// Pins are added before FC is set because the FC setter looks them up. FC 0x03 keeps X
        /// hidden and shows Y, and E stays hidden.
        /// </summary>
        public static ModbusMasterBlockWce CreateForLibrary()
        {
            ModbusMasterBlockWce block = new ModbusMasterBlockWce();
            block.Pins = new ArrayList();
            block.Pins.Clear();
            block.Pins.Add(new Pin("X", Pin.Types.BooleanVar, false, 1, 0, Pin.PinType.Input));
            block.Pins.Add(new Pin("E", Pin.Types.Boolean, false, 3, 0, Pin.PinType.Input));
            block.Pins.Add(new Pin("Y", Pin.Types.BooleanVar, true, 1, 3, Pin.PinType.Input));
            block.Pins.Add(new Pin("Good", Pin.Types.Boolean, true, 3, 3, Pin.PinType.Input));
            block.BlockShape = Drawable.BlockShapes.BlockDoubleProfile;
            block.Name = "MBMaster?";
            block.GetPin("X").Hide = true;
            block.GetPin("E").Hide = true;
            block.ImageResource = "IMG_MBMESSAGE";
            block.FC = 0x03;
            block.SlaveCode = 0x0001;
            block.SlaveRegister = 0x0001;

            return block;
        }
        #endregion

        public ModbusMasterBlockWce()
        {
            // The buffer is allocated before any property is set, because Channel, LoopCycles and
            // the flag setters write straight into it. FC is not set here, so byte 20 stays 0.
            PrimitiveModule.ISC = 18;
            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
            Mask = 0x00;
            MaskAddress = 0x00;
            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
            Channel = 0;
            LoopCycles = 49;
            UseEnableAsTrigger = false;
            WriteOnChange = false;
            Help1 = "intro_mbmaster.htm";
            Help2 = "configuration_mbmaster.htm";
            Help3 = "";
        }

        public override void AnalyzePinAndFillCfgBuffer()
        {
            Pin source = GetPin("X");

            // Cleared first so that a non-Boolean source leaves it false. MaskXY is rewritten only
            // for Boolean sources; otherwise it keeps its earlier value.
            BooleanXY = false;

            // A visible X supplies the address with Write set. Otherwise Y supplies the address
            // with Write cleared.
            if (source.Hide == false)
            {
                AddressXY = source.AbsoluteAddress;
                Write = true;

                if (source.Type == Pin.Types.Boolean)
                {
                    MaskXY = source.Bit;
                    BooleanXY = true;
                }
            }
            else
            {
                source = GetPin("Y");
                AddressXY = source.AbsoluteAddress;
                Write = false;
                if (source.Type == Pin.Types.Boolean)
                {
                    BooleanXY = true;
                    MaskXY = source.Bit;
                }
            }

            // nBytes always comes from X's type, even when Y supplies the address. A structure
            // type uses the project's structure length, cast through byte, and any other type uses
            // Pin.GetTypeLen.
            if ((GetPin("X").Type & Pin.Types.StructVar) == Pin.Types.StructVar)
                nBytes = (byte)App.CurrentProject.GetStructure(GetPin("X").StructureName).Len();
            else
                nBytes = (ushort)Pin.GetTypeLen(GetPin("X").Type);


            source = GetPin("E");
            // A hidden enable pin is rebound to the dummy true address and bit before E and MaskE
            // are filled. This changes the pin itself, not just the buffer.
            if (source.Hide == true)
            {
                source.AbsoluteAddress = DummyTrueAddress;
                source.Bit = DummyTrueBit;
            }
            E = source.AbsoluteAddress;
            MaskE = source.Bit;
            source = GetPin("Good");
            YGood = source.AbsoluteAddress;
            MaskYGood = source.Bit;
        }
    }
}
