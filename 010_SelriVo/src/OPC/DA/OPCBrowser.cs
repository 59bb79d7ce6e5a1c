using System;

namespace SelriVo.OPC.DA
{
	//! Browser of the item address space of one OPCServer.
	public class OPCBrowser
	{
		private OPCServer m_OPCServer = null;
		internal OPCBrowser(OPCServer server)
		{
			m_OPCServer = server;
		}
	}
}
