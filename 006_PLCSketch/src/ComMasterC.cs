/*
 * Keeps the editor settings of a serial master block inside the shared configuration buffer and
 * keeps its pins in step with them. Each property reads or writes fixed bytes or bits of
 * PrimitiveModule.ConfigurationBuffer. Some setters also change which pins are visible, the block
 * image or other flags. CreateForLibrary must add the pins before it sets Mode or FC, because
 * those setters look pins up by name. AnalyzePinAndFillCfgBuffer first lets the base class write
 * the pin addresses, then sets the data length from the X pin's type.
 */
using System;
using System.Collections;
using System.Xml.Serialization;
using System.Windows.Forms;
using RalroVio.Controls;
using LorleLor;
using LorleLor.Serialization;

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class ComMasterC : ComunicationBlockC
	{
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
            return 5;
        }

        public override int LenVariableBackupWorkBuffer()
        {
            return 0;
        }
        #region Accessors and Mutators         

        public bool UseClock
        {
            get { return Mode == Modes.MasterClock; }
            // Mode is stored first so that the base setter can rename the start pin. The
            // visibility switch that follows then reads back the mode just written.
            set
			{
				Mode = value ? Modes.MasterClock : Modes.MasterContinuos;
				if(Mode == Modes.MasterContinuos)
				{
					// Hide S Pin
					GetPin("S").Hide = true;
					GetPin("E").Hide = false;
				}
				if(Mode == Modes.MasterClock)
				{
					// Show S Pin
					GetPin("S").Hide = false;
					GetPin("E").Hide = true;
				}
			}
        }

        /// <summary>
        /// Byte 16 holds the data length. Only 1 to 63 is stored as given; 0 or 64 and above stores
        /// 8 instead.
        /// </summary>
        public byte nBytes
        {
			get { int o = 16; return this.PrimitiveModule.ConfigurationBuffer[o];}
			set 
			{
				int o = 16;
				if (value > 0 && value < 64)
				{
					this.PrimitiveModule.ConfigurationBuffer[o] = value;
				}
				else { this.PrimitiveModule.ConfigurationBuffer[o] = 8; }
				// This test uses the argument, not the stored byte. For example, 2 or 4 sets bit
				// 0x80, while 64 stores 8 and clears the bit.
				if (value == 0)
				{
					WriteOnChangeControl2Bytes = false;
				}else
				{ if(value == 2)
				  {
					WriteOnChangeControl2Bytes = true;
				  }else if(value == 4)
				  {
					WriteOnChangeControl2Bytes = true;
				  }else
				  {
					  WriteOnChangeControl2Bytes = false;
				  }
				}
			}
		}//nBytes

		/// <summary>
		/// Only the two low bits of byte 0x18 are used. The setter keeps the upper six bits, so
		/// setting 5 stores 1.
		/// </summary>
		public byte BitNumber
		{
			get { return (byte)(PrimitiveModule.ConfigurationBuffer[0x18] & 0x3);  }

			set { PrimitiveModule.ConfigurationBuffer[0x18] &= 0xFC;
				PrimitiveModule.ConfigurationBuffer[0x18] |= (byte)(value & 0x3);
				}
		}
        /// <summary>
        /// Byte 1 is shared with the mode bits (0-1), the read flag (0x04) and bit 0x80, so each
        /// setter changes only its own bit.
        /// </summary>
        public bool WriteOnChange // Register bit 0x10
        {
            get { return (this.PrimitiveModule.ConfigurationBuffer[0x01] & 0x10) == 0x10; }

            set
            {
                if (value) this.PrimitiveModule.ConfigurationBuffer[0x01] |= 0x10;
                else this.PrimitiveModule.ConfigurationBuffer[0x01] &= 0xEF;
            }
        }

		public bool WriteOnChangeControl2Bytes // Register bit 0x80
		{
			get { return (this.PrimitiveModule.ConfigurationBuffer[0x01] & 0x80) == 0x80; }
			
			set
			{
				if (value) this.PrimitiveModule.ConfigurationBuffer[0x01] |= 0x80;
				else this.PrimitiveModule.ConfigurationBuffer[0x01] &= 0x7F;
			}
		}
        #endregion

		#region Modbus Configuration

		/// <summary>
		/// Byte 12 is the function code. Codes 3, 4 and 101 show Y and set the read flag. Codes 16,
		/// 103 and 105 show X and clear it. Any other code is only stored, and pins and flags stay
		/// as they were.
		/// </summary>
		public byte FC
        {
			get { int o= 12;  return PrimitiveModule.ConfigurationBuffer[o]; }
            set
            {
				int o= 12;
                PrimitiveModule.ConfigurationBuffer[o] = value;
                
                switch (value)
                {
                    case FUNC_READ_HOLDING_REGISTERS:
						GetPin("X").Hide = true;
						GetPin("Y").Hide = false;
						ImageResource = "IMG_SERMASTER_OUT";
						Read1Write0 = true;
                        break;

                    case FUNC_READ_INPUT_REGISTERS:
						GetPin("X").Hide = true;
						GetPin("Y").Hide = false;
						ImageResource = "IMG_SERMASTER_OUT";
						Read1Write0 = true;
						break;

					case 101:
						GetPin("X").Hide = true;
						GetPin("Y").Hide = false;
						ImageResource = "IMG_SERMASTER_OUT";
						Read1Write0 = true;
						break;

                    case FUNC_PRESET_MULTIBLE_REGISTERS:
						GetPin("X").Hide = false;
						GetPin("Y").Hide = true;
						Read1Write0 = false;
						ImageResource = "IMG_SERMASTER_OUT";
						// Only code 16 sets bit 0x80 here. AnalyzePinAndFillCfgBuffer later sets
						// nBytes, which rewrites that bit from X's length.
						WriteOnChangeControl2Bytes = true;
						break;

					case 103:
					case 105:
						GetPin("X").Hide = false;
						GetPin("Y").Hide = true;
						Read1Write0 = false;
						ImageResource = "IMG_SERMASTER_OUT";
						break;

					default:
						break;
                }
            }
        }
		
		public byte SlaveCode
		{
			get { int o = 11; return PrimitiveModule.ConfigurationBuffer[o]; }
			set { int o = 11; PrimitiveModule.ConfigurationBuffer[o] = value; }
		}

		// 3 Bytes Little endian.
		public uint SlaveRegister
		{
			// ToUInt32 reads bytes 13 to 16, and the mask drops byte 16, which belongs to nBytes.
			// For example, setting 0x01020304 reads back as 0x020304.
			get { int o= 13; return BitConverter.ToUInt32(this.PrimitiveModule.ConfigurationBuffer, o) & 0x00FFFFFF ; }
			set { int o = 13; byte[] b = System.BitConverter.GetBytes(value);  
							PrimitiveModule.ConfigurationBuffer[o] = b[0]; 
							PrimitiveModule.ConfigurationBuffer[o+1] = b[1]; 
							PrimitiveModule.ConfigurationBuffer[o+2] = b[2]; }
		}
        #endregion

		#region Constructors and Generation Code
		/// <summary>
		/// The base constructor has already allocated a buffer, and this replaces it with a 25-byte
		/// one. Setting SlaveCode before any pin exists works because that setter touches only byte
		/// 11.
		/// </summary>
		public ComMasterC ()
        {
			PrimitiveModule.ISC = 27;
			PrimitiveModule.ConfigurationBuffer = new byte[27  - 2 ];

			SlaveCode = 1;

            Mask = 0;
            MaskAddress = 0;
            Cycles = 0;
            QuantumTime = 0;
            StackSegment = 0;
			TimeToRun = 250;
			nID = 2; //Serial Communication

			Help1 = "intro_mbmaster.htm"; //You could specify a specific section->here.htm#section2
			Help2 = "configuration_mbmaster.htm";
			Help3 = "";
        }

		/// <summary>
		/// The pins list is built before Mode and FC are assigned, because both setters call
		/// GetPin.
		/// </summary>
		public static ComMasterC CreateForLibrary()
        {
			ComMasterC mycodeblock = new ComMasterC();
			mycodeblock.Pins = new ArrayList();
			mycodeblock.Pins.Clear();

            mycodeblock.Name = "SMsg?";
			mycodeblock.ImageResource = "IMG_SERMASTER_OUT";
            mycodeblock.Identifier = 125;
            
			mycodeblock.Pins.Add(new Pin("E", Pin.Types.BOOL, false, 3, 0));
			mycodeblock.Pins.Add(new Pin("Err", Pin.Types.BOOL, true, 2, 3));
            mycodeblock.Pins.Add(new Pin("CallOK", Pin.Types.BOOL, true, 3, 3));
            
			// E must already be in the list, since the Mode setter falls back to it when there is
			// no CLK pin.
			mycodeblock.Mode = Modes.MasterContinuos;

			mycodeblock.Pins.Add(new Pin("X", Pin.Types.UINT, false, 1, 0));
			mycodeblock.Pins.Add(new Pin("Y", Pin.Types.UINT, true, 1, 3));

        	// With FC 3, X is hidden and Y is shown, so the base class will take the data address
        	// from Y.
        	mycodeblock.FC = 3;
            mycodeblock.SlaveRegister = 1;
            mycodeblock.SlaveCode = 1;
            mycodeblock.CallLoop = 200;
            mycodeblock.TimeoutCOM = 20;
            
            mycodeblock.BlockShape = Drawable.BlockShapes.Hole;

            return mycodeblock;
        }

		/// <summary>
		/// The length is cast to byte before the nBytes clamp. A 70-byte structure therefore stores
		/// 8, and a 2-byte type stores 2 and sets bit 0x80.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer()
		{
			base.AnalyzePinAndFillCfgBuffer();
			// Current pin x type.
 			
            if ((GetPin("X").Type & Pin.Types.STRUCT) == Pin.Types.STRUCT)
			{
                nBytes = (byte)App.CurrentProject.GetStructure(GetPin("X").StructureName).Len();
			}
			else
			{
				nBytes = (byte)Pin.GetTypeLen(GetPin("X").Type);
			}
		}

		#endregion
	}
}
