using System;
using System.Runtime.InteropServices;

namespace SelriVo.OPC.DA
{
	//! Helpers for the values the OPC server hands over.
	internal static class OPCUtility
	{
		//! FILETIME (100 ns ticks since 1601, UTC) to local DateTime
		public static DateTime ConvertFromFileTime(OpcRcw.Da.FILETIME ft)
		{
			long ticks = ((long)ft.dwHighDateTime << 32) | (uint)ft.dwLowDateTime;
			return DateTime.FromFileTime(ticks);
		}

		//! Frees what a VARIANT in server memory holds
		[DllImport("oleaut32.dll")]
		public static extern int VariantClear(IntPtr pvarg);
	}
}
