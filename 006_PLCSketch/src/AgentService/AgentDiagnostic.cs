// The diagnostic of the agent itself that IAgentWebService.GetAgentDiagnostic returns: no caller reads a member of it.
// SelriVo Server compiles this file with IAgentWebService.cs, AgentServiceResult.cs and Reference.cs.
namespace PLCSketch.AgentService {
    [System.Runtime.Serialization.DataContractAttribute(Name="AgentDiagnostic", Namespace="http://schemas.datacontract.org/2004/07/SelriVo.Agent")]
    public partial class AgentDiagnostic {
    }
}
