using System;
using LorleLor.OPC;

namespace SelriVo.OPC.DA
{
	//! Collection of the OPCGroup objects of one OPCServer.
	public class OPCGroups : System.Collections.CollectionBase
	{
		private OPCServer m_OPCServer = null;
		internal OPCGroups(OPCServer server)
		{
			m_OPCServer = server;
		}
		//! A group leaving the collection is removed on the server too
		protected override void OnRemove(int index, object value)
		{
			((OPCGroup)value).internalRemoveGroup();
		}
	}
}
