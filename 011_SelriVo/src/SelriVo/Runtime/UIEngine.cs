using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.IO.IsolatedStorage;
using System.Net;
using System.Reflection;
using System.ServiceModel;
using SelriVo.Runtime.Controls;
using SelriVo.Runtime.ScadaServices;
using SelriVo.IO.OPCNet;
using System.Windows.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Browser;
using Scada.Server.Configurations;
using System.Windows.Resources;
using System.Windows.Data;

namespace SelriVo.Runtime
{
    
    /// <summary>
    /// Only one engine is expected per application: the constructor publishes itself through
    /// RuntimeHelper.UIEngine, and Close, OpenPlant, EndOpenPlant, the timer and the configuration
    /// loader reach state through that static reference rather than through this.
    /// </summary>
    public class UIEngine
    {
        /// <summary>
        /// Starts as an empty descriptor and is replaced by the license the server returns with a
        /// successful login in EndLogin.
        /// </summary>
        internal LicenseDescriptor CurrentLicense;
        /// <summary>
        /// Static, so IDs stay unique across instances. GetUniqueIDRequest post-increments it under
        /// a lock, which makes the first ID handed out 0.
        /// </summary>
        static int m_UniqueIDRequest;
        /// <summary>
        /// Maps a client request ID to the exact handler attached to the proxy for that browse
        /// request, so EndBrowseDataLogger can detach it. Dictionary.Add throws on a repeated key,
        /// so an ID must not be reused while its request is still pending.
        /// </summary>
        Dictionary<int, EventHandler<BrowseDataLoggerCompletedEventArgs>> m_browsetrenddelegates = new Dictionary<int, EventHandler<BrowseDataLoggerCompletedEventArgs>>();
        /// <summary>
        /// Same bookkeeping as the browse table, for pending trend queries keyed by client request
        /// ID.
        /// </summary>
        Dictionary<int, EventHandler<QueryTrendCompletedEventArgs>> m_querytrenddelegates = new Dictionary<int, EventHandler<QueryTrendCompletedEventArgs>>();
        /// <summary>
        /// Same bookkeeping for pending trend downloads, keyed by the client request ID passed to
        /// BeginDownloadTrend.
        /// </summary>
        Dictionary<int, EventHandler<ScadaServices.DownloadTrendCompletedEventArgs>> m_downloadtrenddelegates = new Dictionary<int, EventHandler<ScadaServices.DownloadTrendCompletedEventArgs>>();
        
        #region Events

        /// <summary>
        /// Every event below pairs its own delegate type with a nested EventArgs class. The engine
        /// checks each event for null before raising it, so a result that arrives while nobody is
        /// subscribed is silently dropped.
        /// </summary>
        public delegate void ClientConfigurationLoadedDelegate(object sender, ClientConfigurationLoadedEventArgs e);
        public event ClientConfigurationLoadedDelegate ClientConfigurationLoaded;
        /// <summary>
        /// Success is false when the configuration download failed, could not be parsed, or the
        /// request could not even be started.
        /// </summary>
        public class ClientConfigurationLoadedEventArgs : EventArgs
        {
            public readonly bool Success;

            public ClientConfigurationLoadedEventArgs(bool success)
            {
                Success = success;
            }
        }
        /// <summary>
        /// Raised with false when the session request fails or cannot start, and also from
        /// BeginLoadClientConfiguration when building the request throws; raised with true only
        /// from EndConnectingToService.
        /// </summary>
        public delegate void ServiceConnectedDelegate(object sender, ServiceConnectedEventArgs e);
        public event ServiceConnectedDelegate ServiceConnected;
        public class ServiceConnectedEventArgs : EventArgs
        {
            public readonly bool Connected;

            public ServiceConnectedEventArgs(bool connected)
            {
                Connected = connected;
            }
        }
        public delegate void ServiceDisconnectedDelegate(object sender, ServiceDisconnectedEventArgs e);
        public event ServiceDisconnectedDelegate ServiceDisconnected;
        /// <summary>
        /// Carries no data. It is raised when a close-plant, login, browse, open-plant or logout
        /// reply comes back with a transport error.
        /// </summary>
        public class ServiceDisconnectedEventArgs : EventArgs
        {
        }
        public delegate void UserLoggedDelegate(object sender, UserLoggedEventArgs e);
        public event UserLoggedDelegate UserLogged;
        /// <summary>
        /// Logged and LicenseLimit are never both true: LicenseLimit is set only when the server
        /// refused the login with ServiceResult.LicenseLimit.
        /// </summary>
        public class UserLoggedEventArgs : EventArgs
        {
            public readonly bool Logged;
            public readonly bool LicenseLimit;
            /// <summary>
            /// Raised from EndLogin ahead of LoginCompleted, so subscribers to both see UserLogged
            /// first.
            /// </summary>
            public UserLoggedEventArgs(bool logged, bool licenselimit)
            {
                Logged = logged;
                LicenseLimit = licenselimit;
            }

        }
        public delegate void UserUloggedDelegate(object sender, UserUnloggedEventArgs e);
        public event UserUloggedDelegate UserUnlogged;
        /// <summary>
        /// Success is true only when the server confirmed the logout; CurrentUser is cleared in
        /// that case alone.
        /// </summary>
        public class UserUnloggedEventArgs : EventArgs
        {
            public bool Success;
            public UserUnloggedEventArgs(bool success)
            {
                Success = success;
            }
        }
        public delegate void BrowsePlantCompletedDelegate(object sender, BrowsePlantCompletedEventArgs e);
        public event BrowsePlantCompletedDelegate BrowsePlantCompleted;
        /// <summary>
        /// Success reports whether the server listed plants; after success the list is readable
        /// through BrowsedPlants.
        /// </summary>
        public class BrowsePlantCompletedEventArgs : EventArgs
        {
            public readonly bool Success;
            public BrowsePlantCompletedEventArgs(bool success)
            {
                Success = success;
            }
        }
        public delegate void OpenPlantCompletedDelegate(object sender, OpenPlantCompletedEventArgs e);
        public event OpenPlantCompletedDelegate OpenPlantCompleted;
        /// <summary>
        /// LicenseLimits is true not only for a license refusal but also when the plant assembly or
        /// its types fail to load in EndOpenPlant, so true does not by itself prove a license
        /// problem.
        /// </summary>
        public class OpenPlantCompletedEventArgs : EventArgs
        {
            public readonly bool Success;
            public readonly bool LicenseLimits;
            public readonly string PlantName;
            public OpenPlantCompletedEventArgs(bool success, bool licenselimits, string plantname)
            {
                PlantName = plantname;
                Success = success;
                LicenseLimits = licenselimits;
            }
        }
        public delegate void OpenSynopticCompletedDelegate(object sender, OpenSynopticCompletedEventArgs e);
        public event OpenSynopticCompletedDelegate OpenSynopticCompleted;
        public class OpenSynopticCompletedEventArgs : EventArgs
        {
            public readonly bool Success;
            public readonly Synoptic Synoptic;
            public readonly string PlantName;
            /// <summary>
            /// The synoptic is null with Success false when the name is not found or when a group
            /// completes without a synoptic in its Tag.
            /// </summary>
            public OpenSynopticCompletedEventArgs(Synoptic synoptic, bool success)
            {
                this.Synoptic = synoptic;
                Success = success;
            }
        }
        public delegate void CloseSynopticCompletedDelegate(object sender, CloseSynopticCompletedEventArgs e);
        public event CloseSynopticCompletedDelegate CloseSynopticCompleted;
        /// <summary>
        /// Raised from Group_RemoveGroupCompleted once the synoptic's server group has been removed
        /// and its Open flag cleared.
        /// </summary>
        public class CloseSynopticCompletedEventArgs : EventArgs
        {
            public readonly Synoptic Synoptic;
            public readonly string PlantName;
            public CloseSynopticCompletedEventArgs(Synoptic synoptic)
            {
                this.Synoptic = synoptic;
            }
        }
        public delegate void ClosedPlantDelegate(object sender, ClosedPlantEventArgs e);
        public event ClosedPlantDelegate ClosedPlant;
        /// <summary>
        /// Success mirrors the server result, but the current plant and the group table are cleared
        /// in both cases.
        /// </summary>
        public class ClosedPlantEventArgs : EventArgs
        {
            public readonly bool Success;
            public ClosedPlantEventArgs(bool success)
            {
                Success = success;
            }
        }
        public delegate void AcquireAlarmsCompletedDelegate(object sender, AcquireAlarmsCompletedEventArgs e);
        public event AcquireAlarmsCompletedDelegate AcquireAlarmsCompleted;
        /// <summary>
        /// Success is true only when the call returned without error and the server answered
        /// Success.
        /// </summary>
        public class AcquireAlarmsCompletedEventArgs : EventArgs
        {
            public readonly bool Success;
            public AcquireAlarmsCompletedEventArgs(bool success)
            {
                Success = success;
            }
        }
        public delegate void ResetAlarmsCompletedDelegate(object sender, ResetAlarmsCompletedEventArgs e);
        public event ResetAlarmsCompletedDelegate ResetAlarmsCompleted;
        public class ResetAlarmsCompletedEventArgs : EventArgs
        {
            /// <summary>
            /// One flag per alarm, copied in the order the server returned them; the array is null
            /// when the call failed.
            /// </summary>
            public readonly bool[] Results;
            public ResetAlarmsCompletedEventArgs(bool[] results)
            {
                Results = results;
            }
        }
        public delegate void ClosedDelegate(object sender, ClosedEventArgs e);
        public event ClosedDelegate Closed;
        public class ClosedEventArgs : EventArgs
        {
            public readonly bool Success;
            public ClosedEventArgs(bool success)
            {
                Success = success;
            }
        }
        /// <summary>
        /// Raised from the timer on every fifth tick, about every five seconds, whether or not a
        /// session is open.
        /// </summary>
        public delegate void TimerTickDelegate(object sender, EventArgs e);
        public event TimerTickDelegate TimerTick;
        public delegate void AlarmsReadCompletedDelegate(object sender, AlarmsReadCompletedEventArgs e);
        public event AlarmsReadCompletedDelegate AlarmsReadCompleted;
        public class AlarmsReadCompletedEventArgs : EventArgs
        {
            /// <summary>
            /// A fresh list copied from the proxy's collection; null whenever Result is false.
            /// </summary>
            public List<AlarmDescriptor> Alarms;
            public bool Result;
            public AlarmsReadCompletedEventArgs(List<AlarmDescriptor> alarms, bool result)
            {
                Alarms = alarms;
                Result = result;
            }
        }
        public delegate void LoadUsersCompletedDelegate(object sender, LoadUsersCompletedEventArgs e);
        public event LoadUsersCompletedDelegate LoadUsersCompleted;
        public class LoadUsersCompletedEventArgs : EventArgs
        {
            /// <summary>
            /// Copied from the proxy reply; null when the call failed or the server did not answer
            /// Success.
            /// </summary>
            public List<UserDescriptor> Users;
            public bool Result;
            public LoadUsersCompletedEventArgs(List<UserDescriptor> users, bool result)
            {
                Users = users;
                Result = result;
            }
        }
        public delegate void SaveUsersCompletedCompletedDelegate(object sender, SaveUsersCompletedEventArgs e);
        public event SaveUsersCompletedCompletedDelegate SaveUsersCompleted;
        public class SaveUsersCompletedEventArgs : EventArgs
        {
            public bool Result;
            /// <summary>
            /// Null only when the call ended with a transport error or an unexpected result; on
            /// ServiceResult.Failed the server's per-user results are still passed on with Result
            /// false.
            /// </summary>
            public List<AddUserResult> Results;
            public SaveUsersCompletedEventArgs(bool result, List<AddUserResult> results)
            {
                Result = result;
                Results = results;
            }
        }
        public delegate void LoadAlarmsConfigurationCompletedDelegate(object sender, LoadAlarmsConfigurationCompletedEventArgs e);
        public event LoadAlarmsConfigurationCompletedDelegate LoadAlarmsConfigurationCompleted;
        public class LoadAlarmsConfigurationCompletedEventArgs : EventArgs
        {
            /// <summary>
            /// Both lists are copies of the server reply and are null together when Result is
            /// false.
            /// </summary>
            public List<AlarmConfigDescriptor> Alarms;
            public List<RecipientDescriptor> Recipients;
            public bool Result;
            public LoadAlarmsConfigurationCompletedEventArgs(List<AlarmConfigDescriptor> alarms, List<RecipientDescriptor> recipients, bool result)
            {
                Alarms = alarms;
                Recipients = recipients;
                Result = result;
            }
        }
        public delegate void SaveAlarmsConfigurationCompletedDelegate(object sender, SaveAlarmsConfigurationCompletedEventArgs e);
        public event SaveAlarmsConfigurationCompletedDelegate SaveAlarmsConfigurationCompleted;
        public class SaveAlarmsConfigurationCompletedEventArgs : EventArgs
        {
            public bool Result;
            public SaveAlarmsConfigurationCompletedEventArgs(bool result)
            {
                Result = result;
            }
        }
        public delegate void AlarmsLogReadCompletedDelegate(object sender, AlarmsLogReadCompletedEventArgs e);
        public event AlarmsLogReadCompletedDelegate AlarmsLogReadCompleted;
        public class AlarmsLogReadCompletedEventArgs : EventArgs
        {
            /// <summary>
            /// Filled by EndGetAlarmsLog; null when the call failed.
            /// </summary>
            public List<AlarmLogEntryDescriptor> Alarms;
            public bool Result;
            public AlarmsLogReadCompletedEventArgs(List<AlarmLogEntryDescriptor> alarms ,bool result)
            {
                Alarms = alarms;
                Result = result;
            }
        }
        public delegate void AlarmLogReadCompletedDelegate(object sender, AlarmLogReadCompletedEventArgs e);
        public event AlarmLogReadCompletedDelegate AlarmLogReadCompleted;
        public class AlarmLogReadCompletedEventArgs : EventArgs
        {
            /// <summary>
            /// Filled by EndGetAlarmLog for the single source passed to GetAlarmLog; null on
            /// failure.
            /// </summary>
            public List<AlarmLogEntryDescriptor> Alarms;
            public bool Result;
            public AlarmLogReadCompletedEventArgs(List<AlarmLogEntryDescriptor> alarms, bool result)
            {
                Alarms = alarms;
                Result = result;
            }
        }
        public delegate void EventsLogReadCompletedDelegate(object sender, EventsLogReadCompletedEventArgs e);
        public event EventsLogReadCompletedDelegate EventsLogReadCompleted;
        public class EventsLogReadCompletedEventArgs : EventArgs
        {
            /// <summary>
            /// Filled by EndGetEventsLog; null on failure.
            /// </summary>
            public List<EventLogEntryDescriptor> Events;
            public bool Result;
            public EventsLogReadCompletedEventArgs(List<EventLogEntryDescriptor> events, bool result)
            {
                Events = events;
                Result = result;
            }

        }
        public delegate void ChangeCredentialsCompletedDelegate(object sender, ChangeCredentialsCompletedEventArgs e);
        public event ChangeCredentialsCompletedDelegate ChangeCredentialsCompleted;
        public class ChangeCredentialsCompletedEventArgs : EventArgs
        {
            public ChangeCredentialsCompletedEventArgs.Errors Result;
            public ChangeCredentialsCompletedEventArgs(Errors result)
            {
                Result = result;
            }
            /// <summary>
            /// EndChangeCredentialCompleted maps server answers onto these values: Success to None,
            /// Duplicated to DuplicatedUsername, BadFormat to BadCredentials, and any other answer
            /// or a transport error to Others.
            /// </summary>
            public enum Errors
            {
                None,DuplicatedUsername,BadCredentials,Others
            }
        }
        public delegate void BrowseDataLogger2CompletedDelegate(object sender, BrowseDataLogger2CompletedEventArgs e);
        public event BrowseDataLogger2CompletedDelegate BrowseDataLoggerCompleted;
        /// <summary>
        /// ClientRequestID echoes the ID given to BeginBrowseDataLogger: on success it is the ID
        /// the server sent back, on failure it is read from the call's user state.
        /// </summary>
        public class BrowseDataLogger2CompletedEventArgs : EventArgs
        {
            public readonly bool Success;
            public readonly int ClientRequestID;
            public readonly List<TrendDescriptor> Trends;
            public readonly List<OPCNetElementDescriptor> Items;
            public BrowseDataLogger2CompletedEventArgs(bool success, List<OPCNetElementDescriptor> items,List<TrendDescriptor> trends, int oclientRequestID)
            {
                Trends = trends;
                Items = items;
                Success = success;
                ClientRequestID = oclientRequestID;
            }
        }
        public delegate void QueryTrendCompletedDelegate(object sender, QueryTrendCompleted2EventArgs e);
        public event QueryTrendCompletedDelegate QueryTrendCompleted;
        /// <summary>
        /// On success serverID is the handle the server returned for the query result, the kind of
        /// value BeginDownloadTrend takes as serverID. On failure it is the server's value if the
        /// call got a reply, or 0 after a transport error.
        /// </summary>
        public class QueryTrendCompleted2EventArgs : EventArgs
        {
            public readonly bool Success;
            public readonly int Records;
            public readonly int serverID;
            public readonly int ClientRequestID;
            public QueryTrendCompleted2EventArgs(bool success , int records,int serverid, int oClientRequestID)
            {
                Success = success;
                Records = records;
                serverID = serverid;
                ClientRequestID = oClientRequestID;
            }
        }

