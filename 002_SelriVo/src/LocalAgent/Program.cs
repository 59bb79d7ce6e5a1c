/*
 * Runs a tray icon agent that finds or launches SelriVo.exe beside it, shows its start time and
 * next planned restart in the icon tooltip, and restarts it on a schedule read from the Reboot
 * string in startup.xml. Main loads the configuration, builds the menu and a hidden control,
 * starts the AgentPoll thread and then pumps messages with Application.Run. Between five-second
 * sleeps, AgentPoll holds mSyncro while it re-finds or drops the tracked process, and once
 * IsTimeToRestart holds it stops and restarts that process. The menu handlers take the same lock,
 * while the poll thread posts tooltip and schedule updates to the UI thread through the hidden
 * control's BeginInvoke.
 */
using System;
using System.Diagnostics;
using System.Windows.Forms;
using System.Drawing;
using System.Threading;
using SelriVo.Serialization;

namespace SelriVo.LocalAgent
{
    /// <summary>
    /// Tray agent with no main form: it watches the SelriVo process, offers start/stop from the
    /// icon menu and restarts it when NextRestart is reached. The poll thread and the menu handlers
    /// share state under mSyncro.
    /// </summary>
    static class Program
    {
        private static ContextMenu m_menu;
        private static MenuItem m_mnuexit;
        private static MenuItem m_mnustopRuntime;
        private static MenuItem m_mnustartRuntime;
        private static MenuItem m_mnusep;

        /// <summary>
        /// Lock object shared by AgentPoll and the start/stop menu handlers, held while they read
        /// or replace m_seprocess. It is created in Main before the poll thread starts, since that
        /// thread locks on it at once.
        /// </summary>
        private static object mSyncro;

        #region STATIC FIELDS

