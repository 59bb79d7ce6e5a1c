using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Runtime.Serialization;
using System.ServiceModel;
using System.Threading;
using SelriVo.Runtime;
using SelriVo.Runtime.ScadaServices;
using Xunit;

namespace Embedded.Tests.Runtime
{
    // The server end of the two operations the live-value and write jobs use, under the names the
    // client proxy calls ("Silverlight"/IScadaServices), and the data-change callback.
    [ServiceContract(Namespace = "Silverlight", Name = "IScadaServices", CallbackContract = typeof(IDataChangedCallback))]
    public interface ITagService
    {
        [OperationContract]
        ServiceResult CreateGroup(string serverName, int clientHandle, int updateRate, bool active, ItemDescriptor[] items,
            out bool[] results, out int groupServerHandle, out int[] itemsServerHandles, out ItemAttributes[] itemsAttributes);

        [OperationContract]
        ServiceResult Write(string serverName, int groupServerHandle, ItemDescriptor[] items, out OPCNetWriteResult[] results);
    }

    public interface IDataChangedCallback
    {
        [OperationContract(IsOneWay = true)]
        void DataChanged(int groupHandle, int[] clientHandles, DataValue[] values);
    }

    [ServiceBehavior(InstanceContextMode = InstanceContextMode.PerSession)]
    public class TagService : ITagService
    {
        public static ItemDescriptor[] Written;
        // A test may hold the write replies: Arrived is set when a write comes in, which then waits for Release.
        public static ManualResetEventSlim Arrived = new ManualResetEventSlim(), Release = new ManualResetEventSlim(true);

        public ServiceResult CreateGroup(string serverName, int clientHandle, int updateRate, bool active, ItemDescriptor[] items,
            out bool[] results, out int groupServerHandle, out int[] itemsServerHandles, out ItemAttributes[] itemsAttributes)
        {
            results = new bool[] { true, false };
            groupServerHandle = 7;
            itemsServerHandles = new int[] { 70, 71 };
            itemsAttributes = new ItemAttributes[2];
            // As the server's OPCNet thread does: the change comes later, not inside the call.
            IDataChangedCallback callback = OperationContext.Current.GetCallbackChannel<IDataChangedCallback>();
            int item = items[0].ClientHandle;
            ThreadPool.QueueUserWorkItem(o =>
            {
                Thread.Sleep(300);
                callback.DataChanged(clientHandle, new int[] { item }, new DataValue[] { new DataValue() { Value = 21.5, Quality = 192, Timestamp = DateTime.Now } });
            });
            return ServiceResult.Success;
        }

        public ServiceResult Write(string serverName, int groupServerHandle, ItemDescriptor[] items, out OPCNetWriteResult[] results)
        {
            Written = items;
            Arrived.Set();
            Release.Wait();
            // One result per item: the first succeeds, the others lack rights.
            results = items.Select((item, i) => i == 0 ? OPCNetWriteResult.Success : OPCNetWriteResult.BadRights).ToArray();
            return ServiceResult.Success;
        }
    }

    public class ScadaServicesClientTests : IDisposable
    {
        ServiceHost host;
        ScadaServicesClient client;

        public ScadaServicesClientTests()
        {
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            string address = "net.tcp://localhost:" + port + "/SelriVo.Server";
            host = new ServiceHost(typeof(TagService));
            host.AddServiceEndpoint(typeof(ITagService), new NetTcpBinding(SecurityMode.None), address);
            host.Open();
            client = new ScadaServicesClient(new NetTcpBinding(SecurityMode.None), new EndpointAddress(address));
        }

        public void Dispose()
        {
            client.Abort();
            host.Abort();
        }

        static ObservableCollection<ItemDescriptor> Items(params object[] values)
        {
            ObservableCollection<ItemDescriptor> items = new ObservableCollection<ItemDescriptor>();
            for (int i = 0; i < values.Length; i++)
                items.Add(new ItemDescriptor() { Path = "PLC_01H[T" + i + "]", ClientHandle = 2000 + i, ServerHandle = 70 + i, Value = values[i], RequestedDataType = OPCNetTypeCode.Double });
            return items;
        }

        class DataChangedReceiver : IScadaServicesCallback
        {
            public int Group;
            public ObservableCollection<int> Handles;
            public ObservableCollection<DataValue> Values;
            public ManualResetEvent Received = new ManualResetEvent(false);

