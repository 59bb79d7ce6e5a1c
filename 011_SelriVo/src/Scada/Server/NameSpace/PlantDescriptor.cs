/*
 * Declares the data contracts that the server exchanges for plants, alarms, alarm and event logs,
 * plant slots, trends, channel statistics, schedulers and clocks. Members marked DataMember travel
 * through DataContractSerializer. Several classes also carry XmlSerializer attributes because they
 * are stored in XML files. PlantsList, LicenseList and PlantSlots each wrap one list and load or
 * save it as XML the same way the configuration classes do. PlantsList and LicenseList also offer
 * lookups by name. ServerTrendState is internal and numbers its instances from a static counter
 * shared by all of them.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Xml.Serialization;
using System.Xml;
using System.IO;

namespace Scada.Server.NameSpace
{
    /// <summary>
    /// Two serializers see different member sets here. DataContractSerializer takes only DataMember
    /// members, while XmlSerializer (through PlantsList) takes every public read/write member not
    /// marked XmlIgnore. So Thumbnail goes over the contract but is not stored in XML. LicenseName
    /// and Maintenance are stored in XML but not sent. ClientReference and Channels are in neither.
    /// </summary>
    [DataContract]
    public class PlantDescriptor
    {
        // descrizione impianto

        [DataMember]
        public string Name { get; set; }
        [DataMember]
        public string XAPFileName { get; set; }
        [DataMember]
        public string ApplicationName { get; set; }
        [DataMember]
        public string Description { get; set; }
        [DataMember]
        [XmlIgnore]
        public byte [] Thumbnail { get; set; }
        public string LicenseName { get; set; }
        [DataMember]
        public int Version { get; set; }
        [DataMember]
        public double Latitude { get; set; }
        [DataMember]
        public double Longitude { get; set; }

        [XmlIgnore]
        public int ClientReference;
        public bool Maintenance;
        [XmlIgnore]
        public List<string> Channels;

        /// <summary>
        /// These defaults apply to new objects and to XML loading, which runs the constructor.
        /// DataContractSerializer creates objects without running constructors, so a received
        /// PlantDescriptor does not get them. Its Channels list, which is never transmitted, is
        /// therefore null.
        /// </summary>
        public PlantDescriptor()
        {
            Name = "";
            Description = "";
            Thumbnail = null;
            ApplicationName = "";
            XAPFileName = "";
            LicenseName = "";
            ClientReference = 0;
            Channels = new List<string>();
            Version = 100;
            Latitude = 41.9102415;
            Longitude = 12.3959153;
        }

        /// <summary>
        /// Appends ApplicationName in parentheses with no space. For example, Name "Line A" and
        /// ApplicationName "lineA" give "Line A(lineA)". A null part becomes an empty string in the
        /// concatenation.
        /// </summary>
        internal string GetName()
        {
            return Name + "(" + ApplicationName + ")";
        }
    }

    [DataContract]
    public class AlarmDescriptor
    {
        [DataMember]
        public bool State { get; set; } // alarm state
        [DataMember]
        public bool Acquired { get; set; }
        [DataMember]
        public bool Resetable { get; set; } // Alarm is resetable (Risettabile)
        [DataMember]
        public string Tag { get; set; }
        [DataMember]
        public string Description { get; set; }
        [DataMember]
        public string Area { get; set; }
        /// <summary>
        /// DateTime.MinValue equals default(DateTime). With EmitDefaultValue false, a timestamp
        /// left at the constructor's MinValue is omitted from the serialized data, and the receiver
        /// reads it back as MinValue anyway.
        /// </summary>
        [DataMember(IsRequired = false, EmitDefaultValue = false)]
        public DateTime Timestamp { get; set; }
        [DataMember(IsRequired = false, EmitDefaultValue=false)]
        public DateTime AcquiredTimestamp { get; set; }
        [DataMember]
        public int Duration { get; set; }
        [DataMember]
        public int ServerHandle { get; set; }
        [DataMember(IsRequired = false, EmitDefaultValue = false)]
        public DateTime DeviceTimestamp { get; set; }
        [DataMember]
        public bool Resetting { get; set; } 
        [DataMember]
        public int DurationFilter { get; set; }
        /// <summary>
        /// IsRequired false accepts a message without this element, so a sender that lacks it still
        /// deserializes, and the value stays false.
        /// </summary>
        [DataMember(IsRequired = false)]
        public bool AckTextRequest { get; set; }
        [DataMember(IsRequired = false)]
        public bool RstTextRequest { get; set; }

        /// <summary>
        /// Resetable, Resetting and DurationFilter are not set here and keep their type defaults,
        /// false and 0.
        /// </summary>
        public AlarmDescriptor()
        {
            State = false;
            Tag = "";
            ServerHandle = 0;
            Description = "";
            Area = "";
            Duration = 0;
            Acquired = false;
            Timestamp = DateTime.MinValue;
            DeviceTimestamp = DateTime.MinValue;
            AcquiredTimestamp = DateTime.MinValue;
            AckTextRequest = false;
            RstTextRequest = false;
        }
    }

    [DataContract]
    public class AlarmConfigDescriptor
    {
        [DataMember]
        public string Description;
        [DataMember]
        public bool EmailNotify;
        [DataMember]
        public bool SMSNotify;
        [DataMember]
        public bool EnableNotify;
        [DataMember]
        public string RecipientsList;
        [DataMember]
        public int ID;
        [DataMember]
        public string Area;
        [DataMember]
        public Security.User.SecurityCategories Level;
        /// <summary>
        /// Description and Area are not initialized and stay null until assigned. Notifications are
        /// enabled by default, with both e-mail and SMS off.
        /// </summary>
        public AlarmConfigDescriptor()
        {
            EmailNotify = false;
            SMSNotify = false;
            EnableNotify = true;
            RecipientsList = "";
            ID = 0;
        }
    }

    [DataContract]
    public class RecipientDescriptor
    {
        [DataMember]
        public string Name;
        [DataMember]
        public string Email;
        [DataMember]
        public string TelephoneNumber;
        [DataMember]
        public int ID;

        /// <summary>
        /// ID is not set here and keeps 0.
        /// </summary>
        public RecipientDescriptor()
        {
            Name = "";
            Email = "";
            TelephoneNumber = "";
        }
    }

    [DataContract]
    public class AlarmLogEntryDescriptor
    {
        [DataMember]
        public int Operation { get; set; } // 0:unacknowledged 1: acknowledged 2: reset-unacknowledged 3: reset-acknowledged 4:block 5: unblock 6: acquisition 7:message disable 8: message enable
        [DataMember]
        public string Tag { get; set; }
        [DataMember]
        public string User { get; set; }
        [DataMember]
        public string Description { get; set; }
        [DataMember]
        public string Area { get; set; }
        [DataMember(IsRequired = false, EmitDefaultValue = false)]
        public DateTime Timestamp { get; set; }
        [DataMember]
        public int Duration { get; set; }
        [DataMember(IsRequired = false, EmitDefaultValue = false)]
        public DateTime DeviceTimestamp { get; set; }
        /// <summary>
        /// Area is not initialized and stays null, while the other strings start empty.
        /// </summary>
        public AlarmLogEntryDescriptor()
        {
            Operation = 0;
            Tag = "";
            Description = "";
            User = "";
            Duration = 0;
            Timestamp = DateTime.MinValue;
            DeviceTimestamp = DateTime.MinValue;
            Duration = 0;
        }
    }

    /// <summary>
    /// Has the same members as AlarmLogEntryDescriptor plus Notes. Because the class name is
    /// different, it is a separate data contract and cannot be exchanged with the first one.
    /// </summary>
    [DataContract]
    public class AlarmLogEntryDescriptor2
    {
        [DataMember]
        public int Operation { get; set; } // 0:unacknowledged 1: acknowledged 2: reset-unacknowledged 3: reset-acknowledged 4:block 5: unblock 6: acquisition
        [DataMember]
        public string Tag { get; set; }
        [DataMember]
        public string User { get; set; }
        [DataMember]
        public string Description { get; set; }
        [DataMember]
        public string Area { get; set; }
        [DataMember(IsRequired = false, EmitDefaultValue = false)]
        public DateTime Timestamp { get; set; }
        [DataMember]
        public int Duration { get; set; }
        [DataMember(IsRequired = false, EmitDefaultValue = false)]
        public DateTime DeviceTimestamp { get; set; }
        [DataMember]
        public string Notes { get; set; }
        public AlarmLogEntryDescriptor2()
        {
            Operation = 0;
            Tag = "";
            Description = "";
            User = "";
            Duration = 0;
            Timestamp = DateTime.MinValue;
            DeviceTimestamp = DateTime.MinValue;
            Duration = 0;
            Notes = "";
        }
    }

    [DataContract]
    public class EventLogEntryDescriptor
    {
        [DataMember]
        public int Category { get; set; } // 0: user login, 1: user logout, 2: command
        [DataMember(IsRequired = false, EmitDefaultValue = false)]
        public DateTime Timestamp { get; set; }
        [DataMember]
        public string Description { get; set; }
        [DataMember]
        public string Notes { get; set; }
        [DataMember]
        public string User { get; set; }
        [DataMember]
        public string Device { get; set; }
        /// <summary>
        /// Category and Device are not set here, so Category is 0 and Device stays null.
        /// </summary>
        public EventLogEntryDescriptor()
        {
            Description = "";
            User = "";
            Notes = "";
            Timestamp = DateTime.MinValue;
        }
    }

    [DataContract]
    public class PlantSlotDescriptor
    {
        [DataMember]
        public string PlantID { get; set; }
        [DataMember]
        public string Name { get; set; }
        [DataMember]
        public string Description { get; set; }
        [DataMember]
        public string LicenseName { get; set; }
        /// <summary>
        /// The XML attributes store the list as a Channels element with one Channel child per
        /// string.
        /// </summary>
        [DataMember]
        [XmlArray("Channels")]
        [XmlArrayItem("Channel", typeof(string))]
        public List<string> Channels { get; set; }
        /// <summary>
        /// The Name and LicenseName defaults stay for any slot whose XML lacks those elements.
        /// </summary>
        public PlantSlotDescriptor()
        {
            PlantID = "";
            Name = "Impianto";
            Channels = new List<string>();
            Description = "";
            LicenseName = "Admin";
        }
    }

    /// <summary>
    /// Field initializers and the constructor run for new objects and for XML loading, but not for
    /// objects received through DataContractSerializer. For a received object, any member missing
    /// from the message keeps its type default, for example MaxShowTracks would be 0 rather than 4.
    /// </summary>
    [DataContract] public class TrendDescriptor
    {
        [DataMember] public string Name = "";
        [DataMember] public string Description;
        [DataMember(IsRequired=false, EmitDefaultValue = false)] public DateTime StartDate;
        /// <summary>
        /// EndDate is never initialized and stays at its default. That equals MinValue, so, like
        /// StartDate, it is omitted from contract output until it is set.
        /// </summary>
        [DataMember(IsRequired=false, EmitDefaultValue = false)] public DateTime EndDate;
        [DataMember] public int Points = 0;
        [DataMember] public int Tracks = 0;
        [DataMember] public int MaxShowTracks = 4;
        [DataMember] public bool Modify = false;
        [DataMember] public int SampleTime = 0;
        [DataMember] public int CacheSize = 0;
        [DataMember] public int CacheMode = 0;

        [DataMember] public TrendAggregationType QueryAggregationDefault = TrendAggregationType.Normal;
        [DataMember] public TrendQueryType QueryTypeDefault = TrendQueryType.Interval;
        [DataMember] public string PermittedAggregation = "";
        /// <summary>
        /// EmitDefaultValue false drops the member only when it is false. Since false is also what
        /// a reader gets when the member is absent, the value always arrives correctly.
        /// </summary>
        [DataMember(IsRequired=false, EmitDefaultValue = false)] public bool HistorianDB = false;

        /// <summary>
        /// Columns is written as a Columns element holding TrendColumnDescriptor children.
        /// </summary>
        [XmlArray("Columns")]
        [XmlArrayItem("TrendColumnDescriptor", typeof(TrendColumnDescriptor))]
        [DataMember] public List<TrendColumnDescriptor> Columns { get; set; }

        public TrendDescriptor()
        {
            StartDate = DateTime.MinValue;
            Columns = new List<TrendColumnDescriptor>();
        }
    }

    /// <summary>
    /// Description, EnergyUM and EnergyDescription have no initializer and stay null unless set.
    /// </summary>
    [DataContract] public class TrendColumnDescriptor
    {
        [DataMember] public string ItemID = "";
        [DataMember] public double ValueFilter = 0;
        [DataMember] public string UM = "";
        [DataMember] public string Description;
        [DataMember] public bool DigitalMode = false;
        [DataMember] public bool TriggerMode = false;
        [DataMember] public string Format = "0.0";
        [DataMember] public string EnergyUM;
        [DataMember] public string EnergyDescription;
        [DataMember] public string DBColumnName = "";
        [DataMember] public bool DBIsPowerColumn = false;
        [DataMember] public bool DBIsEnergyColumn = false;
    }

    [DataContract]
    public class QueryTrendDescriptor
    {
        /// <summary>
        /// The defaults span the whole DateTime range. Unlike the trend dates, these members have
        /// no EmitDefaultValue false, so MinValue and MaxValue are always sent.
        /// </summary>
        [DataMember] public DateTime StartDate = DateTime.MinValue;
        [DataMember] public DateTime EndDate = DateTime.MaxValue;
        [DataMember] public TrendAggregationType Aggregation = TrendAggregationType.Normal;
        [DataMember] public TrendQueryType QueryType = TrendQueryType.Interval;
    }

    [DataContract]
    public class OPCNetElementDescriptor
    {
        [DataMember] public string ItemID;
        [DataMember] public string Description;
        [DataMember] public bool IsDigital;
    }

    /// <summary>
    /// Has no constructor, so a new instance starts with every counter and time at 0, every
    /// DateTime at MinValue and Info at null. The DateTime members are omitted from serialized data
    /// while they remain at MinValue.
    /// </summary>
    [DataContract]
    public class ChannelStatusDescriptor
    {
        [DataMember] public string ChannelName { get; set; }
        [DataMember] public bool Connected { get; set; }
        [DataMember(IsRequired = false, EmitDefaultValue = false)] public DateTime ConnectionStart { get; set; }
        [DataMember] public Int64 TotalDataSent { get; set; }
        [DataMember] public Int64 TotalDataReceived { get; set; }
        [DataMember] public Int64 TotalRequests { get; set; }
        [DataMember] public Int64 TotalTimeoutResponses { get; set; }
        [DataMember] public Int64 TotalResponses { get; set; }
        [DataMember] public Int64 TotalGoodResponses { get; set; }
        [DataMember] public Int64 TotalBadResponses { get; set; }
        [DataMember] public Int64 Reconnections { get; set; }
        [DataMember] public double AverageTimeResponse { get; set; }
        [DataMember(IsRequired = false, EmitDefaultValue = false)] public DateTime StatisticsStart { get; set; }
        [DataMember] public double MinTimeResponse { get; set; }
        [DataMember] public double MaxTimeResponse { get; set; }
        [DataMember] public Int64 TotalExtraTimeouts { get; set; }
        [DataMember] public Int64 QueueActions { get; set; }
        [DataMember] public Int64 MaxQueueActions { get; set; }

        [DataMember(IsRequired = false, EmitDefaultValue = false)] public DateTime ActualServerTime { get; set; }
        [DataMember(IsRequired = false, EmitDefaultValue = false)] public DateTime LastDisconnection { get; set; }
        [DataMember] public Int64 Disconnections { get; set; }
        [DataMember] public string Info{ get; set; }
    }

    [DataContract]
    public class ServerDiagnostic
    {
     
    }

    [DataContract]
    public class SchedulerEntityData
    {
        [DataMember]
        public string Description { get; set; }
        [DataMember]
        public string ItemID { get; set; }
        [DataMember]
        public UInt32 Color { get; set; }
        [DataMember]
        public int GroupOrder { get; set; } // ordine del gruppo
        [DataMember]
        public int GroupIndex { get; set; } // gruppo di appartenenza
        [DataMember]
        public int MaxBands { get; set; }
        [DataMember]
        public int MaxFestivities { get; set; }
        [DataMember]
        public int MaxHolidays { get; set; }
        [DataMember]
        public int Type { get; set; }
        [DataMember]
        public int WriteLevel { get; set; }

        /// <summary>
        /// These defaults apply to new objects. Description and ItemID stay null and Type stays 0.
        /// </summary>
        public SchedulerEntityData() {
            GroupIndex = 0;
            GroupOrder = 0;
            WriteLevel = 50;
            MaxBands = 8;
            MaxFestivities = 24;
            MaxHolidays = 5;
            Color = 0xFF1D78AC;
        
        }

    }

    [DataContract]
    public class ClockEntityData
    {
        [DataMember]
        public string ItemID { get; set; }
        [DataMember]
        public int WriteLevel {get;set;}

        /// <summary>
        /// ItemID is not set here and stays null.
        /// </summary>
        public ClockEntityData()
        {
            WriteLevel = 50;
        }
    }

    /// <summary>
    /// Has no DataContract and is used only through XmlSerializer, which stores the list as a
    /// Plants element with Plant children.
    /// </summary>
    public class PlantsList
    {
        [XmlArray("Plants")]
        [XmlArrayItem("Plant", typeof(PlantDescriptor))]
        public List<PlantDescriptor> Plants { get; set; }

        public PlantsList()
        {
            Plants = new List<PlantDescriptor>();
        }

        /// <summary>
        /// Compares ApplicationName, not Name, with ordinal, case-sensitive equality and returns
        /// the first match, or null when none matches. A plant built with the constructor has
        /// ApplicationName "", so an empty plantname matches it.
        /// </summary>
        public PlantDescriptor GetPlant(string plantname)
        {
            foreach (PlantDescriptor plant in Plants)
            {
                if (plant.ApplicationName == plantname)
                {
                    return plant;
                }
            }
            return null;
        }

        public static PlantsList Load(string filename)
        {
            FileStream stream = null;
            try
            {
                // Unlike the other Load methods, this one opens the file for ReadWrite. It
                // therefore needs write permission and fails on a read-only file.
                stream = new FileStream(filename, FileMode.Open, FileAccess.ReadWrite);
                XmlSerializer ser = new XmlSerializer(typeof(PlantsList));
                XmlReader reader = XmlReader.Create(stream, new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null });
                return ser.Deserialize(reader) as PlantsList;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (stream != null)
                {
                    stream.Close();
                }
            }
        }
        public static void Save(string filename, PlantsList plants)
        {
            FileStream stream = null;
            try
            {
                stream = new FileStream(filename, FileMode.Create, FileAccess.Write);
                XmlSerializer ser = new XmlSerializer(plants.GetType());
                ser.Serialize(stream, plants);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (stream != null)
                {
                    stream.Close();
                }
            }
        }
    }

    public class LicenseList
    {
        [XmlArray("Licenses")]
        [XmlArrayItem("License", typeof(LicenseDescriptor))]
        public List<LicenseDescriptor> Licenses { get; set; }

        public LicenseList()
        {
            Licenses = new List<LicenseDescriptor>();
        }

        /// <summary>
        /// Never returns null. It compares names without regard to case by upper-casing both sides,
        /// then falls back to a license named BASICS in any case, then to a new LicenseDescriptor.
        /// For example, with licenses Admin and Basics, "admin" returns Admin, "X" returns Basics,
        /// and an empty list returns a new object. licensename and every stored Name must be
        /// non-null whenever the list has entries, because ToUpper is called on both.
        /// </summary>
        public LicenseDescriptor GetLicense(string licensename)
        {
            foreach (LicenseDescriptor license in Licenses)
            {
                if (license.Name.ToUpper() == licensename.ToUpper())
                {
                    return license;
                }
            }
            foreach (LicenseDescriptor license in Licenses)
            {
                if (license.Name.ToUpper() == "BASICS")
                {
                    return license;
                }
            }
            return new LicenseDescriptor();
        }

        /// <summary>
        /// Same read-only, DTD-prohibiting load as the other containers. Exceptions pass to the
        /// caller.
        /// </summary>
        public static LicenseList Load(string filename)
        {
            FileStream stream = null;
            try
            {
                stream = new FileStream(filename, FileMode.Open, FileAccess.Read);
                XmlSerializer ser = new XmlSerializer(typeof(LicenseList));
                XmlReader reader = XmlReader.Create(stream, new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null });
                return ser.Deserialize(reader) as LicenseList;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (stream != null)
                {
                    stream.Close();
                }
            }
        }
        public static void Save(string filename, LicenseList licenses)
        {
            FileStream stream = null;
            try
            {
                stream = new FileStream(filename, FileMode.Create, FileAccess.Write);
                XmlSerializer ser = new XmlSerializer(licenses.GetType());
                ser.Serialize(stream, licenses);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (stream != null)
                {
                    stream.Close();
                }
            }
        }
    }

    /// <summary>
    /// Stores its list as a Slots element with PlantSlot children. Load and Save behave like the
    /// other containers: read-only open, Create on save, exceptions passed on.
    /// </summary>
    public class PlantSlots
    {
        [XmlArray("Slots")]
        [XmlArrayItem("PlantSlot", typeof(PlantSlotDescriptor))]
        public List<PlantSlotDescriptor> Slots { get; set; }

        public PlantSlots()
        {
            Slots = new List<PlantSlotDescriptor>();
        }

        public static PlantSlots Load(string filename)
        {
            FileStream stream = null;
            try
            {
                stream = new FileStream(filename, FileMode.Open, FileAccess.Read);
                XmlSerializer ser = new XmlSerializer(typeof(PlantSlots));
                XmlReader reader = XmlReader.Create(stream, new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null });
                return ser.Deserialize(reader) as PlantSlots;
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (stream != null)
                {
                    stream.Close();
                }
            }
        }
        public static void Save(string filename, PlantSlots slots)
        {
            FileStream stream = null;
            try
            {
                stream = new FileStream(filename, FileMode.Create, FileAccess.Write);
                XmlSerializer ser = new XmlSerializer(slots.GetType());
                ser.Serialize(stream, slots);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                if (stream != null)
                {
                    stream.Close();
                }
            }
        }
    }

    /// <summary>
    /// Each constructor call increments the static counter and copies it into ID, so IDs start at 1
    /// and rise by one per instance for as long as the counter lives. Nothing resets it.
    /// </summary>
    class ServerTrendState
    {
        public static int UniqueID = 0;
        public int ID;
        public DateTime QueryStart = DateTime.MinValue;
        public  QueryTrendDescriptor Query;
        public DateTime StartDate;
        public DateTime EndDate;
        /// <summary>
        /// Date0 and Date1 start at MinValue. StartDate, EndDate and Points get no initializer and
        /// keep their type defaults until assigned.
        /// </summary>
        public DateTime Date0 = DateTime.MinValue;
        public DateTime Date1 = DateTime.MinValue;
        public int Points;
        public SelriVo.DataLogger.Trend Trend;
        public ServerTrendState()
        {
            UniqueID++;
            ID = UniqueID;
        }

    }

}
