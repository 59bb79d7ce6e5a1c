/*
 * A plain record of one timed-out request: when it happened, node, address, length and protocol.
 */
using System;
using SelriVo.IO.Drivers;

namespace SelriVo.IO.Drivers
{
	public class TimeoutDescriptor
	{
		public DateTime Timestamp;

		public int Node;

		public int Address;

		public int Len;

		public string Protocol;        
	}
}
