using System.Drawing;

namespace SelriVo.LocalAgent
{
    /// <summary>
    /// The agent's images, embedded beside this file. SelriVo.ico is a blank placeholder.
    /// </summary>
    internal static class Resources
    {
        internal static Icon SelriVo
        {
            get { return new Icon(typeof(Resources).Assembly.GetManifestResourceStream("SelriVo.LocalAgent.SelriVo.ico")); }
        }
    }
}
