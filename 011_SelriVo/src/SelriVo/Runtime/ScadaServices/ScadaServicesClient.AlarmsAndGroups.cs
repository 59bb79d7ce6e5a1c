/*
 * Exposes the alarm, event-log and item-group operations of the IScadaServices contract in two
 * forms: explicit Begin/End interface members that forward straight to the WCF channel, and public
 * XxxAsync methods paired with Completed events, built on ClientBase.InvokeAsync. An XxxAsync call
 * packs its arguments into an object array, and InvokeAsync hands that array to the matching
 * OnBeginXxx, which unpacks it by position and calls the explicit Begin member. When the channel
 * finishes, OnEndXxx calls the explicit End member and packs the out values and the ServiceResult
 * into a results array. InvokeAsync then posts OnXxxCompleted through the synchronization context
 * captured at the start of the call, and that method wraps the array in an event-args object and
 * raises the event. The begin, end and completion delegates are stored in instance fields on first
 * use and reused by every later call of the same operation.
 */
namespace SelriVo.Runtime.ScadaServices {
    public partial class ScadaServicesClient : System.ServiceModel.DuplexClientBase<IScadaServices>, IScadaServices {
        
        /// <summary>
        /// Starts the alarm-log request without blocking. The outcome arrives through the
        /// completion delegate set up below, and userState is handed back unchanged so that a
        /// caller with several requests in flight can tell them apart.
        /// </summary>
        public void GetAlarmLogAsync(string alarmsource, object userState) {
            // Each of the three delegates is built on the first call and kept in its field, so
            // later calls reuse one instance per role instead of allocating a new one each time.
            if ((this.onBeginGetAlarmLogDelegate == null)) {
                this.onBeginGetAlarmLogDelegate = new System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate(this.OnBeginGetAlarmLog);
            }
            if ((this.onEndGetAlarmLogDelegate == null)) {
                this.onEndGetAlarmLogDelegate = new System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate(this.OnEndGetAlarmLog);
            }
            if ((this.onGetAlarmLogCompletedDelegate == null)) {
                this.onGetAlarmLogCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetAlarmLogCompleted);
            }
            // InvokeAsync runs the begin delegate with this one-element array as its inValues and
            // calls the end delegate when the channel completes. It then posts the completion
            // delegate on the context captured here, so alarmsource sits at index 0 of what the
            // begin side receives.
            base.InvokeAsync(this.onBeginGetAlarmLogDelegate, new object[] {
                        alarmsource}, this.onEndGetAlarmLogDelegate, this.onGetAlarmLogCompletedDelegate, userState);
        }
        
