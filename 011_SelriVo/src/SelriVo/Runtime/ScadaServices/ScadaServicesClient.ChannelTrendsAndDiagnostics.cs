/*
 * Carries each call of the service contract over a duplex channel in the asynchronous Begin/End
 * form, covering group writes, commands, session close, data-logger browsing, trend query, change,
 * download and delete, channel status and diagnostics, server clock, and schedulers. Each Begin
 * method boxes its inputs into an object array in parameter order and hands it, with the operation
 * name, to the base BeginInvoke. Each End method allocates an array sized to the operation's
 * outputs, lets the base EndInvoke fill it, and unboxes or casts each slot into the matching out
 * parameter. A caller must pass every End method the IAsyncResult returned by the Begin call for
 * the same operation.
 */
namespace SelriVo.Runtime.ScadaServices
{

    public partial class ScadaServicesClient : System.ServiceModel.DuplexClientBase<IScadaServices>, IScadaServices
    {

        private partial class ScadaServicesClientChannel : System.ServiceModel.ClientBase<IScadaServices>.ChannelBase<IScadaServices>, IScadaServices
        {

            /// <summary>
            /// The one-slot array receives the single out value; slot zero is cast to
            /// ObservableCollection&lt;bool&gt;, so an object of any other type there throws
            /// InvalidCastException.
            /// </summary>
            public SelriVo.Runtime.ScadaServices.ServiceResult EndSetGroups(out System.Collections.ObjectModel.ObservableCollection<bool> results, System.IAsyncResult result)
            {
                object[] _args = new object[1];
                // The operation name string must match the contract's operation exactly, because
                // the base channel resolves the call by that name.
                SelriVo.Runtime.ScadaServices.ServiceResult _result = ((SelriVo.Runtime.ScadaServices.ServiceResult)(base.EndInvoke("SetGroups", _args, result)));
                results = ((System.Collections.ObjectModel.ObservableCollection<bool>)(_args[0]));
                return _result;
            }

            /// <summary>
            /// The command text is the only input, so the array has one slot; callback and
            /// asyncState are passed through unchanged to BeginInvoke.
            /// </summary>
            public System.IAsyncResult BeginExecuteCommand(string command, System.AsyncCallback callback, object asyncState)
            {
                object[] _args = new object[1];
                _args[0] = command;
                System.IAsyncResult _result = base.BeginInvoke("ExecuteCommand", _args, callback, asyncState);
                return _result;
            }

            public SelriVo.Runtime.ScadaServices.ServiceResult EndExecuteCommand(out string output, System.IAsyncResult result)
            {
                // The returned output text lands in slot zero; a null there passes through as a
                // null string, since a reference cast does not throw on null.
                object[] _args = new object[1];
                SelriVo.Runtime.ScadaServices.ServiceResult _result = ((SelriVo.Runtime.ScadaServices.ServiceResult)(base.EndInvoke("ExecuteCommand", _args, result)));
                output = ((string)(_args[0]));
                return _result;
            }

            public System.IAsyncResult BeginCloseSession(System.AsyncCallback callback, object asyncState)
            {
                // An empty array is still passed because BeginInvoke expects an argument array
                // even when the operation takes no inputs.
                object[] _args = new object[0];
                System.IAsyncResult _result = base.BeginInvoke("CloseSession", _args, callback, asyncState);
                return _result;
            }

            public SelriVo.Runtime.ScadaServices.ServiceResult EndCloseSession(System.IAsyncResult result)
            {
                // No out parameters exist, so the array is empty and only the ServiceResult comes
                // back.
                object[] _args = new object[0];
                SelriVo.Runtime.ScadaServices.ServiceResult _result = ((SelriVo.Runtime.ScadaServices.ServiceResult)(base.EndInvoke("CloseSession", _args, result)));
                return _result;
            }

