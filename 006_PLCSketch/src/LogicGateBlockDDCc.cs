/*
 * Configures a two-input bit gate with inputs A and B and output Y in an 11-byte buffer. Byte 0
 * holds the flags: bits 0 and 1 select the gate, 0x04, 0x08 and 0x10 mark negated A, B and Y, and
 * 0x20 and 0x40 set the output mode. Bytes 1 to 9 hold address and mask triples for A, B and Y.
 * CreateForLibrary builds the pins and selects the gate, and AnalyzePinAndFillCfgBuffer writes
 * addresses, masks and negation bits. GetConfigurationBuffer then appends the first 10 bytes of
 * each packed block's buffer, so several gates ship as one buffer of up to CONFIG_MAXPORTS
 * entries.
 */
using System;
using RalroVio.Controls;
using LorleLor.Serialization;
using System.Drawing.Design;
namespace PLCSketch
{
    [FileVersion("CFG_V01")]
	public class LogicGateBlockDDCc : LogicGateBlock
	{
        public override int AddressA { set { Byte[] data = BitConverter.GetBytes(value); int ip = 1; PrimitiveModule.ConfigurationBuffer[ip + 0] = data[0]; PrimitiveModule.ConfigurationBuffer[ip + 1] = data[1];; } }
        public override int AddressB { set { Byte[] data = BitConverter.GetBytes(value); int ip = 4; PrimitiveModule.ConfigurationBuffer[ip + 0] = data[0]; PrimitiveModule.ConfigurationBuffer[ip + 1] = data[1];; } }
        public override int AddressY { set { Byte[] data = BitConverter.GetBytes(value); int ip = 7; PrimitiveModule.ConfigurationBuffer[ip + 0] = data[0]; PrimitiveModule.ConfigurationBuffer[ip + 1] = data[1];; } }
        public override Byte MaskA { set { PrimitiveModule.ConfigurationBuffer[3] = (Byte)(1<<value); } }
        public override Byte MaskB { set { PrimitiveModule.ConfigurationBuffer[6] = (Byte)(1<<value); } }
        public override Byte MaskY { set { PrimitiveModule.ConfigurationBuffer[9] = (Byte)(1<<value); } }

        public override GateTypes GateType
		{
            // A two-bit code of 0 falls through to XOR, the same result as code 3.
            get { if ((PrimitiveModule.ConfigurationBuffer[0] & 0x03) == 0x01) return GateTypes.AND; if ((PrimitiveModule.ConfigurationBuffer[0] & 0x03) == 0x02) return GateTypes.OR; if ((PrimitiveModule.ConfigurationBuffer[0] & 0x03) == 0x03) return GateTypes.XOR; else return GateTypes.XOR; }
            set
			{
				switch (value)
				{
					case GateTypes.AND:
                        // Masking with 0xfc before OR-ing matters. Without it, switching from OR
                        // (0x02) to AND would leave 0x03, which reads back as XOR.
                        PrimitiveModule.ConfigurationBuffer[0] &= 0xfc;
                        PrimitiveModule.ConfigurationBuffer[0] |= 0x01;
						ImageResource = "IMG_AND";
						break;
					case GateTypes.OR:
						PrimitiveModule.ConfigurationBuffer[0] &= 0xfc;
						PrimitiveModule.ConfigurationBuffer[0] |= 0x02;
						ImageResource = "IMG_OR";
						break;
					case GateTypes.XOR:
						PrimitiveModule.ConfigurationBuffer[0] &= 0xfc;
						PrimitiveModule.ConfigurationBuffer[0] |= 0x03;
						ImageResource="IMG_XOR";
						break;
				}
			}
		}

		public override int LenVariableWorkBuffer()
		{
			return 0;
		}

		public override int LenVariableBackupWorkBuffer()
		{
			return 0;
		}

