/*
 * Value records for one write result per client handle and for one item property with its error
 * code.
 */
namespace LorleLor.OPC.DA
{
	using LorleLor.OPC.Exceptions;
	using LorleLor.OPC;

	public struct OPCWriteResults
	{
		public HRESULT Error;
		public int ClientHandle;
	}

	public struct Property
	{
		public int ID;
		public string Description;
		public System.Runtime.InteropServices.VarEnum DataType;
		public object Value;
		public HRESULT Error;
	}
}
