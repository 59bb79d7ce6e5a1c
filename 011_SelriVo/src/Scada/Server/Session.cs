using System;
using System.Collections.Generic;
using System.Linq;
using System.ServiceModel;
using System.Threading;
using Scada.Server.Security;
using Scada.Server.NameSpace;
using SelriVo.IO.OPCNet;

namespace Scada.Server
{
    /// <summary>
    /// Single user session  to secure WCF services
    /// </summary>
    internal class Session
    {
        IContextChannel m_channel;
        bool m_faultstate;

        /// <summary>
        /// Dictionary of the groups added during the user session
        /// added automatically when the groups are added and removed when groups are removed
        /// -1 clientHandle of the group
        /// </summary>
        public Dictionary<int, OPCNetGroup> Groups;

        /// <summary>
        /// Session name for the opened session
        /// </summary>
        public string SessionName
        {
            get;
            set;
        }

        /// <summary>
        /// General description of the clients
        /// </summary>
        public string ClientDescription
        {
            get;
            set;
        }

        /// <summary>
        /// Endpoint reference connection
        /// </summary>
        public string EndPointAddress
        {
            get;
            set;
        }

        /// <summary>
        /// Session start
        /// </summary>
        public DateTime SessionStart
        {
            get;
            set;
        }

        /// <summary>
        /// User associated with the session
        /// </summary>
        public Scada.Server.Security.User User
        {
            get;
            set;
        }

        /// <summary>
        /// Last time the session was accessed
        /// </summary>
        public DateTime LastAccess
        {
            get;
            set;
        }

        /// <summary>
        /// Last time the session was accessed by the system for timeout control
        /// </summary>
        public DateTime LastSystemAccess
        {
            get;
            set;
        }

        /// <summary>
        /// Session timeout
        /// </summary>
        public int SessionTimeout
        {
            get;
            set;
        }


        /// <summary>
        /// Internal system timeout
        /// </summary>
        public int SessionSystemTimeout
        {
            get;
            set;
        }

        /// <summary>
        /// Plant associated with the session
        /// </summary>
        public PlantDescriptor Plant
        {
            get;
            set;
        }

        /// <summary>
        /// Reset timeout at the time of the function call can change attributes LastAccess and LastSystemAccess
        /// </summary>
        public void ResetTimeout()
        {
            // TryEnter means the reset is skipped, not waited for, when another thread holds this
            // session's lock, such as IsExpired. LastAccess then keeps its older value until the
            // next call.
            if (Monitor.TryEnter(this))
            {
                LastAccess = DateTime.Now;
                Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Reset the last access time the system can change the attribute LastSystemAccess
        /// </summary>
        public void ResetSytemTimeout()
        {
            // Same skip-if-busy rule as ResetTimeout, applied to LastSystemAccess.
            if (Monitor.TryEnter(this))
            {
                LastSystemAccess = DateTime.Now;
                Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Get the user associated with the user session
        /// </summary>
        public User GetUser()
        {
            if (User != null)
            {
                return User;
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// True if the user session is expired
        /// </summary>
        public Boolean IsExpired()
        {
            lock(this)
            {
                // A SessionTimeout of zero or less turns off the client timeout, so only the
                // system clock decides expiry.
                if (SessionTimeout <= 0)
                {
                    // no timeout SessionSystemTimeout only account
                    return (DateTime.Now.Subtract(LastSystemAccess).TotalSeconds > this.SessionSystemTimeout);
                }
                
                // Either clock can expire the session. Example: with SessionTimeout 600 and
                // SessionSystemTimeout 60, going 61 seconds without a system reset expires it,
                // even if the client accessed it 5 seconds ago.
                return  ((DateTime.Now.Subtract(LastAccess).TotalSeconds > this.SessionTimeout) || (DateTime.Now.Subtract(LastSystemAccess).TotalSeconds > this.SessionSystemTimeout));

            }
           
            
        }

        public String Token = "";

        /// <summary>
        /// Allocate the session and initializes it
        /// </summary>
        /// <param name="sessionName">Session Name</param>
        /// <param name="clientDescription">Client Description</param>
        /// <param name="sessionTimeout">Session Timeout</param>
        /// <param name="channel">Communication Channel</param>
        /// <param name="endPointAddress">End Point WCF connection reference</param>
        public Session(String sessionName, String clientDescription, int sessionTimeout, IContextChannel channel, String endPointAddress)
        {
            this.SessionName = sessionName;
            this.ClientDescription = clientDescription;
            // Values of 30 or more are kept as given and 0 means no client timeout. Any other
            // value, including negatives and 1 to 29, becomes 600 seconds.
            if (sessionTimeout >= 30)
            {
                this.SessionTimeout = sessionTimeout;
            }
            else
            {
                if (sessionTimeout == 0)
                {
                    this.SessionTimeout = 0; // active connection aways we need this value by default when a connection is open from a client
                }
                else
                {
                    this.SessionTimeout = 600; // pre setting session timeout to 10 mins., at least 30 secs is necessary to use the session
                }
            }
            // Every session gets a fixed 60 second system timeout, whatever the client asked for.
            SessionSystemTimeout = 60;
            this.EndPointAddress = endPointAddress;
            m_channel = channel;
            this.SessionStart = DateTime.Now;
            Groups = new Dictionary<int, OPCNetGroup>();
            Plant = null;
            m_faultstate = false;
            // Both clocks start now so that a new session does not test as expired. The lock is
            // free here, so TryEnter succeeds.
            ResetTimeout();
            ResetSytemTimeout();
        }

        /// <summary>
        /// Abort current session channel
        /// </summary>
        public void AbortChannel()
        {
            m_channel.Abort();
        }

        public void Close()
        {
            // Groups and the plant are released only when a plant is attached. Without a plant,
            // Groups is left as it is.
            if (Plant != null)
            {
                if (Groups.Count > 0)
                {
                    foreach (OPCNetGroup g in Groups.Values)
                    {
                        // Each group is removed from the OPC server by its server handle before
                        // the dictionary is cleared and the plant is closed by application name.
                        Server.OPCNetServer.RemoveGroup(g.ServerHandle);
                    }
                    Groups.Clear();
                }
                Server.ClosePlant(Plant.ApplicationName);
            }
         }

        /// <summary>
        /// Session in fault mode during session shutdown if a fault is not reset from client call
        /// </summary>
        /// <returns>true session already faulted</returns>
        public Boolean IsFaultState()
        {
            // This uses the same monitor as ResetTimeout and ResetSytemTimeout, so resets arriving
            // while it is held are skipped.
            lock (this)
            {
                return m_faultstate;
            }
        }

        /// <summary>
        /// Set error session state to seek the shutdown 
        /// </summary>
        internal void SetFaultState()
        {
            lock (this)
            {
                m_faultstate = true;
            }
        }

        /// <summary>
        /// Returns the client handles of the groups added during the session
        /// </summary>
        internal Int32[] GetGroupClientHandles()
        {
            // Returns null rather than an empty array when there are no groups. The order of
            // handles follows dictionary enumeration.
            Int32[] groups = null;
            int count = 0;
            if (Groups != null)
            {
                if (Groups.Count > 0)
                {
                    groups = new Int32[Groups.Count];
                    foreach (OPCNetGroup g in Groups.Values)
                    {
                        groups[count++] = g.ClientHandle;
                    }
                }
            }
           return groups;
        }
    }
}
