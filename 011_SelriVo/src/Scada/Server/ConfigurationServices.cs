using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.ServiceModel;
using Scada.Server.Configurations;
using Scada.Server.NameSpace;
using Scada.Server.Security;
using SelriVo.Runtime;

namespace Scada.Server
{
    /// <summary>
    /// The configuration service that the designer (006 UI.ExportWeb) uploads a plant through
    /// ("SelriVo.ConfigurationServer" endpoint, BasicHttpBinding with streamed transfer).
    /// </summary>
    [ServiceContract(Namespace = "Silverlight")]
    public interface IConfigurationServices
    {
        [OperationContract] ServiceResult Login(string username, string password);
        [OperationContract] ServiceResult Logout();
        [OperationContract] ServiceResult GetPlantSlots(out List<PlantSlotDescriptor> slots);
        [OperationContract] ServiceResult GetServerName(out string servername);
        [OperationContract] ServiceResult SetPlantSlot(PlantSlotDescriptor slot);
        [OperationContract] ServiceResult DisconnectClients();
        [OperationContract] ServiceResult UploadUser(UserDescriptor user);
        [OperationContract] ServiceResult UploadPlant(Stream file);
        [OperationContract] ServiceResult UploadIcon(Stream iconpngfile);
        [OperationContract] ServiceResult UploadOPC(Stream file);
        [OperationContract] ServiceResult UploadAlarms(Stream file);
        [OperationContract] ServiceResult UploadTrends(Stream file);
        [OperationContract] ServiceResult UploadScript(Stream file);
        [OperationContract] ServiceResult UploadConfigurationPlant(Stream file);
        [OperationContract] ServiceResult UploadHistorian(Stream file);
        [OperationContract] ServiceResult SetDashboardFileName(string filename);
        [OperationContract] ServiceResult UploadDashboard(Stream file);
        [OperationContract] ServiceResult WPSetXamlFileName(string filename);
        [OperationContract] ServiceResult WPUploadXamlFile(Stream file);
        [OperationContract] ServiceResult WPSetResourceFileName(string filename);
        [OperationContract] ServiceResult WPUploadResourceFile(Stream file);
        [OperationContract] ServiceResult ReloadPlant();
    }

    /// <summary>
    /// The binding has no session, so one instance serves every call: Login selects the user and
    /// SetPlantSlot the plant that the uploads and ReloadPlant that follow apply to.
    /// </summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Single)]
    internal class ConfigurationServices : IConfigurationServices
    {
        User m_user;
        string m_plant;
        string m_dashboard, m_wpxaml, m_wpresource;

        public ServiceResult Login(string username, string password)
        {
            m_user = Server.CheckAuthentication(username, password, User.SecurityCategories.GlobalView, "");
            return m_user != null ? ServiceResult.Success : ServiceResult.UnknownUser;
        }

        public ServiceResult Logout()
        {
            m_user = null;
            m_plant = null;
            return ServiceResult.Success;
        }

        public ServiceResult GetPlantSlots(out List<PlantSlotDescriptor> slots)
        {
            slots = null;
            if (m_user == null) return ServiceResult.UnhautorizedUser;
            string file = Files.PlantSlotFileName(Files.DeveloperSlotsFullPath());
            slots = File.Exists(file) ? PlantSlots.Load(file).Slots : new List<PlantSlotDescriptor>();
            return ServiceResult.Success;
        }

        public ServiceResult GetServerName(out string servername)
        {
            servername = Server.Name;
            return ServiceResult.Success;
        }

        /// <summary>Selects the plant (PlantID, else Name) and adds it to Plants.xml when it is new.</summary>
        public ServiceResult SetPlantSlot(PlantSlotDescriptor slot)
        {
            if (m_user == null) return ServiceResult.UnhautorizedUser;
            m_plant = string.IsNullOrEmpty(slot.PlantID) ? slot.Name : slot.PlantID;
            lock (Server.Syncro)
            {
                PlantDescriptor plant = Server.PlantsList.GetPlant(m_plant);
                if (plant == null) Server.PlantsList.Plants.Add(plant = new PlantDescriptor { ApplicationName = m_plant });
                plant.Name = slot.Name;
                plant.Description = slot.Description;
                plant.LicenseName = slot.LicenseName;
                PlantsList.Save(Files.PlantListFullFileName, Server.PlantsList);
            }
            Directory.CreateDirectory(Files.XAPApplicationFullPathName(m_plant));
            return ServiceResult.Success;
        }

