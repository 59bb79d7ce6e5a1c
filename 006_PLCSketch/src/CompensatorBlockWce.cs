/*
 * Describes a compensator block with one X input and one Y output, plus enable pins E and EO, as
 * raw bytes the PLC reads, and as editable properties and HMI nodes. Two PrimitiveModule buffers
 * hold all of the state. A 42-byte configuration buffer holds pin addresses, bit masks and a type
 * code. A 28-byte setpoint buffer holds seven X and seven Y breakpoints as 16-bit values. The
 * constructor allocates both buffers and then writes the default points.
 * AnalyzePinAndFillCfgBuffer needs the pins' absolute addresses to be resolved first.
 * GetProperties and GenerateHMINode give each breakpoint the same byte offset that its accessor
 * uses.
 */
using System;
using System.Text;
using System.Collections;
using System.Reflection;
using LorleLor;
using LorleLor.Serialization;
using RalroVio.Controls;
using static RalroVio.Controls.Drawable;

namespace PLCSketch
{
    /// <summary>
    /// Tags the block's saved format with the version string in the attribute. All members below
    /// work through the PrimitiveModule buffers inherited from CodeBlockWce.
    /// </summary>
    [FileVersion("CFG_V01")]
	public class CompensatorBlockWce : CodeBlockWce
	{
		/// <summary>
		/// Keeps no field of its own and reads and writes the Type of pin X. A change here alters
		/// the type code that AnalyzePinAndFillCfgBuffer writes to byte 20 and the Type given to
		/// the Xp properties in GetProperties.
		/// </summary>
		public Pin.Types XType
			{
				get{ return GetPin("X").Type; }
				set{ GetPin("X").Type = value; }
			}
		/// <summary>
		/// Reads and writes the Type of pin Y in the same way. It takes part in the byte 20 type
		/// code and sets the Type of the Yp properties.
		/// </summary>
		public Pin.Types YType
			{
				get{ return GetPin("Y").Type; }
				set{ GetPin("Y").Type = value; }
			}
	
		/// <summary>
		/// Is true when pin E is shown. Setting it to false hides the pin, and
		/// AnalyzePinAndFillCfgBuffer then redirects a hidden E to the dummy true address before
		/// writing it.
		/// </summary>
		public bool Enable
			{
				get{ return !GetPin("E").Hide; }
				set{ GetPin("E").Hide = !value; }
			}
		/// <summary>
		/// Is true when pin EO is shown. A hidden EO keeps its own address, because
		/// AnalyzePinAndFillCfgBuffer does not redirect this pin.
		/// </summary>
		public bool EnableOut
			{
				get{ return !GetPin("EO").Hide; }
				set{ GetPin("EO").Hide = !value; }
			}

		/// <summary>
		/// Is saved by the binary serializer under id 300. FillEUX uses it to pick the unit,
		/// formulas and digits for the X node.
		/// </summary>
		[BinSerializable(300)]
		public EU.Ranges EURangeX;
		/// <summary>
		/// Is saved under id 301 and drives FillEUY for the Y and Yp nodes.
		/// </summary>
		[BinSerializable(301)]
		public EU.Ranges EURangeY;
		
		/// <summary>
		/// Layout of the configuration buffer as this class writes it: byte 20 holds the type code
		/// and bytes 21 to 23 are zero. Bytes 24 to 27 hold the X address, 28 to 31 the Y address,
		/// 32 to 35 the E address, byte 36 the E mask, 37 to 40 the EO address and byte 41, the
		/// last index, the EO mask. Bytes 0 to 19 are not written here.
		/// </summary>
		private const int CONFIG_BUFFER = 42;
		/// <summary>
		/// Fourteen two-byte points. The X points take offsets 0 to 12 and the Y points take
		/// offsets 14 to 26.
		/// </summary>
		private const int SP_BUFFER = 28;
		
