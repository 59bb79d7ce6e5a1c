/*
 * Exposes the plant, alarm, user and maintenance operations of the duplex SCADA service in two
 * forms: explicit IScadaServices Begin/End methods that forward straight to base.Channel, and
 * public XxxAsync methods paired with XxxCompleted events. An XxxAsync call lazily builds three
 * cached delegates and hands them to ClientBase.InvokeAsync. InvokeAsync runs OnBeginXxx, which
 * unpacks the boxed arguments and calls the explicit Begin. When the call finishes it runs
 * OnEndXxx, which packs the out values and ServiceResult into an object array. Finally it posts
 * OnXxxCompleted on the captured synchronization context, and that method raises the event.
 */
namespace SelriVo.Runtime.ScadaServices {
    using System.Collections.ObjectModel;
    
    
    public partial class ScadaServicesClient : System.ServiceModel.DuplexClientBase<IScadaServices>, IScadaServices {
        
        /// <summary>
        /// Starts a plant browse without blocking; BrowsePlantsCompleted reports the outcome and
        /// userState comes back unchanged as UserState on the event args.
        /// </summary>
        public void BrowsePlantsAsync(object userState) {
            // Each delegate field is created on the first call and reused afterwards, so repeated
            // calls do not allocate new delegates.
            if ((this.onBeginBrowsePlantsDelegate == null)) {
                this.onBeginBrowsePlantsDelegate = new System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate(this.OnBeginBrowsePlants);
            }
            if ((this.onEndBrowsePlantsDelegate == null)) {
                this.onEndBrowsePlantsDelegate = new System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate(this.OnEndBrowsePlants);
            }
            // The completion callback is a SendOrPostCallback because InvokeAsync posts it through
            // the synchronization context that was current when the call started, typically the UI
            // thread.
            if ((this.onBrowsePlantsCompletedDelegate == null)) {
                this.onBrowsePlantsCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnBrowsePlantsCompleted);
            }
            // The operation takes no inputs, so inValues is null; the begin handler must not index
            // into it.
            base.InvokeAsync(this.onBeginBrowsePlantsDelegate, null, this.onEndBrowsePlantsDelegate, this.onBrowsePlantsCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Explicit interface implementation: only callers holding an IScadaServices reference see
        /// it, and EditorBrowsable(Advanced) hides it from normal completion lists, which steers
        /// users toward OpenPlantAsync.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult SelriVo.Runtime.ScadaServices.IScadaServices.BeginOpenPlant(string plantName, bool downloadXAP, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginOpenPlant(plantName, downloadXAP, callback, asyncState);
        }
        
        /// <summary>
        /// Both out values come from the channel's End call; calling it with an IAsyncResult from a
        /// different operation is not valid.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SelriVo.Runtime.ScadaServices.ServiceResult SelriVo.Runtime.ScadaServices.IScadaServices.EndOpenPlant(out PlantConfiguration plantconfiguration, out byte[] XAPFile, System.IAsyncResult result) {
            return base.Channel.EndOpenPlant(out plantconfiguration, out XAPFile, result);
        }
        
        /// <summary>
        /// Bound to BeginOperationDelegate; InvokeAsync passes it the array built in
        /// OpenPlantAsync, with the plant name at index 0 and the flag at index 1.
        /// </summary>
        private System.IAsyncResult OnBeginOpenPlant(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // VerifyCallbackEvents runs before every Begin call in this class, so any operation
            // can reach it first and it must keep that place in the order.
            this.VerifyCallbackEvents();
            // The casts rely on the element types OpenPlantAsync boxed; a mismatched type throws
            // InvalidCastException here.
            string plantName = ((string)(inValues[0]));
            bool downloadXAP = ((bool)(inValues[1]));
            // Casting to the interface is required to reach the explicit Begin method above,
            // because it is not visible as a class member.
            return ((SelriVo.Runtime.ScadaServices.IScadaServices)(this)).BeginOpenPlant(plantName, downloadXAP, callback, asyncState);
        }
        
