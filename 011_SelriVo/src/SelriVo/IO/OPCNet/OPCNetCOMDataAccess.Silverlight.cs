using System.ServiceModel;

namespace SelriVo.IO.OPCNet
{
}
