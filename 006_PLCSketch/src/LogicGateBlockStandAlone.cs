/*
 * Builds the configuration bytes for a two-input bit gate block (AND, OR or XOR) and appends
 * records for the blocks packed with it. The constructor allocates a 19-byte buffer. The address,
 * mask and gate-type setters write fixed positions in that buffer. GetConfigurationBuffer later
 * grows it by 10 bytes per packed block plus one closing byte. Bytes 8 to 17 form one gate record:
 * byte 8 holds the gate code, and A, B and Y each take two address bytes followed by one mask
 * byte.
 */
using System;
using System.Collections;
using LorleLor.Serialization;
using CalvoRix;
using CalvoRix.IO;
using RalroVio.Controls;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class LogicGateBlockStandAlone : LogicGateBlock
    {
        public LogicGateBlockStandAlone()
            : base() 
        {
            // CONFIG_MAXPORTS must be set before MaxPacked copies it, and CONFIG_BUFFER must be
            // set before the buffer below is sized from it.
            CONFIG_MAXPORTS = 15;
            CONFIG_BUFFER = 19;
            MaxPacked = CONFIG_MAXPORTS;
            PrimitiveModule.ISC = 2;
            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
            Mask = 0;
            MaskAddress = 0;
            Cycles = 0;
            QuantumTime =  0;
            TimeToRun = 100;
            StackSegment = 0;
            Help1 = "intro_logicoperators.htm";
            Help2 = "configuration_logicoperator.htm";
            Help3 = "";
        }

        #region methods

        /// <summary>
        /// Builds a library template with bit inputs A and B and bit output Y; with ynegate, Y gets
        /// the LowBitHigh shape. GateType is assigned last, after the constructor has allocated the
        /// buffer its setter writes into, and that setter also picks the image.
        /// </summary>
        public static LogicGateBlockStandAlone CreateForLibrary(LogicGateBlock.GateTypes gatetype, bool ynegate)
        {
            LogicGateBlockStandAlone myBlock = new LogicGateBlockStandAlone();
 
            myBlock.Pins = new ArrayList();
            myBlock.Pins.Clear();
            myBlock.Pins.Add(new Pin("A", Pin.Types.Bit, false, 0, 0, Pin.PinType.LowBit));
            myBlock.Pins.Add(new Pin("B", Pin.Types.Bit, false, 2, 0, Pin.PinType.LowBit));
            myBlock.Pins.Add(new Pin("Y", Pin.Types.Bit, true, 1, 2, Pin.PinType.LowBit));
            if (ynegate)
                myBlock.GetPin("Y").Shape = Pin.PinType.LowBitHigh;
            myBlock.BlockShape = Drawable.BlockShapes.NoConnector;
            myBlock.Name = "Gate?";
            myBlock.GateType = gatetype;
            return myBlock;
        }

        /// <summary>
        /// Each call rebuilds the buffer from its first 19 bytes, so repeated calls do not keep
        /// growing it. The current buffer must hold at least 19 bytes, or Array.Copy throws.
        /// Example with two packed blocks: the size is 18 + 2*10 + 1 = 39; the first block's bytes
        /// 8 to 17 land at 18 to 27, the second's at 28 to 37, and byte 38 is set to 0.
        /// </summary>
        public override byte[] GetConfigurationBuffer()
        {

            if (PackedBlocks != null)
            {
                byte[] Local_Buffer = new byte[19];
                //Copy current Config_BUFFER to local Buffer
				Array.Copy(PrimitiveModule.ConfigurationBuffer, Local_Buffer, Local_Buffer.Length);
                //Adapt the current config Buffer to Configuration with up to N Blocks 
                PrimitiveModule.ConfigurationBuffer = new byte[18 + PackedBlocks.Count * 10 + 1];
                //Copy current Config Buffer to new Configuration buffer
                Array.Copy(Local_Buffer, PrimitiveModule.ConfigurationBuffer, Local_Buffer.Length);

                // Index 18 was copied from the old buffer but is overwritten by the first packed
                // record, or by the closing zero when PackedBlocks is empty, because after the
                // loop position is always the last index.
                int position = 18;
                foreach (CodeBlock b in PackedBlocks)
                {
                    Array.Copy(b.PrimitiveModule.ConfigurationBuffer, 8, //from 8 until 17
                        PrimitiveModule.ConfigurationBuffer, position, 10);
                    position += 10;
                }

                PrimitiveModule.ConfigurationBuffer[position] = 0;
                return PrimitiveModule.ConfigurationBuffer;
            }
            else
            {
                byte[] Local_Buffer = new byte[19];
                //Copy current Config_BUFFER to local Buffer
                Array.Copy(PrimitiveModule.ConfigurationBuffer, Local_Buffer, Local_Buffer.Length);
                PrimitiveModule.ConfigurationBuffer = new byte[19]; //a logic gate has 19 bytes of config

                //Copy current Config Buffer to new Configuration buffer
                Array.Copy(Local_Buffer, PrimitiveModule.ConfigurationBuffer, Local_Buffer.Length);
                PrimitiveModule.ConfigurationBuffer[18] = 0; //LS without blocks -> value 0
                return PrimitiveModule.ConfigurationBuffer;
            }
        }
        #endregion

        #region Properties
        /// <summary>
        /// BitConverter gives the int's bytes in machine order, and only the first two are kept. On
        /// a little-endian machine, 0x1234 puts 0x34 at byte 9 and 0x12 at byte 10, and anything
        /// above 0xFFFF is dropped.
        /// </summary>
        public override Int32 AddressA
        {
            set 
            {   
                byte[] temp=BitConverter.GetBytes(value);
                int position = 9;
                PrimitiveModule.ConfigurationBuffer[position] = temp[0];
                PrimitiveModule.ConfigurationBuffer[position + 1] = temp[1];
            }
        }

        /// <summary>
        /// Same encoding as AddressA at bytes 12 and 13, leaving byte 14 for MaskB.
        /// </summary>
        public override Int32 AddressB
        {
            set
            {
                byte[] temp = BitConverter.GetBytes(value);
                int position = 12;
                PrimitiveModule.ConfigurationBuffer[position] = temp[0];
                PrimitiveModule.ConfigurationBuffer[position + 1] = temp[1];
            }
        }

        /// <summary>
        /// Same encoding at bytes 15 and 16, leaving byte 17 for MaskY.
        /// </summary>
        public override Int32 AddressY
        {
            set
            {
                byte[] temp = BitConverter.GetBytes(value);
                int position = 15;
                PrimitiveModule.ConfigurationBuffer[position] = temp[0];
                PrimitiveModule.ConfigurationBuffer[position+1] = temp[1];
            }
        }
         
        /// <summary>
        /// Turns a bit number into a one-bit mask: 3 gives 0x08. Bit numbers 8 to 31 shift past the
        /// byte, and the cast leaves 0.
        /// </summary>
        public override Byte MaskA
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[11] = (Byte)(1 << value);
            }
        }

         public override Byte MaskB
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[14] = (Byte)(1 << value);
            }
        }

        public override Byte MaskY
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[17] = (Byte)(1 << value);
            }
        }

        /// <summary>
        /// Reads and writes only the two low bits of byte 8; the 0xFC mask keeps the upper bits,
        /// such as the 0x10 flag set by the NOT and move blocks. A code of 00 also reads back as
        /// XOR. Example: with byte 8 = 0x11, setting OR gives (0x11 &amp; 0xFC) | 0x02 = 0x12.
        /// </summary>
        public override GateTypes GateType
        {
            get
            {
                if ((PrimitiveModule.ConfigurationBuffer[8] & 0x03) == 0x01)
                {
                    //And : B = 0000 0001
                    return GateTypes.AND;
                }
                else if ((PrimitiveModule.ConfigurationBuffer[8] & 0x03) == 0x02)
                {
                    //Or : B = 0000 0010
                    return GateTypes.OR;
                }
                else
                {
                    //Xor : B = 0000 0011
                    return GateTypes.XOR;
                }
            }

            set
            {
                // A value other than the three listed leaves both the buffer and ImageResource
                // unchanged.
                switch (value)
                {
                    case GateTypes.AND:
                        PrimitiveModule.ConfigurationBuffer[8] = (Byte)((PrimitiveModule.ConfigurationBuffer[8] & 0xFC) | 0x01);
                        ImageResource = "IMG_AND";
                        break;
                    case GateTypes.OR:
                        PrimitiveModule.ConfigurationBuffer[8] = (Byte)((PrimitiveModule.ConfigurationBuffer[8] & 0xFC) | 0x02);
                        ImageResource = "IMG_OR";
                        break;
                    case GateTypes.XOR:
                        PrimitiveModule.ConfigurationBuffer[8] = (Byte)((PrimitiveModule.ConfigurationBuffer[8] & 0xFC) | 0x03);
                        ImageResource = "IMG_XOR";
                        break;
                } //switch (value)
            }
        } 
        #endregion

        /// <summary>
        /// The is test also matches subclasses, so MoveBitBlockStandAlone and NotBitBlockStandAlone
        /// blocks count as packable with these gates and with each other.
        /// </summary>
        internal override bool IsEqualToPack(CodeBlock CompareBlock)
        {
            if (CompareBlock is LogicGateBlockStandAlone)
                return true;
            else
                return false;
        }
    }

}
