/*
 * Models a block with an analog input X, binary inputs E and Inv, an optional Xp pin and one to
 * four binary step outputs Y1 to Y4. Its settings live as raw bytes in PrimitiveModule: a 25-byte
 * configuration buffer holds pin addresses, bit masks and flag bits, and a 6-byte default setpoint
 * buffer holds Sp, Bp and the manual and auto flags. Steps decides which Y pins are visible, and
 * that visibility then decides which outputs AnalyzePinAndFillCfgBuffer writes and which
 * GenerateHMINode exports. Pins must exist before Steps is assigned, as CreateForLibrary does, and
 * Steps must be set before the configuration buffer is filled.
 */
using System;
using System.Collections;
using System.ComponentModel;
using LorleLor;
using LorleLor.Serialization;
using RalroVio;
using RalroVio.Controls;
using SelriVo.IO;
using SelriVo.Designer;

namespace PLCSketch
{
	/*****************************************************************************************
	 * RONOFF
	 *****************************************************************************************/
	[FileVersion("CFG_V01")]
	public class ROnOffBlockC : CodeBlockc
	{
		/// <summary>
		/// The constructor sets this to EU.Ranges.TEMPERATURE_A; nothing else in this class reads
		/// or writes it.
		/// </summary>
		[BinSerializable(300)]
		public EU.Ranges EURange;

		/// <summary>
		/// These values become the sub code of each exported HMI node's HMIID, next to the PLC and
		/// block codes. Renumbering an entry changes the identifier under which that node is
		/// exported.
		/// </summary>
		public enum RONOFF_SUBIDS
		{
			CODE_X		=	1,
			CODE_Y1		=	2,
			CODE_Y2		=	3,
			CODE_Y3		=	4,
			CODE_Y4		=	5,
			CODE_XP		=	6,
			CODE_E 	 	= 	7,
			CODE_INV 	= 	8,
			CODE_EC 	= 	9,
			CODE_DIFF 	= 	10,
			CODE_Y1MAN	= 	11,
			CODE_Y2MAN	= 	12,
			CODE_Y3MAN	= 	13,
			CODE_Y4MAN	= 	14,
			CODE_ERR	= 	16,
			CODE_XWP	= 	17,
			CODE_AM		=   18,
			CODE_SETPOINTS	=	19,
			CODE_PROPERTIES	=	20
		};

		/// <summary>
		/// Configuration byte layout: 0 flags, 1-2 E address, 3 E mask, 4-5 X, 6-7 Xp, 8-9 setpoint
		/// address, 10-11 Inv address, 12 Inv mask, then address and mask triplets for Y1 (13-15),
		/// Y2 (16-18), Y3 (19-21) and Y4 (22-24), for 25 bytes in all.
		/// </summary>
		private const int CONFIG_BUFFER		=	25;
		/// <summary>
		/// Same size as the default and field setpoint buffers the constructor allocates: Sp at
		/// bytes 0-1, Bp at 2-3 and the manual and auto flags in byte 4.
		/// </summary>
		private const int SP_BUFFER			=	6;

		/// <summary>
		/// Stored in configuration bytes 8-9. The getter pads the two bytes with zeros before
		/// converting, so it reads back 0..65535. The setter keeps only the two low bytes of the
		/// int, so larger values lose their high part.
		/// </summary>
		public override int SetpointAddress {
			get {
				int pos2 = 8;
				return BitConverter.ToInt32( new byte[] {PrimitiveModule.ConfigurationBuffer[pos2],PrimitiveModule.ConfigurationBuffer[pos2+1],0,0 },0  );
			}
			set {
				byte[] setpointB;
				int pos1 = 8;
				setpointB = BitConverter.GetBytes( value);
				PrimitiveModule.ConfigurationBuffer[pos1]   = setpointB[0];
				PrimitiveModule.ConfigurationBuffer[pos1+1] = setpointB[1];
			}
		}
		//Number of steps: 1..4
		public int Steps {
			// Bits 4-6 hold Steps minus one. For example, byte 0 = 0x25 gives (0x20 >> 4) + 1 = 3.
			get {
				return ( (PrimitiveModule.ConfigurationBuffer[0] & 0x70 ) >> 4 ) + 1;
			}
			// Values outside 1..4 are ignored and change nothing: no buffer bits, pin visibility,
			// image or run time.
			set {
				if (value >=1 && value <=4) {
					// 0x8f clears only bits 4-6 and keeps bit 7 and the low nibble, which hold
					// other flags. Steps = 3 then ORs in (3-1) << 4 = 0x20.
					PrimitiveModule.ConfigurationBuffer[0] &= 0x8f;
					PrimitiveModule.ConfigurationBuffer[0] |= (byte) ((value-1) << 4);

					// Shows Y1..Y(value) and hides the rest. The hidden state is what
					// AnalyzePinAndFillCfgBuffer and GenerateHMINode later test, so an output pin
					// only becomes part of the configuration through this setter.
					if (value>=1)
						GetPin("Y1").Hide=false;
					else
						GetPin("Y1").Hide=true;
					if (value>=2)
						GetPin("Y2").Hide=false;
					else
						GetPin("Y2").Hide=true;
					if (value>=3)
						GetPin("Y3").Hide=false;
					else
						GetPin("Y3").Hide=true;
					if (value>=4)
						GetPin("Y4").Hide=false;
					else
						GetPin("Y4").Hide=true;

					// Each extra step adds 200 to TimeToRun: 750, 950, 1150 and 1350 for one to
					// four steps. The matching image is chosen at the same time.
					if (value==1)
					{
						ImageResource = "IMG_RONOFF_G1";
						TimeToRun=750;
					}
					if (value==2)
					{
						ImageResource = "IMG_RONOFF_G2";
                        TimeToRun=950;
					}
					if (value==3)
					{
						ImageResource = "IMG_RONOFF_G3";
                        TimeToRun=1150;
					}
					if (value==4)
					{
						ImageResource = "IMG_RONOFF_G4";
                        TimeToRun=1350;
					}
				}
			}
		}

