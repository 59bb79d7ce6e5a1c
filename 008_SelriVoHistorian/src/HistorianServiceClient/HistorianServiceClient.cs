namespace SelriVo.Historian.HistorianServiceClient
{
    using System.CodeDom.Compiler;
    using System.Diagnostics;
    using System.Threading.Tasks;
    using System.ComponentModel;
    using System.ServiceModel;
    
    
    [DebuggerStepThroughAttribute()]
    [GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class HistorianServiceClient : System.ServiceModel.ClientBase<IHistorianService>, IHistorianService {
        
        public HistorianServiceClient() {
        }
        
        public HistorianServiceClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public HistorianServiceClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public HistorianServiceClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public HistorianServiceClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        [EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
        PopResponse IHistorianService.Pop(PopRequest request) {
            return base.Channel.Pop(request);
        }
        
        public HistorianServiceResult Pop(string taskID, SelriVo.Historian.DBDiagnostic dbdiagnostic, out SampleCache data) {
            PopRequest inValue = new PopRequest();
            inValue.taskID = taskID;
            inValue.dbdiagnostic = dbdiagnostic;
            PopResponse retVal = ((IHistorianService)(this)).Pop(inValue);
            data = retVal.data;
            return retVal.PopResult;
        }
        
        public System.Threading.Tasks.Task<PopResponse> PopAsync(PopRequest request) {
            return base.Channel.PopAsync(request);
        }
    }
}
