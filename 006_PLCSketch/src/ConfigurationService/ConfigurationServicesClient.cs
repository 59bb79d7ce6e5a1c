// The client of IConfigurationServices that UI.ExportWeb opens: the calls it makes,
// GetPlantSlots and GetServerName with their results handed out as the generated wrappers do.
namespace PLCSketch.ConfigurationService {
    public class ConfigurationServicesClient : System.ServiceModel.ClientBase<IConfigurationServices> {
        
        public ConfigurationServicesClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        public ServiceResult Login(string username, string password) {
            return base.Channel.Login(username, password);
        }
        
        public ServiceResult Logout() {
            return base.Channel.Logout();
        }
        
        public ServiceResult GetPlantSlots(out PlantSlotDescriptor[] slots) {
            GetPlantSlotsResponse retVal = base.Channel.GetPlantSlots(new GetPlantSlotsRequest());
            slots = retVal.slots;
            return retVal.GetPlantSlotsResult;
        }
        
        public ServiceResult GetServerName(out string servername) {
            GetServerNameResponse retVal = base.Channel.GetServerName(new GetServerNameRequest());
            servername = retVal.servername;
            return retVal.GetServerNameResult;
        }
        
        public ServiceResult UploadIcon(System.IO.Stream iconpngfile) {
            return base.Channel.UploadIcon(iconpngfile);
        }
        
        public ServiceResult UploadUser(UserDescriptor user) {
            return base.Channel.UploadUser(user);
        }
        
        public ServiceResult SetPlantSlot(PlantSlotDescriptor slot) {
            return base.Channel.SetPlantSlot(slot);
        }
        
        public ServiceResult UploadOPC(System.IO.Stream file) {
            return base.Channel.UploadOPC(file);
        }
        
        public ServiceResult UploadAlarms(System.IO.Stream file) {
            return base.Channel.UploadAlarms(file);
        }
        
        public ServiceResult WPSetXamlFileName(string filename) {
            return base.Channel.WPSetXamlFileName(filename);
        }
        
        public ServiceResult WPSetResourceFileName(string filename) {
            return base.Channel.WPSetResourceFileName(filename);
        }
        
        public ServiceResult WPUploadXamlFile(System.IO.Stream file) {
            return base.Channel.WPUploadXamlFile(file);
        }
        
        public ServiceResult WPUploadResourceFile(System.IO.Stream file) {
            return base.Channel.WPUploadResourceFile(file);
        }
        
        public ServiceResult DisconnectClients() {
            return base.Channel.DisconnectClients();
        }
        
        public ServiceResult UploadTrends(System.IO.Stream file) {
            return base.Channel.UploadTrends(file);
        }
        
        public ServiceResult UploadScript(System.IO.Stream file) {
            return base.Channel.UploadScript(file);
        }
        
        public ServiceResult ReloadPlant() {
            return base.Channel.ReloadPlant();
        }
        
        public ServiceResult UploadConfigurationPlant(System.IO.Stream file) {
            return base.Channel.UploadConfigurationPlant(file);
        }
        
        public ServiceResult SetDashboardFileName(string filename) {
            return base.Channel.SetDashboardFileName(filename);
        }
        
        public ServiceResult UploadDashboard(System.IO.Stream file) {
            return base.Channel.UploadDashboard(file);
        }
        
        public ServiceResult UploadHistorian(System.IO.Stream file) {
            return base.Channel.UploadHistorian(file);
        }
    }
}
