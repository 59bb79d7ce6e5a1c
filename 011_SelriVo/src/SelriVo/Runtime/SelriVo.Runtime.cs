/*
 * Client-side model for reading and writing remote process values: OPCGroup holds a list of
 * OPCItem objects and asks the shared service proxy in RuntimeHelper.UIEngine to create, write,
 * refresh or remove the matching group on a server. Create, Write and Remove each attach a handler
 * to the proxy for that one call and pass the group itself as user state. The create and write
 * handlers use that user state to skip replies meant for other groups. Each completion updates the
 * group's and items' handles and flags, then raises the group's own event. OPCItem keeps the last
 * value, quality and timestamp that SetValue stores, and tells an optional parent entity about
 * each update; groups and items get client handles from two separate static counters. Plant wraps
 * a plant descriptor from the service and builds its thumbnail image.
 */
namespace SelriVo.Runtime {
    
    
    public class OPCGroup {
        
        /// <summary>
        /// Caller-owned slot for any object; nothing in this class reads or writes it.
        /// </summary>
        public object Tag;
        
        /// <remarks/>
        public event CreateGroupCompletedDelegate CreateGroupCompleted;
        
        /// <remarks/>
        public event RemoveGroupCompletedDelegate RemoveGroupCompleted;
        
        /// <remarks/>
        public event DataChangedDelegate DataChanged;
        
        /// <remarks/>
        public event WriteCompletedDelegate WriteCompleted;
        
        /// <summary>
        /// Assigned once in the constructor from the shared group counter. It is sent with
        /// CreateGroupAsync and is the key under which the group is added to and removed from
        /// UIEngine.m_ScadaGroups.
        /// </summary>
        private int m_ClientHandle;
        
        /// <summary>
        /// Shared by all OPCGroup instances: each constructor copies the current value and then
        /// increments it, so groups get 0, 1, 2 and so on in creation order. Item handles come from
        /// a separate counter in OPCItem that starts at 2000.
        /// </summary>
        private static int m_handles = 0;
        
        public int ClientHandle {
            get {
                return this.m_ClientHandle;
            }
        }
        
        /// <summary>
        /// Set true only by a successful create reply, and set false by the constructor and by the
        /// remove reply; being a public field, callers can also change it directly.
        /// </summary>
        public bool GroupCreated;
        
        /// <summary>
        /// Only bad qualities can pass. The mask 60 &amp; 32 reduces to 32, so for a quality that
        /// passes IsQualityBad, field is 32 exactly when bit 32 of its integer value is set and 0
        /// otherwise. A quality that is not bad returns false before that bit is looked at.
        /// </summary>
        public static bool QualityIsWaitingForInitialData(SelriVo.IO.OPCNet.Quality quality) {
            if (IsQualityBad(quality)) {
                int field = ((int) (quality)) & 60 & 32;
                return (field == 32);
            }
            else {
                return false;
            }
        }
        
        /// <summary>
        /// Bad here means that no bit of Quality.Good is present. If Good spans several bits, a
        /// value holding only some of them is neither bad here nor good in IsQualityGood, which
        /// needs all of them.
        /// </summary>
        public static bool IsQualityBad(SelriVo.IO.OPCNet.Quality quality) {
            return ((quality & SelriVo.IO.OPCNet.Quality.Good) == 0);
        }
        
        /// <summary>
        /// Zero until a successful create reply supplies the group's server handle. Write, Remove
        /// and Refresh send this value, so calling them before that reply sends 0.
        /// </summary>
        private int m_ServerHandle;
        
        public int ServerHandle {
            get {
                return this.m_ServerHandle;
            }
            set {
                this.m_ServerHandle = value;
            }
        }
        
        /// <summary>
        /// Set by Create to the server name passed there; Write and Remove send it back to the
        /// service, so they address whichever server the last Create named. It is an empty string
        /// before the first Create.
        /// </summary>
        private string m_ServerName;
        
        public string ServerName {
            get {
                return this.m_ServerName;
            }
            internal set {
                this.m_ServerName = value;
            }
        }
        
        /// <summary>
        /// Order matters: Create sends the items in this order, and the create reply's per-item
        /// results are applied by position in this list.
        /// </summary>
        private System.Collections.Generic.List<OPCItem> m_Items;
        
        public System.Collections.Generic.List<OPCItem> Items {
            get {
                return this.m_Items;
            }
            internal set {
                this.m_Items = value;
            }
        }
        
        /// <summary>
        /// Sent only with the create request, so a new value takes effect at the service only when
        /// Create is called again.
        /// </summary>
        private int m_UpdateRate;
        
        public int UpdateRate {
            get {
                return this.m_UpdateRate;
            }
            set {
                this.m_UpdateRate = value;
            }
        }
        
        /// <summary>
        /// 
        ///                 Initializes an OPCGroup instance.
        /// 
        ///                 Server and clienthandle are automatically assigned, so avoid to pass OPC Items
        ///                 you got from other OPC Groups before.
        ///             
        /// </summary>
        public OPCGroup() {
            // Items is built first so AddItem can be called right after construction; the server
            // handle stays 0 and GroupCreated false until a create reply arrives.
            this.Items = new System.Collections.Generic.List<OPCItem>();
            this.UpdateRate = 1000;
            // The handle is copied before the counter is advanced at the end of the constructor,
            // so the first group built gets 0.
            this.m_ClientHandle = m_handles;
            this.ServerHandle = 0;
            this.GroupCreated = false;
            this.ServerName = "";
            m_handles = (m_handles + 1);
        }
        
