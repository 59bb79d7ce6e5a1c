/*
 * A base for fixed remote I/O modules addressed by slot, whose Modbus table comes from the board's
 * channel counts rather than from a message list. Compile runs ModbusDeviceCompact's compile, then
 * writes up to four CallsBuffer records starting at byte 0. They go in the order analog in, analog
 * out, digital in, digital out, each skipped when its channel list is empty, and are followed by a
 * 0/255 terminator.
 */
using System;
using System.Windows.Forms;
using LorleLor.Serialization;

using PLCSketch.UI;

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class ModbusDeviceModulo : ModbusDeviceCompact
	{
		[BinSerializable(1001)]
		public int UpdateTime;
		[BinSerializable(1002)]
		public int DefaultValuesIfError;
		[BinSerializable(1005)]
		public int ResInt121;
		[BinSerializable(1006)]
		public int ResInt122;
		[BinSerializable(1007)]
		public int ResInt123;
		[BinSerializable(1008)]
		public string ResString1;
		[BinSerializable(1009)]
		public bool ResB1;
		[BinSerializable(1010)]
		public bool ResB2;
		[BinSerializable(1011)]
		public bool ResB3;

		public ModbusDeviceModulo()
			: base()
		{
			// New modules start at slot 1, which Compile writes as the code byte of every record.
			this.Slot = 1;
			this.UpdateTime = 0;
			this.ResString1 = "";
			this.DefaultValuesIfError = 1;
		}

		public ModbusDeviceModulo(PLC plc, bool slaveboard)
			: base(plc, slaveboard)
		{
			this.Slot = 1;
			this.UpdateTime = 0;
			this.ResString1 = "";
			this.DefaultValuesIfError = 1;
		}

		/// <summary>
		/// comboard is not used. Once the properties dialog is confirmed, only AdjustName runs,
		/// with no limit check and no AdjustIO.
		/// </summary>
		internal override DialogResult ShowDialog(PLC plc, SmartBoardCOM comboard)
		{
			UIMBBoardProperties ui = new UIMBBoardProperties(plc, this);
			if (ui.ShowDialog() == DialogResult.OK)
			{
				plc.Boards.AdjustName();
				return System.Windows.Forms.DialogResult.OK;
			}
			return System.Windows.Forms.DialogResult.Cancel;

		}



		public override void Compile()
		{

			base.Compile();

			int offset = 0;
			byte[] add;
			// The DDCCompact instance serves only to supply its internal area addresses for the
			// records.
			PLCSketch.DDCCompact pip = new DDCCompact();


			// Reads use function code 101 and writes use 103, each with a 3-byte address stored
			// low byte first. Analog lengths hold the count shifted left by 4, so 4 ADCs give 64;
			// digital lengths hold the count itself.
			if (this.ADCs.Count > 0)
			{
				CallsBuffer[offset] = (byte)this.Slot;
				CallsBuffer[1 + offset] = 101;
				add = System.BitConverter.GetBytes(pip.INTERNAL_AIBINAREA_ADDRESS);
				CallsBuffer[2 + offset] = add[0];
				CallsBuffer[3 + offset] = add[1];
				CallsBuffer[4 + offset] = add[2];
				CallsBuffer[5 + offset] = (byte)(this.ADCs.Count << 4);
				offset += ModbusDeviceCompact.MESSAGE_BUFFER_SIZE;
			}

			if (this.DACs.Count > 0)
			{
				CallsBuffer[offset] = (byte)this.Slot;
				CallsBuffer[1 + offset] = 103;
				add = System.BitConverter.GetBytes(0xFF0106);
				CallsBuffer[2 + offset] = add[0];
				CallsBuffer[3 + offset] = add[1];
				CallsBuffer[4 + offset] = add[2];
				CallsBuffer[5 + offset] = (byte)(this.DACs.Count << 4);
				offset += ModbusDeviceCompact.MESSAGE_BUFFER_SIZE;
			}

			if (this.DIs.Count > 0)
			{
				CallsBuffer[offset] = (byte)this.Slot;
				CallsBuffer[1 + offset] = 101;
				add = System.BitConverter.GetBytes(pip.INTERNAL_DIAREA_ADDRESS);
				CallsBuffer[2 + offset] = add[0];
				CallsBuffer[3 + offset] = add[1];
				CallsBuffer[4 + offset] = add[2];
				CallsBuffer[5 + offset] = (byte)(this.DIs.Count);
				offset += ModbusDeviceCompact.MESSAGE_BUFFER_SIZE;
			}

			if (this.DOs.Count > 0)
			{
				CallsBuffer[offset] = (byte)this.Slot;
				CallsBuffer[1 + offset] = 103;
				add = System.BitConverter.GetBytes(0xFF0112);
				CallsBuffer[2 + offset] = add[0];
				CallsBuffer[3 + offset] = add[1];
				CallsBuffer[4 + offset] = add[2];
				CallsBuffer[5 + offset] = (byte)(this.DOs.Count);
				offset += ModbusDeviceCompact.MESSAGE_BUFFER_SIZE;
			}
			CallsBuffer[offset] = 0;
			CallsBuffer[1 + offset] = 255;
		}
	}
}
