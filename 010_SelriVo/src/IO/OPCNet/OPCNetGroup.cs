/*
 * Manages a named set of OPC items for an OPCNetServer. AddItems resolves each ItemID with
 * Server.FindItem and assigns it a server handle, and later calls look items up by that handle
 * with a linear scan of Items. The group tracks active state and sample timing, and forwards read
 * and write requests to the server. The internal Perform methods package results into event args
 * and raise the events through BeginInvoke. Access to the item list mostly happens under
 * Server.groupslocker, a lock shared with the server.
 */
using System;
using System.Collections.Generic;
using SelriVo.IO.OPCNet.Namespace;

namespace SelriVo.IO.OPCNet
{
    public class OPCNetGroup
    {
        #region PublicDelegates
        public delegate void DataChangedDelegate(object sender, DataChangedEventArgs e);
        public delegate void ReadCompletedDelegate(object sender, ReadCompletedEventArgs e);
        public delegate void WriteCompletedDelegate(object sender, WriteCompletedEventArgs e);
        #endregion
        #region PublicEventArgs
        /// <summary>
        /// Carries one data-change notification: ClientHandles, DataValues, Qualities and
        /// Timestamps are parallel arrays with one entry per changed item, in the order
        /// PerformDataChanged received them.
        /// </summary>
        public class DataChangedEventArgs : EventArgs
        {
            public DataChangedEventArgs()
            {

            }


            public int GroupHandleClient { get; internal set; }
            public Quality MasterQuality { get; internal set; }
            public int[] ClientHandles { get; internal set; }

            public object[] DataValues { get; internal set; }
            public Quality[] Qualities { get; internal set; }
            public DateTime[] Timestamps { get; internal set; }

        }

        /// <summary>
        /// ServerHandles, ItemIDs and Results are parallel per item; MasterError is Success only
        /// when every entry in Results is Success, otherwise Failed.
        /// </summary>
        public class WriteCompletedEventArgs : EventArgs
        {
            public WriteCompletedEventArgs()
            {
            }

            public int TransactionID { get; internal set; }
            public int GroupHandleClient { get; internal set; }
            public int[] ServerHandles { get; internal set; }

            public string[] ItemIDs { get; internal set; }

            public OPCNetWriteResult MasterError { get; internal set; }
            public OPCNetWriteResult[] Results { get; internal set; }
        }

        /// <summary>
        /// Values, Qualities, Timestamps, ServerHandles, ItemIDs and Results are parallel per
        /// requested item; MasterError follows the same all-Success rule as for writes.
        /// </summary>
        public class ReadCompletedEventArgs : EventArgs
        {
            public ReadCompletedEventArgs()
            {
            }

            public object[] Values { get; internal set; }
            public Quality[] Qualities { get; internal set; }
            public DateTime[] Timestamps { get; internal set; }

            public int TransactionID { get; internal set; }
            public int GroupHandleClient { get; internal set; }
            public int[] ServerHandles { get; internal set; }

            public string[] ItemIDs { get; internal set; }

            public OPCNetReadResult MasterError { get; internal set; }
            public OPCNetReadResult[] Results { get; internal set; }
        }
        #endregion

        #region PublicEvents
        public event DataChangedDelegate DataChanged;
        public event WriteCompletedDelegate WriteCompleted;
        public event ReadCompletedDelegate ReadCompleted;
        #endregion

        #region FieldsAndProperties
        /// <summary>
        /// Backing field for Active; the constructor sets it to true, so new groups, and the items
        /// AddItems attaches to them, start active.
        /// </summary>
        private bool m_active;
        /// <summary>
        /// Compared against the current time in IsTimeToSample to throttle sampling to UpdateRate.
        /// </summary>
        internal DateTime LastSampleTimestamp { get; set; }
        public string Name { get; set; }
        public int UpdateRate { get; set; }
        public bool Active
        {
            get { return m_active; }
            set
            {
                // Only a real change does any work, so assigning the current value touches neither
                // the items nor the server cache.
                if (m_active != value)
                {
                    m_active = value;

                    // Each item's active flag is set while holding the shared Server.groupslocker.
                    // UpdateCache then receives every item after the lock is released.
                    lock (Server.groupslocker)
                    {
                        //Change the state for all items
                        foreach (OPCNetItem i in Items)
                            i.ActiveNotLocked = value;
                    }
                    Server.UpdateCache(Items.ToArray());
                }
            }
        }
        public int ClientHandle { get; internal set; }
        public int ServerHandle { get; internal set; }
        public OPCNetServer Server { get; internal set; }
        internal List<OPCNetItem> Items { get; private set; }
        internal bool RefreshMode { get; set; }
        #endregion