        /// <summary>
        /// 
        ///                 Add an OPCItem to the group.
        /// 
        ///                 Adding an OPC Item may not take effect until the next time synchronization.
        ///                 (It depends on OPC Server implementation.)
        ///                 Suggestion: Call Refresh() or Sync() method after you add/remove items.
        ///             
        /// </summary>
        /// <param name="item"></param>
        public void AddItem(OPCItem item) {
            // The item is appended without a duplicate check and its back-reference is
            // overwritten. An item taken from another group therefore stays in that group's list
            // while its Group property now reports this group.
            Items.Add(item);
            item.m_group = this;
        }
        
        /// <summary>
        /// 
        ///                 Add a list of OPCItem objects to the group.
        ///             
        /// </summary>
        /// <param name="items"></param>
        public void AddItems(System.Collections.Generic.List<OPCItem> items) {
            // Each item goes through AddItem, so it gets its back-reference, and the list order
            // here becomes the order Create sends to the service.
            foreach (OPCItem item in items) {
                AddItem(item);
            }
        }
        
        /// <summary>
        /// Called from outside this class with the changed items. The list is copied into
        /// DataChangedEventArgs, so handlers see a snapshot; nothing is raised when no handler is
        /// attached.
        /// </summary>
        public void PerformDataChanged(System.Collections.Generic.List<OPCItem> items) {
            if ((this.DataChanged != null)) {
                this.DataChanged(this, new DataChangedEventArgs(items));
            }
        }
        
        public void Remove() {
            // The handler is attached before the request is sent so it is already listening when
            // the reply comes back; the group itself travels as the call's user state.
            RuntimeHelper.UIEngine.m_ServiceProxy.RemoveGroupCompleted += new System.EventHandler<SelriVo.Runtime.ScadaServices.RemoveGroupCompletedEventArgs>(this.m_ServiceProxy_RemoveGroupCompleted);
            RuntimeHelper.UIEngine.m_ServiceProxy.RemoveGroupAsync(this.ServerName, this.ServerHandle, this);
        }
        
        private void m_ServiceProxy_RemoveGroupCompleted(object sender, SelriVo.Runtime.ScadaServices.RemoveGroupCompletedEventArgs e) {
            // Detaches itself first so the shared proxy does not call it again for later removals.
            // It then clears the created flag on the group and on every item, takes the group out
            // of m_ScadaGroups by client handle, and raises RemoveGroupCompleted last, so handlers
            // see the cleared state.
            RuntimeHelper.UIEngine.m_ServiceProxy.RemoveGroupCompleted -= new System.EventHandler<SelriVo.Runtime.ScadaServices.RemoveGroupCompletedEventArgs>(this.m_ServiceProxy_RemoveGroupCompleted);
            this.GroupCreated = false;
            foreach (OPCItem item in this.Items) {
                item.ItemCreated = false;
            }
            RuntimeHelper.UIEngine.m_ScadaGroups.Remove(this.ClientHandle);
            this.PerformRemoveGroupCompletedEvent();
        }
        
        public void PerformRemoveGroupCompletedEvent() {
            if ((this.RemoveGroupCompleted != null)) {
                this.RemoveGroupCompleted(this, new RemoveGroupCompletedEventArgs(this));
            }
        }
        
        /// <summary>
        /// Linear search that returns the first item whose client handle matches, or null when none
        /// does.
        /// </summary>
        public OPCItem GetItem(int clienthandle) {
            foreach (OPCItem item in Items) {
                if ((item.ClientHandle == clienthandle)) {
                    return item;
                }
            }
            return null;
        }
        
        /// <summary>
        /// 
        ///                 Gets if the quality value is "Good".
        ///             
        /// </summary>
        public static bool IsQualityGood(SelriVo.IO.OPCNet.Quality quality) {
            // True only when every bit of Quality.Good is present; other bits may be set as well
            // and the quality still counts as good.
            return ((quality & SelriVo.IO.OPCNet.Quality.Good) == SelriVo.IO.OPCNet.Quality.Good);
        }
        
        /// <summary>
        /// 
        ///                 Gets an OPC Item from the group via its item id.
        ///             
        /// </summary>
        public OPCItem GetItem(string itemID) {
            // String == is an ordinal, case-sensitive comparison; the first matching item is
            // returned, or null if none matches. A null itemID matches an item whose ItemID is
            // null.
            foreach (OPCItem item in Items) {
                if ((item.ItemID == itemID)) {
                    return item;
                }
            }
            return null;
        }
        
