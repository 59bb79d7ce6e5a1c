/*
 * Keeps a block's settings in two byte buffers owned by PrimitiveModule: a 53-byte configuration
 * buffer and a 5-byte default setpoint buffer. Properties read and write them at fixed offsets.
 * The constructor allocates both buffers and writes the setpoint defaults. CreateForLibrary then
 * adds the pins and sets Steps, which shows or hides outputs Y1–Y4. AnalyzePinAndFillCfgBuffer
 * writes the pins' addresses and bit masks into the configuration buffer. GenerateHMINode builds a
 * group of HMI nodes that point at the same pins and buffer offsets, so any offset change must be
 * made in the properties, the HMI nodes and GetProperties together.
 */
using System;
using System.Collections;
using System.Windows;

using RalroVio.Controls;
using static RalroVio.Controls.Drawable;
using LorleLor.Serialization;
using LorleLor.Collections;
using SelriVo.Designer;


namespace PLCSketch
{


	/// <summary>
	/// Summary description for ROnOffBlock.
	/// </summary>
		[FileVersion("CFG_V01")]

		public class ROnOffBlock:CodeBlock
	{

		/// <summary>
		/// Sub-codes written into the third part of each child node's HMIID by GenerateHMINode, so
		/// every value the block exposes has its own code within the block; CODE_SETPOINTS and
		/// CODE_PROPERTIES tag the two raw buffer nodes.
		/// </summary>
		public enum RONOFF_SUBIDS:int
		{
		
			CODE_X				= 1,
			CODE_Y1				= 2,
			CODE_Y2				= 3,
			CODE_Y3				= 4,
			CODE_Y4				= 5,
			CODE_XP				= 6,
			CODE_E				= 7,
			CODE_INV			= 8,
			CODE_EC				= 9,
			CODE_DIFF			= 10,
			CODE_Y1MAN			= 11,
			CODE_Y2MAN			= 12,
			CODE_Y3MAN			= 13,
			CODE_Y4MAN			= 14,
			CODE_ERR			= 16,
			CODE_XWP			= 17,
			CODE_AM				= 18,
			CODE_SETPOINTS		= 19,
			CODE_PROPERTIES		= 20
		}



		/// <summary>
		///  Range de EU
		/// </summary>
		[BinSerializable(300)]
		public EU.Ranges			EURange;

		/// <summary>
		/// Stored in configuration bytes 23–25 as the first three bytes BitConverter produces. The
		/// getter appends a zero fourth byte, so only values 0..16,777,215 read back unchanged.
		/// GenerateHMINode uses this value as the address of the Setpoints buffer node.
		/// </summary>
		public override int			SetpointAddress
		{
			get{int	addr = 23;
					return  BitConverter.ToInt32(new byte[]{	PrimitiveModule.ConfigurationBuffer[addr],
						PrimitiveModule.ConfigurationBuffer[addr+1],
						PrimitiveModule.ConfigurationBuffer[addr+2],
				0},0);
			}
			set{byte[] buf;
				int addr = 23;
				// Example: on a little-endian machine 0x012345 becomes 45 23 01 00; bytes 45 23 01
				// are stored and buf[3] is dropped. The other three-byte address setters below
				// follow the same pattern.
				buf = BitConverter.GetBytes(value);

				PrimitiveModule.ConfigurationBuffer[addr] = buf[0];
				PrimitiveModule.ConfigurationBuffer[addr+1] = buf[1];
				PrimitiveModule.ConfigurationBuffer[addr+2] = buf[2];
			}

		}


		/// <summary>
		/// Size of the configuration buffer. The highest offset written is 52 (MaskY4); this class
		/// writes no bytes at offsets 0–7 or 17–19.
		/// </summary>
		private const int			CONFIG_BUFFER = 53;
		/// <summary>
		/// Size of both setpoint buffers: Sp at bytes 0–1, Bp at 2–3 and the manual/auto flags at
		/// 4. The Setpoints HMI node uses the same length.
		/// </summary>
		private const int			SP_BUFFER = 5;

		//CFG_V00
		public int					Steps
		{
			// The low two bits of byte 9 hold the step count minus one, so the result is 1..4; for
			// example, a stored 2 reads as 3.
			get{	return (PrimitiveModule.ConfigurationBuffer[9]&3) + 1;}
			// Values outside 1..4 are ignored without an error. The setter calls GetPin, so the
			// pins must exist before Steps is assigned.
			set{if (value>=1 &&value<=4)
				{
					// This writes the whole byte, not only the low two bits.
					PrimitiveModule.ConfigurationBuffer[9]	= (byte)(value-1);
					
					// Shows one output pin per step and hides the rest. For example, Steps = 2
					// shows Y1 and Y2 and hides Y3 and Y4. GenerateHMINode builds no nodes for
					// hidden outputs.
					if (value>=1)
					{
						GetPin("Y1").Hide = false;
					}
					else
					{
						GetPin("Y1").Hide = true;
					}
					if (value>=2)
					{
						GetPin("Y2").Hide = false;
					}
					else
					{
						GetPin("Y2").Hide = true;
					}
					if (value>=3)
					{
						GetPin("Y3").Hide = false;

					}
					else
					{
						GetPin("Y3").Hide = true;
					}
					if (value>=4)
					{
						GetPin("Y4").Hide = false;
					}
					else
					{
						GetPin("Y4").Hide = true;
					}


					// The image and TimeToRun grow with the step count: 700, 860, 1000 or 1200.
					if (value == 1)
					{
						ImageResource = "IMG_RONOFF_G1";
						TimeToRun = 700;

					}
					if (value == 2)
					{
						ImageResource = "IMG_RONOFF_G2";
						TimeToRun = 860;
					}
					if (value == 3)
					{
						ImageResource = "IMG_RONOFF_G3";
						TimeToRun = 1000;
					}
					if (value == 4)
					{
						ImageResource = "IMG_RONOFF_G4";
						TimeToRun = 1200;
					}
				}
			}
		}

		public bool					CentralXp
		{
			// Uses bit 2 (mask 4) of flag byte 8. AnalyzePinAndFillCfgBuffer manages bit 1 of the
			// same byte, so both this setter and that method change only their own bit and keep
			// the others.
			get{return (PrimitiveModule.ConfigurationBuffer[8]&4) == 4;}
			set{if (value)
				{
					PrimitiveModule.ConfigurationBuffer[8] |= 4;
				}
				else
				{
					// 0xFB clears bit 2 and keeps the rest of the byte.
					PrimitiveModule.ConfigurationBuffer[8] &= 0xFB;
				}
			}
		}
		
