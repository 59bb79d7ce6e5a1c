using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using SelriVo.IO.Drivers.Protocols;
using System.Diagnostics;

namespace SelriVo.IO.Drivers
{
    #region Action

    /// <summary>
    /// Implements a IO Direct to Hardware
    /// </summary>
    public class IOAction : ICloneable
    {
        #region Internal variables
        /// <summary>
        /// Received Bytes to protocol in action.
        /// </summary>
        internal int ReceivedBytes;
        /// <summary>
        /// Received Buffer of action.
        /// </summary>
        internal Byte[] ReceivedBuffer;

        /// <summary>
        /// Ansyncronous Mode Actions.
        /// Set Action was asyncronous call to hardware.
        /// </summary>
        internal bool Ansyncronous;
        /// <summary>
        /// States actual read action processed.
        /// </summary>
        internal bool Processed;
        /// <summary>
        /// ForcedTimeout
        /// </summary>
        internal bool ForceTimeout;
        /// <summary>
        /// Indicates this action not need a response.
        /// Throw Data data to garbage, action is done,
        /// return AllBuffer and process next action.
        /// </summary>
        internal bool ToGarbage;
        /// <summary>
        /// Priority Read
        /// Like for switch commands and timing actions.
        /// </summary>
        internal bool Priority;
        /// <summary>
        /// Protocol Responser of message
        /// </summary>
        internal Protocols.Protocols Protocol;
        /// <summary>
        /// Node Number
        /// </summary>
        internal int Node;
        /// <summary>
        /// Array of Addresses
        /// </summary>
        internal int[] Addresses;
        /// <summary>
        /// Array of Lens
        /// </summary>
        internal int[] Lens;
        /// <summary>
        /// Allowed timeout response
        /// </summary>
        internal int TimeoutResponses;
        /// <summary>
        /// Manual event
        /// ManualSetEvent for PerformRead
        /// and PerformWrite
        /// </summary>
        internal ManualResetEvent ManualEvent;
        /// <summary>
        /// Last Communication Error
        /// of Action
        /// </summary>
        internal IOChannel.IOChannelComunicationErrors Error;
        /// <summary>
        /// Actual processing message
        /// </summary>
        private ProtocolMessage m_currentMessage;
        /// <summary>
        /// Processed messages in action
        /// </summary>
        private int m_processedmessage;
        /// <summary>
        /// Processing State
        /// </summary>
        private bool m_processing;
        /// <summary>
        /// Protocol parameters for specific modes like expand addressing or toggle data...
        /// </summary>
        internal string ProtocolParameters;
        
        #endregion

        /// <summary>
        /// Optimized Actions
        /// Optimized read actions flag.
        /// This flag is used only in read actions to
        /// mark if action is an individual non-optimized action.
        /// Default state is false.
        /// </summary>
        public bool IsOptimizedAction;

        /// <summary>
        /// Channel of Action
        /// </summary>
        public Channel Channel { get; set; }
        /// <summary>
        /// IOChannel reference
        /// </summary>
        public IOChannel IOChannel { get; set; }
        /// <summary>
        /// Time Stamp.
        /// </summary>
        public DateTime TimeStamp { get; private set; }
        /// <summary>
        /// Last Timestamp sampling.
        /// </summary>
        internal DateTime LastSampleTimeStamp { get; set; }
        /// <summary>
        /// Elapsed Time of TimeStamp.
        /// </summary>
        public TimeSpan ElapsedTime { get { return DateTime.Now.Subtract(TimeStamp); } }
        /// <summary>
        /// Current Message
        /// </summary>
        internal ProtocolMessage CurrentMessage { get { return m_currentMessage; } }
        /// <summary>
        /// Processing Action
        /// </summary>
        internal bool Processing
        {
            get
            {
                return m_processing;
            }
            set
            {
                m_processing = value;
                //Reset Counter
                if (m_processing == false)
                {
                    m_processedmessage = 0;
                    ResetTimeStamp();
                }
            }
        }
        
        #region Public Properties
        /// <summary>
        /// Return index of Processing Message
        /// </summary>
        public int ActualProcessingMessage 
        { 
            get
            {
                //Cuando se está procesando
                if (Processing == true)
                {
                    return m_processedmessage - 1;
                }
                else
                {
                    return m_processedmessage;
                }
            } 
        }
        /// <summary>
        /// ID Action
        /// </summary>
        public int ID { get; set; }
        /// <summary>
        /// Polling
        /// </summary>
        public bool Polling { get; set; }
        /// <summary>
        /// If Polling is true, Pause enables & disables 
        /// update sample
        /// </summary>
        public bool Pause { get; set; }
        /// <summary>
        /// UpdateRate MS for polling read Actions.
        /// </summary>
        public int UpdateRate { get; set; }
        /// <summary>
        /// Id of blacklist if action cause timeout in channel.
        /// </summary>
        public int BlackListID { get; set; }
        /// <summary>
        /// Messages composing this action
        /// </summary>
        internal List<ProtocolMessage> Messages { get; set; }
        #endregion

