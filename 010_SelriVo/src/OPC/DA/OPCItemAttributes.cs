using System;
using System.Runtime.InteropServices;

namespace SelriVo.OPC.DA
{
	//! Attributes of one item of a group, as the server's item enumerator returns them.
	public class OPCItemAttributes
	{
		public int HandleServer;
		public OpcRcw.Da.OPCEUTYPE EUType;
		public object EUInfo;
		public VarEnum RequestedDataType;
	}

	//! Wraps the server's IEnumOPCItemAttributes.
	public class OpcEnumItemAttributes
	{
		private OpcRcw.Da.IEnumOPCItemAttributes m_Enum;
		internal OpcEnumItemAttributes(OpcRcw.Da.IEnumOPCItemAttributes e)
		{
			m_Enum = e;
		}
		public void Reset()
		{
			m_Enum.Reset();
		}
		//! Reads up to count attributes; the server's block and its variants are freed after copying
		public void Next(int count, out OPCItemAttributes[] attributes)
		{
			IntPtr block;
			int fetched;
			m_Enum.Next(count, out block, out fetched);
			attributes = new OPCItemAttributes[fetched];
			int size = Marshal.SizeOf(typeof(OpcRcw.Da.OPCITEMATTRIBUTES));
			for (int i = 0; i < fetched; i++)
			{
				IntPtr p = (IntPtr)((long)block + size * i);
				OpcRcw.Da.OPCITEMATTRIBUTES a = (OpcRcw.Da.OPCITEMATTRIBUTES)Marshal.PtrToStructure(p, typeof(OpcRcw.Da.OPCITEMATTRIBUTES));
				attributes[i] = new OPCItemAttributes();
				attributes[i].HandleServer = a.hServer;
				attributes[i].EUType = a.dwEUType;
				attributes[i].EUInfo = a.vEUInfo;
				attributes[i].RequestedDataType = (VarEnum)a.vtRequestedDataType;
				Marshal.DestroyStructure(p, typeof(OpcRcw.Da.OPCITEMATTRIBUTES));
			}
			if (block != IntPtr.Zero)
				Marshal.FreeCoTaskMem(block);
		}
	}
}
