using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Mail;
using Scada.Server.Alarms;
using Scada.Server.Configuration;
using Scada.Server.Services;
using Scada.Server.Configurations;
using Scada.Server.NameSpace;
using Scada.Server.Security;
using SelriVo.DataLogger;
using SelriVo.Framework;
using SelriVo.IO.OPCNet;
using SelriVo.Runtime;

namespace Scada.Server
{
    /// <summary>
    /// State shared by every client session of the server: plants, licences, users, alarms, logs,
    /// data logger and the OPCNet item server. Boot loads it from the files beside the program.
    /// </summary>
    internal static class Server
    {
        public static string StartupPath;
        public static string Name = "SelriVo Server";

        public static readonly object Syncro = new object();
        public static readonly object m_AlarmThreadSyncro = new object();

        public static List<Session> Sessions = new List<Session>();
        public static PlantsList PlantsList = new PlantsList();
        public static LicenseList LicenseList = new LicenseList();
        public static AccessPolicy AccessPolicy = new AccessPolicy();
        public static Dictionary<string, AlarmDispatcher> AlarmsList = new Dictionary<string, AlarmDispatcher>();
        public static TrendEngine DataLogger;
        public static OPCNetServer OPCNetServer;
        public static Logs.Logs Logs;
        public static FrameworkEngine Framework = new FrameworkEngine();
        public static ModbusSlaveService ModbusSlave;

        /// <summary>
        /// Loads the server files and starts the item server. Each file that can't be read is told on
        /// the console and the rest goes on, as the console messages of the resources imply.
        /// </summary>
        public static void Boot(string startupPath)
        {
            StartupPath = startupPath;
            var log = Program.WindowsLog;
            try { PlantsList = PlantsList.Load(Files.PlantListFullFileName); }
            catch (Exception e) { log.WriteEntry(Resources.ERROR_CONSOLE_CANNOTOPENPLANTS + " " + e.Message, System.Diagnostics.EventLogEntryType.Error); }
            try { LicenseList = LicenseList.Load(Files.LicenseListFullFileName); }
            catch (Exception e) { log.WriteEntry(Resources.ERROR_CONSOLE_CANNOTOPENLICENSES + " " + e.Message, System.Diagnostics.EventLogEntryType.Error); }
            try { AccessPolicy = AccessPolicy.Load(Files.UsersFullFileName); }
            catch (Exception e) { log.WriteEntry(Resources.ERROR_CONSOLE_CANNOTOPENACCESSPOLICY + " " + e.Message, System.Diagnostics.EventLogEntryType.Error); }
            try { Logs = new Logs.Logs(Files.AlarmsAndEventsDataBaseFullFileName()); }
            catch (Exception e) { log.WriteEntry(Resources.ERROR_CONSOLE_CANNOTOPENLOGDB + " " + e.Message, System.Diagnostics.EventLogEntryType.Error); }

            OPCNetServer = new OPCNetServer();
            try { OPCNetServer.LoadChannelConfiguration(Files.ChannelsFullFileName); }
            catch (Exception e) { log.WriteEntry(Resources.ERROR_CONSOLE_CANNOTOPENCHANNELS + " " + e.Message, System.Diagnostics.EventLogEntryType.Error); }
            try { DataLogger = new TrendEngine(Files.DataLoggerDataBaseFullFileName(), OPCNetServer); }
            catch (Exception e) { log.WriteEntry(Resources.ERROR_CONSOLE_CANNOTOPENDATALOGGER + " " + e.Message, System.Diagnostics.EventLogEntryType.Error); }
            foreach (PlantDescriptor plant in PlantsList.Plants)
                LoadPlant(plant);
            if (DataLogger != null) DataLogger.Play();
            OPCNetServer.Start();
            if (File.Exists(Files.ModbusSlaveServiceFullFileName))
            {
                try { ModbusSlave = new ModbusSlaveService(ModbusSlaveServiceConfiguration.Load(Files.ModbusSlaveServiceFullFileName), OPCNetServer); }
                catch (Exception e) { log.WriteEntry(Resources.ERROR_CONSOLE_CANNOTOPENMODBUS + " " + e.Message, System.Diagnostics.EventLogEntryType.Error); }
            }
            m_pollingThread = new System.Threading.Thread(Polling) { IsBackground = true, Name = "Alarms" };
            m_pollingThread.Start();
        }

