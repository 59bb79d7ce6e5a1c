/*
 * Models a graphical PLC block that maps an input X to an output Y through up to four (X, Y)
 * setpoint pairs, and packs its wiring into two byte buffers owned by PrimitiveModule. The 18-byte
 * configuration buffer holds the pin addresses, the E mask and a type flag. The 16-byte default
 * setpoint buffer holds the four X points followed by the four Y points. The constructor allocates
 * both buffers before any property touches them, CreateForLibrary adds the X, E and Y pins that
 * the GetPin lookups rely on, and AnalyzePinAndFillCfgBuffer copies resolved pin addresses into
 * the buffer. GetProperties and GenerateHMINode describe the same setpoint offsets to the property
 * editor and the HMI export.
 */
using System;
using System.Collections;

using RalroVio.Controls;

using SelriVo.IO;
using SelriVo.Designer;
using System.Xml.Serialization;
using System.Xml.Schema;
using LorleLor.Serialization;

namespace PLCSketch
{
	/// <summary>
	/// Block whose configuration and setpoints live in PrimitiveModule byte buffers; each wrapper
	/// property reads or writes a fixed two-byte slot in one of them.
	/// </summary>
	[FileVersion("CFG_V01")]
	public class CompensatorBlockSA : CodeBlock
	{
		/// <summary>
		/// Sub-codes that identify each HMI node inside this block: X=1, Y=2, then XP1=3 through
		/// YP4=10 alternating X and Y. XP5 to YP7 continue to 16, and E/EO jump to 20/21;
		/// GenerateHMINode only uses 1 to 10.
		/// </summary>
		public enum Compensator_SUBIDS : int
		{
			CODE_X = 1,CODE_Y, 
			CODE_XP1=3, CODE_YP1, CODE_XP2, CODE_YP2,CODE_XP3, CODE_YP3, CODE_XP4, CODE_YP4, 
		    CODE_XP5, CODE_YP5, CODE_XP6, CODE_YP6, CODE_XP7, CODE_YP7, 			
			CODE_E=20, CODE_EO
		}
		/// <summary>
		/// Size of the configuration buffer. The highest slot written is SetpointAddress at bytes
		/// 16–17, so all 18 bytes are reachable.
		/// </summary>
		const int CONFIG_BUFFER = 18;
		/// <summary>
		/// Size of both setpoint buffers (eight 16-bit points). The same value is also used as the
		/// byte offset of SetpointAddress inside the configuration buffer.
		/// </summary>
		const int SP_BUFFER = 16;

		/// <summary>
		/// Reading uses pin X's type only; writing sets X and Y together so both stay the same
		/// type. GetProperties stamps this type on every setpoint.
		/// </summary>
		public RalroVio.Controls.Pin.Types XYType
		{
			get{return GetPin("X").Type;}
			set{
				GetPin("X").Type=value;
				GetPin("Y").Type=value;
			}
		}

        /// <summary>
        /// Range that FillEUX looks up in App.EUs to pick the unit and formulas for X. It is
        /// serialized under tag 300, and Y under 301.
        /// </summary>
        [BinSerializable(300)] public EU.Ranges EURangeX;
        [BinSerializable(301)] public EU.Ranges EURangeY;
		
