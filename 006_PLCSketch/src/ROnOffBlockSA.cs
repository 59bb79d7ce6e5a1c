/*
 * Models a PLC sketch block with an analog input X, an optional Xp input, enable and invert inputs
 * and up to four bit outputs Y1–Y4. Its device configuration lives in two byte buffers of
 * PrimitiveModule: a 33-byte configuration buffer of mode bits, pin addresses and bit masks, and a
 * 5-byte setpoint buffer of setpoint, differential and manual/auto flags. The constructor
 * allocates those buffers and writes defaults. CreateForLibrary then adds the pins and sets the
 * step count, and AnalyzePinAndFillCfgBuffer later copies resolved pin addresses and masks into
 * the configuration buffer. GenerateHMINode and GetProperties address the same setpoint and
 * working-buffer offsets (0, 2, 4 and 3) as the typed properties, so those offsets must change
 * together.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using SelriVo.Designer;
using LorleLor;
using LorleLor.Serialization;

namespace PLCSketch
{
	/// <summary>
	/// Summary description for ROnOffBlockSA.
	/// </summary>
	[Serializable]
	[FileVersion("CFG_V01")]
	public class ROnOffBlockSA: CodeBlock
	{
		/// <summary>
		/// Sub-codes placed in each HMI node's ID beside the PLC and block codes, so every node of
		/// one block gets a distinct ID; the group itself uses sub-code 0, and the numbering skips
		/// 15.
		/// </summary>
		public enum RONOFF_SUBIDS
		{ 
			CODE_X				= 1,    
			CODE_Y1			   = 2,     
			CODE_Y2			   = 3,     
			CODE_Y3			   = 4,     
			CODE_Y4			   = 5,     
			CODE_XP    			= 6,    
			CODE_E				= 7,    
			CODE_INV			   = 8,     
			CODE_EC				= 9,    
			CODE_DIFF			 = 10,     
			CODE_Y1MAN			= 11,    
			CODE_Y2MAN			= 12,    
			CODE_Y3MAN			= 13,    
			CODE_Y4MAN			= 14,    
			CODE_ERR		      = 16, 
			CODE_XWP							= 17,
			CODE_AM							 = 18,
			CODE_SETPOINTS			= 19, 
			CODE_PROPERTIES		  = 20, 
		};

		#region Serialization properties

		/// <summary>
		/// EURange
		/// </summary>
		[BinSerializable(300)]
		public EU.Ranges EURange = EU.Ranges.TEMPERATURE_A;

		/// <summary>
		/// Configuration layout: byte 8 holds mode bits; E is at 9–11, X at 12–13, Xp at 14–15, the
		/// setpoint address at 16–17, Action at 18–20, and Y1–Y4 follow from 21, so the last Y4
		/// mask byte is index 32.
		/// </summary>
		const int CONFIG_BUFFER = 33;
		/// <summary>
		/// Setpoint layout: Sp at 0–1, Bp at 2–3, and a flag byte at 4 with manual bits 0–3 for
		/// Y1–Y4 and the Auto bit 7.
		/// </summary>
		const int SP_BUFFER		 = 5;

		/// <summary>
		/// Stored as two bytes at configuration offsets 16–17. The getter pads them with two zero
		/// bytes before ToInt32, so it returns a non-negative value of at most 65535, and the
		/// setter drops every bit above the lowest 16 (on a little-endian host, where BitConverter
		/// puts the low byte first).
		/// </summary>
		public override int SetpointAddress
		{

			get
			{
				int Inx = 16;
				return BitConverter.ToInt32((new byte[4] {PrimitiveModule.ConfigurationBuffer[Inx],
																				PrimitiveModule.ConfigurationBuffer[Inx + 1],
																				0,
																				0}),
																	 0);
			}
			set
			{
				int Inx = 16; 
				byte[] b = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[Inx] 		= b[0];

				PrimitiveModule.ConfigurationBuffer[Inx + 1]	= b[1];
			}

		}
		/// <summary>
		/// Number of active output steps, stored minus one in bits 4–6 of configuration byte 8. The
		/// getter can decode 1–8 from those three bits, but the setter accepts only 1–4 and ignores
		/// any other value, leaving buffer, pins and image unchanged.
		/// </summary>
		public int Steps
		{
			get
			{
				return ((PrimitiveModule.ConfigurationBuffer[8] & 0x70) >> 4) + 1;
			}
			set
			{
				if(value >= 1 && value <= 4)
				{
					// Clears bits 4–6 before OR-ing in the new count. For example, 3 stores
					// (3−1)<<4 = 0x20, so byte 8 becomes (old & 0x8F) | 0x20 and other mode bits
					// such as bit 2 are kept.
					PrimitiveModule.ConfigurationBuffer[8] &= 0x8F;
					PrimitiveModule.ConfigurationBuffer[8] |= (byte)((value - 1) << 4);

					// Shows Y1 through Y<value> and hides the rest, so GenerateHMINode exports
					// only the visible steps. GetPin must find all four Y pins here, so the pins
					// have to exist before this setter runs.
					if(value >= 1)
						GetPin("Y1").Hide = false;
					else
						GetPin("Y1").Hide = true;
					if(value >= 2)
						GetPin("Y2").Hide = false;
					else
						GetPin("Y2").Hide = true;
					if(value >= 3)
						GetPin("Y3").Hide = false;
					else
						GetPin("Y3").Hide = true;
					if(value >= 4)
						GetPin("Y4").Hide = false;
					else
						GetPin("Y4").Hide = true;

					// Each step count picks its own image and TimeToRun, rising by 200 from 750
					// for one step to 1350 for four.
					if(value == 1)
					{
						ImageResource = "IMG_RONOFF_G1";
						TimeToRun		  = 750;
					}
					if(value == 2)
					{
						ImageResource = "IMG_RONOFF_G2";
						TimeToRun	  = 950;
					}
					if(value == 3)
					{
						ImageResource = "IMG_RONOFF_G3";
						TimeToRun = 1150;
					}
					if(value == 4)
					{
						ImageResource = "IMG_RONOFF_G4";
						TimeToRun		= 1350;
					}
				}
			}
		}
		/// <summary>
		/// Bit 2 (0x04) of configuration byte 8; GenerateHMINode reports it through the group's
		/// Info string, "0" when set and "1" when clear. AnalyzePinAndFillCfgBuffer writes bit 1
		/// (0x02) of the same byte from the Xp pin's visibility, and this property does not read
		/// that bit.
		/// </summary>
		public bool CentralXp
		{
			get
			{
				return (PrimitiveModule.ConfigurationBuffer[8] & 0x04) == 0x04;
			}
			set
			{
				if (value)
					PrimitiveModule.ConfigurationBuffer[8] |= 0x04;
				else
					PrimitiveModule.ConfigurationBuffer[8] &= 0xFB;
			}
		}
		/// <summary>
		/// Write-only: stores the first two BitConverter bytes of the enable input's address at
		/// configuration offsets 9–10; its bit mask goes to offset 11 through MaskE.
		/// </summary>
		public int E
		{
			set
			{
				int Inx  = 9;				
				byte[] b = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[Inx] 	  = b[0];
				PrimitiveModule.ConfigurationBuffer[Inx + 1] = b[1];
			}
		}
		/// <summary>
		/// Turns a bit number into a one-hot mask, e.g. bit 3 gives 0x08. Bit numbers of 8 and up
		/// shift past the byte, and the cast then leaves 0.
		/// </summary>
		public byte MaskE
		{ 
			set 
			{
				PrimitiveModule.ConfigurationBuffer[11] = (byte) (1 << value);
			}

		}
		/// <summary>
		/// Address of the analog input X at offsets 12–13, encoded the same way as E.
		/// </summary>
		public int X
		{
			set
			{
				int Inx = 12;
				byte[] b = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[Inx] = b[0];
				PrimitiveModule.ConfigurationBuffer[Inx+1] = b[1];
			}
		}
		/// <summary>
		/// Each output step has an address pair followed by its mask byte: Y1 at 21–23, Y2 at
		/// 24–26, Y3 at 27–29 and Y4 at 30–32, so step n starts at 21 + 3·(n−1).
		/// </summary>
		public int Y1
		{
			set
			{
				int Inx = 21;
				byte[] b = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[Inx]   = b[0];
				PrimitiveModule.ConfigurationBuffer[Inx+1] = b[1];
			}
		}
		/// <summary>
		/// Same one-hot encoding as MaskE, so writing bit 0 stores 0x01, not 0.
		/// </summary>
		public byte MaskY1
		{ 
			set 
			{
				PrimitiveModule.ConfigurationBuffer[23] = (byte) (1 << value);
			}
		}
		public int Y2
		{
			set
			{
				int Inx = 24;
				byte[] b = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[Inx] = b[0];
				PrimitiveModule.ConfigurationBuffer[Inx+1] = b[1];
			}
		}
		public byte MaskY2
		{ 
			set 
			{
				PrimitiveModule.ConfigurationBuffer[26] = (byte) (1 << value);
			}
		}
		public int Y3
		{
			set
			{
				int Inx = 27;
				byte[] b = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[Inx] = b[0];
				PrimitiveModule.ConfigurationBuffer[Inx+1] = b[1];
			}
		}
		public byte MaskY3
		{ 
			set 
			{
				PrimitiveModule.ConfigurationBuffer[29] = (byte) (1 << value);
			}
		}
		public int Y4
		{
			set
			{
				int Inx = 30;
				byte[] b = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[Inx] = b[0];
				PrimitiveModule.ConfigurationBuffer[Inx+1] = b[1];
			}
		}
		public byte MaskY4
		{ 
			set 
			{
				PrimitiveModule.ConfigurationBuffer[32] = (byte) (1 << value);
			}
		}
		/// <summary>
		/// Address of the Xp input at offsets 14–15; AnalyzePinAndFillCfgBuffer points it at the
		/// dummy zero address when the Xp pin is hidden.
		/// </summary>
		public int Xp
		{
			set
			{
				int Inx = 14;
				byte[] b = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[Inx] = b[0];
				PrimitiveModule.ConfigurationBuffer[Inx+1] = b[1];
			}
		}

		/// <summary>
		/// Address of the Inv pin at offsets 18–19, with its mask at 20 via MaskAction; unlike the
		/// Y slots, these are filled on every configuration pass.
		/// </summary>
		public int Action
		{
			set
			{
				int Inx = 18;
				byte[] b = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[Inx] = b[0];
				PrimitiveModule.ConfigurationBuffer[Inx+1] = b[1];
			}
		}
		public byte MaskAction
		{ 
			set 
			{
				PrimitiveModule.ConfigurationBuffer[20] = (byte) (1 << value);
			}
		}
	
		
		/// <summary>
		/// Reports that the block has properties; GetProperties returns three of them.
		/// </summary>
		public override Boolean HasProperties()
		{
			return true;
		}
	
		/// <summary>
		/// Property  Setpoint
		/// </summary>
		public short Sp
		{
			// Setpoint as a 16-bit value at setpoint-buffer offsets 0–1. This is the offset
			// GetProperties names "Xp" and the writable HMI Xp node addresses; the constructor's
			// default of 2100 lands here.
			get
			{
				int Inx = 0;
				return BitConverter.ToInt16((new byte[2] {PrimitiveModule.DefaultSetpointBuffer[Inx],
																			PrimitiveModule.DefaultSetpointBuffer[Inx + 1]}),0);
			}
			set
			{
				int Inx = 0; 
				byte[] b = BitConverter.GetBytes(value);
				PrimitiveModule.DefaultSetpointBuffer[Inx] 		= b[0];
				PrimitiveModule.DefaultSetpointBuffer[Inx + 1]	= b[1];
			}
		}
		/// <summary>
		/// Property Differential
		/// </summary>
		public short Bp
		{
			// Differential at offsets 2–3. The HMI exposes it as the writable "Diff" node limited
			// to 0–8191, and GetProperties lists it as "D"; the constructor default is 100.
			get
			{
				int Inx = 2;
				return BitConverter.ToInt16((new byte[2] {PrimitiveModule.DefaultSetpointBuffer[Inx],
																			PrimitiveModule.DefaultSetpointBuffer[Inx + 1]}),0);
			}
			set
			{
				int Inx = 2; 
				byte[] b = BitConverter.GetBytes(value);
				PrimitiveModule.DefaultSetpointBuffer[Inx] 		= b[0];
				PrimitiveModule.DefaultSetpointBuffer[Inx + 1]	= b[1];
			}
		}
		/// <summary>
		/// Manual flags for Y1–Y4 are bits 0–3 of setpoint byte 4. Each setter sets its bit with OR
		/// and clears it with the inverted mask, so the other flags, including Auto in bit 7, are
		/// kept. The HMI "Ynman" nodes address the same byte and bits.
		/// </summary>
		public Boolean Y1Man
		{ 
			get 
			{
				return ((PrimitiveModule.DefaultSetpointBuffer[4] & 0x01) == 0x01);
			}
			set 
			{
				if (value)
					PrimitiveModule.DefaultSetpointBuffer[4] |= 0x01;
				else
					PrimitiveModule.DefaultSetpointBuffer[4] &= 0xFE;
			}
		}
		public Boolean Y2Man
		{ 
			get 
			{
				return ((PrimitiveModule.DefaultSetpointBuffer[4] & 0x02) == 0x02);
			}
			set 
			{
				if (value)
					PrimitiveModule.DefaultSetpointBuffer[4] |= 0x02;
				else
					PrimitiveModule.DefaultSetpointBuffer[4] &= 0xFD;
			}
		}
		public Boolean Y3Man
		{ 
			get 
			{
				return ((PrimitiveModule.DefaultSetpointBuffer[4] & 0x04) == 0x04);
			}
			set 
			{
				if (value)
					PrimitiveModule.DefaultSetpointBuffer[4] |= 0x04;
				else
					PrimitiveModule.DefaultSetpointBuffer[4] &= 0xFB;
			}
		}
		public Boolean Y4Man
		{ 
			get 
			{
				return ((PrimitiveModule.DefaultSetpointBuffer[4] & 0x08) == 0x08);
			}
			set 
			{
				if (value)
					PrimitiveModule.DefaultSetpointBuffer[4] |= 0x08;
				else
					PrimitiveModule.DefaultSetpointBuffer[4] &= 0xF7;
			}
		}
		
		/// <summary>
		/// Bit 7 of setpoint byte 4, shown on the HMI as AUTO when 1 and MAN when 0.
		/// </summary>
		public Boolean Auto
		{ 
			get 
			{
				return ((PrimitiveModule.DefaultSetpointBuffer[4] & 0x80) == 0x80);
			}
			set 
			{
				if (value)
					PrimitiveModule.DefaultSetpointBuffer[4] |= 0x80;
				else
					PrimitiveModule.DefaultSetpointBuffer[4] &= 0x7F;
			}
		}
		#endregion
		
		#region Misc methods

		/// <summary>
		/// Multiplies the PLC cycle, floored at 2, by Cycles + 1. With the constructor's Cycles of
		/// 49 and a PLC cycle of 10, the result is 10 × 50 = 500; any cycle below 2 gives 2 × 50 =
		/// 100.
		/// </summary>
		public int ROnOffLoopMilliseconds()
		{
			return Math.Max((int) this.PLCCycle(), 2) * (Cycles + 1);
		}

		/// <summary>
		/// ROnOffBlockSA
		/// </summary>
		public ROnOffBlockSA()
		{
			PrimitiveModule.ISC = (int) IOPrimitiveModule.ISR_CODES.ROnOff;

			// The buffers must be allocated before the defaults below, since the Sp, Bp and flag
			// setters index straight into DefaultSetpointBuffer. FieldSetpointBuffer gets the same
			// size but no values here.
			PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
			PrimitiveModule.DefaultSetpointBuffer = new byte[SP_BUFFER];
			PrimitiveModule.FieldSetpointBuffer = new byte[SP_BUFFER];
			EURange = EU.Ranges.TEMPERATURE_A;

			Mask					= 0;
			MaskAddress				= 0;
			Cycles				= 49;
			QuantumTime			= 0;
			StackSegment		= 0;
			// Starts with the four-step TimeToRun; CreateForLibrary then sets Steps to 1, which
			// lowers it to 750.
			TimeToRun			= 1350;

			Help1 = "intro_ronoff.htm";
			Help2 = "configuration_ronoff.htm";
			Help3 = "setpoints_ronoff.htm";			
			
			//Defaults

			Sp					=	2100;
			Bp					=	100;
			// The manual flags are cleared before Auto is set, and each setter touches only its
			// own bit, so the flag byte ends as 0x80.
			Y1Man				=	false;
			Y2Man				=	false;
			Y3Man				=	false;
			Y4Man				=	false;
			Auto				=	true;
		}
		#endregion
		#region HMI methods

		/// <summary>
		/// GenerateHMINode
		/// </summary>
		/// <param name="plc">plc</param>
		/// <param name="page">page</param>
		/// <param name="type"></param>
		/// <returns>HMINodeGroup</returns>
		public override HMINodeGroup GenerateHMINode(PLC plc, Boolean page, HMI.ExportTypes type)
		{
			// Builds one HMI group for the block and appends nodes in a fixed order: X, the
			// visible Y outputs, Xp only when its pin is hidden, Xwp, Diff, manual flags for the
			// visible outputs, AutoMan, State and Inv. Each node ID combines the PLC's UniqueID,
			// this block's UniqueID and a RONOFF_SUBIDS sub-code.
			HMINodeGroup		n = new HMINodeGroup(Name);
			HMIAnalogNode		an;
			HMIDigitalNode		dn;

			#region ------------------ Init HMINodeGroup ------------------
			HMINode.HMIID_SetPLCCode(ref n.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode(ref n.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode(ref n.HMIID, 0);

			n.Category		  = HMI.Categories.RONOFF_NODE;
			n.Syncronize	  = true;

			// The sampling base is ten loop periods with a floor of one second. For example, a 500
			// ms loop gives 5000 ms, and a 100 ms loop gives 1000 ms, which already meets the
			// floor. Several nodes below sample at two or four times this base.
			Int32 sampleMilliseconds = ROnOffLoopMilliseconds() * 10;
			sampleMilliseconds = Math.Max(1000, sampleMilliseconds);

			n.Info = "0";
			// Info carries the CentralXp flag to the HMI: "0" when configuration bit 2 is set, "1"
			// otherwise.
			if (this.CentralXp)
				n.Info = "0";		// central version
			else
				n.Info = "1";		// remote version
			#endregion

			n.Xaml = XamlCreator.GetParametrizedXaml(XamlCreator.ObjType.RONOFF, this.Remark);
		
			#region ------------------ Hmi X ------------------
			// X is read-only and takes its formatting from the X pin through FillAnalogNode before
			// the XAML step runs.
			RalroVio.Controls.Pin pin = GetPin("X");
			
			an = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode   (ref an.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode (ref an.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode   (ref an.HMIID, (int) RONOFF_SUBIDS.CODE_X);

			an.Export = true;
			an.Name = "X";	
			an.AccessRights = HMI.AccessRights.READABLE;
			an.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_X");
			an.SamplingTime = sampleMilliseconds;  
			an.Code = plc.Code;
			FillAnalogNode(ref an, ref pin);

			CodeBlock.FillBlockAnalogNodeXaml(an, type, this);

			n.AddNode(an);
			#endregion
			#region ------------------ Hmi Y1 ------------------
			pin = GetPin("Y1");
          
			// Outputs hidden by the Steps setter get no node, so a one-step block exports only Y1
			// here.
			if(!pin.Hide)
			{
				dn = new HMIDigitalNode();
				HMINode.HMIID_SetPLCCode   (ref dn.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode (ref dn.HMIID, this.UniqueID);
				HMINode.HMIID_SetSubCode   (ref dn.HMIID, (int) RONOFF_SUBIDS.CODE_Y1);

				dn.Export = true;
				dn.Name = "Y1";	
				dn.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_Y1");
				dn.Code = plc.Code;
				dn.AccessRights = HMI.AccessRights.READABLE;
				dn.SamplingTime = sampleMilliseconds;
				FillDigitalNode(ref dn, ref pin);

				CodeBlock.FillBlockDigitalNodeXaml(dn, type, this);
				n.AddNode(dn);
			}
			#endregion
			#region ------------------ Hmi Y2 ------------------
			pin = GetPin("Y2");

			if(!pin.Hide)
			{
				dn = new HMIDigitalNode();
				HMINode.HMIID_SetPLCCode   (ref dn.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode (ref dn.HMIID, this.UniqueID);
				HMINode.HMIID_SetSubCode   (ref dn.HMIID, (int) RONOFF_SUBIDS.CODE_Y2);

				dn.Export = true;
				dn.Name = "Y2";	
				dn.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_Y2");
				dn.Code = plc.Code;
				dn.AccessRights = HMI.AccessRights.READABLE;
				dn.SamplingTime = sampleMilliseconds;
				FillDigitalNode(ref dn, ref pin);

				CodeBlock.FillBlockDigitalNodeXaml(dn, type, this);
				n.AddNode(dn);
			}
			#endregion
			#region ------------------ Hmi Y3 ------------------
			pin = GetPin("Y3");

			if(!pin.Hide)
			{
				dn = new HMIDigitalNode();
				HMINode.HMIID_SetPLCCode   (ref dn.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode (ref dn.HMIID, this.UniqueID);
				HMINode.HMIID_SetSubCode   (ref dn.HMIID, (int) RONOFF_SUBIDS.CODE_Y3);

				dn.Export = true;
				dn.Name = "Y3";	
				dn.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_Y3");
				dn.Code = plc.Code;
				dn.AccessRights = HMI.AccessRights.READABLE;
				dn.SamplingTime = sampleMilliseconds;
				FillDigitalNode(ref dn, ref pin);

				CodeBlock.FillBlockDigitalNodeXaml(dn, type, this);
				n.AddNode(dn);
			}
			#endregion
			#region ------------------ Hmi Y4 ------------------
			pin = GetPin("Y4");

			if(!pin.Hide)
			{
				dn = new HMIDigitalNode();
				HMINode.HMIID_SetPLCCode   (ref dn.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode (ref dn.HMIID, this.UniqueID);
				HMINode.HMIID_SetSubCode   (ref dn.HMIID, (int) RONOFF_SUBIDS.CODE_Y4);

				dn.Export = true;
				dn.Name = "Y4";	
				dn.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_Y4");
				dn.Code = plc.Code;
				dn.AccessRights = HMI.AccessRights.READABLE;
				dn.SamplingTime = sampleMilliseconds;
				FillDigitalNode(ref dn, ref pin);

				CodeBlock.FillBlockDigitalNodeXaml(dn, type, this);
				n.AddNode(dn);
			}

			#endregion
			#region ------------------ Hmi Xp ------------------
			pin = GetPin("Xp");

			// Only a hidden Xp pin yields a node. That node is writable and addressed at setpoint
			// offset 0, the Sp value, and samples at twice the base rate. Address and SamplingTime
			// are assigned after FillAnalogNode, so these values replace any that the call copied
			// from the pin.
			if(pin.Hide)
			{
				an = new HMIAnalogNode();
				HMINode.HMIID_SetPLCCode   (ref an.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode (ref an.HMIID, this.UniqueID);
				HMINode.HMIID_SetSubCode   (ref an.HMIID, (int) RONOFF_SUBIDS.CODE_XP);

				an.Export = true;
				an.Name = "Xp";
				an.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_XP");
				an.Code = plc.Code;
				an.AccessRights    = HMI.AccessRights.READABLE | HMI.AccessRights.WRITABLE;
				FillAnalogNode(ref an, ref pin);

				an.Address         = this.PrimitiveModule.SetpointsBufferAddress; 	// SP absolute address
				an.SamplingTime    = sampleMilliseconds * 2; 

				CodeBlock.FillBlockAnalogNodeXaml(an, type, this);
				n.AddNode(an);
			}
			#endregion
			#region ------------------ Hmi Xwp ------------------
			// Xwp uses the X pin only for its analog formatting. Its address is working-buffer
			// offset 3, the same offset GetProperties lists as read-only Xwp.
			pin = GetPin("X");

			an = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode   (ref an.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode (ref an.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode   (ref an.HMIID, (int) RONOFF_SUBIDS.CODE_XWP);

			an.Export = true;
			an.Name = "Xwp";	
			an.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_XWP");
			an.Code = plc.Code;
			an.AccessRights    = HMI.AccessRights.READABLE;
			FillAnalogNode(ref an, ref pin);
      
			an.Address = this.PrimitiveModule.WorkingBufferAddress + 3;		// XP absolute address
			an.SamplingTime	= sampleMilliseconds * 2 ; 

			CodeBlock.FillBlockAnalogNodeXaml(an, type, this);
			n.AddNode(an);
			#endregion		
			#region ------------------ Hmi Diff ------------------
			// No GetPin call precedes this node, so FillAnalogNode still receives the X pin from
			// the Xwp section. The address, the 0–8191 range and the sampling time are assigned
			// after that call.
			an = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode   (ref an.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode (ref an.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode   (ref an.HMIID, (int) RONOFF_SUBIDS.CODE_DIFF);

			an.Export = true;
			an.Name = "Diff";	
			an.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_DIFF");
			an.Code = plc.Code;
			an.AccessRights    = HMI.AccessRights.READABLE | HMI.AccessRights.WRITABLE;
			FillAnalogNode(ref an, ref pin);

			an.Address =  this.PrimitiveModule.SetpointsBufferAddress + 2;
			an.MinValue = 0;
			an.MaxValue = 8191;
			an.SamplingTime	= sampleMilliseconds ; 

			CodeBlock.FillBlockAnalogNodeXaml(an, type, this);
			n.AddNode(an);
			#endregion
			#region ------------------ Hmi Y1MAN/Y2MAN/Y3MAN/Y4MAN ------------------
			// The manual-flag nodes all address setpoint byte 4 with bits 0–3 for Y1–Y4, matching
			// Y1Man–Y4Man. As with the outputs, hidden steps get no manual node.
			pin = GetPin("Y1");

			if(!pin.Hide)
			{
				dn = new HMIDigitalNode();
				HMINode.HMIID_SetPLCCode   (ref dn.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode (ref dn.HMIID, this.UniqueID);
				HMINode.HMIID_SetSubCode   (ref dn.HMIID, (int) RONOFF_SUBIDS.CODE_Y1MAN);

				dn.Export = true;
				dn.Name = "Y1man";	
				dn.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_Y1MAN");
				dn.Code = plc.Code;
				FillDigitalNode(ref dn, ref pin);

				dn.Address				= PrimitiveModule.SetpointsBufferAddress+4;
				dn.Bit					= 0;
				dn.AccessRights			= HMI.AccessRights.READABLE | HMI.AccessRights.WRITABLE;
				dn.SamplingTime			= sampleMilliseconds ;

				CodeBlock.FillBlockDigitalNodeXaml(dn, type, this);

				n.AddNode(dn);
			}

			pin = GetPin("Y2");
			
			if(!pin.Hide)
			{
				dn = new HMIDigitalNode();
				HMINode.HMIID_SetPLCCode   (ref dn.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode (ref dn.HMIID, this.UniqueID);
				HMINode.HMIID_SetSubCode   (ref dn.HMIID, (int) RONOFF_SUBIDS.CODE_Y2MAN);

				dn.Export = true;
				dn.Name = "Y2man";	
				dn.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_Y2MAN");
				dn.Code = plc.Code;
				FillDigitalNode(ref dn, ref pin);

				dn.Address				= PrimitiveModule.SetpointsBufferAddress+4;
				dn.Bit					= 1;
				dn.AccessRights			= HMI.AccessRights.READABLE | HMI.AccessRights.WRITABLE;
				dn.SamplingTime			= sampleMilliseconds ;

				CodeBlock.FillBlockDigitalNodeXaml(dn, type, this);

				n.AddNode(dn);
			}
	
			pin = GetPin("Y3");
			
			if(!pin.Hide)
			{
				dn = new HMIDigitalNode();
				HMINode.HMIID_SetPLCCode   (ref dn.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode (ref dn.HMIID, this.UniqueID);
				HMINode.HMIID_SetSubCode   (ref dn.HMIID, (int) RONOFF_SUBIDS.CODE_Y3MAN);

				dn.Export = true;
				dn.Name = "Y3man";	
				dn.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_Y3MAN");
				dn.Code = plc.Code;
				FillDigitalNode(ref dn, ref pin);

				dn.Address				= PrimitiveModule.SetpointsBufferAddress+4;
				dn.Bit					= 2;
				dn.AccessRights			= HMI.AccessRights.READABLE | HMI.AccessRights.WRITABLE;
				dn.SamplingTime			= sampleMilliseconds ;

				CodeBlock.FillBlockDigitalNodeXaml(dn, type, this);

				n.AddNode(dn);
			}
	
			pin = GetPin("Y4");
			
			if(!pin.Hide)
			{
				dn = new HMIDigitalNode();
				HMINode.HMIID_SetPLCCode   (ref dn.HMIID, plc.UniqueID);
				HMINode.HMIID_SetBlockCode (ref dn.HMIID, this.UniqueID);
				HMINode.HMIID_SetSubCode   (ref dn.HMIID, (int) RONOFF_SUBIDS.CODE_Y4MAN);

				dn.Export = true;
				dn.Name = "Y4man";	
				dn.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_Y4MAN");
				dn.Code = plc.Code;
				FillDigitalNode(ref dn, ref pin);

				dn.Address				= PrimitiveModule.SetpointsBufferAddress+4;
				dn.Bit					= 3;
				dn.AccessRights			= HMI.AccessRights.READABLE | HMI.AccessRights.WRITABLE;
				dn.SamplingTime			= sampleMilliseconds ;

				CodeBlock.FillBlockDigitalNodeXaml(dn, type, this);

				n.AddNode(dn);
			}
			#endregion

			#region ------------------ Hmi AutoMan State ------------------
			// Not tied to a pin: it is bit 7 of setpoint byte 4, the Auto property, shown as text
			// and sampled at four times the base rate.
			dn = new HMIDigitalNode();
			HMINode.HMIID_SetPLCCode   (ref dn.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode (ref dn.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode   (ref dn.HMIID, (int) RONOFF_SUBIDS.CODE_AM);

			dn.Export = true;
			dn.Name = "AutoMan";	
			dn.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_AUTOSTATE");
			dn.Code = plc.Code;
			dn.AccessRights		= HMI.AccessRights.READABLE | HMI.AccessRights.WRITABLE;
			dn.Type				= RalroVio.Controls.Pin.Types.BIT;
			dn.CanonicalType	= RalroVio.Controls.Pin.Types.STRING;
			dn.ZeroText			= "MAN";
			dn.OneText			= "AUTO";       

			dn.Address			= PrimitiveModule.SetpointsBufferAddress+4;
			dn.Bit				= 7;
			dn.SamplingTime		= sampleMilliseconds * 4;

			CodeBlock.FillBlockDigitalNodeXaml(dn, type, this);

			n.AddNode(dn);
			#endregion
			#region ------------------ Hmi Enable State ------------------
			// Reads the E pin's own address and bit. After AnalyzePinAndFillCfgBuffer has run on a
			// hidden E, these are the dummy-true address and bit.
			pin = GetPin("E");

			dn = new HMIDigitalNode();
			HMINode.HMIID_SetPLCCode   (ref dn.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode (ref dn.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode   (ref dn.HMIID, (int) RONOFF_SUBIDS.CODE_E);

			dn.Export = true;
			dn.Name = "State";	
			dn.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_STATE");
			dn.Code = plc.Code;
			dn.AccessRights		= HMI.AccessRights.READABLE;
			dn.Type				= RalroVio.Controls.Pin.Types.BIT;
			dn.CanonicalType	= RalroVio.Controls.Pin.Types.STRING;
			dn.ZeroText			= "Disable";
			dn.OneText			= "Enable";       

			dn.Address          = pin.AbsoluteAddress;
			dn.Bit              = pin.Bit;
			dn.SamplingTime		= sampleMilliseconds;

			CodeBlock.FillBlockDigitalNodeXaml(dn, type, this);

			n.AddNode(dn);
			#endregion
			#region ------------------ Hmi Invert State ------------------
			// Shows the Inv pin's bit as Direct or Inverse, read from whatever address the pin
			// holds at export time.
			pin = GetPin("Inv");

			dn = new HMIDigitalNode();
			HMINode.HMIID_SetPLCCode   (ref dn.HMIID, plc.UniqueID);
			HMINode.HMIID_SetBlockCode (ref dn.HMIID, this.UniqueID);
			HMINode.HMIID_SetSubCode   (ref dn.HMIID, (int) RONOFF_SUBIDS.CODE_INV);

			dn.Export = true;
			dn.Name = "Inv";	
			dn.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_INV");
			dn.Code = plc.Code;
			dn.AccessRights		= HMI.AccessRights.READABLE;

			dn.Type				= RalroVio.Controls.Pin.Types.BIT;
			dn.CanonicalType	= RalroVio.Controls.Pin.Types.STRING;
			dn.ZeroText			= "Direct";
			dn.OneText			= "Inverse";    

			dn.Address          = pin.AbsoluteAddress;
			dn.Bit              = pin.Bit;
			dn.SamplingTime		= sampleMilliseconds;

			CodeBlock.FillBlockDigitalNodeXaml(dn, type, this);

			n.AddNode(dn);
			#endregion

			n.Remark = Remark;
			if(n.Remark == "") //Si el parray no tiene remark, le asigna el nombre del nodo!!!
				n.SetDisplayString(n.Name, page);
			else
				n.SetDisplayString(n.Remark, page);
			//Fin de la construccion del grupo

			//Coloca los StartData
			foreach(HMINode node in n.Nodes)
			{
				// The standard display string is read before DisplayString is reset to the bare
				// name, and its length sets the start column: 40 minus the length on a page, 20
				// minus it otherwise. A 6-character string therefore starts at 34 or 14.
				string s = node.GetStandardDisplayString();
				node.DisplayString = node.Name;
				if(page)                                      
					node.StartData1 = 40 - s.Length;     
				else									      
					node.StartData1 = 20 - s.Length;
			}

			return n;
		}

		/// <summary>
		/// Builds the library template: constructor defaults, a fresh pin list with X, Xp, E, Inv
		/// and Y1–Y4, then one step and a hidden Xp. The pins must be added before Steps is set,
		/// because the Steps setter looks up Y1–Y4 with GetPin.
		/// </summary>
		public static ROnOffBlockSA CreateForLibrary()
		{
			ROnOffBlockSA l;

			l = new ROnOffBlockSA();

			l.Pins = new System.Collections.ArrayList();
			l.Pins.Clear();

			l.Pins.Add  (new RalroVio.Controls.Pin("X" , RalroVio.Controls.Pin.Types.ANALOG, false,1,0,default(RalroVio.Controls.Pin.PinType)));
			l.Pins.Add  (new RalroVio.Controls.Pin("Xp" , RalroVio.Controls.Pin.Types.ANALOG, false,0,0,default(RalroVio.Controls.Pin.PinType)));

			l.Pins.Add  (new RalroVio.Controls.Pin("E" , RalroVio.Controls.Pin.Types.BIT, false,3,0,default(RalroVio.Controls.Pin.PinType)));
			l.Pins.Add  (new RalroVio.Controls.Pin("Inv", RalroVio.Controls.Pin.Types.BIT  , false ,0,4,default(RalroVio.Controls.Pin.PinType)));
			l.Pins.Add  (new RalroVio.Controls.Pin("Y1", RalroVio.Controls.Pin.Types.BIT  , true,0,6,default(RalroVio.Controls.Pin.PinType)));
			l.Pins.Add  (new RalroVio.Controls.Pin("Y2", RalroVio.Controls.Pin.Types.BIT  , true,1,6,default(RalroVio.Controls.Pin.PinType)));
			l.Pins.Add  (new RalroVio.Controls.Pin("Y3", RalroVio.Controls.Pin.Types.BIT  , true,2,6,default(RalroVio.Controls.Pin.PinType)));
			l.Pins.Add  (new RalroVio.Controls.Pin("Y4", RalroVio.Controls.Pin.Types.BIT  , true,3,6,default(RalroVio.Controls.Pin.PinType)));

			// Inv gets no unit and the abbreviated labels DIR and INV.
			RalroVio.Controls.Pin o = l.GetPin("Inv");
			o.EU      = "";
			o.ZeroText = "DIR";  
			o.OneText  = "INV";

			l.BlockShape = RalroVio.Controls.Drawable.BlockShapes.ROnOff;
			l.Name = "ROnOff?";
			l.ImageResource = "IMG_ROnOff";
			// Setting Steps to 1 hides Y2–Y4 and replaces the IMG_ROnOff image assigned just above
			// with IMG_RONOFF_G1, together with a TimeToRun of 750.
			l.Steps = 1;
			// With Xp hidden, GenerateHMINode exports a writable Xp setpoint node and
			// AnalyzePinAndFillCfgBuffer routes Xp to the dummy zero address.
			l.GetPin("Xp").Hide = true;
			return l;
		}
		#endregion
		#region ------------------ Propiedades reconfigurables por el usuario------------------
		/// <summary>
		/// Lists three user-visible values by memory area and offset: Xp at setpoint offset 0, D at
		/// setpoint offset 2, and read-only Xwp at working-buffer offset 3. These offsets match the
		/// Sp and Bp properties and the HMI node addresses.
		/// </summary>
		public override ArrayList GetProperties()
		{
			ArrayList lista = new ArrayList();
			Property  p;

			//--------Referencia ------------
			p = new Property();
			p.MemoryArea	 = Property.MemoryAreas.SETPOINT_AREA;
			p.Name		 = "Xp";
			p.Address	 = 0;
			p.Type		 = RalroVio.Controls.Pin.Types.ANALOG;
			p.Remark         = App.Resources.GetString("STRING_BLOCK_RONOFF_XP");	

			lista.Add(p);

			p = new Property();
			p.MemoryArea  = Property.MemoryAreas.SETPOINT_AREA;
			p.Name	      = "D";
			p.Address     = 2;
			p.Type        = RalroVio.Controls.Pin.Types.ANALOG;
			p.Remark      = App.Resources.GetString("STRING_BLOCK_RONOFF_BP");	

			lista.Add(p);

			p = new Property();
			p.MemoryArea  = Property.MemoryAreas.WORKBUFFER_AREA;
			p.Name	      = "Xwp";
			p.Address     = 3;
			p.Type        = RalroVio.Controls.Pin.Types.ANALOG;
			p.ReadOnly	  = true;
			p.Remark      = App.Resources.GetString("STRING_BLOCK_RONOFF_XWP");	

			lista.Add(p);


			return lista;

		}
		/// <summary>
		/// Copies resolved pin addresses and bit masks into the configuration buffer. Every Y slot
		/// is reset first, so slots for steps beyond the current count end with address 0. Because
		/// the mask setters shift 1 by the given bit, those slots' mask bytes end as 0x01 rather
		/// than 0.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer()
		{
			X = GetPin("X").AbsoluteAddress;
         
			//Y
			MaskY1 = 0;
			MaskY2 = 0;
			MaskY3 = 0;
			MaskY4 = 0;
			Y1 = 0;
			Y2 = 0;
			Y3 = 0;
			Y4 = 0;

			// Steps is read back from configuration byte 8; e.g. Steps 2 fills the Y1 and Y2 slots
			// and leaves Y3 and Y4 at their reset values.
			if(Steps >= 1)
			{
				RalroVio.Controls.Pin o = GetPin("Y1");
				Y1 = o.AbsoluteAddress;
				MaskY1 = o.Bit;
			}
			if(Steps >= 2)
			{
				RalroVio.Controls.Pin o = GetPin("Y2");
				Y2 = o.AbsoluteAddress;
				MaskY2 = o.Bit;
			}
			if(Steps >= 3)
			{
				RalroVio.Controls.Pin o = GetPin("Y3");
				Y3 = o.AbsoluteAddress;
				MaskY3 = o.Bit;
			}
			if(Steps >= 4)
			{
				RalroVio.Controls.Pin o = GetPin("Y4");
				Y4 = o.AbsoluteAddress;
				MaskY4 = o.Bit;
			}

			//Action
			Action = GetPin("Inv").AbsoluteAddress;
			MaskAction = GetPin("Inv").Bit;

			//Xp
			RalroVio.Controls.Pin p = GetPin("Xp");
			// Bit 1 of byte 8 follows the Xp pin: when the pin is hidden, the bit is cleared and
			// the address is the dummy zero location; otherwise the bit is set and the pin's own
			// address is used. The hidden case also rewrites the pin's AbsoluteAddress.
			if(p.Hide)
			{
				this.PrimitiveModule.ConfigurationBuffer[8] &= 0xFD; // Bit Central 0
				p.AbsoluteAddress = DummyShortZeroAddress;
				Xp = p.AbsoluteAddress;
			}
			else
			{
				this.PrimitiveModule.ConfigurationBuffer[8] |= 0x02; // Bit Central 1
				Xp = p.AbsoluteAddress;
			}

			//E
			RalroVio.Controls.Pin pinE = GetPin("E");
			// A hidden E pin is redirected to the dummy-true address and bit before encoding. This
			// changes the pin itself, and the HMI State node later reads those values.
			if(pinE.Hide)
			{
				pinE.AbsoluteAddress = DummyTrueAddress;
				pinE.Bit = DummyTrueBit;
			}
			E = pinE.AbsoluteAddress;
			MaskE = pinE.Bit;
			
		}

		/// <summary>
		/// Copies HMI settings from the X pin onto the Xp pin and onto each pin that Xp enumerates.
		/// Where such a pin's Parent is another block, that block's FillPinsbyHMI is called in
		/// turn, so the fill continues into those blocks.
		/// </summary>
		public override void FillPinsbyHMI()
		{
			RalroVio.Controls.Pin xp = GetPin("X");
			RalroVio.Controls.Pin pins = GetPin("Xp");

			SketchBlock.FillPinByPin(pins, xp);

			foreach(RalroVio.Controls.Pin pin in pins)
			{
				SketchBlock.FillPinByPin(pin, xp);
				if(pin.Parent != this) 
					pin.Parent.FillPinsbyHMI();
			}
		}
		#endregion
	}
}
