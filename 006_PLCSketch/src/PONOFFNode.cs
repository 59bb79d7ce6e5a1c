/*
 * Defines a node with no data of its own beyond BaseNode, copied by writing itself to a memory
 * stream with BinarySerializer and reading it back.
 */
using System.IO;

using LorleLor.Serialization;

using PLCSketch;

namespace PLCSketch
{
	public class PONOFFNode : BaseNode
	{
		
		#region PONOFFNode Methods

		public PONOFFNode()
		{
		}
		//-------------------------------------------------------------------------------------------------------
		public override object Clone()
		{
			MemoryStream ms = new MemoryStream();

			BinarySerializer s = new BinarySerializer();
			s.Serialize(ms, this);

			// Rewinding is needed so Deserialize reads from the first byte written rather than
			// from the end of the stream.
			ms.Position = 0;
			PONOFFNode node = (PONOFFNode)s.Deserialize(ms);
			LinkParent(node);

			ms.Close();
			return node;
		}
		#endregion
	}
}
