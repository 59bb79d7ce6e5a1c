namespace SelriVo.Runtime.ScadaServices {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    public partial class ScadaServicesClient : System.ServiceModel.DuplexClientBase<SelriVo.Runtime.ScadaServices.IScadaServices>, SelriVo.Runtime.ScadaServices.IScadaServices {
        
        public event System.EventHandler<SelriVo.Runtime.ScadaServices.GetAlarmsCompletedEventArgs> GetAlarmsCompleted;
        
        public event System.EventHandler<SelriVo.Runtime.ScadaServices.SetMaintenanceCompletedEventArgs> SetMaintenanceCompleted;
        
        public event System.EventHandler<SelriVo.Runtime.ScadaServices.LoadUsersConfigurationCompletedEventArgs> LoadUsersConfigurationCompleted;
        
        public event System.EventHandler<SelriVo.Runtime.ScadaServices.SaveUsersConfigurationCompletedEventArgs> SaveUsersConfigurationCompleted;
        
        public event System.EventHandler<SelriVo.Runtime.ScadaServices.LoadAlarmsConfigurationCompletedEventArgs> LoadAlarmsConfigurationCompleted;
        
        public event System.EventHandler<SelriVo.Runtime.ScadaServices.SaveAlarmsConfigurationCompletedEventArgs> SaveAlarmsConfigurationCompleted;
        
        public event System.EventHandler<SelriVo.Runtime.ScadaServices.GetAlarmsLogCompletedEventArgs> GetAlarmsLogCompleted;
        
        public event System.EventHandler<SelriVo.Runtime.ScadaServices.GetAlarmLogCompletedEventArgs> GetAlarmLogCompleted;
        
        public event System.EventHandler<SelriVo.Runtime.ScadaServices.GetEventsLogCompletedEventArgs> GetEventsLogCompleted;
        
        public event System.EventHandler<SelriVo.Runtime.ScadaServices.AcquireAlarmsCompletedEventArgs> AcquireAlarmsCompleted;
        
        public event System.EventHandler<SelriVo.Runtime.ScadaServices.ResetAlarmsCompletedEventArgs> ResetAlarmsCompleted;
        
        public event System.EventHandler<SelriVo.Runtime.ScadaServices.CreateGroupCompletedEventArgs> CreateGroupCompleted;
        
        public event System.EventHandler<SelriVo.Runtime.ScadaServices.WriteCompletedEventArgs> WriteCompleted;
        
        public event System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> RefreshGroupCompleted;
        
        public event System.EventHandler<SelriVo.Runtime.ScadaServices.RemoveGroupCompletedEventArgs> RemoveGroupCompleted;
        
        public event System.EventHandler<SelriVo.Runtime.ScadaServices.RemoveGroupsCompletedEventArgs> RemoveGroupsCompleted;
        
        public event System.EventHandler<SelriVo.Runtime.ScadaServices.SetGroupsCompletedEventArgs> SetGroupsCompleted;
        
        public event System.EventHandler<SelriVo.Runtime.ScadaServices.ExecuteCommandCompletedEventArgs> ExecuteCommandCompleted;
        
        public event System.EventHandler<SelriVo.Runtime.ScadaServices.CloseSessionCompletedEventArgs> CloseSessionCompleted;
        
        public event System.EventHandler<SelriVo.Runtime.ScadaServices.BrowseDataLoggerCompletedEventArgs> BrowseDataLoggerCompleted;
        
        public event System.EventHandler<SelriVo.Runtime.ScadaServices.QueryTrendCompletedEventArgs> QueryTrendCompleted;
        
        public event System.EventHandler<SelriVo.Runtime.ScadaServices.ModifyTrendCompletedEventArgs> ModifyTrendCompleted;
        
        public event System.EventHandler<SelriVo.Runtime.ScadaServices.DownloadTrendCompletedEventArgs> DownloadTrendCompleted;
    }
}
