/*
 * COM import of the OPC shutdown callback interface. ShutdownRequest receives its reason
 * marshalled as a null-terminated UTF-16 string.
 */
namespace LorleLor.OPC
{
	using System.Runtime.InteropServices;
	
	[ComImportAttribute()]
	[GuidAttribute("F31DFDE1-07B6-11d2-B2D8-0060083BA1FB")]
	[ComVisibleAttribute(true)]
	[InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown)]
	internal interface IOPCShutdown
	{
		void ShutdownRequest([In, MarshalAs(UnmanagedType.LPWStr)] string szReason);
	}
}
