// Stand-in for the client engine SelriVo.Runtime.UIEngine in the WPF build.
// 011 Runtime/UIEngine.cs is the Silverlight engine (browser page, isolated storage, XAP parts,
// PollingDuplex) and stays out of the build; this class holds the members of it that the built
// files call (OPCGroup, ItemEntity, the icons and dialogs), taken from UIEngine.cs, with the server's
// duplex bindings in place of PollingDuplexHttpBinding and the plant's synoptics read from an
// assembly already loaded instead of a downloaded XAP. Run starts the desktop exe (SelriVo.exe, the
// App 007 generates) as UIEngine.Run started the web client, with the steps of its logon and
// desktop pages (Silverlight or missing) in the engine: see the Desktop region.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Reflection;
using System.ServiceModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using SelriVo.Runtime.Controls;
using SelriVo.Runtime.ScadaServices;
using SelriVo.Serialization;

namespace SelriVo.Runtime
{
    public class UIEngine
    {
        internal LicenseDescriptor CurrentLicense;
        static int m_UniqueIDRequest;
        Dictionary<int, EventHandler<BrowseDataLoggerCompletedEventArgs>> m_browsetrenddelegates = new Dictionary<int, EventHandler<BrowseDataLoggerCompletedEventArgs>>();
        Dictionary<int, EventHandler<QueryTrendCompletedEventArgs>> m_querytrenddelegates = new Dictionary<int, EventHandler<QueryTrendCompletedEventArgs>>();
        Dictionary<int, EventHandler<ScadaServices.DownloadTrendCompletedEventArgs>> m_downloadtrenddelegates = new Dictionary<int, EventHandler<ScadaServices.DownloadTrendCompletedEventArgs>>();

        #region Events

        public delegate void ServiceConnectedDelegate(object sender, ServiceConnectedEventArgs e);
        public event ServiceConnectedDelegate ServiceConnected;
        public class ServiceConnectedEventArgs : EventArgs
        {
            public readonly bool Connected;

            public ServiceConnectedEventArgs(bool connected)
            {
                Connected = connected;
            }
        }
        public delegate void ServiceDisconnectedDelegate(object sender, ServiceDisconnectedEventArgs e);
        public event ServiceDisconnectedDelegate ServiceDisconnected;
        public class ServiceDisconnectedEventArgs : EventArgs
        {
        }
        public delegate void UserLoggedDelegate(object sender, UserLoggedEventArgs e);
        public event UserLoggedDelegate UserLogged;
        public class UserLoggedEventArgs : EventArgs
        {
            public readonly bool Logged;
            public readonly bool LicenseLimit;
            public UserLoggedEventArgs(bool logged, bool licenselimit)
            {
                Logged = logged;
                LicenseLimit = licenselimit;
            }

        }
        public delegate void BrowsePlantCompletedDelegate(object sender, BrowsePlantCompletedEventArgs e);
        public event BrowsePlantCompletedDelegate BrowsePlantCompleted;
        public class BrowsePlantCompletedEventArgs : EventArgs
        {
            public readonly bool Success;
            public BrowsePlantCompletedEventArgs(bool success)
            {
                Success = success;
            }
        }
        public delegate void OpenPlantCompletedDelegate(object sender, OpenPlantCompletedEventArgs e);
        public event OpenPlantCompletedDelegate OpenPlantCompleted;
        public class OpenPlantCompletedEventArgs : EventArgs
        {
            public readonly bool Success;
            public readonly bool LicenseLimits;
            public readonly string PlantName;
            public OpenPlantCompletedEventArgs(bool success, bool licenselimits, string plantname)
            {
                Success = success;
                LicenseLimits = licenselimits;
                PlantName = plantname;
            }
        }
        public delegate void OpenSynopticCompletedDelegate(object sender, OpenSynopticCompletedEventArgs e);
        public event OpenSynopticCompletedDelegate OpenSynopticCompleted;
        public class OpenSynopticCompletedEventArgs : EventArgs
        {
            public readonly bool Success;
            public readonly Synoptic Synoptic;
            public readonly string PlantName;
            public OpenSynopticCompletedEventArgs(Synoptic synoptic, bool success)
            {
                this.Synoptic = synoptic;
                Success = success;
            }
        }
        public delegate void CloseSynopticCompletedDelegate(object sender, CloseSynopticCompletedEventArgs e);
        public event CloseSynopticCompletedDelegate CloseSynopticCompleted;
        public class CloseSynopticCompletedEventArgs : EventArgs
        {
            public readonly Synoptic Synoptic;
            public readonly string PlantName;
            public CloseSynopticCompletedEventArgs(Synoptic synoptic)
            {
                this.Synoptic = synoptic;
            }
        }
        public delegate void AcquireAlarmsCompletedDelegate(object sender, AcquireAlarmsCompletedEventArgs e);
        public event AcquireAlarmsCompletedDelegate AcquireAlarmsCompleted;
        public class AcquireAlarmsCompletedEventArgs : EventArgs
        {
            public readonly bool Success;
            public AcquireAlarmsCompletedEventArgs(bool success)
            {
                Success = success;
            }
        }
        public delegate void ResetAlarmsCompletedDelegate(object sender, ResetAlarmsCompletedEventArgs e);
        public event ResetAlarmsCompletedDelegate ResetAlarmsCompleted;
        public class ResetAlarmsCompletedEventArgs : EventArgs
        {
            public readonly bool[] Results;
            public ResetAlarmsCompletedEventArgs(bool[] results)
            {
                Results = results;
            }
        }
        public delegate void AlarmsReadCompletedDelegate(object sender, AlarmsReadCompletedEventArgs e);
        public event AlarmsReadCompletedDelegate AlarmsReadCompleted;
        public class AlarmsReadCompletedEventArgs : EventArgs
        {
            public List<AlarmDescriptor> Alarms;
            public bool Result;
            public AlarmsReadCompletedEventArgs(List<AlarmDescriptor> alarms, bool result)
            {
                Alarms = alarms;
                Result = result;
            }
        }
        public delegate void BrowseDataLogger2CompletedDelegate(object sender, BrowseDataLogger2CompletedEventArgs e);
        public event BrowseDataLogger2CompletedDelegate BrowseDataLoggerCompleted;
        public class BrowseDataLogger2CompletedEventArgs : EventArgs
        {
            public readonly bool Success;
            public readonly int ClientRequestID;
            public readonly List<TrendDescriptor> Trends;
            public readonly List<OPCNetElementDescriptor> Items;
            public BrowseDataLogger2CompletedEventArgs(bool success, List<OPCNetElementDescriptor> items,List<TrendDescriptor> trends, int oclientRequestID)
            {
                Trends = trends;
                Items = items;
                Success = success;
                ClientRequestID = oclientRequestID;
            }
        }
        public delegate void QueryTrendCompletedDelegate(object sender, QueryTrendCompleted2EventArgs e);
        public event QueryTrendCompletedDelegate QueryTrendCompleted;
        public class QueryTrendCompleted2EventArgs : EventArgs
        {
            public readonly bool Success;
            public readonly int Records;
            public readonly int serverID;
            public readonly int ClientRequestID;
            public QueryTrendCompleted2EventArgs(bool success , int records,int serverid, int oClientRequestID)
            {
                Success = success;
                Records = records;
                serverID = serverid;
                ClientRequestID = oClientRequestID;
            }
        }
        public delegate void DownloadTrendCompletedDelegate(object sender, DownloadTrendCompletedEventArgs e);
        public event DownloadTrendCompletedDelegate DownloadTrendCompleted;
        public class DownloadTrendCompletedEventArgs : EventArgs
        {
            public readonly bool Success;
            public readonly bool EndData;
            public readonly int ClientRequestID;
            public readonly byte[] Data;
            public DownloadTrendCompletedEventArgs(bool success, bool enddata,byte[] data, int oclientRequestID)
            {
                Success = success;
                EndData = enddata;
                ClientRequestID = oclientRequestID;
                Data = data;
            }
        }
        public delegate void LoginCompletedDelegate(object sender, LoginCompletedArgs e);
        public event LoginCompletedDelegate LoginCompleted;
        public delegate void LoadAlarmsConfigurationCompletedDelegate(object sender, LoadAlarmsConfigurationCompletedEventArgs e);
        public event LoadAlarmsConfigurationCompletedDelegate LoadAlarmsConfigurationCompleted;
        public class LoadAlarmsConfigurationCompletedEventArgs : EventArgs
        {
            public List<AlarmConfigDescriptor> Alarms;
            public List<RecipientDescriptor> Recipients;
            public bool Result;
            public LoadAlarmsConfigurationCompletedEventArgs(List<AlarmConfigDescriptor> alarms, List<RecipientDescriptor> recipients, bool result)
            {
                Alarms = alarms;
                Recipients = recipients;
                Result = result;
            }
        }
        public delegate void SaveAlarmsConfigurationCompletedDelegate(object sender, SaveAlarmsConfigurationCompletedEventArgs e);
        public event SaveAlarmsConfigurationCompletedDelegate SaveAlarmsConfigurationCompleted;
        public class SaveAlarmsConfigurationCompletedEventArgs : EventArgs
        {
            public bool Result;
            public SaveAlarmsConfigurationCompletedEventArgs(bool result)
            {
                Result = result;
            }
        }
        public class LoginCompletedArgs : EventArgs
        {
            public readonly bool Success;
            public LoginCompletedArgs(bool success)
            {
                Success = success;
            }
        }
        #endregion

