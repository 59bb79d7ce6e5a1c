/*
 * COM result codes used by the OPC layer. Failure codes set the high bit, so they are cast with
 * unchecked to fit int.
 */
namespace LorleLor.OPC.Exceptions
{
	public enum HRESULT : int
	{
		S_OK = 0x00000000,
		S_FALSE = 0x00000001,
		E_NOINTERFACE = unchecked((int)0x80004002),
		E_FAIL = unchecked((int)0x80004005),
		E_ABORT = unchecked((int)0x80004004),
		CONNECT_E_NOCONNECTION = unchecked((int)0x80040200),
		OPC_E_INVALIDITEMID = unchecked((int)0xC0040008),
		OPC_E_BADTYPE = unchecked((int)0xC0040004),
		OPC_E_UNKNOWNITEMID = unchecked((int)0xC0040007),
		OPC_E_NOTFOUND = unchecked((int)0xC0040011)
	}
}