        public LogicGateBlockDDCc()
			: base()
		{
			// The 11 bytes are the flag byte, three 3-byte triples and byte 10, which
			// GetConfigurationBuffer uses as the end marker or the start of the packed data.
			CONFIG_MAXPORTS = 7;
            MaxPacked = CONFIG_MAXPORTS;
			PrimitiveModule.ISC = 2;
			PrimitiveModule.ConfigurationBuffer=new Byte[11];
			PrimitiveModule.WorkingBufferLen=0;
			PrimitiveModule.BackupWorkingBufferLen=0;
			Mask=0;
			MaskAddress=0;
			Cycles=0;
			QuantumTime=0;
			TimeToRun=100;
			StackSegment=0;
			Help1="intro_logicoperators.htm";
            Help2 = "configuration_logicoperator.htm";
			Help3="";
		}

		/// <summary>
		/// OnlySet and OnlyReset each toggle one bit and leave the other alone. OutputType, by
		/// contrast, clears both before setting one.
		/// </summary>
		public override bool OnlySet
		{
            get { if ((PrimitiveModule.ConfigurationBuffer[0] & 0x40) != 0) return true; else return false; }
			set
			{
				if(value)
                PrimitiveModule.ConfigurationBuffer[0] |= 0x40;
				else
                PrimitiveModule.ConfigurationBuffer[0] &= 0xBF;
			}
		}

		public override bool OnlyReset
		{
            get { if ((PrimitiveModule.ConfigurationBuffer[0] & 0x20) != 0) return true; else return false; }
			set
			{
				if(value)
                    PrimitiveModule.ConfigurationBuffer[0] |= 0x20;
				else
                    PrimitiveModule.ConfigurationBuffer[0] &= 0xDF;
			}
		}

		/// <summary>
		/// Setting GateType also chooses the image. With ynegate, Y gets the Negated shape, which
		/// AnalyzePinAndFillCfgBuffer turns into flag 0x10.
		/// </summary>
		public static LogicGateBlockDDCc CreateForLibrary(GateTypes gatetype,bool ynegate)
		{
			LogicGateBlockDDCc gate=new LogicGateBlockDDCc();
			gate.Pins=new System.Collections.ArrayList();
			gate.Pins.Clear();
            gate.Pins.Add(new Pin("A", Pin.Types.Bit, false, 0, 0, Pin.PinType.Simple));
            gate.Pins.Add(new Pin("B", Pin.Types.Bit, false, 2, 0, Pin.PinType.Simple));
            gate.Pins.Add(new Pin("Y", Pin.Types.Bit, true, 1, 2, Pin.PinType.Simple));
			if(ynegate)
                gate.GetPin("Y").Shape = Pin.PinType.Negated;
			gate.BlockShape=Drawable.BlockShapes.DiamondShape;
			gate.Name="Gate?";
			gate.GateType=gatetype;
			return gate;
		}

		public override OutputTypes OutputType
		{
			get
			{
                // If both 0x20 and 0x40 are set, for example through OnlySet and OnlyReset
                // together, the default branch reports NORMAL.
                switch (PrimitiveModule.ConfigurationBuffer[0] & 0x60)
				{
					case 0:
						return OutputTypes.NORMAL;
                    case 0x40:
						return OutputTypes.ONLYSET;
                    case 0x20:
						return OutputTypes.ONLYRESET;
					default:
						return OutputTypes.NORMAL;
				}
			}
			set
			{
				switch(value)
				{
					case OutputTypes.NORMAL:
                        PrimitiveModule.ConfigurationBuffer[0] = (Byte)(PrimitiveModule.ConfigurationBuffer[0] & 0x9F);
						break;
					case OutputTypes.ONLYSET:
                        PrimitiveModule.ConfigurationBuffer[0] = (Byte)((PrimitiveModule.ConfigurationBuffer[0] & 0x9F) | 0x40);
						break;
					case OutputTypes.ONLYRESET:
                        PrimitiveModule.ConfigurationBuffer[0] = (Byte)((PrimitiveModule.ConfigurationBuffer[0] & 0x9F) | 0x20);
						break;
				}
			}
		}

