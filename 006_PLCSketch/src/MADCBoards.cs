/*
 * Describes a catalogue of PLC expansion boards, one class per board variant, used to build a
 * configuration. Each class has two constructors. The parameterless one sets only descriptive
 * fields. The PLC one also adds analog and digital channels and stamps each analog input with a
 * SensorID and CompatibleHardwareType. Boards that override GetI2CBuffers or GetRS485Buffers emit
 * fixed-size message records into a fresh byte array. Each record is closed by FillUpdateRMode or
 * FillUpdateWMode, and the call advances the caller's IOPointer and message counter. Because that
 * IOPointer is passed by ref, the order in which boards are asked for buffers decides where each
 * board's channels land.
 */
using System;
using System.Text;
using LorleLor;

namespace PLCSketch
	{
	/// <summary>
	/// Board with four 0-10V analog inputs and four analog outputs, exchanged over two I2C records.
	/// </summary>
	[LorleLor.Serialization.FileVersion("CFG_V01")]
	public class MLAA44_010V : IO22MIX
		{
		/// <summary>
		/// Sets only the catalogue fields; no channels are added, so nothing here may index ADCs.
		/// </summary>
		public MLAA44_010V()
			{
			Name = "ML-AA44-010V";
			Remark = "4 ingressi Analogici 0-10V 4 Uscite Anlogiche";
			Remote = false;
			Internal = false;
			Image = "IMG_PLC_AA44";
			SlotMask = 96;
			IsSmartBoard = true;
			ReadMessage = true;
			WriteMessage = true;
			BusCurrentmA = 60;
			}

		/// <summary>
		/// Channel indices follow the order of the Add calls: ADCs[0..3] are the four inputs added
		/// below, and the sensor and hardware-type assignments that follow rely on that.
		/// </summary>
		public MLAA44_010V(PLC plc)
			: base(plc)
		{

			Name = "ML-AA44-010V";
			Remark = "4 ingressi Analogici 0-10V 4 Uscite Anlogiche";
			Remote = false;
			Internal = false;
			SlotMask = 96;
			ReadMessage = true;
			WriteMessage = true;
			BusCurrentmA = 80;
			IsSmartBoard = true;
			Image = "IMG_PLC_AA44";

			// Each input is created as INPUT_010V, and CompatibleHardwareType below is set to the
			// same type, keeping creation and compatibility in step.
			AddADC(ADCSetting.ADCChannelType.INPUT_010V);
			AddADC(ADCSetting.ADCChannelType.INPUT_010V);
			AddADC(ADCSetting.ADCChannelType.INPUT_010V);
			AddADC(ADCSetting.ADCChannelType.INPUT_010V);
			AddDAC();
			AddDAC();
			AddDAC();
			AddDAC();

			((ADC)ADCs[0]).SensorID = 0;
			((ADC)ADCs[1]).SensorID = 0;
			((ADC)ADCs[2]).SensorID = 0;
			((ADC)ADCs[3]).SensorID = 0;


			((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
                ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
                ((ADC)ADCs[2]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
                ((ADC)ADCs[3]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;

            }
		/// <summary>
		/// Builds one read record for the inputs and one write record for the outputs, each 11
		/// bytes long. It consumes eight address units from both AIAddress and AOAddress and adds 2
		/// to messages.
		/// </summary>
		public override byte[] GetI2CBuffers(ref int messages, ref IOPointer address)
			{
			int c = 0;
			// 22 bytes holds exactly two 11-byte records, at offsets 0 and 11.
			byte[] buf = new byte[22];
			byte[] b = new byte[4];
			//RMODE AI
			buf[c] = 8;
			// The read record targets an odd bus value derived from the slot; for Slot 3 this is 1
			// + 6 = 7.
			buf[c + 1] = (byte)(1 + (this.Slot << 1));
			buf[c + 2] = 8;
			// Only the first three bytes of the converted address are copied, so on a
			// little-endian host the record carries the low 24 bits of AIAddress.
			b = BitConverter.GetBytes(address.AIAddress);
			buf[c + 3] = b[0];
			buf[c + 4] = b[1];
			buf[c + 5] = b[2];
			// The record keeps the pre-increment address. Four channels take eight units, two per
			// channel; for example, AIAddress 100 gives channels 100..107 and leaves the pointer
			// at 108.
			address.AIAddress = address.AIAddress + 8;
			address.AICount = (ushort)((address.AICount) + 4);
			buf[c + 6] = 0;
			buf[c + 7] = 0;
			buf[c + 8] = 0;
			buf[c + 9] = 0;
			buf[c + 10] = 0;
			// Runs after the record's fixed bytes are written, given the record's start offset,
			// which is 0 here because this is the first record.
			FillUpdateRMode(ref buf, 0);
			messages = messages + 1;
			// Moves to offset 11, where the write record begins.
			c = c + 11;

			//WMODE AO

			buf[c] = 1;
			// The write record uses the even value next to the read record's odd one; for Slot 3
			// this is 6 against 7.
			buf[c + 1] = (byte)(0 + (this.Slot << 1));
			buf[c + 2] = 8;
			b = BitConverter.GetBytes(address.AOAddress);
			buf[c + 3] = b[0];
			buf[c + 4] = b[1];
			buf[c + 5] = b[2];
			// The output pointer advances exactly like the input pointer: eight units for four
			// channels.
			address.AOAddress = address.AOAddress + 8;
			address.AOCount = (ushort)((address.AOCount) + 4);
			buf[c + 6] = 0;
			buf[c + 7] = 0;
			buf[c + 8] = 0;
			// Besides the leading byte, this is the only fixed byte that differs between the write
			// record and the read record.
			buf[c + 9] = 1;
			buf[c + 10] = 0;
			// Passes c (11) so the write helper works on the second record, not the first.
			FillUpdateWMode(ref buf, c);
			messages = messages + 1;
			return buf;
			}

		}

	/// <summary>
	/// Same layout as MLAA44_010V but with 0-1700 Ohm inputs, sensor id 24 and the INPUT_R1700
	/// hardware type.
	/// </summary>
	[LorleLor.Serialization.FileVersion("CFG_V01")]
	public class MLAA44_R1700 : IO22MIX
		{
		public MLAA44_R1700()
			{
			Name = "ML-AA44-R1700";
			Remark = "4 ingressi Analogici 0-1700 Ohm 4 Uscite Anlogiche";
			Remote = false;
			Internal = false;
			Image = "IMG_PLC_AA44";
			SlotMask = 96;
			ReadMessage = true;
			WriteMessage = true;
			IsSmartBoard = true;
			BusCurrentmA = 60;
			}

		/// <summary>
		/// As with the 0-10V variant, ADCs[0..3] exist only because the four AddADC calls run
		/// before the index assignments below.
		/// </summary>
		public MLAA44_R1700(PLC plc)
			: base(plc)
		{

			Name = "ML-AA44-R1700";
			Remark = "4 ingressi Analogici 0-1700 Ohm 4 Uscite Anlogiche";
			Remote = false;
			Internal = false;
			SlotMask = 96;
			ReadMessage = true;
			WriteMessage = true;
			BusCurrentmA = 80;
			IsSmartBoard = true;
			Image = "IMG_PLC_AA44";

			// The channel type passed here matches the CompatibleHardwareType assigned further
			// down.
			AddADC(ADCSetting.ADCChannelType.INPUT_R1700);
			AddADC(ADCSetting.ADCChannelType.INPUT_R1700);
			AddADC(ADCSetting.ADCChannelType.INPUT_R1700);
			AddADC(ADCSetting.ADCChannelType.INPUT_R1700);
			AddDAC();
			AddDAC();
			AddDAC();
			AddDAC();

			((ADC)ADCs[0]).SensorID = 24;
            ((ADC)ADCs[1]).SensorID = 24;
            ((ADC)ADCs[2]).SensorID = 24;
            ((ADC)ADCs[3]).SensorID = 24;


            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
                ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
                ((ADC)ADCs[2]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
                ((ADC)ADCs[3]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            }
		/// <summary>
		/// Produces the same two 11-byte records and pointer advances as MLAA44_010V; the resistive
		/// input type does not change the bus messages.
		/// </summary>
		public override byte[] GetI2CBuffers(ref int messages, ref IOPointer address)
			{
			int c = 0;
			byte[] buf = new byte[22];
			byte[] b = new byte[4];
			//RMODE AI
			buf[c] = 8;
			buf[c + 1] = (byte)(1 + (this.Slot << 1));
			buf[c + 2] = 8;
			b = BitConverter.GetBytes(address.AIAddress);
			buf[c + 3] = b[0];
			buf[c + 4] = b[1];
			buf[c + 5] = b[2];
			// AIAddress advances by eight while AICount advances by four, matching the four input
			// channels.
			address.AIAddress = address.AIAddress + 8;
			address.AICount = (ushort)((address.AICount) + 4);
			buf[c + 6] = 0;
			buf[c + 7] = 0;
			buf[c + 8] = 0;
			buf[c + 9] = 0;
			buf[c + 10] = 0;
			FillUpdateRMode(ref buf, 0);
			messages = messages + 1;
			c = c + 11;

			//WMODE AO

			buf[c] = 1;
			buf[c + 1] = (byte)(0 + (this.Slot << 1));
			buf[c + 2] = 8;
			b = BitConverter.GetBytes(address.AOAddress);
			buf[c + 3] = b[0];
			buf[c + 4] = b[1];
			buf[c + 5] = b[2];
			address.AOAddress = address.AOAddress + 8;
			address.AOCount = (ushort)((address.AOCount) + 4);
			buf[c + 6] = 0;
			buf[c + 7] = 0;
			buf[c + 8] = 0;
			buf[c + 9] = 1;
			buf[c + 10] = 0;
			FillUpdateWMode(ref buf, c);
			messages = messages + 1;
			return buf;
			}

		}

	/// <summary>
	/// Board with two digital and two analog inputs and outputs, exchanged as four 14-byte RS485
	/// records addressed by RemoteSlot.
	/// </summary>
	[LorleLor.Serialization.FileVersion("CFG_V01")]
	public class MRIO22MIX : IO22MIX
		{
		public MRIO22MIX()
			{
			// Both constructors set ADCAddress from ADCBoard's bus-address constant before any
			// other field.
			ADCAddress = ADCBoard.ADC_BUS_ADDRESS;
			Name = "ML-IO22MIX";
			Remark = "Scheda Remota - 2+2 I/O Digitali 2+2 I/O Analogici";
			Remote = true;
			Internal = false;
			Image = "IMG_PLC_IO22";
			SlotMask = 80;
			ReadMessage = true;
			WriteMessage = true;
			BusCurrentmA = 80;
			}

		/// <summary>
		/// Adds two ADCs, two DACs, two DIs and two DOs; only ADCs[0] and ADCs[1] are configured
		/// afterwards.
		/// </summary>
		public MRIO22MIX(PLC plc)
			: base(plc)
		{
			ADCAddress = ADCBoard.ADC_BUS_ADDRESS;
			Name = "ML-IO22MIX";
			Remark = "2+2 I/O Digitali 2+2 I/O Analogici";
			Remote = true;
			Internal = false;
			SlotMask = 80;
			ReadMessage = true;
			WriteMessage = true;
			BusCurrentmA = 80;
			Image = "IMG_PLC_IO22";

			// These two inputs become ADCs[0] and ADCs[1], which every MRIO22MIX subclass
			// overwrites after calling this constructor.
			AddADC(ADCSetting.ADCChannelType.INPUT_010V);
			AddADC(ADCSetting.ADCChannelType.INPUT_010V);
			AddDAC();
			AddDAC();
			AddDI();
			AddDI();
			AddDO();
			AddDO();
			((ADC)ADCs[0]).SensorID = 0;
			((ADC)ADCs[1]).SensorID = 0;
					 
			((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
        }
        /// <summary>
        /// Writes four 14-byte records in a fixed order: digital in, analog in, digital out, analog
        /// out. It advances each matching pointer and count and adds 4 to messages.
        /// </summary>
        public override byte[] GetRS485Buffers(ref int messages, ref IOPointer address)
			{
			// 56 bytes is exactly four 14-byte records, at offsets 0, 14, 28 and 42.
			byte[] buf = new byte[56];
			int c = 0;
			byte[] b = new byte[4];
			//SCAMBIO BIT

			buf[c + 0] = 8;
			// The remote slot is truncated to its low eight bits by the byte cast.
			buf[c + 1] = (byte)RemoteSlot;
			// 0x65 equals the decimal 101 used by the analog-input record; both read records share
			// this byte, while both write records use 103.
			buf[c + 2] = 0x65;
			// Only the low three bytes of this fixed constant are copied; each of the four records
			// uses its own constant.
			b = BitConverter.GetBytes(0x00FF0700);
			buf[c + 3] = b[0];
			buf[c + 4] = b[1];
			buf[c + 5] = b[2];
			// In every record, byte 6 equals the amount the matching address pointer advances: 1
			// for digital records, 4 for analog ones.
			buf[c + 6] = 0x01;
			// The record holds the address before the increment. For example, DIAddress 10 is
			// written as 10, the pointer becomes 11 and DICount grows by the two inputs.
			b = BitConverter.GetBytes(address.DIAddress); address.DIAddress++;
			address.DICount += 2;
			buf[c + 7] = b[0];
			buf[c + 8] = b[1];
			buf[c + 9] = b[2];
			buf[c + 10] = 0x00;
			buf[c + 11] = 0x00;
			buf[c + 12] = 0x00;
			buf[c + 13] = 0x00;
		
			
            FillUpdateRMode(ref buf, c);
			messages = messages + 1;

			//RMODE AI
			c = c + 14;
			// The analog-input record starts at offset 14 and follows the same 14-byte layout.
			buf[c] = 8;
			buf[c + 1] = (byte)RemoteSlot;
			buf[c + 2] = 101;
			b = BitConverter.GetBytes(0x00FF0400);
			buf[c + 3] = b[0];
			buf[c + 4] = b[1];
			buf[c + 5] = b[2];
			buf[c + 6] = 0x04;
			// AIAddress advances by four units for two channels, while AICount counts the channels
			// themselves.
			b = BitConverter.GetBytes(address.AIAddress); address.AIAddress += 4;
			address.AICount += 2;
			buf[c + 7] = b[0];
			buf[c + 8] = b[1];
			buf[c + 9] = b[2];
			buf[c + 10] = 0;
			buf[c + 11] = 0;
			buf[c + 12] = 0;
			buf[c + 13] = 0;
			// Each record is closed by its own Fill call with its own offset, so the helper never
			// touches neighbouring records.
			FillUpdateRMode(ref buf, c);
			messages = messages + 1;

			//SCAMBIO BIT WMODE OUT
			c = c + 14;
			// Write records begin with 2 where read records begin with 8, and they carry 103 in
			// byte 2.
			buf[c] = 2;
			buf[c + 1] = (byte)RemoteSlot;
			buf[c + 2] = 103;
			b = BitConverter.GetBytes(0x00FF0600);
			buf[c + 3] = b[0];
			buf[c + 4] = b[1];
			buf[c + 5] = b[2];
			buf[c + 6] = 0x01;
			// DOAddress is read here but advanced only after FillUpdateWMode, so the record still
			// carries the pre-increment value.
			b = BitConverter.GetBytes(address.DOAddress);
			buf[c + 7] = b[0];
			buf[c + 8] = b[1];
			buf[c + 9] = b[2];
			buf[c + 10] = 0;
			buf[c + 11] = 0;
			buf[c + 12] = 0;
			buf[c + 13] = 0;


			// After this call, c moves to 42, the start of the last record.
			FillUpdateWMode(ref buf, c);
			c += 14;
			// Advances by one address unit for two outputs, mirroring the digital-input record.
			address.DOAddress++;
			address.DOCount += 2;
			messages = messages + 1;

			//WRITE_MODE
			buf[c] = 2;
			// The analog-output record uses the same slot and command byte as the digital-output
			// record and differs in its constant and in byte 6.
			buf[c + 1] = (byte)RemoteSlot;
			buf[c + 2] = 103;
			b = BitConverter.GetBytes(0x00FF0500);
			buf[c + 3] = b[0];
			buf[c + 4] = b[1];
			buf[c + 5] = b[2];
			buf[c + 6] = 0x04;
			// The pre-increment AOAddress is written; the pointer then moves four units for two
			// outputs.
			b = BitConverter.GetBytes(address.AOAddress);
			buf[c + 7] = b[0];
			buf[c + 8] = b[1];
			buf[c + 9] = b[2];
			buf[c + 10] = 0;
			buf[c + 11] = 0;
			buf[c + 12] = 0;
			buf[c + 13] = 0;
			FillUpdateWMode(ref buf, c);
			address.AOAddress += 4;
			address.AOCount += 2;
			messages = messages + 1;
			return buf;
			}
		}


	/// <summary>
	/// Local mix board variant with 0-10V inputs; all channels come from the MLIO22MIX base.
	/// </summary>
	[LorleLor.Serialization.FileVersion("CFG_V01")]
	public class MLIO22MIX010V : MLIO22MIX
		{
		/// <summary>
		/// Only the name and remark change; no channels are touched.
		/// </summary>
		public MLIO22MIX010V()
			{
			Name = "ML-IO22MIX-010V";
			Remark = "2+2 I/O Digitali 2+2 I/O Analogici 0-10V";
			}

		public MLIO22MIX010V(PLC plc)
			: base(plc)
		{
			Name = "ML-IO22MIX-010V";
			// The lines below require the base constructor to have created at least two ADC
			// entries; the casts also require those entries to be ADC instances, or an exception
			// is thrown.
			Remark = "2+2 I/O Digitali 2+2 I/O Analogici 0-10V";
			((ADC)ADCs[0]).SensorID = 5;
			((ADC)ADCs[1]).SensorID = 5;
					 
			((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
        }

		}


	/// <summary>
	/// Local mix board variant with 0-55 kOhm inputs, sensor id 27 and the INPUT_R55000 hardware
	/// type.
	/// </summary>
	[LorleLor.Serialization.FileVersion("CFG_V01")]
	public class MLIO22MIXR55K : MLIO22MIX
		{
		public MLIO22MIXR55K()
			{
			Name = "ML-IO22MIX-R55K";
			Remark = "2+2 I/O Digitali 2+2 I/O Analogici 0-55kOhm";
			}

		/// <summary>
		/// Runs after the base constructor, so these assignments replace whatever sensor id and
		/// type the base gave the first two inputs.
		/// </summary>
		public MLIO22MIXR55K(PLC plc)
			: base(plc)
		{
			Name = "ML-IO22MIX-R55K";
			Remark = "2+2 I/O Digitali 2+2 I/O Analogici 0-55kOhm";
			((ADC)ADCs[0]).SensorID = 27;
			((ADC)ADCs[1]).SensorID = 27;
			((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R55000;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R55000;
        }

		}



	/// <summary>
	/// Local mix board variant with 0-1700 Ohm inputs, sensor id 23 and the INPUT_R1700 hardware
	/// type.
	/// </summary>
	[LorleLor.Serialization.FileVersion("CFG_V01")]
	public class MLIO22MIXR1700 : MLIO22MIX
		{
		public MLIO22MIXR1700()
			{
			Name = "ML-IO22MIX-R1700";
			Remark = "2+2 I/O Digitali 2+2 I/O Analogici 0-1700 Ohm";
			}

		/// <summary>
		/// Overwrites the first two inputs created by the base constructor; the channel count and
		/// the bus messages stay as the base defines them.
		/// </summary>
		public MLIO22MIXR1700(PLC plc)
			: base(plc)
		{
			Name = "ML-IO22MIX-R1700";
			Remark = "2+2 I/O Digitali 2+2 I/O Analogici 0-1700 Ohm";
			((ADC)ADCs[0]).SensorID = 23;
			((ADC)ADCs[1]).SensorID = 23;

			
			((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
                ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            }

		}

	/// <summary>
	/// Local mix board variant with 0-10 kOhm inputs, sensor id 22 and the INPUT_R10000 hardware
	/// type.
	/// </summary>
	[LorleLor.Serialization.FileVersion("CFG_V01")]
	public class MLIO22MIXR10K : MLIO22MIX
		{
		public MLIO22MIXR10K()
			{
			Name = "ML-IO22MIX-R10K";
			Remark = "2+2 I/O Digitali 2+2 I/O Analogici 0-10 kOhm";
			}

		/// <summary>
		/// Same pattern as its siblings: set the labels, then retype ADCs[0] and ADCs[1].
		/// </summary>
		public MLIO22MIXR10K(PLC plc)
			: base(plc)
		{
			Name = "ML-IO22MIX-R10K";
			Remark = "2+2 I/O Digitali 2+2 I/O Analogici 0-10 kOhm";
			
			((ADC)ADCs[0]).SensorID = 22;
			((ADC)ADCs[1]).SensorID = 22;

			
			((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R10000;
                ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R10000;
            }

		}

	/// <summary>
	/// Remote mix board variant; it inherits MRIO22MIX's channels and four-record RS485 exchange
	/// unchanged.
	/// </summary>
	[LorleLor.Serialization.FileVersion("CFG_V01")]
	public class MRIO22MIX010V : MRIO22MIX
		{
		public MRIO22MIX010V()
			{
			Name = "MR-IO22MIX-010V";
			Remark = "Scheda Remota - 2+2 I/O Digitali 2+2 I/O Analogici 0-10V";
			}

		/// <summary>
		/// Assigns the same sensor id 0 and INPUT_010V type that the base constructor already set,
		/// so the variant differs only in its labels.
		/// </summary>
		public MRIO22MIX010V(PLC plc)
			: base(plc)
		{
			Name = "MR-IO22MIX-010V";
			Remark = "Scheda Remota - 2+2 I/O Digitali 2+2 I/O Analogici 0-10V";
			((ADC)ADCs[0]).SensorID = 0;
			((ADC)ADCs[1]).SensorID = 0;
					 
			((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
        }

		}
	/// <summary>
	/// Remote mix board variant with sensor id 24 and the INPUT_R1700 hardware type.
	/// </summary>
	[LorleLor.Serialization.FileVersion("CFG_V01")]
	public class MRIO22MIXR1700 : MRIO22MIX
		{
		public MRIO22MIXR1700()
			{
			Name = "MR-IO22MIX-R1700";
			Remark = "Scheda Remota - 2+2 I/O Digitali 2+2 I/O Analogici 0-1700 Ohm";
			}

		/// <summary>
		/// Replaces the base's 0-10V settings on both inputs after the base constructor has created
		/// them.
		/// </summary>
		public MRIO22MIXR1700(PLC plc)
			: base(plc)
		{
			Name = "MR-IO22MIX-R1700";
			Remark = "Scheda Remota - 2+2 I/O Digitali 2+2 I/O Analogici 0-1700 Ohm";
			((ADC)ADCs[0]).SensorID = 24;
			((ADC)ADCs[1]).SensorID = 24;

			
			((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
                ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
            }

		}
	/// <summary>
	/// Remote mix board variant with sensor id 27 and the INPUT_R55000 hardware type.
	/// </summary>
	[LorleLor.Serialization.FileVersion("CFG_V01")]
	public class MRIO22MIXR55K : MRIO22MIX
		{
		public MRIO22MIXR55K()
			{
			Name = "MR-IO22MIX-R55K";
			Remark = "Scheda Remota - 2+2 I/O Digitali 2+2 I/O Analogici 0-55kOhm";
			}

		/// <summary>
		/// Retypes the two inputs inherited from MRIO22MIX; the RS485 records stay the same.
		/// </summary>
		public MRIO22MIXR55K(PLC plc)
			: base(plc)
		{
			Name = "MR-IO22MIX-R55K";
			Remark = "Scheda Remota - 2+2 I/O Digitali 2+2 I/O Analogici 0-55kOhm";
			((ADC)ADCs[0]).SensorID = 27;
			((ADC)ADCs[1]).SensorID = 27;
			((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R55000;
                ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R55000;
            }

		}

	/// <summary>
	/// Remote mix board variant with sensor id 22 and the INPUT_R10000 hardware type.
	/// </summary>
	[LorleLor.Serialization.FileVersion("CFG_V01")]
	public class MRIO22MIXR10000 : MRIO22MIX
		{
		public MRIO22MIXR10000()
			{
			Name = "MR-IO22MIX-R10000";
			Remark = "Scheda Remota - 2+2 I/O Digitali 2+2 I/O Analogici 0-10 kOhm";
			}

		/// <summary>
		/// Retypes the two inherited inputs, as its sibling variants do.
		/// </summary>
		public MRIO22MIXR10000(PLC plc)
			: base(plc)
		{
			Name = "MR-IO22MIX-R10000";
			Remark = "Scheda Remota - 2+2 I/O Digitali 2+2 I/O Analogici 0-10 kOhm";
			((ADC)ADCs[0]).SensorID = 22;
			((ADC)ADCs[1]).SensorID = 22;
			((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R10000;
                ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R10000;
            }

		}

	/// <summary>
	/// Local panel board; its constructors set only Name and Remark, leaving other fields and
	/// channels to ADCBoard.
	/// </summary>
	[LorleLor.Serialization.FileVersion("CFG_V01")]
	public class MLGPANEL : ADCBoard
		{
		public MLGPANEL()
			{
			Name = "ML-GPANEL";
			Remark = "Pannello Grafico";
			}

		/// <summary>
		/// Adds no channels itself; MLGPANEL_01 builds on this constructor and adds its own inputs.
		/// </summary>
		public MLGPANEL(PLC plc)
			: base(plc)
		{
			Name = "ML-GPANEL";
			Remark = "Pannello Grafico";
		}
		}




    /// <summary>
    /// Remote panel board with the same channel set and RS485 exchange as MRIO22MIX, plus a table
    /// address and correction flag.
    /// </summary>
    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class MRGPANEL : ADCBoard
    {
        /// <summary>
        /// Sets ADCAddress, TableAddress and EnableCorrect like the PLC constructor, but adds no
        /// channels.
        /// </summary>
        public MRGPANEL()
        {
            Name = "MR-GPANEL";
            Remark = "Pannello Grafico";
            ADCAddress = 0;
            // The same value is set in the PLC constructor; both constructors must stay in step.
            TableAddress = 0x6400;
            EnableCorrect=true;
        }

        /// <summary>
        /// Overridable; this class contributes no input structure text.
        /// </summary>
        public virtual string GetInStructure()
        {
            return "";
        }

        public virtual string GetOutStructure()
        {
            return "";
        }

        /// <summary>
        /// Overridable; in this class it does nothing with the project.
        /// </summary>
        public virtual void CreateStructures(Project prj)
        {

        }

        /// <summary>
        /// Channel order matches MRIO22MIX: two ADCs, two DACs, two DIs, two DOs, so ADCs[0] and
        /// ADCs[1] are the inputs configured below.
        /// </summary>
        public MRGPANEL(PLC plc)
            :base(plc)
        {
            ADCAddress = 0;
            TableAddress = 0x6400;
            EnableCorrect = true;
            Name = "MR-GPANEL";
            Remark = "Pannello Grafico";
            Internal = false;
            Image = "IMG_PLC_PANELG";
            SlotMask = 80;
            ReadMessage = true;
            WriteMessage = true;
            BusCurrentmA = 75;

            Remote = true;

            // Both inputs are created as 0-10V and marked compatible with that type.
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddDAC();
            AddDAC();
            AddDI();
            AddDI();
            AddDO();
            AddDO();
            ((ADC)ADCs[0]).SensorID = 0;
            ((ADC)ADCs[1]).SensorID = 0;

            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;




        }

        /// <summary>
        /// Emits the same four 14-byte records, in the same order, as MRIO22MIX; the pointer
        /// advances must match it too, or later boards' addresses shift.
        /// </summary>
        public override byte[] GetRS485Buffers(ref int messages, ref IOPointer address)
        {
            byte[] buf = new byte[56];
            int c = 0;
            byte[] b = new byte[4];
            //SCAMBIO BIT

            buf[c + 0] = 8;
            buf[c + 1] = (byte)RemoteSlot;
            buf[c + 2] = 0x65;
            b = BitConverter.GetBytes(0x00FF0700);
            buf[c + 3] = b[0];
            buf[c + 4] = b[1];
            buf[c + 5] = b[2];
            buf[c + 6] = 0x01;
            // Consumes one DI address unit and counts two inputs, and the record keeps the
            // pre-increment value.
            b = BitConverter.GetBytes(address.DIAddress); address.DIAddress++;
            address.DICount += 2;
            buf[c + 7] = b[0];
            buf[c + 8] = b[1];
            buf[c + 9] = b[2];
            buf[c + 10] = 0x00;
            buf[c + 11] = 0x00;
            buf[c + 12] = 0x00;
            buf[c + 13] = 0x00;
            FillUpdateRMode(ref buf, c);
            messages = messages + 1;

            //RMODE AI
            c = c + 14;
            buf[c] = 8;
            buf[c + 1] = (byte)RemoteSlot;
            buf[c + 2] = 101;
            b = BitConverter.GetBytes(0x00FF0400);
            buf[c + 3] = b[0];
            buf[c + 4] = b[1];
            buf[c + 5] = b[2];
            buf[c + 6] = 0x04;
            // Two analog inputs take four address units.
            b = BitConverter.GetBytes(address.AIAddress); address.AIAddress += 4;
            address.AICount += 2;
            buf[c + 7] = b[0];
            buf[c + 8] = b[1];
            buf[c + 9] = b[2];
            buf[c + 10] = 0;
            buf[c + 11] = 0;
            buf[c + 12] = 0;
            buf[c + 13] = 0;
            FillUpdateRMode(ref buf, c);
            messages = messages + 1;

            //SCAMBIO BIT WMODE OUT
            c = c + 14;
            buf[c] = 2;
            buf[c + 1] = (byte)RemoteSlot;
            buf[c + 2] = 103;
            b = BitConverter.GetBytes(0x00FF0600);
            buf[c + 3] = b[0];
            buf[c + 4] = b[1];
            buf[c + 5] = b[2];
            buf[c + 6] = 0x01;
            // The record carries DOAddress before the increment at 695.
            b = BitConverter.GetBytes(address.DOAddress);
            buf[c + 7] = b[0];
            buf[c + 8] = b[1];
            buf[c + 9] = b[2];
            buf[c + 10] = 0;
            buf[c + 11] = 0;
            buf[c + 12] = 0;
            buf[c + 13] = 0;


            // The third record is closed before c moves on to the fourth at offset 42.
            FillUpdateWMode(ref buf, c);
            c += 14;
            address.DOAddress ++;
            address.DOCount += 2;
            messages = messages + 1;

            //WRITE_MODE
            buf[c] = 2;
            buf[c + 1] = (byte)RemoteSlot;
            buf[c + 2] = 103;
            b = BitConverter.GetBytes(0x00FF0500);
            buf[c + 3] = b[0];
            buf[c + 4] = b[1];
            buf[c + 5] = b[2];
            buf[c + 6] = 0x04;
            b = BitConverter.GetBytes(address.AOAddress);
            buf[c + 7] = b[0];
            buf[c + 8] = b[1];
            buf[c + 9] = b[2];
            buf[c + 10] = 0;
            buf[c + 11] = 0;
            buf[c + 12] = 0;
            buf[c + 13] = 0;
            FillUpdateWMode(ref buf, c);
            // Leaves AOAddress four units further on and AOCount two higher, ready for the next
            // board.
            address.AOAddress += 4;
            address.AOCount += 2;
            messages = messages + 1;
            return buf;
        }
    }


    /// <summary>
    /// Local panel variant that adds two 0-10V analog inputs to MLGPANEL and exchanges four RS485
    /// records.
    /// </summary>
    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class MLGPANEL_01 : MLGPANEL
    {
        public MLGPANEL_01()
        {
            Name = "ML-GPANEL-01";
            Remark = "Ritaratore Ambiente";
        }

        /// <summary>
        /// ADCs[0] and ADCs[1] refer to the two inputs added below only if the base constructors
        /// add no ADC first.
        /// </summary>
        public MLGPANEL_01(PLC plc)
            : base(plc)
        {
            Name = "ML-GPANEL-01";
            Remark = "Ritaratore Ambiente";
            // The channel type given here matches the CompatibleHardwareType assigned afterwards.
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            AddADC(ADCSetting.ADCChannelType.INPUT_010V);
            
            ((ADC)ADCs[0]).SensorID = 0;
            ((ADC)ADCs[1]).SensorID = 0;
  
            ((ADC)ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;
            ((ADC)ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_010V;

        }

        /// <summary>
        /// Same four-record layout as MRGPANEL. It advances the DI, DO and AO pointers too,
        /// although this constructor adds only analog inputs.
        /// </summary>
        public override byte[] GetRS485Buffers(ref int messages, ref IOPointer address)
        {
            byte[] buf = new byte[56];
            int c = 0;
            byte[] b = new byte[4];
            //SCAMBIO BIT

            buf[c + 0] = 8;
            buf[c + 1] = (byte)RemoteSlot;
            buf[c + 2] = 0x65;
            b = BitConverter.GetBytes(0x00FF0700);
            buf[c + 3] = b[0];
            buf[c + 4] = b[1];
            buf[c + 5] = b[2];
            buf[c + 6] = 0x01;
            // DIAddress moves by one and DICount by two, as in the other remote-style boards.
            b = BitConverter.GetBytes(address.DIAddress); address.DIAddress++;
            address.DICount += 2;
            buf[c + 7] = b[0];
            buf[c + 8] = b[1];
            buf[c + 9] = b[2];
            buf[c + 10] = 0x00;
            buf[c + 11] = 0x00;
            buf[c + 12] = 0x00;
            buf[c + 13] = 0x00;
            FillUpdateRMode(ref buf, c);
            messages = messages + 1;

            //RMODE AI
            c = c + 14;
            buf[c] = 8;
            buf[c + 1] = (byte)RemoteSlot;
            buf[c + 2] = 101;
            b = BitConverter.GetBytes(0x00FF0400);
            buf[c + 3] = b[0];
            buf[c + 4] = b[1];
            buf[c + 5] = b[2];
            buf[c + 6] = 0x04;
            b = BitConverter.GetBytes(address.AIAddress); address.AIAddress += 4;
            address.AICount += 2;
            buf[c + 7] = b[0];
            buf[c + 8] = b[1];
            buf[c + 9] = b[2];
            buf[c + 10] = 0;
            buf[c + 11] = 0;
            buf[c + 12] = 0;
            buf[c + 13] = 0;
            FillUpdateRMode(ref buf, c);
            messages = messages + 1;

            //SCAMBIO BIT WMODE OUT
            c = c + 14;
            buf[c] = 2;
            buf[c + 1] = (byte)RemoteSlot;
            buf[c + 2] = 103;
            b = BitConverter.GetBytes(0x00FF0600);
            buf[c + 3] = b[0];
            buf[c + 4] = b[1];
            buf[c + 5] = b[2];
            buf[c + 6] = 0x01;
            b = BitConverter.GetBytes(address.DOAddress);
            buf[c + 7] = b[0];
            buf[c + 8] = b[1];
            buf[c + 9] = b[2];
            buf[c + 10] = 0;
            buf[c + 11] = 0;
            buf[c + 12] = 0;
            buf[c + 13] = 0;


            // Closes the digital-output record at offset 28 before c advances.
            FillUpdateWMode(ref buf, c);
            c += 14;
            address.DOAddress++;
            address.DOCount += 2;
            messages = messages + 1;

            //WRITE_MODE
            buf[c] = 2;
            buf[c + 1] = (byte)RemoteSlot;
            buf[c + 2] = 103;
            b = BitConverter.GetBytes(0x00FF0500);
            buf[c + 3] = b[0];
            buf[c + 4] = b[1];
            buf[c + 5] = b[2];
            buf[c + 6] = 0x04;
            b = BitConverter.GetBytes(address.AOAddress);
            buf[c + 7] = b[0];
            buf[c + 8] = b[1];
            buf[c + 9] = b[2];
            buf[c + 10] = 0;
            buf[c + 11] = 0;
            buf[c + 12] = 0;
            buf[c + 13] = 0;
            FillUpdateWMode(ref buf, c);
            // The final pointer updates leave the IOPointer ready for the next board's buffers.
            address.AOAddress += 4;
            address.AOCount += 2;
            messages = messages + 1;
            return buf;
        }
    }
  }