        /// <summary>
        /// 
        ///                 Create an OPC Group from its OPC Item list.
        ///             
        /// </summary>
        /// <param name="servername"></param>
        public void Create(string servername) {
            //Create items to send
            System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.ItemDescriptor> ItemsTosend = new System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.ItemDescriptor>();
            // The server name is stored before the request so that later Write and Remove calls
            // target the same server.
            this.ServerName = servername;
            foreach (OPCItem itm in this.Items) {
                // Every item is marked not created until the reply reports its own result, so a
                // failed or pending create leaves all items false.
                itm.ItemCreated = false;
                SelriVo.Runtime.ScadaServices.ItemDescriptor itemDescriptor = new SelriVo.Runtime.ScadaServices.ItemDescriptor();
                itemDescriptor.Path = itm.ItemID;
                itemDescriptor.ClientHandle = itm.ClientHandle;
                // The cast converts the IO type code into the service's type code by numeric
                // value, so the two enumerations must keep the same numbers for each type.
                itemDescriptor.RequestedDataType = ((SelriVo.Runtime.ScadaServices.OPCNetTypeCode) (itm.RequestedDataType));
                ItemsTosend.Add(itemDescriptor);
            }
            // Handlers are attached per call. Several groups share this proxy, so each handler
            // checks the user state passed as the last argument below to pick out its own reply.
            RuntimeHelper.UIEngine.m_ServiceProxy.CreateGroupCompleted += new System.EventHandler<SelriVo.Runtime.ScadaServices.CreateGroupCompletedEventArgs>(this.m_ServiceProxy_CreateGroupCompleted);
            RuntimeHelper.UIEngine.m_ServiceProxy.CreateGroupAsync(servername, this.ClientHandle, this.UpdateRate, true, ItemsTosend, this);
        }
        
        private void m_ServiceProxy_CreateGroupCompleted(object sender, SelriVo.Runtime.ScadaServices.CreateGroupCompletedEventArgs e) {
            // A reply for another group returns here without detaching, so this handler stays
            // attached until its own group's reply arrives.
            if (!object.ReferenceEquals(e.UserState, this)) {
                return;
            }
            // The handler is removed as soon as this group's reply arrives because it was added per call; without
            // this, every later CreateGroupCompleted on the shared proxy would also run this
            // group's handler.
            RuntimeHelper.UIEngine.m_ServiceProxy.CreateGroupCompleted -= new System.EventHandler<SelriVo.Runtime.ScadaServices.CreateGroupCompletedEventArgs>(this.m_ServiceProxy_CreateGroupCompleted);
            // On any other result, GroupCreated, ServerHandle and the item handles keep whatever
            // they held before. CreateGroupCompleted is still raised below, so handlers should
            // read GroupCreated to learn the outcome.
            if ((e.Result == SelriVo.Runtime.ScadaServices.ServiceResult.Success)) {
                // ok connection with the server group is perfect
                int r = 0;
                this.GroupCreated = true;
                this.ServerHandle = e.groupServerHandle;
                // Registers the group under its client handle; the remove reply later takes it out
                // with the same key.
                RuntimeHelper.UIEngine.m_ScadaGroups.Add(this.ClientHandle, this);
                // results and itemsServerHandles are read with the same index r as Items is
                // walked. They must therefore come back in the order the descriptors were sent,
                // and Items must not gain or lose entries between Create and the reply. For
                // example, with three items the first gets results[0] and itemsServerHandles[0],
                // and the third gets index 2.
                foreach (OPCItem t in this.Items) {
                    t.ItemCreated = e.results[r];
                    t.ServerHandle = e.itemsServerHandles[r];
                    r = (r + 1);
                }
            }
            // Raised after the state updates, whether the call succeeded or not, so handlers
            // already see the new flags and handles.
            this.PerformCreateGroupCompletedEvent();
        }
        
        public delegate void CreateGroupCompletedDelegate(object sender, CreateGroupCompletedEventArgs e);
        
        /// <summary>
        /// 
        ///                 Created Group's event class
        ///             
        /// </summary>
        public class CreateGroupCompletedEventArgs {
            
            /// <summary>
            /// The group that raised the event; the same object is also passed as sender.
            /// </summary>
            private OPCGroup m_Group;
            
            public OPCGroup Group {
                get {
                    return this.m_Group;
                }
                set {
                    this.m_Group = value;
                }
            }
            
            /// <summary>
            /// Stores the group reference that handlers read through Group.
            /// </summary>
            public CreateGroupCompletedEventArgs(OPCGroup group) {
                this.Group = group;
            }
        }
        
        internal void PerformCreateGroupCompletedEvent() {
            if ((this.CreateGroupCompleted != null)) {
                this.CreateGroupCompleted(this, new CreateGroupCompletedEventArgs(this));
            }
        }
        
        public delegate void RemoveGroupCompletedDelegate(object sender, RemoveGroupCompletedEventArgs e);
        
        /// <summary>
        /// 
        ///                 Removed Group's event class
        ///             
        /// </summary>
        public class RemoveGroupCompletedEventArgs {
            
            /// <summary>
            /// The group that was removed; the same object is also passed as sender.
            /// </summary>
            private OPCGroup m_Group;
            
            public OPCGroup Group {
                get {
                    return this.m_Group;
                }
                set {
                    this.m_Group = value;
                }
            }
            
            public RemoveGroupCompletedEventArgs(OPCGroup group) {
                this.Group = group;
            }
        }
        
        public delegate void DataChangedDelegate(object sender, DataChangedEventArgs e);
        
        /// <summary>
        /// 
        ///                 Data Change event class
        ///             
        /// </summary>
        public class DataChangedEventArgs {
            
            /// <summary>
            /// 
            ///                     Data changed items.
            ///                 
            /// </summary>
            public System.Collections.Generic.List<OPCItem> Items;
            