        /// <summary>
        /// Loads (or loads again) what a plant runs on: its namespace and communication tasks, its
        /// script context (which owns the memory of the plant's virtual channels), its trends and
        /// its alarms.
        /// </summary>
        static void LoadPlant(PlantDescriptor plant)
        {
            var log = Program.WindowsLog;
            if (!OPCNetServer.ReloadNamespace(plant.ApplicationName, Files.NamespaceFullFileName(plant.ApplicationName)))
                log.WriteEntry(Resources.ERROR_CONSOLE_CANNOTOPENNAMESPACE + " " + plant.ApplicationName, System.Diagnostics.EventLogEntryType.Error);
            OPCNetServer.AddComunicationTasks(plant.ApplicationName, Files.ComunicationTaskFileName(plant.ApplicationName));
            // The plant's script context owns the memory of the virtual channels whose Source is the plant.
            Framework.RemoveContext(plant.ApplicationName);
            Context context = Framework.AddContext(plant.ApplicationName);
            OPCNetServer.AttachVirtualMemory(plant.ApplicationName, context.VirtualMemory.m_memory);
            if (File.Exists(Files.ScriptFileName(plant.ApplicationName)))
            {
                string results;
                if (context.CompileAndRunScript(File.ReadAllText(Files.ScriptFileName(plant.ApplicationName)), out results))
                    log.WriteEntry(Resources.MESSAGE_SCRIPTCOMPILEDSUCCESSFULLY + " " + plant.ApplicationName, System.Diagnostics.EventLogEntryType.Information);
                else
                    log.WriteEntry(Resources.ERROR_CONSOLE_CANNOTCOMPILESCRIPT + " " + plant.ApplicationName + Environment.NewLine + results, System.Diagnostics.EventLogEntryType.Error);
            }
            if (DataLogger != null && File.Exists(Files.DataLoggerConfigurationFullFileName(plant.ApplicationName)))
            {
                try
                {
                    lock (DataLogger.DBSyncro)
                        foreach (Trend trend in DataLogger.Trends.Where(t => t.TrendID == plant.ApplicationName).ToArray())
                            DataLogger.RemoveNoLockTrend(plant.ApplicationName, trend);
                    foreach (Trend trend in TrendsNamespace.Load(Files.DataLoggerConfigurationFullFileName(plant.ApplicationName)).Trends)
                        DataLogger.AddTrend(plant.ApplicationName, trend);
                }
                catch (Exception e) { log.WriteEntry(Resources.ERROR_CONSOLE_CANNOTOPENDATALOGGER + " " + e.Message, System.Diagnostics.EventLogEntryType.Error); }
            }
            try
            {
                AlarmDispatcher ad = File.Exists(Files.AlarmsFileName(plant.ApplicationName)) ? AlarmDispatcher.Load(Files.AlarmsFileName(plant.ApplicationName)) : new AlarmDispatcher();
                ad.PlantName = plant.ApplicationName;
                ad.PlantApplicationName = plant.ApplicationName;
                ad.PlantDescription = plant.Name;
                AlarmDispatcher old;
                if (AlarmsList.TryGetValue(plant.ApplicationName, out old) && old.OPCNetGroup != null)
                    OPCNetServer.RemoveGroup(old.Handle);
                AlarmsList[plant.ApplicationName] = ad;
            }
            catch (Exception e) { log.WriteEntry(Resources.ERROR_CONSOLE_CANNOTOPENALARMS + " " + e.Message, System.Diagnostics.EventLogEntryType.Error); }
        }

        /// <summary>Reloads the plant list and the plant's files after a configuration upload.</summary>
        public static bool ReloadPlant(string plantname)
        {
            lock (m_AlarmThreadSyncro)
                lock (Syncro)
                {
                    try { PlantsList = PlantsList.Load(Files.PlantListFullFileName); }
                    catch { return false; }
                    PlantDescriptor plant = PlantsList.GetPlant(plantname);
                    if (plant == null) return false;
                    LoadPlant(plant);
                    Logs.AddEvent(Resources.EVENT_UPDATEPLANT, Scada.Server.Logs.Logs.EventCategories.System, plant.ApplicationName, plant.Name, null);
                    return true;
                }
        }