		/// <summary>
		/// Flag bit 2 (0x04) of configuration byte 0. 0xfb clears just that bit. GenerateHMINode
		/// turns it into node.Info "0" when set and "1" when clear.
		/// </summary>
		public bool CentralXp {
			get {
				return ( PrimitiveModule.ConfigurationBuffer[0] & 0x04 ) == 0x04;
			}
			set {
				if (value)
					PrimitiveModule.ConfigurationBuffer[0] |= 0x04;
				else
					PrimitiveModule.ConfigurationBuffer[0] &= 0xfb;
			}
		}

		//Address for the variable E
		public int E {
			// Writes the two low bytes of BitConverter.GetBytes, which follow the machine's byte
			// order (little-endian on common platforms). The address must therefore fit in 16
			// bits, and X, Xp, Action and Y1..Y4 below follow the same rule at their own offsets.
			set {
				byte[] b;
				int pos1 = 1;
				b = BitConverter.GetBytes( value);
				PrimitiveModule.ConfigurationBuffer[pos1]   = b[0];
				PrimitiveModule.ConfigurationBuffer[pos1+1] = b[1];
			}
		}
		//Address for the Mask E
		public byte MaskE {
			set {
				// The value is a bit number, not a mask: bit 3 is stored as 0x08. The shift is
				// done in int and cast to byte, so a value of 8 or more stores 0. MaskY1..MaskY4
				// and MaskAction work the same way.
				PrimitiveModule.ConfigurationBuffer[3] =(byte)  ( 1 << value);
			}
		}

		//Address for the variable X
		public int X {
			set {
				byte[] b;
				int pos1 = 4;
				b = BitConverter.GetBytes( value);
				PrimitiveModule.ConfigurationBuffer[pos1]   = b[0];
				PrimitiveModule.ConfigurationBuffer[pos1+1] = b[1];
			}
		}

		//Address for the Variable Y1
		public int Y1 {
			set {
				byte[] b;
				int pos1 = 13;
				b = BitConverter.GetBytes( value);
				PrimitiveModule.ConfigurationBuffer[pos1]   = b[0];
				PrimitiveModule.ConfigurationBuffer[pos1+1] = b[1];
			}
		}
		//Address for the Mask Y1
		public byte MaskY1 {
			set {
				PrimitiveModule.ConfigurationBuffer[15] =(byte)  ( 1 << value);
			}
		}

		//Address for the Variable Y2
		public int Y2 {
			set {
				byte[] b;
				int pos1 = 16;
				b = BitConverter.GetBytes( value);
				PrimitiveModule.ConfigurationBuffer[pos1]   = b[0];
				PrimitiveModule.ConfigurationBuffer[pos1+1] = b[1];
			}
		}
		//Address for the Mask Y2
		public byte MaskY2 {
			set {
				PrimitiveModule.ConfigurationBuffer[18] =(byte)  ( 1 << value);
			}
		}

		//Address for the Variable Y3
		public int Y3 {
			set {
				byte[] b;
				int pos1 = 19;
				b = BitConverter.GetBytes( value);
				PrimitiveModule.ConfigurationBuffer[pos1]   = b[0];
				PrimitiveModule.ConfigurationBuffer[pos1+1] = b[1];
			}
		}
		//Address for the Mask Y3
		public byte MaskY3 {
			set {
				PrimitiveModule.ConfigurationBuffer[21] =(byte)  ( 1 << value);
			}
		}

		//Address for the Variable Y4
		public int Y4 {
			set {
				byte[] b;
				int pos1 = 22;
				b = BitConverter.GetBytes( value);
				PrimitiveModule.ConfigurationBuffer[pos1]   = b[0];
				PrimitiveModule.ConfigurationBuffer[pos1+1] = b[1];
			}
		}
		//Address for the Mask Y4
		public byte MaskY4 {
			set {
				PrimitiveModule.ConfigurationBuffer[24] =(byte)  ( 1 << value);
			}
		}

		//Address for the Cuantization
		public int Xp {
			set {
				byte[] b;
				int pos1 = 6;
				b = BitConverter.GetBytes( value);
				PrimitiveModule.ConfigurationBuffer[pos1]   = b[0];
				PrimitiveModule.ConfigurationBuffer[pos1+1] = b[1];
			}
		}

		//Address for the action
		public int Action {
			set {
				byte[] b;
				int pos1 = 10;
				b = BitConverter.GetBytes( value);
				PrimitiveModule.ConfigurationBuffer[pos1]   = b[0];
				PrimitiveModule.ConfigurationBuffer[pos1+1] = b[1];
			}
		}
		//Mask for the action
		public byte MaskAction {
			set {
				PrimitiveModule.ConfigurationBuffer[12] =(byte)  ( 1 << value);
			}
		}

