namespace SelriVo.Runtime.ScadaServices {
    
    
    /// <summary>
    /// Classe ScadaServicesClient generata dallo strumento System.ServiceModel.
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    public partial class ScadaServicesClient : System.ServiceModel.DuplexClientBase<IScadaServices>, IScadaServices {
        
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginCreateSessionDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndCreateSessionDelegate;
        private System.Threading.SendOrPostCallback onCreateSessionCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginRefreshSessionDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndRefreshSessionDelegate;
        private System.Threading.SendOrPostCallback onRefreshSessionCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginRefreshSessionWithStatesDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndRefreshSessionWithStatesDelegate;
        private System.Threading.SendOrPostCallback onRefreshSessionWithStatesCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginLoginDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndLoginDelegate;
        private System.Threading.SendOrPostCallback onLoginCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginChangeCredentialDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndChangeCredentialDelegate;
        private System.Threading.SendOrPostCallback onChangeCredentialCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginLogoutDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndLogoutDelegate;
        private System.Threading.SendOrPostCallback onLogoutCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginBrowsePlantsDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndBrowsePlantsDelegate;
        private System.Threading.SendOrPostCallback onBrowsePlantsCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginOpenPlantDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndOpenPlantDelegate;
        private System.Threading.SendOrPostCallback onOpenPlantCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginClosePlantDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndClosePlantDelegate;
        private System.Threading.SendOrPostCallback onClosePlantCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginGetAlarmsDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndGetAlarmsDelegate;
        private System.Threading.SendOrPostCallback onGetAlarmsCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginSetMaintenanceDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndSetMaintenanceDelegate;
        private System.Threading.SendOrPostCallback onSetMaintenanceCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginLoadUsersConfigurationDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndLoadUsersConfigurationDelegate;
        private System.Threading.SendOrPostCallback onLoadUsersConfigurationCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginSaveUsersConfigurationDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndSaveUsersConfigurationDelegate;
        private System.Threading.SendOrPostCallback onSaveUsersConfigurationCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginLoadAlarmsConfigurationDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndLoadAlarmsConfigurationDelegate;
        private System.Threading.SendOrPostCallback onLoadAlarmsConfigurationCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginSaveAlarmsConfigurationDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndSaveAlarmsConfigurationDelegate;
        private System.Threading.SendOrPostCallback onSaveAlarmsConfigurationCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginGetAlarmsLogDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndGetAlarmsLogDelegate;
        private System.Threading.SendOrPostCallback onGetAlarmsLogCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginGetAlarmLogDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndGetAlarmLogDelegate;
        private System.Threading.SendOrPostCallback onGetAlarmLogCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginGetEventsLogDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndGetEventsLogDelegate;
        private System.Threading.SendOrPostCallback onGetEventsLogCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginAcquireAlarmsDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndAcquireAlarmsDelegate;
        private System.Threading.SendOrPostCallback onAcquireAlarmsCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginResetAlarmsDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndResetAlarmsDelegate;
        private System.Threading.SendOrPostCallback onResetAlarmsCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginCreateGroupDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndCreateGroupDelegate;
        private System.Threading.SendOrPostCallback onCreateGroupCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginWriteDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndWriteDelegate;
        private System.Threading.SendOrPostCallback onWriteCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginRefreshGroupDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndRefreshGroupDelegate;
        private System.Threading.SendOrPostCallback onRefreshGroupCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginRemoveGroupDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndRemoveGroupDelegate;
        private System.Threading.SendOrPostCallback onRemoveGroupCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginRemoveGroupsDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndRemoveGroupsDelegate;
        private System.Threading.SendOrPostCallback onRemoveGroupsCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginSetGroupsDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndSetGroupsDelegate;
        private System.Threading.SendOrPostCallback onSetGroupsCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginExecuteCommandDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndExecuteCommandDelegate;
        private System.Threading.SendOrPostCallback onExecuteCommandCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginCloseSessionDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndCloseSessionDelegate;
        private System.Threading.SendOrPostCallback onCloseSessionCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginBrowseDataLoggerDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndBrowseDataLoggerDelegate;
        private System.Threading.SendOrPostCallback onBrowseDataLoggerCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginQueryTrendDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndQueryTrendDelegate;
        private System.Threading.SendOrPostCallback onQueryTrendCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginModifyTrendDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndModifyTrendDelegate;
        private System.Threading.SendOrPostCallback onModifyTrendCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginDownloadTrendDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndDownloadTrendDelegate;
        private System.Threading.SendOrPostCallback onDownloadTrendCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginDeleteTrendDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndDeleteTrendDelegate;
        private System.Threading.SendOrPostCallback onDeleteTrendCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginGetChannelsStatusDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndGetChannelsStatusDelegate;
        private System.Threading.SendOrPostCallback onGetChannelsStatusCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginResetChannelStatisticsDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndResetChannelStatisticsDelegate;
        private System.Threading.SendOrPostCallback onResetChannelStatisticsCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginGetDiagnoticsDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndGetDiagnoticsDelegate;
        private System.Threading.SendOrPostCallback onGetDiagnoticsCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginGetServerClockDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndGetServerClockDelegate;
        private System.Threading.SendOrPostCallback onGetServerClockCompletedDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginGetSchedulersAndTimeDataDelegate;
        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndGetSchedulersAndTimeDataDelegate;
        private System.Threading.SendOrPostCallback onGetSchedulersAndTimeDataCompletedDelegate;

        private bool useGeneratedCallback = false;

        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginOpenDelegate;

        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndOpenDelegate;

        private System.Threading.SendOrPostCallback onOpenCompletedDelegate;

        private System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate onBeginCloseDelegate;

        private System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate onEndCloseDelegate;

        private System.Threading.SendOrPostCallback onCloseCompletedDelegate;

        /// <summary>
        /// Costruttore semplificato per l'uso con sistemi CallbackClientBase generati.
        /// </summary>
        public ScadaServicesClient(System.ServiceModel.InstanceContext callbackInstance) : 
                base(callbackInstance) {
        }

        /// <summary>
        /// Costruttore semplificato per l'uso con sistemi CallbackClientBase generati.
        /// </summary>
        public ScadaServicesClient(System.ServiceModel.InstanceContext callbackInstance, string endpointConfigurationName) : 
                base(callbackInstance, endpointConfigurationName) {
        }

        /// <summary>
        /// Costruttore semplificato per l'uso con sistemi CallbackClientBase generati.
        /// </summary>
        public ScadaServicesClient(System.ServiceModel.InstanceContext callbackInstance, string endpointConfigurationName, string remoteAddress) : 
                base(callbackInstance, endpointConfigurationName, remoteAddress) {
        }

        /// <summary>
        /// Costruttore semplificato per l'uso con sistemi CallbackClientBase generati.
        /// </summary>
        public ScadaServicesClient(System.ServiceModel.InstanceContext callbackInstance, string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(callbackInstance, endpointConfigurationName, remoteAddress) {
        }

        /// <summary>
        /// Costruttore semplificato per l'uso con sistemi CallbackClientBase generati.
        /// </summary>
        public ScadaServicesClient(System.ServiceModel.InstanceContext callbackInstance, System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(callbackInstance, binding, remoteAddress) {
        }

        public ScadaServicesClient(string endpointConfigurationName) : 
                this(new SelriVo.Runtime.ScadaServices.ScadaServicesClient.ScadaServicesClientCallback(), endpointConfigurationName) {
        }

        private ScadaServicesClient(SelriVo.Runtime.ScadaServices.ScadaServicesClient.ScadaServicesClientCallback callbackImpl, string endpointConfigurationName) : 
                this(new System.ServiceModel.InstanceContext(callbackImpl), endpointConfigurationName) {
            this.useGeneratedCallback = true;
            callbackImpl.Initialize(this);
        }

        public ScadaServicesClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                this(new SelriVo.Runtime.ScadaServices.ScadaServicesClient.ScadaServicesClientCallback(), binding, remoteAddress) {
        }

        private ScadaServicesClient(SelriVo.Runtime.ScadaServices.ScadaServicesClient.ScadaServicesClientCallback callbackImpl, System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                this(new System.ServiceModel.InstanceContext(callbackImpl), binding, remoteAddress) {
            this.useGeneratedCallback = true;
            callbackImpl.Initialize(this);
        }

        public ScadaServicesClient() : 
                this(new SelriVo.Runtime.ScadaServices.ScadaServicesClient.ScadaServicesClientCallback()) {
        }

        private ScadaServicesClient(SelriVo.Runtime.ScadaServices.ScadaServicesClient.ScadaServicesClientCallback callbackImpl) : 
                this(new System.ServiceModel.InstanceContext(callbackImpl)) {
            this.useGeneratedCallback = true;
            callbackImpl.Initialize(this);
        }

        /// <summary>
        /// Usa la proprietà 'CookieContainer' di HttpCookieContainerManager per archiviare i cookie HTTP associati alla richiesta.
        /// </summary>
        public System.Net.CookieContainer CookieContainer {
            get {
                System.ServiceModel.Channels.IHttpCookieContainerManager httpCookieContainerManager = this.InnerChannel.GetProperty<System.ServiceModel.Channels.IHttpCookieContainerManager>();
                if ((httpCookieContainerManager != null)) {
                    return httpCookieContainerManager.CookieContainer;
                }
                else {
                    return null;
                }
            }
            set {
                System.ServiceModel.Channels.IHttpCookieContainerManager httpCookieContainerManager = this.InnerChannel.GetProperty<System.ServiceModel.Channels.IHttpCookieContainerManager>();
                if ((httpCookieContainerManager != null)) {
                    httpCookieContainerManager.CookieContainer = value;
                }
                else {
                    throw new System.InvalidOperationException("Impossibile impostare CookieContainer. Verificare che il binding contenga un elemento HttpCookieC" +
                            "ontainerBindingElement.");
                }
            }
        }

        /// <summary>
        /// Si veri fica quando l'operazione 'CreateSession' è completata.
        /// </summary>
        public event System.EventHandler<CreateSessionCompletedEventArgs> CreateSessionCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'RefreshSession' è completata.
        /// </summary>
        public event System.EventHandler<RefreshSessionCompletedEventArgs> RefreshSessionCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'RefreshSessionWithStates' è completata.
        /// </summary>
        public event System.EventHandler<RefreshSessionWithStatesCompletedEventArgs> RefreshSessionWithStatesCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'Login' è completata.
        /// </summary>
        public event System.EventHandler<LoginCompletedEventArgs> LoginCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'ChangeCredential' è completata.
        /// </summary>
        public event System.EventHandler<ChangeCredentialCompletedEventArgs> ChangeCredentialCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'Logout' è completata.
        /// </summary>
        public event System.EventHandler<LogoutCompletedEventArgs> LogoutCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'BrowsePlants' è completata.
        /// </summary>
        public event System.EventHandler<BrowsePlantsCompletedEventArgs> BrowsePlantsCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'OpenPlant' è completata.
        /// </summary>
        public event System.EventHandler<OpenPlantCompletedEventArgs> OpenPlantCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'ClosePlant' è completata.
        /// </summary>
        public event System.EventHandler<ClosePlantCompletedEventArgs> ClosePlantCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'GetAlarms' è completata.
        /// </summary>
        public event System.EventHandler<GetAlarmsCompletedEventArgs> GetAlarmsCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'SetMaintenance' è completata.
        /// </summary>
        public event System.EventHandler<SetMaintenanceCompletedEventArgs> SetMaintenanceCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'LoadUsersConfiguration' è completata.
        /// </summary>
        public event System.EventHandler<LoadUsersConfigurationCompletedEventArgs> LoadUsersConfigurationCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'SaveUsersConfiguration' è completata.
        /// </summary>
        public event System.EventHandler<SaveUsersConfigurationCompletedEventArgs> SaveUsersConfigurationCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'LoadAlarmsConfiguration' è completata.
        /// </summary>
        public event System.EventHandler<LoadAlarmsConfigurationCompletedEventArgs> LoadAlarmsConfigurationCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'SaveAlarmsConfiguration' è completata.
        /// </summary>
        public event System.EventHandler<SaveAlarmsConfigurationCompletedEventArgs> SaveAlarmsConfigurationCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'GetAlarmsLog' è completata.
        /// </summary>
        public event System.EventHandler<GetAlarmsLogCompletedEventArgs> GetAlarmsLogCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'GetAlarmLog' è completata.
        /// </summary>
        public event System.EventHandler<GetAlarmLogCompletedEventArgs> GetAlarmLogCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'GetEventsLog' è completata.
        /// </summary>
        public event System.EventHandler<GetEventsLogCompletedEventArgs> GetEventsLogCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'AcquireAlarms' è completata.
        /// </summary>
        public event System.EventHandler<AcquireAlarmsCompletedEventArgs> AcquireAlarmsCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'ResetAlarms' è completata.
        /// </summary>
        public event System.EventHandler<ResetAlarmsCompletedEventArgs> ResetAlarmsCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'CreateGroup' è completata.
        /// </summary>
        public event System.EventHandler<CreateGroupCompletedEventArgs> CreateGroupCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'Write' è completata.
        /// </summary>
        public event System.EventHandler<WriteCompletedEventArgs> WriteCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'RefreshGroup' è completata.
        /// </summary>
        public event System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> RefreshGroupCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'RemoveGroup' è completata.
        /// </summary>
        public event System.EventHandler<RemoveGroupCompletedEventArgs> RemoveGroupCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'RemoveGroups' è completata.
        /// </summary>
        public event System.EventHandler<RemoveGroupsCompletedEventArgs> RemoveGroupsCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'SetGroups' è completata.
        /// </summary>
        public event System.EventHandler<SetGroupsCompletedEventArgs> SetGroupsCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'ExecuteCommand' è completata.
        /// </summary>
        public event System.EventHandler<ExecuteCommandCompletedEventArgs> ExecuteCommandCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'CloseSession' è completata.
        /// </summary>
        public event System.EventHandler<CloseSessionCompletedEventArgs> CloseSessionCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'BrowseDataLogger' è completata.
        /// </summary>
        public event System.EventHandler<BrowseDataLoggerCompletedEventArgs> BrowseDataLoggerCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'QueryTrend' è completata.
        /// </summary>
        public event System.EventHandler<QueryTrendCompletedEventArgs> QueryTrendCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'ModifyTrend' è completata.
        /// </summary>
        public event System.EventHandler<ModifyTrendCompletedEventArgs> ModifyTrendCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'DownloadTrend' è completata.
        /// </summary>
        public event System.EventHandler<DownloadTrendCompletedEventArgs> DownloadTrendCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'DeleteTrend' è completata.
        /// </summary>
        public event System.EventHandler<DeleteTrendCompletedEventArgs> DeleteTrendCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'GetChannelsStatus' è completata.
        /// </summary>
        public event System.EventHandler<GetChannelsStatusCompletedEventArgs> GetChannelsStatusCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'ResetChannelStatistics' è completata.
        /// </summary>
        public event System.EventHandler<ResetChannelStatisticsCompletedEventArgs> ResetChannelStatisticsCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'GetDiagnotics' è completata.
        /// </summary>
        public event System.EventHandler<GetDiagnoticsCompletedEventArgs> GetDiagnoticsCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'GetServerClock' è completata.
        /// </summary>
        public event System.EventHandler<GetServerClockCompletedEventArgs> GetServerClockCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'GetSchedulersAndTimeData' è completata.
        /// </summary>
        public event System.EventHandler<GetSchedulersAndTimeDataCompletedEventArgs> GetSchedulersAndTimeDataCompleted;

        public event System.EventHandler<DataChangedReceivedEventArgs> DataChangedReceived;

        /// <summary>
        /// Si veri fica quando l'operazione 'Open' è completata.
        /// </summary>
        public event System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> OpenCompleted;

        /// <summary>
        /// Si veri fica quando l'operazione 'Close' è completata.
        /// </summary>
        public event System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> CloseCompleted;
    }
}