        public delegate void DownloadTrendCompletedDelegate(object sender, DownloadTrendCompletedEventArgs e);
        public event DownloadTrendCompletedDelegate DownloadTrendCompleted;
        /// <summary>
        /// EndData is the server's flag for the current reply. On failure it is true only if a
        /// reply arrived and the server set it, and Data is null.
        /// </summary>
        public class DownloadTrendCompletedEventArgs : EventArgs
        {
            public readonly bool Success;
            public readonly bool EndData;
            public readonly int ClientRequestID;
            public readonly byte[] Data;
            public DownloadTrendCompletedEventArgs(bool success, bool enddata,byte[] data, int oclientRequestID)
            {
                Success = success;
                EndData = enddata;
                ClientRequestID = oclientRequestID;
                Data = data;
            }
        }
        public delegate void DeleteTrendCompletedDelegate(object sender, DeleteTrendCompletedEventArgs e);
        public event DeleteTrendCompletedDelegate DeleteTrendCompleted;
        public class DeleteTrendCompletedEventArgs : EventArgs
        {
            public readonly bool Success;
            public DeleteTrendCompletedEventArgs(bool success)
            {
                Success = success;
            }
        }
        public delegate void ModifyTrendCompletedDelegate(object sender, ModifyTrendCompletedEventArgs e);
        public event ModifyTrendCompletedDelegate ModifyTrendCompleted;
        public class ModifyTrendCompletedEventArgs : EventArgs
        {
            public readonly bool Success;
            public ModifyTrendCompletedEventArgs(bool success)
            {
                Success = success;
            }
        }

        public delegate void GetChannelsStatusCompletedDelegate(object sender, GetChannelsStatusCompletedEventArgs e);
        public event GetChannelsStatusCompletedDelegate GetChannelsStatusCompleted;
        /// <summary>
        /// channels is a copy of the server's status list, null when Success is false.
        /// </summary>
        public class GetChannelsStatusCompletedEventArgs : EventArgs
        {
            public readonly bool Success;
            public readonly List<ChannelStatusDescriptor> channels;
            public GetChannelsStatusCompletedEventArgs(bool success,List<ChannelStatusDescriptor> channelsstat)
            {
                channels = channelsstat;
                Success = success;
            }
        }

        public delegate void GetSchedulersAndTimeDataCompletedDelegate(object sender, GetSchedulersAndTimeDataCompletedEventArgs e);
        public event GetSchedulersAndTimeDataCompletedDelegate GetSchedulersAndTimeDataCompleted;
        /// <summary>
        /// The three lists are copies of the server's scheduler group names, schedulers and clocks;
        /// all three are null on failure.
        /// </summary>
        public class GetSchedulersAndTimeDataCompletedEventArgs : EventArgs
        {
            public readonly bool Success;
            public readonly List<string> groupnames;
            public readonly List<SchedulerEntityData> schedulers;
            public readonly List<ClockEntityData> clocks;

            public GetSchedulersAndTimeDataCompletedEventArgs(bool success, List<string> groupNames, List<SchedulerEntityData> retschedulers,List<ClockEntityData> retclocks)
            {
                schedulers = retschedulers;
                clocks = retclocks;
                groupnames = groupNames;
                Success = success;
            }
        }

        public delegate void ResetChannelStatisticsCompletedDelegate(object sender, ResetChannelStatisticsCompletedEventArgs e);
        public event ResetChannelStatisticsCompletedDelegate ResetChannelStatisticsCompleted;
        public class ResetChannelStatisticsCompletedEventArgs : EventArgs
        {
            public readonly bool Success;

            public ResetChannelStatisticsCompletedEventArgs(bool success)
            {
                Success = success;
            }
        }

        public delegate void PlantStateReadDelegate(object sender, PlantStateReadEventArgs e);
        public event PlantStateReadDelegate PlantStateRead;
        /// <summary>
        /// Maintenance comes from the reply to RefreshSessionWithStates, which the timer issues
        /// while a plant is open.
        /// </summary>
        public class PlantStateReadEventArgs : EventArgs
        {
            public readonly bool Maintenance;

            public PlantStateReadEventArgs(bool maintenance)
            {
                Maintenance = maintenance;
            }
        }

        public delegate void SetMaintenanceCompletedDelegate(object sender, SetMaintenanceCompleted2EventArgs e);
        public event SetMaintenanceCompletedDelegate SetMaintenanceCompleted;
        /// <summary>
        /// Result is true only for ServiceResult.Success. After a transport error this event is not
        /// raised at all.
        /// </summary>
        public class SetMaintenanceCompleted2EventArgs : EventArgs
        {
            public readonly bool Result;
            
            public SetMaintenanceCompleted2EventArgs(bool success)
            {
                Result = success;
            }
        }

        public delegate void GetServerClockCompletedDelegate(object sender, GetServerClockCompletedEventArgs e);
        public event GetServerClockCompletedDelegate GetServerClockCompleted;
        /// <summary>
        /// ServerTime is DateTime.MinValue when Success is false.
        /// </summary>
        public class GetServerClockCompletedEventArgs : EventArgs
        {
            public readonly bool Success;
            public readonly DateTime ServerTime;

            public GetServerClockCompletedEventArgs(bool success, DateTime servertime)
            {
                Success = success;
                ServerTime = servertime;
            }
        }

        public delegate void LoginCompletedDelegate(object sender, LoginCompletedArgs e);
        public event LoginCompletedDelegate LoginCompleted;
        /// <summary>
        /// EndLogin raises this on every path, including a transport error, so it is the one event
        /// that always closes a login attempt.
        /// </summary>
        public class LoginCompletedArgs : EventArgs
        {
            public readonly bool Success;
            public LoginCompletedArgs(bool success)
            {
                Success = success;
            }
        }
        /// <summary>
        /// Raised from the channel factory's Faulted event. The handler changes no engine state, so
        /// m_connected keeps its value until a later call fails or the timer sees the proxy leave
        /// the Opened state.
        /// </summary>
        public event EventHandler ChannelFaulted;
        #endregion

        /// <summary>
        /// Copied into the local settings file once the client configuration has loaded.
        /// </summary>
        public string InitialUserName = "";
        public string InitialPassword = "";
        /// <summary>
        /// Base address of the web server. It must be set before Open: a null value leaves only a
        /// relative path, the Uri constructor throws, and both ClientConfigurationLoaded and
        /// ServiceConnected report false.
        /// </summary>
        public string WebserverURL = null;
        /// <summary>
        /// Holds the credentials of a pending request. ChangeCredentials fills it and
        /// EndChangeCredentialCompleted copies it into CurrentUser on success. BeginLogin also
        /// fills it, but EndLogin uses the user the server returns.
        /// </summary>
        UserDescriptor m_usertemporary = new UserDescriptor();

        /// <summary>
        /// Set true only by a successful CreateSession. It is cleared by transport errors in
        /// several End handlers and by the timer when the proxy leaves the Opened state, and only a
        /// new session sets it again.
        /// </summary>
        bool m_connected;
        Application m_app;
        /// <summary>
        /// Runs on the UI dispatcher, so its Tick handler never overlaps the engine's other
        /// UI-thread code.
        /// </summary>
        System.Windows.Threading.DispatcherTimer m_OperationsTimer;
        /// <summary>
        /// Loaded from isolated storage in Init; remembers credentials, the web server address and
        /// whether plant resources must be downloaded again.
        /// </summary>
        internal LocalSettings m_LocalSettings;
        /// <summary>
        /// The parsed client configuration; its ServiceAddress becomes the endpoint of the proxy.
        /// </summary>
        internal StartUpConfiguration m_StartupConfiguration;


        /// <summary>
        /// Order matters: the group table exists before the timer starts, Init loads local
        /// settings, and the container is assigned before OpenLogon because LoadWindow writes
        /// straight into m_UIContainer.Child.
        /// </summary>
        public UIEngine(Application app, Viewbox UIcontainer)
        {
            m_ScadaGroups = new Dictionary<int, OPCGroup>();

            // Started at once, before any connection. The tick handler guards its server work on
            // m_ServiceProxy and m_connected, so early ticks only count and raise TimerTick.
            m_OperationsTimer = new System.Windows.Threading.DispatcherTimer();
            m_OperationsTimer.Interval = TimeSpan.FromSeconds(1.0);
            m_OperationsTimer.Tick += new EventHandler(m_OperationsTimer_Tick);
            m_OperationsTimer.Start();

            m_app = app;
            CurrentLicense = new LicenseDescriptor();
            Init();

            // Hooking the UI Engine to Runtime Helper
            RuntimeHelper.UIEngine = this;

            // Must be set before OpenLogon below, otherwise LoadWindow dereferences a null
            // container.
            this.m_UIContainer = UIcontainer;

            OpenLogon();
            
        }

        /// <summary>
        /// Any exception from LocalSettings.Load is swallowed and replaced by default settings,
        /// which are saved at once so the next start finds a file. An exception from that save is
        /// not caught and reaches the constructor.
        /// </summary>
        void Init()
        {
            m_plants = new List<Plant>();
            try
            {
                m_LocalSettings = LocalSettings.Load("LocalSettings.xml");
            }
            catch
            {
                m_LocalSettings = new LocalSettings();
                LocalSettings.Save("LocalSettings.xml", m_LocalSettings);
            }
        }

        /// <summary>
        /// Returns true as soon as the configuration download starts, not when connected. The
        /// outcome arrives later through ClientConfigurationLoaded and ServiceConnected, and a call
        /// made while already connected does nothing and returns false.
        /// </summary>
        public bool Open()
        {
            if (!Connected)
            {
                BeginLoadClientConfiguration();
                return true;
            }
            return false;
        }

        /// <summary>
        /// Static, so it works on the engine published in RuntimeHelper. It asks each synoptic of
        /// the current plant to close; CloseSynoptic skips synoptics without a group, and the plant
        /// itself stays open.
        /// </summary>
        public static void Close()
        {
            if (RuntimeHelper.UIEngine.m_currentPlant != null && RuntimeHelper.UIEngine.m_currentPlant.Synoptics != null)
            {
                foreach (Synoptic synoptic in RuntimeHelper.UIEngine.m_currentPlant.Synoptics)
                {
                    RuntimeHelper.UIEngine.CloseSynoptic(synoptic.Name);
                }
            }
        }

        /// <summary>
        /// With no plant open, ClosedPlant(true) is raised at once, before this method returns;
        /// otherwise the result comes from EndClosePlant.
        /// </summary>
        public void BeginClosePlant()
        {
            if (m_currentPlant != null)
            {
                m_ServiceProxy.ClosePlantCompleted += new EventHandler<ClosePlantCompletedEventArgs>(EndClosePlant);
                m_ServiceProxy.ClosePlantAsync();
            }
            else
            {
                if (ClosedPlant != null) ClosedPlant(this, new ClosedPlantEventArgs(true));
            }
        }
        /// <summary>
        /// Removing a newly built delegate detaches the earlier one because delegates with the same
        /// target and method compare equal. The same pattern is used by every End handler in this
        /// class.
        /// </summary>
        void EndClosePlant(object sender, ClosePlantCompletedEventArgs e)
        {
            m_ServiceProxy.ClosePlantCompleted -= new EventHandler<ClosePlantCompletedEventArgs>(EndClosePlant);
            if (e.Error == null)
            {
                // Plant and groups are dropped whatever the server answered; only the flag passed
                // to ClosedPlant differs. After a transport error the plant stays current and
                // ServiceDisconnected is raised without changing m_connected.
                if (e.Result == ServiceResult.Success)
                {
                    // ClosedPlant is raised before m_currentPlant is cleared, so subscribers can
                    // still read CurrentPlant inside their handler.
                    if (ClosedPlant != null) ClosedPlant(this, new ClosedPlantEventArgs(true));

                    m_currentPlant = null;
                    m_ScadaGroups.Clear();
                }
                else
                {
                    if (ClosedPlant != null) ClosedPlant(this, new ClosedPlantEventArgs(false));
                    m_currentPlant = null;
                    m_ScadaGroups.Clear();
                }
                ClosePlantSpecialized();
            }
            else
            {
                if (ServiceDisconnected != null) ServiceDisconnected(this, new ServiceDisconnectedEventArgs());
            }


        }

