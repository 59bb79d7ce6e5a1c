/*
 * Client-side proxy for the IScadaServices duplex contract that exposes operations as event-based
 * async calls and turns server pushes into events. Each XxxAsync method creates three delegates
 * the first time it runs, caches them in fields and hands them to ClientBase.InvokeAsync.
 * OnBeginXxx starts the call on the channel. OnEndXxx completes it and packs the out values and
 * the ServiceResult into an object array. OnXxxCompleted receives that array on the
 * synchronization context captured when the call began and wraps it in typed event args.
 * OnBeginGetServerClock, OnBeginGetSchedulersAndTimeData and OnBeginOpen call VerifyCallbackEvents
 * first. ScadaServicesClientChannel, returned by CreateChannel, performs the wire calls by
 * operation name, and ScadaServicesClientCallback forwards DataChanged pushes to
 * OnDataChangedReceived.
 */
namespace SelriVo.Runtime.ScadaServices {
    public partial class ScadaServicesClient : System.ServiceModel.DuplexClientBase<IScadaServices>, IScadaServices {
        /// <summary>
        /// Completes the diagnostics call and packs its results into one array in the fixed order
        /// diagnotics, channelsStatus, result1. InvokeAsync passes this array on as e.Results, so
        /// these positions must match the positions GetDiagnoticsCompletedEventArgs reads.
        /// </summary>
        private object[] OnEndGetDiagnotics(System.IAsyncResult result) {
            // Both out locals start at the base class default for their type, which is null for
            // these reference types, and the End call overwrites them. If EndGetDiagnotics throws,
            // no array is returned and InvokeAsync reports the exception as the completion's
            // Error.
            ServerDiagnostic diagnotics = base.GetDefaultValueForInitialization<ServerDiagnostic>();
            System.Collections.ObjectModel.ObservableCollection<ChannelStatusDescriptor> channelsStatus = base.GetDefaultValueForInitialization<System.Collections.ObjectModel.ObservableCollection<ChannelStatusDescriptor>>();
            // The cast to IScadaServices sends the call to the interface implementation, the same
            // route the other OnEnd methods here use to reach their explicitly implemented End
            // methods.
            ServiceResult result1 = ((IScadaServices)(this)).EndGetDiagnotics(out diagnotics, out channelsStatus, result);
            return new object[] {
                    diagnotics,
                    channelsStatus,
                    result1};
        }
        /// <summary>
        /// Runs as the SendOrPostCallback that InvokeAsync posts once the call has finished. If
        /// nobody is subscribed, the outcome, including any error, is silently dropped. The state
        /// is the InvokeAsyncCompletedEventArgs that ClientBase builds, and its Results, Error,
        /// Cancelled and UserState pass unchanged into the typed args.
        /// </summary>
        private void OnGetDiagnoticsCompleted(object state) {
            if ((this.GetDiagnoticsCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.GetDiagnoticsCompleted(this, new GetDiagnoticsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }

        /// <summary>
        /// Starts the call with no user state, so handlers see null in e.UserState and cannot use
        /// it to tell overlapping calls apart.
        /// </summary>
        public void GetDiagnoticsAsync() {
            this.GetDiagnoticsAsync(null);
        }

        /// <summary>
        /// Each of the three delegates is built on first use and kept in a field, and later calls
        /// reuse the same instances. inValues is null because the operation has no inputs.
        /// userState travels through to the completed event so a handler can match a result to its
        /// request. The method returns at once, and the result arrives later through
        /// GetDiagnoticsCompleted.
        /// </summary>
        public void GetDiagnoticsAsync(object userState) {
            if ((this.onBeginGetDiagnoticsDelegate == null)) {
                this.onBeginGetDiagnoticsDelegate = new System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate(this.OnBeginGetDiagnotics);
            }
            if ((this.onEndGetDiagnoticsDelegate == null)) {
                this.onEndGetDiagnoticsDelegate = new System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate(this.OnEndGetDiagnotics);
            }
            if ((this.onGetDiagnoticsCompletedDelegate == null)) {
                this.onGetDiagnoticsCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetDiagnoticsCompleted);
            }
            base.InvokeAsync(this.onBeginGetDiagnoticsDelegate, null, this.onEndGetDiagnoticsDelegate, this.onGetDiagnoticsCompletedDelegate, userState);
        }

        /// <summary>
        /// Forwards straight to the channel. Because it is an explicit implementation, it can only
        /// be reached through an IScadaServices reference, and the attribute marks it as advanced
        /// for editor completion.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginGetServerClock(System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetServerClock(callback, asyncState);
        }

        /// <summary>
        /// Completes the clock request: serverdatetime is assigned by the channel and the channel's
        /// ServiceResult is returned as is.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        ServiceResult IScadaServices.EndGetServerClock(out System.DateTime serverdatetime, System.IAsyncResult result) {
            return base.Channel.EndGetServerClock(out serverdatetime, result);
        }

        /// <summary>
        /// Begin step for InvokeAsync. inValues is ignored because the clock request takes no
        /// inputs. VerifyCallbackEvents runs before the channel is touched, so a callback conflict
        /// stops the request before any message is sent.
        /// </summary>
        private System.IAsyncResult OnBeginGetServerClock(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            return ((IScadaServices)(this)).BeginGetServerClock(callback, asyncState);
        }

