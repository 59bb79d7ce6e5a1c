namespace SelriVo.Historian.HistorianServiceClient {
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="HistorianServiceResult", Namespace="http://schemas.datacontract.org/2004/07/SelriVo.Historian")]
    public enum HistorianServiceResult : int {
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Success = 0,
        [System.Runtime.Serialization.EnumMemberAttribute()]
        SuccessDataExists = 1,
        [System.Runtime.Serialization.EnumMemberAttribute()]
        SuccessNoData = 2,
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Failed = 3,
        [System.Runtime.Serialization.EnumMemberAttribute()]
        ServiceNotInstalled = 4,
    }
    
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(WrapperName="Pop", WrapperNamespace="Historian", IsWrapped=true)]
    public class PopRequest {
        
        /// <remarks/>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="Historian", Order=0)]
        public string taskID;
        
        /// <remarks/>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="Historian", Order=1)]
        public SelriVo.Historian.DBDiagnostic dbdiagnostic;
        
        public PopRequest() {
        }
        
        public PopRequest(string taskID, SelriVo.Historian.DBDiagnostic dbdiagnostic) {
            this.taskID = taskID;
            this.dbdiagnostic = dbdiagnostic;
        }
    }
    
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.MessageContractAttribute(WrapperName="PopResponse", WrapperNamespace="Historian", IsWrapped=true)]
    public class PopResponse {
        
        /// <remarks/>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="Historian", Order=0)]
        public HistorianServiceResult PopResult;
        
        /// <remarks/>
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="Historian", Order=1)]
        public SelriVo.Historian.SampleCache data;
        
        public PopResponse() {
        }
        
        public PopResponse(HistorianServiceResult PopResult, SelriVo.Historian.SampleCache data) {
            this.PopResult = PopResult;
            this.data = data;
        }
    }
}

namespace SelriVo.Historian {
    using System.Runtime.Serialization;
    
    
    /// <remarks/>
    [System.Runtime.Serialization.DataContractAttribute()]
    public enum HistorianServiceResult : int {
        
        /// <remarks/>
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Success = 0,
        
        /// <remarks/>
        [System.Runtime.Serialization.EnumMemberAttribute()]
        SuccessDataExists = 1,
        
        /// <remarks/>
        [System.Runtime.Serialization.EnumMemberAttribute()]
        SuccessNoData = 2,
        
        /// <remarks/>
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Failed = 3,
        
        /// <remarks/>
        [System.Runtime.Serialization.EnumMemberAttribute()]
        ServiceNotInstalled = 4,
    }
    
    [System.ServiceModel.ServiceContractAttribute(Namespace="Historian")]
    interface IHistorianService {
        [System.ServiceModel.OperationContractAttribute()]
        SelriVo.Historian.HistorianServiceResult Pop(string taskID, SelriVo.Historian.DBDiagnostic dbdiagnostic, out SelriVo.Historian.SampleCache data);
    }
}

namespace SelriVo.Historian.HistorianServiceClient {
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="Historian", ConfigurationName="HistorianServiceClient.IHistorianService")]
    public interface IHistorianService {
        
        [System.ServiceModel.OperationContractAttribute(Action="Historian/IHistorianService/Pop", ReplyAction="Historian/IHistorianService/PopResponse")]
        PopResponse Pop(PopRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="Historian/IHistorianService/Pop", ReplyAction="Historian/IHistorianService/PopResponse")]
        System.Threading.Tasks.Task<PopResponse> PopAsync(PopRequest request);
    }
}
