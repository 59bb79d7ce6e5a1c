/*
 * Keeps one plant's alarm definitions, notification recipients and notification settings, and
 * moves them to and from XML through XmlSerializer. Members marked XmlIgnore are runtime data that
 * never reach the XML. The serializer builds objects through the parameterless constructor, so
 * Load and Clone return those members with their constructor values. A separate state file holds
 * the message counters and each alarm's runtime state, which SaveState and LoadState write and
 * read at Files.AlarmsStateFileName(PlantName). GetRecipients turns an alarm's RecipientsList text
 * into Recipient objects taken from Recipients.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Xml.Serialization;

using Scada.Server.Configuration;
using Scada.Server.Configurations;

using SelriVo;
using SelriVo.IO.OPCNet;

namespace Scada.Server.Alarms
{
    public class AlarmDispatcher
    {
        public bool NotifyByGroup;
        [XmlArray("Recipients")]
        [XmlArrayItem("Recipient", typeof(Recipient))]
        public List<Recipient> Recipients;
        [XmlIgnore]
        public bool Updating;
        [XmlIgnore]
        public bool ForceRefresh;
        [XmlIgnore]
        public bool ErrorMode;
        [XmlIgnore]
        public bool LicenseExpired;
        [XmlIgnore]
        public OPCNetGroup OPCNetGroup;
        /// <summary>
        /// Backing field of StateChanged; within this class only LoadState sets it to true, right
        /// after it resets the monthly SMS counter for a new month.
        /// </summary>
        private bool m_stateChanged;
        [XmlIgnore]
        public int Handle;
        [XmlIgnore]
        public string PlantName;
        [XmlIgnore]
        public string PlantDescription;
        [XmlIgnore]
        public string PlantApplicationName;
        /// <summary>
        /// LoadState clears this to 0 when the month in the state file differs from the current
        /// month; TotalSMSSent and TotalEmailSent are never cleared here.
        /// </summary>
        [XmlIgnore]
        public int TotalMonthSMSSent;
        [XmlIgnore]
        public int TotalSMSSent;
        [XmlIgnore]
        public int TotalEmailSent;
        /// <summary>
        /// Created by the field initializer and excluded from XML, so a loaded or cloned dispatcher
        /// starts with an empty queue.
        /// </summary>
        [XmlIgnore]
        public Queue<Message> ExtraMessages = new Queue<Message>();
        /// <summary>
        /// Order matters: LoadState pairs saved alarm states with this list by index.
        /// </summary>
        [XmlArray("Alarms")]
        [XmlArrayItem("Alarm", typeof(Alarm))]
        public List<Alarm> Alarms { get; set; }

        public string smtpServer { get; set; }
        public string smtpUsername { get; set; }
        public string smtpPassword { get; set; }
        public bool smtpUseSSL { get; set; }
        public int smtpPort { get; set; }
        public string FromEmail{ get; set; }
        public bool EnableNotify { get; set; }
        public bool EmailNotify { get; set; }
        public bool SMSNotify { get; set; }
        public DateTime StartDisableNotificationTemporary { get; set;}
        public TimeSpan IntervalDisableNotificationTemporary { get; set; }
        public bool DisableNotificationTemporary { get; set; }
        public int PollingTime { get; set; }

        [XmlIgnore]
        public bool StateChanged
        {
            get
            {
                return m_stateChanged;
            }
            set
            {
                m_stateChanged = value;
            }
        }
        
        /// <summary>
        /// XmlSerializer runs this constructor before applying the XML, so these values stand for
        /// any element the file omits and for every XmlIgnore member after Load or Clone.
        /// </summary>
        public AlarmDispatcher()
        {
            StateChanged = false;
            Alarms = new List<Alarm>();
            Recipients = new List<Recipient>();
            Updating = true;
            smtpUsername = "";
            FromEmail = "telegestione@alerts.example";
            smtpServer = "localhost";
            smtpPassword = "";
            smtpUseSSL = false;
            smtpPort = 25;
            PlantDescription = "";
            NotifyByGroup = false;
            PollingTime = 20000;
            EnableNotify = true;
            LicenseExpired = false;
            SMSNotify = true;
            EmailNotify = true;
            ErrorMode = false;
            TotalSMSSent = 0;
            TotalEmailSent=0;
            TotalMonthSMSSent = 0;
        }
        /// <summary>
        /// Writes at the stream's current position and leaves the stream open and unrewound, so a
        /// caller that reads the XML back must set Position to 0 first.
        /// </summary>
        public static void Save(AlarmDispatcher dispatcher, MemoryStream ms)
        {
            try
            {
                System.Xml.Serialization.XmlSerializer xs =
                    new System.Xml.Serialization.XmlSerializer(dispatcher.GetType());
                xs.Serialize(ms, dispatcher);
            }
            catch (Exception e)
            {
                throw e;
            }
        }
        /// <summary>
        /// Opens the file read-only; a missing file or malformed XML reaches the caller as an
        /// exception, and the finally block closes the stream in every case.
        /// </summary>
        public static AlarmDispatcher Load(string filename)
        {
            FileStream f = null;
            try
            {
                f = new FileStream(filename, FileMode.Open, FileAccess.Read);
                System.Xml.Serialization.XmlSerializer xs =
                    new System.Xml.Serialization.XmlSerializer(typeof(AlarmDispatcher));
                return xs.Deserialize(f) as AlarmDispatcher;
            }
            catch (Exception e)
            {
                throw e;
            }
            finally
            {
                if (f != null)
                    f.Close();
            }
        }
        /// <summary>
        /// FileMode.Create truncates an existing file before writing, so a serializer failure
        /// leaves a partial file rather than the old one.
        /// </summary>
        public static void Save(string filename, AlarmDispatcher dispatcher)
        {
            FileStream f = null;
            try
            {
                f = new System.IO.FileStream(filename, System.IO.FileMode.Create, System.IO.FileAccess.Write);
                System.Xml.Serialization.XmlSerializer xs =
                    new System.Xml.Serialization.XmlSerializer(dispatcher.GetType());
                xs.Serialize(f, dispatcher);
            }
            catch (Exception e)
            {
                throw e;
            }
            finally
            {
                if (f != null)
                    f.Close();
            }
        }
        /// <summary>
        /// Makes a deep copy by serializing to memory and reading it back, so only XML-visible
        /// members carry over; PlantName, Handle, OPCNetGroup and the counters come back with
        /// constructor values. Any failure yields null instead of an exception.
        /// </summary>
        public object Clone()
        {
            try
            {
                MemoryStream st = new MemoryStream();
                System.Xml.Serialization.XmlSerializer xs =
                    new System.Xml.Serialization.XmlSerializer(GetType());
                xs.Serialize(st, this);
                // Serialize leaves the position at the end; without rewinding, Deserialize would
                // find no data and Clone would return null.
                st.Position = 0;
                object o = xs.Deserialize(st);
                return o as AlarmDispatcher;
            }
            catch
            {
                return null;
            }
        }
        /// <summary>
        /// Linear scan that returns the first alarm with this handle, or null when none matches;
        /// with duplicate handles, later alarms are never reached.
        /// </summary>
        public Alarm GetItemsByHandle(int handle)
        {
            foreach (Alarm a in Alarms)
            {
                if (a.Handle == handle)
                    return a;
            }
            return null;
        }
        public Alarm GetItemsByTag(string tag)
        {
            foreach (Alarm a in Alarms)
            {
                if (a.Tag == tag)
                    return a;
            }
            return null;
        }
        /// <summary>
        /// Copies the counters and each alarm's state, in Alarms order, into an
        /// AlarmDispatcherState and overwrites the state file. Any error while opening or
        /// serializing returns false instead of throwing.
        /// </summary>
        public bool SaveState()
        {
            AlarmDispatcherState state = 
                new AlarmDispatcherState();
            state.TotalMonthSMSSent = TotalMonthSMSSent;
            state.TotalSMSSent = TotalSMSSent;
            state.TotalEmailSent = TotalEmailSent;
            // Only the month number is stored, so a load in the same month of a later year counts
            // as the same month. For example, state saved with 3 and loaded when Now.Month is 4
            // zeroes the monthly SMS count.
            state.CurrentMonth = DateTime.Now.Month;

            foreach (Alarm a in Alarms)
            {
                AlarmState s = new AlarmState();
                s.State = a.State;
                s.StateTimestamp = a.StateTimestamp;
                s.Tag = a.Tag;
                s.Acquired = a.Acquired;
                s.Notified = a.Notified;
                s.AcquiredTimestamp = a.AcquiredTimestamp;
                state.Items.Add(s);
            }
            FileStream f = null;
            try
            {
                f = new FileStream(Files.AlarmsStateFileName(PlantName), 
                    FileMode.Create, FileAccess.Write);
                System.Xml.Serialization.XmlSerializer xs =
                    new System.Xml.Serialization.XmlSerializer(state.GetType());
                xs.Serialize(f, state);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
            finally
            {
                if (f != null)
                    f.Close();
            }
        }
        /// <summary>
        /// A missing state file is not an error: the method returns true and changes nothing. Any
        /// read or parse failure returns false, and because the file is fully read before any field
        /// is assigned, such a failure leaves the dispatcher untouched.
        /// </summary>
        public bool LoadState()
        {
            try
            {
                string filename = Files.AlarmsStateFileName(PlantName);
                if (!File.Exists(filename))
                    return true;
                AlarmDispatcherState state = null;
                FileStream f = null;
                try
                {
                    f = new FileStream(filename, FileMode.Open, FileAccess.Read);
                    System.Xml.Serialization.XmlSerializer xs =
                        new System.Xml.Serialization.XmlSerializer(typeof(AlarmDispatcherState));
                    state = xs.Deserialize(f) as AlarmDispatcherState;
                }
                catch (Exception e)
                {
                    // The rethrow lands in the outer catch, so callers see false rather than an
                    // exception.
                    throw e;
                }
                finally
                {
                    if (f != null)
                        f.Close();
                }
                TotalMonthSMSSent = state.TotalMonthSMSSent;
                TotalSMSSent = state.TotalSMSSent;
                TotalEmailSent = state.TotalEmailSent;
                // The counters are restored first, and then only the monthly SMS count is zeroed;
                // StateChanged records that memory now differs from the file.
                if (state.CurrentMonth != DateTime.Now.Month)
                {
                    TotalMonthSMSSent = 0;
                    state.CurrentMonth = DateTime.Now.Month;
                    StateChanged = true;
                }    
                // Alarm states come back only when the saved and configured counts match; with 5
                // saved and 6 configured, no alarm state is restored, although the counters above
                // already were.
                if (state.Items.Count == Alarms.Count)
                {
                    for (int i = 0; i < state.Items.Count; i++)
                    {
                        Alarm a = Alarms[i];
                        AlarmState s = state.Items[i];
                        // Pairs alarms by position and also requires equal tags, so two alarms
                        // that swapped places are both skipped.
                        if (a.Tag == s.Tag)
                        {
                            GetItemsByTag(s.Tag);
                            if (a != null)
                            {
                                // Writes the m_State field directly, while SaveState read the
                                // State property.
                                a.m_State = s.State;
                                a.StateTimestamp = s.StateTimestamp;
                                a.Tag = s.Tag;
                                a.Acquired = s.Acquired;
                                a.AcquiredTimestamp = s.AcquiredTimestamp;
                                a.Notified = s.Notified;
                            }
                        }
                    }
                }
                return true;
            }
            catch
            {
                return false;
            }
        }
        /// <summary>
        /// Reads RecipientsList in three forms and matches names case-insensitively. "*" alone
        /// returns the Recipients list itself, not a copy. A list that starts with "*" returns
        /// every recipient except the ones named. Any other list returns the named recipients in
        /// the order written, so a repeated name gives repeated entries. With recipients A, B, C:
        /// "*;b" gives A, C, and "c;a" gives C, A.
        /// </summary>
        internal IEnumerable<Recipient> GetRecipients(Alarm alarm)
        {
            if (alarm.RecipientsList == "*")
            {
                return Recipients;
            }
            List<Recipient> result = new List<Recipient>();
            string[] recipients = alarm.RecipientsList.Split(';');
            if (recipients.Length > 0)
            {
                if (recipients[0] == "*")
                {
                    foreach (Recipient item in Recipients)
                    {
                        bool found = false;
                        foreach (string s2 in recipients)
                        {
                            // Every "*" token is skipped as a name here, so in this branch no
                            // recipient called "*" can be excluded.
                            if ((s2 != "*") && item.Name.Equals(s2, StringComparison.OrdinalIgnoreCase))
                            {
                                found = true;
                                break;
                            }
                        }
                        if (!found)
                        {
                            result.Add(item);
                        }
                    }
                    return result;
                }
                else
                {
                    foreach (string s in recipients)
                    {
                        foreach (Recipient item in Recipients)
                        {
                            if (item.Name.Equals(s, StringComparison.OrdinalIgnoreCase))
                            {
                                result.Add(item);
                            }
                        }
                    }
                    return result;
                }
            }   
            return result;
        }

        
    }
}