		public override bool HasProperties()
		{
			return true;
		}

		/// <summary>
		/// Signed 16-bit value at bytes 0-1 of the default setpoint buffer. GenerateHMINode exports
		/// the Xp node at the start of the setpoint area and GetProperties lists Xp at address 0,
		/// both pointing at these bytes.
		/// </summary>
		public short Sp {
			get {
				int pos;
				pos =0;
				return BitConverter.ToInt16( new byte[] {PrimitiveModule.DefaultSetpointBuffer[pos],PrimitiveModule.DefaultSetpointBuffer[pos+1] },0  );
			}
			set {
				byte[] setpointB;
				int pos;
				pos = 0;
				setpointB = BitConverter.GetBytes( value);
				PrimitiveModule.DefaultSetpointBuffer[pos]    = setpointB[0];
				PrimitiveModule.DefaultSetpointBuffer[pos+1] =  setpointB[1];
			}
		}

		/// <summary>
		/// Signed 16-bit value at bytes 2-3. The HMI Diff node (SetpointsBufferAddress+2, range
		/// 0..8191) and the "D" property at address 2 point at these bytes.
		/// </summary>
		public short Bp {
			get {
				int pos;
				pos = 2;
				return BitConverter.ToInt16( new byte[] {PrimitiveModule.DefaultSetpointBuffer[pos],PrimitiveModule.DefaultSetpointBuffer[pos+1] },0  );
			}
			set {
				byte[] setpointB;
				int pos;
				pos = 2;
				setpointB = BitConverter.GetBytes( value);
				PrimitiveModule.DefaultSetpointBuffer[pos]    = setpointB[0];
				PrimitiveModule.DefaultSetpointBuffer[pos+1] =  setpointB[1];
			}
		}

		/// <summary>
		/// Y1Man to Y4Man use bits 0-3 of setpoint byte 4, and Auto uses bit 7. The Y1man..Y4man
		/// and AutoMan HMI nodes address the same byte and bits, so the two must stay in step.
		/// </summary>
		public bool Y1Man {
			get {
				return (PrimitiveModule.DefaultSetpointBuffer[4] & 0x01)==0x01;
			}
			set {
				if (value)
					PrimitiveModule.DefaultSetpointBuffer[4] |= 1;
				else
					PrimitiveModule.DefaultSetpointBuffer[4] &= 0xfe;
			}
		}

		public bool Y2Man {
			get {
				return (PrimitiveModule.DefaultSetpointBuffer[4] & 0x02)==0x02;
			}
			set {
				if (value)
					PrimitiveModule.DefaultSetpointBuffer[4] |= 2;
				else
					PrimitiveModule.DefaultSetpointBuffer[4] &= 0xfd;
			}
		}

		public bool Y3Man {
			get {
				return (PrimitiveModule.DefaultSetpointBuffer[4] & 0x04)==0x04;
			}
			set {
				if (value)
					PrimitiveModule.DefaultSetpointBuffer[4] |= 4;
				else
					PrimitiveModule.DefaultSetpointBuffer[4] &= 0xfb;
			}
		}

		public bool Y4Man {
			get {
				return (PrimitiveModule.DefaultSetpointBuffer[4] & 0x08)==0x08;
			}
			set {
				if (value)
					PrimitiveModule.DefaultSetpointBuffer[4] |= 8;
				else
					PrimitiveModule.DefaultSetpointBuffer[4] &= 0xf7;
			}
		}

		/// <summary>
		/// Bit 7 (0x80). The AutoMan HMI node shows it as "AUTO" when set and "MAN" when clear.
		/// </summary>
		public bool Auto {
			get {
				return (PrimitiveModule.DefaultSetpointBuffer[4] & 0x80)==0x80;
			}
			set {
				if (value)
					PrimitiveModule.DefaultSetpointBuffer[4] |= 0x80;
				else
					PrimitiveModule.DefaultSetpointBuffer[4] &= 0x7f;
			}
		}

		/// <summary>
		/// Takes PLCCycle() with a floor of 2 and multiplies it by Cycles + 1. With the
		/// constructor's Cycles = 49 and PLCCycle() returning 1, this gives 2 * 50 = 100.
		/// </summary>
		public int ROnOffLoopMilliseconds()
		{
			return Math.Max((int) PLCCycle(), 2 )*(Cycles+1);
		}

		/// <summary>
		/// Only sets up buffers and defaults; it adds no pins. Steps is not assigned here because
		/// its setter calls GetPin.
		/// </summary>
		public ROnOffBlockC() 
		{
			//Input Stack Counter, Cycle Counter
			PrimitiveModule.ISC = 14; 
			//Configuration Buffer
			PrimitiveModule.ConfigurationBuffer = new Byte[CONFIG_BUFFER];
			// Both setpoint buffers must be allocated before the Sp, Bp, manual and Auto setters
			// below, which write into DefaultSetpointBuffer by index.
			PrimitiveModule.DefaultSetpointBuffer = new Byte[6];
			PrimitiveModule.FieldSetpointBuffer = new Byte[6];
			EURange = EU.Ranges.TEMPERATURE_A;
			Mask = 0;
			MaskAddress = 0;
			Cycles = 49;
			QuantumTime = 0;
			StackSegment = 0;
			TimeToRun = 1350;
			Help1 = "intro_ronoff.htm";
			Help2 = "configuration_ronoff.htm";
			Help3 = "setpoints_ronoff.htm";
			// Defaults: Sp 2100, Bp 100, all outputs out of manual, Auto on. This gives setpoint
			// byte 4 the value 0x80.
			Sp = 2100;
			Bp = 100;
			Y1Man = false;
			Y2Man = false;
			Y3Man = false;
			Y4Man = false;
			Auto = true;
		}