        bool m_connected;
        bool m_readingAlarms = false;
        bool m_alarmQuickMode = false;
        internal Plant m_currentPlant = null;
        internal Dictionary<int, OPCGroup> m_ScadaGroups;
        internal ScadaServicesClient m_ServiceProxy = null;
        public UserDescriptor CurrentUser = null;

        internal int m_TimeoutCounter = 0;
        System.Windows.Threading.DispatcherTimer m_OperationsTimer;

        public UIEngine()
        {
            m_ScadaGroups = new Dictionary<int, OPCGroup>();

            m_OperationsTimer = new System.Windows.Threading.DispatcherTimer();
            m_OperationsTimer.Interval = TimeSpan.FromSeconds(1.0);
            m_OperationsTimer.Tick += new EventHandler(m_OperationsTimer_Tick);
            m_OperationsTimer.Start();
            CurrentLicense = new LicenseDescriptor();
            // Hooking the UI Engine to Runtime Helper
            RuntimeHelper.UIEngine = this;
        }

        public bool Connected
        {
            get
            {
                return m_connected;
            }
        }

        public Plant CurrentPlant
        {
            get
            {
                return m_currentPlant;
            }
        }

        /// <summary>
        /// Connects to the service at serviceaddress and creates the session (UIEngine.cs
        /// BeginConnectingToService, with a duplex binding that net48 has).
        /// </summary>
        public void Open(string serviceaddress)
        {
            try
            {
                // The server's bindings: net.tcp addresses take NetTcpBinding, others WSDualHttpBinding.
                System.ServiceModel.Channels.Binding binding = new Uri(serviceaddress).Scheme == Uri.UriSchemeNetTcp
                    ? (System.ServiceModel.Channels.Binding)new NetTcpBinding(SecurityMode.None) { MaxReceivedMessageSize = 10000000 }
                    : new WSDualHttpBinding(WSDualHttpSecurityMode.None) { MaxReceivedMessageSize = 10000000 };
                binding.ReceiveTimeout = TimeSpan.FromSeconds(60);
                binding.SendTimeout = TimeSpan.FromSeconds(60);
                binding.OpenTimeout = TimeSpan.FromSeconds(60);
                binding.CloseTimeout = TimeSpan.FromSeconds(60);

                if (m_ServiceProxy != null)
                {
                    m_ServiceProxy.Abort();
                    m_ServiceProxy = null;
                }
                m_ServiceProxy = new ScadaServicesClient(binding, new EndpointAddress(serviceaddress));

                m_ServiceProxy.ChannelFactory.Faulted += new EventHandler(InnerChannel_Faulted);
                m_ServiceProxy.ChannelFactory.Opened += new EventHandler(InnerChannel_Opened);

                m_ServiceProxy.CreateSessionCompleted += new EventHandler<CreateSessionCompletedEventArgs>(EndConnectingToService);
                m_ServiceProxy.CreateSessionAsync("Desktop App", "Silverlight Web Client", 60);
            }
            catch
            {
                if (ServiceConnected != null) ServiceConnected(this, new ServiceConnectedEventArgs(false));
            }
        }

