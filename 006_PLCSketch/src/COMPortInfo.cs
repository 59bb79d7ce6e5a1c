using System;
using System.Collections;
using System.Management;
using System.Text.RegularExpressions;

namespace PLCSketch
{
    /// <summary>
    /// A serial port of this machine with the description Windows gives its device
    /// (App.CreateDefaultComPort looks for the USB adapters by it).
    /// </summary>
    public class COMPortInfo
    {
        public string Name;
        public string Description;

        /// <summary>
        /// The plug-and-play devices whose caption names a COM port, e.g. "USB Serial Port (COM3)".
        /// </summary>
        public static ArrayList GetCOMPortsInfo()
        {
            ArrayList ports = new ArrayList();
            using (ManagementObjectSearcher searcher = new ManagementObjectSearcher(
                "SELECT Caption FROM Win32_PnPEntity WHERE Caption LIKE '%(COM%'"))
            {
                foreach (ManagementObject obj in searcher.Get())
                {
                    string caption = (string)obj["Caption"];
                    Match m = Regex.Match(caption ?? "", @"\((COM\d+)\)");
                    if (!m.Success) continue;
                    COMPortInfo info = new COMPortInfo();
                    info.Name = m.Groups[1].Value;
                    info.Description = caption;
                    ports.Add(info);
                }
            }
            return ports;
        }
    }
}
