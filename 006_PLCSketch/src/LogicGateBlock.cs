/*
 * Configures a two-input bit operation block by packing its settings into a byte buffer on
 * PrimitiveModule. Byte 8 holds flags, and bytes 10 to 21 hold three address-and-mask pairs for A,
 * B and Y. Property setters write single fields, and CreateForLibrary builds the default pins.
 * AnalyzePinAndFillCfgBuffer copies pin addresses, bit masks and negation shapes into the buffer.
 * GetConfigurationBuffer appends the same 14-byte range from each packed block and ends the list
 * with a zero byte, so the buffer reflects pins only as of the last analysis.
 */
using System;
using System.Collections;
using System.Text;
using LorleLor;
using LorleLor.Serialization;
using SelriVo.Runtime;
using RalroVio.Controls;

namespace PLCSketch
{
	[FileVersion ("CFG_V01")]
	public class LogicGateBlock : CodeBlock
	{
		/// <summary>
		/// Given to MaxPacked; with 8 packed entries of 14 bytes starting at offset 22, the last
		/// entry ends at index 133 and the zero terminator lands at 134.
		/// </summary>
		protected int CONFIG_MAXPORTS = 8;

		/// <summary>
		/// Sized for the 22-byte header plus eight 14-byte packed entries plus one terminator: 22 +
		/// 112 + 1 = 135.
		/// </summary>
		protected int CONFIG_BUFFER = 135;

		/// <summary>
		/// The enum numbers are not what the buffer stores; GateType maps these to the two-bit
		/// codes 1, 2 and 3.
		/// </summary>
		public enum GateTypes
		{
			AND		= 0,
			OR		= 1,
			XOR		= 2
		}

		/// <summary>
		/// Stored in bits 5 and 6 of byte 8, shared with OnlySet and OnlyReset.
		/// </summary>
		public enum OutputTypes
		{
			NORMAL	= 0,
			ONLYSET	= 1,
			ONLYRESET = 2
		}

		/// <summary>
		/// A fresh zeroed buffer is allocated here, so the gate bits stay 0 until GateType is
		/// assigned.
		/// </summary>
		public LogicGateBlock ()
		{
			MaxPacked = CONFIG_MAXPORTS;

			PrimitiveModule.ISC = 2;
			PrimitiveModule.ConfigurationBuffer = new byte [CONFIG_BUFFER];

			Mask = 0;
			MaskAddress = 0;
			Cycles = 0;
			QuantumTime = 0;
			TimeToRun = 100;
			StackSegment = 0;

			Help1 = "intro_logicoperators.htm";
			Help2 = "configuration_logicoperator.htm";
			Help3 = "";
		}

		/// <summary>
		/// Bit 6 of byte 8; setting it leaves bit 5 alone, so together with OnlyReset both bits can
		/// end up set, which OutputType reads as NORMAL.
		/// </summary>
		public virtual bool OnlySet
		{
			get
			{
				if ((PrimitiveModule.ConfigurationBuffer[8] & (1 << 6)) != 0)
					return true;
				else
					return false;
			}
			set
			{
				if (value == true)
					PrimitiveModule.ConfigurationBuffer[8] |= 1 << 6;
				else
					PrimitiveModule.ConfigurationBuffer[8] &= 0xFF & ~(1 << 6);
			}
		}

		/// <summary>
		/// Bit 5 of byte 8, the counterpart of OnlySet.
		/// </summary>
		public virtual bool OnlyReset
		{
			get
			{
				if ((PrimitiveModule.ConfigurationBuffer[8] & (1 << 5)) != 0)
					return true;
				else
					return false;
			}
			set
			{
				if (value == true)
					PrimitiveModule.ConfigurationBuffer[8] |= 1 << 5;
				else
					PrimitiveModule.ConfigurationBuffer[8] &= 0xFF & ~(1 << 5);
			}
		}

