using System.Drawing;
using System.Resources;

namespace DataLoggers.Properties
{
	/// <summary>
	/// The images of Properties/Resources.resx: the legend icons of the power, run/stop and
	/// watchdog tracks in the status bar.
	/// </summary>
	internal class Resources
	{
		private static ResourceManager resourceMan;

		internal static ResourceManager ResourceManager
		{
			get
			{
				if (resourceMan == null)
					resourceMan = new ResourceManager("DataLoggers.Properties.Resources", typeof(Resources).Assembly);
				return resourceMan;
			}
		}

		internal static Bitmap mancarete { get { return (Bitmap)ResourceManager.GetObject("mancarete"); } }
		internal static Bitmap runstop { get { return (Bitmap)ResourceManager.GetObject("runstop"); } }
		internal static Bitmap wdt { get { return (Bitmap)ResourceManager.GetObject("wdt"); } }
	}
}