        public override int SetpointAddress
		{
			// Rebuilds an int from bytes 16–17 padded with two zero bytes, so the result is always
			// 0..65535 on a little-endian machine.
			get{int a = SP_BUFFER; return BitConverter.ToInt32(new byte[]{PrimitiveModule.ConfigurationBuffer[a],PrimitiveModule.ConfigurationBuffer[a+1],0,0},0);}
			// Keeps only the first two bytes from GetBytes; on little-endian hardware that is the
			// low 16 bits, so 70000 (0x11170) is stored as 0x1170 and reads back as 4464.
			set{byte[] m; int a = SP_BUFFER ;m = BitConverter.GetBytes(value);PrimitiveModule.ConfigurationBuffer[a] = m[0]; PrimitiveModule.ConfigurationBuffer[a+1] = m[1];}
		}
		public bool Enable
		{
			// Enabled means pin E is shown. AnalyzePinAndFillCfgBuffer treats a hidden E as not
			// wired and routes it to the dummy address.
			get{return !GetPin("E").Hide;}
			set{GetPin("E").Hide=!value;}
		}
        public int E
		{
			// Write-only: stores the low two bytes of E's absolute address at configuration bytes
			// 9–10.
			set{byte[] m; int a = 9;m = BitConverter.GetBytes(value);PrimitiveModule.ConfigurationBuffer[a] = m[0]; PrimitiveModule.ConfigurationBuffer[a+1] = m[1];}
		}
		public byte MaskE
		{
			// Stores a one-bit mask at byte 0x0B, e.g. bit 3 gives 0x08. A value of 8 or more
			// shifts past the byte, so the cast leaves 0.
			set{PrimitiveModule.ConfigurationBuffer[0x0B] = (byte)(1<<value);}
		}
		public int X
		{
			// Write-only slot for pin X's address at bytes 0x0C–0x0D. Like the other int setters,
			// only the low 16 bits survive.
			set{byte[] m; int a = 0xc;m = BitConverter.GetBytes(value);PrimitiveModule.ConfigurationBuffer[a] = m[0]; PrimitiveModule.ConfigurationBuffer[a+1] = m[1];}
		}
		
		public int Y
		{
			// Pin Y's address at bytes 0x0E–0x0F, directly after X.
			set{byte[] m; int a = 0xE;m = BitConverter.GetBytes(value);PrimitiveModule.ConfigurationBuffer[a] = m[0]; PrimitiveModule.ConfigurationBuffer[a+1] = m[1];}
		}
		
