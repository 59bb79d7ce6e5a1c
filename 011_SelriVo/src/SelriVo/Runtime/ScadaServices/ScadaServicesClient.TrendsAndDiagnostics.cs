/*
 * Runs each SCADA service operation asynchronously over a duplex WCF channel and reports the
 * outcome through a typed completion event. Each operation has four stages. A public XxxAsync
 * method packs its arguments into an object array and hands three cached delegates to
 * ClientBase.InvokeAsync. The OnBeginXxx delegate unpacks that array by position and calls the
 * explicit Begin implementation, which forwards to the channel. When the call finishes, OnEndXxx
 * gathers the out values and return value into a new array, and OnXxxCompletedXxx wraps them in
 * typed event args and raises the event.
 */
namespace SelriVo.Runtime.ScadaServices {
    using System;
    
    
    public partial class ScadaServicesClient : System.ServiceModel.DuplexClientBase<IScadaServices>, IScadaServices {
        
        /// <summary>
        /// Creates the three delegates only on the first call and stores them in fields, so later
        /// calls reuse the same instances. The array order serverNames, groupHandles, activestates,
        /// updaterates fixes the indexes the begin delegate reads back.
        /// </summary>
        public void SetGroupsAsync(System.Collections.ObjectModel.ObservableCollection<string> serverNames, System.Collections.ObjectModel.ObservableCollection<int> groupHandles, System.Collections.ObjectModel.ObservableCollection<bool> activestates, System.Collections.ObjectModel.ObservableCollection<int> updaterates, object userState) {
            if ((this.onBeginSetGroupsDelegate == null)) {
                this.onBeginSetGroupsDelegate = new BeginOperationDelegate(this.OnBeginSetGroups);
            }
            if ((this.onEndSetGroupsDelegate == null)) {
                this.onEndSetGroupsDelegate = new EndOperationDelegate(this.OnEndSetGroups);
            }
            if ((this.onSetGroupsCompletedDelegate == null)) {
                this.onSetGroupsCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSetGroupsCompleted);
            }
            // ClientBase.InvokeAsync runs the begin delegate now and the end delegate when the
            // call completes. It then posts the completion callback through the synchronization
            // context captured here, so a UI caller gets its event on its own thread.
            base.InvokeAsync(this.onBeginSetGroupsDelegate, new object[] {
                        serverNames,
                        groupHandles,
                        activestates,
                        updaterates}, this.onEndSetGroupsDelegate, this.onSetGroupsCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Explicit interface members are reached only through an IScadaServices reference, which
        /// is why each OnBegin and OnEnd helper casts this first. The attribute hides them from
        /// normal IntelliSense listings.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginExecuteCommand(string command, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginExecuteCommand(command, callback, asyncState);
        }
        
        /// <summary>
        /// The out parameter comes before the IAsyncResult, matching the Begin/End asynchronous
        /// pattern of the contract, where output values precede the result handle.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SelriVo.Runtime.ScadaServices.ServiceResult IScadaServices.EndExecuteCommand(out string output, System.IAsyncResult result) {
            return base.Channel.EndExecuteCommand(out output, result);
        }
        
        /// <summary>
        /// inValues is the array built in ExecuteCommandAsync, so index 0 must stay the command
        /// string.
        /// </summary>
        private System.IAsyncResult OnBeginExecuteCommand(object[] inValues, System.AsyncCallback callback, object asyncState) {
            // Runs before every Begin call in this file. Any exception it throws surfaces through
            // the async machinery, not to the code that called ExecuteCommandAsync.
            this.VerifyCallbackEvents();
            string command = ((string)(inValues[0]));
            return ((IScadaServices)(this)).BeginExecuteCommand(command, callback, asyncState);
        }
        
