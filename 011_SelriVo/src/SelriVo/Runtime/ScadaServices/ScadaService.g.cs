namespace SelriVo.Runtime.ScadaServices {
    public class DataChangedReceivedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        
        private object[] results;
        
        public DataChangedReceivedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        public int groupHandle {
            get {
                this.RaiseExceptionIfNecessary();
                return ((int)(this.results[0]));
            }
        }
        
        public System.Collections.ObjectModel.ObservableCollection<int> clientHandles {
            get {
                this.RaiseExceptionIfNecessary();
                return ((System.Collections.ObjectModel.ObservableCollection<int>)(this.results[1]));
            }
        }
        
        public System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.DataValue> values {
            get {
                this.RaiseExceptionIfNecessary();
                return ((System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.DataValue>)(this.results[2]));
            }
        }
    }
}
