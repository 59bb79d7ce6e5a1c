/*
 * Defines a family of one-input, one-output PLC blocks that move, cast or transform a value from
 * pin X to pin Y. The chosen operation is an enum value that drives two things. Its low 12 bits go
 * into the 32-byte configuration buffer. The full value picks the data types of the X and Y pins.
 * Each subclass's CreateForLibrary adds the X and Y pins before setting Type, because the Type
 * setter looks those pins up. AnalyzePinAndFillCfgBuffer later writes the pins' absolute
 * addresses, so bytes 20-21 hold the operation code, 24-27 the X address and 28-31 the Y address.
 */
using System;
using System.Collections;
using System.Data;
using System.IO.MemoryMappedFiles;
using System.Text;
using System.Windows.Forms;
using RalroVio.Controls;
using SelriVo.IO;
using LorleLor;
using LorleLor.Serialization;

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class PromoterBlockWce : CodeBlockWce
	{
		#region Constants

		/// <summary>
		/// Size of the buffer the constructor allocates. It must stay at least 32, because AddressY
		/// writes up to byte 31.
		/// </summary>
		private const int CONFIG_BUFFER = 32;
		#endregion

		#region Public Fields

		/// <summary>
		/// Holds the full enum value, including the bits above 4095 that the buffer drops.
		/// Assigning this field directly skips the pin retyping and buffer write done by the Type
		/// setter.
		/// </summary>
		[BinSerializable(300)]
		public PromoterBlockWce.Types ExtendedType;
		#endregion

		#region Enums

		/// <summary>
		/// The low 12 bits are the code written to the buffer. The values 4096, 8192, 12288 and
		/// 16384 added on top only separate variants that share a code, and only the Type setter's
		/// pin typing looks at them. For example, MOVE_16u_16s is 16384 + 32, so it writes 32, the
		/// same code as MOVE_16_16.
		/// </summary>
		public enum Types
		{
            MOVE_8_8 = 0,
            MOVE_8u_8u = 4096,
            MOVE_8s_8s = 8192,
            MOVE_8s_8u = 12288,
            MOVE_8u_8s = 16384,
            INVERT_8_8 = 1,
            INVERT_8u_8u = 4097,
            INVERT_8s_8s = 8193,
            CHANGE_8s_8s = 16,
            ABS_8s_8s = 17,
            MOVE_16_16 = 32,
            MOVE_16u_16u = 4128,
            MOVE_16s_16s = 8224,
            MOVE_16s_16u = 12320,
            MOVE_16u_16s = 16416,
            INVERT_16_16 = 33,
            INVERT_16u_16u = 4129,
            INVERT_16s_16s = 8225,
            PROMOTE_8u_16u = 34,
            CHANGE_16s_16s = 49,
            ABS_16s_16s = 50,
            PROMOTE_8s_16s = 48,
			MOVE_32_32 = 64,
			MOVE_32u_32u = 4160,
			MOVE_32s_32s = 8256,
			MOVE_32s_32u = 12352,
			MOVE_32u_32s = 16448,
            INVERT_32_32 = 65,
            INVERT_32u_32u = 4161,
            INVERT_32s_32s = 8257,
            PROMOTE_8u_32u = 66,
            PROMOTE_16u_32u = 67,
            PROMOTE_8s_32s = 80,
            PROMOTE_16s_32s = 81,
            CHANGE_32s_32s = 82,
            ABS_32s_32s = 83,
            PROMOTE_16u_8u = 96,
            PROMOTE_16u_8s = 97,
            PROMOTE_16s_8u = 98,
            PROMOTE_16s_8s = 99,
            PROMOTE_32u_16u = 100,
            PROMOTE_32u_16s = 101,
            PROMOTE_32s_16u = 102,
            PROMOTE_32s_16s = 103,
            PROMOTE_16s_F = 104,
            PROMOTE_16u_F = 105,
            PROMOTE_F_16s = 106,
            PROMOTE_F_16u = 107,
            PROMOTE_32s_F = 108,
            PROMOTE_32u_F = 109,
            PROMOTE_F_32s = 110,
            PROMOTE_F_32u = 111,
            MOVE_F_F = 112,
            CHANGE_F_F = 113,
            ABS_F_F = 114,
            CEIL_F_F = 115,
            FLOOR_F_F = 116,
            SIN_F_F = 117,
            COS_F_F = 118,
            LN_F_F = 119,
            LOG_F_F = 120,
            SQRT_F_F = 121,
            POWER2_F_F = 122
		}
		#endregion
		#region Public Properties

		public PromoterBlockWce.Types Type
		{
			get
			{
				return ExtendedType;
			}
			set
			{
				ExtendedType = value;

				// Masking with 4095 keeps the low 12 bits: INVERT_32s_32s is 8257, and 8257 & 4095
				// = 65. The two bytes follow BitConverter's machine byte order, so a little-endian
				// host stores 0x41 then 0x00.
				byte[] b = BitConverter.GetBytes((UInt16)((int)ExtendedType & 4095));
				// Assumes ConfigurationBuffer has already been allocated, which the constructor
				// does.
				PrimitiveModule.ConfigurationBuffer[20] = b[0];
				PrimitiveModule.ConfigurationBuffer[21] = b[1];

				// Maps each type to pin types: 8-bit unsigned gives BOOL, 8-bit signed BYTE, 16s
				// INT, 16u WORD, 32s DINT, 32u DWORD and F FLOATING. The X and Y pins must already
				// exist on the block when Type is set.
				switch (ExtendedType)
				{
                    case Types.MOVE_8s_8s:
                    case Types.INVERT_8s_8s:
                    case Types.CHANGE_8s_8s:
                    case Types.ABS_8s_8s:
                        GetPin("X").Type = Pin.Types.BYTE;
						GetPin("Y").Type = Pin.Types.BYTE;
						break;

                    case Types.MOVE_8u_8u:
                    case Types.INVERT_8u_8u:
                        GetPin("X").Type = Pin.Types.BOOL;
						GetPin("Y").Type = Pin.Types.BOOL;
						break;

                    case Types.MOVE_8s_8u:
                        GetPin("X").Type = Pin.Types.BYTE;
						GetPin("Y").Type = Pin.Types.BOOL;
						break;

                    case Types.MOVE_8u_8s:
                        GetPin("X").Type = Pin.Types.BOOL;
						GetPin("Y").Type = Pin.Types.BYTE;
						break;

                    case Types.MOVE_16s_16s:
                    case Types.INVERT_16s_16s:
                    case Types.CHANGE_16s_16s:
                    case Types.ABS_16s_16s:
						GetPin("X").Type = Pin.Types.INT;
						GetPin("Y").Type = Pin.Types.INT;
						break;

                    case Types.MOVE_16u_16u:
                    case Types.INVERT_16u_16u:
                        GetPin("X").Type = Pin.Types.WORD;
						GetPin("Y").Type = Pin.Types.WORD;
						break;

                    case Types.MOVE_16s_16u:
                        GetPin("X").Type = Pin.Types.INT;
						GetPin("Y").Type = Pin.Types.WORD;
						break;

                    case Types.MOVE_16u_16s:
                        GetPin("X").Type = Pin.Types.WORD;
						GetPin("Y").Type = Pin.Types.INT;
						break;

                    case Types.MOVE_32s_32s:
                    case Types.INVERT_32s_32s:
                    case Types.CHANGE_32s_32s:
                    case Types.ABS_32s_32s:
						GetPin("X").Type = Pin.Types.DINT;
						GetPin("Y").Type = Pin.Types.DINT;
						break;

                    case Types.MOVE_32u_32u:
                    case Types.INVERT_32u_32u:
                        GetPin("X").Type = Pin.Types.DWORD;
						GetPin("Y").Type = Pin.Types.DWORD;
						break;

                    case Types.MOVE_32s_32u:
                        GetPin("X").Type = Pin.Types.DINT;
						GetPin("Y").Type = Pin.Types.DWORD;
						break;

                    case Types.MOVE_32u_32s:
                        GetPin("X").Type = Pin.Types.DWORD;
						GetPin("Y").Type = Pin.Types.DINT;
						break;

                    case Types.PROMOTE_8u_16u:
                        GetPin("X").Type = Pin.Types.BOOL;
						GetPin("Y").Type = Pin.Types.WORD;
						break;

                    case Types.PROMOTE_16s_32s:
                        GetPin("X").Type = Pin.Types.INT;
						GetPin("Y").Type = Pin.Types.DINT;
						break;

                    case Types.PROMOTE_16u_32u:
                        GetPin("X").Type = Pin.Types.WORD;
						GetPin("Y").Type = Pin.Types.DWORD;
						break;

                    case Types.PROMOTE_8s_16s:
                        GetPin("X").Type = Pin.Types.BYTE;
						GetPin("Y").Type = Pin.Types.INT;
						break;

                    case Types.PROMOTE_16u_8u:
                        GetPin("X").Type = Pin.Types.WORD;
						GetPin("Y").Type = Pin.Types.BOOL;
						break;

                    case Types.PROMOTE_16s_8s:
                        GetPin("X").Type = Pin.Types.INT;
						GetPin("Y").Type = Pin.Types.BYTE;
						break;

                    case Types.PROMOTE_32u_16u:
                        GetPin("X").Type = Pin.Types.DWORD;
						GetPin("Y").Type = Pin.Types.WORD;
						break;

                    case Types.PROMOTE_32s_16s:
                        GetPin("X").Type = Pin.Types.DINT;
						GetPin("Y").Type = Pin.Types.INT;
						break;

                    case Types.PROMOTE_32s_16u:
                        GetPin("X").Type = Pin.Types.DINT;
						GetPin("Y").Type = Pin.Types.WORD;
						break;

                    case Types.PROMOTE_32u_16s:
                        GetPin("X").Type = Pin.Types.DWORD;
						GetPin("Y").Type = Pin.Types.INT;
						break;

                    case Types.PROMOTE_16s_F:
                        GetPin("X").Type = Pin.Types.INT;
						GetPin("Y").Type = Pin.Types.FLOATING;
						break;

                    case Types.PROMOTE_16u_F:
                        GetPin("X").Type = Pin.Types.WORD;
						GetPin("Y").Type = Pin.Types.FLOATING;
						break;

                    case Types.PROMOTE_F_16s:
                        GetPin("X").Type = Pin.Types.FLOATING;
						GetPin("Y").Type = Pin.Types.INT;
						break;

                    case Types.PROMOTE_F_16u:
                        GetPin("X").Type = Pin.Types.FLOATING;
						GetPin("Y").Type = Pin.Types.WORD;
						break;

                    case Types.PROMOTE_32s_F:
                        GetPin("X").Type = Pin.Types.DINT;
						GetPin("Y").Type = Pin.Types.FLOATING;
						break;

                    case Types.PROMOTE_32u_F:
                        GetPin("X").Type = Pin.Types.DWORD;
						GetPin("Y").Type = Pin.Types.FLOATING;
						break;

                    case Types.PROMOTE_F_32s:
                        GetPin("X").Type = Pin.Types.FLOATING;
						GetPin("Y").Type = Pin.Types.DINT;
						break;

                    case Types.PROMOTE_F_32u:
                        GetPin("X").Type = Pin.Types.FLOATING;
						GetPin("Y").Type = Pin.Types.DWORD;
						break;

                    case Types.MOVE_F_F:
                    case Types.CHANGE_F_F:
						GetPin("X").Type = Pin.Types.FLOATING;
						GetPin("Y").Type = Pin.Types.FLOATING;
						break;

					// Types with no case keep whatever pin types the pins already have, though the
					// buffer code is still written. This covers MOVE_16_16, PROMOTE_8u_32u and the
					// float functions from ABS_F_F to POWER2_F_F.
					default:
						break;
				}
			}
		}

		/// <summary>
		/// Maps to the visibility of pin E: true shows the pin and false hides it.
		/// </summary>
		public bool Enable
		{
			get
			{
				return !GetPin("E").Hide;
			}
			set
			{
				GetPin("E").Hide = !value;
			}
		}

		/// <summary>
		/// Same mapping as Enable, applied to pin EO.
		/// </summary>
		public bool EnableOut
		{
			get
			{
				return !GetPin("EO").Hide;
			}
			set
			{
				GetPin("EO").Hide = !value;
			}
		}

		/// <summary>
		/// Write-only. Stores the int in bytes 24-27 using BitConverter's byte order.
		/// </summary>
		public int AddressX
		{
			set
			{
				int offset = 24;

				byte[] result = BitConverter.GetBytes(value);

				PrimitiveModule.ConfigurationBuffer[offset + 0] = result[0];
				PrimitiveModule.ConfigurationBuffer[offset + 1] = result[1];
				PrimitiveModule.ConfigurationBuffer[offset + 2] = result[2];
				PrimitiveModule.ConfigurationBuffer[offset + 3] = result[3];
			}
		}

		/// <summary>
		/// Write-only. Fills bytes 28-31, the last four bytes of the 32-byte buffer.
		/// </summary>
		public int AddressY
		{
			set
			{
				int offset = 28;

				byte[] result = BitConverter.GetBytes(value);

				PrimitiveModule.ConfigurationBuffer[offset + 0] = result[0];
				PrimitiveModule.ConfigurationBuffer[offset + 1] = result[1];
				PrimitiveModule.ConfigurationBuffer[offset + 2] = result[2];
				PrimitiveModule.ConfigurationBuffer[offset + 3] = result[3];
			}
		}
		#endregion

		#region Contructors
		/// <summary>
		/// Allocates a zero-filled buffer, so any byte the setters don't write stays zero. It also
		/// zeroes the scheduling fields. No pins are created here, so Type can't be set until a
		/// caller adds X and Y.
		/// </summary>
		public PromoterBlockWce()
		{
			PrimitiveModule.ISC = 3;
			PrimitiveModule.ConfigurationBuffer = new Byte[CONFIG_BUFFER];

			this.Mask = 0;
			this.MaskAddress = 0;
			this.Cycles = 0;
			this.QuantumTime = 0;
			this.StackSegment = 0;
		}
		#endregion




        /// <summary>
        /// Complements the Type setter: together they fill bytes 20-31 of the buffer. The setter
        /// covers the code bytes, and this method writes the current absolute addresses of X and Y.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            AddressX = GetPin("X").AbsoluteAddress;
            AddressY = GetPin("Y").AbsoluteAddress;
        }


        /// <summary>
        /// Acts only for Invert, Change and Move blocks. Cast, ABS and math-function blocks inherit
        /// it but do nothing here.
        /// </summary>
        public override void FillPinsbyHMI()
        {
            if (this is InvertBlockWce ||
                this is ChangeBlockWce ||
                this is MoveBlockWce)
            {
                Pin x = this.GetPin("X");
                Pin y = this.GetPin("Y");

                // FillPinByPin is called first with Y and X. Then it is called with each pin
                // enumerated from Y, paired with X again.
                SketchBlock.FillPinByPin(y, x);
                foreach (Pin item in y)
                {
                    SketchBlock.FillPinByPin(item, x);
                    // Skips this block itself, so the recursion only re-runs FillPinsbyHMI on
                    // other blocks that own the enumerated pins.
                    if (item.Parent != this)
                        item.Parent.FillPinsbyHMI();
                }
            }
        }
    }


	public class MoveBlockWce : PromoterBlockWce
	{
		#region Contructors
		/// <summary>
		/// Sets the help pages for this block. Base construction has already allocated the buffer
		/// and set ISC to 3.
		/// </summary>
		public MoveBlockWce()
			: base()
		{
			Help1 = "intro_move.htm";
            Help2 = "configuration_move.htm";
			Help3 = "";
		}
		#endregion

		#region Load/Save Methods
		/// <summary>
		/// Pins are added before Type is assigned because the setter calls GetPin. MOVE_16s_16s is
		/// 8224, and 8224 &amp; 4095 = 32 goes to bytes 20-21, with both pins staying INT.
		/// Identifier 101 is shared with the Cast, Change and Invert factories.
		/// </summary>
		public static MoveBlockWce CreateForLibrary()
		{
			MoveBlockWce movecode = new MoveBlockWce();
			movecode.Pins = new ArrayList();
			movecode.Pins.Clear();
			movecode.Pins.Add(new Pin("X", Pin.Types.INT, false, 1, 0));
			movecode.Pins.Add(new Pin("Y", Pin.Types.INT, true, 1, 2));
			movecode.BlockShape = Drawable.BlockShapes.ArrowSimple;
			movecode.Name = "Move?";
			movecode.Type = PromoterBlockWce.Types.MOVE_16s_16s;
			movecode.ImageResource = "IMG_MOVE";
			movecode.Identifier = 101;
			return movecode;
        }
		#endregion
	}


	public class PromoBlockWce : PromoterBlockWce
	{
		#region Contructors
		/// <summary>
		/// Unlike the other subclasses, sets no help pages.
		/// </summary>
		public PromoBlockWce()
			: base()
		{
        }
		#endregion

		#region Load/Save Methods
		/// <summary>
		/// PROMOTE_16s_32s is 81, which is below 4096, so 81 is written unchanged. The setter then
		/// confirms the INT and DINT pin types built just above.
		/// </summary>
		public static PromoBlockWce CreateForLibrary()
		{
			PromoBlockWce movecode = new PromoBlockWce();
            movecode.Pins = new ArrayList();
			movecode.Pins.Clear();
			movecode.Pins.Add(new Pin("X", Pin.Types.INT, false, 1, 0));
			movecode.Pins.Add(new Pin("Y", Pin.Types.DINT, true, 1, 2));
			movecode.BlockShape = Drawable.BlockShapes.ArrowSimple;
			movecode.Name = "Cast?";
			movecode.Type = PromoterBlockWce.Types.PROMOTE_16s_32s;
			movecode.ImageResource = "IMG_PROMO";
			movecode.Identifier = 101;
			return movecode;
        }
		#endregion
	}

    public class ChangeBlockWce : PromoterBlockWce
    {
        #region Contructors
        /// <summary>
        /// Sets the help pages for the change-sign block.
        /// </summary>
        public ChangeBlockWce()
            : base()
        {
            Help1 = "intro_changesign.htm";
            Help2 = "configuration_changesign.htm";
            Help3 = "";
        }
        #endregion

        #region Load/Save Methods
        /// <summary>
        /// The pins are built as BOOL, but setting CHANGE_16s_16s (49) retypes both X and Y to INT.
        /// The returned block therefore has INT pins and code 49.
        /// </summary>
        public static ChangeBlockWce CreateForLibrary()
        {
            ChangeBlockWce movecode = new ChangeBlockWce();
            movecode.Pins = new ArrayList();
            movecode.Pins.Clear();
            movecode.Pins.Add(new Pin("X", Pin.Types.BOOL, false, 1, 0));
            movecode.Pins.Add(new Pin("Y", Pin.Types.BOOL, true, 1, 2));
            movecode.BlockShape = Drawable.BlockShapes.ArrowSimple;
            movecode.Name = "Change?";
            movecode.Type = PromoterBlockWce.Types.CHANGE_16s_16s;
            movecode.ImageResource = "IMG_CHANGE";
            movecode.Identifier = 101;
            return movecode;
        }
        #endregion
    }

    public class InvertBlockWce : PromoterBlockWce
    {
        #region Contructors
        /// <summary>
        /// Sets the help pages for this block.
        /// </summary>
        public InvertBlockWce()
            : base()
        {
            Help1 = "intro_bitbit.htm";
            Help2 = "configuration_math2args.htm";
            Help3 = "";
        }
        #endregion

        #region Load/Save Methods
        /// <summary>
        /// INVERT_16s_16s is 8225, so 8225 &amp; 4095 = 33 is written. The setter also turns the
        /// BOOL pins created above into INT.
        /// </summary>
        public static InvertBlockWce CreateForLibrary()
        {
            InvertBlockWce movecode = new InvertBlockWce();
            movecode.Pins = new ArrayList();
            movecode.Pins.Clear();
            movecode.Pins.Add(new Pin("X", Pin.Types.BOOL, false, 1, 0));
            movecode.Pins.Add(new Pin("Y", Pin.Types.BOOL, true, 1, 2));
            movecode.BlockShape = Drawable.BlockShapes.ArrowSimple;
            movecode.Name = "Invert?";
            movecode.Type = PromoterBlockWce.Types.INVERT_16s_16s;
            movecode.ImageResource = "IMG_INVERT";
            movecode.Identifier = 101;
            return movecode;
        }
        #endregion
    }

    public class ABSBlockWce : PromoterBlockWce
    {
        #region Contructors
        /// <summary>
        /// Uses the same help pages as MathFunctionBlockWce.
        /// </summary>
        public ABSBlockWce()
            : base()
        {
            Help1 = "intro_abs.htm";
            Help2 = "configuration_abs.htm";
            Help3 = "";
        }
        #endregion

        #region Load/Save Methods
        /// <summary>
        /// ABS_16s_16s writes code 50 and keeps both pins INT. Identifier 200 is shared only with
        /// MathFunctionBlockWce.
        /// </summary>
        public static ABSBlockWce CreateForLibrary()
        {
            ABSBlockWce movecode = new ABSBlockWce();
            movecode.Pins = new ArrayList();
            movecode.Pins.Clear();
            movecode.Pins.Add(new Pin("X", Pin.Types.INT, false, 1, 0));
            movecode.Pins.Add(new Pin("Y", Pin.Types.INT, true, 1, 2));
            movecode.BlockShape = Drawable.BlockShapes.ArrowSimple;
            movecode.Name = "ABS?";
            movecode.Type = PromoterBlockWce.Types.ABS_16s_16s;
            movecode.ImageResource = "IMG_ABS";
            movecode.Identifier = 200;
            return movecode;
        }
        #endregion
    }

    public class MathFunctionBlockWce : PromoterBlockWce
    {
        #region Contructors
        /// <summary>
        /// Reuses the ABS help pages.
        /// </summary>
        public MathFunctionBlockWce()
            : base()
        {
            Help1 = "intro_abs.htm";
            Help2 = "configuration_abs.htm";
            Help3 = "";
        }
        #endregion

        #region Load/Save Methods
        /// <summary>
        /// SIN_F_F (117) has no case in the Type setter, so the FLOATING pin types set here are
        /// what remain. Code 117 is written to bytes 20-21.
        /// </summary>
        public static MathFunctionBlockWce CreateForLibrary()
        {
            MathFunctionBlockWce movecode = new MathFunctionBlockWce();
            movecode.Pins = new ArrayList();
            movecode.Pins.Clear();
            movecode.Pins.Add(new Pin("X", Pin.Types.FLOATING, false, 1, 0));
            movecode.Pins.Add(new Pin("Y", Pin.Types.FLOATING, true, 1, 2));
            movecode.BlockShape = Drawable.BlockShapes.ArrowSimple;
            movecode.Name = "MathFunc?";
            movecode.Type = PromoterBlockWce.Types.SIN_F_F;
            movecode.ImageResource = "IMG_MATHFUNC";
            movecode.Identifier = 200;
            return movecode;
        }
        #endregion
    }
}
