/*
 * A Modbus RTU panel that reuses ModbusDeviceCompact unchanged apart from its display name, remark
 * and image. In the PLC constructor it turns WriteMessage back off after the base turned it on.
 */
using LorleLor.Serialization;


using System.Drawing;
using System.Windows.Forms;

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class ModbusDeviceSMT : ModbusDeviceCompact
	{
		public ModbusDeviceSMT()
			: base()
		{
			this.Remote = true;
			this.SlotMask = 0;

			this.Name = "Pannello Ambiente";
			this.Remark = "Pannello Ambiente Modbus RTU";
			this.Image = "IMG_PLC_MODBUSSMT";
		}

		public ModbusDeviceSMT(PLC plc, bool slaveboard)
			: base(plc, slaveboard)
		{
			this.Remote = true;
			this.SlotMask = 0;

			this.Name = "Pannello Ambiente";
			this.Remark = "Pannello Ambiente Modbus RTU";
			this.Image = "IMG_PLC_MODBUSSMT";

			this.ReadMessage = true;
			this.WriteMessage = false;
		}
	}
}