        static System.Threading.Thread m_pollingThread;
        static volatile bool m_stop;

        /// <summary>
        /// Once a second: closes the expired sessions, brings each plant's alarms up to date from
        /// their items (CheckState), logs and notifies the alarms that went on, sends the queued
        /// messages, ends a maintenance period and saves the alarm state when it changed.
        /// </summary>
        static void Polling()
        {
            while (!m_stop)
            {
                lock (Syncro)
                    foreach (Session expired in Sessions.Where(x => x.IsExpired()).ToArray())
                    {
                        expired.Close();
                        Sessions.Remove(expired);
                        try { expired.AbortChannel(); } catch { }
                    }
                lock (m_AlarmThreadSyncro)
                    foreach (AlarmDispatcher ad in AlarmsList.Values)
                    {
                        try { CheckAlarms(ad); }
                        catch (Exception e) { Program.WindowsLog.WriteEntry(e.Message, System.Diagnostics.EventLogEntryType.Error); }
                    }
                System.Threading.Thread.Sleep(1000);
            }
        }

        static void CheckAlarms(AlarmDispatcher ad)
        {
            PlantDescriptor plant = PlantsList.GetPlant(ad.PlantName);
            if (ad.OPCNetGroup == null)
            {
                int handle;
                ad.OPCNetGroup = OPCNetServer.AddGroup("Alarms_" + ad.PlantName, ad.PollingTime, 0, out handle);
                ad.Handle = handle;
                foreach (Alarm a in ad.Alarms)
                {
                    a.Dispatcher = ad;
                    a.OPCNetItem = new OPCNetItem(a.Tag, a.Handle);
                    a.OPCNetItem.Active = true;
                }
                ad.OPCNetGroup.AddItems(ad.Alarms.Select(a => a.OPCNetItem).ToArray());
                ad.OPCNetGroup.Active = true;
                ad.LoadState();
                Logs.AddEvent(Resources.EVENT_ALARMSERVERPLANTLOAD, Scada.Server.Logs.Logs.EventCategories.Alarms, ad.PlantName, ad.PlantDescription, null);
            }
            if (ad.DisableNotificationTemporary && DateTime.Now - ad.StartDisableNotificationTemporary > ad.IntervalDisableNotificationTemporary)
            {
                ad.DisableNotificationTemporary = false;
                if (plant != null) plant.Maintenance = false;
                Logs.AddEvent(Resources.EVENT_ALARMNOTIFICATIONENABLED, Scada.Server.Logs.Logs.EventCategories.System, ad.PlantName, ad.PlantDescription, null);
            }
            LicenseDescriptor license = LicenseList.GetLicense(plant != null ? plant.LicenseName : "");
            foreach (Alarm a in ad.Alarms)
            {
                a.ErrorMode = a.OPCNetItem.Created != OPCNetCreateResults.Success;
                a.Value = a.OPCNetItem.Value;
                a.Quality = a.OPCNetItem.Quality;
                a.Timestamp = a.OPCNetItem.Timestamp;
                if (a.Value == null && !a.IsComunicationTestAlarm()) continue;
                a.CheckState(ad);
                if (!a.State || a.Notified || a.Duration.TotalSeconds < a.DurationFilter) continue;
                a.Notified = true;
                a.Trigger = true;
                ad.StateChanged = true;
                Logs.AddAlarm(a, Scada.Server.Logs.Logs.AlarmOperations.SetAlarm, "", ad.PlantName, ad.PlantDescription);
                if (!a.EnableNotify || !ad.EnableNotify || ad.DisableNotificationTemporary) continue;
                foreach (Recipient r in ad.GetRecipients(a).Where(r => (byte)a.NotifySecurityCategory >= (byte)r.NotifySecurityCategory))
                {
                    if (r.Email != "" && a.EmailNotify && ad.EmailNotify)
                        ad.ExtraMessages.Enqueue(new EmailAlarmMessage(r.Email, ad.FromEmail, ad.smtpServer, ad.smtpUsername, ad.smtpPassword, r.Name, a.StateTimestamp, a.Tag, ad.smtpPort, ad.smtpUseSSL) { Subject = a.Subject, Body = a.Description, Location = ad.PlantDescription });
                    if (r.TelephoneNumber != "" && a.SMSNotify && ad.SMSNotify && license.SMSEnabled)
                        ad.ExtraMessages.Enqueue(new SMSMessage(r.TelephoneNumber, r.Name, ad.smtpServer, ad.FromEmail, ad.smtpUsername, ad.smtpPassword, a.StateTimestamp, a.Tag) { Subject = a.Subject, Body = a.Description, Location = ad.PlantDescription });
                }
            }
            while (ad.ExtraMessages.Count > 0)
            {
                Message m = ad.ExtraMessages.Dequeue();
                string error;
                if (m is EmailAlarmMessage)
                {
                    bool sent = EmailSender.SendAlarmEmail((EmailAlarmMessage)m, out error);
                    if (sent) ad.TotalEmailSent++;
                    Logs.AddEvent(string.Format(sent ? Resources.EVENT_ALARMEMAILNOTIFIED : Resources.EVENT_ALARM_CANNOTEMAILNOTIFIED, m.RecipientName, m.Source, error), Scada.Server.Logs.Logs.EventCategories.Alarms, ad.PlantName, ad.PlantDescription, null);
                }
                else if (m is SMSMessage && ad.TotalMonthSMSSent < license.SMSperMonth)
                {
                    bool sent;
                    try { sent = SMSSender.Send((SMSMessage)m, out error); }
                    catch (Exception e) { sent = false; error = e.Message; }
                    if (sent) { ad.TotalSMSSent++; ad.TotalMonthSMSSent++; }
                    Logs.AddEvent(string.Format(sent ? Resources.EVENT_ALARMSMSNOTIFIED : Resources.EVENT_ALARM_CANNOTSMSNOTIFIED, m.RecipientName, m.Source, error), Scada.Server.Logs.Logs.EventCategories.Alarms, ad.PlantName, ad.PlantDescription, null);
                }
            }
            if (ad.StateChanged)
            {
                ad.StateChanged = false;
                ad.SaveState();
            }
        }

