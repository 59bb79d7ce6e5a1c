/*
 * Declares an event-argument base class whose two public fields carry a caller's state object and
 * an exception.
 */
using System;
using System.ServiceModel;
using System.Security.Authentication;
using System.ServiceModel.Web;

namespace SelriVo.Runtime.ScadaServices
{
    #region Request response support classes

    public class ServiceEventArgsBase : System.EventArgs
    {
        public object UserState;
        /// <summary>
        /// Stays null until something assigns it.
        /// </summary>
        public Exception Error;
    }
    #endregion Response support classes
}
