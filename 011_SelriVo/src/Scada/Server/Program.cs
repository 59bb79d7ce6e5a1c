using System;
using System.Xml.Serialization;
using System.IO;
using Scada.Server.Configuration;
using SelriVo.IO.Drivers.Slave;
using SelriVo.IO.Drivers.Protocols;
using System.ServiceModel;
using Scada.Server.Services;
using System.Net.Mail;
using SelriVo.IO.OPCNet;

namespace Scada.Server
{
    class Program
    {
        /// <summary>
        /// True se in modalità console
        /// </summary>
        public static Boolean ConsoleMode = false;

        /// <summary>
        /// Directory dati del server
        /// </summary>
        public static string DataPath;

        /// <summary>
        /// Shared logger of the server
        /// </summary>
        public static WindowsLog WindowsLog = new WindowsLog("SEDesktop",0, ConsoleMode, false); 
       
    }
}
