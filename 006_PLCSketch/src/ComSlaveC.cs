/*
 * Keeps the settings of a serial slave block in the configuration buffer, including an optional
 * watchdog section that changes the buffer's size. The function code setter shows and hides X and
 * Y the opposite way from the master block. The watchdog properties also keep serialized copies of
 * their values, so those values survive while the buffer is in its short 25-byte form. Turning Wdt
 * on or off grows the buffer to 30 bytes or cuts it back to 25. The size of the variable work
 * buffer follows the same flag.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.Xml.Serialization;
using RalroVio.Controls;
using SelriVo.Designer;
using LorleLor;
using LorleLor.Serialization;

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
    public class ComSlaveC: ComunicationBlockC
    {
		/// <summary>
		/// These copies are what the watchdog getters return. Their values are kept even when bytes
		/// 25 to 29 are not in the buffer.
		/// </summary>
		[BinSerializable(400)] public UInt16 WdtT1Save = 0;
		[BinSerializable(401)] public UInt16 WdtT2Save = 0;
		[BinSerializable(402)] public byte nUpdatesSave = 0;

		//Function code.
        public byte FC
        {
			get { int o= 12;  return PrimitiveModule.ConfigurationBuffer[o]; }
			
            set
            {
				int o= 12;
                PrimitiveModule.ConfigurationBuffer[o] = value;
                // Read codes (3, 4, 101) show X and hide Y, and write codes (16, 103, 105) show Y.
                // Other codes are only stored.
                switch (value)
                {
                    case FUNC_READ_HOLDING_REGISTERS:
						GetPin("X").Hide = false;
						GetPin("Y").Hide = true;
						ImageResource = "IMG_SERSLAVE_OUT";
                        Read1Write0 = true;
                        break;

                    case FUNC_READ_INPUT_REGISTERS:
						GetPin("X").Hide = false;
						GetPin("Y").Hide = true;
						ImageResource = "IMG_SERSLAVE_OUT";
                        Read1Write0 = true;
                        break;

						case 101:
							GetPin("X").Hide = false;
							GetPin("Y").Hide = true;
							ImageResource = "IMG_SERSLAVE_OUT";
							Read1Write0 = true;
							break;
				
                    case FUNC_PRESET_MULTIBLE_REGISTERS:
						GetPin("X").Hide = true;
						GetPin("Y").Hide = false;
						ImageResource = "IMG_SERSLAVE_OUT";
                        Read1Write0 = false;
                        break;

						case 103:
						case 105:
							GetPin("X").Hide = true;
							GetPin("Y").Hide = false;
							Read1Write0 = false;
							ImageResource = "IMG_SERSLAVE_OUT";
							break;

					default:
						break;
                }
            }
        }

        /// <summary>
        /// Offset and RedirectIndex both map to byte 11, so writing one changes the other.
        /// </summary>
        public byte Offset
		{
			get { int o = 11; return PrimitiveModule.ConfigurationBuffer[o]; }
			set { int o = 11; PrimitiveModule.ConfigurationBuffer[o] = value; }
		}
        #region Modbus Configuration
		
        /// <summary>
        /// Byte 0x18 holds a one-hot mask, and the getter turns it back into a bit index. For
        /// example, 0x08 gives 3, while 0 or a mask with several bits set gives 0.
        /// </summary>
        public byte BitNumber
        {
			get
			{
				//Transform the Mask into BitNumber
				int Mask = PrimitiveModule.ConfigurationBuffer[0x18];
				for (int i = 0; i < 8; i++)
				{
					if (Mask == 1 << i)
					{
						return (byte)i;
					}
				}
				return 0;
			}
			set
			{
				int m = 0;
				// After the byte cast, an index of 8 or more stores 0.
				m = 1 << value;
				PrimitiveModule.ConfigurationBuffer[0x18] = (byte)m;
			}
        }
		// 3 Bytes Little endian.
		public UInt32 SlaveRegister
		{
			get { int o = 13; return BitConverter.ToUInt32(PrimitiveModule.ConfigurationBuffer, o) & 0x00FFFFFF; }
			set
			{
				int o = 13; byte[] b = System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[o] = b[0];
				PrimitiveModule.ConfigurationBuffer[o + 1] = b[1];
				PrimitiveModule.ConfigurationBuffer[o + 2] = b[2];
			}
		}
        
        public UInt16 WdtT1
        {
            get { return WdtT1Save; }
            // Bytes 26 and 27 are written only in the 30-byte layout. The saved copy is updated in
            // either case.
            set {
				if (PrimitiveModule.ConfigurationBuffer.Length > 26)
				{
					int o = 26; byte[] b = System.BitConverter.GetBytes(value); PrimitiveModule.ConfigurationBuffer[o] = b[0]; PrimitiveModule.ConfigurationBuffer[o + 1] = b[1];
				}
				WdtT1Save = value; }
        }
        public byte nUpdates
        {
			get { return nUpdatesSave; }
			// The update count lives at byte 25, which exists only in the 30-byte layout.
			set { if (PrimitiveModule.ConfigurationBuffer.Length > 26) { PrimitiveModule.ConfigurationBuffer[25] = value; } nUpdatesSave = value; }
        }
		public UInt16 WdtT2
		{
			get { return WdtT2Save; }
			set
			{
				if (PrimitiveModule.ConfigurationBuffer.Length > 26)
				{
					// WdtT2 uses bytes 28-29 in the extended layout.
					int o = 28; byte[] b = System.BitConverter.GetBytes(value); PrimitiveModule.ConfigurationBuffer[o] = b[0]; PrimitiveModule.ConfigurationBuffer[o + 1] = b[1];
				}
				WdtT2Save = value;
			}
		}
		public bool Wdt
		{
			get { return (this.PrimitiveModule.ConfigurationBuffer[0x01] & 0x08) == 0x08; }
			// Bit 0x08 of byte 1 is set before any resize, so the flag is copied into the new
			// buffer.
			set
			{
				if (value) this.PrimitiveModule.ConfigurationBuffer[0x01] |= 0x08;
				else this.PrimitiveModule.ConfigurationBuffer[0x01] &= 0xF7;

				// Growing keeps bytes 0 to 24 and resets the watchdog values to 100, 100 and 1,
				// which also overwrites the saved copies.
				if (value && this.PrimitiveModule.ConfigurationBuffer.Length == 25)
				{
					byte[] oldbuffer = this.PrimitiveModule.ConfigurationBuffer;
					this.PrimitiveModule.ConfigurationBuffer = new byte[30];
					Array.Copy(oldbuffer, this.PrimitiveModule.ConfigurationBuffer, oldbuffer.Length);
					WdtT1 = 100;
					WdtT2 = 100;
					nUpdates = 1;
				}
				// Shrinking drops bytes 25 to 29. The saved copies still hold their last values.
				if (!value && this.PrimitiveModule.ConfigurationBuffer.Length == 30)
				{
					byte[] oldbuffer = this.PrimitiveModule.ConfigurationBuffer;
					this.PrimitiveModule.ConfigurationBuffer = new byte[25];
					Array.Copy(oldbuffer, this.PrimitiveModule.ConfigurationBuffer, this.PrimitiveModule.ConfigurationBuffer.Length);
				}
				
			}
		}
		public byte RedirectIndex
		{
			get { int o = 11; return PrimitiveModule.ConfigurationBuffer[o]; }
			set { int o = 11; PrimitiveModule.ConfigurationBuffer[o] = value; }
		}
		public bool Broadcast
		{
			get { return (this.PrimitiveModule.ConfigurationBuffer[0x01] & 0x20) == 0x20; }
			set
			{
				if (value) this.PrimitiveModule.ConfigurationBuffer[0x01] |= 0x20;
				else this.PrimitiveModule.ConfigurationBuffer[0x01] &= 0xDF;
				// Assigning FC to itself runs the FC setter again, which reapplies pin visibility,
				// image and read flag for the stored code.
				FC = FC; // Load current FC Config.
			}
		}
		/// <summary>
		/// Byte 16 holds the data length with no clamp and no side effects, unlike the master's
		/// nBytes.
		/// </summary>
		public byte RedirectnBytes
        {
			get { int o = 16; return this.PrimitiveModule.ConfigurationBuffer[o]; }
			set { int o = 16; this.PrimitiveModule.ConfigurationBuffer[o] = value; }
        }
        #endregion

		public override bool VariableWorkBuffer()
		{
			return true;
		}

		public override bool VariableBackupWorkBuffer()
		{
			return true;
		}

		//Return 0 if no variable work buffer is required.
		public override int LenVariableWorkBuffer()
		{
			// The watchdog adds five bytes to the work buffer, so the total is 10 when Wdt is set
			// and 5 otherwise.
			return 5 + (Wdt ? 5 : 0);
		}

		public  override int LenVariableBackupWorkBuffer()
		{
			return 0;
		}

		#region Constructors and Generation Code
		public ComSlaveC ()
        {
			PrimitiveModule.ISC = 27;
			// The 30-byte buffer is allocated while the Wdt bit is still clear, so the watchdog
			// setters can write their bytes right away.
			PrimitiveModule.ConfigurationBuffer = new byte[30];

			// FC is still 0 at this point, so the FC setter it calls takes the default branch and
			// does not look up any pins.
			Broadcast = false;

            Mask = 0;
            MaskAddress = 0;

            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
			TimeToRun = 250;

			Help1 = "intro_mbmaster.htm"; //You could specify a specific section->here.htm#section2
			Help2 = "configuration_mbmaster.htm";
			Help3 = "";
        }

		public static ComSlaveC CreateForLibrary()
		{
            ComSlaveC mycodeblock = new ComSlaveC();
            mycodeblock.Pins = new ArrayList();
			mycodeblock.Pins.Clear();

			mycodeblock.Name = "SMsg?";
			mycodeblock.ImageResource = "IMG_SERSLAVE_OUT";
			mycodeblock.Identifier = 125;
            
            mycodeblock.Pins.Add(new Pin("E", Pin.Types.BOOL, false, 3, 0));
            mycodeblock.Pins.Add(new Pin("Err", Pin.Types.BOOL, true, 2, 3));
			mycodeblock.Pins.Add(new Pin("CallOK", Pin.Types.BOOL, true, 3, 3));

            // Slave mode renames no pin, so the Mode setter only stores the two mode bits.
            mycodeblock.Mode = Modes.Slave;

			mycodeblock.Pins.Add(new Pin("X", Pin.Types.UINT, false, 1, 0));
			mycodeblock.Pins.Add(new Pin("Y", Pin.Types.UINT, true, 1, 3));

            mycodeblock.FC = 3;
            mycodeblock.SlaveRegister = 1;
            mycodeblock.TimeToRun = 2000;
            mycodeblock.TimeoutCOM = 1000;
            // This is written into bytes 26 and 27 because the constructor made the buffer 30
            // bytes long.
            mycodeblock.WdtT1 = 1000;

			mycodeblock.Broadcast = false;

            mycodeblock.nUpdates = 2;
            mycodeblock.WdtT2 = 1000;
            
			mycodeblock.BlockShape = Drawable.BlockShapes.Hole;

			mycodeblock.Mode = Modes.Slave;
			return mycodeblock;
		}
		
		/// <summary>
		/// The cast to byte keeps only the low eight bits of the length, and nothing clamps it.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer()
		{
			base.AnalyzePinAndFillCfgBuffer();
			// Current pin x type.
 			
            if ((GetPin("X").Type & Pin.Types.STRUCT) == Pin.Types.STRUCT)
			{
				RedirectnBytes = (byte)App.CurrentProject.GetStructure(GetPin("X").StructureName).Len();
			}
			else
			{
				RedirectnBytes = (byte)Pin.GetTypeLen(GetPin("X").Type);
			}
		}

		#endregion
	}
}