		/// <summary>
		/// Always true, so callers go on to fetch the eight setpoints from GetProperties.
		/// </summary>
		public override bool HasProperties()
		{
			return true;
		}
		/// <summary>
		/// Signed view of the first X point at setpoint bytes 0–1. X points sit at 0, 2, 4 and 6,
		/// and Y points at 8, 10, 12 and 14, so Xn pairs with the Y eight bytes later.
		/// </summary>
		public short Xp1
		{
			// Decodes the two bytes with BitConverter, so byte order follows the host machine, the
			// same as the setter.
			get{int a = 0; return BitConverter.ToInt16(new byte[]{PrimitiveModule.DefaultSetpointBuffer[a],PrimitiveModule.DefaultSetpointBuffer[a+1]},0);}
			set{byte[] m; int a = 0;m = BitConverter.GetBytes(value);PrimitiveModule.DefaultSetpointBuffer[a] = m[0]; PrimitiveModule.DefaultSetpointBuffer[a+1] = m[1];}
		}
		/// <summary>
		/// Y of the first pair, eight bytes after Xp1.
		/// </summary>
		public short Yp1
		{
			get{int a = 8; return BitConverter.ToInt16(new byte[]{PrimitiveModule.DefaultSetpointBuffer[a],PrimitiveModule.DefaultSetpointBuffer[a+1]},0);}
			set{byte[] m; int a = 8;m = BitConverter.GetBytes(value);PrimitiveModule.DefaultSetpointBuffer[a] = m[0]; PrimitiveModule.DefaultSetpointBuffer[a+1] = m[1];}
		}
		public short Xp2
		{
			get{int a = 2; return BitConverter.ToInt16(new byte[]{PrimitiveModule.DefaultSetpointBuffer[a],PrimitiveModule.DefaultSetpointBuffer[a+1]},0);}
			set{byte[] m; int a = 2;m = BitConverter.GetBytes(value);PrimitiveModule.DefaultSetpointBuffer[a] = m[0]; PrimitiveModule.DefaultSetpointBuffer[a+1] = m[1];}
		}
		public short Yp2
		{
			get{int a = 10; return BitConverter.ToInt16(new byte[]{PrimitiveModule.DefaultSetpointBuffer[a],PrimitiveModule.DefaultSetpointBuffer[a+1]},0);}
			set{byte[] m; int a = 10;m = BitConverter.GetBytes(value);PrimitiveModule.DefaultSetpointBuffer[a] = m[0]; PrimitiveModule.DefaultSetpointBuffer[a+1] = m[1];}
		}
		public short Xp3
		{
			get{int a = 4; return BitConverter.ToInt16(new byte[]{PrimitiveModule.DefaultSetpointBuffer[a],PrimitiveModule.DefaultSetpointBuffer[a+1]},0);}
			set{byte[] m; int a = 4;m = BitConverter.GetBytes(value);PrimitiveModule.DefaultSetpointBuffer[a] = m[0]; PrimitiveModule.DefaultSetpointBuffer[a+1] = m[1];}
		}
		public short Yp3
		{
			get{int a = 12; return BitConverter.ToInt16(new byte[]{PrimitiveModule.DefaultSetpointBuffer[a],PrimitiveModule.DefaultSetpointBuffer[a+1]},0);}
			set{byte[] m; int a = 12;m = BitConverter.GetBytes(value);PrimitiveModule.DefaultSetpointBuffer[a] = m[0]; PrimitiveModule.DefaultSetpointBuffer[a+1] = m[1];}
		}
		public short Xp4
		{
			get{int a = 6; return BitConverter.ToInt16(new byte[]{PrimitiveModule.DefaultSetpointBuffer[a],PrimitiveModule.DefaultSetpointBuffer[a+1]},0);}
			set{byte[] m; int a = 6;m = BitConverter.GetBytes(value);PrimitiveModule.DefaultSetpointBuffer[a] = m[0]; PrimitiveModule.DefaultSetpointBuffer[a+1] = m[1];}
		}
		public short Yp4
		{
			get{int a = 14; return BitConverter.ToInt16(new byte[]{PrimitiveModule.DefaultSetpointBuffer[a],PrimitiveModule.DefaultSetpointBuffer[a+1]},0);}
			set{byte[] m; int a = 14;m = BitConverter.GetBytes(value);PrimitiveModule.DefaultSetpointBuffer[a] = m[0]; PrimitiveModule.DefaultSetpointBuffer[a+1] = m[1];}
		}
		/// <summary>
		/// The U-prefixed properties read and write exactly the same bytes as Xp1..Yp4 but as
		/// unsigned values. A stored -1 reads back as 65535 here.
		/// </summary>
		public ushort UXp1
		{
			get{int a = 0; return BitConverter.ToUInt16(new byte[]{PrimitiveModule.DefaultSetpointBuffer[a],PrimitiveModule.DefaultSetpointBuffer[a+1]},0);}
			set{byte[] m; int a = 0;m = BitConverter.GetBytes(value);PrimitiveModule.DefaultSetpointBuffer[a] = m[0]; PrimitiveModule.DefaultSetpointBuffer[a+1] = m[1];}
		}
		public ushort UYp1
		{
			get{int a = 8; return BitConverter.ToUInt16(new byte[]{PrimitiveModule.DefaultSetpointBuffer[a],PrimitiveModule.DefaultSetpointBuffer[a+1]},0);}
			set{byte[] m; int a = 8;m = BitConverter.GetBytes(value);PrimitiveModule.DefaultSetpointBuffer[a] = m[0]; PrimitiveModule.DefaultSetpointBuffer[a+1] = m[1];}
		}
		public ushort UXp2
		{
			get{int a = 2; return BitConverter.ToUInt16(new byte[]{PrimitiveModule.DefaultSetpointBuffer[a],PrimitiveModule.DefaultSetpointBuffer[a+1]},0);}
			set{byte[] m; int a = 2;m = BitConverter.GetBytes(value);PrimitiveModule.DefaultSetpointBuffer[a] = m[0]; PrimitiveModule.DefaultSetpointBuffer[a+1] = m[1];}
		}
		public ushort UYp2
		{
			get{int a = 10; return BitConverter.ToUInt16(new byte[]{PrimitiveModule.DefaultSetpointBuffer[a],PrimitiveModule.DefaultSetpointBuffer[a+1]},0);}
			set{byte[] m; int a = 10;m = BitConverter.GetBytes(value);PrimitiveModule.DefaultSetpointBuffer[a] = m[0]; PrimitiveModule.DefaultSetpointBuffer[a+1] = m[1];}
		}
		public ushort UXp3
		{
			get{int a = 4; return BitConverter.ToUInt16(new byte[]{PrimitiveModule.DefaultSetpointBuffer[a],PrimitiveModule.DefaultSetpointBuffer[a+1]},0);}
			set{byte[] m; int a = 4;m = BitConverter.GetBytes(value);PrimitiveModule.DefaultSetpointBuffer[a] = m[0]; PrimitiveModule.DefaultSetpointBuffer[a+1] = m[1];}
		}
		public ushort UYp3
		{
			get{int a = 12; return BitConverter.ToUInt16(new byte[]{PrimitiveModule.DefaultSetpointBuffer[a],PrimitiveModule.DefaultSetpointBuffer[a+1]},0);}
			set{byte[] m; int a = 12;m = BitConverter.GetBytes(value);PrimitiveModule.DefaultSetpointBuffer[a] = m[0]; PrimitiveModule.DefaultSetpointBuffer[a+1] = m[1];}
		}
		public ushort UXp4
		{
			get{int a = 6; return BitConverter.ToUInt16(new byte[]{PrimitiveModule.DefaultSetpointBuffer[a],PrimitiveModule.DefaultSetpointBuffer[a+1]},0);}
			set{byte[] m; int a = 6;m = BitConverter.GetBytes(value);PrimitiveModule.DefaultSetpointBuffer[a] = m[0]; PrimitiveModule.DefaultSetpointBuffer[a+1] = m[1];}
		}
		public ushort UYp4
		{
			get{int a = 14; return BitConverter.ToUInt16(new byte[]{PrimitiveModule.DefaultSetpointBuffer[a],PrimitiveModule.DefaultSetpointBuffer[a+1]},0);}
			set{byte[] m; int a = 14;m = BitConverter.GetBytes(value);PrimitiveModule.DefaultSetpointBuffer[a] = m[0]; PrimitiveModule.DefaultSetpointBuffer[a+1] = m[1];}
		}