		/// <summary>
		/// Builds one group node for the block. It adds the X node, the Y1..Y4 state nodes of
		/// visible pins, Xp only when its pin is hidden, Xwp, Diff, the manual bits of visible
		/// outputs, AutoMan, State and Inv, then fills in the display text. The group's HMIID has
		/// sub code 0, and each child uses its RONOFF_SUBIDS code.
		/// </summary>
		public override HMINodeGroup GenerateHMINode(PLC plc, bool page, HMI.ExportTypes type)
		{
			HMINodeGroup node = new HMINodeGroup(Name);
			HMINode.HMIID_SetPLCCode( ref node.HMIID, plc.UniqueID );
			HMINode.HMIID_SetBlockCode( ref node.HMIID, UniqueID );
			HMINode.HMIID_SetSubCode( ref node.HMIID, 0 );

			node.Category=HMI.Categories.RONOFF_NODE;
			node.Syncronize=true;
			int sampl;
			// Sampling time is ten loop periods with a minimum of 1000: a loop of 100 gives 1000,
			// and a loop of 250 gives 2500. Xp and Xwp use twice this value and AutoMan four
			// times.
			sampl = this.ROnOffLoopMilliseconds();
			sampl = sampl * 10;
			sampl = Math.Max(1000, sampl);
			// Ends as "0" when CentralXp is set and "1" otherwise.
			node.Info = "0";
			if(CentralXp)
				node.Info = "0";
			else
				node.Info = "1";

			//Generate the graphic part
			node.Xaml = XamlCreator.GetParametrizedXaml(XamlCreator.ObjType.ANALOGIC_BLOCK_RONOFF, Remark);

			HMIAnalogNode analogOut;
			HMIDigitalNode digitalOut;

			Pin pinExported;

			pinExported= GetPin( "X" );
			analogOut = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode( ref analogOut.HMIID, plc.UniqueID );
			HMINode.HMIID_SetBlockCode( ref analogOut.HMIID, UniqueID );
			HMINode.HMIID_SetSubCode( ref analogOut.HMIID,(int) RONOFF_SUBIDS.CODE_X );
			analogOut.Export =true;
			analogOut.Name = "X";
			analogOut.AccessRights = HMI.AccessRights.READABLE;
			analogOut.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_X" ) ;
			analogOut.SamplingTime = sampl;
			analogOut.Code = plc.Code;
			FillAnalogNode(ref analogOut, ref pinExported);
			CodeBlock.FillBlockAnalogNodeXaml(analogOut, type, this);
			node.AddNode(analogOut);
			
			// Each Y state node is exported only for a visible pin, so the number of these nodes
			// follows Steps.
			pinExported= GetPin( "Y1" );
			if (!pinExported.Hide)
			{
				digitalOut = new HMIDigitalNode();
				HMINode.HMIID_SetPLCCode( ref digitalOut.HMIID, plc.UniqueID );
				HMINode.HMIID_SetBlockCode( ref digitalOut.HMIID, UniqueID );
				HMINode.HMIID_SetSubCode( ref digitalOut.HMIID,(int) RONOFF_SUBIDS.CODE_Y1);
				digitalOut.Export = true;
				digitalOut.Name = "Y1";
				digitalOut.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_Y1" ) ;
				digitalOut.Code = plc.Code;
				digitalOut.AccessRights =HMI.AccessRights.READABLE;
				digitalOut.SamplingTime = sampl;
				FillDigitalNode(ref digitalOut, ref pinExported);
				CodeBlock.FillBlockDigitalNodeXaml(digitalOut,type,this);
				node.AddNode(digitalOut);
			}

			pinExported= GetPin( "Y2" );
			if (!pinExported.Hide)
			{
				digitalOut = new HMIDigitalNode();
				HMINode.HMIID_SetPLCCode( ref digitalOut.HMIID, plc.UniqueID );
				HMINode.HMIID_SetBlockCode( ref digitalOut.HMIID, UniqueID );
				HMINode.HMIID_SetSubCode( ref digitalOut.HMIID,(int) RONOFF_SUBIDS.CODE_Y2);
				digitalOut.Export = true;
				digitalOut.Name = "Y2";
				digitalOut.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_Y2" ) ;
				digitalOut.Code = plc.Code;
				digitalOut.AccessRights =HMI.AccessRights.READABLE;
				digitalOut.SamplingTime = sampl;
				FillDigitalNode(ref digitalOut, ref pinExported);
				CodeBlock.FillBlockDigitalNodeXaml(digitalOut,type,this);
				node.AddNode(digitalOut);
			}

			pinExported= GetPin( "Y3" );
			if (!pinExported.Hide)
			{
				digitalOut = new HMIDigitalNode();
				HMINode.HMIID_SetPLCCode( ref digitalOut.HMIID, plc.UniqueID );
				HMINode.HMIID_SetBlockCode( ref digitalOut.HMIID, UniqueID );
				HMINode.HMIID_SetSubCode( ref digitalOut.HMIID,(int) RONOFF_SUBIDS.CODE_Y3);
				digitalOut.Export = true;
				digitalOut.Name = "Y3";
				digitalOut.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_Y3" ) ;
				digitalOut.Code = plc.Code;
				digitalOut.AccessRights =HMI.AccessRights.READABLE;
				digitalOut.SamplingTime = sampl;
				FillDigitalNode(ref digitalOut, ref pinExported);
				CodeBlock.FillBlockDigitalNodeXaml(digitalOut,type,this);
				node.AddNode(digitalOut);
			}

			pinExported= GetPin( "Y4" );
			if (!pinExported.Hide)
			{
				digitalOut = new HMIDigitalNode();
				HMINode.HMIID_SetPLCCode( ref digitalOut.HMIID, plc.UniqueID );
				HMINode.HMIID_SetBlockCode( ref digitalOut.HMIID, UniqueID );
				HMINode.HMIID_SetSubCode( ref digitalOut.HMIID,(int) RONOFF_SUBIDS.CODE_Y4);
				digitalOut.Export = true;
				digitalOut.Name = "Y4";
				digitalOut.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_Y4" ) ;
				digitalOut.Code = plc.Code;
				digitalOut.AccessRights =HMI.AccessRights.READABLE;
				digitalOut.SamplingTime = sampl;
				FillDigitalNode(ref digitalOut, ref pinExported);
				CodeBlock.FillBlockDigitalNodeXaml(digitalOut,type,this);
				node.AddNode(digitalOut);
			}

			// The test is reversed on purpose compared with the Y pins. A hidden Xp pin makes
			// AnalyzePinAndFillCfgBuffer clear flag bit 1, so the value is exposed as a read-write
			// node at the start of the setpoint area, where Sp is stored.
			pinExported= GetPin( "Xp" );
			if (pinExported.Hide)
			{
				analogOut = new HMIAnalogNode();
				HMINode.HMIID_SetPLCCode( ref analogOut.HMIID, plc.UniqueID );
				HMINode.HMIID_SetBlockCode( ref analogOut.HMIID, UniqueID );
				HMINode.HMIID_SetSubCode( ref analogOut.HMIID,(int) RONOFF_SUBIDS.CODE_XP);
				analogOut.Export = true;
				analogOut.Name = "Xp";
				analogOut.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_XP" ) ;
				analogOut.Code = plc.Code;
				analogOut.AccessRights =HMI.AccessRights.READ_WRITE;
				FillAnalogNode(ref analogOut, ref pinExported);
				analogOut.Address = PrimitiveModule.SetpointsBufferAddress;
				analogOut.SamplingTime = sampl*2;
				CodeBlock.FillBlockAnalogNodeXaml(analogOut,type,this);
				node.AddNode(analogOut);
			}

			//Wp
			pinExported= GetPin( "X" ); 
			// Filled from the X pin for its type data, then Address is replaced with the working
			// buffer address. The assignment must stay after FillAnalogNode.
			analogOut = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode( ref analogOut.HMIID, plc.UniqueID );
			HMINode.HMIID_SetBlockCode( ref analogOut.HMIID, UniqueID );
			HMINode.HMIID_SetSubCode( ref analogOut.HMIID,(int) RONOFF_SUBIDS.CODE_XWP);
			analogOut.Export = true;
			analogOut.Name = "Xwp";
			analogOut.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_XWP" ) ;
			analogOut.Code = plc.Code;
			analogOut.AccessRights =HMI.AccessRights.READABLE;
			FillAnalogNode(ref analogOut, ref pinExported);
			analogOut.Address = PrimitiveModule.WorkingBufferAddress;
			analogOut.SamplingTime = sampl*2;
			CodeBlock.FillBlockAnalogNodeXaml(analogOut,type,this);
			node.AddNode(analogOut);

			// Still uses the X pin left in pinExported. Address is replaced afterwards with the Bp
			// bytes of the setpoint area.
			analogOut = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode( ref analogOut.HMIID, plc.UniqueID );
			HMINode.HMIID_SetBlockCode( ref analogOut.HMIID, UniqueID );
			HMINode.HMIID_SetSubCode( ref analogOut.HMIID,(int) RONOFF_SUBIDS.CODE_DIFF);
			analogOut.Export = true;
			analogOut.Name = "Diff";
			analogOut.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_DIFF" ) ;
			analogOut.Code = plc.Code;
			analogOut.AccessRights =HMI.AccessRights.READ_WRITE;
			FillAnalogNode(ref analogOut, ref pinExported);
			analogOut.Address = PrimitiveModule.SetpointsBufferAddress+2;
			analogOut.MinValue = 0.0;
			analogOut.MaxValue = 8191.0;
			analogOut.SamplingTime = sampl;
			CodeBlock.FillBlockAnalogNodeXaml(analogOut,type,this);
			node.AddNode(analogOut);


			// FillDigitalNode runs first and its address is then replaced with setpoint byte 4,
			// bit 0. Reversing the two steps would leave the node pointing at the Y1 output
			// instead of its manual flag. Y2man to Y4man use bits 1 to 3.
			pinExported= GetPin( "Y1" );
			if (!pinExported.Hide)
			{
				digitalOut = new HMIDigitalNode();
				HMINode.HMIID_SetPLCCode( ref digitalOut.HMIID, plc.UniqueID );
				HMINode.HMIID_SetBlockCode( ref digitalOut.HMIID, UniqueID );
				HMINode.HMIID_SetSubCode( ref digitalOut.HMIID,(int) RONOFF_SUBIDS.CODE_Y1MAN);
				digitalOut.Export = true;
				digitalOut.Name = "Y1man";
				digitalOut.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_Y1MAN" ) ;
				digitalOut.Code = plc.Code;
				FillDigitalNode(ref digitalOut, ref pinExported);
				digitalOut.Address = PrimitiveModule.SetpointsBufferAddress+4;
				digitalOut.Bit = 0;
				digitalOut.AccessRights =HMI.AccessRights.READ_WRITE;
				digitalOut.SamplingTime = sampl;
				CodeBlock.FillBlockDigitalNodeXaml(digitalOut,type,this);
				node.AddNode(digitalOut);
			}

			pinExported= GetPin( "Y2" );
			if (!pinExported.Hide)
			{
				digitalOut = new HMIDigitalNode();
				HMINode.HMIID_SetPLCCode( ref digitalOut.HMIID, plc.UniqueID );
				HMINode.HMIID_SetBlockCode( ref digitalOut.HMIID, UniqueID );
				HMINode.HMIID_SetSubCode( ref digitalOut.HMIID,(int) RONOFF_SUBIDS.CODE_Y2MAN);
				digitalOut.Export = true;
				digitalOut.Name = "Y2man";
				digitalOut.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_Y2MAN" ) ;
				digitalOut.Code = plc.Code;

				FillDigitalNode(ref digitalOut, ref pinExported);
				digitalOut.Address = PrimitiveModule.SetpointsBufferAddress+4;
				digitalOut.Bit = 1;
				digitalOut.AccessRights =HMI.AccessRights.READ_WRITE;
				digitalOut.SamplingTime = sampl;
				CodeBlock.FillBlockDigitalNodeXaml(digitalOut,type,this);
				node.AddNode(digitalOut);
			}

			pinExported= GetPin( "Y3" );
			if (!pinExported.Hide)
			{
				digitalOut = new HMIDigitalNode();
				HMINode.HMIID_SetPLCCode( ref digitalOut.HMIID, plc.UniqueID );
				HMINode.HMIID_SetBlockCode( ref digitalOut.HMIID, UniqueID );
				HMINode.HMIID_SetSubCode( ref digitalOut.HMIID,(int) RONOFF_SUBIDS.CODE_Y3MAN);
				digitalOut.Export = true;
				digitalOut.Name = "Y3man";
				digitalOut.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_Y3MAN" ) ;

				digitalOut.Code = plc.Code;
				FillDigitalNode(ref digitalOut, ref pinExported);
				digitalOut.Address = PrimitiveModule.SetpointsBufferAddress+4;
				digitalOut.Bit = 2;
				digitalOut.AccessRights =HMI.AccessRights.READ_WRITE;
				digitalOut.SamplingTime = sampl;
				CodeBlock.FillBlockDigitalNodeXaml(digitalOut,type,this);
				node.AddNode(digitalOut);
			}

			pinExported= GetPin( "Y4" );
			if (!pinExported.Hide)
			{
				digitalOut = new HMIDigitalNode();
				HMINode.HMIID_SetPLCCode( ref digitalOut.HMIID, plc.UniqueID );
				HMINode.HMIID_SetBlockCode( ref digitalOut.HMIID, UniqueID );
				HMINode.HMIID_SetSubCode( ref digitalOut.HMIID,(int) RONOFF_SUBIDS.CODE_Y4MAN);
				digitalOut.Export = true;
				digitalOut.Name = "Y4man";
				digitalOut.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_Y4MAN" ) ;

				digitalOut.Code = plc.Code;
				FillDigitalNode(ref digitalOut, ref pinExported);
				digitalOut.Address = PrimitiveModule.SetpointsBufferAddress+4;
				digitalOut.Bit = 3;
				digitalOut.AccessRights =HMI.AccessRights.READ_WRITE;
				digitalOut.SamplingTime = sampl;
				CodeBlock.FillBlockDigitalNodeXaml(digitalOut,type,this);
				node.AddNode(digitalOut);
			}

			// Not tied to a pin, so its type and texts are set directly rather than through
			// FillDigitalNode.
			digitalOut = new HMIDigitalNode();
			HMINode.HMIID_SetPLCCode( ref digitalOut.HMIID, plc.UniqueID );
			HMINode.HMIID_SetBlockCode( ref digitalOut.HMIID, UniqueID );
			HMINode.HMIID_SetSubCode( ref digitalOut.HMIID,(int) RONOFF_SUBIDS.CODE_AM);
			digitalOut.Export = true;
			digitalOut.Name = "AutoMan";
			digitalOut.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_AUTOSTATE" ) ;
			digitalOut.Code = plc.Code;
			digitalOut.AccessRights =HMI.AccessRights.READ_WRITE;
			digitalOut.Type = Pin.Types.Binary;
			digitalOut.CanonicalType = Pin.Types.BinaryGreen;
			digitalOut.ZeroText="MAN";
			digitalOut.OneText="AUTO";
			digitalOut.Address = PrimitiveModule.SetpointsBufferAddress+4;
			digitalOut.Bit = 7;
			digitalOut.SamplingTime = sampl*4;
			CodeBlock.FillBlockDigitalNodeXaml(digitalOut,type,this);
			node.AddNode(digitalOut);

			// Reads the E pin's own address and bit. After AnalyzePinAndFillCfgBuffer has run, a
			// hidden E points at the dummy true address.
			pinExported= GetPin( "E" );
			digitalOut = new HMIDigitalNode();
			HMINode.HMIID_SetPLCCode( ref digitalOut.HMIID, plc.UniqueID );
			HMINode.HMIID_SetBlockCode( ref digitalOut.HMIID, UniqueID );
			HMINode.HMIID_SetSubCode( ref digitalOut.HMIID,(int) RONOFF_SUBIDS.CODE_E );
			digitalOut.Export = true;
			digitalOut.Name = "State";
			digitalOut.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_STATE" ) ;
			digitalOut.Code = plc.Code;
			digitalOut.AccessRights =HMI.AccessRights.READABLE;
			digitalOut.Type = Pin.Types.Binary;
			digitalOut.CanonicalType = Pin.Types.BinaryGreen;
			digitalOut.ZeroText="Disable";
			digitalOut.OneText="Enable";
			digitalOut.Address = pinExported.AbsoluteAddress;
			digitalOut.Bit = pinExported.Bit;
			digitalOut.SamplingTime = sampl;
			CodeBlock.FillBlockDigitalNodeXaml(digitalOut,type,this);
			node.AddNode(digitalOut);

			// Read-only view of the Inv pin. It is the same address and bit that
			// AnalyzePinAndFillCfgBuffer writes into configuration bytes 10-12.
			pinExported= GetPin( "Inv" );
			digitalOut = new HMIDigitalNode();
			HMINode.HMIID_SetPLCCode( ref digitalOut.HMIID, plc.UniqueID );
			HMINode.HMIID_SetBlockCode( ref digitalOut.HMIID, UniqueID );
			HMINode.HMIID_SetSubCode( ref digitalOut.HMIID,(int) RONOFF_SUBIDS.CODE_INV );
			digitalOut.Export = true;
			digitalOut.Name = "Inv";
			digitalOut.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_INV" ) ;

			digitalOut.Code = plc.Code;
			digitalOut.AccessRights =HMI.AccessRights.READABLE;
			digitalOut.Type = Pin.Types.Binary;
			digitalOut.CanonicalType = Pin.Types.BinaryGreen;
			digitalOut.ZeroText="Direct";
			digitalOut.OneText="Inverse";
			digitalOut.Address = pinExported.AbsoluteAddress;
			digitalOut.Bit = pinExported.Bit;
			digitalOut.SamplingTime = sampl;
			CodeBlock.FillBlockDigitalNodeXaml(digitalOut,type,this);
			node.AddNode(digitalOut);

			// The group is labelled with Remark when it is not empty and with Name otherwise.
			node.Remark = Remark;
			if ( node.Remark == "" )
				node.SetDisplayString(node.Name,page);
			else
				node.SetDisplayString(node.Remark,page);

			// Each child's standard display string is read before DisplayString is replaced by the
			// child's name. Its length then sets where the data starts.
			foreach ( HMINode aux in node.Nodes )
			{
				string data;
				data = aux.GetStandardDisplayString();

				aux.DisplayString = aux.Name;
				// Page layout uses a width of 40 and the other layout a width of 20. A
				// 12-character display string starts at 28 or 8.
				if ( page )
					aux.StartData1 = 40 - data.Length;
				else
					aux.StartData1 = 20 - data.Length;

			}
			return node;
		}

