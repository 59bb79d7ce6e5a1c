/*
 * Writes server messages to the "SEEvents" Windows event log under a given source and event ID,
 * and in console mode also prints each one with a timestamp, a fixed-width severity tag and a
 * color. The constructor registers the source when it is missing before opening the log, and it
 * forwards the log's EntryWritten notifications only when generateevents is true.
 * WriteEntryWithEmail logs first, then fills an embedded HTML template and sends it through SMTP
 * on the local host, dropping any mail failure. The remaining members shorten text, read the log's
 * entries or clear the log.
 */
using System;
using System.Text;
using System.Diagnostics;
using System.Net.Mail;
using System.IO;
using System.Resources;
using System.Reflection;

namespace Scada.Server
{
    /// <summary>
    /// Handling message for the EventLog or local console text message
    /// </summary>
    internal class WindowsLog
    {
        /// <summary>
        /// Bound to the "SEEvents" log and the given source; every write, read and clear goes
        /// through it.
        /// </summary>
        EventLog m_log;
        bool m_consolemode;
        /// <summary>
        /// Written with every entry.
        /// </summary>
        int m_eventID;

        /// <summary>
        /// Creates Log container for WEvents
        /// </summary>
        /// <param name="source">Source applicaton name</param>
        /// <param name="generateevents">Generate events for windows log component</param>
        /// <param name="eventID">Event ID written with each entry</param>
        /// <param name="consolemode">Show messages on local console</param>
        public WindowsLog(String source, int eventID, Boolean consolemode, Boolean generateevents)
        {
            // On Windows, registering a new source needs administrative rights; exceptions from
            // these calls leave the constructor.
            if (!EventLog.SourceExists(source))
                EventLog.CreateEventSource(source, "SEEvents" /* EventLog log name and the source name will apear in the AP*/);


            m_log = new EventLog();
            m_log.Log = "SEEvents";
            m_log.Source = source;
            // With raising enabled, EventLog reports entries that are added to this log, and the
            // handler below passes them on.
            m_log.EnableRaisingEvents = generateevents;
            if (generateevents)
            {
                m_log.EntryWritten += new EntryWrittenEventHandler(m_log_EntryWritten);
            }
            m_eventID = eventID;
            m_consolemode = consolemode;
        }

        /// <summary>
        /// Notify to external delegates that an event is logged
        /// </summary>
        public event EntryWrittenEventHandler EntryWritten;

        private void m_log_EntryWritten(object sender, EntryWrittenEventArgs e)
        {
            // Passed on only when someone has subscribed.
            if (EntryWritten != null)
                EntryWritten(sender, e);
        }
        
        /// <summary>
        /// Write entry in the log file if the console mode is true log message can be rediected on standard output
        /// </summary>
        /// <param name="message">Message</param>
        /// <param name="type">Windows log type message</param>
        public void WriteEntry(string message, EventLogEntryType type)
        {
            if (m_consolemode)
            {
                // Tags are padded to the same ten characters as "SERV ERROR", so messages line up
                // in the console.
                string t = "";
                ConsoleColor cc = Console.ForegroundColor;
                if (type == EventLogEntryType.Information) 
                {
                    t = "SERV INFO ";
                }
                else if (type == EventLogEntryType.Error) 
                {
                    t = "SERV ERROR";
                }
                else if (type == EventLogEntryType.Warning)
                {
                    t = "SERV WARN ";
                }
                else
                {
                    // Other types, such as audit entries, get this tag, but no branch below prints
                    // them, so they reach only the event log.
                    t = "*****";
                }

                if (type == EventLogEntryType.Information)
                {

                    Console.ForegroundColor =  ConsoleColor.DarkGray;
                    Console.WriteLine("[" + DateTime.Now.ToString() + "] " + t + " - " + message);
                    // The previous console color is put back after each line.
                    Console.ForegroundColor = cc;

                }
                else if (type == EventLogEntryType.Error)
                {
                    Console.ForegroundColor = ConsoleColor.Red;
                    Console.WriteLine("[" + DateTime.Now.ToString() + "] " + t + " - " + message);
                    Console.ForegroundColor = cc;
                }
                else if (type == EventLogEntryType.Warning)
                {
                    Console.ForegroundColor = ConsoleColor.Yellow;
                    Console.WriteLine("[" + DateTime.Now.ToString() + "] " + t + " - " + message);
                    Console.ForegroundColor = cc;
                }

            }
            // The event log is written whether or not console mode is on.
            m_log.WriteEntry(message, type, m_eventID);
        }

