#if IOLIBRARY
using SelriVo.IO.Core;
#endif
using System;
using System.Collections.Generic;
using System.Linq;
using SelriVo.IO.Drivers.Protocols;

namespace SelriVo.IO.Drivers
{
    public abstract class Channel
    {
        #region Channels Definitions
        public enum ChannelFaults
        {
            NONE,
            CHANNEL_ALREADY_CONNECTED,
            CHANNEL_NOT_AVAILABLE,
            CHANNEL_MODEM_NOT_AVAILABLE,
            CHANNEL_MODEM_BAD_SETTINGS,
            CHANNEL_MODEM_NOCARRIER,
            CHANNEL_MODEM_BUSY,
            CHANNEL_DISCONNECTED_BYHOST,
            CHANNEL_ISALREADY_CONNECTING,
            CHANNEL_CANNOTDISCONNECT
        };

        public enum ChannelSpeeds
        {
            SUPERFAST=0,
            FAST=1,
            MEDIUM=2,
            SLOW=3,
            VERYSLOW=4,
            // Names of the no-wait speed used by other versions of the callers.
            ZEROWAIT=SUPERFAST,
            NONE=SUPERFAST
        }
        public static ChannelSpeeds ChannelSpeed;
        #endregion


        #region Properties
        public bool BlackListMode { get; set; }
        public int TimeoutResponses { get; set; }
        public int BlackListResponses { get; set; }
        public int BlackListTryAgain { get; set; }
        public int ReceiveTimeout { get; set; }
        public double SpeedRatio {get;set;}

        public string ProtocolsParameters { get; set; }

        private Queue<IOAction> m_actionsqueue;
        private Queue<IOAction> m_hipriorityactionsqueue;

        internal List<IOReadComunicationTask> m_comunicationTasks;
        protected List<IOChannel> m_parentiochannels;

        #endregion

        #region Variables (internal)
        internal Dictionary<int, BlackNode> Nodesblacklist = new Dictionary<int,BlackNode>(8);
        internal byte[] ReceivedBuffer = new byte[512];
        internal byte[] ReceivingBuffer = new byte[512];
        internal int ReceivedBytes = 0;
        internal bool AlreadyReceiving = false;
        #endregion

        #region Variables suspend
        private Boolean m_suspend=false;
        private DateTime m_suspendStartTime;
        private TimeSpan m_suspendTime;
        #endregion

        #region Properties


        public virtual ChannelFaults FaultError {get; protected set;}

        #endregion

        #region Variables

        internal IOAction PreviousTimeoutAction = null;
        public ChannelStatistics Statistics = new ChannelStatistics();
        private List<TimeoutDescriptor> m_timeoutnodes;
        #endregion
        #region Constructor

        public Channel()
        {
            Statistics = new ChannelStatistics();
            this.ProtocolsParameters = string.Empty;
            m_timeoutnodes = new List<TimeoutDescriptor>();
            m_parentiochannels = new List<IOChannel>();
            m_actionsqueue = new Queue<IOAction>(64);
            m_comunicationTasks = new List<IOReadComunicationTask>();
            m_hipriorityactionsqueue = new Queue<IOAction>(16);
            Nodesblacklist = new Dictionary<int, BlackNode>(8);
        }

        internal void AddTimeoutNode(IOAction action)
        {
            if (action.Addresses == null)
                return;
            if (action.Addresses.Length == 0)
                return;
            m_timeoutnodes.Add(
                new TimeoutDescriptor() 
                {
                    Timestamp = DateTime.Now, 
                    Address = action.Addresses[0], 
                    Len = action.Lens[0], 
                    Node = action.Node,
                    Protocol = action.Protocol.ToString()
                });
            if (m_timeoutnodes.Count > 5)
                m_timeoutnodes.RemoveAt(0);
        }

