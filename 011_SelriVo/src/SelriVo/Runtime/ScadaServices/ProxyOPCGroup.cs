/*
 * Holds one client group of proxy items and turns the values the server's polling thread has read
 * into DataChanged notifications. The server's Polling loop checks whether the group is due
 * through IsTimeToUpdate, then calls PerformDataChanged outside its lock. Client writes arrive
 * through WriteItems, which takes the server's lock and sends each value over the server's serial
 * channel. RefreshDevice and RefreshCache are set by the server and cleared here once a
 * notification is raised. m_Removing suppresses notifications once the server drops the group.
 */
using System;
using System.Collections.Generic;

using SelriVo.Serialization;

namespace SelriVo.Runtime.ScadaServices
{
	public class ProxyOPCGroup
    {
        /// <summary>
        /// Parallel arrays: index i of ClientHandles, DataValues, Qualities and Timestamps
        /// describes the same item, in the order the items appear in Items.
        /// </summary>
        public class DataChangedEventArgs : EventArgs
        {
            public int transactionID;
            public int groupHandleClient;
            public Quality masterQuality;
            public int Count;
            public int[] ClientHandles;
            public object[] DataValues;
            public Quality[] Qualities;
            public DateTime[] Timestamps;
        }
        
        public delegate void DataChangedDelegate(object sender, DataChangedEventArgs e);
        public event DataChangedDelegate DataChanged;

        public ProxyOPCServer Server;
        
        /// <summary>
        /// Set by the server's RefreshGroup. It makes Polling read every active item of the group
        /// regardless of timing, and makes the next notification carry every item. It is cleared
        /// only when a notification is actually raised.
        /// </summary>
        internal bool RefreshDevice;
        /// <summary>
        /// Makes IsTimeToUpdate true at once and forces every item into the next notification; it
        /// is cleared together with RefreshDevice.
        /// </summary>
        internal bool RefreshCache;

        public int ClientHandle;
        public int ServerHandle;
        public int SamplingRate;
        public bool Active;

        public List<ProxyOPCItem> Items;

        /// <summary>
        /// Time of the last raised notification; MinValue makes a new group due on its first check.
        /// </summary>
        internal DateTime m_lastUpdate;
        
        /// <summary>
        /// Set by the server's RemoveGroup so that a notification already scheduled for this group
        /// is not raised after removal.
        /// </summary>
        internal bool m_Removing;
        
        public ProxyOPCGroup()
        {
            m_lastUpdate = DateTime.MinValue;
            SamplingRate = 1000;
            m_Removing = false;
            Items = new List<ProxyOPCItem>();
        }

        public bool IsTimeToUpdate()
        {
            // The group is due when SamplingRate milliseconds have passed since the last
            // notification; with the default 1000, a group last notified 1200 ms ago is due.
            // m_lastUpdate moves only when something was reported, so a group with no changes
            // stays due and is checked on every polling cycle.
            return DateTime.Now.Subtract(m_lastUpdate).TotalMilliseconds >= SamplingRate || RefreshCache;
        }

        internal void PerformDataChanged()
        {
            if ((!m_Removing) && (DataChanged != null))
            {
                List<ProxyOPCItem> changed;
                DataChangedEventArgs args = new DataChangedEventArgs();

                changed = new List<ProxyOPCItem>();
                // An item is reported when its value changed or when either refresh flag is set;
                // with a flag set, every item is reported.
                foreach (ProxyOPCItem item in Items)
                {
                    if(item.IsChanged() || RefreshDevice || RefreshCache)
                        changed.Add(item);
                }

                // When no item qualifies, nothing is raised and neither the flags nor m_lastUpdate
                // change.
                if (changed.Count > 0)
                {
                    RefreshDevice = false;
                    RefreshCache = false;

                    args.ClientHandles = new int[changed.Count];
                    args.DataValues = new object[changed.Count];
                    args.Qualities = new Quality[changed.Count];
                    args.Timestamps = new DateTime[changed.Count];
                    // Starts Good and drops to Bad as soon as one reported item lacks either bit
                    // of 0xC0 in its quality. For example, an item quality of 0x40 gives 0x40 &
                    // 0xC0 = 0x40, so the whole notification is marked Bad.
                    args.masterQuality = Quality.Good;
                    args.groupHandleClient = this.ClientHandle;

                    int i = 0;
                    foreach (ProxyOPCItem item in changed)
                    {
                        args.ClientHandles[i] = item.ClientHandle;
                        args.DataValues[i] = item.Value;
                        args.Qualities[i] = item.Quality;
                        args.Timestamps[i] = item.Timestamp;

                        if (((int)item.Quality & 0xC0) != 0xC0)
                            args.masterQuality = Quality.Bad;

                        // Called only for reported items, after their value has been copied into
                        // args.
                        item.StoreOldValue();
                        i++;
                    }

                    DataChanged(this, args);

                    m_lastUpdate = DateTime.Now;
                }
            }
        }

