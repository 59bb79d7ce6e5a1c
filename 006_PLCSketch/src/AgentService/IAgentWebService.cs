namespace PLCSketch.AgentService {
    using System;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="Agent", ConfigurationName="AgentService.IAgentWebService")]
    public interface IAgentWebService {
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/GetAgentDiagnostic", ReplyAction="Agent/IAgentWebService/GetAgentDiagnosticResponse")]
        [return: System.ServiceModel.MessageParameterAttribute(Name="diagnostic")]
        PLCSketch.AgentService.AgentDiagnostic GetAgentDiagnostic();
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/GetAgentDiagnostic", ReplyAction="Agent/IAgentWebService/GetAgentDiagnosticResponse")]
        [return: System.ServiceModel.MessageParameterAttribute(Name="diagnostic")]
        System.Threading.Tasks.Task<PLCSketch.AgentService.AgentDiagnostic> GetAgentDiagnosticAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/GetHMIDiagnostic", ReplyAction="Agent/IAgentWebService/GetHMIDiagnosticResponse")]
        [return: System.ServiceModel.MessageParameterAttribute(Name="diagnostics")]
        PLCSketch.AgentService.ServerDiagnostic[] GetHMIDiagnostic();
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/GetHMIDiagnostic", ReplyAction="Agent/IAgentWebService/GetHMIDiagnosticResponse")]
        [return: System.ServiceModel.MessageParameterAttribute(Name="diagnostics")]
        System.Threading.Tasks.Task<PLCSketch.AgentService.ServerDiagnostic[]> GetHMIDiagnosticAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/ResetStatistics", ReplyAction="Agent/IAgentWebService/ResetStatisticsResponse")]
        void ResetStatistics(string servername);
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/ResetStatistics", ReplyAction="Agent/IAgentWebService/ResetStatisticsResponse")]
        System.Threading.Tasks.Task ResetStatisticsAsync(string servername);
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/Update", ReplyAction="Agent/IAgentWebService/UpdateResponse")]
        void Update();
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/Update", ReplyAction="Agent/IAgentWebService/UpdateResponse")]
        System.Threading.Tasks.Task UpdateAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/GetDDCServiceDiagnostic", ReplyAction="Agent/IAgentWebService/GetDDCServiceDiagnosticResponse")]
        [return: System.ServiceModel.MessageParameterAttribute(Name="diagnostic")]
        PLCSketch.AgentService.DDCServiceDiagnostic GetDDCServiceDiagnostic();
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/GetDDCServiceDiagnostic", ReplyAction="Agent/IAgentWebService/GetDDCServiceDiagnosticResponse")]
        [return: System.ServiceModel.MessageParameterAttribute(Name="diagnostic")]
        System.Threading.Tasks.Task<PLCSketch.AgentService.DDCServiceDiagnostic> GetDDCServiceDiagnosticAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/GetDDCLog", ReplyAction="Agent/IAgentWebService/GetDDCLogResponse")]
        [return: System.ServiceModel.MessageParameterAttribute(Name="logbuffer")]
        byte[] GetDDCLog();
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/GetDDCLog", ReplyAction="Agent/IAgentWebService/GetDDCLogResponse")]
        [return: System.ServiceModel.MessageParameterAttribute(Name="logbuffer")]
        System.Threading.Tasks.Task<byte[]> GetDDCLogAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/StartDDCService", ReplyAction="Agent/IAgentWebService/StartDDCServiceResponse")]
        PLCSketch.AgentService.AgentServiceResult StartDDCService();
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/StartDDCService", ReplyAction="Agent/IAgentWebService/StartDDCServiceResponse")]
        System.Threading.Tasks.Task<PLCSketch.AgentService.AgentServiceResult> StartDDCServiceAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/StopDDCService", ReplyAction="Agent/IAgentWebService/StopDDCServiceResponse")]
        PLCSketch.AgentService.AgentServiceResult StopDDCService();
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/StopDDCService", ReplyAction="Agent/IAgentWebService/StopDDCServiceResponse")]
        System.Threading.Tasks.Task<PLCSketch.AgentService.AgentServiceResult> StopDDCServiceAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/StopAndRestartDDCService", ReplyAction="Agent/IAgentWebService/StopAndRestartDDCServiceResponse")]
        PLCSketch.AgentService.AgentServiceResult StopAndRestartDDCService();
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/StopAndRestartDDCService", ReplyAction="Agent/IAgentWebService/StopAndRestartDDCServiceResponse")]
        System.Threading.Tasks.Task<PLCSketch.AgentService.AgentServiceResult> StopAndRestartDDCServiceAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/RunDDC", ReplyAction="Agent/IAgentWebService/RunDDCResponse")]
        PLCSketch.AgentService.AgentServiceResult RunDDC();
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/RunDDC", ReplyAction="Agent/IAgentWebService/RunDDCResponse")]
        System.Threading.Tasks.Task<PLCSketch.AgentService.AgentServiceResult> RunDDCAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/StopDDC", ReplyAction="Agent/IAgentWebService/StopDDCResponse")]
        PLCSketch.AgentService.AgentServiceResult StopDDC();
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/StopDDC", ReplyAction="Agent/IAgentWebService/StopDDCResponse")]
        System.Threading.Tasks.Task<PLCSketch.AgentService.AgentServiceResult> StopDDCAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/StartHMIService", ReplyAction="Agent/IAgentWebService/StartHMIServiceResponse")]
        PLCSketch.AgentService.AgentServiceResult StartHMIService(string servername);
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/StartHMIService", ReplyAction="Agent/IAgentWebService/StartHMIServiceResponse")]
        System.Threading.Tasks.Task<PLCSketch.AgentService.AgentServiceResult> StartHMIServiceAsync(string servername);
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/StopHMIService", ReplyAction="Agent/IAgentWebService/StopHMIServiceResponse")]
        PLCSketch.AgentService.AgentServiceResult StopHMIService(string servername);
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/StopHMIService", ReplyAction="Agent/IAgentWebService/StopHMIServiceResponse")]
        System.Threading.Tasks.Task<PLCSketch.AgentService.AgentServiceResult> StopHMIServiceAsync(string servername);
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/StopAndRestartHMIService", ReplyAction="Agent/IAgentWebService/StopAndRestartHMIServiceResponse")]
        PLCSketch.AgentService.AgentServiceResult StopAndRestartHMIService(string servername);
        
        [System.ServiceModel.OperationContractAttribute(Action="Agent/IAgentWebService/StopAndRestartHMIService", ReplyAction="Agent/IAgentWebService/StopAndRestartHMIServiceResponse")]
        System.Threading.Tasks.Task<PLCSketch.AgentService.AgentServiceResult> StopAndRestartHMIServiceAsync(string servername);
    }
}