        internal OPCNetGroup()
        {
            Items = new List<OPCNetItem>();


            m_active = true;
        }

        /// <summary>
        /// Calls RemoveNotLocked on each item and then empties the list; it takes no lock itself.
        /// </summary>
        internal void RemoveAllItems()
        {
            foreach (OPCNetItem i in Items)
                i.RemoveNotLocked();

            Items.Clear();
        }

        public override string ToString()
        {
            // For example, a group named Pumps with 3 items, server handle 7 and client handle 2
            // prints "Pumps(3) sh:7 ch:2".
            return Name + "(" + Items.Count.ToString() + ") sh:" + ServerHandle.ToString() + " ch:" + ClientHandle.ToString();
        }

        internal bool IsTimeToSample(DateTime nowtimestamp)
        {
            // With UpdateRate 500 and a last sample at 10:00:00.000, a call at 10:00:00.600 gives
            // 600 ms >= 500 ms, which is true. An UpdateRate of 0 is true whenever now is not
            // earlier than the last sample.
            return nowtimestamp.Subtract(LastSampleTimestamp) >= TimeSpan.FromMilliseconds(UpdateRate);
        }

        internal void PerformDataChanged(List<OPCNetItem> m_changeditems)
        {
            // With no subscribers the args are never built, so a change costs nothing beyond this
            // check.
            if (DataChanged == null)
                return;

            //Perform data changed event
            DataChangedEventArgs e = new DataChangedEventArgs();
            e.ClientHandles = new int[m_changeditems.Count];
            e.DataValues = new object[m_changeditems.Count];
            e.Qualities = new Quality[m_changeditems.Count];
            e.Timestamps = new DateTime[m_changeditems.Count];
            e.GroupHandleClient = ClientHandle;
            for (int q = 0; q < m_changeditems.Count; q++)
            {
                OPCNetItem item = m_changeditems[q];
                e.ClientHandles[q] = item.ClientHandle;
                // Reports RequestedDataValue, the value in the type the client asked for, together
                // with the item's own quality and timestamp.
                e.DataValues[q] = item.RequestedDataValue;
                e.Qualities[q] = item.Quality;
                e.Timestamps[q] = item.Timestamp;
            }

            // BeginInvoke queues the handlers and returns at once, so the caller does not wait for
            // subscriber code.
            DataChanged.BeginInvoke(this, e, null, null);
        }

        internal void PerformWriteCompleted(int transactionID, int[] serverhandles, OPCNetWriteResult[] results)
        {
            if (WriteCompleted == null)
                return;

            WriteCompletedEventArgs e = new WriteCompletedEventArgs();
            e.GroupHandleClient = ClientHandle;
            e.TransactionID = transactionID;
            e.ServerHandles = serverhandles;
            // ItemIDs is sized from results but filled by walking serverhandles, so both arrays
            // must have the same length.
            e.ItemIDs = new string[results.Length];

            e.Results = results;
            e.MasterError = OPCNetWriteResult.Success;
            // For example, results [Success, BadRights] give MasterError Failed. An empty results
            // array leaves it at Success.
            foreach (OPCNetWriteResult r in results)
            {
                if (r != OPCNetWriteResult.Success)
                {
                    e.MasterError = OPCNetWriteResult.Failed;
                    break;
                }
            }

            // Each handle is matched against every item in Items. A handle with no matching item
            // leaves its ItemIDs entry null.
            lock (this)
            {
                for (int q = 0; q < e.ServerHandles.Length; q++)
                {
                    foreach (OPCNetItem i in Items)
                    {
                        if (i.ServerHandle == serverhandles[q])
                            e.ItemIDs[q] = i.ItemID;
                    }
                }
            }

            WriteCompleted.BeginInvoke(this, e, null, null);
        }

        internal void PerformReadCompleted(OPCNetReadAsyncAction action)
        {
            if (ReadCompleted == null)
                return;

            ReadCompletedEventArgs e = new ReadCompletedEventArgs();
            e.GroupHandleClient = ClientHandle;
            e.TransactionID = action.TransactionID;
            e.ServerHandles = action.ServerHandles;
            // Values and ItemIDs are sized from action.Results but indexed up to
            // ServerHandles.Length, so the action's arrays must be parallel and equally long.
            e.ItemIDs = new string[action.Results.Length];
            e.Values = new object[action.Results.Length];
            e.Qualities = action.Qualities;
            e.Timestamps = action.Timestamps;

            for (int i = 0; i < e.ServerHandles.Length; i++)
            {
                // Converts each raw value from its element's canonical type to the type the caller
                // requested in ReadAsync, before handing it to subscribers.
                e.Values[i] = OPCNetItem.ConvertValueTo(action.Values[i], action.Elements[i], action.Elements[i].CanonicalDataType, action.RequestedDataTypes[i]);
                e.ItemIDs[i] = action.Elements[i].ItemID;
            }

            e.Results = action.Results;
            e.MasterError = OPCNetReadResult.Success;
            foreach (OPCNetReadResult r in action.Results)
            {
                if (r != OPCNetReadResult.Success)
                {
                    e.MasterError = OPCNetReadResult.Failed;
                    break;
                }
            }

            ReadCompleted.BeginInvoke(this, e, null, null);
        }

