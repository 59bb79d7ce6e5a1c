/*
 * Configures move-memory function blocks by packing their pin addresses and bit masks into the
 * PrimitiveModule.ConfigurationBuffer byte array. MoveDataType keeps the block kind in bits 2 to 5
 * of byte 0. Setting it calls RebuildBuffers, which resizes the buffer to 9 bytes for MOVE and 18
 * for the other kinds. Write-only properties place 16-bit addresses, one-hot bit masks and a table
 * length at fixed offsets. CreateForLibrary builds a block with the pin set of one kind;
 * AnalyzePinAndFillCfgBuffer later reads those pins, fills the buffer and reports invalid table
 * sizes through App.AddError. SampleAndHoldBlockC reuses the same layout as a clocked move from X
 * to Y.
 */
using System;
using System.Collections;
using System.Text;

using RalroVio.Controls;
using System.Windows.Forms;
using LorleLor;
using LorleLor.Serialization;

namespace PLCSketch
{
	/// <summary>
	/// Buffer layout used by the setters below: byte 0 holds the kind in bits 2 to 5 and the
	/// word-size flag in bit 0. E's address and mask use bytes 1-2 and 3, X's address 4-5, Y's
	/// address 6-7 and the table length byte 8. The clock uses 9-10 and 11, S1 uses 12-14 and S2
	/// uses 15-17, so the 9-byte MOVE buffer ends at the table length.
	/// </summary>
	[FileVersion("CFG_V01")]
	public class MoveDataBlockC : CodeBlockc
	{
		/// <summary>
		/// Byte 0 of the new 18-byte buffer is zero, which MoveDataType reads back as MOVE even
		/// though MOVE otherwise uses 9 bytes. The size is corrected the next time RebuildBuffers
		/// runs.
		/// </summary>
		public MoveDataBlockC()
		{	
			PrimitiveModule.ConfigurationBuffer=new byte[18];
		
			Mask=0;
			MaskAddress=0;
			Cycles=0;
			QuantumTime=0;
			StackSegment=0;
			PrimitiveModule.ISC=7;
			
			// Help1 and Help2 name the same pages SampleAndHoldBlockC sets, and Help3 is left
			// empty.
			Help1="intro_movememory.htm";
			Help2="configuration_movememory.htm";
			Help3="";
		

		}
	
		/// <summary>
		/// The four work-buffer overrides give the same answers for every kind: a variable work
		/// buffer of 6 bytes, and a variable backup work buffer of length 0.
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
			return 6;
		}
		public override int LenVariableBackupWorkBuffer() 
		{
			return 0;
		}

		/// <summary>
		/// Resizes the configuration buffer to the length the current kind needs, copying the
		/// leading bytes. Because the kind is read from byte 0, the kind bits must be written
		/// before calling. For example, switching an 18-byte MOVECLOCKED buffer to MOVE keeps bytes
		/// 0 to 8 and drops the clock and S1/S2 fields; switching back gives zeros at 9 to 17 until
		/// AnalyzePinAndFillCfgBuffer refills them.
		/// </summary>
		protected void RebuildBuffers() 
		{
			int newBufferLen=0;

			if(MoveDataType==MoveDataBlockC.MoveDataTypes.MOVECLOCKED
				|| MoveDataType==MoveDataBlockC.MoveDataTypes.MOVECLOCKEDONE
				|| MoveDataType==MoveDataBlockC.MoveDataTypes.TABLESEQUENCER
				|| MoveDataType==MoveDataBlockC.MoveDataTypes.FILLER)
			{
				newBufferLen=18;
			}
			else
			{	// MOVE
				newBufferLen=9;
			}

			byte[] newBuffer=new byte[newBufferLen];
			if(PrimitiveModule.ConfigurationBuffer!=null) 
			{
				for(int i=0;i<newBufferLen;i++) 
				{
					// The bound check covers growing: indexes past the old length keep the zero
					// that new byte[] provides.
					if(i<PrimitiveModule.ConfigurationBuffer.Length)
						newBuffer[i]=PrimitiveModule.ConfigurationBuffer[i];
				}
			}

			PrimitiveModule.ConfigurationBuffer=newBuffer;
		}