        public ServiceResult DisconnectClients()
        {
            if (m_user == null) return ServiceResult.UnhautorizedUser;
            lock (Server.Syncro)
                foreach (Session s in Server.Sessions.ToArray())
                {
                    s.Close();
                    Server.Sessions.Remove(s);
                    try { s.AbortChannel(); } catch { }
                }
            return ServiceResult.Success;
        }

        public ServiceResult UploadUser(UserDescriptor user)
        {
            if (m_user == null) return ServiceResult.UnhautorizedUser;
            lock (Server.Syncro)
            {
                Server.AccessPolicy.Users.RemoveAll(u => string.Equals(u.UserName, user.UserName, StringComparison.OrdinalIgnoreCase));
                User added = new User(user.Name, user.UserName, user.Password, user.Level) { CanChangeCredential = user.CanChangeCredential, ClientTimeout = user.ClientTimeout };
                added.Plants = user.Plants != null ? user.Plants.ToList() : new List<string> { m_plant };
                added.ID = Server.AccessPolicy.Users.Count == 0 ? 1 : Server.AccessPolicy.Users.Max(u => u.ID) + 1;
                Server.AccessPolicy.Users.Add(added);
            }
            return Server.SaveAccessPolicy(Server.AccessPolicy) ? ServiceResult.Success : ServiceResult.Failed;
        }

        public ServiceResult UploadPlant(Stream file) { return Save(file, p => Files.XAPApplicationFullFileName(p)); }
        public ServiceResult UploadIcon(Stream iconpngfile) { return Save(iconpngfile, p => Files.XAPPlantThumbnailFullFileName(p)); }
        public ServiceResult UploadOPC(Stream file) { return Save(file, p => Files.NamespaceFullFileName(p)); }
        public ServiceResult UploadAlarms(Stream file) { return Save(file, p => Files.AlarmsFileName(p)); }
        public ServiceResult UploadTrends(Stream file) { return Save(file, p => Files.DataLoggerConfigurationFullFileName(p)); }
        public ServiceResult UploadScript(Stream file) { return Save(file, p => Files.ScriptFileName(p)); }
        public ServiceResult UploadConfigurationPlant(Stream file) { return Save(file, p => Files.PlantConfigurationFullFileName(p)); }
        public ServiceResult UploadHistorian(Stream file) { return Save(file, p => Files.PlantFullPath(p) + "/Historian.xml"); }
        public ServiceResult SetDashboardFileName(string filename) { m_dashboard = Path.GetFileName(filename); return ServiceResult.Success; }
        public ServiceResult UploadDashboard(Stream file) { return Save(file, p => Files.XAPApplicationFullPathName(p) + "/Dashboards/" + m_dashboard); }
        public ServiceResult WPSetXamlFileName(string filename) { m_wpxaml = Path.GetFileName(filename); return ServiceResult.Success; }
        public ServiceResult WPUploadXamlFile(Stream file) { return Save(file, p => Files.XAPApplicationFullPathName(p) + "/WindowsPhone/" + m_wpxaml); }
        public ServiceResult WPSetResourceFileName(string filename) { m_wpresource = Path.GetFileName(filename); return ServiceResult.Success; }
        public ServiceResult WPUploadResourceFile(Stream file) { return Save(file, p => Files.XAPApplicationFullPathName(p) + "/WindowsPhone/" + m_wpresource); }

        public ServiceResult ReloadPlant()
        {
            if (m_user == null || m_plant == null) return ServiceResult.UnhautorizedUser;
            return Server.ReloadPlant(m_plant) ? ServiceResult.Success : ServiceResult.Failed;
        }

        ServiceResult Save(Stream file, Func<string, string> filename)
        {
            if (m_user == null || m_plant == null) return ServiceResult.UnhautorizedUser;
            string path = filename(m_plant);
            lock (Server.Syncro)
            {
                Directory.CreateDirectory(Path.GetDirectoryName(path));
                using (FileStream f = File.Create(path))
                    file.CopyTo(f);
            }
            return ServiceResult.Success;
        }
    }
}
