// Client data classes of the ScadaServices proxy.
// Each mirrors the server's data contract of the same name (Scada.Server.NameSpace), so the
// members travel under the server's names.
namespace SelriVo.Runtime.ScadaServices {
    using System;
    using System.Collections.ObjectModel;
    using System.Runtime.Serialization;

    internal static class ContractNamespaces {
        internal const string NameSpace = "http://schemas.datacontract.org/2004/07/Scada.Server.NameSpace";
    }

    [DataContract(Name = "TrendQueryType", Namespace = ContractNamespaces.NameSpace)]
    public enum TrendQueryType {
        [EnumMember()] Interval = 0,
        [EnumMember()] RecordsNumber = 1,
        // Name the trend icon (009 Chart) uses for a query of the whole interval.
        Complete = Interval
    }

    [DataContract(Name = "DataValue", Namespace = ContractNamespaces.NameSpace)]
    public struct DataValue {
        [DataMember] public object Value { get; set; }
        [DataMember] public short Quality { get; set; }
        [DataMember] public DateTime Timestamp { get; set; }
    }

    [DataContract(Name = "ItemDescriptor", Namespace = ContractNamespaces.NameSpace)]
    public struct ItemDescriptor {
        [DataMember] public string Path { get; set; }
        [DataMember] public int ClientHandle { get; set; }
        [DataMember] public int ServerHandle { get; set; }
        [DataMember] public object Value { get; set; }
        [DataMember] public object OldValue { get; set; }
        [DataMember] public OPCNetTypeCode RequestedDataType { get; set; }
        [DataMember] public string Description { get; set; }
    }

    [DataContract(Name = "UserDescriptor", Namespace = ContractNamespaces.NameSpace)]
    public class UserDescriptor {
        [DataMember] public string Name { get; set; }
        [DataMember] public string Password { get; set; }
        [DataMember] public string UserName { get; set; }
        [DataMember] public UserSecurityCategories Level { get; set; }
        [DataMember] public bool CanChangeCredential { get; set; }
        [DataMember] public DateTime CredentialsStartDate { get; set; }
        [DataMember] public int ExpiredDays { get; set; }
        [DataMember] public bool CanExpired { get; set; }
        [DataMember] public bool Expired { get; set; }
        [DataMember] public bool ForceExpired { get; set; }
        [DataMember] public int ID { get; set; }
        [DataMember] public bool CancelRequest { get; set; }
        [DataMember] public bool ResetPassword { get; set; }
        [DataMember] public int ClientTimeout { get; set; }
        [DataMember] public ObservableCollection<string> Plants { get; set; }
    }

    [DataContract(Name = "LicenseDescriptor", Namespace = ContractNamespaces.NameSpace)]
    public class LicenseDescriptor {
        [DataMember] public string Name { get; set; }
        [DataMember] public bool SMSEnabled { get; set; }
        [DataMember] public int MaxClients { get; set; }
        [DataMember] public int MaxUsers { get; set; }
        [DataMember] public int MaxRecipients { get; set; }
        [DataMember] public DateTime LicenseStartDate { get; set; }
        [DataMember] public DateTime LicenseEndDate { get; set; }
        [DataMember] public int SMSperMonth { get; set; }
    }

    [DataContract(Name = "PlantDescriptor", Namespace = ContractNamespaces.NameSpace)]
    public class PlantDescriptor {
        [DataMember] public string Name { get; set; }
        [DataMember] public string XAPFileName { get; set; }
        [DataMember] public string ApplicationName { get; set; }
        [DataMember] public string Description { get; set; }
        [DataMember] public byte[] Thumbnail { get; set; }
        [DataMember] public int Version { get; set; }
        [DataMember] public double Latitude { get; set; }
        [DataMember] public double Longitude { get; set; }
    }

