// -------------------------------------------------------------------------
// SelriVo Server contracts - enumerations, data structures and service contracts
// (server part of SelriVo/Runtime/SelriVo_LIB_and_enums.cs)
// -------------------------------------------------------------------------

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Runtime.Serialization;
using System.ServiceModel;
using System.ServiceModel.Web;



// =============================================================================
// 4. Scada.Server.NameSpace            —  namespace-level smaller enums & structs
// =============================================================================

namespace Scada.Server.NameSpace
{
    /// <summary>Result of a server-side AddUser request.</summary>
    public enum AddUserResult
    {
        Success     = 0,
        Duplicated  = 1,
        BadUserName = 2,
        Failed      = 3
    }


    /// <summary>OPC‑style quality flags carried by DataValue.</summary>
    public enum QualityCode : short
    {
        Good                  = 192,
        Bad                   = 0,
        Uncertain             = 64,
        WaitingForInitialData = 32,
        EGUExceeded           = 84,
        DeviceFailure         = 12,
        COMFailure            = 24,
        ConfigError           = 4,
        OutOfService          = 28,
        SensorCal             = 80,
        SensorFailure         = 16,
        QualityMask           = 192,
        NotConnected          = 8
    }


    /// <summary>Aggregation modes available on trend queries / data loggers.</summary>
    public enum TrendAggregationType
    {
        Normal                       = 0,
        Average_PerHour              = 1,
        Average_PerDay               = 2,
        Average_PerMonth             = 3,
        Average_TotalPerHour         = 4,
        Average_TotalPerDay          = 5,
        Average_TotalPerMonth        = 6,
        Average_PerWeek              = 7,
        Integration_PerHour          = 101,
        Integration_PerDay           = 102,
        Integration_PerMonth         = 103,
        IntegrationAverage_PerHour   = 201,
        IntegrationAverage_PerDay    = 202,
        IntegrationAverage_PerMonth  = 203,
        None                         = Normal
    }


    /// <summary>Query flavours for reads of trend data.</summary>
    public enum TrendQueryType
    {
        Interval   = 0,
        RecordsNumber = 1,
        None = Interval
    }


    /// <summary>Serializable (value, quality, timestamp) triple.</summary>
    [DataContract]
    public struct DataValue
    {
        [DataMember] public object   Value;
        [DataMember] public short    Quality;
        [DataMember] public DateTime Timestamp;
    }


    /// <summary>Attribute bundle of a data item (attribute IDs and their values).</summary>
    [DataContract]
    [KnownType(typeof(string[]))]
    [KnownType(typeof(double[]))]
    public struct ItemAttributes
    {
        [DataMember] public int[]    IDs;
        [DataMember] public object[] Values;
    }


    /// <summary>Descriptor of a data item exchanged with the service.</summary>
    [DataContract]
    public struct ItemDescriptor
    {
        [DataMember] public string   Path;
        [DataMember] public int      ClientHandle;
        [DataMember] public int      ServerHandle;
        [DataMember] public object   Value;
        [DataMember] public object   OldValue;
        [DataMember] public SelriVo.IO.OPCNet.OPCNetTypeCode RequestedDataType;
        [DataMember] public string   Description;
    }
}


// =============================================================================
// 5. Scada.Server  —  ServiceResult and service contracts
// =============================================================================

namespace Scada.Server
{
    /// <summary>Result codes exchanged by the Scada WCF service.</summary>
    [DataContract]
    public enum ServiceResult
    {
        // SUCCESS
        [EnumMember] Success       = 0x0,

        // ERROR CODES
        [EnumMember] Failed          = unchecked((int)0x80000000),
        [EnumMember] UnhautorizedUser= unchecked((int)0x80000001),
        [EnumMember] UnknownUser     = unchecked((int)0x80000002),
        [EnumMember] LicenseLimit    = unchecked((int)0x80000004),
        [EnumMember] BadFormat       = unchecked((int)0x80000008),
        [EnumMember] Duplicated      = unchecked((int)0x80000010),
        [EnumMember] UserDelete      = unchecked((int)0x80000020),
        [EnumMember] UserNotExists   = unchecked((int)0x80000040),
        [EnumMember] UserRemind      = unchecked((int)0x80000080),
        [EnumMember] UserUpdate      = unchecked((int)0x80000100)
    }


    /// <summary>
    /// Service-contract for the clientaccesspolicy endpoint
    /// used by Silverlight browser clients (/clientaccesspolicy.xml).
    /// </summary>
    [ServiceContract]
    public interface IClientAccessPolicy
    {
        [OperationContract]
        [WebGet(UriTemplate = "/clientaccesspolicy.xml")]
        Stream GetClientAccessPolicy();
    }