		public virtual GateTypes GateType
		{
			get
			{
				if ((PrimitiveModule.ConfigurationBuffer[8] & 0x03) == 1) return GateTypes.AND;
				else if ((PrimitiveModule.ConfigurationBuffer[8] & 0x03) == 2) return GateTypes.OR;
				else if ((PrimitiveModule.ConfigurationBuffer[8] & 0x03) == 3) return GateTypes.XOR;
				// Code 0, as in a freshly zeroed buffer, also reads back as XOR.
				return GateTypes.XOR;
			}
			set
			{
				// Byte 9 is cleared on every assignment, and only the low two bits of byte 8 are
				// replaced, so negation and output flags survive a gate change while the icon
				// switches with it.
				PrimitiveModule.ConfigurationBuffer[9] = 0;
				switch (value)
				{
					case GateTypes.AND:
						// For example a byte 8 of 0x46 becomes (0x46 & 0xFC) | 0x01 = 0x45.
						PrimitiveModule.ConfigurationBuffer[8] = (byte) ((PrimitiveModule.ConfigurationBuffer[8] & 0xFC) | 0x01);
						ImageResource = "IMG_AND";
						break;

					case GateTypes.OR:
						PrimitiveModule.ConfigurationBuffer[8] = (byte) ((PrimitiveModule.ConfigurationBuffer[8] & 0xFC) | 0x02);
						ImageResource = "IMG_OR";
						break;

					case GateTypes.XOR:
						PrimitiveModule.ConfigurationBuffer[8] = (byte) ((PrimitiveModule.ConfigurationBuffer[8] & 0xFC) | 0x03);
						ImageResource = "IMG_XOR";
						break;
				}
			}
		}

		public virtual OutputTypes OutputType
		{
			get
			{
				// 3 << 5 is 0x60; bit 6 alone means ONLYSET, bit 5 alone ONLYRESET, neither means
				// NORMAL.
				if ((PrimitiveModule.ConfigurationBuffer[8] & (3 << 5)) == 0)
					return OutputTypes.NORMAL;
				else if ((PrimitiveModule.ConfigurationBuffer[8] & (3 << 5)) == (1 << 6))
					return OutputTypes.ONLYSET;
				else if ((PrimitiveModule.ConfigurationBuffer[8] & (3 << 5)) == (1 << 5))
					return OutputTypes.ONLYRESET;
				// Reached only when both bits 5 and 6 are set.
				return OutputTypes.NORMAL;
			}
			set
			{
				switch (value)
				{
					case OutputTypes.NORMAL:
						// Each case clears both bits first, so this setter never leaves the two
						// flags set together.
						PrimitiveModule.ConfigurationBuffer[8] = (byte) (PrimitiveModule.ConfigurationBuffer[8] & ~(3 << 5));
						break;

					case OutputTypes.ONLYSET:
						PrimitiveModule.ConfigurationBuffer[8] = (byte) ((PrimitiveModule.ConfigurationBuffer[8] & ~(3 << 5)) | (1 << 6));
						break;

					case OutputTypes.ONLYRESET:
						PrimitiveModule.ConfigurationBuffer[8] = (byte) ((PrimitiveModule.ConfigurationBuffer[8] & ~(3 << 5)) | (1 << 5));
						break;
				}
			}
		}

		/// <summary>
		/// Write-only; stores the first three bytes BitConverter returns into bytes 10 to 12, so on
		/// a little-endian host 0x012345 is stored as 45 23 01 and bits above 24 are dropped.
		/// </summary>
		public virtual int AddressA
		{
			set
			{
				int position = 10;
				byte[] b = BitConverter.GetBytes (value);

				PrimitiveModule.ConfigurationBuffer [position + 0] = b [0];
				PrimitiveModule.ConfigurationBuffer [position + 1] = b [1];
				PrimitiveModule.ConfigurationBuffer [position + 2] = b [2];
			}
		}

		/// <summary>
		/// Same three-byte layout at bytes 14 to 16; byte 13 between A and B belongs to MaskA.
		/// </summary>
		public virtual int AddressB
		{
			set
			{
				int position = 14;
				byte[] b = BitConverter.GetBytes (value);

				PrimitiveModule.ConfigurationBuffer [position + 0] = b [0];
				PrimitiveModule.ConfigurationBuffer [position + 1] = b [1];
				PrimitiveModule.ConfigurationBuffer [position + 2] = b [2];
			}
		}

		/// <summary>
		/// Same layout at bytes 18 to 20, followed by MaskY in byte 21.
		/// </summary>
		public virtual int AddressY
		{
			set
			{
				int position = 18;
				byte[] b = BitConverter.GetBytes (value);

				PrimitiveModule.ConfigurationBuffer [position + 0] = b [0];
				PrimitiveModule.ConfigurationBuffer [position + 1] = b [1];
				PrimitiveModule.ConfigurationBuffer [position + 2] = b [2];
			}
		}