            /// <summary>
            /// Copies the caller's list, so later changes to it do not change what handlers see; a
            /// null list makes AddRange throw.
            /// </summary>
            public DataChangedEventArgs(System.Collections.Generic.List<OPCItem> items) {
                this.Items = new System.Collections.Generic.List<OPCItem>();
                this.Items.AddRange(items);
            }
        }
        
        /// <summary>
        /// 
        ///                 Writes a value to a single item of the group.
        ///             
        /// </summary>
        public void Write(OPCItem item, object value) {
            // Wraps the single item and value in one-element lists, so the request goes through
            // the list-based Write below.
            System.Collections.Generic.List<OPCItem> items = new System.Collections.Generic.List<OPCItem>(new OPCItem[] {
                        item});
            Write(items, new System.Collections.Generic.List<object>(new object[] {
                        value}));
        }
        
        /// <summary>
        /// 
        ///                 Writes a list of items to OPC Servers.
        ///             
        /// </summary>
        public void Write(System.Collections.Generic.List<OPCItem> items, System.Collections.Generic.List<object> values) {
            //Create items to send            
            System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.ItemDescriptor> ItemsTosend = new System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.ItemDescriptor>();
            // c pairs each item with the value at the same position. values must hold at least as
            // many entries as items, or the List indexer throws before anything is sent.
            int c = 0;
            foreach (OPCItem itm in items) {
                SelriVo.Runtime.ScadaServices.ItemDescriptor temp = new SelriVo.Runtime.ScadaServices.ItemDescriptor();
                temp.Path = itm.ItemID;
                temp.Value = values[c++];
                // OldValue carries the value last stored by SetValue, so each request sends both
                // the cached value and the new one.
                temp.OldValue = itm.Value;
                // The item's server handle comes from the create reply; it is 0 for an item that
                // was never created.
                temp.ServerHandle = itm.ServerHandle;
                temp.ClientHandle = itm.ClientHandle;
                temp.RequestedDataType = ((SelriVo.Runtime.ScadaServices.OPCNetTypeCode) (itm.RequestedDataType));
                ItemsTosend.Add(temp);
            }
            // Uses the same per-call subscription as Create, with the group as user state so the
            // handler can skip other groups' replies.
            RuntimeHelper.UIEngine.m_ServiceProxy.WriteCompleted += new System.EventHandler<SelriVo.Runtime.ScadaServices.WriteCompletedEventArgs>(this.m_ServiceProxy_WriteCompleted);
            RuntimeHelper.UIEngine.m_ServiceProxy.WriteAsync(this.ServerName, this.ServerHandle, ItemsTosend, this);
        }
        
        private void m_ServiceProxy_WriteCompleted(object sender, SelriVo.Runtime.ScadaServices.WriteCompletedEventArgs e) {
            // Replies for other groups are skipped, and the handler stays attached until one for
            // this group arrives.
            if (!object.ReferenceEquals(e.UserState, this)) {
                return;
            }
            RuntimeHelper.UIEngine.m_ServiceProxy.WriteCompleted -= new System.EventHandler<SelriVo.Runtime.ScadaServices.WriteCompletedEventArgs>(this.m_ServiceProxy_WriteCompleted);
            WriteCompletedEventArgs args = new WriteCompletedEventArgs();
            // MasterResult starts false. A failed call or one that reports an error therefore
            // yields false with an empty Results list.
            if (((e.Result == SelriVo.Runtime.ScadaServices.ServiceResult.Success) 
                        && (e.Error == null))) {
                args.MasterResult = true;
                // Each result is cast by numeric value into the IO enumeration, and any entry
                // other than Success clears MasterResult. For example, [Success, Success] gives
                // true, [Success, any other value] gives false, and an empty list on a successful
                // call gives true.
                for (int count = 0; (count < e.results.Count); count = (count + 1)) {
                    args.Results.Add(((SelriVo.IO.OPCNet.OPCNetWriteResult) (e.results[count])));
                    if ((e.results[count] != SelriVo.Runtime.ScadaServices.OPCNetWriteResult.Success)) {
                        args.MasterResult = false;
                    }
                }
            }
            // Raised for every reply that passes the user-state check, whether or not the write
            // succeeded.
            this.PerformWriteCompletedEvent(args);
        }
        
        public delegate void WriteCompletedDelegate(object sender, WriteCompletedEventArgs e);
        
        /// <summary>
        /// 
        ///                 Write Completed event class.
        ///             
        /// </summary>
        public class WriteCompletedEventArgs {
            
            /// <summary>
            /// Filled in reply order, one entry per item sent, and only when the call itself
            /// succeeded.
            /// </summary>
            private System.Collections.Generic.List<SelriVo.IO.OPCNet.OPCNetWriteResult> m_Results;
            
            /// <summary>
            /// 
            ///                     Each item's result.
            ///                 
            /// </summary>
            public System.Collections.Generic.List<SelriVo.IO.OPCNet.OPCNetWriteResult> Results {
                get {
                    return this.m_Results;
                }
                internal set {
                    this.m_Results = value;
                }
            }
            
            private bool m_MasterResult;
            
            /// <summary>
            /// 
            ///                     If all the write results are good, then master is true;
            ///                     if any of the write is bad, then master is false.
            ///                 
            /// </summary>
            public bool MasterResult {
                get {
                    return this.m_MasterResult;
                }
                internal set {
                    this.m_MasterResult = value;
                }
            }
            