        /// <summary>
        /// Makes the plant of the given application current, with one Synoptic per
        /// SelriVo.Icons.SynopticCanvas type of the assembly (the loop of UIEngine.cs EndOpenPlant).
        /// </summary>
        public void OpenPlant(Plant plant, Assembly assembly)
        {
            m_currentPlant = plant;
            m_currentPlant.ApplicationAssembly = assembly;
            m_currentPlant.Synoptics.Clear();
            string ns = "SelriVo." + m_currentPlant.ApplicationName;
            foreach (Type t in assembly.GetTypes())
            {
                if (t.FullName.Contains(ns) && t.BaseType.FullName == "SelriVo.Icons.SynopticCanvas")
                {
                    try
                    {
                        Synoptic Synoptic = new Synoptic(t.Name);
                        Synoptic.SynopticType = t;
                        Synoptic.UserInterface = assembly.CreateInstance(t.FullName) as Canvas;
                        m_currentPlant.Synoptics.Add(Synoptic);
                    }
                    catch
                    {
                    }
                }
            }
            m_currentPlant.Synoptics.Sort();
        }

        /// <summary>The alarm polling of UIEngine.cs: every 5 s, or every second in quick mode.</summary>
        void m_OperationsTimer_Tick(object sender, EventArgs e)
        {
            if (m_ServiceProxy != null && m_connected == true)
            {
                if (m_ServiceProxy.State == System.ServiceModel.CommunicationState.Opened)
                {
                    if (RuntimeHelper.UIEngine.CurrentPlant != null)
                    {
                        // Each 5 seconds check for alarms
                        if (!m_alarmQuickMode)
                        {
                            if (m_TimeoutCounter % 5 == 0 && AlarmsReadCompleted != null)
                            {
                                GetAlarms();
                            }
                        }
                        else
                        {
                            GetAlarms();
                        }
                    }
                }
                else
                {
                    m_connected = false;
                }
            }
            m_TimeoutCounter++;
        }

        void EndLogin(object sender, LoginCompletedEventArgs e)
        {
            m_ServiceProxy.LoginCompleted -= new EventHandler<LoginCompletedEventArgs>(EndLogin);
            if (e.Error == null)
            {
                if (e.Result == ServiceResult.Success)
                {
                    CurrentUser = e.user;
                    CurrentLicense = e.license;
                    if (UserLogged != null) UserLogged(this, new UserLoggedEventArgs(true, false));
                    if (LoginCompleted != null) LoginCompleted(this, new LoginCompletedArgs(true));
                }
                else
                {
                    if (UserLogged != null) UserLogged(this, new UserLoggedEventArgs(false, e.Result == ServiceResult.LicenseLimit));
                    if (LoginCompleted != null) LoginCompleted(this, new LoginCompletedArgs(false));
                }
            }
            else
            {
                m_connected = false;
                if (ServiceDisconnected != null) ServiceDisconnected(this, new ServiceDisconnectedEventArgs());
                if (LoginCompleted != null) LoginCompleted(this, new LoginCompletedArgs(false));
            }
        }

        /// <summary>
        /// Opens a Synoptic given its name
        /// </summary>
        /// <param name="synopticname"></param>
        public void OpenSynoptic(string synopticname)
        {
            // Riterno il sinottico dato il nome
            // Attenzione! Non viene controllata la corrispondenza 100% tra nome Sinottico e sinottico!!!
            Synoptic synoptic = GetSynoptic(synopticname);

            if (synoptic != null)
            {
                try
                {
                    // Provo ad avanziare
                    synoptic.UserInterface = m_currentPlant.ApplicationAssembly.CreateInstance(synoptic.SynopticType.FullName) as Canvas;
                    synoptic.OPCServerName = (string)synoptic.UserInterface.GetType().GetProperty("OPCServerName").GetValue(synoptic.UserInterface, null);

                    // Associo i dati al sinottico

                    List<ItemEntity> itemEntities = new List<ItemEntity>();
                    List<OPCItem> items = new List<OPCItem>();
                    OPCGroup sg = new OPCGroup();
                    // Create Items

                    GetSynopticItemEntities(synoptic.UserInterface, ref itemEntities);
                    // Per ogni ItemEntity prendo le OPCItem e le metto nella lista delle item da creare
                    foreach (ItemEntity entity in itemEntities)
                    {
                        sg.AddItems(entity.Items);
                    }

                    if (itemEntities.Count > 0)
                    {
                        sg.CreateGroupCompleted += SynopticGroup_CreateGroupCompleted;
                        sg.Tag = synoptic;
                        sg.Create(synoptic.OPCServerName);
                    }
                    else
                    {
                        if (OpenSynopticCompleted != null) OpenSynopticCompleted(this, new OpenSynopticCompletedEventArgs(synoptic, true));

                    }
                }
                catch
                {
                    // on error perform the event OpenSynopticCompleted
                    if (OpenSynopticCompleted != null) OpenSynopticCompleted(this, new OpenSynopticCompletedEventArgs(synoptic, false));
                }
            }
            else
            {
                if (OpenSynopticCompleted != null) OpenSynopticCompleted(this, new OpenSynopticCompletedEventArgs(null, false));
            }
        }

