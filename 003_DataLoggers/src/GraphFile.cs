using System;
using System.Collections;
using System.Drawing;
using LorleLor.Serialization;

namespace DataLoggers
{
	/// <summary>
	/// What a saved graph holds: the chart's tracks with their points, the date the X values
	/// count from, and the chart's colours and grids.
	/// </summary>
	[FileVersion("CFG_V01")]
	public class GraphFile
	{
		[BinSerializable(0)]
		public ArrayList Tracks;
		[BinSerializable(1)]
		public DateTime StartDate;
		[BinSerializable(2)]
		public Color BackGroundColor;
		[BinSerializable(3)]
		public Color GridColor;
		[BinSerializable(4)]
		public bool ShowXGrid;
		[BinSerializable(5)]
		public bool ShowYGrid;
	}
}