		/// <summary>
		/// Write-only. Stores the E pin's address in configuration bytes 10–12; the pin's bit goes
		/// to byte 13 through MaskE.
		/// </summary>
		public int					E
		{
	
			set{byte[] buf;
				int addr = 10;
				buf = BitConverter.GetBytes(value);

				PrimitiveModule.ConfigurationBuffer[addr] = buf[0];
				PrimitiveModule.ConfigurationBuffer[addr+1] = buf[1];
				PrimitiveModule.ConfigurationBuffer[addr+2] = buf[2];
			}

		}

		public byte					MaskE
		{
			set{
					// Turns a bit index into a one-hot mask: 0 gives 0x01 and 3 gives 0x08. An
					// index of 8 or more is shifted out of the byte and stores 0. Every Mask
					// property in this class uses the same scheme.
					PrimitiveModule.ConfigurationBuffer[13] = (byte)(1 << value);
			}

		}


		public int					X
		{
			
			set{byte[] buf;
				// Stores the X input pin's address in configuration bytes 14–16.
				int addr = 14;
				buf = BitConverter.GetBytes(value);

				PrimitiveModule.ConfigurationBuffer[addr] = buf[0];
				PrimitiveModule.ConfigurationBuffer[addr+1] = buf[1];
				PrimitiveModule.ConfigurationBuffer[addr+2] = buf[2];
			}

		}



		/// <summary>
		/// Output slots take four bytes each starting at offset 37, three address bytes then one
		/// mask byte: Y1 uses 37–40, Y2 41–44, Y3 45–48 and Y4 49–52.
		/// </summary>
		public int					Y1
		{
			set{byte[] buf;
				int addr = 37;
				buf = BitConverter.GetBytes(value);

				PrimitiveModule.ConfigurationBuffer[addr] = buf[0];
				PrimitiveModule.ConfigurationBuffer[addr+1] = buf[1];
				PrimitiveModule.ConfigurationBuffer[addr+2] = buf[2];
			}

		}

		public byte					MaskY1
		{
			set{				
					PrimitiveModule.ConfigurationBuffer[40] = (byte)(1 << value);
			}
		}

		public int					Y2
		{
			set{byte[] buf;
				int addr = 41;
				buf = BitConverter.GetBytes(value);

				PrimitiveModule.ConfigurationBuffer[addr] = buf[0];
				PrimitiveModule.ConfigurationBuffer[addr+1] = buf[1];
				PrimitiveModule.ConfigurationBuffer[addr+2] = buf[2];
			}

		
		}

		public byte					MaskY2
		{
			set{
					PrimitiveModule.ConfigurationBuffer[44] = (byte)(1 << value);
			}

		}

		public int					Y3
		{
			set{byte[] buf;
				int addr = 45;
				buf = BitConverter.GetBytes(value);

				PrimitiveModule.ConfigurationBuffer[addr] = buf[0];
				PrimitiveModule.ConfigurationBuffer[addr+1] = buf[1];
				PrimitiveModule.ConfigurationBuffer[addr+2] = buf[2];
			}

		}

		public byte					MaskY3
		{
			set{
				
					PrimitiveModule.ConfigurationBuffer[48] = (byte)(1 << value);
			}

		}

		public int					Y4
		{
			set{byte[] buf;
				int addr = 49;
				buf = BitConverter.GetBytes(value);

				PrimitiveModule.ConfigurationBuffer[addr] = buf[0];
				PrimitiveModule.ConfigurationBuffer[addr+1] = buf[1];
				PrimitiveModule.ConfigurationBuffer[addr+2] = buf[2];
			}

		}

		public byte					MaskY4
		{
			set{
					PrimitiveModule.ConfigurationBuffer[52] = (byte)(1 << value);
			}
		}



		/// <summary>
		/// Bytes 20–22 hold the Xp source address. When Xp is hidden (setpoint mode), this is the
		/// dummy zero address; see AnalyzePinAndFillCfgBuffer.
		/// </summary>
		public int					Xp
		{
	
			set{byte[] buf;
				int addr = 20;
				buf = BitConverter.GetBytes(value);

				PrimitiveModule.ConfigurationBuffer[addr] = buf[0];
				PrimitiveModule.ConfigurationBuffer[addr+1] = buf[1];
				PrimitiveModule.ConfigurationBuffer[addr+2] = buf[2];
			}

		}

		/// <summary>
		/// Bytes 26–28 hold the Xc address, or the dummy zero address when both Ec and Xc are
		/// hidden.
		/// </summary>
		public int					Xc
		{
			set{byte[] buf;
				int addr = 26;
				buf = BitConverter.GetBytes(value);

				PrimitiveModule.ConfigurationBuffer[addr] = buf[0];
				PrimitiveModule.ConfigurationBuffer[addr+1] = buf[1];
				PrimitiveModule.ConfigurationBuffer[addr+2] = buf[2];
			}

		}



		/// <summary>
		/// Bytes 29–31, with the mask at byte 32. AnalyzePinAndFillCfgBuffer fills both from the
		/// Inv pin.
		/// </summary>
		public int					Action
		{
			set{byte[] buf;
				int addr = 29;
				buf = BitConverter.GetBytes(value);

				PrimitiveModule.ConfigurationBuffer[addr] = buf[0];
				PrimitiveModule.ConfigurationBuffer[addr+1] = buf[1];
				PrimitiveModule.ConfigurationBuffer[addr+2] = buf[2];
			}

		}
	
		public byte					MaskAction
		{
			set{
					PrimitiveModule.ConfigurationBuffer[32] = (byte)(1 << value);
			}

		}
		

		/// <summary>
		/// Bytes 33–35, with the mask at byte 36. They are filled from the Ec pin or from a dummy
		/// true or false bit.
		/// </summary>
		public int					Ec
		{
			set{byte[] buf;
				int addr = 33;
				buf = BitConverter.GetBytes(value);

				PrimitiveModule.ConfigurationBuffer[addr] = buf[0];
				PrimitiveModule.ConfigurationBuffer[addr+1] = buf[1];
				PrimitiveModule.ConfigurationBuffer[addr+2] = buf[2];
			}

		}

		public byte					MaskEc
		{
			set{
					PrimitiveModule.ConfigurationBuffer[36] = (byte)(1 << value);
			}

		}

		public override bool HasProperties()
		{
			return true;
		}