		/// <summary>
		/// Reports a variable work buffer of length 3 and a variable backup work buffer of length
		/// 0.
		/// </summary>
		public override bool VariableWorkBuffer()
		{
			return true;
		}
		public override bool VariableBackupWorkBuffer()
		{
			return true;
		}
		public override int LenVariableWorkBuffer()
		{
			return 3;
		}
		public override int LenVariableBackupWorkBuffer()
		{
			return 0; 
		}

		/// <summary>
		/// Pins are added before Steps is assigned because the Steps setter looks up Y1..Y4.
		/// </summary>
		public static ROnOffBlockC CreateForLibrary()
		{
			ROnOffBlockC newBlock = new ROnOffBlockC ();
			newBlock.Pins = new System.Collections.ArrayList();
			newBlock.Pins.Clear();
			newBlock.Pins.Add(new Pin("X",Pin.Types.Analogic,false,1,0, Pin.PinType.Variable));
			newBlock.Pins.Add(new Pin("Xp",Pin.Types.Analogic,false,0,0, Pin.PinType.Variable));
			newBlock.Pins.Add(new Pin("E",Pin.Types.Binary,false,3,0, Pin.PinType.Variable));
			newBlock.Pins.Add(new Pin("Inv",Pin.Types.Binary,false,0,4, Pin.PinType.Variable));
			newBlock.Pins.Add(new Pin("Y1",Pin.Types.Binary,true,0,6, Pin.PinType.Variable));
			newBlock.Pins.Add(new Pin("Y2",Pin.Types.Binary,true,1,6, Pin.PinType.Variable));
			newBlock.Pins.Add(new Pin("Y3",Pin.Types.Binary,true,2,6, Pin.PinType.Variable));
			newBlock.Pins.Add(new Pin("Y4",Pin.Types.Binary,true,3,6, Pin.PinType.Variable));

			// Inv is shown with the texts "DIR" and "INV".
			Pin p = newBlock.GetPin("Inv");
			p.EU = "";
			p.ZeroText = "DIR";
			p.OneText = "INV";

			newBlock.BlockShape = Drawable.BlockShapes.ROnOff;
			newBlock.Name="ROnOff?";
			newBlock.ImageResource = "IMG_ROnOff";
			// Assigned after ImageResource, so it replaces it with IMG_RONOFF_G1, sets TimeToRun
			// to 750 and hides Y2..Y4.
			newBlock.Steps =1;

			// Xp starts hidden, so by default the value comes from the setpoint area and
			// GenerateHMINode exports it.
			newBlock.GetPin("Xp").Hide = true;
			return newBlock;
		}

