/*
 * Extends the serial settings with an AT command string at serialization index 100, defaulting to
 * empty.
 */
using RalroVio.Controls;
using LorleLor.Serialization;

namespace PLCSketch
{
	[FieldSchema("PLCSketch.Resources.comunication")]
	public class ModemSettings : ComSettings
	{
		[BinSerializable(100)]
		[FieldText("ATString", ExTextBox.Filters.All, 30)]
		public string ATCommands;

		public ModemSettings()
		{
			ATCommands = "";
		}
	}
}