            public System.IAsyncResult BeginBrowseDataLogger(int clientRequestID, System.AsyncCallback callback, object asyncState)
            {
                object[] _args = new object[1];
                // The int is boxed into the object slot; the matching End method returns a
                // separate oclientRequestID that the caller can compare with this value to pair
                // replies with requests.
                _args[0] = clientRequestID;
                System.IAsyncResult _result = base.BeginInvoke("BrowseDataLogger", _args, callback, asyncState);
                return _result;
            }

            public SelriVo.Runtime.ScadaServices.ServiceResult EndBrowseDataLogger(out System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.OPCNetElementDescriptor> items, out System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.TrendDescriptor> trends, out int oclientRequestID, System.IAsyncResult result)
            {
                // Three slots hold, in order, the element descriptors, the trend descriptors and
                // the returned request id; the slot order must match the order of outputs in the
                // contract or the casts below fail.
                object[] _args = new object[3];
                SelriVo.Runtime.ScadaServices.ServiceResult _result = ((SelriVo.Runtime.ScadaServices.ServiceResult)(base.EndInvoke("BrowseDataLogger", _args, result)));
                items = ((System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.OPCNetElementDescriptor>)(_args[0]));
                trends = ((System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.TrendDescriptor>)(_args[1]));
                // This is an unboxing cast, so slot two must hold a boxed int; a null there throws
                // NullReferenceException rather than yielding zero.
                oclientRequestID = ((int)(_args[2]));
                return _result;
            }

            public System.IAsyncResult BeginQueryTrend(int clientRequestID, string Name, SelriVo.Runtime.ScadaServices.QueryTrendDescriptor query, System.AsyncCallback callback, object asyncState)
            {
                // Inputs are placed in declaration order, request id, trend name, then the query
                // descriptor, because the base channel maps array positions to operation
                // parameters.
                object[] _args = new object[3];
                _args[0] = clientRequestID;
                _args[1] = Name;
                _args[2] = query;
                System.IAsyncResult _result = base.BeginInvoke("QueryTrend", _args, callback, asyncState);
                return _result;
            }

            /// <summary>
            /// The serverID output here has the same name and type as the serverID input of
            /// BeginDownloadTrend, so a value from this call can feed a later download.
            /// </summary>
            public SelriVo.Runtime.ScadaServices.ServiceResult EndQueryTrend(out int records, out int serverID, out int oclientRequestID, System.IAsyncResult result)
            {
                object[] _args = new object[3];
                SelriVo.Runtime.ScadaServices.ServiceResult _result = ((SelriVo.Runtime.ScadaServices.ServiceResult)(base.EndInvoke("QueryTrend", _args, result)));
                // Three value-type outputs are unboxed in turn; each slot must hold a boxed int,
                // and a value of another type throws InvalidCastException.
                records = ((int)(_args[0]));
                serverID = ((int)(_args[1]));
                oclientRequestID = ((int)(_args[2]));
                return _result;
            }

            public System.IAsyncResult BeginModifyTrend(string trendName, int sampletime, string description, int cachesize, int CacheMode, bool deletetrend, System.Collections.ObjectModel.ObservableCollection<bool> changed, System.Collections.ObjectModel.ObservableCollection<string> ItemIDs, System.Collections.ObjectModel.ObservableCollection<double> ValueFilters, System.Collections.ObjectModel.ObservableCollection<bool> isDigital, System.Collections.ObjectModel.ObservableCollection<bool> isTrigger, System.AsyncCallback callback, object asyncState)
            {
                // Eleven inputs fill slots zero to ten; the five collections from changed through
                // isTrigger occupy slots six to ten, and swapping any two would send one list in
                // the other's place with no compile-time error.
                object[] _args = new object[11];
                _args[0] = trendName;
                _args[1] = sampletime;
                _args[2] = description;
                _args[3] = cachesize;
                _args[4] = CacheMode;
                _args[5] = deletetrend;
                _args[6] = changed;
                _args[7] = ItemIDs;
                _args[8] = ValueFilters;
                _args[9] = isDigital;
                _args[10] = isTrigger;
                System.IAsyncResult _result = base.BeginInvoke("ModifyTrend", _args, callback, asyncState);
                return _result;
            }