		/// <summary>
		/// Loop period in milliseconds: the PLC cycle, raised to at least 2, times Cycles+1. For
		/// example, a cycle of 5 with Cycles 0 gives 5, and a cycle of 1 with Cycles 3 gives 2*4 =
		/// 8.
		/// </summary>
		public int CompensatorLoopMilliseconds()
		{
			return Math.Max((int)PLCCycle(),2) * (this.Cycles + 1);
		}
		/// <summary>
		/// The constructor allocates the buffers first, because the setpoint assignments at its end
		/// write straight into DefaultSetpointBuffer and would fail on an unallocated array.
		/// </summary>
		public CompensatorBlockSA()
		{
			PrimitiveModule.ISC = 17;
			PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
			PrimitiveModule.DefaultSetpointBuffer = new byte[SP_BUFFER];
			PrimitiveModule.FieldSetpointBuffer = new byte[SP_BUFFER];

			
			// Both ranges start as VNUMBER. CreateForLibrary changes them to NUMBER for library
			// instances.
			EURangeX = EU.Ranges.VNUMBER;
			EURangeY = EU.Ranges.VNUMBER;

			// Scheduling fields are reset to zero with a TimeToRun of 2000. Cycles = 0 makes
			// CompensatorLoopMilliseconds equal to one (at least 2 ms) PLC cycle.
			this.Mask=0;
			this.MaskAddress=0;
			this.Cycles = 0;
			this.QuantumTime = 0;
			this.StackSegment = 0;
			this.TimeToRun = 2000;

			Help1 = "intro_Compensator.htm";			
			Help2 = "configuration_Compensator.htm";			
			Help3 = "setpoints_Compensator.htm";

			// Default curve: points (0,1000) and (1000,2000), with pairs 3 and 4 left at zero.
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
		/// Builds the palette instance. It replaces the pin list with X, E and Y in that order, and
		/// every GetPin call in this class looks up one of these names.
		/// </summary>
		public static CompensatorBlockSA CreateForLibrary()
		{
			CompensatorBlockSA b = new CompensatorBlockSA();
            b.Pins = new ArrayList();
			b.Pins.Clear();
			// X and Y are both created as VNUMBER, so XYType starts as VNUMBER and GetProperties
			// reports that type until it is changed.
			b.Pins.Add(new Pin("X",Pin.Types.VNUMBER,false,1,0,Pin.PinType.NORMAL));
			b.Pins.Add(new Pin("E",Pin.Types.BOOL	,false,3,0,Pin.PinType.NORMAL));
			b.Pins.Add(new Pin("Y",Pin.Types.VNUMBER,true ,1,3,Pin.PinType.NORMAL));
			b.ImageResource = "IMG_COMPENSATOR";
			
			// Initial type flag; AnalyzePinAndFillCfgBuffer overwrites byte 8 with 0 or 1 based on
			// pin X's type.
			b.PrimitiveModule.ConfigurationBuffer[8] = 5;
			
			b.BlockShape = Drawable.BlockShapes.RHOMBO;
			b.Name="Compens?";
            b.EURangeX = EU.Ranges.NUMBER;
            b.EURangeY = EU.Ranges.NUMBER;
			return b;
		}
		#region CodeBlock Members

		/// <summary>
		/// Lists the eight setpoints in pair order (Xp1, Yp1, Xp2, ...). Each Address matches the
		/// byte offset used by the property of the same name, so editing one here targets the same
		/// bytes.
		/// </summary>
		public override ArrayList GetProperties()
		{
			ArrayList al = new ArrayList();
			Property p;
			// Pin X provides engineering units for every X point and pin Y for every Y point via
			// FillEU.
			Pin pinx = GetPin("X");
			Pin piny = GetPin("Y");


			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Xp1";
			p.Address = 0;
			p.Type = XYType;
			p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
			p.FillEU(pinx);
			al.Add(p);

			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Yp1";
			p.Address = 8;
			p.Type = XYType;
			p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
			p.FillEU(piny);
			al.Add(p);

			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Xp2";
			p.Address = 2;
			p.Type = XYType;
			p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
			p.FillEU(pinx);
			al.Add(p);

			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Yp2";
			p.Address = 10;
			p.Type = XYType;
			p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
			p.FillEU(piny);
			al.Add(p);

			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Xp3";
			p.Address = 4;
			p.Type = XYType;
			p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
			p.FillEU(pinx);
			al.Add(p);

			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Yp3";
			p.Address = 12;
			p.Type = XYType;
			p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
			p.FillEU(piny);
			al.Add(p);

			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Xp4";
			p.Address = 6;
			p.Type = XYType;
			p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
			p.FillEU(pinx);
			al.Add(p);

			p = new Property();
			p.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			p.Name = "Yp4";
			p.Address = 14;
			p.Type = XYType;
			p.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
			p.FillEU(piny);
			al.Add(p);

			return al;
		}

		/// <summary>
		/// Copies resolved pin addresses into the configuration buffer. It relies on pins already
		/// having AbsoluteAddress assigned, so it must run after address allocation.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer()
		{
			Pin pap = GetPin("X");
			X=pap.AbsoluteAddress;
			Y=GetPin("Y").AbsoluteAddress;
			// Byte 8 becomes 0 when X is VNUMBER and 1 for any other type. Only X is checked,
			// since XYType keeps X and Y the same.
			if (pap.Type == Pin.Types.VNUMBER) PrimitiveModule.ConfigurationBuffer[8] = 0;
			else PrimitiveModule.ConfigurationBuffer[8] = 1;

			pap = GetPin("E");
			// A hidden (disabled) E pin is redirected to CodeBlock's dummy address and bit. The
			// mask and address written next then always point at that fixed location instead of at
			// an unwired pin.
			if (pap.Hide)
			{
				pap.AbsoluteAddress = CodeBlock.DummyTrueAddress;
				pap.Bit = CodeBlock.DummyTrueBit;
			}
			E=pap.AbsoluteAddress;
			// MaskE converts the pin's bit number into a one-hot byte, e.g. Bit 2 is written as
			// 0x04.
			MaskE=pap.Bit;
		}

		/// <summary>
		/// Builds an HMI group with sub-code 0 and ten analog nodes: read-only X and Y, then eight
		/// read/write setpoints. All share one sampling time and are tagged with the PLC and block
		/// IDs.
		/// </summary>
		public override HMINodeGroup GenerateHMINode(PLC plc, bool page, HMI.ExportTypes type)
		{
			HMIAnalogNode newanalognode;
			Pin pinx = GetPin("X");
			Pin piny = GetPin("Y");

			HMINodeGroup hmicontainer = new HMINodeGroup(Name);
			HMINode.HMIID_SetPLCCode(ref hmicontainer.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref hmicontainer.HMIID, UniqueID);
			HMINode.HMIID_SetSubCode(ref hmicontainer.HMIID, 0);
			hmicontainer.Category = HMI.Categories.COMPENSATOR_NODE;
			hmicontainer.Syncronize = true;

			// Sampling time is fifty loop periods, e.g. a loop of 5 ms gives 250 ms.
			int lthreshold = this.CompensatorLoopMilliseconds() * 50;

			hmicontainer.Xaml = XamlCreator.GetParametrizedXaml(XamlCreator.ObjType.COMPENSATOR_BLOCK, Remark);

			{
				newanalognode = new HMIAnalogNode();
				HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
				HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)CompensatorBlockSA.Compensator_SUBIDS.CODE_X);
				newanalognode.Export = true;
				newanalognode.Name = "X";
				newanalognode.AccessRights = HMI.AccessRights.READABLE;
				newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_X");
				newanalognode.SamplingTime = lthreshold;
				newanalognode.Code = plc.Code;

				// FillAnalogNode fills the node from pin X before FillEUX overrides its units. The
				// resulting EU, formulas and digits are then copied back onto pin X.
				FillAnalogNode(ref newanalognode, ref pinx);
				FillEUX(newanalognode);
				pinx.EU				=	newanalognode.EU ;
				pinx.Formula		=	newanalognode.Formula;
				pinx.InvFormula		=	newanalognode.InvFormula;
				pinx.Digits			=	newanalognode.Digits;

				CodeBlock.FillBlockAnalogNodeXaml(newanalognode, type, this);
				hmicontainer.AddNode(newanalognode);
			}
			{
				newanalognode = new HMIAnalogNode();
				HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
				HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)(CompensatorBlockSA.Compensator_SUBIDS.CODE_Y));
				newanalognode.Export = true;
				newanalognode.Name = "Y";
				newanalognode.AccessRights = HMI.AccessRights.READABLE;
				newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_Y");
				newanalognode.Code = plc.Code;
				newanalognode.SamplingTime = lthreshold;
				// Same pattern for Y: FillEUY picks units from EURangeY, and the pin is updated to
				// match the node.
				FillAnalogNode(ref newanalognode, ref piny);
				FillEUY(newanalognode);
				piny.EU				=	newanalognode.EU ;
				piny.Formula		=	newanalognode.Formula;
				piny.InvFormula		=	newanalognode.InvFormula;
				piny.Digits			=	newanalognode.Digits;
				