    /// <summary>
    /// Declaration of the Silverlight SCADA WCF service contract.
    /// </summary>
    [ServiceContract(Namespace = "Silverlight", CallbackContract = typeof(IScadaServicesCallbacks))]
    public interface IScadaServices
    {
        [OperationContract]
        ServiceResult CreateSession(string sessionName, string clientDescription, int requestedSessionTimeout);

        [OperationContract]
        ServiceResult RefreshSession();

        [OperationContract]
        ServiceResult RefreshSessionWithStates(out bool maintenance);

        [OperationContract]
        ServiceResult Login(string username, string password,
                            Security.User.SecurityCategories requestedlevel,
                            out NameSpace.UserDescriptor user,
                            out NameSpace.LicenseDescriptor license);

        [OperationContract]
        ServiceResult ChangeCredential(string username, string password,
                                        string newusername, string newpassword);

        [OperationContract]
        ServiceResult Logout();

        [OperationContract]
        ServiceResult BrowsePlants(out List<NameSpace.PlantDescriptor> plantsList);

        [OperationContract]
        ServiceResult OpenPlant(string plantName, bool downloadXAP,
                                out Configurations.PlantConfiguration plantconfiguration,
                                out byte[] XAPFile);

        [OperationContract]
        ServiceResult ClosePlant();

        [OperationContract]
        ServiceResult GetAlarms(out List<NameSpace.AlarmDescriptor> alarms);

        [OperationContract]
        ServiceResult SetMaintenance(int seconds);

        [OperationContract]
        ServiceResult LoadUsersConfiguration(out List<NameSpace.UserDescriptor> users, string plantname);

        [OperationContract]
        ServiceResult SaveUsersConfiguration(List<NameSpace.UserDescriptor> users,
                                              out NameSpace.AddUserResult[] results);

        [OperationContract]
        ServiceResult LoadAlarmsConfiguration(out List<NameSpace.AlarmConfigDescriptor> alarms,
                                               out List<NameSpace.RecipientDescriptor> recipients);

        [OperationContract]
        ServiceResult SaveAlarmsConfiguration(List<NameSpace.AlarmConfigDescriptor> alarms,
                                               List<NameSpace.RecipientDescriptor> recipients);

        [OperationContract]
        ServiceResult GetAlarmsLog(out List<NameSpace.AlarmLogEntryDescriptor> alarms);

        [OperationContract]
        ServiceResult GetAlarmLog(string alarmsource,
                                   out List<NameSpace.AlarmLogEntryDescriptor> alarms);

        [OperationContract]
        ServiceResult GetEventsLog(bool allevents,
                                    out List<NameSpace.EventLogEntryDescriptor> events);

        [OperationContract]
        ServiceResult AcquireAlarms(List<NameSpace.AlarmDescriptor> alarms);

        [OperationContract]
        ServiceResult ResetAlarms(List<NameSpace.AlarmDescriptor> alarms, out bool[] results);

        [OperationContract]
        ServiceResult CreateGroup(string serverName,
                                   int clientHandle,
                                   int updateRate,
                                   bool active,
                                   NameSpace.ItemDescriptor[] items,
                                   out bool[] results,
                                   out int groupServerHandle,
                                   out int[] itemsServerHandles,
                                   out NameSpace.ItemAttributes[] itemsAttributes);

        [OperationContract]
        ServiceResult Write(string serverName,
                            int groupServerHandle,
                            NameSpace.ItemDescriptor[] items,
                            out SelriVo.IO.OPCNet.OPCNetWriteResult[] results);

        [OperationContract(IsOneWay = true)]
        void RefreshGroup(string serverName, int groupHandle, bool device);

        [OperationContract]
        ServiceResult RemoveGroup(string serverName, int groupHandle);

        [OperationContract]
        ServiceResult RemoveGroups(string[] serverNames, int[] groupHandles, out bool[] results);

        [OperationContract]
        ServiceResult SetGroups(string[] serverNames,
                                 int[] groupHandles,
                                 bool[] activestates,
                                 int[] updaterates,
                                 out bool[] results);

        [OperationContract]
        ServiceResult ExecuteCommand(string command, out string output);

        [OperationContract]
        ServiceResult CloseSession();