        /// <summary>
        /// Write logs entries and send email
        /// </summary>
        /// <param name="message">Log message</param>
        /// <param name="type">Windows log type message</param>
        public void WriteEntryWithEmail(string message, EventLogEntryType type)
        {
            // The entry is logged before the mail is tried, so it is kept even when sending fails.
            WriteEntry(message, type);

            MailMessage mailMessage = null;
            try
            {


                mailMessage = new MailMessage();
                MailAddress mto = new MailAddress("operator.one@mail.example");
                MailAddress mfrom = new MailAddress("notifications@mail.example");
                MailAddress mcopyto = new MailAddress("operator.two@mail.example");

                mailMessage.Priority = System.Net.Mail.MailPriority.High;
                mailMessage.Subject = "SelriVo Server";
                mailMessage.To.Add(mto);
                mailMessage.To.Add(mcopyto);
                mailMessage.From = mfrom;

                //no default in this encoding
                mailMessage.BodyEncoding = System.Text.Encoding.UTF8;
                mailMessage.SubjectEncoding = System.Text.Encoding.UTF8;
                mailMessage.HeadersEncoding = System.Text.Encoding.UTF8;


                mailMessage.IsBodyHtml = true;

                // If the resource is missing the stream is null and the reader throws; the catch
                // then ends the method with no mail sent.
                StreamReader sr = new StreamReader(Assembly.GetExecutingAssembly().GetManifestResourceStream("SelriVo.Runtime.Html.GenericEmail.html"));
                mailMessage.IsBodyHtml = true;
                string s = sr.ReadToEnd();
                string type_msg = "";
                if (type == EventLogEntryType.Warning)
                {
                    type_msg = "Warning";
                }
                else if (type == EventLogEntryType.Error)
                {
                    type_msg = "Errore";
                }
                else
                {
                    type_msg = "Messaggio";
                }
                s = s.Replace("{%Body%}", "Notifica dal Server");
                s = s.Replace("{%message%}", message);
                s = s.Replace("{%MessageType%}", type_msg);
                // Only the time of day is inserted, not the date.
                s = s.Replace("{%DateTime%}", DateTime.Now.ToLongTimeString());
                mailMessage.Body = s;
                sr.Close();

                // Plain SMTP on the local host, port 25, without SSL or default credentials,
                // waiting up to 60 seconds.
                SmtpClient smtpClient = new SmtpClient();
                smtpClient.Host = "localhost";
                smtpClient.DeliveryMethod = SmtpDeliveryMethod.Network;
                smtpClient.UseDefaultCredentials = false;

                smtpClient.Timeout = 60000;
                smtpClient.Port = 25;
                smtpClient.EnableSsl = false;
                smtpClient.Send(mailMessage);


                // The caller is held for two more seconds after the send.
                System.Threading.Thread.Sleep(2000);

            }
            catch
            {
                // Any failure ends the method quietly, and the finally block still disposes the
                // message.
                return;

            }
            finally
            {
                if (mailMessage != null)
                {
                    mailMessage.Dispose();
                }
            }
           
        }

        /// <summary>
        /// Keeps the head and the tail around "..."; with maxlen 10, "abcdefghijklmnopqrst" (20
        /// characters) takes (10-3)/2 = 3 head characters and 10/2 = 5 tail characters, giving
        /// "abc...pqrst".
        /// </summary>
        public string ReduceLen(string itemid, int maxlen)
        {
            if (itemid.Length <= maxlen)
            {
                return itemid;
            }
            else
            {
                return itemid.Substring(0, ((maxlen - 3) / 2)) + "..." + itemid.Substring(itemid.Length - (maxlen / 2));
            }
        }

        /// <summary>
        /// Returns the windows log list of events
        /// </summary>
        public EventLogEntryCollection GetEntries()
        {
            // Returns the entries of the whole "SEEvents" log, not only those from this source.
            return m_log.Entries;
        }

        internal void Clear()
        {
            if (m_log != null)
            {
                // Removes every entry in the log, including those written by other sources.
                m_log.Clear();
            }
        }
    }
}
