namespace SelriVo.Runtime.ScadaServices {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="PlantConfiguration", Namespace="http://schemas.datacontract.org/2004/07/Scada.Server.Configurations")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    public class PlantConfiguration : object, System.ComponentModel.INotifyPropertyChanged {
        
        private bool FullScreenDesktopField;
        
        private bool HideDockBarsMaximizedModeField;
        
        private bool OpenHomeSynopticField;
        
        private bool ResizableWindowsField;
        
        private bool ShowBottomSynopticsBarField;
        
        private bool ShowSynopticsMenuField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool FullScreenDesktop {
            get {
                return this.FullScreenDesktopField;
            }
            set {
                if ((this.FullScreenDesktopField.Equals(value) != true)) {
                    this.FullScreenDesktopField = value;
                    this.RaisePropertyChanged("FullScreenDesktop");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool HideDockBarsMaximizedMode {
            get {
                return this.HideDockBarsMaximizedModeField;
            }
            set {
                if ((this.HideDockBarsMaximizedModeField.Equals(value) != true)) {
                    this.HideDockBarsMaximizedModeField = value;
                    this.RaisePropertyChanged("HideDockBarsMaximizedMode");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool OpenHomeSynoptic {
            get {
                return this.OpenHomeSynopticField;
            }
            set {
                if ((this.OpenHomeSynopticField.Equals(value) != true)) {
                    this.OpenHomeSynopticField = value;
                    this.RaisePropertyChanged("OpenHomeSynoptic");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool ResizableWindows {
            get {
                return this.ResizableWindowsField;
            }
            set {
                if ((this.ResizableWindowsField.Equals(value) != true)) {
                    this.ResizableWindowsField = value;
                    this.RaisePropertyChanged("ResizableWindows");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool ShowBottomSynopticsBar {
            get {
                return this.ShowBottomSynopticsBarField;
            }
            set {
                if ((this.ShowBottomSynopticsBarField.Equals(value) != true)) {
                    this.ShowBottomSynopticsBarField = value;
                    this.RaisePropertyChanged("ShowBottomSynopticsBar");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool ShowSynopticsMenu {
            get {
                return this.ShowSynopticsMenuField;
            }
            set {
                if ((this.ShowSynopticsMenuField.Equals(value) != true)) {
                    this.ShowSynopticsMenuField = value;
                    this.RaisePropertyChanged("ShowSynopticsMenu");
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