		// default configuration buffer
		public int E
			{
				// Write-only. Stores the four bytes of the int at offsets 32 to 35 in
				// BitConverter's order, which is the machine byte order and is little-endian on
				// the usual .NET targets. An address of 0x1234 becomes 34 12 00 00.
				set
				{
					int index = 32;
					byte[] b = BitConverter.GetBytes(value);
					PrimitiveModule.ConfigurationBuffer[index] = b[0];
					PrimitiveModule.ConfigurationBuffer[index + 1] = b[1];
					PrimitiveModule.ConfigurationBuffer[index + 2] = b[2];
					PrimitiveModule.ConfigurationBuffer[index + 3] = b[3];
				}
			}
		/// <summary>
		/// Turns a bit number into a one-hot mask at byte 36. Bit 3 gives 0x08. The shift is done
		/// as an int and then cast to a byte, so bit numbers 8 to 31 give 0.
		/// </summary>
		public byte MaskE
			{
				set
				{
					PrimitiveModule.ConfigurationBuffer[36] = (byte)(1 << value);
				}
			}
		/// <summary>
		/// Starts right after the E mask, so the EO address sits in bytes 37 to 40 and is not
		/// aligned to four bytes. The byte order is the same as for E.
		/// </summary>
		public int EO
			{
				set
				{
					int index = 37;
					byte[] b = BitConverter.GetBytes(value);
					PrimitiveModule.ConfigurationBuffer[index] = b[0];
					PrimitiveModule.ConfigurationBuffer[index + 1] = b[1];
					PrimitiveModule.ConfigurationBuffer[index + 2] = b[2];
					PrimitiveModule.ConfigurationBuffer[index + 3] = b[3];
				}
			}
		/// <summary>
		/// Writes the one-hot EO mask into byte 41, the final byte of the 42-byte buffer. The cast
		/// to a byte truncates as it does for MaskE.
		/// </summary>
		public byte MaskEO
			{
				set
				{
					PrimitiveModule.ConfigurationBuffer[41] = (byte)(1 << value);
				}
			}
		/// <summary>
		/// Stores the X pin's address in bytes 24 to 27. AnalyzePinAndFillCfgBuffer is its only
		/// caller in this class.
		/// </summary>
		public int X
			{
				set
				{
					int index = 24;
					byte[] b = BitConverter.GetBytes(value);
					PrimitiveModule.ConfigurationBuffer[index] = b[0];
					PrimitiveModule.ConfigurationBuffer[index + 1] = b[1];
					PrimitiveModule.ConfigurationBuffer[index + 2] = b[2];
					PrimitiveModule.ConfigurationBuffer[index + 3] = b[3];
				}
			}
		/// <summary>
		/// Uses SP_BUFFER as the start offset. Its value of 28 places the Y address right after X,
		/// in bytes 28 to 31, so changing that constant would also move this field.
		/// </summary>
		public int Y
			{
				set
				{
					int index = SP_BUFFER;
					byte[] b = BitConverter.GetBytes(value);
					PrimitiveModule.ConfigurationBuffer[index] = b[0];
					PrimitiveModule.ConfigurationBuffer[index + 1] = b[1];
					PrimitiveModule.ConfigurationBuffer[index + 2] = b[2];
					PrimitiveModule.ConfigurationBuffer[index + 3] = b[3];
				}
			}
		
		/// <summary>
		/// Reports that the block has properties. GetProperties supplies them.
		/// </summary>
		public override bool HasProperties()
		{
			return true;
		}
		
