/*
 * A board type whose two constructors, with or without a PLC, set the same defaults: message
 * reading on, writing off.
 */
using LorleLor;

namespace PLCSketch
{
	[LorleLor.Serialization.FileVersion("CFG_V01")]
	public class BeckhoffBoard:BoardBase
	{
		public int PreCalcType;

		public BeckhoffBoard()
		{
            ReadMessage = true;
            WriteMessage = false;
			PreCalcType = 0;
		}

		/// <summary>
		/// Hands the PLC to BoardBase before these defaults are set.
		/// </summary>
		public BeckhoffBoard(PLC plc)
			:base(plc)
		{
            ReadMessage = true;
            WriteMessage = false;
			PreCalcType = 0;
		}

	}
}