		//CFG_V00
		//
		// SETPOINTS RONOFF
		//
		// CFG_V01 CFG_SET
		public short				Sp
		{
			// Default setpoint bytes 0–1 hold a 16-bit value in BitConverter's byte order. The Xp
			// HMI node and the Xp property in GetProperties use the same offset 0.
			get{int	addr = 0;
					return  BitConverter.ToInt16(new byte[]{	PrimitiveModule.DefaultSetpointBuffer[addr],
							PrimitiveModule.DefaultSetpointBuffer[addr+1]},0);
			}
			set{byte[] buf;
				int addr = 0;
				buf = BitConverter.GetBytes(value);

				PrimitiveModule.DefaultSetpointBuffer[addr] = buf[0];
				PrimitiveModule.DefaultSetpointBuffer[addr+1] = buf[1];
			}

		}


		public short				Bp
		{
			// Bytes 2–3; the Diff HMI node and the D property use this same offset.
			get{int	addr = 2;
					return  BitConverter.ToInt16(new byte[]{	PrimitiveModule.DefaultSetpointBuffer[addr],
							PrimitiveModule.DefaultSetpointBuffer[addr+1]},0);
			}
			set{byte[] buf;
				int addr = 2;
				buf = BitConverter.GetBytes(value);

				PrimitiveModule.DefaultSetpointBuffer[addr] = buf[0];
				PrimitiveModule.DefaultSetpointBuffer[addr+1] = buf[1];
			}

		}
		
		//CFG_V01,
		public bool					Y1Man
		{
			// Byte 4 holds Y1Man..Y4Man in bits 0–3 and Auto in bit 7. The HMI nodes Y1man..Y4man
			// and AutoMan address these same bits, so the two sets must stay aligned.
			get{return (PrimitiveModule.DefaultSetpointBuffer[4]&1) == 1;}
			set{if (value)
				{
					PrimitiveModule.DefaultSetpointBuffer[4] |= 0x1;
				}
				else
				{
					// Each clear mask is the complement of its set mask: 0xFE, 0xFD, 0xFB and 0xF7
					// each clear one of bits 0–3.
					PrimitiveModule.DefaultSetpointBuffer[4] &= 0xFE;
				}
			}
		}

		public bool					Y2Man
		{
			get{return (PrimitiveModule.DefaultSetpointBuffer[4]&2) == 2;}
			set{if (value)
				{
					PrimitiveModule.DefaultSetpointBuffer[4] |= 0x2;
				}
				else
				{
					PrimitiveModule.DefaultSetpointBuffer[4] &= 0xFD;
				}
			}
		}

		public bool					Y3Man
		{
			get{return (PrimitiveModule.DefaultSetpointBuffer[4]&4) == 4;}
			set{if (value)
				{
					PrimitiveModule.DefaultSetpointBuffer[4] |= 0x4;
				}
				else
				{
					PrimitiveModule.DefaultSetpointBuffer[4] &= 0xFB;
				}
			}
		}

		public bool					Y4Man
		{
			get{return (PrimitiveModule.DefaultSetpointBuffer[4]&8) == 8;}
			set{if (value)
				{
					PrimitiveModule.DefaultSetpointBuffer[4] |= 0x8;
				}
				else
				{
					PrimitiveModule.DefaultSetpointBuffer[4] &= 0xF7;
				}
			}
		}


		public bool					Auto
		{
			// Bit 7 (0x80); 0x7F clears only that bit.
			get{return (PrimitiveModule.DefaultSetpointBuffer[4]&0x80) == 0x80;}
			set{if (value)
				{
					PrimitiveModule.DefaultSetpointBuffer[4] |= 0x80;
				}
				else
				{
					PrimitiveModule.DefaultSetpointBuffer[4] &= 0x7F;
				}
			}
		}
		

		/// <summary>
		/// Time of one block run: the PLC cycle, raised to at least 2, multiplied by Cycles+1. For
		/// example, a cycle of 10 with Cycles 2 gives 30, and a cycle of 0 with Cycles 0 gives 2.
		/// </summary>
		public int ROnOffLoopMilliseconds()
		{
			int loopMs;

			loopMs = Math.Max((int)PLCCycle(),2);
		
			loopMs = loopMs * (Cycles+1);
			
			return loopMs;
		}


		public ROnOffBlock()
		{
			PrimitiveModule.ISC = 14;

			// The buffers must be allocated before Sp, Bp and the flag properties below are set,
			// because those properties write straight into them.
			PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
			PrimitiveModule.DefaultSetpointBuffer = new byte[SP_BUFFER];
			PrimitiveModule.FieldSetpointBuffer = new byte[SP_BUFFER];
			
			EURange = EU.Ranges.TEMPERATURE_A;


			Mask = 0x00;
			MaskAddress = 0x00;
			Cycles = 0;
			QuantumTime = 0;
			StackSegment = 0;


			// Initial run time. The Steps setter replaces it with 700–1200 once Steps is assigned,
			// as CreateForLibrary does.
			TimeToRun = 1150;

			Help1		= "intro_ronoff.htm";
			Help2		= "configuration_ronoff.htm";
			Help3		= "setpoints_ronoff.htm";

			// These defaults go into DefaultSetpointBuffer: 2100 at bytes 0–1 and 100 at bytes
			// 2–3. Byte 4 ends as 0x80, with all manual bits clear and Auto set.
			Sp			= 2100;
			Bp			= 100;
			
			Y1Man		= false;
			Y2Man		= false;
			Y3Man		= false;
			Y4Man		= false;
			Auto		= true;
			
		}



