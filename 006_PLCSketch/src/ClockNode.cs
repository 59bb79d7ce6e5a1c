using System.IO;
using LorleLor.Serialization;

namespace PLCSketch
{
	/// <summary>
	/// Operator-panel page showing a PLC clock: the clock variable read from the PLC and the
	/// display positions of its date and time fields (-1 = not shown), as UIPanelNodeEditClock
	/// edits them.
	/// </summary>
	public class ClockNode : BaseNode
	{
		[BinSerializable(100)]
		public PanelVariable ClockVariable;

		[BinSerializable(101)]
		public int PositionDate;

		[BinSerializable(102)]
		public int PositionTime;

		public ClockNode()
		{
			ClockVariable = new PanelVariable();
			PositionDate = -1;
			PositionTime = -1;
		}

		public override object Clone()
		{
			MemoryStream ms = new MemoryStream();

			BinarySerializer s = new BinarySerializer();
			s.Serialize(ms, this);

			ms.Position = 0;
			ClockNode node = (ClockNode)s.Deserialize(ms);
			LinkParent(node);

			ms.Close();
			return node;
		}
	}
}
