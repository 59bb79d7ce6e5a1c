/*
 * Holds the program's global state and its start-up sequence as static members. Main checks for
 * the administrator role, then loads the XML settings, the binary configuration file, the two
 * communication settings files and the sensor list, creates the block library if it is absent, and
 * runs MainForm. The configuration object read by Load is changed through the Last* properties and
 * SetLastProject, and each change rewrites Config.cfg at once through Save. The UI controls
 * (OutputWindow, Activities, the progress bar and the status label) are stored here by callers,
 * with SetProgressBar setting the progress pieces, and are used directly by the output and message
 * helpers, so they must be set before those helpers run. The configuration, sensor and library
 * paths are built from the user's Documents folder plus the path constants.
 */
using LorleLor.Serialization;
using PLCSketch.Resources;
using PLCSketch.UI;
using SelriVo.IO.Drivers;
using System;
using System.Collections;
using System.ComponentModel;
using System.Reflection;
using System.Security.Permissions;
using System.Security.Principal;
using System.Threading;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace PLCSketch
{
    /// <summary>
    /// Application class.
    /// </summary>
    public class App
    {
        /// <summary>
        /// Project files related constants
        /// </summary>
        public const string PROJECT_BIN_PATH = "Bin";
        public const string PROJECT_OUTPUT_PATH = "Output";
        public const string PROJECT_TEMPLATES_PATH = "Templates";
        public const string PROJECT_FILE_EXTENSION = ".prj";
        public const string PROJECT_PROGRAM_EXTENSION = ".prg";
        public const string DDC_FILE_EXTENSION = ".cfg";
        public const string PROJECT_TUNE_EXTENSION = ".tun";
        public const string PROJECT_ICON_EXTENSION = ".png";
        public const string PROJECT_GRAPH_EXTENSION = ".grp";
        public const string PANELS_FILENAME = "Panels.pan";
        public const string AREASCONFIGURATION_FILENAME = "Areas.xml";
        public const string PROJECT_HMI_PATH = "HMI";
        public const string PROJECT_VS_PATH = "Supervision";
        /// <summary>
        /// Entries holding a backslash name a nested subfolder, e.g. "Silverlight" inside
        /// "Supervision", joined with Windows separators.
        /// </summary>
        public const string PROJECT_VSSL_PATH = "Supervision\\Silverlight";

        /// <summary>
        /// System configuration path and file related constants
        /// </summary>
        public const string APPLICATION_INFOFILE = "Config.cfg";
        public const string APPLICATION_COMSETTINGSFILE = "Com.cgf";
        public const string APPLICATION_REMOTECOMSETTINGSFILE = "RemoteCom.cgf";
        public const string PROJECT_PLC_FILENAME = "Plc.cfg";
        public const string PROJECT_PLC_LINKERFILE = "Linker.lin";

        /// <summary>
        /// Library files related constants
        /// </summary>
        public const string LIBRARY_FILTER = "*.lib";
        public const string LIBRARY_EXTENSION = ".lib";
        public const string LIBRARY_PATH = "Libreria";
        public const string LIBRARYSTANDALONE_PATH = "Libreria\\StandAlone";
        public const string LIBRARYDDCWCE_PATH = "Libreria\\DDCWce";
        public const string LIBRARYDDCCOMPACT_PATH = "Libreria\\DDCCompact";
        public const string USERLIBRARY_PATH = "Moduli Utente";
        public const string LIBRARY_RESOURCEFILE = "library.res";
        public const string PLCEDITOR_RESOURCEFILE = "plceditor.res";

        /// <summary>
        /// Standard paths related constants
        /// </summary>
        public const string APPLICATION_PATH = "SelriVo\\Modulo Sketch 7";
        public const string CONFIG_PATH = "Configurazione";
        public const string PROJECTS_PATH = "Progetti";
        public const string EU_PATH = "Sensori";
        /// <summary>
        /// LoadEUs scans the EU_PATH folder with EU_FILTER and loads every match as a sensor.
        /// </summary>
        public const string EU_EXTENSION = ".sen";
        public const string EU_FILTER = "*.sen";

        /// <summary>
        /// Temporary variables
        /// </summary>
        public static ComSettings ComSettings;
        public static ModemSettings RemoteComSettings;
        /// <summary>
        /// CheckConnectionType sets this from the first enabled channel settings object.
        /// </summary>
        public static Channel.ConnectionTypes ConnectionType;
        public static SerialChannelConfiguration SerialChannelSettings;
        public static TCPChannelConfiguration TcpIpChannelSettings;
        public static UDPChannelConfiguration UDPChannelSettings;
        public static TCPIPListenerConfiguration TcpIpReverseChannelSettings;
        public static string ProtocolParameters;
        public static System.Windows.Forms.TabControl Tab;
        public static Channel Channel;
        public static System.Windows.Forms.ListView Activities;
        public static System.Windows.Forms.TextBox OutputWindow;
        /// <summary>
        /// Set by Clear; when true, AddMessage, AddWarning and AddError also echo each entry to
        /// OutputWindow.
        /// </summary>
        public static bool WriteAlsoOutputWindow;
        public static ModuloSketchAppSettings Settings;
        public static Project CurrentProject;
        public static MainForm MainForm;
        /// <summary>
        /// Stays null until SetProgressBar runs; while it is null, Progress reads 0 and writes are
        /// ignored.
        /// </summary>
        private static System.Windows.Forms.ToolStripProgressBar m_progressbar = null;
        private static System.Windows.Forms.ToolStripStatusLabel m_actionpanel = null;


        /// <summary>
        /// Float view over the bar's integer Value: the getter returns 0 when no bar is hooked, and
        /// the setter truncates, so 42.9 becomes 42. The setter does no range check, and a
        /// ToolStripProgressBar throws when given a value outside its Minimum..Maximum, so
        /// SetProgress is the path that filters values to 0–100.
        /// </summary>
        public static float Progress
        {
            get
            {
                if (m_progressbar != null)
                {
                    return m_progressbar.Value;
                }
                return 0;
            }
            set
            {
                if (m_progressbar != null)
                {
                    m_progressbar.Value = (int)value;
                }
            }
        }
        /// <summary>
        /// Index 0 is the most recently used project, because SetLastProject inserts at the front.
        /// An index at or past the end of the list gives an empty string instead of throwing.
        /// </summary>
        public static string LastProject(int index)
        {
            if (m_appConfigurationFile.LastProjects.Count > index)
            {
                return (string)m_appConfigurationFile.LastProjects[index];
            }
            else
            {
                return "";
            }
        }
        /// <summary>
        /// Hooks the status-bar controls used by Progress and SetAction and resets the bar to 0.
        /// SetAction writes to the label directly, so this must run first.
        /// </summary>
        public static void SetProgressBar(System.Windows.Forms.ToolStripProgressBar progress, System.Windows.Forms.ToolStripStatusLabel actionpanel)
        {
            m_progressbar = progress;
            m_actionpanel = actionpanel;
            SetProgress(0);
        }
        /// <summary>
        /// Values outside 0..100 are ignored rather than clamped: 150 leaves the bar where it was,
        /// while 37.5 is shown as 37.
        /// </summary>
        public static void SetProgress(float val)
        {
            if (m_progressbar == null) return;
            if (val >= 0 && val <= 100)
            {
                Progress = val;
            }
        }
        public static void SetAction(string action)
        {
            m_actionpanel.Text = action;
        }
        /// <summary>
        /// Resets the output of the previous run before a new one. It empties the three lists, the
        /// output text and the activity list, and records whether later entries should also go to
        /// the output window.
        /// </summary>
        public static void Clear(bool writealsooutputwindow)
        {
            WriteAlsoOutputWindow = writealsooutputwindow;
            Messages.Clear();
            Warnings.Clear();
            Errors.Clear();
            // The selection goes first: under Mono a text emptied under its selection (Ctrl+A in Output) keeps it, and
            // the next scroll or loss of focus reaches for its lines (NullReferenceException).
            OutputWindow.SelectionLength = 0;
            OutputWindow.Text = "";
            Activities.Items.Clear();
        }
        /// <summary>
        /// Each set writes the whole configuration file at once through Save. LastOpenPath,
        /// LastADCTunePath and LastGraphPath below work the same way.
        /// </summary>
        public static string LastProjectPath
        {
            get
            {
                return m_appConfigurationFile.LastProjectPath;
            }
            set
            {
                m_appConfigurationFile.LastProjectPath = value;
                Save();
            }
        }
        public static string LastOpenPath
        {
            get
            {
                return m_appConfigurationFile.LastOpenPath;
            }
            set
            {
                m_appConfigurationFile.LastOpenPath = value;
                Save();
            }
        }
        public static string LastADCTunePath
        {
            get
            {
                return m_appConfigurationFile.LastADCTunePath;
            }
            set
            {
                m_appConfigurationFile.LastADCTunePath = value;
                Save();
            }
        }
        public static string LastGraphPath
        {
            get
            {
                return m_appConfigurationFile.LastGraphPath;
            }
            set
            {
                m_appConfigurationFile.LastGraphPath = value;
                Save();
            }
        }
        /// <summary>
        /// Moves the file to the front of the recent list: an existing entry is removed, the name
        /// is inserted at index 0, and the list is saved. With [A, B, C] and B the result is [B, A,
        /// C]; a new D gives [D, A, B, C]. Matching is exact, case-sensitive string equality, and
        /// if a name occurs more than once only its last occurrence is removed. The list is not
        /// trimmed here.
        /// </summary>
        public static void SetLastProject(string projectfile)
        {
            bool projectfound = false;
            int index = 0;
            int i = 0;
            foreach (object o in m_appConfigurationFile.LastProjects)
            {
                if ((string)o == projectfile)
                {
                    index = i;
                    projectfound = true;
                }
                i++;
            }
            if (projectfound)
            {
                m_appConfigurationFile.LastProjects.RemoveAt(index);
            }
            m_appConfigurationFile.LastProjects.Insert(0, projectfile);
            Save();
        }

        /// <summary>
        /// Writes ComSettings to Com.cgf in the configuration folder with the binary serializer.
        /// Any failure (missing folder, I/O, serialization) is swallowed, so the caller gets no
        /// sign of it.
        /// </summary>
        public static void SaveComSettings()
        {
            System.IO.FileStream fileStream = null;
            try
            {
                fileStream = new System.IO.FileStream(GetDocumentsConfigPath() + "\\" + APPLICATION_COMSETTINGSFILE, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite);
                LorleLor.Serialization.BinarySerializer formatter = new BinarySerializer();
                formatter.Serialize(fileStream, ComSettings);
                fileStream.Close();
                return;
            }
            catch
            {
                return;
            }
            finally
            {
                if (fileStream != null)
                {
                    fileStream.Close();
                }
            }
        }
        /// <summary>
        /// Settings and projects live under the user's Documents folder, e.g.
        /// Documents\SelriVo\Modulo Sketch 7\Configurazione for configuration files.
        /// </summary>
        public static string GetDocumentsPath()
        {
            return System.Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\\" + APPLICATION_PATH;
        }
        // The program's own folder, also where another program hosts it (Mono's StartupPath is the host's).
        public static string GetExecutionPath()
        {
            return System.IO.Path.GetDirectoryName(typeof(App).Assembly.Location);
        }
        public static string GetDocumentsConfigPath()
        {
            return GetDocumentsPath() + "\\" + CONFIG_PATH;
        }
        public static string GetDocumentsProjectsPath()
        {
            return GetDocumentsPath() + "\\" + PROJECTS_PATH;
        }
        /// <summary>
        /// Replaces ComSettings with the deserialized object. If the file is empty, unreadable or
        /// holds another type, the exception is swallowed and the instance Main created stays.
        /// FileMode.OpenOrCreate creates a missing file as an empty one instead of raising
        /// FileNotFoundException.
        /// </summary>
        private static void LoadComSettings()
        {
            System.IO.FileStream fileStream = null;
            try
            {
                fileStream = new System.IO.FileStream(GetDocumentsConfigPath() + "\\" + APPLICATION_COMSETTINGSFILE, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite);
                LorleLor.Serialization.BinarySerializer formatter = new BinarySerializer();
                ComSettings = (PLCSketch.ComSettings)formatter.Deserialize(fileStream);
                return;
            }
            catch
            {
                return;
            }
            finally
            {
                if (fileStream != null)
                {
                    fileStream.Close();
                }
            }
        }

        /// <summary>
        /// Same pattern as SaveComSettings, writing RemoteComSettings to RemoteCom.cgf.
        /// </summary>
        public static void SaveRemoteComSettings()
        {
            System.IO.FileStream fileStream = null;
            try
            {
                fileStream = new System.IO.FileStream(GetDocumentsConfigPath() + "\\" + APPLICATION_REMOTECOMSETTINGSFILE, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite);
                LorleLor.Serialization.BinarySerializer formatter = new BinarySerializer();
                formatter.Serialize(fileStream, RemoteComSettings);
                fileStream.Close();
                return;
            }
            catch
            {
                return;
            }
            finally
            {
                if (fileStream != null)
                {
                    fileStream.Close();
                }
            }
        }

        /// <summary>
        /// Same pattern as LoadComSettings for RemoteCom.cgf; on any failure the ModemSettings that
        /// Main created stays in place.
        /// </summary>
        private static void LoadRemoteComSettings()
        {
            System.IO.FileStream fileStream = null;
            try
            {
                fileStream = new System.IO.FileStream(GetDocumentsConfigPath() + "\\" + APPLICATION_REMOTECOMSETTINGSFILE, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite);
                LorleLor.Serialization.BinarySerializer formatter = new BinarySerializer();
                RemoteComSettings = (PLCSketch.ModemSettings)formatter.Deserialize(fileStream);
                return;
            }
            catch
            {
                return;
            }
            finally
            {
                if (fileStream != null)
                {
                    fileStream.Close();
                }
            }
        }


        /// <summary>
        /// Looks for two installed components through the registry. A SystemsDirectory value under
        /// a machine-wide key sets OPCInstalled and OPCFolder, and the same value name under a
        /// per-user key sets SysCNETInstalled and SysCNETFolder. Each flag is set only when the key
        /// exists and the folder it names exists. A missing value makes DirectoryInfo throw, which
        /// ends the method, and Main catches that.
        /// </summary>
        private static void LoadSoftwareSettings()
        {
            string keyName;
            string s;
            keyName = "Software\\CTI\\OPC3";
            s = "SystemsDirectory";
            Microsoft.Win32.RegistryKey systemrootkey;
            systemrootkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(keyName);
            if (systemrootkey != null)
            {
                string systemsdirectory;
                systemsdirectory = (string)systemrootkey.GetValue(s);
                if (new System.IO.DirectoryInfo(systemsdirectory).Exists)
                {
                    OPCInstalled = true;
                    OPCFolder = systemsdirectory;
                }
            }

            // Inizializzazione di variabili per acquisire dati dalla Registry
            keyName = "Software\\CTI\\SYSCNET";
            s = "SystemsDirectory";


            // Dichiarazione di un oggetto RegistryKey
            Microsoft.Win32.RegistryKey rootKey;

            // Assegnazione all'oggetto RegistryKey della chiave in HKEY_CURRENT_USER
            rootKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(keyName);
            if (rootKey != null)
            {
                string systemsdirectory;
                systemsdirectory = (string)rootKey.GetValue(s);
                if (new System.IO.DirectoryInfo(systemsdirectory).Exists)
                {
                    SysCNETInstalled = true;
                    SysCNETFolder = systemsdirectory;
                }
            }
        }

        /// <summary>
        /// Rewrites Config.cfg from m_appConfigurationFile; FileMode.Create truncates any existing
        /// file first. Errors are swallowed, so a missing configuration folder just means nothing
        /// is written.
        /// </summary>
        private static void Save()
        {
            System.IO.FileStream fileStream = null;
            try
            {
                fileStream = new System.IO.FileStream(GetDocumentsConfigPath() + "\\" + APPLICATION_INFOFILE, System.IO.FileMode.Create, System.IO.FileAccess.ReadWrite);
                LorleLor.Serialization.BinarySerializer formatter = new BinarySerializer();
                formatter.Serialize(fileStream, m_appConfigurationFile);
                fileStream.Close();
                return;
            }
            catch
            {
                return;
            }
            finally
            {
                if (fileStream != null)
                {
                    fileStream.Close();
                }
            }
        }
        /// <summary>
        /// Makes sure the configuration folder exists, then deserializes Config.cfg into
        /// m_appConfigurationFile. If opening or deserializing fails, which includes a newly
        /// created empty file, the default instance from the field initializer is kept and written
        /// back through Save, so the next start finds a readable file. Outer failures, such as a
        /// folder that cannot be created, are swallowed.
        /// </summary>
        private static void Load()
        {
            System.IO.FileStream fileStream = null;
            try
            {
                System.IO.DirectoryInfo di = new System.IO.DirectoryInfo(GetDocumentsConfigPath());
                if (!di.Exists)
                {
                    di.Create();
                }
                try
                {
                    fileStream = new System.IO.FileStream(GetDocumentsConfigPath() + "\\" + APPLICATION_INFOFILE, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite);
                    LorleLor.Serialization.BinarySerializer formatter = new BinarySerializer();
                    m_appConfigurationFile = (PLCSketch.AppConfigurationFile)formatter.Deserialize(fileStream);
                    fileStream.Close();
                }
                catch
                {
                    if (fileStream != null)
                    {
                        fileStream.Close();
                    }
                    Save();
                }
            }
            catch
            {
            }
        }
        /// <summary>
        /// Rebuilds EUs from every sensor file in the sensors folder. On first run the folder is
        /// created and Library.CreateEUs runs before the scan. A file that EU.Load rejects is
        /// skipped on its own. A failure of the folder itself leaves EUs as far as it got, which is
        /// empty if GetFiles throws.
        /// </summary>
        public static void LoadEUs()
        {
            try
            {
                System.IO.DirectoryInfo di = new System.IO.DirectoryInfo(GetDocumentsPath() + "\\" + EU_PATH);
                if (!di.Exists)
                {
                    di.Create();
                    Library.CreateEUs();
                }
                EUs.Clear();
                System.IO.FileInfo[] files = di.GetFiles(EU_FILTER);
                foreach (System.IO.FileInfo file in files)
                {
                    try
                    {
                        EU eu = EU.Load(file.FullName);
                        EUs.Add(eu);
                    }
                    catch
                    {
                    }
                }
            }
            catch
            {
            }
        }
        /// <summary>
        /// Linear search that returns the first sensor with a matching ID, or null when there is
        /// none, so callers must check for null. With duplicate IDs, the one loaded first wins.
        /// </summary>
        public static EU GetEU(int sensorid)
        {
            foreach (EU eu in EUs)
            {
                if (eu.ID == sensorid)
                {
                    return eu;
                }
            }
            return null;
        }
        /// <summary>
        /// Filled only by LoadEUs, which clears it before each scan.
        /// </summary>
        public static System.Collections.ArrayList EUs = new ArrayList();

        /// <summary>
        /// AddWarning, AddError and AddMessage fill these lists alongside the activity list, and
        /// Clear empties all three.
        /// </summary>
        public static System.Collections.ArrayList Warnings = new ArrayList();
        public static System.Collections.ArrayList Errors = new ArrayList();
        public static System.Collections.ArrayList Messages = new ArrayList();

        /// <summary>
        /// Reads strings from the embedded PLCSketch.Resources.Resource table of this assembly;
        /// GetString returns null for a name that is not in the table.
        /// </summary>
        public static System.Resources.ResourceManager Resources = new System.Resources.ResourceManager("PLCSketch.Resources.Resource", Assembly.GetExecutingAssembly());
        /// <summary>
        /// Starts as a default instance, so the Last* members work even if Load never replaces it.
        /// </summary>
        private static AppConfigurationFile m_appConfigurationFile = new AppConfigurationFile();
        public static bool Abort = false;
        public static bool SysCNETInstalled = false;
        public static bool OPCInstalled = false;
        public static string OPCFolder = "";
        public static string SysCNETFolder = "";
        public static bool PLCRamMode = false;
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        [SecurityPermission(SecurityAction.Demand, Flags = SecurityPermissionFlag.ControlAppDomain)]
        static void Main()
        {
            // Makes Thread.CurrentPrincipal a WindowsPrincipal for the logged-on user. The cast on
            // the next line needs this, because the default principal is not a WindowsPrincipal
            // and the cast would throw.
            Thread.GetDomain().SetPrincipalPolicy(System.Security.Principal.PrincipalPolicy.WindowsPrincipal);
            WindowsPrincipal p = (WindowsPrincipal)Thread.CurrentPrincipal;
            // Only members of the Administrators role reach the editor; anyone else gets a warning
            // box, and Main then returns.
            if ((p.IsInRole(WindowsBuiltInRole.Administrator)) ||
                (p.IsInRole(WindowsBuiltInRole.Administrator)))
            {
                // Add the event handler for handling UI thread exceptions to the event.
                AppDomain.CurrentDomain.UnhandledException += new UnhandledExceptionEventHandler(CurrentDomain_UnhandledException);
                string[] args = System.Environment.GetCommandLineArgs();
                // Exceptions on the UI thread go to Application_ThreadException, which shows a box
                // while the program keeps running; any other unhandled exception reaches
                // CurrentDomain_UnhandledException. Both handlers must be attached before
                // Application.Run.
                System.Windows.Forms.Application.ThreadException += new ThreadExceptionEventHandler(Application_ThreadException);
                PLCRamMode = false;
                try
                {
                    // The registry probe is optional: an exception just stops it, and start-up
                    // goes on.
                    LoadSoftwareSettings();
                }
                catch { }

                try
                {
                    // A missing or unreadable Settings.xml makes Load rethrow, which leaves
                    // Settings null. The next block then replaces it with defaults and writes them
                    // to disk, creating the configuration folder first if needed.
                    Settings = ModuloSketchAppSettings.Load(GetDocumentsConfigPath() + "\\Settings.xml");
                }
                catch { }
                if (Settings == null)
                {
                    Settings = new ModuloSketchAppSettings();
                    if(!System.IO.Directory.Exists(GetDocumentsConfigPath()))
                    {
                        System.IO.Directory.CreateDirectory(GetDocumentsConfigPath());
                    }
                    ModuloSketchAppSettings.Save(GetDocumentsConfigPath() + "\\Settings.xml" , Settings);
                }

                // Defaults are created before the load calls, so a load that fails or swallows its
                // error still leaves usable objects.
                Channel = new Channel();
                ComSettings = new ComSettings();
                RemoteComSettings = new ModemSettings();
                try
                {
                    // Load runs before the two communication-settings loads because it creates the
                    // configuration folder they open their files in.
                    Load();
                }
                catch (System.IO.FileNotFoundException)
                {
                    Save();
                }

                try
                {
                    LoadComSettings();
                }
                catch (System.IO.FileNotFoundException)
                {
                    SaveComSettings();
                }

                try
                {
                    LoadRemoteComSettings();
                }
                catch (System.IO.FileNotFoundException)
                {
                    SaveRemoteComSettings();
                }


                LoadEUs();
                // The block library, like the sensors, is generated on first run: without it the
                // library tree is empty.
                if (!System.IO.Directory.Exists(GetDocumentsPath() + "\\" + LIBRARY_PATH))
                    Library.CreateLibrary();
                // Must come before MainForm is constructed, or its controls keep the classic look.
                System.Windows.Forms.Application.EnableVisualStyles();
                System.Windows.Forms.Application.DoEvents();
                System.Windows.Forms.Application.DoEvents();
                // The raw arguments are passed on; GetCommandLineArgs puts the program path at
                // element 0.
                MainForm = new PLCSketch.MainForm(args);
                System.Windows.Forms.Application.Run(MainForm);
            }
            else
            {
                MessageBox.Show(ResStrings.MESSAGE_ADMINPRIVILEGES, "Modulo Sketch", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }

        }
        /// <summary>
        /// Builds a plain-text report and shows it modally in UIUnhandledException. The report
        /// holds the time, product version, OS version and the default mail client's registry
        /// value, then the exception's text, target method, stack and source. The registry read
        /// gives "none" when the key has no default value, and a fixed fallback text is used when
        /// the key is missing or the read throws.
        /// </summary>
        private static void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            object emaildefault = null;
            string assemblyName = null;
            try
            {
                emaildefault = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\Clients\\Mail", "", "none");
            }
            catch { }
            if (emaildefault == null)
            {
                emaildefault = "Nessuna Email";
            }
            if (assemblyName == null)
            {
                assemblyName = "Sconosciuta";
            }
            UIUnhandledException wnd = new UIUnhandledException("Data:" + System.DateTime.Now.ToLongDateString() + "    " + System.DateTime.Now.ToLongTimeString() +
                                  "\r\nVersione:" + Application.ProductVersion +
                                  "\r\nSistema Operativo:" + System.Environment.OSVersion.ToString() +
                                  "\r\nEmail Utilizzatore:" + emaildefault.ToString() +
                                  "\r\n=====================================================================================" +
                                  "\r\nException:" + (e.ExceptionObject as System.Exception).ToString() +
                                  "\r\n=====================================================================================" +
                                  "\r\nTarget:" + (e.ExceptionObject as System.Exception).TargetSite.ToString() +
                                  "\r\n=====================================================================================" +
                                  "\r\nnStack:" + (e.ExceptionObject as System.Exception).StackTrace.ToString() +
                                  "\r\n=====================================================================================" +
                                  "\r\nSource:" + (e.ExceptionObject as System.Exception).Source.ToString() +
                                  "\r\n=====================================================================================", e);
            wnd.ShowDialog();
        }
        /// <summary>
        /// Shows the full exception text. When the box closes, the message loop goes on, so the
        /// failing operation is abandoned but the program stays open.
        /// </summary>
        private static void Application_ThreadException(object sender, ThreadExceptionEventArgs e)
        {
            if (e != null)
            {
                MessageBox.Show(e.Exception.ToString(), "Modulo Sketch", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }


        /// <summary>
        /// Appends a line ending in CRLF and moves the caret to the end of the text. It touches the
        /// TextBox directly, so it must be called on the UI thread.
        /// </summary>
        public static void AddOutputString(string text)
        {
            OutputWindow.AppendText(text + "\r\n");
            OutputWindow.SelectionStart = OutputWindow.Text.Length;
        }
        /// <summary>
        /// Same, with a time-of-day prefix to the millisecond, e.g. "[14:03:07.250] text".
        /// </summary>
        public static void AddOutputStringWithTime(string text)
        {
            OutputWindow.AppendText("[" + System.DateTime.Now.ToString("HH:mm:ss.fff") + "] " + text + "\r\n");
            OutputWindow.SelectionStart = OutputWindow.Text.Length;
        }
        /// <summary>
        /// Adds no line break, so successive calls join on one line until a call that adds one.
        /// </summary>
        public static void AddOutputStringNoNewLine(string text)
        {
            OutputWindow.AppendText(text);
            OutputWindow.SelectionStart = OutputWindow.Text.Length;
        }

        /// <summary>
        /// Adds the message to the activity list and to Messages. The first column shows the
        /// description with each CRLF turned into a space, so "A\r\nB" shows as "A B"; the second
        /// column shows the context, and Tag keeps the original object on the item. Image index 0
        /// marks messages, 1 warnings and 2 errors. When WriteAlsoOutputWindow is set, the output
        /// line is "&lt;localized label&gt;:&lt;description&gt;" with the original line breaks
        /// kept.
        /// </summary>
        public static void AddMessage(Message message)
        {
            ListViewItem.ListViewSubItem[] subitems = new ListViewItem.ListViewSubItem[2];
            subitems[0] = new ListViewItem.ListViewSubItem();
            subitems[1] = new ListViewItem.ListViewSubItem();
            subitems[0].Text = message.Description.Replace("\r\n", " ");
            subitems[1].Text = message.Context;

            ListViewItem item = new ListViewItem(subitems, 0);
            item.ImageIndex = 0;
            item.Tag = message;
            Activities.Items.Add(item);
            Messages.Add(message);
            if (App.WriteAlsoOutputWindow)
            {
                App.AddOutputString(App.Resources.GetString("REBUILD_STRING_MESSAGE") + ":" + message.Description);
            }
        }
        /// <summary>
        /// Same as AddMessage, but with image 1, the Warnings list and the warning label.
        /// </summary>
        public static void AddWarning(Warning warning)
        {
            ListViewItem.ListViewSubItem[] subitems = new ListViewItem.ListViewSubItem[2];
            subitems[0] = new ListViewItem.ListViewSubItem();
            subitems[1] = new ListViewItem.ListViewSubItem();
            subitems[0].Text = warning.Description.Replace("\r\n", " ");
            subitems[1].Text = warning.Context;

            ListViewItem item = new ListViewItem(subitems, 1);
            item.ImageIndex = 1;
            item.Tag = warning;

            Activities.Items.Add(item);
            App.Warnings.Add(warning);
            if (App.WriteAlsoOutputWindow)
            {
                App.AddOutputString(App.Resources.GetString("REBUILD_STRING_WARNING") + ":" + warning.Description);
            }
        }
        /// <summary>
        /// Same as AddMessage, but with image 2, the Errors list and the error label.
        /// </summary>
        public static void AddError(Error error)
        {
            ListViewItem.ListViewSubItem[] subitems = new ListViewItem.ListViewSubItem[2];
            subitems[0] = new ListViewItem.ListViewSubItem();
            subitems[1] = new ListViewItem.ListViewSubItem();
            subitems[0].Text = error.Description.Replace("\r\n", " ");
            subitems[1].Text = error.Context;

            ListViewItem item = new ListViewItem(subitems, 2);
            item.ImageIndex = 2;
            item.Tag = error;

            Activities.Items.Add(item);
            Errors.Add(error);
            if (App.WriteAlsoOutputWindow)
            {
                App.AddOutputString(App.Resources.GetString("REBUILD_STRING_ERROR") + ":" + error.Description);
            }
        }

        static void ErrorHandler(object sender, UnhandledExceptionEventArgs args)
        {
            System.Exception e = (Exception)args.ExceptionObject;
            MessageBox.Show("Eccezione : " + e.Message, "Modulo Sketch");
        }

        /// <summary>
        /// Picks the first serial port whose upper-cased description contains either of two fixed
        /// adapter names. It stores that port in a fresh ComSettings (other fields at their
        /// defaults), saves it and returns the port name. When nothing matches or the enumeration
        /// throws, it returns an empty string and ComSettings is left unchanged.
        /// </summary>
        public static string CreateDefaultComPort()
        {
            try
            {
                System.Collections.ArrayList comportsinfo;
                comportsinfo = COMPortInfo.GetCOMPortsInfo();
                foreach (COMPortInfo portinfo in comportsinfo)
                {
                    if (portinfo.Description.ToUpper().Contains("MOXA USB") || portinfo.Description.ToUpper().Contains("USB SERIAL PORT"))
                    {
                        ComSettings = new ComSettings();
                        ComSettings.Port = portinfo.Name;
                        PLCSketch.App.SaveComSettings();
                        return portinfo.Name;
                    }
                }
                return "";
            }
            catch
            {
                return "";
            }
        }

        #region Channels Settings
        /// <summary>
        /// Checks the four channel settings in a fixed order (serial, UDP, TCP, reverse TCP) and
        /// takes the first enabled one, so with serial and UDP both enabled, serial wins. When none
        /// is enabled, ConnectionType keeps its earlier value. Each settings object is dereferenced
        /// in turn until a match, so those objects must be assigned before this runs.
        /// </summary>
        internal static void CheckConnectionType()
        {
            if (SerialChannelSettings.Enabled)
            {
                PLCSketch.App.ConnectionType = Channel.ConnectionTypes.SerialConnection;
            }
            else if (UDPChannelSettings.Enabled)
            {
                PLCSketch.App.ConnectionType = Channel.ConnectionTypes.UDPConnection;
            }
            else if (TcpIpChannelSettings.Enabled)
            {
                PLCSketch.App.ConnectionType = Channel.ConnectionTypes.TCPIPConnection;
            }
            else if (TcpIpReverseChannelSettings.Enabled)
            {
                PLCSketch.App.ConnectionType = Channel.ConnectionTypes.TCPIPReverseConnection;
            }
        }

        /// <summary>
        /// Writes one localized line to the output window for a channel failure, and writes nothing
        /// when Channel is null. Three specific error codes each pick their own resource string:
        /// two are filled with the channel description, and one with the PLC name and code, written
        /// only when plc is given. Any other code gets the generic cannot-open text.
        /// </summary>
        internal static void OutputComChannelError(LorleLor.IO.IOException e, PLC plc)
        {
            if (Channel != null)
            {
                if ((int)e.ErrorCode == -1073477120)
                {
                    PLCSketch.App.AddOutputString(string.Format(App.Resources.GetString("COMUNICATIONCH_ERROR_PORTBUSY"), PLCSketch.App.Channel.ChannelDescription()));
                }
                else if ((int)e.ErrorCode == -1073477119)
                {
                    PLCSketch.App.AddOutputString(string.Format(App.Resources.GetString("COMUNICATIONCH_ERROR_PORTERROR"), PLCSketch.App.Channel.ChannelDescription()));
                }
                else if ((int)e.ErrorCode == -1073477088)
                {
                    if (plc != null)
                        PLCSketch.App.AddOutputString(string.Format(App.Resources.GetString("UPLOAD_ERROR_PLCNOTCONNECT"), plc.Name, plc.Code));
                }
                else
                {
                    PLCSketch.App.AddOutputString(string.Format(App.Resources.GetString("COMUNICATIONCH_ERROR_CANNOTOPEN"), Channel.ChannelDescription()));
                }
            }
        }

        #endregion
    }
}