            public void DataChanged(int groupHandle, ObservableCollection<int> clientHandles, ObservableCollection<DataValue> values)
            {
                Group = groupHandle; Handles = clientHandles; Values = values;
                Received.Set();
            }
        }

        // Mono's DuplexClientBase drops callbacks (and its raw async channel drops out values), so
        // the reply is taken through the proxy and the data change through a duplex channel on
        // the proxy's own contract and callback interface.
        [Fact]
        public void CreateGroup_returns_the_server_handles_and_the_data_change_reaches_the_client()
        {
            CreateGroupCompletedEventArgs created = null;
            ManualResetEvent done = new ManualResetEvent(false);
            client.CreateGroupCompleted += (s, e) => { created = e; done.Set(); };
            client.CreateGroupAsync("", 3, 1000, true, Items(0.0, 0.0), null);

            Assert.True(done.WaitOne(20000));
            Assert.Null(created.Error);
            Assert.Equal(ServiceResult.Success, created.Result);
            Assert.Equal(7, created.groupServerHandle);
            Assert.Equal(new[] { true, false }, created.results.ToArray());
            Assert.Equal(new[] { 70, 71 }, created.itemsServerHandles.ToArray());

            DataChangedReceiver receiver = new DataChangedReceiver();
            IScadaServices channel = new DuplexChannelFactory<IScadaServices>(new InstanceContext(receiver), client.Endpoint.Binding, client.Endpoint.Address).CreateChannel();
            ObservableCollection<bool> results;
            int group;
            ObservableCollection<int> handles;
            ObservableCollection<ItemAttributes> attributes;
            channel.EndCreateGroup(out results, out group, out handles, out attributes, channel.BeginCreateGroup("", 3, 1000, true, Items(0.0, 0.0), null, null));

            Assert.True(receiver.Received.WaitOne(20000));
            Assert.Equal(3, receiver.Group);
            Assert.Equal(2000, receiver.Handles[0]);
            Assert.Equal(21.5, receiver.Values[0].Value);
            Assert.Equal((short)192, receiver.Values[0].Quality);
            ((ICommunicationObject)channel).Abort();
        }

        [Fact]
        public void Write_sends_the_values_and_returns_a_result_per_item()
        {
            WriteCompletedEventArgs written = null;
            ManualResetEvent done = new ManualResetEvent(false);
            client.WriteCompleted += (s, e) => { written = e; done.Set(); };

            client.WriteAsync("", 7, Items(true, 42.0));

            Assert.True(done.WaitOne(20000));
            Assert.Null(written.Error);
            Assert.Equal(new[] { OPCNetWriteResult.Success, OPCNetWriteResult.BadRights }, written.results.ToArray());
            Assert.Equal("PLC_01H[T1]", TagService.Written[1].Path);
            Assert.Equal(true, TagService.Written[0].Value);
            Assert.Equal(42.0, TagService.Written[1].Value);
        }

        // Two groups writing before the first reply share the engine's proxy; each must get the
        // results of its own write, one per item it sent.
        [Fact]
        public void Two_groups_writing_at_once_each_get_their_own_results()
        {
            UIEngine engine = (UIEngine)FormatterServices.GetUninitializedObject(typeof(UIEngine));
            typeof(UIEngine).GetField("m_ServiceProxy", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(engine, client);
            RuntimeHelper.UIEngine = engine;
            // Open, as the engine's proxy is once its session is made.
            client.Open();
            OPCGroup one = new OPCGroup(), two = new OPCGroup();
            OPCItem[] items = { new OPCItem("PLC_01H[T0]"), new OPCItem("PLC_01H[T1]") };
            int[] counts = new int[2];
            CountdownEvent done = new CountdownEvent(2);
            one.WriteCompleted += (s, e) => { counts[0] = e.Results.Count; done.Signal(); };
            two.WriteCompleted += (s, e) => { counts[1] = e.Results.Count; done.Signal(); };

            // The first reply is held until both groups have written. Mono's proxy hands replies to its
            // waiting calls in turn, so the second write goes out only once the first is at the server.
            TagService.Release.Reset();
            TagService.Arrived.Reset();
            try
            {
                one.Write(items[0], 1.0);
                Assert.True(TagService.Arrived.Wait(20000));
                two.Write(items.ToList(), new System.Collections.Generic.List<object> { 1.0, 2.0 });
            }
            finally { TagService.Release.Set(); }

            Assert.True(done.Wait(20000));
            Assert.Equal(new[] { 1, 2 }, counts);
        }
    }
}
