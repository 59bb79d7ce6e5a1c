/*
 * Describes a PLC code block with fourteen input pins and a fixed 96-byte configuration buffer,
 * and exposes the block's status counters and HMI nodes. CreateForLibrary builds the pin set and
 * display formats, and the constructor allocates the buffer and seeds defaults. Once the pins have
 * absolute addresses, AnalyzePinAndFillCfgBuffer copies each pin's address and bit into fixed
 * buffer offsets through write-only setters. GetProperties lists read-only work-buffer counters,
 * and GenerateHMINode turns selected pins into HMI nodes. Pin names are the shared key: all three
 * methods find pins by name with GetPin.
 */
using System;
using System.Collections.Generic;
using System.Drawing.Drawing2D;
using System.Linq;
using System.ServiceModel;
using System.Text;
using System.Xml.Serialization;
using LorleLor.Serialization;
using static RalroVio.Controls.Drawable;
using RalroVio.Controls;

using PLCSketch.Resources;

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class FancoilPanel01Wce : CodeBlockWce
	{
        /// <summary>
        /// Size of the configuration buffer allocated in the constructor. The highest offset
        /// written is SlaveCode at 90–91, so the size must stay at least 92 or that setter throws
        /// IndexOutOfRangeException. Bytes 92–95 are not written here.
        /// </summary>
        const int CONFIG_BUFFER = 96;

        public override bool VariableWorkBuffer() { return true; }
        /// <summary>
        /// Adds 154 + 16 * 4 = 218 bytes to the base length. The read-only properties from
        /// GetProperties point at offsets 28–47 of this area, so any change in size must keep those
        /// inside it.
        /// </summary>
        public override int LenVariableWorkBuffer()
        {
            //MState + Calls + Errors + WriteCalls + WriteErrors + ErrCode
            return base.LenVariableWorkBuffer() + 154 + 16 * 4;
        }  

        public override bool HasProperties() { return true; }

        /// <summary>
        /// Writes the Xp pin's absolute address as a 4-byte int to configuration offsets 24–27, in
        /// BitConverter's host byte order. The other Address setters, E and YGood, follow the same
        /// write-only pattern at their own offsets, and none of them can be read back.
        /// </summary>
        public int AddressXxp
        {
            set
            {
                byte[] rgb; int i;
                i = 24; rgb = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = rgb[0];
                PrimitiveModule.ConfigurationBuffer[i+1] = rgb[1];
                PrimitiveModule.ConfigurationBuffer[i+2] = rgb[2];
                PrimitiveModule.ConfigurationBuffer[i+3] = rgb[3];
            }

        }

        /// <summary>
        /// Offsets 28–31, filled from the Yxp pin.
        /// </summary>
        public int AddressYxp
        {
            set
            {
                byte[] rgb; int i;
                i = 28; rgb = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = rgb[0];
                PrimitiveModule.ConfigurationBuffer[i+1] = rgb[1];
                PrimitiveModule.ConfigurationBuffer[i+2] = rgb[2];
                PrimitiveModule.ConfigurationBuffer[i+3] = rgb[3];
            }

        }

        /// <summary>
        /// Offsets 32–35, filled from the Ta pin.
        /// </summary>
        public int AddressYTa
        {
            set
            {
                byte[] rgb; int i;
                i = 32; rgb = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = rgb[0];
                PrimitiveModule.ConfigurationBuffer[i+1] = rgb[1];
                PrimitiveModule.ConfigurationBuffer[i+2] = rgb[2];
                PrimitiveModule.ConfigurationBuffer[i+3] = rgb[3];
            }

        }

        /// <summary>
        /// Offsets 36–39, filled from the Yf pin.
        /// </summary>
        public int AddressYyf
        {
            set
            {
                byte[] rgb; int i;
                i = 36; rgb = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = rgb[0];
                PrimitiveModule.ConfigurationBuffer[i+1] = rgb[1];
                PrimitiveModule.ConfigurationBuffer[i+2] = rgb[2];
                PrimitiveModule.ConfigurationBuffer[i+3] = rgb[3];
            }

        }

        /// <summary>
        /// Offsets 40–43, filled from the Yc pin.
        /// </summary>
        public int AddressYyc
        {
            set
            {
                byte[] rgb; int i;
                i = 40; rgb = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = rgb[0];
                PrimitiveModule.ConfigurationBuffer[i+1] = rgb[1];
                PrimitiveModule.ConfigurationBuffer[i+2] = rgb[2];
                PrimitiveModule.ConfigurationBuffer[i+3] = rgb[3];
            }

        }

        /// <summary>
        /// Offsets 44–47, filled from the Yv pin.
        /// </summary>
        public int AddressYyv
        {
            set
            {
                byte[] rgb; int i;
                i = 44; rgb = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = rgb[0];
                PrimitiveModule.ConfigurationBuffer[i+1] = rgb[1];
                PrimitiveModule.ConfigurationBuffer[i+2] = rgb[2];
                PrimitiveModule.ConfigurationBuffer[i+3] = rgb[3];
            }

        }

        /// <summary>
        /// Offsets 48–51. When the Yvman pin is hidden, DummyShortZeroAddress is what lands here.
        /// </summary>
        public int AddressYvman
        {
            set
            {
                byte[] rgb; int i;
                i = 48; rgb = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = rgb[0];
                PrimitiveModule.ConfigurationBuffer[i+1] = rgb[1];
                PrimitiveModule.ConfigurationBuffer[i+2] = rgb[2];
                PrimitiveModule.ConfigurationBuffer[i+3] = rgb[3];
            }

        }

        /// <summary>
        /// Offsets 68–71, out of sequence with the other addresses because 52–67 already hold Yon,
        /// Yei, EI and On. Its mask sits at 76.
        /// </summary>
        public int AddressYvam
        {
            set
            {
                byte[] rgb; int i;
                i = 68; rgb = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = rgb[0];
                PrimitiveModule.ConfigurationBuffer[i+1] = rgb[1];
                PrimitiveModule.ConfigurationBuffer[i+2] = rgb[2];
                PrimitiveModule.ConfigurationBuffer[i+3] = rgb[3];
            }

        }

        /// <summary>
        /// Turns a bit index into a one-bit mask at offset 76: index 3 gives 1 &lt;&lt; 3 = 0x08,
        /// and index 0 gives 0x01. Only indices 0–7 give a mask for that same bit after the cast to
        /// byte. The other Mask setters work the same way at their own offsets.
        /// </summary>
        public byte MaskYvam
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[76] = (byte)(1 << value);
            }

        }

        /// <summary>
        /// Offsets 52–55, filled from the Yon pin.
        /// </summary>
        public int AddressYon
        {
            set
            {
                byte[] rgb; int i;
                i = 52; rgb = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = rgb[0];
                PrimitiveModule.ConfigurationBuffer[i+1] = rgb[1];
                PrimitiveModule.ConfigurationBuffer[i+2] = rgb[2];
                PrimitiveModule.ConfigurationBuffer[i+3] = rgb[3];
            }

        }
        /// <summary>
        /// The masks for Yon, Yei, EI, On and Yvam occupy the consecutive bytes 72–76, in that
        /// order.
        /// </summary>
        public byte MaskYon
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[72] = (byte)(1 << value);
            }

        }

        /// <summary>
        /// Offsets 56–59 for the Yei pin; its mask is at 73.
        /// </summary>
        public int AddressYei
        {
            set
            {
                byte[] rgb; int i;
                i = 56; rgb = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = rgb[0];
                PrimitiveModule.ConfigurationBuffer[i+1] = rgb[1];
                PrimitiveModule.ConfigurationBuffer[i+2] = rgb[2];
                PrimitiveModule.ConfigurationBuffer[i+3] = rgb[3];
            }

        }

        public byte MaskYei
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[73] = (byte)(1 << value);
            }

        }

        /// <summary>
        /// Offsets 60–63 for the EI pin; its mask is at 74.
        /// </summary>
        public int AddressXei
        {
            set
            {
                byte[] rgb; int i;
                i = 60; rgb = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = rgb[0];
                PrimitiveModule.ConfigurationBuffer[i+1] = rgb[1];
                PrimitiveModule.ConfigurationBuffer[i+2] = rgb[2];
                PrimitiveModule.ConfigurationBuffer[i+3] = rgb[3];
            }

        }
        public byte MaskXei
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[74] = (byte)(1 << value);
            }

        }

        /// <summary>
        /// Offsets 64–67 for the On pin; its mask is at 75.
        /// </summary>
        public int AddressXon
        {
            set
            {
                byte[] rgb; int i;
                i = 64; rgb = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = rgb[0];
                PrimitiveModule.ConfigurationBuffer[i+1] = rgb[1];
                PrimitiveModule.ConfigurationBuffer[i+2] = rgb[2];
                PrimitiveModule.ConfigurationBuffer[i+3] = rgb[3];
            }

        }

        public byte MaskXon
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[75] = (byte)(1 << value);
            }

        }

        /// <summary>
        /// Offsets 83–86, starting on an odd byte right after MaskYGood at 82. Its own mask follows
        /// at 87, just before LoopCycles at 88.
        /// </summary>
        public int E
        {
            set
            {
                byte[] rgb; int i;
                i = 83; rgb = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = rgb[0];
                PrimitiveModule.ConfigurationBuffer[i+1] = rgb[1];
                PrimitiveModule.ConfigurationBuffer[i+2] = rgb[2];
                PrimitiveModule.ConfigurationBuffer[i+3] = rgb[3];
            }

        }
        public byte MaskE
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[87] = (byte)(1 << value);
            }

        }

        /// <summary>
        /// Holds the Good pin's address at 78–81, between MaskYvam at 76 and MaskYGood at 82. Byte
        /// 77 is not written by this class.
        /// </summary>
        public int YGood
        {
            set
            {
                byte[] rgb; int i;
                i = 78; rgb = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = rgb[0];
                PrimitiveModule.ConfigurationBuffer[i+1] = rgb[1];
                PrimitiveModule.ConfigurationBuffer[i+2] = rgb[2];
                PrimitiveModule.ConfigurationBuffer[i+3] = rgb[3];
            }

        }

        public byte MaskYGood
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[82] = (byte)(1 << value);
            }

        }

        /// <summary>
        /// Two-byte value at 88–89, readable as well as writable. The constructor seeds it with
        /// 499.
        /// </summary>
        public UInt16 LoopCycles
        {
            get { return BitConverter.ToUInt16(PrimitiveModule.ConfigurationBuffer, 88); }
            set
            {
                byte[] rgb; int i;
                i = 88; rgb = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = rgb[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = rgb[1];
            }

        }

        /// <summary>
        /// Single byte at offset 23, read and written directly with no conversion. It is the lowest
        /// configuration offset this class uses.
        /// </summary>
        public byte Channel
        {
            get { return PrimitiveModule.ConfigurationBuffer[23]; }
            set { PrimitiveModule.ConfigurationBuffer[23] = value; }
        }

        /// <summary>
        /// Two-byte value at 90–91, which are the last bytes written in the buffer. The constructor
        /// seeds it with 1.
        /// </summary>
        public UInt16 SlaveCode
        {
            get { return BitConverter.ToUInt16(PrimitiveModule.ConfigurationBuffer, 90); }
            set
            {
                byte[] rgb; int i;
                i = 90; rgb = BitConverter.GetBytes(value);
                PrimitiveModule.ConfigurationBuffer[i] = rgb[0];
                PrimitiveModule.ConfigurationBuffer[i + 1] = rgb[1];
            }

        }

        /// <summary>
        /// Appends six read-only work-buffer entries after the base properties. Each Address is an
        /// offset in the work buffer: MState is a byte at 28 and ErrCode a byte at 30. Calls,
        /// Errors, Write Calls and Write Errors are floats at 32, 36, 40 and 44, four bytes apart.
        /// ErrCode is added last even though its address lies between MState and Calls.
        /// </summary>
        public override System.Collections.ArrayList GetProperties()
        {
            System.Collections.ArrayList lst = new System.Collections.ArrayList();
            lst.AddRange(base.GetProperties());

            //essendo la proprietà composizione di uint8 statici va=caricata a mano 
            Property p = new Property();
            p.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
            p.Name = "MState";
            p.Address = 28;
            p.Type = Pin.Types.BYTE_VALUE;
            p.ReadOnly = true;
            p.Remark = ResStrings.STRING_MB_MFSTATE;

            lst.Add(p);

            //essendo la proprietà composizione di uint8 statici va=caricata a mano
            p = new Property();
            p.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
            p.Name = "Calls";
            p.Address = 32;
            p.Type = Pin.Types.FLOAT_VALUE;
            p.ReadOnly = true;
            p.Remark = ResStrings.STRING_MB_CALLS;
            lst.Add(p);


            //essendo la proprietà composizione di uint8 statici va=caricata a mano
            p = new Property();
            p.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
            p.Name = "Errors";
            p.Address = 36;
            p.Type = Pin.Types.FLOAT_VALUE;
            p.ReadOnly = true;
            p.Remark = ResStrings.STRING_MB_CALLSWITHERROR;
            lst.Add(p);

            //essendo la proprietà composizione di uint8 statici va=caricata a mano
            p = new Property();
            p.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
            p.Name = "Write Calls";
            p.Address = 40;
            p.Type = Pin.Types.FLOAT_VALUE;
            p.ReadOnly = true;
            p.Remark = ResStrings.STRING_MB_WRITECALLS;
            lst.Add(p);

            //essendo la proprietà composizione di uint8 statici va=caricata a mano
            p = new Property();
            p.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
            p.Name = "Write Errors";
            p.Address = 44;
            p.Type = Pin.Types.FLOAT_VALUE;
            p.ReadOnly = true;
            p.Remark = ResStrings.STRING_MB_WRITECALLSWITHERROR;
            lst.Add(p);
            
             //essendo la proprietà composizione di uint8 statici va=caricata a mano
            p = new Property();
            p.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
            p.Name = "ErrCode";
            p.Address = 30;
            p.Type = Pin.Types.BYTE_VALUE;
            p.ReadOnly = true;
            p.Remark = ResStrings.STRING_MB_ERRORCODE;
            lst.Add(p);

            //ritorno la lista completa delle proprietà statiche e dinamiche
            return lst;

        }

        /// <summary>
        /// Builds the library template: fourteen input pins, shape, default name, display formats
        /// and image. AnalyzePinAndFillCfgBuffer and GenerateHMINode look up these exact pin names
        /// with GetPin, so renaming a pin here needs the same change there.
        /// </summary>
        public static FancoilPanel01Wce CreateForLibrary()
        {
            FancoilPanel01Wce blk = new FancoilPanel01Wce();
            blk.Pins = new System.Collections.ArrayList();
            blk.Pins.Clear();
            // Ta through Good are created with true and a final argument of 6; Yvman, Yvam, Xp,
            // On, EI and E with false and 0. The configuration code reads addresses from both
            // groups.
            blk.Pins.Add(new Pin("Ta", Pin.Types.INTEGER_VALUE, true, 0, 6, Pin.PinType.Input));
            blk.Pins.Add(new Pin("Yf", Pin.Types.WORD_VALUE, true, 1, 6, Pin.PinType.Input));
            blk.Pins.Add(new Pin("Yc", Pin.Types.WORD_VALUE, true, 2, 6, Pin.PinType.Input));
            blk.Pins.Add(new Pin("Yv", Pin.Types.WORD_VALUE, true, 3, 6, Pin.PinType.Input));
            blk.Pins.Add(new Pin("Yxp", Pin.Types.INTEGER_VALUE, true, 5, 6, Pin.PinType.Input));
            blk.Pins.Add(new Pin("Yvman", Pin.Types.WORD_VALUE, false, 1, 0, Pin.PinType.Input));
            blk.Pins.Add(new Pin("Yvam", Pin.Types.BIT_VALUE, false, 2, 0, Pin.PinType.Input));
            blk.Pins.Add(new Pin("Yon", Pin.Types.BIT_VALUE, true, 6, 6, Pin.PinType.Input));
            blk.Pins.Add(new Pin("Yei", Pin.Types.BIT_VALUE, true, 7, 6, Pin.PinType.Input));
            blk.Pins.Add(new Pin("Good", Pin.Types.BIT_VALUE, true, 9, 6, Pin.PinType.Input));
            blk.Pins.Add(new Pin("Xp", Pin.Types.INTEGER_VALUE, false, 5, 0, Pin.PinType.Input));
            blk.Pins.Add(new Pin("On", Pin.Types.BIT_VALUE, false, 6, 0, Pin.PinType.Input));
            blk.Pins.Add(new Pin("EI", Pin.Types.BIT_VALUE, false, 7, 0, Pin.PinType.Input));
            blk.Pins.Add(new Pin("E", Pin.Types.BIT_VALUE, false, 9, 0, Pin.PinType.Input));
            blk.BlockShape = BlockShapes.NotFree6;
            blk.Name = "Panel?";

       #region 2017-02-13 Aggiunte Unità di misura diverse

            Pin ipin;
            
            ipin = blk.GetPin("Ta");
            ipin.EU = "°C";
            // The formula scales the raw value: a raw 2150 displays as 2150 / 100 = 21.5 °C with
            // one digit.
            ipin.Formula = "Me/100";
            ipin.Digits = 1;

            ipin = blk.GetPin("Xp");
            ipin.EU = "°C";
            ipin.Formula = "Me/100";
            ipin.Digits = 1;

            ipin = blk.GetPin("Yf");
            ipin.EU = "%";
            // Scales a 16-bit raw word to percent: 65535 / 655.35 = 100.0 and 32768 / 655.35 ≈
            // 50.0.
            ipin.Formula = "Me/655.35";
            ipin.Digits = 1;
            
            ipin = blk.GetPin("Yc");
            ipin.EU = "%";
            ipin.Formula = "Me/655.35";
            ipin.Digits = 1;
            
            ipin = blk.GetPin("Yv");
            ipin.EU = "%";
            ipin.Formula = "Me/655.35";
            ipin.Digits = 1;
 
            ipin = blk.GetPin("Yvman");
            ipin.EU = "%";
            ipin.Formula = "Me/655.35";
            ipin.Digits = 1;
            // Hide here has an effect later: AnalyzePinAndFillCfgBuffer checks it and then points
            // this pin at DummyShortZeroAddress.
            ipin.Hide = true;

            //nascondo i pin di scambio dati IO
            ipin = blk.GetPin("Yvam");
            // Yvam and E also start hidden, so by default both are sent to dummy addresses when
            // the configuration buffer is filled.
            ipin.Hide = true;
            ipin = blk.GetPin("E");
            ipin.Hide = true;
            
            ipin = blk.GetPin("EI");
            ipin.OneText = "Heat";
            ipin.ZeroText = "Cool";

            ipin = blk.GetPin("Yei");
            ipin.OneText = "Heat";
            ipin.ZeroText = "Cool";

            #endregion

            blk.ImageResource = "IMG_PANEL";

            return blk;
        }

		/// <summary>
		/// Sets ISC to 19, replaces the configuration buffer with a new zeroed 96-byte array, and
		/// sets Mask, MaskAddress, Cycles, QuantumTime and StackSegment to 0. SlaveCode and
		/// LoopCycles must be assigned after the allocation because their setters write into
		/// ConfigurationBuffer. Set before it, their bytes would not end up in the new array.
		/// </summary>
		public FancoilPanel01Wce()
		{
			this.PrimitiveModule.ISC = 19; 
			//il buffer di configurazione viene riservata internamente							
			this.PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
			this.Mask = 0;
			this.MaskAddress = 0;
			this.Cycles = 0;
			this.QuantumTime = 0;
			this.StackSegment = 0;
            this.SlaveCode = 1;
            this.LoopCycles = 499;
            this.Help1 = @"intro_fancoil01.htm";
            this.Help2 = @"configuration_fancoil01.htm";
            this.Help3 = @"";
		}

		/// <summary>
		/// Needs every pin to already have its AbsoluteAddress and Bit, since it only copies them.
		/// Xp, Yxp, Ta, Yf, Yc and Yv contribute just an address. The bit pins Yon, Yei, EI, On and
		/// Good also contribute a mask built from their Bit.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer()
		{
			Pin pin;
				
				pin = GetPin("Xp");
				AddressXxp = pin.AbsoluteAddress;
				pin = GetPin("Yxp");
				AddressYxp = pin.AbsoluteAddress;
				pin = GetPin("Ta");
				AddressYTa = pin.AbsoluteAddress;
				pin = GetPin("Yf");
				AddressYyf = pin.AbsoluteAddress;
				pin = GetPin("Yc");
				AddressYyc = pin.AbsoluteAddress;
				pin = GetPin("Yv");
				AddressYyv = pin.AbsoluteAddress;
				pin = GetPin("Yon");
				AddressYon = pin.AbsoluteAddress;
				MaskYon = pin.Bit;
				pin = GetPin("Yei");
				AddressYei = pin.AbsoluteAddress;
				MaskYei = pin.Bit;
				pin = GetPin("EI");
				AddressXei = pin.AbsoluteAddress;
				MaskXei = pin.Bit;
				pin = GetPin("On");
				AddressXon = pin.AbsoluteAddress;
				MaskXon = pin.Bit;
				pin = GetPin("Good");
				YGood = pin.AbsoluteAddress;
				MaskYGood = pin.Bit;

				//questi pin non sono essenziali per la telegestione del panel 
				//che al momento non prevede commutazioni comando estate/inverno
				//e nemmeno variazioni del peso relativo delle modalità manuale/auto
				//quindi, se nascosti, li associo agli indirizzi fittizi

				pin = GetPin("E");
				// The dummy values are written onto the pin itself, so after this call the hidden
				// pin keeps reporting the dummy address and bit instead of its earlier ones.
				if (pin.Hide)
                {
                    pin.AbsoluteAddress = DummyTrueAddress;
                    pin.Bit = DummyTrueBit;
                }
				E = pin.AbsoluteAddress;
				MaskE = pin.Bit;

                // Yvman has no mask field, so when it is hidden only its address is redirected.
                pin = GetPin("Yvman");
                if (pin.Hide)
                {
                    pin.AbsoluteAddress = DummyShortZeroAddress;
                }
                AddressYvman = pin.AbsoluteAddress;

                pin = GetPin("Yvam");
                if (pin.Hide)
                {
                    // Yvam gets DummyTrueAddress paired with DummyFalseBit, whereas E pairs the
                    // same address with DummyTrueBit.
                    pin.AbsoluteAddress= DummyTrueAddress;
                    pin.Bit= DummyFalseBit;
                }
                AddressYvam = pin.AbsoluteAddress;
				MaskYvam = pin.Bit;
			
		}

        /// <summary>
        /// Builds the group with sub-code 0 and seven read-only child nodes with sub-codes 1–7.
        /// Each node's identity combines the PLC's UniqueID, the block's UniqueID and the sub-code.
        /// Xp, Yxp, On, EI, E, Yvman and Yvam get no node.
        /// </summary>
        public override HMINodeGroup GenerateHMINode(PLC plc, bool page, HMI.ExportTypes type)
		{
			//voci di menu fisse per il pannello

			//primo gruppo nodi del blocco (MENU)
			HMINodeGroup Menu = new HMINodeGroup(this.Name);
            HMINode.HMIID_SetPLCCode(ref Menu.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref Menu.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref Menu.HMIID, 0);
			Menu.Category = HMI.Categories.FANCPANELS_NODE;
			Menu.Syncronize = true;
            // Math.Max keeps the sampling time at 1000 or more. With the constant 5000 it stays
            // 5000, and only the four analog nodes use it.
            int mytncollect = 5000;  
            // questo per evitare che feriscano le normali variabili di misura ogni secondo
            mytncollect = Math.Max(1000, mytncollect);


			HMIAnalogNode myAnalog;
			HMIDigitalNode myDigital;
			Pin myPin;

			//Dati per il pannello (MENU)



                myPin = GetPin("Ta");
                // Each node is built in the same order: identity codes, name, access and remark,
                // then FillAnalogNode from the pin, then the XAML fill, then AddNode to the group.
                myAnalog = new HMIAnalogNode();
            HMINode.HMIID_SetPLCCode(ref myAnalog.HMIID, plc.UniqueID);
            HMINode.HMIID_SetBlockCode(ref myAnalog.HMIID, UniqueID);
            HMINode.HMIID_SetSubCode(ref myAnalog.HMIID, 1);
            myAnalog.Export = true;
				myAnalog.Name = "Ta";
				myAnalog.AccessRights = HMI.AccessRights.READABLE;
            myAnalog.Remark = ResStrings.STRING_FANCPANEL_TA;
				myAnalog.SamplingTime = mytncollect;
				myAnalog.Code = plc.Code;
				FillAnalogNode(ref myAnalog, ref myPin);
                CodeBlock.FillBlockAnalogNodeXaml(myAnalog, type, this);
				Menu.AddNode(myAnalog);


                myPin = GetPin("Yf");

                myAnalog = new HMIAnalogNode();
                HMINode.HMIID_SetPLCCode(ref myAnalog.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref myAnalog.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref myAnalog.HMIID, 2);
                myAnalog.Export = true;
				myAnalog.Name = "Yf";
				myAnalog.AccessRights = HMI.AccessRights.READABLE;
                // Yf and Yc share this remark string.
                myAnalog.Remark = ResStrings.STRING_FANCPANEL_YFC;
				myAnalog.Code = plc.Code;
				myAnalog.SamplingTime = mytncollect;
			FillAnalogNode(ref myAnalog, ref myPin);
                CodeBlock.FillBlockAnalogNodeXaml(myAnalog, type, this);
				Menu.AddNode(myAnalog);

                myPin = GetPin("Yc");

                myAnalog = new HMIAnalogNode();
                HMINode.HMIID_SetPLCCode(ref myAnalog.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref myAnalog.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref myAnalog.HMIID, 3);
				myAnalog.Export = true;
				myAnalog.Name = "Yc";
				myAnalog.AccessRights = HMI.AccessRights.READABLE;
                myAnalog.Remark = ResStrings.STRING_FANCPANEL_YFC;
				myAnalog.Code = plc.Code;
				myAnalog.SamplingTime = mytncollect;
			FillAnalogNode(ref myAnalog, ref myPin);
                CodeBlock.FillBlockAnalogNodeXaml(myAnalog, type, this);
				Menu.AddNode(myAnalog);


                myPin = GetPin("Yv");

                myAnalog = new HMIAnalogNode();
                HMINode.HMIID_SetPLCCode(ref myAnalog.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref myAnalog.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref myAnalog.HMIID, 4);
				myAnalog.Export = true;
				myAnalog.Name = "Yv";
				myAnalog.AccessRights = HMI.AccessRights.READABLE;
                myAnalog.Remark = ResStrings.STRING_FANCPANEL_YV;
				myAnalog.Code = plc.Code;
				myAnalog.SamplingTime = mytncollect;
				FillAnalogNode(ref myAnalog, ref myPin);
                CodeBlock.FillBlockAnalogNodeXaml(myAnalog, type, this);
				Menu.AddNode(myAnalog);



                myPin = GetPin("Yon");

                // Digital nodes get no SamplingTime here.
                myDigital = new HMIDigitalNode();
                HMINode.HMIID_SetPLCCode(ref myDigital.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref myDigital.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref myDigital.HMIID, 5);
				myDigital.Export = true;
				myDigital.Name = "Yon";
            myDigital.Remark = ResStrings.STRING_FANCPANEL_ONOFF;
				myDigital.Code = plc.Code;
				myDigital.AccessRights = HMI.AccessRights.READABLE;
				FillDigitalNode(ref myDigital, ref myPin);
				// ZeroText and OneText are set after FillDigitalNode, so they override whatever
				// that call put in those fields.
				myDigital.ZeroText = "OFF";
				myDigital.OneText = "ON";
                CodeBlock.FillBlockDigitalNodeXaml(myDigital, type, this);
				Menu.AddNode(myDigital);


                myPin = GetPin("Yei");


                myDigital = new HMIDigitalNode();
                HMINode.HMIID_SetPLCCode(ref myDigital.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref myDigital.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref myDigital.HMIID, 6);
                myDigital.Export = true;
				myDigital.Name = "Yei";
            myDigital.Remark = ResStrings.STRING_FANCPANEL_ONOFF;
				myDigital.Code = plc.Code;
				myDigital.AccessRights = HMI.AccessRights.READABLE;
				FillDigitalNode(ref myDigital, ref myPin);
				// These node texts are set after FillDigitalNode and take no part in the Heat/Cool
				// texts given to the Yei pin in CreateForLibrary.
				myDigital.ZeroText = "E";
				myDigital.OneText = "I";
                CodeBlock.FillBlockDigitalNodeXaml(myDigital, type, this);
				Menu.AddNode(myDigital);



                myPin = GetPin("Good");


                myDigital = new HMIDigitalNode();
                HMINode.HMIID_SetPLCCode(ref myDigital.HMIID, plc.UniqueID);
                HMINode.HMIID_SetBlockCode(ref myDigital.HMIID, UniqueID);
                HMINode.HMIID_SetSubCode(ref myDigital.HMIID, 7);
				myDigital.Export = true;
				// The node is named Ygood although its pin is Good, so anything reading the HMI
				// group sees Ygood.
				myDigital.Name = "Ygood";
            myDigital.Remark = ResStrings.STRING_FANCPANEL_GOOD;
				myDigital.Code = plc.Code;
				myDigital.AccessRights = HMI.AccessRights.READABLE;
				FillDigitalNode(ref myDigital, ref myPin);
				myDigital.ZeroText = "ERR";
				myDigital.OneText = "OK";
                CodeBlock.FillBlockDigitalNodeXaml(myDigital, type, this);
				Menu.AddNode(myDigital);

            return Menu;


		}


	}
}
