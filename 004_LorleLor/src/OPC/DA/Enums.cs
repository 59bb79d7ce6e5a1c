/*
 * Item access flags, where 0x3 means both, and server namespace layouts.
 */
namespace LorleLor.OPC.DA
{
	using System;

	[FlagsAttribute]
	public enum AccessRights
	{
		OPC_READABLE = 0x1,
		OPC_WRITEABLE = 0x2
	}

	public enum NamespaceType
	{
		OPC_NS_HIERARCHIAL = 1,
		OPC_NS_FLAT = 2
	}
}