        // DataLogger / Trending
        [OperationContract]
        ServiceResult BrowseDataLogger(int clientRequestID,
                                        out List<NameSpace.OPCNetElementDescriptor> items,
                                        out List<NameSpace.TrendDescriptor> trends,
                                        out int oclientRequestID);

        [OperationContract]
        ServiceResult QueryTrend(int clientRequestID,
                                  string Name,
                                  NameSpace.QueryTrendDescriptor query,
                                  out int records,
                                  out int serverID,
                                  out int oclientRequestID);

        [OperationContract]
        ServiceResult ModifyTrend(string trendName,
                                   int sampletime,
                                   string description,
                                   int cachesize,
                                   int CacheMode,
                                   bool deletetrend,
                                   bool[] changed,
                                   string[] ItemIDs,
                                   double[] ValueFilters,
                                   bool[] isDigital,
                                   bool[] isTrigger);

        [OperationContract]
        ServiceResult DownloadTrend(int clientRequestID,
                                     int serverID,
                                     out bool EndData,
                                     out byte[] data,
                                     out int oclientRequestID);

        [OperationContract]
        ServiceResult DeleteTrend(string Name);

        [OperationContract]
        ServiceResult QueryDB(string trendname, string command, string param1, string param2, string param3, out string jsonObject);

        // Runtime diagnostics
        [OperationContract]
        ServiceResult GetChannelsStatus(out List<NameSpace.ChannelStatusDescriptor> channels);

        [OperationContract]
        ServiceResult ResetChannelStatistics(string channelname);

        [OperationContract]
        ServiceResult GetDiagnotics(out NameSpace.ServerDiagnostic serverdiagnostic,
                                     out List<NameSpace.ChannelStatusDescriptor> channels);

        [OperationContract]
        ServiceResult GetServerClock(out DateTime serverdatetime);

        // User administration and the user file store, implemented by ScadaServices.
        [OperationContract]
        ServiceResult CreateUser(NameSpace.UserDescriptor2 user);

        [OperationContract]
        ServiceResult UpdateUser(NameSpace.UserDescriptor2 user);

        [OperationContract]
        ServiceResult DeleteUser(string username);

        [OperationContract]
        ServiceResult ResetUserPassword(string username, string tempPassword);

        [OperationContract]
        ServiceResult FileSystemBrowse(string token, FileSystem.FileSystemFilter filter, out List<FileSystem.FileDescriptor> files);

        [OperationContract]
        ServiceResult FileSystemDelete(string token, string filename);

        [OperationContract]
        ServiceResult FileSystemCreateOrSave(string token, FileSystem.FileDescriptor newfile);

        [OperationContract]
        ServiceResult GetSchedulersAndTimeData(out List<string> schedulergroupnames,
                                                out List<NameSpace.SchedulerEntityData> schedulers,
                                                out List<NameSpace.ClockEntityData> clocks);
    }


    /// <summary>Client callback contract notifying data changes of a group.</summary>
    [ServiceContract]
    public interface IScadaServicesCallbacks
    {
        [OperationContract(IsOneWay = true, AsyncPattern = true)]
        IAsyncResult BeginDataChanged(int groupHandle,
                                      int[] clientHandles,
                                      NameSpace.DataValue[] values,
                                      AsyncCallback callback,
                                      object state);

        void EndDataChanged(IAsyncResult result);
    }
}


// =============================================================================
// 6. SelriVo.DataLogger  — CacheMode, TimeStoreMode
// =============================================================================

namespace SelriVo.DataLogger
{
    /// <summary>Trend caching strategies.</summary>
    public enum CacheMode : short
    {
        Normal   = 0,
        Average  = 1,
        AverageN = 2
    }


    /// <summary>Timestamp-persistence precision.</summary>
    public enum TimeStoreMode : short
    {
        Normal          = 0,
        ApproxToMinute  = 1,
        ApproxToHour    = 2
    }
}


// =============================================================================
// 7. SelriVo.Framework  — ChannelResult, Protocols
// =============================================================================

namespace SelriVo.Framework
{
    /// <summary>Result of a channel transaction.</summary>
    public enum ChannelResult
    {
        SUCCESS          = 0,
        ERROR_TIMEOUT    = 1,
        ERROR_CRC        = 2,
        ERROR_PROTOCOL   = 3,
        ERROR_CHANNEL    = 4
    }


    /// <summary>Supported Modbus flavours.</summary>
    public enum Protocols
    {
        MODBUS_RTU  = 0,
        MODBUS_TCP  = 1,
        MODBUS_EZ80 = 2,
        EASYLOGIC   = 3
    }
}