    [DataContract(Name = "AlarmDescriptor", Namespace = ContractNamespaces.NameSpace)]
    public class AlarmDescriptor {
        [DataMember] public bool State { get; set; }
        [DataMember] public bool Acquired { get; set; }
        [DataMember] public bool Resetable { get; set; }
        [DataMember] public string Tag { get; set; }
        [DataMember] public string Description { get; set; }
        [DataMember] public string Area { get; set; }
        [DataMember(IsRequired = false, EmitDefaultValue = false)] public DateTime Timestamp { get; set; }
        [DataMember(IsRequired = false, EmitDefaultValue = false)] public DateTime AcquiredTimestamp { get; set; }
        [DataMember] public int Duration { get; set; }
        [DataMember] public int ServerHandle { get; set; }
        [DataMember(IsRequired = false, EmitDefaultValue = false)] public DateTime DeviceTimestamp { get; set; }
        [DataMember] public bool Resetting { get; set; }
        [DataMember] public int DurationFilter { get; set; }
        [DataMember(IsRequired = false)] public bool AckTextRequest { get; set; }
        [DataMember(IsRequired = false)] public bool RstTextRequest { get; set; }
    }

    [DataContract(Name = "AlarmConfigDescriptor", Namespace = ContractNamespaces.NameSpace)]
    public class AlarmConfigDescriptor {
        [DataMember] public string Description { get; set; }
        [DataMember] public bool EmailNotify { get; set; }
        [DataMember] public bool SMSNotify { get; set; }
        [DataMember] public bool EnableNotify { get; set; }
        [DataMember] public string RecipientsList { get; set; }
        [DataMember] public int ID { get; set; }
        [DataMember] public string Area { get; set; }
        [DataMember] public UserSecurityCategories Level { get; set; }
    }

    [DataContract(Name = "RecipientDescriptor", Namespace = ContractNamespaces.NameSpace)]
    public class RecipientDescriptor {
        [DataMember] public string Name { get; set; }
        [DataMember] public string Email { get; set; }
        [DataMember] public string TelephoneNumber { get; set; }
        [DataMember] public int ID { get; set; }
    }

    [DataContract(Name = "AlarmLogEntryDescriptor", Namespace = ContractNamespaces.NameSpace)]
    public class AlarmLogEntryDescriptor {
        [DataMember] public int Operation { get; set; }
        [DataMember] public string Tag { get; set; }
        [DataMember] public string User { get; set; }
        [DataMember] public string Description { get; set; }
        [DataMember] public string Area { get; set; }
        [DataMember(IsRequired = false, EmitDefaultValue = false)] public DateTime Timestamp { get; set; }
        [DataMember] public int Duration { get; set; }
        [DataMember(IsRequired = false, EmitDefaultValue = false)] public DateTime DeviceTimestamp { get; set; }
    }

    [DataContract(Name = "EventLogEntryDescriptor", Namespace = ContractNamespaces.NameSpace)]
    public class EventLogEntryDescriptor {
        [DataMember] public int Category { get; set; }
        [DataMember(IsRequired = false, EmitDefaultValue = false)] public DateTime Timestamp { get; set; }
        [DataMember] public string Description { get; set; }
        [DataMember] public string Notes { get; set; }
        [DataMember] public string User { get; set; }
        [DataMember] public string Device { get; set; }
    }

    [DataContract(Name = "OPCNetElementDescriptor", Namespace = ContractNamespaces.NameSpace)]
    public class OPCNetElementDescriptor {
        [DataMember] public string ItemID { get; set; }
        [DataMember] public string Description { get; set; }
        [DataMember] public bool IsDigital { get; set; }
    }

    [DataContract(Name = "TrendDescriptor", Namespace = ContractNamespaces.NameSpace)]
    public class TrendDescriptor {
        [DataMember] public string Name { get; set; }
        [DataMember] public string Description { get; set; }
        [DataMember(IsRequired = false, EmitDefaultValue = false)] public DateTime StartDate { get; set; }
        [DataMember(IsRequired = false, EmitDefaultValue = false)] public DateTime EndDate { get; set; }
        [DataMember] public int Points { get; set; }
        [DataMember] public int Tracks { get; set; }
        [DataMember] public int MaxShowTracks { get; set; }
        [DataMember] public bool Modify { get; set; }
        [DataMember] public int SampleTime { get; set; }
        [DataMember] public int CacheSize { get; set; }
        [DataMember] public int CacheMode { get; set; }
        [DataMember] public TrendAggregationType QueryAggregationDefault { get; set; }
        [DataMember] public TrendQueryType QueryTypeDefault { get; set; }
        [DataMember] public string PermittedAggregation { get; set; }
        [DataMember(IsRequired = false, EmitDefaultValue = false)] public bool HistorianDB { get; set; }
        [DataMember] public ObservableCollection<TrendColumnDescriptor> Columns { get; set; }
    }

