// The data and message contracts that IConfigurationServices (ConfigurationService.cs) names,
// matching the calls of UI.ExportWeb and the server's descriptors they travel to (Scada.Server.NameSpace).
// SelriVo Server compiles this file and ConfigurationService.cs too, so both ends share one contract.
namespace PLCSketch.ConfigurationService {
    using System.Runtime.Serialization;
    using System.ServiceModel;

    [DataContract(Name="PlantSlotDescriptor", Namespace="http://schemas.datacontract.org/2004/07/Scada.Server.NameSpace")]
    public partial class PlantSlotDescriptor {
        [DataMember] public string PlantID { get; set; }
        [DataMember] public string Name { get; set; }
        [DataMember] public string Description { get; set; }
        [DataMember] public string[] Channels { get; set; }
    }

    [DataContract(Name="UserDescriptor", Namespace="http://schemas.datacontract.org/2004/07/Scada.Server.NameSpace")]
    public partial class UserDescriptor {
        [DataMember] public string Name { get; set; }
        [DataMember] public string Password { get; set; }
        [DataMember] public string UserName { get; set; }
        [DataMember] public UserSecurityCategories Level { get; set; }
        [DataMember] public bool ForceExpired { get; set; }
        [DataMember] public int ExpiredDays { get; set; }
        [DataMember] public int ClientTimeout { get; set; }
        [DataMember] public bool CanExpired { get; set; }
    }

    [MessageContract(WrapperName="GetPlantSlots", WrapperNamespace="Silverlight", IsWrapped=true)]
    public partial class GetPlantSlotsRequest {
    }

    [MessageContract(WrapperName="GetPlantSlotsResponse", WrapperNamespace="Silverlight", IsWrapped=true)]
    public partial class GetPlantSlotsResponse {
        [MessageBodyMember(Namespace="Silverlight", Order=0)] public ServiceResult GetPlantSlotsResult;
        [MessageBodyMember(Namespace="Silverlight", Order=1)] public PlantSlotDescriptor[] slots;
    }

    [MessageContract(WrapperName="GetServerName", WrapperNamespace="Silverlight", IsWrapped=true)]
    public partial class GetServerNameRequest {
    }

    [MessageContract(WrapperName="GetServerNameResponse", WrapperNamespace="Silverlight", IsWrapped=true)]
    public partial class GetServerNameResponse {
        [MessageBodyMember(Namespace="Silverlight", Order=0)] public ServiceResult GetServerNameResult;
        [MessageBodyMember(Namespace="Silverlight", Order=1)] public string servername;
    }
}