            /// <summary>
            /// Results starts as an empty list, so the completion handler can add to it and
            /// subscribers never receive null.
            /// </summary>
            public WriteCompletedEventArgs() {
                this.Results = new System.Collections.Generic.List<SelriVo.IO.OPCNet.OPCNetWriteResult>();
            }
        }
        
        private void PerformWriteCompletedEvent(WriteCompletedEventArgs e) {
            if ((this.WriteCompleted != null)) {
                this.WriteCompleted(this, e);
            }
        }
        
        /// <summary>
        /// Refresh again group/items parameters after being running.
        /// </summary>
        /// <param name="servername">The server holding the group.</param>
        /// <param name="device">Whether to refresh from the device.</param>
        public void Refresh(string servername, bool device) {
            // No user state and no completion handler are involved, so nothing in this class
            // reacts to the reply. The server name comes from the argument, not from ServerName.
            RuntimeHelper.UIEngine.m_ServiceProxy.RefreshGroupAsync(servername, this.ServerHandle, device);
        }
    }
    
    /// <summary>
    /// 
    ///         OPC Item class. A web service client can operate opc item from selrivo server.
    ///         Multiple opc item can be contained in an opc group.
    /// 
    ///         OPCItem is used for performing read, write and event notification type operations.
    ///     
    /// </summary>
    public class OPCItem {
        
        /// <summary>
        /// Set by OPCGroup.AddItem and exposed read-only through Group; it is null until the item
        /// is added to a group.
        /// </summary>
        internal OPCGroup m_group;
        
        /// <summary>
        /// Receives ItemChanged from SetValue. Only the four-argument internal constructor sets it,
        /// so items built the other two ways do not notify a parent.
        /// </summary>
        internal ItemEntity m_parent;
        
        /// <summary>
        /// Requested data type for communication.
        /// </summary>
        public SelriVo.IO.OPCNet.OPCNetTypeCode RequestedDataType;
        
        /// <summary>
        /// Other attributes
        /// </summary>
        public OPCAttributes Attributes;
        
        private string m_ItemID;
        
        /// <summary>
        /// 
        ///                 Item ID
        ///             
        /// </summary>
        public string ItemID {
            get {
                return this.m_ItemID;
            }
            set {
                this.m_ItemID = value;
            }
        }
        
        /// <summary>
        /// Timestamp, Quality and Value have private setters, so within this class only SetValue
        /// changes them, and it always writes all three together.
        /// </summary>
        private System.DateTime m_Timestamp;
        
        /// <summary>
        /// Last update time of value.
        /// </summary>
        public System.DateTime Timestamp {
            get {
                return this.m_Timestamp;
            }
            private set {
                this.m_Timestamp = value;
            }
        }
        
        private SelriVo.IO.OPCNet.Quality m_Quality;
        
        /// <summary>
        /// Item value quality.
        /// </summary>
        public SelriVo.IO.OPCNet.Quality Quality {
            get {
                return this.m_Quality;
            }
            private set {
                this.m_Quality = value;
            }
        }
        
        /// <summary>
        /// Besides being read by callers, this is the OldValue sent with each write request.
        /// </summary>
        private object m_Value;
        
        public object Value {
            get {
                return this.m_Value;
            }
            private set {
                this.m_Value = value;
            }
        }
        
        public OPCGroup Group {
            get {
                return this.m_group;
            }
        }
        
        private bool m_WriteResult;
        
        /// <summary>
        /// 
        ///                 Was Write succeeded? This property is avavilable when client is MasterComputer
        ///                 and write complete event occured.
        ///             
        /// </summary>
        public bool WriteResult {
            get {
                return this.m_WriteResult;
            }
            set {
                this.m_WriteResult = value;
            }
        }
        
        /// <summary>
        /// Reset to false by OPCGroup.Create and by the remove reply; set from the item's own entry
        /// in the create reply's results.
        /// </summary>
        private bool m_ItemCreated;
        
        /// <summary>
        /// Was item created on the server?
        /// </summary>
        public bool ItemCreated {
            get {
                return this.m_ItemCreated;
            }
            internal set {
                this.m_ItemCreated = value;
            }
        }
        
        /// <summary>
        /// Filled from the create reply and sent back with each write request; it stays 0 until a
        /// successful create.
        /// </summary>
        private int m_ServerHandle;
        
        /// <summary>
        /// Item server handle.
        /// </summary>
        public int ServerHandle {
            get {
                return this.m_ServerHandle;
            }
            internal set {
                this.m_ServerHandle = value;
            }
        }
        
        /// <summary>
        /// Shared counter for item client handles, starting at 2000. Each constructor copies it and
        /// increments it, so items get 2000, 2001 and so on in creation order.
        /// </summary>
        private static int m_handles = 2000;
        
        /// <summary>
        /// Sent to the service as each descriptor's client handle and used by OPCGroup.GetItem(int)
        /// to find the item.
        /// </summary>
        private int m_ClientHandle;
        
        public int ClientHandle {
            get {
                return this.m_ClientHandle;
            }
            internal set {
                this.m_ClientHandle = value;
            }
        }
        
        private bool m_Updated;
        
        internal bool Updated {
            get {
                return this.m_Updated;
            }
            set {
                this.m_Updated = value;
            }
        }
        
