using System.Windows;
using System.Windows.Threading;
using System.ServiceModel;
using SelriVo.Runtime.ScadaServices;
using SelriVo.IO.OPCNet;

namespace SelriVo.Runtime.ScadaServices
{
}
