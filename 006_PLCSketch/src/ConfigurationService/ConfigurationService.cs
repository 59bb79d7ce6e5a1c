namespace PLCSketch.ConfigurationService {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="User.SecurityCategories", Namespace="http://schemas.datacontract.org/2004/07/Scada.Server.Security")]
    public enum UserSecurityCategories : byte {
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Admin = 255,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Manager = 200,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Supervisor = 100,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Maintainer = 50,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Guest = 0,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ServiceResult", Namespace="http://schemas.datacontract.org/2004/07/Scada.Server")]
    public enum ServiceResult : int {
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Success = 0,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Failed = -2147483648,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        UnhautorizedUser = -2147483647,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        UnknownUser = -2147483646,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        LicenseLimit = -2147483644,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        BadFormat = -2147483640,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Duplicated = -2147483632,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="Silverlight", ConfigurationName="ConfigurationService.IConfigurationServices")]
    public interface IConfigurationServices {
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/Login", ReplyAction="Silverlight/IConfigurationServices/LoginResponse")]
        PLCSketch.ConfigurationService.ServiceResult Login(string username, string password);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/Login", ReplyAction="Silverlight/IConfigurationServices/LoginResponse")]
        System.Threading.Tasks.Task<PLCSketch.ConfigurationService.ServiceResult> LoginAsync(string username, string password);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/Logout", ReplyAction="Silverlight/IConfigurationServices/LogoutResponse")]
        PLCSketch.ConfigurationService.ServiceResult Logout();
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/Logout", ReplyAction="Silverlight/IConfigurationServices/LogoutResponse")]
        System.Threading.Tasks.Task<PLCSketch.ConfigurationService.ServiceResult> LogoutAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/GetPlantSlots", ReplyAction="Silverlight/IConfigurationServices/GetPlantSlotsResponse")]
        PLCSketch.ConfigurationService.GetPlantSlotsResponse GetPlantSlots(PLCSketch.ConfigurationService.GetPlantSlotsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/GetPlantSlots", ReplyAction="Silverlight/IConfigurationServices/GetPlantSlotsResponse")]
        System.Threading.Tasks.Task<PLCSketch.ConfigurationService.GetPlantSlotsResponse> GetPlantSlotsAsync(PLCSketch.ConfigurationService.GetPlantSlotsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/UploadPlant", ReplyAction="Silverlight/IConfigurationServices/UploadPlantResponse")]
        PLCSketch.ConfigurationService.ServiceResult UploadPlant(System.IO.Stream file);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/UploadPlant", ReplyAction="Silverlight/IConfigurationServices/UploadPlantResponse")]
        System.Threading.Tasks.Task<PLCSketch.ConfigurationService.ServiceResult> UploadPlantAsync(System.IO.Stream file);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/UploadIcon", ReplyAction="Silverlight/IConfigurationServices/UploadIconResponse")]
        PLCSketch.ConfigurationService.ServiceResult UploadIcon(System.IO.Stream iconpngfile);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/UploadIcon", ReplyAction="Silverlight/IConfigurationServices/UploadIconResponse")]
        System.Threading.Tasks.Task<PLCSketch.ConfigurationService.ServiceResult> UploadIconAsync(System.IO.Stream iconpngfile);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/UploadUser", ReplyAction="Silverlight/IConfigurationServices/UploadUserResponse")]
        PLCSketch.ConfigurationService.ServiceResult UploadUser(PLCSketch.ConfigurationService.UserDescriptor user);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/UploadUser", ReplyAction="Silverlight/IConfigurationServices/UploadUserResponse")]
        System.Threading.Tasks.Task<PLCSketch.ConfigurationService.ServiceResult> UploadUserAsync(PLCSketch.ConfigurationService.UserDescriptor user);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/SetPlantSlot", ReplyAction="Silverlight/IConfigurationServices/SetPlantSlotResponse")]
        PLCSketch.ConfigurationService.ServiceResult SetPlantSlot(PLCSketch.ConfigurationService.PlantSlotDescriptor slot);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/SetPlantSlot", ReplyAction="Silverlight/IConfigurationServices/SetPlantSlotResponse")]
        System.Threading.Tasks.Task<PLCSketch.ConfigurationService.ServiceResult> SetPlantSlotAsync(PLCSketch.ConfigurationService.PlantSlotDescriptor slot);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/UploadOPC", ReplyAction="Silverlight/IConfigurationServices/UploadOPCResponse")]
        PLCSketch.ConfigurationService.ServiceResult UploadOPC(System.IO.Stream file);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/UploadOPC", ReplyAction="Silverlight/IConfigurationServices/UploadOPCResponse")]
        System.Threading.Tasks.Task<PLCSketch.ConfigurationService.ServiceResult> UploadOPCAsync(System.IO.Stream file);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/UploadAlarms", ReplyAction="Silverlight/IConfigurationServices/UploadAlarmsResponse")]
        PLCSketch.ConfigurationService.ServiceResult UploadAlarms(System.IO.Stream file);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/UploadAlarms", ReplyAction="Silverlight/IConfigurationServices/UploadAlarmsResponse")]
        System.Threading.Tasks.Task<PLCSketch.ConfigurationService.ServiceResult> UploadAlarmsAsync(System.IO.Stream file);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/WPSetXamlFileName", ReplyAction="Silverlight/IConfigurationServices/WPSetXamlFileNameResponse")]
        PLCSketch.ConfigurationService.ServiceResult WPSetXamlFileName(string filename);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/WPSetXamlFileName", ReplyAction="Silverlight/IConfigurationServices/WPSetXamlFileNameResponse")]
        System.Threading.Tasks.Task<PLCSketch.ConfigurationService.ServiceResult> WPSetXamlFileNameAsync(string filename);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/WPSetResourceFileName", ReplyAction="Silverlight/IConfigurationServices/WPSetResourceFileNameResponse")]
        PLCSketch.ConfigurationService.ServiceResult WPSetResourceFileName(string filename);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/WPSetResourceFileName", ReplyAction="Silverlight/IConfigurationServices/WPSetResourceFileNameResponse")]
        System.Threading.Tasks.Task<PLCSketch.ConfigurationService.ServiceResult> WPSetResourceFileNameAsync(string filename);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/WPUploadXamlFile", ReplyAction="Silverlight/IConfigurationServices/WPUploadXamlFileResponse")]
        PLCSketch.ConfigurationService.ServiceResult WPUploadXamlFile(System.IO.Stream file);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/WPUploadXamlFile", ReplyAction="Silverlight/IConfigurationServices/WPUploadXamlFileResponse")]
        System.Threading.Tasks.Task<PLCSketch.ConfigurationService.ServiceResult> WPUploadXamlFileAsync(System.IO.Stream file);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/WPUploadResourceFile", ReplyAction="Silverlight/IConfigurationServices/WPUploadResourceFileResponse")]
        PLCSketch.ConfigurationService.ServiceResult WPUploadResourceFile(System.IO.Stream file);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/WPUploadResourceFile", ReplyAction="Silverlight/IConfigurationServices/WPUploadResourceFileResponse")]
        System.Threading.Tasks.Task<PLCSketch.ConfigurationService.ServiceResult> WPUploadResourceFileAsync(System.IO.Stream file);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/DisconnectClients", ReplyAction="Silverlight/IConfigurationServices/DisconnectClientsResponse")]
        PLCSketch.ConfigurationService.ServiceResult DisconnectClients();
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/DisconnectClients", ReplyAction="Silverlight/IConfigurationServices/DisconnectClientsResponse")]
        System.Threading.Tasks.Task<PLCSketch.ConfigurationService.ServiceResult> DisconnectClientsAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/UploadTrends", ReplyAction="Silverlight/IConfigurationServices/UploadTrendsResponse")]
        PLCSketch.ConfigurationService.ServiceResult UploadTrends(System.IO.Stream file);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/UploadTrends", ReplyAction="Silverlight/IConfigurationServices/UploadTrendsResponse")]
        System.Threading.Tasks.Task<PLCSketch.ConfigurationService.ServiceResult> UploadTrendsAsync(System.IO.Stream file);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/UploadScript", ReplyAction="Silverlight/IConfigurationServices/UploadScriptResponse")]
        PLCSketch.ConfigurationService.ServiceResult UploadScript(System.IO.Stream file);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/UploadScript", ReplyAction="Silverlight/IConfigurationServices/UploadScriptResponse")]
        System.Threading.Tasks.Task<PLCSketch.ConfigurationService.ServiceResult> UploadScriptAsync(System.IO.Stream file);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/ReloadPlant", ReplyAction="Silverlight/IConfigurationServices/ReloadPlantResponse")]
        PLCSketch.ConfigurationService.ServiceResult ReloadPlant();
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/ReloadPlant", ReplyAction="Silverlight/IConfigurationServices/ReloadPlantResponse")]
        System.Threading.Tasks.Task<PLCSketch.ConfigurationService.ServiceResult> ReloadPlantAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/UploadConfigurationPlant", ReplyAction="Silverlight/IConfigurationServices/UploadConfigurationPlantResponse")]
        PLCSketch.ConfigurationService.ServiceResult UploadConfigurationPlant(System.IO.Stream file);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/UploadConfigurationPlant", ReplyAction="Silverlight/IConfigurationServices/UploadConfigurationPlantResponse")]
        System.Threading.Tasks.Task<PLCSketch.ConfigurationService.ServiceResult> UploadConfigurationPlantAsync(System.IO.Stream file);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/SetDashboardFileName", ReplyAction="Silverlight/IConfigurationServices/SetDashboardFileNameResponse")]
        PLCSketch.ConfigurationService.ServiceResult SetDashboardFileName(string filename);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/SetDashboardFileName", ReplyAction="Silverlight/IConfigurationServices/SetDashboardFileNameResponse")]
        System.Threading.Tasks.Task<PLCSketch.ConfigurationService.ServiceResult> SetDashboardFileNameAsync(string filename);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/UploadDashboard", ReplyAction="Silverlight/IConfigurationServices/UploadDashboardResponse")]
        PLCSketch.ConfigurationService.ServiceResult UploadDashboard(System.IO.Stream file);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/UploadDashboard", ReplyAction="Silverlight/IConfigurationServices/UploadDashboardResponse")]
        System.Threading.Tasks.Task<PLCSketch.ConfigurationService.ServiceResult> UploadDashboardAsync(System.IO.Stream file);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/UploadHistorian", ReplyAction="Silverlight/IConfigurationServices/UploadHistorianResponse")]
        PLCSketch.ConfigurationService.ServiceResult UploadHistorian(System.IO.Stream file);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/UploadHistorian", ReplyAction="Silverlight/IConfigurationServices/UploadHistorianResponse")]
        System.Threading.Tasks.Task<PLCSketch.ConfigurationService.ServiceResult> UploadHistorianAsync(System.IO.Stream file);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/GetServerName", ReplyAction="Silverlight/IConfigurationServices/GetServerNameResponse")]
        PLCSketch.ConfigurationService.GetServerNameResponse GetServerName(PLCSketch.ConfigurationService.GetServerNameRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="Silverlight/IConfigurationServices/GetServerName", ReplyAction="Silverlight/IConfigurationServices/GetServerNameResponse")]
        System.Threading.Tasks.Task<PLCSketch.ConfigurationService.GetServerNameResponse> GetServerNameAsync(PLCSketch.ConfigurationService.GetServerNameRequest request);
    }
}