		/// <summary>
		/// With n packed blocks the buffer grows to 11 + 10n bytes, or 80 when n equals
		/// CONFIG_MAXPORTS (7). This block keeps bytes 0 to 9, and packed block k goes to offset 10
		/// + 10k. For n = 2 the size is 31, the blocks sit at 10 and 20, and byte 30 is the zero
		/// terminator. At n = 7 the blocks fill up to byte 79 and no terminator is written.
		/// </summary>
		public override byte[] GetConfigurationBuffer()
		{
			if(PackedBlocks!=null)
			{
                Byte[] tempconfigbuff = new byte[11];
                // Only the first 11 bytes of the current buffer are kept, so an earlier packed
                // tail is discarded before rebuilding.
                Array.Copy(PrimitiveModule.ConfigurationBuffer, tempconfigbuff, tempconfigbuff.Length);
                PrimitiveModule.ConfigurationBuffer = new Byte[11 + PackedBlocks.Count * 10 - (PackedBlocks.Count == CONFIG_MAXPORTS ? 1 : 0)];
                Array.Copy(tempconfigbuff, PrimitiveModule.ConfigurationBuffer, tempconfigbuff.Length);
				int i=10;
				foreach(CodeBlock block in PackedBlocks)
				{
                    Array.Copy(block.PrimitiveModule.ConfigurationBuffer, 0, PrimitiveModule.ConfigurationBuffer, i, 10);
					i+=10;
				}
                if (PackedBlocks.Count < CONFIG_MAXPORTS)
                    PrimitiveModule.ConfigurationBuffer[i] = 0;
                return PrimitiveModule.ConfigurationBuffer;
            }
            else
            {
                // Without packing, any larger buffer from an earlier packed call is cut back to 11
                // bytes, and byte 10 is zeroed as the terminator.
                Byte[] tempconfigbuff = new byte[11];
                Array.Copy(PrimitiveModule.ConfigurationBuffer, tempconfigbuff, tempconfigbuff.Length);
                PrimitiveModule.ConfigurationBuffer = new Byte[11];
                Array.Copy(tempconfigbuff, PrimitiveModule.ConfigurationBuffer, tempconfigbuff.Length);
                PrimitiveModule.ConfigurationBuffer[10] = 0;
                return PrimitiveModule.ConfigurationBuffer;
            }
		}

        /// <summary>
        /// Any LogicGateBlockDDCc qualifies, including the MoveBit and NotBit subclasses, which
        /// share the same 10-byte layout.
        /// </summary>
        internal override bool IsEqualToPack(CodeBlock CompareBlock)
        {
            if (CompareBlock is LogicGateBlockDDCc)
            {
                return true;
            }
            return false;
        }

		/// <summary>
		/// The negation bits 2..4 are cleared and then set again here from the current pin shapes,
		/// so a pin that loses its negation also loses its bit.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer()
		{
			if(PackedBlocks!=null)
			{
				// Each packed block adds 80 to the base 100, so three packed blocks give 340.
				TimeToRun=100+PackedBlocks.Count*80;
			}

			// The mask 0xE3 keeps the gate-type bits 0 and 1 and the output-mode bits 5 and 6.
			PrimitiveModule.ConfigurationBuffer[0] &= 0xE3;
			Pin pina=GetPin("A");
            AddressA = pina.AbsoluteAddress;
            MaskA = pina.Bit;
            if (pina.Shape == Pin.PinType.Negated)
                PrimitiveModule.ConfigurationBuffer[0] |= 0x04;

			Pin pinb=GetPin("B");
            AddressB = pinb.AbsoluteAddress;
            MaskB = pinb.Bit;
            if (pinb.Shape == Pin.PinType.Negated)
                PrimitiveModule.ConfigurationBuffer[0] |= 0x08;

			Pin pin=GetPin("Y");
            AddressY = pin.AbsoluteAddress;
            MaskY = pin.Bit;
            if (pin.Shape == Pin.PinType.Negated)
                PrimitiveModule.ConfigurationBuffer[0] |= 0x10;
		}


    }
}