        /// <summary>
        /// DateTime is a value type, so this local starts at default(DateTime) rather than null.
        /// The array has two entries: the server time at index 0 and the ServiceResult at index 1.
        /// </summary>
        private object[] OnEndGetServerClock(System.IAsyncResult result) {
            System.DateTime serverdatetime = base.GetDefaultValueForInitialization<System.DateTime>();
            ServiceResult result1 = ((IScadaServices)(this)).EndGetServerClock(out serverdatetime, result);
            return new object[] {
                    serverdatetime,
                    result1};
        }

        /// <summary>
        /// Raises GetServerClockCompleted with the two-entry array from OnEndGetServerClock. The
        /// event is skipped when there are no subscribers.
        /// </summary>
        private void OnGetServerClockCompleted(object state) {
            if ((this.GetServerClockCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.GetServerClockCompleted(this, new GetServerClockCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }

        /// <summary>
        /// Convenience overload that passes a null user state.
        /// </summary>
        public void GetServerClockAsync() {
            this.GetServerClockAsync(null);
        }

        /// <summary>
        /// Follows the same pattern as GetDiagnoticsAsync, but with its own three delegate fields,
        /// so each operation keeps separate cached delegates.
        /// </summary>
        public void GetServerClockAsync(object userState) {
            if ((this.onBeginGetServerClockDelegate == null)) {
                this.onBeginGetServerClockDelegate = new System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate(this.OnBeginGetServerClock);
            }
            if ((this.onEndGetServerClockDelegate == null)) {
                this.onEndGetServerClockDelegate = new System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate(this.OnEndGetServerClock);
            }
            if ((this.onGetServerClockCompletedDelegate == null)) {
                this.onGetServerClockCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetServerClockCompleted);
            }
            base.InvokeAsync(this.onBeginGetServerClockDelegate, null, this.onEndGetServerClockDelegate, this.onGetServerClockCompletedDelegate, userState);
        }

        /// <summary>
        /// Passes only the callback and async state, because this request carries no inputs.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginGetSchedulersAndTimeData(System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetSchedulersAndTimeData(callback, asyncState);
        }

        /// <summary>
        /// Three collections come back from one call: schedulergroupnames, schedulers and clocks.
        /// The channel fills each one from its own result slot before the ServiceResult is
        /// returned.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        ServiceResult IScadaServices.EndGetSchedulersAndTimeData(out System.Collections.ObjectModel.ObservableCollection<string> schedulergroupnames, out System.Collections.ObjectModel.ObservableCollection<SchedulerEntityData> schedulers, out System.Collections.ObjectModel.ObservableCollection<ClockEntityData> clocks, System.IAsyncResult result) {
            return base.Channel.EndGetSchedulersAndTimeData(out schedulergroupnames, out schedulers, out clocks, result);
        }

        /// <summary>
        /// Checks the callback setup first and then starts the request. The request carries no
        /// inputs, so inValues is unused.
        /// </summary>
        private System.IAsyncResult OnBeginGetSchedulersAndTimeData(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            return ((IScadaServices)(this)).BeginGetSchedulersAndTimeData(callback, asyncState);
        }

        /// <summary>
        /// Builds a four-entry array: the three collections at indexes 0 to 2 and the ServiceResult
        /// at index 3. GetSchedulersAndTimeDataCompletedEventArgs receives the array in that order.
        /// </summary>
        private object[] OnEndGetSchedulersAndTimeData(System.IAsyncResult result) {
            System.Collections.ObjectModel.ObservableCollection<string> schedulergroupnames = base.GetDefaultValueForInitialization<System.Collections.ObjectModel.ObservableCollection<string>>();
            System.Collections.ObjectModel.ObservableCollection<SchedulerEntityData> schedulers = base.GetDefaultValueForInitialization<System.Collections.ObjectModel.ObservableCollection<SchedulerEntityData>>();
            System.Collections.ObjectModel.ObservableCollection<ClockEntityData> clocks = base.GetDefaultValueForInitialization<System.Collections.ObjectModel.ObservableCollection<ClockEntityData>>();
            ServiceResult result1 = ((IScadaServices)(this)).EndGetSchedulersAndTimeData(out schedulergroupnames, out schedulers, out clocks, result);
            return new object[] {
                    schedulergroupnames,
                    schedulers,
                    clocks,
                    result1};
        }