		/// <summary>
		/// Takes a bit number and stores a one-hot mask in byte 13: bit 3 becomes 0x08, while bit
		/// numbers 8 to 31 yield 0 after the byte cast.
		/// </summary>
		public virtual byte MaskA
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer [13] = (byte) (1 << value);
			}
		}

		/// <summary>
		/// One-hot mask for B in byte 17.
		/// </summary>
		public virtual byte MaskB
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer [17] = (byte) (1 << value);
			}
		}

		/// <summary>
		/// One-hot mask for Y in byte 21, closing the range 8 to 21 that GetConfigurationBuffer
		/// copies from packed blocks.
		/// </summary>
		public virtual byte MaskY
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer [21] = (byte) (1 << value);
			}
		}

		/// <summary>
		/// Builds a library template with pins A, B and Y; a negated Y switches the Y pin to
		/// OINPUT, which pin analysis later turns into bit 4 of byte 8.
		/// </summary>
		public static LogicGateBlock CreateForLibrary (LogicGateBlock.GateTypes gatetype, bool ynegate) 
		{
			LogicGateBlock b = new LogicGateBlock ();

			b.Pins = new System.Collections.ArrayList ();
			b.Pins.Clear ();

			b.Pins.Add (new Pin (
				"A", 
				Pin.Types.NONE, 
				false, 
				0, 
				0, 
				Pin.PinType.INPUT));

			b.Pins.Add (new Pin (
				"B", 
				Pin.Types.NONE, 
				false, 
				2, 
				0, 
				Pin.PinType.INPUT));

			b.Pins.Add (new Pin (
				"Y", 
				Pin.Types.NONE, 
				true, 
				1, 
				2, 
				Pin.PinType.INPUT));

			if (ynegate)
				b.GetPin ("Y").Shape = Pin.PinType.OINPUT;

			b.BlockShape = RalroVio.Controls.Drawable.BlockShapes.DIAMOND;
			b.Name = "Gate?";
			// Writes the gate code into byte 8 and picks the matching icon.
			b.GateType = gatetype;

			return b;
		}

		/// <summary>
		/// Without packed blocks the list ends right after the header at index 22. Otherwise each
		/// packed block's bytes 8 to 21, as last filled by its own analysis, are appended 14 bytes
		/// apart; two packed blocks fill 22 to 49 and put the terminator at 50.
		/// </summary>
		public override byte[] GetConfigurationBuffer ()
		{
			if (PackedBlocks != null)
			{
				int position = 22;
				foreach (CodeBlock i in PackedBlocks)
				{
					Array.Copy (i.PrimitiveModule.ConfigurationBuffer, 8, PrimitiveModule.ConfigurationBuffer, position, 14);
					position += 14;
				}

				PrimitiveModule.ConfigurationBuffer [position] = 0;
				return PrimitiveModule.ConfigurationBuffer;
			}
			else
			{
				PrimitiveModule.ConfigurationBuffer [22] = 0;
				return PrimitiveModule.ConfigurationBuffer;
			}
		}

		public override void		AnalyzePinAndFillCfgBuffer ()
		{		
			if (PackedBlocks != null)
			{
				// TimeToRun grows by 80 per packed block: three packed blocks give 100 + 240 =
				// 340.
				TimeToRun = 100 + (PackedBlocks.Count * 80);
			}

			// 0xE3 clears bits 2 to 4, the A, B and Y negation flags, while keeping gate code and
			// output mode, so a changed pin shape does not leave a stale flag.
			PrimitiveModule.ConfigurationBuffer [8] &= 0xE3;
			Pin p = GetPin ("A");
			AddressA = p.AbsoluteAddress;
			MaskA = p.Bit;
			// An OINPUT-shaped pin marks its operand as negated: bit 2 for A, 3 for B, 4 for Y.
			if (p.Shape == Pin.PinType.OINPUT)
				PrimitiveModule.ConfigurationBuffer [8] |= 1 << 2;

			p = GetPin ("B");
			AddressB = p.AbsoluteAddress;
			MaskB = p.Bit;
			if (p.Shape == Pin.PinType.OINPUT)
				PrimitiveModule.ConfigurationBuffer [8] |= 1 << 3;

			p = GetPin ("Y");
			AddressY = p.AbsoluteAddress;
			MaskY = p.Bit;
			if (p.Shape == Pin.PinType.OINPUT)
				PrimitiveModule.ConfigurationBuffer [8] |= 1 << 4;
		}
	}
}