		/// <summary>
		/// The kind is the pattern in bits 2 to 5 (mask 0x3C) of byte 0; other bits, such as the
		/// word flag in bit 0, do not affect it. Patterns other than the five listed, for example
		/// 0x08, read back as MOVE.
		/// </summary>
		public MoveDataTypes MoveDataType {
			get {
				if((PrimitiveModule.ConfigurationBuffer[0] & 0x3C) == 0)		return MoveDataTypes.MOVE;
				if((PrimitiveModule.ConfigurationBuffer[0] & 0x3C) == 0x24)		return MoveDataTypes.MOVECLOCKED;
				if((PrimitiveModule.ConfigurationBuffer[0] & 0x3C) == 0x4)		return MoveDataTypes.MOVECLOCKEDONE;
				if((PrimitiveModule.ConfigurationBuffer[0] & 0x3C) == 0xC)		return MoveDataTypes.TABLESEQUENCER;
				if((PrimitiveModule.ConfigurationBuffer[0] & 0x3C) == 0x14)		return MoveDataTypes.FILLER;
				return MoveDataTypes.MOVE;
			}
		
			set {
				// 195 is 0xC3, which clears bits 2 to 5 so the old kind code cannot mix with the
				// new one, while the word flag and bits 6 and 7 survive. For example, 0x25
				// (MOVECLOCKED with the word flag) set to FILLER becomes 0x01 and then 0x15.
				PrimitiveModule.ConfigurationBuffer[0]&=195;
				switch(value) {
					case MoveDataBlockC.MoveDataTypes.MOVE:
						PrimitiveModule.ConfigurationBuffer[0]|=0;
						break;
					case MoveDataBlockC.MoveDataTypes.MOVECLOCKED:
						PrimitiveModule.ConfigurationBuffer[0]|=0x24;
						break;
					case MoveDataBlockC.MoveDataTypes.MOVECLOCKEDONE:
						PrimitiveModule.ConfigurationBuffer[0]|=0x4;
						break;
					case MoveDataBlockC.MoveDataTypes.TABLESEQUENCER:
						PrimitiveModule.ConfigurationBuffer[0]|=0xC;
						break;
					case MoveDataBlockC.MoveDataTypes.FILLER:
						PrimitiveModule.ConfigurationBuffer[0]|=0x14;
						break;
				}

				// The resize comes after the code is written, because RebuildBuffers picks the
				// length by reading the kind back.
				RebuildBuffers();
			}
		}

		/// <summary>
		/// The enum's numeric values are not what is stored; the setter maps each member to its own
		/// bit pattern in byte 0.
		/// </summary>
		public enum MoveDataTypes {MOVE,MOVECLOCKED,MOVECLOCKEDONE,TABLESEQUENCER,FILLER};

		/// <summary>
		/// Stores the low 16 bits of the address at bytes 1-2 in BitConverter's host byte order,
		/// which on a little-endian host puts the low byte first: 0x1234 gives 0x34, then 0x12.
		/// Higher bits are dropped. The other Address setters do the same at their own offsets.
		/// </summary>
		public int AddressE {
			set {
				byte[] myBytes;int offset;
				offset=1;myBytes=System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[offset]=myBytes[0];
				PrimitiveModule.ConfigurationBuffer[offset+1]=myBytes[1];
			}
		}
		/// <summary>
		/// Turns a bit index into a one-hot mask: index 3 stores 0x08. Indexes of 8 or more shift
		/// past the byte and store 0. MaskCLK, MaskS1 and MaskS2 encode the same way.
		/// </summary>
		public byte MaskE {
			set {
				PrimitiveModule.ConfigurationBuffer[3]=(byte)(1<<value);
			}
		}

		/// <summary>
		/// Offsets 9 to 17 exist only in the 18-byte buffer, so the clock, S1 and S2 setters must
		/// not be used while the kind is MOVE.
		/// </summary>
		public int AddressCLK {
			set {
				byte[] myBytes;int offset;
				offset=9;myBytes=System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[offset]=myBytes[0];
				PrimitiveModule.ConfigurationBuffer[offset+1]=myBytes[1];
			}
		}
		public byte MaskCLK {
			set {
				PrimitiveModule.ConfigurationBuffer[11]=(byte)(1<<value);
			}
		}
		
		/// <summary>
		/// For the three move kinds, X takes TBLX and Y takes TBLY. TABLESEQUENCER puts TBL here,
		/// while FILLER puts its X pin here and TBL in AddressY.
		/// </summary>
		public int AddressX {
			set {
				byte[] myBytes;int offset;
				offset=4;myBytes=System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[offset]=myBytes[0];
				PrimitiveModule.ConfigurationBuffer[offset+1]=myBytes[1];
			}
		}
		public int AddressY {
			set {
				byte[] myBytes;int offset;
				offset=6;myBytes=System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[offset]=myBytes[0];
				PrimitiveModule.ConfigurationBuffer[offset+1]=myBytes[1];
			}
		}