        /// <summary>
        /// Converts the posted completion state into GetSchedulersAndTimeDataCompletedEventArgs.
        /// The event is only raised when there is a subscriber.
        /// </summary>
        private void OnGetSchedulersAndTimeDataCompleted(object state) {
            if ((this.GetSchedulersAndTimeDataCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.GetSchedulersAndTimeDataCompleted(this, new GetSchedulersAndTimeDataCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }

        /// <summary>
        /// Convenience overload that passes a null user state.
        /// </summary>
        public void GetSchedulersAndTimeDataAsync() {
            this.GetSchedulersAndTimeDataAsync(null);
        }

        /// <summary>
        /// Builds its three delegates on first use and starts the request with a null inValues,
        /// because the operation has no inputs.
        /// </summary>
        public void GetSchedulersAndTimeDataAsync(object userState) {
            if ((this.onBeginGetSchedulersAndTimeDataDelegate == null)) {
                this.onBeginGetSchedulersAndTimeDataDelegate = new System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate(this.OnBeginGetSchedulersAndTimeData);
            }
            if ((this.onEndGetSchedulersAndTimeDataDelegate == null)) {
                this.onEndGetSchedulersAndTimeDataDelegate = new System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate(this.OnEndGetSchedulersAndTimeData);
            }
            if ((this.onGetSchedulersAndTimeDataCompletedDelegate == null)) {
                this.onGetSchedulersAndTimeDataCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetSchedulersAndTimeDataCompleted);
            }
            base.InvokeAsync(this.onBeginGetSchedulersAndTimeDataDelegate, null, this.onEndGetSchedulersAndTimeDataDelegate, this.onGetSchedulersAndTimeDataCompletedDelegate, userState);
        }

        /// <summary>
        /// state is the three-element array built by ScadaServicesClientCallback.DataChanged: [0]
        /// groupHandle, [1] clientHandles, [2] values. A push is not a reply to a request, so the
        /// args get a null error, cancelled set to false and a null user state. A push that arrives
        /// when nobody is subscribed is discarded here.
        /// </summary>
        private void OnDataChangedReceived(object state) {
            if ((this.DataChangedReceived != null)) {
                object[] results = ((object[])(state));
                this.DataChangedReceived(this, new DataChangedReceivedEventArgs(results, null, false, null));
            }
        }

        /// <summary>
        /// Throws InvalidOperationException only when useGeneratedCallback is false and
        /// DataChangedReceived has a subscriber. The message tells the caller to choose between
        /// supplying a callback InstanceContext and subscribing to callback events. When
        /// useGeneratedCallback is true the method does nothing.
        /// </summary>
        private void VerifyCallbackEvents() {
            if ((this.useGeneratedCallback == false)) {
                if ((this.DataChangedReceived != null)) {
                    throw new System.InvalidOperationException("Impossibile utilizzare gli eventi di callback quando è specificato il callback InstanceContext. Scegliere se specificare il callback InstanceContext o se sottoscrivere gli eventi di callback.");
                }
            }
        }

        /// <summary>
        /// Opening runs the same callback check, so the conflict is reported before the channel
        /// opens rather than on the first request.
        /// </summary>
        private System.IAsyncResult OnBeginOpen(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            return ((System.ServiceModel.ICommunicationObject)(this)).BeginOpen(callback, asyncState);
        }

        /// <summary>
        /// Open produces no values, so this returns null. OnOpenCompleted therefore builds plain
        /// AsyncCompletedEventArgs, which have no Results.
        /// </summary>
        private object[] OnEndOpen(System.IAsyncResult result) {
            ((System.ServiceModel.ICommunicationObject)(this)).EndOpen(result);
            return null;
        }

        /// <summary>
        /// Reports only Error, Cancelled and UserState, because the open step yields no results.
        /// </summary>
        private void OnOpenCompleted(object state) {
            if ((this.OpenCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.OpenCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState));
            }
        }

        /// <summary>
        /// Convenience overload that opens with a null user state.
        /// </summary>
        public void OpenAsync() {
            this.OpenAsync(null);
        }

        /// <summary>
        /// Uses the same lazy delegate caching as the operation calls, but goes through
        /// ICommunicationObject.BeginOpen and EndOpen instead of a contract operation.
        /// </summary>
        public void OpenAsync(object userState) {
            if ((this.onBeginOpenDelegate == null)) {
                this.onBeginOpenDelegate = new System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate(this.OnBeginOpen);
            }
            if ((this.onEndOpenDelegate == null)) {
                this.onEndOpenDelegate = new System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate(this.OnEndOpen);
            }
            if ((this.onOpenCompletedDelegate == null)) {
                this.onOpenCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnOpenCompleted);
            }
            base.InvokeAsync(this.onBeginOpenDelegate, null, this.onEndOpenDelegate, this.onOpenCompletedDelegate, userState);
        }

        /// <summary>
        /// Unlike opening, closing does not call VerifyCallbackEvents, so a client can be closed
        /// even when its callback setup conflicts.
        /// </summary>
        private System.IAsyncResult OnBeginClose(object[] inValues, System.AsyncCallback callback, object asyncState) {
            return ((System.ServiceModel.ICommunicationObject)(this)).BeginClose(callback, asyncState);
        }

        /// <summary>
        /// Close produces no values, so this returns null just as OnEndOpen does.
        /// </summary>
        private object[] OnEndClose(System.IAsyncResult result) {
            ((System.ServiceModel.ICommunicationObject)(this)).EndClose(result);
            return null;
        }

        /// <summary>
        /// Raises CloseCompleted with plain AsyncCompletedEventArgs. Any failure during close
        /// appears as e.Error.
        /// </summary>
        private void OnCloseCompleted(object state) {
            if ((this.CloseCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.CloseCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState));
            }
        }

        /// <summary>
        /// Convenience overload that closes with a null user state.
        /// </summary>
        public void CloseAsync() {
            this.CloseAsync(null);
        }

