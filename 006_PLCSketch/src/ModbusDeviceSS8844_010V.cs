/*
 * A fixed remote module with 8 DI, 8 DO, 4 analog inputs of type INPUT_010V and 4 analog outputs,
 * all added by the PLC constructor. ModbusDeviceModulo.Compile turns them into four records: the
 * analog ones with length 4 << 4 = 64 and the digital ones with length 8.
 */
using System.Drawing;
using System.Windows.Forms;
using LorleLor.Serialization;

using PLCSketch.UI;


namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class ModbusDeviceSS8844_010V : ModbusDeviceModulo
	{
		public ModbusDeviceSS8844_010V()
			: base()
		{
			this.Remote = true;
			this.SlotMask = 0;

			this.Name = "MR-SS8844-010V";
			this.Remark = "IO Remoti - 8 I/O Digitali 4 I/O Analogici 0-10V";
			this.Image = "IMG_PLC_CPU_SOLOSM";
		}


		public ModbusDeviceSS8844_010V(PLC plc, bool slaveboard)
			: base(plc, slaveboard)
		{
			this.Remote = true;
			this.SlotMask = 0;

			this.Name = "MR-SS8844-010V";
			this.Remark = "IO Remoti - 8 I/O Digitali 4 I/O Analogici 0-10V";
			this.Image = "IMG_PLC_CPU_SOLOSM";


			this.ReadMessage = true;
			this.WriteMessage = false;

			// The parameterless constructor adds no channels, so an instance built by it compiles
			// only the terminator.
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

			// The SensorID of 1 given on creation is replaced by 0 just below, where each input
			// also gets 5 samples.
			this.AddADC(ADCSetting.ADCChannelType.INPUT_010V).SensorID = 1;
			this.AddADC(ADCSetting.ADCChannelType.INPUT_010V).SensorID = 1;
			this.AddADC(ADCSetting.ADCChannelType.INPUT_010V).SensorID = 1;
			this.AddADC(ADCSetting.ADCChannelType.INPUT_010V).SensorID = 1;

			((ADC)this.ADCs[0]).SensorID = 0;
			((ADC)this.ADCs[0]).Samples = 5;
			((ADC)this.ADCs[1]).SensorID = 0;
			((ADC)this.ADCs[1]).Samples = 5;
			((ADC)this.ADCs[2]).SensorID = 0;
			((ADC)this.ADCs[2]).Samples = 5;
			((ADC)this.ADCs[3]).SensorID = 0;
			((ADC)this.ADCs[3]).Samples = 5;

			this.AddDAC();
			this.AddDAC();
			this.AddDAC();
			this.AddDAC();

		}
	}
}
