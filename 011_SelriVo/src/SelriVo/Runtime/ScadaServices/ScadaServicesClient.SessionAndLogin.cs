/*
 * Exposes the session, login, credential, logout and plant-browsing operations of the
 * IScadaServices duplex contract in two forms: explicit Begin/End interface members that forward
 * straight to the channel, and event-based XxxAsync methods. An XxxAsync call lazily creates three
 * delegates and hands them to ClientBase.InvokeAsync with a packed argument array. InvokeAsync
 * runs the OnBegin delegate, calls the OnEnd delegate when the channel operation finishes, and
 * posts the OnXxxCompleted delegate through the operation's synchronization context. OnEnd packs
 * out-values and the ServiceResult into an object array, and OnXxxCompleted wraps that array in a
 * typed event-args object before raising the matching Completed event. Each cached delegate field
 * is shared by every call of the same operation on one client instance.
 */
namespace SelriVo.Runtime.ScadaServices {
    using System;
    
    
    public partial class ScadaServicesClient : System.ServiceModel.DuplexClientBase<IScadaServices>, IScadaServices {
        
        /// <summary>
        /// Explicit interface member, so it is reachable only through an IScadaServices reference;
        /// that is why the OnBegin helper casts this to the interface. It adds no logic of its own
        /// and simply forwards to the channel proxy, which does the messaging.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginCreateSession(string sessionName, string clientDescription, int requestedSessionTimeout, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginCreateSession(sessionName, clientDescription, requestedSessionTimeout, callback, asyncState);
        }
        
