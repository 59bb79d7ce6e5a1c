/*
 * Declares a class with only an empty parameterless constructor and no members.
 */
using System.Windows.Forms;
using System.Xml.Serialization;

using SelriVo;

using LorleLor.Serialization;

using PLCSketch;

using RalroVio;
using RalroVio.Controls;

namespace PLCSketch
{
	public class Channelaaa
	{
		public Channelaaa()
		{
		}
	}
}
