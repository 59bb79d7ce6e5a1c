namespace PLCSketch.AgentService {
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class AgentWebServiceClient : System.ServiceModel.ClientBase<IAgentWebService>, IAgentWebService {
        
        public AgentWebServiceClient() {
        }
        
        public AgentWebServiceClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public AgentWebServiceClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public AgentWebServiceClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public AgentWebServiceClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        public AgentDiagnostic GetAgentDiagnostic() {
            return base.Channel.GetAgentDiagnostic();
        }
        
        public System.Threading.Tasks.Task<AgentDiagnostic> GetAgentDiagnosticAsync() {
            return base.Channel.GetAgentDiagnosticAsync();
        }
        
        public ServerDiagnostic[] GetHMIDiagnostic() {
            return base.Channel.GetHMIDiagnostic();
        }
        
        public System.Threading.Tasks.Task<ServerDiagnostic[]> GetHMIDiagnosticAsync() {
            return base.Channel.GetHMIDiagnosticAsync();
        }
        
        public void ResetStatistics(string servername) {
            base.Channel.ResetStatistics(servername);
        }
        
        public System.Threading.Tasks.Task ResetStatisticsAsync(string servername) {
            return base.Channel.ResetStatisticsAsync(servername);
        }
        
        public void Update() {
            base.Channel.Update();
        }
        
        public System.Threading.Tasks.Task UpdateAsync() {
            return base.Channel.UpdateAsync();
        }
        
        public DDCServiceDiagnostic GetDDCServiceDiagnostic() {
            return base.Channel.GetDDCServiceDiagnostic();
        }
        
        public System.Threading.Tasks.Task<DDCServiceDiagnostic> GetDDCServiceDiagnosticAsync() {
            return base.Channel.GetDDCServiceDiagnosticAsync();
        }
        
        public byte[] GetDDCLog() {
            return base.Channel.GetDDCLog();
        }
        
        public System.Threading.Tasks.Task<byte[]> GetDDCLogAsync() {
            return base.Channel.GetDDCLogAsync();
        }
        
        public AgentServiceResult StartDDCService() {
            return base.Channel.StartDDCService();
        }
        
        public System.Threading.Tasks.Task<AgentServiceResult> StartDDCServiceAsync() {
            return base.Channel.StartDDCServiceAsync();
        }
        
        public AgentServiceResult StopDDCService() {
            return base.Channel.StopDDCService();
        }
        
        public System.Threading.Tasks.Task<AgentServiceResult> StopDDCServiceAsync() {
            return base.Channel.StopDDCServiceAsync();
        }
        
        public AgentServiceResult StopAndRestartDDCService() {
            return base.Channel.StopAndRestartDDCService();
        }
        
        public System.Threading.Tasks.Task<AgentServiceResult> StopAndRestartDDCServiceAsync() {
            return base.Channel.StopAndRestartDDCServiceAsync();
        }
        
        public AgentServiceResult RunDDC() {
            return base.Channel.RunDDC();
        }
        
        public System.Threading.Tasks.Task<AgentServiceResult> RunDDCAsync() {
            return base.Channel.RunDDCAsync();
        }
        
        public AgentServiceResult StopDDC() {
            return base.Channel.StopDDC();
        }
        
        public System.Threading.Tasks.Task<AgentServiceResult> StopDDCAsync() {
            return base.Channel.StopDDCAsync();
        }
        
        public AgentServiceResult StartHMIService(string servername) {
            return base.Channel.StartHMIService(servername);
        }
        
        public System.Threading.Tasks.Task<AgentServiceResult> StartHMIServiceAsync(string servername) {
            return base.Channel.StartHMIServiceAsync(servername);
        }
        
        public AgentServiceResult StopHMIService(string servername) {
            return base.Channel.StopHMIService(servername);
        }
        
        public System.Threading.Tasks.Task<AgentServiceResult> StopHMIServiceAsync(string servername) {
            return base.Channel.StopHMIServiceAsync(servername);
        }
        
        public AgentServiceResult StopAndRestartHMIService(string servername) {
            return base.Channel.StopAndRestartHMIService(servername);
        }
        
        public System.Threading.Tasks.Task<AgentServiceResult> StopAndRestartHMIServiceAsync(string servername) {
            return base.Channel.StopAndRestartHMIServiceAsync(servername);
        }
    }
}