        internal void GetLastTimeoutsTable()
        {
            Statistics.AppendInfoLine(string.Format("Receive Timeout:{0:0.00} sec   Timeout recalls:{1}", ReceiveTimeout / 1000.0, TimeoutResponses));
            if (m_timeoutnodes.Count > 0)
            {
                Statistics.AppendInfoLine("==================================================");
                Statistics.AppendInfoLine("Log Timeout Messages (max 5)");
                for (int i = 0; i < m_timeoutnodes.Count; i++)
                {
                    TimeoutDescriptor td = m_timeoutnodes[m_timeoutnodes.Count - i - 1];
                    Statistics.AppendInfoLine(string.Format(
                        "{6:00}: 0x{0:X2}({0}) 0x{1:X6}({1}) {2} {3} {4} {5}",
                        td.Node,
                        td.Address,
                        td.Len,
                        td.Protocol,
                        td.Timestamp.ToLongTimeString(),
                        td.Timestamp.ToShortDateString(),
                        i + 1));
                }
                Statistics.AppendInfoLine("==================================================");
            }
        }
        internal void GetBlackListTable()
        {
            Statistics.AppendInfoLine(string.Format("BlackList: {0}  {1} calls  {2:0} sec", 
                BlackListMode ? "Enable" : "Disable", 
                BlackListResponses, 
                BlackListTryAgain / 1000.0));
            if (Nodesblacklist.Count > 0)
            {
                Statistics.AppendInfoLine("==================================================");
                Statistics.AppendInfoLine("Black List");
                int[] nodes = Nodesblacklist.Keys.ToArray<int>();
                for (int i = 0; i < nodes.Length; i++)
                    Statistics.AppendInfo("0x"+nodes[i].ToString("X2") + "("+nodes[i].ToString()+") ");
                Statistics.AppendInfoLine("");
                Statistics.AppendInfoLine("==================================================");
                Statistics.AppendInfoLine("");
            }
        }
        /// <summary>
        /// REturn a description suitable for showing as a label title/description in user interface.
        /// Suggested format: "SerialPort: COM_1 115200bps no parity 8 databit 1 Stopbits"
        /// </summary>
        /// <returns></returns>
        public virtual string GetChannelDescription()
        {
            return "";
        }
        
        internal void EnqueueHiPriorityAction(IOAction action)
        {
            m_hipriorityactionsqueue.Enqueue(action);
        }

        internal void EnqueueAction(IOAction action)
        {
            m_actionsqueue.Enqueue(action);
        }

        internal void EnqueueActionOnHead(IOAction actiontoinsert)
        {
            int count = m_actionsqueue.Count;
            m_actionsqueue.Enqueue(actiontoinsert);
            for (int i = 0; i < count; i++)
            {
                IOAction action = m_actionsqueue.Dequeue();
                m_actionsqueue.Enqueue(action);
            }
        }

        internal bool RemoveAction(int ID)
        {
            bool r = false;
            int count = m_actionsqueue.Count;
            for (int i = 0; i < count; i++)
            {
                IOAction action = m_actionsqueue.Dequeue();
                if(action.ID!=ID)
                    m_actionsqueue.Enqueue(action);
                else
                    r = true;
            }
            return r;
        }

        internal bool ChangeUpdateRate(int ID, int newupdaterate, DateTime syncrodatetime)
        {
            bool r = false;
            int count = m_actionsqueue.Count;
            for (int i = 0; i < count; i++)
            {
                IOAction action = m_actionsqueue.Dequeue();
                m_actionsqueue.Enqueue(action);
                action.LastSampleTimeStamp = syncrodatetime;
                if (action.ID == ID && action.Polling)
                {
                    action.UpdateRate = newupdaterate;
                    r = true;
                }
            }
            return r; ;
        }

        internal bool PauseAction(int ID, bool state)
        {
            bool r = false;
            int count = m_actionsqueue.Count;
            for (int i = 0; i < count; i++)
            {
                IOAction action = m_actionsqueue.Dequeue();
                if (action.ID != ID)
                {
                    m_actionsqueue.Enqueue(action);
                    continue;
                }
                action.Pause = state;
                m_actionsqueue.Enqueue(action);
                r = true;
            }
            return r;
        }

