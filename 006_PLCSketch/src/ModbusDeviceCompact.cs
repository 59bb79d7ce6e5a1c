/*
 * Holds a Modbus device's message list and converts it to and from the byte layouts the
 * controllers use. StoreData packs MBMessageX entries into CallsBuffer as a 4-byte header followed
 * by 6-byte records, ended by a function-code byte of 255. GetMessagesLen and GetModbusList walk
 * those records back into messages, and CreateIOs sizes the board's channel lists from them. For
 * DDCX and DDCCompact controllers, CreateIOs counts channels from MBMessages instead, and
 * GetDDCXSerialBuffers emits one 32-byte record per message while advancing a shared IOPointerWce
 * cursor. ShowDialog picks the editor by controller type.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

using LorleLor.Serialization;

using PLCSketch.UI;

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class ModbusDeviceCompact : SmartBoard
	{
		/// <summary>
		/// Encoded message table. Bytes 2 and 3 hold the DAC and ADC counts. From
		/// MESSAGE_BUFFER_OFFSET on, each message gets one record: code, function code, two address
		/// bytes, a marker byte (0 for codes below 99, 255 for codes of 99 and up) and a length
		/// byte.
		/// </summary>
		[BinSerializable(901)] public byte[] CallsBuffer = null;
		[BinSerializable(902)] public int ComPort = 0;
		/// <summary>
		/// Records are 6 bytes after a 4-byte header, so 174 bytes hold the header, 28 records (4 +
		/// 28 × 6 = 172) and the terminator at offset 173.
		/// </summary>
		public const int MESSAGE_BUFFER_SIZE = 6;
		public const int MESSAGE_BUFFER_OFFSET = 4;
		public const int MESSAGE_MAXBUFFER_SIZE = 174;

		/// <summary>
		/// Message definitions as MBMessageX objects. StoreData(ArrayList) stores the caller's list
		/// itself, so later edits to that list show up here.
		/// </summary>
		[BinSerializable(903)] public ArrayList MBMessages = new ArrayList();

		/// <summary>
		/// Leaves CallsBuffer null; only the PLC constructor below allocates it at
		/// MESSAGE_MAXBUFFER_SIZE.
		/// </summary>
		public ModbusDeviceCompact()
			: base()
		{
			this.Remote = true;
			this.SlotMask = 0;

			this.Name = "Dispositivo Modbus";
			this.Remark = "Dispositivo Generico Modbus RTU";
			this.Image = "IMG_PLC_MBRTUDEVICE";
		}

		/// <summary>
		/// Turns on both ReadMessage and WriteMessage; several subclasses turn writing back off
		/// after this runs.
		/// </summary>
		public ModbusDeviceCompact(PLC plc, bool slaveboard)
			: base(plc, slaveboard)
		{
			this.Remote = true;
			this.SlotMask = 0;

			this.Name = "Dispositivo Modbus";
			this.Remark = "Dispositivo Generico Modbus RTU";
			this.Image = "IMG_PLC_MBRTUDEVICE";

			this.ReadMessage = true;
			this.WriteMessage = true;

			this.CallsBuffer = new System.Byte[ModbusDeviceCompact.MESSAGE_MAXBUFFER_SIZE];

		}




		internal void StoreData(ArrayList messages)
		{
			MBMessages = messages;
		}

		/// <summary>
		/// Appends one 32-byte record per message and moves the address cursor past each one's
		/// data, so the next message, or the next board given the same cursor, lands after it.
		/// messages grows by one per record, and comn goes into byte 19 of every record.
		/// </summary>
		public override byte[] GetDDCXSerialBuffers(int comn, ref int messages, ref IOPointerWce address)
		{
			byte[] buffers = new byte[32 * MBMessages.Count];

			int offset = 0;
			foreach (MBMessageX msg in MBMessages)
			{
				byte[] buffer = new byte[32];
				buffer[0] = 0;
				// Bits 5-7 of byte 1 carry the low three bits of DefaultValuesOnError; for
				// example, 5 gives 0xA0.
				buffer[1] = (byte)((msg.DefaultValuesOnError & 7) << 5);
				buffer[2] = msg.fc;
				// BitConverter writes in host byte order, and the update time is cut to 16 bits
				// first.
				byte[] tbuff = System.BitConverter.GetBytes((ushort)(msg.UpdateTime));
				buffer[4] = tbuff[0];
				buffer[5] = tbuff[1];
				buffer[6] = (byte)(msg.SlaveCode);
				tbuff = System.BitConverter.GetBytes(msg.address);
				buffer[8] = tbuff[0];
				buffer[9] = tbuff[1];
				buffer[10] = tbuff[2];
				buffer[11] = tbuff[3];

				// Bytes 12-15 hold where the data is placed, taken from the cursor field for the
				// message's type. For AI, AIAddress is rebased from StartAIEUAddress onto
				// StartAIbinAddress.
				if (msg.type == MapTypeX.AI)
					tbuff = System.BitConverter.GetBytes(address.AIAddress - address.StartAIEUAddress + address.StartAIbinAddress);
				if (msg.type == MapTypeX.AO)
					tbuff = System.BitConverter.GetBytes(address.AOAddress);
				if (msg.type == MapTypeX.DI)
					tbuff = System.BitConverter.GetBytes(address.DIAddress);
				if (msg.type == MapTypeX.DO)
					tbuff = System.BitConverter.GetBytes(address.DOAddress);

				buffer[12] = tbuff[0];
				buffer[13] = tbuff[1];
				buffer[14] = tbuff[2];
				buffer[15] = tbuff[3];
				// Byte count of the reply data. Codes 3 and 4 read 16-bit registers, so len 5
				// gives 10 bytes; other codes use len as is. The cast keeps only the low 8 bits.
				buffer[16] = (byte)(msg.len * ((msg.fc == 3 || msg.fc == 4) ? 2 : 1));
				buffer[17] = 0;
				buffer[18] = 0;
				buffer[19] = (byte)comn;

				if (msg.type == MapTypeX.AI)
				{
					// Analog cursors move in whole words: 10 data bytes add 5 to the count and 10
					// to the address. An odd byte count drops its last byte.
					address.AICount += ((buffer[16]) >> 1);
					address.AIAddress += ((buffer[16] >> 1) * 2);
				}

				if (msg.type == MapTypeX.AO)
				{
					address.AOCount += ((buffer[16]) >> 1);
					address.AOAddress += ((buffer[16] >> 1) * 2);
				}

				if (msg.type == MapTypeX.DI)
				{
					// Digital records set bit 0 of byte 0 and store the bit count and the starting
					// bit within the current word.
					buffer[0] |= 1;
					buffer[17] = (byte)(msg.nbits);
					buffer[18] = address.DIBitCount;
					address.DICount += msg.nbits;
					// Bits pack into words of 16, or 8 for codes of 64 and up. With fc 2, a start
					// at bit 14 and 4 bits, the position runs 15, wraps to 0 with DIAddress + 1,
					// then 1 and 2.
					for (int w = 0; w < msg.nbits; w++)
					{
						address.DIBitCount++;
						if (address.DIBitCount >= ((msg.fc >= 64) ? 8 : 16))
						{
							address.DIBitCount = 0;
							address.DIAddress++;
						}
					}
				}

				if (msg.type == MapTypeX.DO)
				{
					buffer[0] |= 1;
					buffer[17] = (byte)(msg.nbits);
					buffer[18] = address.DOBitCount;
					address.DOCount += msg.nbits;
					for (int w = 0; w < msg.nbits; w++)
					{
						address.DOBitCount++;
						if (address.DOBitCount >= ((msg.fc >= 64) ? 8 : 16))
						{
							address.DOBitCount = 0;
							address.DOAddress++;
						}
					}
				}

				// Bit 7 of byte 0 marks a disabled message; its record is still emitted and
				// counted.
				if (msg.Disabled)
					buffer[0] |= 0x80;

				messages++;
				Array.Copy(buffer, 0, buffers, offset, 32);
				offset += 32;
			}
			return buffers;
		}


		/// <summary>
		/// Returns MBMessages itself for a DDCX controller or a ModbusDeviceGeneric. Otherwise it
		/// decodes CallsBuffer into new MBMessageX objects that carry only fc, address and len.
		/// </summary>
		public ArrayList GetModbusList(PLC plc)
		{
			if (plc is DDCX)
				return MBMessages;

			if (this is ModbusDeviceGeneric)
				return MBMessages;

			ArrayList messages = new ArrayList();

			byte mess = GetMessagesLen();
			int offset = PLCSketch.ModbusDeviceCompact.MESSAGE_BUFFER_OFFSET;
			for (int w = 0; w < mess; w++)
			{
				int readsize = 0;
				int maxreadsize = 0;


				int address = 0;

				byte[] add = new byte[4];
				// Codes below 99 were stored big-endian (byte 2 high), while codes of 99 and up
				// were stored low byte first. The bytes are put back in that order and read with
				// BitConverter.
				if (CallsBuffer[offset + 1] < 99)
				{
					add[1] = CallsBuffer[offset + 2];
					add[0] = CallsBuffer[offset + 3];
					add[2] = 0;
					add[3] = 0;
				}
				else
				{
					add[1] = CallsBuffer[offset + 3];
					add[0] = CallsBuffer[offset + 2];
					add[2] = 0;
					add[3] = 0;
				}

				if (CallsBuffer[offset + 1] == 101)
				{
					readsize = CallsBuffer[offset + 5];
					address = System.BitConverter.ToInt32(add, 0);
				}

				if (CallsBuffer[offset + 1] == 103)
				{
					maxreadsize = CallsBuffer[offset + 5];
					address = System.BitConverter.ToInt32(add, 0);
				}

				// Codes 3, 4, 6 and 16 were stored as address - 1 and keep their length in the low
				// 6 bits. Stored 0x9C40 with length byte 0x45 reads back as address 40001, len 5.
				// Codes 101 and 103 use the whole length byte and no + 1.
				if (CallsBuffer[offset + 1] == 3 ||
					CallsBuffer[offset + 1] == 4)
				{
					readsize = CallsBuffer[offset + 5] & 0x3F;
					address = System.BitConverter.ToInt32(add, 0) + 1;
				}

				if (CallsBuffer[offset + 1] == 16 ||
					CallsBuffer[offset + 1] == 6)
				{
					maxreadsize = CallsBuffer[offset + 5] & 0x3F;
					address = System.BitConverter.ToInt32(add, 0) + 1;
				}

				// Read codes (101, 3, 4) and write codes (103, 6, 16) each give one message; a
				// zero length adds nothing.
				if (readsize > 0)
				{
					SmartBoard.MBMessageX msg = new SmartBoard.MBMessageX();
					msg.fc = CallsBuffer[offset + 1];
					msg.address = address;
					msg.len = readsize;
					messages.Add(msg);
				}

				if (maxreadsize > 0)
				{
					SmartBoard.MBMessageX msg = new SmartBoard.MBMessageX();
					msg.fc = CallsBuffer[offset + 1];
					msg.address = address;
					msg.len = maxreadsize;
					messages.Add(msg);
				}

				offset += ModbusDeviceCompact.MESSAGE_BUFFER_SIZE;
			}
			return messages;
		}

		/// <summary>
		/// Counts consecutive records from MESSAGE_BUFFER_OFFSET whose function code is 101, 103,
		/// 3, 4, 6 or 16. It stops at the first 255 or any other value, and examines at most 28
		/// records; index 1 + w + 4 is the function-code byte of the record at 4 + w.
		/// </summary>
		public byte GetMessagesLen()
		{
			byte result = 0;
			for (int w = 0; w < this.CallsBuffer.Length - ModbusDeviceCompact.MESSAGE_BUFFER_SIZE; w += ModbusDeviceCompact.MESSAGE_BUFFER_SIZE)
			{
				if (this.CallsBuffer[1 + w + 4] == 255)
					break;
				if (this.CallsBuffer[1 + w + 4] != 101 && this.CallsBuffer[1 + w + 4] != 103 &&
					this.CallsBuffer[1 + w + 4] != 3 && this.CallsBuffer[1 + w + 4] != 4 &&
					this.CallsBuffer[1 + w + 4] != 6 && this.CallsBuffer[1 + w + 4] != 16)
					break;
				result++;
			}
			if (result == 0)
				this.CallsBuffer[6] = 255;

			return result;
		}

		/// <summary>
		/// Rebuilds the board's channel lists to match its messages; the controller type decides
		/// where the counts come from and what settings survive.
		/// </summary>
		public void CreateIOs(PLC plc)
		{
			if (plc is PLCSketch.DDCX)
			{
				int DICount = 0, ADCount = 0, DOCount = 0, DACount = 0;


				ADCount = 0;
				DACount = 0;
				DICount = 0;
				DOCount = 0;

				foreach (MBMessageX msg in MBMessages)
				{
					if (msg.type == MapTypeX.AI)
					{
						// Analog messages with codes of 100 and up count each unit of len twice,
						// so fc 101 with len 3 makes 6 ADCs. DI and DO take one channel per bit.
						ADCount += msg.len * (msg.fc >= 100 ? 2 : 1);
					}

					if (msg.type == MapTypeX.AO)
					{
						DACount += msg.len * (msg.fc >= 100 ? 2 : 1);
					}

					if (msg.type == MapTypeX.DI)
						DICount += msg.nbits;

					if (msg.type == MapTypeX.DO)
						DOCount += msg.nbits;
				}

				// ADCs are rebuilt only when their number changes, carrying SensorID and Samples
				// over by position; added channels get SensorID 999900 and Samples 0. DACs, DIs
				// and DOs below are always recreated from scratch.
				if (ADCount != this.ADCs.Count)
				{
					System.Collections.Generic.List<int> ch = new System.Collections.Generic.List<int>();
					System.Collections.Generic.List<byte> ch_2 = new System.Collections.Generic.List<byte>();
					for (int i = 0; i < this.ADCs.Count; i++)
					{
						ch.Add((this.ADCs[i] as ADC).SensorID);
						ch_2.Add((this.ADCs[i] as ADC).Samples);
					}

					this.ADCs.Clear();

					for (int i = 0; i < ADCount; i++)
					{
						ADC soc = this.AddADC(ADCSetting.ADCChannelType.INPUT_ALL);
						if (i < ch.Count)
							soc.SensorID = ch[i];
						else
							soc.SensorID = 999900;

						if (i < ch_2.Count)
							soc.Samples = ch_2[i];
						else
							soc.Samples = 0;
					}

				}


				this.DACs.Clear();
				this.DIs.Clear();
				this.DOs.Clear();

				for (int i = 0; i < DACount; i++)
				{
					this.AddDAC();
				}

				for (int i = 0; i < DICount; i++)
				{
					this.AddDI();
				}

				for (int i = 0; i < DOCount; i++)
				{
					this.AddDO();
				}

				return;
			}


			// DDCCompact always starts from empty lists and makes every analog input a 0-10V
			// channel with SensorID 0.
			if (plc is PLCSketch.DDCCompact)
			{
				int DICount = 0, ADCount = 0, DOCount = 0, DACount = 0;

				ADCs.Clear();
				DACs.Clear();
				DIs.Clear();
				DOs.Clear();


				ADCount = 0;
				DACount = 0;
				DICount = 0;
				DOCount = 0;

				foreach (MBMessageX msg in MBMessages)
				{
					if (msg.type == MapTypeX.AI)
					{
						ADCount += msg.len * (msg.fc >= 100 ? 2 : 1);
					}

					if (msg.type == MapTypeX.AO)
					{
						DACount += msg.len * (msg.fc >= 100 ? 2 : 1);
					}

					if (msg.type == MapTypeX.DI)
						DICount += msg.nbits;

					if (msg.type == MapTypeX.DO)
						DOCount += msg.nbits;
				}


				for (int i = 0; i < ADCount; i++)
				{
					ADC soc = this.AddADC(ADCSetting.ADCChannelType.INPUT_010V);
					soc.SensorID = 0;
				}

				for (int i = 0; i < DACount; i++)
				{
					this.AddDAC();
				}

				for (int i = 0; i < DICount; i++)
				{
					this.AddDI();
				}

				for (int i = 0; i < DOCount; i++)
				{
					this.AddDO();
				}

				return;
			}


			// Any other controller sizes only ADCs and DACs from CallsBuffer; DIs and DOs are
			// cleared and stay empty.
			byte mess = GetMessagesLen();
			int offset = PLCSketch.ModbusDeviceCompact.MESSAGE_BUFFER_OFFSET;

			ADCs.Clear();
			DACs.Clear();
			DIs.Clear();
			DOs.Clear();


			int oADC = 0, oDAC = 0;


			for (int w = 0; w < mess; w++)
			{
				// Codes 101 and 103 add half their length byte, and codes 3/4 and 6/16 add its low
				// 6 bits; a 101 record with length 64 adds 32 ADCs.
				if (CallsBuffer[offset + 1] == 101)
				{
					oADC += CallsBuffer[offset + 5] >> 1;
				}
				else if (CallsBuffer[offset + 1] == 103)
				{
					oDAC += CallsBuffer[offset + 5] >> 1;
				}
				else if (CallsBuffer[offset + 1] == 3 ||
					CallsBuffer[offset + 1] == 4)
				{
					oADC += CallsBuffer[offset + 5] & 0x3F;
				}
				else if (CallsBuffer[offset + 1] == 16 ||
					CallsBuffer[offset + 1] == 6)
				{
					oDAC += CallsBuffer[offset + 5] & 0x3F;
				}

				offset += ModbusDeviceCompact.MESSAGE_BUFFER_SIZE;
			}

			for (int w = 0; w < oADC; w++)
			{
				this.AddADC(ADCSetting.ADCChannelType.INPUT_ALL);
			}

			for (int w = 0; w < oDAC; w++)
			{
				this.AddDAC();
			}

		}


		/// <summary>
		/// CreateIOs runs first, so counting also rebuilds the channel lists.
		/// </summary>
		public int GetADCN(PLC plc)
		{
			CreateIOs(plc);
			return ADCs.Count;
		}
		/// <summary>
		/// Scrive fuori buffer eseguibile. Il codice e contenuto nell'elenco messaggi.
		/// </summary>
		internal override void StoreData(byte code, ArrayList messages)
		{

			// The buffer is zeroed first so no bytes from a longer earlier table remain after the
			// new terminator.
			System.Array.Clear(CallsBuffer, 0, CallsBuffer.Length);



			CallsBuffer[0] = 0;
			CallsBuffer[1] = 0;
			// Header bytes 2 and 3 take the current DAC and ADC counts, cut to 8 bits.
			CallsBuffer[2] = (byte)this.DACs.Count;
			CallsBuffer[3] = (byte)this.ADCs.Count;

			int offset = PLCSketch.ModbusDeviceCompact.MESSAGE_BUFFER_OFFSET;

			// Up to 28 messages fit; a 29th record's address bytes fall past the buffer's end and
			// throw IndexOutOfRangeException.
			for (int w = 0; w < messages.Count; w++)
			{
				MBMessageX x = (messages[w] as MBMessageX);
				byte[] add;

				// Codes below 99 store address - 1 big-endian with marker 0, so address 40001
				// gives bytes 0x9C, 0x40. Codes of 99 and up store the address as given, low byte
				// first, with marker 255.
				if (x.fc < 99)
				{
					add = System.BitConverter.GetBytes(x.address - 1);
					CallsBuffer[offset + 2] = add[1];
					CallsBuffer[offset + 3] = add[0];
					CallsBuffer[offset + 4] = 0;
				}
				else
				{
					add = System.BitConverter.GetBytes(x.address);
					CallsBuffer[offset + 2] = add[0];
					CallsBuffer[offset + 3] = add[1];
					CallsBuffer[offset + 4] = 255;

				}

				CallsBuffer[offset] = code;
				CallsBuffer[offset + 1] = x.fc;
				CallsBuffer[offset + 5] = (byte)x.len;
				offset += MESSAGE_BUFFER_SIZE;
			}
			// The 255 terminator goes in the function-code slot right after the last record, which
			// is where GetMessagesLen stops.
			if (offset < ModbusDeviceCompact.MESSAGE_MAXBUFFER_SIZE - 1)
			{
				CallsBuffer[offset + 1] = 255;
			}
		}

		public override void Compile()
		{
			base.Compile();
		}

		/// <summary>
		/// DDCX boards are edited with UIModbusBoardX and then renamed. Other controllers use
		/// UIModbusDeviceCompact, then check the COM board's channel totals against the PLC's
		/// limits before AdjustIO applies them.
		/// </summary>
		internal virtual System.Windows.Forms.DialogResult ShowDialog(PLC plc, SmartBoardCOM comboard)
		{
			if (plc is PLCSketch.DDCX)
			{
				UIModbusBoardX ui = new UIModbusBoardX(this, plc);
				if (ui.ShowDialog() == DialogResult.OK)
				{
					plc.Boards.AdjustName();
					return System.Windows.Forms.DialogResult.OK;
				}
			}
			else
			{
				UIModbusDeviceCompact ui = new UIModbusDeviceCompact(this, plc, comboard);
				if (ui.ShowDialog() == DialogResult.OK)
				{
					int nadc, ndac, ndi, ndo;

					SmartBoardCOM board = comboard;

					nadc = board.GetSubADCn();
					ndac = board.GetSubDACn();
					ndi = board.GetSubDIn();
					ndo = board.GetSubDOn();


					// The COM board's full sub-device counts are added to the PLC's current
					// totals. A limit breach shows the error and still returns OK, but AdjustIO is
					// not called.
					if (plc.Boards.ADCs.Count + nadc > plc.MaxAI)
					{
						System.Windows.Forms.MessageBox.Show(string.Format(
								App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXAIS"), plc.MaxAI),
							   App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), MessageBoxButtons.OK, MessageBoxIcon.Error);

						return System.Windows.Forms.DialogResult.OK;
					}

					if (plc.Boards.DACs.Count + ndac > plc.MaxAO)
					{
						System.Windows.Forms.MessageBox.Show(string.Format(
								App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXAOS"), plc.MaxAO),
							   App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), MessageBoxButtons.OK, MessageBoxIcon.Error);

						return System.Windows.Forms.DialogResult.OK;
					}

					if (plc.Boards.DIs.Count + ndi > plc.MaxDI)
					{
						System.Windows.Forms.MessageBox.Show(string.Format(
								App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXDIS"), plc.MaxDI),
							   App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), MessageBoxButtons.OK, MessageBoxIcon.Error);

						return System.Windows.Forms.DialogResult.OK;
					}

					if (plc.Boards.DOs.Count + ndo > plc.MaxDO)
					{
						System.Windows.Forms.MessageBox.Show(string.Format(
								App.Resources.GetString("MESSAGE_PLCCOMPOSER_MAXDOS"), plc.MaxDO),
							   App.Resources.GetString("MESSAGE_CAPTION_PLCCOMPOSER"), MessageBoxButtons.OK, MessageBoxIcon.Error);

						return System.Windows.Forms.DialogResult.OK;
					}

					board.AdjustIO(nadc, ndac, ndi, ndo, null);
					return System.Windows.Forms.DialogResult.OK;

				}
			}

			// Cancel is returned only when the dialog itself was not confirmed.
			return System.Windows.Forms.DialogResult.Cancel;
		}


	}
}