        /// <summary>
        /// Must receive the IAsyncResult that BeginCreateSession returned. A fault or transport
        /// error from the operation is thrown here, not from the Begin call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ServiceResult IScadaServices.EndCreateSession(System.IAsyncResult result) {
            return base.Channel.EndCreateSession(result);
        }
        
        /// <summary>
        /// Serves as the BeginOperationDelegate for InvokeAsync. inValues is the array built in
        /// CreateSessionAsync, so its order (name, description, timeout) must match the indices
        /// unpacked here. For example, putting the timeout in slot 0 would make the string cast
        /// throw InvalidCastException.
        /// </summary>
        private System.IAsyncResult OnBeginCreateSession(object[] inValues, System.AsyncCallback callback, object asyncState) {
            VerifyCallbackEvents();
            string sessionName = ((string)(inValues[0]));
            string clientDescription = ((string)(inValues[1]));
            int requestedSessionTimeout = ((int)(inValues[2]));
            return ((IScadaServices)(this)).BeginCreateSession(sessionName, clientDescription, requestedSessionTimeout, callback, asyncState);
        }
        
        /// <summary>
        /// Serves as the EndOperationDelegate. InvokeAsync stores the returned array as the Results
        /// of the completion args, so the ServiceResult sits at index 0 for the event args built in
        /// OnCreateSessionCompleted.
        /// </summary>
        private object[] OnEndCreateSession(System.IAsyncResult result) {
            ServiceResult retVal = ((IScadaServices)(this)).EndCreateSession(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Runs once End has returned or thrown. state carries Results, Error, Cancelled and
        /// UserState from InvokeAsync. If no handler is attached, the outcome is dropped without
        /// notice, including any error.
        /// </summary>
        private void OnCreateSessionCompleted(object state) {
            if ((this.CreateSessionCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.CreateSessionCompleted(this, new CreateSessionCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Passes a null userState, so UserState in the completion event is null and handlers
        /// cannot use it to tell overlapping calls apart.
        /// </summary>
        public void CreateSessionAsync(string sessionName, string clientDescription, int requestedSessionTimeout) {
            this.CreateSessionAsync(sessionName, clientDescription, requestedSessionTimeout, null);
        }
        
        /// <summary>
        /// Each delegate is created on first use and reused afterward, so later calls allocate only
        /// the argument array. The order of that array defines the indices OnBeginCreateSession
        /// reads back.
        /// </summary>
        public void CreateSessionAsync(string sessionName, string clientDescription, int requestedSessionTimeout, object userState) {
            if ((this.onBeginCreateSessionDelegate == null)) {
                this.onBeginCreateSessionDelegate = new BeginOperationDelegate(this.OnBeginCreateSession);
            }
            if ((this.onEndCreateSessionDelegate == null)) {
                this.onEndCreateSessionDelegate = new EndOperationDelegate(this.OnEndCreateSession);
            }
            if ((this.onCreateSessionCompletedDelegate == null)) {
                this.onCreateSessionCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnCreateSessionCompleted);
            }
            // Returns before the server answers. The result arrives only through
            // CreateSessionCompleted, with userState handed back unchanged in the event args.
            base.InvokeAsync(this.onBeginCreateSessionDelegate, new object[] {
                        sessionName,
                        clientDescription,
                        requestedSessionTimeout}, this.onEndCreateSessionDelegate, this.onCreateSessionCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Forwards to the channel with no operation inputs, only the callback and state.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginRefreshSession(System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginRefreshSession(callback, asyncState);
        }
        
        /// <summary>
        /// Rethrows any failure of the refresh operation and otherwise returns the server's
        /// ServiceResult.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ServiceResult IScadaServices.EndRefreshSession(System.IAsyncResult result) {
            return base.Channel.EndRefreshSession(result);
        }
        
        /// <summary>
        /// The refresh operation has no inputs, and RefreshSessionAsync passes a null array, so
        /// inValues is null here and must not be indexed.
        /// </summary>
        private System.IAsyncResult OnBeginRefreshSession(object[] inValues, System.AsyncCallback callback, object asyncState) {
            VerifyCallbackEvents();
            return ((IScadaServices)(this)).BeginRefreshSession(callback, asyncState);
        }
        
        /// <summary>
        /// Wraps the single ServiceResult at index 0, the same layout as the other no-output
        /// operations.
        /// </summary>
        private object[] OnEndRefreshSession(System.IAsyncResult result) {
            ServiceResult retVal = ((IScadaServices)(this)).EndRefreshSession(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises RefreshSessionCompleted only when a handler is attached. Errors and cancellation
        /// travel inside the event args rather than being thrown.
        /// </summary>
        private void OnRefreshSessionCompleted(object state) {
            if ((this.RefreshSessionCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.RefreshSessionCompleted(this, new RefreshSessionCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Shortcut for the overload that takes a state object, leaving UserState null.
        /// </summary>
        public void RefreshSessionAsync() {
            this.RefreshSessionAsync(null);
        }
        
        /// <summary>
        /// Uses the same lazy delegate caching as CreateSessionAsync, with its own three fields for
        /// this operation.
        /// </summary>
        public void RefreshSessionAsync(object userState) {
            if ((this.onBeginRefreshSessionDelegate == null)) {
                this.onBeginRefreshSessionDelegate = new BeginOperationDelegate(this.OnBeginRefreshSession);
            }
            if ((this.onEndRefreshSessionDelegate == null)) {
                this.onEndRefreshSessionDelegate = new EndOperationDelegate(this.OnEndRefreshSession);
            }
            if ((this.onRefreshSessionCompletedDelegate == null)) {
                this.onRefreshSessionCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnRefreshSessionCompleted);
            }
            // Passes null as the argument array because the operation takes no inputs.
            base.InvokeAsync(this.onBeginRefreshSessionDelegate, null, this.onEndRefreshSessionDelegate, this.onRefreshSessionCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Same as BeginRefreshSession on the request side; the two differ only in what End
        /// returns.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginRefreshSessionWithStates(System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginRefreshSessionWithStates(callback, asyncState);
        }
        
        /// <summary>
        /// Besides the ServiceResult, returns the maintenance flag as an out parameter filled from
        /// the reply.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ServiceResult IScadaServices.EndRefreshSessionWithStates(out bool maintenance, System.IAsyncResult result) {
            return base.Channel.EndRefreshSessionWithStates(out maintenance, result);
        }
        
        private System.IAsyncResult OnBeginRefreshSessionWithStates(object[] inValues, System.AsyncCallback callback, object asyncState) {
            VerifyCallbackEvents();
            return ((IScadaServices)(this)).BeginRefreshSessionWithStates(callback, asyncState);
        }
        
        /// <summary>
        /// The order of the returned array puts maintenance at index 0 and the ServiceResult at
        /// index 1. Any code that reads these results by index depends on that order, so changing
        /// it would shift every value it reads.
        /// </summary>
        private object[] OnEndRefreshSessionWithStates(System.IAsyncResult result) {
            // Gives the out variable a definite value, false for bool, before the call;
            // EndRefreshSessionWithStates assigns the real flag.
            bool maintenance = base.GetDefaultValueForInitialization<bool>();
            ServiceResult retVal = ((IScadaServices)(this)).EndRefreshSessionWithStates(out maintenance, result);
            return new object[] {
                    maintenance,
                    retVal};
        }
        
        /// <summary>
        /// Converts the completion state into RefreshSessionWithStatesCompletedEventArgs, which
        /// receives the two-element result array described above.
        /// </summary>
        private void OnRefreshSessionWithStatesCompleted(object state) {
            if ((this.RefreshSessionWithStatesCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.RefreshSessionWithStatesCompleted(this, new RefreshSessionWithStatesCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void RefreshSessionWithStatesAsync() {
            this.RefreshSessionWithStatesAsync(null);
        }
        
        /// <summary>
        /// Caches its delegates separately from RefreshSessionAsync, so the two refresh variants
        /// can be started independently on one client.
        /// </summary>
        public void RefreshSessionWithStatesAsync(object userState) {
            if ((this.onBeginRefreshSessionWithStatesDelegate == null)) {
                this.onBeginRefreshSessionWithStatesDelegate = new BeginOperationDelegate(this.OnBeginRefreshSessionWithStates);
            }
            if ((this.onEndRefreshSessionWithStatesDelegate == null)) {
                this.onEndRefreshSessionWithStatesDelegate = new EndOperationDelegate(this.OnEndRefreshSessionWithStates);
            }
            if ((this.onRefreshSessionWithStatesCompletedDelegate == null)) {
                this.onRefreshSessionWithStatesCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnRefreshSessionWithStatesCompleted);
            }
            base.InvokeAsync(this.onBeginRefreshSessionWithStatesDelegate, null, this.onEndRefreshSessionWithStatesDelegate, this.onRefreshSessionWithStatesCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Sends username, password and the requested UserSecurityCategories level through the
        /// channel as given.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginLogin(string username, string password, UserSecurityCategories requestedlevel, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginLogin(username, password, requestedlevel, callback, asyncState);
        }
        
        /// <summary>
        /// Returns the user and license descriptors as out parameters next to the ServiceResult;
        /// both come from the reply.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ServiceResult IScadaServices.EndLogin(out UserDescriptor user, out LicenseDescriptor license, System.IAsyncResult result) {
            return base.Channel.EndLogin(out user, out license, result);
        }
        
        /// <summary>
        /// Unpacks three slots in the order LoginAsync packs them: username at 0, password at 1,
        /// requested level at 2.
        /// </summary>
        private System.IAsyncResult OnBeginLogin(object[] inValues, System.AsyncCallback callback, object asyncState) {
            VerifyCallbackEvents();
            string username = ((string)(inValues[0]));
            string password = ((string)(inValues[1]));
            UserSecurityCategories requestedlevel = ((UserSecurityCategories)(inValues[2]));
            return ((IScadaServices)(this)).BeginLogin(username, password, requestedlevel, callback, asyncState);
        }
        
        /// <summary>
        /// Both out variables start at their type's default, null for reference types, before
        /// EndLogin assigns them. The result array is user at 0, license at 1 and ServiceResult at
        /// 2.
        /// </summary>
        private object[] OnEndLogin(System.IAsyncResult result) {
            UserDescriptor user = base.GetDefaultValueForInitialization<UserDescriptor>();
            LicenseDescriptor license = base.GetDefaultValueForInitialization<LicenseDescriptor>();
            ServiceResult retVal = ((IScadaServices)(this)).EndLogin(out user, out license, result);
            return new object[] {
                    user,
                    license,
                    retVal};
        }
        
        /// <summary>
        /// LoginCompletedEventArgs receives the three-element array built in OnEndLogin, together
        /// with any error and the caller's state.
        /// </summary>
        private void OnLoginCompleted(object state) {
            if ((this.LoginCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.LoginCompleted(this, new LoginCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void LoginAsync(string username, string password, UserSecurityCategories requestedlevel) {
            this.LoginAsync(username, password, requestedlevel, null);
        }
        
        /// <summary>
        /// The argument array order here must match the indices read in OnBeginLogin.
        /// </summary>
        public void LoginAsync(string username, string password, UserSecurityCategories requestedlevel, object userState) {
            if ((this.onBeginLoginDelegate == null)) {
                this.onBeginLoginDelegate = new BeginOperationDelegate(this.OnBeginLogin);
            }
            if ((this.onEndLoginDelegate == null)) {
                this.onEndLoginDelegate = new EndOperationDelegate(this.OnEndLogin);
            }
            if ((this.onLoginCompletedDelegate == null)) {
                this.onLoginCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnLoginCompleted);
            }
            base.InvokeAsync(this.onBeginLoginDelegate, new object[] {
                        username,
                        password,
                        requestedlevel}, this.onEndLoginDelegate, this.onLoginCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Carries the current and the new credentials in one request, in the order username,
        /// password, newusername, newpassword.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginChangeCredential(string username, string password, string newusername, string newpassword, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginChangeCredential(username, password, newusername, newpassword, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ServiceResult IScadaServices.EndChangeCredential(System.IAsyncResult result) {
            return base.Channel.EndChangeCredential(result);
        }
        
        /// <summary>
        /// All four slots are strings, so a swapped order in ChangeCredentialAsync would pass every
        /// cast and send the values to the wrong parameters without any error.
        /// </summary>
        private System.IAsyncResult OnBeginChangeCredential(object[] inValues, System.AsyncCallback callback, object asyncState) {
            VerifyCallbackEvents();
            string username = ((string)(inValues[0]));
            string password = ((string)(inValues[1]));
            string newusername = ((string)(inValues[2]));
            string newpassword = ((string)(inValues[3]));
            return ((IScadaServices)(this)).BeginChangeCredential(username, password, newusername, newpassword, callback, asyncState);
        }
        
        /// <summary>
        /// Only a ServiceResult comes back, at index 0; the operation has no out-values.
        /// </summary>
        private object[] OnEndChangeCredential(System.IAsyncResult result) {
            ServiceResult retVal = ((IScadaServices)(this)).EndChangeCredential(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises ChangeCredentialCompleted if a handler is attached; otherwise the result and any
        /// error are discarded.
        /// </summary>
        private void OnChangeCredentialCompleted(object state) {
            if ((this.ChangeCredentialCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.ChangeCredentialCompleted(this, new ChangeCredentialCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void ChangeCredentialAsync(string username, string password, string newusername, string newpassword) {
            this.ChangeCredentialAsync(username, password, newusername, newpassword, null);
        }
        
        /// <summary>
        /// Packs the four strings at indices 0 to 3 for OnBeginChangeCredential, after creating the
        /// cached delegates on first use.
        /// </summary>
        public void ChangeCredentialAsync(string username, string password, string newusername, string newpassword, object userState) {
            if ((this.onBeginChangeCredentialDelegate == null)) {
                this.onBeginChangeCredentialDelegate = new BeginOperationDelegate(this.OnBeginChangeCredential);
            }
            if ((this.onEndChangeCredentialDelegate == null)) {
                this.onEndChangeCredentialDelegate = new EndOperationDelegate(this.OnEndChangeCredential);
            }
            if ((this.onChangeCredentialCompletedDelegate == null)) {
                this.onChangeCredentialCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnChangeCredentialCompleted);
            }
            base.InvokeAsync(this.onBeginChangeCredentialDelegate, new object[] {
                        username,
                        password,
                        newusername,
                        newpassword}, this.onEndChangeCredentialDelegate, this.onChangeCredentialCompletedDelegate, userState);
        }
        
        /// <summary>
        /// The logout operation takes no inputs, so only the callback and state go to the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginLogout(System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginLogout(callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ServiceResult IScadaServices.EndLogout(System.IAsyncResult result) {
            return base.Channel.EndLogout(result);
        }
        
        /// <summary>
        /// inValues is null because LogoutAsync passes no argument array.
        /// </summary>
        private System.IAsyncResult OnBeginLogout(object[] inValues, System.AsyncCallback callback, object asyncState) {
            VerifyCallbackEvents();
            return ((IScadaServices)(this)).BeginLogout(callback, asyncState);
        }
        
        private object[] OnEndLogout(System.IAsyncResult result) {
            ServiceResult retVal = ((IScadaServices)(this)).EndLogout(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises LogoutCompleted with the single-element result array from OnEndLogout.
        /// </summary>
        private void OnLogoutCompleted(object state) {
            if ((this.LogoutCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.LogoutCompleted(this, new LogoutCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void LogoutAsync() {
            this.LogoutAsync(null);
        }
        
        /// <summary>
        /// Follows the same lazy caching and InvokeAsync pattern as the other no-input operations.
        /// </summary>
        public void LogoutAsync(object userState) {
            if ((this.onBeginLogoutDelegate == null)) {
                this.onBeginLogoutDelegate = new BeginOperationDelegate(this.OnBeginLogout);
            }
            if ((this.onEndLogoutDelegate == null)) {
                this.onEndLogoutDelegate = new EndOperationDelegate(this.OnEndLogout);
            }
            if ((this.onLogoutCompletedDelegate == null)) {
                this.onLogoutCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnLogoutCompleted);
            }
            base.InvokeAsync(this.onBeginLogoutDelegate, null, this.onEndLogoutDelegate, this.onLogoutCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Requests the plant list; the collection comes back only through EndBrowsePlants.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginBrowsePlants(System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginBrowsePlants(callback, asyncState);
        }
        
        /// <summary>
        /// The plant list is an out parameter filled from the reply, separate from the
        /// ServiceResult.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ServiceResult IScadaServices.EndBrowsePlants(out System.Collections.ObjectModel.ObservableCollection<PlantDescriptor> plantsList, System.IAsyncResult result) {
            return base.Channel.EndBrowsePlants(out plantsList, result);
        }
        
        private System.IAsyncResult OnBeginBrowsePlants(object[] inValues, System.AsyncCallback callback, object asyncState) {
            VerifyCallbackEvents();
            return ((IScadaServices)(this)).BeginBrowsePlants(callback, asyncState);
        }
        
        /// <summary>
        /// Starts plantsList at null before the call replaces it. The array puts plantsList at
        /// index 0 and the ServiceResult at index 1.
        /// </summary>
        private object[] OnEndBrowsePlants(System.IAsyncResult result) {
            System.Collections.ObjectModel.ObservableCollection<PlantDescriptor> plantsList = base.GetDefaultValueForInitialization<System.Collections.ObjectModel.ObservableCollection<PlantDescriptor>>();
            ServiceResult retVal = ((IScadaServices)(this)).EndBrowsePlants(out plantsList, result);
            return new object[] {
                    plantsList,
                    retVal};
        }
        
        /// <summary>
        /// Raises BrowsePlantsCompleted with the two-element array from OnEndBrowsePlants, or does
        /// nothing if no handler is attached.
        /// </summary>
        private void OnBrowsePlantsCompleted(object state) {
            if ((this.BrowsePlantsCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.BrowsePlantsCompleted(this, new BrowsePlantsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Starts the browse with a null user state by forwarding to the overload that takes one.
        /// </summary>
        public void BrowsePlantsAsync() {
            this.BrowsePlantsAsync(null);
        }
    }
}