        internal OPCItem() {
            this.ItemID = "";
            // Defaults to String and to the waiting-for-initial-data quality; that quality holds
            // until SetValue stores one.
            this.RequestedDataType = SelriVo.IO.OPCNet.OPCNetTypeCode.String;
            this.ClientHandle = m_handles;
            m_handles = (m_handles + 1);
            this.Quality = SelriVo.IO.OPCNet.Quality.WaitingForInitialData;
        }
        
        /// <summary>
        /// This is the only constructor that sets m_parent.
        /// </summary>
        internal OPCItem(string itemid, string server, string requesteddatatype, ItemEntity parent) {
            this.ItemID = itemid;
            this.m_parent = parent;
            this.Quality = SelriVo.IO.OPCNet.Quality.WaitingForInitialData;
            this.ClientHandle = m_handles;
            m_handles = (m_handles + 1);
            // The type name goes through ConvertTypeFromString, so a name it does not recognize
            // yields OPCNetTypeCode.Empty.
            this.RequestedDataType = ConvertTypeFromString(requesteddatatype);
        }
        
        /// <summary>
        /// Matches full type names exactly and case-sensitively. Anything else returns Empty,
        /// including null, short names such as "Int32", and every array name except
        /// "System.Byte[]". Unlike GetTypeByName, it accepts System.Int24 and System.UInt24, and
        /// its fallback is Empty, not string.
        /// </summary>
        public static SelriVo.IO.OPCNet.OPCNetTypeCode ConvertTypeFromString(string type) {
            if ((type == "System.String")) {
                return SelriVo.IO.OPCNet.OPCNetTypeCode.String;
            }
            else {
                if ((type == "System.Byte")) {
                    return SelriVo.IO.OPCNet.OPCNetTypeCode.Byte;
                }
                else {
                    if ((type == "System.SByte")) {
                        return SelriVo.IO.OPCNet.OPCNetTypeCode.SByte;
                    }
                    else {
                        if ((type == "System.Int16")) {
                            return SelriVo.IO.OPCNet.OPCNetTypeCode.Int16;
                        }
                        else {
                            if ((type == "System.UInt16")) {
                                return SelriVo.IO.OPCNet.OPCNetTypeCode.UInt16;
                            }
                            else {
                                if ((type == "System.Int24")) {
                                    return SelriVo.IO.OPCNet.OPCNetTypeCode.Int24;
                                }
                                else {
                                    if ((type == "System.UInt24")) {
                                        return SelriVo.IO.OPCNet.OPCNetTypeCode.UInt24;
                                    }
                                    else {
                                        if ((type == "System.Int32")) {
                                            return SelriVo.IO.OPCNet.OPCNetTypeCode.Int32;
                                        }
                                        else {
                                            if ((type == "System.UInt32")) {
                                                return SelriVo.IO.OPCNet.OPCNetTypeCode.UInt32;
                                            }
                                            else {
                                                if ((type == "System.Int64")) {
                                                    return SelriVo.IO.OPCNet.OPCNetTypeCode.Int64;
                                                }
                                                else {
                                                    if ((type == "System.UInt64")) {
                                                        return SelriVo.IO.OPCNet.OPCNetTypeCode.UInt64;
                                                    }
                                                    else {
                                                        if ((type == "System.Single")) {
                                                            return SelriVo.IO.OPCNet.OPCNetTypeCode.Single;
                                                        }
                                                        else {
                                                            if ((type == "System.Double")) {
                                                                return SelriVo.IO.OPCNet.OPCNetTypeCode.Double;
                                                            }
                                                            else {
                                                                if ((type == "System.Byte[]")) {
                                                                    return SelriVo.IO.OPCNet.OPCNetTypeCode.ByteArray;
                                                                }
                                                                else {
                                                                    if ((type == "System.Boolean")) {
                                                                        return SelriVo.IO.OPCNet.OPCNetTypeCode.Boolean;
                                                                    }
                                                                    else {
                                                                        if ((type == "System.DateTime")) {
                                                                            return SelriVo.IO.OPCNet.OPCNetTypeCode.DateTime;
                                                                        }
                                                                        else {
                                                                            return SelriVo.IO.OPCNet.OPCNetTypeCode.Empty;
                                                                        }
                                                                    }
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// 
        ///                 Add an OPC Item on the server.
        /// 
        ///                 This is the typical method used for web clients.
        ///             
        /// </summary>
        /// <param name="itemID">The full path of the item on the server.</param>
        public OPCItem(string itemID) {
            // Unlike the two internal constructors, this one leaves Quality at the enumeration's
            // default value rather than setting WaitingForInitialData.
            this.ItemID = itemID;
            this.ClientHandle = m_handles;
            m_handles = (m_handles + 1);
            this.RequestedDataType = SelriVo.IO.OPCNet.OPCNetTypeCode.String;
        }
        
        internal void SetValue(object value, SelriVo.IO.OPCNet.Quality quality, System.DateTime timestamp) {
            // Quality, timestamp and value are all stored before the parent is told, so
            // ItemChanged reads the new state. Without a parent, nothing in this method reports
            // the update.
            this.Quality = quality;
            this.Timestamp = timestamp;
            this.Value = value;
            if ((this.m_parent != null)) {
                this.m_parent.ItemChanged(this);
            }
        }
        
        /// <summary>
        /// 
        ///                 Gets string value of the quality.
        ///             
        /// </summary>
        public static string QualityName(SelriVo.IO.OPCNet.Quality quality) {
            // Good
            if ((quality == SelriVo.IO.OPCNet.Quality.Good)) {
                // Each branch tests exact equality, so a quality made of a flag combination not
                // listed here falls through every named case to the final bad text.
                return Strings.STRING_QUALITY_GOOD;
            }
            else {
                // Waiting for initial data
                if ((quality == SelriVo.IO.OPCNet.Quality.WaitingForInitialData)) {
                    return Strings.STRING_QUALITY_WAITINGFORINITIALDATA;
                }
                else {
                    // EGU exceeded
                    if ((quality 
                                == (SelriVo.IO.OPCNet.Quality.Uncertain 
                                | (SelriVo.IO.OPCNet.Quality.ConfigError | SelriVo.IO.OPCNet.Quality.SensorFailure)))) {
                        // Matches only this exact three-flag combination.
                        return Strings.STRING_QUALITY_EGUEXCEEDED;
                    }
                    else {
                        // Device failure
                        if ((quality == SelriVo.IO.OPCNet.Quality.DeviceFailure)) {
                            return Strings.STRING_QUALITY_DEVICEFAILURE;
                        }
                        else {
                            // Configure error
                            if ((quality == SelriVo.IO.OPCNet.Quality.ConfigError)) {
                                return Strings.STRING_QUALITY_CONFIGERROR;
                            }
                            else {
                                // Not connected
                                if ((quality == SelriVo.IO.OPCNet.Quality.NotConnected)) {
                                    return Strings.STRING_QUALITY_NOTCONNECTED;
                                }
                                else {
                                    // Communication failure
                                    if ((quality == SelriVo.IO.OPCNet.Quality.COMFailure)) {
                                        // Communication failure returns the same text as device
                                        // failure.
                                        return Strings.STRING_QUALITY_DEVICEFAILURE;
                                    }
                                    else {
                                        // Out of service
                                        if ((quality == SelriVo.IO.OPCNet.Quality.OutOfService)) {
                                            return Strings.STRING_QUALITY_OUTOFSERVICE;
                                        }
                                        else {
                                                        // FS low
                                                        if ((quality 
                                                                    == (SelriVo.IO.OPCNet.Quality.Uncertain 
                                                                    | (SelriVo.IO.OPCNet.Quality.ConfigError 
                                                                    | (SelriVo.IO.OPCNet.Quality.SensorFailure | SelriVo.IO.OPCNet.Quality.OPCLimitLow))))) {
                                                            // The two limit cases add the low or the high limit
                                                            // flag to the three-flag combination tested above
                                                            // for EGU exceeded.
                                                            return Strings.STRING_QUALITY_FSLOW;
                                                        }
                                                        else {
                                                            // FS high
                                                            if ((quality 
                                                                        == (SelriVo.IO.OPCNet.Quality.Uncertain 
                                                                        | (SelriVo.IO.OPCNet.Quality.ConfigError 
                                                                        | (SelriVo.IO.OPCNet.Quality.SensorFailure | SelriVo.IO.OPCNet.Quality.OPCLimitHigh))))) {
                                                                return Strings.STRING_QUALITY_FSHIGH;
                                                            }
                                                            else {
                                                                // Bad
                                                                return Strings.STRING_QUALITY_BAD;
                                                            }
                                                        }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }
        
        internal static System.Type GetTypeByName(string name) {
            // Maps the listed full type names to runtime types, including three array types that
            // ConvertTypeFromString does not know. Any other name falls to the default and yields
            // typeof(string): null, short names, and the Int24 and UInt24 names that
            // ConvertTypeFromString accepts.
            switch (name) {
                case "System.String":
                    return typeof(string);
                case "System.Byte":
                    return typeof(byte);
                case "System.SByte":
                    return typeof(sbyte);
                case "System.Int16":
                    return typeof(short);
                case "System.UInt16":
                    return typeof(ushort);
                case "System.Int32":
                    return typeof(int);
                case "System.UInt32":
                    return typeof(uint);
                case "System.Int64":
                    return typeof(long);
                case "System.UInt64":
                    return typeof(ulong);
                case "System.Boolean":
                    return typeof(bool);
                case "System.Single":
                    return typeof(float);
                case "System.Double":
                    return typeof(double);
                case "System.Byte[]":
                    return typeof(byte[]);
                case "System.SByte[]":
                    return typeof(sbyte[]);
                case "System.Int16[]":
                    return typeof(short[]);
                case "System.DateTime":
                return typeof(System.DateTime);
                default:
                return typeof(string);
            }
        }
        
        public static string ReduceLen(string itemid, int maxlen) {
            // Keeps the head and tail of a long id around "...": the head has (maxlen - 3) / 2
            // characters and the tail maxlen / 2, both with integer division. For example, maxlen
            // 11 and a 20-character id give the first 4 characters, "...", then the last 5. A
            // maxlen of 1 or less makes the head length negative, and Substring throws; a null
            // itemid throws on Length.
            if ((itemid.Length > maxlen)) {
                string str = itemid.Substring(0, System.Convert.ToInt32(((maxlen - 3) 
                                / 2)));
                str = (str + "...");
                str = (str + itemid.Substring((itemid.Length - System.Convert.ToInt32((maxlen / 2)))));
                return str;
            }
            else {
                return itemid;
            }
        }
        
        public string GetItemIDName() {
            // Returns the text between the first "[" and the first "]", for example "Tag" from
            // "Dev[Tag]". The whole ItemID comes back when either bracket is missing, when the
            // brackets are adjacent, or when the first "]" comes before the first "[": in "a]b[c",
            // s is 1 - 3 - 1 = -3.
            if (this.ItemID.Contains("[") 
                        && this.ItemID.Contains("]")) {
                int s = (this.ItemID.IndexOf("]") 
                            - this.ItemID.IndexOf("[") - 1);
                if ((s > 0)) {
                    return this.ItemID.Substring((this.ItemID.IndexOf("[") + 1), s);
                }
                else {
                    return this.ItemID;
                }
            }
            else {
                return this.ItemID;
            }
        }
    }
    
    public class Download : System.Windows.Controls.UserControl {
        
        public Download() {
        }
    }
    
    /// <summary>
    /// 
    ///         Current Client base.
    ///     
    /// </summary>
    public class Plant {
        
        internal System.Reflection.Assembly ApplicationAssembly;
        
        /// <summary>
        /// Created empty by the parameterless constructor, which the descriptor constructor chains
        /// to, so it is not null after either constructor runs.
        /// </summary>
        public System.Collections.Generic.List<Synoptic> Synoptics;
        
        public bool Maintenance;
        
        public bool ChangeMaintenance;
        
        public SelriVo.Runtime.ScadaServices.PlantConfiguration Configuration;
        
        private System.Windows.Media.Imaging.BitmapImage m_Thumbnail;
        
        /// <summary>
        /// Thumb nail image.
        /// </summary>
        public System.Windows.Media.Imaging.BitmapImage Thumbnail {
            get {
                return this.m_Thumbnail;
            }
            set {
                this.m_Thumbnail = value;
            }
        }
        
        private SelriVo.Runtime.ScadaServices.PlantDescriptor m_PlantDescriptor;
        
        /// <summary>
        /// 
        ///                 Plant descriptor.
        ///             
        /// </summary>
        public SelriVo.Runtime.ScadaServices.PlantDescriptor PlantDescriptor {
            get {
                return this.m_PlantDescriptor;
            }
            set {
                this.m_PlantDescriptor = value;
            }
        }
        
        /// <summary>
        /// 
        ///                 Project name.
        ///             
        /// </summary>
        public string Name {
            // Name, Description and ApplicationName each read through the descriptor and return an
            // empty string when there is none. A descriptor whose own field is null still returns
            // null.
            get {
                if ((this.PlantDescriptor != null)) {
                    return this.PlantDescriptor.Name;
                }
                else {
                    return "";
                }
            }
        }
        
        /// <summary>
        /// 
        ///                 Plant description.
        ///             
        /// </summary>
        public string Description {
            get {
                if ((this.PlantDescriptor != null)) {
                    return this.PlantDescriptor.Description;
                }
                else {
                    return "";
                }
            }
        }
        
        /// <summary>
        /// 
        ///                 Application name, used to prevent two projects with the
        ///                 same name to be loaded on one server.
        ///             
        /// </summary>
        public string ApplicationName {
            get {
                if ((this.PlantDescriptor != null)) {
                    return this.PlantDescriptor.ApplicationName;
                }
                else {
                    return "";
                }
            }
        }
        
        public Plant(SelriVo.Runtime.ScadaServices.PlantDescriptor plantdescriptor) : 
                this() {
            // Chaining to the parameterless constructor creates Synoptics first. A null descriptor
            // is stored, and then reading its Thumbnail throws.
            this.PlantDescriptor = plantdescriptor;
            if ((plantdescriptor.Thumbnail != null)) {
                // Decodes the thumbnail bytes the descriptor carries. StreamSource must be set
                // between BeginInit and EndInit, and EndInit is what starts loading the image.
                this.Thumbnail = new System.Windows.Media.Imaging.BitmapImage();
                System.IO.Stream ms = new System.IO.MemoryStream(plantdescriptor.Thumbnail);
                // Position is reset so the decoder reads the image from the start of the thumbnail
                // bytes.
                ms.Position = 0;
                this.Thumbnail.BeginInit();
                this.Thumbnail.StreamSource = ms;
                this.Thumbnail.EndInit();
            }
            else {
                // Without thumbnail bytes, a default image packaged in the SelriVo.Runtime
                // assembly is loaded, addressed by a component-relative URI.
                this.Thumbnail = new System.Windows.Media.Imaging.BitmapImage();
                this.Thumbnail.BeginInit();
                this.Thumbnail.UriSource = new System.Uri("/SelriVo.Runtime;component/Images/Building.png", System.UriKind.Relative);
                this.Thumbnail.EndInit();
            }
        }
        
        public Plant() {
            this.Synoptics = new System.Collections.Generic.List<Synoptic>();
        }
        
        /// <summary>
        /// 
        ///                 Merged name: "plantname" + "(" + "application name" + ")"
        ///             
        /// </summary>
        internal string GetName() {
            // Joins plant name and application name, for example "Mill" and "MillApp" give
            // "Mill(MillApp)". With no descriptor both parts are empty, so the result is "()".
            return (this.Name + ("(" + (this.ApplicationName + ")")));
        }
    }
}
