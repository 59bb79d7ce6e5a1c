/*
 * A fixed remote module with 8 DI, 8 DO, 4 analog inputs of type INPUT_R1700 and 4 analog outputs.
 * ModbusDeviceModulo.Compile turns it into the same four records as the 0-10V variant. It differs
 * from that variant in its analog input settings and in its name and remark.
 */
using System.Drawing;
using System.Windows.Forms;
using LorleLor.Serialization;

using PLCSketch.UI;

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class ModbusDeviceSS8844_R1700 : ModbusDeviceModulo
	{
		public ModbusDeviceSS8844_R1700()
			: base()
		{
			this.Remote = true;
			this.SlotMask = 0;

			this.Name = "MR-SS8844-R1700";
			this.Remark = "IO Remoti - 8 I/O Digitali 4 I/O Analogici 0-1700 Ohm";
			this.Image = "IMG_PLC_CPU_SOLOSM";
		}

		public ModbusDeviceSS8844_R1700(PLC plc, bool slaveboard)
			: base(plc, slaveboard)
		{
			this.Remote = true;
			this.SlotMask = 0;

			this.Name = "MR-SS8844-R1700";
			this.Remark = "IO Remoti - 8 I/O Digitali 4 I/O Analogici 0-1700 Ohm";
			this.Image = "IMG_PLC_CPU_SOLOSM";


			this.ReadMessage = true;
			this.WriteMessage = false;

			// Channels are created only here; the parameterless constructor adds none.
			this.AddDI();
			this.AddDI();
			this.AddDI();
			this.AddDI();
			this.AddDI();
			this.AddDI();
			this.AddDI();
			this.AddDI();

			this.AddDO();
			this.AddDO();
			this.AddDO();
			this.AddDO();
			this.AddDO();
			this.AddDO();
			this.AddDO();
			this.AddDO();

			// SensorID 16 set on creation is overwritten with 24 below. Every input then gets 5
			// samples and its CompatibleHardwareType is set to INPUT_R1700, matching the channel
			// type passed to AddADC.
			this.AddADC(ADCSetting.ADCChannelType.INPUT_R1700).SensorID = 16;
			this.AddADC(ADCSetting.ADCChannelType.INPUT_R1700).SensorID = 16;
			this.AddADC(ADCSetting.ADCChannelType.INPUT_R1700).SensorID = 16;
			this.AddADC(ADCSetting.ADCChannelType.INPUT_R1700).SensorID = 16;

			((ADC)this.ADCs[0]).SensorID = 24;
			((ADC)this.ADCs[0]).Samples = 5;
			((ADC)this.ADCs[1]).SensorID = 24;
			((ADC)this.ADCs[1]).Samples = 5;
			((ADC)this.ADCs[2]).SensorID = 24;
			((ADC)this.ADCs[2]).Samples = 5;
			((ADC)this.ADCs[3]).SensorID = 24;
			((ADC)this.ADCs[3]).Samples = 5;

			((ADC)this.ADCs[0]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
			((ADC)this.ADCs[1]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
			((ADC)this.ADCs[2]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;
			((ADC)this.ADCs[3]).CompatibleHardwareType = ADCSetting.ADCChannelType.INPUT_R1700;


			// Four analog outputs give Compile a function-code 103 record with length 64.
			this.AddDAC();
			this.AddDAC();
			this.AddDAC();
			this.AddDAC();

		}
	}
}