		public int AddressS1 {
			set {
				byte[] myBytes;int offset;
				offset=12;myBytes=System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[offset]=myBytes[0];
				PrimitiveModule.ConfigurationBuffer[offset+1]=myBytes[1];
			}
		}
		public byte MaskS1 {
			set {
				PrimitiveModule.ConfigurationBuffer[14]=(byte)(1<<value);
			}
		}

		public int AddressS2 {
			set {
				byte[] myBytes;int offset;
				offset=15;myBytes=System.BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[offset]=myBytes[0];
				PrimitiveModule.ConfigurationBuffer[offset+1]=myBytes[1];
			}
		}
		public byte MaskS2 {
			set {
				PrimitiveModule.ConfigurationBuffer[17]=(byte)(1<<value);
			}
		}

		
		/// <summary>
		/// Holds the table size in bytes, not elements. Callers check the range before the byte
		/// cast, since values over 255 would wrap.
		/// </summary>
		public byte TableLen{
			set {
				int offsetStart;
				offsetStart=8; PrimitiveModule.ConfigurationBuffer[offsetStart]=value;
			}
		}
	

		/// <summary>
		/// Fills the buffer from the block's pins for the current kind. RebuildBuffers runs first
		/// so that offsets up to 17 exist for the clocked kinds. Masking byte 0 with 252 (0xFC)
		/// clears bits 0 and 1 but keeps the kind, so the word flag is recomputed from the current
		/// pin type on each run. An invalid table size is reported and leaves the previous address
		/// and length bytes in place; it does not stop the method.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer() 
		{
			RebuildBuffers();
			QuantumTime=0;
			PrimitiveModule.ConfigurationBuffer[0]&=252;
            int maxTblValue;
			Pin E;
			E=GetPin("E");
			// E or Negative E
			if(E.Hide) 							
			{ 
				// A hidden enable is pointed at CodeBlock.DummyTrueAddress and DummyTrueBit,
				// written both into the buffer and back onto the pin so the two agree.
				AddressE = CodeBlock.DummyTrueAddress; MaskE=CodeBlock.DummyTrueBit;
				E.AbsoluteAddress = CodeBlock.DummyTrueAddress; E.Bit=CodeBlock.DummyTrueBit;
			}
			else 
			{ 
				AddressE = E.AbsoluteAddress; MaskE=E.Bit;
			}

			// X,Y
			//------------------------------
			switch(MoveDataType) {
				default:
					return;
				
				case MoveDataTypes.MOVE:
					{
                        Pin TBLX;
                        Pin TBLY;
						TBLX=GetPin("TBLX");
						TBLY=GetPin("TBLY");
						maxTblValue=10;

						// MOVE accepts equal TBLX and TBLY sizes of 1 to 10 bytes. With TBLX at 12
						// bytes, the too-long error names 10; with sizes of 4 and 6 bytes, or with
						// TBLX at 0, the mismatch error is raised instead.
						if(TBLX.ByteLen > 0 && TBLX.ByteLen <= maxTblValue && TBLX.ByteLen == TBLY.ByteLen) 
						{ 
							TableLen=(byte)TBLX.ByteLen; 
							AddressX = TBLX.AbsoluteAddress;AddressY=TBLY.AbsoluteAddress;
							// Unlike the clocked kinds, MOVE sets the word flag only when the
							// sizes pass.
							if((TBLX.Type & Pin.Types.Values) == Pin.Types.Word || (TBLX.Type & Pin.Types.Values) == Pin.Types.DWord)
								PrimitiveModule.ConfigurationBuffer[0]|=1;
							break;
						}
						else
						{
							// Only TBLX's length picks the message, so a TBLY longer than 10 with
							// a valid TBLX is reported as a mismatch.
							if(TBLX.ByteLen > maxTblValue) 
								App.AddError(new Error(string.Format(App.Resources.GetString("REBUILD_ERROR_ARRAYTOOLONG"), maxTblValue.ToString()),string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"),((Program)Diagram.Parent).PLC.Name,((Program)Diagram.Parent).PLC.Code,((Program)Diagram.Parent).Name,Diagram.Name),new FBDMessageFinder(TBLX.PinLocation,((Program)Diagram.Parent).PLC.Name,((Program)Diagram.Parent).Name,Diagram.Name)));
							else
								App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_ARRAYMISMATCH"),string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"),((Program)Diagram.Parent).PLC.Name,((Program)Diagram.Parent).PLC.Code,((Program)Diagram.Parent).Name,Diagram.Name),new FBDMessageFinder(TBLX.PinLocation,((Program)Diagram.Parent).PLC.Name,((Program)Diagram.Parent).Name,Diagram.Name)));
						}
						break;
					}
				
