using System;
using System.IO;
using System.Linq;
using System.ServiceModel;
using Scada.Server.Configurations;
using Scada.Server.NameSpace;
using Scada.Server.Security;
using SelriVo.Runtime;
using PLCSketch.ConfigurationService;

namespace Scada.Server.Services
{
    using ServiceResult = PLCSketch.ConfigurationService.ServiceResult;
    using PlantSlotDescriptor = PLCSketch.ConfigurationService.PlantSlotDescriptor;
    using UserDescriptor = PLCSketch.ConfigurationService.UserDescriptor;

    /// <summary>
    /// The configuration endpoint ("SelriVo.ConfigurationServer") to which the designer (006 UIExportWeb) uploads a
    /// supervision project: login, choice of a plant slot (Developer Slots/Slots.xml), upload of each plant file into
    /// the place the server reads it from, and reload of the plant. It is reached over BasicHttpBinding, which has no
    /// session, so one instance keeps the login and the chosen slot between the calls of an upload.
    /// </summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Single)]
    internal class ConfigurationServices : IConfigurationServices
    {
        User m_user;
        Scada.Server.NameSpace.PlantSlotDescriptor m_slot;
        string m_dashboardFileName, m_xamlFileName, m_resourceFileName;

        public ServiceResult Login(string username, string password)
        {
            m_user = Server.CheckAuthentication(username, password, User.SecurityCategories.Admin, "");
            return m_user != null ? ServiceResult.Success : ServiceResult.UnknownUser;
        }

        public ServiceResult Logout()
        {
            m_user = null;
            m_slot = null;
            return ServiceResult.Success;
        }

        static string SlotsFileName { get { return Files.PlantSlotFileName(Files.DeveloperSlotsFullPath()); } }

        public GetPlantSlotsResponse GetPlantSlots(GetPlantSlotsRequest request)
        {
            GetPlantSlotsResponse response = new GetPlantSlotsResponse { GetPlantSlotsResult = ServiceResult.UnhautorizedUser };
            if (m_user == null) return response;
            try
            {
                response.slots = PlantSlots.Load(SlotsFileName).Slots.Select(s => new PlantSlotDescriptor { PlantID = s.PlantID, Name = s.Name, Description = s.Description, Channels = s.Channels.ToArray() }).ToArray();
                response.GetPlantSlotsResult = ServiceResult.Success;
            }
            catch { response.GetPlantSlotsResult = ServiceResult.Failed; }
            return response;
        }

        /// <summary>Chooses the slot the next uploads go to, and stores its new name and description.</summary>
        public ServiceResult SetPlantSlot(PlantSlotDescriptor slot)
        {
            if (m_user == null) return ServiceResult.UnhautorizedUser;
            try
            {
                PlantSlots slots = PlantSlots.Load(SlotsFileName);
                m_slot = slots.Slots.FirstOrDefault(s => s.PlantID == slot.PlantID);
                if (m_slot == null) return ServiceResult.Failed;
                m_slot.Name = slot.Name;
                m_slot.Description = slot.Description;
                PlantSlots.Save(SlotsFileName, slots);
                return ServiceResult.Success;
            }
            catch { return ServiceResult.Failed; }
        }

        public ServiceResult DisconnectClients()
        {
            if (m_slot == null) return ServiceResult.UnhautorizedUser;
            lock (Server.Syncro)
                foreach (Session s in Server.Sessions.Where(s => s.Plant != null && s.Plant.ApplicationName == m_slot.PlantID).ToArray())
                {
                    s.Close();
                    Server.Sessions.Remove(s);
                }
            return ServiceResult.Success;
        }

        /// <summary>Writes the stream to the file of the chosen slot's plant.</summary>
        ServiceResult Upload(Stream file, Func<string, string> filename)
        {
            if (m_slot == null) return ServiceResult.UnhautorizedUser;
            try
            {
                string name = filename(m_slot.PlantID);
                Directory.CreateDirectory(Path.GetDirectoryName(name));
                using (FileStream fs = new FileStream(name, FileMode.Create, FileAccess.Write))
                    file.CopyTo(fs);
                return ServiceResult.Success;
            }
            catch { return ServiceResult.Failed; }
        }

        public ServiceResult UploadPlant(Stream file) { return Upload(file, Files.XAPApplicationFullFileName); }
        public ServiceResult UploadIcon(Stream iconpngfile) { return Upload(iconpngfile, Files.XAPPlantThumbnailFullFileName); }
        public ServiceResult UploadOPC(Stream file) { return Upload(file, Files.NamespaceFullFileName); }
        public ServiceResult UploadAlarms(Stream file) { return Upload(file, Files.AlarmsFileName); }
        public ServiceResult UploadTrends(Stream file) { return Upload(file, Files.DataLoggerConfigurationFullFileName); }
        public ServiceResult UploadScript(Stream file) { return Upload(file, Files.ScriptFileName); }
        public ServiceResult UploadConfigurationPlant(Stream file) { return Upload(file, Files.PlantConfigurationFullFileName); }
        public ServiceResult UploadHistorian(Stream file) { return Upload(file, p => Files.PlantFullPath(p) + "/Historian.xml"); }

