/*
 * A fixed remote module with four digital inputs and four digital outputs, built on
 * ModbusDeviceModulo. Compile there turns these counts into one function-code 101 read record of
 * length 4 and one function-code 103 write record of length 4.
 */
using System.Drawing;
using System.Windows.Forms;
using LorleLor.Serialization;

using PLCSketch.UI;


namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class ModbusDeviceIO44 : ModbusDeviceModulo
	{
		public ModbusDeviceIO44()
			: base()
		{
			this.Remote = true;
			this.SlotMask = 0;

			this.Name = "MR-IO44";
			this.Remark = "IO Remoti - 4 Ingressi Digitali 4 Uscite Digitali";
			this.Image = "IMG_PLC_SMALLMB";


		}

		public ModbusDeviceIO44(PLC plc, bool slaveboard)
			: base(plc, slaveboard)
		{
			this.Remote = true;
			this.SlotMask = 0;

			this.Name = "MR-IO44";
			this.Remark = "IO Remoti - 4 Ingressi Digitali 4 Uscite Digitali";
			this.Image = "IMG_PLC_SMALLMB";

			this.ReadMessage = true;
			this.WriteMessage = false;

			// Only this constructor adds channels; the parameterless one leaves the lists without
			// any.
			this.AddDI();
			this.AddDI();
			this.AddDI();
			this.AddDI();
			this.AddDO();
			this.AddDO();
			this.AddDO();
			this.AddDO();
		}
	}
}
