using System.Windows.Forms;
using System.Xml.Serialization;

using SelriVo;
using SelriVo.Library;
using SelriVo.HistLib;

using LorleLor.Library;
using LorleLor.Serialization;

using PLCSketch;
using PLCRUNTIME;

using RalroVio;
using RalroVio.Controls;

namespace PLCSketch
{
	/// <summary>
	/// An empty class with no members.
	/// </summary>
	public class Channelaaa
	{
		public Channelaaa()
		{
		}
	}
}
