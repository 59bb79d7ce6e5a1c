#pragma warning disable 1591

namespace PLCSketch.AgentService {
    
    
    /// <summary>
    /// Classe che rappresenta la voce ServerDiagnostic del meccanismo di diagnostica del server.
    /// </summary>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ServerDiagnostic", Namespace="http://schemas.datacontract.org/2004/07/SelriVo.Agent")]
    public partial class ServerDiagnostic : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ChannelStatusDescriptor[] ChannelStatusField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int ConnectedChannelsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string LastRestartReasonField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime LastTestField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long PeakVirtualMemorySizeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long PeakWorkingSetField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int RestartsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ServerNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool ServerRunningField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool ServiceInstalledField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime StartField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int ThreadsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int TotalChannelsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string VersionField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long VirtualMemorySizeField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int WebServerMobileNotRespondingCountField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int WebServerMobileNotRespondingTestCountField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool WebServerMobileRespondingField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int WebServerMobileRespondingTestCountField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int WebServerNotRespondingCountField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int WebServerNotRespondingTestCountField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool WebServerRespondingField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int WebServerRespondingTestCountField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long WorkingSetField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        /// <summary>
        /// Descrittore di stato di tutti i canali di comunicazione registrati sul server
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ChannelStatusDescriptor[] ChannelStatus {
            get {
                return this.ChannelStatusField;
            }
            set {
                if ((object.ReferenceEquals(this.ChannelStatusField, value) != true)) {
                    this.ChannelStatusField = value;
                    this.RaisePropertyChanged("ChannelStatus");
                }
            }
        }
        
        /// <summary>
        /// Numero di canali registrati sul server e stabilmente connessi ai dispositivi esterni
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int ConnectedChannels {
            get {
                return this.ConnectedChannelsField;
            }
            set {
                if ((this.ConnectedChannelsField.Equals(value) != true)) {
                    this.ConnectedChannelsField = value;
                    this.RaisePropertyChanged("ConnectedChannels");
                }
            }
        }
        
        /// <summary>
        /// Ultima ragione di riavvio automatico del server
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string LastRestartReason {
            get {
                return this.LastRestartReasonField;
            }
            set {
                if ((object.ReferenceEquals(this.LastRestartReasonField, value) != true)) {
                    this.LastRestartReasonField = value;
                    this.RaisePropertyChanged("LastRestartReason");
                }
            }
        }
        
        /// <summary>
        /// Data ultima valutazione dello stato del server
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime LastTest {
            get {
                return this.LastTestField;
            }
            set {
                if ((this.LastTestField.Equals(value) != true)) {
                    this.LastTestField = value;
                    this.RaisePropertyChanged("LastTest");
                }
            }
        }
        
        /// <summary>
        /// Picco massimo della memoria virtuale allocata
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long PeakVirtualMemorySize {
            get {
                return this.PeakVirtualMemorySizeField;
            }
            set {
                if ((this.PeakVirtualMemorySizeField.Equals(value) != true)) {
                    this.PeakVirtualMemorySizeField = value;
                    this.RaisePropertyChanged("PeakVirtualMemorySize");
                }
            }
        }
        
        /// <summary>
        /// Picco massimo della memoria di lavoro
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long PeakWorkingSet {
            get {
                return this.PeakWorkingSetField;
            }
            set {
                if ((this.PeakWorkingSetField.Equals(value) != true)) {
                    this.PeakWorkingSetField = value;
                    this.RaisePropertyChanged("PeakWorkingSet");
                }
            }
        }
        
        /// <summary>
        /// Contatore degli avvii del server dall&apos;ultima partenza del sistema operativo
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int Restarts {
            get {
                return this.RestartsField;
            }
            set {
                if ((this.RestartsField.Equals(value) != true)) {
                    this.RestartsField = value;
                    this.RaisePropertyChanged("Restarts");
                }
            }
        }
        
