using System.Windows.Forms;

namespace PLCSketch.AgentService {
	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
	[System.Runtime.Serialization.DataContractAttribute(Name = "AgentServiceResult",
	Namespace = "http://schemas.datacontract.org/2004/07/SelriVo.Agent.Services")]
	public enum AgentServiceResult {

		[System.Runtime.Serialization.EnumMemberAttribute()]
		Success,

		[System.Runtime.Serialization.EnumMemberAttribute()]
		Failed,

		[System.Runtime.Serialization.EnumMemberAttribute()]
		ServiceNotInstalled,
	}
}