        public void GetSynopticItemEntities(DependencyObject root, ref List<ItemEntity> ItemEntities)
        {
            for (int i = 0; i < VisualTreeHelper.GetChildrenCount(root); i++)
            {
                FrameworkElement child = (FrameworkElement)VisualTreeHelper.GetChild(root, i);
                // Attempt to set security level
                Type type = child.GetType();
                if (child.GetType().BaseType.FullName == "SelriVo.Icons.IconBase")
                {
                    byte level = Convert.ToByte(child.GetType().GetProperty("SecurityReadLevel").GetValue(child, null));
                    if (level > ((byte)CurrentUser.Level))
                    {
                        child.Visibility = Visibility.Collapsed;
                        continue;
                    }
                }

                // Reflected Bindings
                FieldInfo[] fieldsInfo = child.GetType().GetFields(BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic);
                foreach (FieldInfo fieldInfo in fieldsInfo)
                {
                    if (fieldInfo.FieldType == typeof(DependencyProperty))
                    {
                        // Getting the dependency property.
                        DependencyProperty dp = (DependencyProperty)fieldInfo.GetValue(null);
                        BindingExpression expression = child.GetBindingExpression(dp);
                        if (expression != null)
                        {
                            ItemEntity wrapper = null;
                            if (expression.ParentBinding is SEBinding)
                            {

                                if (expression.ParentBinding is SEBooleanBinding)
                                {
                                    SEBooleanBinding binding = expression.ParentBinding as SEBooleanBinding;

                                    // Making clone of the binding
                                    SEBooleanBinding b = SEBooleanBinding.Clone(binding);
                                    wrapper = new ItemEntity(b, child);
                                    ItemEntities.Add(wrapper);
                                    b.Source = wrapper;

                                    // Setting a converter if needed
                                    b.Converter = new BooleanConverter(b.Inverse);

                                    // Restoring the binding
                                    child.SetBinding(dp, b);
                                }
                                if (expression.ParentBinding is SENumericBinding)
                                {
                                    SENumericBinding binding = expression.ParentBinding as SENumericBinding;

                                    // Making clone of the binding
                                    SENumericBinding b = SENumericBinding.Clone(binding);
                                    wrapper = new ItemEntity(b, child);
                                    ItemEntities.Add(wrapper);
                                    b.Source = wrapper;

                                    // Setting a converter if needed
                                    b.Converter = new NumericConverter(b.Format, b.UM, b.MinValue, b.MaxValue, b.Formula, b.InvFormula);

                                    // Restoring the binding
                                    child.SetBinding(dp, b);
                                }
                                if (expression.ParentBinding is SEDateTimeBinding)
                                {
                                    SEDateTimeBinding binding = expression.ParentBinding as SEDateTimeBinding;

                                    // Making clone of the binding
                                    SEDateTimeBinding b = SEDateTimeBinding.Clone(binding);
                                    wrapper = new ItemEntity(b, child);
                                    ItemEntities.Add(wrapper);
                                    b.Source = wrapper;

                                    // Setting a converter if needed
                                    b.Converter = new DateTimeConverter();

                                    // Restoring the binding
                                    child.SetBinding(dp, b);
                                }
                                if (expression.ParentBinding is SEVisibilityBinding)
                                {
                                    SEVisibilityBinding binding = expression.ParentBinding as SEVisibilityBinding;

                                    // Making clone of the binding
                                    SEVisibilityBinding b = SEVisibilityBinding.Clone(binding);
                                    wrapper = new ItemEntity(b, child);
                                    ItemEntities.Add(wrapper);
                                    b.Source = wrapper;

                                    // Setting a converter if needed
                                    b.Converter = new VisibilityConverter(b.Inverse);

                                    // Restoring the binding
                                    child.SetBinding(dp, b);
                                }
                                if (wrapper != null)
                                {
                                    if (ItemEntity.IsIconBase(type))
                                    {
                                        type.InvokeMember("AddItemEntity", BindingFlags.Public | BindingFlags.InvokeMethod, null, child, new object[] { wrapper });
                                        if (Convert.ToByte(type.GetProperty("SecurityReadLevel").GetValue(child, null)) > ((byte)CurrentUser.Level)) child.Visibility = Visibility.Collapsed;
                                    }
                                }
                            }
                        }
                    }
                }
                GetSynopticItemEntities(child, ref ItemEntities);
            }
        }

        void ConvertItemID(SEBinding binding)
        {
        }

        /// <summary>
        /// Returns a synoptic given its name
        /// </summary>
        /// <param name="synopticname"></param>
        /// <returns></returns>
        public Synoptic GetSynoptic(string synopticname)
        {
            // Riterno il sinottico dato il nome
            // Attenzione! Non viene controllata la corrispondenza 100% tra nome Sinottico e sinottico!!!
            foreach (Synoptic synoptic in m_currentPlant.Synoptics)
            {
                if (synoptic.Name == synopticname) return synoptic;
            }
            return null;
        }

        /// <summary>
        /// Closes a Synoptic given its name
        /// </summary>
        /// <param name="synopticname"></param>
        public void CloseSynoptic(string synopticname)
        {
            // Riterno il sinottico dato il nome
            // Attenzione! Non viene controllata la corrispondenza 100% tra nome Sinottico e sinottico!!!
            Synoptic synoptic = GetSynoptic(synopticname);
            if (synoptic != null)
            {
                if (synoptic.Group != null)
                {
                    synoptic.Group.Tag = synoptic;
                    synoptic.Group.RemoveGroupCompleted += new OPCGroup.RemoveGroupCompletedDelegate(Group_RemoveGroupCompleted);
                    synoptic.Group.Remove();
                }

            }
        }

        void Group_RemoveGroupCompleted(object sender, OPCGroup.RemoveGroupCompletedEventArgs e)
        {
            // Raccolgo la variabile passata al gruppo e raccolgo il sinottico associato
            Synoptic synoptic = e.Group.Tag as Synoptic;
            synoptic.Open = false;
            e.Group.Tag = null;
            if (CloseSynopticCompleted != null) CloseSynopticCompleted(this, new CloseSynopticCompletedEventArgs(synoptic));
        }

        public void RefreshSynoptic(string synopticname, bool device)
        {
            Synoptic synoptic = GetSynoptic(synopticname);
            if (synoptic != null && synoptic.Group != null)
                synoptic.Group.Refresh(synoptic.OPCServerName, device);
        }