        /// <summary>
        /// Returns the server handles in the current order of Items; an empty group yields an empty
        /// array.
        /// </summary>
        public int[] GetItemsServerHandles()
        {
            int[] h = new int[Items.Count];
            int c = 0;
            foreach (OPCNetItem i in Items)
            {
                h[c] = Items[c].ServerHandle;
                c++;
            }
            return h;
        }

        public void AddItems(OPCNetItem[] items)
        {
            lock (Server.groupslocker)
            {
                // The empty check runs inside the lock, so an empty call returns without calling
                // UpdateCache.
                if (items.Length == 0)
                    return;//No items specified
                for (int q = 0; q < items.Length; q++)
                {
                    OPCNetItem item = items[q];
                    item.Server = Server;
                    item.Group = this;
                    item.ActiveNotLocked = Active;
                    // The handle is taken before the namespace lookup, so items that are later
                    // rejected still consume one.
                    item.ServerHandle = Server.GetNextServerHandle();

                    //Find namespaceelement for item id
                    OPCNetElement element = Server.FindItem(item.ItemID);

                    // Only elements that are found and whose protocol is neither OPC_SERVER nor
                    // BACNET are accepted. An element that is found but has one of those protocols
                    // leaves the item out of Items and leaves its Created value unchanged.
                    if (element != null && element.Protocol != Drivers.Protocols.Protocols.OPC_SERVER && element.Protocol != Drivers.Protocols.Protocols.BACNET)
                    {
                        item.NamespaceElement = element;

                        //Use default update values
                        if (item.RequestedDataType == OPCNetTypeCode.EMPTY)
                            item.RequestedDataType = element.CanonicalDataType;
                       
                        if (item.CurrentUpdateRate == 0)
                            item.CurrentUpdateRate = element.UpdateRate;

                        item.Created = OPCNetCreateResults.Success;

                        // Mind the endianness order
                        item.ReverseBytes = (element.ProtocolFlags & 1) == 1;                      
                        item.ReverseWords = (element.ProtocolFlags & 2) == 2;

                        Items.Add(item);
                    }
                    else if (element == null)
                    {
                        item.Created = OPCNetCreateResults.UnknownItemID;
                    }
                }

                // The whole input array goes to UpdateCache, including items that were not added
                // to this group.
                Server.UpdateCache(items);
            }
        }

        /// <summary>
        /// Acts on the first item with a matching handle; an unknown handle does nothing. The Items
        /// list is not edited here directly.
        /// </summary>
        public void RemoveItem(int serverhandle)
        {
            lock (Server.groupslocker)
            {
                OPCNetItem found = null;
                foreach (OPCNetItem i in Items)
                {
                    if (i.ServerHandle == serverhandle)
                    {
                        found = i;
                        break;
                    }
                }

                if (found != null)
                    found.RemoveNotLocked();
            }
        }

        /// <summary>
        /// Refresh the data changed values.
        /// </summary>
        public void Refresh()
        {
            lock (Server.groupslocker)
            {
                // Stores each item's Cache value again and then sets RefreshMode, all under the
                // shared lock.
                foreach (OPCNetItem i in Items)
                {
                    i.StoreData(i.Cache);
                }

                RefreshMode = true;
            }
        }