				CodeBlock.FillBlockAnalogNodeXaml(newanalognode, type, this);
				hmicontainer.AddNode(newanalognode);
			}
			{
				// The X block above runs first, so pin X already carries the updated EU fields
				// when the X-point nodes use it. X-point nodes do not call FillEUX themselves.
				newanalognode = new HMIAnalogNode();
				HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
				HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)CompensatorBlockSA.Compensator_SUBIDS.CODE_XP1);
				newanalognode.Export = true;
				newanalognode.Name = "Xp1";
				newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
				newanalognode.Code = plc.Code;
				newanalognode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITABLE; 
				FillAnalogNode(ref newanalognode, ref pinx);
				// Address is assigned after FillAnalogNode, so that call cannot overwrite it. It
				// points at offset 0 of the PLC setpoint area, matching Xp1's byte offset.
				newanalognode.Address =PrimitiveModule.SetpointsBufferAddress;
				newanalognode.SamplingTime = lthreshold;

				CodeBlock.FillBlockAnalogNodeXaml(newanalognode, type, this);
				hmicontainer.AddNode(newanalognode);
			}
			{
				newanalognode = new HMIAnalogNode();
				HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
				HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)CompensatorBlockSA.Compensator_SUBIDS.CODE_YP1);
				newanalognode.Export = true;
				newanalognode.Name = "Yp1";
				newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
				newanalognode.Code = plc.Code;
				newanalognode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITABLE; 
				FillAnalogNode(ref newanalognode, ref piny);
				FillEUY(newanalognode);
				// Offset +8 matches Yp1's slot. Each following node uses the same offset as its
				// property: Xp2 +2, Yp2 +10, Xp3 +4, Yp3 +12, Xp4 +6, Yp4 +14.
				newanalognode.Address =PrimitiveModule.SetpointsBufferAddress + 8;
				newanalognode.SamplingTime = lthreshold;

				CodeBlock.FillBlockAnalogNodeXaml(newanalognode, type, this);
				hmicontainer.AddNode(newanalognode);
			}
			{
				newanalognode = new HMIAnalogNode();
				HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
				HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)CompensatorBlockSA.Compensator_SUBIDS.CODE_XP2);
				newanalognode.Export = true;
				newanalognode.Name = "Xp2";
				newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
				newanalognode.Code = plc.Code;
				newanalognode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITABLE; 
				FillAnalogNode(ref newanalognode, ref pinx);
				newanalognode.Address =PrimitiveModule.SetpointsBufferAddress + 2;
				newanalognode.SamplingTime = lthreshold;
				CodeBlock.FillBlockAnalogNodeXaml(newanalognode, type, this);
				hmicontainer.AddNode(newanalognode);
			}
			{
				newanalognode = new HMIAnalogNode();
				HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
				HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)CompensatorBlockSA.Compensator_SUBIDS.CODE_YP2);
				newanalognode.Export = true;
				newanalognode.Name = "Yp2";
				newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
				newanalognode.Code = plc.Code;
				newanalognode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITABLE; 
				FillAnalogNode(ref newanalognode, ref piny);
				FillEUY(newanalognode);
				newanalognode.Address =PrimitiveModule.SetpointsBufferAddress + 10;
				newanalognode.SamplingTime = lthreshold;
				CodeBlock.FillBlockAnalogNodeXaml(newanalognode, type, this);
				hmicontainer.AddNode(newanalognode);
			}
			{
				newanalognode = new HMIAnalogNode();
				HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
				HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)CompensatorBlockSA.Compensator_SUBIDS.CODE_XP3);
				newanalognode.Export = true;
				newanalognode.Name = "Xp3";
				newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
				newanalognode.Code = plc.Code;
				newanalognode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITABLE; 
				FillAnalogNode(ref newanalognode, ref pinx);
				newanalognode.Address =PrimitiveModule.SetpointsBufferAddress + 4;
				newanalognode.SamplingTime = lthreshold;
				CodeBlock.FillBlockAnalogNodeXaml(newanalognode, type, this);
				hmicontainer.AddNode(newanalognode);
			}
			{
				newanalognode = new HMIAnalogNode();
				HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
				HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)CompensatorBlockSA.Compensator_SUBIDS.CODE_YP3);
				newanalognode.Export = true;
				newanalognode.Name = "Yp3";
				newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
				newanalognode.Code = plc.Code;
				newanalognode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITABLE; 
				FillAnalogNode(ref newanalognode, ref piny);
				FillEUY(newanalognode);
				newanalognode.Address =PrimitiveModule.SetpointsBufferAddress + 12;
				newanalognode.SamplingTime = lthreshold;
				CodeBlock.FillBlockAnalogNodeXaml(newanalognode, type, this);
				hmicontainer.AddNode(newanalognode);
			}
			{
				newanalognode = new HMIAnalogNode();
				HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
				HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)CompensatorBlockSA.Compensator_SUBIDS.CODE_XP4);
				newanalognode.Export = true;
				newanalognode.Name = "Xp4";
				newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_XP");
				newanalognode.Code = plc.Code;
				newanalognode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITABLE; 
				FillAnalogNode(ref newanalognode, ref pinx);
				newanalognode.Address =PrimitiveModule.SetpointsBufferAddress + 6;
				newanalognode.SamplingTime = lthreshold;
				CodeBlock.FillBlockAnalogNodeXaml(newanalognode, type, this);
				hmicontainer.AddNode(newanalognode);
			}
			{
				newanalognode = new HMIAnalogNode();
				HMINode.HMIID_SetPLCCode(ref newanalognode.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode(ref newanalognode.HMIID, UniqueID);
				HMINode.HMIID_SetSubCode(ref newanalognode.HMIID, (int)CompensatorBlockSA.Compensator_SUBIDS.CODE_YP4);
				newanalognode.Export = true;
				newanalognode.Name = "Yp4";
				newanalognode.Remark = App.Resources.GetString("STRING_BLOCK_COMPENSATOR_YP");
				newanalognode.Code = plc.Code;
				newanalognode.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITABLE; 
				FillAnalogNode(ref newanalognode, ref piny);
				FillEUY(newanalognode);
				newanalognode.Address =PrimitiveModule.SetpointsBufferAddress + 14;
				newanalognode.SamplingTime = lthreshold;
				CodeBlock.FillBlockAnalogNodeXaml(newanalognode, type, this);
				hmicontainer.AddNode(newanalognode);
			}
			{
				hmicontainer.Remark = Remark;
				// The group shows the block Remark, or its Name when Remark is empty.
				if (hmicontainer.Remark == "") hmicontainer.SetDisplayString(hmicontainer.Name, page);
				else hmicontainer.SetDisplayString(hmicontainer.Remark, page);
				foreach(HMINode hn in hmicontainer.Nodes)
				{
					// The standard display string is measured before DisplayString is replaced
					// with the bare node name.
					string ss = hn.GetStandardDisplayString();
					hn.DisplayString = hn.Name;
					if (page)
					{
						// StartData1 is the space left in a 40-column page row (20 otherwise)
						// after the standard string. For example, a 12-character string gives 28
						// on a page, and a string longer than the width gives a negative value.
						hn.StartData1 = (40 - ss.Length);
					}
					else
					{
						hn.StartData1 = (20 - ss.Length);
					}
				}
			}

			return hmicontainer;
		}
		/// <summary>
		/// Chooses units for X. The first entry in App.EUs whose Range equals EURangeX wins and
		/// gets one decimal digit. Without a match, VPERCENTUAL gets "%" with a formula pair that
		/// divides and multiplies by the same factor, and VNUMBER gets blank formulas with zero
		/// digits. Any other unmatched range leaves the node as FillAnalogNode set it.
		/// </summary>
		private void FillEUX(HMIAnalogNode newanalognode)
		{
			EU e = null;
			foreach(EU ue in App.EUs)
			{
				// A break on the first match means that when several EUs share a range, list order
				// decides which one is used.
				if (ue.Range == EURangeX)
				{
					e = ue;
					break;
				}
			}
			if(e != null)
			{
				newanalognode.EU = e.UnitY;
				newanalognode.Formula = e.FormulaY;
				newanalognode.InvFormula = e.FormulaYInv;
				newanalognode.Digits		= 1;
				return;
			}
			if (EURangeX == EU.Ranges.VPERCENTUAL)
			{
				newanalognode.EU = "%";
				newanalognode.Formula = "Me/655.35";
				newanalognode.InvFormula = "Me*655.35";
				newanalognode.Digits		= 1;
				return;
			}
			if (EURangeX == EU.Ranges.VNUMBER)
			{
				newanalognode.EU = "";
				newanalognode.Formula = "";
				newanalognode.InvFormula = "";
				newanalognode.Digits		= 0;
				return;
			}
		}
		/// <summary>
		/// Same lookup for Y, driven by EURangeY. A catalogue entry takes priority over the
		/// percentage and plain-number fallbacks, and an unmatched other range leaves the node
		/// untouched.
		/// </summary>
		private void FillEUY(HMIAnalogNode newanalognode)
		{
			EU e = null;
			foreach(EU ue in App.EUs)
			{
				if (ue.Range == EURangeY)
				{
					e = ue;
					break;
				}
			}
			if(e != null)
			{
				newanalognode.EU = e.UnitY;
				newanalognode.Formula = e.FormulaY;
				newanalognode.InvFormula = e.FormulaYInv;
				newanalognode.Digits		= 1;
				return;
			}
			if (EURangeY == EU.Ranges.VPERCENTUAL)
			{
				newanalognode.EU = "%";
				newanalognode.Formula = "Me/655.35";
				newanalognode.InvFormula = "Me*655.35";
				newanalognode.Digits		= 1;
				return;
			}
			if (EURangeY == EU.Ranges.VNUMBER)
			{
				newanalognode.EU = "";
				newanalognode.Formula = "";
				newanalognode.InvFormula = "";
				newanalognode.Digits		= 0;
				return;
			}
		}
		#endregion
		#region CodeBlock Members
		/// <summary>
		/// Left empty: nothing from the HMI is written back into pins for this block.
		/// </summary>
		public override void FillPinsbyHMI()
		{
		}

		#endregion
	}
}
