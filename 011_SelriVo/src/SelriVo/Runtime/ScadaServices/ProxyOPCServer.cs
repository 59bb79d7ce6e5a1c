/*
 * Manages a serial or modem link to field devices and a background polling thread that keeps the
 * proxy items of every registered group up to date. Connect opens the channel, either dialling
 * through a modem or opening a direct port with retries, and starts Polling only on success.
 * Disconnect asks the thread to stop through m_endthread and joins it. Each polling cycle collects
 * due items under m_locker, merges them into contiguous memory areas per driver and device, and
 * reads those areas without the lock. It then copies the bytes back into the items under the lock
 * and lets due groups raise notifications, which are forwarded to the client.
 */
namespace SelriVo.Runtime.ScadaServices
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Linq;
	using System.Threading;

	using SelriVo.Serialization;

	public class ProxyOPCServer
    {
        public enum ConnectionResults : int { CONNECTED = 0, MISSING_CHANNEL, DISCONNECTED };
		
        public const int SPECIAL_ADDRESS_CLOCK = 0x108000E0;
        public const int SPECIAL_ADDRESS_CONTROLCLOCK = 0x108000ED;
        
        /// <summary>
        /// A contiguous byte range read from one device in one request. EndAddress is inclusive and
        /// its setter recomputes Len from the current Address: Address 100 with Len 4 gives
        /// EndAddress 103, and setting EndAddress to 107 gives Len 8. Because of this, Address must
        /// be changed before EndAddress.
        /// </summary>
        class MemoryArea
        {
            public byte DDCCode;
            public int Address;
            public int Len;
            public int EndAddress
            {
                get { return Address + Len - 1; }
                set { Len = value - Address + 1; }
            }
            public Drivers Driver;
            public byte[] Buffer;
            public Quality Quality;
        }
        /// <summary>
        /// Largest distance between an area's end and the next item's start, or between an item's
        /// end and an area's start, that still merges them. For example, end 103 and start 107
        /// merge, and the three bytes in between are read too.
        /// </summary>
        const int MAX_DISTANCE = 4;

        private Thread m_UpdateThread;
		/// <summary>
		/// Static, so the item definitions loaded by LoadConfiguration are shared by all instances
		/// of this class.
		/// </summary>
		internal static Dictionary<string, OPCItemElement> m_opcItemElements;
        private ScadaServicesClient m_client;
        internal Channel m_serialchannel;
        private List<ProxyOPCGroup> Groups;
        /// <summary>
        /// Next group and item server handles; both start at 1 and only grow, so handles are never
        /// reused within an instance.
        /// </summary>
        private int m_grouphandles;
        private int m_itemshandles;
        private bool m_endthread;
        public bool AlarmPolling;

        /// <summary>
        /// Guards Groups, the group and item flags, m_endthread and the handle counters.
        /// ProxyOPCGroup.WriteItems also holds it while writing.
        /// </summary>
        internal object m_locker;

        private void m_serialchannel_Message(object sender, ChannelEventArgs e)
        {
        }
		
		public ProxyOPCServer(ScadaServicesClient client)
		{
            Groups = new List<ProxyOPCGroup>();
            m_locker = new object();
            m_grouphandles = 1;
            m_itemshandles = 1;
            m_client = client;
        }
		
		public ConnectionResults Connect(SerialConfiguration configuration, string telephonenumber)
		{
			ConnectionResults result;
			
		    try
		    {
		        m_serialchannel = new Channel();
		        
		        if (m_serialchannel.IsModem(configuration.ComPort, configuration.ATCommands))
		        {
                    UIEngine.ThreadDispatcher.BeginInvoke(new System.Action(RuntimeHelper.UIEngine.PerformModemMode), null);

		            m_serialchannel.ConfigureRemote(configuration.ComPort, configuration.BaudRate, configuration.Databits,
		                                            configuration.StopBit, configuration.ParityBit, "");
		            
		            // Timeouts scale with ModemTimeout; for example, ModemTimeout 4 gives 1000,
		            // 60, 1000, 60 and 1000.
		            m_serialchannel.SetTimeouts(250 * configuration.ModemTimeout, 15 * configuration.ModemTimeout,
		                                        250 * configuration.ModemTimeout, 15 * configuration.ModemTimeout,
		                                        250 * configuration.ModemTimeout);

                    UIEngine.ThreadDispatcher.BeginInvoke(new Action<string>(RuntimeHelper.UIEngine.PerformPumpMessageToUI), String.Format(Strings.MESSAGE_MODEMDIALING, telephonenumber));
		            
		            m_serialchannel.Call(telephonenumber);
		            ChannelStatus connected = m_serialchannel.GetConnected();
		            
					UIEngine.ThreadDispatcher.BeginInvoke(new Action<string>(RuntimeHelper.UIEngine.PerformPumpMessageToUI), String.Format(Strings.MESSAGE_MODEMCALLING, (telephonenumber)) + new String(' ', 5));

		            // Cleared before the wait loop so that only a break requested during this call
		            // aborts it.
		            RuntimeHelper.UIEngine.BreakConnection = false;

                    int i = 1;
		            
                    // Checks the call state every 500 ms while it is still connecting. The
                    // progress line shows 1, 2, 3, 4, then 0 dots and repeats, padded with spaces
                    // to five characters.
                    while (connected == ChannelStatus.CHANNEL_CONNECTING)
		            {
		                Thread.Sleep(500);

                        UIEngine.ThreadDispatcher.BeginInvoke(new Action<string>(RuntimeHelper.UIEngine.PerformPumpMessageToUI), String.Format(Strings.MESSAGE_MODEMCALLING, (telephonenumber)) + new String('.', i) + new String(' ', 5 - i));
		                
                        connected = m_serialchannel.GetConnected();

                        i++;
		                // A user break wins even if the call has just connected: the channel is
		                // closed and DISCONNECTED is returned without starting polling.
		                if (RuntimeHelper.UIEngine.BreakConnection)
                        {
                        	UIEngine.ThreadDispatcher.BeginInvoke(new Action<string>(RuntimeHelper.UIEngine.PerformPumpMessageToUI), Strings.MESSAGE_MODEMUSERDISCONNECTED);
                            connected = ChannelStatus.CHANNEL_DISCONNECTED;
                            Thread.Sleep(1000);
		                    m_serialchannel.Close();
						    
		                    return ConnectionResults.DISCONNECTED;
                        }
		                if (i == 5)
		                {
		                    i = 0;
		                }
							
		            }

		            if (connected == ChannelStatus.CHANNEL_CONNECTED)
		            {
		                UIEngine.ThreadDispatcher.BeginInvoke(new Action<string>(RuntimeHelper.UIEngine.PerformPumpMessageToUI), String.Format(Strings.MESSAGE_MODEMCONNECTED, telephonenumber));
		                
		                // Polling starts only once the link is up. m_endthread is cleared before
		                // Start so the new thread does not stop at once.
		                m_UpdateThread = new Thread(Polling);
		                m_endthread = false;
		                m_UpdateThread.Start();
		                
						result = ConnectionResults.CONNECTED;
		            }
		            else
		            {
		                UIEngine.ThreadDispatcher.BeginInvoke(new Action<string>(RuntimeHelper.UIEngine.PerformPumpMessageToUI), Strings.MESSAGE_MODEMDISCONNECTED);
		                
						m_serialchannel.Close();
		                
		                result = ConnectionResults.DISCONNECTED;
		            }
		        }
		        else
		        {
		            m_serialchannel.Configure(configuration.ComPort, configuration.BaudRate, configuration.Databits, configuration.StopBit, configuration.ParityBit, configuration.Echo);

		            bool connected = false;
		            bool opened = false;
		            int i = 0;
		            // Tries Open up to four times, sleeping 2 s after each failure. The fourth
		            // failure sets connected only to leave the loop, so opened stays false.
		            while (!connected)
		            {
		                i++;
		                try
		                {
		                    m_serialchannel.Open();
		                    connected = true;
		                    opened = true;
		                }
		                catch
		                {
		                    if (i > 3)
		                    {
		                        connected = true;
		                    }
		                    Thread.Sleep(2000);
		                }
		            }

		            if (opened)
		            {
		                m_serialchannel.SetTimeouts(
                            (int)configuration.ReadIntervalTimeout, 
                            (int)configuration.ReadTotalTimeoutConstant, 
                            (int)configuration.ReadTotalTimeoutMultiplier, 
                            (int)configuration.WriteTotalTimeoutConstant, 
                            (int)configuration.WriteTotalTimeoutMultiplier);

		                m_UpdateThread = new Thread(Polling);
		                m_endthread = false;
		                m_UpdateThread.Start();
		                
						result = ConnectionResults.CONNECTED;
		            }
		            else
		            {
		                if(m_serialchannel != null)
		                    m_serialchannel.Close();
		                
						result = ConnectionResults.MISSING_CHANNEL;
		            }
		        }
            }
            catch
            {
                // Any exception during setup, on either path, closes the channel and reports
                // MISSING_CHANNEL.
                if(m_serialchannel != null)
                    m_serialchannel.Close();
                
				result = ConnectionResults.MISSING_CHANNEL;
            }
			
			return result;
		}
		
		public bool Disconnect()
		{
			bool result;
			
		    try
		    {
		        // Polling sees the flag at its next locked phase and then leaves its loop without
		        // raising more notifications.
		        lock (m_locker)
		        {
		            m_endthread = true;
		        }
		        // Join waits for the current cycle, including any serial reads in progress, before
		        // the channel is closed. Any exception, including the case where no polling thread
		        // was started, makes the method return false.
		        m_UpdateThread.Join();
		        m_serialchannel.Close();
		        result = true;
		    }
		    catch
		    {
		        result = false;
		    }
			
			return result;
		}
		
		/// <summary>
		/// Runs on m_UpdateThread until m_endthread is seen. Under the lock, each cycle selects due
		/// items and merges them into memory areas. Without the lock it reads each area from the
		/// device. Under the lock again it copies the bytes into items and collects due groups,
		/// whose notifications are raised after the lock is released, followed by a 100 ms pause.
		/// </summary>
		private void Polling()
        {
            // A device (by DDCCode) that failed in this many consecutive cycles is no longer read;
            // its areas get zero bytes and DeviceFailure quality.
            const int FaultTreshold = 3;
            // Every 50000 cycles the fault counts are cleared, which is the only way a skipped
            // device is read again. With the 100 ms pause per cycle, that takes at least about 83
            // minutes.
            const int FaultCountLimit = 50000;
            bool endpolling = false;
            List<ProxyOPCItem> readItems = new List<ProxyOPCItem>();
            List<MemoryArea> memoryAreas = new List<MemoryArea>();
            List<ProxyOPCGroup> modifiedgroups = new List<ProxyOPCGroup>();

            Dictionary<int, int> faultsDevices = new Dictionary<int, int>();

            int countFault = 0;
			
            while (!endpolling)
            {
                if (countFault >= FaultCountLimit)
                {
                    countFault = 0;
                    faultsDevices.Clear();
                }
                countFault++;

                lock (m_locker)
                {
                    // continue goes straight to the loop test, which ends the thread.
                    if (m_endthread)
                    {
                        endpolling = true;
                        continue;
                    }

                    readItems.Clear();
                    foreach (ProxyOPCGroup group in Groups)
                    {
                        if (group.Active)
                        {
                            foreach (ProxyOPCItem item in group.Items)
                            {
                                if (item.Active)
                                {
                                    // An item read in one cycle enters the next with Updating
                                    // still set, so unless RefreshDevice is set it is skipped
                                    // there and its flag is cleared. RefreshDevice makes every
                                    // active item of the group be read in every cycle.
                                    if ((!item.Updating && item.IsTimeToUpdate()) || group.RefreshDevice)
                                    {
                                        readItems.Add(item);
                                        item.Updating = true;
                                    }
                                    else
                                        item.Updating = false;
                                }
                            }
                        }
                    }
                    memoryAreas.Clear();

                    // Each item is merged into the first area with the same driver and device that
                    // it fits, extends or nearly touches. Areas are not merged with each other
                    // afterwards, and an item matching none of them gets its own area.
                    foreach (ProxyOPCItem readItem in readItems)
                    {
                        bool processed = false;
                        foreach (MemoryArea mem in memoryAreas)
                        {
                            if (mem.Driver == readItem.Driver && mem.DDCCode == readItem.DDCCode)
                            {
                                if (readItem.Address >= mem.Address && readItem.EndAddress <= mem.EndAddress)
                                {
                                    processed = true;
                                    break;
                                }
                                else if (readItem.Address >= mem.Address && readItem.EndAddress > mem.EndAddress && readItem.Address < mem.EndAddress)
                                {
                                    mem.EndAddress = readItem.EndAddress;
                                    processed = true;
                                    break;
                                }
                                else if (readItem.Address < mem.Address && readItem.EndAddress > mem.EndAddress)
                                {
                                    mem.Address = readItem.Address;
                                    mem.Len = readItem.Len;
                                    processed = true;
                                    break;
                                }
                                else if (readItem.Address > mem.EndAddress && readItem.Address - mem.EndAddress <= MAX_DISTANCE)
                                {
                                    mem.EndAddress = readItem.EndAddress;
                                    processed = true;
                                    break;
                                }
                                else if (readItem.EndAddress < mem.Address && mem.Address - readItem.EndAddress <= MAX_DISTANCE)
                                {
                                    int temp = mem.EndAddress;
                                    mem.Address = readItem.Address;
                                    mem.EndAddress = temp;
                                    processed = true;
                                    break;
                                }
                            }
                        }
                        if (!processed)
                        {
                            MemoryArea mem = new MemoryArea();
                            mem.DDCCode = readItem.DDCCode;
                            mem.Address = readItem.Address;
                            mem.Len = readItem.Len;
                            mem.Driver = readItem.Driver;
                            mem.Quality = Quality.Uncertain | Quality.WaitingForInitialData;

                            memoryAreas.Add(mem);
                        }
                    }
                }

                List<int> devicesfaults = new List<int>();

                List<int> devicesok = new List<int>();

                // Reads run without m_locker so other threads can change groups meanwhile;
                // readItems and memoryAreas are touched only by this thread.
                foreach (MemoryArea area in memoryAreas)
                {
                    // Devices at the threshold are not contacted, so their counts neither grow nor
                    // reset in this cycle.
                    if (faultsDevices.ContainsKey(area.DDCCode) && faultsDevices[area.DDCCode] >= FaultTreshold)
                    {
                        area.Buffer = new byte[area.Len];
                        area.Quality = Quality.DeviceFailure;
                    }
                    else
                    {
                        try
                        {
                            // Areas carrying the 0x10000000 bit are read with only the low 24 bits
                            // of their address. Address itself keeps the bit, so offsets in the
                            // copy step still line up.
                            if ((area.Address & 0x10000000) == 0x10000000)
                            {
                                byte[] getbuffer;
                                m_serialchannel.ReadMemory(area.Driver, (short) area.DDCCode, area.Address & 0x00FFFFFF,
                                                           area.Len, out getbuffer);

                                area.Buffer = getbuffer;

                                area.Quality = Quality.Good;
                            }
                            else
                            {
                                byte[] getbuffer;
                                m_serialchannel.ReadMemory(area.Driver, (short) area.DDCCode, area.Address, area.Len,
                                                           out getbuffer);

                                area.Buffer = getbuffer;

                                area.Quality = Quality.Good;
                            }

                            if (!devicesok.Contains(area.DDCCode))
                            {
                                devicesok.Add(area.DDCCode);
                            }
                        }
                        catch (IOException e)
                        {
                            if (!devicesfaults.Contains(area.DDCCode))
                            {
                                devicesfaults.Add(area.DDCCode);
                            }
                            area.Buffer = new byte[area.Len];
                            if (e.ErrorCode == DriverErrors.DRIVER_E_NORESPONSE)
                                area.Quality = Quality.DeviceFailure;
                            else
                                area.Quality = Quality.Bad;
                        }
                    }
                    Thread.Sleep(5);
                }

                // Counts are kept per DDCCode only, so devices with the same code on different
                // drivers share one count.
                foreach (int device in devicesfaults)
                {
                    if (!faultsDevices.ContainsKey(device))
                    {
                        faultsDevices.Add(device, 1);
                    }
                    else
                    {
                        faultsDevices[device]++;
                    }
                }

                // Runs after the failure counts are updated, so a device with one good and one
                // failed area in the same cycle has its count removed.
                foreach (int device in devicesok)
                {
                    if (faultsDevices.ContainsKey(device))
                    {
                        faultsDevices.Remove(device);
                    }
                }

                lock (m_locker)
                {
                    if (m_endthread)
                    {
                        endpolling = true;
                        continue;
                    }
                    foreach (ProxyOPCItem readItem in readItems)
                    {
                        // Updating is set for every item in readItems, so each one is filled here.
                        // When an item lies in more than one area, the last matching area wins.
                        if (readItem.Updating)
                        {
                            foreach (MemoryArea mem in memoryAreas)
                            {
                                if (readItem.Address >= mem.Address && readItem.EndAddress <= mem.EndAddress &&
                                    readItem.DDCCode == mem.DDCCode && readItem.Driver == mem.Driver)
                                {
                                    byte[] buf = new byte[readItem.Len];

                                    readItem.Quality = mem.Quality;

                                    // The offset is the item's distance from the area start; for
                                    // example, item 106 in area 100..107 is copied from index 6.
                                    Array.Copy(mem.Buffer, readItem.Address - mem.Address, buf, 0, readItem.Len);
                                    readItem.Buffer = buf;
                                    readItem.Timestamp = DateTime.Now;
                                    readItem.m_lastUpdate = DateTime.Now;
                                }
                            }
                        }
                    }

                    modifiedgroups.Clear();
                    // Groups are judged due after the new data is in place. PerformDataChanged
                    // then runs outside the lock, so the client's handler does not hold it.
                    foreach (ProxyOPCGroup group in Groups)
                    {
                        if (group.IsTimeToUpdate())
                            modifiedgroups.Add(group);
                    }

                    endpolling = m_endthread;
                }

                foreach (ProxyOPCGroup group in modifiedgroups)
                    group.PerformDataChanged();

                Thread.Sleep(100);
            }

        }


        internal bool LoadConfiguration(out string PlantName, out string PlantDescription, out string telephonenumber)
        {
            PlantName = "";
            PlantDescription = "";
            telephonenumber = "";

            try
            {
                OPCConfiguration configuration = OPCConfiguration.Load(UIEngine.ApplicationPath() + "\\opc.xml");

                PlantName = configuration.PlantName;
                PlantDescription = configuration.PlantDescription;
                telephonenumber = configuration.TelephoneNumber;
                m_opcItemElements = new Dictionary<string, OPCItemElement>();

			    AlarmPolling = configuration.AlarmPolling;

                // Item definitions are keyed by ItemID. A duplicate ItemID makes Add throw, so the
                // method returns false with the out values already set from the file and the
                // dictionary only partly filled.
                foreach (OPCItemElement item in configuration.Items)
                {
                    m_opcItemElements.Add(item.ItemID, item);
                }

                return true;
            }
            catch
            {
                // Any failure while loading gives false, and the out values keep whatever was set
                // before the failure.
                return false;
            }
        }


        /// <summary>
        /// The item lists are read by the same index as itemsID and must be at least as long;
        /// itemsServerHandles and results come back in that order.
        /// </summary>
        public ProxyOPCGroup CreateGroup(int clientHandle, int updateRate, bool active,
                                         List<String> itemsID, List<int> itemsClientHandle,
                                         List<Type> itemsRequestDataType, List<int> itemsSamplingRate,
                                         out int groupserverHandle, out int[] itemsServerHandles,
                                         out bool[] results)
        {
            ProxyOPCGroup group = null;

            lock (m_locker)
            {
                group = new ProxyOPCGroup();
                group.Server = this;

                itemsServerHandles = new int[itemsID.Count];
                results = new bool[itemsID.Count];

                group.ServerHandle = m_grouphandles++;
                group.ClientHandle = clientHandle;
                group.Active = active;

                for (int i = 0; i < itemsID.Count; i++)
                {
                    ProxyOPCItem item = new ProxyOPCItem();
                    item.ItemID = itemsID[i];
                    item.ClientHandle = itemsClientHandle[i];
                    item.ServerHandle = m_itemshandles++;
                    item.RequestDataType = itemsRequestDataType[i];

                    itemsServerHandles[i] = item.ServerHandle;

                    // Items whose address cannot be bound stay inactive and are never polled, and
                    // the caller sees false for them.
                    results[i] = item.BindAddress();
                    item.Active = results[i];

                    // A sampling rate of 0 keeps the item's own default.
                    if (itemsSamplingRate[i] != 0)
                        item.SamplingRate = itemsSamplingRate[i];

                    group.Items.Add(item);
                }

                Groups.Add(group);
                groupserverHandle = group.ServerHandle;
                // Subscribed before the lock is released, so Polling cannot select the group
                // before its notifications reach the client.
                group.DataChanged += Group_DataChanged;
            }


            return group;
        }

        /// <summary>
        /// Forwards every group notification unchanged to the client.
        /// </summary>
        void Group_DataChanged(object sender, ProxyOPCGroup.DataChangedEventArgs e)
        {
            m_client.PerformDataChanged(e);
        }

        /// <summary>
        /// m_Removing stops a notification already scheduled in the current cycle from reaching the
        /// client after the group leaves Groups. An unknown handle changes nothing.
        /// </summary>
        public void RemoveGroup(int serverHandle)
        {
            lock (m_locker)
            {
                int index = -1;
                int idx = 0;
                foreach (ProxyOPCGroup group in Groups)
                {
                    if (group.ServerHandle == serverHandle)
                    {
                        group.m_Removing = true;
                        index = idx;
                        break;
                    }
                    idx++;
                }
                if (index >= 0)
                {
                    Groups.RemoveAt(index);
                }
            }
        }

        /// <summary>
        /// Does not take the lock itself; callers such as RefreshGroup hold it. It returns null
        /// when no group has the handle.
        /// </summary>
        internal ProxyOPCGroup GetGroupByServerHandle(int groupServerHandle)
        {
            foreach (ProxyOPCGroup group in Groups)
            {
                if (group.ServerHandle == groupServerHandle)
                {
                    return group;
                }
            }
            return null;
        }

        /// <summary>
        /// groupserverHandle must name an existing group; otherwise group is null and setting the
        /// flag throws. With device true, every active item is read fresh. With false, the group
        /// only reports its current values at once.
        /// </summary>
        internal void RefreshGroup(int groupserverHandle, bool device)
        {
            lock (m_locker)
            {
                ProxyOPCGroup group = GetGroupByServerHandle(groupserverHandle);
                if (device)
                {
                    group.RefreshDevice = true;
                }
                else
                {
                    group.RefreshCache = true;
                }
            }
        }

        internal bool TestPort(string comPort)
        {
            System.IO.Ports.SerialPort port = null;

            try
            {
                // Opens the port at 9600 baud, 8 data bits, no parity and one stop bit only to see
                // whether it can be opened. The finally block closes and disposes it in every
                // case.
                port = new System.IO.Ports.SerialPort(comPort, 9600, System.IO.Ports.Parity.None, 8, System.IO.Ports.StopBits.One);

                port.Open();
                port.Close();
                return true;
            }
            catch
            {
                return false;
            }
            finally
            {
                if (port != null && port.IsOpen)
                {
                    port.Close();
                }

                if (port != null)
                {
                    port.Dispose();
                }
            }
        }
	}
}
