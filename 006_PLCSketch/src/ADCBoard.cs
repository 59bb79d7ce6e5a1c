/*
 * Describes an ADC board with fixed bus addresses and a 33-byte configuration buffer whose last
 * byte holds a checksum. The PLC constructor fills the leading register bytes and then calls
 * CalcChecksum. EnableCorrect and GetTuneBuffer both work on bit 3 of byte 0. The correction table
 * is read or written at TableAddress, either through a supplied protocol or through App.Channel.
 */
using System;
using LorleLor.Serialization;

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class ADCBoard: BoardBase
	{
		public static UInt32 ADC_BUS_ADDRESS = 1489;
		public UInt32 TableAddress;
		public UInt32 ADCAddress;
		public UInt32 DiagnosticAddress;
		public byte m_olddata1;

		#region Constructors and Initializers
		/// <summary>
		/// Sets the same addresses as the PLC constructor, but the buffer stays all zero and
		/// CalcChecksum is not called.
		/// </summary>
		public ADCBoard()
		{
			CFGAddress = 0;
			ADCAddress = 48;															//0.3 BUS1490	ADCAddress in BIT
			TableAddress = 33;
			DiagnosticAddress = 304;
			ReadMessage = true;
			WriteMessage = false;
			
			ConfigurationBuffer = new byte[33];
			SlotMask = 0x20;
		}

		public ADCBoard(PLC plc): base(plc)
		{
			CFGAddress = 0;
			ADCAddress = 48;															//0.3
			TableAddress = 33;
			DiagnosticAddress = 304;
			ReadMessage = true;
			WriteMessage = false;

			ConfigurationBuffer = new byte[33];
			SlotMask = 0x20;

			Array.Clear(ConfigurationBuffer, 0, ConfigurationBuffer.Length);
			ConfigurationBuffer[0] = 0x26;
			ConfigurationBuffer[1] = 5;		//Enable					0xF0001041
			ConfigurationBuffer[2] = 63;		//ADC_ACQ_C				0xF0001003
			ConfigurationBuffer[3] = 2;		//ADC_BUFFER_C				0xF0001006
			ConfigurationBuffer[4] = 9;		//ADC_COEFF_PGA25			0xF0001007
			ConfigurationBuffer[5] = 9;		//ADC_COEFF_PGA4			0xF0001008
			ConfigurationBuffer[6] = 0;				//0xF0001009
			ConfigurationBuffer[7] = 0;				//0xF000100A
			ConfigurationBuffer[8] = 0;				//0xF000100B
			ConfigurationBuffer[9] = 0;				//0xF000100C
			ConfigurationBuffer[10] = 0x20;			//0xF0001011
			ConfigurationBuffer[11] = 0;			//0xF000100E

			// Runs after every byte is set, so the checksum covers the final contents.
			CalcChecksum();
		}
		#endregion

		#region Properties
		/// <summary>
		/// Works on a copy so ConfigurationBuffer stays unchanged, and keeps the replaced byte 3 in
		/// m_olddata1.
		/// </summary>
		public virtual byte[] GetTuneBuffer()
		{
			byte[] buffer = new byte[ConfigurationBuffer.Length];

			//Copy Configuration
			Array.Copy(ConfigurationBuffer, buffer, ConfigurationBuffer.Length);

			//Clear Bits
			buffer[0] &= 0xF7;		//Disable Correction 

			//save Trigger before
			m_olddata1 = buffer[3];
			buffer[3] = 1;			//Set Trigger always

			// Checksums bytes 0 to 31 and stores the first byte of the result in byte 32.
			buffer[32] = BitConverter.GetBytes(LorleLor.Protocols.Modbus.Checksum(buffer, buffer.Length - 1))[0];

			return buffer;
		}

		public virtual bool EnableCorrect
		{
			get
			{
				return false;
			}
			set
			{
				// 0x08 sets only bit 3 and 0xF7 clears only bit 3, so 0x26 becomes 0x2E and back.
				if (value)
					ConfigurationBuffer[0] |= 0x08;
				else
					ConfigurationBuffer[0] &= 0xF7;

				// Byte 0 changed, so the stored checksum must be recomputed.
				CalcChecksum();
			}
		}
		#endregion

		#region Table methods
		internal bool WriteCorrectionTable(byte[] buffer, BoardProtocol protocol)
		{
			return WriteConfiguration(buffer, buffer.Length, (int)TableAddress, protocol);
		}

		internal bool ReadCorrectionTable(out byte[] buffer, BoardProtocol protocol)
		{
			bool ret = false;

			// Allocates four bytes per ADC plus two; for example, 8 ADCs give 34 bytes.
			buffer = new byte[(ADCs.Count)*4 + 2];
			try
			{
				// A null protocol falls back to reading the board's mapped EEPROM through
				// App.Channel.
				if (protocol != null)
				{
					ret = protocol.ReadMemory(LocalRemoteSlot, (int)TableAddress, buffer.Length, ref buffer, true);
				}
				else
					ret = App.Channel.ReadBoardMappedEEPROM(LocalRemoteSlot, TableAddress, buffer.Length, ref buffer);

				return ret;
			}
			catch { return false; }
		}
		#endregion
	}
}