        private const string APP_NAME = "SE Agent 1.0";
        /// <summary>
        /// Stop flag for the AgentPoll loop, set by the exit menu handler, which then joins the
        /// thread.
        /// </summary>
        private static bool m_end;
        /// <summary>
        /// The tracked SelriVo process, or null when none is known: either the first process found
        /// by name or the one ProcessStart launched.
        /// </summary>
        private static System.Diagnostics.Process m_seprocess;
        private static System.Windows.Forms.NotifyIcon m_icon;
        private static System.Threading.Thread m_thread;
        /// <summary>
        /// Hidden control created on the UI thread so that the poll thread can post UI work to it
        /// with BeginInvoke.
        /// </summary>
        private static System.Windows.Forms.Control DummyControl;
        private static DateTime LastRestart;
        /// <summary>
        /// Time at which AgentPoll restarts the process; DateTime.MinValue means no restart is
        /// planned and shows as "-" in the tooltip.
        /// </summary>
        private static DateTime NextRestart;
        private static StartUpConfiguration m_configuration;
        #endregion

        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main()
        {
            // Shows the stack trace of any exception that no handler caught, on any thread.
            AppDomain.CurrentDomain.UnhandledException += new UnhandledExceptionEventHandler(CurrentDomain_UnhandledException);
            //verifico se sono già in esecuzione
            Process[] _processes = Process.GetProcessesByName("SelriVo.LocalAgent");
            // Another agent is already running when more than one process with this name exists,
            // counting this one; Application.Exit before Run simply returns.
            if (_processes.Length > 1)
            {
                Application.Exit();
                return;
            }

            //Carico la configurazione di SelriVo
            try
            {
                // Any failure to read or deserialize startup.xml ends the agent, since the Reboot
                // schedule comes from it.
                m_configuration = StartUpConfiguration.Load(Application.StartupPath + "\\startup.xml");
            }
            catch
            {
                Application.Exit();
                return;
            }

            #region Starto il mio Agent

            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            mSyncro = new object();
            LastRestart = DateTime.MinValue;
            NextRestart = DateTime.MinValue;
            //creo l'icona della status area
            m_icon = new System.Windows.Forms.NotifyIcon();
            //creo il menu
            m_menu = new System.Windows.Forms.ContextMenu();
            //controllo se il processo è in esecuzione
            System.Diagnostics.Process[] seprocesses = System.Diagnostics.Process.GetProcessesByName("SelriVo");
            // When several SelriVo processes are found, only the first is tracked.
            if (seprocesses.Length != 0)
                m_seprocess = seprocesses[0];

            //creo il menu
            m_mnustopRuntime = new MenuItem("Chiudi SelriVo");
            m_menu.MenuItems.Add(m_mnustopRuntime);
            m_mnustopRuntime.Click += new EventHandler(m_stopRuntime_Click);
            m_mnustopRuntime.Enabled = m_seprocess != null ? true : false;
            m_mnustartRuntime = new MenuItem("Avvia SelriVo");
            m_menu.MenuItems.Add(m_mnustartRuntime);
            m_mnustartRuntime.Click += new EventHandler(m_startRuntime_Click);
            m_mnustartRuntime.Enabled = m_seprocess == null ? true : false;
            m_mnusep = new MenuItem("-");
            m_menu.MenuItems.Add(m_mnusep);
            m_mnuexit = new MenuItem("Uscita");
            m_menu.MenuItems.Add(m_mnuexit);
            m_mnuexit.Click += new EventHandler(mnuexit_Click);

            m_icon.Visible = true;
            
            m_icon.Icon = Resources.SelriVo;
            m_icon.ContextMenu = m_menu;
            // Computed from now, so an EVERYMINUTES schedule counts from agent start; the first
            // poll resets it to MinValue if no SelriVo process exists.
            NextRestart = CalcNextRestart(m_configuration.Reboot);

            //dummy per gestire l'invoke di windows
            DummyControl = new Control();
            // CreateControl forces the handle to be created on this thread; BeginInvoke needs a
            // handle and runs its delegates on the thread that owns it, here the one that will run
            // Application.Run.
            DummyControl.CreateControl();
            m_end = false;
            //creo un thread che interroga il runtime
            m_thread = new System.Threading.Thread(AgentPoll);
            // The thread is not marked as background, so it keeps the process alive until m_end
            // stops its loop.
            m_thread.Start();

            #endregion Starto il mio Agent
            
            // Message loop with no form; it ends when the exit menu calls Application.Exit.
            Application.Run();
        }
        static void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            MessageBox.Show((e.ExceptionObject as Exception).StackTrace.ToString());
        }
        private static void CheckMessageText()
        {
            // The tooltip shows the process start time after A: and the planned restart after P:.
            string message = APP_NAME + "\nA:{0}\nP:{1}";
            try
            {
                //se il processo non è in esecuzione
                if (m_seprocess == null)
                {
                    m_icon.Text = string.Format(message, "-", "-");
                }
                else if (m_seprocess != null && !m_seprocess.HasExited)
                {
                    string actualDateTimeString = m_seprocess.StartTime.ToShortDateString() + " " + m_seprocess.StartTime.ToShortTimeString();
                    string nextDateTimeString = NextRestart > DateTime.MinValue ? NextRestart.ToShortDateString() + " " + NextRestart.ToShortTimeString() : "-";
                    m_icon.Text = string.Format(message, actualDateTimeString, nextDateTimeString);
                }
            }
            catch
            {
                // Any failure reading StartTime or setting the text, for instance text longer than
                // NotifyIcon allows, falls back to the bare name.
                m_icon.Text = APP_NAME;
            }
            // Start is offered only while no process is tracked, and stop only while one is.
            m_mnustartRuntime.Enabled = m_seprocess == null ? true : false;
            m_mnustopRuntime.Enabled = m_seprocess != null ? true : false;
        }
        private static void m_startRuntime_Click(object sender, EventArgs e)
        {
            try
            {
                lock (mSyncro)
                {
                    // If the start fails, ProcessStart clears m_seprocess and rethrows, so the
                    // menu updates below are skipped and the error message is shown.
                    ProcessStart();
                    m_mnustartRuntime.Enabled = m_seprocess == null ? true : false;
                    m_mnustopRuntime.Enabled = m_seprocess != null ? true : false;
                    // A manual start restarts the schedule from now.
                    NextRestart = CalcNextRestart(m_configuration.Reboot);
                    CheckMessageText();
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, APP_NAME);
            }
        }
        private static void m_stopRuntime_Click(object sender, EventArgs e)
        {
            try
            {
                lock (mSyncro)
                {
                    if (m_seprocess != null && !m_seprocess.HasExited)
                    {
                        // ProcessStop waits for the program to exit, killing it if it does not
                        // close; Close then releases this handle.
                        ProcessStop();
                        // Clearing both times marks no restart as planned, so IsTimeToRestart
                        // stays false until a process is found again.
                        m_seprocess.Close();
                        m_seprocess = null;
                        LastRestart = DateTime.MinValue;
                        NextRestart = DateTime.MinValue;
                    }
                    CheckMessageText();
                }
            }
            catch { }
        }
        //poll del runtime
        private static void AgentPoll()
        {
            // Each pass ends with a five-second sleep outside the lock, so the menu handlers can
            // take the lock between passes.
            while (!m_end)
            {
                lock (mSyncro)
                {
                    //se il processo non è ancora partito lo cerco
                    if (m_seprocess == null)
                    {
                        System.Diagnostics.Process[] seprocesses = System.Diagnostics.Process.GetProcessesByName("SelriVo");
                        if (seprocesses.Length != 0)
                            m_seprocess = seprocesses[0];
                        //se ancora non esiste il processo
                        if (m_seprocess == null)
                        {
                            // Posted to the UI thread, where it runs after this pass has released
                            // the lock.
                            DummyControl.BeginInvoke(new Action(() =>
                            {
                                LastRestart = DateTime.MinValue;
                                NextRestart = DateTime.MinValue;
                                CheckMessageText();
                            }));
                        }
                        else
                        {
                            // A process found by name starts its schedule from the moment it is
                            // found.
                            NextRestart = CalcNextRestart(m_configuration.Reboot);
                        }
                    }
                    //se il processo esiste, aggiorno informazioni sul processo e controllo tempo di riavvio
                    if (m_seprocess != null && !m_seprocess.HasExited)
                    {
                        // Refresh discards cached process information so later property reads are
                        // current.
                        m_seprocess.Refresh();

                        DummyControl.BeginInvoke(new Action(() =>
                        {
                            CheckMessageText();
                        }));
                        //controllo se il tempo di riavvio è raggiunto e riavvio
                        if (IsTimeToRestart(m_configuration.Reboot))
                        {
                            // The whole restart runs while holding mSyncro, including the
                            // five-second pause, so menu clicks wait until it ends. If
                            // ProcessStart throws, m_seprocess is left null and the next pass
                            // searches by name again.
                            try
                            {
                                //killo il runtime
                                ProcessStop();
                                m_seprocess.Close();
                                m_seprocess = null;
                                //attendo 5 sec
                                System.Threading.Thread.Sleep(5000);
                                //starto il runtime
                                ProcessStart();
                                // Runs after the lock is released, so the start time is read
                                // here while m_seprocess is still the started process.
                                DateTime startTime = m_seprocess.StartTime;
                                DummyControl.BeginInvoke(new Action(() =>
                                    {
                                        LastRestart = startTime;
                                        NextRestart = CalcNextRestart(m_configuration.Reboot);
                                        CheckMessageText();
                                    }));
                            }
                            catch { }
                        }

                    }
                    //se il processo non esiste
                    else if (m_seprocess != null && m_seprocess.HasExited)
                    {
                        // An exited process is dropped so that the next pass searches for a new
                        // one by name.
                        m_seprocess = null;
                        DummyControl.BeginInvoke(new Action(() =>
                        {
                            LastRestart = DateTime.MinValue;
                            NextRestart = DateTime.MinValue;
                            CheckMessageText();
                        }));
                    }
                }
                System.Threading.Thread.Sleep(5000);
            }
        }
        //avvio il runtime
        private static void ProcessStart()
        {
            m_seprocess = new System.Diagnostics.Process();
            m_seprocess.StartInfo.FileName = Application.StartupPath + @"\SelriVo.exe";
            try
            {
                m_seprocess.Start();
            }
            catch
            {
                m_seprocess = null;
                throw;
            }
        }
        //chiudo il runtime e attendo la sua uscita
        private static void ProcessStop()
        {
            // CloseMainWindow asks the main window to close; if it returns false, or the process
            // has not exited within 5000 ms, the process is killed. The final untimed WaitForExit
            // returns once the process has ended.
            if (!m_seprocess.CloseMainWindow() || !m_seprocess.WaitForExit(5000))
                m_seprocess.Kill();
            m_seprocess.WaitForExit();
        }
        /// <summary>
        /// Parses the Reboot string into the next restart time, or MinValue when it matches no form
        /// or any parse step throws. Keywords are tested in order as case-insensitive prefixes; a
        /// string shorter than the keyword being tested throws in Substring and lands in the catch.
        /// </summary>
        private static DateTime CalcNextRestart(string rebootcommand)
        {
            try
            {
                rebootcommand = rebootcommand.Trim();
                if (rebootcommand.Substring(0, "EVERYMINUTES".Length).ToUpper() == "EVERYMINUTES")
                {
                    string strValue = rebootcommand.Substring("EVERYMINUTES".Length, rebootcommand.Length - "EVERYMINUTES".Length).Trim();
                    DateTime actualDateTime = DateTime.Now;
                    // Example: "EVERYMINUTES 30" gives now plus 30 minutes.
                    int mm = int.Parse(strValue);
                    return actualDateTime.AddMinutes(mm);
                }
                // EVERYDAY needs a colon. "EVERYDAY 03:00" at 14:00 gives tomorrow at 03:00, and
                // at 02:00 it gives today at 03:00.
                if (rebootcommand.Substring(0, "EVERYDAY".Length).ToUpper() == "EVERYDAY" && rebootcommand.Contains(":"))
                {
                    string strValue = rebootcommand.Substring("EVERYDAY".Length, rebootcommand.Length - "EVERYDAY".Length).Trim();
                    DateTime actualDateTime = DateTime.Now;
                    int hh; int mm;
                    int startindex = strValue.IndexOf(":");
                    hh = int.Parse(strValue.Substring(0, startindex));
                    mm = int.Parse(strValue.Substring(startindex + 1, strValue.Length - startindex - 1));
                    // An hour or minute out of range throws here and yields MinValue.
                    DateTime dtsolution = new DateTime(actualDateTime.Year, actualDateTime.Month, actualDateTime.Day, hh, mm, 0);
                    DateTime dtreverse = dtsolution.AddDays(1);
                    if (dtsolution > actualDateTime)
                        return dtsolution;
                    else
                        return dtreverse;
                }
                if (rebootcommand.Substring(0, "EVERYTWODAYS".Length).ToUpper() == "EVERYTWODAYS")
                {
                    string strValue = rebootcommand.Substring("EVERYTWODAYS".Length, rebootcommand.Length - "EVERYTWODAYS".Length).Trim();
                    DateTime actualDateTime = DateTime.Now;
                    int hh; int mm;
                    int startindex = strValue.IndexOf(":");
                    hh = int.Parse(strValue.Substring(0, startindex));
                    mm = int.Parse(strValue.Substring(startindex + 1, strValue.Length - startindex - 1));
                    DateTime dtsolution = new DateTime(actualDateTime.Year, actualDateTime.Month, actualDateTime.Day, hh, mm, 0);
                    // Today's hh:mm plus two days, whether or not that time has already passed
                    // today: "EVERYTWODAYS 03:00" on a Monday gives Wednesday at 03:00.
                    return dtsolution.AddDays(2);
                }
                if (rebootcommand.Substring(0, "EVERYWEEK".Length).ToUpper() == "EVERYWEEK")
                {
                    // Expected form is "EVERYWEEK hh:mm ON:day". The ON: marker is matched
                    // case-sensitively, and without it IndexOf gives -1, the next Substring throws
                    // and the result is MinValue.
                    string strValue = rebootcommand.Substring("EVERYWEEK".Length).Trim();
                    //parsing
                    int startsubindex = strValue.IndexOf("ON:");
                    string strdtvalue = strValue.Substring(0, startsubindex).Trim();
                    DateTime actualDateTime = DateTime.Now;
                    int hh; int mm;
                    int startindex = strdtvalue.IndexOf(":");
                    hh = int.Parse(strdtvalue.Substring(0, startindex));
                    mm = int.Parse(strdtvalue.Substring(startindex + 1, strdtvalue.Length - startindex - 1));
                    DateTime dthourreverse = new DateTime(actualDateTime.Year, actualDateTime.Month, actualDateTime.Day, hh, mm, 0);
                    // The search starts tomorrow, so a day naming today gives the date a week
                    // ahead: "EVERYWEEK 03:00 ON:monday" on a Monday gives next Monday at 03:00.
                    DateTime dtsolution = dthourreverse.AddDays(1);
                    //verifico il giorno su cui riavviare
                    System.DayOfWeek dtday;
                    string strdaycalc = strValue.Substring(startsubindex + 3, strValue.Length - (startsubindex+3)).Trim().ToUpper();
                    switch(strdaycalc)
                    {
                        case "MONDAY":
                            dtday = DayOfWeek.Monday;
                            break;
                        case "TUESDAY":
                            dtday = DayOfWeek.Tuesday;
                            break;
                        case "WEDNESDAY":
                            dtday = DayOfWeek.Wednesday;
                            break;
                        case "THURSDAY":
                            dtday = DayOfWeek.Thursday;
                            break;
                        case "FRIDAY":
                            dtday = DayOfWeek.Friday;
                            break;
                        case "SATURDAY":
                            dtday = DayOfWeek.Saturday;
                            break;
                        case "SUNDAY":
                            dtday = DayOfWeek.Sunday;
                            break;
                        default:
                            return DateTime.MinValue;
                    }
                    while (dtsolution.DayOfWeek != dtday)
                        dtsolution = dtsolution.AddDays(1);
                    return dtsolution;
                }
                return DateTime.MinValue;
            }
            catch
            {
                return DateTime.MinValue;
            }
        }
        private static bool IsTimeToRestart(string rebootcommand)
        {
            // Depends only on NextRestart, so a MinValue schedule never triggers a restart.
            if (NextRestart != DateTime.MinValue && DateTime.Now >= NextRestart)
                return true;
            return false;
        }
        private static void mnuexit_Click(object sender, EventArgs e)
        {
            m_end = true;
            // Join waits for the poll loop to see m_end, which can take up to its sleep plus any
            // restart in progress; the tracked process is left running.
            m_thread.Join();
            m_icon.Dispose();
            Application.Exit();
        }

    }
}
