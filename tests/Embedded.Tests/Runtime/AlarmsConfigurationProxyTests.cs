using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Net;
using System.Net.Sockets;
using System.ServiceModel;
using System.Threading;
using SelriVo.Runtime.ScadaServices;
using Xunit;

namespace Embedded.Tests.Runtime
{
    // The server end of the alarm-configuration dialog's two operations, under the names the client proxy calls.
    [ServiceContract(Namespace = "Silverlight", Name = "IScadaServices")]
    public interface IAlarmsConfigService
    {
        [OperationContract]
        ServiceResult LoadAlarmsConfiguration(out List<AlarmConfigDescriptor> alarms, out List<RecipientDescriptor> recipients);

        [OperationContract]
        ServiceResult SaveAlarmsConfiguration(List<AlarmConfigDescriptor> alarms, List<RecipientDescriptor> recipients);
    }

    public class AlarmsConfigService : IAlarmsConfigService
    {
        public static List<RecipientDescriptor> Saved;

        public ServiceResult LoadAlarmsConfiguration(out List<AlarmConfigDescriptor> alarms, out List<RecipientDescriptor> recipients)
        {
            alarms = new List<AlarmConfigDescriptor> { new AlarmConfigDescriptor { ID = 3, Description = "Pump fault", SMSNotify = true } };
            recipients = new List<RecipientDescriptor> { new RecipientDescriptor { ID = 1, Name = "Shift", Email = "shift@plant.example" } };
            return ServiceResult.Success;
        }

        public ServiceResult SaveAlarmsConfiguration(List<AlarmConfigDescriptor> alarms, List<RecipientDescriptor> recipients)
        {
            Saved = recipients;
            return alarms.Count == 1 ? ServiceResult.Success : ServiceResult.Failed;
        }
    }

    public class AlarmsConfigurationProxyTests
    {
        [Fact]
        public void The_dialog_loads_the_alarms_configuration_and_saves_it_back_through_the_proxy()
        {
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            string address = "net.tcp://localhost:" + ((IPEndPoint)probe.LocalEndpoint).Port + "/SelriVo.Server";
            probe.Stop();
            ServiceHost host = new ServiceHost(typeof(AlarmsConfigService));
            host.AddServiceEndpoint(typeof(IAlarmsConfigService), new NetTcpBinding(SecurityMode.None), address);
            host.Open();
            ScadaServicesClient client = new ScadaServicesClient(new NetTcpBinding(SecurityMode.None), new EndpointAddress(address));
            try
            {
                LoadAlarmsConfigurationCompletedEventArgs loaded = null;
                SaveAlarmsConfigurationCompletedEventArgs saved = null;
                ManualResetEvent done = new ManualResetEvent(false);
                client.LoadAlarmsConfigurationCompleted += (s, e) => { loaded = e; done.Set(); };
                client.LoadAlarmsConfigurationAsync();
                Assert.True(done.WaitOne(20000));
                Assert.Null(loaded.Error);
                Assert.Equal(ServiceResult.Success, loaded.Result);
                Assert.Equal("Pump fault", loaded.alarms[0].Description);
                Assert.Equal("shift@plant.example", loaded.recipients[0].Email);

                ObservableCollection<RecipientDescriptor> recipients = loaded.recipients;
                recipients.Add(new RecipientDescriptor { Name = "Maintenance", TelephoneNumber = "+39 555 0100" });
                done.Reset();
                client.SaveAlarmsConfigurationCompleted += (s, e) => { saved = e; done.Set(); };
                client.SaveAlarmsConfigurationAsync(loaded.alarms, recipients);
                Assert.True(done.WaitOne(20000));
                Assert.Equal(ServiceResult.Success, saved.Result);
                Assert.Equal("+39 555 0100", AlarmsConfigService.Saved[1].TelephoneNumber);
            }
            finally
            {
                client.Abort();
                host.Abort();
            }
        }
    }
}
