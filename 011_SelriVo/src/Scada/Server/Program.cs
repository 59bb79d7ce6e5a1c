/*
 * Runs the server as a console program: it turns on console logging, takes the program folder as
 * DataPath, boots Server over it and loads the services configuration, falling back to defaults
 * when the load throws. It then opens the main WCF host for ScadaServices and the optional
 * configuration and agent hosts, and reads commands from standard input until "quit". The main
 * host lives in m_host, where null means "not running", and StartServiceHost, StopServiceHost and
 * ServiceHostRunning all read that one field. m_configuration must be set before any host starts,
 * because every host method reads its endpoints.
 */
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
using System.ServiceModel.Channels;
using Scada.Server.Configurations;
using SelriVo.Runtime;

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

        /// <summary>
        /// The main ScadaServices host, or null when none is open; a failed start also leaves it
        /// null.
        /// </summary>
        static ServiceHost m_host;
        /// <summary>
        /// Assigned in Main before the first host is opened; a restart reuses it and does not
        /// reload the file.
        /// </summary>
        static ServerConfiguration m_configuration;

        /// <summary>
        /// Console start: loads the server files from the program folder (plant scripts are compiled
        /// against the program there), starts the item server and the service host, then reads commands.
        /// </summary>
        static void Main(string[] args)
        {
            // The static initializer built WindowsLog while ConsoleMode was still false, so it is
            // rebuilt after the flag is set to echo entries to the console.
            ConsoleMode = true;
            WindowsLog = new WindowsLog("SEDesktop", 0, ConsoleMode, false);
            // Trailing separators are trimmed, so a base directory of "/opt/server/" gives
            // "/opt/server".
            DataPath = Path.GetFullPath(AppDomain.CurrentDomain.BaseDirectory).TrimEnd('/', '\\');
            Console.WriteLine(Resources.MESSAGE_WELCOME);
            Server.Boot(DataPath);
            // On any load error a warning is logged and a default ServerConfiguration is used, so
            // the hosts below still get endpoints.
            try { m_configuration = ServerConfiguration.Load(Files.ServicesConfigurationFullFileName); }
            catch { WindowsLog.WriteEntry(Resources.ERROR_CONSOLE_CANNOTOPENSERVICECONFIGURATION, System.Diagnostics.EventLogEntryType.Warning); m_configuration = new ServerConfiguration(); }
            StartServiceHost();
            StartConfigurationHosts();

            string line;
            // Commands are trimmed and lower-cased, so " QUIT " also ends the loop; a null line
            // means standard input has closed.
            while ((line = Console.ReadLine()) != null && line.Trim().ToLower() != "quit")
            {
                switch (line.Trim().ToLower())
                {
                    case "": break;
                    case "help":
                        foreach (string h in new[] { Resources.COMMAND_HELP_HELP, Resources.COMMAND_QUIT_HELP, Resources.COMMAND_STOP_HELP, Resources.COMMAND_RESTART_HELP, Resources.COMMAND_CLIENTLIST_HELP, Resources.COMMAND_CONFIGURATION_HELP })
                            Console.WriteLine(h);
                        break;
                    case "stop": StopServiceHost(); break;
                    case "restart": StopServiceHost(); StartServiceHost(); break;
                    case "clientlist":
                        // Server.Sessions is enumerated while holding Server.Syncro; user and
                        // plant print as empty text when they are null.
                        lock (Server.Syncro)
                        {
                            if (Server.Sessions.Count == 0) Console.WriteLine(Resources.MESSAGE_NOCLIENTS);
                            foreach (Session s in Server.Sessions)
                                Console.WriteLine("{0} {1} {2} {3} {4}", s.SessionName, s.ClientDescription, s.EndPointAddress, s.User != null ? s.User.UserName : "", s.Plant != null ? s.Plant.ApplicationName : "");
                        }
                        break;
                    case "configuration":
                        Console.WriteLine("{0} {1}", Resources.STRING_WEBENDPOINT, m_configuration.WebEndPoint);
                        Console.WriteLine(DataPath);
                        break;
                    default: Console.WriteLine(Resources.ERROR_UNKNOWNCOMMAND); break;
                }
            }
            // When input ends without "quit", the thread sleeps forever and the hosts keep
            // serving, so the shutdown steps below run only after "quit".
            if (line == null) System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite);
            Console.WriteLine(Resources.MESSAGE_QUITMESSAGE);
            // The main host is stopped before Server.Shutdown.
            StopServiceHost();
            Server.Shutdown();
            Console.WriteLine(Resources.MESSAGE_SERVERSTOPPED);
        }

        /// <summary>
        /// Mono's WSDualHttpBinding throws NotImplementedException from CreateBindingElements, so
        /// a net.tcp address (duplex over TCP) is the one that runs there.
        /// </summary>
        internal static bool ServiceHostRunning { get { return m_host != null; } }

        internal static bool StartServiceHost()
        {
            // A second start while a host is open only prints the endpoint and returns true.
            if (m_host != null) { Console.WriteLine(Resources.MESSAGE_SERVICEHOSTSTARTED, m_configuration.WebEndPoint); return true; }
            try
            {
                WindowsLog.WriteEntry(string.Format(Resources.MESSAGE_STARTSERVICEHOST, m_configuration.WebEndPoint), System.Diagnostics.EventLogEntryType.Information);
                Uri address = new Uri(m_configuration.WebEndPoint);
                Binding binding = address.Scheme == Uri.UriSchemeNetTcp ? new NetTcpBinding(SecurityMode.None) : new WSDualHttpBinding(WSDualHttpSecurityMode.None);
                m_host = new ServiceHost(typeof(ScadaServices));
                m_host.AddServiceEndpoint(typeof(IScadaServices), binding, address);

                // A malformed address, an unsupported binding or a busy port throws here or above,
                // and the catch turns it into a logged error and false.
                m_host.Open();
                WindowsLog.WriteEntry(string.Format(Resources.MESSAGE_SERVICEHOSTSTARTED, address), System.Diagnostics.EventLogEntryType.Information);
                return true;
            }
            catch (Exception e)
            {
                // Clearing the field lets a later start or restart try again.
                m_host = null;
                WindowsLog.WriteEntry(Resources.MESSAGE_CANNOTSTARTSERVICEHOST + " " + e.Message, System.Diagnostics.EventLogEntryType.Error);
                return false;
            }
        }

        /// <summary>
        /// The configuration service (uploads of the designer) and the agent, over streamed BasicHttpBinding as
        /// their clients in 006 call them. They live as long as the program.
        /// </summary>
        static void StartConfigurationHosts()
        {
            // One streamed binding, with 10,000,000-byte message and buffer limits, is shared by
            // both optional hosts.
            BasicHttpBinding binding = new BasicHttpBinding { MaxReceivedMessageSize = 10000000, MaxBufferSize = 10000000, TransferMode = TransferMode.Streamed };
            if (m_configuration.ConfigurationEndPointEnable)
                OpenHost(new ServiceHost(new ConfigurationServices()), typeof(PLCSketch.ConfigurationService.IConfigurationServices), binding, m_configuration.ConfigurationEndPoint);
            if (m_configuration.AgentEndPointEnable)
                OpenHost(new ServiceHost(new AgentWebService()), typeof(PLCSketch.AgentService.IAgentWebService), binding, m_configuration.AgentEndPoint);
        }

        /// <summary>
        /// Errors are logged with the address and not rethrown, so one host that fails to open does
        /// not stop the other host or the console.
        /// </summary>
        static void OpenHost(ServiceHost host, Type contract, Binding binding, string address)
        {
            try
            {
                host.AddServiceEndpoint(contract, binding, address);
                host.Open();
                WindowsLog.WriteEntry(string.Format(Resources.MESSAGE_SERVICEHOSTSTARTED, address), System.Diagnostics.EventLogEntryType.Information);
            }
            catch (Exception e)
            {
                WindowsLog.WriteEntry(Resources.MESSAGE_CANNOTSTARTSERVICEHOST + " " + address + " " + e.Message, System.Diagnostics.EventLogEntryType.Error);
            }
        }

        internal static void StopServiceHost()
        {
            if (m_host == null) { Console.WriteLine(Resources.MESSAGE_NOSERVICEHOSTRUNNING); return; }
            // Close can throw on a faulted host; Abort then tears it down so the field can still
            // be cleared.
            try { m_host.Close(); } catch { m_host.Abort(); }
            m_host = null;
            WindowsLog.WriteEntry(Resources.MESSAGE_SERVICEHOSTSTOPPED, System.Diagnostics.EventLogEntryType.Information);
        }
    }
}