        /// <summary>
        /// Starts a sequential shutdown: open synoptics are closed one at a time, each waiting for
        /// its group removal, and then the plant is closed. It returns false and does nothing when
        /// not connected, and it assumes a plant is current.
        /// </summary>
        public bool ClosePlant()
        {
            if (Connected)
            {
                ContinueCloseSynoptic();
                return true;
            }
            else return false;
        }
        /// <summary>
        /// Acts as a loop spread over async callbacks: each pass picks the first synoptic still
        /// marked Open, and every path through CloseSynoptic2 clears that flag before calling back
        /// here. Example: A open, B closed, C open closes A, then C, then calls BeginClosePlant.
        /// </summary>
        void ContinueCloseSynoptic()
        {
            // Checco se ci sono antri sinottici aperti
            Synoptic openSynoptic = null;
            // Takes the same instance lock as the data-change and trend handlers while scanning
            // the synoptic list.
            lock (this)
            {
                foreach (Synoptic s in CurrentPlant.Synoptics)
                {
                    if (s.Open)
                    {
                        openSynoptic = s;
                        break;
                    }
                }
            }
            if (openSynoptic == null) BeginClosePlant();
            else CloseSynoptic2(openSynoptic.Name);
        }
        /// <summary>
        /// A synoptic whose group exists on the server is closed through an async RemoveGroups call
        /// that finishes in CloseSynoptic2_RemoveGroupsCompleted; otherwise the group is dropped
        /// and the synoptic marked closed at once. An unknown name just moves on to the next pass.
        /// </summary>
        void CloseSynoptic2(string synopticname)
        {
            // Riterno il sinottico dato il nome
            // Attenzione! Non viene controllata la corrispondenza 100% tra nome Sinottico e sinottico!!!
            Synoptic synoptic = GetSynoptic(synopticname);
            if (synoptic != null)
            {
                if (synoptic.Group != null)
                {
                    // These collections hold at most one entry each; they exist because
                    // RemoveGroupsAsync takes parallel name and handle collections.
                    ObservableCollection<string> servernames = new ObservableCollection<string>();
                    ObservableCollection<int> serverhandles = new ObservableCollection<int>();
                    if (synoptic.Group.GroupCreated)
                    {
                        servernames.Add(synoptic.Group.ServerName);
                        serverhandles.Add(synoptic.Group.ServerHandle);
                    }
                    // A group that was never created on the server has nothing to remove, so the
                    // code falls through to the synchronous path.
                    if (serverhandles.Count > 0)
                    {
                        m_ServiceProxy.RemoveGroupsCompleted += new EventHandler<RemoveGroupsCompletedEventArgs>(CloseSynoptic2_RemoveGroupsCompleted);
                        // The synoptic travels as user state so the callback knows which one to
                        // mark closed.
                        m_ServiceProxy.RemoveGroupsAsync(servernames, serverhandles, synoptic);
                        return;
                    }

                    synoptic.Group = null;
                }
                synoptic.Open = false;
                ContinueCloseSynoptic();
            }
            else
            {
                ContinueCloseSynoptic();
            }
        }
        /// <summary>
        /// e.Error is not inspected, so a failed server removal still marks the synoptic closed and
        /// the shutdown moves on.
        /// </summary>
        void CloseSynoptic2_RemoveGroupsCompleted(object sender, RemoveGroupsCompletedEventArgs e)
        {
            m_ServiceProxy.RemoveGroupsCompleted -= new EventHandler<RemoveGroupsCompletedEventArgs>(CloseSynoptic2_RemoveGroupsCompleted);
            if (e.UserState != null)
            {
                Synoptic synoptic = (Synoptic)e.UserState;
                synoptic.Open = false;
                synoptic.Group = null;
                ContinueCloseSynoptic();
            }
            else
            {
                ContinueCloseSynoptic();
            }
        }

        #region Users

        /// <summary>
        /// The plant name goes to the server unchanged; the parameterless overload sends an empty
        /// string.
        /// </summary>
        public void LoadUsersConfiguration(string plantname)
        {
            m_ServiceProxy.LoadUsersConfigurationCompleted += new EventHandler<LoadUsersConfigurationCompletedEventArgs>(EndLoadUsersConfigurationCompleted);
            m_ServiceProxy.LoadUsersConfigurationAsync(plantname);
        }
        public void LoadUsersConfiguration()
        {
            m_ServiceProxy.LoadUsersConfigurationCompleted += new EventHandler<LoadUsersConfigurationCompletedEventArgs>(EndLoadUsersConfigurationCompleted);
            m_ServiceProxy.LoadUsersConfigurationAsync("");
        }
        /// <summary>
        /// Copies the proxy's collection into a List so subscribers get the List type used by
        /// LoadUsersCompletedEventArgs.
        /// </summary>
        void EndLoadUsersConfigurationCompleted(object sender, LoadUsersConfigurationCompletedEventArgs e)
        {
            m_ServiceProxy.LoadUsersConfigurationCompleted -= new EventHandler<LoadUsersConfigurationCompletedEventArgs>(EndLoadUsersConfigurationCompleted);

            if (e.Error == null && e.Result == ServiceResult.Success)
            {
                List<UserDescriptor> users = new List<UserDescriptor>();
                foreach (UserDescriptor userdesc in e.users)
                {
                    users.Add(userdesc);
                }

                if (LoadUsersCompleted != null) LoadUsersCompleted(this, new LoadUsersCompletedEventArgs(users, true));

            }
            else
            {
                if (LoadUsersCompleted != null) LoadUsersCompleted(this, new LoadUsersCompletedEventArgs(null, false));
            }
        }

        /// <summary>
        /// The handler is attached before the copy is made; the list is copied into an
        /// ObservableCollection, the collection type the proxy call takes.
        /// </summary>
        public void SaveUsersConfiguration(List<UserDescriptor> users)
        {
            m_ServiceProxy.SaveUsersConfigurationCompleted += new EventHandler<SaveUsersConfigurationCompletedEventArgs>(EndSaveUsersConfigurationCompleted);
            ObservableCollection<UserDescriptor> olduserlist = new ObservableCollection<UserDescriptor>();
            foreach (UserDescriptor user in users) olduserlist.Add(user);

            m_ServiceProxy.SaveUsersConfigurationAsync(olduserlist);
        }

        /// <summary>
        /// Three outcomes: Success gives true with results, Failed gives false with the server's
        /// results, and an error or any other answer gives false with null.
        /// </summary>
        void EndSaveUsersConfigurationCompleted(object sender, SaveUsersConfigurationCompletedEventArgs e)
        {
            m_ServiceProxy.SaveUsersConfigurationCompleted -= new EventHandler<SaveUsersConfigurationCompletedEventArgs>(EndSaveUsersConfigurationCompleted);

            if (e.Error == null && e.Result == ServiceResult.Success)
            {
                if (SaveUsersCompleted != null) SaveUsersCompleted(this, new SaveUsersCompletedEventArgs(true, new List<AddUserResult>(e.results)));
            }
            else if (e.Error == null && e.Result == ServiceResult.Failed)
            {
                if (SaveUsersCompleted != null) SaveUsersCompleted(this, new SaveUsersCompletedEventArgs(false, new List<AddUserResult>(e.results)));
             
            }
            else
            {
                if (SaveUsersCompleted != null) SaveUsersCompleted(this, new SaveUsersCompletedEventArgs(false, null));
            }
        }

        #endregion

        #region Synoptics

        /// <summary>
        /// Opens a Synoptic given its name
        /// </summary>
        /// <param name="synopticname"></param>
        public void OpenSynoptic(string synopticname)
        {
            // Riterno il sinottico dato il nome
            // Attenzione! Non viene controllata la corrispondenza 100% tra nome Sinottico e sinottico!!!
            Synoptic synoptic = GetSynoptic(synopticname);

            // A missing name reports failure with a null synoptic. GetSynoptic runs outside the
            // try and iterates m_currentPlant.Synoptics, so calling this with no plant open throws
            // to the caller.
            if (synoptic != null)
            {
                try
                {
                    // Provo ad avanziare
                    synoptic.UserInterface = m_currentPlant.ApplicationAssembly.CreateInstance(synoptic.SynopticType.FullName) as Canvas;
                    // The server name is read by reflection from a public OPCServerName property
                    // of the new canvas. If the canvas lacks it, GetProperty returns null and the
                    // NullReferenceException is caught below as a failed open.
                    synoptic.OPCServerName = (string)synoptic.UserInterface.GetType().GetProperty("OPCServerName").GetValue(synoptic.UserInterface, null);

                    // Associo i dati al sinottico

                    List<ItemEntity> itemEntities = new List<ItemEntity>();
                    List<OPCItem> items = new List<OPCItem>();
                    // One group collects the OPC items of every bound element on the synoptic and
                    // is created on the server named by the canvas.
                    OPCGroup sg = new OPCGroup();
                    // Create Items

                    GetSynopticItemEntities(synoptic.UserInterface, ref itemEntities);
                    // Per ogni ItemEntity prendo le OPCItem e le metto nella lista delle item da creare
                    foreach (ItemEntity entity in itemEntities)
                    {
                        // GetSynopticItemEntities has already rewired each binding to its
                        // ItemEntity; here the entities only hand their items over to the group.
                        sg.AddItems(entity.Items);
                    }

                    // With no bound items no group is created: success is reported at once, while
                    // the synoptic keeps Open false and Group null.
                    if (itemEntities.Count > 0)
                    {
                        // The synoptic rides in the group's Tag so
                        // SynopticGroup_CreateGroupCompleted can mark it open; the handler is
                        // attached before Create is called.
                        sg.CreateGroupCompleted += SynopticGroup_CreateGroupCompleted;
                        sg.Tag = synoptic;
                        sg.Create(synoptic.OPCServerName);
                    }
                    else
                    {
                        if (OpenSynopticCompleted != null) OpenSynopticCompleted(this, new OpenSynopticCompletedEventArgs(synoptic, true));

                    }
                }
                catch
                {
                    // on error perform the event OpenSynopticCompleted
                    if (OpenSynopticCompleted != null) OpenSynopticCompleted(this, new OpenSynopticCompletedEventArgs(synoptic, false));
                }
            }
            else
            {
                if (OpenSynopticCompleted != null) OpenSynopticCompleted(this, new OpenSynopticCompletedEventArgs(null, false));
            }
        }

        /// <summary>
        /// Depth-first walk over the visual tree. Icons whose SecurityReadLevel is above the user's
        /// level are collapsed and their subtree skipped. For every other element, each static
        /// DependencyProperty field declared on its runtime type is checked for a custom binding,
        /// which is cloned, pointed at a new ItemEntity and re-applied. CurrentUser must be set.
        /// </summary>
        public void GetSynopticItemEntities(DependencyObject root, ref List<ItemEntity> ItemEntities)
        {
            for (int i = 0; i < VisualTreeHelper.GetChildrenCount(root); i++)
            {
                // Children are cast to FrameworkElement, so any other kind of child in the tree
                // makes this throw.
                FrameworkElement child = (FrameworkElement)VisualTreeHelper.GetChild(root, i);
                // Attempt to set security level
                Type type = child.GetType();
                // Only elements whose direct base type is IconBase get this check; deeper
                // subclasses of IconBase skip it. Example: SecurityReadLevel 3 with a user level
                // of 2 collapses the element, and continue skips its bindings and children.
                if (child.GetType().BaseType.FullName == "SelriVo.Icons.IconBase")
                {
                    byte level = Convert.ToByte(child.GetType().GetProperty("SecurityReadLevel").GetValue(child, null));
                    if (level > ((byte)CurrentUser.Level))
                    {
                        child.Visibility = Visibility.Collapsed;
                        continue;
                    }
                }

                // Reflected Bindings
                FieldInfo[] fieldsInfo = child.GetType().GetFields(BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic);
                // GetFields without FlattenHierarchy returns only statics declared on the
                // element's own type, so dependency properties inherited from base classes are not
                // scanned.
                foreach (FieldInfo fieldInfo in fieldsInfo)
                {
                    if (fieldInfo.FieldType == typeof(DependencyProperty))
                    {
                        // Getting the dependency property.
                        DependencyProperty dp = (DependencyProperty)fieldInfo.GetValue(null);
                        // A null expression means this property has no binding and is skipped.
                        BindingExpression expression = child.GetBindingExpression(dp);
                        if (expression != null)
                        {
                            ItemEntity wrapper = null;
                            // Bindings that are SEBinding but none of the four subtypes below
                            // leave wrapper null and are not collected.
                            if (expression.ParentBinding is SEBinding)
                            {

                                if (expression.ParentBinding is SEBooleanBinding)
                                {
                                    SEBooleanBinding binding = expression.ParentBinding as SEBooleanBinding;

                                    // Making clone of the binding
                                    SEBooleanBinding b = SEBooleanBinding.Clone(binding);
                                    // A binding already in use cannot be modified, so a clone is
                                    // changed instead: its Source becomes the new ItemEntity, and
                                    // re-applying the clone makes the property read from that
                                    // entity.
                                    wrapper = new ItemEntity(b, child);
                                    ItemEntities.Add(wrapper);
                                    b.Source = wrapper;

                                    // Setting a converter if needed
                                    b.Converter = new BooleanConverter(b.Inverse);

                                    // Restoring the binding
                                    child.SetBinding(dp, b);
                                }
                                // The numeric converter takes format, unit, range and the forward
                                // and inverse formula from the clone's own settings.
                                if (expression.ParentBinding is SENumericBinding)
                                {
                                    SENumericBinding binding = expression.ParentBinding as SENumericBinding;

                                    // Making clone of the binding
                                    SENumericBinding b = SENumericBinding.Clone(binding);
                                    wrapper = new ItemEntity(b, child);
                                    ItemEntities.Add(wrapper);
                                    b.Source = wrapper;

                                    // Setting a converter if needed
                                    b.Converter = new NumericConverter(b.Format, b.UM, b.MinValue, b.MaxValue, b.Formula, b.InvFormula);

                                    // Restoring the binding
                                    child.SetBinding(dp, b);
                                }
                                // Date-time bindings get a converter with no settings.
                                if (expression.ParentBinding is SEDateTimeBinding)
                                {
                                    SEDateTimeBinding binding = expression.ParentBinding as SEDateTimeBinding;

                                    // Making clone of the binding
                                    SEDateTimeBinding b = SEDateTimeBinding.Clone(binding);
                                    wrapper = new ItemEntity(b, child);
                                    ItemEntities.Add(wrapper);
                                    b.Source = wrapper;

                                    // Setting a converter if needed
                                    b.Converter = new DateTimeConverter();

                                    // Restoring the binding
                                    child.SetBinding(dp, b);
                                }
                                // Visibility bindings, like Boolean ones, pass their Inverse flag
                                // to the converter.
                                if (expression.ParentBinding is SEVisibilityBinding)
                                {
                                    SEVisibilityBinding binding = expression.ParentBinding as SEVisibilityBinding;

                                    // Making clone of the binding
                                    SEVisibilityBinding b = SEVisibilityBinding.Clone(binding);
                                    wrapper = new ItemEntity(b, child);
                                    ItemEntities.Add(wrapper);
                                    b.Source = wrapper;

                                    // Setting a converter if needed
                                    b.Converter = new VisibilityConverter(b.Inverse);

                                    // Restoring the binding
                                    child.SetBinding(dp, b);
                                }
                                // wrapper holds the entity of the last matching binding type;
                                // icons are told about it so they can track their own items.
                                if (wrapper != null)
                                {
                                    if (ItemEntity.IsIconBase(type))
                                    {
                                        // AddItemEntity is found by name on the element's runtime
                                        // type and invoked through reflection, so the icon must
                                        // expose a public method with that name taking one
                                        // ItemEntity.
                                        type.InvokeMember("AddItemEntity", BindingFlags.Public | BindingFlags.InvokeMethod, null, child, new object[] { wrapper });
                                        // This repeats the security check for any icon type that
                                        // ItemEntity.IsIconBase accepts, collapsing the element
                                        // after its entity has been registered.
                                        if (Convert.ToByte(type.GetProperty("SecurityReadLevel").GetValue(child, null)) > ((byte)CurrentUser.Level)) child.Visibility = Visibility.Collapsed;
                                    }
                                }
                            }
                        }
                    }
                }
                // Recurses into each visible child even when the child itself had bindings, so
                // nested elements are collected too.
                GetSynopticItemEntities(child, ref ItemEntities);
            }
        }