		/// <summary>
		/// Builds one HMI group for the block. The group itself uses sub-code 0, and every child
		/// node's HMIID carries the PLC's UniqueID, this block's UniqueID and a RONOFF_SUBIDS
		/// sub-code. Nodes tied to a pin take their address and type from FillAnalogNode or
		/// FillDigitalNode. Nodes on internal data then replace that address with an offset into
		/// the working or setpoints buffer.
		/// </summary>
		public override HMINodeGroup GenerateHMINode(PLC plc, bool page, HMI.ExportTypes type)
		{
			HMINodeGroup R = new HMINodeGroup(Name);

			HMINode.HMIID_SetPLCCode(ref R.HMIID, plc.UniqueID );
			HMINode.HMIID_SetBlockCode(ref R.HMIID, UniqueID );
			HMINode.HMIID_SetSubCode(ref R.HMIID, 0);
			
			R.Category = HMI.Categories.RONOFF_NODE;
			R.Syncronize = true;

			//
			// Tiempo de refresco
			//
			int refresh = ROnOffLoopMilliseconds()*10;
			// The sampling period is ten block runs, but at least one second. For example, a 30 ms
			// run gives 300, which is raised to 1000; a 150 ms run gives 1500. Some nodes below
			// sample at two or four times this period.
			refresh = Math.Max(1000,refresh);


			//
			// Datos "señalizacion" para el HMI
			//
			R.Info = "0";
			// Info is "0" when the CentralXp flag (byte 8, bit 2) is set and "1" otherwise.
			if (CentralXp)
			{
				R.Info = "0";
			}
			else
			{
				R.Info = "1";
			}


			R.Xaml = XamlCreator.GetParametrizedXaml(XamlCreator.ObjType.RONOFF_GROUP, Remark);

			RalroVio.Controls.Pin X_Pin = GetPin("X");
			HMIAnalogNode aNode = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref aNode.HMIID, plc.UniqueID );
			HMINode.HMIID_SetBlockCode(ref aNode.HMIID, UniqueID );
			HMINode.HMIID_SetSubCode(ref aNode.HMIID, (int)RONOFF_SUBIDS.CODE_X);
			aNode.Export = true;
			aNode.Name = "X";
			aNode.AccessRights = HMI.AccessRights.READABLE;
			aNode.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_X");
			aNode.SamplingTime = refresh;
			aNode.Code = plc.Code;
			this.FillAnalogNode(ref aNode, ref X_Pin );
			CodeBlock.FillBlockAnalogNodeXaml(aNode, type, this);
			R.AddNode(aNode);
			
			// Y1
			RalroVio.Controls.Pin Y1_Pin = GetPin("Y1");
			// Outputs hidden by the Steps setter get no node, so the group has one Y node per
			// configured step.
			if ( Y1_Pin.Hide == false)
			{
				HMIDigitalNode dNode = new HMIDigitalNode();
				HMINode.HMIID_SetPLCCode(ref dNode.HMIID, plc.UniqueID );
				HMINode.HMIID_SetBlockCode(ref dNode.HMIID, UniqueID );
				HMINode.HMIID_SetSubCode(ref dNode.HMIID, (int)RONOFF_SUBIDS.CODE_Y1);			
				dNode.Export = true;
				dNode.Name = "Y1";
				dNode.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_Y1");
				dNode.Code = plc.Code;
				dNode.AccessRights = HMI.AccessRights.READABLE;
				dNode.SamplingTime = refresh;
				this.FillDigitalNode(ref dNode, ref Y1_Pin );
				CodeBlock.FillBlockDigitalNodeXaml(dNode, type, this);
				R.AddNode(dNode);
			}
			// Y2
			RalroVio.Controls.Pin Y2_Pin = GetPin("Y2");
			if ( Y2_Pin.Hide == false)
			{
				HMIDigitalNode dNode = new HMIDigitalNode();
				HMINode.HMIID_SetPLCCode(ref dNode.HMIID, plc.UniqueID );
				HMINode.HMIID_SetBlockCode(ref dNode.HMIID, UniqueID );
				HMINode.HMIID_SetSubCode(ref dNode.HMIID, (int)RONOFF_SUBIDS.CODE_Y2);
				dNode.Export = true;
				dNode.Name = "Y2";
				dNode.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_Y2");
				dNode.Code = plc.Code;
				dNode.AccessRights = HMI.AccessRights.READABLE;
				dNode.SamplingTime = refresh;
				this.FillDigitalNode(ref dNode, ref Y2_Pin );
				CodeBlock.FillBlockDigitalNodeXaml(dNode, type, this);
				R.AddNode(dNode);
			}
			// Y3
			RalroVio.Controls.Pin Y3_Pin = GetPin("Y3");
			if ( Y3_Pin.Hide == false)
			{
				HMIDigitalNode dNode = new HMIDigitalNode();
				HMINode.HMIID_SetPLCCode(ref dNode.HMIID, plc.UniqueID );
				HMINode.HMIID_SetBlockCode(ref dNode.HMIID, UniqueID );
				HMINode.HMIID_SetSubCode(ref dNode.HMIID, (int)RONOFF_SUBIDS.CODE_Y3);
				dNode.Export = true;
				dNode.Name = "Y3";
				dNode.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_Y3");
				dNode.Code = plc.Code;
				dNode.AccessRights = HMI.AccessRights.READABLE;
				dNode.SamplingTime = refresh;
				this.FillDigitalNode(ref dNode, ref Y3_Pin );
				CodeBlock.FillBlockDigitalNodeXaml(dNode, type, this);
				R.AddNode(dNode);
			}
			// Y4
			RalroVio.Controls.Pin Y4_Pin = GetPin("Y4");
			if ( Y4_Pin.Hide == false)
			{
				HMIDigitalNode dNode = new HMIDigitalNode();
				HMINode.HMIID_SetPLCCode(ref dNode.HMIID, plc.UniqueID );
				HMINode.HMIID_SetBlockCode(ref dNode.HMIID, UniqueID );
				HMINode.HMIID_SetSubCode(ref dNode.HMIID, (int)RONOFF_SUBIDS.CODE_Y4);
				dNode.Export = true;
				dNode.Name = "Y4";
				dNode.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_Y4");
				dNode.Code = plc.Code;
				dNode.AccessRights = HMI.AccessRights.READABLE;
				dNode.SamplingTime = refresh;
				this.FillDigitalNode(ref dNode, ref Y4_Pin );
				CodeBlock.FillBlockDigitalNodeXaml(dNode, type, this);
				R.AddNode(dNode);
			}

			//				 ERR (X)

			X_Pin		= GetPin("X");

			aNode = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref aNode.HMIID, plc.UniqueID );
			HMINode.HMIID_SetBlockCode(ref aNode.HMIID, UniqueID );
			HMINode.HMIID_SetSubCode(ref aNode.HMIID, (int)RONOFF_SUBIDS.CODE_ERR);
			// Err takes X's node settings from FillAnalogNode, but it is not exported. It is read
			// from working-buffer offset 3, which matches the Err entry in GetProperties.
			aNode.Export = false;
			aNode.Name = "Err";
			aNode.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_ERROR");
			aNode.Code = plc.Code;
			aNode.AccessRights = HMI.AccessRights.READABLE;
			this.FillAnalogNode(ref aNode, ref X_Pin );
			aNode.Address = PrimitiveModule.WorkingBufferAddress + 3;

			// The limits come from the value tables for X's pin type.
			aNode.MinValue = Pin.MinValues[(int)X_Pin.Type];
			aNode.MaxValue = Pin.MaxValues[(int)X_Pin.Type];
			aNode.SamplingTime = refresh;
			CodeBlock.FillBlockAnalogNodeXaml(aNode, type, this);
			R.AddNode(aNode);

			//				 Xp