        internal void WriteItems(List<int> itemserverhandles, List<object> values, WriteCompletedEventArgs args)
        {
            // Holding the server's lock keeps Items and the polling thread's list-building phases
            // from changing while the writes run, and it serializes concurrent write requests.
            // Server must already be set, as CreateGroup does.
            lock (Server.m_locker)
            {
                // One result is appended per matching item, in handle order. A handle that matches
                // no item adds no result, so args.results can be shorter than itemserverhandles.
                for (int i = 0; i < itemserverhandles.Count; i++)
                {
                    foreach (ProxyOPCItem item in Items)
                    {
                        if (item.ServerHandle == itemserverhandles[i])
                        {
                            try
                            {
                                byte[] buffer = item.GetBuffer(values[i]);

                                // A null buffer is reported as false without touching the device.
                                if (buffer != null)
                                {
                                    // Addresses carrying the 0x10000000 bit are sent with only
                                    // their low 24 bits.
                                    if (((item.Address & 0x10000000) == 0x10000000))
                                    {
                                        // The clock is written in three steps: 0x01 to 0x8000ED
                                        // (the low 24 bits of SPECIAL_ADDRESS_CONTROLCLOCK), then
                                        // the new value, then 0x00 to the same control address,
                                        // with 10 ms pauses in between.
                                        if (item.Address == ProxyOPCServer.SPECIAL_ADDRESS_CLOCK)
                                        {
                                            Server.m_serialchannel.WriteMemory(item.Driver, (short) item.DDCCode, 0x8000ED, new byte[]{0x01});

                                            System.Threading.Thread.Sleep(10);
                                            Server.m_serialchannel.WriteMemory(item.Driver, (short) item.DDCCode, item.Address & 0x00FFFFFF, buffer);
                                            System.Threading.Thread.Sleep(10);

                                            Server.m_serialchannel.WriteMemory(item.Driver, (short) item.DDCCode, 0x8000ED, new byte[]{0x00});
                                            System.Threading.Thread.Sleep(10);
                                        }
                                    }
                                    else if (item.NativeType == NativeItemType.Digital)
                                    {
                                        // Digital items set or clear a single bit, and any
                                        // non-zero first byte of the buffer sets it.
                                        Server.m_serialchannel.SRBitMemory(item.Driver, (short) item.DDCCode, item.Address, (byte) item.Bit,
                                                                           (buffer[0] != 0));
                                    }
                                    else
                                    {
                                        Server.m_serialchannel.WriteMemory(item.Driver, (short) item.DDCCode, item.Address, buffer);
                                    }

                                    args.results.Add(true);
                                }
                                else
                                {
                                    args.results.Add(false);
                                }

                                System.Threading.Thread.Sleep(10);
                            }
                            catch(IOException)
                            {
                                args.results.Add(false);
                            }
                        }
                    }
                }
            }
        }

        internal ProxyOPCItem GetItemByServerHandle(int serverhandle)
        {
            // Linear search that does not take the lock; it returns null when no item has the
            // handle.
            foreach (ProxyOPCItem item in Items)
            {
                if (item.ServerHandle == serverhandle)
                    return item;
            }
            return null;
        }
    }

}
