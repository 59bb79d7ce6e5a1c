/*
 * Defines a grouping node whose display string is "Group" or the given name, and whose Clone
 * builds a new node by serializing this one to a memory stream with BinarySerializer and reading
 * it back.
 */
using System;
using System.IO;


using LorleLor.Serialization;


namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class GroupNode: BaseNode
	{
		public GroupNode()
		{
			String = "Group";
		}
		//-------------------------------------------------------------------------------------------------------
		public GroupNode(string name)
		{
			Name = name;
			String = name;
		}
		//-------------------------------------------------------------------------------------------------------
		public override object Clone()
		{
			MemoryStream ms = new MemoryStream();

			BinarySerializer s = new BinarySerializer();
			s.Serialize(ms, this);

			ms.Position = 0;
			GroupNode node = (GroupNode)s.Deserialize(ms);
			// The copy is rebuilt from bytes, so it is passed to LinkParent before it is returned.
			LinkParent(node);

			ms.Close();
			return node;
		}
	}
}