			RalroVio.Controls.Pin Xp_Pin = GetPin("Xp");
			//
			// Xp puede ser una posicion de memoria normal...(Pin->conectado)
			// y que se pueda variar desde el programa del PLC
			// o entrado por configuracion ( se acoge a la variable de sistema
			// Setpoint ( al estilo setpointblock :-) )
			if ( Xp_Pin.Hide == true)
			{
							
				// Only a hidden Xp (setpoint mode) gets a writable node, pointing at setpoints
				// offset 0 where Sp lives. A connected Xp is an ordinary pin in the PLC program
				// and gets no node here.
				aNode = new HMIAnalogNode();
				HMINode.HMIID_SetPLCCode(ref aNode.HMIID, plc.UniqueID );
				HMINode.HMIID_SetBlockCode(ref aNode.HMIID, UniqueID );
				HMINode.HMIID_SetSubCode(ref aNode.HMIID, (int)RONOFF_SUBIDS.CODE_XP);
				aNode.Export = true;
				aNode.Name = "Xp";
				aNode.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_XP");
				aNode.Code = plc.Code;
				aNode.AccessRights = HMI.AccessRights.WRITEABLE_DELETEABLE;
				this.FillAnalogNode(ref aNode, ref Xp_Pin );

				aNode.Address = PrimitiveModule.SetpointsBufferAddress+	0;		
				aNode.SamplingTime = refresh*2;
				CodeBlock.FillBlockAnalogNodeXaml(aNode, type, this);
				R.AddNode(aNode);
			}
			
			//				 Xwp -- temporalmente

			X_Pin		= GetPin("X");