    [DataContract(Name = "TrendColumnDescriptor", Namespace = ContractNamespaces.NameSpace)]
    public class TrendColumnDescriptor {
        [DataMember] public string ItemID { get; set; }
        [DataMember] public double ValueFilter { get; set; }
        [DataMember] public string UM { get; set; }
        [DataMember] public string Description { get; set; }
        [DataMember] public bool DigitalMode { get; set; }
        [DataMember] public bool TriggerMode { get; set; }
        [DataMember] public string Format { get; set; }
        [DataMember] public string EnergyUM { get; set; }
        [DataMember] public string EnergyDescription { get; set; }
        [DataMember] public string DBColumnName { get; set; }
        [DataMember] public bool DBIsPowerColumn { get; set; }
        [DataMember] public bool DBIsEnergyColumn { get; set; }
    }

    [DataContract(Name = "QueryTrendDescriptor", Namespace = ContractNamespaces.NameSpace)]
    public class QueryTrendDescriptor {
        [DataMember] public DateTime StartDate { get; set; }
        [DataMember] public DateTime EndDate { get; set; }
        [DataMember] public TrendAggregationType Aggregation { get; set; }
        [DataMember] public TrendQueryType QueryType { get; set; }
    }

    [DataContract(Name = "ChannelStatusDescriptor", Namespace = ContractNamespaces.NameSpace)]
    public class ChannelStatusDescriptor {
        [DataMember] public string ChannelName { get; set; }
        [DataMember] public bool Connected { get; set; }
        [DataMember(IsRequired = false, EmitDefaultValue = false)] public DateTime ConnectionStart { get; set; }
        [DataMember] public long TotalDataSent { get; set; }
        [DataMember] public long TotalDataReceived { get; set; }
        [DataMember] public long TotalRequests { get; set; }
        [DataMember] public long TotalTimeoutResponses { get; set; }
        [DataMember] public long TotalResponses { get; set; }
        [DataMember] public long TotalGoodResponses { get; set; }
        [DataMember] public long TotalBadResponses { get; set; }
        [DataMember] public long Reconnections { get; set; }
        [DataMember] public double AverageTimeResponse { get; set; }
        [DataMember(IsRequired = false, EmitDefaultValue = false)] public DateTime StatisticsStart { get; set; }
        [DataMember] public double MinTimeResponse { get; set; }
        [DataMember] public double MaxTimeResponse { get; set; }
        [DataMember] public long TotalExtraTimeouts { get; set; }
        [DataMember] public long QueueActions { get; set; }
        [DataMember] public long MaxQueueActions { get; set; }
        [DataMember(IsRequired = false, EmitDefaultValue = false)] public DateTime ActualServerTime { get; set; }
        [DataMember(IsRequired = false, EmitDefaultValue = false)] public DateTime LastDisconnection { get; set; }
        [DataMember] public long Disconnections { get; set; }
        [DataMember] public string Info { get; set; }
    }

    [DataContract(Name = "ServerDiagnostic", Namespace = ContractNamespaces.NameSpace)]
    public class ServerDiagnostic {
    }

    [DataContract(Name = "SchedulerEntityData", Namespace = ContractNamespaces.NameSpace)]
    public class SchedulerEntityData {
        [DataMember] public string Description { get; set; }
        [DataMember] public string ItemID { get; set; }
        [DataMember] public uint Color { get; set; }
        [DataMember] public int GroupOrder { get; set; }
        [DataMember] public int GroupIndex { get; set; }
        [DataMember] public int MaxBands { get; set; }
        [DataMember] public int MaxFestivities { get; set; }
        [DataMember] public int MaxHolidays { get; set; }
        [DataMember] public int Type { get; set; }
        [DataMember] public int WriteLevel { get; set; }
    }

    [DataContract(Name = "ClockEntityData", Namespace = ContractNamespaces.NameSpace)]
    public class ClockEntityData {
        [DataMember] public string ItemID { get; set; }
        [DataMember] public int WriteLevel { get; set; }
    }
}