        /// <summary>
        /// Runs once the channel call completes and turns its out parameters plus return value into
        /// the positional Results array that the completed event carries.
        /// </summary>
        private object[] OnEndOpenPlant(System.IAsyncResult result) {
            // GetDefaultValueForInitialization returns default(T), which is null for these
            // reference types; the End call then overwrites both values.
            PlantConfiguration plantconfiguration = base.GetDefaultValueForInitialization<PlantConfiguration>();
            byte[] XAPFile = base.GetDefaultValueForInitialization<byte[]>();
            // An exception thrown here is caught by InvokeAsync and surfaces as e.Error on the
            // completed event, not at the OpenPlantAsync call site.
            SelriVo.Runtime.ScadaServices.ServiceResult retVal = ((SelriVo.Runtime.ScadaServices.IScadaServices)(this)).EndOpenPlant(out plantconfiguration, out XAPFile, result);
            // Order is out parameters first in declaration order, then the ServiceResult last:
            // Results[0] is the configuration, Results[1] the file bytes and Results[2] the
            // result, and the event-args type reads by these positions.
            return new object[] {
                    plantconfiguration,
                    XAPFile,
                    retVal};
        }
        
        /// <summary>
        /// state is the InvokeAsyncCompletedEventArgs that InvokeAsync builds from the results
        /// array, any error, the cancel flag and the caller's userState.
        /// </summary>
        private void OnOpenPlantCompleted(object state) {
            // With no subscriber, the outcome, including any error, is dropped without notice.
            if ((this.OpenPlantCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                // Results, Error, Cancelled and UserState are copied into the operation-specific
                // args, which give typed access to the array built in OnEndOpenPlant.
                this.OpenPlantCompleted(this, new OpenPlantCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Convenience overload; it passes a null userState, so the completed event's UserState is
        /// null.
        /// </summary>
        public void OpenPlantAsync(string plantName, bool downloadXAP) {
            this.OpenPlantAsync(plantName, downloadXAP, null);
        }
        
        /// <summary>
        /// Starts opening a plant with the given name and downloadXAP flag; the call returns at
        /// once and OpenPlantCompleted reports the configuration, file bytes and result.
        /// </summary>
        public void OpenPlantAsync(string plantName, bool downloadXAP, object userState) {
            if ((this.onBeginOpenPlantDelegate == null)) {
                this.onBeginOpenPlantDelegate = new System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate(this.OnBeginOpenPlant);
            }
            if ((this.onEndOpenPlantDelegate == null)) {
                this.onEndOpenPlantDelegate = new System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate(this.OnEndOpenPlant);
            }
            if ((this.onOpenPlantCompletedDelegate == null)) {
                this.onOpenPlantCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnOpenPlantCompleted);
            }
            // The array order plantName then downloadXAP must match the indexes read in
            // OnBeginOpenPlant.
            base.InvokeAsync(this.onBeginOpenPlantDelegate, new object[] {
                        plantName,
                        downloadXAP}, this.onEndOpenPlantDelegate, this.onOpenPlantCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Forwards to the channel without touching the arguments; ClosePlantAsync reaches it
        /// through OnBeginClosePlant.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult SelriVo.Runtime.ScadaServices.IScadaServices.BeginClosePlant(System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginClosePlant(callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SelriVo.Runtime.ScadaServices.ServiceResult SelriVo.Runtime.ScadaServices.IScadaServices.EndClosePlant(System.IAsyncResult result) {
            return base.Channel.EndClosePlant(result);
        }
        
        /// <summary>
        /// inValues is null for this operation and is ignored; only the callback and state are
        /// passed on.
        /// </summary>
        private System.IAsyncResult OnBeginClosePlant(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            return ((SelriVo.Runtime.ScadaServices.IScadaServices)(this)).BeginClosePlant(callback, asyncState);
        }
        
        /// <summary>
        /// ClosePlant has no out parameters, so Results holds one element, the ServiceResult at
        /// index 0.
        /// </summary>
        private object[] OnEndClosePlant(System.IAsyncResult result) {
            SelriVo.Runtime.ScadaServices.ServiceResult retVal = ((SelriVo.Runtime.ScadaServices.IScadaServices)(this)).EndClosePlant(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises ClosePlantCompleted from the posted state; with no handler attached nothing
        /// happens.
        /// </summary>
        private void OnClosePlantCompleted(object state) {
            if ((this.ClosePlantCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.ClosePlantCompleted(this, new ClosePlantCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Same as ClosePlantAsync(null); UserState on the event will be null.
        /// </summary>
        public void ClosePlantAsync() {
            this.ClosePlantAsync(null);
        }
        
        /// <summary>
        /// Closes the current plant asynchronously through the same lazy delegate setup and
        /// InvokeAsync path as the other operations.
        /// </summary>
        public void ClosePlantAsync(object userState) {
            if ((this.onBeginClosePlantDelegate == null)) {
                this.onBeginClosePlantDelegate = new System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate(this.OnBeginClosePlant);
            }
            if ((this.onEndClosePlantDelegate == null)) {
                this.onEndClosePlantDelegate = new System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate(this.OnEndClosePlant);
            }
            if ((this.onClosePlantCompletedDelegate == null)) {
                this.onClosePlantCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnClosePlantCompleted);
            }
            base.InvokeAsync(this.onBeginClosePlantDelegate, null, this.onEndClosePlantDelegate, this.onClosePlantCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Parameterless request on the wire; the alarm list only arrives through the End call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult SelriVo.Runtime.ScadaServices.IScadaServices.BeginGetAlarms(System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetAlarms(callback, asyncState);
        }
        
        /// <summary>
        /// The alarms collection is filled by the channel's End call, and the ServiceResult is the
        /// method's return value.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SelriVo.Runtime.ScadaServices.ServiceResult SelriVo.Runtime.ScadaServices.IScadaServices.EndGetAlarms(out ObservableCollection<AlarmDescriptor> alarms, System.IAsyncResult result) {
            return base.Channel.EndGetAlarms(out alarms, result);
        }
        
        private System.IAsyncResult OnBeginGetAlarms(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            return ((SelriVo.Runtime.ScadaServices.IScadaServices)(this)).BeginGetAlarms(callback, asyncState);
        }
        
        /// <summary>
        /// Results becomes two elements: Results[0] the alarm collection (null if the End call left
        /// it unset) and Results[1] the ServiceResult.
        /// </summary>
        private object[] OnEndGetAlarms(System.IAsyncResult result) {
            ObservableCollection<AlarmDescriptor> alarms = base.GetDefaultValueForInitialization<System.Collections.ObjectModel.ObservableCollection<AlarmDescriptor>>();
            SelriVo.Runtime.ScadaServices.ServiceResult retVal = ((SelriVo.Runtime.ScadaServices.IScadaServices)(this)).EndGetAlarms(out alarms, result);
            return new object[] {
                    alarms,
                    retVal};
        }
        
        /// <summary>
        /// GetAlarmsCompletedEventArgs is built from the posted state; a missing subscriber
        /// discards the alarm list.
        /// </summary>
        private void OnGetAlarmsCompleted(object state) {
            if ((this.GetAlarmsCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.GetAlarmsCompleted(this, new GetAlarmsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Passes a null userState to the overload below.
        /// </summary>
        public void GetAlarmsAsync() {
            this.GetAlarmsAsync(null);
        }
        
        /// <summary>
        /// Requests the current alarms; no input values are packed, so the begin handler receives a
        /// null array.
        /// </summary>
        public void GetAlarmsAsync(object userState) {
            if ((this.onBeginGetAlarmsDelegate == null)) {
                this.onBeginGetAlarmsDelegate = new System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate(this.OnBeginGetAlarms);
            }
            if ((this.onEndGetAlarmsDelegate == null)) {
                this.onEndGetAlarmsDelegate = new System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate(this.OnEndGetAlarms);
            }
            if ((this.onGetAlarmsCompletedDelegate == null)) {
                this.onGetAlarmsCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetAlarmsCompleted);
            }
            base.InvokeAsync(this.onBeginGetAlarmsDelegate, null, this.onEndGetAlarmsDelegate, this.onGetAlarmsCompletedDelegate, userState);
        }
        
        /// <summary>
        /// The seconds value is sent unchanged; nothing on the client side checks its sign or
        /// range.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult SelriVo.Runtime.ScadaServices.IScadaServices.BeginSetMaintenance(int seconds, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSetMaintenance(seconds, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SelriVo.Runtime.ScadaServices.ServiceResult SelriVo.Runtime.ScadaServices.IScadaServices.EndSetMaintenance(System.IAsyncResult result) {
            return base.Channel.EndSetMaintenance(result);
        }
        
        /// <summary>
        /// Reads the single boxed argument packed by SetMaintenanceAsync.
        /// </summary>
        private System.IAsyncResult OnBeginSetMaintenance(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            // Unboxing must use exactly int, which matches the value boxed in SetMaintenanceAsync;
            // boxing any other numeric type there would fail this cast.
            int seconds = ((int)(inValues[0]));
            return ((SelriVo.Runtime.ScadaServices.IScadaServices)(this)).BeginSetMaintenance(seconds, callback, asyncState);
        }
        
        /// <summary>
        /// Only a ServiceResult comes back, so the array has one element.
        /// </summary>
        private object[] OnEndSetMaintenance(System.IAsyncResult result) {
            SelriVo.Runtime.ScadaServices.ServiceResult retVal = ((SelriVo.Runtime.ScadaServices.IScadaServices)(this)).EndSetMaintenance(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Forwards the outcome to SetMaintenanceCompleted subscribers, carrying the caller's
        /// userState.
        /// </summary>
        private void OnSetMaintenanceCompleted(object state) {
            if ((this.SetMaintenanceCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.SetMaintenanceCompleted(this, new SetMaintenanceCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Null userState variant; the seconds argument passes through unchanged.
        /// </summary>
        public void SetMaintenanceAsync(int seconds) {
            this.SetMaintenanceAsync(seconds, null);
        }
        
        /// <summary>
        /// Asks the service to set a maintenance period of the given seconds; for example
        /// SetMaintenanceAsync(300) boxes 300 into inValues[0], and the completed event later holds
        /// only the ServiceResult.
        /// </summary>
        public void SetMaintenanceAsync(int seconds, object userState) {
            if ((this.onBeginSetMaintenanceDelegate == null)) {
                this.onBeginSetMaintenanceDelegate = new System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate(this.OnBeginSetMaintenance);
            }
            if ((this.onEndSetMaintenanceDelegate == null)) {
                this.onEndSetMaintenanceDelegate = new System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate(this.OnEndSetMaintenance);
            }
            if ((this.onSetMaintenanceCompletedDelegate == null)) {
                this.onSetMaintenanceCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSetMaintenanceCompleted);
            }
            // The one-element array carries seconds at index 0, the index OnBeginSetMaintenance
            // reads.
            base.InvokeAsync(this.onBeginSetMaintenanceDelegate, new object[] {
                        seconds}, this.onEndSetMaintenanceDelegate, this.onSetMaintenanceCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Forwards the plant name to the channel; the user list is returned only by the matching
        /// End call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult SelriVo.Runtime.ScadaServices.IScadaServices.BeginLoadUsersConfiguration(string plantname, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginLoadUsersConfiguration(plantname, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SelriVo.Runtime.ScadaServices.ServiceResult SelriVo.Runtime.ScadaServices.IScadaServices.EndLoadUsersConfiguration(out ObservableCollection<UserDescriptor> users, System.IAsyncResult result) {
            return base.Channel.EndLoadUsersConfiguration(out users, result);
        }
        
        /// <summary>
        /// inValues[0] holds the plant name packed by LoadUsersConfigurationAsync; a null name
        /// passes straight through the cast.
        /// </summary>
        private System.IAsyncResult OnBeginLoadUsersConfiguration(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            string plantname = ((string)(inValues[0]));
            return ((SelriVo.Runtime.ScadaServices.IScadaServices)(this)).BeginLoadUsersConfiguration(plantname, callback, asyncState);
        }
        
        /// <summary>
        /// Results[0] is the user collection and Results[1] the ServiceResult, matching the
        /// out-then-return order used throughout.
        /// </summary>
        private object[] OnEndLoadUsersConfiguration(System.IAsyncResult result) {
            ObservableCollection<UserDescriptor> users = base.GetDefaultValueForInitialization<System.Collections.ObjectModel.ObservableCollection<UserDescriptor>>();
            SelriVo.Runtime.ScadaServices.ServiceResult retVal = ((SelriVo.Runtime.ScadaServices.IScadaServices)(this)).EndLoadUsersConfiguration(out users, result);
            return new object[] {
                    users,
                    retVal};
        }
        
        /// <summary>
        /// Raises LoadUsersConfigurationCompleted, which gives the handler the user list alongside
        /// the error and cancel state.
        /// </summary>
        private void OnLoadUsersConfigurationCompleted(object state) {
            if ((this.LoadUsersConfigurationCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.LoadUsersConfigurationCompleted(this, new LoadUsersConfigurationCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Equivalent to passing a null userState.
        /// </summary>
        public void LoadUsersConfigurationAsync(string plantname) {
            this.LoadUsersConfigurationAsync(plantname, null);
        }
        
        /// <summary>
        /// Loads the user configuration for the named plant; handlers should check Error before
        /// reading results, because a failed End call leaves no results to read.
        /// </summary>
        public void LoadUsersConfigurationAsync(string plantname, object userState) {
            if ((this.onBeginLoadUsersConfigurationDelegate == null)) {
                this.onBeginLoadUsersConfigurationDelegate = new System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate(this.OnBeginLoadUsersConfiguration);
            }
            if ((this.onEndLoadUsersConfigurationDelegate == null)) {
                this.onEndLoadUsersConfigurationDelegate = new System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate(this.OnEndLoadUsersConfiguration);
            }
            if ((this.onLoadUsersConfigurationCompletedDelegate == null)) {
                this.onLoadUsersConfigurationCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnLoadUsersConfigurationCompleted);
            }
            base.InvokeAsync(this.onBeginLoadUsersConfigurationDelegate, new object[] {
                        plantname}, this.onEndLoadUsersConfigurationDelegate, this.onLoadUsersConfigurationCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Sends the caller's user collection to the service; the service reports per-user outcomes
        /// back through the End call's results collection.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult SelriVo.Runtime.ScadaServices.IScadaServices.BeginSaveUsersConfiguration(ObservableCollection<UserDescriptor> users, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSaveUsersConfiguration(users, callback, asyncState);
        }
        
        /// <summary>
        /// The collection of AddUserResult is separate from the overall ServiceResult return, so
        /// one call gives both per-user and whole-call status.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SelriVo.Runtime.ScadaServices.ServiceResult SelriVo.Runtime.ScadaServices.IScadaServices.EndSaveUsersConfiguration(out ObservableCollection<AddUserResult> results, System.IAsyncResult result) {
            return base.Channel.EndSaveUsersConfiguration(out results, result);
        }
        
        /// <summary>
        /// Takes the collection back out of inValues[0] by reference cast; the instance given to
        /// SaveUsersConfigurationAsync is the one sent.
        /// </summary>
        private System.IAsyncResult OnBeginSaveUsersConfiguration(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            ObservableCollection<UserDescriptor> users = ((ObservableCollection<UserDescriptor>)(inValues[0]));
            return ((SelriVo.Runtime.ScadaServices.IScadaServices)(this)).BeginSaveUsersConfiguration(users, callback, asyncState);
        }
        
        /// <summary>
        /// Results[0] is the AddUserResult collection and Results[1] the ServiceResult.
        /// </summary>
        private object[] OnEndSaveUsersConfiguration(System.IAsyncResult result) {
            ObservableCollection<AddUserResult> results = base.GetDefaultValueForInitialization<System.Collections.ObjectModel.ObservableCollection<AddUserResult>>();
            SelriVo.Runtime.ScadaServices.ServiceResult retVal = ((SelriVo.Runtime.ScadaServices.IScadaServices)(this)).EndSaveUsersConfiguration(out results, result);
            return new object[] {
                    results,
                    retVal};
        }
        
        /// <summary>
        /// Forwards the save outcome to SaveUsersConfigurationCompleted handlers, if any.
        /// </summary>
        private void OnSaveUsersConfigurationCompleted(object state) {
            if ((this.SaveUsersConfigurationCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.SaveUsersConfigurationCompleted(this, new SaveUsersConfigurationCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Passes null as userState.
        /// </summary>
        public void SaveUsersConfigurationAsync(ObservableCollection<UserDescriptor> users) {
            this.SaveUsersConfigurationAsync(users, null);
        }
        
        /// <summary>
        /// Saves users asynchronously; the collection is read when the begin handler runs inside
        /// InvokeAsync, so changing it before that point can change what is sent.
        /// </summary>
        public void SaveUsersConfigurationAsync(ObservableCollection<UserDescriptor> users, object userState) {
            if ((this.onBeginSaveUsersConfigurationDelegate == null)) {
                this.onBeginSaveUsersConfigurationDelegate = new System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate(this.OnBeginSaveUsersConfiguration);
            }
            if ((this.onEndSaveUsersConfigurationDelegate == null)) {
                this.onEndSaveUsersConfigurationDelegate = new System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate(this.OnEndSaveUsersConfiguration);
            }
            if ((this.onSaveUsersConfigurationCompletedDelegate == null)) {
                this.onSaveUsersConfigurationCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSaveUsersConfigurationCompleted);
            }
            base.InvokeAsync(this.onBeginSaveUsersConfigurationDelegate, new object[] {
                        users}, this.onEndSaveUsersConfigurationDelegate, this.onSaveUsersConfigurationCompletedDelegate, userState);
        }
        
        /// <summary>
        /// No request arguments; both the alarm definitions and the recipients come back through
        /// the End call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult SelriVo.Runtime.ScadaServices.IScadaServices.BeginLoadAlarmsConfiguration(System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginLoadAlarmsConfiguration(callback, asyncState);
        }
        
        /// <summary>
        /// Two out collections plus a ServiceResult return, all taken from the one channel End
        /// call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SelriVo.Runtime.ScadaServices.ServiceResult SelriVo.Runtime.ScadaServices.IScadaServices.EndLoadAlarmsConfiguration(out ObservableCollection<AlarmConfigDescriptor> alarms, out ObservableCollection<RecipientDescriptor> recipients, System.IAsyncResult result) {
            return base.Channel.EndLoadAlarmsConfiguration(out alarms, out recipients, result);
        }
        
        private System.IAsyncResult OnBeginLoadAlarmsConfiguration(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            return ((SelriVo.Runtime.ScadaServices.IScadaServices)(this)).BeginLoadAlarmsConfiguration(callback, asyncState);
        }
        
        /// <summary>
        /// Both out locals start at default(T) so they have a value to store even if the End call
        /// leaves them unset.
        /// </summary>
        private object[] OnEndLoadAlarmsConfiguration(System.IAsyncResult result) {
            ObservableCollection<AlarmConfigDescriptor> alarms = base.GetDefaultValueForInitialization<System.Collections.ObjectModel.ObservableCollection<AlarmConfigDescriptor>>();
            ObservableCollection<RecipientDescriptor> recipients = base.GetDefaultValueForInitialization<System.Collections.ObjectModel.ObservableCollection<RecipientDescriptor>>();
            SelriVo.Runtime.ScadaServices.ServiceResult retVal = ((SelriVo.Runtime.ScadaServices.IScadaServices)(this)).EndLoadAlarmsConfiguration(out alarms, out recipients, result);
            // Three elements: Results[0] alarms, Results[1] recipients, Results[2] ServiceResult;
            // swapping the first two would hand each collection to the wrong typed property.
            return new object[] {
                    alarms,
                    recipients,
                    retVal};
        }
        
        /// <summary>
        /// Builds LoadAlarmsConfigurationCompletedEventArgs from the posted completion state.
        /// </summary>
        private void OnLoadAlarmsConfigurationCompleted(object state) {
            if ((this.LoadAlarmsConfigurationCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.LoadAlarmsConfigurationCompleted(this, new LoadAlarmsConfigurationCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Null userState shortcut.
        /// </summary>
        public void LoadAlarmsConfigurationAsync() {
            this.LoadAlarmsConfigurationAsync(null);
        }
        
        /// <summary>
        /// Loads the alarm configuration and recipients; InvokeAsync gets a null inValues array
        /// because the operation has no inputs.
        /// </summary>
        public void LoadAlarmsConfigurationAsync(object userState) {
            if ((this.onBeginLoadAlarmsConfigurationDelegate == null)) {
                this.onBeginLoadAlarmsConfigurationDelegate = new System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate(this.OnBeginLoadAlarmsConfiguration);
            }
            if ((this.onEndLoadAlarmsConfigurationDelegate == null)) {
                this.onEndLoadAlarmsConfigurationDelegate = new System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate(this.OnEndLoadAlarmsConfiguration);
            }
            if ((this.onLoadAlarmsConfigurationCompletedDelegate == null)) {
                this.onLoadAlarmsConfigurationCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnLoadAlarmsConfigurationCompleted);
            }
            base.InvokeAsync(this.onBeginLoadAlarmsConfigurationDelegate, null, this.onEndLoadAlarmsConfigurationDelegate, this.onLoadAlarmsConfigurationCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Sends both collections in one request; the reply carries only a ServiceResult.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult SelriVo.Runtime.ScadaServices.IScadaServices.BeginSaveAlarmsConfiguration(ObservableCollection<AlarmConfigDescriptor> alarms, ObservableCollection<RecipientDescriptor> recipients, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSaveAlarmsConfiguration(alarms, recipients, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SelriVo.Runtime.ScadaServices.ServiceResult SelriVo.Runtime.ScadaServices.IScadaServices.EndSaveAlarmsConfiguration(System.IAsyncResult result) {
            return base.Channel.EndSaveAlarmsConfiguration(result);
        }
        
        /// <summary>
        /// Reads alarms from index 0 and recipients from index 1, the order
        /// SaveAlarmsConfigurationAsync packs them in.
        /// </summary>
        private System.IAsyncResult OnBeginSaveAlarmsConfiguration(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            ObservableCollection<AlarmConfigDescriptor> alarms = ((ObservableCollection<AlarmConfigDescriptor>)(inValues[0]));
            ObservableCollection<RecipientDescriptor> recipients = ((ObservableCollection<RecipientDescriptor>)(inValues[1]));
            return ((SelriVo.Runtime.ScadaServices.IScadaServices)(this)).BeginSaveAlarmsConfiguration(alarms, recipients, callback, asyncState);
        }
        
        /// <summary>
        /// Single-element Results, the ServiceResult only.
        /// </summary>
        private object[] OnEndSaveAlarmsConfiguration(System.IAsyncResult result) {
            SelriVo.Runtime.ScadaServices.ServiceResult retVal = ((SelriVo.Runtime.ScadaServices.IScadaServices)(this)).EndSaveAlarmsConfiguration(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Forwards to SaveAlarmsConfigurationCompleted; handlers learn of failure through Error or
        /// the ServiceResult.
        /// </summary>
        private void OnSaveAlarmsConfigurationCompleted(object state) {
            if ((this.SaveAlarmsConfigurationCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.SaveAlarmsConfigurationCompleted(this, new SaveAlarmsConfigurationCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Null userState overload of the save call.
        /// </summary>
        public void SaveAlarmsConfigurationAsync(ObservableCollection<AlarmConfigDescriptor> alarms, ObservableCollection<RecipientDescriptor> recipients) {
            this.SaveAlarmsConfigurationAsync(alarms, recipients, null);
        }
        
        /// <summary>
        /// Saves alarm definitions and recipients together through the standard lazy-delegate and
        /// InvokeAsync path.
        /// </summary>
        public void SaveAlarmsConfigurationAsync(ObservableCollection<AlarmConfigDescriptor> alarms, ObservableCollection<RecipientDescriptor> recipients, object userState) {
            if ((this.onBeginSaveAlarmsConfigurationDelegate == null)) {
                this.onBeginSaveAlarmsConfigurationDelegate = new System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate(this.OnBeginSaveAlarmsConfiguration);
            }
            if ((this.onEndSaveAlarmsConfigurationDelegate == null)) {
                this.onEndSaveAlarmsConfigurationDelegate = new System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate(this.OnEndSaveAlarmsConfiguration);
            }
            if ((this.onSaveAlarmsConfigurationCompletedDelegate == null)) {
                this.onSaveAlarmsConfigurationCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSaveAlarmsConfigurationCompleted);
            }
            // alarms goes at index 0 and recipients at index 1; both share the array and the cast
            // in OnBeginSaveAlarmsConfiguration, so swapping them fails at run time.
            base.InvokeAsync(this.onBeginSaveAlarmsConfigurationDelegate, new object[] {
                        alarms,
                        recipients}, this.onEndSaveAlarmsConfigurationDelegate, this.onSaveAlarmsConfigurationCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Requests the alarm log with no filter argument, unlike BeginGetAlarmLog, which takes a
        /// source.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult SelriVo.Runtime.ScadaServices.IScadaServices.BeginGetAlarmsLog(System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetAlarmsLog(callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SelriVo.Runtime.ScadaServices.ServiceResult SelriVo.Runtime.ScadaServices.IScadaServices.EndGetAlarmsLog(out ObservableCollection<AlarmLogEntryDescriptor> alarms, System.IAsyncResult result) {
            return base.Channel.EndGetAlarmsLog(out alarms, result);
        }
        
        /// <summary>
        /// Ignores inValues, since GetAlarmsLogAsync passes null.
        /// </summary>
        private System.IAsyncResult OnBeginGetAlarmsLog(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            return ((SelriVo.Runtime.ScadaServices.IScadaServices)(this)).BeginGetAlarmsLog(callback, asyncState);
        }
        
        /// <summary>
        /// Results[0] is the log entry collection and Results[1] the ServiceResult.
        /// </summary>
        private object[] OnEndGetAlarmsLog(System.IAsyncResult result) {
            ObservableCollection<AlarmLogEntryDescriptor> alarms = base.GetDefaultValueForInitialization<System.Collections.ObjectModel.ObservableCollection<AlarmLogEntryDescriptor>>();
            SelriVo.Runtime.ScadaServices.ServiceResult retVal = ((SelriVo.Runtime.ScadaServices.IScadaServices)(this)).EndGetAlarmsLog(out alarms, result);
            return new object[] {
                    alarms,
                    retVal};
        }
        
        /// <summary>
        /// Forwards the log outcome to GetAlarmsLogCompleted subscribers.
        /// </summary>
        private void OnGetAlarmsLogCompleted(object state) {
            if ((this.GetAlarmsLogCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.GetAlarmsLogCompleted(this, new GetAlarmsLogCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Passes a null userState.
        /// </summary>
        public void GetAlarmsLogAsync() {
            this.GetAlarmsLogAsync(null);
        }
        
        /// <summary>
        /// Fetches the alarm log asynchronously; it uses its own delegate fields, so it does not
        /// share callbacks with the GetAlarmLog variant below.
        /// </summary>
        public void GetAlarmsLogAsync(object userState) {
            if ((this.onBeginGetAlarmsLogDelegate == null)) {
                this.onBeginGetAlarmsLogDelegate = new System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate(this.OnBeginGetAlarmsLog);
            }
            if ((this.onEndGetAlarmsLogDelegate == null)) {
                this.onEndGetAlarmsLogDelegate = new System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate(this.OnEndGetAlarmsLog);
            }
            if ((this.onGetAlarmsLogCompletedDelegate == null)) {
                this.onGetAlarmsLogCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetAlarmsLogCompleted);
            }
            base.InvokeAsync(this.onBeginGetAlarmsLogDelegate, null, this.onEndGetAlarmsLogDelegate, this.onGetAlarmsLogCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Takes an alarmsource string and returns entries of the same AlarmLogEntryDescriptor type
        /// as GetAlarmsLog.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult SelriVo.Runtime.ScadaServices.IScadaServices.BeginGetAlarmLog(string alarmsource, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetAlarmLog(alarmsource, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SelriVo.Runtime.ScadaServices.ServiceResult SelriVo.Runtime.ScadaServices.IScadaServices.EndGetAlarmLog(out ObservableCollection<AlarmLogEntryDescriptor> alarms, System.IAsyncResult result) {
            return base.Channel.EndGetAlarmLog(out alarms, result);
        }
        
        /// <summary>
        /// inValues must hold the source string at index 0.
        /// </summary>
        private System.IAsyncResult OnBeginGetAlarmLog(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            string alarmsource = ((string)(inValues[0]));
            return ((SelriVo.Runtime.ScadaServices.IScadaServices)(this)).BeginGetAlarmLog(alarmsource, callback, asyncState);
        }
        
        /// <summary>
        /// Same two-element layout as OnEndGetAlarmsLog: entries first, ServiceResult last.
        /// </summary>
        private object[] OnEndGetAlarmLog(System.IAsyncResult result) {
            ObservableCollection<AlarmLogEntryDescriptor> alarms = base.GetDefaultValueForInitialization<System.Collections.ObjectModel.ObservableCollection<AlarmLogEntryDescriptor>>();
            SelriVo.Runtime.ScadaServices.ServiceResult retVal = ((SelriVo.Runtime.ScadaServices.IScadaServices)(this)).EndGetAlarmLog(out alarms, result);
            return new object[] {
                    alarms,
                    retVal};
        }
        
        /// <summary>
        /// Raises GetAlarmLogCompleted with args built from the completion state.
        /// </summary>
        private void OnGetAlarmLogCompleted(object state) {
            if ((this.GetAlarmLogCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.GetAlarmLogCompleted(this, new GetAlarmLogCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState to the overload that takes a user state.
        /// </summary>
        public void GetAlarmLogAsync(string alarmsource) {
            this.GetAlarmLogAsync(alarmsource, null);
        }
    }
}
