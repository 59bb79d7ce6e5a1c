/*
 * Keeps a serializable list of shared memory variables; GetVariableByID scans it and returns the
 * first matching ID or null.
 */
using System.Collections;
using LorleLor.Serialization;

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class SharedVariables
	{
		[BinSerializable(0)]
		public ArrayList Variables;

		public SharedVariables()
		{
			Variables = new ArrayList();
		}

		public SharedMemoryVariable GetVariableByID(int ID)
		{
			foreach (SharedMemoryVariable variable in Variables)
			{
				if (variable.ID == ID)
				{
					return variable;
				}
			}
			return null;
		}
	}
}
