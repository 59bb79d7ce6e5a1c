using System;
using LorleLor.OPC.Exceptions;

namespace SelriVo.OPC.DA
{
	//! Error reported by the OPC server (or by the client for a missing connection/interface), with its HRESULT.
	public class OPCException : Exception
	{
		public readonly HRESULT Result;
		public OPCException(HRESULT result, string message) : base(message)
		{
			Result = result;
			HResult = (int)result;
		}
		public OPCException(int result, string message) : this((HRESULT)result, message) { }
	}
}