        bool m_disposingactions = false;
        internal void DisposeActions()
        {
            if (m_disposingactions)
                return;
            m_disposingactions = true;
            int count = m_hipriorityactionsqueue.Count;
            for (int i = 0; i < count; i++)
            {
                IOAction action = m_hipriorityactionsqueue.Dequeue();
                if (action is IOReadAction)
                    action.IOChannel.PerformNowReadCompletedEvent(action, null, IOChannel.IOChannelComunicationErrors.DEVICE_TIMEOUT_ERROR);
                if (action is IOReadMultiAction)
                    action.IOChannel.PerformNowReadCompletedEvent(action, null, IOChannel.IOChannelComunicationErrors.DEVICE_TIMEOUT_ERROR);
                if (action is IOWriteAction)
                    action.IOChannel.PerformNowWriteCompletedEvent(action, null, IOChannel.IOChannelComunicationErrors.DEVICE_TIMEOUT_ERROR);
            }
            count = m_actionsqueue.Count;
            for (int i = 0; i < count; i++)
            {
                IOAction action = m_actionsqueue.Dequeue();
                if (action is IOReadAction)
                    action.IOChannel.PerformNowReadCompletedEvent(action, null, IOChannel.IOChannelComunicationErrors.DEVICE_TIMEOUT_ERROR);
                if (action is IOReadMultiAction)
                    action.IOChannel.PerformNowReadCompletedEvent(action, null, IOChannel.IOChannelComunicationErrors.DEVICE_TIMEOUT_ERROR);
                if (action is IOWriteAction)
                    action.IOChannel.PerformNowWriteCompletedEvent(action, null, IOChannel.IOChannelComunicationErrors.DEVICE_TIMEOUT_ERROR);
            }
            m_actionsqueue.Clear();
            m_hipriorityactionsqueue.Clear();
            m_comunicationTasks.Clear();
            m_disposingactions = false;
        }

        internal Queue<IOAction> HiPriorityActionQueue { get { return m_hipriorityactionsqueue; } }
        internal Queue<IOAction> ActionQueue { get { return m_actionsqueue; } }
        internal virtual string UniqueID { get { return ""; } }
        public IOAction ProcessingAction { get; set; }
        public bool Connecting { get; internal set; }
        #endregion

        #region Virtual Functions
        virtual public bool Connected { get { return false; } }
        virtual public System.IAsyncResult BeginConnect(AsyncCallback callback, Object objectstate)
        {
            return null;
        }
        virtual public System.IAsyncResult BeginDisconnect(AsyncCallback callback, Object objectstate)
        {
            return null;
        }
        virtual public System.IAsyncResult BeginSend(byte[] buffer, int len, AsyncCallback callback, Object objectstate)
        {
            return null;
        }

        virtual public int EndSend (System.IAsyncResult res)
        {
            return 0;
        }

        virtual public int EndReceive(System.IAsyncResult res)
        {
            return 0;
        }

        virtual public void EndConnect(System.IAsyncResult res)
        {
        }

        virtual public void EndDisconnect(System.IAsyncResult res)
        {
        }

        virtual public System.IAsyncResult BeginReceive(byte[] buffer, int len, AsyncCallback callback, Object objectstate)
        {
            return null;
        }

        virtual public System.IAsyncResult EndReceive(byte[] buffer, int len,AsyncCallback callback, Object objectstate)
        {
            return null;
        }
        #endregion

        #region Functions(internal)
        internal void PerformConnectionCompleted(bool connected, ChannelFaults error)
        {
            lock (this)
            {
                foreach (IOChannel iochannel in m_parentiochannels)
                {
                    iochannel.channelFaultNotified = false;
                    iochannel.PerformConnectionCompletedEvent(connected, error);
                }
            }
        }

        internal void ReceiveCompleted(IAsyncResult ar)
        {
            int count=this.EndSend(ar);
            if (count > 0)
            {
                if (this.ProcessingAction != null)
                {
                }
            }
        }

         internal void SuspendChannelUpdate(TimeSpan time)
        {
            m_suspend = true;
            m_suspendStartTime = DateTime.Now;
            m_suspendTime = time;
        }

        public bool IsSuspended()
        {
            if (m_suspend == false)
                return m_suspend;
            if (DateTime.Now.Subtract(m_suspendStartTime) > m_suspendTime)
            {
                m_suspend = false;
                return false;
            }
            else
                return true;
        }

        internal void AddParentChannel(IOChannel iochannel)
        {
            lock (this)
            {
                if (!m_parentiochannels.Contains(iochannel))
                    m_parentiochannels.Add(iochannel);
            }
        }

        internal void RemoveParentChannel(IOChannel iochannel)
        {
            lock (this)
            {
                if (m_parentiochannels.Contains(iochannel))
                    m_parentiochannels.Remove(iochannel);
            }
        }
        #endregion

        internal bool EqualResponseActions(IOAction action1,IOAction action2)
        {
            if (action1.Protocol != action2.Protocol)
                return false;
            if (action1.Protocol == Protocols.Protocols.MODBUS_TCP)
                return false;
            if (action2.Protocol == Protocols.Protocols.MODBUS_TCP)
                return false;
            if (action1.Node != action2.Node)
                return false;
            if (action1.Lens.Length > 1)
                return false;
            if (action2.Lens.Length > 1)
                return false;
            if (action1.Lens[0] != action2.Lens[0])
                return false;
            return true;
        }