        /// <summary>
        /// Nome del server
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ServerName {
            get {
                return this.ServerNameField;
            }
            set {
                if ((object.ReferenceEquals(this.ServerNameField, value) != true)) {
                    this.ServerNameField = value;
                    this.RaisePropertyChanged("ServerName");
                }
            }
        }
        
        /// <summary>
        /// Flag di accensione del server On-Line
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool ServerRunning {
            get {
                return this.ServerRunningField;
            }
            set {
                if ((this.ServerRunningField.Equals(value) != true)) {
                    this.ServerRunningField = value;
                    this.RaisePropertyChanged("ServerRunning");
                }
            }
        }
        
        /// <summary>
        /// Flag di installazione del server come servizio WINDOWS
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool ServiceInstalled {
            get {
                return this.ServiceInstalledField;
            }
            set {
                if ((this.ServiceInstalledField.Equals(value) != true)) {
                    this.ServiceInstalledField = value;
                    this.RaisePropertyChanged("ServiceInstalled");
                }
            }
        }

        /// <summary>
        /// Data di avvio del server On-Line
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime Start {
            get {
                return this.StartField;
            }
            set {
                if ((this.StartField.Equals(value) != true)) {
                    this.StartField = value;
                    this.RaisePropertyChanged("Start");
                }
            }
        }
        
        /// <summary>
        /// Numero di thread utilizzati dall&apos;applicazione
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int Threads {
            get {
                return this.ThreadsField;
            }
            set {
                if ((this.ThreadsField.Equals(value) != true)) {
                    this.ThreadsField = value;
                    this.RaisePropertyChanged("Threads");
                }
            }
        }
        
        /// <summary>
        /// Numero totale di canali configurati e registrati sul server
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int TotalChannels {
            get {
                return this.TotalChannelsField;
            }
            set {
                if ((this.TotalChannelsField.Equals(value) != true)) {
                    this.TotalChannelsField = value;
                    this.RaisePropertyChanged("TotalChannels");
                }
            }
        }
        
        /// <summary>
        /// Nome e versione del software SelriVo Supervisor
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Version {
            get {
                return this.VersionField;
            }
            set {
                if ((object.ReferenceEquals(this.VersionField, value) != true)) {
                    this.VersionField = value;
                    this.RaisePropertyChanged("Version");
                }
            }
        }
        
        /// <summary>
        /// Quantità di memoria virtuale allocata
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long VirtualMemorySize {
            get {
                return this.VirtualMemorySizeField;
            }
            set {
                if ((this.VirtualMemorySizeField.Equals(value) != true)) {
                    this.VirtualMemorySizeField = value;
                    this.RaisePropertyChanged("VirtualMemorySize");
                }
            }
        }
        
        /// <summary>
        /// Numero di risposte negative web server mobile
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int WebServerMobileNotRespondingCount {
            get {
                return this.WebServerMobileNotRespondingCountField;
            }
            set {
                if ((this.WebServerMobileNotRespondingCountField.Equals(value) != true)) {
                    this.WebServerMobileNotRespondingCountField = value;
                    this.RaisePropertyChanged("WebServerMobileNotRespondingCount");
                }
            }
        }
        
        /// <summary>
        /// Numero di test di risposta falliti web server mobile
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int WebServerMobileNotRespondingTestCount {
            get {
                return this.WebServerMobileNotRespondingTestCountField;
            }
            set {
                if ((this.WebServerMobileNotRespondingTestCountField.Equals(value) != true)) {
                    this.WebServerMobileNotRespondingTestCountField = value;
                    this.RaisePropertyChanged("WebServerMobileNotRespondingTestCount");
                }
            }
        }
        
        /// <summary>
        /// Stato risposta positiva ultimo test web server mobile
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool WebServerMobileResponding {
            get {
                return this.WebServerMobileRespondingField;
            }
            set {
                if ((this.WebServerMobileRespondingField.Equals(value) != true)) {
                    this.WebServerMobileRespondingField = value;
                    this.RaisePropertyChanged("WebServerMobileResponding");
                }
            }
        }
        