        /// <summary>
        /// The Advanced attribute hides this member from IntelliSense member lists. It only
        /// forwards to the channel proxy, so the request goes out here and the callback runs once a
        /// reply or a failure is ready.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginGetEventsLog(bool allevents, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetEventsLog(allevents, callback, asyncState);
        }
        
        /// <summary>
        /// Must be given the IAsyncResult returned by BeginGetEventsLog. The events list comes back
        /// through the out parameter and the ServiceResult as the return value, and a communication
        /// fault from the call is thrown from here.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ServiceResult IScadaServices.EndGetEventsLog(out System.Collections.ObjectModel.ObservableCollection<EventLogEntryDescriptor> events, System.IAsyncResult result) {
            return base.Channel.EndGetEventsLog(out events, result);
        }
        
        /// <summary>
        /// Bridge used by InvokeAsync: it reads inValues by position, so index 0 must hold the bool
        /// that GetEventsLogAsync placed there.
        /// </summary>
        private System.IAsyncResult OnBeginGetEventsLog(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // Runs before the request is sent, so anything it throws stops the call before the
            // channel is touched.
            this.VerifyCallbackEvents();
            // Unboxing cast: a non-bool element at index 0 throws InvalidCastException here, and
            // the request is never sent.
            bool allevents = ((bool)(inValues[0]));
            // The cast to IScadaServices is required because BeginGetEventsLog is an explicit
            // interface implementation and cannot be called through the class type.
            return ((IScadaServices)(this)).BeginGetEventsLog(allevents, callback, asyncState);
        }
        
        /// <summary>
        /// Runs after the channel completes. InvokeAsync stores the returned array as the Results
        /// of the completion args, and if EndGetEventsLog throws, InvokeAsync reports that
        /// exception as Error instead.
        /// </summary>
        private object[] OnEndGetEventsLog(System.IAsyncResult result) {
            // GetDefaultValueForInitialization yields default(T), which is null here. It only
            // satisfies definite assignment before the out call overwrites the variable.
            System.Collections.ObjectModel.ObservableCollection<EventLogEntryDescriptor> events = base.GetDefaultValueForInitialization<System.Collections.ObjectModel.ObservableCollection<EventLogEntryDescriptor>>();
            ServiceResult _result = ((IScadaServices)(this)).EndGetEventsLog(out events, result);
            // Order matters: the out value comes first and the ServiceResult last.
            // GetEventsLogCompletedEventArgs receives this array unchanged, so reordering it would
            // break what that class reads by index.
            return new object[] {
                    events,
                    _result};
        }
        
        /// <summary>
        /// Runs on the context captured when GetEventsLogAsync was called, so handlers run on the
        /// UI thread if the call started there.
        /// </summary>
        private void OnGetEventsLogCompleted(object state) {
            // With no subscribers, the reply and any error are discarded without notice.
            if ((this.GetEventsLogCompleted != null)) {
                // The state posted by InvokeAsync is its own InvokeAsyncCompletedEventArgs, so
                // this cast holds for every call started through GetEventsLogAsync.
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                // When the call failed, Error is set and there are no results to use. Handlers
                // should check Error and Cancelled before reading the result properties.
                this.GetEventsLogCompleted(this, new GetEventsLogCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Convenience overload with a null userState. Handlers cannot tell apart overlapping calls
        /// made through this overload.
        /// </summary>
        public void GetEventsLogAsync(bool allevents) {
            this.GetEventsLogAsync(allevents, null);
        }
        
        /// <summary>
        /// allevents is boxed into index 0 of the array, which OnBeginGetEventsLog later unboxes.
        /// </summary>
        public void GetEventsLogAsync(bool allevents, object userState) {
            if ((this.onBeginGetEventsLogDelegate == null)) {
                this.onBeginGetEventsLogDelegate = new System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate(this.OnBeginGetEventsLog);
            }
            if ((this.onEndGetEventsLogDelegate == null)) {
                this.onEndGetEventsLogDelegate = new System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate(this.OnEndGetEventsLog);
            }
            if ((this.onGetEventsLogCompletedDelegate == null)) {
                this.onGetEventsLogCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetEventsLogCompleted);
            }
            // userState is never sent to the service. It stays with the local operation and comes
            // back as UserState in the GetEventsLogCompleted event.
            base.InvokeAsync(this.onBeginGetEventsLogDelegate, new object[] {
                        allevents}, this.onEndGetEventsLogDelegate, this.onGetEventsLogCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Passes the alarm collection to the channel exactly as given. This method does not check
        /// it, so an empty collection goes out as an empty request.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginAcquireAlarms(System.Collections.ObjectModel.ObservableCollection<AlarmDescriptor> alarms, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginAcquireAlarms(alarms, callback, asyncState);
        }
        
        /// <summary>
        /// AcquireAlarms has no out values, so the ServiceResult is its only outcome.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ServiceResult IScadaServices.EndAcquireAlarms(System.IAsyncResult result) {
            return base.Channel.EndAcquireAlarms(result);
        }
        
        /// <summary>
        /// Index 0 must hold the alarm collection. A reference cast lets null pass, so a null
        /// alarms argument reaches BeginAcquireAlarms as null rather than failing here.
        /// </summary>
        private System.IAsyncResult OnBeginAcquireAlarms(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            System.Collections.ObjectModel.ObservableCollection<AlarmDescriptor> alarms = ((System.Collections.ObjectModel.ObservableCollection<AlarmDescriptor>)(inValues[0]));
            return ((IScadaServices)(this)).BeginAcquireAlarms(alarms, callback, asyncState);
        }
        
        /// <summary>
        /// One-element array: the ServiceResult alone sits at index 0 of e.Results, which is what
        /// AcquireAlarmsCompletedEventArgs receives.
        /// </summary>
        private object[] OnEndAcquireAlarms(System.IAsyncResult result) {
            ServiceResult _result = ((IScadaServices)(this)).EndAcquireAlarms(result);
            return new object[] {
                    _result};
        }
        
        /// <summary>
        /// Runs on the captured synchronization context. If nothing is subscribed, the
        /// ServiceResult or error is dropped.
        /// </summary>
        private void OnAcquireAlarmsCompleted(object state) {
            if ((this.AcquireAlarmsCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.AcquireAlarmsCompleted(this, new AcquireAlarmsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void AcquireAlarmsAsync(System.Collections.ObjectModel.ObservableCollection<AlarmDescriptor> alarms) {
            this.AcquireAlarmsAsync(alarms, null);
        }
        
        /// <summary>
        /// Same lazy delegate setup as the other operations. The three fields are shared by every
        /// AcquireAlarmsAsync call on this client instance.
        /// </summary>
        public void AcquireAlarmsAsync(System.Collections.ObjectModel.ObservableCollection<AlarmDescriptor> alarms, object userState) {
            if ((this.onBeginAcquireAlarmsDelegate == null)) {
                this.onBeginAcquireAlarmsDelegate = new System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate(this.OnBeginAcquireAlarms);
            }
            if ((this.onEndAcquireAlarmsDelegate == null)) {
                this.onEndAcquireAlarmsDelegate = new System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate(this.OnEndAcquireAlarms);
            }
            if ((this.onAcquireAlarmsCompletedDelegate == null)) {
                this.onAcquireAlarmsCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnAcquireAlarmsCompleted);
            }
            // The collection goes into the array by reference, and OnBeginAcquireAlarms reads it
            // back from index 0.
            base.InvokeAsync(this.onBeginAcquireAlarmsDelegate, new object[] {
                        alarms}, this.onEndAcquireAlarmsDelegate, this.onAcquireAlarmsCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Forwards the reset request for the given alarms to the channel unchanged.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginResetAlarms(System.Collections.ObjectModel.ObservableCollection<AlarmDescriptor> alarms, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginResetAlarms(alarms, callback, asyncState);
        }
        
        /// <summary>
        /// The reset outcome comes back in two parts: a ServiceResult as the return value and a
        /// bool collection through the out parameter.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ServiceResult IScadaServices.EndResetAlarms(out System.Collections.ObjectModel.ObservableCollection<bool> results, System.IAsyncResult result) {
            return base.Channel.EndResetAlarms(out results, result);
        }
        
        private System.IAsyncResult OnBeginResetAlarms(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            // Reads the alarm collection from index 0, matching the one-element array that
            // ResetAlarmsAsync builds.
            System.Collections.ObjectModel.ObservableCollection<AlarmDescriptor> alarms = ((System.Collections.ObjectModel.ObservableCollection<AlarmDescriptor>)(inValues[0]));
            return ((IScadaServices)(this)).BeginResetAlarms(alarms, callback, asyncState);
        }
        
        /// <summary>
        /// The out collection goes to index 0 and the ServiceResult to index 1. For example, a
        /// reply holding two bools yields the array {collection of 2 bools, ServiceResult}.
        /// </summary>
        private object[] OnEndResetAlarms(System.IAsyncResult result) {
            System.Collections.ObjectModel.ObservableCollection<bool> results = base.GetDefaultValueForInitialization<System.Collections.ObjectModel.ObservableCollection<bool>>();
            ServiceResult _result = ((IScadaServices)(this)).EndResetAlarms(out results, result);
            return new object[] {
                    results,
                    _result};
        }
        
        /// <summary>
        /// Raises ResetAlarmsCompleted only if a handler is attached, passing the results array and
        /// the error, cancel and userState details from InvokeAsync.
        /// </summary>
        private void OnResetAlarmsCompleted(object state) {
            if ((this.ResetAlarmsCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.ResetAlarmsCompleted(this, new ResetAlarmsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void ResetAlarmsAsync(System.Collections.ObjectModel.ObservableCollection<AlarmDescriptor> alarms) {
            this.ResetAlarmsAsync(alarms, null);
        }
        
        /// <summary>
        /// The delegates are created only on first use. After that, each ResetAlarmsAsync call goes
        /// straight to InvokeAsync.
        /// </summary>
        public void ResetAlarmsAsync(System.Collections.ObjectModel.ObservableCollection<AlarmDescriptor> alarms, object userState) {
            if ((this.onBeginResetAlarmsDelegate == null)) {
                this.onBeginResetAlarmsDelegate = new System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate(this.OnBeginResetAlarms);
            }
            if ((this.onEndResetAlarmsDelegate == null)) {
                this.onEndResetAlarmsDelegate = new System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate(this.OnEndResetAlarms);
            }
            if ((this.onResetAlarmsCompletedDelegate == null)) {
                this.onResetAlarmsCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnResetAlarmsCompleted);
            }
            base.InvokeAsync(this.onBeginResetAlarmsDelegate, new object[] {
                        alarms}, this.onEndResetAlarmsDelegate, this.onResetAlarmsCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Forwards all five creation arguments and the async plumbing to the channel in the same
        /// order as the contract.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginCreateGroup(string serverName, int clientHandle, int updateRate, bool active, System.Collections.ObjectModel.ObservableCollection<ItemDescriptor> items, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginCreateGroup(serverName, clientHandle, updateRate, active, items, callback, asyncState);
        }
        
        /// <summary>
        /// Four out values come back alongside the ServiceResult: a bool collection, the group
        /// server handle, a collection of item server handles and a collection of ItemAttributes.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ServiceResult IScadaServices.EndCreateGroup(out System.Collections.ObjectModel.ObservableCollection<bool> results, out int groupServerHandle, out System.Collections.ObjectModel.ObservableCollection<int> itemsServerHandles, out System.Collections.ObjectModel.ObservableCollection<ItemAttributes> itemsAttributes, System.IAsyncResult result) {
            return base.Channel.EndCreateGroup(out results, out groupServerHandle, out itemsServerHandles, out itemsAttributes, result);
        }
        
        /// <summary>
        /// Five positional reads. The order serverName, clientHandle, updateRate, active, items
        /// must match the array built in CreateGroupAsync.
        /// </summary>
        private System.IAsyncResult OnBeginCreateGroup(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            string serverName = ((string)(inValues[0]));
            // The int and bool unboxings throw InvalidCastException if the slot holds another
            // type, for example a long boxed at index 1 instead of an int.
            int clientHandle = ((int)(inValues[1]));
            int updateRate = ((int)(inValues[2]));
            bool active = ((bool)(inValues[3]));
            System.Collections.ObjectModel.ObservableCollection<ItemDescriptor> items = ((System.Collections.ObjectModel.ObservableCollection<ItemDescriptor>)(inValues[4]));
            return ((IScadaServices)(this)).BeginCreateGroup(serverName, clientHandle, updateRate, active, items, callback, asyncState);
        }
        
        private object[] OnEndCreateGroup(System.IAsyncResult result) {
            // Every out variable gets a default placeholder first: null for the collections and 0
            // for groupServerHandle. If EndCreateGroup throws, InvokeAsync reports the exception
            // and none of these placeholders are returned.
            System.Collections.ObjectModel.ObservableCollection<bool> results = base.GetDefaultValueForInitialization<System.Collections.ObjectModel.ObservableCollection<bool>>();
            int groupServerHandle = base.GetDefaultValueForInitialization<int>();
            System.Collections.ObjectModel.ObservableCollection<int> itemsServerHandles = base.GetDefaultValueForInitialization<System.Collections.ObjectModel.ObservableCollection<int>>();
            System.Collections.ObjectModel.ObservableCollection<ItemAttributes> itemsAttributes = base.GetDefaultValueForInitialization<System.Collections.ObjectModel.ObservableCollection<ItemAttributes>>();
            ServiceResult _result = ((IScadaServices)(this)).EndCreateGroup(out results, out groupServerHandle, out itemsServerHandles, out itemsAttributes, result);
            // Five elements with _result last at index 4 and groupServerHandle boxed at index 1.
            // CreateGroupCompletedEventArgs receives this layout as is.
            return new object[] {
                    results,
                    groupServerHandle,
                    itemsServerHandles,
                    itemsAttributes,
                    _result};
        }
        
        /// <summary>
        /// Converts the posted InvokeAsyncCompletedEventArgs into CreateGroupCompletedEventArgs,
        /// which carries the five-element results array.
        /// </summary>
        private void OnCreateGroupCompleted(object state) {
            if ((this.CreateGroupCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.CreateGroupCompleted(this, new CreateGroupCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState to the six-argument overload.
        /// </summary>
        public void CreateGroupAsync(string serverName, int clientHandle, int updateRate, bool active, System.Collections.ObjectModel.ObservableCollection<ItemDescriptor> items) {
            this.CreateGroupAsync(serverName, clientHandle, updateRate, active, items, null);
        }
        
        /// <summary>
        /// Caches its three delegates on first use, the same way as the other operations in this
        /// class.
        /// </summary>
        public void CreateGroupAsync(string serverName, int clientHandle, int updateRate, bool active, System.Collections.ObjectModel.ObservableCollection<ItemDescriptor> items, object userState) {
            if ((this.onBeginCreateGroupDelegate == null)) {
                this.onBeginCreateGroupDelegate = new System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate(this.OnBeginCreateGroup);
            }
            if ((this.onEndCreateGroupDelegate == null)) {
                this.onEndCreateGroupDelegate = new System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate(this.OnEndCreateGroup);
            }
            if ((this.onCreateGroupCompletedDelegate == null)) {
                this.onCreateGroupCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnCreateGroupCompleted);
            }
            // The order of this array defines the inValues layout that OnBeginCreateGroup reads by
            // index. Inserting or reordering an element here requires the same change there.
            base.InvokeAsync(this.onBeginCreateGroupDelegate, new object[] {
                        serverName,
                        clientHandle,
                        updateRate,
                        active,
                        items}, this.onEndCreateGroupDelegate, this.onCreateGroupCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Sends the items to write for the named server and group handle straight to the channel,
        /// with no checks in this method.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginWrite(string serverName, int groupServerHandle, System.Collections.ObjectModel.ObservableCollection<ItemDescriptor> items, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginWrite(serverName, groupServerHandle, items, callback, asyncState);
        }
        
        /// <summary>
        /// Write outcomes come back as a collection of OPCNetWriteResult through the out parameter,
        /// and the ServiceResult as the return value.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ServiceResult IScadaServices.EndWrite(out System.Collections.ObjectModel.ObservableCollection<OPCNetWriteResult> results, System.IAsyncResult result) {
            return base.Channel.EndWrite(out results, result);
        }
        
        /// <summary>
        /// Three positional reads matching WriteAsync's array. The int unboxing at index 1 throws
        /// InvalidCastException if that slot is not an int.
        /// </summary>
        private System.IAsyncResult OnBeginWrite(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            string serverName = ((string)(inValues[0]));
            int groupServerHandle = ((int)(inValues[1]));
            System.Collections.ObjectModel.ObservableCollection<ItemDescriptor> items = ((System.Collections.ObjectModel.ObservableCollection<ItemDescriptor>)(inValues[2]));
            return ((IScadaServices)(this)).BeginWrite(serverName, groupServerHandle, items, callback, asyncState);
        }
        
        /// <summary>
        /// Returns {results, _result}, so WriteCompletedEventArgs finds the write results at index
        /// 0 and the ServiceResult at index 1.
        /// </summary>
        private object[] OnEndWrite(System.IAsyncResult result) {
            System.Collections.ObjectModel.ObservableCollection<OPCNetWriteResult> results = base.GetDefaultValueForInitialization<System.Collections.ObjectModel.ObservableCollection<OPCNetWriteResult>>();
            ServiceResult _result = ((IScadaServices)(this)).EndWrite(out results, result);
            return new object[] {
                    results,
                    _result};
        }
        
        /// <summary>
        /// Raises WriteCompleted only when a handler is attached. Without one, per-item failures
        /// reported in results go unseen.
        /// </summary>
        private void OnWriteCompleted(object state) {
            if ((this.WriteCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.WriteCompleted(this, new WriteCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void WriteAsync(string serverName, int groupServerHandle, System.Collections.ObjectModel.ObservableCollection<ItemDescriptor> items) {
            this.WriteAsync(serverName, groupServerHandle, items, null);
        }
        
        /// <summary>
        /// Same lazy delegate setup. The three fields are reused by all later WriteAsync calls.
        /// </summary>
        public void WriteAsync(string serverName, int groupServerHandle, System.Collections.ObjectModel.ObservableCollection<ItemDescriptor> items, object userState) {
            if ((this.onBeginWriteDelegate == null)) {
                this.onBeginWriteDelegate = new System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate(this.OnBeginWrite);
            }
            if ((this.onEndWriteDelegate == null)) {
                this.onEndWriteDelegate = new System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate(this.OnEndWrite);
            }
            if ((this.onWriteCompletedDelegate == null)) {
                this.onWriteCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnWriteCompleted);
            }
            // serverName, groupServerHandle and items fill indexes 0 to 2, which OnBeginWrite
            // reads in that order.
            base.InvokeAsync(this.onBeginWriteDelegate, new object[] {
                        serverName,
                        groupServerHandle,
                        items}, this.onEndWriteDelegate, this.onWriteCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Starts a refresh of the given group. The device flag is passed to the channel unchanged.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginRefreshGroup(string serverName, int groupHandle, bool device, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginRefreshGroup(serverName, groupHandle, device, callback, asyncState);
        }
        
        /// <summary>
        /// The only End member in this class that returns void, so a refresh reports neither a
        /// ServiceResult nor out values, only exceptions.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        void IScadaServices.EndRefreshGroup(System.IAsyncResult result) {
            base.Channel.EndRefreshGroup(result);
        }
        
        /// <summary>
        /// Unpacks serverName, groupHandle and device from indexes 0 to 2 of the array built in
        /// RefreshGroupAsync.
        /// </summary>
        private System.IAsyncResult OnBeginRefreshGroup(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            string serverName = ((string)(inValues[0]));
            int groupHandle = ((int)(inValues[1]));
            bool device = ((bool)(inValues[2]));
            return ((IScadaServices)(this)).BeginRefreshGroup(serverName, groupHandle, device, callback, asyncState);
        }
        
        /// <summary>
        /// Returning null is acceptable because OnRefreshGroupCompleted never reads Results. A
        /// failure in EndRefreshGroup still reaches handlers as Error.
        /// </summary>
        private object[] OnEndRefreshGroup(System.IAsyncResult result) {
            ((IScadaServices)(this)).EndRefreshGroup(result);
            return null;
        }
        
        private void OnRefreshGroupCompleted(object state) {
            if ((this.RefreshGroupCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                // Plain AsyncCompletedEventArgs carries only Error, Cancelled and UserState. A
                // handler can judge success only by Error being null and Cancelled being false.
                this.RefreshGroupCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void RefreshGroupAsync(string serverName, int groupHandle, bool device) {
            this.RefreshGroupAsync(serverName, groupHandle, device, null);
        }
        
        /// <summary>
        /// Builds the three delegates on first use and then starts the refresh through InvokeAsync.
        /// </summary>
        public void RefreshGroupAsync(string serverName, int groupHandle, bool device, object userState) {
            if ((this.onBeginRefreshGroupDelegate == null)) {
                this.onBeginRefreshGroupDelegate = new System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate(this.OnBeginRefreshGroup);
            }
            if ((this.onEndRefreshGroupDelegate == null)) {
                this.onEndRefreshGroupDelegate = new System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate(this.OnEndRefreshGroup);
            }
            if ((this.onRefreshGroupCompletedDelegate == null)) {
                this.onRefreshGroupCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnRefreshGroupCompleted);
            }
            base.InvokeAsync(this.onBeginRefreshGroupDelegate, new object[] {
                        serverName,
                        groupHandle,
                        device}, this.onEndRefreshGroupDelegate, this.onRefreshGroupCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Forwards the removal of one group, named by server and group handle, to the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginRemoveGroup(string serverName, int groupHandle, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginRemoveGroup(serverName, groupHandle, callback, asyncState);
        }
        
        /// <summary>
        /// The ServiceResult is the only outcome of a single-group removal.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ServiceResult IScadaServices.EndRemoveGroup(System.IAsyncResult result) {
            return base.Channel.EndRemoveGroup(result);
        }
        
        /// <summary>
        /// Reads serverName from index 0 and groupHandle from index 1, matching RemoveGroupAsync's
        /// two-element array.
        /// </summary>
        private System.IAsyncResult OnBeginRemoveGroup(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            string serverName = ((string)(inValues[0]));
            int groupHandle = ((int)(inValues[1]));
            return ((IScadaServices)(this)).BeginRemoveGroup(serverName, groupHandle, callback, asyncState);
        }
        
        /// <summary>
        /// A one-element results array holding only the ServiceResult, which is passed to
        /// RemoveGroupCompletedEventArgs.
        /// </summary>
        private object[] OnEndRemoveGroup(System.IAsyncResult result) {
            ServiceResult _result = ((IScadaServices)(this)).EndRemoveGroup(result);
            return new object[] {
                    _result};
        }
        
        /// <summary>
        /// Raises RemoveGroupCompleted only when subscribed, so an unobserved failure to remove the
        /// group is silently lost.
        /// </summary>
        private void OnRemoveGroupCompleted(object state) {
            if ((this.RemoveGroupCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.RemoveGroupCompleted(this, new RemoveGroupCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void RemoveGroupAsync(string serverName, int groupHandle) {
            this.RemoveGroupAsync(serverName, groupHandle, null);
        }
        
        /// <summary>
        /// Same lazy caching of the begin, end and completion delegates as the other operations.
        /// </summary>
        public void RemoveGroupAsync(string serverName, int groupHandle, object userState) {
            if ((this.onBeginRemoveGroupDelegate == null)) {
                this.onBeginRemoveGroupDelegate = new System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate(this.OnBeginRemoveGroup);
            }
            if ((this.onEndRemoveGroupDelegate == null)) {
                this.onEndRemoveGroupDelegate = new System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate(this.OnEndRemoveGroup);
            }
            if ((this.onRemoveGroupCompletedDelegate == null)) {
                this.onRemoveGroupCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnRemoveGroupCompleted);
            }
            base.InvokeAsync(this.onBeginRemoveGroupDelegate, new object[] {
                        serverName,
                        groupHandle}, this.onEndRemoveGroupDelegate, this.onRemoveGroupCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Sends two parallel collections as given. This method does not compare their counts.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginRemoveGroups(System.Collections.ObjectModel.ObservableCollection<string> serverNames, System.Collections.ObjectModel.ObservableCollection<int> groupHandles, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginRemoveGroups(serverNames, groupHandles, callback, asyncState);
        }
        
        /// <summary>
        /// A bool collection comes back through the out parameter together with the ServiceResult.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ServiceResult IScadaServices.EndRemoveGroups(out System.Collections.ObjectModel.ObservableCollection<bool> results, System.IAsyncResult result) {
            return base.Channel.EndRemoveGroups(out results, result);
        }
        
        /// <summary>
        /// Both collections are read back by reference cast, so a null in either slot passes
        /// through to BeginRemoveGroups.
        /// </summary>
        private System.IAsyncResult OnBeginRemoveGroups(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            System.Collections.ObjectModel.ObservableCollection<string> serverNames = ((System.Collections.ObjectModel.ObservableCollection<string>)(inValues[0]));
            System.Collections.ObjectModel.ObservableCollection<int> groupHandles = ((System.Collections.ObjectModel.ObservableCollection<int>)(inValues[1]));
            return ((IScadaServices)(this)).BeginRemoveGroups(serverNames, groupHandles, callback, asyncState);
        }
        
        /// <summary>
        /// Packs {results, _result}, with the bool collection at index 0 and the ServiceResult at
        /// index 1.
        /// </summary>
        private object[] OnEndRemoveGroups(System.IAsyncResult result) {
            System.Collections.ObjectModel.ObservableCollection<bool> results = base.GetDefaultValueForInitialization<System.Collections.ObjectModel.ObservableCollection<bool>>();
            ServiceResult _result = ((IScadaServices)(this)).EndRemoveGroups(out results, result);
            return new object[] {
                    results,
                    _result};
        }
        
        /// <summary>
        /// Converts the posted state into RemoveGroupsCompletedEventArgs, which carries the
        /// two-element array along with the error, cancel and userState details.
        /// </summary>
        private void OnRemoveGroupsCompleted(object state) {
            if ((this.RemoveGroupsCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.RemoveGroupsCompleted(this, new RemoveGroupsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState.
        /// </summary>
        public void RemoveGroupsAsync(System.Collections.ObjectModel.ObservableCollection<string> serverNames, System.Collections.ObjectModel.ObservableCollection<int> groupHandles) {
            this.RemoveGroupsAsync(serverNames, groupHandles, null);
        }
        
        /// <summary>
        /// On first use, creates and stores the three delegates for this operation, then starts the
        /// removal through InvokeAsync.
        /// </summary>
        public void RemoveGroupsAsync(System.Collections.ObjectModel.ObservableCollection<string> serverNames, System.Collections.ObjectModel.ObservableCollection<int> groupHandles, object userState) {
            if ((this.onBeginRemoveGroupsDelegate == null)) {
                this.onBeginRemoveGroupsDelegate = new System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate(this.OnBeginRemoveGroups);
            }
            if ((this.onEndRemoveGroupsDelegate == null)) {
                this.onEndRemoveGroupsDelegate = new System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate(this.OnEndRemoveGroups);
            }
            if ((this.onRemoveGroupsCompletedDelegate == null)) {
                this.onRemoveGroupsCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnRemoveGroupsCompleted);
            }
            base.InvokeAsync(this.onBeginRemoveGroupsDelegate, new object[] {
                        serverNames,
                        groupHandles}, this.onEndRemoveGroupsDelegate, this.onRemoveGroupsCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Four collections go to the channel unchanged. This method does not check that their
        /// counts agree.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginSetGroups(System.Collections.ObjectModel.ObservableCollection<string> serverNames, System.Collections.ObjectModel.ObservableCollection<int> groupHandles, System.Collections.ObjectModel.ObservableCollection<bool> activestates, System.Collections.ObjectModel.ObservableCollection<int> updaterates, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSetGroups(serverNames, groupHandles, activestates, updaterates, callback, asyncState);
        }
        
        /// <summary>
        /// A per-call bool collection comes back through the out parameter, and the ServiceResult
        /// as the return value.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ServiceResult IScadaServices.EndSetGroups(out System.Collections.ObjectModel.ObservableCollection<bool> results, System.IAsyncResult result) {
            return base.Channel.EndSetGroups(out results, result);
        }
        
        /// <summary>
        /// Reads four collections from indexes 0 to 3. Their order, serverNames, groupHandles,
        /// activestates, updaterates, must match the array built for this operation.
        /// </summary>
        private System.IAsyncResult OnBeginSetGroups(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            System.Collections.ObjectModel.ObservableCollection<string> serverNames = ((System.Collections.ObjectModel.ObservableCollection<string>)(inValues[0]));
            System.Collections.ObjectModel.ObservableCollection<int> groupHandles = ((System.Collections.ObjectModel.ObservableCollection<int>)(inValues[1]));
            System.Collections.ObjectModel.ObservableCollection<bool> activestates = ((System.Collections.ObjectModel.ObservableCollection<bool>)(inValues[2]));
            System.Collections.ObjectModel.ObservableCollection<int> updaterates = ((System.Collections.ObjectModel.ObservableCollection<int>)(inValues[3]));
            return ((IScadaServices)(this)).BeginSetGroups(serverNames, groupHandles, activestates, updaterates, callback, asyncState);
        }
        
        /// <summary>
        /// Returns {results, _result} in the same two-slot layout used by the other operations that
        /// return a bool collection.
        /// </summary>
        private object[] OnEndSetGroups(System.IAsyncResult result) {
            System.Collections.ObjectModel.ObservableCollection<bool> results = base.GetDefaultValueForInitialization<System.Collections.ObjectModel.ObservableCollection<bool>>();
            ServiceResult _result = ((IScadaServices)(this)).EndSetGroups(out results, result);
            return new object[] {
                    results,
                    _result};
        }
        
        /// <summary>
        /// Runs on the captured context and raises SetGroupsCompleted only when a handler is
        /// attached.
        /// </summary>
        private void OnSetGroupsCompleted(object state) {
            if ((this.SetGroupsCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.SetGroupsCompleted(this, new SetGroupsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards with a null userState to the five-argument overload.
        /// </summary>
        public void SetGroupsAsync(System.Collections.ObjectModel.ObservableCollection<string> serverNames, System.Collections.ObjectModel.ObservableCollection<int> groupHandles, System.Collections.ObjectModel.ObservableCollection<bool> activestates, System.Collections.ObjectModel.ObservableCollection<int> updaterates) {
            this.SetGroupsAsync(serverNames, groupHandles, activestates, updaterates, null);
        }
    }
}