        public ServiceResult SetDashboardFileName(string filename) { m_dashboardFileName = Path.GetFileName(filename); return ServiceResult.Success; }
        public ServiceResult UploadDashboard(Stream file) { return Upload(file, p => Files.PlantFullPath(p) + "/Dashboards/" + m_dashboardFileName); }
        public ServiceResult WPSetXamlFileName(string filename) { m_xamlFileName = Path.GetFileName(filename); return ServiceResult.Success; }
        public ServiceResult WPUploadXamlFile(Stream file) { return Upload(file, p => Files.PlantFullPath(p) + "/Xaml/" + m_xamlFileName); }
        public ServiceResult WPSetResourceFileName(string filename) { m_resourceFileName = Path.GetFileName(filename); return ServiceResult.Success; }
        public ServiceResult WPUploadResourceFile(Stream file) { return Upload(file, p => Files.PlantFullPath(p) + "/Xaml/Images/" + m_resourceFileName); }

        /// <summary>A user of the project is added to the users of the server with the slot's plant.</summary>
        public ServiceResult UploadUser(UserDescriptor user)
        {
            if (m_slot == null) return ServiceResult.UnhautorizedUser;
            bool failed;
            if (Server.CreateUser(new UserDescriptor2 { Name = user.Name, UserName = user.UserName, Password = user.Password, Level = (User.SecurityCategories)user.Level, CanExpired = user.CanExpired, ExpiredDays = user.ExpiredDays, ForceExpired = user.ForceExpired, ClientTimeout = user.ClientTimeout, Plants = new[] { m_slot.PlantID } }, out failed))
                return ServiceResult.Success;
            return failed ? ServiceResult.Duplicated : ServiceResult.Failed;
        }

        /// <summary>
        /// Puts the uploaded files in force: the plant enters Plants.xml (or takes the slot's name and description),
        /// then the server loads it again (namespace, script, trends, alarms).
        /// </summary>
        public ServiceResult ReloadPlant()
        {
            if (m_slot == null) return ServiceResult.UnhautorizedUser;
            try
            {
                lock (Server.Syncro)
                {
                    PlantDescriptor pd = Server.PlantsList.GetPlant(m_slot.PlantID);
                    if (pd == null) Server.PlantsList.Plants.Add(pd = new PlantDescriptor { ApplicationName = m_slot.PlantID, LicenseName = m_slot.LicenseName });
                    pd.Name = m_slot.Name;
                    pd.Description = m_slot.Description;
                    PlantsList.Save(Files.PlantListFullFileName, Server.PlantsList);
                }
                return Server.ReloadPlant(m_slot.PlantID) ? ServiceResult.Success : ServiceResult.Failed;
            }
            catch { return ServiceResult.Failed; }
        }

        public GetServerNameResponse GetServerName(GetServerNameRequest request)
        {
            return new GetServerNameResponse { GetServerNameResult = ServiceResult.Success, servername = Server.Name };
        }

        // The Task forms of the contract are the client's; the service answers through the methods above.
        public System.Threading.Tasks.Task<ServiceResult> LoginAsync(string username, string password) { throw new NotSupportedException(); }
        public System.Threading.Tasks.Task<ServiceResult> LogoutAsync() { throw new NotSupportedException(); }
        public System.Threading.Tasks.Task<GetPlantSlotsResponse> GetPlantSlotsAsync(GetPlantSlotsRequest request) { throw new NotSupportedException(); }
        public System.Threading.Tasks.Task<ServiceResult> UploadPlantAsync(Stream file) { throw new NotSupportedException(); }
        public System.Threading.Tasks.Task<ServiceResult> UploadIconAsync(Stream iconpngfile) { throw new NotSupportedException(); }
        public System.Threading.Tasks.Task<ServiceResult> UploadUserAsync(UserDescriptor user) { throw new NotSupportedException(); }
        public System.Threading.Tasks.Task<ServiceResult> SetPlantSlotAsync(PlantSlotDescriptor slot) { throw new NotSupportedException(); }
        public System.Threading.Tasks.Task<ServiceResult> UploadOPCAsync(Stream file) { throw new NotSupportedException(); }
        public System.Threading.Tasks.Task<ServiceResult> UploadAlarmsAsync(Stream file) { throw new NotSupportedException(); }
        public System.Threading.Tasks.Task<ServiceResult> WPSetXamlFileNameAsync(string filename) { throw new NotSupportedException(); }
        public System.Threading.Tasks.Task<ServiceResult> WPSetResourceFileNameAsync(string filename) { throw new NotSupportedException(); }
        public System.Threading.Tasks.Task<ServiceResult> WPUploadXamlFileAsync(Stream file) { throw new NotSupportedException(); }
        public System.Threading.Tasks.Task<ServiceResult> WPUploadResourceFileAsync(Stream file) { throw new NotSupportedException(); }
        public System.Threading.Tasks.Task<ServiceResult> DisconnectClientsAsync() { throw new NotSupportedException(); }
        public System.Threading.Tasks.Task<ServiceResult> UploadTrendsAsync(Stream file) { throw new NotSupportedException(); }
        public System.Threading.Tasks.Task<ServiceResult> UploadScriptAsync(Stream file) { throw new NotSupportedException(); }
        public System.Threading.Tasks.Task<ServiceResult> ReloadPlantAsync() { throw new NotSupportedException(); }
        public System.Threading.Tasks.Task<ServiceResult> UploadConfigurationPlantAsync(Stream file) { throw new NotSupportedException(); }
        public System.Threading.Tasks.Task<ServiceResult> SetDashboardFileNameAsync(string filename) { throw new NotSupportedException(); }
        public System.Threading.Tasks.Task<ServiceResult> UploadDashboardAsync(Stream file) { throw new NotSupportedException(); }
        public System.Threading.Tasks.Task<ServiceResult> UploadHistorianAsync(Stream file) { throw new NotSupportedException(); }
        public System.Threading.Tasks.Task<GetServerNameResponse> GetServerNameAsync(GetServerNameRequest request) { throw new NotSupportedException(); }
    }
}