        void SynopticGroup_CreateGroupCompleted(object sender, OPCGroup.CreateGroupCompletedEventArgs e)
        {
            e.Group.CreateGroupCompleted -= SynopticGroup_CreateGroupCompleted;
            if (e.Group.Tag != null && e.Group.Tag is Synoptic)
            {
                ((Synoptic)e.Group.Tag).Open = true;
                ((Synoptic)e.Group.Tag).Group = e.Group;
                e.Group.GroupCreated = true;

                DependencyObject root = ((Synoptic)e.Group.Tag).UserInterface;
                for (int i = 0; i < VisualTreeHelper.GetChildrenCount(root); i++)
                {
                    FrameworkElement child = (FrameworkElement)VisualTreeHelper.GetChild(root, i);

                    // Reflected Bindings
                    FieldInfo[] fieldsInfo = child.GetType().GetFields(BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic);
                    foreach (FieldInfo fieldInfo in fieldsInfo)
                    {
                        if (fieldInfo.FieldType == typeof(DependencyProperty))
                        {
                            // Getting the dependency property.
                            DependencyProperty dp = (DependencyProperty)fieldInfo.GetValue(null);
                            BindingExpression expression = child.GetBindingExpression(dp);
                            if (expression != null && expression.ParentBinding is SEBinding)
                            {
                                string id = (expression.ParentBinding as SEBinding).ItemID;
                                foreach (OPCItem item in e.Group.Items)
                                {
                                    if (!item.ItemCreated && item.ItemID == id)
                                    {
                                        (expression.ParentBinding as SEBinding).ItemCreated = false;
                                        child.Opacity = 0.2d;
                                        break;
                                    }
                                    else
                                    {
                                        (expression.ParentBinding as SEBinding).ItemCreated = true;
                                    }
                                }
                            }
                        }
                    }
                }


                if (OpenSynopticCompleted != null) OpenSynopticCompleted(this, new OpenSynopticCompletedEventArgs((Synoptic)e.Group.Tag, true));

            }
            else
            {
                if (OpenSynopticCompleted != null) OpenSynopticCompleted(this, new OpenSynopticCompletedEventArgs(null, false));
            }
        }

        void EndConnectingToService(object sender, CreateSessionCompletedEventArgs e)
        {
            m_ServiceProxy.CreateSessionCompleted -= new EventHandler<CreateSessionCompletedEventArgs>(EndConnectingToService);
            if (e.Error == null && e.Result == ServiceResult.Success)
            {
                m_connected = true;
                m_ServiceProxy.DataChangedReceived += new EventHandler<DataChangedReceivedEventArgs>(OnDataChangedReceived);
                if (ServiceConnected != null) ServiceConnected(this, new ServiceConnectedEventArgs(true));
            }
            else
            {
                if (ServiceConnected != null) ServiceConnected(this, new ServiceConnectedEventArgs(false));
            }
        }

        void InnerChannel_Opened(object sender, EventArgs e)
        {
        }

        void InnerChannel_Faulted(object sender, EventArgs e)
        {
        }

        public bool Login(string username, string password,  UserSecurityCategories requestedlevel)
        {
            if (Connected)
            {
                BeginLogin(username, password, requestedlevel);
                
                return true;
            }
            else
                return false;
        }

        void BeginLogin(string username, string password, UserSecurityCategories requestedlevel)
        {
            m_ServiceProxy.LoginCompleted += new EventHandler<LoginCompletedEventArgs>(EndLogin);
            m_ServiceProxy.LoginAsync(username, password, requestedlevel, username);
        }

        public void AlarmSpeedUp(bool quickmode)
        {
            m_alarmQuickMode = quickmode;
        }

        public void GetAlarms()
        {
            if (!m_readingAlarms)
            {
                m_readingAlarms = true;
                m_ServiceProxy.GetAlarmsCompleted += new EventHandler<GetAlarmsCompletedEventArgs>(EndGetAlarms);
                m_ServiceProxy.GetAlarmsAsync();
            }
        }

        void EndGetAlarms(object sender, GetAlarmsCompletedEventArgs e)
        {
            m_readingAlarms = false;
            m_ServiceProxy.GetAlarmsCompleted -= new EventHandler<GetAlarmsCompletedEventArgs>(EndGetAlarms);
            if (e.Error == null && e.Result == ServiceResult.Success)
            {
                if (AlarmsReadCompleted != null)
                {
                    List<AlarmDescriptor> alarms = new List<AlarmDescriptor>();
                    foreach (AlarmDescriptor desc in e.alarms)
                    {
                        alarms.Add(desc);
                    }
                    AlarmsReadCompleted(this, new AlarmsReadCompletedEventArgs(alarms,true));
                }
            }
            else
            {
                if (AlarmsReadCompleted != null) AlarmsReadCompleted(this, new AlarmsReadCompletedEventArgs(null, false));
            }
        }

        public void LoadAlarmsConfiguration()
        {
            m_ServiceProxy.LoadAlarmsConfigurationCompleted += new EventHandler<ScadaServices.LoadAlarmsConfigurationCompletedEventArgs>(EndLoadAlarmsConfigurationCompleted);
            m_ServiceProxy.LoadAlarmsConfigurationAsync();
        }

        void EndLoadAlarmsConfigurationCompleted(object sender, ScadaServices.LoadAlarmsConfigurationCompletedEventArgs e)
        {
            m_ServiceProxy.LoadAlarmsConfigurationCompleted -= new EventHandler<ScadaServices.LoadAlarmsConfigurationCompletedEventArgs>(EndLoadAlarmsConfigurationCompleted);
            if (e.Error == null && e.Result == ServiceResult.Success)
            {
                if (LoadAlarmsConfigurationCompleted != null)
                {
                    List<AlarmConfigDescriptor> alarms = new List<AlarmConfigDescriptor>();
                    foreach (AlarmConfigDescriptor desc in e.alarms)
                    {
                        alarms.Add(desc);
                    }
                    List<RecipientDescriptor> recipients = new List<RecipientDescriptor>();
                    foreach (RecipientDescriptor desc in e.recipients)
                    {
                        recipients.Add(desc);
                    }
                    LoadAlarmsConfigurationCompleted(this, new LoadAlarmsConfigurationCompletedEventArgs(alarms, recipients, true));
                }
            }
            else
            {
                if (LoadAlarmsConfigurationCompleted != null) LoadAlarmsConfigurationCompleted(this, new LoadAlarmsConfigurationCompletedEventArgs(null, null, false));
            }
        }

        public void SaveAlarmsConfiguration(List<AlarmConfigDescriptor> alarms, List<RecipientDescriptor> recipients)
        {
            m_ServiceProxy.SaveAlarmsConfigurationCompleted += new EventHandler<ScadaServices.SaveAlarmsConfigurationCompletedEventArgs>(EndSaveAlarmsConfigurationCompleted);
            ObservableCollection<AlarmConfigDescriptor> alarmsDesc = new ObservableCollection<AlarmConfigDescriptor>();
            ObservableCollection<RecipientDescriptor> recipDesc = new ObservableCollection<RecipientDescriptor>();
            foreach (AlarmConfigDescriptor desc in alarms) alarmsDesc.Add(desc);
            foreach (RecipientDescriptor desc in recipients) recipDesc.Add(desc);
            m_ServiceProxy.SaveAlarmsConfigurationAsync(alarmsDesc, recipDesc);
        }

