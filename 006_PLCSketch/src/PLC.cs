/*
 * Builds the byte images a PLC download needs and drives the connected controller through
 * App.Channel. CreateI2CBuffer and Create485IOBuffer walk Boards, gather each board's bus messages
 * into one fixed-slot buffer and append per-board DI/DO count entries to the packed buffers; both
 * advance the same IOPointer passed by ref, so its counts and packed addresses carry on across
 * calls. GetConstantBuffer and AllocateConstValue lay out ROM constant values, and FarmBuffer lays
 * out ADC settings, each closed by a Modbus CRC16. The rest builds project paths, registers
 * programs with their variables, and reads or writes run state, diagnostics, alarms and the clock.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing.Design;
using System.Data;
using System.Text;
using System.IO;
using SelriVo.Designer;
using LorleLor.Serialization;
using RalroVio.Controls;

namespace PLCSketch
{
	public partial class PLC : System.ICloneable, System.IComparable

	{
		/// <summary>
		/// Restarts message numbering at 0 and gives each bus board a run of message slots of
		/// I2C_MESSAGE_LEN bytes, with room for 27 slots. The board's slot indices are recorded in
		/// b.I2CMessages so they can be looked up per board later.
		/// </summary>
		public virtual byte[] CreateI2CBuffer(out int messages, ref IOPointer ioaddress, ref byte[] dipackedbuffer, ref byte[] dopackedbuffer)
		{
			int startmessage=0;
			messages=0;
			int startdi,startdo;
			byte[] bufferMessages=new byte[I2C_MESSAGE_LEN*27];
			byte[] bufferBoard=null;
			int tmpMessages;
			foreach (Board b in Boards)
			{
				if (!b.BusBoard)
					continue;
				// The list is cleared before the NotTransferIO check, so a skipped bus board ends
				// up with an empty message list.
				b.I2CMessages.Clear();
				if (b.NotTransferIO)
					continue;
				// On reaching the configured limit an error is recorded and the buffer is returned
				// as filled so far.
				if (messages>=Project.CompilerSettings.I2CAreaMaxMessages)
				{
					App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_I2C_MAXMESSAGES")));
					return bufferMessages;
				}
				startmessage=messages;
				if (b.BusBoard)
				{
					// These checks only record an error; the board is still processed.
					if(ioaddress.DIPackedAddress>dipackedbuffer.Length-1)
						App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_I2C_MAXDIS")));
					if(ioaddress.DOPackedAddress>dopackedbuffer.Length-1)
						App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_I2C_MAXDOS")));
					
					// Snapshots of the running counts; the differences after GetI2CBuffers are the
					// DIs and DOs this board added.
					startdi=ioaddress.DICount;
					startdo=ioaddress.DOCount;
					tmpMessages=messages;
					bufferBoard=b.GetI2CBuffers(ref messages,ref ioaddress);
					for(int i=tmpMessages;i<messages;i++)
						b.I2CMessages.Add(i);
					// A packed entry holds the count minus one in its low three bits; for example
					// 5 DIs gives 4.
					if(ioaddress.DICount-startdi>0 && ioaddress.DICount-startdi<=8)
					{
						dipackedbuffer[ioaddress.DIPackedAddress]=(byte)((ioaddress.DICount-startdi-1)&7);
						ioaddress.DIPackedAddress++;
					}
					// Nine to sixteen points take two entries, 7 for the first eight and then the
					// rest minus one; for example 12 DIs gives 7 then 3. Counts above 16 write no
					// entry.
					if(ioaddress.DICount-startdi>8 && ioaddress.DICount-startdi<=16)
					{
						dipackedbuffer[ioaddress.DIPackedAddress]=7;
						ioaddress.DIPackedAddress++;
						dipackedbuffer[ioaddress.DIPackedAddress]=(byte)((ioaddress.DICount-startdi-8-1)&7);
						ioaddress.DIPackedAddress++;
					}
					if(ioaddress.DOCount-startdo>0 && ioaddress.DOCount-startdo<=8)
					{
						dopackedbuffer[ioaddress.DOPackedAddress]=(byte)((ioaddress.DOCount-startdo-1)&7);
						ioaddress.DOPackedAddress++;
					}
					if(ioaddress.DOCount-startdo>8 && ioaddress.DOCount-startdo<=16)
					{
						dopackedbuffer[ioaddress.DOPackedAddress]=7;
						ioaddress.DOPackedAddress++;
						dopackedbuffer[ioaddress.DOPackedAddress]=(byte)((ioaddress.DOCount-startdo-8-1)&7);
						ioaddress.DOPackedAddress++;
					}
					// The board's bytes go at the slot of its first message, startmessage times
					// the message length.
					if (bufferBoard != null)
						Array.Copy(bufferBoard,0,bufferMessages,startmessage*PLC.I2C_MESSAGE_LEN,bufferBoard.Length);
				}
			}
			// 0x10 is written just past the last entry, but only while that index still fits in
			// the buffer.
			if(ioaddress.DIPackedAddress<dipackedbuffer.Length)
				dipackedbuffer[ioaddress.DIPackedAddress]=0x10;
			if(ioaddress.DOPackedAddress<dopackedbuffer.Length)
				dopackedbuffer[ioaddress.DOPackedAddress]=0x10;
			return bufferMessages;
		}
		/// <summary>
		/// Unlike the I2C version, numbering continues from the caller's messages value, and the
		/// buffer holds 48 slots of RS485_MESSAGE_LEN bytes.
		/// </summary>
		public byte[] Create485IOBuffer(ref int messages, ref IOPointer ioaddress, ref byte[] dipackedbuffer, ref byte[] dopackedbuffer)
		{
			int startmessage=messages;
			int startdi,startdo;
			byte[] bufferMessages=new byte[PLC.RS485_MESSAGE_LEN*48];
			byte[] bufferBoard=null;
			foreach (Board b in Boards)
			{
				// Every board's RS485 list is cleared, including boards that are not remote bus
				// boards.
				b.RS485Messages.Clear();
				if (b.NotTransferIO)
					continue;
				startmessage=messages;
				if (b.BusRemoteBoard)
				{
					// Reaching the limit only records an error here; the board is still added.
					if (messages>=Project.CompilerSettings.SharedAreaMaxMessages)
						App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_RS485_MAXMESSAGES")));
					if(ioaddress.DIPackedAddress>dipackedbuffer.Length-1)
						App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_I2C_MAXDIS")));
					if(ioaddress.DOPackedAddress>dopackedbuffer.Length-1)
						App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_I2C_MAXDOS")));
					startdi=ioaddress.DICount;
					startdo=ioaddress.DOCount;
					int tmpMessages=messages;
					bufferBoard=b.GetRS485Buffers(ref messages,ref ioaddress);
					
					for(int i=tmpMessages;i<messages;i++)											
						b.RS485Messages.Add(i);
					// There is no split into groups of eight here: the entry is the count minus
					// one, masked to three bits, so 10 DIs gives 9 & 7 = 1.
					if(ioaddress.DICount-startdi>0)
					{
						dipackedbuffer[ioaddress.DIPackedAddress]=(byte)((ioaddress.DICount-startdi-1)&7);
						ioaddress.DIPackedAddress++;
					}
					if(ioaddress.DOCount-startdo>0)
					{
						dopackedbuffer[ioaddress.DOPackedAddress]=(byte)((ioaddress.DOCount-startdo-1)&7);
						ioaddress.DOPackedAddress++;
					}
					// startmessage is an absolute index, so if messages came in as 3 the first
					// board's bytes start at slot 3.
					if (bufferBoard != null)
						Array.Copy(bufferBoard,0,bufferMessages,startmessage*PLC.RS485_MESSAGE_LEN,bufferBoard.Length);
				}
			}
			if(ioaddress.DIPackedAddress<dipackedbuffer.Length)
				dipackedbuffer[ioaddress.DIPackedAddress]=0x10;
			if(ioaddress.DOPackedAddress<dopackedbuffer.Length)
				dopackedbuffer[ioaddress.DOPackedAddress]=0x10; 
			return bufferMessages;
		}
		
		/// <summary>
		/// The PLC folder is the project folder plus Name; it is empty when no project is set, and
		/// so are the paths built from it.
		/// </summary>
		public string Path
		{
			get
			{
				if(m_project!=null)
					return m_project.Path+"\\"+Name;
				return "";
			}
		}

		/// <summary>
		/// ProgramsFile and ProgramsFileTypes are parallel lists matched by index, so both lose the
		/// same position. Variables are released only when the name was found.
		/// </summary>
		public void RemoveProgram (Program program)
		{
			int index = ProgramsFile.IndexOf (program.Name);
			if (index >= 0) 
			{
				ProgramsFile.RemoveAt(index);
				ProgramsFileTypes.RemoveAt(index);
				foreach(MemoryVariable v in program.Variables)
				{
					Deallocate(v,v.Type);
				}
			}
		}
		
		/// <summary>
		/// Each variable gets a PLC-wide unique id and a per-program ID before Allocate. The name
		/// and type are added only after every variable is allocated without throwing; an exception
		/// is reported through App.AddError instead.
		/// </summary>
		public void AddProgram  (Program program)
		{
			program.PLC = this;
			
			try
			{
				foreach(MemoryVariable v in program.Variables)
				{
					v.UniqueID=GetNewUniqueID();
					v.ID = program.GetNewVariableID();
					Allocate(v);
				}
				ProgramsFile.Add (program.Name);
				ProgramsFileTypes.Add (program.Type);
			}
			catch(Exception ex)
			{
				App.AddError(new Error(ex.Message));
			}
		}
		/// <summary>
		/// Builds a 1024-byte block filled with 0xff. Each ADC setting takes four bytes, the first
		/// two bytes of abin and then of bbin, so setting 0 uses bytes 0 to 3 and setting 1 uses
		/// bytes 4 to 7. The last two bytes hold the CRC16 of the first 1022.
		/// </summary>
		public byte[] FarmBuffer
		{
			get
			{
				byte[] bufferfarmdatacfg=new byte[1024];
				for (int i=0;i<bufferfarmdatacfg.Length;i++)
					bufferfarmdatacfg[i]=0xff;

				int pos=0;
				byte[] temp;
				foreach(ADCSetting settings in Settings.ADCsSettings)
				{
					temp=BitConverter.GetBytes(settings.abin);
					bufferfarmdatacfg[pos]=temp[0];
					bufferfarmdatacfg[++pos]=temp[1];
					temp=BitConverter.GetBytes(settings.bbin);
					bufferfarmdatacfg[++pos]=temp[0];
					bufferfarmdatacfg[++pos]=temp[1];
					// pos points at the fourth byte written, so this step moves it to the start of
					// the next setting.
					pos++;
				}	
				temp=BitConverter.GetBytes(LorleLor.Protocols.Modbus.CRC16(bufferfarmdatacfg,bufferfarmdatacfg.Length-2));
				bufferfarmdatacfg[bufferfarmdatacfg.Length-2]=temp[0];
				bufferfarmdatacfg[bufferfarmdatacfg.Length-1]=temp[1];
				return bufferfarmdatacfg;
			}
		}
	
		public string ConfigurationFilePath
		{
			get
			{
				return Path+"\\Plc.cfg";
			}
		}
		public string LinkerFilePath
		{
			get
			{
				return Path+"\\Linker.lin";
			}
		}
		/// <summary>
		/// The output files are built from the project path rather than Path. Only the
		/// configuration name keeps Name untrimmed and has a space after its prefix.
		/// </summary>
		public string ConfigurationHEXFilePath
		{
			get
			{
				if(m_project!=null)
					return m_project.Path+"\\Output\\Configuration "+Name+".hex";
				return "";
			}
		}
		public string ProgramsHEXFilePath
		{
			get
			{
				if(m_project!=null)
					return m_project.Path+"\\Output\\"+"Programs "+Name.Trim()+".hex";
				return "";
			}
		}
		public string SetpointsHEXFilePath
		{
			get
			{
				if(m_project!=null)
					return m_project.Path+"\\Output\\"+"Setpoints"+Name.Trim()+".hex";
				return "";
			}
		}
		public string FieldHEXFilePath
		{
			get
			{
				if(m_project!=null)
					return m_project.Path+"\\Output\\"+"Field"+Name.Trim()+".hex";
				return "";
			}
		}

		/// <summary>
		/// Writes three zero bytes to the diagnostic area, sets command bit 1, waits, then reads
		/// one diagnostic byte back from Code. Returns true only if that byte is nonzero, and
		/// clears the three bytes again in that case. A failed read or any exception gives false.
		/// </summary>
		public virtual bool Reset()
		{
			byte[] buffer=new byte[3];
			try
			{	//la prima parte del buffer contiene il codice da scrivere nella boot loader
				buffer=new byte[3];
				App.Channel.WriteRam(LastWrittenCode,BKDIAGNOSTICSTART_ADDRESS,buffer);
				//scrivo bit perchè da sketch non riuscivo a ottenere una sr bit
				try
				{
					// A failure to set the bit is ignored, so the wait and the read-back still
					// happen.
					App.Channel.SRBitMemory(LastWrittenCode,COMMAND_ADDRESS,1,true);
				}
				catch{}
				// Gives the controller time to act on the command before the diagnostic byte is
				// read.
				System.Threading.Thread.Sleep(800);
				//controllo se in diagnostica ho qualcosa di diverso da zero
				if(App.Channel.ReadMemory(Code,BKDIAGNOSTICSTART_ADDRESS,1,ref buffer))
				{
					if (buffer[0]>=1)
					{
						//se è ripristinbo il byte di diagnostica
						buffer=new byte[3];
						buffer[0]=0;
						buffer[1]=0;
						buffer[2]=0;
						App.Channel.WriteRam(Code,BKDIAGNOSTICSTART_ADDRESS,buffer);
						return true;
					}
					else
						return false;
				}
				else
					return false;
			}
			catch
			{
				return false;
			}
		}

		public virtual void StopOS()
		{
			// Sets bit 2 of the command byte, then waits 500 ms for the controller to act.
			App.Channel.SRBitMemory(LastWrittenCode, COMMAND_ADDRESS, 2, true);	
			System.Threading.Thread.Sleep(500);
		}
		public virtual void StopPrograms()
		{
			// Clearing the program start bit stops the programs; StartPrograms sets the same bit,
			// and GetRunState reads it.
			App.Channel.SRBitMemory(LastWrittenCode, PROGRAM_START_ADDRESS, PROGRAM_START_BIT, false);
			System.Threading.Thread.Sleep (500);	
		}
		
		public virtual void ResetDiagnostic()
		{
			// m_writingpossible is raised only for the span of these writes: six zero bytes at the
			// diagnostic start, then three at DIAGNOSTIC_ADDRESS, with 25 ms between them.
			App.MainForm.m_writingpossible=true;
			byte[] diagnostics = new byte[6];
			App.Channel.WriteRam(LastWrittenCode, BKDIAGNOSTICSTART_ADDRESS, diagnostics);
			System.Threading.Thread.Sleep(25);
			diagnostics = new byte[3];
			App.Channel.WriteRam(LastWrittenCode, DIAGNOSTIC_ADDRESS, diagnostics);
			System.Threading.Thread.Sleep(25);
			App.MainForm.m_writingpossible=false;
		}
		public virtual void StartPrograms()
		{
			App.Channel.SRBitMemory(LastWrittenCode, PROGRAM_START_ADDRESS, PROGRAM_START_BIT, true);			
		}
		
		public void ResetAlarms()
		{
			App.MainForm.m_writingpossible=true;
			// One bit per alarm, rounded up to whole bytes: MaxAlarms 20 gives 19/8+1 = 3 bytes,
			// and 16 gives 2.
			int len=(MaxAlarms-1)/8+1;
			byte[] alarms = new byte[len];
			Array.Clear(alarms, 0, len);
			App.Channel.WriteRam(LastWrittenCode, ALARMSAREA_ADDRESS, alarms);
			App.MainForm.m_writingpossible=false;
			System.Threading.Thread.Sleep (250);
		}
		public void ResetAlarm(AlarmVariable v)
		{
			App.MainForm.m_writingpossible=true;
			// Clears only this alarm's bit at its absolute address.
			App.Channel.SRBitMemory(LastWrittenCode,v.AbsoluteAddress,(byte)v.Bit,false);
			App.MainForm.m_writingpossible=false;
		}

		public virtual bool GetRunState()
		{
			byte[] buffer=new byte[1];
			App.Channel.ReadMemory(Code,this.PROGRAM_START_ADDRESS,1,ref buffer);
			// For example, with PROGRAM_START_BIT 3 a byte of 0x08 reads as running.
			return ((buffer[0] & (1 << this.PROGRAM_START_BIT)) != 0);
		}

		/// <summary>
		/// Makes a deep copy by serializing to memory and reading it back; the stream is rewound so
		/// deserialization starts at the first byte.
		/// </summary>
		public object Clone() 
		{
			MemoryStream stream=new MemoryStream();
			LorleLor.Serialization.BinarySerializer b=new BinarySerializer();
			b.Serialize(stream,this);
			stream.Position=0;
			PLC p=(PLC)b.Deserialize(stream);
			stream.Close();
			return p; 
		}
	
		public void SetClock()
		{
			SetClock(System.DateTime.Now);
		}

		/// <summary>
		/// The byte layout is chosen by runtime type, tested in this order: StandAlonePLC, DDCWce,
		/// DDCCompact, then all others.
		/// </summary>
		public void SetClock(DateTime datetime)
		{
			byte year,decades,dow;
			DateTime datetime_local=datetime;
			// DayOfWeek gives Sunday as 0, so it is mapped to 7 and days run from 1 (Monday) to 7.
			if((int)datetime_local.DayOfWeek==0)
				dow=7;
			else
				dow=(byte)datetime_local.DayOfWeek;
			// The year is split into a century and a remainder: 2024 gives year 20 and decades 24,
			// written last in the order seconds, minutes, hours, day of week, day, month, decades,
			// year.
			year=(byte)(datetime_local.Year/100);
			decades=(byte)(datetime_local.Year-year*100);
			if(this is StandAlonePLC)
			{
				App.Channel.WriteRam(LastWrittenCode,545259744,new byte[8]{(byte)datetime_local.Second,(byte)datetime_local.Minute,(byte)datetime_local.Hour,dow,(byte)datetime_local.Day,(byte)datetime_local.Month,decades,year});
			}
			else
				if(this is DDCWce)
				{
					// This layout uses 16-bit little-endian fields: year, month, two zero bytes,
					// day, hour, minute, second and millisecond. GetClock16 decodes the same
					// layout.
					byte[] dt = BitConverter.GetBytes(datetime_local.Year);
					App.Channel.WriteRam(LastWrittenCode,0x50100,new byte[16]{dt[0],dt[1],(byte)datetime_local.Month,0,
						0,0,(byte)datetime_local.Day,0,(byte)datetime_local.Hour,0,(byte)datetime_local.Minute,0,
						(byte)datetime_local.Second,0,(byte)datetime_local.Millisecond,0});
				}
				else
					if(this is DDCCompact)
					{
						// Fields are sent as BCD, with only the last two digits of the year.
						App.Channel.WriteRam(LastWrittenCode,0x00000318,new byte[]{(byte)ConvertBCD(datetime_local.Second),(byte)ConvertBCD(datetime_local.Minute),(byte)ConvertBCD(datetime_local.Hour),dow,
							 (byte)ConvertBCD(datetime_local.Day),(byte)ConvertBCD(datetime_local.Month),(byte)ConvertBCD(datetime_local.Year%100),0x18});
					}
					else
						App.Channel.WriteRam(LastWrittenCode,276824288,new byte[]{(byte)datetime_local.Second,(byte)datetime_local.Minute,(byte)datetime_local.Hour,dow,(byte)datetime_local.Day,(byte)datetime_local.Month,decades,year});
		}
		/// <summary>
		/// Reads the decimal digits as hex, so 59 becomes 0x59 = 89, the BCD form of 59. Any
		/// exception yields 0.
		/// </summary>
		public int ConvertBCD(int n)
		{
			int ret=0;
			try
			{
				//notare Convert.ToInt32(string,altrimenti arrivo a 99 e non 90
				ret=Convert.ToInt32(n.ToString(),16);
			}
			catch{}
			return ret;
		}

		/// <summary>
		/// Decodes the 8-byte layout written by SetClock; for example, year bytes 24 and 20 give 24
		/// + 20*100 = 2024. A null buffer or one of the wrong length gives MinValue. Fields out of
		/// range, or a date DateTime rejects (such as 31 April or year 0), give the fixed date
		/// 1800-01-13 17:30 instead. The day-of-week byte is not used.
		/// </summary>
		public virtual DateTime GetClock(byte[] buffer)
		{
			if(buffer==null || buffer.Length!=8)
				return System.DateTime.MinValue;
			DateTime tmp;
			int year=buffer[6]+buffer[7]*100;
			try
			{
				if (year>=0 && year<2900 && buffer[5]>=1 && buffer[5]<=12 && buffer[4]>=1 && buffer[4]<=31 && buffer[2]>=0 && buffer[2]<=23 && buffer[1]>=0 && buffer[1]<=59 && buffer[0]>=0 && buffer[0]<=59)
					tmp = new DateTime(year,buffer[5],buffer[4],buffer[2],buffer[1],buffer[0],0);
				else
					tmp = new DateTime(1800,1,13,17,30,0,0); //data cosa zero della matricola cella
			}
			catch
			{
				tmp = new DateTime(1800,1,13,17,30,0,0);
			}
			
			return tmp;
		}

		/// <summary>
		/// Fields are 16-bit little-endian words; bytes 4 and 5 are skipped, as they are zero in
		/// SetClock's DDCWce layout. Any value DateTime rejects gives MinValue.
		/// </summary>
		public virtual DateTime GetClock16(byte[] buffer)
		{
			if(buffer==null || buffer.Length!=16)
				return System.DateTime.MinValue;
			try
			{
				ushort year=(ushort)(buffer[0]|buffer[1]<<8);
				ushort month=(ushort)(buffer[2]|buffer[3]<<8);
				ushort day=(ushort)(buffer[6]|buffer[7]<<8);
				ushort hour=(ushort)(buffer[8]|buffer[9]<<8);
				ushort minute=(ushort)(buffer[10]|buffer[11]<<8);
				ushort second=(ushort)(buffer[12]|buffer[13]<<8);
				ushort ms=(ushort)(buffer[14]|buffer[15]<<8);
				return new DateTime(year,month,day,hour,minute,second,ms);
			}
			catch
			{
				return System.DateTime.MinValue;
			}
		}

		public System.DateTime GetClock()
		{
			byte[] buffer=new byte[8];
			if(this is StandAlonePLC)
				App.Channel.ReadMemory(LastWrittenCode,545259744,8,ref buffer);
			else
				App.Channel.ReadMemory(LastWrittenCode,276824288,8,ref buffer);
			// All three reads fill the same buffer, so the bytes decoded are whatever the last
			// read left there.
			App.Channel.ReadMemory(LastWrittenCode,CLOCK_SECONDS_ADDRESS,8,ref buffer);
			return GetClock(buffer);
			
		}

		public void UpdateSettings()
		{
		}
	
		/// <summary>
		/// Pre-increments, so with the counter at 0 the first id handed out is 1.
		/// </summary>
		public int GetNewUniqueID()
		{
			UniqueIDCounter++;
			return UniqueIDCounter;
		}

		/// <summary>
		/// Only ROM variables are written. For non-bit types, the text after the area prefix and
		/// one separator character is the byte index, so prefix plus separator plus "12" gives
		/// index 12. An empty default writes zeros.
		/// </summary>
		public void AllocateConstValue(MemoryVariable v, ref byte[] retbuffer)
		{
			if(v.MemoryType==Variable.MemoryTypes.ROM)
			{
				int index;
				if(v.Type!=Pin.Types.Bit)
				{
					// Multi-byte values are copied byte for byte in BitConverter's order, from
					// index upwards.
					index=int.Parse(v.Address.Substring((PLC.CONST_VARIABLE_AREA_STRING.Length+1),v.Address.Length-PLC.CONST_VARIABLE_AREA_STRING.Length-1));
					if(v.Type==Pin.Types.Byte)
					{
						if(v.DefaultValue==null || v.DefaultValue=="")
							retbuffer[index]=0;
						else
							retbuffer[index]=byte.Parse(v.DefaultValue);
					}
					if(v.Type==Pin.Types.SByte)
					{
						if(v.DefaultValue==null || v.DefaultValue=="")
							retbuffer[index]=0;
						else
							retbuffer[index]=(byte)sbyte.Parse(v.DefaultValue);
					}
					if(v.Type==Pin.Types.Int16)
					{
						byte[] buffer;
						if(v.DefaultValue==null || v.DefaultValue=="")
							buffer=new byte[2];
						else
							buffer=BitConverter.GetBytes(short.Parse(v.DefaultValue));
						retbuffer[index]=buffer[0];
						retbuffer[index+1]=buffer[1];
						
					}
					if(v.Type==Pin.Types.UInt16)
					{
						byte[] buffer;
						if(v.DefaultValue==null || v.DefaultValue=="")
							buffer=new byte[2];
						else
							buffer=BitConverter.GetBytes(ushort.Parse(v.DefaultValue));
						retbuffer[index]=buffer[0];
						retbuffer[index+1]=buffer[1];
					
					}
					if(v.Type==Pin.Types.Int32)
					{
						byte[] buffer;
						if(v.DefaultValue==null || v.DefaultValue=="")
							buffer=new byte[4];
						else
							buffer=BitConverter.GetBytes(int.Parse(v.DefaultValue));
						retbuffer[index]=buffer[0];
						retbuffer[index+1]=buffer[1];
						retbuffer[index+2]=buffer[2];
						retbuffer[index+3]=buffer[3];
					
					}
					if(v.Type==Pin.Types.UInt32)
					{
						byte[] buffer;
						if(v.DefaultValue==null || v.DefaultValue=="")
							buffer=new byte[4];
						else
							buffer=BitConverter.GetBytes(uint.Parse(v.DefaultValue));
                    
						retbuffer[index]=buffer[0];
						retbuffer[index+1]=buffer[1];
						retbuffer[index+2]=buffer[2];
						retbuffer[index+3]=buffer[3];
					}
					if(v.Type==Pin.Types.Int64)
					{
						byte[] buffer;
						if(v.DefaultValue==null || v.DefaultValue=="")
							buffer=new byte[8];
						else
							buffer=BitConverter.GetBytes(long.Parse(v.DefaultValue));
					
						retbuffer[index]=buffer[0];
						retbuffer[index+1]=buffer[1];
						retbuffer[index+2]=buffer[2];
						retbuffer[index+3]=buffer[3];
						retbuffer[index+4]=buffer[4];
						retbuffer[index+5]=buffer[5];
						retbuffer[index+6]=buffer[6];
						retbuffer[index+7]=buffer[7];

					}
					if(v.Type==Pin.Types.UInt64)
					{
						byte[] buffer;
						if(v.DefaultValue==null || v.DefaultValue=="")
							buffer=new byte[8];
						else
							buffer=BitConverter.GetBytes(ulong.Parse(v.DefaultValue));
						retbuffer[index]=buffer[0];
						retbuffer[index+1]=buffer[1];
						retbuffer[index+2]=buffer[2];
						retbuffer[index+3]=buffer[3];
						retbuffer[index+4]=buffer[4];
						retbuffer[index+5]=buffer[5];
						retbuffer[index+6]=buffer[6];
						retbuffer[index+7]=buffer[7];
					}
					if(v.Type==Pin.Types.Float)
					{
						byte[] buffer;
						if(v.DefaultValue==null || v.DefaultValue=="")
							buffer=BitConverter.GetBytes(0f);
						else
							buffer=BitConverter.GetBytes(float.Parse(v.DefaultValue));
						retbuffer[index]=buffer[0];
						retbuffer[index+1]=buffer[1];
						retbuffer[index+2]=buffer[2];
						retbuffer[index+3]=buffer[3];
					}
					// The Array flag is tested bitwise, so an array type is matched whatever its
					// element type bits are. Its default bytes are copied whole.
					if((v.Type & Pin.Types.Array) != 0 )
					{
						bool result;
						byte[] buffer=v.GetDefaultBuffer(out result);
						Array.Copy(buffer,0,retbuffer,index,buffer.Length);
						
					}
				}
				else
				{
					//indirizzamento bit
					int dotindex1,dotindex2,wordaddress;
					// A bit address has two dots: the middle number is the byte within the bit
					// area and the last is the bit number. For example, "x.3.5" touches byte
					// CVArea.MaxLength + 3 with mask 0x20, because the bit area follows the word
					// area in retbuffer.
					dotindex1=v.Address.IndexOf('.');
					dotindex2=v.Address.LastIndexOf('.');
					index=int.Parse(v.Address.Substring(dotindex1+1,dotindex2-dotindex1-1));
					wordaddress=int.Parse(v.Address.Substring(dotindex2+1,v.Address.Length-dotindex2-1));
					// Any default other than exactly "1", including null, clears the bit.
					if(v.DefaultValue!="1")
					{
						retbuffer[index+this.CVArea.MaxLength]&=(byte)~(1<<wordaddress);
					}
					else
					{
						//v.DefaultValue=="1"
						retbuffer[index+this.CVArea.MaxLength]|=(byte)(1<<wordaddress);
					}

				}
				return;

			}
		}

		/// <summary>
		/// Unused bytes stay 0xff. PLC variables are written first and then each program's in list
		/// order, so a later variable at the same index overwrites an earlier one. The last two
		/// bytes get the CRC16 of all the bytes before them.
		/// </summary>
		public virtual byte[] GetConstantBuffer(ref ArrayList programsToCompile)
		{
			byte[] retbuffer=new byte[this.CVArea.MaxLength+this.CVBitArea.MaxLength];
			for(int i=0;i<retbuffer.Length;i++)
				retbuffer[i]=0xff;
			foreach(Variable v in Variables)
			{
				if(v is MemoryVariable)
					AllocateConstValue((MemoryVariable)v,ref retbuffer);
			}
			foreach(Program prg in programsToCompile)
			{
				foreach(Variable v in prg.Variables)
				{
					if(v is MemoryVariable)
						AllocateConstValue((MemoryVariable)v,ref retbuffer);
				}
			}
			byte[] crc=BitConverter.GetBytes(LorleLor.Protocols.Modbus.CRC16(retbuffer,retbuffer.Length-2));
			retbuffer[retbuffer.Length-2]=crc[0];
			retbuffer[retbuffer.Length-1]=crc[1];
			return retbuffer;


		}

		/// <summary>
		/// Same layout as GetConstantBuffer, but unused bytes are zero and the last two bytes get
		/// no CRC.
		/// </summary>
		public byte[] GetConstantBuffer2(ref ArrayList programsToCompile)
		{
			byte[] retbuffer=new byte[this.CVArea.MaxLength+this.CVBitArea.MaxLength];
			for(int i=0;i<retbuffer.Length;i++)
				retbuffer[i]=0;
			foreach(Variable v in Variables)
			{
				if(v is MemoryVariable)
					AllocateConstValue((MemoryVariable)v,ref retbuffer);
			}
			foreach(Program prg in programsToCompile)
			{
				foreach(Variable v in prg.Variables)
				{
					if(v is MemoryVariable)
						AllocateConstValue((MemoryVariable)v,ref retbuffer);
				}
			}
			return retbuffer;


		}
	}
}