        /// <summary>
        /// Constructor
        /// </summary>
        internal IOAction()
        {
            ProtocolParameters = "";
        }

        /// <summary>
        /// Constructor Base of IOAction
        /// </summary>
        public IOAction(IOChannel iochannel)
        {
            //Set IOChannel
            IOChannel = iochannel;
            ProtocolParameters = "";

            //Priority
            Priority = true;
            //Always Unique action ID!!!
            ID = IOChannel.GetNewID();
            //Default mode
            Ansyncronous = true;
            //Optimized Action Disabled By Default
            IsOptimizedAction = false;

            //Messages Collection
            Messages = new List<ProtocolMessage>();

            //Not polling
            Polling = false;
            //Default timeout mode
            TimeoutResponses = 0;
            //Comunication error no error
            Error = IOChannel.IOChannelComunicationErrors.NONE;
            //Receive Buffer null
            ReceivedBuffer = null;

            //Init TimeStamp
            ResetTimeStamp();
        }

        #region Internal Functions
        /// <summary>
        /// Reset Timestamp
        /// </summary>
        internal void ResetTimeStamp()
        {
            TimeStamp = DateTime.Now;
        }
        /// <summary>
        /// Returns send buffer of current message
        /// </summary>
        /// <returns></returns>
        internal Byte[] GetSendBuffer()
        {
            return m_currentMessage.SendBuffer;
        }

        /// <summary>
        /// Returns Received Bytes from Communication
        /// </summary>
        /// <returns></returns>
        internal Byte[] GetReceivedBuffer()
        {
            return m_currentMessage.ReceivedBuffer;
        }
        
        /// <summary>
        /// Check Message Complete
        /// This methods Parses Message to check bad responses
        /// obtains data and calculates o compares CRC or LRC.
        /// </summary>
        /// <returns></returns>
        internal bool MessageReceiveComplete()
        {
            return m_currentMessage.MessageReceiveComplete(ReceivedBuffer, ReceivedBytes);
        }

        /// <summary>
        /// Check if Message is mine
        /// </summary>
        /// <returns></returns>
        internal bool IsMine()
        {
            //Chec if message is mine for cooperative channels
            return m_currentMessage.MessageIsMine(ReceivedBuffer, ReceivedBytes);
        }

        /// <summary>
        /// Check Action Completed to see if all
        /// Messages are processed.
        /// </summary>
        /// <returns></returns>
        internal bool ActionCompleted()
        {
            if (m_processedmessage >= Messages.Count)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Process a Message Response
        /// </summary>
        internal byte[] ProcessMessageResponse()
        {
            //Set Received Buffer
            m_currentMessage.ReceivedBuffer = new Byte[ReceivedBytes];
            Array.Copy(ReceivedBuffer, m_currentMessage.ReceivedBuffer, ReceivedBytes);

            //Convert Response
            m_currentMessage.Parse();

            //Asign Final Data
            Error = IOChannel.ConvertError(m_currentMessage.Error);

            //Return all data
            return m_currentMessage.Data;
        }

        /// <summary>
        /// Process Next message
        /// </summary>
        internal void ProcessNextMessage()
        {
            m_currentMessage = Messages[m_processedmessage];
            m_processedmessage++;
            Processing = true;
            //Set Action Timer
            ResetTimeStamp();
            //Let Channel know action being processed

            this.Channel.ProcessingAction = this;
            //Reset Variables for this action processing
            ReceivedBytes = 0;
            this.Channel.ReceivedBytes = 0;
            ReceivedBuffer = null;
            Array.Clear(this.Channel.ReceivedBuffer, 0, this.Channel.ReceivedBuffer.Length);
            Array.Clear(this.Channel.ReceivingBuffer, 0, this.Channel.ReceivingBuffer.Length);
        }
        #endregion

        /// <summary>
        /// Returns a string with a description of type and ID of action
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            return this.GetType().ToString() + " ID:" + ID.ToString();
        }

        /// <summary>
        /// Check UpdateRate of action
        /// and instant to see if polling any action.
        /// </summary>
        /// <returns></returns>
        internal bool IsTimeToSample()
        {
            if (Polling == true)
            {
                //Return if action is time to sample
                return (int)DateTime.Now.Subtract(LastSampleTimeStamp).TotalMilliseconds >= UpdateRate * Channel.SpeedRatio;
            }
            //True Sample now
            return true;
        }