        void EndSaveAlarmsConfigurationCompleted(object sender, ScadaServices.SaveAlarmsConfigurationCompletedEventArgs e)
        {
            m_ServiceProxy.SaveAlarmsConfigurationCompleted -= new EventHandler<ScadaServices.SaveAlarmsConfigurationCompletedEventArgs>(EndSaveAlarmsConfigurationCompleted);

            if (e.Error == null && e.Result == ServiceResult.Success)
            {
                if (SaveAlarmsConfigurationCompleted != null) SaveAlarmsConfigurationCompleted(this, new SaveAlarmsConfigurationCompletedEventArgs(true));
            }
            else
            {
                if (SaveAlarmsConfigurationCompleted != null) SaveAlarmsConfigurationCompleted(this, new SaveAlarmsConfigurationCompletedEventArgs(false));
            }
        }

        public void BeginBrowseDataLogger(int ClientRequestID)
        {
            lock (this)
            {
                EventHandler<BrowseDataLoggerCompletedEventArgs> handler = new EventHandler<BrowseDataLoggerCompletedEventArgs>(EndBrowseDataLogger);

                m_browsetrenddelegates.Add(ClientRequestID, handler);
                m_ServiceProxy.BrowseDataLoggerCompleted += handler;
                m_ServiceProxy.BrowseDataLoggerAsync(ClientRequestID, ClientRequestID);
            }
        }

        void EndBrowseDataLogger(object sender, BrowseDataLoggerCompletedEventArgs e)
        {
            lock (this)
            {
                int requestID = (int)e.UserState;
                if (m_browsetrenddelegates.ContainsKey(requestID))
                {
                    m_ServiceProxy.BrowseDataLoggerCompleted -= m_browsetrenddelegates[requestID];
                    m_browsetrenddelegates.Remove(requestID);
                }

                if (e.Error == null && e.Result == ServiceResult.Success)
                {
                    if (BrowseDataLoggerCompleted != null) BrowseDataLoggerCompleted(this, new BrowseDataLogger2CompletedEventArgs(true, new List<OPCNetElementDescriptor>(e.items),new List<TrendDescriptor>(e.trends), e.oclientRequestID));
                }
                else
                {
                    if (BrowseDataLoggerCompleted != null) BrowseDataLoggerCompleted(this, new BrowseDataLogger2CompletedEventArgs(false, null, null, requestID));
                }
            }
        }

        public void BeginQueryTrend(int clientRequestID, string name, QueryTrendDescriptor query)
        {
           lock (this)
           {
               EventHandler<QueryTrendCompletedEventArgs> handler = new EventHandler<QueryTrendCompletedEventArgs>(EndQueryTrend);
               m_querytrenddelegates.Add(clientRequestID, handler);
               m_ServiceProxy.QueryTrendCompleted += handler;
               m_ServiceProxy.QueryTrendAsync(clientRequestID, name, query, clientRequestID);
           }
        }

        void EndQueryTrend(object sender, QueryTrendCompletedEventArgs e)
        {
            lock (this)
            {
                int requestID = (int)e.UserState;
                if (m_querytrenddelegates.ContainsKey(requestID))
               {
                   m_ServiceProxy.QueryTrendCompleted -= m_querytrenddelegates[requestID];
                   m_querytrenddelegates.Remove(requestID);
               }
                if (e.Error == null && e.Result == ServiceResult.Success)
                {
                    if (QueryTrendCompleted != null) QueryTrendCompleted(this, new QueryTrendCompleted2EventArgs(true, e.records,e.serverID, e.oclientRequestID));
                }
                else
                {
                    if (QueryTrendCompleted != null) QueryTrendCompleted(this, new QueryTrendCompleted2EventArgs(false, 0, e.Error == null ? e.serverID : 0, requestID));
                }
            }
        }

        public void BeginDownloadTrend(int clientRequestID, int serverID)
        {
            lock (this)
            {
                EventHandler<ScadaServices.DownloadTrendCompletedEventArgs> handler = new EventHandler<ScadaServices.DownloadTrendCompletedEventArgs>(EndBeginDownloadTrend);
                m_downloadtrenddelegates.Add(clientRequestID, handler);
                m_ServiceProxy.DownloadTrendCompleted += handler;
                m_ServiceProxy.DownloadTrendAsync(clientRequestID,serverID, clientRequestID);
            }
        }

        void EndBeginDownloadTrend(object sender, ScadaServices.DownloadTrendCompletedEventArgs e)
        {
            lock (this)
            {
                int requestID = (int)e.UserState;
                if (m_downloadtrenddelegates.ContainsKey(requestID))
                {
                    m_ServiceProxy.DownloadTrendCompleted -= m_downloadtrenddelegates[requestID];
                    m_downloadtrenddelegates.Remove(requestID);
                }

                if (e.Error == null && e.Result == ServiceResult.Success)
                {
                    if (DownloadTrendCompleted != null) DownloadTrendCompleted(this, new DownloadTrendCompletedEventArgs(true,e.EndData,e.data, e.oclientRequestID));
                }
                else
                {
                    if (DownloadTrendCompleted != null) DownloadTrendCompleted(this, new DownloadTrendCompletedEventArgs(false,e.Error == null && e.EndData,null, requestID));
                }
            }
        }

        public void AcquireAlarms(List<AlarmDescriptor> alarms)
        {
            m_ServiceProxy.AcquireAlarmsCompleted += new EventHandler<ScadaServices.AcquireAlarmsCompletedEventArgs>(EndAcquireAlarms);
            ObservableCollection<AlarmDescriptor> alarmsDesc = new ObservableCollection<AlarmDescriptor>();
            foreach (AlarmDescriptor desc in alarms) alarmsDesc.Add(desc);
            m_ServiceProxy.AcquireAlarmsAsync(alarmsDesc);
        }

        void EndAcquireAlarms(object sender, ScadaServices.AcquireAlarmsCompletedEventArgs e)
        {
            m_ServiceProxy.AcquireAlarmsCompleted -= new EventHandler<ScadaServices.AcquireAlarmsCompletedEventArgs>(EndAcquireAlarms);

            if (e.Error == null && e.Result == ServiceResult.Success)
            {
                if (AcquireAlarmsCompleted != null) AcquireAlarmsCompleted(this, new AcquireAlarmsCompletedEventArgs(true));
            }
            else
            {
                if (AcquireAlarmsCompleted != null) AcquireAlarmsCompleted(this, new AcquireAlarmsCompletedEventArgs(false));
            }
        }

