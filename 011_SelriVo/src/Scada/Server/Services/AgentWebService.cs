using System;
using System.Diagnostics;
using System.Linq;
using System.ServiceModel;
using System.Threading.Tasks;
using PLCSketch.AgentService;
using SelriVo.IO.Drivers;

namespace Scada.Server.Services
{
    /// <summary>
    /// The agent endpoint ("SelriVo.Agent") that the designer (006 UIExportWeb) calls after an upload: the diagnostic
    /// of this server (process, channels) and the stop, start and restart of its HMI service host, the
    /// ScadaServices host. This server runs no DDC service, so the DDC operations answer ServiceNotInstalled.
    /// </summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single)]
    internal class AgentWebService : IAgentWebService
    {
        int m_restarts;
        string m_lastRestartReason = "";

        public AgentDiagnostic GetAgentDiagnostic() { return new AgentDiagnostic(); }

        public ServerDiagnostic[] GetHMIDiagnostic()
        {
            Process p = Process.GetCurrentProcess();
            p.Refresh();
            ChannelStatusDescriptor[] channels = Server.OPCNetServer.GetStatistics().Select(cs => new ChannelStatusDescriptor
            {
                ChannelName = cs.ChannelName, Connected = cs.Connected, ConnectionStart = cs.ConnectionStart,
                TotalDataSent = cs.TotalDataSent, TotalDataReceived = cs.TotalDataReceived, TotalRequests = cs.TotalRequests,
                TotalTimeoutResponses = cs.TotalTimeoutResponses, TotalResponses = cs.TotalResponses, TotalGoodResponses = cs.TotalGoodResponses,
                TotalBadResponses = cs.TotalBadResponses, Reconnections = cs.Reconnections, AverageTimeResponse = cs.AverageTimeResponse,
                StatisticsStart = cs.StatisticsStart, MinTimeResponse = cs.MinTimeResponse, MaxTimeResponse = cs.MaxTimeResponse,
                TotalExtraTimeouts = cs.TotalExtraTimeouts, QueueActions = cs.QueueActions, MaxQueueActions = cs.MaxQueueActions,
                LastDisconnection = cs.LastDisconnection, Disconnections = cs.Disconnections, Info = cs.Info, ActualServerTime = DateTime.Now
            }).ToArray();
            return new[] { new ServerDiagnostic
            {
                ServerName = Server.Name, ServiceInstalled = true, ServerRunning = Program.ServiceHostRunning,
                Start = p.StartTime, Version = typeof(Server).Assembly.GetName().Version.ToString(), Threads = p.Threads.Count,
                WorkingSet = p.WorkingSet64, PeakWorkingSet = p.PeakWorkingSet64, VirtualMemorySize = p.VirtualMemorySize64,
                PeakVirtualMemorySize = p.PeakVirtualMemorySize64, Restarts = m_restarts, LastRestartReason = m_lastRestartReason,
                ChannelStatus = channels, TotalChannels = channels.Length, ConnectedChannels = channels.Count(c => c.Connected), LastTest = DateTime.Now
            } };
        }

        public void ResetStatistics(string servername)
        {
            if (servername != Server.Name) return;
            foreach (ChannelStatistics cs in Server.OPCNetServer.GetStatistics())
                Server.OPCNetServer.ResetChannelStatistics(cs.ChannelName);
        }

        /// <summary>Nothing to refresh: the diagnostic is read when asked.</summary>
        public void Update() { }

        public AgentServiceResult StartHMIService(string servername)
        {
            if (servername != Server.Name) return AgentServiceResult.ServiceNotInstalled;
            return Program.StartServiceHost() ? AgentServiceResult.Success : AgentServiceResult.Failed;
        }

        public AgentServiceResult StopHMIService(string servername)
        {
            if (servername != Server.Name) return AgentServiceResult.ServiceNotInstalled;
            Program.StopServiceHost();
            return AgentServiceResult.Success;
        }

        public AgentServiceResult StopAndRestartHMIService(string servername)
        {
            if (servername != Server.Name) return AgentServiceResult.ServiceNotInstalled;
            Program.StopServiceHost();
            m_restarts++;
            m_lastRestartReason = "Agent";
            return Program.StartServiceHost() ? AgentServiceResult.Success : AgentServiceResult.Failed;
        }

        public DDCServiceDiagnostic GetDDCServiceDiagnostic() { return null; }
        public byte[] GetDDCLog() { return new byte[0]; }
        public AgentServiceResult StartDDCService() { return AgentServiceResult.ServiceNotInstalled; }
        public AgentServiceResult StopDDCService() { return AgentServiceResult.ServiceNotInstalled; }
        public AgentServiceResult StopAndRestartDDCService() { return AgentServiceResult.ServiceNotInstalled; }
        public AgentServiceResult RunDDC() { return AgentServiceResult.ServiceNotInstalled; }
        public AgentServiceResult StopDDC() { return AgentServiceResult.ServiceNotInstalled; }

        // The Task forms of the contract are the client's; the service answers through the methods above.
        public Task<AgentDiagnostic> GetAgentDiagnosticAsync() { throw new NotSupportedException(); }
        public Task<ServerDiagnostic[]> GetHMIDiagnosticAsync() { throw new NotSupportedException(); }
        public Task ResetStatisticsAsync(string servername) { throw new NotSupportedException(); }
        public Task UpdateAsync() { throw new NotSupportedException(); }
        public Task<DDCServiceDiagnostic> GetDDCServiceDiagnosticAsync() { throw new NotSupportedException(); }
        public Task<byte[]> GetDDCLogAsync() { throw new NotSupportedException(); }
        public Task<AgentServiceResult> StartDDCServiceAsync() { throw new NotSupportedException(); }
        public Task<AgentServiceResult> StopDDCServiceAsync() { throw new NotSupportedException(); }
        public Task<AgentServiceResult> StopAndRestartDDCServiceAsync() { throw new NotSupportedException(); }
        public Task<AgentServiceResult> RunDDCAsync() { throw new NotSupportedException(); }
        public Task<AgentServiceResult> StopDDCAsync() { throw new NotSupportedException(); }
        public Task<AgentServiceResult> StartHMIServiceAsync(string servername) { throw new NotSupportedException(); }
        public Task<AgentServiceResult> StopHMIServiceAsync(string servername) { throw new NotSupportedException(); }
        public Task<AgentServiceResult> StopAndRestartHMIServiceAsync(string servername) { throw new NotSupportedException(); }
    }
}