		/// <summary>
		/// Lists three properties: Xp and D at setpoint addresses 0 and 2 (the Sp and Bp bytes),
		/// and a read-only Xwp at work buffer address 3.
		/// </summary>
		public override ArrayList GetProperties()
		{ 
			ArrayList alist = new ArrayList();
			Property prop;
			prop = new Property();
			prop.MemoryArea=Property.MemoryAreas.SETPOINT_AREA;
			prop.Name = "Xp";
			prop.Address=0;
			prop.Type = Pin.Types.Analogic;
			prop.Remark=App.Resources.GetString ("STRING_BLOCK_RONOFF_XP");
			alist.Add(prop);
			prop = new Property();
			prop.MemoryArea=Property.MemoryAreas.SETPOINT_AREA;
			prop.Name = "D";
			prop.Address=2;
			prop.Type = Pin.Types.Analogic;
			prop.Remark=App.Resources.GetString ("STRING_BLOCK_RONOFF_BP");
			alist.Add(prop);
			prop = new Property();
			prop.MemoryArea=Property.MemoryAreas.WORKBUFFER_AREA;
			prop.Name = "Xwp";
			prop.Address=3;
			prop.Type = Pin.Types.Analogic;
			prop.ReadOnly=true;
			prop.Remark=App.Resources.GetString ("STRING_BLOCK_RONOFF_XWP");
			alist.Add(prop);
			return alist;
		}

