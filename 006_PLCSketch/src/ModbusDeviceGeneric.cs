/*
 * A remote Modbus board that keeps its messages as MBMessageX objects instead of encoding them
 * when stored. StoreData only replaces MBMessages, and GetModbusList hands that list back
 * unchanged for this type. Compile then writes one CallsBuffer record per AI or AO message,
 * starting at byte 0, and ends the table with function code 255. ShowDialog edits the device in
 * UIModbusDeviceCompact and checks the COM board's channel totals against the PLC's limits before
 * resizing it.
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
	public class ModbusDeviceGeneric : ModbusDeviceModulo
	{
		public ModbusDeviceGeneric()
			: base()
		{
			this.Remote = true;
			this.SlotMask = 0;

			this.Name = "MR-IOMB";
			this.Remark = "IO Remoti - Dispositivo generico Modbus";
			this.Image = "IMG_PLC_MBRTUDEVICEIO";
		}

		/// <summary>
		/// WriteMessage is switched off here after ModbusDeviceCompact's constructor turned it on.
		/// </summary>
		public ModbusDeviceGeneric(PLC plc, bool slaveboard)
			: base(plc, slaveboard)
		{
			this.Remote = true;
			this.SlotMask = 0;

			this.Name = "MR-IOMB";
			this.Remark = "IO Remoti - Dispositivo generico Modbus";
			this.Image = "IMG_PLC_MBRTUDEVICEIO";

			this.ReadMessage = true;
			this.WriteMessage = false;

		}

		/// <summary>
		/// Ignores code and keeps the given list itself; CallsBuffer is not written until Compile.
		/// </summary>
		internal override void StoreData(byte code, ArrayList messages)
		{
			this.MBMessages = messages;
		}

		internal override DialogResult ShowDialog(PLC plc, SmartBoardCOM comboard)
		{
			UIModbusDeviceCompact ui = new UIModbusDeviceCompact(this, plc, comboard);
			if (ui.ShowDialog() == DialogResult.OK)
			{
				int nadc, ndac, ndi, ndo;

				// The change of the board's counts (its devices' counts less the channels it
				// already has) is added to the current totals during the limit checks; the counts
				// are read again afterwards.
				nadc = comboard.GetSubADCn() - comboard.ADCs.Count;
				ndac = comboard.GetSubDACn() - comboard.DACs.Count;
				ndi = comboard.GetSubDIn() - comboard.DIs.Count;
				ndo = comboard.GetSubDOn() - comboard.DOs.Count;

				SmartBoardCOM comboard2 = comboard;

				// A breach shows the error and returns OK without calling AdjustIO.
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


				// AdjustIO receives the absolute counts, not the differences used for the checks
				// above.
				nadc = comboard.GetSubADCn();
				ndac = comboard.GetSubDACn();
				ndi = comboard.GetSubDIn();
				ndo = comboard.GetSubDOn();

				comboard2.AdjustIO(nadc, ndac, ndi, ndo, null);
				return System.Windows.Forms.DialogResult.OK;
			}
			return System.Windows.Forms.DialogResult.Cancel;
		}

		/// <summary>
		/// Writes records from byte 0 of CallsBuffer with Slot as the code byte, and does not call
		/// base.Compile. Only AI and AO messages produce records; DI and DO messages are skipped.
		/// </summary>
		public override void Compile()
		{
			int offset = 0;


			PLCSketch.DDCCompact pip = new DDCCompact();
			this.ConfigDeviceBuffer[1] = (byte)this.Slot;


			byte[] add;
			foreach (MBMessageX x in this.MBMessages)
			{
				if (x.type == MapTypeX.AI)
				{
					CallsBuffer[offset] = (byte)this.Slot;
					CallsBuffer[1 + offset] = x.fc;
					// Address - 1 is stored big-endian with marker 0, the layout GetModbusList
					// decodes for codes below 99.
					add = System.BitConverter.GetBytes(x.address - 1);
					CallsBuffer[2 + offset] = add[1];
					CallsBuffer[3 + offset] = add[0];
					CallsBuffer[4 + offset] = 0;
					CallsBuffer[5 + offset] = (byte)x.len;
					offset += ModbusDeviceCompact.MESSAGE_BUFFER_SIZE;
				}
				if (x.type == MapTypeX.AO)
				{
					CallsBuffer[offset] = (byte)this.Slot;
					// AO records always get function code 16, whatever fc the message holds.
					CallsBuffer[1 + offset] = 16;
					add = System.BitConverter.GetBytes(x.address - 1);
					CallsBuffer[2 + offset] = add[1];
					CallsBuffer[3 + offset] = add[0];
					CallsBuffer[4 + offset] = 0;
					CallsBuffer[5 + offset] = (byte)x.len;
					offset += ModbusDeviceCompact.MESSAGE_BUFFER_SIZE;
				}
			}


			// The table ends with code 0 and function code 255. 28 AI/AO messages fill the
			// 174-byte buffer up to this terminator, and a 29th puts it past the end.
			CallsBuffer[offset] = 0;
			CallsBuffer[1 + offset] = 255;
		}
	}
}