        /// <summary>
        /// Results stay null when serverHandles is empty. Otherwise each entry starts as
        /// UnknownItemID and becomes Failed once its item is found, and the server call then
        /// receives the results array by ref.
        /// </summary>
        public void ReadAsync(int[] serverHandles, int transactionID, OPCNetTypeCode[] requesteddatatypes, out OPCNetReadResult[] results, bool priority = true)
        {
            results = null;
            if (serverHandles.Length == 0)
                return; //No items specified

            SelriVo.IO.OPCNet.Namespace.OPCNetElement[] elements =
                new SelriVo.IO.OPCNet.Namespace.OPCNetElement[serverHandles.Length];
            results = new OPCNetReadResult[serverHandles.Length];
            int[] serverhandles = new int[serverHandles.Length];

            //Add each item refered to by serverhandle and check the result for each item
            lock (Server.groupslocker)
            {
                for (int q = 0; q < serverHandles.Length; q++)
                {
                    results[q] = OPCNetReadResult.UnknownItemID;
                    foreach (OPCNetItem i in Items)
                    {
                        // These slots are reset on every non-matching item and kept only when the
                        // break fires, so a handle with no match ends with a null element.
                        elements[q] = null;
                        serverhandles[q] = -1;
                        if (i.ServerHandle == serverHandles[q])
                        {
                            serverhandles[q] = serverHandles[q];
                            // A clone of the element is passed on, so the server call does not
                            // work on the item's shared NamespaceElement instance.
                            elements[q] = (OPCNetElement)i.NamespaceElement.Clone();
                            results[q] = OPCNetReadResult.Failed;
                            break;
                        }
                    }
                }
            }

            //Issue async call on server
            Server.ReadAsync(this, elements, transactionID, serverHandles, requesteddatatypes, ref results, priority);
        }

        /// <summary>
        /// Uses the same lookup as ReadAsync, but read-only items are marked BadRights before the
        /// server sees them. The element array and results go to Server.WriteAsync together with
        /// the caller's handles and values.
        /// </summary>
        public void WriteAsync(int[] serverHandles, object[] values, int transactionID, out OPCNetWriteResult[] results)
        {
            results = null;
            if (values.Length == 0 || serverHandles.Length == 0)
                return; //No items specified.

            SelriVo.IO.OPCNet.Namespace.OPCNetElement[] elements =
                new SelriVo.IO.OPCNet.Namespace.OPCNetElement[serverHandles.Length];
            results = new OPCNetWriteResult[serverHandles.Length];
            int[] serverhandles = new int[serverHandles.Length];

            //Add each item refered to by serverhandle
            //and check the result for each item
            lock (Server.groupslocker)
            {
                for (int q = 0; q < serverHandles.Length; q++)
                {
                    results[q] = OPCNetWriteResult.UnknownItemID;
                    foreach (OPCNetItem i in Items)
                    {
                        elements[q] = null;
                        serverhandles[q] = -1;
                        if (i.ServerHandle == serverHandles[q])
                        {
                            serverhandles[q] = serverHandles[q];
                            elements[q] = (OPCNetElement)i.NamespaceElement.Clone();
                            if (i.ReadOnly)
                                results[q] = OPCNetWriteResult.BadRights;
                            else
                                results[q] = OPCNetWriteResult.Failed;
                            break;
                        }
                    }
                }
            }
            

            //Issue async call on server
            Server.WriteAsync(this, elements, transactionID, serverHandles, values, ref results);
        }

        /// <summary>
        /// Runs the writes one at a time on the calling thread. values must be at least as long as
        /// serverHandles, because entry q of each is used together.
        /// </summary>
        public void WriteSync(int[] serverHandles, object[] values, out OPCNetWriteResult[] results)
        {
            results = null;
            if (values.Length == 0 || serverHandles.Length == 0)
                return; //No items specified.

            SelriVo.IO.OPCNet.Namespace.OPCNetElement[] elements =
                new SelriVo.IO.OPCNet.Namespace.OPCNetElement[serverHandles.Length];
            results = new OPCNetWriteResult[serverHandles.Length];
            lock (Server.groupslocker)
            {
                for (int q = 0; q < serverHandles.Length; q++)
                {
                    // Each slot starts as null with UnknownItemID, and only a matching item
                    // replaces them.
                    elements[q] = null;
                    results[q] = OPCNetWriteResult.UnknownItemID;
                    foreach (OPCNetItem i in Items)
                    {
                        if (i.ServerHandle == serverHandles[q])
                        {
                            elements[q] = (OPCNetElement)i.NamespaceElement.Clone();

                            // A read-only item is marked BadRights and is then skipped by the
                            // write loop below.
                            if (i.ReadOnly)
                                results[q] = OPCNetWriteResult.BadRights;
                            else
                                results[q] = OPCNetWriteResult.Failed;
                            break;
                        }
                    }
                }
            }


            // Only entries with an element and a Failed result, meaning found and writable, are
            // written, each under its own synchronous Server.WriteSync call. That call receives
            // its result slot by ref and is made outside the lock.
            for (int q = 0; q < elements.Length; q++)
            {
                if (elements[q] != null && results[q] == OPCNetWriteResult.Failed)
                    Server.WriteSync(elements[q], values[q], ref results[q]);
            }

        }
    }
}
