using SelriVo.Historian.Resources;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.ServiceModel;
using System.Timers;
namespace SelriVo.Historian
{
    class DBHistorianEngine
    {
        enum States
        {
            OPEN_DB,
            CONNECT_TO_FBENGINE,

            WAITFORCONNECT_TO_LOCALENGINE,
            READ_FROM_FBENGINE,
            STORE_DB,
            CLOSE,
            DELAY,
            WAIT_FOR_CLOSE
        }
        /*#######################################################################################
         CLASS MEMBERS
        #######################################################################################*/
        HistorianDataTable m_configuration;
        object m_locker = new object();
        int m_loopms = 5000;
        int m_readAgainNoDataDelaysec = 15;
        int m_reconnectDelaysec = 20;
        System.Timers.Timer scheduleTimer;
        System.Timers.Timer backupTimer;
        bool m_dbopen;
        int m_totalcolumns;
        UInt64 m_totalrecords;
        SqlConnection m_connection;
        SqlCommand m_insertcommand;
        string m_insertcommandText;
        DateTime m_lastbackupcheck;

        DBDiagnostic m_DBDiagnostic;

        SelriVo.Historian.HistorianServiceClient.HistorianServiceClient m_serviceclient;
     
        States m_state;
        States m_nextstateAfterDelay;
        int m_programDelay;
        Queue<SampleCache> m_cache;
        /*#######################################################################################
         CLASS CONSTRUCTOR
        #######################################################################################*/
        public DBHistorianEngine(HistorianDataTable config)
        {
            m_configuration = config;
            m_cache = new Queue<SampleCache>();
        }
        /*#######################################################################################
         GET HISTORIAN NAME
        #######################################################################################*/
        public string GetHistorianName()
        {
            if (m_configuration != null)
                return m_configuration.Name;
            return "";
        }
        /*#######################################################################################
         START HISTORIAN
        #######################################################################################*/
        public void Start()
        {
            // Select loop cycle time
            if (m_configuration.SampleAvgTime < 60) 
            {
                m_loopms = 1000;
                m_readAgainNoDataDelaysec = 5;
                m_reconnectDelaysec = 5;
               
            }
            else if (m_configuration.SampleAvgTime < 300)
            {
                m_loopms = 5000;
                m_readAgainNoDataDelaysec = 15;
                m_reconnectDelaysec = 20;
            } 
            else if (m_configuration.SampleAvgTime >= 300)
            {
                m_loopms = 7000;
                m_readAgainNoDataDelaysec = 30;
                m_reconnectDelaysec = 40;
            }
            else
            {
                m_loopms = 10000;
                m_readAgainNoDataDelaysec = 45;
                m_reconnectDelaysec = 60;
            }

            // Create diagnostic
            m_DBDiagnostic = new DBDiagnostic();


            //START SCHEDULE TIMER            
            scheduleTimer = new System.Timers.Timer(m_loopms);
            scheduleTimer.AutoReset = true;
            scheduleTimer.Elapsed += Schedule;

            // Start backup timer
            m_lastbackupcheck = DateTime.Now;
            if (m_configuration.DBBackupEnabled)
            {
                backupTimer = new System.Timers.Timer(TimeSpan.FromHours(1).TotalMilliseconds);
                backupTimer.AutoReset = true;
                backupTimer.Elapsed += BackupTimer_Elapsed;
                backupTimer.Start();
                BackupDB("Start Backup.bak");
            }

            // Write message in event-log
            HistorianLibrary.AddEvent(String.Format(Resources.Strings.MESSAGE_DBENGINE_STARTED, m_configuration.Name, m_configuration.Description));

            // Start
            Schedule(null, null);
            scheduleTimer.Start();
        }
        /*#######################################################################################
         STOP HISTORIAN
        #######################################################################################*/
        public void Stop()
        {
            lock (m_locker)
            {
                if (scheduleTimer != null)
                    scheduleTimer.Stop();
                m_state = States.CLOSE;
            }
            Schedule(null, null);

            // Write message in event-log
            HistorianLibrary.AddEvent(String.Format(Resources.Strings.MESSAGE_DBENGINE_STOP, m_configuration.Name, m_configuration.Description));
        }
        /*#######################################################################################
         ADD SAMPLE TO DB
        #######################################################################################*/
        public bool AddSample(string columns, SampleCache sample)
        {
            lock (m_locker)
            {
                if (m_configuration.OnlyOpenDatabase == true)
                {
                    SampleCache newsample = new SampleCache();
                    newsample.TimeStamp = sample.TimeStamp;
                    newsample.V = new double[m_totalcolumns];
                    string[] columns_split = columns.Split(',');

                    if (columns_split.Length == sample.V.Length)
                    {
                        bool nameexists = false;
                        for (int i = 0; i < m_totalcolumns; i++)
                        {
                            // Cerco se nome dello sample è nella configurazione tabella
                            for (int j = 0; j < columns_split.Length; j++)
                            {
                                if (m_configuration.GetColumnName(i).ToLower() == columns_split[j].Trim().ToLower())
                                {
                                    newsample.V[i] = sample.V[j];
                                    nameexists = true;
                                    break;
                                }
                            }
                            if (!nameexists)
                                newsample.V[i] = 0.0;
                        }
                        // Aggiunge campio alla cache
                        m_cache.Enqueue(newsample);
                        return true;
                    }
                }
            }
            return false;
        }
        /*#######################################################################################
         SCHEDULE TIMER
        #######################################################################################*/
        private void Schedule(object sender, ElapsedEventArgs e)
        {
            // If lock prev thread
            if (System.Threading.Monitor.TryEnter(m_locker))
            {
                try
                {
                // -----------
                switch (m_state)
                {
                    /*
                     OPEN_DB
                --------------------------------------------------------------------------------*/
                    case States.OPEN_DB:
                        System.Console.WriteLine("HistorianDBEngine:" + m_state.ToString());

                        string error;
                        if (OpenDB(out error))
                        {
                            // Success connection, next step wait FB Connection
                            if (m_configuration.OnlyOpenDatabase == false) 
                                m_state = States.CONNECT_TO_FBENGINE;
                            else
                                m_state = States.WAIT_FOR_CLOSE;
                            
                            HistorianLibrary.AddEvent(String.Format(Resources.Strings.MESSAGE_DB_CONNECTED, 
                                m_configuration.Name, 
                                m_configuration.DBName,
                                m_totalrecords));
                        }
                        else
                        {
                            // Delay reconnect other time
                            Schedule_StartDelay(TimeSpan.FromSeconds(m_reconnectDelaysec), States.OPEN_DB);
                            HistorianLibrary.AddEvent(String.Format(Resources.Strings.MESSAGE_DB_CONNECTEDFAILED + " " + error,
                                m_configuration.Name,
                                m_configuration.DBName), System.Diagnostics.EventLogEntryType.Error);
                        }
                        break;
                    /*
                     CONNECT_TO_SERVICE
                --------------------------------------------------------------------------------*/
                    case States.CONNECT_TO_FBENGINE:
                        System.Console.WriteLine("HistorianDBEngine:" + m_state.ToString());

                        // Connect to service
                        if (ConnectToService() == true)
                        {
                            HistorianLibrary.AddEvent(String.Format(Resources.Strings.MESSAGE_SERVICE_CONNECTED, m_configuration.Name, m_configuration.ServiceEndPoint));
                            m_state = States.READ_FROM_FBENGINE;
                        }
                        else
                        {
                            HistorianLibrary.AddEvent(String.Format(Resources.Strings.MESSAGE_SERVICE_CONNECTEDFAILED, m_configuration.Name, m_configuration.ServiceEndPoint), System.Diagnostics.EventLogEntryType.Error);

                            Schedule_StartDelay(TimeSpan.FromSeconds(m_reconnectDelaysec), States.CONNECT_TO_FBENGINE);
                        }
                        break;
                    /*
                     STATE : READ_FROM_FBENGINE
                --------------------------------------------------------------------------------*/
                    case States.READ_FROM_FBENGINE:

                        if (IsDBOpen()) // DB open
                        {
                            if (IsServiceConnected()) // Check if connected
                            {
                                try
                                {
                                     SampleCache sample;
                                    // Read sample from FB
                                    SelriVo.Historian.HistorianServiceClient.HistorianServiceResult result = m_serviceclient.Pop(m_configuration.ComunicationTask.TaskID, m_DBDiagnostic, out sample);

                                    if (result == SelriVo.Historian.HistorianServiceClient.HistorianServiceResult.SuccessDataExists)
                                    {
                                        SampleCache mysample = new SampleCache();
                                        mysample.TimeStamp = sample.TimeStamp;
                                        mysample.V = sample.V;
                                        // Put in cache
                                        m_cache.Enqueue(mysample);

                                        // if cached samples are more than cachesamples store to DB
                                        if (m_cache.Count >= m_configuration.CacheSamples)
                                        {
                                            StoreSamples();
                                        }
                                    }
                                    else if (result == SelriVo.Historian.HistorianServiceClient.HistorianServiceResult.SuccessNoData)
                                    {
                                        Schedule_StartDelay(TimeSpan.FromSeconds(m_readAgainNoDataDelaysec), States.READ_FROM_FBENGINE);
                                    }
                                    else
                                    {
                                        Schedule_StartDelay(TimeSpan.FromSeconds(m_readAgainNoDataDelaysec), States.CONNECT_TO_FBENGINE);
                                    }

                                }
                                catch (Exception)
                                {
                                    HistorianLibrary.AddEvent(String.Format(Resources.Strings.MESSAGE_SERVICE_DISCONNECTEDFROMFB, m_configuration.Name, m_configuration.ServiceEndPoint), System.Diagnostics.EventLogEntryType.Error);

                                    Schedule_StartDelay(TimeSpan.FromSeconds(m_reconnectDelaysec), States.CONNECT_TO_FBENGINE);
                                } 
                            }
                            else
                            {
                                HistorianLibrary.AddEvent(String.Format(Resources.Strings.MESSAGE_SERVICE_DISCONNECTEDFROMFB, m_configuration.Name, m_configuration.ServiceEndPoint), System.Diagnostics.EventLogEntryType.Error);
                                Schedule_StartDelay(TimeSpan.FromSeconds(m_reconnectDelaysec), States.CONNECT_TO_FBENGINE);
                            }

                        }
                        else // if disconnected from DB
                        {
                            HistorianLibrary.AddEvent(String.Format(Resources.Strings.MESSAGE_SERVICE_DISCONNECTEDFROMDB, m_configuration.Name, m_configuration.DBName), System.Diagnostics.EventLogEntryType.Error);
                            System.Console.WriteLine("HistorianDBEngine:Disconnected from DB");
                            Schedule_StartDelay(TimeSpan.FromSeconds(m_reconnectDelaysec), States.OPEN_DB);
                        }
                        break;
                    /*
                     STATE : DELAY
                    --------------------------------------------------------------------------------*/
                    case States.DELAY:
                        m_programDelay--;
                        if (m_programDelay <= 0)
                        {
                            m_state = m_nextstateAfterDelay;
                        }
                        break;
                    /*
                     STATE : WAIT_FOR_CLOSE
                    --------------------------------------------------------------------------------*/
                    case States.WAIT_FOR_CLOSE:
                        if (IsDBOpen()) // DB open
                        {
                            // if cached samples are more than cachesamples store to DB
                            if (m_cache.Count >= m_configuration.CacheSamples)
                            {
                                StoreSamples();
                            }
                            Schedule_StartDelay(TimeSpan.FromSeconds(m_reconnectDelaysec), States.WAIT_FOR_CLOSE);
                        }
                        else // if disconnected from DB
                        {
                            HistorianLibrary.AddEvent(String.Format(Resources.Strings.MESSAGE_SERVICE_DISCONNECTEDFROMDB, m_configuration.Name, m_configuration.DBName), System.Diagnostics.EventLogEntryType.Error);
                            System.Console.WriteLine("HistorianDBEngine:Disconnected from DB");
                            Schedule_StartDelay(TimeSpan.FromSeconds(m_reconnectDelaysec), States.OPEN_DB); // aspetta prima di riconnettersi al DB
                        }
                        break;
                    /*
                     STATE : CLOSE
                    --------------------------------------------------------------------------------*/
                    case States.CLOSE:
                        // Close open DB (if is open)
                        if (CloseDB())
                        {
                            HistorianLibrary.AddEvent(String.Format(Resources.Strings.MESSAGE_DB_CLOSED, m_configuration.Name, m_configuration.DBName));
                        }
                        else
                        {
                            HistorianLibrary.AddEvent(String.Format(Resources.Strings.MESSAGE_DB_CLOSEDFAILED, m_configuration.Name, m_configuration.DBName), System.Diagnostics.EventLogEntryType.Error);
                        }
                        // close connection
                        DisconnectFromService();
                        break;
                }
                }
                finally
                {
                    // Exit from lock
                    System.Threading.Monitor.Exit(m_locker);
                }
            }
        }
        /*#######################################################################################
         COMMON UTILITY FUNCTIONS FOR SCHEDULE TIMER
        #######################################################################################*/
        bool IsDBOpen()
        {
            if (m_connection != null)
                if (m_connection.State == ConnectionState.Open && m_dbopen == true)
                {
                    return true;
                }
            return false;
        }
        bool IsServiceConnected()
        {
            if (m_serviceclient.State == CommunicationState.Opened)
                return true;

            return false;
        }
        void DisconnectFromService()
        {
            if (m_serviceclient != null)
            {
                try { m_serviceclient.Close(); }
                catch { }
            }
        }
        bool ConnectToService()
        {
            // Close prev connection
            if (m_serviceclient != null)
            {
                try { m_serviceclient.Close(); }
                catch { m_serviceclient.Abort(); }
            }

            // Connect to service
            try
            {
                string endpoint;
                if (m_configuration.ServiceEndPoint == null || m_configuration.ServiceEndPoint == "")
                    endpoint = HistorianLibrary.Configuration.ListenServiceEndPoint;
                else
                    endpoint = m_configuration.ServiceEndPoint;

                var binding = new BasicHttpBinding();
                binding.OpenTimeout = TimeSpan.FromSeconds(20);
                binding.CloseTimeout = TimeSpan.FromSeconds(20);
                binding.ReceiveTimeout = TimeSpan.FromSeconds(20);
                binding.SendTimeout = TimeSpan.FromSeconds(20);

                m_serviceclient = new SelriVo.Historian.HistorianServiceClient.HistorianServiceClient(binding,
                    new EndpointAddress(endpoint));

                m_serviceclient.Open();
                SampleCache sample;
                m_serviceclient.Pop("", m_DBDiagnostic,out sample);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
        void Schedule_StartDelay(TimeSpan delay, States nextstate)
        {
            if (delay.TotalMilliseconds > 0)
            {
                m_state = States.DELAY;
                m_programDelay = (int)(delay.TotalMilliseconds / m_loopms);
                m_nextstateAfterDelay = nextstate;
            }
            else
                m_state = nextstate;
        }
        static string QuoteName(string name)
        {
            return "[" + (name ?? "").Replace("]", "]]") + "]";
        }
        /*#######################################################################################
         OPEN COMMMON DB
        #######################################################################################*/
        public bool OpenDB(out string error)
        {
            error = "";
            try
            {
                // Build sql connection string

                SqlConnectionStringBuilder builder = new SqlConnectionStringBuilder();
                builder.DataSource = m_configuration.DBName;
                builder.IntegratedSecurity = m_configuration.DBIntegratedSecurity;
                builder.UserID = m_configuration.DBUsername;
                builder.Password = m_configuration.DBPassword;
                builder.InitialCatalog = m_configuration.DBCatalog;

                // Close prev connection
                if (m_connection != null)
                    m_connection.Close();
                
                // Create connection
                m_connection = new SqlConnection(builder.ConnectionString);
                m_connection.Open();

                // Get total column
                m_totalcolumns = m_configuration.GetTotalColumns();

                // Create statement to create table
                string createtablestatement = "IF NOT EXISTS (SELECT * FROM sys.tables where [name] = @tablename)" +
                    " CREATE TABLE " + QuoteName(m_configuration.DBTableName) + "" +
                    " ([Id] [int] IDENTITY(1,1) NOT NULL,[Timestamp] [datetime] NOT NULL,";


                for (int i = 0; i < m_totalcolumns; i++)
                {
                    createtablestatement += String.Format(QuoteName(m_configuration.GetColumnName(i)) + " [float] NOT NULL");
                    if (i != m_totalcolumns -1)   
                        createtablestatement += ",";
                    else
                        createtablestatement += ")";
                }

                // Create table
                using (SqlCommand command = new SqlCommand(createtablestatement, m_connection))
                {
                    command.Parameters.AddWithValue("@tablename", m_configuration.DBTableName ?? "");
                    command.ExecuteNonQuery();
                }

                // Create query
                string insertcommandText = "INSERT INTO " + QuoteName(m_configuration.DBTableName) + " ( [Timestamp],";
                for (int i = 0; i < m_totalcolumns; i++)
                {
                    insertcommandText += String.Format(QuoteName(m_configuration.GetColumnName(i)));
                    if (i != m_totalcolumns - 1)
                        insertcommandText += ",";
                }
                insertcommandText += ") VALUES (@Timestamp,";
                for (int i = 0; i < m_totalcolumns; i++)
                {
                    insertcommandText += "@V" + (i + 1).ToString();
                    if (i != m_totalcolumns - 1)
                        insertcommandText += ",";
                }
                insertcommandText += ");";
                m_insertcommandText = insertcommandText;
                // Create insert command
                m_insertcommand = new SqlCommand(m_insertcommandText, m_connection);
                m_insertcommand.Parameters.Add("@Timestamp", SqlDbType.DateTime);
                for (int i = 0; i < m_totalcolumns; i++)
                {
                    m_insertcommand.Parameters.Add("@V" + (i + 1).ToString(), SqlDbType.Float);                   
                }

                // Count total records
                using (SqlCommand command = new SqlCommand(String.Format("SELECT COUNT(*) FROM {0}", QuoteName(m_configuration.DBTableName)), m_connection))
                {
                    m_totalrecords = (UInt64)((int)command.ExecuteScalar());
                }

                // Add diagnostic data
                m_DBDiagnostic.DBSize = (int)m_totalrecords;
                m_DBDiagnostic.DBMaxSamples = m_configuration.MaxSamples;
                m_DBDiagnostic.AvgTime = m_configuration.SampleAvgTime;

                // Check DB size for reduction
                CheckSizeDB();

                m_dbopen = true;
            }		
            catch (Exception ex)
            {
                error = ex.Message;
                m_dbopen = false;

            }
            return m_dbopen;
        }
        /*#######################################################################################
         CLOSE DB
        #######################################################################################*/
        public bool CloseDB()
        {
            try
            {
                if ( m_connection.State == ConnectionState.Open)
                {
                    m_connection.Close();
                    m_dbopen = false;
                    return true;
                }
                return false;
            }
            catch
            {
                m_dbopen = false;
                return false;
            }               
        }
        /*#######################################################################################
         STORE SAMPLE
        #######################################################################################*/
        public bool StoreSamples()
        {
            if (m_dbopen != true)
                return false;

            // Store all cached samples
            while (m_cache.Count > 0)
            {
                SampleCache acsample = m_cache.Peek();

                try
                {
                    m_insertcommand.Parameters["@Timestamp"].Value = acsample.TimeStamp;
                    for (int i = 0; i < m_totalcolumns; i++)
						m_insertcommand.Parameters["@V" + (i + 1).ToString()].Value = acsample.V[i];
                
                    m_insertcommand.ExecuteNonQuery();
                    m_cache.Dequeue();

                    // Count table total entries
                    m_totalrecords++;

                    // Update diagnostic
                    m_DBDiagnostic.DBSize = (int)m_totalrecords;

                }
                catch(Exception)
                {
                    // Kept for the next store only when the connection was lost; a sample the
                    // open database refuses is dropped, else it would block the queue for good.
                    if (m_connection.State == ConnectionState.Open)
                        m_cache.Dequeue();
                    return false;
                }
            }
            return true;
        }
        /*#######################################################################################
         BACKUP TIMER
        #######################################################################################*/
        private void BackupTimer_Elapsed(object sender, ElapsedEventArgs e)
        {
            if (DateTime.Now.Subtract(m_lastbackupcheck).TotalDays >= m_configuration.DBBackupDaysTime)
            {
                lock(m_locker)
                {
                    BackupDB("Backup.bak");
                    m_lastbackupcheck = DateTime.Now;
                }
            }
        }
        /*#######################################################################################
         CHECK SIZE DATABASE
        #######################################################################################*/
        private void CheckSizeDB()
        {
            if (m_configuration.MaxSamples > 0)
            {
                try
                {
                    UInt64 maxrecords = (UInt64)m_configuration.MaxSamples;
                    if (m_totalrecords > maxrecords*1.2) // 20% extraspace
                    {
                        // DELETE 
                        string deletecommandText = @"WITH T
                                             AS (SELECT TOP(" + (m_totalrecords - maxrecords).ToString() + @") *
                                                 FROM   " + QuoteName(m_configuration.DBTableName) + @"
                                                 ORDER  BY Timestamp ASC)
                                        DELETE FROM T ";

                        using (SqlCommand command = new SqlCommand(deletecommandText, m_connection))
                        {
                            HistorianLibrary.AddEvent("Riduzione grandezza DB, eliminazione dati più vecchi.", System.Diagnostics.EventLogEntryType.Warning);
                            command.ExecuteScalar();

                            // Update
                            using (SqlCommand countcommand = new SqlCommand(String.Format("SELECT COUNT(*) FROM {0}", QuoteName(m_configuration.DBTableName)), m_connection))
                            {
                                m_totalrecords = (UInt64)((int)countcommand.ExecuteScalar());
                            }

                            HistorianLibrary.AddEvent("Riduzione grandezza DB riuscita, grandezza attuale:" + m_totalrecords.ToString(), System.Diagnostics.EventLogEntryType.Information);
                        }

                        BackupDB("Extrasize Backup.bak");

                    }

                }
                catch (Exception)
                {

                }

            }

        }
        /*#######################################################################################
         BACKUP FUNCTION
        #######################################################################################*/
        private void BackupDB(string filename)
        {
            if (m_configuration.DBBackupEnabled == false)
                return;

            // Execute sql command
            try
            {
                string server = (m_configuration.DBName ?? "").Replace("\"", "");
                string database = QuoteName(m_configuration.DBCatalog).Replace("\"", "");
                string disk = (m_configuration.DBBackupPath + "\\" + filename).Replace("'", "''").Replace("\"", "");

                // Create batch file process + parameters for backup command
                System.Diagnostics.Process ps = new System.Diagnostics.Process();
                ps.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden;
                ps.StartInfo.FileName = "sqlcmd";
                string auth = m_configuration.DBIntegratedSecurity ? "-E" : "-U \"" + (m_configuration.DBUsername ?? "").Replace("\"", "") + "\" -P \"" + (m_configuration.DBPassword ?? "").Replace("\"", "") + "\"";
                ps.StartInfo.Arguments = "-S \"" + server + "\" " + auth + " -Q \"BACKUP DATABASE " + database + " TO DISK='" + disk + "'\"";
                // Esegue proceso
                if (ps.Start() == true)
                    HistorianLibrary.AddEvent("Backup DB effettuato su file " + m_configuration.DBBackupPath + "\\" + filename, System.Diagnostics.EventLogEntryType.Information);
                else
                    HistorianLibrary.AddEvent("Impossibile effettuare il backup DB sul file " + m_configuration.DBBackupPath + "\\" + filename, System.Diagnostics.EventLogEntryType.Error);
            }
            catch
            {
                HistorianLibrary.AddEvent("Impossibile effettuare il backup DB sul file " + m_configuration.DBBackupPath + "\\" + filename, System.Diagnostics.EventLogEntryType.Error);
            }

        }
    }
}