        /// <summary>
        /// Numero di test di risposta riusciti web server mobile
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int WebServerMobileRespondingTestCount {
            get {
                return this.WebServerMobileRespondingTestCountField;
            }
            set {
                if ((this.WebServerMobileRespondingTestCountField.Equals(value) != true)) {
                    this.WebServerMobileRespondingTestCountField = value;
                    this.RaisePropertyChanged("WebServerMobileRespondingTestCount");
                }
            }
        }
        
        /// <summary>
        /// Numero di risposte negative web server
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int WebServerNotRespondingCount {
            get {
                return this.WebServerNotRespondingCountField;
            }
            set {
                if ((this.WebServerNotRespondingCountField.Equals(value) != true)) {
                    this.WebServerNotRespondingCountField = value;
                    this.RaisePropertyChanged("WebServerNotRespondingCount");
                }
            }
        }
        
        /// <summary>
        /// Numero di test di risposta falliti web server
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int WebServerNotRespondingTestCount {
            get {
                return this.WebServerNotRespondingTestCountField;
            }
            set {
                if ((this.WebServerNotRespondingTestCountField.Equals(value) != true)) {
                    this.WebServerNotRespondingTestCountField = value;
                    this.RaisePropertyChanged("WebServerNotRespondingTestCount");
                }
            }
        }
        
        /// <summary>
        /// Stato risposta positiva ultimo test web server
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool WebServerResponding {
            get {
                return this.WebServerRespondingField;
            }
            set {
                if ((this.WebServerRespondingField.Equals(value) != true)) {
                    this.WebServerRespondingField = value;
                    this.RaisePropertyChanged("WebServerResponding");
                }
            }
        }
        
        /// <summary>
        /// Numero di test di risposta riusciti web server
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int WebServerRespondingTestCount {
            get {
                return this.WebServerRespondingTestCountField;
            }
            set {
                if ((this.WebServerRespondingTestCountField.Equals(value) != true)) {
                    this.WebServerRespondingTestCountField = value;
                    this.RaisePropertyChanged("WebServerRespondingTestCount");
                }
            }
        }
        