        public void ResetAlarms(List<AlarmDescriptor> alarms)
        {
            m_ServiceProxy.ResetAlarmsCompleted += new EventHandler<ScadaServices.ResetAlarmsCompletedEventArgs>(EndResetAlarms);
            ObservableCollection<AlarmDescriptor> alarmsDesc = new ObservableCollection<AlarmDescriptor>();
            foreach (AlarmDescriptor desc in alarms) alarmsDesc.Add(desc);
            m_ServiceProxy.ResetAlarmsAsync(alarmsDesc);
        }

        void EndResetAlarms(object sender, ScadaServices.ResetAlarmsCompletedEventArgs e)
        {
            m_ServiceProxy.ResetAlarmsCompleted -= new EventHandler<ScadaServices.ResetAlarmsCompletedEventArgs>(EndResetAlarms);

            if (e.Error == null && e.Result == ServiceResult.Success)
            {
                bool[] results = new bool[e.results.Count];
                int i = 0;
                foreach (bool b in e.results) results[i++] = b;
                if (ResetAlarmsCompleted != null) ResetAlarmsCompleted(this, new ResetAlarmsCompletedEventArgs(results));
            }
            else
            {
                if (ResetAlarmsCompleted != null) ResetAlarmsCompleted(this, new ResetAlarmsCompletedEventArgs(null));
            }
        }

        void OnDataChangedReceived(object sender, DataChangedReceivedEventArgs e)
        {
            if (e.Error == null)
            {
                lock (this)
                {
                    if (m_ScadaGroups.ContainsKey(e.groupHandle))
                    {
                        OPCGroup group = m_ScadaGroups[e.groupHandle];
                        List<OPCItem> changedItems = new List<OPCItem>();
                        for (int i = 0; i < e.clientHandles.Count; i++)
                        {
                            OPCItem item = group.GetItem(e.clientHandles[i]);
                            if (item != null)
                            {
                                item.SetValue(e.values[i].Value, (SelriVo.IO.OPCNet.Quality)e.values[i].Quality, e.values[i].Timestamp);
                                changedItems.Add(item);
                            }
                        }
                        if (changedItems.Count > 0) group.PerformDataChanged(changedItems);
                    }
                }
            }
        }

        public int GetUniqueIDRequest()
        {
            lock (this)
            {
                return m_UniqueIDRequest++;
            }
        }

        List<Plant> m_plants = new List<Plant>();

        public List<Plant> BrowsedPlants
        {
            get
            {
                return m_plants;
            }
        }

        public bool BrowsePlants()
        {
            if (Connected)
            {
                m_plants.Clear();
                m_ServiceProxy.BrowsePlantsCompleted += new EventHandler<BrowsePlantsCompletedEventArgs>(EndBrowsePlants);
                m_ServiceProxy.BrowsePlantsAsync();
                return true;
            }
            else
                return false;
        }

        void EndBrowsePlants(object sender, BrowsePlantsCompletedEventArgs e)
        {
            m_ServiceProxy.BrowsePlantsCompleted -= new EventHandler<BrowsePlantsCompletedEventArgs>(EndBrowsePlants);
            if (e.Error == null)
            {
                if (e.Result == ServiceResult.Success)
                {
                    m_plants.Clear();
                    foreach (PlantDescriptor descriptor in e.plantsList)
                        m_plants.Add(new Plant(descriptor));
                    if (BrowsePlantCompleted != null) BrowsePlantCompleted(this, new BrowsePlantCompletedEventArgs(true));
                }
                else
                {
                    if (BrowsePlantCompleted != null) BrowsePlantCompleted(this, new BrowsePlantCompletedEventArgs(false));
                }
            }
            else
            {
                m_connected = false;
                if (ServiceDisconnected != null) ServiceDisconnected(this, new ServiceDisconnectedEventArgs());
            }
        }

        /// <summary>
        /// Opens a browsed plant on the server (UIEngine.cs OpenPlant/EndOpenPlant); its synoptics are the
        /// types of the application's own assembly, so no package is downloaded.
        /// </summary>
        public bool OpenPlant(string plantname)
        {
            if (Connected)
            {
                foreach (Plant plant in m_plants)
                {
                    if (plant.ApplicationName == plantname)
                    {
                        m_currentPlant = null;
                        m_ServiceProxy.OpenPlantCompleted += new EventHandler<ScadaServices.OpenPlantCompletedEventArgs>(EndOpenPlant);
                        m_ServiceProxy.OpenPlantAsync(plant.ApplicationName, false, plant);
                        return true;
                    }
                }
            }
            return false;
        }

        void EndOpenPlant(object sender, ScadaServices.OpenPlantCompletedEventArgs e)
        {
            m_ServiceProxy.OpenPlantCompleted -= new EventHandler<ScadaServices.OpenPlantCompletedEventArgs>(EndOpenPlant);
            if (e.Error == null)
            {
                Plant plant = (Plant)e.UserState;
                plant.Configuration = e.plantconfiguration;
                if (e.Result == ServiceResult.Success)
                {
                    OpenPlant(plant, Application.Current.GetType().Assembly);
                    if (OpenPlantCompleted != null) OpenPlantCompleted(this, new OpenPlantCompletedEventArgs(true, false, plant.ApplicationName));
                }
                else
                {
                    if (OpenPlantCompleted != null) OpenPlantCompleted(this, new OpenPlantCompletedEventArgs(false, e.Result == ServiceResult.LicenseLimit, plant.ApplicationName));
                }
            }
            else
            {
                m_connected = false;
                if (ServiceDisconnected != null) ServiceDisconnected(this, new ServiceDisconnectedEventArgs());
            }
        }

        #region Desktop

        public string InitialUserName = "";
        public string InitialPassword = "";
        Synoptic m_shownSynoptic;