        internal bool PerformComunicationTask(IOAction action)
        {
            if (m_comunicationTasks == null)
                return false;
            if (m_comunicationTasks.Count == 0)
                return false;
            IOReadComunicationTask crt = null;

            foreach (IOReadComunicationTask itemcrt in m_comunicationTasks)
            {
                if (action.Protocol != itemcrt.Protocol)
                    continue;
                if (action.Node != itemcrt.Node)
                    continue;
                int l1 = action.Addresses.Length; //address and len for the channel
                int l2 = itemcrt.Addresses.Length; //address and len for the communication task
                bool contained = false;
                //check if all the channel address fules stick inside all the comunication task adress run
                for (int i1 = 0; i1 < l1; i1++)
                {
                    contained = false;
                    for (int i2 = 0; i2 < l2; i2++)
                    {
                        if (action.Addresses[i1] >= itemcrt.Addresses[i2] && action.Addresses[i1] + action.Lens[i1] <= itemcrt.Addresses[i2] + itemcrt.Lens[i2])
                        {
                            contained = true;
                            crt = itemcrt;
                            break;
                        }
                    }
                    if (!contained) break;
                }
                if (contained)
                {
                    //crt is a comunicationtask
                    if (!crt.IsAlive())
                        return false;//skip and wait next response
                    byte[] buff = null;
                    int totallen = 0;
                    if (action is IOReadAction) totallen = ((IOReadAction)action).GetTotalLen();
                    else if (action is IOReadMultiAction) totallen = ((IOReadMultiAction)action).GetTotalLen();
                    if (totallen > 0)
                    {
                        if (crt.AliveError == IOChannel.IOChannelComunicationErrors.None)
                        {                            
                            //catch the data
                            byte[] data = crt.AliveData; //len bytes received
                            //Copy data
                            //faccio una copia delle leggende per ottimizzare il calcolo
                            int count1 = action.Lens.Length;
                            int count2 = crt.Lens.Length;
                            int symlen = 1;
                            int totallen2 = 0;
                            for (int i1 = 0; i1 < count1; i1++)
                            {
                                int startindex = 0; //init for every tag
                                for (int i2 = 0; i2 < count2; i2++)//overlaped blocks (ie CTs) is not correct supported
                                {
                                    if (action.Addresses[i1] >= itemcrt.Addresses[i2] &&
                                        action.Addresses[i1] + action.Lens[i1] <= itemcrt.Addresses[i2] + itemcrt.Lens[i2])
                                    {
                                        symlen = Protocol.ProtocolDataLen(action.Protocol, action.Addresses[i1]);
                                        if (buff == null)
                                            buff = new byte[totallen * symlen];
                                        int skipbytes = (action.Addresses[i1] - crt.Addresses[i2]) * symlen + startindex;
                                        for (int i3 = 0; i3 < action.Lens[i1] * symlen; i3++)
                                            buff[totallen2 + i3] = data[skipbytes + i3];
                                        totallen2 += (action.Lens[i1] * symlen);
                                    }
                                    startindex = startindex + (crt.Lens[i2] * symlen);//altro blocco dello stesso TAG
                                }
                            }
                        }//end if (crt.AliveError == IOChannel.IOChannelComunicationErrors.None)

                        IOChannel.IOChannelComunicationErrors err = crt.AliveError;

                        action.Channel.Statistics.ComunicationTaskServiced++;
                        action.Processing = false;
                        action.LastSampleTimeStamp = DateTime.Now;
                        action.Channel.ProcessingAction = null;

                        if (action.Ansyncronous)
                        {
                            if (action is IOReadAction)
                                action.IOChannel.PerformReadCompletedEvent(action, buff, err);
                            else if (action is IOReadMultiAction)
                                action.IOChannel.PerformReadCompletedEvent(action, buff, err);
                        }
                        else
                        {
                            if (action.ManualEvent != null)
                                action.ManualEvent.Set();
                        }
                        //E' stato fatto quindi modifico il timestampo imposto il nuovo aggiornamento
                        return true; //no need to go ahead continue;
                    }
                }//if (contained)
            }
            return false;
        }

    }
}
