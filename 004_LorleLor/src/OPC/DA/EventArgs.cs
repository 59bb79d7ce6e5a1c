namespace LorleLor.OPC.DA
{
	using System;
	using LorleLor.OPC.Exceptions;

	// The event data of the OPC DA group and server callbacks (see Delegates.cs). The item fields
	// hold the client's OPCItem objects, which live in the client assembly, hence typed object.

	public class DataChangeEventArgs : EventArgs
	{
		public int transactionID;
		public int groupHandleClient;
		public short masterQuality;
		public HRESULT masterError;
		public int Count;
		public int[] ClientHandles;
		public object[] DataValues;
		public short[] Qualities;
		public DateTime[] Timestamps;
	}

	public class ReadCompleteEventArgs : EventArgs
	{
		public int transactionID;
		public int groupHandleClient;
		public short masterQuality;
		public HRESULT masterError;
		public object[] items;
	}

	public class WriteCompleteEventArgs : EventArgs
	{
		public int transactionID;
		public int groupHandleClient;
		public HRESULT masterError;
		public OPCWriteResults[] result;
		public object item;
	}

	public class CancelCompleteEventArgs : EventArgs
	{
		public readonly int transactionID;
		public readonly int groupHandleClient;

		public CancelCompleteEventArgs(int transactionID, int groupHandleClient)
		{
			this.transactionID = transactionID;
			this.groupHandleClient = groupHandleClient;
		}
	}

	public class ShutdownRequestEventArgs : EventArgs
	{
		public readonly string shutdownReason;

		public ShutdownRequestEventArgs(string shutdownReason)
		{
			this.shutdownReason = shutdownReason;
		}
	}
}