        /// <summary>
        /// Quantità di memoria in uso (utilizzata)
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long WorkingSet {
            get {
                return this.WorkingSetField;
            }
            set {
                if ((this.WorkingSetField.Equals(value) != true)) {
                    this.WorkingSetField = value;
                    this.RaisePropertyChanged("WorkingSet");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    /// <summary>
    /// Struttura dati che descrive lo stato di una &quot;connessione&quot; con un dispositivo di rete associato ad un particolare canale di comunicazione.
    /// L&apos;insieme dei dati riportati serve per valutare le statistiche del canale di comunicazione. Ad esempio,
    /// una tempo di superamento massimo maggiore della soglia di timeout (valore di picco) associato al canale di comunicazione
    /// può indicare una interferenza nel collegamento con il dispositivo remoto o la presenza di un dispositivo remoto non identificabile dal server.
    /// Normalmente questo valore è un multiplo del timeout di comunicazione. Ad esempio, se il timeout è fissato a 200mS, il servizio di statistica
    /// considera un ritardo di una richiesta/risposta se la somma del tempo di processo richiesta e risposta supera il timeout di comunicazione. In questo esempio
    /// può segnalare 201mS fino ad esaurire il numero di ritentativi impostato. Ad esempio, se il numero di ritentativi è pari a 3 il valore massimo presente nel TimeOutMax
    /// può superare anche i 800mS. Questo poiché la richiesta al dispositivo remoto sarà ripetuta per tre volte con un intevallo di 200 mS.
    /// </summary>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="ChannelStatusDescriptor", Namespace="http://schemas.datacontract.org/2004/07/Scada.Server.NameSpace")]
    public partial class ChannelStatusDescriptor : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ActualServerTimeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private double AverageTimeResponseField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ChannelNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool ConnectedField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime ConnectionStartField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long DisconnectionsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string InfoField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime LastDisconnectionField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long MaxQueueActionsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private double MaxTimeResponseField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private double MinTimeResponseField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long QueueActionsField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long ReconnectionsField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime StatisticsStartField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long TotalBadResponsesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long TotalDataReceivedField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long TotalDataSentField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long TotalExtraTimeoutsField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long TotalGoodResponsesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long TotalRequestsField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long TotalResponsesField;

        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private long TotalTimeoutResponsesField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        /// <summary>
        /// Data dell&apos;acquisizione della statistica.
        /// Il valore è in real time, non dipende dal valore del TimeBase.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime ActualServerTime {
            get {
                return this.ActualServerTimeField;
            }
            set {
                if ((this.ActualServerTimeField.Equals(value) != true)) {
                    this.ActualServerTimeField = value;
                    this.RaisePropertyChanged("ActualServerTime");
                }
            }
        }
        
        /// <summary>
        /// Tempo medio di risposta dei dispositivi sulla rete
        /// Il valore rappresenta la media di tutte le richieste effettuate in precedenza.
        /// Il risultato può essere una seriale degli stessi valori calcolati con
        /// il (TimeResponseMax-TimeResponseMin) / 2 della statistica precedente.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public double AverageTimeResponse {
            get {
                return this.AverageTimeResponseField;
            }
            set {
                if ((this.AverageTimeResponseField.Equals(value) != true)) {
                    this.AverageTimeResponseField = value;
                    this.RaisePropertyChanged("AverageTimeResponse");
                }
            }
        }
        
        /// <summary>
        /// Nome del canale di comunicazione
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ChannelName {
            get {
                return this.ChannelNameField;
            }
            set {
                if ((object.ReferenceEquals(this.ChannelNameField, value) != true)) {
                    this.ChannelNameField = value;
                    this.RaisePropertyChanged("ChannelName");
                }
            }
        }
        
        /// <summary>
        /// Stato della connessione del canale di comunicazione
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool Connected {
            get {
                return this.ConnectedField;
            }
            set {
                if ((this.ConnectedField.Equals(value) != true)) {
                    this.ConnectedField = value;
                    this.RaisePropertyChanged("Connected");
                }
            }
        }
        
        /// <summary>
        /// Data di avvio della connessione del canale di comunicazione
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime ConnectionStart {
            get {
                return this.ConnectionStartField;
            }
            set {
                if ((this.ConnectionStartField.Equals(value) != true)) {
                    this.ConnectionStartField = value;
                    this.RaisePropertyChanged("ConnectionStart");
                }
            }
        }
        
        /// <summary>
        /// Numero di disconnesioni del canale di comunicazione.
        /// Ogni qualvolta il canale di comunicazione è fuori linea o in salto di connessione
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long Disconnections {
            get {
                return this.DisconnectionsField;
            }
            set {
                if ((this.DisconnectionsField.Equals(value) != true)) {
                    this.DisconnectionsField = value;
                    this.RaisePropertyChanged("Disconnections");
                }
            }
        }
        
        /// <summary>
        /// Informazioni associate allo stato della connessione
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Info {
            get {
                return this.InfoField;
            }
            set {
                if ((object.ReferenceEquals(this.InfoField, value) != true)) {
                    this.InfoField = value;
                    this.RaisePropertyChanged("Info");
                }
            }
        }
        
        /// <summary>
        /// Data dell&apos;ultima disconnessione
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime LastDisconnection {
            get {
                return this.LastDisconnectionField;
            }
            set {
                if ((this.LastDisconnectionField.Equals(value) != true)) {
                    this.LastDisconnectionField = value;
                    this.RaisePropertyChanged("LastDisconnection");
                }
            }
        }
        
        /// <summary>
        /// Massimo carico della coda di trasmissione
        /// Questo valore è indicativo per evidenziare le partenze di trasmissioni da parte del server
        /// in accumulo ad una luga risposta da parte del dispositivo oppure per le trasmissioni continue
        /// a seguito di risposte negative da parte del dispositivo.
        /// Il valore è in riferimento all&apos;intervallo di definizione delle statistiche.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long MaxQueueActions {
            get {
                return this.MaxQueueActionsField;
            }
            set {
                if ((this.MaxQueueActionsField.Equals(value) != true)) {
                    this.MaxQueueActionsField = value;
                    this.RaisePropertyChanged("MaxQueueActions");
                }
            }
        }
        