		// setpoint buffer
		public Int16 Xp1
		{
			// Writes the Int16 as two bytes at offset 0 of the default setpoint buffer. With
			// little-endian order, 1000 (0x03E8) becomes E8 03. The other Xp and Yp accessors
			// repeat this pattern at their own offsets.
			set
			{
				int index = (0);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			// Builds a new two-byte array from the stored bytes and decodes it with BitConverter.
			// A set followed by a get returns the same value.
			get
			{
				int index = (0);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToInt16(b, 0));
			}
		}
		/// <summary>
		/// Y points start at offset 14, which is half of the 28-byte buffer. Ypn is stored at 14 +
		/// 2·(n−1), so Yp1 uses bytes 14 and 15.
		/// </summary>
		public Int16 Yp1
		{
			set
			{
				int index = (14);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (14);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToInt16(b, 0));
			}
		}
		/// <summary>
		/// X points are packed from the start of the buffer. Xpn is stored at 2·(n−1), so Xp2 uses
		/// bytes 2 and 3.
		/// </summary>
		public Int16 Xp2
		{
			set
			{
				int index = (2);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (2);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToInt16(b, 0));
			}
		}
		public Int16 Yp2
		{
			set
			{
				int index = (16);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (16);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToInt16(b, 0));
			}
		}
		public Int16 Xp3
		{
			set
			{
				int index = (4);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (4);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToInt16(b, 0));
			}
		}
		public Int16 Yp3
		{
			set
			{
				int index = (18);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (18);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToInt16(b, 0));
			}
		}
		public Int16 Xp4
		{
			set
			{
				int index = (6);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (6);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToInt16(b, 0));
			}
		}
		public Int16 Yp4
		{
			set
			{
				int index = (20);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (20);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToInt16(b, 0));
			}
		}
		public Int16 Xp5
		{
			set
			{
				int index = (8);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (8);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToInt16(b, 0));
			}
		}
		public Int16 Yp5
		{
			set
			{
				int index = (22);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (22);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToInt16(b, 0));
			}
		}
		public Int16 Xp6
		{
			set
			{
				int index = (10);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (10);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToInt16(b, 0));
			}
		}
		public Int16 Yp6
		{
			set
			{
				int index = (24);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (24);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToInt16(b, 0));
			}
		}
		public Int16 Xp7
		{
			set
			{
				int index = (12);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (12);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToInt16(b, 0));
			}
		}
		/// <summary>
		/// Yp7 at offset 26 uses bytes 26 and 27, which are the last two bytes of the 28-byte
		/// buffer.
		/// </summary>
		public Int16 Yp7
		{
			set
			{
				int index = (26);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (26);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToInt16(b, 0));
			}
		}
		/// <summary>
		/// Is an unsigned view of the same bytes as Xp1. Writing 65535 here and then reading Xp1
		/// gives −1, because both accessors decode the same two bytes.
		/// </summary>
		public UInt16 UXp1
		{
			set
			{
				int index = (0);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (0);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToUInt16(b, 0));
			}
		}
		/// <summary>
		/// Shares offset 14 with Yp1. Each of the UXpn and UYpn accessors aliases its signed
		/// counterpart in the same way.
		/// </summary>
		public UInt16 UYp1
		{
			set
			{
				int index = (14);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (14);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToUInt16(b, 0));
			}
		}
		public UInt16 UXp2
		{
			set
			{
				int index = (2);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (2);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToUInt16(b, 0));
			}
		}
		public UInt16 UYp2
		{
			set
			{
				int index = (16);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (16);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToUInt16(b, 0));
			}
		}
		public UInt16 UXp3
		{
			set
			{
				int index = (4);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (4);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToUInt16(b, 0));
			}
		}
		public UInt16 UYp3
		{
			set
			{
				int index = (18);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (18);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToUInt16(b, 0));
			}
		}
		public UInt16 UXp4
		{
			set
			{
				int index = (6);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (6);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToUInt16(b, 0));
			}
		}
		public UInt16 UYp4
		{
			set
			{
				int index = (20);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (20);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToUInt16(b, 0));
			}
		}
		public UInt16 UXp5
		{
			set
			{
				int index = (8);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (8);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToUInt16(b, 0));
			}
		}
		public UInt16 UYp5
		{
			set
			{
				int index = (22);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (22);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToUInt16(b, 0));
			}
		}
		public UInt16 UXp6
		{
			set
			{
				int index = (10);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (10);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToUInt16(b, 0));
			}
		}
		public UInt16 UYp6
		{
			set
			{
				int index = (24);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (24);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToUInt16(b, 0));
			}
		}
		public UInt16 UXp7
		{
			set
			{
				int index = (12);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (12);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToUInt16(b, 0));
			}
		}
		public UInt16 UYp7
		{
			set
			{
				int index = (26);
				byte[] b = (BitConverter.GetBytes(value));
				PrimitiveModule.DefaultSetpointBuffer[index] = b[0];
				PrimitiveModule.DefaultSetpointBuffer[index + 1] = b[1];
			}
			get
			{
				int index = (26);
				byte[] b = new byte[]{PrimitiveModule.DefaultSetpointBuffer[index + 0],
								PrimitiveModule.DefaultSetpointBuffer[index + 1]};
				return (BitConverter.ToUInt16(b, 0));
			}
		}
		
		public int CompensatorLoopMilliseconds()
		{
			// Floors the PLC cycle at 2 and multiplies it by Cycles + 1. With PLCCycle() equal to
			// 10 and Cycles equal to 0, the result is 10. A cycle of 1 is raised to 2, and with
			// Cycles equal to 2 that gives 6.
			return Math.Max((int)PLCCycle(), 2) * (Cycles + 1);
		}

        ///<summary>
        /// Corresponds to the enumeration COMPENSATOR_INPUTS
        ///</summary> 
        public enum Compensator_SUBIDS
        {
            /// <summary>
            /// These values are the HMI sub codes that GenerateHMINode gives the nodes, while the
            /// group itself uses 0. The point codes alternate X and Y from 3 to 16, but the buffer
            /// stores all X points first. For example, CODE_YP1 (4) maps to offset 14, not 2.
            /// </summary>
            CODE_X = 1,
            CODE_Y = 2,
            CODE_XP1 = 3,
            CODE_YP1 = 4,
            CODE_XP2 = 5,
            CODE_YP2 = 6,
            CODE_XP3 = 7,
            CODE_YP3 = 8,
            CODE_XP4 = 9,
            CODE_YP4 = 10,
            CODE_XP5 = 11,
            CODE_YP5 = 12,
            CODE_XP6 = 13,
            CODE_YP6 = 14,
            CODE_XP7 = 15,
            CODE_YP7 = 16,
            /// <summary>
            /// Values 17 to 19 are not assigned in this enumeration.
            /// </summary>
            CODE_E = 20,
            CODE_EO = 21,
        }

		//
		// constructor
		//

		public CompensatorBlockWce()
			:base()
		{
			// Sets ISC to 1 and then allocates the buffers at their fixed sizes.
			PrimitiveModule.ISC = 1;
			// Must run before any setpoint or configuration setter. Those setters index directly
			// into these arrays, so the default point assignments at the end of the constructor
			// would throw on a null array.
			PrimitiveModule.ConfigurationBuffer		= new byte[CONFIG_BUFFER];
			PrimitiveModule.DefaultSetpointBuffer	= new byte[SP_BUFFER];
			// Is allocated at the setpoint size, but nothing in this class writes to it.
			PrimitiveModule.FieldSetpointBuffer		= new byte[SP_BUFFER];
			
            // Sets both ranges to VNUMBER. If App.EUs has no entry with that range, the fill
            // methods give the nodes an empty unit, empty formulas and 0 digits. A matching entry
            // in App.EUs takes precedence.
            EURangeX = EU.Ranges.VNUMBER;
            EURangeY = EU.Ranges.VNUMBER;

			// Clears the mask and the timing fields. Because Cycles is 0,
			// CompensatorLoopMilliseconds multiplies the floored PLC cycle by 1.
			Mask			= 0x00;
			MaskAddress		= 0;

			Cycles			= 0;
			QuantumTime		= 0;
			StackSegment	= 0;
			TimeToRun		= 1900;

			Help1			= "intro_Compensator.htm";
			Help2			= "configuration_Compensator.htm";
			Help3			= "setpoints_Compensator.htm";

			// default setpoints
			Xp1 = 0;
			// The default curve runs through (0, 1000) and (1000, 2000). The other five points
			// stay at zero, and since the constructor does not zero the buffers explicitly, these
			// writes also fill every setpoint byte.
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
		/// Builds the palette instance. The object initializer replaces the pin list with a new one
		/// before the pins are added.
		/// </summary>
		public static CompensatorBlockWce CreateForLibrary()
		{
			CompensatorBlockWce block = new CompensatorBlockWce()
				{
					Pins = new ArrayList(),
				};
			block.Pins.Clear();
			// Adds four pins. Their names must match the GetPin lookups ("X", "E", "EO", "Y") used
			// throughout this class, or those lookups will not find them.
			block.Pins.Add(new Pin("X", Pin.Types.VINT, false, 1, 0, Pin.PinType.NORMAL));
			block.Pins.Add(new Pin("E", Pin.Types.DIGITAL, false, 3, 0, Pin.PinType.NORMAL));
			block.Pins.Add(new Pin("EO", Pin.Types.DIGITAL, true, 3, 3, Pin.PinType.NORMAL));
			block.Pins.Add(new Pin("Y", Pin.Types.VINT, true, 1, 3, Pin.PinType.NORMAL));
			block.ImageResource = "IMG_COMPENSATOR";
			block.BlockShape = BlockShapes.COMPENSATOR;
			block.Name = "Compens?";
			// The library instance uses NUMBER instead of the constructor's VNUMBER. If App.EUs
			// has no NUMBER entry, neither fallback branch in FillEUX or FillEUY matches, and the
			// node keeps whatever FillAnalogNode set.
			block.EURangeX = EU.Ranges.NUMBER;
			block.EURangeY = EU.Ranges.NUMBER;
			return block;
		}

		public override ArrayList GetProperties()
		{
			// Lists the base properties first, then 14 setpoint properties in the order X1, Y1,
			// X2, Y2 and so on.
			ArrayList arl = new ArrayList();
			arl.AddRange(base.GetProperties());
			Property p;
			// Looks up the pins once. Each property then copies its unit data from its pin through
			// FillEU.
			Pin pinX = GetPin("X");
			Pin pinY = GetPin("Y");
			
			// X1
			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Xp1";
			// Each Address here must match the offset used by the accessor of the same name. Xp1
			// is at 0 and Yp1 at 14, and the later points step by 2 in each half.
			p.Address = 0;
			p.Type = XType;
		    p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
			p.FillEU(pinX);
			arl.Add(p); 
			// Y1
			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Yp1";
			p.Address = 14;
			p.Type = YType;
		    p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
			p.FillEU(pinY);
			arl.Add(p);
			// X2
			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Xp2";
			p.Address = 2;
			p.Type = XType;
		    p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
			p.FillEU(pinX);
			arl.Add(p); 
			// Y2
			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Yp2";
			p.Address = 16;
			p.Type = YType;
		    p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
			p.FillEU(pinY);
			arl.Add(p);
			// X3
			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Xp3";
			p.Address = 4;
			p.Type = XType;
		    p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
			p.FillEU(pinX);
			arl.Add(p); 
			// Y3
			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Yp3";
			p.Address = 18;
			p.Type = YType;
		    p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
			p.FillEU(pinY);
			arl.Add(p);
			// X4
			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Xp4";
			p.Address = 6;
			p.Type = XType;
		    p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
			p.FillEU(pinX);
			arl.Add(p); 
			// Y4
			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Yp4";
			p.Address = 20;
			p.Type = YType;
		    p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
			p.FillEU(pinY);
			arl.Add(p);
			// X5
			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Xp5";
			p.Address = 8;
			p.Type = XType;
		    p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
			p.FillEU(pinX);
			arl.Add(p); 
			// Y5
			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Yp5";
			p.Address = 22;
			p.Type = YType;
		    p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
			p.FillEU(pinY);
			arl.Add(p);
			// X6
			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Xp6";
			p.Address = 10;
			p.Type = XType;
		    p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
			p.FillEU(pinX);
			arl.Add(p); 
			// Y6
			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Yp6";
			p.Address = 24;
			p.Type = YType;
		    p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
			p.FillEU(pinY);
			arl.Add(p);
			// X7
			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Xp7";
			p.Address = 12;
			p.Type = XType;
		    p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
			p.FillEU(pinX);
			arl.Add(p); 
			// Y7
			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Yp7";
			p.Address = 26;
			p.Type = YType;
		    p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
			p.FillEU(pinY);
			arl.Add(p);
			return arl;
		}

		public override void AnalyzePinAndFillCfgBuffer()
		{
			// Call this after the pins have absolute addresses. It writes the X and Y addresses,
			// the type code, and the enable input and output with their masks into the
			// configuration buffer.
			Pin pinX = GetPin("X");
			Pin pinY = GetPin("Y");
			X = pinX.AbsoluteAddress;
			Y = pinY.AbsoluteAddress;
				// Type: inttypes not available for Velocity Low Level
			if (XType == Pin.Types.VINT && YType == Pin.Types.VINT) {
					PrimitiveModule.ConfigurationBuffer[20] = 0;
			} else if (XType == Pin.Types.VREAL && YType == Pin.Types.VREAL) {
					PrimitiveModule.ConfigurationBuffer[20] = 1;
			} else if (XType == Pin.Types.VINT && YType == Pin.Types.VREAL) {
					PrimitiveModule.ConfigurationBuffer[20] = 2;
			} else {
					// Code 3 covers a VREAL X with a VINT Y, and any other pairing of pin types.
					PrimitiveModule.ConfigurationBuffer[20] = 3;
			}
			
			PrimitiveModule.ConfigurationBuffer[21] = 0; // cal type
			PrimitiveModule.ConfigurationBuffer[22] = 0; // R reseved
			PrimitiveModule.ConfigurationBuffer[23] = 0; // R reseved
			
			Pin p;
			p = GetPin("E");
			// A hidden E pin is pointed at DummyTrueAddress and DummyTrueBit before it is encoded.
			// The pin object itself keeps these values after the call.
			if (p.Hide) {
				p.AbsoluteAddress = DummyTrueAddress;
				p.Bit = DummyTrueBit;
			}
			E = p.AbsoluteAddress;
			MaskE = p.Bit;
			
			// EO is encoded with whatever address and bit it already has, whether or not it is
			// hidden.
			p = GetPin("EO");
            EO = p.AbsoluteAddress;
			MaskEO = p.Bit;
		}

		public override HMINodeGroup GenerateHMINode(PLC plc, bool page, HMI.ExportTypes type)
		{
			// Builds one group node, with sub code 0, that holds 16 analog nodes: X and Y as
			// read-only, then the 14 breakpoints as read/write, in the same order as the
			// enumeration codes.
			HMINodeGroup ng = new HMINodeGroup(Name);
			HMINode.HMIID_SetPLCCode(ref ng.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref ng.HMIID, UniqueID);
			HMINode.HMIID_SetSubCode(ref ng.HMIID, 0);
			ng.Category = HMI.Categories.COMPENSATOR_NODE;
			ng.Syncronize = true;
			// Every node uses the same sampling time, which is 50 times the loop time. A 10 ms
			// loop gives 500.
			int samplingTime = CompensatorLoopMilliseconds() * 50;
            ng.Xaml = SelriVo.Designer.XamlCreator.GetParametrizedXaml(SelriVo.Designer.XamlCreator.ObjType.COMPENSATOR_NODE, Remark);
			// x
			HMIAnalogNode n;
			Pin p;
			p = GetPin("X");
			n = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref n.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref n.HMIID, UniqueID);
			HMINode.HMIID_SetSubCode(ref n.HMIID, (int)Compensator_SUBIDS.CODE_X);
			n.Export = true;
			n.Name = "X";
			n.AccessRights = HMI.AccessRights.READABLE;
		    n.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_X");
			n.SamplingTime = samplingTime;
			n.Code = plc.Code;
			FillAnalogNode(ref n, ref p);
			// After the unit data is filled, the EU, formulas and digits are copied back onto pin
			// X. The pin then carries the same scaling as its HMI node.
			FillEUX(n);
			p.EU = n.EU;
			p.Formula = n.Formula;
			p.InvFormula = n.InvFormula;
			p.Digits = n.Digits;
			FillBlockAnalogNodeXaml(n, type, this);
			ng.AddNode(n);
			// y
			p = GetPin("Y");
			n = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref n.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref n.HMIID, UniqueID);
			HMINode.HMIID_SetSubCode(ref n.HMIID, (int)Compensator_SUBIDS.CODE_Y);
			n.Export = true;
			n.Name = "Y";
			n.AccessRights = HMI.AccessRights.READABLE;
		    n.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_Y");
			n.Code = plc.Code;
			n.SamplingTime = samplingTime;
			FillAnalogNode(ref n, ref p);
			// Uses the same pattern as X, but takes its unit data from EURangeY through FillEUY
			// and writes it back onto pin Y.
			FillEUY(n);
			p.EU = n.EU;
			p.Formula = n.Formula;
			p.InvFormula = n.InvFormula;
			p.Digits = n.Digits;
			FillBlockAnalogNodeXaml(n, type, this);
			ng.AddNode(n);
			// x1
			p = GetPin("X");
			n = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref n.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref n.HMIID, UniqueID);
			HMINode.HMIID_SetSubCode(ref n.HMIID, (int)Compensator_SUBIDS.CODE_XP1);
			n.Export = true;
			n.Name = "Xp1";
		    n.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
			n.Code = plc.Code;
			n.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
			FillAnalogNode(ref n, ref p);
			// Is assigned after FillAnalogNode, so it replaces any address that call derived from
			// the pin. Each offset added to SetpointsBufferAddress matches the offset of the
			// accessor with the same name.
			n.Address = PrimitiveModule.SetpointsBufferAddress;
			n.SamplingTime = samplingTime;
			FillBlockAnalogNodeXaml(n, type, this);
			ng.AddNode(n);
			// y1
			p = GetPin("Y");
			n = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref n.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref n.HMIID, UniqueID);
			HMINode.HMIID_SetSubCode(ref n.HMIID, (int)Compensator_SUBIDS.CODE_YP1);
			n.Export = true;
			n.Name = "Yp1";
		    n.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
			n.Code = plc.Code;
			n.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
			FillAnalogNode(ref n, ref p);
			FillEUY(n);
			// Offset 14 follows the Y-first-half layout. Yp2 through Yp7 add 16 through 26.
			n.Address = PrimitiveModule.SetpointsBufferAddress + 14;
			n.SamplingTime = samplingTime;
			FillBlockAnalogNodeXaml(n, type, this);
			ng.AddNode(n);
			// x2
			p = GetPin("X");
			n = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref n.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref n.HMIID, UniqueID);
			HMINode.HMIID_SetSubCode(ref n.HMIID, (int)Compensator_SUBIDS.CODE_XP2);
			n.Export = true;
			n.Name = "Xp2";
		    n.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
			n.Code = plc.Code;
			n.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
			FillAnalogNode(ref n, ref p);
			n.Address = PrimitiveModule.SetpointsBufferAddress + 2;
			n.SamplingTime = samplingTime;
			FillBlockAnalogNodeXaml(n, type, this);
			ng.AddNode(n);
			// y2
			p = GetPin("Y");
			n = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref n.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref n.HMIID, UniqueID);
			HMINode.HMIID_SetSubCode(ref n.HMIID, (int)Compensator_SUBIDS.CODE_YP2);
			n.Export = true;
			n.Name = "Yp2";
		    n.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
			n.Code = plc.Code;
			n.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
			FillAnalogNode(ref n, ref p);
			FillEUY(n);
			n.Address = PrimitiveModule.SetpointsBufferAddress + 16;
			n.SamplingTime = samplingTime;
			FillBlockAnalogNodeXaml(n, type, this);
			ng.AddNode(n);
			// x3
			p = GetPin("X");
			n = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref n.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref n.HMIID, UniqueID);
			HMINode.HMIID_SetSubCode(ref n.HMIID, (int)Compensator_SUBIDS.CODE_XP3);
			n.Export = true;
			n.Name = "Xp3";
		    n.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
			n.Code = plc.Code;
			n.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
			FillAnalogNode(ref n, ref p);
			n.Address = PrimitiveModule.SetpointsBufferAddress + 4;
			n.SamplingTime = samplingTime;
			FillBlockAnalogNodeXaml(n, type, this);
			ng.AddNode(n);
			// y3
			p = GetPin("Y");
			n = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref n.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref n.HMIID, UniqueID);
			HMINode.HMIID_SetSubCode(ref n.HMIID, (int)Compensator_SUBIDS.CODE_YP3);
			n.Export = true;
			n.Name = "Yp3";
		    n.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
			n.Code = plc.Code;
			n.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
			FillAnalogNode(ref n, ref p);
			FillEUY(n);
			n.Address = PrimitiveModule.SetpointsBufferAddress + 18;
			n.SamplingTime = samplingTime;
			FillBlockAnalogNodeXaml(n, type, this);
			ng.AddNode(n);
			// x4
			p = GetPin("X");
			n = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref n.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref n.HMIID, UniqueID);
			HMINode.HMIID_SetSubCode(ref n.HMIID, (int)Compensator_SUBIDS.CODE_XP4);
			n.Export = true;
			n.Name = "Xp4";
		    n.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
			n.Code = plc.Code;
			n.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
			FillAnalogNode(ref n, ref p);
			n.Address = PrimitiveModule.SetpointsBufferAddress + 6;
			n.SamplingTime = samplingTime;
			FillBlockAnalogNodeXaml(n, type, this);
			ng.AddNode(n);
			// y4
			p = GetPin("Y");
			n = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref n.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref n.HMIID, UniqueID);
			HMINode.HMIID_SetSubCode(ref n.HMIID, (int)Compensator_SUBIDS.CODE_YP4);
			n.Export = true;
			n.Name = "Yp4";
		    n.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
			n.Code = plc.Code;
			n.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
			FillAnalogNode(ref n, ref p);
			FillEUY(n);
			n.Address = PrimitiveModule.SetpointsBufferAddress + 20;
			n.SamplingTime = samplingTime;
			FillBlockAnalogNodeXaml(n, type, this);
			ng.AddNode(n);
			// x5
			p = GetPin("X");
			n = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref n.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref n.HMIID, UniqueID);
			HMINode.HMIID_SetSubCode(ref n.HMIID, (int)Compensator_SUBIDS.CODE_XP5);
			n.Export = true;
			n.Name = "Xp5";
		    n.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
			n.Code = plc.Code;
			n.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
			FillAnalogNode(ref n, ref p);
			n.Address = PrimitiveModule.SetpointsBufferAddress + 8;
			n.SamplingTime = samplingTime;
			FillBlockAnalogNodeXaml(n, type, this);
			ng.AddNode(n);
			// y5
			p = GetPin("Y");
			n = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref n.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref n.HMIID, UniqueID);
			HMINode.HMIID_SetSubCode(ref n.HMIID, (int)Compensator_SUBIDS.CODE_YP5);
			n.Export = true;
			n.Name = "Yp5";
		    n.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
			n.Code = plc.Code;
			n.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
			FillAnalogNode(ref n, ref p);
			FillEUY(n);
			n.Address = PrimitiveModule.SetpointsBufferAddress + 22;
			n.SamplingTime = samplingTime;
			FillBlockAnalogNodeXaml(n, type, this);
			ng.AddNode(n);
			// x6
			p = GetPin("X");
			n = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref n.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref n.HMIID, UniqueID);
			HMINode.HMIID_SetSubCode(ref n.HMIID, (int)Compensator_SUBIDS.CODE_XP6);
			n.Export = true;
			n.Name = "Xp6";
		    n.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
			n.Code = plc.Code;
			n.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
			FillAnalogNode(ref n, ref p);
			n.Address = PrimitiveModule.SetpointsBufferAddress + 10;
			n.SamplingTime = samplingTime;
			FillBlockAnalogNodeXaml(n, type, this);
			ng.AddNode(n);
			// y6
			p = GetPin("Y");
			n = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref n.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref n.HMIID, UniqueID);
			HMINode.HMIID_SetSubCode(ref n.HMIID, (int)Compensator_SUBIDS.CODE_YP6);
			n.Export = true;
			n.Name = "Yp6";
		    n.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
			n.Code = plc.Code;
			n.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
			FillAnalogNode(ref n, ref p);
			FillEUY(n);
			n.Address = PrimitiveModule.SetpointsBufferAddress + 24;
			n.SamplingTime = samplingTime;
			FillBlockAnalogNodeXaml(n, type, this);
			ng.AddNode(n);
			// x7
			p = GetPin("X");
			n = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref n.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref n.HMIID, UniqueID);
			HMINode.HMIID_SetSubCode(ref n.HMIID, (int)Compensator_SUBIDS.CODE_XP7);
			n.Export = true;
			n.Name = "Xp7";
		    n.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
			n.Code = plc.Code;
			n.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
			FillAnalogNode(ref n, ref p);
			n.Address = PrimitiveModule.SetpointsBufferAddress + 12;
			n.SamplingTime = samplingTime;
			FillBlockAnalogNodeXaml(n, type, this);
			ng.AddNode(n);
			// y7
			p = GetPin("Y");
			n = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref n.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref n.HMIID, UniqueID);
			HMINode.HMIID_SetSubCode(ref n.HMIID, (int)Compensator_SUBIDS.CODE_YP7);
			n.Export = true;
			n.Name = "Yp7";
		    n.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
			n.Code = plc.Code;
			n.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITEABLE;
			FillAnalogNode(ref n, ref p);
			FillEUY(n);
			n.Address = PrimitiveModule.SetpointsBufferAddress + 26;
			n.SamplingTime = samplingTime;
			FillBlockAnalogNodeXaml(n, type, this);
			ng.AddNode(n);
			
			ng.Remark = Remark;
			// Labels the group with the block Name when Remark is empty, and with the Remark
			// otherwise.
			if (ng.Remark == "") {
				ng.SetDisplayString(ng.Name, page);
			} else {
		    	ng.SetDisplayString(ng.Remark, page);
			}
			// Each node displays its own name. StartData1 is set to 40 minus the length of the
			// standard display string on a page, or 20 minus that length otherwise. A 12-character
			// string gives 28 on a page and 8 otherwise.
			foreach (HMINode hmin in ng.Nodes) {
				string ds = hmin.GetStandardDisplayString();
				hmin.DisplayString = hmin.Name;
				if (page) {
					hmin.StartData1 = 40 - ds.Length;
				} else {
					hmin.StartData1 = 20 - ds.Length;
				}
			}
			return ng;
		}

		private void FillEUX(HMIAnalogNode newanalognode)
		{
			// Takes the first entry in App.EUs whose Range equals EURangeX, using its Y-side unit
			// and formulas with 1 digit. Later entries with the same range are ignored.
			EU eu = null;
			foreach (EU i in App.EUs) {
				if (i.Range == EURangeX) {
					eu = i;
					break;
				}
			}
			if (eu != null) {
				newanalognode.EU = eu.UnitY;
				newanalognode.Formula = eu.FormulaY;
				newanalognode.InvFormula = eu.FormulaYInv;
				newanalognode.Digits = 1;
			} else if (EURangeX == EU.Ranges.VPERCENTUAL) {
				newanalognode.EU = "%";
				// Scales the 16-bit range to percent: 65535 gives 100.0 and 32768 gives about
				// 50.0. The inverse formula multiplies back.
				newanalognode.Formula = "Me/655.35";
				newanalognode.InvFormula = "Me*655.35";
				newanalognode.Digits = 1;
			} else if (EURangeX == EU.Ranges.VNUMBER) {
				newanalognode.EU = "";
				newanalognode.Formula = "";
				newanalognode.InvFormula = "";
				newanalognode.Digits = 0;
			}
		}

		private void FillEUY(HMIAnalogNode newanalognode)
		{
			// Repeats FillEUX's lookup and fallbacks, keyed on EURangeY.
			EU eu = null;
			foreach (EU i in App.EUs) {
				if (i.Range == EURangeY) {
					eu = i;
					break;
				}
			}
			if (eu != null) {
				newanalognode.EU = eu.UnitY;
				newanalognode.Formula = eu.FormulaY;
				newanalognode.InvFormula = eu.FormulaYInv;
				newanalognode.Digits = 1;
			} else if (EURangeY == EU.Ranges.VPERCENTUAL) {
				newanalognode.EU = "%";
				newanalognode.Formula = "Me/655.35";
				newanalognode.InvFormula = "Me*655.35";
				newanalognode.Digits = 1;
			} else if (EURangeY == EU.Ranges.VNUMBER) {
				newanalognode.EU = "";
				newanalognode.Formula = "";
				newanalognode.InvFormula = "";
				newanalognode.Digits = 0;
			}
		}
		
		/// <summary>
		/// Overrides the base hook with an empty body, so this block does not update any pin from
		/// HMI data.
		/// </summary>
		public override void FillPinsbyHMI()
		{
			
		}
	}
}