        #region ICloneable Members
        /// <summary>
        /// Clone
        /// Clone an Action
        /// </summary>
        public virtual object Clone()
        {
            IOAction cloned = null;

            //New Object clonable
            if (this is IOReadAction)
            {
                cloned = new IOReadAction();
            }
            else if (this is IOReadMultiAction)
            {
                cloned = new IOReadMultiAction();
            }
            else if (this is IOWriteAction)
            {
                cloned = new IOWriteAction();
            }

            //Valid cloned
            if (cloned != null)
            {
                //Each me perform to create a ChannelAction to deliver
                cloned.IOChannel = this.IOChannel;
                cloned.Lens = this.Lens;
                cloned.Node = this.Node;
                cloned.Addresses = this.Addresses;
                cloned.Messages = this.Messages;
                cloned.Protocol = this.Protocol;
                cloned.Polling = this.Polling;
                cloned.UpdateRate = this.UpdateRate;
            }

            //Retornar el cliente
            return cloned;
        }
        #endregion
    }

    /// <summary>
    /// Defines a read one address action
    /// </summary>
    public class IOReadAction : IOAction
    {
        /// <summary>
        /// Constructor for one address Read action
        /// </summary>
        /// <param name="protocol"></param>
        /// <param name="node"></param>
        /// <param name="address"></param>
        /// <param name="len"></param>
        /// <param name="protocolparameters"></param>
        /// <param name="iochannel"></param>
        public IOReadAction(IOChannel iochannel, Protocols.Protocols protocol, int node, int address, int len, string protocolparameters)
            : base(iochannel)
        {
            //Set Properties
            Protocol = protocol;
            Node = node;
            ProtocolParameters = protocolparameters;

            //New Array of one Address
            Addresses = new int[1];
            Lens = new int[1];
            Addresses[0] = address;
            Lens[0] = len;

            //Generate Messages
            Messages.AddRange(Protocols.Protocol.GetReadMessage(protocol, node, Addresses, Lens, protocolparameters));
        }

        /// <summary>
        /// Constructor Internal use of IOAction
        /// </summary>
        internal IOReadAction()
        {
        }

        /// <summary>
        /// Constructor Internal use of IOAction
        /// </summary>
        internal IOReadAction(IOChannel iochannel) :
            base(iochannel)
        {
            
        }

        /// <summary>
        /// GetAllBuffers of all messages from an IOAction
        /// </summary>
        internal byte[] GetAllBuffers()
        {
            //Result Message
            byte[] result = null;

            //Total Lenght
            int totallen = 0;
            //Index
            int actual = 0;

            //Test bad responses
            foreach (ProtocolMessage msg in Messages)
            {
                //Check message error
                if (msg.Error != ProtocolMessage.MessageErrors.NONE)
                {
                    //return Null Buffer
                    return null;
                }
                //Counter
                totallen += msg.Data.Length;
            }

            //Test if Any data
            if (totallen > 0)
            {
                result = new byte[totallen];

                //Visit All Messages to get its data
                foreach (ProtocolMessage msg in Messages)
                {
                    Array.Copy(msg.Data, 0, result, actual, msg.Data.Length);
                    actual += msg.Data.Length;
                }
            }

            //Return All
            return result;
        }

        /// <summary>
        /// Returns total lenght of registers to read/write
        /// in the plant.
        /// </summary>
        /// <returns></returns>
        internal int GetTotalLen()
        {
            int result = 0;
            for (int a = 0; a < Lens.Length; a++)
            {
                result += Lens[a];
            }
            return result;
        }

