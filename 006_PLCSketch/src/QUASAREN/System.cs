/*
 * Holds the top-level configuration of a system: name, description, telephone number, channel and
 * driver codes, eight reserved values and the root list of tree nodes.
 */
using System.Collections;
using LorleLor.Serialization;
using RalroVio.Controls;

namespace QUASAREN
{
	[FileVersion("SYS_V01")]
	[FieldSchema("OPCSketch.Namespace.system")]
	public class system
	{
		/// <summary>
		/// FileName, Modified and Load carry no BinSerializable attribute, unlike the fields below.
		/// </summary>
		public string FileName;
		public bool Modified;
		public bool Load;
		
		[BinSerializable(0)]
		[FieldText("Name")]
		public string Name;

		[BinSerializable(1)]
		[FieldText("Des")]
		public string Description;
		
		[BinSerializable(2)]
		public string TelephoneNumber;
		
		public enum Channels : byte
		{
			CHANNEL_SERIAL1 = 1,
			CHANNEL_SERIAL2 = 2,
			CHANNEL_MODEM1 = 99,
			CHANNEL_DATABASE = 199
		};

		public enum Drivers : byte
		{
			DRIVER_IPIC =  100,		
			DRIVER_EZ80 =  102,
			DRIVER_EZ80PLUS =  103,
			DRIVER_MODBUSRTU = 104,
			DRIVER_MODBUSASCII = 105,	
			DRIVER_SIMULATOR = 199,					
			DRIVER_MODBUSASCII_VIPENERGY = 230
		};

		/// <summary>
		/// Channel and Driver are plain bytes, so values outside the Channels and Drivers enums are
		/// not rejected here.
		/// </summary>
		[BinSerializable(3)]
		public byte Channel;
		
		[BinSerializable(4)]
		public byte Driver;

		[BinSerializable(5)]
		public ulong Reserved1;

		[BinSerializable(6)]
		public ulong Reserved2;

		[BinSerializable(7)]
		public ulong Reserved3;

		[BinSerializable(8)]
		public ulong Reserved4;
		
		[BinSerializable(9)]
		public ulong Reserved5;

		[BinSerializable(10)]
		public ulong Reserved6;

		[BinSerializable(11)]
		public ulong Reserved7;

		[BinSerializable(12)]
		public ulong Reserved8;

		[BinSerializable(13)]
		public ArrayList Nodes;
		
		public system()
		{
			// Modified keeps its default false and FileName stays null.
			Load = true;
			Name = "Sistema";
			Description = "";
			TelephoneNumber = "";
			Channel = (byte)Channels.CHANNEL_SERIAL1;
			Driver = (byte)Drivers.DRIVER_EZ80;
			Nodes = new ArrayList();
		}
	}
}
