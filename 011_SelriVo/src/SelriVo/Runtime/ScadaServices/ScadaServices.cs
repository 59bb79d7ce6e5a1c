namespace SelriVo.Runtime.ScadaServices {
    using System;

    #region Classes with Async Event Args

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    public partial class CreateGroupCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {

        private object[] results1;

        public CreateGroupCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
            base(exception, cancelled, userState) {
            this.results1 = results;
        }

        public System.Collections.ObjectModel.ObservableCollection<bool> results {
            get {
                base.RaiseExceptionIfNecessary();
                return ((System.Collections.ObjectModel.ObservableCollection<bool>)(this.results1[0]));
            }
        }

        public int groupServerHandle {
            get {
                base.RaiseExceptionIfNecessary();
                return ((int)(this.results1[1]));
            }
        }

        public System.Collections.ObjectModel.ObservableCollection<int> itemsServerHandles {
            get {
                base.RaiseExceptionIfNecessary();
                return ((System.Collections.ObjectModel.ObservableCollection<int>)(this.results1[2]));
            }
        }

        public System.Collections.ObjectModel.ObservableCollection<ItemAttributes> itemsAttributes {
            get {
                base.RaiseExceptionIfNecessary();
                return ((System.Collections.ObjectModel.ObservableCollection<ItemAttributes>)(this.results1[3]));
            }
        }

        public ServiceResult Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((ServiceResult)(this.results1[4]));
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    public partial class RemoveGroupsCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {

        private object[] results1;

        public RemoveGroupsCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
            base(exception, cancelled, userState) {
            this.results1 = results;
        }

        public System.Collections.ObjectModel.ObservableCollection<bool> results {
            get {
                base.RaiseExceptionIfNecessary();
                return ((System.Collections.ObjectModel.ObservableCollection<bool>)(this.results1[0]));
            }
        }

        public ServiceResult Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((ServiceResult)(this.results1[1]));
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    public partial class SetGroupsCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {

        private object[] results1;

        public SetGroupsCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
            base(exception, cancelled, userState) {
            this.results1 = results;
        }

        public System.Collections.ObjectModel.ObservableCollection<bool> results {
            get {
                base.RaiseExceptionIfNecessary();
                return ((System.Collections.ObjectModel.ObservableCollection<bool>)(this.results1[0]));
            }
        }

        public ServiceResult Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((ServiceResult)(this.results1[1]));
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    public partial class WriteCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {

        private object[] results1;

        public WriteCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
            base(exception, cancelled, userState) {
            this.results1 = results;
        }

        public System.Collections.ObjectModel.ObservableCollection<OPCNetWriteResult> results {
            get {
                base.RaiseExceptionIfNecessary();
                return ((System.Collections.ObjectModel.ObservableCollection<OPCNetWriteResult>)(this.results1[0]));
            }
        }

        public ServiceResult Result {
            get {
                base.RaiseExceptionIfNecessary();
                return ((ServiceResult)(this.results1[1]));
            }
        }
    }
    #endregion
}
