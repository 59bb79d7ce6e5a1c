/*
 * Turns the value or quality of one process item into an on/off alarm state, and holds the
 * message, recipient and saved-state types around it. Value, Quality and Timestamp must be stored
 * on the Alarm before CheckState runs. CheckState matches them against the Condition string, flips
 * m_State, stamps StateTimestamp and raises StateChanged on the dispatcher it is given. On a reset
 * flagged by Trigger or Resetting, it writes the server log, may read a device timestamp for EZ80
 * items, and queues reset e-mails on the dispatcher's ExtraMessages instead of sending them.
 * AlarmDispatcherState and AlarmState carry an XML-serializable copy of the runtime flags.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using static Scada.Server.Security.User;
using Scada.Server.Logs;
using SelriVo.IO.OPCNet;
using SelriVo.IO;
using System.Xml.Serialization;
using SelriVo.IO.Drivers.Protocols;
using SelriVo.IO.OPCNet.Namespace;

namespace Scada.Server.Alarms
{
    /// <summary>
    /// The public read-write properties form the XML-serialized configuration. Every field marked
    /// XmlIgnore is runtime state that XmlSerializer leaves out.
    /// </summary>
    public class Alarm
    {
        #region XmlIgnored

        [XmlIgnore]
        public AlarmDispatcher Dispatcher;
        [XmlIgnore]
        public bool ErrorMode;
        [XmlIgnore]
        public OPCNetItem OPCNetItem;
        [XmlIgnore]
        public bool Notified;
        [XmlIgnore]
        public bool Trigger;
        [XmlIgnore]
        public bool Acquired;
        [XmlIgnore]
        internal bool m_State;

        /// <summary>
        /// Counts the Alarm instances created in the process. The constructor increments it before
        /// copying it into Handle, so the first alarm gets Handle 1, the second gets 2, and so on.
        /// </summary>
        [XmlIgnore]
        static int m_handles;
        [XmlIgnore]
        public int Handle;
        [XmlIgnore]
        public int ID;
        /// <summary>
        /// When true, a reset found by CheckState for SET, RESET and VALUEGT/VALUEST is logged as
        /// ResetAlarmByCommand under Resettingusername. After that, this flag is cleared and
        /// ResettingDateTime goes back to MaxValue.
        /// </summary>
        [XmlIgnore]
        internal bool Resetting;
        [XmlIgnore]
        internal string Resettingusername;
        [XmlIgnore]
        internal DateTime ResettingDateTime;
        [XmlIgnore]
        public object Value;
        [XmlIgnore]
        public Quality Quality;
        [XmlIgnore]
        public DateTime Timestamp;
        [XmlIgnore]
        public DateTime AcquiredTimestamp;
        [XmlIgnore]
        public DateTime StateTimestamp;
        [XmlIgnore]
        public DateTime DeviceTimestamp;
        #endregion
        /// <summary>
        /// Gives a new alarm its defaults, which stand until XML deserialization sets the
        /// properties: a SET condition, RecipientsList "*", e-mail notify on, SMS and reset
        /// notification off, a duration filter of 40, and Guest read and notify categories.
        /// </summary>
        public Alarm()
        {
            StateTimestamp = DateTime.MinValue;
            AcquiredTimestamp = DateTime.MinValue;
            m_handles++;
            this.ErrorMode = false;
            this.Handle = m_handles;
            this.Acquired = false;
            this.Tag = "";
            this.Location = "";
            this.Area = "";
            this.ID = 0;
            this.Subject = "Allarme";
            this.EnableNotify = true;
            this.NotifyReset = false;
            this.SMSNotify = false;
            this.EmailNotify = true;
            Trigger = false;
            // MaxValue, here and after each commanded reset, marks that no reset-by-command time
            // is held.
            this.ResettingDateTime = DateTime.MaxValue;
            this.RecipientsList = "*";
            this.Resetable = true;
            this.Condition = "SET";
            DurationFilter = 40;
            ReadSecurityCategory = SecurityCategories.Guest;
            NotifySecurityCategory = SecurityCategories.Guest;
            this.AckTextRequest = false;
            this.RstTextRequest = false;
            NotifyGroup = true;
        }
        public string Tag { get; set; }
        public string Condition { get; set; }
        public bool Resetable { get; set; }
        public bool ReservedAlarm { get; set; }
        public string RecipientsList { get; set; }
        public string Subject { get; set; }

        public string Description { get; set; }

        public string Area { get; set; }

        public bool NotifyReset { get; set; }

        public string Location { get; set; }

        public int DurationFilter { get; set; }

        public bool EnableNotify { get; set; }

        public bool EmailNotify { get; set; }

        public bool SMSNotify { get; set; }

        public SecurityCategories ReadSecurityCategory { get; set; }

        public SecurityCategories NotifySecurityCategory { get; set; }
        public bool AckTextRequest { get; set; }
        
        public bool RstTextRequest { get; set; }
        
        public bool NotifyGroup { get; set; }

        [XmlIgnore]
        public TimeSpan Duration { get { return DateTime.Now.Subtract(StateTimestamp); } }
        
        [XmlIgnore]
        public bool State { get { return m_State; } }

        /// <summary>
        /// Sets Acquired, stamps AcquiredTimestamp with local time and logs an AcquireAlarm entry.
        /// Dispatcher may be null, in which case no StateChanged flag is raised. CheckState clears
        /// Acquired and AcquiredTimestamp again when the alarm resets.
        /// </summary>
        public void Acquire(string user,string plantID,string plantname,string notes="")
        {
            if (Dispatcher != null)
            {
                Dispatcher.StateChanged = true;
            }
            Acquired = true;
            AcquiredTimestamp = DateTime.Now;
            Server.Logs.AddAlarm(this, Logs.Logs.AlarmOperations.AcquireAlarm, user, plantID, plantname, notes);            
        }

        /// <summary>
        /// Type the item should be read as: VT_UI1 for SET and RESET conditions in any letter case,
        /// and VT_EMPTY for QUALITY BAD and the value comparisons.
        /// </summary>
        public VarEnum RequestedDataType
        {
            get
            {
                if (Condition.ToUpper() == "SET" || Condition.ToUpper() == "RESET")
                {
                    return VarEnum.VT_UI1;
                }
                else
                {
                    return VarEnum.VT_EMPTY;
                }
            }
        }

        /// <summary>
        /// Evaluates the condition once against the stored Value, Quality and Timestamp and acts
        /// only on an edge: a set when State is false, a reset when State is true. Repeated calls
        /// with the same input therefore change nothing. Conditions other than QUALITY BAD are
        /// checked only while quality is good and ErrorMode is false, and an unknown Condition
        /// changes nothing.
        /// </summary>
        internal void CheckState(AlarmDispatcher dispatcher)
        {


            if (Condition.ToUpper() == "QUALITY BAD")
            {
                // Quality still waiting for initial data does not count as bad, so the alarm stays
                // off until a reading actually arrives with bad quality.
                if (!OPCNetItem.QualityIsWaitingForInitialData(Quality) && OPCNetItem.QualityIsBad(Quality))
                {
                    if (State == false)
                    {
                        m_State = true;
                        Notified = false;
                        // This branch stamps local time, while the value branches below use the
                        // item's Timestamp.
                        StateTimestamp = DateTime.Now;
                        dispatcher.StateChanged = true;
                                            }
                }
                else if (OPCNetItem.QualityIsGood(Quality))
                {
                    // Recovery to good quality resets the alarm and clears Acquired. A ResetAlarm
                    // entry with an empty user is logged only when Trigger or Resetting is set,
                    // and this branch queues no reset notification.
                    if (State == true)
                    {
                        this.Acquired = false;
                        AcquiredTimestamp = DateTime.MinValue;
                        m_State = false;
                        if (Trigger || Resetting)
                        {
                            Server.Logs.AddAlarm(this, Logs.Logs.AlarmOperations.ResetAlarm, "",dispatcher.PlantName,dispatcher.PlantDescription);
                        }
                        if (Trigger)
                        {
                            Trigger = false;
                        }
                        StateTimestamp = DateTime.Now;
                        dispatcher.StateChanged = true;
                    }
                }
            }
            else if (OPCNetItem.QualityIsGood(Quality) && !this.ErrorMode)
            {
                // SET raises the alarm when the value turns true and resets it when the value
                // turns false.
                if (Condition.ToUpper() == "SET")
                {
                    // The cast needs Value to be a boxed bool; any other type throws
                    // InvalidCastException out of CheckState.
                    if ((bool)Value == true && State == false)
                    {
                        m_State = true;
                        Notified = false;
                        // Notified is cleared so the new activation counts as not yet notified.
                        // StoreEZ80Log then refreshes DeviceTimestamp for EZ80 items.
                        StateTimestamp = Timestamp;
                        dispatcher.StateChanged = true;
                        StoreEZ80Log();                        
                    }
                    else if ((bool)Value == false && State == true)
                    {
                        this.Acquired = false;
                        AcquiredTimestamp = DateTime.MinValue;
                        m_State = false;
                        // A reset is logged and notified only if Trigger or Resetting is set;
                        // otherwise the state simply drops back to false. StoreEZ80Log runs before
                        // AddAlarm, so DeviceTimestamp already holds the value read for this reset
                        // when the entry is written.
                        if (Trigger || Resetting)
                        {
                            StoreEZ80Log();
                            // Without a command, the reset is logged with an empty user. With a
                            // command, the user from Resettingusername is logged and the pending
                            // command is cleared before the notification is queued.
                            if (!Resetting)
                            {    
                                Server.Logs.AddAlarm(this, Logs.Logs.AlarmOperations.ResetAlarm, "",dispatcher.PlantName,dispatcher.PlantDescription);
                                SendAlarmResetNofication(Logs.Logs.AlarmOperations.ResetAlarm, dispatcher);
                            }
                            else
                            {
                                Server.Logs.AddAlarm(this, Logs.Logs.AlarmOperations.ResetAlarmByCommand, Resettingusername, dispatcher.PlantName, dispatcher.PlantDescription);                                
                                Resetting = false;
                                ResettingDateTime = DateTime.MaxValue;
                                SendAlarmResetNofication(Logs.Logs.AlarmOperations.ResetAlarmByCommand, dispatcher);
                            }
                            
                        }
                        if (Trigger)
                        {
                            Trigger = false;
                        }
                        StateTimestamp = Timestamp;
                        dispatcher.StateChanged = true;
                    }
                }
                else if (Condition.ToUpper() == "RESET")
                {
                    // RESET is SET inverted: the alarm raises when the value turns false and
                    // resets when it turns true, with the same logging and notification rules.
                    if ((bool)Value == false && State == false)
                    {
                        m_State = true;
                        Notified = false;
                        StateTimestamp = Timestamp;
                        dispatcher.StateChanged = true;
                        StoreEZ80Log();
                    }
                    else if ((bool)Value == true && State == true)
                    {
                        this.Acquired = false;
                        AcquiredTimestamp = DateTime.MinValue;
                        m_State = false;
                        if (Trigger || Resetting)
                        {
                            StoreEZ80Log();
                            if (!Resetting)
                            {
                                Server.Logs.AddAlarm(this, Logs.Logs.AlarmOperations.ResetAlarm, "",dispatcher.PlantName,dispatcher.PlantDescription);
                                SendAlarmResetNofication(Logs.Logs.AlarmOperations.ResetAlarm, dispatcher);
                            }
                            else
                            {
                                Server.Logs.AddAlarm(this, Logs.Logs.AlarmOperations.ResetAlarmByCommand, Resettingusername, dispatcher.PlantName, dispatcher.PlantDescription);
                                
                                Resetting = false;
                                ResettingDateTime = DateTime.MaxValue;
                                SendAlarmResetNofication(Logs.Logs.AlarmOperations.ResetAlarmByCommand, dispatcher);
                            }
                            
                        }
                        if (Trigger)
                        {
                            Trigger = false;
                        }
                        StateTimestamp = Timestamp;
                        dispatcher.StateChanged = true;
                    }
                }
                else if ((Condition.ToUpper().Contains("VALUEGT") && Condition.Substring(0, 7) == "VALUEGT") || (Condition.ToUpper().Contains("VALUEST") && Condition.Substring(0, 7) == "VALUEST"))
                {
                    // The value is converted to double, so integer and float items are accepted.
                    double scanvalue = Convert.ToDouble(Value);
                    double refvalue = 0;

                    // The threshold sits between the first '(' and the first ')'. For
                    // "VALUEGT(12.5)", cb is 7, ce is 12 and "12.5" is parsed. A missing, empty or
                    // unparsable threshold leaves refvalue at 0, because TryParse writes 0 on
                    // failure. The branch is entered only when the condition starts with the
                    // upper-case prefix, since the Substring comparison is case-sensitive.
                    int cb = Condition.IndexOf("(");
                    int ce = Condition.IndexOf(")");
                    if (cb > 0 && ce > 0 && ce > cb + 1)
                    {
                        double.TryParse(Condition.Substring(cb + 1, ce - cb - 1), out refvalue);
                    }

                    // Negating both sides turns VALUEST into the same >= test. With "VALUEST(5)"
                    // and a value of 3, -3 >= -5 raises the alarm, so VALUEST fires at or below
                    // the threshold and VALUEGT at or above it.
                    if (Condition.ToUpper().Contains("VALUEST"))
                    {
                        scanvalue = -scanvalue;
                        refvalue = -refvalue;
                    }

                    // Resetting needs the value strictly past the threshold the other way: for
                    // VALUEGT(10), a value of 10 raises the alarm and only a value below 10 resets
                    // it.
                    if (scanvalue >= refvalue && State == false)
                    {
                        m_State = true;
                        Notified = false;
                        StateTimestamp = Timestamp;
                        dispatcher.StateChanged = true;
                    }
                    else if (scanvalue < refvalue && State == true)
                    {
                        this.Acquired = false;
                        AcquiredTimestamp = DateTime.MinValue;
                        m_State = false;
                        // Unlike SET and RESET, these comparisons do not call StoreEZ80Log, so
                        // DeviceTimestamp is not refreshed before logging.
                        if (Trigger || Resetting)
                        {
                            if (!Resetting)
                            {
                                Server.Logs.AddAlarm(this, Logs.Logs.AlarmOperations.ResetAlarm, "", dispatcher.PlantName, dispatcher.PlantDescription);
                                SendAlarmResetNofication(Logs.Logs.AlarmOperations.ResetAlarm, dispatcher);
                            }
                            else
                            {
                                Server.Logs.AddAlarm(this, Logs.Logs.AlarmOperations.ResetAlarmByCommand, Resettingusername, dispatcher.PlantName, dispatcher.PlantDescription);
                                Resetting = false;
                                ResettingDateTime = DateTime.MaxValue;
                                SendAlarmResetNofication(Logs.Logs.AlarmOperations.ResetAlarmByCommand, dispatcher);
                            }
                            
                        }
                        if (Trigger)
                        {
                            Trigger = false;
                        }
                        StateTimestamp = Timestamp;
                        dispatcher.StateChanged = true;
                    }

                }
            }

        }

        /// <summary>
        /// Queues one reset e-mail per eligible recipient when NotifyReset is set. Nothing is sent
        /// here; the messages wait on dispatcher.ExtraMessages, and no SMS is produced for a reset.
        /// </summary>
        private void SendAlarmResetNofication(Logs.Logs.AlarmOperations alarmOperations,AlarmDispatcher dispatcher)
        {
            if (NotifyReset)
            {
                foreach (Recipient recipient in dispatcher.GetRecipients(this))
                {
                    // Security categories are compared as bytes: the recipient gets the message
                    // only when the alarm's NotifySecurityCategory is at least the recipient's.
                    if ((byte)NotifySecurityCategory >= (byte)recipient.NotifySecurityCategory)
                    {
                        // All three conditions must allow e-mail: a non-empty recipient address,
                        // the alarm's EmailNotify and the dispatcher's EmailNotify.
                        if (recipient.Email != "" && EmailNotify == true && dispatcher.EmailNotify == true)
                        {
                            EmailAlarmMessage message = new EmailAlarmMessage(recipient.Email, dispatcher.FromEmail, dispatcher.smtpServer, dispatcher.smtpUsername, dispatcher.smtpPassword, recipient.Name, DateTime.Now, Tag, dispatcher.smtpPort, dispatcher.smtpUseSSL);
                            message.MessageType = Message.MessageTypes.ResetAlarm;
                            // The body starts with a resource text chosen by the kind of reset,
                            // followed by Description. Any other operation leaves Body and Subject
                            // as Message's constructor set them.
                            if (alarmOperations == Logs.Logs.AlarmOperations.ResetAlarm)
                            {
                                message.Body += SelriVo.Runtime.Resources.STRING_ALARMREENTER +" ";
                                message.Body += Description;
                                message.Subject = "Reset " + Subject;
                            }
                            else if (alarmOperations == Logs.Logs.AlarmOperations.ResetAlarmByCommand)
                            {
                                message.Body += SelriVo.Runtime.Resources.STRING_ALARMREENTERBYCOMMAND + " ";
                                message.Body += Description;
                                message.Subject = "Reset " + Subject;
                            }
                            
                            message.Location = dispatcher.PlantDescription;
                            dispatcher.ExtraMessages.Enqueue(message);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Fills DeviceTimestamp from a companion trace item for EZ80 and EZ80T100 items, and sets
        /// it to MinValue in every other case, including any exception, which is swallowed. The
        /// only path that keeps a read time returns early; all others fall through to the last
        /// line.
        /// </summary>
        private void StoreEZ80Log()
        {
            try
            {
                if (OPCNetItem != null && (OPCNetItem.Protocol == Protocols.EZ80 || OPCNetItem.Protocol == Protocols.EZ80T100))
                {
                    OPCNetElement logTraceTagElement;
                    string tag = OPCNetItem.ItemID;
                    // Only items whose ID ends in ']' and contains "[EV_" are looked up. The trace
                    // ID inserts "_Trace" before the closing bracket, so "A[EV_3]" becomes
                    // "A[EV_3_Trace]".
                    if (tag[tag.Length - 1] == ']' && tag.Contains("[EV_"))
                    {
                        tag = tag.Substring(0, tag.Length - 1) + "_Trace]";
                        logTraceTagElement = OPCNetItem.Server.FindItem(tag);
                        if (logTraceTagElement != null)
                        {

                            Quality quality;
                            object value;
                            OPCNetReadResult result = OPCNetReadResult.OPCNetErrNotFound;
                            // Synchronous read as a byte array. The result must be OPCNetSuccess,
                            // the quality good and the reply exactly 14 bytes long, or
                            // DeviceTimestamp ends at MinValue.
                            OPCNetItem.Server.ReadSync(logTraceTagElement, OPCNetTypeCode.OPCNetBytes, ref result, out value, out quality);
                            if (result == OPCNetReadResult.OPCNetSuccess)
                            {
                                if (OPCNetItem.QualityIsGood(quality))
                                {
                                    if (value is byte[])
                                    {
                                        byte[] values = (byte[])value;
                                        if (values.Length == 14)
                                        {
                                            byte bG, s, s1, h, m, g, g1;
                                            bG = values[0] ;
                                            s = values[6];
                                            s1 = values[5];
                                            h = values[4];
                                            m = values[3];
                                            g = values[2];
                                            g1 = values[1];

                                            try
                                            {
                                                // The DateTime constructor receives values[6] plus
                                                // 2000 as year, values[5] as month, values[4] as
                                                // day, values[3] as hour, values[2] as minute and
                                                // values[1] as second. Bytes outside the valid
                                                // ranges throw and leave MinValue.
                                                DateTime ndevicetimestamp = new DateTime(s + 2000, s1, h, m, g, g1);
                                                if (bG == 255)
                                                {
                                                    this.DeviceTimestamp = ndevicetimestamp;                                                    
                                                }
                                                else
                                                {
                                                    this.DeviceTimestamp = ndevicetimestamp;
                                                }
                                                return;
                                            }
                                            catch
                                            {
                                                this.DeviceTimestamp = DateTime.MinValue;
                                            }
                                        }



                                    }
                                }
                            }


                        }
                    }
                }
            }
            catch
            { }
            this.DeviceTimestamp = DateTime.MinValue;
        }

        /// <summary>
        /// True only for the QUALITY BAD condition, matched in any letter case.
        /// </summary>
        internal bool IsComunicationTestAlarm()
        {
            if (Condition.ToUpper() == "QUALITY BAD")
            {
                return true;
            }
            else
            {
                return false;
            }
        }
    }
    /// <summary>
    /// Target of alarm notifications, with empty contact fields and the Guest notify category by
    /// default. The category is compared in SendAlarmResetNofication against the alarm's.
    /// </summary>
    public class Recipient
    {
        public int ID;
        public string Name { get; set; }
        public string Email { get; set; }
        public string TelephoneNumber { get; set; }
        public SecurityCategories NotifySecurityCategory { get; set; }

        public Recipient()
        {
            Name = "";
            Email = "";
            TelephoneNumber = "";
            NotifySecurityCategory = SecurityCategories.Guest;
        }
    }
    /// <summary>
    /// Common payload for e-mail and SMS messages, carrying connection data alongside the text.
    /// </summary>
    public class Message
    {
        public Message()
        {
            Body = "";
            MessageType = MessageTypes.Alarm;
            SendTime = 0;
            Location = "";
        }
        public enum MessageTypes { Alarm,ResetAlarm}
        public MessageTypes MessageType;
        public string FromEmail;
        public string UserName;
        public string Password;
        public bool Grouped;
        public bool Processed;
        public string PlantApplicationName;
        public string SmtpServer;
        public string RecipientName;
        public string Location;
        public string Subject;
        public string Body;
        /// <summary>
        /// Send attempts so far. SendAlarmEmail and SMSSenderOld.Send increment it before each try,
        /// so failures are counted too.
        /// </summary>
        public int SendTime;
        public DateTime EventTimeStamp;
        public string Source;
        
    }
    /// <summary>
    /// E-mail form of Message that adds the recipient address, SMTP port and SSL flag. Subject,
    /// Body and MessageType are left for the caller to set.
    /// </summary>
    internal class EmailAlarmMessage:Message
    {
        public string Email;
        public bool UseSSL;
        public int Port;
        public EmailAlarmMessage(string email,string fromemail,string smtpserver,string username,string password,string recipientname, DateTime timestamp, string source,int port,bool usessl)
        {
            Email = email;
            SmtpServer = smtpserver;
            UserName = username;
            FromEmail = fromemail;
            Port = port;
            UseSSL = usessl;
            Password = password;
            RecipientName = recipientname;
            EventTimeStamp = timestamp;
            Source = source;
        }
    }
    /// <summary>
    /// SMS form of Message keyed by phone number. The parameterless constructor leaves Number null.
    /// </summary>
    public class SMSMessage:Message
    {
        public string Number;
        public SMSMessage()
        {
        }
        public SMSMessage(string number,string recipientname,string smtpserver,string fromemail,string username,string password, DateTime timestamp, string source)
        {
            Number = number;
            RecipientName = recipientname;
            EventTimeStamp = timestamp;
            Source = source;
            this.UserName = username;
            FromEmail = fromemail;
            Password = password;
            this.SmtpServer = smtpserver;
        }
    }
    
    /// <summary>
    /// Saved snapshot of the alarm runtime: one AlarmState per alarm plus send counters, all
    /// starting at 0. CurrentMonth also starts at 0 because the constructor does not set it.
    /// </summary>
    public class AlarmDispatcherState
    {
        /// <summary>
        /// Serialized as an AlarmStates element holding one AlarmState element per item.
        /// </summary>
        [XmlArray("AlarmStates")]
        [XmlArrayItem("AlarmState",typeof(AlarmState))]
        public List<AlarmState> Items { get; set; }

        public int TotalMonthSMSSent { get; set; }
        public int TotalSMSSent { get; set; }
        public int TotalEmailSent { get; set; }

        public int CurrentMonth { get; set; }

        public AlarmDispatcherState()
        {
            Items = new List<AlarmState>();
            TotalMonthSMSSent = 0;
            TotalEmailSent = 0;
            TotalSMSSent = 0;
        }
    }

    /// <summary>
    /// Per-alarm copy of the flags and timestamps that Alarm keeps out of XML: State, Notified,
    /// Acquired and their timestamps.
    /// </summary>
    public class AlarmState
    {
        public bool Notified { get; set; }
        public bool State { get; set; }
        public string Tag { get; set; }
        public DateTime StateTimestamp { get; set; }
        public DateTime AcquiredTimestamp { get; set; }
        public bool Acquired { get; set; }
        public AlarmState()
        {
            Notified = false;
            State = false;
            Tag = "";
            Acquired = false;
            // StateTimestamp starts at the time of construction, while AcquiredTimestamp stays at
            // DateTime's default of MinValue.
            StateTimestamp = DateTime.Now;
        }

    }
    
}