				case MoveDataTypes.MOVECLOCKED:
					{
                        Pin Start;
                        Pin TBLX;
                        Pin TBLY;
                        Pin S1;
                        Pin S2;
						// CLK
						Start=GetPin("START");
						// MOVECLOCKED takes its clock from the START pin. A hidden clock puts the
						// dummy true address and bit only into the buffer; unlike E, S1 and S2,
						// the pin keeps its own address.
						if(Start.Hide) 
						{ AddressCLK = CodeBlock.DummyTrueAddress; MaskCLK=CodeBlock.DummyTrueBit;}
						else 
						{ AddressCLK = Start.AbsoluteAddress; MaskCLK=Start.Bit;}

						TBLX=GetPin("TBLX");
						TBLY=GetPin("TBLY");
						if((TBLX.Type & Pin.Types.Values) == Pin.Types.Word || (TBLX.Type & Pin.Types.Values) == Pin.Types.DWord)
							PrimitiveModule.ConfigurationBuffer[0]|=1;

						// S1
						S1=GetPin("S1");
						// Hidden S1 and S2 are handled like E: the dummy true address and bit go
						// into the buffer and onto the pin.
						if(S1.Hide) 
						{ 
							AddressS1 = CodeBlock.DummyTrueAddress;MaskS1=CodeBlock.DummyTrueBit;
							S1.AbsoluteAddress = CodeBlock.DummyTrueAddress; S1.Bit=CodeBlock.DummyTrueBit;
						}
						else 
						{ 
							AddressS1 = S1.AbsoluteAddress;MaskS1=S1.Bit; 
						}
						// S2
						S2=GetPin("S2");
						if(S2.Hide) 
						{ 
							AddressS2 = CodeBlock.DummyTrueAddress; MaskS2=CodeBlock.DummyTrueBit;
							S2.AbsoluteAddress = CodeBlock.DummyTrueAddress; S2.Bit=CodeBlock.DummyTrueBit;
						}
						else 
						{ 
							AddressS2 = S2.AbsoluteAddress; MaskS2=S2.Bit; 
						}

						TBLX=GetPin("TBLX");
						TBLY=GetPin("TBLY");
						maxTblValue=10;
						// The same 1-to-10-byte rule and messages apply as for MOVE, but here the
						// word flag was already set above, whether or not the sizes pass.
						if(TBLX.ByteLen > 0 && TBLX.ByteLen <= maxTblValue && TBLX.ByteLen == TBLY.ByteLen) 
						{ 
							TableLen=(byte)TBLX.ByteLen; 
							AddressX = TBLX.AbsoluteAddress;AddressY=TBLY.AbsoluteAddress;
						}
						else
						{
							if(TBLX.ByteLen > maxTblValue) 
								App.AddError(new Error(string.Format(App.Resources.GetString("REBUILD_ERROR_ARRAYTOOLONG"), maxTblValue.ToString()),string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"),((Program)Diagram.Parent).PLC.Name,((Program)Diagram.Parent).PLC.Code,((Program)Diagram.Parent).Name,Diagram.Name),new FBDMessageFinder(TBLX.PinLocation,((Program)Diagram.Parent).PLC.Name,((Program)Diagram.Parent).Name,Diagram.Name)));
							else
								App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_ARRAYMISMATCH"),string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"),((Program)Diagram.Parent).PLC.Name,((Program)Diagram.Parent).PLC.Code,((Program)Diagram.Parent).Name,Diagram.Name),new FBDMessageFinder(TBLX.PinLocation,((Program)Diagram.Parent).PLC.Name,((Program)Diagram.Parent).Name,Diagram.Name)));
						}
						break;
					}
				
				case MoveDataTypes.MOVECLOCKEDONE:
					{
                        Pin CLK;
                        Pin TBLX;
                        Pin TBLY;
                        Pin S1;
                        Pin S2;
						// CLK
						CLK=GetPin("CLK");
						// MOVECLOCKEDONE differs from MOVECLOCKED in reading its clock from a pin
						// named CLK and in its table limit.
						if(CLK.Hide) 
						{ AddressCLK = CodeBlock.DummyTrueAddress; MaskCLK=CodeBlock.DummyTrueBit;}
						else 
						{ AddressCLK = CLK.AbsoluteAddress; MaskCLK=CLK.Bit;}
					
						TBLX=GetPin("TBLX");
						TBLY=GetPin("TBLY");
						if((TBLX.Type & Pin.Types.Values) == Pin.Types.Word || (TBLX.Type & Pin.Types.Values) == Pin.Types.DWord)
							PrimitiveModule.ConfigurationBuffer[0]|=1;
					
						// S1
						S1=GetPin("S1");
						if(S1.Hide) 
						{ 
							AddressS1 = CodeBlock.DummyTrueAddress;MaskS1=CodeBlock.DummyTrueBit;
							S1.AbsoluteAddress = CodeBlock.DummyTrueAddress; S1.Bit=CodeBlock.DummyTrueBit;
						}
						else 
						{ 
							AddressS1 = S1.AbsoluteAddress;MaskS1=S1.Bit; 
						}
						// S2
						S2=GetPin("S2");
						if(S2.Hide) 
						{ 
							AddressS2 = CodeBlock.DummyTrueAddress; MaskS2=CodeBlock.DummyTrueBit;
							S2.AbsoluteAddress = CodeBlock.DummyTrueAddress; S2.Bit=CodeBlock.DummyTrueBit;
						}
						else 
						{ 
							AddressS2 = S2.AbsoluteAddress; MaskS2=S2.Bit; 
						}

                        TBLX = GetPin("TBLX");
                        TBLY = GetPin("TBLY");
						// The limit here is 255, the most TableLen's byte can hold. Any failure,
						// including a zero-length or 300-byte TBLX, gives the mismatch message.
						if(TBLX.ByteLen > 0 && TBLX.ByteLen <= 255 && TBLX.ByteLen == TBLY.ByteLen)
						{ 
							TableLen=(byte)TBLX.ByteLen; 
							AddressX = TBLX.AbsoluteAddress;AddressY=TBLY.AbsoluteAddress;
						}
						else
							App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_ARRAYMISMATCH"),string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"),((Program)Diagram.Parent).PLC.Name,((Program)Diagram.Parent).PLC.Code,((Program)Diagram.Parent).Name,Diagram.Name),new FBDMessageFinder(TBLX.PinLocation,((Program)Diagram.Parent).PLC.Name,((Program)Diagram.Parent).Name,Diagram.Name)));
					
						break;
					}
				
				case MoveDataTypes.TABLESEQUENCER:
					{
                        Pin CLK;
                        Pin TBL;
                        Pin Y;
                        Pin S1;
                        Pin S2;
						// CLK
						CLK=GetPin("CLK");
						if(CLK.Hide) 
						{ AddressCLK = CodeBlock.DummyTrueAddress; MaskCLK=CodeBlock.DummyTrueBit;}
						else 
						{ AddressCLK = CLK.AbsoluteAddress; MaskCLK=CLK.Bit;}

						TBL=GetPin("TBL");
						// The word flag follows TBL's type alone; the Y pin's type is not
						// consulted.
						if((TBL.Type & Pin.Types.Values) == Pin.Types.Word || (TBL.Type & Pin.Types.Values) == Pin.Types.DWord)
							PrimitiveModule.ConfigurationBuffer[0]|=1;

						// S1
						S1=GetPin("S1");
						if(S1.Hide) 
						{ 
							AddressS1 = CodeBlock.DummyTrueAddress;MaskS1=CodeBlock.DummyTrueBit;
							S1.AbsoluteAddress = CodeBlock.DummyTrueAddress; S1.Bit=CodeBlock.DummyTrueBit;
						}
						else 
						{ 
							AddressS1 = S1.AbsoluteAddress;MaskS1=S1.Bit; 
						}
						// S2
						S2=GetPin("S2");
						if(S2.Hide) 
						{ 
							AddressS2 = CodeBlock.DummyTrueAddress; MaskS2=CodeBlock.DummyTrueBit;
							S2.AbsoluteAddress = CodeBlock.DummyTrueAddress; S2.Bit=CodeBlock.DummyTrueBit;
						}
						else 
						{ 
							AddressS2 = S2.AbsoluteAddress; MaskS2=S2.Bit; 
						}

						TBL=GetPin("TBL");
						// Only TBL is sized: its address goes into the X slot and Y's address into
						// the Y slot. A TBL of 0 or more than 255 bytes gets the undefined-array
						// error.
						if(TBL.ByteLen > 0 && TBL.ByteLen <= 255) 
						{ 
							TableLen=(byte)TBL.ByteLen; 
							AddressX = TBL.AbsoluteAddress; Y=GetPin("Y");AddressY=Y.AbsoluteAddress;
						}
						else
							App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_ARRAYUNDFINED"),string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"),((Program)Diagram.Parent).PLC.Name,((Program)Diagram.Parent).PLC.Code,((Program)Diagram.Parent).Name,Diagram.Name),new FBDMessageFinder(TBL.PinLocation,((Program)Diagram.Parent).PLC.Name,((Program)Diagram.Parent).Name,Diagram.Name)));
					
						break;
					}

				case MoveDataTypes.FILLER:
					{
                        Pin CLK;
                        Pin TBL;
                        Pin X;
                        Pin S1;
                        Pin S2;
						// CLK
						CLK=GetPin("CLK");
						if(CLK.Hide) 
						{ AddressCLK = CodeBlock.DummyTrueAddress; MaskCLK=CodeBlock.DummyTrueBit;}
						else 
						{ AddressCLK = CLK.AbsoluteAddress; MaskCLK=CLK.Bit;}

						TBL=GetPin("TBL");
						if((TBL.Type & Pin.Types.Values) == Pin.Types.Word || (TBL.Type & Pin.Types.Values) == Pin.Types.DWord)
							PrimitiveModule.ConfigurationBuffer[0]|=1;

						// S1
						S1=GetPin("S1");
						if(S1.Hide) 
						{ 
							AddressS1 = CodeBlock.DummyTrueAddress;MaskS1=CodeBlock.DummyTrueBit;
							S1.AbsoluteAddress = CodeBlock.DummyTrueAddress; S1.Bit=CodeBlock.DummyTrueBit;
						}
						else 
						{ 
							AddressS1 = S1.AbsoluteAddress;MaskS1=S1.Bit; 
						}
						// S2
						S2=GetPin("S2");
						if(S2.Hide) 
						{ 
							AddressS2 = CodeBlock.DummyTrueAddress; MaskS2=CodeBlock.DummyTrueBit;
							S2.AbsoluteAddress = CodeBlock.DummyTrueAddress; S2.Bit=CodeBlock.DummyTrueBit;
						}
						else 
						{ 
							AddressS2 = S2.AbsoluteAddress; MaskS2=S2.Bit; 
						}

						TBL=GetPin("TBL");
						// FILLER reverses the slots compared with TABLESEQUENCER: TBL's address
						// goes into AddressY and the X pin's into AddressX, while TableLen still
						// comes from TBL.
						if(TBL.ByteLen > 0 && TBL.ByteLen <= 255) 
						{ 
							TableLen=(byte)TBL.ByteLen;
							AddressY = TBL.AbsoluteAddress; X=GetPin("X");AddressX=X.AbsoluteAddress;
						}
						else
							App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_ARRAYUNDFINED"),string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"),((Program)Diagram.Parent).PLC.Name,((Program)Diagram.Parent).PLC.Code,((Program)Diagram.Parent).Name,Diagram.Name),new FBDMessageFinder(TBL.PinLocation,((Program)Diagram.Parent).PLC.Name,((Program)Diagram.Parent).Name,Diagram.Name)));
					
						break;
					}
			}
		}

		/// <summary>
		/// Builds a library instance of the given kind, with its pin set and a buffer of the size
		/// RebuildBuffers would choose: 9 bytes for MOVE and 18 otherwise. The buffer must be
		/// assigned before MoveDataType, because the setter writes byte 0 and then calls
		/// RebuildBuffers, which here keeps the length. AnalyzePinAndFillCfgBuffer looks these pins
		/// up by name, so the names must match its GetPin calls.
		/// </summary>
		public static MoveDataBlockC CreateForLibrary(MoveDataTypes type)
		{
			MoveDataBlockC newInstance=new MoveDataBlockC();
			newInstance.Pins=new ArrayList();
			newInstance.Pins.Clear();
			// E is added for every kind. Each case then adds its own clock, table and S1/S2 pins;
			// MOVE has no clock or S1/S2.
			newInstance.Pins.Add(new Pin("E",Pin.Types.Bool, false,3,0));
			switch(type) {
				case MoveDataTypes.MOVE:
					newInstance.Pins.Add(new Pin("TBLX",Pin.Types.Word|Pin.Types.Array, false,0,0));
				    newInstance.Pins.Add(new Pin("TBLY",Pin.Types.Word|Pin.Types.Array, true,0,3));
				    // HaveToConnect is set on TBLY for the three move kinds, and on TBL for
				    // TABLESEQUENCER and FILLER.
				    newInstance.GetPin("TBLY").HaveToConnect=true;
					newInstance.Name="Move?";
					newInstance.PrimitiveModule.ConfigurationBuffer=new byte[9];
					break;
				case MoveDataTypes.MOVECLOCKED:
					newInstance.Pins.Add(new Pin("START",Pin.Types.Bool, false,2,0,Pin.PinType.ClockPin));
					newInstance.Pins.Add(new Pin("TBLX",Pin.Types.Word|Pin.Types.Array, false,0,0));
				    newInstance.Pins.Add(new Pin("TBLY",Pin.Types.Word|Pin.Types.Array, true,0,3));
				    newInstance.GetPin("TBLY").HaveToConnect=true;
					newInstance.Pins.Add(new Pin("S1",Pin.Types.Bool, true,2,3));
					newInstance.Pins.Add(new Pin("S2",Pin.Types.Bool, true,3,3));
					newInstance.Name="Move?";
					newInstance.PrimitiveModule.ConfigurationBuffer=new byte[18];
					break;
				case MoveDataTypes.MOVECLOCKEDONE:
					newInstance.Pins.Add(new Pin("CLK",Pin.Types.Bool, false,2,0,Pin.PinType.ClockPin));
					newInstance.Pins.Add(new Pin("TBLX",Pin.Types.Word|Pin.Types.Array, false,0,0));
				    newInstance.Pins.Add(new Pin("TBLY",Pin.Types.Word|Pin.Types.Array, true,0,3));
				    newInstance.GetPin("TBLY").HaveToConnect=true;
					newInstance.Pins.Add(new Pin("S1",Pin.Types.Bool, true,2,3));
					newInstance.Pins.Add(new Pin("S2",Pin.Types.Bool, true,3,3));
					newInstance.Name="Move?";
					newInstance.PrimitiveModule.ConfigurationBuffer=new byte[18];
					break;
				case MoveDataTypes.TABLESEQUENCER:
					newInstance.Pins.Add(new Pin("CLK",Pin.Types.Bool, false,2,0,Pin.PinType.ClockPin));
					newInstance.Pins.Add(new Pin("TBL",Pin.Types.Word|Pin.Types.Array, false,0,0));
					newInstance.Pins.Add(new Pin("Y",Pin.Types.Word, true,0,3));
					newInstance.Pins.Add(new Pin("S1",Pin.Types.Bool, true,2,3));
					newInstance.Pins.Add(new Pin("S2",Pin.Types.Bool, true,3,3));
				    newInstance.GetPin("TBL").HaveToConnect=true;
					newInstance.Name="TableSequencer?";
					newInstance.PrimitiveModule.ConfigurationBuffer=new byte[18];
					break;
				case MoveDataTypes.FILLER:
					newInstance.Pins.Add(new Pin("CLK",Pin.Types.Bool, false,2,0,Pin.PinType.ClockPin));
					newInstance.Pins.Add(new Pin("X",Pin.Types.Word, false,0,0));
				    newInstance.Pins.Add(new Pin("TBL",Pin.Types.Word|Pin.Types.Array, true,0,3));
					newInstance.Pins.Add(new Pin("S1",Pin.Types.Bool, true,2,3));
					newInstance.Pins.Add(new Pin("S2",Pin.Types.Bool, true,3,3));
				    newInstance.GetPin("TBL").HaveToConnect=true;
					newInstance.Name="Filler?";
					newInstance.PrimitiveModule.ConfigurationBuffer=new byte[18];
					break;
			}
			newInstance.MoveDataType=type;
			newInstance.BlockShape=Drawable.BlockShapes.CB_CENTERNEGEDGE;

			return newInstance;
		}
	} // class
	
	[FileVersion("CFG_V01")]
	public class SampleAndHoldBlockC : MoveDataBlockC
	{
		/// <summary>
		/// The MoveDataBlockC constructor runs first, so these assignments repeat its settings.
		/// What this constructor adds is ImageResource and a fresh 18-byte buffer.
		/// </summary>
		public SampleAndHoldBlockC()
		{	
			ImageResource="IMG_SH";

			PrimitiveModule.ConfigurationBuffer=new byte[18];
			
			Mask=0;
			MaskAddress=0;
			Cycles=0;
			QuantumTime=0;
			StackSegment=0;
			PrimitiveModule.ISC=7;

			
			Help1="intro_movememory.htm";
			Help2="configuration_movememory.htm";
			Help3="";
		}

		/// <summary>
		/// Builds a sample-and-hold block from the fixed pin set E, S, X, Y, S1 and S2. E is
		/// hidden, so analysis ties it to the dummy true address and bit, while S1 and S2 are made
		/// visible. The 18-byte buffer is needed because the chosen kind writes the clock and S1/S2
		/// fields.
		/// </summary>
		public static SampleAndHoldBlockC CreateForLibrary()
		{
			SampleAndHoldBlockC newInstance=new SampleAndHoldBlockC();
			newInstance.Pins=new ArrayList();
			newInstance.Pins.Clear();
			newInstance.Pins.Add(new Pin("E",Pin.Types.Bool, false,3,0));
			newInstance.Pins.Add(new Pin("S",Pin.Types.Bool, false,2,0,Pin.PinType.ClockPin));
			newInstance.Pins.Add(new Pin("X",Pin.Types.Word, false,0,0));
			newInstance.Pins.Add(new Pin("Y",Pin.Types.Word, true,0,3));
			newInstance.Pins.Add(new Pin("S1",Pin.Types.Bool, true,2,3));
			newInstance.Pins.Add(new Pin("S2",Pin.Types.Bool, true,3,3));

			newInstance.GetPin("E").Hide=true;

			newInstance.GetPin("S1").Hide=false;
			newInstance.GetPin("S2").Hide=false;

			newInstance.Name="SH?";
			newInstance.ImageResource="IMG_SH";

			newInstance.PrimitiveModule.ConfigurationBuffer=new byte[18];
			// The block is encoded as a clocked move, so the firmware treats it exactly like
			// MOVECLOCKED with a table of one element.
			newInstance.MoveDataType=MoveDataTypes.MOVECLOCKED;
			newInstance.BlockShape=Drawable.BlockShapes.CB_CENTERNEGEDGE;

			return newInstance;
		}

		/// <summary>
		/// This does not check pin sizes. The length is X's byte length, and the word-size flag comes
		/// from X's type alone.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer() 
		{
			// This is the same preparation as in the base method: MOVECLOCKED keeps the buffer at
			// 18 bytes, and bits 0 and 1 of byte 0 are cleared before the word flag is recomputed.
			RebuildBuffers();
			QuantumTime=0;
			PrimitiveModule.ConfigurationBuffer[0]&=252;

			Pin E;
			E=GetPin("E");
			// E or Negative E
			if(E.Hide) 							
			{ 
				AddressE = CodeBlock.DummyTrueAddress; MaskE=CodeBlock.DummyTrueBit;
				E.AbsoluteAddress = CodeBlock.DummyTrueAddress; E.Bit=CodeBlock.DummyTrueBit;
			}
			else 
			{ 
				AddressE = E.AbsoluteAddress; MaskE=E.Bit;
			}

			// X,Y
			//------------------------------
			Pin X;
			Pin Y;
			Pin S1;
			Pin S2;

			// CLK
			X=GetPin("S");
			// The local X first holds the S pin, which supplies the clock address and mask, and is
			// then reused for the X pin.
			if(X.Hide) 
			{ AddressCLK = CodeBlock.DummyTrueAddress; MaskCLK=CodeBlock.DummyTrueBit;}
			else 
			{ AddressCLK = X.AbsoluteAddress; MaskCLK=X.Bit;}

			X=GetPin("X");
			Y=GetPin("Y");
			// Word and DWord set bit 0 of byte 0; any other type, such as a Bool X, leaves it
			// clear.
			if((X.Type & Pin.Types.Values) == Pin.Types.Word || (X.Type & Pin.Types.Values) == Pin.Types.DWord)
				PrimitiveModule.ConfigurationBuffer[0]|=1;

			// S1
			S1=GetPin("S1");
			if(S1.Hide) 
			{ 
				AddressS1 = CodeBlock.DummyTrueAddress;MaskS1=CodeBlock.DummyTrueBit;
				S1.AbsoluteAddress = CodeBlock.DummyTrueAddress; S1.Bit=CodeBlock.DummyTrueBit;
			}
			else 
			{ 
				AddressS1 = S1.AbsoluteAddress;MaskS1=S1.Bit; 
			}
			// S2
			S2=GetPin("S2");
			if(S2.Hide) 
			{ 
				AddressS2 = CodeBlock.DummyTrueAddress; MaskS2=CodeBlock.DummyTrueBit;
				S2.AbsoluteAddress = CodeBlock.DummyTrueAddress; S2.Bit=CodeBlock.DummyTrueBit;
			}
			else 
			{ 
				AddressS2 = S2.AbsoluteAddress; MaskS2=S2.Bit; 
			}

			X=GetPin("X");
			Y=GetPin("Y");
			// One element is copied, stored as its byte length like the other kinds, since Word
			// is 2 bytes.
			TableLen=(byte)X.ByteLen; 
			// X's and Y's addresses fill the same slots a clocked move uses for its two tables.
			AddressX = X.AbsoluteAddress;AddressY=Y.AbsoluteAddress;
		}
	} // class
} // namespace
