// Per-operation XxxCompletedEventArgs of the ScadaServices proxy.
// Each reads the object array that the proxy's OnEndXxx method builds: the out values
// of EndXxx in order, then the ServiceResult.
namespace SelriVo.Runtime.ScadaServices {
    using System;
    using System.Collections.ObjectModel;

    public partial class CreateSessionCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public CreateSessionCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[0])); } }
    }

    public partial class RefreshSessionCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public RefreshSessionCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[0])); } }
    }

    public partial class RefreshSessionWithStatesCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public RefreshSessionWithStatesCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public bool maintenance { get { base.RaiseExceptionIfNecessary(); return ((bool)(this.results1[0])); } }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[1])); } }
    }

    public partial class LoginCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public LoginCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public UserDescriptor user { get { base.RaiseExceptionIfNecessary(); return ((UserDescriptor)(this.results1[0])); } }
        public LicenseDescriptor license { get { base.RaiseExceptionIfNecessary(); return ((LicenseDescriptor)(this.results1[1])); } }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[2])); } }
    }

    public partial class ChangeCredentialCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public ChangeCredentialCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[0])); } }
    }

    public partial class LogoutCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public LogoutCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[0])); } }
    }

    public partial class BrowsePlantsCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public BrowsePlantsCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public ObservableCollection<PlantDescriptor> plantsList { get { base.RaiseExceptionIfNecessary(); return ((ObservableCollection<PlantDescriptor>)(this.results1[0])); } }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[1])); } }
    }

    public partial class OpenPlantCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public OpenPlantCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public PlantConfiguration plantconfiguration { get { base.RaiseExceptionIfNecessary(); return ((PlantConfiguration)(this.results1[0])); } }
        public byte[] XAPFile { get { base.RaiseExceptionIfNecessary(); return ((byte[])(this.results1[1])); } }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[2])); } }
    }

    public partial class ClosePlantCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public ClosePlantCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[0])); } }
    }

    public partial class GetAlarmsCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public GetAlarmsCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public ObservableCollection<AlarmDescriptor> alarms { get { base.RaiseExceptionIfNecessary(); return ((ObservableCollection<AlarmDescriptor>)(this.results1[0])); } }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[1])); } }
    }

    public partial class SetMaintenanceCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public SetMaintenanceCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[0])); } }
    }

    public partial class LoadUsersConfigurationCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public LoadUsersConfigurationCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public ObservableCollection<UserDescriptor> users { get { base.RaiseExceptionIfNecessary(); return ((ObservableCollection<UserDescriptor>)(this.results1[0])); } }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[1])); } }
    }

    public partial class SaveUsersConfigurationCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public SaveUsersConfigurationCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public ObservableCollection<AddUserResult> results { get { base.RaiseExceptionIfNecessary(); return ((ObservableCollection<AddUserResult>)(this.results1[0])); } }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[1])); } }
    }

    public partial class LoadAlarmsConfigurationCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public LoadAlarmsConfigurationCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public ObservableCollection<AlarmConfigDescriptor> alarms { get { base.RaiseExceptionIfNecessary(); return ((ObservableCollection<AlarmConfigDescriptor>)(this.results1[0])); } }
        public ObservableCollection<RecipientDescriptor> recipients { get { base.RaiseExceptionIfNecessary(); return ((ObservableCollection<RecipientDescriptor>)(this.results1[1])); } }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[2])); } }
    }

    public partial class SaveAlarmsConfigurationCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public SaveAlarmsConfigurationCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[0])); } }
    }

    public partial class GetAlarmsLogCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public GetAlarmsLogCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public ObservableCollection<AlarmLogEntryDescriptor> alarms { get { base.RaiseExceptionIfNecessary(); return ((ObservableCollection<AlarmLogEntryDescriptor>)(this.results1[0])); } }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[1])); } }
    }

    public partial class GetAlarmLogCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public GetAlarmLogCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public ObservableCollection<AlarmLogEntryDescriptor> alarms { get { base.RaiseExceptionIfNecessary(); return ((ObservableCollection<AlarmLogEntryDescriptor>)(this.results1[0])); } }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[1])); } }
    }

    public partial class GetEventsLogCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public GetEventsLogCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public ObservableCollection<EventLogEntryDescriptor> events { get { base.RaiseExceptionIfNecessary(); return ((ObservableCollection<EventLogEntryDescriptor>)(this.results1[0])); } }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[1])); } }
    }

    public partial class AcquireAlarmsCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public AcquireAlarmsCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[0])); } }
    }

    public partial class ResetAlarmsCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public ResetAlarmsCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public ObservableCollection<bool> results { get { base.RaiseExceptionIfNecessary(); return ((ObservableCollection<bool>)(this.results1[0])); } }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[1])); } }
    }

    public partial class RemoveGroupCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public RemoveGroupCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[0])); } }
    }

    public partial class ExecuteCommandCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public ExecuteCommandCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public string output { get { base.RaiseExceptionIfNecessary(); return ((string)(this.results1[0])); } }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[1])); } }
    }

    public partial class CloseSessionCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public CloseSessionCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[0])); } }
    }

    public partial class BrowseDataLoggerCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public BrowseDataLoggerCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public ObservableCollection<OPCNetElementDescriptor> items { get { base.RaiseExceptionIfNecessary(); return ((ObservableCollection<OPCNetElementDescriptor>)(this.results1[0])); } }
        public ObservableCollection<TrendDescriptor> trends { get { base.RaiseExceptionIfNecessary(); return ((ObservableCollection<TrendDescriptor>)(this.results1[1])); } }
        public int oclientRequestID { get { base.RaiseExceptionIfNecessary(); return ((int)(this.results1[2])); } }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[3])); } }
    }

    public partial class QueryTrendCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public QueryTrendCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public int records { get { base.RaiseExceptionIfNecessary(); return ((int)(this.results1[0])); } }
        public int serverID { get { base.RaiseExceptionIfNecessary(); return ((int)(this.results1[1])); } }
        public int oclientRequestID { get { base.RaiseExceptionIfNecessary(); return ((int)(this.results1[2])); } }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[3])); } }
    }

    public partial class ModifyTrendCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public ModifyTrendCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[0])); } }
    }

    public partial class DownloadTrendCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public DownloadTrendCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public bool EndData { get { base.RaiseExceptionIfNecessary(); return ((bool)(this.results1[0])); } }
        public byte[] data { get { base.RaiseExceptionIfNecessary(); return ((byte[])(this.results1[1])); } }
        public int oclientRequestID { get { base.RaiseExceptionIfNecessary(); return ((int)(this.results1[2])); } }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[3])); } }
    }

    public partial class DeleteTrendCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public DeleteTrendCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[0])); } }
    }

    public partial class GetChannelsStatusCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public GetChannelsStatusCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public ObservableCollection<ChannelStatusDescriptor> channels { get { base.RaiseExceptionIfNecessary(); return ((ObservableCollection<ChannelStatusDescriptor>)(this.results1[0])); } }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[1])); } }
    }

    public partial class ResetChannelStatisticsCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public ResetChannelStatisticsCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[0])); } }
    }

    public partial class GetDiagnoticsCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public GetDiagnoticsCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public ServerDiagnostic serverdiagnostic { get { base.RaiseExceptionIfNecessary(); return ((ServerDiagnostic)(this.results1[0])); } }
        public ObservableCollection<ChannelStatusDescriptor> channels { get { base.RaiseExceptionIfNecessary(); return ((ObservableCollection<ChannelStatusDescriptor>)(this.results1[1])); } }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[2])); } }
    }

    public partial class GetServerClockCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public GetServerClockCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public DateTime serverdatetime { get { base.RaiseExceptionIfNecessary(); return ((DateTime)(this.results1[0])); } }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[1])); } }
    }

    public partial class GetSchedulersAndTimeDataCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results1;
        public GetSchedulersAndTimeDataCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results1 = results; }
        public ObservableCollection<string> schedulergroupnames { get { base.RaiseExceptionIfNecessary(); return ((ObservableCollection<string>)(this.results1[0])); } }
        public ObservableCollection<SchedulerEntityData> schedulers { get { base.RaiseExceptionIfNecessary(); return ((ObservableCollection<SchedulerEntityData>)(this.results1[1])); } }
        public ObservableCollection<ClockEntityData> clocks { get { base.RaiseExceptionIfNecessary(); return ((ObservableCollection<ClockEntityData>)(this.results1[2])); } }
        public ServiceResult Result { get { base.RaiseExceptionIfNecessary(); return ((ServiceResult)(this.results1[3])); } }
    }
}
