/*
 * Declares a base exception for this OPC layer and a subtype for invalid arguments, each built
 * with no message.
 */
using System;

namespace SelriVo.IO.OPCNet
{
    public class OPCNetException : ApplicationException
    {
        public OPCNetException()
            : base()
        {
        }
    }

    /// <summary>
    /// Derives from OPCNetException, so a handler catching that base type also catches this one.
    /// </summary>
    public class OPCNetInvalidArguments : OPCNetException
    {
        public OPCNetInvalidArguments()
            : base()
        {
        }
    }

}