            public SelriVo.Runtime.ScadaServices.ServiceResult EndModifyTrend(System.IAsyncResult result)
            {
                // ModifyTrend returns no outputs beyond the ServiceResult, so an empty array is
                // enough.
                object[] _args = new object[0];
                SelriVo.Runtime.ScadaServices.ServiceResult _result = ((SelriVo.Runtime.ScadaServices.ServiceResult)(base.EndInvoke("ModifyTrend", _args, result)));
                return _result;
            }

            public System.IAsyncResult BeginDownloadTrend(int clientRequestID, int serverID, System.AsyncCallback callback, object asyncState)
            {
                // Slot zero carries the caller's request id and slot one the server-side id, in
                // the order the contract declares them.
                object[] _args = new object[2];
                _args[0] = clientRequestID;
                _args[1] = serverID;
                System.IAsyncResult _result = base.BeginInvoke("DownloadTrend", _args, callback, asyncState);
                return _result;
            }

            public SelriVo.Runtime.ScadaServices.ServiceResult EndDownloadTrend(out bool EndData, out byte[] data, out int oclientRequestID, System.IAsyncResult result)
            {
                // The three outputs are a bool flag, a byte array and the returned request id,
                // read back in that order.
                object[] _args = new object[3];
                SelriVo.Runtime.ScadaServices.ServiceResult _result = ((SelriVo.Runtime.ScadaServices.ServiceResult)(base.EndInvoke("DownloadTrend", _args, result)));
                EndData = ((bool)(_args[0]));
                // The byte array is a reference cast, so a null here reaches the caller as a null
                // array and is not turned into an empty one.
                data = ((byte[])(_args[1]));
                oclientRequestID = ((int)(_args[2]));
                return _result;
            }

            public System.IAsyncResult BeginDeleteTrend(string Name, System.AsyncCallback callback, object asyncState)
            {
                // The trend name is the only input and fills the single slot.
                object[] _args = new object[1];
                _args[0] = Name;
                System.IAsyncResult _result = base.BeginInvoke("DeleteTrend", _args, callback, asyncState);
                return _result;
            }

            public SelriVo.Runtime.ScadaServices.ServiceResult EndDeleteTrend(System.IAsyncResult result)
            {
                object[] _args = new object[0];
                SelriVo.Runtime.ScadaServices.ServiceResult _result = ((SelriVo.Runtime.ScadaServices.ServiceResult)(base.EndInvoke("DeleteTrend", _args, result)));
                return _result;
            }

            public System.IAsyncResult BeginGetChannelsStatus(System.AsyncCallback callback, object asyncState)
            {
                // Requesting channel status takes no inputs, so the argument array is empty.
                object[] _args = new object[0];
                System.IAsyncResult _result = base.BeginInvoke("GetChannelsStatus", _args, callback, asyncState);
                return _result;
            }

            public SelriVo.Runtime.ScadaServices.ServiceResult EndGetChannelsStatus(out System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.ChannelStatusDescriptor> channels, System.IAsyncResult result)
            {
                object[] _args = new object[1];
                SelriVo.Runtime.ScadaServices.ServiceResult _result = ((SelriVo.Runtime.ScadaServices.ServiceResult)(base.EndInvoke("GetChannelsStatus", _args, result)));
                // The whole channel list comes back in slot zero as one collection.
                channels = ((System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.ChannelStatusDescriptor>)(_args[0]));
                return _result;
            }

            public System.IAsyncResult BeginResetChannelStatistics(string channelname, System.AsyncCallback callback, object asyncState)
            {
                object[] _args = new object[1];
                // The channel name selects the channel whose statistics are reset and fills the
                // single slot.
                _args[0] = channelname;
                System.IAsyncResult _result = base.BeginInvoke("ResetChannelStatistics", _args, callback, asyncState);
                return _result;
            }