        void ConvertItemID(SEBinding binding)
        {
        }
        /// <summary>
        /// Returns a synoptic given its name
        /// </summary>
        /// <param name="synopticname"></param>
        /// <returns></returns>
        public Synoptic GetSynoptic(string synopticname)
        {
            // Riterno il sinottico dato il nome
            // Attenzione! Non viene controllata la corrispondenza 100% tra nome Sinottico e sinottico!!!
            foreach (Synoptic synoptic in m_currentPlant.Synoptics)
            {
                // Linear scan with ordinal, case-sensitive string equality; the first synoptic
                // with that name wins.
                if (synoptic.Name == synopticname) return synoptic;
            }
            return null;
        }
        /// <summary>
        /// Closes a Synoptic given its name
        /// </summary>
        /// <param name="synopticname"></param>
        public void CloseSynoptic(string synopticname)
        {
            // Riterno il sinottico dato il nome
            // Attenzione! Non viene controllata la corrispondenza 100% tra nome Sinottico e sinottico!!!
            Synoptic synoptic = GetSynoptic(synopticname);
            // Only synoptics that have a group are closed; for others no CloseSynopticCompleted
            // event is raised.
            if (synoptic != null)
            {
                if (synoptic.Group != null)
                {
                    // The Tag carries the synoptic to Group_RemoveGroupCompleted, which reads it
                    // back to mark it closed.
                    synoptic.Group.Tag = synoptic;
                    synoptic.Group.RemoveGroupCompleted += new OPCGroup.RemoveGroupCompletedDelegate(Group_RemoveGroupCompleted);
                    synoptic.Group.Remove();
                }

            }
        }
        /// <summary>
        /// Reads the synoptic back from the group's Tag; a group removed without a synoptic in its
        /// Tag would throw on the next line.
        /// </summary>
        void Group_RemoveGroupCompleted(object sender, OPCGroup.RemoveGroupCompletedEventArgs e)
        {
            // Raccolgo la variabile passata al gruppo e raccolgo il sinottico associato
            Synoptic synoptic = e.Group.Tag as Synoptic;
            synoptic.Open = false;
            // The Tag is cleared once the synoptic has been read out of it.
            e.Group.Tag = null;
            if (CloseSynopticCompleted != null) CloseSynopticCompleted(this, new CloseSynopticCompletedEventArgs(synoptic));
        }
        /// <summary>
        /// Does nothing when the name is unknown or the synoptic has no group; otherwise the device
        /// flag is passed to the group refresh along with the synoptic's server name.
        /// </summary>
        public void RefreshSynoptic(string synopticname, bool device)
        {
            Synoptic synoptic = GetSynoptic(synopticname);
            if (synoptic != null && synoptic.Group != null)
                synoptic.Group.Refresh(synoptic.OPCServerName, device);
        }
        /// <summary>
        /// Marks the synoptic open, keeps its group and then dims elements whose item the server
        /// did not create. Only direct children of the canvas are checked here, not deeper
        /// descendants.
        /// </summary>
        void SynopticGroup_CreateGroupCompleted(object sender, OPCGroup.CreateGroupCompletedEventArgs e)
        {
            // Detached first, so the same group object can be created again without invoking this
            // handler twice.
            e.Group.CreateGroupCompleted -= SynopticGroup_CreateGroupCompleted;
            if (e.Group.Tag != null && e.Group.Tag is Synoptic)
            {
                ((Synoptic)e.Group.Tag).Open = true;
                ((Synoptic)e.Group.Tag).Group = e.Group;
                // GroupCreated is what CloseSynoptic2 later uses to decide whether the group must
                // be removed from the server.
                e.Group.GroupCreated = true;

                DependencyObject root = ((Synoptic)e.Group.Tag).UserInterface;
                for (int i = 0; i < VisualTreeHelper.GetChildrenCount(root); i++)
                {
                    FrameworkElement child = (FrameworkElement)VisualTreeHelper.GetChild(root, i);

                    // Reflected Bindings
                    FieldInfo[] fieldsInfo = child.GetType().GetFields(BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic);
                    foreach (FieldInfo fieldInfo in fieldsInfo)
                    {
                        if (fieldInfo.FieldType == typeof(DependencyProperty))
                        {
                            // Getting the dependency property.
                            DependencyProperty dp = (DependencyProperty)fieldInfo.GetValue(null);
                            BindingExpression expression = child.GetBindingExpression(dp);
                            // Unlike GetSynopticItemEntities, this only reads the ItemID and
                            // ItemCreated state of bindings and does not replace them.
                            if (expression != null && expression.ParentBinding is SEBinding)
                            {
                                string id = (expression.ParentBinding as SEBinding).ItemID;
                                foreach (OPCItem item in e.Group.Items)
                                {
                                    // Every item before the match sets ItemCreated true, and an
                                    // uncreated item with the same ID sets it false and stops.
                                    // Example: items X (created) and Y (not created) with a
                                    // binding on Y gives true, then false and 0.2 opacity. A
                                    // binding whose ID is not in the group ends true, and an empty
                                    // group leaves it unchanged.
                                    if (!item.ItemCreated && item.ItemID == id)
                                    {
                                        (expression.ParentBinding as SEBinding).ItemCreated = false;
                                        // Dims the element to 20% opacity so an item that failed
                                        // on the server is visible to the operator.
                                        child.Opacity = 0.2d;
                                        break;
                                    }
                                    else
                                    {
                                        (expression.ParentBinding as SEBinding).ItemCreated = true;
                                    }
                                }
                            }
                        }
                    }
                }


                if (OpenSynopticCompleted != null) OpenSynopticCompleted(this, new OpenSynopticCompletedEventArgs((Synoptic)e.Group.Tag, true));

            }
            else
            {
                // Reached only when a group completes without a synoptic in its Tag; subscribers
                // get a null synoptic.
                if (OpenSynopticCompleted != null) OpenSynopticCompleted(this, new OpenSynopticCompletedEventArgs(null, false));
            }
        }
        #endregion

        #region Login Logout

        /// <summary>
        /// The URL is WebserverURL followed by "/WebClientConfiguration.xml". If building or
        /// starting the request throws, both configuration and connection are reported as failed,
        /// since nothing further will happen.
        /// </summary>
        void BeginLoadClientConfiguration()
        {
            try
            {
                WebClient webClient = new WebClient();
                webClient.DownloadStringCompleted += new DownloadStringCompletedEventHandler(EndLoadClientConfiguration);
                webClient.DownloadStringAsync(new Uri(RuntimeHelper.UIEngine.WebserverURL + "/WebClientConfiguration.xml"));
            }
            catch
            {
                if (ClientConfigurationLoaded != null) ClientConfigurationLoaded(this, new ClientConfigurationLoadedEventArgs(false));
                if (ServiceConnected != null) ServiceConnected(this, new ServiceConnectedEventArgs(false));
            }
        }

        /// <summary>
        /// Called for loading the informations about the web service to be used for accessing the server
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void EndLoadClientConfiguration(object sender, DownloadStringCompletedEventArgs e)
        {
            // On success the configuration is parsed, settings saved and the service connection
            // started; any download error or parse exception ends the chain with
            // ClientConfigurationLoaded(false).
            if (e.Error == null)
            {
                try
                {
                    m_StartupConfiguration = StartUpConfiguration.LoadFromString(e.Result);

                    // Kept for BeginConnectingToService, which builds the proxy endpoint from it.
                    m_ServiceAddress = m_StartupConfiguration.ServiceAddress;

                    // Save local configuration for browser persistence
                    try
                    {
                        // A failure to save these values is swallowed so that it cannot stop the
                        // connection from going ahead.
                        m_LocalSettings.WebServerURL = RuntimeHelper.UIEngine.WebserverURL;
                        m_LocalSettings.InitialUsername = RuntimeHelper.UIEngine.InitialUserName;
                        m_LocalSettings.InitialPassword = RuntimeHelper.UIEngine.InitialPassword;
                        LocalSettings.Save("LocalSettings.xml", m_LocalSettings);
                    }
                    catch { }


                    // ClientConfigurationLoaded(true) comes before the connection attempt, whose
                    // result follows through ServiceConnected.
                    if (ClientConfigurationLoaded != null) ClientConfigurationLoaded(this, new ClientConfigurationLoadedEventArgs(true));
                    // Once configuration loaded let's start the connection
                    BeginConnectingToService();
                }
                catch
                {
                    // Any exception in this try, including one thrown by a subscriber of the true
                    // event, lands here, so a subscriber can receive both true and false.
                    if (ClientConfigurationLoaded != null) ClientConfigurationLoaded(this, new ClientConfigurationLoadedEventArgs(false));
                }
            }
            else
            {
                if (ClientConfigurationLoaded != null) ClientConfigurationLoaded(this, new ClientConfigurationLoadedEventArgs(false));
            }
        }

        /// <summary>
        /// Builds a fresh polling-duplex proxy and asks the server for a session; the result
        /// arrives in EndConnectingToService. Any exception while building reports
        /// ServiceConnected(false).
        /// </summary>
        void BeginConnectingToService()
        {
            try
            {
                PollingDuplexHttpBinding binding = new PollingDuplexHttpBinding();
                // Messages and buffers are capped at 10,000,000 bytes, and every timeout on the
                // binding is 60 seconds.
                binding.MaxReceivedMessageSize = 10000000;
                binding.MaxBufferSize = 10000000;
                binding.ReceiveTimeout = TimeSpan.FromSeconds(60);
                binding.SendTimeout = TimeSpan.FromSeconds(60);
                binding.OpenTimeout = TimeSpan.FromSeconds(60);
                binding.InactivityTimeout = TimeSpan.FromSeconds(60);
                binding.CloseTimeout = TimeSpan.FromSeconds(60);

                // A previous proxy is aborted rather than closed, and the calling thread then
                // sleeps one second before the new proxy is made.
                if (m_ServiceProxy != null)
                {
                    m_ServiceProxy.Abort();
                    m_ServiceProxy = null;
                    System.Threading.Thread.Sleep(1000);
                }
                // The new proxy replaces the old one for every operation in the class; handlers
                // attached to the old proxy do not follow it.
                m_ServiceProxy = new ScadaServicesClient(binding, new EndpointAddress(m_ServiceAddress));

                // Factory faults are passed on as ChannelFaulted; the Opened handler does nothing.
                m_ServiceProxy.ChannelFactory.Faulted += new EventHandler(InnerChannel_Faulted);
                m_ServiceProxy.ChannelFactory.Opened += new EventHandler(InnerChannel_Opened);

                m_ServiceProxy.CreateSessionCompleted += new EventHandler<CreateSessionCompletedEventArgs>(EndConnectingToService);
                // The session request names the client differently in the browser, where it
                // includes the browser name and version, and out of the browser. The same last two
                // arguments go in both branches.
                if (!System.Windows.Application.Current.IsRunningOutOfBrowser)
                {
                    string name = System.Windows.Browser.HtmlPage.BrowserInformation.Name + " " + System.Windows.Browser.HtmlPage.BrowserInformation.ProductVersion;
                    m_ServiceProxy.CreateSessionAsync("Desktop Browser - " + name, "Silverlight Web Client", 60);
                }
                else
                    m_ServiceProxy.CreateSessionAsync("Desktop App", "Silverlight Web Client", 60);

            }
            catch
            {
                if (ServiceConnected != null) ServiceConnected(this, new ServiceConnectedEventArgs(false));
            }
        }

