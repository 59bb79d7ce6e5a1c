/*
 * Describes one compensator block of a PLC program as two fixed-size byte buffers held by
 * PrimitiveModule, plus the pins X, E and Y that connect it to the rest of the program. A
 * configuration buffer holds the pin addresses, the E bit mask and a type flag, and a setpoint
 * buffer holds four X points and four Y points as 16-bit values. Typed properties read and write
 * those bytes at fixed offsets, and the same offsets are reused when the properties list and the
 * HMI nodes are built, so all three must stay in step. AnalyzePinAndFillCfgBuffer copies the
 * current pin addresses into the configuration buffer before download. GenerateHMINode exports the
 * live X and Y values and the eight points, with engineering units picked from EURangeX and
 * EURangeY.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.Management;
using System.Security.Cryptography;
using LorleLor.Serialization;
using SelriVo.Designer;
using RalroVio.Controls;
using static RalroVio.Controls.Drawable;
using SelriVo.Runtime;
using SelriVo.IO;
using Microsoft.Win32;
using System.Media;
using System.Net.Sockets;
using static RalroVio.Controls.Pin;

namespace PLCSketch
{
    /// <summary>
    /// Besides the class, the file version tag is the only declaration here that carries a string;
    /// the block's state lives in the inherited PrimitiveModule buffers rather than in fields of
    /// its own.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class CompensatorBlockC : CodeBlockc
    {
        //--------------------------------------------------------------------
 		[BinSerializable(300)]
        public EU.Ranges	EURangeX;
 		/// <summary>
 		/// This range and EURangeX just above are serialized with the block and are read only by
 		/// FillEUY and FillEUX, which pick the unit and formulas from them; the constructor sets
 		/// both to VNUMBER and CreateForLibrary then sets both to NUMBER.
 		/// </summary>
 		[BinSerializable(301)]
        public EU.Ranges	EURangeY;

        /// <summary>
        /// Ten bytes cover every configuration offset written below: 0 type flag, 1..2 E address, 3
        /// E mask, 4..5 X address, 6..7 Y address, 8..9 setpoint address.
        /// </summary>
        private const int CONFIG_BUFFER = 10;
        /// <summary>
        /// Sixteen bytes hold eight 2-byte points: X points at offsets 0, 2, 4, 6 and Y points at
        /// 8, 10, 12, 14.
        /// </summary>
        private const int SP_BUFFER = 16;

        /// <summary>
        /// Reads the type from the X pin only, but the setter writes both X and Y, so the two pins
        /// keep one shared type; GetProperties uses this value for all eight points.
        /// </summary>
        public RalroVio.Controls.Pin.Types XYType
        {
            get
            {
                return GetPin("X").Type;
            }
            set
            {
                GetPin("X").Type = value;
                GetPin("Y").Type = value;
            }
        }

        /// <summary>
        /// Stored in configuration bytes 8 and 9 only; the getter pads the two bytes with zeros to
        /// build an int, so the value read back is always in 0..65535.
        /// </summary>
        public override int SetpointAddress
        {
            get
            {
                // The setter keeps only the low two bytes in BitConverter's host order, so setting
                // 0x12345 stores 0x45, 0x23 on a little-endian host and reads back as 0x2345.
                int i = 8;
                return BitConverter.ToInt32(new byte[] { PrimitiveModule.ConfigurationBuffer[i],
                                                         PrimitiveModule.ConfigurationBuffer[i + 1],
                                                         0,
                                                         0 }, 0);
            }
            set
            {
                byte[] b;
                int i = 8;
                b = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = b[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = b[1];
            }
        }

        /// <summary>
        /// The E pin counts as enabled when it is shown; hiding it makes AnalyzePinAndFillCfgBuffer
        /// redirect its address to the dummy address and bit.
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
        /// Write-only; stores the low 16 bits of the E pin address at configuration bytes 1 and 2,
        /// dropping any higher bits as SetpointAddress does.
        /// </summary>
        public int E
        {
            set
            {
                byte[] b;
                int i = 1;
                b = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = b[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = b[1];
            }

        }

        /// <summary>
        /// Turns a bit number into a one-bit mask at configuration byte 3: bit 3 gives 1 &lt;&lt; 3
        /// = 8; for bit numbers of 8 and above the set bit falls outside the byte, and the cast
        /// leaves 0.
        /// </summary>
        public byte MaskE
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[3] = (byte)(1 << value);
            }

        }

        /// <summary>
        /// Write-only; the low 16 bits of the X pin address go to configuration bytes 4 and 5.
        /// </summary>
        public int X
        {
            set
            {
                byte[] b;
                int i = 4;
                b = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = b[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = b[1];
            }

        }

        /// <summary>
        /// Write-only; the low 16 bits of the Y pin address go to configuration bytes 6 and 7, next
        /// to the X address.
        /// </summary>
        public int Y
        {
            set
            {

                byte[] b;
                int i = 6;
                b = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = b[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = b[1];
            }

        }

        /// <summary>
        /// Returning true goes with the GetProperties override below, which always yields eight
        /// setpoint entries.
        /// </summary>
        public override bool HasProperties()
        {
            return true;
        }

        /// <summary>
        /// Signed view of the first X point at setpoint bytes 0..1; each point is rebuilt from its
        /// two bytes with BitConverter, so reads and writes use the host byte order.
        /// </summary>
        public short Xp1
        {
            get
            {
                int i = 0;

                return BitConverter.ToInt16(new byte[] { PrimitiveModule.DefaultSetpointBuffer[i],
                                                     PrimitiveModule.DefaultSetpointBuffer[i+1] }, 0);

            }
            set
            {
                byte[] b;
                int i = 0;

                b = BitConverter.GetBytes(value);
                PrimitiveModule.DefaultSetpointBuffer[i] = b[0];
                PrimitiveModule.DefaultSetpointBuffer[i + 1] = b[1];

            }
        }

        /// <summary>
        /// Y points start at offset 8, so point n of Y sits eight bytes after point n of X: Yp1
        /// pairs with Xp1 at 0, Yp2 at 10 pairs with Xp2 at 2, and so on.
        /// </summary>
        public short Yp1
        {
            get
            {
                int i = 8;

                return BitConverter.ToInt16(new byte[] { PrimitiveModule.DefaultSetpointBuffer[i],
                                                     PrimitiveModule.DefaultSetpointBuffer[i+1] },0);
            }
            set
            {
                byte[] b;
                int i = 8;

                b = BitConverter.GetBytes(value);
                PrimitiveModule.DefaultSetpointBuffer[i] = b[0];
                PrimitiveModule.DefaultSetpointBuffer[i + 1] = b[1];

            }
        }

        /// <summary>
        /// Second X point at setpoint bytes 2..3, with Yp2 at 10..11 as its partner.
        /// </summary>
        public short Xp2
        {
            get
            {
                int i = 2;

                return BitConverter.ToInt16(new byte[] { PrimitiveModule.DefaultSetpointBuffer[i],
                                                     PrimitiveModule.DefaultSetpointBuffer[i+1] }, 0);
            }
            set
            {
                byte[] b;
                int i = 2;

                b = BitConverter.GetBytes(value);
                PrimitiveModule.DefaultSetpointBuffer[i] = b[0];
                PrimitiveModule.DefaultSetpointBuffer[i + 1] = b[1];

            }
        }

        public short Yp2
        {
            get
            {
                int i = 10;

                return BitConverter.ToInt16(new byte[] { PrimitiveModule.DefaultSetpointBuffer[i],
                                                     PrimitiveModule.DefaultSetpointBuffer[i+1] }, 0);
            }
            set
            {
                byte[] b;
                int i = 10;

                b = BitConverter.GetBytes(value);
                PrimitiveModule.DefaultSetpointBuffer[i] = b[0];
                PrimitiveModule.DefaultSetpointBuffer[i + 1] = b[1];

            }
        }

        /// <summary>
        /// Third X point at setpoint bytes 4..5; its partner Yp3 is at 12..13.
        /// </summary>
        public short Xp3
        {
            get
            {
                int i = 4;

                return BitConverter.ToInt16(new byte[] { PrimitiveModule.DefaultSetpointBuffer[i],
                                                     PrimitiveModule.DefaultSetpointBuffer[i+1] }, 0);
            }
            set
            {
                byte[] b;
                int i = 4;

                b = BitConverter.GetBytes(value);
                PrimitiveModule.DefaultSetpointBuffer[i] = b[0];
                PrimitiveModule.DefaultSetpointBuffer[i + 1] = b[1];

            }
        }

        public short Yp3
        {
            get
            {
                int i = 12;

                return BitConverter.ToInt16(new byte[] { PrimitiveModule.DefaultSetpointBuffer[i],
                                                     PrimitiveModule.DefaultSetpointBuffer[i+1] }, 0);
            }
            set
            {
                byte[] b;
                int i = 12;

                b = BitConverter.GetBytes(value);
                PrimitiveModule.DefaultSetpointBuffer[i] = b[0];
                PrimitiveModule.DefaultSetpointBuffer[i + 1] = b[1];

            }
        }

        /// <summary>
        /// Fourth and last X point at setpoint bytes 6..7, just before the Y points begin at 8.
        /// </summary>
        public short Xp4
        {
            get
            {
                int i = 6;

                return BitConverter.ToInt16(new byte[] { PrimitiveModule.DefaultSetpointBuffer[i],
                                                     PrimitiveModule.DefaultSetpointBuffer[i+1] }, 0);
            }
            set
            {
                byte[] b;
                int i = 6;

                b = BitConverter.GetBytes(value);
                PrimitiveModule.DefaultSetpointBuffer[i] = b[0];
                PrimitiveModule.DefaultSetpointBuffer[i + 1] = b[1];

            }
        }

        /// <summary>
        /// Last Y point at bytes 14..15, the end of the 16-byte setpoint buffer.
        /// </summary>
        public short Yp4
        {
            get
            {
                int i = 14;

                return BitConverter.ToInt16(new byte[] { PrimitiveModule.DefaultSetpointBuffer[i],
                                                     PrimitiveModule.DefaultSetpointBuffer[i+1] }, 0);
            }
            set
            {
                byte[] b;
                int i = 14;

                b = BitConverter.GetBytes(value);
                PrimitiveModule.DefaultSetpointBuffer[i] = b[0];
                PrimitiveModule.DefaultSetpointBuffer[i + 1] = b[1];

            }
        }

        /// <summary>
        /// Unsigned view of the same bytes as Xp1, with no separate storage: bytes 0xFF, 0xFF read
        /// as -1 through Xp1 and as 65535 here, and a write through either view changes both.
        /// </summary>
        public ushort UXp1
        {
            get
            {
                int i = 0;

                return BitConverter.ToUInt16(new byte[] { PrimitiveModule.DefaultSetpointBuffer[i],
                                                     PrimitiveModule.DefaultSetpointBuffer[i+1] }, 0);

            }
            set
            {
                byte[] b;
                int i = 0;

                b = BitConverter.GetBytes(value);
                PrimitiveModule.DefaultSetpointBuffer[i] = b[0];
                PrimitiveModule.DefaultSetpointBuffer[i + 1] = b[1];

            }
        }

        /// <summary>
        /// Same bytes as Yp1 at offset 8, read and written as unsigned.
        /// </summary>
        public ushort UYp1
        {
            get
            {
                int i = 8;

                return BitConverter.ToUInt16(new byte[] { PrimitiveModule.DefaultSetpointBuffer[i],
                                                     PrimitiveModule.DefaultSetpointBuffer[i+1] },0);
            }
            set
            {
                byte[] b;
                int i = 8;

                b = BitConverter.GetBytes(value);
                PrimitiveModule.DefaultSetpointBuffer[i] = b[0];
                PrimitiveModule.DefaultSetpointBuffer[i + 1] = b[1];

            }
        }

        /// <summary>
        /// Same bytes as Xp2 at offset 2, read as unsigned.
        /// </summary>
        public ushort UXp2
        {
            get
            {
                int i = 2;

                return BitConverter.ToUInt16(new byte[] { PrimitiveModule.DefaultSetpointBuffer[i],
                                                     PrimitiveModule.DefaultSetpointBuffer[i+1] }, 0);
            }
            set
            {
                byte[] b;
                int i = 2;

                b = BitConverter.GetBytes(value);
                PrimitiveModule.DefaultSetpointBuffer[i] = b[0];
                PrimitiveModule.DefaultSetpointBuffer[i + 1] = b[1];

            }
        }

        /// <summary>
        /// Same bytes as Yp2 at offset 10, read as unsigned.
        /// </summary>
        public ushort UYp2
        {
            get
            {
                int i = 10;

                return BitConverter.ToUInt16(new byte[] { PrimitiveModule.DefaultSetpointBuffer[i],
                                                     PrimitiveModule.DefaultSetpointBuffer[i+1] }, 0);
            }
            set
            {
                byte[] b;
                int i = 10;

                b = BitConverter.GetBytes(value);
                PrimitiveModule.DefaultSetpointBuffer[i] = b[0];
                PrimitiveModule.DefaultSetpointBuffer[i + 1] = b[1];

            }
        }

        /// <summary>
        /// Same bytes as Xp3 at offset 4, read as unsigned.
        /// </summary>
        public ushort UXp3
        {
            get
            {
                int i = 4;

                return BitConverter.ToUInt16(new byte[] { PrimitiveModule.DefaultSetpointBuffer[i],
                                                     PrimitiveModule.DefaultSetpointBuffer[i+1] }, 0);
            }
            set
            {
                byte[] b;
                int i = 4;

                b = BitConverter.GetBytes(value);
                PrimitiveModule.DefaultSetpointBuffer[i] = b[0];
                PrimitiveModule.DefaultSetpointBuffer[i + 1] = b[1];

            }
        }

        /// <summary>
        /// Same bytes as Yp3 at offset 12, read as unsigned.
        /// </summary>
        public ushort UYp3
        {
            get
            {
                int i = 12;

                return BitConverter.ToUInt16(new byte[] { PrimitiveModule.DefaultSetpointBuffer[i],
                                                     PrimitiveModule.DefaultSetpointBuffer[i+1] }, 0);
            }
            set
            {
                byte[] b;
                int i = 12;

                b = BitConverter.GetBytes(value);
                PrimitiveModule.DefaultSetpointBuffer[i] = b[0];
                PrimitiveModule.DefaultSetpointBuffer[i + 1] = b[1];

            }
        }

        /// <summary>
        /// Same bytes as Xp4 at offset 6, read as unsigned.
        /// </summary>
        public ushort UXp4
        {
            get
            {
                int i = 6;

                return BitConverter.ToUInt16(new byte[] { PrimitiveModule.DefaultSetpointBuffer[i],
                                                     PrimitiveModule.DefaultSetpointBuffer[i+1] }, 0);
            }
            set
            {
                byte[] b;
                int i = 6;

                b = BitConverter.GetBytes(value);
                PrimitiveModule.DefaultSetpointBuffer[i] = b[0];
                PrimitiveModule.DefaultSetpointBuffer[i + 1] = b[1];

            }
        }

        /// <summary>
        /// Same bytes as Yp4 at offset 14, read as unsigned.
        /// </summary>
        public ushort UYp4
        {
            get
            {
                int i = 14;

                return BitConverter.ToUInt16(new byte[] { PrimitiveModule.DefaultSetpointBuffer[i],
                                                     PrimitiveModule.DefaultSetpointBuffer[i+1] }, 0);
            }
            set
            {
                byte[] b;
                int i = 14;

                b = BitConverter.GetBytes(value);
                PrimitiveModule.DefaultSetpointBuffer[i] = b[0];
                PrimitiveModule.DefaultSetpointBuffer[i + 1] = b[1];

            }
        }

        /// <summary>
        /// The PLC cycle is raised to at least 2 and then multiplied by Cycles + 1: with PLCCycle 1
        /// and Cycles 0 the result is 2 * 1 = 2, and with PLCCycle 10 and Cycles 3 it is 10 * 4 =
        /// 40.
        /// </summary>
        public int CompensatorLoopMilliseconds()
        {
            return (Math.Max((int)PLCCycle(), 2) * (Cycles + 1));
        }

        /// <summary>
        /// Sub-codes that tell the nodes of one block apart inside their HMI ids; CODE_X is 1,
        /// CODE_Y 2, then X and Y points alternate from CODE_XP1 = 3 up to CODE_YP7 = 16, and
        /// CODE_E and CODE_EO are pinned at 20 and 21.
        /// </summary>
        public enum Compensator_SUBIDS
        {
             CODE_X = 1,
             CODE_Y,
             CODE_XP1, CODE_YP1,
             CODE_XP2, CODE_YP2,
             CODE_XP3, CODE_YP3,
             CODE_XP4, CODE_YP4,
             CODE_XP5, CODE_YP5,
             CODE_XP6, CODE_YP6,
             CODE_XP7, CODE_YP7,
             CODE_E = 20,
             CODE_EO = 21
        }

        /// <summary>
        /// The base constructor runs first; this one then gives the module fresh buffers, clears
        /// the timing and mask fields and writes a default curve into the setpoint buffer.
        /// </summary>
        public CompensatorBlockC():base()
        {
			PrimitiveModule.ISC = 17;
            // The buffers must exist before the point setters at the end of this constructor run,
            // since each setter writes straight into DefaultSetpointBuffer.
            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
            PrimitiveModule.DefaultSetpointBuffer = new byte[SP_BUFFER];
            // The field setpoint buffer gets the same 16-byte size as the default one but is left
            // all zero here.
            PrimitiveModule.FieldSetpointBuffer = new byte[SP_BUFFER];

			EURangeX = EU.Ranges.VNUMBER;
			EURangeY = EU.Ranges.VNUMBER;
			Mask = 0;
			MaskAddress = 0;
			Cycles = 0;
			QuantumTime = 0;
			StackSegment = 0;
			TimeToRun = 2000;
			Help1 = "intro_Compensator.htm";
			Help2 = "configuration_Compensator.htm";
			Help3 = "setpoints_Compensator.htm";

            // Default points are (0, 1000) and (1000, 2000); the third and fourth pairs stay at
            // zero.
            Xp1 = 0;
            Yp1 = 1000;
            Xp2 = 1000;
            Yp2 = 2000;
            Xp3 = 0;
            Yp3 = 0;
            Xp4 = 0;
            Yp4 = 0;

		}

        /// <summary>
        /// Builds the instance shown in the block library: a default block with the pins X, E and Y
        /// added in that order, its image and shape, and NUMBER ranges that replace the VNUMBER
        /// ones from the constructor.
        /// </summary>
        public static CompensatorBlockC CreateForLibrary()
        {
            CompensatorBlockC newblock;

            newblock = new CompensatorBlockC();
            newblock.Pins = new ArrayList();
            newblock.Pins.Clear();
            // X and Y start as ANALOG_REVERSE, which AnalyzePinAndFillCfgBuffer later encodes as 0
            // in configuration byte 0; the E pin is digital.
            newblock.Pins.Add(new Pin("X", Pin.Types.ANALOG_REVERSE, false,1,0,Pin.PinType.FIELD));
            newblock.Pins.Add(new Pin("E", Pin.Types.DIGITAL_DIRECT, false, 3, 0, Pin.PinType.FIELD));
            newblock.Pins.Add(new Pin("Y", Pin.Types.ANALOG_REVERSE, true,1,3, Pin.PinType.FIELD));
            newblock.ImageResource = "IMG_COMPENSATOR";
            // This starting value lasts only until AnalyzePinAndFillCfgBuffer runs, which sets
            // byte 0 to 0 or 1 from the X pin type.
            newblock.PrimitiveModule.ConfigurationBuffer[0] = 5;
            newblock.BlockShape = Drawable.BlockShapes.SHAPE6;
            newblock.Name = "Compens?";
            newblock.EURangeX = EU.Ranges.NUMBER;
            newblock.EURangeY = EU.Ranges.NUMBER;

            return newblock;
        }

        /// <summary>
        /// Builds the eight editable setpoints in X/Y pair order; each Address is the point's
        /// offset in the setpoint buffer and matches the offset its property above uses, so
        /// changing one layout means changing both.
        /// </summary>
        public override ArrayList GetProperties()
        {
            ArrayList list = new ArrayList();
            Property p;
            Pin xpin = GetPin("X");
            Pin ypin = GetPin("Y");

            p = new Property();
            p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
            p.Name = "Xp1";
            p.Address = 0;
            // XYType reads the X pin, so Y points get the same type; X points take their EU from
            // the X pin and Y points from the Y pin.
            p.Type = XYType;
            p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
            p.FillEU(xpin);
            list.Add(p);

            p = new Property();
            p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
            p.Name = "Yp1";
            p.Address = 8;
            p.Type = XYType;
            p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
            p.FillEU(ypin);
            list.Add(p);

            p = new Property();
            p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
            p.Name = "Xp2";
            p.Address = 2;
            p.Type = XYType;
            p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
            p.FillEU(xpin);
            list.Add(p);

            p = new Property();
            p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
            p.Name = "Yp2";
            p.Address = 10;
            p.Type = XYType;
            p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
            p.FillEU(ypin);
            list.Add(p);


            p = new Property();
            p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
            p.Name = "Xp3";
            p.Address = 4;
            p.Type = XYType;
            p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
            p.FillEU(xpin);
            list.Add(p);

            p = new Property();
            p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
            p.Name = "Yp3";
            p.Address = 12;
            p.Type = XYType;
            p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
            p.FillEU(ypin);
            list.Add(p);


            p = new Property();
            p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
            p.Name = "Xp4";
            p.Address = 6;
            p.Type = XYType;
            p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
            p.FillEU(xpin);
            list.Add(p);

            p = new Property();
            p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
            p.Name = "Yp4";
            p.Address = 14;
            p.Type = XYType;
            p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
            p.FillEU(ypin);
            list.Add(p);



            return list;
        }

		/// <summary>
		/// Copies the current pin layout into the configuration buffer; it must run after pin
		/// addresses are assigned and before the buffer is used, since the addresses are not read
		/// anywhere else in this class.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer()
		{
            Pin pin;
			pin = GetPin("X");

			X = pin.AbsoluteAddress;
			Y = GetPin("Y").AbsoluteAddress;

			// Byte 0 becomes 0 for ANALOG_REVERSE and 1 for any other X pin type; the Y pin type
			// is not checked, because XYType keeps both pins on one type.
			if (pin.Type == Pin.Types.ANALOG_REVERSE)
				PrimitiveModule.ConfigurationBuffer[0] = 0;
			else
				PrimitiveModule.ConfigurationBuffer[0] = 1;

			pin = GetPin("E");
			// A hidden E pin still needs an address and a bit for the two writes below, so it is
			// pointed at the dummy address and bit; this changes the pin object itself, not just
			// the buffer.
			if (pin.Hide)
			{
				pin.AbsoluteAddress = DummyTrueAddress;
				pin.Bit = DummyTrueBit;
			}
			
            // E keeps only the low 16 bits of the address, and MaskE turns the bit number into a
            // mask, so E bit 5 is stored as 32.
            E = pin.AbsoluteAddress;
			MaskE = pin.Bit;
		}

        /// <summary>
        /// Builds one HMI group for this block holding ten analog nodes: read-only X and Y live
        /// values, then eight read/write points in the same X/Y pair order GetProperties uses.
        /// </summary>
        public override HMINodeGroup GenerateHMINode(PLC plc, bool page, HMI.ExportTypes type)
        {
            HMINodeGroup newgroup;
            HMIAnalogNode newanalognode;
            int samplingtime;

            newgroup = new HMINodeGroup(Name);
            // Every node id in this method carries the PLC's id and this block's id; the sub-code
            // is 0 for the group and a Compensator_SUBIDS value for each node.
            HMINode.HMIID_SetPLCCode(ref newgroup.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newgroup.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newgroup.HMIID, 0);
            newgroup.Category = HMI.Categories.COMPENSATOR_NODE;
            newgroup.Syncronize = true;
            // Sampling is fifty loop periods: a 2 ms loop gives 100, a 40 ms loop gives 2000, and
            // the same value is used for all ten nodes.
            samplingtime = CompensatorLoopMilliseconds() * 50;
            newgroup.Xaml = XamlCreator.GetParametrizedXaml(XamlCreator.ObjType.NODO_COMPENSATOR, Remark);

            Pin xpin = GetPin("X");
            newanalognode = new HMIAnalogNode();
            HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)Compensator_SUBIDS.CODE_X);
            newanalognode.Export = true;
            newanalognode.Name = "X";
            newanalognode.AccessRights = HMI.AccessRights.READABLE;
            newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_X");
            newanalognode.SamplingTime = samplingtime;
            newanalognode.Code = plc.Code;
            // FillEUX runs after FillAnalogNode, so EURangeX decides the unit and formulas, which
            // are then copied back onto the X pin.
            FillAnalogNode(ref newanalognode, ref xpin);
            FillEUX(newanalognode);
            xpin.EU = newanalognode.EU;
            xpin.Formula = newanalognode.Formula;
            xpin.InvFormula = newanalognode.InvFormula;
            xpin.Digits = newanalognode.Digits;
            FillBlockAnalogNodeXaml(newanalognode, type, this);
            newgroup.AddNode(newanalognode);

            Pin ypin = GetPin("Y");
            newanalognode = new HMIAnalogNode();
            HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)Compensator_SUBIDS.CODE_Y);
            newanalognode.Export = true;
            newanalognode.Name = "Y";
            newanalognode.AccessRights = HMI.AccessRights.READABLE;
            newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_Y");
            newanalognode.Code = plc.Code;
            newanalognode.SamplingTime = samplingtime;
            FillAnalogNode(ref newanalognode, ref ypin);
            // As for X, the Y node's unit and formulas come from EURangeY and are copied back onto
            // the Y pin.
            FillEUY(newanalognode);
            ypin.EU = newanalognode.EU;
            ypin.Formula = newanalognode.Formula;
            ypin.InvFormula = newanalognode.InvFormula;
            ypin.Digits = newanalognode.Digits;
            FillBlockAnalogNodeXaml(newanalognode, type, this);
            newgroup.AddNode(newanalognode);

            newanalognode = new HMIAnalogNode();
            HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)Compensator_SUBIDS.CODE_XP1);
            newanalognode.Export = true;
            newanalognode.Name = "Xp1";
            newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
            newanalognode.Code = plc.Code;
            newanalognode.AccessRights = HMI.AccessRights.READ_WRITE;
            // Point nodes take their settings from the pin of their axis; their address is set
            // afterwards, so the buffer offset replaces whatever address FillAnalogNode wrote.
            FillAnalogNode(ref newanalognode, ref xpin);

            // The offsets added to SetpointsBufferAddress here and below repeat the point offsets
            // of the properties: X points +0, +2, +4, +6 and Y points +8, +10, +12, +14.
            newanalognode.Address = PrimitiveModule.SetpointsBufferAddress;
            newanalognode.SamplingTime = samplingtime;

            FillBlockAnalogNodeXaml(newanalognode, type, this);
            newgroup.AddNode(newanalognode);

            newanalognode = new HMIAnalogNode();
            HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)Compensator_SUBIDS.CODE_YP1);
            newanalognode.Export = true;
            newanalognode.Name = "Yp1";
            newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
            newanalognode.Code = plc.Code;
            newanalognode.AccessRights = HMI.AccessRights.READ_WRITE;
            FillAnalogNode(ref newanalognode, ref ypin);
            // Y point nodes go through FillEUY after FillAnalogNode, so the Y range applies to
            // them as it does to the live Y node.
            FillEUY(newanalognode);

            newanalognode.Address = PrimitiveModule.SetpointsBufferAddress + 8;
            newanalognode.SamplingTime = samplingtime;

            FillBlockAnalogNodeXaml(newanalognode, type, this);
            newgroup.AddNode(newanalognode);


            newanalognode = new HMIAnalogNode();
            HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)Compensator_SUBIDS.CODE_XP2);
            newanalognode.Export = true;
            newanalognode.Name = "Xp2";
            newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
            newanalognode.Code = plc.Code;
            newanalognode.AccessRights = HMI.AccessRights.READ_WRITE;
            FillAnalogNode(ref newanalognode, ref xpin);

            newanalognode.Address = PrimitiveModule.SetpointsBufferAddress + 2;
            newanalognode.SamplingTime = samplingtime;

            FillBlockAnalogNodeXaml(newanalognode, type, this);
            newgroup.AddNode(newanalognode);

            newanalognode = new HMIAnalogNode();
            HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)Compensator_SUBIDS.CODE_YP2);
            newanalognode.Export = true;
            newanalognode.Name = "Yp2";
            newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
            newanalognode.Code = plc.Code;
            newanalognode.AccessRights = HMI.AccessRights.READ_WRITE;
            FillAnalogNode(ref newanalognode, ref ypin);
            FillEUY(newanalognode);

            newanalognode.Address = PrimitiveModule.SetpointsBufferAddress + 10;
            newanalognode.SamplingTime = samplingtime;

            FillBlockAnalogNodeXaml(newanalognode, type, this);
            newgroup.AddNode(newanalognode);



            newanalognode = new HMIAnalogNode();
            HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)Compensator_SUBIDS.CODE_XP3);
            newanalognode.Export = true;
            newanalognode.Name = "Xp3";
            newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
            newanalognode.Code = plc.Code;
            newanalognode.AccessRights = HMI.AccessRights.READ_WRITE;
            FillAnalogNode(ref newanalognode, ref xpin);

            newanalognode.Address = PrimitiveModule.SetpointsBufferAddress + 4;
            newanalognode.SamplingTime = samplingtime;

            FillBlockAnalogNodeXaml(newanalognode, type, this);
            newgroup.AddNode(newanalognode);

            newanalognode = new HMIAnalogNode();
            HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)Compensator_SUBIDS.CODE_YP3);
            newanalognode.Export = true;
            newanalognode.Name = "Yp3";
            newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
            newanalognode.Code = plc.Code;
            newanalognode.AccessRights = HMI.AccessRights.READ_WRITE;
            FillAnalogNode(ref newanalognode, ref ypin);
            FillEUY(newanalognode);

            newanalognode.Address = PrimitiveModule.SetpointsBufferAddress + 12;
            newanalognode.SamplingTime = samplingtime;

            FillBlockAnalogNodeXaml(newanalognode, type, this);
            newgroup.AddNode(newanalognode);



            newanalognode = new HMIAnalogNode();
            HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)Compensator_SUBIDS.CODE_XP4);
            newanalognode.Export = true;
            newanalognode.Name = "Xp4";
            newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
            newanalognode.Code = plc.Code;
            newanalognode.AccessRights = HMI.AccessRights.READ_WRITE;
            FillAnalogNode(ref newanalognode, ref xpin);

            newanalognode.Address = PrimitiveModule.SetpointsBufferAddress + 6;
            newanalognode.SamplingTime = samplingtime;

            FillBlockAnalogNodeXaml(newanalognode, type, this);
            newgroup.AddNode(newanalognode);

            newanalognode = new HMIAnalogNode();
            HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)Compensator_SUBIDS.CODE_YP4);
            newanalognode.Export = true;
            newanalognode.Name = "Yp4";
            newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
            newanalognode.Code = plc.Code;
            newanalognode.AccessRights = HMI.AccessRights.READ_WRITE;
            FillAnalogNode(ref newanalognode, ref ypin);
            FillEUY(newanalognode);

            newanalognode.Address = PrimitiveModule.SetpointsBufferAddress + 14;
            newanalognode.SamplingTime = samplingtime;

            FillBlockAnalogNodeXaml(newanalognode, type, this);
            newgroup.AddNode(newanalognode);


            // The group shows its remark, or the block name when the remark is empty.
            newgroup.Remark = Remark;
            if (newgroup.Remark == "")
                newgroup.SetDisplayString(newgroup.Name, page);
            else
                newgroup.SetDisplayString(newgroup.Remark, page);

            // Each node shows its name, and StartData1 is the space left after its standard
            // display string in a 40-column page or a 20-column line.
            foreach(HMINode h in newgroup.Nodes)
            {
                string content = h.GetStandardDisplayString();
                h.DisplayString = h.Name;

                // A standard string of 12 characters gives 40 - 12 = 28 on a page and 20 - 12 = 8
                // otherwise; a string longer than the width gives a negative value.
                if (page)
                    h.StartData1 = 40 - content.Length;
                else
                    h.StartData1 = 20 - content.Length;
            }

            return newgroup;
        }

        /// <summary>
        /// Picks the unit and formulas for an X node in three steps: the first entry in App.EUs
        /// whose range equals EURangeX, else fixed percent settings for VPERCENTUAL, else empty
        /// settings for VNUMBER.
        /// </summary>
        private void FillEUX(HMIAnalogNode newanalognode)
        {
            EU eu=null;

            // Only the first matching entry is used, so an entry in App.EUs wins over both fixed
            // cases below when its range is VPERCENTUAL or VNUMBER.
            foreach (EU item in App.EUs)
            {
                if (item.Range == this.EURangeX)
                {
                    eu = item;
                    break;
                }
            }

            if (eu != null)
            {
                // The Y unit and Y formulas of the chosen entry are used, even though this fills
                // the X node.
                newanalognode.EU = eu.UnitY;
                newanalognode.Formula = eu.FormulaY;
                newanalognode.InvFormula = eu.FormulaYInv;
                newanalognode.Digits = 1;
                return;
            }

            // Reached only when no entry in App.EUs has range VPERCENTUAL; the formulas divide by
            // and multiply by the same factor, so one inverts the other.
            if (this.EURangeX == EU.Ranges.VPERCENTUAL)
            {
                newanalognode.EU = "%";
                newanalognode.Formula = "Me/655.35";
                newanalognode.InvFormula = "Me*655.35";
                newanalognode.Digits = 1;
                return;
            }

            // A range that matches no entry and is neither VPERCENTUAL nor VNUMBER falls past this
            // test, and the node keeps what FillAnalogNode gave it.
            if (this.EURangeX == EU.Ranges.VNUMBER)
            {
                newanalognode.EU = "";
                newanalognode.Formula = "";
                newanalognode.InvFormula = "";
                newanalognode.Digits = 0;
                return;
            }

        }

        /// <summary>
        /// Same three steps as FillEUX, driven by EURangeY, for the live Y node and each Y point
        /// node.
        /// </summary>
        private void FillEUY(HMIAnalogNode newanalognode)
        {
            EU eu = null;

            foreach (EU item in App.EUs)
            {
                if (item.Range == this.EURangeY)
                {
                    eu = item;
                    break;
                }
            }

            if (eu != null)
            {
                newanalognode.EU = eu.UnitY;
                newanalognode.Formula = eu.FormulaY;
                newanalognode.InvFormula = eu.FormulaYInv;
                newanalognode.Digits = 1;
                return;
            }

            if (this.EURangeY == EU.Ranges.VPERCENTUAL)
            {
                newanalognode.EU = "%";
                newanalognode.Formula = "Me/655.35";
                newanalognode.InvFormula = "Me*655.35";
                newanalognode.Digits = 1;
                return;
            }

            // Plain number range: no unit, empty formulas and zero digits, against one digit in
            // the two cases above.
            if (this.EURangeY == EU.Ranges.VNUMBER)
            {
                newanalognode.EU = "";
                newanalognode.Formula = "";
                newanalognode.InvFormula = "";
                newanalognode.Digits = 0;
                return;
            }
        }

        /// <summary>
        /// Empty body, so a call leaves this block's pins and buffers as they are.
        /// </summary>
        public override void FillPinsbyHMI()
        {
        }
    }
}
