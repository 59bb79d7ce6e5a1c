using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.ServiceModel;
using Scada.Server;
using Scada.Server.NameSpace;
using SelriVo.Agent.Services;
using SelriVo.IO.Drivers;

namespace SelriVo.Agent.Services
{
    public enum AgentServiceResult
    {
        Success,
        Failed,
        ServiceNotInstalled,
    }
}

namespace SelriVo.Agent
{
    /// <summary>State of an HMI server as the agent reports it (006 AgentService).</summary>
    public class ServerDiagnostic
    {
        public string ServerName;
        public bool ServiceInstalled;
        public bool ServerRunning;
        public DateTime Start;
        public string Version;
        public int Threads;
        public long WorkingSet, PeakWorkingSet, VirtualMemorySize, PeakVirtualMemorySize;
        public int TotalChannels, ConnectedChannels;
        public ChannelStatusDescriptor[] ChannelStatus;
    }

    /// <summary>The DDC (soft PLC) service is not part of this program: it is never installed here.</summary>
    public class DDCServiceDiagnostic
    {
        public bool ServiceInstalled;
        public bool ServiceRunning;
    }

    /// <summary>
    /// The agent service of the designer (006 AgentService, "SelriVo.Agent"): diagnostics of this
    /// HMI server and the restart of its service host.
    /// </summary>
    [ServiceContract(Namespace = "Agent")]
    public interface IAgentWebService
    {
        [OperationContract] [return: MessageParameter(Name = "diagnostics")] ServerDiagnostic[] GetHMIDiagnostic();
        [OperationContract] void ResetStatistics(string servername);
        [OperationContract] [return: MessageParameter(Name = "diagnostic")] DDCServiceDiagnostic GetDDCServiceDiagnostic();
        [OperationContract] AgentServiceResult StartDDCService();
        [OperationContract] AgentServiceResult StopDDCService();
        [OperationContract] AgentServiceResult StartHMIService(string servername);
        [OperationContract] AgentServiceResult StopHMIService(string servername);
        [OperationContract] AgentServiceResult StopAndRestartHMIService(string servername);
    }

    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Single)]
    internal class AgentWebService : IAgentWebService
    {
        public ServerDiagnostic[] GetHMIDiagnostic()
        {
            Process p = Process.GetCurrentProcess();
            List<ChannelStatusDescriptor> channels;
            new ScadaServices { Session = new Session("SelriVo Agent", "SelriVo Agent", 0, null, null) }.GetDiagnotics(out _, out channels);
            return new[] { new ServerDiagnostic
            {
                ServerName = Scada.Server.Server.Name, ServiceInstalled = true, ServerRunning = Program.ServiceHostRunning,
                Start = p.StartTime, Version = typeof(AgentWebService).Assembly.GetName().Version.ToString(), Threads = p.Threads.Count,
                WorkingSet = p.WorkingSet64, PeakWorkingSet = p.PeakWorkingSet64, VirtualMemorySize = p.VirtualMemorySize64, PeakVirtualMemorySize = p.PeakVirtualMemorySize64,
                TotalChannels = channels.Count, ConnectedChannels = channels.Count(c => c.Connected), ChannelStatus = channels.ToArray()
            } };
        }

        public void ResetStatistics(string servername)
        {
            foreach (var s in Scada.Server.Server.OPCNetServer.GetStatistics())
                Scada.Server.Server.OPCNetServer.ResetChannelStatistics(s.ChannelName);
        }

        public DDCServiceDiagnostic GetDDCServiceDiagnostic() { return new DDCServiceDiagnostic(); }
        public AgentServiceResult StartDDCService() { return AgentServiceResult.ServiceNotInstalled; }
        public AgentServiceResult StopDDCService() { return AgentServiceResult.ServiceNotInstalled; }

        public AgentServiceResult StartHMIService(string servername) { return HMIService(servername, false, true); }
        public AgentServiceResult StopHMIService(string servername) { return HMIService(servername, true, false); }
        public AgentServiceResult StopAndRestartHMIService(string servername) { return HMIService(servername, true, true); }

        static AgentServiceResult HMIService(string servername, bool stop, bool start)
        {
            if (servername != Scada.Server.Server.Name) return AgentServiceResult.ServiceNotInstalled;
            if (stop) Program.StopServiceHost();
            if (start) Program.StartServiceHost();
            return Program.ServiceHostRunning == start ? AgentServiceResult.Success : AgentServiceResult.Failed;
        }
    }
}