        /// <summary>
        /// Caches its three delegates in fields and starts an asynchronous close through
        /// InvokeAsync.
        /// </summary>
        public void CloseAsync(object userState) {
            if ((this.onBeginCloseDelegate == null)) {
                this.onBeginCloseDelegate = new System.ServiceModel.ClientBase<IScadaServices>.BeginOperationDelegate(this.OnBeginClose);
            }
            if ((this.onEndCloseDelegate == null)) {
                this.onEndCloseDelegate = new System.ServiceModel.ClientBase<IScadaServices>.EndOperationDelegate(this.OnEndClose);
            }
            if ((this.onCloseCompletedDelegate == null)) {
                this.onCloseCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnCloseCompleted);
            }
            base.InvokeAsync(this.onBeginCloseDelegate, null, this.onEndCloseDelegate, this.onCloseCompletedDelegate, userState);
        }

        /// <summary>
        /// Supplies ScadaServicesClientChannel as the channel. base.Channel in the explicit members
        /// above refers to this object, so every forwarded Begin and End call lands in it.
        /// </summary>
        protected override IScadaServices CreateChannel() {
            return new ScadaServicesClientChannel(this);
        }

        /// <summary>
        /// Receives server pushes. Initialize must bind it to a proxy before DataChanged runs;
        /// otherwise proxy is null and DataChanged throws NullReferenceException.
        /// </summary>
        private class ScadaServicesClientCallback : IScadaServicesCallback {
            private ScadaServicesClient proxy;

            /// <summary>
            /// Stores the proxy whose OnDataChangedReceived will receive pushes. Calling it again
            /// rebinds the callback to a different proxy.
            /// </summary>
            public void Initialize(ScadaServicesClient proxy) {
                this.proxy = proxy;
            }

            /// <summary>
            /// Packs the three arguments into an array in the order OnDataChangedReceived reads
            /// them back. The collections are passed on as received, not copied.
            /// </summary>
            public void DataChanged(int groupHandle, System.Collections.ObjectModel.ObservableCollection<int> clientHandles, System.Collections.ObjectModel.ObservableCollection<DataValue> values) {
                this.proxy.OnDataChangedReceived(new object[] {
                            groupHandle,
                            clientHandles,
                            values});
            }
        }

        private partial class ScadaServicesClientChannel : System.ServiceModel.ClientBase<IScadaServices>.ChannelBase<IScadaServices>, IScadaServices {

            /// <summary>
            /// Hands the duplex client to ChannelBase, which uses it to send the named operations
            /// below.
            /// </summary>
            public ScadaServicesClientChannel(System.ServiceModel.DuplexClientBase<IScadaServices> client) : 
                    base(client) {
            }

            /// <summary>
            /// Each Begin method here puts its inputs into _args in parameter order and starts the
            /// call under a name that must match the contract's operation name. CreateSession has
            /// three inputs, and requestedSessionTimeout is boxed at index 2.
            /// </summary>
            public System.IAsyncResult BeginCreateSession(string sessionName, string clientDescription, int requestedSessionTimeout, System.AsyncCallback callback, object asyncState) {
                object[] _args = new object[3];
                _args[0] = sessionName;
                _args[1] = clientDescription;
                _args[2] = requestedSessionTimeout;
                System.IAsyncResult _result = base.BeginInvoke("CreateSession", _args, callback, asyncState);
                return _result;
            }

            /// <summary>
            /// Each End array is sized to the operation's out parameters. CreateSession has none,
            /// so the array is empty and only the return value, cast to ServiceResult, is read.
            /// </summary>
            public ServiceResult EndCreateSession(System.IAsyncResult result) {
                object[] _args = new object[0];
                ServiceResult _result = ((ServiceResult)(base.EndInvoke("CreateSession", _args, result)));
                return _result;
            }

            /// <summary>
            /// RefreshSession sends no inputs, so the argument array is empty.
            /// </summary>
            public System.IAsyncResult BeginRefreshSession(System.AsyncCallback callback, object asyncState) {
                object[] _args = new object[0];
                System.IAsyncResult _result = base.BeginInvoke("RefreshSession", _args, callback, asyncState);
                return _result;
            }

            /// <summary>
            /// No out values: the empty array only satisfies EndInvoke's signature.
            /// </summary>
            public ServiceResult EndRefreshSession(System.IAsyncResult result) {
                object[] _args = new object[0];
                ServiceResult _result = ((ServiceResult)(base.EndInvoke("RefreshSession", _args, result)));
                return _result;
            }

            /// <summary>
            /// Starts the session refresh that also reports state, again with an empty input array.
            /// </summary>
            public System.IAsyncResult BeginRefreshSessionWithStates(System.AsyncCallback callback, object asyncState) {
                object[] _args = new object[0];
                System.IAsyncResult _result = base.BeginInvoke("RefreshSessionWithStates", _args, callback, asyncState);
                return _result;
            }

            /// <summary>
            /// One out slot: EndInvoke fills _args[0], which is unboxed to bool, so it must hold a
            /// boxed bool for the cast to succeed.
            /// </summary>
            public ServiceResult EndRefreshSessionWithStates(out bool maintenance, System.IAsyncResult result) {
                object[] _args = new object[1];
                ServiceResult _result = ((ServiceResult)(base.EndInvoke("RefreshSessionWithStates", _args, result)));
                maintenance = ((bool)(_args[0]));
                return _result;
            }

            /// <summary>
            /// Three inputs in order: username, password, requestedlevel. The enum value is boxed
            /// at index 2.
            /// </summary>
            public System.IAsyncResult BeginLogin(string username, string password, UserSecurityCategories requestedlevel, System.AsyncCallback callback, object asyncState) {
                object[] _args = new object[3];
                _args[0] = username;
                _args[1] = password;
                _args[2] = requestedlevel;
                System.IAsyncResult _result = base.BeginInvoke("Login", _args, callback, asyncState);
                return _result;
            }

            /// <summary>
            /// EndInvoke fills two out slots: [0] becomes user and [1] becomes license. The indexes
            /// follow the order of the out parameters.
            /// </summary>
            public ServiceResult EndLogin(out UserDescriptor user, out LicenseDescriptor license, System.IAsyncResult result) {
                object[] _args = new object[2];
                ServiceResult _result = ((ServiceResult)(base.EndInvoke("Login", _args, result)));
                user = ((UserDescriptor)(_args[0]));
                license = ((LicenseDescriptor)(_args[1]));
                return _result;
            }

            /// <summary>
            /// Four strings in order: the current username and password at indexes 0 and 1, the new
            /// pair at 2 and 3.
            /// </summary>
            public System.IAsyncResult BeginChangeCredential(string username, string password, string newusername, string newpassword, System.AsyncCallback callback, object asyncState) {
                object[] _args = new object[4];
                _args[0] = username;
                _args[1] = password;
                _args[2] = newusername;
                _args[3] = newpassword;
                System.IAsyncResult _result = base.BeginInvoke("ChangeCredential", _args, callback, asyncState);
                return _result;
            }

            /// <summary>
            /// No out values. Only the ServiceResult is read back.
            /// </summary>
            public ServiceResult EndChangeCredential(System.IAsyncResult result) {
                object[] _args = new object[0];
                ServiceResult _result = ((ServiceResult)(base.EndInvoke("ChangeCredential", _args, result)));
                return _result;
            }

            /// <summary>
            /// Logout sends no inputs.
            /// </summary>
            public System.IAsyncResult BeginLogout(System.AsyncCallback callback, object asyncState) {
                object[] _args = new object[0];
                System.IAsyncResult _result = base.BeginInvoke("Logout", _args, callback, asyncState);
                return _result;
            }

            /// <summary>
            /// Returns the ServiceResult from EndInvoke. The empty array means the call has no out
            /// values.
            /// </summary>
            public ServiceResult EndLogout(System.IAsyncResult result) {
                object[] _args = new object[0];
                ServiceResult _result = ((ServiceResult)(base.EndInvoke("Logout", _args, result)));
                return _result;
            }

            /// <summary>
            /// Plant browsing sends no inputs.
            /// </summary>
            public System.IAsyncResult BeginBrowsePlants(System.AsyncCallback callback, object asyncState) {
                object[] _args = new object[0];
                System.IAsyncResult _result = base.BeginInvoke("BrowsePlants", _args, callback, asyncState);
                return _result;
            }

            /// <summary>
            /// The single out slot holds the plant list, which is cast to
            /// ObservableCollection&lt;PlantDescriptor&gt;.
            /// </summary>
            public ServiceResult EndBrowsePlants(out System.Collections.ObjectModel.ObservableCollection<PlantDescriptor> plantsList, System.IAsyncResult result) {
                object[] _args = new object[1];
                ServiceResult _result = ((ServiceResult)(base.EndInvoke("BrowsePlants", _args, result)));
                plantsList = ((System.Collections.ObjectModel.ObservableCollection<PlantDescriptor>)(_args[0]));
                return _result;
            }

            /// <summary>
            /// Two inputs: plantName at index 0 and the boxed downloadXAP flag at index 1.
            /// </summary>
            public System.IAsyncResult BeginOpenPlant(string plantName, bool downloadXAP, System.AsyncCallback callback, object asyncState) {
                object[] _args = new object[2];
                _args[0] = plantName;
                _args[1] = downloadXAP;
                System.IAsyncResult _result = base.BeginInvoke("OpenPlant", _args, callback, asyncState);
                return _result;
            }

            /// <summary>
            /// Two outs: the plant configuration at index 0 and the raw XAPFile bytes at index 1.
            /// The casts pass null through unchanged.
            /// </summary>
            public ServiceResult EndOpenPlant(out PlantConfiguration plantconfiguration, out byte[] XAPFile, System.IAsyncResult result) {
                object[] _args = new object[2];
                ServiceResult _result = ((ServiceResult)(base.EndInvoke("OpenPlant", _args, result)));
                plantconfiguration = ((PlantConfiguration)(_args[0]));
                XAPFile = ((byte[])(_args[1]));
                return _result;
            }

            /// <summary>
            /// Closing a plant sends no inputs.
            /// </summary>
            public System.IAsyncResult BeginClosePlant(System.AsyncCallback callback, object asyncState) {
                object[] _args = new object[0];
                System.IAsyncResult _result = base.BeginInvoke("ClosePlant", _args, callback, asyncState);
                return _result;
            }

            /// <summary>
            /// No out values. Only the ServiceResult is read back.
            /// </summary>
            public ServiceResult EndClosePlant(System.IAsyncResult result) {
                object[] _args = new object[0];
                ServiceResult _result = ((ServiceResult)(base.EndInvoke("ClosePlant", _args, result)));
                return _result;
            }

            /// <summary>
            /// Alarm retrieval sends no inputs.
            /// </summary>
            public System.IAsyncResult BeginGetAlarms(System.AsyncCallback callback, object asyncState) {
                object[] _args = new object[0];
                System.IAsyncResult _result = base.BeginInvoke("GetAlarms", _args, callback, asyncState);
                return _result;
            }

            /// <summary>
            /// The single out slot holds the current alarms as an
            /// ObservableCollection&lt;AlarmDescriptor&gt;.
            /// </summary>
            public ServiceResult EndGetAlarms(out System.Collections.ObjectModel.ObservableCollection<AlarmDescriptor> alarms, System.IAsyncResult result) {
                object[] _args = new object[1];
                ServiceResult _result = ((ServiceResult)(base.EndInvoke("GetAlarms", _args, result)));
                alarms = ((System.Collections.ObjectModel.ObservableCollection<AlarmDescriptor>)(_args[0]));
                return _result;
            }

            /// <summary>
            /// One input: seconds, boxed as an int at index 0.
            /// </summary>
            public System.IAsyncResult BeginSetMaintenance(int seconds, System.AsyncCallback callback, object asyncState) {
                object[] _args = new object[1];
                _args[0] = seconds;
                System.IAsyncResult _result = base.BeginInvoke("SetMaintenance", _args, callback, asyncState);
                return _result;
            }

            /// <summary>
            /// No out values. The ServiceResult is the only outcome.
            /// </summary>
            public ServiceResult EndSetMaintenance(System.IAsyncResult result) {
                object[] _args = new object[0];
                ServiceResult _result = ((ServiceResult)(base.EndInvoke("SetMaintenance", _args, result)));
                return _result;
            }

            /// <summary>
            /// One input: the plant name whose users are loaded.
            /// </summary>
            public System.IAsyncResult BeginLoadUsersConfiguration(string plantname, System.AsyncCallback callback, object asyncState) {
                object[] _args = new object[1];
                _args[0] = plantname;
                System.IAsyncResult _result = base.BeginInvoke("LoadUsersConfiguration", _args, callback, asyncState);
                return _result;
            }

            /// <summary>
            /// The single out slot holds the user list for that plant.
            /// </summary>
            public ServiceResult EndLoadUsersConfiguration(out System.Collections.ObjectModel.ObservableCollection<UserDescriptor> users, System.IAsyncResult result) {
                object[] _args = new object[1];
                ServiceResult _result = ((ServiceResult)(base.EndInvoke("LoadUsersConfiguration", _args, result)));
                users = ((System.Collections.ObjectModel.ObservableCollection<UserDescriptor>)(_args[0]));
                return _result;
            }

            /// <summary>
            /// Sends the whole user collection as a single argument at index 0.
            /// </summary>
            public System.IAsyncResult BeginSaveUsersConfiguration(System.Collections.ObjectModel.ObservableCollection<UserDescriptor> users, System.AsyncCallback callback, object asyncState) {
                object[] _args = new object[1];
                _args[0] = users;
                System.IAsyncResult _result = base.BeginInvoke("SaveUsersConfiguration", _args, callback, asyncState);
                return _result;
            }

            /// <summary>
            /// The single out slot holds one AddUserResult collection.
            /// </summary>
            public ServiceResult EndSaveUsersConfiguration(out System.Collections.ObjectModel.ObservableCollection<AddUserResult> results, System.IAsyncResult result) {
                object[] _args = new object[1];
                ServiceResult _result = ((ServiceResult)(base.EndInvoke("SaveUsersConfiguration", _args, result)));
                results = ((System.Collections.ObjectModel.ObservableCollection<AddUserResult>)(_args[0]));
                return _result;
            }

            /// <summary>
            /// Loading the alarm configuration sends no inputs.
            /// </summary>
            public System.IAsyncResult BeginLoadAlarmsConfiguration(System.AsyncCallback callback, object asyncState) {
                object[] _args = new object[0];
                System.IAsyncResult _result = base.BeginInvoke("LoadAlarmsConfiguration", _args, callback, asyncState);
                return _result;
            }

            /// <summary>
            /// Two outs: alarm configurations at index 0 and recipients at index 1.
            /// </summary>
            public ServiceResult EndLoadAlarmsConfiguration(out System.Collections.ObjectModel.ObservableCollection<AlarmConfigDescriptor> alarms, out System.Collections.ObjectModel.ObservableCollection<RecipientDescriptor> recipients, System.IAsyncResult result) {
                object[] _args = new object[2];
                ServiceResult _result = ((ServiceResult)(base.EndInvoke("LoadAlarmsConfiguration", _args, result)));
                alarms = ((System.Collections.ObjectModel.ObservableCollection<AlarmConfigDescriptor>)(_args[0]));
                recipients = ((System.Collections.ObjectModel.ObservableCollection<RecipientDescriptor>)(_args[1]));
                return _result;
            }

            /// <summary>
            /// Two inputs in order: alarm configurations, then recipients, the same order that
            /// EndLoadAlarmsConfiguration returns them in.
            /// </summary>
            public System.IAsyncResult BeginSaveAlarmsConfiguration(System.Collections.ObjectModel.ObservableCollection<AlarmConfigDescriptor> alarms, System.Collections.ObjectModel.ObservableCollection<RecipientDescriptor> recipients, System.AsyncCallback callback, object asyncState) {
                object[] _args = new object[2];
                _args[0] = alarms;
                _args[1] = recipients;
                System.IAsyncResult _result = base.BeginInvoke("SaveAlarmsConfiguration", _args, callback, asyncState);
                return _result;
            }

            /// <summary>
            /// No out values. Only the ServiceResult is read back.
            /// </summary>
            public ServiceResult EndSaveAlarmsConfiguration(System.IAsyncResult result) {
                object[] _args = new object[0];
                ServiceResult _result = ((ServiceResult)(base.EndInvoke("SaveAlarmsConfiguration", _args, result)));
                return _result;
            }

            /// <summary>
            /// Fetching the full alarm log sends no inputs.
            /// </summary>
            public System.IAsyncResult BeginGetAlarmsLog(System.AsyncCallback callback, object asyncState) {
                object[] _args = new object[0];
                System.IAsyncResult _result = base.BeginInvoke("GetAlarmsLog", _args, callback, asyncState);
                return _result;
            }

            /// <summary>
            /// The single out slot holds AlarmLogEntryDescriptor entries.
            /// </summary>
            public ServiceResult EndGetAlarmsLog(out System.Collections.ObjectModel.ObservableCollection<AlarmLogEntryDescriptor> alarms, System.IAsyncResult result) {
                object[] _args = new object[1];
                ServiceResult _result = ((ServiceResult)(base.EndInvoke("GetAlarmsLog", _args, result)));
                alarms = ((System.Collections.ObjectModel.ObservableCollection<AlarmLogEntryDescriptor>)(_args[0]));
                return _result;
            }

            /// <summary>
            /// One input: the alarm source whose log is requested.
            /// </summary>
            public System.IAsyncResult BeginGetAlarmLog(string alarmsource, System.AsyncCallback callback, object asyncState) {
                object[] _args = new object[1];
                _args[0] = alarmsource;
                System.IAsyncResult _result = base.BeginInvoke("GetAlarmLog", _args, callback, asyncState);
                return _result;
            }

            /// <summary>
            /// Uses the same out type as EndGetAlarmsLog, but it is read from the GetAlarmLog
            /// operation's slot.
            /// </summary>
            public ServiceResult EndGetAlarmLog(out System.Collections.ObjectModel.ObservableCollection<AlarmLogEntryDescriptor> alarms, System.IAsyncResult result) {
                object[] _args = new object[1];
                ServiceResult _result = ((ServiceResult)(base.EndInvoke("GetAlarmLog", _args, result)));
                alarms = ((System.Collections.ObjectModel.ObservableCollection<AlarmLogEntryDescriptor>)(_args[0]));
                return _result;
            }

            /// <summary>
            /// One input: the boxed allevents flag.
            /// </summary>
            public System.IAsyncResult BeginGetEventsLog(bool allevents, System.AsyncCallback callback, object asyncState) {
                object[] _args = new object[1];
                _args[0] = allevents;
                System.IAsyncResult _result = base.BeginInvoke("GetEventsLog", _args, callback, asyncState);
                return _result;
            }

            /// <summary>
            /// The single out slot holds EventLogEntryDescriptor entries.
            /// </summary>
            public ServiceResult EndGetEventsLog(out System.Collections.ObjectModel.ObservableCollection<EventLogEntryDescriptor> events, System.IAsyncResult result) {
                object[] _args = new object[1];
                ServiceResult _result = ((ServiceResult)(base.EndInvoke("GetEventsLog", _args, result)));
                events = ((System.Collections.ObjectModel.ObservableCollection<EventLogEntryDescriptor>)(_args[0]));
                return _result;
            }

            /// <summary>
            /// Sends the alarm collection to acknowledge as the only argument.
            /// </summary>
            public System.IAsyncResult BeginAcquireAlarms(System.Collections.ObjectModel.ObservableCollection<AlarmDescriptor> alarms, System.AsyncCallback callback, object asyncState) {
                object[] _args = new object[1];
                _args[0] = alarms;
                System.IAsyncResult _result = base.BeginInvoke("AcquireAlarms", _args, callback, asyncState);
                return _result;
            }

            /// <summary>
            /// No out values. Only the ServiceResult is read back.
            /// </summary>
            public ServiceResult EndAcquireAlarms(System.IAsyncResult result) {
                object[] _args = new object[0];
                ServiceResult _result = ((ServiceResult)(base.EndInvoke("AcquireAlarms", _args, result)));
                return _result;
            }

            /// <summary>
            /// Sends the alarm collection to reset as the only argument.
            /// </summary>
            public System.IAsyncResult BeginResetAlarms(System.Collections.ObjectModel.ObservableCollection<AlarmDescriptor> alarms, System.AsyncCallback callback, object asyncState) {
                object[] _args = new object[1];
                _args[0] = alarms;
                System.IAsyncResult _result = base.BeginInvoke("ResetAlarms", _args, callback, asyncState);
                return _result;
            }

            /// <summary>
            /// The single out slot holds a bool collection for the reset request.
            /// </summary>
            public ServiceResult EndResetAlarms(out System.Collections.ObjectModel.ObservableCollection<bool> results, System.IAsyncResult result) {
                object[] _args = new object[1];
                ServiceResult _result = ((ServiceResult)(base.EndInvoke("ResetAlarms", _args, result)));
                results = ((System.Collections.ObjectModel.ObservableCollection<bool>)(_args[0]));
                return _result;
            }

            /// <summary>
            /// Five inputs in order: serverName, clientHandle, updateRate, active and items. The
            /// two ints and the bool are boxed at indexes 1 to 3.
            /// </summary>
            public System.IAsyncResult BeginCreateGroup(string serverName, int clientHandle, int updateRate, bool active, System.Collections.ObjectModel.ObservableCollection<ItemDescriptor> items, System.AsyncCallback callback, object asyncState) {
                object[] _args = new object[5];
                _args[0] = serverName;
                _args[1] = clientHandle;
                _args[2] = updateRate;
                _args[3] = active;
                _args[4] = items;
                System.IAsyncResult _result = base.BeginInvoke("CreateGroup", _args, callback, asyncState);
                return _result;
            }

            /// <summary>
            /// Four out slots: results at index 0, the group server handle unboxed from index 1 as
            /// an int, item server handles at index 2 and item attributes at index 3. A null in
            /// slot 1 would make the unboxing throw.
            /// </summary>
            public ServiceResult EndCreateGroup(out System.Collections.ObjectModel.ObservableCollection<bool> results, out int groupServerHandle, out System.Collections.ObjectModel.ObservableCollection<int> itemsServerHandles, out System.Collections.ObjectModel.ObservableCollection<ItemAttributes> itemsAttributes, System.IAsyncResult result) {
                object[] _args = new object[4];
                ServiceResult _result = ((ServiceResult)(base.EndInvoke("CreateGroup", _args, result)));
                results = ((System.Collections.ObjectModel.ObservableCollection<bool>)(_args[0]));
                groupServerHandle = ((int)(_args[1]));
                itemsServerHandles = ((System.Collections.ObjectModel.ObservableCollection<int>)(_args[2]));
                itemsAttributes = ((System.Collections.ObjectModel.ObservableCollection<ItemAttributes>)(_args[3]));
                return _result;
            }

            /// <summary>
            /// Three inputs: serverName, the boxed groupServerHandle, and the items to write.
            /// </summary>
            public System.IAsyncResult BeginWrite(string serverName, int groupServerHandle, System.Collections.ObjectModel.ObservableCollection<ItemDescriptor> items, System.AsyncCallback callback, object asyncState) {
                object[] _args = new object[3];
                _args[0] = serverName;
                _args[1] = groupServerHandle;
                _args[2] = items;
                System.IAsyncResult _result = base.BeginInvoke("Write", _args, callback, asyncState);
                return _result;
            }

            /// <summary>
            /// The single out slot holds OPCNetWriteResult entries for the write request.
            /// </summary>
            public ServiceResult EndWrite(out System.Collections.ObjectModel.ObservableCollection<OPCNetWriteResult> results, System.IAsyncResult result) {
                object[] _args = new object[1];
                ServiceResult _result = ((ServiceResult)(base.EndInvoke("Write", _args, result)));
                results = ((System.Collections.ObjectModel.ObservableCollection<OPCNetWriteResult>)(_args[0]));
                return _result;
            }

            /// <summary>
            /// Three inputs: serverName, the boxed groupHandle and the boxed device flag.
            /// </summary>
            public System.IAsyncResult BeginRefreshGroup(string serverName, int groupHandle, bool device, System.AsyncCallback callback, object asyncState) {
                object[] _args = new object[3];
                _args[0] = serverName;
                _args[1] = groupHandle;
                _args[2] = device;
                System.IAsyncResult _result = base.BeginInvoke("RefreshGroup", _args, callback, asyncState);
                return _result;
            }

            /// <summary>
            /// This End returns void, so EndInvoke's return value is discarded. EndInvoke is still
            /// needed to finish the call and to raise any fault the server returned.
            /// </summary>
            public void EndRefreshGroup(System.IAsyncResult result) {
                object[] _args = new object[0];
                base.EndInvoke("RefreshGroup", _args, result);
            }

            /// <summary>
            /// Two inputs: serverName and the boxed groupHandle.
            /// </summary>
            public System.IAsyncResult BeginRemoveGroup(string serverName, int groupHandle, System.AsyncCallback callback, object asyncState) {
                object[] _args = new object[2];
                _args[0] = serverName;
                _args[1] = groupHandle;
                System.IAsyncResult _result = base.BeginInvoke("RemoveGroup", _args, callback, asyncState);
                return _result;
            }

            /// <summary>
            /// No out values. Only the ServiceResult is read back.
            /// </summary>
            public ServiceResult EndRemoveGroup(System.IAsyncResult result) {
                object[] _args = new object[0];
                ServiceResult _result = ((ServiceResult)(base.EndInvoke("RemoveGroup", _args, result)));
                return _result;
            }

            /// <summary>
            /// Two collections are sent side by side: server names at index 0 and group handles at
            /// index 1.
            /// </summary>
            public System.IAsyncResult BeginRemoveGroups(System.Collections.ObjectModel.ObservableCollection<string> serverNames, System.Collections.ObjectModel.ObservableCollection<int> groupHandles, System.AsyncCallback callback, object asyncState) {
                object[] _args = new object[2];
                _args[0] = serverNames;
                _args[1] = groupHandles;
                System.IAsyncResult _result = base.BeginInvoke("RemoveGroups", _args, callback, asyncState);
                return _result;
            }

            /// <summary>
            /// The single out slot holds a bool collection for the removal request.
            /// </summary>
            public ServiceResult EndRemoveGroups(out System.Collections.ObjectModel.ObservableCollection<bool> results, System.IAsyncResult result) {
                object[] _args = new object[1];
                ServiceResult _result = ((ServiceResult)(base.EndInvoke("RemoveGroups", _args, result)));
                results = ((System.Collections.ObjectModel.ObservableCollection<bool>)(_args[0]));
                return _result;
            }

            /// <summary>
            /// Four collections in order: serverNames, groupHandles, activestates and updaterates.
            /// Each goes into the argument array as a single object.
            /// </summary>
            public System.IAsyncResult BeginSetGroups(System.Collections.ObjectModel.ObservableCollection<string> serverNames, System.Collections.ObjectModel.ObservableCollection<int> groupHandles, System.Collections.ObjectModel.ObservableCollection<bool> activestates, System.Collections.ObjectModel.ObservableCollection<int> updaterates, System.AsyncCallback callback, object asyncState) {
                object[] _args = new object[4];
                _args[0] = serverNames;
                _args[1] = groupHandles;
                _args[2] = activestates;
                _args[3] = updaterates;
                System.IAsyncResult _result = base.BeginInvoke("SetGroups", _args, callback, asyncState);
                return _result;
            }
        }
    }
}