        /// <summary>
        /// ToString example 0030 2 for address&len pair
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            if (this.Addresses.Length > 0)
            {
                return String.Format("{0:X6} L:{1} {2}", 
                    this.Addresses[0], 
                    this.Lens[0],
                    Polling ? "Polling" : ""
                    );
            }
            else
            {
                return "";
            }
        }
    }

    /// <summary>
    /// Defines a read multi address action
    /// </summary>
    public class IOReadMultiAction : IOAction
    {
        /// <summary>
        /// Constructor for multi address Read action
        /// </summary>
        /// <param name="protocol"></param>
        /// <param name="node"></param>
        /// <param name="addresses">List of addresses to read</param>
        /// <param name="lens">List of lens of addresses</param>
        /// <param name="protocolparameters"></param>
        public IOReadMultiAction(IOChannel iochannel, Protocols.Protocols protocol, int node, int[] addresses, int[] lens, string protocolparameters)
            : base(iochannel)
        {
            //Set Properties
            Protocol = protocol;
            Node = node;
            ProtocolParameters = protocolparameters;
            Addresses = addresses;
            Lens = lens;
            //Generate Messages
            Messages.AddRange(Protocols.Protocol.GetReadMessage(protocol, node, Addresses, Lens, protocolparameters));
        }

        /// <summary>
        /// Costructor Internal use of IOAction
        /// </summary>
        internal IOReadMultiAction()
        {
        }

        /// <summary>
        /// GetAllBuffers of all messages from an IOAction
        /// </summary>
        internal byte[] GetAllBuffers()
        {
            //Result Message
            byte[] result = null;

            //Total Lenght
            int totallen = 0;
            //Index
            int actual = 0;

            //Visit All Messages to get its data
            foreach (ProtocolMessage msg in Messages)
            {
                totallen += msg.Data.Length;
            }

            //Test if Any data
            if (totallen > 0)
            {
                result = new byte[totallen];

                //Visit All Messages to get its data
                foreach (ProtocolMessage msg in Messages)
                {
                    Array.Copy(msg.Data, 0, result, actual, msg.Data.Length);
                    actual += msg.Data.Length;
                }
            }

            //Return All
            return result;
        }

        /// <summary>
        /// Returns total lenght of registers to read/write
        /// in the plant.
        /// </summary>
        /// <returns></returns>
        internal int GetTotalLen()
        {
            int result = 0;
            for (int a = 0; a < Lens.Length; a++)
            {
                result += Lens[a];
            }
            return result;
        }
    }

    /// <summary>
    /// IOReadComunicationTask for execute ComunicationTask action
    /// used when performread request an action don't exist and 
    /// could read a cooperative channel.
    /// Creates a Action to PerformRead1 address and execute read action.
    /// Destroy action when has been executed.
    /// Reading timeout
    /// </summary>
    public class IOReadComunicationTask : IOAction
    {
        /// <summary>
        /// Last data received in bytes
        /// </summary>
        public byte[] AliveData;

        /// <summary>
        /// Last Comunication Time in Seconds
        /// </summary>
        public int AliveTimeSec;

        /// <summary>
        /// Alive error
        /// </summary>
        public IOChannel.IOChannelComunicationErrors AliveError;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="protocol"></param>
        /// <param name="node"></param>
        /// <param name="addresses"></param>
        /// <param name="lens"></param>
        /// <param name="protocolparameters"></param>
        public IOReadComunicationTask(
                                IOChannel iochannel,
                                Protocols.Protocols protocol, 
                                int node, 
                                int[] addresses, 
                                int[] lens, 
                                string protocolparameters
            )
            : base(iochannel)
        {
            //Set Properties
            Protocol = protocol;
            Node = node;
            ProtocolParameters = protocolparameters;
            Addresses = addresses;
            Lens = lens;
            //Generate Messages
            Messages.AddRange(Protocols.Protocol.GetReadMessage(protocol, node, Addresses, Lens, protocolparameters));

            AliveTimeSec = 10;
            AliveData = null;
            AliveError = IOChannel.IOChannelComunicationErrors.PROTOCOL_ERROR;
        }

        /// <summary>
        /// Constructor
        /// </summary>
        internal IOReadComunicationTask()
        {
        }

        /// <summary>
        /// GetAllBuffers of all messages from an IOAction
        /// </summary>
        internal byte[] GetAllBuffers()
        {
            //Result Message
            byte[] result = null;

            //Total Lenght
            int totallen = 0;
            //Index
            int actual = 0;

            //Visit All Messages to get its data
            foreach (ProtocolMessage msg in Messages)
            {
                totallen += msg.Data.Length;
            }

            //Test if Any data
            if (totallen > 0)
            {
                result = new byte[totallen];

                //Visit All Messages to get its data
                foreach (ProtocolMessage msg in Messages)
                {
                    Array.Copy(msg.Data, 0, result, actual, msg.Data.Length);
                    actual += msg.Data.Length;
                }
            }

            //Return All
            return result;
        }

        /// <summary>
        /// Cache Data and error in property of CacheData
        /// </summary>
        internal void StoreData()
        {
            AliveData = GetAllBuffers();
            AliveError = Error;
        }

        /// <summary>
        /// Cache error without buffer data
        /// </summary>
        internal void StoreBadData()
        {
            //If data is alive don't store bad errors
            if (!IsAlive())
            {
                AliveError = Error;
            }
        }

        /// <summary>
        /// Check if this data is Alive
        /// </summary>
        /// <returns></returns>
        internal bool IsAlive()
        {
            return (DateTime.Now.Subtract(LastSampleTimeStamp).TotalSeconds <= AliveTimeSec);
        }
    }
    #endregion
}