			aNode = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref aNode.HMIID, plc.UniqueID );
			HMINode.HMIID_SetBlockCode(ref aNode.HMIID, UniqueID );
			HMINode.HMIID_SetSubCode(ref aNode.HMIID, (int)RONOFF_SUBIDS.CODE_XWP);
			aNode.Export = true;
			aNode.Name = "Xwp";
			aNode.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_XWP");
			aNode.Code = plc.Code;
			aNode.AccessRights = HMI.AccessRights.READABLE;
			this.FillAnalogNode(ref aNode, ref X_Pin );
			// Xwp is read from working-buffer offset 5, which matches GetProperties.
			aNode.Address = PrimitiveModule.WorkingBufferAddress + 5;
			aNode.SamplingTime = refresh*2;
			CodeBlock.FillBlockAnalogNodeXaml(aNode, type, this);
			R.AddNode(aNode);



			//				 Diff

			X_Pin		= GetPin("X");

			aNode = new HMIAnalogNode();
			HMINode.HMIID_SetPLCCode(ref aNode.HMIID, plc.UniqueID );
			HMINode.HMIID_SetBlockCode(ref aNode.HMIID, UniqueID );
			HMINode.HMIID_SetSubCode(ref aNode.HMIID, (int)RONOFF_SUBIDS.CODE_DIFF);
			aNode.Export = true;
			aNode.Name = "Diff";
			aNode.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_DIFF");
			aNode.Code = plc.Code;
			aNode.AccessRights = HMI.AccessRights.WRITEABLE_DELETEABLE;
			this.FillAnalogNode(ref aNode, ref X_Pin );

			// Diff writes the 16-bit value at setpoints offset 2 (Bp). Its range is fixed at
			// 0..8191 rather than taken from X's type limits.
			aNode.Address = PrimitiveModule.SetpointsBufferAddress+ 2;		
			aNode.MinValue = 0.0d;
			aNode.MaxValue = 8191d;
			aNode.SamplingTime = refresh;
			CodeBlock.FillBlockAnalogNodeXaml(aNode, type, this);
			R.AddNode(aNode);

			//				 Y1 MAN

			
			// Y1
			Y1_Pin = GetPin("Y1");
			if ( Y1_Pin.Hide == false)
			{

				HMIDigitalNode dNode = new HMIDigitalNode();
				HMINode.HMIID_SetPLCCode(ref dNode.HMIID, plc.UniqueID );
				HMINode.HMIID_SetBlockCode(ref dNode.HMIID, UniqueID );
				HMINode.HMIID_SetSubCode(ref dNode.HMIID,	(int)RONOFF_SUBIDS.CODE_Y1MAN	);			
				dNode.Export = true;
				dNode.Name = "Y1man";
				dNode.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_Y1MAN");
				dNode.Code = plc.Code;
		
				this.FillDigitalNode(ref dNode, ref Y1_Pin );
				// All four manual nodes share setpoints byte 4 and differ only in Bit (0–3),
				// matching Y1Man..Y4Man. A node is built only for a visible output.
				dNode.Address = PrimitiveModule.SetpointsBufferAddress+ 4;
				dNode.Bit = 0;
				dNode.AccessRights = HMI.AccessRights.WRITEABLE_DELETEABLE;
				dNode.SamplingTime = refresh;
				CodeBlock.FillBlockDigitalNodeXaml(dNode, type, this);
				R.AddNode(dNode);
			}
			// Y2
			Y2_Pin = GetPin("Y2");
			if ( Y2_Pin.Hide == false)
			{
				HMIDigitalNode dNode = new HMIDigitalNode();
				HMINode.HMIID_SetPLCCode(ref dNode.HMIID, plc.UniqueID );
				HMINode.HMIID_SetBlockCode(ref dNode.HMIID, UniqueID );
				HMINode.HMIID_SetSubCode(ref dNode.HMIID, (int)RONOFF_SUBIDS.CODE_Y2MAN);
				dNode.Export = true;
				dNode.Name = "Y2man";
				dNode.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_Y2MAN");
				dNode.Code = plc.Code;
				this.FillDigitalNode(ref dNode, ref Y2_Pin );
				dNode.Address = PrimitiveModule.SetpointsBufferAddress+ 4;
				dNode.Bit = 1;
				dNode.AccessRights = HMI.AccessRights.WRITEABLE_DELETEABLE;
				dNode.SamplingTime = refresh;
				CodeBlock.FillBlockDigitalNodeXaml(dNode, type, this);
				R.AddNode(dNode);
			}
			// Y3
			Y3_Pin = GetPin("Y3");
			if ( Y3_Pin.Hide == false)
			{
				HMIDigitalNode dNode = new HMIDigitalNode();
				HMINode.HMIID_SetPLCCode(ref dNode.HMIID, plc.UniqueID );
				HMINode.HMIID_SetBlockCode(ref dNode.HMIID, UniqueID );
				HMINode.HMIID_SetSubCode(ref dNode.HMIID, (int)RONOFF_SUBIDS.CODE_Y3MAN);
				dNode.Export = true;
				dNode.Name = "Y3man";
				dNode.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_Y3MAN");
				dNode.Code = plc.Code;
				this.FillDigitalNode(ref dNode, ref Y3_Pin );
				dNode.Address = PrimitiveModule.SetpointsBufferAddress+ 4;
				dNode.Bit = 2;
				dNode.AccessRights = HMI.AccessRights.WRITEABLE_DELETEABLE;
				dNode.SamplingTime = refresh;
				CodeBlock.FillBlockDigitalNodeXaml(dNode, type, this);
				R.AddNode(dNode);
			}
			// Y4
			Y4_Pin = GetPin("Y4");
			if ( Y4_Pin.Hide == false)
			{
				HMIDigitalNode dNode = new HMIDigitalNode();
				HMINode.HMIID_SetPLCCode(ref dNode.HMIID, plc.UniqueID );
				HMINode.HMIID_SetBlockCode(ref dNode.HMIID, UniqueID );
				HMINode.HMIID_SetSubCode(ref dNode.HMIID, (int)RONOFF_SUBIDS.CODE_Y4MAN);
				dNode.Export = true;
				dNode.Name = "Y4man";
				dNode.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_Y4MAN");
				dNode.Code = plc.Code;
				this.FillDigitalNode(ref dNode, ref Y4_Pin );
				dNode.Address = PrimitiveModule.SetpointsBufferAddress+ 4;
				dNode.Bit = 3;
				dNode.AccessRights = HMI.AccessRights.WRITEABLE_DELETEABLE;
				dNode.SamplingTime = refresh;
				CodeBlock.FillBlockDigitalNodeXaml(dNode, type, this);
				R.AddNode(dNode);
			}

			//				 AM

			HMIDigitalNode aNodeD = new HMIDigitalNode();
			HMINode.HMIID_SetPLCCode(ref aNodeD.HMIID, plc.UniqueID );
			HMINode.HMIID_SetBlockCode(ref aNodeD.HMIID, UniqueID );
			HMINode.HMIID_SetSubCode(ref aNodeD.HMIID, (int)RONOFF_SUBIDS.CODE_AM);
			aNodeD.Export = true;
			aNodeD.Name = "AutoMan";
			aNodeD.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_AUTOSTATE");
			aNodeD.Code = plc.Code;
			aNodeD.AccessRights = HMI.AccessRights.WRITEABLE_DELETEABLE;
			
			// AutoMan is not tied to a pin, so its type and labels are set here. It reads bit 7 of
			// setpoints byte 4, the Auto flag, shown as MAN for 0 and AUTO for 1. It is sampled at
			// four times the base period.
			aNodeD.Type = Pin.Types.BOOL;
			aNodeD.CanonicalType = Pin.Types.ENABLEDBOOL;
			aNodeD.ZeroText = "MAN";
			aNodeD.OneText = "AUTO";
			aNodeD.Address = PrimitiveModule.SetpointsBufferAddress+ 4;	
			aNodeD.Bit = 7;
			aNodeD.SamplingTime = refresh*4;
			CodeBlock.FillBlockDigitalNodeXaml(aNodeD, type, this);
			R.AddNode(aNodeD);

		
			//
			// ESTADO
			//
			// E
			Pin E_Pin = GetPin("E");

			aNodeD = new HMIDigitalNode();
			HMINode.HMIID_SetPLCCode(ref aNodeD.HMIID, plc.UniqueID );
			HMINode.HMIID_SetBlockCode(ref aNodeD.HMIID, UniqueID );
			HMINode.HMIID_SetSubCode(ref aNodeD.HMIID, (int)RONOFF_SUBIDS.CODE_E);
			aNodeD.Export = true;
			aNodeD.Name = "State";
			aNodeD.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_STATE");
			aNodeD.Code = plc.Code;
			aNodeD.AccessRights = HMI.AccessRights.READABLE;
			aNodeD.Type = Pin.Types.BOOL;
			aNodeD.CanonicalType = Pin.Types.ENABLEDBOOL;
			aNodeD.ZeroText = "Disable";
			aNodeD.OneText = "Enable";
			// E is read at the pin's absolute address and bit. When E is hidden,
			// AnalyzePinAndFillCfgBuffer replaces these with the dummy true address and bit.
			aNodeD.Address = E_Pin.AbsoluteAddress;
			aNodeD.Bit = E_Pin.Bit;
			aNodeD.SamplingTime = refresh;
			CodeBlock.FillBlockDigitalNodeXaml(aNodeD, type, this);
			R.AddNode(aNodeD);


			// INV
			Pin INV_Pin = GetPin("Inv");

			aNodeD = new HMIDigitalNode();
			HMINode.HMIID_SetPLCCode(ref aNodeD.HMIID, plc.UniqueID );
			HMINode.HMIID_SetBlockCode(ref aNodeD.HMIID, UniqueID );
			HMINode.HMIID_SetSubCode(ref aNodeD.HMIID, (int)RONOFF_SUBIDS.CODE_INV);
			aNodeD.Export = true;
			aNodeD.Name = "Inv";
			aNodeD.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_INV");
			aNodeD.Code = plc.Code;
			aNodeD.AccessRights = HMI.AccessRights.READABLE;
			aNodeD.Type = Pin.Types.BOOL;
			aNodeD.CanonicalType = Pin.Types.ENABLEDBOOL;
			aNodeD.ZeroText = "Direct";
			aNodeD.OneText = "Inverse";
			aNodeD.Address = INV_Pin.AbsoluteAddress;
			aNodeD.Bit = INV_Pin.Bit;
			aNodeD.SamplingTime = refresh;
			CodeBlock.FillBlockDigitalNodeXaml(aNodeD, type, this);
			R.AddNode(aNodeD);


			// EC
			Pin EC_Pin = GetPin("EC");

			aNodeD = new HMIDigitalNode();
			HMINode.HMIID_SetPLCCode(ref aNodeD.HMIID, plc.UniqueID );
			HMINode.HMIID_SetBlockCode(ref aNodeD.HMIID, UniqueID );
			HMINode.HMIID_SetSubCode(ref aNodeD.HMIID, (int)RONOFF_SUBIDS.CODE_EC);
			// EC is built and added to the group but not exported.
			aNodeD.Export = false;
			aNodeD.Name = "EC";
			aNodeD.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_EC");
			aNodeD.Code = plc.Code;
			aNodeD.AccessRights = HMI.AccessRights.READABLE;
			aNodeD.Type = Pin.Types.BOOL;
			aNodeD.CanonicalType = Pin.Types.ENABLEDBOOL;
			aNodeD.ZeroText = "Correct";
			aNodeD.OneText = "No Correct";
			aNodeD.Address = EC_Pin.AbsoluteAddress;
			aNodeD.Bit = EC_Pin.Bit;
			aNodeD.SamplingTime = refresh;
			CodeBlock.FillBlockDigitalNodeXaml(aNodeD, type, this);
			R.AddNode(aNodeD);


			//
			// BUFER SETPOINTS
			//

			HMIBufferNode BNode = new HMIBufferNode();
			HMINode.HMIID_SetPLCCode(ref BNode.HMIID, plc.UniqueID );
			HMINode.HMIID_SetBlockCode(ref BNode.HMIID, UniqueID );
			HMINode.HMIID_SetSubCode(ref BNode.HMIID, (int)RONOFF_SUBIDS.CODE_SETPOINTS);
			BNode.Export = true;
			BNode.Name = "Setpoints";
			// Raw view of the whole 5-byte setpoint block, at the address stored in configuration
			// bytes 23–25.
			BNode.Len = 5;
			BNode.AccessRights = HMI.AccessRights.WRITEABLE_DELETEABLE;
			BNode.Remark = "";
			BNode.SamplingTime = 10000;
			BNode.Code = plc.Code;
			
			BNode.Type = Pin.Types.BUFFER;
			BNode.CanonicalType = Pin.Types.BUFFER;
			BNode.Address = SetpointAddress;
			
			R.AddNode(BNode);



			//
			// BUFER Datos de configuracion
			//
 
			BNode = new HMIBufferNode();
			HMINode.HMIID_SetPLCCode(ref BNode.HMIID, plc.UniqueID );
			HMINode.HMIID_SetBlockCode(ref BNode.HMIID, UniqueID );
			HMINode.HMIID_SetSubCode(ref BNode.HMIID, (int)RONOFF_SUBIDS.CODE_PROPERTIES);
			BNode.Export = true;
			BNode.Name = "Properties";
			// Raw view of 4 working-buffer bytes starting at offset 6.
			BNode.Len = 4;
			BNode.AccessRights = HMI.AccessRights.WRITEABLE_DELETEABLE;
			BNode.Remark = "";
			BNode.SamplingTime = 10000;
			BNode.Code = plc.Code;
			
			BNode.Type = Pin.Types.BUFFER;
			BNode.CanonicalType = Pin.Types.BUFFER;
			BNode.Address = PrimitiveModule.WorkingBufferAddress + 6;
			
			R.AddNode(BNode);
			


			//
			// Establecer la string para el HMI
			//
			R.Remark = Remark;
			
			
			// The group label is the remark, or the block name when the remark is empty.
			if (R.Remark == "")
				R.SetDisplayString(R.Name,	page);
			else
				R.SetDisplayString(R.Remark, page);

			
			foreach (HMINode N in R.Nodes)
			{
				string sStandard = N.GetStandardDisplayString();

				N.DisplayString = N.Name;

				// StartData1 is the width left after the standard display string: 40 for a page,
				// 20 otherwise. For example, a 12-character string gives 28 or 8; a longer string
				// gives a negative value.
				if (page)
					N.StartData1 = 40 - sStandard.Length;
				else
					N.StartData1 = 20 - sStandard.Length;

			}
			
			return R;

		}



		/// <summary>
		/// Builds a block with its ten default pins. Steps is set after the pins are added because
		/// its setter looks them up with GetPin. Setting Steps also replaces the ImageResource
		/// assigned just before with IMG_RONOFF_G1 and hides Y2–Y4. Ec, Xp and Xc start hidden,
		/// which sends AnalyzePinAndFillCfgBuffer down its dummy-address branches.
		/// </summary>
		public static ROnOffBlock CreateForLibrary()
		{
			//
			// Crear el bloque con las patillas por defecto
			//

					
			ROnOffBlock B = new ROnOffBlock();
			B.Pins = new ArrayList();
			B.Pins.Clear();		
			B.Pins.Add(new Pin("X",				Pin.Types.REAL,	false,	1, 0, Pin.PinType.Parametrizable));
			B.Pins.Add(new Pin("Xp",			Pin.Types.REAL, false,	0, 0, Pin.PinType.Parametrizable));
			B.Pins.Add(new Pin("Xc",			Pin.Types.REAL, false,  3, 2, Pin.PinType.Parametrizable));
			B.Pins.Add(new Pin("E",				Pin.Types.BOOL, false,  3, 0, Pin.PinType.Parametrizable));		
			B.Pins.Add(new Pin("Inv",			Pin.Types.BOOL, false,  0, 4, Pin.PinType.Parametrizable));
			B.Pins.Add(new Pin("Ec",			Pin.Types.BOOL, false,	3, 5, Pin.PinType.Parametrizable));			
			B.Pins.Add(new Pin("Y1",			Pin.Types.BOOL,	true,	0, 6, Pin.PinType.Parametrizable));
			B.Pins.Add(new Pin("Y2",			Pin.Types.BOOL,	true,	1, 6, Pin.PinType.Parametrizable));
			B.Pins.Add(new Pin("Y3",			Pin.Types.BOOL,	true,	2, 6, Pin.PinType.Parametrizable));
			B.Pins.Add(new Pin("Y4",			Pin.Types.BOOL,	true,	3, 6, Pin.PinType.Parametrizable));	

		

			//INV
			Pin Pt = B.GetPin("Inv");
			// Inv gets its own labels, DIR for 0 and INV for 1, with no unit.
			Pt.EU = "";
			Pt.ZeroText = "DIR";
			Pt.OneText = "INV";

			B.BlockShape = BlockShapes.ROnOffBlock;
			B.Name	= "ROnOff?";
			B.ImageResource = "IMG_ROnOff"; 

			B.Steps = 1;

			B.GetPin("Ec").Hide = true;
			B.GetPin("Xp").Hide = true;
			B.GetPin("Xc").Hide = true;

			return B;
		}


		/// <summary>
		/// Lists four properties by buffer offset. Xp and D are in the setpoint area at offsets 0
		/// and 2; Err and Xwp are read-only in the working buffer at offsets 3 and 5. These offsets
		/// must stay in step with GenerateHMINode and the Sp and Bp properties.
		/// </summary>
		public override ArrayList GetProperties()
		{
			ArrayList Ret = new ArrayList();

			Property	P;

			//CFG_V00

			// Setpoints
			P = new Property();
			P.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			P.Name = "Xp";
			P.Address = 0;
			P.Type = Pin.Types.REAL;
			P.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_XP");
			Ret.Add(P);	

			P = new Property();
			P.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			P.Name = "D";
			P.Address = 2;
			P.Type = Pin.Types.REAL;
			P.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_BP");
			Ret.Add(P);	

			// Configuration Buffer

			P = new Property();
			P.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
			P.Name = "Err";
			P.Address = 3;
			P.Type = Pin.Types.REAL;
			P.ReadOnly = true;
			P.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_ERROR");
			Ret.Add(P);	

			P = new Property();
			P.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
			P.Name = "Xwp";
			P.Address = 5;
			P.Type = Pin.Types.REAL;
			P.ReadOnly = true;
			P.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_XWP");
			Ret.Add(P);	

			return Ret;
		}

		

		/// <summary>
		/// Writes the current pin addresses and bit masks into the configuration buffer. Hidden
		/// optional pins are given dummy addresses and bits first, and these are stored on the pins
		/// themselves. The method reads Steps and the pins' Hide flags, so both must be set before
		/// it runs.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer()
		{
			//
			// asignar X
			//
			this.X			= GetPin("X").AbsoluteAddress;


			//
			// Campos para asignar masks, ..
			//

			MaskY1	= 0x00;
			// The output slots are reset first. Slots for unused steps end with address 0 and,
			// because the Mask setters shift, mask 0x01 (1 << 0).
			MaskY2	= 0x00;
			MaskY3	= 0x00;
			MaskY4	= 0x00;
			Y1		= 0x00;
			Y2		= 0x00;
			Y3		= 0x00;
			Y4		= 0x00;

			Pin R;
			// Fills one output slot per step; for example, Steps = 2 fills Y1 and Y2 and leaves Y3
			// and Y4 at the reset values.
			if (this.Steps >= 1)
			{
				R = GetPin("Y1");
				Y1 = R.AbsoluteAddress;
				MaskY1	= R.Bit;	
			}
			if (this.Steps >= 2)
			{
				R = GetPin("Y2");
				Y2 = R.AbsoluteAddress;
				MaskY2	= R.Bit;			
			}
			if (this.Steps >= 3)
			{
				R = GetPin("Y3");
				Y3 = R.AbsoluteAddress;
				MaskY3	= R.Bit;	
			}
			if (this.Steps >= 4)
			{
				R = GetPin("Y4");
				Y4 = R.AbsoluteAddress;
				MaskY4	= R.Bit;		
			}
			

			// The Inv pin's address and bit fill the Action slot (bytes 29–32).
			Action = GetPin("Inv").AbsoluteAddress;
			MaskAction = GetPin("Inv").Bit;

			//
			// campos de "Xp"
			// Lo más habitual es que esté en modo consigna.
			//

			Pin xp = GetPin("Xp");
			// If Xp is hidden, flag bit 1 of byte 8 is cleared and Xp points at the dummy zero
			// address, so the value is edited through the setpoints buffer. If Xp is connected,
			// the bit is set and the pin's own address is used.
			if (xp.Hide)
			{
				//
				// bit de configuracion
				//
				this.PrimitiveModule.ConfigurationBuffer[8] &= 0xFD;

				// Storing the dummy address on the pin means later reads of the pin see the same
				// address as the buffer.
				xp.AbsoluteAddress = CodeBlock.DummyShortZeroAddress;
				Xp = xp.AbsoluteAddress;

			}
			else
			{
				//
				// bit de configuracion
				//
				this.PrimitiveModule.ConfigurationBuffer[8] |= 0x02;

				Xp = xp.AbsoluteAddress;
				
			}

			//
			// campo para asignar toda la informacion relativa a EC
			// si es necesario( centrales )
			//
			
			

			Pin ec = GetPin("Ec");
			Pin xc = GetPin("Xc");

			// There are three cases. If both pins are hidden, Ec gets a dummy false bit and Xc the
			// dummy zero address. If only Ec is hidden, Ec gets a dummy true bit and Xc keeps its
			// real address. Otherwise both pins' own addresses are used, including a visible Ec
			// with a hidden Xc.
			if (ec.Hide && xc.Hide)
			{
				ec.AbsoluteAddress = CodeBlock.DummyFalseAddress;
				ec.Bit =	CodeBlock.DummyFalseBit;
				xc.AbsoluteAddress = CodeBlock.DummyShortZeroAddress;

				Ec = ec.AbsoluteAddress;
				MaskEc		= ec.Bit;		
				
				Xc = xc.AbsoluteAddress;
			}
			else if (ec.Hide && !xc.Hide)
			{
				ec.AbsoluteAddress = CodeBlock.DummyTrueAddress;
				ec.Bit =	CodeBlock.DummyTrueBit;

				Ec = ec.AbsoluteAddress;
				MaskEc		= ec.Bit;		
				
				Xc = xc.AbsoluteAddress;
			}
			else
			{
				Ec = ec.AbsoluteAddress;
				MaskEc		= ec.Bit;		
				
				Xc = xc.AbsoluteAddress;
			}

		
			//
			// campo E
			//

			Pin e = GetPin("E");
			// A hidden E is replaced by the dummy true address and bit before they are written to
			// bytes 10–13.
			if (e.Hide)
			{
				e.AbsoluteAddress = CodeBlock.DummyTrueAddress;
				e.Bit =	CodeBlock.DummyTrueBit;				
			}
			this.E			= e.AbsoluteAddress;
			MaskE			= e.Bit;
		



		}

				/// <summary>
				/// Calls SketchBlock.FillPinByPin with the X pin for Xp and Xc, and for each pin
				/// that Xp or Xc yields when enumerated. For each of those pins whose parent block
				/// is not this one, it then calls FillPinsbyHMI on that parent.
				/// </summary>
				public override void FillPinsbyHMI()
		{
			// X
			Pin X_Pin = GetPin("X");

			// Xp
			Pin xp = GetPin("Xp");
			SketchBlock.FillPinByPin(xp,X_Pin);
		
			foreach(Pin T in xp)
			{
				SketchBlock.FillPinByPin(T,X_Pin);

				// The check skips this block, so the method does not call itself again for its own
				// pins.
				if (T.Parent != this)
				{
					T.Parent.FillPinsbyHMI();
				}
			}

			// Xc
			Pin xc = GetPin("Xc");

			SketchBlock.FillPinByPin(xc,X_Pin);

			foreach(Pin T in xc)
			{
				SketchBlock.FillPinByPin(T,X_Pin);

				if (T.Parent != this)
				{
					T.Parent.FillPinsbyHMI();
				}
			}

		}


	}
}