        /// <summary>
        /// Tempo massimo di risposta dei dispositivi sulla rete
        /// Il valore rappresenta il tempo massimo in una richiesta effettuata nel tempo corrente all&apos;interno del timebase.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public double MaxTimeResponse {
            get {
                return this.MaxTimeResponseField;
            }
            set {
                if ((this.MaxTimeResponseField.Equals(value) != true)) {
                    this.MaxTimeResponseField = value;
                    this.RaisePropertyChanged("MaxTimeResponse");
                }
            }
        }
        
        /// <summary>
        /// Tempo minimo di risposta dei dispositivi sulla rete
        /// Il valore rappresenta il tempo minimo in una richiesta effettuata nel tempo corrente all&apos;interno del timebase.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public double MinTimeResponse {
            get {
                return this.MinTimeResponseField;
            }
            set {
                if ((this.MinTimeResponseField.Equals(value) != true)) {
                    this.MinTimeResponseField = value;
                    this.RaisePropertyChanged("MinTimeResponse");
                }
            }
        }
        
        /// <summary>
        /// Numero di richieste presenti in coda di trasmissione
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long QueueActions {
            get {
                return this.QueueActionsField;
            }
            set {
                if ((this.QueueActionsField.Equals(value) != true)) {
                    this.QueueActionsField = value;
                    this.RaisePropertyChanged("QueueActions");
                }
            }
        }
        
        /// <summary>
        /// Numero di riconnessioni a seguito di disconnections
        /// Il valore rappresenta il numero di richieste di riconessioni effettuate
        /// a seguito di disconnessioni nel tempo corrente all&apos;interno del timebase.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long Reconnections {
            get {
                return this.ReconnectionsField;
            }
            set {
                if ((this.ReconnectionsField.Equals(value) != true)) {
                    this.ReconnectionsField = value;
                    this.RaisePropertyChanged("Reconnections");
                }
            }
        }
        
        /// <summary>
        /// Data di avvio acquisizione statistiche comunicazioni su canale
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime StatisticsStart {
            get {
                return this.StatisticsStartField;
            }
            set {
                if ((this.StatisticsStartField.Equals(value) != true)) {
                    this.StatisticsStartField = value;
                    this.RaisePropertyChanged("StatisticsStart");
                }
            }
        }
        
        /// <summary>
        /// Numero di risposte negative
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long TotalBadResponses {
            get {
                return this.TotalBadResponsesField;
            }
            set {
                if ((this.TotalBadResponsesField.Equals(value) != true)) {
                    this.TotalBadResponsesField = value;
                    this.RaisePropertyChanged("TotalBadResponses");
                }
            }
        }
        
        /// <summary>
        /// Byte ricevuti dal dispositivo remoto
        /// Il valore è in riferimento all&apos;intervallo di definizione delle statistiche.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long TotalDataReceived {
            get {
                return this.TotalDataReceivedField;
            }
            set {
                if ((this.TotalDataReceivedField.Equals(value) != true)) {
                    this.TotalDataReceivedField = value;
                    this.RaisePropertyChanged("TotalDataReceived");
                }
            }
        }
        
        /// <summary>
        /// Byte inviati al dispositivo remoto
        /// Il valore è in riferimento all&apos;intervallo di definizione delle statistiche.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long TotalDataSent {
            get {
                return this.TotalDataSentField;
            }
            set {
                if ((this.TotalDataSentField.Equals(value) != true)) {
                    this.TotalDataSentField = value;
                    this.RaisePropertyChanged("TotalDataSent");
                }
            }
        }
        
        /// <summary>
        /// Numero di timeout gestiti sul dispositivo remoto
        /// Il valore rappresenta il numero di timeout gestiti in una richiesta all&apos;interno del timebase.
        /// Il timeout in questo caso è quello definito dalla somma dei ritardi di comunicazione delle richieste
        /// e dei processi di valutazione delle risposte. Ad esempio, un timeout di comunicazione di 200mS
        /// genera spesso questo contatore essendo il tempo da superare molto stringente. Perché il dispositivo
        /// non intercetti un ritardo è necessario che il tempo di trasmissione (inclusi i ritardi di modem o
        /// di bridge dati) non superi i 200mS. Se il numero di ritentativi non è stato esaurito il timeout di
        /// trasmissione è conteggiato anche qui e avviene una nuova trasmissione. Quando il numero di ritentativi
        /// viene esaurito viene conteggiato anche nel campo TotalResponses il timeout effettivo e la commutazione
        /// alla trasmissione successiva.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long TotalExtraTimeouts {
            get {
                return this.TotalExtraTimeoutsField;
            }
            set {
                if ((this.TotalExtraTimeoutsField.Equals(value) != true)) {
                    this.TotalExtraTimeoutsField = value;
                    this.RaisePropertyChanged("TotalExtraTimeouts");
                }
            }
        }
        
        /// <summary>
        /// Numero di risposte positive
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long TotalGoodResponses {
            get {
                return this.TotalGoodResponsesField;
            }
            set {
                if ((this.TotalGoodResponsesField.Equals(value) != true)) {
                    this.TotalGoodResponsesField = value;
                    this.RaisePropertyChanged("TotalGoodResponses");
                }
            }
        }
        
        /// <summary>
        /// Numero totale di richieste alla data del campione
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long TotalRequests {
            get {
                return this.TotalRequestsField;
            }
            set {
                if ((this.TotalRequestsField.Equals(value) != true)) {
                    this.TotalRequestsField = value;
                    this.RaisePropertyChanged("TotalRequests");
                }
            }
        }
        
        /// <summary>
        /// Numero totale di risposte valutate dall&apos;inizio della trasmissione alla data del campione
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long TotalResponses {
            get {
                return this.TotalResponsesField;
            }
            set {
                if ((this.TotalResponsesField.Equals(value) != true)) {
                    this.TotalResponsesField = value;
                    this.RaisePropertyChanged("TotalResponses");
                }
            }
        }
        
        /// <summary>
        /// Numero di timeout comunicazione
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public long TotalTimeoutResponses {
            get {
                return this.TotalTimeoutResponsesField;
            }
            set {
                if ((this.TotalTimeoutResponsesField.Equals(value) != true)) {
                    this.TotalTimeoutResponsesField = value;
                    this.RaisePropertyChanged("TotalTimeoutResponses");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    /// <summary>
    /// Classe che rappresenta la voce DDCServiceDiagnostic del meccanismo di diagnostica del servizio IO dell&apos;agente.
    /// </summary>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="DDCServiceDiagnostic", Namespace="http://schemas.datacontract.org/2004/07/SelriVo.Agent")]
    public partial class DDCServiceDiagnostic : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private uint ActualPLCCycleField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private uint CheckNVRAMusField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private uint CopyNVRAMusField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private uint HDNVRAMWritesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private uint HDNVRAMWriteusField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private uint LastAsyncIOusField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private uint LastExchangeInputsusField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private uint LastExchangeOutputsusField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private uint LastLoopusField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private uint LastProgramsLoopusField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private uint LastUpdateMemoryusField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private uint LoadLoopusField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private uint MaxLastLoopusField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private uint PLCCycleField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool RunField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool ServiceInstalledField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool ServiceRunningField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private byte StateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string VersionField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        /// <summary>
        /// Periodo di scansione attuale del generatore di clock master interno del PLC
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public uint ActualPLCCycle {
            get {
                return this.ActualPLCCycleField;
            }
            set {
                if ((this.ActualPLCCycleField.Equals(value) != true)) {
                    this.ActualPLCCycleField = value;
                    this.RaisePropertyChanged("ActualPLCCycle");
                }
            }
        }
        
        /// <summary>
        /// Tempo impiegato per verificare l&apos;aggiornamento delle locazioni NVRAM
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public uint CheckNVRAMus {
            get {
                return this.CheckNVRAMusField;
            }
            set {
                if ((this.CheckNVRAMusField.Equals(value) != true)) {
                    this.CheckNVRAMusField = value;
                    this.RaisePropertyChanged("CheckNVRAMus");
                }
            }
        }
        
        /// <summary>
        /// Tempo impiegato per copiare le locazioni NVRAM modificate dai programmi
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public uint CopyNVRAMus {
            get {
                return this.CopyNVRAMusField;
            }
            set {
                if ((this.CopyNVRAMusField.Equals(value) != true)) {
                    this.CopyNVRAMusField = value;
                    this.RaisePropertyChanged("CopyNVRAMus");
                }
            }
        }
        
        /// <summary>
        /// Numero di operazioni di scrittura su disco (si accumulano anche quelle non emesse)
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public uint HDNVRAMWrites {
            get {
                return this.HDNVRAMWritesField;
            }
            set {
                if ((this.HDNVRAMWritesField.Equals(value) != true)) {
                    this.HDNVRAMWritesField = value;
                    this.RaisePropertyChanged("HDNVRAMWrites");
                }
            }
        }
        
        /// <summary>
        /// Tempo impiegato per scrivere utilizzando l&apos;handler nvr
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public uint HDNVRAMWriteus {
            get {
                return this.HDNVRAMWriteusField;
            }
            set {
                if ((this.HDNVRAMWriteusField.Equals(value) != true)) {
                    this.HDNVRAMWriteusField = value;
                    this.RaisePropertyChanged("HDNVRAMWriteus");
                }
            }
        }
        
        /// <summary>
        /// Tempo impiegato per attuare la sezione di scambio I/O asincrona
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public uint LastAsyncIOus {
            get {
                return this.LastAsyncIOusField;
            }
            set {
                if ((this.LastAsyncIOusField.Equals(value) != true)) {
                    this.LastAsyncIOusField = value;
                    this.RaisePropertyChanged("LastAsyncIOus");
                }
            }
        }
        
        /// <summary>
        /// Tempo impiegato per eseguire la sezione di scambio di ingressi scanner
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public uint LastExchangeInputsus {
            get {
                return this.LastExchangeInputsusField;
            }
            set {
                if ((this.LastExchangeInputsusField.Equals(value) != true)) {
                    this.LastExchangeInputsusField = value;
                    this.RaisePropertyChanged("LastExchangeInputsus");
                }
            }
        }
        
        /// <summary>
        /// Tempo impiegato per eseguire la sezione di scambio di uscite scanner
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public uint LastExchangeOutputsus {
            get {
                return this.LastExchangeOutputsusField;
            }
            set {
                if ((this.LastExchangeOutputsusField.Equals(value) != true)) {
                    this.LastExchangeOutputsusField = value;
                    this.RaisePropertyChanged("LastExchangeOutputsus");
                }
            }
        }
        
        /// <summary>
        /// Tempo impiegato dall&apos;ultima esecuzione del ciclo di scansione programmi
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public uint LastLoopus {
            get {
                return this.LastLoopusField;
            }
            set {
                if ((this.LastLoopusField.Equals(value) != true)) {
                    this.LastLoopusField = value;
                    this.RaisePropertyChanged("LastLoopus");
                }
            }
        }
        
        /// <summary>
        /// Tempo impiegato dall&apos;ultima esecuzione del loop di scansione dei programmi utente
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public uint LastProgramsLoopus {
            get {
                return this.LastProgramsLoopusField;
            }
            set {
                if ((this.LastProgramsLoopusField.Equals(value) != true)) {
                    this.LastProgramsLoopusField = value;
                    this.RaisePropertyChanged("LastProgramsLoopus");
                }
            }
        }
        
        /// <summary>
        /// Tempo impiegato per aggiornare le memorie interne con i dati sull&apos;I/O ricevuti nel ciclo precedente
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public uint LastUpdateMemoryus {
            get {
                return this.LastUpdateMemoryusField;
            }
            set {
                if ((this.LastUpdateMemoryusField.Equals(value) != true)) {
                    this.LastUpdateMemoryusField = value;
                    this.RaisePropertyChanged("LastUpdateMemoryus");
                }
            }
        }
        
        /// <summary>
        /// Tempo massimo impiegato dal ciclo di lavoro dei programmi
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public uint LoadLoopus {
            get {
                return this.LoadLoopusField;
            }
            set {
                if ((this.LoadLoopusField.Equals(value) != true)) {
                    this.LoadLoopusField = value;
                    this.RaisePropertyChanged("LoadLoopus");
                }
            }
        }
        
        /// <summary>
        /// Tempo massimo dall&apos;ultimo reset impiegato per il ciclo di lavoro dei programmi
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public uint MaxLastLoopus {
            get {
                return this.MaxLastLoopusField;
            }
            set {
                if ((this.MaxLastLoopusField.Equals(value) != true)) {
                    this.MaxLastLoopusField = value;
                    this.RaisePropertyChanged("MaxLastLoopus");
                }
            }
        }
        
        /// <summary>
        /// Periodo di scansione richiesto del generatore di clock master interno del PLC
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public uint PLCCycle {
            get {
                return this.PLCCycleField;
            }
            set {
                if ((this.PLCCycleField.Equals(value) != true)) {
                    this.PLCCycleField = value;
                    this.RaisePropertyChanged("PLCCycle");
                }
            }
        }
        
        /// <summary>
        /// Stato di autorizzazione al funzionamento del servizio di diagnostica
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool Run {
            get {
                return this.RunField;
            }
            set {
                if ((this.RunField.Equals(value) != true)) {
                    this.RunField = value;
                    this.RaisePropertyChanged("Run");
                }
            }
        }
        
        /// <summary>
        /// Stato di abilitazione al funzionamento del servizio DDC Agent Service presente all&apos;interno del Server SVS
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool ServiceInstalled {
            get {
                return this.ServiceInstalledField;
            }
            set {
                if ((this.ServiceInstalledField.Equals(value) != true)) {
                    this.ServiceInstalledField = value;
                    this.RaisePropertyChanged("ServiceInstalled");
                }
            }
        }
        
        /// <summary>
        /// Stato del servizio DDC Agent Service presente all&apos;interno del Server SVS
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool ServiceRunning {
            get {
                return this.ServiceRunningField;
            }
            set {
                if ((this.ServiceRunningField.Equals(value) != true)) {
                    this.ServiceRunningField = value;
                    this.RaisePropertyChanged("ServiceRunning");
                }
            }
        }
        
        /// <summary>
        /// Stato del PLC utilizzato per il servizio di diagnostica
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public byte State {
            get {
                return this.StateField;
            }
            set {
                if ((this.StateField.Equals(value) != true)) {
                    this.StateField = value;
                    this.RaisePropertyChanged("State");
                }
            }
        }
        
        /// <summary>
        /// Codice Versione/Rivisione software DDC
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Version {
            get {
                return this.VersionField;
            }
            set {
                if ((object.ReferenceEquals(this.VersionField, value) != true)) {
                    this.VersionField = value;
                    this.RaisePropertyChanged("Version");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}

#pragma warning restore 1591