        public static void Shutdown()
        {
            m_stop = true;
            if (m_pollingThread != null) m_pollingThread.Join(5000);
            lock (Syncro)
            {
                foreach (Session s in Sessions.ToArray()) s.Close();
                Sessions.Clear();
            }
            Framework.Dispose();
            if (DataLogger != null) DataLogger.Stop();
            if (ModbusSlave != null) ModbusSlave.Close();
            if (OPCNetServer != null) OPCNetServer.Close();
            if (Logs != null) Logs.Close();
        }

        public static void AddSession(Session session)
        {
            lock (Syncro) Sessions.Add(session);
        }

        public static void RemoveSession(Session session)
        {
            lock (Syncro) Sessions.Remove(session);
        }

        public static int PlantSessions(string plantname)
        {
            lock (Syncro) return Sessions.Count(s => s.Plant != null && s.Plant.ApplicationName == plantname);
        }

        public static PlantDescriptor OpenPlant(string plantname)
        {
            lock (Syncro)
            {
                PlantDescriptor plant = PlantsList.GetPlant(plantname);
                if (plant != null) plant.ClientReference++;
                return plant;
            }
        }

        public static void ClosePlant(string plantname)
        {
            PlantDescriptor plant = PlantsList.GetPlant(plantname);
            if (plant != null && plant.ClientReference > 0) plant.ClientReference--;
        }

        public static bool ClosePlantSyncro(string plantname)
        {
            lock (Syncro) ClosePlant(plantname);
            return true;
        }

        public static void SavePlantAlarms(string plantname)
        {
            AlarmDispatcher.Save(Files.AlarmsFileName(plantname), AlarmsList[plantname]);
        }