            public SelriVo.Runtime.ScadaServices.ServiceResult EndResetChannelStatistics(System.IAsyncResult result)
            {
                object[] _args = new object[0];
                SelriVo.Runtime.ScadaServices.ServiceResult _result = ((SelriVo.Runtime.ScadaServices.ServiceResult)(base.EndInvoke("ResetChannelStatistics", _args, result)));
                return _result;
            }

            public System.IAsyncResult BeginGetDiagnotics(System.AsyncCallback callback, object asyncState)
            {
                // The operation name string is spelled the same way as the method names, and it
                // must match the contract as written for the call to resolve.
                object[] _args = new object[0];
                System.IAsyncResult _result = base.BeginInvoke("GetDiagnotics", _args, callback, asyncState);
                return _result;
            }

            public SelriVo.Runtime.ScadaServices.ServiceResult EndGetDiagnotics(out SelriVo.Runtime.ScadaServices.ServerDiagnostic serverdiagnostic, out System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.ChannelStatusDescriptor> channels, System.IAsyncResult result)
            {
                // Slot zero carries the server-wide diagnostic object and slot one the per-channel
                // status list, the same element type that EndGetChannelsStatus returns.
                object[] _args = new object[2];
                SelriVo.Runtime.ScadaServices.ServiceResult _result = ((SelriVo.Runtime.ScadaServices.ServiceResult)(base.EndInvoke("GetDiagnotics", _args, result)));
                serverdiagnostic = ((SelriVo.Runtime.ScadaServices.ServerDiagnostic)(_args[0]));
                channels = ((System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.ChannelStatusDescriptor>)(_args[1]));
                return _result;
            }

            public System.IAsyncResult BeginGetServerClock(System.AsyncCallback callback, object asyncState)
            {
                object[] _args = new object[0];
                System.IAsyncResult _result = base.BeginInvoke("GetServerClock", _args, callback, asyncState);
                return _result;
            }

            public SelriVo.Runtime.ScadaServices.ServiceResult EndGetServerClock(out System.DateTime serverdatetime, System.IAsyncResult result)
            {
                object[] _args = new object[1];
                SelriVo.Runtime.ScadaServices.ServiceResult _result = ((SelriVo.Runtime.ScadaServices.ServiceResult)(base.EndInvoke("GetServerClock", _args, result)));
                // DateTime is a value type, so the slot is unboxed; a null here throws
                // NullReferenceException instead of giving a default date.
                serverdatetime = ((System.DateTime)(_args[0]));
                return _result;
            }

            public System.IAsyncResult BeginGetSchedulersAndTimeData(System.AsyncCallback callback, object asyncState)
            {
                // No inputs are sent; all three collections come back through the End call.
                object[] _args = new object[0];
                System.IAsyncResult _result = base.BeginInvoke("GetSchedulersAndTimeData", _args, callback, asyncState);
                return _result;
            }

            public SelriVo.Runtime.ScadaServices.ServiceResult EndGetSchedulersAndTimeData(out System.Collections.ObjectModel.ObservableCollection<string> schedulergroupnames, out System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.SchedulerEntityData> schedulers, out System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.ClockEntityData> clocks, System.IAsyncResult result)
            {
                // The outputs are scheduler group names, scheduler entities and clock entities in
                // slots zero to two, and each is cast to its exact ObservableCollection type.
                object[] _args = new object[3];
                SelriVo.Runtime.ScadaServices.ServiceResult _result = ((SelriVo.Runtime.ScadaServices.ServiceResult)(base.EndInvoke("GetSchedulersAndTimeData", _args, result)));
                schedulergroupnames = ((System.Collections.ObjectModel.ObservableCollection<string>)(_args[0]));
                schedulers = ((System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.SchedulerEntityData>)(_args[1]));
                clocks = ((System.Collections.ObjectModel.ObservableCollection<SelriVo.Runtime.ScadaServices.ClockEntityData>)(_args[2]));
                return _result;
            }
        }
    }
}