		/// <summary>
		/// Copies the current pin addresses and bits into the configuration buffer. Steps is read
		/// from byte 0, so it must already be set. Hidden Xp and E pins are redirected to CodeBlock
		/// dummy addresses, and the pin objects themselves are changed.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer()
		{
			X = GetPin("X").AbsoluteAddress;

			// Resets all four outputs first so that a lower Steps leaves no old addresses. Because
			// the mask setters shift, the mask bytes of unused steps end up as 0x01 with address
			// 0.
			MaskY1 = 0;
			MaskY2 = 0;
			MaskY3 = 0;
			MaskY4 = 0;
			Y1 = 0;
			Y2 = 0;
			Y3 = 0;
			Y4 = 0;
			Pin p;
			if (Steps >=1 ) { p= GetPin("Y1"); Y1 = p.AbsoluteAddress; MaskY1 = p.Bit; }
			if (Steps >=2 ) { p= GetPin("Y2"); Y2 = p.AbsoluteAddress; MaskY2 = p.Bit; }
			if (Steps >=3 ) { p= GetPin("Y3"); Y3 = p.AbsoluteAddress; MaskY3 = p.Bit; }
			if (Steps >=4 ) { p= GetPin("Y4"); Y4 = p.AbsoluteAddress; MaskY4 = p.Bit; }

			// Action and MaskAction hold the Inv pin's address and bit number.
			Action = GetPin("Inv").AbsoluteAddress;
			MaskAction =GetPin("Inv").Bit;

			// Flag bit 1 (0x02) of byte 0 is cleared when Xp is hidden and set when it is visible.
			// In the hidden case the pin's address is replaced with
			// CodeBlock.DummyShortZeroAddress before being stored.
			p= GetPin("Xp");
			if (p.Hide)
			{
				PrimitiveModule.ConfigurationBuffer[0] &= 0xfd;
				p.AbsoluteAddress = CodeBlock.DummyShortZeroAddress;
				Xp = p.AbsoluteAddress;
			}
			else
			{
				PrimitiveModule.ConfigurationBuffer[0] |= 0x02;
				Xp = p.AbsoluteAddress;
			}
			// A hidden E is given CodeBlock.DummyTrueAddress and DummyTrueBit before the address
			// and mask are written.
			p= GetPin("E");
			if (p.Hide)
			{
				p.AbsoluteAddress = CodeBlock.DummyTrueAddress;
				p.Bit = CodeBlock.DummyTrueBit;
			}
			E = p.AbsoluteAddress;
			MaskE = p.Bit;
		}	

		/// <summary>
		/// Copies the X pin's data onto Xp and onto every pin that Xp enumerates. For an enumerated
		/// pin that belongs to another block, that block's FillPinsbyHMI is called, so the data
		/// moves on through those blocks as well.
		/// </summary>
		public override void FillPinsbyHMI()
		{
			Pin pinOut = GetPin("X");
			Pin pinXp = GetPin("Xp");
			SketchBlock.FillPinByPin(pinXp,pinOut);
			foreach(Pin pinIn in pinXp)
			{
				SketchBlock.FillPinByPin(pinIn,pinOut);
				if (pinIn.Parent!=this)
					pinIn.Parent.FillPinsbyHMI();
			}
		}
	}
}
