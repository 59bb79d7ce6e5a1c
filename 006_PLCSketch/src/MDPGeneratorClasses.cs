/*
 * Holds function blocks whose settings are packed into the byte array
 * PrimitiveModule.ConfigurationBuffer, plus a typed list of PLC objects. SerialBlockc sizes that
 * buffer and rebuilds its pins from a message count, while PopulatorBlockc and its two subclasses
 * rebuild their pins from a project structure type. In both cases AnalyzePinAndFillCfgBuffer then
 * copies each pin's absolute address, bit mask and length into fixed buffer offsets, so it needs
 * pins that already have addresses. AfterDeserialize restores Rows and Columns from the serialized
 * VarRows and VarColumns, so any code that resizes a block keeps both pairs in step.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Management;
using System.Text;
using System.Threading;
using LorleLor.Serialization;
using RalroVio.Controls;
using SelriVo.Icons;

namespace PLCSketch
{
	/// <summary>
	/// Description of SerialBlockc.
	/// </summary>
	[FileVersion("CFG_V01")]
	public class SerialBlockc:CodeBlockc{
		
		/// <summary>
		/// Serialized copies of Rows and Columns; AfterDeserialize copies them back, so resizing
		/// code must update these too.
		/// </summary>
		[BinSerializable(900)] public int VarRows;
		[BinSerializable(901)] public  int VarColumns;
		
		public override void AfterDeserialize()
		{
			Columns=VarColumns;
			Rows=VarRows;
			// Rebuilds the shape only after the grid size is restored, so it matches the saved
			// layout.
			CreateCompatibleShape();	
		}
		
		public bool EW_IsError{
			// Flag is bit 0x20 of byte 0; the setter clears it with 0xDF, its complement, so the
			// other bits of that byte are kept.
			get{return (PrimitiveModule.ConfigurationBuffer[0] & 0x20) == 0x20;}
			set{if (value) PrimitiveModule.ConfigurationBuffer[0] |= 0x20; else PrimitiveModule.ConfigurationBuffer[0] &= 0xDF;}
		}
			
		public bool NoFreeCOM{
			get{return (PrimitiveModule.ConfigurationBuffer[0] & 0x10) == 0x10;}
			set{if (value) PrimitiveModule.ConfigurationBuffer[0] |= 0x10; else PrimitiveModule.ConfigurationBuffer[0] &= 0xEF;}
		}
		
		public int NMessages{
			get{
				// The low three bits hold the count minus one, giving 1 to 8; for example a byte
				// 0x05 reads as 6 messages.
				return 1+(PrimitiveModule.ConfigurationBuffer[0]&0x7);
			}
			set
			{
				// Before the rebuild, the type, structure name and array length of each existing
				// data pin (X or Y) are saved in message order, so user choices survive a resize;
				// the loop still sees the old count because byte 0 is not yet rewritten.
				List<Pin.Types> orgTypes = new List<Pin.Types>();
				List<string> orgStructures = new List<string>();
				List<int> orgElementLenArray = new List<int>();
				Pin pin;
				for (int i=0;i<NMessages;i++)
				{
					pin = GetPin("X" + (i+1));
					if (pin==null){pin = GetPin("Y" + (i+1));}
					if (pin!=null)
					{
						orgTypes.Add(pin.Type);
						orgStructures.Add(pin.StructureName);
						orgElementLenArray.Add(pin.ElementLenArray);
					}
				}
				
				// Clears the three count bits and then stores value minus one; for example 3
				// messages are stored as 2.
				PrimitiveModule.ConfigurationBuffer[0] = (byte)(PrimitiveModule.ConfigurationBuffer[0] & 0xF8);
				PrimitiveModule.ConfigurationBuffer[0] |=  (byte)((value-1) & 0x7);
				byte[] newbuffer;
				// 12 header bytes plus one 15-byte record per message; one message gives 27 bytes,
				// the constructor's size. The copy keeps old settings up to the shorter length, so
				// growing pads new records with zeros and shrinking cuts off the last ones.
				newbuffer=new byte[12 + 15*value];//static part
				Array.Copy(PrimitiveModule.ConfigurationBuffer,newbuffer,Math.Min(PrimitiveModule.ConfigurationBuffer.Length,newbuffer.Length));
				PrimitiveModule.ConfigurationBuffer = newbuffer;
				
				// Connections are dropped before the pin list is emptied so no wire is left
				// pointing at a removed pin.
				DisconnectAll();
				if (Pins.Count>0) Pins.RemoveRange(0,Pins.Count);
				Pins.Add(new Pin("E", Pin.Types.Char,false,1,0,Pin.PinType.OutputByte));
				for(int i=0; i<value; i++)//X-msc starts
				{
					// Byte 1 of each record picks the data pin: 0x06, 0x10 or 0x67 give a
					// non-output X pin in column 0, any other value an output Y pin in column 6.
					// Rows are 2+3i, so message 0 uses rows 2–3 and message 1 rows 5–6.
					if((PrimitiveModule.ConfigurationBuffer[12+i*15+1]==0x06)||(PrimitiveModule.ConfigurationBuffer[12+i*15+1]==0x10)||(PrimitiveModule.ConfigurationBuffer[12+i*15+1]==0x67))
					{
						Pins.Add(new Pin("X"+(i+1),Pin.Types.Integer,false,2+i*2+i,0,Pin.PinType.OutputByte));
						pin = GetPin("X"+(i+1));
						if (i<orgTypes.Count)
						{
							pin.Type=orgTypes[i];
							pin.StructureName=orgStructures[i];
						}
					}
					else
					{
						Pins.Add(new Pin("Y"+(i+1),Pin.Types.Integer,true,2+i*2+i,6,Pin.PinType.OutputByte));
						pin = GetPin("Y"+(i+1));
						// Y pins may be left unconnected.
						pin.HaveToConnect=false;
						if (i<orgTypes.Count)
						{
							pin.Type=orgTypes[i];
							pin.StructureName=orgStructures[i];
							pin.ElementLenArray=orgElementLenArray[i];
						}
					}

					pin.Parent = this;
					
					// Writes the pin byte length at absolute offset 16+15*i. Each record then has
					// the type length at 17, the data address at 18–19, the S address at 20–21, S
					// mask at 22, EW address at 23–24 and EW mask at 25, all plus 15*i.
					PrimitiveModule.ConfigurationBuffer[11+i*15+5]=(byte)pin.ByteLen; //Length is updated when pin is connected
					
					
					// Bit 0x40 of the record's last byte (26+15*i) picks the pin type of the S
					// pin.
					Pins.Add(new Pin("S"+(i+1),Pin.Types.Char,false,3+i*2+i,0, ((PrimitiveModule.ConfigurationBuffer[12+i*15+14]&0x40)!=0 ? Pin.PinType.OutputByte : Pin.PinType.InputByte)));
					Pins.Add(new Pin("EW"+(i+1),Pin.Types.Char,true,3+i*2+i,6, Pin.PinType.OutputByte)); //Ei meghatározható a dinamikus mérettel

				}//X-msc ends

				LinkPins();
				VarColumns=Columns;
				// Three rows per message plus three; two messages give 9 rows.
				Rows=VarRows = 3+value*3;
				CreateCompatibleShape();
			}
		}
		
		public byte Counter{
			get{return PrimitiveModule.ConfigurationBuffer[1];}
			set{PrimitiveModule.ConfigurationBuffer[1]=value;}
		}
		public int AddressE{
			set{
				byte[] msc;
				int i=2;
				// Only the first two bytes that BitConverter returns are stored; on a
				// little-endian machine these are the low 16 bits, and higher bits are dropped.
				msc=BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[i]=msc[0];
				PrimitiveModule.ConfigurationBuffer[i+1]=msc[1];
			}
		}

		public byte MaskE{//71
			// Stores a one-bit mask; bit 3 gives 0x08, and 8 or more overflows the byte to 0.
			set{PrimitiveModule.ConfigurationBuffer[4]=(byte)(1<<value);}
		}

		public void SetAddressS(int value, int i){//72,74,76
			byte[] msc;
			// i is the zero-based message index; the S address is at 20 plus 15 per earlier
			// record.
			int j=20+15*i;
			msc=BitConverter.GetBytes(value);
			PrimitiveModule.ConfigurationBuffer[j]=msc[0];
			PrimitiveModule.ConfigurationBuffer[j+1]=msc[1];
		}

		public void SetMaskS(int value, int i){//73,75,77
			PrimitiveModule.ConfigurationBuffer[22+15*i]=(byte)(1<<value);
		}
		
		public void SetAddressEW(int value, int i){//82
			byte[] msc;
			int j=23+15*i;
			msc=BitConverter.GetBytes(value);
			PrimitiveModule.ConfigurationBuffer[j]=msc[0];
			PrimitiveModule.ConfigurationBuffer[j+1]=msc[1];
		}

		public void SetMaskEW(int value, int i){//84
			PrimitiveModule.ConfigurationBuffer[25+15*i]=(byte)(1<<value);
		}
		

		public void SetAddressDstSrc(int value, int i){//79
			byte[] msc;
			int j=18+15*i;
			msc=BitConverter.GetBytes(value);
			PrimitiveModule.ConfigurationBuffer[j]=msc[0];
			PrimitiveModule.ConfigurationBuffer[j+1]=msc[1];
		}

		/// <summary>
		/// The work buffer has a fixed 32 bytes and no backup area, whatever the message count.
		/// </summary>
		public override int LenVariableWorkBuffer()
		{
			return 32;
		}

		public override int LenVariableBackupWorkBuffer()
		{
			return 0;
		}

		public SerialBlockc()
		{
			PrimitiveModule.ISC = 0x1b;
			// 27 bytes: the 12-byte header plus one message record.
			PrimitiveModule.ConfigurationBuffer=new byte[27];
			Rows=VarRows=5;Columns=VarColumns=7;Mask=0;MaskAddress=0;
			Cycles=0;QuantumTime=0;StackSegment=0;
			TimeToRun=250;
			Help1="intro_mbmaster.htm";
			Help2="configuration_mbmaster.htm";
			Help3="";
		}
		
		public static SerialBlockc CreateForLibrary(){
			SerialBlockc block;
			
			block=new SerialBlockc();
			// The record bytes are set before NMessages because its setter reads byte 13 to choose
			// between X and Y, and copies this buffer into the resized one.
			block.Pins=new ArrayList();
			block.Pins.Clear();
			block.PrimitiveModule.ConfigurationBuffer[12]=1; //1 messages
			block.PrimitiveModule.ConfigurationBuffer[13]=101; //no read
			block.PrimitiveModule.ConfigurationBuffer[26]=9;//Timeout 400 ms
			block.NMessages=1;
			
			block.BlockShape=Drawable.BlockShapes.SetPositionFunctionBlock;
			
			block.Name="Serial?";
			block.ImageResource="IMG_SERMESSAGE";
			block.Identifier=101;
			return(block);
		}
		
		public override void AnalyzePinAndFillCfgBuffer()
		{
			Pin pin;
			pin=GetPin("E");
			// A hidden enable pin is pointed at the dummy-true address and bit, so the block is
			// always enabled.
			if (pin.Hide) {
				pin.AbsoluteAddress = CodeBlock.DummyTrueAddress;
				pin.Bit = CodeBlock.DummyTrueBit;
			}
			AddressE=pin.AbsoluteAddress;
			MaskE=pin.Bit;
			// Expects each message to have an X or Y pin, an S pin and an EW pin, as the NMessages
			// setter creates them; the type length goes to byte 17+15*i.
			for(int i=0; i<NMessages; i++)
			{
				pin=GetPin("X"+(i+1));
				if (pin == null) pin=GetPin("Y"+(i+1));
				SetAddressDstSrc(pin.AbsoluteAddress,i);
				PrimitiveModule.ConfigurationBuffer[17+15*i]=(byte)Pin.GetTypeLen(pin.Type);

				pin=GetPin("S"+(i+1));
				SetAddressS(pin.AbsoluteAddress,i);
				SetMaskS(pin.Bit,i);

				pin=GetPin("EW"+(i+1));
				SetAddressEW(pin.AbsoluteAddress,i);
				SetMaskEW(pin.Bit,i);
			}
		}
	}
	
	/// <summary>
	/// Description of PopulatorBlockc.
	/// </summary>
	[FileVersion("CFG_V01")]
	public class PopulatorBlockc:CodeBlockc{
		[BinSerializable(300)] public int VarRows;
		[BinSerializable(301)] public  int VarColumns;

		/// <summary>
		/// Not serialized; AnalyzePinAndFillCfgBuffer works it out again from the structure type.
		/// </summary>
		public bool Atomic;//do not need to save
		
		/// <summary>
		/// Fixed buffer length; the subclasses write a flag byte, a 2-byte structure address, then
		/// 3 bytes per atom pin from index 3.
		/// </summary>
		const int CONFIG_BUFFER = 76;
		
		/// <summary>
		/// Only the base class
		/// </summary>
		public PopulatorBlockc()
		{
			PrimitiveModule.ISC = 0x16;
			PrimitiveModule.ConfigurationBuffer=new byte[CONFIG_BUFFER];
			Cycles=0;QuantumTime=0;StackSegment=0;
			TimeToRun=104;
			VarRows=3;VarColumns=6;
			Atomic=true;
			Help1="intro_wm.htm";
			Help2="configuration_pwm.htm";
			Help3="";
		}
		
		public override void AfterDeserialize()
		{
			Columns=VarColumns;
			Rows=VarRows;
			CreateCompatibleShape();
		}
		
		public override void AnalyzePinAndFillCfgBuffer()
		{
			string stname = "";
			// The structure pin is X for splitting and Y for creating.
			if (this is SplitStructureBlockc) 
				stname = GetPin("X").StructureName;
			if (this is CreateStructureBlockc)
				stname = GetPin("Y").StructureName;
			if (stname != "")
			{
				StructType st = App.CurrentProject.GetStructure(stname);
				//find atomic or fully atomic
				Atomic = true;
				if (st.Atoms.Count>9) Atomic = false;
				foreach (Atom atom in st.Atoms)
				{
					if (atom.Len()>4)
						Atomic = false;
				}			
				MultipleRun = 1;			
                if (Atomic)
					TimeToRun = 90 + ((st.Len())*16) + ((st.Atoms.Count)*24);
				else
				{
					MultipleRun = st.Atoms.Count;
					TimeToRun = 170 + ((st.Len())*3);
				}
			}
			else
				Atomic = true;
		}
		
		public void UpdateStructure(bool showdialog, StructType newstructtype)
		{
			bool StructChanged=true;//ebben döntjük el, hogy ha előzőleg volt struktúra, akkor újra kell-e generálni azt
			StructType structtype=null;
			// Collects the per-atom pins: outputs when splitting, inputs when creating, which
			// leaves out the X or Y structure pin.
			List<Pin> deletedpins=new List<Pin>();
			foreach(Pin pin in Pins)
			{
				if((this is SplitStructureBlockc)&&(pin.Output==true))
					deletedpins.Add(pin);
				
				if((this is CreateStructureBlockc)&&(pin.Output==false))
					deletedpins.Add(pin);
			}
			// A new type with the same atom count and matching types in order keeps the pins and
			// only renames them; more than 16 atoms, a count or type mismatch, or null forces a
			// rebuild, with null or more than 16 atoms treated as no structure.
			if (newstructtype!=null)
			{
				structtype = newstructtype;
				// CHECKS to dismiss if can connect
				if (structtype.Atoms.Count > 16) { StructChanged=false; structtype=null; }

				else if (structtype.Atoms.Count == deletedpins.Count)
				{
					for (int i=0; i<deletedpins.Count; i++)
					{
						if (((Atom)structtype.Atoms[i]).Type != deletedpins[i].Type)
						{
							StructChanged = false;
							break;
						}
					}
					for (int i=0; i<deletedpins.Count; i++)
					{
						// If text is different
						if (((Atom)structtype.Atoms[i]).Name != deletedpins[i].Text)
						{
							// Rename
							deletedpins[i].Text = ((Atom)structtype.Atoms[i]).Name;
						}
					}
				}
				else
				{
					StructChanged=false;
				}
			}
			else
			{
				StructChanged=false;
			}
			
			if (StructChanged==false)
			{
				// The user may decline, and then nothing is changed.
				if (showdialog)
				{
					if (MessageBox.Show(App.Resources.GetString("QUESTION_STRUCTDISCONNECTBLOCK"),
					                    App.Resources.GetString("CAPTION_POPULATOR"),
					                    MessageBoxButtons.YesNo,
					                    MessageBoxIcon.Question) == DialogResult.No)
						return;
				}
				// Disconnects before removing the atom pins so no connection keeps a removed pin.
				DisconnectAll();//will throw the error messages if needed
				
				string NamesMaxLenght="";
				
				foreach(Pin pin in deletedpins)
				{
					Pins.Remove(pin);
				}
				int actrow=0;
				if (structtype!=null)
				{
					Rows=structtype.Atoms.Count;
					foreach(Atom atom in structtype.Atoms)
					{
						if (atom.Name.Length>NamesMaxLenght.Length)
							NamesMaxLenght=atom.Name;
					}
					if (this is SplitStructureBlockc)
					{
						GetPin("X").StructureName=structtype.Name;
					}
					if (this is CreateStructureBlockc)
					{
						GetPin("Y").StructureName=structtype.Name;
					}
				}
				else
				{
					if (this is SplitStructureBlockc)
					{
						GetPin("X").StructureName="";
					}
					if (this is CreateStructureBlockc)
					{
						GetPin("Y").StructureName="";
					}
					Rows=3;
				}
				// ROWS COLUMNS
				Columns = 6;
				if (structtype!=null)
				{
					foreach(Atom atom in structtype.Atoms)
					{
						if((this is SplitStructureBlockc))
						{
							Pins.Add(new Pin(atom.Name,atom.Type,true,actrow,Columns-1,Pin.PinType.OutputByte));
						}
						else	// Create structure
						{
							Pins.Add(new Pin(atom.Name,atom.Type,false,actrow,0,Pin.PinType.OutputByte));
						}
						Pin pin=GetPin(atom.Name);
						// Display and scaling settings are copied from the atom so each pin shows
						// the structure's field the same way.
						pin.Formula=atom.Formula;
						pin.EU=atom.EU;
						pin.Digits=atom.Digits;
						pin.Deadband=atom.Deadband;
						pin.InvFormula=atom.InvFormula;
						pin.MinValue=atom.MinValue;
						pin.MaxValue=atom.MaxValue;
						pin.OneText=atom.OneText;
						pin.ZeroText=atom.ZeroText;
						pin.Parent=this;
						actrow++;
					}
					// Links the new pins once they have all been added.
					LinkPins();
				}
				
				if (this is CreateStructureBlockc)
				{
					GetPin("Y").Column=Columns-1;
				}
				
				CreateCompatibleShape();
				// Keeps the serialized size in step for AfterDeserialize.
				VarColumns=Columns;VarRows=Rows;
			}
		}
	}
	
	/// <summary>
	/// Description of CreateStructureBlockc.
	/// </summary>
	[FileVersion("CFG_V01")]
	public class CreateStructureBlockc:PopulatorBlockc{
		
		/// <summary>
		/// Only the Derived class
		/// </summary>
		public CreateStructureBlockc()
		{
			Help1="intro_createstructure.htm";
			Help2="configuration_createstructure.htm";
			Help3="";
		}
		
		/// <summary>
		/// A pin with no structure name is ignored; otherwise the pins are rebuilt without asking
		/// the user.
		/// </summary>
		public override void ChangePinStructure(Pin pin)
		{
			if (pin.StructureName == "") return;
			UpdateStructure(false,App.CurrentProject.GetStructure(pin.StructureName));
		}
		
		public static CreateStructureBlockc CreateForLibrary()
		{
			CreateStructureBlockc block;
			block=new CreateStructureBlockc();
			block.Pins=new ArrayList();
			block.Pins.Clear();
			block.Pins.Add(new Pin("Y",Pin.Types.Structure,true,0,5,Pin.PinType.OutputByte));
			// The structure output must be connected.
			block.GetPin("Y").HaveToConnect=true;
			
			block.BlockShape=Drawable.BlockShapes.CreateStructureBlock;
			
			block.Name="CreateStruct?";
			block.ImageResource="";
			return(block);
		}

		public override void AnalyzePinAndFillCfgBuffer()
		{
			// The base call comes first because it sets Atomic, which the flag byte below reads.
			base.AnalyzePinAndFillCfgBuffer();

			byte[] msc;
			int actpin=0;
			int actindex=1;
			PrimitiveModule.ConfigurationBuffer[0]=0x01;//INIT should be set always, because in offline tests the Atomic attribute is not checked
			if(!Atomic)
				PrimitiveModule.ConfigurationBuffer[0]|=0x02;//Send top word first in case of non atomic cokntent
			// Bytes 1–2 hold the Y address, then each input pin adds a 3-byte entry: its length
			// capped at 255 and its address.
			msc=BitConverter.GetBytes(GetPin("Y").AbsoluteAddress);
			PrimitiveModule.ConfigurationBuffer[actindex]=msc[0];PrimitiveModule.ConfigurationBuffer[actindex+1]=msc[1];actindex=3;
			foreach(Pin pin in Pins)
			{
				if(pin.Output==false)
				{
					msc=BitConverter.GetBytes(pin.AbsoluteAddress);
					PrimitiveModule.ConfigurationBuffer[actindex]=(byte)Math.Min(255,pin.ByteLen);
					PrimitiveModule.ConfigurationBuffer[actindex+1]=msc[0];PrimitiveModule.ConfigurationBuffer[actindex+2]=msc[1];
					actindex+=3;actpin++;
				}
			}
			// With fewer than 16 entries a zero length ends the list; two atoms fill offsets 3 and
			// 6 and put the terminator at 9. UpdateStructure accepts at most 16 atoms.
			if(actpin<16)
				PrimitiveModule.ConfigurationBuffer[actindex]=0;//hossz =0
		}
	}
	
	/// <summary>
	/// Description of SplitStructureBlockc.
	/// </summary>
	[FileVersion("CFG_V01")]
	public class SplitStructureBlockc:PopulatorBlockc{

		/// <summary>
		/// Only the Derived class
		/// </summary>
		public SplitStructureBlockc()
		{
			Help1="intro_splitstructure.htm";
			Help2="configuration_splitstructure.htm";
			Help3="";
		}
		
		/// <summary>
		/// As in CreateStructureBlockc, an empty structure name leaves the pins as they are.
		/// </summary>
		public override void ChangePinStructure(Pin pin)
		{
			if (pin.StructureName == "") return;
			UpdateStructure(false,App.CurrentProject.GetStructure(pin.StructureName));
		}

		public static SplitStructureBlockc CreateForLibrary()
		{
			SplitStructureBlockc block;
			block=new SplitStructureBlockc();
			block.Pins=new ArrayList();
			block.Pins.Clear();
			block.Pins.Add(new Pin("X",Pin.Types.Structure,false,0,0,Pin.PinType.OutputByte));
			block.BlockShape=Drawable.BlockShapes.CreateStructureBlock;
			block.Name="SplitStruct?";
			block.ImageResource="";
			return(block);
		}

		public override void AnalyzePinAndFillCfgBuffer()
		{
			base.AnalyzePinAndFillCfgBuffer();
			byte[] msc;
			int actpin=0;
			int actindex=1;
			// Same layout as CreateStructureBlockc but with the X address, output pins, and
			// without bit 0x01.
			PrimitiveModule.ConfigurationBuffer[0]=0x00;
			if (!Atomic) PrimitiveModule.ConfigurationBuffer[0]|=0x02;//Send top word first
			msc=BitConverter.GetBytes(GetPin("X").AbsoluteAddress);
			PrimitiveModule.ConfigurationBuffer[actindex]=msc[0];PrimitiveModule.ConfigurationBuffer[actindex+1]=msc[1];actindex=3;
			foreach(Pin pin in Pins)
			{
				if(pin.Output==true)
				{
					msc=BitConverter.GetBytes(pin.AbsoluteAddress);
					PrimitiveModule.ConfigurationBuffer[actindex]=(byte)Math.Min(255,pin.ByteLen);
					PrimitiveModule.ConfigurationBuffer[actindex+1]=msc[0];PrimitiveModule.ConfigurationBuffer[actindex+2]=msc[1];
					actindex+=3;actpin++;
				}
			}
			// A zero length marks the end of the list when fewer than 16 entries were written.
			if(actpin<16)
				PrimitiveModule.ConfigurationBuffer[actindex]=0;//hossz =0
		}
	}
	
	/// <summary>
	/// Typed wrapper over CollectionBase that holds PLC objects.
	/// </summary>
	public class PLCs: System.Collections.CollectionBase
	{
		public PLCs()
		{
		}
		public PLC this[int index]
		{
			get{return (PLC)this.InnerList[index];}
		}
		/// <summary>
		/// ArrayList.Sort uses the default comparer, so the PLC elements must be comparable or it
		/// throws InvalidOperationException.
		/// </summary>
		public void Sort()
		{
			InnerList.Sort();
		}
		public int Add(PLC plc)
		{
			return(InnerList.Add(plc));
		}
		
		/// <summary>
		/// Linear search by exact Name match; returns false on an empty list.
		/// </summary>
		public bool Contains(string plcname)
		{
			foreach(PLC plc in InnerList)
			{
				if (plc.Name==plcname) return true;
			}
			return false;
		}
		/// <summary>
		/// Linear search for a PLC with the given Code byte.
		/// </summary>
		public bool ContainsCode(byte code)
		{
			foreach(PLC plc in InnerList)
			{
				if (plc.Code==code) return true;
			}
			return false;
		}
		
		public void Remove(PLC plc)
		{
			InnerList.Remove(plc);
		}
	}
}
