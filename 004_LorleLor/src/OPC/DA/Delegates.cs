/*
 * Handler signatures for OPC data-change, read, write and cancel completions and shutdown
 * requests, each taking the sender and a matching event-args object.
 */
namespace LorleLor.OPC.DA
{
	using System;

	public delegate void DataChangeEventHandler(Object sender, DataChangeEventArgs e);
	public delegate void ReadCompleteEventHandler(Object sender, ReadCompleteEventArgs e);
	public delegate void WriteCompleteEventHandler(Object sender, WriteCompleteEventArgs e);
	public delegate void CancelCompleteEventHandler(Object sender, CancelCompleteEventArgs e);
	public delegate void ShutdownRequestEventHandler(Object sender, ShutdownRequestEventArgs e);
}
