namespace SelriVo.Runtime.ScadaServices {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(System.Collections.ObjectModel.ObservableCollection<PlantDescriptor>))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(RecipientDescriptor))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(System.Collections.ObjectModel.ObservableCollection<AlarmLogEntryDescriptor>))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(PlantConfiguration))]
    [System.Runtime.Serialization.DataContractAttribute(Name="ItemAttributes", Namespace="http://schemas.datacontract.org/2004/07/Scada.Server.NameSpace")]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(UserSecurityCategories))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(OPCNetTypeCode))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(System.Collections.ObjectModel.ObservableCollection<OPCNetWriteResult>))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(OPCNetWriteResult))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(System.Collections.ObjectModel.ObservableCollection<string>))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(System.Collections.ObjectModel.ObservableCollection<bool>))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(System.Collections.ObjectModel.ObservableCollection<int>))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(System.Collections.ObjectModel.ObservableCollection<object>))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(System.Collections.ObjectModel.ObservableCollection<double>))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ServiceResult))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(UserDescriptor))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(LicenseDescriptor))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(PlantDescriptor))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(System.Collections.ObjectModel.ObservableCollection<AlarmDescriptor>))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(AlarmDescriptor))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(System.Collections.ObjectModel.ObservableCollection<UserDescriptor>))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(System.Collections.ObjectModel.ObservableCollection<AddUserResult>))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(AddUserResult))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(System.Collections.ObjectModel.ObservableCollection<AlarmConfigDescriptor>))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(AlarmConfigDescriptor))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(System.Collections.ObjectModel.ObservableCollection<RecipientDescriptor>))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(AlarmLogEntryDescriptor))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(System.Collections.ObjectModel.ObservableCollection<EventLogEntryDescriptor>))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(EventLogEntryDescriptor))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(System.Collections.ObjectModel.ObservableCollection<ItemDescriptor>))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ItemDescriptor))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(System.Collections.ObjectModel.ObservableCollection<ItemAttributes>))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(System.Collections.ObjectModel.ObservableCollection<OPCNetElementDescriptor>))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(OPCNetElementDescriptor))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(System.Collections.ObjectModel.ObservableCollection<TrendDescriptor>))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(TrendDescriptor))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(System.Collections.ObjectModel.ObservableCollection<TrendColumnDescriptor>))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(TrendColumnDescriptor))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(TrendAggregationType))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(TrendQueryType))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(QueryTrendDescriptor))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(System.Collections.ObjectModel.ObservableCollection<ChannelStatusDescriptor>))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ChannelStatusDescriptor))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ServerDiagnostic))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(System.Collections.ObjectModel.ObservableCollection<SchedulerEntityData>))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(SchedulerEntityData))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(System.Collections.ObjectModel.ObservableCollection<ClockEntityData>))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(ClockEntityData))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(System.Collections.ObjectModel.ObservableCollection<DataValue>))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(DataValue))]
    public struct ItemAttributes : System.ComponentModel.INotifyPropertyChanged {
        
        private System.Collections.ObjectModel.ObservableCollection<int> IDsField;
        
        private System.Collections.ObjectModel.ObservableCollection<object> ValuesField;
        
        private System.ComponentModel.PropertyChangedEventHandler __PropertyChanged;

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Collections.ObjectModel.ObservableCollection<int> IDs {
            get {
                return this.IDsField;
            }
            set {
                if ((object.ReferenceEquals(this.IDsField, value) != true)) {
                    this.IDsField = value;
                    this.RaisePropertyChanged("IDs");
                }
            }
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Collections.ObjectModel.ObservableCollection<object> Values {
            get {
                return this.ValuesField;
            }
            set {
                if ((object.ReferenceEquals(this.ValuesField, value) != true)) {
                    this.ValuesField = value;
                    this.RaisePropertyChanged("Values");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler handler = this.__PropertyChanged;
                System.ComponentModel.PropertyChangedEventHandler prev;
                do {
                    prev = handler;
                    System.ComponentModel.PropertyChangedEventHandler next = ((System.ComponentModel.PropertyChangedEventHandler)(Delegate.Combine(prev, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref this.__PropertyChanged, next, prev);
                }
                while ((object.ReferenceEquals(handler, prev) != true));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler handler = this.__PropertyChanged;
                System.ComponentModel.PropertyChangedEventHandler prev;
                do {
                    prev = handler;
                    System.ComponentModel.PropertyChangedEventHandler next = ((System.ComponentModel.PropertyChangedEventHandler)(Delegate.Remove(prev, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref this.__PropertyChanged, next, prev);
                }
                while ((object.ReferenceEquals(handler, prev) != true));
            }
        }
        
        private void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.__PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