        /// <summary>
        /// If EndExecuteCommand throws, InvokeAsync reports the exception in the completion args'
        /// Error and gives no Results array.
        /// </summary>
        private object[] OnEndExecuteCommand(System.IAsyncResult result) {
            // Gives null for the string as a placeholder. EndExecuteCommand always overwrites it
            // through the out parameter.
            string output = base.GetDefaultValueForInitialization<string>();
            SelriVo.Runtime.ScadaServices.ServiceResult retVal = ((IScadaServices)(this)).EndExecuteCommand(out output, result);
            // Positions matter: the completed event args receive this array as Results, so output
            // sits at index 0 and the ServiceResult at index 1.
            return new object[] {
                    output,
                    retVal};
        }
        
        /// <summary>
        /// With no subscriber attached, the results are discarded silently, even though the end
        /// delegate has already run.
        /// </summary>
        private void OnExecuteCommandCompleted(object state) {
            if ((this.ExecuteCommandCompleted != null)) {
                // InvokeAsync always passes an InvokeAsyncCompletedEventArgs as the
                // SendOrPostCallback state, so this cast depends on being reached only through
                // that path.
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.ExecuteCommandCompleted(this, new ExecuteCommandCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// A convenience overload that passes a null userState, so handlers cannot tell apart
        /// overlapping calls made this way.
        /// </summary>
        public void ExecuteCommandAsync(string command) {
            this.ExecuteCommandAsync(command, null);
        }
        
        public void ExecuteCommandAsync(string command, object userState) {
            if ((this.onBeginExecuteCommandDelegate == null)) {
                this.onBeginExecuteCommandDelegate = new BeginOperationDelegate(this.OnBeginExecuteCommand);
            }
            if ((this.onEndExecuteCommandDelegate == null)) {
                this.onEndExecuteCommandDelegate = new EndOperationDelegate(this.OnEndExecuteCommand);
            }
            if ((this.onExecuteCommandCompletedDelegate == null)) {
                this.onExecuteCommandCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnExecuteCommandCompleted);
            }
            // userState goes back to the handler as e.UserState, which lets one handler match
            // several concurrent ExecuteCommand calls to their callers.
            base.InvokeAsync(this.onBeginExecuteCommandDelegate, new object[] {
                        command}, this.onEndExecuteCommandDelegate, this.onExecuteCommandCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginCloseSession(System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginCloseSession(callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SelriVo.Runtime.ScadaServices.ServiceResult IScadaServices.EndCloseSession(System.IAsyncResult result) {
            return base.Channel.EndCloseSession(result);
        }
        
        /// <summary>
        /// inValues is null here because CloseSessionAsync passes no arguments; this method never
        /// reads it, so the null is harmless.
        /// </summary>
        private System.IAsyncResult OnBeginCloseSession(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            return ((IScadaServices)(this)).BeginCloseSession(callback, asyncState);
        }
        
        /// <summary>
        /// The completion array has one element, the ServiceResult, at index 0.
        /// </summary>
        private object[] OnEndCloseSession(System.IAsyncResult result) {
            SelriVo.Runtime.ScadaServices.ServiceResult retVal = ((IScadaServices)(this)).EndCloseSession(result);
            return new object[] {
                    retVal};
        }
        
        private void OnCloseSessionCompleted(object state) {
            if ((this.CloseSessionCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.CloseSessionCompleted(this, new CloseSessionCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Same pattern as ExecuteCommandAsync, with no operation arguments, so only userState
        /// varies between calls.
        /// </summary>
        public void CloseSessionAsync() {
            this.CloseSessionAsync(null);
        }
        
        public void CloseSessionAsync(object userState) {
            if ((this.onBeginCloseSessionDelegate == null)) {
                this.onBeginCloseSessionDelegate = new BeginOperationDelegate(this.OnBeginCloseSession);
            }
            if ((this.onEndCloseSessionDelegate == null)) {
                this.onEndCloseSessionDelegate = new EndOperationDelegate(this.OnEndCloseSession);
            }
            if ((this.onCloseSessionCompletedDelegate == null)) {
                this.onCloseSessionCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnCloseSessionCompleted);
            }
            // Passes null instead of an empty array, which works only because OnBeginCloseSession
            // ignores inValues.
            base.InvokeAsync(this.onBeginCloseSessionDelegate, null, this.onEndCloseSessionDelegate, this.onCloseSessionCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginBrowseDataLogger(int clientRequestID, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginBrowseDataLogger(clientRequestID, callback, asyncState);
        }
        
        /// <summary>
        /// Three out values come back from the channel: the element descriptors, the trend
        /// descriptors and an echoed request ID.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SelriVo.Runtime.ScadaServices.ServiceResult IScadaServices.EndBrowseDataLogger(out System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.OPCNetElementDescriptor> items, out System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.TrendDescriptor> trends, out int oclientRequestID, System.IAsyncResult result) {
            return base.Channel.EndBrowseDataLogger(out items, out trends, out oclientRequestID, result);
        }
        
        private System.IAsyncResult OnBeginBrowseDataLogger(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            // Unboxing requires the stored object to be a boxed int. Any other type throws
            // InvalidCastException, and null throws NullReferenceException.
            int clientRequestID = ((int)(inValues[0]));
            return ((IScadaServices)(this)).BeginBrowseDataLogger(clientRequestID, callback, asyncState);
        }
        
        /// <summary>
        /// The placeholders are null, null and 0. The channel call replaces all three before they
        /// are packed.
        /// </summary>
        private object[] OnEndBrowseDataLogger(System.IAsyncResult result) {
            System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.OPCNetElementDescriptor> items = base.GetDefaultValueForInitialization<System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.OPCNetElementDescriptor>>();
            System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.TrendDescriptor> trends = base.GetDefaultValueForInitialization<System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.TrendDescriptor>>();
            int oclientRequestID = base.GetDefaultValueForInitialization<int>();
            SelriVo.Runtime.ScadaServices.ServiceResult result1 = ((IScadaServices)(this)).EndBrowseDataLogger(out items, out trends, out oclientRequestID, result);
            // The layout is items at 0, trends at 1, oclientRequestID at 2 and the ServiceResult
            // last at 3. Reordering these breaks any consumer that reads Results by index.
            return new object[] {
                    items,
                    trends,
                    oclientRequestID,
                    result1};
        }
        
        private void OnBrowseDataLoggerCompleted(object state) {
            if ((this.BrowseDataLoggerCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.BrowseDataLoggerCompleted(this, new BrowseDataLoggerCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// clientRequestID goes to the server and returns as oclientRequestID, so a handler can
        /// compare the two to pair a browse reply with its request.
        /// </summary>
        public void BrowseDataLoggerAsync(int clientRequestID) {
            this.BrowseDataLoggerAsync(clientRequestID, null);
        }
        
        public void BrowseDataLoggerAsync(int clientRequestID, object userState) {
            if ((this.onBeginBrowseDataLoggerDelegate == null)) {
                this.onBeginBrowseDataLoggerDelegate = new BeginOperationDelegate(this.OnBeginBrowseDataLogger);
            }
            if ((this.onEndBrowseDataLoggerDelegate == null)) {
                this.onEndBrowseDataLoggerDelegate = new EndOperationDelegate(this.OnEndBrowseDataLogger);
            }
            if ((this.onBrowseDataLoggerCompletedDelegate == null)) {
                this.onBrowseDataLoggerCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnBrowseDataLoggerCompleted);
            }
            base.InvokeAsync(this.onBeginBrowseDataLoggerDelegate, new object[] {
                        clientRequestID}, this.onEndBrowseDataLoggerDelegate, this.onBrowseDataLoggerCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Name is the trend identifier string and query is a QueryTrendDescriptor. Both pass
        /// through unchanged to the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginQueryTrend(int clientRequestID, string Name, SelriVo.Runtime.ScadaServices.QueryTrendDescriptor query, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginQueryTrend(clientRequestID, Name, query, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SelriVo.Runtime.ScadaServices.ServiceResult IScadaServices.EndQueryTrend(out int records, out int serverID, out int oclientRequestID, System.IAsyncResult result) {
            return base.Channel.EndQueryTrend(out records, out serverID, out oclientRequestID, result);
        }
        
        private System.IAsyncResult OnBeginQueryTrend(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            int clientRequestID = ((int)(inValues[0]));
            string Name = ((string)(inValues[1]));
            // Index 2 must hold a QueryTrendDescriptor. A null reference casts without error, so
            // whether null is acceptable depends on the service.
            SelriVo.Runtime.ScadaServices.QueryTrendDescriptor query = ((SelriVo.Runtime.ScadaServices.QueryTrendDescriptor)(inValues[2]));
            return ((IScadaServices)(this)).BeginQueryTrend(clientRequestID, Name, query, callback, asyncState);
        }
        
        /// <summary>
        /// The three int placeholders all start at 0 and are replaced by the out values from
        /// EndQueryTrend.
        /// </summary>
        private object[] OnEndQueryTrend(System.IAsyncResult result) {
            int records = base.GetDefaultValueForInitialization<int>();
            int serverID = base.GetDefaultValueForInitialization<int>();
            int oclientRequestID = base.GetDefaultValueForInitialization<int>();
            SelriVo.Runtime.ScadaServices.ServiceResult result1 = ((IScadaServices)(this)).EndQueryTrend(out records, out serverID, out oclientRequestID, result);
            // The result is records at 0, serverID at 1, oclientRequestID at 2 and the
            // ServiceResult at 3. For example, a reply with 120 records and server ID 7 for
            // request 5 yields [120, 7, 5, result].
            return new object[] {
                    records,
                    serverID,
                    oclientRequestID,
                    result1};
        }
        
        private void OnQueryTrendCompleted(object state) {
            if ((this.QueryTrendCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.QueryTrendCompleted(this, new QueryTrendCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void QueryTrendAsync(int clientRequestID, string Name, SelriVo.Runtime.ScadaServices.QueryTrendDescriptor query) {
            this.QueryTrendAsync(clientRequestID, Name, query, null);
        }
        
        /// <summary>
        /// The three values are packed in the order clientRequestID, Name, query, which
        /// OnBeginQueryTrend reads back as indexes 0, 1 and 2.
        /// </summary>
        public void QueryTrendAsync(int clientRequestID, string Name, SelriVo.Runtime.ScadaServices.QueryTrendDescriptor query, object userState) {
            if ((this.onBeginQueryTrendDelegate == null)) {
                this.onBeginQueryTrendDelegate = new BeginOperationDelegate(this.OnBeginQueryTrend);
            }
            if ((this.onEndQueryTrendDelegate == null)) {
                this.onEndQueryTrendDelegate = new EndOperationDelegate(this.OnEndQueryTrend);
            }
            if ((this.onQueryTrendCompletedDelegate == null)) {
                this.onQueryTrendCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnQueryTrendCompleted);
            }
            base.InvokeAsync(this.onBeginQueryTrendDelegate, new object[] {
                        clientRequestID,
                        Name,
                        query}, this.onEndQueryTrendDelegate, this.onQueryTrendCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Eleven operation arguments pass straight to the channel. Five of them are collections:
        /// changed, ItemIDs, ValueFilters, isDigital and isTrigger.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginModifyTrend(string trendName, int sampletime, string description, int cachesize, int CacheMode, bool deletetrend, System.Collections.ObjectModel.ObservableCollection<bool> changed, System.Collections.ObjectModel.ObservableCollection<string> ItemIDs, System.Collections.ObjectModel.ObservableCollection<double> ValueFilters, System.Collections.ObjectModel.ObservableCollection<bool> isDigital, System.Collections.ObjectModel.ObservableCollection<bool> isTrigger, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginModifyTrend(trendName, sampletime, description, cachesize, CacheMode, deletetrend, changed, ItemIDs, ValueFilters, isDigital, isTrigger, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SelriVo.Runtime.ScadaServices.ServiceResult IScadaServices.EndModifyTrend(System.IAsyncResult result) {
            return base.Channel.EndModifyTrend(result);
        }
        
        /// <summary>
        /// Unpacks eleven values by fixed index 0 to 10. Adding or moving a parameter means
        /// changing both this method and the array in ModifyTrendAsync together.
        /// </summary>
        private System.IAsyncResult OnBeginModifyTrend(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            string trendName = ((string)(inValues[0]));
            int sampletime = ((int)(inValues[1]));
            string description = ((string)(inValues[2]));
            int cachesize = ((int)(inValues[3]));
            // Indexes 1, 3 and 4 are unboxed as int and index 5 as bool, so the boxed types in the
            // array must match exactly; a boxed long at index 1 would throw.
            int CacheMode = ((int)(inValues[4]));
            bool deletetrend = ((bool)(inValues[5]));
            System.Collections.ObjectModel.ObservableCollection<bool> changed = ((System.Collections.ObjectModel.ObservableCollection<bool>)(inValues[6]));
            System.Collections.ObjectModel.ObservableCollection<string> ItemIDs = ((System.Collections.ObjectModel.ObservableCollection<string>)(inValues[7]));
            System.Collections.ObjectModel.ObservableCollection<double> ValueFilters = ((System.Collections.ObjectModel.ObservableCollection<double>)(inValues[8]));
            System.Collections.ObjectModel.ObservableCollection<bool> isDigital = ((System.Collections.ObjectModel.ObservableCollection<bool>)(inValues[9]));
            System.Collections.ObjectModel.ObservableCollection<bool> isTrigger = ((System.Collections.ObjectModel.ObservableCollection<bool>)(inValues[10]));
            return ((IScadaServices)(this)).BeginModifyTrend(trendName, sampletime, description, cachesize, CacheMode, deletetrend, changed, ItemIDs, ValueFilters, isDigital, isTrigger, callback, asyncState);
        }
        
        /// <summary>
        /// The reply carries only the ServiceResult at index 0, so success or failure is read from
        /// that value or from e.Error.
        /// </summary>
        private object[] OnEndModifyTrend(System.IAsyncResult result) {
            SelriVo.Runtime.ScadaServices.ServiceResult retVal = ((IScadaServices)(this)).EndModifyTrend(result);
            return new object[] {
                    retVal};
        }
        
        private void OnModifyTrendCompleted(object state) {
            if ((this.ModifyTrendCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.ModifyTrendCompleted(this, new ModifyTrendCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Forwards every argument with a null userState. The parameter list must stay identical to
        /// the full overload's.
        /// </summary>
        public void ModifyTrendAsync(string trendName, int sampletime, string description, int cachesize, int CacheMode, bool deletetrend, System.Collections.ObjectModel.ObservableCollection<bool> changed, System.Collections.ObjectModel.ObservableCollection<string> ItemIDs, System.Collections.ObjectModel.ObservableCollection<double> ValueFilters, System.Collections.ObjectModel.ObservableCollection<bool> isDigital, System.Collections.ObjectModel.ObservableCollection<bool> isTrigger) {
            this.ModifyTrendAsync(trendName, sampletime, description, cachesize, CacheMode, deletetrend, changed, ItemIDs, ValueFilters, isDigital, isTrigger, null);
        }
        
        public void ModifyTrendAsync(string trendName, int sampletime, string description, int cachesize, int CacheMode, bool deletetrend, System.Collections.ObjectModel.ObservableCollection<bool> changed, System.Collections.ObjectModel.ObservableCollection<string> ItemIDs, System.Collections.ObjectModel.ObservableCollection<double> ValueFilters, System.Collections.ObjectModel.ObservableCollection<bool> isDigital, System.Collections.ObjectModel.ObservableCollection<bool> isTrigger, object userState) {
            if ((this.onBeginModifyTrendDelegate == null)) {
                this.onBeginModifyTrendDelegate = new BeginOperationDelegate(this.OnBeginModifyTrend);
            }
            if ((this.onEndModifyTrendDelegate == null)) {
                this.onEndModifyTrendDelegate = new EndOperationDelegate(this.OnEndModifyTrend);
            }
            if ((this.onModifyTrendCompletedDelegate == null)) {
                this.onModifyTrendCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnModifyTrendCompleted);
            }
            // This array's order is the contract with OnBeginModifyTrend: trendName at 0 through
            // isTrigger at 10.
            base.InvokeAsync(this.onBeginModifyTrendDelegate, new object[] {
                        trendName,
                        sampletime,
                        description,
                        cachesize,
                        CacheMode,
                        deletetrend,
                        changed,
                        ItemIDs,
                        ValueFilters,
                        isDigital,
                        isTrigger}, this.onEndModifyTrendDelegate, this.onModifyTrendCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginDownloadTrend(int clientRequestID, int serverID, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginDownloadTrend(clientRequestID, serverID, callback, asyncState);
        }
        
        /// <summary>
        /// The out values are a bool, a byte array and the echoed request ID, read in that order
        /// from the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SelriVo.Runtime.ScadaServices.ServiceResult IScadaServices.EndDownloadTrend(out bool EndData, out byte[] data, out int oclientRequestID, System.IAsyncResult result) {
            return base.Channel.EndDownloadTrend(out EndData, out data, out oclientRequestID, result);
        }
        
        /// <summary>
        /// Index 0 holds the request ID and index 1 the server ID, matching the array built in
        /// DownloadTrendAsync.
        /// </summary>
        private System.IAsyncResult OnBeginDownloadTrend(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            int clientRequestID = ((int)(inValues[0]));
            int serverID = ((int)(inValues[1]));
            return ((IScadaServices)(this)).BeginDownloadTrend(clientRequestID, serverID, callback, asyncState);
        }
        
        /// <summary>
        /// The placeholders are false, null and 0 before EndDownloadTrend fills them.
        /// </summary>
        private object[] OnEndDownloadTrend(System.IAsyncResult result) {
            bool EndData = base.GetDefaultValueForInitialization<bool>();
            byte[] data = base.GetDefaultValueForInitialization<byte[]>();
            int oclientRequestID = base.GetDefaultValueForInitialization<int>();
            SelriVo.Runtime.ScadaServices.ServiceResult retVal = ((IScadaServices)(this)).EndDownloadTrend(out EndData, out data, out oclientRequestID, result);
            // The completion array is EndData at 0, data at 1, oclientRequestID at 2 and the
            // ServiceResult at 3.
            return new object[] {
                    EndData,
                    data,
                    oclientRequestID,
                    retVal};
        }
        
        private void OnDownloadTrendCompleted(object state) {
            if ((this.DownloadTrendCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.DownloadTrendCompleted(this, new DownloadTrendCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void DownloadTrendAsync(int clientRequestID, int serverID) {
            this.DownloadTrendAsync(clientRequestID, serverID, null);
        }
        
        /// <summary>
        /// The two int arguments are boxed into the array in the order clientRequestID, serverID.
        /// Swapping them would reach the service silently swapped, since both are int.
        /// </summary>
        public void DownloadTrendAsync(int clientRequestID, int serverID, object userState) {
            if ((this.onBeginDownloadTrendDelegate == null)) {
                this.onBeginDownloadTrendDelegate = new BeginOperationDelegate(this.OnBeginDownloadTrend);
            }
            if ((this.onEndDownloadTrendDelegate == null)) {
                this.onEndDownloadTrendDelegate = new EndOperationDelegate(this.OnEndDownloadTrend);
            }
            if ((this.onDownloadTrendCompletedDelegate == null)) {
                this.onDownloadTrendCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDownloadTrendCompleted);
            }
            base.InvokeAsync(this.onBeginDownloadTrendDelegate, new object[] {
                        clientRequestID,
                        serverID}, this.onEndDownloadTrendDelegate, this.onDownloadTrendCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginDeleteTrend(string Name, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginDeleteTrend(Name, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SelriVo.Runtime.ScadaServices.ServiceResult IScadaServices.EndDeleteTrend(System.IAsyncResult result) {
            return base.Channel.EndDeleteTrend(result);
        }
        
        /// <summary>
        /// Reads the single trend name from index 0. A null entry casts to a null string without
        /// error.
        /// </summary>
        private System.IAsyncResult OnBeginDeleteTrend(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            string Name = ((string)(inValues[0]));
            return ((IScadaServices)(this)).BeginDeleteTrend(Name, callback, asyncState);
        }
        
        /// <summary>
        /// The one-element result holds only the ServiceResult from EndDeleteTrend.
        /// </summary>
        private object[] OnEndDeleteTrend(System.IAsyncResult result) {
            SelriVo.Runtime.ScadaServices.ServiceResult retVal = ((IScadaServices)(this)).EndDeleteTrend(result);
            return new object[] {
                    retVal};
        }
        
        private void OnDeleteTrendCompleted(object state) {
            if ((this.DeleteTrendCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.DeleteTrendCompleted(this, new DeleteTrendCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void DeleteTrendAsync(string Name) {
            this.DeleteTrendAsync(Name, null);
        }
        
        /// <summary>
        /// Follows the same lazy delegate caching as the other operations, using its own three
        /// fields so operations do not share delegates.
        /// </summary>
        public void DeleteTrendAsync(string Name, object userState) {
            if ((this.onBeginDeleteTrendDelegate == null)) {
                this.onBeginDeleteTrendDelegate = new BeginOperationDelegate(this.OnBeginDeleteTrend);
            }
            if ((this.onEndDeleteTrendDelegate == null)) {
                this.onEndDeleteTrendDelegate = new EndOperationDelegate(this.OnEndDeleteTrend);
            }
            if ((this.onDeleteTrendCompletedDelegate == null)) {
                this.onDeleteTrendCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDeleteTrendCompleted);
            }
            base.InvokeAsync(this.onBeginDeleteTrendDelegate, new object[] {
                        Name}, this.onEndDeleteTrendDelegate, this.onDeleteTrendCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginGetChannelsStatus(System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetChannelsStatus(callback, asyncState);
        }
        
        /// <summary>
        /// Returns a collection of channel status descriptors through an out parameter, alongside
        /// the ServiceResult.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SelriVo.Runtime.ScadaServices.ServiceResult IScadaServices.EndGetChannelsStatus(out System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.ChannelStatusDescriptor> channels, System.IAsyncResult result) {
            return base.Channel.EndGetChannelsStatus(out channels, result);
        }
        
        /// <summary>
        /// Ignores inValues, which is null because GetChannelsStatusAsync sends no arguments.
        /// </summary>
        private System.IAsyncResult OnBeginGetChannelsStatus(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            return ((IScadaServices)(this)).BeginGetChannelsStatus(callback, asyncState);
        }
        
        private object[] OnEndGetChannelsStatus(System.IAsyncResult result) {
            System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.ChannelStatusDescriptor> channels = base.GetDefaultValueForInitialization<System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.ChannelStatusDescriptor>>();
            SelriVo.Runtime.ScadaServices.ServiceResult retVal = ((IScadaServices)(this)).EndGetChannelsStatus(out channels, result);
            // The channels collection is at index 0 and the ServiceResult at index 1.
            return new object[] {
                    channels,
                    retVal};
        }
        
        private void OnGetChannelsStatusCompleted(object state) {
            if ((this.GetChannelsStatusCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.GetChannelsStatusCompleted(this, new GetChannelsStatusCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void GetChannelsStatusAsync() {
            this.GetChannelsStatusAsync(null);
        }
        
        /// <summary>
        /// Each call starts a separate InvokeAsync operation. Overlapping calls are told apart only
        /// by userState.
        /// </summary>
        public void GetChannelsStatusAsync(object userState) {
            if ((this.onBeginGetChannelsStatusDelegate == null)) {
                this.onBeginGetChannelsStatusDelegate = new BeginOperationDelegate(this.OnBeginGetChannelsStatus);
            }
            if ((this.onEndGetChannelsStatusDelegate == null)) {
                this.onEndGetChannelsStatusDelegate = new EndOperationDelegate(this.OnEndGetChannelsStatus);
            }
            if ((this.onGetChannelsStatusCompletedDelegate == null)) {
                this.onGetChannelsStatusCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnGetChannelsStatusCompleted);
            }
            base.InvokeAsync(this.onBeginGetChannelsStatusDelegate, null, this.onEndGetChannelsStatusDelegate, this.onGetChannelsStatusCompletedDelegate, userState);
        }
        
        /// <summary>
        /// The single channel name argument travels as inValues[0] through
        /// OnBeginResetChannelStatistics.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginResetChannelStatistics(string channelname, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginResetChannelStatistics(channelname, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SelriVo.Runtime.ScadaServices.ServiceResult IScadaServices.EndResetChannelStatistics(System.IAsyncResult result) {
            return base.Channel.EndResetChannelStatistics(result);
        }
        
        private System.IAsyncResult OnBeginResetChannelStatistics(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            string channelname = ((string)(inValues[0]));
            return ((IScadaServices)(this)).BeginResetChannelStatistics(channelname, callback, asyncState);
        }
        
        /// <summary>
        /// Only the ServiceResult comes back, at index 0 of the Results array.
        /// </summary>
        private object[] OnEndResetChannelStatistics(System.IAsyncResult result) {
            SelriVo.Runtime.ScadaServices.ServiceResult retVal = ((IScadaServices)(this)).EndResetChannelStatistics(result);
            return new object[] {
                    retVal};
        }
        
        private void OnResetChannelStatisticsCompleted(object state) {
            if ((this.ResetChannelStatisticsCompleted != null)) {
                System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<IScadaServices>.InvokeAsyncCompletedEventArgs)(state));
                this.ResetChannelStatisticsCompleted(this, new ResetChannelStatisticsCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        public void ResetChannelStatisticsAsync(string channelname) {
            this.ResetChannelStatisticsAsync(channelname, null);
        }
        
        /// <summary>
        /// Same lazy creation of the three delegates before handing the one-element argument array
        /// to InvokeAsync.
        /// </summary>
        public void ResetChannelStatisticsAsync(string channelname, object userState) {
            if ((this.onBeginResetChannelStatisticsDelegate == null)) {
                this.onBeginResetChannelStatisticsDelegate = new BeginOperationDelegate(this.OnBeginResetChannelStatistics);
            }
            if ((this.onEndResetChannelStatisticsDelegate == null)) {
                this.onEndResetChannelStatisticsDelegate = new EndOperationDelegate(this.OnEndResetChannelStatistics);
            }
            if ((this.onResetChannelStatisticsCompletedDelegate == null)) {
                this.onResetChannelStatisticsCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnResetChannelStatisticsCompleted);
            }
            base.InvokeAsync(this.onBeginResetChannelStatisticsDelegate, new object[] {
                        channelname}, this.onEndResetChannelStatisticsDelegate, this.onResetChannelStatisticsCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult IScadaServices.BeginGetDiagnotics(System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetDiagnotics(callback, asyncState);
        }
        
        /// <summary>
        /// Two out values come back before the IAsyncResult: a ServerDiagnostic object and a
        /// collection of channel status descriptors.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SelriVo.Runtime.ScadaServices.ServiceResult IScadaServices.EndGetDiagnotics(out SelriVo.Runtime.ScadaServices.ServerDiagnostic serverdiagnostic, out System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.ChannelStatusDescriptor> channels, System.IAsyncResult result) {
            return base.Channel.EndGetDiagnotics(out serverdiagnostic, out channels, result);
        }
        
        /// <summary>
        /// Ignores inValues, since this operation sends no arguments. It runs VerifyCallbackEvents
        /// and then calls the explicit BeginGetDiagnotics member.
        /// </summary>
        private System.IAsyncResult OnBeginGetDiagnotics(object[] inValues, System.AsyncCallback callback, object asyncState) {
            this.VerifyCallbackEvents();
            return ((IScadaServices)(this)).BeginGetDiagnotics(callback, asyncState);
        }
    }
}
