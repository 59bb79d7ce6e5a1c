using System;
using System.Windows;
using System.Windows.Threading;
using System.ServiceModel;
using System.Runtime.Serialization;
using SelriVo.Runtime.ScadaServices;
using SelriVo.IO.OPCNet;
using System.Collections.ObjectModel;

namespace SelriVo.Runtime.ScadaServices
{
    [System.CodeDom.Compiler.GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
    [DataContract(Name = "AddUserResult", Namespace = "http://schemas.datacontract.org/2004/07/Scada.Server.NameSpace")]
    public enum AddUserResult
    {
        [EnumMember()]Success = 0,
        [EnumMember()]Duplicated = 1,
        [EnumMember()]BadUserName = 2,
        [EnumMember()]Failed = 3
    }

    [ServiceContract(ConfigurationName = "ScadaServices.IClientAccessPolicy")]
    [System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")]
    public interface IClientAccessPolicy
    {
        [OperationContract(AsyncPattern = true, Action = "http://tempuri.org/IClientAccessPolicy/GetClientAccessPolicy", ReplyAction = "http://tempuri.org/IClientAccessPolicy/GetClientAccessPolicyResponse")]
        IAsyncResult BeginGetClientAccessPolicy(AsyncCallback callback, object asyncState);

        byte[] EndGetClientAccessPolicy(IAsyncResult result);
    }

    [ServiceContract(Namespace = "Silverlight", ConfigurationName = "ScadaServices.IScadaServices", CallbackContract = typeof(IScadaServicesCallback))]
    [System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")]
    public interface IScadaServices
    {
        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/CreateSession", ReplyAction = "Silverlight/IScadaServices/CreateSessionResponse")]
        IAsyncResult BeginCreateSession(string sessionName, string clientDescription, int requestedSessionTimeout, AsyncCallback callback, object asyncState);

        ServiceResult EndCreateSession(IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/RefreshSession", ReplyAction = "Silverlight/IScadaServices/RefreshSessionResponse")]
        IAsyncResult BeginRefreshSession(AsyncCallback callback, object asyncState);

        ServiceResult EndRefreshSession(IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/RefreshSessionWithStates", ReplyAction = "Silverlight/IScadaServices/RefreshSessionWithStatesResponse")]
        IAsyncResult BeginRefreshSessionWithStates(AsyncCallback callback, object asyncState);

        ServiceResult EndRefreshSessionWithStates(out bool maintenance, IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/Login", ReplyAction = "Silverlight/IScadaServices/LoginResponse")]
        IAsyncResult BeginLogin(string username, string password, UserSecurityCategories requestedlevel, AsyncCallback callback, object asyncState);

        ServiceResult EndLogin(out UserDescriptor user, out LicenseDescriptor license, IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/ChangeCredential", ReplyAction = "Silverlight/IScadaServices/ChangeCredentialResponse")]
        IAsyncResult BeginChangeCredential(string username, string password, string newusername, string newpassword, AsyncCallback callback, object asyncState);

        ServiceResult EndChangeCredential(IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/Logout", ReplyAction = "Silverlight/IScadaServices/LogoutResponse")]
        IAsyncResult BeginLogout(AsyncCallback callback, object asyncState);

        ServiceResult EndLogout(IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/BrowsePlants", ReplyAction = "Silverlight/IScadaServices/BrowsePlantsResponse")]
        IAsyncResult BeginBrowsePlants(AsyncCallback callback, object asyncState);

        ServiceResult EndBrowsePlants(out ObservableCollection<PlantDescriptor> plantsList, IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/OpenPlant", ReplyAction = "Silverlight/IScadaServices/OpenPlantResponse")]
        IAsyncResult BeginOpenPlant(string plantName, bool downloadXAP, AsyncCallback callback, object asyncState);

        ServiceResult EndOpenPlant(out PlantConfiguration plantconfiguration, out byte[] XAPFile, IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/ClosePlant", ReplyAction = "Silverlight/IScadaServices/ClosePlantResponse")]
        IAsyncResult BeginClosePlant(AsyncCallback callback, object asyncState);

        ServiceResult EndClosePlant(IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/GetAlarms", ReplyAction = "Silverlight/IScadaServices/GetAlarmsResponse")]
        IAsyncResult BeginGetAlarms(AsyncCallback callback, object asyncState);

        ServiceResult EndGetAlarms(out ObservableCollection<AlarmDescriptor> alarms, IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/SetMaintenance", ReplyAction = "Silverlight/IScadaServices/SetMaintenanceResponse")]
        IAsyncResult BeginSetMaintenance(int seconds, AsyncCallback callback, object asyncState);

        ServiceResult EndSetMaintenance(IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/LoadUsersConfiguration", ReplyAction = "Silverlight/IScadaServices/LoadUsersConfigurationResponse")]
        IAsyncResult BeginLoadUsersConfiguration(string plantname, AsyncCallback callback, object asyncState);

        ServiceResult EndLoadUsersConfiguration(out ObservableCollection<UserDescriptor> users, IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/SaveUsersConfiguration", ReplyAction = "Silverlight/IScadaServices/SaveUsersConfigurationResponse")]
        IAsyncResult BeginSaveUsersConfiguration(ObservableCollection<UserDescriptor> users, AsyncCallback callback, object asyncState);

        ServiceResult EndSaveUsersConfiguration(out ObservableCollection<AddUserResult> results, IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/LoadAlarmsConfiguration", ReplyAction = "Silverlight/IScadaServices/LoadAlarmsConfigurationResponse")]
        IAsyncResult BeginLoadAlarmsConfiguration(AsyncCallback callback, object asyncState);

        ServiceResult EndLoadAlarmsConfiguration(out ObservableCollection<AlarmConfigDescriptor> alarms, out ObservableCollection<RecipientDescriptor> recipients, IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/SaveAlarmsConfiguration", ReplyAction = "Silverlight/IScadaServices/SaveAlarmsConfigurationResponse")]
        IAsyncResult BeginSaveAlarmsConfiguration(ObservableCollection<AlarmConfigDescriptor> alarms, ObservableCollection<RecipientDescriptor> recipients, AsyncCallback callback, object asyncState);

        ServiceResult EndSaveAlarmsConfiguration(IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/GetAlarmsLog", ReplyAction = "Silverlight/IScadaServices/GetAlarmsLogResponse")]
        IAsyncResult BeginGetAlarmsLog(AsyncCallback callback, object asyncState);

        ServiceResult EndGetAlarmsLog(out ObservableCollection<AlarmLogEntryDescriptor> alarms, IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/GetAlarmLog", ReplyAction = "Silverlight/IScadaServices/GetAlarmLogResponse")]
        IAsyncResult BeginGetAlarmLog(string alarmsource, AsyncCallback callback, object asyncState);

        ServiceResult EndGetAlarmLog(out ObservableCollection<AlarmLogEntryDescriptor> alarms, IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/GetEventsLog", ReplyAction = "Silverlight/IScadaServices/GetEventsLogResponse")]
        IAsyncResult BeginGetEventsLog(bool allevents, AsyncCallback callback, object asyncState);

        ServiceResult EndGetEventsLog(out ObservableCollection<EventLogEntryDescriptor> events, IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/AcquireAlarms", ReplyAction = "Silverlight/IScadaServices/AcquireAlarmsResponse")]
        IAsyncResult BeginAcquireAlarms(ObservableCollection<AlarmDescriptor> alarms, AsyncCallback callback, object asyncState);

        ServiceResult EndAcquireAlarms(IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/ResetAlarms", ReplyAction = "Silverlight/IScadaServices/ResetAlarmsResponse")]
        IAsyncResult BeginResetAlarms(ObservableCollection<AlarmDescriptor> alarms, AsyncCallback callback, object asyncState);

        ServiceResult EndResetAlarms(out ObservableCollection<bool> results, IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/CreateGroup", ReplyAction = "Silverlight/IScadaServices/CreateGroupResponse")]
        IAsyncResult BeginCreateGroup(string serverName, int clientHandle, int updateRate, bool active, ObservableCollection<ItemDescriptor> items, AsyncCallback callback, object asyncState);

        ServiceResult EndCreateGroup(out ObservableCollection<bool> results, out int groupServerHandle, out ObservableCollection<int> itemsServerHandles, out ObservableCollection<ItemAttributes> itemsAttributes, IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/Write", ReplyAction = "Silverlight/IScadaServices/WriteResponse")]
        IAsyncResult BeginWrite(string serverName, int groupServerHandle, ObservableCollection<ItemDescriptor> items, AsyncCallback callback, object asyncState);

        ServiceResult EndWrite(out ObservableCollection<OPCNetWriteResult> results, IAsyncResult result);

        [OperationContract(IsOneWay = true, AsyncPattern = true, Action = "Silverlight/IScadaServices/RefreshGroup")]
        IAsyncResult BeginRefreshGroup(string serverName, int groupHandle, bool device, AsyncCallback callback, object asyncState);

        void EndRefreshGroup(IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/RemoveGroup", ReplyAction = "Silverlight/IScadaServices/RemoveGroupResponse")]
        IAsyncResult BeginRemoveGroup(string serverName, int groupHandle, AsyncCallback callback, object asyncState);

        ServiceResult EndRemoveGroup(IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/RemoveGroups", ReplyAction = "Silverlight/IScadaServices/RemoveGroupsResponse")]
        IAsyncResult BeginRemoveGroups(ObservableCollection<string> serverNames, ObservableCollection<int> groupHandles, AsyncCallback callback, object asyncState);

        ServiceResult EndRemoveGroups(out ObservableCollection<bool> results, IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/SetGroups", ReplyAction = "Silverlight/IScadaServices/SetGroupsResponse")]
        IAsyncResult BeginSetGroups(ObservableCollection<string> serverNames, ObservableCollection<int> groupHandles, ObservableCollection<bool> activestates, ObservableCollection<int> updaterates, AsyncCallback callback, object asyncState);

        ServiceResult EndSetGroups(out ObservableCollection<bool> results, IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/ExecuteCommand", ReplyAction = "Silverlight/IScadaServices/ExecuteCommandResponse")]
        IAsyncResult BeginExecuteCommand(string command, AsyncCallback callback, object asyncState);

        ServiceResult EndExecuteCommand(out string output, IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/CloseSession", ReplyAction = "Silverlight/IScadaServices/CloseSessionResponse")]
        IAsyncResult BeginCloseSession(AsyncCallback callback, object asyncState);

        ServiceResult EndCloseSession(IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/BrowseDataLogger", ReplyAction = "Silverlight/IScadaServices/BrowseDataLoggerResponse")]
        IAsyncResult BeginBrowseDataLogger(int clientRequestID, AsyncCallback callback, object asyncState);

        ServiceResult EndBrowseDataLogger(out ObservableCollection<OPCNetElementDescriptor> items, out ObservableCollection<TrendDescriptor> trends, out int oclientRequestID, IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/QueryTrend", ReplyAction = "Silverlight/IScadaServices/QueryTrendResponse")]
        IAsyncResult BeginQueryTrend(int clientRequestID, string Name, QueryTrendDescriptor query, AsyncCallback callback, object asyncState);

        ServiceResult EndQueryTrend(out int records, out int serverID, out int oclientRequestID, IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/ModifyTrend", ReplyAction = "Silverlight/IScadaServices/ModifyTrendResponse")]
        IAsyncResult BeginModifyTrend(string trendName, int sampletime, string description, int cachesize, int CacheMode, bool deletetrend, ObservableCollection<bool> changed, ObservableCollection<string> ItemIDs, ObservableCollection<double> ValueFilters, ObservableCollection<bool> isDigital, ObservableCollection<bool> isTrigger, AsyncCallback callback, object asyncState);

        ServiceResult EndModifyTrend(IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/DownloadTrend", ReplyAction = "Silverlight/IScadaServices/DownloadTrendResponse")]
        IAsyncResult BeginDownloadTrend(int clientRequestID, int serverID, AsyncCallback callback, object asyncState);

        ServiceResult EndDownloadTrend(out bool EndData, out byte[] data, out int oclientRequestID, IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/DeleteTrend", ReplyAction = "Silverlight/IScadaServices/DeleteTrendResponse")]
        IAsyncResult BeginDeleteTrend(string Name, AsyncCallback callback, object asyncState);

        ServiceResult EndDeleteTrend(IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/GetChannelsStatus", ReplyAction = "Silverlight/IScadaServices/GetChannelsStatusResponse")]
        IAsyncResult BeginGetChannelsStatus(AsyncCallback callback, object asyncState);

        ServiceResult EndGetChannelsStatus(out ObservableCollection<ChannelStatusDescriptor> channels, IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/ResetChannelStatistics", ReplyAction = "Silverlight/IScadaServices/ResetChannelStatisticsResponse")]
        IAsyncResult BeginResetChannelStatistics(string channelname, AsyncCallback callback, object asyncState);

        ServiceResult EndResetChannelStatistics(IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/GetDiagnotics", ReplyAction = "Silverlight/IScadaServices/GetDiagnoticsResponse")]
        IAsyncResult BeginGetDiagnotics(AsyncCallback callback, object asyncState);

        ServiceResult EndGetDiagnotics(out ServerDiagnostic serverdiagnostic, out ObservableCollection<ChannelStatusDescriptor> channels, IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/GetServerClock", ReplyAction = "Silverlight/IScadaServices/GetServerClockResponse")]
        IAsyncResult BeginGetServerClock(AsyncCallback callback, object asyncState);

        ServiceResult EndGetServerClock(out DateTime serverdatetime, IAsyncResult result);

        [OperationContract(AsyncPattern = true, Action = "Silverlight/IScadaServices/GetSchedulersAndTimeData", ReplyAction = "Silverlight/IScadaServices/GetSchedulersAndTimeDataResponse")]
        IAsyncResult BeginGetSchedulersAndTimeData(AsyncCallback callback, object asyncState);

        ServiceResult EndGetSchedulersAndTimeData(out ObservableCollection<string> schedulergroupnames, out ObservableCollection<SchedulerEntityData> schedulers, out ObservableCollection<ClockEntityData> clocks, IAsyncResult result);
    }

    [System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")]
    public interface IScadaServicesCallback
    {
        [OperationContract(IsOneWay = true, Action = "Silverlight/IScadaServices/DataChanged")]
        void DataChanged(int groupHandle, ObservableCollection<int> clientHandles, ObservableCollection<DataValue> values);
    }

    [DataContract(Name = "OPCNetTypeCode", Namespace = "http://schemas.datacontract.org/2004/07/SelriVo.IO.OPCNet")]
    [System.CodeDom.Compiler.GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
    public enum OPCNetTypeCode
    {
        [EnumMember()]Empty = 0,
        [EnumMember()]Boolean = 3,
        [EnumMember()]SByte = 5,
        [EnumMember()]Byte = 6,
        [EnumMember()]Int16 = 7,
        [EnumMember()]UInt16 = 8,
        [EnumMember()]Int32 = 9,
        [EnumMember()]UInt32 = 10,
        [EnumMember()]Int64 = 11,
        [EnumMember()]UInt64 = 12,
        [EnumMember()]Single = 13,
        [EnumMember()]Double = 14,
        [EnumMember()]DateTime = 16,
        [EnumMember()]String = 18,
        [EnumMember()]Int24 = 100,
        [EnumMember()]UInt24 = 101,
        [EnumMember()]ByteArray = 200
    }

    [DataContract(Name = "OPCNetWriteResult", Namespace = "http://schemas.datacontract.org/2004/07/SelriVo.IO.OPCNet")]
    [System.CodeDom.Compiler.GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
    public enum OPCNetWriteResult
    {
        [EnumMember()]Success = 0,
        [EnumMember()]Failed = 1,
        [EnumMember()]UnknownItemID = 2,
        [EnumMember()]BadRights = 3,
        [EnumMember()]TimeoutError = 4,
        [EnumMember()]BadCRC = 5,
        [EnumMember()]BadData = 6,
        [EnumMember()]DataOutOfLimits = 7,
        [EnumMember()]BadChannel = 8
    }

    [System.CodeDom.Compiler.GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
    [DataContract(Name = "ServiceResult", Namespace = "http://schemas.datacontract.org/2004/07/Scada.Server")]
    public enum ServiceResult
    {
        [EnumMember()]Success = 0,
        [EnumMember()]Failed = -2147483648,
        [EnumMember()]UnhautorizedUser = -2147483647,
        [EnumMember()]UnknownUser = -2147483646,
        [EnumMember()]LicenseLimit = -2147483644,
        [EnumMember()]BadFormat = -2147483640,
        [EnumMember()]Duplicated = -2147483632
    }

    [DataContract(Name = "TrendAggregationType", Namespace = "http://schemas.datacontract.org/2004/07/Scada.Server.NameSpace")]
    [System.CodeDom.Compiler.GeneratedCode("System.Runtime.Serialization", "4.0.0.0")]
    public enum TrendAggregationType
    {
        [EnumMember()]Normal = 0,
        [EnumMember()]Average_PerHour = 1,
        [EnumMember()]Average_PerDay = 2,
        [EnumMember()]Average_PerMonth = 3,
        [EnumMember()]Average_TotalPerHour = 4,
        [EnumMember()]Average_TotalPerDay = 5,
        [EnumMember()]Average_TotalPerMonth = 6,
        [EnumMember()]Average_PerWeek = 7,
        [EnumMember()]Integration_PerHour = 101,
        [EnumMember()]Integration_PerDay = 102,
        [EnumMember()]Integration_PerMonth = 103,
        [EnumMember()]IntegrationAverage_PerHour = 201,
        [EnumMember()]IntegrationAverage_PerDay = 202,
        [EnumMember()]IntegrationAverage_PerMonth = 203,
        // Names the trend icon (009 Chart) uses for the same aggregations.
        Default = Normal,
        Average = Average_PerMonth,
        EnergyMonthlyAverage = Average_TotalPerMonth
    }
}