        /// <summary>
        /// The data-change handler is attached only after the session succeeds, so pushed values
        /// are processed only while a session exists.
        /// </summary>
        void EndConnectingToService(object sender, CreateSessionCompletedEventArgs e)
        {
            m_ServiceProxy.CreateSessionCompleted -= new EventHandler<CreateSessionCompletedEventArgs>(EndConnectingToService);
            if (e.Error == null && e.Result == ServiceResult.Success)
            {
                m_connected = true;
                m_ServiceProxy.DataChangedReceived += new EventHandler<DataChangedReceivedEventArgs>(OnDataChangedReceived);
                if (ServiceConnected != null) ServiceConnected(this, new ServiceConnectedEventArgs(true));
            }
            else
            {
                if (ServiceConnected != null) ServiceConnected(this, new ServiceConnectedEventArgs(false));
            }
        }
        void InnerChannel_Opened(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Only forwards the fault; reconnecting is left to whoever handles ChannelFaulted.
        /// </summary>
        void InnerChannel_Faulted(object sender, EventArgs e)
        {
            if (ChannelFaulted != null) ChannelFaulted(this, new EventArgs());
        }

        /// <summary>
        /// Converts between the two category enums by their underlying numeric value.
        /// </summary>
        public bool Login(string username, string password, SecurityCategories requestedlevel)
        {
            return Login(username, password, (UserSecurityCategories)requestedlevel);
        }
        /// <summary>
        /// Returns true once the request is sent, false when not connected; the real outcome
        /// arrives through UserLogged and LoginCompleted.
        /// </summary>
        public bool Login(string username, string password,  UserSecurityCategories requestedlevel)
        {
            if (Connected)
            {
                BeginLogin(username, password, requestedlevel);
                
                return true;
            }
            else
                return false;
        }

        /// <summary>
        /// The user name is also passed as the call's user state. The server's returned user, not
        /// these stored values, is what EndLogin keeps.
        /// </summary>
        void BeginLogin(string username, string password, UserSecurityCategories requestedlevel)
        {
            m_ServiceProxy.LoginCompleted += new EventHandler<LoginCompletedEventArgs>(EndLogin);
            m_usertemporary.UserName = username;
            m_usertemporary.Password = password;
            m_ServiceProxy.LoginAsync(username, password, requestedlevel, username);
        }

        /// <summary>
        /// On success the server's user and license become current, remembered credentials are
        /// updated, and both login events report true; any other answer reports false, and a
        /// transport error also marks the engine disconnected.
        /// </summary>
        void EndLogin(object sender, LoginCompletedEventArgs e)
        {
            m_ServiceProxy.LoginCompleted -= new EventHandler<LoginCompletedEventArgs>(EndLogin);
            if (e.Error == null)
            {
                if (e.Result == ServiceResult.Success)
                {
                    CurrentUser = e.user;
                    CurrentLicense = e.license;

                    // Stored credentials belong to another user: forget them
                    if ((m_LocalSettings.RememberUsername || m_LocalSettings.RememberPassword) &&
                        (m_LocalSettings.Username.ToLower() != e.user.UserName.ToLower() || m_LocalSettings.Password.ToLower() != e.user.Password.ToLower()))
                    {
                        // Remembering is switched off when either flag is set and the stored name
                        // or password differs, ignoring case, from the user just logged in.
                        // Example: stored OPERATOR logging in as operator with the same password
                        // keeps both flags.
                        m_LocalSettings.RememberUsername = false;
                        m_LocalSettings.RememberPassword = false;
                    }
                    // Each stored field either takes the server's value or is blanked, so nothing
                    // stays remembered once its flag is off.
                    if (m_LocalSettings.RememberUsername) m_LocalSettings.Username = e.user.UserName;
                    else m_LocalSettings.Username = "";
                    if (m_LocalSettings.RememberPassword) m_LocalSettings.Password = e.user.Password;
                    else m_LocalSettings.Password = "";
                    SaveLocalSettings();

                    if (UserLogged != null) UserLogged(this, new UserLoggedEventArgs(true, false));
                    if (LoginCompleted != null) LoginCompleted(this, new LoginCompletedArgs(true));
                }
                else if (e.Result == ServiceResult.LicenseLimit)
                {
                    if (UserLogged != null) UserLogged(this, new UserLoggedEventArgs(false, true));
                    if (LoginCompleted != null) LoginCompleted(this, new LoginCompletedArgs(false));
                }
                else
                {
                    if (UserLogged != null) UserLogged(this, new UserLoggedEventArgs(false, false));
                    if (LoginCompleted != null) LoginCompleted(this, new LoginCompletedArgs(false));
                }
            }
            else
            {
                // A transport error during login counts as a lost connection, unlike a refused
                // login, which leaves the session in place.
                m_connected = false;
                if (ServiceDisconnected != null) ServiceDisconnected(this, new ServiceDisconnectedEventArgs());
                if (LoginCompleted != null) LoginCompleted(this, new LoginCompletedArgs(false));
            }
        }

        #endregion

        

        /// <summary>
        /// Incremented once per timer tick; the modulo tests in m_OperationsTimer_Tick derive the
        /// 5-tick and 23-tick schedules from it.
        /// </summary>
        internal int m_TimeoutCounter = 0;
        /// <summary>
        /// Guards GetAlarms so at most one alarm request is in flight; EndGetAlarms clears it.
        /// </summary>
        bool m_readingAlarms = false;
        /// <summary>
        /// When true, the timer asks for alarms on every tick instead of every fifth.
        /// </summary>
        bool m_alarmQuickMode = false;

        /// <summary>
        /// Null until EndOpenPlant succeeds and again after a plant close. BeginOpenPlant clears it
        /// at the start of each open, which also pauses the timer's plant-dependent polling.
        /// </summary>
        internal Plant m_currentPlant = null;
        /// <summary>
        /// Keyed by group handle. OnDataChangedReceived looks pushed values up here under the
        /// instance lock; a plant close clears it.
        /// </summary>
        internal Dictionary<int, OPCGroup> m_ScadaGroups;

        UserControl CurrentPage = null;
        /// <summary>
        /// Set by a successful login and cleared by a successful logout. GetSynopticItemEntities
        /// and EndChangeCredentialCompleted read it without a null check.
        /// </summary>
        public UserDescriptor CurrentUser = null;

        public bool Connected
        {
            get
            {
                return m_connected;
            }
        }

        public Plant CurrentPlant
        {
            get
            {
                return m_currentPlant;
            }
        }

        /// <summary>
        /// Returns the live list, not a copy; BeginBrowsePlants clears it, so references held by
        /// callers change with it.
        /// </summary>
        public List<Plant> BrowsedPlants
        {
            get
            {
                return m_plants;
            }
        }

        /// <summary>
        /// Creates a Grid holding a Viewbox that stretches to fill the host, makes it the root
        /// visual, then builds the engine, which shows the logon page.
        /// </summary>
        public static UIEngine Run(Application app)
        {
            
            Grid grid = new Grid();
            Viewbox UIcontainer = new Viewbox();
            UIcontainer.HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch;
            UIcontainer.VerticalAlignment = VerticalAlignment.Stretch;
            UIcontainer.Stretch = System.Windows.Media.Stretch.Fill;

            grid.HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch;
            grid.VerticalAlignment = VerticalAlignment.Stretch;
            grid.Children.Add(UIcontainer);

            app.RootVisual = grid;

                return new UIEngine(app, UIcontainer);
        }

        /// <summary>
        /// Switches alarm polling between every fifth timer tick and every tick.
        /// </summary>
        public void AlarmSpeedUp(bool quickmode)
        {
            m_alarmQuickMode = quickmode;
        }

        /// <summary>
        /// Skipped while an earlier request is still pending, so fast polling cannot stack
        /// requests.
        /// </summary>
        public void GetAlarms()
        {
            if (!m_readingAlarms)
            {
                m_readingAlarms = true;
                m_ServiceProxy.GetAlarmsCompleted += new EventHandler<GetAlarmsCompletedEventArgs>(EndGetAlarms);
                m_ServiceProxy.GetAlarmsAsync();
            }
        }
        /// <summary>
        /// The busy flag is cleared before anything else, so the next poll is allowed even after an
        /// error.
        /// </summary>
        void EndGetAlarms(object sender, GetAlarmsCompletedEventArgs e)
        {
            m_readingAlarms = false;
            m_ServiceProxy.GetAlarmsCompleted -= new EventHandler<GetAlarmsCompletedEventArgs>(EndGetAlarms);
            if (e.Error == null && e.Result == ServiceResult.Success)
            {
                // The list is built only when someone is subscribed, since nobody would receive it
                // otherwise.
                if (AlarmsReadCompleted != null)
                {
                    List<AlarmDescriptor> alarms = new List<AlarmDescriptor>();
                    foreach (AlarmDescriptor desc in e.alarms)
                    {
                        alarms.Add(desc);
                    }
                    AlarmsReadCompleted(this, new AlarmsReadCompletedEventArgs(alarms,true));
                }
            }
            else
            {
                if (AlarmsReadCompleted != null) AlarmsReadCompleted(this, new AlarmsReadCompletedEventArgs(null, false));
            }
        }

        public void LoadAlarmsConfiguration()
        {
            m_ServiceProxy.LoadAlarmsConfigurationCompleted += new EventHandler<ScadaServices.LoadAlarmsConfigurationCompletedEventArgs>(EndLoadAlarmsConfigurationCompleted);
            m_ServiceProxy.LoadAlarmsConfigurationAsync();
        }

        /// <summary>
        /// Alarm and recipient lists are both copied into Lists; on failure the event carries nulls
        /// and false.
        /// </summary>
        void EndLoadAlarmsConfigurationCompleted(object sender, ScadaServices.LoadAlarmsConfigurationCompletedEventArgs e)
        {
            m_ServiceProxy.LoadAlarmsConfigurationCompleted -= new EventHandler<ScadaServices.LoadAlarmsConfigurationCompletedEventArgs>(EndLoadAlarmsConfigurationCompleted);
            if (e.Error == null && e.Result == ServiceResult.Success)
            {
                if (LoadAlarmsConfigurationCompleted != null)
                {
                    List<AlarmConfigDescriptor> alarms = new List<AlarmConfigDescriptor>();
                    foreach (AlarmConfigDescriptor desc in e.alarms)
                    {
                        alarms.Add(desc);
                    }
                    List<RecipientDescriptor> recipients = new List<RecipientDescriptor>();
                    foreach (RecipientDescriptor desc in e.recipients)
                    {
                        recipients.Add(desc);
                    }
                    LoadAlarmsConfigurationCompleted(this, new LoadAlarmsConfigurationCompletedEventArgs(alarms, recipients, true));
                }
            }
            else
            {
                if (LoadAlarmsConfigurationCompleted != null) LoadAlarmsConfigurationCompleted(this, new LoadAlarmsConfigurationCompletedEventArgs(null, null, false));
            }
        }

        /// <summary>
        /// The client request ID is sent both as an argument and as the call's user state; the user
        /// state is what the completion uses to find its handler. A duplicate pending ID throws
        /// from Add before any call is made.
        /// </summary>
        public void BeginBrowseDataLogger(int ClientRequestID)
        {
            lock (this)
            {
                EventHandler<BrowseDataLoggerCompletedEventArgs> handler = new EventHandler<BrowseDataLoggerCompletedEventArgs>(EndBrowseDataLogger);

                m_browsetrenddelegates.Add(ClientRequestID, handler);
                m_ServiceProxy.BrowseDataLoggerCompleted += handler;
                m_ServiceProxy.BrowseDataLoggerAsync(ClientRequestID, ClientRequestID);
            }
        }
        /// <summary>
        /// The user state is cast back to the int ID, and the handler stored for it is detached and
        /// forgotten before the result is raised.
        /// </summary>
        void EndBrowseDataLogger(object sender, BrowseDataLoggerCompletedEventArgs e)
        {
            lock (this)
            {
                int requestID = (int)e.UserState;
                if (m_browsetrenddelegates.ContainsKey(requestID))
                {
                    m_ServiceProxy.BrowseDataLoggerCompleted -= m_browsetrenddelegates[requestID];
                    m_browsetrenddelegates.Remove(requestID);
                }

                if (e.Error == null && e.Result == ServiceResult.Success)
                {
                    // On success the ID comes from the server's echo; on failure from the user
                    // state, since the reply fields may not be readable.
                    if (BrowseDataLoggerCompleted != null) BrowseDataLoggerCompleted(this, new BrowseDataLogger2CompletedEventArgs(true, new List<OPCNetElementDescriptor>(e.items),new List<TrendDescriptor>(e.trends), e.oclientRequestID));
                }
                else
                {
                    if (BrowseDataLoggerCompleted != null) BrowseDataLoggerCompleted(this, new BrowseDataLogger2CompletedEventArgs(false, null, null, requestID));
                }
            }
        }

        /// <summary>
        /// Same ID-keyed handler bookkeeping as the data-logger browse; the ID is passed twice,
        /// once to the server and once as user state.
        /// </summary>
        public void BeginQueryTrend(int clientRequestID, string name, QueryTrendDescriptor query)
        {
           lock (this)
           {
               EventHandler<QueryTrendCompletedEventArgs> handler = new EventHandler<QueryTrendCompletedEventArgs>(EndQueryTrend);
               m_querytrenddelegates.Add(clientRequestID, handler);
               m_ServiceProxy.QueryTrendCompleted += handler;
               m_ServiceProxy.QueryTrendAsync(clientRequestID, name, query, clientRequestID);
           }
        }

        /// <summary>
        /// Detaches the handler stored for this request's ID, then raises QueryTrendCompleted with
        /// either the server's record count and handle or a failure.
        /// </summary>
        void EndQueryTrend(object sender, QueryTrendCompletedEventArgs e)
        {
            lock (this)
            {
                int requestID = (int)e.UserState;
                if (m_querytrenddelegates.ContainsKey(requestID))
               {
                   m_ServiceProxy.QueryTrendCompleted -= m_querytrenddelegates[requestID];
                   m_querytrenddelegates.Remove(requestID);
               }
                if (e.Error == null && e.Result == ServiceResult.Success)
                {
                    if (QueryTrendCompleted != null) QueryTrendCompleted(this, new QueryTrendCompleted2EventArgs(true, e.records,e.serverID, e.oclientRequestID));
                }
                else
                {
                    // Reading a result field after a transport error throws in generated proxies,
                    // so serverID is taken from the reply only when Error is null.
                    if (QueryTrendCompleted != null) QueryTrendCompleted(this, new QueryTrendCompleted2EventArgs(false, 0, e.Error == null ? e.serverID : 0, requestID));
                }
            }
        }

        /// <summary>
        /// The five arrays are copied into ObservableCollections for the proxy call; all of them
        /// must be non-null, and the handler is attached before the copying starts.
        /// </summary>
        public void BeginModifyTrend(string trendName, int sampletime, string description, int cachesize, int CacheMode, bool deletetrend, bool[] changed, string[] ItemIDs, double[] ValueFilters, bool[] isDigital, bool[] isTrigger)
        {
            m_ServiceProxy.ModifyTrendCompleted += new EventHandler<ScadaServices.ModifyTrendCompletedEventArgs>(m_ServiceProxy_ModifyTrendCompleted);
            ObservableCollection<bool> changed2 = new ObservableCollection<bool>();
            for (int t = 0; t < changed.Length; t++) changed2.Add(changed[t]);
            ObservableCollection<string> itemids2 = new ObservableCollection<string>();
            for (int t = 0; t < ItemIDs.Length; t++) itemids2.Add(ItemIDs[t]);
            ObservableCollection<double> valuefilter2 = new ObservableCollection<double>();
            for (int t = 0; t < ValueFilters.Length; t++) valuefilter2.Add(ValueFilters[t]);
            ObservableCollection<bool> istrigger2 = new ObservableCollection<bool>();
            for (int t = 0; t < isTrigger.Length; t++) istrigger2.Add(isTrigger[t]);
            ObservableCollection<bool> isdigital2 = new ObservableCollection<bool>();
            for (int t = 0; t < isDigital.Length; t++) isdigital2.Add(isDigital[t]);

            m_ServiceProxy.ModifyTrendAsync(trendName, sampletime, description,cachesize,CacheMode,deletetrend,changed2,itemids2,valuefilter2,isdigital2,istrigger2);
        }

        /// <summary>
        /// Reports true only when the call succeeded and the server answered Success.
        /// </summary>
        void m_ServiceProxy_ModifyTrendCompleted(object sender, ScadaServices.ModifyTrendCompletedEventArgs e)
        {
            m_ServiceProxy.ModifyTrendCompleted -= new EventHandler<ScadaServices.ModifyTrendCompletedEventArgs>(m_ServiceProxy_ModifyTrendCompleted);
            if (e.Error == null && e.Result == ServiceResult.Success)
            {
                if (ModifyTrendCompleted != null) ModifyTrendCompleted(this, new ModifyTrendCompletedEventArgs(true));
            }
            else
            {
                if (ModifyTrendCompleted != null) ModifyTrendCompleted(this, new ModifyTrendCompletedEventArgs(false));
            }
        }


        /// <summary>
        /// The trend name is passed through unchanged; the result arrives as DeleteTrendCompleted.
        /// </summary>
        public void BeginDeleteTrend(string name)
        {
            m_ServiceProxy.DeleteTrendCompleted += new EventHandler<ScadaServices.DeleteTrendCompletedEventArgs>(m_ServiceProxy_DeleteTrendCompleted);
            m_ServiceProxy.DeleteTrendAsync(name);
        }

        void m_ServiceProxy_DeleteTrendCompleted(object sender, ScadaServices.DeleteTrendCompletedEventArgs e)
        {
            m_ServiceProxy.DeleteTrendCompleted -= new EventHandler<ScadaServices.DeleteTrendCompletedEventArgs>(m_ServiceProxy_DeleteTrendCompleted);
            if (e.Error == null && e.Result == ServiceResult.Success)
            {
                if (DeleteTrendCompleted != null) DeleteTrendCompleted(this, new DeleteTrendCompletedEventArgs(true));
            }
            else
            {
                if (DeleteTrendCompleted != null) DeleteTrendCompleted(this, new DeleteTrendCompletedEventArgs(false));
            }
        }

        /// <summary>
        /// Same ID-keyed bookkeeping as the other trend calls; serverID identifies the query result
        /// to download, and the client ID travels as both argument and user state.
        /// </summary>
        public void BeginDownloadTrend(int clientRequestID, int serverID)
        {
            lock (this)
            {
                EventHandler<ScadaServices.DownloadTrendCompletedEventArgs> handler = new EventHandler<ScadaServices.DownloadTrendCompletedEventArgs>(EndBeginDownloadTrend);
                m_downloadtrenddelegates.Add(clientRequestID, handler);
                m_ServiceProxy.DownloadTrendCompleted += handler;
                m_ServiceProxy.DownloadTrendAsync(clientRequestID,serverID, clientRequestID);
            }
        }

        /// <summary>
        /// Detaches this request's handler and raises DownloadTrendCompleted with the data and end
        /// flag or a failure.
        /// </summary>
        void EndBeginDownloadTrend(object sender, ScadaServices.DownloadTrendCompletedEventArgs e)
        {
            lock (this)
            {
                int requestID = (int)e.UserState;
                if (m_downloadtrenddelegates.ContainsKey(requestID))
                {
                    m_ServiceProxy.DownloadTrendCompleted -= m_downloadtrenddelegates[requestID];
                    m_downloadtrenddelegates.Remove(requestID);
                }

                if (e.Error == null && e.Result == ServiceResult.Success)
                {
                    if (DownloadTrendCompleted != null) DownloadTrendCompleted(this, new DownloadTrendCompletedEventArgs(true,e.EndData,e.data, e.oclientRequestID));
                }
                else
                {
                    // The end flag is read only when no transport error occurred, since reading it
                    // after an error throws.
                    if (DownloadTrendCompleted != null) DownloadTrendCompleted(this, new DownloadTrendCompletedEventArgs(false,e.Error == null && e.EndData,null, requestID));
                }
            }
        }
        public void BeginGetChannelsStatus()
        {
            m_ServiceProxy.GetChannelsStatusCompleted += new EventHandler<ScadaServices.GetChannelsStatusCompletedEventArgs>(m_ServiceProxy_GetChannelsStatusCompleted);
            m_ServiceProxy.GetChannelsStatusAsync();
        }
        /// <summary>
        /// The channel list is copied only when someone is subscribed; failure gives false and
        /// null.
        /// </summary>
        void m_ServiceProxy_GetChannelsStatusCompleted(object sender, ScadaServices.GetChannelsStatusCompletedEventArgs e)
        {
            m_ServiceProxy.GetChannelsStatusCompleted -= new EventHandler<ScadaServices.GetChannelsStatusCompletedEventArgs>(m_ServiceProxy_GetChannelsStatusCompleted);
            if (e.Error == null && e.Result == ServiceResult.Success)
            {
                if (GetChannelsStatusCompleted != null)
                {
                    List<ChannelStatusDescriptor> list = new List<ChannelStatusDescriptor>();
                    foreach (ChannelStatusDescriptor ncs in e.channels)
                    {
                        list.Add(ncs);
                    }
                    GetChannelsStatusCompleted(this, new GetChannelsStatusCompletedEventArgs(true, list));
                }
            }
            else
            {
                if (GetChannelsStatusCompleted != null) GetChannelsStatusCompleted(this, new GetChannelsStatusCompletedEventArgs(false,null));
            }
        }

        /// <summary>
        /// The channel name goes to the server unchanged; the result arrives as
        /// ResetChannelStatisticsCompleted.
        /// </summary>
        public void ResetChannelStatistics(string channelname)
        {
            m_ServiceProxy.ResetChannelStatisticsCompleted += new EventHandler<ScadaServices.ResetChannelStatisticsCompletedEventArgs>(m_ServiceProxy_ResetChannelStatisticsCompleted);
            m_ServiceProxy.ResetChannelStatisticsAsync(channelname);
        }

        void m_ServiceProxy_ResetChannelStatisticsCompleted(object sender, ScadaServices.ResetChannelStatisticsCompletedEventArgs e)
        {
            m_ServiceProxy.ResetChannelStatisticsCompleted -= new EventHandler<ScadaServices.ResetChannelStatisticsCompletedEventArgs>(m_ServiceProxy_ResetChannelStatisticsCompleted);
            if (e.Error == null && e.Result == ServiceResult.Success)
            {
                if (ResetChannelStatisticsCompleted != null)
                {
                    ResetChannelStatisticsCompleted(this, new ResetChannelStatisticsCompletedEventArgs(true));
                }
            }
            else
            {
                if (ResetChannelStatisticsCompleted != null)
                {
                    ResetChannelStatisticsCompleted(this, new ResetChannelStatisticsCompletedEventArgs(false));
                }
            }
        }

        public void BeginGetSchedulersAndTimeData()
        {
            m_ServiceProxy.GetSchedulersAndTimeDataCompleted += new EventHandler<ScadaServices.GetSchedulersAndTimeDataCompletedEventArgs>(m_ServiceProxy_GetSchedulersAndTimeDataCompleted);
            m_ServiceProxy.GetSchedulersAndTimeDataAsync();
        }
        /// <summary>
        /// Copies schedulers, clocks and scheduler group names into Lists; all three are null on
        /// failure.
        /// </summary>
        void m_ServiceProxy_GetSchedulersAndTimeDataCompleted(object sender, ScadaServices.GetSchedulersAndTimeDataCompletedEventArgs e)
        {
            m_ServiceProxy.GetSchedulersAndTimeDataCompleted -= new EventHandler<ScadaServices.GetSchedulersAndTimeDataCompletedEventArgs>(m_ServiceProxy_GetSchedulersAndTimeDataCompleted);
            if (e.Error == null && e.Result == ServiceResult.Success)
            {
                if (GetSchedulersAndTimeDataCompleted != null)
                {
                    List<SchedulerEntityData> schedulerlist = new List<SchedulerEntityData>();
                    foreach (SchedulerEntityData sed in e.schedulers)
                    {
                        schedulerlist.Add(sed);
                    }
                    List<ClockEntityData> clocklist = new List<ClockEntityData>();
                    foreach (ClockEntityData sed in e.clocks)
                    {
                        clocklist.Add(sed);
                    }
                    List<string> names = new List<string>();
                    foreach (string sed in e.schedulergroupnames)
                    {
                        names.Add(sed);
                    }
                    GetSchedulersAndTimeDataCompleted(this, new GetSchedulersAndTimeDataCompletedEventArgs(true,names,schedulerlist,clocklist));
                    
                }
            }
            else
            {
                if (GetSchedulersAndTimeDataCompleted != null) GetSchedulersAndTimeDataCompleted(this, new GetSchedulersAndTimeDataCompletedEventArgs(false,null,null,null));
            }
        }
        
        /// <summary>
        /// Both lists are copied into ObservableCollections for the proxy call after the completion
        /// handler has been attached.
        /// </summary>
        public void SaveAlarmsConfiguration(List<AlarmConfigDescriptor> alarms, List<RecipientDescriptor> recipients)
        {
            m_ServiceProxy.SaveAlarmsConfigurationCompleted += new EventHandler<ScadaServices.SaveAlarmsConfigurationCompletedEventArgs>(EndSaveAlarmsConfigurationCompleted);
            ObservableCollection<AlarmConfigDescriptor> alarmsDesc = new ObservableCollection<AlarmConfigDescriptor>();
            ObservableCollection<RecipientDescriptor> recipDesc = new ObservableCollection<RecipientDescriptor>();
            foreach (AlarmConfigDescriptor desc in alarms) alarmsDesc.Add(desc);
            foreach (RecipientDescriptor desc in recipients) recipDesc.Add(desc);
            m_ServiceProxy.SaveAlarmsConfigurationAsync(alarmsDesc, recipDesc);
        }

        void EndSaveAlarmsConfigurationCompleted(object sender, ScadaServices.SaveAlarmsConfigurationCompletedEventArgs e)
        {
            m_ServiceProxy.SaveAlarmsConfigurationCompleted -= new EventHandler<ScadaServices.SaveAlarmsConfigurationCompletedEventArgs>(EndSaveAlarmsConfigurationCompleted);

            if (e.Error == null && e.Result == ServiceResult.Success)
            {
                if (SaveAlarmsConfigurationCompleted != null) SaveAlarmsConfigurationCompleted(this, new SaveAlarmsConfigurationCompletedEventArgs(true));
            }
            else
            {
                if (SaveAlarmsConfigurationCompleted != null) SaveAlarmsConfigurationCompleted(this, new SaveAlarmsConfigurationCompletedEventArgs(false));
            }
        }

        /// <summary>
        /// The alarms are copied into an ObservableCollection; the result comes back as a single
        /// flag through AcquireAlarmsCompleted.
        /// </summary>
        public void AcquireAlarms(List<AlarmDescriptor> alarms)
        {
            m_ServiceProxy.AcquireAlarmsCompleted += new EventHandler<ScadaServices.AcquireAlarmsCompletedEventArgs>(EndAcquireAlarms);
            ObservableCollection<AlarmDescriptor> alarmsDesc = new ObservableCollection<AlarmDescriptor>();
            foreach (AlarmDescriptor desc in alarms) alarmsDesc.Add(desc);
            m_ServiceProxy.AcquireAlarmsAsync(alarmsDesc);
        }

        void EndAcquireAlarms(object sender, ScadaServices.AcquireAlarmsCompletedEventArgs e)
        {
            m_ServiceProxy.AcquireAlarmsCompleted -= new EventHandler<ScadaServices.AcquireAlarmsCompletedEventArgs>(EndAcquireAlarms);

            if (e.Error == null && e.Result == ServiceResult.Success)
            {
                if (AcquireAlarmsCompleted != null) AcquireAlarmsCompleted(this, new AcquireAlarmsCompletedEventArgs(true));
            }
            else
            {
                if (AcquireAlarmsCompleted != null) AcquireAlarmsCompleted(this, new AcquireAlarmsCompletedEventArgs(false));
            }
        }

        /// <summary>
        /// As with acquire, but the reply carries one result per alarm.
        /// </summary>
        public void ResetAlarms(List<AlarmDescriptor> alarms)
        {
            m_ServiceProxy.ResetAlarmsCompleted += new EventHandler<ScadaServices.ResetAlarmsCompletedEventArgs>(EndResetAlarms);
            ObservableCollection<AlarmDescriptor> alarmsDesc = new ObservableCollection<AlarmDescriptor>();
            foreach (AlarmDescriptor desc in alarms) alarmsDesc.Add(desc);
            m_ServiceProxy.ResetAlarmsAsync(alarmsDesc);
        }

        void EndResetAlarms(object sender, ScadaServices.ResetAlarmsCompletedEventArgs e)
        {
            m_ServiceProxy.ResetAlarmsCompleted -= new EventHandler<ScadaServices.ResetAlarmsCompletedEventArgs>(EndResetAlarms);

            if (e.Error == null && e.Result == ServiceResult.Success)
            {
                // The array is sized from the server's result count, not from the list that was
                // sent.
                bool[] results = new bool[e.results.Count];
                int i = 0;
                foreach (bool b in e.results) results[i++] = b;
                if (ResetAlarmsCompleted != null) ResetAlarmsCompleted(this, new ResetAlarmsCompletedEventArgs(results));
            }
            else
            {
                if (ResetAlarmsCompleted != null) ResetAlarmsCompleted(this, new ResetAlarmsCompletedEventArgs(null));
            }
        }

        /// <summary>
        /// Returns false and does nothing when not connected; otherwise the list arrives through
        /// BrowsePlantCompleted.
        /// </summary>
        public bool BrowsePlants()
        {
            if (Connected)
            {
                BeginBrowsePlants();

                return true;
            }
            else
                return false;
        }
        /// <summary>
        /// The list is emptied at once, so BrowsedPlants stays empty while the request is pending
        /// and after a failure.
        /// </summary>
        public void BeginBrowsePlants()
        {
            m_plants.Clear();

            m_ServiceProxy.BrowsePlantsCompleted += new EventHandler<BrowsePlantsCompletedEventArgs>(EndBrowsePlants);
            m_ServiceProxy.BrowsePlantsAsync();
        }
        /// <summary>
        /// Each descriptor from the server is wrapped in a new Plant, replacing any Plant objects
        /// from an earlier browse.
        /// </summary>
        void EndBrowsePlants(object sender, BrowsePlantsCompletedEventArgs e)
        {
            m_ServiceProxy.BrowsePlantsCompleted -= new EventHandler<BrowsePlantsCompletedEventArgs>(EndBrowsePlants);
            if (e.Error == null)
            {
                if (e.Result == ServiceResult.Success)
                {
                    m_plants.Clear();
                    foreach (PlantDescriptor descriptor in e.plantsList)
                    {
                        Plant plant = new Plant(descriptor);
                        m_plants.Add(plant);
                    }


                    if (BrowsePlantCompleted != null) BrowsePlantCompleted(this, new BrowsePlantCompletedEventArgs(true));
                }
                else
                {
                    if (BrowsePlantCompleted != null) BrowsePlantCompleted(this, new BrowsePlantCompletedEventArgs(false));
                }
            }
            else
            {
                m_connected = false;
                if (ServiceDisconnected != null) ServiceDisconnected(this, new ServiceDisconnectedEventArgs());
            }
        }
        /// <summary>
        /// reloadresources starts true and is recomputed only when the local ReloadResources flag
        /// is false: the download is forced when the server version is newer than the cached one.
        /// Example: server 7 and cache 5 reload, server 7 and cache 7 do not. Returns false when
        /// not connected or the name is not in the browsed list.
        /// </summary>
        public bool OpenPlant(string plantname,out bool reloadresources)

        {
            reloadresources = true;
            if (Connected)
            {
                foreach (Plant plant in m_plants)
                {
                    if (plant.ApplicationName == plantname)
                    {
                        if (!RuntimeHelper.UIEngine.m_LocalSettings.ReloadResources)
                        {
                            // check version
                            int version = LoadPlantVersion(plant);

                            // LoadPlantVersion returns 0 with no cache, so any positive server
                            // version forces a download.
                            if ( plant.PlantDescriptor.Version > version)
                                reloadresources = true;
                            else
                                reloadresources = false;
                        }
                        bool reload = reloadresources;
                        BeginOpenPlant(plant, reload);
                        
                        return true;
                    }
                }
                return false;
            }
            else
                return false;
        }

        public void ClosePlantSpecialized()
        {

        }

        /// <summary>
        /// The current plant is cleared before the request, and the Plant travels as user state so
        /// EndOpenPlant knows which one to install.
        /// </summary>
        public void BeginOpenPlant(Plant plant, bool reloadresources)
        {
            m_currentPlant = null;
            m_ServiceProxy.OpenPlantCompleted += new EventHandler<ScadaServices.OpenPlantCompletedEventArgs>(EndOpenPlant);
            m_ServiceProxy.OpenPlantAsync(plant.ApplicationName, reloadresources, plant);
        }
        /// <summary>
        /// On success the plant becomes current, its assembly is loaded from the download or the
        /// cache, and every type that qualifies as a synoptic is turned into a Synoptic. A
        /// transport error marks the engine disconnected instead of raising OpenPlantCompleted.
        /// </summary>
        void EndOpenPlant(object sender, ScadaServices.OpenPlantCompletedEventArgs e)
        {
            m_ServiceProxy.OpenPlantCompleted -= new EventHandler<ScadaServices.OpenPlantCompletedEventArgs>(EndOpenPlant);
            if (e.Error == null)
            {
                Plant plant = (Plant)e.UserState;
                // The configuration from the reply is stored on the plant before the result is
                // checked.
                plant.Configuration = e.plantconfiguration;
                if (e.Result == ServiceResult.Success)
                {
                    m_currentPlant = plant;

                    // A null package means the server sent none, so the cached copy is used. An
                    // empty or missing cache sets ReloadResources so the next open downloads
                    // again.
                    byte[] stream = e.XAPFile;
                    if (e.XAPFile == null)
                    {
                        // No package downloaded: check if we have something in isolated storage
                        stream = LoadPlantLocal(plant);
                        if (stream == null || stream.Length <= 0)
                            RuntimeHelper.UIEngine.m_LocalSettings.ReloadResources = true;
                    }

                    if (stream != null)
                    {

                        try
                        {
                            // The package bytes are read as a zip resource stream, and the file
                            // named after the application with a .dll extension is pulled out of
                            // it.
                            StreamResourceInfo info = new StreamResourceInfo(new System.IO.MemoryStream(stream, false), null);
                            // Resources cannot be referenced by a stream..use a UI element
                            StreamResourceInfo info2 = Application.GetResourceStream(info, new Uri(m_currentPlant.ApplicationName + ".dll", UriKind.Relative));
                            // Load the assembly.

                            AssemblyPart asmPart = new AssemblyPart();
                            // Loads the extracted assembly into the running application so its
                            // types can be instantiated by reflection.
                            System.Reflection.Assembly assembly = asmPart.Load(info2.Stream);

                            m_currentPlant.ApplicationAssembly = assembly;

                            // download compleded successfully -> save it in isolated storage
                            if (SavePlantLocal(plant, stream))
                            {
                                // A successful cache write clears ReloadResources, so the next
                                // OpenPlant compares versions instead of always downloading. The
                                // package is written back even when it came from the cache.
                                RuntimeHelper.UIEngine.m_LocalSettings.ReloadResources = false;
                                RuntimeHelper.UIEngine.SaveLocalSettings();
                            }
                            else
                            {
                                RuntimeHelper.UIEngine.m_LocalSettings.ReloadResources = true;
                                RuntimeHelper.UIEngine.SaveLocalSettings();
                            }
                        }
                        catch (Exception exc)
                        {
                            // A load failure shows the message, forces a download next time and
                            // reports failure with the second flag true, the same shape as a
                            // license refusal.
                            Controls.MessageBox.Show(exc.Message, "SelriVo", Controls.MessageBox.MessageBoxButtons.OK, Controls.MessageBox.MessageBoxIcons.Error);
                            RuntimeHelper.UIEngine.m_LocalSettings.ReloadResources = true;
                            RuntimeHelper.UIEngine.SaveLocalSettings();
                            if (OpenPlantCompleted != null) OpenPlantCompleted(this, new OpenPlantCompletedEventArgs(false, true, ((Plant)e.UserState).ApplicationName));
                            return;
                        }
                    }

                    // Reached when no package was available from either source and the plant
                    // carries no assembly.
                    if (m_currentPlant.ApplicationAssembly == null)
                    {
                        if (OpenPlantCompleted != null) OpenPlantCompleted(this, new OpenPlantCompletedEventArgs(false, false, ((Plant)e.UserState).ApplicationName));
                        return;
                    }

                    // The synoptic list is rebuilt from the assembly on every successful open.
                    m_currentPlant.Synoptics.Clear();

                    // Loop through each type in the Assembly using GetTypes();
                    Type[] types = null;
                    try
                    {
                        // A type that fails to load ends the open with an error message, using the
                        // same failure flags as a failed assembly load.
                        types = m_currentPlant.ApplicationAssembly.GetTypes();
                    }
                    catch (ReflectionTypeLoadException ex)
                    {
                        Controls.MessageBox.Show(ex.Message, "SelriVo", Controls.MessageBox.MessageBoxButtons.OK, Controls.MessageBox.MessageBoxIcons.Error);
                        System.Console.WriteLine(ex.Message);
                        if (OpenPlantCompleted != null) OpenPlantCompleted(this, new OpenPlantCompletedEventArgs(false, true, ((Plant)e.UserState).ApplicationName));
                        return;
                    }

                    // A type counts as a synoptic when its full name contains "SelriVo." plus the
                    // application name and its direct base type is SynopticCanvas. Example:
                    // application Line1 gives "SelriVo.Line1", and because the test is Contains,
                    // types under "SelriVo.Line10" match as well.
                    string ns = "SelriVo." + m_currentPlant.ApplicationName;

                    foreach (Type t in types)
                    {
                        if (t.FullName.Contains(ns) && t.BaseType.FullName == "SelriVo.Icons.SynopticCanvas")
                        {
                            try
                            {
                                // The synoptic is named after the type's short name, which is the
                                // name GetSynoptic and OpenSynoptic look it up by.
                                Synoptic Synoptic = new Synoptic(t.Name);
                                Synoptic.SynopticType = t;


                                // A type that cannot be instantiated is left out silently.
                                // OpenSynoptic later creates a fresh instance anyway.
                                Synoptic.UserInterface = m_currentPlant.ApplicationAssembly.CreateInstance(Synoptic.SynopticType.FullName) as Canvas;
                                m_currentPlant.Synoptics.Add(Synoptic);
                            }
                            catch
                            {
                            }
                        }
                    }

                    // Sorting uses the Synoptic type's own comparison, so callers see the
                    // synoptics in that order.
                    m_currentPlant.Synoptics.Sort();

                    if (OpenPlantCompleted != null) OpenPlantCompleted(this, new OpenPlantCompletedEventArgs(true, false, m_currentPlant.ApplicationName));
                }
                else if (e.Result == ServiceResult.LicenseLimit)
                {
                    if (OpenPlantCompleted != null) OpenPlantCompleted(this, new OpenPlantCompletedEventArgs(false, true, ((Plant)e.UserState).ApplicationName));
                }
                else
                {
                    if (OpenPlantCompleted != null) OpenPlantCompleted(this, new OpenPlantCompletedEventArgs(false, false, ((Plant)e.UserState).ApplicationName));
                }
            }
            else
            {
                m_connected = false;
                if (ServiceDisconnected != null) ServiceDisconnected(this, new ServiceDisconnectedEventArgs());
            }


        }

        /// <summary>
        /// Reads the cached package file named after the application with a .zip extension. In the
        /// browser under Safari isolated storage is skipped and null returned, and a missing or
        /// unreadable file also gives null because the exception is swallowed.
        /// </summary>
        byte[] LoadPlantLocal(Plant plant)
        {
            if (!Application.Current.IsRunningOutOfBrowser)
            {
                if (HtmlPage.BrowserInformation.ProductName.ToUpper() == "SAFARI")
                {
                    return null;
                }
            }
            byte[] buffer = null;
            using (IsolatedStorageFile appStorage = IsolatedStorageFile.GetUserStoreForApplication())
            {
                IsolatedStorageFileStream isfs = null;
                try
                {
                    isfs = new IsolatedStorageFileStream(plant.ApplicationName + ".zip", System.IO.FileMode.Open, appStorage);
                    buffer = new byte[isfs.Length];
                    isfs.Read(buffer, 0, buffer.Length);
                }
                catch (Exception)
                {
                }
                finally
                {
                    if (isfs != null) isfs.Close();
                }
            }
            return buffer;
        }

        /// <summary>
        /// The cached version is the first four bytes of the application's .xml file read as an
        /// Int32 in machine byte order, matching what SavePlantLocal writes. It returns 0 when
        /// there is no file, the read fails, or the browser is Safari.
        /// </summary>
        int LoadPlantVersion(Plant plant)
        {
            if (!Application.Current.IsRunningOutOfBrowser)
            {
                if (HtmlPage.BrowserInformation.ProductName.ToUpper() == "SAFARI")
                {
                    return 0;
                }
            }
            byte[] buffer = null;
            using (IsolatedStorageFile appStorage = IsolatedStorageFile.GetUserStoreForApplication())
            {
                IsolatedStorageFileStream isfs = null;
                try
                {
                    isfs = new IsolatedStorageFileStream(plant.ApplicationName + ".xml", System.IO.FileMode.Open, appStorage);
                    buffer = new byte[4];
                    isfs.Read(buffer, 0, 4);
                    return BitConverter.ToInt32(buffer, 0);
                }
                catch (Exception)
                {
                }
                finally
                {
                    if (isfs != null) isfs.Close();
                }
            }
            return 0;
        }

        /// <summary>
        /// Writes the version file first and the package second; only the package write decides the
        /// result. If the package write fails after a new version was stored, the caller sets
        /// ReloadResources, and OpenPlant then ignores the version. Under Safari in the browser
        /// nothing is written and true is returned.
        /// </summary>
        bool SavePlantLocal(Plant plant, byte[] buffer)
        {
            if (!Application.Current.IsRunningOutOfBrowser)
            {
                if (HtmlPage.BrowserInformation.ProductName.ToUpper() == "SAFARI")
                {
                    return true;
                }
            }
            using (IsolatedStorageFile appStorage = IsolatedStorageFile.GetUserStoreForApplication())
            {
                IsolatedStorageFileStream isfs = null;
                try
                {
                    isfs = new IsolatedStorageFileStream(plant.ApplicationName + ".xml", System.IO.FileMode.Create, appStorage);
                    // BitConverter turns the int into exactly four bytes, the count
                    // LoadPlantVersion reads back.
                    isfs.Write(BitConverter.GetBytes(plant.PlantDescriptor.Version), 0, 4);
                }
                catch (Exception)
                {
                }
                finally
                {
                    if (isfs != null) isfs.Close();
                }
                try
                {
                    isfs = new IsolatedStorageFileStream(plant.ApplicationName + ".zip", System.IO.FileMode.Create, appStorage);
                    isfs.Write(buffer, 0, buffer.Length);
                    return true;
                }
                catch (Exception)
                {
                    return false;
                }
                finally
                {
                    if (isfs != null) isfs.Close();
                }

            }
            
        }


        /// <summary>
        /// Replaces whatever page is showing with a new logon page.
        /// </summary>
        internal void OpenLogon()
        {
            UILogon logon = new UILogon();
            LoadWindow(logon);
        }
        internal void OpenLogonWithRelogin(UserDescriptor user)
        {
            UILogon logon = new UILogon();
            LoadWindow(logon);
        }

        /// <summary>
        /// Replaces the current page with the restart page through the same LoadWindow path.
        /// </summary>
        public void OpenRestartWindow()
        {
            UIRestartApplication uirestart = new UIRestartApplication();
            LoadWindow(uirestart);
        }

        /// <summary>
        /// InitDesktop runs after LoadWindow, so the desktop is already in the container and laid
        /// out; the public UIDesktop field is set last.
        /// </summary>
        internal void OpenDesktop()
        {
            UIDesktop desktop = new UIDesktop();
            LoadWindow(desktop);
            desktop.InitDesktop();
            UIDesktop = desktop;
        }

        public UIDesktop UIDesktop;
        Viewbox m_UIContainer = null;

        /// <summary>
        /// The previous page is disposed only if it is a logon or desktop page; other page types
        /// are simply dropped. The new page is then sized for the current host through
        /// ResizeWindow.
        /// </summary>
        internal void LoadWindow(UserControl content)
        {
            // First of all dispose the page if needed
            if (CurrentPage != null && CurrentPage is UILogon) (CurrentPage as UILogon).Dispose();
            if (CurrentPage != null && CurrentPage is UIDesktop) (CurrentPage as UIDesktop).Dispose();
            CurrentPage = content;
            content.HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch;
            content.VerticalAlignment = VerticalAlignment.Stretch;

            // Destroy the container
            m_UIContainer.Child = null;
            m_UIContainer.Child = content;

            // Host resizes are routed to ResizeWindow through the EventHandler overload of
            // Content_Resized.
            Application.Current.Host.Content.Resized += new EventHandler(Content_Resized);

            // The page is laid out before ResizeWindow reads the container's child and sets its
            // size.
            content.UpdateLayout();
            ResizeWindow();
        }

        /// <summary>
        /// Both overloads only call ResizeWindow; the EventHandler one matches the host's Resized
        /// event.
        /// </summary>
        internal void Content_Resized(object sender, SizeChangedEventArgs e)
        {
            ResizeWindow();
        }

        internal void Content_Resized(object sender, EventArgs e)
        {
            ResizeWindow();
        }

        /// <summary>
        /// Resizes the application with the content.
        /// Autoresizing is made by maintaining aspect ratio of 16:10
        /// </summary>
        internal void ResizeWindow()
        {
            // The page is sized so its own aspect equals the host's, with one side pinned to 1280
            // wide or 800 high; the Fill viewbox then scales it without distortion.
            UserControl content = (UserControl)m_UIContainer.Child;

            double ratio = Application.Current.Host.Content.ActualWidth / Application.Current.Host.Content.ActualHeight;

            if (content == null) return;
            

            double ar = 1.6;

           m_UIContainer.UpdateLayout();
           if (ratio >= ar)
           {
               // Example: a 1920x1080 host gives a ratio of about 1.78, which is at least 1.6, so
               // the page becomes 1280 by 800 times 1.6 over 1.78, which is 720. With a host
               // height of 0 the ratio is infinite and the height becomes 0.
               content.Height = 800d * ar / ratio;
               content.Width = 1280;
           }
           else
           {
               // Example: a 1024x768 host gives a ratio of about 1.33, below 1.6, so the page
               // becomes 1280 times 1.33 over 1.6, about 1067 wide, by 800 high, again matching
               // the host's shape.
               content.Width = 1280 * ratio /ar ;
               content.Height = 800d;
           }

           m_UIContainer.Child = content;
            m_UIContainer.UpdateLayout();
       

        }


        /// <summary>
        /// Runs once a second. With a plant open it refreshes the session every 23rd tick and polls
        /// alarms every fifth tick when someone is subscribed, or every tick in quick mode
        /// regardless of subscribers. TimerTick is raised every fifth tick in all cases. The
        /// counter starts at 0 and grows last, so the first tick fires all of these.
        /// </summary>
        void m_OperationsTimer_Tick(object sender, EventArgs e)
        {
            if (m_ServiceProxy != null && m_connected == true)
            {
                // A proxy that is no longer Opened only clears m_connected here; no event is
                // raised, so the UI learns of it from its next failing call.
                if (m_ServiceProxy.State == System.ServiceModel.CommunicationState.Opened)
                {

                    if (RuntimeHelper.UIEngine.CurrentPlant != null)
                    {
                        if (m_TimeoutCounter % 23 == 0)
                            RefreshSessionWithStates();

                        // Each 5 seconds check for alarms
                        if (!m_alarmQuickMode)
                        {
                            if (m_TimeoutCounter % 5 == 0 && AlarmsReadCompleted != null)
                            {
                                GetAlarms();
                            }
                        }
                        else
                        {
                            GetAlarms();
                        }
                    }
                }
                else
                {
                    m_connected = false;
                }
            }
            if (m_TimeoutCounter % 5 == 0 && TimerTick != null) TimerTick(this, new EventArgs());
            m_TimeoutCounter++;
        }
        /// <summary>
        /// Rebuilt by every BeginConnectingToService. Every Begin method dereferences it without a
        /// check, so they need a connection first.
        /// </summary>
        internal ScadaServicesClient m_ServiceProxy = null;

        /// <summary>
        /// Handles values pushed by the server. clientHandles and values are parallel lists read by
        /// index; handles the group does not know are skipped, and the group is notified once with
        /// all the items that changed. A reply with an error or an unknown group handle is ignored.
        /// </summary>
        void OnDataChangedReceived(object sender, DataChangedReceivedEventArgs e)
        {
            if (e.Error == null)
            {
                lock (this)
                {
                    if (m_ScadaGroups.ContainsKey(e.groupHandle))
                    {
                        OPCGroup group = m_ScadaGroups[e.groupHandle];
                        List<OPCItem> changedItems = new List<OPCItem>();
                        for (int i = 0; i < e.clientHandles.Count; i++)
                        {
                            OPCItem item = group.GetItem(e.clientHandles[i]);
                            if (item != null)
                            {
                                // The service's quality value is converted to the OPC quality enum
                                // by its underlying value.
                                item.SetValue(e.values[i].Value, (SelriVo.IO.OPCNet.Quality)e.values[i].Quality, e.values[i].Timestamp);
                                changedItems.Add(item);
                            }
                        }
                        if (changedItems.Count > 0) group.PerformDataChanged(changedItems);
                    }
                }
            }
        }

        /// <summary>
        /// Locks the instance while bumping the static counter, so successive calls return 0, 1, 2
        /// and so on; callers use these as client request IDs for the trend calls.
        /// </summary>
        public int GetUniqueIDRequest()
        {
            lock (this)
            {
                return m_UniqueIDRequest++;
            }
        }

        /// <summary>
        /// Any exception from the save is swallowed, so a settings save cannot interrupt the login
        /// or plant-open paths that call it.
        /// </summary>
        internal void SaveLocalSettings()
        {
            lock (this)
            {
                try
                {
                    LocalSettings.Save("Localsettings.xml", m_LocalSettings);
                }
                catch { }
            }
        }

        /// <summary>
        /// Returns false and does nothing when not connected; the result arrives through
        /// UserUnlogged.
        /// </summary>
        public bool Logout()
        {
            if (Connected)
            {
                BeginLogout();

                return true;
            }
            else
                return false;
        }





        void BeginLogout()
        {
            m_ServiceProxy.LogoutCompleted += new EventHandler<LogoutCompletedEventArgs>(m_ServiceProxy_LogoutCompleted);
            m_ServiceProxy.LogoutAsync();
        }

        /// <summary>
        /// CurrentUser is cleared only when the server confirms; a refusal keeps the user logged
        /// in, and a transport error marks the engine disconnected.
        /// </summary>
        void m_ServiceProxy_LogoutCompleted(object sender, LogoutCompletedEventArgs e)
        {
            m_ServiceProxy.LogoutCompleted -= new EventHandler<LogoutCompletedEventArgs>(m_ServiceProxy_LogoutCompleted);
            if (e.Error == null)
            {
                if (e.Result == ServiceResult.Success)
                {
                    CurrentUser = null;
                    if (UserUnlogged != null) UserUnlogged(this, new UserUnloggedEventArgs(true));
                }
                else
                {
                    if (UserUnlogged != null) UserUnlogged(this, new UserUnloggedEventArgs(false));
                }
            }
            else
            {
                m_connected = false;
                if (ServiceDisconnected != null) ServiceDisconnected(this, new ServiceDisconnectedEventArgs());
            }
        }

        /// <summary>
        /// Always returns true and does not check Connected. The new credentials wait in
        /// m_usertemporary until the reply, and CurrentUser must still be set when it arrives.
        /// </summary>
        public bool ChangeCredentials(string username, string password,string newusername,string newpassword)
        {
            m_usertemporary.UserName = newusername;
            m_usertemporary.Password = newpassword;
            m_ServiceProxy.ChangeCredentialCompleted += new EventHandler<ChangeCredentialCompletedEventArgs>(EndChangeCredentialCompleted);
            m_ServiceProxy.ChangeCredentialAsync(username,password,newusername,newpassword);
            return true;
        }
        /// <summary>
        /// On success the current user takes the new name and password; every other outcome maps to
        /// one of the Errors values and leaves CurrentUser unchanged.
        /// </summary>
        void EndChangeCredentialCompleted(object sender, ChangeCredentialCompletedEventArgs e)
        {
            m_ServiceProxy.ChangeCredentialCompleted -= new EventHandler<ChangeCredentialCompletedEventArgs>(EndChangeCredentialCompleted);
            if (e.Error == null)
            {
                if (e.Result == ServiceResult.Success)
                {
                    CurrentUser.Password = m_usertemporary.Password;
                    CurrentUser.UserName = m_usertemporary.UserName;
                    if (ChangeCredentialsCompleted != null)
                    {
                        if (ChangeCredentialsCompleted != null) ChangeCredentialsCompleted(this, new ChangeCredentialsCompletedEventArgs(ChangeCredentialsCompletedEventArgs.Errors.None));
                    }
                }
                else if (e.Result == ServiceResult.Duplicated)
                {
                    if (ChangeCredentialsCompleted != null) ChangeCredentialsCompleted(this, new ChangeCredentialsCompletedEventArgs(ChangeCredentialsCompletedEventArgs.Errors.DuplicatedUsername));
                }
                else if (e.Result == ServiceResult.BadFormat)
                {
                    if (ChangeCredentialsCompleted != null) ChangeCredentialsCompleted(this, new ChangeCredentialsCompletedEventArgs(ChangeCredentialsCompletedEventArgs.Errors.BadCredentials));
                }
                else if (e.Result == ServiceResult.UnknownUser)
                {
                    if (ChangeCredentialsCompleted != null) ChangeCredentialsCompleted(this, new ChangeCredentialsCompletedEventArgs(ChangeCredentialsCompletedEventArgs.Errors.Others));
                }
                else
                {
                    if (ChangeCredentialsCompleted != null) ChangeCredentialsCompleted(this, new ChangeCredentialsCompletedEventArgs(ChangeCredentialsCompletedEventArgs.Errors.Others));
                }
            }
            else
            {
                if (ChangeCredentialsCompleted != null) ChangeCredentialsCompleted(this, new ChangeCredentialsCompletedEventArgs(ChangeCredentialsCompletedEventArgs.Errors.Others));
            }
        }



        /// <summary>
        /// Filled from the client configuration and used as the endpoint of every proxy built
        /// afterwards.
        /// </summary>
        internal string m_ServiceAddress = "";

        /// <summary>
        /// Also reset in Init; BeginBrowsePlants clears it and EndBrowsePlants refills it.
        /// </summary>
        List<Plant> m_plants = new List<Plant>();

        /// <summary>
        /// Checks if there is only one plant in which to execute the GUI, to avoid going trhough the plant selection
        /// </summary>
        /// <returns></returns>
        public bool HasOnePlantOnly(ref string applicationID, ref string plantname)
        {
            // Both reference parameters are written only when exactly one plant was browsed;
            // otherwise they keep whatever the caller passed in.
            if (m_plants.Count == 1)
            {
                applicationID = m_plants[0].ApplicationName;
                plantname = m_plants[0].Name;
                return true;
            }
            return false;
        }

        /// <summary>
        /// The flag is passed through unchanged; events come back as EventsLogReadCompleted.
        /// </summary>
        public void GetEventsLog(bool allevents)
        {
            m_ServiceProxy.GetEventsLogCompleted += new EventHandler<GetEventsLogCompletedEventArgs>(EndGetEventsLog);
            m_ServiceProxy.GetEventsLogAsync(allevents);
        }
        /// <summary>
        /// The list is built only when someone is subscribed; failure gives null and false.
        /// </summary>
        void EndGetEventsLog(object sender, GetEventsLogCompletedEventArgs e)
        {
            m_ServiceProxy.GetEventsLogCompleted -= new EventHandler<GetEventsLogCompletedEventArgs>(EndGetEventsLog);
            if (e.Error == null && e.Result == ServiceResult.Success)
            {
                if (EventsLogReadCompleted != null)
                {
                    List<EventLogEntryDescriptor> events = new List<EventLogEntryDescriptor>();
                    foreach (EventLogEntryDescriptor desc in e.events)
                    {
                        events.Add(desc);
                    }
                    EventsLogReadCompleted(this, new EventsLogReadCompletedEventArgs(events, true));
                }
            }
            else
            {
                if (EventsLogReadCompleted != null) EventsLogReadCompleted(this, new EventsLogReadCompletedEventArgs(null, false));
            }
        }
        public void GetAlarmsLog()
        {
            m_ServiceProxy.GetAlarmsLogCompleted += new EventHandler<GetAlarmsLogCompletedEventArgs>(EndGetAlarmsLog);
            m_ServiceProxy.GetAlarmsLogAsync();
        }

        /// <summary>
        /// Copies the alarm log into a List for AlarmsLogReadCompleted.
        /// </summary>
        void EndGetAlarmsLog(object sender, GetAlarmsLogCompletedEventArgs e)
        {
            m_ServiceProxy.GetAlarmsLogCompleted -= new EventHandler<GetAlarmsLogCompletedEventArgs>(EndGetAlarmsLog);
            if (e.Error == null && e.Result == ServiceResult.Success)
            {
                if (AlarmsLogReadCompleted != null)
                {
                    List<AlarmLogEntryDescriptor> alarms = new List<AlarmLogEntryDescriptor>();
                    foreach (AlarmLogEntryDescriptor desc in e.alarms)
                    {
                        alarms.Add(desc);
                    }
                    AlarmsLogReadCompleted(this, new AlarmsLogReadCompletedEventArgs(alarms, true));
                }
            }
            else
            {
                if (AlarmsLogReadCompleted != null) AlarmsLogReadCompleted(this, new AlarmsLogReadCompletedEventArgs(null, false));
            }
        }

        /// <summary>
        /// The source string is passed through unchanged; the log for it comes back as
        /// AlarmLogReadCompleted.
        /// </summary>
        public void GetAlarmLog(string source)
        {
            m_ServiceProxy.GetAlarmLogCompleted += new EventHandler<GetAlarmLogCompletedEventArgs>(EndGetAlarmLog);
            m_ServiceProxy.GetAlarmLogAsync(source);
        }

        void EndGetAlarmLog(object sender, GetAlarmLogCompletedEventArgs e)
        {
            m_ServiceProxy.GetAlarmLogCompleted -= new EventHandler<GetAlarmLogCompletedEventArgs>(EndGetAlarmLog);
            if (e.Error == null && e.Result == ServiceResult.Success)
            {
                if (AlarmLogReadCompleted != null)
                {
                    List<AlarmLogEntryDescriptor> alarms = new List<AlarmLogEntryDescriptor>();
                    foreach (AlarmLogEntryDescriptor desc in e.alarms)
                    {
                        alarms.Add(desc);
                    }
                    AlarmLogReadCompleted(this, new AlarmLogReadCompletedEventArgs(alarms, true));
                }
            }
            else
            {
                if (AlarmLogReadCompleted != null) AlarmLogReadCompleted(this, new AlarmLogReadCompletedEventArgs(null, false));
            }
        }

        /// <summary>
        /// Sends the refresh without any completion handler, so its outcome is never observed.
        /// </summary>
        public void RefreshSession()
        {
            m_ServiceProxy.RefreshSessionAsync();

        }

        public void BeginGetServerClock()
        {
            m_ServiceProxy.GetServerClockCompleted += new EventHandler<ScadaServices.GetServerClockCompletedEventArgs>(m_ServiceProxy_GetServerClockCompleted);
            m_ServiceProxy.GetServerClockAsync();
        }
        /// <summary>
        /// Detaching by method group works like detaching with a new delegate, since both compare
        /// equal to the attached one.
        /// </summary>
        void m_ServiceProxy_GetServerClockCompleted(object sender, ScadaServices.GetServerClockCompletedEventArgs e)
        {
            m_ServiceProxy.GetServerClockCompleted -= m_ServiceProxy_GetServerClockCompleted;
            if (e.Error == null && e.Result == ServiceResult.Success)
            {
                if (GetServerClockCompleted != null)
                {
                    GetServerClockCompleted(this, new GetServerClockCompletedEventArgs(true,e.serverdatetime));
                }
            }
            else
            {
                if (GetServerClockCompleted != null)
                {
                    GetServerClockCompleted(this, new GetServerClockCompletedEventArgs(false, DateTime.MinValue));
                }
            }
        }

        /// <summary>
        /// Called by the timer every 23rd tick while a plant is open; the reply's maintenance flag
        /// is raised as PlantStateRead.
        /// </summary>
        public void RefreshSessionWithStates()
        {
            m_ServiceProxy.RefreshSessionWithStatesCompleted += new EventHandler<RefreshSessionWithStatesCompletedEventArgs>(m_ServiceProxy_RefreshSessionWithStatesCompleted);
            m_ServiceProxy.RefreshSessionWithStatesAsync();
        }
        
        /// <summary>
        /// The number of seconds goes to the server unchanged; the answer comes back through
        /// SetMaintenanceCompleted.
        /// </summary>
        public void BeginSetMaitenance(int seconds)
        {
            m_ServiceProxy.SetMaintenanceCompleted += new EventHandler<SetMaintenanceCompletedEventArgs>(m_ServiceProxy_SetMaintenanceCompleted);
            m_ServiceProxy.SetMaintenanceAsync(seconds);
        }

        /// <summary>
        /// A transport error raises no event at all; otherwise the event's flag is true only for
        /// ServiceResult.Success.
        /// </summary>
        void m_ServiceProxy_SetMaintenanceCompleted(object sender, SetMaintenanceCompletedEventArgs e)
        {
            m_ServiceProxy.SetMaintenanceCompleted -= m_ServiceProxy_SetMaintenanceCompleted;
            if (e.Error == null)
            {
                if (SetMaintenanceCompleted != null)
                {
                    SetMaintenanceCompleted(this, new SetMaintenanceCompleted2EventArgs(e.Result == ServiceResult.Success));
                }
            }
        }

        /// <summary>
        /// Failures are silent here: PlantStateRead is raised only for a successful reply.
        /// </summary>
        void m_ServiceProxy_RefreshSessionWithStatesCompleted(object sender, RefreshSessionWithStatesCompletedEventArgs e)
        {
            m_ServiceProxy.RefreshSessionWithStatesCompleted -= new EventHandler<RefreshSessionWithStatesCompletedEventArgs>(m_ServiceProxy_RefreshSessionWithStatesCompleted);
            if (e.Error == null && e.Result == ServiceResult.Success)
            {
                if (PlantStateRead != null)
                {
                    PlantStateRead(this, new PlantStateReadEventArgs(e.maintenance));
                }
            }
        }
    }
}
