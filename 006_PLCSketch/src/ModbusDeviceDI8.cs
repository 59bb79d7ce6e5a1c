/*
 * A fixed remote module of eight digital inputs built on ModbusDeviceModulo, with reading on and
 * writing off. ModbusDeviceModulo.Compile turns its eight channels into a single record with
 * function code 101 and length 8.
 */
using System.Drawing;
using System.Windows.Forms;
using LorleLor.Serialization;

using PLCSketch.UI;


namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class ModbusDeviceDI8 : ModbusDeviceModulo
	{
		public ModbusDeviceDI8()
			: base()
		{
			this.Remote = true;
			this.SlotMask = 0;

			this.Name = "MR-DI8";
			this.Remark = "IO Remoti - 8 Ingressi Digitali";
			this.Image = "IMG_PLC_SMALLMB";
		}

		public ModbusDeviceDI8(PLC plc, bool slaveboard)
			: base(plc, slaveboard)
		{
			this.Remote = true;
			this.SlotMask = 0;

			this.Name = "MR-DI8";
			this.Remark = "IO Remoti - 8 Ingressi Digitali";
			this.Image = "IMG_PLC_SMALLMB";

			this.ReadMessage = true;
			this.WriteMessage = false;

			// Channels are added only by this constructor; the parameterless one creates none.
			this.AddDI();
			this.AddDI();
			this.AddDI();
			this.AddDI();
			this.AddDI();
			this.AddDI();
			this.AddDI();
			this.AddDI();
		}
	}
}