        /// <summary>
        /// UIEngine.Run of the web client for the desktop exe: the application's main window holds the
        /// pages in a Viewbox (the web page's RootVisual); the engine connects to the server the project
        /// names (opc.xml, which the designer writes beside the exe: the host of SelriVoServerIP, at the
        /// client's default service address), logs in with the project's account, as the logon page logs
        /// in with InitialUserName and InitialPassword, opens the plant whose pages the exe holds and
        /// shows its first synoptic.
        /// </summary>
        public static UIEngine Run(Application app)
        {
            UIEngine engine = new UIEngine();
            Viewbox container = new Viewbox();

            // The desktop's menu (UIDesktop, which no file holds) on the synoptic shown: the alarms report,
            // the alarm configuration, the licence.
            ContextMenu menu = new ContextMenu();
            menu.Items.Add(engine.NewMenuItem(Strings.CAPTION_ALARMSREPORT, delegate { engine.ShowAlarmsReport(); }));
            menu.Items.Add(engine.NewMenuItem(Strings.CAPTION_ALARMCONFIGURATION, delegate { engine.ShowDialog(new AlarmsCfgDialog()); }));
            menu.Items.Add(engine.NewMenuItem(Strings.CAPTION_LICENSE, delegate { engine.ShowDialog(new LicenseDialog()); }));

            UIWindow window = new UIWindow();
            window.Title = "SelriVo";
            window.Content = container;
            container.ContextMenu = menu;
            app.MainWindow = window;
            window.Show();

            OPCConfiguration project = OPCConfiguration.Load(AppDomain.CurrentDomain.BaseDirectory + "opc.xml");
            engine.InitialUserName = project.SelriVoServerUsername;
            engine.InitialPassword = project.SelriVoServerPassword;
            engine.ServiceConnected += engine.Desktop_ServiceConnected;
            engine.UserLogged += engine.Desktop_UserLogged;
            engine.BrowsePlantCompleted += engine.Desktop_BrowsePlantCompleted;
            engine.OpenPlantCompleted += engine.Desktop_OpenPlantCompleted;
            engine.OpenSynopticCompleted += engine.Desktop_OpenSynopticCompleted;
            UriBuilder address = new UriBuilder(new Scada.Server.Configurations.StartUpConfiguration().ServiceAddress);
            // As the designer's upload (UIExportWeb): no address is this machine.
            address.Host = string.IsNullOrEmpty(project.SelriVoServerIP) ? "localhost" : project.SelriVoServerIP.Split(':')[0];
            engine.Open(address.Uri.ToString());
            return engine;
        }

        void Desktop_ServiceConnected(object sender, ServiceConnectedEventArgs e)
        {
            if (e.Connected) Login(InitialUserName, InitialPassword, UserSecurityCategories.Guest);
            else ShowError(Strings.ERROR_SERVICECONNECTEDFAILED);
        }

        void Desktop_UserLogged(object sender, UserLoggedEventArgs e)
        {
            if (e.Logged) BrowsePlants();
            else ShowError(e.LicenseLimit ? Strings.ERROR_LICENSELIMIT_LICENSEEXPIRED : Strings.ERROR_UNKNOWUSER);
        }

        void Desktop_BrowsePlantCompleted(object sender, BrowsePlantCompletedEventArgs e)
        {
            // The exe's pages are in namespace SelriVo.<ApplicationName> (OpenPlant looks for them there).
            string application = Application.Current.GetType().Namespace.Substring("SelriVo.".Length);
            if (!e.Success) ShowError(Strings.ERROR_PLANTSUNVAILABLE);
            else if (!OpenPlant(application)) ShowError(string.Format(Strings.ERROR_PLANTUNVAILABLE, application));
        }

        void Desktop_OpenPlantCompleted(object sender, OpenPlantCompletedEventArgs e)
        {
            if (!e.Success) ShowError(string.Format(e.LicenseLimits ? Strings.ERROR_LICENSELIMIT_MAXCLIENTSREACHED : Strings.ERROR_PLANTUNVAILABLE, e.PlantName));
            else if (CurrentPlant.Synoptics.Count > 0) OpenSynoptic(CurrentPlant.Synoptics[0].Name);
        }

        /// <summary>
        /// Shows an opened synoptic in place of the one shown (whose group is removed); its Command
        /// icons run their ExeCommand.
        /// </summary>
        void Desktop_OpenSynopticCompleted(object sender, OpenSynopticCompletedEventArgs e)
        {
            if (!e.Success) return;
            if (m_shownSynoptic != null && m_shownSynoptic != e.Synoptic) CloseSynoptic(m_shownSynoptic.Name);
            m_shownSynoptic = e.Synoptic;
            ((Viewbox)Application.Current.MainWindow.Content).Child = e.Synoptic.UserInterface;
            foreach (UIElement child in e.Synoptic.UserInterface.Children)
                if (child.GetType().FullName == "SelriVo.Icons.Command")
                    child.MouseLeftButtonUp += Command_MouseLeftButtonUp;
        }

        /// <summary>The commands of a Command icon that have their window in this build.</summary>
        void Command_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            Type type = sender.GetType();
            switch ((string)type.GetProperty("ExeCommand").GetValue(sender, null))
            {
                case "OPEN_SYNOPTIC": OpenSynoptic((string)type.GetProperty("Parameters1").GetValue(sender, null)); break;
                case "OPEN_ALARMS": ShowAlarmsReport(); break;
                case "OPEN_SETTINGS": ShowDialog(new AlarmsCfgDialog()); break;
                case "EXIT_APP": Application.Current.Shutdown(); break;
            }
        }

        void ShowAlarmsReport()
        {
            UIAlarmsReport report = new UIAlarmsReport();
            UIWindow window = new UIWindow();
            window.Title = Strings.CAPTION_ALARMSREPORT;
            window.Content = report;
            window.Owner = Application.Current.MainWindow;
            window.Closed += delegate { report.WindowClosed(); };
            window.Show();
        }

        void ShowDialog(Window dialog)
        {
            dialog.Owner = Application.Current.MainWindow;
            dialog.ShowDialog();
        }

        MenuItem NewMenuItem(string header, RoutedEventHandler click)
        {
            MenuItem item = new MenuItem();
            item.Header = header;
            item.Click += click;
            return item;
        }

        void ShowError(string message)
        {
            Controls.MessageBox.Show(message, "SelriVo", Controls.MessageBox.MessageBoxButtons.OK, Controls.MessageBox.MessageBoxIcons.Error);
        }

        #endregion
    }
}