        public static bool SaveAccessPolicy(AccessPolicy policy)
        {
            try
            {
                lock (Syncro) AccessPolicy.Save(Files.UsersFullFileName, policy);
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Finds the user with these credentials (user name without case, password exactly) that
        /// reaches the requested level and, when a plant is given, may open it. Returns a copy.
        /// </summary>
        public static User CheckAuthentication(string username, string password, User.SecurityCategories requestedlevel, string plantname)
        {
            lock (Syncro)
            {
                User user = FindUser(username);
                if (user == null || user.Password != password || user.Category < requestedlevel) return null;
                if (plantname != "" && !user.Plants.Contains(plantname) && !user.Plants.Contains("*")) return null;
                return (User)user.Clone();
            }
        }

        /// <summary>False when the new user name belongs to another user.</summary>
        public static bool ChangeUser(string username, string newusername, string newpassword)
        {
            lock (Syncro)
            {
                User user = FindUser(username);
                User other = FindUser(newusername);
                if (user == null || (other != null && other != user)) return false;
                user.UserName = newusername;
                user.Password = newpassword;
                user.CredentialsStartDate = DateTime.Now;
                user.ForceExpired = false;
                return true;
            }
        }

        /// <summary>
        /// The user administration calls return false with operationFailed false when the user
        /// doesn't exist, and with operationFailed true when the users file can't be written.
        /// CreateUser sets operationFailed when the user name is taken (ScadaServices answers
        /// Duplicated).
        /// </summary>
        public static bool CreateUser(UserDescriptor2 descriptor, out bool operationFailed)
        {
            lock (Syncro)
            {
                operationFailed = FindUser(descriptor.UserName) != null;
                if (operationFailed) return false;
                User user = new User();
                Copy(descriptor, user);
                user.ID = AccessPolicy.Users.Count == 0 ? 1 : AccessPolicy.Users.Max(u => u.ID) + 1;
                AccessPolicy.Users.Add(user);
                return SaveAccessPolicy(AccessPolicy);
            }
        }

        public static bool UpdateUser(UserDescriptor2 descriptor, out bool operationFailed)
        {
            lock (Syncro)
            {
                operationFailed = false;
                User user = AccessPolicy.Users.FirstOrDefault(u => u.ID == descriptor.ID) ?? FindUser(descriptor.UserName);
                if (user == null) return false;
                Copy(descriptor, user);
                return Saved(out operationFailed);
            }
        }

        public static bool DeleteUser(string username, out bool operationFailed)
        {
            lock (Syncro)
            {
                operationFailed = false;
                User user = FindUser(username);
                if (user == null) return false;
                AccessPolicy.Users.Remove(user);
                return Saved(out operationFailed);
            }
        }

        /// <summary>The temporary password must be changed at the next login.</summary>
        public static bool ResetUserPassword(string username, string tempPassword, out bool operationFailed)
        {
            lock (Syncro)
            {
                operationFailed = false;
                User user = FindUser(username);
                if (user == null) return false;
                user.Password = tempPassword;
                user.ForceExpired = true;
                return Saved(out operationFailed);
            }
        }

        /// <summary>Mails the user his credentials, through the SMTP server of the host.</summary>
        public static bool RemindAccountUser(string username, out bool operationFailed)
        {
            User user;
            lock (Syncro) user = FindUser(username);
            operationFailed = false;
            if (user == null) return false;
            try
            {
                using (MailMessage message = new MailMessage("notifications@mail.example", user.Email, Name, string.Format(Resources.MESSAGE_REMIND_CREDENTIAL, user.Name, user.UserName, user.Password)))
                    new SmtpClient("localhost", 25).Send(message);
                return true;
            }
            catch
            {
                operationFailed = true;
                return false;
            }
        }

        private static User FindUser(string username)
        {
            return AccessPolicy.Users.FirstOrDefault(u => string.Equals(u.UserName, username, StringComparison.OrdinalIgnoreCase));
        }

        private static bool Saved(out bool operationFailed)
        {
            operationFailed = !SaveAccessPolicy(AccessPolicy);
            return !operationFailed;
        }

        private static void Copy(UserDescriptor2 d, User u)
        {
            u.Name = d.Name; u.UserName = d.UserName; u.Password = d.Password; u.Category = d.Level;
            u.CanChangeCredential = d.CanChangeCredential; u.CanCreateUsers = d.CanCreateUsers;
            u.CanExpired = d.CanExpired; u.ExpiredDays = d.ExpiredDays; u.ForceExpired = d.ForceExpired;
            u.ClientTimeout = d.ClientTimeout; u.Email = d.Email; u.PhoneNumber = d.PhoneNumber;
            if (d.CredentialsStartDate != DateTime.MinValue) u.CredentialsStartDate = d.CredentialsStartDate;
            if (d.Plants != null) u.Plants = d.Plants.ToList();
        }
    }
}
