/*
 * Holds serial-port settings with their defaults, each field tagged with a binary serialization
 * index and a form field descriptor from the comunication resource schema. The constructor fills
 * every field except the two reserved ones, which stay zero.
 */
using RalroVio.Controls;
using LorleLor.Serialization;

namespace PLCSketch
{
	[FieldSchema("PLCSketch.Resources.comunication")]
	public class ComSettings
	{
		[BinSerializable(0)]
		[FieldCombo("Port")]
		public string Port;

		[BinSerializable(1)]
		[FieldCombo("Baudrate")]
		public int Baudrate;

		[BinSerializable(2)]
		[FieldCombo("DataBits")]
		public int DataBits;

		[BinSerializable(3)]
		[FieldCombo("StopBits")]
		public int StopBits;

		[BinSerializable(4)]
		[FieldCombo("ParityBit")]
		public int ParityBit;

		[BinSerializable(5)]
		[FieldCombo("Echo")]
		public byte Echo;

		/// <summary>
		/// The five timeout fields use numeric-integer text boxes limited to 8 characters.
		/// </summary>
		[BinSerializable(6)]
		[FieldText("T1", ExTextBox.Filters.NUM_INT, 8)]
		public uint ReadIntervalTimeout;

		[BinSerializable(7)]
		[FieldText("T2", ExTextBox.Filters.NUM_INT, 8)]
		public uint ReadTotalTimeoutMultiplier;

		[BinSerializable(8)]
		[FieldText("T3", ExTextBox.Filters.NUM_INT, 8)]
		public uint ReadTotalTimeoutConstant;

		[BinSerializable(9)]
		[FieldText("T4", ExTextBox.Filters.NUM_INT, 8)]
		public uint WriteTotalTimeoutMultiplier;

		[BinSerializable(10)]
		[FieldText("T5", ExTextBox.Filters.NUM_INT, 8)]
		public uint WriteTotalTimeoutConstant;

		/// <summary>
		/// Reserved1 and Reserved2 keep indices 11 and 12 in the serialized layout, and the
		/// constructor leaves both at zero.
		/// </summary>
		[BinSerializable(11)]
		public ulong Reserved1;
		[BinSerializable(12)]
		public ulong Reserved2;

		public ComSettings()
		{
			Port = "COM1";
			Baudrate = 9600;
			DataBits = 8;
			StopBits = 0;
			ParityBit = 0;
			Echo = 0;

			ReadIntervalTimeout = 500;
			ReadTotalTimeoutMultiplier = 35;
			ReadTotalTimeoutConstant = 500;
			WriteTotalTimeoutMultiplier = 35;
			WriteTotalTimeoutConstant = 500;
		}
	}
}
