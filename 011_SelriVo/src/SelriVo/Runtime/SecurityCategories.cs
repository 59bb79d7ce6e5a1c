/*
 * Orders user access levels as byte values, from Guest at 0 to Admin at 255.
 */
using System.ServiceModel;

namespace SelriVo.Runtime
{
    public enum SecurityCategories : byte
    {
        Admin = 255,
        Manager = 200,
        Supervisor = 100,
        Maintainer = 50,
        Guest = 0
    }
}
